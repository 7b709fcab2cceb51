' Installs two report stored procedures in the bank database, writing each in the dialect chosen
' by DBType: PL/SQL for Oracle, T-SQL otherwise. Each function assembles the full procedure text,
' strips its line breaks and hands it to ExecuteQuery. The Oracle text uses CREATE OR REPLACE,
' while the SQL Server path first drops any existing procedure of the same name through
' CheckStoredProcedureExists and DropStoredProcedure. Both installed procedures build a SELECT as
' a string at run time and append optional account-number and branch-range filters. They return
' the rows through a ref cursor on Oracle or SP_ExecuteSQL on SQL Server, and the functions report
' failure only as a False return.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Text

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

#Region "Create Stored Procedure"

    ''' <summary>
    ''' Installs the surety-listing procedure, which returns one row per surety link of an account,
    ''' with the surety customer's code, name and residential address. Returns True once
    ''' ExecuteQuery completes and False on any exception, so the caller cannot tell which step
    ''' failed. The Oracle procedure is named VSTL_REPEXCPNewAcOpSubSurety and the SQL Server one
    ''' VSTL_REPEXCPNewAcOpeningSubSuretyAccount, so code that calls the report has to use the name
    ''' matching DBType.
    ''' </summary>
    Public Function CreateNewACSubSuretyStoredProc() As Boolean
        ' Builds the Oracle text piece by piece; every appended piece begins with a space so that,
        ' once joined, no two keywords or identifiers run together.
        Dim strSQLSub As New StringBuilder
        Try
            Dim strSQL As String
            ' DBType picks the dialect; any value other than Oracle falls to the SQL Server
            ' branch.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                ' CREATE OR REPLACE overwrites an existing procedure in place, which is why this
                ' branch needs no existence check or drop, unlike the SQL Server branch below.
                strSQLSub.Append("CREATE OR REPLACE PROCEDURE VSTL_REPEXCPNewAcOpSubSurety ")
                strSQLSub.Append(" (")
                strSQLSub.Append(" p_ExceptionReport IN NUMBER,")
                strSQLSub.Append(" p_BranchCode IN NUMBER,")
                strSQLSub.Append(" p_StAcno IN    NUMbER,")
                strSQLSub.Append(" p_EnAcno IN    NUMBER,")
                strSQLSub.Append(" p_TOBranchCode IN NUMBER,")
                ' The IN OUT ref cursor is the procedure's only output; the caller reads the
                ' report rows from it after the call.
                strSQLSub.Append(" io_CV1 IN OUT SYS_REFCURSOR")
                strSQLSub.Append(" )")
                strSQLSub.Append(" AS")
                strSQLSub.Append(" v_strSql varchar(4000);")
                strSQLSub.Append(" v_err_code   NUMBER;")
                strSQLSub.Append(" v_err_msg    VARCHAR2 (200);")
                strSQLSub.Append(" BEGIN")
                strSQLSub.Append(" BEGIN")

                ' The base query joins accounts to SuretyAccount by acno, SuretyAccount to
                ' SuretyMaster by SuretyCode, and SuretyMaster to customer by CustNo. Rows with
                ' status 9 on either the link or the account are left out; nvl turns a null status
                ' into 0, so rows with no status are kept. The literal ends in a space so the
                ' optional filters can be appended with a leading 'and'.
                strSQLSub.Append(" v_strSql  := ' select a.branchcode,a.acno,cs.Code, cs.Name as SuretyName ,cs.ResAddress1 as SuretyAdd1,cs.ResAddress2 as SuretyAdd2,cs.ResAddress3 as SuretyAdd3, cs.ResPin as SuretyResPin,cs.ResCity  as SuretyResCity from accounts a, SuretyAccount sa, SuretyMaster s,customer cs  where Sa.auto > 0 and sa.Acno = a.Acno and nvl(sa.status,0) <> 9 and nvl(a.Status,0) <> 9 and s.auto = sa.SuretyCode and cs.code = s.CustNo  ';")

                ' Only an ExceptionReport value of 1 narrows the result to the account range,
                ' inclusive at both ends. The numbers are concatenated as text, so p_StAcno 100
                ' and p_EnAcno 250 add ' and a.acno between 100  and 250 '. Any other value lists
                ' all accounts.
                strSQLSub.Append(" IF p_ExceptionReport = 1 THEN ")
                strSQLSub.Append(" v_strSql := v_strSql || ' and a.acno between ' || p_StAcno || '  and ' || p_EnAcno || ' ';")
                strSQLSub.Append(" end if;")

                ' An upper branch of 9999 means every branch, so no branch condition is added and
                ' p_BranchCode is ignored; with 3 and 7 the text gains ' and a.branchcode between
                ' 3 and  7 '.
                strSQLSub.Append(" if  p_TOBranchCode <> 9999 THEN")
                strSQLSub.Append(" v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                strSQLSub.Append(" end IF;")

                ' Opening the cursor over the dynamic text is what runs the query, so a bad
                ' fragment fails here at run time, not when the procedure is created.
                strSQLSub.Append(" OPEN io_CV1 For    v_strSql;")
                strSQLSub.Append("  END; ")
                ' Any run-time error is re-raised as application error -20000 with the message cut
                ' to its first 200 characters, so the caller sees one error number whatever the
                ' cause.
                strSQLSub.Append(" EXCEPTION")
                strSQLSub.Append(" WHEN OTHERS")
                strSQLSub.Append(" THEN")
                strSQLSub.Append(" v_err_code := SQLCODE;")
                strSQLSub.Append(" v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                strSQLSub.Append(" RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                strSQLSub.Append("  END;")

                strSQL = strSQLSub.ToString
            Else
                ' The T-SQL here has no CREATE OR REPLACE, so an existing procedure is dropped
                ' first; without this the CREATE would fail and the function would return False.
                If CheckStoredProcedureExists("VSTL_REPEXCPNewAcOpeningSubSuretyAccount") Then
                    DropStoredProcedure("VSTL_REPEXCPNewAcOpeningSubSuretyAccount")
                End If
                ' Same query and filters as the Oracle text, with isnull in place of nvl and + for
                ' concatenation. Numbers become text through str, which right-justifies them:
                ' str(5,4) gives '   5', so branches 5 to 12 add ' and a.branchcode between    5
                ' and    12 '. Account numbers go through str with width 13, so they must fit in
                ' 13 characters. The query runs through SP_ExecuteSQL, the procedure returns 1 on
                ' success, and the CATCH block re-raises the original message, severity and state
                ' with RAISERROR.
                strSQL = " Create PROCEDURE [dbo].[VSTL_REPEXCPNewAcOpeningSubSuretyAccount] " & vbCrLf &
                    " ( " & vbCrLf &
                     " 	@ExceptionReport	TinyInt, " & vbCrLf &
                       " 	@BranchCode SMALLINT, " & vbCrLf &
                        " 	@StAcno	Numeric(15), " & vbCrLf &
                        " 	@EnAcno	Numeric(15), " & vbCrLf &
                        "     @TOBranchCode	SMALLINT " & vbCrLf &
                        " ) " & vbCrLf &
                        " AS " & vbCrLf &
                        " Declare @strSql nvarchar(4000) " & vbCrLf &
                        " SET NOCOUNT ON; " & vbCrLf &
                        " BEGIN TRY " & vbCrLf &
                         " 	BEGIN " & vbCrLf &
                        " 			set @strSql  = ' select a.branchcode,a.acno,cs.Code, cs.Name as SuretyName ,cs.ResAddress1 as SuretyAdd1,cs.ResAddress2 as SuretyAdd2,cs.ResAddress3 as SuretyAdd3, cs.ResPin as SuretyResPin,cs.ResCity  as SuretyResCity from accounts a, SuretyAccount sa, SuretyMaster s,customer cs  where Sa.auto > 0 and sa.Acno = a.Acno and isnull(sa.status,0) <> 9 and isnull(a.Status,0) <> 9 and s.auto = sa.SuretyCode and cs.code = s.CustNo  ' " & vbCrLf &
                               " 			if @ExceptionReport = 1 " & vbCrLf &
                                " 		Begin " & vbCrLf &
                                " 			Set @strSql = @strSql + ' and a.acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' ' " & vbCrLf &
                                " 		End " & vbCrLf &
                                " 		if  @TOBranchCode <> 9999  " & vbCrLf &
                                " 		Begin " & vbCrLf &
                                " 			set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf &
                                " 		end " & vbCrLf &
                               " 			Execute SP_ExecuteSQL @strSql " & vbCrLf &
                               " 	END " & vbCrLf &
                               " 	SET NOCOUNT OFF; " & vbCrLf &
                               " 	Return 1 " & vbCrLf &
                               " END TRY " & vbCrLf &
                               " BEGIN CATCH " & vbCrLf &
                               " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf &
                               " 	DECLARE @ErrorSeverity INT; " & vbCrLf &
                               " 	DECLARE @ErrorState INT; " & vbCrLf &
                               " 	SET NOCOUNT OFF; " & vbCrLf &
                               " 	SELECT  " & vbCrLf &
                               "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf &
                               "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf &
                               "     @ErrorState = ERROR_STATE(); " & vbCrLf &
                               " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf &
                               " 	Return 0 " & vbCrLf &
                               " END CATCH " & vbCrLf
            End If
            ' Line breaks are removed before execution, so the text runs as one line; each
            ' fragment therefore needs its own leading or trailing space to keep tokens apart. Any
            ' exception from here or from the drop above lands in the Catch below.
            ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' The exception is discarded and the Boolean is the only signal of failure. On SQL
            ' Server a failed CREATE after a successful drop leaves no procedure of that name
            ' installed.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs VSTL_REPEXCPNewAcOpeningMain, which lists accounts from a caller-named working
    ''' table. It adds customer, introducer, guardian, limit, joint-name, nominee, remark, loan,
    ''' repayment-schedule and signatory data, plus the operator's and supervisor's alphacodes. Both
    ''' dialects use the same procedure name. Returns True when the CREATE runs and False on any
    ''' exception.
    ''' </summary>
    Public Function CreateNewACOpenStoredProc() As Boolean
        Try
            Dim strSQL As String
            ' In the generated query the LEFT OUTER JOINs keep accounts with no matching detail
            ' rows, and columns such as sacno or nacno are non-null only when a match exists. The
            ' users table is joined twice by comma under the WHERE clause, which acts as an inner
            ' join: a row whose operator or supervisor code has no user is dropped. DISTINCT
            ' collapses the repeats from one-to-many joins, because those joins select only acno;
            ' an account with three nominees gives three identical joined rows and one output row.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' p_TemTable is a table name, not data: it is pasted into the FROM clause and
                ' aliased a, so the named table must exist when the report runs and hold every a.
                ' column listed. ShowSecondDate 1 with ByteReportType other than 2 adds nine
                ' regional dates looked up in RegionDateMst by each English date. Any other
                ' ShowSecondDate with ByteReportType other than 2 adds the same nine aliases as
                ' Null, keeping the result shape. ByteReportType 2 adds neither. The text is held
                ' in varchar(8000), so added columns must keep it within that size.
                strSQL = " Create  OR REPLACE  PROCEDURE VSTL_REPEXCPNewAcOpeningMain  (  " & vbCrLf &
                 "	p_BranchCode IN NUMBER,  " & vbCrLf &
                    "	p_ShowSecondDate IN NUMBER,  " & vbCrLf &
                    "	p_ByteReportType IN NUMBER,  " & vbCrLf &
                    "	p_TemTable IN VARCHAR,    p_TOBranchCode	NUMBER,   io_CV1 IN OUT SYS_REFCURSOR	 	" & vbCrLf &
                    ")  " & vbCrLf &
                    "AS  " & vbCrLf &
                "v_strSql varchar(8000);  " & vbCrLf &
                "v_err_code   NUMBER;  " & vbCrLf &
                "v_err_msg    VARCHAR2(200);  " & vbCrLf &
                "BEGIN  " & vbCrLf &
                "	BEGIN  " & vbCrLf &
                "			v_strSql := ' select distinct ac.branchcode, a.acno, a.alphacode, a.macno, a.custno, a.Opendate,a.name, a.ledger, a.statusdesc, a. opmodedesc, a.classdesc,  " & vbCrLf &
                                "						a.segmentdesc, a.freezinginddesc, a.intratecr, a.efdatecr, a.intratedr , a.efdatedr, a.penalrate,   " & vbCrLf &
                                "						a.efdatepnl, a.intrateag, a.efdateag, a.intindcr, a.intinddr,a.intindpnl, a.intcr, a.intapldatecr,   " & vbCrLf &
                                "						a.intdr, a.intapldatedr, a.intpnl, a.intag, a.intapldateag,a.intaccum, a.intind7, a.intnpa, a.pnlforcible,  " & vbCrLf &
                                "						a.pnllmtren, a.pnldocren, a.pnlstkdue, a.pnlqisdue, a.pnlinsren, a.pnlnpa, a.closechg, a.chqisschg,  " & vbCrLf &
                                "						a.stoppaychg, a.stmtchg, a.clgrtnchg, a.ddisuchg, a.bcchg, a.occchg, a.obcchg, a.foliochg, a.categorydesc,    " & vbCrLf &
                                "						a.constitutiondesc, a.occupationdesc, a.dicgcdesc, a.premium as dicgcfees, a.npadescr, a.npadate, a.authoritydesc,   " & vbCrLf &
                                "						a.mrtpdesc, a.ssidesc, a.industrydesc, a.refinancedesc, a.healthdesc, a.twentypointdesc, a.purposedesc,  " & vbCrLf &
                                "						a.sccdesc, a.sccclassdesc, a.sectordesc, a.govnguarndesc, a.fdon,opr.alphacode as operator, spr.alphacode as supervisor, a.status, a.modeofop,  " & vbCrLf &
                                "						a.segment, a.freezind, a.category, a.consitution, a.occupation,a.passind, a.agentcode as dicgc, a.authority, a.mrtp, a.ssi,   " & vbCrLf &
                                "						a.industry, a.refinance, a.health, a.twentypoint, a.purpose, a.scc,a.sccclassification, a.prioritysector,   " & vbCrLf &
                                "						a.govtguarantee, c.resaddress1, c.resaddress2, c.resaddress3, c.rescity, c.respin, i.name as iname,  " & vbCrLf &
                                "						a.alphacode as ialpha, i.introducedbyacno as iacno, g.acno as gacno, c.resphone1, c.pan, l.acno as lacno,    " & vbCrLf &
                                "						ln.acno as lnacno, r.acno as racno, j.acno as jacno, n.acno as nacno, s.acno as sacno, ac.actype as type,   " & vbCrLf &
                                "						c.birthdate, rp.acno as rpacno,a.CurrencyCode,a.basetype,a.CreditGrade,a.CreditGradeDescr,a.RiskCatogeryDocType,a.RiskCatogeryTranType  ';  " & vbCrLf &
                             "				IF p_ShowSecondDate = 1 THEN  " & vbCrLf &
                             "			        IF p_ByteReportType <> 2 THEN    " & vbCrLf &
                            "				        v_strSql := v_strSql || ' , (Select RegionDate From RegionDateMst where EnglishDate = a.efdatecr) as oefdatecr  " & vbCrLf &
                            "						                          , (Select RegionDate From RegionDateMst where EnglishDate = a.efdatedr) as oefdatedr    " & vbCrLf &
                            "						                          , (Select RegionDate From RegionDateMst where EnglishDate = a.efdatepnl) as oefdatepnl     " & vbCrLf &
                            "							                      , (Select RegionDate From RegionDateMst where EnglishDate = a.efdateag) as oefdateag    " & vbCrLf &
                            "							                      , (Select RegionDate From RegionDateMst where EnglishDate = a.intapldatecr) as ointapldatecr  " & vbCrLf &
                            "							                      , (Select RegionDate From RegionDateMst where EnglishDate = a.intapldatedr) as ointapldatedr  " & vbCrLf &
                            "							                      , (Select RegionDate From RegionDateMst where EnglishDate = a.intapldateag) as ointapldateag    " & vbCrLf &
                            "							                      , (Select RegionDate From RegionDateMst where EnglishDate = a.npadate) as onpadate     " & vbCrLf &
                            "							                      , (Select RegionDate From RegionDateMst where EnglishDate = c.birthdate) as obirthdate  ';  " & vbCrLf &
                            "				    End IF;  " & vbCrLf &
                            "				Else  " & vbCrLf &
                            "					IF p_ByteReportType <> 2 THEN  " & vbCrLf &
                            "				        v_strSql := v_strSql || ', Null as oefdatecr , Null as oefdatedr , Null as oefdatepnl , Null as oefdateag  " & vbCrLf &
                            "			                                    , Null as ointapldatecr , Null as ointapldatedr , Null as ointapldateag , Null as onpadate ,Null as obirthdate ';  " & vbCrLf &
                            "			        End IF;  " & vbCrLf &
                            "				End IF;   " & vbCrLf &
                                    "				v_strSql := v_strSql || ' from ' || p_TemTable || '  a  " & vbCrLf &
                                    "						LEFT OUTER JOIN signatories s ON a.acno=s.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN customer c ON a.custno=c.code  " & vbCrLf &
                                    "				        LEFT OUTER JOIN introducer I ON a.acno=i.acno  " & vbCrLf &
                                    "			            LEFT OUTER JOIN guardian g ON a.acno=g.acno   " & vbCrLf &
                                    "					    LEFT OUTER JOIN limitaccount l ON a.acno=l.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN jointnames j ON a.acno=j.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN nominees n ON a.acno=n.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN remarks r ON a.acno=r.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN loandetails ln ON a.acno=ln.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN loanrepaymentsschedule rp ON a.acno=rp.acno  " & vbCrLf &
                                    "						LEFT OUTER JOIN accounts ac ON a.acno=ac.acno  " & vbCrLf &
                                    "						,users opr, users spr where  " & vbCrLf &
                                    "						a.operator = opr.code and a.supervisor = spr.code  ';  " & vbCrLf &
                             "				If p_TOBranchCode <> 9999 THEN  " & vbCrLf &
                             "					v_strSql := v_strSql || ' AND ac.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  " & vbCrLf &
                             "				END IF;  " & vbCrLf &
                             "				v_strSql := v_strSql || ' Order by ac.branchcode,a.acno';  " & vbCrLf &
                             "				OPEN io_CV1 For v_strSql;  " & vbCrLf &
                             "		END; EXCEPTION  " & vbCrLf &
                             "		WHEN OTHERS  " & vbCrLf &
                             "			 THEN               v_err_code := SQLCODE;   " & vbCrLf &
                             "			   v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & vbCrLf &
                             "	           RAISE_APPLICATION_ERROR (-20000, v_err_msg); END; "
            Else
                ' Drops the existing procedure so the plain CREATE below can succeed.
                If CheckStoredProcedureExists("VSTL_REPEXCPNewAcOpeningMain") Then
                    DropStoredProcedure("VSTL_REPEXCPNewAcOpeningMain")
                End If
                ' Mirrors the Oracle procedure but also selects the subsector, subpurpose,
                ' activity code and director columns with their descriptions, so on SQL Server the
                ' working table needs those columns too. The text lives in nvarchar(4000), and the
                ' branch bounds go through str with width 4, so branch codes must fit in four
                ' characters; 9999 again means all branches. Results are ordered by branch and
                ' account number in both dialects, and errors are re-raised by RAISERROR in the
                ' CATCH block.
                strSQL = " Create PROCEDURE [dbo].[VSTL_REPEXCPNewAcOpeningMain] " & vbCrLf &
                     " ( " & vbCrLf &
                      " 	@BranchCode SMALLINT, " & vbCrLf &
                       " 	@ShowSecondDate	TinyInt, " & vbCrLf &
                       " 	@ByteReportType	SMALLINT, " & vbCrLf &
                       " 	@TemTable	varchar(100), " & vbCrLf &
                       "     @TOBranchCode	SMALLINT	" & vbCrLf &
                       " 	) " & vbCrLf &
                       " AS " & vbCrLf &
                       " Declare @strSql nvarchar(4000) " & vbCrLf &
                       " SET NOCOUNT ON; " & vbCrLf &
                       " BEGIN TRY " & vbCrLf &
                        " 	BEGIN " & vbCrLf &
                       " 			set @strSql  = ' select distinct ac.branchcode, a.acno, a.alphacode, a.macno, a.custno, a.Opendate, a.name, a.ledger, a.statusdesc, a. opmodedesc, a.classdesc,  " & vbCrLf &
                                   " 							a.segmentdesc, a.freezinginddesc, a.intratecr, a.efdatecr, a.intratedr , a.efdatedr, a.penalrate,  " & vbCrLf &
                                   " 							a.efdatepnl, a.intrateag, a.efdateag, a.intindcr, a.intinddr, a.intindpnl, a.intcr, a.intapldatecr,  " & vbCrLf &
                                   " 							a.intdr, a.intapldatedr, a.intpnl, a.intag, a.intapldateag, a.intaccum, a.intind7, a.intnpa, a.pnlforcible,  " & vbCrLf &
                                   " 							a.pnllmtren, a.pnldocren, a.pnlstkdue, a.pnlqisdue, a.pnlinsren, a.pnlnpa, a.closechg, a.chqisschg,  " & vbCrLf &
                                   " 							a.stoppaychg, a.stmtchg, a.clgrtnchg, a.ddisuchg, a.bcchg, a.occchg, a.obcchg, a.foliochg, a.categorydesc,  " & vbCrLf &
                                   " 							a.constitutiondesc, a.occupationdesc, a.dicgcdesc, a.premium as dicgcfees, a.npadescr, a.npadate, a.authoritydesc,  " & vbCrLf &
                                   " 							a.mrtpdesc, a.ssidesc, a.industrydesc, a.refinancedesc, a.healthdesc, a.twentypointdesc, a.purposedesc,  " & vbCrLf &
                                   " 							a.sccdesc, a.sccclassdesc, a.sectordesc, a.govnguarndesc, a.fdon, opr.alphacode as operator, spr.alphacode as supervisor, a.status, a.modeofop,  " & vbCrLf &
                                   " 							a.segment, a.freezind, a.category, a.consitution, a.occupation, a.passind, a.agentcode as dicgc, a.authority, a.mrtp, a.ssi,  " & vbCrLf &
                                   " 							a.industry, a.refinance, a.health, a.twentypoint, a.purpose, a.scc, a.sccclassification, a.prioritysector,  " & vbCrLf &
                                   " 							a.govtguarantee, c.resaddress1, c.resaddress2, c.resaddress3, c.rescity, c.respin, i.name as iname,  " & vbCrLf &
                                   " 							a.alphacode as ialpha, i.introducedbyacno as iacno, g.acno as gacno, c.resphone1, c.pan, l.acno as lacno,  " & vbCrLf &
                                   " 							ln.acno as lnacno, r.acno as racno, j.acno as jacno, n.acno as nacno, s.acno as sacno, ac.actype as type,  " & vbCrLf &
                                   " 							c.birthdate, rp.acno as rpacno,a.CurrencyCode,a.basetype,a.CreditGrade,a.CreditGradeDescr,a.RiskCatogeryDocType,a.RiskCatogeryTranType,a.subsector, a.Subpurpose, a.activitycode,a.Directorcode,a.subsectordesc,a.subpurposedesc,a.DirectorMasterdesc,a.activitycodedesc ' " & vbCrLf &
                                   " 				if @ShowSecondDate = 1 " & vbCrLf &
                                   " 			Begin  " & vbCrLf &
                                   " 				if @ByteReportType <> 2  " & vbCrLf &
                                   " 						Begin " & vbCrLf &
                                   " 						set @strSql = @strSql + ' , (Select RegionDate From RegionDateMst where EnglishDate = a.efdatecr) as oefdatecr  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.efdatedr) as oefdatedr  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.efdatepnl) as oefdatepnl  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.efdateag) as oefdateag  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.intapldatecr) as ointapldatecr  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.intapldatedr) as ointapldatedr  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.intapldateag) as ointapldateag  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = a.npadate) as onpadate  " & vbCrLf &
                                   " 							, (Select RegionDate From RegionDateMst where EnglishDate = c.birthdate) as obirthdate  ' " & vbCrLf &
                                   " 						End " & vbCrLf &
                                   " 				End " & vbCrLf &
                                   " 			Else " & vbCrLf &
                                   " 			Begin " & vbCrLf &
                                   " 				if @ByteReportType <> 2  " & vbCrLf &
                                   " 				Begin " & vbCrLf &
                                   " 						set @strSql = @strSql + ', Null as oefdatecr , Null as oefdatedr , Null as oefdatepnl , Null as oefdateag  " & vbCrLf &
                                   " 								, Null as ointapldatecr , Null as ointapldatedr , Null as ointapldateag , Null as onpadate ,Null as obirthdate '  " & vbCrLf &
                                   " 				End							 " & vbCrLf &
                                   " 			End	 " & vbCrLf &
                                   " 					set @strSql = @strSql +  ' from ' + @TemTable + '  a " & vbCrLf &
                                   " 								LEFT OUTER JOIN signatories s ON a.acno=s.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN customer c ON a.custno=c.code  " & vbCrLf &
                                   " 								LEFT OUTER JOIN introducer I ON a.acno=i.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN guardian g ON a.acno=g.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN limitaccount l ON a.acno=l.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN jointnames j ON a.acno=j.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN nominees n ON a.acno=n.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN remarks r ON a.acno=r.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN loandetails ln ON a.acno=ln.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN loanrepaymentsschedule rp ON a.acno=rp.acno  " & vbCrLf &
                                   " 								LEFT OUTER JOIN accounts ac ON a.acno=ac.acno  " & vbCrLf &
                                   " 								,users opr, users spr where  " & vbCrLf &
                                   " 								a.operator = opr.code and a.supervisor = spr.code  ' " & vbCrLf &
                       " 			if @TOBranchCode <> 9999  " & vbCrLf &
                       " 			Begin " & vbCrLf &
                       " 				set @strSql = @strSql + ' AND ac.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf &
                       " 			end				 " & vbCrLf &
                             "         set @strSql = @strSql + ' Order by ac.branchcode,a.acno' " & vbCrLf &
                        " 			Execute SP_ExecuteSQL @strSql " & vbCrLf &
                        " 	END " & vbCrLf &
                        " 	SET NOCOUNT OFF; " & vbCrLf &
                        " 	Return 1 " & vbCrLf &
                        " END TRY " & vbCrLf &
                        " BEGIN CATCH " & vbCrLf &
                        " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf &
                        " 	DECLARE @ErrorSeverity INT; " & vbCrLf &
                        " 	DECLARE @ErrorState INT; " & vbCrLf &
                        " 	SET NOCOUNT OFF; " & vbCrLf &
                        " 	SELECT  " & vbCrLf &
                        "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf &
                        "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf &
                        "     @ErrorState = ERROR_STATE(); " & vbCrLf &
                        " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf &
                        " 	Return 0 " & vbCrLf &
                        " END CATCH " & vbCrLf
            End If
            ' Same execution path as the first function: line breaks are stripped, then the
            ' procedure text runs, and its outcome decides the Boolean below.
            ExecuteQuery(strSQL.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any failure, including a failed drop on SQL Server, ends here and yields False with
            ' the exception discarded.
            Return False
        End Try
    End Function


#End Region

End Class
