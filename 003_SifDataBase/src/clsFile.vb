' Provides path and file helpers for the database build. The active and temp print document paths
' come from the shared INI object, and database paths are placed under the TEMP folder.
Imports System.IO
Public Class clsFile
    Dim cSpecialFolder As New clsSpecialFolders

    Function ActiveSifPath() As String
        ActiveSifPath = cIniFile.GetString("Printer", "ActiveDocument", "")
    End Function

    Function TempSifPath() As String
        TempSifPath = cIniFile.GetString("Printer", "TempPrintDocument", "")
    End Function

    Function FileName(ByVal fn As String) As String
        If fn <> "" Then
            Dim intPosition As Integer = InStrRev(fn, ".")
            If intPosition > 0 Then
                ' InStrRev is 1-based, so the dot's position minus one is the length of the name
                ' before it: "job.sif" gives 4 and keeps "job".
                FileName = fn.Substring(0, intPosition - 1)
            Else
                FileName = fn
            End If
        Else
            ' An empty name yields Nothing rather than an empty string.
            FileName = Nothing
        End If
    End Function

    Function MDBPath() As String
        Return System.Environment.GetEnvironmentVariable("TEMP") & "\SpecPrint.mdb"
    End Function

    Function MDBPath(ByVal strMdb As String) As String
        Return System.Environment.GetEnvironmentVariable("TEMP") & "\" & strMdb
    End Function

    Function FileDelete(ByVal f As String) As Boolean
        If File.Exists(f) Then
            Try
                Kill(f)
            Catch ex As Exception
                MsgBox(ex.Message, vbInformation, "File")
                FileDelete = False
                Exit Function
            End Try
        End If
        ' True both when the file was deleted and when it never existed; False only after Kill
        ' threw and its message was shown.
        FileDelete = True
    End Function

End Class
