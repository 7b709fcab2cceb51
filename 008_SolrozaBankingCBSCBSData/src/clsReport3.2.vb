' Produces Crystal Reports documents for NPA report numbers 1 to 13 from the account, NPA master,
' provision, interest and history tables, with separate Oracle and SQL Server SQL text where the
' two dialects differ. On SQL Server, GetNpaReport may first hand the whole request to
' GetNpaReport_SP. Otherwise it reads the USD rate used as a common divisor, and the Select Case
' loads a template, builds the main query and binds any subreports. One shared tail then runs that
' query, binds the rows and fills the page header. Report 5 for the working date stages rows in a
' temporary table and can copy computed rows into NPAHistory; reports 5, 11 and 13 also read rows
' saved there earlier. The Finally block drops the staged table and releases the loaded template
' when blndata is False. NpaCodeForSQL and NpaCurrencyListForSQL turn caller text into a numeric
' literal and a quoted list before it enters SQL.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Interfaces
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsReport3
    Inherits clsCommon

#Region "NPA Reports"
    ''' <summary>
    ''' Returns a filled ReportDocument for the report chosen by intRep. It returns Nothing when the
    ''' template cannot be loaded, when the query returns no rows, or when intRep has no case.
    ''' blndata is set True only on the success path. It is set False when template 9023 of report 1
    ''' fails and when the result is empty; the Finally block reads it to decide whether to release
    ''' the template. Account, customer and date ranges are inclusive bounds written straight into
    ''' SQL text. When pIsDirectReport is True, report 5 fills the mReport passed in and does not
    ''' load template 9035.
    ''' </summary>
    Public Function GetNpaReport(ByRef blndata As Boolean, ByVal intRep As Integer, ByVal stAcno As Double, ByVal EndAcno As Double, ByVal Actype As Integer, ByVal Code As String, ByVal IntWithInte As Integer, ByVal dblStCustNo As Double, ByVal dblEnCustNo As Double, ByVal RCode As String, ByVal stDate As Date, ByVal EnDate As Date, ByVal WorkingDate As Date, ByVal mBranchCode As Long, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal CurrencyCode As String = "", Optional ByVal pTActype As Integer = 0, Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As ReportDocument = Nothing) As ReportDocument
        ' Holds the query that the code after the Select Case runs and binds to the first table of
        ' the main report.
        Dim mSelectQuery As String = ""
        ' Holds the USD rate query first and is then cleared; report 7 later reuses it for its
        ' account-type filter fragment.
        Dim strNpaCode As String = ""
        ' In several cases this first carries a WHERE fragment that is appended to the query, and
        ' is then overwritten with the title shown in the report header. The fragment must be
        ' appended before the overwrite, or the filter is lost and the title text ends up in the
        ' SQL.
        Dim strCriteria As String = ""
        Dim mCallReport As New clsCallReport
        ' Stays empty unless report 5 runs for the working date. The Finally block drops the table
        ' only when this name is set, so the staged table lives until the report rows have been
        ' read from it.
        Dim mNpaTempTable As String = ""
        Dim cms As String = ""
        ' Parameter rows joined to their start and end account types; reports 1 and 2 bind them to
        ' the NPAParameter subreport.
        Dim dt2 As DataTable

        Try
            ' When ExecuteByStoredProcedure returns True for SP_NPA_REPORTS on SQL Server, the
            ' whole request goes to GetNpaReport_SP and nothing below runs. False and Nothing are
            ' passed in place of the caller's pIsDirectReport and mReport.
            If DBType = DataBaseTypeEnum.SQLServer Then
                Dim m_dataC As New DataCommon
                Dim msp58 As Boolean = m_dataC.ExecuteByStoredProcedure(StoredProcedureType.SP_NPA_REPORTS)
                m_dataC = Nothing
                If msp58 = True Then
                    Return GetNpaReport_SP(blndata, intRep, stAcno, EndAcno, Actype, Code, IntWithInte, dblStCustNo, dblEnCustNo, RCode, stDate, EnDate, WorkingDate, mBranchCode, userid, terminalid, CurrencyCode, pTActype, False, Nothing)
                End If
            End If

            ' CurValue is the notrate of the USD row and is the common divisor in reports 5 and
            ' 13: each amount is multiplied by its own currency's notrate and divided by CurValue.
            ' With a USD notrate of 80 and an account currency notrate of 2, a balance of -8000 is
            ' shown as -8000 * 2 / 80 = -200.
            strNpaCode = "select notrate from currency where UPPER(code)='USD'"
            Dim c1 As DataTable = OpenDataTable(strNpaCode, "", True)
            Dim CurValue As Single
            ' A missing USD row and a null notrate both give a divisor of 1, so amounts then equal
            ' the balance times the account currency's notrate.
            If c1.Rows.Count > 0 Then
                CurValue = IIf(IsDBNull(c1.Rows(0)("notrate")) = True, 1, c1.Rows(0)("notrate"))
            Else
                CurValue = 1
            End If
            ' Reset so the variable can be reused as a filter fragment by report 7.
            strNpaCode = ""

            ' Each case loads its template by number, builds mSelectQuery and sets strCriteria to
            ' the header title. Subreport data is bound inside the case, while the main table is
            ' bound once after the Select Case.
            Select Case intRep
                Case 1 'NPA New Account Details 
                    ' When template 9023 fails to load, the call ends with blndata False and no
                    ' report; the Finally block then finds no template to release.
                    If mCallReport.GetReport(9023, RptFileTypeEnum.Crystal, True) = False Then
                        blndata = False
                        Return Nothing
                    End If

                    mSelectQuery = "select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3, " & _
                       "npareasion4,npareasion5,npareasion6,npareasion7,npareasion8, am.clearbalance,ab.provision,ab.npacode  , " & _
                       GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = ab.NPACode and " & _
                                           GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1)),'') as NpaSubDesc ,npa.classification, a.Actype , at.AlphaCode,a.CurrencyCode " & _
                                            "from accounts a,inpaacmaster na,accountmaster am,inpaparameter npa,accounttype at,branchmaster br, " & _
                                            "( select np.npacode,np.NpaSubCode, np.acno,sum(np.provision)-sum(" & GetIsNullForSQL() & "(np.reversamount,0)) as provision from inpaprovisionmaster np where np.acno between " & stAcno & " and " & EndAcno & " group by np.acno,np.npacode,np.NpaSubCode  )ab " & _
                                            "Where a.acno = na.acno And na.acno = am.acno And am.acno = ab.acno and ab.npacode=npa.code and " & GetIsNullForSQL() & "(ab.NpaSubCode,-1) = " & GetIsNullForSQL() & "(npa.NpaSubCode,-1) and a.actype=at.code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  and a.acno =ab.acno "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.branchcode=" & mBranchCode
                    End If

                    mSelectQuery = mSelectQuery & " and na.DateofCal = br.WorkingDate and br.Code = a.BranchCode and " & GetIsNullForSQL() & "(na.Status,0) <> 9 and  " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null) "

                    mSelectQuery = mSelectQuery & " order by a.acno"

                    ' This statement returns one row per NPA account with its reasons, balances,
                    ' provisions and interest totals. The provision column is a constant 0; the
                    ' split provisions come from prinprov and intprov below.
                    mSelectQuery = "select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3, " & _
                                           "npareasion4,npareasion5,npareasion6,npareasion7,npareasion8, 0 as provision,na.npacode  , " & _
                                            GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                            GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ,npa.classification, a.actype,at.alphacode,a.CurrencyCode, a.openingbalance,am.clearbalance as balondate,"

                    ' When getBankNature returns 15, clearbalance becomes the absolute balance
                    ' minus the absolute accumulated interest. A clear balance of -1200 with
                    ' AccumulatedInt 200 gives 1200 - 200 = 1000, a positive figure. Otherwise the
                    ' signed balance is returned. AccumulatedInt is selected in both forms because
                    ' the NPAParameter totals after the Select Case sum it.
                    If getBankNature() = 15 Then
                        mSelectQuery = mSelectQuery & "(abs(am.clearbalance)- abs(am.AccumulatedInt)) clearbalance,am.AccumulatedInt, am.NPACode, "
                    Else
                        mSelectQuery = mSelectQuery & " am.clearbalance,am.AccumulatedInt, am.NPACode,"
                    End If

                    ' The Oracle text takes one provision row per nature with rownum < 2, and the
                    ' SQL Server text uses top 1. npanature 2 fills prinprov and prinprovrate, and
                    ' npanature 1 fills intprov and intprovrate. Each amount is net of the
                    ' reversed amount and is 0 when no row matches. When several rows match, which
                    ' one is taken depends on the order the database returns them in.
                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        mSelectQuery = mSelectQuery & " nvl((select NVL(i.provision,0)-NVL(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno  and NVL(i.status,0)<>9 and i.npanature=2 and rownum < 2),0) prinprov, NVL((select NVL(i.provisionrate,0) from inpaprovisionmaster i where i.acno=a.acno  and NVL(i.status,0)<>9 and i.npanature=2 and rownum < 2),0) prinprovrate, NVL((select NVL(i.provision,0)-NVL(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno  and NVL(i.status,0)<>9 and i.npanature=1 and rownum < 2),0) intprov, NVL((select NVL(i.provisionrate,0) from inpaprovisionmaster i where i.acno=a.acno  and NVL(i.status,0)<>9 and i.npanature=1 and rownum < 2),0) intprovrate, ab.totintapply, ab.totintrec, ab.totintapply - ab.totintrec unservint"

                        ' The ab derived table totals applied and received interest up to the
                        ' working date for each NPA account in the account range; unservint is
                        ' applied minus received, so 500 applied and 320 received give 180. The
                        ' range is applied only inside ab. The outer rows are limited through the
                        ' ab.acno join, and accounts with no interest entry are left out of report
                        ' 1.
                        mSelectQuery = mSelectQuery & " from accounttype at,accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, " & _
                                        " (  select im.acno,sum(im.amount) as totintapply,sum(NVL(im.amountrec,0)) as totintrec " & _
                                        " from interestmaster im,inpaacmaster n1 where im.acno=n1.acno and  n1.acno between " & stAcno & " and " & EndAcno & " and NVL(n1.status,0)<>9  and im.intapplydate<='" & GetDateStringForSQL(WorkingDate, False) & "' and n1.npacode is not null " & _
                                        " group by im.acno  )  ab Where a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) And a.acno = am.acno and ab.acno=a.acno and a.acno = na.acno and na.npacode=npa.code and " & GetIsNullForSQL() & "(na.NpaSubCode,-1) = " & GetIsNullForSQL() & "(npa.NpaSubCode,-1)  "

                        ' Branch code 9999 adds no branch filter, so accounts of every branch are
                        ' reported. Every other value keeps only that branch.
                        If mBranchCode <> 9999 Then
                            mSelectQuery = mSelectQuery & " and a.branchcode=" & mBranchCode
                        End If

                        ' The currency list is upper-cased and then requoted by
                        ' NpaCurrencyListForSQL before it enters the IN list. The column is
                        ' upper-cased as well, so on Oracle the currency match ignores case.
                        mSelectQuery = mSelectQuery & " and UPPER(a.CurrencyCode) in (" & NpaCurrencyListForSQL(CurrencyCode.ToUpper) & ")  and NVL(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed is null) "

                        If UCase(Code) <> "ALL" Then
                            ' NpaCodeForSQL throws for a non-numeric code. The exception reaches
                            ' the Catch below and is rethrown through LANVOVEXError.
                            mSelectQuery = mSelectQuery & " And am.NPACode = " & NpaCodeForSQL(Code)
                        End If

                        mSelectQuery = mSelectQuery & " order by a.Acno "
                    Else
                        ' The SQL Server form writes alias = expression and isnull in place of
                        ' NVL; its columns match the Oracle branch by name, so the same template
                        ' reads either result.
                        mSelectQuery = mSelectQuery & " prinprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno  and IsNull(i.status,0)<>9 and i.npanature=2),0), " & _
                                        "prinprovrate=isnull((select top 1 isnull(i.provisionrate,0) from inpaprovisionmaster i where i.acno=a.acno  and IsNull(i.status,0)<>9 and i.npanature=2),0), " & _
                                        "intprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i where i.acno=a.acno  and IsNull(i.status,0)<>9 and i.npanature=1),0), " & _
                                        "intprovrate=isnull((select top 1 isnull(i.provisionrate,0) from inpaprovisionmaster i where i.acno=a.acno  and IsNull(i.status,0)<>9 and i.npanature=1),0), " & _
                                        "ab.totintapply, ab.totintrec, unservint = ab.totintapply - ab.totintrec "

                        mSelectQuery = mSelectQuery & " from accounttype at,accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, " & _
                                        " (  select im.acno,sum(im.amount) as totintapply,sum(isnull(im.amountrec,0)) as totintrec " & _
                                        " from interestmaster im,inpaacmaster n1 where im.acno=n1.acno and  n1.acno between " & stAcno & " and " & EndAcno & " and IsNull(n1.status,0)<>9  and im.intapplydate<='" & GetDateStringForSQL(WorkingDate, False) & "' and n1.npacode is not null " & _
                                        " group by im.acno  )  ab Where a.Actype = at.Code And a.CurrencyCode=at.CurrencyCode And a.acno = am.acno and ab.acno=a.acno and a.acno = na.acno and na.npacode=npa.code and " & GetIsNullForSQL() & "(na.NpaSubCode,-1) = " & GetIsNullForSQL() & "(npa.NpaSubCode,-1) "

                        If mBranchCode <> 9999 Then
                            mSelectQuery = mSelectQuery & " and a.branchcode=" & mBranchCode
                        End If

                        ' Here the caller's list is requoted without upper-casing and compared
                        ' with the column as stored.
                        mSelectQuery = mSelectQuery & " and a.CurrencyCode in (" & NpaCurrencyListForSQL(CurrencyCode) & ")  and IsNull(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed is null) "

                        If UCase(Code) <> "ALL" Then
                            mSelectQuery = mSelectQuery & " And am.NPACode = " & NpaCodeForSQL(Code)
                        End If
                        mSelectQuery = mSelectQuery & " order by a.Acno "
                    End If

                    ' The title shows the currency list exactly as the caller passed it, before
                    ' any requoting.
                    strCriteria = " NPA New Account Details Report For " & CurrencyCode & " Currency  "

                    ' The whole iNPAReason table goes to the NPARemarks subreport; it is not
                    ' filtered by the main query.
                    Dim dt As DataTable = OpenDataTable(dbHelper.GetSelectQuery("iNPAReason"), "", True)
                    mCallReport.m_Report.Subreports("NPARemarks").Database.Tables(0).SetDataSource(dt)

                Case 2 'NPA Classification Report 
                    If mCallReport.GetReport(9032, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If
                    ' The account range wins when both of its ends are non-zero. Otherwise a
                    ' customer range is used when both of its ends are non-zero, and with neither
                    ' no range filter is added. With stAcno 0 and customers 10 to 20, only
                    ' customers 10 to 20 are kept.
                    If stAcno <> 0 And EndAcno <> 0 Then
                        strCriteria = " and a.acno between " & stAcno & " and " & EndAcno
                    ElseIf dblStCustNo <> 0 And dblEnCustNo <> 0 Then
                        strCriteria = " and a.CustomerNumber between " & dblStCustNo & " and " & dblEnCustNo & " "
                    End If

                    ' The la derived table reduces each account's live limits (status not 9,
                    ' todatint 0, LimitNumber above 0) to the earliest document, limit and stock
                    ' renewal dates and the summed stock value and drawing power. It is
                    ' left-joined, so accounts without limits still appear with null limit
                    ' columns.
                    mSelectQuery = " select  a.acno , a.name , a.CustomerNumber ,  na.NpaReasion1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4 ,  na.NpaReasion5 ,na.NpaReasion6 ,na.NpaReasion7 ,na.NpaReasion8  ,la. DocumentRenDAte , " & _
                                   " la.limitRenDate ,  la.StockRenewalDate,  la.StockValue ,  la.DrawingPower   ,a.OpeningDate  ,  am.NPADAte ,am.LastOperationDate,   ld.DueInstalment, ld.PaidInstalment, ld.InstFrequency " & _
                                   " ,ld.InstalmentAmount ,  am.ClearBalance  , ld.DueInterest ,  ld.RecInterest,np.netAmount  ,A.Actype , at.AlphaCode  ,  np.NPACode  , " & _
                                    GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = np.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ,   NPA.Classification  from Accounts a " & _
                                   " left outer join(select la.acno, min(la.DocRenewalDate) as  DocumentRenDAte ,  min(la.RenewalDate) as limitRenDate ,   min(la.StockRenewalDate) as StockRenewalDate,  sum(la.StockValue) as StockValue ,  sum(la.DrawingPower) as DrawingPower from limitaccount la where " & _
                                    GetIsNullForSQL() & "(status,0)<> 9 and " & GetIsNullForSQL() & "(todatint,0) = 0 "

                    ' For a single branch, the limit rows, NPA master, loan details and account
                    ' master are each restricted to that branch inside their own join, and the
                    ' accounts are restricted again after the WHERE text.
                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and la.Branchcode = " & mBranchCode
                    End If

                    mSelectQuery = mSelectQuery & " and la.LimitNumber > 0 group by la.ACNO)la on la.AcNo = a.Acno   inner join iNPAAcMaster na on a.acno = na.acno "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " And  na.branchcode = " & mBranchCode
                    End If
                    ' Only NPA master rows with Auto above 0 take part; provision rows are held to
                    ' Auto above 0 in their own join below.
                    mSelectQuery = mSelectQuery & " and na.Auto > 0  "

                    mSelectQuery = mSelectQuery & " inner join loandetails ld  on a.acno = ld.acno "
                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and ld.BranchCode = " & mBranchCode
                    End If

                    mSelectQuery = mSelectQuery & " inner join Accountmaster am on a.Acno=am.Acno "
                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and am.BranchCode = " & mBranchCode
                    End If

                    ' The iNPAParameter join condition ties na to np; the match on code and sub
                    ' code is made in the WHERE clause, where both sides fall back to -1 so that
                    ' rows with no sub code on either side pair up. strCriteria still holds the
                    ' range fragment here.
                    mSelectQuery = mSelectQuery & " inner join iNPAProvisionMaster np on a.acno = np.acno and np.Auto > 0 " & _
                                    " inner join AccountType at on a.actype = at.Code  " & _
                                    " inner join iNPAParameter npa  on na.acno = np.acno  " & _
                                    " where  UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode) And np.NPACode = NPA.Code And " & GetIsNullForSQL() & "(np.NpaSubCode,-1) = " & GetIsNullForSQL() & "(NPA.NpaSubCode,-1)  and   " & _
                                    GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null) " & strCriteria

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCode = " & mBranchCode
                    End If

                    ' The range fragment has already been used in the query, so strCriteria can
                    ' now take the title.
                    strCriteria = " NPA Classification Report  "

                    Dim dt As DataTable = OpenDataTable(dbHelper.GetSelectQuery("iNPAReason"), "", True)

                    ' Oracle does not allow a bare * next to other select items, so that branch
                    ' spells out n.*, a.* and at.*. Both forms return every parameter row with the
                    ' alpha codes of its start and end account types as StatAc and EndAc.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        dt2 = OpenDataTable("select a.Alphacode as StatAc ,at.Alphacode as EndAc , n.*,a.*,at.* from iNPAParameter n , Accounttype a , Accounttype at where a.code = n.StartAcType and at.code = n.EndAcType", "", True)
                    Else
                        dt2 = OpenDataTable("select a.Alphacode as StatAc ,at.Alphacode as EndAc , * from iNPAParameter n , Accounttype a , Accounttype at where a.code = n.StartAcType and at.code = n.EndAcType", "", True)
                    End If
                    ' Report 2 binds both subreports before the main query runs; they do not
                    ' depend on its rows.
                    mCallReport.m_Report.Subreports("NPAReason").Database.Tables(0).SetDataSource(dt)
                    mCallReport.m_Report.Subreports("NPAParameter").Database.Tables(0).SetDataSource(dt2)
                Case 3 'NPA Query Report
                    If mCallReport.GetReport(9033, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If
                    ' Each account is joined to its customer, codes, limit, loan details, NPA
                    ' parameter and security nature with inner joins, so an account missing any of
                    ' these rows is left out. iNPAReason is linked by no account column, so each
                    ' account row repeats once for every reason row whose LoanApply and AdvApply
                    ' are both 1. StockDate, insuranceDate and InsurranceExpDate are empty
                    ' strings, and InsuranceAmount is 0 on every row.
                    mSelectQuery = "select a.acno ,a.name ,  c.EmailID ,a.Ledger , am.ClearBalance ,c.GroupNo ,  a.OpeningDate , am.LastOperationDate, am.NPACode  , " & _
                                    GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = am.NPACode and " & _
                                         GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc, am.NPADate ,np.Classification , c.CellPhone,ac.FreezingInd , nr.Description , nr.LoanApply ,nr.AdvApply , " & _
                                    "c.ResAddress1 , c.ResAddress2 , c.ResAddress3 ,C.ResPin ,  c.ResPhone1,c.ResPhone2 , c.OfficeAddress1,c.OfficeAddress2,c.OfficeAddress3 ,c.OffPin , c.OffPhone1 ,c.offPhone2 , " & _
                                    "c.Constitution  , a.Status ,  c.Category , ac.SSI , c.Caste , c.Occupation ,ac.PrioritySector  ,C.Classification as ClassificationC ,  ac.Purpose , la.SanctionDate as LimitDate  ,'' As StockDate " & _
                                    ",la.DocumentDate ,'' as insuranceDate ,la.EffectiveDate as limitEffec, la.StockEffectiveDate ,la.DocEffectiveDate , la.Amount as limitAmount ,la.StockValue  ,0 as InsuranceAmount ,la.RenewalDate  as limitExpdate, la.StockRenewalDate " & _
                                    ", la.DocRenewalDate ,'' as InsurranceExpDate , la.Margin ,la.StockFreq ,la.LimitNature , la.DrawingPower , la.InspDate ,la.InspBy ,la.InspRenewalDate,la.SecurityCode,s.Descr , ld.FirstInstDate ,  ld.NextInstDate ,  ld.LastDisbDate " & _
                                    ", ld.NumberOfInst ,ld.DueInstalment , ld.PaidInstalment , ld.InstalmentAmount ,ld.InstFrequency ,ld.InstallmentType, ld.DuePrinciple ,  ld.DueInterest,ld.DueCharges , ld.DuePenal  , ld.RecPrinciple " & _
                                    ", ld.RecInterest , ld.RecCharges ,ld.RecPenal , ld.DueSilentInterest , ld.DueSilentPenal, ld.DueSilentCharges from Accounts a  ,AccountMaster am , AccountCodes ac , LimitAccount la , loandetails ld   " & _
                                    ", Customer  c ,iNPAParameter np , iNPAReason nr  ,  SecurityNature s Where a.acno = am.acno And a.acno = ac.acno And a.acno = la.acno And a.acno = ld.acno and am.acno = ac.acno and am.acno =  la.acno " & _
                                    " and am.acno = ld.acno and ac.acno = la.acno and ac.acno = ld.acno and  la.acno = ld.acno and a.CustomerNumber  = c.Code and nr.LoanApply  = 1 and nr.AdvApply = 1 and s.Code = la.SecurityCode " & _
                                    "and am.NPACode = np.Code and  " & GetIsNullForSQL() & "(am.NpaSubCode,-1) = " & GetIsNullForSQL() & "(np.NpaSubCode,-1) and a.acno between " & stAcno & " and " & EndAcno

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCode = " & mBranchCode
                    End If

                    strCriteria = " NPA Query  Report  "

                Case 4 'NPA Alert Report
                    If mCallReport.GetReport(9028, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If
                    ' Accounts are inner-joined to the NPA master, limit, account master and
                    ' provision rows, so an account with several limit or provision rows appears
                    ' once for each combination. LastOpDate and TurnNPAInterest are a constant 0
                    ' on every row. Of the reason columns, only the first and fourth are renamed,
                    ' to N1 and N4.
                    mSelectQuery = " select  a.acno , a.Name ,  0 as LastOpDate , na.NpaCode  , " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                   GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ,am.NPADAte ,  la.RenewalDate as limitRenDate  ,  na.NpaReasion1 as N1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4  as N4,  na.NpaReasion5 ,na.NpaReasion6 ,na.NpaReasion7 ,na.NpaReasion8 ,  la.DocRenewalDate as  DocumentRenDAte, am.ClearBalance , " & _
                                   " la.DrawingPower ,0 as TurnNPAInterest , np.NetAmount, a.Actype ,at.AlphaCode  from Accounts A  ,iNPAAcMaster na  , LimitAccount la ,  AccountMaster am ,iNPAProvisionMaster np ,AccountType at  Where a.acno = na.acno And a.acno = la.acno And a.acno = am.acno And a.acno = np.acno " & _
                                   " and na.acno = la.acno and na.acno = am.acno  and na.acno = np.acno and  la.acno = am.acno and la.acno = np.acno and am.acno = np.acno and  a.Actype = at.Code And UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode) "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " And a.BranchCode =  " & mBranchCode
                    End If

                    ' The live, unreversed NPA filter and the account range are appended after the
                    ' optional branch filter.
                    mSelectQuery = mSelectQuery & " and " & GetIsNullForSQL() & "(na.Status,0) <> 9  and" & _
                                   " (na.isreversed=0 or na.isreversed    is null)  and   a.acno between " & stAcno & " and " & EndAcno & "  "

                    strCriteria = " NPA Alert Report  "

                    Dim dt As DataTable = OpenDataTable(dbHelper.GetSelectQuery("iNPAReason"), "", True)
                    mCallReport.m_Report.Subreports("NPAReason").Database.Tables(0).SetDataSource(dt)

                ' Report 5 has two sources. For the working date it stages current figures in a
                ' temporary table, computes the report rows from it and can save them into
                ' NPAHistory. For any other date it reads rows saved earlier in NPAHistory between
                ' stDate and EnDate.
                Case 5 'NPA Front-End - A/c Type
                    Dim ProSlab As Boolean
                    Dim table As String

                    If Trim(Actype) = 0 Then
                        table = " a.actype = a.actype "
                    Else
                        table = " a.actype between " & Actype & " and " & pTActype & ""
                    End If
                    ' A direct report skips template 9035 and keeps the mReport passed in;
                    ' otherwise the loaded template becomes mReport. ProSlab records whether a
                    ' report is available.
                    If pIsDirectReport = True Then
                        ProSlab = True
                    Else
                        ProSlab = mCallReport.GetReport(9035, RptFileTypeEnum.Crystal, True)
                        mReport = mCallReport.m_Report
                    End If

                    ' Setting the return value to Nothing and exiting still runs the Finally
                    ' block, which finds no staged table yet.
                    If ProSlab = False Then
                        GetNpaReport = Nothing
                        Exit Function
                    End If
                    If stDate = WorkingDate Then
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' The table name joins the time as hours, minutes, seconds and
                            ' hundredths, a random number from 0 to 999 and the terminal id. At
                            ' 10:15:30.45, with Rnd giving 0.1234 on terminal 7, the name is
                            ' NPAREPTemp101530451237. On Oracle the table is a permanent one, so
                            ' any table of that name is dropped first.
                            mNpaTempTable = "NPAREPTemp" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                            Call DropTableExist(mNpaTempTable, True)
                        Else
                            ' The # prefix makes this a SQL Server local temporary table, created
                            ' by the SELECT ... INTO statement below.
                            mNpaTempTable = "#NPAREPTemp" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                        End If

                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' CREATE TABLE ... AS SELECT stages only overdrawn accounts
                            ' (clearbalance below 0) of base types 3, 4 and 5 with a live,
                            ' unreversed NPA record. The (+) outer join keeps accounts that have
                            ' no interest entries, and leaves their totals and unservint null.
                            ' intprov adds the account master's npainterest to the interest
                            ' provision. prinratereq takes amtprorate only when prinprovreqd is 0
                            ' or null. fstinstdate starts as a null date column that the update
                            ' below fills.
                            mSelectQuery = "create table " & mNpaTempTable & " as select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3, " & _
                                            "npareasion4,npareasion5,npareasion6,npareasion7,npareasion8, am.clearbalance,0 as provision,na.npacode  , " & _
                                            GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc , " & _
                                            " npa.classification,0 as Priproreqrate ,0 as priProreqAmount  , a.actype,at.alphacode, a.openingbalance,am.clearbalance as balondate, " & _
                                            " NVL((select NVL(i.provision,0)-NVL(i.reversamount,0) from inpaprovisionmaster i " & _
                                            "where i.acno=a.acno  and NVL(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=2 and rownum < 2),0) prinprov, " & _
                                            "NVL((select NVL(i.provisionrate,0)  from inpaprovisionmaster i where i.acno=a.acno and NVL(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=2  and rownum < 2),0) prinprovrate, " & _
                                            " NVL((select NVL(i.provision,0)-NVL(i.reversamount,0) from inpaprovisionmaster i  where i.acno=a.acno and NVL(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=1  and rownum < 2),0) + NVL(am.npainterest,0) intprov, " & _
                                            " NVL((select NVL(i.provisionrate,0) from inpaprovisionmaster i  where i.acno=a.acno  and NVL(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=1  and rownum < 2),0) intprovrate, ab.totintapply, ab.totintrec,  ab.totintapply - ab.totintrec unservint,case when NVL(npa.prinprovreqd,0)=0 then npa.amtprorate else 0 end prinratereq,a.openingdate as acopendate,NVL(am.npainterest,0) as npaint,am.npadate,a.basetype as acbasetype,cast(null as date) fstinstdate,a.BranchCode" & _
                                            " from accounttype at,accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, " & _
                                            " (select im.acno,sum(im.amount) as totintapply,sum(NVL(im.amountrec,0)) totintrec  " & _
                                            "from interestmaster im,inpaacmaster n1  " & _
                                            "where im.acno=n1.acno and  n1.acno between " & stAcno & " and " & EndAcno & "  and NVL(n1.status,0)<>9  and im.intapplydate<='" & GetDateStringForSQL(WorkingDate, False) & " ' and n1.npacode is not null  and (n1.isreversed=0 or n1.isreversed is null) group by im.acno  )  ab  where a.Actype = at.Code And a.acno = am.acno and am.clearbalance<0 And a.acno=ab.acno(+) And a.acno = na.acno  and a.basetype in (3,4,5) and na.npacode=npa.code and  " & GetIsNullForSQL() & "(na.NpaSubCode,-1)=" & GetIsNullForSQL() & "(npa.NpaSubCode,-1)   and NVL(na.Status,0)<> 9 and (na.isreversed=0 or na.isreversed is null) " & strCriteria
                        Else
                            ' The SQL Server form builds the same columns, names the table in its
                            ' INTO clause, and uses a left outer join to the interest totals in
                            ' place of the Oracle (+) syntax.
                            mSelectQuery = "select a.customernumber,a.acno,a.name,na.dateofcal,npareasion1,npareasion2,npareasion3, " & _
                                            "npareasion4,npareasion5,npareasion6,npareasion7,npareasion8, am.clearbalance,0 as provision,na.npacode  , " & _
                                            GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc, " & _
                                            " npa.classification,0 as Priproreqrate ,0 as priProreqAmount  , a.actype,at.alphacode, a.openingbalance,am.clearbalance as balondate, " & _
                                            " prinprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i " & _
                                            "where i.acno=a.acno  and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=2),0)," & _
                                            " prinprovrate=isnull((select top 1 isnull(i.provisionrate,0)  from inpaprovisionmaster i where i.acno=a.acno and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=2),0), " & _
                                            " intprov=isnull((select top 1 isnull(i.provision,0)-isnull(i.reversamount,0) from inpaprovisionmaster i  where i.acno=a.acno and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=1),0) + isnull(am.npainterest,0), " & _
                                            " intprovrate=isnull((select top 1 isnull(i.provisionrate,0) from inpaprovisionmaster i  where i.acno=a.acno  and IsNull(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null) and i.npanature=1),0), ab.totintapply, ab.totintrec,  " & _
                                            "unservint = ab.totintapply - ab.totintrec,prinratereq=case when isnull(npa.prinprovreqd,0)=0 then npa.amtprorate else 0 end,a.openingdate as acopendate,isnull(am.npainterest,0) as npaint,am.npadate,a.basetype as acbasetype,fstinstdate=cast(null as datetime),a.BranchCode into " & mNpaTempTable & _
                                            " from accounttype at,accountmaster am,inpaacmaster na,inpaparameter npa,accounts a left outer join  " & _
                                            "(select im.acno,sum(im.amount) as totintapply,sum(isnull(im.amountrec,0)) as totintrec  " & _
                                            "from interestmaster im,inpaacmaster n1  " & _
                                            "where im.acno=n1.acno and  n1.acno between " & stAcno & " and " & EndAcno & "  and IsNull(n1.status,0)<>9  and im.intapplydate<='" & GetDateStringForSQL(WorkingDate, False) & " ' and n1.npacode is not null  and (n1.isreversed=0 or n1.isreversed is null) group by im.acno  )  ab on a.acno=ab.acno  where a.Actype = at.Code And a.acno = am.acno and am.clearbalance<0  And a.acno = na.acno  and a.basetype in (3,4,5) and na.npacode=npa.code and " & GetIsNullForSQL() & "(na.NpaSubCode,-1)=" & GetIsNullForSQL() & "(npa.NpaSubCode,-1) and IsNull(na.Status,0)<> 9 and (na.isreversed=0 or na.isreversed is null) " & strCriteria
                        End If

                        ' The branch filter and the ordering come after strCriteria, so they land
                        ' at the end of either statement before it runs.
                        If mBranchCode <> 9999 Then
                            mSelectQuery = mSelectQuery & " and a.branchcode= " & mBranchCode
                        End If

                        If DBType = DataBaseTypeEnum.Oracle Then
                            mSelectQuery = mSelectQuery & " and " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null) order by na.npacode ,a.acno "
                        Else
                            mSelectQuery = mSelectQuery & "  order by na.npacode ,a.acno "
                        End If


                        ' Staging must finish before any read of the table. If it fails, control
                        ' goes to the Catch, and the Finally block still drops the table name.
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ExecuteQuery(mSelectQuery, True, 180)
                        Else
                            ExecuteQuery(mSelectQuery, False, 180)
                        End If

                        ' fstinstdate is filled from loandetails.firstinstdate only for rows of
                        ' base type 5. Rows of base types 3 and 4 stay null and take the NoDays
                        ' branch that ignores instalment dates. The update must run before the
                        ' query below reads the column.
                        If DBType = DataBaseTypeEnum.Oracle Then
                            mSelectQuery = "update " & mNpaTempTable & " a set a.fstinstdate=(select l.firstinstdate from loandetails l where a.acno=l.acno and a.acbasetype=5) where a.acno in(select a.acno from " & mNpaTempTable & " a,loandetails l where a.acno=l.acno and a.acbasetype=5)"
                        Else
                            mSelectQuery = "update " & mNpaTempTable & " set fstinstdate=l.firstinstdate from " & mNpaTempTable & " a,loandetails l where a.acno=l.acno and a.acbasetype=5"
                        End If

                        If DBType = DataBaseTypeEnum.Oracle Then
                            ExecuteQuery(mSelectQuery, True, 180)
                        Else
                            ExecuteQuery(mSelectQuery, False, 180)
                        End If

                    End If

                    If ProSlab = True Then
                        ' For the working date, the report rows are read from the staged table
                        ' joined to accounts, currency and account master. Limit, balance,
                        ' unserviced interest and provisions are converted through the currency
                        ' notrate and CurValue.
                        If stDate = WorkingDate Then
                            If DBType = DataBaseTypeEnum.Oracle Then
                                ' NoDays counts from the oldest interest entry that is still
                                ' unpaid (amount above amountRec). When a first instalment date is
                                ' set, the count uses only entries on or after it. With no such
                                ' entry it falls back to the first instalment date if unserviced
                                ' interest is positive, and otherwise to the working date, which
                                ' gives 0 days. Here the Oracle date subtraction is working date
                                ' minus oldest date.
                                mSelectQuery = " select n.acno , n.name ,  (select (NVL(sum(l.amount),0)*NVL(c.notrate,0))/" & CurValue & " from limitaccount L where l.acno = n.acno and NVL(l.status,0) <> 9) limit, " & _
                                           " (select sanctiondate  from limitaccount L where l.acno = n.acno and NVL(l.status,0) <> 9 and rownum < 2) sanctdt, " & _
                                           " NVL((select max(lastDtRec) From  interestmaster m where m.acno = n.acno and m.amountRec > 0),NULL) trndate, " & _
                                           " case when fstinstdate is not null then " & _
                                           " NVL(to_date('" & GetDateStringForSQL(WorkingDate, False) & "')-NVL((select min(intapplydate) From interestmaster m where m.acno = n.acno and m.amount-NVL(m.amountRec,0)>0 and m.intapplydate>=n.fstinstdate),case when n.unservint>0 then n.fstinstdate else to_date('" & GetDateStringForSQL(WorkingDate, False) & "') end),0) " & _
                                           " Else " & _
                                           " NVL(to_date('" & GetDateStringForSQL(WorkingDate, False) & "') - NVL((select min(intapplydate) From interestmaster m where m.acno = n.acno and m.amount-NVL(m.amountRec,0)>0),to_date('" & GetDateStringForSQL(WorkingDate, False) & "')),0) end NoDays, " & _
                                           " n.npadate as nparundate,(n.clearbalance*NVL(c.notrate,0))/" & CurValue & " as clearbalance,(NVL(n.unservint,0)*NVL(c.notrate,0))/" & CurValue & " as unservint,n.intprovrate,(NVL(n.intprov,0)*NVL(c.notrate,0))/" & CurValue & " as intprov," & _
                                           "n.prinprovrate,(NVL(n.prinprov,0)*NVL(c.notrate,0))/" & CurValue & " as prinprov, " & _
                                        " n.Classification  , n.prinratereq as Priproreqrate,((((abs(n.clearbalance)*NVL(c.notrate,0))/" & CurValue & ")-(NVL(n.intprov,0)*NVL(c.notRate,0))/" & CurValue & ")*n.prinratereq/100) as priProreqAmount,n.npacode  , " & _
                                        "nvl((select Name  From NPASubCodeMst where npacode = n.NPACode and " & GetIsNullForSQL() & "(npasubcode,-1)  = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ," & _
                                        "to_date('" & GetDateStringForSQL(WorkingDate, False) & "') WorkingDate,n.actype,n.BranchCode   from " & mNpaTempTable & " n,accounts a,currency c " & _
                                        ",accountMaster am where n.acno = am.acno and n.acno=a.acno and UPPER(a.currencycode)=UPPER(c.code) and a.acno between " & stAcno & " and " & EndAcno & "  order by npacode,n.acno  "
                            Else
                                ' In this text a CurValue of 0 is written as 1. datediff(day,
                                ' oldest, working date) counts days the same way as the Oracle
                                ' subtraction: an oldest unpaid entry dated 1 January and a
                                ' working date of 31 March in a non-leap year give 89.
                                ' priProreqAmount is (abs(balance) - interest provision) *
                                ' prinratereq / 100 after conversion. A balance of -10000, intprov
                                ' 1000, a factor of 1 and prinratereq 15 give (10000 - 1000) * 15
                                ' / 100 = 1350.
                                mSelectQuery = "" & _
                                " select n.acno , n.name ,  limit = (select (isnull(sum(l.amount),0)*isnull(c.notrate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & "  from limitaccount L where l.acno = n.acno and IsNull(l.status,0) <> 9), " & _
                                " sanctdt=(select top 1 sanctiondate  from limitaccount L where l.acno = n.acno and IsNull(l.status,0) <> 9), " & _
                                " trndate = isnull((select max(lastDtRec) From  interestmaster m where m.acno = n.acno and m.amountRec > 0),NULL), " & _
                                " NoDays=case when fstinstdate is not null then " & _
                                "        isnull(datediff(day,isnull((select min(intapplydate) From interestmaster m where m.acno = n.acno and m.amount-isnull(m.amountRec,0)>0 and m.intapplydate>=n.fstinstdate),case when n.unservint>0 then n.fstinstdate else '" & GetDateStringForSQL(WorkingDate, False) & " ' end),'" & GetDateStringForSQL(WorkingDate, False) & " '),0) " & _
                                "        Else " & _
                                "        isnull(datediff(day,isnull((select min(intapplydate) From interestmaster m where m.acno = n.acno and m.amount-isnull(m.amountRec,0)>0),'" & GetDateStringForSQL(WorkingDate, False) & " '),'" & GetDateStringForSQL(WorkingDate, False) & " '),0) end, " & _
                                " n.npadate as nparundate,(n.clearbalance*isnull(c.notrate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & "  as clearbalance,(isnull(n.unservint,0)*isnull(c.notrate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & " as unservint,n.intprovrate,(isnull(n.intprov,0)*isnull(c.notrate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & "  as intprov," & _
                                "n.prinprovrate,(isnull(n.prinprov,0)*isnull(c.notrate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & "  as prinprov, " & _
                                " n.Classification, n.prinratereq as  Priproeqrate, n.prinratereq as Priproreqrate,((((abs(n.clearbalance)*isnull(c.notrate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & ")-(isnull(n.intprov,0)*isnull(c.notRate,0))/" & IIf(CurValue = 0, "1", " " & CurValue & " ") & " )*n.prinratereq/100) as priProreqAmount,n.npacode,  " & _
                                                    GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = n.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1)  = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ," & _
                                "WorkingDate = ('" & GetDateStringForSQL(WorkingDate, False) & " '),n.actype,n.BranchCode,am.npasubcode  " & _
                                " from " & mNpaTempTable & " n,accounts a,currency c ,accountMaster am where n.acno = am.acno and  n.acno=a.acno and a.currencycode=c.code and a.acno between " & stAcno & " and " & EndAcno & " " & _
                                "   "

                            End If

                            ' With IntWithInte 2, the computed rows are also saved into
                            ' NPAHistory, where later date-range runs of reports 5, 11 and 13 find
                            ' them. The same select still feeds this report afterwards. The SQL
                            ' Server insert names its columns and selects them from the query
                            ' wrapped as a derived table, which leaves out Priproreqrate and
                            ' NpaSubDesc.
                            If IntWithInte = 2 Then
                                If DBType = DataBaseTypeEnum.Oracle Then
                                    ExecuteQuery("Insert Into NPAHistory " & mSelectQuery, True, 180)
                                Else
                                    ExecuteQuery("Insert Into NPAHistory (Acno,Name,Limit,Sanctdt,Trndate,NoDays,Nparundate,clearbalance,unservint,intProvrate,intProv,prinprovrate,Prinprov,Classification,Priproeqrate,PriProreqAmount,NPACode,WorkingDate,Actype,BranchCode,npasubcode) " & _
                                                    " Select Acno,Name,Limit,Sanctdt,Trndate,NoDays,Nparundate,clearbalance,unservint,intProvrate,intProv,prinprovrate,Prinprov,Classification,Priproeqrate,PriProreqAmount,NPACode,WorkingDate,Actype,BranchCode,npasubcode " & _
                                                    " From ( " & mSelectQuery & " ) ab ", False, 180)
                                End If
                            Else
                                ' With IntWithInte 2 no ORDER BY is added on SQL Server, so those
                                ' rows come back in no set order. The Oracle text already ends
                                ' with its own ORDER BY.
                                If DBType <> DataBaseTypeEnum.Oracle Then mSelectQuery = mSelectQuery & " order by n.npacode,n.acno  "
                            End If
                        Else
                            ' For a date other than the working date, the saved rows between
                            ' stDate and EnDate are read. An account appears once for each working
                            ' date saved for it in the range.
                            mSelectQuery = "select a.acno ,a.name,a.limit,a.sanctdt,a.trndate,a.nodays,a.nparundate,a.clearbalance,a.unservint,a.intprovrate,a.intprov,a.prinprovrate, " & _
                                            "a.prinprov , a.classification, a.priproeqrate, a.priproreqamount, a.npacode  , " & _
                                            GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = a.NPACode and " & _
                                                GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc , a.workingdate  from npahistory a ,accountMaster am " & _
                                            "where workingdate between " & "'" & GetDateStringForSQL(stDate, False) & "'  and  '" & GetDateStringForSQL(EnDate, False) & "' "
                            If mBranchCode <> 9999 Then
                                mSelectQuery = mSelectQuery & " and a.branchcode= " & mBranchCode
                            End If

                            ' strCriteria is appended here, before the line after this branch
                            ' replaces it with the title.
                            mSelectQuery = mSelectQuery & strCriteria & " and a.acno between " & stAcno & " and " & EndAcno & " and a.AcNo = am.AcNo  order by a.npacode,a.acno "
                        End If
                    Else
                        GetNpaReport = Nothing
                        Exit Function
                    End If
                    ' The title shows the account-type range as passed, including 0 to 0 when
                    ' every type was requested.
                    strCriteria = " NPA Front-End A/c Type from  " & Actype & "  To " & pTActype & " taken  "

                Case 6 'NPA Front-End - Alpha
                Case 7 'NPA Register
                    ' Actype 0 means every account type. Otherwise the range runs from Actype to
                    ' pTActype inclusive, so 10 to 12 keeps types 10, 11 and 12.
                    If UCase(Actype) <> 0 Then
                        strNpaCode = " and a.Actype between " & Actype & " and " & pTActype & ""
                    Else
                        strNpaCode = " "
                    End If
                    ' A code other than ALL goes through NpaCodeForSQL, so a non-numeric code
                    ' raises an exception before any template is loaded.
                    If UCase(Code) <> "ALL" Then
                        strCriteria = " And na.NPACode = " & NpaCodeForSQL(Code)
                    Else
                        strCriteria = " "
                    End If

                    If mCallReport.GetReport(9024, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If

                    ' Only NPA master rows whose code and sub code match an iNPAParameter row
                    ' appear, and no account range applies in this report.
                    mSelectQuery = " select a.CustomerNumber ,a.Acno ,a.Name , na.DateofCal ,NpaReasion1 ,NpaReasion2  ,  NpaReasion3 ,NpaReasion4 ,NpaReasion5 ,NpaReasion6 ,NpaReasion7 ,NpaReasion8 ,  am.ClearBalance,0 as Provision ,na.NPACode  , " & _
                    GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                       GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ,npa.Classification ,  a.AcType , at.AlphaCode " & _
                               " from  Accounts a ,iNPAAcMaster na ,AccountMaster am ,  iNPAParameter npa ,AccountType at  where a.acno = na.acno And na.acno = am.acno  and a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) and na.npacode=npa.code  " & _
                               " and " & GetIsNullForSQL() & "(na.NpaSubCode,-1)=" & GetIsNullForSQL() & "(npa.NpaSubCode,-1) "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCode = " & mBranchCode
                    End If
                    mSelectQuery = mSelectQuery & " and " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null) "
                    ' The account-type fragment and the NPA code fragment are appended last, and
                    ' strCriteria is then overwritten with the title.
                    mSelectQuery = mSelectQuery & strNpaCode & strCriteria

                    strCriteria = " NPA Register Report  "
                Case 8 'NPA Overdue Int Classification 
                    If mCallReport.GetReport(9025, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If
                    ' The query returns one row per interest entry of each NPA account that has a
                    ' limit, sorted by interest apply date and then name. An account with several
                    ' limits repeats its entries once per limit.
                    mSelectQuery = " select a.Acno ,im.IntApplyDate,A.Name , am.ClearBalance ,LA.Amount ,na.NPACode  , " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                    GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc , na.DateofCal ,  a.OpeningDate  ,la.RenewalDate as limitRenDate  , la.DocRenewalDate as  DocumentRenDAte, " & _
                                   " la.SanctionDate as LimitDate , a.Actype , at.AlphaCode ,br.WorkingDate ,im.Amount as intAmount ,im.AmountRec   From Accounts a , " & _
                                   "AccountMaster am, LimitAccount LA ,  iNPAAcMaster na  , BranchMaster br ,AccountType at ,interestmaster im " & _
                                   " where a.acno = am.acno and a.acno = la.acno  and A.acno = na.acno and  a.acno = im.acno  and am.acno = la.acno and am.acno = na.acno  and  am.acno = im.acno and la.acno = na.acno and la.acno = im.acno and  na.acno = im.acno " & _
                                   "And br.Code = a.BranchCode And a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCode = " & mBranchCode
                    End If
                    mSelectQuery = mSelectQuery & " and " & GetIsNullForSQL() & "(na.status,0) <>9  and a.acno  between  " & stAcno & " and " & EndAcno & " and  " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null)  " & _
                                           " order by im.intApplyDate ,a.name "

                    strCriteria = " Overdue Int Classification Report  "

                    ' IntWithInte 1 shows the section of the template's second group footer; any
                    ' other value hides it.
                    If IntWithInte = 1 Then
                        mCallReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                    Else
                        mCallReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                    End If

                Case 9 'NPA ReasonWise 
                    If mCallReport.GetReport(9027, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If
                    ' Each live, unreversed NPA account in the range is listed with its eight
                    ' reason columns and NPA date. The NPAReason subreport below gets the whole
                    ' iNPAReason table.
                    mSelectQuery = " select  a.acno , a.Name ,  a.CustomerNumber  , am.ClearBalance , " & _
                                   " na.NpaReasion1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4 , " & _
                                   " na.NpaReasion5 , na.NpaReasion6, na.NpaReasion7, na.NpaReasion8, am.NPADate " & _
                                   ",a.Actype ,at.AlphaCode  " & _
                                   " from Accounts A ,iNPAAcMaster na ,AccountMaster am ,AccountType at  " & _
                                   " Where a.acno = na.acno And a.acno = am.acno And na.acno =  am.acno and a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCode = " & mBranchCode
                    End If
                    mSelectQuery = mSelectQuery & " and a.acno  between  " & stAcno & " and " & EndAcno & " and  " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null)  "

                    strCriteria = "NPA ReasonWise Report  "
                    Dim dt As DataTable = OpenDataTable(dbHelper.GetSelectQuery("iNPAReason"), "", True)
                    mCallReport.m_Report.Subreports("NPAReason").Database.Tables(0).SetDataSource(dt)
                Case 10 'NPA CustomerWise 
                    ' The optional NPA code filter applies to the account master's code, while the
                    ' NPA code and date shown come from the Customer row.
                    If UCase(Code) <> "ALL" Then
                        strCriteria = " And am.NPACode = " & NpaCodeForSQL(Code)
                    Else
                        strCriteria = " "
                    End If
                    If mCallReport.GetReport(9029, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If

                    mSelectQuery = " select  a.acno , c.Code ,c.Name ,a.CustomerNumber,  c.NpaCode  , " & _
                                    GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = c.NPACode and " & _
                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc ,c.NPADAte , " & _
                                   " na.NpaReasion1 ,na.NpaReasion2  ,na.NpaReasion3 ,na.NpaReasion4 , " & _
                                   " na.NpaReasion5 ,na.NpaReasion6 ,na.NpaReasion7 ,na.NpaReasion8 ,  am.CLearBalance , a.Actype, at.AlphaCode, np.NetAmount " & _
                                   " from Accounts A  ,iNPAAcMaster na  , iNPAProvisionMaster np,  AccountMaster am ,AccountType at  ,Customer c " & _
                                   " Where a.acno = na.acno And a.acno = am.acno And a.acno = np.acno  and na.acno = am.acno  and na.acno = np.acno and  am.acno = np.acno and  a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode) "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " And a.BranchCode =  " & mBranchCode
                    End If
                    ' Customers are matched on the account's CustomerNumber within an inclusive
                    ' customer range, and accounts whose own status is 9 are dropped.
                    mSelectQuery = mSelectQuery & " and c.Code = CustomerNumber and  " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null)  and a.CustomerNumber between " & dblStCustNo & " and " & dblEnCustNo & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & strCriteria & " "

                    strCriteria = "NPA CustomerWise Report  "
                Case 11 'NPA Provision Trnasaction Report
                    If mCallReport.GetReport(9030, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If

                    ' Saved NPAHistory rows in the date and account ranges are shown with the
                    ' working date as DateofCal, NPARunDate as Effdate and PriProreqamount as
                    ' Netamount. The history row's actype must equal the account's.
                    mSelectQuery = "select n.Acno,Workingdate as DateofCal,NPARunDate as Effdate,classification,PriProreqamount  as  Netamount,a.Actype ,at.AlphaCode  from npahistory n,Accounts a ,AccountType at " & _
                                 "where n.acno = a.acno And a.Actype = n.actype And a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  and workingdate between '" & GetDateStringForSQL(stDate, False) & "'  and  '" & GetDateStringForSQL(EnDate, False) & "'  and a.acno  between  " & stAcno & " and " & EndAcno & "  "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCOde  = " & mBranchCode
                    End If

                    strCriteria = " NPA Provision Trnasaction Report as on Date "

                Case 12 'NPA Provision Trnasaction Report 
                    If mCallReport.GetReport(9031, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If

                    ' Every DailyTransactions row of the accounts in the range is listed when its
                    ' account type matches the account's; this report has no date filter.
                    mSelectQuery = " select a.acno ,d.TrnDate,d.Particulars,d.crdr, d. Amount ,  d.VoucherNumber ,  a.OpeningBalance ,a.Actype ,at.AlphaCode  , d.PartiCulars " & _
                    " from  DailyTransactions  d , " & _
                    "Accounts a ,AccountType at  Where d.acno = a.acno And a.Actype = d.acType And a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  and a.acno  between  " & stAcno & " and " & EndAcno & " "

                    If mBranchCode <> 9999 Then
                        mSelectQuery = mSelectQuery & " and a.BranchCOde = " & mBranchCode
                    End If

                    strCriteria = " NPA Provision Trnasaction Report  "

                ' Lists accounts whose NPA code changed between stDate and EnDate. The IN subquery
                ' keeps an account only when its NPAHistory rows in that range carry more than one
                ' distinct NPA code. Rows with codes 1, 1 and 2 give two distinct pairs, so the
                ' account is listed; rows with codes 3 and 3 give one, so it is not.
                Case 13 'NPA CurCat
                    If mCallReport.GetReport(9044, RptFileTypeEnum.Crystal, True) = False Then
                        Return Nothing
                    End If

                    Dim table As String
                    If Trim(Actype) = 0 Then
                        table = " a.actype = a.actype "
                    Else
                        table = " a.actype between " & Actype & " and " & pTActype & ""
                    End If
                    ' For the working date the current account master figures are converted
                    ' through notrate and CurValue, and only overdrawn accounts of base types 3, 4
                    ' and 5 qualify. Any other date reads NPAHistory.
                    If stDate = WorkingDate Then
                        If DBType = DataBaseTypeEnum.Oracle Then

                            mSelectQuery = "select a.acno,a.name, (am.clearbalance * NVL(c.notrate,0))/" & CurValue & " as clearbalance, " & _
                                        " na.npacode  , " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc , " & _
                                        "npa.classification, am.npadate, " & _
                                        "(select (NVL(sum(l.amount),0) *  NVL(c.notrate,0))/" & CurValue & " from limitaccount L where l.acno = a.acno and  NVL(l.status,0) <> 9) as limit, " & _
                                        "(select  sanctiondate  from limitaccount L where  l.acno = a.acno and NVL(l.status,0) <> 9 and rownum < 2) as sanctdt, " & _
                                        "NVL((select max(lastDtRec) From  interestmaster m where m.acno = a.acno and m.amountRec > 0),NULL) as trndate " & _
                                        "from accounttype at,  accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, currency c where " & _
                                        " a.Actype = at.Code And a.acno = am.acno and am.clearbalance<0 And a.acno = na.acno   and a.basetype in (3,4,5)  and  " & GetIsNullForSQL() & "(na.Status,0) <> 9  and (na.isreversed=0 or na.isreversed   is null) " & _
                                        " and na.npacode=npa.code and " & GetIsNullForSQL() & "(na.NpaSubCode,-1)=" & GetIsNullForSQL() & "(npa.NpaSubCode,-1) and " & _
                                        "NVL(na.Status,0)<> 9 and  (na.isreversed=0 or na.isreversed is null) " & strCriteria

                            If mBranchCode <> 9999 Then
                                mSelectQuery = mSelectQuery & " and a.branchcode= " & mBranchCode
                            End If

                            mSelectQuery = mSelectQuery & "  and a.currencycode=c.code And A.Acno in (Select acno from (Select distinct acno, npacode from npahistory  where workingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  a group by acno having count(*) > 1) order by a.acno "

                        Else
                            mSelectQuery = "select a.acno,a.name, (am.clearbalance * isnull(c.notrate,0))/" & CurValue & " as clearbalance, " & _
                                        " na.npacode  , " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NpaSubDesc, npa.classification, " & _
                                        "am.npadate, limit = (select (isnull(sum(l.amount),0) *  isnull(c.notrate,0))/" & CurValue & " from limitaccount L where l.acno = a.acno and  IsNull(l.status,0) <> 9), " & _
                                        "sanctdt = (select top 1 sanctiondate  from limitaccount L where  l.acno = a.acno and IsNull(l.status,0) <> 9), " & _
                                        "trndate = isnull((select max(lastDtRec) From  interestmaster m where m.acno = a.acno and m.amountRec > 0),NULL) " & _
                                        "from accounttype at,  accounts a,accountmaster am,inpaacmaster na,inpaparameter npa, currency c where " & _
                                        " a.Actype = at.Code And a.acno = am.acno and am.clearbalance<0 And a.acno = na.acno   and a.basetype in (3,4,5) and na.npacode=npa.code and " & GetIsNullForSQL() & "(na.NpaSubCode,-1)=" & GetIsNullForSQL() & "(npa.NpaSubCode,-1) and " & _
                                        "IsNull(na.Status,0)<> 9 and  (na.isreversed=0 or na.isreversed is null) " & strCriteria

                            If mBranchCode <> 9999 Then
                                mSelectQuery = mSelectQuery & " and a.branchcode= " & mBranchCode
                            End If

                            mSelectQuery = mSelectQuery & "  and a.currencycode=c.code And A.Acno in (Select acno from (Select distinct acno, npacode from npahistory  where workingdate between '" & stDate.ToString(SQLDATEFORMAT(False)) & "' and '" & EnDate.ToString(SQLDATEFORMAT(False)) & "')  a group by acno having count(*) > 1) order by a.acno "
                        End If

                    Else

                        ' For an earlier range only history rows saved on the latest working date
                        ' in the range are shown, with the same code-change condition.
                        mSelectQuery = "select a.acno ,a.name, a.clearbalance, a.npacode  , " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = a.NPACode and " & _
                                                        GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(b.npasubcode,-1)),'') as NpaSubDesc , a.classification, a.nparundate as npadate,  a.limit, a.sanctdt, a.trndate from npahistory a,AccountMaster b where a.acNo = b.Acno and  a.workingdate between '" & GetDateStringForSQL(stDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'" & strCriteria
                        If mBranchCode <> 9999 Then
                            mSelectQuery = mSelectQuery & " and a.branchcode= " & mBranchCode
                        End If
                        mSelectQuery = mSelectQuery & " And A.Acno in (Select acno  from (Select distinct acno, npacode from npahistory  where workingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  a group by acno having count(*) > 1) and workingdate = (Select max(workingdate)from npahistory where workingdate between '" & GetDateStringForSQL(stDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ) order by a.acno "

                    End If

                    ' The movement subreport gets every NPAHistory row in the range, sorted by
                    ' account and working date. In each row the NPA code is replaced by the
                    ' classification of its parameter row.
                    cms = "Select Acno, (Select Classification From inpaparameter where Code = NPACODE and " & GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(npahistory.npasubcode,-1) ) as NPACODE, Workingdate from npahistory where WorkingDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' order by acno, workingdate"

                    Dim dt3 As New DataTable
                    dt3 = OpenDataTable(cms, "", True)
                    mCallReport.m_Report.Subreports("rptNPAMovementSub").Database.Tables(0).SetDataSource(dt3)

                    Dim mDaysQuery As String
                    ' Both ends of this range are EnDate, so only history rows saved on that day
                    ' are read.
                    mDaysQuery = " select a.NoDays, a.acno ,a.npacode  , " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = a.NPACode and " & _
                                        GetIsNullForSQL() & "(npasubcode,-1) =" & GetIsNullForSQL() & "(b.npasubcode,-1) ),'') as NpaSubDesc , (Select Classification From inpaparameter where Code = a.NPACODE and " & GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(a.npasubcode,-1) )  as classification   from npahistory a ,AccountMaster b where a.AcNo = b.AcNo and a.workingdate between '" & GetDateStringForSQL(EnDate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "'"
                    If mBranchCode <> 9999 Then
                        mDaysQuery = mDaysQuery & " and a.branchcode= " & mBranchCode
                    End If
                    ' Only rows with NoDays of 58 or more reach the NpaDays subreport.
                    mDaysQuery = mDaysQuery & " and a.NoDays >= 58  "

                    Dim dt4 As DataTable
                    dt4 = OpenDataTable(mDaysQuery, "", True)
                    mCallReport.m_Report.Subreports("NpaDays").Database.Tables(0).SetDataSource(dt4)

                    strCriteria = " NPA Movement Report  "
                ' An unknown report number returns Nothing and leaves blndata as the caller passed
                ' it.
                Case Else
                    Return Nothing
            End Select

            ' AddToLog receives the final query before it runs, so the text is recorded even when
            ' OpenDataTable throws.
            AddToLog("GetNpaReport", mSelectQuery)
            Dim mDataTable As DataTable = OpenDataTable(mSelectQuery, "", True)

            ' An empty result sets blndata False, and the Finally block then closes and disposes
            ' the loaded template; the caller gets Nothing.
            If mDataTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' For report 1 the parameter subreport is filled only now, because its two added
            ' columns are totals computed over the main rows.
            If intRep = 1 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    dt2 = OpenDataTable("select a.Alphacode as StatAc ,at.Alphacode as EndAc , n.*,a.*,at.* from iNPAParameter n , Accounttype a , Accounttype at where a.code = n.StartAcType and at.code = n.EndAcType", "", True)
                Else
                    dt2 = OpenDataTable("select a.Alphacode as StatAc ,at.Alphacode as EndAc , * from iNPAParameter n , Accounttype a , Accounttype at where a.code = n.StartAcType and at.code = n.EndAcType", "", True)
                End If

                Dim dtCur As New DataTable
                Dim CurCode As String = ""
                dtCur = OpenDataTable("select Code from Currency", "", True)
                dt2.Columns.Add(New DataColumn("CurrencyTotal", GetType(String)))
                dt2.Columns.Add(New DataColumn("NPATotal", GetType(Decimal)))
                ' NPATotal sums AccumulatedInt over the report rows whose NPACode equals the
                ' parameter row's code. CurrencyTotal gives the same sum per currency code as
                ' text, for example "INR : 1500 ,USD : 0" once the trailing comma is cut. Adding
                ' "" and passing the result through Val turns an empty sum into 0.
                For Each dr As DataRow In dt2.Rows
                    dr("NPATotal") = mDataTable.Compute("sum(AccumulatedInt)", "NPACode=" & dr("code"))
                    Try
                        CurCode = ""
                        For Each drC As DataRow In dtCur.Rows
                            CurCode = CurCode & drC("Code") & " : " & Val(mDataTable.Compute("sum(AccumulatedInt)", "NPACode=" & dr("code") & " and CurrencyCode='" & drC("Code") & "'") & "") & " ,"
                        Next
                        ' Substring drops the final comma. An error while building this text, such
                        ' as CurCode staying empty when the currency table has no rows, is
                        ' swallowed and leaves CurrencyTotal unset for that row.
                        dr("CurrencyTotal") = CurCode.Substring(0, CurCode.ToString.Length - 1)
                    Catch ex As Exception
                    End Try
                Next
                dtCur = Nothing
                mCallReport.m_Report.Subreports("NPAParameter").Database.Tables(0).SetDataSource(dt2)
            End If

            ' A direct report keeps the document the caller passed; otherwise the template loaded
            ' by the case is used.
            If pIsDirectReport = False Then
                mReport = mCallReport.m_Report
            End If

            With mReport
                ' The main rows go to the report's first table. The header gets the bank header
                ' text, the title built from strCriteria plus the from, to and working dates, and
                ' the user id with the terminal id.
                .Database.Tables(0).SetDataSource(mDataTable)
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strCriteria & "And From Date " & stDate & " To Date " & EnDate & " As On Date " & WorkingDate
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
            End With
            ' blndata becomes True only here, just before return, which stops the Finally block
            ' from disposing the report being handed back.
            blndata = True
            Return mReport
        Catch ex As Exception

            ' Errors are wrapped by LANVOVEXError and rethrown. The Finally block still runs and
            ' releases the template when blndata is False at that point.
            Throw LANVOVEXError(ex, "GetNpaReport", g_modName, True)

        Finally
            ' The staged table of report 5 is dropped whether the call succeeded, found no rows or
            ' failed.
            If mNpaTempTable <> "" Then
                Call DropTableExist(mNpaTempTable, True)
            End If
            ' Close errors are ignored so that Dispose and the clearing of the references still
            ' run.
            If blndata = False AndAlso Not mCallReport.m_Report Is Nothing Then
                Try
                    mCallReport.m_Report.Close()
                Catch ex As Exception
                End Try
                mCallReport.m_Report.Dispose()
                mCallReport.m_Report = Nothing
                mCallReport = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Parses the code as a decimal in the invariant culture and writes it back, so only a number
    ''' reaches the SQL text. NumberStyles.Number accepts surrounding spaces, a leading or trailing
    ''' sign, thousands separators and a decimal point. " 1,234.50 " becomes 1234.50 and "03"
    ''' becomes 3. Text that is not a number raises FormatException, a value beyond the decimal
    ''' range raises OverflowException, and Nothing fails at Trim.
    ''' </summary>
    Private Function NpaCodeForSQL(ByVal pCode As String) As String
        Dim mValue As Decimal = Decimal.Parse(pCode.Trim(), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)
        Return mValue.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated currency list as SQL string literals. Each item is trimmed, one
    ''' pair of enclosing single quotes is removed when present, any remaining quote is doubled, and
    ''' the item is quoted again. "'INR', USD" becomes 'INR','USD', and O'X becomes 'O''X'. An empty
    ''' item between two commas becomes ''. Nothing or a blank list is returned as it came.
    ''' </summary>
    Private Function NpaCurrencyListForSQL(ByVal pList As String) As String
        If pList Is Nothing OrElse pList.Trim() = "" Then
            Return pList
        End If
        Dim mParts As New System.Collections.Generic.List(Of String)
        For Each mItem As String In pList.Split(","c)
            Dim mCode As String = mItem.Trim()
            ' The length check stops a lone quote from being read as an enclosed empty code; that
            ' quote is doubled instead and becomes ''''.
            If mCode.Length >= 2 AndAlso mCode.StartsWith("'") AndAlso mCode.EndsWith("'") Then
                mCode = mCode.Substring(1, mCode.Length - 2)
            End If
            mParts.Add("'" & mCode.Replace("'", "''") & "'")
        Next
        Return String.Join(",", mParts.ToArray())
    End Function

#End Region
End Class
