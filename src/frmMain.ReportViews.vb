' Saves the pivot layout of the OLAP grid or chart to an XML view file and rebuilds that layout
' from such a file, alongside the form's shutdown, resize and menu handlers. Saving runs
' SaveOLAPViewFile, which reads the selected tab's placed hierarchies and active measures into two
' cViewFields collections keyed by display name, then SaveCustomReport, which writes each entry's
' ToText under DIMENSIONS and MEASURES elements. Loading runs OpenCustomReport, which parses those
' elements back through FromText and, only when both collections are non-empty, applies them to
' the grid and then the chart. Each apply method first clears its control with ResetGrid or
' ResetChart, then wraps its placements in BeginUpdate and EndUpdate. The numbered labels let
' Erl() report which step failed.
Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports RadarSoft.Common
Imports RadarSoft.WinForms.GridChart
Imports RadarSoft.WinForms.Grid
Imports RadarSoft.WinForms
Imports RadarSoft.WinForms.Desktop
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Strips every hierarchy from both axes of the grid and hides all measures, leaving an empty
    ''' layout for ShowReportGridDynamic to fill. With On Error Resume Next any failing call is
    ''' skipped and the loops carry on, so one bad hierarchy does not stop the reset.
    ''' </summary>
    Private Sub ResetGrid()
        'Err Handle
        On Error Resume Next

        Dim objDimension As RadarSoft.WinForms.TDimension
        Dim objHierarchy As RadarSoft.WinForms.THierarchy
        Dim objMeasure As RadarSoft.WinForms.TMeasure
100:    For Each objDimension In TolapGrid1.Dimensions
110:        For Each objHierarchy In objDimension.Hierarchies

                'Columns
130:            TolapGrid1.PivotingOut(objHierarchy, TLayoutArea.Column)

                'Rows
140:            TolapGrid1.PivotingOut(objHierarchy, TLayoutArea.Row)

150:        Next
160:    Next
        'remove selected Measure
170:    For Each objMeasure In TolapGrid1.Measures
180:        objMeasure.Visible = False
190:    Next
200:    Err.Clear()
    End Sub

    ''' <summary>
    ''' Clears the chart the same way as ResetGrid, except that measures are pivoted out of both
    ''' axes rather than only hidden; errors are likewise skipped so every item is tried.
    ''' </summary>
    Private Sub ResetChart()
        'Err Handle
        On Error Resume Next

        Dim objDimension As RadarSoft.WinForms.TDimension
        Dim objHierarchy As RadarSoft.WinForms.THierarchy
        Dim objMeasure As RadarSoft.WinForms.TMeasure
        'remove selected hierarchies
100:    For Each objDimension In TolapChart1.Dimensions
110:        For Each objHierarchy In objDimension.Hierarchies

                'Columns
120:            TolapChart1.PivotingOut(objHierarchy, TLayoutArea.Column)

                'Rows
130:            TolapChart1.PivotingOut(objHierarchy, TLayoutArea.Row)
140:        Next
150:    Next
        'remove selected Measure
180:    For Each objMeasure In TolapChart1.Measures
190:        TolapChart1.PivotingOut(objMeasure, TLayoutArea.Column)
200:        TolapChart1.PivotingOut(objMeasure, TLayoutArea.Row)
210:    Next
220:    Err.Clear()
    End Sub


    ''' <summary>
    ''' Rebuilds the chart layout from saved view fields. With blnChartMode False, as
    ''' OpenCustomReport passes it, the axes are swapped relative to the grid: a field saved as a
    ''' column goes last on the Row axis, any other field goes first on the Column axis, and every
    ''' found measure goes to the Row axis. Fields whose display name matches nothing in the chart
    ''' are skipped silently. The reset happens before BeginUpdate.
    ''' </summary>
    Public Sub ShowReportChartDynamic(ByVal colHierarchy As cViewFields, ByVal colMeasure As cViewFields, ByVal blnChartMode As Boolean)
        'Err Handle
        On Error GoTo subErr

        Dim objViewField As cViewField
        ' Hierarchies sent to the Column axis go in with PivotingFirst, so their order reverses:
        ' non-column fields A then B end up as B, A on that axis, while Row placements keep load
        ' order through PivotingLast.
        Dim objHierarchy As RadarSoft.WinForms.THierarchy
        Dim objMeasure As RadarSoft.WinForms.TMeasure
        ' dicList yields Object items, which are assigned to the typed variable for member access.
        Dim objLoopItem As Object

