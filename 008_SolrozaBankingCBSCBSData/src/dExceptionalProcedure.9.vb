' Generates four exception-report stored procedures and installs them: minimum balance breaches,
' missing signatures or photos, second or joint name changes, and insurance slab listings. Each is
' written as an Oracle CREATE OR REPLACE or a SQL Server CREATE, chosen by the inherited DBType.
' Every method builds the whole procedure text as one VB string, strips the CRLF separators and
' sends it through ExecuteQuery. On SQL Server, any procedure of the same name is first removed
' through CheckStoredProcedureExists and DropStoredProcedure. Inside the database, each procedure
' assembles a dynamic query and adds a branch range only when the upper branch code is not 9999.
' Apart from reading DBType, only the signature/photo method touches shared state
' (blnUseSignServer), so the methods do not depend on each other's call order.
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dExceptionalProcedure
    Inherits DataCommon

#Region "CreateMinBalNotMntSecStoredProc"
    ''' <summary>
    ''' Installs VSTL_REPEXCPMINBALNOTMANTNTWDT, which lists accounts whose closing balance in
    ''' balances on the working date is below the withballimit of their accountmaster row, with
    ''' account type alpha code and currency. Returns True once ExecuteQuery completes. Any
    ''' exception, including one raised while dropping the old SQL Server procedure, is caught and
    ''' reported only as False.
    ''' </summary>
    Function CreateMinBalNotMntSecStoredProc() As Boolean
        Try
            Dim SQL As String

            ' Oracle path: CREATE OR REPLACE overwrites an existing procedure in place, so no
            ' existence check or drop is needed. Rows come back through the io_CV1 SYS_REFCURSOR
            ' rather than a result set.
            If Me.DBType = DataBaseTypeEnum.Oracle Then

                ' This Oracle text uses no vbCrLf, so fragments rely on their own spaces and tabs
                ' to keep keywords apart. The working date is spliced in as a DD-MON-YYYY literal.
                ' p_CondParam is appended right after the balance comparison, so it must continue
                ' the WHERE clause or be empty; Oracle treats '' as NULL, and NULL concatenation
                ' adds nothing. With p_BranchCode 12 and p_TOBranchCode 40 the text gains " and
                ' a.branchcode between 12 and 40", while 9999 leaves every branch in. v_strSql
                ' holds 2000 characters; longer text raises an error that the handler re-raises as
                ' -20000 with SQLERRM cut to 200 characters.
                SQL = " Create Or Replace PROCEDURE VSTL_REPEXCPMINBALNOTMANTNTWDT  (  " & _
                vbTab & vbTab & "p_WorkingDate IN DATE,  " & _
                vbTab & vbTab & "p_CondParam IN VARCHAR,        p_BranchCode IN NUMBER,          p_TOBranchCode IN NUMBER, " & _
                " io_CV1 IN OUT SYS_REFCURSOR  " & vbTab & ")  AS   v_strSql varchar(2000);  v_err_msg    VARCHAR2 (200);  v_err_code   NUMBER;  BEGIN " & _
                " " & vbTab & "BEGIN " & _
                " " & vbTab & vbTab & vbTab & vbTab & "v_strSql := ' select a.branchcode,a.Customernumber,a.acno,a.name as PartyName,b.withballimit " & _
                " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "as MinBal,  c.closingbalance as balance,d.AlphaCode,d.CurrencyCode " & _
                " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "from accounts a,accountmaster b,(select branchcode,acno,trndate,closingbalance from balances z   " & _
                " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "where trndate =''' || to_char(p_WorkingDate,'DD-MON-YYYY') || ''' and z.acno =acno and z.branchcode =branchcode) c, " & _
                " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "accounttype d  Where a.acno = b.acno And  a.actype = d.Code  And a.branchcode = b.branchcode and d.CurrencyCode = a.CurrencyCode   and a.branchcode =c.branchcode  " & _
                " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "and a.acno =c.acno  and closingbalance < b.withballimit  ' || p_CondParam || ''; " & _
                " " & vbTab & vbTab & vbTab & vbTab & "IF p_TOBranchCode <> 9999 THEN                    v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and   ' || p_TOBranchCode || ' ';                END IF;            v_strSql := v_strSql || ' ORDER BY a.branchcode,a.acno';            open io_CV1 For v_strSql; " & _
                " " & vbTab & "END;  EXCEPTION " & _
                " " & vbTab & vbTab & "WHEN OTHERS " & _
                " " & vbTab & "         THEN " & _
                " " & vbTab & "            v_err_code := SQLCODE;                v_err_msg := SUBSTR (SQLERRM, 1, 200);                RAISE_APPLICATION_ERROR (-20000, v_err_msg);  END;  "
            Else
                ' T-SQL CREATE PROCEDURE fails when the name is already taken, so the old
                ' procedure is dropped first. If the create below then fails, no procedure of this
                ' name is left and the method returns False.
                If CheckStoredProcedureExists("VSTL_REPEXCPMINBALNOTMANTNTWDT") Then
                    DropStoredProcedure("VSTL_REPEXCPMINBALNOTMANTNTWDT")
                End If
                ' The T-SQL builds @strSql (nvarchar 4000) and runs it with SP_ExecuteSQL. Convert
                ' style 101 renders @WorkingDate as mm/dd/yyyy text. @CondParam (up to 500
                ' characters) is appended raw. str(@BranchCode,4) right-aligns the number in four
                ' characters, so 12 becomes "  12". Under the default CONCAT_NULL_YIELDS_NULL
                ' setting a NULL @CondParam turns the whole statement NULL, so an empty string is
                ' the way to add no condition. SET NOCOUNT ON suppresses row-count messages. On
                ' error, CATCH re-raises the original message, severity and state and returns 0
                ' instead of 1.
                SQL = " Create PROCEDURE [dbo].[VSTL_REPEXCPMINBALNOTMANTNTWDT] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " " & vbTab & vbTab & "@WorkingDate datetime, " & vbCrLf & _
                    " " & vbTab & vbTab & "@CondParam Varchar(500), " & vbCrLf & _
                    "         @BranchCode" & vbTab & "smallint,   " & vbCrLf & _
                    "         @TOBranchCode" & vbTab & "smallint " & vbCrLf & _
                    " " & vbTab & ") " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " " & vbTab & "BEGIN " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "set @strSql=' select a.branchcode,a.Customernumber,a.acno,a.name as PartyName,b.withballimit  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "as MinBal,  c.closingbalance as balance,d.AlphaCode,d.CurrencyCode  from accounts a, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "accountmaster b,(select branchcode,acno,trndate,closingbalance from balances z   " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "where trndate =''' + convert(varchar(10),@WorkingDate,101) + '''  and z.acno =acno and z.branchcode =branchcode) c, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "accounttype d  Where a.acno = b.acno And  a.actype = d.Code  And a.branchcode =  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "b.branchcode and d.CurrencyCode = a.CurrencyCode   and a.branchcode =c.branchcode  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "and a.acno =c.acno  and closingbalance < b.withballimit  ' + @CondParam + '' " & vbCrLf & _
                    "        if @TOBranchCode <> 9999  " & vbCrLf & _
                    "         Begin " & vbCrLf & _
                    "           set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    "         end " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + ' ORDER BY a.branchcode,a.acno' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " " & vbTab & vbTab & "END " & vbCrLf & _
                    " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                    " " & vbTab & "Return 1 " & vbCrLf & _
                    " END TRY " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorState INT; " & vbCrLf & _
                    " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                    " " & vbTab & "SELECT  " & vbCrLf & _
                    "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " " & vbTab & "RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " " & vbTab & "Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf

            End If
            ' Removing CRLFs joins every fragment onto one line, which is why each fragment
            ' carries its own leading or trailing blank. A fragment added without one would fuse
            ' with its neighbour, and a -- comment would swallow everything after it.
            ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Failure is signalled only by False and the exception detail is dropped, unlike
            ' CreateSigPhotoNotRecvStoredProc, which throws.
            Return False
        End Try
    End Function

#End Region

#Region "UserDefineMsgStoredProc"
    ''' <summary>
    ''' Installs the report of accounts and customers opened on a given date that still lack a photo
    ''' or a signature, built in a caller-named work table. It is the only method here that throws
    ''' on failure instead of returning False, and the only one that changes blnUseSignServer.
    ''' </summary>
    Function CreateSigPhotoNotRecvStoredProc() As Boolean
        Try
            ' Set for the whole method and cleared in the Finally block, so it is back at 0
            ' whether creation succeeds or throws.
            blnUseSignServer = 1
            Dim SQL As String
            ' The Oracle procedure is named VSTL_REPEXCPSignPhotoNotRecvd and takes p_WorkingDate
            ' plus a cursor. The SQL Server one is VSTL_REPEXCPSignaturesPhotoNotRecevied and
            ' takes @TrnDate. Callers must use the name and parameters that match DBType.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' Inside the procedure, the work table named by P_TemTable is created first. It
                ' holds accounts opened that day plus customers opened that day with no account,
                ' with photo and sign both starting at 0. In the customer half, acno is cast to 0
                ' and names to NVARCHAR2 so both halves of the UNION line up. Next, four updates
                ' raise the flags, and the cursor returns rows where either flag is still 0. Rows
                ' with status 9 are excluded; NVL makes a NULL status count as 0. CREATE TABLE AS
                ' fails if the table already exists, so each call needs a name not in use.
                SQL = " Create Or Replace Procedure VSTL_REPEXCPSignPhotoNotRecvd " & vbCrLf & _
                " ( " & vbCrLf & _
                "     P_TemTable IN VARCHAR, " & vbCrLf & _
                "     p_WorkingDate IN DATE, " & vbCrLf & _
                "     p_branchcode IN NUMBER, " & vbCrLf & _
                "     p_tobranchcode IN NUMBER, " & vbCrLf & _
                "     io_CV1 IN OUT SYS_REFCURSOR " & vbCrLf & _
                " ) " & vbCrLf & _
                " AS " & vbCrLf & _
                " v_strSql varchar(4000); " & vbCrLf & _
                " v_err_code   NUMBER; " & vbCrLf & _
                " v_err_msg    VARCHAR2 (200); " & vbCrLf & _
                " BEGIN  " & vbCrLf & _
                "     BEGIN " & vbCrLf & _
                "             v_strSql  := ' Create Table ' || DBMS_ASSERT.QUALIFIED_SQL_NAME(P_TemTable) || ' as select a.customernumber,a.acno,cast(a.name as nvarchar2(200)) as Name,0 as Photo,0 as sign,u1.alphacode as opr,  " & vbCrLf & _
                "                          u2.alphacode as spr  from accounts a,users u1,users u2   " & vbCrLf & _
                "                           where a.openingdate=''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' and a.operator=u1.code   " & vbCrLf & _
                "                           and a.supervisor=u2.code and NVL(a.status,0)<>9'; " & vbCrLf & _
                "                 IF p_TOBranchCode <> 9999 THEN    " & vbCrLf & _
                "                      v_strSql  := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';  " & vbCrLf & _
                "                 END IF; " & vbCrLf & _
                "                             " & vbCrLf & _
                "           v_strSql  := v_strSql || ' Union   " & vbCrLf & _
                "                           select c.code as customernumber,cast(0 as Number(15,0)) as acno,cast(c.name as nvarchar2(300)) as Name,0 as Photo,0 as sign,u1.alphacode as opr, " & vbCrLf & _
                "                           u2.alphacode as spr from customer c,users u1,users u2 where c.opendate =''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''   " & vbCrLf & _
                "                           and c.operator=u1.code and c.supervisor=u2.code and NVL(c.status,0)<>9 and c.code   " & vbCrLf & _
                "                           not in (select customernumber from accounts where customernumber=c.code) '; " & vbCrLf & _
                "                 IF p_TOBranchCode <> 9999 THEN    " & vbCrLf & _
                "                      v_strSql  := v_strSql || ' and c.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';  " & vbCrLf & _
                "                 END IF; " & vbCrLf & _
                "                 EXECUTE IMMEDIATE  (v_strSql); " & vbCrLf & _
                "                 v_strSql  := ' update ' || P_TemTable || ' set photo=1 where CustomerNumber in  " & vbCrLf & _
                "                          (select t1.CustomerNumber from ' || P_TemTable || ' t1,customer c,  " & vbCrLf & _
                "                          customersignatures cu Where t1.CustomerNumber = c.Code And c.Code = cu.custno    " & vbCrLf & _
                "                          and c.basetype in (1,2) and cu.photo is not null )'; "

                ' Continues the same procedure text; the vbCrLf joining the halves is removed by
                ' the Replace before execution. Customers of basetype 1 or 2 are matched to
                ' customersignatures by customer number. Basetype 3 or 4 are matched to signatures
                ' by account number through accounts. A non-null photo or sign column there sets
                ' the matching flag to 1. The handler covers the inner block and re-raises any
                ' error as -20000.
                SQL = SQL + vbCrLf & _
                "                 EXECUTE IMMEDIATE  (v_strSql);                           " & vbCrLf & _
                "                 v_strSql  := ' update ' || P_TemTable || ' set sign=1 where CustomerNumber in " & vbCrLf & _
                "                          (select t1.CustomerNumber from ' || P_TemTable || ' t1,customer c,  " & vbCrLf & _
                "                          customersignatures cu Where t1.CustomerNumber = c.Code And c.Code = cu.custno   " & vbCrLf & _
                "                          and c.basetype in (1,2) and cu.sign is not null ) '; " & vbCrLf & _
                "                 EXECUTE IMMEDIATE  (v_strSql);     " & vbCrLf & _
                "                 v_strSql  := ' update ' || P_TemTable || ' set photo=1 where acno in " & vbCrLf & _
                "                           (select t1.acno from ' || P_TemTable || '  t1,customer c, " & vbCrLf & _
                "                           signatures cu,accounts a Where t1.acno= cu.acno and  " & vbCrLf & _
                "                           a.acno=t1.acno and a.customernumber=c.code   " & vbCrLf & _
                "                           and c.basetype in (3,4) and cu.photo is not null ) '; " & vbCrLf & _
                "                 EXECUTE IMMEDIATE  (v_strSql);       " & vbCrLf & _
                "                 v_strSql  := ' update ' || P_TemTable || ' set sign=1 where acno in " & vbCrLf & _
                "                          (select t1.acno from ' || P_TemTable || ' t1,customer c, " & vbCrLf & _
                "                          signatures cu,accounts a  Where t1.acno= cu.acno  " & vbCrLf & _
                "                          and a.acno=t1.acno and a.customernumber=c.code   " & vbCrLf & _
                "                          and c.basetype in (3,4) and cu.sign is not null ) '; " & vbCrLf & _
                "                 EXECUTE IMMEDIATE  (v_strSql);   " & vbCrLf & _
                "                 v_strSql  := '  select * from ' || P_TemTable || ' where photo=0 or sign=0 ' ; " & vbCrLf & _
                "           OPEN io_CV1 FOR v_strsql; " & vbCrLf & _
                "    EXCEPTION " & vbCrLf & _
                "       WHEN OTHERS " & vbCrLf & _
                "       THEN " & vbCrLf & _
                "          v_err_code := SQLCODE; " & vbCrLf & _
                "          v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & vbCrLf & _
                "          RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
                "    END; " & vbCrLf & _
                " END; "

            Else
                ' As with the other SQL Server paths, an existing procedure of this name is
                ' dropped before the CREATE runs.
                If CheckStoredProcedureExists("VSTL_REPEXCPSignaturesPhotoNotRecevied") Then
                    DropStoredProcedure("VSTL_REPEXCPSignaturesPhotoNotRecevied")
                End If
                ' @TableName is rebuilt from PARSENAME parts wrapped in QUOTENAME. "dbo.TmpSig"
                ' gives "[dbo].[TmpSig]", and "db..TmpSig" gives "[db]..[TmpSig]" because the CASE
                ' puts a lone dot where the schema part is missing. A name with more than four
                ' parts makes PARSENAME return NULL, so the concatenation becomes NULL and
                ' RAISERROR at severity 16 sends control to CATCH. The work table is created by
                ' SELECT INTO, which fails if a table of that name already exists.
                SQL = " Create PROCEDURE [dbo].[VSTL_REPEXCPSignaturesPhotoNotRecevied] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " " & vbTab & "@TemTable" & vbTab & "varchar(100), " & vbCrLf & _
                    " " & vbTab & "@TrnDate" & vbTab & "Datetime, " & vbCrLf & _
                    "     @BranchCode" & vbTab & "smallint,   " & vbCrLf & _
                    "     @TOBranchCode" & vbTab & "smallint     " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " Declare @TableName nvarchar(800) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " " & vbTab & "BEGIN " & vbCrLf & _
                    " " & vbTab & vbTab & "set @TableName = ISNULL(QUOTENAME(PARSENAME(@TemTable,3)) + '.', '') + ISNULL(QUOTENAME(PARSENAME(@TemTable,2)) + '.', CASE WHEN PARSENAME(@TemTable,3) IS NULL THEN '' ELSE '.' END) + QUOTENAME(PARSENAME(@TemTable,1)) " & vbCrLf & _
                    " " & vbTab & vbTab & "if @TableName is null RAISERROR('Invalid table name %s', 16, 1, @TemTable) " & vbCrLf & _
                    " " & vbTab & vbTab & "set @strSql  = ' select a.customernumber,a.acno,a.name,0 as Photo,0 as sign,u1.alphacode as opr, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "u2.alphacode as spr Into ' + @TableName + ' from accounts a,users u1,users u2  " & vbCrLf & _
                    " " & vbTab & "         where a.openingdate=''' + convert(varchar(10),@TrnDate,101) + ''' and a.operator=u1.code  " & vbCrLf & _
                    " " & vbTab & "         and a.supervisor=u2.code and IsNull(a.status,0)<>9 ' " & vbCrLf & _
                    "    if @TOBranchCode <> 9999   " & vbCrLf & _
                    "     Begin " & vbCrLf & _
                    "         set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    "     end " & vbCrLf & _
                    " " & vbTab & "         set @strSql = @strSql + ' Union  " & vbCrLf & _
                    " " & vbTab & "         select c.code as customernumber,0 as acno,C.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr  " & vbCrLf & _
                    " " & vbTab & "         from customer c,users u1,users u2 where c.opendate =''' + convert(varchar(10),@TrnDate,101) + '''  " & vbCrLf & _
                    " " & vbTab & "         and c.operator=u1.code and c.supervisor=u2.code and IsNull(c.status,0)<>9 and c.code  " & vbCrLf & _
                    " " & vbTab & "         not in (select customernumber from accounts where customernumber=c.code) ' " & vbCrLf & _
                    "    if @TOBranchCode <> 9999   " & vbCrLf & _
                    "     Begin " & vbCrLf & _
                    "         set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    "     end " & vbCrLf

                ' Continues the T-SQL text. Each flag update runs as its own SP_ExecuteSQL call
                ' against @TableName, using UPDATE ... FROM joins: customer-level for basetype 1
                ' or 2 and account-level for basetype 3 or 4. The final SELECT returns rows still
                ' lacking a photo or a signature as the procedure's result set. Nothing in the
                ' procedure drops the work table.
                SQL = SQL + " " & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "set @strSql  = 'update ' + @TableName + ' set photo=1 from ' + @TableName + ' t1,customer c, " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "customersignatures cu Where t1.CustomerNumber = c.Code And c.Code = cu.custno   " & vbCrLf & _
                         " " & vbTab & "        and c.basetype in (1,2) and cu.photo is not null  '  " & vbCrLf & _
                         " " & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql                          " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "set @strSql  = ' update ' + @TableName + ' set sign=1 from ' + @TableName + ' t1,customer c, " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "customersignatures cu Where t1.CustomerNumber = c.Code And c.Code = cu.custno  " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "and c.basetype in (1,2) and cu.sign is not null ' " & vbCrLf & _
                         " " & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql    " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "set @strSql  = ' update ' + @TableName + ' set photo=1 from ' + @TableName + ' " & vbCrLf & _
                         " " & vbTab & "         t1,customer c,signatures cu,accounts a Where t1.acno= cu.acno and " & vbCrLf & _
                         " " & vbTab & "         a.acno=t1.acno and a.customernumber=c.code  " & vbCrLf & _
                         " " & vbTab & "         and c.basetype in (3,4) and cu.photo is not null  '" & vbTab & " " & vbCrLf & _
                         " " & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql  " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "set @strSql  =  ' update ' + @TableName + ' set sign=1 from ' + @TableName + ' t1,customer c, " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "signatures cu,accounts a  Where t1.acno= cu.acno and a.acno=t1.acno and  " & vbCrLf & _
                         " " & vbTab & vbTab & vbTab & "a.customernumber=c.code  and c.basetype in (3,4) and cu.sign is not null '            " & vbCrLf & _
                         " " & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql  " & vbCrLf & _
                         " " & vbTab & vbTab & "set @strSql = ' select * from ' + @TableName + ' where photo=0 or sign=0 '  " & vbCrLf & _
                         " " & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql  " & vbCrLf & _
                         " " & vbTab & "END " & vbCrLf & _
                         " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                         " " & vbTab & "Return 1 " & vbCrLf & _
                         " END TRY " & vbCrLf & _
                         " BEGIN CATCH " & vbCrLf & _
                         " " & vbTab & "DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                         " " & vbTab & "DECLARE @ErrorSeverity INT; " & vbCrLf & _
                         " " & vbTab & "DECLARE @ErrorState INT; " & vbCrLf & _
                         " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                         " " & vbTab & "SELECT  " & vbCrLf & _
                         "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                         "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                         "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                         " " & vbTab & "RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                         " " & vbTab & "Return 0 " & vbCrLf & _
                         " END CATCH " & vbCrLf

            End If

            ' The CRLF separators in both branches of this method are stripped the same way before
            ' the text is sent.
            ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' The failure is passed through LANVOVEXError with this method's name and
            ' "DataCommon", and the result is thrown, so callers see an exception rather than
            ' False.
            Throw LANVOVEXError(ex, "CreateSigPhotoNotRecvStoredProc", "DataCommon", True)
        Finally
            ' Runs after both the successful return and the throw.
            blnUseSignServer = 0
        End Try
    End Function
