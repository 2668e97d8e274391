' Wraps lookups of the per-user documents folder, the per-user and shared application-data
' folders, and the temp path, each returned as a plain string with no caching.
Imports System.IO

Public Class clsSpecialFolders

    Public Function GetMyDocuments() As String
        GetMyDocuments = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    End Function

    Public Function GetLocalApp() As String
        GetLocalApp = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    End Function

    Public Function GetTemp() As String
        GetTemp = System.IO.Path.GetTempPath
    End Function

    Public Function GetCommApp() As String
        GetCommApp = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    End Function

End Class
