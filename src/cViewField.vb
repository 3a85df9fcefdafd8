''' <summary>
''' Holds one view field and converts it to and from a semicolon-separated line of four values, in
''' the order name, column flag, index, measure position.
''' </summary>
Public Class cViewField
    Public DisplayName As String
    Public IsColumnField As Boolean
    Public IndexNumber As Integer
    Public MeasurePosition As Integer

    ''' <summary>
    ''' CInt(True) is -1, so a column field named Sales at index 2 with measure position 0 gives
    ''' "Sales;-1;2;0".
    ''' </summary>
    Public Function ToText() As String
        On Error GoTo ErrorHandler
100:    Return DisplayName & ";" & CInt(IsColumnField) & ";" & IndexNumber & ";" & MeasurePosition
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ViewField.ToText")
    End Function
    Public Sub FromText(ByVal strField As String)
        On Error GoTo ErrorHandler
100:    Dim tmpArray As Object
110:    tmpArray = Split(strField, ";")
120:    DisplayName = tmpArray(0)
130:    IsColumnField = tmpArray(1)
140:    IndexNumber = tmpArray(2)
150:    MeasurePosition = tmpArray(3)
        Exit Sub
ErrorHandler:
170:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ViewField.FromText")
    End Sub
End Class
