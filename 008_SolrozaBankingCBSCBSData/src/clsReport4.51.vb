' Adds three report builders to clsReport4. Each one loads a Crystal Reports template by id
' through clsCallReport.GetReport and picks SQL text for Oracle or for the other dialect by
' DBType. It fills a DataTable through OpenDataTable, writes header text objects found by name in
' the template, binds the data and returns the ReportDocument. The ByRef blnData tells the caller
' whether any rows were found. Any failure is rethrown through LANVOVEXError, tagged with the
' method name and g_modName.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Data
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsReport4
    Inherits clsCommon

    '************************************************************************************************
    '           PROGRAM FOR GENERATE BUSINESS REPORT - 4

    Public Function GetRepOutStandingIndi(ByRef blnData As Boolean, ByVal mUplaodDate As Date, ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' When GetReport returns False, sqls is never assigned, so the log call after the If block
        ' receives Nothing.
        Dim sqls As String
        Dim dt As New DataTable
        Dim Rpt As New clsCallReport
        Try
            Dim langid As String = ""
            ' The UI culture name, such as "en-US", chooses the language of the descriptions that
            ' GetSubQueryForLang joins in the Oracle text. The other branch compares against
            ' 'EN-US' directly and does not use this value.
            Dim newci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            langid = newci.TextInfo.CultureName
            ' When the template does not load, no query runs and dt stays the empty table created
            ' above. The row check below then returns Nothing with blnData False.
            If Rpt.GetReport(10143, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                ' The branches differ in dialect only. Oracle takes the latest row by wrapping an
                ' ordered inline view in Rownum <=1 and uses nvl. The other text uses top 1 and
                ' isnull.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Each LoanRepaymentsSchedule subquery looks only at instalments dated
                    ' pStDate..pEndDate and keeps the row with the highest SerialNo. So
                    ' LastPayMentAmt, DelayDay and LastPayDate all describe the same latest
                    ' instalment. DelayDay counts the days from the instalment date to the payment
                    ' date, or to mworkingdate when unpaid. An instalment on the 10th paid on the
                    ' 15th gives 5. If it is unpaid and the working date is the 20th, it gives 10.
                    ' LoanTypeCode carries SecurityNature text and SecurityCode carries
                    ' LimitNature text.
                    sqls = "select distinct a.Acno,a.CustomerNumber,l.LimitNature as LoanCode,l.SecurityCode as SecloanCode, " & _
                       "securitynature.descr as LoanTypeCode, " & _
                       " LimitNature.descr as SecurityCode, " & _
                       "l.Amount as SanctionAmount, " & _
                       "nvl(ac.TwentyPoint,0) as OwnerShip, " & _
                       "nvl((Select * from (select DisbAmount " & _
                       " from DisbursementSchedule " & _
                       " where Acno=a.Acno and authorised = 1 " & _
                       "order by DisbNo desc ) where Rownum <=1),0) as " & _
                       "DisAmount, " & _
                       "a.OpeningDate as  DisbDate, " & _
                       "(Select * From " & _
                        "(select creditAmount from LoanRepaymentsSchedule  where Acno=a.acno " & _
                        " and InstalmentDate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & _
                        GetDateStringForSQL(pEndDate, False) & _
                        "' order by SerialNo desc ) a where Rownum <=1" & _
                        ")  as LastPayMentAmt , " & _
                        "(Select * From (select nvl(PaymentDate,'" & mworkingdate.ToString(SQLDATEFORMAT(False)) & _
                        "') - InstalmentDate from  LoanRepaymentsSchedule  where " & _
                        " Acno=a.acno and InstalmentDate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & _
                        GetDateStringForSQL(pEndDate, False) & _
                        "' order by SerialNo desc )a where Rownum <=1) as DelayDay , " & _
                        "(Select * From (select PaymentDate  from LoanRepaymentsSchedule where Acno=a.acno " & _
                        " and InstalmentDate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & _
                         GetDateStringForSQL(pEndDate, False) & "' order by SerialNo desc )" & _
                        "a where Rownum <=1) as LastPayDate ," & _
                        "nvl((select closingbalance " & _
                         " from balances b where b.acno=a.acno and b.trndate = '" & _
                         GetDateStringForSQL(pEndDate, False) & _
                         "'), nvl((Select * From " & _
                         "(select  openingbalance " & _
                         "from balances b where b.trndate > '" & GetDateStringForSQL(pEndDate, False) & "' and b.acno = a.acno " & _
                         "order by b.trndate)  a where Rownum <=1),nvl(a.openingbalance,0))) " & _
                        "as TotOutStandingAmt " & _
                        "from Accounts a, limitaccount l " & _
                        "Left Outer Join " & GetSubQueryForLang("SecurityNature", langid) & " on  SecurityNature.Code = l.securityCode " & _
                        "Left Outer Join " & GetSubQueryForLang("LimitNature", langid) & " on LimitNature.Code = l.Limitnature" & _
                        " ,accountcodes ac  " & _
                        "where a.Acno between " & CStr(pFAcno) & " and " & CStr(pTAcno) & _
                        " and l.acno=a.acno and Ac.acno=a.Acno" & _
                        " and nvl(a.status,0)<>9  " & _
                        "order by a.acno "
                Else
                    ' This text yields the same columns as the Oracle text, using alias= syntax.
                    ' In both branches TotOutStandingAmt is the closing balance on pEndDate.
                    ' Without a balances row on that date it takes the opening balance of the
                    ' earliest later row, then the account's opening balance, then 0. For example,
                    ' with no row on the 31st and rows on the 2nd (opening 500) and the 5th, it is
                    ' 500. DisAmount is the authorised disbursement with the highest DisbNo, or 0.
                    ' Accounts with status 9 are left out.
                    sqls = "select distinct a.Acno,a.CustomerNumber,l.LimitNature as LoanCode,l.SecurityCode as SecloanCode, " & _
                          " LoanTypeCode= " & _
                          "( select descr from securitynature where code = l.SecurityCode " & _
                          " and UPPER(langid) ='EN-US'), " & _
                          " SecurityCode = " & _
                          "( select descr from limitnature where code = l.LimitNature  " & _
                          " and UPPER(langid) ='EN-US'), " & _
                          " l.Amount as SanctionAmount, " & _
                          " isnull(ac.TwentyPoint,0) as OwnerShip, " & _
                          " DisAmount= isnull(" & _
                          "( select top 1 DisbAmount from DisbursementSchedule " & _
                          " where Acno=a.Acno and authorised = 1 order by DisbNo desc ),0), " & _
                          "a.OpeningDate as DisbDate  , " & _
                          "LastPayMentAmt = " & _
                          "(select top 1 creditAmount from LoanRepaymentsSchedule " & _
                          " where  Acno=a.acno  and InstalmentDate between '" & _
                                          pStDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                          "and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & _
                          "' order by SerialNo desc )  ," & _
                      "DelayDay = (select top 1 DATEDIFF(dd , InstalmentDate, isnull(PaymentDate,'" & _
                      mworkingdate.ToString(SQLDATEFORMAT(False)) & "' )) from LoanRepaymentsSchedule " & _
                      " where  Acno=a.acno  and InstalmentDate between '" & _
                                          pStDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                          "and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & _
                      "' order by SerialNo desc )  , " & _
                      "LastPayDate =(select top 1 PaymentDate from LoanRepaymentsSchedule " & _
                      " where  Acno=a.acno  and InstalmentDate between '" & _
                                          pStDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                         "and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & _
                      "' order by SerialNo desc )  ," & _
                      "isnull((select top 1 closingbalance from balances b where b.acno=a.acno " & _
                      " and b.trndate='" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'), isnull((select top 1 openingbalance   " & _
                      " from balances b where b.trndate > '" & _
                      pEndDate.ToString(SQLDATEFORMAT(False)) & "' and b.acno = a.acno " & _
                      " order by b.trndate),isnull(a.openingbalance,0))) as TotOutStandingAmt " & _
                      " from Accounts a, limitaccount l,accountcodes ac  " & _
                      "where a.Acno between " & CStr(pFAcno) & " and " & _
                      CStr(pTAcno) & " and " & _
                      " l.acno=a.acno  and Ac.acno=a.Acno " & _
                      " and isnull(a.status,0)<>9  " & _
                      "order by a.acno "
                End If
                ' The rows returned replace the empty table. Several limitaccount rows with
                ' different limit or security values give the account one output row each, despite
                ' distinct.
                dt = OpenDataTable(sqls, "", True)
            End If
            ' The query text is logged whether or not any rows came back.
            AddToLog("GetRepOutStandingIndi", sqls)
            ' An empty result gives Nothing instead of an empty report, so callers must test
            ' blnData before using the return value.
            If dt.Rows.Count = 0 Then
                blnData = False
                GetRepOutStandingIndi = Nothing
                Exit Function
            Else

                ' Report objects are found by name in the template. Renaming one in the template
                ' throws here, and that error is passed on through LANVOVEXError.
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"),  _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Outstanding Report Of Individual,Firm Or Company "
                ' The shared header string gStrRepHeader fills the bank-name field.
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"),  _
                      CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' These two objects are looked up across the whole report definition, not inside
                ' PageHeaderArea1, so they may sit in any section of the template.
                CType(Rpt.m_Report.ReportDefinition.ReportObjects("txtuserid"),  _
                      CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                ' The upload date prints in day, month, year order. "/" in a .NET custom format
                ' becomes the current culture's date separator.
                CType(Rpt.m_Report.ReportDefinition.ReportObjects("UploadDate"),  _
                     CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUplaodDate.ToString("dd/MM/yyyy")
                ' The data is bound after the texts are set, and the returned document carries
                ' both.
                Rpt.m_Report.Database.Tables(0).SetDataSource(dt)
                blnData = True
                GetRepOutStandingIndi = Rpt.m_Report
                Exit Function
            End If
        Catch ex As Exception
            ' Any exception is rethrown wrapped, including a failed template lookup, a failed
            ' query or a missing object.
            Throw LANVOVEXError(ex, "GetRepOutStandingIndi  ", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a loan repayment statement from two datasets. The first has one row per loan account
    ''' in mFromAcno..mToAcno, with customer, terms, rates, limit and guarantor. The second holds
    ''' every repayment schedule row for that range, for the subreport. Unlike the other two
    ''' methods, a template that fails to load leaves blnData unchanged and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetNRBLoanRepayStat(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, _
                                        ByVal mworkingdate As Date, _
                                        ByVal mbranchcode As Short, _
                                        ByVal userid As String, _
                                        ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt, dtRepaySchedule As New DataTable
        Dim sqls As String
        Dim Rpt As New clsCallReport
        Try
            Dim langid As String = ""
            Dim newci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            langid = newci.TextInfo.CultureName
            ' Everything, including setting blnData, happens only inside this If. The Catch has no
            ' path that sets blnData.
            If Rpt.GetReport(10146, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                ' In the Oracle text the guarantor comes from a left outer join that keeps, per
                ' account, the suretyaccount row with the lowest suretycode. Accounts without a
                ' surety still appear, with a null guarantor. TwentyPoint text is joined in the
                ' current culture's language, and Limit falls back to 0 through nvl.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Address joins the non-empty parts with commas. For example, "12 Main St", an
                    ' empty second line, "Ward 4" and "Town" give "12 Main St,Ward 4,Town".
                    ' InstFreq maps 30, 60, 90, 180 and 1 to names, and any other value, such as
                    ' 365 or 7, shows as Yearly. DrInterest and PenalInterest read Rate1 from
                    ' intratemaster rows of ratetype 2 and 3. Rownum = 1 takes whichever row comes
                    ' first, with no ordering.
                    sqls = " Select A.Acno, A.Name as AccountName " & _
                            ", C.Name as CustomerName, at.accountname as AcTypeName " & _
                            ", CustomerRemarks,  (Select Sum(DisbAmount) from disbursementschedule where Acno = A.Acno) as Disbursement" & _
                            ", (select RegionDate  from regiondatemst where EnglishDate = OpenDate) as BCOpenDate" & _
                            ", (select RegionDate from regiondatemst where  EnglishDate = LoanMaturityDate) as BCLoanMaturityDate" & _
                            ", ResAddress1 || (case when ResAddress2 <> '' then ',' ||  ResAddress2 " & _
                            "else '' end) || (case when ResAddress3 <> '' then ',' || ResAddress3 else  ''  end)" & _
                            " || (case when ResCity <> '' then ',' || ResCity else ''  end) as Address, ResPhone1 as TelNo" & _
                            ", OpenDate, LoanMaturityDate, Principle " & _
                            ", (Case when InstFrequency = 30 then  'Months' when InstFrequency = 60 then " & _
                            "'Bi-Months' when InstFrequency = 90 then 'Quarterly' when InstFrequency = 180  " & _
                            "then 'Half-Yearly' when InstFrequency = 1 then 'Daily' else 'Yearly' end) as InstFreq" & _
                            ", (Select Rate1 from  intratemaster where Acno = A.Acno and ratetype= 2 and rowNum = 1 ) as DrInterest" & _
                            ", (Select Rate1 from intratemaster where Acno = " & _
                            " A.Acno and ratetype= 3 and RowNum = 1  ) as PenalInterest" & _
                            ", NumberOfInst, Case when InstallmentType = 1 then 'Normal' else " & _
                            " 'EMI Installments' end as InstType, GracePeriod, L.ServiceChgPer " & _
                            ", (Select  Descr from Authority where code=acs.Authority and rownum = 1) as ReferenceFrom " & _
                            ", (Select  Descr From LimitNature where Code = (Select  LimitNature From  " & _
                            "LimitAccount where Acno = a.acno and RowNum =1 ) and Rownum =1 ) as LimitNature " & _
                            ",  nvl((Select Sum(Amount) From LimitAccount where Acno = A.Acno And Status = 0 ),0) as Limit" & _
                            ", (Select Descr From SecurityNature  " & _
                            "where Code = (Select SecurityCode From LimitAccount where Acno = a.acno and rownum <=1) " & _
                            "and rownum <=1) as Security" & _
                            ",  twentypoint.descr as TwentyPoint" & _
                            ", sur.Name as GurantorName, sur.address as GurantorAddress" & _
                            " from accounts a " & _
                            " Left outer join (Select Acno, Sum(Amount) Amount From LimitAccount where status = 0 " & _
                            "and acno between " & mFromAcno & " and " & mToAcno & _
                            " group by acno) lmt on lmt.acno = a.acno" & _
                            " Left outer join (Select Acno, CustNo, Name, " & _
                            " ResAddress1 || (case when ResAddress2 <> '' then ',' || ResAddress2 else ''  " & _
                            "end) ||  (case when ResAddress3 <> '' then ',' || ResAddress3 else '' end)" & _
                            " || (case when  ResCity <> '' then ',' || ResCity else '' end) as Address" & _
                            " From SuretyMaster m," & _
                            " (Select Acno, Min(suretycode) as suretycode From suretyaccount where acno between " & mFromAcno & " and " & mToAcno & _
                            " group by acno) a, Customer c" & _
                            " where m.auto = a.suretycode and c.code = m.custno)" & _
                            " sur on sur.acno = a.acno ,  Customer C, Accounttype at, LoanDetails L, Accountcodes acs " & _
                            "left outer join " & GetSubQueryForLang("twentypoint", langid) & " on twentypoint.code = acs.twentypoint" & _
                            " where a.customernumber = c.code And a.actype = at.code And a.acno = l.acno And" & _
                            " a.acno = acs.acno And a.acno between " & mFromAcno & " and " & mToAcno & _
                            " order by a.acno"
                Else
                    ' This text gives the same columns through top 1 subqueries. Here the
                    ' guarantor uses an unordered Top 1 suretyCode, not the lowest one. Limit
                    ' stays null, not 0, when there are no status 0 limits, and TwentyPoint text
                    ' is not filtered by language. Both branches inner-join Customer, Accounttype,
                    ' LoanDetails and Accountcodes, so an account missing any of these is left
                    ' out.
                    sqls = "Select A.Acno, A.Name as AccountName " & _
                            ", C.Name as CustomerName, at.accountname as AcTypeName " & _
                            ", CustomerRemarks,  (Select Sum(DisbAmount) from disbursementschedule where Acno = A.Acno) as Disbursement" & _
                            ", (select RegionDate  from regiondatemst where EnglishDate = OpenDate) as BCOpenDate" & _
                            ", (select RegionDate from regiondatemst where  EnglishDate = LoanMaturityDate) as BCLoanMaturityDate" & _
                            ", ResAddress1 + (case when ResAddress2 <> '' then ',' +  ResAddress2 " & _
                            "else '' end) + (case when ResAddress3 <> '' then ',' + ResAddress3 else '' end)" & _
                            " + (case when  ResCity <> '' then ',' + ResCity else '' end) as Address, ResPhone1 as TelNo" & _
                            ", OpenDate, LoanMaturityDate, Principle " & _
                            ",  (Case when InstFrequency = 30 then 'Months' when InstFrequency = 60 then " & _
                            "'Bi-Months' when InstFrequency = 90 then  'Quarterly' when InstFrequency = 180 " & _
                            "then 'Half-Yearly' when InstFrequency = 1 then 'Daily' else 'Yearly' end) as InstFreq" & _
                            ",  (Select top 1 Rate1 from intratemaster where Acno = A.Acno and ratetype= 2) as DrInterest" & _
                            ", (Select top 1 Rate1 from intratemaster  where Acno = A.Acno and ratetype= 3) as PenalInterest" & _
                            ", NumberOfInst, Case when InstallmentType = 1 then 'Normal' else  " & _
                            "'EMI Installments' end as InstType, GracePeriod, L.ServiceChgPer, (Select top 1 Descr from Authority where code=acs.Authority) as ReferenceFrom" & _
                            ", (Select Top 1 Descr From LimitNature where Code = (Select Top 1 LimitNature From  LimitAccount where Acno = a.acno)) as LimitNature" & _
                            ",  (Select Sum(Amount) From LimitAccount where Acno = A.Acno And  Status = 0 ) as Limit" & _
                            ", (Select Top 1 Descr From SecurityNature where Code = (Select Top 1 SecurityCode From  LimitAccount where Acno = a.acno)) as Security" & _
                            ", (Select Top 1 Descr From twentypoint where Code = acs.twentypoint)  as TwentyPoint" & _
                            ", GurantorName = (Select Name From Customer where Code = (select custno from suretymaster where auto = (Select Top 1 suretyCode From SuretyAccount  where Acno = A.Acno)))" & _
                            ", (Select ResAddress1 + (case when ResAddress2 <> '' then ',' + ResAddress2 else '' end) + " & _
                            " (case when ResAddress3 <> '' then ',' + ResAddress3 else '' end) + (case when ResCity <> '' then ',' + ResCity  else '' end)" & _
                            " From Customer where Code = (select custno from suretymaster where auto = (Select top 1 suretyCode From SuretyAccount where Acno = A.Acno))) as GurantorAddress " & _
                            " from accounts a,  Customer C, Accounttype at, LoanDetails L, Accountcodes acs where a.customernumber = c.code" & _
                            " And a.actype =  at.code And a.acno = l.acno And a.acno = acs.acno And a.acno between " & mFromAcno & _
                            " and " & mToAcno & " order by a.acno"
                End If
                ' An empty main result ends the method before the schedule query runs.
                dt = OpenDataTable(sqls, dt, "", True)
                If dt.Rows.Count <= 0 Then
                    blnData = False
                    GetNRBLoanRepayStat = Nothing
                    Exit Function
                End If

                ' The schedule rows for the whole account range go into one table, ordered only by
                ' Acno, with no status filter. BCInstalmentDate is null when regiondatemst has no
                ' row for that InstalmentDate.
                sqls = "Select Acno, SerialNo, InstalmentDate" & _
                        ",  (select RegionDate from regiondatemst where EnglishDate = InstalmentDate) as BCInstalmentDate" & _
                        ",  Amount, BalancePrincipal, PrincipleBreakUp, Interest" & _
                        " from loanrepaymentsschedule  " & _
                        " where Acno between " & mFromAcno & " And " & mToAcno & _
                        " Order By Acno"
                dtRepaySchedule = OpenDataTable(sqls, dtRepaySchedule, "", True)
                ' The main table and the subreport table are bound separately. The subreport is
                ' found by the name "rptLoanRepaySchedule", so renaming it in the template makes
                ' this line throw.
                Rpt.m_Report.Database.Tables(0).SetDataSource(dt)
                Rpt.m_Report.Subreports("rptLoanRepaySchedule").Database.Tables(0).SetDataSource(dtRepaySchedule)
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"),  _
                                  CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Repayment Statement"
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"),  _
                        CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                blnData = True
                ' Unlike the other two methods, this one makes no AddToLog call, so its queries
                ' are not recorded.
                GetNRBLoanRepayStat = Rpt.m_Report
            End If
        Catch ex As Exception
            ' The wrapped error carries the method name. A failure in either query or in any name
            ' lookup ends here.
            Throw LANVOVEXError(ex, "GetNRBLoanRepayStat", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds agent-wise deposit reports, and reportFor picks both the template and the query. A
    ''' value of 3 lists one day's credits and debits on deposit accounts per agent. Any other value
    ''' lists deposits with their balance as of fromDate, and 1 further keeps only deposits opened
    ''' on fromDate. For reportFor 1, a showLien of 0 hides the second group level.
    ''' </summary>
    Public Function GetDailyAgentWiseBal(ByRef blnData As Boolean, _
                                          ByVal strTitle As String, _
                                          ByVal FAgent As Integer, _
                                         ByVal TAgent As Integer, _
                                         ByVal pFAcno As Double, _
                                         ByVal pTAcno As Double, _
                                         ByVal pFAcType As Integer, _
                                         ByVal pTAcType As Integer, _
                                        ByVal mworkingdate As Date, _
                                        ByVal mbranchcode As Short, _
                                        ByVal userid As String, _
                                        ByVal terminalid As Integer, _
                                        Optional ByVal reportFor As Short = 1, _
                                        Optional ByVal showLien As Short = 0, _
                                        Optional ByVal fromDate As Date = Nothing, _
                                        Optional ByVal toDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' The query is assembled piece by piece because its filters depend on reportFor and on the
        ' optional dates.
        Dim sqls As New StringBuilder
        Dim dt As New DataTable
        Dim Intload As Integer
        Dim Rpt As New clsCallReport
        Try
            ' The template id follows reportFor: 2 gives 13391, 3 gives 13393, and any other
            ' value, including the default 1, gives 10148.
            If reportFor = 2 Then
                Intload = 13391
            ElseIf reportFor = 3 Then
                Intload = 13393
            Else
                Intload = 10148
            End If
            If Rpt.GetReport(Intload, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                If reportFor = 3 Then
                    Dim tableName As String = ""

                    ' Transactions on the working date are read from dailytransactions. Any other
                    ' fromDate reads the table name GetTrnMonthTableName returns for it. An
                    ' omitted fromDate is Date.MinValue, which differs from the working date and
                    ' so goes to that lookup.
                    tableName = "dailytransactions"
                    If Not fromDate = mworkingdate Then
                        tableName = GetTrnMonthTableName(fromDate, True)
                    End If

                    sqls.Append(" select da.code as AgentCode,da.AgentName as agentname , ")
                    ' A crdr below 4 fills crAmount and a crdr above 4 fills drAmount, leaving the
                    ' other column null. A crdr of exactly 4 fills neither.
                    sqls.Append(" dm.acno,a.name,case when d.crdr  < 4 then d.amount end crAmount, ")
                    sqls.Append(" case when d.crdr  > 4 then d.amount end drAmount,d.particulars,d.trndate ")
                    ' The scheme, date and account-range conditions sit in the ON clause of an
                    ' inner join, so they filter rows just as a WHERE clause would.
                    sqls.Append(" from depositmaster dm inner join " & tableName & " d " & _
                                "on dm.scheme=108 and d.trndate='" & GetDateStringForSQL(fromDate, False) & _
                                "' and dm.acno Between  " & CStr(pFAcno) & "  And  " & CStr(pTAcno) & "  ")
                    ' A null status is kept explicitly, since a plain <> 9 test would drop null
                    ' rows.
                    sqls.Append(" and dm.acno = d.acno and (dm.status is null or dm.status <> 9) ")
                    ' Only agents of mbranchcode within FAgent..TAgent qualify, so deposits of
                    ' other branches' agents drop out.
                    sqls.Append(" inner join dailyAgent da on dm.Agent = da.Code and da.branchcode=" & mbranchcode & " and da.code between " & FAgent & " and  " & TAgent)
                    ' Only Accounts rows with authorised = 0 are listed, the same condition the
                    ' other query uses.
                    sqls.Append(" inner join Accounts a on dm.acno = a.acno and a.authorised=0 and (a.status is null or a.status <> 9) ")
                    sqls.Append(" Order By da.code,a.acno ")
                Else

                    sqls.Append(" Select da.code as AgentCode,da.AgentName as Agentname,da.Accountcode, ")
                    sqls.Append(" b.AlphaCode Type,a.acno as acn,c.Name,'' as Sign, ")
                    sqls.Append(" A.DepositDate as DepDate,A.DepositAmount as DepAmt,A.PeriodMonth as Mon,A.MaturityDate as MatDate ")
                    sqls.Append(" ," & GetIsNullForSQL() & "(lien,0) lien,interestamount, ")
                    ' AccountBalance is the balance as of fromDate. It is the closing balance on
                    ' that day, or else the opening balance on the next later balances date for
                    ' the same account and branch, or else the Accounts opening balance. For
                    ' example, if fromDate is the 10th and the next rows fall on the 12th with an
                    ' opening balance of 2,000, the result is 2,000.
                    sqls.Append(" " & GetIsNullForSQL() & "((Select ClosingBalance From Balances Where TrnDate = '" & GetDateStringForSQL(fromDate, False) & "' And AcNo = C.AcNo), " & GetIsNullForSQL() & "((Select OpeningBalance From Balances b1 Where TrnDate = (Select Min(TrnDate) From Balances b2 Where b1.AcNo = b2.AcNo and b1.BranchCode = b2.BranchCode And TrnDate >'" & GetDateStringForSQL(fromDate, False) & "') And AcNo =C.AcNo),C.OpeningBalance)) As AccountBalance ")
                    sqls.Append(" from DepositMaster A ,Accounttype b ,Accounts c , dailyAgent Da ")
                    sqls.Append(" Where b.code = c.Actype and a.branchcode=da.branchcode and a.Agent=da.code ")
                    sqls.Append(" and a.acno = c.acno And a.Scheme = b.Code  ")
                    ' Status 9 deposits and accounts not authorised = 0 are left out.
                    sqls.Append(" and " & GetIsNullForSQL() & "(a.status,0)<>9 and c.authorised=0  ")
                    sqls.Append(" and A.acno Between  " & CStr(pFAcno) & "  And  " & CStr(pTAcno) & "  and da.code between " & FAgent & " and  " & TAgent & " ")
                    sqls.Append(" and A.branchcode = " & mbranchcode)

                    ' An omitted Date parameter holds Date.MinValue, and IsNothing on a boxed Date
                    ' returns False. So the MinValue tests decide, and the maturity filter applies
                    ' only when both dates are given.
                    If Not IsNothing(fromDate) AndAlso fromDate > Date.MinValue AndAlso Not IsNothing(toDate) AndAlso toDate > Date.MinValue Then
                        sqls.Append(" and A.MaturityDate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                    End If
                    ' reportFor 1 also requires DepositDate to equal fromDate. When both dates are
                    ' given, this combines with the maturity filter.
                    If reportFor = 1 Then
                        sqls.Append(" and A.DepositDate = '" & GetDateStringForSQL(fromDate, False) & "'")
                    End If


                    ' Rows come sorted by agent, account type, account and deposit number.
                    sqls.Append(" Order By da.code,b.code,c.acno,a.depositnumber ")

                End If
                ' The rows returned replace the empty table. If the template did not load, it
                ' stays empty.
                dt = OpenDataTable(sqls.ToString, "", True)
            End If
            ' The logged text is empty when the template did not load, because nothing was
            ' appended.
            AddToLog("GetDailyAgentWiseBal", sqls.ToString)
            ' No rows, including the case of a template that did not load, gives Nothing and
            ' blnData False.
            If dt.Rows.Count = 0 Then
                blnData = False
                GetDailyAgentWiseBal = Nothing
                Exit Function
            End If
            ' These three header objects receive the caller's title, the shared header and the
            ' user/terminal pair, the last without the "User ID :" prefix the outstanding report
            ' uses.
            CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle
            CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            If reportFor = 1 Then
                ' Any exception while suppressing the sections is swallowed, so a template without
                ' GroupHeaderSection2 or GroupFooterSection2 still produces the report. Other
                ' reportFor values never reach this code.
                If showLien = 0 Then
                    Try
                        Rpt.m_Report.ReportDefinition.Sections("GroupHeaderSection2").SectionFormat.EnableSuppress = True
                        Rpt.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                    Catch ex As Exception

                    End Try

                End If
            End If
            ' The data is bound last, after the texts and section settings.
            Rpt.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            GetDailyAgentWiseBal = Rpt.m_Report
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyAgentWiseBal", g_modName, True)
        Finally
            ' The Finally block runs on every exit, including the early returns, and drops the
            ' builder reference.
            sqls = Nothing
        End Try
    End Function

End Class
