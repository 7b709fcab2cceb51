' Builds and runs the read-only SQL queries that interest calculation draws on. These cover rate
' patterns and penal rates whose periods overlap a date range, change-history rows, loan repayment
' schedules, running principal totals from loan transactions, and the accounts to process for a
' branch, account and account-type selection. Each public method assembles one SELECT string,
' often starting from dbHelper.GetSelectQuery for the table, and appends WHERE and ORDER BY
' clauses with dates as quoted literals. It returns the rows through OpenDataTable under
' TableName. Numeric IDs that arrive as Object or String pass through ToSqlNumber or
' ToSqlNumberList first, and no state is kept between calls.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CDBAS.Component
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Interfaces
Imports System.Runtime.InteropServices
Imports System.Transactions

Partial Public Class dIntCalc
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    ''' <summary>
    ''' Returns PLR rate rows for the given pattern numbers whose StartingDate to EndingDate period
    ''' overlaps pFromDate..pToDate. pPatternId is declared ByRef but only read here, and each
    ''' element is normalized by ToSqlNumber, so a non-numeric element raises an error before any
    ''' query runs.
    ''' </summary>
    Public Function GetPLRPatRate(ByVal pFromDate As Date, ByVal pToDate As Date, ByRef pPatternId() As Object) As DataTable

        Try
            Dim mSql As String
            Dim mAcType As Object
            Dim ctr As Integer
            Dim plf As String
            mSql = ""
            ' UBound gives the last index, so a one-element array yields 0 and takes the ElseIf
            ' branch. For {3, 7} the bound is 1, and the loop writes (3,7), putting a comma after
            ' every element but the last.
            mAcType = UBound(pPatternId, 1)
            If mAcType > 0 Then
                mSql = "("
                For ctr = 0 To mAcType
                    mSql = mSql & ToSqlNumber(pPatternId(ctr))
                    If ctr < mAcType Then
                        mSql = mSql & ","
                    End If
                Next
                mSql = mSql & ")"

            ElseIf mAcType = 0 Then
                mSql = "(" & ToSqlNumber(pPatternId(0)) & ")"
            End If

            plf = dbHelper.GetSelectQuery("PLRRATE")
            ' The outer parentheses group the four overlap tests so the PLRNO filter applies to
            ' all of them. A row matches if its start or end date lies inside the requested range,
            ' or if either requested date lies inside the row's period. For example, a row for 1
            ' Jan to 31 Dec is kept for a 1 Mar to 31 Mar request only through the last two tests,
            ' since neither of its own dates falls in March.
            plf = plf & " where ((StartingDate Between  " & "'" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & "  and " & "'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " "
            plf = plf & " or  endingdate Between  " & "'" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & "  and " & "'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " "
            plf = plf & ") or ('" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate "
            plf = plf & " or '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate)) "
            plf = plf & " and PLRNO in  " & mSql
            Return OpenDataTable(plf, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPLRPatRate", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the account's IntRateMaster rows of type PenalAmountRate whose period overlaps
    ''' pFromDate..pToDate, using the same four-way overlap test as GetPLRPatRate. The parenthesis
    ''' opened after the acno test keeps the ORs from bypassing the acno and ratetype filters.
    ''' </summary>
    Public Function GetPnlRate(ByVal pAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Try
            Dim pnlf As String
            pnlf = dbHelper.GetSelectQuery("IntRateMaster")
            pnlf = pnlf & " where acno = " & pAcno & " and ( StartingDate Between  " & "'" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & "  and " & "'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " "
            pnlf = pnlf & " or  endingdate Between  " & "'" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & "  and " & "'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " "
            pnlf = pnlf & " or '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate "
            pnlf = pnlf & " or '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate )"
            pnlf = pnlf & " and ratetype = " & InterestRateTypeEnum.PenalAmountRate
            Return OpenDataTable(pnlf, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPnlRate", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Same query text as GetPnlRate except that it selects InterestRateTypeEnum.PenalInterest
    ''' rows, so a change to the overlap logic has to be made in both methods.
    ''' </summary>
    Public Function GetPnlRateForInt(ByVal pAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Try
            Dim pnlf As String
            pnlf = dbHelper.GetSelectQuery("IntRateMaster")
            pnlf = pnlf & " where acno = " & pAcno & " and ( StartingDate Between  " & "'" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & "  and " & "'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " "
            pnlf = pnlf & " or  endingdate Between  " & "'" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & "  and " & "'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " "
            pnlf = pnlf & " or '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate "
            pnlf = pnlf & " or '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate )"
            pnlf = pnlf & " and ratetype = " & InterestRateTypeEnum.PenalInterest
            Return OpenDataTable(pnlf, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPnlRateForInt", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the old and new values recorded in changehistory for one account, table code and
    ''' field code. The rows are sorted by OldValue rather than by any date, so callers cannot rely
    ''' on them being in change order.
    ''' </summary>
    Public Function GetHistForAcNoFldTbl(ByVal pAcno As Double, ByVal pFldId As Short, ByVal pTblId As Short) As DataTable
        Try
            Dim ChHistsql As String
            ChHistsql = " Select OldValue,NewValue from changehistory " _
                   & " where tablecode = " & pTblId _
                   & " and fieldcode = " & pFldId _
                   & " and acno = " & pAcno _
                   & " order by oldvalue "
            Return OpenDataTable(ChHistsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHistForAcNoFldTbl", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Branch-wide lookup that keeps changes to the field effective on or before pEffDt, sorted
    ''' newest first, so the first row, when there is one, is the change most recently in force on
    ''' that date. pEffDt goes through CDate and must therefore hold a date or a value convertible
    ''' to one.
    ''' </summary>
    Public Function GetHistForFldTblBrDate(ByVal pFldId As Short, ByVal pTblId As Short, ByVal pBrCode As Integer, ByVal pEffDt As Object) As DataTable
        Try
            Dim pChkCrIntsql As String
            pChkCrIntsql = dbHelper.GetSelectQuery("changehistory") _
                                    & " where fieldcode = " & pFldId _
                                    & " and tablecode = " & pTblId _
                                    & " and branchcode = " & pBrCode _
                                    & " and EffectiveDate <= '" & CDate(pEffDt).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                                    & " order by effectivedate desc "
            Return OpenDataTable(pChkCrIntsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHistForFldTblBrDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the FLDSIQ rate pattern rows whose period contains pForDt, with both ends inclusive.
    ''' pFLDSIQType arrives as a String but is written as a number by ToSqlNumber, so " 2 " becomes
    ''' 2 and non-numeric text raises an error.
    ''' </summary>
    Public Function GetFLDSIQRtPat(ByVal pForDt As Object, ByVal pFLDSIQType As String) As DataTable
        Try
            Dim mSql As String
            mSql = dbHelper.GetSelectQuery("FLDSIQRatePattern") _
             & " where FLDSIQTYPE = " & ToSqlNumber(pFLDSIQType) _
             & " and StartingDate <= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
             & " and EndingDate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "' "

            Return OpenDataTable(mSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFLDSIQRtPat", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the account's loan transactions with a running principal total. ClosingBalance is the
    ''' row's recprinciple plus the sum of recprinciple on all earlier trndates of the same account,
    ''' so receipts of 100 on 1 Jan and 50 on 1 Feb show 150 on the Feb row. Rows that share a
    ''' trndate do not add into each other, because the subquery uses a strict less-than.
    ''' </summary>
    Public Function fFindInstPaid(ByVal pAcno As Double, Optional ByVal pblnTakeIntInQry As Boolean = False) As DataTable
        Dim mSql As String
        Try
            mSql = ""
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle takes its null-replacement function name from GetIsNullForSQL, while the
                ' MSAccess text writes NVL directly. The two branches must keep the same columns,
                ' because the filters appended below are shared.
                mSql = "  select a.acno,a.trndate,a.recprinciple + " & GetIsNullForSQL() & "((select sum(recprinciple) from trnloandetails" _
                        & " where acno = a.acno and Acno = " & pAcno & " and trndate < a.trndate) ,0 ) as ClosingBalance from trnloandetails a " _
                        & "Where Acno = " & pAcno

            ElseIf DBType = DataBaseTypeEnum.MSAccess Then
                mSql = "  select a.acno,a.trndate,a.recprinciple + NVL((select sum(recprinciple) from trnloandetails" _
                        & " where acno = a.acno and Acno = " & pAcno & " and trndate < a.trndate) ,0 ) as ClosingBalance from trnloandetails a " _
                        & "Where Acno = " & pAcno

            End If
            'Ver0.3 Start*
            If pblnTakeIntInQry Then
                ' With pblnTakeIntInQry set, only rows that repaid principal are listed. Otherwise
                ' a row that received only interest is included too.
                mSql = mSql & " and recprinciple > 0 "
            Else
                mSql = mSql & " and (recprinciple > 0 or recInterest > 0) "
            End If
            ' Rows with a non-zero status are left out of the outer list, and a null status is
            ' treated like 0. The running-sum subquery has no status filter, so earlier rows count
            ' toward the total whatever their status.
            mSql = mSql & " and (status is null  or status = 0 ) "
            'Ver0.3 End*
            Return OpenDataTable(mSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindInstPaid", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same running-principal query as fFindInstPaid, with the total named OpeningBalance.
    ''' It is limited to rows strictly before pForDt that repaid principal or interest, and sorted
    ''' newest first, so the first row is the last qualifying transaction before that date.
    ''' </summary>
    Public Function fFindLoanPnlProduct(ByVal pAcno As Double, ByVal pForDt As Date) As DataTable

        Try
            Dim mSql As String = ""
            If DBType = DataBaseTypeEnum.Oracle Then
                mSql = "  select a.acno,a.trndate,a.recprinciple + " & GetIsNullForSQL() & "((select sum(recprinciple) from trnloandetails" _
                        & " where acno = a.acno and Acno = " & pAcno & " and trndate < a.trndate) ,0 ) as OpeningBalance from trnloandetails a " _
                        & "Where Acno = " & pAcno & " and (recprinciple > 0 or recinterest > 0) and trndate < " _
                        & "'" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                        & " and (status is null or status = 0) order by trndate desc"
                'Ver1.1
            ElseIf DBType = DataBaseTypeEnum.MSAccess Then
                mSql = " select a.acno,a.trndate,a.recprinciple + NVL((select sum(recprinciple) from trnloandetails" _
                          & " where acno = a.acno and Acno = " & pAcno & " and trndate < a.trndate) ,0 ) as OpeningBalance from trnloandetails a " _
                          & "Where Acno = " & pAcno & " and (recprinciple > 0 or recinterest > 0) and trndate < " _
                          & "'" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                          & " and (status is null or status = 0) order by trndate desc"
                'Ver1.1
            End If

            Return OpenDataTable(mSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindLoanPnlProduct", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns scheduled instalments due on or before pAsOn, earliest first.
    ''' </summary>
    Public Function GetLoanRepSchdAsOn(ByVal pAcno As Double, ByVal pAsOn As Date) As DataTable
        Try
            Dim pSql As String
            pSql = dbHelper.GetSelectQuery("loanrepaymentsschedule") _
                         & " where acno=" & pAcno _
                         & " and instalmentdate<='" & pAsOn.ToString(SQLDATEFORMAT(False), usCulture) & "'" _
                         & " order by instalmentdate asc"
            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepSchdAsOn", gModuleName, True)
        End Try
    End Function
    'ver0.1
    Public Function GetLoanRePaySchBetweenDts(ByVal pAcno As Double, Optional ByVal pStDt As Date = Nothing, Optional ByVal pEndDt As Date = Nothing, Optional ByVal pblnQryForAsOn As Boolean = False, Optional ByVal pAsOn As Date = Nothing) As DataTable
        Try
            Dim pSql As String

            pSql = ""
            ' In as-on mode only pAsOn is used and rows come newest first, the reverse of
            ' GetLoanRepSchdAsOn. Otherwise pStDt and pEndDt bound an inclusive range sorted
            ' earliest first, and pAsOn is ignored. Date parameters that are left out default to
            ' Nothing, which for a Date is Date.MinValue.
            If pblnQryForAsOn Then
                pSql = dbHelper.GetSelectQuery("LoanRepaymentsSchedule") _
                          & " where acno = " & pAcno _
                          & " and instalmentdate <= '" & pAsOn.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                          & " order by instalmentdate desc "

            Else
                pSql = dbHelper.GetSelectQuery("LoanRepaymentsSchedule") _
                         & " where acno = " & pAcno _
                         & " and instalmentdate >= '" & pStDt.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                         & " and instalmentdate <= '" & pEndDt.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                                               & " order by instalmentdate asc "

            End If

            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRePaySchBetweenDts", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Selects the accounts to run interest over, joined to their branch-level product parameters
    ''' on type, currency and branch, within inclusive ranges of branch, account number and account
    ''' type. Exactly one filter set applies, checked in this order: staff only, then bank nature 15
    ''' at interest-calculation time, then loan accounts, then the general case. As a result,
    ''' blnForStaffOnly overrides the other flags.
    ''' </summary>
    Public Function sGetRsForIntCal(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFrAcType As Short, ByVal pToAcType As Short, Optional ByVal blnForStaffOnly As Boolean = False, Optional ByVal blnAtTimeOfIntcal As Boolean = False, Optional ByVal blnIsLoanAc As Boolean = False) As DataTable

        Try
            ' In the bank-nature-15 branch, an account is kept only if its NPACode matches an
            ' iNPAParameter row whose ReceivableIntReversReq is null or 0 and whose
            ' StartAcType..EndAcType range covers the account's type. That subquery is correlated
            ' on a.Actype.
            Dim mSql As String
            'ver 1.6
            If blnForStaffOnly Then
                ' Staff mode joins customer and keeps only accounts of holders with Staff=1. In
                ' every branch, accounts whose status or interestinddr equals 9 are dropped, with
                ' null treated as 0, and the output is ordered by AcType and then acno.
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am ,customer c where c.Code =a.CustomerNumber and c.Staff=1 and " _
                        & " a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.acno between " & pFromAcNo & " and " & pToAcNo _
                        & " and a.AcType between " & pFrAcType & " and " & pToAcType _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 " _
                        & " order by a.AcType,a.acno "
            ElseIf getBankNature() = 15 AndAlso blnAtTimeOfIntcal <> False Then
                'verThess
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                       & "accounttypebranchparameters b,accountmaster am " _
                       & " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " _
                       & pFromBr & " and " & pToBr _
                       & " and a.acno between " & pFromAcNo & " and " & pToAcNo _
                       & " and a.AcType between " & pFrAcType & " and " & pToAcType _
                       & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                       & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 " _
                       & " and NPACode in(select Code from iNPAParameter where " & GetIsNullForSQL() & "(ReceivableIntReversReq ,0) =0 and a.Actype between StartAcType and EndAcType)" _
                       & " order by a.AcType,a.acno "
                'verThess
            ElseIf blnIsLoanAc Then
                'Ver1.3 ,Ver2.8
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am,accounttype t,loandetails l" _
                        & " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode " _
                        & " and a.actype = t.code and b.code = t.code and a.currencycode = t.currencycode and a.acno=l.acno and a.branchcode = l.branchcode " _
                        & " and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.acno between " & pFromAcNo & " and " & pToAcNo _
                        & " and a.AcType between " & pFrAcType & " and " & pToAcType _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                ' Loan accounts are kept when their account type has intonemibasis 0 or null, or
                ' when it is 1 and the loan's installmenttype is 1. The inner join to loandetails
                ' also drops accounts that have no loan row in the same branch.
                mSql = mSql & " and (" & GetIsNullForSQL() & "(t.intonemibasis,0)=0 or (" & GetIsNullForSQL() & "(t.intonemibasis,0)= 1 and l.installmenttype = 1)) "
                mSql = mSql & " order by a.AcType,a.acno "
            Else
                ' General case with no staff, NPA or loan-type restriction beyond the joins and
                ' the status and interestinddr checks.
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am " _
                        & " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.acno between " & pFromAcNo & " and " & pToAcNo _
                        & " and a.AcType between " & pFrAcType & " and " & pToAcType _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 " _
                        & " order by a.AcType,a.acno "
            End If
            'ver 1.6

            Return OpenDataTable(mSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCal", gModuleName, True)
        End Try
    End Function
    'ver0.1
    'ver1.5
    Public Function sGetRsForIntCalSelectedAcTypes(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal mAcType As String, Optional ByVal blnForStaffOnly As Boolean = False, Optional ByVal blnAtTimeOfIntcal As Boolean = False, Optional ByVal blnIsForLoanAc As Boolean = False) As DataTable
        Try
            Dim mSql As String
            ' Same four-way selection as sGetRsForIntCal, except that account types come as a
            ' comma-separated list instead of a range and there is no account-number filter. The
            ' list is rewritten by ToSqlNumberList, so "1, 5 ,12" becomes 1,5,12 inside IN (...).
            mAcType = ToSqlNumberList(mAcType)
            'ver 1.6
            If blnForStaffOnly Then
                ' Each branch's text is built separately here and in sGetRsForIntCal, so a change
                ' to a join or filter must be repeated in all eight strings.
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am ,customer c where c.Code =a.CustomerNumber and c.Staff=1 and " _
                        & " a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.AcType in (" & mAcType & ") " _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 " _
                        & " order by a.AcType,a.acno "
            ElseIf getBankNature() = 15 AndAlso blnAtTimeOfIntcal <> False Then
                'verThess
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am " _
                        & " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.AcType in (" & mAcType & ") " _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 " _
                        & " and NPACode in(select Code from iNPAParameter where " & GetIsNullForSQL() & "(ReceivableIntReversReq ,0) =0 and a.Actype between StartAcType and EndAcType)" _
                        & " order by a.AcType,a.acno "
                'verThess
            ElseIf blnIsForLoanAc Then
                'Ver1.3 ,Ver2.8
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am,accounttype t,loandetails l" _
                        & " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode " _
                        & " and a.actype = t.code and b.code = t.code and a.currencycode = t.currencycode and a.acno=l.acno and a.branchcode = l.branchcode " _
                        & " and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.AcType in (" & mAcType & ") " _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                ' Same loan-type rule as in sGetRsForIntCal: keep intonemibasis 0 or null, or 1
                ' only together with installmenttype 1.
                mSql = mSql & " and (" & GetIsNullForSQL() & "(t.intonemibasis,0)=0 or (" & GetIsNullForSQL() & "(t.intonemibasis,0)= 1 and l.installmenttype = 1)) "
                mSql = mSql & " order by a.AcType,a.acno "
            Else
                mSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a," _
                        & "accounttypebranchparameters b,accountmaster am " _
                        & " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " _
                        & pFromBr & " and " & pToBr _
                        & " and a.AcType in (" & mAcType & ") " _
                        & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                        & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 " _
                        & " order by a.AcType,a.acno "
            End If
            'ver 1.6

            Return OpenDataTable(mSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCalSelectedAcTypes", gModuleName, True)
        End Try
    End Function
    'ver 1.2

    Private Function ToSqlNumber(ByVal pValue As Object) As String
        ' Renders a value as an invariant-culture decimal string. The value is turned into text,
        ' trimmed and parsed with NumberStyles.Float, so " 12 " gives 12 and "1E3" gives 1000.
        ' Non-numeric text makes Decimal.Parse throw a FormatException, which the calling method's
        ' Catch passes to LANVOVEXError.
        Dim mText As String = Convert.ToString(pValue, System.Globalization.CultureInfo.InvariantCulture)
        Return Decimal.Parse(mText.Trim(), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function ToSqlNumberList(ByVal pValues As String) As String
        ' Splits on commas only, then normalizes each part with ToSqlNumber, which trims it.
        ' Spaces around entries are therefore allowed, but any non-numeric entry throws, and the
        ' parts are joined back with commas in their original order.
        Dim mParts() As String = pValues.Split(","c)
        For i As Integer = 0 To mParts.Length - 1
            mParts(i) = ToSqlNumber(mParts(i))
        Next
        Return String.Join(",", mParts)
    End Function
End Class