100:    ResetChart()

110:    TolapChart1.BeginUpdate()
        'Show Hierarchy
130:    For Each objLoopItem In colHierarchy.dicList
135:        objViewField = objLoopItem

137:        If objViewField IsNot Nothing Then
140:            objHierarchy = TolapChart1.Dimensions.FindHierarchyByDisplayName(objViewField.DisplayName)

150:            If objHierarchy IsNot Nothing Then
                    'Pivot lastOut
155:                If blnChartMode Then
160:                    If objViewField.IsColumnField = False Then

170:                        TolapChart1.PivotingLast(objHierarchy, RadarSoft.Common.TLayoutArea.Row)
190:                    Else

200:                        TolapChart1.PivotingFirst(objHierarchy, RadarSoft.Common.TLayoutArea.Column)
220:                    End If
                    Else
230:                    If objViewField.IsColumnField Then

240:                        TolapChart1.PivotingLast(objHierarchy, RadarSoft.Common.TLayoutArea.Row)
250:                    Else

260:                        TolapChart1.PivotingFirst(objHierarchy, RadarSoft.Common.TLayoutArea.Column)
                        End If
                    End If

330:            End If
            End If
340:    Next
        'Show Measure
370:    For Each objLoopItem In colMeasure.dicList
            ' The display name is looked up in the chart's own Measures collection, so a name the
            ' chart lacks leaves objMeasure Nothing and the entry is skipped.
            objViewField = objLoopItem

380:        objMeasure = TolapChart1.Measures.FindByDisplayName(objViewField.DisplayName)

390:        If objMeasure IsNot Nothing Then
                ' In chart mode a non-column measure goes to the Column axis and a column one to
                ' Row; otherwise every measure goes to Row. MeasurePosition is written to the
                ' shared axes layout on each pass, so the last found measure sets the final value.
                If blnChartMode Then
400:                If objViewField.IsColumnField = False Then
410:                    TolapChart1.Pivoting(objMeasure, RadarSoft.Common.TLayoutArea.Column)

430:                Else
440:                    TolapChart1.Pivoting(objMeasure, RadarSoft.Common.TLayoutArea.Row)

460:                End If
470:            Else
480:                TolapChart1.Pivoting(objMeasure, RadarSoft.Common.TLayoutArea.Row)
490:            End If

510:            objMeasure.Grid.AxesLayout.MeasurePosition = objViewField.MeasurePosition
570:            objMeasure.Visible = True

580:        End If
590:    Next

620:    TolapChart1.EndUpdate()

        Exit Sub
