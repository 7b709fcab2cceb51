' Builds Crystal Reports documents for a banking society from SQL that is put together as text: a
' nominal-member and loan-account register, a vehicle-security register, a premises-security
' register and a gender-wise deposit register. Each report method follows the same sequence. It
' builds the query from its selection arguments, fills a DataTable through OpenDataTable, loads a
' report template by numeric id through clsCallReport.GetReport, binds the table and writes the
' title, branch header, user/terminal and selection text into named text objects. A method returns
' Nothing when the query yields no rows or the template cannot be loaded, and it sets the ByRef
' blnData flag to True only on success. NumericInList checks the comma-separated code lists that
' the gender-wise report puts into SQL IN clauses.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VstlCKBarcode128.ITZCKBarcode
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsSociety
    Inherits clsCommon


#Region "Reports"

    ''' <summary>
    ''' Gives one of two report templates depending on mReportType. Type 1 lists nominal members
    ''' from AccountMaster by membership date. Any other type uses Accounts: either an account list
    ''' bounded by account or customer number (mReportId = 1), or a nominal member list bounded by
    ''' membership date. mFromDate and mToDate are Objects that go through GetDateStringForSQL for
    ''' SQL and through CDate for the caption, so a value CDate cannot convert fails when the
    ''' caption is built.
    ''' </summary>
    Public Function DCBLoanAcSystem(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, _
                                   ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
                                    ByVal mWorkingDate As Date, ByVal mRptAcWise As Boolean, _
                                     ByVal mFromDate As Object, ByVal mToDate As Object, ByVal mReportId As Integer, _
                                     ByVal mReportType As Integer, ByVal mSelection As Integer, ByVal mMemberType As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' A new clsCallReport is made on each call, so the ReportDocument returned belongs to that
        ' instance and is not shared between calls.
        Dim rptObj As New clsCallReport
        Dim dtTemp As New DataTable

        Try
            Dim StrSQL As String
            ' Report type 1 works from AccountMaster and Customer, left-joined to occupation, and
            ' always uses template 11024. Every other type uses Accounts and template 11023.
            If mReportType = 1 Then '2010series
                ' The account columns are constants (0, 0, ''), so Distinct collapses a customer
                ' who holds several matching accounts to one row. datediff(yyyy, ...) against the
                ' working date counts calendar-year boundaries crossed, not completed years. The
                ' "o.code =* C.Occupation" outer join keeps customers whose occupation code has no
                ' match in the occupation table.
                StrSQL = "Select Distinct 0 as AcNo, 0 as AcType,'' as AlphaCode,C.Code as CustNo,C.Name,C.MemberNo as Number, " & _
                    "C.MemberShipDate as NMDate,C.MemberFees as NMFees,C.RefAcNo as RefAcNo,n.code as CType " & _
                    " , '' as accountname,c.opendate,datediff(yyyy,birthdate,'" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "') as age," & _
                    "o.descr as occupation,radd1,radd2,radd3,rcity,rpin,c.operator,c.supervisor " & _
                    " from AccountMaster A,AccountType T,MemberType N,Customer C  ,occupation o  Where " & _
                    "a.CustNo = C.code And C.MemberType = n.code And a.AcType = T.code " & _
                    "And o.code =* C.Occupation  and " & GetIsNullForSQL() & "(A.Status,0) <> 9"

                ' Every branch of this method limits rows to MemberType 2. The caption text below
                ' calls this nominal membership.
                StrSQL = StrSQL & " and c.Membertype = 2 "
                StrSQL = StrSQL & " and C.MemberShipDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'"

                ' mSelection 1 keeps accounts whose type has BaseType 2, 3 or 6. Any other value
                ' keeps BaseType 4 or 5. ORDER BY is appended here, so no filter may be added to
                ' StrSQL after this point.
                If mSelection = 1 Then
                    StrSQL = StrSQL & " and T.BaseType in (2,3,6) Order by C.MemberNo "
                Else
                    StrSQL = StrSQL & " and T.BaseType in (4,5) Order by C.MemberNo "
                End If
                dtTemp = OpenDataTable(StrSQL, "", True)
                ' An empty result returns Nothing before any template is loaded, and blnData stays
                ' whatever the caller passed in.
                If dtTemp.Rows.Count <= 0 Then Return Nothing
                If rptObj.GetReport(11024, EnumClass.RptFileTypeEnum.CrystalReport, True) Then  'Loan A/C System 2010series
                    rptObj.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle1"), TextObject).Text = "Nominal Member Register (Details)"
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtBrName1"), TextObject).Text = gStrRepHeader
                    ' mReportId = 1 shows GroupHeaderSection1 of template 11024, and any other
                    ' value hides it. The data and the other captions are the same either way.
                    If mReportId = 1 Then
                        rptObj.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                    Else
                        rptObj.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                    End If
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtUser1"), TextObject).Text = mUserId + " / " & mTerminalId
                    ' The caption uses a fixed dd/MM/yyyy format, whatever format the SQL date
                    ' string uses.
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection1"), TextObject).Text = "MemberType : Nominal Date From : " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy")
                Else
                    Return Nothing
                End If
            Else
                ' With mReportId = 1 the range mFromNo..mToNo is applied to account numbers or to
                ' customer numbers (see mRptAcWise), and the membership date arguments are
                ' ignored. Any other mReportId ignores the number range and filters on membership
                ' date instead.
                If mReportId = 1 Then
                    StrSQL = "Select A.Acno as AcNo,A.AcType,T.AlphaCode,A.CustomerNumber," & _
                         "A.Name,C.MemberNo as Number,C.MemberShipDate as NMDate, C.MemberFees as NMFees," & _
                         "C.RefAcNo as RefAcNo,c.Membertype as CType,t.accountname " & _
                         "from Accounts A,AccountType T,Customer C   Where (A.CustomerNumber = C.Code And C.MemberType = 2 " & _
                         "And A.AcType = T.Code And " & GetIsNullForSQL() & "(A.Status,0) <> 9) "
                    ' Both bounds are inclusive. For example, mFromNo = 100 and mToNo = 120 with
                    ' mRptAcWise True keeps accounts 100 through 120, ordered by member number
                    ' rather than by account number.
                    If mRptAcWise = True Then
                        StrSQL = StrSQL & " and A.Acno >= " & mFromNo & " and  A.Acno <= " & mToNo & " Order by C.MemberNo"
                    Else
                        StrSQL = StrSQL & " and A.CustomerNumber >= " & mFromNo & " and  A.CustomerNumber <= " & mToNo & " Order by C.MemberNo"

                    End If
                Else
                    ' Gives the same constant-column, Distinct, one-row-per-customer shape as the
                    ' type-1 query, but reads from Accounts and has no occupation, age or address
                    ' columns. It fills the second layout of template 11023.
                    StrSQL = " Select Distinct 0 as AcNo, 0 as AcType,'' as AlphaCode,C.Code as CustNo,C.Name,C.MemberNo as Number," & _
                        "C.MemberShipDate as NMDate,C.MemberFees as NMFees,C.RefAcNo as RefAcNo,n.code as CType,'' as accountname  " & _
                        " from Accounts A,AccountType T,MemberType N,Customer C  Where A.CustomerNumber = C.Code and C.MemberType = N.Code and A.AcType = T.Code and " & GetIsNullForSQL() & "(A.Status,0) <> 9 "

                    StrSQL = StrSQL & " and C.MemberType  = 2"
                    ' Two separate >= and <= conditions give the same inclusive range as the
                    ' BETWEEN used in the type-1 query.
                    StrSQL = StrSQL & " and C.MemberShipDate >='" & GetDateStringForSQL(mFromDate, False) & "'"
                    StrSQL = StrSQL & " and C.MemberShipDate <='" & GetDateStringForSQL(mToDate, False) & "'"
                    If mSelection = 1 Then
                        StrSQL = StrSQL & " and T.BaseType in (2,3,6) order by C.MemberNo"
                    Else
                        StrSQL = StrSQL & " and T.BaseType in (4,5) order by C.MemberNo"
                    End If

                End If
                dtTemp = OpenDataTable(StrSQL, "", True)
                If dtTemp.Rows.Count <= 0 Then Return Nothing
                ' Template 11023 holds two layouts. Section pairs 1 and 2 are suppressed or shown
                ' below so that only the layout that matches the query shape prints.
                If rptObj.GetReport(11023, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing 'Loan A/C System 2010series
                rptObj.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                ' The account-list layout uses PageHeaderSection1/DetailSection1 and the text
                ' objects without a suffix. The member-register layout uses section pair 2 and the
                ' text objects ending in 1. The object names written must match the layout left
                ' visible.
                If mReportId = 1 Then
                    rptObj.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                    rptObj.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    rptObj.m_Report.ReportDefinition.Sections("PageHeaderSection2").SectionFormat.EnableSuppress = True
                    rptObj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Nominal Account Type List" & IIf(mRptAcWise, " Account wise", " Customer wise") & " As on Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " & mTerminalId
                    If mRptAcWise = True Then
                        CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From : " & mFromNo & " To " & mToNo
                    Else
                        CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Customer No From : " & mFromNo & " To " & mToNo
                    End If
                    ' The "Type" formula field is set to 0 for the account-list layout and to 1
                    ' for the member-register layout, so formulas inside the template can tell the
                    ' two apart.
                    rptObj.m_Report.DataDefinition.FormulaFields("Type").Text = 0
                Else
                    rptObj.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                    rptObj.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    rptObj.m_Report.ReportDefinition.Sections("PageHeaderSection2").SectionFormat.EnableSuppress = False
                    rptObj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle1"), TextObject).Text = "Nominal Member Register"
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtBrName1"), TextObject).Text = gStrRepHeader
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtUser1"), TextObject).Text = mUserId + " / " & mTerminalId
                    CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection1"), TextObject).Text = "MemberType : Nominal Date From : " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy")
                    rptObj.m_Report.DataDefinition.FormulaFields("Type").Text = 1

                End If
            End If


            ' The result and blnData are set only after every caption has been written, so a
            ' failure partway leaves blnData unchanged.
            DCBLoanAcSystem = rptObj.m_Report : blnData = True
        Catch ex As Exception
            ' Any failure, including a missing report object name or a bad date conversion, is
            ' rethrown as the exception LANVOVEXError builds from the original error, the method
            ' name and g_modName.
            Throw LANVOVEXError(ex, "DCBLoanAcSystem", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists vehicle security records, with every VehicleSecurity column, for accounts in the
    ''' inclusive range mFromNo..mToNo. Both the security row and its account must have a status
    ''' other than 9. It uses template 11025.
    ''' </summary>
    Public Function DCBVehicleLoanTypeWiseReport(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, _
                                      ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                      ByVal mReportOption As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rptObj As New clsCallReport
        Dim dtTemp As New DataTable
        Try
            Dim StrSQL As String

            ' a.* brings every VehicleSecurity column into the DataTable, so the template's field
            ' names have to match that table's columns.
            StrSQL = "select b.Alphacode,c.Name,a.*,b.accountname " & _
                     " from VehicleSecurity a,Accounttype b,Accounts c   Where(c.actype = b.code And a.acno = c.acno And " & GetIsNullForSQL() & "(c.status,0) <> 9 And " & GetIsNullForSQL() & "(a.status,0) <> 9) and a.acno between " & mFromNo & " and " & mToNo & " order by a.acno"

            dtTemp = OpenDataTable(StrSQL, "", True)
            ' Returns Nothing when there are no rows, without touching blnData, just as the other
            ' report methods do.
            If dtTemp.Rows.Count <= 0 Then Return Nothing

            If rptObj.GetReport(11025, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing
            rptObj.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vehicle Register (Individial) As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Acno Between " & mFromNo & " - " & mToNo
            DCBVehicleLoanTypeWiseReport = rptObj.m_Report : blnData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBVehicleLoanTypeWiseReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists premises security rows with their value and area for accounts in the inclusive range
    ''' mFromNo..mToNo, using template 11026.
    ''' </summary>
    Public Function DCBPremisesSecurityWiseReport(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal mUserId As String,
                                                      ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rptObj As New clsCallReport
        Dim dtTemp As New DataTable
        Try
            Dim StrSQL As String

            ' Unlike the vehicle report, this query has no status condition on either table. Rows
            ' are joined to Accounts and AccountType only to get the customer name, the type code
            ' and the account name.
            StrSQL = "select a.acno as acno,a.SerialNumber,c.Name,a.SecurityValue,a.area,b.alphacode,c.Name,b.accountname  " & _
                     " from premisessecurity a,accounttype b,accounts c Where c.actype = b.code And a.Acno = c.Acno " & _
                      " and  a.acno between " & mFromNo & " and " & mToNo & " Order by c.acno"

            dtTemp = OpenDataTable(StrSQL, "", True)
            If dtTemp.Rows.Count <= 0 Then Return Nothing
            If rptObj.GetReport(11026, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing
            rptObj.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Premises Register As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Acno Between " & mFromNo & " - " & mToNo
            DCBPremisesSecurityWiseReport = rptObj.m_Report : blnData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBPremisesSecurityWiseReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Deposit register by customer gender over a deposit-date range, limited to account types with
    ''' BaseType 6. mDetail True gives one row per deposit (template 11027). Otherwise counts and
    ''' sums per sex are produced, one row per account type when mReportId = 1 and one row per
    ''' customer otherwise (template 11028). mAcType is a comma-separated code list that is checked
    ''' by NumericInList and added as an IN filter.
    ''' </summary>
    Public Function DCBGenderWiseDepositReport(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, _
                                                    ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                                    ByVal mDetail As Boolean, ByVal mReportId As Integer, ByVal mGender As Integer, ByVal mAcType As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rptObj As New clsCallReport
        Dim dtTemp As New DataTable
        Try
            Dim StrSQL As String

            ' In detail mode the two mReportId queries select the same columns and conditions.
            ' mReportId only changes the IN filter and the sort order added later.
            If mDetail = True Then
                If mReportId = 1 Then

                    StrSQL = "Select d.Depositnumber,D.AcNo as AcNo,A.Name,D.DepositAmount,C.Sex,D.Scheme," & _
                                "T.AlphaCode,T.Code,T.AccountName from DepositMaster D,Customer C," & _
                                "AccountType T , Accounts A " & _
                            "Where A.Acno = d.Acno and A.CustomerNumber = C.Code And D.Scheme = T.Code And " & GetIsNullForSQL() & _
                            "(D.Status,0) <> 9 and T.BaseType in (6) and d.depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'"

                Else
                    StrSQL = "Select d.Depositnumber,D.AcNo as AcNo,A.Name,D.DepositAmount,C.Sex,D.Scheme," & _
                                     "T.AlphaCode,T.code,T.AccountName " & _
                                     "from DepositMaster D,Customer C,AccountType T, Accounts A " & _
                                      " Where A.Acno = D.Acno and A.CustomerNumber = C.Code And D.Scheme = T.Code And " & GetIsNullForSQL() & "(D.Status,0) <> 9 and T.BaseType in (6)" & _
                                       " and d.depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'"

                End If
                ' mGender 1 keeps 'M', 2 keeps 'F', and any other value keeps both. Rows whose Sex
                ' is neither 'M' nor 'F' are left out even in the "both" case.
                If mGender = 1 Then
                    StrSQL = StrSQL & " And C.Sex = 'M' "
                ElseIf mGender = 2 Then
                    StrSQL = StrSQL & " And C.Sex = 'F' "
                Else
                    StrSQL = StrSQL & " And (C.Sex = 'F' OR C.SEX='M') "
                End If
            Else
                ' Summary mode has separate SQL Server and Oracle text because the outer joins are
                ' written differently: "=*" for SQL Server, "(+)" for Oracle. In both, two
                ' subqueries add up deposit amounts and count deposits, one for female and one for
                ' male customers.
                If mReportId = 1 Then
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        ' Each subquery groups by scheme. The outer joins keep every BaseType 6
                        ' account type even when it has no deposits from one sex, and in that case
                        ' MAC/MDeposit or FAC/FDeposit come back null. For example, a scheme with
                        ' 3 female deposits totalling 5000 and no male ones gives FAC 3, FDeposit
                        ' 5000, and nulls for M.
                        StrSQL = " Select AccountName,M.MAC,M.Mdeposit,F.FAC,F.FDeposit " & _
                                " From AccountType A, " & _
                                " (Select Sum(DepositAmount) as FDeposit,Count(D.AcNo) as FAC,D.Scheme from Accounts A ,DepositMaster D,Customer C  " & _
                                " where A.Acno = D.Acno and A.CustomerNumber = C.Code and  " & GetIsNullForSQL() & "(D.Status,0) <> 9 and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                                "and C.Sex = 'F' Group by D.Scheme) F,  " & _
                                " (Select Sum(DepositAmount) as MDeposit,Count(D.AcNo) as MAC,D.Scheme from Accounts A, DepositMaster D,Customer C  " & _
                                "   where A.Acno = D.Acno and A.CustomerNumber = C.Code and  " & GetIsNullForSQL() & "(D.Status,0) <> 9 and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                                "and C.Sex = 'M' Group by D.Scheme) M  " & _
                                " Where M.Scheme =* A.Code and F.Scheme =* A.Code and A.BaseType in (6) "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' This is the Oracle form of the per-scheme summary. It uses nvl in place
                        ' of GetIsNullForSQL and puts (+) on the subquery columns to keep every
                        ' account type row.
                        StrSQL = "  Select AccountName,M.MAC,M.Mdeposit,F.FAC,F.FDeposit  "
                        StrSQL = StrSQL & " From AccountType A,  "
                        StrSQL = StrSQL & " (Select Sum(DepositAmount) as FDeposit,Count(D.AcNo) as FAC,D.Scheme from Accounts A ,DepositMaster D,Customer C   "
                        StrSQL = StrSQL & " where A.Acno = D.Acno and A.CustomerNumber = C.Code and  nvl(D.Status,0) <> 9  "
                        StrSQL = StrSQL & " and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and "
                        StrSQL = StrSQL & " '" & GetDateStringForSQL(mToDate, False) & "'  "
                        StrSQL = StrSQL & " and C.Sex = 'F' Group by D.Scheme) F,   "
                        StrSQL = StrSQL & " (Select Sum(DepositAmount) as MDeposit,Count(D.AcNo) as MAC,D.Scheme from Accounts A, DepositMaster D,Customer C   "
                        StrSQL = StrSQL & "   where A.Acno = D.Acno and A.CustomerNumber = C.Code and  nvl(D.Status,0) <> 9  "
                        StrSQL = StrSQL & "   and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                                            " and '" & GetDateStringForSQL(mToDate, False) & "'  "
                        StrSQL = StrSQL & "   and C.Sex = 'M' Group by D.Scheme) M   "
                        StrSQL = StrSQL & " Where M.Scheme(+) = A.Code and F.Scheme(+) = A.Code and A.BaseType in (6)  "

                    End If

                Else
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                        ' The per-customer summary takes names from Customer, and the subqueries
                        ' return totals that are outer-joined on customer code.
                        StrSQL = " Select Name as AccountName,M.MAC,M.Mdeposit,F.FAC,F.FDeposit " & _
                                  " From Customer A, " & _
                                  " (Select Sum(DepositAmount) as FDeposit,Count(D.AcNo) as FAC,A.CustomerNumber " & _
                                  "from Accounts A, DepositMaster D,Customer C  " & _
                                   " where A.Acno =D.Acno and A.CustomerNumber = C.Code " & _
                                    "and  " & GetIsNullForSQL() & "(D.Status,0) <> 9 and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                                   "and C.Sex = 'F' Group by D.CustNo) F, " & _
                                  "  (Select Sum(DepositAmount) as MDeposit,Count(D.AcNo) as MAC,A.CustomerNumber " & _
                                   "from Accounts A, DepositMaster D,Customer C  " & _
                                    " where A.Acno = D.Acno and A.CustomerNumber = C.Code " & _
                                    "and  " & GetIsNullForSQL() & "(D.Status,0) <> 9 and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                                     "and C.Sex = 'M' Group by D.CustomerNumber) M  " & _
                                    " Where M.CustNo =* A.Code and F.CustNo =* A.Code and A.BaseType in (6) "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                        ' Oracle version of the per-customer summary, grouped by CustomerNumber
                        ' within each sex.
                        StrSQL = "  Select Name as AccountName,M.MAC,M.Mdeposit,F.FAC,F.FDeposit  "
                        StrSQL = StrSQL & " From Customer A,  "

                        StrSQL = StrSQL & " (Select Sum(DepositAmount) as FDeposit,Count(D.AcNo) as FAC,A.CustomerNumber  "
                        StrSQL = StrSQL & " from Accounts A, DepositMaster D,Customer C   "
                        StrSQL = StrSQL & " where A.Acno =D.Acno and A.CustomerNumber = C.Code and  nvl(D.Status,0) <> 9  "
                        StrSQL = StrSQL & " and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  "
                        StrSQL = StrSQL & " and C.Sex = 'F' Group by CustomerNumber) F,   "
                        StrSQL = StrSQL & " ( "
                        StrSQL = StrSQL & " Select Sum(DepositAmount) as MDeposit,Count(D.AcNo) as MAC,A.CustomerNumber  "
                        StrSQL = StrSQL & " from Accounts A, DepositMaster D,Customer C   "
                        StrSQL = StrSQL & " where A.Acno = D.Acno and A.CustomerNumber = C.Code and  nvl(D.Status,0) <> 9  "
                        StrSQL = StrSQL & " and depositdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  "
                        StrSQL = StrSQL & " and C.Sex = 'M' Group by "
                        StrSQL = StrSQL & " CustomerNumber ) M    "
                        StrSQL = StrSQL & " Where M.CustomerNumber(+) = A.Code and F.CustomerNumber(+) = A.Code and A.BaseType in (6)  "

                    End If
                End If
            End If
            ' The IN filter is added after the WHERE clause, so it narrows the outer query. Detail
            ' mode with mReportId = 1 filters deposit schemes, other detail runs filter customer
            ' codes, and summary runs filter the outer alias A. NumericInList throws before any
            ' query runs if the list holds something that is not a number.
            If mDetail = True Then
                If mReportId = 1 Then
                    StrSQL = StrSQL & " And D.Scheme in (" & NumericInList(mAcType) & ")"
                Else
                    StrSQL = StrSQL & " And C.Code in (" & NumericInList(mAcType) & ")"
                End If

            Else
                If mReportId = 1 Then
                    StrSQL = StrSQL & " And A.Code in (" & NumericInList(mAcType) & ")"
                Else
                    StrSQL = StrSQL & " And A.Code in (" & NumericInList(mAcType) & ")"
                End If
            End If
            ' Detail rows are sorted by account (mReportId = 1) or by customer, and summary rows
            ' by A.Code. The deposit-number key below must follow the ORDER BY added here.
            If mReportId = 1 Then
                If mDetail = True Then
                    StrSQL = StrSQL & " order by d.acno "
                Else
                    StrSQL = StrSQL & " order by A.Code "
                End If
            Else
                If mDetail = True Then
                    StrSQL = StrSQL & " order by C.Code "
                Else
                    StrSQL = StrSQL & " order by A.Code "
                End If
            End If
            ' For detail mode, adds deposit number as a second sort key, so several deposits on
            ' one account or customer print in deposit-number order.
            If mDetail = True Then
                StrSQL = StrSQL & " ,d.Depositnumber"
            End If
            dtTemp = OpenDataTable(StrSQL, "", True)
            If dtTemp.Rows.Count <= 0 Then Return Nothing
            ' The detail and summary templates are separate files, but both must contain the four
            ' text objects filled below.
            If mDetail = True Then
                If rptObj.GetReport(11027, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing
            Else
                If rptObj.GetReport(11028, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing
            End If
            rptObj.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Gender Wise Deposit Register As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
            CType(rptObj.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date Between " & mFromDate.ToString("dd/MM/yyyy") & " - " & mToDate.ToString("dd/MM/yyyy")
            ' blnData becomes True only once the report is bound and captioned. Every earlier
            ' return of Nothing leaves it as the caller set it.
            DCBGenderWiseDepositReport = rptObj.m_Report : blnData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBGenderWiseDepositReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Checks a comma-separated list and returns it re-joined with trimmed items. Each item must
    ''' parse as an invariant-culture decimal with an optional leading sign and decimal point,
    ''' either bare or inside one pair of single quotes. For example, " 12, '13' " returns
    ''' "12,'13'". A quoted item keeps its quotes in the output, because only the check strips them.
    ''' Any item that fails to parse throws ArgumentException naming the whole list.
    ''' </summary>
    Private Function NumericInList(ByVal mList As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        ' Appending "" turns Nothing into an empty string. That splits into one empty item, which
        ' fails the parse, so a null or empty list throws instead of producing an empty IN clause.
        ' "1,,2" throws for the same reason.
        For Each item As String In CStr(mList & "").Split(","c)
            Dim s As String = item.Trim()
            Dim inner As String = s
            ' Only one outer pair of quotes is removed, and the length check stops a lone "'" from
            ' being treated as a quoted empty value. The text inside the quotes is trimmed again,
            ' so "' 7 '" passes the check.
            If inner.Length >= 2 AndAlso inner.StartsWith("'") AndAlso inner.EndsWith("'") Then inner = inner.Substring(1, inner.Length - 2).Trim()
            Dim num As Decimal
            ' Thousands separators, exponents and currency symbols are not among the allowed
            ' styles, so "1,000" cannot arrive here as one item and "1e3" fails.
            If Not Decimal.TryParse(inner, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, num) Then
                Throw New ArgumentException("Invalid code list: " & mList)
            End If
            ' The trimmed original text is stored rather than num, so the number is not
            ' reformatted. For example, "05" stays "05" and "-2.50" stays "-2.50".
            items.Add(s)
        Next
        ' The items are joined with bare commas and no spaces, ready to go straight between the
        ' parentheses of the callers' IN clauses.
        Return String.Join(",", items.ToArray())
    End Function


#End Region

End Class
