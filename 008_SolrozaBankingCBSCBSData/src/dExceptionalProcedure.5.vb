' Installs four reporting stored procedures, choosing Oracle PL/SQL or SQL Server T-SQL text from
' DBType, so that each later report call finds a procedure that assembles and runs a dynamic
' SELECT over guardians, closed accounts, inoperative accounts or reactivated accounts. Every
' installer follows the same path: build the CREATE script, drop any existing procedure of that
' name first on SQL Server, strip vbCrLf, and pass the text to ExecuteQuery inherited from
' DataCommon. The Oracle procedures return rows through an IN OUT SYS_REFCURSOR named io_CV1. The
' SQL Server ones return the result set of sp_executesql and a return code of 1 or 0. Procedure
' names and parameter lists are not always the same on the two databases, so callers must use the
' set that matches DBType.
Imports System.Data
Imports VATCBS.ClsNumberFunctions
Imports VATCBS.ClsCommon
Imports VATCBS.DatabaseLayer
Imports VATCBS.DateManager
Imports VATCBS.BaseClasses
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports System.Text

Partial Public Class dExceptionalProcedure
    Inherits DataCommon
    ''' <summary>
    ''' Installs the guardian listing procedure and reports success as a Boolean. Any exception
    ''' while building or executing the script is caught and turned into False, and the exception
    ''' object is not passed on.
    ''' </summary>
    Public Function CreateNewACSubGuardianStoredProc() As Boolean
        Dim strQuery As New System.Text.StringBuilder()
        Try
            Dim strSQL As String
            ' Oracle's CREATE OR REPLACE overwrites an existing procedure in place, so only the
            ' SQL Server path below needs the explicit existence check and drop.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPNewAcOpnSubGuard ")
                strQuery.Append("(  ")
                strQuery.Append("p_ExceptionReport IN NUMBER, ")
                strQuery.Append("p_BranchCode IN NUMBER,  ")
                strQuery.Append("p_StAcno IN NUMBER,  ")
                strQuery.Append("p_EnAcno IN NUMBER,  ")
                strQuery.Append("p_TOBranchCode    IN NUMBER, ")
                ' Rows come back through this cursor, which the procedure opens on the assembled
                ' text. The caller must bind it as an IN OUT ref cursor parameter after the four
                ' numeric inputs.
                strQuery.Append("io_CV1 IN OUT SYS_REFCURSOR     ")
                strQuery.Append(")  ")
                strQuery.Append("AS  ")
                strQuery.Append("v_strSql varchar(4000);   ")
                strQuery.Append("v_err_code   NUMBER;   ")
                strQuery.Append("v_err_msg    VARCHAR2 (200); ")
                strQuery.Append("BEGIN   ")
                strQuery.Append("BEGIN  ")
                strQuery.Append("v_strSql  := ' select branchcode,acno, name from guardian ';  ")
                strQuery.Append("                 IF p_ExceptionReport = 1 THEN  ")
                ' The acno range ends in a dangling ' and ' that the branch step below always
                ' completes. Trace with p_ExceptionReport 1, p_StAcno 100, p_EnAcno 200,
                ' p_BranchCode 1 and p_TOBranchCode 5: the text becomes select ... from guardian
                ' where acno between 100  and 200 and  branchcode between 1 and  5 order by
                ' branchcode,auto. Any other p_ExceptionReport value skips the account range and
                ' leaves only ' where '.
                strQuery.Append("                    v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' and ';  ")
                strQuery.Append("                    Else  ")
                strQuery.Append("                    v_strSql := v_strSql || ' where ';  ")
                strQuery.Append("                End IF; ")
                ' A p_TOBranchCode of 9999 means all branches. No branch clause is appended, 1=1
                ' closes the open where, and p_BranchCode is not read.
                strQuery.Append("                         IF p_TOBranchCode <> 9999 THEN   ")
                ' Numbers are joined with || and converted to text implicitly, so no width or
                ' padding applies here, unlike the STR calls in the SQL Server version.
                strQuery.Append("                              v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || '';  ")
                strQuery.Append("                    ELSE  ")
                strQuery.Append("                              v_strSql := v_strSql || ' 1=1 ';  ")
                strQuery.Append("                    END IF;  ")
                ' The sort is appended only after both branches have closed the where clause, so
                ' order by always follows a complete condition.
                strQuery.Append("                        v_strSql := v_strSql || ' order by branchcode,auto ';  ")
                strQuery.Append("                        open io_CV1 For v_strSql; ")
                strQuery.Append("            END;  ")
                ' This handler belongs to the outer block, so it also catches errors raised inside
                ' the inner block, such as OPEN failing to parse the built text.
                strQuery.Append("        EXCEPTION                   ")
                strQuery.Append("            WHEN OTHERS                   ")
                strQuery.Append("            THEN               ")
                strQuery.Append("                v_err_code := SQLCODE;                   ")
                strQuery.Append("                v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                ' Every error is re-raised as application error -20000 carrying only the first 200
                ' characters of SQLERRM, so the original Oracle error code survives only inside
                ' that message text.
                strQuery.Append("            RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                strQuery.Append("END; ")
                strSQL = strQuery.ToString
            Else
                ' SQL Server's CREATE PROCEDURE fails when a procedure of that name already
                ' exists, so the old one is dropped first using the SQL Server name.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPNewAcOpeningSubguardian") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPNewAcOpeningSubguardian")
                End If
                ' The SQL Server name (LANVOVEX_REPEXCPNewAcOpeningSubguardian) differs from the
                ' Oracle one. Numbers become text through STR, which right-aligns to the given
                ' width: @BranchCode 3 and @TOBranchCode 12 give "branchcode between    3 and
                ' 12", and account numbers are padded to 13 characters. STR yields asterisks when
                ' a value needs more characters than its width, so acno values must fit in 13
                ' characters and branch codes in 4. The finished statement must also fit @strSql's
                ' nvarchar(4000).
                strSQL = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPNewAcOpeningSubguardian] " & vbCrLf _
                & " ( " & vbCrLf _
                & " 	@ExceptionReport	TinyInt," & vbCrLf _
                & " 	@BranchCode SMALLINT, " & vbCrLf _
                & " 	@StAcno	Numeric(15), " & vbCrLf _
                & " 	@EnAcno	Numeric(15), " & vbCrLf _
                & "     @TOBranchCode	SMALLINT    " & vbCrLf _
                & " ) " & vbCrLf _
                & " AS " & vbCrLf _
                & " Declare @strSql nvarchar(4000) " & vbCrLf _
                & " SET NOCOUNT ON; " & vbCrLf _
                & " BEGIN TRY " & vbCrLf _
                & "             BEGIN " & vbCrLf _
                & " 				set @strSql  = ' select branchcode,acno, name from guardian ' " & vbCrLf _
                & " 			if @ExceptionReport = 1 " & vbCrLf _
                & "             Begin " & vbCrLf _
                & " 				Set @strSql = @strSql + ' where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf _
                & "             End " & vbCrLf _
                & "             Else " & vbCrLf _
                & " 				Set @strSql = @strSql + ' where ' " & vbCrLf _
                & " 			if @TOBranchCode <> 9999  " & vbCrLf _
                & "             Begin " & vbCrLf _
                & " 				set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + '' " & vbCrLf _
                & "             End " & vbCrLf _
                & "             else set @strSql = @strSql + ' 1=1 ' " & vbCrLf _
                & " 				set @strSql = @strSql + ' order by branchcode,auto ' " & vbCrLf _
                & " 		Execute SP_ExecuteSQL @strSql " & vbCrLf _
                & "             End " & vbCrLf _
                & " 	SET NOCOUNT OFF; " & vbCrLf _
                & "             Return 1 " & vbCrLf _
                & "         End Try " & vbCrLf _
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
                & "             Return 0 " & vbCrLf _
                & " END CATCH " & vbCrLf
            End If
            ' Every line break is removed before execution, so each piece above carries its own
            ' leading or trailing spaces to keep keywords apart; a piece added without a space
            ' would run into its neighbour. The Oracle text holds no vbCrLf and passes through
            ' unchanged. This call only creates the procedure and reads no report rows.
            ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Callers see only False on any failure, including a failed drop or create.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs the closed-accounts procedure. It lists accounts closed and authorised on one
    ''' transaction date, together with the customer's address and the users who closed the account
    ''' and supervised the closing.
    ''' </summary>
    Public Function CreateACClosedStoredProc() As Boolean
        Dim strQuery As New System.Text.StringBuilder()
        Try
            Dim strSQL As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery.Append(" CREATE OR REPLACE PROCEDURE lanvovex_repexcpaccountclosed ( ")
                strQuery.Append("   p_branchcode     IN   NUMBER, ")
                strQuery.Append("   p_trndate        IN   DATE, ")
                strQuery.Append("   p_tobranchcode   IN   NUMBER, ")
                strQuery.Append("   io_CV1 IN OUT SYS_REFCURSOR ")
                strQuery.Append(") ")
                strQuery.Append("AS ")
                strQuery.Append("   v_strsql     VARCHAR (8000); ")
                strQuery.Append("   v_err_code   NUMBER; ")
                strQuery.Append("   v_err_msg    VARCHAR2 (200); ")
                strQuery.Append("BEGIN ")
                strQuery.Append("   BEGIN ")
                strQuery.Append("      v_strsql := ")
                ' The columns vouchernumber and vouchertakenfrom are the constant 0. c.DailyTrnNo
                ' is returned twice, as auto and as expr1.
                strQuery.Append("           'SELECT c.DailyTrnNo auto, a.Acno macno, c.AcNo, b.AlphaCode mactype, c.DailyTrnNo expr1, d.Name, c.ClosingOperator operator,  ")
                strQuery.Append("                            c.ClosingSupervisor supervisor, 0 vouchernumber, c.ClosingAmount amount, a.ClearBalance, 0 vouchertakenfrom, a.LastOperationDate,  ")
                strQuery.Append("                            e.ResAddress1, e.ResAddress2, e.ResAddress3, e.ResCity, e.ResPin, d.Ledger, op.AlphaCode opr, sp.AlphaCode sup, b.AlphaCode,  ")
                strQuery.Append("                            b.CurrencyCode,d.branchcode ")
                strQuery.Append("                            FROM         Accounts d INNER JOIN ")
                strQuery.Append("                            AccountType b ON d.CurrencyCode = b.CurrencyCode AND d.Actype = b.Code INNER JOIN ")
                strQuery.Append("                            AcClosing c INNER JOIN ")
                ' AcClosing is joined to AccountMaster inside a nested join whose ON clause
                ' follows it. The pair is then tied to Accounts on both c.AcNo and a.Acno, so a
                ' row appears only when the same account number is present in all three tables.
                strQuery.Append("                            AccountMaster a ON c.AcNo = a.Acno ON d.Acno = c.AcNo AND d.Acno = a.Acno INNER JOIN ")
                strQuery.Append("                            Customer e ON d.CustomerNumber = e.Code AND d.CustomerNumber = e.Code INNER JOIN ")
                ' Both Users joins are inner, so a closing whose operator or supervisor code has
                ' no Users row is left out of the report.
                strQuery.Append("                            Users op ON c.ClosingOperator = op.Code INNER JOIN ")
                strQuery.Append("                            Users sp ON c.ClosingSupervisor = sp.Code ")
                ' Each triple quote closes the PL/SQL literal and leaves one quote in the built
                ' text. The date therefore arrives as a quoted string in dd-MON-yyyy form and is
                ' compared against both closing dates.
                strQuery.Append("                            WHERE  d.ClosingDate = ''' ")
                strQuery.Append("         || to_char(p_trndate,'dd-MON-yyyy')  ")
                ' NVL maps a null status to 0, so only accounts whose status is exactly 9 pass,
                ' and the closing row must also have IsClosingAuthorised = 1.
                strQuery.Append("         || ''' AND c.IsClosingAuthorised = 1 AND NVL(d.Status, 0) = 9 AND  c.ClosingDate = ''' ")
                strQuery.Append("         || to_char(p_trndate,'dd-MON-yyyy')  ")
                strQuery.Append("         || '''  '; ")
                ' As in the guardian procedure, 9999 disables the branch filter. No 1=1 is needed
                ' here because the where clause already holds conditions, and the range is simply
                ' appended with ' and '.
                strQuery.Append("      IF p_tobranchcode <> 9999 ")
                strQuery.Append("      THEN ")
                strQuery.Append("         v_strsql := ")
                strQuery.Append("              v_strsql ")
                strQuery.Append("            || ' and d.branchcode between ' ")
                strQuery.Append("            || p_branchcode  ")
                strQuery.Append("            || ' and  ' ")
                strQuery.Append("            || p_tobranchcode ")
                strQuery.Append("            || ' '; ")
                strQuery.Append("      END IF; ")
                strQuery.Append("         ")
                strQuery.Append("      v_strsql := v_strsql || ' ORDER BY d.branchcode,d.acno'; ")
                ' The cursor is opened only after order by is added, so callers always receive
                ' rows sorted by branch and then by account.
                strQuery.Append("      OPEN io_CV1 FOR v_strsql; ")
                strQuery.Append("   EXCEPTION ")
                strQuery.Append("      WHEN OTHERS ")
                strQuery.Append("      THEN ")
                strQuery.Append("         v_err_code := SQLCODE; ")
                strQuery.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strQuery.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strQuery.Append("   END; ")
                strQuery.Append("END; ")
                strSQL = strQuery.ToString
            Else
                ' The drop and the create below both use the upper-case name. Oracle folds the
                ' unquoted lower-case name above to upper case, so both databases end up with the
                ' same spelling.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPACCOUNTCLOSED") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPACCOUNTCLOSED")
                End If
                ' The T-SQL version embeds the date with CONVERT style 101, which gives
                ' mm/dd/yyyy, and pads branch codes to width 4 with STR. Its joins and filters
                ' match the Oracle text, with ISNULL in place of NVL. The built text is long and
                ' @strSql is nvarchar(4000), so any added columns must keep the whole statement
                ' within 4000 characters.
                strSQL = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPACCOUNTCLOSED] " & vbCrLf _
                & " ( " & vbCrLf _
                & " 	@BranchCode SMALLINT," & vbCrLf _
                & " 	@TrnDate DATETIME, " & vbCrLf _
                & "     @TOBranchCode	SMALLINT     " & vbCrLf _
                & " ) " & vbCrLf _
                & " AS  " & vbCrLf _
                & " Declare @strSql nvarchar(4000) " & vbCrLf _
                & " SET NOCOUNT ON; " & vbCrLf _
                & " BEGIN TRY " & vbCrLf _
                & "             BEGIN " & vbCrLf _
                & " 				set @strSql='SELECT c.DailyTrnNo AS auto, a.Acno AS macno, c.AcNo, b.AlphaCode AS mactype, c.DailyTrnNo AS expr1, d.Name, c.ClosingOperator AS operator,  " & vbCrLf _
                & " 							c.ClosingSupervisor AS supervisor, 0 AS vouchernumber, c.ClosingAmount AS amount, a.ClearBalance, 0 AS vouchertakenfrom, a.LastOperationDate,  " & vbCrLf _
                & " 							e.ResAddress1, e.ResAddress2, e.ResAddress3, e.ResCity, e.ResPin, d.Ledger, op.AlphaCode AS opr, sp.AlphaCode AS sup, b.AlphaCode,  " & vbCrLf _
                & "                             b.CurrencyCode ,d.branchcode " & vbCrLf _
                & " 							FROM         Accounts AS d INNER JOIN " & vbCrLf _
                & " 							AccountType AS b ON d.CurrencyCode = b.CurrencyCode AND d.Actype = b.Code INNER JOIN " & vbCrLf _
                & " 							AcClosing AS c INNER JOIN " & vbCrLf _
                & " 							AccountMaster AS a ON c.AcNo = a.Acno ON d.Acno = c.AcNo AND d.Acno = a.Acno INNER JOIN " & vbCrLf _
                & " 							Customer AS e ON d.CustomerNumber = e.Code AND d.CustomerNumber = e.Code INNER JOIN " & vbCrLf _
                & " 							Users AS op ON c.ClosingOperator = op.Code INNER JOIN " & vbCrLf _
                & " 							Users AS sp ON c.ClosingSupervisor = sp.Code " & vbCrLf _
                & " 							WHERE  d.ClosingDate = ''' + convert(varchar(10),@TrnDate,101) + ''' AND c.IsClosingAuthorised = 1 AND ISNULL(d.Status, 0) = 9 AND  c.ClosingDate = ''' + convert(varchar(10),@TrnDate,101) + '''  ' " & vbCrLf _
                & " 					if @TOBranchCode <> 9999  " & vbCrLf _
                & "             Begin " & vbCrLf _
                & " 							set @strSql = @strSql + ' and d.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf _
                & "             End " & vbCrLf _
                & " 					set @strSql = @strSql + ' ORDER BY d.branchcode,d.acno' " & vbCrLf _
                & " 					Execute SP_ExecuteSQL @strSql " & vbCrLf _
                & "             End " & vbCrLf _
                & " 	SET NOCOUNT OFF; " & vbCrLf _
                & "             Return 1 " & vbCrLf _
                & "         End Try " & vbCrLf _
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
                & "             Return 0 " & vbCrLf _
                & " END CATCH" & vbCrLf
            End If
            ' Uses the same single-line execution as the other installers; reaching the next line
            ' means the procedure was created.
            ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Unlike the other installers here, a failure propagates as an exception wrapped by
            ' LANVOVEXError instead of returning False.
            Throw (LANVOVEXError(ex, "CreateACClosedStoredProc", "DataCommon", True))
        End Try
    End Function
    ''' <summary>
    ''' Installs the inoperative-to-operative report procedure. The two databases get different
    ''' procedures under the same name. The Oracle one takes a table name and reads transactions
    ''' flagged with reason code 7. The SQL Server one takes a working date and reads the
    ''' inoperative history. Callers must therefore pass the parameter set for the current DBType.
    ''' </summary>
    Public Function CreateACInOperativeToOperativeStoredProc() As Boolean
        Dim strQuery As New System.Text.StringBuilder()
        Try
            Dim strSQL As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPACINOPRTOOPR ")
                strQuery.Append("( ")
                strQuery.Append("    p_BranchCode IN NUMBER, ")
                strQuery.Append("    p_TableName  IN VARCHAR, ")
                strQuery.Append("    p_TOBranchCode    IN NUMBER, ")
                strQuery.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                strQuery.Append(") ")
                strQuery.Append("AS ")
                strQuery.Append("   v_strsql     VARCHAR (8000); ")
                strQuery.Append("   v_err_code   NUMBER; ")
                strQuery.Append("   v_err_msg    VARCHAR2 (200); ")
                strQuery.Append(" BEGIN   ")
                strQuery.Append("     BEGIN       ")
                ' DISTINCT collapses the identical rows that would appear when one account has
                ' several matching transactions, since no transaction columns are selected. Each
                ' '''' in this source becomes '' in the built statement, an empty string literal.
                ' As a result, operator, supervisor, Type and olastoperationdate come back empty,
                ' and Code, crdr and amount come back as 0.
                strQuery.Append("            v_strsql  :=  'SELECT DISTINCT  ")
                strQuery.Append("                      a.AlphaCode, m.Acno acn, ac.Name, ac.Ledger, m.LastOperationDate, a.InoperativePeriod, m.ClearBalance, m.PendingClg, m.DraftClg,  ")
                strQuery.Append("                      m.AccumulatedInt, '''' operator, '''' supervisor, 0 Code, a.AccountName, a.CurrencyCode, '''' Type, 0 crdr, 0 amount,  ")
                strQuery.Append("                      '''' olastoperationdate,ac.BranchCode ")
                ' p_TableName is placed into the FROM clause exactly as given. It must therefore
                ' name a table that has Auto, BranchCode and Acno columns, or opening the cursor
                ' fails.
                strQuery.Append("                      FROM  ' || p_TableName || ' d INNER JOIN ")
                strQuery.Append("                      TrnPassingInd t ON d.Auto = t.Auto AND d.BranchCode = t.BranchCode INNER JOIN ")
                strQuery.Append("                      AccountMaster m INNER JOIN ")
                strQuery.Append("                      Accounts ac ON m.Acno = ac.Acno INNER JOIN ")
                strQuery.Append("                      AccountType a ON ac.Actype = a.Code AND ac.CurrencyCode = a.CurrencyCode ON d.Acno = ac.Acno ")
                ' There is no 9999 case here. The branch range is always applied, and a 9999 upper
                ' bound is used as an ordinary range end. Accounts with status 9, and account
                ' types with base type 1 or 6, are left out.
                strQuery.Append("                      WHERE     (NVL(ac.Status, 0) <> 9) AND (a.BaseType NOT IN (1, 6)) AND (t.ReasonCode = 7) AND (ac.BranchCode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ') ")
                strQuery.Append("                      ORDER BY ac.BranchCode,m.acno'; ")
                strQuery.Append("            OPEN io_CV1 FOR v_strsql; ")
                strQuery.Append("    EXCEPTION ")
                strQuery.Append("      WHEN OTHERS ")
                strQuery.Append("      THEN ")
                strQuery.Append("         v_err_code := SQLCODE; ")
                strQuery.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strQuery.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strQuery.Append("    END; ")
                strQuery.Append("END; ")
                strSQL = strQuery.ToString
            Else
                ' Drops any existing procedure first, as in the other SQL Server paths.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPACINOPRTOOPR") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPACINOPRTOOPR")
                End If
                ' This version reads InOperativeAcHistory rows whose InOperativeUpto equals
                ' @WorkingDate (style 101). Two flags decide the extra column. With
                ' @ShowSecondDate 1 and @ByteReportType not 2, olastoperationdate comes from
                ' RegionDateMst for InOperativeSince. With @ShowSecondDate 0 and @ByteReportType
                ' 1, it is an empty string. With @ByteReportType 2 the column is absent, and the
                ' list runs straight from amount to ,ac.BranchCode. The lookup must find at most
                ' one RegionDateMst row per date, and the branch range always applies.
                strSQL = "Create PROCEDURE [dbo].[LANVOVEX_REPEXCPACINOPRTOOPR] " & vbCrLf _
                & " ( " & vbCrLf _
                & " 	@BranchCode SMALLINT," & vbCrLf _
                & " 	@WorkingDate DATETIME, " & vbCrLf _
                & " 	@ShowSecondDate INT, " & vbCrLf _
                & " 	@ByteReportType  INT, " & vbCrLf _
                & "     @TOBranchCode	SMALLINT    " & vbCrLf _
                & " )" & vbCrLf _
                & " AS  " & vbCrLf _
                & " Declare @strSql nvarchar(4000) " & vbCrLf _
                & " SET NOCOUNT ON; " & vbCrLf _
                & " BEGIN TRY " & vbCrLf _
                & "             BEGIN " & vbCrLf _
                & " 		    set @strSql ='SELECT " & vbCrLf _
                & "                       a.AlphaCode, m.Acno AS acn, ac.Name, ac.Ledger, isnull(I.InOperativeUpto,m.LastOperationDate) as LastOperationDate, a.InoperativePeriod, m.ClearBalance, m.PendingClg, m.DraftClg,  " & vbCrLf _
                & "                       m.AccumulatedInt, '''' AS operator, '''' AS supervisor, 0 AS Code, a.AccountName, a.CurrencyCode, '''' AS Type, 0 AS crdr, 0 AS amount ' " & vbCrLf _
                & "             if @ShowSecondDate=1  " & vbCrLf _
                & "             begin " & vbCrLf _
                & " 			    if @ByteReportType<>2  " & vbCrLf _
                & "                 begin " & vbCrLf _
                & " 				    set @strSql=@strSql + ' , (Select RegionDate From RegionDateMst where EnglishDate = I.InOperativeSince ) as olastoperationdate ' " & vbCrLf _
                & "                 End " & vbCrLf _
                & "             End " & vbCrLf _
                & " 			if  @ShowSecondDate<>1  " & vbCrLf _
                & "             begin " & vbCrLf _
                & " 			    if @ByteReportType<>2 " & vbCrLf _
                & "                 begin " & vbCrLf _
                & " 				    set @strSql=@strSql + ' , '''' as olastoperationdate ' " & vbCrLf _
                & "                 End " & vbCrLf _
                & "             End " & vbCrLf _
                & "             set @strSql=@strSql + ',ac.BranchCode " & vbCrLf _
                & "                 FROM  " & vbCrLf _
                & "                       InOperativeAcHistory I INNER JOIN " & vbCrLf _
                & "                       AccountMaster AS m on I.AcNo=m.AcNo INNER JOIN " & vbCrLf _
                & "                       Accounts AS ac ON m.Acno = ac.Acno INNER JOIN " & vbCrLf _
                & "                       AccountType AS a ON ac.Actype = a.Code AND ac.CurrencyCode = a.CurrencyCode " & vbCrLf _
                & " 					  WHERE     (ISNULL(ac.Status, 0) <> 9) AND (ac.BranchCode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ') " & vbCrLf _
                & "                       and I.InOperativeUpto=''' + convert(varchar(10),@workingDate,101) + '''  					  ORDER BY ac.BranchCode,m.acno' " & vbCrLf _
                & " 		Execute SP_ExecuteSQL @strSql " & vbCrLf _
                & "             End " & vbCrLf _
                & " 	SET NOCOUNT OFF; " & vbCrLf _
                & "             Return 1 " & vbCrLf _
                & "         End Try " & vbCrLf _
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
                & "             Return 0 " & vbCrLf _
                & " END CATCH " & vbCrLf
            End If
            ' Same single-line execution as above.
            ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any failure, including a failed drop, is reported only as False.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs the reactivation report procedure. It lists inactive-account history entries made
    ''' on the working date with status 1, along with the operator and supervisor codes, account
    ''' type and currency.
    ''' </summary>
    Public Function CreateACReactiveInstHolderStoredProc() As Boolean
        Dim strQuery As New System.Text.StringBuilder()
        Try
            Dim strSQL As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle name ends in ACHLD while the SQL Server name ends in ACHOLDER, so the
                ' name a caller uses depends on DBType. Parameters declared without a mode are IN
                ' by default.
                strQuery.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPACREACINSTBYACHLD ")
                strQuery.Append("( ")
                strQuery.Append("    p_BranchCode NUMBER, ")
                strQuery.Append("    p_WorkingDate DATE, ")
                strQuery.Append("    p_ShowSecondDate NUMBER, ")
                strQuery.Append("    p_ByteReportType  NUMBER, ")
                strQuery.Append("    p_TOBranchCode    NUMBER, ")
                strQuery.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                strQuery.Append(") ")
                strQuery.Append("AS ")
                strQuery.Append("   v_strsql     VARCHAR (8000); ")
                strQuery.Append("   v_err_code   NUMBER; ")
                strQuery.Append("   v_err_msg    VARCHAR2 (200); ")
                strQuery.Append("BEGIN ")
                strQuery.Append("   BEGIN ")
                strQuery.Append("        v_strsql := 'select a.entrydate, a.branchcode, b.customernumber,a.acno,b.name,a.inactivefrom as expdate, ")
                strQuery.Append("                     a.inactiveupto as reactdate,u1.alphacode as opr,u2.alphacode as spr,at.AlphaCode,at.CurrencyCode '; ")
                ' Trace with p_ShowSecondDate 1 and p_ByteReportType 1: three RegionDateMst
                ' lookups are added, for the entry, inactive-from and inactive-upto dates. With
                ' p_ShowSecondDate 0 and p_ByteReportType 1, three empty columns are added
                ' instead. With p_ByteReportType 2, neither set appears. Each lookup needs at most
                ' one RegionDateMst row per EnglishDate.
                strQuery.Append("        IF p_ShowSecondDate=1 THEN  ")
                strQuery.Append("            IF p_ByteReportType<>2 THEN  ")
                strQuery.Append("                v_strsql := v_strsql || ' , (Select RegionDate From RegionDateMst where EnglishDate = a.entrydate ) as oentrydate  ")
                strQuery.Append("                            , (Select RegionDate From RegionDateMst where EnglishDate = a.inactivefrom ) as oexpdate  ")
                strQuery.Append("                            , (Select RegionDate From RegionDateMst where EnglishDate = a.inactiveupto ) as oreactdate '; ")
                strQuery.Append("            END IF; ")
                strQuery.Append("        END IF;                ")
                strQuery.Append("        IF p_ShowSecondDate<>1 THEN  ")
                strQuery.Append("            IF p_ByteReportType<>2 THEN ")
                ' These empty placeholders are named oinactivefrom and oinactiveupto, not oexpdate
                ' and oreactdate, so a reader that picks columns by name sees different names in
                ' the two cases.
                strQuery.Append("                v_strsql := v_strsql || ' , '''' as oentrydate , '''' as oinactivefrom , '''' as oinactiveupto'; ")
                strQuery.Append("            END IF; ")
                strQuery.Append("       END IF; ")
                ' Tables listed with commas and joined by conditions in WHERE behave as inner
                ' joins. An entry whose account, account type, operator or supervisor has no
                ' matching row is therefore dropped.
                strQuery.Append("       v_strsql := v_strsql || ' from inactiveaccounthistory a, accounts b,AccountType at, users u1, users u2  ")
                strQuery.Append("       Where a.acno = b.acno And at.code = b.actype and b.CurrencyCode = at.CurrencyCode  and  a.Operator = u1.Code And a.Supervisor = u2.Code  ")
                ' Only entries made on p_WorkingDate count, compared against a dd-MON-yyyy string
                ' literal. NVL turns a null status into 0, so entries with a null status are
                ' excluded.
                strQuery.Append("       and a.entrydate = ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' and NVL(a.status,0) = 1 '; ")
                strQuery.Append("                                   ")
                ' 9999 again means every branch. Otherwise the range is applied through alias A,
                ' which matches a because unquoted Oracle names are case-insensitive.
                strQuery.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                strQuery.Append("            v_strsql := v_strsql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                strQuery.Append("        END IF; ")
                strQuery.Append("       v_strsql := v_strsql || ' Order By A.branchcode,A.AcNo'; ")
                strQuery.Append("                 ")
                strQuery.Append("      OPEN io_CV1 FOR v_strsql; ")
                strQuery.Append("   EXCEPTION ")
                strQuery.Append("      WHEN OTHERS ")
                strQuery.Append("      THEN ")
                strQuery.Append("         v_err_code := SQLCODE; ")
                strQuery.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strQuery.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strQuery.Append("   END; ")
                strQuery.Append("END; ")
                strSQL = strQuery.ToString
            Else
                ' Drops the existing SQL Server procedure so the CREATE below does not fail.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPACREACINSTBYACHOLDER") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPACREACINSTBYACHOLDER")
                End If
                ' The T-SQL version builds the same statement, with branch codes padded by STR and
                ' the date in style 101 (mm/dd/yyyy). Its WHERE wraps the join conditions in
                ' parentheses before the date and status tests; this does not change the result
                ' because every condition is joined by AND.
                strSQL = "Create PROCEDURE [dbo].[LANVOVEX_REPEXCPACREACINSTBYACHOLDER]" & vbCrLf _
                & " ( " & vbCrLf _
                & " 	@BranchCode SMALLINT," & vbCrLf _
                & " 	@WorkingDate DATETIME, " & vbCrLf _
                & " 	@ShowSecondDate INT, " & vbCrLf _
                & " 	@ByteReportType  INT, " & vbCrLf _
                & "     @TOBranchCode	SMALLINT    " & vbCrLf _
                & " ) " & vbCrLf _
                & " AS  " & vbCrLf _
                & " Declare @strSql nvarchar(4000)" & vbCrLf _
                & " SET NOCOUNT ON; " & vbCrLf _
                & " BEGIN TRY " & vbCrLf _
                & "             BEGIN " & vbCrLf _
                & " 		SET @StrSql='select a.entrydate, a.branchcode, b.customernumber,a.acno,b.name,a.inactivefrom as expdate, " & vbCrLf _
                & "                      a.inactiveupto as reactdate,u1.alphacode as opr,u2.alphacode as spr,at.AlphaCode,at.CurrencyCode ' " & vbCrLf _
                & " 				if @ShowSecondDate=1  " & vbCrLf _
                & "             begin " & vbCrLf _
                & " 						if @ByteReportType<>2  " & vbCrLf _
                & "             begin " & vbCrLf _
                & " 								set @StrSql=@StrSql + ' , (Select RegionDate From RegionDateMst where EnglishDate = a.entrydate ) as oentrydate  " & vbCrLf _
                & " 													, (Select RegionDate From RegionDateMst where EnglishDate = a.inactivefrom ) as oexpdate  " & vbCrLf _
                & " 													, (Select RegionDate From RegionDateMst where EnglishDate = a.inactiveupto ) as oreactdate ' " & vbCrLf _
                & "             End " & vbCrLf _
                & "             End " & vbCrLf _
                & " 			if  @ShowSecondDate<>1  " & vbCrLf _
                & "             begin " & vbCrLf _
                & " 					if @ByteReportType<>2 " & vbCrLf _
                & "             begin " & vbCrLf _
                & " 							set @StrSql=@StrSql + ' , '''' as oentrydate , '''' as oinactivefrom , '''' as oinactiveupto' " & vbCrLf _
                & "             End " & vbCrLf _
                & "             End " & vbCrLf _
                & " 			set @StrSql=@StrSql + ' from inactiveaccounthistory a, accounts b,AccountType at, users u1, users u2  " & vbCrLf _
                & "             Where(a.acno = b.acno And at.code = b.actype And b.CurrencyCode = at.CurrencyCode And a.Operator = u1.Code And a.Supervisor = u2.Code) " & vbCrLf _
                & " 								   and a.entrydate = ''' + convert(varchar(10),@WORKINGDATE,101) + ''' and IsNull(a.status,0) = 1 '" & vbCrLf _
                & " 			if @TOBranchCode <> 9999  " & vbCrLf _
                & "             Begin " & vbCrLf _
                & " 							set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf _
                & "             End " & vbCrLf _
                & " 					set @strsql=@strsql + ' Order By A.branchcode,A.AcNo' " & vbCrLf _
                & " 					Execute SP_ExecuteSQL @strSql " & vbCrLf _
                & "             End " & vbCrLf _
                & " 	SET NOCOUNT OFF; " & vbCrLf _
                & "             Return 1 " & vbCrLf _
                & "         End Try " & vbCrLf _
                & " BEGIN CATCH " & vbCrLf _
                & " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf _
                & " 	DECLARE @ErrorSeverity INT; " & vbCrLf _
                & " 	DECLARE @ErrorState INT; " & vbCrLf _
                & " 	SET NOCOUNT OFF; " & vbCrLf _
                & " 	SELECT  " & vbCrLf _
                & "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf _
                & "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf _
                & "     @ErrorState = ERROR_STATE(); " & vbCrLf _
                & " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)" & vbCrLf _
                & "             Return 0 " & vbCrLf _
                & " END CATCH " & vbCrLf
            End If
            ' The stripped script runs in one call; reaching the next line means the procedure was
            ' created.
            ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any exception becomes False, as in the first and third installers.
            Return False
        End Try
    End Function
End Class
