' Queues customer alerts in the Alerts table, hands out pending ones per channel and records when
' each was sent. New rows are numbered from the table's current maximum and get the bank short
' name, chosen once in the constructor from configuration, appended to their message.
' SendPromoSchemeMessage turns matching customers into alert rows and saves them through
' InsertUpdateRecord. A sender then calls GetPendingAlerts for one channel and marks each
' delivered row with UpdateSendStatus or UpdateEmailSentDate, which is what stops it being
' returned again.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.Common
Imports System.Configuration
Public Class dAlerts
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAlerts"
    Protected Const TableName As String = "Alerts"

    ''' <summary>
    ''' Returned by the UseMobileServer override; the short name below is appended to new messages
    ''' and used in promotional email subjects.
    ''' </summary>
    Private mvarUseMobileServer As Boolean
    Private mvarBankShortName As String = String.Empty
    Protected Overrides ReadOnly Property UseMobileServer() As Boolean
        Get
            Return mvarUseMobileServer
        End Get
    End Property

    Public Sub New(ByVal pUseMobileServer As Boolean)
        MyBase.New()
        mvarUseMobileServer = pUseMobileServer
        ' AlertBankShortName wins when present and non-empty; otherwise BankShortName is used,
        ' which is Nothing if that key is missing too, and the insert methods then add no suffix.
        If Not IsNothing(System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso _
            System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName").ToString().Length > 0 Then
            mvarBankShortName = System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName")
            Exit Sub
        End If
        mvarBankShortName = System.Configuration.ConfigurationManager.AppSettings("BankShortName")
    End Sub

    Public Sub New()
        Me.New(False)
    End Sub

    Public Function GetRecord(Optional ByVal iAuto As Integer = 0, Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SqlStr As String

        Try
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                ' With no number given the lookup uses auto = -1; SendPromoSchemeMessage calls
                ' GetRecord(0) to get a table with the Alerts columns to add its rows to.
                If iAuto = 0 Then iAuto = -1
                SqlStr = dbHelper.GetSelectQuery(TableName) & " where auto = " & iAuto
            Else
                SqlStr = sQuery
            End If
            Return OpenDataTable(SqlStr, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iAuto As Integer
        Dim CustMobileNumber As String
        Try
            ' Builds the suffix: with short name ABC, message "Hello" is saved as "Hello -ABC";
            ' with no short name it becomes "Hello " with a trailing space.
            CustMobileNumber = mvarBankShortName
            If Not CustMobileNumber Is Nothing AndAlso CustMobileNumber.Trim.Length > 0 Then
                CustMobileNumber = "-" & CustMobileNumber
            Else
                CustMobileNumber = ""
            End If
            ' The first new row gets MAX(auto)+1 and each further added row the next number; rows
            ' that are not new are saved unchanged.
            iAuto = GetNextAutoNo(TableName)

            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = iAuto
                    ' EntryDate is overwritten with the current time for every new row, including
                    ' rows built by SendPromoSchemeMessage with their own entry date.
                    dr.Item("EntryDate") = Now
                    iAuto = iAuto + 1
                    dr.Item("Message") = dr.Item("Message") & " " & CustMobileNumber
                End If

            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same numbering and suffix as InsertUpdateRecord, saved on the caller's connection and
    ''' transaction, but EntryDate is left as supplied. The next number is read on the passed
    ''' connection and transaction.
    ''' </summary>
    Public Function InsertUpdateRecordBYSS(ByRef dt As DataTable, ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Boolean
        Dim iAuto As Integer
        Dim CustMobileNumber As String
        Try
            CustMobileNumber = mvarBankShortName
            If Not CustMobileNumber Is Nothing AndAlso CustMobileNumber.Trim.Length > 0 Then
                CustMobileNumber = "-" & CustMobileNumber
            Else
                CustMobileNumber = ""
            End If
            ' The maximum is read through the caller's connection and transaction, so it sees rows
            ' that transaction has already written.
            iAuto = GetNextAutoNobySS(TableName, "Auto", pConnObj, pTransObj)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = iAuto
                    iAuto = iAuto + 1
                    dr.Item("Message") = dr.Item("Message") & " " & CustMobileNumber
                End If
            Next
            Return UpdateDataTable(dt, True, pConnObj, pTransObj)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecordBYSS", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns MAX(FieldName)+1 for the given table: a maximum of 120 gives 121, and an empty table
    ''' (MAX returns DBNull) gives 1. A blank field name falls back to Auto.
    ''' </summary>
    Public Function GetNextAutoNobySS(TableName As String, FieldName As String, pConnObj As DbConnection, pTransObj As DbTransaction) As Integer

        Dim iAuto As Integer = 0
        Dim obj As Object
        Try

            If IsNothing(FieldName) OrElse FieldName.Trim.Length = 0 Then FieldName = "Auto"

            Dim StrQuery As String = "SELECT MAX(" & FieldName & ") AS AutoNo FROM " & TableName
            obj = ExecuteScalar(StrQuery, pConnObj, pTransObj)

            If Not IsDBNull(obj) Then
                iAuto = CInt(obj)
            End If
            iAuto = iAuto + 1

            Return iAuto

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNobySS", "DataCommon", True)

        Finally
            obj = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Builds one query for the requested channel from the Alerts table and narrows it by date,
    ''' alert type and customer or account. An alert type not handled below leaves the channel part
    ''' empty.
    ''' </summary>
    Public Function GetPendingAlerts(ByRef AlertType As Enums.EnumClass.AlertTypesEnum, _
            ByVal CustomerNumber As Integer, ByVal Acno As Long, _
            Optional ByVal PriorityType As Int16 = 1, Optional ByVal ProviderCode As Short = 1) As DataTable

        Dim sSqlStr As String

        Dim dt As New DataTable
        Try
            sSqlStr = ""
            Select Case AlertType
                Case Enums.EnumClass.AlertTypesEnum.MobAlert
                    sSqlStr = "select mobilenumber, message, auto, Alerttype from alerts where mobilealert = 1 and smssentdate is null and " & _
                        "Priority = " & PriorityType & " And ProviderId = " & ProviderCode
                Case Enums.EnumClass.AlertTypesEnum.eBankAlert
                    ' UpdateSendStatus adds 1 to ebankingcount on each call, so a row stops being
                    ' returned after it has been marked three times.
                    sSqlStr = "select message, auto, acno, Alerttype from alerts where ebankingalert = 1 and " & GetIsNullForSQL() & "(ebankingcount,0) < 3"
                Case Enums.EnumClass.AlertTypesEnum.EmailAlert
                    sSqlStr = "select " & GetIsNullForSQL() & "(email,'') as email," & GetIsNullForSQL() & "(message,'') as message, auto," & GetIsNullForSQL() & "(EmailSubject,'') as EmailSubject, Alerttype from alerts where emailalert = 1 and emailsentdate is null"
            End Select

            ' When OldAlerts is missing or zero, only rows whose entrydate is later than the date
            ' string built from the current time are returned.
            If Val(ConfigurationManager.AppSettings("OldAlerts") & "") = 0 Then
                sSqlStr = sSqlStr & " and entrydate > '" & Me.GetDateStringForSQL(Now, False) & "' "
            End If

            If sSqlStr <> "" Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Because AND binds tighter than OR, rows of types other than 33 and 34 pass
                    ' unconditionally. Types 33 and 34 need entrydate already passed and the
                    ' server time before the next-day bound.
                    sSqlStr = sSqlStr & " and  ( nvl(Alerttype,0) not in (33,34) OR  (Alerttype in (33,34) and sysdate > entrydate) and sysdate < '" & Me.GetDateStringForSQL(Now.AddDays(1), False) & "' ) "
                Else
                    sSqlStr = sSqlStr & " and  ( isnull(Alerttype,0) not in (33,34) OR  (Alerttype in (33,34) and getdate() > entrydate) and getdate() < '" & Me.GetDateStringForSQL(Now.AddDays(1), False) & "' ) "
                End If

                ' A customer number takes precedence over an account number; with both zero, rows
                ' for all customers are returned.
                If CustomerNumber <> 0 Then
                    sSqlStr = sSqlStr & " and customernumber = " & CustomerNumber
                ElseIf Acno <> 0 Then
                    sSqlStr = sSqlStr & " and acno = " & Acno
                End If
                If sSqlStr <> "" Then
                    dt = OpenDataTable(sSqlStr, TableName, True)
                    ' An empty result is returned as Nothing, so callers test for Nothing rather
                    ' than for zero rows.
                    If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                        Return Nothing
                    End If
                    Return dt
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingAlerts", gModuleName, True)
        Finally
            ' Clearing the local here does not affect the table already chosen by the Return
            ' statement.
            dt = Nothing
        End Try
    End Function

    Public Function UpdateSendStatus(ByVal iAuto As Integer) As Boolean
        Dim dt As DataTable
        Try
            dt = New DataTable
            UpdateSendStatus = False
            dt = GetRecord(iAuto, , dt)
            ' An unknown number counts as success.
            If dt.Rows.Count = 0 Then Return True
            ' The channel is chosen in order mobile, e-banking, email, so a row flagged for both
            ' mobile and email gets only smssentdate here. UpdateEmailSentDate sets the email date
            ' directly. A row with no flag set leaves the result False.
            If Not dt.Rows(0).IsNull("mobilealert") AndAlso dt.Rows(0).Item("mobilealert") = 1 Then
                dt.Rows(0).Item("smssentdate") = Now
                Return UpdateDataTable(dt, True)
            ElseIf Not (dt.Rows(0).IsNull("ebankingalert")) AndAlso CType(dt.Rows(0).Item("ebankingalert"), Boolean) Then
                ' A null count starts at 1; otherwise it goes up by one, which feeds the limit of
                ' three in GetPendingAlerts.
                If dt.Rows(0).IsNull("ebankingcount") Then
                    dt.Rows(0).Item("ebankingcount") = 1
                Else
                    dt.Rows(0).Item("ebankingcount") = dt.Rows(0).Item("ebankingcount") + 1
                End If
                Return UpdateDataTable(dt, True)
            ElseIf Not dt.Rows(0).IsNull("emailalert") AndAlso dt.Rows(0).Item("emailalert") = 1 Then
                dt.Rows(0).Item("emailsentdate") = Now
                Return UpdateDataTable(dt, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSendStatus", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Selects customers whose code is between pFromCustNo and pToCustNo, with optional account and
    ''' customer base type filters. It reads each customer's promo alert settings and queues one
    ''' Alerts row per customer that can still receive the message by SMS or email.
    ''' </summary>
    Public Function SendPromoSchemeMessage(ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, _
            ByVal pCustBaseType As Integer, ByVal pAcBaseType As Integer, ByVal pMessage As String, _
            ByVal pEntryDate As DateTime, ByVal pEntryNode As Integer, ByVal pOpr As Integer, ByVal pSendBy As Int16) As Boolean

        Dim DtCust As DataTable = Nothing
        Dim DToutputAlertTab As DataTable = Nothing
        Dim SQLQuery As New Text.StringBuilder

        Dim drAlert As DataRow
        Dim dr As DataRow

        SendPromoSchemeMessage = False

        Try
            SQLQuery.Append("SELECT c.code as CustId,")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' For each customer, takes one non-empty cell number with a positive provider that
                ' has a matching provider master row, together with that provider. Oracle uses
                ' rownum and other servers use Top 1.
                SQLQuery.Append(" (Select Cd.CellNo from CustCellDetails Cd, CellProviderMaster P where Cd.ProviderId = P.Code and Cd.CustId = c.Code and " & GetIsNullForSQL() & "(Cd.CellNo,'0')<>'0' and Cd.ProviderID>0 and rownum <=1 ) as CellNo, (Select Cd.ProviderID from CustCellDetails Cd, CellProviderMaster P where Cd.ProviderId = P.Code and Cd.CustId = c.code and " & GetIsNullForSQL() & "(Cd.CellNo,'0')<>'0' and Cd.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                SQLQuery.Append(" CellNo =(Select Top 1 Cd.CellNo from CustCellDetails Cd, CellProviderMaster P where Cd.ProviderId = P.Code and Cd.CustId = c.code and isnull(Cd.CellNo,'')<>'' and Cd.ProviderID > 0 ), " & _
                    " ProviderId =(Select Top 1 Cd.ProviderID from CustCellDetails Cd, CellProviderMaster P where Cd.ProviderId = P.Code and Cd.CustId = c.code and isnull(Cd.CellNo,'')<>'' and Cd.ProviderID > 0 ) ")
            End If
            ' Customer-level parameters (cp) and customer-type-level parameters (cap) for the
            ' promo alert code are left-joined, so either side may be null.
            SQLQuery.Append(",c.wapallowed,c.EmailAllowed,c.EmailID,cp.CustId as CustId1,cp.IsLive as IsLive1,cap.IsLive as IsLive2,cp.EmailAlert as EmailAlert1,cap.EmailAlert as EmailAlert2 " & _
                "FROM Customer C " & _
                " left outer join CustomerAlertParameters cp on c.Code=cp.CustId and cp.AlertCode=" & CInt(EnumClass.AlertType.PromoScheme) & _
                " left outer join CustTypeAlertParameters cap on c.BaseType=cap.CustomerBaseType and c.CustomerType=cap.CustomerType and cap.AlertCode=" & CInt(EnumClass.AlertType.PromoScheme) & _
                " WHERE ")

            ' Each optional filter ends in AND, so the customer code range always closes the WHERE
            ' clause.
            If pAcBaseType > 0 Then
                SQLQuery.Append(" c.CODE IN (SELECT CustomerNumber From Accounts WHERE BaseType=" & pAcBaseType & " AND STATUS=1 AND Authorised=0) AND ")
            End If

            If pCustBaseType > 0 Then
                SQLQuery.Append(" c.BaseType = " & pCustBaseType & " AND ")
            End If

            SQLQuery.Append(" c.CODE BETWEEN " & pFromCustNo & " AND " & pToCustNo)

            DtCust = OpenDataTable(SQLQuery.ToString, "CustCell", True)

            If Not DtCust Is Nothing AndAlso DtCust.Rows.Count > 0 Then

                With Me
                    DToutputAlertTab = .GetRecord(0)
                End With

                For Each dr In DtCust.Rows
                    ' Without a customer-level row, the type-level IsLive and EmailAlert values
                    ' are used instead.
                    If dr.IsNull("CustId1") Then
                        dr("isLive1") = dr("isLive2")
                    End If

                    If dr.IsNull("CustId1") Then
                        dr("EmailAlert1") = dr("EmailAlert2")
                    End If

                    ' Val of an empty or null value is 0, so customers with no live setting at
                    ' either level are skipped.
                    If Val(dr("isLive1").ToString) = 0 Then Continue For

                    ' Email is dropped when the address is blank, is just "@", or email is not
                    ' allowed for the customer.
                    If dr("EmailID").ToString.Trim.Length = 0 Or dr("EmailID").ToString.Trim = "@" Or Val(dr("EmailAllowed").ToString) = 0 Then
                        dr("EmailAlert1") = 0
                    End If

                    ' Mobile is dropped when there is no cell number (Val gives 0) or no provider.
                    If Val(dr("CellNo").ToString) = 0 OrElse Val(dr("ProviderId").ToString) = 0 Then
                        dr("wapallowed") = 0
                    End If

                    If Val(dr("wapallowed").ToString) <> 1 And Val(dr("EmailAlert1").ToString) <> 1 Then Continue For

                    drAlert = DToutputAlertTab.NewRow

                    drAlert.Item("AcNo") = 0
                    drAlert.Item("CustomerNumber") = dr("CustId")
                    drAlert.Item("MobileNumber") = dr("CellNo")
                    drAlert.Item("EntryDate") = pEntryDate
                    drAlert.Item("NodeID") = pEntryNode
                    drAlert.Item("UserId") = pOpr
                    drAlert.Item("Message") = pMessage

                    ' Duplicate check covers only rows added earlier in this run. Mobile is turned
                    ' off when an earlier row's number ends with this number's last 10 characters,
                    ' so a 12-digit and a 10-digit form of the same number count once.
                    If (Val(dr("wapallowed").ToString) = 1) AndAlso (DToutputAlertTab.Select("MobileNumber Like '%" & Right(dr("CellNo").ToString, 10) & "' ").Length = 0) Then
                        drAlert.Item("MobileAlert") = 1
                    Else
                        drAlert.Item("MobileAlert") = 0
                    End If

                    drAlert.Item("eBankingAlert") = 0

                    ' Email duplicates are exact matches against earlier rows; single quotes are
                    ' doubled so the address is valid in the Select filter.
                    If (Val(dr("EmailAlert1").ToString) = 1) AndAlso (DToutputAlertTab.Select("Email = '" & dr("EmailID").ToString.Replace("'", "''") & "' ").Length = 0) Then
                        drAlert.Item("Email") = dr("EmailID")
                        drAlert.Item("EmailAlert") = 1
                        drAlert.Item("EmailSubject") = "Promotional Message " & mvarBankShortName
                    Else
                        drAlert.Item("EmailAlert") = 0
                    End If

                    ' pSendBy 1 keeps only SMS and 2 keeps only email; any other value keeps both
                    ' channels.
                    If pSendBy = 1 Then
                        drAlert.Item("EmailAlert") = 0
                    End If

                    If pSendBy = 2 Then
                        drAlert.Item("MobileAlert") = 0
                    End If

                    ' A row left with neither channel is discarded before it is added.
                    If drAlert.Item("MobileAlert") = 0 And drAlert.Item("EmailAlert") = 0 Then Continue For

                    drAlert.Item("Priority") = 1
                    drAlert.Item("ProviderId") = dr("ProviderId")
                    drAlert.Item("AlertType") = Enums.EnumClass.AlertType.PromoScheme
                    DToutputAlertTab.Rows.Add(drAlert)
                Next

                ' Saved through InsertUpdateRecord, which numbers the rows, appends the short name
                ' suffix and sets EntryDate to now.
                Return InsertUpdateRecord(DToutputAlertTab)
            Else
                ' No matching customers returns True without writing anything.
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SendPromoSchemeMessage", gModuleName, True)
        Finally
            ' Both tables are cleared and disposed whether the save succeeded or threw.
            If (Not DtCust Is Nothing) Then
                DtCust.Clear()
                DtCust.Dispose()
                DtCust = Nothing
            End If
            If (Not DToutputAlertTab Is Nothing) Then
                DToutputAlertTab.Clear()
                DToutputAlertTab.Dispose()
                DToutputAlertTab = Nothing
            End If

        End Try

    End Function

    Public Function IsAlertAlreadySent(ByVal pDailyAuto As Integer, ByVal pTrnDate As Date) As Boolean
        Dim ReturnValue As Object
        Dim SqlStr As String
        Try
            ' Counts Alerts rows with this daily number whose EntryDate equals the date string for
            ' pTrnDate; any match means it was already queued.
            SqlStr = "select count(*) from Alerts where DailyAuto=" & pDailyAuto & " and EntryDate='" & Me.GetDateStringForSQL(pTrnDate, False) & "'"
            ReturnValue = ExecuteScalar(SqlStr, True)
            If IsDBNull(ReturnValue) OrElse ReturnValue = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAlertAlreadySent", gModuleName, True)
        End Try
    End Function

    Public Sub UpdateEmailSentDate(ByVal lngAuto As Long)
        Try
            Dim sSqlstr As String
            ' The sent time comes from the database server clock, not the application's clock.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sSqlstr = "update alerts set EmailSentDate =sysdate where Auto=" & lngAuto
            Else
                sSqlstr = "update alerts set EmailSentDate =GETDATE() where Auto=" & lngAuto
            End If
            ExecuteQuery(sSqlstr, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateEmailSentDate", gModuleName, True)
        End Try
    End Sub

End Class
