' Builds the task analysis cube that the main form's grid and chart display. subLoadTaskCube
' resets both views and reads reported tasks through ADO.NET: every row in admin statistics mode,
' otherwise only the given user's rows. It then registers measures, one dimension per task column,
' optional custom-field members taken from the general settings, and date hierarchies built by
' AddDateHierarchy, and finally activates the cube and binds grid and chart to it. Calculated
' measures have no source column; TolapCube1_OnCalculateField fills them row by row, matching them
' by caption and working from stored minutes and dates. TolapCube1 is the shared state: the loader
' clears and adds its fields while the cube is inactive and sets Active only after every measure
' and hierarchy exists.
#Region "Imports"
Imports RadarSoft.WinForms
Imports RadarSoft.WinForms.Desktop
Imports RadarSoft.WinForms.Grid
Imports RadarSoft.WinForms.GridChart
Imports RadarSoft.Common
#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Cube Data - Task"

    ''' <summary>
    ''' Rebuilds TolapCube1 from the tReportedTasks table reached through strConn. strUserName is
    ''' used only outside admin statistics mode, where it limits rows to that reporter. On an empty
    ''' result it exits early, leaving the cube cleared and inactive and the views reset.
    ''' </summary>
    Public Sub subLoadTaskCube(ByVal strConn As String, Optional ByVal strUserName As String = "")
        'open team time sheet main OLAP cube
        '=====================================
        Dim MyDs As New DataSet
        ' Starts as an empty placeholder and is replaced by the first table of the filled DataSet;
        ' if Fill returns no tables it stays empty and the cube-building block is skipped.
        Dim MyTable As New DataTable
        ' Only the connection string is set here; the data adapter opens and closes the connection
        ' itself during Fill, so no explicit Open call appears.
        Dim objMyConn As New OleDb.OleDbConnection
        Dim objMyDataAdapter As OleDb.OleDbDataAdapter

        ' Any runtime error below jumps to ErrHandler. The numeric labels on later lines let Erl
        ' report the last labelled step reached before the failure.
        On Error GoTo ErrHandler
110:
140:    Dim objActivityHierarchy As TCubeHierarchy
150:    Dim objProjectHierarchy As TCubeHierarchy
160:    Dim fieldMeasure As TCubeMeasure
170:
180:    Dim strCustomFieldCaption As String = ""

        'End cube and grid rendering for previous cubes (if any)
200:    ResetGrid()
        'End chart rendering for previous cubes (if any)
210:    ResetChart()
        'Inactive the cube that user previously loaded
220:    TolapCube1.Active = False

        'clear cube fields for new sheet
230:    TolapCube1.Measures.Clear()
240:    TolapCube1.Dimensions.Clear()

        'USES ADO.NET to connect to the DB

        ' Set CONNECTION STRING
        '============================
260:    objMyConn.ConnectionString = strConn

        ' Fill a DataSet with data from tReportedTasks table
        '=======================================================
        Dim strSQL As String
280:    If blnAdminModeForStatistics Then
            ' Admin statistics mode reads every reporter's tasks with no filter, so the cube
            ' aggregates the whole team.
            strSQL = "Select * FROM tReportedTasks"
290:    Else
300:        strSQL = "Select * FROM tReportedTasks where ReportedBy = ?"
        End If
340:    objMyDataAdapter = New OleDb.OleDbDataAdapter(strSQL, objMyConn)
        ' OleDb matches parameters by position against the "?" placeholder, not by name, so this
        ' single parameter binds to ReportedBy whatever it is called.
        If Not blnAdminModeForStatistics Then
            ' If(strUserName, "") turns a Nothing user name into an empty string, so the query
            ' runs and matches ReportedBy = '' instead of failing on a null parameter.
            objMyDataAdapter.SelectCommand.Parameters.AddWithValue("@ReportedBy", If(strUserName, ""))
        End If

        ' Populate DataSet
        '=================
360:    objMyDataAdapter.Fill(MyDs)
370:    If MyDs.Tables.Count > 0 Then
380:        MyTable = MyDs.Tables(0)
            ' An empty table is handled before any field is added to the cube. Because the cube
            ' was already cleared and deactivated above, the grid and chart stay blank and are not
            ' rebound to it.
            If MyTable.Rows.Count = 0 Then
                MsgBox("There are no reported task data in the database yet!" & vbNewLine & _
                    "Publish a few task items from Outlook first and try again!", _
                    MsgBoxStyle.Critical)
                ' Leaving here skips the grid and chart binding at the end of the method, so the
                ' previous cube is not shown again.
                Exit Sub
            End If

            'Assign DataTable to cube
            '========================
390:        TolapCube1.DataSource = MyTable

            ' Add Cube MEASURES
            '==================
            With TolapCube1
410:            '
                ' This (ID) items is a dependent measure for AVERAGE, MAX, MIN
                '=============================================================
420:            fieldMeasure = .AddMeasure(MyTable, "ID", "Items")
430:            fieldMeasure.DefaultFormat = ""
440:            fieldMeasure.AggregateFunction = TFunction.Count
                '===============================================================================================
                '
                '
                ' Total Cost. Reason: This TotalCost items is a dependent mesaure, so that we add it to the cube
                '=================================================================================================
460:            fieldMeasure = .AddMeasure(MyTable, "TotalCost", "Total Cost")
470:            fieldMeasure.AggregateFunction = TFunction.Sum
480:            fieldMeasure = .AddMeasure(MyTable, "TotalCost", "Cost (Average)")
490:            fieldMeasure.DefaultFormat = ""
500:            fieldMeasure.AggregateFunction = TFunction.Avg
520:            fieldMeasure = .AddMeasure(MyTable, "TotalCost", "Cost (Max)")
530:            fieldMeasure.DefaultFormat = ""
540:            fieldMeasure.AggregateFunction = TFunction.Max
560:            fieldMeasure = .AddMeasure(MyTable, "TotalCost", "Cost (Min)")
570:            fieldMeasure.DefaultFormat = ""
580:            fieldMeasure.AggregateFunction = TFunction.Min
                '=================================================================================================
                '
                ' Total Work
                ' This TotalWork items is a dependent measure for AVERAGE, MAX, MIN
                '==================================================================
600:            fieldMeasure = .AddMeasure(MyTable, "TotalWork", "Total Work")
610:            fieldMeasure.DefaultFormat = ""
620:            fieldMeasure.AggregateFunction = TFunction.Sum
640:            fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Double), "Total Work (hrs)")
650:            fieldMeasure.DefaultFormat = ""
660:            fieldMeasure.AggregateFunction = TFunction.Sum
680:            fieldMeasure = .AddMeasure(MyTable, "TotalWork", "Total Work (Average)")
690:            fieldMeasure.DefaultFormat = ""
700:            fieldMeasure.AggregateFunction = TFunction.Avg
720:            fieldMeasure = .AddMeasure(MyTable, "TotalWork", "Total Work (Max)")
730:            fieldMeasure.DefaultFormat = ""
740:            fieldMeasure.AggregateFunction = TFunction.Max
760:            fieldMeasure = .AddMeasure(MyTable, "TotalWork", "Total Work (Min)")
770:            fieldMeasure.DefaultFormat = ""
780:            fieldMeasure.AggregateFunction = TFunction.Min
                '===================================================================
                '
                ' Actual Work
                ' This actual work items is a dependent measure for AVERAGE, MAX, MIN
                '=======================================================================
800:            fieldMeasure = .AddMeasure(MyTable, "ActualWork", "Actual Work")
810:            fieldMeasure.DefaultFormat = ""
820:            fieldMeasure.AggregateFunction = TFunction.Sum
840:            fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Double), "Actual Work (hrs)")
850:            fieldMeasure.DefaultFormat = ""
860:            fieldMeasure.AggregateFunction = TFunction.Sum
880:            fieldMeasure = .AddMeasure(MyTable, "ActualWork", "Actual Work (Average)")
890:            fieldMeasure.DefaultFormat = ""
900:            fieldMeasure.AggregateFunction = TFunction.Avg
920:            fieldMeasure = .AddMeasure(MyTable, "ActualWork", "Actual Work (Max)")
930:            fieldMeasure.DefaultFormat = ""
940:            fieldMeasure.AggregateFunction = TFunction.Max
960:            fieldMeasure = .AddMeasure(MyTable, "ActualWork", "Actual Work (Min)")
970:            fieldMeasure.DefaultFormat = ""
980:            fieldMeasure.AggregateFunction = TFunction.Min
                '========================================================================

                '=================================================================================================
                '
                ' Total Days between Start Date and Due Date
                '=================================================================================================
1000:           fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Long), "Days between Start Date and Due Date")
1010:           fieldMeasure.DefaultFormat = ""


1020:           fieldMeasure.AggregateFunction = TFunction.Sum
1030:           fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Long), "Days between Start Date and Completed Date")
1040:           fieldMeasure.DefaultFormat = ""
1050:           fieldMeasure.AggregateFunction = TFunction.Sum
                ' Evaluate Start to Reported Date (Difference between Start Date and Reported Date (When item reported))
1070:           fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Long), "Days between Start Date and Reported Date")
1080:           fieldMeasure.DefaultFormat = ""
1090:           fieldMeasure.AggregateFunction = TFunction.Sum
1100:           fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Long), "Days between Due Date and Completed Date")
1110:           fieldMeasure.DefaultFormat = ""
1120:           fieldMeasure.AggregateFunction = TFunction.Sum
                ' Evaluate Due to Reported Date
1130:           fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Long), "Days between Due Date and Reported Date")
1140:           fieldMeasure.DefaultFormat = ""
1150:           fieldMeasure.AggregateFunction = TFunction.Sum
                'Evaluate Completed To Reported Date 
1170:           fieldMeasure = .AddCalculatedMeasure(MyTable, GetType(Long), "Days between Completed Date and Reported Date")
1180:           fieldMeasure.DefaultFormat = ""
1190:           fieldMeasure.AggregateFunction = TFunction.Sum

                ' The calculated measures registered above get their values only from
                ' TolapCube1_OnCalculateField, which writes each one by its caption, so a caption
                ' changed here must also be changed there. Resume Next makes the settings lookups
                ' below non-fatal: a failing lookup or add is skipped and the load continues
                ' without that custom field.
                On Error Resume Next
                ' A custom field counts as active when its key exists and its value is anything
                ' other than "0". Its trimmed title becomes the caption; for example a title of "
                ' Region " gives "Region", and a blank title gives "Custom Field 9".
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField9") Then
1191:               If objGeneralSettings.dicList.Item("tpoActiveCustomField9") <> "0" Then
1192:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField9"))
1193:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 9"

1194:                   fieldMeasure = .AddMeasure(MyTable, "Field9Value", strCustomFieldCaption)
1195:                   fieldMeasure.DefaultFormat = ""
1196:                   fieldMeasure.AggregateFunction = TFunction.Sum
                    End If
                End If

                ' strCustomFieldCaption is shared scratch, overwritten by each custom-field block,
                ' so each block must set it before use. Only fields 9 and 10 are added as summed
                ' measures.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField10") Then
1198:               If objGeneralSettings.dicList.Item("tpoActiveCustomField10") <> "0" Then
1199:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField10"))
1200:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 10"

1201:                   fieldMeasure = .AddMeasure(MyTable, "Field10Value", strCustomFieldCaption)
1202:                   fieldMeasure.DefaultFormat = ""
1210:                   fieldMeasure.AggregateFunction = TFunction.Sum
                    End If
                End If

                ' Clears any error swallowed in the block above so it is not reported later
                ' through Err.
                Err.Clear()
                ' Restores the jump to ErrHandler, so failures while adding the fixed dimensions
                ' below are reported rather than skipped.
                On Error GoTo ErrHandler
                '=================================================================================================
                '

                ' Add Cube DIMENSIONS
                '=====================

                ' 17 Caption : Project / Task with 2 levels
                '='''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                ' Create Projects Hierarchy
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
1230:           objActivityHierarchy = .AddHierarchy("Projects", MyTable, "ActivityValue", _
                    "", "Activity")
