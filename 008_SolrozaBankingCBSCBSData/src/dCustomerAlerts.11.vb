' Builds customer alert rows for two alert kinds: a daily balance message and an alert for current
' accounts whose overdue balance has grown. Both methods follow the same path. They load the
' account-type alert parameters for their alert code and query eligible accounts with customer
' contact details and any account-level override. Each account is then filtered by its live, email
' and mobile flags, and a templated message row is built for each account that survives. The
' method stamps LastExecutedUpto on the matching account-type parameter row and saves the alerts
' and the stamps together. They share fields such as dWorkingDate, mBankNature, DBType,
' blnIsFromSnapshot, cnSP and BeginTrnObject.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Collections.Specialized
Imports System.Transactions
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.Common

Partial Public Class dCustomerAlerts
    Inherits DataCommon

#Region "Daily Balance message"
    Public Sub GenerateDailyBalanceMessageAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim lstrSQL As New StringBuilder
        Dim rsAcTypeAlerts As DataTable
        Dim rsAlerts As DataTable
        Dim rsAccounts As DataTable
        Dim rsAlertMessages As DataTable
        Dim objAlerts As dAlerts
        Dim llngListNo As Integer
        Dim llngAcNo As Long
        Dim lobjRow As DataRow
        Dim lobjRows() As DataRow
        Dim lDict As NameValueCollection

        Try
            ' Loads every account-type parameter row for this alert code under a named table so
            ' UpdateDataTable can later write back the LastExecutedUpto stamps; with no rows
            ' configured there is nothing to send.
            rsAcTypeAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & CInt(AlertType.DailyBalanceMessage), "AcTypeAlertParameters", True)
            If rsAcTypeAlerts.Rows.Count = 0 Then
                Exit Sub
            End If

            lstrSQL.Append("SELECT a.CustomerNumber, A.Acno, AM.ClearBalance, A.CurrencyCode, ")
            ' Both branches pick one cell number and its provider per customer, joined to the
            ' provider master with ProviderID above zero. The Oracle form treats a null cell as
            ' '0' and takes rownum 1. The other form excludes null or empty cells and takes the
            ' first row ordered by CellNo then ProviderID.
            If DBType = DataBaseTypeEnum.Oracle Then
                lstrSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                lstrSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' LangCode is the highest language code among the customer's alert parameters. aap is
            ' the optional account-level override, and apOrg is the account-type row for the same
            ' AcType and currency. Only accounts whose type row is not yet stamped for the working
            ' date, and whose clear balance exceeds MinBalance (null counts as 0), are returned,
            ' so each type and currency runs at most once per working date.
            lstrSQL.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
             " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
             " FROM AccountMaster AM,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & CInt(AlertType.DailyBalanceMessage) & ",AcTypeAlertParameters apOrg " & _
                       " WHERE a.customernumber=cu.code and AM.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                       " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & CInt(AlertType.DailyBalanceMessage) & _
                       " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate, False) & "' > apOrg.LastExecutedUpto) " & _
                       " and am.ClearBalance > " & GetIsNullForSQL() & "(apOrg.MinBalance,0)")
            'PL should not need WAP Allowed OR EmailAllowed to be checked
            If mBankNature <> BankNatureEnum.PL Then
                ' Outside PL, customers who allow neither WAP nor email are dropped in SQL rather
                ' than in the loop.
                lstrSQL.Append(" and (cu.WAPAllowed=1 or cu.EmailAllowed=1) ")
            End If
            ' When no account qualifies the method returns before any stamping, so
            ' LastExecutedUpto stays unchanged and a later run on the same working date will query
            ' again.
            rsAccounts = OpenDataTable(lstrSQL.ToString, "", True)
            If rsAccounts.Rows.Count = 0 Then
                Exit Sub
            Else
                ' The alerts helper is built with the bank's mobile-server flag; the table from
                ' GetRecord(-1, ...) serves here as the container that new alert rows are added to
                ' and later saved from.
                objAlerts = New dAlerts(CType(New dBankParameters, dBankParameters).IsMobileServerEnable)
                rsAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
                For llngListNo = 0 To rsAccounts.Rows.Count - 1
                    ' Without an account-level row, the account-type IsLive value stands in. For
                    ' example, no aap row and apOrg IsLive2 = Yes gives IsLive1 = Yes.
                    If rsAccounts.Rows(llngListNo).IsNull("AcNo1") Then
                        'No Customer level Parameter
                        rsAccounts.Rows(llngListNo).Item("IsLive1") = rsAccounts.Rows(llngListNo).Item("IsLive2")
                    End If
                    ' Same fallback for the email flag, so EmailAlert1 always holds the effective
                    ' value used below.
                    If rsAccounts.Rows(llngListNo).IsNull("AcNo1") Then
                        'No Customer level Parameter
                        rsAccounts.Rows(llngListNo).Item("EmailAlert1") = rsAccounts.Rows(llngListNo).Item("EmailAlert2")
                    End If
                    ' A null IsLive1 converts to an empty string and Val gives 0, which is then
                    ' compared with the No value.
                    If Val(rsAccounts.Rows(llngListNo).Item("isLive1").ToString) = CInt(YesNoEnum.No) Then 'Msg Parameter not live & MsgAlert Status not live
                        GoTo NextRow
                    End If
                    'Make Email Allowed = 1 and Email Alert = 1 for PL as EmailAllowed is turned off as nobody enlisted email id at Customer level
                    If mBankNature = BankNatureEnum.PL Then
                        ' For PL these overrides run before the email checks below, so a blank or
                        ' "@" email id still turns the email alert off.
                        rsAccounts.Rows(llngListNo).Item("EmailAllowed") = CInt(YesNoEnum.Yes)
                        rsAccounts.Rows(llngListNo).Item("EmailAlert1") = CInt(YesNoEnum.Yes)
                    End If

                    'Email Alert & Allow from
                    If Val(rsAccounts.Rows(llngListNo).Item("EmailAllowed").ToString) = CInt(YesNoEnum.No) Or _
                       (rsAccounts.Rows(llngListNo).Item("EmailID").ToString.Trim.Length = 0 Or rsAccounts.Rows(llngListNo).Item("EmailID").ToString.Trim = "@") Then 'OR Customer does not allow Email Or Email id blank
                        ' Email is switched off when the customer disallows it or the address is
                        ' empty or just "@".
                        rsAccounts.Rows(llngListNo).Item("EmailAlert1") = CInt(YesNoEnum.No)
                    End If
                    ' Val turns the cell number and provider id into numbers and compares them
                    ' with the No value; when either matches, mobile delivery for this row is
                    ' turned off by clearing wapallowed.
                    If Val(rsAccounts.Rows(llngListNo).Item("CellNo").ToString) = CInt(YesNoEnum.No) OrElse Val(rsAccounts.Rows(llngListNo).Item("ProviderId").ToString) = CInt(YesNoEnum.No) Then 'Customer does not have Cell No Or Does Not have ProviderId
                        rsAccounts.Rows(llngListNo).Item("wapallowed") = CInt(YesNoEnum.No) 'or Customer does not alllow wap alert
                    End If
                    ' Accounts left with neither a mobile nor an email channel produce no alert
                    ' and no stamp.
                    If Val(rsAccounts.Rows(llngListNo).Item("wapallowed").ToString) <> CInt(YesNoEnum.Yes) And Val(rsAccounts.Rows(llngListNo).Item("EmailAlert1").ToString) <> CInt(YesNoEnum.Yes) Then 'Customer does not want wap or Email
                        GoTo NextRow
                    End If

                    lobjRow = rsAlerts.NewRow
                    lobjRow.Item("CustomerNumber") = rsAccounts.Rows(llngListNo).Item("CustomerNumber")
                    lobjRow.Item("AcNo") = rsAccounts.Rows(llngListNo).Item("AcNo")
                    lobjRow.Item("MobileNumber") = rsAccounts.Rows(llngListNo).Item("CellNo")
                    lDict = New NameValueCollection
                    ' These keys are the placeholders the template can use. ShortAcNo keeps the
                    ' last six characters, so "001234567890" gives "567890". The date uses
                    ' usCulture so the month abbreviation is fixed.
                    lDict.Add("AcNo", rsAccounts.Rows(llngListNo).Item("Acno").ToString)
                    lDict.Add("ShortAcNo", Right(rsAccounts.Rows(llngListNo).Item("Acno").ToString, 6))
                    lDict.Add("WorkingDate", dWorkingDate.ToString("dd/MMM/yyyy", usCulture))
                    ' Appending "" lets a null balance reach Val as an empty string, giving 0 and
                    ' the text "0.00"; 1500.5 becomes "1500.50".
                    lDict.Add("ClearBalance", Val(rsAccounts.Rows(llngListNo).Item("ClearBalance") & "").ToString("0.00"))
                    ' A null LangCode becomes Val("") = 0 before CShort. Appending "" turns a
                    ' Nothing result into an empty string for the check below.
                    lobjRow.Item("Message") = GetPushSMSString(CInt(AlertType.DailyBalanceMessage), lDict, CShort(Val(rsAccounts.Rows(llngListNo).Item("LangCode").ToString))) & ""
                    lDict.Clear()
                    lDict = Nothing
                    ' Without a usable template, a built-in English message is used, e.g. "Balance
                    ' in a/c 001234567890 as of <date> EOD is 1500.50".
                    If lobjRow.Item("Message").ToString.Trim = "" Then
                        lobjRow.Item("Message") = "Balance in a/c " & rsAccounts.Rows(llngListNo).Item("Acno") & " as of " & dWorkingDate.ToString("dd/MMM/yyyy", usCulture) & " EOD is " & Val(rsAccounts.Rows(llngListNo).Item("ClearBalance") & "").ToString("0.00")
                    End If
                    ' MobileAlert mirrors the effective wapallowed, which was already cleared
                    ' above when no cell number or provider was found.
                    If Val(rsAccounts.Rows(llngListNo).Item("wapallowed").ToString) = YesNoEnum.Yes Then
                        lobjRow.Item("MobileAlert") = CInt(YesNoEnum.Yes)
                    Else
                        lobjRow.Item("MobileAlert") = CInt(YesNoEnum.No)
                    End If
                    lobjRow.Item("Priority") = CInt(Priority.Low)
                    lobjRow.Item("ProviderID") = rsAccounts.Rows(llngListNo).Item("ProviderId")
                    lobjRow.Item("EntryDate") = dWorkingDate
                    lobjRow.Item("NodeID") = pNode
                    lobjRow.Item("UserID") = pOpr
                    lobjRow.Item("AlertType") = AlertType.DailyBalanceMessage
                    ' Email address and subject are filled only when email delivery is on;
                    ' otherwise only the EmailAlert flag is written.
                    If Val(rsAccounts.Rows(llngListNo).Item("EmailAlert1").ToString) = YesNoEnum.Yes Then
                        lobjRow.Item("Email") = rsAccounts.Rows(llngListNo).Item("EmailID")
                        lobjRow.Item("EmailAlert") = CInt(YesNoEnum.Yes)
                        lobjRow.Item("EmailSubject") = "Daily Balance " & rsAccounts.Rows(llngListNo).Item("AcNo") & " " & mvarBankShortName
                    Else
                        lobjRow.Item("EmailAlert") = CInt(YesNoEnum.No)
                    End If
                    rsAlerts.Rows.Add(lobjRow)

                    ' Finds the account-type parameter row for this account's type (from
                    ' gAccountType) and currency and stamps it with the working date. Only
                    ' accounts that produced an alert cause a stamp, and the first match is taken.
                    lobjRows = rsAcTypeAlerts.Select("AcType=" & gAccountType(rsAccounts.Rows(llngListNo).Item("AcNo")) & " and CurrencyCode='" & rsAccounts.Rows(llngListNo).Item("CurrencyCode") & "' ")
                    lobjRows(0).Item("LastExecutedUpto") = dWorkingDate
' Accounts skipped by the filters above resume the loop here.
NextRow:
                Next
                ' Alerts and parameter stamps are saved together. The snapshot path passes cnSP
                ' and BeginTrnObject so both writes go through that connection and transaction.
                If rsAlerts.Rows.Count > 0 Then
                    If blnIsFromSnapshot Then
                        objAlerts.InsertUpdateRecordBYSS(rsAlerts, cnSP, BeginTrnObject)
                        UpdateDataTable(rsAcTypeAlerts, True, cnSP, BeginTrnObject)
                    Else
                        objAlerts.InsertUpdateRecord(rsAlerts)
                        UpdateDataTable(rsAcTypeAlerts, True)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Rethrows without wrapping so callers see the original exception and stack.
            Throw
        Finally
            ' Releases the working tables whether the run succeeded or failed.
            If rsAccounts IsNot Nothing Then
                rsAccounts.Rows.Clear()
                rsAccounts.Clear()
                rsAccounts.Dispose()
                rsAccounts = Nothing
            End If
            If rsAlerts IsNot Nothing Then
                rsAlerts.Rows.Clear()
                rsAlerts.Clear()
                rsAlerts.Dispose()
                rsAlerts = Nothing
            End If
            objAlerts = Nothing
            lobjRow = Nothing
        End Try
    End Sub

#End Region
#Region "Current Account Overdue Alert"
    ''' <summary>
    ''' Raises an alert for current-account advances whose debit balance has grown since the
    ''' previous day's snapshot table. It uses the same per-account filtering, message building and
    ''' stamping as the daily balance run.
    ''' </summary>
    Public Sub GenerateAdvanceOverdueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim lstrSQL As New StringBuilder
        Dim rsAcTypeAlerts As DataTable
        Dim rsAlerts As DataTable
        Dim rsAccounts As DataTable
        Dim rsAlertMessages As DataTable
        Dim objAlerts As dAlerts
        Dim llngListNo As Integer
        Dim llngAcNo As Long
        Dim lobjRow As DataRow
        Dim lobjRows() As DataRow
        Dim lDict As NameValueCollection

        Try
            ' Loads the account-type parameter rows for the overdue alert code; none configured
            ' means the alert is not in use.
            rsAcTypeAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & CInt(AlertType.AdvanceOverDueAmtCA), "AcTypeAlertParameters", True)
            If rsAcTypeAlerts.Rows.Count = 0 Then
                Exit Sub
            End If
            lstrSQL.Append("SELECT a.CustomerNumber, A.Acno, AM.currentbd, A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                lstrSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                lstrSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The snapshot table name is "master" followed by the working date in yyyyMMdd.
            ' Accounts need BaseType 4, a negative current balance, and an absolute balance larger
            ' than in the snapshot. For example, -1000 in the snapshot and -1500 now gives 1000 <
            ' 1500, so the account is selected; -2000 then -1500 is not. Unlike the daily run
            ' there is no MinBalance or customer WAP/email filter in SQL.
            lstrSQL.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                            " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                            " FROM master" & dWorkingDate.ToString("yyyyMMdd") & " oldAM, AccountMaster AM, Customer cu, Accounts A " & _
                            " Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & CInt(AlertType.AdvanceOverDueAmtCA) & ",AcTypeAlertParameters apOrg " & _
                            " WHERE a.customernumber=cu.code and AM.AcNo=oldAM.AcNo and A.BaseType=4 and AM.currentbd < 0 and abs(" & GetIsNullForSQL() & "(oldAM.currentbd,0)) < " & _
                            " abs(" & GetIsNullForSQL() & "(AM.CurrentBD,0) ) " & " and AM.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                            " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & CInt(AlertType.AdvanceOverDueAmtCA) & _
                            " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate, False) & "' > apOrg.LastExecutedUpto) ")
            ' An empty result returns before stamping, so LastExecutedUpto stays unchanged for
            ' this working date.
            rsAccounts = OpenDataTable(lstrSQL.ToString, "", True)
            If rsAccounts.Rows.Count = 0 Then
                Exit Sub
            Else
                objAlerts = New dAlerts(CType(New dBankParameters, dBankParameters).IsMobileServerEnable)
                rsAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
                For llngListNo = 0 To rsAccounts.Rows.Count - 1
                    ' Account-type IsLive and EmailAlert replace the missing account-level values
                    ' so the checks below see one effective setting.
                    If rsAccounts.Rows(llngListNo).IsNull("AcNo1") Then
                        'No Customer level Parameter
                        rsAccounts.Rows(llngListNo).Item("IsLive1") = rsAccounts.Rows(llngListNo).Item("IsLive2")
                    End If
                    If rsAccounts.Rows(llngListNo).IsNull("AcNo1") Then
                        'No Customer level Parameter
                        rsAccounts.Rows(llngListNo).Item("EmailAlert1") = rsAccounts.Rows(llngListNo).Item("EmailAlert2")
                    End If
                    ' A null or empty IsLive1 reaches Val as an empty string and becomes 0 before
                    ' the comparison with No.
                    If Val(rsAccounts.Rows(llngListNo).Item("isLive1").ToString) = CInt(YesNoEnum.No) Then 'Msg Parameter not live & MsgAlert Status not live
                        GoTo NextRow
                    End If
                    'Make Email Allowed = 1 and Email Alert = 1 for PL as EmailAllowed is turned off as nobody enlisted email id at Customer level
                    If mBankNature = BankNatureEnum.PL Then
                        ' PL forces email on before the address check, so a blank or "@" email id
                        ' still disables it.
                        rsAccounts.Rows(llngListNo).Item("EmailAllowed") = CInt(YesNoEnum.Yes)
                        rsAccounts.Rows(llngListNo).Item("EmailAlert1") = CInt(YesNoEnum.Yes)
                    End If
                    'Email Alert & Allow from
                    If Val(rsAccounts.Rows(llngListNo).Item("EmailAllowed").ToString) = CInt(YesNoEnum.No) Or _
                           (rsAccounts.Rows(llngListNo).Item("EmailID").ToString.Trim.Length = 0 Or rsAccounts.Rows(llngListNo).Item("EmailID").ToString.Trim = "@") Then 'OR Customer does not allow Email Or Email id blank Or Does Not Exists
                        rsAccounts.Rows(llngListNo).Item("EmailAlert1") = CInt(YesNoEnum.No)
                    End If
                    ' Mobile delivery is switched off when the cell number or provider id converts
                    ' to the No value.
                    If Val(rsAccounts.Rows(llngListNo).Item("CellNo").ToString) = CInt(YesNoEnum.No) OrElse Val(rsAccounts.Rows(llngListNo).Item("ProviderId").ToString) = CInt(YesNoEnum.No) Then 'Customer does not have Cell No Or Does Not have ProviderId
                        rsAccounts.Rows(llngListNo).Item("wapallowed") = CInt(YesNoEnum.No) 'or Customer does not alllow wap alert
                    End If
                    ' Rows with no remaining channel are skipped without stamping the parameter
                    ' row.
                    If Val(rsAccounts.Rows(llngListNo).Item("wapallowed").ToString) <> CInt(YesNoEnum.Yes) And Val(rsAccounts.Rows(llngListNo).Item("EmailAlert1").ToString) <> CInt(YesNoEnum.Yes) Then 'Customer does not want wap or Email
                        GoTo NextRow
                    End If

                    lobjRow = rsAlerts.NewRow
                    lobjRow.Item("CustomerNumber") = rsAccounts.Rows(llngListNo).Item("CustomerNumber")
                    lobjRow.Item("AcNo") = rsAccounts.Rows(llngListNo).Item("AcNo")
                    lobjRow.Item("MobileNumber") = rsAccounts.Rows(llngListNo).Item("CellNo")
                    lDict = New NameValueCollection
                    lDict.Add("AcNo", rsAccounts.Rows(llngListNo).Item("Acno").ToString)
                    lDict.Add("ShortAcNo", Right(rsAccounts.Rows(llngListNo).Item("Acno").ToString, 6))
                    ' The template receives the signed balance, so -1500 is passed as "-1500.00".
                    ' The built-in fallback message below uses Math.Abs and shows "1500.00".
                    lDict.Add("CurrencyCode", rsAccounts.Rows(llngListNo).Item("CurrencyCode").ToString)
                    lDict.Add("currentbd", Val(rsAccounts.Rows(llngListNo).Item("currentbd") & "").ToString("0.00"))
                    ' Same template lookup as the daily run, keyed by the overdue alert code and
                    ' the customer's language (0 when none is found).
                    lobjRow.Item("Message") = GetPushSMSString(CInt(AlertType.AdvanceOverDueAmtCA), lDict, CShort(Val(rsAccounts.Rows(llngListNo).Item("LangCode").ToString))) & ""
                    lDict.Clear()
                    lDict = Nothing
                    If lobjRow.Item("Message").ToString.Trim = "" Then
                        ' Fallback text, e.g. "Balance in a/c 001234567890 is Over due by INR
                        ' 1500.00", used when no template text comes back.
                        lobjRow.Item("Message") = "Balance in a/c " & rsAccounts.Rows(llngListNo).Item("Acno") & " is Over due by " & rsAccounts.Rows(llngListNo).Item("CurrencyCode") & " " & Math.Abs(Val(rsAccounts.Rows(llngListNo).Item("currentbd") & "")).ToString("0.00")
                    End If
                    If Val(rsAccounts.Rows(llngListNo).Item("wapallowed").ToString) = YesNoEnum.Yes Then
                        lobjRow.Item("MobileAlert") = CInt(YesNoEnum.Yes)
                    Else
                        lobjRow.Item("MobileAlert") = CInt(YesNoEnum.No)
                    End If
                    lobjRow.Item("Priority") = CInt(Priority.Low)
                    lobjRow.Item("ProviderID") = rsAccounts.Rows(llngListNo).Item("ProviderId")
                    lobjRow.Item("EntryDate") = dWorkingDate
                    lobjRow.Item("NodeID") = pNode
                    lobjRow.Item("UserID") = pOpr
                    lobjRow.Item("AlertType") = AlertType.AdvanceOverDueAmtCA
                    If Val(rsAccounts.Rows(llngListNo).Item("EmailAlert1").ToString) = YesNoEnum.Yes Then
                        lobjRow.Item("Email") = rsAccounts.Rows(llngListNo).Item("EmailID")
                        lobjRow.Item("EmailAlert") = CInt(YesNoEnum.Yes)
                        ' The email subject carries the account number and the bank short name;
                        ' address and subject are set only when email is on.
                        lobjRow.Item("EmailSubject") = "Balance Over Due " & rsAccounts.Rows(llngListNo).Item("AcNo") & " " & mvarBankShortName
                    Else
                        lobjRow.Item("EmailAlert") = CInt(YesNoEnum.No)
                    End If
                    rsAlerts.Rows.Add(lobjRow)

                    ' Stamps the account-type row that matches this account's type and currency so
                    ' that type and currency are not picked up again for the same working date.
                    lobjRows = rsAcTypeAlerts.Select("AcType=" & gAccountType(rsAccounts.Rows(llngListNo).Item("AcNo")) & " and CurrencyCode='" & rsAccounts.Rows(llngListNo).Item("CurrencyCode") & "' ")
                    lobjRows(0).Item("LastExecutedUpto") = dWorkingDate
NextRow:
                Next
                ' Saving happens only when at least one alert was built, and the snapshot path
                ' shares cnSP and BeginTrnObject for both writes.
                If rsAlerts.Rows.Count > 0 Then
                    If blnIsFromSnapshot Then
                        objAlerts.InsertUpdateRecordBYSS(rsAlerts, cnSP, BeginTrnObject)
                        UpdateDataTable(rsAcTypeAlerts, True, cnSP, BeginTrnObject)
                    Else
                        objAlerts.InsertUpdateRecord(rsAlerts)
                        UpdateDataTable(rsAcTypeAlerts, True)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Cleanup mirrors the daily run and runs after success or a rethrown failure.
            If rsAccounts IsNot Nothing Then
                rsAccounts.Rows.Clear()
                rsAccounts.Clear()
                rsAccounts.Dispose()
                rsAccounts = Nothing
            End If
            If rsAlerts IsNot Nothing Then
                rsAlerts.Rows.Clear()
                rsAlerts.Clear()
                rsAlerts.Dispose()
                rsAlerts = Nothing
            End If
            objAlerts = Nothing
            lobjRow = Nothing
        End Try
    End Sub
#End Region

End Class
