' Provides provider-neutral data access helpers for DataCommon. It picks an ADO.NET adapter or
' command builder for the configured DBType (SQL Server, Oracle, ODBC, OLE DB) and fills
' DataTables from SQL text or stored procedures. It also computes next numeric keys from a column
' maximum, flattens tables to delimited strings and reads history-transaction settings from app
' config. Query methods either open and close the shared Conn through cnOpen and cnClose, or run
' on a connection and transaction supplied by the caller. Failures are wrapped through
' basGen.LANVOVEXError with the method name and then rethrown.
#Region "Imports"

Imports Solroza.Banking.CBS.Enums
Imports System.Data.Common
Imports System.Transactions
Imports System.Configuration

#End Region

Partial Public Class DataCommon

#Region "Variable Declarations"

#End Region

#Region "CreateDataAdapter"

    ''' <summary>
    ''' Builds a provider-specific adapter for SQL text on the given connection, chosen by DBType;
    ''' the pre-built SqlDataAdapter stands when DBType matches none of the four branches, so the
    ''' result is never Nothing.
    ''' </summary>
    Private Function GetDataAdapter(ByVal strSQL As String, ByVal pConnObj As DbConnection) As DbDataAdapter

        Dim oAdp As DbDataAdapter

        Try
            ' Default adapter, replaced by whichever branch matches DBType.
            oAdp = New SqlClient.SqlDataAdapter

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                oAdp = New SqlClient.SqlDataAdapter(strSQL, pConnObj)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                oAdp = New OracleClient.OracleDataAdapter(strSQL, pConnObj)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ODBC Then
                oAdp = New Odbc.OdbcDataAdapter(strSQL, pConnObj)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.OLEDB Then
                oAdp = New OleDb.OleDbDataAdapter(strSQL, pConnObj)
            End If

            Return oAdp

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDataAdapter", NameOf(DataCommon), True)
        Finally
            ' Clearing the local after Return does not affect the caller, because the returned
            ' reference was already taken.
            oAdp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same provider selection as the SQL-text overload, but wraps an already configured command,
    ''' so its type, text, parameters and connection carry over into the adapter's SelectCommand.
    ''' </summary>
    Private Function GetDataAdapter(ByVal cmd As DbCommand) As DbDataAdapter

        Dim oAdp As DbDataAdapter

        Try
            oAdp = New SqlClient.SqlDataAdapter

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                oAdp = New SqlClient.SqlDataAdapter(cmd)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                oAdp = New OracleClient.OracleDataAdapter(cmd)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ODBC Then
                oAdp = New Odbc.OdbcDataAdapter(cmd)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.OLEDB Then
                oAdp = New OleDb.OleDbDataAdapter(cmd)
            End If

            Return oAdp

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDataAdapter", NameOf(DataCommon), True)
        Finally
            oAdp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Creates the provider's command builder bound to the adapter so it can derive insert, update
    ''' and delete commands from the select; for an unmatched DBType an unbound SqlCommandBuilder is
    ''' returned.
    ''' </summary>
    Private Function GetCommandBuilder(ByVal da As DbDataAdapter) As DbCommandBuilder

        Dim oCmdBuilder As DbCommandBuilder

        Try
            oCmdBuilder = New SqlClient.SqlCommandBuilder()

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                oCmdBuilder = New SqlClient.SqlCommandBuilder(da)
            End If

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                oCmdBuilder = New OracleClient.OracleCommandBuilder(da)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ODBC Then
                oCmdBuilder = New Odbc.OdbcCommandBuilder(da)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.OLEDB Then
                oCmdBuilder = New OleDb.OleDbCommandBuilder(da)
            End If

            Return oCmdBuilder
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCommandBuilder", NameOf(DataCommon), True)
        Finally
            oCmdBuilder = Nothing
        End Try

    End Function

#End Region

