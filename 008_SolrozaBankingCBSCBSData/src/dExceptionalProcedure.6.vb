' Builds and installs four dynamic-SQL report procedures on the current database. They cover
' accounts marked inactive, accounts turned inoperative, cheque books issued and cheque books
' deleted on a working date. Each public function picks Oracle or SQL Server text by the inherited
' DBType. On SQL Server it first drops an existing procedure of the same name, because plain
' CREATE PROCEDURE fails on an existing name, while the Oracle text uses CREATE OR REPLACE. Inside
' every procedure a SELECT string is assembled at run time, narrowed to a branch range unless the
' upper branch code is 9999, and run through OPEN ... FOR on Oracle or sp_executesql on SQL
' Server. The functions share only the inherited helpers, can be called in any order, and each
' returns True when the create statement ran and False on any exception.
Imports Solroza.Banking.CBS.Utils.CommonFunc
Imports Solroza.Banking.CBS.Utils.ErrorHandling
Imports Solroza.Banking.CBS.Utils.State
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dExceptionalProcedure : Inherits DataCommon

#Region "Stored Procedure for Exceptional Reports"


    ''' <summary>
    ''' Installs the inactive-account-marking report procedure. It lists inactiveaccounthistory rows
    ''' entered on the given working date, joined to the account, its account type (matched on code
    ''' and currency) and the operator and supervisor users, ordered by branch then account. Returns
    ''' True once ExecuteQuery accepts the text and False on any exception, so a caller learns
    ''' nothing about why creation failed.
    ''' </summary>
    Public Function CreateACTemporaryStoredProc() As Boolean
        ' Used only by the Oracle branch; the SQL Server branch builds one concatenated literal
        ' instead.
        Dim strSql As New Text.StringBuilder
        Try
            Dim strStoredProc As String
            ' Only the Oracle type takes this branch; every other DBType value falls to the SQL
            ' Server text in Else.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.oracle Then
                ' CREATE OR REPLACE overwrites an existing procedure, so no drop is needed on
                ' Oracle. The Oracle name ends in MARK while the SQL Server branch creates the
                ' name ending in MARKING, so a caller must use the name that matches DBType.
                strSql.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPACTEMPINACTIVEMARK ")
                strSql.Append("( ")
                strSql.Append("    p_BranchCode                 IN          NUMBER, ")
                strSql.Append("    p_WorkingDate                IN          DATE, ")
                strSql.Append("    p_ShowSecondDate             IN          NUMBER, ")
                strSql.Append("    p_ByteReportType             IN          NUMBER, ")
                strSql.Append("    p_TOBranchCode               IN          NUMBER, ")
                ' The report rows come back through this REF CURSOR, opened at the end of the
                ' body; a caller must bind it as an in/out cursor parameter, which the SQL Server
                ' version does not have.
                strSql.Append("   io_CV1 IN OUT SYS_REFCURSOR ")
                strSql.Append(") ")
                strSql.Append("AS ")
                strSql.Append("   v_strsql     VARCHAR (8000); ")
                strSql.Append("   v_err_code   NUMBER; ")
                strSql.Append("   v_err_msg    VARCHAR2 (200); ")
                strSql.Append("BEGIN ")
                strSql.Append("   BEGIN ")
                ' The base list of eleven columns always appears; the blocks below append either
                ' region-date lookups or blank placeholders under the same three aliases. Each
                ' Append adds one fragment with no line break, so the trailing spaces inside
                ' fragments keep tokens apart.
                strSql.Append("      v_strsql := 'select a.entrydate,a.branchcode,b.customernumber,a.acno,b.name,a.inactivefrom,a.inactiveupto,  ")
                strSql.Append("                     u1.alphacode as opr, u2.alphacode as spr,at.AlphaCode,at.CurrencyCode ';  ")
                ' The two IF blocks are mutually exclusive on p_ShowSecondDate. With
                ' ShowSecondDate 1 and report type 3, three correlated subqueries add RegionDate
                ' columns; with ShowSecondDate 0 and type 3, the next block adds the same aliases
                ' as blanks; with report type 2 neither fires and only the eleven base columns
                ' remain. A NULL p_ShowSecondDate satisfies neither comparison, so no extra
                ' columns are added.
                strSql.Append("            IF p_ShowSecondDate = 1 THEN   ")
                strSql.Append("                IF p_ByteReportType <> 2 THEN   ")
                ' Each scalar subquery must find at most one RegionDate per EnglishDate or the
                ' query fails when the cursor is opened; a date with no mapping yields NULL.
                strSql.Append("                    v_strsql  :=  v_strsql || ' , (Select RegionDate From RegionDateMst where EnglishDate = a.entrydate ) as oentrydate  ")
                strSql.Append("                                            , (Select RegionDate From RegionDateMst where EnglishDate = a.inactivefrom ) as oinactivefrom  ")
                strSql.Append("                                            , (Select RegionDate From RegionDateMst where EnglishDate = a.inactiveupto ) as oinactiveupto '; ")
                strSql.Append("                END IF; ")
                strSql.Append("            END IF;  ")
                strSql.Append("            IF p_ShowSecondDate <> 1 THEN   ")
                strSql.Append("                IF p_ByteReportType <> 2 THEN   ")
                ' Four quotes in the PL/SQL literal become '' in the generated SQL, an empty
                ' string, which Oracle treats as NULL; the aliases keep the column names the same
                ' as in the ShowSecondDate = 1 case.
                strSql.Append("                    v_strsql  :=  v_strsql || ' , '''' as oentrydate , '''' as oinactivefrom , '''' as oinactiveupto '; ")
                strSql.Append("                    NULL; ")
                strSql.Append("                END IF; ")
                strSql.Append("            END IF;      ")
                ' Comma joins make every join an inner join, so a history row drops out if its
                ' account, its account type with matching currency, or its operator or supervisor
                ' code has no match.
                strSql.Append("            v_strsql  :=  v_strsql || ' from inactiveaccounthistory a, accounts b, users u1, users u2,Accounttype at  ")

                strSql.Append("                 Where a.acno = b.acno And at.code = b.actype and b.CurrencyCode = at.CurrencyCode and  a.Operator = u1.Code And a.Supervisor = u2.Code  ")
                ' NVL maps a NULL status to 0 so those rows stay in; only status 9 is excluded.
                ' The working date is embedded as a quoted dd-MON-yyyy literal with no time part
                ' and compared with entrydate.
                strSql.Append("                 and NVL(a.status,0) <>9 and a.entrydate = ''' || to_char(p_WorkingDate,'dd-MON-yyyy')|| ''' ';  ")


                ' An upper branch code of 9999 means all branches: the range clause is skipped and
                ' p_BranchCode is then ignored. Otherwise, for example, 3 and 7 append ' and
                ' A.branchcode between 3 and 7', the numbers concatenated into the text rather
                ' than bound.
                strSql.Append("            IF p_TOBranchCode <> 9999 THEN   ")
                strSql.Append("                v_strsql  :=  v_strsql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                strSql.Append("            END IF;      ")
                strSql.Append("            v_strsql  :=  v_strsql || ' Order By A.branchcode,A.Acno';  ")
                ' Opens the cursor on the assembled text; the caller fetches the rows after the
                ' procedure returns.
                strSql.Append("      OPEN io_CV1 FOR v_strsql; ")
                ' Any error, including a parse error in the built text, is re-raised as
                ' application error -20000 carrying SQLERRM cut to its first 200 characters, so
                ' the original error survives only inside the message.
                strSql.Append("   EXCEPTION ")
                strSql.Append("      WHEN OTHERS ")
                strSql.Append("      THEN ")
                strSql.Append("         v_err_code := SQLCODE; ")
                strSql.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strSql.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strSql.Append("   END; ")
                strSql.Append("END; ")
                ' The finished Oracle text contains no vbCrLf, so the Replace below leaves it
                ' unchanged.
                strStoredProc = strSql.ToString()
            Else
                ' SQL Server's CREATE PROCEDURE fails when the name exists, so an existing copy is
                ' dropped first; if the create then fails, no procedure of this name remains.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPACTEMPINACTIVEMARKING") Then
                    Call DropStoredProcedure("LANVOVEX_REPEXCPACTEMPINACTIVEMARKING")
                End If

                ' T-SQL version of the same report. Lines end with vbCrLf, but ExecuteQuery
                ' receives the text with every vbCrLf removed, so each fragment begins with spaces
                ' or tabs to keep words apart. @strSql is nvarchar(4000), so a longer built
                ' statement would be cut off before sp_executesql runs. The date is embedded with
                ' convert style 101 (mm/dd/yyyy) and branch codes with str(x,4), which left-pads
                ' to width 4, so 3 becomes '   3'. Rows come straight from sp_executesql; the
                ' return value is 1, or 0 after the CATCH re-raises the error.
                strStoredProc = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPACTEMPINACTIVEMARKING]" & vbCrLf & _
                               " ( " & vbCrLf & _
                               " 	@BranchCode SMALLINT," & vbCrLf & _
                               " 	@WorkingDate DATETIME, " & vbCrLf & _
                               " 	@ShowSecondDate INT, " & vbCrLf & _
                               " 	@ByteReportType  INT, " & vbCrLf & _
                               "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                               " ) " & vbCrLf & _
                               " AS  " & vbCrLf & _
                               " Declare @strSql nvarchar(4000) " & vbCrLf & _
                               " SET NOCOUNT ON; " & vbCrLf & _
                               " BEGIN TRY " & vbCrLf & _
                               "             BEGIN " & vbCrLf & _
                               " 		SET @StrSql='select a.entrydate,a.branchcode,b.customernumber,a.acno,b.name,a.inactivefrom,a.inactiveupto, " & vbCrLf & _
                               "                      u1.alphacode as opr, u2.alphacode as spr,at.AlphaCode,at.CurrencyCode ' " & vbCrLf & _
                               " 				if @ShowSecondDate=1  " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 						if @ByteReportType<>2  " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 								set @StrSql=@StrSql + ' , (Select RegionDate From RegionDateMst where EnglishDate = a.entrydate ) as oentrydate  " & vbCrLf & _
                               " 											, (Select RegionDate From RegionDateMst where EnglishDate = a.inactivefrom ) as oinactivefrom  " & vbCrLf & _
                               " 											, (Select RegionDate From RegionDateMst where EnglishDate = a.inactiveupto ) as oinactiveupto ' " & vbCrLf & _
                               "             End " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 			if  @ShowSecondDate<>1  " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 					if @ByteReportType<>2 " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 							set @StrSql=@StrSql + ' , '''' as oentrydate , '''' as oinactivefrom , '''' as oinactiveupto ' " & vbCrLf & _
                               "             End " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 			set @StrSql=@StrSql + ' from inactiveaccounthistory a, accounts b, users u1, users u2,Accounttype at " & vbCrLf & _
                               "             Where(a.acno = b.acno And at.code = b.actype And b.CurrencyCode = at.CurrencyCode And a.Operator = u1.Code And a.Supervisor = u2.Code) " & vbCrLf & _
                               "                  and IsNull(a.status,0) <>9 and a.entrydate = ''' + convert(varchar(10),@WorkingDate,101) +  ''' ' " & vbCrLf & _
                               " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                               "             Begin " & vbCrLf & _
                               " 							set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 							set @strSql = @strSql + ' Order By A.branchcode,A.Acno' " & vbCrLf & _
                               " 					Execute SP_ExecuteSQL @strSql" & vbCrLf & _
                               "             End" & vbCrLf & _
                               " 	SET NOCOUNT OFF; " & vbCrLf & _
                               "             Return 1 " & vbCrLf & _
                               "         End Try " & vbCrLf & _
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
                               "             Return 0 " & vbCrLf & _
                               " END CATCH " & vbCrLf
            End If

            ' Removing vbCrLf turns the multi-line SQL Server text into one line. The True and 180
            ' arguments are passed unchanged to the inherited ExecuteQuery.
            ExecuteQuery(strStoredProc.Replace(vbCrLf, ""), True, 180)
            ' True means only that the create statement ran without throwing; the procedure itself
            ' is neither run nor tested here.
            Return True
        Catch ex As Exception
            ' Every failure, from the existence check through the create, collapses into False and
            ' the exception is discarded.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Installs the report of accounts that became inoperative on the working date. The backends
    ''' find them differently. The Oracle procedure picks accounts whose last operation date plus
    ''' the account type's inoperative period equals the branch working date. The SQL Server
    ''' procedure reads InOperativeAcHistory rows marked on that date and reports InOperativeSince
    ''' as lastoperationdate. Both exclude account types with basetype 1 or 6 and accounts with
    ''' status 9, treating a NULL status as 0.
    ''' </summary>
    Public Function CreateACOPRTOINOPRStoredProc() As Boolean
        Dim strSql As New Text.StringBuilder
        Try
            Dim strStoredProc As String
            ' Any DBType other than Oracle gets the SQL Server text in Else.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.oracle Then
                ' CREATE OR REPLACE makes a prior drop unnecessary on Oracle, so only the SQL
                ' Server branch checks for an existing procedure.
                strSql.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPOPRTOINOPR ")
                strSql.Append("( ")
                strSql.Append("    p_BranchCode        IN  NUMBER,  ")
                strSql.Append("    p_WorkingDate       IN  DATE, ")
                strSql.Append("    p_ShowSecondDate    IN  NUMBER, ")
                strSql.Append("    p_ByteReportType    IN    NUMBER, ")
                strSql.Append("    p_TOBranchCode      IN  NUMBER, ")
                ' Rows are returned through this in/out cursor, opened at the end of the body.
                strSql.Append("    io_CV1 IN OUT SYS_REFCURSOR       ")
                strSql.Append(") ")
                strSql.Append("AS ")
                strSql.Append("   v_strsql     VARCHAR (8000); ")
                strSql.Append("   v_err_code   NUMBER; ")
                strSql.Append("   v_err_msg    VARCHAR2 (200); ")
                strSql.Append("BEGIN ")
                strSql.Append("   BEGIN ")
                ' Besides account, ledger and balance columns, the list carries constant
                ' placeholders: empty operator, supervisor and Type, and zero Code, crdr and
                ' amount. Every row from this procedure therefore holds those fixed values in
                ' those columns.
                strSql.Append("      v_strsql := 'select ac.branchcode,a.alphacode, m.acno acn, ac.name, ac.ledger, m.lastoperationdate,a.inoperativeperiod,  ")
                strSql.Append("                    m.clearbalance,m.pendingclg,m.draftclg,m.accumulatedint, '''' operator,'''' supervisor, ")
                strSql.Append("                    0 Code, a.AccountName,a.CurrencyCode,''''  Type,0 crdr,0 amount'; ")
                ' Same pattern as the inactive-marking report with a single date column:
                ' ShowSecondDate 1 adds the region date of lastoperationdate, any other non-NULL
                ' value adds an empty olastoperationdate, and report type 2 adds neither.
                strSql.Append("            IF p_ShowSecondDate=1 THEN  ")
                strSql.Append("                IF p_ByteReportType<>2 THEN   ")
                ' As in the other lookups, more than one RegionDate for the same EnglishDate makes
                ' the query fail at run time.
                strSql.Append("                    v_strsql := v_strsql || ' , (Select RegionDate From RegionDateMst where EnglishDate = m.lastoperationdate ) olastoperationdate '; ")
                strSql.Append("                END IF; ")
                strSql.Append("            END IF; ")
                strSql.Append("            IF  p_ShowSecondDate<>1 THEN  ")
                strSql.Append("                if p_ByteReportType<>2 THEN ")
                strSql.Append("                    v_strsql := v_strsql || ' , '''' olastoperationdate '; ")
                strSql.Append("                END IF; ")
                strSql.Append("            END IF; ")
                strSql.Append("            v_strsql := v_strsql || ' from accountmaster m, accounttype a,accounts ac,  ")
                ' Oracle DATE plus a number adds days. With a last operation on day D and an
                ' inoperative period of 180, the account appears only when the branch working date
                ' is exactly D + 180. An account already past that day is not listed again on
                ' later dates.
                strSql.Append("                   Branchmaster Br  where ((m.lastoperationdate + a.inoperativeperiod) = br.Workingdate ) and ac.acno=m.acno and ac.actype=a.code and a.CurrencyCode = ac.CurrencyCode and  ")
                strSql.Append("                   NVL(ac.status,0) <> 9 and a.basetype not in (1,6)  ")
                ' The branch row must also carry Workingdate equal to p_WorkingDate, so a branch
                ' on a different working date contributes no rows. The closing '''' appends the
                ' single quote that ends the date literal.
                strSql.Append("                   and ac.branchCode = br.Code and br.Workingdate = ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''''; ")
                ' 9999 again means no branch filter; otherwise the range applies to the account's
                ' branch code.
                strSql.Append("            IF p_TOBranchCode <> 9999 THEN  ")
                strSql.Append("                v_strsql := v_strsql || ' and ac.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                strSql.Append("            END IF; ")
                ' Orders by branch, then account number.
                strSql.Append("            v_strsql := v_strsql || ' order by ac.branchcode,m.acno'; ")
                ' The cursor is opened on the finished text and handed back to the caller.
                strSql.Append("            OPEN io_CV1 FOR v_strsql; ")
                strSql.Append("   EXCEPTION ")
                strSql.Append("      WHEN OTHERS ")
                strSql.Append("      THEN ")
                strSql.Append("         v_err_code := SQLCODE; ")
                strSql.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strSql.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strSql.Append("   END; ")
                strSql.Append("END; ")
                strStoredProc = strSql.ToString()
            Else
                ' Drop before create, as in the other SQL Server branches; a failed create
                ' afterwards leaves the procedure absent.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPOPRTOINOPR") Then
                    Call DropStoredProcedure("LANVOVEX_REPEXCPOPRTOINOPR")
                End If

                ' The SQL Server query filters InOperativeMarkedOn against the mm/dd/yyyy literal
                ' and joins Branchmaster only on branch code, with no check on the branch working
                ' date. The placeholders use AS aliases, but the column names match the Oracle
                ' version. The str(x,4) padding and the nvarchar(4000) limit behave as in the
                ' first procedure.
                strStoredProc = "Create PROCEDURE [dbo].[LANVOVEX_REPEXCPOPRTOINOPR] " & vbCrLf & _
                               " ( " & vbCrLf & _
                               " 	@BranchCode SMALLINT," & vbCrLf & _
                               " 	@WorkingDate DATETIME, " & vbCrLf & _
                               " 	@ShowSecondDate INT, " & vbCrLf & _
                               " 	@ByteReportType  INT, " & vbCrLf & _
                               "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                               " ) " & vbCrLf & _
                               " AS  " & vbCrLf & _
                               " Declare @strSql nvarchar(4000) " & vbCrLf & _
                               " SET NOCOUNT ON; " & vbCrLf & _
                               " BEGIN TRY " & vbCrLf & _
                               "             BEGIN " & vbCrLf & _
                               " 		SET @StrSql='select ac.branchcode,a.alphacode, m.acno as acn, ac.name, ac.ledger, I.InOperativeSince as lastoperationdate,a.inoperativeperiod,  " & vbCrLf & _
                               "                     m.clearbalance,m.pendingclg,m.draftclg,m.accumulatedint, '''' as operator,'''' as supervisor, " & vbCrLf & _
                               "                     0 as Code, a.AccountName,a.CurrencyCode,'''' as  Type,0 as crdr,0 as amount' " & vbCrLf & _
                               " 				if @ShowSecondDate=1  " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 						if @ByteReportType<>2  " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 								set @StrSql=@StrSql + ' , (Select RegionDate From RegionDateMst where EnglishDate = I.InOperativeSince ) as olastoperationdate ' " & vbCrLf & _
                               "             End " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 			if  @ShowSecondDate<>1  " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 					if @ByteReportType<>2 " & vbCrLf & _
                               "             begin " & vbCrLf & _
                               " 							set @StrSql=@StrSql + ' , '''' as olastoperationdate ' " & vbCrLf & _
                               "             End " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 			set @StrSql=@StrSql + ' from accountmaster m, accounttype a,accounts ac,  " & vbCrLf & _
                               " 								   Branchmaster Br,InOperativeAcHistory I  where m.acno=I.acno and I.InOperativeMarkedOn=''' + convert(varchar(10),@workingDate,101) + ''' and ac.acno=m.acno and ac.actype=a.code and a.CurrencyCode = ac.CurrencyCode and  " & vbCrLf & _
                               " 								   IsNull(ac.status,0) <> 9 and a.basetype not in (1,6)  " & vbCrLf & _
                               " 							   and ac.branchCode = br.Code ' " & vbCrLf & _
                               " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                               "             Begin " & vbCrLf & _
                               " 							set @strSql = @strSql + ' and ac.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 				set @strSql = @strSql + ' order by ac.branchcode,m.acno' " & vbCrLf & _
                               " 					Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                               "             End " & vbCrLf & _
                               " 	SET NOCOUNT OFF; " & vbCrLf & _
                               "             Return 1 " & vbCrLf & _
                               "         End Try " & vbCrLf & _
                               " BEGIN CATCH " & vbCrLf & _
                               " 	DECLARE @ErrorMessage NVARCHAR(4000);  " & vbCrLf & _
                               " 	DECLARE @ErrorSeverity INT;" & vbCrLf & _
                               " 	DECLARE @ErrorState INT; " & vbCrLf & _
                               " 	SET NOCOUNT OFF; " & vbCrLf & _
                               " 	SELECT  " & vbCrLf & _
                               "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                               "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                               "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                               " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                               "             Return 0 " & vbCrLf & _
                               " END CATCH " & vbCrLf
            End If
            ' The SQL Server text is flattened to one line; the Oracle text has no vbCrLf to
            ' remove.
            ExecuteQuery(strStoredProc.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any exception becomes False and its detail is discarded.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Installs the report of authorised cheque books issued on the working date. It returns each
    ''' chequebook row with indicator other than 9 and authorised = 1, joined to its account, its
    ''' account type and the issuing operator and supervisor users. Rows are ordered by branch,
    ''' account and cheque number. This report takes no second-date or report-type parameters, so
    ''' its twelve columns are fixed.
    ''' </summary>
    Public Function CreateChqBookIssuedStoredProc() As Boolean
        Try
            Dim qryChqBookIssued As String

            ' Oracle and SQL Server are tested explicitly. For any other DBType the query string
            ' stays Nothing, the Replace call below throws, and the function returns False.
            If DBType = DataBaseTypeEnum.oracle Then

                ' One concatenated literal with no line breaks. A chequebook row must match users
                ' for both IssuedOperator and IssuedSupervisor or it is left out. ORDER BY uses
                ' the select aliases macno and chequenumber.
                qryChqBookIssued = "CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPCHEQUEBOOKISSUED " & _
                                  "(      P_BranchCode IN Number , " & _
                                  "    P_WorkingDate IN Date , " & _
                                  "    P_TOBranchCode IN Number, " & _
                                  "    io_CV1 IN OUT SYS_REFCURSOR " & _
                                  ") " & _
                                  " AS " & _
                                  " v_strSql VARCHAR (8000); " & _
                                  "v_err_code NUMBER; " & _
                                  "v_err_msg  VARCHAR2 (200); " & _
                                  "BEGIN " & _
                                  "     BEGIN" & _
                                  "         v_strSql  :=  'select m.branchcode,m.customernumber,m.acno as macno,a.alphacode as mactype,m.name, " & _
                                  "         cb.chequenumber as chequenumber,cb.pages,cb.issueddate,u1.alphacode as refopr, " & _
                                  "         u2.alphacode as refsup,a.AlphaCode,a.CurrencyCode " & _
                                  "         from accounts m, accounttype a, chequebook cb, users u1, users u2  " & _
                                  "         Where m.AcType = a.Code And m.acno = cb.acno and a.code = m.actype and " & _
                                  "         m.CurrencyCode = a.CurrencyCode  And cb.IssuedOperator = u1.Code And  " & _
                                  "         cb.IssuedSupervisor = u2.Code  and cb.indicator<>9 and cb.authorised=1 and cb.issueddate =''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || ''' '; " & _
                                  "         If P_TOBranchCode <> 9999 Then " & _
                                  "             v_strSql  :=  v_strSql || ' and m.branchcode between  ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' ';" & _
                                  "         END IF; " & _
                                  "             v_strSql  :=  v_strSql || ' ORDER BY m.branchcode,macno,chequenumber '; " & _
                                  "         OPEN io_CV1 FOR v_strSql;" & _
                                  "         Exception" & _
                                  "             WHEN OTHERS THEN" & _
                                  "                 v_err_code := SQLCODE;" & _
                                  "                 v_err_msg := SUBSTR (SQLERRM, 1, 200);" & _
                                  "                 RAISE_APPLICATION_ERROR (-20000, v_err_msg);" & _
                                  "     END;" & _
                                  "END; "

            ElseIf DBType = DataBaseTypeEnum.SqlServer Then
                ' An existing SQL Server procedure must be dropped before CREATE PROCEDURE can
                ' reuse the name.
                If Me.CheckStoredProcedureExists("LANVOVEX_REPEXCPCHEQUEBOOKISSUED") Then
                    Call DropStoredProcedure("LANVOVEX_REPEXCPCHEQUEBOOKISSUED")
                End If

                ' T-SQL text returning rows through sp_executesql, with 1 or 0 as the procedure
                ' return value. The branch range is appended only when @TOBranchCode is not 9999.
                qryChqBookIssued = " CREATE PROCEDURE [dbo].[LANVOVEX_REPEXCPCHEQUEBOOKISSUED] " & vbCrLf & _
                                   " ( " & vbCrLf & _
                                   " 	@BranchCode SMALLINT, " & vbCrLf & _
                                   " 	@WorkingDate DATETIME, " & vbCrLf & _
                                   "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                                   " 	)  " & vbCrLf & _
                                   " AS  " & vbCrLf & _
                                   " Declare @strSql nvarchar(4000) " & vbCrLf & _
                                   " SET NOCOUNT ON; " & vbCrLf & _
                                   " BEGIN TRY " & vbCrLf & _
                                   " 	BEGIN " & vbCrLf & _
                                   " 					SET @StrSql='select m.branchcode,m.customernumber,m.acno as macno,a.alphacode as mactype,m.name, " & vbCrLf & _
                                   " 							cb.chequenumber as chequenumber,cb.pages,cb.issueddate,u1.alphacode as refopr, " & vbCrLf & _
                                   " 							u2.alphacode as refsup,a.AlphaCode,a.CurrencyCode " & vbCrLf & _
                                   " 							from accounts m, accounttype a, chequebook cb, users u1, users u2  " & vbCrLf & _
                                   " 							Where m.AcType = a.Code And m.acno = cb.acno and a.code = m.actype and " & vbCrLf & _
                                   " 							m.CurrencyCode = a.CurrencyCode  And cb.IssuedOperator = u1.Code And  " & vbCrLf & _
                                   " 							cb.IssuedSupervisor = u2.Code  and cb.indicator<>9 and cb.authorised=1 and cb.issueddate =''' + convert(varchar(10),@WORKINGDATE,101) + ''' ' " & vbCrLf & _
                                   " 					if @TOBranchCode <> 9999  " & vbCrLf & _
                                   " 						Begin " & vbCrLf & _
                                   " 							set @strSql = @strSql + ' and m.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                                   " 						end " & vbCrLf & _
                                   " 					set @strSql = @strSql + ' ORDER BY m.branchcode,macno,chequenumber' " & vbCrLf & _
                                   " 					Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                                   " 	END " & vbCrLf & _
                                   " 	SET NOCOUNT OFF; " & vbCrLf & _
                                   " 	Return 1 " & vbCrLf & _
                                   " END TRY " & vbCrLf & _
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
                                   " 	Return 0 " & vbCrLf & _
                                   " END CATCH " & vbCrLf
            End If

            ' Both texts reach ExecuteQuery as single lines; a Nothing string throws here and
            ' lands in the Catch.
            ExecuteQuery(qryChqBookIssued.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Failure of the drop or the create is reported only as False.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs the report of cheque books deleted on the working date. It reads
    ''' chequebookdeletehistory rows with authorised = 1 and trndate equal to that date. The account
    ''' is matched on both acno and branch code, and the deleting operator and supervisor come from
    ''' delopr and delspr. startno and issuedate are aliased to chequenumber and issueddate, giving
    ''' the same twelve column names as the issued report.
    ''' </summary>
    Public Function CreateChqBookDeletedStoredProc() As Boolean
        Try
            Dim qryChqBookDeleted As String
            ' Any DBType other than Oracle gets the SQL Server text, unlike the issued report,
            ' which tests SqlServer explicitly.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.oracle Then

                ' The branch range filters on the account's branchcode while the reported
                ' branchcode comes from the history row; the join requires them to be equal, so
                ' the two agree. Ordering is by branch only, so order within a branch is left to
                ' the database.
                qryChqBookDeleted = "CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPCHEQUEBOOKDELETED " & _
                                     "(      P_BranchCode IN Number , " & _
                                     "    P_WorkingDate IN Date , " & _
                                     "    P_TOBranchCode IN Number, " & _
                                     "    io_CV1 IN OUT SYS_REFCURSOR " & _
                                     ") AS " & _
                                     " v_strSql VARCHAR (8000); " & _
                                     "v_err_code NUMBER; " & _
                                     "v_err_msg VARCHAR2 (200); " & _
                                     "BEGIN " & _
                                     "     BEGIN " & _
                                     "         v_strSql  :=  'select cd.branchcode,a.customernumber,a.acno as macno,a1.alphacode as mactype, " & _
                                     "          a.name,cd.startno as chequenumber,cd.pages,cd.issuedate as issueddate,u1.alphacode " & _
                                     "          as refopr, u2.alphacode as refsup,a1.AlphaCode,a1.CurrencyCode " & _
                                     "         from accounts a,accounttype a1,chequebookdeletehistory cd,users u1,users u2 " & _
                                     "          where(a.AcType = a1.Code And a.acno = cd.acno And a.BranchCode = cd.BranchCode) " & _
                                     "        and a.CurrencyCode = a1.CurrencyCode   and cd.delopr=u1.code and cd.delspr=u2.code " & _
                                     "          and cd.authorised=1 and cd.trndate=''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || ''' '; " & _
                                     "         If P_TOBranchCode <> 9999 Then " & _
                                     "             v_strSql  :=  v_strSql || ' and a.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & _
                                     "         END IF; " & _
                                     "             v_strSql  :=  v_strSql || ' order by a.branchcode '; " & _
                                     "         OPEN io_CV1 FOR v_strSql; " & _
                                     "         Exception " & _
                                     "        WHEN OTHERS THEN " & _
                                     "             v_err_code := SQLCODE; " & _
                                     "             v_err_msg := SUBSTR (SQLERRM, 1, 200); " & _
                                     "            RAISE_APPLICATION_ERROR (-20000, v_err_msg);" & _
                                     "      END;" & _
                                     " END; "
            Else

                ' Same drop-then-create sequence as the other SQL Server branches.
                If Me.CheckStoredProcedureExists("LANVOVEX_REPEXCPCHEQUEBOOKDELETED") Then
                    Call DropStoredProcedure("LANVOVEX_REPEXCPCHEQUEBOOKDELETED")
                End If

                ' T-SQL text with the same filters, the mm/dd/yyyy date literal and the str(x,4)
                ' branch padding, ordered by a.branchcode alone.
                qryChqBookDeleted = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPCHEQUEBOOKDELETED] " & vbCrLf & _
                                    " ( " & vbCrLf & _
                                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                                    " 	@WorkingDate DATETIME, " & vbCrLf & _
                                    "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                                    " 	) " & vbCrLf & _
                                    " AS  " & vbCrLf & _
                                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                                    " SET NOCOUNT ON; " & vbCrLf & _
                                    " BEGIN TRY " & vbCrLf & _
                                    " 	BEGIN " & vbCrLf & _
                                    " 				    SET @StrSql='select cd.branchcode,a.customernumber,a.acno as macno,a1.alphacode as mactype, " & vbCrLf & _
                                    " 							a.name,cd.startno as chequenumber,cd.pages,cd.issuedate as issueddate,u1.alphacode " & vbCrLf & _
                                    " 							as refopr, u2.alphacode as refsup,a1.AlphaCode,a1.CurrencyCode " & vbCrLf & _
                                    " 							from accounts a,accounttype a1,chequebookdeletehistory cd,users u1,users u2 " & vbCrLf & _
                                    " 							where a.AcType = a1.Code And a.acno = cd.acno And a.BranchCode = cd.BranchCode " & vbCrLf & _
                                    " 							and a.CurrencyCode = a1.CurrencyCode   and cd.delopr=u1.code and cd.delspr=u2.code " & vbCrLf & _
                                    " 							and cd.authorised=1 and cd.trndate=''' + convert(varchar(10),@WORKINGDATE,101) + ''' ' " & vbCrLf & _
                                    " 					if @TOBranchCode <> 9999  " & vbCrLf & _
                                    " 						Begin " & vbCrLf & _
                                    " 							set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                                    " 						end " & vbCrLf & _
                                    "                     set @strSql = @strSql + ' order by a.branchcode '  " & vbCrLf & _
                                    " 						Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                                    " 		END " & vbCrLf & _
                                    " 	SET NOCOUNT OFF; " & vbCrLf & _
                                    " 	Return 1 " & vbCrLf & _
                                    " END TRY " & vbCrLf & _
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
                                    " 	Return 0 " & vbCrLf & _
                                    " END CATCH " & vbCrLf
            End If
            ' Flattening removes vbCrLf from the SQL Server text; the Oracle text passes
            ' unchanged.
            ExecuteQuery(qryChqBookDeleted.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any exception, including a failed drop, becomes False with no detail kept.
            Return False
        End Try
    End Function

#End Region

End Class