#End Region

#Region "CreateSecJointNameAdded"
    ''' <summary>
    ''' Installs the report of second or joint name changes recorded in changehistory on the working
    ''' date. It covers only accounts that are not yet authorised (authorised = 0) and not in status
    ''' 9. Errors are caught and returned as False.
    ''' </summary>
    Function CreateSecJointNameAddStoredProc() As Boolean
        Try
            Dim SQL As String
            ' The Oracle procedure is VSTL_REPEXCPSecOrJointNameAdd with P_WorkingDate; the SQL
            ' Server one is VSTL_REPEXCPSecondOrJointNameAdded with @TrnDate. Both take branch
            ' code, date and upper branch code in that order.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' The query is a UNION ALL of two halves over changehistory, joined to
                ' tableandfieldnames, accounts, users and accounttype. The first half takes rows
                ' with tablecode 5 and fieldcode 53 and reports their old and new descriptions.
                ' The second takes rows with tablecode 230 and fieldcode 7 and reports the
                ' jointnames name as the new value, with a NULL old value. Each half gets its own
                ' branch filter and corrdate test, appended before the next half starts, because
                ' the WHERE clauses are built piece by piece. The closing ORDER BY sorts the
                ' combined rows by branch and corrdate.
                SQL = " Create or Replace Procedure VSTL_REPEXCPSecOrJointNameAdd " & vbCrLf & _
                      " ( " & vbCrLf & _
                      "     P_BranchCode                 IN          Number , " & vbCrLf & _
                      "     P_WorkingDate                IN          Date , " & vbCrLf & _
                      "     P_TOBranchCode               IN          Number, " & vbCrLf & _
                      "     io_CV1 IN OUT SYS_REFCURSOR  " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " AS " & vbCrLf & _
                      "     v_strSql                     VARCHAR (8000); " & vbCrLf & _
                      "     v_err_code   NUMBER; " & vbCrLf & _
                      "     v_err_msg    VARCHAR2 (200); " & vbCrLf & _
                      " BEGIN    " & vbCrLf & _
                      "     BEGIN   " & vbCrLf & _
                      "             v_strSql  :=  ' select a.tablename, a.fieldname, b.branchcode, d.acno as customernumber,  " & vbCrLf & _
                      "                  b.acno, b.depositnumber, b.olddesc as oldvalue, b.NewDesc as NewValue, opr.alphacode opr,   " & vbCrLf & _
                      "                  spr.alphacode spr,b.corrdate,d.name as partyname,At.Alphacode as alphacode,d.currencycode as currencyCode   " & vbCrLf & _
                      "                  from tableandfieldnames a, changehistory b, accountmaster c, accounts d, users opr, users spr,  " & vbCrLf & _
                      "                  accounttype At Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and b.acno = c.acno   " & vbCrLf & _
                      "                  and b.acno =d.acno and b.operator = opr.code  and b.supervisor = spr.code and NVL(d.status,0)<>9   " & vbCrLf & _
                      "                  and d.authorised =0 and b.tablecode = 5 and b.fieldcode = 53 ';  " & vbCrLf & _
                      "             IF P_TOBranchCode <> 9999 THEN     " & vbCrLf & _
                      "                 v_strSql  :=  v_strSql || ' and b.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & vbCrLf & _
                      "             END IF;   " & vbCrLf & _
                      "             v_strSql  :=  v_strSql || 'and b.corrdate =''' || TO_CHAR(P_WorkingDate, 'dd-MON-yyyy') || ''' " & vbCrLf & _
                      "                   and b.acno =d.acno and d.actype=at.code and d.currencycode=at.currencycode   " & vbCrLf & _
                      "                   union all  select Distinct a.tablename, a.fieldname, b.branchcode, d.acno as customernumber,  b.acno, b.depositnumber,   " & vbCrLf & _
                      "                   Null as oldvalue, j.name as NewValue, opr.alphacode opr, spr.alphacode spr,b.corrdate,d.name as partyname,  " & vbCrLf & _
                      "                   At.Alphacode as alphacode,d.currencycode as currencyCode from tableandfieldnames a, changehistory b,   " & vbCrLf & _
                      "                   accountmaster c, accounts d, users opr, users spr , jointnames j,accounttype At    " & vbCrLf & _
                      "                   Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and b.acno = c.acno   " & vbCrLf & _
                      "                   and b.acno =d.acno and b.operator = opr.code  and b.supervisor = spr.code and NVL(d.status,0)<>9  " & vbCrLf & _
                      "                   and d.authorised =0 and b.tablecode = 230 and b.fieldcode = 7 ' ; " & vbCrLf & _
                      "              " & vbCrLf & _
                      "             IF P_TOBranchCode <> 9999 THEN   " & vbCrLf & _
                      "                 v_strSql  :=  v_strSql || ' and b.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' ';  " & vbCrLf & _
                      "             END IF; " & vbCrLf & _
                      "             v_strSql  :=  v_strSql || 'and b.corrdate =''' || TO_CHAR(P_WorkingDate, 'dd-MON-yyyy') || '''  " & vbCrLf & _
                      "                   and b.acno =d.acno and j.acno = b.acno and d.actype=at.code and d.currencycode=at.currencycode order by branchcode,corrdate ';      " & vbCrLf & _
                      "          " & vbCrLf & _
                      "         OPEN io_CV1 FOR v_strSql; " & vbCrLf & _
                      "    EXCEPTION " & vbCrLf & _
                      "       WHEN OTHERS " & vbCrLf & _
                      "       THEN " & vbCrLf & _
                      "          v_err_code := SQLCODE; " & vbCrLf & _
                      "          v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
                      "          RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
                      "    END; " & vbCrLf & _
                      " END; "

            Else
                ' Dropped first, because T-SQL CREATE PROCEDURE cannot replace an existing
                ' procedure.
                If CheckStoredProcedureExists("VSTL_REPEXCPSecondOrJointNameAdded") Then
                    DropStoredProcedure("VSTL_REPEXCPSecondOrJointNameAdded")
                End If
                ' Same two-part query in T-SQL. Convert style 101 writes the date as mm/dd/yyyy,
                ' and str(...,4) pads branch codes to four characters. Each date clause begins
                ' with "and" straight after the previous literal. It stays separate only because
                ' the preceding literal or the branch filter ends in a blank, as "fieldcode = 7 '"
                ' does.
                SQL = " Create PROCEDURE [dbo].[VSTL_REPEXCPSecondOrJointNameAdded] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " " & vbTab & "@BranchCode SMALLINT, " & vbCrLf & _
                    " " & vbTab & "@TrnDate" & vbTab & "Datetime , " & vbCrLf & _
                    "     @TOBranchCode" & vbTab & "smallint " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " " & vbTab & "BEGIN " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "set @strSql  = ' select a.tablename, a.fieldname, b.branchcode, d.acno as customernumber,   " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "b.acno, b.depositnumber, b.olddesc as oldvalue, b.NewDesc as NewValue, opr.alphacode opr,  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "spr.alphacode spr,b.corrdate,d.name as partyname,At.Alphacode as alphacode,d.currencycode as currencyCode  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "from tableandfieldnames a, changehistory b, accountmaster c, accounts d, users opr, users spr, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "accounttype At Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and b.acno = c.acno  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "and b.acno =d.acno and b.operator = opr.code  and b.supervisor = spr.code and IsNull(d.status,0)<>9  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "and d.authorised =0 and b.tablecode = 5 and b.fieldcode = 53 ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "if @TOBranchCode <> 9999  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "Begin " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + ' and b.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "end " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + ' and b.corrdate =''' + convert(varchar(10),@TrnDate,101) + ''' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "and b.acno =d.acno and d.actype=at.code and d.currencycode=at.currencycode  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & " union all  select Distinct a.tablename, a.fieldname, b.branchcode, d.acno as customernumber,  b.acno, b.depositnumber,  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "Null as oldvalue, j.name as NewValue, opr.alphacode opr, spr.alphacode spr,b.corrdate,d.name as partyname, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "At.Alphacode as alphacode,d.currencycode as currencyCode from tableandfieldnames a, changehistory b,  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "accountmaster c, accounts d, users opr, users spr , jointnames j,accounttype At   " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and b.acno = c.acno  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "and b.acno =d.acno and b.operator = opr.code  and b.supervisor = spr.code and IsNull(d.status,0)<>9 " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "and d.authorised =0 and b.tablecode = 230 and b.fieldcode = 7 ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "if @TOBranchCode <> 9999  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "Begin " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + ' and b.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "end                  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + 'and b.corrdate =''' + convert(varchar(10),@TrnDate,101) + '''  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "and b.acno =d.acno and j.acno = b.acno and d.actype=at.code and d.currencycode=at.currencycode order by b.branchcode,corrdate '" & vbTab & " " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " " & vbTab & "END " & vbCrLf & _
                    " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                    " " & vbTab & "Return 1 " & vbCrLf & _
                    " END TRY " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorState INT; " & vbCrLf & _
                    " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                    " " & vbTab & "SELECT  " & vbCrLf & _
                    "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " " & vbTab & "RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " " & vbTab & "Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If

            ' Same CRLF stripping and single execution as the other methods.
            ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' False covers both a failed drop and a failed create.
            Return False
        End Try
    End Function
#End Region

#Region "CreateInsuranceDateDueStoredProc"
    ''' <summary>
    ''' Installs VSTL_REPEXCPINSURANCEDUEDT, which lists insurance slab rows with their policy,
    ''' security nature and risk factor descriptions in the caller's language. Rows are filtered by
    ''' the caller's condition text and an optional branch range. Errors are caught and returned as
    ''' False.
    ''' </summary>
    Function CreateInsuranceDateDueStoredProc() As Boolean
        Try
            Dim SQL As String
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' The language code is bound twice, as :1 for SN.langid and :2 for RF.langid,
                ' because Oracle dynamic SQL binds USING values by position; hence USING p_LangID,
                ' p_LangID. Company is outer-joined with (+), so a policy whose inscompCode
                ' matches no company still appears, with a NULL CompanyNm. Slab rows pair with a
                ' policy only when both limit number and security serial agree. The result is
                ' sorted by branch, account and limit number.
                SQL = "CREATE Or Replace PROCEDURE VSTL_REPEXCPINSURANCEDUEDT ( " & _
                " p_BranchCode IN NUMBER, " & _
                " p_WorkingDate IN DATE, " & _
                " p_CondParam IN Varchar, " & _
                " p_LangID IN Varchar, " & _
                " p_TOBranchCode  IN  NUMBER, " & _
                " io_CV1 IN OUT SYS_REFCURSOR" & _
                " ) " & _
                " AS " & _
                " v_strSql varchar(4000); " & _
                " v_err_code   NUMBER; " & _
                " v_err_msg    VARCHAR2 (200); " & _
                " BEGIN " & _
                " BEGIN " & _
                " v_strsql :='SELECT I.Acno AS DAcno,I.PolicyNo,ID.serialNo,ID.Securitycode,ID.RiskFactor, " & _
                " ID.SlabAmount, " & _
                " ID.Add1,ID.Add2,ID.City,ID.Remarks,SN.Descr as Sec,RF.Descr as Risk " & _
                " , " & _
                " B.AlphaCode,LTRIM(RTRIM(A.Name)) AS Nm,C.Description as CompanyNm, " & _
                " I.*,B.CurrencyCode " & _
                " FROM InsuranceMaster I,InsuranceSlabDetails ID,Accounts A, " & _
                " AccountType B, Company C ,SecurityNature SN,RiskFactor RF " & _
                " Where a.acno = i.acno And i.inscompCode = C.Code(+) And   ID.acno = i.acno  and NVL(A.Status,0)<>9 AND A.AcType=B.Code  and " & vbTab & _
                " B.CurrencyCode = A.CurrencyCode  and i.limitno=id.limitnumber and  i.securitysrno=id.securitysrno  and ID.Securitycode=SN.Code and ID.RiskFactor=RF.Code and SN.langid=:1 and RF.langid=:2 '; " & _
                " v_strsql := v_strsql || '  ' || p_CondParam || ' '; " & _
                " IF p_TOBranchCode <> 9999 THEN  " & _
                " v_strsql := v_strsql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; " & _
                "END IF; " & _
                " v_strsql := v_strsql || ' ORDER BY A.branchcode,i.AcNo, i.limitno  '; " & _
                " open io_CV1 for v_strsql using p_LangID, p_LangID; " & _
                " END; " & _
                " " & _
                " EXCEPTION " & _
                " WHEN OTHERS " & _
                " THEN " & _
                " v_err_code := SQLCODE; " & _
                " v_err_msg := SUBSTR (SQLERRM, 1, 200); " & _
                " RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & _
                " END;  "

            Else
                ' Existing procedure removed first so the plain CREATE below can succeed.
                If CheckStoredProcedureExists("VSTL_REPEXCPINSURANCEDUEDT") Then
                    DropStoredProcedure("VSTL_REPEXCPINSURANCEDUEDT")
                End If
                ' The T-SQL uses LEFT OUTER JOIN Company in place of the Oracle (+) join.
                ' SP_ExecuteSQL receives a parameter definition, so @LangID is declared once and
                ' serves both SN.langid and RF.langid by name. @CondParam is placed between the
                ' fixed WHERE clause and the branch filter, so it must begin with a connective
                ' such as and, or be empty. The I.* projection returns every InsuranceMaster
                ' column alongside the named ones, so the account number appears both as DAcno and
                ' as Acno.
                SQL = " Create PROCEDURE [dbo].[VSTL_REPEXCPINSURANCEDUEDT] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " " & vbTab & "@BranchCode SMALLINT, " & vbCrLf & _
                    " " & vbTab & "@WorkingDate DATETIME, " & vbCrLf & _
                    " " & vbTab & "@CondParam Varchar(500), " & vbCrLf & _
                    " " & vbTab & "@LangID Varchar(20), " & vbCrLf & _
                    "     @TOBranchCode" & vbTab & "SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " " & vbTab & "BEGIN " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & "set @strSql='SELECT I.Acno AS DAcno,I.PolicyNo,ID.serialNo,ID.Securitycode,ID.RiskFactor, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & " ID.SlabAmount,  ID.Add1,ID.Add2,ID.City,ID.Remarks,SN.Descr as Sec,RF.Descr as Risk " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & ",  B.AlphaCode,LTRIM(RTRIM(A.Name)) AS Nm,C.Description as CompanyNm, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "I.*,B.CurrencyCode  FROM InsuranceMaster I left outer join Company C on i.inscompCode = C.Code,InsuranceSlabDetails ID,Accounts A, " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "AccountType B, SecurityNature SN,RiskFactor RF " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Where a.acno = i.acno  And  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ID.acno = i.acno  and IsNull(A.Status,0)<>9 AND A.AcType=B.Code  and  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "B.CurrencyCode = A.CurrencyCode  and i.limitno=id.limitnumber and " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "i.securitysrno=id.securitysrno  and ID.Securitycode=SN.Code and ID.RiskFactor=RF.Code and SN.langid=@LangID and RF.langid=@LangID ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "set @strsql=@Strsql+ '  ' + @CondParam + ' ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "if @TOBranchCode <> 9999  " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Begin " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "end " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "set @strSql = @strSql + ' ORDER BY A.branchcode,i.AcNo, i.limitno  ' " & vbCrLf & _
                    " " & vbTab & vbTab & vbTab & vbTab & vbTab & "Execute SP_ExecuteSQL @strSql, N'@LangID varchar(20)', @LangID " & vbCrLf & _
                    " " & vbTab & vbTab & "END " & vbCrLf & _
                    " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                    " " & vbTab & "Return 1 " & vbCrLf & _
                    " END TRY " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " " & vbTab & "DECLARE @ErrorState INT; " & vbCrLf & _
                    " " & vbTab & "SET NOCOUNT OFF; " & vbCrLf & _
                    " " & vbTab & "SELECT  " & vbCrLf & _
                    "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " " & vbTab & "RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " " & vbTab & "Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf

            End If
            ' Sends the joined single-line text; the Oracle text here never used vbCrLf, so the
            ' Replace only affects the SQL Server text.
            ExecuteQuery(SQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' As in the other False-returning methods, the exception itself is not passed on.
            Return False
        End Try
    End Function
#End Region

End Class
