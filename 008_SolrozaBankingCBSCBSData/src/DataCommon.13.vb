' Installs the stored procedure behind the clearing scroll report by sending its full T-SQL
' definition to the database from a single method of the partial DataCommon class. The method
' first removes any earlier copy of the procedure. It then builds the CREATE text line by line in
' a StringBuilder and runs it as one command. Inside the procedure, the parameters are turned into
' dynamic SQL strings. Monthly reports first copy their rows into a temporary table; daily reports
' read the daily table directly. One shared condition string is then built and reused by the
' detail query and the two summary queries, which run in that order.
#Region "Imports"

Imports System
Imports System.Text
Imports System.Transactions
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSData.DataSetList
Imports iCBSPrint
Imports System.Web.HttpContext
Imports LanvovexCKBarcode128
Imports Solroza.Banking.CBS.CBSData.TypeList
Imports System.Text.RegularExpressions
Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class DataCommon


#Region "Reports"

#Region "Clearing Register SP"

    ''' <summary>
    ''' Builds the DDL for the lanvovex_REPGetScroll procedure and runs it, replacing any
    ''' existing copy. The procedure returns three record sets in this order: detail rows,
    ''' totals by account type and currency, and totals by transaction type and currency. The
    ''' function either returns True or throws. It never returns False.
    ''' </summary>
    Private Function CreateClgScrollStoredProc(ByRef poutErrMsg As String) As Boolean

        ' Failures from the existence check, the drop or the DDL itself all land in the single
        ' Catch below.
        Try
            ' CREATE PROCEDURE fails when a procedure of that name already exists, so any old copy
            ' is removed first. Because of this, rerunning the method always installs the text
            ' below, and any change to the procedure has to be made in this builder.
            If CheckStoredProcedureExists("LANVOVEX_REPGETSCROLL") Then
                DropStoredProcedure("LANVOVEX_REPGETSCROLL")
            End If

            ' AppendLine ends every piece with a newline. That matters because inline T-SQL
            ' comments such as "--credit cash" then stop at their own line instead of swallowing
            ' the statement that follows.
            Dim sql As New StringBuilder

            ' CREATE PROCEDURE must be the first statement of its batch, so nothing may be
            ' appended before this line.
            sql.AppendLine("CREATE PROCEDURE [dbo].[lanvovex_REPGetScroll]  ")
            sql.AppendLine(" (   ")
            ' The three DATETIME parameters have no default, so every call must supply them. All
            ' other parameters fall back to zero or an empty string.
            sql.AppendLine("	 @FromUser INT=0,  ")
            sql.AppendLine("	 @ToUser INT=0,  ")
            sql.AppendLine("	 @TrnType INT=0,  ")
            sql.AppendLine("	 @DeptStatus INT=0,  ")
            sql.AppendLine("	 @DeptSelection INT=0,  ")
            sql.AppendLine("	 @DeptVal INT=0,  ")
            ' The currency defaults are empty strings, not 'ALL'. A call that omits both therefore
            ' filters on BETWEEN '' and '', which matches only empty codes. Callers who want every
            ' currency must pass 'ALL' in both.
            sql.AppendLine("	 @pFromCurrency VARCHAR(5)='',  ")
            sql.AppendLine("	 @pToCurrency VARCHAR(5)='',  ")
            sql.AppendLine("	 @mMonthly BIT=0,  ")
            sql.AppendLine("	 @mAccountwise SMALLINT=0,  ")
            ' Amount, account and record ranges are always applied as inclusive bounds and have no
            ' "no limit" value. Leaving their defaults of 0 keeps only rows whose value is exactly
            ' 0, so callers pass the full range they want.
            sql.AppendLine("	 @mSAmt MONEY=0,  ")
            sql.AppendLine("	 @mEAmt MONEY=0,  ")
            sql.AppendLine("	 @mSacno NUMERIC(15,0)=0,  ")
            sql.AppendLine("	 @mEacno NUMERIC(15,0)=0,  ")
            sql.AppendLine("	 @mSRec BIGINT=0,  ")
            sql.AppendLine("	 @mERec BIGINT=0,  ")
            sql.AppendLine("	 @mRepind SMALLINT=0,  ")
            sql.AppendLine("	 @mTerminal INT=0,  ")
            sql.AppendLine("	 @mDetail SMALLINT=0,  ")
            sql.AppendLine("	 @mWorkingDate DATETIME,  ")
            sql.AppendLine("	 @mBranchCode INT=0,  ")
            sql.AppendLine("	 @mSelType SMALLINT=0,  ")
            sql.AppendLine("	 @mSDate DATETIME,  ")
            sql.AppendLine("	 @mEDate DATETIME,  ")
            sql.AppendLine("	 @pDayEB INT=0  ")
            sql.AppendLine(" )   ")
            ' WITH ENCRYPTION stores the definition encrypted in the catalog, so it cannot be read
            ' back from the database, and this method is the only readable source.
            sql.AppendLine(" With ENCRYPTION    ")
            sql.AppendLine(" AS   ")
            ' NOCOUNT suppresses the rows-affected messages, including those of the temp-table
            ' INSERT, so the client receives only the three result sets.
            sql.AppendLine(" SET NOCOUNT ON;   ")
            ' Every dynamic statement is held in an NVARCHAR(4000) variable. Text beyond 4000
            ' characters is silently cut off on assignment, so long filter combinations must stay
            ' within that size.
            sql.AppendLine(" DECLARE @strSql NVARCHAR(4000)  ")
            sql.AppendLine(" DECLARE @ParmDefinition nvarchar(500)  ")
            sql.AppendLine(" DECLARE @mCuCond NVARCHAR(4000)  ")
            sql.AppendLine(" DECLARE @mCond NVARCHAR(4000)  ")
            sql.AppendLine(" DECLARE @mTBlName VARCHAR(100)  ")
            sql.AppendLine(" DECLARE @STemp NVARCHAR(4000)  ")
            sql.AppendLine(" DECLARE @strmSDate VARCHAR(10)  ")
            sql.AppendLine(" DECLARE @strmEDate VARCHAR(10)  ")
            sql.AppendLine(" DECLARE @Condition NVARCHAR(4000)  ")
            sql.AppendLine(" DECLARE @tmpStr NVARCHAR(4000)  ")

            sql.AppendLine(" BEGIN TRY   ")

            sql.AppendLine("	 BEGIN  ")
            ' Both codes are trimmed and uppercased before comparison. If either one is not 'ALL',
            ' a BETWEEN range is built, with embedded single quotes doubled so the code stays
            ' inside its literal. For example, 'usd ' and 'USD' give: AND a.Currencycode BETWEEN
            ' 'USD' and 'USD'. If only one side is 'ALL', the literal ALL becomes one bound of the
            ' range.
            sql.AppendLine("		IF UPPER(RTRIM(LTRIM(@pFromCurrency))) <> 'ALL' OR UPPER(RTRIM(LTRIM(@pToCurrency))) <> 'ALL'  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCuCond = ' AND  a.Currencycode BETWEEN ''' + REPLACE(UPPER(RTRIM(LTRIM(@pFromCurrency))),'''','''''') + ''' and ''' + REPLACE(UPPER(RTRIM(LTRIM(@pToCurrency))),'''','''''') + ''''  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            ' This always-true comparison keeps @mCuCond non-empty, so it can be concatenated into
            ' @mCond the same way in both cases. Rows with a NULL CurrencyCode still drop out,
            ' because NULL = NULL is not true.
            sql.AppendLine("			SET @mCuCond = ' and Upper(a.CurrencyCode) = Upper(a.CurrencyCode) '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' In daily mode, the queries read DailyTransactions directly, and no date bounds are
            ' added anywhere below.
            sql.AppendLine("		IF @mMonthly=0  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mTBlName = 'DailyTransactions'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            ' Style 109 output begins with the three-letter month abbreviation, so a start date in
            ' March gives 'TrnMar' followed by the four-digit year. The abbreviation follows the
            ' session language. Only @mSDate picks the table, so a range spanning months still
            ' reads the start month's table only.
            sql.AppendLine("			SET @mTBlName =  'Trn' + CONVERT(VARCHAR(3),@mSDate,109) + CAST(Year(@mSDate) AS VARCHAR(4))  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' ISDATE returns 0 for a NULL date, which leaves the string NULL; the checks on
            ' @mSDate and @mEDate in the monthly filters then skip that bound. Style 101 gives
            ' mm/dd/yyyy with no time, so the end bound compares against midnight of @mEDate.
            sql.AppendLine("		IF ISDATE(@mSDate)=1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			 SET @strmSDate = convert(varchar(10),@mSDate,101)  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF ISDATE(@mEDate)=1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			 SET @strmEDate = convert(varchar(10),@mEDate,101)  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' The monthly path copies the matching rows into a temporary table. The EXEC batches
            ' below run in a child scope of the procedure, so they can see #TmpTransactionScroll.
            ' The table is dropped when the procedure ends.
            sql.AppendLine("		IF @mMonthly=1  ")
            sql.AppendLine("		BEGIN  ")
            ' The INSERT uses SELECT *, which maps columns by position. Each monthly table must
            ' therefore have the same columns, in the same order and with compatible types, as
            ' this list. A column added to those tables must be added here as well.
            sql.AppendLine("		CREATE TABLE [#TmpTransactionScroll](  ")
            sql.AppendLine("						[Auto] [int] NOT NULL,  ")
            sql.AppendLine("						[TrnDate] [datetime] NOT NULL,  ")
            sql.AppendLine("						[BranchCode] [int] NOT NULL,  ")
            sql.AppendLine("						[Acno] [numeric](15, 0) NOT NULL,  ")
            sql.AppendLine("						[DepositNumber] [smallint] NULL,  ")
            sql.AppendLine("						[Status] [tinyint] NULL,  ")
            sql.AppendLine("						[Type] [smallint] NULL,  ")
            sql.AppendLine("						[CrDr] [tinyint] NULL,  ")
            sql.AppendLine("						[Amount] [money] NULL,  ")
            sql.AppendLine("						[WorkingBalance] [money] NULL,  ")
            sql.AppendLine("						[Particulars] [nvarchar](200) NULL,  ")
            sql.AppendLine("						[AcType] [smallint] NULL,  ")
            sql.AppendLine("						[LedgerNumber] [smallint] NULL,  ")
            sql.AppendLine("						[ChequeNumber] [int] NULL,  ")
            sql.AppendLine("						[ChequeAlpha] [char](3) NULL,  ")
            sql.AppendLine("						[ChequeDate] [datetime] NULL,  ")
            sql.AppendLine("						[PassingIndicator] [tinyint] NULL,  ")
            sql.AppendLine("						[LoanAdjIndicator] [smallint] NULL,  ")
            sql.AppendLine("						[FriTransIndicator] [tinyint] NULL,  ")
            sql.AppendLine("						[VoucherNumber] [int] NULL,  ")
            sql.AppendLine("						[VoucherTakenFrom] [smallint] NULL,  ")
            sql.AppendLine("						[VoucherType] [smallint] NULL,  ")
            sql.AppendLine("						[ScrollID] [int] NULL,  ")
            sql.AppendLine("						[TokenID] [nvarchar](20) NULL,  ")
            sql.AppendLine("						[TDBatchNumber] [int] NULL,  ")
            sql.AppendLine("						[CashierAuto] [int] NULL,  ")
            sql.AppendLine("						[CashierOption] [tinyint] NULL,  ")
            sql.AppendLine("						[AdviceFlag] [tinyint] NULL,  ")
            sql.AppendLine("						[DenominationFlag] [tinyint] NULL,  ")
            sql.AppendLine("						[SystemGenerated] [tinyint] NULL,  ")
            sql.AppendLine("						[CorrectionInd] [tinyint] NULL,  ")
            sql.AppendLine("						[CorrectionTime] [datetime] NULL,  ")
            sql.AppendLine("						[CorrectionOperator] [int] NULL,  ")
            sql.AppendLine("						[CorrectionAuthoriser] [int] NULL,  ")
            sql.AppendLine("						[CorrectionNode] [smallint] NULL,  ")
            sql.AppendLine("						[ValueDate] [datetime] NULL,  ")
            sql.AppendLine("						[PrintedInPassBook] [tinyint] NULL,  ")
            sql.AppendLine("						[EntryTime] [datetime] NULL,  ")
            sql.AppendLine("						[EntryNode] [smallint] NULL,  ")
            sql.AppendLine("						[AuthorisationTime] [datetime] NULL,  ")
            sql.AppendLine("						[AuthorisationNode] [smallint] NULL,  ")
            sql.AppendLine("						[Operator] [int] NULL,  ")
            sql.AppendLine("						[Supervisor] [int] NULL,  ")
            sql.AppendLine("						[Authorised] [tinyint] NULL,  ")
            sql.AppendLine("						[ChannelID] [smallint] NULL,  ")
            sql.AppendLine("						[ChannelSubID] [smallint] NULL,  ")
            sql.AppendLine("						[PrintAdvice] [tinyint] NULL,  ")
            sql.AppendLine("						[PrintVoucher] [tinyint] NULL,  ")
            sql.AppendLine("						[PrintReceipt] [tinyint] NULL,  ")
            sql.AppendLine("						[PrintImmediate] [tinyint] NULL,  ")
            sql.AppendLine("						[TransactionCode] [int] NULL,  ")
            sql.AppendLine("						[RejectCode] [smallint] NULL,  ")
            sql.AppendLine("						[ActualCharge] [money] NULL,  ")
            sql.AppendLine("						[OffLineInd] [tinyint] NULL,  ")
            sql.AppendLine("						[FundsTrf] [tinyint] NULL,  ")
            sql.AppendLine("						[DeleteFlag] [tinyint] NULL,  ")
            sql.AppendLine("						[CurrencyCode] [nvarchar](10) NULL,  ")
            sql.AppendLine("						[CurrencyRate] [smallmoney] NULL,  ")
            sql.AppendLine("						[CurrencyAmount] [money] NULL,  ")
            sql.AppendLine("					)  ")
            ' This copy applies the operator, type, record, currency, account, amount, status,
            ' selected-type, date and branch filters. The terminal and department filters are
            ' applied only later, in the three report queries.
            sql.AppendLine("			SET @STemp = ' INSERT INTO #TmpTransactionScroll SELECT * FROM ' + @mTBlName + ' a where  a.operator between ' + CAST(@Fromuser AS VARCHAR) + ' AND ' + CAST(@touser AS VARCHAR)  ")
            sql.AppendLine("			  ")
            ' @TrnType 1 keeps types 1 to 25 that are not system generated. @TrnType 2 keeps types
            ' 1 to 26 that are system generated. Any other value keeps types 1 to 25 of either
            ' kind.
            sql.AppendLine("			IF @TrnType = 1   ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Type<26 AND a.Type>0 AND IsNull(a.SystemGenerated,0) <>1 '  ")
            sql.AppendLine("			END	  ")
            sql.AppendLine("			ELSE IF @TrnType = 2  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Type<27 AND a.Type>0 AND IsNull(a.SystemGenerated,0) = 1 '  ")
            ' @pDayEB is looked at only when @TrnType is 2. A value other than 1 or 2 adds no
            ' VoucherTakenFrom filter, here and in the three record sets.
            sql.AppendLine("				IF @pDayEB = 1  ")
            sql.AppendLine("				BEGIN  ")
            sql.AppendLine("					SET @STemp = @STemp + ' AND a.VoucherTakenFrom = 195 '  ")
            sql.AppendLine("				END  ")
            sql.AppendLine("				IF @pDayEB = 2  ")
            sql.AppendLine("				BEGIN  ")
            sql.AppendLine("					SET @STemp = @STemp + ' AND a.VoucherTakenFrom IN (191,192) '  ")
            sql.AppendLine("				END  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			ELSE				  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Type<26 AND a.Type>0 '  ")
            sql.AppendLine("			END  ")
            ' Record numbers and account numbers are inclusive ranges. Account numbers are cast to
            ' VARCHAR(13), so a bound longer than 13 digits raises a conversion error, which the
            ' CATCH block re-raises.
            sql.AppendLine("			SET @STemp = @STemp + ' AND a.Auto>=' + CAST(@mSRec AS VARCHAR) + ' AND a.Auto<=' + CAST(@mERec AS VARCHAR) + ' ' + @mCuCond + ' AND a.AcNo BETWEEN ' + CAST(@mSacno AS VARCHAR(13)) + ' AND ' + CAST(@mEacno AS VARCHAR(13))  ")
            sql.AppendLine("			  ")
            ' @mRepind selects one Crdr value: 1 gives Crdr 1, 3 gives 2, 2 gives 3, 4 gives 4 and
            ' 6 gives 5. Cases 1, 3, 4 and 6 bound Currencyamount, while case 2 bounds Amount.
            ' Cases 1 and 4 also exclude VoucherType 1038.
            sql.AppendLine("			IF @mRepind = 1--credit cash  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.VoucherType <> 1038 AND a.Crdr=1 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			ELSE IF @mRepind = 3--credit clearing  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=2 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			ELSE IF @mRepind = 2--credit transfer  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Amount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Amount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=3 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			ELSE IF @mRepind = 4--debit cash  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.VoucherType <> 1038 AND a.Crdr=4 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			ELSE IF @mRepind = 6--debit clearing  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=5 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            ' This branch catches 0, 5 and every other unlisted value. It bounds Amount and keeps
            ' Crdr 6 only.
            sql.AppendLine("			ELSE   ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Amount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Amount<=' + CAST(@mEAmt AS VARCHAR) + ' AND A.Crdr=6 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            ' Only authorised rows whose Status is NULL or 0 are kept.
            sql.AppendLine("			SET @STemp = @STemp + ' AND IsNull(A.Status,0)=0 AND A.Authorised = 1'  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			IF @mSelType <> 0   ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.Type=' + CAST(@mSelType AS VARCHAR)  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			IF @mMonthly = 1   ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				IF ISDATE(@mSDate)=1  ")
            sql.AppendLine("				BEGIN  ")
            sql.AppendLine("					 SET @STemp = @STemp + ' AND  a.TrnDate >= ''' + @strmSDate + ''''  ")
            sql.AppendLine("				END  ")
            sql.AppendLine("				IF ISDATE(@mEDate)=1  ")
            sql.AppendLine("				BEGIN  ")
            sql.AppendLine("					 SET @STemp = @STemp + ' AND  a.TrnDate <= ''' + @strmEDate + ''''  ")
            sql.AppendLine("				END				  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            ' A branch code of 9999 adds no branch filter; any other value restricts rows to that
            ' one branch.
            sql.AppendLine("			IF @mBranchCode <> 9999  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @STemp = @STemp + ' AND a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR)  ")
            sql.AppendLine("			END  ")
            ' EXEC runs the INSERT as a separate batch; it fills the temp table and returns no
            ' result set.
            sql.AppendLine("			EXEC(@STemp)  ")
            sql.AppendLine("		END--------------IF @mMonthly=1  ")
            sql.AppendLine("		  ")
            ' All three accumulators start empty, so the concatenations below never begin from
            ' NULL.
            sql.AppendLine("		SET @Condition=''  ")
            sql.AppendLine("		SET @mCond=''  ")
            sql.AppendLine("		SET @strsql = ''  ")
            sql.AppendLine("		  ")
            ' The first two columns echo @mDetail and @mAccountwise as constants on every row.
            ' This lets the report read its layout settings from the data itself.
            sql.AppendLine("		SET @strsql = 'SELECT ' + CAST(@mDetail AS VARCHAR) + ' AS SummaryDetail,' + CAST(@mAccountwise AS VARCHAR) + ' AS ACTrn,a.TrnDate,a.BranchCode,a.AcNo AS acn,p.basetype, a.actype as atype,p.alphacode as alpha,' + ' am.name, t.name as tname,a.tokenid,a.scrollid,'  ")
            sql.AppendLine("		SET @strsql = @strsql + ' a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate,'  ")
            ' Without departments, constant 0 and blank department columns are selected instead.
            ' The result therefore has the same columns either way.
            sql.AppendLine("		IF @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' ' + CAST(@DeptStatus AS VARCHAR) + ' as DepartmentStatus,' + CAST(@DeptSelection AS VARCHAR) + ' as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' ' + CAST(@DeptStatus AS VARCHAR) + ' as DepartmentStatus,' + CAST(@DeptSelection AS VARCHAR) + ' as DepartmentSelection,0 as DeptCode,'' '' as DeptName, '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' Operator and supervisor codes come from scalar subqueries on users. A code with no
            ' match yields NULL, and a code with more than one match raises an error. The amount
            ' column here is always CurrencyAmount, whatever @mRepind is.
            sql.AppendLine("		SET @strsql = @strsql + ' ' + '(select alphacode from users where code = a.operator) as optr,(select alphacode from users where code = a.supervisor) as super,a.currencyAmount as amount,a.entrynode as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode from '   ")
            sql.AppendLine("		  ")
            ' Monthly reports read the filtered temp table; daily reports read the table named in
            ' @mTBlName.
            sql.AppendLine("		IF @mMonthly =1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' #TmpTransactionScroll'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE			  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + @mTBlName  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' The tables are joined with commas, and the join conditions are supplied in the WHERE
            ' clause that follows.
            sql.AppendLine("		SET @strsql = @strsql + ' a, accounts am,accounttype p,transactiontype t '  ")
            sql.AppendLine("		IF @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ', branchdepartments BrnDept,users as U1'  ")
            sql.AppendLine("		END   ")
            sql.AppendLine("		  ")
            ' Rows are kept only when the account, its account type in the same currency, and the
            ' transaction type all exist. Transactions without such matches drop out of the
            ' report.
            sql.AppendLine("		SET @strsql = @strsql + ' ' + ' where am.actype = p.code and  Upper(p.currencyCode) = Upper(am.currencycode) and a.actype=p.code  and  am.acno = a.acno and  am.acno = a.acno and t.code = a.type '  ")
            ' The operator range is inclusive at both ends.
            sql.AppendLine("		SET @strsql = @strsql + ' and a.operator between ' + CAST(@Fromuser AS VARCHAR) + ' and ' + CAST(@touser AS VARCHAR)   ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @TrnType = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' and a.type<26 and a.type>0 and IsNull(a.SystemGenerated,0) <>1 '  ")
            sql.AppendLine("		END		  ")
            sql.AppendLine("		ELSE IF @TrnType = 2  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' and a.type<27 and a.type>0 and IsNull(a.SystemGenerated,0) = 1 '  ")
            sql.AppendLine("			If @pDayEB = 1  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @strsql = @strsql + ' and a.VoucherTakenFrom = 195 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			  ")
            sql.AppendLine("			If @pDayEB = 2  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @strsql = @strsql + ' and a.VoucherTakenFrom IN (191,192)'  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' and a.type<26 and a.type>0'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' @mCond is built once and reused in the second and third record sets. A filter added
            ' here therefore changes all three. The type and department filters are instead
            ' repeated separately in each query.
            sql.AppendLine("		SET @mCond = ' and a.auto>=' + CAST(@mSRec AS VARCHAR) + ' and a.auto<=' + CAST(@mERec AS VARCHAR) + ' ' + @mCuCond + ' and a.acno between ' + CAST(@mSacno AS VARCHAR(13)) + ' and ' + CAST(@mEacno AS VARCHAR(13))  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @mRepind = 1--credit cash  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.VoucherType <> 1038 AND a.Crdr=1 '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		ELSE IF @mRepind = 3--credit clearing  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=2 '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		ELSE IF @mRepind = 2--credit transfer  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.Amount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Amount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=3 '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		ELSE IF @mRepind = 4--debit cash  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.VoucherType <> 1038 AND a.Crdr=4 '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		ELSE IF @mRepind = 6--debit clearing  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.Currencyamount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Currencyamount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=5 '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		ELSE   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.Amount>=' + CAST(@mSAmt AS VARCHAR) + ' AND a.Amount<=' + CAST(@mEAmt AS VARCHAR) + ' AND a.Crdr=6 '  ")
            sql.AppendLine("		END		  ")
            sql.AppendLine("		SET @mCond = @mCond + ' AND  IsNull(a.Status,0)=0 AND a.Authorised = 1'  ")
            sql.AppendLine("		  ")
            ' A terminal of 9999 or above adds no entry-node filter.
            sql.AppendLine("		IF @mTerminal < 9999   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND A.entryNode=' + CAST(@mTerminal AS VARCHAR)  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @mSelType <> 0   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND A.type=' + CAST(@mSelType AS VARCHAR)  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' Date bounds are added only in monthly mode. In the daily case, the date conditions
            ' are not applied.
            sql.AppendLine("		IF @mMonthly = 1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			IF ISDATE(@mSDate)=1  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				 SET @mCond = @mCond + ' AND  a.TrnDate >= ''' + @strmSDate + ''''  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			IF ISDATE(@mEDate)=1  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				 SET @mCond = @mCond + ' AND  a.TrnDate <= ''' + @strmEDate + ''''  ")
            sql.AppendLine("			END				  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @mBranchCode <> 9999  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @mCond = @mCond + ' AND a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR)  ")
            sql.AppendLine("		END		  ")
            sql.AppendLine("		  ")
            ' With departments on, each operator is linked through users to a department row.
            ' @DeptSelection 1 narrows the result to the single department in @DeptVal.
            sql.AppendLine("		IF @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @Condition = @Condition + ' and userdeptcode=BrnDept.Code  and U1.code = a.operator'  ")
            sql.AppendLine("			IF @DeptSelection = 1  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				 SET @Condition = @Condition + ' and BrnDept.Code = ' + CAST(@DeptVal AS VARCHAR)  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' @Condition is used only by this detail query; the two summary queries rebuild the
            ' same department conditions inline.
            sql.AppendLine("		SET @strsql = @strsql + @mCond + @Condition --& mDep  ")
            sql.AppendLine("		  ")
            ' @mAccountwise 1 orders by currency, base type, account type and account. Value 2
            ' orders by currency and record number, using the AutoNo alias. Any other value leaves
            ' the row order unspecified.
            sql.AppendLine("		IF @mAccountwise = 1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' order BY a.currencycode,p.basetype,a.actype,a.acno'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE IF @mAccountwise = 2  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @strsql = @strsql + ' order BY a.currencycode,AutoNo'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		--SET @ParmDefinition =N'@a NVARCHAR(4000)'  ")
            sql.AppendLine("		--SET @tmpStr ='select @a'  ")
            sql.AppendLine("		--EXEC SP_EXECUTESQL @tmpStr ,@ParmDefinition ,@a=@strsql   ")
            ' This returns the first result set, the detail rows.
            sql.AppendLine("		EXEC(@strsql)  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		--------------SECOND RECORD SET---------  ")
            ' The summed column is Amount when @mRepind is 2 or 5, and currencyAmount otherwise.
            sql.AppendLine("		IF @mRepind=2 or @mRepind=5  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = 'select sum(a.Amount)as amount,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = 'select sum(a.currencyAmount)as amount,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' The count includes only rows with a non-NULL currency code. The sum and the count
            ' are both named amount, so readers must tell them apart by position.
            sql.AppendLine("		SET @tmpStr = @tmpStr + 'a.actype,p.accountname,p.alphacode,count(a.currencyCode) as amount,a.currencyCode '  ")
            sql.AppendLine("		IF @DeptStatus = 1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' ,' + CAST(@DeptStatus AS VARCHAR) + ' as DepartmentStatus,' + CAST(@DeptSelection AS VARCHAR) + ' as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName '		  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            ' STR right-justifies to ten characters, so STR(0) gives nine spaces followed by 0.
            ' Once concatenated into the SQL text, that still reads as the number 0.
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' ,' + STR (@DeptStatus) + ' as DepartmentStatus,' + CAST(@DeptSelection AS VARCHAR) + ' as DepartmentSelection,0 as DeptCode,'' '' as DeptName '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @mMonthly =1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' FROM #TmpTransactionScroll a,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' FROM ' + @mTBlName + ' a,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		SET @tmpStr = @tmpStr + 'accounts am,accounttype p,transactiontype t '  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		If @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ', branchdepartments BrnDept,users as U1'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		SET @tmpStr = @tmpStr + ' where Upper(am.CurrencyCode) = Upper(P.CurrencyCode) and  am.acno = a.acno and t.code = a.type '  ")
            ' @mCond is appended straight after the operator range, and the type filter follows
            ' it.
            sql.AppendLine("		SET @tmpStr = @tmpStr + ' And am.actype=p.code and a.actype=p.code and a.operator between ' + CAST(@Fromuser AS VARCHAR) + ' and ' + CAST(@touser AS VARCHAR) + ' ' + @mCond  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @TrnType = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and a.type<26 and a.type>0 and IsNull(a.SystemGenerated,0)<>1 '  ")
            sql.AppendLine("		END		  ")
            sql.AppendLine("		ELSE IF @TrnType = 2  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and a.type<27 and a.type>0 and IsNull(a.SystemGenerated,0)=1 '  ")
            sql.AppendLine("			If @pDayEB = 1   ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @tmpStr = @tmpStr + ' and a.VoucherTakenFrom = 195 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			If @pDayEB = 2  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @tmpStr = @tmpStr + ' and a.VoucherTakenFrom IN (191,192) '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and a.type<26 and a.type>0'  ")
            sql.AppendLine("		END		  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		If @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and userdeptcode=BrnDept.Code  and U1.code = a.operator'  ")
            sql.AppendLine("			If @DeptSelection = 1  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @tmpStr = @tmpStr + ' and BrnDept.Code = ' + CAST(@DeptVal AS VARCHAR)   ")
            sql.AppendLine("			END  ")
            ' With departments on, totals are grouped per department as well as per account type
            ' and currency. The output is ordered by currency and then account type.
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' group by BrnDept.code,BrnDept.descr,a.actype,p.alphacode,p.accountname,a.currencyCode order by a.currencycode,a.actype'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' group by a.actype,p.alphacode,p.accountname,a.currencyCode order by a.currencycode,a.actype'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("	  ")
            sql.AppendLine("		--SET @ParmDefinition =N'@a NVARCHAR(4000)'  ")
            sql.AppendLine("		--SET @strsql ='select @a'  ")
            sql.AppendLine("		--EXEC SP_EXECUTESQL @strsql ,@ParmDefinition ,@a=@tmpStr   ")
            sql.AppendLine("		  ")
            ' This returns the second result set, the totals by account type.
            sql.AppendLine("		EXEC(@tmpStr)  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		--------------THIRD RECORD SET---------  ")
            ' The third set uses the same rule as the second for choosing which amount column to
            ' sum.
            sql.AppendLine("		IF @mRepind=2 or @mRepind=5  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = 'select sum(a.Amount)as amount,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = 'select sum(a.currencyAmount)as amount,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("				  ")
            ' This count includes rows with a non-NULL amount, whereas the second set counts
            ' non-NULL currency codes.
            sql.AppendLine("		SET @tmpStr = @tmpStr + 't.name,count(a.currencyAmount)as amount,a.currencyCode '  ")
            sql.AppendLine("		If @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' ,' + CAST(@DeptStatus AS VARCHAR) + ' as DepartmentStatus,' + CAST(@DeptSelection AS VARCHAR) + ' as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' ,' + CAST(@DeptStatus AS VARCHAR) + ' as DepartmentStatus,' + CAST(@DeptSelection AS VARCHAR) + ' as DepartmentSelection,0 as DeptCode,'' '' as DeptName '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		IF @mMonthly = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' from #TmpTransactionScroll a,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' from ' + @mTBlName + ' a,'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		SET @tmpStr = @tmpStr + 'accounts am,accounttype p,transactiontype t'  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		If @DeptStatus = 1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ', branchdepartments BrnDept,users as U1'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		SET @tmpStr = @tmpStr + ' where am.actype = p.code and Upper(am.CurrencyCode) = Upper(P.CurrencyCode) and  am.acno = a.acno and t.code = a.type '  ")
            sql.AppendLine("		SET @tmpStr = @tmpStr + ' and am.actype=p.code and a.actype=p.code and a.operator between ' + CAST(@Fromuser AS VARCHAR) + ' and ' + CAST(@touser AS VARCHAR) + '  ' + @mCond  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		If @TrnType = 1   ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and a.type<26 and a.type>0 and IsNull(a.SystemGenerated,0) <>1 '  ")
            sql.AppendLine("		END		  ")
            sql.AppendLine("		ELSE IF @TrnType = 2  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and a.type<27 and a.type>0 and IsNull(a.SystemGenerated,0) = 1 '  ")
            sql.AppendLine("			If @pDayEB = 1   ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @tmpStr = @tmpStr + ' and a.VoucherTakenFrom = 195 '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("			If @pDayEB = 2  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @tmpStr = @tmpStr + ' and a.VoucherTakenFrom in (191,192) '  ")
            sql.AppendLine("			END  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and a.type<26 and a.type>0 '  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		If @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' and userdeptcode=BrnDept.Code  and U1.code = a.operator'  ")
            sql.AppendLine("			If @DeptSelection = 1  ")
            sql.AppendLine("			BEGIN  ")
            sql.AppendLine("				SET @tmpStr = @tmpStr + ' and BrnDept.Code =' + CAST(@DeptVal AS VARCHAR)   ")
            sql.AppendLine("			END  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            sql.AppendLine("		If @DeptStatus = 1  ")
            sql.AppendLine("		BEGIN  ")
            ' Totals are grouped by transaction type name and currency, and by department when
            ' departments are on. They are ordered by currency only.
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' group by BrnDept.code,BrnDept.descr,t.name,a.currencyCode order by a.currencycode'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		ELSE  ")
            sql.AppendLine("		BEGIN  ")
            sql.AppendLine("			SET @tmpStr = @tmpStr + ' group by t.name,a.currencyCode order by a.currencycode'  ")
            sql.AppendLine("		END  ")
            sql.AppendLine("		  ")
            ' This returns the third result set, the totals by transaction type.
            sql.AppendLine("		EXEC(@tmpStr)  ")
            sql.AppendLine("		  ")
            sql.AppendLine("	 END  ")

            ' A return value of 1 marks success once all three result sets have been produced.
            sql.AppendLine("	 SET NOCOUNT OFF;   ")
            sql.AppendLine("	 Return 1   ")
            sql.AppendLine(" End Try   ")
            ' Any error in the body jumps here and is re-raised with its captured message,
            ' severity and state. Result sets already returned before the error stay with the
            ' caller.
            sql.AppendLine(" BEGIN CATCH 	   ")
            sql.AppendLine("	 DECLARE @ErrorMessage NVARCHAR(4000);   ")
            sql.AppendLine("	 DECLARE @ErrorSeverity INT;   ")
            sql.AppendLine("	 DECLARE @ErrorState INT;   ")
            sql.AppendLine("	 SET NOCOUNT OFF;   ")
            sql.AppendLine("	 SELECT    ")
            sql.AppendLine("	 @ErrorMessage = ERROR_MESSAGE(),  ")
            sql.AppendLine("	 @ErrorSeverity = ERROR_SEVERITY(),   ")
            sql.AppendLine("	 @ErrorState = ERROR_STATE();   ")
            sql.AppendLine("	 RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)   ")
            ' The return value of 0 is reached only after the error has been raised.
            sql.AppendLine("	 Return 0   ")
            sql.AppendLine(" END CATCH   ")

            ' The whole definition is sent in one call. It must remain a single batch with no GO
            ' separators, since GO is a client-tool command and not T-SQL.
            ExecuteQuery(sql.ToString, True, 180)

            sql = Nothing


            ' Any failure above is thrown wrapped by LANVOVEXError instead of being reported
            ' through the return value.
            Return True
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "CreateClgScrollStoredProc", "DataCommon", True)
        End Try
    End Function

#End Region


#End Region


End Class
