' Loads export appearance settings for the grid and the chart from stored per-user values, and
' builds or opens pivot views on those two controls. ReadSettingsFromRegistry copies each stored
' value onto the matching export option, turning integers into colors and strings into fonts. The
' two ShowReport methods reset a control, then inside a BeginUpdate/EndUpdate pair place a row
' hierarchy, a column hierarchy and a measure, each found by display name. OpenPredefinedViews
' shows a modal picker and passes the chosen key to subGridreports. The click handlers route menu
' and toolbar clicks to these routines.
Option Explicit On

Imports RadarSoft.WinForms.Grid
Imports RadarSoft.WinForms.GridChart
Imports RadarSoft.Common
Imports RadarSoft.WinForms
Imports Microsoft.Win32

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Overwrites the grid's export options and then the chart's with stored values. Under Resume
	''' Next, a read, conversion or font parse that fails skips only that one assignment. The
	''' property keeps whatever value it had, and the remaining settings still load.
	''' </summary>
	Private Sub ReadSettingsFromRegistry()
		On Error Resume Next

		' This check runs before any read, so whatever SaveSettingsToRegistry stores from the
		' current options is already in place when the reads below start on a missing key.
		If Not (mRegistry.KeyExists(RegistryHive.CurrentUser, "Software\PeldeNor\TTO\GridSettings")) Then
			SaveSettingsToRegistry()
		End If

		With TolapGrid1.OLAPExport
			.Skin = ReadGridSettings("Skin")
			.Options.Author = ReadGridSettings("Author")
			.Options.Title = ReadGridSettings("Title")
			.Options.PageOrientation = ReadGridSettings("PageOrientation")
			.Options.PageBreakeMode = ReadGridSettings("PageBreakeMode")
			.Options.PrintColCaptions = ReadGridSettings("PrintColCaptions")
			.Options.PrintRowCaptions = ReadGridSettings("PrintRowCaptions")
			.Options.Unit = ReadGridSettings("Unit")
			.Options.CellCaptionView.AlignLine = ReadGridSettings("CellCaptionView.AlignLine")
			.Options.CellCaptionView.AlignText = ReadGridSettings("CellCaptionView.AlignText")
			' Colors are stored as a packed 32-bit ARGB integer. For example, -16777216 is hex
			' FF000000, which FromArgb turns into opaque black. A value that CInt cannot convert
			' leaves the previous color.
			.Options.CellCaptionView.Background = Color.FromArgb(CInt(ReadGridSettings("CellCaptionView.Background")))
			.Options.CellCaptionView.BorderColor = Color.FromArgb(CInt(ReadGridSettings("CellCaptionView.BorderColor")))
			' GetFontFromString rebuilds a Font from its stored text form. The same six-property
			' pattern repeats for each cell view below.
			.Options.CellCaptionView.Font = GetFontFromString(ReadGridSettings("CellCaptionView.font"))
			.Options.CellCaptionView.ForeColor = Color.FromArgb(CInt(ReadGridSettings("CellCaptionView.ForeColor")))

			.Options.CellDataTotalView.AlignLine = ReadGridSettings("CellDataTotalView.AlignLine")
			.Options.CellDataTotalView.AlignText = ReadGridSettings("CellDataTotalView.AlignText")
			.Options.CellDataTotalView.Background = Color.FromArgb(CInt(ReadGridSettings("CellDataTotalView.Background")))
			.Options.CellDataTotalView.BorderColor = Color.FromArgb(CInt(ReadGridSettings("CellDataTotalView.BorderColor")))
			.Options.CellDataTotalView.Font = GetFontFromString(ReadGridSettings("CellDataTotalView.Font"))
			.Options.CellDataTotalView.ForeColor = Color.FromArgb(CInt(ReadGridSettings("CellDataTotalView.ForeColor")))

			.Options.CellDataView.AlignLine = ReadGridSettings("CellDataView.AlignLine")
			.Options.CellDataView.AlignText = ReadGridSettings("CellDataView.AlignText")
			.Options.CellDataView.Background = Color.FromArgb(CInt(ReadGridSettings("CellDataView.Background")))
			.Options.CellDataView.BorderColor = Color.FromArgb(CInt(ReadGridSettings("CellDataView.BorderColor")))
			.Options.CellDataView.Font = GetFontFromString(ReadGridSettings("CellDataView.Font"))
			.Options.CellDataView.ForeColor = Color.FromArgb(CInt(ReadGridSettings("CellDataView.ForeColor")))

			.Options.CellGroupView.AlignLine = ReadGridSettings("CellGroupView.AlignLine")
			.Options.CellGroupView.AlignText = ReadGridSettings("CellGroupView.AlignText")
			.Options.CellGroupView.Background = Color.FromArgb(CInt(ReadGridSettings("CellGroupView.Background")))
			.Options.CellGroupView.BorderColor = Color.FromArgb(CInt(ReadGridSettings("CellGroupView.BorderColor")))
			.Options.CellGroupView.Font = GetFontFromString(ReadGridSettings("CellGroupView.Font"))
			.Options.CellGroupView.ForeColor = Color.FromArgb(CInt(ReadGridSettings("CellGroupView.ForeColor")))

			.Options.CellMemberTotalView.AlignLine = ReadGridSettings("CellMemberTotalView.AlignLine")
			.Options.CellMemberTotalView.AlignText = ReadGridSettings("CellMemberTotalView.AlignText")
			.Options.CellMemberTotalView.Background = Color.FromArgb(CInt(ReadGridSettings("CellMemberTotalView.Background")))
			.Options.CellMemberTotalView.BorderColor = Color.FromArgb(CInt(ReadGridSettings("CellMemberTotalView.BorderColor")))
			.Options.CellMemberTotalView.Font = GetFontFromString(ReadGridSettings("CellMemberTotalView.Font"))
			.Options.CellMemberTotalView.ForeColor = Color.FromArgb(CInt(ReadGridSettings("CellMemberTotalView.ForeColor")))

			.Options.CellMemberView.AlignLine = ReadGridSettings("CellMemberView.AlignLine")
			.Options.CellMemberView.AlignText = ReadGridSettings("CellMemberView.AlignText")
			.Options.CellMemberView.Background = Color.FromArgb(CInt(ReadGridSettings("CellMemberView.Background")))
			.Options.CellMemberView.BorderColor = Color.FromArgb(CInt(ReadGridSettings("CellMemberView.BorderColor")))
			.Options.CellMemberView.Font = GetFontFromString(ReadGridSettings("CellMemberView.Font"))
			.Options.CellMemberView.ForeColor = Color.FromArgb(CInt(ReadGridSettings("CellMemberView.ForeColor")))

		End With

		' This block sets the same properties as the grid block but reads them through
		' ReadChartSettings, so the chart keeps its own export settings apart from the grid's.
		With TolapChart1.OLAPExport
			.Skin = ReadChartSettings("Skin")
			.Options.Author = ReadChartSettings("Author")
			.Options.Title = ReadChartSettings("Title")
			.Options.PageOrientation = ReadChartSettings("PageOrientation")
			.Options.PageBreakeMode = ReadChartSettings("PageBreakeMode")
			.Options.PrintColCaptions = ReadChartSettings("PrintColCaptions")
			.Options.PrintRowCaptions = ReadChartSettings("PrintRowCaptions")
			.Options.Unit = ReadChartSettings("Unit")
			.Options.CellCaptionView.AlignLine = ReadChartSettings("CellCaptionView.AlignLine")
			.Options.CellCaptionView.AlignText = ReadChartSettings("CellCaptionView.AlignText")
			.Options.CellCaptionView.Background = Color.FromArgb(CInt(ReadChartSettings("CellCaptionView.Background")))
			.Options.CellCaptionView.BorderColor = Color.FromArgb(CInt(ReadChartSettings("CellCaptionView.BorderColor")))
			.Options.CellCaptionView.Font = GetFontFromString(ReadChartSettings("CellCaptionView.font"))
			.Options.CellCaptionView.ForeColor = Color.FromArgb(CInt(ReadChartSettings("CellCaptionView.ForeColor")))

			.Options.CellDataTotalView.AlignLine = ReadChartSettings("CellDataTotalView.AlignLine")
			.Options.CellDataTotalView.AlignText = ReadChartSettings("CellDataTotalView.AlignText")
			.Options.CellDataTotalView.Background = Color.FromArgb(CInt(ReadChartSettings("CellDataTotalView.Background")))
			.Options.CellDataTotalView.BorderColor = Color.FromArgb(CInt(ReadChartSettings("CellDataTotalView.BorderColor")))
			.Options.CellDataTotalView.Font = GetFontFromString(ReadChartSettings("CellDataTotalView.Font"))
			.Options.CellDataTotalView.ForeColor = Color.FromArgb(CInt(ReadChartSettings("CellDataTotalView.ForeColor")))

			.Options.CellDataView.AlignLine = ReadChartSettings("CellDataView.AlignLine")
			.Options.CellDataView.AlignText = ReadChartSettings("CellDataView.AlignText")
			.Options.CellDataView.Background = Color.FromArgb(CInt(ReadChartSettings("CellDataView.Background")))
			.Options.CellDataView.BorderColor = Color.FromArgb(CInt(ReadChartSettings("CellDataView.BorderColor")))
			.Options.CellDataView.Font = GetFontFromString(ReadChartSettings("CellDataView.Font"))
			.Options.CellDataView.ForeColor = Color.FromArgb(CInt(ReadChartSettings("CellDataView.ForeColor")))

			.Options.CellGroupView.AlignLine = ReadChartSettings("CellGroupView.AlignLine")
			.Options.CellGroupView.AlignText = ReadChartSettings("CellGroupView.AlignText")
			.Options.CellGroupView.Background = Color.FromArgb(CInt(ReadChartSettings("CellGroupView.Background")))
			.Options.CellGroupView.BorderColor = Color.FromArgb(CInt(ReadChartSettings("CellGroupView.BorderColor")))
			.Options.CellGroupView.Font = GetFontFromString(ReadChartSettings("CellGroupView.Font"))
			.Options.CellGroupView.ForeColor = Color.FromArgb(CInt(ReadChartSettings("CellGroupView.ForeColor")))

			.Options.CellMemberTotalView.AlignLine = ReadChartSettings("CellMemberTotalView.AlignLine")
			.Options.CellMemberTotalView.AlignText = ReadChartSettings("CellMemberTotalView.AlignText")
			.Options.CellMemberTotalView.Background = Color.FromArgb(CInt(ReadChartSettings("CellMemberTotalView.Background")))
			.Options.CellMemberTotalView.BorderColor = Color.FromArgb(CInt(ReadChartSettings("CellMemberTotalView.BorderColor")))
			.Options.CellMemberTotalView.Font = GetFontFromString(ReadChartSettings("CellMemberTotalView.Font"))
			.Options.CellMemberTotalView.ForeColor = Color.FromArgb(CInt(ReadChartSettings("CellMemberTotalView.ForeColor")))

			.Options.CellMemberView.AlignLine = ReadChartSettings("CellMemberView.AlignLine")
			.Options.CellMemberView.AlignText = ReadChartSettings("CellMemberView.AlignText")
			.Options.CellMemberView.Background = Color.FromArgb(CInt(ReadChartSettings("CellMemberView.Background")))
			.Options.CellMemberView.BorderColor = Color.FromArgb(CInt(ReadChartSettings("CellMemberView.BorderColor")))
			.Options.CellMemberView.Font = GetFontFromString(ReadChartSettings("CellMemberView.Font"))
			.Options.CellMemberView.ForeColor = Color.FromArgb(CInt(ReadChartSettings("CellMemberView.ForeColor")))
		End With
		' Resume Next leaves the last failure in Err. Clearing it keeps a caller that inspects Err
		' from seeing an error from a skipped setting.
		Err.Clear()
	End Sub
	''open a report

	Public Sub ShowReportGrid2Dimensions1Measure(ByVal ColDimension As String, ByVal RowDimension As String, ByVal sMeasure As String, Optional ByVal blnRow As Boolean = False)
100:
		' The reset runs before the handler is armed. An error inside it is not routed to ErrHandler and
		' goes to the caller.
		ResetGrid()
110:
		On Error GoTo ErrHandler
120:
		' Layout changes are batched between BeginUpdate and EndUpdate. Both the normal exit and
		' ErrHandler call EndUpdate, so the grid is not left in update mode after a failure.
		TolapGrid1.BeginUpdate()
150:

		' Each lookup is by display name. A name that finds no hierarchy is skipped without an
		' error, so a wrong name gives a report with that axis left empty.
		Dim hir As RadarSoft.WinForms.THierarchy = TolapGrid1.Dimensions.FindHierarchyByDisplayName(RowDimension)
170:
		If hir Is Nothing = False Then
180:
			' PivotingLast appends the hierarchy at the end of the row area, after anything
			' already placed there. The row axis is filled before the column axis.
			TolapGrid1.PivotingLast(hir, RadarSoft.Common.TLayoutArea.larRows)
190:
		End If
210:
		hir = TolapGrid1.Dimensions.FindHierarchyByDisplayName(ColDimension)
220:
		If hir Is Nothing = False Then
230:
			TolapGrid1.PivotingLast(hir, RadarSoft.Common.TLayoutArea.larColumns)
240:
		End If
260:
		Dim Meas As RadarSoft.WinForms.TMeasure = TolapGrid1.Measures.FindByDisplayName(sMeasure)

270:
280:
		If Meas Is Nothing = False Then
290:
			' The grid version only makes the measure visible; it does not pivot the measure onto
			' rows or columns.
			Meas.Visible = True
300:
		End If
310:


320:
		TolapGrid1.EndUpdate()
		Exit Sub
ErrHandler:
		' Erl returns the last numeric label passed before the failure. An error in the column
		' pivot, for instance, is reported with 230.
		subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.ShowReportGrid2Dimensions1Measure")
		TolapGrid1.EndUpdate()
	End Sub

	Public Sub ShowReportChart2Dimensions1Measure(ByVal colDimension As String, ByVal rowDimension As String, ByVal sMeasure As String, Optional ByVal blnRow As Boolean = False)
100:
		' As with the grid, an error raised by the reset goes to the caller rather than to ErrHandler.
		ResetChart()
110:
		On Error GoTo ErrHandler
120:
		TolapChart1.BeginUpdate()
160:
		' This follows the same steps as the grid version, with the row dimension placed before
		' the column dimension, and a missing name is skipped silently.
		Dim hir As RadarSoft.WinForms.THierarchy = TolapChart1.Dimensions.FindHierarchyByDisplayName(rowDimension)
180:
		If hir Is Nothing = False Then
190:
			TolapChart1.PivotingLast(hir, RadarSoft.Common.TLayoutArea.larRows)
200:
		End If
220:
		hir = TolapChart1.Dimensions.FindHierarchyByDisplayName(colDimension)
230:
		If hir Is Nothing = False Then
240:
			TolapChart1.PivotingLast(hir, RadarSoft.Common.TLayoutArea.larColumns)
260:
		End If
280:
		Dim Meas As RadarSoft.WinForms.TMeasure = TolapChart1.Measures.FindByDisplayName(sMeasure)

290:
		If Meas Is Nothing = False Then
			' Unlike the grid version, the measure is placed on an axis. It goes to rows when
			' blnRow is True, and to columns otherwise, which is the default.
			If blnRow = True Then
				TolapChart1.Pivoting(Meas, RadarSoft.Common.TLayoutArea.larRows)
			Else
				TolapChart1.Pivoting(Meas, RadarSoft.Common.TLayoutArea.larColumns)
			End If
300:
310:
			Meas.Visible = True
320:
		End If


340:
		TolapChart1.EndUpdate()
		Exit Sub
ErrHandler:
		' Here an error in the measure pivot is reported with 290, the last label passed before
		' it.
		subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMain.ShowReportChart2Dimensions1Measure")
		TolapChart1.EndUpdate()
	End Sub


	Private Sub PredefinedViewsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PredefinedViewsToolStripMenuItem.Click
		OpenPredefinedViews()
	End Sub

	''' <summary>
	''' Both the menu item and the toolbar button call this routine, so a chosen view loads the same
	''' way from either.
	''' </summary>
	Private Sub OpenPredefinedViews()
		On Error GoTo ErrHandler
10:
		Dim sPredefinedView As String = ""
20:
		' ShowDialog is modal, so the selected key is read only after the picker has closed.
		frmPredefinedViews.ShowDialog()
30:
		sPredefinedView = frmPredefinedViews.SelectedViewKey
40:
		' The reference is cleared only after the key has been copied into sPredefinedView.
		frmPredefinedViews = Nothing
50:
		' An empty key leaves both the current report and the window title unchanged.
		If sPredefinedView <> "" Then
60:
			Call subGridreports(sPredefinedView)
			' The title is set only after subGridreports returns. If subGridreports raises an
			' error, ErrHandler takes over and the title keeps its old text. A key of Sales, for
			' example, makes the title end with (Sales).
			Me.Text = "Team TimeSheet OLAP Statistics - (" & sPredefinedView & ")"
70:
		End If
		Exit Sub
ErrHandler:
		subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMain.OpenPredefinedViews")
	End Sub


	Private Sub tsPredefinedViews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsPredefinedViews.Click
		OpenPredefinedViews()
	End Sub

	Private Sub tsOpenView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsOpenView.Click
		' Opening a saved view from a file goes through ShowOpenReportViewFromFile rather than
		' through the predefined-view picker.
		ShowOpenReportViewFromFile()
	End Sub
End Class
