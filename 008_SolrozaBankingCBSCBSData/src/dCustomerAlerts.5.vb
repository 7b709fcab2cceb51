' Generates two kinds of scheduled customer alerts: limit expiry on limit accounts, and
' recurring-deposit installments falling due. Each method reads the account-type alert parameters
' for its alert code and builds a temporary table of due-date windows. It then joins accounts,
' customers, cell numbers and optional per-account overrides to find items due inside the window
' and not yet covered by LastExecutedUpto. Each surviving row is checked for live, email and
' mobile flags and turned into a message row in a dAlerts table, and LastExecutedUpto is moved
' forward on the parameter rows. Both tables are saved in the same branch, on the snapshot
' connection or the default one, and the temporary table is removed in Finally.
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Collections.Specialized
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSPrint

Partial Public Class dCustomerAlerts
    Inherits DataCommon
    ''' <summary>
    ''' Finds active, authorised limit accounts whose RenewalDate lies in the configured window
    ''' after the last run, and queues one SMS and/or email alert per qualifying limit.
    ''' </summary>
    Public Sub GenerateLimitExpiryAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtAlertParameters As DataTable, dtCustomer As DataTable = Nothing, sSelectQuery As New StringBuilder, dtAlerts As dAlerts, dr As DataRow
        Dim dtTmp As DataTable = Nothing
        Dim tblName As String = ""
        Dim oParams As System.Collections.Specialized.NameValueCollection, count As Integer
        Dim drArr() As DataRow
        Try
            ' These parameter rows stay in memory because each alerted row later sets
            ' LastExecutedUpto on one of them, and the table is written back at the end. No rows
            ' means no account type is configured for this alert, so nothing runs.
            dtAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.LimitExpiry, "AcTypeAlertParameters", True)
            If dtAlertParameters.Rows.Count = 0 Then Exit Sub
            ' The name combines a timestamp down to hundredths of a second with the node and
            ' operator, so concurrent runs get separate tables. On SQL Server the # prefix makes
            ' it a session temp table; elsewhere it is an ordinary table that Finally must drop.
            If DBType = DataBaseTypeEnum.SQLSERVER Then tblName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr Else tblName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            ' The query below reads AcType, CurrencyCode, AlertCode, FromDueDate and ToDueDate
            ' from this table through the alias ap.
            CreateTemporaryTable(tblName, AlertType.LimitExpiry)
            sSelectQuery.Append("SELECT a.CustomerNumber, A.Acno, L.RenewalDate, L.LimitNumber, A.CurrencyCode, ")
            ' Only cell rows with a non-empty, non-zero number and a positive provider that exists
            ' in CellProviderMaster count. On Oracle, rownum <= 1 keeps one such row per customer.
            If DBType = DataBaseTypeEnum.Oracle Then
                sSelectQuery.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & _
                                  GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                                  "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & _
                                   GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                ' Top 1 with the same ordering in both subqueries makes CellNo and ProviderId come
                ' from the same row: the customer's lowest cell number.
                sSelectQuery.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                                    " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The left join yields AcNo1 only when the account has its own override row, and the
            ' account-type defaults arrive as IsLive2/EmailAlert2. Status 9 rows are excluded on
            ' both the account and the limit. The LastExecutedUpto test stops a renewal already
            ' covered by an earlier run from being alerted again.
            sSelectQuery.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                                " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                                " FROM LimitAccount L,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.LimitExpiry & "," & tblName & " ap,AcTypeAlertParameters apOrg " & _
                                " WHERE a.customernumber=cu.code and L.Acno = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                                " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                                " and " & GetIsNullForSQL() & "(L.Status,0) <> 9 " & _
                                " and (apOrg.LastExecutedUpto is null or L.RenewalDate > apOrg.LastExecutedUpto) " & _
                                " and L.RenewalDate between ap.FromDueDate and ap.ToDueDate ")
            dtCustomer = OpenDataTable(sSelectQuery.ToString, "", True)
            ' Exiting here still runs Finally, so the temporary table is cleaned up.
            If dtCustomer.Rows.Count = 0 Then Exit Sub
            dtAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            ' The returned table is the target for new alert rows and is later passed whole to
            ' InsertUpdateRecord.
            dtTmp = dtAlerts.GetRecord(-1, Nothing, Nothing)
            For count = 0 To dtCustomer.Rows.Count - 1
                ' With no account-level override, the account-type flags apply.
                If dtCustomer.Rows(count).IsNull("AcNo1") Then dtCustomer.Rows(count)("IsLive1") = dtCustomer.Rows(count)("IsLive2")
                If dtCustomer.Rows(count).IsNull("AcNo1") Then dtCustomer.Rows(count)("EmailAlert1") = dtCustomer.Rows(count)("EmailAlert2")
                ' Val of an empty string is 0, so a null live flag counts as not live.
                If Val(dtCustomer.Rows(count)("isLive1").ToString) = 0 Then GoTo Skip
                ' For a Customer_Web_Bank, email is forced on, but the address check that follows
                ' can still switch it off.
                If mBankNature = BankNatureEnum.Customer_Web_Bank Then dtCustomer.Rows(count)("EmailAllowed") = 1 : dtCustomer.Rows(count)("EmailAlert1") = 1
                ' An email alert is dropped when email is not allowed, the address is blank, or it
                ' is only "@".
                If Val(dtCustomer.Rows(count)("EmailAllowed").ToString) = 0 Or dtCustomer.Rows(count)("EmailID").ToString.Trim.Length = 0 Or dtCustomer.Rows(count)("EmailID").ToString.Trim = "@" Then dtCustomer.Rows(count)("EmailAlert1") = 0
                ' The cell subqueries return null when no qualifying cell exists; Val("") gives 0,
                ' so mobile alerts are turned off.
                If Val(dtCustomer.Rows(count)("CellNo").ToString) = 0 OrElse Val(dtCustomer.Rows(count)("ProviderId").ToString) = 0 Then dtCustomer.Rows(count)("wapallowed") = 0
                ' A row is skipped unless at least one channel, mobile or email, remains enabled.
                If Val(dtCustomer.Rows(count)("wapallowed").ToString) <> 1 And Val(dtCustomer.Rows(count)("EmailAlert1").ToString) <> 1 Then GoTo Skip
                dr = dtTmp.NewRow
                dr("CustomerNumber") = dtCustomer.Rows(count)("CustomerNumber")
                dr("AcNo") = dtCustomer.Rows(count)("AcNo")
                dr("MobileNumber") = dtCustomer.Rows(count)("CellNo")
                oParams = New Specialized.NameValueCollection
                oParams.Add("AcNo", dtCustomer.Rows(count)("Acno").ToString)
                ' Right returns the whole string when the account number has fewer than six
                ' characters.
                oParams.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtCustomer.Rows(count)("Acno").ToString, 6))
                oParams.Add("LimitNo", dtCustomer.Rows(count)("LimitNumber").ToString)
                ' Formatting with usCulture gives English month abbreviations whatever the thread
                ' culture is.
                oParams.Add("RenewalDate", CDate(dtCustomer.Rows(count)("RenewalDate")).ToString("dd/MMM/yyyy", usCulture))
                ' Appending "" turns a Nothing result into an empty string, so the blank check on
                ' the next step works when no template exists for this language.
                dr("Message") = GetPushSMSString(AlertType.LimitExpiry, oParams, CShort(Val(dtCustomer.Rows(count)("LangCode").ToString))) & ""
                oParams.Clear()
                oParams = Nothing
                ' This built-in English text is used whenever no template text came back.
                If dr("Message").ToString.Trim = "" Then dr("Message") = "Limit in A/c " & dtCustomer.Rows(count)("Acno") & "/" & dtCustomer.Rows(count)("LimitNumber") & " will expire on " _
                                                            & CDate(dtCustomer.Rows(count)("RenewalDate")).ToString("dd/MMM/yyyy", usCulture) & ". Please contact your branch to renew the same"
                If Val(dtCustomer.Rows(count)("wapallowed").ToString) = 1 Then dr("MobileAlert") = 1 Else dr("MobileAlert") = 0
                dr("Priority") = 1
                dr("ProviderID") = dtCustomer.Rows(count)("ProviderId")
                ' The bank working date is used, not the system clock.
                dr("EntryDate") = dWorkingDate
                dr("NodeID") = pNode
                dr("UserID") = pOpr
                dr("AlertType") = AlertType.LimitExpiry
                If Val(dtCustomer.Rows(count)("EmailAlert1").ToString) = 1 Then
                    dr("Email") = dtCustomer.Rows(count)("EmailID")
                    dr("EmailAlert") = 1
                    dr("EmailSubject") = "Limit Renewal Due " & dtCustomer.Rows(count)("AcNo") & " " & mvarBankShortName
                Else
                    dr("EmailAlert") = 0
                End If
                dtTmp.Rows.Add(dr)
                ' The parameter row is located by the account type derived from the account number
                ' and the currency. Indexing drArr(0) raises if nothing matches, and Catch
                ' rethrows that error.
                drArr = dtAlertParameters.Select("AcType=" & gAccountType(dtCustomer.Rows(count)("AcNo")) & " and CurrencyCode='" & dtCustomer.Rows(count)("CurrencyCode") & "' ")
                ' Advancing to the window end ToDueDate means the next run ignores renewals dated
                ' up to it. Several alerts for one account type write the same value.
                drArr(0)("LastExecutedUpto") = dtCustomer.Rows(count)("ToDueDate")
