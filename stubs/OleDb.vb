' Stand-in for the Jet OLE DB provider, which Mono lacks: the classes DBConnect uses, handing on
' to SQLite (Mono.Data.Sqlite) on the database file the connection string names. Jet's
' "Select top N ..." is run as SQLite's "... limit N"; other SQL runs unchanged.
Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb
    Friend Class OleDbConnection
        Public ConnectionString As String
        Friend Sqlite As SqliteConnection

        Public Sub Open()
            Dim file As String = Regex.Match(ConnectionString, "Data Source=([^;]*)").Groups(1).Value
            Sqlite = New SqliteConnection("Data Source=" & OnDisk(file) & ";FailIfMissing=True")
            Sqlite.Open()
        End Sub

        ''' <summary>
        ''' Jet takes file names as Windows does, "\" and any letter case: the file on disk.
        ''' </summary>
        Private Shared Function OnDisk(ByVal path As String) As String
            Dim found As String = IO.Path.GetPathRoot(IO.Path.GetFullPath("."))
            For Each part As String In path.Split("/"c, "\"c)
                If part = "" Then Continue For
                Dim match As String = IO.Path.Combine(found, part)
                If IO.Directory.Exists(found) Then
                    For Each entry As String In IO.Directory.GetFileSystemEntries(found)
                        If String.Equals(IO.Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase) Then match = entry
                    Next
                End If
                found = match
            Next
            Return found
        End Function

        Friend Shared Function Jet(ByVal sql As String) As String
            Return Regex.Replace(sql, "^\s*select\s+top\s+(\S+)\s+(.*)$", "select $2 limit $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function
    End Class

    Friend Class OleDbCommand
        Private command As SqliteCommand

        Public Sub New(ByVal sql As String, ByVal conn As OleDbConnection)
            command = New SqliteCommand(OleDbConnection.Jet(sql), conn.Sqlite)
        End Sub

        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return New OleDbParameterCollection(command.Parameters)
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return command.ExecuteNonQuery()
        End Function
    End Class

    ''' <summary>
    ''' OLE DB binds its "?" placeholders by position and does not use the names.
    ''' </summary>
    Friend Class OleDbParameterCollection
        Private parameters As SqliteParameterCollection

        Public Sub New(ByVal sqliteParameters As SqliteParameterCollection)
            parameters = sqliteParameters
        End Sub

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As SqliteParameter
            Return parameters.AddWithValue(Nothing, value)
        End Function
    End Class

    Friend Class OleDbDataAdapter
        Private adapter As SqliteDataAdapter

        Public Sub New(ByVal sql As String, ByVal conn As OleDbConnection)
            adapter = New SqliteDataAdapter(OleDbConnection.Jet(sql), conn.Sqlite)
        End Sub

        Public Function Fill(ByVal ds As DataSet) As Integer
            Return adapter.Fill(ds)
        End Function

        Public Sub Dispose()
            adapter.Dispose()
        End Sub
    End Class
End Namespace
