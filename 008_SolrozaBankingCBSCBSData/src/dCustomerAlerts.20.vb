' Builds weekly and monthly balance alerts for deposit accounts and queues them through dAlerts as
' SMS and email rows. Both methods follow the same path. They load the per-account-type settings
' for their alert code, query the deposits that are due, and resolve for each row whether the
' account-level or the type-level setting applies. They then build one message row per deposit
' that still has an open channel and stamp LastExecutedUpto on the matching type row. The messages
' are saved first and the stamped settings table after it, either on the shared snapshot
' connection and transaction or through the default path.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Collections.Specialized
Imports iCBS.DatabaseLayer
Imports iCBS.OtherSchemeLoanInterface
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions


Partial Public Class dCustomerAlerts
    Inherits DataCommon

#Region "Weekly Balance Statement Alerts For Deposits"
    ''' <summary>
    ''' Queues weekly balance messages for live deposits; pNode and pOpr are copied onto every
    ''' queued row as NodeID and UserID.
    ''' </summary>
    Public Sub GenerateWeeklyBalanceMessageDepositAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim objAlerts As dAlerts
        Dim dtAcTypeAlertParameters, dtMessagesToBeGeneratedSource, dtMessagesToBeGeneratedDest As DataTable
        Dim drRow() As DataRow
        Dim drDest As DataRow
        Dim sql As New StringBuilder
        Try
            ' The table is opened for update (third argument True) because LastExecutedUpto is
            ' changed in memory in the loop and written back at the end; with no settings rows for
            ' this alert code there is nothing to run.
            dtAcTypeAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.WeeklyBalance, "AcTypeAlertParameters", True)
            If dtAcTypeAlertParameters.Rows.Count = 0 Then Exit Sub
            ' ClearBalance is DepositAmount + InterestAmount - PartWithdrawal, less the net
            ' interest paid, less the net tax, less PenalAmount, with nulls counted as 0. For
            ' example, 10000 + 500 - 0 - (200 - 0) - (50 - 0) - 0 = 10250.
            sql.Append("SELECT a.CustomerNumber, A.Acno,d.DepositNumber,d.DepositAmount,d.MaturityDate,d.MaturityAmount,d.ReceiptNumber, A.CurrencyCode, " & _
            " (" & GetIsNullForSQL() & "(DepositAmount,0) + " & GetIsNullForSQL() & "(InterestAmount,0) - " & GetIsNullForSQL() & "(PartWithdrawal,0)) - " & _
            "(" & GetIsNullForSQL() & "(InterestPaid,0) - " & GetIsNullForSQL() & "(PartWithdrawalPaid,0)) - " & _
            "(" & GetIsNullForSQL() & "(CummulativeTax,0) - " & GetIsNullForSQL() & "(PartWithdrawalTax,0)) - " & GetIsNullForSQL() & "(PenalAmount,0) as ClearBalance,")
            ' Each branch picks one cell number and its provider per customer through two
            ' correlated subqueries. Oracle takes whichever row rownum yields first, with no
            ' ordering. The other branch orders by CellNo and ProviderID and takes the top row.
            ' Both branches ignore empty numbers and provider ids of 0 or less.
            If DBType = DataBaseTypeEnum.Oracle Then
                sql.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P " & _
                         "where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                         " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber " & _
                         "and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sql.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                            " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' aap is a left join, so AcNo1 is null when the account has no row of its own for this
            ' alert; apOrg carries the type-and-currency defaults used in that case. LangCode is
            ' the highest language code on file for the customer, or null if there is none.
            sql.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                " FROM DepositMaster D,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.WeeklyBalance & ",AcTypeAlertParameters apOrg " & _
                " WHERE a.customernumber=cu.code and d.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9  And " & GetIsNullForSQL() & "(D.Status,0) <> 9 " & _
                " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.WeeklyBalance & " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate.AddDays(-7), False) & "' > apOrg.LastExecutedUpto) " & _
                " and D.DepositAmount > " & GetIsNullForSQL() & "(apOrg.MinBalance,0)")
            ' For banks other than TortezaCentralCoOpBank, the customer must allow at least one
            ' channel; that bank is exempt here because email is forced on per row below.
            If Not mBankNature = BankNatureEnum.TortezaCentralCoOpBank Then sql.Append(" and (cu.WAPAllowed=1 or cu.EmailAllowed=1) ")
            dtMessagesToBeGeneratedSource = OpenDataTable(sql.ToString, "", True)
            ' If no deposit qualifies, the method returns before dAlerts is created and no
            ' LastExecutedUpto is touched.
            If dtMessagesToBeGeneratedSource.Rows.Count = 0 Then Exit Sub
            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            ' The record id -1 is used to obtain a dAlerts table with the right columns, which is
            ' then filled with new rows.
            dtMessagesToBeGeneratedDest = objAlerts.GetRecord(-1, Nothing, Nothing)
            Dim nv As NameValueCollection
            For i As Integer = 0 To dtMessagesToBeGeneratedSource.Rows.Count - 1
                ' When the account has no row of its own, the type-level IsLive and EmailAlert
                ' values are copied over, so the later checks read only IsLive1 and EmailAlert1.
                If dtMessagesToBeGeneratedSource.Rows(i).IsNull("AcNo1") Then dtMessagesToBeGeneratedSource.Rows(i)("IsLive1") = dtMessagesToBeGeneratedSource.Rows(i)("IsLive2")
                If dtMessagesToBeGeneratedSource.Rows(i).IsNull("AcNo1") Then dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1") = dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert2")
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("isLive1").ToString) = 0 Then Continue For
                If mBankNature = BankNatureEnum.TortezaCentralCoOpBank Then
                    dtMessagesToBeGeneratedSource.Rows(i)("EmailAllowed") = 1
                    dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1") = 1
                End If
                ' Email is switched off when the customer disallows it or the address is blank or
                ' just "@"; this runs after the forced-on step, so even TortezaCentralCoOpBank
                ' gets no email without a usable address.
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("EmailAllowed").ToString) = 0 Or ((dtMessagesToBeGeneratedSource.Rows(i)("EmailID").ToString.Trim.Length = 0) Or dtMessagesToBeGeneratedSource.Rows(i)("EmailID").ToString.Trim = "@") Then dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1") = 0
                ' Val turns a null or non-numeric cell number into 0, so a missing number or
                ' provider id switches off the mobile channel for this row.
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("CellNo").ToString) = 0 OrElse Val(dtMessagesToBeGeneratedSource.Rows(i)("ProviderId").ToString) = 0 Then dtMessagesToBeGeneratedSource.Rows(i)("wapallowed") = 0
                ' Rows left with neither a mobile nor an email channel produce no message and do
                ' not stamp LastExecutedUpto.
                If Not Val(dtMessagesToBeGeneratedSource.Rows(i)("wapallowed").ToString) = 1 And Not Val(dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1").ToString) = 1 Then Continue For
                drDest = dtMessagesToBeGeneratedDest.NewRow
                drDest("CustomerNumber") = dtMessagesToBeGeneratedSource.Rows(i)("CustomerNumber")
                drDest("AcNo") = dtMessagesToBeGeneratedSource.Rows(i)("AcNo")
                drDest("MobileNumber") = dtMessagesToBeGeneratedSource.Rows(i)("CellNo")
                nv = New NameValueCollection
                nv.Add("AcNo", dtMessagesToBeGeneratedSource.Rows(i)("Acno").ToString)
                ' ShortAcNo keeps the last six characters, so "001234567" becomes "234567"; a
                ' shorter account number is kept whole.
                nv.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtMessagesToBeGeneratedSource.Rows(i)("Acno").ToString, 6))
                nv.Add("DepositNumber", dtMessagesToBeGeneratedSource.Rows(i)("DepositNumber").ToString)
                nv.Add("CurrencyCode", dtMessagesToBeGeneratedSource.Rows(i)("CurrencyCode").ToString)
                nv.Add("WorkingDate", dWorkingDate.ToString("dd/MMM/yyyy", usCulture))
                nv.Add("ClearBalance", Val(dtMessagesToBeGeneratedSource.Rows(i)("ClearBalance") & "").ToString("0.00"))
                ' The template is filled from the name-value pairs in the customer's language (0
                ' when LangCode is null); appending "" turns a null result into an empty string
                ' for the check below.
                drDest("Message") = GetPushSMSString(AlertType.WeeklyBalance, nv, Val(dtMessagesToBeGeneratedSource.Rows(i)("LangCode").ToString)) & ""
                nv.Clear()
                nv = Nothing

                ' If no template text comes back, a fixed English message is built from the same
                ' values. For example: "Balance in Deposit 001234567 / 3 as of 15/Jan/2024 EOD is
                ' INR 10250.00".
                If drDest("Message").ToString.Trim = "" Then drDest("Message") = "Balance in Deposit " & dtMessagesToBeGeneratedSource.Rows(i)("Acno") & " / " & dtMessagesToBeGeneratedSource.Rows(i)("DepositNumber") & " as of " & dWorkingDate.ToString("dd/MMM/yyyy", usCulture) & " EOD is " & dtMessagesToBeGeneratedSource.Rows(i)("Currencycode") & " " & Val(dtMessagesToBeGeneratedSource.Rows(i)("ClearBalance") & "").ToString("0.00")
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("wapallowed").ToString) = 1 Then
                    drDest("MobileAlert") = 1
                Else
                    drDest("MobileAlert") = 0
                End If
                drDest("Priority") = 1
                drDest("ProviderID") = dtMessagesToBeGeneratedSource.Rows(i)("ProviderId")
                drDest("EntryDate") = dWorkingDate
                drDest("NodeID") = pNode
                drDest("UserID") = pOpr
                drDest("AlertType") = AlertType.WeeklyBalance
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1").ToString) = 1 Then
                    drDest("Email") = dtMessagesToBeGeneratedSource.Rows(i)("EmailID")
                    drDest("EmailAlert") = 1
                    drDest("EmailSubject") = "Weekly Balance " & dtMessagesToBeGeneratedSource.Rows(i)("AcNo") & " " & mvarBankShortName
                Else
                    drDest("EmailAlert") = 0
                End If
                dtMessagesToBeGeneratedDest.Rows.Add(drDest)
                ' The matching settings row is found by the account's type and currency, the same
                ' pair the query joined on. The stamp is made only in memory here. With several
                ' deposits under one type, each qualifying row restamps the same settings row with
                ' the same date.
                drRow = dtAcTypeAlertParameters.Select("AcType=" & gAccountType(dtMessagesToBeGeneratedSource.Rows(i)("AcNo")) & " and CurrencyCode='" & dtMessagesToBeGeneratedSource.Rows(i)("CurrencyCode") & "' ")
                drRow(0).Item("LastExecutedUpto") = dWorkingDate
            Next
            ' The queued messages are saved before the stamped settings. When blnIsFromSnapshot is
            ' set, both writes use cnSP and BeginTrnObject, so they share that connection and
            ' transaction.
            If dtMessagesToBeGeneratedDest.Rows.Count > 0 Then
                If blnIsFromSnapshot = True Then
                    objAlerts.InsertUpdateRecordBYSS(dtMessagesToBeGeneratedDest, cnSP, BeginTrnObject)
                    Me.UpdateDataTable(dtAcTypeAlertParameters, True, cnSP, BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(dtMessagesToBeGeneratedDest)
                    UpdateDataTable(dtAcTypeAlertParameters, True)
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown unchanged, so any queued rows or stamps already sent to the
            ' database depend on the caller's transaction handling.
            Throw
        Finally
            ' Both working tables are emptied and disposed whether the run succeeded, exited
            ' early, or failed; the settings table is not included in this cleanup.
            If Not dtMessagesToBeGeneratedSource Is Nothing Then dtMessagesToBeGeneratedSource.Rows.Clear()
            If Not dtMessagesToBeGeneratedSource Is Nothing Then dtMessagesToBeGeneratedSource.Clear()
            If Not dtMessagesToBeGeneratedSource Is Nothing Then dtMessagesToBeGeneratedSource.Dispose()
            dtMessagesToBeGeneratedSource = Nothing
            If Not dtMessagesToBeGeneratedDest Is Nothing Then dtMessagesToBeGeneratedDest.Rows.Clear()
            If Not dtMessagesToBeGeneratedDest Is Nothing Then dtMessagesToBeGeneratedDest.Clear()
            If Not dtMessagesToBeGeneratedDest Is Nothing Then dtMessagesToBeGeneratedDest.Dispose()
            dtMessagesToBeGeneratedDest = Nothing
            objAlerts = Nothing
            drDest = Nothing
        End Try
    End Sub

#End Region

#Region "Monthly Balance Statement Alerts For Deposits"
    ''' <summary>
    ''' Queues monthly balance messages for live deposits. The steps are the same as the weekly
    ''' method, but with the monthly alert code, a one-month due check, and a monthly email subject.
    ''' </summary>
    Public Sub GenerateMonthlyBalanceMessageDepositAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim objAlerts As dAlerts
        Dim dtAcTypeAlertParameters, dtMessagesToBeGeneratedSource, dtMessagesToBeGeneratedDest As DataTable
        Dim drRow() As DataRow
        Dim drDest As DataRow
        Dim sql As New StringBuilder
        Try
            ' The settings for the monthly code are loaded for update, since the loop stamps
            ' LastExecutedUpto on them; the method returns at once when none exist.
            dtAcTypeAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.MonthlyBalance, "AcTypeAlertParameters", True)
            If dtAcTypeAlertParameters.Rows.Count = 0 Then Exit Sub
            ' The balance formula is the same as in the weekly method: deposit plus interest, less
            ' part withdrawals, net interest paid, net tax and penalty, with nulls as 0.
            sql.Append("SELECT a.CustomerNumber, A.Acno,d.DepositNumber,d.DepositAmount,d.MaturityDate,d.MaturityAmount,d.ReceiptNumber, A.CurrencyCode, " & _
            " (" & GetIsNullForSQL() & "(DepositAmount,0) + " & GetIsNullForSQL() & "(InterestAmount,0) - " & GetIsNullForSQL() & "(PartWithdrawal,0)) - " & _
            "(" & GetIsNullForSQL() & "(InterestPaid,0) - " & GetIsNullForSQL() & "(PartWithdrawalPaid,0)) - " & _
            "(" & GetIsNullForSQL() & "(CummulativeTax,0) - " & GetIsNullForSQL() & "(PartWithdrawalTax,0)) - " & GetIsNullForSQL() & "(PenalAmount,0) as ClearBalance,")
            ' Cell number and provider come from one customer cell row, chosen by rownum on Oracle
            ' and by the lowest CellNo and ProviderID elsewhere.
            If DBType = DataBaseTypeEnum.Oracle Then
                sql.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P " & _
                         "where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                         " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber " & _
                         "and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sql.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                            " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            sql.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                " FROM DepositMaster D,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.MonthlyBalance & ",AcTypeAlertParameters apOrg " & _
                " WHERE a.customernumber=cu.code and d.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9  And " & GetIsNullForSQL() & "(D.Status,0) <> 9 " & _
                " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.MonthlyBalance & " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate.AddMonths(-1), False) & "' > apOrg.LastExecutedUpto) " & _
                " and D.DepositAmount > " & GetIsNullForSQL() & "(apOrg.MinBalance,0)")
            ' Outside TortezaCentralCoOpBank, only customers allowing WAP or email are selected.
            If Not mBankNature = BankNatureEnum.TortezaCentralCoOpBank Then sql.Append(" and (cu.WAPAllowed=1 or cu.EmailAllowed=1) ")
            dtMessagesToBeGeneratedSource = OpenDataTable(sql.ToString, "", True)
            If dtMessagesToBeGeneratedSource.Rows.Count = 0 Then Exit Sub
            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            dtMessagesToBeGeneratedDest = objAlerts.GetRecord(-1, Nothing, Nothing)
            Dim nv As NameValueCollection
            For i As Integer = 0 To dtMessagesToBeGeneratedSource.Rows.Count - 1
                ' With no account-level row, the type defaults fill IsLive1 and EmailAlert1 so
                ' that one set of checks covers both cases.
                If dtMessagesToBeGeneratedSource.Rows(i).IsNull("AcNo1") Then dtMessagesToBeGeneratedSource.Rows(i)("IsLive1") = dtMessagesToBeGeneratedSource.Rows(i)("IsLive2")
                If dtMessagesToBeGeneratedSource.Rows(i).IsNull("AcNo1") Then dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1") = dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert2")
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("isLive1").ToString) = 0 Then Continue For
                If mBankNature = BankNatureEnum.TortezaCentralCoOpBank Then
                    dtMessagesToBeGeneratedSource.Rows(i)("EmailAllowed") = 1
                    dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1") = 1
                End If
                ' A forced or configured email flag is cleared when the address is empty or "@",
                ' or the customer disallows email.
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("EmailAllowed").ToString) = 0 Or ((dtMessagesToBeGeneratedSource.Rows(i)("EmailID").ToString.Trim.Length = 0) Or dtMessagesToBeGeneratedSource.Rows(i)("EmailID").ToString.Trim = "@") Then dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1") = 0
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("CellNo").ToString) = 0 OrElse Val(dtMessagesToBeGeneratedSource.Rows(i)("ProviderId").ToString) = 0 Then dtMessagesToBeGeneratedSource.Rows(i)("wapallowed") = 0
                ' Deposits with no channel left are skipped and leave LastExecutedUpto unchanged
                ' for their type.
                If Not Val(dtMessagesToBeGeneratedSource.Rows(i)("wapallowed").ToString) = 1 And Not Val(dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1").ToString) = 1 Then Continue For
                drDest = dtMessagesToBeGeneratedDest.NewRow
                drDest("CustomerNumber") = dtMessagesToBeGeneratedSource.Rows(i)("CustomerNumber")
                drDest("AcNo") = dtMessagesToBeGeneratedSource.Rows(i)("AcNo")
                drDest("MobileNumber") = dtMessagesToBeGeneratedSource.Rows(i)("CellNo")
                nv = New NameValueCollection
                nv.Add("AcNo", dtMessagesToBeGeneratedSource.Rows(i)("Acno").ToString)
                nv.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtMessagesToBeGeneratedSource.Rows(i)("Acno").ToString, 6))
                nv.Add("DepositNumber", dtMessagesToBeGeneratedSource.Rows(i)("DepositNumber").ToString)
                nv.Add("CurrencyCode", dtMessagesToBeGeneratedSource.Rows(i)("CurrencyCode").ToString)
                nv.Add("WorkingDate", dWorkingDate.ToString("dd/MMM/yyyy", usCulture))
                nv.Add("ClearBalance", Val(dtMessagesToBeGeneratedSource.Rows(i)("ClearBalance") & "").ToString("0.00"))
                ' The template text comes from the monthly alert code and the customer's language,
                ' with 0 used when no language is on file.
                drDest("Message") = GetPushSMSString(AlertType.MonthlyBalance, nv, Val(dtMessagesToBeGeneratedSource.Rows(i)("LangCode").ToString)) & ""
                nv.Clear()
                nv = Nothing
                ' This fallback text is the same as the weekly wording; only the email subject
                ' below differs between the two methods.
                If drDest("Message").ToString.Trim = "" Then drDest("Message") = "Balance in Deposit " & dtMessagesToBeGeneratedSource.Rows(i)("Acno") & " / " & dtMessagesToBeGeneratedSource.Rows(i)("DepositNumber") & " as of " & dWorkingDate.ToString("dd/MMM/yyyy", usCulture) & " EOD is " & dtMessagesToBeGeneratedSource.Rows(i)("Currencycode") & " " & Val(dtMessagesToBeGeneratedSource.Rows(i)("ClearBalance") & "").ToString("0.00")
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("wapallowed").ToString) = 1 Then
                    drDest("MobileAlert") = 1
                Else
                    drDest("MobileAlert") = 0
                End If
                drDest("Priority") = 1
                drDest("ProviderID") = dtMessagesToBeGeneratedSource.Rows(i)("ProviderId")
                drDest("EntryDate") = dWorkingDate
                drDest("NodeID") = pNode
                drDest("UserID") = pOpr
                drDest("AlertType") = AlertType.MonthlyBalance
                If Val(dtMessagesToBeGeneratedSource.Rows(i)("EmailAlert1").ToString) = 1 Then
                    drDest("Email") = dtMessagesToBeGeneratedSource.Rows(i)("EmailID")
                    drDest("EmailAlert") = 1
                    drDest("EmailSubject") = "Monthly Balance " & dtMessagesToBeGeneratedSource.Rows(i)("AcNo") & " " & mvarBankShortName
                Else
                    drDest("EmailAlert") = 0
                End If
                dtMessagesToBeGeneratedDest.Rows.Add(drDest)
                ' The stamp goes to the settings row with the same type and currency that made
                ' this deposit due.
                drRow = dtAcTypeAlertParameters.Select("AcType=" & gAccountType(dtMessagesToBeGeneratedSource.Rows(i)("AcNo")) & " and CurrencyCode='" & dtMessagesToBeGeneratedSource.Rows(i)("CurrencyCode") & "' ")
                drRow(0).Item("LastExecutedUpto") = dWorkingDate
            Next
            ' Unlike the weekly method, the save runs even when no message row was added, so the
            ' settings table is written back in that case too. With no rows stamped, it has no
            ' pending changes.
            If blnIsFromSnapshot = True Then
                objAlerts.InsertUpdateRecordBYSS(dtMessagesToBeGeneratedDest, cnSP, BeginTrnObject)
                Me.UpdateDataTable(dtAcTypeAlertParameters, True, cnSP, BeginTrnObject)
            Else
                objAlerts.InsertUpdateRecord(dtMessagesToBeGeneratedDest)
                UpdateDataTable(dtAcTypeAlertParameters, True)
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Cleanup mirrors the weekly method: both working tables are emptied and disposed on
            ' every exit path.
            If Not dtMessagesToBeGeneratedSource Is Nothing Then dtMessagesToBeGeneratedSource.Rows.Clear()
            If Not dtMessagesToBeGeneratedSource Is Nothing Then dtMessagesToBeGeneratedSource.Clear()
            If Not dtMessagesToBeGeneratedSource Is Nothing Then dtMessagesToBeGeneratedSource.Dispose()
            dtMessagesToBeGeneratedSource = Nothing
            If Not dtMessagesToBeGeneratedDest Is Nothing Then dtMessagesToBeGeneratedDest.Rows.Clear()
            If Not dtMessagesToBeGeneratedDest Is Nothing Then dtMessagesToBeGeneratedDest.Clear()
            If Not dtMessagesToBeGeneratedDest Is Nothing Then dtMessagesToBeGeneratedDest.Dispose()
            dtMessagesToBeGeneratedDest = Nothing
            objAlerts = Nothing
            drDest = Nothing
        End Try
    End Sub
#End Region

End Class
