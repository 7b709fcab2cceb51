' Gathers day-end helpers for a data-access partial class: it installs a database procedure that
' summarises authorised transfer batches by scroll, reads and caches values from bankparameters,
' loads localized messages from a resource assembly, classifies dates as period ends or starts,
' appends alert text to a daily log file, and fills tables through a second connection whose
' string is read from a file. The batch-summary builder checks that systemlock is set and, when
' asked, that the reporting server is live. It then drops and recreates the procedure in the
' dialect that matches DBType. The two cached getters keep their values in instance fields and
' re-read the table whenever the TestMode setting is 1. Most methods wrap failures with
' LANVOVEXError and the method name, while the log writer swallows them.
Imports Solroza.Banking.CBS.Enums
Imports System.Configuration
Imports System.Globalization
Imports System.Text
Imports System.Resources
Imports System.Reflection
Imports System.Transactions


Partial Public Class DataCommon

    ''' <summary>
    ''' Returns False with a message in poutErrMsg when either precondition fails, and True once the
    ''' procedure text has executed; any other failure is thrown. blnUseReportingServer is assigned
    ''' before the procedure is built and stays set after the method returns.
    ''' </summary>
    Public Function CreateTransferBatchSumm(ByRef poutErrMsg As String, ByVal blnReportServer As Boolean) As Boolean
        Dim intIsTerminal As Integer
        Try
            Dim dtIsTerminal As DataTable
            ' The dialect's null-coalescing function turns a NULL systemlock into 0, so a NULL is
            ' treated the same as an unlocked bank.
            dtIsTerminal = OpenDataTable("select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters", "", True)
            ' With no row in bankparameters, intIsTerminal keeps its default of 0 and the call is
            ' refused as if the bank were not in day-end mode.
            If dtIsTerminal.Rows.Count > 0 Then
                intIsTerminal = CInt(dtIsTerminal.Rows(0)(0))
            End If
            dtIsTerminal = Nothing
            If intIsTerminal = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            ' AndAlso means the reporting server is probed only when blnReportServer is True.
            If blnReportServer AndAlso IsReportingServerLive() = False Then
                poutErrMsg = "Reporting Server Not Found, Please check Report Connection"
                Return False
            End If
            blnUseReportingServer = blnReportServer
            ' Dropping first lets the SQL Server text use a plain Create; the Oracle text uses
            ' Create or replace, so it would also succeed without the drop.
            If CheckStoredProcedureExists("VSTL_TransferBatchSumm") Then
                DropStoredProcedure("VSTL_TransferBatchSumm")
            End If

            Dim strSql As New StringBuilder

            ' Oracle returns its rows through the io_CV1 ref cursor, while SQL Server returns them
            ' as the result set of the final exec.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql.AppendLine("Create or replace PROCEDURE VSTL_TransferBatchSumm ")
                strSql.AppendLine("( ")
                strSql.AppendLine("p_dtSupdate In DATE,")
                strSql.AppendLine("p_pCurr IN varchar, ")
                strSql.AppendLine("p_mworkingdate IN DATE,")
                strSql.AppendLine("p_mbranchcode IN Int,")
                strSql.AppendLine("p_Terminal IN int,")
                strSql.AppendLine("p_sTableName IN VARCHAR,")
                strSql.AppendLine("io_CV1 IN OUT SYS_REFCURSOR ")
                strSql.AppendLine(") ")
                strSql.AppendLine("AS ")
                strSql.AppendLine("v_strSql varchar(4000); ")
                strSql.AppendLine("v_strTemp varchar(4000); ")
                strSql.AppendLine("v_strCurr varchar(100); ")
                strSql.AppendLine("v_strCurrwithout varchar(100); ")
                strSql.AppendLine("v_StrFTrnDate VARCHAR(10);")
                strSql.AppendLine("v_err_code NUMBER;")
                strSql.AppendLine(" v_err_msg VARCHAR2(200);")
                strSql.AppendLine("BEGIN")
                ' The date is compared as text in TrnDate filters, so both branches build their
                ' queries around this formatted string rather than the DATE parameter.
                strSql.AppendLine("v_StrFTrnDate := to_char(p_dtSupdate,'dd-MMM-yyyy');")
                ' A currency of ALL, in any case, means no currency filter. Otherwise the code is
                ' uppercased and its single quotes are doubled before being spliced in. For
                ' example, 'usd' becomes " and UPPER(CurrencyCode) = 'USD' ".
                strSql.AppendLine("If Upper(p_pCurr) <> 'ALL' then ")
                strSql.AppendLine("v_strCurr := ' and UPPER(CurrencyCode) = ''' || REPLACE(UPPER(p_pCurr), '''', '''''') || ''' '; ")
                strSql.AppendLine("v_strCurrwithout := ' and UPPER(t.CurrencyCode) = ''' || REPLACE(UPPER(p_pCurr), '''', '''''') || ''' '; ")
                strSql.AppendLine("ELse")
                strSql.AppendLine("v_strCurr := '';")
                strSql.AppendLine("v_strCurrwithout := '';")
                strSql.AppendLine("end if;")
                ' When the requested date is the working date, the query text reads from the
                ' per-terminal table TmpTransferBatches plus p_Terminal. Otherwise that table is
                ' created and filled from p_sTableName first.
                strSql.AppendLine("if p_dtSupdate = p_mworkingdate then")
                strSql.AppendLine("v_strSql := 'select t.CurrencyCode, t.scrollid,sum(t.credits) as CrAmt, sum(t.debits) as DrAmt, u.alphacode as operator,")
                strSql.AppendLine("u1.alphacode as supervisor,")
                strSql.AppendLine("(Select * from (select entrytime from TmpTransferBatches' || p_Terminal || ' d")
                strSql.AppendLine("where d.scrollid = t.scrollid and d.crdr in (3,6) and TrnDate = ''' || v_StrFTrnDate || '''' || v_strCurr || ') where rownum <2 ) entrytime, ")
                strSql.AppendLine("(Select * from (select authorisationtime from TmpTransferBatches' || p_Terminal || ' d")
                strSql.AppendLine("where d.scrollid = t.scrollid and d.crdr in (3,6) and authorisationtime is not null")
                strSql.AppendLine("and TrnDate = ''' || v_StrFTrnDate || '''' || v_strCurr|| ' ) where Rownum < 2 )authorisationtime,t.entrynode from")
                strSql.AppendLine("(select currencycode, scrollid, operator, supervisor, entrynode, sum(credits) as credits, sum(debits) as debits ")
                strSql.AppendLine("from (select scrollid, currencycode, operator, supervisor, entrynode, sum(amount) as credits, cast(0 as number) as debits ")
                strSql.AppendLine("from TmpTransferBatches' || p_Terminal ||")
                strSql.AppendLine("' where status = 0 and authorised = 1 and type < 26 and transactioncode = ' || to_char(p_mbranchcode) || 'and crdr = 3")
                strSql.AppendLine("and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and nvl(systemgenerated,0) = 0 ")
                strSql.AppendLine("and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0and TrnDate = ''' || v_StrFTrnDate || ''' ")
                strSql.AppendLine("' || v_strCurr|| ' group by currencycode, scrollid, operator, supervisor, entrynode';")
                strSql.AppendLine(" else")
                ' Appending p_Terminal to the table name gives each terminal its own work table.
                strSql.AppendLine(" v_strSql := 'Create Table TmpTransferBatches' || p_Terminal || '(entrynode int,authorisationtime DATE,entrytime DATE,scrollid int,crdr int,currencycode varchar(200),operator int,supervisor int,amount number,status int,authorised int,type int,transactioncode int,vouchertakenfrom int,cashieroption int,systemgenerated int,acno Numeric(15),CurrencyAmount number,TrnDate DATE)';")
                strSql.AppendLine(" execute immediate(v_strSql);")
                strSql.AppendLine(" v_strTemp := 'Insert Into TmpTransferBatches' || p_Terminal || '(entrytime,scrollid,crdr,currencycode, operator, supervisor, amount, status,authorised,type,transactioncode,vouchertakenfrom,cashieroption,systemgenerated,acno,CurrencyAmount,TrnDate) ")
                strSql.AppendLine("( select entrytime,scrollid,crdr,currencycode, operator, supervisor, amount, status,authorised,type,transactioncode,vouchertakenfrom,cashieroption,systemgenerated,acno,CurrencyAmount,TrnDate from ' || p_sTableName || ' where TrnDate = ''' || v_StrFTrnDate || ''' ")
                strSql.AppendLine("and NVL(status,0) = 0 and authorised = 1 and type < 26 and transactioncode = ' || to_char(p_mbranchcode) || 'and crdr in ( 3 ,6) ")
                strSql.AppendLine("and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and NVL(systemgenerated,0) = 0")
                strSql.AppendLine("and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0' || v_strCurr || ' ) '; ")
                strSql.AppendLine("execute immediate(v_strTemp);")
                strSql.AppendLine(" v_strSql := 'select scrollid, currencycode, operator, supervisor, entrynode,cast(0 as number) as credits, sum(amount) as debits ")
                strSql.AppendLine("from ' || p_sTableName || ' ")
                strSql.AppendLine("where status = 0 and authorised = 1 and type < 26")
                strSql.AppendLine("and transactioncode = ' || to_char(p_mbranchcode) || 'and crdr = 6 and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13)")
                strSql.AppendLine("and nvl(systemgenerated,0) = 0 and (acno not in (select hoaccountnumber from branchhoaccounts))")
                strSql.AppendLine("and CurrencyAmount>0and TrnDate = ''' || v_StrFTrnDate || '''' || v_strCurr|| ' ")
                strSql.AppendLine("group by currencycode, scrollid, operator, supervisor, entrynode) a group by currencycode, scrollid,")
                strSql.AppendLine("operator, supervisor, entrynode) t ")
                strSql.AppendLine("inner join users u on t.operator = u.code inner join users u1 on t.supervisor = u1.code")
                strSql.AppendLine("' || v_strCurrwithout || ' ")
                strSql.AppendLine("group by t.CurrencyCode,scrollid,u.alphacode , u1.alphacode ,t.entryNode")
                strSql.AppendLine("Order by t.scrollid ';")
                strSql.AppendLine(" end if; ")
                strSql.AppendLine("OPEN io_CV1 FOR v_strsql;")
                ' Any error is cut to 200 characters and raised as application error -20000, so
                ' the caller gets an exception instead of an unopened cursor.
                strSql.AppendLine(" EXCEPTION")
                strSql.AppendLine("WHEN OTHERS")
                strSql.AppendLine("THEN")
                strSql.AppendLine(" v_err_code := SQLCODE;")
                strSql.AppendLine(" v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                strSql.AppendLine(" RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                strSql.AppendLine("END;")
            Else
                strSql.AppendLine(" Create PROCEDURE [dbo].[VSTL_TransferBatchSumm] ")
                strSql.AppendLine(" ( ")
                strSql.AppendLine("	@dtSupdate	DATETIME, ")
                strSql.AppendLine(" @pCurr	varchar(20)='', ")
                strSql.AppendLine(" @mworkingdate	DATETIME, ")
                strSql.AppendLine(" @mbranchcode	Int, ")
                strSql.AppendLine(" @Terminal	int,")
                strSql.AppendLine(" @sTableName VARCHAR(100)) ")
                strSql.AppendLine(" with ENCRYPTION  ")
                strSql.AppendLine(" AS ")
                strSql.AppendLine("	Declare @strSql varchar(4000) ")
                strSql.AppendLine("	Declare @strTemp varchar(4000) ")
                strSql.AppendLine("	Declare @strCurr	varchar(100) ")
                strSql.AppendLine("	Declare @strCurrwithout	varchar(100) ")
                strSql.AppendLine("	DECLARE @StrFTrnDate VARCHAR(10) ")
                strSql.AppendLine(" SET NOCOUNT ON; ")
                strSql.AppendLine(" BEGIN TRY ")
                strSql.AppendLine(" 	BEGIN ")
                ' The name is literal text, because T-SQL does not substitute variables into
                ' identifiers. A # table created inside a procedure is local to the session and is
                ' dropped when the procedure ends.
                strSql.AppendLine(" 		Create Table #TmpTransferBatches@Terminal ")
                strSql.AppendLine(" 			( ")
                strSql.AppendLine(" 				entrynode int,authorisationtime Datetime,entrytime	Datetime,scrollid	int,crdr	int,currencycode varchar(200),operator	int,supervisor	int,amount	money,status	int,authorised	int,type	int,transactioncode	int,vouchertakenfrom	int,cashieroption	int,systemgenerated	int,acno	Numeric(15),CurrencyAmount	money,TrnDate	Datetime ")
                strSql.AppendLine(" 			) ")
                ' Style 101 gives mm/dd/yyyy, exactly ten characters, which fits the VARCHAR(10)
                ' variable.
                strSql.AppendLine(" 		SET @StrFTrnDate=convert(varchar(10),@dtSupdate,101)  ")
                strSql.AppendLine("		If Upper(@pCurr) <> 'ALL'   ")
                strSql.AppendLine("			Begin  ")
                strSql.AppendLine("				set @strCurr = ' and UPPER(CurrencyCode) = ''' + REPLACE(UPPER(@pCurr), '''', '''''') + ''' ' ")
                strSql.AppendLine("				set @strCurrwithout = ' and  UPPER(t.CurrencyCode) = ''' + REPLACE(UPPER(@pCurr), '''', '''''') + ''' ' ")
                strSql.AppendLine("			End  ")
                strSql.AppendLine("		ELse  ")
                strSql.AppendLine("			set @strCurr = '  '  ")
                strSql.AppendLine("			set @strCurrwithout = '	' ")
                ' The insert copies only rows for the date, branch and currency that pass the same
                ' status, type and exclusion filters used later, so the subqueries for entry and
                ' authorisation times search a small set.
                strSql.AppendLine("		set @strTemp = 'Insert Into #TmpTransferBatches@Terminal(entrytime,scrollid,crdr,currencycode, operator, supervisor, amount, status,authorised,type,transactioncode,vouchertakenfrom,cashieroption,systemgenerated,acno,CurrencyAmount,TrnDate)   ")
                strSql.AppendLine("						( select  entrytime,scrollid,crdr,currencycode, operator, supervisor, amount, status,authorised,type,transactioncode,vouchertakenfrom,cashieroption,systemgenerated,acno,CurrencyAmount,TrnDate from ' + @sTableName + '  where TrnDate = ''' + @StrFTrnDate + ''' ")
                ' str(@mbranchcode,4) right-aligns the code in four characters, so branch 7 is
                ' spliced in as '   7' and still compares as a number.
                strSql.AppendLine("						and Isnull(status,0) = 0 and authorised = 1 and type < 26 and transactioncode = ' + str(@mbranchcode,4) + '  and crdr in ( 3 ,6) ")
                strSql.AppendLine("						and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and isnull(systemgenerated,0) = 0    ")
                strSql.AppendLine("						and (acno not in (select hoaccountnumber from branchhoaccounts))   and CurrencyAmount>0  ' + @strCurr + ' ) ' ")
                ' exec runs in a nested scope that can still see the # table created by this
                ' procedure, which is why both the insert and the select below can reach it.
                strSql.AppendLine("		exec(@strTemp) ")
                ' The inner union all sums amounts of crdr 3 rows as credits and crdr 6 rows as
                ' debits per currency, scroll, operator, supervisor and node. The outer query
                ' regroups these and joins users twice to show the alphacodes. For example, a
                ' scroll with crdr 3 amounts of 100 and 50 and one crdr 6 amount of 150 yields
                ' CrAmt 150 and DrAmt 150.
                strSql.AppendLine("		set @StrSql = 'select t.CurrencyCode, t.scrollid,sum(t.credits) as CrAmt, sum(t.debits) as DrAmt, u.alphacode as operator,  ")
                strSql.AppendLine("							u1.alphacode as supervisor,    ")
                ' top 1 without an order by takes whichever matching row the engine returns first,
                ' giving one entry time per scroll.
                strSql.AppendLine("							entrytime=(select top 1 entrytime from #TmpTransferBatches@Terminal d  ")
                strSql.AppendLine("							where d.scrollid = t.scrollid and d.crdr in (3,6) and TrnDate = ''' + @StrFTrnDate + '''  ' + @strCurr + '),     ")
                strSql.AppendLine("							authorisationtime=(select top 1 authorisationtime from #TmpTransferBatches@Terminal d  ")
                strSql.AppendLine("							where d.scrollid = t.scrollid and d.crdr in (3,6) and authorisationtime is not null  ")
                strSql.AppendLine("							and TrnDate = ''' + @StrFTrnDate + '''  ' + @strCurr  + ' ),  t.entrynode from  ")
                strSql.AppendLine("							(select currencycode, scrollid, operator, supervisor, entrynode, sum(credits) as credits, sum(debits) as debits   ")
                strSql.AppendLine("							from (select scrollid, currencycode, operator, supervisor, entrynode, sum(amount) as credits, cast(0 as money) as debits   ")
                strSql.AppendLine("							from #TmpTransferBatches@Terminal  ")
                strSql.AppendLine("							where status = 0 and authorised = 1 and type < 26 and transactioncode = ' + str(@mbranchcode,4) + '  and crdr = 3  ")
                strSql.AppendLine("							and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and isnull(systemgenerated,0) = 0   ")
                strSql.AppendLine("							and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0  and TrnDate = ''' + @StrFTrnDate + '''   ")
                strSql.AppendLine("							' + @strCurr  + ' group by currencycode, scrollid, operator, supervisor, entrynode ")
                strSql.AppendLine("							union all   ")
                strSql.AppendLine("							select scrollid, currencycode, operator, supervisor, entrynode,  cast(0 as money) as credits, sum(amount) as debits   ")
                strSql.AppendLine("							from #TmpTransferBatches@Terminal where status = 0 and authorised = 1 and type < 26  ")
                strSql.AppendLine("							and transactioncode = ' + str(@mbranchcode,4) + '  and crdr = 6 and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13)    ")
                strSql.AppendLine("							and isnull(systemgenerated,0) = 0  and (acno not in (select hoaccountnumber from branchhoaccounts))  ")
                strSql.AppendLine("							and CurrencyAmount>0  and TrnDate = ''' + @StrFTrnDate + '''  ' + @strCurr  + '   ")
                strSql.AppendLine("							group by currencycode, scrollid, operator, supervisor, entrynode  ) a group by currencycode, scrollid,  ")
                strSql.AppendLine("							operator, supervisor, entrynode) t   ")
                strSql.AppendLine("							inner join users u on t.operator = u.code inner join users u1 on t.supervisor = u1.code    ")
                strSql.AppendLine("							' + @strCurrwithout   + ' ")
                strSql.AppendLine("							group by t.CurrencyCode,scrollid,u.alphacode , u1.alphacode ,t.entryNode  ")
                strSql.AppendLine("							Order by t.scrollid ' ")
                strSql.AppendLine("				exec(@StrSql)  ")
                strSql.AppendLine("	END  ")
                strSql.AppendLine("	SET NOCOUNT OFF;  ")
                strSql.AppendLine("	Return 1  ")
                strSql.AppendLine(" END TRY  ")
                strSql.AppendLine(" BEGIN CATCH ")
                strSql.AppendLine("	DECLARE @ErrorMessage VARCHAR(4000);  ")
                strSql.AppendLine("	DECLARE @ErrorSeverity INT;  ")
                strSql.AppendLine("	DECLARE @ErrorState INT;  ")
                strSql.AppendLine("	SET NOCOUNT OFF;  ")
                strSql.AppendLine("	SELECT   ")
                strSql.AppendLine("    @ErrorMessage = ERROR_MESSAGE(),  ")
                strSql.AppendLine("    @ErrorSeverity = ERROR_SEVERITY(),  ")
                strSql.AppendLine("    @ErrorState = ERROR_STATE();  ")
                ' The original message, severity and state are re-raised, so the caller sees the
                ' real database error and not just the 0 return code.
                strSql.AppendLine("	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)  ")
                strSql.AppendLine("	Return 0  ")
                strSql.AppendLine(" END CATCH  ")

            End If
            ' The whole text is sent as one statement, since SQL Server requires CREATE PROCEDURE
            ' to be the only statement in its batch.
            ExecuteQuery(strSql.ToString, True, 180)
            strSql = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTransferBatchSumm", "DataCommon", True)
        End Try
    End Function

    Public Function getBankWorkingDate() As DateTime
        Try
            ' A NULL workingdate cannot be converted by CDate, and the error is rethrown labelled
            ' getWorkingDate.
            Return CDate(ExecuteScalar("select workingdate from bankparameters", True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getWorkingDate", "DataCommon", True)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Builds a derived table, aliased with the table's own name, that lists each code having an
    ''' EN-US row, with the description in the requested language where one exists and the English
    ''' one otherwise. For example, Branch and fr-fr give a left join on Branch b with
    ''' UPPER(b.LangID)='FR-FR' and end in ") Branch". A blank table name returns an empty string,
    ''' and a blank language falls back to EN-US.
    ''' </summary>
    Public Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then Return ""
        TableName = TableName.Trim
        If String.IsNullOrEmpty(LangCode) Then LangCode = "EN-US"
        If LangCode.Trim = "" Then LangCode = "EN-US"
        LangCode = LangCode.Trim
        Return "(SELECT a.Code as Code," & _
             GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM " & TableName & " a LEFT OUTER JOIN " & TableName & _
             " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper.Replace("'", "''") & "' WHERE UPPER(a.LangID)='EN-US') " & TableName
    End Function

    Protected Function getBankNature() As Short
        Try
            ' 0 doubles as the "not loaded" marker, so a stored banknature of 0 or NULL is queried
            ' again on every call. Appending "" turns a missing TestMode setting into an empty
            ' string instead of Nothing.
            If shtBankNature = 0 OrElse (ConfigurationManager.AppSettings("TestMode") & "").Trim = "1" Then
                Dim objbanknature As Object
                objbanknature = ExecuteScalar("select banknature from bankparameters", True)
                If Not IsDBNull(objbanknature) Then
                    shtBankNature = CShort(objbanknature)
                    getBankNature = shtBankNature
                Else
                    getBankNature = 0
                End If
            Else
                getBankNature = shtBankNature
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getBankNature", "DataCommon", True)
        End Try
    End Function

    Protected Function getAcTypeWiseCharges() As Boolean
        Try
            ' A separate "assigned" flag is needed because False is a valid cached value. The flag
            ' is set after the read, so a failed read is tried again on the next call, while a
            ' NULL leaves later calls returning False until TestMode is 1.
            If blnActypeWiseChgAssign = False OrElse (ConfigurationManager.AppSettings("TestMode") & "").Trim = "1" Then
                Dim objActypeWiseChg As Object
                objActypeWiseChg = ExecuteScalar("select ActypeWiseChg from bankparameters", True)
                blnActypeWiseChgAssign = True
                If Not IsDBNull(objActypeWiseChg) Then
                    ' Only the value 1 turns the flag on; any other number caches False.
                    If CShort(objActypeWiseChg) = 1 Then
                        blnActypeWiseChg = True
                        getAcTypeWiseCharges = blnActypeWiseChg
                    Else
                        blnActypeWiseChg = False
                        getAcTypeWiseCharges = blnActypeWiseChg
                    End If
                Else
                    getAcTypeWiseCharges = False
                End If
            Else
                getAcTypeWiseCharges = blnActypeWiseChg
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getAcTypeWiseCharges", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Get business messages from resources 
    ''' </summary>
    ''' <param name="Key">Message Key</param>
    ''' <param name="Values">Values to replace place holders</param>
    Public Function GetBusinessMessage(ByVal pBusinessResource As BusinessResource, ByVal Key As String, ByVal ParamArray Values() As String) As String

        Dim MyResourceManger As ResourceManager
        Dim rm As New Object

        Try

            ' A blank or whitespace-only key is rejected here, and the outer Catch wraps the
            ' ArgumentNullException like any other failure.
            If String.IsNullOrEmpty(Key) OrElse Key.Trim.Length = 0 Then
                Throw New ArgumentNullException("Key", "Key can not be blank.")
            End If
            Dim MessgeBuilder As String
            Dim Message As String = String.Empty
            Dim ResourceName As String = "BusinessResource.CommonResource"
            ' Enum values not listed, including CommonResource, keep the default CommonResource
            ' name.
            Select Case pBusinessResource
                Case BusinessResource.AccountResource
                    ResourceName = "BusinessResource.AccountResource"
                Case BusinessResource.TransResource
                    ResourceName = "BusinessResource.TransResource"
                Case BusinessResource.CustomerResource
                    ResourceName = "BusinessResource.CustomerResource"
                Case BusinessResource.CommonResource2
                    ResourceName = "BusinessResource.CommonResource2"
                Case BusinessResource.ReportResource
                    ResourceName = "BusinessResource.ReportResource"
            End Select
            ' The resource assembly is loaded by name and a new ResourceManager is built on every
            ' call; Finally releases it whether or not the lookup succeeds.
            MyResourceManger = New ResourceManager(ResourceName, Assembly.Load("BusinessResource"))
            ' A failed lookup falls back to the key itself, so a missing resource shows its key
            ' instead of raising an error.
            Try
                Message = MyResourceManger.GetString(Key)
            Catch ex As Exception
                Message = Key
            End Try
            If String.IsNullOrEmpty(Message) Then
                Message = Key
            Else
                MessgeBuilder = Message.Trim

                ' Placeholders are written @p1, @p2 and so on, and the number of split pieces
                ' bounds the loop. If Values is shorter, the index error removes the placeholder.
                ' For example, "Account @p1 closed on @p2" with one value "101" splits into three
                ' pieces and gives " Account 101 closed on ".
                Dim arrSplit As String() = Split(MessgeBuilder, "@p", -1, CompareMethod.Binary)
                If Not arrSplit.Length = 0 Then
                    For i As Integer = 0 To arrSplit.Length - 1
                        Try
                            MessgeBuilder = MessgeBuilder.Replace("@p" & CStr(i + 1), Values(i))
                        Catch ex As Exception
                            MessgeBuilder = MessgeBuilder.Replace("@p" & CStr(i + 1), "")
                        End Try

                    Next i
                End If
                ' Found messages come back with a leading space, while a fallback key is returned
                ' trimmed and without one.
                Return " " & MessgeBuilder
            End If
            Return Message.Trim
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBusinessMessage", "DataCommon", True)
        Finally
            If Not IsNothing(MyResourceManger) Then
                MyResourceManger.ReleaseAllResources()
            End If
            MyResourceManger = Nothing
        End Try
    End Function

    ''' <summary>
    ''' All four outputs are reset first, so a caller's old values never carry over. Month end uses
    ''' DaysInMonth, so the 29th of February counts only in leap years. Quarter ends are fixed at 31
    ''' March, 30 June, 30 September and 31 December; half-year ends at 31 March and 30 September;
    ''' year end at 31 March. For example, 31 March sets all four flags, and 30 September sets every
    ''' flag except year end.
    ''' </summary>
    Public Sub GetMonthEndType(ByVal dtTrndate As Date, ByRef blnMonthEnd As Boolean, ByRef blnQuarterEnd As Boolean, ByRef blnHalfYearEnd As Boolean, ByRef blnYearEnd As Boolean)
        Try
            Dim shtTrnDay As Byte = CByte(dtTrndate.Day)
            Dim shtTrnMonth As Byte = CByte(dtTrndate.Month)
            blnMonthEnd = False
            blnQuarterEnd = False
            blnHalfYearEnd = False
            blnYearEnd = False
            If Date.DaysInMonth(dtTrndate.Year, dtTrndate.Month) = dtTrndate.Day Then blnMonthEnd = True
            If (shtTrnDay = 31 And shtTrnMonth = 3) Or (shtTrnDay = 30 And shtTrnMonth = 6) Or (shtTrnDay = 30 And shtTrnMonth = 9) Or (shtTrnDay = 31 And shtTrnMonth = 12) Then blnQuarterEnd = True
            If (shtTrnDay = 31 And shtTrnMonth = 3) Or (shtTrnDay = 30 And shtTrnMonth = 9) Then blnHalfYearEnd = True
            If (shtTrnDay = 31 And shtTrnMonth = 3) Then blnYearEnd = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthEndType", "DataCommon", True)
        End Try
    End Sub

    Public Sub SaveAlerLog(ByVal strLog As String)
        Dim strLogFilePath As String
        Try
            ' A missing ErrorLogPath makes ToString throw, and the Catch below drops the entry
            ' silently.
            strLogFilePath = ConfigurationManager.AppSettings("ErrorLogPath").ToString
            ' Trailing separators are trimmed so exactly one backslash joins the folder and the file name.
            strLogFilePath = strLogFilePath.TrimEnd("/"c, "\"c)
            ' A new file is used for each calendar day, named Aler followed by yyyyMMdd. The en-US
            ' culture keeps the name and time stamp independent of the thread's culture.
            strLogFilePath = strLogFilePath & "\Aler" & Date.Now.ToString("yyyyMMdd", New System.Globalization.CultureInfo("en-US")) & ".txt"
            ' Each entry is a 12-hour time with AM/PM, the text, and three line breaks, so entries
            ' are separated by two blank lines.
            strLog = Date.Now.ToString("hh:mm:ss tt", New System.Globalization.CultureInfo("en-US")) & vbCrLf & strLog & vbCrLf & vbCrLf & vbCrLf
            System.IO.File.AppendAllText(strLogFilePath, strLog)
        Catch ex As Exception
            ' Do not throw error - this error can be ignored
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same four quarter-end day and month pairs as GetMonthEndType.
    ''' </summary>
    Protected Function IsQuarterEndDate(ByVal dtTrndate As DateTime) As Boolean
        Try
            Dim shtTrnDay As Byte = CByte(dtTrndate.Day)
            Dim shtTrnMonth As Byte = CByte(dtTrndate.Month)
            If (shtTrnDay = 31 And shtTrnMonth = 3) Or (shtTrnDay = 30 And shtTrnMonth = 6) Or (shtTrnDay = 30 And shtTrnMonth = 9) Or (shtTrnDay = 31 And shtTrnMonth = 12) Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsQuarterEndDate", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Opens a dedicated SqlConnection for each call, built from the string in ConnectionStringIB,
    ''' and closes and disposes it in Finally whether or not the fill succeeds.
    ''' </summary>
    Protected Function OpenDataTableIB(ByVal strSQL As String) As DataTable
        'Opens a data table using the IB connection string.
        Dim tmpCon As Data.SqlClient.SqlConnection = Nothing
        Dim tmpDa As Data.Common.DbDataAdapter = Nothing
        Dim dtTran As DataTable = New DataTable

        Try
            tmpCon = New Data.SqlClient.SqlConnection
            tmpCon.ConnectionString = ConnectionStringIB(DBType)
            tmpCon.Open()

            tmpDa = GetDataAdapter(strSQL, tmpCon)
            tmpDa.Fill(dtTran)

            Return dtTran
        Catch ex As Exception
            ' Only the server and database names are attached to the exception, not the full
            ' connection string.
            If Not tmpCon Is Nothing AndAlso Not String.IsNullOrEmpty(tmpCon.ConnectionString) Then
                ex.Data.Add("ConnString", "Server=" & tmpCon.DataSource & ";Database=" & tmpCon.Database)
            End If
            Throw LANVOVEXError(ex, "OpenDataTableIB", "DataCommon", True)
        Finally
            If Not tmpCon Is Nothing Then
                If tmpCon.State <> ConnectionState.Closed Then tmpCon.Close()
                tmpCon.Dispose()
                tmpCon = Nothing
            End If
            If Not tmpDa Is Nothing Then
                tmpDa.Dispose()
            End If
            tmpDa = Nothing
        End Try
    End Function

    ''' <summary>
    ''' True only on the first day of January, April, July or October.
    ''' </summary>
    Protected Function IsQuarterStartDate(ByVal dtTrndate As DateTime) As Boolean
        Try
            Dim shtTrnDay As Byte = CByte(dtTrndate.Day)
            Dim shtTrnMonth As Byte = CByte(dtTrndate.Month)
            If (shtTrnDay = 1 And shtTrnMonth = 4) Or (shtTrnDay = 1 And shtTrnMonth = 7) Or (shtTrnDay = 1 And shtTrnMonth = 10) Or (shtTrnDay = 1 And shtTrnMonth = 1) Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsQuarterEndDate", "BusinessCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Reads treasurydbconn.txt from the DBCONNFILEPATH folder, or from the application base
    ''' directory when that setting is absent, and returns what GetStringFromEncryptedFile yields
    ''' for it. A missing file raises an error that names the full path.
    ''' </summary>
    Private ReadOnly Property ConnectionStringIB(ByVal dbtype As EnumClass.DataBaseTypeEnum) As String
        Get
            Dim objFunctions As Solroza.General.clsFunctions
            Dim strFileName As String = ""
            Dim strFilePath As String = ""
            If IsNothing(ConfigurationManager.AppSettings("DBCONNFILEPATH")) Then
                strFilePath = AppDomain.CurrentDomain.BaseDirectory
            Else
                strFilePath = ConfigurationManager.AppSettings("DBCONNFILEPATH") & ""
            End If
            ' A setting that is present but blank is treated as a configuration error instead of
            ' falling back to the base directory.
            If String.IsNullOrEmpty(strFilePath) OrElse strFilePath.Trim = "" Then
                Throw New Exception("DBCONNFILEPATH is not set in config file.")
            End If
            objFunctions = New Solroza.General.clsFunctions
            strFileName = strFilePath & "\treasurydbconn.txt"
            If System.IO.File.Exists(strFileName) Then
                Return objFunctions.GetStringFromEncryptedFile(strFileName)
            End If
            objFunctions = Nothing
            Throw New Exception(strFileName & " not found")
        End Get
    End Property
End Class