#Region "Open Datatable"

    ''' <summary>
    ''' Fills a new table on the shared connection; pass pCloseConn False to keep Conn open for
    ''' further calls, in which case the caller must later call cnClose.
    ''' </summary>
    Protected Function OpenDataTable(ByVal strSQL As String, Optional ByVal TableName As String = "", Optional ByVal pCloseConn As Boolean = True) As DataTable

        Dim oAdp As DbDataAdapter = Nothing

        Dim oDt As New DataTable

        Try

            cnOpen()

            oAdp = GetDataAdapter(strSQL)
            ' Fill would open a closed connection itself and restore its state afterwards, but
            ' here cnOpen has already opened it.
            oAdp.Fill(oDt)

            ' An empty or blank name leaves the DataTable's default name in place.
            If TableName.Trim() <> "" Then
                oDt.TableName = TableName
            End If

            Return oDt

        Catch ex As Exception
            ' Only the server and database names are attached to the exception, not the full
            ' connection string.
            If Me.Conn IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Conn.ConnectionString) Then
                ex.Data.Add("ConnString", "Server=" & Conn.DataSource & ";Database=" & Conn.Database)
            End If
            ex.Data.Add("TableName", TableName)
            Throw basGen.LANVOVEXError(ex, "OpenDataTable -" & strSQL, NameOf(DataCommon), True)
        Finally
            If pCloseConn Then cnClose()
            If oAdp IsNot Nothing Then oAdp.Dispose()
            oAdp = Nothing
            ' Nulling the local here leaves the already returned table intact for the caller.
            oDt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Transactional variant: runs on the caller's connection and never opens or closes it, so the
    ''' connection must already be open and the caller owns commit, rollback and disposal.
    ''' </summary>
    Protected Function OpenDataTable(ByVal strSQL As String, ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction, Optional ByVal TableName As String = "") As DataTable

        Dim oAdp As DbDataAdapter = Nothing

        Dim oDt As New DataTable

        Try
            oAdp = GetDataAdapter(strSQL, pConnObj)
            ' SqlClient rejects a command on a connection with a pending local transaction unless
            ' the command carries that transaction, so the select is enlisted before Fill.
            oAdp.SelectCommand.Transaction = pTransObj
            oAdp.Fill(oDt)

            If TableName.Trim() <> "" Then
                oDt.TableName = TableName
            End If

            Return oDt

        Catch ex As Exception
            If pConnObj IsNot Nothing AndAlso Not String.IsNullOrEmpty(pConnObj.ConnectionString) Then
                ex.Data.Add("ConnString", "Server=" & pConnObj.DataSource & ";Database=" & pConnObj.Database)
            End If
            ex.Data.Add("TableName", TableName)
            Throw basGen.LANVOVEXError(ex, "OpenDataTable -" & strSQL, NameOf(DataCommon), True)
        Finally
            If oAdp IsNot Nothing Then oAdp.Dispose()
            oDt = Nothing
            oAdp = Nothing
        End Try

    End Function

#End Region

