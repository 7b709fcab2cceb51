' Installs on the database a stored procedure that builds a profit and loss statement. The whole
' T-SQL text is assembled in a StringBuilder, and blnLandScape decides at build time between a
' portrait and a landscape variant whose working tables differ. The VB part first checks that
' BankParameters shows the system lock set and, when asked, that the reporting server answers. It
' then stores that choice in the shared blnUseReportingServer field, drops the existing procedure
' of the chosen name and submits the new definition. At run time the procedure fills #PL for the
' requested date and branch, optionally restates amounts in one currency, and walks group,
' subgroup and account number ranges with nested cursors. Groups up to 50 go into #ProfitLoss and
' groups above 50 into #PLIncome, which is then merged into #ProfitLoss below or beside the first
' rows and returned ordered by SRNO.
Option Strict Off
Option Explicit On

Imports System.Data
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports System.Transactions
Imports System.Math

Imports VstlCKBarcode128


Partial Public Class DataCommon


    ''' <summary>
    ''' Drops and recreates either VSTL_REPProfitLoss (portrait) or VSTL_REPProfitLossLandScape, and
    ''' only the chosen variant is touched. Returns False with poutErrMsg set when the bank is not
    ''' locked for day-end or a requested reporting server cannot be reached. Any other failure is
    ''' thrown, wrapped by LANVOVEXError.
    ''' </summary>
    Public Function CreateProfitLossStoredProc(ByRef poutErrMsg As String, ByVal blnLandScape As Boolean, ByVal blnReportServer As Boolean) As Boolean

        ' The two checks below report through poutErrMsg, but any failure in a database call
        ' reaches the Catch. The drop and the create are separate calls with nothing enclosing
        ' them, so a failure during the create leaves the chosen procedure missing until the
        ' method runs again successfully.
        Try


            ' Starts at 0, so an empty BankParameters result leaves it at 0 and the method takes
            ' the day-end refusal below.
            Dim vLockVarCnt As Integer
            ' isnull maps a NULL systemlock to 0, which the test below treats exactly like an
            ' unlocked bank.
            Dim strQuery As String = "select isnull(systemlock,0) from bankparameters"
            ' The trailing True argument is passed through unchanged to OpenDataTable, as in the
            ' other calls of this class that read a single value.
            Dim tblQueryResults As DataTable = OpenDataTable(strQuery, "", True)

            ' Only the first row is read and any further rows are ignored. With Option Strict Off,
            ' CType converts the database value to Integer, so any non-zero lock value, such as 1,
            ' lets the method continue.
            If tblQueryResults.Rows.Count > 0 Then
                vLockVarCnt = CType(tblQueryResults.Rows(0).Item(0), Integer)
            End If

            tblQueryResults = Nothing

            ' A zero here comes from three cases: no row, a NULL lock or a stored 0. The method
            ' stops before any procedure is dropped, so the existing definition stays as it was
            ' and the result is False.
            If vLockVarCnt = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If

            ' Because of AndAlso, IsReportingServerLive is called only when a reporting server was
            ' requested. With blnReportServer False no connection test happens and the method goes
            ' on.
            If blnReportServer = True AndAlso Not IsReportingServerLive() Then
                poutErrMsg = "Reporting Server Not Found, Please check Report Connection"
                Return False
            End If

            ' The field is assigned only after both checks pass, so a refused call leaves the
            ' previous setting unchanged. It is in place before ExecuteQuery runs at the end, and
            ' it stays set after the method returns, whatever the outcome of the create.
            blnUseReportingServer = blnReportServer


            ' Only the variant being rebuilt is dropped; the other variant keeps whatever
            ' definition it had. The existence test avoids a drop error when the procedure was
            ' never created, and the drop itself is needed because CREATE PROCEDURE fails when the
            ' name already exists.
            If blnLandScape = False Then
                If CheckStoredProcedureExists("VSTL_REPProfitLoss") Then
                    DropStoredProcedure("VSTL_REPProfitLoss")
                End If
            Else
                If CheckStoredProcedureExists("VSTL_REPProfitLossLandScape") Then
                    DropStoredProcedure("VSTL_REPProfitLossLandScape")
                End If
            End If

            ' Each AppendLine ends its piece with a line break. The generated text holds many '--'
            ' comments such as '--END IF', and without the breaks such a comment would swallow the
            ' statement on the following line.
            Dim sb As New StringBuilder

            ' The procedure name is fixed here from blnLandScape, so the portrait and landscape
            ' procedures can both exist in the database, each with its own temporary table layout.
            If blnLandScape = False Then
                sb.AppendLine("CREATE PROCEDURE [dbo].[VSTL_REPProfitLoss] ")
            Else
                sb.AppendLine("CREATE PROCEDURE [dbo].[VSTL_REPProfitLossLandScape] ")
            End If

            ' Every parameter except @Date has a default, so a caller can pass only the date.
            ' @BranchCode 0 selects the bank-wide tables, while a non-zero code restricts every
            ' source query to that branch.
            sb.AppendLine("( ")
            sb.AppendLine("    @Date             DateTime,")
            sb.AppendLine("    @BranchCode         int = 0, ")
            sb.AppendLine("    @CurrencyCode         nvarchar(5) = '',  ") 'Currency Code To GENERATE thetrail Bal for, Blank for all Currencies
            sb.AppendLine("    @Consolidated         bit = 0,   ") 'This is to Convert The Currencies to Consolidated (in terms of @ConsoleCurrency )
            sb.AppendLine("    @ConsoleCurrency     nvarchar(5) = '',  ") 'The Currency into which to Consolidate in Consolidated Form
            ' @blnLandscape chooses the merge at run time, while blnLandScape in VB has already
            ' chosen the #ProfitLoss and #PLIncome layouts; they are separate values supplied at
            ' different times.
            sb.AppendLine("    @blnLandscape         bit = 0, ")
            sb.AppendLine("    @blnBalanceBeforePLInit bit = 0, ")
            ' @bTrialBalForAllBranches replaces each heading and account line with a per-branch
            ' breakdown; @blnBalanceBeforePLInit prefers ledger tables whose names carry the
            ' four-digit year of the report date.
            sb.AppendLine("    @bTrialBalForAllBranches bit = 0 ")
            sb.AppendLine(") ")

            ' WITH ENCRYPTION stops SQL Server from returning the definition through sp_helptext
            ' or the catalog views, so changes to the procedure are made here in the builder.
            sb.AppendLine("With ENCRYPTION  ")
            sb.AppendLine("AS ")
            ' SET NOCOUNT ON keeps the many cursor inserts and updates from sending row count
            ' messages, so the client is left with the final SELECT of #ProfitLoss as its result.
            sb.AppendLine("SET NOCOUNT ON ")

            ' @ErrorMsg is declared outside the TRY so the CATCH block at the end can fill and
            ' raise it.
            sb.AppendLine("DECLARE @ErrorMsg                nvarchar(500) ")
            sb.AppendLine("BEGIN TRY ")

            ' @strQuery carries every piece of dynamic SQL, and @mSQL holds the per-branch SELECT
            ' that is later wrapped into a cursor declaration; both are limited to 1000
            ' characters.
            sb.AppendLine("    DECLARE @strQuery             nvarchar(1000) ")
            sb.AppendLine("    DECLARE @mSQL                 nvarchar(1000) ")
            sb.AppendLine("    DECLARE @HoWorkingDate         DateTime ")
            sb.AppendLine("    DECLARE @WorkingDate        DateTime ")
            sb.AppendLine("    DECLARE @vrTrialBalDate     DateTime ")
            sb.AppendLine("    DECLARE @strGLTblName         nvarchar(50) ")
            ' @lRcds first holds the currency history row count and later the number of first-pass
            ' rows before the merge.
            sb.AppendLine("    DECLARE @lRcds                 int             ; SET @lRcds = 0 ")
            sb.AppendLine("    DECLARE @strCurrTable         nvarchar(50) ")
            sb.AppendLine("    DECLARE @dblNotRate         float             ; SET @dblNotRate = 0 ")
            sb.AppendLine("    DECLARE @DivideBy             int             ; SET @DivideBy = 0 ")
            ' @lngSrNo is the single serial counter for every row written to #ProfitLoss and
            ' #PLIncome. As a smallint it counts up to 32767; one more increment raises an
            ' overflow error that ends in the CATCH.
            sb.AppendLine("    DECLARE @lngSrNo            smallint        ; SET @lngSrNo = 0 ")
            sb.AppendLine("    DECLARE @strMainTable        nvarchar(50) ")
            sb.AppendLine("    DECLARE @strTableName        nvarchar(50) ")
            sb.AppendLine("    DECLARE @strDumyTableName    nvarchar(50) ")
            sb.AppendLine("    DECLARE @GroupIsSubGroup1 int ")

            ' If BankParameters has no row, @HoWorkingDate stays NULL, and the date conditions
            ' below test for that explicitly. @Workingdate starts as this bank-wide date and is
            ' replaced later by the branch's own date when @BranchCode is non-zero.
            sb.AppendLine("    SELECT @HoWorkingDate = WorkingDate FROM BankParameters ")
            sb.AppendLine("    SET @Workingdate = @HoWorkingDate ")

            ' Of these three names only @strTableName is spliced into dynamic SQL, in the currency
            ' conversion updates; the temporary table names are written literally everywhere else.
            sb.AppendLine("    SET @strMainTable = '#ProfitLoss' ")
            sb.AppendLine("    SET @strTableName = '#PL' ")
            sb.AppendLine("    SET @strDumyTableName = '#PLIncome' ")

            sb.AppendLine("    --<<<Crate Table  ")
            If blnLandScape = False Then
                ' SRNO is the primary key, so every insert needs a fresh number, which is why
                ' @lngSrNo is incremented before each insert. Acno holds numbers with
                ' 9999002000000 removed, for example 12300 for account 9999002012300, or 12000 for
                ' a group heading.
                sb.AppendLine("            CREATE TABLE #ProfitLoss ( ")
                sb.AppendLine("            [Acno] [int] NOT NULL , [Particulars] [varchar] (90) Not Null , [Amount] [money] NOT NULL , ")
                sb.AppendLine("            [SubTotal] [money] NOT NULL , [MainTotal] [money] NOT NULL , ")
                sb.AppendLine("            [Flag] [varchar] (15) ,[SRNO] [int] NOT NULL,[LineType] tinyint , ")
                sb.AppendLine("            Primary Key (SRNO)) ON [PRIMARY] ")
            Else
                ' The landscape layout adds Acno1 through MainTotal1 so that a second-pass row can
                ' share a line with a first-pass row. These columns are nullable, because
                ' first-pass rows are inserted without them and filled only during the merge; here
                ' SRNO precedes Flag.
                sb.AppendLine("            CREATE TABLE #ProfitLoss ( ")
                sb.AppendLine("            [Acno] [int] NOT NULL , [Particulars] [varchar] (90) NOT NULL , [Amount] [money] NOT NULL , ")
                sb.AppendLine("            [SubTotal] [money] NOT NULL , [MainTotal] [money] NOT NULL , [Acno1] [int]  , ")
                sb.AppendLine("            [Particulars1] [varchar] (90) , [Amount1] [money] , [SubTotal1] [money] , ")
                sb.AppendLine("            [MainTotal1] [Money] ,[SRNO] [int] NOT NULL, [Flag] [varchar] (15), [LineType] [tinyint] Default 0  ")
                sb.AppendLine("            Primary Key (SRNO)) ON [PRIMARY] ")
            End If
            sb.AppendLine("    Execute SP_ExecuteSQL @strQuery ")


            If blnLandScape = False Then
                ' #PLIncome collects the second pass separately so the merge at the end can either
                ' append it or pair it with the first-pass rows. The merge reads it with SELECT *,
                ' so column order matters; in portrait, Flag comes before SRNO.
                sb.AppendLine("            CREATE TABLE #PLIncome ( ")
                sb.AppendLine("            [Acno] [int] NOT NULL , [Particulars] [varchar] (90) Default ' ', [Amount] [money] NOT NULL Default 0 , ")
                sb.AppendLine("            [SubTotal] [money] NOT NULL Default 0 , [MainTotal] [money] NOT NULL Default 0 , ")
                sb.AppendLine("            [Flag] [varchar] (15) ,[SRNO] [int] NOT NULL,[LineType] tinyint, ")
                sb.AppendLine("            Primary Key (SRNO) ) ON [PRIMARY] ")
            Else
                ' In the landscape layout SRNO comes before Flag, and the landscape merge fetches
                ' its variables in exactly that order.
                sb.AppendLine("            CREATE TABLE #PLIncome ( ")
                sb.AppendLine("            [Acno] [int] NOT NULL , [Particulars] [varchar] (90) Default ' ', [Amount] [money] NOT NULL Default 0, ")
                sb.AppendLine("            [SubTotal] [money] NOT NULL  Default 0, [MainTotal] [money] NOT NULL  Default 0,  ")
                sb.AppendLine("            [SRNO] [int] NOT NULL , [Flag] [varchar] (15),[LineType] tinyint, ")
                sb.AppendLine("            Primary Key (SRNO) ) ON [PRIMARY] ")
            End If

            sb.AppendLine("    Execute SP_ExecuteSQL @strQuery ")

            sb.AppendLine("    -->>>Crate Table  ")

            ' @vrTrialBalDate is the date used by the per-branch queries; it takes @Date when one
            ' is given and the bank working date otherwise. It is fixed here, before @Workingdate
            ' may switch to a branch date, and later comparisons between the two decide current or
            ' dated branch balances.
            sb.AppendLine("    SET @vrTrialBalDate = @Workingdate ")
            ' IsDate returns 0 for a NULL @Date, so passing NULL reports as of the bank working
            ' date.
            sb.AppendLine("    IF IsDate(@Date) = 1 ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("               SET @vrTrialBalDate = @Date ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --END IF ")

            sb.AppendLine("    --<< Date Condition 1 Start<<< ")
            ' #PL is created here, in the procedure's own scope, because a temporary table created
            ' inside sp_executesql would be dropped when that call returns; the dynamic insert
            ' below can see a table created by its caller. The primary key on acno means duplicate
            ' account numbers in the source rows make that insert fail.
            sb.AppendLine("    Create Table #PL (Actype smallint, Name varchar(50),currencycode varchar(5), BranchCode int, Acno Numeric(15), ContraAcno Numeric(15), pclg money, rbal money, opbal money primary key(acno)) ")
            sb.AppendLine("     ")
            ' Date condition 1 covers a missing @Date or one equal to the bank working date and
            ' reads balances straight from the ledger tables. Condition 2 is its exact complement
            ' for a given date, so exactly one of them builds @strQuery: a NULL @Date always lands
            ' here, and a given date with a NULL @HoWorkingDate always goes to condition 2.
            sb.AppendLine("    IF IsDate(@Date) = 0 Or (IsDate(@Date) = 1 And @Date = @HoWorkingDate And @HoWorkingDate is not null) ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("            IF @BranchCode = 0 ")
            sb.AppendLine("                BEGIN ")
            ' With @blnBalanceBeforePLInit set, the table named GLPL followed by the four-digit
            ' year of @Date is read when dbo.CheckTableExists reports it, and plain GLPL
            ' otherwise.
            sb.AppendLine("                    SET @strGLTblName = 'GLPL'     ")
            sb.AppendLine("                    IF @blnBalanceBeforePLInit = 1     ")
            sb.AppendLine("                         BEGIN ")
            sb.AppendLine("                            SET @strGLTblName = 'GLPL' + cast(YEAR(@Date) as varchar(4)) ")
            sb.AppendLine("                               IF dbo.CheckTableExists(@strGLTblName) = 0 ")
            sb.AppendLine("                                  BEGIN ")
            sb.AppendLine("                                    SET @strGLTblName = 'GLPL' ")
            sb.AppendLine("                                END     ")
            sb.AppendLine("                               --END IF ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                      --END IF          ")

            ' Bank-wide current figures take rbal from ClearBalance, pclg from PendingClg and the
            ' opening balance from accounts. Only accounts with actype 2 and a status other than 9
            ' are loaded, a NULL status counting as 0. The table name is concatenated into the
            ' text, so it must be a valid identifier.
            sb.AppendLine("                       SET @strQuery = 'Insert Into #PL Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, isnull(g.PendingClg,0) as pclg, isnull(g.ClearBalance,0) as rbal, ")
            sb.AppendLine("                       a.OpeningBalance as opBal from ' + @strGLTblName + ' G, accounts a where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 ' ")
            sb.AppendLine("                END ")
            sb.AppendLine("            ELSE --IF @BranchCode <> 0 ")
            sb.AppendLine("                BEGIN ")
            ' For one branch the branch ledger is read instead: pclg is fixed at 0 and both rbal
            ' and the opening balance come from the ledger row.
            sb.AppendLine("                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                    IF @blnBalanceBeforePLInit = 1     ")
            sb.AppendLine("                         BEGIN             ")
            sb.AppendLine("                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@Date) as varchar(4)) ")
            sb.AppendLine("                               IF dbo.CheckTableExists(@strGLTblName) = 0 ")
            sb.AppendLine("                                  BEGIN ")
            sb.AppendLine("                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                END     ")
            sb.AppendLine("                               --END IF ")
            sb.AppendLine("                          END ")
            sb.AppendLine("                    --END IF ")

            sb.AppendLine("                     SET @strQuery = 'Insert into #PL Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal  ")
            ' str(@BranchCode) right-aligns the number in a ten-character field; the leading
            ' spaces do no harm inside the comparison.
            sb.AppendLine("                    from ' + @strGLTblName + ' G, accounts a where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 and g.BranchCode = ' + str(@BranchCode) ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END IF ")

            ' The currency filter is appended after the IF, so it applies to both the bank-wide
            ' and the branch query. It is skipped when consolidating, because every currency is
            ' then wanted.
            sb.AppendLine("            IF @Consolidated = 0 And @CurrencyCode <> '' ")
            sb.AppendLine("                BEGIN ")
            ' A row passes when its currency matches or when its account number modulo 1000000
            ' ends in 00. For 9999002012300 the remainder 12300 gives 300 and then 0, so it stays;
            ' 9999002012345 gives 345 and 45 and stays only on a currency match. replace doubles
            ' any quote in the code so it remains one string literal.
            sb.AppendLine("                    SET @strQuery  = @strQuery  + ' And (a.currencycode=''' + replace(@CurrencyCode,'''','''''') + ''' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)' ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END IF ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --END IF  ")
            sb.AppendLine("    -->> Date Condition 1 End>>   ")

            sb.AppendLine("    --<< Date Condition 2 Start<<< ")
            ' Condition 2 serves dated reports: balances for @Date come from the Balances table
            ' matched on account and branch, while names and account numbers still come from the
            ' ledger and accounts.
            sb.AppendLine("    IF IsDate(@Date) = 1 And (@HoWorkingDate is Null Or @Date <> @HoWorkingDate) ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("            IF @BranchCode = 0 ")
            sb.AppendLine("                BEGIN ")
            ' The Balances join is assigned first; the block below may replace it completely,
            ' which is why the currency filter and the ORDER BY are appended only after that
            ' choice.
            sb.AppendLine("                    SET @strQuery = 'Insert into #PL Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, ")
            sb.AppendLine("                    isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, ")
            sb.AppendLine("                    isnull(b.closingbalance,0) as rbal, ")
            sb.AppendLine("                    b.OpeningBalance as opBal ")
            sb.AppendLine("                    from GLPL G, accounts a , Balances b ")
            sb.AppendLine("                    where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 ")
            sb.AppendLine("                    and a.acno = b.acno and g.branchcode = b.branchcode ")
            ' Style 101 renders @Date as mm/dd/yyyy text, dropping any time of day, and the
            ' dynamic query compares trndate with it; SQL Server reads that literal as a date
            ' under the default month-day-year setting.
            sb.AppendLine("                    and b.trndate = ''' + convert(varchar(10),@Date,101) + '''' ")

            ' With @blnBalanceBeforePLInit set and a year table present, rbal comes from the year
            ' table's ClearBalance while the opening balance still comes from Balances for @Date.
            ' Without the year table the query above stands.
            sb.AppendLine("                    IF @blnBalanceBeforePLInit = 1     ")


            sb.AppendLine("                          BEGIN ")
            sb.AppendLine("                            SET @strGLTblName = 'GLPL' + cast(YEAR(@Date) as varchar(4)) ")
            sb.AppendLine("                             IF dbo.CheckTableExists(@strGLTblName) = 1 ")
            sb.AppendLine("                                   BEGIN ")

            sb.AppendLine("                                    SET @strQuery = 'Insert into #PL Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, ")
            sb.AppendLine("                                    isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, ")
            sb.AppendLine("                                    isnull(G.ClearBalance,0) as rbal, ")
            sb.AppendLine("                                    B.OpeningBalance as opBal ")
            sb.AppendLine("                                    from ' + @strGLTblName + ' G, accounts a , Balances b ")
            sb.AppendLine("                                    where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 ")
            sb.AppendLine("                                    and a.acno = b.acno and g.branchcode = b.branchcode ")
            sb.AppendLine("                                    and b.trndate = ''' + convert(varchar(10),@Date,101 ) + '''' ")

            sb.AppendLine("                                   END     ")
            sb.AppendLine("                             --END IF ")
            sb.AppendLine("                           END  ")
            sb.AppendLine("                    --END IF          ")


            sb.AppendLine("                    IF @Consolidated = 0 And @CurrencyCode <> '' ")
            sb.AppendLine("                        BEGIN     ")

            ' The same currency filter as in condition 1, placed inside each branch of condition 2
            ' so that it precedes the ORDER BY added next.
            sb.AppendLine("                            SET @strQuery = @strQuery + ' And (a.currencycode=''' + replace(@CurrencyCode,'''','''''') + ''' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)' ")

            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF ")
            ' Storing rows through INSERT ... SELECT gives #PL no lasting order; the account
            ' detail cursors later sort by acno themselves.
            sb.AppendLine("                    SET @strQuery = @strQuery + ' order by G.Acno, G.BranchCode ' ")
            sb.AppendLine("                END ")
            sb.AppendLine("             ELSE --@BranchCode <> 0 ")
            sb.AppendLine("                BEGIN ")
            ' The branch version joins the branch ledger to Balances and restricts to the branch
            ' both on the ledger and on Balances.
            sb.AppendLine("                    SET @strQuery = 'Insert into #PL Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, ")
            sb.AppendLine("                    isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, ")
            sb.AppendLine("                    b.ClosingBalance as rbal,b.OpeningBalance as opBal ")
            sb.AppendLine("                    From BranchGLPL G, accounts a, balances b ")
            sb.AppendLine("                    where a.acno = g.acno and a.actype = 2 ")
            sb.AppendLine("                    and IsNull(a.status,0) <> 9 and g.BranchCode = ' + str(@BranchCode) + ' ")
            sb.AppendLine("                    and a.acno = b.acno and g.branchcode = b.branchcode ")
            sb.AppendLine("                    and b.trndate = ''' + convert(varchar(10),@Date,101 ) + ''' ")
            sb.AppendLine("                    and b.branchcode = ' + str(@BranchCode) ")

            ' When a year table exists on this branch path, the query switches to it and drops the
            ' Balances join, so both balances come from the year table and @Date no longer chooses
            ' the row.
            sb.AppendLine("                    IF @blnBalanceBeforePLInit = 1     ")


            sb.AppendLine("                          BEGIN             ")
            sb.AppendLine("                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@Date) as varchar(4)) ")
            sb.AppendLine("                            IF dbo.CheckTableExists(@strGLTblName) = 1  ")
            sb.AppendLine("                                BEGIN ")
            'Below Approach is for individual branches
            sb.AppendLine("                                    SET @strQuery = 'Insert into #PL Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, ")
            sb.AppendLine("                                    isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, ")
            sb.AppendLine("                                    G.ClosingBalance as rbal,G.OpeningBalance as opBal ")
            sb.AppendLine("                                    From ' + @strGLTblName + ' G, accounts a ")
            sb.AppendLine("                                    where a.acno = g.acno and a.actype = 2 ")
            sb.AppendLine("                                    and IsNull(a.status,0) <> 9 and g.BranchCode = ' + str(@BranchCode) ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                              --END IF ")
            sb.AppendLine("                           END ")
            sb.AppendLine("                    --END IF ")

            sb.AppendLine("                    IF @Consolidated = 0 And @CurrencyCode <> ''  ")
            sb.AppendLine("                          BEGIN             ")
            sb.AppendLine("                            SET @strQuery = @strQuery + ' And (a.currencycode=''' + replace(@CurrencyCode,'''','''''') + ''' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)' ")
            sb.AppendLine("                           END ")
            sb.AppendLine("                    --END IF ")

            sb.AppendLine("                    SET @strQuery = @strQuery + ' order by G.Acno, G.BranchCode ' ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END IF (Of Else) ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --END IF ")
            sb.AppendLine("    --<< Date Condition 2 End<<< ")
            sb.AppendLine("    --<<Execute select Into ")
            ' One sp_executesql call runs whichever query the date conditions built, filling #PL
            ' before anything reads it.
            sb.AppendLine("    Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("    -->> ")
            sb.AppendLine("     ")
            ' #TCCY123 is created on every run, but only the dated consolidation path fills it,
            ' with that day's rates from currencyhistory.
            sb.AppendLine("    Create Table #TCCY123 (code varchar(5),notrate money) ")
            sb.AppendLine("     ")

            ' Consolidation needs both the flag and a target currency; with either missing, #PL
            ' keeps each account's own currency amounts.
            sb.AppendLine("    IF @Consolidated = 1 And @ConsoleCurrency <> '' ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("            SET @lRcds = 0 ")
            sb.AppendLine("            SET @strCurrTable = 'currency' ")

            ' When @Date differs from the bank working date, that day's rates are copied into
            ' #TCCY123 and used if any were found. Otherwise, including when either date is NULL
            ' so the comparison is not true, the currency table supplies the rates.
            sb.AppendLine("            IF @Date <> @HoWorkingDate ")
            sb.AppendLine("                BEGIN ")
            sb.AppendLine("                      SET @strQuery = 'Insert into #TCCY123 select code,isnull(notrate,0) as notrate from currencyhistory where applcableratedate=''' + convert(varchar(10),@Date,101 ) + '''' ")
            sb.AppendLine("                    Execute SP_ExecuteSQL @strQuery ")
            ' A zero count leaves @strCurrTable at 'currency', so a day without history rates
            ' falls back to the current rates.
            sb.AppendLine("                    SET @lRcds=@@Rowcount ")
            sb.AppendLine("                    IF @lRcds > 0 ")
            sb.AppendLine("                        BEGIN ")
            sb.AppendLine("                            SET @strCurrTable = '#TCCY123' ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF                 ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END IF ")

            ' The first update multiplies each row by the rate of its account's currency. The join
            ' is inner, so a row whose currency has no rate row keeps its amounts. For example,
            ' 100 in a currency whose rate is 2 becomes 200.
            sb.AppendLine("            SET @strQuery = 'update ' + @strTableName + ' set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate  ")
            sb.AppendLine("            from ' + @strTableName + ' t, accounts a, ' + @strCurrTable + ' c where t.acno = a.acno and a.currencycode = c.code' ")
            sb.AppendLine("            Execute SP_ExecuteSQL @strQuery ")

            ' The second update divides every row by the target currency's rate, read by a
            ' subquery for each column; continuing the example, 200 with a target rate of 4
            ' becomes 50. If the target code has no rate row the subquery yields NULL and the
            ' balances become NULL, which the later isnull calls read as 0; isnull(notrate,1)
            ' covers only a stored NULL rate.
            sb.AppendLine("            SET @strQuery = 'update ' + @strTableName + ' set rbal = rbal / (select isnull(notrate,1) from ' + @strCurrTable + ' where code=''' + replace(@ConsoleCurrency,'''','''''') + '''), pclg = pclg / (select isnull(notrate,1) from ' + @strCurrTable + ' where code=''' + replace(@ConsoleCurrency,'''','''''') + '''), opbal = opbal / (select isnull(notrate,1) from ' + @strCurrTable + ' where code=''' + replace(@ConsoleCurrency,'''','''''') + ''')' ")
            sb.AppendLine("            Execute SP_ExecuteSQL @strQuery ")

            sb.AppendLine("        END ")
            sb.AppendLine("    --END IF ")

            sb.AppendLine("     ")
            ' For a single branch, @Workingdate becomes that branch's working date, so comparisons
            ' with @vrTrialBalDate follow the branch's calendar. If the branch has no BranchMaster
            ' row, the assignment finds nothing and the bank date remains.
            sb.AppendLine("    IF @BranchCode <> 0 ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("            SELECT @Workingdate = WorkingDate FROM BranchMaster where Code = @BranchCode ")
            sb.AppendLine("            --IF @Date < @Workingdate ")
            sb.AppendLine("            --    BEGIN ")
            sb.AppendLine("            --        Call AdjustValueDating(pDate, vWorkingdate, pBranchCode) ")
            sb.AppendLine("            --    END ")
            sb.AppendLine("            --END IF ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --END IF   ")

            ' These variables receive cursor columns. Being float, the running totals are kept in
            ' float and converted back to money when inserted.
            sb.AppendLine("    DECLARE @Actype1 int                                                    ; SET @Actype1 = 0 ")
            sb.AppendLine("    DECLARE @Name1 nvarchar(200) ")
            sb.AppendLine("    DECLARE @currencycode1 nvarchar(5) ")
            sb.AppendLine("    DECLARE @BranchCode1 int                                            ; SET @BranchCode1 = 0 ")
            sb.AppendLine("    DECLARE @Acno1 Bigint                                                    ; SET @Acno1 = 0 ")
            sb.AppendLine("    DECLARE @pclg1 float                                                    ; SET @pclg1 = 0 ")
            sb.AppendLine("    DECLARE @rbal1 float                                                    ; SET @rbal1 = 0 ")
            sb.AppendLine("    DECLARE @opBal1 float                                                    ; SET @opBal1 = 0 ")


            sb.AppendLine("    --<<<Create Expense Side <<<< ")
            ' @MainAcNo holds the group number for the whole group loop, while @tmpAcno first
            ' holds the group number and is then reused for each stripped account number. Subgroup
            ' ranges are therefore computed from @MainAcNo.
            sb.AppendLine("    DECLARE @MainAcNo Bigint                                    ; SET @MainAcNo = 0 ")
            sb.AppendLine("    DECLARE @tmpAcno     Bigint                                    ; SET @tmpAcno = 0 ")
            ' @GroupRunningTot collects every amount written for the current group and ends up in
            ' MainTotal; @SubGroupRunningTot further down does the same per subgroup and ends up
            ' in SubTotal.
            sb.AppendLine("    DECLARE @GroupRunningTot Float                        ; SET @GroupRunningTot = 0 ")
            ' @lSubGrpRcd counts, in all-branches mode, the accounts of a subgroup whose balance
            ' is non-zero; it decides whether the subgroup total gets a line of its own.
            sb.AppendLine("    DECLARE @lSubGrpRcd Float                                    ; SET @lSubGrpRcd = 0 ")
            sb.AppendLine("    DECLARE @sGroupAc Bigint                                    ; SET @sGroupAc = 0 ")
            sb.AppendLine("    DECLARE @eGroupAc Bigint                                    ; SET @eGroupAc = 0 ")
            sb.AppendLine("    DECLARE @GroupTotal Float                                    ; SET @GroupTotal = 0 ")
            sb.AppendLine("    DECLARE @totrbal_pclg float                                ; SET @totrbal_pclg = 0 ")
            sb.AppendLine("    DECLARE @AcNo2 BigInt                                            ; SET @AcNo2 = 0 ")
            sb.AppendLine("    DECLARE @Particulars2 nvarchar(150) ")
            sb.AppendLine("    DECLARE @Amount2 float                                        ; SET @Amount2 = 0 ")
            sb.AppendLine("    DECLARE @SubTotal2 float                                    ; SET @SubTotal2 = 0 ")
            sb.AppendLine("    DECLARE @MainTotal2 float                                    ; SET @MainTotal2 = 0 ")
            sb.AppendLine("    DECLARE @Flag2 nvarchar(10) ")
            sb.AppendLine("    DECLARE @SRNO2 int                                                ; SET @SRNO2 = 0 ")
            sb.AppendLine("    DECLARE @LineType2 smallint                                ; SET @LineType2 = 0 ")
            sb.AppendLine("    DECLARE @SubAcNo Bigint                                        ; SET @SubAcNo = 0 ")
            sb.AppendLine("    DECLARE @SubGroupSrc nvarchar(500) ")
            sb.AppendLine("    DECLARE @SubGroupRunningTot float                    ; SET @SubGroupRunningTot = 0 ")
            sb.AppendLine("    DECLARE @sSubAc Bigint                                        ; SET @sSubAc = 0 ")
            sb.AppendLine("    DECLARE @eSubAc Bigint                                        ; SET @eSubAc = 0 ")
            sb.AppendLine("    DECLARE @SubGroupTotal float                            ; SET @SubGroupTotal = 0 ")
            ' @crTmpSubGrpTot sums the branch lines of whichever heading or account is currently
            ' broken down by branch, for its ' - Total' line.
            sb.AppendLine("    DECLARE @crTmpSubGrpTot float                            ; SET @crTmpSubGrpTot = 0 ")
            sb.AppendLine("    DECLARE @branchcode11 int                                    ; SET @branchcode11 = 0 ")
            sb.AppendLine("    DECLARE @brname11 nvarchar(50) ")
            sb.AppendLine("    DECLARE @brrbal11 float                                        ; SET @brrbal11 = 0                         ")

            ' Each group number is the account number less 9999002000000, divided by 1000 and
            ' floored; for 9999002012345 that is 12. This first pass takes groups up to 50, and
            ' the pass further down takes those above 50, so every actype 2 row in #PL falls in
            ' exactly one pass.
            sb.AppendLine("     DECLARE rs1 CURSOR FOR  ")
            sb.AppendLine("         select distinct floor((acno-9999002000000)/1000) from #PL where actype=2 and floor((acno-9999002000000)/1000 )<=50 ")
            sb.AppendLine("     OPEN rs1 ")

            sb.AppendLine("     FETCH NEXT FROM rs1 into @MainAcNo     ")
            sb.AppendLine("     WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("         BEGIN ")
            ' Both running totals and the record count restart for each group; the group number is
            ' copied because @tmpAcno is overwritten inside the subgroup loop.
            sb.AppendLine("             SET @tmpAcno = @MainAcNo --Main Group ")
            sb.AppendLine("            SET @GroupRunningTot = 0 ")
            sb.AppendLine("            SET @lSubGrpRcd = 0 ")
            ' For group 12 the range runs from 9999002012000 to 9999002012999.
            sb.AppendLine("            SET @sGroupAc = 9999002000000.0 + (@tmpAcno * 1000) ")
            sb.AppendLine("            SET @eGroupAc = 9999002000000.0 + (((@tmpAcno + 1) * 1000) - 1) ")
            ' The group total includes the heading account and every account in the range. With no
            ' rows SUM returns NULL, and NULL <> 0 is not true, so groups without rows are skipped
            ' as well as groups netting to zero.
            sb.AppendLine("              SELECT @GroupTotal = sum(isnull(rbal,0)+isnull(pclg,0)) from #PL where acno between @sGroupAc and @eGroupAc ")
            sb.AppendLine("            IF @GroupTotal <> 0 ")
            sb.AppendLine("                BEGIN ")

            sb.AppendLine("                    DECLARE rsAcMast CURSOR FOR  ")
            ' The group heading is the account exactly at the start of the range, such as
            ' 9999002012000. If it is absent, no heading line is written, yet the subgroups below
            ' are still processed.
            sb.AppendLine("                         select acno,name,(isnull(rbal,0)+isnull(pclg,0)) as totrbal_pclg,isnull(rbal,0) as rbal,isnull(pclg,0) as pClg from #PL where acno = ((@tmpAcno * 1000) + 9999002000000) ")
            sb.AppendLine("                    OPEN rsAcMast ")
            sb.AppendLine("                     FETCH NEXT FROM rsAcMast into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1 ")
            sb.AppendLine("                    IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                        BEGIN ")
            sb.AppendLine("                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                            SET @Flag2 = 'AAAAB' ")
            ' The heading keeps only group times 1000, such as 12000, in Acno. First-pass amounts
            ' are negated: a heading with rbal 400 and pclg 100 prints -500, and the same -500
            ' enters the group running total.
            sb.AppendLine("                            SET @AcNo2 = @tmpAcno * 1000 ")
            sb.AppendLine("                            SET @Particulars2 = cast(@tmpAcno as varchar(13)) + Space(1) + @Name1 ")
            sb.AppendLine("                            SET @Amount2 = -1 * (@rbal1 + @pClg1) ")
            sb.AppendLine("                            SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                            Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                            values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF ")
            ' rsAcMast is closed and deallocated every time because the same name is declared
            ' again for subgroup headings and account lines, and declaring a name that still
            ' exists would fail.
            sb.AppendLine("                    CLOSE rsAcMast ")
            sb.AppendLine("                    DEALLOCATE rsAcMast ")

            sb.AppendLine("                    DECLARE rs2 CURSOR FOR  ")
            ' Distinct subgroup digits come from the accounts after the heading within the group
            ' range. For group 12 and account 9999002012345, 12345 less 12000 is 345 and 345/100
            ' floors to 3; accounts 9999002012001 to 9999002012099 give subgroup 0.
            sb.AppendLine("                    select distinct floor(((acno-9999002000000)- (@tmpAcno * 1000))/100) as subacno from  #PL where acno - 9999002000000 between (@tmpAcno * 1000) + 1 and (((@tmpAcno + 1) * 1000) - 1) ")
            sb.AppendLine("                    OPEN rs2 ")
            sb.AppendLine("                    FETCH NEXT FROM rs2 into @SubAcNo ")
            sb.AppendLine("                    WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                        BEGIN ")
            ' Subgroup totals and the account count restart for each subgroup, while the group
            ' total keeps growing.
            sb.AppendLine("                            SET @SubGroupRunningTot = 0 ")
            sb.AppendLine("                            SET @lSubGrpRcd = 0 ")
            sb.AppendLine("                            SET @sSubAc = @SubAcNo ")
            ' @eSubAc is computed before @sSubAc is overwritten, since both start from the
            ' subgroup digit. For subgroup 3 of group 12 the range is 9999002012300 to
            ' 9999002012399; subgroup 0 starts at 9999002012000, which is the group heading
            ' itself.
            sb.AppendLine("                            SET @eSubAc = (((@sSubAc + 1) * 100) - 1) + 9999002000000 + (@MainAcNo * 1000) ")
            sb.AppendLine("                            SET @sSubAc = (@sSubAc * 100) + 9999002000000 + (@MainAcNo * 1000) ")
            ' As with groups, a missing or zero subgroup total skips the whole subgroup, heading
            ' and accounts alike.
            sb.AppendLine("                            SELECT @SubGroupTotal = sum(isnull(rbal,0)+isnull(pclg,0)) from #PL where acno between @sSubAc and @eSubAc ")
            sb.AppendLine("                            IF @SubGroupTotal <> 0 ")
            sb.AppendLine("                                BEGIN ")
            sb.AppendLine("                                    DECLARE rsAcMast CURSOR FOR  ")
            ' The subgroup heading is the account at the start of the subgroup range. For subgroup
            ' 0 this is the group heading again, which the count check below keeps from being
            ' printed twice.
            sb.AppendLine("                                        select acno,name,(isnull(rbal,0)+isnull(pclg,0)) as totrbal_pclg,isnull(rbal,0) as rbal,isnull(pclg,0) as pClg,BranchCode from #PL where acno = @sSubAc ")
            sb.AppendLine("                                    OPEN rsAcMast ")
            sb.AppendLine("                                     FETCH NEXT FROM rsAcMast Into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1,@BranchCode1 ")
            sb.AppendLine("                                    IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                        BEGIN                 ")
            sb.AppendLine("                                            SET @tmpAcno = @AcNo1 - 9999002000000 ")
            ' The count looks for a row already carrying this stripped number. For subgroup 0 of
            ' group 12 the number is 12000, already written as the group heading, so nothing is
            ' added; the heading 12300 of subgroup 3 is new and is written.
            sb.AppendLine("                                            select @GroupIsSubGroup1 = count(*)  from #ProfitLoss where AcNo = @tmpAcno ")
            sb.AppendLine("                                            IF @GroupIsSubGroup1 = 0 --Checking whether head already added or not ")
            sb.AppendLine("                                                BEGIN ")
            ' In all-branches mode the subgroup heading is broken down per branch: a per-branch
            ' query is built, opened as a cursor, its non-zero branch balances are printed and a
            ' total line closes the block.
            sb.AppendLine("                                                    IF @bTrialBalForAllBranches = 1 --ALL Branches ")
            sb.AppendLine("                                                        BEGIN ")
            sb.AppendLine("                                                            SET @crTmpSubGrpTot = 0 ")
            ' On the working date the per-branch figures are the closing balances of the branch
            ' ledger, or of its year table when requested and present.
            sb.AppendLine("                                                            IF @vrTrialBalDate = @WorkingDate --WorkingDate ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            IF dbo.CheckTableExists(@strGLTblName) = 0 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF ")
            ' str(@AcNo1,13) writes the full account number in 13 characters without decimals, so
            ' a 13-digit number such as 9999002012300 fits exactly.
            sb.AppendLine("                                                                    SET @mSQL = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                END ")
            ' A dated report reads each branch's closing balance for @vrTrialBalDate from
            ' Balances, joined to the branch ledger and to branch names.
            sb.AppendLine("                                                            ELSE --Back-Dated ")
            sb.AppendLine("                                                                BEGIN ")
            ' Below approach is for all branches, in current execution
            sb.AppendLine("                                                                    SET @mSQL = 'select bg.branchcode,br.name,isnull(bl.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno= ' + str(@AcNo1,13) + ")
            sb.AppendLine("                                                                    'and bl.trndate=''' + convert(varchar(10),@vrTrialBalDate,101) + ''' order by bg.branchcode' ")
            ' Below approach is for each specific branch, in future extension by adding one more IF condition
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            If dbo.CheckTableExists(@strGLTblName) = 1 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @mSQL = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF                 ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            IF @strGLTblName = '' ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'branchglpl' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            ' The cursor is declared through sp_executesql because its query names a table chosen
            ' at run time. The code here then opens it by name, which works while cursors default
            ' to GLOBAL, the SQL Server default; a LOCAL cursor would be gone once sp_executesql
            ' returns.
            sb.AppendLine("                                                            SET @strQuery = 'DECLARE rsBrSubGrpAc CURSOR FOR ' + @mSQL ")
            sb.AppendLine("                                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                                             OPEN rsBrSubGrpAc ")
            sb.AppendLine("                                                             FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            ' The heading line is written only when at least one branch row exists, with Amount 0
            ' so it adds nothing to any total.
            sb.AppendLine("                                                            IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                BEGIN ")
            ' @tmpAcno is set again from the fetched heading account, so @AcNo2 is the stripped
            ' number such as 12300.
            sb.AppendLine("                                                                    SET @tmpAcno = @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                    SET @Particulars2 = Space(2) + @Name1 ")
            sb.AppendLine("                                                                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,0,0,@Flag2,@SRNO2,0)                             ")
            ' The loop starts with the row already fetched above, so the first branch is printed
            ' too.
            sb.AppendLine("                                                                     WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                        BEGIN ")
            ' Branches with a zero balance are skipped. Each printed branch amount is negated and
            ' added to three totals: the subgroup, the group and this heading's own branch sum.
            sb.AppendLine("                                                                            IF @brrbal11 <> 0 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                                    SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                                                    SET @AcNo2 = @tmpAcno ")
            ' cast to varchar(4) prints branch codes up to four digits, so code 7 appears as '7-'
            ' followed by the branch name, after seven spaces.
            sb.AppendLine("                                                                                    SET @Particulars2 = Space(7) + cast(@branchcode11 as varchar(4)) + '-' + @brname11 ")
            sb.AppendLine("                                                                                    SET @Amount2 = -1 * @brrbal11 ")
            sb.AppendLine("                                                                                    SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                                                    SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                                                    SET @crTmpSubGrpTot = @crTmpSubGrpTot + @Amount2 ")
            sb.AppendLine("                                                                                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                                    values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF  ")
            sb.AppendLine("                                                                            FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                                        END                                                                                 ")
            sb.AppendLine("                                                                    --END WHILE ")
            ' The closing line repeats the name with ' - Total' and puts the heading's branch sum
            ' in SubTotal; Right(...,3) keeps the last three digits, '300' from 12300.
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                                    SET @tmpAcno = @AcNo1  - 9999002000000 ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                    SET @Particulars2 = Space(2) + Right(cast(@tmpAcno as Varchar(13)),3) + Space(1) + @Name1 + ' - Total' ")
            sb.AppendLine("                                                                    SET @SubTotal2 = @crTmpSubGrpTot ")
            sb.AppendLine("                                                                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,@SubTotal2,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            ' rsBrSubGrpAc is closed and deallocated whether or not any row came back, so the next
            ' declaration of the same name succeeds.
            sb.AppendLine("                                                            CLOSE rsBrSubGrpAc ")
            sb.AppendLine("                                                            DEALLOCATE rsBrSubGrpAc ")
            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    ELSE -- IF Not All Branch ''Individual Branch Profit & Loss ")
            sb.AppendLine("                                                        BEGIN ")
            ' For a single-branch report the subgroup heading is one line: three spaces, the last
            ' three digits such as '300', a space and the name, with its negated balance added to
            ' both running totals.
            sb.AppendLine("                                                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                            SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                            SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                            SET @Particulars2 = Space(3) + Right(cast(@tmpAcno as Varchar(13)), 3) + Space(1)  + @Name1 ")
            sb.AppendLine("                                                            SET @Amount2 = -1 * (@rbal1 + @pClg1) ")
            sb.AppendLine("                                                            SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                            values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    --END IF ")
            sb.AppendLine("                                                END ")
            sb.AppendLine("                                            --END IF ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --END IF ")
            sb.AppendLine("                                    CLOSE rsAcMast ")
            sb.AppendLine("                                    DEALLOCATE rsAcMast ")

            sb.AppendLine("                                    --<<Add Records to that Sub Group ")
            sb.AppendLine("                                    DECLARE rsAcMast CURSOR FOR ")
            ' Account lines start one after the heading, 9999002012301 to 9999002012399 for
            ' subgroup 3, and are read in account order, which sets the order of the statement's
            ' lines.
            sb.AppendLine("                                        select acno,name,(isnull(rbal,0)+isnull(pclg,0)) as totrbal_pclg,isnull(rbal,0) as rbal,isnull(pclg,0) as pClg,BranchCode from #PL where acno between (@sSubAc + 1) and @eSubAc order by acno ")
            ' Reset here so @lSubGrpRcd counts only the accounts of this subgroup.
            sb.AppendLine("                                    SET @lSubGrpRcd = 0 ")
            sb.AppendLine("                                     OPEN rsAcMast ")
            sb.AppendLine("                                     FETCH NEXT FROM rsAcMast into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1,@BranchCode1 ")
            sb.AppendLine("                                    WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            IF @bTrialBalForAllBranches = 1 ")
            sb.AppendLine("                                                BEGIN ")
            ' @crTmpSubGrpTot restarts for each account, so every account's ' - Total' line shows
            ' only its own branch sum. Accounts whose combined balance is zero are left out
            ' entirely.
            sb.AppendLine("                                                    SET @crTmpSubGrpTot = 0 ")
            sb.AppendLine("                                                    IF (@rbal1 + @pClg1) <> 0 ")
            sb.AppendLine("                                                        BEGIN ")
            ' Only accounts with a non-zero balance are counted; the count later decides between a
            ' separate subgroup total line and writing the total onto the last line.
            sb.AppendLine("                                                            SET @lSubGrpRcd = @lSubGrpRcd + 1 ")
            ' The same choice as for the heading: current closing balances on the working date,
            ' Balances for a dated report, and the year table when requested and present.
            sb.AppendLine("                                                            IF @vrTrialBalDate = @WorkingDate  ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            IF dbo.CheckTableExists(@strGLTblName) = 0  ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF     ")
            sb.AppendLine("                                                                    SET @mSql = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            ELSE --Back-Dated ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @mSql = 'select bg.branchcode,br.name,isnull(bl.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=' + str(@AcNo1,13) +  ")
            sb.AppendLine("                                                                    'and bl.trndate=''' + convert(varchar(10),@vrTrialBalDate,101) + ''' order by bg.branchcode' ")

            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            IF dbo.CheckTableExists(@strGLTblName) = 1 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @mSql = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                                    and bg.acno=' + str(@AcNo1,13)  + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            IF @strGLTblName = '' ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'branchglpl' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF                                                                     ")
            ' Wrapped and opened in the same way as the heading's per-branch cursor, so it relies
            ' on the same global cursor default.
            sb.AppendLine("                                                            SET @strQuery = 'DECLARE rsBrSubGrpAc CURSOR FOR ' + @mSQL ")
            sb.AppendLine("                                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                                             OPEN rsBrSubGrpAc ")
            sb.AppendLine("                                                            FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                            IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                BEGIN                                                     ")
            ' The account number is recomputed from the fetched row, e.g. 9999002012345 gives
            ' 12345 in Acno.
            sb.AppendLine("                                                                    SET @tmpAcno =  @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            ' Account headings in the breakdown are indented four spaces, against two for subgroup
            ' headings.
            sb.AppendLine("                                                                    SET @Particulars2 = Space(4) + @Name1 ")
            sb.AppendLine("                                                                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                     WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                        BEGIN     ")
            sb.AppendLine("                                                                            IF @brrbal11 <> 0 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                                    SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                                    SET @Particulars2 = Space(7) + cast(@branchcode11 as varchar(4)) + '-' + @brname11 ")
            ' Branch amounts of accounts are negated like every first-pass amount, and each one
            ' adds to the subgroup, group and account sums.
            sb.AppendLine("                                                                                    SET @Amount2 = -@brrbal11 ")
            sb.AppendLine("                                                                                    SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                                                    SET @GroupRunningTot = @GroupRunningTot + @Amount2  ")
            sb.AppendLine("                                                                                    SET @crTmpSubGrpTot = @crTmpSubGrpTot + @Amount2 ")
            sb.AppendLine("                                                                                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                                    values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                            FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END WHILE ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                                    SET @tmpAcno = @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            ' Right on the number keeps its last two digits, so account 12345 gives '45' in its '
            ' - Total' line.
            sb.AppendLine("                                                                    SET @Particulars2 = Space(4) + Right(@tmpAcno,2) + Space(1) + @Name1 + ' - Total' ")
            sb.AppendLine("                                                                    SET @SubTotal2 = @crTmpSubGrpTot ")
            sb.AppendLine("                                                                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,@SubTotal2,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            CLOSE rsBrSubGrpAc ")
            sb.AppendLine("                                                            DEALLOCATE rsBrSubGrpAc ")

            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    --END IF ")
            sb.AppendLine("                                                END ")
            sb.AppendLine("                                            ELSE --Not All Branch(Individual Branch Trial Balance) ")
            sb.AppendLine("                                                BEGIN ")
            ' For a single-branch report each non-zero account is one line, five spaces, the last
            ' two digits such as '45', a space and the name, with its negated balance.
            sb.AppendLine("                                                    IF (@rbal1 + @pClg1) <> 0 ")
            sb.AppendLine("                                                        BEGIN ")
            sb.AppendLine("                                                            SET @tmpAcno = @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                            SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                                            SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                            SET @Particulars2 = Space(5) + Right(@tmpAcno, 2) + Space(1) + @Name1 ")
            sb.AppendLine("                                                            SET @Amount2 = -1 * (@rbal1 + @pClg1) ")
            sb.AppendLine("                                                            SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                            values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    --END IF ")
            sb.AppendLine("                                                END ")
            sb.AppendLine("                                            --END IF ")
            ' The next account is fetched in both modes; rows with a zero balance simply produce
            ' nothing.
            sb.AppendLine("                                            FETCH NEXT FROM rsAcMast into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1,@BranchCode1 ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --End While ")
            sb.AppendLine("                                    CLOSE rsAcMast ")
            sb.AppendLine("                                    DEALLOCATE rsAcMast ")
            ' After the subgroup's lines, the amount of the last row written is compared with the
            ' subgroup running total. When they match, as when a heading-less subgroup has a
            ' single account of -500, that row's Amount is zeroed and the figure is left to the
            ' SubTotal written next, so it appears once.
            sb.AppendLine("                                    Select @Amount2 = IsNull(Amount,0) from #ProfitLoss where SRNO = (select Max(SRNO) from #ProfitLoss) ")
            sb.AppendLine("                                    IF @Amount2 = @SubGroupRunningTot ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            SET @strQuery = 'Update #ProfitLoss set Amount=0 where SRNO = (select Max(SRNO) from #ProfitLoss)'                                                             ")
            sb.AppendLine("                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --END IF ")
            ' With more than one non-zero account in all-branches mode, the subgroup total gets
            ' its own row with blank Particulars; otherwise it is written into SubTotal of the
            ' last row. In single-branch mode @lSubGrpRcd never rises, so the second way is always
            ' taken.
            sb.AppendLine("                                    IF @bTrialBalForAllBranches = 1 And @lSubGrpRcd > 1 ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                            SET @Flag2 = 'AAAAB' ")
            sb.AppendLine("                                            SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                            SET @Particulars2 = ' ' ")
            sb.AppendLine("                                            SET @Amount2 = 0 ")
            sb.AppendLine("                                            SET @SubTotal2 = @SubGroupRunningTot ")
            sb.AppendLine("                                            Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                            values(@AcNo2,@Particulars2,0,@SubTotal2,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    ELSE ")
            sb.AppendLine("                                        BEGIN ")
            ' str(value,25,5) renders the float with five decimals in a 25-character field, so the
            ' total arrives as a numeric literal; -500 becomes leading spaces and -500.00000.
            sb.AppendLine("                                            SET @strQuery = 'Update #ProfitLoss set SubTotal=' + str(@SubGroupRunningTot,25,5) + ' where SRNO = (select Max(SRNO) from #ProfitLoss)' ")
            sb.AppendLine("                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --END IF ")
            ' Cleared so the next subgroup starts from zero, while @GroupRunningTot keeps
            ' accumulating until the group ends.
            sb.AppendLine("                                    SET @SubGroupRunningTot = 0 ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                            --END IF ")
            sb.AppendLine("                            FETCH NEXT FROM rs2 into @SubAcNo     ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --End While     ")
            sb.AppendLine("                    CLOSE rs2 ")
            sb.AppendLine("                    DEALLOCATE rs2 ")

            ' @lngSrNo counts rows across the whole run, so this test passes once any row exists.
            ' Both branches write the group's running total into MainTotal of the highest-numbered
            ' row in #ProfitLoss.
            sb.AppendLine("                    IF @lngSrNo > 0 ")
            sb.AppendLine("                        BEGIN ")
            sb.AppendLine("                            IF @bTrialBalForAllBranches = 1 And @lSubGrpRcd > 1 ")
            sb.AppendLine("                                BEGIN ")
            sb.AppendLine("                                    SET @strQuery = 'Update #ProfitLoss set MainTotal=' + str(@GroupRunningTot,25,5) + ' where SRNO = (select Max(SRNO) from #ProfitLoss)' ")
            sb.AppendLine("                                    Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                            ELSE ")
            sb.AppendLine("                                BEGIN ")
            sb.AppendLine("                                    SET @strQuery = 'Update #ProfitLoss set MainTotal=' + str(@GroupRunningTot,25,5) + ' where SRNO = (select Max(SRNO) from #ProfitLoss)'                                                             ")
            sb.AppendLine("                                    Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                            --END IF ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF ")
            ' Reset so the next group's total starts from zero.
            sb.AppendLine("                    SET @GroupRunningTot = 0 ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END IF (GroupTotal <> 0) ")
            sb.AppendLine("            FETCH NEXT FROM rs1 into @MainAcNo     ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --End While ")
            ' rs1 is closed and deallocated so the second pass can declare a cursor of the same
            ' name.
            sb.AppendLine("    CLOSE rs1 ")
            sb.AppendLine("    DEALLOCATE rs1 ")

            sb.AppendLine("    -->>>Create Expense Side >>>> ")

            sb.AppendLine("    --<<<Create Income Side <<<< ")
            ' The second pass repeats the first for groups above 50, for example group 51 starting
            ' at 9999002051000, with three differences: rows go to #PLIncome, Flag is 'Income',
            ' and amounts keep the sign of rbal plus pclg instead of being negated.
            sb.AppendLine("     DECLARE rs1 CURSOR FOR  ")
            sb.AppendLine("         select distinct floor((acno-9999002000000)/1000) from #PL where actype=2 and floor((acno-9999002000000)/1000 )>50 ")
            sb.AppendLine("     OPEN rs1 ")

            sb.AppendLine("     FETCH NEXT FROM rs1 into @MainAcNo     ")
            sb.AppendLine("     WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("         BEGIN ")
            sb.AppendLine("             SET @tmpAcno = @MainAcNo --Main Group ")
            sb.AppendLine("            SET @GroupRunningTot = 0 ")
            sb.AppendLine("            SET @lSubGrpRcd = 0 ")
            sb.AppendLine("            SET @sGroupAc = 9999002000000.0 + (@tmpAcno * 1000) ")
            sb.AppendLine("            SET @eGroupAc = 9999002000000.0 + (((@tmpAcno + 1) * 1000) - 1) ")
            ' Same skip rule as the first pass: a group with no rows or a zero total writes
            ' nothing.
            sb.AppendLine("              SELECT @GroupTotal = sum(isnull(rbal,0)+isnull(pclg,0)) from #PL where acno between @sGroupAc and @eGroupAc ")
            sb.AppendLine("            IF @GroupTotal <> 0 ")
            sb.AppendLine("                --Add Group rec to table ")
            sb.AppendLine("                BEGIN ")
            sb.AppendLine("                    DECLARE rsAcMast CURSOR FOR  ")
            sb.AppendLine("                         select acno,name,(isnull(rbal,0)+isnull(pclg,0)) as totrbal_pclg,isnull(rbal,0) as rbal,isnull(pclg,0) as pClg from #PL where acno = ((@tmpAcno * 1000) + 9999002000000) ")
            sb.AppendLine("                    OPEN rsAcMast ")
            sb.AppendLine("                     FETCH NEXT FROM rsAcMast into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1 ")
            sb.AppendLine("                    IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                        BEGIN ")
            ' @lngSrNo is not reset, so #PLIncome rows are numbered after the last #ProfitLoss
            ' row; with first-pass rows 1 to 3, the first row here gets SRNO 4.
            sb.AppendLine("                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                            SET @Flag2 = 'Income' ")
            sb.AppendLine("                            SET @AcNo2 = @tmpAcno * 1000 ")
            sb.AppendLine("                            SET @Particulars2 = cast(@tmpAcno as varchar(13)) + Space(1) + @Name1 ")
            ' Positive sign here: rbal 400 and pclg 100 give 500, against -500 for the same
            ' balances in the first pass.
            sb.AppendLine("                            SET @Amount2 = @rbal1 + @pClg1 ")
            sb.AppendLine("                            SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                            Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                            values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF ")
            sb.AppendLine("                    CLOSE rsAcMast ")
            sb.AppendLine("                    DEALLOCATE rsAcMast ")

            sb.AppendLine("                    --'Finding total of SubGroup ")
            sb.AppendLine("                    DECLARE rs2 CURSOR FOR  ")
            ' Subgroup digits are derived exactly as in the first pass, using @tmpAcno while it
            ' still holds the group number.
            sb.AppendLine("                    select distinct floor(((acno-9999002000000)- (@tmpAcno * 1000))/100) as subacno from  #PL where acno - 9999002000000 between (@tmpAcno * 1000) + 1 and (((@tmpAcno + 1) * 1000) - 1) ")
            sb.AppendLine("                    OPEN rs2 ")
            sb.AppendLine("                    FETCH NEXT FROM rs2 into @SubAcNo ")
            sb.AppendLine("                    WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                        BEGIN ")
            sb.AppendLine("                            SET @SubGroupRunningTot = 0 ")
            sb.AppendLine("                            SET @lSubGrpRcd = 0 ")
            sb.AppendLine("                            SET @sSubAc = @SubAcNo ")
            ' Again the end of the range is computed before the start overwrites the digit;
            ' subgroup 2 of group 51 spans 9999002051200 to 9999002051299.
            sb.AppendLine("                            SET @eSubAc = (((@sSubAc + 1) * 100) - 1) + 9999002000000 + (@MainAcNo * 1000) ")
            sb.AppendLine("                            SET @sSubAc = (@sSubAc * 100) + 9999002000000 + (@MainAcNo * 1000) ")
            sb.AppendLine("                            SELECT @SubGroupTotal = sum(isnull(rbal,0)+isnull(pclg,0)) from #PL where acno between @sSubAc and @eSubAc ")
            sb.AppendLine("                            IF @SubGroupTotal <> 0 ")
            sb.AppendLine("                                BEGIN ")
            sb.AppendLine("                                    DECLARE rsAcMast CURSOR FOR  ")
            sb.AppendLine("                                        select acno,name,(isnull(rbal,0)+isnull(pclg,0)) as totrbal_pclg,isnull(rbal,0) as rbal,isnull(pclg,0) as pClg,BranchCode from #PL where acno = @sSubAc ")
            sb.AppendLine("                                    OPEN rsAcMast ")
            sb.AppendLine("                                     FETCH NEXT FROM rsAcMast Into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1,@BranchCode1 ")
            sb.AppendLine("                                    IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                        BEGIN                         ")
            sb.AppendLine("                                            SET @tmpAcno = @AcNo1 - 9999002000000 ")
            ' The duplicate-heading check looks in #PLIncome, since that is where this pass wrote
            ' its group heading.
            sb.AppendLine("                                            select @GroupIsSubGroup1 = count(*)  from #PLIncome where AcNo = @tmpAcno ")
            sb.AppendLine("                                            IF @GroupIsSubGroup1 = 0 --Checking whether head already added or not ")
            sb.AppendLine("                                                BEGIN ")
            ' Here the branch sum is cleared before the mode test, so it restarts for every
            ' subgroup heading in either mode.
            sb.AppendLine("                                                    SET @crTmpSubGrpTot = 0 ")
            sb.AppendLine("                                                    IF @bTrialBalForAllBranches = 1 ")
            sb.AppendLine("                                                        BEGIN ")
            sb.AppendLine("                                                            IF @vrTrialBalDate = @WorkingDate --WorkingDate ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            IF dbo.CheckTableExists(@strGLTblName) = 0 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF ")
            sb.AppendLine("                                                                    SET @mSQL = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            ELSE --Back-Dated ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @mSQL = 'select bg.branchcode,br.name,isnull(bl.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno= ' + str(@AcNo1,13) + ")
            sb.AppendLine("                                                                    'and bl.trndate=''' + convert(varchar(10),@vrTrialBalDate,101) + ''' order by bg.branchcode' ")
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            If dbo.CheckTableExists(@strGLTblName) = 1 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @mSQL = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF                 ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            IF @strGLTblName = '' ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'branchglpl' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            ' The per-branch cursor is declared by dynamic SQL and opened by name, exactly as in
            ' the first pass.
            sb.AppendLine("                                                            SET @strQuery = 'DECLARE rsBrSubGrpAc CURSOR FOR ' + @mSQL ")
            sb.AppendLine("                                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                                             OPEN rsBrSubGrpAc ")
            sb.AppendLine("                                                             FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                            IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @tmpAcno = @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                    SET @Particulars2 = Space(2) + @Name1 ")
            sb.AppendLine("                                                                    Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                     WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            IF @brrbal11 <> 0 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                                    SET @Particulars2 = Space(7) + cast(@branchcode11 as varchar(4)) + '-' + @brname11 ")
            ' Branch amounts keep their sign here; a branch closing balance of 300 prints as 300
            ' and adds 300 to all three sums.
            sb.AppendLine("                                                                                    SET @Amount2 = @brrbal11 ")
            sb.AppendLine("                                                                                    SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                                                    SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                                                    SET @crTmpSubGrpTot = @crTmpSubGrpTot + @Amount2 ")
            sb.AppendLine("                                                                                    Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                                    values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF  ")
            sb.AppendLine("                                                                            FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                                        END                                                                                 ")
            sb.AppendLine("                                                                    --END WHILE ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                                    SET @tmpAcno = @AcNo1  - 9999002000000 ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                    SET @Particulars2 = Space(2) + Right(cast(@tmpAcno as Varchar(13)),3) + Space(1) + @Name1 + ' - Total' ")
            sb.AppendLine("                                                                    SET @SubTotal2 = @crTmpSubGrpTot ")
            sb.AppendLine("                                                                    Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,@SubTotal2,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            CLOSE rsBrSubGrpAc ")
            sb.AppendLine("                                                            DEALLOCATE rsBrSubGrpAc ")
            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    ELSE -- IF Not All Branch ")
            sb.AppendLine("                                                        BEGIN ")
            ' Single-branch heading line for the second pass, with the positive balance added to
            ' both running totals.
            sb.AppendLine("                                                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                            SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                            SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                            SET @Particulars2 = Space(3) + Right(cast(@tmpAcno as Varchar(13)), 3) + Space(1)  + @Name1 ")
            sb.AppendLine("                                                            SET @Amount2 = @rbal1 + @pClg1 ")
            sb.AppendLine("                                                            SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                            values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    --END IF ")
            sb.AppendLine("                                                END ")
            sb.AppendLine("                                            --ENDIF ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --END IF ")
            sb.AppendLine("                                    CLOSE rsAcMast ")
            sb.AppendLine("                                    DEALLOCATE rsAcMast ")

            sb.AppendLine("                                    --<<Add Records to that Sub Group ")
            ' Account lines of the subgroup, read in account order from one after the heading to
            ' the end of the range.
            sb.AppendLine("                                    DECLARE rsAcMast CURSOR FOR ")
            sb.AppendLine("                                        select acno,name,(isnull(rbal,0)+isnull(pclg,0)) as totrbal_pclg,isnull(rbal,0) as rbal,isnull(pclg,0) as pClg,BranchCode from #PL where acno between (@sSubAc + 1) and @eSubAc order by acno ")
            sb.AppendLine("                                    SET @lSubGrpRcd = 0 ")
            sb.AppendLine("                                     OPEN rsAcMast ")
            sb.AppendLine("                                     FETCH NEXT FROM rsAcMast into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1,@BranchCode1 ")
            sb.AppendLine("                                    WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            IF @bTrialBalForAllBranches = 1 ")
            sb.AppendLine("                                                BEGIN ")
            sb.AppendLine("                                                    SET @crTmpSubGrpTot = 0 ")
            ' Accounts with a zero combined balance produce no line and are not counted.
            sb.AppendLine("                                                    IF (@rbal1 + @pClg1) <> 0 ")
            sb.AppendLine("                                                        BEGIN ")
            sb.AppendLine("                                                            SET @lSubGrpRcd = @lSubGrpRcd + 1 ")
            sb.AppendLine("                                                            IF @vrTrialBalDate = @WorkingDate  ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            IF dbo.CheckTableExists(@strGLTblName) = 0  ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @strGLTblName = 'BranchGLPL' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF     ")
            sb.AppendLine("                                                                    SET @mSql = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            ELSE --Back-Dated ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @mSql = 'select bg.branchcode,br.name,isnull(bl.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                    from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code ")
            sb.AppendLine("                                                                    and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=' + str(@AcNo1,13) + ")
            sb.AppendLine("                                                                    'and bl.trndate=''' + convert(varchar(10),@vrTrialBalDate,101) + ''' order by bg.branchcode' ")

            'Approach for speicic branch
            sb.AppendLine("                                                                    IF @blnBalanceBeforePLInit = 1 ")
            sb.AppendLine("                                                                        BEGIN ")
            sb.AppendLine("                                                                            SET @strGLTblName = 'BranchGLPL' + cast(YEAR(@vrTrialBalDate) as varchar(4)) ")
            sb.AppendLine("                                                                            IF dbo.CheckTableExists(@strGLTblName) = 1 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @mSql = 'select bg.branchcode,br.name,isnull(bg.closingbalance,0) as rbal ")
            sb.AppendLine("                                                                                    from ' + @strGLTblName + ' bg,branchmaster br where bg.branchcode=br.code ")
            sb.AppendLine("                                                                                    and bg.acno=' + str(@AcNo1,13) + ' order by bg.branchcode' ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END IF ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            IF @strGLTblName = '' ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @strGLTblName = 'branchglpl' ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF                                                                     ")
            sb.AppendLine("                                                            SET @strQuery = 'DECLARE rsBrSubGrpAc CURSOR FOR ' + @mSQL ")
            sb.AppendLine("                                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                                             OPEN rsBrSubGrpAc ")
            sb.AppendLine("                                                            FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                            IF @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                BEGIN ")
            sb.AppendLine("                                                                    SET @tmpAcno =  @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            ' Account headings in the breakdown keep the four-space indent used in the first pass.
            sb.AppendLine("                                                                    SET @Particulars2 = Space(4) + @Name1 ")
            sb.AppendLine("                                                                    Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                     WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                                                                        BEGIN     ")
            sb.AppendLine("                                                                            IF @brrbal11 <> 0 ")
            sb.AppendLine("                                                                                BEGIN ")
            sb.AppendLine("                                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                                                    SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                                                                    SET @Particulars2 = Space(7) + cast(@branchcode11 as varchar(4)) + '-' + @brname11 ")
            sb.AppendLine("                                                                                    SET @Amount2 = @brrbal11 ")
            sb.AppendLine("                                                                                    SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                                                    SET @GroupRunningTot = @GroupRunningTot + @Amount2  ")
            sb.AppendLine("                                                                                    SET @crTmpSubGrpTot = @crTmpSubGrpTot + @Amount2 ")
            sb.AppendLine("                                                                                    Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                                    values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                                END ")
            sb.AppendLine("                                                                            --END IF ")
            sb.AppendLine("                                                                            FETCH NEXT FROM rsBrSubGrpAc into @branchcode11,@brname11,@brrbal11 ")
            sb.AppendLine("                                                                        END ")
            sb.AppendLine("                                                                    --END WHILE                                         ")
            sb.AppendLine("                                                                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                                    SET @tmpAcno = @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                                    SET @AcNo2 = @tmpAcno ")
            ' Right on the number keeps the last two digits, '05' for account 51205.
            sb.AppendLine("                                                                    SET @Particulars2 = Space(4) + Right(@tmpAcno,2) + Space(1) + @Name1 + ' - Total' ")
            sb.AppendLine("                                                                    SET @SubTotal2 = @crTmpSubGrpTot ")
            sb.AppendLine("                                                                    Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                                    values(@AcNo2,@Particulars2,0,@SubTotal2,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                                END ")
            sb.AppendLine("                                                            --END IF ")
            sb.AppendLine("                                                            CLOSE rsBrSubGrpAc ")
            sb.AppendLine("                                                            DEALLOCATE rsBrSubGrpAc ")

            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    --END IF ")
            sb.AppendLine("                                                END ")
            sb.AppendLine("                                            ELSE --Not All Branch(Individual Branch Trial Balance) ")
            sb.AppendLine("                                                BEGIN ")
            sb.AppendLine("                                                    IF (@rbal1 + @pClg1) <> 0 ")
            sb.AppendLine("                                                        BEGIN ")
            sb.AppendLine("                                                            SET @tmpAcno = @AcNo1 - 9999002000000 ")
            sb.AppendLine("                                                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                                            SET @Flag2 = 'Income' ")
            sb.AppendLine("                                                            SET @AcNo2 = @tmpAcno ")
            ' Single-branch account line: five spaces, last two digits, the name, and the positive
            ' balance.
            sb.AppendLine("                                                            SET @Particulars2 = Space(5) + Right(@tmpAcno, 2) + Space(1) + @Name1 ")
            sb.AppendLine("                                                            SET @Amount2 = @rbal1 + @pClg1 ")
            sb.AppendLine("                                                            SET @SubGroupRunningTot = @SubGroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            SET @GroupRunningTot = @GroupRunningTot + @Amount2 ")
            sb.AppendLine("                                                            Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                                            values(@AcNo2,@Particulars2,@Amount2,0,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                                        END ")
            sb.AppendLine("                                                    --END IF ")
            sb.AppendLine("                                                END ")
            sb.AppendLine("                                            --END IF ")
            sb.AppendLine("                                            FETCH NEXT FROM rsAcMast into @AcNo1,@Name1,@totrbal_pclg,@rbal1,@pClg1,@BranchCode1 ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --End While ")
            sb.AppendLine("                                    CLOSE rsAcMast ")
            sb.AppendLine("                                    DEALLOCATE rsAcMast ")

            ' The same zeroing rule as the first pass, applied to the last #PLIncome row, so a
            ' single-line subgroup shows its figure only in SubTotal.
            sb.AppendLine("                                    Select @Amount2 = IsNull(Amount,0) from #PLIncome where SRNO = (select Max(SRNO) from #PLIncome) ")
            sb.AppendLine("                                    IF @Amount2 = @SubGroupRunningTot ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            SET @strQuery = 'Update #PLIncome set Amount=0 where SRNO = (select Max(SRNO) from #PLIncome)'                                                             ")
            sb.AppendLine("                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --END IF ")
            ' The separate subtotal row is used only in all-branches mode with more than one
            ' counted account; otherwise SubTotal goes onto the last #PLIncome row.
            sb.AppendLine("                                    IF @bTrialBalForAllBranches = 1 And @lSubGrpRcd > 1 ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                                            SET @Flag2 = 'Income' ")
            sb.AppendLine("                                            SET @AcNo2 = @tmpAcno ")
            sb.AppendLine("                                            SET @Particulars2 = ' ' ")
            sb.AppendLine("                                            SET @Amount2 = 0 ")
            sb.AppendLine("                                            SET @SubTotal2 = @SubGroupRunningTot ")
            sb.AppendLine("                                            Insert into #PLIncome(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                                            values(@AcNo2,@Particulars2,0,@SubTotal2,0,@Flag2,@SRNO2,0)                             ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    ELSE ")
            sb.AppendLine("                                        BEGIN ")
            sb.AppendLine("                                            SET @strQuery = 'Update #PLIncome set SubTotal=' + str(@SubGroupRunningTot,25,5) + ' where SRNO = (select Max(SRNO) from #PLIncome)'                                                             ")
            sb.AppendLine("                                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                        END ")
            sb.AppendLine("                                    --END IF ")
            sb.AppendLine("                                    SET @SubGroupRunningTot = 0 ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                            --END IF ")
            sb.AppendLine("                            FETCH NEXT FROM rs2 into @SubAcNo     ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --End While     ")
            sb.AppendLine("                    CLOSE rs2 ")
            sb.AppendLine("                    DEALLOCATE rs2 ")

            ' MainTotal for the group goes on the last #PLIncome row, in either branch of the
            ' test.
            sb.AppendLine("                    IF @lngSrNo > 0 ")
            sb.AppendLine("                        BEGIN ")
            sb.AppendLine("                            IF @bTrialBalForAllBranches = 1 And @lSubGrpRcd > 1 ")
            sb.AppendLine("                                BEGIN ")
            sb.AppendLine("                                    SET @strQuery = 'Update #PLIncome set MainTotal=' + str(@GroupRunningTot,25,5) + ' where SRNO = (select Max(SRNO) from #PLIncome)' ")
            sb.AppendLine("                                    Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                            ELSE ")
            sb.AppendLine("                                BEGIN ")
            sb.AppendLine("                                    SET @strQuery = 'Update #PLIncome set MainTotal=' + str(@GroupRunningTot,25,5) + ' where SRNO = (select Max(SRNO) from #PLIncome)'                                                             ")
            sb.AppendLine("                                    Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                                END ")
            sb.AppendLine("                            --END IF ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF ")
            sb.AppendLine("                    SET @GroupRunningTot = 0 ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END IF (GroupTotal <> 0) ")
            sb.AppendLine("            FETCH NEXT FROM rs1 into @MainAcNo     ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --End While ")
            ' rs1 is released before the merge, which declares rs2 again.
            sb.AppendLine("    CLOSE rs1 ")
            sb.AppendLine("    DEALLOCATE rs1 ")

            sb.AppendLine("    -->>>Create Income Side >>>>     ")

            ' @iRowCnt counts #PLIncome rows as they are merged, starting from 0.
            sb.AppendLine("    DECLARE @iRowCnt int ; SET @iRowCnt = 0 ")

            ' @lRcds now holds the number of first-pass rows. Since @lngSrNo started at 0 and rose
            ' by one for each #ProfitLoss insert, those rows carry SRNO 1 to @lRcds, which the
            ' landscape merge relies on.
            sb.AppendLine("    Select @lRcds = count(*) from #ProfitLoss ")

            ' SELECT * returns #PLIncome columns in table order, so each FETCH list below matches
            ' the layout created for its variant: Flag before SRNO in portrait, SRNO before Flag
            ' in landscape.
            sb.AppendLine("     DECLARE rs2 CURSOR FOR  ")
            sb.AppendLine("        Select * from #PLIncome order by srno ")
            sb.AppendLine("     OPEN rs2 ")
            ' In portrait mode the second-pass rows are appended after the first-pass rows,
            ' keeping their totals and LineType.
            sb.AppendLine("    IF @blnLandscape = 0 ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("             FETCH NEXT FROM rs2 into @AcNo2,@Particulars2,@Amount2,@SubTotal2,@MainTotal2,@Flag2,@SRNO2,@LineType2 ")
            sb.AppendLine("             WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                 BEGIN ")
            ' Numbering continues from @lngSrNo, past every SRNO used so far: with 3 first-pass
            ' rows and 5 second-pass rows numbered 4 to 8, the copies get 9 to 13.
            sb.AppendLine("                    SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                    SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                    SET @Flag2 = 'Income' ")
            sb.AppendLine("                    Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Flag,SRNO,LineType)  ")
            sb.AppendLine("                    values(@AcNo2,@Particulars2,@Amount2,@SubTotal2,@MainTotal2,@Flag2,@SRNO2,@LineType2)                             ")
            sb.AppendLine("                    FETCH NEXT FROM rs2 into @AcNo2,@Particulars2,@Amount2,@SubTotal2,@MainTotal2,@Flag2,@SRNO2,@LineType2 ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END WHILE ")
            sb.AppendLine("        END ")
            ' In landscape mode the i-th second-pass row, counting from 0, fills the right-hand
            ' columns of the first-pass row whose SRNO is i+1, so the two sides print on the same
            ' line.
            sb.AppendLine("    ELSE ")
            sb.AppendLine("        BEGIN ")
            sb.AppendLine("            FETCH NEXT FROM rs2 into @AcNo2,@Particulars2,@Amount2,@SubTotal2,@MainTotal2,@SRNO2,@Flag2,@LineType2 ")
            sb.AppendLine("             WHILE @@FETCH_STATUS = 0 ")
            sb.AppendLine("                 BEGIN ")
            ' Once every first-pass row has a partner, the remaining second-pass rows get rows of
            ' their own, with Acno 9999999, empty Particulars and zero amounts on the left. With 3
            ' first-pass rows and 5 second-pass rows numbered 4 to 8, three are placed beside SRNO
            ' 1 to 3 and the last two become SRNO 9 and 10.
            sb.AppendLine("                    IF @iRowCnt < @lRcds ")
            sb.AppendLine("                        BEGIN ")
            ' The update is built as text: Particulars1 has its quotes doubled, and numbers pass
            ' through str, so amounts arrive with five decimals and the account number in 13
            ' characters.
            sb.AppendLine("                            SET @strQuery = 'Update #ProfitLoss set Acno1=' + str(@AcNo2,13) + ',Particulars1=''' + replace(@Particulars2,'''','''''') + ''',Amount1=' + str(@Amount2,25,5) + ")
            sb.AppendLine("                                                            ',SubTotal1=' + str(@SubTotal2,25,5) + ',MainTotal1=' + str(@MainTotal2,25,5) + ' where srno = ' + str(@iRowCnt+1,10) ")
            sb.AppendLine("                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    ELSE ")
            sb.AppendLine("                        BEGIN ")
            sb.AppendLine("                            SET @lngSrNo = @lngSrNo + 1 ")
            sb.AppendLine("                            SET @SRNO2 = @lngSrNo ")
            sb.AppendLine("                            Insert into #ProfitLoss(Acno,Particulars,Amount,SubTotal,MainTotal,Acno1,Particulars1,Amount1,SubTotal1,MainTotal1,Flag,SRNO,LineType)  ")
            sb.AppendLine("                            values(9999999,'',0,0,0,@AcNo2,@Particulars2,@Amount2,@SubTotal2,@MainTotal2,@Flag2,@SRNO2,@LineType2)                             ")
            sb.AppendLine("                            Execute SP_ExecuteSQL @strQuery ")
            sb.AppendLine("                        END ")
            sb.AppendLine("                    --END IF ")
            ' Incremented for both paths, so it always equals the number of second-pass rows
            ' merged so far.
            sb.AppendLine("                    SET @iRowCnt = @iRowCnt + 1 ")
            sb.AppendLine("                    FETCH NEXT FROM rs2 into @AcNo2,@Particulars2,@Amount2,@SubTotal2,@MainTotal2,@SRNO2,@Flag2,@LineType2 ")
            sb.AppendLine("                END ")
            sb.AppendLine("            --END WHILE ")
            sb.AppendLine("        END ")
            sb.AppendLine("    --END IF ")
            ' rs2 is closed and deallocated after whichever merge ran, freeing its name for the
            ' next run in the same connection.
            sb.AppendLine("    CLOSE rs2 ")
            sb.AppendLine("    DEALLOCATE rs2 ")

            ' This SELECT is the procedure's result set in SRNO order; in the landscape example
            ' SRNO 4 to 8 never appear in #ProfitLoss, which leaves a gap in the numbers but not
            ' in the order.
            sb.AppendLine("    select * from #ProfitLoss ORDER BY Srno ")
            sb.AppendLine("    SET NOCOUNT OFF ")


            sb.AppendLine("END TRY ")
            sb.AppendLine("BEGIN CATCH ")
            ' ERROR_MESSAGE gives the text of the original error. RAISERROR with severity 16 sends
            ' it back as a new user error, so the caller sees the text but not the original error
            ' number.
            sb.AppendLine("    SELECT @ErrorMsg = ERROR_MESSAGE() ")
            sb.AppendLine("    SET NOCOUNT OFF ")
            sb.AppendLine("    RAISERROR (@ErrorMsg,16,1) ")
            sb.AppendLine("END CATCH ")

            ' The whole CREATE PROCEDURE text goes to the server in one ExecuteQuery call. CREATE
            ' PROCEDURE must be the only statement in its batch, which is why sb holds nothing
            ' else.
            ExecuteQuery(sb.ToString, True, 180)
            sb = Nothing
            ' True is returned only after the submission completed without an exception.
            Return True
        Catch ex As Exception
            ' LANVOVEXError receives the exception with the method and class names, and its result
            ' is thrown, so callers see an exception rather than False; poutErrMsg is not set on
            ' this path.
            Throw LANVOVEXError(ex, "CreateProfitLossStoredProc", "DataCommon", True)
        End Try
    End Function

End Class
