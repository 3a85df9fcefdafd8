' Turns a report key chosen from the predefined-views list into a pivot grid and a matching chart.
' It first settles which time measure labels to use: work labels from the work-field setting when
' a task is running, and duration labels otherwise. A Select Case then maps the key to a pair of
' dimensions and one measure. It passes them first to the grid routine and then to the chart
' routine, giving the chart the two dimensions in the reverse order. Any runtime error skips the
' rest and goes to the shared error handler.
Option Explicit On

#Region "Imports"

Imports RadarSoft.WinForms.GridChart
Imports RadarSoft.WinForms.Grid
Imports System.ComponentModel
Imports System.Threading
Imports vb = Microsoft.VisualBasic

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Report generator"

    ''' <summary>
    ''' strKey must match one of the report texts exactly. A key with no matching case, including an
    ''' empty one, falls through the Select, and neither show routine is called.
    ''' </summary>
    Public Sub subGridreports(ByVal strKey As String)

        ' Once an error is raised, control leaves at the failing call. So if the grid routine
        ' fails, the chart routine for that key does not run.
        On Error GoTo Err_Handler

        'If running task...
        '----------------------------------------------------------------
        Dim strTimeMesurement As String
        ' The show routines take these labels as measure names, so each string must match a
        ' measure name exactly. Both branches below set all four, so every time-based case gets a
        ' value.
        Dim strTimeMesurementMax As String
        Dim strTimeMesurementMin As String
        Dim strTimeMesurementAverage As String


        ' Only the time-based reports depend on this choice. The Cost and Items measures use the
        ' same labels in both modes.
        If (blnRunTask = True) Then
            ' The setting is compared as text. Only the exact string "0" selects Actual Work, and
            ' any other value, such as "1", selects Total Work.
            If objGeneralSettings.dicList.Item("tpoWorkFieldToUseForTaskItem") = "0" Then
                strTimeMesurement = "Actual Work (hrs)"
                strTimeMesurementMax = "Actual Work (Max)"
                strTimeMesurementMin = "Actual Work (Min)"
                strTimeMesurementAverage = "Actual Work (Average)"
            Else
                strTimeMesurement = "Total Work (hrs)"
                strTimeMesurementMax = "Total Work (Max)"
                strTimeMesurementMin = "Total Work (Min)"
                strTimeMesurementAverage = "Total Work (Average)"
            End If

            'If testing templates...
            '-----------------------------------------------------------------
        Else
            strTimeMesurement = "Duration (hrs)"
            strTimeMesurementMax = "Duration (Max)"
            strTimeMesurementMin = "Duration (Min)"
            strTimeMesurementAverage = "Duration (Average)"
        End If

        ' Each grid call takes the two dimensions in one order, and the chart call takes them
        ' swapped, with the flag set to True. Single-dimension reports leave the other argument
        ' empty. Example: with a running task and the setting "0", "Maximum Time per Project"
        ' gives the grid ("", "Tasks per Project", "Actual Work (Max)", False) and the chart
        ' ("Tasks per Project", "", "Actual Work (Max)", True).
        Select Case strKey
            ' Cost measure labels are fixed strings, unlike the time labels chosen above.
            Case "Average Cost per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", _
                "Cost (Average)", False)
                ShowReportChart2Dimensions1Measure("Reported By", "", _
                    "Cost (Average)", True)

            Case "Average Cost per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", _
                "Cost (Average)", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "", _
                   "Cost (Average)", True)

            ' For project-and-member reports, the member goes in the grid's first slot and the
            ' project in its second. The chart receives them the other way round.
            Case "Average Cost per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", _
                "Cost (Average)", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", _
                  "Cost (Average)", True)

            Case "Average Time per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", strTimeMesurementAverage, False)

                ShowReportChart2Dimensions1Measure("Reported By", "", strTimeMesurementAverage, True)

            Case "Average Time per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", strTimeMesurementAverage, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "", strTimeMesurementAverage, True)

            Case "Average Time per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", strTimeMesurementAverage, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", strTimeMesurementAverage, True)

            Case "Items Count by Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", "Items", False)

                ShowReportChart2Dimensions1Measure("Reported By", "", "Items", True)

            Case "Items Count by Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", "Items", False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "", "Items", True)

            Case "Items Count by Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", "Items", False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", "Items", True)

            Case "Items Count by Approver"
                ShowReportGrid2Dimensions1Measure("", "Approved By", "Items", False)

                ShowReportChart2Dimensions1Measure("Approved By", "", "Items", True)

            ' In approver pairs, the approver takes the grid's first slot and the chart's second.
            ' The member or project takes the remaining slot.
            Case "Items Count by Approver and Member"
                ShowReportGrid2Dimensions1Measure("Approved By", "Reported By", "Items", False)

                ShowReportChart2Dimensions1Measure("Reported By", "Approved By", "Items", True)

            Case "Items Count by Approver and Project"
                ShowReportGrid2Dimensions1Measure("Approved By", "Tasks per Project", "Items", False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "Approved By", "Items", True)

            ' Date reports put the date in the grid's first slot and the chart's second. This is
            ' the reverse of single member, project and approver reports, which put their one
            ' dimension second in the grid.
            Case "Items Count by Reported Date"
                ShowReportGrid2Dimensions1Measure("Reported Date", "", "Items", False)

                ShowReportChart2Dimensions1Measure("", "Reported Date", "Items", True)

            Case "Items Count by Start Date"
                ShowReportGrid2Dimensions1Measure("Start Date", "", "Items", False)

                ShowReportChart2Dimensions1Measure("", "Start Date", "Items", True)

            Case "Maximum Cost per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", _
                "Cost (Max)", False)
                ShowReportChart2Dimensions1Measure("Reported By", "", _
                    "Cost (Max)", True)

            Case "Maximum Cost per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", _
                "Cost (Max)", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "", _
                  "Cost (Max)", True)

            Case "Maximum Cost per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", _
                "Cost (Max)", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", _
                  "Cost (Max)", True)

            Case "Maximum Time per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", strTimeMesurementMax, False)

                ShowReportChart2Dimensions1Measure("Reported By", "", strTimeMesurementMax, True)

            Case "Maximum Time per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", strTimeMesurementMax, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "", strTimeMesurementMax, True)

            Case "Maximum Time per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", strTimeMesurementMax, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", strTimeMesurementMax, True)

            Case "Minimum Cost per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", _
                "Cost (Min)", False)
                ShowReportChart2Dimensions1Measure("Reported By", "", _
                  "Cost (Min)", True)

            Case "Minimum Cost per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", _
                "Cost (Min)", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "", _
                  "Cost (Min)", True)

            Case "Minimum Cost per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", _
                "Cost (Min)", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", _
                  "Cost (Min)", True)

            Case "Minimum Time per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", strTimeMesurementMin, False)

                ShowReportChart2Dimensions1Measure("Reported By", "", strTimeMesurementMin, True)

            Case "Minimum Time per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", strTimeMesurementMin, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "", strTimeMesurementMin, True)

            Case "Minimum Time per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", strTimeMesurementMin, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", strTimeMesurementMin, True)

            ' The sum measure is named "Total Cost", not in the "Cost (...)" form that the
            ' average, maximum and minimum cost reports use.
            Case "Total Cost per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", "Total Cost", False)
                ShowReportChart2Dimensions1Measure("Reported By", "", "Total Cost", True)

            Case "Total Cost per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", "Total Cost", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "", "Total Cost", True)

            Case "Total Cost per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", "Total Cost", False)
                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", "Total Cost", True)

            ' Total time uses the unsuffixed label, for example "Duration (hrs)" when no task is
            ' running.
            Case "Total Time per Member"
                ShowReportGrid2Dimensions1Measure("", "Reported By", strTimeMesurement, False)

                ShowReportChart2Dimensions1Measure("Reported By", "", strTimeMesurement, True)

            Case "Total Time per Project"
                ShowReportGrid2Dimensions1Measure("", "Tasks per Project", _
                                    strTimeMesurement, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "", strTimeMesurement, True)

            Case "Total Time per Project and Member"
                ShowReportGrid2Dimensions1Measure("Reported By", "Tasks per Project", _
                                    strTimeMesurement, False)

                ShowReportChart2Dimensions1Measure("Tasks per Project", "Reported By", strTimeMesurement, True)
        End Select


        ' This keeps the normal path from running into the handler below.
        Exit Sub

Err_Handler:
        ' Passes the error text, number and Erl together with the routine name. The sub then
        ' exits, so any show call not yet made for this key is skipped.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, _
                      "fMain.subGridreports")
        Exit Sub
    End Sub
#End Region

End Class
