' Installs report procedures on either Oracle or SQL Server. Each public function reads DBType,
' builds the full CREATE statement for that engine as one string, and sends it once through
' ExecuteQuery. Any exception is caught and turned into a False return. Oracle text uses CREATE OR
' REPLACE; for SQL Server an existing procedure is first removed with CheckStoredProcedureExists
' and DropStoredProcedure. Each installed procedure assembles its SELECT as text at run time and
' returns rows through a SYS_REFCURSOR on Oracle or the sp_executesql result set on SQL Server.
' The functions keep no fields of their own, so they can be called in any order and repeated.
Imports System.Data.OracleClient
Imports System.Text
Imports Solroza.Banking.CBS.Enums

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Installs the procedure that lists limit accounts with authorised = 0 and limit and account
    ''' status other than 9 whose renewaldate or docrenewaldate equals the given transaction date.
    ''' Each row has the limit and security nature descriptions in the requested language and the
    ''' operator and supervisor alphacodes. The Oracle procedure is named
    ''' VSTL_REPEXCPLimitDocRenewalDue and the SQL Server one VSTL_REPEXCPLimitDocumentRenewalDue,
    ''' so a caller must use the name that matches the engine.
    ''' </summary>
    Public Function CreateLimitDocumentRenewalDue() As Boolean
        Try

            ' Both branches assign the complete DDL text here, so ExecuteQuery always receives a
            ' value.
            Dim strProcedure As String

            ' On Oracle, CREATE OR REPLACE overwrites an existing procedure in place, so this
            ' branch needs no existence check or drop.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The date is written with to_char 'DD-MON-YYYY', and the tripled quotes make it a
                ' quoted literal in the dynamic SQL, so the comparison relies on Oracle converting
                ' that text back to a date. Dynamic SQL binds by position, which is why USING
                ' passes p_sLang twice, once each for :p_Lang1 and :p_Lang2. The branch range is
                ' added only when p_TOBranchCode is not 9999; for 1 and 20 it appends "and
                ' l.branchcode between 1 and 20". Any error is raised again as -20000 with the
                ' first 200 characters of SQLERRM.
                strProcedure = "  Create Or Replace PROCEDURE VSTL_REPEXCPLimitDocRenewalDue  " & _
                            "(  " & _
                            "    p_BranchCode IN NUMBER,  " & _
                            "    p_sLang IN VARCHAR,  " & _
                            "    p_TrnDate IN DATE,  " & _
                            "    p_TOBranchCode  IN NUMBER,  " & _
                            "io_CV1 IN OUT SYS_REFCURSOR  " & _
                            ")  " & _
                            "AS  " & _
                            "v_strSql varchar(4000);  " & _
                            "v_err_code   NUMBER;  " & _
                            "v_err_msg    VARCHAR2 (200);  " & _
                            "BEGIN  " & _
                            "     BEGIN  " & _
                            "		v_strSql  := ' select a.alphacode as actype,l.acno as lacno,b.name,l.amount, l.stockvalue,l.margin as marginpercentage,  " & _
                            "		l.drawingpower,l.renewaldate,  l.stockrenewaldate,l.docrenewaldate,l.operator,l.supervisor,   " & _
                            "		l.insprenewaldate,ln.descr as limitnature,sn.descr as securitynature,  l.inspby ,   " & _
                            "		Null as particulars,op.alphacode as opr,sp.alphacode as sup,a.currencyCOde,l.branchcode  " & _
                            "		from limitaccount l  " & _
                            "		LEFT OUTER JOIN limitnature ln ON l.limitnature=ln.Code and ln.langid = :p_Lang1  " & _
                            "		LEFT OUTER JOIN securitynature sn ON l.securityCode=sn.Code and sn.langid = :p_Lang2  " & _
                            "		,accounttype a,accountmaster m,accounts b,users op,users sp  " & _
                            "		Where l.acno = b.acno And l.acno = m.acno And b.AcType = a.Code and a.CurrencyCode = b.CurrencyCode   " & _
                            "		and l.operator=op.code and l.supervisor=sp.code  and l.authorised = 0 and NVL(l.status,0) <>9  " & _
                            "		and NVL(B.status,0) <> 9  " & _
                            "		and ((l.renewaldate =''' || to_char(p_TrnDate,'DD-MON-YYYY') || '''  " & _
                            "		or l.docrenewaldate =''' || to_char(p_TrnDate,'DD-MON-YYYY') || '''))';  " & _
                            "		IF p_TOBranchCode <> 9999 THEN  " & _
                            "		    v_strSql := v_strSql || ' and l.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || '  ';  " & _
                            "		END IF;  " & _
                            "		    v_strSql := v_strSql || ' order by l.branchcode,l.acno ';  " & _
                            "		OPEN io_CV1 For v_strSql USING p_sLang, p_sLang;  " & _
                            "		END;   " & _
                            "   EXCEPTION  " & _
                            "      WHEN OTHERS  " & _
                            "          THEN  " & _
                            "          v_err_code := SQLCODE;  " & _
                            "          v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & _
                            "	        RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " & _
                            "	  END;   "
        Else
            ' SQL Server's plain CREATE PROCEDURE fails if the name exists, so the old procedure
            ' is dropped first. If the CREATE then fails, the procedure stays absent and the
            ' method returns False.
            If CheckStoredProcedureExists("VSTL_REPEXCPLimitDocumentRenewalDue") Then
                DropStoredProcedure("VSTL_REPEXCPLimitDocumentRenewalDue")
            End If
                ' CONVERT style 101 writes the date as mm/dd/yyyy before it is spliced in as a
                ' literal. STR(@BranchCode,4) right-aligns to four characters, so 5 becomes '
                ' 5', and a value too wide for four characters comes out as asterisks.
                ' sp_executesql declares @sLang once and both joins refer to it by name. The
                ' procedure returns 1 on success; CATCH raises the error again with its original
                ' message, severity and state, then returns 0.
                strProcedure = "  Create PROCEDURE [dbo].[VSTL_REPEXCPLimitDocumentRenewalDue] " & vbCrLf & _
                              " ( " & vbCrLf & _
                              "     @BranchCode	SMALLINT, " & vbCrLf & _
                              "     @sLang	varchar(25), " & vbCrLf & _
                              "     @TrnDate	Datetime , " & vbCrLf & _
                              "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                              " ) " & vbCrLf & _
                              " with ENCRYPTION " & vbCrLf & _
                              " AS " & vbCrLf & _
                              " Declare @strSql nvarchar(4000) " & vbCrLf & _
                              " SET NOCOUNT ON; " & vbCrLf & _
                              " BEGIN TRY " & vbCrLf & _
                              "     BEGIN " & vbCrLf & _
                              " 		set @strSql  = ' select a.alphacode as actype,l.acno as lacno,b.name,l.amount, l.stockvalue,l.margin as marginpercentage, " & vbCrLf & _
                              " 		l.drawingpower,l.renewaldate,  l.stockrenewaldate,l.docrenewaldate,l.operator,l.supervisor,  " & vbCrLf & _
                              " 		l.insprenewaldate,ln.descr as limitnature,sn.descr as securitynature,  l.inspby ,  " & vbCrLf & _
                              " 		Null as particulars,op.alphacode as opr,sp.alphacode as sup,a.currencyCOde ,l.branchcode " & vbCrLf & _
                              " 		from limitaccount l " & vbCrLf & _
                              " 		LEFT OUTER JOIN limitnature ln ON l.limitnature=ln.Code and ln.langid = @sLang  " & vbCrLf & _
                              " 		LEFT OUTER JOIN securitynature sn ON l.securityCode=sn.Code and sn.langid = @sLang " & vbCrLf & _
                              " 		,accounttype a,accountmaster m,accounts b,users op,users sp  " & vbCrLf & _
                              " 		Where l.acno = b.acno And l.acno = m.acno And b.AcType = a.Code and a.CurrencyCode = b.CurrencyCode   " & vbCrLf & _
                              " 		and l.operator=op.code and l.supervisor=sp.code  and l.authorised = 0 and IsNull(l.status,0) <>9  " & vbCrLf & _
                              " 		and IsNull(B.status,0) <> 9  " & vbCrLf & _
                              " 		and ((l.renewaldate =''' + convert(varchar(10),@TrnDate,101) + '''  " & vbCrLf & _
                              " 		or l.docrenewaldate =''' + convert(varchar(10),@TrnDate,101) + '''))' " & vbCrLf & _
                              " 		if @TOBranchCode <> 9999  " & vbCrLf & _
                              " 		    Begin " & vbCrLf & _
                              " 		        set @strSql = @strSql + ' and l.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + '  ' " & vbCrLf & _
                              " 		    end " & vbCrLf & _
                              " 		set @strSql = @strSql + ' order by l.branchcode,l.acno ' " & vbCrLf & _
                              " 		Execute SP_ExecuteSQL @strSql, N'@sLang varchar(25)', @sLang " & vbCrLf & _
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
            ' Line breaks are removed before the text runs. The fragments carry spaces at their
            ' joins, so words on neighbouring lines stay separated. The Oracle text has no vbCrLf,
            ' so for Oracle this Replace changes nothing.
            ExecuteQuery(strProcedure.Replace(vbCrLf, ""), True, 180)
            ' True means only that ExecuteQuery returned without throwing.
            Return True
        Catch ex As Exception
            ' Every exception, whether from the drop, the create or the connection, is swallowed
            ' here. The caller sees only False and the message is discarded.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Installs VSTL_REPEXCPTEMPODDTEXP under the same name on both engines. It lists accounts in
    ''' the branch range that have a limit account row, a negative clearbalance and at least one
    ''' authorised daily transaction with status 0. trnamt is the sum of those transactions with
    ''' crdr 1, 2 or 3 minus the sum with crdr 4, 5 or 6; for example, 500 and 800 give -300. Rows
    ''' are ordered by branch, currency and account number.
    ''' </summary>
    Public Function CreateTemporaryODDateExpried() As Boolean
        Try

            ' Holds the DDL for whichever engine is active.
            Dim strProcedure As String

            ' Unlike the renewal and inspection procedures, this one has no 9999 test. The branch
            ' range is always applied, so 9999 simply becomes the upper bound of a BETWEEN.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The range is written three times: on the accounts, on the dailytransactions
                ' subquery, and again just before P_CondParam. P_CondParam is spliced in unchanged
                ' before the closing parenthesis of the inline view ab. It must therefore be empty
                ' or a valid continuation of that WHERE clause starting with a connector such as
                ' "and". Oracle's || treats NULL as an empty string, so a NULL condition adds
                ' nothing. The cursor is opened without USING because every value is already
                ' inlined as text.
                strProcedure = "CREATE OR REPLACE PROCEDURE VSTL_REPEXCPTEMPODDTEXP " & _
                       " (P_BranchCode IN Number , P_CondParam IN varchar2 , P_TOBranchCode IN  Number, io_CV1 IN OUT SYS_REFCURSOR   ) AS " & _
                       " v_strSql VARCHAR (8000); " & _
                       " v_err_code  NUMBER; " & _
                       " v_err_msg  VARCHAR2 (200); " & _
                       " BEGIN BEGIN " & _
                       " v_strSql  :=  ' select at.alphacode,at.currencycode,ab.customernumber as CustNo,ab.branchcode,ab.bname,   " & _
                       "ab.acno,ab.name AS Pname,  (ab.cramt-ab.dramt) as trnamt,ab.balance as openingbalance,   ab.clearbalance as todamt  " & _
                       "from(select a.CurrencyCode ,a.actype,a.branchcode   ,b.name as bname,a.customernumber,a.acno,a.name,a.openingbalance as balance,    " & _
                       "NVL((select sum(amount) from dailytransactions where crdr in (1,2,3) and   acno=a.acno and authorised=1 and " & _
                       "NVL(status,0)=0),0) as cramt," & _
                       " NVL((select sum(amount)   from dailytransactions where crdr in (4,5,6) and acno=a.acno and authorised=1 and   " & _
                       "NVL(status,0)=0),0) as dramt, am.clearbalance   from accounts a,accountmaster am,branchmaster b,limitAccount lm   " & _
                       "where a.acno=am.acno and a.branchcode between  ' || P_BranchCode || ' and ' || P_TOBranchCode || ' and a.branchcode=b.code and   " & _
                       "a.acno = lm.acno And am.acno = lm.acno And a.branchCode = lm.branchcode  and a.acno in (select distinct(acno) " & _
                       "from dailytransactions where authorised=1   and NVL(status,0)=0 and branchcode between  ' || P_BranchCode || ' and ' || P_TOBranchCode || ' )and  am.clearbalance<0 " & _
                       " and   A.branchcode between  ' || P_BranchCode || ' and ' || P_TOBranchCode || ' ' || P_CondParam || ' )ab,accounttype at where ab.actype=at.code and   ab.CurrencyCode = at.CurrencyCode '; " & _
                       "	 v_strSql  :=  v_strSql || ' ORDER BY ab.branchcode,at.CurrencyCode,ab.AcNo  ';  " & _
                       "OPEN io_CV1 FOR v_strSql; " & _
                       "Exception " & _
                       " WHEN OTHERS  " & _
                       "THEN  " & _
                       "v_err_code := SQLCODE;  " & _
                       "v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & _
                       "RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " & _
                       "END;  " & _
                       "END; "
            Else
                ' Drops the existing SQL Server procedure so the plain CREATE below can succeed.
                If CheckStoredProcedureExists("VSTL_REPEXCPTEMPODDTEXP") Then
                    DropStoredProcedure("VSTL_REPEXCPTEMPODDTEXP")
                End If
                ' The alias form cramt = isnull(...) turns an account with no matching credits or
                ' debits into 0 rather than NULL, so trnamt stays numeric. SQL Server's + yields
                ' NULL when @CondParam is NULL under the default CONCAT_NULL_YIELDS_NULL setting,
                ' so callers pass an empty string when there is no extra condition. The CATCH
                ' block behaves like the renewal procedure's.
                strProcedure = "  Create PROCEDURE [dbo].[VSTL_REPEXCPTEMPODDTEXP] " & vbCrLf & _
                               " ( " & vbCrLf & _
                               "     @BranchCode SMALLINT, " & vbCrLf & _
                               "     @CondParam Varchar(500), " & vbCrLf & _
                               "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                               " ) " & vbCrLf & _
                               " with ENCRYPTION " & vbCrLf & _
                               " AS " & vbCrLf & _
                               " Declare @strSql nvarchar(4000) " & vbCrLf & _
                               " SET NOCOUNT ON; " & vbCrLf & _
                               " BEGIN TRY " & vbCrLf & _
                               "     BEGIN " & vbCrLf & _
                               " 		set @strSql=' select at.alphacode,at.currencycode,ab.customernumber as CustNo,ab.branchcode,ab.bname, " & vbCrLf & _
                               " 		ab.acno,ab.name AS Pname,  (ab.cramt-ab.dramt) as trnamt,ab.balance as openingbalance, " & vbCrLf & _
                               " 		ab.clearbalance as todamt  from(select a.CurrencyCode ,a.actype,a.branchcode " & vbCrLf & _
                               " 		,b.name as bname,a.customernumber,a.acno,a.name,a.openingbalance as balance,  " & vbCrLf & _
                               " 		cramt=isnull((select sum(amount) from dailytransactions where crdr in (1,2,3) and " & vbCrLf & _
                               " 		acno=a.acno and authorised=1 and IsNull(status,0)=0),0), dramt=isnull((select sum(amount) " & vbCrLf & _
                               " 		from dailytransactions where crdr in (4,5,6) and acno=a.acno and authorised=1 and " & vbCrLf & _
                               " 		IsNull(status,0)=0),0), am.clearbalance  " & vbCrLf & _
                               " 		from accounts a,accountmaster am,branchmaster b,limitAccount lm  " & vbCrLf & _
                               " 		where a.acno=am.acno and a.branchcode between  ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' and a.branchcode=b.code and  " & vbCrLf & _
                               " 		a.acno = lm.acno and am.acno =lm.acno and a.branchCode = lm.branchcode   " & vbCrLf & _
                               " 		and a.acno in (select distinct(acno) from dailytransactions where authorised=1  " & vbCrLf & _
                               " 		and IsNull(status,0)=0 and branchcode between  ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' )and  am.clearbalance<0  and  " & vbCrLf & _
                               " 		A.branchcode between  ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + '  ' +  @CondParam + ' )ab,accounttype at where ab.actype=at.code and  " & vbCrLf & _
                               " 		ab.CurrencyCode = at.CurrencyCode ' " & vbCrLf & _
                               " 		set @strSql = @strSql + ' ORDER BY ab.branchcode,at.CurrencyCode,ab.AcNo  ' " & vbCrLf & _
                               " 		Execute SP_ExecuteSQL @strSql  " & vbCrLf & _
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
            ' Removes the line breaks and runs the DDL, as in the other create methods.
            ExecuteQuery(strProcedure.Replace(vbCrLf, ""), True, 180)
            ' Reached only when both the optional drop and the create ran without an exception.
            Return True
        Catch ex As Exception
            ' The failure is reduced to False with no detail.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs VSTL_REPEXCPINSPDUEREVOFSTOCK on both engines. It lists inspection transactions
    ''' with statusInd = 1 and authorised = 1, joined to their limit account by branch, account and
    ''' limit number. Each row has the account name, type alphacode, currency and the inspection's
    ''' operator and supervisor codes, and the limit's insprenewaldate is returned under the name
    ''' renewaldate. Any further filtering comes only from the condition text the caller passes.
    ''' </summary>
    Public Function CreateInspectionDueRevolutionOfStock() As Boolean
        Try

            ' Receives the engine-specific DDL before the single ExecuteQuery call.
            Dim strProcedure As String

            ' Oracle replaces the procedure in place; SQL Server needs the drop in the other
            ' branch.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' p_CondParam is appended right after the join conditions and before the fixed
                ' status filters, padded with spaces. It must be empty or begin with a connector
                ' such as "and"; the fixed filters begin with "and", so the clause stays valid
                ' when it is empty. The branch range is added only when p_TOBranchCode is not
                ' 9999, followed by ORDER BY branch and account.
                strProcedure = "CREATE Or Replace PROCEDURE VSTL_REPEXCPINSPDUEREVOFSTOCK ( " & _
                               " p_BranchCode IN NUMBER, " & _
                               " p_WorkingDate IN DATE, " & _
                               " p_CondParam IN Varchar, " & _
                               " p_TOBranchCode IN    Number, " & _
                               " io_CV1 IN OUT SYS_REFCURSOR " & _
                               ")  " & _
                               "AS  " & _
                               "v_strSql varchar(4000);  " & _
                               "v_err_code   NUMBER; " & _
                               " v_err_msg    VARCHAR2 (200); " & _
                               " BEGIN " & _
                               " BEGIN " & _
                               " v_strSql := ' select b.inspectiondate,a.branchcode,c.customernumber,a.acno, c.name,a.insprenewaldate  as renewaldate,u1.alphacode as opr, u2.alphacode as spr,at.AlphaCode,At.CurrencyCode " & _
                               " from limitaccount a, inspectiontransaction b, accounts c, users u1, users u2,AccountType at " & _
                               "   Where a.branchcode = b.branchcode And at.code = c.Actype and a.acno = b.acno And  " & _
                               " a.limitnumber = b.limitno and at.CurrencyCode = c.CurrencyCode  and a.acno = c.acno  " & _
                               " and b.operator = u1.code and b.supervisor = u2.code '; " & _
                               " v_strSql := v_strSql || ' ' || p_CondParam || ' '; " & _
                               "	 v_strSql := v_strSql || ' and b.statusInd=1 and b.authorised=1 and NVL(c.status,0)<>9'; " & _
                               " IF p_TOBranchCode <> 9999 THEN " & _
                               " v_strSql := v_strSql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; " & _
                               " END IF;  " & _
                               " v_strSql := v_strSql || ' ORDER BY A.branchcode,A.AcNo ';  " & _
                               "OPEN io_CV1 For v_strSql; " & _
                               "END; " & _
                               " EXCEPTION " & _
                               " WHEN OTHERS  " & _
                               "THEN  " & _
                               "v_err_code := SQLCODE; " & _
                               " v_err_msg := SUBSTR (SQLERRM, 1, 200); " & _
                               " RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & _
                               " END; " & _
                               " "
            Else
                ' Drops the existing SQL Server version so CREATE does not fail on a duplicate
                ' name.
                If CheckStoredProcedureExists("VSTL_REPEXCPINSPDUEREVOFSTOCK") Then
                    DropStoredProcedure("VSTL_REPEXCPINSPDUEREVOFSTOCK")
                End If
                ' The text is built in the same order as on Oracle: joins, then @CondParam, then
                ' the status filters, then the optional range, then ORDER BY. A NULL @CondParam
                ' makes the whole @strSql NULL under the default concatenation setting, so an
                ' empty string is the value for no extra condition.
                strProcedure = "  Create PROCEDURE [dbo].[VSTL_REPEXCPINSPDUEREVOFSTOCK] " & vbCrLf & _
                               " ( " & vbCrLf & _
                               "     @BranchCode SMALLINT, " & vbCrLf & _
                               "     @WorkingDate DATETIME, " & vbCrLf & _
                               "     @CondParam Varchar(500), " & vbCrLf & _
                               "     @TOBranchCode	SMALLINT	    " & vbCrLf & _
                               " ) " & vbCrLf & _
                               " with ENCRYPTION " & vbCrLf & _
                               " AS " & vbCrLf & _
                               " Declare @strSql nvarchar(4000) " & vbCrLf & _
                               " SET NOCOUNT ON; " & vbCrLf & _
                               " BEGIN TRY " & vbCrLf & _
                               "     BEGIN " & vbCrLf & _
                               " 		set @strSql=' select b.inspectiondate,a.branchcode,c.customernumber,a.acno, c.name,a.insprenewaldate " & vbCrLf & _
                               " 		as renewaldate,u1.alphacode as opr, u2.alphacode as spr,at.AlphaCode,At.CurrencyCode  " & vbCrLf & _
                               " 		from limitaccount a, inspectiontransaction b, accounts c, users u1, users u2,AccountType at   " & vbCrLf & _
                               " 		Where a.branchcode = b.branchcode And at.code = c.Actype and a.acno = b.acno And  " & vbCrLf & _
                               " 		a.limitnumber = b.limitno and at.CurrencyCode = c.CurrencyCode  and a.acno = c.acno  " & vbCrLf & _
                               " 		and b.operator = u1.code and b.supervisor = u2.code ' " & vbCrLf & _
                               " 		set @strSql=@StrSql + ' '+ @CondParam +' ' " & vbCrLf & _
                               " 		set @strSql=@StrSql + ' and b.statusInd=1 and b.authorised=1 and IsNull(c.status,0)<>9' " & vbCrLf & _
                               " 		if @TOBranchCode <> 9999  " & vbCrLf & _
                               " 		    Begin " & vbCrLf & _
                               " 		        set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                               " 		    end " & vbCrLf & _
                               " 		set @strSql = @strSql + ' ORDER BY A.branchcode,A.AcNo ' " & vbCrLf & _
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
            ' Line breaks are removed from the T-SQL text; the Oracle text has none.
            ExecuteQuery(strProcedure.Replace(vbCrLf, ""), True, 180)
            ' Success means only that no exception reached this method.
            Return True
        Catch ex As Exception
            ' Drop or create errors end here as False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs the nominee listing procedure: VSTL_REPEXCPNewAcOpnSubNom on Oracle and
    ''' VSTL_REPEXCPNewAcOpeningSubNominees on SQL Server. Every row has branchcode, acno, name,
    ''' relation, birthdate and nomineeno as nnumber. Whether an obirthdate column is present, and
    ''' what it holds, depends on two flags.
    ''' </summary>
    Public Function CreateNewACSubNomineesStoredProc() As Boolean
        ' Only the Oracle branch fills this builder; its text is copied to strProcedureFinal
        ' before execution.
        Dim strProcedure As New StringBuilder
        Try

            ' Holds either the builder's text or the T-SQL literal, and that is what gets
            ' executed.
            Dim strProcedureFinal As String
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The fragments are appended with no separator, so each one keeps its own trailing
                ' spaces to keep tokens apart.
                strProcedure.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPNewAcOpnSubNom  ")
                strProcedure.Append("     (  ")
                strProcedure.Append("         p_ExceptionReport IN NUMBER,  ")
                strProcedure.Append("         p_BranchCode IN NUMBER,  ")
                strProcedure.Append("         p_ShowSecondDate IN NUMBER,  ")
                strProcedure.Append("         p_ByteReportType IN NUMBER,  ")
                strProcedure.Append("         p_StAcno  IN NUMBER,  ")
                strProcedure.Append("         p_EnAcno IN NUMBER,   ")
                strProcedure.Append("         p_TOBranchCode IN NUMBER, ")
                strProcedure.Append("         io_CV1 IN OUT SYS_REFCURSOR     ")
                strProcedure.Append("     )  ")
                strProcedure.Append("     AS  ")
                strProcedure.Append("    v_strSql varchar(4000);   ")
                strProcedure.Append("    v_err_code   NUMBER;   ")
                strProcedure.Append("    v_err_msg    VARCHAR2 (200); ")
                strProcedure.Append("      ")
                strProcedure.Append("     BEGIN  ")
                strProcedure.Append("         BEGIN  ")
                ' The base column list ends without a comma, so each optional obirthdate fragment
                ' begins with its own comma.
                strProcedure.Append("                     v_strSql  := ' select branchcode,acno, name, relation, birthdate, nomineeno as nnumber ';  ")
                ' There are three outcomes. With ShowSecondDate 1 and ByteReportType not 2,
                ' obirthdate is looked up in RegionDateMSt by matching Englishdate to birthdate.
                ' With ShowSecondDate 1 and ByteReportType 2, no obirthdate column is added. With
                ' any other ShowSecondDate, obirthdate is NULL.
                strProcedure.Append("                     IF p_ShowSecondDate = 1 THEN   ")
                strProcedure.Append("                       IF p_ByteReportType <> 2 THEN   ")
                ' As a scalar subquery, this yields NULL when no row matches and raises an error
                ' when more than one row matches the same date.
                strProcedure.Append("                          v_strSql := v_strSql || ' , (Select regionDate From RegionDateMSt where Englishdate = birthdate ) as obirthdate ';  ")
                strProcedure.Append("                       End IF;  ")
                strProcedure.Append("                    else  ")
                strProcedure.Append("                        v_strSql := v_strSql || ' , Null  as obirthdate ';  ")
                strProcedure.Append("                    End IF;  ")
                ' The FROM clause always follows the column list, whichever obirthdate choice was
                ' made.
                strProcedure.Append("                        v_strSql := v_strSql || ' from nominees ';  ")
                ' With ExceptionReport 1, the account range ends in a trailing "and", which the
                ' branch clause or 1=1 completes. For accounts 100 to 200 and branches 1 to 20 the
                ' text reads "where acno between 100  and 200 and  branchcode between 1 and  20".
                strProcedure.Append("                    IF p_ExceptionReport = 1 THEN  ")
                strProcedure.Append("                        v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and '  || p_EnAcno || ' and ';  ")
                strProcedure.Append("                    Else  ")
                ' Without the account range, a bare WHERE is left for the next block to complete.
                strProcedure.Append("                        v_strSql := v_strSql || ' where ';  ")
                strProcedure.Append("                    END IF; ")
                ' The 9999 upper branch code turns off branch filtering here, as in the other
                ' procedures.
                strProcedure.Append("                     If p_TOBranchCode <> 9999 THEN   ")
                strProcedure.Append("                        v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || '';  ")
                strProcedure.Append("                    ELSE  ")
                ' 1=1 completes the open WHERE, so ExceptionReport 0 with 9999 returns every
                ' nominee.
                strProcedure.Append("                        v_strSql := v_strSql || ' 1=1 ';  ")
                strProcedure.Append("                    END IF;      ")
                ' Sorting is by branchcode and then the auto column, which is not in the select
                ' list.
                strProcedure.Append("                    v_strSql := v_strSql || ' order by branchcode,auto '; ")
                ' There is no USING clause because the account and branch numbers are already
                ' inlined as text.
                strProcedure.Append("                    open io_CV1 For v_strSql; ")
                strProcedure.Append("        END;  ")
                ' Any failure is raised again as -20000 with the first 200 characters of the
                ' message.
                strProcedure.Append("    EXCEPTION                   ")
                strProcedure.Append("        WHEN OTHERS                   ")
                strProcedure.Append("        THEN               ")
                strProcedure.Append("            v_err_code := SQLCODE;                   ")
                strProcedure.Append("            v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                strProcedure.Append("            RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                strProcedure.Append("    END; ")
                ' Only the Oracle branch reaches this conversion; the SQL Server branch assigns
                ' its literal directly.
                strProcedureFinal = strProcedure.ToString()
            Else
                ' The SQL Server name differs from the Oracle one. This check and drop let the
                ' plain CREATE succeed.
                If CheckStoredProcedureExists("VSTL_REPEXCPNewAcOpeningSubNominees") Then
                    DropStoredProcedure("VSTL_REPEXCPNewAcOpeningSubNominees")
                End If
                ' This follows the same logic as the Oracle text. Each unbracketed Else in T-SQL
                ' governs only the one statement after it, which is why those branches hold a
                ' single SET. STR(@StAcno,13) pads account numbers to 13 characters; a Numeric(15)
                ' value too wide for that comes out as asterisks. Returns 1 on success; CATCH
                ' raises the error again and returns 0.
                strProcedureFinal = " Create PROCEDURE [dbo].[VSTL_REPEXCPNewAcOpeningSubNominees] " & vbCrLf & _
                                    " ( " & vbCrLf & _
                                    " 	@ExceptionReport	TinyInt, " & vbCrLf & _
                                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                                    " 	@ShowSecondDate	TinyInt, " & vbCrLf & _
                                    " 	@ByteReportType	SMALLINT, " & vbCrLf & _
                                    " 	@StAcno	Numeric(15), " & vbCrLf & _
                                    " 	@EnAcno	Numeric(15) ,  " & vbCrLf & _
                                    "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                                    " ) " & vbCrLf & _
                                    " AS " & vbCrLf & _
                                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                                    " SET NOCOUNT ON; " & vbCrLf & _
                                    " BEGIN TRY " & vbCrLf & _
                                    " 	BEGIN " & vbCrLf & _
                                    " 				set @strSql  = ' select branchcode,acno, name, relation, birthdate, nomineeno as nnumber ' " & vbCrLf & _
                                    " 				if @ShowSecondDate = 1  " & vbCrLf & _
                                    " 			Begin " & vbCrLf & _
                                    " 				if @ByteReportType <> 2  " & vbCrLf & _
                                    " 				Begin " & vbCrLf & _
                                    " 					set @strSql = @strSql + ' , (Select regionDate From RegionDateMSt where Englishdate = birthdate ) as obirthdate ' " & vbCrLf & _
                                    " 				End " & vbCrLf & _
                                    " 			End			 " & vbCrLf & _
                                    " 			else " & vbCrLf & _
                                    " 				Begin " & vbCrLf & _
                                    " 					set @strSql = @strSql + ' , Null  as obirthdate ' " & vbCrLf & _
                                    " 				End " & vbCrLf & _
                                    " 					set @strSql = @strSql + ' from nominees ' " & vbCrLf & _
                                    " 					if @ExceptionReport = 1 " & vbCrLf & _
                                    " 			Begin " & vbCrLf & _
                                    " 				Set @strSql = @strSql + ' where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf & _
                                    " 			End " & vbCrLf & _
                                    " 			Else " & vbCrLf & _
                                    " 				Set @strSql = @strSql + ' where ' " & vbCrLf & _
                                    " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                                    " 			Begin " & vbCrLf & _
                                    " 				set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + '' " & vbCrLf & _
                                    " 			end	 " & vbCrLf & _
                                    " 			else set @strSql = @strSql + ' 1=1 ' " & vbCrLf & _
                                    " 					set @strSql = @strSql + ' order by branchcode,auto ' " & vbCrLf & _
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
            ' Runs whichever text was chosen, with line breaks removed.
            ExecuteQuery(strProcedureFinal.Replace(vbCrLf, ""), True, 180)
            ' True only when neither the drop nor the create threw.
            Return True
        Catch ex As Exception
            ' The exception is discarded; the builder and strings are simply left for collection.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs the signatory listing procedure: VSTL_REPEXCPNewAcOpnSubSign on Oracle and
    ''' VSTL_REPEXCPNewAcOpeningSubSignatories on SQL Server. It returns branchcode, acno, name,
    ''' designation and limit from signatories. The WHERE clause is built as in the nominee
    ''' procedure: an optional account range ending in "and", then the branch range or 1=1, then
    ''' ORDER BY branchcode and auto.
    ''' </summary>
    Public Function CreateNewACSubSignatoriesStoredProc() As Boolean
        ' Filled only on Oracle; the SQL Server text goes straight into strProcedureFinal.
        Dim strProcedure As New StringBuilder
        Try

            ' The single DDL string handed to ExecuteQuery.
            Dim strProcedureFinal As String
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strProcedure.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPNewAcOpnSubSign  ")
                strProcedure.Append("     (  ")
                strProcedure.Append("         p_ExceptionReport IN NUMBER,  ")
                strProcedure.Append("         p_BranchCode IN NUMBER,  ")
                strProcedure.Append("         p_StAcno IN NUMBER,  ")
                strProcedure.Append("         p_EnAcno IN NUMBER,  ")
                strProcedure.Append("         p_TOBranchCode IN NUMBER, ")
                strProcedure.Append("         io_CV1 IN OUT SYS_REFCURSOR     ")
                strProcedure.Append("     )  ")
                strProcedure.Append("     AS  ")
                strProcedure.Append("    v_strSql varchar(4000);   ")
                strProcedure.Append("    v_err_code   NUMBER;   ")
                strProcedure.Append("    v_err_msg    VARCHAR2 (200); ")
                strProcedure.Append("     BEGIN  ")
                strProcedure.Append("         BEGIN  ")
                ' Unlike the nominees query, this one has a fixed column list with no optional
                ' column.
                strProcedure.Append("                 v_strSql  := ' select branchcode,acno, name, designation, limit from signatories ';  ")
                ' ExceptionReport 1 leaves a dangling "and" that the next block must complete; any
                ' other value leaves a bare WHERE.
                strProcedure.Append("             IF p_ExceptionReport = 1 THEN  ")
                strProcedure.Append("                v_strSql := v_strSql || ' where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' and ';  ")
                strProcedure.Append("             Else  ")
                strProcedure.Append("                 v_strSql := v_strSql || ' where ';  ")
                strProcedure.Append("             end IF; ")
                ' When p_TOBranchCode is 9999, 1=1 completes the clause, so every signatory of
                ' every branch is returned; otherwise branches 1 to 20 give "branchcode between 1
                ' and  20".
                strProcedure.Append("             IF p_TOBranchCode <> 9999 THEN   ")
                strProcedure.Append("                   v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                strProcedure.Append("             ELSE  ")
                strProcedure.Append("                   v_strSql := v_strSql || ' 1=1 ';  ")
                strProcedure.Append("             END IF;      ")
                strProcedure.Append("             v_strSql := v_strSql || ' order by branchcode,auto ';  ")
                ' Opened without USING because every value is inlined.
                strProcedure.Append("      open io_CV1 For v_strSql; ")
                strProcedure.Append("        END;  ")
                strProcedure.Append("    EXCEPTION                   ")
                strProcedure.Append("        WHEN OTHERS                   ")
                strProcedure.Append("        THEN               ")
                strProcedure.Append("            v_err_code := SQLCODE;                   ")
                strProcedure.Append("            v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                strProcedure.Append("            RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                strProcedure.Append("    END; ")
                ' Materialises the appended Oracle fragments as one statement.
                strProcedureFinal = strProcedure.ToString()
            Else
                ' Dropped first because SQL Server's CREATE cannot overwrite an existing
                ' procedure.
                If CheckStoredProcedureExists("VSTL_REPEXCPNewAcOpeningSubSignatories") Then
                    DropStoredProcedure("VSTL_REPEXCPNewAcOpeningSubSignatories")
                End If
                ' STR(@StAcno,13) and STR(@BranchCode,4) inline the numbers right-aligned, so for
                ' example branch 7 becomes '   7'. The CATCH block keeps the original message,
                ' severity and state and returns 0.
                strProcedureFinal = " Create PROCEDURE [dbo].[VSTL_REPEXCPNewAcOpeningSubSignatories] " & vbCrLf & _
                                    " ( " & vbCrLf & _
                                    " 	@ExceptionReport	TinyInt, " & vbCrLf & _
                                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                                    " 	@StAcno	Numeric(15), " & vbCrLf & _
                                    " 	@EnAcno	Numeric(15) , " & vbCrLf & _
                                    "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                                    " ) " & vbCrLf & _
                                    " AS " & vbCrLf & _
                                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                                    " SET NOCOUNT ON; " & vbCrLf & _
                                    " BEGIN TRY " & vbCrLf & _
                                    " 	BEGIN " & vbCrLf & _
                                    " 			set @strSql  = ' select branchcode,acno, name, designation, limit from signatories ' " & vbCrLf & _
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
            ' Runs the DDL once, with line breaks removed.
            ExecuteQuery(strProcedureFinal.Replace(vbCrLf, ""), True, 180)
            ' True when the create and any preceding drop raised nothing.
            Return True
        Catch ex As Exception
            ' Returns False for any failure, including a failed existence check.
            Return False
        End Try
    End Function

End Class
