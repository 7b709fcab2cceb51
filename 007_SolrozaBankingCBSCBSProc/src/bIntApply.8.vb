' Stages interest-application data for the bIntApply class. One routine posts net forward-interest
' provision vouchers per branch and account type. The others copy accrued debit and penal interest
' from accountmaster and accounts into GracePeriodInt, InterestMaster or SimpleInterestMaster.
' Three routines build rows in memory on an empty template table, got with the false condition 1 =
' 2, and save it in one InsertUpdateRecord call; the other two run INSERT ... SELECT statements
' through ExecCmd. All read the shared ApplyDate, the two range-aware routines also read
' ConsiderRange, txtFromAcNo and txtToAcNo, and every exception is wrapped by LANVOVEXError with
' the routine name and rethrown.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bIntApply
    Inherits BusinessCommon

    ''' <summary>
    ''' For each branch, account type and debit-interest apply date, posts a two-leg journal voucher
    ''' for the net forward interest and records each leg in FwdIntProvision. The voucher legs are
    ''' inserted one at a time through mvarDailyTrans, while the provision rows are buffered and
    ''' saved together at the end.
    ''' </summary>
    Private Sub sFwdIntProvision()
        Dim cDataCommon As New CBSData.DataCommon
        Dim rsFwdIntProv As DataTable
        Dim rsLastIntProd As DataTable
        Dim rsRow As DataRow
        Dim strOldTranDetail As String
        Dim i As Object
        Dim strSelectQuery As String
        Dim dblNetProvision As Double
        Dim dblFwdIntAcnotoBePosted As Double
        Dim dbFwdIntReceivableAC As Double
        Dim dbFwdIntPayableAC As Double
        Dim dbIntRecAC As Double
        Dim dbIntPaidAC As Double
        Dim dblAgClgIntAC As Double
        Dim dblPosnlIntAC As Double
        Dim dblTDSAC As Double

        Try
            ' The false condition returns no rows, only the FwdIntProvision columns, so the table
            ' serves as a template for NewRow.
            strSelectQuery = dbHelper.GetSelectQuery("FwdIntProvision") & " where 1 =2 "
            rsFwdIntProv = objdIntCalc.GetRecordSet(strSelectQuery)

            ' Sums LastIntProduct interest dated after ApplyDate, grouped by branch, account type
            ' and apply date. It covers accounts whose debit-interest apply date is on or after
            ' ApplyDate, that are open or closed on or after ApplyDate, that have DrInterestInd =
            ' 0, and whose branch parameters have a product code other than 1.
            strSelectQuery = " Select Sum (d.DebitInt) as DrInterest, Sum(d.CreditInt) as CrInterest, " & _
                             "Sum(d.PenalInt) as PenalInterest, Sum(d.AgClgInt) as AgClgInterest, " & _
                            "a.BranchCode , a.AcType , a.DrInterestApplDate " & _
                            "  from accountmaster a, accounts b, accounttypeBranchParameters c, " & _
                            "LastIntProduct d where  a.acno = b.acno and " & _
                            "a.DrInterestApplDate >= '" & cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' and (b.closingdate is null or b.closingdate >='" & _
                            cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' ) and " & _
                            "a.DrInterestInd = 0 and " & _
                            "(b.actype = c.actype and b.branchcode = c.branchcode " & _
                            "and c.productcode <> 1) and " & _
                            "d.Date > '" & cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & _
                            "' and b.Acno = d.Acno group by a.BranchCode , " & _
                            "a.AcType, a.DrInterestApplDate "

            rsLastIntProd = objdIntCalc.GetRecordSet(strSelectQuery)

            With rsLastIntProd
                For Each rs As DataRow In rsLastIntProd.Rows

                    ' rsAcType is a class member, overwritten for each group. If no account type
                    ' matches, Rows(0) below throws and the error is rethrown through
                    ' LANVOVEXError.
                    strSelectQuery = dbHelper.GetSelectQuery("accountType") & " where code = " & rs("AcType")
                    rsAcType = objdIntCalc.GetRecordSet(strSelectQuery)

                    ' Each sum is taken as absolute, so signs stored in LastIntProduct do not
                    ' matter. Example: CrInterest 500, DrInterest 300, AgClgInterest 50 and
                    ' PenalInterest 20 give 500 - 300 - 50 - 20 = 130.
                    dblNetProvision = CDbl(Abs(rs("CrInterest")) - Abs(rs("DrInterest")) - Abs(rs("AgClgInterest")) - Abs(rs("PenalInterest")))

                    With rsAcType
                        dbFwdIntReceivableAC = CDbl(.Rows(0)("InterestReceivedAccount"))
                        dbFwdIntPayableAC = CDbl(.Rows(0)("InterestPaidAccount"))
                        dblAgClgIntAC = CDbl(.Rows(0)("AgainstClgInterestAccount"))
                        dblPosnlIntAC = CDbl(.Rows(0)("PenalInterestAccount"))
                        dblTDSAC = CDbl(.Rows(0)("TDSPayableGLAccount"))

                        'Changes as on 21/04/2004
                        dbIntPaidAC = CDbl(.Rows(0)("InterestPayableAccount"))
                        dbIntRecAC = CDbl(.Rows(0)("InterestreceivableAccount"))
                        'End --- Changes as on 21/04/2004
                    End With

                    ' A positive net, such as 130 in the example, posts both legs to
                    ' InterestPayableAccount, because dbIntRecAC is overwritten with the same
                    ' number. A zero or negative net, such as credit 100 against debit 250 giving
                    ' -150, posts the first leg to InterestReceivedAccount and the second to
                    ' InterestreceivableAccount, and the amount keeps its sign.
                    If dblNetProvision > 0 Then
                        dblFwdIntAcnotoBePosted = dbIntPaidAC

                        dbIntRecAC = dbIntPaidAC

                        strOldTranDetail = " Net Prov.for Fwd Int Paid - Agnst.Paid Ac"
                    Else
                        dblFwdIntAcnotoBePosted = dbFwdIntReceivableAC

                        strOldTranDetail = " Net Prov.for Fwd Int Rec - Agnst.Rec Ac"
                    End If
                    With mvarDailyTrans
                        ' Two passes write the two legs: the first with nature Credit to the
                        ' chosen account, the second with nature Penal to dbIntRecAC.
                        ' mvarDailyTrans is reused, so every property is set again on each pass.
                        For i = 1 To 2
                            If i = 1 Then
                                .AcNo = dblFwdIntAcnotoBePosted
                                .CrDr = TransactionNatureEnum.Credit

                            Else
                                .AcNo = dbIntRecAC
                                .CrDr = TransactionNatureEnum.Penal

                            End If

                            .TrnAuto = 0
                            .Amount = CDec(dblNetProvision)
                            .Particulars = strOldTranDetail
                            .EntryNode = mvarEntryNode
                            .TrnType = 21
                            .VoucherType = VoucherTypesEnum.JournalVoucher
                            .VoucherTakenFrom = ModuleTypesEnum.Interest
                            .BranchCode = CInt(rs("BranchCode"))
                            .Supervisor = OperatorID
                            .OperatorID = OperatorID
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            ' On a failed insert, the leg's error text is added to ErrorStr and
                            ' the method jumps to ExitProc, which returns before rsFwdIntProv is
                            ' saved, so none of the buffered provision rows are written.
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            Else
                                ErrorStr = ErrorStr & mvarDailyTrans.ErrorStr
                                GoTo ExitProc
                            End If

                            ' Each leg gets a matching provision row with the same account, nature
                            ' and signed amount, and with EffDate taken from the group's
                            ' DrInterestApplDate.
                            With rsFwdIntProv
                                rsRow = rsFwdIntProv.NewRow
                                If i = 1 Then
                                    rsRow("AcNo") = dblFwdIntAcnotoBePosted
                                    rsRow("IntNature") = TransactionNatureEnum.Credit

                                Else
                                    rsRow("AcNo") = dbIntRecAC
                                    rsRow("IntNature") = TransactionNatureEnum.Penal
                                End If
                                rsRow("IntApplyDate") = Format(ApplyDate, "DD/MMM/YYYY")
                                rsRow("Amount") = dblNetProvision
                                rsRow("EffDate") = rs("DrInterestApplDate")
                                rsFwdIntProv.Rows.Add(rsRow)
                            End With
                        Next
                    End With
                Next
            End With
            ' Saves all buffered provision rows in one call, after every group has been posted.
            objdIntCalc.InsertUpdateRecord(rsFwdIntProv)

