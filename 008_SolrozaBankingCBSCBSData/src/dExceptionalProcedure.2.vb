' Generates and installs three report stored procedures in the connected database, picking Oracle
' or SQL Server text from DBType. Each procedure builds a SELECT as a string from its parameters
' and runs it dynamically. On Oracle the rows come back through a SYS_REFCURSOR; on SQL Server
' they come back as the result set of SP_ExecuteSQL. For SQL Server each method first drops any
' existing procedure of the same name, because CREATE PROCEDURE fails when the name is taken,
' while the Oracle text uses CREATE OR REPLACE. The finished text goes to ExecuteQuery with line
' breaks removed, and each method reports the outcome only as a Boolean.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Partial Public Class dExceptionalProcedure
    Inherits DataCommon
#Region "Exceptional Reports"
    ''' <summary>
    ''' Installs VSTL_REPEXCPAllTypeOfCharges, which lists authorised transactions whose type is 13,
    ''' 14, 15, 16, 17 or 20 for one date, with the account name, customer number, a balance and the
    ''' operator and supervisor codes. Returns True once ExecuteQuery completes and False on any
    ''' exception.
    ''' </summary>
    Public Function CreateAllTypeOfChrgStoredProc() As Boolean
        ' Only the Oracle branch uses the builder. Its fragments carry no line breaks, so the
        ' procedure becomes one long line, and a PL/SQL string literal split across two Append
        ' calls simply continues into the next fragment.
        Dim sb As New StringBuilder()
        Dim sqlToExecute As String
        Try
            ' Any DBType other than Oracle takes the SQL Server path below.
            If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                sb.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPAllTypeOfCharges ")
                sb.Append("( ")
                sb.Append("    p_BranchCode IN NUMBER, ")
                sb.Append("    p_TrnDate IN DATE, ")
                sb.Append("    p_WorkingDate IN DATE, ")
                sb.Append("    p_TableName    IN VARCHAR, ")
                sb.Append("    p_ShowSecondDate  IN NUMBER, ")
                sb.Append("    p_ByteReportType  IN NUMBER, ")
                sb.Append("    p_TOBranchCode  IN NUMBER, ")
                sb.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                sb.Append(") ")
                sb.Append("AS ")
                ' Holds the dynamic query text, limited to 8000 characters. v_err_code and
                ' v_err_msg are used only by the exception handler.
                sb.Append("   v_strsql     VARCHAR (8000); ")
                sb.Append("   v_err_code   NUMBER; ")
                sb.Append("   v_err_msg    VARCHAR2 (200); ")
                sb.Append("BEGIN ")
                sb.Append("   BEGIN ")
                ' When the report date is the working date, rows come from DailyTransactions and
                ' the balance is the current clearbalance from accountmaster; on any other date a
                ' historical balance is looked up instead.
                sb.Append("        IF p_TrnDate = p_WorkingDate THEN  ")
                sb.Append("            v_strsql  := ' select a.trndate,a.branchcode,b.customernumber,a.currencycode,a.acno,b.name,a.amount,a.particulars,  ")
                sb.Append("                         c.clearbalance as Balance,op.alphacode as OPR,sp.alphacode as SPR '; ")
                ' With p_ShowSecondDate = 1 the otrndate column is added unless p_ByteReportType
                ' is 2, in which case the result has no otrndate column at all. With any other
                ' p_ShowSecondDate value a NULL otrndate column is added.
                sb.Append("            IF p_ShowSecondDate = 1 THEN  ")
                sb.Append("                    IF p_ByteReportType <> 2 THEN  ")
                sb.Append("                        v_strsql := v_strsql || ' , (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate'; ")
                sb.Append("                    END IF; ")
                sb.Append("            ELSE ")
                sb.Append("                    v_strsql := v_strsql || ' , Null as otrndate '; ")
                sb.Append("            END IF; ")
                ' The WHERE clause tests columns of a (authorised = 1, type in the list), so rows
                ' that the right outer joins add without a matching transaction are filtered out
                ' again, and each output row comes from a transaction row.
                sb.Append("            v_strsql := v_strsql || '  from DailyTransactions a Left Outer Join Users Op On a.Operator = op.Code  ")
                sb.Append("                right Outer Join Users sp   On a.Supervisor = sp.code ")
                sb.Append("                right Outer Join  accounts b on a.acno = b.acno right Outer Join accountmaster c On a.acno = c.acno ")
                sb.Append("                Where a.type in (13,14,15,16,17,20) and NVL(a.status,0)=0 and a.authorised=1  ")
                ' Inside the literal, ''' yields one quote and then closes the literal. The date
                ' is therefore embedded as a quoted dd-MON-yyyy string, and the comparison with
                ' a.trndate relies on Oracle converting that text back to a date.
                sb.Append("                and a.trndate =''' || to_char(p_trndate,'dd-MON-yyyy')  || '''  '; ")
                sb.Append("        ELSE ")
                ' For a past date, Balance is the closingbalance of the latest balances row on or
                ' before p_TrnDate for that account in p_BranchCode. For example, with rows dated
                ' on the 3rd, 7th and 12th and a report date of the 10th, the row of the 7th is
                ' used.
                sb.Append("            v_strsql := ' select a.trndate,a.branchcode,b.customernumber,a.currencycode,a.acno,b.name,a.amount,a.particulars,  ")
                sb.Append("                 (select closingbalance from balances where branchcode=' || p_BranchCode || '   ")
                sb.Append("                 and acno = a.acno and trndate =(select max(trndate) from balances  ")
                sb.Append("                 where trndate <=''' || to_char(p_trndate,'dd-MON-yyyy')  || '''  ")
                sb.Append("                 and acno =a.acno and branchcode=' || p_BranchCode || ')) as Balance,  ")
                sb.Append("                 op.alphacode as OPR,sp.alphacode as SPR '; ")
                sb.Append("            IF p_ShowSecondDate = 1 THEN ")
                sb.Append("                IF p_ByteReportType <> 2 THEN  ")
                sb.Append("                        v_strsql := v_strsql || ', (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate '; ")
                sb.Append("                END IF; ")
                sb.Append("            ELSE ")
                sb.Append("                v_strsql := v_strsql || ', Null as otrndate '; ")
                sb.Append("            END IF; ")
                ' DBMS_ASSERT.QUALIFIED_SQL_NAME returns its argument unchanged when it is a
                ' syntactically valid qualified SQL name and raises an error otherwise, so the
                ' table name is concatenated only after passing that check. The same-day branch
                ' ignores p_TableName and always reads DailyTransactions.
                sb.Append("            v_strsql := v_strsql || ' from ' || DBMS_ASSERT.QUALIFIED_SQL_NAME(p_TableName) || ' a Left Outer Join Users Op On a.Operator = op.Code right Outer Join Users sp   On a.Supervisor = sp.code ")
                sb.Append("                 right Outer Join  accounts b on a.acno = b.acno right Outer Join accountmaster c On a.acno = c.acno ")
                sb.Append("                 Where a.type in (13,14,15,16,17,20) and NVL(a.status,0)=0 and a.authorised=1  ")
                sb.Append("                 and a.trndate =''' || to_char(p_trndate,'dd-MON-yyyy')  || ''' '; ")
                sb.Append("        END IF; ")
                sb.Append("             ")
                ' A to-branch of exactly 9999 adds no branch filter, so every branch is returned.
                ' Otherwise branches from p_BranchCode to p_TOBranchCode inclusive are kept; for
                ' example, 3 and 7 append " and A.branchcode between 3 and 7 ".
                sb.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                sb.Append("            v_strsql := v_strsql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                sb.Append("        END IF; ")
                ' The ORDER BY is appended last so that it follows every WHERE condition added
                ' above.
                sb.Append("        v_strsql := v_strsql || ' ORDER BY A.branchcode,A.AcNo'; ")
                ' OPEN FOR parses and runs the assembled text, so syntax errors in the generated
                ' SQL appear only here, at run time, and are handled by the block below.
                sb.Append("        OPEN io_CV1 FOR v_strsql; ")
                ' Any failure is re-raised as ORA-20000 carrying at most the first 200 characters
                ' of the original message, so the caller sees one error number whatever the cause.
                sb.Append("   EXCEPTION ")
                sb.Append("      WHEN OTHERS ")
                sb.Append("      THEN ")
                sb.Append("         v_err_code := SQLCODE; ")
                sb.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sb.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sb.Append("   END; ")
                sb.Append("END; ")
                sqlToExecute = sb.ToString
            Else
                ' The existing procedure must be dropped first because this branch uses plain
                ' CREATE PROCEDURE, which fails if the name already exists.
                If (Me.CheckStoredProcedureExists("VSTL_REPEXCPAllTypeOfCharges")) Then
                    Me.DropStoredProcedure("VSTL_REPEXCPAllTypeOfCharges")
                End If
                ' SQL Server version with the same logic, but it has no cursor parameter:
                ' SP_ExecuteSQL returns the rows as a result set. The query text is
                ' nvarchar(4000). Dates are embedded with style 101 (mm/dd/yyyy), and str(x,4)
                ' right-pads numbers to four characters, so branch 3 becomes '   3'. Each line
                ' starts with a space, so removing vbCrLf later cannot join two tokens. On success
                ' it returns 1. The CATCH block re-raises the original message, severity and state
                ' and returns 0.
                sqlToExecute = " Create PROCEDURE VSTL_REPEXCPAllTypeOfCharges " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " @BranchCode SMALLINT," & vbCrLf & _
                    " @TrnDate DATETIME, " & vbCrLf & _
                    " @WorkingDate DATETIME, " & vbCrLf & _
                    " @TableName	VARCHAR(25), " & vbCrLf & _
                    " @ShowSecondDate	SMALLINT, " & vbCrLf & _
                    " @ByteReportType	SMALLINT, " & vbCrLf & _
                    " @TOBranchCode	SMALLINT	" & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " if @TrnDate = @WorkingDate  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql  = ' select a.trndate,a.branchcode,b.customernumber,a.currencycode,a.acno,b.name,a.amount,a.particulars,  " & vbCrLf & _
                    " c.clearbalance as Balance,op.alphacode as OPR,sp.alphacode as SPR ' " & vbCrLf & _
                    " if @ShowSecondDate = 1  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " if @ByteReportType <> 2  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' , (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " End " & vbCrLf & _
                    " Else " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' , Null as otrndate ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + '  from DailyTransactions a Left Outer Join Users Op On a.Operator = op.Code  " & vbCrLf & _
                    " right Outer Join Users sp   On a.Supervisor = sp.code " & vbCrLf & _
                    " right Outer Join  accounts b on a.acno = b.acno right Outer Join accountmaster c On a.acno = c.acno " & vbCrLf & _
                    " Where a.type in (13,14,15,16,17,20) and IsNull(a.status,0)=0 and a.authorised=1  " & vbCrLf & _
                    " and a.trndate =''' + convert(varchar(10),@TrnDate,101) + '''  ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " else " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = ' select a.trndate,a.branchcode,b.customernumber,a.currencycode,a.acno,b.name,a.amount,a.particulars,  " & vbCrLf & _
                    " (select closingbalance from balances where branchcode=' + str(@BranchCode,4) + '   " & vbCrLf & _
                    " and acno = a.acno and trndate =(select max(trndate) from balances  " & vbCrLf & _
                    " where trndate <=''' + convert(varchar(10),@TrnDate,101) + '''  " & vbCrLf & _
                    " and acno =a.acno and branchcode=' + str(@BranchCode,4) + ')) as Balance,  " & vbCrLf & _
                    " op.alphacode as OPR,sp.alphacode as SPR ' " & vbCrLf & _
                    " if @ShowSecondDate = 1  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " if @ByteReportType <> 2  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ', (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " End " & vbCrLf & _
                    " Else " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ', Null as otrndate ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' from ' + QUOTENAME(@TableName) + ' a Left Outer Join Users Op On a.Operator = op.Code right Outer Join Users sp   On a.Supervisor = sp.code " & vbCrLf & _
                    " right Outer Join  accounts b on a.acno = b.acno right Outer Join accountmaster c On a.acno = c.acno " & vbCrLf & _
                    " Where a.type in (13,14,15,16,17,20) and IsNull(a.status,0)=0 and a.authorised=1  " & vbCrLf & _
                    " and a.trndate =''' + convert(varchar(10),@TrnDate,101) + ''' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " if @TOBranchCode <> 9999  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' ORDER BY A.branchcode,A.AcNo' " & vbCrLf & _
                    " Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " End " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    "     Return 1 " & vbCrLf & _
                    " End Try " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " DECLARE @ErrorState INT; " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " SELECT  " & vbCrLf & _
                    " @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    " @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    " @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If
            ' Removing vbCrLf makes the procedure text one line before it is sent. The Oracle text
            ' contains no vbCrLf, so it passes through unchanged. Reaching the next line means
            ' both the drop (if any) and the create completed.
            Me.ExecuteQuery(sqlToExecute.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Every exception is swallowed, including one from CheckStoredProcedureExists or
            ' DropStoredProcedure, so the caller learns only that installation failed, not why.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Installs VSTL_REPEXCPTransactionInNpaAc, which lists the day's transactions on accounts with
    ''' NPACode &gt;= 1 whose customer has isnpa = 1, joined to the account type, the transaction
    ''' type name and the operator and supervisor codes. Returns True on success and False on any
    ''' exception.
    ''' </summary>
    Public Function CreateTrnNPAACStoredProc() As Boolean
        Dim sqlToExecute As String
        Try
            ' Unlike the other two methods, this one tests both database types explicitly. For any
            ' other DBType, sqlToExecute stays Nothing, the Replace call below throws, and the
            ' method returns False.
            If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                ' The whole Oracle procedure is a single literal, so its embedded tabs and spaces
                ' pass straight to Oracle. It takes P_WorkingDate rather than a transaction date
                ' and filters A.TrnDate on it. The two OR branches on A.actype differ only in the
                ' bound (>2 or <=2), so together they just require A.actype to equal at.code with
                ' matching currency. Rows with status 9 on either the transaction or the account,
                ' or status 1 on the transaction, are excluded.
                sqlToExecute = "CREATE OR REPLACE PROCEDURE VSTL_REPEXCPTransactionInNpaAc ( 	P_BranchCode    IN  Number , 	P_WorkingDate   IN  Date , 	P_TableName     IN  VARCHAR2,        " & _
                " P_TOBranchCode  IN  Number, 	io_CV1 IN OUT SYS_REFCURSOR   )  AS     v_strSql     VARCHAR (8000);     v_err_code  NUMBER;     v_err_msg   VARCHAR2 (200);  BEGIN    	BEGIN   		v_strSql  :=  'select A.TrnDate,A.BranchCode,C.CustomerNumber,A.AcNo,C.Name,  		A.crDr,f.name as Type,(A.CurrencyAmount) as Amount,B.ClearBalance,B.NPADate,D.Alphacode as Opr,  		E.AlphaCode as Sup,at.AlphaCode,a.CurrencyCode from ' || DBMS_ASSERT.QUALIFIED_SQL_NAME(P_TableName) || ' A left outer join Users D   		on a.Operator = d.code right Outer Join Users E on a.Supervisor = e.code,  		AccountMaster B,Accounts C ,AccountType at , Transactiontype f,Customer C1  		Where(B.NPACode >= 1 And c.CurrencyCode = at.CurrencyCode)  		and NVL(A.Status,0)<>9 and ((A.actype=at.code and A.actype>2 and A.currencycode=at.currencycode)   		or (A.actype=at.code and A.actype<=2 and A.currencycode=at.currencycode)) and NVL(C.Status,0)<>9   		and A.AcNo=B.AcNo and A.AcNo=C.ACNo and C1.Code=C.CustomerNumber And C1.isnpa=1 and a.type = f.code   		and NVL(a.status,0)<>1 and A.TrnDate =''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || ''' ';  		IF P_TOBranchCode <> 9999 THEN   			v_strSql  :=  v_strSql || ' and a.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; 		END IF;  		v_strSql  :=  v_strSql || ' ORDER BY a.branchcode,a.acno';          OPEN io_CV1 FOR v_strSql;    EXCEPTION       WHEN OTHERS       THEN          v_err_code := SQLCODE;          v_err_msg := SUBSTR (SQLERRM, 1, 200);          RAISE_APPLICATION_ERROR (-20000, v_err_msg);    END;  END;"
            ElseIf (DBType = EnumClass.DataBaseTypeEnum.SQLServer) Then
                ' The drop is needed because the SQL Server text uses plain CREATE PROCEDURE.
                If (Me.CheckStoredProcedureExists("VSTL_REPEXCPTransactionInNpaAc")) Then
                    Me.DropStoredProcedure("VSTL_REPEXCPTransactionInNpaAc")
                End If
                ' SQL Server version of the same query. Its date parameter is @TrnDate, where the
                ' Oracle version has P_WorkingDate, and it has no cursor parameter, so callers
                ' must bind parameters differently per database. The 9999 to-branch rule, the
                ' style-101 date, str(x,4) padding and the return codes of 1 on success and 0
                ' after re-raising an error match the charges procedure above.
                sqlToExecute = " Create PROCEDURE VSTL_REPEXCPTransactionInNpaAc " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " @BranchCode SMALLINT, " & vbCrLf & _
                    " @TrnDate DATETIME, " & vbCrLf & _
                    " @TableName	VARCHAR(25), " & vbCrLf & _
                    " @TOBranchCode	SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " set @strSql  = 'select A.TrnDate,A.BranchCode,C.CustomerNumber,A.AcNo,C.Name, " & vbCrLf & _
                    " A.crDr,f.name as Type,(A.CurrencyAmount) as Amount,B.ClearBalance,B.NPADate,D.Alphacode as Opr, " & vbCrLf & _
                    " E.AlphaCode as Sup,at.AlphaCode,a.CurrencyCode from ' + QUOTENAME(@TableName) + ' A left outer join Users D  " & vbCrLf & _
                    " on a.Operator = d.code right Outer Join Users E on a.Supervisor = e.code, " & vbCrLf & _
                    " AccountMaster B,Accounts C ,AccountType at , Transactiontype f,Customer C1 " & vbCrLf & _
                    " Where(B.NPACode >= 1 And c.CurrencyCode = at.CurrencyCode) " & vbCrLf & _
                    " and IsNull(A.Status,0)<>9 and ((A.actype=at.code and A.actype>2 and A.currencycode=at.currencycode)  " & vbCrLf & _
                    " or (A.actype=at.code and A.actype<=2 and A.currencycode=at.currencycode)) and IsNull(C.Status,0)<>9  " & vbCrLf & _
                    " and A.AcNo=B.AcNo and A.AcNo=C.ACNo and C1.Code=C.CustomerNumber And C1.isnpa=1 and a.type = f.code  " & vbCrLf & _
                    " and IsNull(a.status,0)<>1 and A.TrnDate =''' + convert(varchar(10),@TrnDate,101) + ''' ' " & vbCrLf & _
                    " if @TOBranchCode <> 9999  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' ORDER BY a.branchcode,a.acno' " & vbCrLf & _
                    " Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " End " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " Return 1 " & vbCrLf & _
                    " End Try  " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " DECLARE @ErrorState INT; " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " SELECT  " & vbCrLf & _
                    " @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    " @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    " @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If

            ' When DBType matches neither branch, sqlToExecute is Nothing here, and the resulting
            ' exception is reported as False.
            Me.ExecuteQuery(sqlToExecute.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs a procedure listing authorised transactions with type below 26 where the account's
    ''' branch differs from the transaction code, that is, transactions posted across branches.
    ''' Returns True on success and False on any exception.
    ''' </summary>
    Public Function CreateOtherBranchTrnStoredProc() As Boolean
        Dim sb As New StringBuilder()
        Dim sqlToExecute As String
        Try
            If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                sb.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPOtherBranchTrans ")
                sb.Append("( ")
                sb.Append("    p_BranchCode        IN  NUMBER,  ")
                sb.Append("    p_TrnDate           IN  DATE, ")
                sb.Append("    p_WorkingDate       IN  DATE, ")
                sb.Append("    p_TableName         IN  VARCHAR, ")
                sb.Append("    p_TOBranchCode      IN  NUMBER, ")
                sb.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                sb.Append(") ")
                sb.Append("AS ")
                sb.Append("   v_strsql     VARCHAR (8000); ")
                sb.Append("   v_err_code   NUMBER; ")
                sb.Append("   v_err_msg    VARCHAR2 (200); ")
                sb.Append("BEGIN ")
                sb.Append("   BEGIN ")
                sb.Append("        IF p_TrnDate = p_WorkingDate THEN  ")
                ' On the working date the account's pendingclg, draftclg and clearbalance are
                ' returned from accountmaster. The type name comes from a scalar subquery, so a
                ' transaction with no matching type code still appears, with a null Type.
                sb.Append("            v_strsql := 'select a.fundstrf,a.trndate,a.branchcode,b.customerNumber,a.acno,b.Name,  ")
                sb.Append("                a.crdr,(select name from transactiontype where code =a.type) Type,a.Chequenumber,a.currencyAmount amount,a.Particulars,  ")
                sb.Append("                op.alphacode OPR,sp.Alphacode SPR,c.pendingclg,c.draftclg,c.clearbalance,a.currencyCode,A.transactioncode  ")
                sb.Append("                from ' || DBMS_ASSERT.QUALIFIED_SQL_NAME(p_TableName) || ' a Left Outer Join accounts b On  a.acno = b.acno  ")
                sb.Append("                Left Outer Join Users Op On a.Operator = op.Code  ")
                sb.Append("                right Outer Join users sp On a.Supervisor = sp.Code  ")
                sb.Append("                right Outer Join accountmaster c  On a.acno=c.acno  ")
                sb.Append("                Where NVL(a.status,0)=0 and a.type<26 and a.authorised=1  ")
                ' The closing '''' is a literal holding a single quote, which ends the quoted date
                ' in the generated SQL. Later conditions are appended after that closing quote.
                sb.Append("                and a.trndate =''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''''; ")
                sb.Append("        Else ")
                ' For other dates, inner joins to Accounts and TransactionType drop transactions
                ' without a matching account or type. AccountMaster is joined on both BranchCode
                ' and Acno, and the pending-clearing columns are not returned.
                sb.Append("           v_strsql := 'SELECT  a.FundsTrf, a.TrnDate, a.BranchCode, b.CustomerNumber, a.Acno, b.Name, a.CrDr, ")
                ' Where vouchertype is 13 and Type is 3, the column shows 'Cash'; otherwise it
                ' shows the type name. The doubled quotes become one quoted literal in the
                ' generated SQL, and to_char gives both branches of the CASE a character type.
                sb.Append("                a.TDBatchNumber, CASE WHEN (a.vouchertype = 13 AND Type = 3)  ")
                sb.Append("                THEN ''Cash'' ELSE to_char(t.Name) END Type, a.ChequeNumber, a.CurrencyAmount Amount,  ")
                sb.Append("                a.Particulars, OP.AlphaCode OPR,  ")
                sb.Append("                sp.AlphaCode SPR, AM.ClearBalance ,b.CurrencyCode, A.transactioncode ")
                sb.Append("                FROM  ' || DBMS_ASSERT.QUALIFIED_SQL_NAME(p_TableName) || ' a INNER JOIN  ")
                sb.Append("                Accounts b ON a.Acno = b.Acno INNER JOIN  ")
                sb.Append("                TransactionType t ON a.Type = t.Code LEFT OUTER JOIN  ")
                sb.Append("                AccountMaster AM ON a.BranchCode = AM.BranchCode AND a.Acno = AM.Acno LEFT OUTER JOIN  ")
                sb.Append("                Users OP ON OP.Code = a.Operator LEFT OUTER JOIN  ")
                sb.Append("                Users sp ON sp.Code = a.Supervisor  ")
                sb.Append("                WHERE     (NVL(a.Status, 0) = 0) AND (a.Type < 26)  ")
                sb.Append("                AND (a.Authorised = 1) AND ( a.trndate =''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''' )  ")
                ' This branch keeps only FundsTrf = 1 rows and excludes any account listed as an
                ' HOAccountNumber in BranchHOAccounts.
                sb.Append("                AND (a.FundsTrf = 1) AND (a.Acno NOT IN  ")
                sb.Append("                (SELECT     HOAccountNumber  ")
                sb.Append("                FROM          BranchHOAccounts))'; ")
                sb.Append("        END IF; ")
                sb.Append("         ")
                ' Applied to both date branches: only rows whose branchcode differs from
                ' transactioncode survive. For example, a row with branchcode 4 and
                ' transactioncode 9 is kept, while 4 and 4 is dropped.
                sb.Append("        v_strsql := v_strsql || ' and a.branchcode <> a.transactioncode '; ")
                sb.Append("         ")
                ' Here the range filters transactioncode rather than branchcode, and again a
                ' to-branch of 9999 disables it.
                sb.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                sb.Append("            v_strsql := v_strsql || ' and A.transactioncode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                sb.Append("        END IF; ")
                sb.Append("             ")
                ' Rows are grouped by transaction code and then by account.
                sb.Append("       v_strsql := v_strsql || ' ORDER BY A.transactioncode,A.Acno'; ")
                sb.Append("       OPEN io_CV1 FOR v_strsql; ")
                sb.Append("   EXCEPTION ")
                sb.Append("      WHEN OTHERS ")
                sb.Append("      THEN ")
                sb.Append("         v_err_code := SQLCODE; ")
                sb.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                sb.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                sb.Append("   END; ")
                sb.Append("END; ")
                sqlToExecute = sb.ToString()
            Else
                ' The SQL Server procedure is named VSTL_REPEXCPOtherBranchTransaction, while the
                ' Oracle one is VSTL_REPEXCPOtherBranchTrans, so callers must use the name that
                ' matches the database type.
                If (Me.CheckStoredProcedureExists("VSTL_REPEXCPOtherBranchTransaction")) Then
                    Me.DropStoredProcedure("VSTL_REPEXCPOtherBranchTransaction")
                End If
                ' Mirrors the Oracle logic with one difference in the non-working-date query: it
                ' has no FundsTrf = 1 condition and instead excludes vouchertype 1038. The rules
                ' for branchcode <> transactioncode, the 9999 range and the ordering are the same.
                ' Rows come back through SP_ExecuteSQL, with 1 returned on success and 0 after the
                ' error is re-raised.
                sqlToExecute = " Create PROCEDURE VSTL_REPEXCPOtherBranchTransaction " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " @BranchCode SMALLINT, " & vbCrLf & _
                    " @TrnDate DATETIME, " & vbCrLf & _
                    " @WorkingDate DATETIME, " & vbCrLf & _
                    " @TableName	VARCHAR(25), " & vbCrLf & _
                    " @TOBranchCode	SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " if @TrnDate = @WorkingDate  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql  =  'select a.fundstrf,a.trndate,a.branchcode,b.customerNumber,a.acno,b.Name,  " & vbCrLf & _
                    " a.crdr,(select name from transactiontype where code =a.type) as Type,a.Chequenumber,a.currencyAmount as amount,a.Particulars,  " & vbCrLf & _
                    " op.alphacode as OPR,sp.Alphacode as SPR,c.pendingclg,c.draftclg,c.clearbalance,a.currencyCode ,A.transactioncode  " & vbCrLf & _
                    "  from ' + QUOTENAME(@TableName) + ' a Left Outer Join accounts b On  a.acno = b.acno  " & vbCrLf & _
                    " Left Outer Join Users Op On a.Operator = op.Code  " & vbCrLf & _
                    " right Outer Join users sp On a.Supervisor = sp.Code " & vbCrLf & _
                    " right Outer Join accountmaster c  On a.acno=c.acno  " & vbCrLf & _
                    " Where(IsNull(a.status, 0) = 0 And a.type < 26 And a.authorised = 1) " & vbCrLf & _
                    " and a.trndate =''' + convert(varchar(10),@TrnDate,101) + '''' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " Else " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set	@strSql = ' SELECT  a.FundsTrf, a.TrnDate, a.BranchCode, b.CustomerNumber, a.Acno, b.Name, a.CrDr, " & vbCrLf & _
                    " a.TDBatchNumber, CASE WHEN (a.vouchertype = 13 AND Type = 3)  " & vbCrLf & _
                    " THEN ''Cash'' ELSE T .Name END AS Type, a.ChequeNumber, a.CurrencyAmount AS Amount,  " & vbCrLf & _
                    " a.Particulars, OP.AlphaCode AS OPR,  " & vbCrLf & _
                    " sp.AlphaCode AS SPR, AM.ClearBalance ,b.CurrencyCode , A.transactioncode  " & vbCrLf & _
                    " FROM  ' + QUOTENAME(@TableName) + ' AS a INNER JOIN  " & vbCrLf & _
                    " Accounts AS b ON a.Acno = b.Acno INNER JOIN  " & vbCrLf & _
                    " TransactionType AS t ON a.Type = t.Code LEFT OUTER JOIN  " & vbCrLf & _
                    " AccountMaster AS AM ON a.BranchCode = AM.BranchCode AND a.Acno = AM.Acno LEFT OUTER JOIN  " & vbCrLf & _
                    " Users AS OP ON OP.Code = a.Operator LEFT OUTER JOIN  " & vbCrLf & _
                    " Users AS sp ON sp.Code = a.Supervisor  " & vbCrLf & _
                    " WHERE     (ISNULL(a.Status, 0) = 0) AND (a.Type < 26)  " & vbCrLf & _
                    " AND (a.Authorised = 1) AND ( a.trndate =''' + convert(varchar(10),@TrnDate,101) + ''' ) " & vbCrLf & _
                    " AND a.vouchertype<>1038 AND (a.Acno NOT IN  " & vbCrLf & _
                    " (SELECT     HOAccountNumber  " & vbCrLf & _
                    " FROM          BranchHOAccounts))' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' and a.branchcode <> a.transactioncode ' " & vbCrLf & _
                    " if @TOBranchCode <> 9999  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' and A.transactioncode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' ORDER BY A.transactioncode,A.Acno' " & vbCrLf & _
                    " Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " End " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " Return 1 " & vbCrLf & _
                    " End Try " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " DECLARE @ErrorState INT; " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " SELECT  " & vbCrLf & _
                    " @ErrorMessage = ERROR_MESSAGE()," & vbCrLf & _
                    " @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    " @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If
            ' Line breaks are stripped before execution, as in the other methods.
            Me.ExecuteQuery(sqlToExecute.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any failure, including during the drop, yields False with no detail.
            Return False
        End Try
    End Function
#End Region

End Class
