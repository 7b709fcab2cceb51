' Selects and runs one pending-approval query per AuthoIDEnum value. GetList first reads the
' branch record for its working date and department-wise flag, then derives the SQL fragments most
' lists share: the section or department filter, the limit-validity clause and the node condition.
' It then picks one query in a large Select Case and runs it once at the end. The public field
' blnSectionWise must be set before GetList runs, and the private sign-server flag is raised only
' around the signature-correction query and cleared in Finally. The other public methods each
' compose their own narrower list or count, and every method rethrows failures through
' LANVOVEXError.
Option Explicit On

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.dData
Imports System.Data.SqlTypes
Imports System.Globalization
Imports System.Threading
Imports System.Text
Imports System.Exception
Imports System.Math
''' <summary>
''' Builds the pending-approval lists for a branch. Each method composes SQL text for the current
''' provider and returns the rows through OpenDataTable.
''' </summary>
Public Class dAuthorisation : Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in each Catch block, together with a method tag, so a rethrown error
    ''' names this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAuthorisation"
    ''' <summary>
    ''' Name given to the table returned by GetUnAuthoNoOfRecords and by most GetList paths. The
    ''' merged AgricultureDevBank rejection list, the empty department-wise table and the other
    ''' public methods return tables with an empty name instead.
    ''' </summary>
    Const TableName As String = "Authorisation"
    ' Variables 
    Dim blnUseSignServer As Boolean
    ''' <summary>
    ''' Set by the caller before GetList to restrict lists to the supervisor's section.
    ''' </summary>
    Public blnSectionWise As Boolean

    ' Create
    Public Sub New()

    End Sub
    ' 'oooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Protected Overrides ReadOnly Property UseSignServer() As Boolean
        Get
            ' This value is True only while GetList is loading the SignatureCorrectionHO list.
            Return blnUseSignServer
        End Get
    End Property
    ' 'ooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function GetList(ByVal BranchID As Integer, ByVal AuthoId As EnumClass.AuthoIDEnum, Optional ByRef iNodeId As Object = Nothing, Optional ByRef RecordNo As Object = Nothing, Optional ByRef iClgType As Object = Nothing, Optional ByVal strUserCurrency As String = "", Optional ByVal pSpr As Integer = 0, Optional ByVal pOrderBy As Integer = 0, Optional ByVal pCFAAccount As Boolean = False, Optional ByVal pCrDrInd As Short = 0, Optional ByVal showPostTrn As Short = 0) As DataTable
        ' Used only for the early return when department-wise approval finds no department. Every
        ' other path returns the table produced by OpenDataTable directly.
        Dim dtQuery As DataTable
        Dim strQuery As String = ""
        Dim strTrnFor As String = ""
        ' Credit/debit code that the authotrnlist group filters on. It is set per AuthoId inside
        ' that group and is also read by the ClearingChequesCreditMulti query, which otherwise
        ' builds its own text.
        Dim intCRDR As Short
        ' Read once from getBankNature, so every bank-specific branch below sees the same value
        ' for the whole call. A value that matches none of the named banks falls through to each
        ' case's default query.
        Dim BankNature As EnumClass.BankNatureEnum
        ' Stays empty unless a positive node was passed. Several cases append it just before their
        ' ORDER BY, so an empty value adds no filter and leaves the sort clause where it belongs.
        Dim strNodeCondition As String = ""
        Dim strSectionWise As String = ""
        ' Reused twice: first for the branch record that supplies the working date and approval
        ' mode, later as the result table of the merged AgricultureDevBank rejection list.
        Dim dtBranch As New DataTable
        Dim dBranchMaster As New dBranchMaster
        ' Only GetDPChekingDetails is called on this instance. The DailyTransactions case creates
        ' its own parameters object for the incomplete-batch setting.
        Dim dBankParameters As New dBankParameters
        Try
            ' Used only by the three security and stock lists, which pass it to GetSubQueryForLang
            ' so the security nature description comes back in the user's language.
            Dim strLanguage As String
            strLanguage = ""
            ' The UI culture name picks the language for the security nature descriptions.
            With Thread.CurrentThread.CurrentUICulture
                strLanguage = .TextInfo.CultureName
            End With
            ' The bank nature changes column lists, filters and joins in many cases below,
            ' including the ICC sheet layout, the account lists, the DailyTransactions scroll
            ' totals and the rejection-reason merge at the end.
            BankNature = CType(getBankNature(), EnumClass.BankNatureEnum)
            ' GetRecord must return a row for BranchID. Row 0 of an empty table raises an
            ' IndexOutOfRangeException, which surfaces through LANVOVEXError.
            dtBranch = dBranchMaster.GetRecord(BranchID)
            ' All date conditions below use the branch working date, not the machine clock.
            Dim WorkingDate As Date = CDate(dtBranch.Rows(0)("WorkingDate"))

            ' Section-wise filtering keeps only entries whose operator's HODCode equals the
            ' supervisor code pSpr. The department rule below runs afterwards and replaces it when
            ' the branch uses department-wise approval.
            If blnSectionWise Then strSectionWise = " and u.HODCode=" & CStr(pSpr)
            ' With department-wise approval, a supervisor whose department code is 0 or null gets
            ' an empty table rather than the whole branch list.
            If Not IsDBNull(dtBranch.Rows(0)("UserDeptWiseAutho")) AndAlso dtBranch.Rows(0)("UserDeptWiseAutho") = 1 Then
                ' If no user row is found, ExecuteScalar returns Nothing, which converts to 0 and
                ' so also yields the empty table.
                Dim iDepartmentCode As Integer = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & CStr(pSpr), True)
                ' Any query that appends strSectionWise must join users under the alias u, because
                ' both the section filter and this department filter name u.HODCode or
                ' u.userdeptcode.
                If iDepartmentCode > 0 Then
                    strSectionWise = " and u.userdeptcode=" & iDepartmentCode & " "
                Else
                    ' This table has no columns as well as no rows, so a caller that reads columns
                    ' by name must check for an empty table before binding.
                    dtQuery = New DataTable
                    Return dtQuery
                End If
            End If

            ' GetDPChekingDetails fills these three values through ByRef: whether limit renewal
            ' must be checked, whether stock renewal must be checked, and the grace in days added
            ' to those renewal dates.
            Dim blnDoNotCheckLimitAutho As Boolean
            Dim blnDoNotCheckLimitSubAutho As Boolean
            Dim intAuthoDueDays As Integer
            dBankParameters.GetDPChekingDetails(blnDoNotCheckLimitAutho, blnDoNotCheckLimitSubAutho, intAuthoDueDays)

            ' strTrnFor narrows the LimitAccount drawing-power subqueries to limits still in
            ' force. It is spliced into the SQL Server PostTrnBal column and into both
            ' WithdrawableFund columns. Example: with 5 due days, a limit renewed on the 1st
            ' counts while the working date is on or before the 6th, and only if its document
            ' renewal date has not passed.
            If blnDoNotCheckLimitAutho Then
                ' Oracle adds the grace days to to_date(renewaldate) with plain addition, while
                ' SQL Server uses DATEADD. Both compare against the working date written as a
                ' string literal in SQLDATEFORMAT.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    strTrnFor = " and renewaldate is not null and" & _
                    " (to_date(renewaldate) + " & intAuthoDueDays & ")" & _
                    " >= '" & WorkingDate.ToString(SQLDATEFORMAT) & "'" & _
                    " and docrenewaldate is not null and docrenewaldate>='" & WorkingDate.ToString(SQLDATEFORMAT) & "' "
                Else
                    ' The fragment opens with " and " so it can follow the acno condition inside
                    ' each LimitAccount subquery with no further joining text. Example: 3 due days
                    ' and renewal on the 10th keep the limit while the working date is the 13th or
                    ' earlier.
                    strTrnFor = " and renewaldate is not null and" & _
                                 " DATEADD(day," & intAuthoDueDays & ",renewaldate)" & _
                                 " >='" & WorkingDate.ToString(SQLDATEFORMAT) & "'" & _
                                    " and docrenewaldate is not null and docrenewaldate>='" & WorkingDate.ToString(SQLDATEFORMAT) & "' "
                End If
            End If
            ' A limit with no stock renewal date always passes. Otherwise the stock renewal date
            ' plus the due days must reach the working date, and todatint must be 0 or null.
            If blnDoNotCheckLimitSubAutho Then
                ' This part is appended to whatever the first block produced. With only the stock
                ' flag set, strTrnFor holds just the stock condition. With neither flag, it stays
                ' empty and the subqueries count every live limit row whose authorised flag is 0.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' The date literal in this stock condition comes from GetDateStringForSQL,
                    ' while the renewal condition above formats the same working date with
                    ' SQLDATEFORMAT.
                    strTrnFor = strTrnFor & _
                                " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & intAuthoDueDays & ") >='" & GetDateStringForSQL(WorkingDate) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                Else
                    strTrnFor = strTrnFor & _
                            " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & intAuthoDueDays & ",stockrenewaldate)>='" & GetDateStringForSQL(WorkingDate) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                End If
            End If
            ' The clearing queries name the clearing table ct, so the node column is qualified
            ' there. The other lists append it unqualified. A node of 0 or below means no node
            ' filter.
            If Not IsNothing(iNodeId) Then
                ' Val turns the passed object into a number. A non-numeric value gives 0 and so
                ' adds no node filter, the same as Nothing or a value below 1.
                If Val(iNodeId) > 0 Then
                    If AuthoId = EnumClass.AuthoIDEnum.ICCSheetEntryAutho Or AuthoId = EnumClass.AuthoIDEnum.IccSheetEntryBranchWiseAutho Then
                        strNodeCondition = " and ct.entrynode=" & Val(iNodeId)
                    Else
                        strNodeCondition = " and entrynode=" & Val(iNodeId)
                    End If
                End If
            End If


            ' Each Case only builds strQuery, and the query runs once after End Select. An AuthoId
            ' that matches no Case leaves strQuery as the empty string it was initialised to, and
            ' that empty text is what reaches OpenDataTable.
            Select Case AuthoId
                ' These eight lists read pending entries from authotrnlist with one shared column
                ' layout and the same base filters. They differ in crdr code, branch column,
                ' voucher-source split and the optional balance columns.
                ' ClearingChequesCreditMulti builds this text as well but replaces it with its own
                ' query further down.
                Case EnumClass.AuthoIDEnum.Cash, EnumClass.AuthoIDEnum.LocalCheques, _
                     EnumClass.AuthoIDEnum.CashWithdrawal, EnumClass.AuthoIDEnum.TransferCheques, _
                     EnumClass.AuthoIDEnum.TDSubBatch, _
                     EnumClass.AuthoIDEnum.ClearingChequesCreditMulti, _
                     EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing, _
                     EnumClass.AuthoIDEnum.NewAccountTransfer
                    ' TDSubBatch returns tdbatchnumber in place of branchcode and depositnumber in
                    ' place of chequenumber. A caller reading by column position sees a different
                    ' layout for it.
                    If AuthoId <> EnumClass.AuthoIDEnum.TDSubBatch Then
                        strQuery = "select al.recno,al.branchcode,"
                    Else
                        strQuery = "select al.tdbatchnumber,al.recno,"
                    End If

                    ' Amount and crdr always follow the cheque or deposit column, so the optional
                    ' PostTrnBal and WithdrawableFund columns land between crdr and opr when they
                    ' are added.
                    strQuery = strQuery & _
                               "al.acno,al.name,al.trntype," & _
                               IIf(AuthoId <> EnumClass.AuthoIDEnum.TDSubBatch, "al.chequenumber,", "al.depositnumber,") & _
                               " al.amount,al.crdr, "
                    ' PostTrnBal shows the balance as it would stand once this entry is
                    ' authorised. For crdr below 4 the amount is added, otherwise it is
                    ' subtracted. Drawing power from unauthorised limits is added and active
                    ' frozen amounts are deducted. Example: balance 1000 and a debit of 200 with
                    ' drawing power 500 gives 1300.
                    If (AuthoId = EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing) OrElse (showPostTrn = 1 AndAlso (AuthoId = EnumClass.AuthoIDEnum.TransferCheques Or AuthoId = EnumClass.AuthoIDEnum.NewAccountTransfer)) Then
                        ' Oracle builds PostTrnBal inline as one CASE whose two branches repeat
                        ' the balance, drawing-power and frozen subqueries, and wraps the whole in
                        ' NVL so a missing account gives 0. Unlike the SQL Server form, its
                        ' LimitAccount subquery does not include strTrnFor.
                        If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                            strQuery = strQuery & " NVL(" & _
                                                  "case when al.crdr < 4 then " & _
                                                  "nvl((select clearbalance from accountmaster where acno = al.acno),0) + nvl(al.amount,0) + " & _
                                                  "nvl((select NVL(sum(drawingpower),0) from LimitAccount l where acno=al.acno  and NVL(status,0)<>9 and l.authorised=0),0) - " & _
                                                  " NVL((select NVL(sum(frozenamount),0) from frozenlimit f " & _
                                                  "where f.acno=al.acno and '" & WorkingDate.ToString(SQLDATEFORMAT) & "' between f.frozenfrom and f.frozenupto and f.authorised=1 and NVL(f.status,0)<>9),0) " & _
                                                  "else " & _
                                                  "nvl((select clearbalance from accountmaster where acno = al.acno),0) - nvl(al.amount,0) + " & _
                                                  "nvl((select NVL(sum(drawingpower),0) from LimitAccount l where acno=al.acno  and NVL(status,0)<>9 and l.authorised=0),0) - " & _
                                                  " NVL((select NVL(sum(frozenamount),0) from frozenlimit f " & _
                                                  "where f.acno=al.acno and '" & WorkingDate.ToString(SQLDATEFORMAT) & "' between f.frozenfrom and f.frozenupto and f.authorised=1 and NVL(f.status,0)<>9),0) " & _
                                                  "end ,0) PostTrnBal, "
                        Else
                            ' SQL Server computes drawing power net of frozen amounts once, inside
                            ' the derived table ab, and then applies the sign by crdr. When
                            ' accountmaster has no row for the account, the outer isnull returns
                            ' 0. The PostTrnBal = alias form is SQL Server syntax.
                            strQuery = strQuery & "PostTrnBal = isnull((select case when al.crdr < 4 " & _
                                                   "then ab.clearbalance + al.amount + ab.drawingpower " & _
                                                   "else ab.clearbalance - al.amount + ab.drawingpower end " & _
                                                   " from (select clearbalance, " & _
                                                   "   DrawingPower= (select isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0) from frozenlimit f " & _
                                                   "   where f.acno=al.acno and '" & WorkingDate.ToString(SQLDATEFORMAT) & "' between f.frozenfrom and f.frozenupto and f.authorised=1 " & _
                                                   "   and IsNull(f.status,0)<>9),0) from LimitAccount l where acno=al.acno " & strTrnFor & "  " & _
                                                   " and IsNull(status,0)<>9 and l.authorised=0) " & _
                                                   "   from accountmaster where acno = al.acno ) ab ),0),  "
                        End If
                    End If
                    ' WithdrawableFund is the clear balance plus pending credits, minus pending
                    ' debits, minus the freezing amount, plus drawing power net of frozen limits,
                    ' plus the balance of a linked term deposit. Pending means dailytransactions
                    ' rows with status 0, authorised 0 and type below 26. Example: 1000 + 200 - 50
                    ' - 100 + 500 + 0 = 1550.
                    If (AuthoId = EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing OrElse showPostTrn = 1 AndAlso (AuthoId = EnumClass.AuthoIDEnum.TransferCheques OrElse AuthoId = EnumClass.AuthoIDEnum.NewAccountTransfer)) Then
                        ' Oracle sums the pending credits and debits inline. Its frozen-limit
                        ' subquery groups by f.acno, so with no frozen rows it returns no row and
                        ' NVL turns that into 0. The linked-deposit term adds deposit amount,
                        ' interest, paid-back part withdrawals and refunded tax, and deducts
                        ' withdrawals, dues, interest paid and tax. Example: deposit 10000,
                        ' interest 500, interest paid 200 and tax 50 give 10250.
                        If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                            strQuery = strQuery & " NVL((select ClearBalance " & _
                                                    "+ NVL((select NVL(sum(amount),0) from dailytransactions where crdr < 4 and status = 0 and authorised = 0 and type < 26 and acno = al.acno),0) " & _
                                                    "- NVL((select NVL(sum(amount),0) from dailytransactions where crdr > 3  and status = 0 and authorised = 0 and type < 26 and acno =  al.acno),0) " & _
                                                    "- NVL(FreezingAmount,0) +  " & _
                                                    "NVL((select NVL(sum(drawingpower),0)-NVL((select NVL(sum(frozenamount),0) from frozenlimit f " & _
                                                    "where f.acno=al.acno and '" & WorkingDate.ToString(SQLDATEFORMAT) & "'  between f.frozenfrom and f.frozenupto and f.authorised=1 and NVL(f.status,0)<>9 group by f.acno )" & _
                                                    ",0) from LimitAccount l where acno=al.acno " & strTrnFor & " and NVL(status,0)<>9 and l.authorised=0),0) " & _
                                                    "+ (select NVL((select sum((NVL(d.DepositAmount, 0) - NVL(d.PartWithdrawal, 0) + NVL(d.InterestAmount, 0) - NVL(d.PartwithdrawalDue, 0) - NVL(d.InterestPaid, 0) + NVL(d.PartwithdrawalPaid, 0) - NVL(d.CummulativeTax, 0) + NVL(d.PartwithdrawalTax, 0) + NVL(d.ExcessInterest, 0))) from depositmaster d where d.acno = t.TDLinkAccount and NVL(d.status,0) <> 9 group by d.acno), 0) from accountmaster a, tdlink t Where a.Acno = t.Acno and a.acno = al.acno) FlxBalance" & _
                                                    " from accountmaster where acno = al.acno),0) WithdrawableFund, "
                        Else
                            ' SQL Server gathers each part as a named column of the derived table
                            ' ab and adds them in the outer select. isnull on FlxBalance lets an
                            ' account with no tdlink row contribute 0, and the outer IsNull gives
                            ' 0 when accountmaster has no row for the account.
                            strQuery = strQuery & "WithdrawableFund= IsNull((select isnull(ab.ClearBalance + ab.ShadowCr - ab.ShadowDr - ab.FreezingAmount + ab.DrawingPower + isnull(ab.FlxBalance,0),0) " & _
                                                    "from " & _
                                                    "(select ClearBalance , ShadowCr = (select isnull(sum(amount),0) from dailytransactions where crdr < 4 and status = 0 and authorised = 0 and type < 26 and acno = al.acno), " & _
                                                    "ShadowDr = (select isnull(sum(amount),0) from dailytransactions where crdr > 3  and status = 0 and authorised = 0 and type < 26 and acno =  al.acno), FreezingAmount, " & _
                                                    "DrawingPower= (select isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0) from frozenlimit f where f.acno=al.acno " & _
                                                    "and '" & WorkingDate.ToString(SQLDATEFORMAT) & "'  between f.frozenfrom and f.frozenupto and f.authorised=1 and IsNull(f.status,0)<>9),0) " & _
                                                    "from LimitAccount l where acno=al.acno " & strTrnFor & " and IsNull(status,0)<>9 and l.authorised=0), " & _
                                                    "FlxBalance = (select isnull((select sum((isnull(d.DepositAmount, 0) - isnull(d.PartWithdrawal, 0) + isnull(d.InterestAmount, 0) - isnull(d.PartwithdrawalDue, 0) - isnull(d.InterestPaid, 0) + isnull(d.PartwithdrawalPaid, 0) - isnull(d.CummulativeTax, 0) + isnull(d.PartwithdrawalTax, 0) + isnull(d.ExcessInterest, 0))) from depositmaster d where d.acno = t.TDLinkAccount and IsNull(d.status,0) <> 9 group by d.acno), 0) " & _
                                                    "from accountmaster a, tdlink t Where a.Acno = t.Acno and a.acno = al.acno) from accountmaster where acno = al.acno ) ab ),0), "
                        End If
                    End If
                    ' Only the FROM/WHERE head differs between the two branches below. The column
                    ' tail from al.opr to al.currencyamount is the same, so every list in this
                    ' group ends with the same columns.
                    Select Case AuthoId
                        ' These three transfer lists match the branch on al.transactioncode. Every
                        ' other list in this group matches on al.branchcode.
                        Case EnumClass.AuthoIDEnum.TransferCheques, EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing, EnumClass.AuthoIDEnum.NewAccountTransfer
                            ' users is left-joined so entries whose operator has no users row
                            ' still appear. While a section or department filter is active, such
                            ' entries drop out, because u.HODCode or u.userdeptcode is then null
                            ' and fails the comparison.
                            strQuery = strQuery & _
                                      "al.opr,al.entrynode,al.type,al.vouchertype,al.vouchertakenfrom,al.accurrency," & _
                                      "al.operator,al.currencycode,al.currencyrate,al.currencyamount " & _
                                      "from authotrnlist al left outer join users u on al.operator = u.code " & _
                                      "where al.transactioncode = " & BranchID & strSectionWise
                        Case Else
                            strQuery = strQuery & _
                                       "al.opr,al.entrynode,al.type,al.vouchertype,al.vouchertakenfrom,al.accurrency," & _
                                       "al.operator,al.currencycode,al.currencyrate,al.currencyamount " & _
                                       "from authotrnlist al left outer join users u on al.operator = u.code " & _
                                       "where al.branchcode = " & BranchID & strSectionWise

                    End Select
                    ' The value 1111 splits one voucher source between lists. TransferCheques and
                    ' credit-transfer clearing leave it out, and NewAccountTransfer takes only it,
                    ' so an entry shows in exactly one of them.
                    If AuthoId = EnumClass.AuthoIDEnum.TransferCheques OrElse
                       AuthoId = EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing Then
                        strQuery = strQuery & " and al.vouchertakenfrom  <> " & 1111 '' not for open account
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.NewAccountTransfer Then
                        strQuery = strQuery & " and al.vouchertakenfrom  = " & 1111 '' only for open account
                    End If

                    ' Cash and LocalCheques use the enum value itself as the crdr code, so the
                    ' numeric values of those two members must equal the crdr codes they select.
                    ' TDSubBatch leaves intCRDR at 0 and does not use it.
                    If AuthoId = EnumClass.AuthoIDEnum.Cash Or _
                       AuthoId = EnumClass.AuthoIDEnum.LocalCheques Then
                        intCRDR = CShort(AuthoId)
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.CashWithdrawal Then
                        ' CashWithdrawal uses crdr 4, the three transfer lists crdr 5, and
                        ' ClearingChequesCreditMulti crdr 1. That last value is read by its
                        ' replacement query, not by the authotrnlist text.
                        intCRDR = 4
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.TransferCheques Or AuthoId = EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing Or AuthoId = EnumClass.AuthoIDEnum.NewAccountTransfer Then
                        intCRDR = 5
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.ClearingChequesCreditMulti Then
                        intCRDR = 1
                    End If

                    If AuthoId <> EnumClass.AuthoIDEnum.TDSubBatch Then
                        ' SQL evaluates AND before OR, so the four conditions after depositnumber
                        ' <> 0 bind together as one alternative to the zero-or-null deposit test.
                        If AuthoId = EnumClass.AuthoIDEnum.TransferCheques Then
                            ' TransferCheques also admits rows carrying a deposit number, but only
                            ' for vouchertakenfrom 71 with vouchertype 72 and a nonzero cheque
                            ' number.
                            strQuery = strQuery & " and ((al.depositnumber=0 or al.depositnumber is null) or al.depositnumber <> 0 and al.vouchertakenfrom = 71 and al.vouchertype = 72 and al.chequenumber <> 0) " & _
                                                " and al.crdr = " & intCRDR & " and al.vouchertakenfrom<>" & 19 & " and al.vouchertakenfrom<>" & 13
                        Else
                            ' Outside TransferCheques, a row with a nonzero deposit number never
                            ' qualifies. Voucher sources 19 and 13 are left out of every list in
                            ' this branch.
                            strQuery = strQuery & " and (al.depositnumber=0 or al.depositnumber is null) " & _
                                                  " and al.crdr = " & intCRDR & " and al.vouchertakenfrom<>" & 19 & " and al.vouchertakenfrom<>" & 13

                        End If

                        ' A record number of 0 or below, or Nothing, lists all records.
                        If IsNothing(RecordNo) = False Then
                            ' RecordNo is a ByRef Object. Val of a non-numeric value yields 0, and
                            ' then no record filter is added.
                            If Val(RecordNo) > 0 Then
                                strQuery = strQuery & " and al.recno=" & Val(RecordNo)
                            End If
                        End If
                    Else
                        ' TDSubBatch skips the crdr and record-number filters above. It instead
                        ' takes crdr 1, 2, 4 and 5 from voucher sources 51 to 99.
                        strQuery = strQuery & " and crdr in(1,2,4,5) and ((al.vouchertakenfrom > 50 and al.vouchertakenfrom < 100))"
                    End If

                    ' This case throws away the authotrnlist query built above and reads
                    ' dailytransactions directly. Node, record number and currency filters do not
                    ' apply to it.
                    If AuthoId = EnumClass.AuthoIDEnum.ClearingChequesCreditMulti Then
                        ' The replacement reads unauthorised status-0 dailytransactions rows of
                        ' type 45 and voucher type 156 at this branch, with crdr taken from
                        ' intCRDR. Its columns differ from the authotrnlist lists: alphacode
                        ' replaces opr, TrnDate comes last, and there are no currency columns. The
                        ' section filter still works because users is joined as u. Rows come out
                        ' in dailytransactions auto order, exposed as recno.
                        strQuery = "select d.auto as recno,d.acno,a.name,t.name as trntype,d.chequenumber,d.amount,d.crdr,u.alphacode," & _
                                   "d.entrynode,d.type,d.vouchertype,d.vouchertakenfrom,d.operator,d.TrnDate " & _
                                   "from accounts a,dailytransactions d,transactiontype t,users u where d.acno=a.acno and " & _
                                   GetIsNullForSQL() & "(d.status,0)=0 and d.authorised=0 and d.type=t.code and " & _
                                   "d.operator=u.code and d.branchcode=" & BranchID & " and vouchertype = " & 156 & _
                                   strSectionWise & " and Type = 45 and d.crdr = " & intCRDR & " order by d.auto"
                    Else
                        ' TDSubBatch excludes only voucher type 156. The other lists that reach
                        ' this point also drop voucher type 51.
                        If AuthoId = EnumClass.AuthoIDEnum.TDSubBatch Then
                            strQuery = strQuery & " and vouchertype <> " & 156
                        Else
                            strQuery = strQuery & " and vouchertype <> " & 156 & _
                                                  " and vouchertype <> " & 51
                        End If
                        ' The user-currency filter applies only to the Cash and CashWithdrawal
                        ' lists. Quotes are doubled so the value stays inside the SQL literal.
                        If AuthoId = EnumClass.AuthoIDEnum.Cash OrElse AuthoId = EnumClass.AuthoIDEnum.CashWithdrawal Then
                            If strUserCurrency <> String.Empty Then
                                strQuery = strQuery & " and UPPER(al.currencycode)=UPPER('" & strUserCurrency.Replace("'", "''") & "')"
                            End If
                        End If
                        ' strNodeCondition must come before ORDER BY, which is why each branch
                        ' below appends it together with the sort clause instead of earlier.
                        Select Case AuthoId
                            Case EnumClass.AuthoIDEnum.TransferCheques, EnumClass.AuthoIDEnum.NewAccountCreditTransferClearing
                                ' pOrderBy 1 sorts the transfer lists by account number, and 0 or
                                ' 2 sort by record number.
                                If pOrderBy <> 0 Then
                                    ' A pOrderBy other than 0, 1 or 2 matches neither inner
                                    ' branch, so the transfer lists then get neither the node
                                    ' condition nor an ORDER BY.
                                    If pOrderBy = 1 Then
                                        strQuery = strQuery & strNodeCondition & " order by al.acno"
                                    ElseIf pOrderBy = 2 Then
                                        strQuery = strQuery & strNodeCondition & " order by al.recno"
                                    End If
                                Else
                                    strQuery = strQuery & strNodeCondition & " order by al.recno"
                                End If
                            Case Else
                                strQuery = strQuery & strNodeCondition & " order by al.recno"

                        End Select
                    End If

                ' Both ICC sheet variants read clearingtransactions as ct, joined to ClearingBanks
                ' and branchmaster so that, in the clearing-bank select, only banks in the
                ' branch's city qualify. Only unauthorised rows with status 0 or null are taken.
                Case EnumClass.AuthoIDEnum.ICCSheetEntryAutho, EnumClass.AuthoIDEnum.IccSheetEntryBranchWiseAutho

                    ' For SelveTec, or when the BankShortName setting is SSBL, clearing rows are
                    ' listed singly with a clearing-type label, and there is no slip union.
                    If BankNature = EnumClass.BankNatureEnum.SelveTec OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SSBL" Then
                        ' With no SlipAmount condition and no slip union, cheques booked through a
                        ' slip appear here one by one beside ordinary cheques, and the extra
                        ' stmtparticulars column comes back. The clearing type is shown as a
                        ' label, for example clgtype 3 gives 'High Val.' and any unlisted value
                        ' 'Clg'. The node and clearing-type filters are added after the If, before
                        ' the sort.
                        strQuery = "select ct.trndate trndate,ct.auto as recno,ct.acno,a.name, case ct.clgtype when 1 then 'Normal' when 2 then 'Second' when 3 then 'High Val.' when 4 then 'Instrument' when 5 then 'Special'" & _
                                   " else 'Clg' end as trntype, cb.name as bankname, ct.chequenumber,ct.amount,ct.crdr,u.alphacode as opr,ct.entrynode,ct.type,ct.vouchertype,ct.vouchertakenfrom,ct.operator,ct.CreditMultiIndicator " & _
                                   ",Ct.Currencycode,Ct.CurrencyRate,Ct.CurrencyAmount,cs.batchauto,cs.stmtparticulars,cs.SlipAmount,ct.ctsauto" & _
                                   " from accounts a,branchmaster b,transactiontype tt,users u ,ClearingBanks cb,clearingtransactions ct left outer join ClearingSlipBooking cs" & _
                                   " on ct.branchcode=cs.branchcode and ct.trndate=cs.trndate and ct.auto=cs.clgauto and ct.acno=cs.acno where ct.BankCode = cb.Code and u.code=ct.operator and ct.branchcode=" & BranchID & " and a.acno=ct.acno" & _
                                   " and ct.type=tt.code and " & _
                                   GetIsNullForSQL() & "(ct.status,0)=0 and ct.authorised=0 " & _
                                   " and b.citycode =cb.citycode and b.code= " & BranchID & strSectionWise

                    Else
                        ' The left join leaves SlipAmount null for a cheque with no slip booking,
                        ' so requiring SlipAmount 0 or null keeps those cheques and drops the
                        ' cheques that belong to a slip.
                        strQuery = "select ct.trndate trndate,ct.auto as recno,ct.acno,a.name,tt.name as trntype,cb.name as bankname, ct.chequenumber,ct.amount,ct.crdr,u.alphacode as opr,ct.entrynode,ct.type,ct.vouchertype,ct.vouchertakenfrom,ct.operator,ct.CreditMultiIndicator " & _
                                    ",Ct.Currencycode,Ct.CurrencyRate,Ct.CurrencyAmount,cs.batchauto,cs.SlipAmount,ct.ctsauto" & _
                                 " from accounts a,branchmaster b,transactiontype tt,users u ,ClearingBanks cb,clearingtransactions ct left outer join ClearingSlipBooking cs" & _
                                   " on ct.branchcode=cs.branchcode and ct.trndate=cs.trndate and ct.auto=cs.clgauto and ct.acno=cs.acno where ct.BankCode = cb.Code and u.code=ct.operator and ct.branchcode=" & BranchID & " and a.acno=ct.acno" & _
                                 " and ct.type=tt.code and " & _
                                   GetIsNullForSQL() & "(ct.status,0)=0 and ct.authorised=0 " & _
                                  " and " & GetIsNullForSQL() & "(cs.SlipAmount,0)=0 " & _
                                 " and b.citycode =cb.citycode and b.code= " & BranchID & strSectionWise & strNodeCondition
                        If Not IsNothing(iClgType) Then
                            If iClgType > 0 Then
                                strQuery = strQuery & " and ct.clgtype=" & Val(iClgType)
                            End If
                        End If
                        ' Cheques booked through a slip are not listed one by one. The first
                        ' select keeps only rows with no slip amount, and this second select lists
                        ' slip rows with batchauto as recno and the slip amount as amount. UNION
                        ' drops rows that match in every column.
                        strQuery = strQuery & " union " & _
                                  "select ct.trndate trndate,cs.batchauto as recno,ct.acno,a.name,tt.name as trntype,'' as bankname, 0 chequenumber,cs.SlipAmount amount,ct.crdr,u.alphacode as opr,ct.entrynode,ct.type,ct.vouchertype,ct.vouchertakenfrom,ct.operator,ct.CreditMultiIndicator " & _
                                    ",Ct.Currencycode,Ct.CurrencyRate,cs.SlipAmount CurrencyAmount,cs.batchauto,cs.SlipAmount,ct.ctsauto" & _
                                 " from accounts a,branchmaster b,transactiontype tt,users u ,clearingtransactions ct left outer join ClearingSlipBooking cs" & _
                                   " on ct.branchcode=cs.branchcode and ct.trndate=cs.trndate and ct.auto=cs.clgauto and ct.acno=cs.acno where u.code=ct.operator and ct.branchcode=" & BranchID & " and a.acno=ct.acno" & _
                                 " and ct.type=tt.code and " & _
                                   GetIsNullForSQL() & "(ct.status,0)=0 and ct.authorised=0" & _
                                  " and " & GetIsNullForSQL() & "(cs.SlipAmount,0) > 0 " & _
                                 " and b.code= " & BranchID & strSectionWise
                    End If
                    ' These conditions are appended after the union, so in the two-part query they
                    ' land in the second select only. The first select already carries the node
                    ' and clearing-type conditions.
                    If Not IsNothing(iClgType) Then
                        If iClgType > 0 Then
                            strQuery = strQuery & " and ct.clgtype=" & Val(iClgType)
                        End If
                    End If
                    ' In SQL, an ORDER BY after a UNION sorts the combined rows. The columns named
                    ' here must therefore be output aliases common to both parts.
                    strQuery = strQuery & strNodeCondition & " order by trndate,recno "

                ' ForwardBooking and its correction run the same query over forwardbooking, with
                ' column names matching the clearing lists. Neither AuthoId changes the text, so
                ' both lists read unauthorised rows with status 0 or null.
                Case EnumClass.AuthoIDEnum.ForwardBooking, EnumClass.AuthoIDEnum.ForwardBookingCorrection
                    '' Column names are same as calcheques table for ForwardBooking 
                    strQuery = "select ct.trndate,ct.auto as recno,ct.acno,a.name,tt.name as trntype," & _
                               "ct.chequenumber,ct.amount,ct.crdr,u.alphacode as opr,ct.entrynode," & _
                               "ct.type,ct.vouchertype,ct.vouchertakenfrom,ct.operator,ct.CreditMultiIndicator " & _
                               "from accounts a,transactiontype tt,forwardbooking ct,users u " & _
                               "where u.code=ct.operator and ct.branchcode=" & BranchID & " and a.acno=ct.acno" & _
                               " and ct.type=tt.code and " & _
                               GetIsNullForSQL() & "(ct.status,0)=0 and ct.authorised=0 " & strSectionWise
                    If Not IsNothing(iClgType) Then
                        If iClgType > 0 Then
                            strQuery = strQuery & " and ct.clgtype=" & Val(iClgType)
                        End If
                    End If
                    ' This list sorts by the table columns ct.trndate and ct.auto, while the ICC
                    ' lists above sort by the output aliases because of their union.
                    strQuery = strQuery & strNodeCondition & " order by ct.trndate,ct.auto"

                ' Lists unauthorised transfer scrolls, one row per branch, scroll, entry node and
                ' operator. Each row carries credit and debit totals and the adjustments used to
                ' decide whether the scroll balances.
                Case EnumClass.AuthoIDEnum.DailyTransactions

                    ' AllowInCompleteTransferBatch decides, at the end of this case, whether
                    ' unbalanced scrolls are listed too. The object is dropped right after that
                    ' single read.
                    Dim objBankParameters As New dBankParameters
                    Dim blnCheckIncompleteScrollID As Boolean
                    blnCheckIncompleteScrollID = objBankParameters.AllowInCompleteTransferBatch
                    objBankParameters = Nothing

                    ' The cramt returned to the caller is the crdr 3 total plus the positive MOF
                    ' difference. The dramt returned is the crdr 6 total plus the negative MOF
                    ' difference.
                    strQuery = "select tb.scrollid,tb.cramt+tb.MOFCrDiffAmt "
                    ' For AgricultureDevBank, UtilityCharges appears in four places: the credit
                    ' total, dramt1, the balance test, and the inner column at the trnutility
                    ' subquery. tb.UtilityCharges exists only when that inner column is added, so
                    ' all four checks must stay on the same condition.
                    If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                        strQuery = strQuery & " + " & GetIsNullForSQL() & "(tb.UtilityCharges,0) "
                    End If
                    ' dramt1 adds the credit total, commission and exchange, the positive MOF
                    ' difference and the locker penal. This gives the amount the debits must cover
                    ' for the scroll.
                    strQuery = strQuery & _
                               " as cramt,tb.dramt+tb.MOFDrDiffAmt as dramt,tb.entrynode,tb.operator,tb.cmexch,u.alphacode as opr,(" & _
                               GetIsNullForSQL() & "(tb.cramt,0) + " & GetIsNullForSQL() & "(tb.cmexch,0) + " & _
                               GetIsNullForSQL() & "(tb.MOFCrDiffAmt,0) ) + " & GetIsNullForSQL() & "(tb.LockerPenal,0)  "
                    If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                        strQuery = strQuery & " + " & GetIsNullForSQL() & "(tb.UtilityCharges,0) "
                    End If
                    ' The inner table tb has one row per branch, scroll, entry node and operator.
                    ' It covers unauthorised, live crdr 3 and crdr 6 rows only. Credits are summed
                    ' from currencyamount and debits from amount.
                    strQuery = strQuery & _
                               " as dramt1  from users u,(select distinct scrollid," & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(currencyamount),0) from dailytransactions d Where d.ScrollID = dl.scrollid and d.crdr = 3 and d.authorised = 0 and " & GetIsNullForSQL() & "(d.status,0)=0 and d.branchcode=dl.branchcode and d.amount>0),0) cramt,"
                    If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                        ' Utility charges are summed per scroll and branch from trnutility with no
                        ' date, crdr or authorisation condition, and are 0 when the scroll has
                        ' none.
                        strQuery = strQuery & GetIsNullForSQL() & "((Select sum(tru.charges) from trnutility tru  where(tru.ScrollId = dl.ScrollId And tru.branchcode = dl.branchcode)  ),0) as UtilityCharges, "
                    End If
                    ' Each tb column is a correlated subquery keyed on dl's scroll and branch and
                    ' wrapped in the null function, so an empty match gives 0. dramt sums the
                    ' amount of positive crdr 6 rows. cmexch adds commission and exchange from
                    ' trnremitdetails dated on the working date for the scroll's crdr 3 and 6
                    ' entries; SelveTec drops voucher types 4 and 20. MOFCrDiffAmt sums positive
                    ' MOFDiffAmt from TrnSPL and MOFDrDiffAmt the absolute value of negative ones.
                    ' LockerPenal sums TrnLocker penalties of the scroll's locker-penal vouchers.
                    strQuery = strQuery & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(amount),0) from " & _
                               " dailytransactions d where d.scrollid = dl.scrollid and " & _
                               " d.crdr = 6 and d.authorised = 0 and " & GetIsNullForSQL() & "(d.status,0)=0" & _
                               " and d.branchcode=dl.branchcode and d.amount>0),0) dramt," & _
                               GetIsNullForSQL() & "((select sum(" & _
                               GetIsNullForSQL() & "(rm.commission,0)+" & GetIsNullForSQL() & "(rm.exchange,0)) from" & _
                               " trnremitdetails rm where rm.trndate='" & _
                               WorkingDate.ToString(SQLDATEFORMAT) & "'" & _
                               " and rm.branchcode=dl.branchcode and rm.auto in (" & _
                               "select auto from dailytransactions ds where ds.branchcode=dl.branchcode and ds.scrollid=dl.scrollid and (" & _
                               IIf(BankNature = EnumClass.BankNatureEnum.SelveTec, "(ds.crdr=3 and ds.vouchertype not in (4,20))", "ds.crdr=3") & _
                               " or (" & IIf(BankNature = EnumClass.BankNatureEnum.SelveTec, " ds.crdr=6 and ds.vouchertype not in (4,20)))", " ds.crdr=6 )) ") & _
                               " and ds.authorised=0 and " & GetIsNullForSQL() & "(ds.status,0)=0)),0) cmexch," & _
                               GetIsNullForSQL() & "((select sum(Abs(" & GetIsNullForSQL() & "(SPL.MOFDiffAmt,0))) from" & _
                               " TrnSPL SPL where " & GetIsNullForSQL() & "(SPL.MOFDiffAmt,0) > 0 and SPL.trndate='" & _
                               WorkingDate.ToString(SQLDATEFORMAT) & "'" & _
                               " and SPL.branchcode=dl.branchcode and SPL.TrnNo in (" & _
                               "select auto from dailytransactions ds where ds.branchcode=dl.branchcode and ds.scrollid=dl.scrollid and " & _
                               "(ds.crdr=3 or ds.crdr=6) and " & _
                               "ds.authorised=0 and " & GetIsNullForSQL() & "(ds.status,0)=0)),0) MOFCrDiffAmt," & _
                               GetIsNullForSQL() & "((select sum(Abs(" & GetIsNullForSQL() & "(SPL.MOFDiffAmt,0))) from" & _
                               " TrnSPL SPL where " & GetIsNullForSQL() & "(SPL.MOFDiffAmt,0) < 0 and SPL.trndate='" & _
                               WorkingDate.ToString(SQLDATEFORMAT) & "'" & _
                               " and SPL.branchcode=dl.branchcode and SPL.TrnNo in (" & _
                               "select auto from dailytransactions ds where ds.branchcode=dl.branchcode and ds.scrollid=dl.scrollid and" & _
                               " (ds.crdr=3 or ds.crdr=6) and" & _
                               " ds.authorised=0 and " & GetIsNullForSQL() & "(ds.status,0)=0)),0) MOFDrDiffAmt," & _
                               GetIsNullForSQL() & "((select sum(" & GetIsNullForSQL() & "(TL.PenalAmount,0)) from" & _
                               " TrnLocker TL where TL.trndate='" & _
                               WorkingDate.ToString(SQLDATEFORMAT) & "'" & _
                               " and TL.branchcode=dl.branchcode and TL.Auto in (" & _
                               "select auto from dailytransactions ds where ds.branchcode=dl.branchcode and ds.scrollid=dl.scrollid and " & _
                               "(ds.crdr=3 or ds.crdr=6) and " & _
                               "ds.authorised=0 and ds.vouchertype=" & VoucherTypesEnum.LockerPenal & " and " & GetIsNullForSQL() & "(ds.status,0)=0)),0) LockerPenal," & _
                               " dl.entrynode,dl.operator,dl.branchcode from " & _
                                " dailytransactions dl where dl.entrynode is not null and crdr in (3,6) and authorised=0 and " & _
                                GetIsNullForSQL() & "(status,0)=0 and scrollid >0" & _
                                " and dl.VoucherTakenFrom<>13 and dl.VoucherTakenFrom<>1056 " & _
                                " and dl.branchcode=" & BranchID & _
                                " and dl.vouchertakenfrom not in ( " & ModuleTypesEnum.ManDelMultiAcFromTrial & ") "

                    ' Here a node or scroll value is applied whenever it is not Nothing, even when
                    ' it is 0. A caller that wants every scroll must pass Nothing. Passing 0
                    ' filters on scroll 0, which the scrollid > 0 condition already excludes, so
                    ' the list comes back empty.
                    If Not IsNothing(iNodeId) Then
                        strQuery = strQuery & " and dl.entrynode=" & Val(iNodeId)
                    End If
                    If Not IsNothing(RecordNo) Then
                        strQuery = strQuery & " and dl.scrollid=" & Val(RecordNo)
                    End If
                    ' In this list the currency filter applies to the scroll's rows before
                    ' grouping. The value is upper-cased in .NET before quoting, so the SQL side
                    ' only upper-cases the column.
                    If strUserCurrency <> String.Empty Then
                        strQuery = strQuery & " and UPPER(dl.currencycode)='" & strUserCurrency.ToUpper.Replace("'", "''") & "'"
                    End If
                    strQuery = strQuery & " and dl.scrollid not in (select TrfBatchId from TrfBatchInComplete) "
                    ' A scroll entered by two operators or from two nodes gives two rows. Both
                    ' rows carry the same scroll-wide totals, because every subquery matches on
                    ' scroll and branch only, not on operator or node.
                    strQuery = strQuery & " group by branchcode,scrollid,entrynode,operator) tb"
                    ' When incomplete batches are allowed, every scroll is listed whatever its
                    ' balance. Scrolls recorded in TrfBatchInComplete stay excluded in both modes.
                    If blnCheckIncompleteScrollID Then
                        ' u joins on tb.operator, so the section or department filter here applies
                        ' to the operator of each scroll row.
                        strQuery = strQuery & " where u.code = tb.operator and tb.entrynode is not null" & strSectionWise & " order by tb.scrollid"
                    Else
                        ' Unless incomplete transfer batches are allowed, only balanced scrolls
                        ' are listed. The test is credits minus debits, plus the MOF difference,
                        ' commission and locker penal, equal to zero. Example: cramt 1000, dramt
                        ' 1020, cmexch 20 gives 1000 - 1020 + 20 = 0, so the scroll is listed.
                        strQuery = strQuery & " where u.code = tb.operator and (tb.cramt - tb.dramt) "
                        If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                            strQuery = strQuery & " + " & GetIsNullForSQL() & "(tb.UtilityCharges,0) "
                        End If
                        strQuery = strQuery & " +(tb.MOFCrDiffAmt-tb.MOFDrDiffAmt)+tb.cmexch+tb.LockerPenal = 0 and tb.entrynode is not null" & strSectionWise & " order by tb.scrollid"
                    End If

                ' A customer's pending state is a value of c.authorised. The list shows 1 for new
                ' and 2 for correction; death uses 3 and 4, insolvency 5 and 6, company 7 or 13
                ' and 8, and authorised correction 16.
                Case EnumClass.AuthoIDEnum.Customer, EnumClass.AuthoIDEnum.CustomerCorrectionAutho, EnumClass.AuthoIDEnum.CustomerCorrectionSiBiAutho
                    ' New customers at authorised 1 are shown against c.Operator, while
                    ' corrections at authorised 2 are shown against c.CorrectionOpr. The operator
                    ' column and the section filter therefore follow whoever made the pending
                    ' change.
                    If AuthoId = EnumClass.AuthoIDEnum.Customer Then
                        ' corrdate is not read from the table. It is the branch working date as a
                        ' literal, so every row shows the same date. Casting code to Char(10)
                        ' returns it as fixed-width text padded on the right.
                        strQuery = "select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,u.alphacode as opr,c.Operator as operator, '" & WorkingDate.ToString(SQLDATEFORMAT) & "' as corrdate from customer c,users u where c.operator=u.code " & strSectionWise
                        strQuery = strQuery & " and c.authorised=1"

                        ' AgricultureDevBank hides customers with an open rejection entry, meaning
                        ' status null or 0. These are listed under CustomerCorrectionSiBiAutho.
                        If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                            strQuery = strQuery & " and c.code not in (Select CUSTNO from RejectReasonTrn where (status is null or status=0)) "
                        End If
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.CustomerCorrectionAutho Then
                        strQuery = "Select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,u.alphacode as opr,c.CorrectionOpr as operator, '" & WorkingDate.ToString(SQLDATEFORMAT) & "' as corrdate from customer c,users u where c.CorrectionOpr=u.code " & strSectionWise
                        strQuery = strQuery & " and c.authorised=2"
                        If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                            strQuery = strQuery & " and c.code not in (Select CUSTNO from RejectReasonTrn where (status is null or status=0)) "
                        End If
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.CustomerCorrectionSiBiAutho Then

                        If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                            ' On Oracle, a reason code matches when it appears with a comma on
                            ' both sides inside ReasonCode, or when it equals the whole of
                            ' ReasonCode. Example: ReasonCode ",3,7," joins master codes 3 and 7
                            ' and gives two rows. On SQL Server only an exact match joins.
                            strQuery = "select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,u.alphacode as opr,c.Operator as operator, '" & WorkingDate.ToString(SQLDATEFORMAT) & "' as corrdate,case c.authorised when 1 then 'New' when 2 then 'Correction' end as AuthoStatus" & _
                                                  ",R.ReasonAuto,R.Remarks,R.ReasonCode,Cast(RM.Code as varchar2(20)) || ' ' || RM.Descr as RejectionDesc,RM.Code as ReasonCode1 from customer c,users u,RejectReasonTrn R Left Outer Join RejectReasonMaster RM " & _
                                                 "on (instr(R.reasoncode,',' || cast(RM.Code as varchar2(20)) || ',',1) > 0 OR cast(R.ReasonCode as varchar2(200))=cast(RM.Code as varchar2(200))) where c.operator=u.code and c.Code=R.CustNo and (R.status is null or R.status=0) " & strSectionWise
                        Else
                            ' On SQL Server a reason code with no matching master row gives a null
                            ' RejectionDesc, since the master columns are null after the left
                            ' join. AuthoStatus labels authorised 1 as New and 2 as Correction.
                            strQuery = "select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,u.alphacode as opr,c.Operator as operator, '" & WorkingDate.ToString(SQLDATEFORMAT) & "' as corrdate,case c.authorised when 1 then 'New' when 2 then 'Correction' end as AuthoStatus" & _
                                                   ",R.ReasonAuto,R.Remarks,R.ReasonCode,Cast(RM.Code as varchar) + ' ' + RM.Descr as RejectionDesc,RM.Code as ReasonCode1 from customer c,users u,RejectReasonTrn R Left Outer Join RejectReasonMaster RM " & _
                                                  "on cast(R.ReasonCode as varchar)=cast(RM.Code as varchar) where c.operator=u.code and c.Code=R.CustNo and (R.status is null or R.status=0) " & strSectionWise
                        End If
                        ' Unlike the two lists above, this one takes both pending states and shows
                        ' every row against c.Operator, including corrections.
                        strQuery = strQuery & " and (c.authorised=1 or c.authorised=2)"
                    End If
                    ' For branch 9999 the filter is on the operator's branch, not the customer's.
                    If BranchID = 9999 Then
                        strQuery = strQuery & " and u.branchcode=" & BranchID
                    Else
                        strQuery = strQuery & " and c.branchcode=" & BranchID
                    End If
                    ' All customer lists in this case sort by customer code, which is text after
                    ' the Char(10) cast.
                    strQuery = strQuery & " order by c.code"

                ' Sorted terminals pending at authorised 2 are listed for all branches.
                Case EnumClass.AuthoIDEnum.SortedTrn
                    ' The left join to users keeps a terminal whose correction operator has no
                    ' users row. It is then listed with a null CorrAlphacode.
                    strQuery = "select t.code,nodeaddress,macaddress,computername,attached,attachedby as OPR,attachedby,CORROPR as CORROPR ,u.alphacode as CorrAlphacode From terminals t left outer join users u on t.CORROPR =u.code where t.authorised =2 order by t.code"
                Case EnumClass.AuthoIDEnum.CustomerDeathAutho, EnumClass.AuthoIDEnum.CustomerDeathCorrAutho
                    ' Rows are shown and section-filtered against deathinstropr, the operator who
                    ' entered the death instruction, and the death date is returned for display.
                    strQuery = "select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,c.deathdate,u.alphacode from customer c,users u where c.deathinstropr=u.code " & strSectionWise
                    If AuthoId = EnumClass.AuthoIDEnum.CustomerDeathAutho Then
                        strQuery = strQuery & " and c.authorised=3"
                    Else
                        strQuery = strQuery & " and c.authorised=4"
                    End If
                    strQuery = strQuery & " and c.branchcode=" & BranchID & " order by c.code"

                Case EnumClass.AuthoIDEnum.CustomerInsolventAutho, EnumClass.AuthoIDEnum.CustomerInsolventCorrAutho
                    ' Insolvency rows follow the same pattern as death rows, using
                    ' insolventinstropr as the operator and returning insolventdate.
                    strQuery = "select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,c.insolventdate,u.alphacode from customer c,users u where c.insolventinstropr=u.code " & strSectionWise
                    If AuthoId = EnumClass.AuthoIDEnum.CustomerInsolventAutho Then
                        strQuery = strQuery & " and c.authorised=5"
                    Else
                        strQuery = strQuery & " and c.authorised=6"
                    End If
                    strQuery = strQuery & " and c.branchcode=" & BranchID & " order by c.code"

                Case EnumClass.AuthoIDEnum.CustomerCompanyAutho, EnumClass.AuthoIDEnum.CustomerCompanyCorrAutho
                    ' The initial list returns npadate and the correction list nparevdate. Both
                    ' show the entry against CorrectionOpr and filter sections through that user.
                    strQuery = "select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex," & _
                                IIf(AuthoId = EnumClass.AuthoIDEnum.CustomerCompanyAutho, "c.npadate,", "c.nparevdate,") & _
                                "u.alphacode from customer c,users u where c.CorrectionOpr=u.code " & strSectionWise
                    If AuthoId = EnumClass.AuthoIDEnum.CustomerCompanyAutho Then
                        strQuery = strQuery & " and (c.authorised=7 or c.authorised=13)"
                    Else
                        strQuery = strQuery & " and c.authorised=8"
                    End If
                    strQuery = strQuery & " and c.branchcode=" & BranchID & " order by c.code"
                Case EnumClass.AuthoIDEnum.Authorised_Customer_AuthoCorrection
                    ' Same columns as the customer correction list, but for customers at
                    ' authorised 16, with the same rule that branch 9999 filters on the operator's
                    ' branch.
                    strQuery = "Select Cast(c.code As Char(10)) As Code,c.name,c.rescity,c.sex,u.alphacode as opr,c.CorrectionOpr as operator, '" & WorkingDate.ToString(SQLDATEFORMAT) & "' as corrdate from customer c,users u where c.CorrectionOpr=u.code " & strSectionWise
                    strQuery = strQuery & " and c.authorised=16"
                    If BranchID = 9999 Then
                        strQuery = strQuery & " and u.branchcode=" & BranchID
                    Else
                        strQuery = strQuery & " and c.branchcode=" & BranchID
                    End If
                    strQuery = strQuery & " order by c.code"
                ' For these three banks, a multi-currency account is shown only as its
                ' earliest-opened member. The group is the accounts sharing customer, opening
                ' date, base type and the last six digits of the account number. Example:
                ' ...123456 opened at 10:00 and at 10:05 show once, as the 10:00 account.
                Case EnumClass.AuthoIDEnum.AccountAutho
                    If BankNature = EnumClass.BankNatureEnum.ZalviTec OrElse BankNature = EnumClass.BankNatureEnum.Priverel OrElse BankNature = EnumClass.BankNatureEnum.Lantevio Then
                        ' Oracle takes the last six characters with SubStr(acno,-6) and SQL Server
                        ' with Right(acno,6). Both subqueries repeat authorised 1 and processover
                        ' 1, so only accounts that are also awaiting approval compete for the
                        ' earliest opening time.
                        If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.operator,a.basetype,a.EntryNode as Node,a.IsMOF " &
                                       "from accounts a,users u where a.operator=u.code and a.authorised=1 " &
                                       " and a.processover=1 and a.branchcode=" & BranchID & strSectionWise
                            ' An account whose IsMultiCurrency is 0 or null passes directly. A
                            ' multi-currency account passes only if it holds the minimum
                            ' OpeningTime in its group, so two members opened at exactly the same
                            ' time both appear.
                            strQuery = strQuery & " and (  (" & GetIsNullForSQL() & "(A.IsMultiCurrency,0)=0) " &
                                        " OR  (" & GetIsNullForSQL() & "(A.IsMultiCurrency,0)=1 and a.OpeningTime = (Select Min(AG.OpeningTime) From Accounts AG where AG.CustomerNumber=A.CustomerNumber and AG.openingdate=A.openingdate and AG.basetype=A.BaseType and SubStr(AG.acno,-6)=SubStr(A.acno,-6) and AG.authorised=1 and AG.processover=1) ) " &
                                        " ) "
                            strQuery = strQuery & " order by a.acno"
                        Else

                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.operator,a.basetype,a.EntryNode as Node,a.IsMOF " &
                                       "from accounts a,users u where a.operator=u.code and a.authorised=1 " &
                                       " and a.processover=1 and a.branchcode=" & BranchID & strSectionWise
                            strQuery = strQuery & " and (  (" & GetIsNullForSQL() & "(A.IsMultiCurrency,0)=0) " &
                                        " OR  (" & GetIsNullForSQL() & "(A.IsMultiCurrency,0)=1 and a.OpeningTime = (Select Min(AG.OpeningTime) From Accounts AG where AG.CustomerNumber=A.CustomerNumber and AG.openingdate=A.openingdate and AG.basetype=A.BaseType and Right(AG.acno,6)=Right(A.acno,6) and AG.authorised=1 and AG.processover=1) ) " &
                                        " ) "

                            strQuery = strQuery & " order by a.acno"

                        End If
                    Else
                        ' CFA selection keeps accounts whose type is a borrower type or names a
                        ' borrower account type. The type must also match the account's currency.
                        If pCFAAccount Then
                            ' The AccountType join matches both type code and currency, so an
                            ' account whose type has no row for its currency drops out of the CFA
                            ' list.
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.operator,a.basetype,a.EntryNode as Node,a.IsMOF " &
                                      "from accounts a,users u, AccountType at where a.operator=u.code and a.authorised=1 " &
                                      " and a.processover=1 and a.actype=at.Code and a.currencycode=at.currencycode and (at.IsBorrowerType = 1 Or " & GetIsNullForSQL() & "(at.BorrowerAcType,0) <> 0)" &
                                      " and a.branchcode=" & BranchID & strSectionWise & " order by a.acno"
                        Else
                            ' For the other banks without CFA selection, every account at
                            ' authorised 1 with processover 1 at this branch is listed, with no
                            ' multi-currency grouping.
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.operator,a.basetype,a.EntryNode as Node,a.IsMOF " &
                                      "from accounts a,users u where a.operator=u.code and a.authorised=1 " &
                                      " and a.processover=1 and a.branchcode=" & BranchID & strSectionWise & " order by a.acno"
                        End If
                    End If
                Case EnumClass.AuthoIDEnum.AccountCorrectionAutho
                    ' The Oracle CorrDate takes the first changehistory row for the account with
                    ' rownum < 2 and no authorised condition. The SQL Server forms use top 1 among
                    ' rows not at authorised 1. Neither orders the rows, so with several changes
                    ' the date shown is whichever row the database returns first.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr,(select corrdate from changehistory where acno = a.acno and rownum < 2) CorrDate " &
                                    "from accounts a,users u " &
                                    " where a.lastcorrectionopr=u.code and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise & " order by a.acno "
                    Else
                        If BankNature = EnumClass.BankNatureEnum.SelveTec Then
                            ' SelveTec lists also carry the old account number from
                            ' accountmapping. The left join keeps accounts that have no mapping.
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                        "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                        " ,m.OldAcNo " &
                                        "from accounts a left outer join accountmapping m on a.acno=m.acno ,users u " &
                                        "where a.lastcorrectionopr=u.code and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise & " order by a.acno"
                        ElseIf BankNature = EnumClass.BankNatureEnum.Priverel Then
                            ' For Priverel, accounts with a pending change in table/field 4/8, 3/5
                            ' or 218/6 are left out here. They are picked up by the freeze and
                            ' freeze-lien lists, which filter on those same pairs.
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                        "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                        " from accounts a,users u" &
                                        " where a.lastcorrectionopr=u.code and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID &
                                        strSectionWise &
                                        " and acno not in(select acno from changehistory where authorised=0 and tablecode  =4 and fieldcode = 8 and branchcode = " & BranchID & ") " &
                                        " and acno not in(select acno from changehistory where authorised=0 and tablecode  =3 and fieldcode = 5 and branchcode = " & BranchID & ") " &
                                       " and acno not in(select acno from changehistory where authorised=0 and tablecode  =218 and fieldcode = 6 and branchcode = " & BranchID & ") " &
                                        " order by a.acno"
                        Else
                            ' Outside Priverel there are no freeze exclusions, so an account with
                            ' a pending freeze change appears both here and in the freeze lists.
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                        "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                        " from accounts a,users u" &
                                        " where a.lastcorrectionopr=u.code and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID &
                                        strSectionWise & " order by a.acno"
                        End If
                    End If
                Case EnumClass.AuthoIDEnum.AccountFreezeAutho
                    ' The freeze list is the correction query narrowed to accounts with an
                    ' unauthorised changehistory row for table 4, field 8 at this branch.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr,(select corrdate from changehistory where acno = a.acno and rownum < 2) CorrDate" &
                                   " from accounts a,users u  where a.lastcorrectionopr=u.code " &
                                   "and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise &
                                   " and a.acno in(select acno from changehistory where authorised=0 and tablecode  =4 and fieldcode = 8 and branchcode = " & BranchID & ") " &
                                   " order by a.acno "
                    Else
                        If BankNature = EnumClass.BankNatureEnum.SelveTec Then
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                       "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                       " ,m.OldAcNo " &
                                       "from accounts a left outer join accountmapping m on a.acno=m.acno ,users u " &
                                       "where a.lastcorrectionopr=u.code and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise &
                                       " and acno in(select acno from changehistory where authorised=0 and tablecode  =4 and fieldcode = 8 and branchcode = " & BranchID & ") " &
                                       " order by a.acno"
                        Else
                            strQuery = " select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                        "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                        " from accounts a,users u where a.lastcorrectionopr=u.code " &
                                        "and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise &
                                        " and acno in(select acno from changehistory where authorised=0 and tablecode  =4 and fieldcode = 8 and branchcode = " & BranchID & ") " &
                                       " order by a.acno"
                        End If
                    End If


                Case EnumClass.AuthoIDEnum.AccountFreeze_LienAutho
                    ' The freeze-lien list is the same correction query narrowed to unauthorised
                    ' changehistory rows for table 3, field 5 at this branch.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr,(select corrdate from changehistory where acno = a.acno and rownum < 2) CorrDate" &
                                   " from accounts a,users u  where a.lastcorrectionopr=u.code " &
                                   "and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise &
                                   " and a.acno in(select acno from changehistory where authorised=0 and tablecode  =3 and fieldcode = 5 and branchcode = " & BranchID & ") " &
                                   " order by a.acno "
                    Else
                        If BankNature = EnumClass.BankNatureEnum.SelveTec Then
                            strQuery = "select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                        "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                        " ,m.OldAcNo " &
                                        "from accounts a left outer join accountmapping m on a.acno=m.acno ,users u where a.lastcorrectionopr=u.code " &
                                        "and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID &
              strSectionWise &
             " and acno in(select acno from changehistory where authorised=0 and tablecode  =3 and fieldcode = 5 " &
                                        "and branchcode = " & BranchID & ") " &
                                        " order by a.acno"
                        Else
                            ' Outside SelveTec on SQL Server, the freeze-lien list takes both 3/5
                            ' and 218/6 changes. Oracle and SelveTec take 3/5 only.
                            strQuery = " select a.acno,a.name,u.alphacode as opr,a.lastcorrectionopr, " &
                                        "CorrDate=(select top 1 CorrDate from changehistory c where acno=a.acno and c.authorised <> 1) " &
                                        " from accounts a,users u where a.lastcorrectionopr=u.code " &
                                        "and a.authorised=2 and a.processover=1 and a.branchcode=" & BranchID & strSectionWise &
                                         " and acno in(select acno from changehistory where authorised=0 and (" &
                                         "(tablecode  =3 and fieldcode = 5) or  (tablecode  =218  and fieldcode = 6)" &
                                         ")  and branchcode = " & BranchID & ") " &
                                         " order by a.acno"
                        End If
                    End If

                Case EnumClass.AuthoIDEnum.AccountDelReqAutho, EnumClass.AuthoIDEnum.AccountDelCorrAutho
                    If AuthoId = EnumClass.AuthoIDEnum.AccountDelReqAutho Then
                        ' End page is start plus pages minus one. Example: start 100 with 25 pages
                        ' gives 124.
                        strQuery = "select c.acno,a.name,c.pages,c.startno,c.startno+c.pages-1 as endpage, " &
                                    "c.entrydate,u.alphacode as opr,c.operator,c.Series " &
                                   "from customerinwardchqtrn c,accounts a, users u " &
                                   "where a.acno=c.acno and u.code=c.operator and" &
                                  " c.authorised=0 and " & GetIsNullForSQL() & "(c.status,0)<>9 "

                        ' For branch 9999 only entries made with entryfrom 'HO' are listed, with
                        ' no section filter. Other branches see their own entries except those.
                        If BranchID = 9999 Then
                            strQuery = strQuery & " and UPPER(c.entryfrom)='HO'"
                        Else
                            strQuery = strQuery & " and c.branchcode=" & BranchID & " and UPPER(c.entryfrom)<>'HO'" & strSectionWise
                        End If
                        ' Sorting by account, page count and start number groups one account's
                        ' requests together, with smaller books first.
                        strQuery = strQuery & " order by c.acno,c.pages,c.startno"
                    End If

                    If AuthoId = EnumClass.AuthoIDEnum.AccountDelCorrAutho Then
                        ' For branch 9999 the head-office stock table is used with no branch or
                        ' section condition. Other branches use the branch stock table, filtered
                        ' by branch and section. Both require indicator 9 on the cheque book and
                        ' status 9 on the stock row, and show the book against refOperator.
                        If BranchID = 9999 Then
                            ' DISTINCT is needed because stock rows join on account number only.
                            ' One cheque book would otherwise repeat for each stock row of the
                            ' account.
                            strQuery = "select distinct a.acno,a.name,cb.pages,cb.chequenumber as startno,cb.chequenumber+cb.pages-1 as endpage,cb.issueddate,u.alphacode as opr,cb.issuedoperator,cb.ChequeAlpha " &
                               "from accounts a,chequebook cb,users u,chequebookstocktrnho c " &
                               "where a.acno=cb.acno and u.Code = cb.refOperator And cb.Authorised = 0 And c.AcNo = cb.AcNo And c.AcNo = a.AcNo and " & GetIsNullForSQL() & "(c.status,0)=9 and cb.indicator=9 order by a.acno,cb.pages,cb.chequenumber"
                        Else
                            strQuery = "select distinct a.acno,a.name,cb.pages,cb.chequenumber as startno,cb.chequenumber+cb.pages-1 as endpage,cb.issueddate,u.alphacode as opr,cb.issuedoperator,cb.ChequeAlpha " &
                               "from accounts a,chequebook cb,users u,chequebookstocktrnbr c " &
                               "where a.acno=cb.acno and u.Code = cb.refOperator And cb.Authorised = 0 And c.AcNo = cb.AcNo And c.AcNo = a.AcNo and " & GetIsNullForSQL() & "(c.status,0)=9 and cb.indicator=9 and c.branchcode=" & BranchID & strSectionWise & " order by a.acno,cb.pages,cb.chequenumber"
                        End If
                    End If

                Case EnumClass.AuthoIDEnum.StopPaymentAutho, EnumClass.AuthoIDEnum.ExtendStopPaymentAutho
                    ' Both variants share these first eight columns. The ninth is the operator who
                    ' entered the stop or the extension, followed by s.auto. Neither adds an ORDER
                    ' BY, so row order is whatever the database returns.
                    strQuery = "select a.acno,a.name,s.chequenumber,s.pages,s.instructiondate," & _
                               "s.amount,s.favouring,u.alphacode,"
                    ' A new stop is status 0 and entered by operator. An extension is status 1 and
                    ' entered by reversaloperator.
                    If AuthoId = EnumClass.AuthoIDEnum.StopPaymentAutho Then

                        strQuery = strQuery & "s.operator,s.auto from accounts a,users u,stoppayment s " & _
                                              "where s.branchcode=" & BranchID & " and a.acno=s.acno and " & _
                                              "s.operator=u.code and s.authorised=0 and " & GetIsNullForSQL() & "(s.status,0)=0" & strSectionWise
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.ExtendStopPaymentAutho Then
                        strQuery = strQuery & "s.reversaloperator,s.auto from accounts a,users u,stoppayment s " & _
                                              "where s.branchcode=" & BranchID & " and a.acno=s.acno and " & _
                                              "s.reversaloperator=u.code and s.authorised=0 and " & GetIsNullForSQL() & "(s.status,0)=1" & strSectionWise
                    End If

                ' Both AuthoIds here list unauthorised users with indicator 0 from the users
                ' table, joined to the level-description subquery and branchmaster, and differ
                ' only in the usertype test.
                Case EnumClass.AuthoIDEnum.TDClose, EnumClass.AuthoIDEnum.CallBackAccount
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' TDClose and CallBackAccount both list unauthorised user records with
                        ' indicator 0. TDClose takes usertype 0 or null and CallBackAccount takes
                        ' any other usertype.
                        strQuery = "select u.code,u.alphacode,u.name,p.name as pleveldesc, " & _
                                    "(select alphacode from users where code=u.createdby) as createdbyusr, " & _
                                    "u.creationdate ,b.name as brname,b.code as brcode " & _
                        "from users u,(" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p ,branchmaster b where u.branchcode=b.code and " & _
                                 "u.passinglevel = p.Code And u.authorised = 0 And u.indicator = 0 "
                        ' Branch 9999 lists users of every branch.
                        If BranchID <> 9999 Then
                            strQuery = strQuery & " and u.branchcode = " & BranchID
                        End If
                        If AuthoId = EnumClass.AuthoIDEnum.TDClose Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) = 0"
                        ElseIf AuthoId = EnumClass.AuthoIDEnum.CallBackAccount Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) <> 0"
                        End If
                        strQuery = strQuery & " order by u.code "
                    Else

                        ' The SQL Server branch aliases the level description as pleveldesc inside
                        ' the subquery, so both providers return a column named pleveldesc.
                        strQuery = "select u.code,u.alphacode,u.name,p.pleveldesc,createdbyusr=(select alphacode from users where code=u.createdby),"
                        strQuery = strQuery & "u.creationdate,b.name as brname,b.code as brcode from users u,"

                        strQuery = strQuery & "(" & GetSubQueryForLangDesc("LevelDesc", "Descr", "pleveldesc", "Code") & ") p"

                        strQuery = strQuery & ",branchmaster b where u.branchcode=b.code and " &
                                   "u.passinglevel = p.Code And u.authorised = 0 And u.indicator = 0"
                        If BranchID <> 9999 Then
                            strQuery = strQuery & " and u.branchcode = " & BranchID
                        End If
                        If AuthoId = EnumClass.AuthoIDEnum.TDClose Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) = 0"
                        ElseIf AuthoId = EnumClass.AuthoIDEnum.CallBackAccount Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) <> 0"
                        End If
                        strQuery = strQuery & " order by u.code "

                    End If

                Case EnumClass.AuthoIDEnum.UserCorrectionAutho
                    ' Corrections and deletions both sit at authorised 2. ModificationDate is
                    ' returned under the name creationdate, so the column set matches the new-user
                    ' list, with CorrType added at the end.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' User corrections are authorised 2. Indicator 9 is shown as Deletion and
                        ' anything else as Correction.
                        strQuery = "select u.code,u.alphacode,u.name,p.name as pleveldesc, " & _
                                    "(select alphacode from users where code=u.createdby) as createdbyusr, " & _
                                    "u.ModificationDate creationdate ,b.name as brname,b.code as brcode," & _
                                    "case when u.indicator=9 then 'Deletion' else 'Correction' End as CorrType " & _
                        "from users u,(" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p ,branchmaster b where u.branchcode=b.code and " & _
                                 "u.passinglevel = p.Code And u.authorised = 2 "
                        ' As in the new-user list, branch 9999 lists pending user corrections from
                        ' every branch.
                        If BranchID <> 9999 Then
                            strQuery = strQuery & " and u.branchcode = " & BranchID
                        End If
                        If AuthoId = EnumClass.AuthoIDEnum.TDClose Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) = 0"
                        ElseIf AuthoId = EnumClass.AuthoIDEnum.CallBackAccount Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) <> 0"
                        End If
                        strQuery = strQuery & " order by u.code "
                    Else

                        strQuery = "select u.code,u.alphacode,u.name,p.pleveldesc,createdbyusr=(select alphacode from users where code=u.createdby),"
                        strQuery = strQuery & "u.ModificationDate creationdate,b.name as brname,b.code as brcode,case when u.indicator=9 then 'Deletion' else 'Correction' End as CorrType from users u,"

                        strQuery = strQuery & "(" & GetSubQueryForLangDesc("LevelDesc", "Descr", "pleveldesc", "Code") & ") p"

                        strQuery = strQuery & ",branchmaster b where u.branchcode=b.code and " &
                                   "u.passinglevel = p.Code And u.authorised = 2 "
                        If BranchID <> 9999 Then
                            strQuery = strQuery & " and u.branchcode = " & BranchID
                        End If
                        If AuthoId = EnumClass.AuthoIDEnum.TDClose Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) = 0"
                        ElseIf AuthoId = EnumClass.AuthoIDEnum.CallBackAccount Then
                            strQuery = strQuery & " and " & GetIsNullForSQL() & "(u.usertype,0) <> 0"
                        End If
                        strQuery = strQuery & " order by u.code "

                    End If

                ' Both standing-instruction lists show rows against s.operator, including
                ' cancellations, and sort by instruction code.
                Case EnumClass.AuthoIDEnum.StandingInstructionAdd, EnumClass.AuthoIDEnum.StandingInstructionCancellationAutho
                    If AuthoId = EnumClass.AuthoIDEnum.StandingInstructionAdd Then
                        ' Standing instructions at authorised 1 or 3 wait for approval. Authorised
                        ' 2 waits for cancellation approval.
                        strQuery = "select s.code,s.sidate,s.amount,u.alphacode as opr,s.operator " & _
                                   "from standinginstruction s,users u where s.operator=u.code and " & _
                                   "(s.authorised=1 or s.authorised=3)" & _
                                   " and s.branchcode=" & BranchID & strSectionWise & " order by s.code"
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.StandingInstructionCancellationAutho Then
                        strQuery = "select s.code,s.sidate,s.amount,u.alphacode as opr,s.operator,s.indicator " & _
                                   "from standinginstruction s,users u where s.operator=u.code and " & _
                                   "s.authorised=2" & _
                                   " and s.branchcode=" & BranchID & strSectionWise & " order by s.code"
                    End If

                Case EnumClass.AuthoIDEnum.SignatureCorrectionHO

                    ' Signature rows not yet authorised and not at status 9 are listed at this
                    ' branch. The node filter below uses s.nodeid, not entrynode.
                    strQuery = "select s.acno,s.name,s.serialnumber,s.nodeid,u.alphacode as opr " & _
                               "from signatures s,users u where s.operator=u.code and " &
                               "s.authorised=0 and " & GetIsNullForSQL() & "(s.status,0)<>9 and " & _
                               "s.branchcode=" & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and s.nodeid=" & Val(iNodeId)
                        End If
                    End If
                    strQuery = strQuery & " order by s.acno,s.serialnumber"

                Case EnumClass.AuthoIDEnum.BillsLimitAmenwal
                    ' Bills limits are filtered only by authorisation, status and section. The
                    ' query has no branch condition.
                    strQuery = " Select a.acno,a.LimitType,a.SanctionLimit, a.RenewalDate,u.Name as Operator  from BillsLimit a " &
                                  "left outer join Users u  on  a.operator = u.code " &
                                  "where  isauthorised <> 1 and " & GetIsNullForSQL() & "(status,0)<> 9 " & strSectionWise
                Case EnumClass.AuthoIDEnum.BillsAuthorise

                    ' Cancelled (8) and deleted (9) bills are excluded from the entry and payment
                    ' lists. The cancellation list takes status 8 only.
                    strQuery = " select c.callingcode,a.type,a.occno,a.year " &
                             ",a.acno,b.name as acholder,u.alphacode  as operator" &
                             " from occ a,accounts b,billscontrol c,users u " &
                             "where a.entryauthorised = 0   and (" & GetIsNullForSQL() & "(a.status,0) <> 9 " &
                             "and " & GetIsNullForSQL() & "(a.status,0) <> 8) and a.type = c.code " &
                             "and a.operator = u.code and a.acno = b.acno " &
                             "and a.branchcode= " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.nodenumber=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.occno "

                Case EnumClass.AuthoIDEnum.OCCPaymentAuthorise
                    ' Payment approval shows rows against purchaseoperator through a left join, so
                    ' a purchased bill whose operator has no users row still appears, with a null
                    ' operator.
                    strQuery = "select c.callingcode,a.type,a.occno,a.year,a.acno,b.name as acholder,u.alphacode as operator" & _
                                " from occ a left outer join users u  on a.purchaseoperator = u.code" & _
                                ",accounts b,billscontrol c" & _
                                " where a.entryauthorised = 1 and (" & GetIsNullForSQL() & "(a.status,0) <> 9" & _
                                " and " & GetIsNullForSQL() & "(a.status,0) <> 8) and a.ispurchased = 1 and" & _
                                " a.purchaseauthorised = 0 " & _
                                " and a.type = c.code " & _
                                " and a.acno = b.acno " & _
                                " and a.branchcode= " & BranchID & strSectionWise

                    ' Each bills list filters nodes on the column of its own step: purchasenode,
                    ' cancelnode or discountnode.
                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.purchasenode=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.occno "

                Case EnumClass.AuthoIDEnum.OCCCancellationAuthorise
                    ' A purchased bill never reaches this list, since ispurchased must be 0 or
                    ' null. The cancellation must also have cancelauthorise 0 or null.
                    strQuery = "select c.callingcode,a.type,a.occno,a.year,a.acno,b.name as acholder" & _
                                ",u.alphacode as operator" & _
                                " from occ a, users u" & _
                                ",accounts b,billscontrol c" & _
                                " where a.entryauthorised = 1 and a.status=8 and " & GetIsNullForSQL() & "(a.ispurchased,0) = 0 and " & _
                                GetIsNullForSQL() & "(a.cancelauthorise,0) = 0 " & _
                                " and a.type = c.code" & _
                                " and a.operator = u.code " & _
                                " and a.acno = b.acno " & _
                                " and a.branchcode= " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.cancelnode=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.occno "

                Case EnumClass.AuthoIDEnum.OCCOBCReceipt
                    ' DISTINCT folds repeated rows with the same batch, amount, sending branch and
                    ' operator. tmp is a constant single space. The left join keeps receipts whose
                    ' sending branch code has no branchmaster row.
                    strQuery = "select distinct a.batchno " & _
                                ",a.receiveamount, " & _
                                " a.sendingbranchname " & _
                                ",c.Name as BranchName " & _
                                ",  ' ' as tmp " & _
                                ", u.alphacode  as operator " & _
                                 " from occobcreceive a left outer join branchmaster c " & _
                                 " on a.sendingbranchcode = c.Code ,users u" & _
                               " where a.receiveauthorised = 0 and " & GetIsNullForSQL() & "(a.status,0) <> 9" & _
                                " and a.branchcode=" & BranchID & _
                                " and a.operator = u.code " & strSectionWise

                Case EnumClass.AuthoIDEnum.BillsDueDateChange
                    ' Due-date changes are shown against DueDtOperator and, like payment approval,
                    ' filtered on purchasenode when a node is given.
                    strQuery = " select c.callingcode,a.type,a.occno,a.year " & _
                                ",a.OrgDueDate,a.ExtendedDays,u.alphacode  as operator" & _
                                " from occ a left outer join  users u on a.DueDtOperator = u.code," & _
                                "billscontrol c" & _
                                " where a.entryauthorised = 1  and (" & _
                                GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(a.status,0) <> 8)" & strSectionWise

                    ' A due-date change waits while ExtendedDays is above 0 and IsDueDtAuthorised
                    ' is 0 or null.
                    strQuery = strQuery & " and a.type = c.code  and a.branchcode= " & BranchID & _
                                " and (  a.ExtendedDays > 0 and  (IsDueDtAuthorised = 0 or IsDueDtAuthorised is null)  ) "
                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.purchasenode=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.occno "

                Case EnumClass.AuthoIDEnum.OBCEntryAuthorise
                    ' OBC lists exclude status 12 and 9, where the OCC lists exclude 8 and 9.
                    strQuery = " select c.callingcode,a.type,a.obcno,a.year " & _
                               ",a.acno,b.name as acholder,u.alphacode  as operator" & _
                               " from obc a,accounts b,billscontrol c,users u" & _
                               " where a.entryauthorised = 0" & _
                               " and (" & GetIsNullForSQL() & "(a.status,0) <> 12" & _
                               " and " & GetIsNullForSQL() & "(a.status,0) <> 9)" & _
                               " and a.type = c.code" & _
                               " and a.operator = u.code" & _
                               " and a.acno = b.acno" & _
                               " and a.branchcode= " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.nodenumber=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.obcno "

                Case EnumClass.AuthoIDEnum.OBCPaymentAuthorise
                    ' Payment approval takes purchased, undiscounted bills. Discount approval
                    ' takes the reverse.
                    strQuery = " select c.callingcode,a.type,a.obcno,a.year" & _
                                " , a.acno,b.name as acholder,u.alphacode  as operator" & _
                                " from obc a,accounts b,billscontrol c,users u" & _
                                " where a.entryauthorised = 1 " & _
                               " and (" & GetIsNullForSQL() & "(a.status,0) <> 12" & _
                                " and " & GetIsNullForSQL() & "(a.status,0) <> 9)" & _
                                " and a.isdiscounted = 0" & _
                                " and a.ispurchased = 1" & _
                                " and a.purchaseauthorised = 0" & _
                                " and a.type = c.code" & _
                                " and a.purchaseoperator = u.code" & _
                                " and a.acno = b.acno" & _
                                " and a.branchcode= " & BranchID & strSectionWise

                    ' Payment approval filters on nodenumber, while discount approval below uses
                    ' discountnode.
                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.nodenumber=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.obcno "
                Case EnumClass.AuthoIDEnum.OBCDiscountAuthorise
                    strQuery = " select c.callingcode,a.type,a.obcno,a.year" & _
                                " , a.acno,b.name as acholder,u.alphacode  as operator" & _
                                " from obc a,accounts b,billscontrol c,users u" & _
                                " where a.entryauthorised = 1 " & _
                               " and (" & GetIsNullForSQL() & "(a.status,0) <> 12" & _
                                " and " & GetIsNullForSQL() & "(a.status,0) <> 9)" & _
                                " and a.ispurchased = 0" & _
                                " and a.isdiscounted = 1" & _
                                " and a.discountauthorised = 0" & _
                                " and a.type = c.code" & _
                                " and a.discountoperator = u.code" & _
                                " and a.acno = b.acno" & _
                                " and a.branchcode= " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and a.discountnode=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by c.callingcode,a.obcno "
                Case EnumClass.AuthoIDEnum.OCCOBC_IntRate
                    ' Interest-rate rows are not tied to a branch here. A null Authorised value
                    ' counts as pending, as does 0.
                    strQuery = "Select Auto,BillType,EffectiveDate,IntRate, u.AlphaCode as Name from OCCOBCIntRate left outer join users u on   OCCOBCIntRate.Operator = u.code " &
                                       " where  (" &
                                       GetIsNullForSQL() & "(status,0) <> 9 or status is null)  and " &
                                       "(OCCOBCIntRate.Authorised = 0 or OCCOBCIntRate.authorised is null )" & strSectionWise

                Case EnumClass.AuthoIDEnum.ICCEntryAuthorise
                    ' Left joins to billscontrol and users keep entries with an unknown type or
                    ' operator. Batched entries are excluded further down.
                    strQuery = "select c.callingcode,i.icctype, i.iccnumber,i.iccdate,i.iccyear, " & _
                               "u.alphacode as operator , i.creditamount,i.draweebranchname " & _
                               " from icc i left outer join billscontrol c" & _
                               " on i.icctype=c.code left outer join users u" & _
                               " on i.operator  = u.code" & _
                               " where " & GetIsNullForSQL() & "(i.isbookingauthorised,0)=0 and i.iccindicator<>9" & _
                               " and i.branchcode = " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and i.nodenumber=" & Val(iNodeId)
                        End If
                    End If
                    ' Batched ICC entries are left out here. They are approved per batch under
                    ' ICCEntryBatchAuthoHOLevel.
                    strQuery = strQuery & " and (i.BatchId=0 or i.BatchId is null)"
                    strQuery = strQuery & " order by i.icctype,i.iccnumber"

                Case EnumClass.AuthoIDEnum.ICCEntryBatchAuthoHOLevel
                    ' One row per batch, shown only once its slip has status 1. Amounts are
                    ' summed. Example: two entries of 500 and 300 in one batch give a single row
                    ' of 800.
                    strQuery = "select i.BatchId,Min(i.icctype) as icctype, min(i.iccnumber) as iccnumber, max(i.iccdate) as iccdate,max(i.iccyear) as iccyear, " &
                               "max(u.alphacode) as operator , Sum(i.creditamount) as creditamount from icc i" &
                               " left outer join users u" &
                               " on i.operator  = u.code" &
                               " where " & GetIsNullForSQL() & "(i.isbookingauthorised,0)=0 and " & GetIsNullForSQL() & "(i.iccindicator,0)<>9" &
                               " and i.branchcode = " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and i.nodenumber=" & Val(iNodeId)
                        End If
                    End If
                    strQuery = strQuery & " and (i.BatchId > 0 and i.BatchId is not null) and i.BatchId in (Select BatchId From ICCSlipEntry where status=1) "
                    ' Non-grouped columns use MIN or MAX, so icctype and iccnumber come from the
                    ' smallest values in the batch and iccdate and iccyear from the largest.
                    ' Example: entries dated the 3rd and the 5th show the 5th.
                    strQuery = strQuery & " group by i.BatchId order by i.BatchId"

                Case EnumClass.AuthoIDEnum.ICCChequeCancellationAuthorise
                    ' Cancellation approval shows rows against cancelledoperator and filters nodes
                    ' on cancellnode.
                    strQuery = "select c.callingcode,i.icctype,i.iccnumber,i.iccdate,i.iccyear, " & _
                               "u.alphacode as operator , i.creditamount,i.draweebranchname " & _
                               " from icc i  left outer join billscontrol c" & _
                               " on i.icctype=c.code left outer join users u" & _
                               " on i.cancelledoperator  = u.code" & _
                               " where i.ischqcanceled = 1 and " & GetIsNullForSQL() & "(i.isChqCanceledAuthorised,0)=0" & _
                               " and i.branchcode = " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and i.cancellnode=" & Val(iNodeId)
                        End If
                    End If
                    strQuery = strQuery & " order by i.icctype,i.iccnumber"

                Case EnumClass.AuthoIDEnum.IBCEntryAuthorise
                    ' IBC rows with status null or below 1 are pending entry.
                    strQuery = "select c.callingcode,i.ibctype,i.ibcnumber,i.ibcdate,i.ibcyear," & _
                               "u.alphacode as operator ,i.billamount,i.draweebranchname" & _
                               " from ibc i left outer join billscontrol c" & _
                               " on i.ibctype=c.code left outer join users u" & _
                               " on i.operator  = u.code" & _
                               " where " & GetIsNullForSQL() & "(i.isbookingauthorised,0)=0" & _
                               " and ( i.status is null or  " & GetIsNullForSQL() & "(i.status,0) <> 9 and i.status < 1) " & _
                               " and i.branchcode = " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and i.nodenumber=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by i.ibctype,i.ibcnumber"

                Case EnumClass.AuthoIDEnum.IBCChequeReceivedAuthorise
                    ' Cheque-received approval shows the operator's full name rather than
                    ' alphacode, needs the booking already authorised, and has no node filter.
                    strQuery = "select c.callingcode,ibctype,i.ibcnumber," & _
                               " i.ibcdate,i.ibcyear, i.recchqdate,u.name as operator ,i.billamount" & _
                               ",i.draweebranchname" & _
                               " from ibc i left outer join billscontrol c" & _
                               " on i.ibctype=c.code left outer join users u" & _
                               " on i.operator  = u.code" & _
                               " where i.isbookingauthorised=1 and i.status<> 9 and i.ischqreceived = 1 and " & _
                               GetIsNullForSQL() & "(i.ischqreceivedauthorised,0) = 0" & _
                               " and i.branchcode = " & BranchID & strSectionWise
                    strQuery = strQuery & " order by i.ibctype,i.ibcnumber"

                Case EnumClass.AuthoIDEnum.IBCChequeCancellationAuthorise
                    ' IBC cheque cancellation lists rows with isChqCanceled 1 and its authorised
                    ' flag 0 or null, shown against cancelledoperator.
                    strQuery = "select c.callingcode,i.ibcnumber,i.ibcdate,i.ibcyear,u.alphacode as operator , i.billamount,i.draweebranchname,i.ibctype" & _
                               " from ibc i left outer join billscontrol c" & _
                               " on i.ibctype=c.code left outer join users u" & _
                               " on i.cancelledoperator  = u.code" & _
                               " where  i.isChqCanceled = 1 and " & _
                               GetIsNullForSQL() & "(i.isChqCanceledAuthorised,0) = 0" & _
                               " and i.branchcode = " & BranchID & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and i.=" & Val(iNodeId)
                        End If
                    End If

                    strQuery = strQuery & " order by i.ibctype,i.ibcnumber"
                Case EnumClass.AuthoIDEnum.BillIBC
                    ' BillIBC takes IBC rows at status 6, shown against Returnoperator, with no
                    ' authorisation flag in the condition.
                    strQuery = "select c.callingcode,i.ibcnumber,i.ibcdate,i.ibcyear,u.alphacode as operator , i.billamount,i.draweebranchname,i.ibctype" & _
                              " from ibc i left outer join billscontrol c" & _
                              " on i.ibctype=c.code left outer join users u" & _
                              " on i.Returnoperator  = u.code" & _
                              " where  i.Status=6 and i.branchcode = " & BranchID & strSectionWise
                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and i.=" & Val(iNodeId)
                        End If
                    End If
                    strQuery = strQuery & " order by i.ibctype,i.ibcnumber"
                ' Receive rows are summed per batch, sending branch name, operator and receiver,
                ' so one batch gives more than one row when those values differ within it.
                Case EnumClass.AuthoIDEnum.ICCReceiveAutho
                    ' The right outer join keeps receive rows whose sending branch is not in
                    ' branchmaster.
                    strQuery = "select distinct BatchNo,sum(ReceiveAmount) ReceiveAmount, " & _
                               " b.name as BranchName,u.alphacode as Operator,receiveby " & _
                               " from  branchmaster b right outer join iccreceive a" & _
                               "  on a.sendbranchcode = b.code " & _
                               " left outer join users u on   a.operator = u.code " & _
                               " where receiveauthorised = 0 " & _
                               " and a.branchcode = " & BranchID & strSectionWise & _
                               " group by BatchNo,b.name ,u.alphacode ,receiveby order by BatchNo "

                Case EnumClass.AuthoIDEnum.LienNoting
                    ' Lien noting waits at indicator 0 and lien cancellation at indicator 9, both
                    ' with a nonzero authorised flag.
                    strQuery = "select l.auto,a.acno,a.name,l.depositnumber,l.amount,u.alphacode,l.authorised from lien l,accounts a,users u where a.acno=l.acno and l.notingopr=u.code and l.indicator=0 and l.authorised<>0 and l.branchcode=" & BranchID & strSectionWise & " order by l.auto"
                Case EnumClass.AuthoIDEnum.LienRelease
                    ' Release rows are shown against cancelopr and noting rows against notingopr.
                    ' Only the noting list returns the authorised column.
                    strQuery = "select l.auto,a.acno,a.name,l.depositnumber,l.amount,u.alphacode from lien l,accounts a,users u where a.acno=l.acno and l.cancelopr=u.code and l.indicator=9 and l.authorised<>0 and l.branchcode=" & BranchID & strSectionWise & " order by l.auto"
                ' Surety entries wait at authorised 1 with status 0 or null. Corrections below
                ' wait at authorised 2 with any status other than 9 and are shown against
                ' correctionopr.
                Case EnumClass.AuthoIDEnum.HBLFIVLSuretingEntry
                    strQuery = "select c.code,c.name,s.amount,u.alphacode as opr from suretymaster s,customer c,users u where s.custno=c.code and s.authorised=1 and " & GetIsNullForSQL() & "(s.status,0)=0 and s.operator=u.code and s.branchcode=" & BranchID & strSectionWise
                Case EnumClass.AuthoIDEnum.HBLFIVLSuretingCorrection
                    strQuery = "select c.code,c.name,s.amount,u.alphacode as opr from suretymaster s,customer c,users u where s.custno=c.code and s.authorised=2 and " & GetIsNullForSQL() & "(s.status,0)<>9 and s.correctionopr=u.code and " &
                               "s.branchcode=" & BranchID & strSectionWise

                Case EnumClass.AuthoIDEnum.Slip_Dd_Autho
                    ' DDBC and DDMTTT are compared in upper case, so stored values match in any
                    ' case.
                    strQuery = " Select BatchNo,DDBC,InstrumentAlpha, InstrumentNumber,InstrumentDate,Amount, operator" &
                               " from remittransaction where (iscancelauthorised is null or iscancelauthorised = 0) " &
                               " and UPPER(DDBC) = 'DD' " &
                               "and TrnType =  " & 2 &
                               " and indicator <> 9 and branchcode = " & BranchID &
                               " Order by BatchNo "
                ' TrnType selects the operation: this list and Slip_Dd_Rev take 5, the cancel
                ' lists 2 and the duplicate lists 8. The DD variants return the raw operator code
                ' and take no section filter. The BC variants join users for alphacode and
                ' strSectionWise.
                Case EnumClass.AuthoIDEnum.Slip_Dd_Revalidation
                    strQuery = " Select BatchNo,DDBC,InstrumentAlpha, InstrumentNumber,InstrumentDate,Amount, operator" &
                                " from remittransaction where (isrevalidationauthorised = 0 or isrevalidationauthorised is null) " &
                                " and UPPER(DDBC) = 'DD' " &
                                "and TrnType =  " & 5 &
                                " and indicator <> 9 and branchcode = " & BranchID &
                                " Order by BatchNo "
                Case EnumClass.AuthoIDEnum.Slip_Dd_Duplicate
                    strQuery = " Select BatchNo,DDBC,InstrumentAlpha, InstrumentNumber,InstrumentDate,Amount, operator" &
                               " from remittransaction where isDuplicateAuthorised = 0 " &
                               " and UPPER(DDBC) = 'DD' " &
                               "and TrnType =  " & 8 &
                               " and indicator <> 9 and branchcode = " & BranchID &
                               " Order by BatchNo "
                Case EnumClass.AuthoIDEnum.Slip_Dd_LostBooking
                    ' This list and LostDDAutho read the same table for DD lost bookings. Each
                    ' takes a different TrnIndicator value (7 or 11).
                    strQuery = " Select BatchNo, DDMTTT, AlphaSeries, InstrumentNumber,IssueDate,Amount, operator from draftlost where isLostDDAuthorised = 0" & _
                               " and UPPER(DDMTTT) = 'DD' and " & GetIsNullForSQL() & "(status,0) <> 9 and TrnIndicator = " & 7 & _
                               " and branchcode = " & BranchID & " Order by BatchNo "

                Case EnumClass.AuthoIDEnum.Slip_Bc_LostBooking_Asstockifc

                    ' The BC lost booking at TrnIndicator 7 joins users for alphacode and the
                    ' section filter, unlike its DD counterpart, which returns only the operator
                    ' code.
                    strQuery = " Select d.BatchNo, d.DDMTTT, d.AlphaSeries, d.InstrumentNumber,d.IssueDate,d.Amount, d.operator ,u.alphacode from draftlost d left outer  join users u on u.code= d.operator where d.isLostDDAuthorised = 0" & _
                               " and UPPER(d.DDMTTT) = 'BC' and " & GetIsNullForSQL() & "(d.status,0) <> 9 and d.TrnIndicator = " & 7 & _
                               " and d.branchcode = " & BranchID & strSectionWise & " Order by d.BatchNo "


                Case EnumClass.AuthoIDEnum.Slip_Dd_LostReversal
                    ' Lost reversals need isreversed 1 and TrnIndicator 9, and are shown against
                    ' Reversaloperator.
                    strQuery = " Select BatchNo, DDMTTT, AlphaSeries, InstrumentNumber,IssueDate,Amount, Reversaloperator" & _
                               " from draftlost  where isreverseauthorised = 0" & _
                               " and UPPER(DDMTTT) = 'DD' and isreversed = 1" & _
                               " and " & GetIsNullForSQL() & "(status,0) <> 9 and TrnIndicator = " & 9 & _
                               " and branchcode = " & BranchID & " Order by BatchNo "
                Case EnumClass.AuthoIDEnum.Slip_Bc_LostReversal_Asstockifc

                    strQuery = " Select d.BatchNo, d.DDMTTT, d.AlphaSeries, d.InstrumentNumber,d.IssueDate,d.Amount, d.Reversaloperator ,u.alphacode from draftlost d left outer  join users u on u.code= d.Reversaloperator where d.isreverseauthorised = 0" & _
                               " and UPPER(d.DDMTTT) = 'BC' and d.isreversed = 1" & _
                               " and " & GetIsNullForSQL() & "(d.status,0) <> 9 and d.TrnIndicator = " & 9 & _
                               " and d.branchcode = " & BranchID & strSectionWise & " Order by d.BatchNo "

                Case EnumClass.AuthoIDEnum.Slip_Dd_Cancel
                    strQuery = " Select r.BatchNo,r.DraftCode,r.DDBC,r.InstrumentNumber,r.InstrumentDate,r.Amount, U.Alphacode as Operator" &
                               " from remittransaction r, Users u " &
                               " where r.operator=U.Code and (r.iscancelauthorised is null or  r.iscancelauthorised = 0)" &
                               " and UPPER(r.DDBC) = 'BC' " &
                               "and r.TrnType =  " & 2 &
                               " and r.indicator <> 9 and r.branchcode = " & BranchID &
                               strSectionWise &
                               " Order by r.BatchNo "
                Case EnumClass.AuthoIDEnum.Slip_Dd_Rev
                    strQuery = " Select r.BatchNo,r.DraftCode,r.DDBC,r.InstrumentNumber,r.InstrumentDate,r.Amount,U.Alphacode as Operator" &
                                " from remittransaction r, Users u " &
                                " where r.operator=U.Code and (r.isrevalidationauthorised = 0 or r.isrevalidationauthorised is null)" &
                                " and UPPER(r.DDBC) = 'BC' " &
                                "and r.TrnType = " & 5 &
                                " and r.indicator <> 9 and r.branchcode = " & BranchID & strSectionWise &
                                " Order by r.BatchNo "
                Case EnumClass.AuthoIDEnum.Slip_Bc_LostBooking
                    ' This BC list and LostDDAutho both take TrnIndicator 11 and differ only in
                    ' DDMTTT, BC here and DD there. The users join supplies alphacode and the
                    ' section filter.
                    strQuery = " Select draftlost.BatchNo,draftlost.DDMTTT,draftlost.AlphaSeries, draftlost.InstrumentNumber,draftlost.IssueDate,draftlost.Amount,u.alphacode as  operator from draftlost , users u where draftlost.isLostDDAuthorised = 0" &
                               " and UPPER(draftlost.DDMTTT) = 'BC' and " & GetIsNullForSQL() & "(draftlost.status,0) <> 9 and draftlost.TrnIndicator = " & 11 &
                               " and draftlost.operator = u.code " & strSectionWise
                    strQuery = strQuery & " and draftlost.branchcode = " & BranchID & " Order by BatchNo "

                Case EnumClass.AuthoIDEnum.LostDDAutho
                    strQuery = " Select draftlost.BatchNo,draftlost.DDMTTT,draftlost.AlphaSeries, draftlost.InstrumentNumber,draftlost.IssueDate,draftlost.Amount,u.alphacode as  operator from draftlost , users u where draftlost.isLostDDAuthorised = 0" &
                               " and UPPER(draftlost.DDMTTT) = 'DD' and " & GetIsNullForSQL() & " (draftlost.status,0) <> 9 and draftlost.TrnIndicator = " & 11 &
                               " and draftlost.operator = u.code " & strSectionWise
                    strQuery = strQuery & " and draftlost.branchcode = " & BranchID & " Order by draftlost.BatchNo "

                Case EnumClass.AuthoIDEnum.Slip_Bc_LostReversal
                    ' Reversals at TrnIndicator 13 are split by DDMTTT between this list and
                    ' LostDDReversalAutho. Here Reversaloperator is returned under the name
                    ' operator.
                    strQuery = " Select BatchNo, DDMTTT, AlphaSeries, InstrumentNumber,IssueDate,Amount, Reversaloperator as operator from draftlost where isreverseauthorised = 0" &
                                " and UPPER(DDMTTT) = 'BC' and isreversed = 1 " &
                                " and (" & GetIsNullForSQL() & "(status,0) <> 9 or status is null) and TrnIndicator = " & 13 &
                                " and branchcode = " & BranchID & " Order by BatchNo "

                Case EnumClass.AuthoIDEnum.LostDDReversalAutho
                    strQuery = " Select BatchNo, DDMTTT, AlphaSeries, InstrumentNumber,IssueDate,Amount, Reversaloperator from draftlost where isreverseauthorised = 0" &
                                " and UPPER(DDMTTT) = 'DD' and isreversed = 1" &
                                " and (" & GetIsNullForSQL() & "(status,0) <> 9 or status is null) and TrnIndicator = " & 13 &
                                " and branchcode = " & BranchID & " Order by BatchNo "

                Case EnumClass.AuthoIDEnum.Slip_Bc_Duplicate
                    strQuery = " Select r.BatchNo,r.DraftCode,r.DDBC,r.InstrumentNumber,r.InstrumentDate,r.Amount,U.Alphacode as operator from remittransaction r, Users u where r.operator=u.code and r.isduplicateauthorised = 0" &
                               " and UPPER(r.DDBC) = 'BC' " &
                               "and r.TrnType = " & 8 &
                               " and r.indicator <> 9 and r.branchcode = " & BranchID & strSectionWise &
                               " Order by r.BatchNo "

                ' Limits are listed only on accounts with processover 1 whose own authorised flag
                ' is 0 or null. Accounts still at authorised 1 appear in the account list instead.
                Case EnumClass.AuthoIDEnum.LimitAuthorisation
                    strQuery = "select l.acno,a.name,l.limitnumber,l.amount,u.alphacode" & _
                               " from limitaccount l,accounts a,users u" & _
                               " where l.acno=a.acno and l.operator=u.code and l.authorised=1" & _
                               " and l.branchcode=" & BranchID & _
                                " and " & GetIsNullForSQL() & "(l.status,0)<>9 and a.processover=1 and (a.authorised is null or  a.authorised=0) " & strSectionWise & " order by l.acno,l.limitnumber"
                ' Corrections and deletions are shown against corropr. Like new limits, they need
                ' a processed account whose own authorised flag is 0 or null.
                Case EnumClass.AuthoIDEnum.LimitCorrectionAutho
                    ' Limit correction rows with authorised 2 are labelled Corrected and those
                    ' with 5 are labelled Deleted.
                    strQuery = "select l.acno,a.name,l.limitnumber,l.amount,u.alphacode, " & _
                               "Case " & GetIsNullForSQL() & _
                               "(l.authorised,0) When 2 Then 'Corrected' When 5 Then 'Deleted' End Status " & _
                               "from limitaccount l,accounts a,users u where l.acno=a.acno and l.corropr=u.code and (l.authorised=2 or l.authorised=5) and l.branchcode=" & _
                               BranchID & " and " & GetIsNullForSQL() & "(l.status,0)<>9 and a.processover=1 and " & _
                               GetIsNullForSQL() & "(a.authorised,0)=0" & strSectionWise & _
                               " order by l.acno,l.limitnumber "

                ' Lists pending dailytransactions rows raised through cashier entries on the
                ' working date, linked to cashiertransactions by cashierauto, branch and date.
                ' Rows with crdr 1 or 4 qualify, and crdr 3 or 6 only under cashier options 8 and
                ' 5 respectively. Option 9 and cashier status 5 are excluded. rmcmexch adds
                ' commission and exchange from the remittance detail for the same auto, date and
                ' branch, or 0 when there is none.
                Case EnumClass.AuthoIDEnum.FirstCashWithdraw ''For Terminal autho
                    ''Tables users and cashiertransactions can be linked by cashierid=code columns
                    strQuery = "select d.auto as recno,d.trndate,d.acno," & _
                                IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, _
                                "cast(a.name as nvarchar2(1000)) as name,cast(t.name as nvarchar2(1000)) as trntype,", _
                                "a.name,t.name as trntype,") & _
                                " d.chequenumber,d.amount,d.crdr,u.alphacode,d.entrynode,c.optionid,c.auto as cashierauto,u.code," & _
                               GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(rm.commission,0)+" & GetIsNullForSQL() & "(rm.exchange,0) " & _
                               "from trnremitdetails rm where rm.auto=d.auto and rm.trndate=d.trndate and rm.branchcode=d.branchcode),0)as rmcmexch," & _
                               "d.vouchertype,d.currencycode,d.currencyrate,d.currencyamount,c.depositnumber," & _
                               IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, _
                               "cast(CASE WHEN d.crdr < 4 THEN 'Credit' ELSE 'Debit' END as nvarchar2(1000)) AS CrDrDesc ", _
                               " CASE WHEN d.crdr < 4 THEN 'Credit' ELSE 'Debit' END AS CrDrDesc ") & _
                               " from dailytransactions d,accounts a,users u, transactiontype t,cashiertransactions c " & _
                               "Where d.Acno = a.Acno And c.Auto = d.cashierauto and c.branchcode=d.branchcode " & _
                               "and d.type=t.code and d.operator=u.code and d.vouchertakenfrom=" & _
                               EnumClass.ModuleTypesEnum.DailyTransactions & " and ((d.crdr=1 or d.crdr=4)" & _
                               " or  ((optionid =8 and crdr=3) or (optionid=5 and crdr=6))) and " & _
                               GetIsNullForSQL() & "(d.status,0)=0 and d.authorised=0 and d.cashierauto<>0 " & _
                               "and c.optionid<>9 and c.status<>5 and d.trndate=c.trndate and d.branchcode=" & _
                               BranchID & " and c.trndate = '" & WorkingDate.ToString(SQLDATEFORMAT) & "' and c.auto > 0 " & strSectionWise

                    If Not IsNothing(iNodeId) Then
                        If Val(iNodeId) > 0 Then
                            strQuery = strQuery & " and d.entrynode=" & Val(iNodeId)
                        End If
                    End If

                    ' pCrDrInd 1 keeps credits (crdr below 4). pCrDrInd 2 keeps debits and drops
                    ' option 15. pCrDrInd 0 keeps both.
                    If pCrDrInd = 1 Then
                        strQuery = strQuery & " and d.CrDr < 4"
                    ElseIf pCrDrInd = 2 Then
                        strQuery = strQuery & " and d.CrDr >= 4 and c.optionid <> 15"
                    End If
                    ' AgricultureDevBank drops cashier option 15 whatever pCrDrInd is, not only
                    ' for debits.
                    If BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then
                        strQuery = strQuery & " and c.optionid <> 15" ''for new Mandel trials
                    End If

                    ' The multiple-cash rows come from cashiertransactions alone and are always
                    ' credits. They are added only when all entries or only credits are wanted.
                    If pCrDrInd = 0 Or pCrDrInd = 1 Then
                        strQuery = strQuery & " Union "
                        ' On Oracle the literals are cast to nvarchar2 so each column of the
                        ' second select has the same type as the first. UNION requires matching
                        ' types.
                        strQuery = strQuery & "select c.auto as recno,c.trndate,c.acno," & _
                                              IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, _
                                                  "cast('' as nvarchar2(1000)) as name,cast('MultipleCash' as nvarchar2(1000)) as trntype,", _
                                                  "'' as name,'MultipleCash' as trntype,") & _
                                              " 0 as chequenumber,c.amount,1 as crdr,u.alphacode,c.entrynode,c.optionid,c.auto as cashierauto,u.code,0 as rmcmexch,0 as vouchertype,C.currencycode,c.currencyrate,c.currencyamount,c.depositnumber," & _
                                              IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, _
                                                  "cast('Credit' as nvarchar2(1000)) as CrDrDesc ", _
                                                  "'Credit' AS CrDrDesc ") & _
                                              " from cashiertransactions c,users u where c.cashierid=u.code and c.optionid=9 " & _
                                          " and " & GetIsNullForSQL() & "(c.status,0)=0 and " & _
                                          "c.authorised=0 and c.branchcode=" & BranchID & " and c.trndate = '" & _
                                         WorkingDate.ToString(SQLDATEFORMAT) & "' and c.auto > 0 " & strSectionWise

                        ' The node filter is repeated on c.entrynode because each part of the
                        ' union needs its own WHERE condition.
                        If Not IsNothing(iNodeId) Then
                            If Val(iNodeId) > 0 Then
                                strQuery = strQuery & " and c.entrynode=" & Val(iNodeId)
                            End If
                        End If
                    End If
                    ' Recno comes from dailytransactions auto in the first part and from
                    ' cashiertransactions auto in the second. The sort mixes both sequences.
                    strQuery = strQuery & " order by recno "

                Case EnumClass.AuthoIDEnum.LockerDelReqAutho, EnumClass.AuthoIDEnum.LockerEffectiveDateCorrAutho
                    ' Locker lists are shown against l.operator. The effective-date correction
                    ' takes authorised 2 and the deletion request authorised 0.
                    strQuery = "select l.lockertype,l.lockernumber,l.description,l.lockerdate,l.rent,u.alphacode" & _
                               " from locker l,users u" & _
                               " where u.code=l.operator " & strSectionWise
                    If AuthoId = EnumClass.AuthoIDEnum.LockerEffectiveDateCorrAutho Then
                        strQuery = strQuery & " and l.authorised=2"
                    Else
                        strQuery = strQuery & " and l.authorised=0"
                    End If
                    strQuery = strQuery & " and l.branchcode = " & BranchID & " order by l.lockertype,l.lockernumber"

                Case EnumClass.AuthoIDEnum.CustomerSecurity, EnumClass.AuthoIDEnum.CustomerSecurityCorrAutho

                    ' GetSubQueryForLang supplies the securitynature rows under that alias, with
                    ' descriptions in the user's language. New security lines are authorised 1 and
                    ' corrections 2.
                    strQuery = "select cs.custno,c.name,cs.securitycrlineno, " & _
                               "cs.securitycode,securitynature.descr,cs.securityvalue,u.alphacode,u.code " &
                               "from customersecuritymaster cs,customer c," & GetSubQueryForLang("securitynature", strLanguage) &
                               ",users u where cs.custno=c.code and " & _
                               "securitynature.code=cs.securitycode and cs.branchcode=" & BranchID & " and " & _
                               "cs.operator=u.code" & strSectionWise

                    If AuthoId = EnumClass.AuthoIDEnum.CustomerSecurity Then
                        strQuery = strQuery & " and cs.authorised=1"
                    Else
                        strQuery = strQuery & " and cs.authorised=2"
                    End If
                    strQuery = strQuery & " order by cs.securitycrlineno"

                Case EnumClass.AuthoIDEnum.CustomerStockAutho
                    ' The stock lists apply no section filter and no ORDER BY. The customer list
                    ' is keyed by custno and security line, and the account list by acno and limit
                    ' number, which also needs a transaction date.
                    strQuery = "select s.auto,s.custno,c.name,s.custseclineno,s.securitycode , securitynature.descr, s.stockmth, s.stockyr " &
                               "from customer c,stocktransaction s," & GetSubQueryForLang("securitynature", strLanguage) &
                               "  Where c.Code = s.custno " &
                               "And securitynature.Code = s.securitycode and s.authorised=0 and s.branchcode=" & BranchID
                Case EnumClass.AuthoIDEnum.AccountStockAutho
                    strQuery = "select s.auto,s.acno,a.name,s.limitno,s.securitycode , securitynature.descr, s.stockmth, s.stockyr " &
                               "from accounts a,stocktransaction s," & GetSubQueryForLang("securitynature", strLanguage) &
                              " Where a.acno = s.acno And securitynature.code = s.securitycode and s.authorised=0 and s.branchcode="
                    strQuery = strQuery & BranchID & " and trndate is not null "

                ' Creation approval lists frozen-limit rows with status 9. Correction approval
                ' lists all other statuses.
                Case EnumClass.AuthoIDEnum.FreezeLimitCreationAutho
                    strQuery = "select f.auto,f.acno,a.name,f.limitno,f.frozenamount,f.frozenfrom,f.frozenupto," & _
                               "u.alphacode from frozenlimit f,accounts a,users u where " & GetIsNullForSQL() & "(f.status,0)=9 and " & GetIsNullForSQL() & "(f.authorised,0)=0 and " & _
                               "f.operator=u.code and f.acno=a.acno and " & _
                               "f.branchcode=" & BranchID & strSectionWise & " order by f.auto"

                Case EnumClass.AuthoIDEnum.FreezeLimitCorrAutho
                    strQuery = "select f.auto,f.acno,a.name,f.limitno,f.frozenamount,f.frozenfrom,f.frozenupto," & _
                                "u.alphacode from frozenlimit f,accounts a,users u where " & GetIsNullForSQL() & "(f.status,0)<>9 and " & GetIsNullForSQL() & "(f.authorised,0)=0 and " & _
                                "f.operator=u.code and f.acno=a.acno and " & _
                                "f.branchcode=" & BranchID & strSectionWise & " order by f.auto"

                Case EnumClass.AuthoIDEnum.ConstituentBankAutho
                    ' The constituent bank and branch lists have no branch or section condition. A
                    ' null authorised flag counts as pending, and so does any value other than 1.
                    strQuery = " Select BankCode,Name,AlphaCode from ConstituentBank where (status is null or " &
                               GetIsNullForSQL() & "(status,0) <> 9) and " &
                               "(authorised is null or " & GetIsNullForSQL() & "(Authorised,0) <> 1) " &
                               "order by BankCode "

                Case EnumClass.AuthoIDEnum.ConstituentBranchAutho
                    strQuery = " Select CBCode,CBrCode,Name,AlphaCode from ConstituentBranch where (status is null or " &
                        GetIsNullForSQL() & "(status,0) <> 9) and " &
                               "(authorised is null or " & GetIsNullForSQL() & "(Authorised,0) <> 1) " &
                               "order by CBCode "

                Case EnumClass.AuthoIDEnum.FundSweepingTrfAutho
                    ' Source and destination names come from separate per-row lookups on accounts,
                    ' so an unknown account number gives a null name instead of dropping the row.
                    strQuery = "select f.auto,f.sourceacno,(select name from accounts where acno=f.sourceacno) sname,f.destinationacno,(select name from accounts where acno=f.destinationacno) dname,u.alphacode,f.operator from fundssweeping f,users u where " & _
                               GetIsNullForSQL() & "(f.Authorised,0) = 0 And " & _
                               GetIsNullForSQL() & "(f.Status,0) <> 9 And f.operator = u.Code and f.branchcode=" & BranchID & strSectionWise & " order by f.auto"

                ' Mark requests are status 1 and shown against MarkOpr. Unmark requests are status
                ' 2 and shown against UnMarkOpr. Both need authorised 0 or null.
                Case EnumClass.AuthoIDEnum.CallBackAccountMark
                    strQuery = "Select C.Auto,A.Acno,A.Name,C.MarkDate,U.AlphaCode MrkOpr,C.MarkNode From CallBackAccountHistory C,Accounts A,Users U Where C.Acno=A.Acno And U.Code=C.MarkOpr And " & _
                               GetIsNullForSQL() & "(C.Status,0)=1 And " & _
                               GetIsNullForSQL() & "(C.Authorised,0)=0 And C.BranchCode=" & BranchID & strSectionWise & " Order By C.Auto"
                Case EnumClass.AuthoIDEnum.CallBackAccountUnMark
                    strQuery = "Select C.Auto,A.Acno,A.Name,C.UnMarkDate,U.AlphaCode UnMrkOpr,C.UnMarkNode From CallBackAccountHistory C,Accounts A,Users U Where C.Acno=A.Acno And U.Code=C.UnMarkOpr And " & _
                               GetIsNullForSQL() & "(C.Status,0)=2 And " & _
                               GetIsNullForSQL() & "(C.Authorised,0)=0 And C.BranchCode=" & BranchID & strSectionWise & " Order By C.Auto"
                Case EnumClass.AuthoIDEnum.IbitCodeAutho
                    ' Code entries wait with isauthorised 0 or null, and corrections below with 2.
                    ' Neither list has a branch condition.
                    strQuery = "select i.code,i.description,i.subtrcode,u.alphacode,i.operator " &
                                "from ibitdetails i,users u where " & GetIsNullForSQL() & "(status,0) <> 9 and " &
                                "(isauthorised = 0 or isauthorised is null) and i.operator=u.code " & strSectionWise &
                                " order by i.code"
                Case EnumClass.AuthoIDEnum.IbitCodeCorrAutho
                    strQuery = "select i.code,i.description,i.subtrcode,u.alphacode,i.operator " &
                                "from ibitdetails i,users u where " & GetIsNullForSQL() & "(status,0) <> 9 and " &
                                GetIsNullForSQL() & "(isauthorised,0) = 2 and i.operator=u.code " & strSectionWise &
                                " order by i.code"
                Case EnumClass.AuthoIDEnum.ECSRBIFileAutho
                    ' ECS file lines are chosen by ECSTransCode: 22 here and 66 in the balance
                    ' list. The balance list also joins AccountMaster for the clear balance, so it
                    ' drops lines whose destination account has no master row.
                    strQuery = "select e.Auto,ECSTransDate,DestAcno as AcNo,DestAcHolder as AcName," &
                                "EcsTransAmount as Amount,e.operator as Opr,e.ECSTransCode " &
                                "from ecsrbifiledtl e " &
                                " Where e.BranchCode = " & BranchID & " and " &
                                GetIsNullForSQL() & "(e.status,0)=0 and " &
                                GetIsNullForSQL() & "(e.authorised,0)=0 and e.EcsTranscode= 22 " &
                                " order by DestAcno,e.auto "
                Case EnumClass.AuthoIDEnum.ECSRBIBalFileAutho
                    strQuery = "select e.Auto,e.ECSTransDate,e.DestAcno as AcNo,e.DestAcHolder as AcName," &
                                "e.EcsTransAmount as Amount,e.operator as Opr,e.ECSTransCode," &
                                GetIsNullForSQL() & "(am.clearbalance,0) as balance " &
                                "from ecsrbifiledtl e, AccountMaster am   " &
                                " Where e.BranchCode = " & BranchID & " and e.DestAcno=am.acno and " &
                                GetIsNullForSQL() & "(e.status,0)=0 and " &
                                GetIsNullForSQL() & "(e.authorised,0)=0 and e.EcsTranscode= 66 " &
                                " order by e.DestAcno,e.auto "
                Case EnumClass.AuthoIDEnum.ECSMastAutho
                    ' Mandates wait here at status 1 with authorised 0 or null. The raw Opr code
                    ' is returned, since users is not joined.
                    strQuery = "select Auto,Acno,LimitAmount as Amount,Opr from EcsMandate Where BranchCode = " & BranchID & " and " &
                                GetIsNullForSQL() & "(status,0)=1 and " &
                                GetIsNullForSQL() & "(authorised,0)=0 order by auto"

                Case EnumClass.AuthoIDEnum.AcTypeTranfer
                    ' TransferType 0 and 1 split the same table between this list and the IBT
                    ' list. A null TransferType counts as 0, so it lands here.
                    strQuery = "select Auto,FromAcNo,ToAcNo,Amount,Opr from AcTypeTransfer where " &
                                GetIsNullForSQL() & "(authorised,0)=0  and " & GetIsNullForSQL() & "(TransferType,0) = " &
                                0 & " and branchcode = " & BranchID & " order by Auto "

                Case EnumClass.AuthoIDEnum.AcTypeIBTTranfer
                    strQuery = "select Auto,FromAcNo,ToAcNo,Amount,Opr from AcTypeTransfer where " &
                                GetIsNullForSQL() & "(authorised,0)=0  and " & GetIsNullForSQL() & "(TransferType,0) = " &
                                1 & " and branchcode = " & BranchID & " order by Auto "

                Case EnumClass.AuthoIDEnum.CustomerPIS, EnumClass.AuthoIDEnum.CustomerPIMCorrectionsAutho

                    ' The PIS lists have no users join, so the raw Operator code is returned and
                    ' no section filter applies.
                    strQuery = "select cp.CustNo,c.name, cp.NRIOCBCode,cp.InvestorType,cp.Broker,cp.Operator " & _
                                "from CustomerPISDetails cp, customer c " & _
                                "where c.code = cp.custno "
                    If AuthoId = EnumClass.AuthoIDEnum.CustomerPIS Then
                        strQuery = strQuery & " and cp.authorised=1"
                    ElseIf AuthoId = EnumClass.AuthoIDEnum.CustomerPIMCorrectionsAutho Then
                        strQuery = strQuery & " and cp.authorised=2"
                    End If
                    strQuery = strQuery & " and cp.branchcode = " & BranchID & " order by cp.CustNo"

                Case EnumClass.AuthoIDEnum.CurrencyChestCash
                    ' Chest cash, at indicator 1, and chest clearing, at indicator 2, share one
                    ' query shape with no branch condition. The section filter is their only
                    ' scope.
                    strQuery = "select c.ChestAuto,c.AcNo,c.TrnDate,c.TrnAmount as Amount,u.AlphaCode as Opr " & _
                                "from CurrencyChestMast C,users u where c.opr=u.code and " & _
                                 GetIsNullForSQL() & "(c.authorised,0) = 0 and " & _
                                 GetIsNullForSQL() & "(c.status,0)<>9 and c.indicator = 1 " & strSectionWise & _
                                 " order by c.ChestAuto "

                Case EnumClass.AuthoIDEnum.CurrencyChestClearing
                    strQuery = "select c.ChestAuto,c.AcNo,c.TrnDate,c.TrnAmount as Amount,u.AlphaCode as Opr " & _
                                "from CurrencyChestMast C,users u where c.opr=u.code and " & _
                                 GetIsNullForSQL() & "(c.authorised,0) = 0 and " & _
                                 GetIsNullForSQL() & "(c.status,0)<>9 and c.indicator = 2 " & strSectionWise & _
                                 " order by c.ChestAuto "

                ' Demat entries are listed for every branch with no section filter and are shown
                ' against entryopr.
                Case EnumClass.AuthoIDEnum.ClientDematAutho
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' The entry date is converted to dd-mm-yyyy text (style 105 on SQL
                        ' Server), so callers receive it as text, not as a date.
                        strQuery = "select c.Auto,to_Date(c.entrydate,'DD-MM-YYYY') as EntryDate," & _
                                   "c.DPID,d.clientname,c.scriptCode,u.AlphaCode as Opr " & _
                                   " from clientstockmaster c,dpclientmaster d,users u" & _
                                   " where c.entryopr=u.code and " & _
                                   " c.dpid=d.dpid and c.clientid=d.clientid and NVL(c.authorised,0) = 0 " & _
                                   "   and NVL(c.status,0) <> 9"
                    Else
                        strQuery = "select c.Auto,convert(char,c.entrydate,105) " & _
                                   "    as EntryDate,c.DPID,d.clientname,c.scriptCode,u.AlphaCode as Opr " & _
                                   " from clientstockmaster c,dpclientmaster d,users u" & _
                                   " where c.entryopr=u.code and " & _
                                   " c.dpid=d.dpid and c.clientid=d.clientid and isnull(c.authorised,0) = 0" & _
                                   " and isnull(c.status,0) <> 9"
                    End If
                Case EnumClass.AuthoIDEnum.ClientSharesTransAutho
                    ' Share transactions await authorisation at status 0, and settlement at status
                    ' 1 or 2. Both lists show rows against entryopr and have no branch filter.
                    strQuery = "select auto,TrndAte,SDPID as ClientDPId,sClientId,SettlementDate,u.AlphaCode as Opr " & _
                                "from ClientShareTrans c,users u where c.entryopr= u.code and " & _
                                 GetIsNullForSQL() & "(c.authorised,0)=0 and " & _
                                 GetIsNullForSQL() & "(c.status,0) =0 "

                Case EnumClass.AuthoIDEnum.ClientSharesTransSettle

                    strQuery = "select auto,TrndAte,SDPID as ClientDPId,sClientId,SettlementDate,u.AlphaCode as Opr " & _
                                "from ClientShareTrans c,users u where c.entryopr= u.code and " & _
                                 GetIsNullForSQL() & "(c.authorised,0)=0 and (" & _
                                 GetIsNullForSQL() & "(c.status,0) = 1 or " & _
                                 GetIsNullForSQL() & "(c.status,0) = 2)"

                ' Mutual fund and bullion lists split on crdr: 1 for purchase and 2 for sale, each
                ' with authorised 0 or null and no branch condition.
                Case EnumClass.AuthoIDEnum.MutualFundPurchase

                    strQuery = "select auto,TrndAte,DPID as ClientDPId,ClientId as sclientid,SettlementDate,c.Amount, u.AlphaCode as Opr " &
                               "from MutualFundTrans c,users u where c.entryopr= u.code and " &
                               GetIsNullForSQL() & "(c.authorised,0)=0 and " &
                               GetIsNullForSQL() & "(c.crdr,0) = 1"

                Case EnumClass.AuthoIDEnum.MutualFundSale
                    strQuery = "select auto,TrndAte,DPID as ClientDPId,ClientId as sclientid,SettlementDate,c.Amount, u.AlphaCode as Opr " &
                              "from MutualFundTrans c,users u where c.entryopr= u.code and " &
                              GetIsNullForSQL() & "(c.authorised,0)=0 and " &
                              GetIsNullForSQL() & "(c.crdr,0) = 2"

                Case EnumClass.AuthoIDEnum.BullionPurchase
                    ' A bullion type of 1 is shown as Gold and any other value as Silver.
                    strQuery = "select auto,TrndAte,DPID as ClientDPId,ClientId as sclientid,PurchaseDate,case when c.type = 1 then'Gold' else 'Silver' end as Type, " &
                                "c.Quantity, u.AlphaCode as Opr from BullionTrans c,users u where c.entryopr= u.code and " &
                                GetIsNullForSQL() & "(c.authorised,0)=0 and " &
                                GetIsNullForSQL() & "(c.crdr,0) = 1"

                Case EnumClass.AuthoIDEnum.BullionSale
                    strQuery = "select auto,TrndAte,DPID as ClientDPId,ClientId as sclientid,PurchaseDate,case when c.type = 1 then'Gold' else 'Silver' end as Type, " &
                               "c.Quantity, u.AlphaCode as Opr from BullionTrans c,users u where c.entryopr= u.code and " &
                               GetIsNullForSQL() & "(c.authorised,0)=0 and " &
                               GetIsNullForSQL() & "(c.crdr,0) = 2"
                Case EnumClass.AuthoIDEnum.PMPurchaseAutho
                    ' One row per portfolio, date and operator with the suggested amounts summed.
                    ' Sell 0 is purchase and Sell 1 is sale.
                    strQuery = "select a.PMID, a.TrnDate, Sum(Suggested) as Suggested, u.Alphacode Operator, a.Operator as Opr from PMTransaction a left outer join users u on a.operator = u.code " &
                               " where " & GetIsNullForSQL() & "(a.authorised,0) = 0 and " &
                               GetIsNullForSQL() & "(a.Sell,0) = 0 group by a.PMID, a.Trndate, u.Alphacode, a.operator"
                Case EnumClass.AuthoIDEnum.PMSaleAutho
                    strQuery = "select a.PMID, a.TrnDate, Sum(Suggested) as Suggested, u.Alphacode Operator, a.Operator as Opr from PMTransaction a left outer join users u on a.operator = u.code " &
                               " where " & GetIsNullForSQL() & "(a.authorised,0) = 0 and " &
                               GetIsNullForSQL() & "(a.Sell,0) = 1 group by a.PMID, a.Trndate, u.Alphacode, a.operator"
                Case EnumClass.AuthoIDEnum.CustomerSubsidy

                    ' vbTab only separates SQL tokens here. It adds no value to the query.
                    strQuery = "select s.acno  as ACNo,m.Name , h.Schemename , s.Amount, u.alphacode as Operator from subsidydetails s, SubsidySchemes h, accounts m ,users u" & vbTab &
                        "Where s.BranchCode = " & BranchID & "  and  m.acno = s.acno and u.code = s.operator " & vbTab & "and s.subsidyscheme = h.code and " &
                        GetIsNullForSQL() & "(s.Status,0) = 1 And " &
                        GetIsNullForSQL() & "(s.Authorised,0) = 0"

                Case EnumClass.AuthoIDEnum.SubsidyReceive

                    ' Receipts need the subsidy itself authorised (1) and the receipt pending (0
                    ' or null). There is no branch condition.
                    strQuery = "Select s.acno ,r.srno ," & vbTab & "h.Schemename ,s.Amount as SubsidyAmount , r.RecAmount as ReceiveAmount, u.alphacode as Operator  " &
                                "from subsidydetails s, SubsidySchemes h, AccountMaster M, SubsidyRecDetails R ,users u " &
                                " Where m.acno = s.acno And s.subsidyscheme = h.Code And u.code = r.operator And m.acno = r.acno and " &
                                GetIsNullForSQL() & "(s.Authorised,0) = 1 and " &
                                GetIsNullForSQL() & "(r.Authorised,0) = 0"
                ' AcType is the part of the old account number before the first '-'. Example:
                ' "12-3456" gives "12". An old number with no '-' makes the SUBSTRING length -1,
                ' which SQL Server rejects with an error.
                Case EnumClass.AuthoIDEnum.CFATransfer
                    ' Takes non-borrowing CFA transactions, with IsBorrowingTrn 0 or null, at this
                    ' branch. An account with no accountmapping row drops out, because the mapping
                    ' is inner-joined.
                    strQuery = "select Trnauto,TrnDate,c.Acno,a.name,c.TrnAmount,u.AlphaCode as Opr," &
                                "case when c.crdr >3 then 'Debit' else 'Credit' end as CRDR " &
                                ",substring(oldacno,1,charindex('-',oldacno)-1) as AcType " &
                               "from CFATransactions c,accounts a,users u,accountmapping m  where a.acno = c.acno and " &
                               "m.acno = c.acno  and c.opr = u.code and " &
                               GetIsNullForSQL() & "(c.authorised,0)=0 and " &
                               GetIsNullForSQL() & "(c.status,0) =0 and " &
                               GetIsNullForSQL() & "(IsBorrowingTrn,0) = 0 and c.branchcode = " & BranchID
                Case EnumClass.AuthoIDEnum.CFAOBTTransfer
                    ' When acno is 0 or null, the borrower account is used for display and for
                    ' both joins.
                    strQuery = "select Trnauto,TrnDate," &
                                "case when " & GetIsNullForSQL() & "(c.Acno,0)= 0 then c.borroweracno " &
                                " else C.Acno end as AcNo,a.name,c.TrnAmount,u.AlphaCode as Opr," &
                                "case when c.crdr >3 then 'Debit' else 'Credit' end as CRDR ,substring(oldacno,1,charindex('-',oldacno)-1) as AcType " &
                                "from CFATransactions c,accounts a,users u,accountmapping m  where " &
                                " a.acno = case when " & GetIsNullForSQL() & "(c.acno,0)= 0 then c.borroweracno  else c.acno end " &
                                "and m.acno =  case when isnull(c.acno,0)= 0 then c.borroweracno  else c.acno end " &
                                "and c.opr = u.code and " &
                                GetIsNullForSQL() & "(c.authorised,0)=0 and " &
                                GetIsNullForSQL() & "(c.status,0) =0 and " &
                                GetIsNullForSQL() & "(IsBorrowingTrn,0) = 1 and c.branchcode = " & BranchID


                Case EnumClass.AuthoIDEnum.CustomerFreeze, EnumClass.AuthoIDEnum.CustomerFreezeAuth
                    ' The left join keeps freeze rows whose operator has no users row. The branch
                    ' filter is on the customer's branch, not the freeze row's.
                    strQuery = "select f.Auto,f.CustNo,c.name,f.workingdate,f.reason,f.entrynode,u.AlphaCode,f.operator" & _
                               " from Customer C,CustomerFreez f left outer join users u on f.operator = u.code " & _
                               " where f.CustNo = c.Code and " & GetIsNullForSQL() & "(f.authorised,0)=0 and c.branchcode = " & BranchID
                    ' IsFreez 1 marks a pending freeze and 0 a pending unfreeze.
                    If AuthoId = EnumClass.AuthoIDEnum.CustomerFreeze Then
                        strQuery = strQuery & " and " & GetIsNullForSQL() & "(f.IsFreez,0)=1"
                    Else
                        strQuery = strQuery & " and " & GetIsNullForSQL() & "(f.IsFreez,0)=0"
                    End If

                Case EnumClass.AuthoIDEnum.ECSMastRegisterAutho
                    ' Register, deregister and reregister each pick their own status and
                    ' authorised pair on EcsMandate.
                    strQuery = "select Auto,Acno,LimitAmount as Amount,Opr from EcsMandate Where BranchCode = " & BranchID & " and " &
                                GetIsNullForSQL() & "(status,0)=9 and " &
                                GetIsNullForSQL() & "(DelAuthorised,0) = 1 order by auto "
                Case EnumClass.AuthoIDEnum.ECSMastDeregisterAuth
                    strQuery = "select Auto,Acno,LimitAmount as Amount,Opr from EcsMandate Where BranchCode = " & BranchID & " and " &
                                GetIsNullForSQL() & "(status,0)=7 and " &
                                GetIsNullForSQL() & "(Authorised,0) = 2 order by auto "
                Case EnumClass.AuthoIDEnum.ECSMastReregisterAuth
                    strQuery = "select Auto,Acno,LimitAmount as Amount,Opr from EcsMandate Where BranchCode = " & BranchID & " and " &
                                GetIsNullForSQL() & "(status,0)=8 and " &
                                GetIsNullForSQL() & "(Authorised,0) = 2 order by auto "
                Case EnumClass.AuthoIDEnum.EmailStatementAutho
                    ' Branch 9999 lists every account. Other branches filter on the account's
                    ' branch. Any nonzero authorised value counts as pending.
                    If BranchID <> 9999 Then
                        strQuery = "select s.Acno,a.Name,a.CustomerNumber as CustId,u.alphacode from StatementByEmail s, accounts a,users u  where " &
                                 GetIsNullForSQL() & "(s.authorised ,0) <> 0 and a.acno=s.acno and s.oprator=u.code and  a.BranchCode = " & BranchID
                    Else
                        strQuery = "select s.Acno,a.Name,a.CustomerNumber as CustId,u.alphacode from StatementByEmail s, accounts a,users u  where " &
                         GetIsNullForSQL() & "(s.authorised ,0) <> 0 and a.acno=s.acno and s.oprator=u.code "
                    End If
                Case EnumClass.AuthoIDEnum.ECS_IW
                    ' Inward ECS client rows wait at status 0 or null with a nonzero authorised
                    ' flag.
                    strQuery = "select Auto,Acno,UserNumber ,Operator as Opr from ECSClientMaster Where BranchCode = " & BranchID & " and " &
                                GetIsNullForSQL() & "(status,0)=0 and " &
                                GetIsNullForSQL() & "(authorised,0) <> 0 order by auto"
                Case EnumClass.AuthoIDEnum.UserPasswordResetAuthoHO
                    ' Reset requests show the user's name from users and the entry operator's
                    ' alphacode from a per-row lookup on EntryOperatorId.
                    strQuery = "select usp.uauto,usp.code,usp.alphacode,u.name,(select alphacode from users where code=USP.EntryOperatorId) EntryBy," & _
                                "USP.Entrydate,b.name as brname,b.code as brcode from PasswordResetDetail USP ,users U"
                    ' A reset is pending while status is 0, no approving node is recorded and the
                    ' approval date is null.
                    strQuery = strQuery & ",branchmaster b where USP.Code = U.Code and  u.branchcode=b.code and " &
                                GetIsNullForSQL() & "(usp.Status,0) = 0 And " &
                                GetIsNullForSQL() & "(usp.authonode,0) = 0 and usp.authodate is null "


                    If BranchID <> 9999 Then
                        strQuery = strQuery & " and usp.branchcode = " & BranchID
                    End If
                    strQuery = strQuery & " order by u.code "
            End Select

            ' UseSignServer returns True only for the OpenDataTable call that follows. The Finally
            ' block resets the flag even on error, so later calls on this instance use the
            ' default.
            If AuthoId = EnumClass.AuthoIDEnum.SignatureCorrectionHO Then
                blnUseSignServer = True
            End If

            ' For this list on AgricultureDevBank, rows whose ReasonCode holds several codes come
            ' back once per matched rejection reason. The loop below folds them into one row per
            ' ReasonAuto. Rows whose ReasonCode has no comma are left as fetched.
            If AuthoId = EnumClass.AuthoIDEnum.CustomerCorrectionSiBiAutho AndAlso BankNature = EnumClass.BankNatureEnum.AgricultureDevBank Then

                ' The query runs with an empty table name. The result replaces the branch record
                ' in dtBranch, which is no longer needed at this point.
                dtBranch = OpenDataTable(strQuery, "", True)

                ''Select ReasonAuto to group data in Datatable with different column name
                Dim dr1() As DataRow = dtBranch.Select("ReasonCode like '%,%'", "ReasonAuto,ReasonCode1")

                ' The Select above filters to rows whose ReasonCode contains a comma and sorts
                ' them by ReasonAuto, then master code, so all rows of one ReasonAuto sit next to
                ' each other. The loop relies on that order.
                Dim iReasonAuto As String = ""

                ' When a row has the same ReasonAuto as the one before it, it takes the earlier
                ' description in front of its own and the earlier row is deleted. The last row of
                ' each group ends up with all descriptions. Example: three rows "3 X", "7 Y", "9
                ' Z" for one ReasonAuto leave a single row reading "3 X; 7 Y; 9 Z".
                For i As Integer = 0 To dr1.Length - 1
                    If dr1(i)("ReasonAuto").ToString = iReasonAuto Then
                        ' The earlier row is read before it is deleted. A deleted DataRow cannot
                        ' be read afterwards, so these two steps must keep this order.
                        dr1(i)("RejectionDesc") = dr1(i - 1)("RejectionDesc").ToString & "; " & dr1(i)("RejectionDesc").ToString
                        dr1(i - 1).Delete()
                    End If
                    ' iReasonAuto is updated after any merge, so it holds the ReasonAuto of the
                    ' row just visited, whether that row was kept or merged into the next.
                    iReasonAuto = dr1(i)("ReasonAuto").ToString
                Next
                ' AcceptChanges removes the rows marked deleted, so the caller never sees the
                ' merged-away rows.
                dtBranch.AcceptChanges()
                ' This result is returned with an empty table name, unlike the other lists, which
                ' are named after TableName.
                Return dtBranch

            Else
                ' Every other list returns the fetched rows unchanged, including this same
                ' rejection list for banks other than AgricultureDevBank.
                Return OpenDataTable(strQuery, TableName, True)

            End If


        Catch exp As Exception
            ' Any failure is rethrown through LANVOVEXError tagged with the method name. The Finally
            ' block still clears the sign-server flag.
            Throw LANVOVEXError(exp, "GetList", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try

    End Function

    ''' <summary>
    ''' Counts pending entries made at this branch, and pending entries on this branch's accounts
    ''' made elsewhere. A count query always returns one row, and an empty value reads as 0.
    ''' </summary>
    Public Sub GetUnAuthoNoOfRecords(ByVal iBranchCode As Integer, ByRef OwnBranchRecords As Integer, ByRef OtherBranchRecords As Integer)
        Dim dtQuery As New DataTable
        Dim strQuery As String
        ' Both outputs are reset to 0 first, so if a query fails, any count not yet read stays 0
        ' when the exception is rethrown.
        OwnBranchRecords = 0
        OtherBranchRecords = 0
        Try

            ' The own-branch count takes every authotrnlist row whose branchcode is this branch,
            ' whatever account it posts to.
            strQuery = "select count(*) from authotrnlist where branchcode = " & iBranchCode
            dtQuery = OpenDataTable(strQuery, TableName, True)

            If dtQuery.Rows.Count <> 0 Then
                OwnBranchRecords = Val(dtQuery.Rows(0)(0) & "")
            End If

            dtQuery = Nothing
            dtQuery = New DataTable
            ' Account numbers are taken to be the branch code followed by nine digits. Example:
            ' branch 12 covers 12000000000 to 12999999999.
            strQuery = "select count(*) from authotrnlist where acno between " & iBranchCode & "000000000 and " & iBranchCode & "999999999 and branchcode <> " & iBranchCode
            dtQuery = OpenDataTable(strQuery, TableName, True)

            If dtQuery.Rows.Count <> 0 Then
                OtherBranchRecords = Val(dtQuery.Rows(0)(0) & "")
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName, True)
        Finally
            dtQuery = Nothing
        End Try

    End Sub
    ' 'ooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function GetListForDebitClearingGlobalAutho(ByVal BranchID As Integer, Optional ByRef iNodeId As Object = Nothing, Optional ByRef RecordNo As Object = Nothing, Optional ByRef iClgType As Object = Nothing, Optional ByVal strUserCurrency As String = "", Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dtQuery As DataTable
        Dim dtBranch As New DataTable
        Dim dBranchMaster As New dBranchMaster
        Dim strQuery As String = ""
        Dim strSectionWise As String = ""
        Dim iDepartmentCode As Integer
        Try

            ' Same branch lookup and department rule as GetList, but this method ignores
            ' blnSectionWise. Only department-wise approval restricts the list by operator.
            dtBranch = dBranchMaster.GetRecord(BranchID)
            If Not IsDBNull(dtBranch.Rows(0)("UserDeptWiseAutho")) AndAlso dtBranch.Rows(0)("UserDeptWiseAutho") = 1 Then
                iDepartmentCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & CStr(pSpr), True)
                If iDepartmentCode > 0 Then
                    strSectionWise = " and u.userdeptcode=" & iDepartmentCode & " "
                Else
                    ' As in GetList, a supervisor with no department gets a table with no columns
                    ' and no rows.
                    dtQuery = New DataTable
                    Return dtQuery
                End If
            End If

            ' Lists crdr 5 authotrnlist entries with no deposit number, like the TransferCheques
            ' list, but matched on al.branchcode, without balance columns and without the
            ' voucher-source split. Columns start with tdbatchnumber, then recno.
            strQuery = "select al.tdbatchnumber,al.recno,al.acno,al.name,al.trntype,al.chequenumber," &
                       "al.amount,al.crdr,al.opr,al.entrynode,al.type,al.vouchertype, " &
                       "al.vouchertakenfrom," &
                       "al.accurrency,al.operator,al.currencycode,al.currencyrate," &
                       "al.currencyamount from authotrnlist al left outer join users u on al.operator = u.code " &
                       "where al.branchcode = " & BranchID & strSectionWise


            strQuery = strQuery & "  and (al.depositnumber=0 or al.depositnumber is null) and al.crdr = " & 5 &
                                        " and al.vouchertakenfrom<>" & 19 & " and al.vouchertakenfrom<>" & 13
            ' A record or node value that is Nothing, non-numeric, or below 1 adds no filter.
            If Not IsNothing(RecordNo) Then
                If Val(RecordNo) > 0 Then
                    strQuery = strQuery & " and al.recno=" & Val(RecordNo)
                End If
            End If

            If Not IsNothing(iNodeId) Then
                If Val(iNodeId) > 0 Then
                    strQuery = strQuery & " and entrynode=" & Val(iNodeId)
                End If
            End If

            ' Voucher types 156 and 51 are excluded as in the GetList transfer lists, and rows are
            ' sorted by record number.
            strQuery = strQuery & "  and vouchertype <> " & 156 &
            " and vouchertype <> " & 51 &
            " order by al.recno"

            dtQuery = OpenDataTable(strQuery, "", True)
            Return dtQuery
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForDebitClearingGlobalAutho", gModuleName, True)
        End Try


    End Function
    ' 'oooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function GetUnAuthoListForMultipleSlipClg(ByVal branchID As Integer) As DataTable
        Dim sb As New Text.StringBuilder
        Try
            ' One row per posted slip batch, with its declared cheque count and slip amount beside
            ' the count and sum of its still-pending cheques. Example: a slip declared for 3
            ' cheques with 2 pending shows TotalCheques 3 and EnteredCheques 2.
            sb.Append(" SELECT a.branchcode,a.BatchAuto,a.AcNo,b.Name AS AcName,a.trndate,u.alphacode,a.TotalCheques,a.SlipAmount,Count(*) AS EnteredCheques,SUM(a.Amount) AS EnteredAmount ,sum(ct.ctsauto) AS ctsAuto ")
            ' The inner join drops slips with no pending cheque left.
            sb.Append(" FROM ClearingSlipBooking a inner join clearingtransactions ct on ct.branchcode=a.branchcode ")
            ' The ON clause carries the pending test, so only unauthorised cheques with status 0
            ' or null count toward EnteredCheques and EnteredAmount.
            sb.Append(" and ct.trndate=a.trndate and ct.auto=a.clgauto and ct.acno=a.acno and " & GetIsNullForSQL() & "(ct.status,0)=0 and ct.authorised=0,Accounts b,users u ")
            ' Only slips with IsPosted 1 qualify. u joins to each cheque's operator, so a batch
            ' whose cheques were entered by different operators splits into one row per alphacode.
            sb.Append(" WHERE " & GetIsNullForSQL() & "(a.IsPosted,0)=1 AND a.BranchCode=" & branchID & " AND a.AcNo=b.AcNo and ct.Operator = u.code ")
            sb.Append(" Group By a.branchcode,a.BatchAuto,a.AcNo,b.Name,a.trndate,u.alphacode,a.TotalCheques,a.SlipAmount ")
            sb.Append(" ORDER BY a.BatchAuto ")
            Return OpenDataTable(sb.ToString, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetUnAuthoListForMultipleSlipClg", gModuleName, True)
        Finally
            sb = Nothing
        End Try
    End Function
    ' 'oooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function getListForTrnApproved(ByVal intBranchcode As Integer, Optional ByVal strCurrencyCode As String = "", Optional ByVal intDualBrAuthocode As Integer = 0, Optional ByVal intPassinglevel As Integer = 0) As DataTable
        ' dBankParameters answers whether dual approval is on. The transaction list is built only
        ' when IsDualAuthoReq returns 1.
        Dim dataB As New dBankParameters
        Dim strSelectQuery As String
        Try
            ' When dual approval is not required, a query that can return no rows still hands the
            ' caller a table with Classification's columns.
            If dataB.IsDualAuthoReq() = 1 Then
                ' Only transactions whose currency amount reaches the view's compareamount are
                ' listed.
                strSelectQuery = "select v.*,a.Name,v.branchcode as TrnBranchID From vTrnApproval v inner join accounts a " & _
                                 " on a.Acno =v.Acno " & _
                                " inner join BranchMaster b on v.TransactionCode =b.Code where CurrencyAmount >= compareamount "

                ' A branch code of 0 or below lists every branch in the group.
                If intBranchcode > 0 Then
                    ' The branch filter compares v.TransactionCode, while the group condition
                    ' below tests v.branchcode.
                    strSelectQuery = strSelectQuery & " and v.TransactionCode =" & intBranchcode
                End If

                ' A blank or all-space currency means every currency. Quotes in the value are
                ' doubled so it stays inside the literal.
                If strCurrencyCode.Trim <> "" Then
                    strSelectQuery = strSelectQuery & " and v.currencycode ='" & strCurrencyCode.Replace("'", "''") & "'"
                End If

                ' The branch must belong to the dual-approval group intDualBrAuthocode. The
                ' default 0 therefore selects branches whose dualauthobrcode is 0.
                strSelectQuery = strSelectQuery & " and " & GetIsNullForSQL() & "(v.SystemGenerated,0) =0 " & _
                        " and VoucherTakenFrom <> 1038" & _
                        " and v.branchcode in(select code from BranchMaster  where dualauthobrcode= " & intDualBrAuthocode & ")"
                ' The backdated rows are appended by position after v.*, so their column list must
                ' follow the column order of vTrnApproval, followed by name and TrnBranchID. A
                ' column added to the view shifts this union.
                If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "PB" Then
                    ' The backdated part applies none of the branch, group, system-generated or
                    ' compareamount conditions, only the optional currency test. Every row reports
                    ' 9999 as TrnBranchID. UNION ALL keeps rows that also match the first part.
                    strSelectQuery = strSelectQuery & "union all select autono as auto,trndate,b.debitacno, a.currencycode,b.amount,b.branchcode,b.branchcode as transactioncode," &
                                    "b.amount as currencyamount,0 as crdr , b.entryopr as operator,b.EntryNode as entrynode,1 as currencyrate," &
                                    "1 as vouchertype,1058 as vouchertakenfrom,b.ScrollId,0 as systemgenerated, " &
                                    " 0 as copareamount,0 as cashierauto,a.name,9999 as trnbranchid from BackDatedTrans b inner join accounts a" &
                                    " on b.DebitAcNo =a.acno  and " & GetIsNullForSQL() & "(b.authorised,0) =0  and " & _
                                     GetIsNullForSQL() & "(IsApproved,0)=0 "
                    If strCurrencyCode.Trim <> "" Then
                        strSelectQuery = strSelectQuery & " and a.currencycode ='" & strCurrencyCode.Replace("'", "''") & "'"
                    End If

                End If

            Else
                strSelectQuery = "Select * From Classification  where 1=2 "

            End If

            Return OpenDataTable(strSelectQuery, "", True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "getListForTrnApproved", gModuleName, True)
        Finally
            dataB = New dBankParameters
        End Try

    End Function
    ' 'ooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function getlistForGLEntryApproved(Optional ByVal intBranchcode As Integer = 0) As DataTable
        Dim strQuery As String
        Try
            ' One row per scroll of pending, user-made debits on account types 1 and 2. A scroll
            ' is listed when its approval row is missing or still at status 0.
            strQuery = " select  MIN(transactioncode) as  TrnBranchID,d.scrollid, SUM(Amount) as  DebitGLPLAmount,  min(operator) as OPR ,min(Entrynode) as EntryNode " &
                      " from  dailytransactions d  left outer join  TrnApprovalFORGLPL t on d.ScrollID = t.ScrollId   " &
                       "where ISNULL(t.Status,0)=0 and actype in(1,2)  and CrDr =6 " & _
                       " and d.Status = 0 And Authorised = 0 and isnull(SystemGenerated,0) =0 and ISNULL(fundstrf,0)=0   "

            ' 0 or below lists every branch.
            If intBranchcode > 0 Then
                ' The branch filter uses transactioncode, the same column the first output reports
                ' as TrnBranchID.
                strQuery = strQuery & " and transactioncode =  " & intBranchcode
            End If

            ' Grouping is by scroll alone. Branch, operator and node come from MIN, so a scroll
            ' spanning several values reports the smallest of each.
            strQuery = strQuery & "  group by d.scrollid "

            Return OpenDataTable(strQuery, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "getlistForGLEntryApproved", gModuleName, True)
        End Try
    End Function

    ' ooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function GetJPSTOPELAcs(ByVal intBranchcode As Integer) As DataTable
        Dim strQuery As String
        Try
            ' Reason 1 is shown as Minor To Major and any other value as Excess Withdrawal. A
            ' branch code of 0 lists every branch.
            strQuery = " select Auto,JPSAcNo as AcNo,a.Name,JPSBalance as Balance,case reason when 1 then 'Minor To Major' else 'Excess Withdrawal' end as Reason,u.alphacode,m.opr" &
                       " from MHCJPSTOPEL m,accounts a,users u where m.jpsacno =a.acno and m.opr=u.code and " & GetIsNullForSQL() & "(m.authorised,0) = 0 "

            If intBranchcode <> 0 Then
                ' The branch test is on the account's branch in accounts, not on the MHCJPSTOPEL
                ' row. Rows come back in entry order by auto.
                strQuery = strQuery & " and a.branchcode =  " & intBranchcode
            End If
            strQuery = strQuery & " order by auto "


            Return OpenDataTable(strQuery, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetJPSTOPELAcs", gModuleName, True)
        End Try

    End Function
    ' 'oooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function getlistforlimitApproval(ByVal intbranchcode As Integer) As DataTable
        Dim strQuery As String
        Try
            ' Only status 1 approvals are listed. A branch code of 0 lists every branch.
            strQuery = "select la.acno,a.name ,la.limitnumber,la.amount,la.currencycode,la.entryopr" &
                        " from LimitApproval la inner join  limitaccount l on la.acno =l.acno and l.limitnumber =la.limitnumber " & _
                        " inner join accounts a on a.acno =l.acno where la.status =1 "
            If intbranchcode <> 0 Then
                ' The filter is on the limit's branch. A limit approval without a matching
                ' limitaccount or accounts row is dropped by the inner joins.
                strQuery = strQuery & " and l.branchcode = " & intbranchcode
            End If

            Return OpenDataTable(strQuery, "", True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "getlistforlimitApproval", gModuleName, True)
        End Try



    End Function
    ' 'ooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function GetListForStaffsalaryApproval(ByVal intBranchCode As Integer) As DataTable
        Dim strQuery As String
        Dim strNull As String
        ' Resolved once, so the long query below can splice the provider's null function many
        ' times.
        strNull = GetIsNullForSQL()
        Try

            ' A salary file is listed when any pending line exceeds its branch transfer limit.
            ' Same-branch lines use DebitTransfer and CreditTransfer, and other-branch lines use
            ' the ib limits. Example: a 60000 credit against a 50000 limit lists the file.
            strQuery = "select S.branchcode,FileName as FName,max(" & strNull & "(ModuleType,0)) as ModuleType" & _
                       ",SUM(S.Salary) as TotalAmount,max(S.Operator) as OprId,Max(S.TrnDate) as TrnDate,UOpr.Alphacode" & _
                       ",max(S.DebitAcNo) as DebitAc" & _
                       " from StaffSalary s left outer join StaffsalaryApproval ap on UPPER(s.FileName)=UPPER(ap.SalaryFileName) " & _
                        "left outer join users UOpr on s.Operator=UOpr.code " & _
                        " where s.salary > 0 and " & strNull & "(s.Authorised,0) = 0 And " & strNull & "(s.Status,0) <> 9 and " & _
                         strNull & "(ap.status,0) = 0 " & _
                        "and s.FileName in " & _
                         "  (   " & _
                            "select s1.filename from staffsalary s1, branchtrnlimit  t, Accounts a " & _
                            "   where a.CurrencyCode = t.currencycode and a.BranchCode=t.branchcode and s1.accountno=a.acno " & _
                            "  and " & strNull & "(s1.Authorised,0) = 0 And " & strNull & "(s1.Status,0) <> 9 " & _
                            "   and ((s1.salary < 0 and abs(s1.salary) > t.DebitTransfer) or (s1.salary > 0 and s1.salary > t.CreditTransfer)) " & _
                            "  and s1.branchcode=s.branchcode " & _
                            "   Union " & _
                            "   select s1.filename from staffsalary s1, branchtrnlimit  t, Accounts a " & _
                            "   where a.CurrencyCode = t.currencycode and a.BranchCode=t.branchcode and s1.accountno=a.acno " & _
                            "  and " & strNull & "(s1.Authorised,0) = 0 And " & strNull & "(s1.Status,0) <> 9 " & _
                            "   and ((s1.salary < 0 and abs(s1.salary) > t.ibDebitTransfer) or (s1.salary > 0 and s1.salary > t.ibCreditTransfer)) " & _
                            "  and s1.branchcode<>s.branchcode " & _
                            "   group by filename " & _
                            "  )"

            ' The outer query sums only positive salary lines into TotalAmount, although the limit
            ' subquery also tests negative lines against the debit limits. The limits come from
            ' branchtrnlimit for each account's branch and currency. The file name is matched to
            ' StaffsalaryApproval case-insensitively, and a file with no approval row counts as
            ' status 0.
            strQuery = strQuery & " and s.branchcode =" & intBranchCode

            ' One row per file, branch and operator alphacode, so a file keyed in by two operators
            ' gives two rows. ModuleType, OprId, TrnDate and DebitAc are maxima within each group.
            strQuery = strQuery & " group by S.FileName,s.branchcode,UOpr.Alphacode"

            Return OpenDataTable(strQuery, "", True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForStaffsalaryApproval", gModuleName, True)
        End Try
    End Function
    ' 'ooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooooo
    Public Function GetListForerminalsAutho(ByVal intBranchCode As Integer) As DataTable ' for terminals Authorisation
        Dim strQuery As String
        Dim strNull As String
        strNull = GetIsNullForSQL()
        Try

            ' Returns every terminals column plus the attaching operator's alphacode. The left
            ' join keeps terminals whose AttachedBy has no users row.
            strQuery = "select t.*,u.Alphacode from terminals t left outer join users u on  t.AttachedBy = u.code " & _
                    "where t.authorised =0 "

            ' Branch 9999, or a code of 0 or below, lists terminals of every branch.
            If intBranchCode <> 9999 AndAlso intBranchCode > 0 Then
                strQuery = strQuery & " and branchcode = " & intBranchCode
            End If

            Return OpenDataTable(strQuery, "", True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForerminalsAutho", gModuleName, True)
        End Try
    End Function


End Class
