' Stand-in for the Access database engine: the Jet 4.0 OLE DB provider is a Windows component that
' can't be had here, and Mono's System.Data.OleDb has no provider. These two classes carry the members
' frmPccI80 calls and hand the work on to SQLite through Mono.Data.Sqlite, so Build.mdb is an SQLite
' database made from src/Build.sql. Compiled into renovation on machines other than Windows.
Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Sqlite As Mono.Data.Sqlite.SqliteConnection

        ''' <summary>
        ''' Opens the file the Jet connection string names in its Data Source. SQLite opens it natively,
        ''' so the backslashes become '/'; a missing file is an error, as it is with Jet.
        ''' </summary>
        Public Sub New(ByVal connectionString As String)
            Dim jet As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Sqlite = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & CStr(jet("Data Source")).Replace("\"c, "/"c) & ";FailIfMissing=True")
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    ''' <summary>
    ''' SQLite binds the "?" placeholders by position, as OleDb does, and Fill opens a closed connection
    ''' and closes it again, as ADO.NET adapters do.
    ''' </summary>
    Public Class OleDbDataAdapter
        Private ReadOnly adapter As Mono.Data.Sqlite.SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            adapter = New Mono.Data.Sqlite.SqliteDataAdapter(selectCommandText, selectConnection.Sqlite)
        End Sub

        Public ReadOnly Property SelectCommand As Mono.Data.Sqlite.SqliteCommand
            Get
                Return adapter.SelectCommand
            End Get
        End Property

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return adapter.Fill(dataSet)
        End Function

        Public Sub Dispose()
            adapter.Dispose()
        End Sub
    End Class
End Namespace
