' Builds customer SMS and email alert rows for two events: a monthly balance notice across all
' qualifying accounts, and a welcome message for one newly opened account. Each method reads
' account, customer, contact and alert-setting data in one SQL query, whose cell-number subqueries
' are written differently for Oracle and for other databases. It then resolves the effective alert
' settings per row, falling back from account-level to account-type settings, and drops rows with
' no usable channel. The surviving rows fill a table laid out by dAlerts, with text from
' GetPushSMSString or a fixed fallback, and are stored through dAlerts. The monthly method also
' stamps and saves LastExecutedUpto on the account-type parameters, using the snapshot connection
' and transaction when blnIsFromSnapshot is set.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utility
Partial Public Class dCustomerAlerts
    Inherits DataCommon

    'SnapShot Modifications
    Public Sub GenerateMonthlyBalanceMessageAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim str As New StringBuilder()
        Dim ODR, NDR As DataRow
        Dim dtAcType, dtRecArr, dtNewAlerts As DataTable
        Dim odAlerts As dAlerts
        Try
            'Checking Is Alert Is Defined Or Not
            dtAcType = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.MONTHLYBALANCE, "AcTypeAlertParameters", True)
            If dtAcType.Rows.Count = 0 Then Exit Sub
            'Getting Accounts For Alerts
            str.Append("SELECT a.CustomerNumber, A.Acno, AM.ClearBalance, A.CurrencyCode, ")
            ' CellNo and ProviderId come from two separate correlated subqueries over the same
            ' filter. Oracle limits each to one row with rownum and treats '0' as the null
            ' substitute. Other databases use Top 1 with identical ordering and treat '' as the
            ' null substitute.
            If DBType = DataBaseTypeEnum.Oracle Then
                str.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                str.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            'Oracle And Not Oracle 
            str.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                       " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                       " FROM AccountMaster AM,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.MONTHLYBALANCE & ",AcTypeAlertParameters apOrg ")
            ' An account qualifies when its status is not 9, Authorised is 0, it matches a
            ' type-and-currency parameter row, and its clear balance exceeds MinBalance (null
            ' counts as 0). That parameter row must also be unrun for the period. Example: working
            ' date 31 Mar gives a cutoff of 28 Feb; LastExecutedUpto 31 Jan passes, while 28 Feb
            ' fails the strict comparison.
            str.Append(" WHERE a.customernumber=cu.code and AM.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
            " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.MONTHLYBALANCE & " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate.AddMonths(-1), False) & "' > apOrg.LastExecutedUpto) " & _
            " and am.ClearBalance > " & GetIsNullForSQL() & "(apOrg.MinBalance,0)")

            ' When mBankNature is 19, customer WAP/email flags do not filter the query; email is
            ' forced on per row in the loop instead.
            If mBankNature <> 19 Then
                str.Append(" and (cu.WAPAllowed=1 or cu.EmailAllowed=1) ")
            End If
            dtRecArr = OpenDataTable(str.ToString(), "", True)
            ' With no qualifying accounts, neither alerts nor parameters are written.
            If dtRecArr.Rows.Count = 0 Then Exit Sub
            'Preparing Data table For Insert
            odAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            ' The table returned for key -1 supplies the column layout for the new alert rows.
            dtNewAlerts = odAlerts.GetRecord(-1, Nothing, Nothing)
            For intCnt As Integer = 0 To dtRecArr.Rows.Count - 1
                ' A null AcNo1 means the left join found no account-level setting, so the account
                ' type's IsLive and EmailAlert are copied in; from here on only the "1" columns
                ' are read.
                If dtRecArr.Rows(intCnt).IsNull("AcNo1") Then dtRecArr.Rows(intCnt).Item("IsLive1") = dtRecArr.Rows(intCnt).Item("IsLive2")
                If dtRecArr.Rows(intCnt).IsNull("AcNo1") Then dtRecArr.Rows(intCnt).Item("EmailAlert1") = dtRecArr.Rows(intCnt).Item("EmailAlert2")
                If Val(dtRecArr.Rows(intCnt).Item("isLive1").ToString) = 0 Then Continue For
                If mBankNature = 19 Then dtRecArr.Rows(intCnt).Item("EmailAllowed") = 1 : dtRecArr.Rows(intCnt).Item("EmailAlert1") = 1
                ' Email is dropped when the customer disallows it or the address is blank or just
                ' "@".
                If Val(dtRecArr.Rows(intCnt).Item("EmailAllowed").ToString) = 0 Or (dtRecArr.Rows(intCnt).Item("EmailID").ToString.Trim.Length = 0 Or dtRecArr.Rows(intCnt).Item("EmailID").ToString.Trim = "@") Then dtRecArr.Rows(intCnt).Item("EmailAlert1") = 0
                ' Val of an empty or null-derived string is 0, so a missing cell number or
                ' provider turns mobile delivery off for this row.
                If Val(dtRecArr.Rows(intCnt).Item("CellNo").ToString) = 0 Or Val(dtRecArr.Rows(intCnt).Item("ProviderId").ToString) = 0 Then dtRecArr.Rows(intCnt).Item("wapallowed") = 0
                ' A row is kept only if at least one of mobile or email is still on.
                If Val(dtRecArr.Rows(intCnt).Item("wapallowed").ToString) <> 1 And Val(dtRecArr.Rows(intCnt).Item("EmailAlert1").ToString) <> 1 Then Continue For
                NDR = dtNewAlerts.NewRow()
                NDR("CustomerNumber") = dtRecArr.Rows(intCnt).Item("CustomerNumber")
                NDR("AcNo") = dtRecArr.Rows(intCnt).Item("AcNo")
                NDR("MobileNumber") = dtRecArr.Rows(intCnt).Item("CellNo")
                Dim Values As New Specialized.NameValueCollection
                Values.Add("AcNo", dtRecArr.Rows(intCnt).Item("Acno").ToString)
                ' Last six characters of the account number, e.g. 100200300456 gives 300456;
                ' shorter numbers are returned whole.
                Values.Add("ShortAcNo", Microsoft.VisualBasic.Right$(dtRecArr.Rows(intCnt).Item("Acno").ToString, 6))
                Values.Add("WorkingDate", dWorkingDate.ToString("dd/MMM/yyyy", usCulture))
                ' A null balance concatenates to "" and Val gives 0, so it prints as 0.00; 1234.5
                ' prints as 1234.50.
                Values.Add("ClearBalance", Val((dtRecArr.Rows(intCnt).Item("ClearBalance") & "")).ToString("0.00"))
                ' LangCode is the customer's highest configured code; none gives 0.
                NDR("Message") = GetPushSMSString(AlertType.MONTHLYBALANCE, Values, CShort(Val(dtRecArr.Rows(intCnt).Item("LangCode").ToString))) & ""
                Values.Clear()
                Values = Nothing

                ' The fixed English text is used only when the template produces nothing.
                If NDR("Message").ToString.Trim = "" Then NDR("Message") = "Balance in a/c " & dtRecArr.Rows(intCnt).Item("Acno") & " as of " & dWorkingDate.ToString("dd/MMM/yyyy", usCulture) & " EOD is " & Val((dtRecArr.Rows(intCnt).Item("ClearBalance") & "")).ToString("0.00")

                ' MobileAlert follows wapallowed after the cell-number check above, not the raw
                ' customer flag.
                If Val(dtRecArr.Rows(intCnt).Item("wapallowed").ToString) = 1 Then
                    NDR("MobileAlert") = 1
                Else
                    NDR("MobileAlert") = 0
                End If
                NDR("Priority") = 1
                NDR("ProviderID") = dtRecArr.Rows(intCnt).Item("ProviderId")
                NDR("EntryDate") = dWorkingDate
                NDR("NodeID") = pNode
                NDR("UserID") = pOpr
                NDR("AlertType") = AlertType.MONTHLYBALANCE
                If Val(dtRecArr.Rows(intCnt).Item("EmailAlert1").ToString) = 1 Then
                    NDR("Email") = dtRecArr.Rows(intCnt).Item("EmailID")
                    NDR("EmailAlert") = 1
                    NDR("EmailSubject") = "Monthly Balance " & dtRecArr.Rows(intCnt).Item("AcNo") & " " & mvarBankShortName
                Else
                    NDR("EmailAlert") = 0
                End If
                dtNewAlerts.Rows.Add(NDR)
                'Updating Alerts Executed Date In AcTypeAlertParameters
                Dim AcTypeRow As DataRow()
                ' The stamp is set only after an alert row is added, so a type-and-currency row
                ' whose accounts were all skipped stays unstamped and is picked up on the next
                ' run. Accounts sharing a type stamp the same row repeatedly with the same date.
                AcTypeRow = dtAcType.Select("AcType=" & gAccountType(dtRecArr.Rows(intCnt).Item("AcNo")) & " and CurrencyCode='" & dtRecArr.Rows(intCnt).Item("CurrencyCode") & "' ")
                AcTypeRow(0)("LastExecutedUpto") = dWorkingDate
            Next
            'Updating Alert For Messages
            If dtNewAlerts.Rows.Count > 0 Then

                ' Parameters are saved only when at least one alert was built. In snapshot mode
                ' both writes go through cnSP and BeginTrnObject so they share that transaction;
                ' otherwise the default connection is used.
                If blnIsFromSnapshot = True Then
                    'Updating Alert For Messages For SnapShot
                    odAlerts.InsertUpdateRecordBYSS(dtNewAlerts, cnSP, BeginTrnObject)
                    'Updating Alert Parameters
                    UpdateDataTable(dtAcType, True, cnSP, BeginTrnObject)
                Else
                    'Updating Alert For Messages
                    odAlerts.InsertUpdateRecord(dtNewAlerts)
                    'Updating Alert Parameters
                    UpdateDataTable(dtAcType, True)
                End If

            End If
        Catch ex As Exception
            ' Rethrowing keeps the original stack trace; the Finally block still releases the
            ' tables.
            Throw
        Finally
            ' Rows are cleared and tables disposed on every exit path, including the early Exit
            ' Sub returns.
            If dtRecArr IsNot Nothing Then
                dtRecArr.Rows.Clear()
                dtRecArr.Clear()
                dtRecArr.Dispose()
                dtRecArr = Nothing
            End If
            If dtNewAlerts IsNot Nothing Then
                dtNewAlerts.Rows.Clear()
                dtNewAlerts.Clear()
                dtNewAlerts.Dispose()
                dtNewAlerts = Nothing
            End If
            odAlerts = Nothing
            NDR = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the monthly run, this query has no balance, authorisation, customer-flag or last-run
    ''' filter. Only the first returned row is used, and no parameter row is stamped.
    ''' </summary>
    Public Sub GenerateNewAcWecomeMsg(ByVal pAcno As Long, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim str As New StringBuilder
        Dim NDR As DataRow
        Dim dtRecArr, dtNewAlerts As DataTable
        Dim odAlerts As dAlerts
        Try
            str.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                str.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                str.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            str.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                       " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                       " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.ACCOUNTOPENED & ",AcTypeAlertParameters apOrg " & _
                       " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & _
                       " and A.AcNo=" & pAcno & " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.ACCOUNTOPENED)
            dtRecArr = OpenDataTable(str.ToString, "", True)
            If dtRecArr.Rows.Count = 0 Then Exit Sub
            'Preparing Data table For Insert
            Dim oBankParameters As New dBankParameters
            odAlerts = New dAlerts(oBankParameters.IsMobileServerEnable)
            dtNewAlerts = odAlerts.GetRecord(-1, Nothing, Nothing)
            ' Same fallback as the monthly loop: account-type settings stand in when the account
            ' has no ACCOUNTOPENED row of its own.
            If dtRecArr.Rows(0).IsNull("AcNo1") Then dtRecArr.Rows(0).Item("IsLive1") = dtRecArr.Rows(0).Item("IsLive2")
            If dtRecArr.Rows(0).IsNull("AcNo1") Then dtRecArr.Rows(0).Item("EmailAlert1") = dtRecArr.Rows(0).Item("EmailAlert2")
            ' Leaving here still runs the Finally cleanup.
            If Val(dtRecArr.Rows(0).Item("isLive1").ToString) = 0 Then Exit Sub
            If mBankNature = 19 Then dtRecArr.Rows(0).Item("EmailAllowed") = 1 : dtRecArr.Rows(0).Item("EmailAlert1") = 1
            If Val(dtRecArr.Rows(0).Item("EmailAllowed").ToString) = 0 Or (dtRecArr.Rows(0).Item("EmailID").ToString.Trim.Length = 0 Or dtRecArr.Rows(0).Item("EmailID").ToString.Trim = "@") Then dtRecArr.Rows(0).Item("EmailAlert1") = 0
            ' A missing cell number or provider disables mobile delivery for the new account.
            If Val(dtRecArr.Rows(0).Item("CellNo").ToString) = 0 OrElse Val(dtRecArr.Rows(0).Item("ProviderId").ToString) = 0 Then dtRecArr.Rows(0).Item("wapallowed") = 0
            ' No alert is written unless mobile or email delivery survives.
            If Val(dtRecArr.Rows(0).Item("wapallowed").ToString) <> 1 And Val(dtRecArr.Rows(0).Item("EmailAlert1").ToString) <> 1 Then Exit Sub
            NDR = dtNewAlerts.NewRow()
            NDR("CustomerNumber") = dtRecArr.Rows(0).Item("CustomerNumber")
            NDR("AcNo") = dtRecArr.Rows(0).Item("AcNo")
            NDR("MobileNumber") = dtRecArr.Rows(0).Item("CellNo")
            ' The template gets the account number to fill in.
            Dim Values As New Specialized.NameValueCollection
            Values.Add("AcNo", dtRecArr.Rows(0).Item("Acno").ToString)
            ' The template language comes from the customer's highest LangCode, or 0 when none
            ' exists.
            NDR("Message") = GetPushSMSString(AlertType.ACCOUNTOPENED, Values, CShort(Val(dtRecArr.Rows(0).Item("LangCode").ToString))) & ""
            Values.Clear()
            Values = Nothing

            ' The fixed welcome text is used only when the template returns a blank message.
            If NDR("Message").ToString.Trim = "" Then NDR("Message") = "Dear Customer, Thank you for opening New Account. Your Account Number is " & dtRecArr.Rows(0).Item("Acno").ToString

            If Val(dtRecArr.Rows(0).Item("wapallowed").ToString) = 1 Then
                NDR("MobileAlert") = 1
            Else
                NDR("MobileAlert") = 0
            End If
            NDR("Priority") = 1
            NDR("ProviderID") = dtRecArr.Rows(0).Item("ProviderId")
            NDR("EntryDate") = dWorkingDate
            NDR("NodeID") = pNode
            NDR("UserID") = pOpr
            NDR("AlertType") = AlertType.ACCOUNTOPENED
            If Val(dtRecArr.Rows(0).Item("EmailAlert1").ToString) = 1 Then
                NDR("Email") = dtRecArr.Rows(0).Item("EmailID")
                NDR("EmailAlert") = 1
                NDR("EmailSubject") = "New Account " & dtRecArr.Rows(0).Item("AcNo") & " " & mvarBankShortName
            Else
                NDR("EmailAlert") = 0
            End If
            ' The single row is always inserted through the non-snapshot path.
            dtNewAlerts.Rows.Add(NDR)
            'Updating Alert For Messages
            odAlerts.InsertUpdateRecord(dtNewAlerts)
        Catch ex As Exception
        Finally
            ' Temporary tables are released whether the method finished, exited early or failed.
            If dtRecArr IsNot Nothing Then
                dtRecArr.Rows.Clear()
                dtRecArr.Clear()
                dtRecArr.Dispose()
                dtRecArr = Nothing
            End If
            If dtNewAlerts IsNot Nothing Then
                dtNewAlerts.Rows.Clear()
                dtNewAlerts.Clear()
                dtNewAlerts.Dispose()
                dtNewAlerts = Nothing
            End If
            odAlerts = Nothing
            NDR = Nothing
        End Try
    End Sub

End Class
