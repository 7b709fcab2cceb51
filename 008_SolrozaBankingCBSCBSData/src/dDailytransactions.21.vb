' Decides whether one posted transaction should raise a customer alert and, if it should, queues
' one alert row for SMS and/or email delivery. A transaction is first mapped to an alert code from
' its voucher source, voucher type and credit/debit code. Then one query reads the balance, the
' customer contact details, and both the account-level and account-type-level alert settings. The
' two sets of settings are merged, and the alert is dropped unless it is live, has a usable
' channel, meets the amount threshold and passes the minimum-balance test. Otherwise a fallback
' text and a placeholder collection are built, dCustomerAlerts turns them into a templated
' message, and dAlerts stores the row.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSDataAccess
Imports System.Data.OracleClient
Imports System.Text
Imports System.Configuration

Partial Public Class dDailytransactions
    Inherits DataCommon
    ''' <summary>
    ''' Returns True whenever the transaction is deliberately skipped, the result of
    ''' lAlerts.InsertUpdateRecord when a row is queued, and False after logging any exception.
    ''' Callers cannot tell a skipped alert from a stored one by the return value.
    ''' </summary>
    Public Function MarkEntryInAlertPoolNewPara(ByVal pAcno As Double, ByVal pDepNo As Integer, _
                                                ByVal pAmount As Decimal, ByVal pCrDr As Integer, ByVal pTrnDate As Object, ByVal pTerminalId As Long, _
                                                ByVal pUserID As Integer, ByVal pVchType As VoucherTypesEnum, ByVal pTDBatchNumber As Integer, _
                                                ByVal pTrnType As Integer, ByVal pVchTakenFrom As Integer, ByVal pChqNo As Long, _
                                                ByVal pPartiCulars As String, _
                                                ByVal pATMCarNo As Decimal, ByVal pATMid As String, ByVal pATMLocation As String, _
                                                ByVal pRTGSMsg As String, ByVal pDailyAuto As Integer, _
                                                ByVal pTDBatchNo As Integer, Optional ByVal mIsOffline As Int16 = 0) As Boolean

        ' dtAlert and dt both start as Nothing, and the Finally block tests each before disposing
        ' it, so the early returns that happen before either is filled do not fail during cleanup.
        Dim dtAlert As DataTable
        Dim tmpAlertCode As Int16
        Dim lAlerts As dAlerts
        Dim lBankParameters As dBankParameters
        Dim tmpsql As New StringBuilder
        Dim dt As DataTable = Nothing

        Dim tmpAlertMsgString As New StringBuilder

        Dim lBankNature As Int16
        ' Read once up front; the value 19 is tested below to force the email flags on before the
        ' channel checks run.
        lBankNature = getBankNature

        Try

            ' Concatenating "" turns a missing setting into an empty string, and Val gives 0 for
            ' that, so alerts stay on unless stopalert is exactly 1.
            If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then Return True

            'Alert code of the transaction
            If (pVchTakenFrom = 1008 And pCrDr > 3) Then
                ' Branch order decides the code: voucher-source checks come first, then
                ' voucher-type checks, then the bare pCrDr fallback. For example, source 1008 with
                ' pCrDr 5 gives 59 here and never reaches the pCrDr = 5 rule. Throughout, pCrDr
                ' below 4 is treated as a credit and above 3 as a debit.
                tmpAlertCode = 59
            ElseIf (pVchTakenFrom = 1008 And pCrDr < 4) Then
                tmpAlertCode = 75
            ElseIf ((pVchTakenFrom = 1039) Or (pVchTakenFrom = 195)) And pTrnType = 15 And pCrDr > 3 Then
                tmpAlertCode = 62
            ElseIf pVchTakenFrom = 1041 And pTrnType = 10 And pCrDr < 4 Then
                tmpAlertCode = 60
            ElseIf (pVchTakenFrom = 201) Then
                ' Source 201 matches for any pCrDr and any pTrnType, so every later branch is
                ' unreachable for that source.
                tmpAlertCode = 61
            ElseIf pVchTakenFrom = 1042 And pCrDr > 3 Then
                tmpAlertCode = 67
            ElseIf pVchTakenFrom = 1093 And pCrDr > 3 Then
                tmpAlertCode = 68
            ElseIf pVchTakenFrom = 1042 And pCrDr < 4 Then
                tmpAlertCode = 69
            ElseIf pVchTakenFrom = 1093 And pCrDr < 4 Then
                tmpAlertCode = 70
            ElseIf pVchType = VoucherTypesEnum.FTSpecialFixedDeposite Then
                tmpAlertCode = 52
            ElseIf pVchType = VoucherTypesEnum.FTRecurringDepositePay Then
                tmpAlertCode = 53
            ElseIf pVchType = VoucherTypesEnum.FTDailyDepositPay Then
                tmpAlertCode = 54
            ElseIf pVchType = VoucherTypesEnum.JVDailyInstalReceived Then
                tmpAlertCode = 55
            ElseIf pVchType = VoucherTypesEnum.JVRecurringInstalReceived Then
                tmpAlertCode = 80
            ElseIf pVchType = VoucherTypesEnum.JVDepositeInt Then
                tmpAlertCode = 79
            ElseIf pVchType = VoucherTypesEnum.FTDailyDepositOpen Or pVchType = VoucherTypesEnum.JVFTBankToDeposit Then
                tmpAlertCode = 78
            ElseIf pCrDr = 1 Then
                ' Fallback on pCrDr alone covers 1, 3, 4, 5 and 6; a value of 2, or any other
                ' value, leaves tmpAlertCode at 0.
                tmpAlertCode = 46
            ElseIf pCrDr = 3 Then
                tmpAlertCode = 48
            ElseIf pCrDr = 4 Then
                tmpAlertCode = 49
            ElseIf pCrDr = 5 Then
                tmpAlertCode = 50
            ElseIf pCrDr = 6 Then
                tmpAlertCode = 51
            End If
            ' An Int16 local starts at 0, so 0 here means no rule above matched and no alert is
            ' raised.
            If tmpAlertCode = 0 Then Return True

            ' Column 0 of the query is an unnamed balance expression, read by position later at
            ' the minimum-balance test and for the Balance value. For a plain account (pDepNo = 0)
            ' it is clear balance minus freezing amount from accountmaster. For a deposit it is
            ' deposit amount minus part withdrawal from depositmaster.
            If pDepNo = 0 Then
                ' Columns ending in 1 come from AccountAlertParameters and those ending in 2 from
                ' AcTypeAlertParameters. Both are left-joined on this alert code, so either set
                ' can be entirely null. LangCode is the highest language code among the customer's
                ' alert parameter rows.
                tmpsql.Append("select " & GetIsNullForSQL() & "(am.clearbalance,0)-" & GetIsNullForSQL() & "(am.freezingamount,0),a.customernumber,a.currencycode,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode" & _
                                            ",aap.AcNo AcNo1,alp.AcType AcType2, aap.IsLive IsLive1,aap.TrnAmount TrnAmount1,aap.MinBalance MinBalance1,aap.EmailAlert EmailAlert1" & _
                                            ",  alp.IsLive IsLive2,alp.TrnAmount TrnAmount2,alp.MinBalance MinBalance2,alp.EmailAlert EmailAlert2, ")

                ' Both dialects pick one phone number and its provider, limited to rows with a
                ' non-zero cell number and a positive provider id; Oracle limits with rownum and
                ' the other dialect with Top 1.
                If DBType = DataBaseTypeEnum.Oracle Then
                    tmpsql.Append("(Select CC.CellNo from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 and rownum <= 1) CellNo, " & _
                                "(Select CC.ProviderId from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 and rownum <= 1) ProviderId ")
                Else
                    tmpsql.Append("(Select Top 1 CC.CellNo from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 ) CellNo, " & _
                                "(Select Top 1 CC.ProviderId from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0) ProviderId ")
                End If

                ' The null deposit columns keep the column set identical to the deposit branch.
                ' The filter a.customernumber > 0 drops accounts with no linked customer, which
                ' then hits the zero-row return.
                tmpsql.Append(",null as ReceiptNumber,null as DepositAmount,null as MaturityDate,null as MaturityAmount from accounts a " & _
                              "left outer join AccountAlertParameters aap on a.acno=aap.acno and aap.alertcode=" & CInt(tmpAlertCode) & _
                              " left outer join AcTypeAlertParameters alp on a.actype=alp.actype and a.currencycode=alp.currencycode and alp.AlertCode = " & CInt(tmpAlertCode) & _
                              ",accountmaster am,Customer cu where a.customernumber=cu.code and a.acno=am.acno and a.acno=" & pAcno & " and a.customernumber>0 ")
            Else
                tmpsql.Append("select " & GetIsNullForSQL() & "(d.depositamount,0) - " & GetIsNullForSQL() & "(d.partwithdrawal,0),a.customernumber,a.currencycode,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode" & _
                                ",aap.AcNo AcNo1,alp.AcType AcType2, aap.IsLive IsLive1,aap.TrnAmount TrnAmount1,aap.MinBalance MinBalance1,aap.EmailAlert EmailAlert1" & _
                                ",  alp.IsLive IsLive2,alp.TrnAmount TrnAmount2,alp.MinBalance MinBalance2,alp.EmailAlert EmailAlert2,  ")

                If DBType = DataBaseTypeEnum.Oracle Then
                    tmpsql.Append("(Select CC.CellNo from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 and rownum <= 1) CellNo, " & _
                                "(Select CC.ProviderId from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 and rownum <= 1) ProviderId ")
                Else
                    tmpsql.Append("(Select Top 1 CC.CellNo from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 ) CellNo, " & _
                                "(Select Top 1 CC.ProviderId from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0) ProviderId ")
                End If

                tmpsql.Append(",d.ReceiptNumber,d.DepositAmount,d.MaturityDate,d.MaturityAmount from accounts a " & _
                "left outer join AccountAlertParameters aap on a.acno=aap.acno and aap.alertcode=" & CInt(tmpAlertCode) & _
                " left outer join AcTypeAlertParameters alp on a.actype=alp.actype and a.currencycode=alp.currencycode and alp.AlertCode = " & CInt(tmpAlertCode) & _
                ",depositmaster d,Customer cu where a.customernumber=cu.code and a.acno=d.acno and a.acno=" & pAcno & " and a.customernumber>0 ")
                ' Narrows the join to the single deposit identified by pDepNo under the account.
                tmpsql.Append(" and d.DepositNumber = " & pDepNo)
            End If
            dt = OpenDataTable(tmpsql.ToString(), "", True)
            ' Only row 0 is used from here on; no matching account or deposit means no alert.
            If dt.Rows.Count = 0 Then Return True


            ' When no account-level row exists (AcNo1 null), the type-level live and email flags
            ' are copied into the 1 columns, so every later test reads only the 1 columns.
            If dt.Rows(0).IsNull("AcNo1") = True Then dt.Rows(0).Item("isLive1") = dt.Rows(0).Item("isLive2")
            If dt.Rows(0).IsNull("AcNo1") = True Then dt.Rows(0).Item("EmailAlert1") = dt.Rows(0).Item("EmailAlert2")
            ' A null live flag becomes Val("") = 0, so an alert with neither an account nor a type
            ' setting is skipped.
            If Val(dt.Rows(0).Item("isLive1").ToString()) = 0 Then Return True
            ' Threshold merge: with no account row the type value is used; with both rows the
            ' larger wins. For example, account 5000 and type 10000 gives 10000. With only an
            ' account row, its own value stays.
            If dt.Rows(0).IsNull("AcNo1") = True Then
                dt.Rows(0).Item("TrnAmount1") = Val(dt.Rows(0).Item("TrnAmount2").ToString())
            ElseIf dt.Rows(0).IsNull("AcType2") = False Then
                dt.Rows(0).Item("TrnAmount1") = Math.Max(Val(dt.Rows(0).Item("TrnAmount1").ToString()), Val(dt.Rows(0).Item("TrnAmount2").ToString()))
            End If
            ' Minimum balance is merged by the same rule as the amount threshold, taking the
            ' larger of the two values when both rows exist.
            If dt.Rows(0).IsNull("AcNo1") = True Then
                dt.Rows(0).Item("MinBalance1") = dt.Rows(0).Item("MinBalance2")
            ElseIf dt.Rows(0).IsNull("AcType2") = False Then
                dt.Rows(0).Item("MinBalance1") = Math.Max(Val(dt.Rows(0).Item("MinBalance1").ToString()), Val(dt.Rows(0).Item("MinBalance2").ToString()))
            End If
            ' Forcing both email flags to 1 still leaves the address check on the next test, so
            ' email is dropped only when the address is blank or just "@".
            If lBankNature = 19 Then
                dt.Rows(0).Item("EmailAlert1") = 1
                dt.Rows(0).Item("EmailAllowed") = 1
            End If

            If (Val(dt.Rows(0).Item("EmailAllowed").ToString()) = 0) Or (dt.Rows(0).Item("EmailID").ToString().Trim().Length = 0) Or (dt.Rows(0).Item("EmailID").ToString().Trim() = "@") Then dt.Rows(0).Item("EmailAlert1") = 0

            ' wapallowed is reused as the SMS switch. It is cleared when there is no usable cell
            ' number or provider, and MobileAlert is later set from it.
            If (Val(dt.Rows(0).Item("CellNo").ToString()) = 0) OrElse (Val(dt.Rows(0).Item("ProviderId").ToString()) = 0) Then dt.Rows(0).Item("wapallowed") = 0
            ' At least one channel, SMS or email, must remain enabled or nothing is queued.
            If (Not (Val(dt.Rows(0).Item("wapallowed").ToString()) = 1)) And (Not (Val(dt.Rows(0).Item("EmailAlert1").ToString()) = 1)) Then Return True
            ' The amount must reach the threshold. For example, with TrnAmount1 1000, an amount of
            ' 1000 passes and 999.99 is skipped.
            If dt.Rows(0).Item("TrnAmount1") <= pAmount Then
            Else
                Return True
            End If
            ' Daily installment receipts bypass the minimum-balance test. Any other alert needs
            ' the balance in column 0 to be at least MinBalance1; for example, balance 400 against
            ' minimum 500 is skipped.
            If pVchType <> VoucherTypesEnum.JVDailyInstalReceived Then
                If Val(dt.Rows(0).Item(0).ToString()) >= Val(dt.Rows(0).Item("MinBalance1").ToString()) Then
                Else
                    Return True
                End If
            End If

            Dim aClearBalance As Double = CDbl(dt.Rows(0).Item(0))
            Dim ACustomerNumber As Long = CLng(dt.Rows(0).Item("customernumber"))
            Dim aCurrencycode As String = CStr(dt.Rows(0).Item("currencycode") & "")
            Dim tmpMobileNumber As String = CStr(dt.Rows(0).Item("CellNo") & "")

            ' Val yields 0 for a null provider, though a zero provider has already disabled SMS
            ' above.
            Dim aProviderId As Integer = Val(dt.Rows(0).Item("ProviderId") & "")
            Dim aEmail As String = dt.Rows(0).Item("EmailID").ToString().Trim()

            ' This text is only a fallback, used when the template lookup returns blank. The first
            ' five branches test the alert code, and the later ones test pVchType directly. A
            ' cheque number is shown only for a debit with a positive cheque number. The deposit
            ' paid and new deposit texts carry no balance.
            If tmpAlertCode = 59 Then
                tmpAlertMsgString.Append("ATM Withdrawal. Debited ")
                tmpAlertMsgString.Append(aCurrencycode & " " & pAmount.ToString("0.00") & " " & "Ac No. " & pAcno & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf tmpAlertCode = 75 Then
                tmpAlertMsgString.Append("ATM Reversal. Credited ")
                tmpAlertMsgString.Append(aCurrencycode & " " & pAmount.ToString("0.00") & " " & "Ac No. " & pAcno & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf tmpAlertCode = 62 Then
                tmpAlertMsgString.Append("Charges Debited ")
                tmpAlertMsgString.Append(aCurrencycode & " " & pAmount.ToString("0.00") & " " & "Ac No. " & pAcno & IIf(pDepNo > 0, " Dep No. " & pDepNo & " ", " ") & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf tmpAlertCode = 60 Then
                tmpAlertMsgString.Append("Salary Credited ")
                tmpAlertMsgString.Append(aCurrencycode & " " & pAmount.ToString("0.00") & " " & "In Ac No. " & pAcno & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf tmpAlertCode = 61 Then
                'Interest entry
                If pCrDr < 4 Then
                    tmpAlertMsgString.Append("Interest Credited ")
                End If
                If pCrDr > 3 Then
                    tmpAlertMsgString.Append("Interest Debited ")
                End If
                tmpAlertMsgString.Append(aCurrencycode & " " & pAmount.ToString("0.00") & " " & "In Ac No. " & pAcno & IIf(pDepNo > 0, " Dep No. " & pDepNo & " ", " ") & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf pVchType = VoucherTypesEnum.FTSpecialFixedDeposite Then
                tmpAlertMsgString.Append("Fixed Deposit Paid " & aCurrencycode & " " & pAmount.ToString("0.00") & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") ")
            ElseIf pVchType = VoucherTypesEnum.FTRecurringDepositePay Then
                tmpAlertMsgString.Append("Recurring Deposit Paid " & aCurrencycode & " " & pAmount.ToString("0.00") & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") ")
            ElseIf pVchType = VoucherTypesEnum.FTDailyDepositPay Then
                tmpAlertMsgString.Append("Daily Deposit Paid " & aCurrencycode & " " & pAmount.ToString("0.00") & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") ")
            ElseIf pVchType = VoucherTypesEnum.JVDailyInstalReceived Then
                tmpAlertMsgString.Append("Installment Received " & aCurrencycode & " " & pAmount.ToString("0.00") & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf pVchType = VoucherTypesEnum.JVRecurringInstalReceived Then
                tmpAlertMsgString.Append("Installment Received " & aCurrencycode & " " & pAmount.ToString("0.00") & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf pVchType = VoucherTypesEnum.JVDepositeInt Then
                tmpAlertMsgString.Append("Interest Payment " & aCurrencycode & " " & (pAmount.ToString("0.00")) & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            ElseIf pVchType = VoucherTypesEnum.FTDailyDepositOpen Or pVchType = VoucherTypesEnum.JVFTBankToDeposit Then
                tmpAlertMsgString.Append("New Deposit Created " & aCurrencycode & " " & pAmount.ToString("0.00") & " " & "A/c No. " & pAcno & " Dep No. " & pDepNo & " " & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") ")
            Else
                ' Generic text for the pCrDr-only codes. For example, code 46 with 250 gives
                ' "Credited", then the currency, "250.00 In Ac No.", the account, then the
                ' timestamp and balance.
                If pCrDr < 4 Then
                    tmpAlertMsgString.Append("Credited ")
                End If
                If pCrDr > 3 Then
                    tmpAlertMsgString.Append("Debited ")
                End If
                tmpAlertMsgString.Append(aCurrencycode & " " & pAmount.ToString("0.00") & " " & "In Ac No. " & pAcno & IIf(pDepNo > 0, " Dep No. " & pDepNo & " ", " ") & IIf(pChqNo > 0 And pCrDr > 3, " Chq No. " & pChqNo & " ", " ") & "On " & Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ") " & "Balance " & aCurrencycode & " " & aClearBalance.ToString("0.00"))
            End If

            lBankParameters = New dBankParameters
            ' The mobile-server setting is stored in blnUseMobileServer and chooses how the
            ' dAlerts instance below is constructed.
            blnUseMobileServer = lBankParameters.IsMobileServerEnable()

            lAlerts = New dAlerts(blnUseMobileServer)
            ' The new alert row is created from this table's schema, and the whole table is what
            ' InsertUpdateRecord receives.
            dtAlert = lAlerts.GetRecord(0, Nothing, Nothing)
            Dim dr As DataRow = dtAlert.NewRow()
            dr.Item("AcNo") = pAcno
            dr.Item("CustomerNumber") = ACustomerNumber
            dr.Item("MobileNumber") = tmpMobileNumber


            ' Placeholder values passed to the SMS template. Several values appear under two keys
            ' (DepNo/DepositNumber, ChqNo/chequenumber), and absent deposit or cheque data is
            ' filled with "-" so those placeholders always have a value.
            Dim dic As New Specialized.NameValueCollection
            dic.Add("AcNo", pAcno)
            ' Takes the last six characters of the account number's text. For example, 1234567890
            ' gives 567890.
            dic.Add("ShortAcNo", Microsoft.VisualBasic.Right(pAcno.ToString, 6))
            If pDepNo > 0 Then
                dic.Add("DepNo", pDepNo)
                dic.Add("DepositNumber", pDepNo)
                dic.Add("ReceiptNumber", dt.Rows(0)("ReceiptNumber").ToString)
                dic.Add("DepositAmount", (Val(dt.Rows(0)("DepositAmount").ToString)).ToString("0.00"))

                ' Unlike the non-deposit branch, a null maturity date adds no MaturityDate key at
                ' all instead of "-".
                If IsDateNull(dt.Rows(0)("MaturityDate")) = False Then
                    dic.Add("MaturityDate", CDate(dt.Rows(0)("MaturityDate")).ToString("dd/MMM/yyyy", usCulture))
                End If
                dic.Add("MaturityAmount", (Val(dt.Rows(0)("MaturityAmount").ToString)).ToString("0.00"))
            Else
                dic.Add("DepNo", "-")
                dic.Add("DepositNumber", "-")
                dic.Add("ReceiptNumber", "-")
                dic.Add("DepositAmount", "-")
                dic.Add("MaturityDate", "-")
                dic.Add("MaturityAmount", "-")
            End If
            ' ATM placeholders exist only for ATM withdrawal and reversal codes with a positive
            ' card number; cardno keeps only the last four digits.
            If (tmpAlertCode = 59 Or tmpAlertCode = 75) And pATMCarNo > 0 Then
                'ATM card details
                dic.Add("atmid", (pATMid & "").Trim)
                dic.Add("location", (pATMLocation & "").Trim)
                dic.Add("cardno", Microsoft.VisualBasic.Right(pATMCarNo, 4))
            End If
            dic.Add("CurrencyCode", aCurrencycode)
            dic.Add("Amount", pAmount.ToString("0.00"))
            dic.Add("particulars", (pPartiCulars & "").Trim)
            ' Uses the same split at 4 as the alert-code rules: below 4 reads as a credit,
            ' otherwise as a debit.
            If pCrDr < 4 Then
                dic.Add("CrDrType", "Credited ")
            Else
                dic.Add("CrDrType", "Debited ")
            End If
            If pChqNo > 0 Then
                dic.Add("ChqNo", pChqNo)
                dic.Add("chequenumber", pChqNo)
            Else
                dic.Add("ChqNo", "-")
                dic.Add("chequenumber", "-")
            End If
            dic.Add("NowDateTime", Now.ToString("dd.MM.yy") & "(" & Now().ToString("HH:mm:ss") & ")")
            dic.Add("Balance", aClearBalance.ToString("0.00"))

            'RTGS and NEFT details
            If (CType(pRTGSMsg & "", String).Trim <> "") AndAlso (pRTGSMsg.IndexOf("^") > 0) Then
                Dim tmpRtgsMsg As Object
                Dim tmpUTRAmount As Decimal
                tmpRtgsMsg = Microsoft.VisualBasic.Split(pRTGSMsg, "^")
                dic.Add("UTRNO", tmpRtgsMsg(0))
                dic.Add("ifscode", tmpRtgsMsg(1))
                dic.Add("Benefacno", tmpRtgsMsg(2))
                ' If the amount field does not parse, tmpUTRAmount stays 0 and the placeholder
                ' becomes 0.00.
                Decimal.TryParse(tmpRtgsMsg(3), tmpUTRAmount)
                dic.Add("RTGSAmount", tmpUTRAmount.ToString("0.00"))
            End If

            ' The template is chosen by alert code and language, and a null LangCode becomes 0
            ' through Val. Appending "" turns a Nothing result into an empty string for the blank
            ' check below.
            dr.Item("Message") = New dCustomerAlerts().GetPushSMSString(tmpAlertCode, dic, CShort(Val(dt.Rows(0)("LangCode").ToString))) & ""

            dic.Clear()
            dic = Nothing
            'Blank check to avoid pushing an SMS with a blank message
            If dr.Item("Message").ToString().Trim() = "" Then
                dr.Item("Message") = tmpAlertMsgString.ToString().Trim
            End If

            If Val(dt.Rows(0)("wapallowed").ToString()) = 1 Then
                dr.Item("MobileAlert") = 1
            Else
                dr.Item("MobileAlert") = 0
            End If
            ' Every alert queued here gets priority 1.
            dr.Item("Priority") = 1
            dr.Item("ProviderID") = aProviderId

            ' pTrnDate is stored as passed, and the terminal id is recorded as NodeID.
            dr.Item("EntryDate") = pTrnDate
            dr.Item("NodeID") = pTerminalId

            dr.Item("UserID") = pUserID
            dr.Item("AlertType") = tmpAlertCode
            dr.Item("DailyAuto") = pDailyAuto
            dr.Item("BatchId") = pTDBatchNumber
            ' Email fields are filled only when the email flag survived the merge and address
            ' checks. The subject uses AlertBankShortName when that setting exists and is
            ' non-empty, otherwise BankShortName.
            If Val(dt.Rows(0)("EmailAlert1").ToString()) = 1 Then
                Dim BankShortName As String
                dr.Item("Email") = aEmail
                dr.Item("EmailAlert") = 1
                If (Not IsNothing(ConfigurationManager.AppSettings("AlertBankShortName"))) AndAlso (ConfigurationManager.AppSettings("AlertBankShortName").ToString().Length > 0) Then
                    BankShortName = ConfigurationManager.AppSettings("AlertBankShortName")
                Else
                    BankShortName = ConfigurationManager.AppSettings("BankShortName")
                End If
                dr.Item("EmailSubject") = "Transaction Alert " & pAcno & " " & BankShortName
            End If
            dtAlert.Rows.Add(dr)
            ' The insert result becomes the method's result, so a failed insert reports False
            ' without going through the Catch block.
            Return lAlerts.InsertUpdateRecord(dtAlert)
        Catch ex As Exception
            ' Any exception, including a failed query or a failed conversion of a row value, is
            ' logged and reported as False; no partial alert row is inserted from this path.
            LANVOVEXError(ex, "MarkEntryInAlertPoolNewPara", g_modName, True)
            Return False
        Finally
            ' Finally runs on every path, including each early Return True, so objects are
            ' released whether the alert was queued, skipped or failed.
            lBankParameters = Nothing
            lAlerts = Nothing

            If (Not dtAlert Is Nothing) Then
                dtAlert.Rows.Clear()
                dtAlert.Dispose()
                dtAlert = Nothing
            End If

            If (Not dt Is Nothing) Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If

            tmpsql.Remove(0, tmpsql.Length)
            tmpsql.Length = 0
            tmpsql = Nothing

            tmpAlertMsgString.Remove(0, tmpAlertMsgString.Length)
            tmpAlertMsgString.Length = 0
            tmpAlertMsgString = Nothing
        End Try
    End Function

End Class
