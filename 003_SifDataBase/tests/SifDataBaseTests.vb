' The library keeps its state in module variables, so its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test makes its own SifTestFiles, which points TEMP at a new folder, so the database each
''' test builds and queries is a fresh one.
''' </summary>
Public Class CreateSifDatabaseTests

    <Fact>
    Public Sub CreateSifDatabaseFillsEveryTable()
        Dim files As New SifTestFiles

        ' Only the INI and SIF paths are passed. The CIF is picked up as order.cif beside the SIF,
        ' as the next test shows by deleting it.
        Assert.True(New clsMain().CreateSifDatabase(files.IniPath, files.SifPath))

        Assert.Equal(1L, files.Query("SELECT COUNT(*) FROM SifHeaders"))
        ' Each apostrophe of the INI, SIF and CIF files is stored once.
        Assert.Equal("Lund's Workplace", files.Query("SELECT Company_Name FROM SifHeaders WHERE SIF_ID = 1"))
        Assert.Equal("Conference Room", files.Query("SELECT File_Title FROM SifHeaders"))
        ' The desk and the chair make two elements; the SUBTOTAL part line adds none.
        Assert.Equal(2L, files.Query("SELECT COUNT(*) FROM SifElements"))
        ' The SIF line is PN=tsk100, so part numbers are stored in upper case.
        Assert.Equal("TSK100", files.Query("SELECT Part_Number FROM SifMaster WHERE Record_Number = '1'"))
        Assert.Equal("CHR200", files.Query("SELECT Part_Number FROM SifMaster WHERE Record_Number = '2'"))
        Assert.Equal("6' task desk", files.Query("SELECT Part_Description FROM SifMaster WHERE Record_Number = '1'"))
        Assert.Equal(2L, files.Query("SELECT COUNT(*) FROM SifMaster"))
        Assert.Equal(3L, files.Query("SELECT COUNT(*) FROM SifElemOptions WHERE ITEM_ID = 1"))
        ' ITEM_ID follows element order: 1 is the desk and 2 the chair, whose only option is GR.
        Assert.Equal("GR", files.Query("SELECT Option_Code FROM SifElemOptions WHERE ITEM_ID = 2"))
        Assert.Equal("Assembly required", files.Query("SELECT Option_Note_Description FROM SifElemNotes WHERE ITEM_ID = 1 AND Option_Note = 'NOTE1'"))
        Assert.Equal("PO-4411", files.Query("SELECT PO_Number FROM OrderInfoCIF"))
        Assert.Equal("O'Neil Library", files.Query("SELECT Sold_Company FROM OrderInfoCIF"))
        ' Both salesmen, K1/L1 and K2/L2, get a row.
        Assert.Equal(2L, files.Query("SELECT COUNT(*) FROM SalesMan"))
        Assert.Equal("Harbor Office Interiors", files.Query("SELECT Service_Name FROM Dealer WHERE ID = 1"))
        ' The zero-amount "Waived" charge A2 still gets a row, so ID 3 is Installation.
        Assert.Equal(3L, files.Query("SELECT COUNT(*) FROM AdditionalCharge"))
        Assert.Equal("Installation", files.Query("SELECT Add_Charge_Description FROM AdditionalCharge WHERE ID = 3"))
        Assert.Equal(1L, files.Query("SELECT COUNT(*) FROM sifTotal"))
        ' TL=1000.00 keeps its written form. Total_Additional_Charges 165 is 125 + 0 + 40.
        Assert.Equal("1000.00", files.Query("SELECT Total_List_Price FROM sifTotal"))
        Assert.Equal("165", files.Query("SELECT Total_Additional_Charges FROM sifTotal"))
    End Sub

    <Fact>
    Public Sub SifWithoutCifBesideItWritesOneEmptyOrderRow()
        Dim files As New SifTestFiles
        File.Delete(files.CifPath)

        Assert.True(New clsMain().CreateSifDatabase(files.IniPath, files.SifPath))

        ' Even with no CIF, one OrderInfoCIF row is written, while the salesman and dealer tables
        ' stay empty.
        Assert.Equal(1L, files.Query("SELECT COUNT(*) FROM OrderInfoCIF"))
        Assert.Equal(0L, files.Query("SELECT COUNT(*) FROM SalesMan"))
        Assert.Equal(0L, files.Query("SELECT COUNT(*) FROM Dealer"))
    End Sub

    <Fact>
    Public Sub CatalogTableAndPicturesGoIntoTheDatabaseCreateSifDatabaseMade()
        Dim files As New SifTestFiles
        Assert.True(New clsMain().CreateSifDatabase(files.IniPath, files.SifPath))
        ' clsCreateSifDataSet works on the database CreateSifDatabase left in this test's TEMP
        ' folder, so it must be called afterwards.
        Dim tables As New clsCreateSifDataSet

        Assert.True(tables.CreateSifCatalogTable("SifCatalog"))
        Assert.True(tables.insertImage(strSIFMasterTable))

        Assert.Equal(0L, files.Query("SELECT COUNT(*) FROM SifCatalog"))
        ' The picture goes into a SifMaster row of its own with a NULL Record_Number, and its
        ' bytes must equal the file named on the chair's IM= line.
        Assert.Equal(File.ReadAllBytes(files.PicturePath), files.Query("SELECT Pictures FROM SifMaster WHERE Record_Number IS NULL"))
    End Sub
