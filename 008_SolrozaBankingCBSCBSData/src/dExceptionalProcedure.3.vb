' Installs two report stored procedures in the connected database, choosing Oracle or SQL Server
' text from the inherited DBType. Each function builds a complete CREATE statement as text, strips
' its line breaks and passes it to the inherited ExecuteQuery. On SQL Server it first drops any
' existing procedure of the same name; on Oracle, Create Or Replace overwrites it. Each installed
' procedure builds a dynamic SELECT over a caller-named transaction table, adds an optional branch
' range and an ordering, and returns the rows through a ref cursor on Oracle or a result set on
' SQL Server. Both functions report failure only as a False return.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Returns True when the statement is sent without an exception and False otherwise. The
    ''' installed procedure lists authorised transactions on one date for accounts whose balance is
    ''' below zero, with drawing power and limit totals beside each row.
    ''' </summary>
    Public Function CreateOverdrawnDiscretionStoredProc() As Boolean
        ' Any exception from building or executing the statement lands in the Catch below, so the
        ' caller sees only False and gets no error text.
        Try
            ' Oracle uses Create Or Replace, so no drop is needed. The procedure is named
            ' VSTL_REPEXCPOverdrawnDiscr here but VSTL_REPEXCPOverdrawnDiscretion on SQL Server,
            ' the name ClsReport2.GetOverDrawnDiscretion calls there.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each AppendLine adds a line break that is removed before execution. Every
                ' fragment must therefore end with a space or punctuation, or the next must begin
                ' with one; otherwise words would run together, and a -- comment inside the text
                ' would swallow everything after it.
                Dim strSql As New System.Text.StringBuilder()
                strSql.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPOverdrawnDiscr ")
                strSql.AppendLine("( ")
                strSql.AppendLine("    p_BranchCode IN NUMBER,")
                strSql.AppendLine("    p_TrnDate IN DATE, ")
                strSql.AppendLine("    p_WorkingDate In DATE, ")
                strSql.AppendLine("    p_TableName IN VARCHAR, ")
                ' No parameter mode is given here, so PL/SQL treats p_TOBranchCode as IN.
                strSql.AppendLine("    p_TOBranchCode    NUMBER,")
                ' Rows go back to the caller through this cursor, which is opened on the dynamic
                ' text at the end.
                strSql.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                strSql.AppendLine(") ")
                strSql.AppendLine("AS ")
                ' The dynamic query is held in a 4000-character buffer. Everything added to it,
                ' including the branch filter and the ORDER BY, must fit within that size.
                strSql.AppendLine("v_strSql varchar(4000);")
                strSql.AppendLine("v_err_code   NUMBER;")
                strSql.AppendLine("v_err_msg    VARCHAR2 (200);")
                strSql.AppendLine("BEGIN ")
                strSql.AppendLine("    BEGIN ")
                ' When the report date equals the working date, balances come from the live
                ' accountmaster columns and pendingclg. For any other date, the last closing
                ' balance stored on or before that date is used, and clearing is reported as 0.
                strSql.AppendLine("        if p_TrnDate = p_WorkingDate then")
                strSql.AppendLine("            v_strSql :=  ' select b.acno, b.name,  ")
                ' dp and limit sum drawingpower and amount over limitaccount rows with the same
                ' account and date, authorised=0, and a status other than 9 (null counts as 0).
                ' nvl makes each sum 0 when no row matches.
                strSql.AppendLine("                (select nvl(sum(drawingpower), 0)  as DrawingPower from limitaccount where nvl(status,0) <> 9 and authorised=0  ")
                ' Inside the literal, '' is an escaped quote, so ''' || to_char(...) || ''' leaves
                ' the date quoted in the generated SQL. The result reads trndate ='NN-MON-YYYY': a
                ' two-digit day, an upper-case month abbreviation and a four-digit year.
                strSql.AppendLine("                and acno = b.acno and trndate =''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''') as dp ,  ")
                ' The reported balance adds accumulatedint to clearbalance, but the filter at the
                ' end tests clearbalance alone. An account is therefore listed whenever
                ' clearbalance is negative, whatever its interest.
                strSql.AppendLine("                (nvl(a.clearbalance, 0) + nvl(accumulatedint, 0) ) as clearingbalance,  ")
                strSql.AppendLine("                pendingclg as clearing,  ")
                strSql.AppendLine("                (select nvl(sum(amount), 0)  as Limit from limitaccount where nvl(status,0) <> 9 and authorised=0  ")
                strSql.AppendLine("                and acno = b.acno and trndate =''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''') as limit ,  ")
                ' In this same-day branch, trnamount is d.Currencyamount; the other branch uses
                ' d.amount.
                strSql.AppendLine("                d.auto as autono,d.Currencyamount as trnamount,d.crdr,u1.alphacode as opr, u2.alphacode as spr,  ")
                strSql.AppendLine("                d.particulars as remark,e.name as trntype,c.AlphaCode,d.CurrencyCode ,d.branchcode ")
                strSql.AppendLine("                from accountmaster a, accounts b, accounttype c, transactiontype e,  ")
                ' DBMS_ASSERT.SQL_OBJECT_NAME raises an error unless p_TableName names an existing
                ' object. An unknown table name therefore fails while this text is being built,
                ' reaches the handler below and surfaces as ORA-20000.
                strSql.AppendLine("                ' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) || ' d Left Outer Join users u1 on d.Operator = u1.Code right Outer Join  users u2 On d.Supervisor = u2.code ")
                ' Account type c must match d.actype on code. When d.actype is below 2, c's
                ' currency must also equal the transaction currency; when it is above 2, any
                ' currency matches. A d.actype of exactly 2 satisfies neither arm and is excluded.
                strSql.AppendLine("                Where(a.acno = b.acno And ((d.actype = c.code And d.actype > 2) Or (d.actype = c.code And d.actype < 2 And d.CurrencyCode = c.currencyCode)) And b.AcType = c.Code And b.branchcode = d.branchcode) ")
                strSql.AppendLine("                and b.CurrencyCode = c.CurrencyCode  and  b.acno = d.acno and d.type = e.code  ")
                ' A null transaction status is read as 0 and passes this test; a null account
                ' status is read as 0 and passes the test against 9.
                strSql.AppendLine("                and d.crdr>3 and nvl(d.status,0)=0 and d.authorised=1 and d.type<26  ")
                strSql.AppendLine("                and nvl(b.status,0) <>9 and c.basetype between 2 and 5  ")
                strSql.AppendLine("                and d.trndate=''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''' ")
                ' The quote and semicolon close this literal. Nothing else is added until the
                ' branch-range test below.
                strSql.AppendLine("                and (nvl(a.clearbalance, 0)) <0 '; ")
                strSql.AppendLine("        Else ")
                strSql.AppendLine("            v_strSql := ' select b.acno, b.name, ")
                strSql.AppendLine("                (select nvl(sum(drawingpower), 0) as DrawingPower from limitaccount where nvl(status,0) <> 9 and authorised=0 ")
                strSql.AppendLine("                and acno = b.acno and trndate =''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''') as dp ,  ")
                ' The inner query orders the account's balances rows newest first, and rownum < 2
                ' keeps only the first row. This gives the latest closing balance on or before the
                ' date, or null when no such row exists.
                strSql.AppendLine("                (select * from (select closingbalance from balances where acno = b.acno  ")
                strSql.AppendLine("                and trndate <=''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''' order by trndate desc) where rownum < 2) as clearingbalance,  ")
                strSql.AppendLine("                0 as clearing, (select nvl(sum(amount), 0)  as Limit from limitaccount where nvl(status,0) <> 9 ")
                strSql.AppendLine("                and authorised=0 and acno = b.acno and trndate =''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''') as limit , ")
                strSql.AppendLine("                d.auto as autono,d.amount as trnamount,d.crdr,u1.alphacode as opr, u2.alphacode as spr,  ")
                strSql.AppendLine("                d.particulars as remark,e.name as trntypec,c.AlphaCode,d.CurrencyCode ,d.branchcode ")
                strSql.AppendLine("                from accountmaster a, accounts b, accounttype c, transactiontype e,  ")
                strSql.AppendLine("                ' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) || ' d Left Outer Join users u1 on d.Operator = u1.Code right Outer Join  users u2 On d.Supervisor = u2.code ")
                strSql.AppendLine("                                    Where a.acno = b.acno And b.AcType = c.Code And ((d.actype=c.code and d.actype>2 )or  ")
                strSql.AppendLine("                (d.actype=c.code and d.actype<2 and d.CurrencyCode=c.currencyCode ))  and  b.branchcode = d.branchcode  ")
                strSql.AppendLine("                and b.CurrencyCode = c.CurrencyCode  and b.acno = d.acno and d.type = e.code  ")
                strSql.AppendLine("                and d.crdr>3 and nvl(d.status,0)=0 and d.authorised=1 and d.type<26  ")
                strSql.AppendLine("                and nvl(b.status,0) <>9 and c.basetype between 2 and 5  ")
                strSql.AppendLine("                and d.trndate= ''' || to_char(p_TrnDate,'dd-MON-yyyy') || '''  ")
                ' The same latest-balance subquery filters the rows. For an account with no stored
                ' balance it returns null, the comparison with 0 is unknown, and the account is
                ' left out.
                strSql.AppendLine("                and (select * from (select closingbalance from balances where acno = b.acno  ")
                strSql.AppendLine("                and trndate <=''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''' order by trndate desc) where rownum < 2) <0 '; ")
                strSql.AppendLine("        End if;")
                ' A p_TOBranchCode of 9999 adds no branch filter, so every branch is reported and
                ' p_BranchCode is ignored. Any other value bounds d.branchcode inclusively; for
                ' example, 3 and 7 append ' and d.branchcode between 3 and  7 '.
                strSql.AppendLine("        if p_TOBranchCode <> 9999  then")
                strSql.AppendLine("            v_strSql := v_strSql || ' and d.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                strSql.AppendLine("        End if;")
                ' The ORDER BY must follow every WHERE condition, so it is appended last. Rows
                ' come out grouped by branch, then by account.
                strSql.AppendLine("        v_strSql := v_strSql || ' ORDER BY d.branchcode,b.acno'; ")
                ' The cursor is only opened here, not fetched; the caller reads the rows from
                ' io_CV1.
                strSql.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                strSql.AppendLine("           EXCEPTION")
                ' Any error, including a bad table name or a failure to parse the dynamic text, is
                ' re-raised as ORA-20000 with the first 200 characters of the original message.
                ' The original error number is not passed on.
                strSql.AppendLine("              WHEN OTHERS THEN")
                strSql.AppendLine("                 v_err_code := SQLCODE;")
                strSql.AppendLine("                 v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                strSql.AppendLine("                 RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                strSql.AppendLine("       END;")
                strSql.AppendLine("END;")
                ' The statement is sent as one line; AppendLine's breaks are removed here, so the
                ' spacing inside each fragment is all that separates tokens.
                ExecuteQuery(strSql.ToString.Replace(vbNewLine, ""), True, 180)
                strSql = Nothing
            Else
                ' A plain CREATE PROCEDURE fails on SQL Server when the name already exists, so
                ' the old procedure is dropped first. From this drop until the create below
                ' succeeds, no procedure of that name exists.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPOverdrawnDiscretion") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPOverdrawnDiscretion")
                End If

                ' Mirrors the Oracle procedure in T-SQL. OBJECT_ID returns null for an unknown
                ' @TableName, and RAISERROR at severity 16 inside TRY jumps to CATCH, which
                ' re-raises the message and returns 0; success returns 1. Dates use style 101,
                ' giving mm/dd/yyyy. str(@BranchCode,4) right-aligns codes in four characters, so
                ' 3 becomes '   3'. top 1 takes the place of rownum, and the finished text runs
                ' through SP_ExecuteSQL with no parameters. Every piece keeps its own spacing,
                ' because vbNewLine is removed before execution.
                Dim strCreateSpSql As String = " Create PROCEDURE dbo.VSTL_REPEXCPOverdrawnDiscretion " & vbNewLine & _
" ( " & vbNewLine & _
" @BranchCode SMALLINT," & vbNewLine & _
" @TrnDate DATETIME, " & vbNewLine & _
" @WorkingDate DATETIME, " & vbNewLine & _
" @TableName" & vbTab & "VARCHAR(25), " & vbNewLine & _
" @TOBranchCode" & vbTab & "SMALLINT " & vbNewLine & _
" ) " & vbNewLine & _
" AS " & vbNewLine & _
" Declare @strSql nvarchar(4000) " & vbNewLine & _
" SET NOCOUNT ON; " & vbNewLine & _
" BEGIN TRY " & vbNewLine & _
" if OBJECT_ID(@TableName) is null " & vbNewLine & _
" RAISERROR('Invalid table name', 16, 1) " & vbNewLine & _
" BEGIN " & vbNewLine & _
" if @TrnDate = @WorkingDate  " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql  =  ' select b.acno, b.name,  " & vbNewLine & _
" (select IsNull(sum(drawingpower), 0)  as DrawingPower from limitaccount where IsNull(status,0) <> 9 and authorised=0  " & vbNewLine & _
" and acno = b.acno and trndate =''' + convert(varchar(10),@TrnDate,101) + ''') as dp ,  " & vbNewLine & _
" (IsNull(a.clearbalance, 0) + IsNull(accumulatedint, 0) ) as clearingbalance,  " & vbNewLine & _
" pendingclg as clearing,  " & vbNewLine & _
" (select IsNull(sum(amount), 0)  as Limit from limitaccount where IsNull(status,0) <> 9 and authorised=0  " & vbNewLine & _
" and acno = b.acno and trndate =''' + convert(varchar(10),@TrnDate,101) + ''') as limit ,  " & vbNewLine & _
" d.auto as autono,d.Currencyamount as trnamount,d.crdr,u1.alphacode as opr, u2.alphacode as spr,  " & vbNewLine & _
" d.particulars as remark,e.name as trntype,c.AlphaCode,d.CurrencyCode ,d.branchcode " & vbNewLine & _
" from accountmaster a, accounts b, accounttype c, transactiontype e,  " & vbNewLine & _
" ' + @TableName + ' d Left Outer Join users u1 on d.Operator = u1.Code right Outer Join  users u2 On d.Supervisor = u2.code " & vbNewLine & _
" Where(a.acno = b.acno And ((d.actype = c.code And d.actype > 2) Or (d.actype = c.code And d.actype < 2 And d.CurrencyCode = c.currencyCode)) And b.AcType = c.Code And b.branchcode = d.branchcode) " & vbNewLine & _
" and b.CurrencyCode = c.CurrencyCode  and  b.acno = d.acno and d.type = e.code  " & vbNewLine & _
" and d.crdr>3 and IsNull(d.status,0)=0 and d.authorised=1 and d.type<26  " & vbNewLine & _
" and IsNull(b.status,0) <>9 and c.basetype between 2 and 5  " & vbNewLine & _
" and d.trndate=''' + convert(varchar(10),@TrnDate,101) + ''' " & vbNewLine & _
" and (IsNull(a.clearbalance, 0)) <0 ' " & vbNewLine & _
" End " & vbNewLine & _
" Else " & vbNewLine & _
" Begin " & vbNewLine & _
" set" & vbTab & "@strSql = ' select b.acno, b.name, " & vbNewLine & _
" (select IsNull(sum(drawingpower), 0) as DrawingPower from limitaccount where IsNull(status,0) <> 9 and authorised=0 " & vbNewLine & _
" and acno = b.acno and trndate =''' + convert(varchar(10),@TrnDate,101) + ''') as dp ,  " & vbNewLine & _
" (select top 1 closingbalance from balances where acno = b.acno  " & vbNewLine & _
" and trndate <=''' + convert(varchar(10),@TrnDate,101) + ''' order by trndate desc) as clearingbalance,  " & vbNewLine & _
" 0 as clearing, (select IsNull(sum(amount), 0)  as Limit from limitaccount where IsNull(status,0) <> 9 " & vbNewLine & _
" and authorised=0 and acno = b.acno and trndate =''' + convert(varchar(10),@TrnDate,101) + ''') as limit , " & vbNewLine & _
" d.auto as autono,d.amount as trnamount,d.crdr,u1.alphacode as opr, u2.alphacode as spr,  " & vbNewLine & _
" d.particulars as remark,e.name as trntypec,c.AlphaCode,d.CurrencyCode ,d.branchcode " & vbNewLine & _
" from accountmaster a, accounts b, accounttype c, transactiontype e,  " & vbNewLine & _
" ' + @TableName + ' d Left Outer Join users u1 on d.Operator = u1.Code right Outer Join  users u2 On d.Supervisor = u2.code " & vbNewLine & _
" " & vbTab & vbTab & vbTab & vbTab & vbTab & "Where a.acno = b.acno And b.AcType = c.Code And ((d.actype=c.code and d.actype>2 )or  " & vbNewLine & _
" (d.actype=c.code and d.actype<2 and d.CurrencyCode=c.currencyCode ))  and  b.branchcode = d.branchcode  " & vbNewLine & _
" and b.CurrencyCode = c.CurrencyCode  and b.acno = d.acno and d.type = e.code  " & vbNewLine & _
" and d.crdr>3 and IsNull(d.status,0)=0 and d.authorised=1 and d.type<26  " & vbNewLine & _
" and IsNull(b.status,0) <>9 and c.basetype between 2 and 5  " & vbNewLine & _
" and d.trndate= ''' + convert(varchar(10),@TrnDate,101) + '''  " & vbNewLine & _
" and (select top 1 closingbalance from balances where acno = b.acno  " & vbNewLine & _
" and trndate <=''' + convert(varchar(10),@TrnDate,101) + ''' order by trndate desc) <0 ' " & vbNewLine & _
" End " & vbNewLine & _
" if @TOBranchCode <> 9999  " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql = @strSql + ' and d.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbNewLine & _
" End " & vbNewLine & _
" set @strSql = @strSql + ' ORDER BY d.branchcode,b.acno' " & vbNewLine & _
" Execute SP_ExecuteSQL @strSql" & vbNewLine & _
"             End " & vbNewLine & _
" SET NOCOUNT OFF; " & vbNewLine & _
" Return 1 " & vbNewLine & _
" End Try " & vbNewLine & _
" BEGIN CATCH " & vbNewLine & _
" DECLARE @ErrorMessage NVARCHAR(4000); " & vbNewLine & _
" DECLARE @ErrorSeverity INT; " & vbNewLine & _
" DECLARE @ErrorState INT; " & vbNewLine & _
" SET NOCOUNT OFF; " & vbNewLine & _
" SELECT  " & vbNewLine & _
" @ErrorMessage = ERROR_MESSAGE(), " & vbNewLine & _
" @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine & _
" @ErrorState = ERROR_STATE(); " & vbNewLine & _
" RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)" & vbNewLine & _
" Return 0 " & vbNewLine & _
" END CATCH " & vbNewLine

                ' Only the line breaks are removed here. The vbTab characters stay in the text and
                ' act as whitespace in T-SQL.
                ExecuteQuery(strCreateSpSql.Replace(vbNewLine, ""), True, 180)

            End If
            ' True is returned whenever no exception reached this method.
            Return True
        Catch ex As Exception
            ' The exception is discarded, so the caller receives neither a message nor an error
            ' number.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs a procedure that lists deleted transactions for one date: rows of type 51 with
    ''' status 1 and deleteflag 1, excluding voucher type 1038. The rows come from the caller-named
    ''' table and from clearingtransactions, combined with UNION ALL. Returns True or False in the
    ''' same way as the overdrawn procedure installer.
    ''' </summary>
    Public Function CreateDeletedTranStoredProc() As Boolean
        Try
            ' Oracle gets Create Or Replace text; every other DBType value gets the SQL Server
            ' branch.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Dim strSql As New System.Text.StringBuilder

                ' No space follows the name, but the next fragment starts with a parenthesis, so
                ' the joined text still parses.
                strSql.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPDeletedTrnList")
                strSql.AppendLine("(")
                strSql.AppendLine("    p_BranchCode IN NUMBER,")
                strSql.AppendLine("    p_TrnDate IN DATE,")
                strSql.AppendLine("    p_TableName IN VARCHAR,")
                ' p_ShowSecondDate and p_ByteReportType together decide whether an otrndate column
                ' is added; see the branch below.
                strSql.AppendLine("    p_ShowSecondDate IN NUMBER,")
                strSql.AppendLine("    p_ByteReportType IN NUMBER,")
                strSql.AppendLine("    p_TOBranchCode IN NUMBER,")
                strSql.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                strSql.AppendLine(" )")
                strSql.AppendLine(" AS")
                ' Each half of the UNION is built in its own buffer. v_strSql1 is appended to
                ' v_strSql only at the end, just before the cursor opens.
                strSql.AppendLine(" v_strSql varchar2(8000);")
                strSql.AppendLine(" v_strSql1 varchar2(8000);")
                strSql.AppendLine(" v_err_code   NUMBER;")
                strSql.AppendLine(" v_err_msg    VARCHAR2 (200);")
                strSql.AppendLine(" BEGIN ")
                strSql.AppendLine("    BEGIN")
                ' UNION ALL matches columns by position, so both halves must select the same
                ' columns in the same order with compatible types. A change to this list must be
                ' copied to the second half.
                strSql.AppendLine("        v_strSql  := ' select ac.acno as macno,c.acno,d.name as mtype,c.chequenumber,c.auto,ac.name,  ")
                strSql.AppendLine("                    op.alphacode as opr, sp.alphacode as spr, c.crdr,c.vouchernumber,  ")
                ' clearbalance comes from glpl for accounts whose basetype is 1 and from
                ' accountmaster for any other basetype.
                strSql.AppendLine("                    nvl(CurrencyAmount,0) as amount, case when ac.basetype = 1 then ")
                strSql.AppendLine("                    g.clearbalance else a.clearbalance end  as clearbalance, ")
                strSql.AppendLine("                    c.vouchertakenfrom, trncashdtl.tokenid,c.ledgernumber, c.correctiontime, ")
                ' particulars is cast to nvarchar2(2000) in both halves, so the union column has
                ' the same type on each side.
                strSql.AppendLine("                    c.correctionauthoriser, cast(c.particulars as nvarchar2(2000)) as particulars, c.trndate, ")
                ' mbrnch and mbank look up the clearing branch and bank names through
                ' trnclgdetails. When no trn row matches, both come out null.
                strSql.AppendLine("                    (select name from clearingbranches where clearingbranches.code=trn.branch ")
                strSql.AppendLine("                    and clearingbranches.bankcode = trn.bankcode and clearingbranches.branchcode =c.branchcode)as mbrnch, ")
                strSql.AppendLine("                    (select name from clearingbanks where clearingbanks.code=trn.bankcode ")
                strSql.AppendLine("                    and clearingbanks.branchcode =c.branchcode)as mbank, ")
                strSql.AppendLine("                    trn.type ,c.entrynode,entrytime,corrop.alphacode as correctionoperator,corrsp.alphacode as correctionauthoriser,")
                strSql.AppendLine("                    CorrectionNode,c.currencyCode,c.branchcode  ';")
                ' Worked cases: ShowSecondDate 1 with ByteReportType 0 adds otrndate from
                ' RegionDateMst. ShowSecondDate 0 adds a null otrndate. ShowSecondDate 1 with
                ' ByteReportType 2 adds no otrndate column at all, so the result has one column
                ' fewer.
                strSql.AppendLine("        if p_ShowSecondDate = 1 then")
                strSql.AppendLine("            if p_ByteReportType <> 2 then")
                ' Returns the RegionDate whose Englishdate equals the transaction date, or null
                ' when there is none. More than one match raises an error, which the handler turns
                ' into ORA-20000.
                strSql.AppendLine("                v_strSql := v_strSql || ' , (Select RegionDate From RegionDateMst where Englishdate = c.trndate) as otrndate  ';")
                strSql.AppendLine("            End if;            ")
                strSql.AppendLine("        else")
                strSql.AppendLine("            v_strSql := v_strSql || ' , Null as otrndate ';")
                strSql.AppendLine("        End if;")

                ' SQL_OBJECT_NAME rejects a name that is not an existing object before it is
                ' spliced into the FROM clause.
                strSql.AppendLine("    v_strSql := v_strSql || '  from transactiontype d Left Outer Join  ' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) || ' c  On d.code = c.Type ")
                strSql.AppendLine("                    LEFT OUTER JOIN trnclgdetails trn ON c.auto=trn.auto ")
                strSql.AppendLine("                    AND c.trndate=trn.trndate AND c.branchcode=trn.branchcode ")
                strSql.AppendLine("                    LEFT OUTER JOIN trncashdetails trncashdtl ON c.auto=trncashdtl.auto ")
                strSql.AppendLine("                    AND c.trndate=trncashdtl.trndate AND c.branchcode=trncashdtl.branchcode ")
                ' The users and accounts tables are attached with right outer joins, which keep
                ' their rows even where c has no match. The WHERE test on c.trndate then drops any
                ' row whose c columns are null.
                strSql.AppendLine("                    Left Outer Join accountmaster a on a.acno = c.acno Left Outer Join glpl g on g.acno = c.acno  ")
                strSql.AppendLine("                    right Outer Join users Op On c.Operator = op.Code ")
                strSql.AppendLine("                    right Outer Join Users sp on c.Supervisor = sp.Code       ")
                strSql.AppendLine("                    right Outer Join users corrop On  c.correctionOperator = corrop.Code ")
                strSql.AppendLine("                    right Outer Join users corrsp  On c.correctionauthoriser = corrsp.Code  ")
                strSql.AppendLine("                    right Outer Join accounts ac On c.acno = ac.acno ")
                ' The four quotes close the escaped date literal and then the string, leaving
                ' trndate='NN-MON-YYYY' with no trailing space; the next fragment supplies the
                ' leading space.
                strSql.AppendLine("                    Where  c.trndate=''' || to_char(p_TrnDate,'dd-MON-yyyy') || '''';")
                ' The same 9999 rule as the overdrawn report applies: 9999 disables the branch
                ' range, and any other value makes the range inclusive, starting from
                ' p_BranchCode.
                strSql.AppendLine("        if p_TOBranchCode <> 9999 then")
                strSql.AppendLine("            v_strSql := v_strSql || ' and c.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';")
                strSql.AppendLine("        end if;")
                ' Union all ends the first half, so the second query appended later follows it
                ' directly. Rows that appear in both tables are kept twice.
                strSql.AppendLine("        v_strSql := v_strSql || ' and ((c.type = 51 and nvl(c.status,0) =1) and c.deleteflag=1) and c.vouchertype<>1038  Union all  ';")
                ' The second half repeats the columns and filters of the first, but reads from
                ' clearingtransactions instead of the named table.
                strSql.AppendLine("        v_strSql1 := ' select ac.acno as macno,c.acno,d.name as mtype,c.chequenumber,c.auto,ac.name, ")
                strSql.AppendLine("                    op.alphacode as opr, sp.alphacode as spr, c.crdr,c.vouchernumber, ")
                strSql.AppendLine("                    nvl(CurrencyAmount,0) as amount, case when ac.basetype = 1 then g.clearbalance ")
                strSql.AppendLine("                    else a.clearbalance end as clearbalance , ")
                strSql.AppendLine("                    c.vouchertakenfrom, trncashdtl.tokenid,c.ledgernumber, c.correctiontime, ")
                strSql.AppendLine("                    c.correctionauthoriser, cast(c.particulars as nvarchar2(2000)) as particulars, c.trndate, ")
                strSql.AppendLine("                    (select name from clearingbranches where clearingbranches.code=trn.branch  ")
                strSql.AppendLine("                    and clearingbranches.bankcode = trn.bankcode and clearingbranches.branchcode =c.branchcode)as mbrnch, ")
                strSql.AppendLine("                    (select name from clearingbanks where clearingbanks.code=trn.bankcode ")
                strSql.AppendLine("                    and clearingbanks.branchcode =c.branchcode)as mbank, ")
                strSql.AppendLine("                    trn.type ,c.entrynode,entrytime,corrop.alphacode as correctionoperator, ")
                strSql.AppendLine("                    corrsp.alphacode as correctionauthoriser,CorrectionNode,c.CurrencyCode,c.branchcode ';")
                strSql.AppendLine("        if p_ShowSecondDate = 1 then")
                strSql.AppendLine("            if p_ByteReportType <> 2 then")
                strSql.AppendLine("                v_strSql1 := v_strSql1 || ' , (Select RegionDate From RegionDateMst where Englishdate = c.trndate) as otrndate ';")
                strSql.AppendLine("            End if;            ")
                strSql.AppendLine("        else")
                strSql.AppendLine("            v_strSql1 := v_strSql1 || ', Null as otrndate ';")
                strSql.AppendLine("        End if;")
                ' This table is fixed rather than taken from p_TableName.
                strSql.AppendLine("        v_strSql1 := v_strSql1 || ' from transactiontype d Left Outer Join  clearingtransactions c  On d.code = c.Type ")
                strSql.AppendLine("                    LEFT OUTER JOIN trnclgdetails trn ON c.auto=trn.auto AND c.trndate=trn.trndate  ")
                strSql.AppendLine("                    AND c.branchcode=trn.branchcode ")
                strSql.AppendLine("                    LEFT OUTER JOIN trncashdetails trncashdtl ON  c.auto=trncashdtl.auto AND c.trndate=trncashdtl.trndate ")
                strSql.AppendLine("                    AND c.branchcode=trncashdtl.branchcode ")
                strSql.AppendLine("                    Left Outer Join accountmaster a on a.acno = c.acno Left Outer Join glpl g on g.acno = c.acno  ")
                strSql.AppendLine("                    right Outer Join users Op On c.Operator = op.Code ")
                strSql.AppendLine("                    right Outer Join Users sp on c.Supervisor = sp.Code      ")
                strSql.AppendLine("                    right Outer Join users corrop On  c.correctionOperator = corrop.Code ")
                strSql.AppendLine("                    right Outer Join users corrsp  On c.correctionauthoriser = corrsp.Code  ")
                strSql.AppendLine("                    right Outer Join accounts ac On c.acno = ac.acno ")
                ' The mask here is dd-Mon-yyyy, which gives a mixed-case month abbreviation.
                ' Oracle's date conversion accepts the month abbreviation in either case.
                strSql.AppendLine("                    Where  c.trndate=''' || to_char(p_TrnDate,'dd-Mon-yyyy') || ''' ';")
                ' The branch range is applied to this half as well, so both halves cover the same
                ' branches.
                strSql.AppendLine("                if p_TOBranchCode <> 9999 then")
                strSql.AppendLine("            v_strSql1 := v_strSql1 || ' and c.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                strSql.AppendLine("        end if;    ")
                strSql.AppendLine("        v_strSql1 := v_strSql1 || ' and ((c.type = 51 and nvl(c.status,0) =1) and c.deleteflag=1) and c.vouchertype<>1038 ';")
                ' An ORDER BY after the last SELECT of a UNION ALL sorts the combined rows. It
                ' therefore names the result columns branchcode and auto without a table alias.
                strSql.AppendLine("        v_strSql1 := v_strSql1 || ' ORDER BY branchcode,auto';")
                ' The second half is appended after the first half's trailing Union all, forming
                ' one statement.
                strSql.AppendLine("    v_strSql := v_strSql || v_strSql1;    ")
                ' The combined text is parsed only when the cursor opens, so a syntax error in
                ' either half first appears here and is caught below.
                strSql.AppendLine("    OPEN io_CV1 FOR v_strSql;    ")
                strSql.AppendLine("    EXCEPTION")
                strSql.AppendLine("          WHEN OTHERS")
                strSql.AppendLine("          THEN")
                ' As in the overdrawn procedure, the message is truncated to 200 characters and
                ' re-raised as ORA-20000.
                strSql.AppendLine("        v_err_code := SQLCODE;")
                strSql.AppendLine("        v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                strSql.AppendLine("        RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                strSql.AppendLine("       END;")
                strSql.AppendLine("END;")

                ' The line breaks added by AppendLine are removed before sending, so spacing
                ' inside the fragments is what separates tokens.
                ExecuteQuery(strSql.ToString.Replace(vbNewLine, ""), True, 180)
                strSql = Nothing
            Else
                ' The existing procedure is dropped because a plain CREATE on SQL Server fails
                ' when the name exists.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPDeletedTrnList") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPDeletedTrnList")
                End If
                ' T-SQL version of the same procedure. @strSql and @strSql1 are each
                ' nvarchar(4000), so each half must fit in 4000 characters; Exec(@strSql +
                ' @strSql1) then runs them joined. OBJECT_ID checks @TableName, and its RAISERROR
                ' jumps to CATCH, which re-raises and returns 0; success returns 1. The otrndate
                ' and 9999 rules match the Oracle text. Dates use style 101 (mm/dd/yyyy), and
                ' str(...,4) pads branch codes to four characters.
                Dim strCreateSpSql As String = " Create PROCEDURE VSTL_REPEXCPDeletedTrnList " & vbNewLine & _
" ( " & vbNewLine & _
" @BranchCode SMALLINT," & vbNewLine & _
" @TrnDate DATETIME, " & vbNewLine & _
" @TableName" & vbTab & "VARCHAR(25), " & vbNewLine & _
" @ShowSecondDate" & vbTab & "SMALLINT, " & vbNewLine & _
" @ByteReportType" & vbTab & "SMALLINT, " & vbNewLine & _
" @TOBranchCode" & vbTab & "SMALLINT " & vbNewLine & _
" ) " & vbNewLine & _
" AS " & vbNewLine & _
" Declare @strSql nvarchar(4000) " & vbNewLine & _
" Declare @strSql1 nvarchar(4000) " & vbNewLine & _
" SET NOCOUNT ON; " & vbNewLine & _
" BEGIN TRY " & vbNewLine & _
" if OBJECT_ID(@TableName) is null " & vbNewLine & _
" RAISERROR('Invalid table name', 16, 1) " & vbNewLine & _
" BEGIN " & vbNewLine & _
" set @strSql  = ' select ac.acno as macno,c.acno,d.name as mtype,c.chequenumber,c.auto,ac.name,   " & vbNewLine & _
" op.alphacode as opr, sp.alphacode as spr, c.crdr,c.vouchernumber,   " & vbNewLine & _
" isnull(c.CurrencyAmount,0) as amount, case when ac.basetype = 1 then  " & vbNewLine & _
" g.clearbalance else a.clearbalance end  as clearbalance,  " & vbNewLine & _
" c.vouchertakenfrom, trncashdtl.tokenid,c.ledgernumber, c.correctiontime,  " & vbNewLine & _
" c.correctionauthoriser, c.particulars, c.trndate,  " & vbNewLine & _
" (select name from clearingbranches where clearingbranches.code=trn.branch  " & vbNewLine & _
" and clearingbranches.bankcode = trn.bankcode and clearingbranches.branchcode =c.branchcode)as mbrnch,  " & vbNewLine & _
" (select name from clearingbanks where clearingbanks.code=trn.bankcode  " & vbNewLine & _
" and clearingbanks.branchcode =c.branchcode)as mbank,  " & vbNewLine & _
" trn.type ,c.entrynode,entrytime,corrop.alphacode as correctionoperator,corrsp.alphacode as correctionauthoriser," & vbNewLine & _
" CorrectionNode, c.currencyCode ,c.branchcode ' " & vbNewLine & _
" if @ShowSecondDate = 1  " & vbNewLine & _
" Begin " & vbNewLine & _
" if @ByteReportType <> 2  " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql = @strSql + ' , (Select RegionDate From RegionDateMst where Englishdate = c.trndate) as otrndate  ' " & vbNewLine & _
" End " & vbNewLine & _
" End " & vbNewLine & _
" Else " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql = @strSql + ' , Null as otrndate ' " & vbNewLine & _
" End " & vbNewLine & _
" set @strSql = @strSql + '  from transactiontype d Left Outer Join  ' + @TableName + ' c  On d.code = c.Type  " & vbNewLine & _
" LEFT OUTER JOIN trnclgdetails trn ON c.auto=trn.auto  " & vbNewLine & _
" AND c.trndate=trn.trndate AND c.branchcode=trn.branchcode  " & vbNewLine & _
" LEFT OUTER JOIN trncashdetails trncashdtl ON c.auto=trncashdtl.auto  " & vbNewLine & _
" AND c.trndate=trncashdtl.trndate AND c.branchcode=trncashdtl.branchcode  " & vbNewLine & _
" Left Outer Join accountmaster a on a.acno = c.acno Left Outer Join glpl g on g.acno = c.acno   " & vbNewLine & _
" right Outer Join users Op On c.Operator = op.Code  " & vbNewLine & _
" right Outer Join Users sp on c.Supervisor = sp.Code  " & vbTab & "  " & vbNewLine & _
" right Outer Join users corrop On  c.correctionOperator = corrop.Code  " & vbNewLine & _
" right Outer Join users corrsp  On c.correctionauthoriser = corrsp.Code   " & vbNewLine & _
" right Outer Join accounts ac On c.acno = ac.acno  " & vbNewLine & _
" Where  c.trndate=''' + convert(varchar(10),@TrnDate,101) + '''' " & vbNewLine & _
" if @TOBranchCode <> 9999  " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + '  and ' + str(@TOBranchCode,4) + ' ' " & vbNewLine & _
" End " & vbNewLine & _
" set @strSql = @strSql + ' and ((c.type = 51 and IsNull(c.status,0) =1) and c.deleteflag=1) and c.vouchertype<>1038  Union all  ' " & vbNewLine & _
" set @strSql1 = ' select ac.acno as macno,c.acno,d.name as mtype,c.chequenumber,c.auto,ac.name,  " & vbNewLine & _
" op.alphacode as opr, sp.alphacode as spr, c.crdr,c.vouchernumber,  " & vbNewLine & _
" isnull(c.CurrencyAmount,0) as amount, case when ac.basetype = 1 then g.clearbalance  " & vbNewLine & _
" else a.clearbalance end as clearbalance ,  " & vbNewLine & _
" c.vouchertakenfrom, trncashdtl.tokenid,c.ledgernumber, c.correctiontime,  " & vbNewLine & _
" c.correctionauthoriser, c.particulars, c.trndate,  " & vbNewLine & _
" (select name from clearingbranches where clearingbranches.code=trn.branch   " & vbNewLine & _
" and clearingbranches.bankcode = trn.bankcode and clearingbranches.branchcode =c.branchcode)as mbrnch,  " & vbNewLine & _
" (select name from clearingbanks where clearingbanks.code=trn.bankcode  " & vbNewLine & _
" and clearingbanks.branchcode =c.branchcode)as mbank,  " & vbNewLine & _
" trn.type ,c.entrynode,entrytime,corrop.alphacode as correctionoperator,  " & vbNewLine & _
" corrsp.alphacode as correctionauthoriser,CorrectionNode,c.CurrencyCode,c.branchcode '  " & vbNewLine & _
" if @ShowSecondDate = 1  " & vbNewLine & _
" Begin " & vbNewLine & _
" if @ByteReportType <> 2  " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql1 = @strSql1 + ' , (Select RegionDate From RegionDateMst where Englishdate = c.trndate) as otrndate '  " & vbNewLine & _
" End " & vbNewLine & _
" End " & vbNewLine & _
" Else " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql1 = @strSql1 + ', Null as otrndate '  " & vbNewLine & _
" End " & vbNewLine & _
" set @strSql1 = @strSql1 + ' from transactiontype d Left Outer Join  clearingtransactions c  On d.code = c.Type  " & vbNewLine & _
" LEFT OUTER JOIN trnclgdetails trn ON c.auto=trn.auto AND c.trndate=trn.trndate   " & vbNewLine & _
" AND c.branchcode=trn.branchcode  " & vbNewLine & _
" LEFT OUTER JOIN trncashdetails trncashdtl ON  c.auto=trncashdtl.auto AND c.trndate=trncashdtl.trndate  " & vbNewLine & _
" AND c.branchcode=trncashdtl.branchcode  " & vbNewLine & _
" Left Outer Join accountmaster a on a.acno = c.acno Left Outer Join glpl g on g.acno = c.acno   " & vbNewLine & _
" right Outer Join users Op On c.Operator = op.Code  " & vbNewLine & _
" right Outer Join Users sp on c.Supervisor = sp.Code " & vbTab & "  " & vbNewLine & _
" right Outer Join users corrop On  c.correctionOperator = corrop.Code  " & vbNewLine & _
" right Outer Join users corrsp  On c.correctionauthoriser = corrsp.Code   " & vbNewLine & _
" right Outer Join accounts ac On c.acno = ac.acno  " & vbNewLine & _
" Where  c.trndate=''' + convert(varchar(10),@TrnDate,101) + ''' '  " & vbNewLine & _
" if @TOBranchCode <> 9999  " & vbNewLine & _
" Begin " & vbNewLine & _
" set @strSql1 = @strSql1 + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbNewLine & _
" End " & vbNewLine & _
" set @strSql1 = @strSql1 + ' and ((c.type = 51 and IsNull(c.status,0) =1) and c.deleteflag=1) and c.vouchertype<>1038 '  " & vbNewLine & _
" set @strSql1 = @strSql1 + ' ORDER BY c.branchcode,c.auto'  " & vbNewLine & _
" Exec (@strSql + @strSql1) " & vbNewLine & _
" End " & vbNewLine & _
" SET NOCOUNT OFF; " & vbNewLine & _
" Return 1 " & vbNewLine & _
" End Try " & vbNewLine & _
" BEGIN CATCH " & vbNewLine & _
" DECLARE @ErrorMessage NVARCHAR(4000); " & vbNewLine & _
" DECLARE @ErrorSeverity INT; " & vbNewLine & _
" DECLARE @ErrorState INT; " & vbNewLine & _
" SET NOCOUNT OFF; " & vbNewLine & _
" SELECT  " & vbNewLine & _
" @ErrorMessage = ERROR_MESSAGE(), " & vbNewLine & _
" @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine & _
" @ErrorState = ERROR_STATE(); " & vbNewLine & _
" RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbNewLine & _
" Return 0 " & vbNewLine & _
" END CATCH " & vbNewLine

                ' From the drop above until this statement succeeds, no VSTL_REPEXCPDeletedTrnList
                ' exists on SQL Server.
                ExecuteQuery(strCreateSpSql.Replace(vbNewLine, ""), True, 180)
            End If
            ' Reached only when neither branch threw an exception.
            Return True
        Catch ex As Exception
            ' The exception is swallowed and only False reaches the caller.
            Return False
        End Try
    End Function
End Class
