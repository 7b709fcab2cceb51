' Builds and queues customer alerts for returned outward and inward clearing cheques and for
' activation of statements by email, and clears a per-customer account flag. Each alert method
' reads the first row for one account or customer and, for cheque returns, settles account-level
' alert settings over account-type defaults. It then decides whether the mobile channel, email or
' neither applies and adds one row to the table that dAlerts.GetRecord returns before passing it
' to InsertUpdateRecord. Message text comes from GetPushSMSString or a caller template, with a
' fixed sentence when that is blank. The alert methods swallow every exception, while the account
' update rethrows.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports System.Data
Imports Solroza.Banking.CBS.Enums

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' Queues at most one alert for a returned outward cheque on pAcNo, and only when the alert is
    ''' live and the customer has a usable mobile number or email address.
    ''' </summary>
    Public Sub GenerateOutwardClgReturnAlerts(ByVal pChqNo As Integer, ByVal pAmount As Decimal, _
                                              ByVal pAcNo As Long, ByVal pNode As Int32, ByVal pOpr As Int32)
        Dim vDataRow As DataRow
        Dim g_DataSet As DataTable = Nothing
        Dim objAlert As dAlerts
        Dim sbSQL As New System.Text.StringBuilder

        Dim vDataTable As DataTable = Nothing
        Dim NVparam As System.Collections.Specialized.NameValueCollection

        Try
            ' The select returns one row per matching account, with the customer's contact fields,
            ' per-account settings in columns suffixed 1 and account-type defaults in columns
            ' suffixed 2.
            sbSQL.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, am.ClearBalance, ")

            ' Oracle has no TOP, so rownum <= 1 picks a single cell number. Both branches take
            ' only numbers that are not blank and have a provider above zero. The two subqueries
            ' are separate; only the Top 1 form orders both alike, so they take the same row.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sbSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL _
                    & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " _
                    & "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL _
                    & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")

            Else
                sbSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " _
                    & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The per-account settings come in through a left outer join, so AcNo1 is null when
            ' the account has no override for this alert code. The account-type defaults are
            ' joined in the WHERE clause, so an account whose type and currency have no row for
            ' this code returns no rows at all.
            sbSQL.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " _
                & " aap.AcNo AcNo1,apOrg.AcType AcType2, " _
                & " aap.IsLive IsLive1,aap.TrnAmount TrnAmount1,aap.MinBalance MinBalance1,aap.EmailAlert EmailAlert1, " _
                & " apOrg.IsLive IsLive2,apOrg.TrnAmount TrnAmount2,apOrg.MinBalance MinBalance2,apOrg.EmailAlert EmailAlert2 " _
                & " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.RetOutwardCheque _
                & ",AccountMaster AM, AcTypeAlertParameters apOrg  WHERE a.customernumber=cu.code and " & GetIsNullForSQL & "(A.Status,0) <> 9 and A.Authorised=0  and a.acno=am.acno and " _
                & "A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & EnumClass.AlertType.RetOutwardCheque)

            sbSQL.Append(" and a.acno=" & pAcNo)
            ' Only Rows(0) is read from here on, so any further rows the joins produce are
            ' ignored.
            vDataTable = OpenDataTable(sbSQL.ToString)

            ' Returning here leaves the account silently without an alert; the Finally block still
            ' runs.
            If vDataTable.Rows.Count = 0 Then Exit Sub
            Dim bankParam As New dBankParameters
            objAlert = New dAlerts(bankParam.IsMobileServerEnable)

            ' The returned table supplies the column layout for the new alert row built below.
            g_DataSet = objAlert.GetRecord(, , )

            ' With no per-account override, the account-type defaults stand in for the live flag
            ' and the email flag.
            If vDataTable.Rows(0).IsNull("AcNo1") Then vDataTable.Rows(0)("IsLive1") = vDataTable.Rows(0)("IsLive2")
            If vDataTable.Rows(0).IsNull("AcNo1") Then vDataTable.Rows(0)("EmailAlert1") = vDataTable.Rows(0)("EmailAlert2")
            ' A live flag that reads as zero, including a null that Val turns into 0, ends the
            ' method with no alert queued.
            If Val(vDataTable.Rows(0)("isLive1").ToString) = 0 Then Exit Sub
            If vDataTable.Rows(0).IsNull("AcNo1") Then
                vDataTable.Rows(0)("TrnAmount1") = Val(vDataTable.Rows(0)("TrnAmount2").ToString)
            ElseIf Not vDataTable.Rows(0).IsNull("AcType2") Then
                ' When an override exists, the larger of the two limits wins; an account value of
                ' 5000 against a type value of 10000 leaves TrnAmount1 at 10000.
                vDataTable.Rows(0)("TrnAmount1") = Math.Max(Val(vDataTable.Rows(0)("TrnAmount1").ToString), Val(vDataTable.Rows(0)("TrnAmount2").ToString))
            End If
            If vDataTable.Rows(0).IsNull("AcNo1") Then
                vDataTable.Rows(0)("MinBalance1") = vDataTable.Rows(0)("MinBalance2")
            ElseIf Not vDataTable.Rows(0).IsNull("AcType2") Then
                vDataTable.Rows(0)("MinBalance1") = Math.Max(Val(vDataTable.Rows(0)("MinBalance1").ToString), Val(vDataTable.Rows(0)("MinBalance2").ToString))
            End If

            ' When mBankNature is 19, email is switched on for this alert, but the address checks
            ' that follow can still switch it off again.
            If mBankNature = 19 Then
                vDataTable.Rows(0)("EmailAllowed") = 1
                vDataTable.Rows(0)("EmailAlert1") = 1
            End If

            ' An address that is blank or is only "@" counts as no address.
            If Val(vDataTable.Rows(0)("EmailAllowed").ToString) = 0 Or vDataTable.Rows(0)("EmailID").ToString.Trim.Length = 0 Or vDataTable.Rows(0)("EmailID").ToString.Trim = "@" Then
                vDataTable.Rows(0)("EmailAlert1") = 0
            End If

            ' Val("") is 0, so a missing cell number or provider turns the mobile channel off even
            ' when the customer allows it.
            If Val(vDataTable.Rows(0)("CellNo").ToString) = 0 OrElse Val(vDataTable.Rows(0)("ProviderId").ToString) = 0 Then
                vDataTable.Rows(0)("wapallowed") = 0
            End If
            ' The empty Then branch means the method goes on only when at least one channel
            ' survived the checks above.
            If Val(vDataTable.Rows(0)("wapallowed").ToString) = 1 Or Val(vDataTable.Rows(0)("EmailAlert1").ToString) = 1 Then

            Else
                Exit Sub
            End If

            vDataRow = g_DataSet.NewRow

            vDataRow("CustomerNumber") = vDataTable.Rows(0)("CustomerNumber")
            vDataRow("AcNo") = vDataTable.Rows(0)("AcNo")
            vDataRow("MobileNumber") = vDataTable.Rows(0)("CellNo")

            NVparam = New System.Collections.Specialized.NameValueCollection
            NVparam.Add("ChqNo", pChqNo)
            NVparam.Add("Amount", pAmount.ToString("0.00"))
            NVparam.Add("AcNo", pAcNo)
            ' ShortAcNo keeps the last six digits; account 123456789012 gives "789012".
            NVparam.Add("ShortAcNo", Microsoft.VisualBasic.Right(pAcNo.ToString, 6))

            ' Appending "" turns a Nothing result into an empty string, so the Trim check below
            ' cannot fail on a missing template.
            vDataRow("Message") = GetPushSMSString(EnumClass.AlertType.RetOutwardCheque, NVparam, Val(vDataTable.Rows(0)("LangCode").ToString)) & ""
            NVparam.Clear()
            NVparam = Nothing

            ' The fixed English text is used only when no template text came back for this alert
            ' type and language.
            If vDataRow("Message").ToString.Trim = "" Then
                vDataRow("Message") = "Outward Return Cheque No " & pChqNo & ", Amount " & _
                    pAmount.ToString("0.00") & " AcNo " & pAcNo
            End If

            If Val(vDataTable.Rows(0)("wapallowed").ToString) = 1 Then
                vDataRow("MobileAlert") = 1
            Else
                vDataRow("MobileAlert") = 0
            End If

            vDataRow("Priority") = 1

            vDataRow("ProviderID") = vDataTable.Rows(0)("ProviderId")
            ' The alert is dated by the working date, not by the system clock.
            vDataRow("EntryDate") = dWorkingDate
            vDataRow("NodeID") = pNode
            vDataRow("UserID") = pOpr
            vDataRow("AlertType") = EnumClass.AlertType.RetOutwardCheque

            ' Email fields are filled only when the email channel survived; otherwise Email and
            ' EmailSubject are left unset.
            If Val(vDataTable.Rows(0)("EmailAlert1").ToString) = 1 Then
                vDataRow("Email") = vDataTable.Rows(0)("EmailID")
                vDataRow("EmailAlert") = 1
                vDataRow("EmailSubject") = "Outward Return " & vDataTable.Rows(0)("AcNo") & " " & mvarBankShortName
            Else
                vDataRow("EmailAlert") = 0
            End If

            g_DataSet.Rows.Add(vDataRow)

            ' The row goes to storage only after every field is set; any failure before this line
            ' queues nothing.
            objAlert.InsertUpdateRecord(g_DataSet)

        Catch ex As Exception
            ' Errors are dropped so that a failed alert never breaks the clearing operation that
            ' called it.
            Exit Sub
        Finally
            ' Both tables are emptied and disposed whether the method finishes, returns early or
            ' fails.
            If Not vDataTable Is Nothing Then
                vDataTable.Rows.Clear()
                vDataTable.Clear()
                vDataTable.Dispose()
                vDataTable = Nothing
            End If
            If Not g_DataSet Is Nothing Then
                g_DataSet.Rows.Clear()
                g_DataSet.Clear()
                g_DataSet.Dispose()
                g_DataSet = Nothing
            End If
            objAlert = Nothing
            vDataRow = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Queues an alert for a returned inward cheque. It follows the same rules as the outward
    ''' version, adds a return reason and a guard against duplicate daily runs, and can swap the
    ''' message for a debit-presentation notice.
    ''' </summary>
    Public Sub GenerateInwardClgReturnAlerts(ByVal pChqNo As Integer, ByVal pAmount As Decimal, _
                                             ByVal pAcNo As Long, ByVal pReasonCode As Integer, _
                                             ByVal pNode As Int32, ByVal pOpr As Int32, _
                                             ByVal pDailyAuto As Integer, ByVal pIsBalanceShort As Boolean, _
                                             Optional ByVal blnDebitClgEntry As Boolean = False)
        Dim vDataRow As DataRow
        Dim g_DataSet As DataTable = Nothing
        Dim objAlert As dAlerts
        Dim sbSQL As New System.Text.StringBuilder
        Dim NVparam As System.Collections.Specialized.NameValueCollection

        Dim vDataTable As DataTable = Nothing

        Try
            ' The freezingamount column is read only for the balance shown in the
            ' debit-presentation message.
            sbSQL.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, am.ClearBalance,am.freezingamount, ")

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sbSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL _
                    & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " _
                    & "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL _
                    & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")

            Else
                sbSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " _
                    & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The query matches the outward version except that every alert code used is
            ' RetInwardCheque.
            sbSQL.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " _
                        & " aap.AcNo AcNo1,apOrg.AcType AcType2, " _
                        & " aap.IsLive IsLive1,aap.TrnAmount TrnAmount1,aap.MinBalance MinBalance1,aap.EmailAlert EmailAlert1, " _
                        & " apOrg.IsLive IsLive2,apOrg.TrnAmount TrnAmount2,apOrg.MinBalance MinBalance2,apOrg.EmailAlert EmailAlert2 " _
                        & " FROM Customer cu,Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.RetInwardCheque _
                        & ",AccountMaster AM, AcTypeAlertParameters apOrg  WHERE a.customernumber=cu.code and " & GetIsNullForSQL & "(A.Status,0) <> 9 and A.Authorised=0  and a.acno=am.acno and " _
                        & "A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & EnumClass.AlertType.RetInwardCheque)

            sbSQL.Append(" and a.acno=" & pAcNo)
            vDataTable = OpenDataTable(sbSQL.ToString)

            If vDataTable.Rows.Count = 0 Then Exit Sub
            Dim bankParam As New dBankParameters
            objAlert = New dAlerts(bankParam.IsMobileServerEnable)

            g_DataSet = objAlert.GetRecord(, , )

            ' Override and fallback rules are the same as in GenerateOutwardClgReturnAlerts, so a
            ' change to one should usually be made to both.
            If vDataTable.Rows(0).IsNull("AcNo1") Then vDataTable.Rows(0)("IsLive1") = vDataTable.Rows(0)("IsLive2")
            If vDataTable.Rows(0).IsNull("AcNo1") Then vDataTable.Rows(0)("EmailAlert1") = vDataTable.Rows(0)("EmailAlert2")
            If Val(vDataTable.Rows(0)("isLive1").ToString) = 0 Then Exit Sub
            If vDataTable.Rows(0).IsNull("AcNo1") Then
                vDataTable.Rows(0)("TrnAmount1") = Val(vDataTable.Rows(0)("TrnAmount2").ToString)
            ElseIf Not vDataTable.Rows(0).IsNull("AcType2") Then
                vDataTable.Rows(0)("TrnAmount1") = Math.Max(Val(vDataTable.Rows(0)("TrnAmount1").ToString), Val(vDataTable.Rows(0)("TrnAmount2").ToString))
            End If
            If vDataTable.Rows(0).IsNull("AcNo1") Then
                vDataTable.Rows(0)("MinBalance1") = vDataTable.Rows(0)("MinBalance2")
            ElseIf Not vDataTable.Rows(0).IsNull("AcType2") Then
                vDataTable.Rows(0)("MinBalance1") = Math.Max(Val(vDataTable.Rows(0)("MinBalance1").ToString), Val(vDataTable.Rows(0)("MinBalance2").ToString))
            End If

            If mBankNature = 19 Then
                vDataTable.Rows(0)("EmailAllowed") = 1
                vDataTable.Rows(0)("EmailAlert1") = 1
            End If

            If Val(vDataTable.Rows(0)("EmailAllowed").ToString) = 0 Or vDataTable.Rows(0)("EmailID").ToString.Trim.Length = 0 Or vDataTable.Rows(0)("EmailID").ToString.Trim = "@" Then
                vDataTable.Rows(0)("EmailAlert1") = 0
            End If

            If Val(vDataTable.Rows(0)("CellNo").ToString) = 0 OrElse Val(vDataTable.Rows(0)("ProviderId").ToString) = 0 Then
                vDataTable.Rows(0)("wapallowed") = 0
            End If
            If Val(vDataTable.Rows(0)("wapallowed").ToString) = 1 Or Val(vDataTable.Rows(0)("EmailAlert1").ToString) = 1 Then
            Else
                Exit Sub
            End If

            ' A positive pDailyAuto marks an automated run. If IsAlertAlreadySent reports that run
            ' as sent for the working date, nothing is queued, so a repeated run does not send the
            ' alert twice.
            If pDailyAuto > 0 Then
                Dim dAlert As New dAlerts
                Dim blnAlreadyAutoSentAlert As Boolean = dAlert.IsAlertAlreadySent(pDailyAuto, dWorkingDate)
                If blnAlreadyAutoSentAlert Then
                    Exit Sub
                End If
            End If

            vDataRow = g_DataSet.NewRow

            vDataRow("CustomerNumber") = vDataTable.Rows(0)("CustomerNumber")
            vDataRow("AcNo") = vDataTable.Rows(0)("AcNo")
            vDataRow("MobileNumber") = vDataTable.Rows(0)("CellNo")

            Dim strReason As String = ""
            Dim g_ReasonTable As DataTable
            ' The reason heading is read from the first row that dReturnReason.GetRecord returns;
            ' a zero or negative code skips the lookup.
            If pReasonCode > 0 Then
                Dim objReason As New dReturnReason
                g_ReasonTable = objReason.GetRecord(pReasonCode)
                If g_ReasonTable IsNot Nothing AndAlso g_ReasonTable.Rows.Count > 0 Then
                    strReason = g_ReasonTable.Rows(0)("reasonhead").ToString
                End If
            End If
            ' With no reason text found, a balance-short return gets its own phrase and any other
            ' return gets " * ".
            If strReason.Trim = "" Then
                If pIsBalanceShort Then
                    strReason = " -Balance Short In Account"
                Else
                    strReason = " * "
                End If

            End If

            NVparam = New System.Collections.Specialized.NameValueCollection
            NVparam.Add("ChqNo", pChqNo)
            NVparam.Add("Amount", pAmount.ToString("0.00"))
            NVparam.Add("AcNo", pAcNo)
            NVparam.Add("ShortAcNo", Microsoft.VisualBasic.Right(pAcNo.ToString, 6))
            ' The template receives the reason under the key Reason, in addition to the keys the
            ' outward alert passes.
            NVparam.Add("Reason", strReason)
            vDataRow("Message") = GetPushSMSString(EnumClass.AlertType.RetInwardCheque, NVparam, Val(vDataTable.Rows(0)("LangCode").ToString)) & ""
            NVparam.Clear()
            NVparam = Nothing

            ' Any reason text is trimmed and added after the fixed sentence with a single space.
            If vDataRow("Message").ToString.Trim = "" Then
                vDataRow("Message") = "Inward Cheque No. " & pChqNo & " Amount " & pAmount.ToString("0.00") & " A/c. No. " & pAcNo
                vDataRow("Message") = vDataRow("Message") & " " & strReason.Trim
            End If

            ' A debit clearing entry replaces whatever message was chosen above, including
            ' template text, and the reason is dropped.
            If blnDebitClgEntry = True Then
                vDataRow("Message") = "Presented Chq No. " & pChqNo & " Amount " & pAmount.ToString("0.00") & " For Debit In A/c No " & pAcNo
                ' The date and time come from the system clock, not from dWorkingDate, so they may
                ' differ from the row's EntryDate.
                vDataRow("Message") = vDataRow("Message") & " On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ")"
                ' The balance shown is cleared balance less the frozen amount; 1500.50 less 500
                ' prints as "1000.50".
                vDataRow("Message") = vDataRow("Message") & " Current Balance is " & (Val(vDataTable.Rows(0)("ClearBalance").ToString) - Val(vDataTable.Rows(0)("freezingamount").ToString)).ToString("0.00")
            End If

            If Val(vDataTable.Rows(0)("wapallowed").ToString) = 1 Then
                vDataRow("MobileAlert") = 1
            Else
                vDataRow("MobileAlert") = 0
            End If

            vDataRow("Priority") = 1

            vDataRow("ProviderID") = vDataTable.Rows(0)("ProviderId")
            vDataRow("EntryDate") = dWorkingDate
            vDataRow("NodeID") = pNode
            vDataRow("UserID") = pOpr
            vDataRow("AlertType") = EnumClass.AlertType.RetInwardCheque
            ' DailyAuto is stored on the row, and IsAlertAlreadySent is passed the same value on a
            ' later run.
            vDataRow("DailyAuto") = pDailyAuto

            If Val(vDataTable.Rows(0)("EmailAlert1").ToString) = 1 Then
                vDataRow("Email") = vDataTable.Rows(0)("EmailID")
                vDataRow("EmailAlert") = 1
                vDataRow("EmailSubject") = "Inward Return " & vDataTable.Rows(0)("AcNo") & " " & mvarBankShortName
            Else
                vDataRow("EmailAlert") = 0
            End If

            g_DataSet.Rows.Add(vDataRow)

            objAlert.InsertUpdateRecord(g_DataSet)

        Catch ex As Exception
            ' As in the outward alert, failures are swallowed and the Finally block still releases
            ' both tables.
            Exit Sub
        Finally
            If Not vDataTable Is Nothing Then
                vDataTable.Rows.Clear()
                vDataTable.Clear()
                vDataTable.Dispose()
                vDataTable = Nothing
            End If
            If Not g_DataSet Is Nothing Then
                g_DataSet.Rows.Clear()
                g_DataSet.Clear()
                g_DataSet.Dispose()
                g_DataSet = Nothing
            End If
            objAlert = Nothing
            vDataRow = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Queues one email-only alert telling the customer that statements by email are active for
    ''' pAcNo, using sPRTString as a template when one is given.
    ''' </summary>
    Public Sub GenerateEmailStmtActivationAlert(ByVal pCustNo As Integer, ByVal pActivationDate As Date, ByVal pAcNo As String, ByVal pFreq As Short, ByVal sPRTString As String, ByVal pNode As Int32, ByVal pOpr As Int32)
        Dim vDataRow As DataRow
        Dim g_DataSet As DataTable = Nothing
        Dim objAlert As dAlerts
        Dim strFrequancy As String

        Dim sbSQL As New System.Text.StringBuilder
        Dim vCustDataTable As DataTable = Nothing

        Try
            ' Customers with status 9 or a non-zero death flag are left out by the query, so no
            ' alert is queued for them.
            sbSQL.Append("SELECT cu.Code,cu.BaseType,cu.Customertype, cu.Title, cu.Name,cu.EmailID " & _
                " From Customer Cu WHERE " & GetIsNullForSQL & "(Cu.Status,0) <> 9 and Cu.Authorised=0  and " & GetIsNullForSQL & "(cu.Death,0)=0 " & _
                " and Cu.Code=" & pCustNo)

            vCustDataTable = OpenDataTable(sbSQL.ToString)

            If vCustDataTable.Rows.Count = 0 Then Exit Sub

            Dim bankParam As New dBankParameters
            objAlert = New dAlerts(bankParam.IsMobileServerEnable)

            g_DataSet = objAlert.GetRecord(, , )

            ' This method always needs an email address; a blank address or one that is only "@"
            ' ends it before a row is built.
            If vCustDataTable.Rows(0)("EmailID").ToString.Trim.Length = 0 Or vCustDataTable.Rows(0)("EmailID").ToString.Trim = "@" Then Exit Sub

            vDataRow = g_DataSet.NewRow

            vDataRow("CustomerNumber") = vCustDataTable.Rows(0)("Code")
            vDataRow("AcNo") = pAcNo

            ' Only codes 1 to 4 are mapped. Any other pFreq leaves strFrequancy as Nothing, which
            ' prints as nothing in the fixed sentence and, through String.Replace, removes the
            ' $FREQUANCY marker from a template.
            If pFreq = 1 Then
                strFrequancy = "Daily"
            ElseIf pFreq = 2 Then
                strFrequancy = "Weekly"
            ElseIf pFreq = 3 Then
                strFrequancy = "Monthly"
            ElseIf pFreq = 4 Then
                strFrequancy = "Quarterly"
            End If

            ' String.Format turns a Nothing template into an empty string, so the Trim check works
            ' for null as well as blank input.
            If String.Format("{0}", sPRTString).Trim = "" Then

                ' The fixed sentence is used only when no template is supplied, and it is not cut
                ' to a length.
                vDataRow("Message") = "Dear " & (vCustDataTable.Rows(0)("Title") & " " & vCustDataTable.Rows(0)("Name")).ToString.Trim & _
                                            ",  Statement By Email Service is activated on " & _
                                            pActivationDate.ToString("dd/MM/yyyy", usCulture) & ".  Now onwards you will receive " & strFrequancy & " Email Statement for your account " & pAcNo
            Else
                sPRTString = sPRTString.Replace("$CUSTTITLE", String.Format("{0}", vCustDataTable.Rows(0)("Title")).Trim)
                sPRTString = sPRTString.Replace("$CUSTNAME", String.Format("{0}", vCustDataTable.Rows(0)("Name")).Trim)
                ' Passing usCulture keeps the "/" separators in the date, whatever the culture of
                ' the running thread.
                sPRTString = sPRTString.Replace("$ACTIVATIONDATE", pActivationDate.ToString("dd/MM/yyyy", usCulture))
                sPRTString = sPRTString.Replace("$ACNO", pAcNo)
                sPRTString = sPRTString.Replace("$FREQUANCY", strFrequancy)
                ' $BANK is filled from the ClientName1 of a header object built from the
                ' application's base directory.
                sPRTString = sPRTString.Replace("$BANK", String.Format("{0}", New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory).ClientName1) & "")

                ' Only template text is cut to the first 4000 characters.
                vDataRow("Message") = Microsoft.VisualBasic.Left(sPRTString, 4000)
            End If

            ' ProviderID is 0 and MobileAlert is 0 because this alert goes only by email.
            vDataRow("MobileAlert") = 0
            vDataRow("Priority") = 1

            vDataRow("ProviderID") = 0
            vDataRow("EntryDate") = dWorkingDate
            vDataRow("NodeID") = pNode
            vDataRow("UserID") = pOpr
            vDataRow("AlertType") = EnumClass.AlertType.EmailAcctAct
            vDataRow("Email") = vCustDataTable.Rows(0)("EmailID")
            vDataRow("EmailAlert") = 1
            vDataRow("EmailSubject") = "Statement By Email Activation " & mvarBankShortName

            g_DataSet.Rows.Add(vDataRow)

            objAlert.InsertUpdateRecord(g_DataSet)

        Catch ex As Exception
            Exit Sub
        Finally
            If Not vCustDataTable Is Nothing Then
                vCustDataTable.Rows.Clear()
                vCustDataTable.Clear()
                vCustDataTable.Dispose()
                vCustDataTable = Nothing
            End If
            If Not g_DataSet Is Nothing Then
                g_DataSet.Rows.Clear()
                g_DataSet.Clear()
                g_DataSet.Dispose()
                g_DataSet = Nothing
            End If
            objAlert = Nothing
            vDataRow = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Sets SignatAccount to 0 on every account of the customer and returns True; if the update
    ''' fails it throws rather than returning False.
    ''' </summary>
    Public Function UpdateSignatAccountFromCustomer(ByVal pCustomerNumber As Integer) As Boolean

        Try

            ' The number is placed straight into the statement, and 180 is passed to ExecuteQuery
            ' as its last argument.
            Dim strSql As String = " Update Accounts Set SignatAccount = 0 Where CustomerNumber = " & pCustomerNumber
            ExecuteQuery(strSql, False, 180)

            Return True

        Catch ex As Exception
            ' Unlike the alert methods above, this method passes errors to the caller, wrapped by
            ' LANVOVEXError with the method name and g_modName.
            Throw LANVOVEXError(ex, "UpdateSignatAccountFromCustomer", g_modName, True)
        End Try

    End Function

End Class
