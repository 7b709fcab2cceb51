' Generates and installs a SQL Server stored procedure that reports a single day's cash book,
' after two gate checks decide whether the rebuild may run. The method reads the system lock flag
' and, when asked, checks the reporting server, then records that choice in the shared
' blnUseReportingServer field. It drops any existing procedure of the same name and sends the
' whole CREATE PROCEDURE text, built line by line in a StringBuilder, as one batch. The generated
' procedure builds WHERE fragments from its parameters, picks the daily or a monthly transaction
' table, and totals amounts and counts per account into #CB1 and #CB2. It then returns one result
' set and fills three output values, so this method must succeed before anything runs the
' procedure, and each rerun replaces the previous definition.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Text
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Functions
Imports System.Transactions

Partial Public Class DataCommon
    ''' <summary>
    ''' Rebuilds lanvovex_REPCashBook after checking day-end mode and, when blnReportServer is True,
    ''' the reporting server. Returns False with poutErrMsg set only for those two checks; any other
    ''' failure is raised through LANVOVEXError.
    ''' </summary>
    Public Function CreateCashBookStoredProc(ByRef poutErrMsg As String, ByVal blnReportServer As Boolean) As Boolean
        ' Every failure inside this block, including database errors from the drop or the create,
        ' leaves through the Catch below; only the two gate checks return False.
        Try
            Dim sSql As String
            Dim inSystemLock As Integer
            Dim dt As DataTable
            Dim sCreateProc As StringBuilder

            ' The parameter-name constants are spliced into the text, but the body also names
            ' @TrnDate, @OpeningBal, @blnExclFritrn, @blnExclPLInit and @blnCompressed literally,
            ' so renaming a constant alone would produce a body that refers to an undeclared
            ' variable and fails to create.
            Const cProcName As String = "lanvovex_REPCashBook"
            Const cParmNameTrnDate As String = "@TrnDate"
            Const cParmNameBranchCode As String = "@BranchCode"
            Const cparmNameCurrencyCode As String = "@CurrencyCode"
            Const cParmNameFromAcType As String = "@FromAcType"
            Const cParmNameToAcType As String = "@ToAcType"
            Const cParmNameOpeningBal As String = "@OpeningBal"
            Const cParmNameTotalCrCash As String = "@TotalCrCash"
            Const cParmNameTotalDrCash As String = "@TotalDrCash"
            Const cParmNameExclFritrn As String = "@blnExclFritrn"
            Const cParmNameExclPLInit As String = "@blnExclPLInit"
            Const cParmNameCompressed As String = "@blnCompressed"

            ' isnull maps a NULL lock to 0, and when bankparameters has no row the Integer keeps
            ' its default of 0, so both cases fall into the day-end rejection below.
            sSql = "select isnull(systemlock,0) from bankparameters"
            dt = OpenDataTable(sSql, "", True)
            If dt.Rows.Count > 0 Then
                inSystemLock = CInt(dt.Rows(0).Item(0))
            End If
            dt = Nothing
            If inSystemLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            ' AndAlso means the reporting server is probed only when the caller asks for it; if
            ' that probe fails, the shared field keeps its previous value.
            If blnReportServer = True AndAlso IsReportingServerLive() = False Then
                poutErrMsg = "Reporting Server Not Found, Please check Report Connection"
                Return False
            Else
                ' Assigned before any of the database calls below and left set after the method
                ' returns, so it also reflects this caller's choice for later calls.
                blnUseReportingServer = blnReportServer
            End If

            ' CREATE PROCEDURE fails when the name already exists, so the old one is removed
            ' first; this literal must stay equal to cProcName or the drop and the create will
            ' target different procedures.
            If CheckStoredProcedureExists("lanvovex_REPCashBook") = True Then
                DropStoredProcedure("lanvovex_REPCashBook")
            End If

            sSql = ""
            sCreateProc = New StringBuilder()
            ' Only @TrnDate is required; the defaults mean all branches (0), all currencies
            ' (empty), account types 0 through 9999 and no exclusions or compression, while the
            ' three MONEY OUTPUT parameters carry the cash totals and opening balance back to the
            ' caller.
            sCreateProc.AppendLine(" CREATE PROCEDURE [dbo].[" & cProcName & "] ")
            sCreateProc.AppendLine(" (  ")
            sCreateProc.AppendLine("     " & cParmNameTrnDate & " DATETIME,  ")
            sCreateProc.AppendLine("     " & cParmNameBranchCode & " SMALLINT=0,  ")
            sCreateProc.AppendLine("     " & cparmNameCurrencyCode & "    VARCHAR(5)='', ")
            sCreateProc.AppendLine("     " & cParmNameFromAcType & " SMALLINT=0, ")
            sCreateProc.AppendLine("     " & cParmNameToAcType & " SMALLINT=9999, ")
            sCreateProc.AppendLine("     " & cParmNameOpeningBal & " MONEY OUTPUT, ")
            sCreateProc.AppendLine("     " & cParmNameTotalCrCash & " MONEY OUTPUT, ")
            sCreateProc.AppendLine("     " & cParmNameTotalDrCash & " MONEY     OUTPUT,  ")
            sCreateProc.AppendLine("     " & cParmNameExclFritrn & " bit = 0,  ")
            sCreateProc.AppendLine("     " & cParmNameExclPLInit & " bit = 0,  ")
            sCreateProc.AppendLine("     " & cParmNameCompressed & " bit = 0  ")
            sCreateProc.AppendLine(" )  ")
            ' WITH ENCRYPTION makes SQL Server keep the stored definition unreadable through the
            ' catalog, so the text built here is the place to read or change it.
            sCreateProc.AppendLine(" With ENCRYPTION ")
            sCreateProc.AppendLine(" AS  ")
            sCreateProc.AppendLine(" SET NOCOUNT ON;  ")
            sCreateProc.AppendLine(" DECLARE @strSql NVARCHAR(4000) ")
            sCreateProc.AppendLine(" DECLARE @WorkingDate DateTime ")
            sCreateProc.AppendLine(" DECLARE @sDtCondition VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @sBrCondition VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @sCurrCondition VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @sCurrCondition2 VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @sTableName VARCHAR(100) ")
            sCreateProc.AppendLine(" DECLARE @dGLAC NUMERIC(15,0) ")
            sCreateProc.AppendLine(" DECLARE @strCondition VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @StrTrnDate VARCHAR(10) ")
            sCreateProc.AppendLine(" DECLARE @strExclFritrn VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @strExclPLInit VARCHAR(1000) ")
            sCreateProc.AppendLine(" DECLARE @ParmDefinition nvarchar(500); ")
            ' Success returns 1; the CATCH block re-raises the original error and returns 0.
            sCreateProc.AppendLine(" BEGIN TRY  ")
            sCreateProc.AppendLine("     BEGIN ")
            ' Each filter fragment is either empty or ends with ' and ', so they can be
            ' concatenated in any order ahead of the fixed predicates that close the WHERE clause.
            sCreateProc.AppendLine("         SET @strExclFritrn = '' ")
            sCreateProc.AppendLine("         IF @blnExclFritrn = 1 --Exclude Fritrans Voucher ")
            sCreateProc.AppendLine("         	BEGIN  ")
            ' Quotes are doubled twice over: '''' and ''Y'' inside this T-SQL literal become ''
            ' and 'Y' in @strExclFritrn, so the dynamic SQL reads IsNull(M.TokenId,'')<>'Y'. Rows
            ' with VoucherTakenFrom 191 or 195 are kept only when their own column test passes;
            ' other sources are unaffected.
            sCreateProc.AppendLine("             SET @strExclFritrn = ' ( m.VoucherTakenFrom<>191 Or (m.VoucherTakenFrom=191 and IsNull(M.FriTransIndicator,0)<>1) )  ' + ")
            sCreateProc.AppendLine("                 ' and ( m.VoucherTakenFrom<>195 Or (m.VoucherTakenFrom=195 and IsNull(M.TokenId,'''')<>''Y'') ) and ' ")
            sCreateProc.AppendLine("             END ")
            sCreateProc.AppendLine("         --END::@blnExclFritrn")
            sCreateProc.AppendLine("         SET @strExclPLInit = '' ")
            sCreateProc.AppendLine("         IF @blnExclPLInit = 1 --Exclude PL Initialize vouchers ")
            sCreateProc.AppendLine("         	BEGIN  ")
            sCreateProc.AppendLine("             SET @strExclPLInit = ' M.VoucherTakenFrom<>1037 and M.VoucherTakenFrom<>1059 and ' ")
            sCreateProc.AppendLine("             END ")
            sCreateProc.AppendLine("         --END::@blnExclPLInit")

            ' Style 101 renders the date as mm/dd/yyyy, exactly ten characters, dropping any time
            ' part; this text is later quoted into the dynamic date test and the balance lookups.
            sCreateProc.AppendLine("         SET @StrTrnDate=convert(varchar(10)," & cParmNameTrnDate & ",101) ")
            sCreateProc.AppendLine("         --BEGIN::GET WORKING DATE ")
            ' A branch code of 0 takes the bank-wide working date, and any other code takes that
            ' branch's own working date; the result decides both the source table and the
            ' opening-balance method further down.
            sCreateProc.AppendLine("         IF " & cParmNameBranchCode & "=0  ")
            sCreateProc.AppendLine("             BEGIN ")
            sCreateProc.AppendLine("             SELECT @WorkingDate = WorkingDate FROM BankParameters ")
            sCreateProc.AppendLine("             END ")
            sCreateProc.AppendLine("         ELSE ")
            sCreateProc.AppendLine("             BEGIN ")
            sCreateProc.AppendLine("             SELECT @WorkingDate = WorkingDate FROM BranchMaster WHERE Code = " & cParmNameBranchCode & " ")
            sCreateProc.AppendLine("             END ")
            sCreateProc.AppendLine("         --END::GET WORKING DATE ")
            sCreateProc.AppendLine("      ")
            sCreateProc.AppendLine("        SET @sDtCondition = ' TrnDate = ''' + @StrTrnDate + ''' and ' ")

            sCreateProc.AppendLine("        If " & cParmNameBranchCode & " > 0  ")
            sCreateProc.AppendLine("        BEGIN ")
            ' STR pads to ten characters, so branch 5 becomes ' M.BranchCode =          5 And ',
            ' which SQL reads as a plain number.
            sCreateProc.AppendLine("            SET @sBrCondition = ' M.BranchCode = ' + STR(" & cParmNameBranchCode & ") + ' And ' ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("        ELSE ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            SET @sBrCondition = '' ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        If " & cparmNameCurrencyCode & " = ''  ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            SET @sCurrCondition = '' ")
            sCreateProc.AppendLine("            SET @sCurrCondition2 = '' ")
            sCreateProc.AppendLine("        END  ")
            sCreateProc.AppendLine("        Else ")
            sCreateProc.AppendLine("        BEGIN ")
            ' REPLACE doubles any single quote in the currency so it cannot end the literal, and
            ' UPPER on both sides makes the match case-insensitive.
            sCreateProc.AppendLine("            SET @sCurrCondition = ' UPPER(AM.CurrencyCode) = ''' + UPPER(REPLACE(" & cparmNameCurrencyCode & ",'''','''''')) + ''' AND ' ")
            sCreateProc.AppendLine("        End ")
            ' The account-type range is appended whatever the currency, so with the defaults this
            ' fragment ends in ' m.actype BETWEEN          0 and       9999 and ' and the WHERE
            ' clause is never left dangling.
            sCreateProc.AppendLine("        SET @sCurrCondition = @sCurrCondition + ' m.actype BETWEEN ' + STR(" & cParmNameFromAcType & ") + ' and ' + STR(" & cParmNameToAcType & ") + ' and ' ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        SET @sCurrCondition = @sCurrCondition + @strExclFritrn + @strExclPLInit ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        IF @WorkingDate <> @TrnDate ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            --SET @sTableName = 'MonthlyTransactions' ")
            ' When the requested date is not the working date, transactions come from a per-month
            ' table. CONVERT style 109 starts with the three-letter month abbreviation and
            ' VARCHAR(3) keeps only that, so a March date gives 'TrnMar' followed by the
            ' four-digit year.
            sCreateProc.AppendLine("            SET @sTableName = 'Trn' + CONVERT(VARCHAR(3),@TrnDate,109) + CAST(Year(@TrnDate) AS VARCHAR(4)) ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("        ELSE ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            SET @sTableName = 'DailyTransactions' ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("         ")
            ' Temporary tables live for the session, so dropping a leftover #CB1 lets the
            ' procedure run twice on one connection.
            sCreateProc.AppendLine("        IF dbo.CheckTableExists('#CB1') = 1 ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            Drop Table #CB1 ")
            sCreateProc.AppendLine("        END         ")
            sCreateProc.AppendLine("         ")
            ' Six amount columns and six matching count columns (prefixed v), one pair per crdr
            ' value 1 to 6 in the order crcash, crclg, crtrf, drcash, drclg, drtrf.
            sCreateProc.AppendLine("        CREATE TABLE #CB1 ")
            sCreateProc.AppendLine("        ( ")
            sCreateProc.AppendLine("            AccountType INTEGER,AcNo NUMERIC(15,0),crcash MONEY,crclg MONEY,crtrf MONEY,drcash MONEY, ")
            sCreateProc.AppendLine("            drclg MONEY,drtrf MONEY ,vcrcash MONEY,vcrclg MONEY,vcrtrf MONEY,vdrcash MONEY,vdrclg MONEY, ")
            sCreateProc.AppendLine("            vdrtrf MONEY ")
            sCreateProc.AppendLine("        )                     ")
            sCreateProc.AppendLine("          ")
            ' exec with a concatenated string is needed because the table name is known only at
            ' run time. The first six SELECTs keep account type 1 at individual account level. The
            ' last six take types above 1 and report them under the type's GLAccountNumber, so all
            ' accounts of one type collapse into one GL row. Every branch shares the same fixed
            ' tests: status 0 or NULL, Type 1 to 25, non-zero amount, authorised, and
            ' FriTransIndicator below 2.
            sCreateProc.AppendLine("        exec ")
            sCreateProc.AppendLine("        ( ")
            ' Each branch fills one amount column and its count and zeros the rest, so the later
            ' SUM per acno merges them. For example, two crdr=1 rows of 100 and 50 plus one crdr=4
            ' row of 30 give #CB1 rows (crcash 150, vcrcash 2) and (drcash 30, vdrcash 1).
            sCreateProc.AppendLine("         ' INSERT INTO #CB1 SELECT M.AcType as AccountType,M.acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf FROM  ' + @sTableName + ' M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=1 AND M.AcType =1 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND isnull(M.FriTransIndicator,0)<2 GROUP BY  M.AcType,M.acno ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         SELECT M.AcType As AccountType,M.Acno,0 AS crcash,Sum(M.Amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From  ' + @sTableName + ' M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=2 AND M.AcType =1 AND ISNULL(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND IsNull(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,Sum(M.Amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From  ' + @sTableName + ' M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=3 AND M.AcType =1 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND IsNull(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,Sum(M.Amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf From  ' + @sTableName + ' M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=4 AND M.AcType =1 AND IsNull(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND IsNull(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,Sum(M.Amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf From  ' + @sTableName + ' M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=5 AND M.AcType =1 AND IsNull(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND IsNull(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno  ")
            sCreateProc.AppendLine("         Union All  ")
            ' The fragment order differs here, with the date before the currency, but every
            ' fragment is ANDed, so the filter is the same.
            sCreateProc.AppendLine("         Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,Sum(M.Amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) As vdrtrf From  ' + @sTableName + ' M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And ' + @sBrCondition + @sDtCondition + @sCurrCondition + ' crdr=6 AND M.AcType =1 AND IsNull(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND IsNull(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno  ")
            sCreateProc.AppendLine("         Union All  ")
            ' The GL branches also match currency between the transaction, the account and
            ' AccountType, so a type code with rows in several currencies maps to the GL number of
            ' the matching currency.
            sCreateProc.AppendLine("         Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From ' + @sTableName + ' M ,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=1 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2      ")
            sCreateProc.AppendLine("         GROUP BY  M.AcType,A.GLAccountNumber  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From ' + @sTableName + ' M,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=2 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  ")
            sCreateProc.AppendLine("         GROUP BY  M.AcType,A.GLAccountNumber  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From ' + @sTableName + ' M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=3 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  ")
            sCreateProc.AppendLine("         GROUP BY  M.AcType,A.GLAccountNumber  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf From ' + @sTableName + ' M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=4 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  ")
            sCreateProc.AppendLine("         GROUP BY  M.AcType,A.GLAccountNumber  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf From ' + @sTableName + ' M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=5 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  ")
            sCreateProc.AppendLine("         GROUP BY  M.AcType,A.GLAccountNumber  ")
            sCreateProc.AppendLine("         Union All  ")
            sCreateProc.AppendLine("         Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf From ' + @sTableName + ' M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and ' + @sBrCondition + @sCurrCondition + @sDtCondition + ' crdr=6 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  ")
            sCreateProc.AppendLine("         GROUP BY  M.AcType,A.GLAccountNumber' ")
            sCreateProc.AppendLine("        ) ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        IF dbo.CheckTableExists('#CB2') = 1 ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            Drop Table #CB2 ")
            sCreateProc.AppendLine("        END                     ")
            sCreateProc.AppendLine("         ")
            ' #CB2 holds one row per acno with the account name and the cross-column totals that
            ' the result set and output parameters read.
            sCreateProc.AppendLine("        CREATE TABLE #CB2 ")
            sCreateProc.AppendLine("        ( ")
            sCreateProc.AppendLine("            acno NUMERIC(15,0),[Name] NVARCHAR(400),crcash MONEY,crclg MONEY,crtrf MONEY, ")
            sCreateProc.AppendLine("            crtot MONEY,drcash MONEY,drclg MONEY,drtrf MONEY,drtot MONEY,vcrcash MONEY,vcrclg MONEY, ")
            sCreateProc.AppendLine("            vcrtrf MONEY,vcrtot MONEY,vdrcash MONEY,vdrclg MONEY,vdrtrf MONEY,vdrtot MONEY ")
            sCreateProc.AppendLine("        ) ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        exec ")
            sCreateProc.AppendLine("        ( ")
            ' Continuing the example, the merged row has crcash 150, drcash 30, crtot 150, drtot
            ' 30, vcrtot 2 and vdrtot 1. The left outer join keeps GL numbers that have no
            ' Accounts row, giving them a NULL Name.
            sCreateProc.AppendLine("         'INSERT INTO #CB2 SELECT cb.acno,a.Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg, ")
            sCreateProc.AppendLine("         SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash,  ")
            sCreateProc.AppendLine("         SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf, SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot,  ")
            sCreateProc.AppendLine("         SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot, ")
            sCreateProc.AppendLine("         SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf,SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot  ")
            sCreateProc.AppendLine("         FROM #CB1 cb left outer JOIN Accounts a ON cb.acno=a.acno GROUP BY cb.acno,a.Name' ")
            sCreateProc.AppendLine("        ) ")
            sCreateProc.AppendLine("                         ")
            sCreateProc.AppendLine("        SET @strSql ='' ")
            ' Compressed output rolls the #CB2 rows up to balance-sheet groups through GLPL and
            ' the subgroup table. These are inner joins, so an acno without a GLPL and subgroup
            ' match is left out of the compressed result, though it still counts in the output
            ' totals.
            sCreateProc.AppendLine("        IF @blnCompressed = 1 --Compressed ")
            sCreateProc.AppendLine("         	BEGIN  ")
            sCreateProc.AppendLine("             SET @strSql = 'select m.code as acno,m.Descr as Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg, ' + ")
            sCreateProc.AppendLine("                 'SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash, ' + ")
            sCreateProc.AppendLine("                 'SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf, SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot, ' + ")
            sCreateProc.AppendLine("                 'SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot, ' + ")
            sCreateProc.AppendLine("                 'SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf,SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot ' + ")
            sCreateProc.AppendLine("                 ' FROM #CB2 cb, GLPL g, balancesheetsubgroupmst s ,balancesheetgroupmst m ' + ")
            sCreateProc.AppendLine("                 ' where s.GroupID=m.code and cb.acno=g.acno and g.SubGroupAuto = s.auto GROUP BY m.Code,m.Descr' ")
            sCreateProc.AppendLine("             END ")
            sCreateProc.AppendLine("        ELSE ")
            sCreateProc.AppendLine("             BEGIN ")
            ' Detail output returns every #CB2 row sorted by account number.
            sCreateProc.AppendLine("             SET @strSql ='Select * from #CB2 Order by acno' ")
            sCreateProc.AppendLine("             END ")
            sCreateProc.AppendLine("        --END::@blnExclFritrn")
            ' This is the procedure's only result set, and the output parameters are assigned
            ' after it, so a client reading through a data reader sees their values only once the
            ' reader is finished.
            sCreateProc.AppendLine("        Execute SP_ExecuteSQL @strSql  ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        SET " & cParmNameTotalCrCash & "=0 ")
            sCreateProc.AppendLine("        SET " & cParmNameTotalDrCash & "=0 ")
            sCreateProc.AppendLine("        SET @ParmDefinition = N'@TotalCrCashOut Money OUTPUT,@TotalDrCashOut Money OUTPUT'; ")
            ' Totals come from all of #CB2, not from the compressed rows, and IsNull makes them 0
            ' when nothing matched; in the example @TotalCrCash would be 150 and @TotalDrCash 30.
            sCreateProc.AppendLine("        SET @strSql ='Select @TotalCrCashOut=IsNull(sum(crcash),0),@TotalDrCashOut=IsNull(sum(drcash),0) from #CB2 ' ")
            sCreateProc.AppendLine("        Execute SP_ExecuteSQL @strSql ,@ParmDefinition,@TotalCrCashOut=" & cParmNameTotalCrCash & " OUTPUT,@TotalDrCashOut=" & cParmNameTotalDrCash & " OUTPUT ")
            sCreateProc.AppendLine("         ")
            sCreateProc.AppendLine("        SET @strSql='' ")
            sCreateProc.AppendLine("          ")
            ' The opening balance is taken for the GL number of account type 1, narrowed to the
            ' requested currency when one is given.
            sCreateProc.AppendLine("        IF " & cparmNameCurrencyCode & " <> '' ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("        Select @dGLAC=GLAccountNumber FROM AccountType where code=1 and UPPER(CurrencyCode) = UPPER(" & cparmNameCurrencyCode & ") ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("        ELSE ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("        Select @dGLAC=GLAccountNumber FROM AccountType where code=1  ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("         ")
            ' Starting at 0 means a current-day lookup that finds no row still returns 0.
            sCreateProc.AppendLine("        SET @OpeningBal=0 ")
            sCreateProc.AppendLine("        SET @strSql='' ")
            sCreateProc.AppendLine("        IF @WorkingDate <> @TrnDate ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            SET @strCondition = '' ")
            ' The 9999 branch filter applies only for GL numbers inside this range; an explicit
            ' branch parameter is checked afterwards and overrides it.
            sCreateProc.AppendLine("            IF @dGLAC > 9999001000000 AND @dGLAC < 9999002999999 ")
            sCreateProc.AppendLine("            BEGIN ")
            sCreateProc.AppendLine("                SET @strCondition = ' and branchcode = 9999 ' ")
            sCreateProc.AppendLine("            END ")
            sCreateProc.AppendLine("            IF " & cParmNameBranchCode & " > 0  ")
            sCreateProc.AppendLine("            BEGIN ")
            sCreateProc.AppendLine("                SET @strCondition = ' and branchcode =  ' + STR(" & cParmNameBranchCode & ") ")
            sCreateProc.AppendLine("            END ")
            sCreateProc.AppendLine("            SET @ParmDefinition = N'@OpeningBalOut Money OUTPUT' ")
            ' Nested isnull tries three sources in order: the balances row for exactly this date,
            ' then the earliest balances row after it, then the account's own opening balance when
            ' its opening date is not this date. If the first row exists, a NULL balance there
            ' counts as 0 and the later sources are not used.
            sCreateProc.AppendLine("            SET @strSql='select @OpeningBalOut=isnull((select isnull(openingbalance,0) from balances where acno=' + CAST(@dGLAC AS VARCHAR(13)) + @strCondition + ' and trndate=''' + @StrTrnDate + '''), isnull((select top 1 openingbalance from balances where acno=' + CAST(@dGLAC AS VARCHAR(13)) + @strCondition + ' and trndate>''' + @StrTrnDate + ''' order by trndate), (select openingbalance from accounts a where a.acno=' + CAST(@dGLAC AS VARCHAR(13)) + ' and a.openingdate<>''' + @StrTrnDate + ''' )))' ")
            sCreateProc.AppendLine("            Execute SP_ExecuteSQL @strSql,@ParmDefinition,@OpeningBalOut=" & cParmNameOpeningBal & " OUTPUT ")
            sCreateProc.AppendLine("        END ")
            sCreateProc.AppendLine("        ELSE ")
            sCreateProc.AppendLine("        BEGIN ")
            sCreateProc.AppendLine("            SET @strSql='' ")
            ' For the working date itself, a branch run reads the branch-level GL balance and a
            ' bank-wide run reads the Accounts row.
            sCreateProc.AppendLine("            IF " & cParmNameBranchCode & " > 0 ")
            sCreateProc.AppendLine("            BEGIN ")
            sCreateProc.AppendLine("               Select @OpeningBal=ISNULL(OpeningBalance,0) from branchglpl where acno = @dGLAC AND branchcode =" & cParmNameBranchCode & "  ")
            sCreateProc.AppendLine("            END ")
            sCreateProc.AppendLine("            ELSE ")
            sCreateProc.AppendLine("            BEGIN ")
            sCreateProc.AppendLine("                Select @OpeningBal=ISNULL(OpeningBalance,0) from Accounts where acno = @dGLAC ")
            sCreateProc.AppendLine("            END ")
            sCreateProc.AppendLine("        END         ")
            sCreateProc.AppendLine("     END ")

            ' Reached only after every step succeeds, returning 1 to the caller.
            sCreateProc.AppendLine("     SET NOCOUNT OFF;  ")
            sCreateProc.AppendLine("     Return 1  ")
            sCreateProc.AppendLine(" End Try  ")
            ' ERROR_MESSAGE, ERROR_SEVERITY and ERROR_STATE are captured first, so RAISERROR
            ' passes the original error on to the client.
            sCreateProc.AppendLine(" BEGIN CATCH       ")
            sCreateProc.AppendLine("     DECLARE @ErrorMessage NVARCHAR(4000);  ")
            sCreateProc.AppendLine("     DECLARE @ErrorSeverity INT;  ")
            sCreateProc.AppendLine("     DECLARE @ErrorState INT;  ")
            sCreateProc.AppendLine("     SET NOCOUNT OFF;  ")
            sCreateProc.AppendLine("     SELECT   ")
            sCreateProc.AppendLine("     @ErrorMessage = ERROR_MESSAGE(), ")
            sCreateProc.AppendLine("     @ErrorSeverity = ERROR_SEVERITY(),  ")
            sCreateProc.AppendLine("     @ErrorState = ERROR_STATE();  ")
            sCreateProc.AppendLine("     RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)  ")
            sCreateProc.AppendLine("     Return 0  ")
            sCreateProc.AppendLine(" END CATCH ")
            ' The text begins with CREATE PROCEDURE and contains nothing else, which SQL Server
            ' requires of a batch that creates a procedure.
            ExecuteQuery(sCreateProc.ToString, True, 180)
            sCreateProc = Nothing

            ' True means the procedure now exists with exactly this definition.
            Return True

        Catch ex As Exception
            ' Any exception is wrapped with the method and class names and rethrown, so the caller
            ' gets an exception rather than False.
            Throw LANVOVEXError(ex, "CreateCashBookStoredProc", "DataCommon", True)
        End Try
    End Function

End Class
