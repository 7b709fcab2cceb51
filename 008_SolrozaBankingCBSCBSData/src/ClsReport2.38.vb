' Builds and fills a Crystal Reports audit-trail document of bank transactions by assembling one
' SQL query from the caller's filters. It runs the query through the inherited clsCommon helpers
' and binds the resulting DataTable to a template loaded by clsCallReport. Report id 4 reads the
' clearingtransactions table. Report ids 1, 2, 3 and 5 read DailyTransactions, or
' MonthlyTransactions joined to balances. Both paths apply the same kinds of filters for branch,
' terminal, record number, date, account, operator and supervisor, then write header text objects
' in the template. Any exception is wrapped through LANVOVEXError, and the Finally block always
' releases the working DataTable.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Report"

    ''' <summary>
    ''' Returns the filled ReportDocument, or Nothing when the template cannot be loaded or the
    ''' query returns no rows. mRepId picks the source and the authorisation filter: 4 is clearing,
    ''' 1 is authorised, 2 is unauthorised, 3 is rejected and 5 applies no authorised filter.
    ''' blnDataChk is set to True only when the function reaches its normal end, and it is left
    ''' unchanged on the early exits. The optional mTDateAudit defaults to the zero Date value,
    ''' 1/1/0001.
    ''' </summary>
    Public Function GetAuditTrialNew(ByRef blnDataChk As Boolean, _
                                  ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, _
                               ByVal mRepId As Short, ByVal mOperator As String, _
                               ByVal mSupervisor As String, ByVal mSTrnNO As Integer, _
                               ByVal mETrnNO As Integer, ByVal mSTrminalNo As Short, _
                               ByVal mETrminalNo As Short, ByVal mTrnType As String, _
                               ByVal mSacno As Long, _
                               ByVal mEacno As Long, _
                               ByVal mWorkingDate As Date, ByVal mTrnStatus As Short, _
                               ByVal mAuthorise As Short, _
                               ByVal mAuditType As Short, _
                               ByVal mCrDr As String, ByVal mDateAudit As Date, _
                               ByVal mClgTyp As Short, _
                               ByVal mBranchCode As Integer, _
                               ByVal mblnSummary As Boolean, _
                               ByVal UserId As String, _
                               ByVal TerminalId As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, _
                               Optional ByVal mBrief As Boolean = True, _
                               Optional ByVal showsecondDate As Boolean = False, Optional ByVal mTDateAudit As Date = Nothing,
                               Optional ByVal mIncludeTellerVch As Boolean = False, Optional ByVal orderBy As Short = 0, Optional mToOperator As String = "") As ReportDocument
        Dim mString, mRegionDateString As String
        Dim mReportTitle As String
        Dim mAuditTitle As String
        Dim strSql As String
        Dim DtTableT As New DataTable
        Dim mCreditType As Short
        Dim objRpt As New clsCallReport()
        Dim mAuditOption As String = ""
        Dim mStrTerminalno As String = ""
        Dim mSReportType As String
        ' Compared against the status column in the non-clearing query. It is 0 for every report
        ' id except 3, which sets it to 1.
        Dim mAuthFor As Short
        ' Date range for titles and for the non-clearing query. Report 2 always uses the working
        ' date for both ends, and the others take mDateAudit to mTDateAudit.
        Dim mFDate, mTDate As Date
        Dim mSbranchCode As Short
        Dim sRegionDate As Object
        Dim sqlRegionDate As String
        Dim mAccNature As Object
        Dim mclsSqlServer As New clsSqlServer
        ' Read once, before the Try, to decide whether the operator filter accepts a range (values
        ' 12 and 19) or a single initial.
        mSbranchCode = getBankNature()
        Try
            ' Sets the return value up front, so every Exit Function or GoTo below that happens
            ' before a successful bind returns Nothing.
            GetAuditTrialNew = Nothing
            objRpt = New clsCallReport : Dim sReportName As String

            ' Example: with mRepId = 2 and a working date of 10 May, both mFDate and mTDate become
            ' 10 May, whatever mDateAudit and mTDateAudit hold.
            If mRepId = 2 Then
                mFDate = mWorkingDate : mTDate = mWorkingDate
            Else
                mFDate = mDateAudit : mTDate = mTDateAudit
            End If
            ' mAuthFor is reset to 0 here, and only report 3 raises it to 1. The second If chain
            ' sets the title for report 2 and repeats the report 3 assignments.
            mAuthFor = 0
            If mRepId = 1 Then
                mReportTitle = "Authorised"
            ElseIf mRepId = 3 Then
                mAuthFor = 1
                mReportTitle = "Rejected Auth/UnAuth"
            End If

            If mRepId = 2 Then
                mReportTitle = "UnAuthorised"
            ElseIf mRepId = 3 Then
                mAuthFor = 1
                mReportTitle = "Rejected Auth/UnAuth"
            End If

            If mRepId = 5 Then
                mReportTitle = "Authorised/Un-Authorised"
            End If
            ' Clearing audit path. It loads its own template, builds a query on
            ' clearingtransactions and returns from inside this block, both when rows are found
            ' and when none are.
            If mRepId = 4 Then 'Clearing Audit
                If mblnSummary = True Then
                    ' The summary flag picks between two template ids. If GetReport returns False,
                    ' the function exits with Nothing and no query is run.
                    If objRpt.GetReport(284, EnumClass.RptFileTypeEnum.Excel, True) = False Then Exit Function
                Else
                    If objRpt.GetReport(165, EnumClass.RptFileTypeEnum.Excel, True) = False Then Exit Function
                End If

                mAccNature = 0
                mCreditType = 4
                ' Title starts from the authorisation choice, so any mAuthorise value other than 1
                ' reads as Un-authorised. The status and clearing-type suffixes are then appended
                ' to it.
                If mAuthorise = 1 Then
                    mReportTitle = "Authorised"
                Else
                    mReportTitle = "Un-authorised"
                End If
                If mRepId = 5 Then
                    mReportTitle = "Authorised/Un-Authorised"
                End If
                ' Example: mAuthorise = 1, mTrnStatus = 3 and mClgTyp = 1 build the title
                ' "Authorised Credited Normal Clearing". Status and type values outside the listed
                ' ones add no suffix.
                If mTrnStatus = 2 Then
                    mReportTitle = mReportTitle + " Pending"
                ElseIf mTrnStatus = 3 Then
                    mReportTitle = mReportTitle + " Credited"
                ElseIf mTrnStatus = 0 Then
                    mReportTitle = mReportTitle + " Booking"
                End If


                If mClgTyp = 1 Then
                    mReportTitle = mReportTitle + " Normal Clearing"
                ElseIf mClgTyp = 2 Then
                    mReportTitle = mReportTitle + " Second Normal Clearing"
                ElseIf mClgTyp = 3 Then
                    mReportTitle = mReportTitle + " Hight Value"
                ElseIf mClgTyp = 4 Then
                    mReportTitle = mReportTitle + " Instrument Clearing"
                ElseIf mClgTyp = 5 Then
                    mReportTitle = mReportTitle + " Special Clearing"
                ElseIf mClgTyp = 6 Then
                    mReportTitle = mReportTitle + " Return Clearing"
                End If
                ' When both ends of the range are the working date, the opening balance comes
                ' straight from accounts.OpeningBalance. Otherwise the else branch derives it from
                ' the balances table.
                If mFDate = mWorkingDate And mTDate = mWorkingDate Then

                    strSql = " select a.auto as sr_no,a.trndate,a.branchcode,a.acno,s.name,s.customernumber,a.depositnumber as depositnumber,AT.Accountname AcTypeName,AT.code AcTypeCode,At.Alphacode ," & _
                        " a.particulars,a.chequenumber as cheq_no,a.chequedate as cheq_date, " & _
                        " u1.alphacode as opr, u2.alphacode as spr, a.entrynode,a.amount,a.crdr,'' as Trnname, " & _
                        " a.clgtype , s.OpeningBalance, 0 as closingbalance, AT.CurrencyCode, "
                    ' The bank and branch names are scalar subqueries. SQL Server adds top 1 to
                    ' keep each one to a single row, while the Oracle form has no row limit.
                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.Oracle
                            strSql = strSql & _
                                " (select cbk.name from clearingbanks cbk,branchmaster br where cbk.CityCode=br.CityCode and cbk.code=a.bankcode and br.Code = a.BranchCode ) as bkname, " & _
                                " (select cbr.name from clearingbranches cbr,branchmaster br where  cbr.CityCode=br.CityCode and cbr.code=a.clgbranch and cbr.bankcode=a.bankcode and br.Code = a.BranchCode  ) as brname "
                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            strSql = strSql & _
                                " (select top 1 cbk.name from clearingbanks cbk,branchmaster br where cbk.CityCode=br.CityCode and cbk.code=a.bankcode and br.Code = a.BranchCode ) as bkname, " & _
                                " (select top 1 cbr.name from clearingbranches cbr,branchmaster br where  cbr.CityCode=br.CityCode and cbr.code=a.clgbranch and cbr.bankcode=a.bankcode and br.Code = a.BranchCode  ) as brname "
                    End Select
                    ' The department flags are written into every row as literal columns so the
                    ' template can read them. When departments are off, DeptCode is 0 and DeptName
                    ' is a blank.
                    If DeptStatus = 1 Then
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                    Else
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                    End If
                    strSql = strSql & " from clearingtransactions a " & _
                           " LEFT OUTER JOIN users u1 ON a.Operator=u1.Code"
                    If DeptStatus = 1 Then
                        ' The inner join on branchdepartments drops clearing rows whose operator
                        ' has no matching user or department. The operator join itself stays a
                        ' left outer join.
                        strSql = strSql & " INNER JOIN branchdepartments BrnDept ON u1.userdeptcode=BrnDept.Code "
                    End If
                    ' After the ANSI joins, the trailing comma continues the FROM list with
                    ' accounts and AccountType as comma joins. Those are tied together by the
                    ' WHERE conditions that follow.
                    strSql = strSql & " LEFT OUTER JOIN users u2 ON a.Supervisor=u2.Code ," & _
                           "accounts s,AccountType AT " & _
                           " Where AT.code = s.AcType and a.acno = s.acno and UPPER(at.currencycode) = UPPER(s.currencycode) "
                    If DeptStatus = 1 Then
                        If DeptSelection = 1 Then
                            strSql = strSql & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If
                Else
                    ' Opening balance for a past range is the closingbalance of the latest
                    ' balances row dated strictly before mTDate. Example: with mTDate on 15 March
                    ' and balances rows on 10 and 12 March, the 12 March closing balance is used.
                    ' If no earlier row exists, the value is null.
                    strSql = " select a.auto as sr_no,a.trndate,a.branchcode,a.acno,s.name,s.customernumber,a.depositnumber as depositnumber,AT.Accountname AcTypeName,AT.code AcTypeCode,At.Alphacode , " & _
                             " a.particulars,a.chequenumber as cheq_no,a.chequedate as cheq_date, " & _
                             " u1.alphacode as opr, u2.alphacode as spr, a.entrynode,a.amount,a.crdr,'' as Trnname, " & _
                             " a.clgtype ,(select closingbalance from balances where branchcode=a.branchcode and acno = a.acno and trndate = (select max(trndate) from balances where branchcode=a.branchcode and acno =a.acno and trndate < '" & GetDateStringForSQL(mTDate, False) & "')) as openingbalance, " & _
                             " 0 as closingbalance, AT.CurrencyCode, "
                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.Oracle
                            strSql = strSql & _
                                " (select cbk.name from clearingbanks cbk,branchmaster br where  cbk.CityCode=br.CityCode and cbk.code=a.bankcode and br.Code = a.BranchCode ) as bkname, " & _
                                " (select cbr.name from clearingbranches cbr,branchmaster br where  cbr.CityCode=br.CityCode and cbr.code=a.clgbranch and cbr.bankcode=a.bankcode and br.Code = a.BranchCode ) as brname "
                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            strSql = strSql & _
                               " (select  top 1 cbk.name from clearingbanks cbk,branchmaster br where  cbk.CityCode=br.CityCode and cbk.code=a.bankcode and br.Code = a.BranchCode ) as bkname, " & _
                               " (select  top 1 cbr.name from clearingbranches cbr,branchmaster br where  cbr.CityCode=br.CityCode and cbr.code=a.clgbranch and cbr.bankcode=a.bankcode and br.Code = a.BranchCode ) as brname "
                    End Select
                    If DeptStatus = 1 Then
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                    Else
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                    End If
                    strSql = strSql & " from clearingtransactions a " & _
                           " LEFT OUTER JOIN users u1 ON a.Operator=u1.Code "
                    If DeptStatus = 1 Then
                        strSql = strSql & " INNER JOIN branchdepartments BrnDept ON u1.userdeptcode=BrnDept.Code "
                    End If
                    strSql = strSql & " LEFT OUTER JOIN users u2 ON a.Supervisor=u2.Code  ," & _
                           "accounts s, AccountType AT " & _
                           " Where AT.code = s.AcType and a.acno = s.acno and UPPER(at.currencycode) = UPPER(s.currencycode) "
                    If DeptStatus = 1 Then
                        If DeptSelection = 1 Then
                            strSql = strSql & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If
                End If

                ' Only the head-office branch code may span the mlngStBranch to mlngEnBranch
                ' range. Any other branch is restricted to its own code.
                If mBranchCode <> HOBRANCHCODE Then
                    strSql = strSql & " and a.branchcode = " & mBranchCode
                Else
                    strSql = strSql & " and a.branchcode between " & mlngStBranch & " and " & mlngEnBranch
                End If

                ' The terminal filter applies only when at least one bound is non-zero. Example:
                ' bounds 0 and 5 give entrynode between 0 and 5. The filter also adds a currency
                ' condition for account types 2 and below.
                If mSTrminalNo <> 0 Or mETrminalNo <> 0 Then
                    strSql = strSql & " and ((a.actype=at.code and a.actype>2) or (a.actype=at.code and a.actype<=2 and a.currencycode=at.currencycode)) AND  a.entrynode between " & mSTrminalNo & " and " & mETrminalNo
                    mStrTerminalno = "  Terminal from " & mSTrminalNo & " To " & mETrminalNo
                End If
                ' The clearing query always keeps only crdr = 2. It treats a null status as 0 when
                ' comparing with mTrnStatus, and uses mDateAudit to mTDateAudit for the date
                ' range. The type cutoff includes 26 only when getBankNature returns 15.
                strSql = strSql & " and  a.auto between " & mSTrnNO & " and " & mETrnNO & " and a.trndate between '" & GetDateStringForSQL(mDateAudit, False) & "' and '" & GetDateStringForSQL(mTDateAudit, False) & "' and a.crdr=2 and " & GetIsNullForSQL() & "(a.status,0)=" & mTrnStatus & " and a.acno between " & mSacno & " and " & mEacno & IIf(getBankNature() = 15, " and a.type <=26 ", " and a.type <26 ")
                If mRepId <> 5 Then
                    ' mAuthorise 1 keeps authorised rows and 2 keeps unauthorised rows. Any other
                    ' value leaves authorisation unfiltered.
                    If mAuthorise = 1 Then
                        strSql = strSql & " and a.authorised = 1 "
                    ElseIf mAuthorise = 2 Then
                        strSql = strSql & " and a.authorised = 0 "
                    End If
                End If

                mAuditOption = ""
                ' For bank nature 12 or 19, two operator initials give a between range and one
                ' initial gives an equality match. Inputs are upper-cased and single quotes are
                ' doubled to keep the SQL literal intact. Example: "ab" and "cd" produce between
                ' 'AB' and 'CD'.
                If mSbranchCode = 12 Or mSbranchCode = 19 Then
                    If Trim(mOperator) <> "" AndAlso Trim(mToOperator) <> "" Then
                        strSql = strSql & " and UPPER(u1.alphacode) between '" & mOperator.ToUpper().Replace("'", "''") & "' and '" & mToOperator.ToUpper().Replace("'", "''") & "'"
                        mAuditOption = "Operator initial between " & mOperator & " and " & mToOperator
                    ElseIf Trim(mOperator) <> "" AndAlso Trim(mToOperator) = "" Then
                        strSql = strSql & " and UPPER(u1.alphacode) = '" & mOperator.ToUpper().Replace("'", "''") & "'"
                        mAuditOption = "Operator initial " & mOperator
                    ElseIf Trim(mOperator) = "" AndAlso Trim(mToOperator) <> "" Then
                        strSql = strSql & " and UPPER(u1.alphacode) = '" & mToOperator.ToUpper().Replace("'", "''") & "'"
                        mAuditOption = "Operator initial " & mToOperator
                    Else
                        mAuditOption = "All Operator"
                    End If
                Else
                    If Trim(mOperator) <> "" Then
                        strSql = strSql & " and UPPER(u1.alphacode) = '" & mOperator.ToUpper().Replace("'", "''") & "'"
                        mAuditOption = "Operator initial=" & mOperator
                    Else
                        mAuditOption = "All Operator"
                    End If
                End If

                ' A blank supervisor adds no filter and only changes the "All supervisor" wording
                ' shown in the header.
                If Trim(mSupervisor) <> "" Then
                    strSql = strSql & " and  UPPER(u2.alphacode) = '" & mSupervisor.ToUpper().Replace("'", "''") & "'"
                    mAuditOption = mAuditOption & " and Supervisor initial=" & mSupervisor
                Else
                    mAuditOption = mAuditOption & " and All supervisor"
                End If
                ' Only clearing types 1 to 6 filter the rows. A value of 0, or 7 and above,
                ' returns every clearing type.
                If mClgTyp <> 0 And mClgTyp < 7 Then
                    strSql = strSql & " and  a.clgtype = " & mClgTyp
                End If

                ' orderBy 0 sorts by record number and date, 1 by account type code and 2 by
                ' record number alone. Any other value leaves the rows unordered.
                Select Case orderBy
                    Case 0
                        strSql = strSql & " order by  a.Auto,a.trndate"
                    Case 1
                        strSql = strSql & " order by  AT.code"
                    Case 2
                        strSql = strSql & " order by  a.Auto"
                End Select
                ' The header objects are set inside a Try whose Catch is empty, so a template that
                ' lacks one still renders. The first missing object skips every assignment after
                ' it in this block.
                Try
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("BankName"), TextObject).Text = gStrRepHeader
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("text40"), TextObject).Text = "User ID : " & UserId & "/" & TerminalId
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("audittitle"), TextObject).Text = mReportTitle & " transactions audit trial for the Form date " & mFDate & " TO " & mTDate & "  taken on Date " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("AuditOption"), TextObject).Text = "Starting A/c " & mSacno & " to " & mEacno & "  Starting Record no from " & mSTrnNO & " To " & mETrnNO & mStrTerminalno & " " & mAuditOption
                Catch ex As Exception

                End Try
                ' The final SQL is logged before it runs, so the exact query for a report can be
                ' read back from the log.
                AddToLog("GetAuditTrialNew", strSql)
                DtTableT = OpenDataTable(strSql, "", True)
                ' On zero rows the function exits returning Nothing, and blnDataChk keeps the
                ' caller's value.
                If DtTableT.Rows.Count > 0 Then
                    Try
                        ' When the template has an AcTypeWiseSummary subreport, it is fed the same
                        ' table as the main report. Failure here is ignored.
                        If IsNothing(objRpt.m_Report.Subreports("AcTypeWiseSummary")) = False Then
                            objRpt.m_Report.Subreports("AcTypeWiseSummary").Database.Tables(0).SetDataSource(DtTableT)
                        End If
                    Catch ex As Exception

                    End Try
                    objRpt.m_Report.Database.Tables(0).SetDataSource(DtTableT)
                    GetAuditTrialNew = objRpt.m_Report
                Else
                    Exit Function
                End If
            End If
            ' Non-clearing audit path. It reloads the template through the same summary and detail
            ' choice, then builds its query from the transaction tables.
            If mRepId = 1 Or mRepId = 2 Or mRepId = 3 Or mRepId = 5 Then
                If mblnSummary = True Then
                    If objRpt.GetReport(284, EnumClass.RptFileTypeEnum.Excel, True) = False Then Exit Function
                Else
                    If objRpt.GetReport(165, EnumClass.RptFileTypeEnum.Excel, True) = False Then Exit Function
                End If

                mAccNature = 0
                mCreditType = 7
                ' Example: mTrnType "CASH", mCrDr "Credit" and mRepId 1 give the title "Trn
                ' Type=CASH and Cr/Dr=Credit Authorised".
                mReportTitle = "Trn Type=" & mTrnType & " and Cr/Dr=" & mCrDr & " " & mReportTitle
                If mCrDr = "Credit" Then
                    mCreditType = 4
                ElseIf mCrDr = "Debit" Then
                    mAccNature = 3
                End If
                ' The table choice depends only on mFDate. The daily table is used when the from
                ' date equals the working date, and the monthly table otherwise.
                If mFDate = mWorkingDate And mFDate = mWorkingDate Then
                    mSReportType = "DailyTransactions"
                Else
                    mSReportType = "MonthlyTransactions"
                End If

                If mFDate = mWorkingDate And mFDate = mWorkingDate Then
                    ' The same-day query uses left outer joins for operator and supervisor. It
                    ' takes the opening balance from accounts and sets the closing balance to 0.
                    strSql = " select a.auto as sr_no,a.trndate, a.branchcode,a.acno, ac.name,ac.customernumber,a.depositnumber as depositnumber, " & _
                            " a.particulars,a.chequenumber as cheq_no,a.chequedate as cheq_date,opr.alphacode as opr, spr.alphacode as spr,a.entrynode, " & _
                            " entrytime as trntime,a.tokenid,a.scrollid,a.authorisationtime,a.authorisationnode, a.amount, a.crdr, d.name as trnname, " & _
                            " 0 as clgtype,ac.openingbalance,0 as closingbalance,At.AlphaCode, AT.CurrencyCode,d.Name as Type,' ' as bkname, ' ' as brname "
                    If DeptStatus = 1 Then
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                    Else
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                    End If
                    strSql = strSql & " from DailyTransactions a " & _
                            " LEFT OUTER JOIN users opr ON a.Operator=opr.Code "
                    If DeptStatus = 1 Then
                        strSql = strSql & " INNER JOIN branchdepartments BrnDept ON opr.userdeptcode=BrnDept.Code "
                    End If
                    strSql = strSql & " LEFT OUTER JOIN users spr ON a.Supervisor=spr.Code  ," & _
                            "transactiontype d, accounts ac,AccountType AT " & _
                            " Where a.Type = d.code and UPPER(at.CurrencyCode) = UPPER(ac.CurrencyCode) and  AT.Code = ac.AcType  and a.acno = ac.acno and a.Type = d.Code And a.acno = ac.acno "
                    If DeptStatus = 1 Then
                        If DeptSelection = 1 Then
                            strSql = strSql & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If
                Else
                    ' For other dates, users and balances are inner comma joins. A row then needs
                    ' a matching operator, a matching supervisor and a balances row for the same
                    ' date, account and branch, and that balances row supplies the per-day opening
                    ' and closing balances.
                    strSql = "select a.auto as sr_no,a.trndate, a.branchcode,a.acno, ac.name,ac.customernumber,a.depositnumber as depositnumber, " & _
                            " a.particulars,a.chequenumber as cheq_no,a.chequedate as cheq_date,opr.alphacode as opr, spr.alphacode as spr,a.entrynode, " & _
                            " entrytime as trntime,a.tokenid,a.scrollid,a.authorisationtime,a.authorisationnode, a.amount, a.crdr, d.name as trnname, " & _
                            "  0 as clgtype,b.openingbalance,b.closingbalance,AT.AlphaCode ,AT.CurrencyCode,d.Name as Type,' ' as bkname, ' ' as brname  "
                    If DeptStatus = 1 Then
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                    Else
                        strSql = strSql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                    End If
                    strSql = strSql & " from " & mSReportType & " a , transactiontype d, accounts ac,users opr,users spr, balances b, AccountType AT  "
                    If DeptStatus = 1 Then
                        strSql = strSql & ",branchdepartments BrnDept"
                    End If
                    ' Here the department link is a WHERE condition rather than an ANSI join, so
                    ' the comma-join form of the FROM list stays consistent.
                    strSql = strSql & " Where a.Type = d.code and UPPER(at.CurrencyCode) = UPPER(ac.CurrencyCode) and a.acno = ac.acno  and AT.Code = ac.AcType and a.Type = d.Code And a.acno = ac.acno and a.Operator = opr.Code And a.Supervisor =spr.Code  and a.trndate = b.trndate and a.acno= b.acno and a.branchcode = b.branchcode "
                    If DeptStatus = 1 Then
                        strSql = strSql & " and opr.userdeptcode=BrnDept.Code "
                        If DeptSelection = 1 Then
                            strSql = strSql & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If
                End If

                If mBranchCode <> HOBRANCHCODE Then
                    strSql = strSql & " and a.branchcode = " & mBranchCode
                Else
                    strSql = strSql & " and a.branchcode between " & mlngStBranch & " and " & mlngEnBranch
                End If
                If mSTrminalNo <> 0 Or mETrminalNo <> 0 Then
                    ' A null entrynode is counted as terminal 0, so a range that starts at 0 still
                    ' includes those rows.
                    strSql = strSql & " and UPPER(at.CurrencyCode) = UPPER(ac.CurrencyCode) and a.acno = ac.acno  AND " & GetIsNullForSQL() & "(a.entrynode,0) between " & mSTrminalNo & " and " & mETrminalNo
                    mStrTerminalno = "  Terminal from " & mSTrminalNo & " To " & mETrminalNo
                End If
                ' Status is compared with mAuthFor, with null treated as 0. Example: report 3
                ' keeps status 1 rows and every other report keeps status 0 rows. The type cutoff
                ' follows the same bank nature 15 rule as the clearing path.
                strSql = strSql & " and a.auto between " & mSTrnNO & " and " & mETrnNO & " and A.trndate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTDate, False) & "' and " & GetIsNullForSQL() & "(a.status,0)=" & mAuthFor & " and a.acno between " & mSacno & " and " & mEacno & IIf(getBankNature() = 15, " and a.type <=26 ", " and a.type <26 ")

                If mRepId <> 5 Then
                    If mRepId = 1 Then ' for displaying inward outward trn which are authorised
                        strSql = strSql & " and a.authorised = 1"
                    ElseIf mRepId = 2 Then
                        strSql = strSql & " and a.authorised = 0"
                    End If
                End If
                ' added for audit trail of rejected transaction
                If mRepId = 3 Then
                    If mCrDr = "Credit" Then
                        strSql = strSql & " and a.crdr <=3" & " and a.authorised =1 "
                    ElseIf mCrDr = "Debit" Then
                        strSql = strSql & " and a.crdr >=4" & " and a.authorised =1 "
                    Else
                        strSql = strSql & " and a.authorised=1"
                    End If
                End If
                ' Same operator range rules as the clearing path, but the values are compared
                ' without Trim. A string of spaces therefore counts as a supplied initial.
                If mSbranchCode = 12 Or mSbranchCode = 19 Then
                    If mOperator <> "" AndAlso mToOperator <> "" Then
                        strSql = strSql & " and UPPER(opr.alphacode) between '" & mOperator.ToUpper().Replace("'", "''") & "' and '" & mToOperator.ToUpper().Replace("'", "''") & "'"
                    ElseIf mOperator <> "" AndAlso mToOperator = "" Then
                        strSql = strSql & " and UPPER(opr.alphacode) = '" & mOperator.ToUpper().Replace("'", "''") & "'"
                    ElseIf mOperator = "" AndAlso mToOperator <> "" Then
                        strSql = strSql & " and UPPER(opr.alphacode) = '" & mToOperator.ToUpper().Replace("'", "''") & "'"
                    End If
                Else
                    If mOperator <> "" Then
                        strSql = strSql & " and UPPER(opr.alphacode) = '" & mOperator.ToUpper().Replace("'", "''") & "'"
                    End If
                End If
                If mSupervisor <> "" Then
                    strSql = strSql & " and UPPER(spr.alphacode) = '" & mSupervisor.ToUpper().Replace("'", "''") & "'"
                End If
                ' mTrnType and mCrDr are compared in upper case. In this mapping crdr 1 to 3 are
                ' credits and 4 to 6 are debits, with cash as 1 and 4, clearing as 2 and 5, and
                ' transfer as 3 and 6. An unrecognised transaction type adds no crdr filter.
                Select Case UCase(mTrnType)
                    Case "ALL"
                        If UCase(mCrDr) = "ALL" Then
                            strSql = strSql & " and a.crdr>0 and a.crdr< 7 "

                        ElseIf UCase(mCrDr) = "CREDIT" Then
                            strSql = strSql & " AND a.crdr >0 and a.crdr <4 "

                        ElseIf UCase(mCrDr) = "DEBIT" Then
                            strSql = strSql & " AND a.crdr >3 and a.crdr <7 "

                        End If
                    Case "CASH"
                        ' Cash excludes voucher type 1038 unless teller vouchers are requested. It
                        ' also takes crdr 3 and 6 rows whose vouchertakenfrom is 13, which the
                        ' TRANSFER case below leaves out, so the two types split those codes
                        ' between them.
                        If mIncludeTellerVch = False Then
                            strSql = strSql & " and a.vouchertype <> " & 1038
                        End If
                        If UCase(mCrDr) = "ALL" Then
                            strSql = strSql & "  and ((a.crdr =1 or a.crdr= 4) " & _
                                              " or ((crdr=3 or crdr =6) and vouchertakenfrom =13)) "
                        ElseIf UCase(mCrDr) = "CREDIT" Then
                            strSql = strSql & " AND ((a.crdr =1) or (crdr=3 and vouchertakenfrom =13))"

                        ElseIf UCase(mCrDr) = "DEBIT" Then
                            strSql = strSql & "  AND ((a.crdr =4) or (crdr=6 and vouchertakenfrom =13)) "

                        End If
                    Case "CLEARING"
                        If UCase(mCrDr) = "ALL" Then
                            strSql = strSql & " and (a.crdr =2 or a.crdr=5) "

                        ElseIf UCase(mCrDr) = "CREDIT" Then
                            strSql = strSql & " AND a.crdr =2 "

                        ElseIf UCase(mCrDr) = "DEBIT" Then
                            strSql = strSql & " AND a.crdr =5 "

                        End If
                    Case "TRANSFER"
                        If UCase(mCrDr) = "ALL" Then
                            strSql = strSql & " and (a.crdr =3 or a.crdr=6) " & _
                                              " and vouchertakenfrom <>13"
                        ElseIf UCase(mCrDr) = "CREDIT" Then
                            strSql = strSql & " AND a.crdr =3 " & _
                                              " and vouchertakenfrom <>13"
                        ElseIf UCase(mCrDr) = "DEBIT" Then
                            strSql = strSql & " AND a.crdr =6 " & _
                                              " and vouchertakenfrom <>13 "

                        End If
                End Select
                ' The default ordering also sorts by account type, currency and account number
                ' within each record number.
                Select Case orderBy
                    Case 0
                        strSql = strSql & " order by a.Auto,a.trndate,at.code,at.CurrencyCode,a.acno"
                    Case 1
                        strSql = strSql & " order by at.code"
                    Case 2
                        strSql = strSql & " order by a.Auto"
                End Select
                AddToLog("GetAuditTrialNew", strSql)
                DtTableT = OpenDataTable(strSql, "", True)
                ' The GoTo leaves the Try, so the Finally block still runs. The function then
                ' returns Nothing and blnDataChk keeps its incoming value.
                If DtTableT.Rows.Count <= 0 Then GoTo GetAuditTrialNewExit

                Try
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("BankName"), TextObject).Text = gStrRepHeader
                    ' The region date is looked up only when showsecondDate is set and the report
                    ' type is not 2. If the lookup is skipped or finds no row, mRegionDateString
                    ' adds nothing to the title, because an unassigned string concatenates as
                    ' empty.
                    If showsecondDate = True And objRpt.mByteReportType <> 2 Then
                        sqlRegionDate = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                        sRegionDate = ExecuteScalar(sqlRegionDate, True)
                        If IsNothing(sRegionDate) = True OrElse IsDBNull(sRegionDate) = True Then
                            mRegionDateString = ""
                        Else
                            mRegionDateString = " Region Date ( " & sRegionDate & " ) "
                        End If
                    End If
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("audittitle"), TextObject).Text = mReportTitle & " transactions audit trial" & " for the From date " & mFDate & " TO " & mTDate & "  taken on Date " & mWorkingDate.ToString("dd/MM/yyyy") & mRegionDateString
                    CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("text40"), TextObject).Text = "User ID : " & UserId & "/" & TerminalId

                Catch ex As Exception

                End Try

                ' The audit option is rebuilt here from the single mOperator value. A range
                ' entered through mToOperator does not appear in this header text.
                mAuditOption = ""
                If mOperator = "" Then
                    mAuditOption = "All Operator"
                Else
                    mAuditOption = "Operator initial = " & mOperator
                End If
                If mSupervisor = "" Then
                    mAuditOption = mAuditOption & " and All supervisor"
                Else
                    mAuditOption = mAuditOption & " and Supervisor initial=" & mSupervisor
                End If

                ' This line is outside a Try. A template without AuditOption raises an error,
                ' which is rethrown through LANVOVEXError.
                CType(objRpt.m_Report.ReportDefinition.Sections(1).ReportObjects("AuditOption"), TextObject).Text = "Starting A/c " & mSacno & " to " & mEacno & "  Starting Record no from " & mSTrnNO & " To " & mETrnNO & mStrTerminalno & " " & mAuditOption
                ' Summary reports skip the brief and detail section toggle and go straight to
                ' binding the data.
                If mblnSummary = True Then GoTo GetAuditTrialNewSkip

                Try
                    ' mBrief shows the second section of PageHeaderArea1, and a detailed run
                    ' suppresses it. A template without that area or section is ignored by the
                    ' empty Catch.
                    If mBrief = True Then
                        objRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = False
                    Else
                        objRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = True
                    End If
                Catch ex As Exception

                End Try

GetAuditTrialNewSkip:

                If DtTableT.Rows.Count <= 0 Then
                    blnDataChk = False
                    GoTo GetAuditTrialNewExit
                End If
                ' Only this path binds the main table for report ids 1, 2, 3 and 5. The clearing
                ' path bound its own table earlier.
                objRpt.m_Report.Database.Tables(0).SetDataSource(DtTableT)
            End If
            ' Reached after a successful bind on either path. This is the only place blnDataChk
            ' becomes True.
            GetAuditTrialNew = objRpt.m_Report
            blnDataChk = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuditTrialNew", g_modName, True)
        Finally
            ' Runs on every exit, including Exit Function, the GoTo jumps out of the Try and a
            ' rethrown error. It clears and disposes the working table and drops the clsCallReport
            ' reference.
            If IsNothing(DtTableT) = False Then
                DtTableT.Clear()
                DtTableT.Dispose()
                DtTableT = Nothing
            End If
            objRpt = Nothing
        End Try
' Target of the GoTo jumps taken when there are no rows. It sits after End Try, so the function
' returns whatever value was last assigned to it.
GetAuditTrialNewExit:
    End Function


#End Region
End Class