ExitProc:
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sFwdIntProvision", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Copies the total outstanding interest of each account with a grace period into
    ''' GracePeriodInt as one Debit-nature row, in a single INSERT ... SELECT.
    ''' </summary>
    Private Sub sPostDataForGracePrdInt()
        ' Date 22/04/2002
        Dim cDataCommon As New CBSData.DataCommon
        Dim strSelectQuery As String

        Try
            strSelectQuery = " Insert into GracePeriodInt (Acno,IntApplyDate," & _
                   "IntNature,Amount,EffDate ) "

            ' GetIsNullForSQL supplies the null-replacement function, so each null column counts
            ' as 0. Example: DrInterest 100, penalinterest null, FLDSIQInterest 0 and
            ' AgclgInterest 25 give 125. EffDate is the apply-date string from GetDateStringForSQL
            ' plus a.IntGracePrd, added by the database.
            strSelectQuery = strSelectQuery & " Select a.acno, a.DrInterestApplDate, " & _
                   TransactionNatureEnum.Debit & _
                   " as IntNature, " & cDataCommon.GetIsNullForSQL() & _
                   "(b.DrInterest,0) + " & cDataCommon.GetIsNullForSQL() & "(b.penalinterest,0) + " & cDataCommon.GetIsNullForSQL() & "(b.FLDSIQInterest,0) + " & cDataCommon.GetIsNullForSQL() & _
                   "(b.AgclgInterest,0) , " & cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & " +  " & _
                   "a.IntGracePrd as EffDate "

            ' Only accounts with a grace period above 0 and a nonzero total are copied. Unlike the
            ' other queries here, there is no apply-date or closing-date filter.
            strSelectQuery = strSelectQuery & "  from accountmaster a, accounts b where  a.acno = b.acno and " & _
                  cDataCommon.GetIsNullForSQL() & "(a.IntGracePrd,0) > 0 and " & cDataCommon.GetIsNullForSQL() & "(b.DrInterest,0) + " & cDataCommon.GetIsNullForSQL() & "(b.penalinterest,0) + " & cDataCommon.GetIsNullForSQL() & "(b.FLDSIQInterest,0) + " & cDataCommon.GetIsNullForSQL() & _
                  "(b.AgclgInterest,0) <> 0 "

            objdIntCalc.ExecCmd(strSelectQuery)
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostDataForGracePrdInt", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds InterestMaster rows from the records GetRsForPostDataForNormalInt returns for one
    ''' branch and account type, gives each row the next Auto number, and saves them together.
    ''' </summary>
    Private Sub sPostDataForNormalInt(ByVal pBrCode As Integer, ByRef pAcType As Integer)
        ' Model Programme 2000
        ' A) Transaction occurs   B) Is master comes ( say a/c no 8, 10, 12 for cr intId
        Dim objmethods As New bInterestMaster
        Dim rsRow As DataRow
        Dim rs As DataTable
        Dim lRS As DataTable
        Dim lAutoNo As Integer
        Dim strSelectQuery As String
        Dim lRow As DataRow

        Try

            objmethods = New bInterestMaster
            strSelectQuery = dbHelper.GetSelectQuery("InterestMaster") & " where 1 = 2  "
            rs = objDInt.GetRecordSet(strSelectQuery)

            ' getNextAuto gives the first Auto value, which is incremented after each added row,
            ' so one call numbers a consecutive block.
            lAutoNo = objmethods.getNextAuto
            'Check if Interest is included in command line
            If ConsiderRange = True Then
                ' With ConsiderRange set, the account range from txtFromAcNo to txtToAcNo is
                ' passed; otherwise the flag is False and both bounds are 0.
                lRS = objDInt.GetRsForPostDataForNormalInt(pBrCode, pAcType, ApplyDate, True, txtFromAcNo, txtToAcNo)
            Else
                lRS = objDInt.GetRsForPostDataForNormalInt(pBrCode, pAcType, ApplyDate, False, 0, 0)
            End If

            ' Columns are read by position: 0 account, 1 apply date, 2 nature, 3 debit amount, 4
            ' effective date, 5 NPA status, 6 status, 7 penal amount. A record with 120 in column
            ' 3 and 15 in column 7 yields two rows numbered n and n+1, while one with neither
            ' above 0 yields none.
            For Each lRow In lRS.Rows
                If lRow(3) > 0 Then 'Dr Interest is applicable
                    rsRow = rs.NewRow
                    rsRow("Auto") = lAutoNo
                    rsRow("AcNo") = lRow(0)
                    rsRow("IntApplyDate") = lRow(1)
                    rsRow("IntNature") = lRow(2)
                    rsRow("Amount") = lRow(3)
                    rsRow("NetAmount") = lRow(3)
                    rsRow("EffDate") = lRow(4)
                    rsRow("Npastatus") = lRow(5)
                    rsRow("Status") = lRow(6)
                    lAutoNo = lAutoNo + 1
                    rs.Rows.Add(rsRow)
                End If
                If lRow(7) > 0 Then ' Penal Interest is applicable
                    rsRow = rs.NewRow
                    rsRow("Auto") = lAutoNo
                    rsRow("AcNo") = lRow(0)
                    rsRow("IntApplyDate") = lRow(1)
                    ' The penal row carries the fixed nature 3 instead of column 2, with the other
                    ' fields copied as for the debit row.
                    rsRow("IntNature") = 3
                    rsRow("Amount") = lRow(7)
                    rsRow("NetAmount") = lRow(7)
                    rsRow("EffDate") = lRow(4)
                    rsRow("Npastatus") = lRow(5)
                    rsRow("Status") = lRow(6)
                    lAutoNo = lAutoNo + 1
                    rs.Rows.Add(rsRow)
                End If
            Next

            objDInt.InsertUpdateRecord(rs)
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostDataForNormalInt", g_modName)
        Finally
            objmethods = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies debit interest and then penal interest from accounts into SimpleInterestMaster with
    ''' two INSERT ... SELECT statements, each run by its own ExecCmd.
    ''' </summary>
    Private Sub sPostDataForSimpleInt()
        ' Model Programme 2000
        ' Simple Int Box gets Checked
        Dim strSelectQuery As String
        Dim cDataCommon As New CBSData.DataCommon
        Try

            strSelectQuery = " Insert into SimpleInterestMaster(Acno,IntApplyDate," & _
                   "IntNature,Amount,EffDate ) "

            ' Debit rows take b.DrInterest from accounts, but the filter tests DrInterest and
            ' InterestIndDr = 1 on accountmaster. It also applies the same apply-date and
            ' closing-date rules as sFwdIntProvision.
            strSelectQuery = strSelectQuery & " Select a.acno, a.DrInterestApplDate, " & _
                   TransactionNatureEnum.Debit & " as IntNature, b.DrInterest, " & _
                   cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & " +  " & _
                   "a.IntGracePrd as EffDate "

            strSelectQuery = strSelectQuery & "  from accountmaster a, accounts b where  a.acno = b.acno and " & _
                  "a.DrInterestApplDate >= '" & cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' and (b.closingdate is null or b.closingdate >='" & _
                  cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' ) and " & _
                  "a.DrInterest <> 0 and a.InterestIndDr = 1 "

            objdIntCalc.ExecCmd(strSelectQuery)

            strSelectQuery = " Insert into SimpleInterestMaster(Acno,IntApplyDate," & _
                   "IntNature,Amount,EffDate ) "

            ' The penal pass repeats the debit query with nature Penal, amount b.PenalInterest and
            ' the filter a.PenalInterest <> 0 and InterestIndPenal = 1. An account matching both
            ' filters gets two rows.
            strSelectQuery = strSelectQuery & " Select a.acno, a.DrInterestApplDate, " & _
                   TransactionNatureEnum.Penal & " as IntNature, b.PenalInterest, " & _
                   cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & " + " & _
                   "a.IntGracePrd as EffDate "

            strSelectQuery = strSelectQuery & "  from accountmaster a, accounts b where  a.acno = b.acno and " & _
                  "a.DrInterestApplDate >= '" & cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' and (b.closingdate is null or b.closingdate >='" & _
                  cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' ) and " & _
                  "a.PenalInterest <> 0 " & _
                  " and a.InterestIndPenal = 1 "
            objdIntCalc.ExecCmd(strSelectQuery)
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostDataForSimpleInt", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Copies the debit interest of accounts with InterestIndDr = 2 or NPA = 1 into InterestMaster,
    ''' optionally limited to an account range, with fixed NPA status 0 and status 8.
    ''' </summary>
    Private Sub sPostDataForNPAInt()
        ' Model Programme 2000
        Dim objmethods As New bInterestMaster
        Dim rsRow As DataRow
        Dim rs As DataTable
        Dim lRS As DataTable
        Dim lAutoNo As Integer
        Dim strSelectQuery As String
        Dim cDataCommon As New CBSData.DataCommon
        Dim lRow As DataRow

        Try

            strSelectQuery = dbHelper.GetSelectQuery("InterestMaster") & " where 1 = 2  "

            rs = objDInt.GetRecordSet(strSelectQuery)

            ' Auto numbers start at getNextAuto and rise by one per copied row, as in
            ' sPostDataForNormalInt.
            lAutoNo = objmethods.getNextAuto
            ' After trial to prevent insert of records for npa even if d/intareapplicable
            strSelectQuery = ""
            strSelectQuery = " Select a.acno, a.DrInterestApplDate, " & _
                    TransactionNatureEnum.Debit & " as IntNature, b.DrInterest, " & _
                    cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & " + " & _
                    "a.IntGracePrd as EffDate "

            strSelectQuery = strSelectQuery & "  from accountmaster a, accounts b where  a.acno = b.acno and " & _
                   "a.DrInterestApplDate >= '" & cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' and (b.closingdate is null or b.closingdate >='" & _
                   cDataCommon.GetDateStringForSQL(CDate(ApplyDate), False) & "' ) and " & _
                   "a.DrInterest <> 0 and (a.InterestIndDr = 2  or a.NPA = 1) "

            If ConsiderRange = True Then
                ' Both bounds go through CDec and the invariant culture, so the SQL always gets
                ' '.' as the decimal separator whatever the locale. Non-numeric text throws here
                ' and is rethrown through LANVOVEXError.
                strSelectQuery = strSelectQuery & " and a.acno between " & _
                    CDec(txtFromAcNo).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                    " and " & CDec(txtToAcNo).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
            ' Every selected row is copied. Unlike sPostDataForNormalInt, the loop has no amount
            ' check and does not set NetAmount.
            lRS = objDInt.GetRecordSet(strSelectQuery)
            For Each lRow In lRS.Rows
                rsRow = rs.NewRow
                rsRow("Auto") = lAutoNo
                rsRow("AcNo") = lRow(0)
                rsRow("IntApplyDate") = lRow(1)
                rsRow("IntNature") = lRow(2)
                rsRow("Amount") = lRow(3)
                rsRow("EffDate") = lRow(4)
                rsRow("Npastatus") = 0
                rsRow("Status") = 8
                lAutoNo = lAutoNo + 1
                rs.Rows.Add(rsRow)
            Next

            ' All rows are saved in one call after the loop, so an error before this point saves
            ' no InterestMaster rows from this routine.
            objDInt.InsertUpdateRecord(rs)
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostDataforNPAInt", g_modName)
        Finally
        End Try
    End Sub
End Class
