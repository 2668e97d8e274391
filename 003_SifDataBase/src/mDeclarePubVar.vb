' Declares the program's shared state: ADOX catalog objects, an ADODB connection and an OleDb
' connection with its command, the database path and source strings, the fixed table names, paths
' and names for sif and cif files, and fields for the sif, cif and ini file objects. Any code can
' read or replace these, and CloseADOConnection tears down the ADO side.
Imports ADOX
Imports ADODB
Imports System.Data.OleDb

Module mDeclarePubVar

    Public adoCAT As ADOX.Catalog
    Public adodbConnection As ADODB.Connection
    Public adoTable As ADOX.Table
    Public adoKey As ADOX.Key
    Public bAns As Boolean
    Public adoIndex As ADOX.Index
    ''' <summary>
    ''' Takes strDbSource's value at the moment the module initializes; later assignments to
    ''' strDbSource do not change this connection's ConnectionString.
    ''' </summary>
    Public OleDbConn As New OleDbConnection(strDbSource)
    Public OleDbComm As OleDbCommand
    ''' <summary>
    ''' As String applies to every name in the list, so all three are strings that start as Nothing.
    ''' </summary>
    Public strMdbPath, strDbSource, strErr As String
    Public strElementTable As String = "SifElements"
    Public strSIFMasterTable As String = "SifMaster"
    Public strCIFMasterTable As String = "CIFMaster"
    Public strSifCustInfoTable As String = "SifCustInfo"
    Public strSifHeadTable As String = "SifHeaders"
    Public strSifOptionTable As String = "SifElemOptions"
    Public strSifNoteTable As String = "SifElemNotes"
    Public strSifLongOptionTable As String = "SifLongOptions"
    Public strSifVerticalOptionTable As String = "SifVerticalOptions"
    Public strSifLongNoteTable As String = "SifLongNotes"
    Public strCifTable As String = "OrderInfoCIF"
    Public strCifSalesManTable As String = "SalesMan"
    Public strCifDealerTable As String = "Dealer"
    Public strCifAddChargeTable As String = "AdditionalCharge"
    Public strSifTotalTable As String = "sifTotal"
    Public strIniPath, strTempSifPath, strActiveSifPath, strCifPath As String
    Public strSifName, strCifName As String
    Public cSif As clsSifFile
    Public cCif As clsCifFile
    Public cIniFile As clsIniFile
    Public totalAdditionalCharge As Double = 0

    ''' <summary>
    ''' Needs adodbConnection to be set; a second call fails because the first leaves it as Nothing.
    ''' </summary>
    Public Sub CloseADOConnection()

        adoKey = Nothing
        adoTable = Nothing
        adoCAT = Nothing
        adoIndex = Nothing

        adodbConnection.Close()
        adodbConnection = Nothing

    End Sub
End Module
