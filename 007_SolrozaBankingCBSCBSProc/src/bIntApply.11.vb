' Applies loan interest across ranges of branches and account types. Each public routine walks the
' branch/account-type parameter rows, loads the matching accounts, posts debit and credit entries
' through the class's shared daily-transaction fields, and then updates LoanDetails. Per-row state
' lives in class fields, such as rsAcMst, drAcType, dr and the vnBr* branch totals, so each helper
' reads whatever its caller loaded for the current row and must run after that loading. One
' routine applies EMI and penal interest, picking which appliers run from option flags, the
' account type's PrematureAllow value and the bank nature. The other moves accumulated silent
' interest into due interest and writes an acknowledgement when a batch number comes back.
Option Explicit On
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bIntApply
    Inherits BusinessCommon

    '=========================================================

    ' Daily Transaction


    Public Delegate Sub InfoMsgEventHandler(ByVal pMsg As String)


    ''' <summary>
    ''' Returns Nothing on success, and any failure is rethrown wrapped by LANVOVEXError with this
    ''' routine's name. pWorkingDate also bounds the account master query on both paths, so callers
    ''' should pass it even when not coming from day begin.
    ''' </summary>
    Public Function fBrAcTypeWiseForEMIPenal(ByVal pFromAcType As Integer, ByVal pToAcType As Integer, Optional ByVal pCurrencyCode As String = "", Optional ByVal blnCallFromDayBeginForLoanInt As Boolean = False, Optional ByVal pWorkingDate As Date = #12:00:00 AM#, Optional ByVal pLastWorkDate As Date = #12:00:00 AM#)
        Dim strQry As String = ""

        Try

            Dim myBankNature As Enums.EnumClass.BankNatureEnum

            ' The day-begin path loads parameters only for base type 5, the same BaseType value
            ' the accumulated-interest routine uses to choose accounts for
            ' UpdateLoanDetailsEVBEFEN.
            Dim pAcBaseType As Enums.EnumClass.BaseTypeEnum = 5
            Dim mytds As DataSet
            Dim myrow() As DataRow
            Dim dAcType As Solroza.Banking.CBS.CBSData.dAccountType

            myBankNature = getBankNature
            objDInt = New Solroza.Banking.CBS.CBSData.dIntCalc

            Dim pLastWorkingDate As Date = pLastWorkDate
            ' The normal path limits the data by the form's account, branch and account-type
            ' ranges. The day-begin path loads the parameters by base type instead.
            If blnCallFromDayBeginForLoanInt = False Then
                mytds = objDInt.gDataSetForIntApplication(pLastWorkingDate, Me.txtFromAcNo, Me.txtToAcNo, Me.txtFromBr, Me.txtToBr, pFromAcType, pToAcType, pCurrencyCode, 0)
            Else
                'We should know also the functionality for DayBegin Loan Interest apply if want to edit this rutine.
                mytds = objDInt.gDataSetForActypeAndAcTypeBrParameter(pAcBaseType)
                pLastWorkingDate = pWorkingDate
            End If

            ' The tables are reassigned only when a dataset comes back. rsAcTypeBr and rsAcType
            ' are class fields that the appliers below also read.
            If Not mytds Is Nothing Then
                rsAcTypeBr = mytds.Tables("AccountTypeBrParam")
                rsAcType = mytds.Tables("AccountType")
            End If

            For Each dr In rsAcTypeBr.Rows

                ' The branch totals are reset for each parameter row, so each branch/account-type
                ' group builds its own figures before sPostAggAcEntry posts them.
                vnBrNormalDr = 0
                vnBrNormalCr = 0
                vnBrPenal = 0
                vnBrFLDSI = 0
                vnBrAccum = 0
                vnBrInd7 = 0
                vnBrInd7NPA = 0
                vnBrInd7Penal = 0
                vnBrAccumCr = 0
                vnBrInd7Cr = 0

                Dim prevDayDPO As Decimal = 0
                ' The date window runs from the day before the working date to the working date.
                ' For a working date of the 15th, it covers the 14th to the 15th.
                rsAcMst = objDInt.gDataTableForAcMstIntApplForEMI(Me.txtFromAcNo, Me.txtToAcNo, dr("BranchCode"), dr("Code"), pCurrencyCode, pWorkingDate.AddDays(-1), pWorkingDate, "")
                If rsAcMst Is Nothing OrElse rsAcMst.Rows.Count = 0 Then
                    GoTo NextRow
                End If

                drAcType = Nothing
                ' The code is compared unquoted and the currency is compared quoted. For code 12
                ' and currency USD, the filter is code = 12 and currencycode = 'USD'.
                myrow = rsAcType.Select("code = " & dr("code") & " and currencycode = '" & dr("currencycode") & "'")
                If myrow.Length > 0 Then
                    drAcType = myrow(0)
                Else
                    GoTo NextRow
                End If

                ' Only FENSANOR banks look up whether the account type is against a borrower. For
                ' every other bank nature, the flag is forced to False.
                If myBankNature = EnumClass.BankNatureEnum.FENSANOR Then
                    dAcType = New Solroza.Banking.CBS.CBSData.dAccountType
                    blnIsActypeAgainstBorrow = dAcType.IsActypeAgainsBorrower(Val(drAcType("code") & ""))
                Else
                    blnIsActypeAgainstBorrow = False
                End If

                ' Pumps pending window messages so the form stays responsive during a long run.
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()

                ' A nonzero PrematureAllow value suppresses penal interest below and is also
                ' passed to the normal debit applier.
                Dim EmiAllo As Short = Val(drAcType("PrematureAllow") & "")

                If Me.ChkApplyDrInt = 1 Then fApplyNormalDr(EmiAllo)
                If Me.ChkApplyPnlInt = 1 And EmiAllo = 0 Then fApplyPenalDr()

                ' FLDSIQ is applied for every row, whatever the option checkboxes say.
                fApplyFLDSIQDr()
                If Me.ChkApplyDrInt = 1 Then
                    If myBankNature = EnumClass.BankNatureEnum.FENSANOR Then
                        fApplyAccumEVBEFEN()
                    Else
                        fApplyAccum()
                    End If
                    ' For these two bank natures, Ind7 is skipped when interest is already applied
                    ' at transaction time. Other natures always apply it when debit interest is
                    ' selected.
                    If myBankNature = EnumClass.BankNatureEnum.Ixriro_Bank Or myBankNature = EnumClass.BankNatureEnum.ZALRORIA Then
                        If blnApplyAtTimeTrn = False Then
                            fApplyInd7()
                        End If
                    Else
                        fApplyInd7()
                    End If

                End If

                ' Runs after all the appliers because it posts the branch totals they have just
                ' accumulated.
                sPostAggAcEntry()

                ' Uses only the first account master row, and treats a DBNull PenalInterest as 0.
                UpdateLoanDetails(rsAcMst.Rows(0).Item("BranchCode"), rsAcMst.Rows(0).Item("AcNo"), 0, IIf(IsDBNull(rsAcMst.Rows(0).Item("PenalInterest")), 0, rsAcMst.Rows(0).Item("PenalInterest")), Nothing)

                ' Records the penal-apply details, keyed on the from account number and the apply
                ' date.
                objDInt.gUpdatePenalIntApplyDetails(Me.txtFromAcNo, Me.ApplyDate)
                objDailyTrans = Nothing

' Skipped rows jump here, so they still clear objDailyTrans and yield to the UI before the next
' row.
NextRow:
                objDailyTrans = Nothing
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
            Next
            Return Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "fBrAcTypeWiseForEMIPenal", g_modName)
        Finally

        End Try

    End Function

    Public Function fBrAcTypeWiseAccumIntApplEVBEFEN(ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pWorkingDate As Object, Optional ByVal pIntInd7 As Decimal = 0, Optional ByVal pIntInd7Penal As Decimal = 0, Optional ByVal pIntOption As Short = 0)
        Try
            Dim vAccumulateTillTdBatchNo As Integer
            objDInt = New Solroza.Banking.CBS.CBSData.dIntCalc

            Dim vAMSTApplyDate As Object


            vAMSTApplyDate = pWorkingDate
            ' Selects parameter rows whose type and branch fall inside the form's ranges, ordered
            ' by branch and then type, so each branch's types are handled together.
            vSql = " Select " & dbHelper.GetFieldNames("AccountTypeBranchParameters", "a") & " from AccountTypeBranchParameters a, BranchMaster b where a.branchCode = b.code and a.code between " & pFromAcType & " and " & pToAcType & " and b.code between " & txtFromBr & " and " & txtToBr & " order by a.BranchCode,a.Code "

            rsAcTypeBr = objDInt.GetRecordSet(vSql)

            'Applying for interest in Interest Applied Table
            vSql = dbHelper.GetSelectQuery("IntAppliedDetails") & " where 1= 2 "
            ' The condition 1 = 2 returns no rows but gives an empty table with the
            ' IntAppliedDetails columns.
            rsIntAppDtl = objDInt.GetRecordSet(vSql)
            For Each dr In rsAcTypeBr.Rows

                ' Only the Ind7 totals are reset here. These are the totals later sent to the
                ' acknowledgement.
                vnBrInd7 = 0
                vnBrInd7NPA = 0
                vnBrInd7Penal = 0

                ' Picks only accounts with positive silent interest and a status other than 9. The
                ' join to accounts supplies BaseType for the loan update further down.
                vSql = "" & " Select " & dbHelper.GetFieldNames("accountmaster", "a") & ",b.basetype from accountmaster a, accounts b where b.branchcode =  " & dr("BranchCode") & " and b.AcType = " & dr("code") & " and " & objDInt.GetIsNullForSQL & "(silentinterest,0) > 0 "
                vSql = vSql & " and a.acno = b.acno and b.status<>9 "

                If ConsiderRange = True Then
                    vSql = vSql & " and a.acno between " & Me.txtFromAcNo & " and " & Me.txtToAcNo
                End If
                vSql = vSql & " order by a.acno "


                rsAcMst = objDInt.GetRecordSet(vSql)
                If rsAcMst Is Nothing OrElse rsAcMst.Rows.Count <= 0 Then
                    GoTo NextRow
                End If

                ' Loads the accounts without the silent-interest condition. Only the first row is
                ' used, for the currency code.
                vSql = dbHelper.GetSelectQuery("accounts") & " where branchcode =  " & dr("BranchCode") & " and status<>9 and AcType = " & dr("code")
                If ConsiderRange = True Then
                    vSql = vSql & " and acno between " & Me.txtFromAcNo & " and " & Me.txtToAcNo
                End If
                vSql = vSql & " order by acno "
                rsAc = objDInt.GetRecordSet(vSql)

                ' With ConsiderRange, the query narrows to the current row's type code. Otherwise
                ' drAcType is the lowest code in the type range.
                vSql = " Select " & dbHelper.GetFieldNames("accounttype", "a") & " from accounttype a where a.code between " & pFromAcType & " and " & pToAcType

                If ConsiderRange = True Then
                    vSql = " Select " & dbHelper.GetFieldNames("accounttype", "a") & " from accounttype a  "
                    vSql = vSql & " where a.code = " & dr("Code")
                End If
                vSql = vSql & " order by a.Code  "
                rsAcType = objDInt.GetRecordSet(vSql)

                drAcMst = rsAcMst.Rows(0)
                drAc = rsAc.Rows(0)

                drAcType = rsAcType.Rows(0)

                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()

                mVarCurrencyCode = drAc("currencycode")

                fAccumApplicationInPartyEVBEFEN()

                ' vAccumulateTillTdBatchNo is declared before the loop, so it is cleared here
                ' and stays 0 when objDailyTrans is Nothing for this row.
                If IntAppFrom > 0 Then
                    vAccumulateTillTdBatchNo = 0
                    If Not objDailyTrans Is Nothing Then
                        vAccumulateTillTdBatchNo = objDailyTrans.TDBatchNumber
                    End If
                    ' The acknowledgement is written only when a batch number came back. A single
                    ' account passes its own AcNo, and several accounts pass 0.
                    If vAccumulateTillTdBatchNo > 0 Then
                        If rsAcMst.Rows.Count = 1 Then
                            objDInt.IntertForIntApplAcknowledgement(dr("BranchCode"), dr("Code"), dr("currencycode"), Me.ApplyDate, Me.ChkApplyCrInt, Me.ChkApplyDrInt, Me.ChkApplyAgClInt, Me.ChkApplyPnlInt, 1, 1, rsAcMst.Rows.Count, 0, 0, 0, 0, 0, vnBrInd7, vnBrInd7Penal, vnBrInd7NPA, 0, 0, 0, vAccumulateTillTdBatchNo, Me.OperatorID, Me.mVarWorkingDate, Me.mvarEntryNode, Me.IntAppFrom, Me.SingleIntAppBranch, rsAcMst.Rows(0)("AcNo"))
                        Else
                            objDInt.IntertForIntApplAcknowledgement(dr("BranchCode"), dr("Code"), dr("currencycode"), Me.ApplyDate, Me.ChkApplyCrInt, Me.ChkApplyDrInt, Me.ChkApplyAgClInt, Me.ChkApplyPnlInt, 1, 1, rsAcMst.Rows.Count, 0, 0, 0, 0, 0, vnBrInd7, vnBrInd7Penal, vnBrInd7NPA, 0, 0, 0, vAccumulateTillTdBatchNo, Me.OperatorID, Me.mVarWorkingDate, Me.mvarEntryNode, Me.IntAppFrom, Me.SingleIntAppBranch, 0)
                        End If
                    End If
                End If

                If rsAcMst.Rows.Count > 0 Then
                    drAcMst = rsAcMst.Rows(0)
                End If

                ' Reads silentinterest as the query loaded it, before UpdateLoanDetailsEVBEFEN
                ' clears it in the database.
                For Each drAcMst In rsAcMst.Rows
                    If drAcMst("BaseType") = 5 Then
                        UpdateLoanDetailsEVBEFEN(drAcMst("BranchCode"), drAcMst("AcNo"), Val(drAcMst("silentinterest") & ""))
                    End If

                Next

                objDailyTrans = Nothing

                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
' This label sits after the yield calls, so skipped rows move straight to the next parameter row.
NextRow:
            Next


            Return Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fBrAcTypeWiseAccumIntApplEVBEFEN", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts accumulated interest for the caller's current rsAcMst. It reads dr (the branch
    ''' parameter row) for rounding and drAcType for the GL account, so both must already be set.
    ''' </summary>
    Private Function fAccumApplicationInPartyEVBEFEN()
        Try

            Dim intCnt As Integer

            Dim pvIntDrInd As Short

            Dim pvAccMstSilentInterest As Decimal

            '===============================================================================================
            Dim avRs As DataView

            avRs = rsAcMst.DefaultView

            ' The filter stays on rsAcMst.DefaultView. The caller's later loop walks rsAcMst.Rows,
            ' so it still sees every row.
            avRs.RowFilter = " isnull(InterestIndDr,0) = 1 and isnull(silentinterest,0) > 0 "

            Dim pvGlCode As Double = IIf(IsDBNull(drAcType("interestreceivableglacno")), 0, drAcType("interestreceivableglacno"))

            For intCnt = 0 To avRs.Count - 1

                pvIntDrInd = IIf(IsDBNull(avRs(intCnt).Item("InterestIndDr")), 0, avRs(intCnt).Item("InterestIndDr"))
                pvAccMstSilentInterest = IIf(IsDBNull(avRs(intCnt).Item("silentinterest")), 0, avRs(intCnt).Item("silentinterest"))

                If pvIntDrInd = 1 And pvAccMstSilentInterest > 0 Then

                    vnDTAmount = avRs(intCnt).Item("silentinterest")

                    ' The rounding rule comes from the branch parameter row. A DBNull value is
                    ' passed to RoundOff as 0.
                    Dim DebitInterestRoundOff As Integer = IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff"))
                    vnDTAmount = RoundOff(vnDTAmount, DebitInterestRoundOff)
                    ' Adds each rounded amount to the branch total. For example, two accounts
                    ' rounded to 120 and 80 add 200 to vnBrAccum.
                    vnBrAccum = vnBrAccum + vnDTAmount

                    ' Call Function to Save in Daily Transaction
                    vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                    vsDTParticular = "Accumulated Int. Apply"

                    vnDTAcNo = avRs(intCnt).Item("AcNo")
                    vnDTTrnType = EnumClass.TransactionTypeEnum.acTypeDr
                    vnDTBrCode = avRs(intCnt).Item("BranchCode")
                    vnDTVchType = EnumClass.VoucherTypesEnum.JournalVoucher
                    sSaveDailyTrn()
                    vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                    vsDTParticular = "Accumulated Int. for A/c " & avRs(intCnt).Item("AcNo")
                    vnDTAcNo = pvGlCode
                    vnDTTrnType = EnumClass.TransactionTypeEnum.acTypeDr
                    vnDTBrCode = avRs(intCnt).Item("BranchCode")
                    vnDTVchType = EnumClass.VoucherTypesEnum.ContraVoucher
                    sSaveDailyTrn()


                End If
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAccumApplicationInPartyEVBEFEN", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Moves an account's silent interest into its loan due interest. Returns Nothing on success,
    ''' and failures are rethrown through LANVOVEXError.
    ''' </summary>
    Public Function UpdateLoanDetailsEVBEFEN(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pInterest As Decimal) As Boolean
        Dim objDLoanDetails As New Solroza.Banking.CBS.CBSData.dLoanDetails
        Dim pSql As String

        Try

            objDLoanDetails = Nothing

            ' A NULL dueinterest counts as 0. For an interest of 250 and a NULL due interest, both
            ' RecSilentInterest and Dueinterest become 250.
            pSql = " update LoanDetails set RecSilentInterest = " & pInterest & ",Dueinterest = " & objdIntCalc.GetIsNullForSQL & "(dueinterest,0) + " & pInterest
            pSql = pSql & " where branchcode = " & pBranchCode & " and Acno = " & pAcNo
            objdIntCalc.ExecCmd(pSql)

            ' Clears the amount by account number alone. Once it is 0, the account no longer
            ' matches the silentinterest > 0 query, so a rerun does not add it to Dueinterest
            ' again.
            pSql = " update accountmaster set silentinterest = 0 where acno =  " & pAcNo
            objdIntCalc.ExecCmd(pSql)

            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanDetailsEVBEFEN", g_modName)
        Finally
        End Try

    End Function


End Class
