''' <summary>
''' Wraps a Collection of view fields, created empty on construction.
''' </summary>
Public Class cViewFields
    Public dicList As Collection

    Public Sub New()
        dicList = New Collection
    End Sub
End Class
