' Creates stored customer alert rows for two account events: a change of account status and the
' allotment of new cheque books. Each public method runs one query for the account's customer
' contact data and alert settings. It then lets an account-level setting override the account-type
' default, decides whether the mobile and email channels apply, and builds the message from a
' push-SMS template or a fixed fallback text. The rows are saved through
' dAlerts.InsertUpdateRecord. getStatusDescr supplies status text for the status-change message
' and caches custom statuses in the class-level dtStatus table. Option Strict Off lets the untyped
' DataRow values below be compared and assigned through late binding.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    'Adds Account Status Change Alert to Table. Called from dAccounts.ChangeStatus
    Public Sub GenerateAccountStatusChangeAlerts(ByVal pAcNo As Long, ByVal pOldStatus As Short, ByVal pNewStatus As Short, ByVal pNode As Integer, ByVal pOpr As Integer, ByVal blnDayBegin As Boolean)
        ' These are declared outside the Try so the Finally block can release whatever was created
        ' before an exception or an early Exit Sub.
        Dim dtAlerts, dtResults As DataTable
        Dim drNew As DataRow
        Dim objAlerts As dAlerts
        Dim strOldStatus As String
        Dim strNewStatus As String
        Dim Str As New System.Text.StringBuilder
        ' Both strings start empty and are reused across loop iterations. In the day-begin path
        ' they are only overwritten when one of the two history dates matches.
        strOldStatus = String.Empty
        strNewStatus = String.Empty
        Try


            'When called from Day Begin, we won't know the Old Status as it will already be changed.
            'Also we need to consider dormant accounts

            If blnDayBegin = False Then
                'Add the Cell Number to the recordset by subquery
                'Add Alert Whether Live
                'Added additional check for day begin process
                Str.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, ")
                ' Oracle takes the first qualifying cell number with rownum <= 1 and no ordering.
                ' Other databases use Top 1 ordered by CellNo, ProviderID, so the lowest cell
                ' number wins. Only numbers with a provider code above zero qualify.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Str.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
                Else
                    Str.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
                End If
                'Include a Subquery here at the end.
                Str.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.AccountStatusChanged & ",AcTypeAlertParameters apOrg " & " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & " and A.AcNo=" & pAcNo & " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & EnumClass.AlertType.AccountStatusChanged)
            Else
                'Bypass filtering if Day Begin Processing.
                Str.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, h.isDormant, h.InOperativeMarkedOn, h.OperativeMarkdOn, ")
                ' In the day-begin path the query does not filter on pAcNo. It returns every
                ' non-status-9 account that has a FromDayBegin history row marked inoperative or
                ' operative on dWorkingDate, so one call can produce many alerts.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Str.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
                Else
                    Str.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
                End If
                'Include a Subquery here at the end.
                'Modified for Ac Type Alert Checking, 10 May 2006
                Str.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.AccountStatusChanged & ",InOperativeAcHistory h, AcTypeAlertParameters apOrg " & " WHERE a.customernumber=cu.code and a.acno=h.acno and h.FromDayBegin=1 " & " and (h.InOperativeMarkedOn='" & GetDateStringForSQL(dWorkingDate, False) & "' or h.OperativeMarkdOn='" & GetDateStringForSQL(dWorkingDate, False) & "') " & " and " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & "" & " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & EnumClass.AlertType.AccountStatusChanged)
            End If

            ' Each result row joins the account to its customer and to the account-type alert
            ' setting for this alert code. AcNo1 is null when the account has no account-level
            ' setting of its own. Accounts with no account-type setting for the alert, or with
            ' Status 9, return no row at all.
            dtResults = OpenDataTable(Str.ToString, "", True)
            ' An empty result means no eligible account, so the method returns before any alert
            ' objects are created.
            If dtResults.Rows.Count = 0 Then
                Exit Sub
            End If

            Dim objDBP As New dBankParameters
            ' The dAlerts instance is given the bank's mobile-server flag. The table returned by
            ' GetRecord(-1, ...) serves as the schema for the new rows, which are all saved
            ' together after the loop.
            objAlerts = New dAlerts(objDBP.IsMobileServerEnable)
            dtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)

            For intCount As Integer = 0 To dtResults.Rows.Count - 1 Step 1

                'There is no need to check whether the mobile number is acupdated as the mobile number 
                'is updated in customer master directly. check required for debit alert only

                If dtResults.Rows(intCount).IsNull("AcNo1") Then
                    ' When the account has no account-level row, the account-type values become
                    ' the effective ones. For example, a null AcNo1 with IsLive2 = 1 makes IsLive1
                    ' = 1, so the alert goes ahead.
                    dtResults.Rows(intCount).Item("IsLive1") = dtResults.Rows(intCount).Item("IsLive2")
                End If
                If dtResults.Rows(intCount).IsNull("AcNo1") Then
                    dtResults.Rows(intCount).Item("EmailAlert1") = dtResults.Rows(intCount).Item("EmailAlert2")
                End If
                ' A live flag of 0, or a null that Val turns into 0, skips this account entirely.
                If Val(dtResults.Rows(intCount).Item("isLive1").ToString) = 0 Then
                    Continue For
                End If

                ' For this bank nature, email is switched on regardless of the customer's or the
                ' parameter settings. It is still turned off below if EmailID is blank.
                If mBankNature = EnumClass.BankNatureEnum.WellarixBank Then
                    'For this bank, E-Mail Addresses are not collected and the E-Mail address
                    'is shown as the last transaction PDF page.
                    dtResults.Rows(intCount).Item("EmailAllowed") = 1
                    dtResults.Rows(intCount).Item("EmailAlert1") = 1
                End If

                ' An EmailID of only "@" counts as missing, the same as an empty or null one. Or
                ' evaluates both sides, which causes no trouble here because each side only reads
                ' the row.
                If Val(dtResults.Rows(intCount).Item("EmailAllowed").ToString) = 0 _
                Or (dtResults.Rows(intCount).Item("EmailID").ToString.Trim.Length = 0 Or dtResults.Rows(intCount).Item("EmailID").ToString.Trim = "@") Then
                    dtResults.Rows(intCount).Item("EmailAlert1") = 0
                End If

                'Added check for Day Begin - 26 Oct 2010
                If Val(dtResults.Rows(intCount).Item("CellNo").ToString) = 0 OrElse Val(dtResults.Rows(intCount).Item("ProviderId").ToString) = 0 Then
                    ' Mobile delivery needs both a cell number and a provider. If either is null
                    ' or zero, wapallowed is cleared so MobileAlert becomes 0 further down.
                    dtResults.Rows(intCount).Item("wapallowed") = 0
                End If

                ' A row is written only if at least one channel survives the checks above. For
                ' example, wapallowed cleared by a missing CellNo together with EmailAlert1 = 0
                ' skips the account.
                If Val(dtResults.Rows(intCount).Item("wapallowed").ToString) <> 1 And Val(dtResults.Rows(intCount).Item("EmailAlert1").ToString) <> 1 Then
                    Continue For
                End If
                drNew = dtAlerts.NewRow
                drNew.Item("CustomerNumber") = dtResults.Rows(intCount).Item("CustomerNumber")
                drNew.Item("AcNo") = dtResults.Rows(intCount).Item("AcNo")
                ' MobileNumber is copied even when mobile delivery is off. MobileAlert below
                ' decides whether it is used.
                drNew.Item("MobileNumber") = dtResults.Rows(intCount).Item("CellNo")
                'Get  the Status Descriptions from Tables.
                If blnDayBegin Then
                    ' In day-begin mode the statuses are inferred from the history row.
                    ' OperativeMarkdOn equal to the working date means the account became
                    ' Operative again, coming from Dormant when IsDormant = 1 or In-Operative
                    ' otherwise. InOperativeMarkedOn on the working date means the reverse. The
                    ' query only returns rows where one of these dates is the working date.
                    If dtResults.Rows(intCount).IsNull("OperativeMarkdOn") = False AndAlso dtResults.Rows(intCount).Item("OperativeMarkdOn") = dWorkingDate Then
                        If Val(dtResults.Rows(intCount).Item("IsDormant").ToString) = 1 Then
                            strOldStatus = getStatusDescr(EnumClass.AccountStatusEnum.dormantAccounts)
                        Else
                            strOldStatus = getStatusDescr(EnumClass.AccountStatusEnum.InOperativeAccount)
                        End If
                        strNewStatus = getStatusDescr(EnumClass.AccountStatusEnum.Operative)
                    ElseIf dtResults.Rows(intCount).IsNull("InOperativeMarkedOn") = False AndAlso dtResults.Rows(intCount).Item("InOperativeMarkedOn") = dWorkingDate Then
                        If Val(dtResults.Rows(intCount).Item("IsDormant").ToString) = 1 Then
                            strNewStatus = getStatusDescr(EnumClass.AccountStatusEnum.dormantAccounts)
                        Else
                            strNewStatus = getStatusDescr(EnumClass.AccountStatusEnum.InOperativeAccount)
                        End If
                        strOldStatus = getStatusDescr(EnumClass.AccountStatusEnum.Operative)
                    End If
                Else
                    ' Outside day-begin the caller supplies both codes, and getStatusDescr turns
                    ' each into text, including custom statuses.
                    strOldStatus = getStatusDescr(pOldStatus)
                    strNewStatus = getStatusDescr(pNewStatus)
                End If
                Dim htTraceList As Specialized.NameValueCollection = New Specialized.NameValueCollection
                htTraceList.Add("AcNo", dtResults.Rows(intCount).Item("Acno").ToString)
                ' ShortAcNo holds the last six characters of the account number. For example,
                ' 1002003004567 gives "004567", and a shorter number is kept whole.
                htTraceList.Add("ShortAcNo", Right(dtResults.Rows(intCount).Item("Acno").ToString, 6))
                htTraceList.Add("OldStatus", strOldStatus)
                htTraceList.Add("NewStatus", strNewStatus)
                ' The template text for this alert type and language code is filled from
                ' htTraceList. Appending "" turns a Nothing result into an empty string, so the
                ' Trim check below cannot fail on null.
                drNew.Item("Message") = GetPushSMSString(EnumClass.AlertType.AccountStatusChanged, htTraceList, Val(dtResults.Rows(intCount).Item("LangCode").ToString)) & ""
                htTraceList.Clear()
                htTraceList = Nothing

                If drNew.Item("Message").ToString.Trim = "" Then
                    ' When no template text exists, a fixed English message is used, for example
                    ' "Status of Account 1234 Changed From Operative to Dormant".
                    drNew.Item("Message") = "Status of Account " & dtResults.Rows(intCount).Item("AcNo") & " Changed From " & strOldStatus & " to " & strNewStatus
                End If

                ' By this point wapallowed has already been cleared for rows without a usable cell
                ' number and provider, so MobileAlert = 1 implies both exist.
                If Val(dtResults.Rows(intCount).Item("wapallowed").ToString) = 1 Then
                    drNew.Item("MobileAlert") = 1
                Else
                    drNew.Item("MobileAlert") = 0
                End If
                drNew.Item("Priority") = 1
                drNew.Item("ProviderID") = dtResults.Rows(intCount).Item("ProviderId")
                drNew.Item("EntryDate") = dWorkingDate
                drNew.Item("NodeID") = pNode
                drNew.Item("UserID") = pOpr
                drNew.Item("AlertType") = EnumClass.AlertType.AccountStatusChanged

                ' Email, EmailSubject and EmailAlert = 1 are set only for the email channel.
                ' Otherwise only EmailAlert = 0 is written, and the other email columns keep their
                ' new-row defaults.
                If Val(dtResults.Rows(intCount).Item("EmailAlert1").ToString) = 1 Then
                    drNew.Item("Email") = dtResults.Rows(intCount).Item("EmailID")
                    drNew.Item("EmailAlert") = 1
                    drNew.Item("EmailSubject") = "Account Status Changed " & dtResults.Rows(intCount).Item("AcNo") & " " & mvarBankShortName
                Else
                    drNew.Item("EmailAlert") = 0
                End If

                dtAlerts.Rows.Add(drNew)

            Next
            ' Every row may have been skipped, so the save runs only when at least one alert was
            ' added.
            If dtAlerts.Rows.Count > 0 Then
                objAlerts.InsertUpdateRecord(dtAlerts)
            End If


        Catch ex As Exception
            ' Any exception ends the call without reaching the caller, so the account event that
            ' called this method is never interrupted. Alerts not yet saved are lost.
            Exit Sub
        Finally
            ' Cleanup runs on success, on early Exit Sub and after an exception. The null checks
            ' cover failures that happen before either table is created.
            If Not dtResults Is Nothing Then
                dtResults.Rows.Clear()
                dtResults.Clear()
                dtResults.Dispose()
                dtResults = Nothing
            End If
            If Not dtAlerts Is Nothing Then
                dtAlerts.Rows.Clear()
                dtAlerts.Clear()
                dtAlerts.Dispose()
                dtAlerts = Nothing
            End If
            objAlerts = Nothing
            drNew = Nothing

        End Try

    End Sub

    'Adds New Cheque Book Allotment to Table. Called from dChequebooks.Allot
    Public Sub GenerateNewChequeBookAllotedAlerts(ByVal pAcNo As Long, ByVal pBooks As Integer, ByVal pPages As Integer, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtAlerts, dtResults As DataTable
        Dim drNew As DataRow
        Dim objAlerts As dAlerts
        Dim Str As New System.Text.StringBuilder

        Try
            Str.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, ")

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Str.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                Str.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            'Modified for Ac Type Alert Checking, 10 May 2006
            Str.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.NewChequeBookAllotted & ",AcTypeAlertParameters apOrg " & " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & " and A.AcNo=" & pAcNo & " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & EnumClass.AlertType.NewChequeBookAllotted)
            ' This query matches the status-change query for a single account. It differs only in
            ' the alert code and an extra A.Authorised = 0 condition.
            dtResults = OpenDataTable(Str.ToString, "", True)
            If dtResults.Rows.Count = 0 Then
                Exit Sub
            End If
            Dim objDBP As New dBankParameters
            objAlerts = New dAlerts(objDBP.IsMobileServerEnable)
            dtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)

            ' Only the first result row is examined, since the query is keyed on a single account
            ' number. Precedence is the same as before: with no account-level row, the
            ' account-type live and email flags apply.
            If dtResults.Rows(0).IsNull("AcNo1") Then
                dtResults.Rows(0).Item("IsLive1") = dtResults.Rows(0).Item("IsLive2")
            End If
            If dtResults.Rows(0).IsNull("AcNo1") Then
                dtResults.Rows(0).Item("EmailAlert1") = dtResults.Rows(0).Item("EmailAlert2")
            End If
            ' With a single account, the non-live case simply leaves the method, and Finally still
            ' disposes the result table and the alert template.
            If Val(dtResults.Rows(0).Item("isLive1").ToString) = 0 Then
                Exit Sub
            End If

            If mBankNature = EnumClass.BankNatureEnum.WellarixBank Then
                'For this bank, E-Mail Addresses are not collected and the E-Mail address
                'is shown as the last transaction PDF page.
                dtResults.Rows(0).Item("EmailAllowed") = 1
                dtResults.Rows(0).Item("EmailAlert1") = 1
            End If

            ' The email and mobile eligibility rules are the same as in
            ' GenerateAccountStatusChangeAlerts. A blank or "@" EmailID disables email, and a
            ' missing cell number or provider disables mobile.
            If Val(dtResults.Rows(0).Item("EmailAllowed").ToString) = 0 _
            Or (dtResults.Rows(0).Item("EmailID").ToString.Trim.Length = 0 Or dtResults.Rows(0).Item("EmailID").ToString.Trim = "@") Then
                dtResults.Rows(0).Item("EmailAlert1") = 0
            End If
            'Added check for Day Begin - 26 Oct 2010
            If Val(dtResults.Rows(0).Item("CellNo").ToString) = 0 OrElse Val(dtResults.Rows(0).Item("ProviderId").ToString) = 0 Then
                dtResults.Rows(0).Item("wapallowed") = 0
            End If
            ' If neither channel remains, nothing is saved and the method returns before a row is
            ' built.
            If Val(dtResults.Rows(0).Item("wapallowed").ToString) <> 1 And Val(dtResults.Rows(0).Item("EmailAlert1").ToString) <> 1 Then
                Exit Sub
            End If

            drNew = dtAlerts.NewRow
            drNew.Item("CustomerNumber") = dtResults.Rows(0).Item("CustomerNumber")
            drNew.Item("AcNo") = dtResults.Rows(0).Item("AcNo")
            drNew.Item("MobileNumber") = dtResults.Rows(0).Item("CellNo")
            Dim htTraceList As Specialized.NameValueCollection = New Specialized.NameValueCollection
            ' The book and page counts are passed to the template as text, together with the full
            ' and six-character account numbers.
            htTraceList.Add("Books", CStr(pBooks))
            htTraceList.Add("Pages", CStr(pPages))
            htTraceList.Add("AcNo", dtResults.Rows(0).Item("Acno").ToString)
            htTraceList.Add("ShortAcNo", Right(dtResults.Rows(0).Item("Acno").ToString, 6))
            drNew.Item("Message") = GetPushSMSString(EnumClass.AlertType.NewChequeBookAllotted, htTraceList, Val(dtResults.Rows(0).Item("LangCode").ToString)) & ""
            htTraceList.Clear()
            htTraceList = Nothing
            If drNew.Item("Message").ToString.Trim = "" Then
                ' Fallback text used when the template returns nothing. For example, pBooks = 2
                ' and pPages = 50 give "New 2 Chequebook(s) of 50 page Alloted to A/c 1234".
                drNew.Item("Message") = "New " & CStr(pBooks) & " Chequebook(s) of " & CStr(pPages) & " page Alloted to A/c " & dtResults.Rows(0).Item("Acno")
            End If
            If Val(dtResults.Rows(0).Item("wapallowed").ToString) = 1 Then
                drNew.Item("MobileAlert") = 1
            Else
                drNew.Item("MobileAlert") = 0
            End If
            drNew.Item("Priority") = 1
            drNew.Item("ProviderID") = dtResults.Rows(0).Item("ProviderId")
            drNew.Item("EntryDate") = dWorkingDate
            drNew.Item("NodeID") = pNode
            drNew.Item("UserID") = pOpr
            drNew.Item("AlertType") = EnumClass.AlertType.NewChequeBookAllotted
            If Val(dtResults.Rows(0).Item("EmailAlert1").ToString) = 1 Then
                drNew.Item("Email") = dtResults.Rows(0).Item("EmailID")
                drNew.Item("EmailAlert") = 1
                drNew.Item("EmailSubject") = "New Chequebook Alloted " & dtResults.Rows(0).Item("AcNo") & " " & mvarBankShortName
            Else
                drNew.Item("EmailAlert") = 0
            End If

            dtAlerts.Rows.Add(drNew)
            ' Exactly one row has been added at this point, so the save needs no count check,
            ' unlike the loop version.
            objAlerts.InsertUpdateRecord(dtAlerts)

        Catch ex As Exception
            ' Failures are absorbed here as well, so cheque book allotment continues even if the
            ' alert cannot be built or saved.
            Exit Sub
        Finally
            If Not dtResults Is Nothing Then
                dtResults.Rows.Clear()
                dtResults.Clear()
                dtResults.Dispose()
                dtResults = Nothing
            End If
            If Not dtAlerts Is Nothing Then
                dtAlerts.Rows.Clear()
                dtAlerts.Clear()
                dtAlerts.Dispose()
                dtAlerts = Nothing
            End If
            objAlerts = Nothing
            drNew = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Maps an account status code to display text. The fixed statuses are answered from the Select
    ''' Case. Any other code is looked up in the AccountStatus table, using its English-language
    ''' rows only.
    ''' </summary>
    Private Function getStatusDescr(ByVal pStatus As Short) As String
        Try
            Select Case pStatus
                Case EnumClass.AccountStatusEnum.Operative : Return "Operative"
                Case EnumClass.AccountStatusEnum.InOperativeAccount : Return "In-Operative"
                Case EnumClass.AccountStatusEnum.dormantAccounts : Return "Dormant"
                Case EnumClass.AccountStatusEnum.SuitFile : Return "Suit-Filed"
                Case EnumClass.AccountStatusEnum.Decree : Return "Decreed"
                Case EnumClass.AccountStatusEnum.Recalled : Return "Re-Called"
                Case EnumClass.AccountStatusEnum.WithdrawalStopped : Return "Withdrawals Stopped"
                Case EnumClass.AccountStatusEnum.OperationsStopped : Return "Operations Stopped"
                Case EnumClass.AccountStatusEnum.AccountClosed : Return "Closed"
                Case EnumClass.AccountStatusEnum.Frozen : Return "Frozen"
                Case Else
                    ' The custom status table is loaded once, on the first unmatched code, and
                    ' kept in dtStatus for later calls on this instance. A new status added
                    ' afterwards is not seen until the cache is cleared.
                    If dtStatus Is Nothing Then
                        'Fetching custom statuses if any
                        dtStatus = OpenDataTable("Select code,descr from AccountStatus where UPPER(LangId)='EN-US'", "", True)
                    End If

                    ' The filter is built from the numeric code. For example, status 15 gives
                    ' "Code=15" and matches that row's descr.
                    drStatus = dtStatus.Select("Code=" & pStatus)
                    If drStatus.Length > 0 AndAlso drStatus(0)("descr").ToString.Trim.Length > 0 Then
                        Return drStatus(0)("descr").ToString.Trim
                    Else
                        ' When no row exists or its description is blank, the numeric code itself
                        ' becomes the text. For example, 15 becomes "15".
                        Return pStatus.ToString
                    End If
            End Select
        Catch ex As Exception
            ' On any failure a single space is returned, so the calling message still forms, with
            ' a blank where the status would be.
            Return " "
        End Try
    End Function
End Class
