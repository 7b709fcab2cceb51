' Generates and installs three report stored procedures, choosing Oracle or SQL Server syntax from
' the inherited DBType. Each procedure builds a SELECT as dynamic SQL over a transaction table
' named by the caller. The SELECT is filtered to one transaction date and, unless the upper branch
' code is 9999, to a branch range, then ordered by branch. Oracle versions use CREATE OR REPLACE
' and return rows through an IN OUT SYS_REFCURSOR. SQL Server versions are dropped if present,
' recreated, and return rows from SP_ExecuteSQL. Each method sends its script through ExecuteQuery
' after stripping CR/LF pairs, swallows any exception, and reports the outcome only as a Boolean.
Option Strict Off
Option Explicit On


Partial Public Class dExceptionalProcedure
    Inherits DataCommon
#Region "Enums"
#End Region
#Region "Member Variables "
    ''' <summary>
    ''' Value handed to the DataCommon base through the UseSignServer override.
    ''' </summary>
    Private blnUseSignServer As Boolean
#End Region
#Region "Property"
    ''' <summary>
    ''' Supplies the base class's overridable UseSignServer setting from blnUseSignServer.
    ''' </summary>
    Protected Overrides ReadOnly Property UseSignServer() As Boolean
        Get
            Return blnUseSignServer
        End Get
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Installs VSTL_REPEXCPWITHBYLOOSECHEQUE. It lists rows from the named table for one date that
    ''' are authorised, have status NULL or 0 and have CRDR 4. A row also needs voucher type 1029,
    ''' or voucher type 1 with no cheque number and a transaction type other than 15, 21 or 26. The
    ''' method returns True once ExecuteQuery completes and False if anything throws.
    ''' </summary>
    Public Function CreateLooseChequeStoredProc() As Boolean
        Try
            ' Any DBType other than ORACLE falls through to the SQL Server script in the Else
            ' branch.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                Dim objSB As New System.Text.StringBuilder
                ' CREATE OR REPLACE overwrites an existing procedure of this name, so unlike the
                ' Else branch no existence check or drop is needed.
                objSB.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPWITHBYLOOSECHEQUE")
                objSB.AppendLine("(")
                objSB.AppendLine("    p_BranchCode IN NUMBER,")
                objSB.AppendLine("    p_WorkingDate IN DATE,")
                objSB.AppendLine("    p_TableName  IN VARCHAR,")
                objSB.AppendLine("    p_TOBranchCode  IN NUMBER,")
                objSB.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                objSB.AppendLine(") ")
                objSB.AppendLine(" AS ")
                objSB.AppendLine(" v_strSql varchar(4000);")
                objSB.AppendLine(" v_err_code   NUMBER;")
                objSB.AppendLine(" v_err_msg    VARCHAR2 (200);")
                objSB.AppendLine("")
                objSB.AppendLine("BEGIN ")
                objSB.AppendLine("    BEGIN")

                ' The query is one PL/SQL string literal spread over several AppendLine calls.
                ' After the CR/LF pairs are stripped the pieces join directly, so each fragment
                ' keeps a leading or trailing space to stop neighbouring words merging.
                objSB.AppendLine("        v_strSql := 'SELECT C.AUTO AS AUTO,C.VOUCHERNUMBER,B.ALPHACODE AS MACTYPE,A.ACNO AS MACNO,E.NAME,C.AMOUNT,C.CHEQUENUMBER, ")
                objSB.AppendLine("        D.NAME AS MTYPE, C.PARTICULARS,C.OPERATOR,C.SUPERVISOR,(SELECT ALPHACODE FROM USERS WHERE CODE=C.OPERATOR) as OPR,")
                ' DBMS_ASSERT.SQL_OBJECT_NAME raises an error unless p_TableName names an existing
                ' object, so a bad name goes to the exception handler before any cursor is opened.
                objSB.AppendLine("        (SELECT ALPHACODE FROM USERS WHERE CODE=C.SUPERVISOR) as SUP,C.CURRENCYCODE,c.branchcode FROM ' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) ||  ' C,")
                objSB.AppendLine("        TRANSACTIONTYPE D,ACCOUNTMASTER A ,ACCOUNTTYPE B,ACCOUNTS E ")
                objSB.AppendLine("        WHERE  C.ACNO = A.ACNO AND E.ACTYPE = B.CODE AND A.ACNO = E.ACNO AND B.CURRENCYCODE = E.CURRENCYCODE ")
                ' Account base type must be 2, 3 or 4. The inner condition needs voucher type 1
                ' and a cheque number that is NULL or 0, while voucher type 1029 qualifies
                ' whatever its cheque number or transaction type.
                objSB.AppendLine("        AND (C.VOUCHERTYPE = 1029 OR (D.CODE NOT IN (15,21,26) AND C.VOUCHERTYPE =1 AND ")
                objSB.AppendLine("        (C.CHEQUENUMBER IS NULL OR C.CHEQUENUMBER=0)))    AND B.BASETYPE>1 AND B.BASETYPE<5 AND C.CRDR=4     ")
                ' The tripled quotes put a quoted literal into the built SQL: p_WorkingDate is
                ' formatted as 'dd-MON-yyyy' text and compared with TRNDATE by implicit
                ' conversion. Only TRNDATE values at midnight of that day compare equal.
                objSB.AppendLine("        AND C.TRNDATE=''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' AND C.AUTHORISED=1 AND nvl(C.STATUS,0)=0")
                objSB.AppendLine("        AND C.AUTHORISED = 1 AND nvl(C.STATUS,0) = 0 AND D.CODE=C.TYPE ';")
                ' An upper branch code of 9999 means all branches: the range filter is skipped and
                ' p_BranchCode is ignored. With p_BranchCode 3 and p_TOBranchCode 12 the text '
                ' and c.branchcode between 3 and  12 ' is appended.
                objSB.AppendLine("        if p_TOBranchCode <> 9999 then")
                objSB.AppendLine("            v_strSql := v_strSql || ' and c.branchcode between ' || p_BranchCode ||  ' and  ' || p_TOBranchCode || ' ';")
                objSB.AppendLine("        end if;")
                objSB.AppendLine("        v_strSql := v_strSql || ' ORDER BY c.branchcode,Auto';")
                ' The cursor is opened on the caller's IN OUT variable, so the rows reach the
                ' client through io_CV1 rather than as a returned result set.
                objSB.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                ' Any failure, including a rejected table name, is re-raised with error number
                ' -20000 in place of the original code. Its message is SQLERRM cut to 200
                ' characters.
                objSB.AppendLine("    EXCEPTION WHEN OTHERS THEN")
                objSB.AppendLine("        v_err_code := SQLCODE;")
                objSB.AppendLine("             v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                objSB.AppendLine("             RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                objSB.AppendLine("       END;")
                objSB.AppendLine("END;")

                ' AppendLine adds CR/LF pairs on Windows. Removing them sends the whole script as
                ' one line, which works only because the fragments are separated by spaces.
                ExecuteQuery(objSB.ToString().Replace(vbCrLf, ""), True, 180)
                objSB = Nothing
            Else
                ' CREATE PROCEDURE fails on SQL Server if the name already exists, so the old copy
                ' is dropped first. Drop and create are separate calls, so if the create then
                ' fails no procedure of this name remains.
                If CheckStoredProcedureExists("VSTL_REPEXCPWITHBYLOOSECHEQUE") Then _
                     DropStoredProcedure("VSTL_REPEXCPWITHBYLOOSECHEQUE")

                ' SQL Server counterpart of the Oracle script. OBJECT_ID checks the table name and
                ' RAISERROR at severity 16 jumps to CATCH. The date becomes convert style 101
                ' (mm/dd/yyyy) text, and str(...,4) right-aligns each branch bound in four
                ' characters, so 3 becomes '   3'. @TableName is VARCHAR(25), so longer names are
                ' cut to 25 characters. The procedure returns 1 on success; CATCH re-raises the
                ' original message, severity and state and returns 0.
                Dim strSQL As String = "CREATE PROCEDURE VSTL_REPEXCPWITHBYLOOSECHEQUE " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " @BranchCode SMALLINT, " & vbCrLf & _
                    " @WorkingDate DATETIME, " & vbCrLf & _
                    " @TableName  VARCHAR(25), " & vbCrLf & _
                    " @TOBranchCode	SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON;" & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " IF OBJECT_ID(@TableName) IS NULL RAISERROR('Invalid table name', 16, 1) " & vbCrLf & _
                    " set @strSql ='SELECT C.AUTO AS AUTO,C.VOUCHERNUMBER,B.ALPHACODE AS MACTYPE,A.ACNO AS MACNO,E.NAME,C.AMOUNT,C.CHEQUENUMBER, " & vbCrLf & _
                    " D.NAME AS MTYPE, C.PARTICULARS,C.OPERATOR,C.SUPERVISOR,OPR=(SELECT ALPHACODE FROM USERS WHERE CODE=C.OPERATOR), " & vbCrLf & _
                    " SUP=(SELECT ALPHACODE FROM USERS WHERE CODE=C.SUPERVISOR),C.CURRENCYCODE,c.branchcode FROM ' + @TableName +  ' C, " & vbCrLf & _
                    " TRANSACTIONTYPE D,ACCOUNTMASTER A ,ACCOUNTTYPE B,ACCOUNTS E " & vbCrLf & _
                    " WHERE(C.ACNO = A.ACNO And E.ACTYPE = B.CODE And A.ACNO = E.ACNO And B.CURRENCYCODE = E.CURRENCYCODE) " & vbCrLf & _
                    " AND (C.VOUCHERTYPE = 1029 OR (D.CODE NOT IN (15,21,26) AND C.VOUCHERTYPE =1 AND " & vbCrLf & _
                    " (C.CHEQUENUMBER IS NULL OR C.CHEQUENUMBER=0)))	AND B.BASETYPE>1 AND B.BASETYPE<5 AND C.CRDR=4 	" & vbCrLf & _
                    " AND C.TRNDATE=''' + convert(varchar(10),@WORKINGDATE,101) + ''' AND C.AUTHORISED=1 AND ISNULL(C.STATUS,0)=0 " & vbCrLf & _
                    " AND C.AUTHORISED = 1 AND ISNULL(C.STATUS,0) = 0 AND D.CODE=C.TYPE ' " & vbCrLf & _
                    " if @TOBranchCode <> 9999 " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' ORDER BY c.branchcode,Auto' " & vbCrLf & _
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
                    " @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    " @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    " @ErrorState = ERROR_STATE();" & vbCrLf & _
                    " RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
                ' Every fragment of the SQL Server script already starts with a space, so removing
                ' vbCrLf here does not glue keywords together.
                ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            End If
            ' Success here means only that the outer procedure was created. The SELECT inside it
            ' is a string, so errors in it surface only when the report is run.
            Return True
        Catch ex As Exception
            ' The exception is discarded. Callers get False with no indication whether the check,
            ' the drop or the create failed.
            Return False
        End Try
    End Function

    Public Function CreateTrnPassUnderDiscretionStoredProc() As Boolean
        Try
            ' Stays Nothing when DBType is neither ORACLE nor SQLSERVER. The Replace call below
            ' then throws, and the method returns False without touching the database.
            Dim strSql As String
            ' strDPChkCond is spliced verbatim into the drawing-power subquery right after
            ' l.authorised=0, so it must be empty or begin with a connector such as ' and ...'. On
            ' SQL Server pass an empty string, not NULL, because with CONCAT_NULL_YIELDS_NULL on a
            ' NULL piece makes the whole statement NULL.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' This script uses plain concatenation with no vbCrLf, so the spaces inside each
                ' fragment are the only separators. drawingpower sums limitaccount rows for the
                ' same account with status other than 9 and a stock renewal date that is empty or
                ' after the working date. With no such rows SUM yields NULL.
                strSql = "CREATE OR REPLACE PROCEDURE VSTL_REPEXCPTrnPassUnderDisc ( " & _
                         "P_BranchCode    IN  Number , " & _
                         "    P_WorkingDate   IN  Date , " & _
                         "     P_TableName     IN  VARCHAR2, " & _
                         "    strDPChkCond    IN  VARCHAR2, " & _
                           "    P_TOBranchCode  IN  Number, " & _
                           "    io_CV1 IN OUT SYS_REFCURSOR   " & _
                           ")  AS " & _
                           "    v_strSql     VARCHAR (8000); " & _
                           "    v_err_code  NUMBER; " & _
                           "    v_err_msg   VARCHAR2 (200); " & _
                           "BEGIN " & _
                           "   	BEGIN  " & _
                           " 		v_strSql  :=  'select t.auto,t.vouchernumber,t.acno as tacno, t.crdr,ac.name,t.Currencyamount as Amount, " & _
                           " 	        t.chequenumber, tt.name as trntype, t.particulars, op.alphacode as opr, sp.alphacode as spr,  " & _
                           " 	        m.clearbalance, m.accumulatedint,m.pendingclg, m.draftclg,  " & _
                           " 	        (select sum(L.drawingpower) from limitaccount l where l.acno=t.acno  " & _
                           " 	        and nvl(l.status,0)<>9 and l.authorised=0 ' || strDPChkCond || '  " & _
                           " 	        and (l.stockrenewaldate is null or l.stockrenewaldate>''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || ''')) as drawingpower,  " & _
                           " 	        t.PassingIndicator, pr.descr as descration,at.AlphaCode,t.CurrencyCode ,t.branchcode" & _
                           " 	        from  ' || DBMS_ASSERT.SQL_OBJECT_NAME(P_TableName) || ' t left Outer Join Users Op on t.Operator = op.Code " & _
                           " 	        Right Outer join Users sp  On t.Supervisor = sp.Code " & _
                           " 	        Right Outer Join  transactiontype tt On t.Type = tt.Code , " & _
                           " 	        Accounttype at Left Outer Join  accounts ac On at.code = ac.actype  " & _
                           " 	        and at.CurrencyCode = ac.CurrencyCode " & _
                           " 	        right Outer Join accountmaster m On ac.acno = m.acno  , " & _
                           " 	        trnpassingind p Left Outer Join  passingreason pr  On p.reasoncode = pr.code  " & _
                           " 	        Where m.acno = t.acno and " & _
                           " 	        t.auto = p.auto And t.trndate = p.trndate And t.branchcode = p.branchcode " & _
                           " 	        and p.reasoncode in (1,2,3,4,11,12,13,14,15,21,36) and nvl(t.status,0) =0 " & _
                           " 	        and ac.basetype>1 and ac.basetype<6 and t.crdr >3 and t.crdr <7 " & _
                           " 	        and t.trndate=''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || ''''; " & _
                           " 		IF P_TOBranchCode <> 9999 THEN  " & _
                           " 			v_strSql  :=  v_strSql || ' and t.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & _
                           "		END IF; " & _
                           "		v_strSql  :=  v_strSql || ' ORDER BY t.branchcode,at.AlphaCode,t.auto'; " & _
                           "         OPEN io_CV1 FOR v_strSql; " & _
                           "   EXCEPTION " & _
                           "      WHEN OTHERS " & _
                           "      THEN " & _
                           "         v_err_code := SQLCODE; " & _
                           "         v_err_msg := SUBSTR (SQLERRM, 1, 200); " & _
                           "         RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & _
                           "   END; " & _
                           " END; "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Dropped first because CREATE PROCEDURE fails on an existing name. The existence
                ' check uses the SQL Server spelling, which differs from the Oracle name.
                If CheckStoredProcedureExists("VSTL_REPEXCPTrnPassUnderDiscretion") Then _
                     DropStoredProcedure("VSTL_REPEXCPTrnPassUnderDiscretion")
                ' Mirrors the Oracle script, using OBJECT_ID instead of DBMS_ASSERT and style-101
                ' text for @TrnDate. The closing ''' + ... + '''' ends both the date literal and
                ' the outer string, so the optional branch range and ORDER BY follow a complete
                ' WHERE clause. The fragment ending 't.branchcode  ' carries no vbCrLf and relies
                ' on its trailing spaces.
                strSql = " Create PROCEDURE VSTL_REPEXCPTrnPassUnderDiscretion " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " @BranchCode SMALLINT, " & vbCrLf & _
                    " @TrnDate DATETIME, " & vbCrLf & _
                    " @TableName	VARCHAR(25), " & vbCrLf & _
                    " @strDPChkCond VARCHAR(500), " & vbCrLf & _
                    " @TOBranchCode	SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " IF OBJECT_ID(@TableName) IS NULL RAISERROR('Invalid table name', 16, 1) " & vbCrLf & _
                    " set @strSql  = 'select t.auto,t.vouchernumber,t.acno as tacno, t.crdr,ac.name,t.Currencyamount as Amount, " & vbCrLf & _
                    " t.chequenumber, tt.name as trntype, t.particulars, op.alphacode as opr, sp.alphacode as spr,  " & vbCrLf & _
                    " m.clearbalance, m.accumulatedint,m.pendingclg, m.draftclg,  " & vbCrLf & _
                    " (select sum(L.drawingpower) from limitaccount l where l.acno=t.acno  " & vbCrLf & _
                    " and IsNull(l.status,0)<>9 and l.authorised=0 ' + @strDPChkCond +  '  " & vbCrLf & _
                    " and (l.stockrenewaldate is null or l.stockrenewaldate>''' + convert(varchar(10),@TrnDate,101) + ''')) as drawingpower,  " & vbCrLf & _
                    " t.PassingIndicator, pr.descr as descration,at.AlphaCode,t.CurrencyCode ,t.branchcode  " & _
                    "  " & vbCrLf & _
                    " from  ' + @TableName + ' t left Outer Join Users Op on t.Operator = op.Code  " & vbCrLf & _
                    " Right Outer join Users sp  On t.Supervisor = sp.Code   " & vbCrLf & _
                    " Right Outer Join  transactiontype tt On t.Type = tt.Code , " & vbCrLf & _
                    " Accounttype at Left Outer Join  accounts ac On at.code = ac.actype  " & vbCrLf & _
                    " and at.CurrencyCode = ac.CurrencyCode   " & vbCrLf & _
                    " right Outer Join accountmaster m On ac.acno = m.acno  , " & vbCrLf & _
                    " trnpassingind p Left Outer Join  passingreason pr  On p.reasoncode = pr.code  " & vbCrLf & _
                    " Where m.acno = t.acno and " & vbCrLf & _
                    " t.auto = p.auto And t.trndate = p.trndate And t.branchcode = p.branchcode " & vbCrLf & _
                    " and p.reasoncode in (1,2,3,4,11,12,13,14,15,21,36) and IsNull(t.status,0) =0 " & vbCrLf & _
                    " and ac.basetype>1 and ac.basetype<6 and t.crdr >3 and t.crdr <7 " & vbCrLf & _
                    " and t.trndate=''' + convert(varchar(10),@TrnDate,101) + '''' " & vbCrLf & _
                    " if @TOBranchCode <> 9999 " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' and t.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' ORDER BY t.branchcode,at.AlphaCode,t.auto' " & vbCrLf & _
                    " Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " End " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " Return 1 " & vbCrLf & _
                    " End Try " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " DECLARE @ErrorSeverity INT;  " & vbCrLf & _
                    " DECLARE @ErrorState INT; " & vbCrLf & _
                    " SET NOCOUNT OFF; " & vbCrLf & _
                    " SELECT " & vbCrLf & _
                    " @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    " @ErrorSeverity = ERROR_SEVERITY()," & vbCrLf & _
                    " @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If
            ' One ExecuteQuery call serves both databases. The Replace affects only the SQL Server
            ' script, the only one here that contains vbCrLf.
            ExecuteQuery(strSql.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any exception, including the NullReferenceException from an unsupported DBType, is
            ' discarded and reported as False.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Installs the charges-leakage report. It covers trnincomelekage rows with isincomelekage=1
    ''' for one date, joined to the charge description, the debited account and its type, and the
    ''' matching authorised row of the named table with status NULL or 0. The Oracle name is
    ''' VSTL_REPEXCPChargesLeakageInfo; the SQL Server name is
    ''' VSTL_REPEXCPChargesLeakageInforMation.
    ''' </summary>
    Public Function CreateChgLeakageInfoStoredProc() As Boolean
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                Dim objSB As New System.Text.StringBuilder
                objSB.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPChargesLeakageInfo")
                objSB.AppendLine("(")
                objSB.AppendLine("    p_BranchCode IN NUMBER,")
                objSB.AppendLine("    p_TrnDate    IN DATE,")
                objSB.AppendLine("    p_TableName    IN VARCHAR,")
                objSB.AppendLine("    p_ShowSecondDate    IN NUMBER,")
                objSB.AppendLine("    p_ByteReportType    IN NUMBER,")
                objSB.AppendLine("    p_TOBranchCode    IN NUMBER,")
                objSB.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                objSB.AppendLine(") ")
                objSB.AppendLine("AS ")
                objSB.AppendLine("    v_strSql varchar(4000);")
                objSB.AppendLine("    v_err_code   NUMBER;")
                objSB.AppendLine("       v_err_msg    VARCHAR2 (200);")
                objSB.AppendLine("BEGIN ")
                objSB.AppendLine("    BEGIN")

                ' The column list is left open without FROM so that an otrndate column can be
                ' added before the FROM clause is appended.
                objSB.AppendLine("        v_strSql := ' select a.trndate,a.branchcode,b.description as Charge_Adrv, c.acno, ")
                objSB.AppendLine("                c.name as benificiary,d.amount,a.orgcommcharges as orgcommcharges,")
                objSB.AppendLine("                a.modifiedcommcharges,u1.alphacode as opr, u2.alphacode as spr,")
                objSB.AppendLine("                at.AlphaCode,d.CurrencyCode ';")

                ' otrndate depends on both flags. ShowSecondDate 1 with ByteReportType 1 adds the
                ' RegionDateMst lookup; ShowSecondDate 0 with ByteReportType 1 adds a NULL
                ' placeholder. ByteReportType 2, or a ShowSecondDate other than 0 or 1, adds no
                ' column, so readers must not assume the result has 13 columns rather than 12.
                objSB.AppendLine("        if p_ShowSecondDate = 1 then")
                objSB.AppendLine("            If p_ByteReportType <> 2 then")
                ' This is a scalar subquery, so RegionDateMst must hold at most one row per
                ' EnglishDate. Otherwise the report fails at run time.
                objSB.AppendLine("                 v_strSql := v_strSql || ' , (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate ';")
                objSB.AppendLine("            End if;")
                objSB.AppendLine("        End if;")

                ' The NULL placeholder keeps the same 13-column shape as the lookup case when no
                ' second date is shown.
                objSB.AppendLine("        if p_ShowSecondDate = 0 then")
                objSB.AppendLine("            If p_ByteReportType <> 2 then")
                objSB.AppendLine("                v_strSql := v_strSql || ', Null as otrndate ';")
                objSB.AppendLine("            End if;")
                objSB.AppendLine("        End if;")

                ' The named table is joined as d by matching trndate, dailyauto to auto, and
                ' placno to acno. Operator and supervisor are inner joins to users, so rows whose
                ' codes are missing there drop out.
                objSB.AppendLine("        v_strSql := v_strSql || ' from trnincomelekage a, chargesmaster b,accounts c,' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) ||  ' d,")
                objSB.AppendLine("                users u1, users u2,AccountType at Where a.commchargesno = b.chargesno ")
                objSB.AppendLine("                And at.code = c.Actype and a.dracno = c.acno and  at.CurrencyCode = c.CurrencyCode")
                objSB.AppendLine("                and a.trndate = d.trndate and a.dailyauto = d.auto  and d.operator = u1.code and ")
                objSB.AppendLine("                d.supervisor = u2.code and nvl(d.status,0) =0 and d.authorised =1 and a.isincomelekage=1 and  d.acno=a.placno and")
                ' The date literal is closed and followed by a space so the branch filter or ORDER
                ' BY can be appended directly.
                objSB.AppendLine("                a.trndate=''' || to_char(p_trndate,'dd-MON-yyyy') || ''' ';")

                objSB.AppendLine("    ")
                ' As in the other reports, an upper bound of 9999 drops the range and ignores
                ' p_BranchCode. Here the filter is on a.branchcode, the leakage row's branch.
                objSB.AppendLine("        if p_TOBranchCode <> 9999 then")
                objSB.AppendLine("            v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';")
                objSB.AppendLine("        end if;")
                ' Unlike the other two reports, rows are ordered only by branch code, so their
                ' order within one branch is left to the database.
                objSB.AppendLine("        v_strSql := v_strSql || ' Order by a.branchcode ';")
                objSB.AppendLine("    OPEN io_CV1 FOR v_strsql;")
                ' Failures are re-raised as -20000 with the first 200 characters of SQLERRM, the
                ' same convention as the other Oracle procedures.
                objSB.AppendLine("    EXCEPTION")
                objSB.AppendLine("    WHEN OTHERS")
                objSB.AppendLine("    THEN")
                objSB.AppendLine("    v_err_code := SQLCODE;")
                objSB.AppendLine("    v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                objSB.AppendLine("    RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                objSB.AppendLine("    END;")
                objSB.AppendLine("END; ")

                ExecuteQuery(objSB.ToString().Replace(vbCrLf, ""), True, 180)
                objSB = Nothing
            Else
                ' The existence check and drop must use this SQL Server spelling, which differs
                ' from the Oracle procedure name.
                If CheckStoredProcedureExists("VSTL_REPEXCPChargesLeakageInforMation") Then _
                     DropStoredProcedure("VSTL_REPEXCPChargesLeakageInforMation")

                ' SQL Server version, where nested IF blocks on the SMALLINT flags make the same
                ' otrndate choice. The RegionDateMst fragment spans a vbCrLf that is removed
                ' before sending, and the next fragment starts with a space so the words stay
                ' apart. Branch bounds go through str(...,4). CATCH re-raises the original error
                ' and returns 0; success returns 1.
                Dim strSQL As String = " CREATE PROCEDURE VSTL_REPEXCPChargesLeakageInforMation " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " @BranchCode SMALLINT," & vbCrLf & _
                    " @TrnDate	DATETIME, " & vbCrLf & _
                    " @TableName	VARCHAR(25), " & vbCrLf & _
                    " @ShowSecondDate	SMALLINT, " & vbCrLf & _
                    " @ByteReportType	SMALLINT, " & vbCrLf & _
                    " @TOBranchCode	SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " IF OBJECT_ID(@TableName) IS NULL RAISERROR('Invalid table name', 16, 1) " & vbCrLf & _
                    " set @strSql = ' select a.trndate,a.branchcode,b.description as Charge_Adrv, c.acno,  " & vbCrLf & _
                    " c.name as benificiary,d.amount,a.orgcommcharges as orgcommcharges, " & vbCrLf & _
                    " a.modifiedcommcharges,u1.alphacode as opr, u2.alphacode as spr, " & vbCrLf & _
                    " at.AlphaCode, d.CurrencyCode ' " & vbCrLf & _
                    " if @ShowSecondDate = 1  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " If @ByteReportType <> 2  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' , (Select Regiondate From RegionDateMst " & vbCrLf & _
                    " where EnglishDate = a.trndate ) as otrndate ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " End " & vbCrLf & _
                    " if @ShowSecondDate = 0  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " If @ByteReportType <> 2  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ', Null as otrndate ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' from trnincomelekage a, chargesmaster b,accounts c,' + @TableName +  ' d, " & vbCrLf & _
                    " users u1, users u2,AccountType at Where a.commchargesno = b.chargesno " & vbCrLf & _
                    " And at.code = c.Actype and a.dracno = c.acno and  at.CurrencyCode = c.CurrencyCode " & vbCrLf & _
                    " and a.trndate = d.trndate and a.dailyauto = d.auto  and d.operator = u1.code and  " & vbCrLf & _
                    " d.supervisor = u2.code and IsNull(d.status,0) =0 and d.authorised =1 and a.isincomelekage=1 and  d.acno=a.placno and " & vbCrLf & _
                    " a.trndate=''' + convert(varchar(10),@TrnDate,101) + ''' ' " & vbCrLf & _
                    " if @TOBranchCode <> 9999  " & vbCrLf & _
                    " Begin " & vbCrLf & _
                    " set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " End " & vbCrLf & _
                    " set @strSql = @strSql + ' Order by a.branchcode ' " & vbCrLf & _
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
                    " SELECT " & vbCrLf & _
                    " @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    " @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    " @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf

                ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
