' Produces a printable listing of branch master records as a Crystal Reports document. ShowBranch
' reads the BranchMaster rows, optionally limited to a caller-supplied list of values, and turns
' each row into a series of fixed-layout text lines. It passes each line to StringToRs together
' with dtPrn, the table that later becomes the report's data source. Report 10022 is then loaded,
' bound to dtPrn, and given its header and footer texts. The ByRef blndata flag tells the caller
' whether a report came back, and the Finally block releases the working tables on every exit
' path.
#Region "Imports"
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums
#End Region

Partial Public Class ClsReportHO
    Inherits clsCommon

#Region " 9. BankMaster Show "

    ''' <summary>
    ''' Returns the bound report and sets blndata to True, or returns Nothing with blndata False
    ''' when no branch rows match or the report file cannot be loaded. mSelection must already be a
    ''' comma-separated list written in SQL literal form, because it is placed inside IN (...)
    ''' exactly as given. lblHd and workingdate become the title; the bank, branch, city, user and
    ''' terminal values only fill header and footer text.
    ''' </summary>
    Public Function ShowBranch(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument

        ' objCmnDP supplies GetParaList, which runs the branch query and returns its rows as a
        ' DataTable.
        Dim objCmnDP As dControlPara = New dControlPara
        Dim dt As DataTable
        Dim W_Select As String
        Dim rowData As DataRow
        Dim I As Integer
        Dim L As Integer
        Dim StrData As String
        Dim tempStr As String

        ' objReport loads the Crystal report, and its m_Report is the document handed back to the
        ' caller.
        Dim objReport As clsCallReport = New clsCallReport
        ' dtPrn holds one row per printed line, and the report's first table is bound to it. The
        ' two columns give the shape that binding expects, so renaming or retyping them affects
        ' SetDataSource.
        Dim dtPrn As DataTable = New DataTable
        dtPrn.Columns.Add("RecordNo", GetType(Integer))
        dtPrn.Columns.Add("RecordDetail", GetType(String))

        Try

            ' When mSelection is empty, W_Select stays Nothing and is concatenated as an empty
            ' string, so the query reads every branch. Otherwise, for example mFldName "Code" with
            ' mSelection "1,5" gives " Where Code IN (1,5)".
            If (mSelection <> "") Then
                W_Select = " Where " & mFldName & " IN (" & mSelection & ")"
            End If

            'call parameter list
            dt = objCmnDP.GetParaList(dbHelper.GetSelectQuery("BranchMaster") & "  " & W_Select & " Order By Code")

            ' Each matching branch produces its own block of lines, in the Code order set by the
            ' query.
            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    For Each rowData In dt.Rows
                        I = 0
                        StrData = rowData("code") & ""
                        ' The first line of each branch block is the code and name. It is enclosed
                        ' by two rules made by turning the padding from GetSpace(FindLen(tempStr))
                        ' into '=' characters, so each rule matches the heading's width.
                        tempStr = "Branch Code : " & rowData("code") & GetSpace(5) & ("Name : ") & rowData("Name") & ""
                        StringToRs(dtPrn, Replace(GetSpace(FindLen(tempStr)), " ", "="))
                        StringToRs(dtPrn, (tempStr))
                        StringToRs(dtPrn, (Replace(GetSpace(FindLen(tempStr)), " ", "=")))

                        I = 2
                        ' Section headings get a dotted underline of the same width, built by the
                        ' same replace trick with '.' in place of '='.
                        tempStr = ("General Details")
                        StringToRs(dtPrn, tempStr)
                        tempStr = Replace(GetSpace(FindLen(tempStr)), " ", ".")
                        StringToRs(dtPrn, tempStr)

                        I = 5
                        ' The address parts are joined with fixed separators no matter which parts
                        ' are empty, and the Replace calls below then remove the gaps this leaves.
                        tempStr = ("Address : ") & rowData("Address1") & "," & rowData("Address2") & "," & rowData("Address3") & "," & rowData("City") & "-" & rowData("Pin") & "," & rowData("state")

                        ' "-," appears when Pin is empty and collapses to a plain comma. Each pass
                        ' of ",," to "," only halves a run of commas, so two passes are needed.
                        ' For example, empty Address2 and Address3 give "A,,,City", which becomes
                        ' "A,,City" after the first pass and "A,City" after the second.
                        tempStr = Replace(tempStr, "-,", ",")
                        tempStr = Replace(tempStr, ",,", ",")
                        tempStr = Replace(tempStr, ",,", ",")

' Wraps the address at commas so no emitted line is longer than 132 characters. A longer string is
' cut after its first comma, that piece is emitted, and the rest is checked again. A 150-character
' address whose first comma is at position 20 gives a 20-character line and then a 130-character
' line.
found1:
                        If FindLen(tempStr) <= 132 Then
                            StringToRs(dtPrn, tempStr)
                        Else
                            L = InStr(1, tempStr, ",", CompareMethod.Binary)
                            ' An address longer than 132 characters with no remaining comma cannot
                            ' be split, so it is emitted whole and the loop ends.
                            If L <= 0 Then
                                StringToRs(dtPrn, tempStr)
                            Else
                                StringToRs(dtPrn, Mid(tempStr, 1, L))
                                tempStr = Mid(tempStr, L + 1)
                                GoTo found1
                            End If
                        End If
                        ' Each value is followed by spaces up to 25 characters, measured with
                        ' FindLen, so the next label starts in a fixed column. For example, a
                        ' 10-digit Phone1 gets 15 spaces before "Telephone2 :".
                        tempStr = "Telephone1 : " & rowData("Phone1") & GetSpace(25 - FindLen(rowData("Phone1") & "")) & "Telephone2 : " & rowData("Phone2") & GetSpace(25 - FindLen(rowData("Phone2") & "")) & "Fax : " & rowData("Fax") & GetSpace(25 - FindLen(rowData("Fax") & "")) & "Telex : " & rowData("Telex")
                        StringToRs(dtPrn, tempStr)

                        tempStr = "TeleGraph  : " & rowData("TelGraph") & GetSpace(25 - FindLen(rowData("TelGraph") & "")) & "Email : " & rowData("Email")
                        StringToRs(dtPrn, tempStr)

                        ' The port is padded to 10 characters rather than 25, which places "IP
                        ' Address :" closer.
                        tempStr = "Port No.   : " & rowData("Port") & GetSpace(10 - FindLen(rowData("Port") & "")) & "IP Address : " & rowData("IP")
                        StringToRs(dtPrn, tempStr)

                        tempStr = " "
                        StringToRs(dtPrn, tempStr)

                        I = 2
                        tempStr = ("Protection No Details")
                        StringToRs(dtPrn, tempStr)
                        tempStr = Replace(GetSpace(FindLen(tempStr)), " ", ".")
                        StringToRs(dtPrn, tempStr)

                        I = 5
                        ' From here on, each detail line starts empty and adds a label only when
                        ' its column is not DBNull. A missing field therefore moves the later
                        ' fields to the left, and when every field is null an empty line is still
                        ' emitted.
                        tempStr = ""
                        If Not IsDBNull(rowData("DDProtectionNo")) Then
                            ' The DD part ends with five spaces and the TT part starts with five,
                            ' while the MT part has neither. As a result, DD followed directly by
                            ' TT is separated by ten spaces when MT is null, and by five when MT
                            ' is present.
                            tempStr = "DD No.     : " & GetNumStr(rowData("DDProtectionNo") & "", 0, 10) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("MTProtection")) Then
                            tempStr = tempStr & "MT No.     : " & GetNumStr(rowData("MTProtection") & "", 0, 7)
                        End If
                        If Not IsDBNull(rowData("TTProtection")) Then
                            tempStr = tempStr & GetSpace(5) & "TT No.     : " & GetNumStr(rowData("TTProtection") & "", 0, 10)
                        End If

                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("AdviceNo")) Then
                            tempStr = "Advice No. : " & GetNumStr(rowData("AdviceNo") & "", 0, 7) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("COTCredit")) Then
                            tempStr = tempStr & "Cr COT No. : " & GetNumStr(rowData("COTCredit") & "", 0, 7) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("COTDebit")) Then
                            tempStr = tempStr & "Dr COT No. : " & GetNumStr(rowData("COTDebit") & "", 0, 7)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = " "
                        StringToRs(dtPrn, tempStr)

                        I = 2
                        tempStr = ("Other Details")
                        StringToRs(dtPrn, tempStr)
                        tempStr = Replace(GetSpace(FindLen(tempStr)), " ", ".")
                        StringToRs(dtPrn, tempStr)

                        I = 5

                        tempStr = ""
                        If Not IsDBNull(rowData("WorkingDate")) Then
                            ' The IIf inside this block always takes its second branch, because
                            ' the surrounding If has already excluded DBNull. The date is written
                            ' in its default string form.
                            tempStr = "Working Date : " & IIf(IsDBNull(rowData("WorkingDate")), GetSpace(10), rowData("WorkingDate")) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("LastTrnDate")) Then
                            tempStr = tempStr & "Last Trn Date : " & IIf(IsDBNull(rowData("LastTrnDate")), GetSpace(10), rowData("LastTrnDate")) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("DDLimit")) Then
                            ' In the GetNumStr calls, money-like fields such as the limits use 2
                            ' as the second argument and codes or counts use 0. The third argument
                            ' differs from field to field.
                            tempStr = tempStr & "DD Limit : " & GetNumStr(rowData("DDLimit") & "", 2, 20) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("TellerLimit")) Then
                            tempStr = tempStr & "Teller Limit : " & GetNumStr(rowData("TellerLimit") & "", 2, 16)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("MaxSlipWithdraw")) Then
                            tempStr = "Max Slip Withdrawal : " & GetNumStr(rowData("MaxSlipWithdraw") & "", 2, 17) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("PassBookPrintingFormat")) Then
                            tempStr = tempStr & "PassBook Print Format : " & GetNumStr(rowData("PassBookPrintingFormat") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("CashierWindowOption")) Then
                            ' The "Weekly Holiday : " label is only added when CashierWindowOption
                            ' is present, but the day name below depends only on Holiday. Either
                            ' one can therefore show up without the other.
                            tempStr = tempStr & "Cashier Window Option : " & GetNumStr(rowData("CashierWindowOption") & "", 0, 3) & GetSpace(5) & ("Weekly Holiday : ")
                        End If
                        ' Val turns a null or non-numeric Holiday into 0, which skips the day
                        ' name. A value above 7 makes WeekdayName throw, and the outer Catch
                        ' passes that exception on. The name returned for a number depends on the
                        ' system's first day of the week.
                        If Val(rowData("Holiday") & "") > 0 Then
                            tempStr = tempStr & WeekdayName(Val(rowData("Holiday") & ""))
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("BrType")) Then
                            tempStr = "Branch Type : " & GetNumStr(rowData("BrType") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("BalanceTransferHO")) Then
                            tempStr = tempStr & "Bal Trn HO : " & GetNumStr(rowData("BalanceTransferHO") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("Ind7IntPrintingFormat")) Then
                            tempStr = tempStr & "Ind7Int Print Format : " & GetNumStr(rowData("Ind7IntPrintingFormat") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("Terminals")) Then
                            ' Terminals is passed without the & "" used elsewhere, so GetNumStr
                            ' gets the raw column value. The surrounding DBNull check still
                            ' applies.
                            tempStr = tempStr & "Terminals : " & GetNumStr(rowData("Terminals"), 0, 3)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("ChequeBookStock")) Then
                            ' The stored text is compared with True, so VB has to convert it to
                            ' Boolean. "True", "False" and numeric strings work, where any nonzero
                            ' number counts as Y, but other text throws and reaches the outer
                            ' Catch.
                            tempStr = ("Maintain ChequeBook Stock : ") & IIf((rowData("ChequeBookStock") & "") = True, "Y", "N") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("MislaForFriday")) Then
                            tempStr = tempStr & "Misla For Friday : " & GetNumStr(rowData("MislaForFriday") & "", 0, 3)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("CityCode")) Then
                            tempStr = "City Code : " & GetNumStr(rowData("CityCode") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("RegionCode")) Then
                            tempStr = tempStr & "Region Code : " & GetNumStr(rowData("RegionCode") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("AlphaCode")) Then
                            ' AlphaCode is printed as text rather than through GetNumStr, and is
                            ' padded to 15 characters so the MICR label that follows stays
                            ' aligned.
                            tempStr = tempStr & "Alpha Code : " & rowData("AlphaCode") & GetSpace(15 - FindLen(rowData("AlphaCode") & ""))
                        End If
                        If Not IsDBNull(rowData("MICRStatusCode")) Then
                            tempStr = tempStr & "Micr Code : " & GetNumStr(rowData("MICRStatusCode") & "", 0, 9)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("RBIClearingCode")) Then
                            tempStr = "RBI Clg. Code : " & GetNumStr(rowData("RBIClearingCode") & "", 0, 9) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("BranchGrade")) Then
                            tempStr = tempStr & "Branch Grade : " & GetNumStr(rowData("BranchGrade") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("GLAcForHoFloppy")) Then
                            tempStr = tempStr & "GL A/c HO Floppy : " & GetNumStr(rowData("GLAcForHoFloppy") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("CodeForHoFloppy")) Then
                            ' CodeForHoFloppy is also printed as raw text, padded to 11
                            ' characters.
                            tempStr = tempStr & "Code For HO Floppy : " & rowData("CodeForHoFloppy") & GetSpace(11 - FindLen(rowData("CodeForHoFloppy") & ""))
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("TimeSting")) Then
                            ' The branch time text is padded to 55 characters, so the maintenance
                            ' mode label starts at a fixed column.
                            tempStr = "Branch Time : " & rowData("TimeSting") & GetSpace(55 - FindLen(rowData("TimeSting") & ""))
                        End If
                        If Not IsDBNull(rowData("MaintainanceMode")) Then
                            tempStr = tempStr & "Maintainance Mode : " & GetNumStr(rowData("MaintainanceMode") & "", 0, 3) & GetSpace(5)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("SystemLock")) Then
                            tempStr = "System Lock : " & GetNumStr(rowData("SystemLock") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("VoucherNumber")) Then
                            tempStr = tempStr & "Voucher No : " & GetNumStr(rowData("VoucherNumber") & "", 0, 15) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("NomineeNo")) Then
                            tempStr = tempStr & "Nominee No : " & GetNumStr(rowData("NomineeNo") & "", 0, 9) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("MISBranchCode")) Then
                            tempStr = tempStr & "Mis Branch Code : " & rowData("MISBranchCode") & ""
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = " "
                        StringToRs(dtPrn, tempStr)

                        I = 2
                        ' The Clearing, ABB and earlier sections all follow the same pattern: a
                        ' heading, a dotted rule, and then the detail lines.
                        tempStr = ("Clearing")
                        StringToRs(dtPrn, tempStr)
                        tempStr = Replace(GetSpace(FindLen(tempStr)), " ", ".")
                        StringToRs(dtPrn, tempStr)

                        I = 5
                        tempStr = ""
                        If Not IsDBNull(rowData("BrWiseClgApplicable")) Then
                            ' Flags in this section show Y only when the trimmed text is exactly
                            ' "1". The ABB flags further down use Val(...) = 1 instead, which also
                            ' accepts values such as "1.0" or " 1 ".
                            tempStr = ("BranchWise Clearing Applicable : ") & IIf(Trim(rowData("BrWiseClgApplicable")) = "1", "Y", "N") & GetSpace(2) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("BankCodeDuringClg")) Then
                            tempStr = tempStr & "Bank Code During Clearing : " & GetNumStr(rowData("BankCodeDuringClg") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("SingleChqSlipTotalEntry")) Then
                            tempStr = tempStr & "Single Clearing Slip Total Entry : " & GetNumStr(rowData("SingleChqSlipTotalEntry") & "", 0, 3)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("InwardClgWithChqNo")) Then
                            tempStr = ("Inward Clearing With Cheque No : ") & IIf(Trim(rowData("InwardClgWithChqNo")) = "1", "Y", "N") & GetSpace(2) & GetSpace(5)
                        End If

                        If Not IsDBNull(rowData("FloppyForOutwardClg")) Then
                            tempStr = tempStr & ("Floppy Or Outward Clearing : ") & IIf(Trim(rowData("FloppyForOutwardClg")) = "1", "Y", "N") & GetSpace(2) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("ClgFloppyBrCode")) Then
                            ' The floppy branch code is printed as raw text with one trailing
                            ' space and no column padding.
                            tempStr = tempStr & "Clearing Floppy Branch Code : " & rowData("ClgFloppyBrCode") & " "
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("HomeClgHODrSchdNo")) Then
                            tempStr = "Home Clearing HO Dr. Schedule No : " & GetNumStr(rowData("HomeClgHODrSchdNo") & "", 0, 10) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("LocalClgSchFormat")) Then
                            tempStr = tempStr & "Local Clg. Schedule Format : " & GetNumStr(rowData("LocalClgSchFormat") & "", 0, 4) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("HomeClgSchFormat")) Then
                            tempStr = tempStr & "Home Clg. Schedule Format : " & GetNumStr(rowData("HomeClgSchFormat") & "", 0, 4)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("ClgPresentationDate")) Then
                            ' As with the working date, the IIf here cannot take its first branch,
                            ' because the enclosing If has already excluded DBNull.
                            tempStr = "Clearing Presentation Date : " & IIf(IsDBNull(rowData("ClgPresentationDate")), GetSpace(10), rowData("ClgPresentationDate") & "") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("SameDayClgPosting")) Then
                            tempStr = tempStr & "Presentation On Same Day : " & GetNumStr(rowData("SameDayClgPosting") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("ClgPosting")) Then
                            tempStr = tempStr & "Clearing Posting : " & GetNumStr(rowData("ClgPosting") & "", 0, 3)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("MICRFloppyBankCode")) Then
                            tempStr = "MICR Clg. Floppy Bank Code : " & GetNumStr(rowData("MICRFloppyBankCode") & "", 0, 4) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("FloppyForInwardClg")) Then
                            tempStr = tempStr & "Floppy For Inward Clg. : " & GetNumStr(rowData("FloppyForInwardClg") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("OutWdHomeClgSubTrCode")) Then
                            ' The sub transaction code is added as raw text and ends the line with
                            ' no padding.
                            tempStr = tempStr & "Outward Home Clg. Sub Tr Code : " & rowData("OutWdHomeClgSubTrCode")
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("OutWdHomeClgBrCode")) Then
                            ' The outward home clearing branch code is padded to 15 characters so
                            ' the "Self Bank Clg." label that follows lines up.
                            tempStr = ("Outward Home Clg. Branch Code : ") & rowData("OutWdHomeClgBrCode") & GetSpace(15 - FindLen(rowData("OutWdHomeClgBrCode") & ""))
                        End If
                        If Not IsDBNull(rowData("SelfBankClg")) Then
                            tempStr = tempStr & "Self Bank Clg. :" & GetNumStr(rowData("SelfBankClg") & "", 0, 3) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("MICR")) Then
                            tempStr = tempStr & "MICR : " & IIf(Trim(rowData("MICR")) = "1", "Y", "N") & GetSpace(2)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("CrClgChqRetPerc")) Then
                            ' The percentage and the amount limits are printed with two decimals,
                            ' in widths of 15 and 19.
                            tempStr = ("Cr. Clg. Cheque Return (%) : ") & GetNumStr(rowData("CrClgChqRetPerc") & "", 2, 15) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("CrClgChqRetMinAmt")) Then
                            tempStr = tempStr & ("Cr. Clg. Cheque Return Min. Amount : ") & GetNumStr(rowData("CrClgChqRetMinAmt") & "", 2, 19)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("CrClgChqRetMaxAmt")) Then
                            tempStr = ("Cr. Clg. Cheque Retur Max. Amount : ") & GetNumStr(rowData("CrClgChqRetMaxAmt") & "", 2, 19) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("HighValueClgAmount")) Then
                            ' The "High Value Clearing Applicable" label is followed by a fixed
                            ' gap of 8 spaces and then the high value amount. Both are added only
                            ' when HighValueClgAmount is present.
                            tempStr = tempStr & ("High Value Clearing Applicable : ") & GetSpace(8) & ("High Value Clg. Amount : ") & GetNumStr(rowData("HighValueClgAmount") & "", 2, 19)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("OutWdClgRecordAppend")) Then
                            tempStr = "Outward Clearing Record Append : " & IIf(Trim(rowData("OutWdClgRecordAppend")) = "1", "Y", "N") & GetSpace(2)
                        End If
                        If Not IsDBNull(rowData("LastRemitTransNo")) Then
                            ' This part starts with five spaces so that it is spaced from the
                            ' append flag before it, and it is still spaced when that flag is
                            ' null.
                            tempStr = tempStr & GetSpace(5) & ("Last Remit Transaction No : ") & GetNumStr(rowData("LastRemitTransNo") & "", 2, 19) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("TrnInLot")) Then
                            tempStr = tempStr & ("Trn. IN Lot : ") & GetNumStr(rowData("TrnInLot") & "", 0, 10)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("SelfBranchClg")) Then
                            tempStr = ("Self Branch Clg. : ") & GetNumStr(rowData("SelfBranchClg") & "", 0, 4) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("ClearingZone")) Then
                            ' The clearing zone is formatted with two decimals in a width of 17,
                            ' like the amount fields.
                            tempStr = tempStr & ("Clearing Time Zone : ") & GetNumStr(rowData("ClearingZone") & "", 2, 17)
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = " "
                        StringToRs(dtPrn, tempStr)

                        I = 2
                        tempStr = ("ABB")
                        StringToRs(dtPrn, tempStr)
                        tempStr = Replace(GetSpace(FindLen(tempStr)), " ", ".")
                        StringToRs(dtPrn, tempStr)

                        I = 5
                        tempStr = ""
                        If Not IsDBNull(rowData("CoreBankingStatus")) Then
                            ' In the ABB section, each status column is first turned into a number
                            ' by Val, so a null or non-numeric value prints N whenever the column
                            ' itself is not DBNull.
                            tempStr = "Core Banking Status : " & IIf(Val(rowData("CoreBankingStatus") & "") = 1, "Y", "N") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("WANConnected")) Then
                            tempStr = tempStr & ("WAN Connected : ") & IIf(Val(rowData("WANConnected") & "") = 1, "Y", "N") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("BrServerStatus")) Then
                            tempStr = tempStr & ("Branch Server Status : ") & IIf(Val(rowData("BrServerStatus") & "") = 1, "Y", "N")
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("ParentBranch")) Then
                            ' The parent branch is printed as a number in a width of 5. The two
                            ' flags that follow start with a leading space in their labels.
                            tempStr = ("Parent Branch : ") & GetNumStr(rowData("ParentBranch") & "", 0, 5) & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("CanIssueDD")) Then
                            tempStr = tempStr & (" Branch Can Issue DD : ") & IIf(Val(rowData("CanIssueDD") & "") = 1, "Y", "N") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("CanIssuePO")) Then

                            tempStr = tempStr & (" Branch Can Issue PO : ") & IIf(Val(rowData("CanIssuePO") & "") = 1, "Y", "N")
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("AllowDueDateChange")) Then

                            tempStr = ("Allow Due Date Change : ") & IIf(Val(rowData("AllowDueDateChange") & "") = 1, "Y", "N") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("RouterIP")) Then
                            ' Router IP is raw text padded to 25 characters, matching the
                            ' telephone columns.
                            tempStr = tempStr & ("Router IP : ") & rowData("RouterIP") & GetSpace(25 - FindLen(rowData("RouterIP") & ""))
                        End If
                        If Not IsDBNull(rowData("HaveOnSiteATM")) Then
                            tempStr = tempStr & ("Have On Site ATM : ") & IIf(Val(rowData("HaveOnSiteATM") & "") = 1, "Y", "N")
                        End If
                        StringToRs(dtPrn, tempStr)

                        tempStr = ""
                        If Not IsDBNull(rowData("HODesignatedStatus")) Then
                            tempStr = ("HO Designed Status : ") & IIf(Val(rowData("HODesignatedStatus") & "") = 1, "Y", "N") & GetSpace(5)
                        End If
                        If Not IsDBNull(rowData("DDCanBeIssueOn")) Then
                            tempStr = tempStr & ("DD Can Be Issue On : ") & IIf(Val(rowData("DDCanBeIssueOn") & "") = 1, "Y", "N") & GetSpace(5)
                        End If

                        If Not IsDBNull(rowData("POCanBeIssueOn")) Then
                            tempStr = tempStr & ("PO Can Be Issue On : ") & IIf(Val(rowData("POCanBeIssueOn") & "") = 1, "Y", "N")
                        End If
                        ' The last detail line of a branch closes its block. The next branch
                        ' starts straight away with its own '=' banner and no blank line in
                        ' between.
                        StringToRs(dtPrn, tempStr)


                    Next
                End If
            End If

            ' This check comes after the loop, so a missing table or a table with no rows returns
            ' Nothing with blndata False before any report is loaded. The Finally block still runs
            ' on this return.
            If IsNothing(dt) OrElse dt.Rows.Count <= 0 Then

                blndata = False
                Return Nothing

            End If


            ' GetReport is asked for report 10022 from the data-module location. If it returns
            ' False, the caller gets Nothing and blndata False, the same as when there are no
            ' rows.
            If objReport.GetReport(10022, EnumClass.RptFileTypeEnum.DataModule, True) Then
                ' The formatted lines become the data of the report's first table. This is why
                ' dtPrn's columns must match what that table expects.
                objReport.m_Report.Database.Tables(0).SetDataSource(dtPrn)
                ' The header and footer texts are set inside their own Try with an empty Catch. If
                ' an object named here is missing or is not a TextObject, the remaining
                ' assignments are skipped, but the report is still returned with blndata True.
                Try
                    ' The title combines the caller's label with workingdate in its default string
                    ' form. The footer date further down comes from the machine clock, not from
                    ' the working date.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = (lblHd & " As On Date " & workingdate)
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = (pblBankName & ", " & pblBranchName & ", " & pblCityName)
                    CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = ("System Date " & Now.Date)
                    ' The user line shows the user name and the terminal number separated by a
                    ' slash.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = (pblUserName & "/" & pblTerminalID)

                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing

            End If

            ' blndata becomes True only once the report has loaded and its data source has been
            ' set.
            blndata = True


            Return objReport.m_Report


        Catch ex As Exception
            ' Any failure, including the conversion and WeekdayName errors above, is passed to
            ' LANVOVEXError with the method name and g_modName, and whatever it returns is thrown.
            Throw LANVOVEXError(ex, "ShowBranch", g_modName, True)
        Finally
            ' The Finally block runs after every Return and every Throw above, so the query table
            ' and the print table are cleared and disposed, and all references are dropped,
            ' whichever path was taken.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not objCmnDP Is Nothing Then
                objCmnDP = Nothing
            End If
            If Not dtPrn Is Nothing Then
                dtPrn.Clear()
                dtPrn.Dispose()
                dtPrn = Nothing
            End If
            If Not objReport Is Nothing Then
                objReport = Nothing
            End If
        End Try
    End Function

#End Region

End Class
