' Builds Crystal Reports documents for two audits: transaction audit trails and user access logs.
' Each method loads a numbered report template through clsCallReport.GetReport and builds a SQL
' string by concatenation from its filter arguments. It logs that SQL with AddToLog, runs it
' through OpenDataTable and binds the resulting DataTable to the report's first database table. It
' then fills named header text objects. A caller gets the report only when rows were found, and
' the ByRef flag is set True only on that path; otherwise the function returns Nothing. Unhandled
' errors are rethrown as the exception that LANVOVEXError builds.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text

Partial Public Class ClsReport2
    Inherits clsCommon


    ''' <summary>
    ''' mRepId chooses the branch. A value of 4 reads clearingtransactions into template 57. Values
    ''' 1 to 3 read daily or monthly transactions into template 25. Any other value matches no Case,
    ''' so the function returns Nothing and leaves blnDataChk unchanged.
    ''' </summary>
    Public Function GetAuditTrial(ByRef blnDataChk As Boolean, ByVal mRepId As Short, ByVal mOperator As String, ByVal mSupervisor As String, ByVal mSTrnNO As Integer, ByVal mETrnNO As Integer, ByVal mSTrminalNo As Short, ByVal mETrminalNo As Short, _
                                  ByVal mTrnType As String, ByVal mSacno As Double, ByVal mEacno As Long, ByVal mWorkingDate As Date, _
                          ByVal mTrnStatus As Short, ByVal mAuthorise As Short, ByVal mAuditType As Short, ByVal mCrDr As String, _
                          ByVal mDateAudit As Date, ByVal mClgTyp As Short, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal showsecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strHideData As String
        Dim mTrndata As New DataTable
        Dim mWorkingStatus As Short
        Dim mCrDrLimit As Short
        Dim ReportDate As Date
        Dim intTranType As Object
        Dim oSb As New StringBuilder
        Dim msg As String = ""
        Dim objReport As New clsCallReport
        Dim sqlconn As clsSqlServer
        Dim strWDate As String, strToday As String
        Dim strTable As String


        Try

            ' Only report 2 dates its query by the working date. All other ids use the audit date,
            ' and the table choice in the 1-3 branch depends on this value.
            If mRepId = 2 Then
                ReportDate = mWorkingDate
            Else
                ReportDate = mDateAudit
            End If

            ' The status filter is 0 by default. Report 3 switches it to 1, so it lists rejected
            ' transactions instead of active ones.
            mWorkingStatus = 0

            If mRepId = 1 Then
                msg = "Authorised"
            ElseIf mRepId = 3 Then
                mWorkingStatus = 1
                msg = "Rejected Auth/UnAuth"
            End If

            sqlconn = New clsSqlServer
            strWDate = ""
            strToday = ""

            ' strWDate and strToday are suffixes placed after the working date and the audit date
            ' in the report titles.
            strWDate = GetRegionDateString(mWorkingDate, showsecondDate, objReport.mByteReportType, "Region Date-", True)

            strToday = GetRegionDateString(mDateAudit, showsecondDate, objReport.mByteReportType, "Region Date-", True)

            Select Case mRepId
                Case 4
                    ' If the template cannot be loaded, the jump to ErrLine skips the query and
                    ' the result stays Nothing.
                    If objReport.GetReport(57, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) = False Then
                        GoTo ErrLine
                    End If
                    intTranType = 0

                    mCrDrLimit = 4

                    ' The title is built from three codes, and a code outside the listed values
                    ' adds nothing. For example, mAuthorise=1, mTrnStatus=2 and mClgTyp=1 give
                    ' "Authorised Pending Normal Clearing".
                    If mAuthorise = 1 Then
                        msg = "Authorised"
                    Else
                        msg = "Un-authorised"
                    End If
                    If mTrnStatus = 2 Then
                        msg = msg + " Pending"
                    ElseIf mTrnStatus = 3 Then
                        msg = msg + " Credited"
                    ElseIf mTrnStatus = 0 Then
                        msg = msg + " Booking"
                    End If
                    If mClgTyp = 1 Then
                        msg = msg + " Normal Clearing"
                    ElseIf mClgTyp = 2 Then
                        msg = msg + " Second Normal Clearing"
                    ElseIf mClgTyp = 3 Then
                        msg = msg + " Hight Value"
                    ElseIf mClgTyp = 4 Then
                        msg = msg + " Instrument Clearing"
                    ElseIf mClgTyp = 5 Then
                        msg = msg + " Special Clearing"
                    ElseIf mClgTyp = 6 Then
                        msg = msg + " Return Clearing"
                    End If

                    ' Operator and supervisor are outer-joined, so a row whose user code has no
                    ' users entry still appears, with a null alphacode. Clearing branch and bank
                    ' names come from correlated subqueries keyed on the row's branch and bank
                    ' codes.
                    oSb.Append("select a.auto,entrytime as trntime,a.vouchernumber,c.alphacode,a.acno as ""number"",s.name, ")
                    oSb.Append(" a.amount,a.chequenumber, a.chequedate,u1.alphacode as operator, ")
                    oSb.Append(" u2.alphacode as supervisor, a.entrynode,a.particulars,a.scrollid,")
                    oSb.Append(" a.scrollid,a.clgtype,a.clgbranch ,a.bankcode,d.name as trntype,")
                    oSb.Append(" (select name from clearingbranches where ")
                    oSb.Append(" code = a.clgbranch and bankcode = a.bankcode and branchcode =a.branchcode) as clbran")
                    oSb.Append(",(select name from clearingbanks where code = a.bankcode and branchcode = a.branchcode) as clbank ")
                    oSb.Append(" from clearingtransactions a LEFT OUTER JOIN users u1 ON a.operator = u1.code LEFT OUTER JOIN users u2 ")
                    oSb.Append(" ON a.supervisor=u2.code,accounttype c,transactiontype d ,accounts s ")
                    oSb.Append(" where a.Type = d.Code And a.Acno = s.Acno And s.AcType = c.Code ")
                    ' Head office sees every branch. Any other branch is limited to its own rows.
                    If mBranchCode <> HOBRANCHCODE Then
                        oSb.Append(" and a.branchcode = " & mBranchCode)
                    End If
                    ' The clearing query fixes crdr at 2 and filters on the audit date. It uses
                    ' inclusive record, terminal and account ranges, and a null status counts as
                    ' 0. It also requires a transaction type below 26 and an account currency that
                    ' matches the account type's currency.
                    oSb.Append("and a.auto between " & mSTrnNO & " and " & mETrnNO & " and a.entrynode between " & CInt(mSTrminalNo) & " and " & CInt(mETrminalNo) & " and a.trndate='" & GetDateStringForSQL(mDateAudit, False) & "' and a.crdr=2 and " & GetIsNullForSQL() & "(a.status,0)=" & CInt(mTrnStatus) & " and a.acno between " & mSacno & " and " & mEacno & " and a.type <26 and UPPER(s.CurrencyCode) = UPPER(c.CurrencyCode)")

                    ' A value of 1 keeps authorised rows and 2 keeps unauthorised rows. Any other
                    ' value adds no authorisation filter.
                    If mAuthorise = 1 Then
                        oSb.Append(" and a.authorised = 1 ")
                    ElseIf mAuthorise = 2 Then
                        oSb.Append(" and a.authorised = 0 ")
                    End If

                    ' strHideData records the operator and supervisor filters for the AuditOption
                    ' text. In the SQL, both sides are upper-cased so the match ignores case, and
                    ' single quotes are doubled so the literal stays intact.
                    strHideData = ""
                    If Trim(mOperator) <> "" Then
                        oSb.Append(" and UPPER(u1.alphacode) = '" & mOperator.ToUpper().Replace("'", "''") & "'")
                        strHideData = "Operator initial=" & mOperator
                    Else
                        strHideData = "All Operator"
                    End If
                    If Trim(mSupervisor) <> "" Then
                        oSb.Append(" and UPPER(u2.alphacode) = '" & mSupervisor.ToUpper().Replace("'", "''") & "'")
                        strHideData = strHideData & " and Supervisor initial=" & mSupervisor
                    Else
                        strHideData = strHideData & " and All supervisor"
                    End If

                    ' Any nonzero clearing type below 7 filters on that type. A value of 0 or 7
                    ' and above keeps every clearing type.
                    If mClgTyp <> 0 And mClgTyp < 7 Then
                        oSb.Append(" and  a.clgtype = " & CInt(mClgTyp))
                    End If
                    oSb.Append(" order by a.vouchernumber")

                    ' The header texts are set inside a block whose errors are swallowed. If the
                    ' template lacks one named object, the texts after it stay unset and the
                    ' report is still returned.
                    Try
                        Dim ctx As TextObject

                        ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("audittitle")
                        ctx.Text = msg & " transactions audit trial for the date " & mDateAudit.ToString("dd/MM/yyyy") & strToday & " taken on Date " & CDate(mWorkingDate).ToString("dd/MM/yyyy") & strWDate & ""

                        ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("BankName")
                        ctx.Text = gStrRepHeader

                        ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("CurrentDateTime")
                        ctx.Text = "Date :" & Now.ToString("dd/MM/yyyy-HH:mm")

                        ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("text7")
                        ctx.Text = "User ID : " & UserId & "/" & TerminalId

                        ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("AuditOption")
                        ctx.Text = "Starting A/c " & mSacno & " to " & mEacno & _
                                 "  Starting Record no from " & mSTrnNO & " To " & mETrnNO & "  " & _
                                "  Terminal from " & CInt(mSTrminalNo) & " To " & CInt(mETrminalNo) & " " & _
                                 strHideData

                    Catch ex As Exception

                    End Try
                    ' The SQL is logged before it runs, so a failing query can still be seen in
                    ' the log.
                    AddToLog("GetAuditTrial", oSb.ToString())
                    mTrndata = OpenDataTable(oSb.ToString(), "", True)

                    ' An empty result binds nothing and leaves blnDataChk unchanged, so the
                    ' function returns Nothing.
                    If mTrndata.Rows.Count > 0 Then

                        objReport.m_Report.Database.Tables(0).SetDataSource(CType(mTrndata, System.Data.DataTable))

                        blnDataChk = True
                        GetAuditTrial = objReport.m_Report
                    End If
                Case 1, 2, 3

                    ' If template 25 fails to load, the else branch returns Nothing without
                    ' running any query.
                    If objReport.GetReport(25, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                        intTranType = 0
                        ' The final filter keeps rows with intTranType < crdr < mCrDrLimit. By
                        ' default that is crdr 1 to 6. "Credit" lowers the limit to 4, keeping 1
                        ' to 3. "Debit" raises the lower bound to 3, keeping 4 to 6.
                        mCrDrLimit = 7

                        msg = "Trn Type=" & mTrnType & " and Cr/Dr=" & mCrDr & " " & msg

                        If mCrDr = "Credit" Then
                            mCrDrLimit = 4
                        ElseIf mCrDr = "Debit" Then
                            intTranType = 3
                        End If

                        ' Rows come from DailyTransactions only when the report date equals the
                        ' working date, which is always the case for report 2. Otherwise they come
                        ' from MonthlyTransactions.
                        If ReportDate = mWorkingDate Then
                            strTable = "DailyTransactions"
                        Else
                            strTable = "MonthlyTransactions"
                        End If

                        ' Every detail table is outer-joined, so a transaction without deposit,
                        ' remittance, cash-token or user records still appears with nulls.
                        ' Remittance and cash details must match on auto, branch code and
                        ' transaction date.
                        oSb.Append("select a.auto as sr_no,entrytime as trntime,a.vouchernumber as voucher,")
                        oSb.Append(" c.alphacode as code,a.acno, ac.name,a.amount, a.crdr, ")
                        oSb.Append(" d.name as trnname,a.particulars,a.chequenumber as cheq_no, ")
                        oSb.Append(" a.chequedate as cheq_date,opr.alphacode as opr, ")
                        oSb.Append(" spr.alphacode as spr,a.entrynode,tcd.tokenid, ")
                        oSb.Append(" a.trndate,a.scrollid,f.depositnumber as depositnumber, ")
                        oSb.Append(" f.depositdate,f.dateofdeposit,f.interestrate, ")
                        oSb.Append(" f.periodmonth,f.perioddays,f.maturitydate, ")
                        oSb.Append(" f.maturityamount, f.interestfrequency,f.installmentamount, ")
                        oSb.Append(" t.rembranchcode as branchcode,t.scheduletype,t.schedulenumber,t.favouring, ")
                        oSb.Append(" t.bcremarks,t.advicenumber,t.advicedate,t.instrumentalpha, ")
                        oSb.Append(" t.instrumentnumber,t.protectionnumber,t.cotnumber,t.commission, ")
                        oSb.Append(" t.exchange,t.instrumentfrom,t.crossmarking, t.printstatus, ")
                        oSb.Append(" t.printedby,t.printedfromnode,t.remmitername,t.draftdetailcode, ")
                        oSb.Append(" t.authorisesign1,t.authorisesign2 from " & strTable & " a LEFT OUTER JOIN accounts ac ON a.acno = ac.acno ")
                        oSb.Append(" LEFT OUTER JOIN depositmaster f ON a.acno=f.acno AND a.depositnumber=f.depositnumber ")
                        oSb.Append(" LEFT OUTER JOIN trnremitdetails t ON a.auto=t.auto AND a.branchcode=t.branchcode AND a.trndate=t.trndate ")
                        oSb.Append(" LEFT OUTER JOIN trncashdetails tcd ON a.auto=tcd.auto AND a.branchcode=tcd.branchcode AND a.trndate=tcd.trndate ")
                        oSb.Append(" LEFT OUTER JOIN users opr ON a.operator=opr.code")
                        oSb.Append(" LEFT OUTER JOIN users spr ON a.supervisor=spr.code")
                        oSb.Append(" ,accounttype c,transactiontype d ")
                        oSb.Append(" where d.code=a.type and a.actype=c.code and UPPER(c.CurrencyCode) = UPPER(ac.CurrencyCode)  ")
                        If mBranchCode <> HOBRANCHCODE Then
                            oSb.Append(" and a.branchcode = " & mBranchCode)
                        End If
                        ' The query is limited to the chosen date, to status 0 (or 1 for report 3)
                        ' with null read as 0, and to the inclusive account range.
                        oSb.Append(" and A.trndate='" & GetDateStringForSQL(ReportDate, False) & "' and " & GetIsNullForSQL() & "(a.status,0)=" & CInt(mWorkingStatus) & " and a.acno between " & mSacno & " and " & mEacno & " ")
                        ' The record and terminal ranges apply only when both bounds are positive.
                        ' A 0 in either bound drops that filter.
                        If mSTrnNO > 0 AndAlso mETrnNO > 0 Then
                            oSb.Append(" and a.auto between " & mSTrnNO & " and " & mETrnNO)
                        End If
                        If mSTrminalNo > 0 AndAlso mETrminalNo > 0 Then
                            oSb.Append(" and a.entrynode between " & CInt(mSTrminalNo) & " and " & CInt(mETrminalNo))
                        End If
                        ' The restriction to transaction types below 26 is skipped only when
                        ' getBankNature returns 15.
                        If getBankNature() <> 15 Then
                            oSb.Append(" and a.type <26 ")
                        End If
                        ' Report 1 keeps authorised rows and report 2 keeps unauthorised rows.
                        ' Report 3 adds no clause here unless a Credit or Debit side is given.
                        If mRepId = 1 Then
                            oSb.Append(" and a.authorised = 1")
                        ElseIf mRepId = 2 Then
                            oSb.Append(" and a.authorised = 0")
                        End If
                        ' For report 3 with a Credit or Debit side, the query also requires
                        ' authorised rows and bounds crdr. These bounds agree with the crdr window
                        ' appended at the end.
                        If mRepId = 3 Then
                            If mCrDr = "Credit" Then
                                oSb.Append(" and a.crdr <=3 and a.authorised =1 ")
                            ElseIf mCrDr = "Debit" Then
                                oSb.Append(" and a.crdr >=4 and a.authorised =1 ")
                            End If
                        End If
                        ' Outside report 3, a transaction type other than "ALL" (in any case)
                        ' becomes a flag column of transactiontype that must equal 1. Every
                        ' character other than letters, digits and underscore is stripped first,
                        ' so "Cash Dr" becomes the column CashDr.
                        If UCase(mTrnType) <> "ALL" AndAlso mRepId <> 3 Then
                            oSb.Append(" and d." & System.Text.RegularExpressions.Regex.Replace(Trim(mTrnType), "[^A-Za-z0-9_]", "") & "=1 and d.code=a.type")
                        End If
                        ' Unlike the clearing branch, these checks do not trim the value. A
                        ' whitespace-only operator or supervisor therefore still adds a filter.
                        If mOperator <> "" Then
                            oSb.Append(" and UPPER(opr.alphacode) = '" & mOperator.ToUpper().Replace("'", "''") & "'")
                        End If
                        If mSupervisor <> "" Then
                            oSb.Append(" and UPPER(spr.alphacode) = '" & mSupervisor.ToUpper().Replace("'", "''") & "'")
                        End If
                        ' The crdr window closes the WHERE clause, and rows are ordered by voucher
                        ' number.
                        oSb.Append(" and a.crdr>" & intTranType & " and a.crdr< " & mCrDrLimit & " order by a.vouchernumber")

                        Try
                            Dim ctx As TextObject

                            ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("audittitle")
                            ctx.Text = msg & " transaction audit trial report for the date " & mWorkingDate.ToString("dd/MM/yyyy") & " Taken on Date " & CDate(mWorkingDate).ToString("dd/MM/yyyy") & strWDate & ""

                            ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("BankName")
                            ctx.Text = gStrRepHeader

                            ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("CurrentDateTime")
                            ctx.Text = "System Date : " & Now.ToString("dd/MM/yyyy-HH:mm")

                            ctx = objReport.m_Report.ReportDefinition.ReportObjects.Item("text40")
                            ctx.Text = "User ID : " & UserId & "/" & TerminalId

                        Catch ex As Exception
                        End Try
                        ' This builds the same operator and supervisor summary as the clearing
                        ' branch, but tests for an empty string without trimming.
                        strHideData = ""
                        If mOperator = "" Then
                            strHideData = "All Operator"
                        Else
                            strHideData = "Operator initial=" & mOperator

                        End If
                        If mSupervisor = "" Then
                            strHideData = strHideData & " and All supervisor"
                        Else
                            strHideData = strHideData & " and Supervisor initial=" & mSupervisor
                        End If

                        ' This assignment sits outside the guarded block, so a template without
                        ' AuditOption raises an error. The error leaves through LANVOVEXError.
                        Dim ctx1 As TextObject
                        ctx1 = objReport.m_Report.ReportDefinition.ReportObjects.Item("AuditOption")
                        ctx1.Text = "Starting A/c " & mSacno & " to " & mEacno & _
                         "  Starting Record no from " & mSTrnNO & " To " & mETrnNO & "  " & _
                        "  Terminal from " & CInt(mSTrminalNo) & " To " & CInt(mETrminalNo) & " " & _
                         strHideData

                        AddToLog("GetAuditTrial", oSb.ToString())

                        mTrndata = OpenDataTable(oSb.ToString(), "", True)
                        ' An empty result sets blnDataChk False and jumps to ErrLine, leaving the
                        ' result Nothing.
                        If mTrndata.Rows.Count <= 0 Then
                            blnDataChk = False
                            GoTo ErrLine
                        Else
                            objReport.m_Report.Database.Tables(0).SetDataSource(CType(mTrndata, System.Data.DataTable))
                            GetAuditTrial = objReport.m_Report
                            blnDataChk = True
                        End If
                    Else
                        GetAuditTrial = Nothing
                        GoTo ErrLine
                    End If
            End Select
' The label sits inside the Try block, so every GoTo reaches it and then passes through Finally.
ErrLine:

        Catch ex As Exception
            ' Every failure, including query errors, leaves as the exception built by LANVOVEXError
            ' with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetAuditTrial", g_modName, True)
        Finally
            ' Finally runs on every path, including the jumps and the rethrow. It clears the rows
            ' of mTrndata and disposes the table after any binding has already happened.
            oSb = Nothing
            If IsNothing(mTrndata) = False Then
                mTrndata.Clear()
                mTrndata.Dispose()
                mTrndata = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Reads one monthly access-log table, named from Cashdate's month name and year, joined to
    ''' users and menulist_net for the function name. Only the table for Cashdate's month is
    ''' queried, even when ToDate falls in a later month. The ByRef terminal bounds are read and
    ''' never changed.
    ''' </summary>
    Public Function getAccessLog(ByRef blndata As Boolean, _
                                  ByVal pFromUsers As Integer, _
                                  ByVal pToUsers As Integer, ByVal Cashdate As Date, _
                                  ByVal ToDate As Date, _
                                  ByRef lngStTerm As Integer, _
                                  ByRef lngEnTerm As Integer, ByVal mBranchCode As Integer, ByVal mWorkingDate As Object, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim ReportDoc As ReportDocument
        Dim objReport As New clsCallReport
        Dim DtMenu As New DataTable
        Dim strsql, strTm, strUser, strTerm As String
        Try
            ReportDoc = Nothing
            ' A reversed user range is swapped, so 20 and 5 become BETWEEN 5 AND 20. The terminal
            ' range is used as given, and a reversed terminal range matches no rows.
            If pToUsers < pFromUsers Then
                strUser = " and u.code Between  " & pToUsers & " And " & pFromUsers
            Else
                strUser = " and u.Code Between  " & pFromUsers & " And " & pToUsers
            End If
            strTerm = " and  a.terminalid between  " & lngStTerm & " and " & lngEnTerm & ""
            ' The time window is half-open so that the whole of ToDate is included. For example,
            ' Cashdate on the 1st and ToDate on the 3rd give starttime >= the 1st and < the 4th.
            strTm = " and a.starttime >= '" + GetDateStringForSQL(Cashdate, False) + "'"
            strTm = strTm & " and a.starttime < '" + GetDateStringForSQL(ToDate.AddDays(1), False) + "'"
            strsql = "select o.functionname ,a.starttime,a.EndTime , a.TerminalId ,u.AlphaCode" _
                    & " as userid, a.ClientIP" _
                    & " from" _
                    & " AccessLog" & GetMonthName(Cashdate.Month, True) & CStr(Cashdate.Year) _
                    & " a,users u ,menulist_net o" _
                    & " where o.ProgId = a.FunctionID " _
                    & " and a.userid = u.code" _
                    & " " & strUser & "" _
                    & " " & strTerm & "" _
                    & "" _
                    & "" _
                    & "" & strTm


            ' Head office sees access logs from every branch. Any other branch sees only its own.
            If mBranchCode <> HOBRANCHCODE Then
                strsql = strsql & " and a.branchcode =" & mBranchCode
            End If

            strsql = strsql & " order by a.starttime "

            AddToLog("getAccessLog", strsql)
            DtMenu = OpenDataTable(strsql, "", True)
            ' Template 9011 is loaded only after rows exist. With no rows, control goes to err1
            ' and the function returns Nothing, leaving blndata unchanged.
            If DtMenu.Rows.Count > 0 Then
                If objReport.GetReport(9011, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    objReport.m_Report.Database.Tables(0).SetDataSource(CType(DtMenu, System.Data.DataTable))
                    Try
                        ' The header and footer objects are looked up in the first section of
                        ' PageHeaderArea1 and PageFooterArea1. A missing object swallows the error
                        ' and leaves the remaining texts unset.
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Access Log Report As On Date " & Cashdate.ToString("dd/MM/yyyy")

                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid

                        CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")

                    Catch ex As Exception
                    End Try

                    blndata = True
                    getAccessLog = objReport.m_Report
                Else
                    getAccessLog = Nothing
                End If
            Else
                GoTo err1
            End If

' err1 exits normally, so the empty-result path returns Nothing without raising an error.
err1:
            Exit Function

        Catch ex As Exception
            ' Query and binding failures are rethrown as the exception built by LANVOVEXError,
            ' tagged with the method name and g_modName.
            Throw LANVOVEXError(ex, "getAccessLog", g_modName, True)
        End Try
    End Function


End Class
