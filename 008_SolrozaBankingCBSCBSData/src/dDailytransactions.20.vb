' Queues customer transaction alerts (SMS and/or e-mail) by writing rows into the Alerts table
' after a posting. Both methods follow the same path: look up the account's balance, customer,
' currency and e-mail, filtered by the account type's alert amount thresholds; find the customer's
' first cell number; compose a one-line message; then store it. Proc_MakeEntryInAlert writes the
' row with raw SQL, either inside the caller's connection and transaction or on a separate
' connection. MarkEntryInAlertPool builds the row through dAlerts instead. Both read and set the
' class-level blnUseMobileServer flag.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Data.SqlClient

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Inserts an alert row directly with SQL and returns True once it is executed. It returns
    ''' False when the account fails the threshold or balance filters, has no customer, or has
    ''' neither a cell number nor a usable e-mail. pCrDr above 3 is treated as a debit and 3 or
    ''' below as a credit. Errors are wrapped and rethrown rather than returned.
    ''' </summary>
    Private Function Proc_MakeEntryInAlert(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pCrDr As Integer, _
                                           ByVal pTrnDate As Object, ByVal pTerminalId As Long, ByVal pUserID As Integer, _
                                           ByVal pTrnActualTime As Object, ByVal pBankName As String, ByRef poutErrMsg As String, _
                                           ByRef poutReasonInd As Integer, ByRef cnSP As Common.DbConnection, _
                                           ByRef objBeginTrnObj As Common.DbTransaction, _
                                           Optional ByVal pVchTakenFrom As ModuleTypesEnum = ModuleTypesEnum.GLTransactions) As Boolean
        Dim cnCommand As Common.DbCommand
        Dim cnConnection As Common.DbConnection = Nothing
        Dim lintBankNature As Short = getBankNature()
        Dim lstrAlertMsg As String
        Dim plngBalance As Double
        Dim plngCustomer As Long
        Dim plngMobileNumber As String
        Dim plngProviderID As Integer
        Dim pds As DataTable = Nothing
        Dim plngAlertAuto As Integer
        Dim lstrsql As String
        Dim lcurrencycode As String
        Dim Emailid As String
        Dim dBank As dBankParameters

        Try
            poutErrMsg = ""
            dBank = New dBankParameters
            ' The inner joins mean only accounts with a matching account type in the same
            ' currency, a customer record and a basetype other than 1 can produce a row.
            lstrsql = "select " & GetIsNullForSQL() & "(am.clearbalance,0),a.customernumber,a.currencycode,cu.EmailID from " & _
                     "accounts a,accountmaster am,accounttype at,Customer cu where a.customernumber=cu.code and a.acno=am.acno " & _
                     "and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=" & _
                     pAcno & " and a.customernumber>0 "
            ' For cheque instrument postings, the amount thresholds are added only for
            ' co-operative banks, so other banks alert on any cheque amount. Every other module
            ' always applies them.
            If pVchTakenFrom = ModuleTypesEnum.mChequeInstruments Then
                If getBankNature() = BankNatureEnum.CoOperativeBank Then
                    ' The debit threshold column applies when pCrDr > 3 and the credit column
                    ' otherwise. A zero threshold disables alerts for that direction because of
                    ' the ">0" test. For example, a threshold of 5000 selects the account for an
                    ' amount of 5000 or more, but not for 4999.
                    If pCrDr > 3 Then
                        lstrsql += " and at.TrnAmtForMobileAlert>0 and at.TrnAmtForMobileAlert<= " & pAmount
                    Else
                        lstrsql += "  and at.TrnAmtForMobileAlertCr>0 and at.TrnAmtForMobileAlertCr<= " & pAmount
                    End If
                End If
            Else
                'To take care of multiple cheque deposits entered for deposit type & Cash Deposit in Cust Cell Details
                If pCrDr > 3 Then
                    lstrsql += "  and at.TrnAmtForMobileAlert>0 and at.TrnAmtForMobileAlert<= " & pAmount
                Else
                    lstrsql += "  and at.TrnAmtForMobileAlertCr>0 and at.TrnAmtForMobileAlertCr<= " & pAmount
                End If
            End If
            ' Accounts whose clear balance is below the type's minimum alert balance are skipped
            ' entirely.
            lstrsql += " and am.clearbalance >= at.MinBalForMobileAlert "
            pds = OpenDataTable(lstrsql, "", True)
            ' Both this failure and the later success set poutReasonInd to 1, so callers must tell
            ' them apart by the return value and poutErrMsg.
            If pds Is Nothing OrElse pds.Rows.Count = 0 OrElse pds.Rows(0).IsNull("customernumber") OrElse pds.Rows(0)("customernumber") = 0 Then
                poutReasonInd = 1
                poutErrMsg = "customer not found"
                Return False
            End If
            ' Column 0 is the clear balance, defaulted to 0 when null. It is shown in the message
            ' as the post-transaction balance.
            plngBalance = pds.Rows(0)(0)
            plngCustomer = pds.Rows(0)("customernumber")
            lcurrencycode = pds.Rows(0)("currencycode") & ""
            Emailid = pds.Rows(0)("EmailID").ToString().Trim()

            ' Each branch fetches at most one cell entry with a non-empty number and a positive
            ' provider, using rownum on Oracle and Top 1 on other databases.
            If DBType = DataBaseTypeEnum.Oracle Then
                lstrsql = "Select C.CellNo,C.ProviderId,P.Descr from CustCellDetails C, CellProviderMaster P where " & _
                    "C.ProviderId = P.Code and C.CustId = " & plngCustomer & " and " & GetIsNullForSQL() & "(C.CellNo,'')<>'' " & _
                    "and C.ProviderID>0 and rownum<2"
            Else
                lstrsql = "Select Top 1 C.CellNo,C.ProviderId,P.Descr from CustCellDetails C, CellProviderMaster P where " & _
                    "C.ProviderId = P.Code and C.CustId = " & plngCustomer & " and " & GetIsNullForSQL() & "(C.CellNo,'')<>'' " & _
                    "and C.ProviderID>0 "
            End If

            pds = OpenDataTable(lstrsql, "", True)

            ' A found cell number lets the alert proceed even without e-mail. Without one, the
            ' method gives up only when the e-mail is empty or the bare "@". If pds is non-null
            ' but empty and the e-mail is valid, the row is still written as an e-mail-only alert.
            If (pds IsNot Nothing AndAlso pds.Rows.Count > 0 AndAlso Not pds.Rows(0).IsNull("CellNo") AndAlso _
                pds.Rows(0)("CellNo") <> "") Then
            ElseIf (pds Is Nothing OrElse Emailid.Length <= 0 OrElse Emailid = "@") Then
                Return False
            End If


            If (pds IsNot Nothing AndAlso pds.Rows.Count > 0 AndAlso Not pds.Rows(0).IsNull("CellNo") AndAlso _
                pds.Rows(0)("CellNo") <> "") Then
                plngMobileNumber = pds.Rows(0)("CellNo")
                plngProviderID = Val(pds.Rows(0)("ProviderId") & "")
            Else
                ' With no cell number, the row is stored with an empty MobileNumber and provider
                ' 0.
                plngMobileNumber = ""
                plngProviderID = 0
            End If

            ' The two checks cover every pCrDr value, so lstrAlertMsg is always set before it is
            ' appended to.
            If pCrDr < 4 Then
                lstrAlertMsg = "Credited  "
            End If
            If pCrDr > 3 Then
                lstrAlertMsg = "Debited  "
            End If

            ' The amount is formatted with two decimals, e.g. 1500.5 becomes "1500.50". The time
            ' part uses dd.MM.yy followed by HH:mm:ss in parentheses, taken from pTrnActualTime
            ' rather than pTrnDate.
            lstrAlertMsg = lstrAlertMsg & lcurrencycode & " " & (pAmount.ToString("0.00")) & " "
            lstrAlertMsg = lstrAlertMsg & "In Ac No. " & pAcno & " "
            lstrAlertMsg = lstrAlertMsg & "On " & CDate(pTrnActualTime).ToString("dd.MM.yy") + "(" + CDate(pTrnActualTime).ToString("HH:mm:ss") & ") "
            lstrAlertMsg = lstrAlertMsg & "Balance " & lcurrencycode & " " & plngBalance.ToString("0.00") & " " & pBankName


            ' The result decides both which connection the insert runs on and whether the Finally
            ' block closes a connection.
            blnUseMobileServer = dBank.IsMobileServerEnable()

            With cnCommand

                ' With the mobile server enabled, a fresh connection from cnOpenSP is used and
                ' owned here, so the insert is not part of the caller's transaction. Otherwise the
                ' command rides on the caller's cnSP and objBeginTrnObj and commits or rolls back
                ' with the posting.
                If blnUseMobileServer = True Then
                    cnConnection = cnOpenSP()
                    cnCommand = cnConnection.CreateCommand
                Else
                    cnCommand = cnSP.CreateCommand
                    cnCommand.Transaction = objBeginTrnObj
                End If

                ' The next Auto key is max(auto)+1 read on the same connection as the insert. An
                ' empty Alerts table gives 0+1 = 1.
                pds = OpenDataTable("select " & GetIsNullForSQL() & "(max(auto),0)+1 from alerts ", cnCommand.Connection, objBeginTrnObj, "")
                If pds.Rows.Count = 0 OrElse IsDBNull(pds.Rows(0)(0)) Then plngAlertAuto = 1

                ' With a usable e-mail, the extended insert also fills Email, EmailAlert=1 and a
                ' subject built from the account number and pBankName. Apostrophes in the bank
                ' name are replaced with a backtick, while other text fields have them doubled.
                If Emailid.Length > 0 And Emailid <> "@" Then
                    lstrsql = "Insert into Alerts(Auto,CustomerNumber,MobileNumber,Message,MobileAlert," & _
                        "Priority,ProviderID,EntryDate,NodeID,UserID,Email,EmailAlert,EmailSubject) values(" & pds.Rows(0)(0) & "," & _
                        plngCustomer & ",'" & _
                        plngMobileNumber.Replace("'", "''") & "','" & lstrAlertMsg.Replace("'", "''") & "',1,1," & plngProviderID & ",'" & _
                        GetDateStringForSQL(CDate(pTrnDate), False) & "'," & pTerminalId & "," & pUserID & ",'" & Emailid.Replace("'", "''") & "',1," & _
                        "'Transaction Alert " & pAcno & " " & pBankName.Replace("'", "`") & "') "
                Else
                    lstrsql = "Insert into Alerts(Auto,CustomerNumber,MobileNumber,Message,MobileAlert," & _
                        "Priority,ProviderID,EntryDate,NodeID,UserID) values(" & pds.Rows(0)(0) & "," & _
                        plngCustomer & ",'" & _
                        plngMobileNumber.Replace("'", "''") & "','" & lstrAlertMsg.Replace("'", "''") & "',1,1," & plngProviderID & ",'" & _
                        GetDateStringForSQL(CDate(pTrnDate), False) & "'," & pTerminalId & "," & pUserID & ") "
                End If

                cnCommand.CommandType = CommandType.Text
                cnCommand.CommandText = lstrsql

                cnCommand.ExecuteNonQuery()

                poutErrMsg = "Success"
                poutReasonInd = 1

            End With
            Return True
        Catch ex As Exception
            ' The wrapped exception is rethrown, so a failure here propagates into the caller's
            ' posting flow.
            Throw LANVOVEXError(ex, "Proc_MakeEntryInAlert ", g_modName, True)
        Finally

            ' Only the connection opened on the mobile-server path is closed here. The caller's
            ' cnSP is left open, and the shared flag is reset to False for the next call.
            If blnUseMobileServer = True Then
                blnUseMobileServer = False
                If Not cnConnection Is Nothing AndAlso cnConnection.State <> ConnectionState.Closed Then
                    cnConnection.Close()
                    cnConnection.Dispose()
                    cnConnection = Nothing
                End If
            End If
            cnCommand = Nothing
            dBank = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Public entry point that queues an alert through the dAlerts data class. It returns that
    ''' class's insert result, or False when filters exclude the account or an error occurs. Unlike
    ''' Proc_MakeEntryInAlert, exceptions are logged and swallowed, with the error text appended to
    ''' poutErrMsg. Deposit accounts and scheme installments change both the lookup and the message
    ''' wording.
    ''' </summary>
    Public Function MarkEntryInAlertPool(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pCrDr As Integer, _
                                  ByVal pTrnDate As Object, ByVal pTerminalId As Long, ByVal pUserID As Integer, _
                                  ByVal pTrnActualTime As Object, ByVal pBankName As String, ByRef poutErrMsg As String, _
                                  ByRef poutReasonInd As Integer, ByVal blnIsDepositAccount As Boolean, _
                                  ByVal pVchType As VoucherTypesEnum, ByVal pTDBatchNumber As Integer) As Boolean

        Dim lblnResult As Boolean
        Dim lintBankNature As Short = getBankNature()
        Dim lstrAlertMsg As String

        Dim lstrsql As String
        Dim lcurrencycode As String
        Dim Emailid As String
        Dim dBank As dBankParameters

        Dim plngBalance As Double
        Dim pdr As DataRow
        Dim pdt As DataTable = Nothing

        Dim plngCustomer As Long
        Dim plngMobileNumber As String
        Dim plngProviderID As Integer
        Dim pds As DataTable = Nothing

        Dim objAlerts As dAlerts

        Try
            ' Setting the appSetting "stopalert" to 1 turns alerts off globally. The method
            ' reports success without touching the database.
            If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                Return True
            End If
            poutErrMsg = ""

            ' Ordinary accounts take the clear balance from accountmaster and use basetype <> 1.
            ' Deposit accounts take the deposit amount from depositmaster, require basetype 6, and
            ' compare that amount against the minimum alert balance. Here the amount thresholds
            ' apply whatever the module or bank nature.
            If blnIsDepositAccount = False Then
                If pCrDr > 3 Then
                    lstrsql = "select " & GetIsNullForSQL() & "(am.clearbalance,0),a.customernumber,a.currencycode,cu.EmailID from " & _
                     "accounts a,accountmaster am,accounttype at,Customer cu where a.customernumber=cu.code and a.acno=am.acno " & _
                     "and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=" & _
                     pAcno & " and at.TrnAmtForMobileAlert>0 and a.customernumber>0 and at.TrnAmtForMobileAlert<= " & pAmount
                Else
                    lstrsql = "select " & GetIsNullForSQL() & "(am.clearbalance,0),a.customernumber,a.currencycode,cu.EmailID from " & _
                         "accounts a,accountmaster am,accounttype at,Customer cu where a.customernumber=cu.code and a.acno=am.acno " & _
                         "and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=" & _
                         pAcno & " and at.TrnAmtForMobileAlertCr>0 and a.customernumber>0 and at.TrnAmtForMobileAlertCr<= " & pAmount
                End If
                lstrsql += " and am.clearbalance >= at.MinBalForMobileAlert "
            Else

                If pCrDr > 3 Then
                    lstrsql = "select " & GetIsNullForSQL() & "(d.depositamount,0),a.customernumber,a.currencycode,cu.EmailID from " & _
                     "accounts a,depositmaster d,accounttype at,Customer cu where a.customernumber=cu.code and a.acno=d.acno " & _
                     "and a.actype=at.code and a.basetype=6 and a.currencycode=at.currencycode and a.acno=" & _
                     pAcno & " and at.TrnAmtForMobileAlert>0 and a.customernumber>0 and at.TrnAmtForMobileAlert<= " & pAmount
                Else
                    lstrsql = "select " & GetIsNullForSQL() & "(d.depositamount,0),a.customernumber,a.currencycode,cu.EmailID from " & _
                         "accounts a,depositmaster d,accounttype at,Customer cu where a.customernumber=cu.code and a.acno=d.acno " & _
                         "and a.actype=at.code and a.basetype=6 and a.currencycode=at.currencycode and a.acno=" & _
                         pAcno & " and at.TrnAmtForMobileAlertCr>0 and a.customernumber>0 and at.TrnAmtForMobileAlertCr<= " & pAmount
                End If
                lstrsql += " and d.depositamount >= at.MinBalForMobileAlert "
            End If

            pds = OpenDataTable(lstrsql, "", True)
            ' No qualifying row means the account did not pass the thresholds or has no customer.
            ' poutReasonInd becomes 1 and False is returned.
            If pds Is Nothing OrElse pds.Rows.Count = 0 OrElse pds.Rows(0).IsNull("customernumber") OrElse pds.Rows(0)("customernumber") = 0 Then
                poutReasonInd = 1
                poutErrMsg = "customer not found"
                Return False
            End If
            plngBalance = pds.Rows(0)(0)
            plngCustomer = pds.Rows(0)("customernumber")
            lcurrencycode = pds.Rows(0)("currencycode") & ""
            Emailid = pds.Rows(0)("EmailID").ToString().Trim()

            ' This cell lookup treats a literal "0" as well as null as "no number", because ISNULL
            ' maps null to '0' before the comparison.
            If DBType = DataBaseTypeEnum.Oracle Then
                lstrsql = "Select C.CellNo,C.ProviderId,P.Descr from CustCellDetails C, CellProviderMaster P where " & _
                        "C.ProviderId = P.Code and C.CustId = " & plngCustomer & " and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' " & _
                        "and C.ProviderID>0 and rownum < 2"
            Else
                lstrsql = "Select Top 1 C.CellNo,C.ProviderId,P.Descr from CustCellDetails C, CellProviderMaster P where " & _
                        "C.ProviderId = P.Code and C.CustId = " & plngCustomer & " and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' " & _
                        "and C.ProviderID>0 "
            End If

            pds = OpenDataTable(lstrsql, "", True)

            ' The alert continues when a cell number exists, or when the lookup returned a table
            ' and the e-mail is non-empty and not "@". Otherwise False is returned.
            If (pds IsNot Nothing AndAlso pds.Rows.Count > 0 AndAlso Not pds.Rows(0).IsNull("CellNo") AndAlso _
                    pds.Rows(0)("CellNo").ToString() <> "") Then
            ElseIf (pds IsNot Nothing AndAlso Emailid.Length > 0) And Emailid <> "@" Then

            Else
                Return False
            End If

            ' The provider is read whenever a cell row exists. Otherwise plngProviderID keeps its
            ' default of 0.
            If pds.Rows.Count > 0 Then plngProviderID = Val(pds.Rows(0)("ProviderId") & "")

            If pCrDr < 4 Then
                lstrAlertMsg = "Credited  "
            End If
            If pCrDr > 3 Then
                lstrAlertMsg = "Debited  "
            End If
            ' For scheme installments the amount is added to the fetched balance before display.
            ' For example, a stored 4000.00 plus a 1000.00 installment is shown as 5000.00, and
            ' the message reads "Credited  Installment ..." or "Debited  Installment ...".
            If pVchType = VoucherTypesEnum.SCHEMEInstallment Then
                lstrAlertMsg += "Installment "
                plngBalance += CDbl(pAmount)
            End If

            lstrAlertMsg = lstrAlertMsg & lcurrencycode & " " & (pAmount.ToString("0.00")) & " "

            lstrAlertMsg = lstrAlertMsg & "In Ac No. " & pAcno & " "
            lstrAlertMsg = lstrAlertMsg & "On " & CDate(pTrnActualTime).ToString("dd.MM.yy") + "(" + CDate(pTrnActualTime).ToString("HH:mm:ss") + ") "
            ' Deposit accounts label the figure "Deposit Amount", since it comes from
            ' depositmaster rather than a running balance.
            If blnIsDepositAccount = True Then
                lstrAlertMsg = lstrAlertMsg & "Deposit Amount " & lcurrencycode & " " & plngBalance.ToString("0.00") & " " & pBankName
            Else
                lstrAlertMsg = lstrAlertMsg & "Balance " & lcurrencycode & " " & plngBalance.ToString("0.00") & " " & pBankName
            End If


            dBank = New dBankParameters

            blnUseMobileServer = dBank.IsMobileServerEnable()

            ' dAlerts receives the mobile-server flag, so the choice of target store is left to
            ' that class.
            objAlerts = New dAlerts(blnUseMobileServer)
            With objAlerts
                ' The table from GetRecord supplies the column layout for NewRow. The new row is
                ' the one sent to InsertUpdateRecord.
                pdt = .GetRecord(0, Nothing, Nothing)
                pdr = pdt.NewRow
                pdr("CustomerNumber") = plngCustomer
                ' MobileNumber and MobileAlert are filled only when a cell number was found. For
                ' e-mail-only alerts, ProviderID is set to 0 and those columns stay unset.
                If (pds IsNot Nothing AndAlso pds.Rows.Count > 0 AndAlso Not pds.Rows(0).IsNull("CellNo") AndAlso _
                  pds.Rows(0)("CellNo").ToString() <> "") Then
                    plngMobileNumber = pds.Rows(0)("CellNo")
                    pdr("MobileNumber") = plngMobileNumber
                    pdr("ProviderID") = plngProviderID
                    pdr("MobileAlert") = 1
                Else
                    pdr("ProviderID") = 0
                End If

                pdr("Message") = lstrAlertMsg

                pdr("Priority") = 1
                pdr("EntryDate") = pTrnDate
                pdr("NodeID") = pTerminalId
                pdr("UserID") = pUserID
                If Emailid.Length > 0 And Emailid <> "@" Then
                    pdr("Email") = Emailid
                    pdr("EmailAlert") = 1
                    Dim BankshortName As String
                    ' The e-mail subject uses the AlertBankShortName appSetting when it is present
                    ' and non-empty, and falls back to BankShortName. pBankName is used only in
                    ' the message body.
                    If Not IsNothing(System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName").ToString().Length > 0 Then
                        BankshortName = System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName")
                    Else
                        BankshortName = System.Configuration.ConfigurationManager.AppSettings("BankShortName")
                    End If
                    pdr("EmailSubject") = "Transaction Alert " & pAcno & " " & BankshortName
                End If

                pdt.Rows.Add(pdr)
                lblnResult = objAlerts.InsertUpdateRecord(pdt)

            End With

            Return lblnResult

        Catch ex As Exception
            ' The error is logged but not rethrown, so a failed alert never aborts the caller. The
            ' method reports it through poutErrMsg and a False result.
            LANVOVEXError(ex, "MakeEntryInAlertPool", g_modName, True)

            poutErrMsg = poutErrMsg & Err.Description
            Return False
        Finally
            dBank = Nothing
            objAlerts = Nothing
            ' The working table is cleared and disposed whether the insert succeeded or threw.
            If Not pdt Is Nothing Then
                pdt.Rows.Clear()
                pdt.Dispose()
                pdt = Nothing
            End If
        End Try


    End Function

End Class
