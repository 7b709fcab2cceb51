' Saves access-log rows, runs screened operator SELECT or UPDATE statements with an audit row in
' SQLQueryLog, and records silent interest waivers before adjusting AccountMaster. The constructor
' fixes the access-log table name once, and InsertUpdateRecord writes to it. AddQueryToLog returns
' False with a reason in ErrorStr for rejected input or soft failures, and throws a wrapped
' exception for anything else. On Oracle, the Auto keys come from named sequences before insert;
' on other databases the SQLQueryLog and history inserts do not set Auto.
Imports System.Data.Common
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Public Class dAccessLog
Inherits DataCommon
Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccessLog"
    ''' <summary>
    ''' Set only in the constructor, so every InsertUpdateRecord call on one instance targets the
    ''' same table.
    ''' </summary>
    Private ReadOnly TableName As String
    ''' <summary>
    ''' Holds the last reason AddQueryToLog returned False; nothing here clears it between calls, so
    ''' read it only after a False result.
    ''' </summary>
    Private mvarErrorStr As String
    ReadOnly Property ErrorStr() As String
        Get
            Return mvarErrorStr
        End Get
    End Property
    Sub New(ByVal pTrnDate As Date)
        ' A Date compared to Nothing matches the default date value, so an unset date selects the
        ' plain Accesslog table instead of a monthly one.
        If pTrnDate = Nothing Then
            TableName = "Accesslog"
        Else
            TableName = GetTableName(pTrnDate)
        End If
    End Sub

    ''' <summary>
    ''' Saves the added or changed rows of dt to the table chosen in the constructor, retrying when
    ''' the database reports a primary key violation.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable, ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        ' Retry counter: a key violation is retried while i is below 5, so there are at most six
        ' attempts before the error is rethrown.
        Dim i As Short
        Dim retVal As Boolean
        Dim sSQL As String
        Dim dr As DataRow

        'Retry the save if we get a key violation
        Do
            Try
                ' The column list comes from the base AccessLog layout even when TableName is a
                ' monthly table, so monthly tables must share those columns.
                sSQL = "SELECT " & dbHelper.GetFieldNames("AccessLog") & " FROM " & TableName

                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' On Oracle, new rows get their Auto key from the table's own sequence; a
                    ' retry repeats this, so each attempt uses fresh keys.
                    For Each dr In dt.Rows
                        If dr.RowState = DataRowState.Added Then
                            dr("Auto") = GetNextSequenceValue("SEQ_" & TableName)
                        End If
                    Next

                    retVal = UpdateDataTable(dt, sSQL, False)
                Else
                    retVal = UpdateDataTableForAccessLog(dt, sSQL, False)
                End If
                Exit Do
            Catch ex As Exception
                ' Only a primary key violation is retried; any other error, or a sixth key
                ' violation, is wrapped and thrown.
                If InStr(ex.Message.ToUpper, "VIOLATION OF PRIMARY KEY") > 0 And i < 5 Then
                    i = i + 1
                    Continue Do
                End If
                Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
            End Try
        Loop
        Return retVal
    End Function

    Private Function GetTableName(ByVal pTrnDate As Date) As String
        ' Appends GetMonthName's result for the month and then the four-digit year, with no
        ' separator, to the word AccessLog.
        Return "AccessLog" & GetMonthName(pTrnDate.Month, True) & pTrnDate.Year
    End Function
    ''' <summary>
    ''' pQueryType 1 runs pSelectQuery and returns its rows in pRS; 0 builds an UPDATE from
    ''' pTableName, pSetOptions and pWhereCon. Any other value builds nothing and ends with False,
    ''' leaving ErrorStr unchanged.
    ''' </summary>
    Public Function AddQueryToLog(ByVal blnRun As Boolean, ByRef pRows As Long, ByVal pWorkingdate As DateTime, ByVal pTableName As String, ByVal pSetOptions As String, ByVal pWhereCon As String, ByVal pOpr1 As Integer, ByVal pOpr2 As Integer, ByVal pEntryNode As Integer, ByVal pClientIP As String, ByVal pMacAuto As Integer, ByVal pAppServerName As String, ByVal pQueryType As Int16, ByVal pSelectQuery As String, ByRef pRS As DataTable) As Boolean

        Dim theTrans As DbTransaction = Nothing
        Dim inTrans As Boolean
        Dim MySql As New StringBuilder
        Dim RunSql As String
        Dim RunCn As DbConnection = Nothing
        Dim RunCmd As DbCommand
        Dim LogAuto As Integer
        Dim theRowsCount As Object
        Try

            If pQueryType = 1 Then
                If String.Concat(pSelectQuery, "").Trim() = "" Then
                    mvarErrorStr = "Select Query can not be Blank"
                    Return False
                End If
                ' The upper-cased copy is used only for the checks below; the query actually run
                ' is the original pSelectQuery.
                MySql.Append(pSelectQuery.ToString.ToUpper)
            ElseIf pQueryType = 0 Then

                If String.Concat(pTableName, "").Trim() = "" Then
                    mvarErrorStr = "Table Name can not be Blank"
                    Return False
                End If
                If String.Concat(pSetOptions, "").Trim() = "" Then
                    mvarErrorStr = "Set Oprations can not be Blank"
                    Return False
                End If
                If String.Concat(pWhereCon, "").Trim() = "" Then
                    mvarErrorStr = "Condition Set can not be Blank"
                    Return False
                End If
                MySql.Append("UPDATE " & pTableName & " ")
                MySql.Append("SET " & pSetOptions & " ")
                MySql.Append("WHERE " & pWhereCon)
            End If

            ' The checks match plain substrings, so a column or value merely containing a listed
            ' word, such as CREATEDON, is rejected too.
            If MySql.ToString.Contains(";") Then
                mvarErrorStr = "Invalid Character ';' in Query"
                Return False
            End If

            If MySql.ToString.ToUpper.Contains("SQLQUERYLOG") Then
                mvarErrorStr = "SQLQueryLog Table can not be used in Query."
                Return False
            End If

            If MySql.ToString.ToUpper.Contains("DROP") OrElse _
               MySql.ToString.ToUpper.Contains("TRUNCATE") OrElse _
               MySql.ToString.ToUpper.Contains("DELETE ") OrElse _
               MySql.ToString.ToUpper.Contains("ALTER") OrElse _
               MySql.ToString.ToUpper.Contains("CREATE") OrElse _
               MySql.ToString.ToUpper.Contains("SP_") OrElse _
               MySql.ToString.Contains("@@") OrElse _
               MySql.ToString.Contains(";") OrElse _
               MySql.ToString.ToUpper.Contains("SHUTDOWN") OrElse _
                MySql.ToString.ToUpper.Contains("EXEC ") OrElse _
                MySql.ToString.ToUpper.Contains("EXECUTE ") Then

                ' The same keyword list serves both modes; only the message differs.
                If pQueryType = 1 Then
                    mvarErrorStr = "Only Select opration is Allowed"
                ElseIf pQueryType = 0 Then
                    mvarErrorStr = "Only Update opration is Allowed"
                End If
                Return False
            End If

            ' In SELECT mode, an UPDATE at the start or as a separate word anywhere is refused; in
            ' UPDATE mode it passes.
            If MySql.ToString.StartsWith("UPDATE ") OrElse MySql.ToString.Contains(" UPDATE ") Then
                If pQueryType = 1 Then
                    mvarErrorStr = "Only Select opration is Allowed"
                    Return False
                End If
            End If

            If pQueryType = 1 Then
                Try
                    pRS = OpenDataTable(pSelectQuery, "", True)
                    If pRS IsNot Nothing Then
                        ' pRows reports how many rows the SELECT returned, and this count is also
                        ' written to the log row.
                        pRows = pRS.Rows.Count
                    End If
                Catch ex As Exception
                    mvarErrorStr = "Error in Select Qyert |" & ex.Message.ToString
                    Return False
                End Try

                ' The select is logged with an empty TableName; on Oracle, Entrytime is built with
                ' to_date from the date and time strings, elsewhere it is sent as a dd/MMM/yyyy
                ' HH:mm:ss literal.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    LogAuto = GetNextSequenceValue("SEQ_SQLQUERYLOG")
                    MySql.Length = 0
                    MySql.Append("Insert Into SQLQueryLog (Auto,TableName,Query,WorkingDate,Entrytime,OpratorOne,OpratorTwo,EntryNode,ClientIP,MacAuto,AppServerName,RowsAffected,QueryType) Values (" & LogAuto & ",'','" & pSelectQuery.Trim.Replace("'", "''") & "','" & GetDateStringForSQL(pWorkingdate, False) & "',  to_date('" & GetDateStringForSQL(Now, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "', 'DD-MON-YYYY HH24:MI:SS')," & pOpr1 & "," & pOpr2 & "," & pEntryNode & ",'" & pClientIP.Replace("'", "''") & "',  " & pMacAuto & ",'" & pAppServerName.Replace("'", "''") & "'," & pRows & "," & CInt(pQueryType) & ")")
                Else
                    MySql.Length = 0
                    MySql.Append("Insert Into SQLQueryLog (TableName,Query,WorkingDate,Entrytime,OpratorOne,OpratorTwo,EntryNode,ClientIP,MacAuto,AppServerName,RowsAffected,QueryType) Values ('','" & pSelectQuery.Trim.Replace("'", "''") & "','" & GetDateStringForSQL(pWorkingdate, False) & "',  '" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & pOpr1 & "," & pOpr2 & "," & pEntryNode & ",'" & pClientIP.Replace("'", "''") & "',  " & pMacAuto & ",'" & pAppServerName.Replace("'", "''") & "'," & pRows & "," & CInt(pQueryType) & ")")
                End If

                ExecuteQuery(MySql.ToString(), True, 180)
                Return True

            ElseIf pQueryType = 0 Then


                ' When blnRun is False, the update is only previewed: pRows gets the count of rows
                ' the WHERE condition matches, and nothing is changed or logged.
                If blnRun = False Then
                    Try
                        theRowsCount = ExecuteScalar("Select Count(*) From " & pTableName & " Where " & pWhereCon, True)
                    Catch ex As Exception
                        mvarErrorStr = "Error in Condition Set |" & ex.Message.ToString
                        Return False
                    End Try
                    ' If the count comes back as DBNull, the preview does not return here and
                    ' execution goes on to run the update.
                    If Not IsDBNull(theRowsCount) Then
                        Long.TryParse(CStr(theRowsCount), pRows)
                        Return True
                    End If
                End If


                ' The update and its log insert share this connection and transaction, so either
                ' both are committed or neither is.
                RunCn = cnOpenSP()
                If RunCn.State <> ConnectionState.Open Then
                    mvarErrorStr = "Error while opening connection"
                    Return False
                End If
                theTrans = RunCn.BeginTransaction
                inTrans = True
                RunCmd = RunCn.CreateCommand()
                RunCmd.Transaction = theTrans

                RunCmd.CommandType = CommandType.Text

                RunCmd.CommandText = MySql.ToString
                RunSql = MySql.ToString
                Try
                    ' pRows becomes the number of rows the UPDATE changed, which is then stored as
                    ' RowsAffected.
                    pRows = RunCmd.ExecuteNonQuery
                Catch ex As Exception
                    ' An execution error is reported through ErrorStr, not thrown, after the
                    ' rollback.
                    theTrans.Rollback()
                    inTrans = False
                    mvarErrorStr = "Error in Execution of Query |" & ex.Message.ToString
                    Return False
                End Try

                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    LogAuto = GetNextSequenceValue("SEQ_SQLQUERYLOG")
                    MySql.Length = 0
                    MySql.Append("Insert Into SQLQueryLog (Auto,TableName,Query,WorkingDate,Entrytime,OpratorOne,OpratorTwo,EntryNode,ClientIP,MacAuto,AppServerName,RowsAffected,QueryType) Values (" & LogAuto & ",'" & pTableName.Trim & "','" & RunSql.Trim.Replace("'", "''") & "','" & GetDateStringForSQL(pWorkingdate, False) & "', '" & GetDateStringForSQL(Now, False) & "'," & pOpr1 & "," & pOpr2 & "," & pEntryNode & ",'" & pClientIP.Replace("'", "''") & "',  " & pMacAuto & ",'" & pAppServerName.Replace("'", "''") & "'," & pRows & "," & CInt(pQueryType) & ")")
                Else
                    MySql.Length = 0
                    MySql.Append("Insert Into SQLQueryLog (TableName,Query,WorkingDate,Entrytime,OpratorOne,OpratorTwo,EntryNode,ClientIP,MacAuto,AppServerName,RowsAffected,QueryType) Values ('" & pTableName.Trim & "','" & RunSql.Trim.Replace("'", "''") & "','" & GetDateStringForSQL(pWorkingdate, False) & "',  '" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & pOpr1 & "," & pOpr2 & "," & pEntryNode & ",'" & pClientIP.Replace("'", "''") & "',  " & pMacAuto & ",'" & pAppServerName.Replace("'", "''") & "'," & pRows & "," & CInt(pQueryType) & ")")
                End If

                ' If this log insert fails, the outer Catch sees inTrans still True and rolls back
                ' the update as well.
                RunCmd.CommandText = MySql.ToString
                RunCmd.ExecuteNonQuery()
                theTrans.Commit()
                inTrans = False
                Return True

            End If


        Catch ex As Exception
            pRS = Nothing
            If inTrans Then
                theTrans.Rollback()
            End If
            Throw LANVOVEXError(ex, "AddQueryToLog", gModuleName, True)
        Finally
            ' Runs on every exit path, including early returns, so the connection opened by
            ' cnOpenSP is closed whenever it is still open.
            RunCmd = Nothing
            If Not IsNothing(RunCn) Then
                If RunCn.State = ConnectionState.Open Then
                    RunCn.Close()
                End If
            End If
            RunCn = Nothing
            If MySql IsNot Nothing Then
                MySql.Length = 0
                MySql = Nothing
            End If
            theTrans = Nothing
            theRowsCount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one SilentInterestWaiveHistory row with the waived amounts and caller details, then
    ''' clears or reduces the account's interest in AccountMaster.
    ''' </summary>
    Public Function SilentInterestWaive(ByVal pAcNo As Long, ByVal pInterestInd7 As Decimal, ByVal pPenalInterestInd7 As Decimal, ByVal pDrInterestApplDate As Date, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pEntryNode As Integer, ByVal pClientIP As String, ByVal pMacAuto As Integer, ByVal pAppServerName As String) As Boolean
        Dim MySql As New StringBuilder
        Dim dr As DataRow
        Dim dt As DataTable = Nothing
        Try
            ' The condition 1=2 returns no rows, giving an empty table with the history columns to
            ' which one new row is added.
            MySql.Append("Select Auto,AcNo,InterestInd7,PenalInterestInd7,DrInterestApplDate,WorkingDate,Entrytime,Opr,EntryNode,ClientIP,MacAuto,AppServerName  From SilentInterestWaiveHistory where 1=2")
            dt = OpenDataTable(MySql.ToString(), "SilentInterestWaiveHistory", True)
            dr = dt.NewRow
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                dr("Auto") = GetNextSequenceValue("SEQ_SilentInterestWaiveHistory")
            End If
            dr("AcNo") = pAcNo
            dr("InterestInd7") = pInterestInd7
            dr("PenalInterestInd7") = pPenalInterestInd7
            dr("DrInterestApplDate") = GetDateForDB(pDrInterestApplDate)
            dr("WorkingDate") = GetDateForDB(pWorkingDate)
            dr("Entrytime") = Now()
            dr("Opr") = pOpr
            dr("EntryNode") = pEntryNode
            dr("ClientIP") = String.Concat(pClientIP, "").Trim()
            ' MacAuto is stored as the text form of the integer.
            dr("MacAuto") = String.Concat(CStr(pMacAuto), "").Trim()
            dr("AppServerName") = String.Concat(pAppServerName, "").Trim()
            dt.Rows.Add(dr)
            ' The history row is saved before AccountMaster is changed; if the later update
            ' throws, the history row already written is left in place.
            UpdateDataTable(dt)

            ' For bank nature 9, only the penal amount is subtracted, for example 120.50 minus
            ' 20.50 leaves 100.00, and InterestInd7 and DrInterestApplDate stay as they are.
            If getBankNature() = 9 Then
                MySql.Length = 0
                MySql.Append("Update AccountMaster set  PenalInterestInd7= PenalInterestInd7 - " & pPenalInterestInd7 & "  where AcNo=" & pAcNo)
            Else
                MySql.Length = 0
                ' For every other bank nature, both interest amounts are zeroed regardless of the
                ' amounts passed, and DrInterestApplDate moves to the working date.
                MySql.Append("Update AccountMaster set InterestInd7=0, PenalInterestInd7=0,DrInterestApplDate='" & GetDateStringForSQL(pWorkingDate, False) & "' where AcNo=" & pAcNo)
            End If
            ExecuteQuery(MySql.ToString(), True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SilentInterestWaive", gModuleName, True)
        Finally
            If MySql IsNot Nothing Then
                MySql.Length = 0
                MySql = Nothing
            End If
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            dr = Nothing
        End Try
    End Function
    
End Class
