' Builds SMS and email alerts for credit limits whose next review date falls inside a due window
' set per account type and currency. The method loads the parameter rows for the alert code and
' creates a temporary table that supplies each window. It then joins limits, accounts, customers
' and the account-level override rows to find the candidates. Each candidate's channel flags are
' resolved and, if a channel remains, a row is added to a table from dAlerts. Each parameter row's
' LastExecutedUpto is moved up to its window end, so a review date that has been alerted is not
' picked up again. The alerts are saved before the parameters, and the temporary table is removed
' in every outcome.
Imports System.Text
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.BaseClasses
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Collections.Specialized

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' pNode and pOpr are stored on each alert. They also end the temporary table name, after a
    ''' timestamp down to hundredths of a second, so separate runs use different names.
    ''' </summary>
    Public Sub GenerateLimitNextReviewDateDueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtCustomerAlerts As DataTable
        Dim dt As DataTable = Nothing
        Dim dtAcctAlertParam As DataTable = Nothing
        Dim dAlerts As dAlerts
        Dim drNew As DataRow
        Dim sSQL As New StringBuilder
        Dim rowsAcTypeAlertParam As DataRow()
        Dim htParams As NameValueCollection
        Dim TempTableName As String = ""


        Try
            ' This table stays open for the whole run so that LastExecutedUpto can be changed in
            ' place and saved at the end.
            dtCustomerAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.Limit_Next_Review_Date_Due, "AcTypeAlertParameters", True)

            If dtCustomerAlerts.Rows.Count = 0 Then
                Exit Sub
            End If

            ' On SQL Server, a '#' name makes a temporary table for the session only, which goes
            ' away when the connection closes. Other databases get a real table, which the Finally
            ' block drops.
            If Me.DBType = DataBaseTypeEnum.SQLSERVER Then
                TempTableName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                TempTableName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If

            CreateTemporaryTable(TempTableName, AlertType.Limit_Next_Review_Date_Due)

            sSQL.Append("SELECT a.CustomerNumber, A.Acno, la.limitnumber, la.NextReviewDate, A.CurrencyCode, ")

            ' Both branches take one mobile number per customer, and only where the number is not
            ' empty or '0' and ProviderID is above 0. Oracle takes any such row through rownum;
            ' SQL Server takes the first when ordered by CellNo and ProviderID.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                sSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P " & _
                        "where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' " & _
                        "and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                        "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P " & _
                        "where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' " & _
                        "and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P " & _
                        "where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' " & _
                        "and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                        " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P " & _
                        "where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' " & _
                        "and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' aap is the account's own override and is outer joined, so AcNo1 is null when the
            ' account has none; apOrg holds the account type's defaults. Limits and accounts with
            ' status 9 are left out. For example, with LastExecutedUpto on the 10th and a window
            ' from the 1st to the 20th, a review on the 15th qualifies and one on the 8th does
            ' not.
            sSQL.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed," & _
                        "(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                        " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                        " FROM LimitAccount la,Customer cu, Accounts A " & _
                        "Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.Limit_Next_Review_Date_Due & "," & TempTableName & " ap,AcTypeAlertParameters apOrg " & _
                        " WHERE a.customernumber=cu.code and la.AcNo = A.Acno and " & GetIsNullForSQL() & "(la.status,0)<>9 And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0  " & _
                        "and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and " & _
                        "ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                        " and (apOrg.LastExecutedUpto is null or la.NextReviewDate > apOrg.LastExecutedUpto) " & _
                        " and la.NextReviewDate between ap.FromDueDate and ap.ToDueDate ")

            dt = OpenDataTable(sSQL.ToString, "", True)
            If dt.Rows.Count = 0 Then Exit Sub
            ' dAlerts is only created when there is at least one candidate. The table it returns
            ' from GetRecord(-1, ...) is where the new alert rows are added.
            dAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)

            dtAcctAlertParam = dAlerts.GetRecord(-1, Nothing, Nothing)
            For intCtr As Integer = 0 To dt.Rows.Count - 1
                ' With no account-level override, the account type's IsLive and EmailAlert apply.
                If dt.Rows(intCtr).IsNull("AcNo1") Then
                    dt.Rows(intCtr)("IsLive1") = dt.Rows(intCtr)("IsLive2")
                End If
                If dt.Rows(intCtr).IsNull("AcNo1") Then
                    dt.Rows(intCtr)("EmailAlert1") = dt.Rows(intCtr)("EmailAlert2")
                End If

                ' Rows that are not live are skipped, and the LastExecutedUpto for them is not
                ' changed here.
                If Val(dt.Rows(intCtr)("isLive1").ToString) = 0 Then Continue For

                ' For mBankNature 19, email is switched on before the address check below, so a
                ' usable address is still required.
                If mBankNature = 19 Then
                    dt.Rows(intCtr)("EmailAllowed") = 1
                    dt.Rows(intCtr)("EmailAlert1") = 1
                End If

                ' Email is turned off when it is not allowed, or when the address is blank or only
                ' "@".
                If Val(dt.Rows(intCtr)("EmailAllowed").ToString) = 0 Or (dt.Rows(intCtr)("EmailID").ToString.Trim.Length = 0 Or dt.Rows(intCtr)("EmailID").ToString.Trim = "@") Then
                    dt.Rows(intCtr)("EmailAlert1") = 0
                End If

                ' Mobile is turned off when there is no cell number or provider.
                If Val(dt.Rows(intCtr)("CellNo").ToString) = 0 OrElse Val(dt.Rows(intCtr)("ProviderId").ToString) = 0 Then
                    dt.Rows(intCtr)("wapallowed") = 0
                End If

                ' Rows left with neither channel produce no alert.
                If Val(dt.Rows(intCtr)("wapallowed").ToString) <> 1 And Val(dt.Rows(intCtr)("EmailAlert1").ToString) <> 1 Then Continue For

                drNew = dtAcctAlertParam.NewRow

                drNew("CustomerNumber") = dt.Rows(intCtr)("CustomerNumber")
                drNew("AcNo") = dt.Rows(intCtr)("AcNo")
                drNew("MobileNumber") = dt.Rows(intCtr)("CellNo")


                htParams = New NameValueCollection
                htParams.Add("CurrencyCode", dt.Rows(intCtr)("CurrencyCode").ToString)
                htParams.Add("AcNo", dt.Rows(intCtr)("Acno").ToString)
                ' Keeps the last six characters; for example, "001234567890" becomes "567890".
                htParams.Add("ShortAcNo", Right(dt.Rows(intCtr)("Acno").ToString, 6))
                htParams.Add("LimitNo", dt.Rows(intCtr)("LimitNumber").ToString)
                ' usCulture keeps the month abbreviation the same whatever culture the thread runs
                ' in.
                htParams.Add("NextReviewDate", CDate(dt.Rows(intCtr)("NextReviewDate")).ToString("dd/MMM/yyyy", usCulture))
                ' The & "" turns a Nothing result into an empty string. An empty template result
                ' falls back to the fixed message below.
                drNew("Message") = GetPushSMSString(AlertType.Limit_Next_Review_Date_Due, htParams, CShort(Val(dt.Rows(intCtr)("LangCode").ToString))) & ""

                htParams.Clear()
                htParams = Nothing

                If drNew("Message").ToString.Trim = "" Then
                    drNew("Message") = "Dear Customer, Limit Review for A/c " & dt.Rows(intCtr)("Acno") & "/" & dt.Rows(intCtr)("LimitNumber") & " " & " will be due on " & CDate(dt.Rows(intCtr)("NextReviewDate")).ToString("dd/MMM/yyyy", usCulture)
                End If

                If Val(dt.Rows(intCtr)("wapallowed").ToString) = 1 Then
                    drNew("MobileAlert") = 1
                Else
                    drNew("MobileAlert") = 0
                End If

                drNew("Priority") = 1
                drNew("ProviderID") = dt.Rows(intCtr)("ProviderId")
                drNew("EntryDate") = dWorkingDate
                drNew("NodeID") = pNode
                drNew("UserID") = pOpr
                drNew("AlertType") = AlertType.Limit_Next_Review_Date_Due

                If Val(dt.Rows(intCtr)("EmailAlert1").ToString) = 1 Then
                    drNew("Email") = dt.Rows(intCtr)("EmailID")
                    drNew("EmailAlert") = 1
                    drNew("EmailSubject") = "Limit Review Due " & dt.Rows(intCtr)("AcNo") & "/" & dt.Rows(intCtr)("LimitNumber") & " " & mvarBankShortName
                Else
                    drNew("EmailAlert") = 0
                End If

                dtAcctAlertParam.Rows.Add(drNew)

                ' Finds the parameter row for this account's type and currency and sets its window
                ' end as the new LastExecutedUpto. This only happens for rows that produced an
                ' alert.
                rowsAcTypeAlertParam = dtCustomerAlerts.Select("AcType=" & gAccountType(dt.Rows(intCtr)("AcNo")) & " and CurrencyCode='" & dt.Rows(intCtr)("CurrencyCode") & "' ")
                rowsAcTypeAlertParam(0)("LastExecutedUpto") = dt.Rows(intCtr)("ToDueDate")

            Next

            ' Both saves run only when at least one alert was built; the alerts are written first,
            ' then the updated parameters.
            If dtAcctAlertParam.Rows.Count > 0 Then
                dAlerts.InsertUpdateRecord(dtAcctAlertParam)
                UpdateDataTable(dtCustomerAlerts, True)
            End If

        Catch ex As Exception
            ' Rethrows unchanged, without LANVOVEXError; the Finally block still runs.
            Throw

        Finally
            ' Also runs after the early Exit Sub calls. Closing the connection removes the SQL
            ' Server '#' table, while other databases drop the table explicitly.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                DropTableExist(TempTableName, True)
            End If

            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If

            If Not dtAcctAlertParam Is Nothing Then
                dtAcctAlertParam.Rows.Clear()
                dtAcctAlertParam.Clear()
                dtAcctAlertParam.Dispose()
                dtAcctAlertParam = Nothing
            End If

            dAlerts = Nothing
            drNew = Nothing
        End Try

    End Sub


End Class
