''' <summary>
''' Dialog for picking one predefined view. The caller reads SelectedViewKey once the form closes.
''' </summary>
Public Class frmPredefinedViews

    '------------------------------------------------------------------------------

#Region "Class Declarations"

    ''' <summary>
    ''' Text of the chosen row, or empty when nothing was chosen. Closing a dialog keeps the instance, so this
    ''' stays readable.
    ''' </summary>
    Public SelectedViewKey As String

#End Region

    '------------------------------------------------------------------------------

#Region "Initialize Reports"

    ''' <summary>
    ''' Fills lstViews with the report names grouped by aggregate, each group ending with an empty
    ''' entry that acts as a separator. The chosen text is returned as the key for
    ''' frmMain.subGridreports, so every text here must match one of its cases exactly.
    ''' </summary>
    Public Sub InitializeReports()

        On Error GoTo Err_Handler

        '
        'add options to list
        '
110:    With lstViews
            ' Clearing first keeps the list from doubling if this runs more than once on the same
            ' instance.
            .Items.Clear()

            '
            'Average report
            '
            .Items.Add("Average Cost per Member", "report")
            .Items.Add("Average Cost per Project", "report")
            .Items.Add("Average Cost per Project and Member", "report")

            .Items.Add("Average Time per Member", "report")
            .Items.Add("Average Time per Project", "report")
            .Items.Add("Average Time per Project and Member", "report")

            ' Separator rows can still be selected. Both the Load button and double-click treat an
            ' empty text as no choice.
            .Items.Add("")

            '
            'Count report
            '
            .Items.Add("Items Count by Member", "report")
            .Items.Add("Items Count by Project", "report")
            .Items.Add("Items Count by Project and Member", "report")
            .Items.Add("Items Count by Approver", "report")
            .Items.Add("Items Count by Approver and Member", "report")
            .Items.Add("Items Count by Approver and Project", "report")
            .Items.Add("Items Count by Reported Date", "report")
            .Items.Add("Items Count by Start Date", "report")

            .Items.Add("")

            '
            'Max report
            '
            .Items.Add("Maximum Cost per Member", "report")
            .Items.Add("Maximum Cost per Project", "report")
            .Items.Add("Maximum Cost per Project and Member", "report")

            .Items.Add("Maximum Time per Member", "report")
            .Items.Add("Maximum Time per Project", "report")
            .Items.Add("Maximum Time per Project and Member", "report")

            .Items.Add("")

            '
            'Min report
            '
            .Items.Add("Minimum Cost per Member", "report")
            .Items.Add("Minimum Cost per Project", "report")
            .Items.Add("Minimum Cost per Project and Member", "report")

            .Items.Add("Minimum Time per Member", "report")
            .Items.Add("Minimum Time per Project", "report")
            .Items.Add("Minimum Time per Project and Member", "report")

            .Items.Add("")

            '
            'Sum report
            '
            .Items.Add("Total Cost per Member", "report")
            .Items.Add("Total Cost per Project", "report")
            .Items.Add("Total Cost per Project and Member", "report")

            .Items.Add("Total Time per Member", "report")
            .Items.Add("Total Time per Project", "report")
            .Items.Add("Total Time per Project and Member", "report")

            .Items.Add("")
        End With

        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, _
                              "fPredefinedReports.InitializeReports")
        Exit Sub
    End Sub

#End Region

    Private Sub frmPredefinedViews_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list is rebuilt each time the form loads.
        InitializeReports()
    End Sub

    Private Sub cmdLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoad.Click
        ' With no row selected, the click does nothing and the form stays open.
        If lstViews.SelectedItems.Count > 0 Then
            ' The form is hidden before the text is read. If the row is a separator, the form is
            ' shown again with SelectedViewKey left empty, so the user can choose again.
            Me.Visible = False
            SelectedViewKey = lstViews.SelectedItems(0).Text
            If SelectedViewKey = "" Then
                Me.Visible = True
                Exit Sub
            End If
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Resetting to empty lets the caller tell that no report was chosen.
        SelectedViewKey = ""
        Me.Close()
    End Sub

    Private Sub lstViews_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstViews.DoubleClick
        ' Follows the same steps as the Load button, so double-clicking a separator also leaves
        ' the form open.
        If lstViews.SelectedItems.Count > 0 Then
            Me.Visible = False
            SelectedViewKey = lstViews.SelectedItems(0).Text
            If SelectedViewKey = "" Then
                Me.Visible = True
                Exit Sub
            End If
            Me.Close()
        End If
    End Sub
End Class
