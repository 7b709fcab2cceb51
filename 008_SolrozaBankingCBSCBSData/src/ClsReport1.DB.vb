' Builds Crystal Reports documents for cheque book requests, buyer LC limits and OD account
' interest postings. Each report method builds a SQL string from the caller's filters, loads it
' into a DataTable through the inherited OpenDataTable, logs the SQL and binds the rows to a
' template loaded by clsCallReport. When the template cannot be loaded or the query returns no
' rows, the method sets the ByRef blndata flag to False and returns Nothing. CreateUnionForTrn and
' GetODAcInterestRep gather transaction rows from per-month tables, monthlytrnview and
' dailytransactions into a working table before reporting. Callers at HOBRANCHCODE get bank-wide
' filters instead of a single-branch filter.
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Data
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports VB = Microsoft.VisualBasic
Imports System.EventArgs
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.DataTable
Imports System.Transactions
Imports CrystalDecisions.CrystalReports

Partial Public Class ClsReport1
    Inherits clsCommon


#Region "Common Data member"
    ' Used throught Class can use this



#End Region

    ''' <summary>
    ''' Returns the cheque book request register, or Nothing with blndata False. mRepOption picks
    ''' the rows: 0 gives requests not yet generated, with no date filter; 1 gives generated
    ''' requests whose entrydate lies between FDate and ToDate; any other value gives both sets. A
    ''' branch caller is limited to its own branch and the mStAcNo..mEndAcNo range. A head office
    ''' caller is limited by account type range instead, so the account numbers then appear only in
    ''' the title.
    ''' </summary>
    Public Function GetPersonalizedChequeRequestReg(ByRef blndata As Boolean, ByVal mRepOption As Short, ByVal mStAcType As Integer, ByVal mEndAcType As Integer, ByVal mStAcNo As Double, ByVal mEndAcNo As Double, ByVal FDate As DateTime, ByVal ToDate As DateTime, ByVal mWorkingDate As DateTime, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalID As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim mCallReport As New clsCallReport
        Dim mSqlCmd As String = ""
        Dim mDesc As String = ""
        Dim dbtmp As New clsSqlServer
        Dim mSetReportName As String = ""
        Dim chkName As String = ""

        Try
            ' GetReport must load the template first, because m_Report is used for both the header
            ' texts and the data source. If it fails, the method returns Nothing without querying.
            If mCallReport.GetReport(13574, EnumClass.RptFileTypeEnum.RptInline, True) Then

                ' The filters sit in the inner join's ON clause rather than a WHERE clause, so
                ' later conditions are appended with " and ". Null status and asciigenerated
                ' values are wrapped with the function GetIsNullForSQL returns, so they count as
                ' 0.
                mSqlCmd = " select c.branchcode,c.acno,a.name,c.auto,c.noofbooks,c.pages,c.startingchqnumber,c.endingchqnumber  " & _
                          " from chequebookrequest c  " & _
                          " inner join accounts a on c.branchcode = a.branchcode and c.acno = a.acno " & _
                          " and c.authorised=1 and " & GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(c.status,0)<>9 "

                ' mSetReportName only goes into the printed title. For the combined option it
                ' stays empty, so the title reads "Cheque Book Request  Register".
                If mRepOption = 0 Then
                    mSqlCmd = mSqlCmd & " and " & GetIsNullForSQL() & "(c.asciigenerated,0) = 0 "
                    mSetReportName = "Pending"

                ElseIf mRepOption = 1 Then
                    mSqlCmd = mSqlCmd & " and " & GetIsNullForSQL() & "(c.asciigenerated,0) = 1   "
                    mSqlCmd = mSqlCmd & " and c.entrydate between '" & GetDateStringForSQL(FDate, False) & "' and  " & "'" & GetDateStringForSQL(ToDate, False) & "' "
                    mSetReportName = "Donwloaded"

                Else
                    ' The parentheses keep the date range bound to the generated rows only.
                    ' Pending requests of any entry date are still included.
                    mSqlCmd = mSqlCmd & " and (" & GetIsNullForSQL() & "(c.asciigenerated,0) = 0 or (" & GetIsNullForSQL() & "(c.asciigenerated,0) = 1   "
                    mSqlCmd = mSqlCmd & " and c.entrydate between '" & GetDateStringForSQL(FDate, False) & "' and  " & "'" & GetDateStringForSQL(ToDate, False) & "')) "

                End If

                If mBranchCode <> HOBRANCHCODE Then
                    mSqlCmd = mSqlCmd & " and c.branchcode =" & mBranchCode & " and c.acno between " & mStAcNo & " and " & mEndAcNo & " "
                Else
                    mSqlCmd = mSqlCmd & " and a.actype between " & mStAcType & " and " & mEndAcType
                End If

                ' The string ends with a trailing space, which keeps "order by" from running into
                ' the previous condition.
                mSqlCmd = mSqlCmd & "order by c.acno "

                dt = OpenDataTable(mSqlCmd, , True)
                AddToLog("GetPersonalizedChequeRequestReg", mSqlCmd)
                ' An empty result is reported through blndata rather than as an error. The caller
                ' gets Nothing and no report.
                If dt.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                ' Failures while setting the header text objects are swallowed. If a named object
                ' is missing from the template, the report is still bound to data and returned.
                Try

                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserId & "\" & TerminalID
                    ' The system date and time come from the machine clock, while mWorkingDate in
                    ' the title is the banking date passed in. The two can differ.
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Book Request" & " " & mSetReportName & "" & " Register For Account no " & mStAcNo & "  to  " & mEndAcNo & " As On " & "" & mWorkingDate.ToString("dd/MMM/yyyy")

                Catch ex As Exception

                End Try


                ' The rows go to the template's first table, so the DataTable column names must
                ' match that table's fields.
                mCallReport.m_Report.Database.Tables(0).SetDataSource(dt)
                blndata = True
                Return mCallReport.m_Report

            Else
                blndata = False
                Return Nothing
            End If


        Catch ex As Exception
            'throw handle
            Throw LANVOVEXError(ex, "GetPersonalizedChequeRequestReg", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the buyer LC wise report for buyer codes mStBuyerFrom..mEnBuyerFrom, or Nothing with
    ''' blndata False when the template is missing or no rows match. Branch callers other than head
    ''' office see only their branch's obc rows.
    ''' </summary>
    Public Function GetBuyerLCWiseRep(ByRef blndata As Boolean, ByVal mStBuyerFrom As Double, ByVal mEnBuyerFrom As Double, ByVal mWorkingDate As DateTime, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim mCallReport As New clsCallReport
        Dim dt As New DataTable
        Dim mSqlCmd As String
        Try

            If mCallReport.GetReport(13583, EnumClass.RptFileTypeEnum.RptInline, True) Then

                ' obc rows are matched to BuyerMaster by name (actname = buyername), not by code.
                ' The buyer's code is then used together with branch, account and limit number to
                ' find its buyerlimit row. A bill whose actname matches no buyer name is dropped
                ' by the inner join.
                mSqlCmd = " select bl.branchcode,bl.acno,bl.limitno,bm.code buyercode,actname,bm.buyername,bl.lcno,bl.lcamount,bl.lcdate,o.obcno,o.billnumber,o.billdate,o.sanctionedamount,o.duedate " & _
                " from obc o " & _
                " inner join BuyerMaster bm on o.actname = bm.buyername " & _
                " inner join buyerlimit bl on o.branchcode= bl.branchcode and o.acno = bl.acno and bm.code = bl.buyercode and o.buyerlimitno = bl.limitno " & _
                " where bm.code between " & mStBuyerFrom & " and " & mEnBuyerFrom

                If mBranchCode <> HOBRANCHCODE Then
                    mSqlCmd = mSqlCmd & " and o.branchcode =" & mBranchCode
                End If
                ' Rows are ordered by branch, then buyer code, then account, so the template can
                ' group on them in that order.
                mSqlCmd = mSqlCmd & " order by bl.branchcode,bm.code,bl.acno"

                dt = OpenDataTable(mSqlCmd, , True)
                AddToLog("GetBuyerLCWiseRep", mSqlCmd)
                If dt.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                ' The data source is bound before the header texts are set here. The swallowed
                ' header errors below therefore cannot leave the report without data.
                mCallReport.m_Report.Database.Tables(0).SetDataSource(dt)
                Try

                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11"), TextObject).Text = gStrRepHeader

                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text12"), TextObject).Text = "Buyer LC Wise Report For Buyer Between " & mStBuyerFrom & " and " & mEnBuyerFrom & " As On Date  " & mWorkingDate.ToString("dd/MM/yyyy") & " "
                    ' This line writes into the page footer area, while the other three texts go
                    ' into the page header.
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " " & CStr(TimeOfDay)
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "User ID : " & UserID & " / " & TerminalId

                Catch ex As Exception

                End Try


                blndata = True
                Return mCallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            'throw handle
            Throw LANVOVEXError(ex, "GetBuyerLCWiseRep", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Fills the table named strTmpTableName with authorised transaction rows (status 0,
    ''' vouchertype not 1054). It drops and recreates the table on each call. The rows come from an
    ''' optional first-month table named in BankParameters, from every monthly Trn table in the date
    ''' range, and from dailytransactions when mToDate is the branch working date. There is no Try
    ''' block, so query errors reach the caller, and the result is True whenever the method
    ''' finishes.
    ''' </summary>
    Public Function CreateUnionForTrn(ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mBranchcode As Integer, _
                                     ByVal strTmpTableName As String, ByVal mcheckBrPara As Boolean) As Boolean
        Dim DtParamter As New DataTable
        Dim mFirstTrnLastTrndate As Date
        Dim mStrqry As String
        Dim mFromTableName As String
        Dim ObjDeposittrn As New dLoanDetails
        Dim mFirstTrnTableName As String = ""
        Dim mTodayDate As Date
        ' The working date is fetched once. It decides at the end whether the current day's rows
        ' in dailytransactions are added.
        mTodayDate = CDate(GetWorkingDate(mBranchcode))

        ' Sysobjects is searched by name only, so any object with that name leads to a DROP TABLE
        ' before recreation.
        DtParamter = ObjDeposittrn.OpenDataTable("Select * From Sysobjects where Name = " & "'" & strTmpTableName & "'", DtParamter, "", False)
        If DtParamter.Rows.Count > 0 Then
            ExecuteQuery("Drop TABLE " & strTmpTableName & "", False, 180)
        End If

        ' SELECT INTO with WHERE 1=2 copies the column layout of dailytransactions without any
        ' rows. This gives every later INSERT a matching target.
        ExecuteQuery("SELECT trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf into " & strTmpTableName & " From DAILYTRANSACTIONS WHERE 1=2", False, 180)

        ' The identity column is added after the copy, so it is appended after fundstrf. The
        ' column-listed INSERT ... SELECT statements below leave it to number itself from 1.
        ExecuteQuery("alter table " & strTmpTableName & " add auto int identity(1,1)", False, 180)

        ' DtParamter is cleared and set to Nothing before each reuse as the target of
        ' OpenDataTable.
        If DtParamter IsNot Nothing Then
            DtParamter.Rows.Clear()
            DtParamter.Clear()
            DtParamter = Nothing
        End If
        DtParamter = ObjDeposittrn.OpenDataTable("Select * From BankParameters ", DtParamter, "", False)
        ' The first-month step only runs when the caller asks for it through mcheckBrPara and
        ' BankParameters has a row. Only the first row's values are used.
        If DtParamter.Rows.Count > 0 And mcheckBrPara = True Then

            mFirstTrnLastTrndate = CDate(DtParamter.Rows(0).Item("FirstMthtrnLastTrndate"))
            mFirstTrnTableName = CStr(DtParamter.Rows(0).Item("FirstMthTrntableName"))
            If DtParamter IsNot Nothing Then
                DtParamter.Rows.Clear()
                DtParamter.Clear()
                DtParamter = Nothing
            End If
            DtParamter = ObjDeposittrn.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = " & "'" & mFirstTrnTableName & "'", DtParamter, "", False)
            If DtParamter.Rows.Count > 0 Then
                ' The first-month table is filtered by branch and by trndate on or after
                ' FirstMthtrnLastTrndate. Unlike the monthly tables, it has no type filter.
                mStrqry = " INSERT INTO " & strTmpTableName & _
                " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf" & _
                " From " & mFirstTrnTableName & " where status = 0 and authorised = 1 and vouchertype <> 1054 " & _
                " and branchcode = " & mBranchcode & " and trndate >='" & GetDateStringForSQL(mFirstTrnLastTrndate, False) & "'"
                ExecuteQuery(mStrqry, False, 180)
                ' mFromDate is moved past the first-month period, which overrides the caller's
                ' start. If FirstMthtrnLastTrndate is 28 Feb 2007, the loop starts at 1 Mar 2007.
                mFromDate = DateAdd(DateInterval.Day, 1, mFirstTrnLastTrndate)
            End If
        End If

        While mFromDate <= mToDate
            ' The month table name is "Trn" plus the abbreviated month name plus the year. For 15
            ' Mar 2007 this gives TrnMar2007, with the abbreviation taken from the current
            ' culture. Months whose table does not exist are skipped.
            mFromTableName = "Trn" & MonthName(VB.Month(mFromDate), True) & Year(mFromDate)

            If DtParamter IsNot Nothing Then
                DtParamter.Rows.Clear()
                DtParamter.Clear()
                DtParamter = Nothing
            End If

            DtParamter = ObjDeposittrn.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = " & "'" & mFromTableName & "'", DtParamter, "", False)
            ' Monthly rows are limited to types 21 and 26, and to the branch unless the caller is
            ' head office. Whole months are copied with no trndate filter, so days outside
            ' mFromDate..mToDate in the first and last months are included.
            If mBranchcode <> HOBRANCHCODE Then

                If DtParamter.Rows.Count > 0 Then
                    mStrqry = " INSERT INTO " & strTmpTableName & _
                    " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf" & _
                    " From " & mFromTableName & " where status = 0 and authorised = 1 and vouchertype <> 1054" & _
                    " and branchcode = " & mBranchcode & " and type in(21,26) "
                    ExecuteQuery(mStrqry, False, 180)
                End If
            Else
                If DtParamter.Rows.Count > 0 Then

                    mStrqry = " INSERT INTO " & strTmpTableName & _
                    " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf" & _
                    " From " & mFromTableName & " where status = 0 and authorised = 1 and vouchertype <> 1054  and type in(21,26) "
                    ExecuteQuery(mStrqry, False, 180)
                End If
            End If

            ' The next month is entered on its 1st, so the month of mToDate is read too. From
            ' 15 Jan to 10 Mar the loop reads TrnJan, TrnFeb and TrnMar of that year.
            mFromDate = DateAdd(DateInterval.Month, 1, New Date(mFromDate.Year, mFromDate.Month, 1))
        End While

        ' The current day's rows are added only when mToDate equals the working date exactly. Any
        ' time part on either value makes them unequal.
        If mToDate = mTodayDate Then
            mStrqry = " INSERT INTO " & strTmpTableName & _
            " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf" & _
            " From dailytransactions where status = 0 and authorised = 1 and vouchertype <> 1054 and type in(21,26) "
            If mBranchcode <> HOBRANCHCODE Then
                mStrqry = mStrqry & " and branchcode = " & mBranchcode
            End If
            ExecuteQuery(mStrqry, False, 180)

        End If
        ' The primary key on (Auto, acno, trndate) is added after all inserts. It cannot fail on
        ' duplicates, because Auto is unique for every row.
        ExecuteQuery("alter table " & strTmpTableName & " add constraint pk_" & strTmpTableName & " primary key (Auto, acno, trndate)", False, 180)
        CreateUnionForTrn = True
    End Function

    ''' <summary>
    ''' Returns the OD interest posting report for accounts of the given baseType, or Nothing with
    ''' blndata False. Transactions of vouchertype 1012 and crdr 3 or 6 in fromDate..ToDate are
    ''' first copied into a uniquely named working table, then joined to accounts and their interest
    ''' rate. The Finally block releases the working table whether or not the report succeeds.
    ''' </summary>
    Public Function GetODAcInterestRep(ByRef blndata As Boolean, ByVal baseType As Short, ByVal mStAcType As Integer, ByVal mEndAcType As Integer, ByVal mStAcNo As Double, ByVal mEndAcNo As Double, ByVal fromDate As DateTime, ByVal ToDate As DateTime, ByVal mWorkingDate As DateTime, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalID As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim mCallReport As New clsCallReport
        Dim mInnerTrnSql As String = ""
        Dim mInnerSql As String = ""
        Dim mSqlCmd As String = ""
        Dim mTmpCondition As String = ""
        Dim tmpTableName As String = ""
        Dim mDesc As String = ""
        Dim dbtmp As New clsSqlServer
        Dim mFromTrnTable As String
        Dim mSetReportName As String = ""
        Dim chkName As String = ""
        Try
            If mCallReport.GetReport(13614, EnumClass.RptFileTypeEnum.RptInline, True) Then

                ''Report Header 
                Select Case baseType
                    ' baseType 4 takes transaction types 21, 26 and 3, and baseType 5 takes type
                    ' 26 only.
                    Case 4
                        mTmpCondition = " where (type =21 or type =26 or type = 3) and vouchertype = 1012 "
                    Case 5
                        mTmpCondition = " where type=26  and vouchertype = 1012  "
                End Select
                ' The same condition string is applied to every source in the unions below, so the
                ' month table, monthlytrnview and dailytransactions are all limited to the date
                ' range, status, authorisation and crdr.
                mTmpCondition = mTmpCondition & " and trndate between '" & GetDateStringForSQL(fromDate, False) & "' and" & _
                       " '" & GetDateStringForSQL(ToDate, False) & "'  and status=0 and authorised=1 and crdr in (3,6) "

                If mBranchCode <> HOBRANCHCODE Then
                    mTmpCondition = mTmpCondition & " and BRANCHCODE=" & mBranchCode
                End If

                If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' The name combines the 12-hour clock time, a value from 0 to 999 drawn from
                    ' Rnd and the terminal ID. At 10:15:30 with Rnd 0.42 on terminal 7, this gives
                    ' #tmpTrnMonth1015304207. The # prefix makes it a session-local temporary
                    ' table on SQL Server.
                    Dim str1 As String = "#tmpTrnMonth" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalID
                    tmpTableName = str1

                    ' The source depends on where the range lies relative to the working date. A
                    ' range that is just the working date reads dailytransactions only. A range
                    ' inside one earlier month reads that month's table. A single month ending on
                    ' the working date adds dailytransactions to the month table. Months spanning
                    ' up to the working date use monthlytrnview plus dailytransactions. Anything
                    ' else uses monthlytrnview alone.
                    If fromDate = mWorkingDate And ToDate = mWorkingDate Then
                        mInnerTrnSql = " select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto into " & str1 & " from dailytransactions d " & mTmpCondition
                    ElseIf fromDate.Month = ToDate.Month And fromDate.Year = ToDate.Year And ToDate <> mWorkingDate Then

                        mFromTrnTable = GetTrnMonthTableName(fromDate, False)
                        mInnerTrnSql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto into " & str1 & " from " & mFromTrnTable & " d " & mTmpCondition

                    ElseIf fromDate.Month = ToDate.Month And fromDate.Year = ToDate.Year And ToDate = mWorkingDate Then '24/02/07  12/03/07
                        ' From 1 Mar 2007 to a working date of 12 Mar 2007, this branch unions the
                        ' March month table with dailytransactions. The union is wrapped as
                        ' derived table a so that one SELECT INTO can create the table.
                        mFromTrnTable = GetTrnMonthTableName(fromDate, False)
                        mInnerTrnSql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom,auto into " & str1 & _
                        " from (select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from " & mFromTrnTable & " d " & mTmpCondition
                        mInnerTrnSql = mInnerTrnSql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from dailytransactions d " & mTmpCondition & ") a"
                    ElseIf (fromDate.Month <> ToDate.Month Or fromDate.Year <> ToDate.Year) And ToDate = mWorkingDate Then '24/02/07 01/03/07 

                        mInnerTrnSql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom,auto into " & str1 & _
                                " from (select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from monthlytrnview d " & mTmpCondition
                        mInnerTrnSql = mInnerTrnSql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from dailytransactions d " & mTmpCondition & ") a"

                    Else
                        mInnerTrnSql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto into " & str1 & " from monthlytrnview d " & mTmpCondition & " "
                    End If
                    ExecuteQuery(mInnerTrnSql, False, 180)

                ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    ' Oracle has no # temporary tables, so the name has no prefix. The table is
                    ' created as an ordinary table through CREATE TABLE AS and dropped in the
                    ' Finally block.
                    Dim str1 As String = "tmpTrnMonth" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalID
                    tmpTableName = str1
                    If fromDate = mWorkingDate And ToDate = mWorkingDate Then '01/03/07 01/03/07
                        mInnerTrnSql = " select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto " & _
                                       " from dailytransactions d " & mTmpCondition
                    ElseIf fromDate.Month = ToDate.Month And fromDate.Year = ToDate.Year And ToDate <> mWorkingDate Then

                        mFromTrnTable = GetTrnMonthTableName(fromDate, False)
                        mInnerTrnSql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto  from " & mFromTrnTable & " d " & mTmpCondition
                    ElseIf fromDate.Month = ToDate.Month And fromDate.Year = ToDate.Year And ToDate = mWorkingDate Then '24/02/07  12/03/07

                        mFromTrnTable = GetTrnMonthTableName(fromDate, False)
                        mInnerTrnSql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom,auto  " & _
                        "from (select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from " & mFromTrnTable & " d " & mTmpCondition
                        mInnerTrnSql = mInnerTrnSql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from dailytransactions d " & mTmpCondition & ") a"
                    ElseIf (fromDate.Month <> ToDate.Month Or fromDate.Year <> ToDate.Year) And ToDate = mWorkingDate Then '24/02/07 01/03/07 

                        mInnerTrnSql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom,auto" & _
                                " from (select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from monthlytrnview d " & mTmpCondition
                        mInnerTrnSql = mInnerTrnSql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from dailytransactions d " & mTmpCondition & ") a"

                    Else
                        mInnerTrnSql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom,d.auto from monthlytrnview d " & mTmpCondition & " "
                    End If

                    ExecuteQuery(" create table " & str1 & " as " & mInnerTrnSql, True, 180)
                End If


                ' cramount holds the amount only for crdr 3 and dramount only for crdr 6. The
                ' other column is null, so the template can total credits and debits separately.
                mSqlCmd = " select t.trndate,t.acno,a.name,t.amount,t.crdr,case t.crdr when 3 then t.amount end cramount,case t.crdr when 6 then t.amount end dramount,im.rate1 " & _
                           " from " & tmpTableName & " t " & _
                           " inner join accounts a on t.acno = a.acno and " & GetIsNullForSQL() & "(a.status,0)<>9 "

                mSqlCmd = mSqlCmd & " and a.basetype = " & baseType
                If mBranchCode <> HOBRANCHCODE Then
                    mSqlCmd = mSqlCmd & " and a.branchcode =" & mBranchCode
                End If
                mSqlCmd = mSqlCmd & " and a.acno between " & mStAcNo & " and " & mEndAcNo & ""
                mSqlCmd = mSqlCmd & " and a.actype between " & mStAcType & " and " & mEndAcType & ""

                ' The outer join keeps accounts that have no intratemaster row with ratetype 2,
                ' and rate1 is then null. An account with several such rows would repeat its
                ' transactions.
                mSqlCmd = mSqlCmd & " left outer join intratemaster im on a.acno = im.acno and im.ratetype=2 "

                ' t.auto is the last sort key, which keeps the same-day postings of an account in
                ' their stored order.
                mSqlCmd = mSqlCmd & " order by t.acno,t.trndate,t.auto "

                dt = OpenDataTable(mSqlCmd, , True)
                AddToLog("GetODAcInterestRep", mSqlCmd)
                If dt.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
                Try

                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserId & "\" & TerminalID
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " OD Accounts Interest Report For Account no " & mStAcNo & "  to  " & mEndAcNo & " for Date : " & fromDate.ToString("dd/MMM/yyyy") & " and " & ToDate.ToString("dd/MMM/yyyy") & "  As On " & mWorkingDate.ToString("dd/MMM/yyyy")

                Catch ex As Exception

                End Try


                mCallReport.m_Report.Database.Tables(0).SetDataSource(dt)
                blndata = True
                Return mCallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetODAcInterestRep", g_modName, True)
        Finally
            ' On SQL Server the connection is closed, which ends the session that owns the #
            ' table. On Oracle the created table is dropped by name. The name is empty if the
            ' failure came before it was set.
            If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(tmpTableName, True)
            End If
        End Try

    End Function
End Class