End Class

Public Class SifFileTests

    ''' <summary>
    ''' Sets the module-level cIniFile and strSifName that LoadSifInfo runs with, then loads the
    ''' test SIF.
    ''' </summary>
    Private Function LoadedSif() As clsSifFile
        Dim files As New SifTestFiles
        cIniFile = New clsIniFile(files.IniPath)
        strSifName = "order.sif"
        Dim sif As New clsSifFile
        Assert.True(sif.LoadSifInfo(files.SifPath))
        Return sif
    End Function

    <Fact>
    Public Sub RecordsGetTheirMarginAndExtendedValues()
        Dim sif As clsSifFile = LoadedSif()

        ' SifRecords is 1 for two parts because it holds the last index: SifValue(0) is the desk
        ' and SifValue(1) the chair.
        Assert.Equal(1, sif.SifRecords)
        Dim desk As clsSifFile.SifInfo = sif.SifValue(0)
        ' Desk figures, QT 2: MG = SP 300 − BP 240 = 60; MP = 60/300 × 100 = 20; PLE 900, SPE 600,
        ' BPE 480, MGE 120, WTE 170 and VOE 25 are the unit values × 2; DISC = PL 450 − SP 300 =
        ' 150 and DISCE 300; OL_Sum = 60 + 25.
        Assert.Equal(60D, CDec(desk.SIF_MG))
        Assert.Equal(20D, CDec(desk.SIF_MP))
        Assert.Equal(900D, CDec(desk.SIF_PLE))
        Assert.Equal(600D, CDec(desk.SIF_SPE))
        Assert.Equal(480D, CDec(desk.SIF_BPE))
        Assert.Equal(120D, CDec(desk.SIF_MGE))
        Assert.Equal(170D, CDec(desk.SIF_WTE))
        Assert.Equal(25D, CDec(desk.SIF_VOE))
        Assert.Equal(150D, CDec(desk.SIF_DISC))
        Assert.Equal(300D, CDec(desk.SIF_DISCE))
        Assert.Equal(85.0, desk.SIF_OL_Sum)
        ' A badly formed list price falls back to 0; a sell price of 0 gives a margin percent of 100.
        Dim chair As clsSifFile.SifInfo = sif.SifValue(1)
        Assert.Equal(0D, CDec(chair.SIF_PL))
        Assert.Equal(100D, CDec(chair.SIF_MP))
        Assert.Equal(20D, CDec(chair.SIF_DISCE))
        ' The SUBTOTAL line's part fields are skipped: the chair keeps its own.
        Assert.Equal("Conference chair", chair.SIF_PD)
        Assert.Equal("4", chair.SIF_QT)
        ' The SUBTOTAL line is counted here, and its QT=99 does not replace the chair's 4.
        Assert.Equal(1, sif.sifSubTotalCount)
    End Sub

    <Fact>
    Public Sub TotalsAndTheSortedOptionListComeFromTheFile()
        Dim sif As clsSifFile = LoadedSif()

        ' The file's own totals fit these figures: MG = TS 800 − TP 600 = 200, Disc = TL 1000 − TS
        ' 800 = 200, and MP = 200/800 × 100 = 25.
        Assert.Equal(200D, CDec(sif.SifTotal.SIF_TotalMG))
        Assert.Equal(200D, CDec(sif.SifTotal.SIF_TotalDisc))
        Assert.Equal(25D, CDec(sif.SifTotal.SIF_TotalMP))
        Assert.Equal(20D, CDec(sif.SifTotal.SIF_TotalSM))
        Assert.Equal(40D, CDec(sif.SifTotal.SIF_TotalPP))
        ' 85 is the desk's 60 + 25 plus the chair's 0.
        Assert.Equal(85D, CDec(sif.SifTotal.SIF_TotalOLs))
        ' GR appears on both desk and chair but is listed once. Codes come out sorted, GR before
        ' W30, and the descriptions follow the same order.
        Assert.Equal("GR" & vbCrLf & "W30", sif.SifTotal.SIF_TotalONs)
        Assert.Equal("Graphite finish" & vbCrLf & "30 inch return", sif.SifTotal.SIF_TotalODs)
    End Sub

    <Fact>
    Public Sub ConvertImageWritesTheFormatAskedFor()
        Dim folder As String = New SifTestFiles().Folder
        Dim source As String = Path.Combine(folder, "in.png")
        Using picture As New Drawing.Bitmap(4, 3)
            picture.Save(source, Drawing.Imaging.ImageFormat.Png)
        End Using

        Dim sif As New clsSifFile
        sif.ConvertImage(source, Drawing.Imaging.ImageFormat.Bmp, Path.Combine(folder, "out.bmp"))
        sif.ConvertImage(source, Drawing.Imaging.ImageFormat.Jpeg, Path.Combine(folder, "out.jpg"))

        ' The output files are checked by their leading bytes: "BM" for a bitmap and FF D8 for a
        ' JPEG.
        Assert.Equal({CByte(AscW("B"c)), CByte(AscW("M"c))}, File.ReadAllBytes(Path.Combine(folder, "out.bmp")).Take(2))
        Assert.Equal(New Byte() {&HFF, &HD8}, File.ReadAllBytes(Path.Combine(folder, "out.jpg")).Take(2))
    End Sub