1240:           objProjectHierarchy = .AddHierarchy("Projects", MyTable, "ProjectValue", _
                    "", "Project")

                ' Add Composite Hierarchy - Projects / Tasks
1250:           .MakeUpCompositeHierarchy("Projects", "Tasks per Project", _
                    New TCubeHierarchy() {objProjectHierarchy, objActivityHierarchy})
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


                ' 18 Caption : Reported By
                'The reportee is the one who published the outlook task. This may be the Team leader, 
                '=================================================================================
1260:           .AddDimension("Reported By")
1270:           .AddHierarchy("Reported By", MyTable, "ReportedBy", _
                    "", "Reported By")
                '=================================================================================

                '
                ' 19 Caption : Subject
                '=====================
1290:           .AddDimension("Subject")
1300:           .AddHierarchy("Subject", MyTable, "Subject", _
                    "", "Subject")

                ' 20 Caption : Importance
                '========================
1310:           .AddDimension("Importance")
1320:           .AddHierarchy("Importance", MyTable, "Importance", _
                    "", "Importance")

                ' tpoBillinginformation
                '======================
1330:           .AddDimension("Billing Information")
1340:           .AddHierarchy("Billing Information", MyTable, "BillingInformation", _
                    "", "Billing Information")

                ' tpoCategories
                '===============
