' Builds SQL text for bank master records, pending teller cash hand-overs, an application error
' log and a balance-enquiry photo/signature access log, and runs it through helpers inherited from
' DataCommon. Where Oracle and the other database differ in string concatenation, cast length or
' date functions, a method branches on DBType and emits the matching dialect. Read methods return
' DataTables. Write methods either push a caller's DataTable changes or run one insert or delete
' statement. Most failures are rethrown through LANVOVEXError with the method name and
' gModuleName, while both error-log writers discard their own exceptions.
Imports Solroza.Banking.CBS.CBSData.basGen
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Configuration



Public Class dBankMaster : Inherits DataCommon

    ''' <summary>
    ''' Serves as the table for GetSelectQuery and GetNextCodeNo and as the name given to each
    ''' returned DataTable.
    ''' </summary>
    Private Const TableName As String = "BankMaster"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBankMaster"
    
    ''' <summary>
    ''' sQuery is ByRef, so when it is blank the generated default is written back to the caller.
    ''' With BankCode 7 the query ends in " where code = 7". A non-blank query runs unchanged and
    ''' BankCode is ignored.
    ''' </summary>
    Public Function GetRecord(ByRef BankCode As Int32, Optional ByRef sQuery As String = "") As DataTable

        Try
            If sQuery.Trim = "" Then sQuery = GetSelectQuery(TableName) & " where code = " & BankCode
            GetRecord = OpenDataTable(sQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' One starting code is fetched and then incremented per added row. If GetNextCodeNo
            ' gives 50 and three rows are Added, they get 50, 51 and 52. Modified and deleted rows
            ' keep their codes. Codes are set before UpdateDataTable so new rows are saved with
            ' them.
            Dim intAutoNo As Integer = GetNextCodeNo(TableName)
            For Each row As DataRow In dt.Rows

                If row.RowState = DataRowState.Added Then
                    row("Code") = intAutoNo
                    intAutoNo += 1
                End If
            Next
            ' The Boolean result is whatever UpdateDataTable reports.
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByRef intListOpt As myListOptions) As DataTable

        Try
            Dim vFields As String

            ' Code_Only selects just Code. ListCodeAndDescription selects Code and BankName and
            ' sorts by BankName. Any other option selects every column sorted by Code.
            If intListOpt = myListOptions.Code_Only Then
                vFields = "Code"

            ElseIf intListOpt = myListOptions.ListCodeAndDescription Then
                vFields = "Code,BankName"
            Else
                vFields = "*"
            End If

            Dim sSQL As String = "Select " & vFields & " From BankMaster"

            If intListOpt = myListOptions.ListCodeAndDescription Then
                sSQL = sSQL & " Order By BankName"
            Else
                sSQL = sSQL & " Order By Code"
            End If

            GetList = OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' intListOpt is not read, so every call returns the same three columns with no ORDER BY.
    ''' </summary>
    Public Function GetListForBills(ByRef intListOpt As myListOptions) As DataTable

        Try

            Dim strSQL As String

            strSQL = " Select code,bankname,branchname from bankmaster "

            GetListForBills = OpenDataTable(strSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBills", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns unauthorised option-13 rows for one date and branch that TellerNo sent to a nonzero
    ''' receiving teller. The first two columns are display text in the form number-alphacode
    ''' (name). Teller 12 with alphacode AB and name Teller appears as "12-AB (Teller)". Raw
    ''' ToCashierNo and CashierNumber follow these columns.
    ''' </summary>
    Public Function GetTellerCashRecAck(ByVal TellerNo As Int32, ByVal vTrnDate As Date, ByVal iBranchId As Integer) As DataTable
        Dim strQuery As String = ""
        Try
            ' Oracle joins text with || and needs a length on varchar. The other branch uses + and
            ' an unsized varchar.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strQuery = "select cast(CT.CashierNumber as varchar(20)) || '-' || U1.Alphacode || ' (' || U1.Name || ')' CashierNumber,cast(CT.ToCashierNo as varchar(20)) || '-' || U2.Alphacode || ' (' || U2.Name || ')' ToCashierNo,"
            Else
                strQuery = "select cast(CT.CashierNumber as varchar) + '-' + U1.Alphacode+' ('+U1.Name +')' CashierNumber,cast(CT.ToCashierNo as varchar) + '-' + U2.Alphacode+' ('+U2.Name +')' ToCashierNo,"
            End If

            ' The null wrapper from GetIsNullForSQL maps a null ToCashierNo to 0, so rows with no
            ' receiving teller are excluded.
            strQuery = strQuery & "ToCashierNo,CashierNumber,CT.CurrencyCode,Amount,C10000,C5000,C2000,C1000,C500,C200,C100,C50,C25,C20,C10,C5,C2,C1,Coins,CT.Branchcode,CT.trndate,CT.DailyAuto,CT.Auto CashierAuto from cashiertransactions CT,users U1,users U2  where CT.CashierNumber = U1.Code and CT.ToCashierNo = U2.Code and  CT.trndate='" & GetDateStringForSQL(vTrnDate) & "' and CT.branchcode=" & iBranchId & " and CT.OptionId =13  and CT.authorised=0 and CT.CashierNumber = " & TellerNo & " and " & GetIsNullForSQL() & "(CT.ToCashierNo,0) <> 0 "

            GetTellerCashRecAck = OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerCashRecAck", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same columns and filters as GetTellerCashRecAck, but keeps transfers where TellerNo
    ''' is neither the sender nor the receiver.
    ''' </summary>
    Public Function GetTellertoTellerCashRecAck(ByVal TellerNo As Int32, ByVal vTrnDate As Date, ByVal iBranchId As Integer) As DataTable
        Dim strQuery As String = ""
        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                strQuery = "select cast(CT.CashierNumber as varchar(20)) || '-' || U1.Alphacode || ' (' || U1.Name || ')' CashierNumber,cast(CT.ToCashierNo as varchar(20)) || '-' || U2.Alphacode || ' (' || U2.Name || ')' ToCashierNo,"
            Else
                strQuery = "select cast(CT.CashierNumber as varchar) + '-' + U1.Alphacode+' ('+U1.Name +')' CashierNumber,cast(CT.ToCashierNo as varchar) + '-' + U2.Alphacode+' ('+U2.Name +')' ToCashierNo,"
            End If

            ' The two "<> TellerNo" tests drop rows sent by or sent to this teller. A null
            ' ToCashierNo counts as 0 and is also dropped.
            strQuery = strQuery & "ToCashierNo,CashierNumber,CT.CurrencyCode,Amount,C10000,C5000,C2000,C1000,C500,C200,C100,C50,C25,C20,C10,C5,C2,C1,Coins,CT.Branchcode,CT.trndate,CT.DailyAuto,CT.Auto CashierAuto from cashiertransactions CT,users U1,users U2  where CT.CashierNumber = U1.Code and CT.ToCashierNo = U2.Code and  CT.trndate='" & GetDateStringForSQL(vTrnDate) & "' and CT.branchcode=" & iBranchId & " and CT.OptionId =13  and CT.authorised=0 and CT.CashierNumber <> " & TellerNo & " and " & GetIsNullForSQL() & "(CT.ToCashierNo,0) <> 0  and " & GetIsNullForSQL() & "(CT.ToCashierNo,0) <> " & TellerNo

            GetTellertoTellerCashRecAck = OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellertoTellerCashRecAck", gModuleName)
        End Try
    End Function

    Public Function SaveErrorLogToData(ByVal intBranchCode As Int32, ByVal bytErrorytype As Byte, ByVal strClassName As String, ByVal strFunctionName As String, ByVal strErrDesc As String, ByVal strClientIp As String, ByVal intUsercode As Integer, ByVal strAlphacode As String)
        Dim strInsertQuery As String
        Try
            ' Writes only when the ErrorLogTable app setting trims to "1". Appending "" turns a
            ' missing setting into an empty string, so Trim is not called on Nothing.
            If (ConfigurationManager.AppSettings("ErrorLogTable") & "").Trim = "1" Then
                ' Quotes in the description become spaces, while the other text fields have their
                ' quotes doubled so they stay inside SQL string literals.
                strErrDesc = strErrDesc.Replace("'", " ")
                strClassName = Replace(strClassName, "'", "''")
                strFunctionName = Replace(strFunctionName, "'", "''")
                strClientIp = Replace(strClientIp, "'", "''")
                strAlphacode = Replace(strAlphacode, "'", "''")
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Values are positional, so they must follow errorlog's column order. The
                    ' description is stored as machine name, a colon, the text and a trailing
                    ' space. Entry time uses the server clock. Oracle's date column is formatted
                    ' DD/MON/yyyy, and the other branch uses convert style 101 (mm/dd/yyyy).
                    strInsertQuery = "insert into errorlog values(" & intBranchCode & "," & bytErrorytype & ",'" & strClassName & "','" & strFunctionName & "','" & My.Computer.Name & ":" & strErrDesc & " ','" & strClientIp & "'," & intUsercode & ",'" & strAlphacode & "',sysdate,to_char(sysdate,'DD/MON/yyyy'))"
                Else
                    strInsertQuery = "insert into errorlog values(" & intBranchCode & "," & bytErrorytype & ",'" & strClassName & "','" & strFunctionName & "','" & My.Computer.Name & ":" & strErrDesc & " ','" & strClientIp & "'," & intUsercode & ",'" & strAlphacode & "',getdate(),convert(char(10),getdate(),101))"
                End If
                ExecuteQueryForErrorLog(strInsertQuery, , 180)
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Filters stack onto the first WHERE clause. An error type of 0 gives "errortype&gt;0", the
    ''' date range applies only when both dates are supplied, and the branch range applies only when
    ''' both codes are above 0. The CASE maps types 1 to 3 to labels and anything else to '0'.
    ''' </summary>
    Public Function GetErrorlogList(Optional ByVal dtFromDate As Object = Nothing, Optional ByVal dtToDate As Object = Nothing, Optional ByVal lngFromBranchcode As Long = 0, Optional ByVal lngToBranchCode As Long = 0, Optional ByVal bytErrorType As Byte = 0) As DataTable
        Dim sSQL As String
        Try
            If bytErrorType > 0 Then
                sSQL = "select BranchCode,case Errortype when 1 then 'User Interface' when 2 then 'Business' when 3 then 'Data' else '0' end as ErrorType,ClassName,FunctionName,ErrDesc,ClientIp,Usercode,Alphacode,Entrytime,EntryDate  from errorlog where errortype =" & bytErrorType
            Else
                sSQL = "select BranchCode,case Errortype when 1 then 'User Interface' when 2 then 'Business' when 3 then 'Data' else '0' end as ErrorType,ClassName,FunctionName,ErrDesc,ClientIp,Usercode,Alphacode,Entrytime,EntryDate  from errorlog where errortype>0"
            End If
            If IsNothing(dtFromDate) = False AndAlso IsNothing(dtToDate) = False Then
                sSQL = sSQL & " and EntryDate between '" & GetDateStringForSQL(dtFromDate) & "' and '" & GetDateStringForSQL(dtToDate) & "'"
            End If
            If lngFromBranchcode > 0 AndAlso lngToBranchCode > 0 Then
                sSQL = sSQL & " and branchcode between " & lngFromBranchcode & " and " & lngToBranchCode
            End If
            GetErrorlogList = OpenDataTableForErrorLog(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetErrorlogList", gModuleName)

        End Try
    End Function
    ''' <summary>
    ''' Deletes entries dated on or before sixteen days before the working date. A working date of
    ''' the 20th removes everything through the 4th. Any failure is ignored.
    ''' </summary>
    Public Sub ErrorLogCleanUP(ByVal dtworkingdate As Date)
        Try
            ExecuteQueryForErrorLog("delete from ErrorLog where entrydate <='" & GetDateStringForSQL(DateAdd(DateInterval.Day, -16, dtworkingdate)) & "'", , 180)
        Catch ex As Exception
        End Try
    End Sub

#Region "Balance Enquiry Photo sign access"
    ''' <summary>
    ''' Records one access row with Status 0. AccessDate is the supplied working date, and
    ''' AccessTime is the current machine date and time. The method returns True only after
    ''' ExecuteQuery returns.
    ''' </summary>
    Public Function AddIntoBALANCEPHOTOSIGNACCESS(ByVal intBranchCode As Int32, ByVal dblAcno As Double, ByVal intFunctionID As Integer, ByVal intSubFunctionID As Integer, ByVal pWorkingdate As Date, ByVal intUserId As Integer, ByVal pEntryNode As Integer, ByVal pClientIP As String, ByVal pMacAuto As Integer, ByVal pAppServerName As String) As Boolean
        Dim strSQL As New StringBuilder
        Try
            ' Oracle takes Auto from SEQ_BALANCEPHOTOSIGNACCESS.NextVal and parses the timestamp
            ' with to_date. The other branch leaves Auto out and sends the timestamp as
            ' dd/MMM/yyyy HH:mm:ss text.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strSQL.Length = 0
                strSQL.Append("Insert Into BALANCEPHOTOSIGNACCESS(Auto,BranchCode,acno,FunctionID,SubFunctionId,AccessDate,AccessTime,UserID,TerminalID,Status,ClientIP,MacAuto,AppServerName) Values (SEQ_BALANCEPHOTOSIGNACCESS.NextVal," & intBranchCode & "," & dblAcno & "," & intFunctionID & "," & intSubFunctionID & ",'" & GetDateStringForSQL(pWorkingdate) & "',  to_date('" & GetDateStringForSQL(Now, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "', 'DD-MON-YYYY HH24:MI:SS')," & intUserId & "," & pEntryNode & ",0,'" & pClientIP.Replace("'", "''") & "',  " & pMacAuto & ",'" & pAppServerName.Replace("'", "''") & "')")
            Else
                strSQL.Length = 0
                strSQL.Append("Insert Into BALANCEPHOTOSIGNACCESS(BranchCode,acno,FunctionID,SubFunctionId,AccessDate,AccessTime,UserID,TerminalID,Status,ClientIP,MacAuto,AppServerName) Values (" & intBranchCode & "," & dblAcno & "," & intFunctionID & "," & intSubFunctionID & ",'" & GetDateStringForSQL(pWorkingdate) & "', '" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & intUserId & "," & pEntryNode & ",0,'" & pClientIP.Replace("'", "''") & "',  " & pMacAuto & ",'" & pAppServerName.Replace("'", "''") & "')")
            End If
            ExecuteQuery(strSQL.ToString, , 180)
            AddIntoBALANCEPHOTOSIGNACCESS = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddIntoBALANCEPHOTOSIGNACCESS", gModuleName)
        End Try
    End Function
#End Region

End Class
