' Builds Crystal Reports documents for a term deposit statement, gold loan opening and stock
' listings, and a vehicle loan monthly report. Each report method builds a SQL query from its
' range arguments and fills a DataTable through OpenDataTable. It returns Nothing as soon as the
' main table is empty. Otherwise it asks clsCallReport.GetReport for a report by number, binds the
' tables, writes text objects and hands back m_Report. A constructor must run first: it creates
' SqP and fixes gStrRepHeader, the bank and branch line that three of the four reports print. The
' bank, branch, city and state values pass through the four properties into the gbl fields before
' that header is built from them.
Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class dDCBTdStatement
    Inherits clsCommon

    ''' <summary>
    ''' Filled in both constructors with the database type before any report query runs.
    ''' </summary>
    Public SqP As clsSqlParser
    ''' <summary>
    ''' Passed as the module name to LANVOVEXError in the catch block of each report method,
    ''' together with that method's own name.
    ''' </summary>
    Public g_modName As String = "dDCBTdStatement"
    Private strError As String = ""
    ''' <summary>
    ''' Built once in each constructor. The gold loan opening, gold stock and vehicle loan reports
    ''' print it in txtBrName; the term deposit statement does not print it.
    ''' </summary>
    Dim gStrRepHeader As String

    ''' <summary>
    ''' These properties read and write the gbl fields, not fields of their own.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            ' Assigning to the property name sets the Get result, so the getter returns whatever
            ' the gbl field holds when it is called. The other three properties work the same way.
            gBranchName = gblBranchName
        End Get
        Set(ByVal Value As String)
            gblBranchName = Value
        End Set
    End Property
    Public Property gBranchCity() As String
        Get
            gBranchCity = gblBranchCity
        End Get
        Set(ByVal Value As String)
            gblBranchCity = Value
        End Set
    End Property
    Public Property gBankName() As String
        Get
            gBankName = gblBankName
        End Get
        Set(ByVal Value As String)
            gblBankName = Value
        End Set
    End Property
    Public Property gBranchState() As String
        Get
            gBranchState = gblBranchState
        End Get
        Set(ByVal Value As String)
            gblBranchState = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes bank and branch details from the common product header in the application's base
    ''' directory.
    ''' </summary>
    Public Sub New()
        ' SqP is created and given the database type from DBaseName before anything else, so it is
        ' ready for whichever report method is called afterwards.
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        ' The header object is built for the common product and pointed at the application's base
        ' directory. The bank details therefore depend on where the program runs from, not on the
        ' caller.
        Dim objNewHeader As Solroza.General.NewHeader = New Solroza.General.NewHeader(General.NewHeader.Products.Common, System.AppDomain.CurrentDomain.BaseDirectory)
        ' ClientName1 becomes the bank name and ClientName2 the branch name; state and city map
        ' straight across.
        gBankName = objNewHeader.ClientName1
        gBranchState = objNewHeader.State
        gBranchCity = objNewHeader.City
        gBranchName = objNewHeader.ClientName2
        ' The header is fixed here, e.g. "Bank, Branch, City, State". Setting the properties later
        ' does not rebuild it.
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        ' Only the local reference is cleared; the four values are already stored in the gbl
        ' fields through the properties.
        objNewHeader = Nothing
    End Sub
    ''' <summary>
    ''' Only the bank name comes from the product header. Branch name, city and state come from the
    ''' caller.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        ' Same database setup as the parameterless constructor, so either constructor leaves SqP
        ' ready for the report methods.
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewHeader As Solroza.General.NewHeader = New Solroza.General.NewHeader(General.NewHeader.Products.Common, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewHeader.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        ' Built only after all four values are set. A caller passing "Main", "CityA" and "StateB"
        ' gets "<bank>, Main, CityA, StateB", with the bank part still taken from the product
        ' header.
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewHeader = Nothing
    End Sub

    ''' <summary>
    ''' Returns Nothing when no deposit matches or the report cannot be loaded. blnData is only ever
    ''' set to True, so the caller must start it as False.
    ''' </summary>
    Public Function GetDepositListRsForTDPassBook(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, _
                                        ByVal mFromAcno As Double, ByVal mToAcNo As Double, ByVal mFrDepositNum As Double, _
                                        ByVal mToDepositNum As Double, ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                        ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSqlStr As String
        ' The loaded report is held in m_Report. That same object is what the method returns, so
        ' the caller receives the report once it is filled.
        Dim objCallReports As New clsCallReport
        ' The four tables start empty and are each replaced by the result of OpenDataTable, one
        ' per query below.
        Dim tDTemp As DataTable = New DataTable
        Dim tDLien As DataTable = New DataTable
        Dim tDNominee As DataTable = New DataTable
        Dim tDTrns As DataTable = New DataTable
        Try
            ' The range bounds are inclusive. The from and to dates filter only transactions, so
            ' every deposit in the account and deposit ranges is listed even with no activity.
            mSqlStr = "Select d.status,c.Code, B.AlphaCode,d.acno as AcNo1,c.name,c.Resaddress1,c.Resaddress2,c.Resaddress3," & _
                          "c.ResCity,c.ResPin, G.Name as GuardianName, c.sex, c.BirthDate, A.OpeningDate, O.Descr, D.Acno,d.DepositNumber, " & _
                "d.DepositDate, d.MaturityDate, d.InterestRate,  d.DepositAmount, d.PartWithdrawalTotal , " & _
                "Isnull(d.PeriodMonth,0) as PeriodMonth,  isnull(d.PeriodDays,0) as PeriodDays, d.ReceiptNumber, d.MaturityAmount,D.InterestPaid,d.InterestPaidDate,d.PenalAmount,d.closingdate,d.closingamount " & _
         " from AccountType B,Depositmaster D left outer join Accounts A on D.Acno = A.Acno left outer join OperationMode O " & _
       "on d.PaymentMode = o.code   left outer join Customer C on A.CustomerNumber = c.code  left outer join Guardian G on G.Acno = D.Acno  " & _
                      "Where B.Code = D.Scheme "

            ' The Double bounds are turned into text with CStr, so whole account numbers print
            ' without decimals: bounds 1001 and 1050 give "D.acno Between 1001 And  1050".
            mSqlStr = mSqlStr & " And D.acno Between " & CStr(mFromAcno) & " And  " & CStr(mToAcNo)
            ' The deposit range applies to every account in the account range. For example,
            ' deposits 1 to 3 with accounts 1001 to 1050 lists deposits 1, 2 and 3 of each of
            ' those accounts where they exist.
            mSqlStr = mSqlStr & " And d.DepositNumber Between " & CStr(mFrDepositNum) & " And " & CStr(mToDepositNum)
            ' Sorting by account and then deposit returns the main rows account by account, with
            ' each account's deposits in number order.
            mSqlStr = mSqlStr & " Order by D.Acno,d.DepositNumber  "
            tDTemp = OpenDataTable(mSqlStr, "", True)
            ' Returns before the other three queries when there are no deposits.
            If tDTemp.Rows.Count <= 0 Then
                GetDepositListRsForTDPassBook = Nothing
                Exit Function
            End If

            mSqlStr = ""


            ' Daily and monthly transactions are joined with UNION ALL, so a row present in both
            ' tables appears twice. Only rows with status 0 and authorised 1 are taken.
            mSqlStr = "Select Acno, DepositNumber, Trndate, Type, Crdr, Amount, VoucherType,WorkingBalance  from DailyTransactions Where Status = 0 And Authorised = 1 And  Acno Between " & _
                                            CStr(mFromAcno) & " And " & CStr(mToAcNo) & _
                                            " And DepositNumber  Between " & CStr(mFrDepositNum) & " And " & CStr(mToDepositNum) & _
                                            " And Trndate  Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & _
                                            mToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                            " union all " & _
                                             " Select Acno, DepositNumber, Trndate, Type, Crdr, Amount, VoucherType,WorkingBalance  from monthlyTransactions Where Status = 0 And Authorised = 1 And  Acno Between " & _
                                            CStr(mFromAcno) & " And " & CStr(mToAcNo) & _
                                            " And DepositNumber  Between " & CStr(mFrDepositNum) & " And " & CStr(mToDepositNum) & _
                                            " And Trndate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & _
                                            mToDate.ToString(SQLDATEFORMAT(False)) & "' "

            ' This ORDER BY sorts the combined result of both selects.
            mSqlStr = mSqlStr + " Order By Acno,DepositNumber,Trndate "
            ' Dates are written as quoted literals with SQLDATEFORMAT(False). Between keeps both
            ' the from date and the to date inside the period.
            tDTrns = OpenDataTable(mSqlStr, "", True)

            mSqlStr = ""
            ' Takes liens whose indicator is not 9 and whose Authorised flag is 0.
            mSqlStr = "Select Acno, Amount, NotingDate as Date,CancelDate as Validity, LienForAccount from lien " & _
                      " where Indicator<>9 And Authorised=0 " & _
                      " And DepositNumber Between " & CStr(mFrDepositNum) & " And " & CStr(mToDepositNum) & _
                      " And acno Between " & CStr(mFromAcno) & " And " & CStr(mToAcNo)
            mSqlStr = mSqlStr + " Order By Acno,DepositNumber "
            ' The lien and nominee selects return Acno but no DepositNumber column, so their rows
            ' carry only the account number into the subreports.
            tDLien = OpenDataTable(mSqlStr, "", True)

            mSqlStr = ""
            mSqlStr = "Select Acno, Name, Relation from Nominees " & _
                      " where acno Between " & CStr(mFromAcno) & " And " & CStr(mToAcNo) & _
                      " And DepositNumber Between " & CStr(mFrDepositNum) & " And " & CStr(mToDepositNum)
            ' Nominees come out in Auto column order.
            mSqlStr = mSqlStr + " Order By Auto "
            tDNominee = OpenDataTable(mSqlStr, "", True)
            mSqlStr = ""
            ' Report 11151 must contain subreports named rptNominee, rptLien and rptTrns. Each one
            ' gets every row for the whole range, and the report matches them to deposits.
            If objCallReports.GetReport(11151, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) Then
                ' Each report and subreport is bound through its first table only, so the column
                ' names in each DataTable must match what that table in the report expects.
                objCallReports.m_Report.Database.Tables(0).SetDataSource(tDTemp)
                objCallReports.m_Report.Subreports("rptNominee").Database.Tables(0).SetDataSource(tDNominee)
                objCallReports.m_Report.Subreports("rptLien").Database.Tables(0).SetDataSource(tDLien)
                objCallReports.m_Report.Subreports("rptTrns").Database.Tables(0).SetDataSource(tDTrns)

                ' The title shows the working date, not the transaction period.
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                                  "Td Statement as On : " & mWorkingDate.ToString("dd/MM/yyyy")
                ' The user line joins the user id and terminal number; for example, user "OPR1" on
                ' terminal 3 shows "OPR1 / 3".
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                ' Set only after every table and text object has been filled. An exception in any
                ' step above skips this line and goes to the Catch.
                blnData = True
                GetDepositListRsForTDPassBook = objCallReports.m_Report
            End If
            Exit Function
        Catch ex As Exception
            ' Every failure goes back to the caller wrapped with this method and module name.
            Throw LANVOVEXError(ex, "GetDepositListRsForTDPassBook", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same contract as the statement: Nothing when there are no rows, and blnData is set only on
    ''' success.
    ''' </summary>
    Public Function GetGoldLoanAcOpenDtl(ByRef blnData As Boolean, ByVal mFromDate As Date, _
                                        ByVal mToDate As Date, ByVal mFromAcno As Double, ByVal mToAcNo As Double, _
                                        ByVal mSecurity As Double, ByVal mUserId As String, _
                                        ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
                                        ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSqlStr As String
        Dim objCallReports As New clsCallReport
        Dim tDTemp As DataTable = New DataTable
        Try

            ' Code, Descr and Item are constant columns the report layout expects. LoanType must
            ' equal mSecurity. Accounts with status 9 are left out. Opening dates count
            ' inclusively at both ends.
            mSqlStr = "select  0 as Code,'Normal'  as Descr,A.AcNo as AcNo,B.AlphaCode,A.Name,a.Openingdate as AdvDate, " & _
                      "L.Amount as LoanAmt,0 as Item,b.Accountname" & _
                      "  From Accounts A,AccountType B,LimitAccount L Where A.AcNo = L.AcNo And B.Code = A.AcType " & _
                      " and A.Status <> 9   and LoanType = " & mSecurity & _
                      " and A.AcNo >= " & mFromAcno & " and A.AcNo<= " & mToAcNo & _
                      " and A.OpeningDate >= '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                      " and A.OpeningDate <= '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                      " order by a.acno "

            ' Unlike the statement, this query uses >= and <= for the ranges and lets & convert
            ' the Double arguments to text. With account bounds 2001 and 2100 and security 1, the
            ' filter reads "LoanType = 1 and A.AcNo >= 2001 and A.AcNo<= 2100".
            tDTemp = OpenDataTable(mSqlStr, "", True)
            If tDTemp.Rows.Count <= 0 Then
                GetGoldLoanAcOpenDtl = Nothing
                Exit Function
            End If
            ' This method binds only the main table of report 11152; no subreports are bound.
            If objCallReports.GetReport(11152, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) Then
                objCallReports.m_Report.Database.Tables(0).SetDataSource(tDTemp)
                ' Two titles are written: txtRepTitle gets a fixed caption, and txtRepTitle1
                ' repeats it with the working date in two-digit day and month and four-digit year
                ' form.
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                "Gold Loan A/c Open Details"
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtRepTitle1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                "Gold Loan A/c Open As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                ' Prefixing "" gives an empty string if gStrRepHeader is Nothing. Both
                ' constructors set it, so it normally holds the bank and branch line.
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                "" & gStrRepHeader
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                  "" & mUserId & " / " & mTerminalId
                blnData = True
                GetGoldLoanAcOpenDtl = objCallReports.m_Report
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGoldLoanAcOpenDtl", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Selects by limit sanction date, not by account opening date.
    ''' </summary>
    Public Function GetGoldLoanStockListing(ByRef blnData As Boolean, ByVal mFromDate As Date, _
                                       ByVal mToDate As Date, ByVal mFromAcno As Double, ByVal mToAcNo As Double, _
                                       ByVal mPart As Short, ByVal mUserId As String, _
                                       ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
                                       ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mSqlStr As String
        Dim objCallReports As New clsCallReport
        Dim tDTemp As DataTable = New DataTable
        Dim strCultureName As String = ""
        strCultureName = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
        Try

            ' Joining on limitnumber gives one row per security item of each limit. Limits and
            ' accounts with status 9 are left out. AccountNo repeats acno under a name of its own.
            mSqlStr = " select  a.acno as AccountNo,a.*, b.Alphacode,c.Name,c.Status as AcStatus,Remarks,Bagno,l.Sanctiondate,b.accountname  " & _
                      " from goldsecurityview a,accounttype b,  accounts c,limitAccount l " & _
                      " Where a.acno = c.acno And a.acno = l.acno And c.Actype = b.code " & _
                      " and a.limitnumber=l.limitnumber  and l.status<>9 and c.status<>9 " & _
                      " and a.acno between " & mFromAcno & " and " & mToAcNo & _
                      " and l.sanctiondate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                      " Order by a.acno "

            ' Because the select includes a.*, every column of goldsecurityview reaches the report
            ' alongside the named ones. A change to the view therefore changes what the report
            ' receives.
            tDTemp = OpenDataTable(mSqlStr, "", True)
            If tDTemp.Rows.Count <= 0 Then
                GetGoldLoanStockListing = Nothing
                Exit Function
            End If
            ' Report 11153 gets the same title, branch and user text objects as the opening
            ' report, but without a second title.
            If objCallReports.GetReport(11153, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) Then
                objCallReports.m_Report.Database.Tables(0).SetDataSource(tDTemp)
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                "Gold Loan Stock Listing As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                 "" & gStrRepHeader
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                  "" & mUserId & " / " & mTerminalId
                blnData = True
                GetGoldLoanStockListing = objCallReports.m_Report
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGoldLoanStockListing", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' One row per vehiclesecurity record of a live account. An account with several vehicles
    ''' appears once for each vehicle.
    ''' </summary>
    Public Function GetVehicleLoanMonthly(ByRef blnData As Boolean, ByVal mFromDate As Date, _
                                      ByVal mToDate As Date, ByVal mFromAcno As Double, ByVal mToAcNo As Double, _
                                      ByVal mUserId As String, _
                                      ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
                                      ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mSqlStr As String
        Dim objCallReports As New clsCallReport
        Dim tDTemp As DataTable = New DataTable
        Try
            ' Each output column is a correlated subquery on the account. Limitno counts live
            ' limits. Limit and DrPower are the negated sums of limit amount and drawing power, so
            ' a limit of 50000 shows as -50000, and isnull turns a missing sum into 0. RecAmt and
            ' DisbAmt sum authorised monthlytransactions rows of type below 26 within the dates,
            ' split by crdr 1 to 3 against crdr above 3. EndBal is the latest closing balance on
            ' or before the to date. No other column depends on the dates, and the rows themselves
            ' are not filtered by date.
            mSqlStr = "select  a.acno as AccNo,a.acno as Acno,C.name,b.alphacode, " & _
                        " Limitno=(select count(limitnumber) from limit where acno=a.acno and status<>9 and acno between " & mFromAcno & " and " & mToAcNo & " ),  " & _
                        " Limit=-isnull((select sum(amount) from limit where acno=a.acno and status<>9 and  acno between " & mFromAcno & "  and " & mToAcNo & "),0)," & _
                        " DrPower=-isnull((select sum(drawingpower) from limit where acno=a.acno and status<>9 and  acno between " & mFromAcno & " and " & mToAcNo & "),0),  " & _
                        " RecAmt=isnull((select sum(amount) from monthlytransactions where acno=a.acno  and crdr in (1,2,3) and authorised=1 and type<26 and status<>9 " & _
                        " and acno between " & mFromAcno & " and " & mToAcNo & " and trndate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "'),0), " & _
                        " Principle=(select sum(principle) from loandetails  where acno=a.acno and acno between " & mFromAcno & " and " & mToAcNo & "),  " & _
                        " DueAmt=isnull((select sum(DuePrinciple+dueCharges) from loandetails  where acno=a.acno and acno between " & mFromAcno & " and " & mToAcNo & "),0), " & _
                        " DueInt= isnull((select sum(dueInterest) from loandetails where acno=a.acno and acno between " & mFromAcno & " and " & mToAcNo & "),0), " & _
                        " InstDueDt=(select dateadd(month,(numberofinst-dueinstalment),firstinstdate) from loandetails  where acno=a.acno and acno between " & mFromAcno & " and " & mToAcNo & "),  " & _
                        " Insurancedate=(select min(Effectivedate) from limit where acno=a.acno and status<>9 and acno between " & mFromAcno & " and " & mToAcNo & "),  v.Vehicletype as details, " & _
                        " b.code, " & _
                        " b.AccountName as AcTypeName, " & _
                        " Overdue=isnull((select (RecPrinciple+RecInterest+RecCharges+RecPenal)-(duePrinciple+dueInterest+DueCharges+DuePenal)" & _
                        " from Loandetails where acno=a.acno and acno between " & mFromAcno & " and " & mToAcNo & " " & _
                        " and (duePrinciple+dueInterest+DueCharges)-(RecPrinciple+RecInterest+RecCharges)>0),0),  " & _
                        " DisbAmt=isnull((select sum(amount) from monthlytransactions where acno=a.acno and crdr>3 and authorised=1 and type<26 and status<>9" & _
                        " and acno between " & mFromAcno & " and " & mToAcNo & " and trndate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "'),0), " & _
                        " EndBal=(select top 1 Closingbalance from balances where acno=a.acno " & _
                        " and acno between " & mFromAcno & " and " & mToAcNo & " and trndate<='" & mToDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate desc), " & _
                        " DueDate=(select DateAdd(mm, (PaidinstalMent), firstinstdate) from Loandetails where acno=a.acno and acno between " & mFromAcno & " and " & mToAcNo & _
                        " and (duePrinciple+dueInterest+DueCharges)-(RecPrinciple+RecInterest+RecCharges)>0) " & _
                        " from accountmaster a,accounttype b,vehiclesecurity v , Accounts C Where a.acno=c.acno and c.AcType = b.code and a.acno=v.acno and c.status<>9 " & _
                        " and a.acno between " & mFromAcno & " and " & mToAcNo & " order by a.acno   "


            ' InstDueDt, DueDate and Overdue are single-value subqueries on loandetails, so an
            ' account with more than one loandetails row makes the database raise an error.
            ' InstDueDt adds numberofinst minus dueinstalment months to firstinstdate: 12
            ' instalments with 4 due gives eight months after the first. DueDate adds
            ' PaidinstalMent months. Overdue is received minus due, taken only while something is
            ' outstanding: due 1000 against received 600 gives -400. When nothing is outstanding,
            ' no row matches and isnull returns 0.
            tDTemp = OpenDataTable(mSqlStr, "", True)
            If tDTemp.Rows.Count <= 0 Then
                GetVehicleLoanMonthly = Nothing
                Exit Function
            End If
            ' Report 11156 is loaded the same way. Besides the title, branch and user lines, it
            ' has a txtSelection object that is cleared below.
            If objCallReports.GetReport(11156, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) Then
                objCallReports.m_Report.Database.Tables(0).SetDataSource(tDTemp)
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                                "Vehicle Loan Monthly As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                               "" & gStrRepHeader
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                                                  "" & mUserId & " / " & mTerminalId
                ' The selection line is always blank for this report.
                CType(objCallReports.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                blnData = True

                GetVehicleLoanMonthly = objCallReports.m_Report
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVehicleLoanMonthly", g_modName, True)
        End Try
    End Function
End Class
