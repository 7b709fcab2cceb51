' Builds two loan registers as Crystal Reports documents. One lists borrowers whose limit or loan
' principal reaches a threshold; the other lists loans and limits that fall due within a date
' window. Each method loads a template through clsCallReport, builds SQL text in a StringBuilder
' from the account range, dates and filters, fills a DataTable through OpenDataTable, binds it to
' the report's first table and fills in the page-header text objects. When the query returns no
' rows, blnData becomes False and Nothing is returned. For IBA-nature banks the maturity register
' first stages its rows in a temporary table, so that a second query can collect surety names for
' a subreport.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utilities.String
Imports Solroza.Banking.CBS.Common
Partial Public Class ClsReport2
    Inherits clsCommon
    ''*************************************************************************
    ''**  Purpose             :   Get heavy loan register report data
    ''**  Created date        :   July 28, 2010
    ''*************************************************************************
    Public Function GetHeavyLoanRegister(ByRef blnData As Boolean, ByVal baseType As Short, ByVal StAcNo As Double, ByVal EndAcNo As Double, _
                                        ByVal stDate As Date, ByVal endDate As Date, ByVal amount As Decimal, ByVal BranchID As Double, _
                                        ByVal userid As String, ByVal terminalid As Integer, ByVal WorkingDate As Object) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Const cReportName As String = "Heavy Loan Register"

        Dim SQS As New StringBuilder
        Dim rsTemp As DataTable = New DataTable
        Dim clsRep As New clsCallReport
        Try
            ' The template is loaded first, and the query runs only when GetReport returns True,
            ' so a failed load builds and runs no SQL at all.
            If clsRep.GetReport(13386, CType(2, RptFileTypeEnum), True) Then
                Dim TxtCultre As String = ""
                ' The UI culture name is passed to GetSubQueryForLang, and its text is placed
                ' where a table would go, so it must produce a source aliased securitynature with
                ' Code and Descr columns.
                Dim CultureCode As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
                TxtCultre = CultureCode.TextInfo.CultureName

                ' A baseType of 4 reads limit accounts and 5 reads loan details; any other value
                ' leaves SQS empty, and that empty text is what OpenDataTable receives.
                Select Case baseType
                    Case 4
                        ' Limit accounts have no instalment data here, so the due and instalment
                        ' columns are literal zeros; this gives both cases the same column names
                        ' for the one report table.
                        SQS.Append(" select A.AcNo,C.Code,Actype,ACT.AlphaCode,ACT.AccountName,isnull(CellPhone,ResPhone1) PhoneNumber,c.NAme BorrowerNm ")
                        SQS.Append(" ,sanctiondate,securitycode,stockvalue,SecurityDescr, ")
                        SQS.Append(" LM.amount principle,0 DueInterest,0 duepenal,0 InstalmentAmount,0 DueInstalment,0 paidinstalment, ")
                        SQS.Append(" AM.Clearbalance,AM.npacode,AM.classification ")
                        ' The account range is inclusive; for example, StAcNo 1001 and EndAcNo
                        ' 1050 become "between 1001 and 1050" in the ON clause of the account-type
                        ' join.
                        SQS.Append(" from accounts A inner join accounttype ACT on a.basetype = 4 and a.acno  between " & StAcNo & " and " & EndAcNo)
                        ' Accounts whose status is null or not 9 always qualify; status-9 accounts
                        ' qualify only when their opening date lies between stDate and endDate.
                        SQS.Append(" and ((a.status is null or a.status <> 9) or (a.status =9 and a.openingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "')) ")
                        SQS.Append(" and A.Basetype = ACT.BaseType and A.Actype = ACT.Code  ")
                        ' A customer qualifies when any of their basetype-4 accounts has a limit
                        ' of at least amount, and then all of that customer's limit accounts in
                        ' the range are listed. With amount 500000, limits of 600000 and 20000
                        ' both appear. InvariantCulture keeps the decimal point as "." in the SQL
                        ' text.
                        SQS.Append(" inner join customer C on C.code in (select distinct Customernumber from limitaccount l " & _
                                " inner join accounts a on a.basetype = 4 and amount >= " & amount.ToString(Globalization.CultureInfo.InvariantCulture) & " and l.acno = a.acno ) and A.Customernumber = C.Code ")
                        ' The left join keeps limits whose security code has no securitynature
                        ' row, leaving SecurityDescr null; limits with status 9 are dropped and
                        ' null statuses are kept.
                        SQS.Append(" inner join (select LM.Acno,LM.Amount,sanctiondate,securitycode,stockvalue,securitynature.Descr SecurityDescr,lm.Status ")
                        SQS.Append(" from LimitAccount LM left outer join " & GetSubQueryForLang("securitynature ", TxtCultre) & " on LM.SecurityCode = securitynature.Code ) LM" & _
                                " on A.acno = LM.Acno and isnull(lm.Status,0) <> 9 ")
                        ' The left join to inpaparameter keeps accounts whose npacode has no
                        ' match, leaving classification null.
                        SQS.Append(" inner join (select Clearbalance,npacode,npa.classification,acno ")
                        SQS.Append(" from accountmaster am left outer join inpaparameter npa on am.npacode = npa.code ) AM on A.acno = AM.Acno ")
                    Case 5
                        ' Principal, dues and instalment counts come unprefixed from LoanDetails
                        ' LD joined below; the customer test uses loandetails principle in place
                        ' of the limit amount.
                        SQS.Append(" select A.AcNo,C.Code,Actype,ACT.AlphaCode,ACT.AccountName,isnull(CellPhone,ResPhone1) PhoneNumber,c.NAme BorrowerNm ")
                        SQS.Append(" ,sanctiondate,securitycode,stockvalue,SecurityDescr, ")
                        SQS.Append(" principle,DueInterest,duepenal,InstalmentAmount,DueInstalment,paidinstalment, ")
                        SQS.Append(" AM.Clearbalance,AM.npacode,AM.classification ")
                        SQS.Append(" from accounts A inner join accounttype ACT on a.basetype = 5 and a.acno  between " & StAcNo & " and " & EndAcNo)
                        SQS.Append(" and ((a.status is null or a.status <> 9) or (a.status =9 and a.openingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "')) ")
                        SQS.Append(" and A.Basetype = ACT.BaseType and A.Actype = ACT.Code  ")
                        SQS.Append(" inner join customer C on C.code in (select distinct Customernumber from loandetails l inner join accounts a on a.basetype = 5 and principle >= " & amount.ToString(Globalization.CultureInfo.InvariantCulture) & " and l.acno = a.acno ) and A.Customernumber = C.Code ")
                        SQS.Append(" inner join (select LM.Acno,LM.Amount,sanctiondate,securitycode,stockvalue,securitynature.Descr SecurityDescr ")
                        ' This is an inner join to LimitAccount, so a loan account without a
                        ' LimitAccount row does not appear in this case.
                        SQS.Append(" from LimitAccount LM left outer join " & GetSubQueryForLang("securitynature ", TxtCultre) & " on LM.SecurityCode = securitynature.Code ) LM on A.acno = LM.Acno  ")
                        SQS.Append(" inner join LoanDetails LD on A.ACno = LD.acno ")
                        SQS.Append(" inner join (select Clearbalance,npacode,npa.classification,acno ")
                        SQS.Append(" from accountmaster am left outer join inpaparameter npa on am.npacode = npa.code ) AM on A.acno = AM.Acno ")
                End Select

                ' A single DataTable carries every row that the report's main table receives.
                rsTemp = Me.OpenDataTable(SQS.ToString, "", True)

                ' With no rows the report is not bound, and the Finally block still runs on this
                ' early exit.
                If rsTemp.Rows.Count = 0 Then
                    blnData = False
                    GetHeavyLoanRegister = Nothing : Exit Function
                End If

                ' Columns bind to the template's first table by name, so aliases such as
                ' BorrowerNm and PhoneNumber must match its fields.
                clsRep.m_Report.Database.Tables(0).SetDataSource(rsTemp)
                ' Header text is set inside its own Try with an empty Catch, so a missing area or
                ' text object leaves template defaults. Because the statements run in order, a
                ' failure on the title also skips the user id line.
                Try
                    CType(clsRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' For the range 1001 to 1050 the title reads "Heavy Loan Register From A/c No
                    ' 1001 To 1050 As On ", followed by WorkingDate as dd/MM/yyyy; CDate requires
                    ' WorkingDate to convert to a Date.
                    CType(clsRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Heavy Loan Register From A/c No " & StAcNo & " To " & EndAcNo & " As On " & CDate(WorkingDate).ToString("dd/MM/yyyy")
                    CType(clsRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                Catch
                End Try

            End If
            ' This point is reached whenever no earlier exit or exception occurred, and it returns
            ' the report object held by clsRep.
            blnData = True
            GetHeavyLoanRegister = clsRep.m_Report
            Exit Function
        Catch ex As Exception
            ' Every error is rethrown through LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "GetHeavyLoanRegister", g_modName, True)
        Finally
            ' The cleanup runs on every exit path, including the zero-row Exit Function and a
            ' rethrown error.
            SQS = Nothing
            If Not IsNothing(rsTemp) Then
                rsTemp.Rows.Clear()
                rsTemp = Nothing
            End If
        End Try
    End Function
    '''*******************************************************************
    ''' DESC: THIS FUNCTION GENERATES DATA FOR LOAN MATURITY REGISTER
    ''' CREATED DATE: 17/07/2007
    '''*******************************************************************
    Public Function GetLoanMaturityRegister(ByRef blnData As Boolean, ByVal StAcNo As Double, ByVal EndAcNo As Double, _
    ByVal stDate As Date, ByVal endDate As Date, ByVal BranchID As Double, ByVal userid As String, ByVal terminalid As Integer, _
    ByVal WorkingDate As Object, Optional ByVal pStatus As Short = 0, Optional ByVal pStClDate As Object = Nothing, _
   Optional ByVal pEnClDate As Object = Nothing, Optional ByVal baseType As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Const cReportName As String = "Loan Maturity Register"

        ' Filled only on the IBA path and bound only to the SuretyAc subreport.
        Dim rsSuretyAc As DataTable
        ' Assigned only on the IBA path; the Finally block passes it to DropTempTableExist.
        Dim tempTable As String
        ' The closed-account filter of the pStatus <> 0 branches, built once per run.
        Dim closedCond As String = ""
        Dim SQS As New StringBuilder
        Dim rsTemp As DataTable = New DataTable
        Dim clsRep As New clsCallReport
        Try
            ' Everything below, including the temporary table, is created only when this template
            ' loads.
            If clsRep.GetReport(13388, CType(1, RptFileTypeEnum), True) Then
                ' With pStatus <> 0, closed accounts are kept when they closed between
                ' pStClDate and pEnClDate; this text goes into every statement below, for
                ' either bank nature.
                If pStatus <> 0 Then
                    ' The text starts with " and " so it can be appended right after the account
                    ' range inside the ON clause, where it takes the place of the plain status
                    ' test of the pStatus = 0 branches.
                    closedCond = " and (a.status is null or a.status <> 9 or (a.status = 9 and a.closingdate between '" & GetDateStringForSQL(CDate(pStClDate), False) & "' and '" & GetDateStringForSQL(CDate(pEnClDate), False) & "' ))"
                End If
                ' IBA banks get extra Disbursementdate, Remarks and actype columns and a surety
                ' subreport through a temporary table; other banks select fewer columns directly.
                If GetBankNature() = BankNatureEnum.IBA Then
                    ' The # prefix makes a SQL Server session temporary table, so it must be
                    ' created, read and dropped on the same connection; "hh" is a 12-hour clock,
                    ' so a run at 3:04:05 PM gives "#tmpLoanMatReg030405".
                    tempTable = "#tmpLoanMatReg" & Now.ToString("hhmmss")
                    ' Only "5" limits the register to loans; any other value, including the
                    ' default empty string, combines loans with basetype-4 limits.
                    If baseType = "5" Then
                        If pStatus = 0 Then
                            'checking only working set
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7 ,l.LastDisbDate  as Disbursementdate,(select top 1 b.descr " & _
                                            "from trndirectchargesentry t ,actioncode b where t.actionCode = b.code and   acno=a.acno order by trndate desc) as Remarks,a.actype ")
                            ' SELECT INTO creates the temporary table from this select list, so
                            ' its columns are exactly those named above.
                            SQS.Append(" into " & tempTable)
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(" and (a.status is null or a.status <> 9) and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            ' The left join keeps loans without a limit row, and their
                            ' sanctiondate comes out null.
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                        Else
                            'checking deleted
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7 ,l.LastDisbDate  as Disbursementdate,(select top 1 b.descr " & _
                                            "from trndirectchargesentry t ,actioncode b where t.actionCode = b.code and   acno=a.acno order by trndate desc) as Remarks,a.actype ")
                            SQS.Append(" into " & tempTable)
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            ' In this branch a null status counts as not closed, so those accounts
                            ' appear as well. Closed accounts are kept only when
                            ' they closed between pStClDate and pEnClDate, and both must convert
                            ' to Date.
                            SQS.Append(closedCond & " and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                        End If
                    Else
                        If pStatus = 0 Then
                            ' Remarks is the description of the action code on the latest
                            ' trndirectchargesentry row for the account by trndate, or null when
                            ' there is none.
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7 ,l.LastDisbDate  as Disbursementdate,(select top 1 b.descr " & _
                                            "from trndirectchargesentry t ,actioncode b where t.actionCode = b.code and   acno=a.acno order by trndate desc) as Remarks,a.actype ")
                            ' In a UNION, an INTO on the first select creates the table from the
                            ' combined result of both selects.
                            SQS.Append(" into " & tempTable)
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(" and (a.status is null or a.status <> 9) and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                            ' UNION matches columns by position and removes duplicate rows, so the
                            ' limit select renames amount, renewaldate and DocumentDate to stand
                            ' where principle, loanmaturitydate and Disbursementdate stand.
                            SQS.Append(" union ")
                            SQS.Append(" select l.acno,a.name,l.amount principle,l.renewaldate loanmaturitydate,l.sanctiondate  ,am.clearbalance,am.Interestind7,am.penalinterestind7 ,l.DocumentDate  as Disbursementdate,(select top 1 b.descr from trndirectchargesentry t ,actioncode b where t.actionCode = b.code and   acno=a.acno order by trndate desc) as Remarks ,a.actype ")
                            SQS.Append(" from limitaccount l inner join accounts a on l.acno=a.acno and a.basetype=" & 4)
                            ' Limit rows are dropped when the limit status is 9 or todatint is 1
                            ' or 2, with nulls counting as 0 through the function name that
                            ' GetIsNullForSQL returns.
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo & " and " & GetIsNullForSQL() & "(l.status,0) <> 9 and " & GetIsNullForSQL() & "(l.todatint,0) not in (1,2) ")
                            ' For limits, the renewal date plays the role of the maturity date and
                            ' is tested against the same stDate to endDate window.
                            SQS.Append(" and (a.status is null or a.status <> 9) and l.renewaldate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                        Else
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7 ,l.LastDisbDate  as Disbursementdate,(select top 1 b.descr " & _
                                            "from trndirectchargesentry t ,actioncode b where t.actionCode = b.code and   acno=a.acno order by trndate desc) as Remarks,a.actype ")
                            SQS.Append(" into " & tempTable)
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            ' closedCond replaces the status test here, so status-9 loans closed
                            ' in the pStClDate to pEnClDate window are also listed.
                            SQS.Append(closedCond & " and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                            SQS.Append(" union ")
                            SQS.Append(" select l.acno,a.name,l.amount principle,l.renewaldate loanmaturitydate,l.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7  ,l.DocumentDate  as Disbursementdate,(select top 1 b.descr from trndirectchargesentry t ,actioncode b where t.actionCode = b.code and   acno=a.acno order by trndate desc) as Remarks,a.actype ")
                            SQS.Append(" from limitaccount l inner join accounts a on l.acno=a.acno and a.basetype=" & 4)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            ' The same closed-account window applies to the limit half of the
                            ' union, and both halves share one closedCond text.
                            SQS.Append(closedCond & " and l.renewaldate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" and " & GetIsNullForSQL() & "(l.status,0) <> 9 and  " & GetIsNullForSQL() & "(l.todatint,0) not in (1,2) inner join accountmaster am on a.acno = am.acno ")
                        End If
                    End If

                    ' The temporary table must exist before the next two queries, because both of
                    ' them read it.
                    ExecuteQuery(SQS.ToString, False, 180)
                    ' The builder is emptied and reused, so each statement that follows is sent on
                    ' its own.
                    SQS.Clear()
                    ' Surety names are gathered for the accounts in the temporary table, counting
                    ' only surety links and surety masters with status 0, and sorted by account
                    ' number.
                    SQS.Append("select sa.acno,c.Name from SuretyAccount sa,suretymaster sm ,customer c where sa.SuretyCode =sm.Auto and c.code = sm.CustNo and sa.status = 0 and sm.Status = 0 and acno in(select acno from " & tempTable & ") order by acno ")
                    rsSuretyAc = Me.OpenDataTable(SQS.ToString, "", False)
                    SQS.Clear()
                    ' The main rows are read back from the temporary table, so they carry exactly
                    ' the columns that the SELECT INTO produced.
                    SQS.Append("select * from " & tempTable)
                Else
                    ' Without the IBA nature no temporary table is made, and the same filters are
                    ' selected directly without the Remarks or Disbursementdate columns.
                    If baseType = "5" Then
                        If pStatus = 0 Then
                            'checking only working set
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7 ")
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(" and (a.status is null or a.status <> 9) and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                        Else
                            'checking deleted
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7  ")
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(closedCond & " and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                        End If
                    Else
                        If pStatus = 0 Then
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7 ")
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(" and (a.status is null or a.status <> 9) and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                            SQS.Append(" union ")
                            SQS.Append(" select l.acno,a.name,l.amount principle,l.renewaldate loanmaturitydate,l.sanctiondate  ,am.clearbalance,am.Interestind7,am.penalinterestind7 ")
                            SQS.Append(" from limitaccount l inner join accounts a on l.acno=a.acno and a.basetype=" & 4)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo & " and " & GetIsNullForSQL() & "(l.status,0) <> 9 and " & GetIsNullForSQL() & "(l.todatint,0) not in (1,2) ")
                            SQS.Append(" and (a.status is null or a.status <> 9) and l.renewaldate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                        Else
                            SQS.Append(" select l.acno,a.name,l.principle,l.loanmaturitydate,la.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7  ")
                            SQS.Append(" from loandetails l inner join accounts a on l.acno=a.acno and a.basetype=" & 5)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(closedCond & " and l.loanmaturitydate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" inner join accountmaster am on a.acno = am.acno ")
                            SQS.Append(" left join limitaccount la on l.acno = la.acno ")
                            SQS.Append(" union ")
                            SQS.Append(" select l.acno,a.name,l.amount principle,l.renewaldate loanmaturitydate,l.sanctiondate ,am.clearbalance,am.Interestind7,am.penalinterestind7  ")
                            SQS.Append(" from limitaccount l inner join accounts a on l.acno=a.acno and a.basetype=" & 4)
                            SQS.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                            SQS.Append(closedCond & " and l.renewaldate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                            SQS.Append(" and " & GetIsNullForSQL() & "(l.status,0) <> 9 and " & GetIsNullForSQL() & "(l.todatint,0) not in (1,2) inner join accountmaster am on a.acno = am.acno ")
                        End If
                    End If
                End If

                ' On the IBA path this reads the temporary table; on the other path it runs the
                ' direct select.
                rsTemp = Me.OpenDataTable(SQS.ToString, "", True)
                If rsTemp.Rows.Count = 0 Then
                    blnData = False
                    GetLoanMaturityRegister = Nothing : Exit Function
                End If

                ' The main table is bound before the header text and the subreport, so a failure
                ' in those later steps still leaves the data in place.
                clsRep.m_Report.Database.Tables(0).SetDataSource(rsTemp)

                Try
                    CType(clsRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' For the range 1001 to 1050 the title reads "Loan Maturity Register From A/c
                    ' No 1001 To 1050 ,Loan Maturity Date between ", followed by both window dates
                    ' and WorkingDate as dd/MM/yyyy.
                    CType(clsRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Maturity Register From A/c No " & StAcNo & " To " & EndAcNo & " ,Loan Maturity Date between " & stDate.ToString("dd/MM/yyyy") & " and " & endDate.ToString("dd/MM/yyyy") & " As On " & CDate(WorkingDate).ToString("dd/MM/yyyy")
                    CType(clsRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception
                End Try
                ' The surety subreport is bound only on the IBA path, where rsSuretyAc was filled;
                ' a template without a SuretyAc subreport leaves the error swallowed.
                If GetBankNature() = BankNatureEnum.IBA Then
                    Try
                        clsRep.m_Report.Subreports("SuretyAc").Database.Tables(0).SetDataSource(rsSuretyAc)
                    Catch ex As Exception
                    Finally
                    End Try
                End If
            End If
            ' This point is reached whenever no earlier exit or exception occurred, and it returns
            ' the report object held by clsRep.
            blnData = True
            GetLoanMaturityRegister = clsRep.m_Report
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanMaturityRegister", g_modName, True)
        Finally
            SQS = Nothing
            If Not IsNothing(rsTemp) Then
                rsTemp.Rows.Clear()
                rsTemp = Nothing
            End If
            ' The drop runs on every exit path, including the zero-row early exit and errors, but
            ' only when DBType is SQL Server.
            If DBType = DataBaseTypeEnum.SQLServer Then
                DropTempTableExist(tempTable, True)
            End If
        End Try
    End Function

End Class