' Erl() returns the last numbered label reached, so the log names the step that failed; EndUpdate
' then releases the earlier BeginUpdate so the chart is not left suspended.
subErr:
640:    Call modErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMain.ShowReportChartDynamic")
        TolapChart1.EndUpdate()
    End Sub


    ''' <summary>
    ''' Rebuilds the grid layout after ResetGrid clears it. With blnChartMode False a field saved as
    ''' a column goes to the Column axis and any other to Row, each at the IndexNumber it had when
    ''' saved; blnChartMode True swaps the axes. Measures are not pivoted here, only made visible,
    ''' with MeasurePosition copied to the grid's shared layout so the last found measure wins.
    ''' Names the grid does not contain are skipped.
    ''' </summary>
    Public Sub ShowReportGridDynamic(ByVal colHierarchy As cViewFields, ByVal colMeasure As cViewFields, ByVal blnChartMode As Boolean)
        'Err Handle
        On Error GoTo subErr

        ' IndexNumber goes through CShort below, so a value above 32767 raises an overflow that
        ' lands in subErr and the rest of the view is not applied.
        Dim objViewField As cViewField
        Dim objHierarchy As RadarSoft.WinForms.THierarchy
        Dim objMeasure As RadarSoft.WinForms.TMeasure
        Dim objLoopItem As Object

100:    ResetGrid()

110:    TolapGrid1.BeginUpdate()
        'Show Hierarchy
130:    For Each objLoopItem In colHierarchy.dicList
135:        objViewField = objLoopItem

140:        objHierarchy = TolapGrid1.Dimensions.FindHierarchyByDisplayName(objViewField.DisplayName)

150:        If objHierarchy IsNot Nothing Then
155:            If blnChartMode = False Then
160:                If objViewField.IsColumnField = False Then
170:                    TolapGrid1.Pivoting(objHierarchy, TLayoutArea.Row, CShort(objViewField.IndexNumber))

190:                Else
200:                    TolapGrid1.Pivoting(objHierarchy, TLayoutArea.Column, CShort(objViewField.IndexNumber))

220:                End If
230:            Else
240:                If objViewField.IsColumnField Then
250:                    TolapGrid1.Pivoting(objHierarchy, TLayoutArea.Row, CShort(objViewField.IndexNumber))

260:                Else
270:                    TolapGrid1.Pivoting(objHierarchy, TLayoutArea.Column, CShort(objViewField.IndexNumber))

280:                End If
290:            End If

300:        End If
340:    Next
        'Show Measure
370:    For Each objLoopItem In colMeasure.dicList
380:        objViewField = objLoopItem

390:        objMeasure = TolapGrid1.Measures.FindByDisplayName(objViewField.DisplayName)
400:        If objMeasure IsNot Nothing Then objMeasure.Grid.AxesLayout.MeasurePosition = objViewField.MeasurePosition
410:        If objMeasure IsNot Nothing Then
420:            objMeasure.Visible = True
430:        End If
440:    Next

460:    TolapGrid1.EndUpdate()

        Exit Sub
' Same pattern as the chart: log with the label reached, then end the update begun after
' ResetGrid.
subErr:
480:    Call modErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMain.ShowReportGridDynamic")
        TolapGrid1.EndUpdate()
    End Sub
    ''' <summary>
    ''' Loads a saved XML view file and applies it to both views; a missing file does nothing. Only
    ''' the first DIMENSIONS and first MEASURES element are read; each child's inner text becomes a
    ''' cViewField through FromText, and a display name already seen in the same section is dropped,
    ''' so a file listing Region twice keeps the first. The grid is applied before the chart, and
    ''' neither is touched unless both sections produced at least one entry.
    ''' </summary>
    Public Sub OpenCustomReport(ByVal strFullReportPath As String)
        Dim objXML As New XmlDocument
        Dim colHierarchy As New cViewFields
        Dim colMeasure As New cViewFields
        Dim objXMLNode As XmlNode
        Dim objXMLNodeList As XmlNodeList
        ' A new cViewField is created per child node so entries already added to a collection are
        ' not changed by later iterations.
        Dim objViewField As cViewField
        Dim lngLoop1 As Integer
        Dim lngLoop2 As Integer
        Dim lngItemCount As Integer
        ' Never set to True in this method, so both apply methods take their non-chart-mode branch
        ' whichever view was saved.
        Dim blnChartMode As Boolean = False

        'Err Handle
        On Error GoTo subErr

        'read the saved view from file
30:     If My.Computer.FileSystem.FileExists(strFullReportPath) Then
            ' Set before Load so the parser does not resolve external references named in the
            ' file.
            objXML.XmlResolver = Nothing
40:         objXML.Load(strFullReportPath)

180:        objXMLNodeList = objXML.GetElementsByTagName("DIMENSIONS")
190:        If objXMLNodeList IsNot Nothing Then
200:            If objXMLNodeList.Count > 0 Then
210:                lngItemCount = objXMLNodeList.Item(0).ChildNodes.Count
220:                For lngLoop1 = 0 To lngItemCount - 1
230:                    objXMLNode = objXMLNodeList.Item(0).ChildNodes.Item(lngLoop1)
240:                    objViewField = New cViewField()
250:                    objViewField.FromText(objXMLNode.InnerText)
260:                    If Not colHierarchy.dicList.Contains(objViewField.DisplayName) Then
270:                        colHierarchy.dicList.Add(objViewField, objViewField.DisplayName)
280:                    End If
290:                Next
300:            End If
310:        End If

320:        objXMLNodeList = objXML.GetElementsByTagName("MEASURES")
330:        If objXMLNodeList IsNot Nothing Then
340:            If objXMLNodeList.Count > 0 Then
350:                lngItemCount = objXMLNodeList.Item(0).ChildNodes.Count
360:                For lngLoop2 = 0 To lngItemCount - 1
370:                    objXMLNode = objXMLNodeList.Item(0).ChildNodes.Item(lngLoop2)
380:                    objViewField = New cViewField()
390:                    objViewField.FromText(objXMLNode.InnerText)
400:                    If Not colMeasure.dicList.Contains(objViewField.DisplayName) Then
420:                        colMeasure.dicList.Add(objViewField, objViewField.DisplayName)
430:                    End If
                    Next
                End If
            End If

