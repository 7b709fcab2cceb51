' Queues customer alerts through dAlerts on two paths: a timer pass that finds customers of base
' type 3 whose anniversary date falls in a due window, and an input call that reports a limit
' change on one account. Both paths query the recipient with one mobile number and provider, fill
' missing per-customer or per-account settings from type-level defaults, turn off channels that
' cannot be used, build the text from a template with a fixed English fallback, and save through
' dAlerts.InsertUpdateRecord. A recipient with neither mobile nor email enabled gets no row. The
' SQL text is built differently for Oracle and SQL Server.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Functions
Imports System.Text
Imports System.Math
Partial Public Class dCustomerAlerts
	Inherits DataCommon

#Region "Timer Generated Operations"

       ''' <summary>
       ''' Writes one licence-expiry reminder per qualifying customer, then moves each customer
       ''' type's LastExecutedUpto forward so the same anniversaries are not picked up again. pNode
       ''' and pOpr go into every alert row and into the temporary table name.
       ''' </summary>
       Public Sub GenerateReistrationDateExpire(ByVal pNode As Integer, ByVal pOpr As Integer)
           Dim aParameterRecords() As DataRow
           Dim drNewRow As DataRow

           Dim dtParameter As DataTable
           Dim dtCustomers As DataTable = Nothing
           Dim dtAlert As DataTable = Nothing
           Dim dalert As dAlerts
           Dim sqlStr As New StringBuilder
           Dim mTempCustTableName As String = ""

           Try

               ' These rows are the type-level defaults for this alert. They are updated in place
               ' later and written back at the end, so they are loaded before any other work.
               dtParameter = OpenDataTable("Select * from CustTypeAlertParameters where AlertCode=" & AlertType.LicenceExpireReminder, "CustTypeAlertParameters", True)
               If dtParameter.Rows.Count = 0 Then Exit Sub

               ' The name ends with a timestamp down to hundredths of a second plus node and
               ' operator, so parallel runs get different tables. On SQL Server the # prefix makes
               ' it a session temp table, which goes away when the connection closes in Finally.
               If DBType = DataBaseTypeEnum.SQLSERVER Then
                   mTempCustTableName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
               Else
                   mTempCustTableName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
               End If
               ' The main query joins this table as cp and reads CustomerBaseType, CustomerType,
               ' AlertCode, FromDueDate and ToDueDate from it, so it must be built before the
               ' query runs.
               Call CreateCustTemporaryTable(mTempCustTableName, AlertType.LicenceExpireReminder)

               sqlStr.Append("SELECT cu.Code,cu.BaseType,cu.Customertype, cu.AnniversaryDate, cu.Title, cu.Name,cu.RegistrationNo, cu.BaseType,cu.RegistrationDate,cu.AnniversaryDate, ")
               ' Both branches return one mobile number and its provider per customer, counting
               ' only rows with a non-empty number and a provider above zero. SQL Server takes the
               ' lowest CellNo by sort order. Oracle takes whichever qualifying row rownum returns
               ' first.
               If DBType = DataBaseTypeEnum.ORACLE Then
                   sqlStr.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
                   ' NewAnniversaryDate keeps the anniversary's day and month and gives it a year
                   ' from the window. Example: the anniversary is 15 Mar and the window runs from
                   ' December of year Y to March of year Y+1. 15 Mar Y is not in the window, so
                   ' the result is 15 Mar Y+1. If day-month plus FromDueDate's year is not a valid
                   ' date (29 Feb in a non-leap year), ToDueDate's year is used.
                   sqlStr.Append(",case " _
                                 & " when isdate(to_char(cu.AnniversaryDate,'dd-MON-') || to_char(cp.FromDueDate,'yyyy')) = 0 " _
                                 & " then cast(to_char(cu.AnniversaryDate,'dd-MON-') || to_char(cp.ToDueDate,'yyyy') as date) " _
                                 & " when cast(to_char(cu.AnniversaryDate,'dd-MON-') " _
                                 & " || to_char(cp.FromDueDate,'yyyy') as date) between cp.FromDueDate and cp.ToDueDate " _
                               & " then cast(to_char(cu.AnniversaryDate,'dd-MON-') " _
                                 & " || to_char(cp.FromDueDate,'yyyy') as date) " _
                               & " else cast(to_char(cu.AnniversaryDate,'dd-MON-') " _
                                 & " || to_char(cp.ToDueDate,'yyyy') as date)" _
                         & " end as NewAnniversaryDate ")
               Else
                   sqlStr.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " _
                                 & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
                   sqlStr.Append(",case " _
                                 & " when isdate(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar)) = 0 " _
                                 & " then cast(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar) as datetime) " _
                                 & " when cast(convert(varchar(6),cu.AnniversaryDate,106) " _
                                 & " + cast(year(cp.FromDueDate) as varchar) as datetime) between cp.FromDueDate and cp.ToDueDate " _
                               & " then cast(convert(varchar(6),cu.AnniversaryDate,106) " _
                                 & " + cast(year(cp.FromDueDate) as varchar) as datetime) " _
                               & " else cast(convert(varchar(6),cu.AnniversaryDate,106) " _
                                 & " + cast(year(cp.ToDueDate) as varchar) as datetime)" _
                         & " end as NewAnniversaryDate ")
               End If

               ' cuap is left-joined, so Code1 is null when the customer has no own settings for
               ' this alert. cpOrg is the matching type-level row. The LastExecutedUpto test skips
               ' anniversaries that an earlier run has already covered.
               sqlStr.Append(",cp.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,cuap.LangCode, " _
                             & " cuap.CustId Code1,cuap.IsLive IsLive1,cuap.EmailAlert EmailAlert1,cpOrg.IsLive IsLive2,cpOrg.EmailAlert EmailAlert2 " _
                             & " FROM Customer cu" _
                             & " Left Outer Join customeralertparameters cuap on cu.code=cuap.custid and cuap.AlertCode=" & AlertType.LicenceExpireReminder & "," & mTempCustTableName & " cp,CustTypeAlertParameters cpOrg " _
                             & " Where cu.basetype =3 " _
                             & " And " & GetIsNullForSQL() & "(cu.Status,0) <> 9 and cu.Authorised=0 " _
                             & " and " & GetIsNullForSQL() & "(cu.Death,0)=0  " _
                             & " and cu.basetype=cp.CustomerBaseType and cu.Customertype=cp.CustomerType and cp.CustomerBaseType=cpOrg.CustomerBaseType and cp.Customertype=cpOrg.Customertype and cp.AlertCode=cpOrg.AlertCode " _
                             & " and (cpOrg.LastExecutedUpto is null or cu.AnniversaryDate > cpOrg.LastExecutedUpto) ")
               'only get the records that are not already reported
               sqlStr.Append(" and cu.AnniversaryDate is not null ")
               ' Only customers whose actual stored anniversary date lies inside the due window
               ' are returned.
               sqlStr.Append(" and cu.AnniversaryDate between cp.FromDueDate and cp.ToDueDate")
               dtCustomers = OpenDataTable(sqlStr.ToString, "", True)
               If dtCustomers.Rows.Count = 0 Then Exit Sub

               With New dBankParameters
                   dalert = New dAlerts(.IsMobileServerEnable)
               End With
               dtAlert = dalert.GetRecord(-1, Nothing, Nothing)
               Dim XJ As Integer

               ' A customer is processed only if the merged IsLive1 is non-zero and at least one
               ' of mobile or email survives the checks below.
               For XJ = 0 To dtCustomers.Rows.Count - 1
                   ' With no customer-level row, the type-level IsLive and EmailAlert settings
                   ' apply.
                   If dtCustomers.Rows(XJ).IsNull("Code1") Then dtCustomers.Rows(XJ)("IsLive1") = dtCustomers.Rows(XJ)("IsLive2")
                   If dtCustomers.Rows(XJ).IsNull("Code1") Then dtCustomers.Rows(XJ)("EmailAlert1") = dtCustomers.Rows(XJ)("EmailAlert2")

                   If Val(dtCustomers.Rows(XJ)("isLive1").ToString) = 0 Then Continue For

                   ' For Islamic banks email is switched on here, but the address check that
                   ' follows can still switch it off.
                   If mBankNature = BankNatureEnum.IslamicBank Then
                       dtCustomers.Rows(XJ)("EmailAllowed") = 1
                       dtCustomers.rows(xj)("EmailAlert1") = 1
                   End If

                   ' An empty address, or one that is only "@", turns off email even when the
                   ' customer allows it.
                   If Val(dtCustomers.Rows(XJ)("EmailAllowed").ToString) = 0 Or (dtCustomers.Rows(XJ)("EmailID").ToString.Trim.Length = 0 Or ((dtCustomers.Rows(XJ)("EmailID").ToString.Trim = "@")) = True) Then
                       dtCustomers.rows(xj)("EmailAlert1") = 0
                   End If

                   'check Cell Numbers markted as primary and they are not active then do not send
                   If Val(dtCustomers.Rows(XJ)("CellNo").ToString) = 0 OrElse Val(dtCustomers.Rows(XJ)("ProviderId").ToString) = 0 Then
                       ' Without a usable number and provider, the mobile channel is cleared for
                       ' this row only.
                       dtCustomers.Rows(XJ)("wapallowed") = 0
                   End If

                   ' Uses a non-short-circuit And. Both values are plain reads, so evaluating both
                   ' changes nothing.
                   If Val(dtCustomers.Rows(XJ)("wapallowed").ToString) <> 1 And Val(dtCustomers.Rows(XJ)("EmailAlert1").ToString) <> 1 Then Continue For
                   'create new row for customer
                   drNewRow = dtAlert.NewRow
                   drNewRow("CustomerNumber") = dtCustomers.Rows(XJ)("Code")
                   ' Licence reminders are tied to the customer, not an account, so AcNo is 0.
                   drNewRow("AcNo") = 0
                   drNewRow("MobileNumber") = dtCustomers.Rows(XJ)("CellNo")
                   Dim tmpNameValue As New Specialized.NameValueCollection
                   tmpNameValue.Add("Title", dtCustomers.Rows(XJ)("Title").ToString.Trim)
                   tmpNameValue.Add("Name", dtCustomers.Rows(XJ)("Name").ToString.Trim)
                   ' The template gets Title and Name in the customer's language. Appending ""
                   ' turns a Nothing result into an empty string, which the next check treats as
                   ' no template.
                   drNewRow("Message") = GetPushSMSString(AlertType.LicenceExpireReminder, tmpNameValue, Val(dtCustomers.Rows(XJ)("LangCode").ToString)) & ""
                   tmpNameValue.Clear()
                   tmpNameValue = Nothing
                   If drNewRow("Message").ToString.Trim = "" Then
                       ' The fallback text shows the stored anniversary date, not
                       ' NewAnniversaryDate.
                       drNewRow("Message") = "Dear " & dtCustomers.Rows(XJ)("Name").ToString.Trim & ". Licence of your Registration No. " & dtCustomers.Rows(XJ)("RegistrationNo").ToString.Trim & " will be expire on : " & CDate(dtCustomers.Rows(XJ)("AnniversaryDate")).ToString("dd-MMM-yyyy")
                   End If
                   If Val(dtCustomers.Rows(XJ)("wapallowed").ToString) = 1 Then
                       drNewRow("MobileAlert") = 1
                   Else
                       drNewRow("MobileAlert") = 0
                   End If
                   drNewRow("Priority") = 1
                   drNewRow("ProviderID") = dtCustomers.Rows(XJ)("ProviderId")
                   Dim newFromDate As Date
                   newFromDate = (dtCustomers.Rows(XJ)("NewAnniversaryDate"))
                   ' Scheduled for 09:00, using the year and day of NewAnniversaryDate and the
                   ' month of AnniversaryDate. Example: NewAnniversaryDate 15 Mar Y+1 gives an
                   ' entry at 15 Mar Y+1 09:00.
                   drNewRow("EntryDate") = New DateTime(newFromDate.Year, CDate(dtCustomers.Rows(XJ)("AnniversaryDate")).Month, newFromDate.Day, 9, 0, 0)
                   drNewRow("NodeID") = pNode
                   drNewRow("UserID") = pOpr
                   drNewRow("AlertType") = AlertType.LicenceExpireReminder

                   If Val(dtCustomers.Rows(XJ)("EmailAlert1").ToString) = 1 Then
                       drNewRow("Email") = dtCustomers.Rows(XJ)("EmailID")
                       drNewRow("EmailAlert") = 1
                       drNewRow("EmailSubject") = "Registration Licence Expire For:  " & dtCustomers.Rows(XJ)("Code") & " " & mvarBankShortName
                   Else
                       drNewRow("EmailAlert") = 0
                   End If

                   'add row into Alerts table
                   dtAlert.Rows.Add(drNewRow)
                   ' Finds the in-memory parameter row for this customer's base type and customer
                   ' type, and sets its LastExecutedUpto to the window end. Each later customer of
                   ' the same type sets the same value again.
                   aParameterRecords = dtParameter.Select("CustomerBaseType=" & dtCustomers.Rows(XJ)("BaseType") & " and CustomerType=" & dtCustomers.Rows(XJ)("Customertype") & " ")
                   aParameterRecords(0)("LastExecutedUpto") = dtCustomers.Rows(XJ)("ToDueDate")
               Next XJ

               ' Alerts and the advanced LastExecutedUpto values are saved together, and only if
               ' at least one alert was built. Otherwise the parameter table stays as it was.
               If dtAlert.Rows.Count > 0 Then
                   dalert.InsertUpdateRecord(dtAlert)
                   UpdateDataTable(dtParameter, True)
               End If

           Catch ex As Exception
               Throw
           Finally
               ' On SQL Server, closing the connection removes the # temp table. On Oracle the
               ' table is a normal table and is dropped by name. The Finally block runs on early
               ' Exit Sub as well as on errors.
               If DBType = DataBaseTypeEnum.SQLSERVER Then
                   Call cnClose()
               Else
                   Call DropTableExist(mTempCustTableName, True)
               End If
               If Not dtCustomers Is Nothing Then
                   dtCustomers.Rows.Clear()
                   dtCustomers.Clear()
                   dtCustomers.Dispose()
                   dtCustomers = Nothing
               End If
               If Not dtAlert Is Nothing Then
                   dtAlert.Rows.Clear()
                   dtAlert.Clear()
                   dtAlert.Dispose()
                   dtAlert = Nothing
               End If
               dalert = Nothing
               drNewRow = Nothing
           End Try
       End Sub

#End Region

#Region "Input Operations"
       ''' <summary>
       ''' Builds one immediate alert telling the account holder that limit pLimitNo on account
       ''' pAcNo changed from the old amount to the new amount. It is stamped with the working date
       ''' and saved straight away.
       ''' </summary>
       Public Sub GenerateLimitCorrectionAlert(pAcNo As Long, pLimitNo As Short, pOldLimitAmount As Decimal, pNewLimitAmount As Decimal, pNode As Integer, pOpr As Integer)
           Dim drNewRow As DataRow
           Dim dtAlert As DataTable = Nothing
           Dim dtAccDetails As DataTable = Nothing
           Dim sqlStr As New StringBuilder
           Dim dalert As dAlerts
           Try
               sqlStr.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, cu.Title, cu.Name, ")
               If DBType = DataBaseTypeEnum.ORACLE Then
                   sqlStr.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
               Else
                   ' Chooses a single mobile number and provider for the account's customer, using
                   ' the same rules as the licence reminder.
                   sqlStr.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " _
                                 & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
               End If
               ' LangCode is the highest language code in any of the customer's alert parameter
               ' rows. aap is left-joined, so AcNo1 is null when the account has no own setting
               ' for this alert. apOrg supplies the defaults for the account's type and currency.
               sqlStr.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " _
                             & " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " _
                             & " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.LimitAmountModified & ",AcTypeAlertParameters apOrg " _
                             & " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 " _
                             & " and A.AcNo=" & pAcNo _
                             & " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.LimitAmountModified)
               dtAccDetails = OpenDataTable(sqlStr.ToString, "", True)
               ' Only row 0 is used. The query filters on one account number, so no match means no
               ' alert.
               If dtAccDetails.Rows.Count = 0 Then Exit Sub

               With New dBankParameters
                   dalert = New dAlerts(.IsMobileServerEnable)
               End With
               dtAlert = dalert.GetRecord(-1, Nothing, Nothing)

               ' With no account-level row, the account-type defaults for IsLive and EmailAlert
               ' apply.
               If dtAccDetails.Rows(0).IsNull("AcNo1") = True Then dtAccDetails.Rows(0)("IsLive1") = dtAccDetails.Rows(0)("IsLive2")
               If dtAccDetails.Rows(0).IsNull("AcNo1") = True Then dtAccDetails.Rows(0)("EmailAlert1") = dtAccDetails.Rows(0)("EmailAlert2")
               ' Not live means nothing is written and dAlerts is not called.
               If Val(dtAccDetails.Rows(0)("isLive1").ToString) = 0 Then Exit Sub
               If mBankNature = BankNatureEnum.IslamicBank Then
                   dtAccDetails.Rows(0)("EmailAllowed") = 1
                   dtAccDetails.rows(0)("EmailAlert1") = 1
               End If
               ' Email needs EmailAllowed set and an address other than blank or "@". The
               ' Islamic-bank override above does not bypass this check.
               If Val(dtAccDetails.Rows(0)("EmailAllowed").ToString) = 0 Or (dtAccDetails.Rows(0)("EmailID").ToString.Trim.Length = 0 Or ((dtAccDetails.Rows(0)("EmailID").ToString.Trim = "@")) = True) Then
                   dtAccDetails.rows(0)("EmailAlert1") = 0
               End If
               'check Cell Numbers markted as primary and they are not active then do not send
               If Val(dtAccDetails.Rows(0)("CellNo").ToString) = 0 OrElse val(dtAccDetails.Rows(0)("ProviderId").ToString) = 0 Then
                   dtAccDetails.Rows(0)("wapallowed") = 0
               End If
               ' If neither channel is still enabled, no alert row is created.
               If Val(dtAccDetails.Rows(0)("wapallowed").ToString) <> 1 And Val(dtAccDetails.Rows(0)("EmailAlert1").ToString) <> 1 Then Exit Sub

               drNewRow = dtAlert.NewRow
               drNewRow("CustomerNumber") = dtAccDetails.Rows(0)("CustomerNumber")
               drNewRow("AcNo") = dtAccDetails.Rows(0)("AcNo")
               drNewRow("MobileNumber") = dtAccDetails.Rows(0)("CellNo")
               Dim tmpNameValue As New Specialized.NameValueCollection
               tmpNameValue.Add("AcNo", dtAccDetails.Rows(0)("Acno").ToString)
               ' ShortAcNo holds the last six characters of the account number. Example:
               ' 1020304050 gives "304050", and shorter numbers are kept whole.
               tmpNameValue.Add("ShortAcNo", Right(dtAccDetails.Rows(0)("Acno").ToString, 6))
               ' The amounts are formatted to two decimals, so 1500 becomes "1500.00" both in the
               ' template values and in the fallback text.
               tmpNameValue.Add("OldLimitAmount", pOldLimitAmount.ToString("0.00"))
               tmpNameValue.Add("NewLimitAmount", pNewLimitAmount.ToString("0.00"))
               tmpNameValue.Add("LimitNo", pLimitNo)
               tmpNameValue.Add("Title", dtAccDetails.Rows(0)("Title").ToString.Trim)
               tmpNameValue.Add("Name", dtAccDetails.Rows(0)("Name").ToString.Trim)
               drNewRow("Message") = GetPushSMSString(AlertType.LimitAmountModified, tmpNameValue, Val(dtAccDetails.Rows(0)("LangCode").ToString)) & ""
               tmpNameValue.Clear()
               tmpNameValue = Nothing
               If drNewRow("Message").ToString.Trim = "" Then
                   ' Used only when no template text comes back. Title and Name are joined and
                   ' trimmed, so a blank title leaves no leading space.
                   drNewRow("Message") = "Dear " & (dtAccDetails.Rows(0)("Title") & " " & dtAccDetails.Rows(0)("Name")).ToString.Trim & ", Limit Amount of Account " & dtAccDetails.Rows(0)("AcNo") & " / " & pLimitNo & " is Changed From " & pOldLimitAmount.ToString("0.00") & " to " & pNewLimitAmount.ToString("0.00")
               End If
               If Val(dtAccDetails.Rows(0)("wapallowed").ToString) = 1 Then
                   drNewRow("MobileAlert") = 1
               Else
                   drNewRow("MobileAlert") = 0
               End If
               drNewRow("Priority") = 1
               drNewRow("ProviderID") = dtAccDetails.Rows(0)("ProviderId")
               ' Unlike the timer path, the alert is stamped with the current working date rather
               ' than a computed future time.
               drNewRow("EntryDate") = dWorkingDate
               drNewRow("NodeID") = pNode
               drNewRow("UserID") = pOpr
               drNewRow("AlertType") = AlertType.LimitAmountModified

               If Val(dtAccDetails.Rows(0)("EmailAlert1").ToString) = 1 Then
                   drNewRow("Email") = dtAccDetails.Rows(0)("EmailID")
                   drNewRow("EmailAlert") = 1
                   drNewRow("EmailSubject") = "Limit Amount Changed " & dtAccDetails.Rows(0)("AcNo") & " / " & pLimitNo & " " & mvarBankShortName
               Else
                   drNewRow("EmailAlert") = 0
               End If

               'add row into Alerts table
               dtAlert.Rows.Add(drNewRow)
               ' The table holds just this one row, so each call saves at most one alert.
               dalert.InsertUpdateRecord(dtAlert)

           Catch ex As Exception
           Finally
               If Not dtAccDetails Is Nothing Then
                   dtAccDetails.Rows.Clear()
                   dtAccDetails.Clear()
                   dtAccDetails.Dispose()
                   dtAccDetails = Nothing
               End If
               If Not dtAlert Is Nothing Then
                   dtAlert.Rows.Clear()
                   dtAlert.Clear()
                   dtAlert.Dispose()
                   dtAlert = Nothing
               End If
               dalert = Nothing
               drNewRow = Nothing
           End Try
       End Sub
#End Region


End Class
