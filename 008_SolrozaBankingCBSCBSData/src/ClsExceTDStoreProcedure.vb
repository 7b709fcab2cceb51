' Generates and installs the stored procedures that feed the term-deposit exception reports, with
' one public Create method per report. Each method picks Oracle or SQL Server text from the
' inherited DBType and builds the CREATE statement. On SQL Server it first drops any existing
' procedure through CheckStoredProcedureExists and DropStoredProcedure. It then passes the text,
' with CR LF removed, to ExecuteQuery and turns any exception into False. Each installed procedure
' assembles a select as text from its arguments, adds an optional branch range and sort order, and
' opens its cursor or runs the text through sp_executesql. The methods share no state of their own
' and can run in any order; only the receipt-book method installs two procedures, one after the
' other.
Imports System.Transactions
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.BAO
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb


''' <summary>
''' Builds and installs the stored procedures behind the term-deposit exception reports. Each Create
''' method issues DDL for the current DBType only: CREATE OR REPLACE on Oracle, drop then CREATE on
''' SQL Server. Oracle procedures return rows through a trailing SYS_REFCURSOR parameter; SQL Server
''' procedures return a result set. Several procedures carry a different name or parameter name on
''' each database, so callers must choose per DBType.
''' </summary>
Public Class ClsExceTDStoreProcedure
    Inherits DataCommon


#Region "Exception Report"


    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPOSITOPENED" stored procedure in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositOpened() As Boolean
        ' Only the Oracle branch writes into this builder; the SQL Server branch assigns one long
        ' concatenated literal to SQL instead. Append adds no separator, so every Oracle fragment
        ' below carries the spaces that keep its first and last words apart from its neighbours.
        Dim sqlBuilder As New System.Text.StringBuilder()
        ' The build, the existence check, the drop and the execution all sit inside one Try, so
        ' nothing escapes this method as an exception and the Boolean is the caller's only signal.
        Try
            ' Both branches below assign SQL, and every DBType other than Oracle takes the Else,
            ' so SQL always holds a CREATE statement by the time it is executed.
            Dim SQL As String = ""

            ' Oracle is tested first; every other database type takes the SQL Server path.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' The name is unquoted, so Oracle stores and matches it in upper case whatever
                ' case a caller uses. Grants already given on an existing procedure of this name
                ' are kept when it is replaced.
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOSITOPENED ")
                sqlBuilder.Append("( ")
                ' Callers bind these in order: branch, working date, report date, to-branch, then
                ' the cursor. The SQL Server version takes the same four inputs in the same order
                ' but has no cursor parameter, because its rows come back as a result set.
                sqlBuilder.Append("    p_BranchCode    IN    NUMBER, ")
                ' p_mWorkingDate never filters rows by itself; it is only compared with p_mExpDate
                ' to decide whether status 3 deposits stay in the list.
                sqlBuilder.Append("    p_mWorkingDate  IN    DATE, ")
                ' p_mExpDate is the value matched against m.depositdate, so a report for one day
                ' passes that day here.
                sqlBuilder.Append("    p_mExpDate      IN    DATE, ")
                sqlBuilder.Append("    p_TOBranchCode  IN    NUMBER, ")
                ' IN OUT lets the caller pass an unopened cursor variable and receive it opened;
                ' if it was already open, the OPEN at the end of the body reopens it on the new
                ' query.
                sqlBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("AS ")
                ' VARCHAR is a PL/SQL synonym for VARCHAR2, and a local may be declared up to
                ' 32767 characters. The assembled query must stay within 10000 characters; a
                ' longer text raises a value error on assignment, which the handler below turns
                ' into ORA-20000.
                sqlBuilder.Append("   v_strsql     VARCHAR (10000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                ' The outer block has no handler of its own; it only wraps the inner block that
                ' does.
                sqlBuilder.Append("BEGIN   ")
                ' Errors while building the text or while opening the cursor, such as an unknown
                ' column, are caught by this block's handler. Rows are fetched after the procedure
                ' has returned, so errors raised during the fetch reach the caller unchanged.
                sqlBuilder.Append("   BEGIN       ")
                ' The whole select is a single PL/SQL string literal that runs until the quote
                ' before the semicolon at the end of the date clause. Inside it, every quote meant
                ' for the built query must be written twice.
                sqlBuilder.Append("      v_strsql  :=  ' select m.acno,a.customernumber,a.name,a.status,a.openingdate, ")
                ' m is the deposit row, a the account and b the customer; the column prefixes in
                ' this list follow those aliases, so moving a column to another table means
                ' changing its prefix as well.
                sqlBuilder.Append("        a.ledger,m.depositnumber,m.receiptnumber,b.classification ,  ")
                sqlBuilder.Append("        b.category, b.constitution,b.occupation,  ")
                ' agentcode, ddicgc and dcurrency are constant nulls, so the cursor keeps those
                ' column names without reading any table for them; the SQL Server text returns the
                ' same three nulls.
                sqlBuilder.Append("        Null as agentcode,m.dicgcfees,b.location,m.itcode, m.depositamount,m.depositdate,  ")
                sqlBuilder.Append("        m.depositsource,  m.periodmonth,m.perioddays,m.country,m.feamount,  ")
                ' Every m column named here must exist in depositmaster under exactly this
                ' spelling. The text is only parsed when the cursor opens, so a misspelt name
                ' passes creation and fails on the first report run.
                sqlBuilder.Append("        m.ferate,m.fecurrency,m.partwithdrawaltotal,m.partwithdrawal,m.partwithdrawaldate,m.interestindicator,  ")
                sqlBuilder.Append("        m.interestpattern,m.interestrate,m.interestfrequency,m.interestamount,m.interestprovision,m.interestpaid,  ")
                sqlBuilder.Append("        m.provisiondate,m.provisionduedate,m.interestpaiddate, m.interestreference,  ")
                sqlBuilder.Append("        m.maturityamount,m.maturitydate,m.installmentfrequency,m.installmentamount,  ")
                sqlBuilder.Append("        m.dueinstallament,m.paidinstallment,m.installmentduedate, m.overduedate,  ")
                sqlBuilder.Append("        m.closingamount,m.closingdate,m.closingsource,m.ferateclosing,m.paymentmode,  ")
                sqlBuilder.Append("        m.agent,m.cummulativetax,m.yearlytax,m.fiscalamount,m.excessinterest,  ")
                sqlBuilder.Append("        m.product,m.accumulateinterest,m.dateofdeposit,m.renewaldate,  ")
                ' a.operator and a.supervisor are the account's user codes as stored; no users
                ' table is joined here to turn them into alpha codes.
                sqlBuilder.Append("        m.noofrenewal,m.totalrenewal,m.lien,m.lienreference, a.operator,  ")
                ' acno comes back twice, as acno and as acn, so a report can bind either name to
                ' the same value.
                sqlBuilder.Append("        a.supervisor,m.acno as acn, b.resaddress1,b.resaddress2,b.resaddress3,  ")
                ' at is the account type, reached through the account's actype and currency, so
                ' alphacode and accountname describe the account's type.
                sqlBuilder.Append("        b.rescity,b.respin,b.resphone1,b.resphone2,  at.alphacode,at.accountname,  ")
                ' Each description comes from a correlated subquery limited to one row with rownum
                ' <= 1. A code with several lookup rows still gives one value and never multiplies
                ' the deposit row; a code with no match gives null.
                sqlBuilder.Append("        (select descr from classification where code = b.classification and rownum <= 1) as dclassification ,  ")
                sqlBuilder.Append("        (select descr from category where code = category and rownum <= 1) as dcategory,  ")
                sqlBuilder.Append("        (select descr from constitution where code = b.constitution and rownum <= 1) as dconstitution,  ")
                sqlBuilder.Append("        (select descr from occupation where code = b.occupation and rownum <= 1) as doccupation,  ")
                sqlBuilder.Append("        Null as ddicgc, (select descr from location where code = b.location and rownum <= 1) as dlocation,it.descr as ditax,  ")
                sqlBuilder.Append("        (select descr from country where code = m.country and rownum <= 1) as dcountry,  ")
                sqlBuilder.Append("        Null as dcurrency, (select descr from operationmode where code =m.paymentmode and rownum <= 1) as paymode,it.rate,   ")
                sqlBuilder.Append("        (select descr from fdratepattern where m.interestpattern=code and rownum <= 1) as patterndescription, ")
                ' When a deposit has several interestpaymentdetail rows, any one of them may be
                ' taken for intpayac, paytoactype and paytoname. There is no order by, so the
                ' three need not come from the same row.
                sqlBuilder.Append("        (select ip.paytoacno from interestpaymentdetail ip where ip.acno=m.acno   ")
                sqlBuilder.Append("        and ip.depositnumber=m.depositnumber and rownum <= 1) as intpayac, (select alphacode from accounttype a,  ")
                ' paytoactype finds the alpha code of the account that interest is paid to. Inside
                ' this subquery the aliases a and b name accounttype and accounts and hide the
                ' outer account and customer aliases. The nested paytoacno lookup still refers to
                ' m, which keeps naming the outer deposit.
                sqlBuilder.Append("        accounts b where a.code = b.actype and a.CurrencyCode = b.CurrencyCode and b.acno=(select ip.paytoacno  from interestpaymentdetail ip  ")
                sqlBuilder.Append("        where ip.acno=m.acno and ip.depositnumber=m.depositnumber and rownum <= 1) and rownum <= 1) as paytoactype,  ")
                sqlBuilder.Append("        (select ip.paytoname from interestpaymentdetail ip  ")
                ' at.CurrencyCode and m.branchcode close the select list. The trailing space here
                ' separates them from the from clause that starts the next fragment of the same
                ' literal.
                sqlBuilder.Append("        where ip.acno=m.acno and ip.depositnumber=m.depositnumber and rownum <= 1) as paytoname,at.CurrencyCode,m.branchcode  ")
                ' incometax is outer-joined, so a deposit with no matching itcode still appears
                ' with null ditax and rate. Every other table is an inner join, and a missing
                ' match drops the deposit.
                sqlBuilder.Append("        from depositmaster m LEFT OUTER JOIN incometax it ON m.itcode = it.code, accounts a, customer b,  accounttype at   ")
                ' The account must match its type on both code and currency, and the deposit's
                ' scheme must equal that same type code. A deposit whose scheme differs from the
                ' type of its account drops out, and so does one whose account or customer row is
                ' missing.
                sqlBuilder.Append("        where at.code=a.actype and m.acno = a.acno and a.CurrencyCode = at.CurrencyCode And a.CustomerNumber = b.Code And m.scheme = at.Code  ")
                ' The tripled quote closes the PL/SQL literal and leaves one quote in the built
                ' text, so the query reads m.depositdate = 'DD-MON-YYYY' with the date as text.
                ' to_char drops the time of day, so only stored values at midnight match. The
                ' session must convert that text back to a date.
                sqlBuilder.Append("        and m.depositdate =''' || to_char(p_mExpDate,'dd-MON-yyyy') || '''  ';   ")
                ' Status 3 is excluded only when the report date differs from the working date; on
                ' the working date status 3 rows stay. NVL turns a null status into 0, so those
                ' rows pass.
                sqlBuilder.Append("        IF p_mExpDate <> p_mWorkingDate THEN ")
                ' The comparison is on whole DATE values, time included. The same day passed with
                ' two different times counts as different, and status 3 rows are then excluded.
                sqlBuilder.Append("            v_strsql  :=  v_strsql || ' and NVL(m.status,0) <> 3 ';             ")
                sqlBuilder.Append("        END IF; ")
                ' TOBranchCode 9999 means no branch filter: every branch is returned and
                ' BranchCode is not used. Any other value keeps BranchCode through TOBranchCode
                ' inclusive; 3 and 7 give branches 3, 4, 5, 6 and 7. The same rule holds in every
                ' procedure below that has this pair.
                sqlBuilder.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                ' The numbers become text by concatenation, so 3 and 7 give between 3 and  7. A
                ' from-branch above the to-branch, such as 7 and 3, matches nothing. A null
                ' p_BranchCode leaves between  and 7, which fails when the cursor opens.
                sqlBuilder.Append("            v_strsql  :=  v_strsql || ' and m.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                sqlBuilder.Append("        END IF; ")
                sqlBuilder.Append("             ")
                ' The order by goes on after every filter, because nothing may follow it.
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' order by m.branchcode,m.acno,m.depositnumber '; ")
                ' The rows reach the caller only through io_CV1, the last parameter, which the
                ' caller must bind as a cursor.
                sqlBuilder.Append("        OPEN  io_CV1 FOR v_strsql;  ")
                ' Because the handler always re-raises, the caller never gets a normal return with
                ' an unopened cursor: it receives either an open cursor or an error.
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                ' SUBSTR keeps the message within v_err_msg's 200 characters. The error is
                ' re-raised as ORA-20000 with that text, so the original error number is not
                ' passed on.
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                ' None of the Oracle fragments contains CR LF, so the Replace before execution
                ' leaves this text as it is.
                SQL = sqlBuilder.ToString()

            Else

                ' CREATE PROCEDURE fails when the name already exists, so the SQL Server path
                ' drops the procedure first. Oracle's CREATE OR REPLACE needs no drop. Between the
                ' drop and the create the procedure is absent, and a create that fails leaves it
                ' absent.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositOpened") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositOpened")
                End If

                ' @strSql is nvarchar because sp_executesql accepts only a Unicode statement. Text
                ' assigned past 4000 characters is cut off without an error, so this long select
                ' and every clause appended to it must fit. Style 101 writes the date as
                ' month/day/four-digit year; the built query reads that text back under the
                ' session's DATEFORMAT. The CATCH block re-raises the original message, severity
                ' and state, so the caller sees the failure; Return 1 marks success. WITH
                ' ENCRYPTION keeps the body from being read back from the catalog.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositOpened] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @mWorkingDate DATETIME, " & vbCrLf & _
                      "     @mExpDate	DATETIME, " & vbCrLf & _
                      "     @TOBranchCode SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "             set @strSql  = ' select m.acno,a.customernumber,a.name,a.status,a.openingdate, " & vbCrLf & _
                      "             a.ledger,m.depositnumber,m.receiptnumber,b.classification , " & vbCrLf & _
                      "             b.category, b.constitution,b.occupation,  " & vbCrLf & _
                      "             Null as agentcode,m.dicgcfees,b.location,m.itcode, m.depositamount,m.depositdate,  " & vbCrLf & _
                      "             m.depositsource,  m.periodmonth,m.perioddays,m.country,m.feamount,  " & vbCrLf & _
                      "             m.ferate,m.fecurrency,m.partwithdrawaltotal,m.partwithdrawal,m.partwithdrawaldate,m.interestindicator,  " & vbCrLf & _
                      "             m.interestpattern,m.interestrate,m.interestfrequency,m.interestamount,m.interestprovision,m.interestpaid,  " & vbCrLf & _
                      "             m.provisiondate,m.provisionduedate,m.interestpaiddate, m.interestreference,  " & vbCrLf & _
                      "             m.maturityamount,m.maturitydate,m.installmentfrequency,m.installmentamount,  " & vbCrLf & _
                      "             m.dueinstallament,m.paidinstallment,m.installmentduedate, m.overduedate,  " & vbCrLf & _
                      "             m.closingamount,m.closingdate,m.closingsource,m.ferateclosing,m.paymentmode,  " & vbCrLf & _
                      "             m.agent,m.cummulativetax,m.yearlytax,m.fiscalamount,m.excessinterest,  " & vbCrLf & _
                      "             m.product,m.accumulateinterest,m.dateofdeposit,m.renewaldate, " & vbCrLf & _
                      "             m.noofrenewal,m.totalrenewal,m.lien,m.lienreference, a.operator, " & vbCrLf & _
                      "             a.supervisor,m.acno as acn, b.resaddress1,b.resaddress2,b.resaddress3, " & vbCrLf & _
                      "             b.rescity,b.respin,b.resphone1,b.resphone2,  at.alphacode,at.accountname, " & vbCrLf & _
                      "             (select Top 1 descr from classification where code = b.classification) as dclassification , " & vbCrLf & _
                      "             (select Top 1  descr from category where code = category) as dcategory,  " & vbCrLf & _
                      "             (select Top 1  descr from constitution where code = b.constitution) as dconstitution, " & vbCrLf & _
                      "             (select Top 1  descr from occupation where code = b.occupation) as doccupation, " & vbCrLf & _
                      "             Null as ddicgc, (select Top 1  descr from location where code = b.location) as dlocation,it.descr as ditax, " & vbCrLf & _
                      "             (select Top 1  descr from country where code = m.country ) as dcountry,  " & vbCrLf & _
                      "             Null as dcurrency, (select Top 1  descr from operationmode where code =m.paymentmode) as paymode,it.rate, " & vbCrLf & _
                      "             (select Top 1  descr from fdratepattern where m.interestpattern=code) as patterndescription, " & vbCrLf & _
                      "             (select Top 1  ip.paytoacno from interestpaymentdetail ip where ip.acno=m.acno  " & vbCrLf & _
                      "             and ip.depositnumber=m.depositnumber) as intpayac, (select Top 1  alphacode from accounttype a, " & vbCrLf & _
                      "             accounts b where a.code = b.actype and a.CurrencyCode = b.CurrencyCode and b.acno=(select Top 1  ip.paytoacno  from interestpaymentdetail ip  " & vbCrLf & _
                      "             where ip.acno=m.acno and ip.depositnumber=m.depositnumber)) as paytoactype, " & vbCrLf & _
                      "             (select Top 1  ip.paytoname from interestpaymentdetail ip  " & vbCrLf & _
                      "             where ip.acno=m.acno and ip.depositnumber=m.depositnumber) as paytoname,at.CurrencyCode,m.branchcode  " & vbCrLf & _
                      "             from depositmaster m LEFT OUTER JOIN incometax it ON m.itcode = it.code, accounts a, customer b,  accounttype at  " & vbCrLf & _
                      "             where at.code=a.actype and m.acno = a.acno and a.CurrencyCode = at.CurrencyCode And a.CustomerNumber = b.Code And m.scheme = at.Code " & vbCrLf & _
                      "             and (m.status <>9 or (m.status = 9 and m.closingdate <'''" & " + convert(varchar(10),@mExpDate,101) + '''))" & "  and m.depositdate =''' + convert(varchar(10),@mExpDate,101) + ''' '" & "    " & vbCrLf & _
                      "                 if @mExpDate   <> @mWorkingDate " & vbCrLf & _
                      "                     Begin " & vbCrLf & _
                      "                         set @strsql = @strSql + ' and IsNull(m.status,0) <> 3 '" & "	 " & vbCrLf & _
                      "                     End " & vbCrLf & _
                      "                 if @TOBranchCode <> 9999  " & vbCrLf & _
                      "                     Begin " & vbCrLf & _
                      "                         set @strSql = @strSql + ' and m.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      "                     End " & vbCrLf & _
                      "             set @strSql = @strSql + ' order by m.branchcode,m.acno,m.depositnumber ' " & vbCrLf & _
                      "         Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            ' All CR LF pairs are stripped before the text runs, including those inside the quoted
            ' dynamic query. Every fragment must therefore end or start with a space, or its last
            ' word fuses with the next fragment's first word.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            ' True means only that the DDL ran without an exception.
            Return True

        Catch ex As Exception

            ' Any exception, including one from the existence check or the drop, gives False, and
            ' its detail is discarded.
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates LANVOVEX_REPEXCPDepositOpenedSub, which returns the rows of one detail table chosen
    ''' by SubCode, each keyed by acno and depositnumber. Returns True when the DDL ran, otherwise
    ''' False.
    ''' </summary>
    Public Function CreateDepositOpenedSub() As Boolean
        ' Used only on the Oracle path, where each fragment is appended without any separator.
        Dim sqlBuilder As New System.Text.StringBuilder()
        Try
            Dim SQL As String = ""

            ' Every DBType that is not Oracle takes the SQL Server path below.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                '' Main SQL
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOSITOPENEDSUB ")
                sqlBuilder.Append("( ")
                ' p_SubCode picks the detail table. The branch parameters follow it, ahead of the
                ' cursor, and the SQL Server version declares the same three inputs in the same
                ' order.
                sqlBuilder.Append("    p_SubCode       IN    NUMBER, ")
                sqlBuilder.Append("    p_BranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    p_TOBranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR    ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("AS ")
                ' 8000 characters is ample here, since the longest of the four selects is under a
                ' hundred.
                sqlBuilder.Append("   v_strsql     VARCHAR (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append(" BEGIN   ")
                sqlBuilder.Append("   BEGIN       ")
                ' SubCode 1 reads jointnames, 2 Guardian, 3 remarks, 4 nominees. Any other code
                ' leaves v_strsql null, and opening a cursor on a null string raises an error that
                ' comes back as ORA-20000.
                sqlBuilder.Append("        IF p_SubCode = 1 THEN ")
                ' None of the four selects has a where clause, so the chosen table comes back
                ' whole, for every account and every deposit. The report must match rows to
                ' deposits by acno and depositnumber itself.
                sqlBuilder.Append("                v_strsql :=  ' select acno,depositnumber,name,birthdate from jointnames '; ")
                sqlBuilder.Append("        ELSIF p_SubCode = 2 THEN  ")
                ' Guardian rows carry no birthdate, so this result has three columns while SubCode
                ' 1 returns four; a caller reading by position must know which code it passed.
                sqlBuilder.Append("                v_strsql :=  ' select acno,depositnumber,name from Guardian '; ")
                sqlBuilder.Append("        ELSIF p_SubCode = 3 THEN  ")
                ' The remarks select has no trailing space. Nothing is appended to v_strsql before
                ' the cursor opens, so the text is complete as it stands.
                sqlBuilder.Append("                v_strsql :=  ' select acno,depositnumber,remarks from remarks'; ")
                sqlBuilder.Append("        ELSIF p_SubCode = 4 THEN  ")
                ' nomineeno comes back renamed o_number, and with relation and birthdate this
                ' result has six columns, the widest of the four.
                sqlBuilder.Append("                v_strsql :=  'select acno,depositnumber,name,relation,birthdate,nomineeno as o_number from nominees '; ")
                sqlBuilder.Append("        END IF; ")
                ' No order by is added, so rows arrive in whatever order the database reads them.
                sqlBuilder.Append("        OPEN io_CV1 FOR v_strsql; ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                ' The builder now holds the full Oracle text; like the previous method's, it
                ' contains no CR LF.
                SQL = sqlBuilder.ToString()

            Else

                ' The name checked and dropped here must match the name in the CREATE text below,
                ' or the create finds the old procedure still in place and fails.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositOpenedSub") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositOpenedSub")
                End If

                ' The SQL Server body tests the four codes with an Else if chain and has no final
                ' Else. For any other SubCode, @strSql is never assigned and is still null when it
                ' reaches sp_executesql.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositOpenedSub] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @SubCode SMALLINT, " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @TOBranchCode SMALLINT  " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      " 		if @SubCode = 1 " & vbCrLf & _
                      " 		    Begin " & vbCrLf & _
                      " 		        set @strSql  = ' select acno,depositnumber,name,birthdate from jointnames ' " & vbCrLf & _
                      " 		    End " & vbCrLf & _
                      " 		Else if @SubCode = 2  " & vbCrLf & _
                      " 		    Begin " & vbCrLf & _
                      " 		        set @strSql  = ' select acno,depositnumber,name from Guardian ' " & vbCrLf & _
                      " 		    End " & vbCrLf & _
                      " 		Else if @SubCode = 3  " & vbCrLf & _
                      " 		    Begin " & vbCrLf & _
                      " 		        set @strSql  = ' select acno,depositnumber,remarks from remarks' " & vbCrLf & _
                      " 		    End " & vbCrLf & _
                      " 		else If @SubCode = 4  " & vbCrLf & _
                      " 		    Begin " & vbCrLf & _
                      " 		        set @strSql  = 'select acno,depositnumber,name,relation,birthdate,nomineeno as o_number from nominees ' " & vbCrLf & _
                      " 		    End " & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            ' The SQL Server text breaks its lines only with CR LF, so after this Replace the
            ' whole CREATE is one line. The spaces and tabs left in each fragment keep the tokens
            ' apart.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            ' Each select in the new procedure is held as text and only parsed when the procedure
            ' runs, so a misspelt table or column passes creation and shows up on the first report
            ' run.
            Return True

        Catch ex As Exception

            ' The exception itself is dropped; to find the cause, the generated text must be run
            ' by hand.
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPOSITCLOSED" stored procedure in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositClosed() As Boolean
        ' Both branches build SQL by plain concatenation, so no StringBuilder is needed here.
        Dim SQL As String = ""
        Try
            ' A deposit closed on the report date qualifies through a transaction row of the same
            ' branch and date whose Actype is the deposit's scheme. When a.overduedate is set,
            ' that row need not belong to the deposit itself. The deposit can then list once for
            ' each different operator, supervisor and currency found among those rows.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' p_tablename is spliced in as the transaction table e. It must be a plain table
                ' name whose columns include acno, DepositNumber, trndate, branchcode, operator,
                ' supervisor, crdr, type, status, Actype and CurrencyCode. A deposit is listed
                ' when it has status 9, its closing date is the report date, and a same-day row on
                ' e has crdr above 3, type below 25, status 0 and an operator whose alpha code is
                ' not sys. distinct folds identical rows produced by the joins. The doubled quotes
                ' around sys become single quotes in the built query.
                SQL = " CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOSITCLOSED  " & vbCrLf & _
                      " (  " & vbCrLf & _
                      "    p_branchcode    IN    NUMBER, " & vbCrLf & _
                      "    p_mvrreportfor    IN    DATE, " & vbCrLf & _
                      "    p_tablename     IN  VARCHAR, " & vbCrLf & _
                      "    p_tobranchcode    IN    NUMBER, " & vbCrLf & _
                      "    io_cv1 IN OUT SYS_REFCURSOR " & vbCrLf & _
                      " )  " & vbCrLf & _
                      "AS " & vbCrLf & _
                      "   v_strsql     VARCHAR (8000); " & vbCrLf & _
                      "   v_err_code   NUMBER; " & vbCrLf & _
                      "   v_err_msg    VARCHAR2 (200); " & vbCrLf & _
                      " BEGIN   " & vbCrLf & _
                      "   BEGIN       " & vbCrLf & _
                      "      v_strsql  :=  'select distinct a.acno as macno, b.alphacode as mactype,c.name,   " & vbCrLf & _
                      "                 a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount,a.maturitydate,   " & vbCrLf & _
                      "                 u1.alphacode as operator,u2.alphacode as supervisor,c.openingdate,a.depositdate,c.status,a.closingdate,  " & vbCrLf & _
                      "                 a.penalamount,a.interestpaid,a.interestamount, c.Ledger, a.DepositNumber, a.ReceiptNumber,a.branchcode,e.CurrencyCode   " & vbCrLf & _
                      "                 from depositmaster a, accounttype b, accounts c,' || p_tablename || ' e, users u1, users u2   " & vbCrLf & _
                      "                 Where e.Actype = b.code and C.CurrencyCOde = b.CurrencyCode and   a.scheme = b.Code And   " & vbCrLf & _
                      "                 a.acno = c.acno And ((a.acno = e.acno and a.DepositNumber = e.DepositNumber) or a.overduedate is not null)and e.trndate = a.closingdate   " & vbCrLf & _
                      "                 and a.branchcode = e.branchcode    " & vbCrLf & _
                      "                 and e.operator = u1.code and e.supervisor = u2.code and e.crdr>3 and e.type <25 and NVL(e.status,0) =0 and NVL(a.status,0)=9   " & vbCrLf & _
                      "                 and a.closingdate =''' || to_char(p_mvrreportfor,'dd-MON-yyyy') || ''' AND b.basetype=6 and u1.AlphaCode <> ''sys''  ';  " & vbCrLf & _
                      "                 IF p_tobranchcode <> 9999 THEN   " & vbCrLf & _
                      "                     v_strsql  :=  v_strsql || ' and a.branchcode between ' || p_branchcode || ' and ' || p_tobranchcode || ' '; " & vbCrLf & _
                      "                 END IF; " & vbCrLf & _
                      "                   " & vbCrLf & _
                      "                 v_strsql  :=  v_strsql || ' order by a.branchcode,a.acno   ';  " & vbCrLf & _
                      "        open  io_cv1 For v_strsql;  " & vbCrLf & _
                      "   EXCEPTION " & vbCrLf & _
                      "      WHEN OTHERS " & vbCrLf & _
                      "      THEN " & vbCrLf & _
                      "         v_err_code := SQLCODE; " & vbCrLf & _
                      "         v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
                      "         RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
                      "   END; " & vbCrLf & _
                      "END; "


            Else

                ' In the SQL Server text the table name is joined in through ' + @TableName + ':
                ' the VB quote ends the T-SQL string, the parameter is added, and the string
                ' reopens. Its branch clause has no trailing space, so the order by text that
                ' follows must keep its leading one.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositClosed") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositClosed")
                End If

                ' @TableName is VARCHAR(25), so a longer name is cut to 25 characters before it is
                ' spliced in.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositClosed] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @mvrReportFor	DATETIME, " & vbCrLf & _
                      "     @TableName	VARCHAR(25), " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "         set @strSql  = 'select distinct a.acno as macno, b.alphacode as mactype,c.name,  " & vbCrLf & _
                      "         a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount,a.maturitydate,  " & vbCrLf & _
                      "         u1.alphacode as operator,u2.alphacode as supervisor,c.openingdate,a.depositdate,c.status,a.closingdate, " & vbCrLf & _
                      "         a.penalamount,a.interestpaid,a.interestamount, c.Ledger, a.DepositNumber, a.ReceiptNumber,a.branchcode,e.CurrencyCode  " & vbCrLf & _
                      "         from depositmaster a, accounttype b, accounts c," & "' + @TableName + '" & " e, users u1, users u2  " & vbCrLf & _
                      "         Where e.Actype = b.code and C.CurrencyCOde = b.CurrencyCode and   a.scheme = b.Code And  " & vbCrLf & _
                      "         a.acno = c.acno And ((a.acno = e.acno and a.DepositNumber = e.DepositNumber) or a.overduedate is not null)and e.trndate = a.closingdate  " & vbCrLf & _
                      "         and a.branchcode = e.branchcode   " & vbCrLf & _
                      "         and e.operator = u1.code and e.supervisor = u2.code and e.crdr>3 and e.type <25 and IsNull(e.status,0) =0 and IsNull(a.status,0)=9  " & vbCrLf & _
                      "         and a.closingdate =''' + convert(varchar(10),@mvrReportFor,101) + '''" & " AND b.basetype=6 and u1.AlphaCode <> ''sys''  '" & " " & vbCrLf & _
                      "             if @TOBranchCode <> 9999  " & vbCrLf & _
                      "                 Begin" & vbCrLf & _
                      "                     set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4)  " & vbCrLf & _
                      "                 End " & vbCrLf & _
                      "         set @strSql = @strSql + ' order by a.branchcode,a.acno   '" & " " & vbCrLf & _
                      "         Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            ' The Oracle text here keeps its CR LF pairs until this Replace. The spaces written
            ' before each vbCrLf are what separate the joined lines afterwards.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPOSITRENEWAL" stored procedure in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositRenewal() As Boolean
        ' Only the Oracle text goes into this builder.
        Dim sqlBuilder As New System.Text.StringBuilder()
        Try
            Dim SQL As String = ""

            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Unquoted, so Oracle stores this name in upper case; the SQL Server name is the
                ' same word in mixed case.
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOSITRENEWAL ")
                sqlBuilder.Append("( ")
                ' Parameters in order: branch, report date, table name, to-branch, cursor. The SQL
                ' Server version declares the same four inputs in the same order.
                sqlBuilder.Append("    p_BranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    p_mvrReportFor    IN    DATE, ")
                ' p_TableName has no length limit here, unlike the 25 characters of its SQL Server
                ' counterpart.
                sqlBuilder.Append("    p_TableName     IN  VARCHAR, ")
                sqlBuilder.Append("    p_TOBranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("AS ")
                ' The assembled text, with the report date written in three times and the optional
                ' branch clause, must fit in these 8000 characters.
                sqlBuilder.Append("   v_strsql     VARCHAR (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append("BEGIN   ")
                sqlBuilder.Append("   BEGIN       ")
                ' nd and od are two depositmaster rows of one account, tied by od.DepositNumber =
                ' nd.OldDepositNumber. A pair qualifies when the new row has status 3 and renewal
                ' date equal to the report date, or the old row has status 9 and closing date
                ' equal to the report date. In both cases the new renewal date must equal the old
                ' closing date. p_TableName is spliced in as table mt and must carry acno,
                ' depositnumber, operator, supervisor, status, trndate, crdr, Type and
                ' SystemGenerated.
                sqlBuilder.Append("      v_strsql  :=  'select distinct nd.acno nacno,b.alphacode nactype,c.status, c.name,nd.periodmonth,  ")
                ' depositnumber, receiptnumber, depositamount, depositdate and interestrate come
                ' bare from the old deposit od, while the new deposit's versions carry a new
                ' prefix. periodmonth, perioddays, maturityamount and maturitydate come bare from
                ' the new deposit nd.
                sqlBuilder.Append("        nd.perioddays,nd.depositamount newdepositamount,nd.interestrate newinterestrate,nd.maturityamount,nd.maturitydate,  ")
                ' c.operator and c.supervisor are the account's user codes as stored. opr and sup,
                ' further on, are the alpha codes of the users on the transaction row.
                sqlBuilder.Append("        nd.receiptnumber newreceiptnumber,nd.depositnumber newdepositnumber,c.operator,c.supervisor,nd.depositdate newdepositdate,  c.ledger,  ")
                ' nactype and oactype both read b.alphacode, because both deposits are joined to
                ' the same accounttype row, so the two columns always hold the same value.
                sqlBuilder.Append("        od.acno oacno,b.alphacode oactype,od.depositnumber,od.receiptnumber,  od.depositamount,  ")
                ' nd.acno is returned as nacno and acno, and od.acno as oacno and acno1. Because
                ' od.acno = nd.acno is required below, all four hold the same account number.
                sqlBuilder.Append("        od.depositdate,od.interestrate,nd.acno,od.acno acno1,op.alphacode opr,sp.alphacode sup,c.CurrencyCode,nd.branchcode  ")
                ' The table is named only at run time, so Oracle checks that it exists when the
                ' cursor opens. A wrong name comes back as ORA-20000 with the ORA-00942 text in
                ' its message.
                sqlBuilder.Append("        from depositmaster nd,depositmaster od,accounttype b,' || p_TableName || ' mt ,accounts c,users op,users sp  ")
                ' nd.acno = mt.acno and nd.acno = c.acno tie the new deposit, the transaction and
                ' the account to one account number.
                sqlBuilder.Append("        Where nd.scheme = b.Code And nd.acno = mt.acno and b.CurrencyCode = c.CurrencyCode   ")
                ' op and sp are the transaction's operator and supervisor; if either code has no
                ' users row, the pair drops out.
                sqlBuilder.Append("        and nd.acno =c.acno and mt.operator=op.code and mt.supervisor=sp.code  ")
                ' od.scheme must equal b.Code just as nd.scheme does, so old and new deposits must
                ' share one scheme; a renewal into another scheme is not listed.
                sqlBuilder.Append("        and od.scheme= b.code and od.acno = mt.acno  ")
                ' The report date goes in three times as text, once each for renewaldate,
                ' closingdate and trndate. All three must match to the day.
                sqlBuilder.Append("        and od.acno =c.acno and ((nd.renewaldate = ''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || '''  ")
                sqlBuilder.Append("        and NVL(nd.status,0)=3 and mt.acno=nd.acno)  ")
                sqlBuilder.Append("        or (od.acno=mt.acno and od.closingdate = ''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || '''  ")
                sqlBuilder.Append("        and NVL(od.status,0)=9))  and nd.renewaldate=od.closingdate and (od.scheme = b.Code or nd.scheme=b.code)  ")
                ' The transaction itself must have status 0 and be dated the report date.
                sqlBuilder.Append("        and NVL(mt.status,0)=0 and mt.trndate=''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || ''' ")
                ' For the new deposit only a transaction with crdr below 4 counts; for the old
                ' deposit only one with crdr above 3.
                sqlBuilder.Append("        and ((nd.acno=mt.acno and nd.depositnumber=mt.depositnumber and crdr<4) or  ")
                ' od.acno = nd.acno keeps each old and new pair inside one account.
                sqlBuilder.Append("        (od.acno=mt.acno and od.depositnumber=mt.depositnumber and crdr>3)) and od.acno=nd.acno  ")
                ' mt.Type must be below 25. The fragment ends with and, and the case expression on
                ' the next fragment completes that condition.
                sqlBuilder.Append("        and od.DepositNumber = nd.OldDepositNumber and mt.Type <25  and   ")
                ' The transaction is kept when it is system generated, or when its operator's
                ' alpha code is sys. SystemGenerated 1 turns the case into 'sys' = 'sys' and keeps
                ' the row. SystemGenerated 0 with operator code ABC gives 'abc' = 'sys' and drops
                ' it. LOWER lets SYS match here; the SQL Server text compares op.AlphaCode under
                ' the column's collation.
                sqlBuilder.Append("        case when NVL(mt.SystemGenerated,0) = 0  then LOWER(to_char(op.AlphaCode))  else  ''sys''  end = ''sys'' '; ")
                sqlBuilder.Append("   ")
                ' A null p_TOBranchCode fails the <> 9999 test, so it returns every branch just as
                ' 9999 does; the same holds for every branch test in this class. When the range is
                ' applied, it tests the new deposit's branch.
                sqlBuilder.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                sqlBuilder.Append("            v_strsql  :=  v_strsql || ' and nd.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' '; ")
                sqlBuilder.Append("        END IF; ")
                sqlBuilder.Append("         ")
                ' Under the join od.acno equals nd.acno, so the third key changes nothing, and
                ' pairs within one account come in no fixed order.
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' order by nd.branchcode,nd.acno,od.acno  '; ")
                sqlBuilder.Append("        open  io_CV1 For v_strsql;  ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                SQL = sqlBuilder.ToString()

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositRenewal") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositRenewal")
                End If

                ' Same pairing rules as the Oracle text. @TableName is VARCHAR(25), so a longer
                ' name is cut to 25 characters before it is spliced in.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositRenewal] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @mvrReportFor	DATETIME, " & vbCrLf & _
                      "     @TableName	VARCHAR(25), " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "         set @strSql  = 'select distinct nd.acno as nacno,b.alphacode as nactype,c.status, c.name,nd.periodmonth,  " & vbCrLf & _
                      "         nd.perioddays,nd.depositamount as newdepositamount,nd.interestrate as newinterestrate,nd.maturityamount,nd.maturitydate,  " & vbCrLf & _
                      "         nd.receiptnumber as newreceiptnumber,nd.depositnumber as newdepositnumber,c.operator,c.supervisor,nd.depositdate as newdepositdate,  c.ledger,  " & vbCrLf & _
                      "         od.acno AS oacno,b.alphacode AS oactype,od.depositnumber,od.receiptnumber,  od.depositamount,  " & vbCrLf & _
                      "         od.depositdate,od.interestrate,nd.acno,od.acno as acno1,op.alphacode as opr,sp.alphacode as sup,c.CurrencyCode,nd.branchcode  " & vbCrLf & _
                      "         from depositmaster nd,depositmaster od,accounttype b," & "' + @TableName + ' " & "mt ,accounts c,users op,users sp " & " " & vbCrLf & _
                      "         Where nd.scheme = b.Code And nd.acno = mt.acno and b.CurrencyCode = c.CurrencyCode   " & vbCrLf & _
                      "         and nd.acno =c.acno and mt.operator=op.code and mt.supervisor=sp.code  " & vbCrLf & _
                      "         and od.scheme= b.code and od.acno = mt.acno  " & vbCrLf & _
                      "         and od.acno =c.acno and ((nd.renewaldate = ''' + convert(varchar(10),@mvrReportFor,101) + '''  " & vbCrLf & _
                      "         and IsNull(nd.status,0)=3 and mt.acno=nd.acno)  " & vbCrLf & _
                      "         or (od.acno=mt.acno and od.closingdate = ''' + convert(varchar(10),@mvrReportFor,101) + '''  " & vbCrLf & _
                      "         and IsNull(od.status,0)=9))  and nd.renewaldate=od.closingdate and (od.scheme = b.Code or nd.scheme=b.code)  " & vbCrLf & _
                      "         and IsNull(mt.status,0)=0 and mt.trndate=''' + convert(varchar(10),@mvrReportFor,101) + ''' " & vbCrLf & _
                      "         and ((nd.acno=mt.acno and nd.depositnumber=mt.depositnumber and crdr<4) or  " & vbCrLf & _
                      "         (od.acno=mt.acno and od.depositnumber=mt.depositnumber and crdr>3)) and od.acno=nd.acno   " & vbCrLf & _
                      "         and od.DepositNumber = nd.OldDepositNumber and mt.Type <25  and  case when isnull(mt.SystemGenerated,0) = 0  then op.AlphaCode  else  ''sys''  end = ''sys'' ' " & vbCrLf & _
                      "             if @TOBranchCode <> 9999  " & vbCrLf & _
                      "                 Begin " & vbCrLf & _
                      "                     set @strSql = @strSql + ' and nd.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      "                 End " & vbCrLf & _
                      "         set @strSql = @strSql + ' order by nd.branchcode,nd.acno,od.acno  '" & " " & vbCrLf & _
                      "         Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPOSITCONVERTED" stored procedure in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositConverted() As Boolean
        Dim SQL As String
        ' The date clause on both databases ends with '''', a literal holding one quote that
        ' closes the date in the built query. The branch clause appended after it begins with its
        ' own space.
        Try
            ' SQL is only assigned for Oracle and SQLServer. Any other DBType reaches SQL.Replace
            ' with Nothing, which throws, so the method returns False without touching the
            ' database.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' The Oracle parameter is P_WorkingDate, while the SQL Server one is
                ' @mvrReportFor; callers binding by name must use the one for their database.
                ' x.acno is the old account and x.convtoacno the new one, and both deposit rows
                ' must share the same DepositNumber. Rows whose new deposit has status 9 are left
                ' out. The branch range tests the old deposit's branch, while the ordering uses
                ' the new deposit's branch.
                SQL = "CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDepositConverted " & _
                "( " & _
                "    P_BranchCode IN Number , " & _
                "    P_WorkingDate IN Date , " & _
                "    P_TOBranchCode IN Number, " & _
                "    io_CV1 IN OUT SYS_REFCURSOR " & _
                " ) " & _
                "AS " & _
                "    v_strSql VARCHAR (8000); " & _
                "    v_err_code   NUMBER; " & _
                "    v_err_msg    VARCHAR2 (200); " & _
                "BEGIN   " & vbCrLf & _
                " " & vbCrLf & _
                "	BEGIN   " & vbCrLf & _
                "		v_strSql  :=  'select  distinct b.depositdate as trndate,b.branchcode,e.customernumber,   " & vbCrLf & _
                "		x.acno as OldAcNo,x.convtoacno as newAcNo,  " & vbCrLf & _
                "		a.receiptnumber as OldReceiptNumber,b.receiptnumber as NewReceiptNumber,   " & vbCrLf & _
                "		e.name,  c.AccountName as OldScheme,d.AccountName as NewScheme,   " & vbCrLf & _
                "		b.maturityamount as convMaturityAmount,  " & vbCrLf & _
                "		 f.alphacode as Opr, g.alphacode as Spr,   " & vbCrLf & _
                "		a.depositamount as OldDepAmt, b.depositamount as newDepAmt,   " & vbCrLf & _
                "		a.depositnumber as OldDepNo,b.depositnumber as NewDepNo,C.AlphaCode  as AlphaCodeOld,d.AlphaCode  as AlphaCodeNew,   " & vbCrLf & _
                "		C.CurrencyCode  as CurrencyCodeOld,d.CurrencyCode  as CurrencyCodeNew   " & vbCrLf & _
                "		from depositmaster a, depositmaster b,Accounttype c,Accounttype d, accounts e, users f, users g,trnfixedDeposit x    " & vbCrLf & _
                "		where a.acno = x.acno and b.acno = x.convtoacno and c.Code = e.Actype and d.Code=b.scheme   " & vbCrLf & _
                "		and e.operator =f.code and e.supervisor =g.code and e.acno   = x.acno     " & vbCrLf & _
                "		And a.DepositNumber = b.depositnumber  and a.scheme =c.code and nvl(b.status,0)<>9    " & vbCrLf & _
                "		and e.CurrencyCode = c.CurrencyCode and e.CurrencyCode = d.CurrencyCode     " & vbCrLf & _
                "		and b.depositdate = ''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy')  || '''';  " & vbCrLf & _
                " " & vbCrLf & _
                "		IF P_TOBranchCode <> 9999 THEN" & vbCrLf & _
                "			v_strSql  :=  v_strSql || ' and a.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & vbCrLf & _
                "		END IF;  " & vbCrLf & _
                "		v_strSql  :=  v_strSql || ' order by b.branchcode,x.acno   ';  " & vbCrLf & _
                " 	        OPEN io_CV1 FOR v_strSql; " & vbCrLf & _
                "   EXCEPTION " & vbCrLf & _
                "      WHEN OTHERS " & vbCrLf & _
                "      THEN" & vbCrLf & _
                "         v_err_code := SQLCODE; " & vbCrLf & _
                "         v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
                "         RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
                "   END;" & vbCrLf & _
                "END;"

            ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' This branch is taken only for DBType SQLServer, not for every non-Oracle value
                ' as in the methods above.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositConverted") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositConverted")
                End If

                ' Same conditions as the Oracle text, with the date parameter named @mvrReportFor.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositConverted] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @mvrReportFor	DATETIME, " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "		set @strSql  = 'select  distinct b.depositdate as trndate,b.branchcode,e.customernumber, " & vbCrLf & _
                      "		x.acno as OldAcNo,x.convtoacno as newAcNo, " & vbCrLf & _
                      "		a.receiptnumber as OldReceiptNumber,b.receiptnumber as NewReceiptNumber,  " & vbCrLf & _
                      "		e.name,  c.AccountName as OldScheme,d.AccountName as NewScheme,  " & vbCrLf & _
                      "		b.maturityamount as convMaturityAmount, " & vbCrLf & _
                      "		 f.alphacode as Opr, g.alphacode as Spr,  " & vbCrLf & _
                      "		a.depositamount as OldDepAmt, b.depositamount as newDepAmt,  " & vbCrLf & _
                      "		a.depositnumber as OldDepNo,b.depositnumber as NewDepNo,C.AlphaCode  as AlphaCodeOld,d.AlphaCode  as AlphaCodeNew,  " & vbCrLf & _
                      "		C.CurrencyCode  as CurrencyCodeOld,d.CurrencyCode  as CurrencyCodeNew  " & vbCrLf & _
                      "		from depositmaster a, depositmaster b,Accounttype c,Accounttype d, accounts e, users f, users g,trnfixedDeposit x   " & vbCrLf & _
                      "		where a.acno = x.acno and b.acno = x.convtoacno and c.Code = e.Actype and d.Code=b.scheme  " & vbCrLf & _
                      "		and e.operator =f.code and e.supervisor =g.code and e.acno   = x.acno    " & vbCrLf & _
                      "		And a.DepositNumber = b.depositnumber  and a.scheme =c.code and IsNull(b.status,0)<>9   " & vbCrLf & _
                      "		and e.CurrencyCode = c.CurrencyCode and e.CurrencyCode = d.CurrencyCode    " & vbCrLf & _
                      "		and b.depositdate = ''' + convert(varchar(10),@mvrReportFor,101) + ''''   " & vbCrLf & _
                      "		if @TOBranchCode <> 9999   " & vbCrLf & _
                      "		Begin   " & vbCrLf & _
                      "		    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' '  " & vbCrLf & _
                      "		End   " & vbCrLf & _
                      "		set @strSql = @strSql + ' order by b.branchcode,x.acno   '  " & vbCrLf & _
                      "		Execute SP_ExecuteSQL @strSql  " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            ' The Oracle text joins its header fragments with no CR LF and its body with CR LF.
            ' After the Replace both parts form one line, so they rely on the spaces at fragment
            ' ends.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDepTrntoOverdue" stored procedure (deposits transferred to overdue) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositTrntoOverdue() As Boolean
        ' Each branch both builds and executes its own text, so there is no shared SQL variable;
        ' every DBType other than Oracle takes the SQL Server path.
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Declared inside the Oracle branch, so the builder exists only on that path.
                Dim sqlBuilder As New System.Text.StringBuilder()

                ' The Oracle name is LANVOVEX_REPEXCPDepTrntoOverdue and the SQL Server name is
                ' LANVOVEX_REPEXCPDepositTrntoOverdue; callers must use the one for their
                ' database.
                sqlBuilder.AppendLine("Create Or Replace PROCEDURE LANVOVEX_REPEXCPDepTrntoOverdue")
                sqlBuilder.AppendLine("( ")
                ' Parameters in order: branch, report date, to-branch, cursor. The SQL Server
                ' procedure takes the same three inputs in the same order.
                sqlBuilder.AppendLine("        p_BranchCode IN NUMBER, ")
                sqlBuilder.AppendLine("        p_mvrReportFor    IN DATE, ")
                sqlBuilder.AppendLine("    p_TOBranchCode    IN NUMBER,")
                sqlBuilder.AppendLine("    io_CV1 In OUT SYS_REFCURSOR")
                sqlBuilder.AppendLine(") ")
                sqlBuilder.AppendLine("AS ")
                ' 4000 characters, less than the 8000 or 10000 used elsewhere; the select and its
                ' optional clauses must fit in it.
                sqlBuilder.AppendLine("    v_strSql varchar(4000);")
                sqlBuilder.AppendLine("       v_err_code   NUMBER;")
                sqlBuilder.AppendLine("       v_err_msg    VARCHAR2 (200);")
                sqlBuilder.AppendLine("BEGIN ")
                sqlBuilder.AppendLine("        BEGIN ")
                ' Deposits whose overduedate equals the report date. Operator and supervisor come
                ' from the account, not from a transaction.
                sqlBuilder.AppendLine("        v_strSql  := ' select a.branchcode,b.alphacode as mactype,a.acno as macno, a.depositnumber,  ")
                sqlBuilder.AppendLine("        a.receiptnumber, d.name, c.resaddress1, c.resaddress2, c.resaddress3, c.rescity, c.respin, a.depositamount,  ")
                sqlBuilder.AppendLine("        a.depositdate, a.interestamount, a.interestpaid, a.maturitydate, a.maturityamount,a.acno ,   ")
                sqlBuilder.AppendLine("        a.interestrate,d.ledger, a.overduedate, u1.alphacode as opr , u2.alphacode as spr,b.Code,d.CurrencyCode  ")
                sqlBuilder.AppendLine("        from depositmaster a, accounttype b, customer c, accounts d, users u1, users u2  ")
                ' b is reached through the deposit's scheme and checked against the account's
                ' currency, but the account's own actype is not compared with it.
                sqlBuilder.AppendLine("        Where a.acno = d.acno and a.scheme = b.code  and b.CurrencyCode = d.CurrencyCode  ")
                ' The account leads to the customer for the address and to its operator and
                ' supervisor; a missing customer or user row drops the deposit.
                sqlBuilder.AppendLine("        and d.customernumber =c.code and d.operator = u1.code and d.supervisor = u2.code  ")
                ' The final '''' is a literal holding one quote; it closes the date in the built
                ' query and leaves v_strSql with no trailing space, so the branch clause begins
                ' with its own.
                sqlBuilder.AppendLine("        and a.overduedate =''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || '''';")
                sqlBuilder.AppendLine("        if p_TOBranchCode <> 9999 then")
                sqlBuilder.AppendLine("            v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                sqlBuilder.AppendLine("        End if;")
                ' Within a branch, rows are sorted by account; deposits of one account keep no
                ' fixed order among themselves.
                sqlBuilder.AppendLine("        v_strSql := v_strSql || ' order by a.branchcode,a.acno ';")
                ' PL/SQL names are not case sensitive, so v_strsql here is the same variable as
                ' v_strSql above.
                sqlBuilder.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                sqlBuilder.AppendLine("           EXCEPTION")
                sqlBuilder.AppendLine("              WHEN OTHERS THEN")
                sqlBuilder.AppendLine("             v_err_code := SQLCODE;")
                sqlBuilder.AppendLine("             v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sqlBuilder.AppendLine("             RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sqlBuilder.AppendLine("       END;")
                sqlBuilder.AppendLine("END;")

                ' AppendLine ends each fragment with Environment.NewLine, which is CR LF on .NET
                ' Framework, so this Replace joins the lines. The leading spaces on each appended
                ' line are what keep the words apart.
                Me.ExecuteQuery(sqlBuilder.ToString.Replace(vbCrLf, ""), True, 180)
                ' Clearing the reference only releases the builder a little earlier; nothing reads
                ' it afterwards.
                sqlBuilder = Nothing

            Else

                ' The SQL Server name differs from the Oracle one by the word Deposit.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositTrntoOverdue") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositTrntoOverdue")
                End If

                ' The SQL Server text is held in a variable local to this branch and executed
                ' inside it.
                Dim strSQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositTrntoOverdue] " & vbCrLf & _
                                  " ( " & vbCrLf & _
                                  "     @BranchCode SMALLINT, " & vbCrLf & _
                                  "     @mvrReportFor	DATETIME, " & vbCrLf & _
                                  " 	@TOBranchCode	SMALLINT " & vbCrLf & _
                                  " ) " & vbCrLf & _
                                  " with ENCRYPTION " & vbCrLf & _
                                  " AS " & vbCrLf & _
                                  " Declare @strSql nvarchar(4000) " & vbCrLf & _
                                  " SET NOCOUNT ON; " & vbCrLf & _
                                  " BEGIN TRY " & vbCrLf & _
                                  "     BEGIN " & vbCrLf & _
                                  "		set @strSql  = ' select a.branchcode,b.alphacode as mactype,a.acno as macno, a.depositnumber,  " & vbCrLf & _
                                  "		a.receiptnumber, d.name, c.resaddress1, c.resaddress2, c.resaddress3, c.rescity, c.respin, a.depositamount,  " & vbCrLf & _
                                  "		a.depositdate, a.interestamount, a.interestpaid, a.maturitydate, a.maturityamount,a.acno ,   " & vbCrLf & _
                                  "		a.interestrate,d.ledger, a.overduedate, u1.alphacode as opr , u2.alphacode as spr,b.Code,d.CurrencyCode  " & vbCrLf & _
                                  "		from depositmaster a, accounttype b, customer c, accounts d, users u1, users u2  " & vbCrLf & _
                                  "		Where a.acno = d.acno and a.scheme = b.code  and b.CurrencyCode = d.CurrencyCode  " & vbCrLf & _
                                  "		and d.customernumber =c.code and d.operator = u1.code and d.supervisor = u2.code  " & vbCrLf & _
                                  "		and a.overduedate =''' + convert(varchar(10),@mvrReportFor,101) + ''''" & " " & vbCrLf & _
                                  "		if @TOBranchCode <> 9999  " & vbCrLf & _
                                  "		Begin " & vbCrLf & _
                                  "		    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                                  "		End " & vbCrLf & _
                                  "		set @strSql = @strSql + ' order by a.branchcode,a.acno ' " & vbCrLf & _
                                  "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                                  "     End " & vbCrLf & _
                                  " SET NOCOUNT OFF; " & vbCrLf & _
                                  " Return 1 " & vbCrLf & _
                                  " End Try " & vbCrLf & _
                                  " BEGIN CATCH " & vbCrLf & _
                                  " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                                  " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                                  " 	DECLARE @ErrorState INT; " & vbCrLf & _
                                  " 	SET NOCOUNT OFF; " & vbCrLf & _
                                  " 	SELECT  " & vbCrLf & _
                                  "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                                  "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                                  "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                                  " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                                  "     Return 0 " & vbCrLf & _
                                  " END CATCH " & vbCrLf

                Me.ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)

            End If

            ' Reached only after the branch's own ExecuteQuery has returned.
            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDepNoticetobeSent" stored procedure (deposit notices to be sent) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositNoticetobeSent() As Boolean
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                Dim sqlBuilder As New System.Text.StringBuilder()

                ' The Oracle name is LANVOVEX_REPEXCPDepNoticetobeSent with parameter
                ' p_WorkingDate. The SQL Server name is LANVOVEX_REPEXCPDepositNoticetobeSent with
                ' @mvrReportFor.
                sqlBuilder.AppendLine("Create Or Replace PROCEDURE LANVOVEX_REPEXCPDepNoticetobeSent")
                sqlBuilder.AppendLine("( ")
                ' Parameters in order: branch, working date, to-branch, cursor. The date is the
                ' day against which maturity plus notice days is compared.
                sqlBuilder.AppendLine("        p_BranchCode IN NUMBER, ")
                sqlBuilder.AppendLine("        p_WorkingDate IN DATE, ")
                sqlBuilder.AppendLine("        p_TOBranchCode IN NUMBER,")
                sqlBuilder.AppendLine("        io_CV1 IN OUT SYS_REFCURSOR")
                sqlBuilder.AppendLine(") ")
                sqlBuilder.AppendLine("AS ")
                sqlBuilder.AppendLine("v_strSql varchar(4000);")
                sqlBuilder.AppendLine("v_err_code   NUMBER;")
                sqlBuilder.AppendLine("v_err_msg    VARCHAR2 (200);")
                sqlBuilder.AppendLine("BEGIN ")
                sqlBuilder.AppendLine("        BEGIN ")
                ' s is the account, a the deposit, b the account type and c the customer.
                sqlBuilder.AppendLine("        v_strSql  := 'select b.alphacode as mactype,a.acno as macno,a.depositnumber, ")
                sqlBuilder.AppendLine("        a.receiptnumber,s.name,c.resaddress1, c.resaddress2,c.resaddress3, ")
                sqlBuilder.AppendLine("        c.rescity,c.respin, a.depositamount,a.depositdate, a.interestamount, ")
                ' s.operator and s.supervisor come back as stored user codes; no users table is
                ' joined here to turn them into alpha codes.
                sqlBuilder.AppendLine("        a.maturityamount, a.maturitydate,a.acno,s.operator,s.supervisor, ")
                ' s.Ledger, b.CurrencyCode and a.branchcode close the list; the trailing space
                ' separates them from the from clause on the next fragment.
                sqlBuilder.AppendLine("        a.interestpaid , a.interestrate, s.Ledger,b.CurrencyCode,a.branchcode ")
                sqlBuilder.AppendLine("        from depositmaster a, accounttype b, customer c, accounts s ")
                ' The account must match its type on code and currency, and the deposit's scheme
                ' must be that same type.
                sqlBuilder.AppendLine("        Where  b.CurrencyCode = s.CurrencyCode and  b.Code = s.Actype and a.scheme = b.Code And a.Acno = s.Acno And s.CustomerNumber = c.Code ")
                ' There is no date equality here, so a deposit keeps appearing every day once due.
                ' With noticetobesent 15 it lists from 15 days after maturity until the deposit or
                ' its account reaches status 9. Account types with noticetobesent 0 or null never
                ' appear.
                sqlBuilder.AppendLine("        and b.noticetobesent>0 and a.maturitydate + nvl(b.noticetobesent,0)  <= ''' || to_char(p_WorkingDate,'dd-MON-yyyy') ")
                ' This fragment continues the expression from the one above, closing the date
                ' literal with || '''. The CR LF between them is removed before execution, and
                ' PL/SQL would accept the break anyway.
                sqlBuilder.AppendLine("        || '''  and nvl(a.status,0) <>9 and nvl(s.status,0) <>9 ';")
                sqlBuilder.AppendLine("        if p_TOBranchCode <> 9999  then    ")
                sqlBuilder.AppendLine("            v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                sqlBuilder.AppendLine("        End if;")
                sqlBuilder.AppendLine("        v_strSql := v_strSql || ' order by a.branchcode,a.acno ' ;")
                sqlBuilder.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                sqlBuilder.AppendLine("           EXCEPTION")
                sqlBuilder.AppendLine("              WHEN OTHERS THEN")
                sqlBuilder.AppendLine("                 v_err_code := SQLCODE;")
                sqlBuilder.AppendLine("                 v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sqlBuilder.AppendLine("                 RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sqlBuilder.AppendLine("       END;")
                sqlBuilder.AppendLine("END;")

                Me.ExecuteQuery(sqlBuilder.ToString.Replace(vbCrLf, ""), True, 180)
                sqlBuilder = Nothing

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositNoticetobeSent") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositNoticetobeSent")
                End If

                ' dateadd adds the notice days to the maturity date, as the Oracle text does with
                ' date plus number.
                Dim strSQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositNoticetobeSent] " & vbCrLf & _
                              " ( " & vbCrLf & _
                              "     @BranchCode SMALLINT, " & vbCrLf & _
                              "     @mvrReportFor	DATETIME, " & vbCrLf & _
                              "     @TOBranchCode SMALLINT    " & vbCrLf & _
                              " ) " & vbCrLf & _
                              " with ENCRYPTION " & vbCrLf & _
                              " AS " & vbCrLf & _
                              " Declare @strSql nvarchar(4000) " & vbCrLf & _
                              " SET NOCOUNT ON; " & vbCrLf & _
                              " BEGIN TRY " & vbCrLf & _
                              "     BEGIN " & vbCrLf & _
                              "		set @strSql  = 'select b.alphacode as mactype,a.acno as macno,a.depositnumber," & vbCrLf & _
                              "		a.receiptnumber,s.name,c.resaddress1, c.resaddress2,c.resaddress3," & vbCrLf & _
                              "		c.rescity,c.respin, a.depositamount,a.depositdate, a.interestamount," & vbCrLf & _
                              "		a.maturityamount, a.maturitydate,a.acno,s.operator,s.supervisor," & vbCrLf & _
                              "		a.interestpaid , a.interestrate, s.Ledger,b.CurrencyCode,a.branchcode" & vbCrLf & _
                              "		from depositmaster a, accounttype b, customer c, accounts s" & vbCrLf & _
                              "		Where  b.CurrencyCode = s.CurrencyCode and  b.Code = s.Actype and a.scheme = b.Code And a.Acno = s.Acno And s.CustomerNumber = c.Code" & vbCrLf & _
                              "		and b.noticetobesent>0 and dateadd(Day, isnull(b.noticetobesent,0) ,a.maturitydate )" & vbCrLf & _
                              "		<= ''' + convert(varchar(10),@mvrReportFor,101) + '''  and IsNull(a.status,0) <>9 and IsNull(s.status,0) <>9 '" & vbCrLf & _
                              "		if @TOBranchCode <> 9999  " & vbCrLf & _
                              "		Begin " & vbCrLf & _
                              "		    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                              "		End " & vbCrLf & _
                              "		    set @strSql = @strSql + ' order by a.branchcode,a.acno ' " & vbCrLf & _
                              "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                              "     End " & vbCrLf & _
                              " SET NOCOUNT OFF; " & vbCrLf & _
                              " Return 1 " & vbCrLf & _
                              " End Try " & vbCrLf & _
                              " BEGIN CATCH " & vbCrLf & _
                              " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                              " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                              " 	DECLARE @ErrorState INT; " & vbCrLf & _
                              " 	SET NOCOUNT OFF; " & vbCrLf & _
                              " 	SELECT  " & vbCrLf & _
                              "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                              "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                              "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                              " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                              "         Return 0 " & vbCrLf & _
                              " END CATCH " & vbCrLf

                Me.ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)

            End If

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates LANVOVEX_REPEXCPDepositExtended on Oracle and LANVOVEX_REPEXCPDepositExtendedScroll
    ''' on SQL Server, which list the day's changehistory entries of one table code for deposits.
    ''' Returns True when the DDL ran, otherwise False.
    ''' </summary>
    Public Function CreateDepositExtended() As Boolean
        ' The table code parameter is P_TableCode on Oracle and @mIntTableCode on SQL Server, so
        ' callers binding by name must use the one for their database.
        Dim SQL As String
        Try
            ' As in CreateDepositConverted, only Oracle and SQLServer assign SQL. Any other DBType
            ' ends in False.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Lists changehistory rows dated the working date with the given tablecode and
                ' firstcode 3, joined to the deposit on acno, DepositNumber and branchcode.
                ' Deposits and accounts with status 9 are left out. The table code is spliced in
                ' as a bare number.
                SQL = "CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDepositExtended " & _
                "( " & _
                "    P_BranchCode IN Number , " & _
                "    P_WorkingDate IN Date , " & _
                "    P_TableCode IN Number, " & _
                "    P_TOBranchCode IN Number, " & _
                "    io_CV1 IN OUT SYS_REFCURSOR " & _
                " ) " & _
                "AS " & _
                "    v_strSql VARCHAR (8000); " & _
                "    v_err_code   NUMBER; " & _
                "    v_err_msg    VARCHAR2 (200); " & _
                "BEGIN " & _
                "    BEGIN   " & vbCrLf & _
                "	v_strSql  :=  'select c.corrdate as trndate,b.customernumber,a.acno,a.depositnumber,a.receiptnumber,b.name,c.olddesc,c.newdesc,   " & vbCrLf & _
                "	u1.alphacode as opr, u2.alphacode spr,ac.AlphaCode,ac.CurrencyCode,c.branchcode   " & vbCrLf & _
                "	from depositmaster a,accounts b,Accounttype ac, changehistory c, users u1, users u2   " & vbCrLf & _
                "	Where ac.Code = b.Actype and ac.CurrencyCode =b.CurrencyCode and  a.acno = b.acno And a.acno = c.acno   " & vbCrLf & _
                "	And a.DepositNumber = c.DepositNumber And a.branchcode = c.branchcode   " & vbCrLf & _
                "	and c.operator = u1.code and c.supervisor = u2.code   " & vbCrLf & _
                "	and NVL(a.status,0) <>9 and NVL(b.status,0) <>9   " & vbCrLf & _
                "	and c.tablecode = ' || P_TableCode || '  " & vbCrLf & _
                "	and c.firstcode = 3  " & vbCrLf & _
                "	and c.corrdate = ''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || '''';  " & vbCrLf & _
                "	" & vbCrLf & _
                "	IF P_TOBranchCode <> 9999 THEN   " & vbCrLf & _
                "		v_strSql  :=  v_strSql || ' and c.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & vbCrLf & _
                "	END IF; " & vbCrLf & _
                "	v_strSql  :=  v_strSql || ' order by c.branchcode,a.acno  ';         " & vbCrLf & _
                "     OPEN io_CV1 FOR v_strSql;  " & vbCrLf & _
                "   EXCEPTION " & vbCrLf & _
                "      WHEN OTHERS " & vbCrLf & _
                "      THEN  " & vbCrLf & _
                "         v_err_code := SQLCODE;  " & vbCrLf & _
                "         v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
                " " & vbCrLf & _
                "         RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " & vbCrLf & _
                "   END; " & vbCrLf & _
                " END;"

            ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' The SQL Server name carries a Scroll suffix that the Oracle name lacks.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositExtendedScroll") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositExtendedScroll")
                End If

                ' @mIntTableCode is written in with str(...,4), which right-aligns it in four
                ' characters: 12 becomes '  12', and the clause reads c.tablecode =   12. A
                ' five-digit code does not fit and comes out as ****, which makes the built query
                ' fail.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositExtendedScroll] " & vbCrLf & _
                       " ( " & vbCrLf & _
                       "     @BranchCode SMALLINT, " & vbCrLf & _
                       "     @mvrReportFor	DATETIME, " & vbCrLf & _
                       "     @mIntTableCode	SMALLINT, " & vbCrLf & _
                       "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                       " ) " & vbCrLf & _
                       " with ENCRYPTION " & vbCrLf & _
                       " AS " & vbCrLf & _
                       " Declare @strSql nvarchar(4000) " & vbCrLf & _
                       " SET NOCOUNT ON; " & vbCrLf & _
                       " BEGIN TRY " & vbCrLf & _
                       "     BEGIN " & vbCrLf & _
                       "		set @strSql  = 'select c.corrdate as trndate,b.customernumber,a.acno,a.depositnumber,a.receiptnumber,b.name,c.olddesc,c.newdesc, " & _
                       " " & vbCrLf & _
                       "		u1.alphacode as opr, u2.alphacode spr,ac.AlphaCode,ac.CurrencyCode,c.branchcode " & _
                       " " & vbCrLf & _
                       "		from depositmaster a,accounts b,Accounttype ac, changehistory c, users u1, users u2  " & vbCrLf & _
                       "		Where ac.Code = b.Actype and ac.CurrencyCode =b.CurrencyCode and  a.acno = b.acno And a.acno = c.acno  " & vbCrLf & _
                       "		And a.DepositNumber = c.DepositNumber And a.branchcode = c.branchcode  " & vbCrLf & _
                       "		and c.operator = u1.code and c.supervisor = u2.code  " & vbCrLf & _
                       "		and IsNull(a.status,0) <>9 and IsNull(b.status,0) <>9  " & vbCrLf & _
                       "		and c.tablecode = ' + str(@mIntTableCode,4) + ' " & vbCrLf & _
                       "		and c.firstcode = 3 " & vbCrLf & _
                       "		and c.corrdate = ''' + convert(varchar(10),@mvrReportFor,101) + ''''" & " " & vbCrLf & _
                       "		if @TOBranchCode <> 9999  " & vbCrLf & _
                       "		Begin " & vbCrLf & _
                       "		    set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                       "		End " & vbCrLf & _
                       "		    set @strSql = @strSql + ' order by c.branchcode,a.acno  ' " & vbCrLf & _
                       "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                       "     End " & vbCrLf & _
                       " SET NOCOUNT OFF; " & vbCrLf & _
                       " Return 1 " & vbCrLf & _
                       " End Try " & vbCrLf & _
                       " BEGIN CATCH " & vbCrLf & _
                       " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                       " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                       " 	DECLARE @ErrorState INT; " & vbCrLf & _
                       " 	SET NOCOUNT OFF; " & vbCrLf & _
                       " 	SELECT  " & vbCrLf & _
                       "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                       "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                       "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                       " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                       "         Return 0 " & vbCrLf & _
                       " END CATCH " & vbCrLf

            End If

            ' Some fragments of the SQL Server text end with & _ and no CR LF, and the fragment
            ' after them starts with a space, so the select list still reads correctly once the
            ' lines are joined.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates LANVOVEX_REPEXCPLIENNOTHING, the list of liens on basetype 6 accounts noted or
    ''' cancelled on a day. Returns True when the DDL ran, otherwise False.
    ''' </summary>
    Public Function CreateDepositLienNoting() As Boolean
        Try
            Dim SQL As String = ""

            ' The Oracle body puts its handler on the outer block, after the inner BEGIN ... END.
            ' Errors raised inside the inner block still reach it, so the effect matches the other
            ' procedures.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then


                ' The date and status come before the branch codes here, unlike most procedures in
                ' this class. p_Status 0 lists liens noted or cancelled on the day, with cancel
                ' users outer-joined so uncancelled liens still appear. 1 lists liens noted on the
                ' day. 2 lists liens cancelled on the day, with u1 and u2 joined on the cancel
                ' users. For status 2 the user columns come in a different order, so read the
                ' cursor by column name. Any other status leaves v_strSql null; the text then
                ' starts with "and" or "order by", and opening the cursor raises an error. The
                ' receiptnumber subquery must find at most one depositmaster row per acno and
                ' depositnumber, or the query fails.
                SQL = "  Create Or Replace PROCEDURE LANVOVEX_REPEXCPLIENNOTHING " & _
                      " ( " & _
                      "     p_WORKINGDATE IN DATE, " & _
                      "     p_Status IN NUMBER, " & _
                      "     p_BranchCode IN NUMBER, " & _
                      "     p_TOBranchCode IN NUMBER, " & _
                      " io_CV1 IN OUT SYS_REFCURSOR " & _
                      "  )  AS " & vbCrLf & _
                      " v_strSql varchar(4000); " & vbCrLf & _
                      " v_err_code   NUMBER; " & vbCrLf & _
                      " v_err_msg    VARCHAR2 (200); " & vbCrLf & _
                      " BEGIN  " & vbCrLf & _
                      " 	BEGIN  " & vbCrLf & _
                      " 	IF p_Status=0 THEN" & vbCrLf & _
                      "      v_strSql := 'select l.acno,l.depositnumber,l.notingdate,l.amount, l.remark,l.lienforaccount," & vbCrLf & _
                      " 		u1.alphacode as notingopr,u2.alphacode as notingspr,l.canceldate,l.cancelremark," & vbCrLf & _
                      " 		can1.alphacode as cancelopr,can2.alphacode as cancelspr,b.alphacode as mactype,c.name " & vbCrLf & _
                      " 		,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber and l.acno = d.acno) as receiptnumber " & vbCrLf & _
                      " 		, '''' as lientyp,b.CurrencyCode ,l.branchcode " & vbCrLf & _
                      " 		from lien l " & vbCrLf & _
                      " 		LEFT OUTER JOIN users can1 ON l.cancelopr=can1.code" & vbCrLf & _
                      " 		LEFT OUTER JOIN users can2 ON l.cancelspr=can2.code ,accounts c, accounttype b, users u1, users u2  " & vbCrLf & _
                      " 		Where l.acno = c.acno And c.actype = b.code and l.notingopr = u1.code and l.notingspr =u2.code  and b.CurrencyCode = c.CurrencyCode " & vbCrLf & _
                      " 		and b.basetype = 6 and (l.notingdate=''' || to_char(p_WORKINGDATE,'dd-MON-yyyy') || '''  " & vbCrLf & _
                      " 		or l.canceldate=''' || to_char(p_WORKINGDATE,'dd-MON-yyyy') || ''') '; " & vbCrLf & _
                      " 		END IF; " & vbCrLf & _
                      " 		IF p_Status=1 THEN " & vbCrLf & _
                      " 			v_strSql := 'select l.acno,l.depositnumber,l.notingdate,l.amount, l.remark,l.lienforaccount,u1.alphacode as notingopr,u2.alphacode as notingspr,l.canceldate,l.cancelremark, " & vbCrLf & _
                      "                 '''' as cancelopr, '''' as cancelspr,b.alphacode as mactype,c.name " & vbCrLf & _
                      " 			,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber and l.acno =d.acno) as receiptnumber " & vbCrLf & _
                      " 			, '''' as lientyp,b.CurrencyCode ,l.branchcode " & vbCrLf & _
                      " 			from lien l ,accounts c, accounttype b, users u1, users u2  " & vbCrLf & _
                      " 			Where l.acno = c.acno And c.actype = b.code and l.notingopr = u1.code and l.notingspr =u2.code and b.CurrencyCode = c.CurrencyCode " & vbCrLf & _
                      " 			and b.basetype = 6 and  (l.notingdate=''' || to_char(p_WORKINGDATE,'dd-MON-yyyy') || ''') ';" & vbCrLf & _
                      " 			END IF; " & vbCrLf & _
                      " 			IF p_Status=2 THEN " & vbCrLf & _
                      " 				v_strSql := 'select l.acno,l.depositnumber,l.notingdate,l.amount, l.remark,l.lienforaccount, " & vbCrLf & _
                      " 				u1.alphacode as cancelopr,u2.alphacode as cancelspr,l.canceldate,l.cancelremark, " & vbCrLf & _
                      " 			'''' as notingopr, '''' as notingspr,b.alphacode as mactype,c.name " & vbCrLf & _
                      "             ,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber and l.acno = d.acno) as receiptnumber " & vbCrLf & _
                      " 			, '''' as lientyp,b.CurrencyCode ,l.branchcode " & vbCrLf & _
                      " 			from lien l ,accounts c, accounttype b, users u1, users u2  " & vbCrLf & _
                      " 			Where l.acno = c.acno And c.actype = b.code and l.cancelopr = u1.code and l.cancelspr =u2.code and b.CurrencyCode = c.CurrencyCode " & vbCrLf & _
                      " 			and b.basetype = 6 and (l.canceldate=''' || to_char(p_WORKINGDATE,'dd-MON-yyyy') || ''')'; " & vbCrLf & _
                      " 			END IF; " & vbCrLf & _
                      " 			IF p_TOBranchCode<>9999 THEN " & vbCrLf & _
                      " 				v_strSql := v_strSql || ' and l.branchcode between  ' ||  p_BranchCode  || ' and ' ||  p_TOBranchCode || ' '; " & vbCrLf & _
                      " 			END IF; " & vbCrLf & _
                      " 			v_strSql := v_strSql || ' order by l.branchcode,l.acno '; " & vbCrLf & _
                      " 			open io_CV1 For v_strSql; " & vbCrLf & _
                      "     END; " & vbCrLf & _
                      "     EXCEPTION " & vbCrLf & _
                      " 		WHEN OTHERS " & vbCrLf & _
                      "     THEN " & vbCrLf & _
                      "         v_err_code := SQLCODE; " & vbCrLf & _
                      "         v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
                      "         RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
                      " END; "

            Else

                ' Each '''' inside the outer literal becomes '' in the built query, an empty
                ' string. On Oracle an empty string is null, so lientyp and the blank user columns
                ' come back null there but as empty text on SQL Server.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPLIENNOTHING") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPLIENNOTHING")
                End If

                ' Same three status cases as the Oracle text, with the date and status ahead of
                ' the branch codes.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPLIENNOTHING] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @WORKINGDATE DATETIME, " & vbCrLf & _
                      "     @Status smallint, " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @TOBranchCode SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      " 		if @Status=0 " & vbCrLf & _
                      " 			begin " & vbCrLf & _
                      " 				set @strSql='select l.acno,l.depositnumber,l.notingdate,l.amount, l.remark,l.lienforaccount, " & vbCrLf & _
                      " 				u1.alphacode as notingopr,u2.alphacode as notingspr,l.canceldate,l.cancelremark," & vbCrLf & _
                      " 				can1.alphacode as cancelopr,can2.alphacode as cancelspr,b.alphacode as mactype,c.name " & vbCrLf & _
                      " 				,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber and l.acno = d.acno) as receiptnumber " & vbCrLf & _
                      " 				, '''' as lientyp,b.CurrencyCode ,l.branchcode" & vbCrLf & _
                      " 				from lien l " & vbCrLf & _
                      " 				LEFT OUTER JOIN users can1 ON l.cancelopr=can1.code " & vbCrLf & _
                      " 				LEFT OUTER JOIN users can2 ON l.cancelspr=can2.code " & vbCrLf & _
                      " 				,accounts c, accounttype b, users u1, users u2  " & vbCrLf & _
                      " 				Where l.acno = c.acno And c.actype = b.code and l.notingopr = u1.code and l.notingspr =u2.code and b.CurrencyCode = c.CurrencyCode  " & vbCrLf & _
                      " 				and b.basetype = 6 and (l.notingdate=''' + convert(varchar(10),@WORKINGDATE,101) + ''' " & vbCrLf & _
                      " 				or l.canceldate=''' + convert(varchar(10),@WORKINGDATE,101) + ''') '" & " " & vbCrLf & _
                      " 			end " & vbCrLf & _
                      " 		if @Status=1 " & vbCrLf & _
                      " 			begin " & vbCrLf & _
                      " 				set @strSql='select l.acno,l.depositnumber,l.notingdate,l.amount, l.remark,l.lienforaccount," & vbCrLf & _
                      " 				u1.alphacode as notingopr,u2.alphacode as notingspr,l.canceldate,l.cancelremark, " & vbCrLf & _
                      " 				'''' as cancelopr, '''' as cancelspr,b.alphacode as mactype,c.name " & vbCrLf & _
                      " 				,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber and l.acno = d.acno) as receiptnumber " & vbCrLf & _
                      " 				, '''' as lientyp,b.CurrencyCode,l.branchcode " & vbCrLf & _
                      " 				from lien l ,accounts c, accounttype b, users u1, users u2  " & vbCrLf & _
                      " 				Where l.acno = c.acno And c.actype = b.code and l.notingopr = u1.code and l.notingspr =u2.code and b.CurrencyCode = c.CurrencyCode  " & vbCrLf & _
                      " 				and b.basetype = 6 and  (l.notingdate=''' + convert(varchar(10),@WORKINGDATE,101) + ''') '" & " " & vbCrLf & _
                      " 			end " & vbCrLf & _
                      " 		if @Status=2 " & vbCrLf & _
                      " 			begin " & vbCrLf & _
                      " 				set @strSql='select l.acno,l.depositnumber,l.notingdate,l.amount, l.remark,l.lienforaccount, " & vbCrLf & _
                      " 				u1.alphacode as cancelopr,u2.alphacode as cancelspr,l.canceldate,l.cancelremark," & vbCrLf & _
                      " 				'''' as notingopr, '''' as notingspr,b.alphacode as mactype,c.name " & vbCrLf & _
                      " 				,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber and l.acno = d.acno) as receiptnumber " & vbCrLf & _
                      " 				, '''' as lientyp,b.CurrencyCode ,l.branchcode" & vbCrLf & _
                      " 				from lien l ,accounts c, accounttype b, users u1, users u2  " & vbCrLf & _
                      " 				Where l.acno = c.acno And c.actype = b.code and l.cancelopr = u1.code and l.cancelspr =u2.code and b.CurrencyCode = c.CurrencyCode  " & vbCrLf & _
                      " 				and b.basetype = 6 and (l.canceldate=''' + convert(varchar(10),@WORKINGDATE,101) + ''')'  " & vbCrLf & _
                      " 			end " & vbCrLf & _
                      " 		if @TOBranchCode<>9999 " & vbCrLf & _
                      " 			begin " & vbCrLf & _
                      " 				set @strSql=@strSql + ' and l.branchcode between  ' +  str(@BranchCode,4)  + ' and ' +  str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      " 			end " & vbCrLf & _
                      " 		set @strSql=@strSql + ' order by l.branchcode,l.acno '" & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "         Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the list of deposits with unpaid instalments: LANVOVEX_REPEXCPDepNewListInstDue on
    ''' Oracle and LANVOVEX_REPEXCPDepositNewListofInstalmentDue on SQL Server. Returns True when
    ''' the DDL ran, otherwise False.
    ''' </summary>
    Public Function CreateDepositListofInstalmentDue() As Boolean
        Try
            Dim SQL As String

            ' Only Oracle and SQLServer assign SQL. Any other DBType throws at SQL.Replace and
            ' returns False.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' There is no date parameter, so the list reflects the counters as they stand. A
                ' deposit is listed when dueinstallament exceeds paidinstallment; 5 due and 3 paid
                ' lists it, while 0 due never does. Status 9 deposits are left out.
                SQL = " CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDepNewListInstDue ( " & _
               "     P_BranchCode IN Number , " & _
               "     P_TOBranchCode IN Number, " & _
               "     io_CV1 IN OUT SYS_REFCURSOR " & _
               " ) " & _
               "AS " & _
               " " & _
               "     v_strSql VARCHAR (8000); " & _
               "    v_err_code   NUMBER; " & _
               "    v_err_msg    VARCHAR2 (200); " & _
               "BEGIN   " & vbCrLf & _
               " " & vbCrLf & _
               "	BEGIN   " & vbCrLf & _
               "		v_strSql  :=  'select  a.acno as macno,b.alphacode as mactype, c.name, a.depositamount,  " & vbCrLf & _
               "		a.depositdate, a.dateofdeposit,c.ledger, a.depositnumber,a.dueinstallament,a.paidinstallment,  " & vbCrLf & _
               "		a.InstallmentPaidDate , a.InstallmentDueDate, a.InstallmentAmount,b.AlphaCode,b.CurrencyCode,a.branchcode from depositmaster a,accounttype b,accounts c  " & vbCrLf & _
               "		Where a.Acno = c.Acno And b.Code = c.AcType and a.dueinstallament> a.paidinstallment and a.dueinstallament>0  " & vbCrLf & _
               "		and NVL(a.status,0) <> 9  and b.CurrencyCode = c.CurrencyCode';  " & vbCrLf & _
               "		IF P_TOBranchCode <> 9999 THEN  " & vbCrLf & _
               "			v_strSql  :=  v_strSql || ' and a.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & vbCrLf & _
               "		END IF; " & vbCrLf & _
               " 	   " & vbCrLf & _
               "		v_strSql  :=  v_strSql || ' order by a.branchcode,a.acno  ';  " & vbCrLf & _
               "         OPEN io_CV1 FOR v_strSql; " & vbCrLf & _
               "   EXCEPTION " & vbCrLf & _
               "      WHEN OTHERS " & vbCrLf & _
               "      THEN " & vbCrLf & _
               "         	v_err_code := SQLCODE; " & vbCrLf & _
               "         	v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
               "         	RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
               "   	END; " & vbCrLf & _
               "END; "

            ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' The SQL Server name is longer than the Oracle one; callers must use the one for
                ' their database.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositNewListofInstalmentDue") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositNewListofInstalmentDue")
                End If

                ' str pads each branch code to four characters, so branch 3 is written as '   3'
                ' and 12 as '  12', and both still compare as numbers. A code of five digits, such
                ' as 12345, comes out as **** and the built query fails.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositNewListofInstalmentDue] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      " 	@TOBranchCode	SMALLINT " & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      " 		set @strSql  = 'select  a.acno as macno,b.alphacode as mactype, c.name, a.depositamount, " & vbCrLf & _
                      " 		a.depositdate, a.dateofdeposit,c.ledger, a.depositnumber,a.dueinstallament,a.paidinstallment, " & vbCrLf & _
                      " 		a.InstallmentPaidDate , a.InstallmentDueDate, a.InstallmentAmount,b.AlphaCode,b.CurrencyCode,a.branchcode from depositmaster a,accounttype b,accounts c " & vbCrLf & _
                      " 		Where a.Acno = c.Acno And b.Code = c.AcType and a.dueinstallament> a.paidinstallment and a.dueinstallament>0 " & vbCrLf & _
                      " 		and IsNull(a.status,0) <> 9  and b.CurrencyCode = c.CurrencyCode' " & vbCrLf & _
                      "             if @TOBranchCode <> 9999   " & vbCrLf & _
                      "             	Begin    " & vbCrLf & _
                      " 				    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' '   " & vbCrLf & _
                      " 				End   " & vbCrLf & _
                      " 				    set @strSql = @strSql + ' order by a.branchcode,a.acno  '   " & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql  " & vbCrLf & _
                      "      End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If


            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDepositACCorr" stored procedure (deposit account corrections) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositAccountCorrection() As Boolean
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                Dim sqlBuilder As New System.Text.StringBuilder()

                ' The Oracle name ends in ACCorr, while the SQL Server name ends in ACCorrection.
                sqlBuilder.AppendLine("Create Or Replace PROCEDURE LANVOVEX_REPEXCPDepositACCorr")
                sqlBuilder.AppendLine("(")
                ' Parameters in order: branch, report date, table code, to-branch, cursor. The SQL
                ' Server version takes the same four inputs in the same order.
                sqlBuilder.AppendLine("    p_BranchCode IN NUMBER,")
                sqlBuilder.AppendLine("    p_mvrReportFor IN DATE,")
                sqlBuilder.AppendLine("    p_mIntTableCode IN NUMBER,")
                sqlBuilder.AppendLine("    p_TOBranchCode IN NUMBER,")
                sqlBuilder.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                sqlBuilder.AppendLine(")")
                sqlBuilder.AppendLine(" AS ")
                sqlBuilder.AppendLine(" v_strSql varchar(4000);")
                sqlBuilder.AppendLine(" v_err_code   NUMBER;")
                sqlBuilder.AppendLine(" v_err_msg    VARCHAR2 (200);")
                sqlBuilder.AppendLine(" BEGIN ")
                sqlBuilder.AppendLine("        BEGIN")
                ' tableandfieldnames turns each changehistory tablecode and fieldcode pair into
                ' names. p_mIntTableCode, spliced in as a bare number, chooses which table's
                ' corrections are listed. Accounts with status 9 are left out.
                sqlBuilder.AppendLine("                v_strSql := ' select a.tablename, a.fieldname, b.branchcode, d.customernumber, ")
                sqlBuilder.AppendLine("                            b.acno, b.depositnumber, b.OldValue, b.NewValue, opr.alphacode opr, spr.alphacode spr,")
                ' b.branchcode and d.branchcode are both returned under the name branchcode; only
                ' their position in the row tells them apart.
                sqlBuilder.AppendLine("                            b.corrdate,at.alphacode,at.currencyCode,d.branchcode  from tableandfieldnames a, changehistory b, ")
                sqlBuilder.AppendLine("                            depositmaster c,Accounts d, users opr, users spr,accounttype at  Where  at.CurrencyCode = d.CurrencyCode")
                sqlBuilder.AppendLine("                            and  at.code = d.actype and a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode And b.acno = c.acno")
                ' A change row must match a deposit on account and deposit number, and that
                ' account must exist with its type; a change row with no matching deposit does not
                ' list.
                sqlBuilder.AppendLine("                            and b.depositnumber = c.depositnumber and c.acno=d.acno and b.operator = opr.code  and b.supervisor = spr.code")
                sqlBuilder.AppendLine("                            and nvl(d.status,0)<>9 ")
                ' After the date, the PL/SQL literal reopens and runs on into the next fragment.
                ' Once CR LF is removed, only that fragment's leading spaces separate the closing
                ' quote of the date from and.
                sqlBuilder.AppendLine("                            and b.corrdate = ''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || '''")
                ' The table code is concatenated in as a bare number, so 12 gives
                ' a.tablenumber=12. A null code leaves a.tablenumber= with no value, and the open
                ' fails.
                sqlBuilder.AppendLine("                            and a.tablenumber=' || p_mIntTableCode || ' ';")
                sqlBuilder.AppendLine("                if p_TOBranchCode <> 9999  then")
                ' The branch range tests the account's branch, the same column used as the first
                ' sort key.
                sqlBuilder.AppendLine("                    v_strSql := v_strSql || ' and d.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';")
                sqlBuilder.AppendLine("                End if;")
                sqlBuilder.AppendLine("                v_strSql := v_strSql || ' order by d.branchcode,corrdate ';")
                sqlBuilder.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                sqlBuilder.AppendLine("        EXCEPTION")
                sqlBuilder.AppendLine("        WHEN OTHERS")
                sqlBuilder.AppendLine("        THEN")
                sqlBuilder.AppendLine("        v_err_code := SQLCODE;")
                sqlBuilder.AppendLine("        v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sqlBuilder.AppendLine("        RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sqlBuilder.AppendLine("       END;")
                sqlBuilder.AppendLine("END;")

                Me.ExecuteQuery(sqlBuilder.ToString.Replace(vbCrLf, ""), True, 180)
                sqlBuilder = Nothing

            Else

                ' The SQL Server name is LANVOVEX_REPEXCPDepositACCorrection, not the Oracle
                ' ACCorr.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositACCorrection") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositACCorrection")
                End If

                ' On SQL Server the table code goes through str(@mIntTableCode,4) and comes out
                ' padded, as '  12', which still compares as a number.
                Dim strSQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositACCorrection] " & vbCrLf & _
                             " ( " & vbCrLf & _
                             "     @BranchCode SMALLINT, " & vbCrLf & _
                             "     @mvrReportFor	DATETIME, " & vbCrLf & _
                             "     @mIntTableCode	SMALLINT, " & vbCrLf & _
                             "	    @TOBranchCode	SMALLINT     " & vbCrLf & _
                             " ) " & vbCrLf & _
                             " with ENCRYPTION " & vbCrLf & _
                             " AS " & vbCrLf & _
                             " Declare @strSql nvarchar(4000) " & vbCrLf & _
                             " SET NOCOUNT ON; " & vbCrLf & _
                             " BEGIN TRY " & vbCrLf & _
                             "     BEGIN " & vbCrLf & _
                             "		set @strSql  = ' select a.tablename, a.fieldname, b.branchcode, d.customernumber, " & vbCrLf & _
                             "		b.acno, b.depositnumber, b.OldValue, b.NewValue, opr.alphacode opr, spr.alphacode spr," & vbCrLf & _
                             "		b.corrdate,at.alphacode,at.currencyCode,d.branchcode  from tableandfieldnames a, changehistory b, " & vbCrLf & _
                             "		depositmaster c,Accounts d, users opr, users spr,accounttype at  Where  at.CurrencyCode = d.CurrencyCode" & vbCrLf & _
                             "		and  at.code = d.actype and a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode And b.acno = c.acno" & vbCrLf & _
                             "		and b.depositnumber = c.depositnumber and c.acno=d.acno and b.operator = opr.code  and b.supervisor = spr.code" & vbCrLf & _
                             "		and IsNull(d.status,0)<>9 " & vbCrLf & _
                             "		and b.corrdate = ''' + convert(varchar(10),@mvrReportFor,101) + ''' " & vbCrLf & _
                             "		and a.tablenumber=' + str(@mIntTableCode,4) + ' '" & vbCrLf & _
                             "		if @TOBranchCode <> 9999  " & vbCrLf & _
                             "		Begin " & vbCrLf & _
                             "		    set @strSql = @strSql + ' and d.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                             "		End " & vbCrLf & _
                             "		    set @strSql = @strSql + ' order by d.branchcode,corrdate ' " & vbCrLf & _
                             "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                             "     End " & vbCrLf & _
                             " SET NOCOUNT OFF; " & vbCrLf & _
                             " Return 1 " & vbCrLf & _
                             " End Try " & vbCrLf & _
                             " BEGIN CATCH " & vbCrLf & _
                             " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                             " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                             " 	DECLARE @ErrorState INT; " & vbCrLf & _
                             " 	SET NOCOUNT OFF; " & vbCrLf & _
                             " 	SELECT  " & vbCrLf & _
                             "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                             "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                             "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                             " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                             "     Return 0 " & vbCrLf & _
                             " END CATCH " & vbCrLf

                Me.ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)

            End If

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDepositNewOpened" stored procedure (newly opened deposits) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositNewOpened() As Boolean
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                Dim sqlBuilder As New System.Text.StringBuilder()

                ' The SQL Server name carries a Scroll suffix that this Oracle name lacks.
                sqlBuilder.AppendLine("Create Or Replace PROCEDURE LANVOVEX_REPEXCPDepositNewOpened")
                sqlBuilder.AppendLine("(")
                ' Parameters in order: branch, report date, to-branch, cursor.
                sqlBuilder.AppendLine("        p_BranchCode IN NUMBER,")
                sqlBuilder.AppendLine("        p_mvrReportFor IN DATE,")
                sqlBuilder.AppendLine("        p_TOBranchCode IN NUMBER,")
                sqlBuilder.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR    ")
                sqlBuilder.AppendLine(")")
                sqlBuilder.AppendLine(" AS ")
                sqlBuilder.AppendLine(" v_strSql varchar(4000);")
                sqlBuilder.AppendLine(" v_err_code   NUMBER;")
                sqlBuilder.AppendLine(" v_err_msg    VARCHAR2 (200);")
                sqlBuilder.AppendLine(" BEGIN")
                sqlBuilder.AppendLine("        BEGIN")
                ' Lists deposits whose deposit date is the report date on basetype 6 schemes,
                ' excluding status 9. Operator and supervisor come from the account.
                sqlBuilder.AppendLine("        v_strSql :=  'select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, ")
                sqlBuilder.AppendLine("        c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, ")
                sqlBuilder.AppendLine("        a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator, ")
                sqlBuilder.AppendLine("        u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.Code,b.CurrencyCode ")
                sqlBuilder.AppendLine("        from depositmaster a, accounttype b, accounts c, users u1, users u2 ")
                ' The account's type and the deposit's scheme must both equal b.Code, so a deposit
                ' lists only when it sits in an account of its own scheme.
                sqlBuilder.AppendLine("        Where b.Code = c.Actype and a.acno = c.acno And a.scheme = b.Code And c.Operator = u1.Code and b.CurrencyCode = c.CurrencyCode  ")
                sqlBuilder.AppendLine("        And c.Supervisor = u2.Code ")
                ' Status 9 is excluded through NVL, so a deposit with a null status still lists.
                sqlBuilder.AppendLine("        and nvl(a.status,0)<>9 and a.depositdate =''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || '''")
                ' The literal ends right after basetype=6; the branch clause and the order by text
                ' both start with a space.
                sqlBuilder.AppendLine("        and b.basetype=6';")
                sqlBuilder.AppendLine("        if p_TOBranchCode <> 9999 then")
                ' This clause ends without a trailing space. The order by text appended next
                ' starts with one.
                sqlBuilder.AppendLine("                v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || '';")
                sqlBuilder.AppendLine("        End if;")
                sqlBuilder.AppendLine("        v_strSql := v_strSql || ' order by a.BranchCode,a.acno ';")
                sqlBuilder.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                sqlBuilder.AppendLine("           EXCEPTION")
                sqlBuilder.AppendLine("              WHEN OTHERS THEN")
                sqlBuilder.AppendLine("                 v_err_code := SQLCODE;")
                sqlBuilder.AppendLine("                 v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sqlBuilder.AppendLine("                 RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sqlBuilder.AppendLine("       END;")
                sqlBuilder.AppendLine("END;")

                Me.ExecuteQuery(sqlBuilder.ToString.Replace(vbCrLf, ""), True, 180)
                sqlBuilder = Nothing

            Else

                ' The SQL Server name carries a Scroll suffix that the Oracle name lacks.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositNewOpenedScroll") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositNewOpenedScroll")
                End If

                ' In the SQL Server text the branch clause ends with + '', which adds nothing; the
                ' order by text supplies the separating space.
                Dim strSQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositNewOpenedScroll] " & vbCrLf & _
                             " ( " & vbCrLf & _
                             "     @BranchCode SMALLINT, " & vbCrLf & _
                             "     @mvrReportFor	DATETIME, " & vbCrLf & _
                             "     @TOBranchCode SMALLINT " & vbCrLf & _
                             " ) " & vbCrLf & _
                             " with ENCRYPTION " & vbCrLf & _
                             " AS " & vbCrLf & _
                             " Declare @strSql nvarchar(4000) " & vbCrLf & _
                             " SET NOCOUNT ON; " & vbCrLf & _
                             " BEGIN TRY " & vbCrLf & _
                             "     BEGIN " & vbCrLf & _
                             "		set @strSql  =  'select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, " & vbCrLf & _
                             "		c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, " & vbCrLf & _
                             "		a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator, " & vbCrLf & _
                             "		u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.Code,b.CurrencyCode " & vbCrLf & _
                             "		from depositmaster a, accounttype b, accounts c, users u1, users u2 " & vbCrLf & _
                             "		Where b.Code = c.Actype and a.acno = c.acno And a.scheme = b.Code And c.Operator = u1.Code and b.CurrencyCode = c.CurrencyCode  " & vbCrLf & _
                             "		And c.Supervisor = u2.Code " & vbCrLf & _
                             "		and IsNull(a.status,0)<>9 and a.depositdate =''' + convert(varchar(10),@mvrReportFor,101) + ''' " & vbCrLf & _
                             "		and b.basetype=6'" & vbCrLf & _
                             "		if @TOBranchCode <> 9999  " & vbCrLf & _
                             "		    Begin " & vbCrLf & _
                             "		        set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ''" & vbCrLf & _
                             "		    End" & vbCrLf & _
                             "		set @strSql = @strSql + ' order by a.BranchCode,a.acno ' " & vbCrLf & _
                             "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                             "     End " & vbCrLf & _
                             " SET NOCOUNT OFF; " & vbCrLf & _
                             " Return 1 " & vbCrLf & _
                             " End Try " & vbCrLf & _
                             " BEGIN CATCH " & vbCrLf & _
                             " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                             " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                             " 	DECLARE @ErrorState INT; " & vbCrLf & _
                             " 	SET NOCOUNT OFF; " & vbCrLf & _
                             " 	SELECT  " & vbCrLf & _
                             "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                             "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                             "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                             " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                             "     Return 0 " & vbCrLf & _
                             " END CATCH " & vbCrLf

                Me.ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)

            End If

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDepositReprintList" stored procedure (reprinted deposit receipts) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositReprintList() As Boolean
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                Dim sqlBuilder As New System.Text.StringBuilder()

                ' Unquoted, so Oracle keeps this name in upper case; the SQL Server procedure has
                ' the same name.
                sqlBuilder.AppendLine("Create Or Replace PROCEDURE LANVOVEX_REPEXCPDepositReprintList")
                sqlBuilder.AppendLine("( ")
                ' Parameters in order: branch, report date, to-branch, cursor.
                sqlBuilder.AppendLine("        p_BranchCode IN NUMBER, ")
                sqlBuilder.AppendLine("        p_mvrReportFor IN DATE, ")
                sqlBuilder.AppendLine("        p_TOBranchCode IN NUMBER,")
                sqlBuilder.AppendLine("        io_CV1 IN OUT SYS_REFCURSOR")
                sqlBuilder.AppendLine(") ")
                sqlBuilder.AppendLine("AS ")
                sqlBuilder.AppendLine("        v_strSql varchar(4000);")
                sqlBuilder.AppendLine("       v_err_code   NUMBER;")
                sqlBuilder.AppendLine("       v_err_msg    VARCHAR2 (200);")
                sqlBuilder.AppendLine("BEGIN ")
                sqlBuilder.AppendLine("        BEGIN ")
                ' Lists receipts reprinted on the report date with fdRPrinted above 1, skipping
                ' reprint code 8 and reprint or deposit rows with status 9. Reasons are
                ' outer-joined, so a code with no FDReprintReason row still lists, with a null
                ' FDPrintReason. Operator and supervisor come from the reprint row.
                sqlBuilder.AppendLine("        v_strSql  := 'select A.BranchCode,A.DateOfDeposit as TrnDt,B.CustomerNumber, ")
                sqlBuilder.AppendLine("        A.AcNo,A.ReceiptNumber,B.Name,A.DepositAmount,A.MaturityAmount, ")
                sqlBuilder.AppendLine("        A.DepositDate,A.MaturityDate,C.AlphaCode as Opr,D.AlphaCode as Sup, ")
                ' OldReceiptNo and NewReceiptNo come from the reprint row and no distinct is
                ' applied, so a deposit reprinted twice on one day lists twice, once per reprint
                ' row.
                sqlBuilder.AppendLine("        E.OldReceiptNo,E.NewReceiptNo,F.FDPrintReason,E.DepositNo,AC.AlphaCode,AC.CurrencyCode ")
                ' E is the only table in join syntax; the left outer join attaches F to E alone,
                ' and the other tables are joined in the where clause.
                sqlBuilder.AppendLine("        from depositmaster A,Accounts B,AccountType AC,Users C,Users D,FDReprint E left outer join FDReprintReason F on E.RePrintCode = F.FDPrintCode  ")
                ' fdRPrinted above 1 is required: 2 lists, 1 does not.
                sqlBuilder.AppendLine("        where  AC.CurrencyCode = B.CurrencyCode and  AC.Code=B.Actype and  nvl(A.status,0) <> 9 and nvl(E.Status,0)<>9 and A.fdRPrinted>1 ")
                sqlBuilder.AppendLine("        and A.AcNo=B.ACno and e.Operator=C.Code and e.Supervisor=D.Code and ")
                ' Each deposit is matched to its reprint rows on account and deposit number.
                sqlBuilder.AppendLine("        A.DepositNumber=E.DepositNo and A.AcNo=E.AcNo   ")
                ' e.reprintcode<>8 has no NVL, so it drops rows with a null reprint code as well
                ' as those with code 8.
                sqlBuilder.AppendLine("        and e.printdate =''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || ''' and e.reprintcode<>8  ';")
                sqlBuilder.AppendLine("        if p_TOBranchCode <> 9999 then")
                sqlBuilder.AppendLine("                v_strSql := v_strSql || ' and A.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';")
                sqlBuilder.AppendLine("        End if;")
                ' Sorted by branch, customer and account, the same order as the not-printed list.
                sqlBuilder.AppendLine("        v_strSql := v_strSql || ' Order By A.BranchCode,B.CustomerNumber,A.AcNo ';")
                sqlBuilder.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                sqlBuilder.AppendLine("           EXCEPTION")
                sqlBuilder.AppendLine("              WHEN OTHERS THEN")
                sqlBuilder.AppendLine("             v_err_code := SQLCODE;")
                sqlBuilder.AppendLine("             v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sqlBuilder.AppendLine("             RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sqlBuilder.AppendLine("       END;")
                sqlBuilder.AppendLine("END;")

                Me.ExecuteQuery(sqlBuilder.ToString.Replace(vbCrLf, ""), True, 180)
                sqlBuilder = Nothing

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositReprintList") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositReprintList")
                End If

                Dim strSQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositReprintList] " & vbCrLf & _
                              " ( " & vbCrLf & _
                              "     @BranchCode SMALLINT, " & vbCrLf & _
                              "     @mvrReportFor	DATETIME, " & vbCrLf & _
                              "     @TOBranchCode	SMALLINT " & vbCrLf & _
                              " ) " & vbCrLf & _
                              " with ENCRYPTION " & vbCrLf & _
                              " AS " & vbCrLf & _
                              " Declare @strSql nvarchar(4000) " & vbCrLf & _
                              " SET NOCOUNT ON; " & vbCrLf & _
                              " BEGIN TRY " & vbCrLf & _
                              "     BEGIN " & vbCrLf & _
                              "		set @strSql  = 'select A.BranchCode,A.DateOfDeposit as TrnDt,B.CustomerNumber," & vbCrLf & _
                              "		A.AcNo,A.ReceiptNumber,B.Name,A.DepositAmount,A.MaturityAmount," & vbCrLf & _
                              "		A.DepositDate,A.MaturityDate,C.AlphaCode as Opr,D.AlphaCode as Sup," & vbCrLf & _
                              "		E.OldReceiptNo,E.NewReceiptNo,F.FDPrintReason,E.DepositNo,AC.AlphaCode,AC.CurrencyCode" & vbCrLf & _
                              "		from depositmaster A,Accounts B,AccountType AC,Users C,Users D,FDReprint E left outer join FDReprintReason F on E.RePrintCode = F.FDPrintCode " & vbCrLf & _
                              "		where  AC.CurrencyCode = B.CurrencyCode and  AC.Code=B.Actype and  IsNull(A.status,0) <> 9 and IsNull(E.Status,0)<>9 and A.fdRPrinted>1" & vbCrLf & _
                              "		and A.AcNo=B.ACno and e.Operator=C.Code and e.Supervisor=D.Code and" & vbCrLf & _
                              "		A.DepositNumber=E.DepositNo and A.AcNo=E.AcNo  " & vbCrLf & _
                              "		and e.printdate =''' + convert(varchar(10),@mvrReportFor,101) + ''' and e.reprintcode<>8  '" & vbCrLf & _
                              "		if @TOBranchCode <> 9999  " & vbCrLf & _
                              "		    Begin " & vbCrLf & _
                              "		        set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                              "		    End " & vbCrLf & _
                              "		set @strSql = @strSql + ' Order By A.BranchCode,B.CustomerNumber,A.AcNo ' " & vbCrLf & _
                              "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                              "     End " & vbCrLf & _
                              " SET NOCOUNT OFF; " & vbCrLf & _
                              " Return 1 " & vbCrLf & _
                              " End Try " & vbCrLf & _
                              " BEGIN CATCH " & vbCrLf & _
                              " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                              " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                              " 	DECLARE @ErrorState INT; " & vbCrLf & _
                              " 	SET NOCOUNT OFF; " & vbCrLf & _
                              " 	SELECT  " & vbCrLf & _
                              "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                              "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                              "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                              " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                              "     Return 0 " & vbCrLf & _
                              " END CATCH " & vbCrLf

                Me.ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)

            End If

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function


    ''' <summary>
    ''' Creates the stored procedure listing deposits opened but not printed
    ''' ("LANVOVEX_REPEXCPDEPOPENEDNOTPRINT" on Oracle, "LANVOVEX_REPEXCPDepositOpenedbutnotPrint" on SQL Server).
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositOpenedbutnotPrint() As Boolean
        Dim sqlBuilder As New System.Text.StringBuilder()

        Try
            Dim SQL As String = ""

            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Unquoted, so Oracle stores this shorter name in upper case; callers on SQL
                ' Server use LANVOVEX_REPEXCPDepositOpenedbutnotPrint.
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOPENEDNOTPRINT ")
                sqlBuilder.Append("( ")
                sqlBuilder.Append("    p_BranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    p_mvrReportFor    IN    DATE, ")
                sqlBuilder.Append("    p_TOBranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("AS ")
                sqlBuilder.Append("   v_strsql     VARCHAR (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append(" BEGIN   ")
                sqlBuilder.Append("     BEGIN       ")
                ' Deposits count as not printed when FdRPrinted is null or below 1: 0 or null
                ' lists, 1 or more does not. The filter date is DateOfDeposit, not DepositDate.
                sqlBuilder.Append("         v_strsql  :=  ' select A.BranchCode,A.DateOfDeposit as TrnDt, ")
                sqlBuilder.Append("             B.CustomerNumber,A.AcNo,A.ReceiptNumber,B.Name, ")
                sqlBuilder.Append("             A.DepositAmount,A.MaturityAmount,A.DepositDate, ")
                ' A.DepositNumber is returned as Depno, and E.AlphaCode and E.CurrencyCode
                ' describe the scheme's type.
                sqlBuilder.Append("             A.MaturityDate,C.AlphaCode as Opr,D.AlphaCode as Sup,A.DepositNumber as Depno,E.AlphaCode,E.CurrencyCode ")
                sqlBuilder.Append("             from depositmaster A,Accounts B,Users C,Users D,AccountType E ")
                ' The account's type and the deposit's scheme must both be E, and status 9
                ' deposits are left out.
                sqlBuilder.Append("             where  B.CurrencyCode = E.CurrencyCode and  B.Actype = E.Code and NVL(A.status,0) <> 9 and (A.FdRPrinted is Null or A.FDrprinted<1) and A.AcNo=B.ACno and ")
                ' Operator and supervisor come from the account, and only schemes of basetype 6
                ' list.
                sqlBuilder.Append("             B.Operator=C.Code and B.Supervisor=D.Code and A.Scheme=E.code and e.basetype=6 and  ")
                ' The final '''' is a literal holding one quote, which closes the date in the
                ' built query; the branch clause begins with its own space.
                sqlBuilder.Append("             A.DateOfDeposit =''' || to_char(p_mvrReportFor,'dd-MON-yyyy') || ''''; ")
                sqlBuilder.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                sqlBuilder.Append("            v_strsql  :=  v_strsql || ' and A.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' '; ")
                sqlBuilder.Append("        END IF; ")
                sqlBuilder.Append("         ")
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' Order By A.BranchCode,B.CustomerNumber,A.AcNo '; ")
                sqlBuilder.Append("        OPEN io_CV1 FOR v_strsql; ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                SQL = sqlBuilder.ToString()

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositOpenedbutnotPrint") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositOpenedbutnotPrint")
                End If

                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositOpenedbutnotPrint] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @mvrReportFor	DATETIME, " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "		set @strSql  = ' select A.BranchCode,A.DateOfDeposit as TrnDt, " & vbCrLf & _
                      "		B.CustomerNumber,A.AcNo,A.ReceiptNumber,B.Name, " & vbCrLf & _
                      "		A.DepositAmount,A.MaturityAmount,A.DepositDate, " & vbCrLf & _
                      "		A.MaturityDate,C.AlphaCode as Opr,D.AlphaCode as Sup,A.DepositNumber as Depno,E.AlphaCode,E.CurrencyCode " & vbCrLf & _
                      "		from depositmaster A,Accounts B,Users C,Users D,AccountType E " & vbCrLf & _
                      "		where  B.CurrencyCode = E.CurrencyCode and  B.Actype = E.Code and IsNull(A.status,0) <> 9 and (A.FdRPrinted is Null or A.FDrprinted<1) and A.AcNo=B.ACno and " & vbCrLf & _
                      "		B.Operator=C.Code and B.Supervisor=D.Code and A.Scheme=E.code and e.basetype=6 and  " & vbCrLf & _
                      "		A.DateOfDeposit =''' + convert(varchar(10),@mvrReportFor,101) + ''''" & " " & vbCrLf & _
                      "		if @TOBranchCode <> 9999  " & vbCrLf & _
                      "		    Begin " & vbCrLf & _
                      "		        set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      "		    End " & vbCrLf & _
                      "		set @strSql = @strSql + ' Order By A.BranchCode,B.CustomerNumber,A.AcNo ' " & vbCrLf & _
                      "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If


            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPOPENSAVTOFIXED" stored procedure (deposits opened from savings) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositOpenedFromSavingtoFixedDeposit() As Boolean
        Dim sqlBuilder As New System.Text.StringBuilder()

        Try
            Dim SQL As String = ""

            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                'Main SQL Statement
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOPENSAVTOFIXED ")
                sqlBuilder.Append("( ")
                ' Parameters in order: branch, report date, to-branch, cursor.
                sqlBuilder.Append("    p_BranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    p_mvrReportFor    IN    DATE, ")
                sqlBuilder.Append("    p_TOBranchCode    IN    NUMBER, ")
                sqlBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR    ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("AS ")
                sqlBuilder.Append("   v_strsql     VARCHAR (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append(" BEGIN   ")
                sqlBuilder.Append("   BEGIN       ")
                ' tdlink ties the deposit, through TDLinkAccount, to the linked account d.acno,
                ' whose ClearBalance comes from accountmaster. Operator and supervisor are the
                ' link's Flexi users.
                sqlBuilder.Append("      v_strsql  :=  'select b.customernumber,a.acno,a.receiptnumber,b.name,a.depositAmount,  ")
                ' d.acno, the linked account, is returned as sblinkAccount; a.acno is the
                ' deposit's own account.
                sqlBuilder.Append("        a.periodMonth, a.PeriodDays,a.interestrate,d.acno as sblinkAccount,  ")
                ' ClearBalance is read from accountmaster for the linked account as it stands when
                ' the report runs, not as of the report date.
                sqlBuilder.Append("        c.ClearBalance,  op.alphacode as OPR,sp.alphacode as SPR,  ")
                sqlBuilder.Append("        a.DepositNumber,ac.AlphaCode,ac.CurrencyCode ,A.branchcode ")
                sqlBuilder.Append("        from users op , depositmaster a ,users sp , ")
                sqlBuilder.Append("        accounttype ac ,accounts b,accountmaster c,tdlink d  ")
                ' ac is matched to the linked account b, so AlphaCode and CurrencyCode in the
                ' result describe the linked account's type, not the deposit's.
                sqlBuilder.Append("        Where a.acno = d.TDLinkAccount and ac.code = b.Actype and ac.CurrencyCode = b.CurrencyCode   ")
                sqlBuilder.Append("        and d.acno = b.acno and d.acno = c.acno  ")
                ' Status is compared without NVL, so a null status on either the deposit or the
                ' account drops the row.
                sqlBuilder.Append("        and b.status<> 9 and a.status <>9  ")
                ' The deposit date must equal the report date.
                sqlBuilder.Append("        and a.depositdate =''' || to_char(p_mvrReportFor,'dd-MON-yyyy')  || '''  ")
                ' The literal closes after the supervisor join with a trailing space, ahead of the
                ' optional branch clause.
                sqlBuilder.Append("        and d.FlexiOperator = op.Code and d.FlexiSupervisor = sp.Code '; ")
                sqlBuilder.Append("        if p_TOBranchCode <> 9999 THEN  ")
                sqlBuilder.Append("            v_strsql  :=  v_strsql || ' and A.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' '; ")
                sqlBuilder.Append("        END IF; ")
                sqlBuilder.Append("             ")
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' order by A.branchcode,a.acno '; ")
                sqlBuilder.Append("        OPEN io_CV1 FOR v_strsql; ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                SQL = sqlBuilder.ToString()

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDepositOpenedFromSavingtoFixed") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDepositOpenedFromSavingtoFixed")
                End If

                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositOpenedFromSavingtoFixed] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @mvrReportFor	DATETIME, " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "		set @strSql  = 'select b.customernumber,a.acno,a.receiptnumber,b.name,a.depositAmount, " & vbCrLf & _
                      "		a.periodMonth, a.PeriodDays,a.interestrate,d.acno as sblinkAccount, " & vbCrLf & _
                      "		c.ClearBalance,  op.alphacode as OPR,sp.alphacode as SPR, " & vbCrLf & _
                      "		a.DepositNumber,ac.AlphaCode,ac.CurrencyCode ,A.branchcode" & vbCrLf & _
                      "		from users op , depositmaster a ,users sp , " & vbCrLf & _
                      "		accounttype ac ,accounts b,accountmaster c,tdlink d " & vbCrLf & _
                      "		Where a.acno = d.TDLinkAccount and ac.code = b.Actype and ac.CurrencyCode = b.CurrencyCode  " & vbCrLf & _
                      "		and d.acno = b.acno and d.acno = c.acno " & vbCrLf & _
                      "		and b.status<> 9 and a.status <>9 " & vbCrLf & _
                      "		and a.depositdate =''' + convert(varchar(10),@mvrReportFor,101) + ''' " & vbCrLf & _
                      "		and d.FlexiOperator = op.Code and d.FlexiSupervisor = sp.Code '" & vbCrLf & _
                      "		if @TOBranchCode <> 9999  " & vbCrLf & _
                      "		    Begin " & vbCrLf & _
                      "		        set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      "		    End " & vbCrLf & _
                      "		set @strSql = @strSql + ' order by A.branchcode,a.acno ' " & vbCrLf & _
                      "         Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If


            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPLSTDEPPREMATURED" stored procedure in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositPreMatured() As Boolean
        Try
            Dim SQL As String = ""

            ' The Oracle text places its handler on the outer block; the inner BEGIN ... END has
            ' none. Its date format is written DD-MON-YYYY, which gives the same text as the
            ' dd-MON-yyyy used elsewhere.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then


                ' A deposit is listed when it has status 9 and closed on the working date before
                ' its maturity date. The named table must hold an authorised status 0 row on the
                ' closing date for the same branch, account, deposit and scheme, with crdr 4, 5 or
                ' 6 and type other than 26. distinct folds identical rows when several such
                ' transactions exist. The TrnDate column holds the maturity date.
                SQL = "  Create Or Replace PROCEDURE LANVOVEX_REPEXCPLSTDEPPREMATURED " & _
                      " ( " & _
                      "     p_BranchCode IN NUMBER, " & _
                      "     p_WORKINGDATE IN DATE, " & _
                      "     p_TableName IN VARCHAR, " & _
                      "     p_TOBranchCode IN NUMBER, " & _
                      "     io_CV1 IN OUT SYS_REFCURSOR  " & _
                      " )  " & _
                      "AS " & vbCrLf & _
                      " v_strSql varchar(4000); " & vbCrLf & _
                      " v_err_msg    VARCHAR2 (200); " & vbCrLf & _
                      " v_err_code   NUMBER; " & vbCrLf & _
                      " BEGIN   " & vbCrLf & _
                      "    BEGIN" & vbCrLf & _
                      " 		v_strSql := '  select distinct a.MaturityDate as TrnDate,b.CustomerNumber," & vbCrLf & _
                      " 		a.Acno,a.receiptNumber,b.Name,a.DepositAmount,a.interestrate , a.InterestAmount ," & vbCrLf & _
                      " 		op.alphacode as OPR,sp.alphacode as SPR,a.depositNumber,ac.AlphaCode,ac.CurrencyCode ,a.branchcode " & vbCrLf & _
                      " 		from depositmaster a,accounttype ac,accounts b,' || p_TableName || ' c ,users op, users sp  " & vbCrLf & _
                      " 		Where ac.code = b.Actype and a.acno = b.acno and a.branchcode =c.branchcode and a.acno = c.acno " & vbCrLf & _
                      " 		and ac.CurrencyCode = b.CurrencyCode and  a.depositnumber = c.depositnumber and a.closingdate = c.trndate and c.crdr in (4,5,6) " & vbCrLf & _
                      " 		and a.scheme=ac.code and a.scheme=c.actype and c.authorised=1 and NVL(c.status,0)=0 and c.type not in (26)" & vbCrLf & _
                      " 	  	And c.Operator = op.Code And c.Supervisor = sp.Code and NVL(a.status,0)=9 and a.closingdate < a.maturitydate  " & vbCrLf & _
                      " 		and a.closingdate =''' || to_char(p_WORKINGDATE,'DD-MON-YYYY') || ''''; " & vbCrLf & _
                      " 		IF p_TOBranchCode <> 9999 THEN " & vbCrLf & _
                      " 		    v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' '; " & vbCrLf & _
                      " 		END IF; " & vbCrLf & _
                      " 		v_strSql := v_strSql || ' order by a.branchcode,ac.AlphaCode,b.customernumber,a.acno';" & vbCrLf & _
                      " 	        Open io_CV1 For v_strSql; " & vbCrLf & _
                      " 	  END; " & vbCrLf & _
                      " EXCEPTION " & vbCrLf & _
                      " 		WHEN OTHERS " & vbCrLf & _
                      "       THEN" & vbCrLf & _
                      "        v_err_code := SQLCODE;" & vbCrLf & _
                      "        v_err_msg := SUBSTR (SQLERRM, 1, 200);" & vbCrLf & _
                      "        RAISE_APPLICATION_ERROR (-20000, v_err_msg);" & vbCrLf & _
                      " END;"


            Else

                ' The SQL Server name is the same as the Oracle one here.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPLSTDEPPREMATURED") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPLSTDEPPREMATURED")
                End If

                ' @TableName is VARCHAR(25) and is spliced in as table c, so it must be a plain
                ' name of at most 25 characters.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPLSTDEPPREMATURED] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @WORKINGDATE DATETIME, " & vbCrLf & _
                      "     @TableName  VARCHAR(25), " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "		set @strSql='  select distinct a.MaturityDate as TrnDate,b.CustomerNumber," & vbCrLf & _
                      "		a.Acno,a.receiptNumber,b.Name,a.DepositAmount, " & vbCrLf & _
                      "		a.interestrate , a.InterestAmount , " & vbCrLf & _
                      " 		op.alphacode as OPR,sp.alphacode as SPR,a.depositNumber,ac.AlphaCode,ac.CurrencyCode ,a.branchcode" & vbCrLf & _
                      "		from depositmaster a,accounttype ac,accounts b," & "' + @TableName + '" & " " & vbCrLf & _
                      "		c ,users op, users sp  " & vbCrLf & _
                      "		Where ac.code = b.Actype and a.acno = b.acno and a.branchcode =c.branchcode and a.acno = c.acno  " & vbCrLf & _
                      "		and ac.CurrencyCode = b.CurrencyCode and  a.depositnumber = c.depositnumber and a.closingdate = c.trndate and c.crdr in (4,5,6) " & vbCrLf & _
                      "		and a.scheme=ac.code and a.scheme=c.actype and c.authorised=1 and IsNull(c.status,0)=0 and c.type not in (26) " & vbCrLf & _
                      " 	  	And c.Operator = op.Code And c.Supervisor = sp.Code and IsNull(a.status,0)=9 and a.closingdate < a.maturitydate  " & vbCrLf & _
                      "		and a.closingdate =''' + convert(varchar(10),@WORKINGDATE,101) + ''''" & " " & vbCrLf & _
                      "		if @TOBranchCode <> 9999  " & vbCrLf & _
                      "		    Begin " & vbCrLf & _
                      "			    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      "		    end " & vbCrLf & _
                      "		set @strSql = @strSql + ' order by a.branchcode,ac.AlphaCode,b.customernumber,a.acno' " & vbCrLf & _
                      "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "         Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPOSITRELCUSTODY" stored procedure (deposits put in or released from custody) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositinOrRelcustody() As Boolean
        Dim sqlBuilder As New System.Text.StringBuilder()

        Try
            Dim SQL As String = ""

            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                'Main SQL Statement
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDEPOSITRELCUSTODY ")
                sqlBuilder.Append("( ")
                ' The date and status come before the branch codes here, unlike most procedures in
                ' this class.
                sqlBuilder.Append("    p_WORKINGDATE   IN  DATE, ")
                sqlBuilder.Append("    p_Status        IN  NUMBER, ")
                sqlBuilder.Append("    p_BranchCode    IN  NUMBER, ")
                sqlBuilder.Append("    p_TOBranchCode  IN  NUMBER, ")
                sqlBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR    ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("AS ")
                sqlBuilder.Append("   v_strsql     VARCHAR (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append(" BEGIN   ")
                sqlBuilder.Append("   BEGIN       ")
                ' Users are outer-joined on both sides of the deposit, so a deposit without
                ' custody users still appears, with null Opr and Sup. Only deposits with a
                ' CustodyDate are considered, and status 9 deposits are left out.
                sqlBuilder.Append("      v_strsql  :=  'select A.DepositNumber,A.CustodyDate,A.BranchCode,B.CustomerNumber,A.Acno, ")
                sqlBuilder.Append("        A.ReceiptNumber,B.Name,A.DepositAmount,A.CustodyRemarks, ")
                sqlBuilder.Append("        A.CustodyRevokeDate,C.AlphaCode as Opr,D.AlphaCode as Sup,ac.AlphaCode,ac.CurrencyCode ")
                ' The right outer join keeps every deposit whatever its custody operator, and the
                ' left outer join keeps it whatever its custody supervisor; C and D are null when
                ' the codes are missing or unmatched.
                sqlBuilder.Append("        from Users C right outer join DepositMaster A on A.CustodyOperator =C.Code left outer join Users D on A.CustodySupervisor=D.Code,Accounts B,AccountType ac ")
                sqlBuilder.Append("        Where  ac.CurrencyCode = b.CurrencyCode and ac.code = B.Actype and  ")
                ' The literal ends after CustodyDate is not Null with no space; the branch and
                ' status clauses appended later each begin with one.
                sqlBuilder.Append("        A.Acno=B.Acno  and NVL(a.status,0) <>9 and CustodyDate is not Null'; ")
                sqlBuilder.Append("         ")

                ' The branch clause ends without a space. The status clause appended next must
                ' keep its leading space.
                sqlBuilder.Append("      IF p_TOBranchCode <> 9999 THEN  ")
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' and a.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ''; ")
                sqlBuilder.Append("      END IF; ")
                sqlBuilder.Append("       ")
                ' p_Status 21 lists custody placed on the working date and authorised. Every other
                ' value lists custody revoked on that date with the revoke authorised.
                sqlBuilder.Append("      IF p_Status = 21 THEN  ")
                ' custodydate is compared with the working date as text, and the custody must be
                ' authorised.
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' and custodydate =''' || to_char(p_WORKINGDATE,'dd-MON-yyyy') || ''' and a.iscustodyauthorised=1 '; ")
                sqlBuilder.Append("      ELSE ")
                ' The revoke must be dated the working date and authorised. This clause ends
                ' without a trailing space, and the order by text starts with one.
                sqlBuilder.Append("        v_strsql  :=  v_strsql || ' and CustodyRevokeDate is not Null and custodyrevokedate =''' || to_char(p_WORKINGDATE,'dd-MON-yyyy') || ''' and a.iscustodyrevokeauthorised=1'; ")
                sqlBuilder.Append("      END IF; ")
                sqlBuilder.Append("     ")
                sqlBuilder.Append("      v_strsql  :=  v_strsql || ' Order By a.branchcode,A.Acno '; ")
                sqlBuilder.Append("        OPEN io_CV1 FOR v_strsql; ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                SQL = sqlBuilder.ToString()

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDEPOSITRELCUSTODY") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDEPOSITRELCUSTODY")
                End If

                ' The SQL Server text follows the same order: base select, branch range, then one
                ' of the two date clauses chosen on @Status 21.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDEPOSITRELCUSTODY] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @WORKINGDATE DATETIME, " & vbCrLf & _
                      "     @Status smallint, " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @TOBranchCode SMALLINT  " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      "		set @strSql='select A.DepositNumber,A.CustodyDate,A.BranchCode,B.CustomerNumber,A.Acno," & vbCrLf & _
                      "		A.ReceiptNumber,B.Name,A.DepositAmount,A.CustodyRemarks," & vbCrLf & _
                      "		A.CustodyRevokeDate,C.AlphaCode as Opr,D.AlphaCode as Sup,ac.AlphaCode,ac.CurrencyCode" & vbCrLf & _
                      "		from Users C right outer join DepositMaster A on A.CustodyOperator =C.Code left outer join Users D on A.CustodySupervisor=D.Code,Accounts B,AccountType ac " & vbCrLf & _
                      "		Where  ac.CurrencyCode = b.CurrencyCode and ac.code = B.Actype and " & vbCrLf & _
                      "		A.Acno=B.Acno  " & vbCrLf & _
                      "		and IsNull(a.status,0) <>9 and " & vbCrLf & _
                      "		CustodyDate is not Null'" & vbCrLf & _
                      "		if @TOBranchCode<>9999 " & vbCrLf & _
                      "		    begin" & vbCrLf & _
                      "		        set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ''" & vbCrLf & _
                      "		    end " & vbCrLf & _
                      "		if @Status=21 " & vbCrLf & _
                      "		    begin" & vbCrLf & _
                      "		        set @strSql=@strSql + ' and custodydate =''' + convert(varchar(10),@WORKINGDATE,101) + ''' and a.iscustodyauthorised=1 '" & vbCrLf & _
                      "		    end" & vbCrLf & _
                      "		else" & vbCrLf & _
                      "		    begin" & vbCrLf & _
                      "		        set @strSql=@strSql + ' and CustodyRevokeDate is not Null and custodyrevokedate =''' + convert(varchar(10),@WORKINGDATE,101) + ''' and a.iscustodyrevokeauthorised=1'" & vbCrLf & _
                      "		    end" & vbCrLf & _
                      "		set @strSql=@strSql + ' Order By a.branchcode,A.Acno ' " & vbCrLf & _
                      "		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH "

            End If

            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPLSTINTINCOMELEAKAG" stored procedure (interest income leakage) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositIntIncomeLeakage() As Boolean
        Try

            Dim SQL As String = ""

            ' p_Status is spliced in as a bare number and compared without NVL, so accounts with a
            ' null status drop out along with those equal to p_Status. The date comparison ends
            ' the literal with four quotes.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Lists authorised type 26 transactions on the working date from the named table,
                ' for accounts whose status differs from p_Status. The group by covers every
                ' selected column, so it acts as distinct: the same account, amount and users
                ' appearing twice come back once. The branch clause ends without a space; the
                ' group by text starts with one. On SQL Server the procedure is named
                ' LANVOVEX_REPEXCPLSTINTINCOMELEAKAGE.
                SQL = "  Create Or Replace PROCEDURE LANVOVEX_REPEXCPLSTINTINCOMELEAKAG " & _
                      " ( " & _
                      "     p_WORKINGDATE IN DATE, " & _
                      "     p_Status IN NUMBER, " & _
                      "     p_BranchCode IN NUMBER, " & _
                      "     p_TableName IN VARCHAR, " & _
                      "     p_TOBranchCode IN NUMBER, " & _
                      "     io_CV1 IN OUT SYS_REFCURSOR " & _
                      " )  " & _
                      "AS " & _
                      " v_strSql varchar(4000); " & _
                      " v_err_code   NUMBER; " & _
                      " v_err_msg    VARCHAR2 (200); " & _
                      " BEGIN   " & _
                      "     BEGIN " & vbCrLf & _
                      " 		v_strSql := ' select a.trndate,a.acno,b.receiptnumber,c.Name,b.depositAmount,b.InterestRate,b.InterestAmount, " & vbCrLf & _
                      " 		a.Amount,op.Alphacode as Opr,sp.Alphacode as Spr,at.AlphaCode,a.CurrencyCode ,a.branchcode	 " & vbCrLf & _
                      " 		from ' || p_TableName || ' a,depositmaster b,accounts c,users op,users sp,accounttype at " & vbCrLf & _
                      " 		Where a.Acno = b.Acno And a.Acno = c.Acno And a.Operator = op.Code And a.Supervisor = sp.Code   " & vbCrLf & _
                      " 		and a.Type= 26 and a.authorised=1 and  c.CurrencyCode = at.CurrencyCode and at.Code = c.Actype   " & vbCrLf & _
                      " 		and c.status<>' || p_Status || ' and a.trndate = ''' || to_char(p_WORKINGDATE,'DD-MON-YYYY') || '''';" & vbCrLf & _
                      " 		IF p_TOBranchCode<>9999 THEN " & vbCrLf & _
                      " 		    v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ''; " & vbCrLf & _
                      " 		END IF; " & vbCrLf & _
                      " 		v_strSql := v_strSql || ' Group by a.Acno,a.trndate,b.receiptnumber,c.Name,b.depositAmount,b.InterestRate, " & vbCrLf & _
                      " 		b.InterestAmount, a.Amount,op.Alphacode,sp.Alphacode,at.AlphaCode,a.CurrencyCode,a.branchcode order " & vbCrLf & _
                      " 		by a.branchcode,a.trndate,a.acno';" & vbCrLf & _
                      " 		OPEN io_CV1 For v_strSql;    " & vbCrLf & _
                      " 	 END; " & vbCrLf & _
                      " EXCEPTION " & vbCrLf & _
                      "       WHEN OTHERS " & vbCrLf & _
                      "       THEN " & vbCrLf & _
                      "           v_err_code := SQLCODE;" & vbCrLf & _
                      " 	  v_err_msg := SUBSTR (SQLERRM, 1, 200);" & vbCrLf & _
                      " 	  RAISE_APPLICATION_ERROR (-20000, v_err_msg);" & vbCrLf & _
                      " END; "
            Else

                ' The SQL Server name ends in LEAKAGE, while the Oracle name ends in LEAKAG.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPLSTINTINCOMELEAKAGE") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPLSTINTINCOMELEAKAGE")
                End If

                ' @Status is written in with str(@Status,4), padded to four characters, so 9
                ' becomes '   9'.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPLSTINTINCOMELEAKAGE] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @WORKINGDATE DATETIME, " & vbCrLf & _
                      "     @Status smallint, " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @TableName  VARCHAR(25), " & vbCrLf & _
                      "     @TOBranchCode SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      " 		set @strSql=' select a.trndate,a.acno,b.receiptnumber,c.Name,b.depositAmount,b.InterestRate,b.InterestAmount, " & vbCrLf & _
                      " 		a.Amount,op.Alphacode as Opr,sp.Alphacode as Spr,at.AlphaCode,a.CurrencyCode ,a.branchcode" & vbCrLf & _
                      " 		from " & "' + @TableName + '" & " a,depositmaster b,accounts c,users op,users sp,accounttype at " & vbCrLf & _
                      " 		Where a.Acno = b.Acno And a.Acno = c.Acno And a.Operator = op.Code And a.Supervisor = sp.Code  " & vbCrLf & _
                      " 		and a.Type= 26 and a.authorised=1 and  c.CurrencyCode = at.CurrencyCode and at.Code = c.Actype   " & vbCrLf & _
                      " 		and c.status<>'+ str(@Status,4) + ' and a.trndate = ''' + convert(varchar(10),@WORKINGDATE,101) + '''' " & vbCrLf & _
                      " 		if @TOBranchCode<>9999  " & vbCrLf & _
                      " 		    begin " & vbCrLf & _
                      " 		        set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ''  " & vbCrLf & _
                      " 		    end  " & vbCrLf & _
                      " 		set @strSql=@strSql + ' Group by a.Acno,a.trndate,b.receiptnumber,c.Name,b.depositAmount,b.InterestRate,  " & vbCrLf & _
                      " 		b.InterestAmount, a.Amount,op.Alphacode,sp.Alphacode,at.AlphaCode,a.CurrencyCode,a.branchcode order by a.branchcode,a.trndate,a.acno'	 " & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDELETEDTRAN" stored procedure (deleted deposit transactions) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositDeletedTransaction() As Boolean
        Try
            Dim SQL As String

            ' Only Oracle and SQLServer assign SQL. Any other DBType throws at SQL.Replace and
            ' returns False.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Lists rows from the named table with status 1, type 51 and deleteflag 1 on the
                ' working date, joined to the deposit on account, branch and deposit number. The
                ' table name comes second, ahead of the branch codes.
                SQL = "CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDELETEDTRAN ( " & _
               "P_WorkingDate   IN  Date , " & _
               "P_TableName     IN  VARCHAR2, " & _
               "P_BranchCode    IN  Number , " & _
               "P_TOBranchCode  IN  Number, " & _
               "io_CV1 IN OUT SYS_REFCURSOR) " & _
               "AS " & vbCrLf & _
               " v_strSql     VARCHAR (8000); " & vbCrLf & _
               " v_err_code  NUMBER; " & vbCrLf & _
               " v_err_msg   VARCHAR2 (200); " & vbCrLf & _
               " BEGIN  " & vbCrLf & _
               " BEGIN   " & vbCrLf & _
               " v_strSql  :=  ' select a.trndate,a.acno,b.receiptnumber,c.Name,b.depositAmount,b.InterestRate,b.InterestAmount,  a.Amount,op.Alphacode as opr,sp.Alphacode as spr,Null as Description,at.AlphaCode,c.currencyCode,c.CustomerNumber,b.depositnumber,a.branchcode " & _
               " from  ' || P_TableName || ' a,depositmaster b,accounts c,users op,users sp,Accounttype at " & _
               "  Where(at.CurrencyCode = c.CurrencyCode And at.code = c.Actype And a.Acno = b.Acno And a.branchcode = b.branchcode) " & _
               " and a.depositnumber = b.depositnumber And a.Acno = c.Acno And a.Operator = op.Code And a.Supervisor = sp.Code   and nvl(a.status,0)=1 and type=51 and a.deleteflag=1 and at.currencyCode = c.currencyCode  " & _
               " and a.trndate = ''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || '''  ';   If P_TOBranchCode <> 9999 Then  v_strSql  :=  v_strSql || ' and a.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || '';  END IF; " & vbCrLf & _
               " v_strSql  :=  v_strSql || ' order by a.branchcode,a.trndate,a.acno  '; " & vbCrLf & _
               " OPEN io_CV1 FOR v_strSql;  " & vbCrLf & _
               " Exception  " & vbCrLf & _
               " WHEN OTHERS  " & vbCrLf & _
               " THEN  " & vbCrLf & _
               " v_err_code := SQLCODE;  " & vbCrLf & _
               " v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & vbCrLf & _
               " RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " & vbCrLf & _
               " END;  " & vbCrLf & _
               " END; "


            ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' On both databases the transaction must sit on the deposit's own branch, since
                ' a.branchcode = b.branchcode is part of the join.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDELETEDTRAN") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDELETEDTRAN")
                End If

                ' Null as Description gives the result a column of that name with no value.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDELETEDTRAN] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @WORKINGDATE DATETIME, " & vbCrLf & _
                      "     @TableName  VARCHAR(25), " & vbCrLf & _
                      "     @BranchCode	Smallint, " & vbCrLf & _
                      "     @TOBranchCode SMALLINT " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      " 		set @strSql=' select a.trndate,a.acno,b.receiptnumber,c.Name,b.depositAmount,b.InterestRate,b.InterestAmount," & vbCrLf & _
                      " 		a.Amount,op.Alphacode as opr,sp.Alphacode as spr,Null as Description,at.AlphaCode,c.currencyCode,c.CustomerNumber,b.depositnumber,a.branchcode " & vbCrLf & _
                      " 		from " & "' + @TableName + '" & " a,depositmaster b,accounts c,users op,users sp,Accounttype at " & vbCrLf & _
                      " 		Where at.CurrencyCode = c.CurrencyCode and  at.code = c.Actype and a.Acno = b.Acno and a.branchcode = b.branchcode " & vbCrLf & _
                      " 		and a.depositnumber = b.depositnumber And a.Acno = c.Acno And a.Operator = op.Code And a.Supervisor = sp.Code" & vbCrLf & _
                      " 		and IsNull(a.status,0)=1 and type=51 and a.deleteflag=1 and at.currencyCode = c.currencyCode " & vbCrLf & _
                      " 		and a.trndate = ''' + convert(varchar(10),@WORKINGDATE,101) + '''  '" & "   " & vbCrLf & _
                      " if @TOBranchCode<>9999  " & vbCrLf & _
                      "  begin" & vbCrLf & _
                      "    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ''" & vbCrLf & _
                      "  end " & vbCrLf & _
                      "  set @strSql = @strSql + ' order by a.branchcode,a.trndate,a.acno  '" & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPDEPORELATEDSI" stored procedure (deposit-related standing instructions not executed) in the database.
    ''' </summary>
    ''' <returns>True if the procedure was created; otherwise False.</returns>
    Public Function CreateDepositRelatedSIUnExecute() As Boolean
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                Dim sqlBuilder As New System.Text.StringBuilder()

                ' p_Status comes first here, ahead of the date and branch codes.
                sqlBuilder.AppendLine("Create Or Replace PROCEDURE LANVOVEX_REPEXCPDEPORELATEDSI")
                sqlBuilder.AppendLine("(")
                sqlBuilder.AppendLine("    p_Status IN NUMBER,")
                sqlBuilder.AppendLine("    p_WorkingDate IN DATE,")
                sqlBuilder.AppendLine("    p_BranchCode IN NUMBER,")
                sqlBuilder.AppendLine("    p_TOBranchCode In NUMBER,")
                sqlBuilder.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                sqlBuilder.AppendLine(")")
                sqlBuilder.AppendLine("AS ")
                sqlBuilder.AppendLine("v_strSql varchar(4000);")
                sqlBuilder.AppendLine("v_err_code   NUMBER;")
                sqlBuilder.AppendLine("v_err_msg    VARCHAR2 (200);")
                sqlBuilder.AppendLine("BEGIN ")
                sqlBuilder.AppendLine("    BEGIN")
                ' Lists standing instructions that credit a basetype 6 account and whose next
                ' maturity date is the working date, for accounts whose status differs from
                ' p_Status. The Null columns give this result the same column names as
                ' LANVOVEX_REPEXCPDELETEDTRAN. spr comes before opr here, so read the cursor by
                ' column name.
                sqlBuilder.AppendLine("        v_strSql :='select Null as trndate,a.acno,Null as receiptnumber,a.Name,Null as DepositAmount, ")
                sqlBuilder.AppendLine("                Null as InterestRate,null as InterestAmount, b.amount,u1.alphacode as spr ,u.alphacode as opr  ,")
                sqlBuilder.AppendLine("                Null as Description,  at.AlphaCode,at.CurrencyCode,a.customernumber,b.depositnumber ,a.branchcode")
                ' a is the credited account, b the standing instruction, at the account's type,
                ' and u and u1 the account's operator and supervisor.
                sqlBuilder.AppendLine("                from accounts a,standinginstruction b,AccountType at,users u1,users u ")
                sqlBuilder.AppendLine("                where a.acno=b.creditacno and  at.CurrencyCode = a.CurrencyCode and at.code = a.Actype ")
                ' basetype is read from the accounts table itself here, not from accounttype.
                sqlBuilder.AppendLine("                and u.code = a.Operator and u1.code = a.supervisor and a.basetype=6 and b.nextmaturitydate = ")
                ' p_Status is concatenated in as a bare number: 9 gives nvl(a.status,0)<>9, so
                ' accounts with a null status count as 0 and list.
                sqlBuilder.AppendLine("                ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' and nvl(a.status,0)<>' || p_Status || ' ';")
                sqlBuilder.AppendLine("                if p_TOBranchCode <> 9999 then")
                ' This clause ends without a trailing space; the order by text begins with one.
                sqlBuilder.AppendLine("                    v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || '';")
                sqlBuilder.AppendLine("                end if;")
                sqlBuilder.AppendLine("                v_strSql := v_strSql || ' order by a.branchcode,a.acno ';")
                sqlBuilder.AppendLine("      OPEN io_CV1 FOR v_strsql;")
                sqlBuilder.AppendLine("   EXCEPTION")
                sqlBuilder.AppendLine("      WHEN OTHERS")
                sqlBuilder.AppendLine("      THEN")
                sqlBuilder.AppendLine("         v_err_code := SQLCODE;")
                sqlBuilder.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sqlBuilder.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sqlBuilder.AppendLine("   END;")
                sqlBuilder.AppendLine("END;")

                Me.ExecuteQuery(sqlBuilder.ToString.Replace(vbCrLf, ""), True, 180)
                sqlBuilder = Nothing

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPDEPORELATEDSI") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPDEPORELATEDSI")
                End If

                ' The SQL Server text closes the literal after the status number with ' ', leaving
                ' a trailing space before the branch clause.
                Dim strSQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPDEPORELATEDSI] " & vbCrLf & _
                             " ( " & vbCrLf & _
                             "     @Status SMALLINT, " & vbCrLf & _
                             "     @WorkingDate DATETIME, " & vbCrLf & _
                             "     @BranchCode SMALLINT , " & vbCrLf & _
                             "     @TOBranchCode SMALLINT " & vbCrLf & _
                             " ) " & vbCrLf & _
                             " with ENCRYPTION " & vbCrLf & _
                             " AS " & vbCrLf & _
                             " Declare @strSql nvarchar(4000) " & vbCrLf & _
                             " SET NOCOUNT ON; " & vbCrLf & _
                             " BEGIN TRY " & vbCrLf & _
                             "     BEGIN " & vbCrLf & _
                             "		set @strSql='select Null as trndate,a.acno,Null as receiptnumber,a.Name,Null as DepositAmount," & vbCrLf & _
                             "		Null as InterestRate,null as InterestAmount, b.amount,u1.alphacode as spr ,u.alphacode as opr  ," & vbCrLf & _
                             "		Null as Description,  at.AlphaCode,at.CurrencyCode,a.customernumber,b.depositnumber ,a.branchcode " & vbCrLf & _
                             "		from accounts a,standinginstruction b,AccountType at,users u1,users u  " & vbCrLf & _
                             "		where a.acno=b.creditacno and  at.CurrencyCode = a.CurrencyCode and   " & vbCrLf & _
                             "		at.code = a.Actype and u.code = a.Operator and u1.code = a.supervisor and a.basetype=6  " & vbCrLf & _
                             "		and b.nextmaturitydate = ''' + convert(varchar(10),@WORKINGDATE,101) + '''" & "  and IsNull(a.status,0)<>" & "' + str(@Status,4) + '" & " '" & " " & vbCrLf & _
                             "  if @TOBranchCode<>9999   " & vbCrLf & _
                             "   begin" & vbCrLf & _
                             "    set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ''" & vbCrLf & _
                             "   end  " & vbCrLf & _
                             "    set @strSql = @strSql + ' order by a.branchcode,a.acno '" & vbCrLf & _
                             " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                             "     End " & vbCrLf & _
                             " SET NOCOUNT OFF; " & vbCrLf & _
                             " Return 1 " & vbCrLf & _
                             " End Try " & vbCrLf & _
                             " BEGIN CATCH " & vbCrLf & _
                             " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                             " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                             " 	DECLARE @ErrorState INT; " & vbCrLf & _
                             " 	SET NOCOUNT OFF; " & vbCrLf & _
                             " 	SELECT  " & vbCrLf & _
                             "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                             "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                             "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                             " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                             "     Return 0 " & vbCrLf & _
                             " END CATCH " & vbCrLf

                Me.ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)

            End If

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Creates the "LANVOVEX_REPEXCPRECPTBOOKRECV" and "LANVOVEX_REPEXCPRECPTBOOKRECVSUB" stored procedures
    ''' (receipt books received from another branch or head office) in the database.
    ''' </summary>
    ''' <returns>True if the procedures were created; otherwise False.</returns>
    Public Function CreateDepositReceiptBookreceivedfromotherBranchHO() As Boolean
        ' One builder serves both procedures this method creates; it is cleared between them.
        Dim sqlBuilder As New System.Text.StringBuilder()

        Try
            ' SQL receives each procedure's text in turn; the first is executed before the second
            ' is built into it.
            Dim SQL As String = ""

            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                'Main SQL Statement
                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPRECPTBOOKRECV ")
                sqlBuilder.Append(" (  ")
                ' Parameters in order: branch, working date, table name, to-branch, cursor.
                sqlBuilder.Append("     p_BranchCode    IN  NUMBER,   ")
                sqlBuilder.Append("     p_WORKINGDATE   IN  DATE,  ")
                sqlBuilder.Append("     p_TableName     IN  VARCHAR,  ")
                sqlBuilder.Append("     p_TOBranchCode  IN  NUMBER, ")
                sqlBuilder.Append("     io_CV1 IN OUT SYS_REFCURSOR        ")
                sqlBuilder.Append(" )  ")
                sqlBuilder.Append(" AS ")
                ' Declared VARCHAR2 here and VARCHAR in the other procedures of this class; in
                ' PL/SQL the two name the same type.
                sqlBuilder.Append("   v_strsql     VARCHAR2 (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append("BEGIN   ")
                sqlBuilder.Append("   BEGIN  ")
                ' p_BranchCode 9999 selects the second query. It reads entrydate and the Operator
                ' and Supervisor columns, ignores p_TOBranchCode, and returns 0 as branchcode and
                ' entrydate as dispatchentrydate. Any other value reads the received columns and
                ' keeps only receivedauthorised = 1.
                sqlBuilder.Append("       IF p_BranchCode <> 9999 THEN   ")
                ' The receiving entry date is returned as entrydate, so both queries give the same
                ' column names.
                sqlBuilder.Append("             v_strsql := ' select a.receivedentrydate as entrydate,a.schemealpha,a.series,a.startingno,a.endingno,a.status,   ")
                sqlBuilder.Append("             u1.alphacode as opr, u2.alphacode as spr, a.branchcode,a.dispatchentrydate    ")
                ' The table is named at run time and must carry both the received columns read
                ' here and the plain entry columns read by the other query.
                sqlBuilder.Append("             from ' || p_TableName ||  ' a, users u1,users u2   ")
                ' Users here are the receiving operator and supervisor.
                sqlBuilder.Append("             Where a.receivedopr = u1.Code And a.receivedspr = u2.Code   ")
                ' Only authorised, status 0 receipts dated the working date list; NVL makes a null
                ' status count as 0.
                sqlBuilder.Append("             And NVL(a.status,0) = 0 And a.receivedauthorised = 1 and a.receivedentrydate =''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''  ")
                ' In this query the branch range is always applied, even when p_TOBranchCode is
                ' 9999; 3 and 9999 keep branches 3 through 9999.
                sqlBuilder.Append("             and a.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' Order by a.branchcode ';  ")
                sqlBuilder.Append("       ELSE  ")
                ' The head office query reads the dispatch side: entrydate, Operator and
                ' Supervisor, with 0 in place of a branch code. A null p_BranchCode also fails the
                ' <> 9999 test and lands here.
                sqlBuilder.Append("             v_strsql := ' select a.entrydate,a.schemealpha,a.series,a.startingno,a.endingno,a.status,   ")
                sqlBuilder.Append("             u1.alphacode as opr,u2.alphacode as spr,0 as branchcode,a.entrydate as dispatchentrydate   ")
                sqlBuilder.Append("             from ' || p_TableName ||  ' a, users u1,users u2   ")
                sqlBuilder.Append("             Where a.Operator = u1.Code And a.Supervisor = u2.Code   ")
                ' No order by is added on this path, so rows arrive in no fixed order.
                sqlBuilder.Append("             and NVL(a.status,0) =0  and a.entrydate = ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''' ; ")
                sqlBuilder.Append("       END IF;  ")
                sqlBuilder.Append("       OPEN  io_CV1 FOR v_strsql; ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                SQL = sqlBuilder.ToString()

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPRECPTBOOKRECV") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPRECPTBOOKRECV")
                End If

                ' The SQL Server text chooses between the same two queries on @BranchCode 9999.
                SQL = "  Create PROCEDURE [dbo].[LANVOVEX_REPEXCPRECPTBOOKRECV] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     @BranchCode SMALLINT, " & vbCrLf & _
                      "     @WORKINGDATE DATETIME, " & vbCrLf & _
                      "     @TableName  VARCHAR(25), " & vbCrLf & _
                      "     @TOBranchCode SMALLINT  " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " with ENCRYPTION " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON; " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "     BEGIN " & vbCrLf & _
                      " 		if @BranchCode <> 9999  " & vbCrLf & _
                      " 		    Begin " & vbCrLf & _
                      " 		        set @strSql=' select a.receivedentrydate as entrydate,a.schemealpha,a.series,a.startingno,a.endingno,a.status, " & vbCrLf & _
                      " 		        u1.alphacode as opr, u2.alphacode as spr, a.branchcode,a.dispatchentrydate  " & vbCrLf & _
                      " 		        from " & "' + @TableName + '" & " a, users u1,users u2  " & vbCrLf & _
                      " 		        Where a.receivedopr = u1.Code And a.receivedspr = u2.Code " & vbCrLf & _
                      " 		        And IsNull(a.status,0) = 0 And a.receivedauthorised = 1 and a.receivedentrydate =''' + convert(varchar(10),@WORKINGDATE,101) + ''' " & vbCrLf & _
                      " 		        and a.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' Order by a.branchcode '" & vbCrLf & _
                      " 		    end " & vbCrLf & _
                      " 		else " & vbCrLf & _
                      " 		    begin " & vbCrLf & _
                      " 		        set @strSql=' select a.entrydate,a.schemealpha,a.series,a.startingno,a.endingno,a.status, " & vbCrLf & _
                      " 		        u1.alphacode as opr,u2.alphacode as spr,0 as branchcode,a.entrydate as dispatchentrydate " & vbCrLf & _
                      " 		        from " & "' + @TableName + '" & " a, users u1,users u2  " & vbCrLf & _
                      " 		        Where a.Operator = u1.Code And a.Supervisor = u2.Code " & vbCrLf & _
                      " 		        and IsNull(a.status,0) =0  and a.entrydate = ''' + convert(varchar(10),@WORKINGDATE,101) + '''' " & vbCrLf & _
                      " 		    end " & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "     End " & vbCrLf & _
                      " SET NOCOUNT OFF; " & vbCrLf & _
                      " Return 1 " & vbCrLf & _
                      " End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "     Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf

            End If

            ' The first procedure is created before the second is built. If this call throws, the
            ' second is never tried. If it succeeds and the second later fails, the first stays
            ' installed while the method returns False.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)
            ' On Oracle the builder still holds the first procedure's text, and the second
            ' procedure's text for either database is built in it. Clearing it keeps the second
            ' CREATE from landing after the first.
            sqlBuilder.Remove(0, sqlBuilder.Length)
            ' The second procedure is built into the cleared builder on both databases.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                sqlBuilder.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPRECPTBOOKRECVSUB ")
                sqlBuilder.Append(" (  ")
                ' This procedure takes only the branch code and the cursor. A null p_BranchCode
                ' fails the <> 9999 test and takes the ELSE path, where the missing number leaves
                ' the subquery unparsable.
                sqlBuilder.Append("     p_BranchCode    IN  NUMBER,   ")
                sqlBuilder.Append("     io_CV1 IN OUT SYS_REFCURSOR        ")
                sqlBuilder.Append(" )  ")
                sqlBuilder.Append(" AS ")
                sqlBuilder.Append("   v_strsql     VARCHAR2 (8000); ")
                sqlBuilder.Append("   v_err_code   NUMBER; ")
                sqlBuilder.Append("   v_err_msg    VARCHAR2 (200); ")
                sqlBuilder.Append("BEGIN   ")
                sqlBuilder.Append("   BEGIN  ")
                ' For any branch code other than 9999, stock recorded for any branch in
                ' fdbranchstock is left out. For 9999, only stock recorded under branchcode 9999
                ' is left out. Either way only status 0 stock is listed.
                sqlBuilder.Append("       IF p_BranchCode <> 9999 THEN   ")
                ' fdstock rows are compared with fdbranchstock through auto and fdauto.
                sqlBuilder.Append("             v_strsql := ' select a.series,a.startingno,a.endingno from fdstock a    ")
                ' If fdbranchstock holds a null fdauto, NOT IN matches no row and the list comes
                ' back empty.
                sqlBuilder.Append("             where a.auto not in(select fdauto from fdbranchstock)  ")
                sqlBuilder.Append("             and NVL(a.status,0) =0 ';               ")
                sqlBuilder.Append("       ELSE  ")
                sqlBuilder.Append("             v_strsql := ' select a.series,a.startingno,a.endingno from fdstock a    ")
                sqlBuilder.Append("             where a.auto not in(select fdauto from fdbranchstock where branchcode = ' || p_BranchCode || ')   ")
                sqlBuilder.Append("              and NVL(a.status,0) =0 '; ")
                sqlBuilder.Append("       END IF;  ")
                sqlBuilder.Append("       OPEN  io_CV1 FOR v_strsql; ")
                sqlBuilder.Append("   EXCEPTION ")
                sqlBuilder.Append("      WHEN OTHERS ")
                sqlBuilder.Append("      THEN ")
                sqlBuilder.Append("         v_err_code := SQLCODE; ")
                sqlBuilder.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlBuilder.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlBuilder.Append("   END; ")
                sqlBuilder.Append("END; ")

                SQL = sqlBuilder.ToString()

            Else

                If CheckStoredProcedureExists("LANVOVEX_REPEXCPRECPTBOOKRECVSUB") = True Then
                    'drop the procedure
                    DropStoredProcedure("LANVOVEX_REPEXCPRECPTBOOKRECVSUB")
                End If

                ' This text is built with Append, which adds no line breaks, so each fragment ends
                ' with a space to keep the words apart.
                sqlBuilder.Append(" Create PROCEDURE [dbo].[LANVOVEX_REPEXCPRECPTBOOKRECVSUB] ")
                sqlBuilder.Append("( ")
                ' @BranchCode is the only input, matching p_BranchCode on Oracle.
                sqlBuilder.Append("    @BranchCode SMALLINT ")
                sqlBuilder.Append(") ")
                sqlBuilder.Append("with ENCRYPTION  ")
                sqlBuilder.Append("AS  ")
                sqlBuilder.Append("Declare @strSql nvarchar(4000) ")
                sqlBuilder.Append("SET NOCOUNT ON; ")
                sqlBuilder.Append("BEGIN TRY ")
                sqlBuilder.Append("    BEGIN ")
                sqlBuilder.Append("    if @BranchCode <> 9999  ")
                sqlBuilder.Append("        Begin ")
                sqlBuilder.Append("        set @strSql='select a.series,a.startingno,a.endingno from fdstock a    ")
                sqlBuilder.Append("             where a.auto not in(select fdauto from fdbranchstock)  ")
                sqlBuilder.Append("             and ISNULL(a.status,0) =0 '     ")
                sqlBuilder.Append("        end ")
                sqlBuilder.Append("    else ")
                sqlBuilder.Append("        begin ")
                sqlBuilder.Append("        set @strSql='select a.series,a.startingno,a.endingno from fdstock a    ")
                ' For 9999 this writes '9999' into the subquery. A null branch code also falls
                ' into this else, and str of null leaves @strSql null.
                sqlBuilder.Append("             where a.auto not in(select fdauto from fdbranchstock where branchcode = ' + str(@BranchCode,4) + ')   ")
                sqlBuilder.Append("             and ISNULL(a.status,0) =0 ' ")
                sqlBuilder.Append("        end ")
                ' For any non-null branch code, one of the two assignments has set @strSql before
                ' it runs.
                sqlBuilder.Append("        Execute SP_ExecuteSQL @strSql ")
                sqlBuilder.Append("    END ")
                sqlBuilder.Append("    SET NOCOUNT OFF; ")
                sqlBuilder.Append("    Return 1 ")
                sqlBuilder.Append("END TRY ")
                sqlBuilder.Append("BEGIN CATCH ")
                sqlBuilder.Append("    DECLARE @ErrorMessage NVARCHAR(4000); ")
                sqlBuilder.Append("    DECLARE @ErrorSeverity INT; ")
                sqlBuilder.Append("    DECLARE @ErrorState INT; ")
                sqlBuilder.Append("    SET NOCOUNT OFF; ")
                sqlBuilder.Append("    SELECT  ")
                sqlBuilder.Append("    @ErrorMessage = ERROR_MESSAGE(), ")
                sqlBuilder.Append("    @ErrorSeverity = ERROR_SEVERITY(), ")
                sqlBuilder.Append("    @ErrorState = ERROR_STATE(); ")
                sqlBuilder.Append("    RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) ")
                sqlBuilder.Append("    Return 0 ")
                sqlBuilder.Append("END CATCH ")

                ' This text has no CR LF, so the Replace below leaves it unchanged.
                SQL = sqlBuilder.ToString()

            End If

            ' Runs the second procedure's text. It is reached only when the first creation did not
            ' throw.
            Me.ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)

            ' True only when both procedures were created.
            Return True

        Catch ex As Exception

            ' False whether the first or the second creation failed; which one failed is not
            ' reported.
            Return False

        End Try
    End Function
#End Region

End Class
