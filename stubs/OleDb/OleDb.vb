' Stand-in for System.Data.OleDb, which Mono does not implement: the connection and data adapter
' that TeamTimeSheetOLAP calls, handing on to Mono.Data.Sqlite. The connection string's Data Source
' opens as an SQLite file, with "\" read as the path separator; the Provider key is ignored.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Connection As New SqliteConnection

        Public Property ConnectionString As String
            Get
                Return Connection.ConnectionString
            End Get
            Set(ByVal value As String)
                Connection.ConnectionString = value.Replace("\", "/")
            End Set
        End Property

        Public Sub Close()
            Connection.Close()
        End Sub
    End Class

    ''' <summary>Binds "?" placeholders by position, as OLE DB does.</summary>
    Public Class OleDbDataAdapter
        Private ReadOnly objAdapter As SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            objAdapter = New SqliteDataAdapter(selectCommandText, selectConnection.Connection)
        End Sub

        Public ReadOnly Property SelectCommand As SqliteCommand
            Get
                Return objAdapter.SelectCommand
            End Get
        End Property

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return objAdapter.Fill(dataSet)
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return objAdapter.Fill(dataTable)
        End Function
    End Class

End Namespace