Skip:
            Next
            ' When every row was skipped, nothing is saved, so the LastExecutedUpto changes made
            ' in memory are also discarded and the window is not advanced.
            If dtTmp.Rows.Count > 0 Then
                ' In snapshot mode both saves go through cnSP inside BeginTrnObject; otherwise
                ' each uses its default connection.
                If blnIsFromSnapshot Then dtAlerts.InsertUpdateRecordBYSS(dtTmp, cnSP, BeginTrnObject) : UpdateDataTable(dtAlertParameters, True, cnSP, BeginTrnObject) Else dtAlerts.InsertUpdateRecord(dtTmp) : UpdateDataTable(dtAlertParameters, True)
            End If
        Catch ex As Exception
            ' Rethrows unchanged so the caller sees the original stack trace.
            Throw
        Finally
            ' Closing the connection ends the SQL Server session, which discards the # table.
            ' Other databases need an explicit drop.
            If DBType = DataBaseTypeEnum.SQLSERVER Then cnClose() Else DropTableExist(tblName, True)
            ' Clears and disposes the working tables so large result sets are released promptly.
            If Not dtCustomer Is Nothing Then dtCustomer.Rows.Clear() : dtCustomer.Clear() : dtCustomer.Dispose() : dtCustomer = Nothing
            If Not dtTmp Is Nothing Then dtTmp.Rows.Clear() : dtTmp.Clear() : dtTmp.Dispose() : dtTmp = Nothing
            dtAlerts = Nothing : dr = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as GenerateLimitExpiryAlerts, but selects recurring-deposit
    ''' installments whose InstallmentDueDate falls in the configured window, and builds
    ''' installment-due messages.
    ''' </summary>
    Public Sub GenerateRDInstallmentDueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtAlertParameters As DataTable, dtCustomer As DataTable = Nothing, sSelectQuery As New StringBuilder
        Dim dtTmp As DataTable = Nothing
        Dim tblName As String = ""
        Dim oParams As System.Collections.Specialized.NameValueCollection, count As Integer, dtAlerts As dAlerts, dr As DataRow
        Dim drArr() As DataRow
        Try
            ' Parameters for the RD installment alert code; an empty set ends the run before any
            ' table is created.
            dtAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.RDInstallmentDue, "AcTypeAlertParameters", True)
            If dtAlertParameters.Rows.Count = 0 Then Exit Sub
            ' Same per-call table naming as the limit-expiry method: session temp table on SQL
            ' Server, ordinary table elsewhere.
            If DBType = DataBaseTypeEnum.SQLSERVER Then tblName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr Else tblName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            CreateTemporaryTable(tblName, AlertType.RDInstallmentDue)
            ' Each DepositMaster row for the account yields its own alert, so one account can
            ' produce several.
            sSelectQuery.Append("SELECT a.CustomerNumber, A.Acno, d.DepositNumber, d.InstallmentDueDate, d.InstallmentAmount, A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                sSelectQuery.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & _
                                  GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                                  "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & _
                                   GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                ' Same cell choice as before: the lowest qualifying cell number, with the matching
                ' provider.
                sSelectQuery.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                                    " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The AccountType join limits rows to types with BaseType 6 and SchemeNature 'R'.
            ' Deposits with status 9 or a non-positive installment amount are excluded, and
            ' LastExecutedUpto again blocks installments already alerted.
            sSelectQuery.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                                " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                                " FROM DepositMaster d,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.RDInstallmentDue & "," & tblName & " ap,AcTypeAlertParameters apOrg, AccountType at " & _
                                " WHERE a.customernumber=cu.code and d.Acno = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                                " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                                " and a.actype=at.code and a.currencycode=at.currencycode and at.BaseType = 6 AND at.SchemeNature = 'R' and " & GetIsNullForSQL() & "(D.Status,0) <> 9 And " & GetIsNullForSQL() & "(D.InstallmentAmount,0) > 0 " & _
                                " and (apOrg.LastExecutedUpto is null or d.InstallmentDueDate > apOrg.LastExecutedUpto) " & _
                                " and d.InstallmentDueDate between ap.FromDueDate and ap.ToDueDate ")
            dtCustomer = OpenDataTable(sSelectQuery.ToString, "", True)
            ' Finally still runs on this early exit and removes the temporary table.
            If dtCustomer.Rows.Count = 0 Then Exit Sub
            dtAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            dtTmp = dtAlerts.GetRecord(-1, Nothing, Nothing)
            For count = 0 To dtCustomer.Rows.Count - 1
                ' Falls back to the account-type live and email flags when the account has no
                ' override row.
                If dtCustomer.Rows(count).IsNull("AcNo1") Then dtCustomer.Rows(count)("IsLive1") = dtCustomer.Rows(count)("IsLive2")
                If dtCustomer.Rows(count).IsNull("AcNo1") Then dtCustomer.Rows(count)("EmailAlert1") = dtCustomer.Rows(count)("EmailAlert2")
                If Val(dtCustomer.Rows(count)("isLive1").ToString) = 0 Then GoTo Skip
                If mBankNature = BankNatureEnum.Customer_Web_Bank Then dtCustomer.Rows(count)("EmailAllowed") = 1 : dtCustomer.Rows(count)("EmailAlert1") = 1
                If Val(dtCustomer.Rows(count)("EmailAllowed").ToString) = 0 Or dtCustomer.Rows(count)("EmailID").ToString.Trim.Length = 0 Or dtCustomer.Rows(count)("EmailID").ToString.Trim = "@" Then dtCustomer.Rows(count)("EmailAlert1") = 0
                ' Mobile delivery is disabled when no usable cell number or provider was found.
                If Val(dtCustomer.Rows(count)("CellNo").ToString) = 0 OrElse Val(dtCustomer.Rows(count)("ProviderId").ToString) = 0 Then dtCustomer.Rows(count)("wapallowed") = 0
                If Val(dtCustomer.Rows(count)("wapallowed").ToString) <> 1 And Val(dtCustomer.Rows(count)("EmailAlert1").ToString) <> 1 Then GoTo Skip
                dr = dtTmp.NewRow
                dr("CustomerNumber") = dtCustomer.Rows(count)("CustomerNumber")
                dr("AcNo") = dtCustomer.Rows(count)("AcNo")
                dr("MobileNumber") = dtCustomer.Rows(count)("CellNo")
                oParams = New Specialized.NameValueCollection
                oParams.Add("CurrencyCode", dtCustomer.Rows(count)("CurrencyCode").ToString)
                ' Amount is rendered with two decimals, for example 500 becomes "500.00".
                ' Appending "" first lets Val handle a null amount.
                oParams.Add("InstallmentAmount", Val(dtCustomer.Rows(count)("InstallmentAmount") & "").ToString("0.00"))
                oParams.Add("AcNo", dtCustomer.Rows(count)("Acno").ToString)
                oParams.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtCustomer.Rows(count)("Acno").ToString, 6))
                oParams.Add("DepositNumber", dtCustomer.Rows(count)("DepositNumber").ToString)
                oParams.Add("InstallmentDueDate", CDate(dtCustomer.Rows(count)("InstallmentDueDate")).ToString("dd/MMM/yyyy", usCulture))
                ' Template lookup uses the customer's highest LangCode; Val of a null code gives
                ' 0.
                dr("Message") = GetPushSMSString(AlertType.RDInstallmentDue, oParams, CShort(Val(dtCustomer.Rows(count)("LangCode").ToString))) & ""
                oParams.Clear()
                oParams = Nothing
                ' Built-in English fallback repeating the currency, amount, account, deposit
                ' number and due date used for the template.
                If dr("Message").ToString.Trim = "" Then dr("Message") = "RD Installment of " & dtCustomer.Rows(count)("CurrencyCode") & " " & Val(dtCustomer.Rows(count)("InstallmentAmount") & "").ToString("0.00") & " for A/c " & dtCustomer.Rows(count)("Acno") & " Dep No. " & dtCustomer.Rows(count)("DepositNumber") & " will be due on " _
                                                            & CDate(dtCustomer.Rows(count)("InstallmentDueDate")).ToString("dd/MMM/yyyy", usCulture)
                ' MobileAlert mirrors the wapallowed flag after the cell-number check above.
                If Val(dtCustomer.Rows(count)("wapallowed").ToString) = 1 Then dr("MobileAlert") = 1 Else dr("MobileAlert") = 0
                dr("Priority") = 1
                dr("ProviderID") = dtCustomer.Rows(count)("ProviderId")
                dr("EntryDate") = dWorkingDate
                dr("NodeID") = pNode
                dr("UserID") = pOpr
                dr("AlertType") = AlertType.RDInstallmentDue
                If Val(dtCustomer.Rows(count)("EmailAlert1").ToString) = 1 Then
                    dr("Email") = dtCustomer.Rows(count)("EmailID")
                    dr("EmailAlert") = 1
                    dr("EmailSubject") = "RD Installment Due " & dtCustomer.Rows(count)("AcNo") & " " & mvarBankShortName
                Else
                    dr("EmailAlert") = 0
                End If
                dtTmp.Rows.Add(dr)
                ' Same parameter-row lookup as for limits; drArr(0) assumes a match exists.
                drArr = dtAlertParameters.Select("AcType=" & gAccountType(dtCustomer.Rows(count)("AcNo")) & " and CurrencyCode='" & dtCustomer.Rows(count)("CurrencyCode") & "' ")
                ' Moves the window forward so installments due up to ToDueDate are not alerted
                ' again.
                drArr(0)("LastExecutedUpto") = dtCustomer.Rows(count)("ToDueDate")
Skip:
            Next
            ' Without any alert rows, the parameter changes are not saved either.
            If dtTmp.Rows.Count > 0 Then
                ' Snapshot mode shares cnSP and BeginTrnObject for both saves.
                If blnIsFromSnapshot Then dtAlerts.InsertUpdateRecordBYSS(dtTmp, cnSP, BeginTrnObject) : UpdateDataTable(dtAlertParameters, True, cnSP, BeginTrnObject) Else dtAlerts.InsertUpdateRecord(dtTmp) : UpdateDataTable(dtAlertParameters, True)

            End If
        Catch ex As Exception
            Throw
        Finally
            ' Removes the working table: the session ends on SQL Server, and the table is dropped
            ' explicitly elsewhere.
            If DBType = DataBaseTypeEnum.SQLSERVER Then cnClose() Else DropTableExist(tblName, True)
            If Not dtCustomer Is Nothing Then dtCustomer.Rows.Clear() : dtCustomer.Clear() : dtCustomer.Dispose() : dtCustomer = Nothing
            If Not dtTmp Is Nothing Then dtTmp.Rows.Clear() : dtTmp.Clear() : dtTmp.Dispose() : dtTmp = Nothing
            dtAlerts = Nothing : dr = Nothing
        End Try
    End Sub

End Class
