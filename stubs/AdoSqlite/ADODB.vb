' Stand-in for the ADODB COM library (not Microsoft's): a Connection opens the SQLite file named
' by the Jet connection string's Data Source.
Namespace ADODB

    Public Class Connection
        Friend Sqlite As SqliteConnection

        ''' <summary>The file that "Data Source=" names, with backslashes read as '/'.</summary>
        Friend Shared Function DataSource(ByVal connectionString As String) As String
            For Each part As String In Split(connectionString, ";")
                Dim pair() As String = Split(part, "=", 2)
                If pair.Length = 2 AndAlso Trim(pair(0)).Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return Trim(pair(1)).Replace("\", "/")
                End If
            Next
            Throw New ArgumentException("The connection string names no Data Source.")
        End Function

        ''' <summary>Opens the file with foreign keys enforced, as Jet enforces them.</summary>
        Public Sub Open(ByVal ConnectionString As String)
            Dim path As String = DataSource(ConnectionString)
            If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("Could not find file '" & path & "'.")
            Sqlite = New SqliteConnection("Data Source=" & path)
            Sqlite.Open()
            Using pragma As New SqliteCommand("PRAGMA foreign_keys = ON", Sqlite)
                pragma.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub
    End Class

End Namespace
