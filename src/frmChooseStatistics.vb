''' <summary>
''' Dialog that records which statistics type the user picked in intSelectedOption before closing.
''' </summary>
Public Class frmChooseStatistics
    Public intSelectedOption As Integer
    ' 0=tasks
    ' 1=appointments
    ' -1 if cancel pressed
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        intSelectedOption = -1
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' If neither option is checked, intSelectedOption keeps its previous value, which starts
        ' at 0.
        If optTask.Checked = True Then
            intSelectedOption = 0
        ElseIf optAppointment.Checked = True Then
            intSelectedOption = 1
        End If
        Me.Close()
    End Sub
End Class
