' Builds customer SMS and e-mail alerts for the posted rows of one transfer batch and hands them
' to the alert store in one call. It loads the batch's rows from ordinary and term-deposit
' accounts, together with balance and contact details. For each row it picks an alert code and
' decides whether to send, using account-level alert parameters first and account-type parameters
' as a fallback. For each row that passes, it adds a message row to a table obtained from dAlerts.
' The message comes from the customer alert template when one exists and from a built-in text
' otherwise. The table is written through dAlerts only when at least one alert was produced, and
' every local table is released in Finally whatever the outcome.
Imports System.Configuration
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns True when alerts are switched off, when the batch has no qualifying rows, when no
    ''' alert qualifies, or when an exception is caught; otherwise it returns the result of
    ''' dAlerts.InsertUpdateRecord. mAuthoNode and mSupervisor are stamped on each alert row as
    ''' NodeID and UserID.
    ''' </summary>
    Public Function MarkAlertsFromTransferBatch(ByVal iBranchCode As Integer, ByVal iBatchID As Integer, ByVal mAuthoNode As Long, ByVal mSupervisor As Long) As Boolean
        Const RoutineName As String = "MarkAlertsFromTransferBatch"
        Dim dt, PrimaryTdAlertDT, CustAlertParameterDT, FInalAlertDT, AcTypeTd As DataTable
        Dim dr As DataRow, drAcTypeAlertCount() As DataRow
        Dim numberofAlerts As Short, blnAlertsPresent As Boolean
        Dim TransactorCode As Short
        Dim alertDispatcher As dAlerts
        Dim bankParams As dBankParameters
        Dim strMessage As New System.Text.StringBuilder
        ' Holds "AcNo-DepositNumber" keys for deposits already folded into a single net alert, so
        ' later rows of the same deposit are skipped.
        Dim PrimaryAccountIDs As ArrayList
        PrimaryAccountIDs = New ArrayList
        ' The institution type is read once and checked per row to force e-mail alerts for
        ' corporate institutions.
        TransactorCode = getBankNature()

        Try
            ' Defaults to True, so every early exit below reports success unless
            ' InsertUpdateRecord later returns something else.
            MarkAlertsFromTransferBatch = True

            ' A missing or empty "stopalert" setting gives Val 0 and alerts run; only a value of 1
            ' turns the whole routine into a no-op.
            If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                Return True
            End If

            Dim strQuery As String
            Dim decAmount As Decimal
            ' Both dialects build the same two-part UNION ALL. The NVL/rownum and isnull/Top 1
            ' forms differ only in syntax. The first column is an unnamed balance expression, so
            ' later code reads it by ordinal 0 and not by name.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' First half covers accounts in accountmaster. The balance is clear balance less
                ' frozen amount. depositnumber is forced to 0 and the deposit-only columns to
                ' null, so the columns line up with the deposit half. Only rows of this batch
                ' (scrollid) with status 0 and type below 27 are taken, and accounts with basetype
                ' 1 are left out.
                strQuery = "select NVL(am.clearbalance,0)-nvl(am.freezingamount,0)" & _
                    " ,a.customernumber,a.currencycode,d.crdr,d.amount,d.acno,d.trndate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,d.particulars, " & _
                    " (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and NVL(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                    " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and NVL(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId," & _
                    "d.vouchertype,cast(0 as Number(3)) as depositnumber,d.type,d.vouchertakenfrom,d.chequenumber,null as ReceiptNumber,d.auto as DailyAuto,d.tdbatchnumber,null as DepositAmount,null as MaturityDate,null as MaturityAmount " & _
                    " from accounts a,accountmaster am,dailytransactions d,Customer Cu " & _
                    " where a.customernumber=cu.code and a.acno = am.acno And a.basetype <> 1 " & _
                    " and d.acno=a.acno and d.actype=a.actype " & _
                    " and d.scrollid =  " & iBatchID & " and d.status = 0 and d.type < 27"

                ' UNION ALL keeps every transaction row, so several rows of one deposit can appear
                ' and are merged later in the loop.
                strQuery = strQuery & " Union All "

                ' Second half covers term deposits. It joins Depositmaster on both account and
                ' deposit number. The balance column here is deposit amount less part withdrawals.
                ' It also supplies the receipt, deposit amount, maturity date and maturity amount
                ' used in the message tokens.
                strQuery = strQuery & " select nvl(am.depositamount,0) - nvl(am.partwithdrawal,0) as clearbalance" & _
                    " ,a.customernumber,a.currencycode,d.crdr,d.amount,d.acno,d.trndate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,d.particulars, " & _
                    " (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and NVL(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                    " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and NVL(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId," & _
                    "d.vouchertype,am.depositnumber,d.type,d.vouchertakenfrom,d.chequenumber,am.ReceiptNumber,d.auto as DailyAuto,d.tdbatchnumber,am.DepositAmount,am.MaturityDate,am.MaturityAmount " & _
                    " from accounts a,Depositmaster am,dailytransactions d,Customer Cu " & _
                    " where a.customernumber=cu.code and a.acno = am.acno and am.depositnumber = d.depositnumber And a.basetype <> 1 " & _
                    " and d.acno=a.acno and d.actype=a.actype " & _
                    " and d.scrollid =  " & iBatchID & " and d.status = 0 and d.type < 27"
            Else
                ' The cell-number and provider subqueries each pick one row where the cell number
                ' is non-blank and the provider id is positive. A customer with no such row gets
                ' nulls, which later switches off the mobile channel.
                strQuery = "select isnull(am.clearbalance,0)-isnull(am.freezingamount,0),a.customernumber,a.currencycode,d.crdr," + _
                            "d.amount,d.acno,d.trndate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,d.particulars, " & _
                    " CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code" & _
                    " and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 ), " & _
                    " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code" & _
                    " and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 )," & _
                    "d.vouchertype,cast(0 as smallint) as depositnumber,d.type,d.vouchertakenfrom,d.chequenumber,null as ReceiptNumber,d.auto as DailyAuto,d.tdbatchnumber,null as DepositAmount,null as MaturityDate,null as MaturityAmount " & _
                    " from accounts a,accountmaster am,dailytransactions d,Customer Cu " & _
                    " where a.customernumber=cu.code and a.acno=am.acno and a.basetype<>1 " & _
                    " and d.acno=a.acno and d.actype=a.actype " & _
                    " and d.scrollid = " & iBatchID & " and d.status = 0 and d.type < 27"

                strQuery = strQuery & " Union All "

                strQuery = strQuery & " select isnull(am.depositamount,0) - isnull(am.partwithdrawal,0) as clearbalance " & _
                  " ,a.customernumber,a.currencycode,d.crdr,d.amount,d.acno,d.trndate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,d.particulars, " & _
                  " CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code" & _
                  " and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 ), " & _
                  " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code" & _
                  " and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 )," & _
                  "d.vouchertype,am.depositnumber,d.type,d.vouchertakenfrom,d.chequenumber,am.ReceiptNumber,d.auto as DailyAuto,d.tdbatchnumber,am.DepositAmount,am.MaturityDate,am.MaturityAmount " & _
                  " from accounts a,Depositmaster am,dailytransactions d,Customer Cu " & _
                  " where a.customernumber=cu.code and a.acno=am.acno and am.depositnumber = d.depositnumber " & _
                  " and a.basetype<>1 " & _
                  " and d.acno=a.acno and d.actype=a.actype " & _
                  " and d.scrollid = " & iBatchID & " and d.status = 0 and d.type < 27"
            End If

            ' The third argument to OpenDataTable is passed as True here and in every other
            ' OpenDataTable call in this routine.
            dt = OpenDataTable(strQuery, , True)
            ' An empty or missing result means there is nothing to alert on, which counts as
            ' success.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return True

            ' Loads the account-type alert parameters for exactly the alert codes the
            ' classification below can produce, once for the whole batch, so each row only needs
            ' an in-memory Select.
            AcTypeTd = OpenDataTable(dbHelper.GetSelectQuery("AcTypeAlertParameters") & " where ( AlertCode=" & AlertType.bonaFideRefund & " or AlertCode=" & AlertType.ChargesDebited & " or AlertCode=" & AlertType.PayNSaveCash & " or AlertCode=" & AlertType.SBInterestCredited & " or AlertCode=" & AlertType.SBInterestDebited & " or AlertCode=" & AlertType.cashDeositAtCashDeposit & " or AlertCode=" & AlertType.CashWithdrawalAtATM & " or AlertCode=" & AlertType.cashDeositAtATM & " or AlertCode=" & AlertType.CashBackATPOS & " or AlertCode=" & AlertType.Salary & " or AlertCode=" & AlertType.InterestCode & " or AlertCode=" & AlertType.InternetTransferToRegisteredBenepaidToBanks & " or AlertCode=" & AlertType.InternetTransferToRegisteredBenepaidToOthers & " or AlertCode=" & AlertType.InternetTransferToRegisteredBenepaidToInsurance & ")", , True)

            ' The LangCode column is added if absent, so the copied type-level row can later carry
            ' the customer's language code.
            If Not AcTypeTd.Columns.Contains("LangCode") Then AcTypeTd.Columns.Add(New DataColumn("LangCode", GetType(Int16)))

            bankParams = New dBankParameters
            ' Whether the mobile server is enabled decides how the dAlerts instance is created,
            ' and that same instance later receives the finished table.
            blnUseMobileServer = bankParams.IsMobileServerEnable()
            alertDispatcher = New dAlerts(blnUseMobileServer)
            ' FInalAlertDT supplies the row schema through NewRow and gathers every alert built in
            ' the loop before the single InsertUpdateRecord call.
            FInalAlertDT = alertDispatcher.GetRecord(0, Nothing, Nothing)
            For counter1 As Short = 0 To dt.Rows.Count - 1
                ' The per-account parameter table from the previous row is released before the
                ' next query replaces it.
                If PrimaryTdAlertDT IsNot Nothing Then
                    PrimaryTdAlertDT.Rows.Clear()
                    PrimaryTdAlertDT.Clear()
                    PrimaryTdAlertDT.Dispose()
                    PrimaryTdAlertDT = Nothing
                End If
                ' Rows of a term deposit that was paid out are merged into one alert per deposit.
                ' The first row of such a deposit carries the net amount, and the rest are skipped
                ' through PrimaryAccountIDs.
                If Val(dt.Rows(counter1)("DepositNumber").ToString) > 0 Then
                    If PrimaryAccountIDs.Contains(dt.Rows(counter1)("AcNo") & "-" & dt.Rows(counter1)("DepositNumber")) Then
                        Continue For
                    End If
                    ' Looks for a payout-type voucher (fixed, recurring or daily deposit paid, or
                    ' interest payment) among this deposit's rows. Deposits without one are not
                    ' merged, and each of their rows is handled on its own.
                    drAcTypeAlertCount = dt.Select("AcNo=" & dt.Rows(counter1)("AcNo") & " and DepositNumber=" & dt.Rows(counter1)("DepositNumber") & " and " & " (Vouchertype=" & Enums.EnumClass.VoucherTypesEnum.FixedDepositPaid & " or Vouchertype=" & Enums.EnumClass.VoucherTypesEnum.RecurringDepositPaid & " or Vouchertype=" & Enums.EnumClass.VoucherTypesEnum.DailyDepositpaid & "" & " or Vouchertype=" & Enums.EnumClass.VoucherTypesEnum.InterestPayment & ")")
                    If drAcTypeAlertCount.Length > 0 Then
                        ' Net amount is the sum of rows with CrDr above 3 less the sum with CrDr
                        ' below 4, counting only rows with type below 26. For example, 10000 and
                        ' 500 on one side and 300 on the other gives 10200. When one side has no
                        ' rows, Compute returns DBNull, which Val reads as 0.
                        decAmount = Val(dt.Compute("SUM(Amount)", "CrDr>3 and type<26 and AcNo=" & dt.Rows(counter1)("AcNo") & " and DepositNumber=" & dt.Rows(counter1)("DepositNumber")).ToString) - Val(dt.Compute("SUM(Amount)", "CrDr<4 and type<26 and AcNo=" & dt.Rows(counter1)("AcNo") & " and DepositNumber=" & dt.Rows(counter1)("DepositNumber")).ToString)

                        ' A negative net skips this row without recording the key, so the next row
                        ' of the same deposit is tested again.
                        If decAmount < 0 Then Continue For
                        PrimaryAccountIDs.Add(dt.Rows(counter1)("AcNo") & "-" & dt.Rows(counter1)("DepositNumber"))

                        ' The merged alert shows the net amount and the first payout row's voucher
                        ' type. This changes which message branch and alert code are chosen below.
                        dt.Rows(counter1)("Amount") = decAmount
                        dt.Rows(counter1)("Vouchertype") = drAcTypeAlertCount(0)("Vouchertype")
                    End If
                End If

                ' The order of tests matters: ATM origin is checked before POS, salary and
                ' inter-branch rules, and only rows matching none of them fall through to the
                ' voucher-type mapping. CrDr above 3 is treated as a debit and below 4 as a credit
                ' throughout this routine.
                If dt.Rows(counter1)("vouchertakenfrom") = Enums.EnumClass.ModuleTypesEnum.ATMBox And dt.Rows(counter1)("crdr") > 3 Then
                    numberofAlerts = AlertType.CashWithdrawalAtATM
                ElseIf dt.Rows(counter1)("vouchertakenfrom") = Enums.EnumClass.ModuleTypesEnum.ATMBox And dt.Rows(counter1)("crdr") < 4 Then
                    numberofAlerts = AlertType.cashDeositAtATM
                ElseIf (dt.Rows(counter1)("vouchertakenfrom") = Enums.EnumClass.ModuleTypesEnum.CashWithdrawalAtPOS Or dt.Rows(counter1)("vouchertakenfrom") = Enums.EnumClass.ModuleTypesEnum.ChargesRecovery) And dt.Rows(counter1)("type") = 15 And dt.Rows(counter1)("crdr") > 3 Then
                    numberofAlerts = AlertType.CashBackATPOS
                ElseIf dt.Rows(counter1)("vouchertakenfrom") = Enums.EnumClass.ModuleTypesEnum.GeneralTransaction And dt.Rows(counter1)("type") = 10 And dt.Rows(counter1)("crdr") < 4 Then
                    numberofAlerts = AlertType.Salary
                ElseIf dt.Rows(counter1)("vouchertakenfrom") = Enums.EnumClass.ModuleTypesEnum.InterbranchBatchTransfer Then
                    numberofAlerts = AlertType.InterestCode
                Else
                    ' Each listed voucher type maps to one fixed alert code. Any other voucher
                    ' becomes ChargesDebited when CrDr is above 3 and bonaFideRefund otherwise.
                    Select Case dt.Rows(counter1)("vouchertype")
                        Case Enums.EnumClass.VoucherTypesEnum.FixedDepositPaid
                            numberofAlerts = AlertType.PayNSaveCash
                        Case Enums.EnumClass.VoucherTypesEnum.RecurringDepositPaid
                            numberofAlerts = AlertType.SBInterestCredited
                        Case Enums.EnumClass.VoucherTypesEnum.DailyDepositpaid
                            numberofAlerts = AlertType.SBInterestDebited
                        Case Enums.EnumClass.VoucherTypesEnum.Installmentreceived
                            numberofAlerts = AlertType.cashDeositAtCashDeposit
                        Case Enums.EnumClass.VoucherTypesEnum.TransferToRD
                            numberofAlerts = AlertType.InternetTransferToRegisteredBenepaidToBanks
                        Case Enums.EnumClass.VoucherTypesEnum.InterestPayment
                            numberofAlerts = AlertType.InternetTransferToRegisteredBenepaidToOthers
                        Case Enums.EnumClass.VoucherTypesEnum.DailyDepositcreated, Enums.EnumClass.VoucherTypesEnum.RecurringDepositCreated
                            numberofAlerts = AlertType.InternetTransferToRegisteredBenepaidToInsurance
                        Case Else
                            numberofAlerts = IIf(dt.Rows(counter1)("crdr") > 3, AlertType.ChargesDebited, AlertType.bonaFideRefund)
                    End Select
                End If

                ' A row whose chosen alert code is 0 gets no alert.
                If numberofAlerts = 0 Then Continue For

                ' Starts from Accounts with a left join, so a row comes back for any existing
                ' account. Its aap columns are null when the account has no own setting for this
                ' alert code. LangCode is the highest language code among the customer's alert
                ' parameters.
                PrimaryTdAlertDT = OpenDataTable("Select aap.AcNo,aap.AlertCode,aap.IsLive" & _
                ",aap.TrnAmount,aap.MarginDays" & _
                ", aap.LastExecutedUpto" & _
                ",aap.VIPOnly,aap.MinBalance,aap.EmailAlert" & _
                ",(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode " & _
                " from Accounts a Left outer join AccountAlertParameters aap on A.AcNo=aap.AcNO and aap.AlertCode=" & numberofAlerts & _
                 " where A.AcNo=" & dt.Rows(counter1)("AcNo") & " ", , True)
                ' When the account has its own parameters, they are used, but the amount and
                ' balance thresholds are raised to the account-type values if those are higher.
                ' For example, an account TrnAmount of 500 and a type TrnAmount of 1000 give 1000.
                If PrimaryTdAlertDT.Rows.Count > 0 AndAlso Not IsDBNull(PrimaryTdAlertDT.Rows(0)("AcNo")) Then
                    drAcTypeAlertCount = AcTypeTd.Select("AcType=" & gAccountType(dt.Rows(counter1)("AcNo")) & " and CurrencyCode='" & dt.Rows(counter1)("CurrencyCode") & "' and AlertCode=" & numberofAlerts)
                    If drAcTypeAlertCount.Length > 0 Then
                        PrimaryTdAlertDT.Rows(0)("TrnAmount") = Max(Val(PrimaryTdAlertDT.Rows(0)("TrnAmount").ToString), Val(drAcTypeAlertCount(0)("TrnAmount").ToString))
                        PrimaryTdAlertDT.Rows(0)("MinBalance") = Max(Val(PrimaryTdAlertDT.Rows(0)("MinBalance").ToString), Val(drAcTypeAlertCount(0)("MinBalance").ToString))
                    End If
                    drAcTypeAlertCount = {PrimaryTdAlertDT.Rows(0)}
                Else
                    ' Without account-level parameters the account-type row is used. It is copied
                    ' into a cloned table so that the writes to EmailAlert and LangCode below do
                    ' not change the shared AcTypeTd row used by later transactions.
                    drAcTypeAlertCount = AcTypeTd.Select("AcType=" & gAccountType(dt.Rows(counter1)("AcNo")) & " and CurrencyCode='" & dt.Rows(counter1)("CurrencyCode") & "' and AlertCode=" & numberofAlerts)
                    If drAcTypeAlertCount.Length > 0 Then
                        Dim AcTypeRowCopy As DataTable = AcTypeTd.Clone()
                        AcTypeRowCopy.ImportRow(drAcTypeAlertCount(0))
                        drAcTypeAlertCount = {AcTypeRowCopy.Rows(0)}
                    End If
                    ' The customer's language code from the account query is carried onto the
                    ' copied type-level row for template selection.
                    If PrimaryTdAlertDT.Rows.Count > 0 And drAcTypeAlertCount.Length > 0 Then
                        drAcTypeAlertCount(0)("LangCode") = PrimaryTdAlertDT.Rows(0)("LangCode")
                    End If
                End If

                ' No parameters at either level, or a parameter row with IsLive 0 or null, means
                ' no alert for this row.
                If drAcTypeAlertCount.Length = 0 Then Continue For
                If Val(drAcTypeAlertCount(0)("isLive").ToString) = 0 Then Continue For

                'All Accounts with customers as Corporate will have EmailAlert=1
                If TransactorCode = Enums.EnumClass.InstitutionTypeEnum.Corporate Then
                    drAcTypeAlertCount(0)("EmailAlert") = 1
                    dt.Rows(counter1)("EmailAllowed") = 1
                End If

                ' An e-mail address that is blank or only "@", or a customer flag of 0, turns
                ' e-mail off for this alert.
                If Val(dt.Rows(counter1)("EmailAllowed").ToString) = 0 Or dt.Rows(counter1)("EmailID").ToString.Trim.Length = 0 Or dt.Rows(counter1)("EmailID").ToString.Trim = "@" Then
                    drAcTypeAlertCount(0)("EmailAlert") = 0
                End If
                ' No cell number or no provider turns off the mobile channel for the row, whatever
                ' the customer's flag says.
                If Val(dt.Rows(counter1)("CellNo").ToString) = 0 OrElse Val(dt.Rows(counter1)("ProviderId").ToString) = 0 Then
                    dt.Rows(counter1)("wapallowed") = 0
                End If
                ' At least one channel must remain on after the checks above, mobile (wapallowed
                ' 1) or e-mail (EmailAlert 1), or the row is skipped.
                If Val(dt.Rows(counter1)("wapallowed").ToString) <> 1 And Val(drAcTypeAlertCount(0)("EmailAlert").ToString) <> 1 Then Continue For

                ' decAmount now holds the alert's threshold, and the transaction must reach it.
                ' With TrnAmount 1000, an amount of 999.99 gives no alert.
                decAmount = Val(drAcTypeAlertCount(0)("TrnAmount").ToString)

                If (decAmount <= dt.Rows(counter1)("Amount")) Then
                    ' Installment-received and transfer-to-RD vouchers skip the balance test.
                    ' Every other row also needs the balance in column 0 to reach MinBalance; for
                    ' example, MinBalance 5000 with a balance of 4000 suppresses the alert.
                    If Not (dt.Rows(counter1)("vouchertype") <> Enums.EnumClass.VoucherTypesEnum.Installmentreceived And dt.Rows(counter1)("vouchertype") <> Enums.EnumClass.VoucherTypesEnum.TransferToRD) OrElse dt.Rows(counter1)(0) >= Val(drAcTypeAlertCount(0)("Minbalance") & "") Then

                        ' Marks that FInalAlertDT has content, so the single insert at the end is
                        ' made.
                        blnAlertsPresent = True
                        ' The builder is reset for each alert so text from the previous row does
                        ' not carry over.
                        strMessage.Remove(0, strMessage.Length)
                        strMessage.Length = 0
                        ' The built-in text is kept only as a fallback and is used when the
                        ' template lookup below returns blank. Date and time come from the current
                        ' clock, not from the transaction date.
                        If numberofAlerts = AlertType.CashWithdrawalAtATM Then
                            strMessage.Append("ATM Withdrawal. Debited ")
                            ' The cheque number appears only for a debit with a positive cheque
                            ' number, and the balance shown is column 0 of the row.
                            strMessage.Append(dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " Ac No. " & dt.Rows(counter1)("AcNo") & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                        ElseIf numberofAlerts = AlertType.cashDeositAtATM Then
                            strMessage.Append("ATM Reversal. Credited ")
                            strMessage.Append(dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " Ac No. " & dt.Rows(counter1)("AcNo") & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                        ElseIf numberofAlerts = AlertType.CashBackATPOS Then ' CASH BACK
                            strMessage.Append("Charges Debited ")
                            strMessage.Append(dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " Ac No. " & dt.Rows(counter1)("AcNo") & IIf(dt.Rows(counter1)("DepositNumber") > 0, " Dep No. " & dt.Rows(counter1)("DepositNumber") & " ", " ") & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                        ElseIf numberofAlerts = AlertType.Salary Then
                            strMessage.Append("Salary Credited ")
                            strMessage.Append(dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " In Ac No. " & dt.Rows(counter1)("AcNo") & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                        ElseIf numberofAlerts = AlertType.InterestCode Then
                            ' The two checks cover CrDr below 4 and above 3, choosing the credited
                            ' or debited wording for the interest message.
                            If dt.Rows(counter1)("crdr") < 4 Then
                                strMessage.Append("Interest Credited ")
                            End If
                            If dt.Rows(counter1)("crdr") > 3 Then
                                strMessage.Append("Interest Debited ")
                            End If

                            strMessage.Append(dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " In Ac No. " & dt.Rows(counter1)("AcNo") & IIf(dt.Rows(counter1)("DepositNumber") > 0, " Dep No. " & dt.Rows(counter1)("DepositNumber") & " ", " ") & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                        Else
                            ' The deposit-paid and deposit-created messages end with the time and
                            ' carry no balance. Installment, transfer-to-RD and interest-payment
                            ' messages include the balance.
                            Select Case dt.Rows(counter1)("vouchertype")
                                Case Enums.EnumClass.VoucherTypesEnum.FixedDepositPaid
                                    strMessage.Append("Fixed Deposit Paid " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") ")
                                Case Enums.EnumClass.VoucherTypesEnum.RecurringDepositPaid
                                    strMessage.Append("Recurring Deposit Paid " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") ")
                                Case Enums.EnumClass.VoucherTypesEnum.DailyDepositpaid
                                    strMessage.Append("Daily Deposit Paid " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") ")
                                Case Enums.EnumClass.VoucherTypesEnum.Installmentreceived
                                    strMessage.Append("Installment Received " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                                Case Enums.EnumClass.VoucherTypesEnum.TransferToRD
                                    strMessage.Append("Installment Received " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                                Case Enums.EnumClass.VoucherTypesEnum.InterestPayment
                                    strMessage.Append("Interest Payment " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                                Case Enums.EnumClass.VoucherTypesEnum.RecurringDepositCreated, Enums.EnumClass.VoucherTypesEnum.DailyDepositcreated
                                    strMessage.Append("New Deposit Created " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " " & "A/c No. " & dt.Rows(counter1)("AcNo") & " Dep No. " & dt.Rows(counter1)("DepositNumber") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") ")
                                Case Else
                                    If dt.Rows(counter1)("crdr") < 4 Then
                                        strMessage.Append("Credited ")
                                    End If
                                    If dt.Rows(counter1)("crdr") > 3 Then
                                        strMessage.Append("Debited ")
                                    End If
                                    strMessage.Append(dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)("Amount")).ToString("0.00") & " In Ac No. " & dt.Rows(counter1)("AcNo") & " " & IIf(Val(dt.Rows(counter1)("chequenumber").ToString) > 0 And dt.Rows(counter1)("crdr") > 3, " Chq No. " & dt.Rows(counter1)("chequenumber") & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") Balance " & dt.Rows(counter1)("currencycode") & " " & CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                            End Select
                        End If
                        ' MobileNumber takes the cell number from the batch query and may be null
                        ' when the mobile channel was switched off.
                        dr = FInalAlertDT.NewRow()
                        dr("AcNo") = dt.Rows(counter1)("AcNo")
                        dr("CustomerNumber") = dt.Rows(counter1)("customernumber")
                        dr("MobileNumber") = dt.Rows(counter1)("CellNo")

                        ' Token values for the alert template. Deposit tokens get "-" for ordinary
                        ' accounts so every name exists. A deposit with a null maturity date gets
                        ' no MaturityDate token.
                        Dim hshTkns As New System.Collections.Specialized.NameValueCollection()
                        hshTkns.Add("AcNo", dt.Rows(counter1)("Acno").ToString)
                        ' ShortAcNo is the last six characters of the account number; account
                        ' 1234567890 gives "567890".
                        hshTkns.Add("ShortAcNo", Right(dt.Rows(counter1)("Acno").ToString, 6))
                        If Val(dt.Rows(counter1)("DepositNumber").ToString) > 0 Then
                            hshTkns.Add("DepNo", dt.Rows(counter1)("DepositNumber").ToString)
                            hshTkns.Add("DepositNumber", dt.Rows(counter1)("DepositNumber").ToString)
                            hshTkns.Add("ReceiptNumber", dt.Rows(counter1)("ReceiptNumber").ToString)
                            hshTkns.Add("DepositAmount", Val(dt.Rows(counter1)("DepositAmount").ToString).ToString("0.00"))
                            If Not IsDateNull(dt.Rows(counter1)("MaturityDate")) Then
                                ' The maturity date uses usCulture, so month abbreviations do not
                                ' depend on the server's culture.
                                hshTkns.Add("MaturityDate", CDate(dt.Rows(counter1)("MaturityDate")).ToString("dd/MMM/yyyy", usCulture))
                            End If
                            hshTkns.Add("MaturityAmount", Val(dt.Rows(counter1)("MaturityAmount").ToString).ToString("0.00"))
                        Else
                            hshTkns.Add("DepNo", "-")
                            hshTkns.Add("DepositNumber", "-")
                            hshTkns.Add("ReceiptNumber", "-")
                            hshTkns.Add("DepositAmount", "-")
                            hshTkns.Add("MaturityDate", "-")
                            hshTkns.Add("MaturityAmount", "-")
                        End If
                        hshTkns.Add("CurrencyCode", dt.Rows(counter1)("CurrencyCode").ToString)
                        hshTkns.Add("Amount", CDec(dt.Rows(counter1)("Amount")).ToString("0.00"))
                        hshTkns.Add("particulars", dt.Rows(counter1)("particulars").ToString.Trim)
                        ' CrDrType follows the same CrDr below 4 credit rule and includes a
                        ' trailing space for joining with the next word in a template.
                        If dt.Rows(counter1)("crdr") < 4 Then
                            hshTkns.Add("CrDrType", "Credited ")
                        Else
                            hshTkns.Add("CrDrType", "Debited ")
                        End If
                        If Val(dt.Rows(counter1)("chequenumber").ToString) > 0 Then
                            hshTkns.Add("ChqNo", dt.Rows(counter1)("chequenumber").ToString)
                            hshTkns.Add("chequenumber", dt.Rows(counter1)("chequenumber").ToString)
                        Else
                            hshTkns.Add("ChqNo", "-")
                            hshTkns.Add("chequenumber", "-")
                        End If
                        hshTkns.Add("NowDateTime", Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ")")
                        hshTkns.Add("Balance", CDec(dt.Rows(counter1)(0)).ToString("0.00"))
                        ' The template is chosen by alert code and language code; a missing
                        ' LangCode reads as 0. Appending an empty string turns a Nothing result
                        ' into an empty string, so the blank check below works.
                        dr("Message") = New dCustomerAlerts().GetPushSMSString(numberofAlerts, hshTkns, Val(drAcTypeAlertCount(0)("LangCode").ToString)) & ""

                        hshTkns.Clear()
                        hshTkns = Nothing

                        If dr("Message").ToString.Trim = "" Then
                            dr("Message") = strMessage.ToString
                        End If

                        ' MobileAlert reflects wapallowed after the cell-number check, so a
                        ' customer without a usable cell number gets 0.
                        If Val(dt.Rows(counter1)("wapallowed").ToString) = 1 Then
                            dr("MobileAlert") = 1
                        Else
                            dr("MobileAlert") = 0
                        End If
                        dr("Priority") = 1
                        dr("ProviderID") = dt.Rows(counter1)("ProviderId")
                        ' EntryDate is the transaction date from the batch, while the message text
                        ' uses the current time.
                        dr("EntryDate") = dt.Rows(counter1)("trndate")
                        dr("NodeID") = mAuthoNode
                        dr("UserID") = mSupervisor
                        dr("AlertType") = numberofAlerts
                        dr("DailyAuto") = dt.Rows(counter1)("DailyAuto")
                        ' BatchId takes the row's tdbatchnumber, not the scroll id passed in.
                        dr("BatchId") = dt.Rows(counter1)("tdbatchnumber")
                        ' Email, EmailAlert and EmailSubject are set only when e-mail survived the
                        ' checks above. AlertBankShortName is preferred over BankShortName when it
                        ' is set and non-empty.
                        If Val(drAcTypeAlertCount(0)("EmailAlert").ToString) = 1 Then
                            dr("Email") = dt.Rows(counter1)("EmailID").ToString.Trim
                            dr("EmailAlert") = 1
                            Dim gBankShortName As String
                            If Not IsNothing(ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
                                gBankShortName = ConfigurationManager.AppSettings("AlertBankShortName")
                            Else
                                gBankShortName = ConfigurationManager.AppSettings("BankShortName")
                            End If
                            dr("EmailSubject") = "Transaction Alert " & dt.Rows(counter1)("AcNo") & " " & gBankShortName
                        Else
                            dr("EmailAlert") = 0
                        End If
                        FInalAlertDT.Rows.Add(dr)

                    End If
                End If

            Next
            ' The whole table is written in one InsertUpdateRecord call, and its result becomes
            ' the return value. When nothing qualified, no write is made.
            If blnAlertsPresent Then
                MarkAlertsFromTransferBatch = alertDispatcher.InsertUpdateRecord(FInalAlertDT)
            Else
                Return True
            End If


        Catch ex As Exception
            ' Any exception is logged and the function still returns True, so callers see the same
            ' result as a successful run.
            LANVOVEXError(ex, "InsertTransferBatchRecordsInAlerts", g_modName, True)
            MarkAlertsFromTransferBatch = True
        Finally
            ' Cleanup runs on every path, including the early returns inside Try, and clears and
            ' disposes each table that was created.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            bankParams = Nothing
            alertDispatcher = Nothing
            If FInalAlertDT IsNot Nothing Then
                FInalAlertDT.Rows.Clear()
                FInalAlertDT.Dispose()
                FInalAlertDT = Nothing
            End If

            If AcTypeTd IsNot Nothing Then
                AcTypeTd.Rows.Clear()
                AcTypeTd.Clear()
                AcTypeTd.Dispose()
                AcTypeTd = Nothing
            End If

            ' Covers the per-account table left over from the last loop row, which the loop itself
            ' only releases when the next row begins.
            If PrimaryTdAlertDT IsNot Nothing Then
                PrimaryTdAlertDT.Rows.Clear()
                PrimaryTdAlertDT.Clear()
                PrimaryTdAlertDT.Dispose()
                PrimaryTdAlertDT = Nothing
            End If


            strMessage.Remove(0, strMessage.Length)
            strMessage.Length = 0
            strMessage = Nothing
            PrimaryAccountIDs.Clear()
            PrimaryAccountIDs = Nothing
        End Try
    End Function

End Class
