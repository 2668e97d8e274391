' Stand-in for the ADOX COM library (not Microsoft's): a Catalog creates an SQLite file and
' appends, lists and drops its tables through the Connection it is given.
Namespace ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adCurrency = 6
        adDouble = 5
        adVarWChar = 202
        adLongVarWChar = 203
        adLongVarBinary = 205
    End Enum

    Public Enum KeyTypeEnum
        adKeyPrimary = 1
        adKeyForeign = 2
    End Enum

    Public Class Catalog
        Public ActiveConnection As ADODB.Connection

        ''' <summary>
        ''' Makes the empty database file that the connection string's Data Source names, and opens
        ''' it as the ActiveConnection.
        ''' </summary>
        Public Sub Create(ByVal ConnectionString As String)
            SqliteConnection.CreateFile(ADODB.Connection.DataSource(ConnectionString))
            ActiveConnection = New ADODB.Connection
            ActiveConnection.Open(ConnectionString)
        End Sub

        Public ReadOnly Property Tables() As Tables
            Get
                Return New Tables(ActiveConnection.Sqlite)
            End Get
        End Property
    End Class

    Public Class Tables
        Implements IEnumerable
        Private ReadOnly conn As SqliteConnection

        Friend Sub New(ByVal connection As SqliteConnection)
            conn = connection
        End Sub

        Private Function Names() As List(Of String)
            Dim result As New List(Of String)
            Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%'", conn)
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        result.Add(reader.GetString(0))
                    End While
                End Using
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The tables listed here carry only a Name and leave out SQLite's own tables, whereas
        ''' ADOX's Tables also lists system tables, each with a Type.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim result As New List(Of Table)
            For Each name As String In Names()
                result.Add(New Table With {.Name = name})
            Next
            Return result.GetEnumerator()
        End Function

        Private Sub Execute(ByVal sql As String)
            Using cmd As New SqliteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Delete(ByVal Name As String)
            Execute("DROP TABLE [" & Name & "]")
        End Sub

        ''' <summary>
        ''' Creates the table with its columns, primary key and foreign keys. As in Jet, a foreign
        ''' key's related table must already exist.
        ''' </summary>
        Public Sub Append(ByVal Item As Table)
            Dim parts As New List(Of String)
            For Each col As Column In Item.Columns
                parts.Add("[" & col.Name & "] " & SqlType(col))
            Next
            For Each key As Key In Item.Keys
                Dim cols As New List(Of String), related As New List(Of String)
                For Each col As Column In key.Columns
                    cols.Add("[" & col.Name & "]")
                    related.Add("[" & col.RelatedColumn & "]")
                Next
                If key.Type = KeyTypeEnum.adKeyPrimary Then
                    parts.Add("PRIMARY KEY (" & Join(cols.ToArray(), ", ") & ")")
                Else
                    If Not Names().Exists(Function(n) n.Equals(key.RelatedTable, StringComparison.OrdinalIgnoreCase)) Then
                        Throw New InvalidOperationException("The related table '" & key.RelatedTable & "' of key '" & key.Name & "' does not exist.")
                    End If
                    parts.Add("FOREIGN KEY (" & Join(cols.ToArray(), ", ") & ") REFERENCES [" & key.RelatedTable & "] (" & Join(related.ToArray(), ", ") & ")")
                End If
            Next
            Execute("CREATE TABLE [" & Item.Name & "] (" & Join(parts.ToArray(), ", ") & ")")
        End Sub

        Private Shared Function SqlType(ByVal col As Column) As String
            Select Case col.Type
                Case DataTypeEnum.adInteger : Return "INTEGER"
                Case DataTypeEnum.adCurrency : Return "CURRENCY"
                Case DataTypeEnum.adDouble : Return "DOUBLE"
                Case DataTypeEnum.adVarWChar : Return "VARCHAR(" & col.DefinedSize & ")"
                Case DataTypeEnum.adLongVarBinary : Return "BLOB"
                Case Else : Return "TEXT"
            End Select
        End Function
    End Class

    Public Class Table
        Public Name As String
        Public ReadOnly Columns As New Columns
        Public ReadOnly Keys As New Keys
    End Class

    Public Class Column
        Public Name As String
        Public Type As DataTypeEnum
        Public DefinedSize As Integer
        Public RelatedColumn As String
    End Class

    Public Class Columns
        Inherits List(Of Column)

        Public Overloads Sub Append(ByVal Name As String, Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal DefinedSize As Integer = 0)
            Add(New Column With {.Name = Name, .Type = Type, .DefinedSize = DefinedSize})
        End Sub

        ''' <summary>
        ''' A name that is not found gives Nothing in this stub, whereas ADOX raises an error.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Column
            Get
                Return Find(Function(c) c.Name.Equals(Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class Key
        Public Name As String
        Public Type As KeyTypeEnum
        Public RelatedTable As String
        Public ReadOnly Columns As New Columns
    End Class

    Public Class Keys
        Inherits List(Of Key)

        ''' <summary>
        ''' This stub accepts only a Key object, whereas ADOX's Keys.Append can also take the key's
        ''' name, type, column, related table and related column.
        ''' </summary>
        Public Sub Append(ByVal Item As Key)
            Add(Item)
        End Sub
    End Class

    ''' <summary>Made by OpenADOConnection and not used further.</summary>
    Public Class Index
    End Class

End Namespace
