' Reads a sif text file, made of lines that each start with a three-character key such as "PN=",
' into an array of part records plus header and total structures. It then derives display strings
' and money figures from what it read. LoadSifInfo drives the whole path: it parses every line,
' then builds aligned option columns, a sorted and de-duplicated list of every option code in the
' file, and option price sums, and finally calls CalculateTotalValue. SortOptions,
' SortRemoveDuplicates and RemoveDups pass their results through the shared SortedOptionArray and
' SortedOptionDescrArray fields, so each sort call overwrites what the previous one left there.
' All values are kept as strings and converted on use, which relies on Option Strict Off.
Option Strict Off
Option Explicit On
Imports System.Drawing

Public Class clsSifFile

    ''' <summary>
    ''' One part line of the file. Scalar fields hold the text read after each key. SIF_ON, SIF_OD,
    ''' SIF_OG, SIF_OL, SIF_AN and SIF_AD are parallel arrays indexed 0 to SifOptionCnt, so slot k
    ''' of each belongs to the same option.
    ''' </summary>
    Public Structure SifInfo
        ''' <summary>
        ''' Upper bound of this record's option arrays. It is set to -1 when the record is created,
        ''' meaning no option slots yet, and each ON= or AN= line raises it by one.
        ''' </summary>
        Dim SifOptionCnt As Integer

        ''' <summary>
        ''' One-based position of the record in file order, always the SifValue index plus one, so
        ''' the third PN= record gets 3.
        ''' </summary>
        Dim SIF_Item As Integer
        Dim SIF_Opt_ID As Integer
        Dim SIF_Record As String
        Dim SIF_PN As String
        Dim SIF_PC As String
        Dim SIF_WT As String
        Dim SIF_WTE As String
        Dim SIF_VO As String
        Dim SIF_VOE As String
        Dim SIF_T1 As String
        Dim SIF_T2 As String
        Dim SIF_T3 As String
        Dim SIF_T4 As String
        Dim SIF_T5 As String
        Dim SIF_PD As String
        Dim SIF_PE As String
        Dim SIF_MD As String
        Dim SIF_ED As String
        Dim SIF_MC As String
        Dim SIF_QT As String
        Dim SIF_QC As String
        Dim SIF_PL As String
        Dim SIF_LL As String
        Dim SIF_TK As String
        Dim SIF_KW As String
        Dim SIF_PLE As String
        Dim SIF_DISC As String
        Dim SIF_DISCE As String
        Dim SIF_PZ As String
        Dim SIF_SM As String
        Dim SIF_SP As String
        Dim SIF_SPE As String
        Dim SIF_PP As String
        Dim SIF_BP As String
        Dim SIF_BPE As String
        Dim SIF_TA As String
        ''' <summary>
        ''' Grown together with SIF_ON and the other option arrays on every ON= and AN= line, so the
        ''' same index addresses one option in all six arrays.
        ''' </summary>
        Dim SIF_AN() As String
        Dim SIF_AD() As String
        ''' <summary>
        ''' The _H fields join the values of one key with ", " and the _V fields join them with a
        ''' line break, both in file order and both built while the file is parsed.
        ''' </summary>
        Dim SIF_AN_H As String
        Dim SIF_AD_H As String
        Dim SIF_AN_V As String
        Dim SIF_AD_V As String
        Dim SIF_ON() As String
        Dim SIF_OD() As String
        Dim SIF_OG() As String
        ''' <summary>
        ''' Option list prices as numbers. Text that fails the number check is stored as 0, and
        ''' SIF_OL_Sum adds up every slot of the record after parsing.
        ''' </summary>
        Dim SIF_OL() As Double
        Dim SIF_OL_Sum As Double
        Dim SIF_ON_H As String
        Dim SIF_OD_H As String
        Dim SIF_OG_H As String
        Dim SIF_OL_V As String
        Dim SIF_OG_V As String
        Dim SIF_ON_V As String
        Dim SIF_OD_V As String
        ''' <summary>
        ''' One padded line per option slot that has a code or a description, built after parsing so
        ''' that every record uses the same column widths.
        ''' </summary>
        Dim SIF_ON_OD_V As String
        Dim SIF_IM As String
        Dim sif_image As Image
        Dim SIF_CM As String
        Dim SIF_MP As String
        Dim SIF_MG As String
        Dim SIF_MGE As String
        Dim SIF_CG As String
        Dim SIF_SN As String
        Dim SIF_NE As String
        Dim SIF_NL As String
        ''' <summary>
        ''' Integer field fed from the TC= text by implicit conversion; text that fails the number
        ''' check, or an empty value, gives 0.
        ''' </summary>
        Dim SIF_TC As Integer
        Dim SIF_EC As String
        Dim SIF_DE As String
    End Structure

    ''' <summary>
    ''' TL=, TP=, TS=, TW= and TV= lines fill the first five fields. CalculateTotalValue derives the
    ''' margin, discount and percent fields from them, UnSortedTotalOptions fills SIF_TotalONs and
    ''' SIF_TotalODs, and LoadSifInfo fills SIF_TotalOLs.
    ''' </summary>
    Public Structure SifTotalInfo
        Dim SIF_TotalWT As String
        Dim SIF_TotalVO As String
        Dim SIF_TotalTL As String
        Dim SIF_TotalTS As String
        Dim SIF_TotalTP As String
        Dim SIF_TotalSM As String
        Dim SIF_TotalPP As String
        Dim SIF_TotalMG As String
        Dim SIF_TotalMP As String
        Dim SIF_TotalDisc As String
        Dim Sif_TotalAdd As String
        Dim SIF_TotalONs As String
        Dim SIF_TotalODs As String
        Dim SIF_TotalOLs As String
        Dim SIF_SubTotalONs As String
        Dim SIF_SubTotalODs As String
    End Structure

    ''' <summary>
    ''' ST=, DT= and TM= lines fill the title, date and time. The company name comes from the ini
    ''' file, the path is set in the constructor, and SIF_SF is taken from the file-name helper at
    ''' load time.
    ''' </summary>
    Public Structure SifHeaderInfo
        Dim SIF_SF As String
        Dim SIF_ST As String
        Dim SIF_DT As String
        Dim SIF_TM As String
        Dim SIF_CNM As String
        Dim SIF_FP As String
    End Structure

    Dim sifOptionSubTotal() As String
    Dim sifOptionDescrSubTotal() As String
    Dim CurrentSubtotalRec As Integer
    ''' <summary>
    ''' Scratch output of the sort helpers: SortRemoveDuplicates leaves the sorted, de-duplicated
    ''' codes here with each description at the same index, and every caller reads them right after
    ''' the call before another sort replaces them.
    ''' </summary>
    Private SortedOptionArray() As String
    Private SortedOptionDescrArray() As String

    ''' <summary>
    ''' One element per non-SUBTOTAL PN= line, in file order; the array is grown by one on each such
    ''' line.
    ''' </summary>
    Public SifValue() As SifInfo
    Public SifTotal As SifTotalInfo
    Public SifHeader As SifHeaderInfo

    ''' <summary>
    ''' Upper index of SifValue after a load, not a count: a file with three parts gives 2, and a
    ''' file with no parts gives -1.
    ''' </summary>
    Public SifRecords As Integer
    ''' <summary>
    ''' Raised once for each PN=SUBTOTAL line; LoadSifInfo adds to it without resetting it first.
    ''' </summary>
    Public sifSubTotalCount As Integer
    ''' <summary>
    ''' Upper index of the file-wide option list: -1 before the first ON= or AN= line, then raised
    ''' by one on each of those lines across all records.
    ''' </summary>
    Public SifTotalOptionCnt As Integer

    ''' <summary>
    ''' Label strings, one per field, named with the same suffixes as the SifInfo, SifTotalInfo and
    ''' SifHeaderInfo members they go with.
    ''' </summary>
    Public SIF_Item As String = "Line_Number"
    Public SIF_Record As String = "Record_Number"
    Public SIF_PN As String = "Part_Number"
    Public SIF_PD As String = "Part_Description"
    Public SIF_EC As String = "Enterprise_Code"
    Public SIF_DE As String = "Enterprise_Description"
    Public SIF_MC As String = "Manufacturer_Code"
    Public SIF_QT As String = "Quantity"
    Public SIF_CG As String = "Generic_Code"
    Public SIF_CM As String = "CompletePicPath"
    Public SIF_WT As String = "Weight"
    Public SIF_VO As String = "Volume"
    Public SIF_VOE As String = "Extended_Volume"
    Public SIF_WTE As String = "Extended_Weight"
    Public SIF_QC As String = "Carton"
    Public SIF_T1 As String = "Tag_1"
    Public SIF_T2 As String = "Tag_2"
    Public SIF_T3 As String = "Tag_3"
    Public SIF_T4 As String = "Tag_4"
    Public SIF_T5 As String = "Tag_5"
    Public SIF_SN As String = "Special_Number"
    Public SIF_NL As String = "SIF_Note"
    Public SIF_NE As String = "Report_Note"
    Public SIF_TC As String = "Table_of_Contents"
    Public SIF_PE As String = "Extended_Description"
    Public SIF_MD As String = "Model_Description"
    Public SIF_ED As String = "Expanded_Description"
    Public SIF_TA As String = "Taxable"
    Public SIF_PC As String = "Part_Classification"
    Public SIF_KW As String = "KeyNumber"
    Public SIF_AN As String = "Option_Note"
    Public SIF_AD As String = "Option_Note_Description"

    Public SIF_ON As String = "Option_Code"
    Public SIF_OD As String = "Option_Description"
    Public SIF_OG As String = "Option_Group"
    Public SIF_OL As String = "Option_List_Price"
    Public SIF_OL_Sum As String = "Option_List_Price_SUM"
    Public SIF_ON_OD As String = "Option_Code_and_Description"
    Public SIF_IM As String = "ImageFile"

    Public SIF_LL As String = "LockedListPrice"
    Public SIF_TK As String = "TypePath"
    Public SIF_PL As String = "List_Price"
    Public SIF_DISC As String = "Customer_Discount"
    Public SIF_PZ As String = "Price_Zone"
    Public SIF_SM As String = "Sell_Percent"
    Public SIF_SP As String = "Sell_Price"
    Public SIF_PP As String = "Purchase_Percent"
    Public SIF_BP As String = "Purchase_Price"
    Public SIF_MP As String = "Margin_Percent"
    Public SIF_MG As String = "Margin_Dollars"
    Public SIF_PLE As String = "Extended_List_Price"
    Public SIF_MGE As String = "Extended_Margin_Dollars"
    Public SIF_BPE As String = "Extended_Purchase_Price"
    Public SIF_DISCE As String = "Extended_Customer_Discount"
    Public SIF_SPE As String = "Extended_Sell_Price"

    Public SIF_TotalWT As String = "Total_Weight"
    Public SIF_TotalVO As String = "Total_Volume"
    Public SIF_TotalTL As String = "Total_List_Price"
    Public SIF_TotalTS As String = "Total_Sell_Price"
    Public SIF_TotalTS_Order As String = "Total_Sell_Order_Price"
    Public Sif_TotalTP_Order As String = "Total_Purchase_Order_Price"
    Public SIF_TotalTP As String = "Total_Purchase_Price"
    Public SIF_TotalSM As String = "Total_Sell_Percent"
    Public SIF_TotalPP As String = "Total_Purchase_Percent"
    Public SIF_TotalMG As String = "Total_Margin"
    Public SIF_TotalMP As String = "Total_Margin_Percent"
    Public SIF_TotalDisc As String = "Total_Sell_Discount"
    Public SIF_TotalAdd As String = "Total_Additional_Charges"

    Public SIF_TotalOptions As String = "Total_Options"
    Public SIF_TotalOptionDescr As String = "Total_Option_Descr"
    Public SIF_TotalOptionListPrice As String = "Total_Option_ListPrice"

    Public SIF_SF As String = "SPCFileName"
    Public SIF_ST As String = "File_Title"
    Public SIF_DT As String = "Saved_Date"
    Public SIF_TM As String = "Saved_Time"
    Public SIF_CNM As String = "Company_Name"
    Public SIF_FP As String = "File_Path"

    '************Field width for sif file display******************
    Public FW_PN As Integer = 100
    Public FW_PD As Integer = 255
    Public FW_PE As Integer = 255
    Public FW_ED As Integer = 255

    Public FW_T1 As Integer = 25
    Public FW_T2 As Integer = 25
    Public FW_T3 As Integer = 25
    Public FW_T4 As Integer = 25
    Public FW_T5 As Integer = 25
    Public FW_MC As Integer = 8
    Public FW_QT As Integer = 10
    Public FW_WT As Integer = 10
    Public FW_VO As Integer = 10

    Public FW_PL As Integer = 30
    Public FW_LL As Integer = 1
    Public FW_SP As Integer = 30
    Public FW_BP As Integer = 30
    Public FW_SM As Integer = 30
    Public FW_PP As Integer = 30

    Public FW_MD As Integer = 60
    Public FW_PZ As Integer = 1

    Public FW_TA As Integer = 5
    Public FW_CM As Integer = 255
    Public FW_IM As Integer = 255
    Public FW_image As Integer = 255

    Public FW_PC As Integer = 255
    Public FW_CG As Integer = 100
    Public FW_TK As Integer = 255
    Public FW_TC As Integer = 20
    Public FW_EC As Integer = 20
    Public FW_DE As Integer = 255
    Public FW_SN As Integer = 30
    Public FW_NL As Integer = 40
    Public FW_NE As Integer = 255
    Public FW_ON As Integer = 100
    Public FW_ON_H As Integer = 255
    Public FW_OD As Integer = 100
    Public FW_OD_H As Integer = 255
    Public FW_OG As Integer = 100
    Public FW_OG_H As Integer = 255
    Public FW_OL As Integer = 20

    Public FW_ON_OD As Integer = 255
    Public FW_KW As Integer = 255
    Public FW_AN As Integer = 255
    Public FW_AN_H As Integer = 255
    Public FW_AD As Integer = 255
    Public FW_AD_H As Integer = 255

    Public FW_OD_V As Integer = 35
    Public FW_ON_V As Integer = 35
    Public FW_OG_V As Integer = 35
    ''' <summary>
    ''' Declared with Dim, so unlike its neighbours this width is private to the class.
    ''' </summary>
    Dim FW_OL_V As Integer = 35
    Public FW_AN_V As Integer = 35
    Public FW_AD_V As Integer = 35

    Public FW_QC As Integer = 35
    Public FW_DP As Integer = 35
    Public FW_SD As Integer = 35
    Public FW_MP As Integer = 35
    Public FW_MG As Integer = 35
    Public FW_REC As Integer = 10

    Public FW_DISC As Integer = 35
    Public FW_WTE As Integer = 35
    Public FW_VOE As Integer = 35
    Public FW_SPE As Integer = 35
    Public FW_BPE As Integer = 35
    Public FW_PLE As Integer = 35
    Public FW_SDE As Integer = 35
    Public FW_MGE As Integer = 35
    Public FW_DISCE As Integer = 35

    Public FW_SF As Integer = 255
    Public FW_ST As Integer = 55
    Public FW_DT As Integer = 50
    Public FW_TM As Integer = 50
    Public FW_CNM As Integer = 255
    Public FW_FP As Integer = 255

    ''' <summary>
    ''' SifRecords starts at 0 here, but LoadSifInfo replaces it with the last record index. The
    ''' header path comes from the module-level strActiveSifPath at construction time.
    ''' </summary>
    Public Sub New()
        SifRecords = 0
        SifHeader.SIF_FP = strActiveSifPath
    End Sub

    ''' <summary>
    ''' load the target sif file into memory
    ''' </summary>
    Public Function LoadSifInfo(ByVal sFileName As String) As Boolean
        Dim FSif As IO.StreamReader
        Dim sKey As String
        Dim sValue As String = ""
        Dim sReadLine As String = ""

        ' Index of the record that field lines are written into; it stays -1 until the first
        ' non-SUBTOTAL PN= line creates record 0.
        Dim rec As Integer = -1

        Dim inSubtotal As Boolean = False

        Dim i As Integer = -1

        ' Every option slot of the whole file in file order, codes and descriptions side by side,
        ' used afterwards to build the file-wide sorted option list.
        Dim total_order_ON() As String
        Dim total_order_OD() As String

        'Check sif file exist
        If System.IO.File.Exists(sFileName) Then
            'Open the sif file for reading
            FSif = New IO.StreamReader(sFileName)
            ''''''''  INITIALIZE VARIABLES    '''''''''''''
            sKey = ""
            ' The header is filled before the file is read, so a load that stops early still has
            ' the company name and file name set.
            SifHeader.SIF_CNM = cIniFile.GetString("User Preferences", "Company Name", "")
            ' Reset so that the file-wide option index starts again at 0 for this file.
            SifTotalOptionCnt = -1
            Dim OFile As New clsFile
            SifHeader.SIF_SF = OFile.FileName(strSifName)
            Try
                ' Peek returns -1 at the end of the stream, so the loop reads every line,
                ' including a last line with no line break.
                While FSif.Peek <> -1
                    sReadLine = FSif.ReadLine()
                    ' Splits each line into a key and a value. For "pn= ab-12 " the key becomes
                    ' "PN=" and the value "ab-12": the key is upper-cased, so keys match in any
                    ' case, while the value is only trimmed of outer spaces.
                    If sReadLine.Length > 2 Then
                        sValue = Trim(sReadLine.Substring(3))
                        sKey = UCase(sReadLine.Substring(0, 3))
                    Else
                        ' A line too short for a key is skipped, not taken as the line before.
                        sKey = ""
                    End If
                    Select Case sKey
                        Case "ST="
                            SifHeader.SIF_ST = sValue
                        Case "DT="
                            SifHeader.SIF_DT = sValue
                        Case "TM="
                            SifHeader.SIF_TM = sValue
                        Case "PN="
                            ' A SUBTOTAL part does not create a record. inSubtotal makes every part
                            ' field up to the next PN= line be skipped, while total lines (TL=,
                            ' TP= and the like) are still read.
                            If sValue = "SUBTOTAL" Then
                                sifSubTotalCount += 1
                                inSubtotal = True
                            Else
                                inSubtotal = False
                                ' The first real part moves rec from -1 to 0, and ReDim Preserve
                                ' grows SifValue to rec + 1 elements while keeping the earlier
                                ' records.
                                rec += 1
                                ReDim Preserve SifValue(rec)
                                SifValue(rec).SIF_PN = UCase(sValue)
                                SifValue(rec).SIF_Item = rec + 1
                                ' Gives the new record an empty option list, which the OD=, AD=,
                                ' OG= and OL= guards and the later loops test for.
                                SifValue(rec).SifOptionCnt = -1
                            End If
                        Case "SN="
                            ' GoTo nextrec jumps to the end of the loop body, so the line is
                            ' dropped and the next line is read.
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_SN = sValue
                        Case "NE="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_NE = sValue
                        Case "NL="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_NL = sValue
                        Case "TC="
                            If inSubtotal = True Then GoTo nextrec
                            ' TC= is checked without a message: a bad or empty value becomes 0 and
                            ' loading goes on.
                            If sValue <> "" Then
                                If CheckNumberValue(sKey, sValue, rec, False) = False Then
                                    SifValue(rec).SIF_TC = 0
                                Else
                                    SifValue(rec).SIF_TC = sValue
                                End If
                            Else
                                SifValue(rec).SIF_TC = 0
                            End If
                        Case "EC="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_EC = sValue
                        Case "DE="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_DE = sValue
                        Case "RN="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_Record = sValue
                        Case "PC="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_PC = sValue
                        Case "WT="
                            If inSubtotal = True Then GoTo nextrec
                            ' An empty weight becomes "0.00" so that CalculateTotalValue can
                            ' convert it with CDec.
                            SifValue(rec).SIF_WT = IIf(sValue <> "", sValue, "0.00")
                        Case "VO="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_VO = IIf(sValue <> "", sValue, "0.00")
                        Case "T1=" ' read SIF 2
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T1 = sValue
                        ' TG= writes the same field as T1=, and GC= the same field as T2=, so when
                        ' both keys of a pair appear the later line wins.
                        Case "TG=" 'Read SIF 4
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T1 = sValue
                        Case "T2=" 'Read SIF 2
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T2 = sValue
                        Case "GC=" ' Read SIF 4
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T2 = sValue
                        Case "T3="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T3 = sValue
                        Case "T4="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T4 = sValue
                        Case "T5="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_T5 = sValue
                        Case "PD="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_PD = sValue
                        Case "PE="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_PE = sValue
                        Case "MD="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_MD = sValue
                        Case "ED="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_ED = sValue
                        Case "MC="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_MC = sValue
                        Case "QT="
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                ' A bad quantity shows a message and ends the load with False.
                                ' Returning inside Try still runs Finally, so the reader is
                                ' closed, but SifRecords, the option columns and the totals are
                                ' not computed for this file.
                                If CheckNumberValue(sKey, sValue, rec) = False Then
                                    Return False
                                Else
                                    SifValue(rec).SIF_QT = sValue
                                End If
                            Else
                                SifValue(rec).SIF_QT = "0"
                            End If
                        Case "QC="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_QC = sValue
                        Case "PL="
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                ' List price is checked without a message: a bad value is stored
                                ' as "0" and loading goes on.
                                If CheckNumberValue(sKey, sValue, rec, False) = False Then
                                    SifValue(rec).SIF_PL = "0"
                                    ' Continue While starts the next line directly; it ends up in
                                    ' the same place as reaching nextrec.
                                    Continue While
                                Else
                                    SifValue(rec).SIF_PL = sValue
                                End If
                            Else
                                SifValue(rec).SIF_PL = "0"
                            End If
                        Case "LL="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_LL = sValue
                        Case "TK="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_TK = sValue
                        Case "KW="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_KW = sValue
                        Case "PZ="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_PZ = sValue
                        Case "S-="
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                ' S-=, SP=, P%=, BP= and DD= are strict: a bad value is set to
                                ' "0", a message names the record and key, and the load returns
                                ' False. An empty value only becomes "0".
                                If CheckNumberValue(sKey, sValue, rec) = False Then
                                    SifValue(rec).SIF_SM = "0"
                                    Return False
                                Else
                                    SifValue(rec).SIF_SM = sValue
                                End If
                            Else
                                SifValue(rec).SIF_SM = "0"
                            End If
                        Case "SP=" 'read sif 4
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                If CheckNumberValue(sKey, sValue, rec) = False Then
                                    SifValue(rec).SIF_SP = "0"
                                    Return False
                                Else
                                    SifValue(rec).SIF_SP = sValue
                                End If
                            Else
                                SifValue(rec).SIF_SP = "0"
                            End If
                        Case "P%="
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                If CheckNumberValue(sKey, sValue, rec) = False Then
                                    SifValue(rec).SIF_PP = "0"
                                    Return False
                                Else
                                    SifValue(rec).SIF_PP = sValue
                                End If
                            Else
                                SifValue(rec).SIF_PP = "0"
                            End If
                        Case "BP=" 'read sif 2
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                If CheckNumberValue(sKey, sValue, rec) = False Then
                                    SifValue(rec).SIF_BP = "0"
                                    Return False
                                Else
                                    SifValue(rec).SIF_BP = sValue
                                End If
                            Else
                                SifValue(rec).SIF_BP = "0"
                            End If
                        Case "DD="
                            If inSubtotal = True Then GoTo nextrec
                            If sValue <> "" Then
                                If CheckNumberValue(sKey, sValue, rec) = False Then
                                    SifValue(rec).SIF_DISC = "0"
                                    Return False
                                Else
                                    SifValue(rec).SIF_DISC = sValue
                                End If
                            Else
                                SifValue(rec).SIF_DISC = "0"
                            End If
                        Case "TA="
                            If inSubtotal = True Then GoTo nextrec
                            ' Only the exact value "1" gives "True"; any other text, including
                            ' "true" or an empty value, gives "False".
                            SifValue(rec).SIF_TA = IIf(sValue = "1", "True", "False")
                        Case "ON="
                            If inSubtotal = True Then GoTo nextrec
                            ' Opens a new option slot: the record's count and the file-wide count
                            ' both go up by one, so this slot's index is SifOptionCnt in the
                            ' record and SifTotalOptionCnt in the file-wide list.
                            SifValue(rec).SifOptionCnt += 1
                            SifTotalOptionCnt += 1
                            ' All six parallel arrays are grown together, so later OD=, OG=, OL=
                            ' or AD= lines can write to the same index whatever key opened the
                            ' slot.
                            ReDim Preserve SifValue(rec).SIF_ON(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_OD(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_OG(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_OL(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_AN(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_AD(SifValue(rec).SifOptionCnt)

                            ReDim Preserve total_order_ON(SifTotalOptionCnt)
                            ReDim Preserve total_order_OD(SifTotalOptionCnt)

                            SifValue(rec).SIF_ON(SifValue(rec).SifOptionCnt) = sValue
                            total_order_ON(SifTotalOptionCnt) = sValue

                            ' The first code is stored as it is and later codes are added with a
                            ' separator: codes "A1" then "B2" give "A1, B2" here and "A1" and "B2"
                            ' on separate lines in SIF_ON_V.
                            If SifValue(rec).SIF_ON_H = "" Then
                                SifValue(rec).SIF_ON_H = sValue
                            Else
                                SifValue(rec).SIF_ON_H &= ", " & sValue
                            End If
                            If SifValue(rec).SIF_ON_V = "" Then
                                SifValue(rec).SIF_ON_V = sValue
                            Else
                                SifValue(rec).SIF_ON_V &= vbCrLf & sValue
                            End If
                        Case "OD="
                            If inSubtotal = True Then GoTo nextrec
                            ' Without an open slot there is no array element at index -1, so a
                            ' description before any ON= or AN= line in the record is dropped.
                            If SifValue(rec).SifOptionCnt < 0 Then
                                GoTo nextrec
                            End If
                            SifValue(rec).SIF_OD(SifValue(rec).SifOptionCnt) = sValue
                            If SifValue(rec).SIF_OD_H = "" Then
                                SifValue(rec).SIF_OD_H = sValue
                            Else
                                SifValue(rec).SIF_OD_H &= ", " & sValue
                            End If
                            If SifValue(rec).SIF_OD_V = "" Then
                                SifValue(rec).SIF_OD_V = sValue
                            Else
                                SifValue(rec).SIF_OD_V &= vbCrLf & sValue
                            End If
                            ' Written at the file-wide index of the slot opened last, so the
                            ' description lines up with that slot's code in total_order_ON.
                            total_order_OD(SifTotalOptionCnt) = sValue
                        Case "AN="
                            If inSubtotal = True Then GoTo nextrec
                            ' AN= opens a slot just as ON= does but stores no code, so that slot's
                            ' SIF_ON entry and its file-wide code stay Nothing. The later checks
                            ' treat Nothing as empty, which keeps such slots out of the column
                            ' widths and the total option list.
                            SifValue(rec).SifOptionCnt += 1
                            SifTotalOptionCnt += 1
                            ReDim Preserve SifValue(rec).SIF_ON(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_OD(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_OG(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_OL(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_AN(SifValue(rec).SifOptionCnt)
                            ReDim Preserve SifValue(rec).SIF_AD(SifValue(rec).SifOptionCnt)

                            ReDim Preserve total_order_ON(SifTotalOptionCnt)
                            ReDim Preserve total_order_OD(SifTotalOptionCnt)

                            SifValue(rec).SIF_AN(SifValue(rec).SifOptionCnt) = sValue
                            If SifValue(rec).SIF_AN_H = "" Then
                                SifValue(rec).SIF_AN_H = sValue
                            Else
                                SifValue(rec).SIF_AN_H &= ", " & sValue
                            End If
                            If SifValue(rec).SIF_AN_V = "" Then
                                SifValue(rec).SIF_AN_V = sValue
                            Else
                                SifValue(rec).SIF_AN_V &= vbCrLf & sValue
                            End If
                        Case "AD="
                            If inSubtotal = True Then GoTo nextrec
                            If SifValue(rec).SifOptionCnt < 0 Then
                                GoTo nextrec
                            End If
                            SifValue(rec).SIF_AD(SifValue(rec).SifOptionCnt) = sValue
                            If SifValue(rec).SIF_AD_H = "" Then
                                SifValue(rec).SIF_AD_H = sValue
                            Else
                                SifValue(rec).SIF_AD_H &= ", " & sValue
                            End If
                            If SifValue(rec).SIF_AD_V = "" Then
                                SifValue(rec).SIF_AD_V = sValue
                            Else
                                SifValue(rec).SIF_AD_V &= vbCrLf & sValue
                            End If
                        Case "OG="
                            If inSubtotal = True Then GoTo nextrec
                            ' OD=, AD=, OG= and OL= are ignored until an ON= or AN= line has
                            ' opened a slot in this record.
                            If SifValue(rec).SifOptionCnt < 0 Then
                                GoTo nextrec
                            End If
                            SifValue(rec).SIF_OG(SifValue(rec).SifOptionCnt) = sValue
                            If SifValue(rec).SIF_OG_H = "" Then
                                SifValue(rec).SIF_OG_H = sValue
                            Else
                                SifValue(rec).SIF_OG_H &= ", " & sValue
                            End If
                            If SifValue(rec).SIF_OG_V = "" Then
                                SifValue(rec).SIF_OG_V = sValue
                            Else
                                SifValue(rec).SIF_OG_V &= vbCrLf & sValue
                            End If
                        Case "OL="
                            If inSubtotal = True Then GoTo nextrec
                            If SifValue(rec).SifOptionCnt < 0 Then
                                GoTo nextrec
                            End If
                            If sValue <> "" Then
                                ' The text is stored in the Double array by implicit conversion;
                                ' text that fails the number check, or an empty value, gives 0.0.
                                If CheckNumberValue(sKey, sValue, rec, False) = False Then
                                    SifValue(rec).SIF_OL(SifValue(rec).SifOptionCnt) = 0.0
                                Else
                                    SifValue(rec).SIF_OL(SifValue(rec).SifOptionCnt) = sValue
                                End If
                            Else
                                SifValue(rec).SIF_OL(SifValue(rec).SifOptionCnt) = 0.0
                            End If
                            ' The currency symbol is added only to the display text built below;
                            ' the number stored above is not affected.
                            If sValue <> "" Then sValue = currencySymbol & sValue
                            If SifValue(rec).SIF_OL_V = "" Then
                                SifValue(rec).SIF_OL_V = sValue
                            Else
                                SifValue(rec).SIF_OL_V &= vbCrLf & sValue
                            End If
                        Case "IM="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_IM = sValue
                        Case "CM="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_CM = sValue
                        Case "CG="
                            If inSubtotal = True Then GoTo nextrec
                            SifValue(rec).SIF_CG = sValue

                            'Total Area
                        Case "TL="
                            ' Total lines are read even in the subtotal state. An empty value
                            ' becomes "0.00", and a later line with the same key replaces an
                            ' earlier one.
                            SifTotal.SIF_TotalTL = IIf(sValue <> "", sValue, "0.00")
                        Case "TP="
                            SifTotal.SIF_TotalTP = IIf(sValue <> "", sValue, "0.00")
                        Case "TS="
                            SifTotal.SIF_TotalTS = IIf(sValue <> "", sValue, "0.00")
                        Case "TW="
                            SifTotal.SIF_TotalWT = IIf(sValue <> "", sValue, "0.00")
                        Case "TV="
                            SifTotal.SIF_TotalVO = IIf(sValue <> "", sValue, "0.00")
                    End Select
' Target of every GoTo above; the loop goes on to the next line from here.
nextrec:
                End While
            Catch ex As Exception
                ' After the message the method does not stop: it goes on to set SifRecords and
                ' compute the derived values from the records read so far.
                MsgBox(ex.Message & vbCr & ex.ToString, MsgBoxStyle.Information, "Load sif error")
            Finally
                FSif.Close() 'close the sif file
            End Try
            ' The last record index, not a count; with no parts it is -1 and every following For
            ' loop runs zero times.
            SifRecords = rec

            '=== Calculate ON OD field width ====='
            Dim maxONLen As Integer
            Dim f_end As Integer
            Dim ONLen As Integer
            Dim ODLen As Integer
            Dim maxODLen As Integer

            ' Padding added after the longest code and the longest description, so the two columns
            ' stay at least five spaces apart.
            Dim SPC As Integer = 5
            f_end = SifRecords
            maxONLen = 0
            maxODLen = 0
            Dim ONStr As String
            Dim ODStr As String
            Dim format_ONOD As String
            ' Finds the longest option code over every slot of every record; empty and Nothing
            ' codes are skipped.
            For i = 0 To f_end
                If SifValue(i).SifOptionCnt >= 0 Then
                    For j = 0 To SifValue(i).SifOptionCnt
                        ONStr = SifValue(i).SIF_ON(j)
                        If ONStr <> "" Then
                            ONLen = ONStr.Length
                            If ONLen > maxONLen Then maxONLen = ONLen
                        End If
                    Next j
                End If
            Next i
            maxODLen = 0
            ODLen = 0
            For i = 0 To f_end
                If SifValue(i).SifOptionCnt >= 0 Then
                    For j = 0 To SifValue(i).SifOptionCnt
                        ODStr = SifValue(i).SIF_OD(j)
                        If ODStr <> "" Then
                            ODLen = ODStr.Length
                            If ODLen > maxODLen Then maxODLen = ODLen
                        End If
                    Next j
                End If
            Next i

            ' With a longest code of 6 and a longest description of 20 characters, the format
            ' becomes "{0,-11}{1,-25}", which left-aligns the code in 11 characters and the
            ' description in 25.
            Dim grp1 As String = "{0,-" & (maxONLen + SPC).ToString & "}"
            Dim grp2 As String = "{1,-" & (maxODLen + SPC).ToString & "}"
            format_ONOD = grp1 & grp2
            For i = 0 To f_end
                If SifValue(i).SifOptionCnt >= 0 Then
                    For j = 0 To SifValue(i).SifOptionCnt
                        Dim string_ONOD As String = String.Format(format_ONOD, SifValue(i).SIF_ON(j), SifValue(i).SIF_OD(j))
                        ' Slots with neither a code nor a description, such as an AN= slot without
                        ' an OD= line, add no line.
                        If SifValue(i).SIF_ON(j) <> "" Or SifValue(i).SIF_OD(j) <> "" Then
                            If SifValue(i).SIF_ON_OD_V = "" Then
                                SifValue(i).SIF_ON_OD_V = string_ONOD
                            Else
                                SifValue(i).SIF_ON_OD_V &= vbCrLf & string_ONOD
                            End If
                        End If
                    Next
                End If
            Next

            ' Runs only when at least one ON= or AN= line was read, because total_order_ON stays
            ' unallocated otherwise.
            If SifTotalOptionCnt >= 0 Then
                If total_order_ON.Length > 0 Then
                    ' Adds one more element, left as Nothing; the sort helpers turn it into a
                    ' single space, and UnSortedTotalOptions drops it because its trimmed code is
                    ' empty.
                    ReDim Preserve total_order_ON(SifTotalOptionCnt + 1)
                    ReDim Preserve total_order_OD(SifTotalOptionCnt + 1)
                    UnSortedTotalOptions(total_order_ON, total_order_OD)

                    ' Adds every option list price of every record into one figure, while each
                    ' record also gets its own sum in SIF_OL_Sum.
                    Dim sumTot As Double
                    For i = 0 To f_end
                        If SifValue(i).SifOptionCnt >= 0 Then
                            For j = 0 To SifValue(i).SifOptionCnt
                                sumTot += SifValue(i).SIF_OL(j)
                                SifValue(i).SIF_OL_Sum += SifValue(i).SIF_OL(j)
                            Next
                        End If
                    Next
                    ' The Double sum is stored in a string field by implicit conversion;
                    ' SIF_TotalOLs is set only inside this block, when the file has options.
                    SifTotal.SIF_TotalOLs = sumTot
                End If
            End If
            ' Uses the last record index so that the per-record loops cover exactly the records
            ' loaded.
            CalculateTotalValue(f_end)
            LoadSifInfo = True
        Else
            LoadSifInfo = False
        End If
    End Function

    ''' <summary>
    ''' Record number value validation 
    ''' </summary>
    Private Function CheckNumberValue(ByVal sKey As String, ByVal sValue As String, ByVal r As Integer, Optional ByVal msg As Boolean = True) As Boolean
        Dim bNum As Boolean = False

        ' A value passes only if IsNumeric accepts it and its last character is also numeric, so
        ' "12.50" passes while "12." fails on its final point. An empty value fails IsNumeric
        ' first, and AndAlso then skips the Substring call.
        If IsNumeric(sValue) AndAlso IsNumeric((sValue.Substring(sValue.Length - 1, 1))) Then bNum = True


        If bNum = False Then
            If msg = True Then
                Beep()
                ' The record number shown is r + 1, the same one-based number stored in SIF_Item.
                MsgBox("Sif file record " & (r + 1).ToString & ", " & sKey & sValue & ", has incorrect format." _
                       & vbCr & "Please exit SpecPrint and correct the error.", MsgBoxStyle.Critical, "Incorrect Data Format")
            End If
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub CalculateTotalValue(ByVal records As Integer)
        Dim i As Integer
        Dim qty As Double

        'Calculate the value for each record
        For i = 0 To records
            ' Margin per unit is the sell price less the purchase price; when the sell price is 0
            ' or less, the margin percent is set to 100 and the division is skipped.
            SifValue(i).SIF_MG = CDec(SifValue(i).SIF_SP) - CDec(SifValue(i).SIF_BP)
            If CDec(SifValue(i).SIF_SP) > 0 Then
                ' With SP 200 and BP 150 the margin is 50 and the margin percent 50 / 200 * 100 =
                ' 25.
                SifValue(i).SIF_MP = CDec(SifValue(i).SIF_MG) / CDec(SifValue(i).SIF_SP) * 100
            Else
                SifValue(i).SIF_MP = 100
            End If
        Next

        For i = 0 To records
            'Calculate the extende area
            qty = Convert.ToDouble(SifValue(i).SIF_QT)
            ' Each extended figure is the unit figure times the quantity: PL 100, SP 80, BP 60 and
            ' QT 3 give 300, 240 and 180, and an extended margin of 240 - 180 = 60.
            SifValue(i).SIF_PLE = CDec(SifValue(i).SIF_PL) * qty
            SifValue(i).SIF_SPE = CDec(SifValue(i).SIF_SP) * qty
            If SifValue(i).SIF_BP = "" Then SifValue(i).SIF_BP = "0.00"
            SifValue(i).SIF_BPE = CDec(SifValue(i).SIF_BP) * qty
            SifValue(i).SIF_MGE = CDec(SifValue(i).SIF_SPE) - SifValue(i).SIF_BPE
            SifValue(i).SIF_WTE = CDec(SifValue(i).SIF_WT) * qty
            SifValue(i).SIF_VOE = CDec(SifValue(i).SIF_VO) * qty
            ' When the record had no DD= line, the discount is worked out as list price less sell
            ' price: PL 100 and SP 80 give 20, and with QT 3 an extended discount of 60. A DD=
            ' line with an empty value stores "0", so no derived discount is used in that case.
            If SifValue(i).SIF_DISC = "" Then
                SifValue(i).SIF_DISC = (CDbl(SifValue(i).SIF_PL) - CDbl(SifValue(i).SIF_SP)).ToString
            End If
            SifValue(i).SIF_DISCE = CDec(SifValue(i).SIF_DISC) * qty

        Next

        ' File totals come from the TL=, TS= and TP= lines, not from the records: TL 1000, TS 800
        ' and TP 600 give margin 200, discount 200, margin percent 25, sell percent 20 and
        ' purchase percent 40.
        SifTotal.SIF_TotalMG = CDbl(SifTotal.SIF_TotalTS) - CDbl(SifTotal.SIF_TotalTP)
        SifTotal.SIF_TotalDisc = CDbl(SifTotal.SIF_TotalTL) - CDbl(SifTotal.SIF_TotalTS)
        If CDbl(SifTotal.SIF_TotalTS) > 0 Then
            SifTotal.SIF_TotalMP = (CDbl(SifTotal.SIF_TotalTS) - CDbl(SifTotal.SIF_TotalTP)) / CDbl(SifTotal.SIF_TotalTS) * 100
        Else
            SifTotal.SIF_TotalMP = 100
        End If
        If CDbl(SifTotal.SIF_TotalTL) > 0 Then
            SifTotal.SIF_TotalSM = CDbl(SifTotal.SIF_TotalDisc) / CDbl(SifTotal.SIF_TotalTL) * 100
        Else
            ' With no total list price the two list-based percents are set to "0.00" instead of
            ' dividing by zero.
            SifTotal.SIF_TotalSM = "0.00"
        End If
        If CDbl(SifTotal.SIF_TotalTL) > 0 Then
            SifTotal.SIF_TotalPP = (CDbl(SifTotal.SIF_TotalTL) - CDbl(SifTotal.SIF_TotalTP)) / CDbl(SifTotal.SIF_TotalTL) * 100
        Else
            SifTotal.SIF_TotalPP = "0.00"
        End If
    End Sub

    ''' <summary>
    ''' Sorts and de-duplicates the file-wide option lists, then joins the results into
    ''' line-break-separated code and description totals with pairs kept at matching positions.
    ''' </summary>
    Private Sub UnSortedTotalOptions(ByVal tempTotalONs() As String, ByVal tempTotalODs() As String)
        Dim i As Integer

        SortOptions(tempTotalONs, tempTotalODs)

        SifTotal.SIF_TotalONs = ""
        SifTotal.SIF_TotalODs = ""
        For i = 0 To UBound(SortedOptionArray)
            ' Skipping depends only on the code: a code that is blank after trimming leaves out
            ' both entries, so the two joined lists have the same number of lines.
            If SortedOptionArray(i).Trim <> "" Then
                If SifTotal.SIF_TotalONs = "" Then
                    SifTotal.SIF_TotalONs = SortedOptionArray(i)
                Else
                    SifTotal.SIF_TotalONs = SifTotal.SIF_TotalONs & vbCrLf & SortedOptionArray(i)
                End If
                If SifTotal.SIF_TotalODs = "" Then
                    SifTotal.SIF_TotalODs = SortedOptionDescrArray(i)
                Else
                    SifTotal.SIF_TotalODs = SifTotal.SIF_TotalODs & vbCrLf & SortedOptionDescrArray(i)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the two arrays into the shared sorted fields, then SortRemoveDuplicates sorts and
    ''' de-duplicates them there.
    ''' </summary>
    Private Sub SortOptions(ByVal ONString() As String, ByVal ODString() As String)
        Dim i As Integer
        Dim m As Integer
        Dim n As Integer
        m = UBound(ONString)
        ReDim SortedOptionArray(m)
        n = UBound(ODString)
        ReDim SortedOptionDescrArray(n)

        For i = 0 To m
            SortedOptionArray(i) = ONString(i)
        Next

        For i = 0 To n
            SortedOptionDescrArray(i) = ODString(i)
        Next
        SortRemoveDuplicates(m, n)
    End Sub
    ''' <summary>
    ''' Works on local copies of the shared sorted fields and writes the sorted, de-duplicated
    ''' result back into them at the end.
    ''' </summary>
    Private Sub SortRemoveDuplicates(ByVal m As Integer, ByVal n As Integer)
        Dim ONString(m) As String
        Dim ODString(n) As String
        Dim iSrt As Long
        Dim LoVal As Long
        Dim HiVal As Long

        For iSrt = 0 To m
            ' A code that is Nothing becomes one space, so every element is a real string before
            ' the sort and the comparisons in RemoveDups.
            If SortedOptionArray(iSrt) = Nothing Then
                ONString(iSrt) = Space(1)
            Else
                ONString(iSrt) = SortedOptionArray(iSrt)
            End If
        Next

        For iSrt = 0 To n
            ' Descriptions that are Nothing or only spaces also become one space.
            If Len(Trim(SortedOptionDescrArray(iSrt))) = 0 Or SortedOptionDescrArray(iSrt) = Nothing Then
                ODString(iSrt) = Space(1)
            Else
                ODString(iSrt) = SortedOptionDescrArray(iSrt)
            End If
        Next

        LoVal = LBound(ONString)
        HiVal = UBound(ONString)

        ' Both arrays and the full index range go to QuickSort, and RemoveDups then expects equal
        ' codes to sit next to each other.
        QuickSort(ONString, ODString, LoVal, HiVal)

        'Remove duplicates
        ONString = RemoveDups(ONString, ODString)

        ' RemoveDups has moved each kept description to the same front index as its code in
        ' ODString, so copying indexes 0 to the new upper bound pairs them up again.
        ReDim SortedOptionArray(UBound(ONString))
        ReDim SortedOptionDescrArray(UBound(ONString))

        For iSrt = 0 To UBound(ONString)
            SortedOptionArray(iSrt) = ONString(iSrt)
            SortedOptionDescrArray(iSrt) = ODString(iSrt)
        Next
        ONString = Nothing
    End Sub
    ''' <summary>
    ''' Keeps the first entry of each run of equal adjacent codes along with its description; a code
    ''' equal to one that is not next to it is kept again.
    ''' </summary>
    Function RemoveDups(ByVal strings() As String, ByVal descriptions() As String) As String()


        '            Assume 'strings' has already been sorted.
        Dim strArray(UBound(strings)) As String  '               Re-dim to exact size when done.
        Dim strArrayOD(UBound(strings)) As String
        Dim i, j As Integer
        ' Index 0 is always kept, so the input needs at least one element.
        strArray(0) = strings(0)   '                             Initialize first element.
        strArrayOD(0) = descriptions(0)
        j = 0
        For i = 1 To UBound(strings)
            ' Sorted codes " ", "A", "A", "B" with descriptions d0 to d3 give " ", "A", "B" with
            ' d0, d1 and d3: the second "A" and its description are dropped.
            If strArray(j) <> strings(i) Then '                         And check for duplicate.
                j = j + 1
                strArray(j) = strings(i)
                strArrayOD(j) = descriptions(i)
            End If
        Next

        ReDim Preserve strArray(j)
        ' descriptions refers to the caller's array, so these element writes reach the caller's
        ' ODString. The ReDim below resizes only this local reference, so the caller's array keeps
        ' its old length with the kept descriptions moved to the front.
        For i = 0 To UBound(descriptions)
            descriptions(i) = strArrayOD(i)
        Next
        ReDim Preserve descriptions(j)
        RemoveDups = strArray
    End Function
    ''' <summary>
    ''' Loads an image file and saves it under a new name in the format given.
    ''' </summary>
    Public Sub ConvertImage(ByVal Filename As String, ByVal DesiredFormat As System.Drawing.Imaging.ImageFormat, ByVal NewFilename As String)

        Try
            ' Using disposes the loaded image once it is saved, even when Save throws.
            Using source As Image = Image.FromFile(Filename)
                source.Save(NewFilename, DesiredFormat)
            End Using
        Catch ex As Exception
            ' Any error from loading or saving goes on to the caller.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Scans option codes for the longest trimmed length, starting at index 1 for both records and
    ''' option slots, so record 0 and each record's first option are not looked at.
    ''' </summary>
    Private Sub SetOption()
        Dim ONStr As String
        Dim i As Integer
        Dim f_end As Integer
        Dim maxONLen As Integer
        Dim ONLen As Integer

        f_end = SifRecords
        maxONLen = 0
        ONLen = 0
        For i = 1 To f_end
            If SifValue(i).SifOptionCnt >= 0 Then
                For j = 1 To SifValue(i).SifOptionCnt
                    ONStr = SifValue(i).SIF_ON(j)
                    ' Trim turns a Nothing code into an empty string, so such slots count as
                    ' length 0.
                    ONLen = Trim(ONStr).Length
                    If ONLen > maxONLen Then maxONLen = ONLen
                Next j
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Integer division gives half the room left in 20 characters, plus one: a 4-character value
    ''' gives (20 - 4) \ 2 + 1 = 9, and a 3-character value gives 17 \ 2 + 1 = 9 as well.
    ''' </summary>
    Private Function SpaceOfONOD(ByVal s As String) As Integer
        SpaceOfONOD = (20 - Trim(s).Length) \ 2 + 1
    End Function

    ''' <summary>
    ''' Walks all records in order, collecting option entries from records whose part number is not
    ''' "SUBTOTAL". On each SUBTOTAL record it sorts and de-duplicates what was collected, appends
    ''' the non-blank results to that record's option text, and starts collecting again.
    ''' </summary>
    Private Sub DoOptionSubTotal()
        Dim i, j As Integer

        Dim chkOptionONSubTotal() As String
        Dim chkOptionODSubTotal() As String

        Dim subtotal_cnt As Integer = 0
        Dim option_cnt As Integer = -1

        For i = 0 To SifRecords
            If SifValue(i).SifOptionCnt >= 0 Then
                For j = 0 To SifValue(i).SifOptionCnt
                    ' Only records that have option slots are visited, so a SUBTOTAL record with
                    ' no slots never triggers this branch.
                    If SifValue(i).SIF_PN <> "SUBTOTAL" Then
                        option_cnt += 1

                        ReDim Preserve chkOptionONSubTotal(option_cnt)
                        ReDim Preserve chkOptionODSubTotal(option_cnt)

                        chkOptionONSubTotal(option_cnt) = SifValue(i).SIF_ON_V(j)
                        chkOptionODSubTotal(option_cnt) = SifValue(i).SIF_OD_V(j)

                    Else
                        subtotal_cnt += 1

                        ' Caps the number of subtotal passes at the number of SUBTOTAL lines
                        ' counted during loading.
                        If subtotal_cnt <= sifSubTotalCount Then
                            SortOptions(chkOptionONSubTotal, chkOptionODSubTotal)

                            For k As Integer = 0 To UBound(SortedOptionArray)
                                If SortedOptionArray(k).Trim <> "" Then
                                    If SifValue(i).SIF_ON_V = "" Then
                                        SifValue(i).SIF_ON_V = SortedOptionArray(k)
                                    Else
                                        SifValue(i).SIF_ON_V &= vbCrLf & SortedOptionArray(k)
                                    End If
                                    If SifValue(i).SIF_OD_V = "" Then
                                        SifValue(i).SIF_OD_V = SortedOptionDescrArray(k)
                                    Else
                                        SifValue(i).SIF_OD_V = SifValue(i).SIF_OD_V & vbCrLf & SortedOptionDescrArray(k)
                                    End If

                                End If

                            Next k
                            ' Resets collection for the next group: index 0 is written first
                            ' again, and the single element left by ReDim stays Nothing until
                            ' then, which the sort helpers turn into a space that the blank check
                            ' above skips.
                            option_cnt = -1
                            ReDim chkOptionONSubTotal(0)
                            ReDim chkOptionODSubTotal(0)
                        End If
                    End If
                Next

            End If
        Next i
    End Sub
    ''' <summary>
    ''' String overload: splits joined code and description text into lines, then sorts and
    ''' de-duplicates them like the array overload.
    ''' </summary>
    Private Sub SortOptions(ByVal ONString As String, ByVal ODString As String)
        Dim OName() As String
        Dim ODName() As String
        Dim i As Integer
        Dim m As Integer
        Dim n As Integer
        ' Splitting on vbCr alone leaves the line feed of a vbCrLf break at the start of each
        ' following piece, so "A" & vbCrLf & "B" gives "A" and vbLf & "B".
        OName = Split(ONString, vbCr)
        ODName = Split(ODString, vbCr)
        m = UBound(OName)
        ReDim SortedOptionArray(m)
        n = UBound(ODName)
        ReDim SortedOptionDescrArray(n)

        For i = 0 To m
            SortedOptionArray(i) = OName(i)
        Next

        For i = 0 To n
            SortedOptionDescrArray(i) = ODName(i)
        Next
        SortRemoveDuplicates(m, n)
    End Sub
End Class