#Region "Next Code and AutoNo"

    ''' <summary>
    ''' Shorthand for the next value of the Auto column.
    ''' </summary>
    Public Function GetNextAutoNo(ByVal TableName As String) As Integer

        Try
            Return Me.GetNextAutoNo(TableName, "Auto")
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextAutoNo", NameOf(DataCommon), True)
        End Try

    End Function

    Public Function GetNextAutoNo(ByVal TableName As String, ByVal FieldName As String) As Integer

        Dim Rs As Object

        Try
            GetNextAutoNo = 0
            ' A null or blank field name falls back to the Auto column.
            If IsNothing(FieldName) OrElse FieldName.Trim().Length = 0 Then FieldName = "Auto"

            ' Table and field names are concatenated into the SQL text as given, so they must be
            ' valid identifiers for the target database.
            Dim AutoSQL As String = "SELECT MAX(" & FieldName & ") AS AutoNo FROM " & TableName
            Rs = Me.ExecuteScalar(AutoSQL, True)

            ' MAX over an empty table yields NULL, giving 0 + 1 = 1; if the maximum is 41 the
            ' result is 42.
            If IsDBNull(Rs) = False Then
                GetNextAutoNo = CInt(Rs)
            End If

            GetNextAutoNo = GetNextAutoNo + 1
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextAutoNo", NameOf(DataCommon), True)
        Finally
            Rs = Nothing
        End Try

    End Function

#End Region

#Region "Getting HistoryTransaction Data "

    ''' <summary>
    ''' Returns the history database name and cut-off month and year through the ByRef arguments;
    ''' any failure, such as a missing or non-numeric setting, is swallowed and leaves the remaining
    ''' arguments as they were passed in or partly assigned.
    ''' </summary>
    Public Sub GetHistoryTrnInfo(ByRef sRtnDBName As String, ByRef iRtnCutOffMth As Int16, ByRef iRtnCutOffYr As Int16)
        Try
            sRtnDBName = ConfigurationManager.AppSettings("TrnHistoryDbName")
            iRtnCutOffMth = CShort(ConfigurationManager.AppSettings("TrnHistoryCuttOffMonth").ToString)
            iRtnCutOffYr = CShort(ConfigurationManager.AppSettings("TrnHistoryCutOffYear").ToString)
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Next value for the Code column, computed as MAX(Code) + 1 by the two-argument GetNextAutoNo.
    ''' </summary>
    Public Function GetNextCodeNo(ByVal TableName As String) As Integer

        Try
            Return Me.GetNextAutoNo(TableName, "Code")
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextCodeNo", NameOf(DataCommon), True)
        End Try

    End Function

    ''' <summary>
    ''' Flattens every row into one string, joining cell values with ColumnDelimeter and rows with
    ''' RowDelimeter; for rows (1, "x") and (2, "y") with the defaults the result is "1^x|2^y". A
    ''' null or empty table gives "".
    ''' </summary>
    Public Function GetStrings(ByVal dt As DataTable, Optional ByVal ColumnDelimeter As String = "^", Optional ByVal RowDelimeter As String = "|") As String

        Dim sTempBlock As String
        Dim sTempString As String

        Try

            sTempBlock = ""
            sTempString = ""
            Dim oCol As DataColumn

            If dt Is Nothing Then
                GetStrings = ""
                Exit Function
            End If

            If dt.Rows.Count = 0 Then
                GetStrings = ""
                Exit Function
            End If

            For Each dr As DataRow In dt.Rows
                For Each oCol In dt.Columns
                    ' Null database values become "" through DBNull's ToString.
                    sTempBlock = sTempBlock & dr(oCol).ToString & ColumnDelimeter
                Next
                If sTempBlock.Length > 0 Then
                    ' Drops the trailing column delimiter by removing one character, which matches
                    ' the default single-character delimiters; a longer delimiter would leave part
                    ' of it behind.
                    sTempBlock = Left(sTempBlock, (sTempBlock.Length - 1))
                End If
                sTempString = sTempString & sTempBlock & RowDelimeter
                sTempBlock = ""
            Next

            If sTempString.Length > 0 Then
                sTempString = Left(sTempString, sTempString.Length - 1)
            End If

            GetStrings = sTempString

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetStrings", NameOf(DataCommon), True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the query text unchanged.
    ''' </summary>
    Public Function ReplaceIsNull(ByVal strQuery As String) As String
        Return strQuery

    End Function


#Region "Run Stored Procedure and get Result RS"

    ''' <summary>
    ''' Runs a stored procedure on the shared connection and returns its first result set; each
    ''' params element is itself indexed, with item 0 the parameter name, item 2 its size and item 3
    ''' its value.
    ''' </summary>
    Public Function RunSPReturnRS(ByVal StoredProcName As String, ByVal ParamArray params() As Object) As DataTable

        Dim oCmd As DbCommand = Nothing
        Dim oRS As New DataTable

        Try
            Dim oAdp As DbDataAdapter

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                oCmd = New SqlClient.SqlCommand
                Dim oParm As SqlClient.SqlParameter

                ' Parameters are added in the order given, and OLE DB binds them by position, so
                ' that order must match the procedure's declaration.
                For intCnt As Integer = 0 To params.Length - 1
                    oParm = New SqlClient.SqlParameter(params(intCnt)(0).ToString, params(intCnt)(3))
                    oParm.Size = params(intCnt)(2)
                    oCmd.Parameters.Add(oParm)
                Next


            ElseIf DBType = EnumClass.DataBaseTypeEnum.OLEDB Then

                oCmd = New OleDb.OleDbCommand

                Dim oParm As OleDb.OleDbParameter

                For intCnt As Integer = 0 To params.Length - 1
                    oParm = New OleDb.OleDbParameter(params(intCnt)(0).ToString, params(intCnt)(3))
                    oParm.Size = params(intCnt)(2)
                    oCmd.Parameters.Add(oParm)
                Next

            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                oCmd = New OracleClient.OracleCommand

            Else

                oCmd = New System.Data.Odbc.OdbcCommand

            End If

            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = StoredProcName

            ' The command is built before the connection opens, and Finally always calls cnClose,
            ' so this method does not leave Conn open.
            cnOpen()

            oCmd.Connection = Me.Conn

            oAdp = GetDataAdapter(oCmd)
            oAdp.Fill(oRS)

            Return oRS
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RunSPReturnRS", NameOf(DataCommon), True)
        Finally
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oCmd = Nothing
            cnClose()
        End Try

    End Function

