' Builds three loan-recovery Crystal Reports from the overduehistory, Accounts and Accounttype
' tables. Each public report method builds one SQL string from the requested date and fills a
' DataTable through OpenDataTable. It returns Nothing when no rows come back; otherwise it loads a
' report definition by numeric id, binds the table as the first data source and writes the header,
' user/terminal and title text objects. A constructor must run first: it sets the parser's
' database type and builds the header string that every report writes into txtBrName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine

Public Class clsSynodexReport
    Inherits clsCommon

    Public gOuterJoin As String                                          'gOuterJoin Of Sql String
    Public SqP As clsSqlParser
    ''' <summary>
    ''' Passed to LANVOVEXError in each catch block. No constructor assigns it, so it holds whatever
    ''' a caller has set, or Nothing.
    ''' </summary>
    Public g_modName As String                                           'g_modName used To hold the Module Name
    Private strViewerDetail As String
    Private strError As String = ""

    Private Const CURRENCYCONVERSION As Integer = 0
    Private Const POINTERREP As Integer = 9014
    Private Const POINTERREPSUM As Integer = 9016
    ''' <summary>
    ''' Composed once at construction as bank, branch name, city and state. Setting the branch
    ''' properties later does not rebuild it, so reports keep the values present when the
    ''' constructor finished.
    ''' </summary>
    Private gStrRepHeader As String 'BranchName Header for Report

    ''' <summary>
    ''' Like the three properties below, this stores its value in a gbl-prefixed field rather than a
    ''' field of its own. Reading or writing it therefore works on that shared field.
    ''' </summary>
    Public Property gBranchName() As String                              'Property used To hold the Branch Name
        Get
            gBranchName = gblBranchName
        End Get

        Set(ByVal Value As String)
            gblBranchName = Value
        End Set
    End Property
    Public Property gBranchCity() As String                              'Property used To hold the Branch City
        Get
            gBranchCity = gblBranchCity
        End Get
        Set(ByVal Value As String)
            gblBranchCity = Value
        End Set
    End Property
    Public Property gBankName() As String                                'Property used To hold the Bank Name
        Get
            gBankName = gblBankName
        End Get
        Set(ByVal Value As String)
            gblBankName = Value
        End Set
    End Property
    Public Property gBranchState() As String                             'Property used To hold the Branch State
        Get
            gBranchState = gblBranchState
        End Get
        Set(ByVal Value As String)
            gblBranchState = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends one entry to ClsSociety.log in the folder that the QueryType app setting maps to on
    ''' the web server. Each entry holds a dashed separator, the current time, the function name and
    ''' the query. It needs a live HttpContext because the path goes through Server.MapPath. The
    ''' file handle from FreeFile is opened for append and closed after every entry, so no handle
    ''' stays open between calls.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        Dim intFileHandle As Short
        Dim f1 As String
        intFileHandle = FreeFile()
        f1 = System.Web.HttpContext.Current.Server.MapPath(System.Configuration.ConfigurationManager.AppSettings("QueryType"))

        ' Only the Else branch acts: it creates the folder when it is absent, so the FileOpen
        ' below has a directory to write into.
        If System.IO.Directory.Exists(f1) Then
        Else
            System.IO.Directory.CreateDirectory(f1)
        End If
        FileOpen(intFileHandle, f1 & "\ClsSociety.log", OpenMode.Append)
        PrintLine(intFileHandle, "--------" & vbCrLf & Now & vbCrLf & pFunctionName & vbCrLf & pQuery)
        FileClose(intFileHandle)
    End Sub
    ''' <summary>
    ''' Hands the reporting-server flag to the base class and points the parser at DBaseName. It
    ''' then takes the bank name and the branch name, state and city from the header object, which
    ''' is built with argument 1 and the application's base directory.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewH As New Solroza.General.NewHeader(1, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewH.ClientName1
        gBranchState = objNewH.State
        gBranchCity = objNewH.City
        gBranchName = objNewH.ClientName2
        ' The header is joined only after all four properties are set, so it must stay below them.
        ' For example, bank A, branch B, city C and state D give "A, B, C, D".
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewH = Nothing
    End Sub
    ''' <summary>
    ''' Defaults to not using the reporting server and takes all header details from the header
    ''' object.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub
    ''' <summary>
    ''' Only the bank name comes from the header object here; the branch name, city and state come
    ''' from the arguments. The header string is then built the same way as in the first
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewH As New Solroza.General.NewHeader(1, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewH.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewH = Nothing
    End Sub
    ''' <summary>
    ''' Same as the four-argument constructor, with the reporting-server flag set to False.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        Me.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub
    ''' <summary>
    ''' Compares arrears and recoveries at two snapshots of overduehistory, grouped by account type.
    ''' The earlier snapshot is the latest trndate on or before seven days before mDate. The later
    ''' one is the latest trndate after that point and up to mDate. blnData is set to True only when
    ''' the report loads.
    ''' </summary>
    Public Function GetFormL1(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            ' For an mDate of 14 June, mLastFriday is 7 June. The earlier snapshot is then the
            ' latest history date on or before 7 June, and the later one falls between 8 and 14
            ' June.
            Dim mLastFriday As Date = DateAdd(DateInterval.Day, -7, mDate)
            Dim mQry As String
            Dim mDT As New DataTable
            Dim objRep As New clsCallReport
            ' Derived tables a and c read the earlier snapshot, and b and d the later one; all
            ' four are joined on alphacode, and amounts are divided by 1000. For base type 4, the
            ' absolute clear balance replaces both due and recovered principal. An account type
            ' absent from any one snapshot drops out of the inner join, and the rows are sorted by
            ' actype taken from d.
            mQry = "Select lastarrearprinciple, lastarrearinterest, currentarrearprinciple, currentarrearinterest, " _
                    & " lastrecprinciple,lastrecinterest, currentrecprinciple as currecprinciple, currentrecinterest "
            mQry += " as currecinterest, a.AlphaCode , a.accountname  From ( Select (case when a.Basetype = 4 then " _
                   & " sum(abs(Clearbalance))/1000 else sum(DuePrinciple)/1000 end) as lastarrearprinciple, " _
                   & " sum(dueinterest)/1000 as lastarrearinterest, alphacode, accountname From overduehistory " _
                   & " o,  Accounts a, Accounttype at Where o.acno = A.Acno and a.actype = at.code and trndate = " _
                   & " (Select max(trndate) from overduehistory where trndate <= '" & GetDateStringForSQL(mLastFriday, False) & "') group by a.Basetype ,alphacode, accountname ) a," _
                   & " (Select (case when a.Basetype = 4 then  sum(abs(Clearbalance))/1000 else sum(DuePrinciple)/1000 end) as currentarrearprinciple, " _
                   & " sum(dueinterest)/1000 as currentarrearinterest , alphacode , accountname From overduehistory " _
                   & " o,  Accounts a, Accounttype at Where o.acno = A.Acno and a.actype = at.code and trndate =" _
                   & " (Select  max(trndate) from overduehistory where trndate > '" & GetDateStringForSQL(mLastFriday, False) & "' and " _
                   & " trndate <='" & GetDateStringForSQL(mDate, False) & "') group by a.Basetype ,alphacode,accountname) b," _
                   & " (Select (case when a.Basetype = 4 then sum(abs(Clearbalance))/1000 else sum(RecPrinciple)/1000 " _
                   & " end) as lastrecprinciple, sum(recinterest)/1000 as lastrecinterest , alphacode , accountname " _
                   & " From overduehistory  o, Accounts a, Accounttype at Where o.acno = A.Acno and a.actype = at.code " _
                   & " and trndate = (Select max(trndate) from overduehistory where trndate <= '" & GetDateStringForSQL(mLastFriday, False) & "') group" _
                   & " by a.Basetype ,alphacode,accountname ) c,  (Select (case when a.Basetype = 4 then" _
                   & " sum(abs(Clearbalance))/1000 else sum(RecPrinciple)/1000  end) as currentrecprinciple, sum" _
                   & "(recinterest)/1000 as currentrecinterest , alphacode,  accountname, Actype From overduehistory  o," _
                   & " Accounts a, Accounttype at Where o.acno = A.Acno  and a.actype = at.code and trndate =" _
                   & " (Select max(trndate) from overduehistory where trndate > '" & GetDateStringForSQL(mLastFriday, False) & "' and" _
                   & " trndate <= '" & GetDateStringForSQL(mDate, False) & "') group " _
                   & " by a.Basetype ,alphacode,accountname, Actype) d " _
                   & " Where a.alphacode = b.alphacode And  b.alphacode = c.alphacode And c.alphacode = d.alphacode order by actype"

            mDT = OpenDataTable(mQry, mDT, "", True)
            ' An empty result returns Nothing before any report is loaded, and blnData keeps the
            ' value the caller passed in.
            If mDT.Rows.Count <= 0 Then Return Nothing

            'Select Report to be opened
            If objRep.GetReport(11090, RptFileTypeEnum.CrystalReport, True) = True Then
                ' Reached only when GetReport for id 11090 returns True. Otherwise the function
                ' ends without assigning its result, so it returns Nothing and leaves blnData
                ' unchanged.
                objRep.m_Report.Database.Tables(0).SetDataSource(mDT) 'To set Datasource for the Report
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' The month comes from mDate even though the data uses mLastFriday. A 3 July mDate
                ' is titled July while its earlier snapshot falls in June.
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Form - L - I   Statement of Advance Recovery Outstanding & Overdue Position for the month of " & MonthName(mDate.Month.ToString) & "  (Last Friday)"
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "(Except Cash Credit)"
                GetFormL1 = objRep.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Every failure, including a missing text object in the report definition, leaves
            ' through here as the exception that LANVOVEXError returns.
            Throw LANVOVEXError(ex, "GetFormL1", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives one row per account type that has overduehistory rows for accounts of base type 4 or
    ''' 5. Account types are matched to history rows by casting the account number to text and
    ''' reading three characters starting at position 5. Target and the first recovered pair use the
    ''' latest trndate before the month starts; the later pairs use the latest trndate from the
    ''' first of the month to mDate.
    ''' </summary>
    Public Function GetRecoveryPerformaReport(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            ' The first day of mDate's month separates the opening position from the month's
            ' activity. For an mDate of 18 June 2024 this is 1 June 2024, so the opening figures
            ' come from the last history date up to 31 May.
            Dim mSumStartDate As Date = DateSerial(mDate.Year, mDate.Month, 1)
            Dim mQry As String
            Dim mDT As New DataTable
            Dim objRep As New clsCallReport
            ' Each column is a correlated subquery that first finds the max trndate for the
            ' account type, then sums the history rows at that date. If an account type has no
            ' history in a period, its subquery sum is null.
            mQry = "Select at.accountname , at.code, " _
                   & " (Select sum(p.dueprinciple) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code and trndate =" _
                   & " (Select max(trndate) from overduehistory p where " & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) = at.code " _
                   & " and trndate < '" & GetDateStringForSQL(mSumStartDate, False) & "')) as Target, " _
                   & " (Select sum(q.recprinciple) from overduehistory q where cast(" & GetSubStringForSQL() & "(cast(q.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate = (Select max(trndate) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate < '" & GetDateStringForSQL(mSumStartDate, False) & "')) as RecPrinciple, " _
                   & " (Select sum(q.recinterest) from overduehistory q where cast(" & GetSubStringForSQL() & "(cast(q.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate = (Select max(trndate) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate < '" & GetDateStringForSQL(mSumStartDate, False) & "')) " _
                   & " as recinterest,  " _
                   & " (Select sum(r.recprinciple) from overduehistory r where cast(" & GetSubStringForSQL() & "(cast(r.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate = (Select max(trndate) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate between '" & GetDateStringForSQL(mSumStartDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "')) as RecPrinciple, " _
                   & " (Select sum(r.recinterest) from overduehistory r where cast(" & GetSubStringForSQL() & "(cast(r.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate = (Select max(trndate) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate between '" & GetDateStringForSQL(mSumStartDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "') )" _
                   & " as recinterest , " _
                   & " (Select sum(s.recprinciple) from overduehistory s where cast(" & GetSubStringForSQL() & "(cast(s.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate = (Select max(trndate) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate between '" & GetDateStringForSQL(mSumStartDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "')) as RecPrinciple , " _
                   & " (Select sum(s.recinterest) from overduehistory s where cast(" & GetSubStringForSQL() & "(cast(s.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate = (Select max(trndate) from overduehistory p where cast(" & GetSubStringForSQL() & "(cast(p.acno as varchar(20)),5,3) as integer) = at.code" _
                   & " and trndate between '" & GetDateStringForSQL(mSumStartDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "')) as recinterest " _
                   & "  from overduehistory z , Accounts a, Accounttype at where at.code = a.actype and z.Acno = a.Acno" _
                   & " and a.basetype in (4,5) group by at.code,at.accountname"
            mDT = OpenDataTable(mQry, mDT, "", True)
            ' With no rows, Nothing is returned and blnData keeps its incoming value.
            If mDT.Rows.Count <= 0 Then Return Nothing
            'Select Report to be opened
            If objRep.GetReport(11091, RptFileTypeEnum.CrystalReport, True) = True Then
                ' Runs only when report definition 11091 loads. The table is bound before the text
                ' objects are set, and either step raises into the catch below if the definition
                ' lacks the named objects.
                objRep.m_Report.Database.Tables(0).SetDataSource(mDT) 'To set Datasource for the Report
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Performa for Monthly Statement of Recovery for the month of " & MonthName(mDate.Month)
                ' Labels follow the year in which the April-March financial year of mDate starts.
                ' For a date in June 2024 they read "01.04.2024" and "March -2024".
                Dim mFinYear As Integer = If(mDate.Month < 4, mDate.Year - 1, mDate.Year)
                ' For a date in February 2025 the month is below 4, so mFinYear is 2024 and the
                ' text reads "from 01.04.2024".
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtTotalrecovery"), TextObject).Text = "Total Recovery camps Organised from 01.04." & mFinYear.ToString + " to the end of this month."
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtTarget"), TextObject).Text = "Target for Recovery upto March -" & mFinYear.ToString
                GetRecoveryPerformaReport = objRep.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError under this method's name.
            Throw LANVOVEXError(ex, "GetRecoveryPerformaReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds a per-account demand, collection and balance register for loans with LoanType 4 whose
    ''' account type has base type 4 or 5. Opening dues are read on the day before the month starts,
    ''' and current dues and receipts on mCurDate.
    ''' </summary>
    Public Function GetSocietyWiseReport(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            Dim mCurDate As Date
            Dim mStartDate As Date = DateSerial(mDate.Year, mDate.Month, 1)
            ' When mDate is the working date, figures are taken as of that day. Otherwise they
            ' come from the month's last day: an mDate of 10 Feb 2024 that is not the working date
            ' gives 29 Feb 2024, because DaysInMonth counts the leap day.
            If mDate = mWorkingDate Then
                mCurDate = mDate
            Else
                mCurDate = DateSerial(mDate.Year, mDate.Month, DateTime.DaysInMonth(mDate.Year, mDate.Month))
            End If
            Dim mQry As String
            Dim mDT As New DataTable
            Dim objRep As New clsCallReport
            ' adprinciple and adinterest use the day before mStartDate, for example 31 May for a
            ' June mDate, and default to 0 through the null wrapper. The advance columns subtract
            ' due from received and floor the result at 0. For example, 1500 received against 1200
            ' due gives 300, and against 2000 due gives 0. Grouping by account number and name
            ' gives one row per account, with the account number also returned as acno1.
            mQry = "Select z.acno as acno1, z.acno, name, (Select " & GetIsNullForSQL() & "(sum(DuePrinciple),0) from overduehistory r " _
                   & " where r.acno = z.acno and trndate = '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, mStartDate), False) & "') as adprinciple, " _
                   & " (Select " & GetIsNullForSQL() & "(sum(DuePrinciple),0)" _
                   & " from overduehistory r" _
                   & " where r.acno = z.acno and trndate = '" & GetDateStringForSQL(mCurDate, False) & "') as cdprinciple," _
                   & " (Select " & GetIsNullForSQL() & "(sum(recPrinciple),0)" _
                   & " from  overduehistory r" _
                   & " where r.acno = z.acno and trndate = '" & GetDateStringForSQL(mCurDate, False) & "') as adreceived, " _
                   & " (Select case when ((sum(recprinciple) - sum(DuePrinciple))< 0 ) " _
                   & " then 0 else (sum(recprinciple) - sum(DuePrinciple)) end" _
                   & " from overduehistory r" _
                    & " where r.acno =  z.acno and trndate = '" & GetDateStringForSQL(mCurDate, False) & "') as advcollection ," _
                   & " (Select " & GetIsNullForSQL() & "(sum(Dueinterest),0) " _
                   & " from overduehistory r" _
                   & " where r.acno = z.acno and trndate = '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, mStartDate), False) & "') as adinterest," _
                   & " (Select " & GetIsNullForSQL() & "(sum(Dueinterest),0)" _
                   & " from overduehistory r" _
                   & " where r.acno = z.acno and  trndate = '" & GetDateStringForSQL(mCurDate, False) & "') as cdinterest," _
                   & " (Select " & GetIsNullForSQL() & "(sum(recinterest),0)" _
                   & " from  overduehistory r" _
                   & " where r.acno = z.acno and trndate = '" & GetDateStringForSQL(mCurDate, False) & "') as adcinterest, " _
                   & " (Select case when ((sum(recinterest) - sum(dueinterest))< 0 )" _
                   & " then 0 else  (sum(recinterest) - sum(dueinterest)) " _
                   & " end" _
                   & " from overduehistory r" _
                   & " where r.acno = z.acno and trndate = '" & mCurDate.ToString(SQLDATEFORMAT(False)) & "')as advicollection  " _
                   & " from overduehistory z, Accounts a, accounttype t" _
                   & " where z.Acno = a.acno and LoanType = 4 and  a.actype = t.code and " _
                   & " t.basetype in (4,5)" _
                   & " group by Z.acno,name"
            mDT = OpenDataTable(mQry, mDT, "", True)
            ' No matching accounts means Nothing is returned and no report is loaded.
            If mDT.Rows.Count <= 0 Then Return Nothing
            'Select Report to be opened
            If objRep.GetReport(11092, RptFileTypeEnum.CrystalReport, True) = True Then
                ' Report id 11092 is used only when GetReport returns True; otherwise the result
                ' stays Nothing.
                objRep.m_Report.Database.Tables(0).SetDataSource(mDT) 'To set Datasource for the Report
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' The title spans two lines. Under an English culture, an mDate in March 2024
                ' gives a second line reading " For the Month of March-2024".
                CType(objRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Society Wise Demand, Collection and Balance register of Loans" & vbCrLf & " For the Month of " & MonthName(mDate.Month.ToString) & "-" & mDate.Year.ToString
                GetSocietyWiseReport = objRep.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError under this method's name.
            Throw LANVOVEXError(ex, "GetSocietyWiseReport", g_modName, True)
        End Try
    End Function
End Class
