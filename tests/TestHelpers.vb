Imports System.Reflection
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestHelpers

    ''' <summary>The folder of the repository, found from the test assembly's folder.</summary>
    Function RepoFile(ByVal relative As String) As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "stubs", "TeamTimeSheet.sql"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return Path.Combine(dir, relative)
    End Function

    ''' <summary>A new sample database in a folder of its own; returns the folder.</summary>
    Function NewDatabase(Optional ByVal extraSql As String = "") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "tto-db-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Using conn As New SqliteConnection("Data Source=" & Path.Combine(dir, "TeamTimeSheet.mdb"))
            conn.Open()
            Using cmd As New SqliteCommand(File.ReadAllText(RepoFile("stubs/TeamTimeSheet.sql")) & extraSql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return dir
    End Function

    ''' <summary>The connection string frmMain_Load builds from the DBConnectionString folder.</summary>
    Function ConnectionFor(ByVal dir As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dir & "\TeamTimeSheet.mdb"
    End Function

    Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>
    ''' frmMain as frmMain_Load leaves it after reading the settings of the database: the task cube
    ''' loaded (or the appointment cube), in admin mode unless a user is given.
    ''' </summary>
    Function LoadedMainForm(ByVal dir As String, Optional ByVal runTask As Boolean = True, Optional ByVal user As String = "") As frmMain
        Dim form As New frmMain()
        Dim settings As New cGeneralSettings
        settings.ReadDBSettings(ConnectionFor(dir), user)
        SetField(form, "objGeneralSettings", settings)
        SetField(form, "blnRunTask", runTask)
        SetField(form, "blnAdminModeForStatistics", user = "")
        If runTask Then form.subLoadTaskCube(ConnectionFor(dir), user) Else form.subLoadAppointmentCube(ConnectionFor(dir), user)
        Return form
    End Function

    ''' <summary>The grid's or chart's shown numbers as "caption=value" rows.</summary>
    Function Shown(ByVal view As RadarSoft.WinForms.TOLAPControl) As String()
        Return view.Cells.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("=", r.ItemArray.Select(Function(v) CStr(v)))).ToArray()
    End Function

    ''' <summary>Runs action on the first open form that fits, once it shows (a modal dialog's loop runs the timer).</summary>
    Sub WhenShown(ByVal fits As Func(Of Form, Boolean), ByVal action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim found As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso fits(f))
                                   If found IsNot Nothing Then
                                       timer.Stop()
                                       action(found)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Answers the next file dialog with OK on the given path, or with Cancel for Nothing, as its buttons do.</summary>
    Sub AnswerFileDialog(ByVal dialog As FileDialog, ByVal fileName As String)
        If fileName IsNot Nothing Then dialog.FileName = fileName
        WhenShown(Function(f) f.GetType().Namespace = "System.Windows.Forms" AndAlso f.GetType().Name.Contains("Dialog"),
                  Sub(f) Call If(fileName Is Nothing, f.CancelButton, f.AcceptButton).PerformClick())
    End Sub

End Module
