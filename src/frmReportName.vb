''' <summary>
''' Dialog that asks for a report name. Save stores the text in strReportName and closes only when
''' it is non-empty, while Cancel clears it, so an empty name means no report name was given.
''' </summary>
Public Class frmReportName

    Public strReportName As String = ""

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        strReportName = ""
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        strReportName = txtReport.Text
        If strReportName = "" Then
            MsgBox("Please enter a valid name", MsgBoxStyle.Information, "Project Reporter Statistics")
            Exit Sub
        End If

        Me.Close()
    End Sub
End Class
