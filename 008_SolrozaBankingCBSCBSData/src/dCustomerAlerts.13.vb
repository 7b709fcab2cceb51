' Queues customer alerts for two account events: a change to an account's net-banking permission,
' and the realisation of an inward cheque collection (ICC). Each method runs one SQL query, with
' Oracle or SQL Server syntax, that joins the account, its customer, one mobile number and
' provider, and the account-level and account-type-level alert settings. It then decides from the
' first result row whether SMS and/or email may be sent, fills one row of the table returned by
' dAlerts.GetRecord, and passes that table to InsertUpdateRecord. Exceptions are caught and
' discarded, and both tables are released in Finally.
Imports System.Data.OracleClient
Imports System.Text
Imports System.Web
Imports System.Math
Imports System.Collections.Specialized
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dCustomerAlerts
    Inherits DataCommon
#Region "Updation"
#Region "Non-Financial Updations"
    ''' <summary>
    ''' A row is returned only while the stored NetBankingAllow (null read as 0) still differs from
    ''' pNetAllow. The call must therefore come before the account is saved with the new value;
    ''' otherwise nothing is sent.
    ''' </summary>
    Public Sub GenerateNetBankingStatusAlerts(ByVal pAcno As Long, ByVal pNetAllow As Short, ByVal pNode As Int32, ByVal pOpr As Int32)
        Dim lAlertsRow As DataRow
        Dim strQry As New Text.StringBuilder
        Dim objdt As DataTable
        Dim objdtAlerts As DataTable
        Dim objAlerts As dAlerts
        Try
            strQry.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                ' On Oracle, rownum <= 1 limits each subquery to a single CustCellDetails row that
                ' has a non-'0' number and a provider above 0.
                strQry.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                ' Both TOP 1 subqueries use the same filter and the same ORDER BY, so CellNo and
                ' ProviderId are taken from the same CustCellDetails row. Blank numbers and
                ' provider 0 are excluded.
                strQry.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' aap is a left outer join, so AcNo1 is null when the account has no override of its
            ' own. apOrg is an inner join on account type, currency and alert code, so no row
            ' comes back without a type-level setting. Accounts with Status 9, or with Authorised
            ' other than 0, are also skipped. LangCode is the highest code found for the customer.
            strQry.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                            " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.NetBankingActiveDeactive & ",AcTypeAlertParameters apOrg " & _
                            " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                            " and A.AcNo=" & pAcno & " and " & GetIsNullForSQL() & "(A.NetBankingAllow,0) <> " & pNetAllow & _
                            " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.NetBankingActiveDeactive & "" _
                           )
            objdt = OpenDataTable(strQry.ToString(), "", True)
            ' An empty result means nothing to send: the account is unknown or filtered out, the
            ' permission is unchanged, or no type-level setting exists.
            If objdt.Rows.Count = 0 Then Exit Sub
            Dim objBank As New dBankParameters
            objAlerts = New dAlerts(objBank.IsMobileServerEnable)
            ' This table supplies the schema for the new alert row; the row is added to it, and
            ' the whole table is saved at the end.
            objdtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            ' Account-level settings win over type-level ones. For example, with no aap row and
            ' apOrg IsLive=1, EmailAlert=0, the values used become IsLive1=1 and EmailAlert1=0.
            If objdt.Rows(0).IsNull("AcNo1") = True Then
                objdt.Rows(0)("IsLive1") = objdt.Rows(0)("IsLive2")
            End If
            If objdt.Rows(0).IsNull("AcNo1") = True Then
                objdt.Rows(0)("EmailAlert1") = objdt.Rows(0)("EmailAlert2")
            End If
            If Val(objdt.Rows(0)("isLive1").ToString) = 0 Then Exit Sub
            ' For this bank nature, email is forced on. The address check below can still switch
            ' it off again.
            If mBankNature = BankNatureEnum.ModelDevelopmentBank Then
                objdt.Rows(0)("EmailAllowed") = 1
                objdt.Rows(0)("EmailAlert1") = 1
            End If

            ' A missing address, a blank address or a bare "@" disables email even when the
            ' customer and the alert setting allow it.
            If Val(objdt.Rows(0)("EmailAllowed").ToString) = 0 Or (objdt.Rows(0)("EmailID").ToString.Trim.Length = 0 Or objdt.Rows(0)("EmailID").ToString.Trim = "@") Then
                objdt.Rows(0)("EmailAlert1") = 0
            End If

            ' If Val of the number or the provider is 0 (null, empty or non-numeric gives 0), SMS
            ' is disabled whatever the customer's wapallowed flag says.
            If Val(objdt.Rows(0)("CellNo").ToString) = 0 OrElse Val(objdt.Rows(0)("ProviderId").ToString) = 0 Then
                objdt.Rows(0)("wapallowed") = 0
            End If

            ' When neither channel is left, no alert row is created.
            If Val(objdt.Rows(0)("wapallowed").ToString) <> 1 And Val(objdt.Rows(0)("EmailAlert1").ToString) <> 1 Then
                Exit Sub
            End If

            'generate alerts

            lAlertsRow = objdtAlerts.NewRow

            lAlertsRow("CustomerNumber") = objdt.Rows(0)("CustomerNumber")
            lAlertsRow("AcNo") = objdt.Rows(0)("AcNo")
            lAlertsRow("MobileNumber") = objdt.Rows(0)("CellNo")
            Dim lcolN As New NameValueCollection

            lcolN.Add("AcNo", objdt.Rows(0)("Acno").ToString)
            ' For example, account 1234567890 gives "567890"; numbers shorter than six characters
            ' are kept whole.
            lcolN.Add("ShortAcNo", Right(objdt.Rows(0)("Acno").ToString, 6))
            lcolN.Add("CustNo", objdt.Rows(0)("CustomerNumber").ToString)
            If pNetAllow = 1 Then
                lcolN.Add("ActivateType", "Activated")
            Else
                lcolN.Add("ActivateType", "De-Activated")
            End If
            ' The template for this alert type is filled from lcolN in the customer's language.
            ' Appending "" turns a Nothing result into an empty string, so the check below works.
            lAlertsRow("Message") = GetPushSMSString(AlertType.NetBankingActiveDeactive, lcolN, Val(objdt.Rows(0)("LangCode").ToString())) & ""

            lcolN.Clear()
            lcolN = Nothing

            ' If no template text was produced, a fixed English message is used instead.
            If lAlertsRow("Message").ToString.Trim = "" Then
                If pNetAllow = 1 Then
                    lAlertsRow("Message") = "Net Banking Activated in A/c " & objdt.Rows(0)("Acno")
                Else
                    lAlertsRow("Message") = "Net Banking De-Activated in A/c " & objdt.Rows(0)("Acno")
                End If
            End If
            ' MobileAlert follows wapallowed after the number and provider check, so it is 1 only
            ' when a usable number exists.
            If Val(objdt.Rows(0)("wapallowed").ToString) = 1 Then
                lAlertsRow("MobileAlert") = 1
            Else
                lAlertsRow("MobileAlert") = 0
            End If
            lAlertsRow("Priority") = 1
            lAlertsRow("ProviderID") = objdt.Rows(0)("ProviderId")
            lAlertsRow("EntryDate") = dWorkingDate
            lAlertsRow("NodeID") = pNode
            lAlertsRow("UserID") = pOpr
            lAlertsRow("AlertType") = AlertType.NetBankingActiveDeactive
            ' Email, EmailAlert=1 and the subject are written only when email survived the checks;
            ' otherwise only EmailAlert=0 is written.
            If Val(objdt.Rows(0)("EmailAlert1").ToString) = 1 Then
                lAlertsRow("Email") = objdt.Rows(0)("EmailID")
                lAlertsRow("EmailAlert") = 1
                lAlertsRow("EmailSubject") = "Net Banking " & objdt.Rows(0)("AcNo") & " " & mvarBankShortName
            Else
                lAlertsRow("EmailAlert") = 0
            End If

            objdtAlerts.Rows.Add(lAlertsRow)
            ' Exactly one alert row is added and saved per call.
            objAlerts.InsertUpdateRecord(objdtAlerts)
        Catch ex As Exception
        Finally
            ' Finally also runs after each Exit Sub. objdtAlerts is still Nothing when the exit
            ' happens before GetRecord, hence the null checks.
            If Not (objdt Is Nothing) Then
                objdt.Rows.Clear()
                objdt.Clear()
                objdt.Dispose()
                objdt = Nothing
            End If
            If Not (objdtAlerts Is Nothing) Then
                objdtAlerts.Rows.Clear()
                objdtAlerts.Clear()
                objdtAlerts.Dispose()
                objdtAlerts = Nothing
            End If
            objAlerts = Nothing
            lAlertsRow = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The ICC is identified by branch, type, year and number. An alert is produced only when the
    ''' ICC's realisation is authorised, its return is not authorised, its indicator is not 9 and
    ''' its BillsControl type has BaseType 7.
    ''' </summary>
    Public Sub GenerateICCRealiseAlerts(ByVal pICCBranch As Int32, ByVal pICCType As Int32, ByVal pICCNo As Int32, ByVal pICCYear As Int32, ByVal pNode As Int32, ByVal pOpr As Int32)
        Dim lAlertsRow As DataRow
        Dim strQry As New Text.StringBuilder
        Dim objdt As DataTable
        Dim objdtAlerts As DataTable
        Dim objAlerts As dAlerts
        Try
            strQry.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode,B.CallingCode,I.ICCNumber,I.CreditAmount,I.RealiseDate,I.chqddnumber, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                strQry.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                strQry.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The account comes from the ICC's accountnumber rather than a parameter. BillsControl
            ' supplies CallingCode, which the message shows as the prefix of the ICC number.
            strQry.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                            " FROM BillsControl B,ICC I, Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.ICCRealised & ",AcTypeAlertParameters apOrg " & _
                            " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                            " and A.AcNo=I.accountnumber and B.Code = I.ICCType and B.BaseType = 7 and " & GetIsNullForSQL() & "(I.ICCIndicator,0)<>9 " & _
                            " and I.branchcode=" & pICCBranch & " and I.icctype=" & pICCType & " and I.iccyear=" & pICCYear & " and I.iccnumber=" & pICCNo & " and I.isChqRealisedAuthorised=1 and " & GetIsNullForSQL() & "(I.isChqReturnedAuthorised,0)=0 " & _
                            " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.ICCRealised & "" _
                           )
            objdt = OpenDataTable(strQry.ToString(), "", True)
            If objdt.Rows.Count = 0 Then Exit Sub
            Dim objBank As New dBankParameters
            objAlerts = New dAlerts(objBank.IsMobileServerEnable)

            objdtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)

            ' As in the net-banking method, type-level IsLive and EmailAlert are used when the
            ' account has no override row.
            If objdt.Rows(0).IsNull("AcNo1") = True Then
                objdt.Rows(0)("IsLive1") = objdt.Rows(0)("IsLive2")
            End If
            If objdt.Rows(0).IsNull("AcNo1") = True Then
                objdt.Rows(0)("EmailAlert1") = objdt.Rows(0)("EmailAlert2")
            End If
            If Val(objdt.Rows(0)("isLive1").ToString) = 0 Then Exit Sub

            If mBankNature = BankNatureEnum.ModelDevelopmentBank Then
                objdt.Rows(0)("EmailAllowed") = 1
                objdt.Rows(0)("EmailAlert1") = 1
            End If

            If Val(objdt.Rows(0)("EmailAllowed").ToString) = 0 Or (objdt.Rows(0)("EmailID").ToString.Trim.Length = 0 Or objdt.Rows(0)("EmailID").ToString.Trim = "@") Then
                objdt.Rows(0)("EmailAlert1") = 0
            End If

            ' Missing or zero cell number or provider turns SMS off, leaving email as the only
            ' possible channel.
            If Val(objdt.Rows(0)("CellNo").ToString) = 0 OrElse Val(objdt.Rows(0)("ProviderId").ToString) = 0 Then
                objdt.Rows(0)("wapallowed") = 0
            End If

            If Val(objdt.Rows(0)("wapallowed").ToString) <> 1 And Val(objdt.Rows(0)("EmailAlert1").ToString) <> 1 Then
                Exit Sub
            End If

            'generate alerts
            lAlertsRow = objdtAlerts.NewRow

            lAlertsRow("CustomerNumber") = objdt.Rows(0)("CustomerNumber")
            lAlertsRow("AcNo") = objdt.Rows(0)("AcNo")
            lAlertsRow("MobileNumber") = objdt.Rows(0)("CellNo")
            Dim lcolN As New NameValueCollection

            ' Val of a null amount gives 0, so the amount becomes "0.00". For example, 1500.5
            ' becomes "1500.50".
            lcolN.Add("CreditAmount", Val(objdt.Rows(0)("CreditAmount") & "").ToString("0.00"))
            lcolN.Add("AcNo", objdt.Rows(0)("AcNo").ToString)
            lcolN.Add("ShortAcNo", Right(objdt.Rows(0)("AcNo").ToString, 6))
            lcolN.Add("CallingCode", objdt.Rows(0)("CallingCode").ToString)
            lcolN.Add("ICCNumber", objdt.Rows(0)("ICCNumber").ToString)

            ' The template receives the amount, the full and last-six-character account numbers,
            ' the calling code and the ICC number.
            lAlertsRow("Message") = GetPushSMSString(AlertType.ICCRealised, lcolN, Val(objdt.Rows(0)("LangCode").ToString())) & ""

            lcolN.Clear()
            lcolN = Nothing

            ' The fallback reads "... realised against CallingCode/ICCNumber" when the template
            ' gives nothing.
            If lAlertsRow("Message").ToString.Trim = "" Then
                lAlertsRow("Message") = "Cheque of amount " & Val(objdt.Rows(0)("CreditAmount") & "").ToString("0.00") & " for A/c " & objdt.Rows(0)("AcNo") & " has been realised against " & objdt.Rows(0)("CallingCode") & "/" & objdt.Rows(0)("ICCNumber")
            End If
            ' The cheque number is appended to either message only when its numeric value is above
            ' 0.
            If Val(objdt.Rows(0)("chqddnumber").ToString) > 0 Then
                lAlertsRow("Message") &= " Chq No " & objdt.Rows(0)("chqddnumber")
            End If
            ' The realise date is appended as dd/MMM/yyyy using usCulture, so the month
            ' abbreviation does not depend on the server's culture.
            If objdt.Rows(0).IsNull("RealiseDate") = False Then
                lAlertsRow("Message") &= " on " & CDate(objdt.Rows(0)("RealiseDate")).ToString("dd/MMM/yyyy", usCulture)
            End If

            If Val(objdt.Rows(0)("wapallowed").ToString) = 1 Then
                lAlertsRow("MobileAlert") = 1
            Else
                lAlertsRow("MobileAlert") = 0
            End If
            lAlertsRow("Priority") = 1
            lAlertsRow("ProviderID") = objdt.Rows(0)("ProviderId")
            lAlertsRow("EntryDate") = dWorkingDate
            lAlertsRow("NodeID") = pNode
            lAlertsRow("UserID") = pOpr
            lAlertsRow("AlertType") = AlertType.ICCRealised
            If Val(objdt.Rows(0)("EmailAlert1").ToString) = 1 Then
                lAlertsRow("Email") = objdt.Rows(0)("EmailID")
                lAlertsRow("EmailAlert") = 1
                ' The subject combines the account number with the bank's short name, in the same
                ' way as the net-banking alert.
                lAlertsRow("EmailSubject") = "Cheque Realised " & objdt.Rows(0)("AcNo") & " " & mvarBankShortName
            Else
                lAlertsRow("EmailAlert") = 0
            End If
            objdtAlerts.Rows.Add(lAlertsRow)
            ' The table holding the single new row is handed to dAlerts for storage.
            objAlerts.InsertUpdateRecord(objdtAlerts)
        Catch ex As Exception
        Finally
            If Not (objdt Is Nothing) Then
                objdt.Rows.Clear()
                objdt.Clear()
                objdt.Dispose()
                objdt = Nothing
            End If
            If Not (objdtAlerts Is Nothing) Then
                objdtAlerts.Rows.Clear()
                objdtAlerts.Clear()
                objdtAlerts.Dispose()
                objdtAlerts = Nothing
            End If
            objAlerts = Nothing
            lAlertsRow = Nothing
        End Try
    End Sub

#End Region
#End Region

End Class
