' Builds three Crystal Reports documents for the banking reports: a cheque book issue register, a
' token list and a list of customers holding more than one account. Each method follows the same
' path. It loads a template through clsCallReport.GetReport and builds SQL by joining filter
' values into a string. It then fills a DataTable with OpenDataTable, logs the SQL with AddToLog
' and binds the table to the report's first database table. Header and footer text is set inside
' an inner Try that ignores errors, so a template missing a named object still returns data. An
' empty result returns Nothing, and other exceptions are rethrown through LANVOVEXError under the
' method's name.
#Region "Imports"
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions.Utility
#End Region
Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Reports Code Part : 6"
    ''' <summary>
    ''' Produces the cheque book issue register for supervised issues within the page,
    ''' cheque-number, date, and optional account and base-type ranges, sorted by mOrderBy. When the
    ''' template has subreports, it adds a per-account-type count. mShowSecondDate adds region dates
    ''' and an extra column, but only when the loaded report type is not summary. iDetail and
    ''' iSummary go into report formula fields.
    ''' </summary>
    Public Function GetChequeBookReg(ByRef blndata As Boolean, ByVal mOrderBy As Int16, ByVal mStAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mSDate As Date, ByVal mEDate As Date, ByVal mStChq As Integer, ByVal mEndChq As Integer, ByVal mStPage As Int16, ByVal mEndPage As Int16, ByVal mBranchCode As Integer, ByVal iDetail As Integer, ByVal iSummary As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal baseType As Int16 = 0, Optional ByVal mIsForPersonalize As Boolean = False, Optional ByVal personalizeChqOption As Int16 = 0) As ReportDocument
        Dim mySql As String

        Dim dtTable As New DataTable
        Dim DtTmp As DataTable
        Dim TpClsRep As New clsCallReport
        Dim clsDb As New clsSqlServer
        Dim myRpt As ReportDocument
        Dim strCriteria As String
        Dim DateStr As String = ""
        Dim Date2Str As String = ""
        Dim Date3Str As String = ""


        Try

            ' The template has to load first, because later steps read mByteReportType and write
            ' into m_Report; on failure blndata is cleared and Nothing is returned.
            If TpClsRep.GetReport(20, RptFileTypeEnum.File, True) = False Then
                blndata = False
                Return Nothing
            End If

            ' A zero upper bound means no limit: mEndChq 0 becomes 999999999, so BETWEEN mStChq
            ' AND 999999999 covers every cheque number, and mEndPage 0 becomes 100. Start values
            ' are not defaulted, so a zero start simply includes from zero.
            If mEndChq = 0 Then mEndChq = 999999999
            If mEndPage = 0 Then mEndPage = 100

            ' op and sp come from the LEFT OUTER JOINs on users below, so a row whose operator or
            ' supervisor code has no user still appears, with a null alphacode.
            mySql = "select t.alphacode as actype,b.acno as acn,c.name,a.chequenumber  ,a.pages,a.usedpages,a.issueddate, " _
                 & " op.alphacode as optr, sp.alphacode as supr, " _
                 & " a.Indicator,t.CurrencyCode ,a.Particulars "

            ' The oissuedate column depends on the report type. A detail report that wants the
            ' second date gets a correlated lookup of the region date for each issue date. Other
            ' detail reports get an empty string, so the column still exists. Summary reports get
            ' no such column. DateStr, Date2Str and Date3Str only feed the criteria text.
            If mShowSecondDate = True And TpClsRep.mByteReportType <> ReportTypeEnum.rptSummary Then
                Date2Str = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                DateStr = " ( " & GetRegionDateString(mSDate, True, 1, "", True) & " ) "
                Date3Str = " ( " & GetRegionDateString(mEDate, True, 1, "", True) & " ) "
                mySql = mySql & " ,(Select regiondate from regiondatemst where englishdate = a.issueddate) as oissuedate "

            ElseIf TpClsRep.mByteReportType <> ReportTypeEnum.rptSummary Then
                mySql = mySql & " , '' as oissuedate "
            End If

            mySql = mySql & ",a.branchcode"
            ' Personalised mode also joins chequebookrequest on account and page count, requiring
            ' the cheque number to fall inside the request's starting-to-ending range. Only
            ' requests with authorised and asciigenerated both equal to 1 are kept, with a null
            ' counted as 0 through the database-specific function from GetIsNullForSQL.
            If mIsForPersonalize = True Then
                mySql = mySql & " from chequebook a " _
                     & " LEFT OUTER JOIN users op ON a.issuedoperator=op.code " _
                     & " LEFT OUTER JOIN users sp ON a.issuedsupervisor=sp.code " _
                     & " ,accountmaster b,accounts c,accounttype t,chequebookrequest r " _
                     & "  where a.acno = b.acno and a.acno=c.acno and c.actype=t.code and c.CurrencyCode = t.CurrencyCode " _
                     & " and a.acno=r.acno and a.pages=r.pages and a.chequenumber between r.startingchqnumber and  r.EndingChqNumber " _
                     & " and " & GetIsNullForSQL() & "(r.authorised,0)=1 and " & GetIsNullForSQL() & "(r.asciigenerated,0) = 1 "
            Else
                mySql = mySql & " from chequebook a " _
                    & " LEFT OUTER JOIN users op ON a.issuedoperator=op.code " _
                    & " LEFT OUTER JOIN users sp ON a.issuedsupervisor=sp.code " _
                    & " ,accountmaster b,accounts c,accounttype t " _
                    & " where a.acno = b.acno and a.acno=c.acno and c.actype=t.code and c.CurrencyCode = t.CurrencyCode "
            End If

            ' Filters shared by both modes: issuedsupervisor <> 0 keeps only issues a supervisor
            ' has passed; dates are formatted by GetDateStringForSQL and quoted, while numeric
            ' bounds are written straight into the text.
            mySql = mySql + " and a.issuedsupervisor<>0 " _
                 & " And a.pages between " & mStPage & " And " & mEndPage _
                 & " And a.issueddate between '" & GetDateStringForSQL(mSDate, False) _
                 & "' And '" & GetDateStringForSQL(mEDate, False) _
                 & "' and a.chequenumber between " & mStChq & " And " & mEndChq

            ' Any branch other than HOBRANCHCODE limits rows to that branch; HOBRANCHCODE leaves
            ' all branches in.
            If mBranchCode <> HOBRANCHCODE Then
                mySql = mySql & " and a.branchcode = " & mBranchCode
            End If
            If baseType > 0 Then
                mySql = mySql & " And c.basetype=" & baseType
            End If
            ' The account range applies only when both ends are non-zero; for example, mStAcNo 0
            ' with mEndAcNo 500 adds no account filter at all.
            If mStAcNo <> 0 And mEndAcNo <> 0 Then
                mySql = mySql & " And c.acno Between " & mStAcNo _
                      & " And " & mEndAcNo
            End If

            ' Values 0 to 3 pick the sort; any other value leaves the query without ORDER BY.
            If mOrderBy = 0 Then
                mySql = mySql _
                      & " order by a.chequenumber"
            ElseIf mOrderBy = 1 Then
                mySql = mySql _
                         & " order by a.Acno, a.chequenumber"
            ElseIf mOrderBy = 2 Then
                mySql = mySql _
                          & " order by a.IssuedDate"
            ElseIf mOrderBy = 3 Then
                mySql = mySql _
                          & " order by a.Pages"
            End If

            ' The criteria text shows the effective bounds after defaulting, e.g. "cheque No
            ' between 1 And 999999999". When the second date applies, it is rebuilt with the
            ' bracketed region dates after each date.
            strCriteria = " cheque No between " & mStChq & " And " & mEndChq &
              ", Pages between " & mStPage & " And " & mEndPage &
              ", Issued Date between " & mSDate.ToString(SQLDATEFORMAT(False)) & " And " & mEDate.ToString(SQLDATEFORMAT(False)) &
              ", A/c No Between " & mStAcNo & " And " & mEndAcNo &
              ", As On " & mWorkingDate.ToString(SQLDATEFORMAT(False))

            If mShowSecondDate = True And TpClsRep.mByteReportType <> ReportTypeEnum.rptSummary Then
                strCriteria = " cheque No between " & mStChq & " And " & mEndChq &
                 ", Pages between " & mStPage & " And " & mEndPage &
                 ", Issued Date between " & mSDate.ToString(SQLDATEFORMAT(False)) & DateStr & " And " & mEDate.ToString(SQLDATEFORMAT(False)) & Date3Str &
                 ", A/c No Between " & mStAcNo & " And " & mEndAcNo &
                 ", As On " & mWorkingDate.ToString(SQLDATEFORMAT(False)) & Date2Str
            End If


            ' Report objects are looked up by area and name, so a template lacking one throws; the
            ' empty Catch lets the report still be bound and returned. DetailSection1 is shown
            ' only when mShowSecondDate is set, and only for non-summary reports.
            Try
                If mIsForPersonalize = True Then
                    CType(TpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title"), TextObject).Text = "Personalise ChequeBook Issue Register " & strCriteria
                Else
                    CType(TpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title"), TextObject).Text = "ChequeBook Issue Register " & strCriteria
                End If

                CType(TpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text19"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                CType(TpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankBrName"), TextObject).Text = gStrRepHeader
                CType(TpClsRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text18"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")

                If mShowSecondDate = True Then
                    If TpClsRep.mByteReportType <> ReportTypeEnum.rptSummary Then
                        TpClsRep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    End If
                Else
                    If TpClsRep.mByteReportType <> ReportTypeEnum.rptSummary Then
                        TpClsRep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    End If
                End If

            Catch ex As Exception
            End Try

            ' The query runs before the SQL is logged, so an exception from OpenDataTable reaches
            ' the outer Catch without a log entry.
            DtTmp = OpenDataTable(mySql, "", True)
            AddToLog("GetChequeBookReg", mySql)

            If DtTmp.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The main data goes into the first table of the main report; the subreport is bound
            ' separately below.
            TpClsRep.m_Report.Database.Tables(0).SetDataSource(DtTmp)

            ' The count query groups issued cheque books by account type taken from characters 5
            ' to 7 of the account number cast to text. The two branches differ only in SubStr
            ' versus SubString for the database type. It uses the cheque, page, date and
            ' supervisor conditions, not the branch, account, base-type or personalise ones.
            If TpClsRep.m_Report.Subreports.Count > 0 Then

                If DBType = DataBaseTypeEnum.OleDb Then
                    mySql = " Select AT.AccountName, AT.Code, Count(*) As TotalRecord " _
                          & " From ChequeBook CB, AccountType AT, Accounts A " _
                          & " Where SubStr(Cast(CB.AcNo As Varchar(13)),5,3) = AT.Code " _
                          & " And A.Acno = CB.AcNo " _
                          & " And A.CurrencyCode = AT.CurrencyCode " _
                          & " And CB.ChequeNumber Between " & mStChq & " And " & mEndChq _
                          & " And Pages Between " & mStPage & " And " & mEndPage _
                          & " And CB.IssuedDate between '" & GetDateStringForSQL(mSDate, False) _
                          & "' And '" & GetDateStringForSQL(mEDate, False) _
                          & "' And CB.IssuedSupervisor <> 0 " _
                          & " Group By AT.AccountName, AT.Code " _
                          & " Order By AT.Code "
                Else
                    mySql = " Select AT.AccountName, AT.Code, Count(*) As TotalRecord " _
                          & " From ChequeBook CB, AccountType AT, Accounts A " _
                          & " Where SubString(Cast(CB.AcNo As Varchar(13)),5,3) = AT.Code " _
                          & " And A.Acno = CB.AcNo " _
                          & " And A.CurrencyCode = AT.CurrencyCode " _
                          & " And CB.ChequeNumber Between " & mStChq & " And " & mEndChq _
                          & " And Pages Between " & mStPage & " And " & mEndPage _
                          & " And CB.IssuedDate between '" & GetDateStringForSQL(mSDate, False) _
                          & "' And '" & GetDateStringForSQL(mEDate, False) _
                          & "' And CB.IssuedSupervisor <> 0 " _
                          & " Group By AT.AccountName, AT.Code " _
                          & " Order By AT.Code "
                End If

                ' The count table is bound even when it has no rows; only the main query's
                ' emptiness stops the report.
                dtTable = OpenDataTable(mySql, "", True)

                Try
                    ' The formula fields receive the numbers as text, and the table goes to the
                    ' subreport named ChequeBookRegSummaryA4; a missing formula or subreport is
                    ' ignored here.
                    TpClsRep.m_Report.DataDefinition.FormulaFields("Detail").Text = iDetail
                    TpClsRep.m_Report.DataDefinition.FormulaFields("Summary").Text = iSummary
                    TpClsRep.m_Report.Subreports("ChequeBookRegSummaryA4").Database.Tables(0).SetDataSource(dtTable)
                Catch ex As Exception
                End Try

            End If


            ' The caller gets the same m_Report instance that GetReport loaded, now carrying data
            ' and header text.
            blndata = True
            myRpt = TpClsRep.m_Report
            Return myRpt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeBookReg", g_modName, True)
        End Try
    End Function

    '----------------------------------------------------------------------'
    ' Function Name : GetTokenList
    ' Parameters    : ByRef out(1)
    '               : ByVal in(1)
    '               :
    ' Purpose       : To Send Agrument  & Returen Report Document
    ' Called in     :
    ' Used           for Token List and Parameter is defined for User
    '----------------------------------------------------------------------'

    Public Function GetTokenList(ByRef blnData As Boolean, ByVal mStartToken As String, ByVal mEndToken As String, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument

        Dim dtData As New DataTable
        Dim clsRep As New clsCallReport
        Dim mySQL As String = ""
        Dim clsDb As New clsSqlServer
        Try

            ' If the template does not load, Nothing is returned before any query runs.
            If Not clsRep.GetReport(12, RptFileTypeEnum.File, True) Then
                Return Nothing
            End If

            ' Token bounds are strings, so the range is compared as text; single quotes are
            ' doubled so a quote inside a token number stays inside the literal, e.g. O'K becomes
            ' O''K.
            mySQL = " select a.branchcode,a.tokenno as Tnumber,a.description,a.remark,a.issueddate,a.status, " _
                 & " op.alphacode as opr,sp.alphacode as spr " _
                & " from tokenmaster a " _
                & " LEFT OUTER JOIN users op ON a.operator=op.code " _
                & " LEFT OUTER JOIN users sp ON a.supervisor=sp.code " _
                & " where a.tokenno between '" & Replace(mStartToken, "'", "''") & "' and '" & Replace(mEndToken, "'", "''") & "' "

            ' Same branch rule as the register: HOBRANCHCODE sees every branch's tokens.
            If mBranchCode <> HOBRANCHCODE Then
                mySQL = mySQL & " and a.branchcode = " & mBranchCode
            End If

            mySQL = mySQL & " order by a.tokenno "

            dtData = OpenDataTable(mySQL, "", True)
            AddToLog("GetTokenList", mySQL)

            ' No rows means no report; the caller receives Nothing.
            If dtData.Rows.Count <= 0 Then
                Return Nothing
            End If

            clsRep.m_Report.Database.Tables(0).SetDataSource(dtData)


            Try
                ' These objects are looked up on ReportDefinition.ReportObjects directly rather
                ' than by area; any lookup failure is ignored and the bound data is still
                ' returned.
                CType(clsRep.m_Report.ReportDefinition.ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                CType(clsRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text =
                         "Token List From " &
                     "Token No " & mStartToken &
                     " To " & mEndToken & " As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                CType(clsRep.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId

            Catch ex As Exception
            End Try

            ' Assigning to the function name sets the return value, and blnData becomes True only
            ' on this path after binding succeeds.
            GetTokenList = clsRep.m_Report
            blnData = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTokenList", g_modName, True)
        End Try
    End Function

    '----------------------------------------------------------------------'
    ' Function Name : GetSimilarAc
    ' Parameters    : ByRef out(1)
    '               : ByVal in(1)
    '               :
    ' Purpose       : To Send Agrument  & Returen Report Document
    ' Called in     :
    ' Used          :
    '----------------------------------------------------------------------'
    Public Function GetSimilarAc(ByRef blnData As Boolean, ByVal mSCustNo As Double, ByVal mfCustNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim mySql As String
        Dim dtData As New DataTable
        Dim clsRep As New clsCallReport
        Try
            ' Failure to load the template returns Nothing before any query runs.
            If clsRep.GetReport(61, RptFileTypeEnum.File, True) = False Then
                Return Nothing
            End If

            ' Subquery b picks customers in the range at mBranchCode who hold more than one
            ' account outside base types 6 and 11. The outer query then lists each such account
            ' with clearbalance from accountmaster. For example, a customer with two base type 1
            ' accounts gives two rows, while a customer with one is left out.
            mySql = "select b.customernumber as cno,b.name as custname,a.name, " _
                  & " a.acno as acn,am.clearbalance as bal,c.alphacode,c.CurrencyCode " _
                  & " from accountmaster am,accounts a,accounttype c, " _
                  & " (select ac.customernumber,c.name " _
                  & " from accounts ac,customer c " _
                  & " where ac.customernumber=c.code and ac.customernumber between " & mSCustNo & " and " & mfCustNo _
                  & " and ac.branchcode= " & mBranchCode & " and ac.basetype not in (6,11) " _
                  & " group by ac.customernumber,c.name " _
                  & " having count(ac.customernumber)>1 )b " _
                  & " where am.acno = a.acno and a.customernumber = b.customernumber  " _
                  & " and a.actype = c.code and a.CurrencyCode=c.CurrencyCode and a.basetype not in (6,11) " _
                  & " and a.customernumber between " & mSCustNo & " and " & mfCustNo _
                  & " and a.branchcode = " & mBranchCode

            ' Joint Cat A accounts are shown after the joint accounts
            mySql = mySql & "UNION ALL " _
                  & "select b.customernumber as cno,b.name as custname,a.name, " _
                  & "a.acno as acn,a.openingbalance as bal,c.alphacode,c.CurrencyCode  " _
                  & "from accounts a,accounttype c, " _
                  & "(select ac.customernumber,c.name " _
                  & "from accounts ac,customer c " _
                  & "where ac.customernumber=c.code and ac.customernumber between " & mSCustNo & " and " & mfCustNo _
                  & " and ac.branchcode=" & mBranchCode & " and ac.basetype = 6 " _
                  & " group by ac.customernumber,c.name " _
                  & " having count(ac.customernumber)>1 )b " _
                  & " where a.customernumber = b.customernumber  " _
                  & " and a.actype = c.code and a.CurrencyCode = c.CurrencyCode and a.basetype=6 " _
                  & " and a.customernumber between " & mSCustNo & " and " & mfCustNo


            ' The second part counts only base type 6 accounts, needs more than one of them per
            ' customer, and takes openingbalance from accounts. This condition attaches to its
            ' WHERE alone; the first part already filters on mBranchCode unconditionally.
            If mBranchCode <> HOBRANCHCODE Then
                mySql = mySql & " and a.branchcode =" & mBranchCode
            End If
            ' ORDER BY sorts the whole union by the output aliases cno and acn, so each customer's
            ' accounts from both parts sit together, ordered by account number.
            mySql = mySql & " order by cno,acn "


            dtData = OpenDataTable(mySql, "", True)
            AddToLog("GetSimilarAc", mySql)

            ' An empty result clears blnData and returns no report.
            If dtData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            clsRep.m_Report.Database.Tables(0).SetDataSource(dtData)

            Try
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                ' The title date uses dd/MM/yyyy while the footer uses dd/MMM/yyyy; failures
                ' setting either are ignored.
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text =
                               "Customer Wise A/c List Between " &
                             mSCustNo & " And " & mfCustNo & " On " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserID & "/" & TerminalId
                CType(clsRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try

            ' blnData is set True only after the data is bound and the headers are attempted.
            blnData = True
            Return clsRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSimilarAc", g_modName, True)
        End Try
    End Function

#End Region
End Class