1360:           .AddDimension("Categories")
1370:           .AddHierarchy("Categories", MyTable, "Categories", _
                    "", "Categories")

                ' tpoCompanies
                '=============
1380:           .AddDimension("Companies")
1390:           .AddHierarchy("Companies", MyTable, "Companies", _
                    "", "Companies")

                ' tpoComplete
                '=============
1400:           .AddDimension("Complete")
1410:           .AddHierarchy("Complete", MyTable, "Complete", _
                    "", "Complete")

                ' tpoContactNames
                '=================
1420:           .AddDimension("Contact Names")
1430:           .AddHierarchy("Contact Names", MyTable, "ContactNames", _
                    "", "Contact Names")

                ' tpoDelegationState
                '===================
1440:           .AddDimension("Delegation State")
1450:           .AddHierarchy("Delegation State", MyTable, "DelegationState", _
                    "", "Delegation State")

                ' tpoDelegator
                '=============
1460:           .AddDimension("Delegator")
1470:           .AddHierarchy("Delegator", MyTable, "Delegator", _
                    "", "Delegator")

                ' tpoIsRecurring
                '===============
1480:           .AddDimension("Is Recurring")
1490:           .AddHierarchy("Is Recurring", MyTable, "IsRecurring", _
                    "", "Is Recurring")

                ' tpoMileage
                '===========