#End Region

#Region "Run Stored Procedure and get Result RS"

    ''' <summary>
    ''' Same flow as RunSPReturnRS but takes a two-dimensional array, one row per parameter with
    ''' columns 0, 2 and 3 as name, size and value; it reports success with True and does not return
    ''' the filled table.
    ''' </summary>
    Public Function RunStoredProcessDt(ByVal StoredProcName As String, ByVal params(,) As Object) As Boolean

        Dim oCmd As DbCommand = Nothing
        Dim oRS As New DataTable

        Try

            Dim oAdp As DbDataAdapter
            RunStoredProcessDt = False
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                oCmd = New SqlClient.SqlCommand
                Dim oParm As SqlClient.SqlParameter

                ' UBound with no dimension argument gives the upper bound of the first dimension,
                ' that is, the last parameter row.
                For intCnt As Integer = 0 To UBound(params)
                    oParm = New SqlClient.SqlParameter(params(intCnt, 0).ToString, params(intCnt, 3))
                    oParm.Size = params(intCnt, 2)
                    oCmd.Parameters.Add(oParm)
                Next


            ElseIf DBType = EnumClass.DataBaseTypeEnum.OLEDB Then

                oCmd = New OleDb.OleDbCommand

                Dim oParm As OleDb.OleDbParameter

                For intCnt As Integer = 0 To UBound(params)
                    oParm = New OleDb.OleDbParameter(params(intCnt, 0).ToString, params(intCnt, 3))
                    oParm.Size = params(intCnt, 2)
                    oCmd.Parameters.Add(oParm)
                Next

            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                oCmd = New OracleClient.OracleCommand

            Else

                oCmd = New System.Data.Odbc.OdbcCommand

            End If

            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = StoredProcName

            cnOpen()

            oCmd.Connection = Me.Conn

            oAdp = GetDataAdapter(oCmd)
            oAdp.Fill(oRS)
            RunStoredProcessDt = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RunSPReturnRS", NameOf(DataCommon), True)
        Finally
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oCmd = Nothing
            ' Conn is closed only when its state is Open, whether this call or an earlier one
            ' opened it.
            If Conn.State = ConnectionState.Open Then
                cnClose()
            End If
        End Try

    End Function
#End Region

#Region "Collect Params"

    ''' <summary>
    ''' Walks the parameter entries in ArgParams(0), and for each with four items (upper bound 3)
    ''' maps item 3 to a database value: an empty string or a negative number becomes DBNull, so ""
    ''' and -1 map to DBNull while 5 stays 5.
    ''' </summary>
    Private Sub SetParameters(ByRef mCommand As DbCommand, ByVal ParamArray ArgParams As Object())

        Dim mParams As Object, i As Integer

        mParams = ArgParams(0)

        For i = LBound(mParams) To UBound(mParams)
            If UBound(mParams(i)) = 3 Then
                Dim Value As Object
                ' The string check comes before IsNumeric, so a numeric string such as "7" is kept
                ' as text rather than compared with zero.
                If TypeName(mParams(i)(3)) = "String" Then
                    Value = IIf(mParams(i)(3) = "", DBNull.Value, mParams(i)(3))
                ElseIf IsNumeric(mParams(i)(3)) Then
                    Value = IIf(mParams(i)(3) < 0, DBNull.Value, mParams(i)(3))
                Else
                    Value = mParams(i)(3)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies the same value mapping as SetParameters to the parameter entries for an ODBC
    ''' command.
    ''' </summary>
    Private Sub CollectParamsODBC(ByRef ODBCCmd As Odbc.OdbcCommand, ByVal ParamArray ArgParams() As Object)

        Dim mParams As Object, i As Integer

        mParams = ArgParams(0)

        For i = LBound(mParams) To UBound(mParams)
            If UBound(mParams(i)) = 3 Then
                Dim Value As Object
                If TypeName(mParams(i)(3)) = "String" Then
                    Value = IIf(mParams(i)(3) = "", DBNull.Value, mParams(i)(3))
                ElseIf IsNumeric(mParams(i)(3)) Then
                    Value = IIf(mParams(i)(3) < 0, DBNull.Value, mParams(i)(3))
                Else
                    Value = mParams(i)(3)
                End If
            End If
        Next

    End Sub

#End Region

End Class
