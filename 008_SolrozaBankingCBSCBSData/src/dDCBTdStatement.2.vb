' Builds Crystal Reports documents for three banking registers: interest transactions on deposits
' or loans, accounts opened or closed, and account balances grouped by a chosen statistical code.
' Each public function follows the same path. It builds one SQL string from its filter arguments
' and loads it into a DataTable with OpenDataTable. It returns Nothing when no rows come back.
' Otherwise it asks a clsCallReport to load a numbered layout, binds the table as the data source
' and fills the title, branch, user and selection text objects. Any exception is rethrown through
' LANVOVEXError with the function name and g_modName. GetSubQueryForLang separately builds a
' language-aware lookup subquery.
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Partial Public Class dDCBTdStatement
    Inherits clsCommon

#Region " Interest Paid on Deposit Register"
    ''' <summary>
    ''' Returns the interest register report, or Nothing when no transactions match. mRepOption 1
    ''' reads deposit interest and joins DepositMaster; any other value joins AccountMaster and uses
    ''' the loan titles. mGroup chooses between two layout families, and mOnlySummary chooses the
    ''' summary-only layout within the family. blnData is ByRef so the caller can tell that rows
    ''' were found.
    ''' </summary>
    Public Function GetIntPaidOnDeposit( _
                ByRef blnData As Boolean, _
                ByVal mRepOption As Short, _
                ByVal mGroup As Short, _
                ByVal mFromDate As Date, _
                ByVal mToDate As Date, _
                ByVal mFromAcno As Double, _
                ByVal mToAcNo As Double, _
                ByVal mIntPayable As Boolean, _
                ByVal mOnlySummary As Boolean, _
                ByVal mUserId As String, _
                ByVal mTerminalId As Integer, _
                ByVal mBranchId As Integer, _
                ByVal mWorkingDate As Date _
                ) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim objCall As New clsCallReport
        Dim dtTrans As New DataTable
        Dim dtTemp As New DataTable
        Dim mRepTrans As String

        Dim mSqlStr As String
        Dim mRepHead As String
        Dim mRepSumHead As String

        ' Dailytransactions is read only when both bounds equal the working date. Any other range
        ' reads Monthlytransactions, including a one-day range on an earlier day. So a range from
        ' the working date to the working date uses the daily table, and a range from the day
        ' before to the working date uses the monthly table.
        If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
            mRepTrans = "Dailytransactions"
        Else
            mRepTrans = "Monthlytransactions"
        End If

        Try
            ' The deposit query matches on both Acno and DepositNumber, so each row ties to one
            ' deposit of the account. Distinct removes duplicate rows the joins could produce.
            ' Only rows with Status 0 and Authorised 1 are kept. The account bounds are inclusive
            ' through Between, and the dates are quoted after formatting with
            ' SQLDATEFORMAT(False).
            If mRepOption = 1 Then
                mSqlStr = "Select Distinct A.Acno,D.Name,A.Amount,A.Operator,A.Supervisor,A.Trndate, " _
                        & " B.Code, A.DepositNumber, B.AccountName  from " & mRepTrans & " A,AccountType B,Accounts D,DepositMaster C  Where A.AcType = B.Code And" _
                        & " A.Acno = d.Acno" _
                        & " And A.Acno = C.Acno and A.DepositNumber= C.DepositNumber " _
                        & " and a.Status = 0 And a.Authorised = 1 " _
                        & " And  a.Acno Between " & CStr(mFromAcno) & " And " & CStr(mToAcNo) _
                        & " And a.Trndate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' "
            Else
                ' The loan variant joins AccountMaster on Acno alone, because there is no deposit
                ' number to match. It still selects A.DepositNumber so both variants return the
                ' same columns to the layouts.
                mSqlStr = "Select Distinct A.Acno,D.Name,A.Amount,A.Operator,A.Supervisor,A.Trndate, " _
                        & " B.Code, A.DepositNumber, B.AccountName  from " & mRepTrans & " A,AccountType B,Accounts D,AccountMaster C  Where A.AcType = B.Code And" _
                        & " A.Acno = d.Acno" _
                        & " And A.Acno = C.Acno  " _
                        & " and a.Status = 0 And a.Authorised = 1 " _
                        & " And  a.Acno Between " & CStr(mFromAcno) & " And " & CStr(mToAcNo) _
                        & " And a.Trndate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If
            ' When mIntPayable is True, transaction type 26 is accepted in addition to 21.
            ' Otherwise only type 21 rows are reported.
            If mIntPayable Then
                mSqlStr = mSqlStr & " and a.Type in (21,26)"
            Else
                mSqlStr = mSqlStr & " and a.Type in (21)"
            End If
            ' Ordering by account and then deposit number keeps every deposit's rows together in
            ' the order the layout receives them.
            mSqlStr = mSqlStr & " Order by A.Acno,A.DepositNumber"
            dtTrans = OpenDataTable(mSqlStr, "", True)
            ' blnData is not touched on this early return, so it keeps whatever value the caller
            ' passed in. Callers should therefore test the returned report for Nothing.
            If dtTrans.Rows.Count <= 0 Then Return Nothing

            If mRepOption = 1 Then
                mRepHead = "Interest Paid On Deposit"
                mRepSumHead = "Interest Paid On Deposit Summary"
            Else
                mRepHead = "Interest Receive In Loan"
                mRepSumHead = "Interest Receive In Loan Summary"
            End If
            ' mGroup 1 uses layouts 11157 (detail) and 11159 (summary). mGroup 2 uses 11158 and
            ' 11160. In each family the title uses mRepHead for detail and mRepSumHead for
            ' summary.
            If mGroup = 1 Then
                If mOnlySummary = False Then
                    If objCall.GetReport(11157, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                        objCall.m_Report.Database.Tables(0).SetDataSource(dtTrans)
                        ' A Crystal subreport keeps its own data source, so the embedded summary
                        ' subreport must be bound to the same table separately. Without this it
                        ' would show no data.
                        objCall.m_Report.Subreports.Item("rptIntPaidOnDepRegisterSumm").Database.Tables(0).SetDataSource(dtTrans)
                        ' The title carries the working date, while txtSelection shows the
                        ' requested range. Both are printed as dd/MM/yyyy whatever SQLDATEFORMAT
                        ' produced for the query.
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mRepHead & " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    End If
                Else
                    If objCall.GetReport(11159, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                        objCall.m_Report.Database.Tables(0).SetDataSource(dtTrans)
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mRepSumHead & " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    End If
                End If
            ElseIf mGroup = 2 Then
                If mOnlySummary = False Then
                    If objCall.GetReport(11158, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                        objCall.m_Report.Database.Tables(0).SetDataSource(dtTrans)
                        ' The mGroup 2 detail layout embeds a differently named summary subreport,
                        ' rptIntPaidOnDepRegister1Summ, which is bound the same way.
                        objCall.m_Report.Subreports.Item("rptIntPaidOnDepRegister1Summ").Database.Tables(0).SetDataSource(dtTrans)
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mRepHead & " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    End If
                Else
                    If objCall.GetReport(11160, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                        objCall.m_Report.Database.Tables(0).SetDataSource(dtTrans)
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mRepSumHead & " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    End If
                End If
            End If
            ' blnData is set once rows exist, whichever layout branch ran. The report held by
            ' objCall is then returned.
            blnData = True
            GetIntPaidOnDeposit = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntPaidOnDeposit", g_modName, True)
        End Try
    End Function

#End Region
#Region "A/C Open/Close Register"
    ''' <summary>
    ''' Returns the account open/close register, or Nothing when no accounts match. mDateOpt 1
    ''' selects open accounts by opening date, 2 selects closed accounts by closing date, and 3
    ''' selects closed accounts whose opening and closing dates both fall in the range. When
    ''' RepAcWise is True, the query also filters by an inclusive account-type range.
    ''' </summary>
    Public Function GetAcOpenCloseReg( _
     ByRef blnData As Boolean, _
     ByVal RepAcWise As Boolean, _
     ByVal mDateOpt As Short, _
     ByVal mFromDate As Date, _
     ByVal mToDate As Date, _
     ByVal mFromAcno As Double, _
     ByVal mToAcNo As Double, _
     ByVal mFromAcType As Integer, _
     ByVal mToAcType As Integer, _
     ByVal mUserId As String, _
     ByVal mTerminalId As Integer, _
     ByVal mBranchId As Integer, _
     ByVal mWorkingDate As Date _
     ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objCall As New clsCallReport
        Dim dtAcCreation As New DataTable
        Dim mSqlStr As String


        Try
            If RepAcWise = False Then
                If mDateOpt = 1 Then
                    ' The Remarks and Status columns reduce the stored status to two values.
                    ' Status 9 becomes 'Close Accounts' and 9; any other status, say 3, becomes
                    ' 'Open Accounts' and 1. G1 and G2 are produced with SQL Server convert style
                    ' 110, which gives mm-dd-yyyy text. For option 1, both come from the opening
                    ' date.
                    mSqlStr = "Select A.AcNo as AcNo,T.AlphaCode,A.Openingdate,A.ClosingDate,A.Name,C.Code, " _
                            & " C.Resaddress1,  C.Resaddress2,C.Resaddress3, C.Rescity , C.Respin, convert(char(11),a.openingdate,110) as G1,convert(char(11),a.openingdate,110) as G2, " _
                            & " Remarks=case when a.Status<>9 then 'Open Accounts' else 'Close Accounts' end, " _
                            & " Status=case when a.status=9 then 9 else 1 end,t.accountname  " _
                            & " From Accounts A,Customer C,AccountType T " _
                            & " Where a.Customernumber = C.Code And A.AcType = T.Code " _
                            & " and A.Status <>  9 " _
                            & " And A.AcNo >= " & CStr(mFromAcno) & " And A.AcNo <=" & CStr(mToAcNo)
                ElseIf mDateOpt = 2 Then
                    ' For option 2, G1 and G2 both come from the closing date, and only accounts
                    ' with status 9 are kept.
                    mSqlStr = "Select A.AcNo as AcNo,T.AlphaCode,A.Openingdate,A.ClosingDate,A.Name,C.Code, " _
                            & " C.Resaddress1,  C.Resaddress2,C.Resaddress3, C.Rescity , C.Respin, convert(char(11),a.ClosingDate,110) as G1,convert(char(11),a.ClosingDate,110) as G2, " _
                            & " Remarks=case when a.Status<>9 then 'Open Accounts' else 'Close Accounts' end, " _
                            & " Status=case when a.status=9 then 9 else 1 end,t.accountname  " _
                            & " From Accounts A,Customer C,AccountType T " _
                            & " Where a.Customernumber = C.Code And A.AcType = T.Code " _
                            & " and A.Status =  9 " _
                            & " And A.AcNo >= " & CStr(mFromAcno) & " And A.AcNo <=" & CStr(mToAcNo)
                ElseIf mDateOpt = 3 Then
                    ' For option 3, G1 carries the opening date and G2 the closing date. Only
                    ' accounts with status 9 are kept.
                    mSqlStr = "Select A.AcNo as AcNo,T.AlphaCode,A.Openingdate,A.ClosingDate,A.Name,C.Code, " _
                            & " C.Resaddress1,  C.Resaddress2,C.Resaddress3, C.Rescity , C.Respin, convert(char(11),a.Openingdate,110) as G1,convert(char(11),a.ClosingDate,110) as G2, " _
                            & " Remarks=case when a.Status<>9 then 'Open Accounts' else 'Close Accounts' end, " _
                            & " Status=case when a.status=9 then 9 else 1 end,t.accountname  " _
                            & " From Accounts A,Customer C,AccountType T " _
                            & " Where a.Customernumber = C.Code And A.AcType = T.Code " _
                            & " and A.Status =  9 " _
                            & " And A.AcNo >= " & CStr(mFromAcno) & " And A.AcNo <=" & CStr(mToAcNo)
                End If
            Else
                ' In the account-wise query, G1 and G2 carry the account type name instead of a
                ' date. The status filter follows the same mDateOpt split as the date-wise
                ' queries.
                mSqlStr = "Select A.AcNo as AcNo,T.AlphaCode,A.Openingdate,A.ClosingDate,A.Name,C.Code, " _
                        & " C.Resaddress1,  C.Resaddress2,C.Resaddress3, C.Rescity , C.Respin, t.accountname as G1,t.accountname as G2, " _
                        & " Remarks=case when a.Status<>9 then 'Open Accounts' else 'Close Accounts' end, " _
                        & " Status=case when a.status=9 then 9 else 1 end,t.accountname  " _
                        & " From Accounts A,Customer C,AccountType T " _
                        & " Where a.Customernumber = C.Code And A.AcType = T.Code " _
                        & IIf(mDateOpt = 2 Or mDateOpt = 3, " and A.Status =  9 ", " and A.Status <>  9 ") _
                        & " And A.AcNo >= " & CStr(mFromAcno) & " And A.AcNo <=" & CStr(mToAcNo) _
                        & " and A.AcType >=" & CStr(mFromAcType) & " And A.AcType <=" & CStr(mToAcType)
            End If
            ' The date filter follows the same option: option 1 uses the opening date and option 2
            ' the closing date. Option 3 requires both dates to lie in the range. So an account
            ' opened before mFromDate and closed inside the range is left out under option 3.
            If mDateOpt = 1 Then
                mSqlStr = mSqlStr & " and A.openingdate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' "
            ElseIf mDateOpt = 2 Then
                mSqlStr = mSqlStr & " and A.ClosingDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' "
            ElseIf mDateOpt = 3 Then
                mSqlStr = mSqlStr & " and A.openingdate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " _
                                  & " and A.ClosingDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If
            ' Rows are sorted by account type code only. Accounts within one type come back in
            ' whatever order the server produces.
            mSqlStr = mSqlStr & " Order By T.Code"
            dtAcCreation = OpenDataTable(mSqlStr, "", True)
            If dtAcCreation.Rows.Count <= 0 Then Return Nothing
            If RepAcWise = True Then
                If objCall.GetReport(11161, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dtAcCreation)
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "A/c Open As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                End If
            Else
                If objCall.GetReport(11161, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dtAcCreation)
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "A/c Open As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                End If
            End If

            ' blnData is set once accounts were found, and the report held by objCall is returned.
            blnData = True
            GetAcOpenCloseReg = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcOpenCloseReg", g_modName, True)
        End Try

    End Function
#End Region

#Region "Statictics Amount Classification"
    ''' <summary>
    ''' Returns a statistics report that groups accounts by the codes of the lookup table
    ''' mTableName. The join column is mFieldName, taken from whichever joined table holds it. For
    ''' each code the query sums transaction amounts and clear balances and counts distinct
    ''' accounts.
    ''' </summary>
    Public Function getAmountClassification( _
                ByRef blnData As Boolean, _
                ByVal mRepId As Short, _
                ByVal mBaseType As String, _
                ByVal mStCode As String, _
                ByVal mFromAmt As Double, _
                ByVal mToAmt As Double, _
                ByVal mFromDate As Date, _
                ByVal mToDate As Date, _
                ByVal mTableName As String, _
                ByVal mFieldName As String, _
                ByVal mUserId As String, _
                ByVal mTerminalId As Integer, _
                ByVal mBranchId As Integer, _
                ByVal mWorkingDate As Date _
                ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objCall As New clsCallReport
        Dim dtTrans As New DataTable
        Dim mSqlStr As String
        Dim mPrefix As String

        Try
            ' The prefix names the joined alias that holds mFieldName. E is Customer, H is
            ' AccountCodes, G is Accounts, A is AccountMaster, DM is DepositMaster and L is
            ' LimitAccount. For example, "Religion" gives the join condition E.Religion = C.Code
            ' against the customer record.
            Select Case mFieldName
                Case "Constitution", "Classification", "Category", "ITCode", "Caste", "Religion", "Sector", "Country", "Occupation", "Location", "Purpose"
                    mPrefix = "E."
                Case "AgentCode", "GovtGuarantee", "ReFinance", "PassingIndicator", "MRTP", "SSI", "SCC", "SCCClassification", "TwentyPoint", "Segment", "FreezingInd", "Health", "Industry"
                    mPrefix = "H."
                Case "Status", "OperationMode"
                    mPrefix = "G."
                Case "NPA"
                    mPrefix = "A."
                Case "Scheme"
                    mPrefix = "DM."
                Case "LimitNature"
                    mPrefix = "L."
            End Select
            ' Amount sums D.Amount, and RBal sums A.ClearBalance over the joined rows. CAmount
            ' counts distinct accounts with a daily transaction, and CRBal counts distinct
            ' accounts. Because the WHERE clause tests D.CrDr, an account with no
            ' Dailytransactions row has a null CrDr and drops out despite the outer join. G.Status
            ' <> 9 leaves out closed accounts.
            mSqlStr = "Select C.Code,C.Descr, Sum(D.Amount) As Amount,Sum(A.ClearBalance) as RBal,Count(Distinct(D.AcNo)) as CAmount,  Count(Distinct(A.AcNo)) as CRBal   " _
                    & "FROM Accounts AS G LEFT OUTER JOIN  " _
                    & "AccountMaster AS A ON A.Acno = G.Acno LEFT OUTER JOIN  " _
                    & "AccountCodes AS H ON A.Acno = H.Acno LEFT OUTER JOIN  " _
                    & "accounttype AS B ON G.Actype = B.Code LEFT OUTER JOIN  " _
                    & "Dailytransactions AS D ON A.Acno = D.Acno LEFT OUTER JOIN  " _
                    & "Customer AS E ON G.CustomerNumber = E.Code LEFT OUTER JOIN  " _
                    & "" & mTableName & " AS C ON " & mPrefix & "" & mFieldName & " = C.Code LEFT OUTER JOIN  " _
                    & "LimitAccount AS L ON A.Acno = L.AcNo " _
                    & " LEFT OUTER JOIN  " _
                    & " DepositMaster AS DM ON A.Acno = DM.AcNo " _
                    & " Where D.CrDr < 4 and  G.Status <> 9 "

            ' mBaseType is placed directly inside the IN list, so it must already be a
            ' comma-separated list of values such as "1,2". This filter applies only when grouping
            ' by Scheme.
            If mFieldName = "Scheme" Then mSqlStr = mSqlStr & " And B.BaseType in (" & mBaseType & ")  "
            ' Both report kinds keep only negative clear balances and group by code and
            ' description. mRepId 1 bounds the absolute balance. With mFromAmt 1000 and mToAmt
            ' 5000, a balance of -2500 passes because its absolute value is 2500, while +2500
            ' fails the negative test. mRepId 2 bounds the account opening date instead.
            If mRepId = 1 Then
                mSqlStr = mSqlStr & " And abs(A.ClearBalance) >=" & CStr(mFromAmt) & " And abs(A.ClearBalance) <=" & CStr(mToAmt) _
                                  & "  And A.ClearBalance < 0   Group By C.Code,C.Descr "
            ElseIf mRepId = 2 Then
                mSqlStr = mSqlStr & " And A.OpeningDate >='" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And A.OpeningDate <='" & mToDate.ToString(SQLDATEFORMAT(False)) & "'" _
                                  & "  And A.ClearBalance < 0   Group By C.Code,C.Descr "
            End If
            dtTrans = OpenDataTable(mSqlStr, "", True)
            If dtTrans.Rows.Count <= 0 Then Return Nothing

            ' mRepId 1 uses layout 11162 and mRepId 2 uses 11171. Here blnData and the return
            ' value are set only when GetReport succeeds. Otherwise the function ends without an
            ' assignment and returns Nothing.
            If mRepId = 1 Then
                If objCall.GetReport(11162, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dtTrans)
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Statistic Classification As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = ""
                    blnData = True
                    getAmountClassification = objCall.m_Report
                End If
            ElseIf mRepId = 2 Then
                If objCall.GetReport(11171, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dtTrans)
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Statistic Classification As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = ""
                    blnData = True
                    getAmountClassification = objCall.m_Report
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getAmountClassification", g_modName, True)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns a derived table that gives each code of TableName its description in LangCode, with
    ''' the en-US description as fallback. The result is aliased back to the table's own name so it
    ''' can stand where that name would appear in a FROM clause. An empty or Nothing TableName
    ''' returns an empty string.
    ''' </summary>
    Private Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String

        If String.IsNullOrEmpty(TableName) Then
            Return ""
        End If

        ' The name is trimmed because it is used three times in the text, twice as a table and
        ' once as the alias. Surrounding spaces would otherwise carry into the SQL.
        TableName = TableName.Trim()

        ' A Nothing, empty or blank LangCode falls back to en-US. In that case the join finds the
        ' same row as the base, and the English description is returned.
        If String.IsNullOrEmpty(LangCode) Then LangCode = "en-US"

        If LangCode.Trim() = "" Then
            LangCode = "en-US"
        End If
        LangCode = LangCode.Trim()

        ' The base rows are always the en-US rows of a, and b supplies the matching row in the
        ' requested language. ISNULL keeps a.Descr where b has no row. With TableName " Religion "
        ' and LangCode "fr-FR", the text reads "(SELECT ... b.LangID='fr-FR' WHERE
        ' a.LangID='en-US') Religion". Single quotes in LangCode are doubled so the value stays
        ' inside its literal.
        Return "(SELECT a.Code as Code,ISNULL(b.Descr,a.Descr) AS Descr FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b ON a.Code=b.Code AND b.LangID='" & LangCode.Replace("'", "''") & "' WHERE a.LangID='en-US') " & TableName

    End Function

End Class
