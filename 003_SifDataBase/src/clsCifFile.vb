' Reads a line-based key=value order file that carries a "[CIF V4]" header into the public
' cifValue structure. The constructor sets the mapping-name strings and calls LoadCIF when the
' file exists. LoadCIF confirms the header with CheckVersion4, resets the counters and arrays, and
' then reads each line after the header. It sends each line by its key's first letter:
' salesperson, service and additional-charge lines build arrays plus newline-joined display
' strings, and fixed keys fill single fields. The sum of the charges goes to
' cSif.SifTotal.Sif_TotalAdd, and parse errors are shown in a message box instead of being thrown.
' With Option Strict Off, the Object result of IIf can be assigned straight to a String.
Option Strict Off
Option Explicit On

Imports System.IO

Public Class clsCifFile

    ''' <summary>
    ''' Parsed file values. The K/L and U/V arrays are indexed by the order of their lines, and the
    ''' A arrays by the number written in the key. Each _X member joins its array's values with
    ''' newlines for display.
    ''' </summary>
    Public Structure CIFInfo
        ''' <summary>
        ''' Indexed by charge number, so "A3=" lands at index 3. Index 0 exists but the charge
        ''' listing starts at 1.
        ''' </summary>
        Public CIF_AX() As String
        Public CIF_AXN() As String
        Public CIF_AXS() As String
        ''' <summary>
        ''' The _X strings start as Nothing. VB string comparison treats Nothing as equal to "", so
        ''' the first value is stored without a leading newline.
        ''' </summary>
        Public CIF_AX_X As String
        Public CIF_AXN_X As String
        Public CIF_AXS_X As String
        Public CIF_CO As String
        Public CIF_PA As String
        Public CIF_OT As String
        Public CIF_DB As String
        Public CIF_AB As String
        Public CIF_CP As String
        Public CIF_PT As String
        Public CIF_PR As String
        Public CIF_RD As String
        Public CIF_RI As String
        ''' <summary>
        ''' CIF_KX and CIF_LX are resized together, so a salesperson's L value shares the index of
        ''' the K line before it.
        ''' </summary>
        Public CIF_KX() As String
        Public CIF_LX() As String
        Public CIF_KX_X As String
        Public CIF_LX_X As String
        ''' <summary>
        ''' CIF_UX and CIF_VX are paired the same way as CIF_KX and CIF_LX, counted by DealerCnt.
        ''' </summary>
        Public CIF_UX() As String
        Public CIF_VX() As String
        Public CIF_UX_X As String
        Public CIF_VX_X As String
        Public CIF_DC As String
        Public CIF_D1 As String
        ''' <summary>
        ''' LoadCIF always gives this a fresh three-slot array (0 to 2) for the D2, D3 and D4 lines.
        ''' </summary>
        Public CIF_DX() As String
        ''' <summary>
        ''' Set by D2 and extended by D3 and D4. A D3 line before any D2 therefore appends to
        ''' whatever value is already held.
        ''' </summary>
        Public CIF_D234 As String
        Public CIF_D5 As String
        Public CIF_D6 As String
        Public CIF_D7 As String
        Public CIF_D8 As String
        Public CIF_D9 As String
        Public CIF_DP As String
        Public CIF_DF As String
        Public CIF_PC As String
        Public CIF_P1 As String
        ''' <summary>
        ''' Ship-address lines P2 to P4, kept in three fixed slots like CIF_DX.
        ''' </summary>
        Public CIF_PX() As String
        Public CIF_P234 As String
        Public CIF_P5 As String
        Public CIF_P6 As String
        Public CIF_P7 As String
        Public CIF_P8 As String
        Public CIF_P9 As String
        Public CIF_PP As String
        Public CIF_PF As String
        ''' <summary>
        ''' Each non-empty TN line is appended with a trailing space, and an empty TN line clears
        ''' the text collected so far.
        ''' </summary>
        Public CIF_TN As String
        ''' <summary>
        ''' SN lines are only ever appended, each followed by a space; nothing clears them during a
        ''' load.
        ''' </summary>
        Public CIF_SN As String
    End Structure

    ''' <summary>
    ''' Only the address arrays are replaced at the start of a load. Scalar and _X members keep
    ''' earlier contents, so a second LoadCIF call appends to the _X strings and notes left from the
    ''' first.
    ''' </summary>
    Public cifValue As CIFInfo

    ''' <summary>
    ''' These hold the highest index used in the salesperson, dealer and charge arrays; -1 means
    ''' none were found, also when no CIF file is loaded.
    ''' </summary>
    Public SalesManCnt As Integer = -1, DealerCnt As Integer = -1, AddChargeCnt As Integer = -1

    '//CIF Field format
    Public FW_HP As Integer = 50
    Public FW_AX As Integer = 30
    Public FW_AXN As Integer = 255
    Public FW_AXS As Integer = 30
    Public FW_CO As Integer = 255
    Public FW_PA As Integer = 255
    Public FW_OT As Integer = 50
    Public FW_DB As Integer = 32
    Public FW_AB As Integer = 255
    Public FW_CP As Integer = 255
    Public FW_PT As Integer = 255
    Public FW_PR As Integer = 255
    Public FW_RSD As Integer = 32
    Public FW_RI As Integer = 32
    Public FW_TN As Integer = 255
    Public FW_DC As Integer = 50
    Public FW_D1 As Integer = 255
    Public FW_D2 As Integer = 255
    Public FW_D5 As Integer = 255
    Public FW_D6 As Integer = 30
    Public FW_D7 As Integer = 20
    Public FW_D8 As Integer = 20
    Public FW_D9 As Integer = 50
    Public FW_DPH As Integer = 50
    Public FW_DF As Integer = 50
    Public FW_DP As Integer = 50
    Public FW_SPC As Integer = 50
    Public FW_P1 As Integer = 255
    Public FW_P2 As Integer = 255
    Public FW_P5 As Integer = 255
    Public FW_P6 As Integer = 30
    Public FW_P7 As Integer = 20
    Public FW_P8 As Integer = 20
    Public FW_P9 As Integer = 50
    Public FW_PPH As Integer = 50
    Public FW_PF As Integer = 50
    Public FW_KX As Integer = 255
    Public FW_LX As Integer = 32
    Public FW_UX As Integer = 255
    Public FW_VX As Integer = 32
    Public FW_RD As Integer = 30
    Public FW_DX As Integer = 250
    Public FW_PX As Integer = 250
    Public FW_PP As Integer = 50
    Public FW_SN As Integer = 255
    Public FW_PC As Integer = 50

    ''' <summary>
    ''' These class-level strings, unlike the structure members with the same names, hold mapping
    ''' names set in the constructor. DX and D234 share "Sold_Address", and PX and P234 share
    ''' "Ship_Address".
    ''' </summary>
    Public CIF_AX As String
    Public CIF_AXN As String
    Public CIF_AXS As String
    Public CIF_TotalAddedChrg As String
    Public CIF_TotalCustOrders As String
    Public CIF_TotalDealerOrders As String
    Public CIF_CO As String
    Public CIF_PT As String
    Public CIF_PA As String
    Public CIF_PR As String
    Public CIF_OT As String
    Public CIF_AB As String
    Public CIF_CP As String
    Public CIF_RD As String
    Public CIF_RI As String
    Public CIF_DB As String
    Public CIF_KX As String
    Public CIF_LX As String
    Public CIF_UX As String
    Public CIF_VX As String
    Public CIF_DC As String
    Public CIF_D1 As String
    Public CIF_DX As String
    Public CIF_D234 As String
    Public CIF_D5 As String
    Public CIF_D6 As String
    Public CIF_D7 As String
    Public CIF_D8 As String
    Public CIF_D9 As String
    Public CIF_DP As String
    Public CIF_DF As String
    Public CIF_PC As String
    Public CIF_P1 As String
    Public CIF_PX As String
    Public CIF_P234 As String
    Public CIF_P5 As String
    Public CIF_P6 As String
    Public CIF_P7 As String
    Public CIF_P8 As String
    Public CIF_P9 As String
    Public CIF_PP As String
    Public CIF_PF As String
    Public CIF_TN As String
    Public CIF_SN As String

    ''' <summary>
    ''' The mapping names are set before the load, so they exist even when the file is missing. In
    ''' that case the counters stay at -1 and the cifValue arrays stay Nothing.
    ''' </summary>
    Public Sub New(ByVal sCifFile As String)

        '//CIF Mapping fields
        CIF_AX = "Additional_Charges"
        CIF_AXN = "Add_Charge_Description"
        CIF_AXS = "Add_Charge_Selections"
        CIF_TotalAddedChrg = "TotalAdditionalCharges"
        CIF_TotalCustOrders = "TotalCustOrder"
        CIF_TotalDealerOrders = "TotalDealOrder"
        CIF_CO = "PO_Number"
        CIF_PT = "PO_Type"
        CIF_PA = "Contract_Number"
        CIF_PR = "Contract_Revision_Number"
        CIF_OT = "Order_Type"
        CIF_AB = "Authorized_By"
        CIF_CP = "Customer_PO"
        CIF_RD = "Ship_Date"
        CIF_RI = "Install_Date"
        CIF_DB = "Bill_Type"
        CIF_KX = "Sales_Name"
        CIF_LX = "Sales_Number"
        CIF_UX = "Service_Name"
        CIF_VX = "Service_Number"
        CIF_DC = "Sold_Code"
        CIF_D1 = "Sold_Company"
        CIF_DX = "Sold_Address"
        CIF_D234 = "Sold_Address"
        CIF_D5 = "Sold_City"
        CIF_D6 = "Sold_State"
        CIF_D7 = "Sold_Zip"
        CIF_D8 = "Sold_Country"
        CIF_D9 = "Sold_ContactName"
        CIF_DP = "Sold_ContactPhone"
        CIF_DF = "Sold_Fax"
        CIF_PC = "Ship_Code"
        CIF_P1 = "Ship_Company"
        CIF_PX = "Ship_Address"
        CIF_P234 = "Ship_Address"
        CIF_P5 = "Ship_City"
        CIF_P6 = "Ship_State"
        CIF_P7 = "Ship_Zip"
        CIF_P8 = "Ship_Country"
        CIF_P9 = "Ship_Name"
        CIF_PP = "Ship_Phone"
        CIF_PF = "Ship_Fax"
        CIF_TN = "Comments"
        CIF_SN = "Shipping_Notes"

        If System.IO.File.Exists(sCifFile) Then
            LoadCIF(sCifFile)
        End If

    End Sub

    '============================================================================================
    'Load CIF File Information into CIF Index Array
    '============================================================================================
    Public Sub LoadCIF(ByVal sCifFile As String)
        ' Opens its own reader, and CheckVersion4 and ReadAllLines each read the same file again.
        ' A file with lines but no header line leaves everything but the reset values untouched,
        ' including Sif_TotalAdd.
        Dim oCifRead As System.IO.StreamReader
        Dim sInput As String
        Dim sField As String
        Dim sValue As String
        Dim bReadable As Boolean

        If System.IO.File.Exists(sCifFile) Then

            ' The reader is created outside the Try, so a failure to open the file here is not
            ' caught by the message box below.
            oCifRead = New System.IO.StreamReader(sCifFile)
            sField = ""
            sValue = ""
            ' Starting at -1 means the first K or U line raises its counter to index 0.
            SalesManCnt = -1
            DealerCnt = -1
            AddChargeCnt = -1
            totalAdditionalCharge = 0

            ' A fixed size lets D2/D3/D4 and P2/P3/P4 write slots 0 to 2 without resizing. New
            ' arrays drop address lines from any earlier load.
            ReDim cifValue.CIF_DX(2)
            ReDim cifValue.CIF_PX(2)

            Try
                ' A file with no lines gets today's short date as both ship and install date. The
                ' Finally block still closes the reader after Exit Sub.
                If System.IO.File.ReadAllLines(sCifFile).GetLength(0) = 0 Then
                    Me.cifValue.CIF_RD = Date.Today.ToString("d")
                    Me.cifValue.CIF_RI = Date.Today.ToString("d")
                    Exit Sub
                End If

                Dim iCur As Integer

                ' Only a file with a line that trims to exactly "[CIF V4]" is parsed.
                If CheckVersion4(sCifFile) Then
                    'Use Post Version 4 CIF
                    Dim fld As Integer
                    Dim dTemp As Double, sTemp As String

                    While oCifRead.Peek <> -1
                        sInput = oCifRead.ReadLine
                        ' Blank lines are skipped before the header check.
                        If sInput.Length > 0 Then
                            ' The header must match exactly, without trimming. bReadable is never
                            ' cleared afterwards, so every line after the header is parsed and
                            ' every line before it is ignored.
                            Select Case sInput
                                Case "[CIF V4]"
                                    bReadable = True
                            End Select
                            If bReadable Then
                                ' InStr is 1-based. For "K1=Smith", iCur is 3, Substring(0, 3)
                                ' gives "K1=" with the equals sign, and Substring(3) gives
                                ' "Smith". Only the first '=' splits the line.
                                iCur = InStr(sInput, "=")
                                If iCur > 0 Then
                                    ' Keys are upper-cased, so "d5=" matches "D5=". The trailing
                                    ' '=' stays part of every key compared below.
                                    sField = UCase(sInput.Substring(0, iCur))
                                    sValue = Trim(sInput.Substring(iCur))
                                    ' Keys starting with K, L, U, V or A are matched by pattern.
                                    ' All others must equal a listed key exactly, or they are
                                    ' ignored.
                                    Select Case sField.Substring(0, 1)
                                        Case "K"
                                            ' Only the second character is tested, so "K1=" and
                                            ' "K12=" both count, while "K=" does not. The number
                                            ' in the key is ignored: K lines fill indexes 0, 1, 2
                                            ' in file order.
                                            If IsNumeric(sField.Substring(1, 1)) Then
                                                SalesManCnt += 1

                                                ReDim Preserve cifValue.CIF_KX(SalesManCnt)
                                                ReDim Preserve cifValue.CIF_LX(SalesManCnt)
                                                cifValue.CIF_KX(SalesManCnt) = sValue
                                                If cifValue.CIF_KX_X = "" Then
                                                    cifValue.CIF_KX_X = sValue
                                                Else
                                                    cifValue.CIF_KX_X &= vbNewLine & sValue
                                                End If

                                            End If
                                        Case "L"
                                            If IsNumeric(sField.Substring(1, 1)) Then
                                                ' Writes into the slot of the latest K line. Two L
                                                ' lines after one K line overwrite that slot but
                                                ' both go into CIF_LX_X, so the joined text can hold
                                                ' more lines than the array. An L line before any K
                                                ' line throws, and the Catch ends the parse.
                                                cifValue.CIF_LX(SalesManCnt) = sValue
                                                If cifValue.CIF_LX_X = "" Then
                                                    cifValue.CIF_LX_X = sValue
                                                Else
                                                    cifValue.CIF_LX_X &= vbNewLine & sValue
                                                End If
                                            End If
                                        Case "U"
                                            If IsNumeric(sField.Substring(1, 1)) Then
                                                ' Dealer lines follow the salesperson pattern: each
                                                ' U line opens the next slot, and the following V
                                                ' line fills it.
                                                DealerCnt += 1

                                                ReDim Preserve cifValue.CIF_UX(DealerCnt)
                                                ReDim Preserve cifValue.CIF_VX(DealerCnt)
                                                cifValue.CIF_UX(DealerCnt) = sValue
                                                If cifValue.CIF_UX_X = "" Then
                                                    cifValue.CIF_UX_X = sValue
                                                Else
                                                    cifValue.CIF_UX_X &= vbNewLine & sValue
                                                End If
                                            End If
                                        Case "V"
                                            If IsNumeric(sField.Substring(1, 1)) Then
                                                ' Like L, a V line before any U line throws and
                                                ' stops the parse through the Catch.
                                                cifValue.CIF_VX(DealerCnt) = sValue
                                                If cifValue.CIF_VX_X = "" Then
                                                    cifValue.CIF_VX_X = sValue
                                                Else
                                                    cifValue.CIF_VX_X &= vbNewLine & sValue
                                                End If
                                            End If
                                        Case "A"
                                            ' "AB=" also begins with A, so it is caught here
                                            ' before the charge-number tests.
                                            Select Case sField
                                                Case "AB="
                                                    cifValue.CIF_AB = sValue
                                                Case Else
                                                    ' A two-digit test on "A1=" reads "1=", which is not
                                                    ' numeric, so one-digit keys fall to the ElseIf.
                                                    ' "A12=" reads "12". A key as short as "A=" throws
                                                    ' in Substring.
                                                    If IsNumeric(sField.Substring(1, 2)) Then
                                                        Select Case sField.Substring(3, 1)
                                                            Case "="
                                                                ' An empty amount becomes "0.00" so CDbl has
                                                                ' something to convert. A non-numeric amount throws
                                                                ' and ends the parse.
                                                                sValue = IIf(sValue.Length > 0, sValue, "0.00")
                                                                ' AddChargeCnt holds the number of the last charge
                                                                ' key seen, not a count. After "A12=5" then "A3=2",
                                                                ' both arrays shrink to 0..3: the total is 7, but
                                                                ' only charges up to 3 are listed.
                                                                AddChargeCnt = CInt(sField.Substring(1, 2))
                                                                ReDim Preserve cifValue.CIF_AX(AddChargeCnt)
                                                                ReDim Preserve cifValue.CIF_AXN(AddChargeCnt)
                                                                totalAdditionalCharge += CDbl(sValue)
                                                                cifValue.CIF_AX(AddChargeCnt) = sValue
                                                            Case "N"
                                                                ' A two-digit description is kept only while the
                                                                ' last charge number is 10 or more. It resizes only
                                                                ' CIF_AXN, so it moves AddChargeCnt, which bounds
                                                                ' the listing loop, without resizing CIF_AX.
                                                                If AddChargeCnt >= 10 And sField.Substring(3, 1) = "N" Then
                                                                    AddChargeCnt = CInt(sField.Substring(1, 2))
                                                                    ReDim Preserve cifValue.CIF_AXN(AddChargeCnt)
                                                                    cifValue.CIF_AXN(AddChargeCnt) = sValue
                                                                End If
                                                        End Select
                                                    ElseIf IsNumeric(sField.Substring(1, 1)) Then
                                                        Select Case sField.Substring(2, 1)
                                                            Case "="
                                                                sValue = IIf(sValue.Length > 0, sValue, "0.00")
                                                                AddChargeCnt = CInt(sField.Substring(1, 1))
                                                                ReDim Preserve cifValue.CIF_AX(AddChargeCnt)
                                                                ReDim Preserve cifValue.CIF_AXN(AddChargeCnt)
                                                                totalAdditionalCharge += CDbl(sValue)
                                                                cifValue.CIF_AX(AddChargeCnt) = sValue
                                                            Case "N"
                                                                ' A one-digit description is kept only while the
                                                                ' last charge number is 1 to 9. For example, "A3N="
                                                                ' read after "A12=" is ignored.
                                                                If AddChargeCnt >= 1 And AddChargeCnt <= 9 And sField.Substring(2, 1) = "N" Then
                                                                    AddChargeCnt = CInt(sField.Substring(1, 1))
                                                                    ReDim Preserve cifValue.CIF_AXN(AddChargeCnt)
                                                                    cifValue.CIF_AXN(AddChargeCnt) = sValue
                                                                End If
                                                        End Select

                                                    End If
                                            End Select
                                        Case Else
                                            Select Case sField
                                                Case "DC="
                                                    cifValue.CIF_DC = sValue
                                                Case "D1="
                                                    cifValue.CIF_D1 = sValue
                                                Case "D2="
                                                    ' D2 starts CIF_D234 and D3 and D4 append to it, so
                                                    ' the joined address holds the lines in file order.
                                                    cifValue.CIF_DX(0) = sValue
                                                    cifValue.CIF_D234 = sValue
                                                Case "D3="
                                                    cifValue.CIF_DX(1) = sValue
                                                    cifValue.CIF_D234 &= vbNewLine & sValue
                                                Case "D4="
                                                    cifValue.CIF_DX(2) = sValue
                                                    cifValue.CIF_D234 &= vbNewLine & sValue
                                                Case "D5="
                                                    cifValue.CIF_D5 = sValue
                                                Case "D6="
                                                    cifValue.CIF_D6 = sValue
                                                Case "D7="
                                                    cifValue.CIF_D7 = sValue
                                                Case "D8="
                                                    cifValue.CIF_D8 = sValue
                                                Case "D9="
                                                    cifValue.CIF_D9 = sValue
                                                Case "DP="
                                                    cifValue.CIF_DP = sValue
                                                Case "DF="
                                                    cifValue.CIF_DF = sValue
                                                Case "PC="
                                                    cifValue.CIF_PC = sValue
                                                Case "P1="
                                                    cifValue.CIF_P1 = sValue
                                                Case "P2="
                                                    ' P2 to P4 fill the ship address the same way D2 to
                                                    ' D4 fill the sold address.
                                                    cifValue.CIF_PX(0) = sValue
                                                    cifValue.CIF_P234 = sValue
                                                Case "P3="
                                                    cifValue.CIF_PX(1) = sValue
                                                    cifValue.CIF_P234 &= vbNewLine & sValue
                                                Case "P4="
                                                    cifValue.CIF_PX(2) = sValue
                                                    cifValue.CIF_P234 &= vbNewLine & sValue
                                                Case "P5="
                                                    cifValue.CIF_P5 = sValue
                                                Case "P6="
                                                    cifValue.CIF_P6 = sValue
                                                Case "P7="
                                                    cifValue.CIF_P7 = sValue
                                                Case "P8="
                                                    cifValue.CIF_P8 = sValue
                                                Case "P9="
                                                    cifValue.CIF_P9 = sValue
                                                Case "PP="
                                                    cifValue.CIF_PP = sValue
                                                Case "PF="
                                                    cifValue.CIF_PF = sValue
                                                Case "CO="
                                                    cifValue.CIF_CO = sValue
                                                Case "PA="
                                                    cifValue.CIF_PA = sValue
                                                Case "OT="
                                                    cifValue.CIF_OT = sValue
                                                Case "DB="
                                                    cifValue.CIF_DB = sValue
                                                Case "AB="
                                                    cifValue.CIF_AB = sValue
                                                Case "CP="
                                                    cifValue.CIF_CP = sValue
                                                Case "PT="
                                                    cifValue.CIF_PT = sValue
                                                Case "PR="
                                                    cifValue.CIF_PR = sValue
                                                Case "RD="
                                                    Dim sYear As String
                                                    Dim sMonth As String
                                                    Dim sDay As String
                                                    ' The first four characters become the year, the
                                                    ' next two the month and the next two the day,
                                                    ' stored as month-day-year with hyphens. A value
                                                    ' shorter than eight characters throws.
                                                    sYear = sValue.Substring(0, 4)
                                                    sMonth = sValue.Substring(4, 2)
                                                    sDay = sValue.Substring(6, 2)
                                                    cifValue.CIF_RD = sMonth & "-" & sDay & "-" & sYear
                                                Case "RI="
                                                    Dim sYear As String
                                                    Dim sMonth As String
                                                    Dim sDay As String
                                                    ' The install date uses the same slicing and output
                                                    ' order as the ship date.
                                                    sYear = sValue.Substring(0, 4)
                                                    sMonth = sValue.Substring(4, 2)
                                                    sDay = sValue.Substring(6, 2)
                                                    cifValue.CIF_RI = sMonth & "-" & sDay & "-" & sYear
                                                Case "TN="
                                                    If sValue = "" Then
                                                        cifValue.CIF_TN = sValue
                                                    Else
                                                        cifValue.CIF_TN = cifValue.CIF_TN & sValue & " "
                                                    End If
                                                Case "SN="
                                                    cifValue.CIF_SN = cifValue.CIF_SN & sValue & " "
                                            End Select

                                    End Select

                                End If
                            End If
                        End If
                    End While
                    ' The running sum is stored as text from Double.ToString, so its format
                    ' follows the current culture. This happens only when a header was found.
                    cSif.SifTotal.Sif_TotalAdd = totalAdditionalCharge.ToString
                    If AddChargeCnt > 0 Then
                        ' The listing starts at index 1, so a charge keyed 0 is never listed. Zero
                        ' charges are left out, but AX_X and AXN_X grow together, so line n of one
                        ' matches line n of the other; a charge with no description line gets an
                        ' empty one. For charges 1=10.00, 2=0.00 and 3=5, the list shows two lines,
                        ' for charges 1 and 3.
                        For fld = 1 To AddChargeCnt
                            sTemp = cifValue.CIF_AX(fld)
                            ' A charge number that was never given leaves Nothing in its slot.
                            ' That converts to 0 and is skipped like a zero charge.
                            dTemp = CDbl(sTemp)
                            If sTemp <> "" And dTemp <> 0 Then
                                ' The symbol is put in front of the raw text, so "5" is listed as
                                ' the symbol plus "5" and not as a formatted amount.
                                sTemp = currencySymbol & sTemp
                                If cifValue.CIF_AX_X = "" Then
                                    cifValue.CIF_AX_X = sTemp
                                    cifValue.CIF_AXN_X = cifValue.CIF_AXN(fld)
                                Else
                                    cifValue.CIF_AX_X = cifValue.CIF_AX_X & vbNewLine & sTemp
                                    cifValue.CIF_AXN_X = cifValue.CIF_AXN_X & vbNewLine & cifValue.CIF_AXN(fld)
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Any exception in the parse is shown with its message and full text. Fields set
                ' before the failure are kept, and LoadCIF returns normally.
                MsgBox(ex.Message & vbCr & ex.ToString, MsgBoxStyle.Information, "Load CIF error")
            Finally
                ' Closes the reader on every path through the Try, including the empty-file exit.
                oCifRead.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Scans the file with its own reader for a header line and closes that reader before returning
    ''' on either path.
    ''' </summary>
    Private Function CheckVersion4(ByVal sCIFFile As String) As Boolean
        Dim oCifRead As System.IO.StreamReader
        Dim line As String
        oCifRead = New StreamReader(sCIFFile)
        While oCifRead.Peek <> -1
            line = oCifRead.ReadLine
            ' UCase of a literal that is already upper case changes nothing, so the match is
            ' case-sensitive after trimming: "[cif v4]" does not match.
            If line.Trim = UCase("[CIF V4]") Then
                oCifRead.Close()
                Return True
            End If
        End While
        ' When no header is found the function ends without a Return and so gives False, the
        ' default Boolean.
        oCifRead.Close()
    End Function


End Class