1500:           .AddDimension("Mileage")
1510:           .AddHierarchy("Mileage", MyTable, "Mileage", _
                    "", "Mileage")

                ' tpoNoAging
                '===========
1520:           .AddDimension("No Aging")
1530:           .AddHierarchy("No Aging", MyTable, "NoAging", _
                    "", "No Aging")

                ' tpoOwner
                '=========
1540:           .AddDimension("Owner")
1550:           .AddHierarchy("Owner", MyTable, "Owner", _
                    "", "Owner")

                ' tpoOwnership
                '=============
1560:           .AddDimension("Ownership")
1570:           .AddHierarchy("Ownership", MyTable, "Ownership", _
                    "", "Ownership")

                ' tpoRole
                '========
1580:           .AddDimension("Role")
1590:           .AddHierarchy("Role", MyTable, "Role", _
                    "", "Role")

                ' tpoSchedulePlusPriority
                '========================
1610:           .AddDimension("SchedulePlusPriority")
1620:           .AddHierarchy("SchedulePlusPriority", MyTable, "SchedulePlusPriority", _
                    "", "Schedule Plus Priority")

                ' tpoSensitivity
                '===============
1630:           .AddDimension("Sensitivity")
1640:           .AddHierarchy("Sensitivity", MyTable, "Sensitivity", _
                    "", "Sensitivity")

                ' tpoStatus
                '==========
1650:           .AddDimension("Status")
1660:           .AddHierarchy("Status", MyTable, "Status", _
                    "", "Status")

                ' tpoTeamTask
                '============
1670:           .AddDimension("Team Task")
1680:           .AddHierarchy("Team Task", MyTable, "TeamTask", _
                    "", "Team Task")

                ' tpoBody
                '========
1690:           .AddDimension("Body")
1700:           .AddHierarchy("Body", MyTable, "Body", _
                    "", "Body")


                ' tpoApproved
                '=============
1800:           .AddDimension("Approved")
1810:           .AddHierarchy("Approved", MyTable, "Approved", _
                    "", "Approved")

                ' tpoApprovedBy
                '===============
