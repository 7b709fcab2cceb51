' Builds a pay-order register as a Crystal Reports document. The constructors assemble a one-line
' bank and branch header. GetPayOrderReg takes a register type, date ranges, a branch and a list
' of remittance account codes, builds a SQL query, loads the rows into report 44 and returns the
' filled ReportDocument. It handles the type code twice: the first Select Case sets the date and
' status filter, the title and the date column caption, and the second chooses the tables and
' column list. The ByRef blnData flag tells the caller whether a report came back; when it is
' False the method returns Nothing.
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
    Inherits clsCommon
    Public gOuterJoin As String
    ''' <summary>
    ''' Parser whose RDBMSType is set in each full constructor from DBaseName(), so it matches the
    ''' database in use.
    ''' </summary>
    Public SqP As New clsSqlParser
    Public SqS As New clsSqlServer
    ''' <summary>
    ''' Module name passed to LANVOVEXError when GetPayOrderReg rethrows, so a wrapped error shows
    ''' where it came from.
    ''' </summary>
    Public g_modName As String
    Private strViewerDetail As String
    Private strError As String = ""
    ''' <summary>
    ''' Header line written into the report's txtbrname object, built once per instance as "bank,
    ''' branch, city, state".
    ''' </summary>
    Private gStrRepHeader As String
    ''' <summary>
    ''' Takes the bank name and all branch details from the NewHeader settings read from the
    ''' application base directory.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        ' Set before any query is built, so the parser works with the same database type as the
        ' SQL helpers.
        SqP.RDBMSType = DBaseName()
        Dim objNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewHeader.ClientName1
        gBranchState = objNewHeader.State
        gBranchCity = objNewHeader.City
        gBranchName = objNewHeader.ClientName2
        ' For example, bank "B", branch "X", city "C" and state "S" give the header "B, X, C, S".
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        ' The header object is released because only the four copied strings are kept.
        objNewHeader = Nothing
    End Sub

    Public Sub New()
        ' Delegates with the reporting-server flag off; MyClass binds to this class's own
        ' overload.
        MyClass.New(False)
    End Sub
    ''' <summary>
    ''' Unlike the first constructor, only the bank name comes from NewHeader; the branch, city and
    ''' state are the caller's values.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP.RDBMSType = DBaseName()
        Dim objNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewHeader.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewHeader = Nothing
    End Sub

    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        ' Same as the overload above with the reporting-server flag off.
        MyClass.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub

    ''' <summary>
    ''' mstrPayType selects the register: 0 issue, 1 paid, 2 unpaid, 3 duplicate, 4 cancelled, 5
    ''' stop-payment, 6 lapsed, 7 revalidate, 8 lost, 9 general. AccountCodeList is pasted verbatim
    ''' inside SQL IN (...) clauses, so it must already be a valid SQL list such as 101,102.
    ''' </summary>
    Public Function GetPayOrderReg(ByRef blnData As Boolean, ByVal mdblAcNo As Long, ByVal mvrPrintingDate As Date, _
                                   ByVal mstrPayType As Short, ByVal mvrStIssueDate As Date, ByVal mvrEndIssueDate As Date, _
                                   ByVal mvrStPayDate As Date, ByVal mvrEndPayDate As Date, _
                                   ByVal mBranchCode As Integer, ByVal mvrWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal AccountCodeList As String, _
                                   Optional ByVal mFDOnly As Boolean = False, _
                                   Optional ByVal intMultipleType As Short = 0) As ReportDocument
        Dim objRemitParameters As dBankParameters
        Dim tmpDtTable As DataTable
        Dim strTitle As String = ""
        Dim tmptitle As String = ""
        Dim mAccType As Short
        Dim tdt As DataTable
        Dim objReport As clsCallReport
        Dim strSQLstr As String = ""
        Dim t_strSQLstr As String = ""
        Dim f_strSQLstr As String
        Dim strsrc As String = ""
        Dim strsrt As String = ""
        tmpDtTable = New DataTable
        tdt = New DataTable
        objReport = New clsCallReport
        objRemitParameters = New dBankParameters
        Try
            ' Starts at Nothing, so the path where the template fails to load still returns
            ' Nothing.
            GetPayOrderReg = Nothing
            mAccType = objRemitParameters.GetValidChqPeriod()
            tmptitle = " Starting from " & mvrStIssueDate.ToString("dd/MM/yyyy") & " to " & mvrEndIssueDate.ToString("dd/MM/yyyy")
            ' Checks first that at least one listed account code has a remittance parameters row;
            ' with none the method stops before loading the template.
            f_strSQLstr = " select description as RemitAcNm from remitparameters where accountcode in (" & AccountCodeList & ")"
            AddToLog("GetPayOrderReg", f_strSQLstr)
            tdt = OpenDataTable(f_strSQLstr, "", True)
            If tdt.Rows.Count <= 0 Then
                blnData = False
                GetPayOrderReg = Nothing
                Exit Function
            Else
                ' A head-office caller sees every branch; any other branch code adds a filter on
                ' p.branchcode, which is appended to every query below.
                If mBranchCode <> HOBRANCHCODE Then
                    t_strSQLstr = " and p.branchcode =" & mBranchCode
                End If
                ' Only when report template 44 loads is a query built; otherwise blnData is set to
                ' False at the matching Else.
                If objReport.GetReport(44, RptFileTypeEnum.CBS, True) = True Then
                    Select Case mstrPayType
                        Case 0
                            ' Each strsrt fragment except type 9 starts with " and " because it is
                            ' appended after a WHERE clause that already has conditions.
                            strsrt = strsrt & " and (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') "
                            strTitle = "Pay-Order Issue Register For Issue Date between " & mvrStIssueDate.ToString("dd/MM/yyyy") & " to " & mvrEndIssueDate.ToString("dd/MM/yyyy") & " As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Pay-Order Issue Register"
                            ' The date column caption is set per type: "Paid Date" for types 0 and
                            ' 1 and "Date" for the others, while type 2 keeps the template's own
                            ' caption.
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Paid Date"
                        Case 1
                            strTitle = "Pay-Order paid Register"
                            ' The pay-date range is added unless both pay dates are null, and the
                            ' title grows to match.
                            If (IsDateNull(mvrStPayDate) And IsDateNull(mvrEndPayDate)) = False Then
                                strTitle = strTitle & " Payment Date between "
                                strsrt = strsrt & " and (p.paymentdate between '" & GetDateStringForSQL(mvrStPayDate, False) & "' and '" & GetDateStringForSQL(mvrEndPayDate, False) & "') and (p.status = 1 or p.status is null) "
                            End If
                            ' This status filter is appended whether or not a pay-date range was
                            ' given.
                            strsrt = strsrt & " and p.status = 1 "
                            ' The issue-date range is added to the paid register only when at
                            ' least one issue date is set.
                            If (IsDateNull(mvrStIssueDate) And IsDateNull(mvrEndIssueDate)) = False Then
                                strTitle = strTitle & " Issue Date between "
                                strsrt = strsrt & " and (p.trndate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "')"
                            End If
                            tmptitle = " Starting from " & mvrStPayDate.ToString("dd/MM/yyyy") & " to " & mvrEndPayDate.ToString("dd/MM/yyyy")
                            strTitle = strTitle & " As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Pay-Order Paid Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Paid Date"
                        Case 2
                            ' Keeps instruments issued in the range that were still outstanding at
                            ' the end issue date: status null or 0, status 5 with no payment date
                            ' or one after that date, or status 1 or 2 paid after it.
                            ' GetIsNullForSQL() is placed before "(expr, 0)", so its result acts
                            ' as the null-replacement function.
                            strsrt = strsrt & " and (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and (" & GetIsNullForSQL() & "(p.status,0) =0 or (p.status=5 and (p.PaymentDate > '" & GetDateStringForSQL(mvrEndIssueDate, False) & "' or p.PaymentDate is null )) or (" & GetIsNullForSQL() & "(p.status,0)in(1,2) and p.paymentdate >'" & GetDateStringForSQL(mvrEndIssueDate, False) & "'))  "
                            strTitle = "Un-paid Pay-Order Register For Issue Date between " & mvrStIssueDate.ToString("dd/MM/yyyy") & " to " & mvrEndIssueDate.ToString("dd/MM/yyyy") & " As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Un-Paid Pay-Order Register"
                        Case 3
                            ' Type 3 filters on c.TrnDate, the date of the remittransaction row
                            ' joined in its query, not on the pay order's issue date.
                            strsrt = strsrt & " and (c.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and p.status = 8  and c.isduplicateauthorised =1 "
                            strTitle = "Duplicate Pay-Order Register For Issue Date between " & mvrStIssueDate.ToString("dd/MM/yyyy") & " to " & mvrEndIssueDate.ToString("dd/MM/yyyy") & " As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Duplicate Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"

                        Case 4
                            ' Types 4, 5 and 8 filter on the pay order's issue date and on status
                            ' and authorisation flags from the joined table c.
                            strsrt = strsrt & " and (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and p.status =2 and c.indicator=2 and c.iscancelauthorised =1 "
                            strTitle = "Canceled Pay-Order Register OF A/C As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Canceled Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"
                        Case 5
                            strsrt = strsrt & " and (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and p.status = 4  and c.islostddauthorised =1 "
                            strTitle = "Stop-payment Pay-Order Register OF A/C As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Stop-payment Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"
                        Case 8
                            strsrt = strsrt & " and (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and p.status = 7  and c.islostddauthorised =1 "
                            strTitle = "Lost Pay-Order Register OF A/C As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Lost Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"
                        Case 7
                            ' Type 7 filters on p.InstrumentStatus because its query reads
                            ' trnremitdetails as p, not payordertransactions.
                            strsrt = strsrt & " and (c.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and p.InstrumentStatus =5  and c.isrevalidationauthorised =1 "
                            strTitle = "Revalidate Pay-Order Register OF A/C  As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Revalidate Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"
                        Case 6
                            ' t.BCLapsePeriod comes from the RemitParameters join that only the
                            ' type 6 query adds. For example, with a lapse period of 90, only
                            ' orders issued more than 90 days before the end issue date are kept,
                            ' and only if they were still unpaid at that date.
                            strsrt = strsrt & " and p.TrnDate < dateadd(d,-t.BCLapsePeriod,'" & GetDateStringForSQL(mvrEndIssueDate, False) & "') and (" & GetIsNullForSQL() & "(p.status,0)= 0  or (" & GetIsNullForSQL() & "(p.status,0) <>  0  and p.paymentdate >'" & GetDateStringForSQL(mvrEndIssueDate, False) & "'))"
                            ' The lapse test is also limited to the issue-date range.
                            strsrt = strsrt & " and (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') "
                            strsrc = " p.Operator = op.Code And p.Supervisor = sp.Code "
                            strTitle = "Lapsed Pay-Order Register OF A/C As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Lapsed Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"
                        Case 9
                            ' No leading " and " here, because the type 9 query puts strsrt
                            ' straight after "where" and appends the account filter after it.
                            strsrt = strsrt & " (p.TrnDate between '" & GetDateStringForSQL(mvrStIssueDate, False) & "' and '" & GetDateStringForSQL(mvrEndIssueDate, False) & "') "
                            If (IsDateNull(mvrStPayDate) And IsDateNull(mvrEndPayDate)) = False Then
                                ' The pay dates are formatted with SQLDATEFORMAT rather than
                                ' GetDateStringForSQL.
                                strsrt = strsrt & " and (p.paymentdate between '" & mvrStPayDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mvrEndPayDate.ToString(SQLDATEFORMAT(False)) & "')"
                            End If
                            strTitle = "Pay-Order Register OF A/C As On Date " & mvrPrintingDate.ToString("dd/MM/yyyy")
                            tmptitle = "Pay-Order Register"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtPaidDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date"
                    End Select
                    Dim strOprUserCode As String
                    Select Case mstrPayType
                        Case 0, 1, 6 'hardcoded as  0 item belongs to report 44 only 
                            ' Only types 0, 1 and 6 reach this branch, so type 0 takes the issuing
                            ' operator and types 1 and 6 take the paying operator.
                            If mstrPayType = 2 Or mstrPayType = 0 Then
                                strOprUserCode = "p.operator"
                            Else
                                strOprUserCode = "p.paidoperator"
                            End If
                            If mstrPayType = 6 Then 'hardcoded as validity in item belongs to report 44 only 
                                ' The type 6 query joins RemitParameters (Type 5, matched on
                                ' account code) so that the lapse filter's t.BCLapsePeriod can be
                                ' resolved.
                                strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                                 & " p.paymentdate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                                 & " p.commission," & GetIsNullForSQL() & "((select alphacode from users u where " & strOprUserCode & " =u.code ),'')opr," & GetIsNullForSQL() & "((select alphacode from users u1 where p.supervisor=u1.code),'') sup,p.status,P.commission as Chrages, " _
                                 & " p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,' ' as Remark,p.duplicatedate,p.crdr" & IIf(mstrPayType = 0, ",TM.BatchAuto, " & intMultipleType & " as MultipleType ", "") & " from RemitParameters t, payordertransactions p" & IIf(mstrPayType = 0, " left outer join TrnMultiplePayOrders TM on p.trndate = TM.trndate and p.branchcode=TM.BranchCode and p.Auto=TM.DDPODailyAuto  and Tm.subtrcode = 'BC' ", "") & " Where t.Type =5 and t.AccountCode =p.acno and p.acno in( " & AccountCodeList & ") and p.printedstatus =1 " & strsrt & t_strSQLstr
                            Else
                                ' For type 0 this adds a left join to TrnMultiplePayOrders and
                                ' outputs its BatchAuto and the caller's intMultipleType, so
                                ' single orders are kept, with BatchAuto null.
                                strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                                 & " p.paymentdate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                                 & " p.commission," & GetIsNullForSQL() & "((select alphacode from users u where " & strOprUserCode & " =u.code ),'')opr," & GetIsNullForSQL() & "((select alphacode from users u1 where p.supervisor=u1.code),'') sup,p.status,P.commission as Chrages, " _
                                 & " p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,' ' as Remark,p.duplicatedate,p.crdr" & IIf(mstrPayType = 0, ",TM.BatchAuto, " & intMultipleType & " as MultipleType ", "") & " from payordertransactions p" & IIf(mstrPayType = 0, " left outer join TrnMultiplePayOrders TM on p.trndate = TM.trndate and p.branchcode=TM.BranchCode and p.Auto=TM.DDPODailyAuto  and Tm.subtrcode = 'BC' ", "") & " Where p.acno in( " & AccountCodeList & ") and p.printedstatus =1 " & strsrt & t_strSQLstr
                            End If
                            ' intMultipleType 1 keeps only orders with a batch row, 2 keeps only
                            ' orders without one, and any other value keeps all.
                            If mstrPayType = 0 Then
                                If intMultipleType = 1 Then
                                    strSQLstr &= " and TM.BatchAuto > 0"
                                ElseIf intMultipleType = 2 Then
                                    strSQLstr &= " and (TM.BatchAuto is null or TM.BatchAuto = 0) "
                                End If
                            End If
                        Case 2
                            ' With mFDOnly set, only orders whose InstrumentFrom account has
                            ' BaseType 6 in Accounts are listed.
                            If Not mFDOnly Then
                                strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                                 & "  p.paymentdate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                                 & " p.commission,  " & GetIsNullForSQL() & "((select alphacode from users u where p.operator =u.code ),'') opr, " & GetIsNullForSQL() & "((select alphacode from users u1 where p.supervisor=u1.code),'') sup,p.status,P.commission as Chrages, " _
                                 & "  p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,' ' as Remark,p.duplicatedate,p.crdr,0 as BatchAuto from payordertransactions p " _
                                 & " where p.acno in (" & AccountCodeList & ") and p.printedstatus =1 " & strsrt & t_strSQLstr
                            Else
                                strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                                   & "  p.paymentdate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                                   & " p.commission,  " & GetIsNullForSQL() & "((select alphacode from users u where p.operator =u.code ),'') opr, " & GetIsNullForSQL() & "((select alphacode from users u1 where p.supervisor=u1.code),'') sup,p.status,P.commission as Chrages, " _
                                   & "  p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,' ' as Remark,p.duplicatedate,p.crdr,0 as BatchAuto from payordertransactions p ,Accounts A " _
                                   & " where p.acno in ( " & AccountCodeList & " ) and p.printedstatus =1 " _
                                   & " and A.Acno = p.InstrumentFrom and  a.BaseType = 6 " _
                                   & " and  p.InstrumentFrom is not null  " & strsrt & t_strSQLstr
                            End If
                        Case 4
                            ' The cancellation row in remittransaction is matched on branch,
                            ' instrument number and issue date; its date, charges and particulars
                            ' replace the pay-order values in the output.
                            strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                              & " c.trndate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                              & " p.commission,op.alphacode as opr,sp.alphacode as sup,p.status,c.chargeamount as Chrages, " _
                              & " p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,c.particulars as Remark,p.duplicatedate,p.crdr,0 as BatchAuto " _
                              & " from payordertransactions p,users op,users sp,remittransaction c" _
                              & " Where c.Operator = op.Code And c.Supervisor = sp.Code " _
                              & " and p.branchcode =c.branchcode and p.instrumentnumber =c.instrumentnumber " _
                              & " and p.trndate = c.instrumentdate " _
                              & " and p.acno in (" & AccountCodeList & ") and p.printedstatus =1 " & strsrt & t_strSQLstr
                        Case 7
                            ' Reads trnremitdetails and renames its columns to the names the other
                            ' queries use, with a null duplicatedate and 0 crdr, so the same
                            ' report fields bind.
                            strSQLstr = "select p.auto,p.acno,p.InstrumentAlpha as alphaseries,p.instrumentnumber as instrumentnumber, p.protectionnumber,p.trndate as IssueDt, " _
                              & " c.trndate as trndate,p.favouring, p.bcremarks accountparticular,p.RemmiterName as remmittername,c.amount,p.instrumentfrom, " _
                              & " p.commission,op.alphacode as opr, sp.alphacode as sup,p.InstrumentStatus as status,c.chargeamount as Chrages, " _
                               & "  p.DupInstrumentAlpha as dupalpha, p.DupInstrumentNumber as DupInstNo, c.particulars as Remark,cast(null as datetime) duplicatedate,0 crdr,0 as BatchAuto  " _
                              & " from trnremitdetails p,users op,users sp,remittransaction c " _
                              & " Where c.Operator = op.Code And c.Supervisor = sp.Code " _
                              & " and p.branchcode =c.branchcode and p.instrumentnumber =c.instrumentnumber " _
                              & " and p.trndate = c.instrumentdate " _
                              & " and p.acno in (" & AccountCodeList & ") and p.printstatus =1 " & strsrt & t_strSQLstr
                        Case 5, 8
                            ' Stop-payment and lost orders come from draftlost, linked to the
                            ' order through trnremitdetails, with both sides limited to the 'BC'
                            ' subtype.
                            strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                               & " c.transactiondate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                               & " p.commission,op.alphacode as opr,sp.alphacode as sup,p.status,c.chargesamount as Chrages, " _
                               & " p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,c.remark1 as Remark,p.duplicatedate, 0 as crdr,0 as BatchAuto " _
                               & " from payordertransactions p,users op,users sp " _
                               & " ,trnremitdetails b,draftlost c " _
                               & " Where c.Operator = op.Code And c.Supervisor = sp.Code " _
                               & " and  p.Auto = b.Auto And p.TrnDate = b.TrnDate And p.BranchCode = b.BranchCode And p.acno = b.acno " _
                               & " and p.branchcode =c.branchcode and p.instrumentnumber =c.instrumentnumber " _
                               & " and p.trndate = c.issuedate " _
                               & " and UPPER(b.subtrcode) ='BC' and UPPER(c.ddmttt)='BC' " _
                               & " and p.acno in ( " & AccountCodeList & " ) " _
                               & " and p.printedstatus =1 " & strsrt & t_strSQLstr
                        Case 3
                            ' The duplicate instrument alpha and number come from trnremitdetails,
                            ' not from the pay order.
                            strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                               & " c.trndate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                               & " p.commission,op.alphacode as opr,sp.alphacode as sup,p.status,c.chargeamount as Chrages, " _
                               & " b.dupinstrumentalpha as dupalpha,b.dupinstrumentnumber as DupInstNo,c.particulars as Remark,p.duplicatedate, 0 as crdr,0 as BatchAuto " _
                               & " from payordertransactions p,users op,users sp,trnremitdetails b,remittransaction c " _
                               & " Where c.Operator = op.Code And c.Supervisor = sp.Code " _
                               & " and p.auto = b.auto and p.trndate =b.trndate and p.branchcode = b.branchcode " _
                               & " and p.acno = b.acno" _
                               & " and p.branchcode =c.branchcode and p.instrumentnumber =c.instrumentnumber " _
                               & " and p.trndate = c.instrumentdate and subtrcode ='BC' " _
                               & " and p.acno in ( " & AccountCodeList & " ) and p.printedstatus =1 " & strsrt & t_strSQLstr
                        Case 9
                            ' opr is the issuing operator when the status is null, 0 or 2, and the
                            ' paying operator otherwise.
                            strSQLstr = "select p.auto,p.acno,p.alphaseries,p.instrumentnumber as instrumentnumber,p.protectionnumber,p.trndate as IssueDt, " _
                               & " p.paymentdate as trndate,p.favouring,p.accountparticular,p.remmittername,p.amount,p.instrumentfrom, " _
                              & " p.commission," & GetIsNullForSQL() & "(case when " & GetIsNullForSQL() & "(p.status,0) in (0,2) then (select alphacode from users u where p.operator =u.code )  else (select alphacode from users u where p.paidoperator =u.code ) end,'') opr, " _
                              & GetIsNullForSQL() & "((select alphacode from users u1 where p.supervisor=u1.code),'') sup, " _
                             & " P.status   ,P.commission as Chrages, p.duplicatealpha as dupalpha,p.duplicateinstno as DupInstNo,' ' as Remark,p.duplicatedate,p.crdr,0 as BatchAuto " _
                              & " from payordertransactions p where " & strsrt & " and p.acno in (" & AccountCodeList & ") " & t_strSQLstr
                    End Select
                    ' Every register is sorted by issue date; the unpaid register is also sorted
                    ' by instrument number within a date.
                    strSQLstr = strSQLstr & " order by IssueDt" & IIf(mstrPayType = 2, ",Instrumentnumber", "")
                    AddToLog("GetPayOrderReg", strSQLstr)
                    tmpDtTable = OpenDataTable(strSQLstr, "", True)
                    ' No matching rows ends the call with Nothing and blnData False, even though
                    ' the template was already loaded.
                    If tmpDtTable.Rows.Count <= 0 Then
                        blnData = False
                        GetPayOrderReg = Nothing
                        Exit Function
                    Else
                        ' The query's column names must match the fields of the template's first
                        ' table.
                        objReport.m_Report.Database.Tables(0).SetDataSource(tmpDtTable)
                        Try
                            ' The group header and footer are shown only for the general register
                            ' (type 9) and hidden for all others.
                            If mstrPayType <> 9 Then
                                objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                                objReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True

                            Else
                                objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                                objReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                            End If

                            ' The formula is set to the working date minus six months, in quotes
                            ' so the formula sees a string. DateAdd clamps the day, so 31 August
                            ' gives the last day of February.
                            objReport.m_Report.DataDefinition.FormulaFields("LapsedDt").Text = """" & DateAdd(DateInterval.Month, -6, mvrWorkingDate) & """"
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("SystemDatetime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time " & Now.ToString("HH:mm")
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                        Catch ex As Exception

                        End Try

                    End If
                    ' The Else of the no-rows test also falls through to here, so a non-empty
                    ' result is marked as found.
                    blnData = True
                    GetPayOrderReg = objReport.m_Report
                Else
                    blnData = False
                End If
            End If
        Catch ex As Exception
            ' All other failures, including a bad query, are rethrown wrapped with the method and
            ' module name.
            Throw LANVOVEXError(ex, "GetPayOrderReg", g_modName, True)
        End Try
    End Function

End Class