450:        objXML = Nothing


900:        If (colHierarchy.dicList.Count > 0) And (colMeasure.dicList.Count > 0) Then

920:            ShowReportGridDynamic(colHierarchy, colMeasure, blnChartMode)
930:            ShowReportChartDynamic(colHierarchy, colMeasure, blnChartMode)

940:        End If

950:    End If

960:    colHierarchy = Nothing
970:    colMeasure = Nothing
        Exit Sub
' Reading and parsing finish before either apply call, so a load failure is logged here before
' either view is changed.
subErr:
990:    Call modErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMain.OpenCustomReport")
    End Sub
    ''' <summary>
    ''' Captures the layout of whichever tab is selected, chosen by its caption Chart or Grid, and
    ''' saves it. A hierarchy is kept only when its state is neither None nor Initialized; a measure
    ''' only when IsActive. Nothing is written unless at least one hierarchy and one measure were
    ''' collected. blnSaveAsInFile True takes the path from ShowSaveReportViewToFile; False asks for
    ''' a name through frmReportName and builds a path in the views folder.
    ''' </summary>
    Private Sub SaveOLAPViewFile(ByVal blnSaveAsInFile As Boolean)
        Dim colHierarchy As New cViewFields
        Dim colMeasure As New cViewFields
        Dim strReportName As String = ""
        Dim objDimensions As TDimensions = Nothing
        Dim objMeasures As TMeasures = Nothing
        Dim objViewField As cViewField
        ' Chooses which control's Measures collection supplies IndexNumber for each saved measure.
        Dim blnChartMode As Boolean = False
        Dim strFullReportPath As String = ""

        'Err Handle
        On Error GoTo subErr

        'Initialize Dimensions and Measures object
10:     If tcOLAP.SelectedTab.Text = "Chart" Then
20:         objDimensions = TolapChart1.Dimensions
30:         objMeasures = TolapChart1.Measures
35:         blnChartMode = True
40:     ElseIf tcOLAP.SelectedTab.Text = "Grid" Then
50:         objDimensions = TolapGrid1.Dimensions
60:         objMeasures = TolapGrid1.Measures
65:         blnChartMode = False
70:     End If

        '-----Save Hierarchy-----
        Dim objDimension As RadarSoft.WinForms.TDimension
        ' Each kept hierarchy records which axis holds it and its IndexOf position there, which
        ' ShowReportGridDynamic later passes back to Pivoting.
        Dim objHierarchy As RadarSoft.WinForms.THierarchy
100:    For Each objDimension In objDimensions
110:        For Each objHierarchy In objDimension.Hierarchies

120:            If objHierarchy.State <> THierarchyState.None And objHierarchy.State <> THierarchyState.Initialized Then

121:                objViewField = New cViewField()
122:                With objViewField
123:                    .DisplayName = objHierarchy.DisplayName
                        'check is ColumnField
124:                    If objDimension.Grid.AxesLayout.ColumnAxis.Contains(objHierarchy) Then
125:                        .IsColumnField = True
126:                        .IndexNumber = objDimension.Grid.AxesLayout.ColumnAxis.IndexOf(objHierarchy)
127:                    ElseIf objDimension.Grid.AxesLayout.RowAxis.Contains(objHierarchy) Then
128:                        .IsColumnField = False
129:                        .IndexNumber = objDimension.Grid.AxesLayout.RowAxis.IndexOf(objHierarchy)
                        End If

                    End With

130:                If Not colHierarchy.dicList.Contains(objViewField.DisplayName) Then
140:                    colHierarchy.dicList.Add(objViewField, objViewField.DisplayName)
150:                End If

170:            End If
180:        Next
190:    Next
        '-----Save Measure------
        Dim objMeasure As RadarSoft.WinForms.TMeasure
        ' Read from the shared axes layout, so every saved measure carries the same position
        ' value. IsColumnField is stored as the inverse of Visible: a hidden active measure is
        ' saved as True.
        Dim intMeasurePosition As Integer
200:    For Each objMeasure In objMeasures
210:        If objMeasure.IsActive Then
211:            intMeasurePosition = CInt(objMeasure.Grid.AxesLayout.MeasurePosition)
212:            objViewField = New cViewField()
213:            With objViewField
214:                .DisplayName = objMeasure.DisplayName
215:                .MeasurePosition = intMeasurePosition
216:                If objMeasure.Visible = False Then
217:                    .IsColumnField = True
218:                Else
219:                    .IsColumnField = False
220:                End If

221:                If blnChartMode Then
222:                    .IndexNumber = TolapChart1.Measures.IndexOf(objMeasure)
                    Else
224:                    .IndexNumber = TolapGrid1.Measures.IndexOf(objMeasure)
                    End If
                End With

230:            If Not colMeasure.dicList.Contains(objViewField.DisplayName) Then
240:                colMeasure.dicList.Add(objViewField, objViewField.DisplayName)
250:            End If
260:        End If
270:    Next

        'save as file
290:    If (colHierarchy.dicList.Count > 0) And (colMeasure.dicList.Count > 0) Then
291:        If blnSaveAsInFile Then
292:            strFullReportPath = ShowSaveReportViewToFile()
294:        Else
                'ask a name for the view
301:            frmReportName.ShowDialog()
311:            strReportName = frmReportName.strReportName
312:            frmReportName.Dispose()

320:            strFullReportPath = modGlobal.GetViewsFolder() & strReportName & ".olapreport"

330:            If My.Computer.FileSystem.FileExists(strFullReportPath) Then
331:                My.Computer.FileSystem.DeleteFile(strFullReportPath)
332:            End If
            End If


            ' An empty path from either branch skips writing; in the named branch a name such as
            ' Sales gives the views folder path followed by Sales.olapreport, and any existing
            ' file with that name was deleted first.
            If strFullReportPath <> "" Then
338:            SaveCustomReport(strFullReportPath, colHierarchy, colMeasure, blnChartMode)
            End If

340:    End If

350:    colHierarchy = Nothing
360:    colMeasure = Nothing
        Exit Sub
subErr:
        Call modErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.SaveOLAPViewFile")
    End Sub
    ''' <summary>
    ''' Writes the two collections to strFullReportPath as XML: a version declaration, an OSAVIEW
    ''' root carrying namespace and schema-location attributes, then a DIMENSIONS element with one
    ''' DIMENSION child per hierarchy and a MEASURES element with one MEASURE child per measure,
    ''' each holding the entry's ToText. An empty collection produces no section, Nothing entries
    ''' are skipped, and Save overwrites any existing file. OpenCustomReport reads these same
    ''' element names back.
    ''' </summary>
    Public Sub SaveCustomReport(ByVal strFullReportPath As String, ByRef colHierarchy As cViewFields, ByRef colMeasure As cViewFields, ByVal blnChartMode As Boolean)
        Dim objXML As New XmlDocument
        Dim objXMLElement As XmlElement
        Dim objXMLNode As XmlNode
        Dim objXMLAttKey As XmlAttribute
        Dim objXMLAttValue1 As XmlAttribute
        Dim objXMLAttValue2 As XmlAttribute
        Dim objViewField As cViewField
        Dim objLoopItem As Object

        ' Checked before On Error is set, so an empty path returns quietly instead of reaching the
        ' error handler.
        If strFullReportPath = "" Then
            Exit Sub
        End If

        'Err Handle
        On Error GoTo subErr

360:    objXML.AppendChild(objXML.CreateProcessingInstruction("xml", "version=""1.0"""))

440:    objXMLElement = objXML.CreateElement("OSAVIEW")
450:    objXMLAttKey = objXML.CreateAttribute("xmlns")
460:    objXMLAttValue1 = objXML.CreateAttribute("xmlns:xsi")
470:    objXMLAttValue2 = objXML.CreateAttribute("xsi:schemaLocation")
480:    objXMLElement.SetAttribute("xmlns", "http://www.vendor.example/xml")
490:    objXMLElement.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
500:    objXMLElement.SetAttribute("xsi:schemaLocation", "http://www.vendor.example/xml/SCOREPORTS.xsd")

510:    objXML.AppendChild(objXMLElement)

        'check for Hierarchies
730:    If colHierarchy.dicList.Count > 0 Then
740:        objXMLElement = objXML.CreateElement("DIMENSIONS")

750:        For Each objLoopItem In colHierarchy.dicList
760:            objViewField = objLoopItem
770:            If objViewField IsNot Nothing Then
780:                objXMLNode = objXMLElement.AppendChild(objXML.CreateElement("DIMENSION"))
790:                objXMLNode.InnerText = objViewField.ToText
800:            End If
810:        Next
820:        objXML.DocumentElement.AppendChild(objXMLElement.CloneNode(True))
        End If

        'check for Measures
850:    If colMeasure.dicList.Count > 0 Then
860:        objXMLElement = objXML.CreateElement("MEASURES")

870:        For Each objLoopItem In colMeasure.dicList
880:            objViewField = objLoopItem
890:            If objViewField IsNot Nothing Then
900:                objXMLNode = objXMLElement.AppendChild(objXML.CreateElement("MEASURE"))
910:                objXMLNode.InnerText = objViewField.ToText
920:            End If
930:        Next
940:        objXML.DocumentElement.AppendChild(objXMLElement.CloneNode(True))

950:    End If

960:    objXML.Save(strFullReportPath)

970:    Exit Sub
' Any XML or file-system error, such as a path that cannot be written, is logged here.
subErr:
        Call modErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.SaveCustomReport")
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        SubEnd()
    End Sub
    ''' <summary>
    ''' Tears down the form and ends the process. Resume Next lets every step run even if an earlier
    ''' one fails: drop the dialog form references, empty both layouts, clear the cube structure
    ''' trees, detach the cube's data source, dispose the grid, chart and cube, then the form. The
    ''' closing End statement stops the application at once, so no later code or form events run.
    ''' </summary>
    Private Sub SubEnd()
        'ensure everthing is shutdown and closed off
        'Err Handle
        On Error Resume Next

        If Not frmErrorReport Is Nothing Then frmErrorReport = Nothing
        If Not frmReportName Is Nothing Then frmReportName = Nothing
        If Not frmPredefinedViews Is Nothing Then frmPredefinedViews = Nothing

        Call ResetGrid()
        Call ResetChart()

        ' The trees are cleared and the data source detached before Dispose, so the controls are
        ' no longer tied to cube data when released.
        TolapChart1.CubeStructureTree.Nodes.Clear()
        TolapGrid1.CubeStructureTree.Nodes.Clear()
        Me.TolapCube1.DataSource = Nothing

        TolapGrid1.Dispose()
        TolapChart1.Dispose()
        TolapCube1.Dispose()
        Dispose()
        Finalize()
        Err.Clear()
        End
    End Sub
    ''' <summary>
    ''' Places the tab control directly under the toolstrip and fills the rest of the form,
    ''' subtracting fixed margins from the outer size; e.g. a 600-high form with the toolstrip at
    ''' top 0 and 25 high gives a tab height of 600 - 0 - 25 - 32 = 543. A minimized window is
    ''' skipped.
    ''' </summary>
    Private Sub frmMain_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If

        ' Set after the minimized check; any sizing error is ignored and then cleared.
        On Error Resume Next

        With tcOLAP
            .Top = tsOLAP.Top + tsOLAP.Height
            .Left = 0
            .Width = Me.Width - 6
            .Height = Me.Height - tsOLAP.Top - tsOLAP.Height - 32 'ensure the bottom of the tabcontrol is not covering the taskbar in windows.
        End With
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Both this menu item and the toolbar button pass True, so saving from them always goes
    ''' through ShowSaveReportViewToFile rather than the named-view prompt.
    ''' </summary>
    Private Sub SaveOLAPViewAsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveOLAPViewAsToolStripMenuItem.Click
        Call SaveOLAPViewFile(True)
    End Sub
    Private Sub EmptyChartGridToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EmptyChartGridToolStripMenuItem.Click
        EmptyGridChartReset()
    End Sub
    Private Sub tsSaveView_Click(sender As System.Object, e As System.EventArgs) Handles tsSaveView.Click
        Call SaveOLAPViewFile(True)
    End Sub
    Private Sub SynchronizeChartGridToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SynchronizeChartGridToolStripMenuItem.Click
        SynchronizeView()
    End Sub
    Private Sub tsSyncChartGrid_Click(sender As System.Object, e As System.EventArgs) Handles tsSyncChartGrid.Click
        SynchronizeView()
    End Sub
    ''' <summary>
    ''' Empties both layouts before detaching the data source and deactivating the cube; errors are
    ''' ignored so the cube is still closed if a reset step fails.
    ''' </summary>
    Private Sub CloseCubeToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseCubeToolStripMenuItem.Click
        'Err Handle
        On Error Resume Next

        ResetGrid()

        ResetChart()

        Me.TolapCube1.DataSource = Nothing
        Me.TolapCube1.Active = False
        Err.Clear()
    End Sub
End Class
