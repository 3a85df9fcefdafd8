Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports RadarSoft.Common
Imports RadarSoft.WinForms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Runs once when the form loads and decides which cube to build. It reads the item-type
    ''' restrictions and the stored user from the registry, then loads the saved UI and general
    ''' settings. Next it takes the connection text from the command line, or builds it from the
    ''' registry, and asks or derives whether tasks or appointments are shown. It then splits the
    ''' connection text, reads the database settings, sets the admin mode, and loads either the task
    ''' cube or the appointment cube.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        '***********************************************************************************************************
        ' Procedure   : frmMain_Load
        '***********************************************************************************************************

        Dim vntConnectionArray As Object
        ' Holds either the raw command-line text or registry-built text shaped like
        ' "connection|flag|". Either way it must end up with at least two pipe-separated segments
        ' before the split further down.
        Dim strTempDBConnection As String

        ' Receives the first pipe-separated segment, which is the connection string handed to the
        ' settings reader and to the cube loaders.
        Dim strTempDBName As String


        'Ensure user CANNOT change database via Advanced options dialog (disabled option) if user
        'starts the application through TeamTimeSheetManager or Microsoft Word/Excel file
        Dim blnCanChangeDB As Boolean = False

        ' A user stored in the registry wins over the user in the connection text; the third
        ' segment is only used when this stays empty.
        Dim strCurrentUserFromCommandline As String = ""
        ' Both strings start empty so the later empty-string tests behave the same whether or not
        ' the registry or command line supplied anything.
        strTempDBConnection = ""
        strTempDBName = ""


        '*** Reading Administrator Restriction Status *************
        Dim strAllowAppointmentItems As String

        ' A missing value comes back as the default argument "", which the check below turns into
        ' "0".
        strAllowAppointmentItems = ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO", "AllowAppointmentItems", "")

        '*** Reading Administrator Restriction Status *************
        Dim strAllowTaskItems As String

        ' Read from the same current-user key as the appointment flag, with the same "" default
        ' for a missing value.
        strAllowTaskItems = ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO", "AllowTaskItems", "")

        '*** Reading Current User *************
        strCurrentUserFromCommandline = ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO", "CurrentUser", "")

        ' An empty flag means the type is not allowed. Every later test compares against "0" only,
        ' so any other text, such as "1" or "yes", counts as allowed.
        If strAllowAppointmentItems = "" Then
            strAllowAppointmentItems = "0"
        End If

        ' Same defaulting as the appointment flag, so a missing task flag also counts as not
        ' allowed.
        If strAllowTaskItems = "" Then
            strAllowTaskItems = "0"
        End If

        ' Both types are off only when each flag is exactly "0" after defaulting. If even one is
        ' allowed, loading goes on without this message.
        If strAllowTaskItems = "0" And strAllowAppointmentItems = "0" Then
            ' The message points the user to the Advanced Options, where at least one item type
            ' has to be enabled.
            MsgBox("No Statistics can be run because your manager has not specified reporting of either the task and appointment items!" & vbNewLine & "Refer to Advanced Options to enable reporting for at least one of the item type.", MsgBoxStyle.Critical)
            ' Called before any connection or cube work starts, right after the user has been told
            ' why nothing can be reported.
            Call SubEnd()
        End If

        'Get the current UI user settings saved from the previous Tolap session (per user)
100:    OpenUISettings()

        'Get the current general settings saved from the previous Tolap session
105:    ReadSettingsFromRegistry()

        ' From here on, any run-time error jumps to ErrHandler. Errors raised by the registry
        ' reads and settings loads above are not routed there. Erl in the handler reports the
        ' numeric label of the last labelled statement reached, which is why the statements below
        ' carry labels.
        On Error GoTo ErrHandler

110:    strTempDBConnection = Command()

130:
        '*** Reading DB Choice *************
        Dim strDBChoice As String

        ' The stored choice selects how the registry connection value is read. With choice 0, the
        ' value is a folder that gets the Jet provider prefix and the DB_ACCESS file name
        ' appended. Any other number means the value is already a full connection string.
        strDBChoice = ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO", "DBChoice", "")

140:    If strDBChoice = "" Then

            ' With Option Strict Off, assigning the number 0 stores the text "0". The later
            ' comparison with 0 converts the text back to a number, so a stored value that is not
            ' numeric raises an error there and lands in ErrHandler.
            strDBChoice = 0

        End If

120:    If strTempDBConnection = "" Then

150:
            'Get database connection source from registry
            strTempDBConnection = Trim(ReadFromRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\PeldeNor\TTO", "DBConnectionString", ""))

            'If valid database connection is available then
160:        If strTempDBConnection <> "" Then

170:            If strDBChoice = 0 Then
180:                strTempDBConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strTempDBConnection & "\" & DB_ACCESS
190:            End If

                'Check if the file is being run from the Outlook Addin module
                Dim strTempAppPath As String

210:            strTempAppPath = fncClearEndSlash(Application.StartupPath) & "\" & TEAMPROJECTSADMIN

220:            If My.Computer.FileSystem.FileExists(strTempAppPath) Then

                    'The file COULD ONLY BE run internally from the exe module
230:                strTempDBConnection = strTempDBConnection & "|1|"

240:            Else

                    'The file could be running independently
250:                strTempDBConnection = strTempDBConnection & "|0|"

260:            End If

200:        End If

270:    End If


280:    If strTempDBConnection <> "" Then

            'INPUT parameters format: strConnectionString & "|" & blnCalledByTTMOBJCanLoadManagerMainForm & "|" & strCurrentUser

290:        If strAllowAppointmentItems <> "0" And strAllowTaskItems <> "0" Then

                'Show the form to prompt the user to choose which type of statistics they'd like to validate
300:            frmChooseStatistics.ShowDialog()

310:            If frmChooseStatistics.intSelectedOption = 0 Then
                    ' If the option to run tasks is selected
320:                blnRunTask = True
330:            ElseIf frmChooseStatistics.intSelectedOption = 1 Then
                    ' If the option to run appointments is selected
340:                blnRunTask = False
350:            Else
360:                Call SubEnd()
370:            End If

380:        Else

                ' If the admin has set restriction on either tasks or appointments item
                ' Then select an item automatically depending on the option

390:            If strAllowAppointmentItems <> "0" Then
400:                blnRunTask = False
410:            ElseIf strAllowTaskItems <> "0" Then
420:                blnRunTask = True
430:            End If

440:    End If


450:        strTempDBConnection = Replace(strTempDBConnection, "_SPACE_", " ")

            'E.g. "Highway 101_SPACE_Local"
460:        vntConnectionArray = Split(strTempDBConnection, "|")

470:        strTempDBName = vntConnectionArray(0)

480:        blnCanChangeDB = vntConnectionArray(1)

            ' After the split, a registry-built value such as "conn|1|" gives the segments "conn",
            ' "1" and "", so the user taken here is empty. Command-line text such as
            ' "conn|0|user1" supplies "user1". A connection string containing a pipe of its own
            ' would be cut at that pipe. Fewer than three segments raises an index error, which
            ' goes to ErrHandler.
            If strCurrentUserFromCommandline = "" Then
490:            strCurrentUserFromCommandline = vntConnectionArray(2)
            End If


            '#####################################################
            'Initialize the general settings
520:        objGeneralSettings = New cGeneralSettings
530:        objGeneralSettings.ReadDBSettings(strTempDBName, strCurrentUserFromCommandline)

            'Keep track of the total number of work hours in a month
            'This is an entered figure from the General Setting form
            If objGeneralSettings.dicList.ContainsKey("tpoTotalWorkHoursMonth") = True Then

                ' Errors are ignored only while reading the monthly hours. A value that cannot
                ' convert to the integer leaves intTotalMonthHours unchanged instead of aborting
                ' the load.
                On Error Resume Next

                ' Under Option Strict Off, the dictionary's text value is converted to the integer
                ' type implicitly. For example, "160" becomes 160.
                intTotalMonthHours = objGeneralSettings.dicList("tpoTotalWorkHoursMonth")

                ' Clears the error that a failed conversion may have left, so later Err checks do
                ' not see it.
                Err.Clear()

                ' Restores the jump to ErrHandler. Without this, every later failure in the load
                ' would be skipped silently.
                On Error GoTo ErrHandler

            End If


550:        If blnCanChangeDB = False Then


                ' This check is reached only when the connection text flagged that the database
                ' cannot be changed. Admin mode then needs both a setting other than "0" and real
                ' admin access. In the other branch, admin mode simply follows AdminAccess.
                If objGeneralSettings.dicList.ContainsKey("tpoAllowMemberViewAllOLAP") = True Then

560:                If objGeneralSettings.dicList("tpoAllowMemberViewAllOLAP") <> "0" Then

570:                    If objGeneralSettings.AdminAccess = True Then

                            '#### ADMIN MODE COULD NEVER ENABLED IF THE USER IS NOT A REAL ADMINISTRATOR ############
580:                        blnAdminModeForStatistics = True


590:                    End If

600:                End If

                End If

610:        Else

                '#### ADMIN MODE IS ENFORCED FOR A REAL ADMINISTRATOR ############
620:            blnAdminModeForStatistics = objGeneralSettings.AdminAccess

630:        End If


650:        If blnRunTask = True Then

660:            Call subLoadTaskCube(strTempDBName, strCurrentUserFromCommandline)

670:        Else

680:            Call subLoadAppointmentCube(strTempDBName, strCurrentUserFromCommandline)

690:        End If

700:    Else

710:        MsgBox("Invalid Database Connection Settings!")

720:    End If

        ' Keeps the normal path from falling through into the error handler.
        Exit Sub

' Every error after the handler was set lands here. The handler reports the description, number,
' labelled position and the procedure name, and the load then ends without building a cube.
ErrHandler:

1210:   Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.Load")

    End Sub

    ''' <summary>
    ''' Makes a path safe to pass as one parameter by turning each space into "*_*". For example,
    ''' "C:\My Data" becomes "C:\My*_*Data".
    ''' </summary>
    Public Function EncodeParameterFriendly(ByVal strDBPath As String) As String

        ' Replace swaps every occurrence and leaves text without spaces unchanged.
        Return Replace(strDBPath, " ", "*_*")

    End Function

    ''' <summary>
    ''' Reverses EncodeParameterFriendly. A path that already contained "*_*" before encoding comes
    ''' back with a space in that place.
    ''' </summary>
    Public Function DecodeParameterFriendly(ByVal strRawPath As String) As String

        ' Every "*_*" becomes a space, so "C:\My*_*Data" yields "C:\My Data" again.
        Return Replace(strRawPath, "*_*", " ")

    End Function

    ''' <summary>
    ''' Rebuilds TolapCube1 from the tReportedAppointments table. It first clears the grid, chart,
    ''' measures and dimensions. Then it fills a DataTable, filtered by reporter unless admin mode
    ''' is on, defines measures and hierarchies over it, and activates the cube. Only after that
    ''' does it attach the cube to the grid and chart. strConn must be a full OLE DB connection
    ''' string. With zero rows, the routine stops after clearing, so the cube stays inactive and
    ''' empty.
    ''' </summary>
    Public Sub subLoadAppointmentCube(ByVal strConn As String, Optional ByVal strUserName As String = "")

        '***********************************************************************************************************
        ' Procedure   : subLoadAppointmentCube
        '***********************************************************************************************************
        On Error GoTo ErrHandler

110:
140:
150:
160:
170:
180:
        ' Reused for every measure: each Add call returns the new measure, which is configured
        ' before the next call replaces the reference. Several measures share one column, such as
        ' TotalCost, and differ only in caption and aggregate.
        Dim fieldMeasure As TCubeMeasure

        ' Kept so the composite hierarchy can list project before activity.
        Dim objProjectHierarchy As TCubeHierarchy
        ' Second member of the composite hierarchy, placed after the project level.
        Dim objActivityHierarchy As TCubeHierarchy

        ' Chosen by admin mode: either every reported appointment or only those of one reporter.
        Dim strSQL As String = ""

        ' Reused as the caption for each custom field. It is recomputed from the trimmed title at
        ' the start of each block.
        Dim custField As String = ""

        ' The adapter fills this set, and only its first table is used.
        Dim objDs As New DataSet
        ' Replaced by the filled table when one exists, so this empty instance is only a
        ' placeholder.
        Dim objTable As New DataTable
        ' Created after the SQL text is chosen, because the query is fixed when the adapter is
        ' constructed.
        Dim objAdapter As OleDb.OleDbDataAdapter
        ' Never opened explicitly here. Fill opens a closed connection itself and closes it again
        ' afterwards.
        Dim objConnMain As New OleDbConnection


        ' clear old grid & chart after login
200:    ResetGrid()
210:    ResetChart()


        'Make sure the Tolap Cube does not activate this time (to prevent 'locking' issue when deleting task entries from DB while the Tolap cube is still loaded)
220:    TolapCube1.Active = False

        'Clear all data columns
230:    TolapCube1.Measures.Clear()

        'Clear all dimensions
240:    TolapCube1.Dimensions.Clear()

260:    objConnMain.ConnectionString = strConn

        ' if the user is an administrator then show details from his object
270:    If blnAdminModeForStatistics = True Then

280:        strSQL = "Select * FROM tReportedAppointments"

290:    Else

300:        strSQL = "Select * FROM tReportedAppointments where ReportedBy = ?"

310:    End If


330:    objAdapter = New OleDb.OleDbDataAdapter(strSQL, objConnMain)

        ' The parameter is added only for the filtered query, which has one positional "?". OLE DB
        ' matches parameters by order, so the name is just a label.
        If blnAdminModeForStatistics = False Then
            ' A Nothing user becomes "", so the query then returns only rows whose ReportedBy is
            ' an empty string, never NULL rows.
            objAdapter.SelectCommand.Parameters.AddWithValue("ReportedBy", If(strUserName, ""))
        End If

460:    objAdapter.Fill(objDs)


470:    If objDs.Tables.Count > 0 Then

480:        objTable = objDs.Tables(0)


            ' Check if row count is zero then display error and return


            If objTable.Rows.Count = 0 Then


                ' Reached after the grid, chart and cube were already cleared, so the user sees
                ' empty views rather than the previous data.
                MsgBox("There are no reported appointment data in the database yet!" & vbNewLine & "Publish a few appointment items from Outlook first and try again!", MsgBoxStyle.Critical)

                ' Leaves before the cube is activated or attached to the grid and chart.
                Exit Sub


            End If

            ' All Add calls in this block target TolapCube1. Active is set only at the end, after
            ' every measure and hierarchy has been defined.
            With Me.TolapCube1

490:            TolapCube1.DataSource = objTable

520:            fieldMeasure = .AddMeasure(objTable, "ID", "Items")
530:            fieldMeasure.DefaultFormat = ""
540:            fieldMeasure.AggregateFunction = TFunction.tfCOUNT_DISTINCT


560:            fieldMeasure = .AddMeasure(objTable, "TotalCost", "Total Cost")
570:            fieldMeasure.AggregateFunction = TFunction.tfSUM

590:            fieldMeasure = .AddMeasure(objTable, "TotalCost", "Cost (Average)")
600:            fieldMeasure.DefaultFormat = ""
610:            fieldMeasure.AggregateFunction = TFunction.tfAVG

630:            fieldMeasure = .AddMeasure(objTable, "TotalCost", "Cost (Max)")
640:            fieldMeasure.DefaultFormat = ""
650:            fieldMeasure.AggregateFunction = TFunction.tfMAX

670:            fieldMeasure = .AddMeasure(objTable, "TotalCost", "Cost (Min)")
680:            fieldMeasure.DefaultFormat = ""
690:            fieldMeasure.AggregateFunction = TFunction.tfMIN

700:            fieldMeasure = .AddCalculatedMeasure(objTable, GetType(Double), "Hours between Start time and End time")
710:            fieldMeasure.DefaultFormat = ""
720:            fieldMeasure.AggregateFunction = TFunction.tfSUM

730:            fieldMeasure = .AddCalculatedMeasure(objTable, GetType(Double), "Hours between Start time and Reported time")
740:            fieldMeasure.DefaultFormat = ""
750:            fieldMeasure.AggregateFunction = TFunction.tfSUM

760:            fieldMeasure = .AddCalculatedMeasure(objTable, GetType(Double), "Hours between End time and Reported time")
770:            fieldMeasure.DefaultFormat = ""
780:            fieldMeasure.AggregateFunction = TFunction.tfSUM


860:            fieldMeasure = .AddMeasure(objTable, "Duration", "Duration")
870:            fieldMeasure.DefaultFormat = ""
880:            fieldMeasure.AggregateFunction = TFunction.tfSUM

900:            fieldMeasure = .AddCalculatedMeasure(objTable, GetType(Double), "Duration (hrs)")
910:            fieldMeasure.DefaultFormat = ""
920:            fieldMeasure.AggregateFunction = TFunction.tfSUM


930:            fieldMeasure = .AddMeasure(objTable, "Duration", "Duration (Average)")
940:            fieldMeasure.DefaultFormat = ""
950:            fieldMeasure.AggregateFunction = TFunction.tfAVG

960:            fieldMeasure = .AddMeasure(objTable, "Duration", "Duration (Max)")
970:            fieldMeasure.DefaultFormat = ""
980:            fieldMeasure.AggregateFunction = TFunction.tfMAX

990:            fieldMeasure = .AddMeasure(objTable, "Duration", "Duration (Min)")
1000:           fieldMeasure.DefaultFormat = ""
1010:           fieldMeasure.AggregateFunction = TFunction.tfMIN

                'Add new column that can be reportable.
901:            fieldMeasure = .AddCalculatedMeasure(objTable, GetType(Double), "Reported Duration %")
911:            fieldMeasure.DefaultFormat = ""
921:            fieldMeasure.AggregateFunction = TFunction.tfSUM


                'Add active custom fields to the statistic measures
                On Error Resume Next

                ' Custom fields 9 and 10 become summed measures, and further down they are also
                ' added as hierarchies. Resume Next is in force, so a failing step here is skipped
                ' instead of ending the load.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField9") = True Then

1191:               If objGeneralSettings.dicList("tpoActiveCustomField9") <> "0" Then


1192:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField9"))

1193:                   If custField = "" Then
                            ' A blank or whitespace-only title falls back to a numbered caption.
                            ' For example, "  " trims to "" and gives "Custom Field 9".
                            custField = "Custom Field 9"
                        End If


1194:                   fieldMeasure = .AddMeasure(objTable, "Field9Value", custField)
1195:                   fieldMeasure.DefaultFormat = ""
1196:                   fieldMeasure.AggregateFunction = TFunction.tfSUM

                    End If

                End If


                ' Same pattern as field 9, reading the Field10Value column.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField10") = True Then

1198:               If objGeneralSettings.dicList("tpoActiveCustomField10") <> "0" Then


1199:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField10"))

1200:                   If custField = "" Then
                            ' Default caption used when the trimmed title for field 10 is empty.
                            custField = "Custom Field 10"
                        End If

1201:                   fieldMeasure = .AddMeasure(objTable, "Field10Value", custField)
1202:                   fieldMeasure.DefaultFormat = ""
1210:                   fieldMeasure.AggregateFunction = TFunction.tfSUM

                    End If

                End If

                ' Clears any error skipped in the custom-measure blocks so it does not surface
                ' later.
                Err.Clear()

                ' Restores reporting through ErrHandler for the fixed dimensions below.
                On Error GoTo ErrHandler


                'Add Dimensions and Hierarchies
1030:           objActivityHierarchy = .AddHierarchy("Projects", objTable, "ActivityValue", "", "Activity")

1040:           objProjectHierarchy = .AddHierarchy("Projects", objTable, "ProjectValue", "", "Project")

1050:           .MakeUpCompositeHierarchy("Projects", "Tasks per Project", New TCubeHierarchy() {objProjectHierarchy, objActivityHierarchy})

1060:           .AddDimension("Reported By")
1070:           .AddHierarchy("Reported By", objTable, "ReportedBy", "", "Reported By")

1080:           .AddDimension("Subject")
1090:           .AddHierarchy("Subject", objTable, "Subject", "", "Subject")


1100:           .AddDimension("Importance")
1110:           .AddHierarchy("Importance", objTable, "Importance", "", "Importance")

1120:           .AddDimension("Billing Information")
1130:           .AddHierarchy("Billing Information", objTable, "BillingInformation", "", "Billing Information")

1140:           .AddDimension("Categories")
1150:           .AddHierarchy("Categories", objTable, "Categories", "", "Categories")

1160:           .AddDimension("Companies")
1170:           .AddHierarchy("Companies", objTable, "Companies", "", "Companies")

1180:           .AddDimension("Location")
1190:           .AddHierarchy("Location", objTable, "Location", "", "Location")

                ' Each fixed dimension follows one pattern: create the dimension, then add one
                ' hierarchy with the same dimension name over a single column, shown under the
                ' last argument's caption.
                .AddDimension("Is Recurring")
                ' The column name has no space while the caption does, so the two are not
                ' interchangeable when editing.
                .AddHierarchy("Is Recurring", objTable, "IsRecurring", "", "Is Recurring")

1220:           .AddDimension("Mileage")
1230:           .AddHierarchy("Mileage", objTable, "Mileage", "", "Mileage")

1240:           .AddDimension("No Aging")
1250:           .AddHierarchy("No Aging", objTable, "NoAging", "", "No Aging")

1260:           .AddDimension("MeetingStatus")
1270:           .AddHierarchy("MeetingStatus", objTable, "MeetingStatus", "", "Meeting Status")

1280:           .AddDimension("OptionalAttendees")
1290:           .AddHierarchy("OptionalAttendees", objTable, "OptionalAttendees", "", "Optional Attendees")

1300:           .AddDimension("Organizer")
1310:           .AddHierarchy("Organizer", objTable, "Organizer", "", "Organizer")

1320:           .AddDimension("RecurrenceState")
1330:           .AddHierarchy("RecurrenceState", objTable, "RecurrenceState", "", "Recurrence State")

1340:           .AddDimension("Sensitivity")
1350:           .AddHierarchy("Sensitivity", objTable, "Sensitivity", "", "Sensitivity")

1360:           .AddDimension("Resources")
1370:           .AddHierarchy("Resources", objTable, "Resources", "", "Resources")

1380:           .AddDimension("Response Requested")
1390:           .AddHierarchy("Response Requested", objTable, "ResponseRequested", "", "Response Requested")

1400:           .AddDimension("Required Attendees")
1410:           .AddHierarchy("Required Attendees", objTable, "RequiredAttendees", "", "Required Attendees")

1420:           .AddDimension("Response Status")
1430:           .AddHierarchy("Response Status", objTable, "ResponseStatus", "", "Response Status")


1440:           .AddDimension("Body")
1450:           .AddHierarchy("Body", objTable, "Body", "", "Body")


1460:           .AddDimension("Approved")
1470:           .AddHierarchy("Approved", objTable, "Approved", "", "Approved")


1480:           .AddDimension("Approved By")
1490:           .AddHierarchy("Approved By", objTable, "ApprovedBy", "", "Approved By")

                'Custom part
                'Add active custom fields to the statistic hierarchies

                'Add the custom fields as a hierarchy if they're active
                On Error Resume Next

                ' Each active custom field adds one hierarchy to the "Custom Fields" dimension, so
                ' its hierarchy count equals the number of active fields. A flag counts as active
                ' for any value other than "0".
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField1") = True Then

1500:               If objGeneralSettings.dicList("tpoActiveCustomField1") <> "0" Then


1510:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField1"))

1520:                   If custField = "" Then
                            ' Numbered fallback caption, so each inactive-title field still gets a
                            ' distinct name.
                            custField = "Custom Field 1"
                        End If

1530:                   .AddHierarchy("Custom Fields", objTable, "Field1Value", "", custField)

                    End If

                End If


                ' Same check for field 2. Each block is independent, so any subset of fields 1 to
                ' 10 can be active.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField2") = True Then

1550:               If objGeneralSettings.dicList("tpoActiveCustomField2") <> "0" Then


1560:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField2"))

1570:                   If custField = "" Then
                            custField = "Custom Field 2"
                        End If

1580:                   .AddHierarchy("Custom Fields", objTable, "Field2Value", "", custField)

                    End If

                End If


                ' Field 3 block, reading Field3Value.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField3") = True Then

1590:               If objGeneralSettings.dicList("tpoActiveCustomField3") <> "0" Then


1600:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField3"))

1610:                   If custField = "" Then
                            custField = "Custom Field 3"
                        End If

1620:                   .AddHierarchy("Custom Fields", objTable, "Field3Value", "", custField)

                    End If

                End If

                ' Field 4 block, reading Field4Value.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField4") = True Then

1640:               If objGeneralSettings.dicList("tpoActiveCustomField4") <> "0" Then


1650:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField4"))

1660:                   If custField = "" Then
                            custField = "Custom Field 4"
                        End If

1670:                   .AddHierarchy("Custom Fields", objTable, "Field4Value", "", custField)

                    End If

                End If

                ' Field 5 block, reading Field5Value.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField5") = True Then

1690:               If objGeneralSettings.dicList("tpoActiveCustomField5") <> "0" Then


1700:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField5"))

1710:                   If custField = "" Then
                            custField = "Custom Field 5"
                        End If

1720:                   .AddHierarchy("Custom Fields", objTable, "Field5Value", "", custField)

                    End If

                End If

                ' Field 6 block, reading Field6Value.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField6") = True Then

1740:               If objGeneralSettings.dicList("tpoActiveCustomField6") <> "0" Then


1750:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField6"))

1760:                   If custField = "" Then
                            custField = "Custom Field 6"
                        End If

1770:                   .AddHierarchy("Custom Fields", objTable, "Field6Value", "", custField)

                    End If

                End If

                ' Field 7 block, reading Field7Value.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField7") = True Then

1790:               If objGeneralSettings.dicList("tpoActiveCustomField7") <> "0" Then


1800:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField7"))

1810:                   If custField = "" Then
                            custField = "Custom Field 7"
                        End If

1820:                   .AddHierarchy("Custom Fields", objTable, "Field7Value", "", custField)

                    End If

                End If

                ' Field 8 block, reading Field8Value.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField8") = True Then

1840:               If objGeneralSettings.dicList("tpoActiveCustomField8") <> "0" Then


1850:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField8"))

1860:                   If custField = "" Then
                            custField = "Custom Field 8"
                        End If

1870:                   .AddHierarchy("Custom Fields", objTable, "Field8Value", "", custField)

                    End If

                End If


                ' Field 9 is added again here as a hierarchy, so when active it appears both as a
                ' summed measure and as a dimension level.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField9") = True Then

1890:               If objGeneralSettings.dicList("tpoActiveCustomField9") <> "0" Then


1900:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField9"))

1910:                   If custField = "" Then
                            custField = "Custom Field 9"
                        End If

1920:                   .AddHierarchy("Custom Fields", objTable, "Field9Value", "", custField)

                    End If

                End If


                ' Field 10 likewise appears both as a measure and as a hierarchy.
                If objGeneralSettings.dicList.ContainsKey("tpoActiveCustomField10") = True Then

1940:               If objGeneralSettings.dicList("tpoActiveCustomField10") <> "0" Then


1950:                   custField = Trim(objGeneralSettings.dicList("tpoTitleCustomField10"))

1960:                   If custField = "" Then
                            ' Default caption, matching the one used for the field 10 measure
                            ' above.
                            custField = "Custom Field 10"
                        End If

1970:                   .AddHierarchy("Custom Fields", objTable, "Field10Value", "", custField)

                    End If

                End If

                ' Discards any error skipped during the custom hierarchies.
                Err.Clear()

                ' Reporting through ErrHandler is back on before the date hierarchies and the
                ' activation.
                On Error GoTo ErrHandler

                'Custom part End

                'Add Date dimensions and hierarchies
2000:           AddDateHierarchy("ReportedDate", "Reported Date", objTable)

2010:           AddDateHierarchy("StartDate", "Start Date", objTable)

2020:           AddDateHierarchy("EndDate", "End Date", objTable)

2030:
2040:           AddDateHierarchy("CreationTime", "Creation Time", objTable)

2050:           AddDateHierarchy("LastModificationTime", "Last Modification Time", objTable)

2070:           .Active = True
2080:       End With


2090:   End If


2100:   Me.TolapChart1.Cube = TolapCube1
2110:   Me.TolapGrid1.Cube = TolapCube1

        'Activate the toolbox
2120:   Me.TolapGrid1.ShowToolbox = True
2130:   Me.TolapChart1.ShowToolbox = True

2140:   objConnMain.Close()

        ' Normal exit after the connection has been closed.
        Exit Sub

' On this path the cube may be partly built and the grid and chart not reattached. The procedure
' name passed along identifies this routine in the report.
ErrHandler:

2180:   Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fMain.subLoadAppointmentCube")

    End Sub

End Class
