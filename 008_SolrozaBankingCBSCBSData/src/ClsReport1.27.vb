' Builds the loan overdue register as a Crystal Reports document for an account-number range. It
' works live for the working date, or from stored overdue history for any other date.
' GetLoanOverDue first turns its flags into a SQL filter and a caption. It then stages rows in a
' temporary table, which Loan_OverDue_Calculation_Table fills on the live path and which is copied
' from OverDueHistory otherwise. One of four large queries, chosen by database type and date,
' reads the main rows, and a second query gathers the active guarantors of the staged accounts for
' a subreport. The chosen layout is bound to both tables, and Finally drops the temporary tables
' or closes the connection.
Option Strict Off
Option Explicit On


Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports CrystalDecisions.Shared

Imports VstlCKBarcode128
Imports System.Transactions
Partial Public Class ClsReport1
    Inherits clsCommon




    ''' <summary>
    ''' Returns the loaded report, or Nothing. blnData is set True on success and False when the
    ''' main query returns no rows. It is left as the caller passed it on the early exits and when
    ''' the layout fails to load. mDate selects the path: equal to mWorkingDate means live figures,
    ''' anything else means history. Left out, mDate is Date.MinValue, so the history path runs
    ''' unless mWorkingDate is that same value.
    ''' </summary>
    Public Function GetLoanOverDue(ByRef blnData As Boolean, ByVal mbranchcode As Integer, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mODReg As Short, ByVal pFODInst As Short, ByVal pTODInst As Short, ByVal mName As Boolean, ByVal mAdd As Boolean, ByVal mOdAccount As Boolean, ByVal mPrintNotOd As Boolean, ByVal mWorkingDate As Date, UserID As String, TerminalId As Integer, Optional ByVal PNpa As Integer = 0, _
                                            Optional ByVal mDate As Date = Nothing, Optional ByVal mUnDebitInt As Short = 0, Optional ByVal ExcludedSuitFileAccount As Short = 0, Optional msummary As Integer = 0, Optional mWithRecovery As Boolean = False, Optional odIntSinceMonths As Int16 = 0, Optional ByVal blnIsforGB As Boolean = False, Optional ByVal mCurrency As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Const cModName As String = "GetLoanOverDue"
        Dim m_Report As New clsCallReport
        Dim tmpTable As New DataTable, TrnTable As DataTable
        Dim SqlStr As String, SqlCrite As String
        Dim RepId As Integer
        Dim Append_Name As String
        Dim Append_AddressYN As String
        Dim CaptionName As String
        Dim Lntype As String
        Dim InsuranceCharges As Decimal
        Dim OpdrInterest As Decimal, PaidInstalment As Decimal, InstNo As Integer
        Dim DrInterest As Decimal
        Dim InterestInd7 As Decimal
        Dim PenalInterestInd7 As Decimal
        Dim MxDate As Date, RecoverCharges As Decimal, DueInstalment As Decimal
        Dim PenalInterest As Decimal
        Dim HiMxInstNo As Decimal
        Dim NpaInterest As Decimal
        Dim LimitClause As String
        Dim tmpBalances As String
        Dim excludecriteria As String
        Dim tmpLoanOD As String
        ' Starts empty so Finally can tell whether a history table was created; on the live path
        ' it stays empty and nothing is dropped for it.
        Dim tmpOD As String = String.Empty
        LimitClause = ""
        Dim objcommon As New clsSqlServer
        excludecriteria = ""
        RepId = 0
        Try
            Dim objBankParam As dBankParameters
            Dim Sql As String
            CaptionName = ""
            Append_Name = ""
            Append_AddressYN = ""
            Lntype = ""
            ' The range ends are compared as numbers. A start above the end leaves the function at
            ' once, returning Nothing before any table is created.
            If Val(CStr(mStAcNo)) > Val(CStr(mEnAcNo)) Then Exit Function
            ' A register type above 3 combined with the guarantor name or address option ends the
            ' call with Nothing.
            If mODReg > 3 And (mAdd Or mName) Then Exit Function
            Dim currentThreadName As String = ""
            ' The UI culture name is handed to GetSubQueryForLang, so industry and sector
            ' descriptions in the extended layout follow the caller's language.
            currentThreadName = System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            ' Only the first letter of the caption reaches the query, as the constant column
            ' RegisterBDT ("D", "B" or "T"). Any other mODReg leaves the caption empty, so
            ' RegisterBDT is an empty string.
            Select Case mODReg
                Case 1 : CaptionName = "Details"
                Case 2 : CaptionName = "Brief"
                Case 3 : CaptionName = "Totals"
            End Select
            ' These Y/N values are emitted as constant columns GrntrNameYN and GrntrAddrYN in both
            ' the main and the guarantor queries.
            Append_Name = "N"
            Append_AddressYN = "N"
            If mName = True Then Append_Name = "Y"
            If mAdd = True Then Append_AddressYN = "Y"
            SqlCrite = ""
            ' SqlCrite is built as one bracketed OR group. With only the not-overdue flag on the
            ' live path it reads " and ((l.LoanOverDue<=0 and l.LimitOverDue<=0)" and is closed by
            ' the Else below. With both flags the overdue test is OR-ed in and closes the bracket.
            ' History dates test the single OverDue column instead.
            If mPrintNotOd = True Then
                If mDate = mWorkingDate Then
                    SqlCrite = " and ((l.LoanOverDue<=0 and l.LimitOverDue<=0)"
                    Lntype = GetBusinessMessage(BusinessResource.ReportResource, "lblNotOverDueAc")
                Else
                    SqlCrite = " and ((OverDue<=0)"
                    Lntype = GetBusinessMessage(BusinessResource.ReportResource, "lblNotOverDueAc")
                End If
            End If
            ' With both flags set, the result keeps every account, overdue or not. Only the title
            ' message changes, to the "both" text.
            If mOdAccount = True Then
                If mDate = mWorkingDate Then
                    If SqlCrite = "" Then
                        SqlCrite = " and (l.LoanOverDue>0 or l.LimitOverDue>0)"
                    Else
                        SqlCrite = SqlCrite & " or (l.LoanOverDue>0 or l.LimitOverDue>0))"
                    End If
                Else
                    If SqlCrite = "" Then
                        SqlCrite = " and (OverDue>0)"
                    Else
                        SqlCrite = SqlCrite & " or (OverDue>0))"
                    End If
                End If
                If Lntype = "" Then
                    Lntype = GetBusinessMessage(BusinessResource.ReportResource, "lblOnlyOverDUeAC")
                Else
                    Lntype = GetBusinessMessage(BusinessResource.ReportResource, "LblOverDueNotOverDueBOth")
                End If
            Else
                ' Closes the bracket opened for the not-overdue-only case. Without it, the
                ' appended SQL would have an unbalanced parenthesis.
                If SqlCrite <> "" Then SqlCrite = SqlCrite & ")"
            End If
            If SqlCrite = "" Then
            End If
            ' Only the live path adds the negative running-balance condition. It refers to alias l
            ' of tmpLoanOD, which is where SqlCrite is applied on that path.
            If mDate = mWorkingDate Then
                SqlCrite = SqlCrite & " and  l.rbal <0 "
            End If
            ' On SQL Server the # prefix makes a session-local temporary table. On Oracle the same
            ' name is an ordinary table, which is why Finally drops it explicitly for Oracle only.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                tmpLoanOD = "#LoanOverDue" & TerminalId
            Else
                tmpLoanOD = "LoanOverDue" & TerminalId
            End If

            Dim LimitCondSql As String
            Dim chkDocDate As Boolean
            Dim chkStockDate As Boolean
            Dim ChkLimitRnDays As Int32
            LimitCondSql = ""

            ' Fills chkDocDate and chkStockDate by reference. These flags decide which
            ' renewal-date checks go into LimitCondSql, which in turn governs the SecurityCode
            ' lookup.
            objBankParam = New dBankParameters
            objBankParam.GetDPChekingDetails(chkDocDate, chkStockDate, ChkLimitRnDays)

            If mDate = mWorkingDate Then
                ' The live queries below read tmpLoanOD, so they depend on this call having
                ' prepared it for this TerminalId and account range. A False result ends the
                ' function with Nothing.
                If Not Loan_OverDue_Calculation_Table(mStAcNo, mEnAcNo, OpdrInterest, PaidInstalment, DueInstalment, _
                                                      DrInterest, InsuranceCharges, NpaInterest, HiMxInstNo, RecoverCharges, PenalInterest, InterestInd7, InstNo, MxDate, _
                                                      PenalInterestInd7, LimitClause, mWorkingDate, TerminalId, True, odIntSinceMonths) Then Exit Function

            Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The name joins the time of day, a random number below 1000 and the terminal
                    ' id, so concurrent runs get separate tables. Any table already carrying the
                    ' name is dropped first, because Oracle tables persist.
                    tmpOD = "tmpOverDueHistory" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                    DropTableExist(tmpOD, True)
                    ' Oracle takes the snapshot dated exactly mDate. A date with no history rows
                    ' therefore yields an empty register. overdueinstall is due minus paid
                    ' instalments with nulls as 0; for example, 10 due and 7 paid gives 3.
                    SqlStr = " Create Table " & tmpOD & " as select OverDueHistory.*," & GetIsNullForSQL() & "(DueInstalment,0)- " & GetIsNullForSQL() & "(PaidInstalment,0) as overdueinstall from OverDueHistory where Trndate = '" & GetDateStringForSQL(mDate, False) & "' and Acno  between " & mStAcNo & " and " & mEnAcNo & " " & SqlCrite & "    "
                    ExecuteQuery(SqlStr, True, 180)
                Else
                    tmpOD = "#tmpOverDueHistory" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                    ' On SQL Server the snapshot is the latest TrnDate on or before mDate. With
                    ' snapshots on the 1st and 15th and mDate on the 20th, the 15th is used.
                    SqlStr = " select O.* ," & GetIsNullForSQL() & "(DueInstalment,0) - " & GetIsNullForSQL() & "(PaidInstalment,0) as overdueinstall  into " & tmpOD & " from OverDueHistory O "

                    ' Only the SQL Server history path applies this filter. It keeps accounts
                    ' whose interest entries (intnature 1, applied by mDate) are more than N whole
                    ' months behind both the last recovery date and mDate. When LAstDtRec is null,
                    ' mDate stands in for it.
                    If odIntSinceMonths > 0 Then
                        SqlStr += " inner join (select distinct acno from interestmaster where acno in(select acno from accounts where status <> 9 and basetype=5) and intnature = 1 and intapplydate <='" & GetDateStringForSQL(mDate, False) & "' "
                        SqlStr += " and datediff(m,IntApplydate,isnull(LAstDtRec,'" & GetDateStringForSQL(mDate, False) & "')) >" & CInt(odIntSinceMonths) & " and datediff(m,IntApplydate,'" & GetDateStringForSQL(mDate, False) & "') >" & CInt(odIntSinceMonths) & ") am on o.Acno = am.Acno "
                    End If
                    SqlStr += " where Trndate = ( Select Max(TrnDate) from OverDueHistory where Trndate <= '" & GetDateStringForSQL(mDate, False) & "') and O.Acno  between " & mStAcNo & " and " & mEnAcNo & " " & SqlCrite & "  "
                    ExecuteQuery(SqlStr, False, 180)
                End If
            End If


            ' 1 drops accounts whose Status is 4, 2 keeps only those, and any other value leaves
            ' status 4 untouched. The value is appended to every main query.
            If ExcludedSuitFileAccount = 1 Then
                excludecriteria = excludecriteria & " and " & GetIsNullForSQL() & "(a.Status,0) <> 4  "
            ElseIf ExcludedSuitFileAccount = 2 Then
                excludecriteria = excludecriteria & " and " & GetIsNullForSQL() & "(a.Status,0) = 4  "
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                If chkDocDate Then
                    ' A limit row counts for SecurityCode only while its document and limit
                    ' renewal dates, plus the account type's grace days, are not before the
                    ' working date. For example, renewal on 1 March with 10 grace days stays valid
                    ' through 11 March. Null dates always pass. Oracle adds the days by date
                    ' arithmetic.
                    LimitCondSql = " and (docrenewaldate is null or docrenewaldate + nvl(at.limitgraceperiod,0) >= '" & GetDateStringForSQL(mWorkingDate, False) & "') and (renewaldate is null or (renewaldate + nvl(at.limitgraceperiod,0) )>='" & GetDateStringForSQL(mWorkingDate, False) & "') "
                End If
                If chkStockDate Then
                    ' The stock check also requires todatint to be zero (null counts as 0)
                    ' whenever a stock renewal date exists.
                    LimitCondSql &= " AND (stockrenewaldate IS NULL or ((stockrenewaldate + nvl(limitgraceperiod,0)) >='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                End If
                If mDate = mWorkingDate Then
                    ' Live Oracle query. Most columns come straight from tmpLoanOD, and rownum<2
                    ' picks one address row. GroupSlab buckets unpaid instalments: more than 60
                    ' gives 6, 37–60 gives 3, 25–36 gives 2, 13–24 gives 1, 1–12 gives 0, and zero
                    ' or null gives -1. For example, 30 falls in slab 2.
                    SqlStr = " select " & mUnDebitInt & " as SelUnDebit, am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7, am.NpaInterest, " & GetIsNullForSQL() & "(am.penalinterest,0) as PenalInterest, am.DrInterest,am.PenalInterestInd7,c.MemberNo as CMemberNo,am.Npadate,l.Limit,l.unDebitInt, l.acno, l.actype, l.name as namel, l.intratedr, l.accountname, l.principle, l.dueprinciple,  l.dueinterest, " & _
                   " l.duecharges, l.recprinciple, l.recinterest, " & _
                   " l.reccharges, l.firstinstdate, l.nextinstdate, l.numberofinst, l.dueinst, " & _
                   " l.paidinst, l.installmenttype, l.drawingpower, l.stockvalue, l.limitrenewaldate, l.documentrenewaldate, " & _
                   " l.totdue, l.totrec, l.netdueprn, l.netdueint, l.netduechg, l.loanoverdue, l.limitoverdue, l.overdueinstall, " & _
                   " l.duefrom, l.balance, l.remarks,  l.instalmentamount, l.alphacode as alphacodel,  Cl.Descr ClassDescr,  bm.FileNo,'" & Microsoft.VisualBasic.Left(CaptionName, 1) & "' RegisterBDT,'" & Append_Name & "' GrntrNameYN,'" & Append_AddressYN & "' GrntrAddrYN, c.Category,l.purpose,(select min(SecurityCode) from limitaccount where acno = l.acno and " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0 " & LimitCondSql & ") SecurityCode,At.AlphaCode as alphacodeAt,At.CurrencyCode , l.Duepenal,l.recpenal , l.FirstInstDate,l.limitSanctionDate,l.LastDisbDate " & _
                   " , l.OpeningDate , l.LoanMaturityDate   , (SElect  " & GetIsNullForSQL() & "(ResAddress1,'') || ' ' || " & GetIsNullForSQL() & "(ResAddress2,'')  || ' ' || " & GetIsNullForSQL() & "(ResAddress3,'') || ' ' || " & GetIsNullForSQL() & "(ResCity,'')  from Customer where Code  in (Select  CustomerNumber from Accounts  where acno = l.acno ) and rownum<2 ) as AcAddress " & _
                   " ,  (case when ((NVL(l.overdueinstall,0)))  >  60 then 6   when ((NVL(l.overdueinstall,0))) > 36 and ((NVL(l.overdueinstall,0))) <= 60 then  3   when ((NVL(l.overdueinstall,0))) > 24 and  ((NVL(l.overdueinstall,0))) <= 36 then  2  when ((NVL(l.overdueinstall,0))) > 12  and ((NVL(l.overdueinstall,0))) <= 24 then  1  when ((NVL(l.overdueinstall,0))) > 0  and ((NVL(l.overdueinstall,0))) <= 12 then  0 else -1  end) as GroupSlab,'" & mDate.ToString(SQLDATEFORMAT(False)) & "' as Workingdate ,(Select Descr From AccountStatus where Code=a.Status and UPPER(LangId)='EN-US') as AcStatus ,am.NPACode ,(select Classification from iNPAParameter where Code=am.NPACode and rownum<2) as NPAStatus,l.InstFreq,c.CellPhone,c.CellNo1,c.CellNo2 "
                    ' The extended layout adds branch, industry and sector columns. Branchmaster
                    ' and accountcodes are inner joins, so accounts lacking either row drop out of
                    ' this layout.
                    If blnIsforGB = True Then
                        SqlStr += ", industry.descr as industrydesc,Sector.descr as SectorDesc,b.Name as branchname,a.branchcode,c.cellphone,c.cellno1,c.cellno2 "
                        SqlStr += " from " & tmpLoanOD & " l  LEFT OUTER JOIN borrowermaster bm ON l.custno=bm.customerCode  ,customer c  " & _
                      " left outer Join classification cl on c.classification = cl.code " & _
                      " and  upper(cl.langid) = 'EN-US' , AccountType at ,AccountMaster am ,accounts a " & _
                      " inner join Branchmaster b on a.branchcode = b.code " & _
                       " inner join accountcodes ac on a.acno = ac.acno  " & _
                     " LEFT OUTER JOIN " & GetSubQueryForLang("industry", currentThreadName) & "  ON ac.industry = industry.code  " & _
                      " LEFT OUTER JOIN " & GetSubQueryForLang("Sector", currentThreadName) & "  ON ac.prioritysector = sector.code " & _
                      "  where At.code = l.Actype And At.CurrencyCode = l.CurrencyCode and " & _
                      "  l.custno = c.code And am.acno = l.acno and l.AcNo = a.AcNo and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & excludecriteria
                    Else
                        SqlStr += " from " & tmpLoanOD & " l  LEFT OUTER JOIN borrowermaster bm ON l.custno=bm.customerCode  ,customer c  " & _
                      " left outer Join classification cl on c.classification = cl.code " & _
                      " and  upper(cl.langid) = 'EN-US' , AccountType at ,AccountMaster am ,accounts a " & _
                      " where At.code = l.Actype And At.CurrencyCode = l.CurrencyCode and " & _
                      "  l.custno = c.code And am.acno = l.acno and l.AcNo = a.AcNo and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & excludecriteria
                    End If
                    ' "ALL" or a blank currency applies no currency filter. Single quotes are
                    ' doubled before the code is embedded in the SQL.
                    If mCurrency <> "ALL" And (mCurrency & "").Trim <> "" Then
                        SqlStr = SqlStr & " and A.CurrencyCode='" & Replace(mCurrency, "'", "''") & "'"
                    End If
                Else
                    ' History Oracle query. Columns are aliased to the live query's names (Limit,
                    ' dueinst, paidinst, loanoverdue, DueFrom) because both feed the same report
                    ' table. Fields the history lacks are returned as 0. Unlike the live path,
                    ' rows are limited to mbranchcode.
                    SqlStr = "select " & mUnDebitInt & " as SelUnDebit, am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7, am.NpaInterest, " & GetIsNullForSQL() & "(am.penalinterest,0) as PenalInterest, am.DrInterest,am.PenalInterestInd7,c.MemberNo as CMemberNo,am.Npadate,l.LimitAmount as Limit,am.InterestInd7 + am.PenalInterestInd7 as unDebitInt, " & _
                   " l.acno , at.Code as actype ,a.Name as namel, " & _
                   " i.Rate1 as intratedr, at.AccountName as accountname, " & _
                   " " & GetIsNullForSQL() & "(l.Principle,0) as Principle , " & GetIsNullForSQL() & "(l.DuePrinciple,0) as DuePrinciple , " & _
                   GetIsNullForSQL() & "(l.dueinterest,0) as dueinterest,   " & _
                   " " & GetIsNullForSQL() & "(l.duecharges,0) as duecharges," & GetIsNullForSQL() & "(l.recprinciple,0) as recprinciple, " & GetIsNullForSQL() & "(l.recinterest,0) as recinterest   , " & GetIsNullForSQL() & "(l.reccharges,0) as reccharges , l.firstinstdate, " & _
                   " l.nextinstdate, l.numberofinst, l.DueInstalment as dueinst, " & _
                   " l.PaidInstalment as paidinst, l.installmenttype, l.drawingpower, la.StockValue, l.LimitRenDate as limitrenewaldate, l.DocRenDate as documentrenewaldate, 0 as netdueprn, 0 as" & _
                   " netdueint, 0 as netduechg,  l.Overdue as loanoverdue, 0 as limitoverdue, " & _
                   " l.overdueinstall,  l.nextinstdate as DueFrom, " & _
                   " abs(" & GetIsNullForSQL() & " ((select closingbalance from balances where " & _
                   " trndate ='" & GetDateStringForSQL(mDate, False) & "' and acno = l.acno), " & GetIsNullForSQL() & " ((select openingbalance from balances where" & _
                   " acno = l.acno and trndate = (select min(b2.trndate) from balances b2 where b2.acno = l.acno and b2.trndate >'" & GetDateStringForSQL(mDate, False) & "') AND ROWNUM < 2),a.openingbalance))) as balance  " & _
                    " ,'' as  remarks, " & _
                   " l.InstalmentAmount,  at.AlphaCode as alphacodel, " & _
                   " Cl.Descr ClassDescr, " & _
                   " bm.FileNo,'" & Microsoft.VisualBasic.Left(CaptionName, 1) & "' RegisterBDT,'" & Append_Name & "' GrntrNameYN,'" & Append_AddressYN & "' GrntrAddrYN, c.Category, (select min(SecurityCode) from limitaccount where acno = l.acno and  " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0  " & LimitCondSql & ") SecurityCode ,At.AlphaCode as alphacodeAt,At.CurrencyCode , " & _
                   " l.DuePenal,l.RecPenal,l.FirstInstDate,la.SanctionDate as limitSanctionDate, l.LastDisbDate, l.OpeningDate, l.LoanMaturityDate ,  (SElect  " & GetIsNullForSQL() & "(ResAddress1,'') || ' ' || " & GetIsNullForSQL() & "(ResAddress2,'')  || ' ' || " & GetIsNullForSQL() & "(ResAddress3,'') || ' ' || " & GetIsNullForSQL() & "(ResCity,'')  from Customer where Code  in" & _
                   " (Select  CustomerNumber from Accounts  where acno = l.acno ) and rownum<2 ) as AcAddress , " & _
                   " (case when ((NVL(l.overdueinstall,0)))  >  60 then 6  " & _
                   " when ((NVL(l.overdueinstall,0))) > 36 and ((NVL(l.overdueinstall,0))) <= 60 then  3  " & _
                   " when ((NVL(l.overdueinstall,0))) > 24 and  ((NVL(l.overdueinstall,0))) <= 36 then  2 " & _
                   " when ((NVL(l.overdueinstall,0))) > 12  and ((NVL(l.overdueinstall,0))) <= 24 then  1 " & _
                   " when ((NVL(l.overdueinstall,0))) > 0  and ((NVL(l.overdueinstall,0))) <= 12 then  0" & _
                   " else -1  end) as GroupSlab, '" & mDate.ToString(SQLDATEFORMAT(False)) & "' as Workingdate ,(Select Descr From AccountStatus where Code=a.Status and UPPER(LangId)='EN-US') as AcStatus ,am.NPACode ,(select Classification from iNPAParameter where Code=am.NPACode and rownum<2) as NPAStatus,l.instFrequency as InstFreq,c.CellPhone,c.CellNo1,c.CellNo2  " & _
                    " from " & tmpOD & " l  LEFT OUTER JOIN borrowermaster bm ON l.CustomerNumber=bm.customerCode ,customer c  " & _
                   " left outer Join classification cl on c.classification = cl.code " & _
                   " and  upper(cl.langid) = 'EN-US' ,  AccountType at ,AccountMaster am , " & _
                   "accounts a left outer join IntRateMaster i on a.acno = i.acno" & _
                   " And i.ratetype = 2 and i.EndingDate > '" & GetDateStringForSQL(mWorkingDate, False) & "' and i.branchcode = " & mbranchcode & "  ,LimitAccount la  " & _
                   "  where At.code = a.Actype And   l.CustomerNumber = c.code And am.acno = l.acno And a.Acno = l.Acno And la.AcNo = a.Acno and a.Branchcode = " & mbranchcode & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & excludecriteria
                    If mCurrency <> "ALL" And (mCurrency & "").Trim <> "" Then
                        SqlStr = SqlStr & " and A.CurrencyCode='" & Replace(mCurrency, "'", "''") & "'"
                    End If
                End If
            Else 'in case of SQLSERVER
                ' SQL Server form of the same renewal checks, with DATEADD and isnull adding the
                ' grace days.
                If chkDocDate Then
                    LimitCondSql = " and (docrenewaldate is null or DATEADD(day, isnull(at.limitgraceperiod,0),docrenewaldate)>= '" & GetDateStringForSQL(mWorkingDate, False) & "') and (renewaldate is null or DATEADD(day, isnull(at.limitgraceperiod,0),renewaldate)>='" & GetDateStringForSQL(mWorkingDate, False) & "') "
                End If
                If chkStockDate Then
                    LimitCondSql &= " AND (stockrenewaldate IS NULL or (DATEADD(DAY,isnull(at.limitgraceperiod,0),stockrenewaldate)>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                End If
                If mDate = mWorkingDate Then
                    ' Live SQL Server query, adding columns the Oracle form lacks. GroupSlab1
                    ' buckets whole years since maturity: 4 years gives 3, and a maturity still
                    ' ahead gives a negative difference and so -1. InterestOS floors due minus
                    ' received interest at 0, so 1500 due and 1200 received gives 300, while the
                    ' reverse gives 0.
                    SqlStr = " select " & mUnDebitInt & " as SelUnDebit, am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7, am.NpaInterest, " & GetIsNullForSQL() & "(am.penalinterest,0) as PenalInterest, am.DrInterest,am.PenalInterestInd7,c.MemberNo as CMemberNo,am.Npadate,l.Limit,l.unDebitInt, l.acno, l.actype, l.name as namel, l.intratedr, l.accountname, l.principle, l.dueprinciple,  l.dueinterest, " & _
                   " l.duecharges, l.recprinciple, l.recinterest, " & _
                   " l.reccharges, l.firstinstdate, l.nextinstdate, l.numberofinst, l.dueinst, " & _
                   " l.paidinst, l.installmenttype, l.drawingpower, l.stockvalue, l.limitrenewaldate, l.documentrenewaldate, " & _
                   " l.totdue, l.totrec, l.netdueprn, l.netdueint, l.netduechg, l.loanoverdue, l.limitoverdue, l.overdueinstall, " & _
                   " l.duefrom, l.balance, l.remarks,  l.instalmentamount, " & _
                  " l.alphacode as alphacodel,  Cl.Descr ClassDescr,  bm.FileNo,'" & Microsoft.VisualBasic.Left(CaptionName, 1) & "' RegisterBDT,'" & Append_Name & "' GrntrNameYN,'" & Append_AddressYN & "' GrntrAddrYN, c.Category,l.purpose," & _
                   " SecurityCode=(select min(SecurityCode) from limitaccount where acno = l.acno and " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0 " & LimitCondSql & "),At.AlphaCode as alphacodeAt,At.CurrencyCode , l.Duepenal,l.recpenal , l.FirstInstDate,l.limitSanctionDate,l.LastDisbDate " & _
                   " , l.OpeningDate , l.LoanMaturityDate   , (SElect  Top 1 " & GetIsNullForSQL() & "(ResAddress1,'') + ' ' + " & GetIsNullForSQL() & "(ResAddress2,'')  + ' ' + " & GetIsNullForSQL() & "(ResAddress3,'') + ' ' + " & GetIsNullForSQL() & "(ResCity,'')  from Customer where Code  in" & _
                   " (Select  CustomerNumber from Accounts  where acno = l.acno )) as AcAddress " & _
                   " ,  (case when ((isnull(l.overdueinstall,0)))  >  60 then 6  " & _
                   " when ((isnull(l.overdueinstall,0))) > 36 and ((isnull(l.overdueinstall,0))) <= 60 then  3  " & _
                   " when ((isnull(l.overdueinstall,0))) > 24 and  ((isnull(l.overdueinstall,0))) <= 36 then  2 " & _
                   " when ((isnull(l.overdueinstall,0))) > 12  and ((isnull(l.overdueinstall,0))) <= 24 then  1 " & _
                   " when ((isnull(l.overdueinstall,0))) > 0  and ((isnull(l.overdueinstall,0))) <= 12 then  0" & _
                   " else -1  end) as GroupSlab, '" & mDate.ToString(SQLDATEFORMAT(False)) & "' as Workingdate" & _
                   " ,(case " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')  >  5 then 6   " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') <= 5 and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=3 then  3   " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') < 3 and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=2 then  2  " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') < 2 and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=1 then  1    " & _
                   "	when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') < 1  and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=0 then  0 " & _
                   " else -1  end) as GroupSlab1," & _
                   "	 (Select Descr From AccountStatus where Code=a.Status and UPPER(LangId)='EN-US') as AcStatus ,am.NPACode ,(select top 1 Classification from iNPAParameter where Code=am.NPACode) as NPAStatus,l.InstFreq,c.CellPhone,c.CellNo1,c.CellNo2  " & _
                   " , abs(am.ClearBalance) as PrincipleOS, case when " & GetIsNullForSQL() & "(L.DueInterest,0) - " & GetIsNullForSQL() & "(L.RecInterest,0) > 0 then " & GetIsNullForSQL() & "(L.DueInterest,0) - " & GetIsNullForSQL() & "(L.RecInterest,0)  else 0 end as InterestOS, " & GetIsNullForSQL() & "(l.TotRec,0) as Recover,c.cellphone,c.resphone1 "

                    ' For the account's latest interest posting date (intnature 1), this takes the
                    ' larger of summed Amount and summed AmountRec. For example, 800 against 950
                    ' yields 950.
                    If mWithRecovery = True Then
                        SqlStr &= " ,(Select case when Sum(" & GetIsNullForSQL() & "(Amount,0)) < Sum(" & GetIsNullForSQL() & "(AmountRec,0)) then Sum(" & GetIsNullForSQL() & "(AmountRec,0)) else Sum(" & GetIsNullForSQL() & "(Amount,0)) end from interestmaster i where intapplydate = (Select Max(IntApplyDate) from InterestMaster i1 where i1.acno = i.acno and intnature = 1) and intnature = 1 and i.Acno = l.acno) as RecoveryInterest "
                    End If

                    If blnIsforGB = True Then
                        ' Oduedays counts days from duefrom to the working date. It is negative
                        ' when duefrom lies after it.
                        SqlStr &= " , industry.descr as industrydesc,Sector.descr as SectorDesc,b.Name as branchname,a.branchcode,c.cellno1,c.cellno2,datediff(d,duefrom,'" + GetDateStringForSQL(mWorkingDate, False) + "') as Oduedays"
                        SqlStr += " from " & tmpLoanOD & " l  LEFT OUTER JOIN borrowermaster bm ON l.custno=bm.customerCode  ,customer c  " & _
                  " left outer Join classification cl on c.classification = cl.code " & _
                  " and  upper(cl.langid) = 'EN-US' , AccountType at ,AccountMaster am ,accounts a " & _
                  " inner join Branchmaster b on a.branchcode = b.code " & _
                   " inner join accountcodes ac on a.acno = ac.acno  " & _
                 " LEFT OUTER JOIN " & GetSubQueryForLang("industry", currentThreadName) & "  ON ac.industry = industry.code  " & _
                  " LEFT OUTER JOIN " & GetSubQueryForLang("Sector", currentThreadName) & "  ON ac.prioritysector = sector.code " & _
                 "  where At.code = l.Actype And At.CurrencyCode = l.CurrencyCode and " & _
                  "  l.custno = c.code And am.acno = l.acno and l.AcNo = a.AcNo and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & excludecriteria
                    Else
                        SqlStr += " from " & tmpLoanOD & " l  LEFT OUTER JOIN borrowermaster bm ON l.custno=bm.customerCode  ,customer c  " & _
                      " left outer Join classification cl on c.classification = cl.code " & _
                      " and  upper(cl.langid) = 'EN-US' , AccountType at ,AccountMaster am ,accounts a " & _
                      " where At.code = l.Actype And At.CurrencyCode = l.CurrencyCode and " & _
                      "  l.custno = c.code And am.acno = l.acno and l.AcNo = a.AcNo and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & excludecriteria
                    End If
                    If mCurrency <> "ALL" And (mCurrency & "").Trim <> "" Then
                        SqlStr = SqlStr & " and A.CurrencyCode='" & Replace(mCurrency, "'", "''") & "'"
                    End If
                Else
                    ' This copies balances only for accounts in tmpOD and dates from mDate on, so
                    ' the per-row balance lookups scan a smaller table.
                    tmpBalances = "#tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & TerminalId
                    Sql = ""
                    ' The scan starts at mDate, since the balance lookups below only read rows on
                    ' or after that date.
                    Sql = "select * into " & tmpBalances & " from balances where acno in (select acno from " & tmpOD & ") and trndate >= '" & GetDateStringForSQL(mDate, False) & "'"
                    ExecuteQuery(Sql, False, 180)

                    ' History SQL Server query. It mirrors the Oracle history form, but Recover is
                    ' the sum of recovered principal, interest, charges and penalty, where the
                    ' live path uses TotRec. The balance fallback takes the earliest later row
                    ' from tmpBalances with top 1 ordered by date.
                    SqlStr = "select " & mUnDebitInt & " as SelUnDebit, am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7, am.NpaInterest, " & GetIsNullForSQL() & "(am.penalinterest,0) as PenalInterest, am.DrInterest,am.PenalInterestInd7,c.MemberNo as CMemberNo,am.Npadate,l.LimitAmount as Limit,am.InterestInd7 + am.PenalInterestInd7 as unDebitInt, " & _
                   " l.acno , at.Code as actype ,a.Name as namel, " & _
                   " i.Rate1 as intratedr, at.AccountName as accountname, " & _
                   " " & GetIsNullForSQL() & "(l.Principle,0) as Principle , " & GetIsNullForSQL() & "(l.DuePrinciple,0) as DuePrinciple , " & _
                   GetIsNullForSQL() & "(l.dueinterest,0) as dueinterest,   " & _
                   " " & GetIsNullForSQL() & "(l.duecharges,0) as duecharges," & GetIsNullForSQL() & "(l.recprinciple,0) as recprinciple, " & GetIsNullForSQL() & "(l.recinterest,0) as recinterest   , " & GetIsNullForSQL() & "(l.reccharges,0) as reccharges , l.firstinstdate, " & _
                   " l.nextinstdate, l.numberofinst, l.DueInstalment as dueinst, " & _
                   " l.PaidInstalment as paidinst, l.installmenttype, l.drawingpower, la.StockValue, l.LimitRenDate as limitrenewaldate, l.DocRenDate as documentrenewaldate, 0 as netdueprn, 0 as" & _
                   " netdueint, 0 as netduechg,  l.Overdue as loanoverdue, 0 as limitoverdue, " & _
                   " l.overdueinstall,  l.nextinstdate as DueFrom, " & _
                   " abs(" & GetIsNullForSQL() & " ((select closingbalance from " & tmpBalances & " where " & _
                   " trndate ='" & GetDateStringForSQL(mDate, False) & "' and acno = l.acno), " & GetIsNullForSQL() & " ((select top 1 openingbalance from " & tmpBalances & " where" & _
                   " trndate >'" & GetDateStringForSQL(mDate, False) & "' and acno = l.acno order by trndate),a.openingbalance))) as balance  " & _
                    " ,'' as  remarks, " & _
                   " l.InstalmentAmount,  at.AlphaCode as alphacodel, " & _
                   " Cl.Descr ClassDescr, " & _
                   " bm.FileNo,'" & Microsoft.VisualBasic.Left(CaptionName, 1) & "' RegisterBDT,'" & Append_Name & "' GrntrNameYN,'" & Append_AddressYN & "' GrntrAddrYN, c.Category," & _
                   " SecurityCode=(select min(SecurityCode) from limitaccount where acno = l.acno and  " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0  " & LimitCondSql & ") ,At.AlphaCode as alphacodeAt,At.CurrencyCode , " & _
                   " l.DuePenal,l.RecPenal,l.FirstInstDate,la.SanctionDate as limitSanctionDate, l.LastDisbDate, l.OpeningDate, l.LoanMaturityDate ,  (SElect Top 1   " & GetIsNullForSQL() & "(ResAddress1,'') + ' ' + " & GetIsNullForSQL() & "(ResAddress2,'')  + ' ' + " & GetIsNullForSQL() & "(ResAddress3,'') + ' ' + " & GetIsNullForSQL() & "(ResCity,'')  from Customer where Code  in" & _
                   " (Select  CustomerNumber from Accounts  where acno = l.acno )) as AcAddress " & _
                   " ,  (case when ((isnull(l.overdueinstall,0)))  >  60 then 6  " & _
                   " when ((isnull(l.overdueinstall,0))) > 36 and ((isnull(l.overdueinstall,0))) <= 60 then  3  " & _
                   " when ((isnull(l.overdueinstall,0))) > 24 and  ((isnull(l.overdueinstall,0))) <= 36 then  2 " & _
                   " when ((isnull(l.overdueinstall,0))) > 12  and ((isnull(l.overdueinstall,0))) <= 24 then  1 " & _
                   " when ((isnull(l.overdueinstall,0))) > 0  and ((isnull(l.overdueinstall,0))) <= 12 then  0" & _
                   " else -1  end) as GroupSlab,'" & mDate.ToString(SQLDATEFORMAT(False)) & "' as Workingdate" & _
                   " , (case " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')  >  5 then 6   " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') <= 5 and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=3 then  3   " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') < 3 and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=2 then  2  " & _
                   " when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') < 2 and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=1 then  1    " & _
                   "	when datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "') < 1  and  datediff(yy,l.LoanMaturityDate ,'" & mDate.ToString(SQLDATEFORMAT(False)) & "')>=0 then  0 " & _
                   " else -1  end) as GroupSlab1," & _
                   "	 (Select Descr From AccountStatus where Code=a.Status and UPPER(LangId)='EN-US') as AcStatus ,am.NPACode ,(select top 1 Classification from iNPAParameter where Code=am.NPACode) as NPAStatus,l.instFrequency as instFreq,c.CellPhone,c.CellNo1,c.CellNo2 " & _
                   " , abs(am.ClearBalance) as PrincipleOS, case when " & GetIsNullForSQL() & "(L.DueInterest,0) - " & GetIsNullForSQL() & "(L.RecInterest,0) > 0 then " & GetIsNullForSQL() & "(L.DueInterest,0) - " & GetIsNullForSQL() & "(L.RecInterest,0)  else 0 end as InterestOS, (" & GetIsNullForSQL() & "(l.RecPrinciple,0) + " & GetIsNullForSQL() & "(L.RecInterest,0) + " & GetIsNullForSQL() & "(L.RecCharges,0) + " & GetIsNullForSQL() & "(L.RecPenal,0)) as Recover,c.cellphone,c.resphone1 "

                    If mWithRecovery = True Then
                        SqlStr &= " ,(Select case when Sum(" & GetIsNullForSQL() & "(Amount,0)) < Sum(" & GetIsNullForSQL() & "(AmountRec,0)) then Sum(" & GetIsNullForSQL() & "(AmountRec,0)) else Sum(" & GetIsNullForSQL() & "(Amount,0)) end from interestmaster i where intapplydate = (Select Max(IntApplyDate) from InterestMaster i1 where i1.acno = i.acno and intnature = 1) and intnature = 1 and i.Acno = l.acno) as RecoveryInterest "
                    End If

                    ' LimitAccount joins as an inner table, so accounts without a limit row are
                    ' excluded. Each matching limit row yields its own output row. The account's
                    ' branch must equal mbranchcode.
                    SqlStr += "  from " & tmpOD & " l  LEFT OUTER JOIN borrowermaster bm ON l.CustomerNumber=bm.customerCode ,customer c  " & _
                   " left outer Join classification cl on c.classification = cl.code " & _
                   " and  upper(cl.langid) = 'EN-US' ,  AccountType at ,AccountMaster am , accounts a left outer join IntRateMaster i on a.acno = i.acno" & _
                   " And i.ratetype = 2 and i.EndingDate > '" & GetDateStringForSQL(mWorkingDate, False) & "' and i.branchcode = " & mbranchcode & "  ,LimitAccount la  " & _
                   "  where At.code = a.Actype And   l.CustomerNumber = c.code And am.acno = l.acno And a.Acno = l.Acno And la.AcNo = a.Acno and a.Branchcode = " & mbranchcode & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & excludecriteria
                    If mCurrency <> "ALL" And (mCurrency & "").Trim <> "" Then
                        SqlStr = SqlStr & " and A.CurrencyCode='" & Replace(mCurrency, "'", "''") & "'"
                    End If
                End If
            End If
            ' The instalment-range filter applies only when the upper bound is positive and the
            ' lower bound is not negative. Negative overdue counts are treated as 0. With a range
            ' of 3 to 6, a count of -2 becomes 0 and is excluded.
            If pFODInst >= 0 And pTODInst > 0 Then
                If msummary = 1 Then
                    SqlStr = SqlStr & " and (case when l.overdueinstall < 0 then 0 else l.overdueinstall end) between " & pFODInst & " and " & pTODInst
                Else
                    SqlStr = SqlStr & " and (case when l.overdueinstall < 0 then 0 else l.overdueinstall end) between " & pFODInst & " and " & pTODInst
                End If
            End If
            ' Keeps accounts whose NPA code is null or at most 1; a null code counts as 0.
            If PNpa = 1 Then
                SqlStr = SqlStr & " and " & GetIsNullForSQL() & "(am.NPACode,0) <= 1"
            End If
            ' SqlCrite is appended again here. On the history path it was already applied while
            ' building tmpOD, so it filters twice. Rows come out ordered by account number.
            SqlStr = SqlStr & SqlCrite & " order by l.acno"
            ' The final SQL is logged under the method name, which lets the exact statement run
            ' for a given call be recovered.
            AddToLog("GetLoanOverDue", SqlStr)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                tmpTable = OpenDataTable(SqlStr, "", False)
            Else
                tmpTable = OpenDataTable(SqlStr, "", True)
            End If

            TrnTable = New DataTable

            ' The guarantor query reads the same staged table as the main query. It keeps surety
            ' links whose status is 0 or null and matches each surety master on its auto key to
            ' obtain the guarantor's customer number.
            If mDate = mWorkingDate Then
                SqlStr = "select s1.* , c.Resphone1,c.classification, " & _
               " c.Name as name,resaddress1,resaddress2,resaddress3,rescity ,cellphone as Gcellphone,ResPhone1 as GResPhone1,CellNo1 as GCellNo1,CellNo2 as GCellNo2, '" & Microsoft.VisualBasic.Left(CaptionName, 1) & "' RegisterBDT,'" & Append_Name & "' GrntrNameYN,'" & Append_AddressYN & "' GrntrAddrYN " & _
              " from (select st.acno,scm.custno,scm.MemberCode as sMemberNo from " & _
               " suretymaster scm,suretyaccount st," & tmpLoanOD & " l ,AccountMaster am  " & _
               " where l.acno = st.acno and " & GetIsNullForSQL() & "(st.status,0) = 0 " & _
               " and scm.auto=st.suretycode  and am.acno = l.acno "
            Else
                SqlStr = "select s1.* , c.Resphone1,c.classification, " & _
               " c.Name as name,resaddress1,resaddress2,resaddress3,rescity ,cellphone as Gcellphone,ResPhone1 as GResPhone1,CellNo1 as GCellNo1,CellNo2 as GCellNo2, '" & Microsoft.VisualBasic.Left(CaptionName, 1) & "' RegisterBDT,'" & Append_Name & "' GrntrNameYN,'" & Append_AddressYN & "' GrntrAddrYN " & _
              " from (select st.acno,scm.custno,scm.MemberCode as sMemberNo from " & _
               " suretymaster scm,suretyaccount st," & tmpOD & " l ,AccountMaster am  " & _
               " where l.acno = st.acno and " & GetIsNullForSQL() & "(st.status,0) = 0 " & _
               " and scm.auto=st.suretycode  and am.acno = l.acno "
            End If
            ' Unlike the main query, this filter does not clamp negative counts to 0 before the
            ' range test. The NPA filter below matches the main query.
            If pFODInst >= 0 And pTODInst > 0 Then
                SqlStr = SqlStr & " and l.overdueinstall between " & pFODInst & " and " & pTODInst
            End If
            If PNpa = 1 Then
                SqlStr = SqlStr & " and " & GetIsNullForSQL() & "(am.NPACode,0) <= 1"
            End If
            ' The surety rows are joined back to customer to supply each guarantor's name, address
            ' lines and phone numbers, renamed with a G prefix.
            SqlStr = SqlStr & " ) s1 , customer c" & _
                   " where c.code=s1.custno "
            TrnTable = OpenDataTable(SqlStr, "", True)
            ' The extended layout wins over the summary flag. The summary layout is used when
            ' msummary is 1, and the detailed layout otherwise.
            If blnIsforGB Then
                RepId = 13486
            Else
                If msummary = 1 Then
                    RepId = 10297
                Else
                    RepId = 113
                End If
            End If
            ' If the layout cannot be loaded, control falls past the If to the end of the
            ' function, which returns Nothing with blnData unchanged.
            If m_Report.GetReport(RepId, Enums.EnumClass.RptFileTypeEnum.rpt, True) Then
                ' An empty main table means no report at all, even when guarantor rows were found.
                ' Finally still cleans up.
                If tmpTable.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If
                With m_Report.m_Report
                    ' The main rows bind to the report's first table. Column names from whichever
                    ' query ran must therefore match the layout's fields.
                    .Database.Tables.Item(0).SetDataSource(tmpTable)
                    Try
                        ' The recovered-interest label shows only when recovery was requested and
                        ' the layout is not the summary. Errors, such as a layout without that
                        ' label, are swallowed.
                        If mWithRecovery = True And RepId <> 10297 Then
                            m_Report.m_Report.ReportDefinition.ReportObjects.Item("lblInterestRec").ObjectFormat.EnableSuppress = False
                        Else
                            If RepId <> 10297 Then
                                m_Report.m_Report.ReportDefinition.ReportObjects.Item("lblInterestRec").ObjectFormat.EnableSuppress = True
                            End If

                        End If
                    Catch ex As Exception

                    End Try
                    Try
                        ' The summary layout addresses its header section by index, while the
                        ' others use named areas. All assignments share one Try, so a failure on
                        ' one skips the rest, including the subreport binding.
                        If RepId = 10297 Then
                            CType(.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects.Item("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects.Item("ReportHeading"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan OverDue Summary Report"
                            CType(.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " + UserID + "/" & TerminalId
                        Else
                            CType(.ReportDefinition.Areas.Item("Area2").Sections.Item(0).ReportObjects.Item("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The title comes from a resource message filled with the account-type
                            ' text, the caption and mDate formatted day/month/year.
                            CType(.ReportDefinition.Areas.Item("Area2").Sections.Item(0).ReportObjects.Item("ReportHeading"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblLoanOverDueTitle", Lntype, CaptionName, mDate.ToString("dd/MM/yyyy"))
                            CType(.ReportDefinition.Areas.Item("Area4").Sections.Item(0).ReportObjects.Item("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Date.Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(.ReportDefinition.Areas.Item("Area2").Sections.Item(0).ReportObjects.Item("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " + UserID + "/" & TerminalId

                            ' Only the non-extended detail layout receives the guarantor table,
                            ' through the subreport named here.
                            If blnIsforGB <> True Then
                                .Subreports.Item("LoanOverDueSubRep.rpt").Database.Tables.Item(0).SetDataSource(TrnTable)
                            End If

                        End If

                    Catch ex As Exception
                    End Try

                End With
                ' Reaching here means the layout loaded and had data. The caller receives the live
                ' report object, and blnData tells it content exists.
                blnData = True
                Return m_Report.m_Report
            End If
        Catch ex As Exception
            ' Any failure is wrapped with the method and module names and rethrown. Finally still
            ' runs first, so temporary tables are removed even on error.
            Throw LANVOVEXError(ex, cModName, g_modName, True)
        Finally
            ' Removes the history snapshot whenever one was named, on either database. On the live
            ' path tmpOD is still empty, so this is skipped.
            If tmpOD.Trim.Length <> 0 Then
                DropTableExist(tmpOD, True)
            End If
            ' Oracle's tmpLoanOD is a real table and must be dropped. On SQL Server the connection
            ' is closed instead, and the session's # tables are not dropped here.
            If Not (DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer) Then
                DropTableExist(tmpLoanOD, True)
            Else
                cnClose()
            End If
        End Try
    End Function

End Class
