''' <summary>
''' Loads settings rows from a database table into a string dictionary, keyed by the second column
''' with the third column as the value. When a user name is given, it also reads that member's admin
''' flag into AdminAccess. Both queries share one OleDb connection, which each data adapter opens
''' and closes as it fills. Any runtime error jumps to the global handler, which also receives the
''' connection string.
''' </summary>
Public Class cGeneralSettings
    Private GeneralTable As DataTable
    ''' <summary>
    ''' Rebuilt on every ReadDBSettings call; when a key repeats, the first row's value is kept.
    ''' </summary>
    Public dicList As Dictionary(Of String, String)
    ''' <summary>
    ''' Left unchanged when no user name is passed, no member matches, or the column is null.
    ''' </summary>
    Public AdminAccess As Boolean = False

    Public Sub ReadDBSettings(ByVal strConn As String, Optional ByVal strUserName As String = "")
        On Error GoTo ErrorHandler

        Dim objDS As DataSet = New DataSet
        Dim objCon As New OleDb.OleDbConnection
100:    objCon.ConnectionString = strConn
110:    Dim objDA As New OleDb.OleDbDataAdapter("Select * FROM tGeneralSettings", objCon)
111:    dicList = New Dictionary(Of String, String)
120:    objDA.Fill(objDS)
130:    If objDS.Tables.Count > 0 Then
140:        GeneralTable = objDS.Tables(0)
150:        If (GeneralTable IsNot Nothing) Then
160:            If GeneralTable.Rows.Count > 0 Then
170:
180:                Dim strKey As String
190:                Dim strValue As String
200:                For i As Long = 0 To GeneralTable.Rows.Count - 1
210:                    strKey = CStr(GeneralTable.Rows(i).Item(1))
220:                    strValue = CStr(GeneralTable.Rows(i).Item(2))
230:                    If Not dicList.ContainsKey(strKey) Then
240:                        dicList.Add(strKey, strValue)
250:                    End If
260:                Next
270:            End If
280:        End If
290:    End If
310:    If Not strUserName = "" Then
320:        Dim AdminTable As New DataTable
330:        objDA = New OleDb.OleDbDataAdapter("Select AdminAccess FROM tMembers where Name = ?", objCon)
        objDA.SelectCommand.Parameters.AddWithValue("@Name", strUserName)
360:        objDA.Fill(AdminTable)
370:        If AdminTable.Rows.Count > 0 Then
371:            If Not IsDBNull(AdminTable.Rows(0).Item(0)) Then
380:                AdminAccess = AdminTable.Rows(0).Item(0)
381:            End If
390:        End If
410:    End If
    Exit Sub
ErrorHandler:
    Call subGlobalErrorHandler(Err.Description & vbCrLf & vbCrLf & _
      "Conn=" & strConn, Err.Number, Erl, "GeneralSettings.ReadDBSettings")
End Sub

End Class
