' Turns report filters into SQL, runs the query through OpenDataTable and hands the rows to a
' Crystal Reports template loaded by clsCallReport.GetReport. Every method follows the same
' contract: when the query returns no rows, blnData is set False and Nothing is returned.
' Otherwise the page-header text objects get gStrRepHeader, the user and terminal, and the
' optional subtitle, the table is bound to the report's first table, and m_Report is returned with
' blnData True. The order differs: two methods load the template before querying and two query
' first. Every exception is rewrapped through LANVOVEXError with the method name and g_modName.
Imports System.Data
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VstlCKBarcode128
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Builds the report of loan recovery against each staff member's allotted target for staff
    ''' codes pFromUid to pToUID and account types pFAcType to pTAcType, both ends inclusive, in
    ''' branch mbranchcode. Returns Nothing with blnData False when no rows are found.
    ''' </summary>
    Public Function GetRecoveryAgnstTarget(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFromUid As Integer, _
                                           ByVal pToUID As Integer, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mworkingdate As Date, _
                           ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '----------------------------------------------------------------------------------'
        'Code History: Success '
        '----------------------------------------------------------------------------------'
        '----------------------------------------------------------------------------------'
        'Logic used: To fetch the records according to selection.    '
        '----------------------------------------------------------------------------------'
        Dim dt As New DataTable
        ' RepObj.GetReport loads the template into RepObj.m_Report, and every later header edit
        ' and data binding goes through that object.
        Dim RepObj As New clsCallReport
        Dim mSqlStr As String
        ' mTrnMonthTable is assigned only when the start date is before the working date;
        ' otherwise it stays Nothing.
        Dim mTrnMonthTable As String

        Try
            '----------------------------------------------------------------------------------'
            'Open the report file.   '
            '----------------------------------------------------------------------------------'
            If RepObj.GetReport(13533, RptFileTypeEnum.crptToWindow, True) = True Then
                ' A period that starts before the working date also needs posted history. Example:
                ' 1 Mar to 20 Mar of one year, with working date 25 Mar, reads the table
                ' GetTrnMonthTableName returns for March; 20 Feb to 10 Mar spans two months and
                ' reads MonthlyTrnView.
                If mvarStDate < mworkingdate Then
                    If mvarStDate.Month = mvarEnDate.Month And mvarStDate.Year = mvarEnDate.Year Then
                        mTrnMonthTable = GetTrnMonthTableName(mvarStDate, True)
                    Else
                        mTrnMonthTable = "MonthlyTrnView"
                    End If
                End If
                ' AndAlso short-circuits, so Trim is never called on the Nothing value left when
                ' the start date is not before the working date. A blank table name also falls
                ' through to the daily-only query.
                If mvarStDate < mworkingdate AndAlso mTrnMonthTable.Trim <> "" Then
                    ' Amounts with status 0, crdr below 4 and type below 26 are summed per acno in
                    ' dailytransactions and in the history table. The two are combined with union
                    ' all and summed again, giving one total per account. The left outer join
                    ' keeps allotted accounts with no recovery, whose Recoveramount comes back
                    ' null. Staff code and account type ranges use BETWEEN, so both ends are
                    ' included.
                    mSqlStr = "select u.code,u.name as EmpName,u.alphacode,a.branchcode,a.Acno,a.Name,r.RecMonth,r.Recyear,r.Balance,b.clearbalance," _
                            & "r.recoverytarget,t.amount as Recoveramount from RecoveryAllotment r,accounts a,accountmaster b  left outer join " _
                            & "(select acno,sum(Amount) as amount from   (select acno,sum(amount) as Amount from dailytransactions where status = 0 and crdr <4 and type < 26 and trndate between '" _
                            & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  group by acno  union all select acno,sum(amount) as Amount from " _
                            & mTrnMonthTable & " where status = 0 and crdr <4 and type <26 and trndate between '" _
                            & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  group by acno) a group by acno ) t " _
                            & " on t.acno=b.acno  ,users u where a.acno =r.acno and a.acno =b.acno and u.code = r.EmpCode  " _
                            & " and u.code between " & pFromUid & " and " & pToUID _
                            & " and a.branchcode = " & mbranchcode & " and a.actype between " & pFAcType & " and " & pTAcType
                Else
                    ' Only dailytransactions is summed here. The extra t.acno=a.acno condition in
                    ' the WHERE clause drops accounts with no matching transaction, so unlike the
                    ' other branch no row has a null Recoveramount.
                    mSqlStr = "select u.code,u.name as EmpName,u.alphacode,a.branchcode,a.Acno,a.Name,r.RecMonth,r.Recyear,r.Balance,b.clearbalance," _
                            & "r.recoverytarget,t.amount as Recoveramount from RecoveryAllotment r,accounts a,accountmaster b  left outer join " _
                            & "(select acno,sum(Amount) as amount from   ( select acno,sum(amount) as Amount from dailytransactions where status = 0 and crdr <4 and type <26 and trndate between '" _
                            & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  group by acno) a group by acno ) t " _
                            & " on t.acno=b.acno ,users u where a.acno =r.acno and a.acno =b.acno and t.acno=a.acno and u.code = r.EmpCode  " _
                            & " and u.code between " & pFromUid & " and " & pToUID _
                            & " and a.branchcode = " & mbranchcode & " and a.actype between " & pFAcType & " and " & pTAcType
                End If

                dt = OpenDataTable(mSqlStr, "", True)
                AddToLog("GetDueInstallmentRegister", mSqlStr)
            End If
            ' If GetReport returns False, dt is still the empty table created at declaration, so
            ' the method returns Nothing with blnData False instead of failing on a null table.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Both text objects are looked up by name in the first section of PageHeaderArea1. A
            ' template without them throws, and the outer Catch handles it.
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            ' The subtitle has its own Try with an empty Catch, so a template without a RepTitle
            ' object still renders with no subtitle.
            Try
                CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try
            ' The report fields bind by column name, so aliases such as EmpName and Recoveramount
            ' in the query must match the template.
            RepObj.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            '----------------------------------------------------------------------------------'
            'Return the report object   '
            '----------------------------------------------------------------------------------'
            Return RepObj.m_Report
        Catch ex As Exception
            ' The rewrapped exception is thrown to the caller, so a failure yields neither a
            ' report nor a blnData value.
            Throw LANVOVEXError(ex, "GetRecoveryAgnstTarget", g_modName, True)
        Finally
            ' Finally runs on every exit, including both Return statements, and clears only the
            ' local reference.
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the loan payment-from-salary due list for one branch. It filters by instruction
    ''' amount range, due working date range and the receipt state chosen by pRepType.
    ''' </summary>
    Public Function GetPaymentFromSalaryAccountsRep(ByRef blnData As Boolean, ByVal mFromAmount As Decimal, ByVal mToAmount As Decimal, _
                                            ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, _
                                            ByVal terminalid As Integer, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, _
                                            ByVal RepSubTitle As String, ByVal pRepType As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '----------------------------------------------------------------------------------'
        'Code History: Success '
        '----------------------------------------------------------------------------------'
        '----------------------------------------------------------------------------------'
        'Logic used: To fetch the records according to selection.    '
        '----------------------------------------------------------------------------------'
        Dim dt As New DataTable
        Dim RepObj As New clsCallReport
        Dim mSqlStr As String
        ' pSRCondition is spliced directly into the WHERE clause and must start with " and ".
        Dim pSRCondition As String
        Try
            ' pRepType 1 keeps ReceivedInd 1, type 2 keeps null or any value other than 1 and 9,
            ' and type 3 keeps 9. Any other value leaves pSRCondition Nothing, which concatenates
            ' as an empty string, so no receipt filter is applied.
            If pRepType = 1 Then
                pSRCondition = " and d.ReceivedInd=1 "
            ElseIf pRepType = 2 Then
                pSRCondition = " and (d.ReceivedInd is null or d.ReceivedInd not in (1,9)) "
            ElseIf pRepType = 3 Then
                pSRCondition = " and d.ReceivedInd=9 "
            End If
            '----------------------------------------------------------------------------------'
            'Open the report file.   '
            '----------------------------------------------------------------------------------'
            If RepObj.GetReport(13543, RptFileTypeEnum.crptToWindow, True) = True Then
                ' users is left-joined so rows with no receiving operator keep a null
                ' ReceivedAlpha, and cities is left-joined so employers without a city code stay
                ' in. Instructions with Status 9 and accounts whose status is 9 are excluded, with
                ' a null account status counted as 0. Example: amounts 1000 to 5000 include an
                ' instruction of exactly 5000, because BETWEEN is inclusive.
                mSqlStr = "select a.name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPhone2,C.ResPin," _
                    & "l.EmployerName,l.EmployerAdd1,l.EmployerAdd2,l.EmployerAdd3,cities.Name as EmployerCity,l.EmployerPincode,  " _
                    & " d.AutoNo,d.BranchCode,d.LoanAcNo,d.InstructionAmount,d.InstDate,d.DueInst,d.PaidInst,d.InstAmount,d.WorkingDate as DueDate," _
                    & "d.ReceivedInd,d.ReceivedOpr,d.ReceivedCrDr,d.RefAuto,d.RefBranchCode,d.RefDate, u.AlphaCode as ReceivedAlpha " _
                    & " from LoanPaymentFromSalaryDue d left outer join users u on d.ReceivedOpr=u.code  , Accounts a, Customer c, " _
                    & "LoanPaymentFromSalary l left outer join cities on l.EmployerCity=cities.code  " _
                    & "where l.AutoNo=d.InstructionAuto and l.Status<>9 and d.Loanacno=a.acno and a.customernumber=c.code " & pSRCondition _
                    & " and d.InstructionAmount between " & mFromAmount & " and " & mToAmount _
                    & " and d.WorkingDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" _
                    & GetDateStringForSQL(mvarEnDate, False) & "' and a.BranchCode=" & mbranchcode _
                    & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 Order by d.AutoNo"
                ' The query runs only after the template has loaded; if loading fails, dt stays
                ' empty and the row check returns Nothing.
                dt = OpenDataTable(mSqlStr, "", True)
            End If
            ' The log call sits outside the GetReport branch, so it runs whether or not the query
            ' ran.
            AddToLog("GetPaymentFromSalaryAccountsRep", mSqlStr)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' In this template, text13 holds the bank header and text16 holds the user and
            ' terminal.
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            Try
                CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception

            End Try
            ' Column aliases such as EmployerCity, DueDate and ReceivedAlpha must match the field
            ' names in template 13543.
            RepObj.m_Report.Database.Tables(0).SetDataSource(dt)

            blnData = True
            '----------------------------------------------------------------------------------'
            'Return the report object   '
            '----------------------------------------------------------------------------------'
            Return RepObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPaymentFromSalaryAccountsRep", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fills the ByRef dt with loans whose authorised disbursements exceed the principal already
    ''' recorded. Callers that only need the rows pass blnReport False.
    ''' </summary>
    Public Function GetPendingDisbursementMHCReport(ByRef blnData As Boolean, ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                        ByVal userid As String, ByVal terminalid As Integer, ByVal pRepType As Short, ByRef dt As DataTable, ByVal blnReport As Boolean, ByVal RepSubTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '------------------------------------------------------------------------------------------------------'
        'Code History: Success  '
        '------------------------------------------------------------------------------------------------------'
        '------------------------------------------------------------------------------------------------------'
        'Logic used: To fetch the records according to selection.    '
        '------------------------------------------------------------------------------------------------------'
        Dim RepObj As New clsCallReport
        Dim mSqlStr As String
        Dim mCondStr As String = String.Empty

        Try
            ' pRepType 1 keeps schedule rows dated on the working date, 2 keeps rows before it,
            ' and any other value keeps rows on or before it. Example: with working date 10 Jun,
            ' type 1 keeps 10 Jun, type 2 keeps 9 Jun and earlier, and type 3 keeps 10 Jun and
            ' earlier.
            If pRepType = 1 Then
                mCondStr = " and b.DisbDate = '" & GetDateStringForSQL(mworkingdate, False) & "' "
            ElseIf pRepType = 2 Then
                mCondStr = " and b.DisbDate < '" & GetDateStringForSQL(mworkingdate, False) & "' "
            Else
                mCondStr = " and b.DisbDate <= '" & GetDateStringForSQL(mworkingdate, False) & "' "
            End If
            ' Schedule rows that are not Status 9, have a null-or-0 status and Authorised 1 or 2
            ' are summed per account after the date filter, so DisbDate is the latest date inside
            ' the filter. The limit subquery sums non-Status-9 LimitAccount rows whose todatint is
            ' null or 0. An account without such a row, or without a loandetails row, is left out
            ' by the inner joins. Example: DisbAmount 500000 and Principle 300000 give
            ' PendingAmount 200000 and the row is kept; a Principle of 500000 gives 0 and the row
            ' is dropped.
            mSqlStr = "SElect a.Acno ,  a.Name, " & GetIsNullForSQL() & "(b.DisbAmount,0) as DisbAmount,  " _
                    & GetIsNullForSQL() & "(ld.Principle,0) Principle,b.DisbDate,(" _
                    & GetIsNullForSQL() & "(b.DisbAmount,0) - " & GetIsNullForSQL() & "(ld.Principle,0))  as PendingAmount," _
                    & " lm.Limitamount from Accounts a , loandetails ld, " _
                    & "(select acno,SUM(amount) as limitamount from LimitAccount where Status<>9 and " & GetIsNullForSQL() & "(todatint,0) = 0 group by acno) lm," _
                    & "(select acno,Max(b.DisbDate) as DisbDate,SUM(DisbAmount) as DisbAmount " _
                    & " from DisbursementSchedule b where Status<>9 and " & GetIsNullForSQL() & "(b.Status,0) = 0 " _
                    & mCondStr _
                    & " and " & GetIsNullForSQL() & "(b.Authorised,0) in(1,2) group by acno) b " _
                    & " where a.Acno = b.Acno  and  (" & GetIsNullForSQL() & "(b.DisbAmount,0) - " & GetIsNullForSQL() & "(ld.Principle,0)) > 0" _
                    & " and a.Acno=lm.AcNo and a.Acno=ld.Acno  and a.BranchCode = " & mbranchcode _
                    & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 Order By  b.DisbDate desc, a.Acno"

            ' The query runs before any template is loaded, so data-only callers get dt without
            ' opening the report file.
            dt = OpenDataTable(mSqlStr, "", True)

            ' On this early return blnData is not assigned; the caller reads the rows from dt.
            If blnReport = False Then
                Return Nothing
            End If

            ' When GetReport fails, Exit Function returns Nothing and leaves blnData unassigned.
            If RepObj.GetReport(13546, RptFileTypeEnum.crptToWindow, True) = True Then
                '------------------------------------------------------------------------------------------------------'
                'Open the report file.   '
                '------------------------------------------------------------------------------------------------------'
            Else
                '------------------------------------------------------------------------------------------------------'
                'Exit if not successful.    '
                '------------------------------------------------------------------------------------------------------'
                Exit Function
            End If
            AddToLog("GetPendingDisbursementMHCReport", mSqlStr)
            ' This check runs after the template is loaded, so an empty result still costs a
            ' report open.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            Try
                CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try
            ' The table bound here is the same object handed back through the ByRef dt.
            RepObj.m_Report.Database.Tables(0).SetDataSource(dt)

            blnData = True
            '--------------------------------------------------------------------------------------------------------------'
            'Return Report Object  '
            '--------------------------------------------------------------------------------------------------------------'
            Return RepObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingDisbursementMHCReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Summarises one day's authorised cash-batch transactions per cashier, account, account type
    ''' and debit/credit group for one branch and a range of user codes.
    ''' </summary>
    Public Function GetCashierSummaryForControllerReport(ByRef blnData As Boolean, ByVal pFromUserId As Integer, ByVal pToUserId As Integer, ByVal pDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal RepSubTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '--------------------------------------------------------------------------------------------------------------'
        'Code History:  Success '
        '--------------------------------------------------------------------------------------------------------------'
        '--------------------------------------------------------------------------------------------------------------'
        'Logic used: To fetch the records according to selection.  '
        '--------------------------------------------------------------------------------------------------------------'
        Dim dt As DataTable
        Dim RepObj As New clsCallReport
        Dim mSqlStr As String
        Dim mTable As String
        Try
            ' Transactions on the current working date are in DailyTransactions; any other date
            ' reads the table returned by GetTrnMonthTableName1.
            If pDate = mworkingdate Then
                mTable = "DailyTransactions"
            Else
                mTable = GetTrnMonthTableName1(pDate)
            End If
            ' The first half covers account types other than 1 and 2 and reports each one's GL
            ' account number from accounttype as AcNo. The second half covers types 1 and 2 under
            ' their own acno, excluding branch HO accounts. CrDr 1 to 3 maps to 1 and 4 to 6 maps
            ' to 4; any other CrDr gives null. Only rows whose TDBatchNumber occurs on the same
            ' date with CrDr 1 or 4 are kept. Example: CrDr 1 for 100 and CrDr 2 for 50 on one
            ' account, user and type sum to a single CrDr1 1 row of 150.
            mSqlStr = "select ab.code,ab.acno,a.name, ab.trndate,ab.alphacode,ab.actype,ab.crdr1,SUM(ab.amount) amount " _
                    & "from  (select at.glaccountnumber as AcNo, u.code,d.trndate,u.AlphaCode,d.AcType,case d.CrDr when 1 then 1 when 2 then 1 when 3 then 1 when 4 then 4 when 5 then 4 when 6 then 4 end as CrDr1,d.Amount from " _
                    & mTable & " d, users u, accounttype at  where d.AcType=at.Code and d.Status=0 and d.Authorised=1 and " _
                    & "d.operator=u.code and d.TDBatchNumber in (select TDBatchNumber from " & mTable _
                    & " where trndate=d.TrnDate and CrDr in (1,4))  and d.AcType<>1 and d.AcType<>2  and " _
                    & "d.transactioncode=" & mbranchcode & " and u.Code between " & pFromUserId _
                    & " and " & pToUserId & " and d.TrnDate='" & GetDateStringForSQL(pDate, False) _
                    & "' union all  select d.acno, u.code,d.trndate,u.AlphaCode,d.AcType,case d.CrDr when 1 then 1 when 2 then 1 when 3 then 1 when 4 then 4 when 5 then 4 when 6 then 4 end as CrDr1,d.Amount from " _
                    & mTable & " d, users u  where d.Status=0 and d.Authorised=1 and d.operator=u.code and d.TDBatchNumber in (select TDBatchNumber from " & mTable _
                    & " where trndate=d.TrnDate and CrDr in (1,4)) and d.AcType in (1,2) and d.Acno not in (select HOaccountnumber from branchhoaccounts) and d.transactioncode=" & mbranchcode _
                    & " and u.Code between " & pFromUserId & " and " & pToUserId & " and d.TrnDate='" & GetDateStringForSQL(pDate, False) _
                    & "' ) ab, accounts a where ab.acno=a.Acno   group by ab.trndate,ab.AcNo,a.Name, ab.Code, ab.AlphaCode,ab.AcType,ab.CrDr1 " _
                    & "order by ab.trndate, ab.AlphaCode,ab.CrDr1,ab.AcType"

            ' The query runs before the template is loaded, so a failed load still costs one
            ' database round trip.
            dt = OpenDataTable(mSqlStr, "", True)

            '--------------------------------------------------------------------------------------------------------------'
            'Open the report file.   '
            '--------------------------------------------------------------------------------------------------------------'
            If RepObj.GetReport(13548, RptFileTypeEnum.crptToWindow, True) = True Then
            Else
                '-----------------------------------------------------------------------------------------------------------'
                'Exit if not successful.    '
                '-----------------------------------------------------------------------------------------------------------'
                Exit Function
            End If
            ' Logging happens only after a successful template load, since a failed load has
            ' already exited.
            AddToLog("GetCashierSummaryForControllerReport", mSqlStr)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            Try
                CType(RepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try
            RepObj.m_Report.Database.Tables(0).SetDataSource(dt)

            blnData = True
            '-----------------------------------------------------------------------------------------------------------'
            'Return Report Object   '
            '-----------------------------------------------------------------------------------------------------------'
            Return RepObj.m_Report
        Catch ex As Exception
            ' Errors from the query, the template or the header objects all end here and are
            ' rewrapped under this method's name.
            Throw LANVOVEXError(ex, "GetCashierSummaryForControllerReport", g_modName, True)
        End Try
    End Function

End Class
