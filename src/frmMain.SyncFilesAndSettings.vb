' Lets the user move an OLAP report between the chart and grid views, open and save offline cube
' files and report-view files through file dialogs, and keep control layouts, registry settings
' and fonts. Menu and toolbar handlers only forward to the Show... methods. Those methods get a
' path from a dialog and then act on TolapCube1, TolapGrid1 and TolapChart1, the controls the
' whole form shares. Opening a cube resets both views, reloads the cube and binds both views to
' it, while saving needs an already active cube. SynchronizeView and the Show... methods send
' errors to subGlobalErrorHandler, while the reset and layout helpers ignore errors.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private blnAdminModeForStatistics As Boolean = False
    Private blnRunTask As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the layout of the selected view, chosen by the tab's caption, into two collections
    ''' keyed by display name, then rebuilds the report on the other view. Each hierarchy whose
    ''' state is neither None nor Filtered becomes a field with its axis and its index on that axis.
    ''' Each active measure becomes a field with the shared measure position and its index in the
    ''' source control's Measures. A later field with a name already present is dropped. The rebuild
    ''' happens only when both collections have at least one entry: from the chart it goes to
    ''' ShowReportGridDynamic and tab 0, and from the grid it goes to ShowReportChartDynamic and tab
    ''' 1.
    ''' </summary>
    Private Sub SynchronizeView()
        Dim oViewField As cViewField
        Dim olapHierarchyCollection As cViewFields = New cViewFields
        Dim olapMeasureCollection As cViewFields = New cViewFields
        ' These stay Nothing when the selected tab is captioned neither Chart nor Grid, so the
        ' first For Each raises an error that goes to ErrorHand.
        Dim oDimCollection As RadarSoft.WinForms.TDimensions = Nothing
        Dim oMeasCollection As RadarSoft.WinForms.TMeasures = Nothing
        ' Records which control is the source, so measure indexes are read from that same control
        ' and the report is sent to the other one.
        Dim blnIsChart As Boolean = False

        ' The numeric labels on the statements below are what Erl reports, so a failure is logged
        ' with the last label reached before it.
        On Error GoTo ErrorHand

10:     If tcOLAP.SelectedTab.Text = "Chart" Then
20:         oDimCollection = Me.TolapChart1.Dimensions
30:         oMeasCollection = Me.TolapChart1.Measures
35:         blnIsChart = True
40:     ElseIf tcOLAP.SelectedTab.Text = "Grid" Then
50:         oDimCollection = Me.TolapGrid1.Dimensions
60:         oMeasCollection = Me.TolapGrid1.Measures
65:         blnIsChart = False
70:     End If

        'Добавляем колонки в коллекцию
100:    For Each oOLAPDimension As RadarSoft.WinForms.TDimension In oDimCollection
110:        For Each oOLAPHierarchy As RadarSoft.WinForms.THierarchy In oOLAPDimension.Hierarchies
120:            If oOLAPHierarchy.State <> RadarSoft.Common.THierarchyState.None And oOLAPHierarchy.State <> RadarSoft.Common.THierarchyState.Filtered Then
121:                oViewField = New cViewField
122:                With oViewField
123:                    .DisplayName = oOLAPHierarchy.DisplayName
124:                    If oOLAPDimension.Grid.AxesLayout.ColumnAxis.Contains(oOLAPHierarchy) Then
125:                        .IsColumnField = True
126:                        .IndexNumber = oOLAPDimension.Grid.AxesLayout.ColumnAxis.IndexOf(oOLAPHierarchy)
127:                    ElseIf oOLAPDimension.Grid.AxesLayout.RowAxis.Contains(oOLAPHierarchy) Then
128:                        .IsColumnField = False
129:                        .IndexNumber = oOLAPDimension.Grid.AxesLayout.RowAxis.IndexOf(oOLAPHierarchy)
                        End If
                    End With
130:                If olapHierarchyCollection.dicList.Contains(oViewField.DisplayName) = False Then
140:                    olapHierarchyCollection.dicList.Add(oViewField, oViewField.DisplayName)
150:                End If
170:            End If
180:        Next
190:    Next

        'Добавляем меры в коллекцию
        Dim MeasurePosition As Integer
