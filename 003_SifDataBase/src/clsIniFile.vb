''' <summary>
''' Reads and writes one INI file through the Win32 ANSI profile functions, with the path fixed at
''' construction and passed to every call. Booleans are stored as integers, so True is written as -1
''' and any nonzero value reads back as True. Integer and boolean writes flush the profile cache
''' afterwards; plain string writes do not.
''' </summary>
Public Class clsIniFile

    Private strFilename As String
    Sub New(ByVal Filename As String)
        strFilename = Filename
    End Sub

    ReadOnly Property FileName() As String
        Get
            Return strFilename
        End Get
    End Property

    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" ( _
   ByVal lpApplicationName As String, _
   ByVal lpKeyName As String, _
   ByVal lpDefault As String, _
   ByVal lpReturnedString As System.Text.StringBuilder, _
   ByVal nSize As Int32, _
   ByVal lpFileName As String) As Integer

    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" ( _
   ByVal lpApplicationName As String, _
   ByVal lpKeyName As String, _
   ByVal lpString As String, _
   ByVal lpFileName As String) As Integer

    Private Declare Function GetPrivateProfileInt Lib "kernel32.dll" Alias "GetPrivateProfileIntA" ( _
   ByVal lpApplicationName As String, _
   ByVal lpKeyName As String, _
   ByVal nDefault As Int32, _
   ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Same Win32 entry point as WritePrivateProfileString, declared with Int32 parameters so Flush
    ''' can pass null section, key and value, which makes Windows flush its cached copy of the file.
    ''' </summary>
    Private Declare Function FlushPrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" ( _
   ByVal lpApplicationName As Int32, _
   ByVal lpKeyName As Int32, _
   ByVal lpString As Int32, _
   ByVal lpFileName As String) As Int32

    Function GetString( _
   ByVal Section As String, _
   ByVal Key As String, _
   Optional ByVal [Default] As String = "") As String

        Dim intCharCount As Integer
        Dim objResult As New System.Text.StringBuilder(256)
        intCharCount = GetPrivateProfileString(Section, Key, _
                                               [Default], objResult, _
                                               objResult.Capacity, _
                                               strFilename)
        ' The API returns the number of characters copied, without the terminator, so the text is
        ' cut to that length; a value longer than the 256-character buffer comes back truncated.
        Return objResult.ToString.Substring(0, intCharCount)
    End Function

    Function GetInteger( _
   ByVal Section As String, _
   ByVal Key As String, _
   ByVal [Default] As Integer) As Integer

        Return GetPrivateProfileInt(Section, Key, _
                                    [Default], strFilename)
    End Function

    Function GetBoolean( _
   ByVal Section As String, _
   ByVal Key As String, _
   ByVal [Default] As Boolean) As Boolean

        ' CInt(True) is -1 in VB, so a True default is passed as -1; a stored 1 or -1 both read as
        ' True.
        Return (GetPrivateProfileInt(Section, Key, _
                                     CInt([Default]), strFilename) <> 0)
    End Function

    Sub WriteString( _
   ByVal Section As String, _
   ByVal Key As String, _
   ByVal Value As String)

        WritePrivateProfileString(Section, Key, _
                                  Value, strFilename)
    End Sub

    Sub WriteInteger( _
   ByVal Section As String, _
   ByVal Key As String, _
   ByVal Value As Integer)

        WriteString(Section, Key, CStr(Value))
        Flush()
    End Sub

    Sub WriteBoolean( _
    ByVal Section As String, _
    ByVal Key As String, _
    ByVal Value As Boolean)

        ' True is written as "-1" and False as "0", which GetBoolean and GetInteger read back
        ' unchanged.
        WriteString(Section, Key, CStr(CInt(Value)))
        Flush()
    End Sub

    Private Sub Flush()

        FlushPrivateProfileString(0, 0, 0, strFilename)
    End Sub
End Class
