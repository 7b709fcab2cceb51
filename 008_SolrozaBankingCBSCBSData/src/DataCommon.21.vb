' Regenerates the SQL Server stored procedure lanvovex_REPNPA, which serves a family of NPA
' reports chosen by a report number. CreateNPAReportStoredProc first reads the system lock from
' bankparameters and, when asked, probes the reporting server. It then records that choice in
' blnUseReportingServer, drops any existing procedure, assembles the full CREATE PROCEDURE text in
' a StringBuilder and runs it through one ExecuteQuery call. Inside the generated procedure each
' @intRep branch only builds dynamic SQL strings. A shared tail then runs @strSql with @Code and
' @CurrencyCode bound, followed by @strSql1 and @strSql2 when they are non-empty, so a caller
' receives up to three result sets in that order. Report 5 is the only branch that writes data,
' through a work table and the NPAHistory table.
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports System.Text

Imports Microsoft.VisualBasic


Partial Public Class DataCommon

    ''' <summary>
    ''' Recreates lanvovex_REPNPA. Returns False with poutErrMsg set when the bank is not in day-end
    ''' mode or a requested reporting server is unreachable, and True once the procedure is created.
    ''' Other failures are rethrown, wrapped by basGen.LANVOVEXError.
    ''' </summary>
    Public Function CreateNPAReportStoredProc(ByRef poutErrMsg As String, ByVal blnReportServer As Boolean) As Boolean

        Try
            Dim mSystemLock As Integer

            ' isnull maps a NULL systemlock to 0, so a NULL column and an explicit 0 both count as
            ' not being in day-end mode; any non-zero value lets the run continue.
            Dim strSql As String = "select isnull(systemlock,0) from bankparameters"
            Dim myDataTable As DataTable = OpenDataTable(strSql, "", True)
            ' With no bankparameters row, mSystemLock keeps its default of 0, and the check below
            ' treats that exactly like an unlocked system.
            If myDataTable.Rows.Count > 0 Then
                mSystemLock = CType(myDataTable.Rows(0).Item(0), Integer)
            End If
            myDataTable = Nothing

            If mSystemLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            ' AndAlso short-circuits, so IsReportingServerLive is called only when the caller
            ' asked for the reporting server; with blnReportServer False the probe never runs.
            If blnReportServer = True AndAlso IsReportingServerLive() = False Then
                poutErrMsg = "Reporting Server Not Found, Please check Report Connection"
                Return False
            End If
            ' The choice is assigned before the drop and create calls run, and nothing here resets
            ' it, so it stays assigned after this method returns, whether it succeeds or throws.
            blnUseReportingServer = blnReportServer

            ' CREATE PROCEDURE fails if an object of that name already exists, so any earlier
            ' definition is removed first. If the create below then fails, the procedure stays
            ' absent until a later successful run.
            If CheckStoredProcedureExists("lanvovex_REPNPA") Then DropStoredProcedure("lanvovex_REPNPA")


            ' The text is sent as a single batch, and SQL Server requires CREATE PROCEDURE to be
            ' the first statement of its batch, so nothing may be appended ahead of the CREATE
            ' line. Inside T-SQL literals every apostrophe is doubled, and doubled again where a
            ' literal sits inside dynamic SQL.
            Dim strsb As New StringBuilder
            ''''''''''''''''''''''''REPNpa''''''''''''''''''''''''
            strsb.AppendLine(" CREATE PROCEDURE [dbo].[lanvovex_REPNPA] ")
            strsb.AppendLine(" (  ")
            ' @intRep picks the report branch. A value outside 1 to 13 matches no branch, so no
            ' branch sets any SQL text and @strSql stays empty.
            strsb.AppendLine("     @intRep INT=0, ")
            ' @stAcno and @EndAcno bound account-number BETWEEN filters, inclusive at both ends.
            ' Report 2 uses them only when both are non-zero. The other reports that use them
            ' apply the range as given, so the default pair 0 to 0 matches only account 0.
            strsb.AppendLine("     @stAcno BIGINT=0, ")
            strsb.AppendLine("     @EndAcno BIGINT=0, ")
            strsb.AppendLine("     @Actype INT=0, ")
            strsb.AppendLine("     @Code VARCHAR(20)='', ")
            strsb.AppendLine("     @IntWithInte INT=0, ")
            ' @dblStCustNo and @dblEnCustNo bound customer numbers. Report 10 always applies them;
            ' report 2 applies them only when both are non-zero and no full account range was
            ' given.
            strsb.AppendLine("     @dblStCustNo BIGINT=0, ")
            strsb.AppendLine("     @dblEnCustNo BIGINT=0, ")
            ' Dates arrive as DATETIME and are turned into mm/dd/yyyy strings below, because the
            ' dynamic SQL embeds them as quoted literals.
            strsb.AppendLine("     @stDate DATETIME, ")
            strsb.AppendLine("     @EnDate DATETIME, ")
            strsb.AppendLine("     @WorkingDate DATETIME, ")
            strsb.AppendLine("     @mBranchCode INT=0, ")
            ' @CurrencyCode is read only by report 1's CHARINDEX test, and it is bound as a
            ' parameter in the final sp_executesql rather than spliced into the text.
            strsb.AppendLine("     @CurrencyCode VARCHAR(100)='', ")
            ' @pTActype is the upper end of an account-type range whose lower end is @Actype.
            ' Reports 5, 6, 7 and 13 apply the pair only when @Actype is non-zero.
            strsb.AppendLine("     @pTActype INT=0 ")
            strsb.AppendLine(" )  ")
            strsb.AppendLine("With ENCRYPTION  ")
            strsb.AppendLine(" AS  ")
            strsb.AppendLine(" SET NOCOUNT ON;  ")
            ' Each NVARCHAR(4000) string holds one dynamic statement. @strSql is always run, while
            ' @strSql1 and @strSql2 run only when left non-empty, and this fixes the order of the
            ' result sets the caller reads.
            strsb.AppendLine(" DECLARE @strSql NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @strSql1 NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @strSql2 NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @strCond NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @ParmDefinition nvarchar(500) ")
            strsb.AppendLine(" DECLARE @strstDate VARCHAR(10) ")
            strsb.AppendLine(" DECLARE @strEnDate VARCHAR(10) ")
            strsb.AppendLine(" DECLARE @strWorkingDate VARCHAR(10) ")
            strsb.AppendLine(" DECLARE @sglNotRate MONEY ")
            strsb.AppendLine(" DECLARE @ActyeQ NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @TempTable VARCHAR(100) ")
            strsb.AppendLine(" DECLARE @sTemp NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @mCuCond NVARCHAR(4000) ")
            strsb.AppendLine(" DECLARE @mCuCode NVARCHAR(4000) ")
            strsb.AppendLine("  ")
            strsb.AppendLine(" BEGIN TRY  ")
            strsb.AppendLine("     BEGIN ")
            ' Style 101 renders mm/dd/yyyy. A NULL or invalid date fails ISDATE, which leaves the
            ' matching string variable NULL rather than empty.
            strsb.AppendLine("         IF ISDATE(@stDate)=1 ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            SET @strstDate=convert(varchar(10),@stDate,101)             ")
            strsb.AppendLine("         END ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF ISDATE(@EnDate)=1 ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            SET @strEnDate=convert(varchar(10),@EnDate,101)     ")
            strsb.AppendLine("         END ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF ISDATE(@WorkingDate)=1 ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            SET @strWorkingDate=convert(varchar(10),@WorkingDate,101)             ")
            strsb.AppendLine("         END ")
            strsb.AppendLine("          ")
            ' Starting these at empty rather than NULL means a branch that never touches @strSql1
            ' or @strSql2 is skipped by the final <> '' tests. It also means @mCuCond can be
            ' concatenated without turning a whole statement NULL.
            strsb.AppendLine("         SET @strSql='' ")
            strsb.AppendLine("         SET @strSql1='' ")
            strsb.AppendLine("         SET @strSql2='' ")
            strsb.AppendLine("         SET @strCond='' ")
            strsb.AppendLine("         SET @sglNotRate = 1 ")
            strsb.AppendLine("         SET @ActyeQ = '' ")
            strsb.AppendLine("         SET @mCuCond = '' ")
            strsb.AppendLine("          ")
            ' @sglNotRate keeps its default of 1 when Currency has no USD row, because this SELECT
            ' then assigns nothing. Reports 5 and 13 convert an amount as amount times the account
            ' currency notrate divided by this value. For example, a balance of -1000 with notrate
            ' 2 and USD notrate 4 gives -500.
            strsb.AppendLine("         SELECT @sglNotRate=notrate FROM Currency WHERE UPPER(Code)='USD' ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 1  ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            SET @strSQL = 'select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3, ")
            strsb.AppendLine("            npareasion4,npareasion5,npareasion6,npareasion7,npareasion8,am.clearbalance,ab.provision,ab.npacode,npa.classification, ")
            strsb.AppendLine("            a.Actype , at.AlphaCode,a.CurrencyCode from accounts a,inpaacmaster na,accountmaster am,inpaparameter npa,accounttype at,branchmaster br, ")
            strsb.AppendLine("            ( ")
            strsb.AppendLine("            select np.npacode,np.acno,sum(np.provision)-sum(ISNULL(np.reversamount,0)) as provision from inpaprovisionmaster np ")
            strsb.AppendLine("            where np.acno between ' + CAST(@stAcno AS VARCHAR) + ' and ' + CAST(@EndAcno AS VARCHAR) + ' group by np.acno,np.npacode ")
            strsb.AppendLine("            )ab ")
            strsb.AppendLine("            Where a.acno = na.acno And na.acno = am.acno And am.acno = ab.acno ")
            strsb.AppendLine("            and ab.npacode=npa.code and a.actype=at.code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  ")
            strsb.AppendLine("            and a.acno =ab.acno and a.branchcode= '  + CAST(@mBranchCode AS VARCHAR) + ' ")
            strsb.AppendLine("            and na.DateofCal = br.WorkingDate and br.Code = a.BranchCode and ISNULL(na.Status,0) <> 9 order by a.acno' ")
            strsb.AppendLine("             ")
            ' This assignment is the one report 1 actually runs. The derived table ab sums applied
            ' and received interest per account up to the working date, so unservint is applied
            ' minus received; for example, 900 applied and 600 received gives 300. Each correlated
            ' subquery takes one active provision row of the given nature: nature 2 feeds prinprov
            ' and prinprovrate, nature 1 feeds intprov and intprovrate, and each falls back to 0.
            strsb.AppendLine("            SET @strSQL = 'select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3,  ")
            strsb.AppendLine("            npareasion4,npareasion5,npareasion6,npareasion7,npareasion8,am.clearbalance,0 as provision,na.npacode,npa.classification,  ")
            strsb.AppendLine("            a.actype,at.alphacode,a.CurrencyCode,a.openingbalance,am.clearbalance as balondate,prinprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno   ")
            strsb.AppendLine("            and IsNull(i.status,0)<>9 and i.npanature=2),0),prinprovrate=isnull((select top 1 isnull(i.provisionrate,0) from inpaprovisionmaster i where i.acno=a.acno and IsNull(i.status,0)<>9 and i.npanature=2),0),  ")
            strsb.AppendLine("            intprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno   ")
            strsb.AppendLine("            and IsNull(i.status,0)<>9 and i.npanature=1),0), intprovrate=isnull((select top 1 isnull(i.provisionrate,0) from inpaprovisionmaster i where i.acno=a.acno   ")
            strsb.AppendLine("            and IsNull(i.status,0)<>9 and i.npanature=1),0),ab.totintapply,ab.totintrec,unservint = ab.totintapply - ab.totintrec  ")
            strsb.AppendLine("            from accounttype at,accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, (  ")
            strsb.AppendLine("            select im.acno,sum(im.amount) as totintapply,sum(isnull(im.amountrec,0)) as totintrec from interestmaster im,inpaacmaster n1 where im.acno=n1.acno and  ")
            strsb.AppendLine("            n1.acno between ' + CAST(@stAcno AS VARCHAR) + ' and ' + CAST(@EndAcno AS VARCHAR) + ' and IsNull(n1.status,0)<>9  ")
            strsb.AppendLine("            and im.intapplydate<=''' + @strWorkingDate + ''' and n1.npacode is not null  group by im.acno ) ab  ")
            strsb.AppendLine("            Where a.Actype = at.Code And a.CurrencyCode=at.CurrencyCode And a.acno = am.acno  ")
            ' In the outer literal each pair of apostrophes becomes one, so the dynamic SQL wraps
            ' RTRIM(a.CurrencyCode) in apostrophes. @CurrencyCode must therefore list the codes
            ' quoted, such as 'INR','USD'. A row with code INR then matches because 'INR' is found
            ' in the list, but a code that is only part of a longer quoted code does not match.
            strsb.AppendLine("            and ab.acno=a.acno and a.acno = na.acno and na.npacode=npa.code and a.branchcode= ' + CAST(@mBranchCode AS VARCHAR) + ' and CHARINDEX('''''''' + RTRIM(a.CurrencyCode) + '''''''', @CurrencyCode) > 0  ")
            strsb.AppendLine("            and IsNull(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed is null) order by a.Acno '  ")
            strsb.AppendLine("             ")
            ' Reports 1 and 2 also return the reason list as the second result set. The third
            ' result set is the NPA parameter table, labelled with the alphacodes of its start and
            ' end account types.
            strsb.AppendLine("            SET @strSQL1 = 'SELECT * FROM iNPAReason' ")
            strsb.AppendLine("            SET @strSQL2 = 'select a.Alphacode as StatAc ,at.Alphacode as EndAc , * from iNPAParameter n , Accounttype a , Accounttype at where a.code = n.StartAcType and at.code = n.EndAcType' ")
            strsb.AppendLine("             ")
            strsb.AppendLine("         END--IF @intRep = 1  ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 2  ")
            strsb.AppendLine("         BEGIN ")
            ' The account range takes precedence. When both account bounds are non-zero, the
            ' customer bounds are ignored. When neither pair is fully non-zero, @strCond stays
            ' empty and report 2 covers the whole branch.
            strsb.AppendLine("            IF @stAcno <> 0 And @EndAcno <> 0 ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @strCond = ' and a.acno between ' + CAST(@stAcno AS VARCHAR) + ' and ' + CAST(@EndAcno AS VARCHAR) ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("            ELSE IF @dblStCustNo <> 0 And @dblEnCustNo <> 0 ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @strCond = ' and a.CustomerNumber between ' + CAST(@dblStCustNo AS VARCHAR) + ' and ' + CAST(@dblEnCustNo AS VARCHAR) ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("             ")
            strsb.AppendLine("            SET @strSQL = ' select  a.acno , a.name , a.CustomerNumber , na.NpaReasion1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4 ,  ")
            strsb.AppendLine("            na.NpaReasion5 ,na.NpaReasion6 ,na.NpaReasion7 ,na.NpaReasion8 , la.DocRenewalDate as  DocumentRenDAte ,  la.RenewalDate as limitRenDate ,  ")
            strsb.AppendLine("            la.StockRenewalDate ,  a.OpeningDate  ,  am.NPADAte ,am.LastOperationDate, ld.DueInstalment , ld.PaidInstalment ,ld.InstFrequency ,  la.StockValue ,  ")
            strsb.AppendLine("            la.DrawingPower ,ld.InstalmentAmount , am.ClearBalance  , ld.DueInterest , ld.RecInterest,np.netAmount  ,A.Actype , at.AlphaCode  ,  ")
            strsb.AppendLine("            np.NPACode , NPA.Classification from Accounts a ,iNPAAcMaster na , LimitAccount LA ,  Accountmaster am ,  ")
            ' Each account is inner-joined through iNPAAcMaster, LimitAccount, AccountMaster,
            ' iNPAProvisionMaster and loandetails. An account missing from any of these tables is
            ' dropped, and an account with several provision rows appears once per row.
            strsb.AppendLine("            iNPAProvisionMaster np,loandetails ld   ,AccountType at  ,iNPAParameter npa Where a.acno = na.acno And a.acno = la.acno And a.acno = am.acno And a.acno = np.acno  ")
            strsb.AppendLine("            and a.acno = ld.acno and na.acno = la.acno and na.acno = am.acno and na.acno = np.acno and na.acno = ld.acno and  ")
            strsb.AppendLine("            la.acno = am.acno and la.acno = np.acno and la.acno = ld.acno and am.acno = np.acno and am.acno = ld.acno and  ")
            strsb.AppendLine("            np.acno = ld.acno  and a.actype = at.Code and UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) And np.NPACode = NPA.Code and a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR) + @strCond ")
            strsb.AppendLine("             ")
            strsb.AppendLine("            SET @strSQL1 = 'SELECT * FROM iNPAReason' ")
            strsb.AppendLine("            SET @strSQL2 = 'select a.Alphacode as StatAc ,at.Alphacode as EndAc , * from iNPAParameter n , Accounttype a , Accounttype at where a.code = n.StartAcType and at.code = n.EndAcType' ")
            strsb.AppendLine("             ")
            strsb.AppendLine("         END --IF @intRep = 2  ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 3 ")
            strsb.AppendLine("         BEGIN ")
            ' iNPAReason is joined only by its two flags, so each account row repeats once for
            ' every reason that has both flags set. Branch 9999 means all branches.
            strsb.AppendLine("            SET @strSQL = 'select a.acno ,a.name ,  c.EmailID ,a.Ledger , am.ClearBalance ,c.GroupNo , a.OpeningDate , am.LastOperationDate, am.NPACode , am.NPADate ,np.Classification ,  ")
            strsb.AppendLine("            c.CellPhone,ac.FreezingInd ,nr.Description , nr.LoanApply ,nr.AdvApply , c.ResAddress1 , c.ResAddress2 , c.ResAddress3 ,C.ResPin ,  c.ResPhone1,c.ResPhone2 ,  ")
            strsb.AppendLine("            c.OfficeAddress1,c.OfficeAddress2,c.OfficeAddress3 ,c.OffPin , c.OffPhone1 ,c.offPhone2 , c.Constitution  , a.Status ,  c.Category , ac.SSI , c.Caste ,  ")
            ' Four apostrophes in the outer literal become an empty string literal in the dynamic
            ' SQL, so StockDate, insuranceDate and InsurranceExpDate come back as blank
            ' placeholder columns beside the limit dates.
            strsb.AppendLine("            c.Occupation ,ac.PrioritySector  ,C.Classification as ClassificationC ,  ac.Purpose ,la.SanctionDate as LimitDate  ,'''' As StockDate ,la.DocumentDate ,'''' as insuranceDate , ")
            strsb.AppendLine("            la.EffectiveDate as limitEffec, la.StockEffectiveDate ,la.DocEffectiveDate , la.Amount as limitAmount ,la.StockValue  ,0 as InsuranceAmount , ")
            strsb.AppendLine("            la.RenewalDate  as limitExpdate, la.StockRenewalDate , la.DocRenewalDate ,'''' as InsurranceExpDate ,  ")
            strsb.AppendLine("            la.Margin ,la.StockFreq ,la.LimitNature , la.DrawingPower , la.InspDate ,la.InspBy ,la.InspRenewalDate,la.SecurityCode,s.Descr ,  ")
            strsb.AppendLine("            ld.FirstInstDate ,  ld.NextInstDate ,  ld.LastDisbDate , ld.NumberOfInst ,ld.DueInstalment , ld.PaidInstalment , ld.InstalmentAmount ,ld.InstFrequency ,ld.InstallmentType,  ")
            strsb.AppendLine("            ld.DuePrinciple ,  ld.DueInterest,ld.DueCharges , ld.DuePenal  , ld.RecPrinciple , ld.RecInterest , ld.RecCharges ,ld.RecPenal , ld.DueSilentInterest , ld.DueSilentPenal, ld.DueSilentCharges  ")
            strsb.AppendLine("            from Accounts a  ,AccountMaster am , AccountCodes ac , LimitAccount la , loandetails ld   , Customer  c ,iNPAParameter np , iNPAReason nr  ,  SecurityNature s  ")
            strsb.AppendLine("            Where a.acno = am.acno And a.acno = ac.acno And a.acno = la.acno And a.acno = ld.acno and am.acno = ac.acno and am.acno =  la.acno  and am.acno = ld.acno  ")
            strsb.AppendLine("            and ac.acno = la.acno and ac.acno = ld.acno and  la.acno = ld.acno and a.CustomerNumber  = c.Code and nr.LoanApply  = 1 and nr.AdvApply = 1  ")
            strsb.AppendLine("            and s.Code = la.SecurityCode and am.NPACode = np.Code  and a.acno between ' + CAST(@stAcno AS VARCHAR) + ' and ' + CAST(@EndAcno AS VARCHAR) ")
            strsb.AppendLine("            IF @mBranchCode <> 9999 SET @strSQL = @strSQL + ' and a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR) ")
            strsb.AppendLine("         END -- IF @intRep = 3 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 4 ")
            strsb.AppendLine("         BEGIN ")
            ' Report 4 returns zeros in the LastOpDate and TurnNPAInterest columns plus a second
            ' result set of reasons. Like report 2, it inner-joins the limit and provision tables,
            ' so it omits accounts that lack either.
            strsb.AppendLine("            SET @strSQL = ' select  a.acno , a.Name ,  0 as LastOpDate , na.NpaCode ,am.NPADAte , la.RenewalDate as limitRenDate  ,  ")
            strsb.AppendLine("            na.NpaReasion1 as N1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4  as N4 , na.NpaReasion5 ,na.NpaReasion6 ,na.NpaReasion7 ,na.NpaReasion8 ,  ")
            strsb.AppendLine("            la.DocRenewalDate as  DocumentRenDAte, am.ClearBalance , la.DrawingPower ,0 as TurnNPAInterest , np.NetAmount, a.Actype ,at.AlphaCode  ")
            strsb.AppendLine("            from Accounts A  ,iNPAAcMaster na  , LimitAccount la , AccountMaster am ,iNPAProvisionMaster np ,AccountType at  ")
            strsb.AppendLine("            Where a.acno = na.acno And a.acno = la.acno And a.acno = am.acno And a.acno = np.acno and na.acno = la.acno and na.acno = am.acno  and na.acno = np.acno and  ")
            strsb.AppendLine("            la.acno = am.acno and la.acno = np.acno and am.acno = np.acno and a.Actype = at.Code And UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode) And a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR) + ' and   ")
            strsb.AppendLine("            a.acno between ' + CAST(@stAcno AS VARCHAR) + ' and ' + CAST(@EndAcno AS VARCHAR) ")
            strsb.AppendLine("             ")
            strsb.AppendLine("            SET @strSQL1 = 'SELECT * FROM iNPAReason'             ")
            strsb.AppendLine("         END -- IF @intRep = 4 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 5 ")
            strsb.AppendLine("         BEGIN ")
            ' When @Actype is 0, the always-true test a.actype = a.actype keeps every account
            ' type. This way @mCuCond always begins with ' and ' and can follow the WHERE clause
            ' on either path below.
            strsb.AppendLine("            IF @Actype = 0  ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @ActyeQ = ' a.actype = a.actype ' ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("            ELSE ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @ActyeQ = ' a.actype between ' + CAST(@Actype AS VARCHAR) + ' and ' + CAST(@pTActype AS VARCHAR) ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("            SET @mCuCond = ' and ' + @ActyeQ ")
            strsb.AppendLine("             ")
            ' Equal start and working dates select the live path. It recomputes figures from
            ' current tables and refreshes NPAHistory for the working date. Any other start date
            ' reads stored history between @stDate and @EnDate instead.
            strsb.AppendLine("            IF @stDate = @WorkingDate ")
            strsb.AppendLine("            BEGIN ")
            ' NPAREPTemp is an ordinary table in the current database. It is dropped first because
            ' SELECT INTO fails when the target already exists.
            strsb.AppendLine("                SET @TempTable='NPAREPTemp' ")
            strsb.AppendLine("                 ")
            strsb.AppendLine("                IF dbo.CheckTableExists(@TempTable) = 1 ")
            strsb.AppendLine("                BEGIN ")
            strsb.AppendLine("                    SET @strSQL = 'DROP TABLE ' + @TempTable ")
            strsb.AppendLine("                    EXEC(@strSql) ")
            strsb.AppendLine("                END ")
            strsb.AppendLine("                 ")
            ' intprov adds the account's npainterest to the interest-nature provision. prinratereq
            ' takes the parameter's amtprorate only when prinprovreqd is 0 or NULL; otherwise it
            ' is 0. fstinstdate is created as a NULL datetime column so that the update that
            ' follows can fill it.
            strsb.AppendLine("                SET @strSQL = 'select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3, ")
            strsb.AppendLine("                npareasion4,npareasion5,npareasion6,npareasion7,npareasion8, am.clearbalance,0 as provision,na.npacode,  ")
            strsb.AppendLine("                npa.classification,0 as Priproreqrate ,0 as priProreqAmount  , a.actype,at.alphacode, a.openingbalance,am.clearbalance as balondate,  ")
            strsb.AppendLine("                prinprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno  ")
            strsb.AppendLine("                and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=2),0), prinprovrate=isnull((select top 1 isnull(i.provisionrate,0)  ")
            strsb.AppendLine("                from inpaprovisionmaster i where i.acno=a.acno and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=2),0),  ")
            strsb.AppendLine("                intprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i  ")
            strsb.AppendLine("                where i.acno=a.acno and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=1),0) + isnull(am.npainterest,0),  ")
            strsb.AppendLine("                intprovrate=isnull((select top 1 isnull(i.provisionrate,0) from inpaprovisionmaster i  ")
            strsb.AppendLine("                where i.acno=a.acno  and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=1),0), ab.totintapply, ab.totintrec,  ")
            strsb.AppendLine("                unservint = ab.totintapply - ab.totintrec,prinratereq=case when isnull(npa.prinprovreqd,0)=0 then npa.amtprorate else 0 end,a.openingdate as acopendate,isnull(am.npainterest,0) as npaint,am.npadate,a.basetype as acbasetype,fstinstdate=cast(null as datetime),a.BranchCode ")
            strsb.AppendLine("                into ' + @TempTable + ' from accounttype at,accounts a,accountmaster am,inpaacmaster na,inpaparameter npa,  ")
            strsb.AppendLine("                (select im.acno,sum(im.amount) as totintapply,sum(isnull(im.amountrec,0)) as totintrec  ")
            strsb.AppendLine("                from interestmaster im,inpaacmaster n1 where im.acno=n1.acno and  n1.acno between ' + CAST(@stAcno AS VARCHAR) + ' AND ' + CAST(@EndAcno AS VARCHAR) + ' and IsNull(n1.status,0)<>9  ")
            strsb.AppendLine("                and im.intapplydate<=''' + @strWorkingDate + '''  and n1.npacode is not null  and (n1.isreversed=0 or n1.isreversed is null) group by im.acno  )  ab  ")
            ' Only accounts with a clear balance below zero, basetype 3, 4 or 5, and an active,
            ' unreversed NPA record are captured. The *= join keeps accounts that have no
            ' interestmaster rows, and for those accounts totintapply, totintrec and unservint
            ' come through NULL.
            strsb.AppendLine("                where a.Actype = at.Code And a.acno = am.acno and am.clearbalance<0 And a.acno*=ab.acno And a.acno = na.acno and a.basetype in (3,4,5) and na.npacode=npa.code and IsNull(na.Status,0)<> 9 and (na.isreversed=0 or na.isreversed is null)  ")
            strsb.AppendLine("                ' + @mCuCond  + '  and a.branchcode= ' + CAST(@mBranchCode AS VARCHAR) + ' order by na.npacode ,a.acno ' ")
            strsb.AppendLine("                 ")
            strsb.AppendLine("                --SET @ParmDefinition =N'@a NVARCHAR(4000)' ")
            strsb.AppendLine("                --SET @sTemp ='select @a' ")
            strsb.AppendLine("                --EXEC SP_EXECUTESQL @sTemp ,@ParmDefinition ,@a=@strSql     ")
            strsb.AppendLine("                EXEC(@strSql)                 ")
            strsb.AppendLine("                 ")
            ' Only basetype 5 rows get a first-instalment date from loandetails. For every other
            ' row fstinstdate stays NULL, which steers NoDays below to its second formula.
            strsb.AppendLine("                SET @strSQL = 'update ' + @TempTable + ' set fstinstdate=l.firstinstdate from ' + @TempTable + ' a,loandetails l where a.acno=l.acno and a.acbasetype=5 ' ")
            strsb.AppendLine("                --SET @ParmDefinition =N'@a NVARCHAR(4000)' ")
            strsb.AppendLine("                --SET @sTemp ='select @a' ")
            strsb.AppendLine("                --EXEC SP_EXECUTESQL @sTemp ,@ParmDefinition ,@a=@strSql     ")
            strsb.AppendLine("                EXEC(@strSql)                 ")
            strsb.AppendLine("                 ")
            ' This final query is not run here. It stays in @strSql for the shared sp_executesql
            ' at the end, and it is first copied into NPAHistory when @IntWithInte is 2. limit,
            ' clearbalance and prinprov are scaled by the ratio of the account currency's notrate
            ' to the USD notrate.
            strsb.AppendLine("                SET @strSQL = ' select n.acno , n.name , limit = (select (isnull(sum(l.amount),0)*isnull(c.notrate,0))/ ' + CAST(@sglNotRate AS VARCHAR) + '  from limitaccount L where l.acno = n.acno and IsNull(l.status,0) <> 9),  ")
            strsb.AppendLine("                sanctdt=(select top 1 sanctiondate  from limitaccount L where l.acno = n.acno and IsNull(l.status,0) <> 9),  ")
            strsb.AppendLine("                trndate = isnull((select max(lastDtRec) From  interestmaster m where m.acno = n.acno and m.amountRec > 0),NULL),  ")
            ' NoDays counts days up to the working date. With a first-instalment date, it starts
            ' at the earliest partly unpaid interest application on or after that date. If there
            ' is none, it starts at fstinstdate when unserviced interest is positive, and
            ' otherwise at the working date itself, giving 0. Without a first-instalment date, it
            ' starts at the earliest partly unpaid application, or yields 0 if there is none. For
            ' example, an earliest unpaid application 30 days before the working date gives 30.
            strsb.AppendLine("                NoDays=case when fstinstdate is not null then isnull(datediff(day,isnull((select min(intapplydate) From interestmaster m where m.acno = n.acno and m.amount-isnull(m.amountRec,0)>0 and m.intapplydate>=n.fstinstdate),case when n.unservint>0 then n.fstinstdate else ''' + @strWorkingDate + ''' end),''' + @strWorkingDate + '''),0)  ")
            strsb.AppendLine("                Else isnull(datediff(day,isnull((select min(intapplydate) From interestmaster m where m.acno = n.acno and m.amount-isnull(m.amountRec,0)>0),''' + @strWorkingDate + ''' ),''' + @strWorkingDate + '''),0) end,  ")
            strsb.AppendLine("                n.npadate as nparundate,(n.clearbalance*isnull(c.notrate,0))/' + CAST(@sglNotRate AS VARCHAR) + ' as clearbalance,(isnull(n.unservint,0)*isnull(c.notrate,0))/' + CAST(@sglNotRate AS VARCHAR) + ' as prinprov,  ")
            ' priProreqAmount applies prinratereq as a percentage to the converted absolute
            ' balance minus the converted interest provision. With balance -1000, intprov 100,
            ' notrate 2, USD notrate 4 and rate 10, it is (1000*2/4 - 100*2/4)*10/100 = (500 -
            ' 50)*0.1 = 45.
            strsb.AppendLine("                n.Classification  , n.prinratereq as Priproreqrate,((((abs(n.clearbalance)*isnull(c.notrate,0))/' + CAST(@sglNotRate AS VARCHAR) + ')-(isnull(n.intprov,0)*isnull(c.notRate,0))/' + CAST(@sglNotRate AS VARCHAR) + ')*n.prinratereq/100) as priProreqAmount,n.npacode,WorkingDate = (''' + @strWorkingDate + '''),n.actype,n.BranchCode   ")
            strsb.AppendLine("                from ' + @TempTable + ' n,accounts a,currency c where n.acno=a.acno and a.currencycode=c.code order by npacode,n.acno ' ")
            strsb.AppendLine("             ")
            ' Stored history for the working date is cleared on every live run, whatever
            ' @IntWithInte holds. A live run with any value other than 2 therefore leaves that
            ' date with no history rows.
            strsb.AppendLine("                SET @strSql1 = 'delete from npahistory where workingdate = ''' + @strWorkingDate + '''' ")
            strsb.AppendLine("                EXEC(@strSql1) ")
            strsb.AppendLine("                SET @strSql1 = '' ")
            strsb.AppendLine("                 ")
            strsb.AppendLine("                IF @IntWithInte = 2  ")
            strsb.AppendLine("                BEGIN ")
            ' INSERT followed by SELECT, with no column list, matches columns by position. The
            ' NPAHistory column order must therefore follow the final query's list, including the
            ' trailing actype and BranchCode.
            strsb.AppendLine("                    SET @strSQL1 = 'Insert Into NPAHistory ' + @strSQL                 ")
            strsb.AppendLine("                    --SET @ParmDefinition =N'@a NVARCHAR(4000)' ")
            strsb.AppendLine("                    --SET @sTemp ='select @a' ")
            strsb.AppendLine("                    --EXEC SP_EXECUTESQL @sTemp ,@ParmDefinition ,@a=@strSql1     ")
            strsb.AppendLine("                    EXEC(@strSql1)                     ")
            strsb.AppendLine("                    SET @strSql1 = '' ")
            strsb.AppendLine("                END ")
            ' Clearing @strSql1 stops the shared tail from executing the delete or insert a second
            ' time as the report's second result set.
            strsb.AppendLine("                SET @strSql1 = ''                 ")
            strsb.AppendLine("            END -- If stDate = WorkingDate ")
            strsb.AppendLine("            ELSE ")
            strsb.AppendLine("            BEGIN ")
            ' The history path applies @mCuCond as well, so it relies on the actype column that
            ' the live insert stores. It reads rows for every working date in the range, so an
            ' account can appear once per stored date.
            strsb.AppendLine("                SET @strSQL = ' select a.acno ,a.name,a.limit,a.sanctdt,a.trndate,a.nodays,a.nparundate,a.clearbalance,a.unservint,a.intprovrate,a.intprov,a.prinprovrate,  ")
            strsb.AppendLine("                a.prinprov , a.classification, a.priproeqrate, a.priproreqamount, a.npacode, a.workingdate from npahistory a where workingdate between ''' + @strstDate + ''' and ''' + @strEnDate + '''  and  a.branchcode= ' + CAST(@mBranchCode AS VARCHAR) + ' '  + @mCuCond + '   order by a.npacode,a.acno'                 ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("             ")
            strsb.AppendLine("         END -- IF @intRep = 5 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 6 OR @intRep = 7 ")
            strsb.AppendLine("         BEGIN ")
            ' Unlike reports 5 and 13, a zero @Actype here yields a single space and adds no type
            ' filter.
            strsb.AppendLine("            IF @Actype <> 0  ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @mCuCond = ' and a.Actype between ' + CAST(@Actype AS VARCHAR) + ' and ' + CAST(@pTActype AS VARCHAR) ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("            ELSE ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @mCuCond = ' ' ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("             ")
            ' Upper makes the ALL test case-insensitive. Any other value filters to that NPA code,
            ' and the filter refers to @Code by name so that the shared sp_executesql supplies its
            ' value.
            strsb.AppendLine("            IF Upper(@Code)<> 'ALL' ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @mCuCode = ' And na.NPACode = @Code ' ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("            ELSE ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @mCuCode =  ' ' ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("             ")
            ' Reports 6 and 7 share this one query, so both numbers produce identical results from
            ' this procedure.
            strsb.AppendLine("            SET @strSQL = ' select a.CustomerNumber ,a.Acno ,a.Name , na.DateofCal ,NpaReasion1 ,NpaReasion2  , NpaReasion3 ,NpaReasion4 ,NpaReasion5 ,NpaReasion6 ,NpaReasion7 ,NpaReasion8 ,  ")
            strsb.AppendLine("            am.ClearBalance,0 as Provision ,na.NPACode ,npa.Classification , a.AcType , at.AlphaCode from  Accounts a ,iNPAAcMaster na ,AccountMaster am ,  ")
            strsb.AppendLine("            iNPAParameter npa ,AccountType at where a.acno = na.acno And na.acno = am.acno and a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) and na.npacode=npa.code  ")
            strsb.AppendLine("            and a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR) + @mCuCond + @mCuCode ")
            strsb.AppendLine("             ")
            strsb.AppendLine("         END--IF @intRep = 7 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 8 ")
            strsb.AppendLine("         BEGIN ")
            ' Report 8 yields one row per interestmaster record of each account, ordered by
            ' interest application date and then by name, with the branch working date repeated on
            ' every row.
            strsb.AppendLine("            SET @strSQL = ' select a.Acno ,im.IntApplyDate,A.Name , am.ClearBalance ,LA.Amount ,na.NPACode  , na.DateofCal ,  ")
            strsb.AppendLine("            a.OpeningDate  ,la.RenewalDate as limitRenDate  , la.DocRenewalDate as  DocumentRenDAte,  ")
            strsb.AppendLine("            la.SanctionDate as LimitDate , a.Actype , at.AlphaCode ,br.WorkingDate ,im.Amount as intAmount ,im.AmountRec   ")
            strsb.AppendLine("            From Accounts a , AccountMaster am, LimitAccount LA , iNPAAcMaster na  , BranchMaster br ,AccountType at ,interestmaster im  ")
            strsb.AppendLine("            where a.acno = am.acno and a.acno = la.acno  and A.acno = na.acno and a.acno = im.acno  and am.acno = la.acno and am.acno = na.acno  and  ")
            strsb.AppendLine("            am.acno = im.acno and la.acno = na.acno and la.acno = im.acno and na.acno = im.acno And br.Code = a.BranchCode And a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  ")
            strsb.AppendLine("            and a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR) + ' and ISNULL(na.status,0) <>9 and a.acno  between ' + CAST(@stAcno AS VARCHAR) + ' and ' + CAST(@EndAcno AS VARCHAR) + ' order by im.intApplyDate ,a.name '             ")
            strsb.AppendLine("         END-- IF @intRep = 8 ")
            strsb.AppendLine("         IF @intRep = 9 ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            SET @strSQL = ' select  a.acno , a.Name ,  a.CustomerNumber  , am.ClearBalance , na.NpaReasion1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4 ,  ")
            strsb.AppendLine("            na.NpaReasion5 , na.NpaReasion6, na.NpaReasion7, na.NpaReasion8, am.NPADate ,a.Actype ,at.AlphaCode  ")
            strsb.AppendLine("            from Accounts A ,iNPAAcMaster na ,AccountMaster am ,AccountType at   ")
            strsb.AppendLine("            Where a.acno = na.acno And a.acno = am.acno And na.acno =  am.acno and a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  ")
            ' Report 9 lists accounts in the range with their reasons and NPA date. Unlike report
            ' 4, it needs no limit or provision row, so accounts that lack them are still listed.
            strsb.AppendLine("            and a.BranchCode = ' + CAST(@mBranchCode AS VARCHAR)  + ' and a.acno  between ' + CAST(@stAcno AS VARCHAR) + ' AND ' + CAST(@EndAcno AS VARCHAR) ")
            strsb.AppendLine("             ")
            strsb.AppendLine("            SET @strSQL1= 'SELECT * FROM iNPAReason ' ")
            strsb.AppendLine("         END --IF @intRep = 9 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 10 ")
            strsb.AppendLine("         BEGIN ")
            ' Report 10 selects by customer number range and reads NpaCode and NPADAte from the
            ' Customer row rather than from the account's NPA record.
            strsb.AppendLine("            SET @strSQL = ' select  a.acno , c.Code ,c.Name ,a.CustomerNumber,  c.NpaCode ,c.NPADAte ,  ")
            strsb.AppendLine("            na.NpaReasion1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4 , na.NpaReasion5 ,na.NpaReasion6 ,na.NpaReasion7 ,na.NpaReasion8 ,  ")
            strsb.AppendLine("            am.CLearBalance , a.Actype, at.AlphaCode, np.NetAmount from Accounts A  ,iNPAAcMaster na  , iNPAProvisionMaster np,  ")
            strsb.AppendLine("            AccountMaster am ,AccountType at  ,Customer c Where a.acno = na.acno And a.acno = am.acno And a.acno = np.acno  ")
            strsb.AppendLine("            and na.acno = am.acno  and na.acno = np.acno and am.acno = np.acno and a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) And a.BranchCode = ' + CAST(@mBranchCode  AS VARCHAR) + ' and c.Code = CustomerNumber  ")
            strsb.AppendLine("            and a.CustomerNumber between ' + CAST(@dblStCustNo AS VARCHAR) + ' AND ' + CAST(@dblEnCustNo AS VARCHAR) ")
            strsb.AppendLine("             ")
            strsb.AppendLine("         END --IF @intRep = 10 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 11 ")
            strsb.AppendLine("         BEGIN ")
            ' Reports 11 and 12 return every daily transaction of the branch whose type equals the
            ' account's type. Report 11 fills its last column with an empty string, while report
            ' 12 repeats d.Particulars there.
            strsb.AppendLine("            SET @strSQL = ' select a.acno ,d.TrnDate,d.Particulars,d.crdr, d. Amount ,  d.VoucherNumber ,  ")
            strsb.AppendLine("            a.OpeningBalance ,a.Actype ,at.AlphaCode  , '''' As PartiCulars from  DailyTransactions  d , Accounts a ,AccountType at  ")
            strsb.AppendLine("            Where d.acno = a.acno And a.Actype = d.Type And a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) and a.BranchCOde = ' + CAST(@mBranchCode AS VARCHAR) ")
            strsb.AppendLine("         END-- IF @intRep = 11 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 12 ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            SET @strSQL = ' select a.acno ,d.TrnDate,d.Particulars,d.crdr, d. Amount ,  d.VoucherNumber , a.OpeningBalance ,a.Actype ,at.AlphaCode  , d.PartiCulars  ")
            strsb.AppendLine("            from  DailyTransactions  d , Accounts a ,AccountType at Where d.acno = a.acno And a.Actype = d.Type And a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  ")
            strsb.AppendLine("            and a.BranchCOde = ' + CAST(@mBranchCode AS VARCHAR)             ")
            strsb.AppendLine("         END--IF @intRep = 12 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("         IF @intRep = 13 ")
            strsb.AppendLine("         BEGIN ")
            strsb.AppendLine("            IF @Actype = 0 ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @ActyeQ = ' a.actype = a.actype ' ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("            ELSE ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @ActyeQ = ' a.actype between ' + CAST(@Actype AS VARCHAR) + ' and ' + CAST(@pTActype AS VARCHAR) ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("             ")
            strsb.AppendLine("            SET @mCuCond = ' and ' + @ActyeQ ")
            ' Report 13 lists accounts whose NPA code changed within the range. The inner query
            ' keeps distinct pairs of acno and npacode from NPAHistory, and grouping by acno with
            ' a count above 1 keeps the accounts stored under two or more codes. An account stored
            ' with codes 1, 1 and 2 gives two pairs and qualifies, while one always under code 1
            ' does not.
            strsb.AppendLine("            IF @stDate = @WorkingDate  ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @strSQL = 'select a.acno,a.name, (am.clearbalance * isnull(c.notrate,0))/' + CAST(@sglNotRate AS VARCHAR) + ' as clearbalance,  ")
            strsb.AppendLine("                na.npacode, npa.classification, am.npadate, limit = (select (isnull(sum(l.amount),0) * isnull(c.notrate,0))/' + CAST(@sglNotRate AS VARCHAR) + ' from limitaccount L where l.acno = a.acno and   ")
            strsb.AppendLine("                IsNull(l.status,0) <> 9), sanctdt = (select top 1 sanctiondate  from limitaccount L where l.acno = a.acno and IsNull(l.status,0) <> 9), trndate = isnull((select max(lastDtRec) From  ")
            strsb.AppendLine("                interestmaster m where m.acno = a.acno and m.amountRec > 0),NULL) from accounttype at,  ")
            strsb.AppendLine("                accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, currency c where  ")
            strsb.AppendLine("                a.Actype = at.Code And a.acno = am.acno and am.clearbalance<0 And a.acno = na.acno   ")
            strsb.AppendLine("                and a.basetype in (3,4,5) and na.npacode=npa.code and IsNull(na.Status,0)<> 9 and  ")
            strsb.AppendLine("                (na.isreversed=0 or na.isreversed is null) ' + @mCuCond + ' and a.branchcode= ' + CAST(@mBranchCode AS VARCHAR) + '  and  ")
            strsb.AppendLine("                a.currencycode=c.code And A.Acno in (Select acno from (Select distinct acno, npacode from npahistory where workingdate between ''' + @strstDate + '''  and ''' + @strEnDate + ''')  a group by acno having count(*) > 1) order by a.acno' ")
            strsb.AppendLine("            END--IF @stDate = @WorkingDate  ")
            strsb.AppendLine("            ELSE ")
            strsb.AppendLine("            BEGIN ")
            ' The history path returns only rows stored on the latest working date in the range,
            ' with that date taken across all branches. The change test, however, still looks at
            ' the whole range.
            strsb.AppendLine("                SET @strSQL = 'select a.acno ,a.name, a.clearbalance, a.npacode, a.classification, a.nparundate as npadate,  ")
            strsb.AppendLine("                a.limit, a.sanctdt, a.trndate from npahistory a where workingdate between ''' + @strstDate + ''' and ''' + @strEnDate + ''' ' + @mCuCond  + ' and a.branchcode= ' + CAST(@mBranchCode AS VARCHAR) + '  And A.Acno in ( ")
            strsb.AppendLine("                Select acno from (Select distinct acno, npacode from npahistory where workingdate between ''' + @strstDate + ''' and ''' + @strEnDate + ''')  a group by acno having count(*) > 1) and workingdate =  ")
            strsb.AppendLine("                (Select max(workingdate)from npahistory where workingdate between ''' + @strstDate + '''  and ''' + @strEnDate + ''')  order by a.acno ' ")
            strsb.AppendLine("            END ")
            ' The second result set gives each account's classification on every stored date in
            ' the range, for all branches. The third lists this branch's rows stored on the end
            ' date whose NoDays is at least 58.
            strsb.AppendLine("            SET @strSQL1 = 'Select Acno, (Select Classification From inpaparameter where Code = NPACODE) as NPACODE, Workingdate from npahistory where WorkingDate between ''' + @strstDate + ''' and ''' + @strEnDate + ''' order by acno, workingdate ' ")
            strsb.AppendLine("             Set @StrSql2 = 'select a.NoDays, a.acno ,a.npacode, (Select Classification From inpaparameter where Code = NPACODE)  as classification  ")
            strsb.AppendLine("                             from npahistory a where workingdate between ''' + @strEnDate + '''  and ''' + @strEnDate + ''' and a.branchcode= ' + CAST(@mBranchCode AS VARCHAR) + ' ")
            strsb.AppendLine("                             and a.NoDays >= 58'          ")
            strsb.AppendLine("         END--IF @intRep = 13 ")
            strsb.AppendLine("          ")
            strsb.AppendLine("        --SET @ParmDefinition =N'@a NVARCHAR(4000)' ")
            strsb.AppendLine("        --SET @sTemp ='select @a' ")
            strsb.AppendLine("        --EXEC SP_EXECUTESQL @sTemp ,@ParmDefinition ,@a=@strSql     ")
            ' Every branch's main statement runs here with @Code and @CurrencyCode bound, which is
            ' how the text of reports 1, 6 and 7 can name them. @strSql1 and @strSql2 run through
            ' plain EXEC and cannot refer to either.
            strsb.AppendLine("        EXEC SP_EXECUTESQL @strSql, N'@Code VARCHAR(20), @CurrencyCode VARCHAR(100)', @Code=@Code, @CurrencyCode=@CurrencyCode ")
            strsb.AppendLine("         ")
            strsb.AppendLine("        IF @strSql1 <> '' ")
            strsb.AppendLine("        BEGIN ")
            strsb.AppendLine("            --SET @ParmDefinition =N'@a NVARCHAR(4000)' ")
            strsb.AppendLine("            --SET @sTemp ='select @a' ")
            strsb.AppendLine("            --EXEC SP_EXECUTESQL @sTemp ,@ParmDefinition ,@a=@strSql1     ")
            strsb.AppendLine("            EXEC(@strSql1)         ")
            strsb.AppendLine("        END ")
            strsb.AppendLine("         ")
            strsb.AppendLine("        IF @strSql2 <> '' ")
            strsb.AppendLine("        BEGIN ")
            strsb.AppendLine("            --SET @ParmDefinition =N'@a NVARCHAR(4000)' ")
            strsb.AppendLine("            --SET @sTemp ='select @a' ")
            strsb.AppendLine("            --EXEC SP_EXECUTESQL @sTemp ,@ParmDefinition ,@a=@strSql2     ")
            strsb.AppendLine("            EXEC(@strSql2)         ")
            strsb.AppendLine("        END ")
            ' The work table is dropped only after the shared sp_executesql above, because report
            ' 5's live final query reads from it. On the history path @TempTable is never assigned
            ' and stays NULL, so the <> '' test skips the drop.
            strsb.AppendLine("        IF @intRep = 5 ")
            strsb.AppendLine("        BEGIN ")
            strsb.AppendLine("            IF @TempTable <> '' ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                IF dbo.CheckTableExists(@TempTable) = 1 ")
            strsb.AppendLine("                BEGIN ")
            strsb.AppendLine("                    SET @strSQL = 'DROP TABLE ' + @TempTable ")
            strsb.AppendLine("                    EXEC(@strSql) ")
            strsb.AppendLine("                END ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("        END         ")
            strsb.AppendLine("     END ")
            strsb.AppendLine("     SET NOCOUNT OFF;  ")
            strsb.AppendLine("     Return 1  ")
            strsb.AppendLine(" End Try  ")
            ' On any error, report 5's work table is dropped as on the success path. The original
            ' message, severity and state are then raised again, and the procedure returns 0,
            ' where success returns 1.
            strsb.AppendLine(" BEGIN CATCH       ")
            strsb.AppendLine("     IF @intRep = 5 ")
            strsb.AppendLine("     BEGIN ")
            strsb.AppendLine("        IF @TempTable <> '' ")
            strsb.AppendLine("        BEGIN ")
            strsb.AppendLine("            IF dbo.CheckTableExists(@TempTable) = 1 ")
            strsb.AppendLine("            BEGIN ")
            strsb.AppendLine("                SET @strSQL = 'DROP TABLE ' + @TempTable ")
            strsb.AppendLine("                EXEC(@strSql) ")
            strsb.AppendLine("            END ")
            strsb.AppendLine("        END ")
            strsb.AppendLine("     END ")
            strsb.AppendLine("     DECLARE @ErrorMessage NVARCHAR(4000);  ")
            strsb.AppendLine("     DECLARE @ErrorSeverity INT;  ")
            strsb.AppendLine("     DECLARE @ErrorState INT;  ")
            strsb.AppendLine("     SET NOCOUNT OFF;  ")
            strsb.AppendLine("     SELECT   ")
            strsb.AppendLine("     @ErrorMessage = ERROR_MESSAGE(), ")
            strsb.AppendLine("     @ErrorSeverity = ERROR_SEVERITY(),  ")
            strsb.AppendLine("     @ErrorState = ERROR_STATE();  ")
            strsb.AppendLine("     RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState)  ")
            strsb.AppendLine("     Return 0  ")
            strsb.AppendLine(" END CATCH ")

            ' The whole definition is created in this one call. The dynamic SQL strings are only
            ' stored text at this point, so any error inside them surfaces later, when a report
            ' runs them.
            ExecuteQuery(strsb.ToString, True, 180)

            strsb = Nothing
            Return True
        Catch ex As Exception
            ' The exception returned by basGen.LANVOVEXError, built from ex plus the method and
            ' class names, is what callers receive in place of ex.
            Throw basGen.LANVOVEXError(ex, "CreateNPAReportStoredProc", "DataCommon", True)
        End Try
    End Function


End Class
