' Builds a temporary Access database holding the contents of a SIF file and its companion CIF
' file. CreateSifDatabase checks the input file, derives the CIF path from the INI's active
' document, clears any old database in TEMP, loads the SIF data and creates the database through
' ADOX. It then creates and fills each table in a fixed order, stopping at the first failure.
' Paths, table names, connection objects, the loaded SIF and CIF objects and the last error text
' all live in shared variables outside this class, and CloseAccessDatabase ends every run that
' reaches the end.
Imports System.Data.OleDb
Imports System.IO

Public Class clsMain
    Private cSpecialFolder As New clsSpecialFolders

    ''' <summary>
    ''' Creates an empty Jet database file from the connection string and closes the connection the
    ''' catalog opened on it. Only a COM failure is caught, and its message goes to strErr for the
    ''' caller's message box. The catalog reference is dropped either way.
    ''' </summary>
    Private Function CreateAccessDatabase(ByVal dbSource As String) As Boolean

        adoCAT = New ADOX.Catalog
        Try
            adoCAT.Create(dbSource)
            adoCAT.ActiveConnection.Close()
            CreateAccessDatabase = True
        Catch Excep As System.Runtime.InteropServices.COMException
            CreateAccessDatabase = False
            strErr = Excep.Message
        Finally
            adoCAT = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Closes the shared connection, drops the command and forces a garbage collection before any
    ''' delete. The database file is removed only when failed is True; an error from File.Delete is
    ''' swallowed, so the file can remain without the caller being told.
    ''' </summary>
    Sub CloseAccessDatabase(ByVal failed As Boolean)
        OleDbConn.Close()
        OleDbComm = Nothing
        GC.Collect()
        Try
            ' And does not short-circuit, so File.Exists is evaluated even when failed is False;
            ' the outcome is the same.
            If failed And File.Exists(strMdbPath) Then
                File.Delete(strMdbPath)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Creates and fills the same core tables as CreateSifDatabase, pair by pair, but returns False
    ''' at the first failed step after showing strErr, without closing the connection or removing
    ''' the database. Nothing here creates the database file or loads the SIF data.
    ''' </summary>
    Private Function CreateAllTables() As Boolean
        Dim cSql As New clsCreateSifDataSet
        If Not cSql.CreateSifHeadTable(strSifHeadTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Sif Head Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoHeadTable(strSifHeadTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Insert Sif Head Info error")
            CreateAllTables = False
            Exit Function
        End If

        If Not cSql.CreateSifElementTable(strElementTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create SIF Element Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoSIFElementTable(strElementTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Insert Sif Elements error")
            CreateAllTables = False
            Exit Function
        End If


        If Not cSql.CreateSifMasterTable(strSIFMasterTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create SIF Element Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoSIFMasterTable(strSIFMasterTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Insert Sif Elements error")
            CreateAllTables = False
            Exit Function
        End If

        If Not cSql.CreateSifOptionTable(strSifOptionTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Option Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoOptionTable(strSifOptionTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Insert options error")
            CreateAllTables = False
            Exit Function
        End If

        If Not cSql.CreateSifNoteTable(strSifNoteTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Option Notes Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoNoteTable(strSifNoteTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Insert option notes error")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.CreateSifLongOptionTable(strSifLongOptionTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Long Option Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoLongOptionTable(strSifLongOptionTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert Long Options Value")
            CreateAllTables = False
            Exit Function
        End If

        If Not cSql.CreateSifLongNoteTable(strSifLongNoteTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Long Option Notes Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoLongNoteTable(strSifLongNoteTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert Long Notes Value")
            CreateAllTables = False
            Exit Function
        End If


        ' cCif is rebuilt from the shared strCifPath just before the CIF tables, as in
        ' CreateSifDatabase.
        cCif = New clsCifFile(strCifPath)
        If Not cSql.CreateCifTable(strCifTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create CIF Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoCifTable(strCifTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert Order Value")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.CreateCifMasterTable(strCIFMasterTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create CIF Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoCifMasterTable(strCIFMasterTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert Order Value")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.CreateCifSalesManTable(strCifSalesManTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Salesman Table Failed")
            CreateAllTables = False
            Exit Function
        End If

        If Not cSql.InsertValueIntoCifsalesmanTable(strCifSalesManTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert  Salesman Info Value")
            CreateAllTables = False
            Exit Function
        End If

        If Not cSql.CreateCifDealerTable(strCifDealerTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Dealer Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoCifDealerTable(strCifDealerTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert  Dealer Info Value")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.CreateSifTotalTable(strSifTotalTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, "Create Sif Total Table Failed")
            CreateAllTables = False
            Exit Function
        End If
        If Not cSql.InsertValueIntoSifTotalTable(strSifTotalTable) Then
            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert Total Value")
            CreateAllTables = False
            Exit Function
        End If
        CreateAllTables = True

    End Function

    ''' <summary>
    ''' Returns True only when every table was created and filled. A missing or empty SIF file, or
    ''' any failed table step, is reported in a message box and leads to CloseAccessDatabase
    ''' deleting the database. The early returns after a failed delete, a failed SIF load or a
    ''' failed database creation leave before CloseAccessDatabase runs.
    ''' </summary>
    Function CreateSifDatabase(ByVal iniPath As String, ByVal sifPath As String) As Boolean
        strIniPath = iniPath
        ' cIniFile must be set before clsFile.ActiveSifPath is called, since that reads the
        ' Printer/ActiveDocument key through it.
        cIniFile = New clsIniFile(strIniPath)

        Dim cFile As New clsFile
        Dim bolFailed As Boolean = False
        strActiveSifPath = cFile.ActiveSifPath
        If File.Exists(sifPath) Then
            ' An existing but zero-length file is rejected before the database is touched;
            ' bolFailed then carries the failure to CloseAccessDatabase.
            If New FileInfo(sifPath).Length() = 0 Then
                MsgBox("This SIF File: " & vbCr & sifPath & " has no data.", MsgBoxStyle.Critical, "Create sif database failed")
                bolFailed = True
            Else

                Dim cSql As New clsCreateSifDataSet

                ' InStrRev gives the 1-based position of the last backslash, which is also the
                ' 0-based start of the name after it: for C:\Docs\job.sif it returns 8 and yields
                ' job.sif, and a path with no backslash is kept whole. The name comes from the
                ' INI's active document, not from sifPath.
                strSifName = strActiveSifPath.Substring(InStrRev(strActiveSifPath, "\"))
                strCifName = cFile.FileName(strSifName) & ".cif"
                ' Keeps the folder part with its trailing backslash: 15 - 7 characters leaves
                ' C:\Docs\, and appending job.cif gives C:\Docs\job.cif.
                strCifPath = strActiveSifPath.Substring(0, strActiveSifPath.Length - strSifName.Length)
                strCifPath &= strCifName

                ' The database always lives at TEMP\SpecPrint.mdb; any leftover copy is removed
                ' first so each run starts from an empty file.
                strMdbPath = cFile.MDBPath()
                If cFile.FileDelete(strMdbPath) Then
                    strDbSource = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strMdbPath
                Else
                    ' Returns without calling CloseAccessDatabase; FileDelete has already shown
                    ' the error message.
                    CreateSifDatabase = False
                    Exit Function
                End If
                'Load Sif File
                cSif = New clsSifFile
                ' Loading happens after the old database is removed and before a new one is
                ' created, so a SIF file that fails to load leaves no database behind.
                If Not cSif.LoadSifInfo(sifPath) Then
                    CreateSifDatabase = False
                    Exit Function
                End If


                ' Normally true after the delete above; on failure ADOX's COM error text arrives
                ' in strErr.
                If Not File.Exists(strMdbPath) Then
                    'Create Database
                    If Not CreateAccessDatabase(strDbSource) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Database Failed")
                        ' Same kind of early return: the message is shown and CloseAccessDatabase
                        ' is not reached.
                        CreateSifDatabase = False
                        Exit Function
                    End If
                End If


                'Create Head Table
                If Not bolFailed Then
                    ' From here each stage creates a table and then fills it, and runs only if
                    ' every earlier stage succeeded. The first failure shows strErr under its own
                    ' title and sets bolFailed, so all later stages are skipped and the database
                    ' is deleted on close.
                    If Not cSql.CreateSifHeadTable(strSifHeadTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Sif Head Table Failed")
                        bolFailed = True
                    Else
                        'Insert value into head table
                        If Not cSql.InsertValueIntoHeadTable(strSifHeadTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, "Insert value into Sif Head Table")
                            bolFailed = True
                        End If
                    End If
                End If
                If Not bolFailed Then
                    'Create Sif element table
                    If Not cSql.CreateSifElementTable(strElementTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create SIF Element Table Failed")
                        bolFailed = True
                    Else
                        'Insert value into Sif Element Table
                        If Not cSql.InsertValueIntoSIFElementTable(strElementTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, "Insert value into Sif Elements Table")
                            bolFailed = True
                        End If
                    End If
                End If
                If Not bolFailed Then
                    'Create Sif Master Table
                    If Not cSql.CreateSifMasterTable(strSIFMasterTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create SIF Element Table Failed")
                        bolFailed = True
                    Else
                        'Insert value into Sif Master Table
                        If Not cSql.InsertValueIntoSIFMasterTable(strSIFMasterTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, "Insert value into Sif Elements error")
                            bolFailed = True
                        End If
                    End If
                End If

                If Not bolFailed Then
                    'Create Option Table
                    If Not cSql.CreateSifOptionTable(strSifOptionTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Option Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value into option table
                        If Not cSql.InsertValueIntoOptionTable(strSifOptionTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, "Insert value into Options Table")
                            bolFailed = True
                        End If
                    End If
                End If
                If Not bolFailed Then
                    'Create Note Table
                    If Not cSql.CreateSifNoteTable(strSifNoteTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Option Notes Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value into note table
                        If Not cSql.InsertValueIntoNoteTable(strSifNoteTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, "Insert value into Option Notes Table")
                            bolFailed = True
                        End If
                    End If
                End If
                If Not bolFailed Then
                    'Create Long Option Table
                    If Not cSql.CreateSifLongOptionTable(strSifLongOptionTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Long Option Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value to Long Option Table
                        If Not cSql.InsertValueIntoLongOptionTable(strSifLongOptionTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert value into Option Table")
                            bolFailed = True
                        End If
                    End If
                End If


                'Create Option Vertical Table
                If Not bolFailed Then
                    ' The vertical option table is built after the long option table and before
                    ' the long note table; CreateAllTables has no such step.
                    If Not cSql.CreateSifOptionTable_VerticalView(strSifVerticalOptionTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Option V Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value into option table
                        If Not cSql.InsertValueIntoOptionTable_VerticalView(strSifVerticalOptionTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert value into Option V Table")
                            bolFailed = True
                        End If
                    End If
                End If

                If Not bolFailed Then
                    'Create Long Note Table
                    If Not cSql.CreateSifLongNoteTable(strSifLongNoteTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Long Option Notes Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value into Long note table
                        If Not cSql.InsertValueIntoLongNoteTable(strSifLongNoteTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert value into Option Notes Table")
                            bolFailed = True
                        End If
                    End If
                End If


                If Not bolFailed Then
                    ' cCif is rebuilt for the derived strCifPath only after all SIF tables are
                    ' done, immediately before the CIF tables.
                    cCif = New clsCifFile(strCifPath)
                    'Create CIF Table
                    If Not cSql.CreateCifTable(strCifTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create CIF Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value to CIF Table
                        If Not cSql.InsertValueIntoCifTable(strCifTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert value into CIF Table")
                            bolFailed = True
                        End If
                    End If
                End If
                If Not bolFailed Then
                    'Create CIF Master Table
                    If Not cSql.CreateCifMasterTable(strCIFMasterTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create CIF Table Failed")
                        bolFailed = True
                    Else
                        'Insert the value to CIF Master Table
                        If Not cSql.InsertValueIntoCifMasterTable(strCIFMasterTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert value into Order CIF Table")
                            bolFailed = True
                        End If
                    End If
                End If
                'Create Salesman Table
                If Not bolFailed Then
                    If Not cSql.CreateCifSalesManTable(strCifSalesManTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Salesman Table Failed")
                        bolFailed = True
                    Else
                        If Not cSql.InsertValueIntoCifsalesmanTable(strCifSalesManTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert  Salesman Info Value")
                            bolFailed = True
                        End If
                    End If
                End If
                'create Dealer Table
                If Not bolFailed Then
                    If Not cSql.CreateCifDealerTable(strCifDealerTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Dealer Table Failed")
                        bolFailed = True
                    Else
                        If Not cSql.InsertValueIntoCifDealerTable(strCifDealerTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert value into Dealer Table")
                            bolFailed = True
                        End If
                    End If
                End If
                'create additional charge table
                If Not bolFailed Then
                    ' Only this sequence builds the additional charge table; CreateAllTables does
                    ' not.
                    If Not cSql.CreateCifAddChargeTable(strCifAddChargeTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Additional Charge Table Failed")
                        bolFailed = True
                    Else
                        If Not cSql.InsertValueIntoCifAddChargeTable(strCifAddChargeTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert  Additional Charge Value")
                            bolFailed = True
                        End If
                    End If
                End If
                ' The total table is the last stage here, as in CreateAllTables.
                If Not bolFailed Then
                    If Not cSql.CreateSifTotalTable(strSifTotalTable) Then
                        MsgBox(strErr, MsgBoxStyle.Information, "Create Sif Total Table Failed")
                        bolFailed = True
                    Else
                        If Not cSql.InsertValueIntoSifTotalTable(strSifTotalTable) Then
                            MsgBox(strErr, MsgBoxStyle.Information, " Error - Insert Value into Total Table")
                            bolFailed = True
                        End If
                    End If
                End If
            End If

        Else
            ' A missing SIF file is reported and counted as a failure, so CloseAccessDatabase
            ' still runs with failed set.
            MsgBox("Can not find the SIF File: " & vbCr & sifPath, MsgBoxStyle.Critical, "Create sif database failed")
            bolFailed = True
        End If

        ' Every path that reaches here closes the shared connection, including the missing-file
        ' and empty-file cases where no table was touched; the database is deleted only on
        ' failure.
        CloseAccessDatabase(bolFailed)
        CreateSifDatabase = Not bolFailed
    End Function

End Class
