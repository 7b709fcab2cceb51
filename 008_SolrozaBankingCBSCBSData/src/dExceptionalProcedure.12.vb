' Installs four report stored procedures that list remarks, loan details, loan repayment schedules
' and limit accounts, each narrowed by an optional account number range and a branch range. Every
' method chooses a dialect from DBType. For Oracle it assembles a CREATE OR REPLACE procedure that
' returns rows through a SYS_REFCURSOR. For SQL Server it drops any existing procedure of that
' name, then builds a CREATE PROCEDURE that returns rows by running dynamic SQL. The text goes
' through the inherited ExecuteQuery with line breaks removed, and each method returns True on
' success and False on any exception. The Oracle and SQL Server procedure names differ, so callers
' must invoke the name that matches the database in use.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Transactions
Imports CrystalDecisions.Shared
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Type

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Creates the remarks report procedure. Returns True once ExecuteQuery completes and False if
    ''' building, dropping or creating throws. The exception itself is discarded, so callers learn
    ''' only the Boolean.
    ''' </summary>
    Public Function CreateNewACSubRemarksStoredProc() As Boolean
        ' Only the Oracle path uses the builder; the SQL Server path builds its text by string
        ' concatenation instead.
        Dim strCreateBuilder As New StringBuilder

        Try
            Dim strQuery As String

            ' Any DBType other than ORACLE takes the SQL Server path, so a further database type
            ' would receive T-SQL unless a branch is added here.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Fragments are appended with no separator, so each must start or end with
                ' whitespace; without the trailing spaces, tokens such as AS and the declarations
                ' would fuse into invalid PL/SQL. CREATE OR REPLACE overwrites an existing
                ' procedure, which is why this branch needs no existence check or drop.
                strCreateBuilder.Append(" CREATE OR REPLACE    PROCEDURE LANVOVEX_REPEXCPNewAcOpnSubRem  ")
                strCreateBuilder.Append("     (  ")
                strCreateBuilder.Append("         p_ExceptionReport IN NUMBER,  ")
                strCreateBuilder.Append("         p_BranchCode IN NUMBER,  ")
                strCreateBuilder.Append("         p_StAcno IN NUMBER,  ")
                strCreateBuilder.Append("         p_EnAcno IN NUMBER,  ")
                strCreateBuilder.Append("        p_TOBranchCode    IN NUMBER, ")
                ' The caller receives rows through this IN OUT ref cursor, which the body opens at
                ' its end on the assembled query text. On SQL Server the rows come back as a
                ' direct result set instead.
                strCreateBuilder.Append("        io_CV1 IN OUT SYS_REFCURSOR  ")
                strCreateBuilder.Append("     )  ")
                strCreateBuilder.Append("     AS  ")
                strCreateBuilder.Append("     v_strSql varchar(4000);   ")
                strCreateBuilder.Append("     v_err_code   NUMBER;   ")
                strCreateBuilder.Append("     v_err_msg    VARCHAR2 (200); ")
                strCreateBuilder.Append("     BEGIN   ")
                strCreateBuilder.Append("         BEGIN  ")
                ' The query is built as text and opened dynamically, so the numeric parameters
                ' become text by concatenation. For example, p_ExceptionReport 1, p_StAcno 100,
                ' p_EnAcno 200, p_BranchCode 3 and p_TOBranchCode 7 give ' select branchcode,acno,
                ' remarks from remarks  where acno between 100  and 200 and  branchcode between 3
                ' and  7  order by branchcode,auto '.
                strCreateBuilder.Append("                 v_strSql  := ' select branchcode,acno, remarks from remarks ';  ")
                ' Both branches leave the WHERE clause open, ending in ' where ' or ' and '; the
                ' branch condition appended below, or 1=1 for all branches, is what completes it.
                strCreateBuilder.Append("                 IF p_ExceptionReport = 1 THEN  ")
                strCreateBuilder.Append("                     v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' and ';  ")
                strCreateBuilder.Append("                 Else  ")
                strCreateBuilder.Append("                     v_strSql := v_strSql || ' where ';  ")
                strCreateBuilder.Append("                 END IF; ")
                ' A p_TOBranchCode of 9999 selects every branch and ignores p_BranchCode. The '
                ' 1=1 ' completes the WHERE left open by the previous step, so with
                ' p_ExceptionReport other than 1 the clause reads ' where  1=1 '.
                strCreateBuilder.Append("                 IF p_TOBranchCode <> 9999 THEN   ")
                strCreateBuilder.Append("                 v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                strCreateBuilder.Append("                 ELSE v_strSql := v_strSql || ' 1=1 ';  ")
                strCreateBuilder.Append("                 END IF; ")
                strCreateBuilder.Append("                      ")
                ' Rows are sorted by branchcode, and within each branch by the auto column.
                strCreateBuilder.Append("                v_strSql := v_strSql || ' order by branchcode,auto '; ")
                strCreateBuilder.Append("                open io_CV1 For v_strSql; ")
                strCreateBuilder.Append("        END;  ")
                ' Any error is caught here, including a failure to parse the dynamic text at OPEN.
                ' It is re-raised as application error -20000 with at most the first 200
                ' characters of SQLERRM, so the original Oracle error number does not reach the
                ' caller as such.
                strCreateBuilder.Append("    EXCEPTION                   ")
                strCreateBuilder.Append("        WHEN OTHERS                   ")
                strCreateBuilder.Append("        THEN               ")
                strCreateBuilder.Append("            v_err_code := SQLCODE;                   ")
                strCreateBuilder.Append("            v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                strCreateBuilder.Append("            RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                strCreateBuilder.Append("    END; ")

                strQuery = strCreateBuilder.ToString
            Else
                ' SQL Server's CREATE PROCEDURE fails when the name already exists, so an existing
                ' copy is dropped first. If the CREATE below then fails, the procedure stays
                ' absent and the method returns False.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPNewAcOpeningSubRemarks") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPNewAcOpeningSubRemarks")
                End If

                ' vbCrLf ends each line only for layout, because ExecuteQuery receives the text
                ' with every vbCrLf removed. Lines therefore keep leading whitespace, and a --
                ' comment added anywhere would swallow everything after it. In the dynamic SQL,
                ' STR right-justifies account numbers in 13 characters and branch codes in 4, so
                ' branch 3 becomes '   3' and 9999 just fits; a value wider than its width comes
                ' out as asterisks. The procedure returns 1 on success; CATCH re-raises the
                ' original message with its severity and state and returns 0.
                strQuery = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPNewAcOpeningSubRemarks] " & vbCrLf & _
" ( " & vbCrLf & _
" 	@ExceptionReport	TinyInt, " & vbCrLf & _
" 	@BranchCode SMALLINT, " & vbCrLf & _
" 	@StAcno	Numeric(15), " & vbCrLf & _
" 	@EnAcno	Numeric(15), " & vbCrLf & _
"     @TOBranchCode	SMALLINT " & vbCrLf & _
" ) " & vbCrLf & _
" AS " & vbCrLf & _
" Declare @strSql nvarchar(4000) " & vbCrLf & _
" SET NOCOUNT ON; " & vbCrLf & _
" BEGIN TRY " & vbCrLf & _
" 	BEGIN " & vbCrLf & _
" 			set @strSql  = ' select branchcode,acno, remarks from remarks ' " & vbCrLf & _
" 			if @ExceptionReport = 1 " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			Set @strSql = @strSql + ' where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf & _
" 		End " & vbCrLf & _
" 		Else " & vbCrLf & _
" 			Set @strSql = @strSql + ' where ' " & vbCrLf & _
" 			if @TOBranchCode <> 9999  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
" 		end	 " & vbCrLf & _
" 		else set @strSql = @strSql + ' 1=1 ' " & vbCrLf & _
" 				set @strSql = @strSql + ' order by branchcode,auto ' " & vbCrLf & _
" 			Execute SP_ExecuteSQL @strSql " & vbCrLf & _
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
            ' Removing vbCrLf leaves the Oracle text as built, since the builder never adds any,
            ' and joins the SQL Server lines into one statement. Any failure here lands in the
            ' Catch below.
            ExecuteQuery(strQuery.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' This Boolean is the only signal of a failed install; the message is neither logged
            ' nor passed on here.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the loan details report procedure, which gives one row per loan account with its
    ''' instalment, due and recovered amounts and a computed total of scheduled principal. It
    ''' follows the same True/False contract as the remarks method.
    ''' </summary>
    Public Function CreateNewACSubLoanDtlStoredProc() As Boolean
        Dim strCreateBuilder As New StringBuilder

        Try
            Dim strQuery As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' This Oracle name differs from the SQL Server name used further down, so each
                ' dialect's procedure is called by its own name.
                strCreateBuilder.Append("  CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPNewAcOpnSublndtl ")
                strCreateBuilder.Append("(  ")
                strCreateBuilder.Append("    p_ExceptionReport  IN  NUMBER,  ")
                strCreateBuilder.Append("    p_BranchCode IN NUMBER,  ")
                strCreateBuilder.Append("    p_ShowSecondDate IN NUMBER,  ")
                strCreateBuilder.Append("    p_ByteReportType IN NUMBER,  ")
                strCreateBuilder.Append("    p_StAcno  IN NUMBER,  ")
                strCreateBuilder.Append("    p_EnAcno  IN NUMBER ,  ")
                strCreateBuilder.Append("    p_TOBranchCode  IN NUMBER, ")
                strCreateBuilder.Append("    io_CV1 IN OUT SYS_REFCURSOR  ")
                strCreateBuilder.Append(")  ")
                strCreateBuilder.Append("AS  ")
                strCreateBuilder.Append("    v_strSql varchar(4000);   ")
                strCreateBuilder.Append("    v_err_code   NUMBER;   ")
                strCreateBuilder.Append("    v_err_msg    VARCHAR2 (200); ")
                ' These appends add nothing or only blanks; the declarations before BEGIN still
                ' rely on the trailing spaces of the preceding fragments.
                strCreateBuilder.Append("")
                strCreateBuilder.Append("  ")
                strCreateBuilder.Append("BEGIN   ")
                strCreateBuilder.Append("    BEGIN  ")
                ' This single PL/SQL string literal spans four appends, and the spaces at the
                ' fragment ends keep the column names apart. The correlated subquery sums
                ' principlebreakup over the repayment schedule rows with the same acno to give
                ' prinamt. It is null for a loan with no schedule rows, because SUM over no rows
                ' yields null.
                strCreateBuilder.Append("            v_strSql  := ' select branchcode,acno, instalmentamount, principle, dueprinciple, dueinterest, duecharges,   ")
                strCreateBuilder.Append("                recprinciple, recinterest, reccharges, firstinstdate, nextinstdate, numberofinst, dueinstalment,  ")
                strCreateBuilder.Append("                instfrequency, installmenttype, duepenal, recpenal, loanmaturitydate,(select sum(principlebreakup)   ")
                strCreateBuilder.Append("                from loanrepaymentsschedule where acno=loandetails.acno) as prinamt ';  ")
                ' There are three outcomes. ShowSecondDate 1 with ByteReportType other than 2 adds
                ' the RegionDateMSt equivalents of the first, next and maturity dates.
                ' ShowSecondDate other than 1 adds the same three column names as nulls.
                ' ShowSecondDate 1 with ByteReportType 2 adds neither, so the result has three
                ' fewer columns.
                strCreateBuilder.Append("            IF p_ShowSecondDate = 1 THEN   ")
                strCreateBuilder.Append("               IF p_ByteReportType <> 2 THEN   ")
                ' Each lookup is a scalar subquery. It yields null when no RegionDateMSt row
                ' matches the date, and fails at fetch time if more than one row matches.
                strCreateBuilder.Append("                v_strSql := v_strSql || ' , (Select regionDate From RegionDateMSt where Englishdate = firstinstdate ) as ofirstinstdate   ")
                strCreateBuilder.Append("                , (Select regionDate From RegionDateMSt where Englishdate = nextinstdate ) as onextinstdate   ")
                strCreateBuilder.Append("                , (Select regionDate From RegionDateMSt where Englishdate = loanmaturitydate ) as oloanmaturitydate  ';  ")
                strCreateBuilder.Append("                End IF; ")
                strCreateBuilder.Append("           else  ")
                strCreateBuilder.Append("               v_strSql := v_strSql || ' , Null as ofirstinstdate, Null as onextinstdate, Null as oloanmaturitydate ';  ")
                strCreateBuilder.Append("           End IF;  ")
                strCreateBuilder.Append("                v_strSql := v_strSql || ' from loandetails ';  ")
                ' Here the account range is added when p_ExceptionReport is anything but 1. For
                ' example, p_ExceptionReport 0, p_StAcno 500 and p_EnAcno 900 append ' where acno
                ' between 500  and 900 and ' before the branch condition. With 1, only the branch
                ' condition filters.
                strCreateBuilder.Append("           IF p_ExceptionReport <> 1 THEN  ")
                strCreateBuilder.Append("               v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' and ';  ")
                strCreateBuilder.Append("           Else  ")
                strCreateBuilder.Append("               v_strSql := v_strSql || ' where ';  ")
                strCreateBuilder.Append("           END IF; ")
                strCreateBuilder.Append("           IF p_TOBranchCode <> 9999 THEN   ")
                strCreateBuilder.Append("            v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                strCreateBuilder.Append("           ELSE v_strSql := v_strSql || ' 1=1 ';  ")
                strCreateBuilder.Append("           END IF; ")
                ' 'Order by' needs no leading space because both branch alternatives end in one.
                strCreateBuilder.Append("      v_strSql := v_strSql || 'Order by branchcode ';  ")
                strCreateBuilder.Append("        open io_CV1 For v_strSql; ")
                strCreateBuilder.Append("    END; ")
                strCreateBuilder.Append("    EXCEPTION                   ")
                strCreateBuilder.Append("   WHEN OTHERS                   ")
                strCreateBuilder.Append("   THEN               ")
                strCreateBuilder.Append("       v_err_code := SQLCODE;                   ")
                strCreateBuilder.Append("       v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                strCreateBuilder.Append("       RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                strCreateBuilder.Append("    END; ")


                strQuery = strCreateBuilder.ToString
            Else
                ' CheckStoredProcedureExists and DropStoredProcedure come from DataCommon and run
                ' inside the Try, so a failure in either also ends in False.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPNewAcOpeningSubloandetails") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPNewAcOpeningSubloandetails")
                End If

                ' The T-SQL form names the subquery column with prinamt= rather than AS; both give
                ' the same column name. The multi-line select literal becomes one line once vbCrLf
                ' is stripped. As in the Oracle text, the account range applies when
                ' @ExceptionReport is not 1, and ByteReportType 2 with ShowSecondDate 1 omits the
                ' three region-date columns.
                strQuery = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPNewAcOpeningSubloandetails] " & vbCrLf & _
" ( " & vbCrLf & _
" 	@ExceptionReport	TinyInt, " & vbCrLf & _
" 	@BranchCode SMALLINT, " & vbCrLf & _
" 	@ShowSecondDate	TinyInt, " & vbCrLf & _
" 	@ByteReportType	SMALLINT, " & vbCrLf & _
" 	@StAcno	Numeric(15), " & vbCrLf & _
" 	@EnAcno	Numeric(15) , " & vbCrLf & _
"     @TOBranchCode	SMALLINT " & vbCrLf & _
" ) " & vbCrLf & _
" AS " & vbCrLf & _
" Declare @strSql nvarchar(4000) " & vbCrLf & _
" SET NOCOUNT ON; " & vbCrLf & _
" BEGIN TRY " & vbCrLf & _
" 	BEGIN " & vbCrLf & _
" 			set @strSql  = ' select branchcode,acno, instalmentamount, principle, dueprinciple, dueinterest, duecharges,  " & vbCrLf & _
" 				recprinciple, recinterest, reccharges, firstinstdate, nextinstdate, numberofinst, dueinstalment, " & vbCrLf & _
" 				instfrequency, installmenttype, duepenal, recpenal, loanmaturitydate,prinamt=(select sum(principlebreakup)  " & vbCrLf & _
" 				from loanrepaymentsschedule where acno=loandetails.acno) ' " & vbCrLf & _
" 			if @ShowSecondDate = 1  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			if @ByteReportType <> 2  " & vbCrLf & _
" 			Begin " & vbCrLf & _
" 				set @strSql = @strSql + ' , (Select regionDate From RegionDateMSt where Englishdate = firstinstdate ) as ofirstinstdate  " & vbCrLf & _
" 	            , (Select regionDate From RegionDateMSt where Englishdate = nextinstdate ) as onextinstdate  " & vbCrLf & _
" 		        , (Select regionDate From RegionDateMSt where Englishdate = loanmaturitydate ) as oloanmaturitydate  ' " & vbCrLf & _
" 			End " & vbCrLf & _
" 		End			 " & vbCrLf & _
" 		else " & vbCrLf & _
" 			Begin " & vbCrLf & _
" 				set @strSql = @strSql + ' , Null as ofirstinstdate, Null as onextinstdate, Null as oloanmaturitydate ' " & vbCrLf & _
" 			End " & vbCrLf & _
" 				set @strSql = @strSql + ' from loandetails ' " & vbCrLf & _
" 				if @ExceptionReport <> 1 " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			Set @strSql = @strSql + ' where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf & _
" 		End " & vbCrLf & _
" 		Else " & vbCrLf & _
" 			Set @strSql = @strSql + ' where ' " & vbCrLf & _
"  	if @TOBranchCode <> 9999  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
" 		end	 " & vbCrLf & _
" 		else set @strSql = @strSql + ' 1=1 ' " & vbCrLf & _
"         set @strSql = @strSql + 'Order by branchcode ' " & vbCrLf & _
" 			Execute SP_ExecuteSQL @strSql " & vbCrLf & _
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
            ExecuteQuery(strQuery.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the repayment schedule report procedure, which returns one row per schedule entry.
    ''' Ordering by branchcode, acno and serialno keeps each account's instalments together and in
    ''' serial order.
    ''' </summary>
    Public Function CreateNewACSubLoanrepaymentStoredProc() As Boolean
        Dim strCreateBuilder As New StringBuilder

        Try
            Dim strQuery As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The name fragment needs no trailing space, because the next fragment starts with
                ' one.
                strCreateBuilder.Append("  CREATE OR REPLACE  PROCEDURE LANVOVEX_REPEXCPNewAcOpSublnrepay")
                strCreateBuilder.Append(" (  ")
                strCreateBuilder.Append("     p_ExceptionReport IN NUMBER,  ")
                strCreateBuilder.Append("     p_BranchCode IN NUMBER,  ")
                strCreateBuilder.Append("     p_ShowSecondDate IN NUMBER,  ")
                strCreateBuilder.Append("     p_ByteReportType IN NUMBER,  ")
                strCreateBuilder.Append("     p_StAcno IN NUMBER,  ")
                strCreateBuilder.Append("     p_EnAcno IN  NUMBER,  ")
                strCreateBuilder.Append("     p_TOBranchCode IN NUMBER, ")
                strCreateBuilder.Append("     io_CV1 IN OUT SYS_REFCURSOR  ")
                strCreateBuilder.Append(" )  ")
                strCreateBuilder.Append(" AS  ")
                strCreateBuilder.Append("  ")
                strCreateBuilder.Append("       v_strSql varchar(4000); ")
                strCreateBuilder.Append(" v_err_code   NUMBER;   ")
                strCreateBuilder.Append(" v_err_msg    VARCHAR2 (200); ")
                strCreateBuilder.Append(" BEGIN  ")
                strCreateBuilder.Append("     BEGIN  ")
                ' Besides the key columns, each row carries the instalment date, amount and
                ' remaining principal balance for one schedule entry.
                strCreateBuilder.Append("             v_strSql  := ' select branchcode,acno, serialNo, InstalmentDate, amount, balanceprincipal ';  ")
                ' With ShowSecondDate 1 and ByteReportType 2, oInstalmentDate is left out entirely
                ' rather than returned as null. Report layouts bound to that column must allow for
                ' its absence.
                strCreateBuilder.Append("         IF p_ShowSecondDate = 1 THEN   ")
                strCreateBuilder.Append("            if p_ByteReportType <> 2 THEN   ")
                strCreateBuilder.Append("                v_strSql := v_strSql || ' , (Select RegionDate From RegionDateMst where EnglishDate =InstalmentDate ) as oInstalmentDate  ';  ")
                strCreateBuilder.Append("             End IF;  ")
                strCreateBuilder.Append("         else  ")
                strCreateBuilder.Append("             v_strSql := v_strSql || ' , Null as oInstalmentDate ';  ")
                strCreateBuilder.Append("         End IF;  ")
                strCreateBuilder.Append("         v_strSql := v_strSql || ' from loanrepaymentsschedule ';  ")
                ' The account range applies only when p_ExceptionReport is 1; otherwise every
                ' account in the branch range is listed.
                strCreateBuilder.Append("        if p_ExceptionReport = 1 THEN  ")
                strCreateBuilder.Append("            v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' and ';  ")
                strCreateBuilder.Append("        Else  ")
                strCreateBuilder.Append("             v_strSql := v_strSql || ' where '; ")
                strCreateBuilder.Append("        end if;  ")
                strCreateBuilder.Append("        if p_TOBranchCode <> 9999 THEN   ")
                strCreateBuilder.Append("          v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                strCreateBuilder.Append("        else v_strSql := v_strSql || ' 1=1 ';  ")
                strCreateBuilder.Append("        end IF;      ")
                ' The ORDER BY is appended after the branch condition, so it always follows a
                ' complete WHERE clause.
                strCreateBuilder.Append("        v_strSql := v_strSql || ' order by  branchcode,acno,serialno ';      ")
                strCreateBuilder.Append("              OPEN io_CV1 For    v_strSql;  ")
                strCreateBuilder.Append("     END;  ")
                strCreateBuilder.Append("    EXCEPTION                   ")
                strCreateBuilder.Append("    WHEN OTHERS                   ")
                strCreateBuilder.Append("    THEN               ")
                strCreateBuilder.Append("        v_err_code := SQLCODE;                   ")
                strCreateBuilder.Append("        v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                strCreateBuilder.Append("        RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                strCreateBuilder.Append("    END; ")

                strQuery = strCreateBuilder.ToString
            Else
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPNewAcOpeningSubloanrepayment") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPNewAcOpeningSubloanrepayment")
                End If

                ' The body mirrors the Oracle branch above, except that rows come back from
                ' SP_ExecuteSQL as a result set and account numbers pass through STR with width
                ' 13.
                strQuery = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPNewAcOpeningSubloanrepayment] " & vbCrLf & _
" ( " & vbCrLf & _
" 	@ExceptionReport	TinyInt, " & vbCrLf & _
" 	@BranchCode SMALLINT, " & vbCrLf & _
" 	@ShowSecondDate	TinyInt, " & vbCrLf & _
" 	@ByteReportType	SMALLINT, " & vbCrLf & _
" 	@StAcno	Numeric(15), " & vbCrLf & _
" 	@EnAcno	Numeric(15), " & vbCrLf & _
"     @TOBranchCode	SMALLINT " & vbCrLf & _
" ) " & vbCrLf & _
" AS " & vbCrLf & _
" Declare @strSql nvarchar(4000) " & vbCrLf & _
" SET NOCOUNT ON; " & vbCrLf & _
" BEGIN TRY " & vbCrLf & _
" 	BEGIN " & vbCrLf & _
" 			set @strSql  = ' select branchcode,acno, serialNo, InstalmentDate, amount, balanceprincipal ' " & vbCrLf & _
" 				if @ShowSecondDate = 1  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			if @ByteReportType <> 2  " & vbCrLf & _
" 			Begin " & vbCrLf & _
" 				set @strSql = @strSql + ' , (Select RegionDate From RegionDateMst where EnglishDate =InstalmentDate ) as oInstalmentDate  ' " & vbCrLf & _
" 			End " & vbCrLf & _
" 		End			 " & vbCrLf & _
" 		else " & vbCrLf & _
" 			Begin " & vbCrLf & _
" 				set @strSql = @strSql + ' , Null as oInstalmentDate ' " & vbCrLf & _
" 			End " & vbCrLf & _
" 					set @strSql = @strSql + ' from loanrepaymentsschedule ' " & vbCrLf & _
" 			if @ExceptionReport = 1 " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			Set @strSql = @strSql + ' where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf & _
" 		End " & vbCrLf & _
" 		Else " & vbCrLf & _
" 			Set @strSql = @strSql + ' where ' " & vbCrLf & _
" 		if @TOBranchCode <> 9999  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
" 		end	 " & vbCrLf & _
" 		else set @strSql = @strSql + ' 1=1 ' " & vbCrLf & _
" 				set @strSql = @strSql + ' order by  branchcode,acno,serialno '	 " & vbCrLf & _
" 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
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
"     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
"     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
"     @ErrorState = ERROR_STATE(); " & vbCrLf & _
" 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
" 	Return 0 " & vbCrLf & _
" END CATCH " & vbCrLf
            End If
            ExecuteQuery(strQuery.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the limit account report procedure, which collapses all limit rows of an account
    ''' into one summary row per branch and account. It can optionally keep only limits whose
    ''' renewal date is on or after a given transaction date.
    ''' </summary>
    Public Function CreateNewACSubLimitStoredProc() As Boolean
        Dim strCreateBuilder As New StringBuilder

        Try
            Dim strQuery As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strCreateBuilder.Append("CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPNewAcOpSubLimAcc ")
                strCreateBuilder.Append(" (")
                strCreateBuilder.Append(" p_ExceptionReport IN NUMBER,")
                strCreateBuilder.Append(" p_BranchCode IN NUMBER,")
                strCreateBuilder.Append(" p_ShowSecondDate IN NUMBER,")
                strCreateBuilder.Append(" p_ByteReportType IN NUMBER,")
                strCreateBuilder.Append(" p_StAcno IN    NUMbER,")
                strCreateBuilder.Append(" p_EnAcno IN    NUMBER,")
                ' p_strDPChkLmtCond and p_TrnDate act only together. When the flag is 1, rows with
                ' renewaldate before p_TrnDate are removed before grouping, so the sums and
                ' minimums cover only the remaining limits.
                strCreateBuilder.Append(" p_strDPChkLmtCond IN NUMBER,")
                strCreateBuilder.Append(" p_TrnDate IN DATE,")
                strCreateBuilder.Append(" p_TOBranchCode IN NUMBER,")
                strCreateBuilder.Append(" io_CV1 IN OUT SYS_REFCURSOR")
                strCreateBuilder.Append(" )")
                strCreateBuilder.Append(" AS")
                strCreateBuilder.Append(" v_strSql varchar(4000);")
                strCreateBuilder.Append(" v_err_code   NUMBER;")
                strCreateBuilder.Append(" v_err_msg    VARCHAR2 (200);")
                strCreateBuilder.Append(" BEGIN")
                strCreateBuilder.Append(" BEGIN")
                ' Suppose an account has limits of 100 and 50 with drawing powers of 80 and 40. It
                ' yields one row with lmtamt 150 and dp 120, plus the earliest renewal and
                ' document renewal dates. securitydescr comes from the limit with LimitNumber 1
                ' and is null when the account has none.
                strCreateBuilder.Append(" v_strSql  := ' select branchcode,acno,sum(amount) as lmtamt,sum(drawingpower) as dp,min(renewaldate) as lmtrendate,min(docrenewaldate) as docrendate, (select descr from securitynature s, limitaccount l1 where s.code=l1.SecurityCode and l1.acno=a.acno and l1.LimitNumber=1) as securitydescr  ';")
                strCreateBuilder.Append(" IF p_ShowSecondDate = 1 THEN ")
                strCreateBuilder.Append(" IF p_ByteReportType <> 2 THEN")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' , (Select RegionDate From RegionDateMst where EnglishDate = (Select min(renewaldate) from")
                strCreateBuilder.Append(" limitaccount l where l.acno = a.acno group by acno)) as orenewaldate , (Select RegionDate")
                strCreateBuilder.Append(" From RegionDateMst where EnglishDate = (Select min(docrenewaldate) from limitaccount l ")
                strCreateBuilder.Append(" where l.acno = a.acno group by acno)) as odocrenewaldate   '; ")
                strCreateBuilder.Append(" End IF;")
                strCreateBuilder.Append(" else")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' , Null as orenewaldate, Null as odocrenewaldate ';")
                strCreateBuilder.Append(" End IF;")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' from limitaccount a  ';")
                ' The account range is added only when p_ExceptionReport is 1, as in the remarks
                ' and repayment procedures.
                strCreateBuilder.Append(" IF p_ExceptionReport = 1 THEN ")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' and ';")
                strCreateBuilder.Append(" Else")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' where ';")
                strCreateBuilder.Append(" end if;")
                strCreateBuilder.Append(" if  p_TOBranchCode <> 9999 THEN")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                strCreateBuilder.Append(" else v_strSql := v_strSql || ' 1=1 ';")
                strCreateBuilder.Append(" end IF;")
                ' to_char renders p_TrnDate as DD-MON-YYYY, and the doubled quotes become single
                ' quotes around it in the dynamic SQL. Oracle then converts that text back to a
                ' date to compare with renewaldate, and the time of day is dropped. The condition
                ' follows the branch part, which always completes the WHERE.
                strCreateBuilder.Append(" if p_strDPChkLmtCond = 1 THEN")
                strCreateBuilder.Append(" v_strSql := v_strSql || ' and renewaldate>=''' || to_char(p_TrnDate,'DD-MON-YYYY') || ''' ';")
                strCreateBuilder.Append(" End IF;")
                ' Grouping by both branchcode and acno gives one row per account. Any new
                ' non-aggregated column must appear here or sit inside a subquery correlated on
                ' acno.
                strCreateBuilder.Append(" v_strSql := v_strSql || ' group by branchcode,acno ';")
                strCreateBuilder.Append(" OPEN io_CV1 For    v_strSql;")
                strCreateBuilder.Append("  END; ")
                strCreateBuilder.Append(" EXCEPTION")
                strCreateBuilder.Append(" WHEN OTHERS")
                strCreateBuilder.Append(" THEN")
                strCreateBuilder.Append(" v_err_code := SQLCODE;")
                strCreateBuilder.Append(" v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                strCreateBuilder.Append(" RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                strCreateBuilder.Append("  END;")



                strQuery = strCreateBuilder.ToString
            Else
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPNewAcOpeningSubLimitAccount") Then
                    DropStoredProcedure("LANVOVEX_REPEXCPNewAcOpeningSubLimitAccount")
                End If

                ' On SQL Server, convert style 101 renders @TrnDate as mm/dd/yyyy in ten
                ' characters. Its time part is dropped, so renewaldate is compared against the
                ' start of that day. The doubled quotes in the T-SQL literal produce single quotes
                ' in the dynamic text.
                strQuery = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPNewAcOpeningSubLimitAccount] " & vbCrLf & _
" ( " & vbCrLf & _
" 	@ExceptionReport	TinyInt, " & vbCrLf & _
" 	@BranchCode SMALLINT, " & vbCrLf & _
" 	@ShowSecondDate	TinyInt, " & vbCrLf & _
" 	@ByteReportType	SMALLINT, " & vbCrLf & _
" 	@StAcno	Numeric(15), " & vbCrLf & _
" 	@EnAcno	Numeric(15), " & vbCrLf & _
" 	@strDPChkLmtCond TinyInt, " & vbCrLf & _
" 	@TrnDate	Datetime, " & vbCrLf & _
"     @TOBranchCode	SMALLINT " & vbCrLf & _
" ) " & vbCrLf & _
" AS " & vbCrLf & _
" Declare @strSql nvarchar(4000) " & vbCrLf & _
" SET NOCOUNT ON; " & vbCrLf & _
" BEGIN TRY " & vbCrLf & _
" 	BEGIN " & vbCrLf & _
" 			set @strSql  = ' select branchcode,acno,sum(amount) as lmtamt,sum(drawingpower) as dp,min(renewaldate) as lmtrendate,min(docrenewaldate) as docrendate, (select descr from securitynature s, limitaccount l1 where s.code=l1.SecurityCode and l1.acno=a.acno and l1.LimitNumber=1) as securitydescr ' " & vbCrLf & _
" 			if @ShowSecondDate = 1  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			if @ByteReportType <> 2  " & vbCrLf & _
" 			Begin " & vbCrLf & _
" 				set @strSql = @strSql + ' , (Select RegionDate From RegionDateMst where EnglishDate = (Select min(renewaldate) from  " & vbCrLf & _
" 					limitaccount l where l.acno = a.acno group by acno)) as orenewaldate , (Select RegionDate  " & vbCrLf & _
" 					From RegionDateMst where EnglishDate = (Select min(docrenewaldate) from limitaccount l  " & vbCrLf & _
" 					where l.acno = a.acno group by acno)) as odocrenewaldate   ' " & vbCrLf & _
" 			End " & vbCrLf & _
" 		End			 " & vbCrLf & _
" 		else " & vbCrLf & _
" 			Begin " & vbCrLf & _
" 				set @strSql = @strSql + ' , Null as orenewaldate, Null as odocrenewaldate ' " & vbCrLf & _
" 			End " & vbCrLf & _
" 				set @strSql = @strSql + ' from limitaccount a  ' " & vbCrLf & _
" 			if @ExceptionReport = 1 " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			Set @strSql = @strSql + ' where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf & _
" 		End " & vbCrLf & _
" 		Else " & vbCrLf & _
" 			Set @strSql = @strSql + ' where ' " & vbCrLf & _
" 		if  @TOBranchCode <> 9999  " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
" 		end " & vbCrLf & _
" 		else set @strSql = @strSql + ' 1=1 ' " & vbCrLf & _
" 			if @strDPChkLmtCond = 1 " & vbCrLf & _
" 		Begin " & vbCrLf & _
" 			Set @strSql = @strSql + ' and renewaldate>=''' + convert(varchar(10),@TrnDate,101) + ''' ' " & vbCrLf & _
" 		End	 " & vbCrLf & _
" 				set @strSql = @strSql + ' group by branchcode,acno '	 " & vbCrLf & _
" 			Execute SP_ExecuteSQL @strSql " & vbCrLf & _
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
            ' A failure from this last create returns False just like the other three methods, so
            ' a caller installing all four learns which one failed only by checking each result.
            ExecuteQuery(strQuery.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
