' Computes charges for the accounts selected by charge number, branch range and account-type range
' over Startdate to EndDate, and can post them. fCalculateChargesForPeriod loops over charge
' records, then account types, then branches. For each branch it sets the branch grade, picks an
' account query by charge number, and reads the periodical flag and a last-applied date. In batch
' folio runs it also fills a per-branch temp table. Each account goes to fCalculateChgForAcNo,
' which appends rows to the shared rsFinalOutPut table. Afterwards a total line is printed, the
' output is optionally regrouped into single-party vouchers, and optionally posted through
' ApplyCharge.
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ' changed single to decimal to fix for 5 digit & decimal charge such as 10000.52

#Region " calculate charges for a period"

    ''' <summary>
    ''' The result comes back through the ByRef dtFinal, and the return value is always Nothing.
    ''' When pForSingleAcNo is 0, every account in the ranges is charged. Otherwise only the row
    ''' whose Acno equals it is charged, using the caller's blnFollowBaseTypeRules and
    ''' pCalBasisValue. The batch path ignores both of those arguments.
    ''' </summary>
    Public Function fCalculateChargesForPeriod(Optional ByRef pForSingleAcNo As Double = 0, Optional ByVal blnFollowBaseTypeRules As Boolean = True, Optional ByVal pCalBasisValue As Object = Nothing, Optional ByRef dtFinal As DataTable = Nothing) As Object
        Dim objCharges As dChargesMaster
        Dim objBranches As dBranchMaster
        Dim objAcType As dAccountType
        Dim objAccounts As dAccounts
        Dim objchgCalc As dChargeCalc
        Dim objBrGrChg As dBrGradeAcTypeCharges

        Dim rsCharge As DataTable
        Dim rsBranch As DataTable
        Dim rsAcType As DataTable
        Dim rsAcMst As DataTable
        Dim rsChgRates1 As DataTable
        Dim rec As DataRow
        Dim recBr As DataRow
        Dim recAcType As DataRow
        Dim recAcMst As DataRow

        Dim vcMstSubCat As String
        Dim strLine As String
        Dim strSubGroupName As String
        Dim blnPeriodical As Boolean
        Dim d As Object

        Dim blnGetPeriodicalFreeMonths As Boolean
        Try
            objCharges = New dChargesMaster
            objBranches = New dBranchMaster
            objAcType = New dAccountType
            objAccounts = New dAccounts
            objBrGrChg = New dBrGradeAcTypeCharges
            objchgCalc = New dChargeCalc
            ' Only the charge record for StartChargeNo is read. The outer loop therefore runs once
            ' for each row this returns.
            rsCharge = objCharges.GetRecord(StartChargeNo)
            ' The periodical free-months flag is only true for charge 154. It is passed to
            ' GetRangeOfRecordsForAcMst on both the batch and single-account paths.
            If StartChargeNo = 154 Then
                blnGetPeriodicalFreeMonths = True
            End If
            rsBranch = objBranches.GetRangeOfRecords(StartBranch, EndBranch)
            rsAcType = objAcType.GetRangeOfRecords(StartAcType, EndAcType)
            For Each rec In rsCharge.Rows
                RaiseEvent PrintNewChgType(rec("Description"))
                Dim intFreqMonths As Integer
                ' A null FreeMonthsForChg counts as 0 months. The value is handed to the account
                ' queries as intFreqMonths.
                If rec.IsNull("FreeMonthsForChg") Then
                    intFreqMonths = 0
                Else
                    intFreqMonths = rec("FreeMonthsForChg")
                End If
                For Each recAcType In rsAcType.Rows
                    For Each recBr In rsBranch.Rows

                        '   get brgrade for this branch from recBr
                        mvarBrGrade = IIf(IsDBNull(recBr("BranchGrade")), 0, recBr("BranchGrade"))

                        ' get Account Master table for single period
                        If pForSingleAcNo = 0 Then
                            ' The account list query depends on the charge number. Charges 9027,
                            ' 9033 and 9041 have their own queries, and every other charge uses
                            ' GetRangeOfRecordsForAcMst. The 0 argument means no single account is
                            ' being filtered.
                            If StartChargeNo = 9027 Then
                                rsAcMst = objAccounts.GetRangeOfRecordsForMobileBankCharges(recAcType("Code"), recBr("Code"), 0, CheckTrnExists, Startdate, EndDate, intFreqMonths)

                            ElseIf StartChargeNo = 9033 Then
                                rsAcMst = objAccounts.GetRangeOfRecordsForInterbranchTrn(recAcType("Code"), recBr("Code"), 0)

                            ElseIf StartChargeNo = 9041 Then
                                rsAcMst = objAccounts.GetRangeOfRecordsForLockerCharges(recAcType("Code"), recBr("Code"), 0, Nothing, Nothing)

                            Else

                                ' With the yearly folio check on, the same query is called with
                                ' two more arguments: True and the financial-year start date
                                ' mFinYearStDate. The argument before DoNotCalcForStaff is true
                                ' only when the charge's GroupCode is 14. A null GroupCode gives
                                ' False.
                                If mIsYearlyFolioCheck Then

                                    rsAcMst = objAccounts.GetRangeOfRecordsForAcMst(recAcType("Code"), recBr("Code"), 0, CheckTrnExists, Startdate, EndDate, intFreqMonths, blnGetPeriodicalFreeMonths, IIf(Not IsDBNull(rec("GroupCode")) AndAlso rec("GroupCode") = 14, True, False), DoNotCalcForStaff, mvarCustomerBasetype, True, mFinYearStDate)
                                Else
                                    rsAcMst = objAccounts.GetRangeOfRecordsForAcMst(recAcType("Code"), recBr("Code"), 0, CheckTrnExists, Startdate, EndDate, intFreqMonths, blnGetPeriodicalFreeMonths, IIf(Not IsDBNull(rec("GroupCode")) AndAlso rec("GroupCode") = 14, True, False), DoNotCalcForStaff, mvarCustomerBasetype)
                                End If


                            End If
                        Else
                            ' The single-account path has no special query for 9041, so that
                            ' charge falls through to GetRangeOfRecordsForAcMst. This path never
                            ' applies the yearly folio arguments, and it always passes False for
                            ' the group-14 flag.
                            If StartChargeNo = 9027 Then
                                rsAcMst = objAccounts.GetRangeOfRecordsForMobileBankCharges(recAcType("Code"), recBr("Code"), 0, CheckTrnExists, Startdate, EndDate, intFreqMonths)

                            ElseIf StartChargeNo = 9033 Then
                                rsAcMst = objAccounts.GetRangeOfRecordsForInterbranchTrn(recAcType("Code"), recBr("Code"), pForSingleAcNo)
                            Else
                                rsAcMst = objAccounts.GetRangeOfRecordsForAcMst(recAcType("Code"), recBr("Code"), pForSingleAcNo, CheckTrnExists, Startdate, EndDate, intFreqMonths, blnGetPeriodicalFreeMonths, False, DoNotCalcForStaff, mvarCustomerBasetype)
                            End If

                        End If
                        ' The periodical flag is read for each charge and branch. It is consulted
                        ' inside the account loop below.
                        blnPeriodical = objBrGrChg.IsPeriodical(rec("ChargesNo"), recBr("Code"))
                        ' The rate row is looked up by branch grade, account type and charge
                        ' number. Only its LastApplDate matters here.
                        rsChgRates1 = objBrGrChg.GetRecord(mvarBrGrade, recAcType("Code"), rec("ChargesNo"))
                        If rsChgRates1.Rows.Count > 0 Then
                            ' d becomes the stored last-applied date only when that value is
                            ' present and parses as a date. Otherwise it becomes EndDate. For
                            ' example, a null LastApplDate, or a missing rate row, makes d equal
                            ' EndDate. d is used only by FindAcEntriesInPeriodGlobal.
                            If IsDBNull(rsChgRates1.Rows(0).Item("LastApplDate")) Then
                                d = EndDate
                            Else
                                If IsDate(rsChgRates1.Rows(0).Item("LastApplDate")) Then
                                    d = rsChgRates1.Rows(0).Item("LastApplDate")
                                    RaiseEvent PrintNewChgType("Last Applied Date: " & CDate(rsChgRates1.Rows(0).Item("LastApplDate")).ToString("dd-MMM-yyyy"))
                                Else
                                    d = EndDate
                                End If
                            End If
                        Else
                            d = EndDate
                        End If
                        rsChgRates1 = Nothing
                        If pForSingleAcNo = 0 Then
                            ' Entries are pre-collected only in batch runs, for GroupCode 10
                            ' charges other than 153, 154 and 9033. And binds tighter than
                            ' AndAlso, so the null check guards the whole chain of comparisons.
                            If Not IsDBNull(rec("GroupCode")) AndAlso rec("GroupCode") = 10 And rec("ChargesNo") <> "153" And rec("ChargesNo") <> "154" And rec("ChargesNo") <> "9033" Then

                                ' for folio all the charge entries must be calculated without regarding the period

                                If objchgCalc.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                    ' The table name is unique for each branch and account type.
                                    ' On SQL Server the "##" prefix makes it a global temporary
                                    ' table. For example, branch 12 with account type 3 gives
                                    ' "##tmpForTRNData123".
                                    mStrTmptable = "##tmpForTRNData" & recBr("Code") & recAcType("Code")
                                Else
                                    mStrTmptable = "tmpForTRNData" & recBr("Code") & recAcType("Code")
                                End If
                                RaiseEvent PrintData("Wait ... Processing data for charges calculations.....")
                                ' This lets the form repaint and show the wait message while the
                                ' data is being built.
                                Application.DoEvents()
                                ' With mMinBalWithAvgBal set, the temp table is built by
                                ' GenerateDataForchargesNew from the period alone. Otherwise
                                ' FindAcEntriesInPeriodGlobal also receives d, the last-applied
                                ' date.
                                If mMinBalWithAvgBal Then
                                    objchgCalc.GenerateDataForchargesNew(mStrTmptable, Startdate, EndDate, recBr("Code"), recAcType("Code"))
                                Else
                                    objchgCalc.FindAcEntriesInPeriodGlobal(recBr("Code"), recAcType("Code"), mStrTmptable, d, Startdate, EndDate)
                                End If

                            End If
                        End If

                        For Each recAcMst In rsAcMst.Rows
                            ' The progress index is zero-based, so the first of 50 accounts shows
                            ' "0\50".
                            mTotalMsg = "No. Of Records " & rsAcMst.Rows.IndexOf(recAcMst).ToString & "\" & rsAcMst.Rows.Count
                            If StartChargeNo <> 9033 Then
                                If Not blnPeriodical Then
                                    ' This leaves the account loop for this branch. The temp table
                                    ' is still dropped below, the next branch follows and
                                    ' UpdateChgPaidDates still runs for the account type.
                                    If IsCalForPeriodical = 1 Then Exit For
                                End If
                            End If
                            ' The default sub-pattern is set first. GroupCodes 1 to 9 replace it
                            ' only when their column is not null, and a null or 0 GroupCode keeps
                            ' it.
                            vcMstSubCat = vcDefMstSubPatNo
                            If IsDBNull(rec("GroupCode")) OrElse rec("GroupCode") = 0 Then
                                vcMstSubCat = vcDefMstSubPatNo

                            ElseIf rec("GroupCode") = 1 Then
                                If Not IsDBNull(recAcMst("ClosingCharges")) Then
                                    vcMstSubCat = recAcMst("ClosingCharges")
                                End If
                            ElseIf rec("GroupCode") = 2 Then
                                If Not IsDBNull(recAcMst("StopPaymentCharges")) Then
                                    vcMstSubCat = recAcMst("StopPaymentCharges")
                                End If
                            ElseIf rec("GroupCode") = 3 Then
                                If Not IsDBNull(recAcMst("DDIssueCharges")) Then
                                    vcMstSubCat = recAcMst("DDIssueCharges")
                                End If
                            ElseIf rec("GroupCode") = 4 Then
                                If Not IsDBNull(recAcMst("OCCCharges")) Then
                                    vcMstSubCat = recAcMst("OCCCharges")
                                End If
                            ElseIf rec("GroupCode") = 5 Then
                                If Not IsDBNull(recAcMst("ClgReturnCharges")) Then
                                    vcMstSubCat = recAcMst("ClgReturnCharges")
                                End If
                            ElseIf rec("GroupCode") = 6 Then
                                If Not IsDBNull(recAcMst("ChequeBookIssueCharges")) Then
                                    vcMstSubCat = recAcMst("ChequeBookIssueCharges")
                                End If
                            ElseIf rec("GroupCode") = 7 Then
                                If Not IsDBNull(recAcMst("StatementCharges")) Then
                                    vcMstSubCat = recAcMst("StatementCharges")
                                End If
                            ElseIf rec("GroupCode") = 8 Then
                                If Not IsDBNull(recAcMst("BCIssueCharges")) Then
                                    vcMstSubCat = recAcMst("BCIssueCharges")
                                End If
                            ElseIf rec("GroupCode") = 9 Then
                                If Not IsDBNull(recAcMst("OBCCharges")) Then
                                    vcMstSubCat = recAcMst("OBCCharges")
                                End If
                            ElseIf rec("GroupCode") = 10 Then
                                ' A null FolioCharges becomes 0, which the string holds as "0".
                                ' The check below then turns it back into the default.
                                vcMstSubCat = IIf(IsDBNull(recAcMst("FolioCharges")), 0, recAcMst("FolioCharges"))
                            End If
                            ' A "0" from any group column also falls back to the default
                            ' sub-pattern.
                            If IsDBNull(vcMstSubCat) Or vcMstSubCat = "0" Then
                                vcMstSubCat = vcDefMstSubPatNo
                            End If

                            mvarAcName = IIf(IsDBNull(recAcMst("Name")), "", recAcMst("Name"))
                            mvarOpDt = recAcMst("OpeningDate")

                            ' The row count is taken before the call so that the check below can
                            ' tell whether this account produced a row. A missing table counts as
                            ' 0 rows.
                            Dim intRowsBefore As Integer = If(rsFinalOutPut Is Nothing, 0, rsFinalOutPut.Rows.Count)
                            RaiseEvent InfoMsg(recAcMst("Acno"))
                            ' In batch runs the YearlyFolio value is passed only when the account
                            ' query returned that column, and 0 otherwise. In Val(x & ""), a null
                            ' database value becomes an empty string, so it yields 0.
                            If pForSingleAcNo = 0 Then
                                If Not IsNothing(rsAcMst.Columns("YearlyFolio")) Then
                                    fCalculateChgForAcNo(recAcMst("Acno"), recBr("Code"), vcMstSubCat, rec("ChargesNo"), rec("Description"), True, Nothing, True, recAcType("Code"), mvarBrGrade, GetIntegerValue(recAcMst("YearlyFolio")), Val(recAcMst("withballimit") & ""), Val(recAcMst("monthminbal") & ""), Val(recAcMst("ClearBalance") & ""))
                                Else
                                    fCalculateChgForAcNo(recAcMst("Acno"), recBr("Code"), vcMstSubCat, rec("ChargesNo"), rec("Description"), True, Nothing, True, recAcType("Code"), mvarBrGrade, 0, Val(recAcMst("withballimit") & ""), Val(recAcMst("monthminbal") & ""), Val(recAcMst("ClearBalance") & ""))
                                End If

                            Else
                                If recAcMst("Acno") = pForSingleAcNo Then
                                    fCalculateChgForAcNo(recAcMst("Acno"), recBr("Code"), vcMstSubCat, rec("ChargesNo"), rec("Description"), blnFollowBaseTypeRules, pCalBasisValue, False, recAcType("Code"), mvarBrGrade, 0, Val(recAcMst("withballimit") & ""), Val(recAcMst("monthminbal") & ""), Val(recAcMst("ClearBalance") & ""))
                                End If
                            End If

                            ' The column is added on first use. The name is written onto the last
                            ' output row only when fCalculateChgForAcNo has appended a row for
                            ' this account.
                            If Not rsFinalOutPut.Columns.Contains("AcName") = True Then
                                rsFinalOutPut.Columns.Add("AcName", Type.GetType("System.String"))
                            End If
                            If rsFinalOutPut.Rows.Count >= 1 AndAlso rsFinalOutPut.Rows.Count > intRowsBefore Then
                                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("AcName") = mvarAcName
                            End If
                        Next
                        ' The temp table is dropped after every branch's account loop. SQL Server
                        ' uses the temporary-table drop, and other databases use the ordinary
                        ' table drop.
                        If objchgCalc.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                            objchgCalc.DropTempTableExist(mStrTmptable, False)
                        Else
                            objchgCalc.DropTableExist(mStrTmptable, False)
                        End If
                    Next


                    ' Paid dates are updated once for each branch, after every branch has been
                    ' processed for this account type and charge.
                    For Each recBr In rsBranch.Rows
                        UpdateChgPaidDates(recBr("Code"), recAcType("Code"), rec("ChargesNo"))
                    Next
