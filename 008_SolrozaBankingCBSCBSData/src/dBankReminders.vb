' Reads and maintains bank reminder rows and bank information messages by building SQL text, with
' separate SQL Server and Oracle forms where date and time syntax differs. Removal is soft: rows
' are updated to status 9, and each GetList query filters status 9 out. Id lists given to the
' removal methods pass through ToNumericList first, so only integers reach the IN clauses. Bank
' information removal also writes ChangeHistory rows through RecordChanges before the status
' update. Each public method wraps any exception through LANVOVEXError and rethrows it, so
' failures surface as exceptions rather than as a False result.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports System.Globalization
Public Class dBankReminders
    Inherits DataCommon

    ''' <summary>
    ''' Module name passed to the error wrapper in every Catch block so a failure names this class.
    ''' </summary>
    Private Const g_modName As String = "dBankReminders"

#Region "Reminders"
    ''' <summary>
    ''' Loads one BankReminders row by its Auto key, or runs the caller's own query text when sQuery
    ''' is supplied, and returns the result as a DataTable named BankReminders.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim pQuery As String
            ' With no query given, the dbHelper select text is filtered on Auto; for example,
            ' pAuto 42 appends " where Auto=42".
            If IsNothing(sQuery) Then
                pQuery = dbHelper.GetSelectQuery("BankReminders") + " where Auto=" & pAuto
            Else
                pQuery = sQuery
            End If
            Return OpenDataTable(pQuery, "BankReminders", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only the first row is examined: an Added row gets the next Auto number here before saving,
    ''' while any later rows are not numbered. An empty table throws on Rows(0), and the Catch block
    ''' wraps that exception.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0)("Auto") = GetNextAutoNo("BankReminders")
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns reminders active on the working date for one user as a UNION ALL of three reminder
    ''' types: type 3 rows whose userid is the user; type 2 rows whose branchcode matches the user's
    ''' branch through the users join; and type 1 rows with no levelid or a levelid equal to the
    ''' user's passinglevel.
    ''' </summary>
    Public Function GetListToDisplay(ByVal pUserID As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim sQuery As String
        Dim sCondition As String
        Try
            ' Shared date filter: BETWEEN is inclusive, so a reminder shows from its reminddate
            ' through its remindexpdate.
            sCondition = "'" & GetDateStringForSQL(pWorkingDate, False) & "' between b.reminddate and b.remindexpdate"
            ''------ 1.Own Code--Type- User 3
            sQuery = "select " & dbHelper.GetFieldNames("bankreminders", "b") & " from bankreminders b where b.remindertype=3 and b.userid=" & _
            pUserID & " and b.status<>9 and " & sCondition
            ''------ 2.Device Branch--Type- User 2
            sQuery = sQuery & " Union All " & _
            " select " & dbHelper.GetFieldNames("bankreminders", "b") & " from bankreminders b,users u where b.branchcode=u.branchcode and b.remindertype=2 and u.code=" & pUserID & _
                " and b.status<>9 and " & sCondition
            ''------ 3.Designated Branch--Type- User 1
            sQuery = sQuery & " Union All" & _
                     " select " & dbHelper.GetFieldNames("bankreminders", "b") & " from bankreminders b " & _
                     " where b.remindertype=1 and b.status<>9 and (b.levelid is null or b.levelid=(select passinglevel from users where code=" & pUserID & ")) and " & sCondition
            ' The ORDER BY applies to the whole union, and UNION ALL keeps duplicates, so a
            ' reminder matched by more than one branch appears once per match.
            sQuery = sQuery & " order by auto"
            Return OpenDataTable(sQuery, "ListToDisp", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToDisplay", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists live reminder batches as code/Descr pairs; DISTINCT applies to the batch id and
    ''' message together, so a batch whose rows carry different messages yields one row per message.
    ''' </summary>
    Public Function GetListForRemove(ByVal pOpr As Integer, ByVal pWorkingdate As Date) As DataTable
        Try
            Dim pQuery As String = "select distinct batchid as code,Message as Descr from BankReminders where status <> 9 and Batchid is not null"
            Return OpenDataTable(pQuery, "BankReminders", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForRemove", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Soft-removes every reminder in the listed batches by setting status 9 and stamping the
    ''' remover; the stored time joins the date of pRemoveDate with the current time of day.
    ''' </summary>
    Public Function RemoveReminders(ByVal pBatchidList As String, ByVal pRemoveOpr As Integer, ByVal pRemoveDate As Date, ByVal pRemoveNode As Integer, ByVal pRemoveIP As String) As Boolean
        Try
            ' Normalises the id list before it is placed in the IN clause; any piece that is not
            ' an integer throws ArgumentException before any SQL is built.
            pBatchidList = ToNumericList(pBatchidList)
            Dim sqlCommand As String
            ' The SQL Server literal uses the dd/MMM/yyyy pattern with en-US month abbreviations,
            ' so the month text does not depend on the thread culture.
            If DBType = DataBaseTypeEnum.SqlServer Then
                sqlCommand = "Update BankReminders set status=9, " & _
                "RemoveOpr=" & pRemoveOpr & " ,RemoveDateTime='" & pRemoveDate.ToString("dd/MMM/yyyy", New CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss") & "'  " & _
                ",RemoveNode=" & pRemoveNode & " ,RemoveIP='" & Replace(pRemoveIP, "'", "''") & "'  where Batchid in (" & pBatchidList & ") "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' The Oracle mask reads the joined text as day, abbreviated month, four-digit year
                ' and 24-hour time.
                sqlCommand = "Update BankReminders set status=9, " & _
                "RemoveOpr=" & pRemoveOpr & " ,RemoveDateTime=TO_dATE('" & GetDateStringForSQL(pRemoveDate, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','DD-MON-YYYY HH24:MI:SS')  " & _
                ",RemoveNode=" & pRemoveNode & " ,RemoveIP='" & Replace(pRemoveIP, "'", "''") & "'  where Batchid in (" & pBatchidList & ") "
            End If
            ' Runs with a 180-second timeout; True is returned only after the update executes.
            ExecuteQuery(sqlCommand, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveReminders", g_modName, True)
        End Try
    End Function

#End Region

#Region "BankInformation"
    ''' <summary>
    ''' Inserts a message with its display window and status 0, and returns its new key through
    ''' NewAuto. Quotes in the message and IP are doubled, and the N prefix makes the message a
    ''' Unicode literal.
    ''' </summary>
    Public Function CreateBankInformation(ByVal pIsLatestUpdate As Int16, ByVal pDisplayMessage As String, ByVal pStartDate As Date, _
                                          ByVal pEndDate As Date, ByVal pEntryDate As Date, ByVal pEntryOpr As Integer, _
                                          ByVal pEntryNode As Integer, ByVal pEntryIP As String, Optional ByRef NewAuto As Integer = 0) As Boolean
        Dim pAuto As Object = Nothing
        Try
            Dim sqlCmd As String
            If DBType = DataBaseTypeEnum.SqlServer Then
                sqlCmd = "Insert Into BankInformations (IsLatestUpdate,DisplayMessage,StartDate,EndDate, EntryDate,Entrytime,EntryOpr,EntryNode,EntryIP,Status)  " & _
                "Values (" & pIsLatestUpdate & ",N'" & Replace(pDisplayMessage, "'", "''") & "','" & GetDateStringForSQL(pStartDate, False) & "','" & GetDateStringForSQL(pEndDate, False) & "' " & _
                ",'" & GetDateStringForSQL(pEntryDate, False) & "',getdate() ," & pEntryOpr & ", " & pEntryNode & " , '" & Replace(pEntryIP, "'", "''") & "',0);select SCOPE_IDENTITY() "
                ' The batch ends with SELECT SCOPE_IDENTITY(), so the scalar returned is the
                ' identity of the row just inserted.
                pAuto = ExecuteScalar(sqlCmd, True)
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle takes the sequence value before inserting, so the same number is both
                ' stored in AutoNo and returned.
                pAuto = GetNextSequenceValue("Seq_BankInformations")
                sqlCmd = "Insert Into BankInformations (AutoNo,IsLatestUpdate,DisplayMessage,StartDate,EndDate, EntryDate,Entrytime,EntryOpr,EntryNode,EntryIP,Status)  " & _
                "Values (" & pAuto & "," & pIsLatestUpdate & ",N'" & Replace(pDisplayMessage, "'", "''") & "','" & GetDateStringForSQL(pStartDate, False) & "','" & GetDateStringForSQL(pEndDate, False) & "'" & _
                " ,'" & GetDateStringForSQL(pEntryDate, False) & "',sysdate" & _
                " ," & pEntryOpr & ", " & pEntryNode & " , '" & Replace(pEntryIP, "'", "''") & "',0) "
                ExecuteQuery(sqlCmd, True, 180)
            End If
            ' Concatenating "" turns Nothing into an empty string, so NewAuto becomes 0 when
            ' neither branch ran; otherwise Val converts the returned key to a number.
            NewAuto = Val(pAuto & "")
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateBankInformation", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists live bank information rows with the entering operator's alphacode; the inner join to
    ''' users drops rows whose EntryOpr has no users record.
    ''' </summary>
    Public Function GetListToRemoveBankInformation() As DataTable
        Try
            Dim pQuery As String
            pQuery = "select b.AutoNo,b.IsLatestUpdate,b.DisplayMessage,b.StartDate,b.EndDate,b.EntryDate,b.Entrytime," & _
            "b.EntryOpr,b.EntryNode,b.EntryIP,u.alphacode as OprAlpha  from BankInformations b, users u where b.EntryOpr=u.code " & _
            "and b.status<>9 "
            Return OpenDataTable(pQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToRemoveBankInformation", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Order: normalise the list, write the ChangeHistory rows in their own ExecuteQuery call, then
    ''' run the status update for the same ids.
    ''' </summary>
    Public Function RemoveRemoveBankInformation(ByVal pAutoNoList As String, ByVal pRemoveOpr As Integer, ByVal pRemoveDate As Date, ByVal pRemoveNode As Integer, ByVal pRemoveIP As String) As Boolean
        Try
            pAutoNoList = ToNumericList(pAutoNoList)
            RecordChanges(pAutoNoList, pRemoveOpr, pRemoveDate, pRemoveNode, pRemoveIP)
            Dim sqlCommand As String
            If DBType = DataBaseTypeEnum.SqlServer Then
                sqlCommand = "Update BankInformations set status=9, " & _
                "RemoveDate='" & GetDateStringForSQL(pRemoveDate, False) & "'  ,RemoveTime=getdate() ,RemoveOpr=" & pRemoveOpr & ", " & _
                "RemoveNode=" & pRemoveNode & " ,RemoveIP='" & Replace(pRemoveIP, "'", "''") & "'  where AutoNo in (" & pAutoNoList & ") "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Differs from the SQL Server text only in using sysdate for RemoveTime.
                sqlCommand = "Update BankInformations set status=9, " & _
                 "RemoveDate='" & GetDateStringForSQL(pRemoveDate, False) & "'  ,RemoveTime=sysdate ,RemoveOpr=" & pRemoveOpr & ", " & _
                 "RemoveNode=" & pRemoveNode & " ,RemoveIP='" & Replace(pRemoveIP, "'", "''") & "'  where AutoNo in (" & pAutoNoList & ") "
            End If

            ExecuteQuery(sqlCommand, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveRemoveBankInformation", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns live messages whose StartDate to EndDate window includes the working date, inclusive
    ''' at both ends, in ascending AutoNo order.
    ''' </summary>
    Public Function GetListOfBankInformation(ByVal pWorkingDate As DateTime) As DataTable
        Try
            Dim sqlCmd As String = "select AutoNo,IsLatestUpdate,DisplayMessage from BankInformations b where b.status<>9 " & _
            "and '" & GetDateStringForSQL(pWorkingDate, False) & "' between b.StartDate and b.EndDate order by AutoNo"
            Return OpenDataTable(sqlCmd, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfBankInformation", g_modName, True)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Finds whether the customer's EmpID belongs to a user with StmtViewAlert 1 whose Indicator,
    ''' with null read as 0, is not 9 or 99. Only the first row counts. True is returned, and the
    ''' ByRef arguments are filled, only when that row's employee id is neither blank nor "0";
    ''' otherwise they keep their incoming values and the result is False.
    ''' </summary>
    Public Function CheckEmployeeAlertActive(ByVal pCustNo As Long, ByRef pEmpId As String, ByRef pUserId As Integer) As Boolean
        Dim sqlClass As New Text.StringBuilder
        Dim dt As DataTable = Nothing
        Dim IsEmployeeAlert As Boolean
        Try
            With sqlClass
                .Append("Select u.EmployeeId,u.code from Customer c, Users u where c.code=" & pCustNo & " and c.EmpID=u.EmployeeId " &
                        "and u.StmtViewAlert = 1 " &
                        "and " & GetIsNullForSQL() & "(u.Indicator,0) not in (9,99) ")
                dt = OpenDataTable(.ToString, "", True)
                If dt.Rows.Count > 0 Then
                    ' And, not AndAlso, so both trimmed comparisons are evaluated.
                    If dt.Rows(0)("EmployeeId").ToString().Trim <> "" And dt.Rows(0)("EmployeeId").ToString().Trim <> "0" Then
                        pEmpId = dt.Rows(0)("EmployeeId").ToString().Trim
                        pUserId = dt.Rows(0)("code")
                        IsEmployeeAlert = True
                    End If
                End If
            End With
            Return IsEmployeeAlert
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckEmployeeAlertActive", g_modName, True)
        Finally
            ' Runs on both the success path and the error path; the return value is already
            ' computed, so clearing the table does not affect it.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            sqlClass.Remove(0, sqlClass.Length)
            sqlClass.Length = 0
            sqlClass = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Splits on commas, parses each trimmed piece as a Long in invariant culture, and rejoins the
    ''' values. For example, " 12, 007" becomes "12,7". Nothing or an empty string leaves one empty
    ''' piece, which fails to parse and throws.
    ''' </summary>
    Private Function ToNumericList(ByVal pList As String) As String
        Dim result As New StringBuilder
        For Each part As String In Split(pList & "", ",")
            Dim value As Long
            If Not Long.TryParse(part.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid identifier list.")
            End If
            If result.Length > 0 Then result.Append(",")
            result.Append(value.ToString(CultureInfo.InvariantCulture))
        Next
        Return result.ToString()
    End Function
    ''' <summary>
    ''' Builds one semicolon-joined command that inserts five ChangeHistory rows for each id, one
    ''' for each column named in its description text. Each id is written to both Acno and
    ''' FirstCode.
    ''' </summary>
    Private Sub RecordChanges(ByVal pAutoNoList As String, ByVal pRemoveOpr As Integer, ByVal RemoveDate As DateTime, ByVal pRemoveNode As Integer, ByVal pRemoveIP As String)
        Dim sqlCmd As New Text.StringBuilder
        Dim currentDate As String = ""
        Dim vBatchId As Integer

        Try
            ' Picks the database's current-timestamp expression, which is embedded in every insert
            ' as corrsysdate.
            Select Case DBType
                Case DataBaseTypeEnum.Oracle
                    currentDate = "(select sysdate from dual)"
                Case DataBaseTypeEnum.SqlServer
                    currentDate = "getdate()"
            End Select

            ' One batch number is drawn for the whole call, so all rows written here share a
            ' BatchId.
            vBatchId = (New dRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            Dim autoNoArray As String() = Split(pAutoNoList, ",")
            Dim i As Int16
            ' For example, the list "12,7" produces ten inserts.
            For i = 0 To autoNoArray.Length - 1
                sqlCmd.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, Corrdate, Operator, Supervisor, Authorised, FirstCode,secondcode, Node,corrsysdate,depositnumber)")
                ' Only the status row carries an old value ('0' to '9'); the other four rows leave
                ' the old value empty and store the new value.
                sqlCmd.Append("values (" & "9999" & "," & vBatchId & "," & "612" & ",10,'0','Old Value Status ','9','New Value Status 9'," & autoNoArray(i) & ",'" & GetDateStringForSQL(RemoveDate, False) & "'," & pRemoveOpr & "," & pRemoveOpr & ",0," & autoNoArray(i) & ",0," & pRemoveNode & "," & currentDate & ",0 )")
                sqlCmd.Append(";")
                sqlCmd.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, Corrdate, Operator, Supervisor, Authorised, FirstCode,secondcode, Node,corrsysdate,depositnumber)")
                sqlCmd.Append("values (" & "9999" & "," & vBatchId & "," & "612" & ",11,'','Old Value RemoveDate ','" & GetDateStringForSQL(RemoveDate, False) & "','New Value RemoveDate " & GetDateStringForSQL(RemoveDate, False) & "'," & autoNoArray(i) & ",'" & GetDateStringForSQL(RemoveDate, False) & "'," & pRemoveOpr & "," & pRemoveOpr & ",0," & autoNoArray(i) & ",0," & pRemoveNode & "," & currentDate & ",0 )")
                sqlCmd.Append(";")
                sqlCmd.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, Corrdate, Operator, Supervisor, Authorised, FirstCode,secondcode, Node,corrsysdate,depositnumber)")
                sqlCmd.Append("values (" & "9999" & "," & vBatchId & "," & "612" & ",13,'','Old Value RemoveOpr','" & pRemoveOpr & "','New Value RemoveOpr " & pRemoveOpr & "'," & autoNoArray(i) & ",'" & GetDateStringForSQL(RemoveDate, False) & "'," & pRemoveOpr & "," & pRemoveOpr & ",0," & autoNoArray(i) & ",0," & pRemoveNode & "," & currentDate & ",0 )")
                sqlCmd.Append(";")
                sqlCmd.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, Corrdate, Operator, Supervisor, Authorised, FirstCode,secondcode, Node,corrsysdate,depositnumber)")
                sqlCmd.Append("values (" & "9999" & "," & vBatchId & "," & "612" & ",14,'','Old Value RemoveNode','" & pRemoveNode & "','New Value RemoveNode " & pRemoveNode & "'," & autoNoArray(i) & ",'" & GetDateStringForSQL(RemoveDate, False) & "'," & pRemoveOpr & "," & pRemoveOpr & ",0," & autoNoArray(i) & ",0," & pRemoveNode & "," & currentDate & ",0 )")
                sqlCmd.Append(";")
                sqlCmd.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, Corrdate, Operator, Supervisor, Authorised, FirstCode,secondcode, Node,corrsysdate,depositnumber)")
                sqlCmd.Append("values (" & "9999" & "," & vBatchId & "," & "612" & ",15,'','Old Value RemoveIP','" & Replace(pRemoveIP, "'", "''") & "','New Value RemoveIP " & Replace(pRemoveIP, "'", "''") & "'," & autoNoArray(i) & ",'" & GetDateStringForSQL(RemoveDate, False) & "'," & pRemoveOpr & "," & pRemoveOpr & ",0," & autoNoArray(i) & ",0," & pRemoveNode & "," & currentDate & ",0 )")
                sqlCmd.Append(";")
            Next
            ' The whole set of inserts is sent in a single call with a 180-second timeout.
            ExecuteQuery(sqlCmd.ToString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName, True)
        End Try
    End Sub
End Class
