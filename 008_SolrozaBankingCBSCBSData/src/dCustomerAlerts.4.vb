' Queues customer alerts for limits whose document renewal date, or stock/security renewal date,
' falls inside a configured due window, with one method per alert kind. Each method loads the
' per-account-type parameter rows for its alert code and creates a temporary table of due windows.
' It then runs one query joining that table with limit accounts, customers and optional
' per-account overrides. Each returned row is filtered on live flag, email consent and mobile
' details, then turned into an alert row with a templated or fallback message, and the matching
' parameter row's LastExecutedUpto is advanced. Alerts and the advanced parameters are saved
' together, and the temporary table is released in Finally.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dCustomerAlerts
    Inherits DataCommon

''' <summary>
''' Queues one alert per live limit whose DocRenewalDate is inside its account type's due window and
''' later than the type's LastExecutedUpto. pNode and pOpr are stamped on every alert row and also
''' make the temporary table name unique per caller.
''' </summary>
Public Sub GenerateDocumentExpiryAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim objDataTableAcTypeAlertParameters As DataTable
        Dim objDataTableTemp As DataTable
        Dim objDataTableAlerts As DataTable
        Dim objAlerts As dAlerts
        Dim objDataRow As DataRow
        Dim strBBU As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim tmpTableName As String = ""

        Try
            ' The table is opened as an updatable DataTable because rows in it get their
            ' LastExecutedUpto changed in the loop and are saved back at the end.
            objDataTableAcTypeAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.LimitDocumentExpiry, "AcTypeAlertParameters", True)
            ' With no parameter rows for this alert code, nothing is configured and the method
            ' returns before any temporary table is created.
            If objDataTableAcTypeAlertParameters.Rows.Count = 0 Then Exit Sub
            ' The name is the 14-digit ddMMyyHHmmssff timestamp followed by node and operator, so
            ' node 3 with operator 12 appends "312". On SQL Server the # prefix makes the table
            ' local to the session.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                tmpTableName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tmpTableName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            ' The query below reads AcType, CurrencyCode, AlertCode, FromDueDate and ToDueDate
            ' from this table through the alias ap.
            CreateTemporaryTable(tmpTableName, AlertType.LimitDocumentExpiry)
            strBBU.Append("SELECT a.CustomerNumber, A.Acno, L.DocRenewalDate, L.LimitNumber, L.Amount, A.CurrencyCode, ")
            ' Both branches return a single mobile number and provider per customer. On Oracle,
            ' rownum picks any one qualifying row and treats null or '0' as no number. On SQL
            ' Server, Top 1 with the ordering picks the lowest CellNo and treats null or '' as no
            ' number.
            If DBType = DataBaseTypeEnum.Oracle Then
                strBBU.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                strBBU.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The account-level override comes through a left join, so AcNo1 is null when the
            ' account has no row of its own. apOrg supplies the type-level defaults. Rows with
            ' status 9 on either the account or the limit are dropped, with null status read as 0.
            ' LangCode is the highest language code the customer has, or null.
            strBBU.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1," & _
            "apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
            " FROM LimitAccount L,Customer cu, Accounts A " & _
            " Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.LimitDocumentExpiry & "," & tmpTableName & " ap,AcTypeAlertParameters apOrg " & _
            " WHERE a.customernumber=cu.code and L.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
            " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
            " and " & GetIsNullForSQL() & "(L.Status,0) <> 9 " & _
            " and (apOrg.LastExecutedUpto is null or L.DocRenewalDate > apOrg.LastExecutedUpto) " & _
            " and L.DocRenewalDate between ap.FromDueDate and ap.ToDueDate ")

            ' The result is opened updatable because the loop rewrites flags in these rows before
            ' deciding whether to alert.
            objDataTableTemp = OpenDataTable(strBBU.ToString, "", True)
            If objDataTableTemp.Rows.Count = 0 Then Exit Sub
            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable())
            ' GetRecord with -1 is used here to obtain an alerts table with the right columns to
            ' which new rows are added.
            objDataTableAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            For intCount As Integer = 0 To objDataTableTemp.Rows.Count - 1

                ' Without an account-level row, the type-level IsLive and EmailAlert values stand
                ' in, so every later check only has to read the "1" columns.
                If objDataTableTemp.Rows(intCount).IsNull("AcNo1") Then objDataTableTemp.Rows(intCount).Item("IsLive1") = objDataTableTemp.Rows(intCount).Item("IsLive2")
                If objDataTableTemp.Rows(intCount).IsNull("AcNo1") Then objDataTableTemp.Rows(intCount).Item("EmailAlert1") = objDataTableTemp.Rows(intCount).Item("EmailAlert2")

                ' A non-live alert, including a null IsLive1 that Val reads as 0, skips the row
                ' without touching LastExecutedUpto.
                If Val(objDataTableTemp.Rows(intCount).Item("isLive1").ToString) = 0 Then GoTo NextRecord
                ' For this bank nature, email is switched on regardless of customer consent, but
                ' the address check on the next line can still turn it off.
                If mBankNature = BankNatureEnum.IIBF Then
                    objDataTableTemp.Rows(intCount).Item("EmailAllowed") = 1
                    objDataTableTemp.Rows(intCount).Item("EmailAlert1") = 1
                End If
                ' Email is disabled when the customer has not allowed it, or when the address is
                ' blank or just "@".
                If Val(objDataTableTemp.Rows(intCount).Item("EmailAllowed").ToString) = 0 Or (objDataTableTemp.Rows(intCount).Item("EmailID").ToString.Trim.Length = 0 Or objDataTableTemp.Rows(intCount).Item("EmailID").ToString.Trim = "@") Then objDataTableTemp.Rows(intCount).Item("EmailAlert1") = 0
                ' A missing CellNo or ProviderId becomes an empty string, and Val turns that into
                ' 0, so no mobile alert is sent without both values.
                If Val(objDataTableTemp.Rows(intCount).Item("CellNo").ToString) = 0 OrElse Val(objDataTableTemp.Rows(intCount).Item("ProviderId").ToString) = 0 Then
                    objDataTableTemp.Rows(intCount).Item("wapallowed") = 0
                End If
                ' A row that can be delivered neither by mobile nor by email is skipped entirely.
                If Val(objDataTableTemp.Rows(intCount).Item("wapallowed").ToString) <> 1 And Val(objDataTableTemp.Rows(intCount).Item("EmailAlert1").ToString) <> 1 Then GoTo NextRecord
                objDataRow = objDataTableAlerts.NewRow
                objDataRow.Item("CustomerNumber") = objDataTableTemp.Rows(intCount).Item("CustomerNumber")
                objDataRow.Item("AcNo") = objDataTableTemp.Rows(intCount).Item("AcNo")
                objDataRow.Item("MobileNumber") = objDataTableTemp.Rows(intCount).Item("CellNo")

                Dim objnvc As New System.Collections.Specialized.NameValueCollection
                objnvc.Add("AcNo", objDataTableTemp.Rows(intCount).Item("Acno").ToString)
                ' Right returns the last six characters, so "001234567890" gives "567890". An
                ' account number shorter than six is passed whole.
                objnvc.Add("ShortAcNo", Microsoft.VisualBasic.Right(objDataTableTemp.Rows(intCount).Item("Acno").ToString, 6))
                objnvc.Add("LimitNo", objDataTableTemp.Rows(intCount).Item("LimitNumber").ToString)
                objnvc.Add("DocRenewalDate", CType(objDataTableTemp.Rows(intCount).Item("DocRenewalDate"), Date).ToString("dd/MMM/yyyy", usCulture))
                ' A null LangCode gives language 0 through Val(""). Appending "" turns a Nothing
                ' result into an empty string so the check below can trim it.
                objDataRow.Item("Message") = GetPushSMSString(AlertType.LimitDocumentExpiry, objnvc, CShort(Val(objDataTableTemp.Rows(intCount).Item("LangCode").ToString))) & ""
                objnvc.Clear()
                objnvc = Nothing
                ' When no template text comes back, a fixed English message is used with the same
                ' account, limit and date fields.
                If objDataRow.Item("Message").ToString.Trim = "" Then
                    objDataRow.Item("Message") = "Document in A/c " & objDataTableTemp.Rows(intCount).Item("Acno") & "/" & objDataTableTemp.Rows(intCount).Item("LimitNumber") & " " & " will expire on " & CType(objDataTableTemp.Rows(intCount).Item("DocRenewalDate"), Date).ToString("dd/MMM/yyyy", usCulture) & ". Please contact your branch to renew the same"
                End If

                ' MobileAlert follows the wapallowed value, which the earlier check has already
                ' forced to 0 when the cell number or provider is missing.
                If Val(objDataTableTemp.Rows(intCount).Item("wapallowed").ToString) = 1 Then
                    objDataRow.Item("MobileAlert") = 1
                Else
                    objDataRow.Item("MobileAlert") = 0
                End If
                objDataRow.Item("Priority") = 1
                objDataRow.Item("ProviderID") = objDataTableTemp.Rows(intCount).Item("ProviderId")
                objDataRow.Item("EntryDate") = dWorkingDate
                objDataRow.Item("NodeID") = pNode
                objDataRow.Item("UserID") = pOpr
                objDataRow.Item("AlertType") = EnumClass.AlertType.LimitDocumentExpiry
                ' Email, EmailAlert and EmailSubject are filled only when email survived the
                ' consent and address checks. Otherwise only EmailAlert is set, to 0.
                If Val(objDataTableTemp.Rows(intCount).Item("EmailAlert1").ToString) = 1 Then
                    objDataRow.Item("Email") = objDataTableTemp.Rows(intCount).Item("EmailID")
                    objDataRow.Item("EmailAlert") = 1
                    objDataRow.Item("EmailSubject") = "Document Renewal Due " & objDataTableTemp.Rows(intCount).Item("AcNo") & " " & mvarBankShortName
                Else
                    objDataRow.Item("EmailAlert") = 0
                End If
                objDataTableAlerts.Rows.Add(objDataRow)
                ' The parameter row is found again by the account's type and currency, so the new
                ' LastExecutedUpto lands on the same row the query joined as apOrg.
                Dim objRow As DataRow() = objDataTableAcTypeAlertParameters.Select("AcType=" & gAccountType(objDataTableTemp.Rows(intCount).Item("AcNo")) & " and CurrencyCode='" & objDataTableTemp.Rows(intCount).Item("CurrencyCode") & "' ")
                ' Setting LastExecutedUpto to the window end makes the next run's "DocRenewalDate
                ' > LastExecutedUpto" condition exclude limits already alerted up to that date.
                objRow(0).Item("LastExecutedUpto") = objDataTableTemp.Rows(intCount).Item("ToDueDate")
NextRecord:
            Next
            ' The parameter changes are saved only when at least one alert was built, so the two
            ' tables are written in the same branch.
            If objDataTableAlerts.Rows.Count > 0 Then
                ' In snapshot mode both writes go through cnSP and BeginTrnObject, so they share
                ' the caller's transaction.
                If blnIsFromSnapshot Then
                    objAlerts.InsertUpdateRecordBYSS(objDataTableAlerts, cnSP, BeginTrnObject)
                    UpdateDataTable(objDataTableAcTypeAlertParameters, True, cnSP, BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(objDataTableAlerts)
                    UpdateDataTable(objDataTableAcTypeAlertParameters, True)
                End If
            End If
        Catch obex As Exception
            Throw
        Finally
            ' On SQL Server the connection is closed instead of dropping the # table. Other
            ' databases get an explicit drop, because their table name has no session scope.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                DropTableExist(tmpTableName, True)
            End If
            ' These cleanup steps run on every exit path, including the early Exit Sub after an
            ' empty query result.
            If objDataTableTemp IsNot Nothing Then
                objDataTableTemp.Rows.Clear()
                objDataTableTemp.Clear()
                objDataTableTemp.Dispose()
                objDataTableTemp = Nothing
            End If
            If objDataTableAlerts IsNot Nothing Then
                objDataTableAlerts.Rows.Clear()
                objDataTableAlerts.Clear()
                objDataTableAlerts.Dispose()
                objDataTableAlerts = Nothing
            End If
            objAlerts = Nothing
            objDataRow = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Same flow as the document alert, but it is driven by StockRenewalDate and the
    ''' SecurityStockExpiry alert code and templates. The query does not select the limit amount.
    ''' </summary>
    Public Sub GenerateSecurityExpiryAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim tmpTableName As String = ""
        Dim objDataTableAcTypeAlertParameters As DataTable
        Dim objDataTableTemp As DataTable
        Dim objDataTableAlerts As DataTable
        Dim objAlerts As dAlerts
        Dim objDataRow As DataRow
        Dim strBBU As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            ' As above, the parameter table stays updatable, and an empty result means the alert
            ' is not configured, so the method returns at once.
            objDataTableAcTypeAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.SecurityStockExpiry, "AcTypeAlertParameters", True)
            If objDataTableAcTypeAlertParameters.Rows.Count = 0 Then Exit Sub
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                tmpTableName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tmpTableName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            CreateTemporaryTable(tmpTableName, AlertType.SecurityStockExpiry)
            ' The selected columns must match the names read in the loop: CustomerNumber, Acno,
            ' StockRenewalDate, LimitNumber, CurrencyCode, CellNo and ProviderId.
            strBBU.Append("SELECT a.CustomerNumber, A.Acno, L.StockRenewalDate, L.LimitNumber, A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                strBBU.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                strBBU.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The due-window test uses StockRenewalDate both against the temporary table's From
            ' and To dates and against the type's LastExecutedUpto.
            strBBU.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1," & _
            "apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
            " FROM LimitAccount L,Customer cu, Accounts A" & _
            " Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.SecurityStockExpiry & "," & tmpTableName & " ap,AcTypeAlertParameters apOrg " & _
            " WHERE a.customernumber=cu.code and L.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
            " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
            " and " & GetIsNullForSQL() & "(L.Status,0) <> 9 " & _
            " and (apOrg.LastExecutedUpto is null or L.StockRenewalDate > apOrg.LastExecutedUpto) " & _
            " and L.StockRenewalDate between ap.FromDueDate and ap.ToDueDate ")

            objDataTableTemp = OpenDataTable(strBBU.ToString, "", True)

            If objDataTableTemp.Rows.Count = 0 Then Exit Sub
            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable())
            objDataTableAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            For intCount As Integer = 0 To objDataTableTemp.Rows.Count - 1

                ' Type-level defaults replace the override columns when the left join found no
                ' account-level row.
                If objDataTableTemp.Rows(intCount).IsNull("AcNo1") Then objDataTableTemp.Rows(intCount).Item("IsLive1") = objDataTableTemp.Rows(intCount).Item("IsLive2")
                If objDataTableTemp.Rows(intCount).IsNull("AcNo1") Then objDataTableTemp.Rows(intCount).Item("EmailAlert1") = objDataTableTemp.Rows(intCount).Item("EmailAlert2")

                If Val(objDataTableTemp.Rows(intCount).Item("isLive1").ToString) = 0 Then GoTo NextRecord
                If mBankNature = BankNatureEnum.IIBF Then
                    objDataTableTemp.Rows(intCount).Item("EmailAllowed") = 1
                    objDataTableTemp.Rows(intCount).Item("EmailAlert1") = 1
                End If
                ' Same delivery rules as the document alert: email needs consent and a real
                ' address, and mobile needs both a cell number and a provider.
                If Val(objDataTableTemp.Rows(intCount).Item("EmailAllowed").ToString) = 0 Or (objDataTableTemp.Rows(intCount).Item("EmailID").ToString.Trim.Length = 0 Or objDataTableTemp.Rows(intCount).Item("EmailID").ToString.Trim = "@") Then objDataTableTemp.Rows(intCount).Item("EmailAlert1") = 0
                If Val(objDataTableTemp.Rows(intCount).Item("CellNo").ToString) = 0 OrElse Val(objDataTableTemp.Rows(intCount).Item("ProviderId").ToString) = 0 Then
                    objDataTableTemp.Rows(intCount).Item("wapallowed") = 0
                End If
                If Val(objDataTableTemp.Rows(intCount).Item("wapallowed").ToString) <> 1 And Val(objDataTableTemp.Rows(intCount).Item("EmailAlert1").ToString) <> 1 Then GoTo NextRecord
                objDataRow = objDataTableAlerts.NewRow
                objDataRow.Item("CustomerNumber") = objDataTableTemp.Rows(intCount).Item("CustomerNumber")
                objDataRow.Item("AcNo") = objDataTableTemp.Rows(intCount).Item("AcNo")
                objDataRow.Item("MobileNumber") = objDataTableTemp.Rows(intCount).Item("CellNo")

                Dim objnvc As New System.Collections.Specialized.NameValueCollection
                objnvc.Add("AcNo", objDataTableTemp.Rows(intCount).Item("Acno").ToString)
                objnvc.Add("ShortAcNo", Microsoft.VisualBasic.Right(objDataTableTemp.Rows(intCount).Item("Acno").ToString, 6))
                objnvc.Add("LimitNo", objDataTableTemp.Rows(intCount).Item("LimitNumber").ToString)
                ' The template key for the date is StockRenewalDate rather than DocRenewalDate, so
                ' templates for this alert code must use that name.
                objnvc.Add("StockRenewalDate", CType(objDataTableTemp.Rows(intCount).Item("StockRenewalDate"), Date).ToString("dd/MMM/yyyy", usCulture))
                objDataRow.Item("Message") = GetPushSMSString(AlertType.SecurityStockExpiry, objnvc, CShort(Val(objDataTableTemp.Rows(intCount).Item("LangCode").ToString))) & ""
                objnvc.Clear()
                objnvc = Nothing
                If objDataRow.Item("Message").ToString.Trim = "" Then
                    objDataRow.Item("Message") = "Stock/Security in A/c " & objDataTableTemp.Rows(intCount).Item("Acno") & "/" & objDataTableTemp.Rows(intCount).Item("LimitNumber") & " will expire on " & CType(objDataTableTemp.Rows(intCount).Item("StockRenewalDate"), Date).ToString("dd/MMM/yyyy", usCulture) & ". Please contact your branch to renew the same"
                End If

                If Val(objDataTableTemp.Rows(intCount).Item("wapallowed").ToString) = 1 Then
                    objDataRow.Item("MobileAlert") = 1
                Else
                    objDataRow.Item("MobileAlert") = 0
                End If
                objDataRow.Item("Priority") = 1
                objDataRow.Item("ProviderID") = objDataTableTemp.Rows(intCount).Item("ProviderId")
                objDataRow.Item("EntryDate") = dWorkingDate
                objDataRow.Item("NodeID") = pNode
                objDataRow.Item("UserID") = pOpr
                If Val(objDataTableTemp.Rows(intCount).Item("EmailAlert1").ToString) = 1 Then
                    objDataRow.Item("Email") = objDataTableTemp.Rows(intCount).Item("EmailID")
                    objDataRow.Item("EmailAlert") = 1
                    objDataRow.Item("EmailSubject") = "Stock/Security Renewal Due " & objDataTableTemp.Rows(intCount).Item("AcNo") & " " & mvarBankShortName
                Else
                    objDataRow.Item("EmailAlert") = 0
                End If
                ' AlertType is set after the email fields here, but the row is only added on the
                ' next line, so the order does not change what is saved.
                objDataRow.Item("AlertType") = EnumClass.AlertType.SecurityStockExpiry
                objDataTableAlerts.Rows.Add(objDataRow)
                ' Advancing LastExecutedUpto to this row's ToDueDate keeps the next run from
                ' re-alerting stock renewal dates up to that point.
                Dim objRow As DataRow() = objDataTableAcTypeAlertParameters.Select("AcType=" & gAccountType(objDataTableTemp.Rows(intCount).Item("AcNo")) & " and CurrencyCode='" & objDataTableTemp.Rows(intCount).Item("CurrencyCode") & "' ")
                objRow(0).Item("LastExecutedUpto") = objDataTableTemp.Rows(intCount).Item("ToDueDate")
NextRecord:
            Next
            ' Alerts and the parameter updates are saved only when something was queued, in the
            ' snapshot transaction when blnIsFromSnapshot is set.
            If objDataTableAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    objAlerts.InsertUpdateRecordBYSS(objDataTableAlerts, cnSP, BeginTrnObject)
                    UpdateDataTable(objDataTableAcTypeAlertParameters, True, cnSP, BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(objDataTableAlerts)
                    UpdateDataTable(objDataTableAcTypeAlertParameters, True)
                End If
            End If
        Catch obex As Exception
            Throw
        Finally
            ' Cleanup mirrors the document method: the SQL Server session table goes away with the
            ' connection, and elsewhere the named table is dropped.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                DropTableExist(tmpTableName, True)
            End If
            If objDataTableTemp IsNot Nothing Then
                objDataTableTemp.Rows.Clear()
                objDataTableTemp.Clear()
                objDataTableTemp.Dispose()
                objDataTableTemp = Nothing
            End If
            If objDataTableAlerts IsNot Nothing Then
                objDataTableAlerts.Rows.Clear()
                objDataTableAlerts.Clear()
                objDataTableAlerts.Dispose()
                objDataTableAlerts = Nothing
            End If
            objAlerts = Nothing
            objDataRow = Nothing
        End Try
    End Sub


End Class