Exit_For:
                Next
            Next
            ' The summary uses mvarAcCloseTotalChg between two 100-dash rules. The format always
            ' shows two decimals and at least one integer digit, so 0.5 prints as "0.50".
            strLine = StrDup(100, "-")
            RaiseEvent PrintData(strLine)
            strLine = ""
            strSubGroupName = "Total Charges"
            ' The label is right-aligned to end at column 79, and the amount is padded to at least
            ' 10 characters. For example, "Total Charges" (13 characters) gets 66 leading spaces,
            ' and 1234.5 prints as "1234.50" after 3 spaces. Longer amounts print in full.
            strLine = Space(79 - Len(strSubGroupName)) & Left(strSubGroupName, 25) & " "
            strSubGroupName = Format(mvarAcCloseTotalChg, "#####0.00")
            strLine = strLine & Space(Math.Max(0, 10 - Len(strSubGroupName))) & strSubGroupName & " "
            RaiseEvent PrintData(strLine)
            strLine = StrDup(100, "-")
            RaiseEvent PrintData(strLine)

            ' Regrouping into a single-party voucher table happens only when output exists and has
            ' rows. The regrouped table replaces rsFinalOutPut, so dtFinal receives it.
            If blnSinglePartyVch Then
                If Not rsFinalOutPut Is Nothing Then
                    If rsFinalOutPut.Rows.Count > 0 Then
                        Dim dtForSinVch As New DataTable
                        dtForSinVch = objchgCalc.CreateTableForSingleVch(rsFinalOutPut)
                        rsFinalOutPut = dtForSinVch
                    End If
                End If

            End If
            ' Posting runs only when PartyEffect is set and output exists. Charge 153 always
            ' passes True as the last argument, and every other charge passes mvarSingleVoucher.
            If PartyEffect = True Then
                If Not rsFinalOutPut Is Nothing Then
                    ' For charges recovery as PartyCharges make changes here to EOD purpose
                    If StartChargeNo = 153 Then
                        ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, mvarCheckBalance, True)
                    Else
                        ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, mvarCheckBalance, mvarSingleVoucher)
                    End If
                End If
            End If
            dtFinal = rsFinalOutPut
            Return Nothing
        Catch ex As Exception
            ' Any failure is wrapped with the method and module names and rethrown. dtFinal is
            ' then left unassigned.
            Throw LANVOVEXError(ex, "fCalculateChargesForPeriod", gModuleName)
        Finally
            ' The Finally block clears the data-object references on both success and failure.
            objCharges = Nothing
            objBranches = Nothing
            objAcType = Nothing
            objAccounts = Nothing
            objBrGrChg = Nothing
        End Try
    End Function

#End Region

End Class