200:    For Each oOLAPMeasure As RadarSoft.WinForms.TMeasure In oMeasCollection
210:        If oOLAPMeasure.IsActive Then
211:            MeasurePosition = oOLAPMeasure.Grid.AxesLayout.MeasurePosition
212:            oViewField = New cViewField
213:            With oViewField
214:                .DisplayName = oOLAPMeasure.DisplayName
215:                .MeasurePosition = MeasurePosition
216:                If oOLAPMeasure.Visible = False Then
217:                    .IsColumnField = True
218:                Else
219:                    .IsColumnField = False
220:                End If
221:                If blnIsChart = True Then
222:                    .IndexNumber = Me.TolapChart1.Measures.IndexOf(oOLAPMeasure)
223:                Else
224:                    .IndexNumber = Me.TolapGrid1.Measures.IndexOf(oOLAPMeasure)
225:                End If
226:            End With
230:            If olapMeasureCollection.dicList.Contains(oViewField.DisplayName) = False Then
240:                olapMeasureCollection.dicList.Add(oViewField, oViewField.DisplayName)
250:            End If
260:        End If
270:    Next

        '----- Показываем отчет -----
400:    If olapHierarchyCollection.dicList.Count > 0 And olapMeasureCollection.dicList.Count > 0 Then
401:        If blnIsChart = True Then
402:            Me.ShowReportGridDynamic(olapHierarchyCollection, olapMeasureCollection, blnIsChart)
403:            Me.tcOLAP.SelectedIndex = 0
            Else
410:            Me.ShowReportChartDynamic(olapHierarchyCollection, olapMeasureCollection, blnIsChart)
411:            Me.tcOLAP.SelectedIndex = 1
            End If
420:    End If

430:    olapHierarchyCollection = Nothing
440:    olapMeasureCollection = Nothing

        Exit Sub
ErrorHand:
        ' Any error in the labelled steps ends here, and no report is rebuilt.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.SynchronizeView")
    End Sub

    ''' <summary>
    ''' Errors are ignored so that a failure in ResetGrid does not stop ResetChart from running.
    ''' </summary>
    Private Sub EmptyGridChartReset()
        On Error Resume Next
        Call ResetGrid()
        Call ResetChart()
        Err.Clear()
    End Sub

    Private Sub SaveUISettings()
        ' Resume Next lets the chart layout still be saved when saving the grid layout fails, and
        ' no failure is ever reported.
        On Error Resume Next

        ' Both file names are fixed, and OpenUISettings builds the same two paths, so the two
        ' methods share the same files.
        Dim strGridFile As String = fncClearEndSlash(GetSettingsFolder()) & "\GridUISettings.uinterface"
        Dim strChartFile As String = fncClearEndSlash(GetSettingsFolder()) & "\ChartUISettings.uinterface"

        Me.TolapGrid1.SaveAsXml(strGridFile)

        Me.TolapChart1.SaveAsXml(strChartFile)

        Err.Clear()
    End Sub

    Private Sub OpenUISettings()
        On Error Resume Next

        Dim strGridFile As String = fncClearEndSlash(GetSettingsFolder()) & "\GridUISettings.uinterface"
        Dim strChartFile As String = fncClearEndSlash(GetSettingsFolder()) & "\ChartUISettings.uinterface"

        ' A missing file is skipped, which leaves that control's current layout unchanged.
        If My.Computer.FileSystem.FileExists(strGridFile) = True Then
            Me.TolapGrid1.LoadDockFrom(strGridFile)
        End If

        If My.Computer.FileSystem.FileExists(strChartFile) = True Then
            Me.TolapChart1.LoadDockFrom(strChartFile)
        End If

        Err.Clear()
    End Sub

    Private Sub tsResetChartGrid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsResetChartGrid.Click
        Call Me.EmptyGridChartReset()
    End Sub

    ''' <summary>
    ''' No path is passed, so the toolbar button and the menu item below both open the cube through
    ''' the file dialog.
    ''' </summary>
    Private Sub tsOpenSchema_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsOpenSchema.Click
        Call ShowOpenOfflineCubeFile()
    End Sub

    Private Sub LoadOfflineCubeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadOfflineCubeToolStripMenuItem.Click
        Call ShowOpenOfflineCubeFile()
    End Sub

    Private Sub LoadReportViewFromFileToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadReportViewFromFileToolStripMenuItem.Click
        Call Me.ShowOpenReportViewFromFile()
    End Sub

    Private Sub GenerateOfflineCubeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenerateOfflineCubeToolStripMenuItem.Click
        Call ShowSaveOfflineCubeToFile()
    End Sub

    ''' <summary>
    ''' Passing True selects the uncompressed save, while the menu item above uses the compressed
    ''' default.
    ''' </summary>
    Private Sub SaveCubeUncompressedToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveCubeUncompressedToolStripMenuItem.Click
        Call ShowSaveOfflineCubeToFile(True)
    End Sub

    ''' <summary>
    ''' Returns the chosen path, or an empty string when the cube is inactive or the dialog is
    ''' cancelled. The return value is set before the save runs, so the path is still returned when
    ''' the save itself fails and goes to ErrorHand.
    ''' </summary>
    Private Function ShowSaveOfflineCubeToFile(Optional ByVal blnUnCompressed As Boolean = False) As String
        On Error GoTo ErrorHand

        If Me.TolapCube1.Active = False Then Return ""
