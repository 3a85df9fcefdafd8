Module modErrorHandling

    ''' <summary>
    ''' Shows the user where (location and Erl line) and what (number and description) failed, in
    ''' frmErrorReport, without waiting on it, so the program goes on.
    ''' </summary>
    Public Sub subGlobalErrorHandler(ByVal strDescription As String, ByVal lngNumber As Long, ByVal lngLine As Long, ByVal strLocation As String)
        Dim strReport As String = "Location: " & strLocation & vbCrLf & "Line: " & lngLine & vbCrLf & _
            "Error " & lngNumber & ": " & strDescription
        With frmErrorReport
            If .txtReport.Text <> "" Then strReport = .txtReport.Text & vbCrLf & vbCrLf & strReport
            .txtReport.Text = strReport
            .Show()
        End With
    End Sub

End Module
