Imports Microsoft.Win32

''' <summary>The program started as a user starts it, seen and answered with xdotool.</summary>
Public Class StartTests

    ''' <summary>
    ''' The key under the current user where the program reads its start options. StartProgram
    ''' writes to it before each start.
    ''' </summary>
    Private Const KEY As String = "Software\PeldeNor\TTO"

    Private Shared Function XDoTool(ByVal args As String) As String
        ' Standard output is read to the end before waiting, so the child cannot block on a full
        ' pipe. The text is trimmed, so finding nothing gives "".
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>The first visible window of that name, waiting up to 30 s; "" for none.</summary>
    Private Shared Function WindowNamed(ByVal name As String, Optional ByVal seconds As Integer = 30) As String
        ' Polls four times a second, so seconds * 4 tries cover the given time. Only the first of
        ' the newline-separated window ids is kept.
        For i As Integer = 1 To seconds * 4
            Dim found As String = XDoTool("search --onlyvisible --name """ & name & """").Split(ControlChars.Lf)(0)
            If found <> "" Then Return found
            Threading.Thread.Sleep(250)
        Next
        Return ""
    End Function

    Private Shared Function StartProgram(ByVal allowTasks As String, ByVal allowAppointments As String, Optional ByVal args As String = "") As Process
        ' The allow flags are passed as the strings "1" or "0". Each start gets a new database
        ' folder.
        WriteToRegistry(RegistryHive.CurrentUser, KEY, "AllowTaskItems", allowTasks)
        WriteToRegistry(RegistryHive.CurrentUser, KEY, "AllowAppointmentItems", allowAppointments)
        WriteToRegistry(RegistryHive.CurrentUser, KEY, "DBConnectionString", NewDatabase())
        ' The built executable is run under mono from the test output folder. Its path is quoted
        ' so that spaces survive, and args follows after one space.
        Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TeamTimeSheetOLAP.exe") & """ " & args) With {.UseShellExecute = False})
    End Function

    ''' <summary>
    ''' Starts the program with the manager's command line for that user: "/" for "\", which the
    ''' argument parser would read as an escape; spaces as the manager writes them.
    ''' </summary>
    Private Shared Function StartFromManager(ByVal user As String) As Process
        Dim conn As String = ConnectionFor(NewDatabase()).Replace("\", "/")
        ' The connection, the flag 1 and the user are joined with "|". Every space, in the
        ' provider name and in the user, becomes "_SPACE_"; for example, "A B" is passed as
        ' "A_SPACE_B". Only task items are allowed.
        Return StartProgram("1", "0", (conn & "|1|" & user).Replace(" ", "_SPACE_"))
    End Function

    ''' <summary>Runs the checks on the started program, then ends it if it still runs.</summary>
    Private Shared Sub WhileRunning(ByVal program As Process, ByVal checks As Action(Of Process))
        ' Using releases the process handle. The Kill in Finally keeps a failed check from leaving
        ' the program running into the next test.
        Using program
            Try
                checks(program)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Starts the program, answers the window of that name, and expects the program to end.</summary>
    Private Shared Sub AnswerAndExpectEnd(ByVal allowTasks As String, ByVal allowAppointments As String, ByVal windowName As String, ByVal answer As String)
        WhileRunning(StartProgram(allowTasks, allowAppointments),
                     Sub(program)
                         Dim window As String = WindowNamed(windowName)
                         Assert.NotEqual("", window)
                         ' The window id replaces {0} in the answer. The program then has up to 20
                         ' s to exit.
                         XDoTool(String.Format(answer, window))
                         Assert.True(program.WaitForExit(20000))
                     End Sub)
    End Sub

    <Fact>
    Sub NeitherItemTypeAllowedShowsItsMessageAndEnds()
        ' With no item type allowed, the program shows a message titled with its own name.
        ' Pressing Return must end the program.
        AnswerAndExpectEnd("0", "0", "TeamTimeSheetOLAP", "key --window {0} Return")
    End Sub

    <Fact>
    Sub BothTypesAllowedAskWhichAndCancelEnds()
        ' With both types allowed, a chooser window opens. The click at 300,145 inside it must end
        ' the program.
        AnswerAndExpectEnd("1", "1", "Choose Statistics", "mousemove --window {0} 300 145 click 1")
    End Sub

    <Fact>
    Sub ManagerFlagGivesAMemberOnlyOwnItems()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".offlinecube")
        WhileRunning(StartFromManager("Bob Member"),
                     Sub(program)
                         Dim main As String = WindowNamed("Team TimeSheet OLAP Statistics")
                         ' Options > Save Cube Uncompressed...
                         XDoTool("mousemove --window " & main & " 46 14 click 1 sleep 1 mousemove --window " & main & " 104 113 click 1")
                         Assert.NotEqual("", WindowNamed("Save As"))
                         XDoTool("type """ & file & """")
                         XDoTool("key Return")
                         ' Waits up to 10 s (40 × 250 ms) for the file to appear, then half a
                         ' second more so that writing can finish before the file is read.
                         For i As Integer = 1 To 40
                             If IO.File.Exists(file) Then Exit For
                             Threading.Thread.Sleep(250)
                         Next
                         Threading.Thread.Sleep(500)
                         Dim cube As String = IO.File.ReadAllText(file)
                         ' The uncompressed cube is plain text, so the member's own rows show as
                         ' ReportedBy elements and the admin's rows must be absent.
                         Assert.Contains("<ReportedBy>Bob Member<", cube)
                         Assert.DoesNotContain("<ReportedBy>Alice Admin<", cube)
                     End Sub)
    End Sub

    <Fact>
    Sub CommandLineConnectionOpensTheMainWindowWithTheTaskCube()
        WhileRunning(StartFromManager("Alice Admin"),
                     Sub(program)
                         Assert.NotEqual("", WindowNamed("Team TimeSheet OLAP Statistics"))
                         ' Two seconds after the main window appears, neither an error report nor
                         ' a message box named after the program may be visible. Each is checked
                         ' with a one-second wait, and the program must still be running.
                         Threading.Thread.Sleep(2000)
                         Assert.Equal("", WindowNamed("Error Report", 1))
                         Assert.Equal("", WindowNamed("TeamTimeSheetOLAP", 1))
                         Assert.False(program.HasExited)
                     End Sub)
    End Sub

End Class