1820:           .AddDimension("Approved By")
1830:           .AddHierarchy("Approved By", MyTable, "ApprovedBy", _
                    "", "Approved By")
                '=========================================================================================================================

                ' Custom Fields
                '==============
                On Error Resume Next

                ' Active custom fields 1 to 10 each become a hierarchy in the "Custom Fields"
                ' dimension, captioned the same way as the measures. An error in one block is
                ' skipped and the next block still runs.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField1") Then
1860:               If objGeneralSettings.dicList.Item("tpoActiveCustomField1") <> "0" Then
1870:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField1"))
1880:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 1"
1890:                   .AddHierarchy("Custom Fields", MyTable, "Field1Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Same pattern for field 2: the key must be present and not "0", and a blank title
                ' falls back to "Custom Field 2".
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField2") Then
1910:               If objGeneralSettings.dicList.Item("tpoActiveCustomField2") <> "0" Then
1920:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField2"))
1930:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 2"
1940:                   .AddHierarchy("Custom Fields", MyTable, "Field2Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Field 3 reads the Field3Value column. Skipping it only removes that hierarchy;
                ' the other custom fields are unaffected.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField3") Then
1970:               If objGeneralSettings.dicList.Item("tpoActiveCustomField3") <> "0" Then
1980:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField3"))
1990:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 3"
2000:                   .AddHierarchy("Custom Fields", MyTable, "Field3Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Field 4 follows the same activation and caption rule as the fields above.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField4") Then
2010:               If objGeneralSettings.dicList.Item("tpoActiveCustomField4") <> "0" Then
2020:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField4"))
2030:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 4"
2040:                   .AddHierarchy("Custom Fields", MyTable, "Field4Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Field 5 follows the same activation and caption rule as the fields above.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField5") Then
2060:               If objGeneralSettings.dicList.Item("tpoActiveCustomField5") <> "0" Then
2070:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField5"))
2080:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 5"
2090:                   .AddHierarchy("Custom Fields", MyTable, "Field5Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Field 6 follows the same activation and caption rule as the fields above.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField6") Then
2100:               If objGeneralSettings.dicList.Item("tpoActiveCustomField6") <> "0" Then
2110:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField6"))
2120:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 6"
2130:                   .AddHierarchy("Custom Fields", MyTable, "Field6Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Field 7 follows the same activation and caption rule as the fields above.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField7") Then
2140:               If objGeneralSettings.dicList.Item("tpoActiveCustomField7") <> "0" Then
2150:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField7"))
2160:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 7"
2170:                   .AddHierarchy("Custom Fields", MyTable, "Field7Value", _
                            "", strCustomFieldCaption)
                    End If
                End If

                ' Field 8 is the last field that appears only as a hierarchy; fields 9 and 10
                ' below also exist as measures.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField8") Then
2190:               If objGeneralSettings.dicList.Item("tpoActiveCustomField8") <> "0" Then
2200:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField8"))
2210:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 8"
2220:                   .AddHierarchy("Custom Fields", MyTable, "Field8Value", _
                            "", strCustomFieldCaption)
                    End If
                End If


                ' Field 9 is added again here as a hierarchy with the same caption it got as a
                ' measure, so its values can be both summed and sliced.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField9") Then
2191:               If objGeneralSettings.dicList.Item("tpoActiveCustomField9") <> "0" Then
2201:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField9"))
2211:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 9"
2221:                   .AddHierarchy("Custom Fields", MyTable, "Field9Value", _
                            "", strCustomFieldCaption)
                    End If
                End If


                ' Field 10, like field 9, appears both as a measure and as a hierarchy when
                ' active.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField10") Then
2192:               If objGeneralSettings.dicList.Item("tpoActiveCustomField10") <> "0" Then
2202:                   strCustomFieldCaption = Trim(objGeneralSettings.dicList.Item("tpoTitleCustomField10"))
2212:                   If strCustomFieldCaption = "" Then strCustomFieldCaption = "Custom Field 10"
2222:                   .AddHierarchy("Custom Fields", MyTable, "Field10Value", _
                            "", strCustomFieldCaption)
                    End If
                End If


                ' Resets the error state left by any skipped custom-field block before normal
                ' error handling resumes.
                Err.Clear()
                ' From here on, a failure in the date hierarchies or in activation goes to
                ' ErrHandler instead of being skipped.
                On Error GoTo ErrHandler
                '===============================================================

                ' Add Date dimensions (used a built-in dimension creation utility)
                '==========================================================================================
2240:           AddDateHierarchy("ReportedDate", "Reported Date", MyTable)

2250:           AddDateHierarchy("StartDate", "Start Date", MyTable)

2260:           AddDateHierarchy("DueDate", "Date Due", MyTable)

2270:           AddDateHierarchy("DateCompleted", "Date Completed", MyTable)

2280:           AddDateHierarchy("CreationTime", "Creation Time", MyTable)

2290:           AddDateHierarchy("LastModificationTime", "Last Modification Time", MyTable)

2310:           .Active = True 'Activates the Cube

            End With
        End If

2330:   TolapChart1.Cube = TolapCube1
2340:   TolapGrid1.Cube = TolapCube1

2350:   TolapGrid1.ShowToolbox = True
2360:   TolapChart1.ShowToolbox = True

2370:   objMyConn.Close()
        ' Stops the normal path from falling through into the error handler.
        Exit Sub
' Reached from any step under On Error GoTo ErrHandler. The cube may then be partly built and
' still inactive, because Active is set only at the end of the build.
ErrHandler:
        ' Passes the error text, the error number, the last labelled line from Erl and a procedure
        ' tag to the shared handler; the procedure then ends without binding the grid or chart.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.subLoadTaskCube")
    End Sub

    ''' <summary>
    ''' Adds nine date-part hierarchies for one date column, all in a dimension named after
    ''' strFieldCaption, then joins five of them into a drill-down hierarchy with the same name. For
    ''' example, ("StartDate", "Start Date") creates "Year - Start Date", "Quarter - Start Date" and
    ''' so on, all reading the StartDate column.
    ''' </summary>
    Private Sub AddDateHierarchy(ByVal strFieldName As String, ByVal strFieldCaption As String, ByRef Mytable As DataTable)
        ' Every hierarchy is added to TolapCube1 directly, so this must run while the cube is
        ' being built, before Active is set.
        With TolapCube1
            ' Each hierarchy caption is the part label plus the field caption; the composite below
            ' refers to these exact strings.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Year - " + strFieldCaption, _
                strFieldName, TBIMembersType.Years)
            ' Quarters form the second level of the composite hierarchy.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Quarter - " + strFieldCaption, _
                strFieldName, TBIMembersType.Quarters)
            ' Months form the third level of the composite hierarchy.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Month - " + strFieldCaption, _
                strFieldName, TBIMembersType.Months)
            ' The weekday grouping is available on its own but is not a level of the composite.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Day of the Week - " + strFieldCaption, _
                strFieldName, TBIMembersType.WeekDays)
            ' Day of the month is the fourth composite level, below Month.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Day of the Month - " + strFieldCaption, _
                strFieldName, TBIMembersType.Days)
            ' Day of the year stays standalone, outside the composite.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Day of the Year - " + strFieldCaption, _
                strFieldName, TBIMembersType.YearDays)
            ' Week of the year stays standalone, outside the composite.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Week Of the year - " + strFieldCaption, _
                strFieldName, TBIMembersType.Weeks)
            ' Added with the MonthNames member type under the caption "Month Number"; it is not
            ' part of the composite.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Month Number - " + strFieldCaption, _
                strFieldName, TBIMembersType.MonthNames)
            ' Hour is the last composite level. Because the composite names its levels by caption
            ' text, renaming any of the five levels here needs the same change in the string array
            ' below.
            .AddBIHierarchy(strFieldCaption, Mytable, _
                "Hour - " + strFieldCaption, _
                strFieldName, TBIMembersType.Hours)

            ' Constructing a composite date hierarchy
            .MakeUpCompositeHierarchy(strFieldCaption, strFieldCaption, New String() _
                {"Year - " + strFieldCaption, _
                 "Quarter - " + strFieldCaption, _
                 "Month - " + strFieldCaption, _
                 "Day of the Month - " + strFieldCaption, _
                 "Hour - " + strFieldCaption})
        End With
    End Sub

    ''' <summary>
    ''' Runs for each source row the cube computes. It writes each calculated measure by caption
    ''' from the row's stored columns: minute counts become hours, and date pairs become day or hour
    ''' gaps.
    ''' </summary>
    Private Sub TolapCube1_OnCalculateField(ByVal Sender As Object, ByVal e As RadarSoft.WinForms.Desktop.TCalculateFieldArgs) Handles TolapCube1.OnCalculateField
        ' Holds a minute difference from DateDiff before it is divided by 60.
        Dim lngMinutes As Long
        ' Scratch value reused for three day gaps; each is clamped at zero before it is stored.
        Dim lngDaysBetween As Long
        ' Duration converted from minutes to hours, used for the percentage at the end.
        Dim dblHours As Double
        ' With Resume Next, any assignment that fails, such as CDate on a null date or a caption
        ' not present in the current cube, is skipped and the remaining fields are still computed.
        ' For example, TotalWork 150 gives 2.5 hours, and StartDate on the 3rd with DueDate on the
        ' 10th gives 7 days. Day gaps from Due or Completed dates are clamped, so completing on
        ' the 7th against a due date of the 10th stores 0, not -3.
        On Error Resume Next

        '' Calculate time difference (Stored duration in Minutes)
        '' ===================================================
        ''Duration
        ''StartDate
        ''EndDate

100:    e.Row("Total Work (hrs)") = CDbl(e.Row("TotalWork") / 60)
110:    e.Row("Actual Work (hrs)") = CDbl(e.Row("ActualWork") / 60)

120:    e.Row("Days between Start Date and Due Date") = DateDiff(DateInterval.Day, CDate(e.Row("StartDate")), CDate(e.Row("DueDate")))

130:    e.Row("Days between Start Date and Completed Date") = DateDiff(DateInterval.Day, CDate(e.Row("StartDate")), CDate(e.Row("DateCompleted")))

140:    e.Row("Days between Start Date and Reported Date") = DateDiff(DateInterval.Day, CDate(e.Row("StartDate")), CDate(e.Row("ReportedDate")))


160:    lngDaysBetween = DateDiff(DateInterval.Day, CDate(e.Row("DueDate")), CDate(e.Row("DateCompleted")))
170:    If lngDaysBetween < 0 Then lngDaysBetween = 0
180:    e.Row("Days between Due Date and Completed Date") = lngDaysBetween

190:    lngDaysBetween = DateDiff(DateInterval.Day, CDate(e.Row("DueDate")), CDate(e.Row("ReportedDate")))
200:    If lngDaysBetween < 0 Then lngDaysBetween = 0
210:    e.Row("Days between Due Date and Reported Date") = lngDaysBetween

220:    lngDaysBetween = DateDiff(DateInterval.Day, CDate(e.Row("DateCompleted")), CDate(e.Row("ReportedDate")))
230:    If lngDaysBetween < 0 Then lngDaysBetween = 0
240:    e.Row("Days between Completed Date and Reported Date") = lngDaysBetween

260:    e.Row("Duration (hrs)") = CDbl(e.Row("Duration") / 60)

270:    lngMinutes = DateDiff(DateInterval.Minute, CDate(e.Row("StartDate")), CDate(e.Row("EndDate")))
280:    Dim dblTimeDiff As Double = lngMinutes / 60
290:    e.Row("Hours between Start time and End time") = dblTimeDiff


310:    lngMinutes = Math.Abs(DateDiff(DateInterval.Minute, CDate(e.Row("StartDate")), CDate(e.Row("ReportedDate"))))
320:    dblTimeDiff = lngMinutes / 60
330:    e.Row("Hours between Start time and Reported time") = dblTimeDiff

350:    lngMinutes = Math.Abs(DateDiff(DateInterval.Minute, CDate(e.Row("EndDate")), CDate(e.Row("ReportedDate"))))
360:    dblTimeDiff = lngMinutes / 60
370:    e.Row("Hours between End time and Reported time") = dblTimeDiff


380:    ' Evaluate Duration % per reported date (Duration/Total workings hours in a Month) * 100
390:    On Error Resume Next
400:    dblHours = e.Row("Duration") / 60
        ' Duration as a share of the month's working hours; for example, 480 stored minutes is 8
        ' hours, and with intTotalMonthHours at 160 that gives 5%. The "/" operator uses
        ' floating-point division, so a zero total yields infinity rather than an error.
        e.Row("Reported Duration %") = (dblHours / intTotalMonthHours) * 100
        ' Clears any error skipped above so it does not carry over into the next row's
        ' calculation.
        Err.Clear()

        Exit Sub

ErrHandler:
450:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.TolapCube1_OnCalculateField")
    End Sub
#End Region
End Class
