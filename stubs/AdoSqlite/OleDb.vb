' Stand-in for System.Data.OleDb's Jet provider (not Microsoft's): runs the commands on the
' SQLite file that the Jet connection string's Data Source names.
Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        Binary = 128
    End Enum

    ''' <summary>Opens and closes the file as an ADODB.Connection does.</summary>
    Public Class OleDbConnection
        Private ReadOnly connectionString As String
        Friend ReadOnly File As New ADODB.Connection

        Public Sub New(ByVal connectionString As String)
            Me.connectionString = connectionString
        End Sub

        Public Sub Open()
            File.Open(connectionString)
        End Sub

        Public Sub Close()
            File.Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits Collections.Generic.List(Of OleDbParameter)

        ''' <summary>Parameters bind to the "?" placeholders by position; the name is only a label.</summary>
        Public Overloads Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType, ByVal size As Integer) As OleDbParameter
            Dim parameter As New OleDbParameter
            Add(parameter)
            Return parameter
        End Function
    End Class

    Public Class OleDbCommand
        Private ReadOnly commandText As String
        Private ReadOnly connection As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            commandText = cmdText
            Me.connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As New SqliteCommand(commandText, connection.File.Sqlite)
                For Each parameter As OleDbParameter In Parameters
                    cmd.Parameters.Add(New SqliteParameter With {.Value = parameter.Value})
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class

End Namespace
