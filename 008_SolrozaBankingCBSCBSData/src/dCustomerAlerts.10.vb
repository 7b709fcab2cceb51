' Generates customer alert rows for the current working date: one method for accounts whose NPA
' classification was calculated on that date, the other for a weekly balance confirmation. Each
' method loads the account-type alert parameters for its alert code and runs one query that joins
' accounts, customer contact data and account-level and type-level alert settings. It then drops
' rows with no live setting or no usable channel and fills an empty alert table obtained from
' dAlerts. It also stamps LastExecutedUpto on the matching parameter row. Both tables are written
' together, through the snapshot connection and transaction when blnIsFromSnapshot is set, and any
' exception is rethrown after the Finally block disposes the work tables.
Option Strict Off
Option Explicit On

Imports System.Collections.Specialized
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dCustomerAlerts
    Inherits DataCommon

    'Assuming it is the current working date everytime.

    Public Sub GenerateNPAMarkingAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        'NPAMarking=5
        'NPAUpgrade=6
        Dim aTms As DataTable
        Dim dtHead As DataTable, dtMain As DataTable
        Dim strSQL As New StringBuilder
        Dim objAlerts As dAlerts
        Dim drAlertMain As DataRow
        Dim drAlertHead() As DataRow
        Dim I As Integer
        Dim NV As NameValueCollection
        Try
            ' aTms holds every account-type parameter row for this alert code and is saved back at
            ' the end, so it is the only place LastExecutedUpto gets written; with no rows, Exit
            ' Try goes straight to Finally and nothing is generated.
            aTms = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.NPAMARKING, "AcTypeAlertParameters", True)
            If aTms.Rows.Count = 0 Then
                Exit Try
            End If
            strSQL.Append("SELECT a.CustomerNumber, i.NPACode, p.Classification, A.Acno, A.CurrencyCode, ")

            ' Both branches use two subqueries with the same filter, each returning one value, so
            ' that CellNo and ProviderId come from a single contact row with a non-empty number
            ' and a provider greater than zero.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                                "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                ' The matching ORDER BY in both subqueries makes them pick the same row, the
                ' lowest CellNo and then the lowest ProviderID.
                strSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                              " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The left join brings in an account-level setting (AcNo1 is null when there is none),
            ' while apOrg supplies the account-type default; LangCode is the highest code the
            ' customer has in CustomerAlertParameters.
            strSQL.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                          " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                          " FROM iNPAAcMaster i, iNPAParameter p, Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.NPAMARKING & ",AcTypeAlertParameters apOrg " & _
                          " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0  and A.AcNo=i.AcNo" & _
                          " and i.NPACode=p.Code and i.DateofCal='" & GetDateStringForSQL(dWorkingDate, False) & "' " & _
                          " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode" & _
                          " and apOrg.AlertCode=" & AlertType.NPAMARKING & " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate, False) & "' > apOrg.LastExecutedUpto) ")

            dtMain = OpenDataTable(strSQL.ToString, "", True)
            ' No qualifying accounts means no alert rows and no parameter update.
            If dtMain.Rows.Count = 0 Then Exit Try

            'Open a DataTable with ZERO Records
            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            ' GetRecord(-1, ...) supplies only the alert table's schema; every alert for this run
            ' is added to it and inserted in one call after the loop.
            dtHead = objAlerts.GetRecord(-1, Nothing, Nothing)

            For I = 0 To dtMain.Rows.Count - 1
                ' Without an account-level row, the account-type flags are used, e.g. AcNo1 null,
                ' IsLive2=1, EmailAlert2=0 gives IsLive1=1, EmailAlert1=0.
                If dtMain.Rows(I).IsNull("AcNo1") Then dtMain.Rows(I)("IsLive1") = dtMain.Rows(I)("IsLive2")
                If dtMain.Rows(I).IsNull("AcNo1") Then dtMain.Rows(I)("EmailAlert1") = dtMain.Rows(I)("EmailAlert2")
                ' A null IsLive1 becomes "" and Val gives 0, so it is treated as not live.
                If Val(dtMain.Rows(I)("isLive1").ToString) = 0 Then Continue For
                ' For a CR bank email is forced on, but the next check still turns it off when
                ' EmailID is blank or just "@".
                If mBankNature = BankNatureEnum.CRBank Then
                    dtMain.Rows(I)("EmailAllowed") = 1
                    dtMain.Rows(I)("EmailAlert1") = 1
                End If
                If Val(dtMain.Rows(I)("EmailAllowed").ToString) = 0 Or (dtMain.Rows(I)("EmailID").ToString.Trim.Length = 0 Or dtMain.Rows(I)("EmailID").ToString.Trim = "@") Then
                    dtMain.Rows(I)("EmailAlert1") = 0
                End If
                ' A missing cell number or provider turns the mobile channel off for this row
                ' only; Val of a null gives 0.
                If Val(dtMain.Rows(I)("CellNo").ToString) = 0 OrElse Val(dtMain.Rows(I)("ProviderId").ToString) = 0 Then
                    dtMain.Rows(I)("wapallowed") = 0
                End If
                ' Skips the account when neither channel is left, e.g. wapallowed=1 but CellNo
                ' null becomes 0, and with EmailAlert1=0 nothing is sent.
                If Val(dtMain.Rows(I)("wapallowed").ToString) <> 1 And Val(dtMain.Rows(I)("EmailAlert1").ToString) <> 1 Then Continue For

                drAlertMain = dtHead.NewRow
                drAlertMain("CustomerNumber") = dtMain.Rows(I)("CustomerNumber")
                drAlertMain("AcNo") = dtMain.Rows(I)("AcNo")
                drAlertMain("MobileNumber") = dtMain.Rows(I)("CellNo")
                'Mobile Alert
                NV = New NameValueCollection
                NV.Add("AcNo", dtMain.Rows(I)("Acno").ToString)
                ' Right returns the whole string when the account number is shorter than six
                ' characters.
                NV.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtMain.Rows(I)("Acno").ToString, 6))
                NV.Add("Classification", dtMain.Rows(I)("Classification").ToString)
                NV.Add("NPACode", dtMain.Rows(I)("NPACode").ToString)
                ' Appending "" turns a Nothing result into an empty string so the blank check
                ' below works; a null LangCode becomes language 0.
                drAlertMain("Message") = GetPushSMSString(AlertType.NPAMARKING, NV, CShort(Val(dtMain.Rows(I)("LangCode").ToString))) & ""
                NV.Clear()
                NV = Nothing
                'Sending Defult Message
                If drAlertMain("Message").ToString.Trim = "" Then
                    ' Fallback text used when GetPushSMSString returns nothing for this alert and
                    ' language.
                    drAlertMain("Message") = "NPA Status of A/c " & dtMain.Rows(I)("AcNo") & " is Changed to " & _
                                              dtMain.Rows(I)("Classification").ToString.Trim & "(" & dtMain.Rows(I)("NPACode").ToString.Trim & ")."
                End If
                ' MobileAlert follows the adjusted wapallowed, so a row can be email-only.
                If Val(dtMain.Rows(I)("wapallowed").ToString) = 1 Then
                    drAlertMain("MobileAlert") = 1
                Else
                    drAlertMain("MobileAlert") = 0
                End If
                drAlertMain("Priority") = 1
                drAlertMain("ProviderID") = dtMain.Rows(I)("ProviderId")
                drAlertMain("EntryDate") = dWorkingDate
                drAlertMain("NodeID") = pNode
                drAlertMain("UserID") = pOpr
                drAlertMain("AlertType") = AlertType.NPAMARKING

                ' Email and EmailSubject are set only when the email channel survived the checks
                ' above.
                If Val(dtMain.Rows(I)("EmailAlert1").ToString) = 1 Then
                    drAlertMain("Email") = dtMain.Rows(I)("EmailID")
                    drAlertMain("EmailAlert") = 1
                    drAlertMain("EmailSubject") = "NPA Status Changed " & dtMain.Rows(I)("AcNo") & " " & mvarBankShortName
                Else
                    drAlertMain("EmailAlert") = 0
                End If

                dtHead.Rows.Add(drAlertMain)
                ' The parameter row is found by the type gAccountType gives for the account number
                ' plus the currency, and index 0 assumes one match; only types with at least one
                ' added alert are stamped, so a type whose accounts were all skipped is considered
                ' again next run.
                drAlertHead = aTms.Select("AcType=" & gAccountType(dtMain.Rows(I)("AcNo")) & " and CurrencyCode='" & dtMain.Rows(I)("CurrencyCode") & "' ")
                drAlertHead(0)("LastExecutedUpto") = dWorkingDate
            Next

            ' Update 
            If dtHead.Rows.Count > 0 Then
                ' Snapshot mode passes cnSP and BeginTrnObject so the alert insert and the
                ' parameter update share that connection and transaction; otherwise each uses its
                ' own default path.
                If blnIsFromSnapshot Then
                    objAlerts.InsertUpdateRecordBYSS(dtHead, cnSP, BeginTrnObject)
                    UpdateDataTable(aTms, True, cnSP, BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(dtHead)
                    UpdateDataTable(aTms, True)
                End If
            End If
        Catch ex As Exception
            'The error is passed on to the caller
            Throw
        Finally
            ' Finally also runs after an early Exit Try, when dtMain or dtHead may still be
            ' Nothing, hence the checks.
            If Not dtMain Is Nothing Then
                dtMain.Rows.Clear()
                dtMain.Clear()
                dtMain.Dispose()
                dtMain = Nothing
            End If
            If Not dtHead Is Nothing Then
                dtHead.Rows.Clear()
                dtHead.Clear()
                dtHead.Dispose()
                dtHead = Nothing
            End If
            objAlerts = Nothing
            drAlertMain = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds weekly balance alerts for accounts whose clear balance exceeds the type's MinBalance,
    ''' in the same steps as the NPA method but with balance values in the message.
    ''' </summary>
    Public Sub GenerateWeeklyBalanceMessageAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        'Updated on 07-May-2011 for atleast balance in account
        Dim aTms As DataTable
        Dim dtHead As DataTable, dtMain As DataTable
        Dim strSQL As New StringBuilder
        Dim objAlerts As dAlerts
        Dim drAlertMain As DataRow
        Dim drAlertHead() As DataRow
        Dim I As Integer
        Dim NV As NameValueCollection
        Try
            aTms = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.WEEKLYBALCONFIRMATION, "AcTypeAlertParameters", True)
            If aTms.Rows.Count = 0 Then
                Exit Try
            End If
            strSQL.Append("SELECT a.CustomerNumber, A.Acno, AM.ClearBalance, A.CurrencyCode, ")

            If DBType = DataBaseTypeEnum.ORACLE Then
                strSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                                "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                strSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                              " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The balance filter treats a null MinBalance as 0, so any positive clear balance
            ' qualifies.
            strSQL.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                          " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                          " FROM AccountMaster AM,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.WEEKLYBALCONFIRMATION & ",AcTypeAlertParameters apOrg " & _
                          " WHERE a.customernumber=cu.code and AM.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                          " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode" & _
                          " and apOrg.AlertCode=" & AlertType.WEEKLYBALCONFIRMATION & " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate.AddDays(-7), False) & "' > apOrg.LastExecutedUpto) " & _
                          " and am.ClearBalance > " & GetIsNullForSQL() & "(apOrg.MinBalance,0)")
            ' Non-CR banks drop customers with neither mobile nor email enabled in SQL; CR banks
            ' keep them because email is forced on in the loop.
            If mBankNature <> BankNatureEnum.CRBank Then strSQL.Append(" and (cu.WAPAllowed=1 or cu.EmailAllowed=1) ")

            dtMain = OpenDataTable(strSQL.ToString, "", True)
            If dtMain.Rows.Count = 0 Then Exit Try

            'Insert Datarow to the alert storage tables
            'Open a DataTable with ZERO Records
            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            dtHead = objAlerts.GetRecord(-1, Nothing, Nothing)

            For I = 0 To dtMain.Rows.Count - 1
                ' Same fallback from account-level to account-type flags as in the NPA method.
                If dtMain.Rows(I).IsNull("AcNo1") Then dtMain.Rows(I)("IsLive1") = dtMain.Rows(I)("IsLive2")
                If dtMain.Rows(I).IsNull("AcNo1") Then dtMain.Rows(I)("EmailAlert1") = dtMain.Rows(I)("EmailAlert2")
                If Val(dtMain.Rows(I)("isLive1").ToString) = 0 Then Continue For
                If mBankNature = BankNatureEnum.CRBank Then
                    dtMain.Rows(I)("EmailAllowed") = 1
                    dtMain.Rows(I)("EmailAlert1") = 1
                End If
                If Val(dtMain.Rows(I)("EmailAllowed").ToString) = 0 Or (dtMain.Rows(I)("EmailID").ToString.Trim.Length = 0 Or dtMain.Rows(I)("EmailID").ToString.Trim = "@") Then
                    dtMain.Rows(I)("EmailAlert1") = 0
                End If
                ' A missing cell number or provider disables mobile for this row.
                If Val(dtMain.Rows(I)("CellNo").ToString) = 0 OrElse Val(dtMain.Rows(I)("ProviderId").ToString) = 0 Then
                    dtMain.Rows(I)("wapallowed") = 0
                End If
                ' Accounts left with no channel get no alert row and do not stamp their parameter
                ' row.
                If Val(dtMain.Rows(I)("wapallowed").ToString) <> 1 And Val(dtMain.Rows(I)("EmailAlert1").ToString) <> 1 Then Continue For

                drAlertMain = dtHead.NewRow
                drAlertMain("CustomerNumber") = dtMain.Rows(I)("CustomerNumber")
                drAlertMain("AcNo") = dtMain.Rows(I)("AcNo")
                drAlertMain("MobileNumber") = dtMain.Rows(I)("CellNo")
                'Mobile Alert
                NV = New NameValueCollection
                NV.Add("AcNo", dtMain.Rows(I)("Acno").ToString)
                NV.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtMain.Rows(I)("Acno").ToString, 6))
                ' The date is formatted with usCulture so the day/month-name/year text does not
                ' depend on the thread culture.
                NV.Add("WorkingDate", dWorkingDate.ToString("dd/MMM/yyyy", usCulture))
                ' Appending "" turns a null balance into "" before Val, and "0.00" gives two
                ' decimals, e.g. 1234.5 becomes "1234.50".
                NV.Add("ClearBalance", Val(dtMain.Rows(I)("ClearBalance") & "").ToString("0.00"))
                drAlertMain("Message") = GetPushSMSString(AlertType.WEEKLYBALCONFIRMATION, NV, CShort(Val(dtMain.Rows(I)("LangCode").ToString))) & ""
                NV.Clear()
                NV = Nothing
                'Sending Defult Message
                If drAlertMain("Message").ToString.Trim = "" Then
                    ' Fallback text when no template text comes back, built from the same date and
                    ' balance strings.
                    drAlertMain("Message") = "Balance in a/c " & dtMain.Rows(I)("Acno") & " as of " & dWorkingDate.ToString("dd/MMM/yyyy", usCulture) & " EOD is " & Val(dtMain.Rows(I)("ClearBalance") & "").ToString("0.00")
                End If
                If Val(dtMain.Rows(I)("wapallowed").ToString) = 1 Then
                    drAlertMain("MobileAlert") = 1
                Else
                    drAlertMain("MobileAlert") = 0
                End If
                drAlertMain("Priority") = 1
                drAlertMain("ProviderID") = dtMain.Rows(I)("ProviderId")
                drAlertMain("EntryDate") = dWorkingDate
                drAlertMain("NodeID") = pNode
                drAlertMain("UserID") = pOpr
                drAlertMain("AlertType") = AlertType.WEEKLYBALCONFIRMATION

                If Val(dtMain.Rows(I)("EmailAlert1").ToString) = 1 Then
                    drAlertMain("Email") = dtMain.Rows(I)("EmailID")
                    drAlertMain("EmailAlert") = 1
                    ' The subject carries the account number and mvarBankShortName.
                    drAlertMain("EmailSubject") = "Weekly Balance " & dtMain.Rows(I)("AcNo") & " " & mvarBankShortName
                Else
                    drAlertMain("EmailAlert") = 0
                End If

                dtHead.Rows.Add(drAlertMain)
                ' The stamp written here is what the seven-day test above compares against on the
                ' next run.
                drAlertHead = aTms.Select("AcType=" & gAccountType(dtMain.Rows(I)("AcNo")) & " and CurrencyCode='" & dtMain.Rows(I)("CurrencyCode") & "' ")
                drAlertHead(0)("LastExecutedUpto") = dWorkingDate
            Next

            ' Update 
            If dtHead.Rows.Count > 0 Then
                ' The two writes go through the same pairing of connection and transaction as in
                ' the NPA method.
                If blnIsFromSnapshot Then
                    objAlerts.InsertUpdateRecordBYSS(dtHead, cnSP, BeginTrnObject)
                    UpdateDataTable(aTms, True, cnSP, BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(dtHead)
                    UpdateDataTable(aTms, True)
                End If
            End If
        Catch ex As Exception
            'The error is passed on to the caller
            Throw
        Finally
            ' Runs on every exit path; dtMain and dtHead are Nothing if the method left before
            ' loading them.
            If Not dtMain Is Nothing Then
                dtMain.Rows.Clear()
                dtMain.Clear()
                dtMain.Dispose()
                dtMain = Nothing
            End If
            If Not dtHead Is Nothing Then
                dtHead.Rows.Clear()
                dtHead.Clear()
                dtHead.Dispose()
                dtHead = Nothing
            End If
            objAlerts = Nothing
            drAlertMain = Nothing
        End Try
    End Sub
End Class
