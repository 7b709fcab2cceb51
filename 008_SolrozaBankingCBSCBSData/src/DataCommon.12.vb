' Holds two reporting helpers for a SQL Server data layer. One runs a named stored procedure with
' caller-supplied parameters and returns every result set it produces as a DataSet. The other
' builds and installs the clearing-slip report procedure VSTL_REPGETCLGSLIPSCROLL. That procedure
' assembles a dynamic query from its filter parameters and returns two result sets: detail rows,
' then per-account-type totals. Both methods route errors through LANVOVEXError and rethrow what
' it returns.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Functions.DateFunctions
Imports Functions.Extensions
Imports Functions.GeneralFunctions

Partial Public Class DataCommon

#Region "REPORTS()"

    ''' <summary>
    ''' Runs the procedure on the shared Conn, which cnOpen opens first and cnClose closes in the
    ''' Finally block. The Return inside Try still passes through Finally, so the connection is
    ''' closed on success and on failure. An empty parameter array adds nothing. A Nothing array
    ''' fails inside Try and is wrapped like any other error.
    ''' </summary>
    Public Function OpenDataSetWithStoredProc(ByVal strProcName As String, ByVal spParametercol() As SqlParameter, _
                                         Optional ByVal pTimeOut As Short = 0) As DataSet
        'Connection is always closed
        Dim objcmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDs As DataSet = Nothing
        Dim intCtr As Integer = 0
        Try
            cnOpen()
            objcmd = New SqlCommand()
            ' A zero or negative timeout leaves the SqlCommand default of 30 seconds in place.
            If pTimeOut > 0 Then
                objcmd.CommandTimeout = pTimeOut
            End If
            objcmd.Connection = Conn
            objcmd.CommandText = strProcName
            objcmd.CommandType = CommandType.StoredProcedure
            ' The SqlParameter objects are attached to this command. ADO.NET lets a parameter
            ' belong to only one collection, so passing the same array to a second command while
            ' it is still attached raises an error.
            For intCtr = 0 To spParametercol.Length - 1
                objcmd.Parameters.Add(spParametercol(intCtr))
            Next
            objAdapter = New SqlDataAdapter(objcmd)
            objDs = New DataSet()
            ' Fill adds one DataTable per result set returned by the procedure, in order, named
            ' Table, Table1 and so on.
            objAdapter.Fill(objDs)
            Return objDs
        Catch ex As Exception
            ' Only the server and database names are copied into ex.Data, not the full connection
            ' string.
            If (Me.Conn IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Conn.ConnectionString)) Then
                ex.Data("ConnString") = "Server=" & Me.Conn.DataSource & ";Database=" & Me.Conn.Database
            End If
            ex.Data("StoredProcName") = strProcName
            Throw LANVOVEXError(ex, "OpenDataSetWithStoredProc", "DataCommon", True)
        Finally
            Try
                cnClose()
                objcmd = Nothing
                objAdapter = Nothing
            Finally
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Replaces the report procedure on the server and returns True once the script has run. Any
    ''' failure, including in the existence check or the drop, is wrapped and thrown rather than
    ''' reported through poutErrMsg.
    ''' </summary>
    Private Function CreateClgSlipWiseStoredProc(ByRef poutErrMsg As String) As Boolean
        Try
            ' CREATE PROCEDURE fails if the name already exists, so any existing copy is dropped
            ' first.
            If CheckStoredProcedureExists("VSTL_REPGETCLGSLIPSCROLL") = True Then
                DropStoredProcedure("VSTL_REPGETCLGSLIPSCROLL")
            End If
            Dim sb As New StringBuilder
            sb.AppendLine("CREATE PROCEDURE [dbo].[VSTL_REPGETCLGSLIPSCROLL] ( ")
            sb.AppendLine(" @Fromuser INT=0, ")
            sb.AppendLine(" @touser INT=0,  ")
            sb.AppendLine(" @Fusernm VARCHAR(10)='',  ")
            sb.AppendLine(" @Tousernm VARCHAR(10)='',  ")
            sb.AppendLine(" @TrnType INT=0,  ")
            sb.AppendLine(" @DeptStatus INT=0,  ")
            sb.AppendLine(" @DeptSelection INT=0,  ")
            sb.AppendLine(" @DeptVal INT=0,  ")
            sb.AppendLine(" @DeptName VARCHAR(70)='',  ")
            sb.AppendLine(" @pFromCurrency VARCHAR(3)='', ")
            sb.AppendLine(" @pToCurrency VARCHAR(3)='',  ")
            sb.AppendLine(" @mSacno NUMERIC(15,0)=0,  ")
            sb.AppendLine(" @mEacno NUMERIC(15,0)=0,  ")
            sb.AppendLine(" @mSAmt MONEY=0,  ")
            sb.AppendLine(" @mEAmt MONEY=0,  ")
            sb.AppendLine(" @mClgTypeCond VARCHAR(50)='',  ")
            sb.AppendLine(" @mintClgType SMALLINT=0,  ")
            sb.AppendLine(" @mMonthly BIT=0,  ")
            sb.AppendLine(" @BookingCreditNormal SMALLINT=0,  ")
            ' These date parameters have no default, so the caller must always supply them.
            sb.AppendLine(" @mWorkingDate DATETIME,  ")
            sb.AppendLine(" @mBranchCode INT=0,  ")
            sb.AppendLine(" @mDateStr VARCHAR(50)='',  ")
            sb.AppendLine(" @mAccountwise SMALLINT=0,  ")
            sb.AppendLine(" @mSRec BIGINT=0,  ")
            sb.AppendLine(" @mERec BIGINT=0,  ")
            sb.AppendLine(" @mSMonth DATETIME,  ")
            sb.AppendLine(" @mEMonth DATETIME,  ")
            sb.AppendLine(" @mSelType SMALLINT=0,  ")
            sb.AppendLine(" @mTerminal SMALLINT=0,  ")
            sb.AppendLine(" @mDetail SMALLINT=0,  ")
            sb.AppendLine(" @Userid VARCHAR(5)='',  ")
            sb.AppendLine(" @TerminalId INT=0,  ")
            sb.AppendLine(" @mblnBnkWiseTotal BIT=0,  ")
            sb.AppendLine(" @mblnAcWise BIT=0,  ")
            sb.AppendLine(" @mblnTrnTypeWise BIT=0,  ")
            sb.AppendLine(" @mblnBankWise BIT=0,  ")
            sb.AppendLine(" @pDayEB INT=0 ")
            sb.AppendLine(" ) ")
            sb.AppendLine(" With ENCRYPTION    ")
            sb.AppendLine(" AS ")
            sb.AppendLine(" SET NOCOUNT ON;  ")
            sb.AppendLine(" DECLARE @strsql NVARCHAR(4000) ")
            sb.AppendLine(" DECLARE @mCuCond NVARCHAR(4000) ")
            sb.AppendLine(" DECLARE @mClgCond NVARCHAR(4000) ")
            sb.AppendLine(" DECLARE @mClgType NVARCHAR(4000) ")
            sb.AppendLine(" DECLARE @mCond NVARCHAR(4000) ")
            sb.AppendLine(" DECLARE @strSub NVARCHAR(4000) ")
            sb.AppendLine(" BEGIN TRY ")
            sb.AppendLine(" BEGIN ")
            ' If either bound is something other than ALL, a currency range filter is used.
            ' Otherwise an always-true comparison is added so the following AND clauses still join
            ' correctly.
            sb.AppendLine(" IF UPPER(RTRIM(LTRIM(@pFromCurrency))) <> 'ALL' OR UPPER(RTRIM(LTRIM(@pToCurrency))) <> 'ALL'  ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mCuCond = ' AND  a.Currencycode BETWEEN UPPER(RTRIM(LTRIM(@pFromCurrency))) and UPPER(RTRIM(LTRIM(@pToCurrency))) ' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" Else ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mCuCond = ' and Upper(a.CurrencyCode) = Upper(a.CurrencyCode) ' ")
            sb.AppendLine(" End ")
            ' The clearing-type list is spliced into SQL text, so any character other than digits,
            ' commas, spaces or parentheses raises an error. For example, '(1,2)' passes and
            ' '(1;2)' fails. Severity 16 inside TRY jumps to the CATCH block.
            sb.AppendLine(" IF @mClgTypeCond LIKE '%[^0-9, ()]%' ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" RAISERROR('Invalid clearing type list', 16, 1) ")
            sb.AppendLine(" End ")
            sb.AppendLine(" SET @mClgCond = @mClgTypeCond ")
            sb.AppendLine(" If @mClgTypeCond <> ''  ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mClgType = '' +  @mClgTypeCond + '' ")
            ' Mode 2 filters the list against t.type, and every other mode against t.clgtype. Only
            ' modes 1 and 3 append this filter later. Mode 2 gets its list from the ClgType
            ' condition built further down instead.
            sb.AppendLine(" If @BookingCreditNormal <> 2 ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mClgTypeCond = ' and t.clgtype in ' + @mClgTypeCond ")
            sb.AppendLine(" End ")
            sb.AppendLine(" Else ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mClgTypeCond = ' and t.type in ' + @mClgTypeCond ")
            sb.AppendLine(" End ")
            sb.AppendLine(" End ")
            sb.AppendLine(" SET @strsql =" & vbTab & "'select c.*,b.name as BankName,cb.name as BranchName ,a.name as AcName from ' +  ")
            sb.AppendLine(" ' clearingslipbooking c,clearingbanks b, clearingbranches cb,clearingtransactions t, ' + ")
            sb.AppendLine(" ' Accounts a where (a.acno = c.acno And c.bankcode = b.code And c.branchcode = b.branchcode) ' ")
            sb.AppendLine(" Set @strsql = @strsql + ' and cb.bankcode = b.code and c.clgbranch = cb.code and c.branchcode =cb.Branchcode  ' ")
            sb.AppendLine(" Set @strsql = @strsql + ' and t.acno = c.acno and t.trndate = c.trndate and t.auto = c.clgauto  and t.operator '  ")
            ' The integer operator bounds are cast to text. For example, 5 and 12 produce 'between
            ' 5 and 12'.
            sb.AppendLine(" Set @strsql = @strsql + ' between ' + CAST(@Fromuser AS VARCHAR) + ' and ' + CAST(@touser AS VARCHAR)  ")
            sb.AppendLine(" Set @strsql = @strsql + @mCuCond ")
            ' The initial type window is 1 through 25. The TrnType = 2 branch below widens it by
            ' replacing this exact text.
            sb.AppendLine(" Set @mCond = ' and t.type<26  and t.type>0 '")
            sb.AppendLine(" Set @mCond = @mCond + ' and t.CurrencyAmount>=' + CAST(@mSAmt AS VARCHAR) + ' and t.Currencyamount<=' + ")
            sb.AppendLine(" CAST(@mEAmt AS VARCHAR) + ' and t.auto>=' + CAST(@mSRec AS VARCHAR) + ' and t.auto<=' + ")
            sb.AppendLine(" CAST(@mERec AS VARCHAR) + ' and t.acno>=' + CAST(@mSacno AS VARCHAR) + ' and t.acno <=' + ")
            sb.AppendLine(" CAST(@mEacno AS VARCHAR) + ' and t.crdr=2 '" & vbTab & vbTab & vbTab)
            ' A terminal value of 9999 or more adds no terminal filter.
            sb.AppendLine(" If @mTerminal < 9999 ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mCond = @mCond + ' and t.entrynode=' + CAST(@mTerminal AS VARCHAR) ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @BookingCreditNormal = 3 ")
            sb.AppendLine(" BEGIN ")
            ' The month bounds are embedded as quoted strings in SQL Server's default
            ' datetime-to-varchar format, with doubled quotes producing literal quote marks.
            sb.AppendLine(" SET @mCond = @mCond + ' and IsNull(t.status,0)=3 and t.trndate >=''' + CAST(@mSMonth AS VARCHAR) + ''' and  t.trndate<=''' + CAST(@mEMonth AS VARCHAR) + '''' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @BookingCreditNormal = 1 ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mCond = @mCond + ' and IsNull(t.status,0)=0 and t.trndate >=''' + CAST(@mSMonth AS VARCHAR) + ''' and  t.trndate<=''' + CAST(@mEMonth AS VARCHAR) + '''' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @BookingCreditNormal = 2 ")
            sb.AppendLine(" BEGIN ")
            ' The raw clearing-type list is appended whole. With no list, only the status
            ' filter applies.
            sb.AppendLine(" SET @mCond = @mCond + ' and IsNull(t.status,0)=2 ' + IsNull(' and t.ClgType in ' + @mClgType, '') + '  '")
            sb.AppendLine(" End ")
            ' A branch code of 9999 means all branches, so no branch filter is added.
            sb.AppendLine(" If @mBranchCode <> 9999  ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mCond = @mCond + ' and t.branchcode = ' + CAST(@mBranchCode AS VARCHAR) ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @mSelType <> 0 ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @mCond = @mCond + ' and t.type=' + CAST(@mSelType AS VARCHAR) ")
            sb.AppendLine(" End ")
            sb.AppendLine(" SET @mCond = @mCond + ' and t.authorised = 1 ' ")
            sb.AppendLine(" SET @strsql = @strsql + @mCond ")
            ' For modes 1 and 3, monthly runs append the clearing-type filter and then the whole
            ' condition block a second time. Other runs append only the clearing-type filter.
            sb.AppendLine(" If @BookingCreditNormal = 1 Or @BookingCreditNormal = 3 ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" If @mMonthly =1 ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @strsql = @strsql + @mClgTypeCond + @mCond ")
            sb.AppendLine(" End ")
            sb.AppendLine(" Else ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @strsql = @strsql + @mClgTypeCond + ' ' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" SET @mCond = @mCond + @mClgTypeCond + ' ' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @mAccountwise = 1 ")
            sb.AppendLine(" BEGIN ")
            ' Each ORDER BY text here must match exactly the strings replaced when building the
            ' summary query below. Otherwise the grouping would not be applied.
            sb.AppendLine(" SET @strsql = @strsql + 'order by t.acno,t.CurrencyCode,t.actype' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" Else ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @strsql = @strsql + 'order by t.auto,t.CurrencyCode,t.actype,t.entrynode' ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @TrnType = 2  ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @strsql = Replace(@strsql, 't.type<26', 't.type<27') ")
            sb.AppendLine(" If @pDayEB = 1  ")
            sb.AppendLine(" BEGIN ")
            ' The source filter is inserted just before 'order by', so it stays inside the WHERE
            ' clause. The later ORDER BY replacements still find their text after it.
            sb.AppendLine(" SET @strsql = Replace(@strsql, 'order by', ' and t.VoucherTakenFrom = 195 order by') ")
            sb.AppendLine(" End ")
            sb.AppendLine(" If @pDayEB = 2  ")
            sb.AppendLine(" BEGIN ")
            sb.AppendLine(" SET @strsql = Replace(@strsql, 'order by', ' and t.VoucherTakenFrom in (191,192 ) order by') ")
            sb.AppendLine(" End ")
            sb.AppendLine(" End ")
            ' The currency bounds are passed as real parameters because @mCuCond refers to them by
            ' name inside the dynamic text. This produces the first result set, the detail rows.
            sb.AppendLine(" EXEC sp_executesql @strsql, N'@pFromCurrency VARCHAR(3), @pToCurrency VARCHAR(3)', @pFromCurrency, @pToCurrency ")
            sb.AppendLine(" SET @strSub = @strsql ")
            ' The summary query reuses the detail query with the same filters. It swaps the column
            ' list for account-type code, voucher count and amount total. It adds AccountType to
            ' the FROM list and replaces the ORDER BY with the join to a.actype and a GROUP BY.
            sb.AppendLine(" SET @strSub = Replace(@strSub, 'c.*,b.name as BankName,cb.name as BranchName ,a.name as AcName', 'at.Code,at.AlphaCode , Count(c.Auto) as NoofVoucher, Sum(c.Amount) as Amount') ")
            sb.AppendLine(" SET @strSub = Replace(@strSub, 'Accounts a', 'Accounts a ,AccountType at ') ")
            sb.AppendLine(" SET @strSub = Replace(@strSub, 'order by t.acno,t.CurrencyCode,t.actype', ' and at.code = a.actype Group by At.Code,At.AlphaCode') ")
            sb.AppendLine(" SET @strSub = Replace(@strSub, 'order by t.auto,t.CurrencyCode,t.actype,t.entrynode', ' and at.code = a.actype Group by At.Code,At.AlphaCode') ")
            ' This produces the second result set, the per-account-type totals.
            sb.AppendLine(" EXEC sp_executesql @strSub, N'@pFromCurrency VARCHAR(3), @pToCurrency VARCHAR(3)', @pFromCurrency, @pToCurrency ")
            sb.AppendLine(" End ")
            sb.AppendLine(" SET NOCOUNT OFF;  ")
            ' Returns 1 on success. The CATCH block re-raises the original message, severity and
            ' state, then returns 0. A client therefore sees the error rather than the return
            ' value.
            sb.AppendLine(" Return 1 ")
            sb.AppendLine(" End Try ")
            sb.AppendLine(" BEGIN CATCH " & vbTab & " ")
            sb.AppendLine(" DECLARE @ErrorMessage NVARCHAR(4000);  ")
            sb.AppendLine(" DECLARE @ErrorSeverity INT; ")
            sb.AppendLine(" DECLARE @ErrorState INT; ")
            sb.AppendLine(" SET NOCOUNT OFF; ")
            sb.AppendLine(" SELECT  ")
            sb.AppendLine(" @ErrorMessage = ERROR_MESSAGE()," & "")
            sb.AppendLine(" @ErrorSeverity = ERROR_SEVERITY(), ")
            sb.AppendLine(" @ErrorState = ERROR_STATE(); ")
            sb.AppendLine(" RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) ")
            sb.AppendLine(" Return 0 ")
            sb.AppendLine(" END CATCH ")
            ' The whole generated script is sent in a single call, with its CREATE PROCEDURE as
            ' the first statement.
            ExecuteQuery(sb.ToString, True, 180)
            sb = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateClgSlipWiseStoredProc", "DataCommon", True)
        End Try
    End Function
#End Region

End Class
