' Builds customer SMS and email alerts for two due-date events: bank guarantees nearing expiry and
' stock statements nearing their due date. Both methods follow the same pipeline. First they load
' the per-account-type alert settings for one alert code and create a temporary table of due
' windows. Then they run one query joining accounts, customers, cell details and those windows,
' and filter each row through the channel rules. Finally they add the surviving rows to an alert
' table from dAlerts and save them with the advanced LastExecutedUpto watermark.
Imports System.Text
Imports System.Collections.Specialized
Imports System.Data.Common
Partial Public Class dCustomerAlerts
  Inherits DataCommon
  ''' <summary>
  ''' Generates bank guarantee expiry alerts. pNode and pOpr are stamped on every alert row and also
  ''' make the temporary table name distinct.
  ''' </summary>
  Public Sub GenerateBankGuaranteeExpiryAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
    Dim drTemp() As DataRow
    Dim drNew As DataRow
    Dim dtFDAlerts As DataTable
    Dim dtCBAlerts As DataTable
    Dim dtCustomerAlertParameters As DataTable
    Dim da As dAlerts
    Dim sAlertAccounts As New StringBuilder
    Dim sTempTableName As String = ""
    Try
      ' Holds the per-type settings for this alert code, keyed by AcType and CurrencyCode. The
      ' method stops at once if no type is configured, and the same table is written back at the
      ' end as the watermark store.
      dtFDAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & CType(Enums.EnumClass.AlertType.BANK_GUARANTEE_MATURITY_ALERTS, Integer), "AcTypeAlertParameters", True)
      If dtFDAlerts.Rows.Count = 0 Then Exit Sub
      ' SQL Server treats a name starting with # as a session-local temporary table. The timestamp
      ' to hundredths plus node and operator keeps concurrent runs apart; for example, node 3 and
      ' operator 12 give a name ending in "312".
      If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
        sTempTableName = "#tmpAP" & System.DateTime.Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
      Else
        sTempTableName = "tmpAP" & System.DateTime.Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
      End If
      ' Must run before the query is built, because the query joins this table as ap for
      ' FromDueDate and ToDueDate per type and currency.
      CreateTemporaryTable(sTempTableName, Enums.EnumClass.AlertType.BANK_GUARANTEE_MATURITY_ALERTS)
      sAlertAccounts.Append("SELECT a.CustomerNumber, A.Acno, L.ExpiryDate, L.GuaranteeNo, L.Amount, " & _
                    "A.CurrencyCode, ")
      ' Both branches pick one registered cell number and provider per customer, skipping blank
      ' numbers and a zero provider. Oracle limits with rownum; the other branch uses Top 1
      ' ordered by CellNo and ProviderID.
      If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
        sAlertAccounts.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
      Else
        sAlertAccounts.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, " & _
                              "CellProviderMaster P where C.ProviderId = P.Code and " & _
                              "C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and " & _
                              "C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  " & _
                              "ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where " & _
                              "C.ProviderId = P.Code and C.CustId = a.customernumber and " & _
                              "isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
      End If

      ' The left join to accountalertparameters gives account-level overrides in the "1" columns,
      ' with type-level defaults in the "2" columns. The LastExecutedUpto test stops guarantees
      ' already alerted in an earlier run from being picked again, and only authorised guarantees
      ' with status 1 or 3 and a positive amount qualify.
      sAlertAccounts.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
      " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
      " FROM GuaranteeIssue L,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno" & _
      " and aap.AlertCode=" & _
      CType(Enums.EnumClass.AlertType.BANK_GUARANTEE_MATURITY_ALERTS, Integer) & "," & sTempTableName & " ap,AcTypeAlertParameters apOrg " & _
      " WHERE a.customernumber=cu.code and L.AcNo = A.Acno And " & _
      GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
       " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType" & _
       " and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
       " and L.Authorised=1 and (L.Status=1 or L.Status=3) And " & GetIsNullForSQL() & "(L.Amount,0) > 0 " & _
         " and (apOrg.LastExecutedUpto is null or L.ExpiryDate > apOrg.LastExecutedUpto) " & _
       " and L.ExpiryDate between " & _
       "ap.FromDueDate and ap.ToDueDate ")
      dtCBAlerts = OpenDataTable(sAlertAccounts.ToString, "", True)
      If dtCBAlerts.Rows.Count = 0 Then Exit Sub
      da = New dAlerts(New dBankParameters().IsMobileServerEnable)
      ' Loaded only when there is at least one candidate row. New alert rows are added to this
      ' table and then saved in one call.
      dtCustomerAlertParameters = da.GetRecord(-1, Nothing, Nothing)
      Dim lngIndex3 As Integer
      For lngIndex3 = 0 To dtCBAlerts.Rows.Count - 1
        ' A null AcNo1 means the account has no own settings row, so the type-level IsLive and
        ' EmailAlert values are copied in. Val on an empty or null string gives 0, which counts as
        ' off.
        If dtCBAlerts.Rows(lngIndex3).IsNull("AcNo1") Then
          dtCBAlerts.Rows(lngIndex3)("IsLive1") = dtCBAlerts.Rows(lngIndex3)("IsLive2")
        End If
        If dtCBAlerts.Rows(lngIndex3).IsNull("AcNo1") Then
          dtCBAlerts.Rows(lngIndex3)("EmailAlert1") = dtCBAlerts.Rows(lngIndex3)("EmailAlert2")
        End If
        If Val(dtCBAlerts.Rows(lngIndex3)("isLive1").ToString) = 0 Then Continue For
        ' For this bank nature, email is forced on whatever the customer or type settings say. The
        ' address check below can still turn it off.
        If mBankNature = Enums.EnumClass.BankNatureEnum.ProMutual Then
          dtCBAlerts.Rows(lngIndex3)("EmailAllowed") = 1
          dtCBAlerts.Rows(lngIndex3)("EmailAlert1") = 1
        End If
        ' An empty address, or a bare "@", cancels email even when email is allowed.
        If Val(dtCBAlerts.Rows(lngIndex3)("EmailAllowed").ToString) = 0 Or _
                  (dtCBAlerts.Rows(lngIndex3)("EmailID").ToString.Trim.Length = 0 Or _
                  dtCBAlerts.Rows(lngIndex3)("EmailID").ToString.Trim = "@") Then
          dtCBAlerts.Rows(lngIndex3)("EmailAlert1") = 0
        End If
        ' SMS needs both a non-zero cell number and a provider; otherwise wapallowed is cleared so
        ' MobileAlert ends up 0.
        If Val(dtCBAlerts.Rows(lngIndex3)("CellNo").ToString) = 0 OrElse _
        Val(dtCBAlerts.Rows(lngIndex3)("ProviderId").ToString) = 0 Then
          dtCBAlerts.Rows(lngIndex3)("wapallowed") = 0
        End If
        ' Skips the row when neither channel is left, so no empty alert is stored and the
        ' watermark is not advanced for it.
        If Val(dtCBAlerts.Rows(lngIndex3)("wapallowed").ToString) <> 1 And _
             Val(dtCBAlerts.Rows(lngIndex3)("EmailAlert1").ToString) <> 1 Then Continue For
        drNew = dtCustomerAlertParameters.NewRow
        drNew("CustomerNumber") = dtCBAlerts.Rows(lngIndex3)("CustomerNumber")
        drNew("AcNo") = dtCBAlerts.Rows(lngIndex3)("AcNo")
        drNew("MobileNumber") = dtCBAlerts.Rows(lngIndex3)("CellNo")
        Dim nvc As New NameValueCollection
        nvc.Add("CurrencyCode", dtCBAlerts.Rows(lngIndex3)("CurrencyCode").ToString)
        ' Appending "" turns DBNull into "" before Val, so a null amount prints as "0.00"; 15000
        ' prints as "15000.00".
        nvc.Add("Amount", Val(dtCBAlerts.Rows(lngIndex3)("Amount") & "").ToString("0.00"))
        nvc.Add("AcNo", dtCBAlerts.Rows(lngIndex3)("Acno").ToString)
        ' ShortAcNo is the last six characters of the account number: "1234567890" gives "567890".
        nvc.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtCBAlerts.Rows(lngIndex3)("Acno").ToString, 6))
        nvc.Add("GuaranteeNo", dtCBAlerts.Rows(lngIndex3)("GuaranteeNo").ToString)
        ' Formatting with usCulture keeps the month abbreviation independent of the machine's
        ' locale.
        nvc.Add("ExpiryDate", (CDate(dtCBAlerts.Rows(lngIndex3)("ExpiryDate"))).ToString("dd/MMM/yyyy", usCulture))

        ' The template is chosen by alert type and by the customer's highest LangCode; a missing
        ' LangCode becomes 0 through Val.
        drNew("Message") = GetPushSMSString(Enums.EnumClass.AlertType.BANK_GUARANTEE_MATURITY_ALERTS, nvc, CShort(Val(dtCBAlerts.Rows(lngIndex3)("LangCode").ToString))) & _
             ""
        nvc.Clear()
        nvc = Nothing
        ' If no template text comes back, a fixed English message is built from the same fields.
        If drNew("Message").ToString.Trim = "" Then
          drNew("Message") = "Your Bank Guarantee of " & _
                   dtCBAlerts.Rows(lngIndex3)("CurrencyCode") & " " & Val(dtCBAlerts.Rows(lngIndex3)("Amount") & "").ToString("0.00") & _
                   " for A/c " & dtCBAlerts.Rows(lngIndex3)("Acno") & " (Guarantee no " & dtCBAlerts.Rows(lngIndex3)("GuaranteeNo") & ")" & _
                   " will expire on " & (CDate(dtCBAlerts.Rows(lngIndex3)("ExpiryDate"))).ToString("dd/MMM/yyyy", usCulture)
        End If

        If Val(dtCBAlerts.Rows(lngIndex3)("wapallowed").ToString) = 1 Then
          drNew("MobileAlert") = 1
        Else
          drNew("MobileAlert") = 0
        End If

        drNew("Priority") = 1
        drNew("ProviderID") = dtCBAlerts.Rows(lngIndex3)("ProviderId")
        ' dWorkingDate stamps the alert with the working date rather than the clock time.
        drNew("EntryDate") = dWorkingDate
        drNew("NodeID") = pNode
        drNew("UserID") = pOpr
        drNew("AlertType") = Enums.EnumClass.AlertType.BANK_GUARANTEE_MATURITY_ALERTS
        If Val(dtCBAlerts.Rows(lngIndex3)("EmailAlert1").ToString) = 1 Then
          drNew("Email") = dtCBAlerts.Rows(lngIndex3)("EmailID")
          drNew("EmailAlert") = 1
          drNew("EmailSubject") = "Bank Guarantee expiry due " & dtCBAlerts.Rows(lngIndex3)("AcNo") & " " & mvarBankShortName
        Else
          drNew("EmailAlert") = 0
        End If
        dtCustomerAlertParameters.Rows.Add(drNew)

        ' Finds the settings row for this account's type and currency and moves its watermark to
        ' the window end. Later rows of the same type overwrite it with the same ToDueDate from
        ' the joined window.
        drTemp = dtFDAlerts.Select("AcType=" & gAccountType(CDbl(dtCBAlerts.Rows(lngIndex3)("AcNo"))) & " and CurrencyCode='" & dtCBAlerts.Rows(lngIndex3)("CurrencyCode") & "' ")
        drTemp(0)("LastExecutedUpto") = dtCBAlerts.Rows(lngIndex3)("ToDueDate")

      Next
      ' Alerts and the changed settings rows are saved only when at least one alert was produced,
      ' so a run that sends nothing leaves LastExecutedUpto unchanged.
      If dtCustomerAlertParameters.Rows.Count > 0 Then
        ' In snapshot mode both saves are passed the same cnSP connection and BeginTrnObject.
        If blnIsFromSnapshot Then
          da.InsertUpdateRecordBYSS(dtCustomerAlertParameters, cnSP, BeginTrnObject)
          UpdateDataTable(dtFDAlerts, True, cnSP, BeginTrnObject)
        Else
          da.InsertUpdateRecord(dtCustomerAlertParameters)
          UpdateDataTable(dtFDAlerts, True)
        End If
      End If
    Catch ex As Exception
      Throw
    Finally
      ' On SQL Server, closing the connection ends the session, and the # temporary table goes
      ' with it. Other databases get a named table that must be dropped explicitly.
      If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
        cnClose()
      Else
        DropTableExist(sTempTableName, True)
      End If
      ' The result tables may still be Nothing if an early Exit Sub or an exception came first, so
      ' each is checked before it is cleared and disposed.
      If Not dtCBAlerts Is Nothing Then
        dtCBAlerts.Rows.Clear()
        dtCBAlerts.Clear()
        dtCBAlerts.Dispose()
        dtCBAlerts = Nothing
      End If
      If Not dtCustomerAlertParameters Is Nothing Then
        dtCustomerAlertParameters.Rows.Clear()
        dtCustomerAlertParameters.Clear()
        dtCustomerAlertParameters.Dispose()
        dtCustomerAlertParameters = Nothing
      End If
      da = Nothing
      drNew = Nothing
    End Try
  End Sub
  ''' <summary>
  ''' Generates stock statement due alerts using the same windowing, channel rules and watermark
  ''' handling as the guarantee method, but with StockTransaction rows and their DueDate.
  ''' </summary>
  Public Sub GenerateStockStatementDueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
    Dim drTemp() As DataRow
    Dim drNew As DataRow
    Dim dtFDAlerts As DataTable
    Dim dtCBAlerts As DataTable
    Dim dtCustomerAlertParameters As DataTable
    Dim da As dAlerts
    Dim sAlertAccounts As New StringBuilder
    Dim sTempTableName As String = ""
    Try
      dtFDAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & CType(Enums.EnumClass.AlertType.STOCK_STATEMENT_DUE_ALERTS, Integer), "AcTypeAlertParameters", True)
      If dtFDAlerts.Rows.Count = 0 Then Exit Sub
      If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
        ' Same naming scheme as the guarantee method, so a stock run and a guarantee run in the
        ' same hundredth of a second by the same node and operator would get the same name.
        sTempTableName = "#tmpAP" & System.DateTime.Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
      Else
        sTempTableName = "tmpAP" & System.DateTime.Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
      End If
      ' Creates the window table for the stock alert code before the query that joins it.
      CreateTemporaryTable(sTempTableName, Enums.EnumClass.AlertType.STOCK_STATEMENT_DUE_ALERTS)
      sAlertAccounts.Append("SELECT a.CustomerNumber, A.Acno, S.DueDate, S.LimitNo, " & _
                    "A.CurrencyCode, ")
      If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
        sAlertAccounts.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
      Else
        sAlertAccounts.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, " & _
                              "CellProviderMaster P where C.ProviderId = P.Code and " & _
                              "C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and " & _
                              "C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  " & _
                              "ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where " & _
                              "C.ProviderId = P.Code and C.CustId = a.customernumber and " & _
                              "isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
      End If

      ' Here the rows come from StockTransaction. A row qualifies only when its Authorised flag is
      ' null or 0, its stock value is positive, and its DueDate falls inside the type window and
      ' after the stored LastExecutedUpto.
      sAlertAccounts.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
      " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
      " FROM StockTransaction S,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno" & _
      " and aap.AlertCode=" & _
      CType(Enums.EnumClass.AlertType.STOCK_STATEMENT_DUE_ALERTS, Integer) & "," & sTempTableName & " ap,AcTypeAlertParameters apOrg " & _
      " WHERE a.customernumber=cu.code and S.AcNo = A.Acno And " & _
      GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
       " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType" & _
       " and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
       " and " & GetIsNullForSQL() & "(S.Authorised,0)=0 And " & GetIsNullForSQL() & "(S.stockvalue,0) > 0 " & _
         " and (apOrg.LastExecutedUpto is null or S.DueDate > apOrg.LastExecutedUpto) " & _
       " and S.DueDate between " & _
       "ap.FromDueDate and ap.ToDueDate ")
      dtCBAlerts = OpenDataTable(sAlertAccounts.ToString, "", True)
      If dtCBAlerts.Rows.Count = 0 Then Exit Sub
      da = New dAlerts(New dBankParameters().IsMobileServerEnable)
      dtCustomerAlertParameters = da.GetRecord(-1, Nothing, Nothing)
      Dim lngIndex3 As Integer
      For lngIndex3 = 0 To dtCBAlerts.Rows.Count - 1
        ' Account-level settings take priority. With no account override row, the type-level
        ' IsLive and EmailAlert values apply.
        If dtCBAlerts.Rows(lngIndex3).IsNull("AcNo1") Then
          dtCBAlerts.Rows(lngIndex3)("IsLive1") = dtCBAlerts.Rows(lngIndex3)("IsLive2")
        End If
        If dtCBAlerts.Rows(lngIndex3).IsNull("AcNo1") Then
          dtCBAlerts.Rows(lngIndex3)("EmailAlert1") = dtCBAlerts.Rows(lngIndex3)("EmailAlert2")
        End If
        If Val(dtCBAlerts.Rows(lngIndex3)("isLive1").ToString) = 0 Then Continue For
        If mBankNature = Enums.EnumClass.BankNatureEnum.ProMutual Then
          dtCBAlerts.Rows(lngIndex3)("EmailAllowed") = 1
          dtCBAlerts.Rows(lngIndex3)("EmailAlert1") = 1
        End If
        ' Email survives only with EmailAllowed set and a real address; blank or "@" clears it.
        If Val(dtCBAlerts.Rows(lngIndex3)("EmailAllowed").ToString) = 0 Or _
                  (dtCBAlerts.Rows(lngIndex3)("EmailID").ToString.Trim.Length = 0 Or _
                  dtCBAlerts.Rows(lngIndex3)("EmailID").ToString.Trim = "@") Then
          dtCBAlerts.Rows(lngIndex3)("EmailAlert1") = 0
        End If
        ' Without both a cell number and a provider the mobile channel is turned off for this row.
        If Val(dtCBAlerts.Rows(lngIndex3)("CellNo").ToString) = 0 OrElse _
        Val(dtCBAlerts.Rows(lngIndex3)("ProviderId").ToString) = 0 Then
          dtCBAlerts.Rows(lngIndex3)("wapallowed") = 0
        End If
        ' A row that kept neither channel produces no alert and does not move the watermark.
        If Val(dtCBAlerts.Rows(lngIndex3)("wapallowed").ToString) <> 1 And _
             Val(dtCBAlerts.Rows(lngIndex3)("EmailAlert1").ToString) <> 1 Then Continue For
        drNew = dtCustomerAlertParameters.NewRow
        drNew("CustomerNumber") = dtCBAlerts.Rows(lngIndex3)("CustomerNumber")
        drNew("AcNo") = dtCBAlerts.Rows(lngIndex3)("AcNo")
        drNew("MobileNumber") = dtCBAlerts.Rows(lngIndex3)("CellNo")
        Dim nvc As New NameValueCollection
        ' These keys ("Acno", "ShortAcno", "LimitNo", "DueDate") are the placeholders handed to
        ' the stock template, and their case differs from the guarantee keys.
        nvc.Add("Acno", dtCBAlerts.Rows(lngIndex3)("Acno").ToString)
        nvc.Add("ShortAcno", Microsoft.VisualBasic.Right(dtCBAlerts.Rows(lngIndex3)("Acno").ToString, 6))
        nvc.Add("LimitNo", dtCBAlerts.Rows(lngIndex3)("LimitNo").ToString)
        nvc.Add("DueDate", (CDate(dtCBAlerts.Rows(lngIndex3)("DueDate"))).ToString("dd/MMM/yyyy", usCulture))

        drNew("Message") = GetPushSMSString(Enums.EnumClass.AlertType.STOCK_STATEMENT_DUE_ALERTS, nvc, CShort(Val(dtCBAlerts.Rows(lngIndex3)("LangCode").ToString))) & _
             ""
        nvc.Clear()
        nvc = Nothing
        ' Fallback text quotes the account and limit number, for example account 1234567890 with
        ' limit 2 shows "1234567890/2".
        If drNew("Message").ToString.Trim = "" Then
          drNew("Message") = "Stock Statement in A/c " & dtCBAlerts.Rows(lngIndex3)("Acno") & "/" & dtCBAlerts.Rows(lngIndex3)("LimitNo") & " " & _
                   " will expire on " & (CDate(dtCBAlerts.Rows(lngIndex3)("DueDate"))).ToString("dd/MMM/yyyy", usCulture) & ". Please contact your branch to renew the same"
        End If

        ' MobileAlert mirrors the final wapallowed value after the cell checks above.
        If Val(dtCBAlerts.Rows(lngIndex3)("wapallowed").ToString) = 1 Then
          drNew("MobileAlert") = 1
        Else
          drNew("MobileAlert") = 0
        End If

        drNew("Priority") = 1
        drNew("ProviderID") = dtCBAlerts.Rows(lngIndex3)("ProviderId")
        drNew("EntryDate") = dWorkingDate
        drNew("NodeID") = pNode
        drNew("UserID") = pOpr
        drNew("AlertType") = Enums.EnumClass.AlertType.STOCK_STATEMENT_DUE_ALERTS
        ' The subject carries the account number and the bank's short name; without email the
        ' address and subject are left unset.
        If Val(dtCBAlerts.Rows(lngIndex3)("EmailAlert1").ToString) = 1 Then
          drNew("Email") = dtCBAlerts.Rows(lngIndex3)("EmailID")
          drNew("EmailAlert") = 1
          drNew("EmailSubject") = "Stock Statement Renewal Due " & dtCBAlerts.Rows(lngIndex3)("AcNo") & " " & mvarBankShortName
        Else
          drNew("EmailAlert") = 0
        End If
        dtCustomerAlertParameters.Rows.Add(drNew)

        ' Advances LastExecutedUpto for the matching type and currency so the next run skips
        ' statements already alerted.
        drTemp = dtFDAlerts.Select("AcType=" & gAccountType(CDbl(dtCBAlerts.Rows(lngIndex3)("AcNo"))) & " and CurrencyCode='" & dtCBAlerts.Rows(lngIndex3)("CurrencyCode") & "' ")
        drTemp(0)("LastExecutedUpto") = dtCBAlerts.Rows(lngIndex3)("ToDueDate")

      Next
      ' Alerts are written before the settings rows, and both are skipped entirely when no alert
      ' row was built.
      If dtCustomerAlertParameters.Rows.Count > 0 Then
        If blnIsFromSnapshot Then
          da.InsertUpdateRecordBYSS(dtCustomerAlertParameters, cnSP, BeginTrnObject)
          UpdateDataTable(dtFDAlerts, True, cnSP, BeginTrnObject)
        Else
          da.InsertUpdateRecord(dtCustomerAlertParameters)
          UpdateDataTable(dtFDAlerts, True)
        End If
      End If
    Catch ex As Exception
      Throw
    Finally
      ' Cleanup mirrors the guarantee method: close the session on SQL Server, otherwise drop the
      ' named table.
      If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
        cnClose()
      Else
        DropTableExist(sTempTableName, True)
      End If
      If Not dtCBAlerts Is Nothing Then
        dtCBAlerts.Rows.Clear()
        dtCBAlerts.Clear()
        dtCBAlerts.Dispose()
        dtCBAlerts = Nothing
      End If
      If Not dtCustomerAlertParameters Is Nothing Then
        dtCustomerAlertParameters.Rows.Clear()
        dtCustomerAlertParameters.Clear()
        dtCustomerAlertParameters.Dispose()
        dtCustomerAlertParameters = Nothing
      End If
      da = Nothing
      drNew = Nothing
    End Try
  End Sub
End Class
