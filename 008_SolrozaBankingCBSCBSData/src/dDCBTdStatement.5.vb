' Builds Crystal Reports documents for two registers: accounts with no transactions in a date
' range, and customer loan liabilities listed with their securities. Each function builds one SQL
' string from its arguments and runs it through OpenDataTable. It then loads a template through
' clsCallReport.GetReport, binds the table as the report's first database table, and fills the
' title, branch header, user and selection text objects. Both return Nothing when the query finds
' no rows, and they set the ByRef blnData flag to True only on the path that returns a filled
' report. Errors are wrapped by LANVOVEXError with g_modName and rethrown, so callers see one
' exception shape.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums

Partial Public Class dDCBTdStatement
    Inherits clsCommon


    ''' <summary>
    ''' The type range mFromAcType to mToAcType is used three times: in both transaction subqueries
    ''' and in the outer filter. For example, with 10 and 12, only transactions of types 10 to 12
    ''' count as activity, and only accounts of those types are listed. mStatus is a comma-separated
    ''' list of status codes that goes into the IN clause.
    ''' </summary>
    Public Function GetInoperAcList(ByRef blnData As Boolean, _
          ByVal mFromDate As Date, ByVal mToDate As Date, _
          ByVal mFromAcType As Integer, _
          ByVal mToAcType As Integer, _
          ByVal mStatus As String, _
          ByVal mUserId As String, _
          ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
          ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        '''' To Get list of Inoperative Accounts
        Dim myRep As clsCallReport = New clsCallReport()
        Dim SQL As String = ""
        ' This empty table is replaced by the one OpenDataTable returns, so its own columns never
        ' reach the report.
        Dim dt As New DataTable

        ' Every failure inside this block, including a bad query or a missing report object name,
        ' leaves through the Catch below.
        Try
            ' Every character except digits, commas, whitespace and hyphens is removed before the
            ' status list goes into the IN clause. A Nothing status is treated as an empty string.
            Dim safeStatus As String = System.Text.RegularExpressions.Regex.Replace(If(mStatus, ""), "[^0-9,\s-]", "")
            ' An account is listed only if it has no row in either monthlytransactions or
            ' dailytransactions with a trndate in the range, both ends included. Status 9 is
            ' always left out. Acn is the number within its type, e.g. acno 12000345 with type
            ' code 12 gives 345.
            SQL = "select t.Alphacode,a.Acno-(t.code*1000000) Acn,c.Customernumber,c.Name,C.OpeningDate,a.* ,s.* " & _
                           " from accountmaster a,accounttype t,accountstatus s ,accounts c " & _
                           " Where a.acno=c.acno and c.AcType = t.code And c.Status = s.code   " & _
                           " and a.acno not in (select distinct acno from monthlytransactions  " & _
                           " where trndate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' and actype" & _
                           " between " & mFromAcType & " and " & mToAcType & " )" & _
                           " and a.acno not in (select distinct acno from dailytransactions  " & _
                           " where trndate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' and actype" & _
                           " between " & mFromAcType & " and " & mToAcType & " )" & _
                           " and c.status<>9 " & _
                           " and actype between " & mFromAcType & " and " & mToAcType & " and c.Status in (" & safeStatus & ")"

            ' The dates are quoted as string literals in the SQLDATEFORMAT(False) format, so the
            ' database must accept that format when it compares trndate.
            dt = OpenDataTable(SQL, "", True)
            ' With no rows the caller gets Nothing and blnData is not touched, so callers must
            ' test for Nothing rather than rely on blnData alone.
            If dt.Rows.Count <= 0 Then
                ' The caller gets Nothing both here and when the template fails to load, so
                ' Nothing alone does not say which case happened.
                Return Nothing
            End If


            ' rptBlank is a generic template. Its first table must accept the columns of this
            ' select, including the expanded a.* and s.* columns.
            If myRep.GetReport(ReportId.rptBlank, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then
                ' Binding replaces the template's own data source, so the report shows exactly the
                ' rows filtered above.
                myRep.m_Report.Database.Tables(0).SetDataSource(dt)
                ' The title carries the working date. The transaction date range goes into the
                ' selection text instead.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                ' gStrRepHeader is a shared header string used by both reports in this class.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' User and terminal are joined with " / ". For example, user U1 on terminal 3
                ' prints as "U1 / 3".
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                ' In a custom .NET format the "/" is the current culture's date separator, so the
                ' printed separator follows the machine's culture settings.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")

            Else
                Return Nothing
            End If
            ' blnData is set only here, after the data is bound and the text objects are filled.
            blnData = True
            ' The ReportDocument held by clsCallReport is handed to the caller, who then displays
            ' or exports it.
            Return myRep.m_Report

        Catch ex As Exception
            ' The function name is passed so the wrapped exception identifies where it came from.
            Throw LANVOVEXError(ex, "GetInoperAcList", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' mRptOption selects the layout: 0 is account type wise, 1 is security wise and 2 is customer
    ''' wise. The SQL and the report template both branch on it.
    ''' </summary>
    Public Function getCustomerLiabilityDtl(ByRef blnData As Boolean, ByVal mRptOption As Short, ByVal mStartCustNo As Double, ByVal mEndCustNo As Double, _
                                          ByVal mUserId As String, _
                                             ByVal mTerminalId As Int32, ByVal mBranchId As Integer, _
                                         ByVal mWorkingDate As DateTime) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim myRep As clsCallReport = New clsCallReport()
        Dim blnRes As Boolean
        Dim mReportTitle As String
        Dim Sql As String
        ' Like the first function, this placeholder table is replaced by the query result.
        Dim dt As New DataTable
        Try
            ' In options 0 and 1, OverDue uses net = (DuePrinciple+DueInterest+DueCharges) -
            ' (RecPrinciple+RecInterest+RecCharges). If net > 0 and abs(net) > abs(ClearBalance),
            ' OverDue is ClearBalance. Otherwise, if net > 0 and the balance is nonzero, it is
            ' -net, and in every other case it is 0. For example, due 1500 and received 1000 give
            ' net 500: with ClearBalance -2000 OverDue is -500, and with ClearBalance -300 it is
            ' -300. DueFrom is Firstinstdate when paidinstalment is null or 0. If net > 0 it is
            ' Firstinstdate plus paidinstalment*InstFrequency/30 months, so 4 paid instalments at
            ' frequency 30 give 4 months. Otherwise it is null.
            If mRptOption = 1 Then
                'Security Wise
                Sql = "Select D.Customernumber,D.Name,A.Acno as AcNo,D.AcType,B.AccountName as LoanHead, m.descr as Item," & _
                      "Clearbalance as Loan, Case when abs((L.DuePrinciple + L.DueInterest + L.DueCharges) - (L.RecPrinciple + L.RecInterest + L.RecCharges)) > " & _
                      "abs(ClearBalance) and (L.DuePrinciple + L.DueInterest + L.DueCharges) - (L.RecPrinciple + L.RecInterest + L.RecCharges)>0 then " & _
                      "ClearBalance  when(l.DuePrinciple + l.DueInterest + l.DueCharges) > (l.RecPrinciple + l.RecInterest + l.RecCharges) and ClearBalance <>0 " & _
                      " then -((L.DuePrinciple + L.DueInterest + L.DueCharges) - (L.RecPrinciple + L.RecInterest + L.RecCharges))   else  0 end as  OverDue, " & _
                      " Case when isnull(l.paidinstalment,0) = 0  then l.Firstinstdate when(l.DuePrinciple + l.DueInterest + l.DueCharges) > " & _
                      "(l.RecPrinciple + l.RecInterest + l.RecCharges)   then dateadd(Month,((L.paidinstalment * L.InstFrequency )/ 30 ),L.Firstinstdate)" & _
                      " else  null end As DueFrom " & _
                      " From AccountMaster A,AccountType B,Customer C,LoanDetails L,Accounts D ," & _
                      " (select Distinct b.* from  (select Acno,LimitNumber,itemnature as Descr  from Consumer_Security  " & _
                      " union all select Acno,LimitNumber, itemName as Descr from GoldSecurityview " & _
                      " union all select Acno,LimitNumber, SecDescr as Descr from GovtCertSecurity  " & _
                      " union all select Acno,LimitNumber,Cast(PremisesType as Varchar(50)) as descr  from PremisesSecurity " & _
                      " union all select s.Acno,s.LimitNumber, a.Companyname as Descr  from ShareStockSecurity s,Sharescriptmaster a where s.SerialNumber= a.Auto   "
                ' Land class codes 0 and 1 map to names and anything else becomes 'Others'.
                ' Livestock codes 0 to 6 map to names and any other code gives an empty
                ' description.
                Sql = Sql & " union all select Acno,LimitNumber, VehicleType as Descr from VehicleSecurity  " & _
                            " union all select Acno,LimitNumber, case Cast(LandClass as varchar(50))  when 0 then 'Irrigated' when 1 then 'Non-Irrigated' else 'Others' end  as Descr from AgrLandSecurity  " & _
                            " union all select Acno,LimitNumber, cropname as Descr from AgrCropSecurity  " & _
                            " union all select Acno,LimitNumber,cast(ItemName as varchar(50)) as Descr from AgrFisheriesSecurity  " & _
                            " union all select Acno,LimitNumber,cast(MachName as varchar(50))  as Descr from AgrFarmMachSecurity " & _
                            " union all select Acno,LimitNumber,case cast(SecName as varchar(50))  when 0 then 'Bullocks' when 1 then 'Cows' when 2 then 'Buffalos'" & _
                            " when 3 then 'Goats'  when 4 then  'Sheep'  when 5 then 'Pigs' when 6 then 'Hen' Else '' end as Descr from AgrLiveStockSecurity "
                ' m.acno =* a.acno is the older T-SQL right outer join, so an account with no
                ' security row is still listed with a null Item.
                Sql = Sql & " ) b ) as m  " & _
                        " Where C.Code = D.CustomerNumber and  " & _
                        " B.Code = D.AcType and  " & _
                        " a.acno= d.acno and l.acno = a.acno" & _
                        " And b.basetype = 5  And d.Status <> 9 and a.Clearbalance<>0  and m.acno =* a.acno " & _
                        " and D.Customernumber >= " & mStartCustNo & " and  D.Customernumber <= " & mEndCustNo & "  order by loanhead,a.acno "

            ElseIf mRptOption = 0 Then
                'A/c Type Wise
                Sql = "Select B.loantype,E.Customernumber,E.Name,A.Acno as AcNo,E.AcType, " & _
                               " Case isnull(B.loantype,0) when 0 then 'Normal Loan'" & _
                                 " when 1 then 'Consumer Loan'" & _
                                 " when 2 then 'Gold Loan' " & _
                                 " when 3 then 'Govt. Cert Loan' " & _
                                 " when 4 then 'Premises Loan' " & _
                                 " when 5 then 'Share Loan' " & _
                                 " when 6 then 'Vehicle Loan'  " & _
                                 " when 7 then 'Bond Loan'" & _
                                 " when 8 then 'Post Office Loan'" & _
                                 " when 9 then 'Agriculture Loan' end as LoanHead," & _
                               " m.Descr as Item,ClearBalance as Loan, " & _
                               " case when abs((L.DuePrinciple + L.DueInterest +" & _
                               " L.DueCharges) - (L.RecPrinciple + L.RecInterest +" & _
                               " L.RecCharges)) > abs(ClearBalance)   and (L.DuePrinciple +" & _
                               " L.DueInterest + L.DueCharges) - (L.RecPrinciple +" & _
                               " L.RecInterest + L.RecCharges)>0 then ClearBalance   " & _
                               " when (l.DuePrinciple + l.DueInterest + l.DueCharges) >" & _
                               " (l.RecPrinciple + l.RecInterest + l.RecCharges) And" & _
                               " ClearBalance <> 0    then -((L.DuePrinciple + L.DueInterest" & _
                               " + L.DueCharges) - (L.RecPrinciple + L.RecInterest +" & _
                               " L.RecCharges))  else  0 end as  OverDue, " & _
                               " Case when isnull(l.paidinstalment,0) = 0  then l.Firstinstdate" & _
                               " when(l.DuePrinciple + l.DueInterest + l.DueCharges) >" & _
                               " (l.RecPrinciple + l.RecInterest + l.RecCharges) " & _
                               " then dateadd(Month,((L.paidinstalment * L.InstFrequency)/ 30 )," & _
                               "L.Firstinstdate) " & _
                               " else  null end As DueFrom  " & _
                               " From AccountMaster A,AccountType B,Customer C,LoanDetails L,Accounts E, " & _
                               "(select Distinct b.* from  " & _
                               " (select Acno,Limitnumber,itemnature as Descr  from Consumer_Security  " & _
                               " union all select Acno,Limitnumber, ItemName as Descr from GoldSecurityview  " & _
                               " union all select Acno,Limitnumber, SecDescr as Descr from GovtCertSecurity  " & _
                               " union all select Acno,Limitnumber, Cast(PremisesType as Varchar(50)) as Descr from PremisesSecurity   " & _
                               " union all select Acno,Limitnumber, a.Companyname as Descr  from ShareStockSecurity s,Sharescriptmaster a " & _
                               " where s.SerialNumber= a.Auto " & _
                               " union all select Acno,Limitnumber, Vehicletype as Descr from VehicleSecurity "
                ' Each union branch yields the same three columns (Acno, Limitnumber, Descr), and
                ' the outer Distinct drops rows repeated across security tables. An account with
                ' several different securities still appears once per security. In this option,
                ' LoanHead comes from AccountType.loantype through the case above. A null loantype
                ' is treated as 0, and a value outside 0 to 9 gives a null LoanHead.
                Sql = Sql & "union all select Acno,Limitnumber, case  Cast(LandClass as varchar(50))" & _
                            " when 0 then 'Irrigated' when 1 then 'Non-Irrigated' else 'Others' end  as Descr from AgrLandSecurity  " & _
                            " union all select Acno,Limitnumber, cropname as Descr from AgrCropSecurity  " & _
                            " union all select Acno,Limitnumber, cast(ItemName as varchar(50))  as Descr from AgrFisheriesSecurity " & _
                            " union all select Acno,Limitnumber, cast(MachName as varchar(50)) as Descr from AgrFarmMachSecurity " & _
                            " union all select Acno,Limitnumber,  case cast(SecName as varchar(50)) when 0 then 'Bullocks' when 1 then 'Cows' " & _
                            " when 2 then 'Buffalos' when 3 then 'Goats' when 4 then  'Sheep'  when 5 then 'Pigs' when 6 then 'Hen'" & _
                            " else '' end as Descr from AgrLiveStockSecurity "
                ' The customer range is inclusive at both ends. basetype = 5 on AccountType limits
                ' rows to that class of account types, and the rows are ordered by loan head and
                ' then by account.
                Sql = Sql & " ) b ) as m  Where(C.Code = E.Customernumber And b.Code = E.AcType And l.AcNo = a.AcNo And A.Acno = E.Acno) " & _
                            " And b.basetype = 5 And E.Status <> 9 and a.ClearBalance<>0   and m.acno =* a.acno   and" & _
                            " E.Customernumber >= " & mStartCustNo & " and  E.Customernumber <= " & mEndCustNo & " order by loanhead,a.acno"
            ElseIf mRptOption = 2 Then

                'Customer Wise 
                Sql = "Select D.Customernumber,d.Name,A.Acno  as AcNo,D.AcType," & _
                          "B.AccountName as LoanHead,m.descr as Item,ClearBalance as Balance,ClearBalance as DP, " & _
                          " Case when isnull(l.paidinstalment,0) = 0  then l.Firstinstdate when(l.DuePrinciple + " & _
                          "l.DueInterest + l.DueCharges) > (l.RecPrinciple + l.RecInterest + l.RecCharges)  then " & _
                          "dateadd(Month,((L.paidinstalment * L.InstFrequency)/ 30 ),L.Firstinstdate)  else  null end As DueFrom" & _
                          " ,D.openingdate,a.ClearBalance as recover,D.operator,D.supervisor,a.acno as ACCNo " & _
                          " From AccountMaster A,AccountType B,Customer C,LoanDetails L"
                ' Option 2 has no OverDue column. Balance, DP and recover all carry ClearBalance,
                ' and the select adds opening date, operator, supervisor and a second account
                ' column (ACCNo) for the customer-wise template.
                Sql = Sql & ", Accounts D, " & _
                                        "(select Distinct b.* from   (select Acno,LimitNumber,itemnature as Descr  from Consumer_Security   " & _
                                        "union all select Acno,LimitNumber, itemName as Descr from GoldSecurityview  " & _
                                        "union all select Acno,LimitNumber, SecDescr as Descr from GovtCertSecurity   " & _
                                        "union all select Acno,LimitNumber,Cast(PremisesType as Varchar(50)) as descr  from PremisesSecurity  " & _
                                        "union all select s.Acno,s.LimitNumber, a.Companyname as Descr  from ShareStockSecurity s,Sharescriptmaster a where s.SerialNumber= a.Auto  " & _
                                         "union all select Acno,LimitNumber, VehicleType as Descr from VehicleSecurity   "

                ' This security list is the same in all three options, so a change to one list
                ' should be made in the other two to keep Item descriptions consistent across
                ' layouts.
                Sql = Sql & " union all select Acno,LimitNumber, case Cast(LandClass as varchar(50))  when 0 then 'Irrigated' " & _
                             "when 1 then 'Non-Irrigated' else 'Others' end  as Descr from AgrLandSecurity   " & _
                             "union all select Acno,LimitNumber, cropname as Descr from AgrCropSecurity  " & _
                             "union all select Acno,LimitNumber,cast(ItemName as varchar(50)) as Descr from AgrFisheriesSecurity  " & _
                             "union all select Acno,LimitNumber,cast(MachName as varchar(50))  as Descr from AgrFarmMachSecurity " & _
                             " union all select Acno,LimitNumber,case cast(SecName as varchar(50))  when 0 then 'Bullocks' when 1 then 'Cows' " & _
                 " when 2 then 'Buffalos' when 3 then 'Goats' " & _
                 " when 4 then  'Sheep'  when 5 then 'Pigs'" & _
                 " when 6 then 'Hen' Else '' end as Descr from AgrLiveStockSecurity  "
                ' The joins to LoanDetails, Customer and AccountType are inner joins, so a loan
                ' account without a LoanDetails row or a matching customer is left out. The
                ' customer range is inclusive at both ends. For example, 100 to 100 lists only
                ' customer 100's loans.
                Sql = Sql & " ) b ) as m  Where C.Code = D.Customernumber and   B.Code = D.AcType and      " & _
                            "a.acno= d.acno and  l.acno = a.acno " & _
                            "And b.basetype = 5 And D.Status <> 9 And a.ClearBalance <> 0  and m.acno =*  a.acno " & _
                " and " & _
                            " D.Customernumber >= " & mStartCustNo & "    and  D.Customernumber <=" & mEndCustNo & " order by loanhead,a.acno "
            End If
            ' All three options run through the same call, so the column set of the chosen select
            ' is what the template receives.
            dt = OpenDataTable(Sql, "", True)
            ' An empty result returns Nothing and leaves blnData unchanged, the same as the
            ' inactive account list.
            If dt.Rows.Count <= 0 Then
                ' As with the first function, a caller cannot tell from blnData alone whether a
                ' report came back.
                Return Nothing
            End If

            ' Options 0 and 1 share a title but use different templates. Each template must accept
            ' the column set built for its option.
            If mRptOption = 0 Then
                ' Account type wise layout.
                blnRes = myRep.GetReport(ReportId.CustomerLiabilityRegister, EnumClass.RptFileTypeEnum.CrystalReport, True)
                mReportTitle = "Total Liability Register"
            ElseIf mRptOption = 1 Then
                ' Security wise layout, which shares the title text of option 0.
                blnRes = myRep.GetReport(ReportId.CustomerTotLiabilitySec, EnumClass.RptFileTypeEnum.CrystalReport, True)
                mReportTitle = "Total Liability Register"
            ElseIf mRptOption = 2 Then
                ' Customer wise layout, titled as details rather than register.
                blnRes = myRep.GetReport(ReportId.CustomerTotLiabilityAll, EnumClass.RptFileTypeEnum.CrystalReport, True)
                mReportTitle = "Total Liability Details"
            End If
            ' blnRes holds the result of loading the template chosen above.
            If blnRes = True Then
                ' The chosen template's first table must have fields matching the columns of the
                ' select for this option.
                myRep.m_Report.Database.Tables(0).SetDataSource(dt)
                ' Option 0 is labelled as account type wise, option 2 as customer wise and option 1
                ' as security wise.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mReportTitle & " As On : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & IIf(mRptOption = 0, " A/C Type wise", IIf(mRptOption = 2, " Customer wise", " Security wise"))
                ' The branch header is the same shared string used in the inactive account report.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' This template names its user field txtUserId, while the blank template uses
                ' txtUser. A name that is not in the loaded template raises an error that the
                ' Catch wraps.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                ' The selection line always prints the passed customer range, including for option
                ' 1.
                CType(myRep.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer No From : " & mStartCustNo & " To " & mEndCustNo

                ' The flag is set only after every text object has been filled without error.
                blnData = True
                ' The filled ReportDocument is returned to the caller for display or export.
                Return myRep.m_Report
            End If
        Catch ex As Exception
            ' Errors from the query, the template load or the text object lookups are wrapped and
            ' rethrown here.
            Throw LANVOVEXError(ex, "getAcTypePurposePriority", g_modName, True)
        End Try
    End Function

End Class
