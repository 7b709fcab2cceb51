' Builds and runs the SQL behind interest calculation for accounts, each query glued together as
' text with dates formatted through SQLDATEFORMAT and usCulture, and with DBType choosing SQL
' Server or Oracle syntax where they differ. The first methods gather inputs: accounts with
' interest to post, the account's configuration tables, its date-wise balances and the credit rate
' patterns in force over a period. The later ones write results: interest fields on accountmaster,
' and clearing, creating and saving interestcalchistory rows, plus the report query over those
' rows. The history helpers fit one run: delete the old rows for the same account and period, get
' an empty table with the current highest auto, fill it, then save it through
' UpdateIntCalcHistoryTable. Every method catches any exception and rethrows the result of
' LANVOVEXError with its own name.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Transactions
Partial Public Class dIntCalc
    Inherits DataCommon
    ''''Used by Interest Calculation of all type of loans
    Public Function GetRsForPostDataForNormalInt(ByVal pBrCode As Integer, _
            ByVal pAcType As Integer, ByVal pApplydate As Object, _
            Optional ByVal pConsiderRange As Boolean = False, _
            Optional ByVal pdblFromAcNo As Double = 0, Optional ByVal pdblToAcNo As Double = 0) As DataTable
        ' Returns one row per account of the given branch and type, still open on the apply date,
        ' whose debit-side interest fields do not sum to zero and whose InterestIndDr is 0. Amount
        ' leaves penal interest out, but the filter counts it. DrInterest 100, FLDSIQInterest
        ' null, AgclgInterest 5 and penalinterest 20 give Amount 105 with penalinterest 20. An
        ' account with only penalinterest 3 is still returned, with Amount 0. IntNature is always
        ' 2, and NPAstatus and status are always 0.
        Try
            Dim strQuery As String = ""
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = "" _
                    & " Select a.acno, '" & CDate(pApplydate).ToString(SQLDATEFORMAT(False), usCulture) & "', " _
                    & 2 & " as IntNature,  " _
                    & GetIsNullForSQL() & "(a.DrInterest,0)+  " _
                    & GetIsNullForSQL() & "(a.FLDSIQInterest,0)+" _
                    & GetIsNullForSQL() & "(a.AgclgInterest,0) as Amount ,  dateadd( day,a.IntGracePrd, '" & CDate(pApplydate).ToString(SQLDATEFORMAT(False), usCulture) & "')  as EffDate "
                strQuery = strQuery & " , 0 as NPAstatus, 0 as status, " _
                    & "isnull(a.penalinterest,0) as penalinterest,a.BranchCode  "
                strQuery = strQuery _
                            & "  from accountmaster a, accounts b " _
                            & " where  a.acno = b.acno  " _
                            & " and (b.closingdate is null or  b.closingdate >='" & CDate(pApplydate).ToString(SQLDATEFORMAT(False), usCulture) & "'      )" _
                            & " and  isnull(a.DrInterest,0)" _
                            & "+isnull(a.penalinterest,0) +  isnull(a.FLDSIQInterest,0)" _
                            & "+isnull(a.AgclgInterest,0) <> 0 and a.InterestIndDr = 0 " _
                            & "   and b.Branchcode = " & pBrCode & " and AcType = " & pAcType
                If pConsiderRange Then 'Additional Condition for Account RingFence
                    strQuery = strQuery & " and a.acno between " & pdblFromAcNo & " and " & pdblToAcNo
                End If
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle text mirrors the SQL Server branch, using NVL instead of the isnull
                ' helper. Adding a number to a DATE adds days, so a null grace period counts as 0
                ' here.
                strQuery = "" _
                    & " Select a.acno, '" & CDate(pApplydate).ToString(SQLDATEFORMAT(False), usCulture) & "', " _
                    & 2 & " as IntNature,  " _
                    & "NVL(a.DrInterest,0) +  " _
                    & "NVL(a.FLDSIQInterest,0) + " _
                    & "NVL(a.AgclgInterest,0) as Amount ,  " _
                    & "CAST('" & CDate(pApplydate).ToString(SQLDATEFORMAT(False), usCulture) & "' AS DATE) + NVL(a.IntGracePrd,0)  as EffDate "
                strQuery = strQuery & " , 0 as NPAstatus, 0 as status, " _
                    & "NVL(a.penalinterest,0) as penalinterest,a.BranchCode  "
                strQuery = strQuery _
                            & "  from accountmaster a, accounts b " _
                            & " where  a.acno = b.acno  " _
                            & " and (b.closingdate is null or  b.closingdate >='" & CDate(pApplydate).ToString(SQLDATEFORMAT(False), usCulture) & "'      )" _
                            & " and  NVL(a.DrInterest,0) + NVL(a.penalinterest,0) +  NVL(a.FLDSIQInterest,0) + " _
                            & "NVL(a.AgclgInterest,0) <> 0 and a.InterestIndDr = 0 " _
                            & "   and b.Branchcode = " & pBrCode & " and AcType = " & pAcType
                If pConsiderRange Then 'Additional Condition for Account RingFence
                    strQuery = strQuery & " and a.acno between " & pdblFromAcNo & " and " & pdblToAcNo
                End If

            End If
            ' If DBType is neither SQL Server nor Oracle, strQuery stays empty and is passed on
            ' unchanged.
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPostDataForNormalInt", gModuleName, True)
        End Try
    End Function
    ''''Used by Interest Calculation of all type of loans
    Public Function GetListOfTablesForIntCalc(ByVal pAcno As Double, _
        Optional ByVal pBaseType As Short = 0, Optional ByVal pFetchBankPara As Boolean = False) As DataSet
        ' Loads every table the calculation needs for one account into a single DataSet. Accounts
        ' comes first because its BranchCode and AcType choose the rows of the later tables.
        Dim gSQLString As String = String.Empty
        Dim gBranchCode As Integer = 0, gAcType As Short = 0
        Try
            gSQLString = "select a.*,b.code as brcode,b.name as brname from accounts a,branchmaster b where a.branchcode=b.code and acno=" & pAcno
            ' Nothing is passed as the dataset, so this starts a new one. Each later call passes
            ' dstemp back in, gathering all the tables together.
            Dim dstemp As DataSet = OpenDataSet("Accounts", gSQLString, Nothing, False)
            If dstemp Is Nothing Then Return Nothing
            If dstemp.Tables(0).Rows.Count > 0 Then
                gBranchCode = CInt(dstemp.Tables(0).Rows(0).Item("BranchCode"))
                gAcType = CShort(dstemp.Tables(0).Rows(0).Item("AcType"))
            Else
                ' An unknown account number returns Nothing rather than an empty DataSet, so
                ' callers must check for Nothing.
                Return Nothing
            End If
            gSQLString = dbHelper.GetSelectQuery("accountmaster") & " where acno=" & pAcno
            dstemp = OpenDataSet("AccountMaster", gSQLString, dstemp, False)
            ' AccountType is matched on code alone. Branch-specific settings come separately from
            ' AccountTypeBranchParameters, keyed by both type and branch.
            gSQLString = dbHelper.GetSelectQuery("accounttype") & " where code=" & gAcType
            dstemp = OpenDataSet("AccountType", gSQLString, dstemp, False)
            gSQLString = dbHelper.GetSelectQuery("accounttypebranchparameters") _
                            & " where code=" & gAcType & " and branchcode=" & gBranchCode
            dstemp = OpenDataSet("AccountTypeBranchParameters", gSQLString, dstemp, IIf(pFetchBankPara, False, True))
            ' LoanDetails is fetched only for the AccountCash base type. For other base types the
            ' DataSet has no LoanDetails table, and reading it by name fails.
            If pBaseType = EnumLoanBaseType.AccountCash Then
                gSQLString = dbHelper.GetSelectQuery("loandetails") & " where acno=" & pAcno
                dstemp = OpenDataSet("LoanDetails", gSQLString, dstemp, True)
            End If
            If pFetchBankPara Then
                ' BankParameters has no where clause, so every row of that table is added.
                gSQLString = dbHelper.GetSelectQuery("bankparameters")
                dstemp = OpenDataSet("BankParameters", gSQLString, dstemp, True)
            End If
            Return dstemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfTablesForIntCalc", gModuleName, True)
        End Try
    End Function
    ''''Used by Interest Calculation of all type of loans
    Public Function gDataSetOfBalancesForIntCalc( _
            ByVal pAcno As Double, _
            ByVal pStDate As Date, _
            ByVal pEndDate As Date _
            ) As System.Data.DataSet
        ' Returns two tables. Table 0, TempOPBal, holds the balance the period starts from. Table
        ' 1, DateWiseBals, holds the daily balance rows from the day after pStDate through
        ' pEndDate, with a row for the working date added when needed.
        Dim gSQLString As String = String.Empty
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The opening balance comes from the earliest balances row dated after pStDate. If
                ' there is none, it falls back to the OpeningBalance stored on accounts. Oracle
                ' needs the inner ordered subquery before rownum<2 so that the first row by date
                ' is taken; SQL Server does the same with top 1 ... order by.
                gSQLString = "select  nvl((select * from " _
                        & "(Select OpeningBalance " _
                        & "from balances where acno = " & pAcno & "   and TrnDate > '" _
                        & pStDate.ToString(SQLDATEFORMAT(False), usCulture) & "' order by trndate) where rownum<2)," _
                        & "(Select Openingbalance from accounts where    acno = " & pAcno & " ) )" _
                        & "as OpeningBalance from dual "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                gSQLString = " select  isnull((Select top 1 OpeningBalance from balances where acno = " & pAcno _
                        & " and TrnDate > '" _
                        & pStDate.ToString(SQLDATEFORMAT(False), usCulture) & "' order by trndate)," _
                        & "(Select Openingbalance from accounts where   acno = " & pAcno & " ) )" _
                        & "as OpeningBalance "
            End If

            Dim ds As DataSet = OpenDataSet("TempOPBal", gSQLString, Nothing, False)
            gSQLString = dbHelper.GetSelectQuery("balances")
            ' The start date is excluded by starting at pStDate+1. For example, pStDate 31-Mar and
            ' pEndDate 30-Jun return rows from 01-Apr to 30-Jun in date order, matching the
            ' opening balance found after 31-Mar.
            gSQLString = gSQLString & " where acno = " & pAcno & " and trnDate between '" _
                    & pStDate.AddDays(1).ToString(SQLDATEFORMAT(False), usCulture) _
                    & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "' order by trndate"
            ds = OpenDataSet("DateWiseBals", gSQLString, ds, True)

            Dim gBusDate As Date = getBankWorkingDate()
            ' The day's balance row may not exist yet for the current working date. So when the
            ' period ends on that date, the method checks DateWiseBals and builds the row if it is
            ' missing.
            If gBusDate = pEndDate Then
                Dim dv As DataView = ds.Tables(1).DefaultView
                ' The DataView filter uses the dd-MMM-yyyy form, a date literal the DataView
                ' expression parser reads, not the database format used in the SQL above.
                dv.RowFilter = "TrnDate='" & CDate(gBusDate).ToString("dd-MMM-yyyy", usCulture) & "'"
                If dv.Count = 0 Then
                    Dim dr As DataRow
                    'check todays transaction is posted, if todays transaction is posted then ignore this part.

                    Dim gRs1 As DataTable = OpenDataTable( _
                        "select distinct d.acno, d.trndate, " & _
                        GetIsNullForSQL() & "(a.openingbalance,0) as OpeningBalance," & _
                        "(" & GetIsNullForSQL() & "(m.clearbalance,0) + " & GetIsNullForSQL() & "(m.pendingclg,0)+" & GetIsNullForSQL() & "(m.accumulatedint,0)" & _
                            ") as ClosingBalance, " & _
                        "a.branchcode as BranchCode from DailyTransactions D, Accounts a, AccountMaster M " & _
                        "Where d.Acno = a.Acno And d.Acno = m.Acno and a.acno=m.acno and a.Acno=" & pAcno, "", True)
                    If gRs1.Rows.Count > 0 Then
                        ' Only the first returned row is copied, as a new row shaped like
                        ' DataWiseBals, so at most one row is appended for the working date.
                        dr = ds.Tables(1).NewRow
                        dr("Acno") = gRs1.Rows(0).Item("Acno")
                        dr("TrnDate") = gRs1.Rows(0).Item("TrnDate")
                        dr("OpeningBalance") = gRs1.Rows(0).Item("OpeningBalance")
                        dr("ClosingBalance") = gRs1.Rows(0).Item("ClosingBalance")
                        dr("Branchcode") = gRs1.Rows(0).Item("Branchcode")
                        ds.Tables(1).Rows.Add(dr)
                    End If
                    ' The temporary table is cleared and released here, after its values have been
                    ' copied into the returned DataSet.
                    gRs1.Rows.Clear()
                    gRs1.Clear()
                    gRs1.Dispose()
                    gRs1 = Nothing
                End If
                dv = Nothing
            End If
            Return ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gDataSetOfBalancesForIntCalc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Removes HypoProduct rows for this account only when both fromdate and todate match the given
    ''' dates exactly. Rows of an overlapping but different period remain.
    ''' </summary>
    Public Function gDeleteProductDts_RefreshDtbl( _
                        ByVal pAcno As Double, _
                        ByVal pFromDate As Date, _
                        ByVal pToDate As Date _
                        ) As DataTable
        ' This Function will delete existing HypoProduct table records for new run
        Dim gSQLString As String = String.Empty
        Try
            gSQLString = "delete from HypoProduct where acno=" & pAcno _
                & " and fromdate='" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and todate='" _
                & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            ExecuteQuery(gSQLString, False, 180)

            'to refresh HypoProduct datatable
            gSQLString = dbHelper.GetSelectQuery("HypoProduct") & " where 1=2"
            Return OpenDataTable(gSQLString, "HypoProduct", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gDeleteProductDts_RefreshDtbl", gModuleName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the CreditRatePattern rows that apply over the period. It covers both the current
    ''' pattern and any pattern the account held before an authorised change inside the period.
    ''' </summary>
    Public Function gGetCrPatternDataTblForIntCalc( _
                        ByVal pAcno As Double, _
                        ByVal pBranchCode As Integer, _
                        ByVal pStDate As Date, _
                        ByVal pEndDate As Date, _
                        ByVal pAcMstCrPattern As Integer _
                        ) As DataTable
        ' This Function will return DataTable containing records from CreditRatePattern table
        Dim gSQLString As String = String.Empty
        Try
            ' The crpattern column is looked up by its field number in tableandfieldnames, because
            ' change history records changes by that number.
            gSQLString = "select fieldnumber from tableandfieldnames where tablename='AccountMaster' and fieldname='crpattern'"
            Dim rsTemp As DataTable = OpenDataTable(gSQLString, "TempFLDName", False)
            Dim fldNum As Integer = 0
            Dim CrPatternStr As String
            If Not rsTemp Is Nothing AndAlso rsTemp.Rows.Count > 0 Then
                ' A missing row or a null field number leaves fldNum at 0, and history is then
                ' skipped in favour of the current pattern.
                fldNum = CInt(IIf(IsDBNull(rsTemp.Rows(0).Item(0)), 0, rsTemp.Rows(0).Item(0)))
            End If
            If fldNum = 0 Then
                CrPatternStr = pAcMstCrPattern
            Else
                ' Only authorised changes with a correction date inside the period count, filtered
                ' by branch and the AccountMaster table code.
                gSQLString = " select oldvalue from changehistory " _
                    & " where fieldcode = " & fldNum _
                    & " and authorised = 1 " _
                    & " and corrDate is not null " _
                    & " and corrdate between '" _
                    & pStDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                    & " and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "' " _
                    & " and branchcode = " & pBranchCode _
                    & " and tablecode = " & enuTableCodeForChangeHist.AccountMaster
                rsTemp = OpenDataTable(gSQLString, "TempHist", True)
                CrPatternStr = ""

                If rsTemp.Rows.Count = 0 Then ' No Change in pattern from Change history, take from accountmaster
                    CrPatternStr = pAcMstCrPattern
                Else
                    Dim lintCount As Short = 0
                    ' The loop visits each history row once, joining the old values with commas.
                    ' lintCount always steps by one, because inside the loop it never equals the
                    ' row count.
                    Do While lintCount <> rsTemp.Rows.Count
                        If CrPatternStr = "" Then
                            CrPatternStr = rsTemp.Rows(lintCount).Item("OldValue")
                        Else
                            CrPatternStr = CrPatternStr & "," & rsTemp.Rows(lintCount).Item("OldValue")
                        End If
                        If lintCount <> rsTemp.Rows.Count Then lintCount = lintCount + 1
                    Loop
                    If CrPatternStr <> "" Then
                        ' The current pattern is appended last. For example, old values 3 and 5
                        ' with a current pattern of 7 give the list 3,5,7 for the IN clause below.
                        CrPatternStr = CrPatternStr & "," & pAcMstCrPattern
                    Else
                        CrPatternStr = pAcMstCrPattern
                    End If
                End If
            End If
            ' A pattern is selected if its start or end date falls inside the period, or if the
            ' period's start or end falls inside the pattern. For example, a pattern from 01-Jan
            ' to 31-Dec matches the period 01-Apr to 30-Jun through the third test. The outer
            ' brackets make the code filter apply to all four tests.
            gSQLString = dbHelper.GetSelectQuery("CreditRatePattern") _
                & " where  ((StartingDate Between  '" _
                & pStDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "'  and  '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "' "
            gSQLString = gSQLString & " or  endingdate Between  '" _
                & pStDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "'  and  '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "' "
            gSQLString = gSQLString & ") or ('" & pStDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "' Between   StartingDate  and  EndingDate "
            gSQLString = gSQLString & " or '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "' Between   StartingDate  and  EndingDate)) "
            gSQLString = gSQLString & " and code in (" & CrPatternStr & ")"

            Return OpenDataTable(gSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gGetCrPatternDataTblForIntCalc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes the calculated interest, taxes and interest period back to the account's
    ''' accountmaster row. It returns True on success; on failure it throws instead of returning
    ''' False.
    ''' </summary>
    Public Function gUpdateAcMstDtlsDuringIntCalc( _
            ByVal pAcno As Double, _
            ByVal pCrInterest As Decimal, _
            ByVal pDrInterest As Decimal, _
            ByVal pAgClgInt As Decimal, _
            ByVal pPenalInt As Decimal, _
            ByVal pIsOverDrawnAfterIntAppl As Short, _
            ByVal pIntFromDate As Date, _
            ByVal pIntToDate As Date, _
            ByVal pTaxOnCrInt As Decimal, _
            ByVal pTaxOnDrInt As Decimal, _
            ByVal pCr_DrIntApplDate As Date, _
            ByVal pUpdateDrIntDate As Boolean) As Boolean

        Try
            Dim gSQLString As String
            gSQLString = "update accountmaster set crinterest=" & pCrInterest _
                        & ",drinterest=" & pDrInterest & ",AgClgInterest=" & pAgClgInt _
                        & ",PenalInterest=" & pPenalInt _
                        & ",IsOverDrawnAfterIntAppl=" & pIsOverDrawnAfterIntAppl _
                        & ",IntFromDate='" & pIntFromDate.ToString(SQLDATEFORMAT(False), usCulture) _
                        & "',IntToDate='" & pIntToDate.ToString(SQLDATEFORMAT(False), usCulture) _
                        & "',TaxOnCrInt=" & pTaxOnCrInt _
                        & ",TaxOnDrInt=" & pTaxOnDrInt
            ' pUpdateDrIntDate picks which apply-date column receives pCr_DrIntApplDate:
            ' DrInterestApplDate when True, CrInterestApplDate when False. The same argument
            ' serves both.
            If pUpdateDrIntDate Then
                ' A Date argument equal to Nothing, the default Date value, leaves the apply-date
                ' column untouched. Any other date is written.
                If IsDate(pCr_DrIntApplDate) And pCr_DrIntApplDate <> Nothing Then
                    gSQLString = gSQLString & ",DrInterestApplDate='" _
                            & pCr_DrIntApplDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                End If
            Else
                If IsDate(pCr_DrIntApplDate) And pCr_DrIntApplDate <> Nothing Then
                    gSQLString = gSQLString & ",CrInterestApplDate='" _
                            & pCr_DrIntApplDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                End If
            End If
            gSQLString = gSQLString & " where acno=" & pAcno
            ExecuteQuery(gSQLString, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateAcMstDtlsDuringIntCalc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' This function will initialise InterestCalcHistory Data Table.
    ''' </summary>
    ''' <param name="pFetchNextAuto">Optional Value, by default Value is False. If True, then Last Number of Auto Field will be idenfied and passed to Calling Subroutine.</param>
    ''' <param name="poutLastAuto">Last Value of Auto Field which will be used by Calling Subroutine.</param>
    ''' <returns>Empty Data Table.</returns>
    Public Function InitialiseIntCalcHistDataTbl( _
                    ByVal pFetchNextAuto As Boolean, _
                    ByRef poutLastAuto As Long _
                    ) As DataTable
        ' Returns an empty InterestCalcHistory table. Callers fill it and save it through
        ' UpdateIntCalcHistoryTable.
        Try
            Dim gSQLString As String
            'If True, then MAX(Auto) will be selected
            'and that will be poulated in poutLastAuto and will be used by the caller later on.
            If pFetchNextAuto Then
                ' The null check turns an empty table into 0, so the first run gets poutLastAuto
                ' 0. Only non-negative auto values are counted.
                gSQLString = "select " & GetIsNullForSQL() & "(max(auto),0) from interestcalchistory where auto >=0 "
                poutLastAuto = CLng(ExecuteScalar(gSQLString, True))
            End If
            ' auto<0 is meant to match no stored row, since the other queries treat auto as
            ' non-negative. The table therefore comes back with columns only.
            gSQLString = dbHelper.GetSelectQuery("interestcalchistory") & " where auto<0 "
            Return OpenDataTable(gSQLString, "InterestCalcHistory", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InitialiseIntCalcHistDataTbl", gModuleName, True)

        End Try
    End Function
    Public Function DeleteExistHistCalcRecord( _
                    ByVal pAcno As Double, _
                    ByVal pUserInputStDate As Date, _
                    ByVal pUserInputEndDate As Date, _
                    ByVal pReportDesc As String, _
                    ByVal pIntCalcDate As Date _
                    ) As Boolean
        ' This Function will delete existing interestcalchistory records for new run
        Dim gSQLString As String
        ' Clears history rows for the account whose user-entered start and end dates both match
        ' exactly, so a rerun of the same period does not leave duplicates.
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' On SQL Server the rowlock and updlock hints hold the affected rows while
                ' deleting. That branch filters on autonew, while the Oracle branch filters on
                ' auto.
                gSQLString = "delete from interestcalchistory with (rowlock,updlock) " _
                    & " where acno=" & pAcno _
                    & " and userinputstdate='" & pUserInputStDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "' and userinputenddate='" & pUserInputEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "' and autonew  >=0 "
            Else
                gSQLString = "delete from interestcalchistory" _
                    & " where acno=" & pAcno _
                    & " and userinputstdate='" & pUserInputStDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "' and userinputenddate='" & pUserInputEndDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "' and auto  >=0 "
            End If
            ' An empty pReportDesc deletes rows of every report description for that period. A
            ' non-empty one narrows the delete and has its single quotes doubled to keep the SQL
            ' literal intact.
            If pReportDesc <> "" Then
                gSQLString = gSQLString & " and reportdesc='" & pReportDesc.Replace("'", "''") & "'"
            End If
            ExecuteQuery(gSQLString, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteExistHistCalcRecord", gModuleName, True)

        End Try
    End Function
    Public Function UpdateIntCalcHistoryTable(ByRef pDataTable As DataTable) As Boolean
        Try
            ' The caller's table is passed by reference straight to UpdateDataTable, which saves
            ' its rows.
            Return UpdateDataTable(pDataTable)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDataTable", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Returns the stored history rows for the range of accounts and the period, with account,
    ''' branch, type and pattern details alongside, for the interest report.
    ''' </summary>
    Public Function GetIntCalcDataForDispRpt( _
            ByVal pFromAcno As Double, _
            ByVal pToAcno As Double, _
            ByVal pFromDate As Date, _
            ByVal pToDate As Date, _
            ByVal pReportDesc As String) As DataTable
        Dim gSQLString As String
        Try
            'in case of regiondate= Bengali/Hindi..Fetch region date from Region date 
            'HERE TaxBased deductions/basic accountmaster/charges etc., are not fetched for any date
            'Rather, current values are being fecthed and presented in the report
            If getBankNature() = BankNatureEnum.CoOperativeBank Then
                ' The left outer joins to RegionDateMst keep rows with no regional date entry. For
                ' those rows the null check turns regionDate and AcopendateReg into empty strings.
                gSQLString = "select a.acno,a.name,a.branchcode,b.name as brname,a.actype,at.alphacode as acalpha,a.currencycode, " _
                            & "c.productdate,c.drawingpower,c.crproduct,c.crrate,c.crinterestamt," _
                            & "c.drproduct,c.drrate,c.drinterestamt, " _
                            & "am.crpattern,a.openingdate as acopeningdate,am.CrInterestApplDate as LastCrIntApplyDate," _
                            & "am.DrInterestApplDate as LastDrIntApplyDate," _
                            & "c.reportdesc,c.InterestIndCr,c.interestinddr,c.interestindpenal,c.drproddays," _
                            & "c.drbalance,c.AgClgProduct,c.AgClgRate,c.AgClgInterestAmt," _
                            & "c.PnlProduct,c.PnlRate,c.PnlInterestAmt,c.taxoncrint, " _
                            & GetIsNullForSQL() & "(r.regionDate,'') as regionDate, " _
                            & GetIsNullForSQL() & "(r1.regionDate,'') as AcopendateReg  " _
                            & ",c.MinDebitInt,c.PerquisiteIntRate,c.PerquisiteInterest " _
                            & " from accounts a left outer join RegionDateMst r1 on " _
                            & "r1.englishdate=a.openingdate, accountmaster am,accounttype at,branchmaster b," _
                            & "interestcalchistory c left outer join RegionDateMst r " _
                            & "on r.englishdate=c.productdate " _
                            & " where a.acno=am.acno and a.actype=at.code" _
                            & " and a.currencycode=at.currencycode " _
                            & " and a.branchcode=b.code and a.acno=c.acno"
            Else
                gSQLString = "select a.acno,a.name,a.branchcode,b.name as brname,a.actype,at.alphacode as acalpha,a.currencycode, " _
                            & "c.productdate,c.drawingpower,c.crproduct,c.crrate,c.crinterestamt," _
                            & "c.drproduct,c.drrate,c.drinterestamt, " _
                            & "am.crpattern,a.openingdate as acopeningdate,am.CrInterestApplDate as LastCrIntApplyDate," _
                            & "am.DrInterestApplDate as LastDrIntApplyDate," _
                            & "c.reportdesc,c.InterestIndCr,c.interestinddr,c.interestindpenal,c.drproddays," _
                            & "c.drbalance,c.AgClgProduct,c.AgClgRate,c.AgClgInterestAmt," _
                            & "c.PnlProduct,c.PnlRate,c.PnlInterestAmt,c.taxoncrint, " _
                            & GetIsNullForSQL() & "(r.regionDate,'') as regionDate, " _
                            & GetIsNullForSQL() & "(r1.regionDate,'') as AcopendateReg  " _
                            & ",c.MinDebitInt,c.PerquisiteIntRate,c.PerquisiteInterest " _
                            & " from accounts a left outer join RegionDateMst r1 on " _
                            & "r1.englishdate=a.openingdate, accountmaster am,accounttype at,branchmaster b," _
                            & "interestcalchistory c left outer join RegionDateMst r " _
                            & "on r.englishdate=c.productdate " _
                            & " where a.acno=am.acno and a.actype=at.code" _
                            & " and a.currencycode=at.currencycode " _
                            & " and a.branchcode=b.code and a.acno=c.acno"
            End If
            ' Both account bounds are inclusive, and the dates must equal the user-entered start
            ' and end stored on the history rows.
            gSQLString = gSQLString & " and a.acno between " & pFromAcno & " and " & pToAcno
            gSQLString = gSQLString & " and c.userinputstdate='" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) _
                & "' and c.userinputenddate='" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            If pReportDesc <> "" Then
                gSQLString = gSQLString & " and c.reportdesc='" & pReportDesc.Replace("'", "''") & "'"
            End If
            ' The ordering groups rows by branch, type and account, then lists each account's
            ' product dates in order. auto breaks ties between rows with the same product date.
            gSQLString = gSQLString + " order by a.branchcode,a.actype,a.acno,c.productdate,c.auto "
            Return OpenDataTable(gSQLString, "InterestCalcReport", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntCalcDataForDispRpt", gModuleName, True)

        End Try
    End Function

End Class
