' Builds the DDL for two report procedures, LANVOVEXREPEXCPDepositByCash and
' LANVOVEXREPEXCPMINOTATTNMAJORNEW, in either Oracle PL/SQL or SQL Server T-SQL depending on
' DBType, and runs it through ExecuteQuery. Inside each procedure a SELECT statement is assembled
' as a string from the parameters and then executed dynamically. Oracle returns the rows through
' an IN OUT ref cursor; SQL Server returns the result set of SP_ExecuteSQL. Both Visual Basic
' methods catch every exception and report failure only as a False return, so callers learn
' nothing beyond success or failure.
Imports System.Text
Imports Solroza.Banking.CBS.Enums

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Builds and runs the script that creates LANVOVEX_REPEXCPDepositByCash for the current
    ''' database type. Any failure, including a failed CREATE, is swallowed and reported only as
    ''' a False return.
    ''' </summary>
    Private Function CreateTermDeopsitByCash() As Boolean
        ' Append adds no separators, so each fragment has to carry its own leading or trailing
        ' space wherever two tokens meet, as "AS " does; dropping such a space fuses keywords in
        ' the generated DDL.
        Dim sqlPr As New StringBuilder

        Try
            ' The Oracle text uses CREATE OR REPLACE, so rerunning it overwrites the procedure;
            ' the SQL Server text below uses a plain CREATE with no existence check before it,
            ' unlike CreateMinorAttnMajorStoredProcNew.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlPr.Append("CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPDepositByCash")
                sqlPr.Append("(")
                sqlPr.Append("BranchCode        Number,")
                sqlPr.Append("FromDate        Date,")
                sqlPr.Append("ToDate            Date,")
                sqlPr.Append("TOBranchCode    Number,")
                sqlPr.Append("WorkingDate    Date,")
                sqlPr.Append("ReportType        Number,")
                sqlPr.Append("FromDepNo        Number,")
                sqlPr.Append("ToDepNo        Number,")
                sqlPr.Append("FromAcNo        Number,")
                sqlPr.Append("ToAcNo        Number,")
                sqlPr.Append("TableName    VARCHAR2,")
                ' The procedure opens this cursor with the finished query string at the end, and
                ' the caller reads the report rows from it.
                sqlPr.Append("io_cv1       IN OUT   sys_refcursor")
                sqlPr.Append(")")
                sqlPr.Append("AS ")
                sqlPr.Append("v_strsql     VARCHAR (8000);")
                sqlPr.Append("v_err_code   NUMBER;")
                sqlPr.Append("v_err_msg    VARCHAR2 (200);")
                sqlPr.Append("CrDr  smallint;")
                sqlPr.Append("dtCriteria varchar2(1000);")
                sqlPr.Append("BEGIN ")
                sqlPr.Append("v_strsql := '';")
                ' ReportType picks both the transaction side and the date column: 1 gives CrDr 1
                ' on depositdate, 3 gives CrDr 1 on Renewaldate, 9 gives CrDr 4 on Closingdate.
                ' Any other value leaves CrDr and dtCriteria unassigned. ReportType is also
                ' matched against the deposit status further down.
                sqlPr.Append("If ReportType = 1 Or ReportType = 3 Then")
                sqlPr.Append("    CrDr :=1 ;")
                sqlPr.Append("If ReportType = 1 Then")
                ' Inside a PL/SQL literal, '' stands for one quote, so dtCriteria becomes " and
                ' a.depositdate between '<from>' and '<to>'". to_Char renders each date in the
                ' session's default date format.
                sqlPr.Append("     dtCriteria := ' and a.depositdate between ''' ||  to_Char(FromDate) || ''' and ''' || to_Char(toDate) || '''' ;")
                sqlPr.Append("   end if;")
                sqlPr.Append("If ReportType = 3 Then")
                sqlPr.Append("       dtCriteria	:= ' and a.Renewaldate between ''' || to_Char(FromDate) || ''' and ''' || to_Char(toDate) || '''';")
                sqlPr.Append("   end if; ")
                sqlPr.Append("End if;")
                sqlPr.Append("If ReportType = 9 Then ")
                sqlPr.Append("CrDr :=4 ;")
                sqlPr.Append("dtCriteria := ' and a.Closingdate between ''' || to_Char(FromDate)  ||  ''' and ''' || to_Char(toDate) || '''' ; ")
                sqlPr.Append("end if;")
                ' The date range chooses the source tables. If ToDate equals WorkingDate, one part
                ' reads DailyTransactions. If FromDate differs from WorkingDate, another part
                ' reads the table named by TableName. With FromDate before WorkingDate and ToDate
                ' equal to it, both parts are built and joined by union all. With ToDate before
                ' WorkingDate, only the TableName part is built.
                sqlPr.Append(" If ToDate = WorkingDate Then")
                sqlPr.Append(" v_strsql  :=  'select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, ")
                sqlPr.Append(" c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, ")
                sqlPr.Append(" a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator, ")
                sqlPr.Append(" u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.Code,b.CurrencyCode ")
                sqlPr.Append(" from depositmaster a, accounttype b, accounts c, users u1, users u2,DailyTransactions mt ")
                sqlPr.Append(" Where a.acno = mt.acno and mt.operator=u1.code and mt.supervisor=u2.code and ")
                sqlPr.Append("  b.Code = c.Actype And a.acno = c.acno And a.scheme = b.Code And b.CurrencyCode = c.CurrencyCode ")
                ' The SELECT literal is closed before each parameter and reopened after it, so
                ' every value is spliced in as text. NVL(a.status,0) makes a null status compare
                ' as 0 against ReportType.
                sqlPr.Append(" and NVL(a.status,0)= ' || cast(ReportType as varchar) || dtCriteria || ' ")
                sqlPr.Append(" and a.Acno BetWeen ' || cast(FromAcNo as varchar) || ' and ' || cast(ToAcNo as varchar) || ' ")
                sqlPr.Append(" and a.DepositNumber Between ' || cast(FromDepNo as varchar) || ' and ' ||  cast(ToDepNo as varchar) || ' ")
                sqlPr.Append(" and b.basetype=6 and mt.Crdr = ' || cast(CrDr as varchar) ; ")
                sqlPr.Append(" End if;")

                ' This branch filter attaches to the DailyTransactions SELECT before union all is
                ' appended, because the filter after this block reaches only the last SELECT in
                ' the string.
                sqlPr.Append("If FromDate <> WorkingDate And ToDate = WorkingDate Then ")
                sqlPr.Append("  If TOBranchCode <> 9999 Then ")
                sqlPr.Append("  v_strsql := v_strsql  || ' and a.branchcode between ' || to_Char(BranchCode) || ' and  ' || to_Char(TOBranchCode) || ''; ")
                sqlPr.Append("  End if; ")
                sqlPr.Append(" v_strsql  :=  v_strsql || ' union all ' ; ")
                sqlPr.Append("End if; ")
                sqlPr.Append("  If FromDate <> WorkingDate Then ")
                sqlPr.Append("v_strsql  := v_strsql ||  'select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber,  ")
                sqlPr.Append(" c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, ")
                sqlPr.Append(" a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator, ")
                sqlPr.Append(" u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.Code,b.CurrencyCode ")
                ' DBMS_ASSERT.SIMPLE_SQL_NAME raises an error unless TableName is a simple SQL
                ' name, before the name is placed in the FROM list.
                sqlPr.Append(" from depositmaster a, accounttype b, accounts c, users u1, users u2,' || DBMS_ASSERT.SIMPLE_SQL_NAME(TableName) || ' mt ")
                sqlPr.Append(" Where a.acno = mt.acno and mt.operator=u1.code and mt.supervisor=u2.code and ")
                sqlPr.Append("   b.Code = c.Actype And a.acno = c.acno And a.scheme = b.Code And b.CurrencyCode = c.CurrencyCode ")
                sqlPr.Append(" and NVL(a.status,0)=' || cast(ReportType as varchar) || dtCriteria || ' ")
                sqlPr.Append(" and a.Acno BetWeen ' || cast(FromAcNo as varchar) || ' and ' || cast(ToAcNo as varchar) || ' ")
                sqlPr.Append(" and a.DepositNumber Between ' || cast(FromDepNo as varchar) || ' and ' ||  cast(ToDepNo as varchar) || ' ")
                sqlPr.Append(" and b.basetype=6 and mt.Crdr = ' || cast(CrDr as varchar); ")
                sqlPr.Append("End if; ")

                ' This filter applies to whichever SELECT ends the string: the TableName part when
                ' it was built, otherwise the DailyTransactions part.
                sqlPr.Append("  If TOBranchCode <> 9999 Then ")
                sqlPr.Append("  v_strsql := v_strsql  || ' and a.branchcode between ' || to_Char(BranchCode) || ' and  ' || to_Char(TOBranchCode) || ''; ")
                sqlPr.Append("End if; ")

                ' An ORDER BY placed after a union all sorts the combined result. macno is the
                ' alias of a.acno.
                sqlPr.Append("v_strsql := v_strsql || ' order by a.BranchCode,macno '; ")

                sqlPr.Append("OPEN io_cv1 FOR v_strsql; ")

                ' Any error is re-raised as application error -20000, carrying the first 200
                ' characters of SQLERRM to fit v_err_msg.
                sqlPr.Append("  Exception ")
                sqlPr.Append(" WHEN OTHERS ")
                sqlPr.Append("THEN ")
                sqlPr.Append("  v_err_code := SQLCODE; ")
                sqlPr.Append("  v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sqlPr.Append(" RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sqlPr.Append("END; ")
            Else

                ' The T-SQL body mirrors the Oracle logic step for step. There is no cursor
                ' parameter; the rows come back as the result set of SP_ExecuteSQL.
                sqlPr.Append("CREATE PROCEDURE [dbo].[LANVOVEX_REPEXCPDepositByCash]")
                sqlPr.Append("(")
                sqlPr.Append("@BranchCode		SMALLINT,")
                sqlPr.Append("@FromDate		DateTime,")
                sqlPr.Append("@ToDate			DateTime,")
                sqlPr.Append("@TOBranchCode	SMALLINT,")
                sqlPr.Append("@WorkingDate	Datetime,")
                sqlPr.Append("@ReportType		Smallint,")
                sqlPr.Append("@FromDepNo		BigInt,")
                sqlPr.Append("@ToDepNo		BigInt,")
                sqlPr.Append("@FromAcNo		BigInt,")
                sqlPr.Append("@ToAcNo		BigInt,")
                sqlPr.Append("@TableName	VARCHAR(25)")
                sqlPr.Append(")")
                sqlPr.Append("AS ")
                sqlPr.Append("Declare @strSql nvarchar(4000)")
                ' @CrDr is a single char. The values 1 and 4 set below are stored as '1' and '4',
                ' which lets them be concatenated straight into @strSql.
                sqlPr.Append("Declare @CrDr as char")
                sqlPr.Append(" Declare @dtCriteria nvarchar(1000) ")
                sqlPr.Append("SET NOCOUNT ON;")
                sqlPr.Append("BEGIN TRY ")
                sqlPr.Append("BEGIN set @strSql  = '' ")
                sqlPr.Append(" if @ReportType=1 or @ReportType=3 ")
                sqlPr.Append("Begin ")
                sqlPr.Append("set @CrDr=1")
                ' Style 101 renders a date as the 10-character mm/dd/yyyy, so varchar(10) keeps
                ' the whole date and drops any time part.
                sqlPr.Append(" if @ReportType=1 Begin set @dtCriteria	= ' and a.depositdate between ''' + convert(varchar(10),@FromDate,101) + ''' and ''' + convert(varchar(10),@ToDate,101) + '''' end ")
                sqlPr.Append(" if @ReportType=3 Begin set @dtCriteria	= ' and a.Renewaldate between ''' + convert(varchar(10),@FromDate,101) + ''' and ''' + convert(varchar(10),@ToDate,101) + '''' end ")
                sqlPr.Append("End ")
                sqlPr.Append("if @ReportType=9 ")
                sqlPr.Append("Begin ")
                sqlPr.Append("set @CrDr=4 set @dtCriteria	= ' and a.Closingdate between ''' + convert(varchar(10),@FromDate,101) + ''' and ''' + convert(varchar(10),@ToDate,101) + '''' ")
                sqlPr.Append("End ")
                sqlPr.Append("if @ToDate = @WorkingDate ")
                sqlPr.Append("Begin ")
                sqlPr.Append("set @strSql  =  'select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, ")
                sqlPr.Append("c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, ")
                sqlPr.Append("a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator, ")
                sqlPr.Append("u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.Code,b.CurrencyCode ")
                sqlPr.Append(" from depositmaster a, accounttype b, accounts c, users u1, users u2,DailyTransactions mt ")
                sqlPr.Append(" Where a.acno = mt.acno and mt.operator=u1.code and mt.supervisor=u2.code and")
                sqlPr.Append(" b.Code = c.Actype And a.acno = c.acno And a.scheme = b.Code And b.CurrencyCode = c.CurrencyCode")
                sqlPr.Append(" and IsNull(a.status,0)= ' + cast(@ReportType as varchar) + @dtCriteria + ' ")
                sqlPr.Append(" and a.Acno BetWeen ' + cast(@FromAcNo as varchar) + ' and ' + cast(@ToAcNo as varchar) + ' ")
                sqlPr.Append(" and a.DepositNumber Between ' + cast(@FromDepNo as varchar) + ' and ' +  cast(@ToDepNo as varchar) + '")
                sqlPr.Append(" and b.basetype=6 and mt.Crdr = ' + @CrDr ")
                sqlPr.Append("End ")
                sqlPr.Append("If @FromDate <> @WorkingDate And @ToDate = @WorkingDate ")
                sqlPr.Append("Begin ")
                sqlPr.Append("if @TOBranchCode <> 9999 ")
                ' This if has no Begin, so only this set is conditional and the union all line
                ' always runs inside the block. str(@BranchCode,4) right-justifies the number in
                ' four characters, so 12 becomes "  12".
                sqlPr.Append("set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' ")
                sqlPr.Append("set @strSql  =  @strSql + ' union all ' ")
                sqlPr.Append("End ")
                sqlPr.Append("If @FromDate <> @WorkingDate ")
                sqlPr.Append("Begin")
                sqlPr.Append(" set @strSql  =  @strSql +  'select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, ")
                sqlPr.Append(" c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, ")
                sqlPr.Append(" a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator, ")
                sqlPr.Append(" u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.Code,b.CurrencyCode ")
                ' QUOTENAME wraps @TableName in square brackets, so it is used as one identifier
                ' in the FROM list.
                sqlPr.Append(" from depositmaster a, accounttype b, accounts c, users u1, users u2,' + QUOTENAME(@TableName) + ' mt")
                sqlPr.Append(" Where a.acno = mt.acno and mt.operator=u1.code and mt.supervisor=u2.code and")
                sqlPr.Append(" b.Code = c.Actype And a.acno = c.acno And a.scheme = b.Code And b.CurrencyCode = c.CurrencyCode")
                sqlPr.Append(" and IsNull(a.status,0)=' + cast(@ReportType as varchar) + @dtCriteria + '")
                sqlPr.Append(" and a.Acno BetWeen ' + cast(@FromAcNo as varchar) + ' and ' + cast(@ToAcNo as varchar) + ' ")
                sqlPr.Append(" and a.DepositNumber Between ' + cast(@FromDepNo as varchar) + ' and ' +  cast(@ToDepNo as varchar) + '")
                sqlPr.Append(" and b.basetype=6 and mt.Crdr = ' + @CrDr ")
                sqlPr.Append("End ")
                sqlPr.Append("if @TOBranchCode <> 9999 ")
                sqlPr.Append("Begin ")
                sqlPr.Append("set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ''")
                sqlPr.Append("End ")
                ' a.acno here sorts the same column that the Oracle version sorts by its alias
                ' macno.
                sqlPr.Append("set @strSql = @strSql + ' order by a.BranchCode,a.acno '")
                ' SP_ExecuteSQL takes an nvarchar statement, which matches @strSql; the rows it
                ' returns are the procedure's output.
                sqlPr.Append("Execute SP_ExecuteSQL @strSql ")
                sqlPr.Append("End ")
                sqlPr.Append("SET NOCOUNT OFF;")
                ' The procedure returns 1 on success. The CATCH block re-raises the error with its
                ' original severity and state, then returns 0.
                sqlPr.Append("Return 1 ")
                sqlPr.Append("End Try ")
                sqlPr.Append("BEGIN CATCH ")
                sqlPr.Append("DECLARE @ErrorMessage NVARCHAR(4000);")
                sqlPr.Append("DECLARE @ErrorSeverity INT;")
                sqlPr.Append("DECLARE @ErrorState INT;")
                sqlPr.Append("SET NOCOUNT OFF;")
                sqlPr.Append("SELECT ")
                sqlPr.Append("@ErrorMessage = ERROR_MESSAGE(),")
                sqlPr.Append("@ErrorSeverity = ERROR_SEVERITY(),")
                sqlPr.Append("@ErrorState = ERROR_STATE();")
                sqlPr.Append("RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)")
                sqlPr.Append("Return 0 ")
                sqlPr.Append("END CATCH")
            End If

            ' The fragments in this method contain no vbCrLf, so the Replace changes nothing here;
            ' it matters in CreateMinorAttnMajorStoredProcNew.
            ExecuteQuery(sqlPr.ToString.Replace(vbCrLf, ""), True, 180)

            ' True means only that ExecuteQuery returned without throwing.
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates LANVOVEX_REPEXCPMINOTATTNMAJORNEW, which lists accounts of customers flagged
    ''' minor = 1 around their 18th birthday. Any failure returns False.
    ''' </summary>
    Public Function CreateMinorAttnMajorStoredProcNew() As Boolean
        Dim sql As String
        Try

            ' Oracle's CREATE OR REPLACE needs no drop first. SQL Server's plain CREATE fails if
            ' the procedure already exists, so that branch drops any existing copy beforehand.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' The Oracle parameter order puts io_CV1 fourth and p_Todate last. The SQL Server
                ' version has no cursor and ends with @ToDate, so each caller must bind parameters
                ' in the order of its own database.
                sql = (" Create Or Replace PROCEDURE LANVOVEX_REPEXCPMINOTATTNMAJORNEW  (  " _
                 & "	p_BranchCode IN NUMBER, " _
                 & " 	p_WorkingDate IN DATE,  " _
                 & "  p_TOBranchCode IN NUMBER,  " _
                 & "io_CV1 IN OUT SYS_REFCURSOR,  " _
                 & "  p_Todate IN DATE     	)  AS  " _
                 & " v_strSql varchar(2000); " _
                 & " v_err_msg VARCHAR2 (200); " _
                 & " v_err_code   NUMBER; " _
                 & " BEGIN " _
                 & " 	BEGIN " _
                 & " 		v_strSql  :=  'select c.code,m.acno as acc,c.name, c.birthdate, op.alphacode as opr, " _
                 & " 			sp.alphacode as spr,ac.BranchCode,at.AlphaCode, at.CurrencyCode  " _
                 & " 			from customer c, accountmaster m, accounts ac, users op, users sp,Accounttype at " _
                 & " 			Where c.Code = ac.CustomerNumber And at.code = ac.Actype And m.acno = ac.acno And " _
                 & " 			ac.Operator = op.Code And  ac.CurrencyCode  = at.CurrencyCode and   " _
                 & " 			ac.supervisor = sp.code and c.minor = 1 and (birthdate = ''' || TO_CHAR(ADD_MONTHS(p_workingDate, - 18 * 12), 'DD-MON-YYYY') || '''  " _
                 & "			 or birthdate =''' || TO_CHAR(ADD_MONTHS(p_workingDate,-18*12) + 1, 'DD-MON-YYYY') || ''' )';  " _
                 & " 		IF p_TOBranchCode <> 9999 THEN " _
                 & " 			v_strSql  :=  v_strSql || ' and ac.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  " _
                 & "		END IF;  " _
                 & "	    OPEN io_CV1 For v_strSql;  " _
                 & " END;  " _
                 & "EXCEPTION  " _
                 & "		WHEN OTHERS  " _
                 & "	    THEN  " _
                 & "	    v_err_code := SQLCODE;    " _
                 & "    v_err_msg := SUBSTR (SQLERRM, 1, 200);    " _
                 & "    RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " _
                 & "END; ")
            Else


                If CheckStoredProcedureExists("LANVOVEX_REPEXCPMINOTATTNMAJORNEW") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPMINOTATTNMAJORNEW")
                End If


                ' The T-SQL version lists minors whose 18th birthday, or the day before it, falls
                ' between WorkingDate and ToDate. datediff(year,birthdate,openingdate) counts
                ' calendar-year boundaries, so an account qualifies when its opening year minus
                ' the birth year is at most 18. Results are sorted by branch and account.
                sql = (" Create PROCEDURE [dbo].[LANVOVEX_REPEXCPMINOTATTNMAJORNEW] " & vbCrLf _
                 & " ( " & vbCrLf _
                 & " 	@BranchCode SMALLINT, " & vbCrLf _
                 & " 	@WorkingDate DATETIME, " & vbCrLf _
                 & "     @TOBranchCode	SMALLINT,    " & vbCrLf _
                 & " 	@ToDate DATETIME " & vbCrLf _
                 & " 	) " & vbCrLf _
                 & " AS  " & vbCrLf _
                 & " Declare @strSql nvarchar(4000) " & vbCrLf _
                 & " SET NOCOUNT ON; " & vbCrLf _
                 & " BEGIN TRY " & vbCrLf _
                 & " 	BEGIN " & vbCrLf _
                 & " 				set @strSql='select c.code,m.acno as acc,c.name, c.birthdate, op.alphacode as opr,  " & vbCrLf _
                 & " 							 sp.alphacode as spr,ac.BranchCode,at.AlphaCode, at.CurrencyCode  " & vbCrLf _
                 & " 							 from customer c, accountmaster m, accounts ac, users op, users sp,Accounttype at " & vbCrLf _
                 & " 							 Where c.Code = ac.CustomerNumber And at.code = ac.Actype And m.acno = ac.acno And " & vbCrLf _
                 & " 							 ac.Operator = op.Code And  ac.CurrencyCode  = at.CurrencyCode and   " & vbCrLf _
                 & " 							 ac.supervisor = sp.code and c.minor = 1 and (dateadd(year,18,birthdate) between ''' + convert(varchar(10),@workingDate,101) + ''' and ''' + convert(varchar(10),@ToDate,101) + ''' " & vbCrLf _
                 & " 							 or dateadd(day,-1,dateadd(year,18,birthdate))  between ''' + convert(varchar(10),@workingDate,101) + ''' and ''' + convert(varchar(10),@ToDate,101) + ''' )  and datediff(year,birthdate,openingdate)<=18 ' " & vbCrLf _
                 & " 					if @TOBranchCode <> 9999  " & vbCrLf _
                 & " 						Begin " & vbCrLf _
                 & " 							set @strSql = @strSql + ' and ac.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf _
                 & " 						end " & vbCrLf _
                 & "                 set @strSql = @strSql + ' order by ac.branchcode,m.acno '   " & vbCrLf _
                 & " 						Execute SP_ExecuteSQL @strSql " & vbCrLf _
                 & " 		END " & vbCrLf _
                 & " 	SET NOCOUNT OFF; " & vbCrLf _
                 & " 	Return 1 " & vbCrLf _
                 & " END TRY " & vbCrLf _
                 & " BEGIN CATCH " & vbCrLf _
                 & " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf _
                 & " 	DECLARE @ErrorSeverity INT; " & vbCrLf _
                 & " 	DECLARE @ErrorState INT; " & vbCrLf _
                 & " 	SET NOCOUNT OFF; " & vbCrLf _
                 & " 	SELECT  " & vbCrLf _
                 & "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf _
                 & "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf _
                 & "     @ErrorState = ERROR_STATE(); " & vbCrLf _
                 & " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf _
                 & " 	Return 0 " & vbCrLf _
                 & " END CATCH " & vbCrLf)
            End If

            ' Every SQL Server line ends with a space before its vbCrLf, so removing the line
            ' breaks joins the script into one string without fusing tokens.
            ExecuteQuery(sql.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Failures from the drop, the existence check or the CREATE all end here as False.
            Return False
        End Try
    End Function

End Class