10:     Dim strSaveFilePath As String = ""

20:     With Me.SaveFileDialog1
            ' Both filters use the same .offlinecube extension, so only the caption tells the user
            ' which format will be written.
            If blnUnCompressed = True Then
30:             .Filter = "Offline Uncompressed Cube file (*.offlinecube)|*.offlinecube"
            Else
                .Filter = "Offline Compressed Cube file (*.offlinecube)|*.offlinecube"
            End If
40:         .FilterIndex = 0
50:
60:         .OverwritePrompt = True
70:         If .ShowDialog() = DialogResult.OK Then
80:             strSaveFilePath = .FileName
            End If
        End With

100:    ShowSaveOfflineCubeToFile = strSaveFilePath

120:    If strSaveFilePath <> "" Then
            If blnUnCompressed = False Then
130:            Me.TolapCube1.SaveCompressed(strSaveFilePath)
            Else
                Me.TolapCube1.SaveUncompressed(strSaveFilePath)
            End If
140:    End If

        Exit Function
ErrorHand:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.ShowSaveOfflineCubeToFile")
    End Function

    ''' <summary>
    ''' A non-empty argument skips the dialog and is used as given. Returns True only when the file
    ''' exists and every step through refreshing both views finishes. A cancelled dialog, a missing
    ''' file or an error leaves it False. Both views are reset first. The cube is then deactivated,
    ''' loaded and reactivated before it is assigned to the grid and the chart, so both refresh from
    ''' the newly loaded data.
    ''' </summary>
    Private Function ShowOpenOfflineCubeFile(Optional ByVal strCubeFilePath As String = "") As Boolean
        On Error GoTo ErrorHand

10:     Dim strOpenFilePath As String = ""
        If strCubeFilePath = "" Then
20:         With Me.OpenFileDialog1
30:             .Filter = "Offline Cube file (*.offlinecube)|*.offlinecube"
40:             .FilterIndex = 0
50:             .Multiselect = False
60:
70:             If .ShowDialog() = DialogResult.OK Then
80:                 strOpenFilePath = .FileName
                End If
            End With
        Else
81:         strOpenFilePath = strCubeFilePath
        End If

90:     ShowOpenOfflineCubeFile = False

100:    If strOpenFilePath <> "" Then
110:        If My.Computer.FileSystem.FileExists(strOpenFilePath) = True Then
150:            Call Me.ResetGrid()
160:            Call Me.ResetChart()

250:            Me.TolapCube1.Active = False
240:            Me.TolapCube1.Load(strOpenFilePath)
241:            Me.TolapCube1.Active = True
260:            Me.TolapGrid1.Cube = Me.TolapCube1
270:            Me.TolapGrid1.Refresh()
280:            Me.TolapChart1.Cube = Me.TolapCube1
290:            Me.TolapChart1.Refresh()

310:            ShowOpenOfflineCubeFile = True
            End If
        End If

        Exit Function
ErrorHand:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.ShowOpenOfflineCubeFile")
    End Function

    ''' <summary>
    ''' Passes the chosen .olapreport file to OpenCustomReport only when it exists. Cancelling the
    ''' dialog does nothing.
    ''' </summary>
    Private Sub ShowOpenReportViewFromFile()
        On Error GoTo ErrorHand

10:     Dim strOpenFilePath As String = ""
20:     With Me.OpenFileDialog1
30:         .Filter = "OLAP Report View (*.olapreport)|*.olapreport"
40:         .FilterIndex = 0
50:         .Multiselect = False
60:
70:         If .ShowDialog() = DialogResult.OK Then
80:             strOpenFilePath = .FileName
            End If
        End With

100:    If strOpenFilePath <> "" Then
110:        If My.Computer.FileSystem.FileExists(strOpenFilePath) = True Then
120:            Call Me.OpenCustomReport(strOpenFilePath)
130:        End If
140:    End If

        Exit Sub
ErrorHand:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.ShowOpenReportViewFromFile")
    End Sub

    ''' <summary>
    ''' Only picks a path: it returns the chosen file name, or an empty string on cancel, and writes
    ''' nothing, so the caller must do the save.
    ''' </summary>
    Private Function ShowSaveReportViewToFile() As String
        On Error GoTo ErrorHand

10:     Dim strSaveFilePath As String = ""
20:     With Me.SaveFileDialog1
30:         .Filter = "OLAP Report View (*.olapreport)|*.olapreport"
40:         .FilterIndex = 0
50:
60:         .OverwritePrompt = True
70:         If .ShowDialog() = DialogResult.OK Then
80:             strSaveFilePath = .FileName
            End If
        End With

100:    ShowSaveReportViewToFile = strSaveFilePath

        Exit Function
ErrorHand:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.ShowSaveReportViewToFile")
    End Function

    ''' <summary>
    ''' Grid and chart settings are stored as separate named values under two keys in the current
    ''' user's registry hive.
    ''' </summary>
    Private Sub WriteGridSettings(ByVal strFieldName As String, ByVal strValue As String)
        WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO\GridSettings", strFieldName, strValue)
    End Sub

    Private Sub WriteChartSettings(ByVal strFieldName As String, ByVal strValue As String)
        WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO\ChartSettings", strFieldName, strValue)
    End Sub

    ''' <summary>
    ''' Reads the same key that WriteGridSettings writes to, so a value written under a field name
    ''' is read back by that name.
    ''' </summary>
    Private Function ReadGridSettings(ByVal strRegField As String) As Object
        Return ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO\GridSettings", strRegField, "")
    End Function

    Private Function ReadChartSettings(ByVal strRegField As String) As Object
        Return ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO\ChartSettings", strRegField, "")
    End Function

    ''' <summary>
    ''' Writes the family, size in points, style flags and unit as comma-separated text that
    ''' GetFontFromString parses back. Str always uses a period for decimals and puts a leading
    ''' space before a non-negative number, which Trim removes. For example, 9.75 pt bold Arial
    ''' measured in points gives "Arial,9.75,1,3".
    ''' </summary>
    Private Function FontToString(ByVal oFont As Font) As String
        Return oFont.FontFamily.Name & "," & Str(oFont.SizeInPoints).Trim() & "," & CInt(oFont.Style) & "," & CInt(oFont.Unit)
    End Function

    ''' <summary>
    ''' Expects the four fields that FontToString writes. A string with fewer than four
    ''' comma-separated parts raises an index error, which this function does not catch.
    ''' </summary>
    Private Function GetFontFromString(ByVal strFontString As String) As Font
        Dim arrSplit As Object = Split(strFontString, ",")
        Dim strFontFamilyName As String = CStr(arrSplit(0))
        ' Val reads the size with "." as the decimal separator, as FontToString writes it.
        Dim floatFontSize As Single = Val(arrSplit(1))
        ' Style and unit come back as integers and are cast to their enums, so the 1 and 3 in the
        ' example above become FontStyle.Bold and GraphicsUnit.Point.
        Dim intFontStyle As Integer = CInt(arrSplit(2))
        Return New Font(strFontFamilyName, floatFontSize, CType(intFontStyle, FontStyle), CType(CInt(arrSplit(3)), GraphicsUnit))
    End Function
End Class
