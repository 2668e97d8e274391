' Builds the tables of an ADOX catalog and fills them from the shared cSif and cCif objects. Each
' Create method opens an ADODB connection through OpenADOConnection, drops any table of the given
' name, defines the new columns and keys on a detached ADOX.Table and appends it to the catalog.
' Each Insert method opens its own OleDbConnection on the same strDbSource and writes rows as SQL
' text built with SqlText. Foreign keys tie most tables to the head table, to the element table or
' to the CIF table, so those parents must be created, and their rows inserted, before their
' children. Results come back as True or False with details in the shared strErr, except that
' OpenADOConnection shows a message box and insertImage lets exceptions reach its caller.
Imports System.IO
Imports System.Data.OleDb


''' <summary>
''' Most state used here, such as adoCAT, adoTable, adoKey, OleDbConn, OleDbComm, bAns and strErr,
''' is shared rather than local, so calls on one instance must not overlap, and strErr only
''' describes the most recent failure.
''' </summary>
Public Class clsCreateSifDataSet
    ''' <summary>
    ''' Receives the affected-row count from the latest ExecuteNonQuery; each insert overwrites the
    ''' value left by the one before.
    ''' </summary>
    Dim iCount As Integer
    ''' <summary>
    ''' Shared buffer for the statement being built; every Insert method overwrites it before each
    ''' ExecuteNonQuery.
    ''' </summary>
    Dim SQLstr As String
    ''' <summary>
    ''' Creates fresh ADODB and ADOX objects on every call, so each Create method starts with an
    ''' unused adoKey and a catalog bound to a newly opened connection. Returns True only when the
    ''' open and the catalog binding both succeed.
    ''' </summary>
    Public Function OpenADOConnection() As Boolean
        'Open ADO connection
        Try
            adodbConnection = New ADODB.Connection
            adoCAT = New ADOX.Catalog
            adoKey = New ADOX.Key
            adoIndex = New ADOX.Index

            ' strDbSource is also handed to OleDbConnection by the Insert methods, so one string
            ' has to be a connection string that both ADODB and OleDb accept.
            adodbConnection.Open(strDbSource)
            ' The catalog must be bound to the open connection before TableExists or any Tables,
            ' Delete or Append call can see the database.
            adoCAT.ActiveConnection = adodbConnection
        Catch exError As Exception
            ' Closing here releases whatever part of the setup succeeded, for example a connection
            ' object that was created but could not open.
            CloseADOConnection()
            ' Unlike the Create and Insert methods, which only fill strErr, this failure is shown
            ' to the user at once; the calling Create method then skips its whole body.
            MsgBox(exError.ToString, MsgBoxStyle.Information, "Failed to open the connection")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Walks the catalog's Tables collection and returns True at the first name equal to tblName
    ''' under VB's = string comparison. When nothing matches, including an empty catalog, the
    ''' function ends without a Return and yields the Boolean default False. adoCAT must already be
    ''' bound by OpenADOConnection.
    ''' </summary>
    Private Function TableExists(ByVal tblName As String) As Boolean
        For Each item As ADOX.Table In adoCAT.Tables
            If item.Name = tblName Then
                Return True
            End If
        Next
    End Function
    ''' <summary>
    ''' Doubles every single quote so a value can sit inside the '...' literals that the Insert
    ''' methods build; for example it's becomes it''s, which the database stores as it's. Table and
    ''' column names are concatenated without passing through it.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds a two-column table keyed on SIF_MC whose SIF_ID points at the table named by
    ''' strSifHeadTable, so that table must already exist. When OpenADOConnection fails the If body
    ''' is skipped and the function ends without a Return, which yields False.
    ''' </summary>
    Public Function CreateSifCatalogTable(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                ' The old table is dropped before the new one is defined, so a failure anywhere
                ' later in the Try leaves no table of this name; if other tables still hold
                ' relationships to it, the delete itself can throw and the error lands in strErr.
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                ' Columns and keys are collected on a detached ADOX.Table and only become real
                ' when the table is appended to the catalog, so no part of the new table exists if
                ' an earlier Append throws.
                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_MC, ADOX.DataTypeEnum.adVarWChar, cSif.FW_MC)
                    'Append primary key
                    With adoKey
                        ' Primary-key index names only need to be unique within their own table,
                        ' so this name can match the primary key of the option table, unlike the
                        ' relationship names noted below.
                        .Name = "PrimaryKeyOpt"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        ' The key covers SIF_MC alone, so two rows with the same SIF_MC value are
                        ' rejected while SIF_ID may repeat.
                        .Columns.Append(cSif.SIF_MC, ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    ' A fresh Key object is needed because the With block edits adoKey in place;
                    ' reusing the appended one would rename and retype the primary key the table
                    ' already holds.
                    adoKey = Nothing
                    adoKey = New ADOX.Key

                    With adoKey
                        ' Relationship names are unique in the whole database; the option table
                        ' has "ForeignKeyOpt".
                        .Name = "ForeignKeyCatalog"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        ' The pairing with the head table's SIF_ID only works because that column
                        ' is the head table's primary key, which CreateSifHeadTable declares.
                        .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("SIF_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                ' strErr keeps the short message, one carriage return and then the full exception
                ' text; the Insert methods separate the two parts with two carriage returns.
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            ' The value returned is the one set inside the Try or Catch, since the Finally block
            ' only closes the connection.
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the parent table that the catalog, master, element, totals, CIF master, CIF and
    ''' added-charge tables reference, so it has to be created before any of them. If the connection
    ''' cannot be opened the function ends without a Return and yields False.
    ''' </summary>
    Public Function CreateSifHeadTable(ByVal tblNM As String) As Boolean
        'Open the ADO connection

        If OpenADOConnection() Then
            Try
                ' If relationships from child tables to this table are still in the database,
                ' dropping it here can throw, which returns False with the message in strErr.
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    ' SIF_ID is the column every child relationship points to; the Insert methods
                    ' write 1 here and 1 in the children, so a build holds one head row that all
                    ' child rows share.
                    .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    ' InsertValueIntoHeadTable fills SIF_Name from cSif.SifHeader.SIF_SF; the
                    ' remaining columns take their names and widths from the cSif constants.
                    .Columns.Append("SIF_Name", ADOX.DataTypeEnum.adLongVarWChar, 255)
                    .Columns.Append(cSif.SIF_ST, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ST)
                    .Columns.Append(cSif.SIF_DT, ADOX.DataTypeEnum.adVarWChar, cSif.FW_DT)
                    .Columns.Append(cSif.SIF_TM, ADOX.DataTypeEnum.adVarWChar, cSif.FW_TM)
                    .Columns.Append(cSif.SIF_CNM, ADOX.DataTypeEnum.adVarWChar, cSif.FW_CNM)
                    .Columns.Append(cSif.SIF_FP, ADOX.DataTypeEnum.adVarWChar, cSif.FW_FP)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyHD"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    ' adoKey is not replaced after this append as it is in the other Create
                    ' methods; the next Create call still starts clean because OpenADOConnection
                    ' makes a new Key.
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the wide per-record table filled by InsertValueIntoSIFMasterTable and linked to the
    ''' head table through SIF_ID. Its column names must match the names that insert lists, or the
    ''' insert fails on an unknown field; adding a column here means adding it to that insert as
    ''' well.
    ''' </summary>
    Public Function CreateSifMasterTable(ByVal tblNm As String) As Boolean
        'Open the ADO connection

        If OpenADOConnection() Then
            Try
                If TableExists(tblNm) Then
                    adoCAT.Tables.Delete(tblNm)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNm
                    ' SIF_Item is stored here but does not decide uniqueness; this table's primary
                    ' key is SIF_Record.
                    .Columns.Append(cSif.SIF_Item, ADOX.DataTypeEnum.adInteger, 15)
                    .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_Record, ADOX.DataTypeEnum.adVarWChar, 20)
                    .Columns.Append(cSif.SIF_PN, ADOX.DataTypeEnum.adVarWChar, cSif.FW_PN)
                    .Columns.Append(cSif.SIF_PD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_PD)
                    .Columns.Append(cSif.SIF_PC, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_PC)
                    .Columns.Append(cSif.SIF_QT, ADOX.DataTypeEnum.adDouble, cSif.FW_QT)
                    ' SIF_ON, SIF_OD and SIF_ON_OD receive the vertical option values (SIF_ON_V
                    ' and its siblings) when the insert runs, not the per-option arrays the option
                    ' table uses.
                    .Columns.Append(cSif.SIF_ON, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ON)
                    .Columns.Append(cSif.SIF_OD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OD)
                    .Columns.Append(cSif.SIF_ON_OD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ON_OD)
                    ' These two columns receive the horizontal option code and description text,
                    ' taken from SIF_ON_H and SIF_OD_H.
                    .Columns.Append("Option_Code_Horizontal", ADOX.DataTypeEnum.adLongVarWChar)
                    .Columns.Append("Option_Description_Horizontal", ADOX.DataTypeEnum.adLongVarWChar)
                    .Columns.Append(cSif.SIF_OG, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OG)
                    .Columns.Append(cSif.SIF_OL, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OL)
                    ' SIF_OL_Sum is stored as currency although the SIF_OL column above is long
                    ' text; it borrows the FW_OL width constant.
                    .Columns.Append(cSif.SIF_OL_Sum, ADOX.DataTypeEnum.adCurrency, cSif.FW_OL)
                    .Columns.Append(cSif.SIF_AN, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_AN)
                    .Columns.Append(cSif.SIF_AD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_AD)
                    .Columns.Append(cSif.SIF_WT, ADOX.DataTypeEnum.adVarWChar, cSif.FW_WT)
                    .Columns.Append(cSif.SIF_WTE, ADOX.DataTypeEnum.adVarWChar, cSif.FW_WTE)
                    .Columns.Append(cSif.SIF_VO, ADOX.DataTypeEnum.adVarWChar, cSif.FW_VO)
                    .Columns.Append(cSif.SIF_VOE, ADOX.DataTypeEnum.adVarWChar, cSif.FW_VOE)
                    .Columns.Append(cSif.SIF_T1, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T1)
                    .Columns.Append(cSif.SIF_T2, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T2)
                    .Columns.Append(cSif.SIF_T3, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T3)
                    .Columns.Append(cSif.SIF_T4, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T4)
                    .Columns.Append(cSif.SIF_T5, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T5)
                    .Columns.Append(cSif.SIF_PE, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_PE)
                    .Columns.Append(cSif.SIF_MD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_MD)
                    .Columns.Append(cSif.SIF_ED, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ED)
                    .Columns.Append(cSif.SIF_MC, ADOX.DataTypeEnum.adVarWChar, cSif.FW_MC)
                    .Columns.Append(cSif.SIF_QC, ADOX.DataTypeEnum.adVarWChar, cSif.FW_QC)
                    .Columns.Append(cSif.SIF_PL, ADOX.DataTypeEnum.adCurrency, cSif.FW_PL)
                    .Columns.Append(cSif.SIF_PLE, ADOX.DataTypeEnum.adCurrency, cSif.FW_PLE)
                    ' Both discount columns borrow the FW_PLE width constant of the preceding
                    ' price column.
                    .Columns.Append(cSif.SIF_DISC, ADOX.DataTypeEnum.adCurrency, cSif.FW_PLE)
                    .Columns.Append(cSif.SIF_DISCE, ADOX.DataTypeEnum.adCurrency, cSif.FW_PLE)
                    .Columns.Append(cSif.SIF_PZ, ADOX.DataTypeEnum.adVarWChar, cSif.FW_PZ)
                    .Columns.Append(cSif.SIF_SM, ADOX.DataTypeEnum.adVarWChar, cSif.FW_SM)
                    .Columns.Append(cSif.SIF_SP, ADOX.DataTypeEnum.adCurrency, cSif.FW_SP)
                    .Columns.Append(cSif.SIF_SPE, ADOX.DataTypeEnum.adCurrency, cSif.FW_SPE)
                    .Columns.Append(cSif.SIF_PP, ADOX.DataTypeEnum.adVarWChar, cSif.FW_PP)
                    .Columns.Append(cSif.SIF_BP, ADOX.DataTypeEnum.adCurrency, cSif.FW_BP)
                    .Columns.Append(cSif.SIF_BPE, ADOX.DataTypeEnum.adCurrency, cSif.FW_BPE)
                    .Columns.Append(cSif.SIF_TA, ADOX.DataTypeEnum.adVarWChar, cSif.FW_TA)
                    ' Pictures and Complete are long binary columns; insertImage writes file bytes
                    ' into Pictures, while the master insert puts the literal 1 into both.
                    .Columns.Append("Pictures", ADOX.DataTypeEnum.adLongVarBinary, cSif.FW_image)
                    .Columns.Append(cSif.SIF_IM, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_IM)
                    .Columns.Append(cSif.SIF_CM, ADOX.DataTypeEnum.adVarWChar, cSif.FW_CM)
                    .Columns.Append("Complete", ADOX.DataTypeEnum.adLongVarBinary, cSif.FW_image)
                    .Columns.Append(cSif.SIF_MP, ADOX.DataTypeEnum.adVarWChar, cSif.FW_MP)
                    .Columns.Append(cSif.SIF_MG, ADOX.DataTypeEnum.adCurrency, cSif.FW_MG)
                    .Columns.Append(cSif.SIF_MGE, ADOX.DataTypeEnum.adCurrency, cSif.FW_MGE)
                    .Columns.Append(cSif.SIF_CG, ADOX.DataTypeEnum.adVarWChar, cSif.FW_CG)
                    .Columns.Append(cSif.SIF_LL, ADOX.DataTypeEnum.adVarWChar, cSif.FW_LL)
                    .Columns.Append(cSif.SIF_TK, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_TK)
                    .Columns.Append(cSif.SIF_KW, ADOX.DataTypeEnum.adVarWChar, cSif.FW_KW)
                    .Columns.Append(cSif.SIF_SN, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_SN)
                    .Columns.Append(cSif.SIF_NL, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_NL)
                    .Columns.Append(cSif.SIF_NE, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_NE)
                    .Columns.Append(cSif.SIF_TC, ADOX.DataTypeEnum.adInteger, cSif.FW_TC)
                    .Columns.Append(cSif.SIF_EC, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_EC)
                    .Columns.Append(cSif.SIF_DE, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_DE)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeySIFMaster"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        ' Because SIF_Record is the primary key, every record loaded into this
                        ' table needs a distinct SIF_Record value or that row's insert fails.
                        .Columns.Append(cSif.SIF_Record, ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        ' A master row can be inserted only after a head row with the same SIF_ID
                        ' exists.
                        .Name = "ForeignKeySIFMaster"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("SIF_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the per-record table that the option, note, long-option, vertical-option and
    ''' long-note tables reference through ITEM_ID, so it must exist before they are created, and
    ''' the head table must exist before it. Here the column linking to the head table is SIFHEAD_ID
    ''' rather than SIF_ID.
    ''' </summary>
    Public Function CreateSifElementTable(ByVal tblNm As String) As Boolean
        'Open the ADO connection

        If OpenADOConnection() Then
            Try
                If TableExists(tblNm) Then
                    adoCAT.Tables.Delete(tblNm)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNm
                    .Columns.Append(cSif.SIF_Item, ADOX.DataTypeEnum.adInteger, 15)
                    ' SIFHEAD_ID carries the head table's SIF_ID; InsertValueIntoSIFElementTable
                    ' writes 1 to match the single head row.
                    .Columns.Append("SIFHEAD_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_Record, ADOX.DataTypeEnum.adVarWChar, 10)
                    .Columns.Append(cSif.SIF_PN, ADOX.DataTypeEnum.adVarWChar, cSif.FW_PN)
                    .Columns.Append(cSif.SIF_PD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_PD)
                    .Columns.Append(cSif.SIF_PC, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_PC)
                    .Columns.Append(cSif.SIF_QT, ADOX.DataTypeEnum.adDouble, cSif.FW_QT)
                    .Columns.Append(cSif.SIF_WT, ADOX.DataTypeEnum.adVarWChar, cSif.FW_WT)
                    .Columns.Append(cSif.SIF_WTE, ADOX.DataTypeEnum.adVarWChar, cSif.FW_WTE)
                    .Columns.Append(cSif.SIF_VO, ADOX.DataTypeEnum.adVarWChar, cSif.FW_VO)
                    .Columns.Append(cSif.SIF_VOE, ADOX.DataTypeEnum.adVarWChar, cSif.FW_VOE)
                    .Columns.Append(cSif.SIF_T1, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T1)
                    .Columns.Append(cSif.SIF_T2, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T2)
                    .Columns.Append(cSif.SIF_T3, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T3)
                    .Columns.Append(cSif.SIF_T4, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T4)
                    .Columns.Append(cSif.SIF_T5, ADOX.DataTypeEnum.adVarWChar, cSif.FW_T5)
                    .Columns.Append(cSif.SIF_PE, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_PE)
                    .Columns.Append(cSif.SIF_MD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_MD)
                    .Columns.Append(cSif.SIF_ED, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ED)
                    .Columns.Append(cSif.SIF_MC, ADOX.DataTypeEnum.adVarWChar, cSif.FW_MC)
                    .Columns.Append(cSif.SIF_QC, ADOX.DataTypeEnum.adVarWChar, cSif.FW_QC)
                    .Columns.Append(cSif.SIF_PL, ADOX.DataTypeEnum.adCurrency, cSif.FW_PL)
                    .Columns.Append(cSif.SIF_PLE, ADOX.DataTypeEnum.adCurrency, cSif.FW_PLE)
                    .Columns.Append(cSif.SIF_DISC, ADOX.DataTypeEnum.adCurrency, cSif.FW_PLE)
                    .Columns.Append(cSif.SIF_DISCE, ADOX.DataTypeEnum.adCurrency, cSif.FW_PLE)
                    .Columns.Append(cSif.SIF_PZ, ADOX.DataTypeEnum.adVarWChar, cSif.FW_PZ)
                    .Columns.Append(cSif.SIF_SM, ADOX.DataTypeEnum.adVarWChar, cSif.FW_SM)
                    .Columns.Append(cSif.SIF_SP, ADOX.DataTypeEnum.adCurrency, cSif.FW_SP)
                    .Columns.Append(cSif.SIF_SPE, ADOX.DataTypeEnum.adCurrency, cSif.FW_SPE)
                    .Columns.Append(cSif.SIF_PP, ADOX.DataTypeEnum.adVarWChar, cSif.FW_PP)
                    .Columns.Append(cSif.SIF_BP, ADOX.DataTypeEnum.adCurrency, cSif.FW_BP)
                    .Columns.Append(cSif.SIF_BPE, ADOX.DataTypeEnum.adCurrency, cSif.FW_BPE)
                    .Columns.Append(cSif.SIF_TA, ADOX.DataTypeEnum.adVarWChar, cSif.FW_TA)
                    .Columns.Append(cSif.SIF_IM, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_IM)
                    .Columns.Append(cSif.SIF_CM, ADOX.DataTypeEnum.adVarWChar, cSif.FW_CM)
                    .Columns.Append(cSif.SIF_MP, ADOX.DataTypeEnum.adVarWChar, cSif.FW_MP)
                    .Columns.Append(cSif.SIF_MG, ADOX.DataTypeEnum.adCurrency, cSif.FW_MG)
                    .Columns.Append(cSif.SIF_MGE, ADOX.DataTypeEnum.adCurrency, cSif.FW_MGE)
                    .Columns.Append(cSif.SIF_CG, ADOX.DataTypeEnum.adVarWChar, cSif.FW_CG)
                    .Columns.Append(cSif.SIF_LL, ADOX.DataTypeEnum.adVarWChar, cSif.FW_LL)
                    .Columns.Append(cSif.SIF_TK, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_TK)
                    .Columns.Append(cSif.SIF_KW, ADOX.DataTypeEnum.adVarWChar, cSif.FW_KW)
                    .Columns.Append(cSif.SIF_SN, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_SN)
                    .Columns.Append(cSif.SIF_NL, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_NL)
                    .Columns.Append(cSif.SIF_NE, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_NE)
                    .Columns.Append(cSif.SIF_TC, ADOX.DataTypeEnum.adInteger, cSif.FW_TC)
                    .Columns.Append(cSif.SIF_EC, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_EC)
                    .Columns.Append(cSif.SIF_DE, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_DE)
                    'Append primary key
                    With adoKey
                        ' SIF_Item is the primary key, which is what lets the option and note
                        ' tables relate their ITEM_ID to it; duplicate SIF_Item values among the
                        ' records make the element insert fail at the second one.
                        .Name = "PrimaryKeySIF"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append(cSif.SIF_Item, ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeySIF"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        ' The column pairing names differ here: this table's SIFHEAD_ID relates to
                        ' SIF_ID in the head table.
                        .Columns.Append("SIFHEAD_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("SIFHEAD_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the table of individual options, one row per option index of each record, keyed by
    ''' a running ID and linked through ITEM_ID to the element table's SIF_Item. strElementTable
    ''' must name the table CreateSifElementTable built.
    ''' </summary>
    Public Function CreateSifOptionTable(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_ON, ADOX.DataTypeEnum.adVarWChar, cSif.FW_ON)
                    .Columns.Append(cSif.SIF_OD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OD)
                    .Columns.Append(cSif.SIF_OG, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OG)
                    ' SIF_OL is a double here, so each SIF_OL(x) the option insert writes has to
                    ' be text the database can read as a number.
                    .Columns.Append(cSif.SIF_OL, ADOX.DataTypeEnum.adDouble, 20)
                    ' SIF_OL_Sum holds the record-level sum, which InsertValueIntoOptionTable
                    ' repeats on every option row of that record.
                    .Columns.Append(cSif.SIF_OL_Sum, ADOX.DataTypeEnum.adCurrency, cSif.FW_OL)

                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyOpt"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyOpt"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strElementTable
                        .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adVarWChar)
                        ' RelatedColumn is taken from cSif.SIF_Item, so it follows whatever name
                        ' the element table's key column was given.
                        .Columns("ITEM_ID").RelatedColumn = cSif.SIF_Item
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the note table with the same shape as the option table: a running ID, ITEM_ID
    ''' linked to the element table's SIF_Item, and the two note columns.
    ''' </summary>
    Public Function CreateSifNoteTable(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_AN, ADOX.DataTypeEnum.adVarWChar, cSif.FW_AN)
                    .Columns.Append(cSif.SIF_AD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_AD)

                    'Append primary key
                    With adoKey
                        ' The key and relationship names end in NT so they stay distinct from the
                        ' long-note table's LNT names.
                        .Name = "PrimaryKeyNT"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyNT"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strElementTable
                        .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("ITEM_ID").RelatedColumn = cSif.SIF_Item
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the one-row totals table linked to the head table through SIF_ID. Every total, the
    ''' money figures included, is stored as text of up to 30 characters, and the option code and
    ''' description lists as long text.
    ''' </summary>
    Public Function CreateSifTotalTable(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If



                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_TotalVO, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalWT, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalTL, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalDisc, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalTS, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalSM, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalTP, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalPP, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalMG, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalMP, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalAdd, ADOX.DataTypeEnum.adVarWChar, 30)
                    ' The two order totals are not read from cSif.SifTotal;
                    ' InsertValueIntoSifTotalTable computes them as sums before inserting.
                    .Columns.Append(cSif.SIF_TotalTS_Order, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.Sif_TotalTP_Order, ADOX.DataTypeEnum.adVarWChar, 30)
                    .Columns.Append(cSif.SIF_TotalOptions, ADOX.DataTypeEnum.adLongVarWChar, 255)
                    .Columns.Append(cSif.SIF_TotalOptionDescr, ADOX.DataTypeEnum.adLongVarWChar, 255)
                    .Columns.Append(cSif.SIF_TotalOptionListPrice, ADOX.DataTypeEnum.adVarWChar, 30)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyTT"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyTT"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("SIF_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the table for horizontal option text, at most one row per record, with long-text
    ''' columns sized by the _H width constants and ITEM_ID linked to the element table.
    ''' </summary>
    Public Function CreateSifLongOptionTable(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_ON, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ON_H)
                    .Columns.Append(cSif.SIF_OD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OD_H)
                    .Columns.Append(cSif.SIF_OG, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OG_H)

                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyLOP"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyLOP"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strElementTable
                        .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("ITEM_ID").RelatedColumn = cSif.SIF_Item
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the table for vertical option text, at most one row per record, sized by the _V
    ''' width constants; its VOP key and relationship names keep it apart from the long-option
    ''' table's LOP names.
    ''' </summary>
    Public Function CreateSifOptionTable_VerticalView(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_ON, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_ON_V)
                    .Columns.Append(cSif.SIF_OD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OD_V)
                    .Columns.Append(cSif.SIF_OG, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_OG_V)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyVOP"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyVOP"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strElementTable
                        .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("ITEM_ID").RelatedColumn = cSif.SIF_Item
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the table for horizontal note text, at most one row per record, sized by the _H
    ''' width constants and linked to the element table through ITEM_ID.
    ''' </summary>
    Public Function CreateSifLongNoteTable(ByVal tblNM As String) As Boolean
        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cSif.SIF_AN, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_AN_H)
                    .Columns.Append(cSif.SIF_AD, ADOX.DataTypeEnum.adLongVarWChar, cSif.FW_AD_H)

                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyLNT"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyLNT"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strElementTable
                        .Columns.Append("ITEM_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("ITEM_ID").RelatedColumn = cSif.SIF_Item
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the wide CIF table that keeps all customer fields in one row, including flattened
    ''' added-charge, salesman and dealer text and two combined address columns, linked to the head
    ''' table through SIF_ID. No table built in this class references it, so it only has to follow
    ''' the head table.
    ''' </summary>
    Public Function CreateCifMasterTable(ByVal tblNM As String) As Boolean
        'Open the ADO connection

        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("CIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cCif.CIF_CO, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_CO)
                    .Columns.Append(cCif.CIF_PT, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PT)
                    .Columns.Append(cCif.CIF_PA, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PA)
                    .Columns.Append(cCif.CIF_PR, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PR)
                    .Columns.Append(cCif.CIF_OT, ADOX.DataTypeEnum.adVarWChar, cCif.FW_OT)
                    .Columns.Append(cCif.CIF_AB, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_AB)
                    .Columns.Append(cCif.CIF_CP, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_CP)
                    .Columns.Append(cCif.CIF_RD, ADOX.DataTypeEnum.adVarWChar, cCif.FW_RD)
                    .Columns.Append(cCif.CIF_RI, ADOX.DataTypeEnum.adVarWChar, cCif.FW_RI)
                    .Columns.Append(cCif.CIF_DB, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DB)
                    .Columns.Append(cCif.CIF_AX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_AX)
                    .Columns.Append(cCif.CIF_AXN, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_AXN)
                    .Columns.Append(cCif.CIF_AXS, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_AXS)
                    .Columns.Append(cCif.CIF_KX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_KX)
                    .Columns.Append(cCif.CIF_LX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_LX)
                    .Columns.Append(cCif.CIF_UX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_UX)
                    .Columns.Append(cCif.CIF_VX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_VX)
                    .Columns.Append(cCif.CIF_DC, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DC)
                    .Columns.Append(cCif.CIF_D1, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_D1)
                    ' This column is named CIF_D234 but sized with FW_DX, and CIF_P234 below uses
                    ' FW_PX; the CIF table instead names these columns CIF_DX and CIF_PX.
                    .Columns.Append(cCif.CIF_D234, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_DX)
                    .Columns.Append(cCif.CIF_D5, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_D5)
                    .Columns.Append(cCif.CIF_D6, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D6)
                    .Columns.Append(cCif.CIF_D7, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D7)
                    ' Sold_City_State_Zip and Ship_City_State_Zip have no cCif name constant;
                    ' InsertValueIntoCifMasterTable composes their values from the D5 to D7 and P5
                    ' to P7 fields.
                    .Columns.Append("Sold_City_State_Zip", ADOX.DataTypeEnum.adLongVarWChar, 255)
                    .Columns.Append(cCif.CIF_D8, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D8)
                    .Columns.Append(cCif.CIF_D9, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D9)
                    .Columns.Append(cCif.CIF_DP, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DP)
                    .Columns.Append(cCif.CIF_DF, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DF)
                    .Columns.Append(cCif.CIF_PC, ADOX.DataTypeEnum.adVarWChar, cCif.FW_PC)
                    .Columns.Append(cCif.CIF_P1, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_P1)
                    .Columns.Append(cCif.CIF_P234, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PX)
                    .Columns.Append(cCif.CIF_P5, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_P5)
                    .Columns.Append(cCif.CIF_P6, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P6)
                    .Columns.Append(cCif.CIF_P7, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P7)
                    .Columns.Append("Ship_City_State_Zip", ADOX.DataTypeEnum.adLongVarWChar, 255)
                    .Columns.Append(cCif.CIF_P8, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P8)
                    .Columns.Append(cCif.CIF_P9, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P9)
                    .Columns.Append(cCif.CIF_PP, ADOX.DataTypeEnum.adVarWChar, cCif.FW_PP)
                    .Columns.Append(cCif.CIF_PF, ADOX.DataTypeEnum.adVarWChar, cCif.FW_PF)
                    .Columns.Append(cCif.CIF_TN, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_TN)
                    .Columns.Append(cCif.CIF_SN, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_SN)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyCIFMaster"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        ' CIF_ID is the primary key; the insert always writes 1, so a second
                        ' insert into the same table fails on a duplicate key.
                        .Columns.Append("CIF_ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyCIFMaster"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("SIF_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the CIF table keyed on ID that the salesman and dealer tables reference, so it must
    ''' exist before them, and it links to the head table through SIF_ID. Its columns are those of
    ''' the CIF master table without the added-charge, salesman and dealer columns or the combined
    ''' address columns.
    ''' </summary>
    Public Function CreateCifTable(ByVal tblNM As String) As Boolean
        'Open the ADO connection

        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append(cCif.CIF_CO, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_CO)
                    .Columns.Append(cCif.CIF_PT, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PT)
                    .Columns.Append(cCif.CIF_PA, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PA)
                    .Columns.Append(cCif.CIF_PR, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PR)
                    .Columns.Append(cCif.CIF_OT, ADOX.DataTypeEnum.adVarWChar, cCif.FW_OT)
                    .Columns.Append(cCif.CIF_AB, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_AB)
                    .Columns.Append(cCif.CIF_CP, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_CP)
                    .Columns.Append(cCif.CIF_RD, ADOX.DataTypeEnum.adVarWChar, cCif.FW_RD)
                    .Columns.Append(cCif.CIF_RI, ADOX.DataTypeEnum.adVarWChar, cCif.FW_RI)
                    .Columns.Append(cCif.CIF_DB, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DB)
                    .Columns.Append(cCif.CIF_DC, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DC)
                    .Columns.Append(cCif.CIF_D1, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_D1)
                    .Columns.Append(cCif.CIF_DX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_DX)
                    .Columns.Append(cCif.CIF_D5, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_D5)
                    .Columns.Append(cCif.CIF_D6, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D6)
                    .Columns.Append(cCif.CIF_D7, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D7)
                    .Columns.Append(cCif.CIF_D8, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D8)
                    .Columns.Append(cCif.CIF_D9, ADOX.DataTypeEnum.adVarWChar, cCif.FW_D9)
                    .Columns.Append(cCif.CIF_DP, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DP)
                    .Columns.Append(cCif.CIF_DF, ADOX.DataTypeEnum.adVarWChar, cCif.FW_DF)
                    .Columns.Append(cCif.CIF_PC, ADOX.DataTypeEnum.adVarWChar, cCif.FW_PC)
                    .Columns.Append(cCif.CIF_P1, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_P1)
                    .Columns.Append(cCif.CIF_PX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_PX)
                    .Columns.Append(cCif.CIF_P5, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_P5)
                    .Columns.Append(cCif.CIF_P6, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P6)
                    .Columns.Append(cCif.CIF_P7, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P7)
                    .Columns.Append(cCif.CIF_P8, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P8)
                    .Columns.Append(cCif.CIF_P9, ADOX.DataTypeEnum.adVarWChar, cCif.FW_P9)
                    .Columns.Append(cCif.CIF_PP, ADOX.DataTypeEnum.adVarWChar, cCif.FW_PP)
                    .Columns.Append(cCif.CIF_PF, ADOX.DataTypeEnum.adVarWChar, cCif.FW_PF)
                    .Columns.Append(cCif.CIF_TN, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_TN)
                    .Columns.Append(cCif.CIF_SN, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_SN)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyCIF"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        ' The salesman and dealer tables relate their CIF_ID to this ID column, so
                        ' renaming it means changing RelatedColumn in both.
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyCIF"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        .Columns.Append("SIF_ID", ADOX.DataTypeEnum.adVarWChar)
                        .Columns("SIF_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the salesman list, one row per salesman, linked through CIF_ID to the ID column of
    ''' the table named by strCifTable, which CreateCifTable must have built first.
    ''' </summary>
    Public Function CreateCifSalesManTable(ByVal tblNM As String) As Boolean

        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("CIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    ' The salesman name columns hold one entry each;
                    ' InsertValueIntoCifsalesmanTable fills them from the CIF_KX and CIF_LX
                    ' arrays.
                    .Columns.Append(cCif.CIF_KX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_KX)
                    .Columns.Append(cCif.CIF_LX, ADOX.DataTypeEnum.adVarWChar, cCif.FW_LX)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyCSales"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyCSales"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strCifTable
                        .Columns.Append("CIF_ID")
                        .Columns("CIF_ID").RelatedColumn = "ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the dealer list, one row per dealer, linked through CIF_ID to the ID column of the
    ''' CIF table, which must already exist.
    ''' </summary>
    Public Function CreateCifDealerTable(ByVal tblNM As String) As Boolean

        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("CIF_ID", ADOX.DataTypeEnum.adInteger, 10)
                    ' The dealer columns receive one entry each from the CIF_UX and CIF_VX arrays.
                    .Columns.Append(cCif.CIF_UX, ADOX.DataTypeEnum.adLongVarWChar, cCif.FW_UX)
                    .Columns.Append(cCif.CIF_VX, ADOX.DataTypeEnum.adVarWChar, cCif.FW_VX)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyCDealer"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyCDealer"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strCifTable
                        .Columns.Append("CIF_ID")
                        .Columns("CIF_ID").RelatedColumn = "ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the added-charge list, one row per charge, linked to the head table through
    ''' SifHead_ID rather than to the CIF table.
    ''' </summary>
    Public Function CreateCifAddChargeTable(ByVal tblNM As String) As Boolean

        If OpenADOConnection() Then
            Try
                If TableExists(tblNM) Then
                    adoCAT.Tables.Delete(tblNM)
                End If

                adoTable = New ADOX.Table
                With adoTable
                    'Append columns
                    .Name = tblNM
                    .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 10)
                    .Columns.Append("SifHead_ID", ADOX.DataTypeEnum.adInteger, 10)
                    ' CIF_AX is a currency column here, while the CIF master table keeps the
                    ' flattened charge text in a long-text column of the same name.
                    .Columns.Append(cCif.CIF_AX, ADOX.DataTypeEnum.adCurrency, cCif.FW_AX)
                    .Columns.Append(cCif.CIF_AXN, ADOX.DataTypeEnum.adVarWChar, cCif.FW_AXN)
                    'Append primary key
                    With adoKey
                        .Name = "PrimaryKeyCADD"
                        .Type = ADOX.KeyTypeEnum.adKeyPrimary
                        .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar)
                    End With
                    adoTable.Keys.Append(adoKey)  ' Add primary key to the table
                    adoKey = Nothing
                    adoKey = New ADOX.Key
                    With adoKey
                        .Name = "ForeignKeyCADD"
                        .Type = ADOX.KeyTypeEnum.adKeyForeign
                        .RelatedTable = strSifHeadTable
                        .Columns.Append("SifHead_ID")
                        .Columns("SifHead_ID").RelatedColumn = "SIF_ID"
                    End With
                    adoTable.Keys.Append(adoKey)
                End With
                'Append table to database
                adoCAT.Tables.Append(adoTable)

                bAns = True
            Catch exError As Exception
                strErr = exError.Message & Chr(13) & exError.ToString
                bAns = False
            Finally
                'Close the ADO connection
                Call CloseADOConnection()
            End Try
            Return bAns
        End If
    End Function
    ''' <summary>
    ''' Writes the single head row whose SIF_ID 1 every child insert refers to, so it must run
    ''' before any of them. The connection object is built before the Try, so an exception from its
    ''' constructor reaches the caller; failures to open or insert return False with the message in
    ''' strErr.
    ''' </summary>
    Public Function InsertValueIntoHeadTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)

        Try
            OleDbConn.Open()
            With cSif
                ' Column and value lists pair by position; each value is placed in quotes, the
                ' cSif header fields pass through SqlText, and the literal 1 goes in quoted so the
                ' database converts it to the integer SIF_ID.
                SQLstr = "INSERT INTO " & tblName & " (SIF_ID, SIF_Name, " & .SIF_ST & ", " & .SIF_DT & ", " & .SIF_TM & ", " & .SIF_CNM & ", " & .SIF_FP & ")" & " VALUES ('" & 1 _
                    & "','" & SqlText(.SifHeader.SIF_SF) & "','" & SqlText(.SifHeader.SIF_ST) _
                    & "','" & SqlText(.SifHeader.SIF_DT) & "','" & SqlText(.SifHeader.SIF_TM) _
                    & "','" & SqlText(.SifHeader.SIF_CNM) & "','" & SqlText(.SifHeader.SIF_FP) _
                      & "')"
                OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                iCount = OleDbComm.ExecuteNonQuery()
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            ' Closing in Finally releases the connection whether the insert succeeded or threw.
            OleDbConn.Close()
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Returns True when every picture was inserted. An exception from opening the connection,
    ''' reading a file or running the insert goes to the caller; the connection and the file are
    ''' closed either way.
    ''' </summary>
    Public Function insertImage(ByVal tblName As String) As Boolean
        ' The connection opens before the Try, so a failed Open leaves no connection to close.
        OleDbConn = New OleDbConnection(strDbSource)
        OleDbConn.Open()
        Try
            With cSif
                ' SifRecords is the highest record index, so indexes 0 through SifRecords are
                ' visited; a record with an empty SIF_IM path, or a path not found on disk, is
                ' skipped without any row.
                For i As Integer = 0 To .SifRecords
                    Dim img As String = .SifValue(i).SIF_IM
                    Dim fs As FileStream
                    If img <> "" Then
                        If File.Exists(img) Then
                            ' FileShare.Read lets other readers open the same file while it is
                            ' being copied into the byte array.
                            fs = New FileStream(img, FileMode.Open, FileAccess.Read, FileShare.Read)
                            Dim r As StreamReader
                            ' The StreamReader is never read from; wrapping fs in it lets the
                            ' Using block close the file, because disposing a StreamReader also
                            ' closes its stream.
                            r = New StreamReader(fs)
                            Using r
                                Dim b As Byte()
                                ' ReDim takes an upper bound, so Length - 1 gives exactly Length
                                ' bytes: a 2048-byte file yields indexes 0 to 2047, and an empty
                                ' file yields a zero-length array.
                                ReDim b(fs.Length - 1)
                                fs.Read(b, 0, fs.Length)
                                ' Each picture becomes a new row that sets only Pictures; no
                                ' existing master row is updated, and every other column takes its
                                ' default.
                                SQLstr = "INSERT INTO " & tblName & " (Pictures) VALUES(?)"
                                OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                                ' OleDb matches ? placeholders by position, so @Pic is only a
                                ' label; the bytes go in as a binary parameter and never pass
                                ' through SqlText.
                                OleDbComm.Parameters.Add("@Pic", OleDbType.Binary, CInt(fs.Length)).Value = b
                                OleDbComm.ExecuteNonQuery()
                            End Using
                        End If
                    End If
                Next
            End With
        Finally
            OleDbConn.Close()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Inserts one master row per record, indexes 0 through SifRecords, over one open connection.
    ''' No transaction wraps the loop, so rows written before a failing one stay in the table while
    ''' the method returns False with strErr set.
    ''' </summary>
    Public Function InsertValueIntoSIFMasterTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)

        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To cSif.SifRecords

                    ' Values pair with columns by position alone, so a column added or moved must
                    ' be added at the same spot in both lists. The option and note columns take
                    ' the vertical fields (SIF_ON_V, SIF_OD_V, SIF_ON_OD_V, SIF_OG_V, SIF_OL_V,
                    ' SIF_AN_V, SIF_AD_V), the two horizontal columns take SIF_ON_H and SIF_OD_H,
                    ' SIF_ID is 1 to match the head row, and Pictures and Complete both get the
                    ' literal 1. SIF_Item, SIF_OL_Sum and SIF_TC go through CStr before SqlText.
                    SQLstr = _
                          "INSERT INTO " & tblName & " (" & .SIF_Item & ", SIF_ID, " & .SIF_Record & ", " _
                        & .SIF_PN & ", " _
                        & .SIF_PD & ", " & .SIF_PC & ", " & .SIF_QT & ", " & .SIF_ON & ", " & .SIF_OD _
                        & ", " & .SIF_ON_OD & ", Option_Code_Horizontal, Option_Description_Horizontal, " _
                        & .SIF_OG & ", " & .SIF_OL _
                        & ", " & .SIF_OL_Sum & ", " & .SIF_AN & ", " & .SIF_AD _
                        & ", " & .SIF_WT & ", " & .SIF_WTE & ", " & .SIF_VO & ", " & .SIF_VOE _
                        & ", " & .SIF_T1 & ", " & .SIF_T2 & ", " & .SIF_T3 & ", " & .SIF_T4 _
                        & ", " & .SIF_T5 & ", " & .SIF_PE & ", " & .SIF_MD & ", " & .SIF_ED _
                        & ", " & .SIF_MC & ", " & .SIF_QC _
                        & ", " & .SIF_PL & ", " & .SIF_PLE & ", " & .SIF_DISC & ", " & .SIF_DISCE _
                        & ", " & .SIF_PZ & ", " & .SIF_SM & ", " & .SIF_SP & ", " & .SIF_SPE _
                        & ", " & .SIF_PP & ", " & .SIF_BP & ", " & .SIF_BPE & ", " & .SIF_TA _
                        & ", Pictures, " & .SIF_IM & ", " & .SIF_CM & ", Complete," & .SIF_MP & ", " & .SIF_MG _
                        & ", " & .SIF_MGE & ", " & .SIF_CG & ", " & .SIF_LL & ", " & .SIF_TK & ", " & .SIF_KW _
                        & ", " & .SIF_SN & ", " & .SIF_NL & ", " & .SIF_NE & ", " & .SIF_TC _
                        & ", " & .SIF_EC & ", " & .SIF_DE & ")" _
                        & " VALUES ('" & SqlText(CStr(.SifValue(i).SIF_Item)) & "','" & 1 & "','" & SqlText(.SifValue(i).SIF_Record) _
                        & "','" & SqlText(.SifValue(i).SIF_PN) & "','" _
                        & SqlText(.SifValue(i).SIF_PD) & "','" & SqlText(.SifValue(i).SIF_PC) & "','" & SqlText(.SifValue(i).SIF_QT) _
                        & "','" & SqlText(.SifValue(i).SIF_ON_V) & "','" & SqlText(.SifValue(i).SIF_OD_V) & "','" & SqlText(.SifValue(i).SIF_ON_OD_V) _
                        & "','" & SqlText(.SifValue(i).SIF_ON_H) & "','" & SqlText(.SifValue(i).SIF_OD_H) & "','" _
                        & SqlText(.SifValue(i).SIF_OG_V) & "','" & SqlText(.SifValue(i).SIF_OL_V) & "','" & SqlText(CStr(.SifValue(i).SIF_OL_Sum)) _
                        & "','" & SqlText(.SifValue(i).SIF_AN_V) & "','" & SqlText(.SifValue(i).SIF_AD_V) _
                        & "','" & SqlText(.SifValue(i).SIF_WT) & "','" & SqlText(.SifValue(i).SIF_WTE) & "','" & SqlText(.SifValue(i).SIF_VO) _
                        & "','" & SqlText(.SifValue(i).SIF_VOE) & "','" & SqlText(.SifValue(i).SIF_T1) & "','" & SqlText(.SifValue(i).SIF_T2) _
                        & "','" & SqlText(.SifValue(i).SIF_T3) & "','" & SqlText(.SifValue(i).SIF_T4) & "','" & SqlText(.SifValue(i).SIF_T5) _
                        & "','" & SqlText(.SifValue(i).SIF_PE) & "','" & SqlText(.SifValue(i).SIF_MD) & "','" & SqlText(.SifValue(i).SIF_ED) _
                        & "','" & SqlText(.SifValue(i).SIF_MC) & "','" & SqlText(.SifValue(i).SIF_QC) _
                        & "','" & SqlText(.SifValue(i).SIF_PL) & "','" & SqlText(.SifValue(i).SIF_PLE) & "','" & SqlText(.SifValue(i).SIF_DISC) _
                        & "','" & SqlText(.SifValue(i).SIF_DISCE) & "','" & SqlText(.SifValue(i).SIF_PZ) & "','" & SqlText(.SifValue(i).SIF_SM) _
                        & "','" & SqlText(.SifValue(i).SIF_SP) & "','" & SqlText(.SifValue(i).SIF_SPE) & "','" & SqlText(.SifValue(i).SIF_PP) _
                        & "','" & SqlText(.SifValue(i).SIF_BP) & "','" & SqlText(.SifValue(i).SIF_BPE) & "','" & SqlText(.SifValue(i).SIF_TA) _
                        & "','" & 1 & "','" & SqlText(.SifValue(i).SIF_IM) _
                        & "','" & SqlText(.SifValue(i).SIF_CM) & "','" & 1 & "','" & SqlText(.SifValue(i).SIF_MP) & "','" & SqlText(.SifValue(i).SIF_MG) _
                        & "','" & SqlText(.SifValue(i).SIF_MGE) & "','" & SqlText(.SifValue(i).SIF_CG) & "','" & SqlText(.SifValue(i).SIF_LL) _
                        & "','" & SqlText(.SifValue(i).SIF_TK) & "','" & SqlText(.SifValue(i).SIF_KW) & "','" & SqlText(.SifValue(i).SIF_SN) _
                         & "','" & SqlText(.SifValue(i).SIF_NL) & "','" & SqlText(.SifValue(i).SIF_NE) & "','" & SqlText(CStr(.SifValue(i).SIF_TC)) _
                          & "','" & SqlText(.SifValue(i).SIF_EC) & "','" & SqlText(.SifValue(i).SIF_DE) _
                        & "')"

                    ' A new command is built per record because SQLstr holds a different literal
                    ' statement each time.
                    OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                    iCount = OleDbComm.ExecuteNonQuery()
                Next
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Inserts one element row per record with SIFHEAD_ID 1, using the master insert's positional
    ''' pairing without the option, note, picture and Complete columns. Each record's SIF_Item
    ''' becomes the key the option and note inserts later point to, so this must run before them.
    ''' </summary>
    Public Function InsertValueIntoSIFElementTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To .SifRecords
                    ' The column list here must name only columns that CreateSifElementTable
                    ' defines; its order must match the VALUES list entry for entry.
                    SQLstr = "INSERT INTO " & tblName & " (" & .SIF_Item & ", SIFHEAD_ID, " & .SIF_Record & ", " _
                        & .SIF_PN & ", " _
                        & .SIF_PD & ", " & .SIF_PC & ", " & .SIF_QT & ", " & .SIF_WT _
                        & ", " & .SIF_WTE & ", " & .SIF_VO & ", " & .SIF_VOE _
                        & ", " & .SIF_T1 & ", " & .SIF_T2 & ", " & .SIF_T3 & ", " & .SIF_T4 _
                        & ", " & .SIF_T5 & ", " & .SIF_PE & ", " & .SIF_MD & ", " & .SIF_ED _
                        & ", " & .SIF_MC & ", " & .SIF_QC _
                        & ", " & .SIF_PL & ", " & .SIF_PLE & ", " & .SIF_DISC & ", " & .SIF_DISCE _
                        & ", " & .SIF_PZ & ", " & .SIF_SM & ", " & .SIF_SP & ", " & .SIF_SPE _
                        & ", " & .SIF_PP & ", " & .SIF_BP & ", " & .SIF_BPE & ", " & .SIF_TA _
                        & ", " & .SIF_IM & ", " & .SIF_CM & ", " & .SIF_MP & ", " & .SIF_MG _
                        & ", " & .SIF_MGE & ", " & .SIF_CG & ", " & .SIF_LL & ", " & .SIF_TK & ", " & .SIF_KW _
                        & ", " & .SIF_SN & ", " & .SIF_NL & ", " & .SIF_NE & ", " & .SIF_TC _
                        & ", " & .SIF_EC & ", " & .SIF_DE & ")" _
                        & " VALUES ('" & SqlText(CStr(.SifValue(i).SIF_Item)) & "','" & 1 & "','" & SqlText(.SifValue(i).SIF_Record) _
                        & "','" & SqlText(.SifValue(i).SIF_PN) & "','" _
                        & SqlText(.SifValue(i).SIF_PD) & "','" & SqlText(.SifValue(i).SIF_PC) & "','" & SqlText(.SifValue(i).SIF_QT) _
                        & "','" & SqlText(.SifValue(i).SIF_WT) & "','" & SqlText(.SifValue(i).SIF_WTE) & "','" & SqlText(.SifValue(i).SIF_VO) _
                        & "','" & SqlText(.SifValue(i).SIF_VOE) & "','" & SqlText(.SifValue(i).SIF_T1) & "','" & SqlText(.SifValue(i).SIF_T2) _
                        & "','" & SqlText(.SifValue(i).SIF_T3) & "','" & SqlText(.SifValue(i).SIF_T4) & "','" & SqlText(.SifValue(i).SIF_T5) _
                        & "','" & SqlText(.SifValue(i).SIF_PE) & "','" & SqlText(.SifValue(i).SIF_MD) & "','" & SqlText(.SifValue(i).SIF_ED) _
                        & "','" & SqlText(.SifValue(i).SIF_MC) & "','" & SqlText(.SifValue(i).SIF_QC) _
                        & "','" & SqlText(.SifValue(i).SIF_PL) & "','" & SqlText(.SifValue(i).SIF_PLE) & "','" & SqlText(.SifValue(i).SIF_DISC) _
                        & "','" & SqlText(.SifValue(i).SIF_DISCE) & "','" & SqlText(.SifValue(i).SIF_PZ) & "','" & SqlText(.SifValue(i).SIF_SM) _
                        & "','" & SqlText(.SifValue(i).SIF_SP) & "','" & SqlText(.SifValue(i).SIF_SPE) & "','" & SqlText(.SifValue(i).SIF_PP) _
                        & "','" & SqlText(.SifValue(i).SIF_BP) & "','" & SqlText(.SifValue(i).SIF_BPE) & "','" & SqlText(.SifValue(i).SIF_TA) _
                        & "','" & SqlText(.SifValue(i).SIF_IM) & "','" & SqlText(.SifValue(i).SIF_CM) & "','" & SqlText(.SifValue(i).SIF_MP) _
                        & "','" & SqlText(.SifValue(i).SIF_MG) & "','" & SqlText(.SifValue(i).SIF_MGE) & "','" & SqlText(.SifValue(i).SIF_CG) _
                        & "','" & SqlText(.SifValue(i).SIF_LL) & "','" & SqlText(.SifValue(i).SIF_TK) & "','" & SqlText(.SifValue(i).SIF_KW) _
                        & "','" & SqlText(.SifValue(i).SIF_SN) & "','" & SqlText(.SifValue(i).SIF_NL) & "','" & SqlText(.SifValue(i).SIF_NE) _
                        & "','" & SqlText(CStr(.SifValue(i).SIF_TC)) & "','" & SqlText(.SifValue(i).SIF_EC) & "','" & SqlText(.SifValue(i).SIF_DE) _
                        & "')"
                    OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                    iCount = OleDbComm.ExecuteNonQuery()

                Next
                ' bAns becomes True only after the last record is written; a failing row jumps to
                ' the Catch, and earlier rows remain in the table.
                bAns = True
            End With
        Catch exError As Exception
            ' This message starts with its own fixed text before the exception message, unlike the
            ' other Insert methods.
            strErr = "Hello - sif" & exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns

    End Function
    ''' <summary>
    ''' Writes the single totals row with ID 1 and SIF_ID 1 from cSif.SifTotal, so the head row must
    ''' already exist.
    ''' </summary>
    Public Function InsertValueIntoSifTotalTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                ' The order totals are numeric sums: TotalTS "1200.5" plus TotalAdd "35" gives
                ' 1235.5, stored as "1235.5". CDbl reads text under the current culture and throws
                ' on text it cannot parse, such as an empty string, which sends the method to the
                ' Catch before anything is inserted.
                Dim strSif_Total_TS_Order As String = CStr(CDbl(.SifTotal.SIF_TotalTS) + CDbl(.SifTotal.Sif_TotalAdd))
                Dim strSif_Total_TP_Order As String = CStr(CDbl(.SifTotal.SIF_TotalTP) + CDbl(.SifTotal.Sif_TotalAdd))
                ' The three option columns are filled from SIF_TotalONs, SIF_TotalODs and
                ' SIF_TotalOLs. The two computed order totals skip SqlText because CStr of a
                ' Double produces no quote characters.
                SQLstr = "INSERT INTO " & tblName & " (ID, SIF_ID, " & .SIF_TotalVO & ", " & .SIF_TotalWT _
                    & ", " & .SIF_TotalTL & ", " & .SIF_TotalDisc & ", " & .SIF_TotalTS & ", " & .SIF_TotalSM _
                    & ", " & .SIF_TotalTP & ", " & .SIF_TotalPP & ", " & .SIF_TotalMG & ", " & .SIF_TotalMP _
                    & ", " & .SIF_TotalAdd & ", " & .SIF_TotalTS_Order & ", " & .Sif_TotalTP_Order & ", " & .SIF_TotalOptions _
                     & ", " & .SIF_TotalOptionDescr & ", " & .SIF_TotalOptionListPrice & ")" _
                    & " VALUES ('" & 1 & "','" & 1 & "','" & SqlText(.SifTotal.SIF_TotalVO) _
                    & "','" & SqlText(.SifTotal.SIF_TotalWT) & "','" & SqlText(.SifTotal.SIF_TotalTL) _
                    & "','" & SqlText(.SifTotal.SIF_TotalDisc) & "','" & SqlText(.SifTotal.SIF_TotalTS) _
                    & "','" & SqlText(.SifTotal.SIF_TotalSM) & "','" & SqlText(.SifTotal.SIF_TotalTP) _
                    & "','" & SqlText(.SifTotal.SIF_TotalPP) & "','" & SqlText(.SifTotal.SIF_TotalMG) _
                    & "','" & SqlText(.SifTotal.SIF_TotalMP) & "','" & SqlText(.SifTotal.Sif_TotalAdd) _
                    & "','" & strSif_Total_TS_Order & "','" & strSif_Total_TP_Order _
                    & "','" & SqlText(.SifTotal.SIF_TotalONs) & "','" & SqlText(.SifTotal.SIF_TotalODs) _
                    & "','" & SqlText(.SifTotal.SIF_TotalOLs) & "')"
                OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                iCount = OleDbComm.ExecuteNonQuery()
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString

            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Writes one row per option of every record, numbering rows with a local ID that starts at 0
    ''' and is incremented before each insert, so IDs run 1, 2, 3 across all records instead of
    ''' restarting per record.
    ''' </summary>
    Public Function InsertValueIntoOptionTable(ByVal tblName As String) As Boolean
        Dim ID As Integer
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To .SifRecords
                    ' SifOptionCnt is the highest option index, with -1 meaning none. Example:
                    ' record 0 with SifOptionCnt 1 and record 1 with SifOptionCnt 0 produce IDs 1
                    ' and 2 for record 0 and ID 3 for record 1.
                    If .SifValue(i).SifOptionCnt >= 0 Then
                        For x As Integer = 0 To .SifValue(i).SifOptionCnt
                            ID = ID + 1
                            ' ITEM_ID is the record's SIF_Item, which must already be in the
                            ' element table; the record-level SIF_OL_Sum is repeated on each of
                            ' its option rows.
                            SQLstr = "INSERT INTO " & tblName & " (ID, ITEM_ID, " & .SIF_ON & ", " & .SIF_OD & ", " & .SIF_OG & ", " & .SIF_OL & ", " & .SIF_OL_Sum & ")" _
                                & " VALUES ('" & ID & "','" & SqlText(CStr(.SifValue(i).SIF_Item)) _
                                & "','" & SqlText(.SifValue(i).SIF_ON(x)) & "','" & SqlText(.SifValue(i).SIF_OD(x)) _
                                & "','" & SqlText(.SifValue(i).SIF_OG(x)) & "','" & SqlText(CStr(.SifValue(i).SIF_OL(x))) _
                                & "','" & SqlText(CStr(.SifValue(i).SIF_OL_Sum)) _
                                & "')"

                            OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                            iCount = OleDbComm.ExecuteNonQuery()
                        Next
                    End If
                Next
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Writes at most one row per record, only where SIF_ON_H is non-empty, and numbers only the
    ''' rows actually written: if records 0 and 2 have text and record 1 does not, they get IDs 1
    ''' and 2.
    ''' </summary>
    Public Function InsertValueIntoLongOptionTable(ByVal tblName As String) As Boolean
        Dim ID As Integer
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To .SifRecords
                    If .SifValue(i).SIF_ON_H <> "" Then
                        ID = ID + 1
                        ' The columns reuse the SIF_ON, SIF_OD and SIF_OG names, but the values
                        ' come from the horizontal fields SIF_ON_H, SIF_OD_H and SIF_OG_H.
                        SQLstr = "INSERT INTO " & tblName & " (ID, ITEM_ID, " & .SIF_ON & ", " & .SIF_OD & ", " & .SIF_OG & ")" _
                            & " VALUES ('" & ID & "','" & SqlText(CStr(.SifValue(i).SIF_Item)) _
                            & "','" & SqlText(.SifValue(i).SIF_ON_H) & "','" & SqlText(.SifValue(i).SIF_OD_H) _
                            & "','" & SqlText(.SifValue(i).SIF_OG_H) _
                            & "')"

                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    End If
                Next
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Works like the long-option insert but tests and writes the vertical fields, so one record
    ''' can appear in both tables with separate ID sequences.
    ''' </summary>
    Public Function InsertValueIntoOptionTable_VerticalView(ByVal tblName As String) As Boolean
        Dim ID As Integer
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To .SifRecords
                    ' Only SIF_ON_V decides whether a row is written; a record with an empty
                    ' SIF_ON_V but non-empty SIF_OD_V produces no row.
                    If .SifValue(i).SIF_ON_V <> "" Then
                        ID = ID + 1
                        SQLstr = "INSERT INTO " & tblName & " (ID, ITEM_ID, " & .SIF_ON & ", " & .SIF_OD & ", " & .SIF_OG & ")" _
                            & " VALUES ('" & ID & "','" & SqlText(CStr(.SifValue(i).SIF_Item)) _
                            & "','" & SqlText(.SifValue(i).SIF_ON_V) & "','" & SqlText(.SifValue(i).SIF_OD_V) _
                            & "','" & SqlText(.SifValue(i).SIF_OG_V) _
                            & "')"

                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    End If
                Next
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Writes one note row per option index of each record: the inner bound is SifOptionCnt, so
    ''' SIF_AN and SIF_AD must hold at least SifOptionCnt + 1 entries. A record with SifOptionCnt -1
    ''' writes nothing because the For loop runs zero times, and empty note strings still produce
    ''' rows.
    ''' </summary>
    Public Function InsertValueIntoNoteTable(ByVal tblName As String) As Boolean
        Dim ID As Integer
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To .SifRecords
                    For x As Integer = 0 To .SifValue(i).SifOptionCnt
                        ' The ID counter runs across all records, so the first note of record 1
                        ' continues from the last ID used by record 0.
                        ID = ID + 1
                        SQLstr = "INSERT INTO " & tblName & " (ID, ITEM_ID, " & .SIF_AN & ", " & .SIF_AD & ")" _
                            & " VALUES ('" & ID & "','" & SqlText(CStr(.SifValue(i).SIF_Item)) & "','" & SqlText(.SifValue(i).SIF_AN(x)) & "','" & SqlText(.SifValue(i).SIF_AD(x)) & "')"

                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    Next
                Next
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Writes at most one row per record, only where the horizontal note code SIF_AN_H is
    ''' non-empty, with IDs counted over the rows actually written.
    ''' </summary>
    Public Function InsertValueIntoLongNoteTable(ByVal tblName As String) As Boolean
        Dim ID As Integer
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cSif
                For i As Integer = 0 To .SifRecords
                    If .SifValue(i).SIF_AN_H <> "" Then
                        ID = ID + 1
                        SQLstr = "INSERT INTO " & tblName & " (ID, ITEM_ID, " & .SIF_AN & ", " & .SIF_AD & ")" _
                            & " VALUES ('" & ID & "','" & SqlText(CStr(.SifValue(i).SIF_Item)) & "','" & SqlText(.SifValue(i).SIF_AN_H) & "','" & SqlText(.SifValue(i).SIF_AD_H) & "')"

                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    End If
                Next
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Writes the single CIF master row with CIF_ID 1 and SIF_ID 1 from cCif.cifValue; the
    ''' added-charge, salesman and dealer columns take the flattened _X fields rather than the
    ''' arrays the separate tables use.
    ''' </summary>
    Public Function InsertValueIntoCifMasterTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cCif
                ' Sold_City_State_Zip is joined as D5, a comma and space, D6, a space and D7
                ' inside one literal, so D5 "A", D6 "B", D7 "C" store "A, B C";
                ' Ship_City_State_Zip is joined the same way from P5 to P7. Escaping each part
                ' separately is enough because all parts end up inside the same quotes.
                SQLstr = "INSERT INTO " & tblName & " (CIF_ID, SIF_ID, " & .CIF_CO & ", " & .CIF_PT & ", " & .CIF_PA _
                    & ", " & .CIF_PR & ", " & .CIF_OT & ", " & .CIF_AB & ", " & .CIF_CP & ", " & .CIF_RD & ", " & .CIF_RI _
                    & ", " & .CIF_DB & ", " & .CIF_AX & ", " & .CIF_AXN & ", " & .CIF_AXS _
                    & ", " & .CIF_KX & ", " & .CIF_LX & ", " & .CIF_UX & ", " & .CIF_VX & ", " & .CIF_DC & ", " & .CIF_D1 & ", " & .CIF_D234 _
                    & ", " & .CIF_D5 & ", " & .CIF_D6 & ", " & .CIF_D7 & ", Sold_City_State_Zip, " & .CIF_D8 & ", " & .CIF_D9 _
                    & ", " & .CIF_DP & ", " & .CIF_DF & ", " & .CIF_PC & ", " & .CIF_P1 & ", " & .CIF_P234 _
                    & ", " & .CIF_P5 & ", " & .CIF_P6 & ", " & .CIF_P7 & ", Ship_City_State_Zip, " & .CIF_P8 & ", " & .CIF_P9 _
                    & ", " & .CIF_PP & ", " & .CIF_PF & ", " & .CIF_TN & ", " & .CIF_SN & ")" _
                    & " VALUES ('" & 1 & "','" & 1 & "','" & SqlText(.cifValue.CIF_CO) & "','" & SqlText(.cifValue.CIF_PT) & "','" & SqlText(.cifValue.CIF_PA) _
                    & "','" & SqlText(.cifValue.CIF_PR) & "','" & SqlText(.cifValue.CIF_OT) & "','" & SqlText(.cifValue.CIF_AB) & "','" & SqlText(.cifValue.CIF_CP) _
                    & "','" & SqlText(.cifValue.CIF_RD) & "','" & SqlText(.cifValue.CIF_RI) & "','" & SqlText(.cifValue.CIF_DB) & "','" & SqlText(.cifValue.CIF_AX_X) _
                    & "','" & SqlText(.cifValue.CIF_AXN_X) & "','" & SqlText(.cifValue.CIF_AXS_X) & "','" & SqlText(.cifValue.CIF_KX_X) & "','" & SqlText(.cifValue.CIF_LX_X) _
                    & "','" & SqlText(.cifValue.CIF_UX_X) & "','" & SqlText(.cifValue.CIF_VX_X) & "','" & SqlText(.cifValue.CIF_DC) _
                    & "','" & SqlText(.cifValue.CIF_D1) & "','" & SqlText(.cifValue.CIF_D234) & "','" & SqlText(.cifValue.CIF_D5) _
                    & "','" & SqlText(.cifValue.CIF_D6) & "','" & SqlText(.cifValue.CIF_D7) & "','" & SqlText(.cifValue.CIF_D5) & ", " & SqlText(.cifValue.CIF_D6) & " " & SqlText(.cifValue.CIF_D7) & "','" & SqlText(.cifValue.CIF_D8) & "','" & SqlText(.cifValue.CIF_D9) _
                    & "','" & SqlText(.cifValue.CIF_DP) & "','" & SqlText(.cifValue.CIF_DF) & "','" & SqlText(.cifValue.CIF_PC) _
                    & "','" & SqlText(.cifValue.CIF_P1) & "','" & SqlText(.cifValue.CIF_P234) & "','" & SqlText(.cifValue.CIF_P5) _
                    & "','" & SqlText(.cifValue.CIF_P6) & "','" & SqlText(.cifValue.CIF_P7) & "','" & SqlText(.cifValue.CIF_P5) & ", " & SqlText(.cifValue.CIF_P6) & " " & SqlText(.cifValue.CIF_P7) & "','" & SqlText(.cifValue.CIF_P8) & "','" & SqlText(.cifValue.CIF_P9) _
                    & "','" & SqlText(.cifValue.CIF_PP) & "','" & SqlText(.cifValue.CIF_PF) & "','" & SqlText(.cifValue.CIF_TN) & "','" & SqlText(.cifValue.CIF_SN) _
                    & "')"
                OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                iCount = OleDbComm.ExecuteNonQuery()
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Writes the single CIF row with ID 1 that the salesman and dealer rows point to, so it must
    ''' run after the head row and before those two inserts. The CIF_DX and CIF_PX columns receive
    ''' CIF_D234 and CIF_P234.
    ''' </summary>
    Public Function InsertValueIntoCifTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cCif
                SQLstr = "INSERT INTO " & tblName & " (ID, SIF_ID, " & .CIF_CO & ", " & .CIF_PT & ", " & .CIF_PA _
                    & ", " & .CIF_PR & ", " & .CIF_OT & ", " & .CIF_AB & ", " & .CIF_CP & ", " & .CIF_RD & ", " & .CIF_RI _
                    & ", " & .CIF_DB & ", " & .CIF_DC & ", " & .CIF_D1 & ", " & .CIF_DX _
                      & ", " & .CIF_D5 & ", " & .CIF_D6 & ", " & .CIF_D7 & ", " & .CIF_D8 & ", " & .CIF_D9 _
                    & ", " & .CIF_DP & ", " & .CIF_DF & ", " & .CIF_PC & ", " & .CIF_P1 & ", " & .CIF_PX _
                    & ", " & .CIF_P5 & ", " & .CIF_P6 & ", " & .CIF_P7 & ", " & .CIF_P8 & ", " & .CIF_P9 _
                    & ", " & .CIF_PP & ", " & .CIF_PF & ", " & .CIF_TN & ", " & .CIF_SN & ")" _
                    & " VALUES ('" & 1 & "','" & 1 & "','" & SqlText(.cifValue.CIF_CO) & "','" & SqlText(.cifValue.CIF_PT) & "','" & SqlText(.cifValue.CIF_PA) _
                    & "','" & SqlText(.cifValue.CIF_PR) & "','" & SqlText(.cifValue.CIF_OT) & "','" & SqlText(.cifValue.CIF_AB) & "','" & SqlText(.cifValue.CIF_CP) _
                    & "','" & SqlText(.cifValue.CIF_RD) & "','" & SqlText(.cifValue.CIF_RI) & "','" & SqlText(.cifValue.CIF_DB) & "','" & SqlText(.cifValue.CIF_DC) _
                    & "','" & SqlText(.cifValue.CIF_D1) & "','" & SqlText(.cifValue.CIF_D234) _
                    & "','" & SqlText(.cifValue.CIF_D5) & "','" & SqlText(.cifValue.CIF_D6) & "','" & SqlText(.cifValue.CIF_D7) & "','" & SqlText(.cifValue.CIF_D8) _
                    & "','" & SqlText(.cifValue.CIF_D9) _
                    & "','" & SqlText(.cifValue.CIF_DP) & "','" & SqlText(.cifValue.CIF_DF) & "','" & SqlText(.cifValue.CIF_PC) _
                    & "','" & SqlText(.cifValue.CIF_P1) & "','" & SqlText(.cifValue.CIF_P234) & "','" & SqlText(.cifValue.CIF_P5) _
                    & "','" & SqlText(.cifValue.CIF_P6) & "','" & SqlText(.cifValue.CIF_P7) & "','" & SqlText(.cifValue.CIF_P8) & "','" & SqlText(.cifValue.CIF_P9) _
                    & "','" & SqlText(.cifValue.CIF_PP) & "','" & SqlText(.cifValue.CIF_PF) & "','" & SqlText(.cifValue.CIF_TN) & "','" & SqlText(.cifValue.CIF_SN) _
                    & "')"
                OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                iCount = OleDbComm.ExecuteNonQuery()
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Inserts the salesman list from the parallel arrays CIF_KX and CIF_LX, which must both hold
    ''' at least SalesManCnt + 1 entries.
    ''' </summary>
    Public Function InsertValueIntoCifsalesmanTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cCif
                ' SalesManCnt is the highest index, -1 when there is none. Indexes 0 through
                ' SalesManCnt are inserted with ID set to the index plus 1, so a SalesManCnt
                ' of 2 writes IDs 1, 2 and 3. CIF_ID is 1 to match the single row of the CIF
                ' table, which the foreign key requires.
                If .SalesManCnt >= 0 Then
                    For i As Integer = 0 To .SalesManCnt
                        SQLstr = "INSERT INTO " & tblName & " (ID, CIF_ID, " & .CIF_KX & ", " & .CIF_LX & ")" _
                            & " VALUES ('" & i + 1 & "','" & 1 & "','" & SqlText(.cifValue.CIF_KX(i)) _
                            & "','" & SqlText(.cifValue.CIF_LX(i)) _
                            & "')"
                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    Next
                End If
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Inserts the dealer list from the parallel arrays CIF_UX and CIF_VX, which must both hold at
    ''' least DealerCnt + 1 entries.
    ''' </summary>
    Public Function InsertValueIntoCifDealerTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cCif
                ' Dealers follow the same rule as salesmen: indexes 0 through DealerCnt get IDs 1
                ' upward. CIF_ID 1 must already exist in the CIF table.
                If .DealerCnt >= 0 Then
                    For i As Integer = 0 To .DealerCnt
                        SQLstr = "INSERT INTO " & tblName & " (ID, CIF_ID, " & .CIF_UX & ", " & .CIF_VX & ")" _
                            & " VALUES ('" & i + 1 & "','" & 1 & "','" & SqlText(.cifValue.CIF_UX(i)) _
                            & "','" & SqlText(.cifValue.CIF_VX(i)) _
                            & "')"

                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    Next
                End If
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function
    ''' <summary>
    ''' Inserts added charges from CIF_AX and CIF_AXN starting at index 1: AddChargeCnt is a count,
    ''' so 3 writes IDs 1, 2 and 3 from entries 1 to 3, index 0 is never read, and 0 writes nothing.
    ''' Each row points to head row 1 through SifHead_ID.
    ''' </summary>
    Public Function InsertValueIntoCifAddChargeTable(ByVal tblName As String) As Boolean
        OleDbConn = New OleDbConnection(strDbSource)
        Try
            OleDbConn.Open()
            With cCif
                If .AddChargeCnt > 0 Then
                    For i As Integer = 1 To .AddChargeCnt
                        ' CIF_AX goes into a currency column, so each entry must be text the
                        ' database can read as a number, while CIF_AXN is stored as text.
                        SQLstr = "INSERT INTO " & tblName & " (ID, SifHead_ID, " & .CIF_AX & ", " & .CIF_AXN & ")" _
                            & " VALUES ('" & i & "','" & 1 & "','" & SqlText(.cifValue.CIF_AX(i)) & "','" & SqlText(.cifValue.CIF_AXN(i)) & "')"

                        OleDbComm = New OleDbCommand(SQLstr, OleDbConn)
                        iCount = OleDbComm.ExecuteNonQuery()
                    Next
                End If
            End With
            bAns = True
        Catch exError As Exception
            strErr = exError.Message & Chr(13) & Chr(13) & exError.ToString
            bAns = False
        Finally
            OleDbConn.Close()
        End Try

        Return bAns
    End Function


End Class