End Class

Public Class CifFileTests

    <Fact>
    Public Sub V4OrderFileIsParsed()
        Dim files As New SifTestFiles
        ' cSif needs a fresh instance, because the CIF adds its charge total into
        ' cSif.SifTotal.Sif_TotalAdd.
        cSif = New clsSifFile

        Dim cif As New clsCifFile(files.CifPath)
        ' Constructing a second time on the same file leaves Sif_TotalAdd at 165, not 330.
        cif = New clsCifFile(files.CifPath)

        Assert.Equal("PO-4411", cif.cifValue.CIF_CO)
        ' RD=20270115 becomes month-day-year with hyphens.
        Assert.Equal("01-15-2027", cif.cifValue.CIF_RD)
        Assert.Equal("01-20-2027", cif.cifValue.CIF_RI)
        Assert.Equal(1, cif.SalesManCnt)
        ' SalesManCnt is 1 for two salesmen, and CIF_LX(1) is L2's value, so these arrays start at
        ' 0 and the count holds the last index; -1 means none. DealerCnt 0 for one dealer follows
        ' the same rule.
        Assert.Equal("S-311", cif.cifValue.CIF_LX(1))
        Assert.Equal(0, cif.DealerCnt)
        ' The charges start at 1 instead: three charges give 3, and A1N lands in CIF_AXN(1).
        Assert.Equal(3, cif.AddChargeCnt)
        Assert.Equal("Freight", cif.cifValue.CIF_AXN(1))
        ' The 0 "Waived" charge is left out of both lists. Amounts keep their written form, so
        ' 125.00 stays as written and 40 is not padded.
        Assert.Equal(currencySymbol & "125.00" & vbNewLine & currencySymbol & "40", cif.cifValue.CIF_AX_X)
        Assert.Equal("Freight" & vbNewLine & "Installation", cif.cifValue.CIF_AXN_X)
        ' D2 and D3 are joined with vbNewLine; D1 goes to the company, as in Sold_Company.
        Assert.Equal("400 Pier Street" & vbNewLine & "Suite 12", cif.cifValue.CIF_D234)
        ' An empty TN line clears the comments; shipping notes always accumulate. Loading the same
        ' file again gives the same additional-charge total.
        Assert.Equal("after 6 pm quietly ", cif.cifValue.CIF_TN)
        Assert.Equal("call  ahead ", cif.cifValue.CIF_SN)
        Assert.Equal("165", cSif.SifTotal.Sif_TotalAdd)
    End Sub

    <Fact>
    Public Sub ChargeWithoutItsDescriptionLineIsListedWithAnEmptyOne()
        Dim files As New SifTestFiles
        cSif = New clsSifFile
        File.WriteAllText(files.CifPath, SifTestFiles.Cif.Replace("A3N=Installation" & vbCrLf, ""))

        Dim cif As New clsCifFile(files.CifPath)

        Assert.Equal(currencySymbol & "125.00" & vbNewLine & currencySymbol & "40", cif.cifValue.CIF_AX_X)
        ' With A3N gone, the name list ends in a bare vbNewLine where Installation stood, while
        ' the amount list still shows 40.
        Assert.Equal("Freight" & vbNewLine, cif.cifValue.CIF_AXN_X)
    End Sub

    <Fact>
    Public Sub FileWithoutTheV4HeaderIsNotParsed()
        Dim files As New SifTestFiles
        cSif = New clsSifFile
        File.WriteAllText(files.CifPath, SifTestFiles.Cif.Replace("[CIF V4]", "[CIF V3]"))

        Dim cif As New clsCifFile(files.CifPath)

        ' Under "[CIF V3]" nothing is read, not even CO, and the salesman count keeps its -1.
        Assert.Null(cif.cifValue.CIF_CO)
        Assert.Equal(-1, cif.SalesManCnt)
    End Sub
