''' <summary>
''' The INI, SIF and CIF files a test writes, in a folder of its own that is also TEMP, where
''' CreateSifDatabase puts SpecPrint.mdb.
''' </summary>
Public Class SifTestFiles
    ''' <summary>
    ''' The folder name is unique for each instance, so no test reads another test's files or
    ''' database.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sif-test-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly IniPath, SifPath, CifPath, PicturePath As String

    ''' <summary>The blank line after the first PN= line must be skipped, not read as that line again.</summary>
    Public Const Sif As String =
        "ST=Conference Room" & vbCrLf & "DT=12/15/2026" & vbCrLf & "TM=10:30" & vbCrLf &
        "PN=tsk100" & vbCrLf & vbCrLf & "PD=6' task desk" & vbCrLf & "MC=ACM" & vbCrLf & "RN=1" & vbCrLf & "QT=2" & vbCrLf &
        "PL=450.00" & vbCrLf & "SP=300.00" & vbCrLf & "BP=240.00" & vbCrLf & "WT=85" & vbCrLf & "VO=12.5" & vbCrLf &
        "ON=W30" & vbCrLf & "OD=30 inch return" & vbCrLf & "OL=60.00" & vbCrLf &
        "ON=GR" & vbCrLf & "OD=Graphite finish" & vbCrLf & "OL=25.00" & vbCrLf &
        "AN=NOTE1" & vbCrLf & "AD=Assembly required" & vbCrLf &
        "PN=CHR200" & vbCrLf & "PD=Conference chair" & vbCrLf & "RN=2" & vbCrLf & "QT=4" & vbCrLf &
        "PL=12,x" & vbCrLf & "SP=0" & vbCrLf & "BP=50" & vbCrLf & "DD=5" & vbCrLf & "IM=PICTURE" & vbCrLf &
        "ON=GR" & vbCrLf & "OD=Graphite finish" & vbCrLf & "OL=0" & vbCrLf &
        "PN=SUBTOTAL" & vbCrLf & "PD=Room subtotal" & vbCrLf & "QT=99" & vbCrLf &
        "TL=1000.00" & vbCrLf & "TS=800.00" & vbCrLf & "TP=600.00" & vbCrLf & "TW=370" & vbCrLf & "TV=61" & vbCrLf

    ''' <summary>
    ''' The CO line before "[CIF V4]" must be ignored, A2=0 is a waived charge, and the repeated TN
    ''' and SN lines with empty values test how comments and shipping notes accumulate.
    ''' </summary>
    Public Const Cif As String =
        "; order file" & vbCrLf & "CO=ignored before the header" & vbCrLf & "[CIF V4]" & vbCrLf &
        "CO=PO-4411" & vbCrLf & "AB=Jordan Miles" & vbCrLf & "RD=20270115" & vbCrLf & "RI=20270120" & vbCrLf &
        "K1=Dana Whitfield" & vbCrLf & "L1=S-204" & vbCrLf & "K2=Rui Costa" & vbCrLf & "L2=S-311" & vbCrLf &
        "U1=Harbor Office Interiors" & vbCrLf & "V1=D-88" & vbCrLf &
        "A1=125.00" & vbCrLf & "A1N=Freight" & vbCrLf & "A2=0" & vbCrLf & "A2N=Waived" & vbCrLf & "A3=40" & vbCrLf & "A3N=Installation" & vbCrLf &
        "D1=O'Neil Library" & vbCrLf & "D2=400 Pier Street" & vbCrLf & "D3=Suite 12" & vbCrLf & "P1=Northwind Legal" & vbCrLf &
        "TN=first" & vbCrLf & "TN=" & vbCrLf & "TN=after 6 pm" & vbCrLf & "TN=quietly" & vbCrLf & "SN=call" & vbCrLf & "SN=" & vbCrLf & "SN=ahead" & vbCrLf

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' TEMP is changed for the whole process and never restored, so the most recently made
        ' SifTestFiles decides where the library writes SpecPrint.mdb.
        Environment.SetEnvironmentVariable("TEMP", Folder)
        SifPath = Path.Combine(Folder, "order.sif")
        CifPath = Path.Combine(Folder, "order.cif")
        IniPath = Path.Combine(Folder, "spec.ini")
        PicturePath = Path.Combine(Folder, "chair.png")
        ' The IM=PICTURE placeholder on the chair becomes the full path of the picture file.
        File.WriteAllText(SifPath, Sif.Replace("PICTURE", PicturePath))
        File.WriteAllText(CifPath, Cif)
        ' ActiveDocument names the SIF, and the apostrophe in the company name checks that quotes
        ' are stored once.
        File.WriteAllText(IniPath, "[Printer]" & vbCrLf & "ActiveDocument=" & SifPath & vbCrLf &
                          "[User Preferences]" & vbCrLf & "Company Name=Lund's Workplace" & vbCrLf)
        ' These bytes are only compared back, byte for byte, with the blob insertImage stores.
        File.WriteAllBytes(PicturePath, {137, 80, 78, 71, 1, 2, 3})
    End Sub

    Public ReadOnly Property DatabasePath As String
        Get
            Return Path.Combine(Folder, "SpecPrint.mdb")
        End Get
    End Property

    ''' <summary>The first column of the first row that sql gives on the database.</summary>
    Public Function Query(ByVal sql As String) As Object
        ' Each query opens its own connection, so it sees whatever the library has written to the
        ' file.
        Using conn As New SqliteConnection("Data Source=" & DatabasePath)
            conn.Open()
            Using cmd As New SqliteCommand(sql, conn)
                ' ExecuteScalar gives the first column of the first row, or Nothing with no rows.
                ' SQLite integers come back as Long, hence the 1L and 0L in the tests.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class
