' Installs the database procedures behind several exception reports, choosing PL/SQL or T-SQL text
' by DBType: stock statements past their due date, standing instructions set up on a working date,
' standing instructions overdue and unexecuted, and account field changes made on a date. Each
' Create method builds the full CREATE text as a string. On SQL Server it first drops any
' procedure of that name, because a plain CREATE fails when the name is taken, while Oracle's
' CREATE OR REPLACE overwrites in place. The text is then flattened by removing vbNewLine and
' passed to ExecuteQuery. Each installed procedure assembles its SELECT at run time and adds a
' branch-range filter unless the upper branch code is 9999. The methods share no state beyond
' DBType, can run in any order, and return True on success or False if any step throws.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Installs the stock-statement exception procedure. It lists stock transactions whose due date
    ''' is before the given date, joined to the account, its master balance, the matching limit and
    ''' the account type. On Oracle the procedure is named VSTL_REPEXCPSOCKSTMTNOTRECV and takes a
    ''' ref cursor. On SQL Server it is named VSTL_REPEXCPSOCKSTMTNOTRECVWITHEMARKPERIOD and returns
    ''' a result set. Callers must invoke the name that matches the engine.
    ''' </summary>
    Public Function CreateStockStmtRecvStoredProc() As Boolean
        ' Any failure, whether building the text, dropping the old procedure or creating the new
        ' one, is caught below and reported only as False, so the exception detail never reaches
        ' the caller.
        Try
            Dim strProc As String
            ' The DBType test picks the dialect. Any engine other than Oracle gets the T-SQL text
            ' with the dbo schema, so a third engine type would also receive SQL Server syntax.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Each fragment ends with a space before vbNewLine. When the line breaks are
                ' removed before execution, the words still stay apart, for example "IN DATE, "
                ' followed by "p_tobranchcode".
                strProc = " CREATE OR REPLACE PROCEDURE VSTL_REPEXCPSOCKSTMTNOTRECV  " & vbNewLine &
                            "(  " & vbNewLine &
                            "    p_branchcode IN NUMBER, " & vbNewLine &
                            "    p_trndate IN DATE, " & vbNewLine &
                            "    p_tobranchcode IN NUMBER, " & vbNewLine &
                            "    io_CV1 IN OUT SYS_REFCURSOR " & vbNewLine &
                            ")  " & vbNewLine &
                            "AS " & vbNewLine &
                            "v_strSql varchar(4000); " & vbNewLine &
                            "v_err_code   NUMBER; " & vbNewLine &
                            "v_err_msg    VARCHAR2 (200); " & vbNewLine &
                            "BEGIN  " & vbNewLine &
                            "    BEGIN " & vbNewLine &
                            "            v_strSql  := 'select a.trndate,a.Branchcode,b.customerNumber,  a.acno , b.Name, c.CLearBalance,  " & vbNewLine &
                            "                l.limitnumber, l.Amount, a.DueDate, l.stockfreq,at.AlphaCOde,at.CurrencyCode   " & vbNewLine &
                            "                from stocktransaction a,accounts b,AccountMaster c,limitaccount l,Accounttype at   " & vbNewLine &
                            "                Where a.acno = b.acno And at.code = b.Actype and a.acno = c.acno And a.acno = l.acno   " & vbNewLine &
                            "                and b.CurrencyCode = at.CurrencyCode  and a.limitno=l.limitnumber  and  " & vbNewLine &
                            "                a.duedate < ''' || to_char(p_trndate,'dd-MON-yyyy') || ''' and NVL(b.status,0)<>9 and NVL(l.status,0)<>9' ; " & vbNewLine &
                            "                IF p_TOBranchCode <> 9999 THEN      " & vbNewLine &
                            "                    v_strSql  := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' '; " & vbNewLine &
                            "                END IF;                      " & vbNewLine &
                            "            v_strSql  := v_strSql || ' ORDER BY A.branchcode,A.AcNo ';  " & vbNewLine &
                            "OPEN io_CV1 FOR v_strsql; " & vbNewLine &
                            "           " & vbNewLine &
                            "   EXCEPTION " & vbNewLine &
                            "      WHEN OTHERS " & vbNewLine &
                            "      THEN " & vbNewLine &
                            "         v_err_code := SQLCODE; " & vbNewLine &
                            "         v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbNewLine &
                            "         RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbNewLine &
                            "   END; " & vbNewLine &
                            "END; "
            Else
                ' SQL Server has no CREATE OR REPLACE for procedures in this syntax, so an
                ' existing procedure is dropped first. Without this step a second install would
                ' fail, and the Catch would turn that failure into False.
                If CheckStoredProcedureExists("VSTL_REPEXCPSOCKSTMTNOTRECVWITHEMARKPERIOD") Then DropStoredProcedure("VSTL_REPEXCPSOCKSTMTNOTRECVWITHEMARKPERIOD")
                ' The procedure builds its query in @strSql and runs it with SP_ExecuteSQL. The
                ' working date goes into the text through convert style 101, which is mm/dd/yyyy.
                ' The tripled quotes close the literal, add the date and reopen it, so the dynamic
                ' SQL reads duedate < 'mm/dd/yyyy'. IsNull(status,0)<>9 keeps rows whose status is
                ' null. On a branch range of 3 to 7, str(...,4) adds " and A.branchcode between
                ' 3 and     7 ". Success returns 1. The CATCH re-raises the original message,
                ' severity and state, then returns 0.
                strProc = " Create PROCEDURE [dbo].[VSTL_REPEXCPSOCKSTMTNOTRECVWITHEMARKPERIOD] " & vbNewLine &
                        " ( " & vbNewLine &
                        " 	@BranchCode SMALLINT, " & vbNewLine &
                        " 	@WorkingDate DATETIME , " & vbNewLine &
                        "     @TOBranchCode	SMALLINT     " & vbNewLine &
                        " 	) " & vbNewLine &
                        " AS  " & vbNewLine &
                        " Declare @strSql nvarchar(4000) " & vbNewLine &
                        " SET NOCOUNT ON; " & vbNewLine &
                        " BEGIN TRY " & vbNewLine &
                        " 	BEGIN " & vbNewLine &
                        " 				set @strSql=' select a.trndate,a.Branchcode,b.customerNumber,  a.acno , b.Name, c.CLearBalance, " & vbNewLine &
                        " 							l.limitnumber, l.Amount, a.DueDate, l.stockfreq,at.AlphaCOde,at.CurrencyCode  " & vbNewLine &
                        " 							from stocktransaction a,accounts b,AccountMaster c,limitaccount l,Accounttype at  " & vbNewLine &
                        " 							Where a.acno = b.acno And at.code = b.Actype and a.acno = c.acno And a.acno = l.acno  " & vbNewLine &
                        " 							and b.CurrencyCode = at.CurrencyCode  and a.limitno=l.limitnumber  and " & vbNewLine &
                        " 							a.duedate < '''+ convert(varchar(10),@workingDate,101) +''' and IsNull(b.status,0)<>9 and IsNull(l.status,0)<>9' " & vbNewLine &
                        " 						if @TOBranchCode <> 9999  " & vbNewLine &
                        " 						Begin " & vbNewLine &
                        " 							set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbNewLine &
                        " 						end " & vbNewLine &
                        " 					set @strSql = @strSql + ' ORDER BY A.branchcode,A.AcNo ' " & vbNewLine &
                        " 					Execute SP_ExecuteSQL @strSql " & vbNewLine &
                        " 		END " & vbNewLine &
                        " 	SET NOCOUNT OFF; " & vbNewLine &
                        " 	Return 1 " & vbNewLine &
                        " END TRY " & vbNewLine &
                        " BEGIN CATCH " & vbNewLine &
                        " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbNewLine &
                        " 	DECLARE @ErrorSeverity INT; " & vbNewLine &
                        " 	DECLARE @ErrorState INT; " & vbNewLine &
                        " 	SET NOCOUNT OFF; " & vbNewLine &
                        " 	SELECT  " & vbNewLine &
                        "     @ErrorMessage = ERROR_MESSAGE(), " & vbNewLine &
                        "     @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine &
                        "     @ErrorState = ERROR_STATE(); " & vbNewLine &
                        " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbNewLine &
                        " 	Return 0 " & vbNewLine &
                        " END CATCH " & vbNewLine
            End If
            ' Removing vbNewLine sends the whole CREATE statement as one line. The statement
            ' relies on the trailing spaces kept in each fragment. The True and 180 arguments are
            ' passed the same way by every method here.
            ExecuteQuery(strProc.Replace(vbNewLine, ""), True, 180)
            ' True only means ExecuteQuery returned without throwing. Nothing here checks that the
            ' procedure compiles and runs against the current schema.
            Return True
        Catch ex As Exception
            ' The exception is dropped on purpose by design of this method. Callers that need the
            ' reason must reproduce the call themselves.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs VSTL_REPEXCPNEWSIOPENED under the same name on both engines. It lists standing
    ''' instructions whose sidate equals the working date, with credit and debit account types and
    ''' names, the transaction type name, and the charge and postage pattern names. The working date
    ''' is echoed back as a text column named WorkDate.
    ''' </summary>
    Public Function CreateNewSIOpened() As Boolean
        ' The StringBuilder is used only by the Oracle branch. The SQL Server branch builds a
        ' plain concatenated string.
        Dim StrProcedure As New StringBuilder
        Try
            Dim StrProc As String
            ' Both branches leave their text in StrProc, so the single ExecuteQuery call after the
            ' If serves either engine.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Append adds no line breaks. Each fragment therefore ends with a space to keep
                ' words apart, and the vbNewLine removal before execution changes nothing for this
                ' branch.
                StrProcedure.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPNEWSIOPENED ")
                StrProcedure.Append("( ")
                StrProcedure.Append("    p_branchcode    IN  NUMBER, ")
                StrProcedure.Append("    p_WorkingDate   IN  DATE, ")
                StrProcedure.Append("    p_TOBranchCode  IN  NUMBER, ")
                StrProcedure.Append("    io_CV1 IN OUT SYS_REFCURSOR    ")
                StrProcedure.Append(") ")
                StrProcedure.Append("AS ")
                StrProcedure.Append("   v_strsql     VARCHAR (8000); ")
                StrProcedure.Append("   v_err_code   NUMBER; ")
                StrProcedure.Append("   v_err_msg    VARCHAR2 (200); ")
                StrProcedure.Append("BEGIN ")
                StrProcedure.Append("   BEGIN ")
                ' The first three columns repeat expiry and next maturity and add
                ' nextmaturitydate+graceperiod. Because date-plus-number adds days in Oracle, a
                ' grace period of 3 gives a date three days after the next maturity date.
                StrProcedure.Append("      v_strsql := 'select s.expirydate,s.nextmaturitydate,s.nextmaturitydate+s.graceperiod,s.branchcode, ")
                StrProcedure.Append("                    s.code, s.sidate, s.expirydate, s.nextmaturitydate, s.fixedvariable, s.graceperiod,  ")
                StrProcedure.Append("                    s.period, s.amount, s.minbalance, s.multipleof, s.ttcharges, s.postage,  s.sicharges, ")
                StrProcedure.Append("                    s.creditparticulars, s.debitparticulars, s.indicator, s.lastexecutedon,  accr.alphacode ")
                ' In Oracle the aliases follow their expressions without AS, for example
                ' "accr.alphacode cactype". The SQL Server text below writes AS explicitly for the
                ' same column names.
                StrProcedure.Append("                    cactype, s.creditacno cacno,  (select name from accounts where acno = s.creditacno) ")
                StrProcedure.Append("                    crname,  acdr.alphacode dactype, s.debitacno dacno, a.name dname, ")
                ' Inside the outer literal ''SI'' becomes 'SI' in the dynamic SQL. chargesid 1
                ' feeds the sichg column and chargesid 2 feeds sipost. Each is looked up by the
                ' instruction's own pattern code.
                StrProcedure.Append("                    (select distinct(paternname) from commission where chargesid=1 and chgtype=''SI''  ")
                StrProcedure.Append("                    and paterncode=s.sichargescode) sichg,  ")
                StrProcedure.Append("                    (select distinct(paternname) from  ")
                StrProcedure.Append("                    commission where  chargesid=2 and chgtype=''SI'' and paterncode=s.sipostagecode) sipost, ")
                ' The date is spliced in as a dd-MON-yyyy string and closed and reopened with
                ' tripled quotes. WorkDate is therefore a text column, not a date column.
                StrProcedure.Append("                    ''' || to_char(p_WorkingDate,'dd-MON-yyyy')  || ''' WorkDate,T.Name TrnNm  from StandingInstruction s, accounts acr, ")
                StrProcedure.Append("                    accounttype Accr, accounts adr,accounttype acdr, transactiontype t ,accounts  a ")
                StrProcedure.Append("                    where s.creditacno = acr.acno And acr.AcType = accr.Code And s.debitacno = adr.acno  ")
                StrProcedure.Append("                    And adr.AcType = acdr.Code  and s.trntype =t.code and acr.CurrencyCode = accr.CurrencyCode ")
                ' The sidate test compares against the same dd-MON-yyyy string. It relies on
                ' Oracle converting that text back to a date for the comparison.
                StrProcedure.Append("                    and adr.CurrencyCode = acdr.CurrencyCode  and s.sidate=''' || to_char(p_WorkingDate,'dd-MON-yyyy')  || ''' ")
                StrProcedure.Append("                    and s.debitacno = a.acno '; ")
                ' 9999 as the upper branch code means all branches, so no range is added. Any
                ' other value adds an inclusive BETWEEN, so 5 to 5 selects branch 5 alone.
                StrProcedure.Append("            IF p_TOBranchCode <> 9999 THEN  ")
                StrProcedure.Append("               v_strsql := v_strsql || ' and s.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                StrProcedure.Append("            END IF; ")
                StrProcedure.Append("                     ")
                ' ORDER BY is appended last, after the optional branch filter, because it must
                ' follow every WHERE condition.
                StrProcedure.Append("            v_strsql := v_strsql || ' ORDER BY s.branchcode,S.code '; ")
                StrProcedure.Append("            OPEN io_CV1 FOR v_strsql; ")
                StrProcedure.Append("   EXCEPTION ")
                StrProcedure.Append("      WHEN OTHERS ")
                StrProcedure.Append("      THEN ")
                StrProcedure.Append("         v_err_code := SQLCODE; ")
                StrProcedure.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                StrProcedure.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                StrProcedure.Append("   END; ")
                StrProcedure.Append("END; ")
                ' Only the Oracle branch converts the builder. Both paths reach the shared
                ' ExecuteQuery below with StrProc set.
                StrProc = StrProcedure.ToString
            Else
                ' The old procedure is dropped so the plain CREATE below does not fail on a name
                ' that already exists.
                If CheckStoredProcedureExists("VSTL_REPEXCPNEWSIOPENED") Then DropStoredProcedure("VSTL_REPEXCPNEWSIOPENED")
                ' WITH ENCRYPTION keeps the procedure's definition from being read back from the
                ' SQL Server catalog. The query mirrors the Oracle one, with + for concatenation
                ' and convert style 101 (mm/dd/yyyy) in place of to_char. The result columns
                ' therefore carry the same aliases on both engines.
                StrProc = "  Create PROCEDURE [dbo].[VSTL_REPEXCPNEWSIOPENED] " & vbNewLine &
                            " ( " & vbNewLine &
                            "     @BranchCode SMALLINT, " & vbNewLine &
                            "     @WorkingDate DATETIME , " & vbNewLine &
                            "     @TOBranchCode	SMALLINT     " & vbNewLine &
                            " ) " & vbNewLine &
                            " with ENCRYPTION " & vbNewLine &
                            " AS " & vbNewLine &
                            " Declare @strSql nvarchar(4000) " & vbNewLine &
                            " SET NOCOUNT ON; " & vbNewLine &
                            " BEGIN TRY " & vbNewLine &
                            "     BEGIN " & vbNewLine &
                            " 		set @strSql='select s.expirydate,s.nextmaturitydate,s.nextmaturitydate+s.graceperiod,s.branchcode, " & vbNewLine &
                            " 		s.code, s.sidate, s.expirydate, s.nextmaturitydate, s.fixedvariable, s.graceperiod,  " & vbNewLine &
                            " 		s.period, s.amount, s.minbalance, s.multipleof, s.ttcharges, s.postage,  s.sicharges, " & vbNewLine &
                            " 		s.creditparticulars, s.debitparticulars, s.indicator, s.lastexecutedon,  accr.alphacode " & vbNewLine &
                            " 		as cactype, s.creditacno as cacno,  (select name from accounts where acno = s.creditacno) " & vbNewLine &
                            " 		as crname,  acdr.alphacode as dactype, s.debitacno as dacno, a.name as dname, " & vbNewLine &
                            " 		(select distinct(paternname) from commission where chargesid=1 and chgtype=''SI''  " & vbNewLine &
                            " 		and paterncode=s.sichargescode) as sichg,  " & vbNewLine &
                            " 		(select distinct(paternname) from  " & vbNewLine &
                            " 		commission where  chargesid=2 and chgtype=''SI'' and paterncode=s.sipostagecode) as sipost, " & vbNewLine &
                            " 		''' + convert(varchar(10),@WorkingDate,101) + ''' As WorkDate,T.Name As TrnNm  from StandingInstruction s, accounts acr, " & vbNewLine &
                            " 		accounttype Accr, accounts adr,accounttype acdr, transactiontype t ,accounts  a " & vbNewLine &
                            " 		where s.creditacno = acr.acno And acr.AcType = accr.Code And s.debitacno = adr.acno  " & vbNewLine &
                            " 		And adr.AcType = acdr.Code  and s.trntype =t.code and acr.CurrencyCode = accr.CurrencyCode " & vbNewLine &
                            " 		and adr.CurrencyCode = acdr.CurrencyCode  and s.sidate=''' + convert(varchar(10),@WorkingDate,101) + ''' " & vbNewLine &
                            " 		and s.debitacno = a.acno ' " & vbNewLine &
                            " 		if @TOBranchCode <> 9999  " & vbNewLine &
                            " 		    Begin " & vbNewLine &
                            " 		        set @strSql = @strSql + ' and s.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbNewLine &
                            " 		    end " & vbNewLine &
                            " 		set @strSql = @strSql + ' ORDER BY s.branchcode,S.code ' " & vbNewLine &
                            " 		Execute SP_ExecuteSQL @strSql " & vbNewLine &
                            "     End " & vbNewLine &
                            " SET NOCOUNT OFF; " & vbNewLine &
                            " Return 1 " & vbNewLine &
                            " End Try " & vbNewLine &
                            " BEGIN CATCH " & vbNewLine &
                            " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbNewLine &
                            " 	DECLARE @ErrorSeverity INT; " & vbNewLine &
                            " 	DECLARE @ErrorState INT; " & vbNewLine &
                            " 	SET NOCOUNT OFF; " & vbNewLine &
                            " 	SELECT  " & vbNewLine &
                            "     @ErrorMessage = ERROR_MESSAGE(), " & vbNewLine &
                            "     @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine &
                            "     @ErrorState = ERROR_STATE(); " & vbNewLine &
                            " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbNewLine &
                            "     Return 0 " & vbNewLine &
                            " END CATCH " & vbNewLine
            End If
            ' The line breaks are stripped here for the SQL Server text. The Oracle text has none
            ' to remove.
            ExecuteQuery(StrProc.Replace(vbNewLine, ""), True, 180)
            Return True
        Catch ex As Exception
            ' As in the other Create methods, any failure is reduced to False with no detail kept.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs VSTL_REPEXCPUNEXECUTE under the same name on both engines. It lists
    ''' authorised-flag-0 standing instructions still before their expiry date whose next maturity
    ''' plus grace period is already past the working date. Two extra inputs decide whether three
    ''' second-calendar date columns are added.
    ''' </summary>
    Public Function CreateSIUnexecute() As Boolean
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Unlike the other methods, this branch uses AppendLine and calls ExecuteQuery
                ' inside the If. The later removal of vbNewLine depends on AppendLine writing the
                ' same line break as vbNewLine.
                Dim strSQL As New System.Text.StringBuilder
                ' After the breaks are removed, fragments join directly, as in
                ' "VSTL_REPEXCPUNEXECUTE(" and "NUMBER,p_WorkingDate". Every fragment that must
                ' stay apart from its neighbour starts with leading spaces.
                strSQL.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPUNEXECUTE")
                strSQL.AppendLine("(")
                strSQL.AppendLine("    p_BranchCode IN NUMBER,")
                strSQL.AppendLine("    p_WorkingDate IN DATE,")
                strSQL.AppendLine("    p_ShowSecondDate IN NUMBER,")
                strSQL.AppendLine("    p_ByteReportType  IN NUMBER,")
                strSQL.AppendLine("    p_TOBranchCode    IN NUMBER,")
                strSQL.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                strSQL.AppendLine(")")
                strSQL.AppendLine(" AS ")
                strSQL.AppendLine(" v_strSql varchar(4000);")
                strSQL.AppendLine(" v_err_code   NUMBER;")
                strSQL.AppendLine(" v_err_msg    VARCHAR2 (200);")
                strSQL.AppendLine("")
                strSQL.AppendLine(" BEGIN ")
                strSQL.AppendLine("    BEGIN")
                ' The column list is opened here but not closed. The optional date columns and the
                ' FROM clause are appended to v_strSql afterwards, so the order of these
                ' assignments matters.
                strSQL.AppendLine("        v_strSql := 'select s.expirydate,s.nextmaturitydate,s.nextmaturitydate+s.graceperiod,")
                strSQL.AppendLine("                    s.branchcode, s.code, s.sidate, s.expirydate, s.nextmaturitydate, s.fixedvariable,")
                strSQL.AppendLine("                    s.graceperiod, s.period, s.amount, s.minbalance, s.multipleof, s.ttcharges, s.postage, ")
                strSQL.AppendLine("                    s.sicharges, s.creditparticulars, s.debitparticulars, s.indicator, s.lastexecutedon, ")
                strSQL.AppendLine("                    accr.alphacode as cactype, s.creditacno as cacno, ")
                strSQL.AppendLine("                    (select name from accounts where acno = s.creditacno) as crname, ")
                strSQL.AppendLine("                    acdr.alphacode as dactype, s.debitacno as dacno, ")
                strSQL.AppendLine("                    (select name from accounts where s.debitacno = acno) as dname, ")
                strSQL.AppendLine("                    (select distinct(paternname) from commission where chargesid=1 and chgtype=''SI'' and paterncode=s.sichargescode) as sichg, ")
                strSQL.AppendLine("                    (select distinct(paternname) from commission where  chargesid=2 and chgtype=''SI'' and paterncode=s.sipostagecode) as sipost, ''' ")
                strSQL.AppendLine("                    || to_char(p_WorkingDate,'dd-MON-yyyy') ")
                ' The credit and debit alpha and currency codes are selected under the aliases
                ' AlphaCodecr and AlphaCodeDr. The ORDER BY at the end sorts by those aliases.
                strSQL.AppendLine("                    || ''' As WorkDate,T.Name As TrnNm, accr.AlphaCode as AlphaCodecr,accr.CurrencyCode as CurrencyCodecr, acdr.AlphaCode as AlphaCodeDr,acdr.CurrencyCode as CurrencyCodeDr ';")
                strSQL.AppendLine("")
                ' When p_ShowSecondDate is 1 and p_ByteReportType is not 2, three RegionDateMst
                ' lookups add osidate, oexpirydate and onextmaturitydate for the instruction's
                ' dates.
                strSQL.AppendLine("                if p_ShowSecondDate=1 then ")
                strSQL.AppendLine("                        if p_ByteReportType<>2 then ")
                strSQL.AppendLine("                                v_strSql := v_strSql || '  , (Select RegionDate from RegionDateMst where EnglishDate = s.sidate) as osidate, ")
                strSQL.AppendLine("                                            (Select RegionDate from RegionDateMst where EnglishDate = s.expirydate) as oexpirydate, ")
                strSQL.AppendLine("                                            (Select RegionDate from RegionDateMst where EnglishDate = s.nextmaturitydate) as onextmaturitydate ';")
                strSQL.AppendLine("                            end if;")
                strSQL.AppendLine("                    end if;")
                ' When p_ShowSecondDate is not 1 and the type is not 2, the same three columns are
                ' added as empty strings, so the result shape stays the same. For example, flags 0
                ' and 1 give empty columns, 1 and 1 give looked-up dates, and any flag with type 2
                ' gives neither column.
                strSQL.AppendLine("                if  p_ShowSecondDate<>1 then ")
                strSQL.AppendLine("                    if p_ByteReportType<>2 then")
                ' Four quotes inside the outer literal become '' in the dynamic SQL, which is an
                ' empty string literal.
                strSQL.AppendLine("                            v_strSql := v_strSql || ' , '''' as osidate, '''' as oexpirydate, '''' as onextmaturitydate '; ")
                strSQL.AppendLine("                    end if;")
                strSQL.AppendLine("                end if;")
                ' FROM and WHERE come after all optional columns so the SELECT list is complete
                ' before it. A comma-led column appended after this point would be invalid.
                strSQL.AppendLine("                v_strSql := v_strSql || ' From StandingInstruction s, accounts acr,accounttype Accr, accounts adr,accounttype acdr, transactiontype t ")
                strSQL.AppendLine("                                       Where s.creditacno = acr.acno And acr.AcType = accr.Code And s.debitacno = adr.acno And adr.AcType = acdr.Code ")
                strSQL.AppendLine("                                       and s.trntype =t.code and s.authorised =0  ")
                strSQL.AppendLine("                                       and accr.Code = acr.actype and accr.CurrencyCode = acr.CurrencyCode and acdr.code = adr.actype and acdr.CurrencyCode = adr.CurrencyCode ")
                ' Worked case: for a next maturity day D with grace 3, a row appears only when the
                ' working date is after D+3 and before the expiry date. NVL treats a null grace
                ' period as 0 days.
                strSQL.AppendLine("                                       and s.expirydate > ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''  and ( s.nextmaturitydate + nvl(s.graceperiod,0)  ) < ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''  and s.Indicator <> 9 ';")
                ' 9999 means all branches. Otherwise p_BranchCode to p_TOBranchCode, inclusive, is
                ' added after the fixed WHERE conditions.
                strSQL.AppendLine("                if p_TOBranchCode <> 9999 then ")
                strSQL.AppendLine("                     v_strSql := v_strSql || ' and s.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                strSQL.AppendLine("                end if;")
                strSQL.AppendLine("")
                ' The final sort is by branch, instruction code, then the credit and debit alpha
                ' codes by their select-list aliases.
                strSQL.AppendLine("                v_strSql := v_strSql || ' order by s.branchcode,S.code,AlphaCodecr,AlphaCodeDr';")
                strSQL.AppendLine("                    OPEN io_CV1 FOR v_strsql;")
                strSQL.AppendLine("   EXCEPTION")
                strSQL.AppendLine("      WHEN OTHERS")
                strSQL.AppendLine("      THEN")
                strSQL.AppendLine("         v_err_code := SQLCODE;")
                strSQL.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                strSQL.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                strSQL.AppendLine("   END;")
                strSQL.AppendLine("END;")
                ' Oracle's text is executed here, inside the branch. The SQL Server branch
                ' executes its own text further down, so each path runs exactly one ExecuteQuery.
                ExecuteQuery(strSQL.ToString().Replace(vbNewLine, ""), True, 180)
                ' Setting the builder to Nothing only releases this reference. The text has
                ' already been sent.
                strSQL = Nothing
            Else
                ' The existing procedure is dropped first because the CREATE below is not an
                ' upsert.
                If CheckStoredProcedureExists("VSTL_REPEXCPUNEXECUTE") Then DropStoredProcedure("VSTL_REPEXCPUNEXECUTE")

                ' The T-SQL mirrors the Oracle logic: the same two flag tests, the same
                ' empty-string columns and the same filters. It uses IsNull for NVL, style-101
                ' dates and str(...,4) for the branch codes. WITH ENCRYPTION hides the stored
                ' definition from the catalog.
                Dim StrProc As String = "  Create PROCEDURE [dbo].[VSTL_REPEXCPUNEXECUTE] " & vbNewLine &
                            " ( " & vbNewLine &
                            "     @BranchCode SMALLINT, " & vbNewLine &
                            "     @WorkingDate DATETIME, " & vbNewLine &
                            "     @ShowSecondDate INT, " & vbNewLine &
                            "     @ByteReportType  INT, " & vbNewLine &
                            "     @TOBranchCode	SMALLINT " & vbNewLine &
                            " ) " & vbNewLine &
                            " with ENCRYPTION " & vbNewLine &
                            " AS " & vbNewLine &
                            " Declare @strSql nvarchar(4000) " & vbNewLine &
                            " SET NOCOUNT ON; " & vbNewLine &
                            " BEGIN TRY " & vbNewLine &
                            "     BEGIN " & vbNewLine &
                            " 		SET @StrSql='select s.expirydate,s.nextmaturitydate,s.nextmaturitydate+s.graceperiod,s.branchcode, s.code, s.sidate, s.expirydate, s.nextmaturitydate, s.fixedvariable,  " & vbNewLine &
                            " 		s.graceperiod, s.period, s.amount, s.minbalance, s.multipleof, s.ttcharges, s.postage,  " & vbNewLine &
                            " 		s.sicharges, s.creditparticulars, s.debitparticulars, s.indicator, s.lastexecutedon,  " & vbNewLine &
                            " 		accr.alphacode as cactype, s.creditacno as cacno,  " & vbNewLine &
                            " 		(select name from accounts where acno = s.creditacno) as crname ,  " & vbNewLine &
                            " 		acdr.alphacode as dactype, s.debitacno as dacno,  " & vbNewLine &
                            " 		(select name from accounts where s.debitacno = acno) as dname,  " & vbNewLine &
                            " 		(select distinct(paternname) from commission where chargesid=1 and chgtype=''SI'' and paterncode=s.sichargescode) as sichg,  " & vbNewLine &
                            " 		(select distinct(paternname) from commission where  chargesid=2 and chgtype=''SI'' and paterncode=s.sipostagecode) as sipost,  " & vbNewLine &
                            " 		''' + convert(varchar(10),@workingDate,101) + ''' As WorkDate,T.Name As TrnNm,  " & vbNewLine &
                            " 		accr.AlphaCode as AlphaCodecr,accr.CurrencyCode as CurrencyCodecr, " & vbNewLine &
                            " 		acdr.AlphaCode as AlphaCodeDr,acdr.CurrencyCode as CurrencyCodeDr ' " & vbNewLine &
                            " 		if @ShowSecondDate=1  " & vbNewLine &
                            " 		    begin " & vbNewLine &
                            " 		        if @ByteReportType<>2  " & vbNewLine &
                            " 		            begin " & vbNewLine &
                            " 		                set @StrSql=@StrSql + '  , (Select RegionDate from RegionDateMst where EnglishDate = s.sidate) as osidate,  " & vbNewLine &
                            " 		                (Select RegionDate from RegionDateMst where EnglishDate = s.expirydate) as oexpirydate,  " & vbNewLine &
                            " 		                (Select RegionDate from RegionDateMst where EnglishDate = s.nextmaturitydate) as onextmaturitydate ' " & vbNewLine &
                            " 		            end " & vbNewLine &
                            " 		    end " & vbNewLine &
                            " 		if  @ShowSecondDate<>1  " & vbNewLine &
                            " 		    begin " & vbNewLine &
                            " 		        if @ByteReportType<>2 " & vbNewLine &
                            " 		            begin " & vbNewLine &
                            " 		                set @StrSql=@StrSql + ' , '''' as osidate, '''' as oexpirydate, '''' as onextmaturitydate '  " & vbNewLine &
                            " 		            end " & vbNewLine &
                            " 		        end " & vbNewLine &
                            " 		set @StrSql=@StrSql + ' From StandingInstruction s, accounts acr,accounttype Accr, accounts adr,accounttype acdr, transactiontype t  " & vbNewLine &
                            " 		Where s.creditacno = acr.acno And acr.AcType = accr.Code And s.debitacno = adr.acno And adr.AcType = acdr.Code  " & vbNewLine &
                            " 		and s.trntype =t.code and s.authorised =0   " & vbNewLine &
                            " 		and accr.Code = acr.actype and accr.CurrencyCode = acr.CurrencyCode and acdr.code = adr.actype and acdr.CurrencyCode = adr.CurrencyCode  " & vbNewLine &
                            " 		and s.expirydate > ''' + convert(varchar(10),@workingDate,101) + '''  and ( s.nextmaturitydate + IsNull(s.graceperiod,0)  ) < ''' + convert(varchar(10),@workingDate,101) + '''  and s.Indicator <> 9 ' " & vbNewLine &
                            " 		if @TOBranchCode <> 9999  " & vbNewLine &
                            " 		    Begin " & vbNewLine &
                            " 		        set @strSql = @strSql + ' and s.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbNewLine &
                            " 		    end " & vbNewLine &
                            " 		set @strsql=@strsql + ' order by s.branchcode,S.code,AlphaCodecr,AlphaCodeDr' " & vbNewLine &
                            " 		Execute SP_ExecuteSQL @strSql " & vbNewLine &
                            "     End " & vbNewLine &
                            " SET NOCOUNT OFF; " & vbNewLine &
                            " Return 1 " & vbNewLine &
                            " End Try " & vbNewLine &
                            " BEGIN CATCH " & vbNewLine &
                            " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbNewLine &
                            " 	DECLARE @ErrorSeverity INT; " & vbNewLine &
                            " 	DECLARE @ErrorState INT; " & vbNewLine &
                            " 	SET NOCOUNT OFF; " & vbNewLine &
                            " 	SELECT  " & vbNewLine &
                            "     @ErrorMessage = ERROR_MESSAGE(), " & vbNewLine &
                            "     @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine &
                            "     @ErrorState = ERROR_STATE(); " & vbNewLine &
                            " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbNewLine &
                            "     Return 0 " & vbNewLine &
                            " END CATCH " & vbNewLine
                ' Runs the SQL Server CREATE with its line breaks removed. Success returns 1 and a
                ' caught error is re-raised before returning 0.
                ExecuteQuery(StrProc.Replace(vbNewLine, ""), True, 180)

            End If
            ' Reached after either branch has executed its text. Only a thrown exception produces
            ' False.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs the account-change exception procedure. It lists change-history rows on a given
    ''' correction date, joined to the table and field names, the account, its master row, its
    ''' account type matched by code and base type, and the operator and supervisor user codes. On
    ''' Oracle the procedure is named VSTL_REPEXCPAccountsInfoChg. On SQL Server it is named
    ''' VSTL_REPEXCPAccountsInformationChange.
    ''' </summary>
    Public Function CreateMasterInfomationCharges() As Boolean
        Dim StrProcedure As New StringBuilder
        Try
            Dim StrProc As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' As in CreateNewSIOpened, Append adds no line breaks, so each fragment carries
                ' its own separating spaces.
                StrProcedure.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPAccountsInfoChg ")
                StrProcedure.Append("( ")
                StrProcedure.Append("    p_BranchCode                 IN          NUMBER, ")
                StrProcedure.Append("    p_TrnDate                    IN          DATE, ")
                StrProcedure.Append("    p_TOBranchCode               IN          NUMBER, ")
                StrProcedure.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                StrProcedure.Append(") ")
                StrProcedure.Append("AS ")
                StrProcedure.Append("   v_strsql     VARCHAR (8000); ")
                StrProcedure.Append("   v_err_code   NUMBER; ")
                StrProcedure.Append("   v_err_msg    VARCHAR2 (200); ")
                StrProcedure.Append(" BEGIN   ")
                StrProcedure.Append("     BEGIN       ")
                ' The users table is joined twice under the aliases opr and spr, so one row shows
                ' both the operator's and the supervisor's alpha codes. Rows are kept only when
                ' the account status, with null read as 0, is not 9 and its authorised flag is 0.
                StrProcedure.Append("            v_strsql  :=  '  select a.tablename, a.fieldname, b.branchcode, d.acno as customernumber,  ")
                StrProcedure.Append("                          b.acno, b.depositnumber,  b.olddesc as oldvalue, b.NewDesc as NewValue,  ")
                StrProcedure.Append("                          opr.alphacode opr, spr.alphacode spr,b.corrdate,d.name as partyname,at.alphacode as alphacode, ")
                StrProcedure.Append("                          d.currencycode as currencyCode  ")
                StrProcedure.Append("                          from tableandfieldnames a, changehistory b, accountmaster c,accounts d, users opr, users spr, ")
                StrProcedure.Append("                          AccountType at Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and  ")
                StrProcedure.Append("                          b.acno = c.acno  and b.acno =d.acno and b.operator = opr.code  and   ")
                StrProcedure.Append("                          at.code=d.actype and at.basetype=d.basetype and  ")
                StrProcedure.Append("                          b.supervisor = spr.code And NVL(d.status, 0) <> 9 And d.authorised = 0';  ")
                ' The branch range is added before the date condition. Both are plain AND terms,
                ' so their order does not change the result, but ORDER BY must stay at the very
                ' end.
                StrProcedure.Append("            IF p_TOBranchCode <> 9999 THEN   ")
                StrProcedure.Append("                v_strsql  :=  v_strsql || ' and b.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; ")
                StrProcedure.Append("            END IF;      ")
                ' The correction date is compared as a dd-MON-yyyy string, and rows are sorted by
                ' branch and then correction date.
                StrProcedure.Append("            v_strsql  :=  v_strsql || ' and b.corrdate =''' || to_char(p_trndate,'dd-MON-yyyy')  || '''  ")
                StrProcedure.Append("                         and b.acno =d.acno  order by b.branchcode,corrdate  ';  ")
                StrProcedure.Append("      OPEN io_CV1 FOR v_strsql; ")
                StrProcedure.Append("    EXCEPTION ")
                StrProcedure.Append("      WHEN OTHERS ")
                StrProcedure.Append("      THEN ")
                StrProcedure.Append("         v_err_code := SQLCODE; ")
                StrProcedure.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                StrProcedure.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                StrProcedure.Append("    END; ")
                StrProcedure.Append("END; ")
                StrProc = StrProcedure.ToString
            Else
                ' The old procedure is dropped under the SQL Server name, which differs from the
                ' Oracle name above.
                If CheckStoredProcedureExists("VSTL_REPEXCPAccountsInformationChange") Then DropStoredProcedure("VSTL_REPEXCPAccountsInformationChange")
                ' Same query as the Oracle text, using IsNull, style-101 date text and str(...,4)
                ' branch codes. It runs through SP_ExecuteSQL and returns 1 on success or
                ' re-raises and returns 0 on error.
                StrProc = "  Create PROCEDURE [dbo].[VSTL_REPEXCPAccountsInformationChange] " & vbNewLine &
                            " ( " & vbNewLine &
                            "     @BranchCode	SMALLINT, " & vbNewLine &
                            "     @TrnDate	Datetime , " & vbNewLine &
                            "     @TOBranchCode	SMALLINT " & vbNewLine &
                            " ) " & vbNewLine &
                            " with ENCRYPTION " & vbNewLine &
                            " AS " & vbNewLine &
                            " Declare @strSql nvarchar(4000) " & vbNewLine &
                            " SET NOCOUNT ON; " & vbNewLine &
                            " BEGIN TRY " & vbNewLine &
                            "     BEGIN " & vbNewLine &
                            " 		set @strSql  = '  select a.tablename, a.fieldname, b.branchcode, d.acno as customernumber,  " & vbNewLine &
                            " 		b.acno, b.depositnumber,  b.olddesc as oldvalue, b.NewDesc as NewValue,  " & vbNewLine &
                            " 		opr.alphacode opr, spr.alphacode spr,b.corrdate,d.name as partyname,at.alphacode as alphacode, " & vbNewLine &
                            " 		d.currencycode as currencyCode  " & vbNewLine &
                            " 		from tableandfieldnames a, changehistory b, accountmaster c,accounts d, users opr, users spr, " & vbNewLine &
                            " 		AccountType at Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and  " & vbNewLine &
                            " 		b.acno = c.acno  and b.acno =d.acno and b.operator = opr.code  and   " & vbNewLine &
                            " 		at.code=d.actype and at.basetype=d.basetype and  " & vbNewLine &
                            " 		b.supervisor = spr.code And IsNull(d.status, 0) <> 9 And d.authorised = 0' " & vbNewLine &
                            " 		if @TOBranchCode <> 9999  " & vbNewLine &
                            " 		    Begin " & vbNewLine &
                            " 		        set @strSql = @strSql + ' and b.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbNewLine &
                            " 		    end " & vbNewLine &
                            " 		set @strSql = @strSql + ' and b.corrdate =''' + convert(varchar(10),@TrnDate,101) + '''  " & vbNewLine &
                            " 		and b.acno =d.acno  order by b.branchcode,corrdate  ' " & vbNewLine &
                            " 		Execute SP_ExecuteSQL @strSql " & vbNewLine &
                            "     End " & vbNewLine &
                            " SET NOCOUNT OFF; " & vbNewLine &
                            " Return 1 " & vbNewLine &
                            " End Try " & vbNewLine &
                            " BEGIN CATCH " & vbNewLine &
                            " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbNewLine &
                            " 	DECLARE @ErrorSeverity INT; " & vbNewLine &
                            " 	DECLARE @ErrorState INT; " & vbNewLine &
                            " 	SET NOCOUNT OFF; " & vbNewLine &
                            " 	SELECT  " & vbNewLine &
                            "     @ErrorMessage = ERROR_MESSAGE(), " & vbNewLine &
                            "     @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine &
                            "     @ErrorState = ERROR_STATE(); " & vbNewLine &
                            " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbNewLine &
                            "     Return 0 " & vbNewLine &
                            " END CATCH " & vbNewLine
            End If

            ' One ExecuteQuery serves both engines here. The vbNewLine removal affects only the
            ' SQL Server text.
            ExecuteQuery(StrProc.Replace(vbNewLine, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Failure is reported only as False, so a caller cannot tell a drop failure from a
            ' create failure.
            Return False
        End Try

    End Function

End Class