End Class

Public Class IniFileTests

    <Fact>
    Public Sub ValuesWrittenAreReadBackAndMissingKeysGiveTheDefault()
        Dim ini As New clsIniFile(Path.Combine(New SifTestFiles().Folder, "new.ini"))

        ini.WriteString("Printer", "ActiveDocument", "C:\Jobs\A100.sif")
        ini.WriteInteger("Printer", "Copies", 3)
        ini.WriteBoolean("Printer", "Duplex", True)
        ini.WriteBoolean("Printer", "Color", False)
        ' The section and key match case-insensitively and with the key's spaces trimmed, so this
        ' overwrites the first ActiveDocument rather than adding a key.
        ini.WriteString("printer", " activedocument ", "B200.sif")

        Assert.Equal("B200.sif", ini.GetString("PRINTER", "ActiveDocument"))
        Assert.Equal(3, ini.GetInteger("Printer", "Copies", 1))
        Assert.True(ini.GetBoolean("Printer", "Duplex", False))
        Assert.False(ini.GetBoolean("Printer", "Color", True))
        Assert.Equal("none", ini.GetString("Printer", "Missing", "none"))
        ' A missing section with no default given reads as "".
        Assert.Equal("", ini.GetString("Other", "ActiveDocument"))
        Assert.Equal(7, ini.GetInteger("Printer", "Missing", 7))
        Assert.True(ini.GetBoolean("Other", "Duplex", True))
    End Sub
End Class
