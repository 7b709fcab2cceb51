' Builds SMS and email alert rows for two events: an account's clear balance falling below its
' withdrawal limit, and a scheduled debit interest rate change. Each generator reads the
' per-account-type alert settings, runs one query that joins customers, accounts, optional
' per-account overrides and the first usable mobile number, then filters each row by live flag and
' available channels. Rows that pass are added to an empty alert table from dAlerts and saved in
' one call. The same call path then stamps LastExecutedUpto on the matching AcTypeAlertParameters
' rows, which keeps a later run from raising the same alert again. Both methods share working
' date, bank nature, database type and snapshot-transaction state from DataCommon.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security
Imports Solroza.Banking.CBS.Enums
Imports System.Math
Imports VstlCKBarcode128
Imports System.Data.OracleClient
Imports System.Data.Common
Imports Functions.LoggingFunctions
Imports System.Drawing.Drawing2D

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' Raises low-balance alerts for accounts whose clear balance is below WithBalLimit and that
    ''' have a qualifying DailyTransactions row, at most once per working date for each account type
    ''' and currency.
    ''' </summary>
    Public Sub GenerateBalLessThanMinBalAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim rsAcTypeAlertParameters As DataTable
        Dim rsTransactions As DataTable
        Dim rsAlertMaster As DataTable
        Dim objAlert As dAlerts
        Dim drAcTypeAlertParemeter() As DataRow
        Dim drAlertMaster As DataRow
        Dim sSql As New StringBuilder
        Dim tempcolClass As System.Collections.Specialized.NameValueCollection


        Try
            ' These rows act as the type-level defaults, are later stamped with the run date and
            ' are written back at the end, so the table is loaded with a name so it can be
            ' updated.
            rsAcTypeAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & EnumClass.AlertType.Low_Balance, "AcTypeAlertParameters", True)
            ' If no account type has this alert configured there is nothing to do, and the query
            ' below would return nothing because it inner-joins this table.
            If rsAcTypeAlertParameters.Rows.Count = 0 Then
                Exit Sub
            End If

            sSql.Append("SELECT a.CustomerNumber, A.Acno, AM.ClearBalance, AM.WithBalLimit, A.CurrencyCode, ")
            ' Oracle has no TOP, so rownum <= 1 picks the first match. On Oracle a null CellNo
            ' becomes '0' and is rejected; on SQL Server null becomes '' and is rejected. Each
            ' branch runs two subqueries that pick the number and the provider with the same
            ' filters and ordering, so both values come from the same row.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sSql.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The outer join leaves aap columns null when an account has no override. The
            ' LastExecutedUpto test lets a type/currency pair fire only when the working date is
            ' later than its last run. Status 9 accounts are excluded, and only accounts present
            ' in DailyTransactions with the given crdr, status and type codes are checked.
            sSql.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode,  aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2  FROM AccountMaster AM,Customer cu, Accounts A  Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.Low_Balance & ",AcTypeAlertParameters apOrg  WHERE a.customernumber=cu.code and AM.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0  and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & EnumClass.AlertType.Low_Balance & " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate, False) & "' > apOrg.LastExecutedUpto)  and am.ClearBalance < am.WithBalLimit and am.acno in (select acno from Dailytransactions where crdr>3 and status=0 and Authorised=1 and type<26)")
            rsTransactions = OpenDataTable(sSql.ToString, "", True)
            If rsTransactions.Rows.Count = 0 Then
                Exit Sub
            End If

            ' GetRecord(-1, ...) is used only to get an empty table with the alert schema; new
            ' rows are appended to it and saved together after the loop.
            objAlert = New dAlerts(New dBankParameters().IsMobileServerEnable)
            rsAlertMaster = objAlert.GetRecord(-1, Nothing, Nothing)

            For iIndex As Integer = 0 To rsTransactions.Rows.Count - 1
                ' A null AcNo1 means no account-level override row exists. In that case the
                ' account type's IsLive and EmailAlert values are copied into the columns that the
                ' rest of the loop reads.
                If rsTransactions.Rows(iIndex).IsNull("AcNo1") Then
                    rsTransactions.Rows(iIndex).Item("IsLive1") = rsTransactions.Rows(iIndex).Item("IsLive2")
                End If
                If rsTransactions.Rows(iIndex).IsNull("AcNo1") Then
                    rsTransactions.Rows(iIndex).Item("EmailAlert1") = rsTransactions.Rows(iIndex).Item("EmailAlert2")
                End If

                ' Val on an empty or null-derived string gives 0, so a missing live flag also
                ' skips the account.
                If Val(rsTransactions.Rows(iIndex).Item("isLive1").ToString) = 0 Then
                    Continue For
                End If

                ' For this bank nature, email is switched on regardless of customer settings. The
                ' next check can still turn it off when the address is blank or just "@".
                If mBankNature = EnumClass.BankNatureEnum.VCBank Then
                    rsTransactions.Rows(iIndex).Item("EmailAllowed") = 1
                    rsTransactions.Rows(iIndex).Item("EmailAlert1") = 1
                End If

                If (Val(rsTransactions.Rows(iIndex).Item("EmailAllowed").ToString) = 0) Or ((rsTransactions.Rows(iIndex).Item("EmailID").ToString.Trim.Length = 0) Or (rsTransactions.Rows(iIndex).Item("EmailID").ToString.Trim = "@")) Then
                    rsTransactions.Rows(iIndex).Item("EmailAlert1") = 0
                End If

                ' A blank or non-numeric cell number, or a provider id of 0, disables the mobile
                ' channel for this row. For example, CellNo "" gives Val 0, so wapallowed becomes
                ' 0.
                If (Val(rsTransactions.Rows(iIndex).Item("CellNo").ToString) = 0) OrElse (Val(rsTransactions.Rows(iIndex).Item("ProviderId").ToString) = 0) Then
                    rsTransactions.Rows(iIndex).Item("wapallowed") = 0
                End If

                ' An alert row is written only if at least one channel, mobile or email, is still
                ' enabled after the checks above.
                If ((Val(rsTransactions.Rows(iIndex).Item("wapallowed").ToString)) <> 1) And ((Val(rsTransactions.Rows(iIndex).Item("EmailAlert1").ToString)) <> 1) Then
                    Continue For
                End If

                drAlertMaster = rsAlertMaster.NewRow
                drAlertMaster.Item("CustomerNumber") = rsTransactions.Rows(iIndex).Item("CustomerNumber")
                drAlertMaster.Item("AcNo") = rsTransactions.Rows(iIndex).Item("AcNo")
                drAlertMaster.Item("MobileNumber") = rsTransactions.Rows(iIndex).Item("CellNo")

                tempcolClass = New System.Collections.Specialized.NameValueCollection
                tempcolClass.Add("AcNo", rsTransactions.Rows(iIndex).Item("Acno").ToString)
                ' Right keeps the last six characters; a 12-character account number
                ' "001234567890" yields "567890". Shorter numbers are returned whole.
                tempcolClass.Add("ShortAcNo", Right(rsTransactions.Rows(iIndex).Item("Acno").ToString, 6))
                ' Appending "" turns a DBNull limit into an empty string, which Val reads as 0. A
                ' limit of 500 is formatted as "500.00".
                tempcolClass.Add("WithBalLimit", Val(rsTransactions.Rows(iIndex).Item("WithBalLimit") & "").ToString("0.00"))
                ' The template text comes from GetPushSMSString for the customer's highest
                ' LangCode; a null LangCode gives 0. The NameValueCollection holds the placeholder
                ' values.
                drAlertMaster.Item("Message") = GetPushSMSString(EnumClass.AlertType.Low_Balance, tempcolClass, CShort(Val(rsTransactions.Rows(iIndex).Item("LangCode").ToString))) & ""
                tempcolClass.Clear()
                tempcolClass = Nothing
                ' When no template text is returned, a fixed English message is used so that the
                ' alert is never empty.
                If drAlertMaster.Item("Message").ToString.Trim = "" Then
                    drAlertMaster.Item("Message") = "Balance in a/c " & rsTransactions.Rows(iIndex).Item("Acno") & " is less than minimum balance " & Val(rsTransactions.Rows(iIndex).Item("WithBalLimit") & "").ToString("0.00")
                End If
                ' MobileAlert mirrors the possibly cleared wapallowed, so a customer without a
                ' usable number gets an email-only alert.
                If Val(rsTransactions.Rows(iIndex).Item("wapallowed").ToString) = 1 Then
                    drAlertMaster.Item("MobileAlert") = 1
                Else
                    drAlertMaster.Item("MobileAlert") = 0
                End If
                drAlertMaster.Item("Priority") = 1
                drAlertMaster.Item("ProviderID") = rsTransactions.Rows(iIndex).Item("ProviderId")
                drAlertMaster.Item("EntryDate") = dWorkingDate
                drAlertMaster.Item("NodeID") = pNode
                drAlertMaster.Item("UserID") = pOpr
                drAlertMaster.Item("AlertType") = EnumClass.AlertType.Low_Balance
                If Val(rsTransactions.Rows(iIndex).Item("EmailAlert1").ToString) = 1 Then
                    drAlertMaster.Item("Email") = rsTransactions.Rows(iIndex).Item("EmailID")
                    drAlertMaster.Item("EmailAlert") = 1
                    drAlertMaster.Item("EmailSubject") = "Balance Less Than Minimum Balance " & rsTransactions.Rows(iIndex).Item("AcNo") & " " & mvarBankShortName
                Else
                    drAlertMaster.Item("EmailAlert") = 0
                End If
                rsAlertMaster.Rows.Add(drAlertMaster)

                ' gAccountType takes the type from the account number. The type and currency pair
                ' identifies the defaults row to stamp. Each qualifying account re-stamps the same
                ' row, so the result is the same however many accounts share it.
                drAcTypeAlertParemeter = rsAcTypeAlertParameters.Select("AcType=" & gAccountType(rsTransactions.Rows(iIndex).Item("AcNo")) & " and CurrencyCode='" & rsTransactions.Rows(iIndex).Item("CurrencyCode") & "' ")
                drAcTypeAlertParemeter(0).Item("LastExecutedUpto") = dWorkingDate
            Next

            ' Alerts and the LastExecutedUpto stamps are saved only when at least one alert was
            ' built; if none were, the settings stay unstamped and the next run checks again.
            If rsAlertMaster.Rows.Count > 0 Then
                ' In snapshot mode both writes go through the shared cnSP connection and
                ' BeginTrnObject transaction, so they commit or roll back with the caller's work.
                If blnIsFromSnapshot = True Then
                    objAlert.InsertUpdateRecordBYSS(rsAlertMaster, cnSP, BeginTrnObject)
                    Call UpdateDataTable(rsAcTypeAlertParameters, True, cnSP, BeginTrnObject)
                Else
                    objAlert.InsertUpdateRecord(rsAlertMaster)
                    Call UpdateDataTable(rsAcTypeAlertParameters, True)
                End If
            End If

        Catch ex As Exception
            ' The exception is rethrown unchanged. The Finally block still releases the tables.
            Throw
        Finally
            ' Both tables are cleared and disposed whether the method returns early, finishes or
            ' fails.
            If rsTransactions IsNot Nothing Then
                rsTransactions.Rows.Clear()
                rsTransactions.Clear()
                rsTransactions.Dispose()
                rsTransactions = Nothing
            End If
            If rsAlertMaster IsNot Nothing Then
                rsAlertMaster.Rows.Clear()
                rsAlertMaster.Clear()
                rsAlertMaster.Dispose()
                rsAlertMaster = Nothing
            End If
            objAlert = Nothing
            drAlertMaster = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Raises debit-rate-change alerts for RateType 2 entries in IntRateMaster whose StartingDate
    ''' falls in the due-date window held in a per-run temporary table. It uses the same channel
    ''' filtering and save logic as the low-balance method.
    ''' </summary>
    Public Sub GenerateInterestRateChangeAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim rsAcTypeAlertParameters As DataTable
        Dim rsTransactions As DataTable
        Dim rsAlertMaster As DataTable
        Dim objAlert As dAlerts
        Dim drAcTypeAlertParemeter() As DataRow
        Dim drAlertMaster As DataRow
        Dim sSql As New StringBuilder
        Dim tempcolClass As System.Collections.Specialized.NameValueCollection
        Dim tTempTable As String = ""

        Try
            ' Unlike the low-balance method, the LastExecutedUpto test below compares the rate's
            ' StartingDate, not the working date, so a later rate change can still fire after an
            ' earlier one.
            rsAcTypeAlertParameters = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & EnumClass.AlertType.Debit_Interest_Rate_Change, "AcTypeAlertParameters", True)
            If rsAcTypeAlertParameters.Rows.Count = 0 Then
                Exit Sub
            End If

            ' The name combines a day-to-hundredths timestamp with node and operator, so
            ' concurrent runs do not collide. On SQL Server the "#" prefix makes it a
            ' session-scoped temp table. On other databases it is an ordinary table that must be
            ' dropped explicitly.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                tTempTable = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tTempTable = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            ' The temp table must exist before the query below runs, because the query joins it as
            ' ap for AcType, CurrencyCode and the FromDueDate/ToDueDate window.
            CreateTemporaryTable(tTempTable, EnumClass.AlertType.Debit_Interest_Rate_Change)

            sSql.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, I.Rate1, I.StartingDate, ")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sSql.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' ap and apOrg are matched on type, currency and alert code. The window bounds come
            ' from the temp table, and the last-run marker comes from the stored parameters.
            sSql.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode,  aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2  FROM IntRateMaster I,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & EnumClass.AlertType.Debit_Interest_Rate_Change & "," & tTempTable & " ap,AcTypeAlertParameters apOrg  WHERE a.customernumber=cu.code and I.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0  and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode  and (apOrg.LastExecutedUpto is null or I.StartingDate > apOrg.LastExecutedUpto)  and I.RateType=2 and I.StartingDate between ap.FromDueDate and ap.ToDueDate ")

            rsTransactions = OpenDataTable(sSql.ToString, "", True)
            If rsTransactions.Rows.Count = 0 Then
                Exit Sub
            End If

            objAlert = New dAlerts(New dBankParameters().IsMobileServerEnable)
            rsAlertMaster = objAlert.GetRecord(-1, Nothing, Nothing)

            ' The per-row filtering below works the same way as in the low-balance loop: fallback
            ' to defaults, the live check, the bank-nature email override, and clearing any
            ' channel without a usable address or number.
            For iIndex As Integer = 0 To rsTransactions.Rows.Count - 1
                If rsTransactions.Rows(iIndex).IsNull("AcNo1") Then
                    rsTransactions.Rows(iIndex).Item("IsLive1") = rsTransactions.Rows(iIndex).Item("IsLive2")
                End If
                If rsTransactions.Rows(iIndex).IsNull("AcNo1") Then
                    rsTransactions.Rows(iIndex).Item("EmailAlert1") = rsTransactions.Rows(iIndex).Item("EmailAlert2")
                End If

                If Val(rsTransactions.Rows(iIndex).Item("isLive1").ToString) = 0 Then
                    Continue For
                End If

                If mBankNature = EnumClass.BankNatureEnum.VCBank Then
                    rsTransactions.Rows(iIndex).Item("EmailAllowed") = 1
                    rsTransactions.Rows(iIndex).Item("EmailAlert1") = 1
                End If

                If (Val(rsTransactions.Rows(iIndex).Item("EmailAllowed").ToString) = 0) Or ((rsTransactions.Rows(iIndex).Item("EmailID").ToString.Trim.Length = 0) Or (rsTransactions.Rows(iIndex).Item("EmailID").ToString.Trim = "@")) Then
                    rsTransactions.Rows(iIndex).Item("EmailAlert1") = 0
                End If

                If (Val(rsTransactions.Rows(iIndex).Item("CellNo").ToString) = 0) OrElse (Val(rsTransactions.Rows(iIndex).Item("ProviderId").ToString) = 0) Then
                    rsTransactions.Rows(iIndex).Item("wapallowed") = 0
                End If

                If ((Val(rsTransactions.Rows(iIndex).Item("wapallowed").ToString)) <> 1) And ((Val(rsTransactions.Rows(iIndex).Item("EmailAlert1").ToString)) <> 1) Then
                    Continue For
                End If

                drAlertMaster = rsAlertMaster.NewRow
                drAlertMaster.Item("CustomerNumber") = rsTransactions.Rows(iIndex).Item("CustomerNumber")
                drAlertMaster.Item("AcNo") = rsTransactions.Rows(iIndex).Item("AcNo")
                drAlertMaster.Item("MobileNumber") = rsTransactions.Rows(iIndex).Item("CellNo")

                tempcolClass = New System.Collections.Specialized.NameValueCollection
                tempcolClass.Add("AcNo", rsTransactions.Rows(iIndex).Item("Acno").ToString)
                tempcolClass.Add("ShortAcNo", Right(rsTransactions.Rows(iIndex).Item("Acno").ToString, 6))
                ' A null Rate1 becomes 0 through the appended "" and Val, and is shown as "0.00".
                ' A rate of 9.5 is shown as "9.50".
                tempcolClass.Add("Rate1", Val(rsTransactions.Rows(iIndex).Item("Rate1") & "").ToString("0.00"))
                ' usCulture fixes English month abbreviations in the "dd/MMM/yyyy" pattern,
                ' whatever the server's locale. CDate requires StartingDate to be non-null, which
                ' the query's BETWEEN filter guarantees.
                tempcolClass.Add("StartingDate", CDate(rsTransactions.Rows(iIndex).Item("StartingDate")).ToString("dd/MMM/yyyy", usCulture))
                drAlertMaster.Item("Message") = GetPushSMSString(EnumClass.AlertType.Debit_Interest_Rate_Change, tempcolClass, CShort(Val(rsTransactions.Rows(iIndex).Item("LangCode").ToString))) & ""
                tempcolClass.Clear()
                tempcolClass = Nothing
                ' When no template is returned, a fixed English message is built from the same
                ' formatted rate and date that the template would use.
                If drAlertMaster.Item("Message").ToString.Trim = "" Then
                    drAlertMaster.Item("Message") = "Debit Interest Rate of a/c " & rsTransactions.Rows(iIndex).Item("Acno") & " will be changed to " & Val(rsTransactions.Rows(iIndex).Item("Rate1") & "").ToString("0.00") & " w.e.f " & CDate(rsTransactions.Rows(iIndex).Item("StartingDate")).ToString("dd/MMM/yyyy", usCulture)
                End If
                If Val(rsTransactions.Rows(iIndex).Item("wapallowed").ToString) = 1 Then
                    drAlertMaster.Item("MobileAlert") = 1
                Else
                    drAlertMaster.Item("MobileAlert") = 0
                End If
                drAlertMaster.Item("Priority") = 1
                drAlertMaster.Item("ProviderID") = rsTransactions.Rows(iIndex).Item("ProviderId")
                drAlertMaster.Item("EntryDate") = dWorkingDate
                drAlertMaster.Item("NodeID") = pNode
                drAlertMaster.Item("UserID") = pOpr
                drAlertMaster.Item("AlertType") = EnumClass.AlertType.Debit_Interest_Rate_Change
                If Val(rsTransactions.Rows(iIndex).Item("EmailAlert1").ToString) = 1 Then
                    drAlertMaster.Item("Email") = rsTransactions.Rows(iIndex).Item("EmailID")
                    drAlertMaster.Item("EmailAlert") = 1
                    drAlertMaster.Item("EmailSubject") = "Debit Interest Rate Changed " & rsTransactions.Rows(iIndex).Item("AcNo") & " " & mvarBankShortName
                Else
                    drAlertMaster.Item("EmailAlert") = 0
                End If
                rsAlertMaster.Rows.Add(drAlertMaster)

                ' Stamps the working date, not StartingDate, on the type/currency defaults row.
                ' The next run's StartingDate > LastExecutedUpto test then skips rate changes
                ' starting on or before this run date.
                drAcTypeAlertParemeter = rsAcTypeAlertParameters.Select("AcType=" & gAccountType(rsTransactions.Rows(iIndex).Item("AcNo")) & " and CurrencyCode='" & rsTransactions.Rows(iIndex).Item("CurrencyCode") & "' ")
                drAcTypeAlertParemeter(0).Item("LastExecutedUpto") = dWorkingDate
            Next

            ' As in the low-balance method, the stamps are written only when at least one alert
            ' row exists; the snapshot branch reuses the caller's connection and transaction.
            If rsAlertMaster.Rows.Count > 0 Then
                If blnIsFromSnapshot = True Then
                    objAlert.InsertUpdateRecordBYSS(rsAlertMaster, cnSP, BeginTrnObject)
                    Call UpdateDataTable(rsAcTypeAlertParameters, True, cnSP, BeginTrnObject)
                Else
                    objAlert.InsertUpdateRecord(rsAlertMaster)
                    Call UpdateDataTable(rsAcTypeAlertParameters, True)
                End If
            End If

        Catch ex As Exception
            Throw
        Finally
            ' On SQL Server, closing the connection ends the session, which removes the "#" temp
            ' table. Other databases need the explicitly created table dropped. This runs even
            ' after early exits and errors.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                cnClose()
            Else
                Call DropTableExist(tTempTable, True)
            End If
            ' Releases both tables on every path, including the early exit when the query finds no
            ' rate changes.
            If rsTransactions IsNot Nothing Then
                rsTransactions.Rows.Clear()
                rsTransactions.Clear()
                rsTransactions.Dispose()
                rsTransactions = Nothing
            End If
            If rsAlertMaster IsNot Nothing Then
                rsAlertMaster.Rows.Clear()
                rsAlertMaster.Clear()
                rsAlertMaster.Dispose()
                rsAlertMaster = Nothing
            End If
            objAlert = Nothing
            drAlertMaster = Nothing
        End Try

    End Sub
End Class
