' Reads and writes rows of the CFATransactions table and the accountmapping table that links
' account numbers to old account numbers, using the query, update, auto-number and error helpers
' inherited from DataCommon. Each method builds its SQL by joining strings, and some branch on
' DBType to use Oracle functions (substr, instr, NVL) or T-SQL ones (substring, charindex,
' isnull). Reads return DataTables; InsertUpdateRecord gives keys to new rows before saving them.
' Every method catches failures and rethrows them through LANVOVEXError, tagged with its own name
' and gModuleName.
Option Strict Off
Option Explicit On

#Region "IMPORTS"
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
#End Region
Public Class dCFATransactions
    Inherits DataCommon
    ''' <summary>
    ''' Names the table for GetRecord's result and is the table whose TrnAuto column GetNextAutoNo
    ''' reads in InsertUpdateRecord.
    ''' </summary>
    Private Const TableName As String = "CFATransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCFATransactions"
#Region "WaterMark"
    'Function Name : GetRecord
    'Description   : This function will return a configured Data Table based 
    '                on Query passed.
    'Return        : DataTable
    'Arguments     : mCode - String
    '                sQuery - String
    'Date          : 07/05/2004
    'WaterMark     : End
#End Region
    ''' <summary>
    ''' sQuery is ByRef, so when it is blank or only spaces the caller's variable gets the default
    ''' text back. For mTrnAuto = 15 that text is "select * from CFATransactions where TrnAuto =
    ''' 15"; any non-blank sQuery is run as given and mTrnAuto is ignored.
    ''' </summary>
    Public Function GetRecord(ByRef mTrnAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "select * from CFATransactions where TrnAuto = " & mTrnAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            ' Errors are wrapped by LANVOVEXError with the method name and gModuleName and rethrown.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

#Region "WaterMark"
    'Function Name : InsertUpdateRecord
    'Description   : This Function will insert or update a row
    '                based on the DataTable passed
    'Return        : Boolean
    'Arguments     : dt - DataTable
    'Date          : 07/02/2003
    'WaterMark     : End
#End Region
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim mAutoNo As Integer
        Try
            ' The next number is fetched once and then counted up in memory. If it is 101 and the
            ' table has three Added rows, they get 101, 102 and 103 in row order. Modified and
            ' deleted rows keep the keys they have.
            mAutoNo = GetNextAutoNo(TableName, "TrnAuto")
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("TrnAuto") = mAutoNo
                    mAutoNo = mAutoNo + 1
                End If
            Next
            ' Inserts, updates and deletes are all sent in one call, and its result is what this
            ' method returns.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#Region "WaterMark"
    'Function Name : GetAcNoListByCustNoAndAcType
    'Date          : 18/05/2004
    'WaterMark     : End
#End Region

    ''' <summary>
    ''' Lists a customer's accounts of one type that are not status 9 and have Authorised = 0, in
    ''' AcNo order. The joins to accounttype, accountmapping and accountmaster are inner joins, so
    ''' an account missing a row in any of them is left out. Balance is the clear balance from
    ''' accountmaster.
    ''' </summary>
    Public Function GetAcNoListByCustNoAndAcType(ByVal pCustNo As Integer, ByVal pAcType As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim mstrSelQry As String
        Dim dtAcMast As DataTable = Nothing
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' AcType is the old number up to its first '-'; "12-345" gives "12". Keep this
                ' text and the one below in step, as they differ only in function names and in
                ' the one below yielding NULL, as here, when there is no '-'.
                mstrSelQry = "SELECT a.AcNo,a.Name,a.eefcaper AS DebitIntRate, substr(oldacno,1,instr(oldacno,'-')-1) as AcType,am.Clearbalance as Balance  " & _
                        " FROM Accounts a ,accounttype b,accountmapping m ,accountmaster am WHERE a.CustomerNumber=" & pCustNo & " AND a.AcType=" & pAcType & " AND a.Status <> 9 AND a.Authorised=0 " & _
                        " and a.actype = b.code and m.acno = a.acno and a.acno = am.acno  " & _
                        " ORDER BY a.AcNo"
            Else
                mstrSelQry = "SELECT a.AcNo,a.Name,a.eefcaper AS DebitIntRate, substring(oldacno,1,nullif(charindex('-',oldacno),0)-1) as AcType,am.Clearbalance as Balance  " & _
                       " FROM Accounts a ,accounttype b,accountmapping m ,accountmaster am WHERE a.CustomerNumber=" & pCustNo & " AND a.AcType=" & pAcType & " AND a.Status <> 9 AND a.Authorised=0 " & _
                       " and a.actype = b.code and m.acno = a.acno and a.acno = am.acno  " & _
                       " ORDER BY a.AcNo"
            End If
            ' The result table has no name, unlike GetRecord's.
            dtAcMast = OpenDataTable(mstrSelQry, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcNoListByCustNoAndAcType", gModuleName, True)
        End Try
        Return dtAcMast
    End Function
    ''' <summary>
    ''' Runs any statement text with a 180-second timeout and returns whatever number ExecuteQuery
    ''' gives back.
    ''' </summary>
    Public Function ExecuteSQl(ByVal mstrSql As String) As Integer
        Try
            Dim objData As New dCFATransactions
            ExecuteSQl = ExecuteQuery(mstrSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteSQl", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised transactions that are not status 9 and have no repayment generated yet. The
    ''' first half takes ordinary transactions (isborrowingTrn 0, CrDr 6) by AcNo. The second takes
    ''' borrowing ones (isborrowingTrn 1, CrDr 3) by BorrowerAcNo and shows it as AcNo. Both halves
    ''' skip account types whose borroweractype is 990.
    ''' </summary>
    Public Function GetCFARePaymentList(ByVal workingDate As Date) As DataTable
        Dim dt As DataTable
        Dim mStrQry As String = ""
        Try
            ' GetIsNullForSQL supplies the database's null-replacement function, so a NULL counts
            ' as 0. A NULL Authorised then fails the "=1" test, while a NULL Status passes "<> 9".
            ' The currentacno test keeps a row when currentacno is 0 or is not an account of type
            ' 2.
            mStrQry = " select  CT.TrnAuto,CT.AcNo,Ct.TrnDate,A.Name," & GetIsNullForSQL() & "(CT.BalanceInstAmt,0) as BalanceInstAmt,am.oldacno " & _
            " from CFATransactions CT,Accounts A left outer join accountmapping am on a.acno = am.acno " & _
            " where CT.Acno = A.AcNo and " & GetIsNullForSQL() & "(A.Status,0) <> 9 And " & GetIsNullForSQL() & "(CT.Status,0) <> 9 and " & GetIsNullForSQL() & "(CT.Authorised,0)=1  and " & GetIsNullForSQL() & "(CT.isborrowingTrn,0)=0 and CrDr = 6 and " & GetIsNullForSQL() & "(RePayGenerete,0)=0  and (currentacno =  0 or currentacno not in(select acno from accounts where actype = 2)) and a.actype in (Select Code from AccountType where " & GetIsNullForSQL() & "(borroweractype,0) <> 990) "

            ' The two halves need opposite isborrowingTrn values, so a transaction can turn up in
            ' only one of them. "union all" therefore adds no duplicates and saves the cost of a
            ' distinct union.
            mStrQry = mStrQry & " union all "

            mStrQry = mStrQry & " select  CT.TrnAuto,CT.BorrowerAcNo as AcNo,Ct.TrnDate,A.Name," & GetIsNullForSQL() & "(CT.BalanceInstAmt,0) as BalanceInstAmt,am.oldacno " & _
            " from CFATransactions CT,Accounts A left outer join accountmapping am on a.acno = am.acno " & _
            " where CT.BorrowerAcno = A.AcNo and " & GetIsNullForSQL() & "(A.Status,0) <> 9 And " & GetIsNullForSQL() & "(CT.Status,0) <> 9 and " & GetIsNullForSQL() & "(CT.Authorised,0)=1  and " & GetIsNullForSQL() & "(CT.isborrowingTrn,0)=1 and CrDr = 3 and " & GetIsNullForSQL() & "(RePayGenerete,0)=0 and a.actype in (Select Code from AccountType where " & GetIsNullForSQL() & "(borroweractype,0) <> 990)"

            dt = OpenDataTable(mStrQry, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCFARePaymentList", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Uses the same two halves as GetCFARePaymentList but without the RePayGenerete filter. It
    ''' keeps only accounts whose loanrepaymentsschedule rows have credit amounts summing to zero.
    ''' An account with no schedule rows at all is not in that subquery, so it is left out.
    ''' </summary>
    Public Function GetCFARePaymentListForDeletion(ByVal workingDate As Date) As DataTable
        Dim dt As DataTable
        Dim mStrQry As String = ""
        Try
            mStrQry = " select  CT.TrnAuto,CT.AcNo,Ct.TrnDate,A.Name," & GetIsNullForSQL() & "(CT.BalanceInstAmt,0) as BalanceInstAmt,am.oldacno " & _
            " from CFATransactions CT,Accounts A left outer join accountmapping am on a.acno = am.acno " & _
            " where CT.Acno = A.AcNo and " & GetIsNullForSQL() & "(A.Status,0) <> 9 And " & GetIsNullForSQL() & "(CT.Status,0) <> 9 and " & GetIsNullForSQL() & "(CT.Authorised,0)=1  and " & GetIsNullForSQL() & "(CT.isborrowingTrn,0)=0 and CrDr = 6  and (currentacno =  0 or currentacno not in(select acno from accounts where actype = 2))  and a.actype in (Select Code from AccountType where " & GetIsNullForSQL() & "(borroweractype,0) <> 990)  and a.acno in (Select ls.AcNo from loanrepaymentsschedule ls group by ls.acno having sum(" & GetIsNullForSQL() & "(ls.CreditAmount,0)) = 0) "

            mStrQry = mStrQry & " union all "

            mStrQry = mStrQry & " select  CT.TrnAuto,CT.BorrowerAcNo as AcNo,Ct.TrnDate,A.Name," & GetIsNullForSQL() & "(CT.BalanceInstAmt,0) as BalanceInstAmt,am.oldacno " & _
            " from CFATransactions CT,Accounts A left outer join accountmapping am on a.acno = am.acno " & _
            " where CT.BorrowerAcno = A.AcNo and " & GetIsNullForSQL() & "(A.Status,0) <> 9 And " & GetIsNullForSQL() & "(CT.Status,0) <> 9 and " & GetIsNullForSQL() & "(CT.Authorised,0)=1  and " & GetIsNullForSQL() & "(CT.isborrowingTrn,0)=1 and CrDr = 3  and a.actype in (Select Code from AccountType where " & GetIsNullForSQL() & "(borroweractype,0) <> 990)  and a.acno in (Select ls.AcNo from loanrepaymentsschedule ls group by ls.acno having sum(" & GetIsNullForSQL() & "(ls.CreditAmount,0)) = 0) "

            dt = OpenDataTable(mStrQry, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCFARePaymentList", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Lists the transactions dated mTrndate that carry a non-zero TD batch number and are not
    ''' status 9, in batch-number order. mIsBorrowing picks the account they link to: BorrowerAcNo
    ''' for borrowing transactions, otherwise AcNo. A CRDR above 4 is labelled Debit, so 6 gives
    ''' Debit and 3 gives Credit.
    ''' </summary>
    Public Function GetTDBatchNumberList(ByVal mTrndate As Date, ByVal mIsBorrowing As Boolean, Optional ByVal mIsForInterest As Boolean = False) As DataTable
        Dim dt As DataTable
        Dim mStrQry As String = ""
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mStrQry = " select a.Acno,a.Name, substr(am.oldacno,1,instr(am.oldacno,'-')-1) as AcType,c.TDBATCHNUMBER,c.dailyAuto " & _
                    "  ,c.TrnAmount,case when c.CRDR > 4 then 'Debit' else 'Credit' end as CrDr " & _
                    " from cfatransactions c,accounts a,AccountMapping am  where c.trndate = '" & GetDateStringForSQL(mTrndate, False) & "' and NVL(c.tdbatchnumber,0) <> 0 and " & IIf(mIsBorrowing, " c.IsBorrowingTrn = 1 and c.BorrowerAcNo = a.acno ", " c.IsBorrowingTrn = 0 and c.Acno= a.acno ") & "  " & _
                    " and am.Acno = a.Acno and nvl(c.status,0) <> 9 " & _
                    " order by c.tdbatchnumber "
            Else
                ' This text also filters on trntype, which the Oracle text does not. It keeps only
                ' trntype 21 when mIsForInterest is True, and every other trntype when it is
                ' False.
                mStrQry = " select a.Acno,a.Name, substring(am.oldacno,1,charindex('-',am.oldacno)-1) as AcType,c.TDBATCHNUMBER,c.dailyAuto " & _
                    "  ,c.TrnAmount,case when c.CRDR > 4 then 'Debit' else 'Credit' end as CrDr " & _
                    " from cfatransactions c,accounts a,AccountMapping am  where c.trndate = '" & GetDateStringForSQL(mTrndate, False) & "' and isnull(c.tdbatchnumber,0) <> 0 and " & IIf(mIsBorrowing, " c.IsBorrowingTrn = 1 and c.BorrowerAcNo = a.acno ", " c.IsBorrowingTrn = 0 and c.Acno= a.acno ") & "  " & _
                    " and am.Acno = a.Acno and Isnull(c.status,0) <> 9  " & _
                    " and " & IIf(Not mIsForInterest, " c.trntype <> 21 ", " c.trntype = 21 ") & " order by c.tdbatchnumber "
            End If

            dt = OpenDataTable(mStrQry, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDBatchNumberList", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns the old account number from the first matching mapping row. Appending "" turns a
    ''' DBNull column into an empty string, and "" is also returned when the account has no mapping.
    ''' </summary>
    Public Function GetOldAcNo(ByVal pAcno As Double) As String
        Dim dtTemp As DataTable
        Try
            dtTemp = OpenDataTable("select OldAcno from accountmapping where acno = " & pAcno, "", True)
            If dtTemp.Rows.Count > 0 Then
                Return dtTemp.Rows(0).Item("OldACNo") & ""
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOldAcNo", gModuleName, True)
        Finally
            dtTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The return value is True only when the insert at the end has run. With pValidate set, it
    ''' only reports and never writes. Without pValidate, it inserts unless that exact AcNo and
    ''' OldAcNo pair already exists. With pValidate set and no existing rows, nothing is added to
    ''' pStr and it returns False.
    ''' </summary>
    Public Function InsertAccountMappingRecord(ByVal pAcNo As Long, ByVal pOldAcNo As String, ByRef pStr As System.Text.StringBuilder, ByVal pValidate As Boolean, Optional ByVal isForCorrection As Boolean = False) As Boolean
        Dim dtTemp As DataTable = Nothing
        Dim dvTemp As DataView = Nothing
        Dim mIsError As Boolean
        Dim mIsDataExists As Boolean
        Dim iCount As Short
        Try
            ' The old number is matched without regard to case, and quotes are doubled so that a
            ' name such as O'Neil stays inside the SQL string literal.
            dtTemp = OpenDataTable("Select Acno,OldAcno From accountmapping where UPPER(OldAcNo) = '" & pOldAcNo.ToUpper.Replace("'", "''") & "' ", "", True)
            If Not dtTemp Is Nothing AndAlso dtTemp.Rows.Count > 0 Then
                dvTemp = dtTemp.DefaultView
                ' mIsDataExists is set only when one of the rows with this old number already
                ' belongs to pAcNo.
                dvTemp.RowFilter = "AcNo=" & pAcNo
                If dvTemp.Count > 0 Then
                    mIsDataExists = True
                End If
            End If
            If pValidate AndAlso Not dtTemp Is Nothing AndAlso dtTemp.Rows.Count > 0 Then
                ' pStr is ByRef, so a builder created here goes back to the caller.
                If pStr Is Nothing Then pStr = New System.Text.StringBuilder
                pStr.Append("Old Account Already Mapped ")
                For iCount = 0 To dtTemp.Rows.Count - 1
                    ' For correction, only the other accounts are listed. If "A-1" is mapped to
                    ' 500 and 501 and pAcNo is 500, pStr gets "Old Account Already Mapped ,501".
                    ' Without isForCorrection, only the heading is appended.
                    If isForCorrection And (Val(dtTemp.Rows(iCount).Item("AcNo").ToString) <> pAcNo) Then
                        pStr.Append("," & dtTemp.Rows(iCount).Item("AcNo"))
                    End If
                Next
            ElseIf Not pValidate And Not mIsDataExists Then
                ExecuteQuery("Insert Into accountmapping (Acno,OldAcno) Values (" & pAcNo & ",'" & pOldAcNo.Replace("'", "''") & "')", True, 180)
                mIsError = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertAccountMappingRecord", gModuleName, True)
        Finally
            ' The table and view are cleared and disposed whether the method succeeds or throws.
            If Not dtTemp Is Nothing Then
                dtTemp.Rows.Clear()
                dtTemp.Clear()
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
            If Not dvTemp Is Nothing Then
                dvTemp.Dispose()
                dvTemp = Nothing
            End If
        End Try
        Return mIsError
    End Function

    ''' <summary>
    ''' Replaces every mapping for the account with a single row. A Nothing old number is stored as
    ''' an empty string, and quotes are doubled as in InsertAccountMappingRecord. It returns True
    ''' once both statements complete, since any failure is rethrown.
    ''' </summary>
    Public Function UpdateOldAcNo(ByVal pOldAcNo As String, ByVal pAcNo As Double) As Boolean
        Dim mIsError As Boolean = False
        Try
            ExecuteQuery("Delete From accountmapping  Where acno = " & pAcNo, True, 180)
            ExecuteQuery("Insert Into accountmapping (Acno,OldAcno) Values (" & pAcNo & ",'" & If(pOldAcNo, "").Replace("'", "''") & "')", True, 180)
            mIsError = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateOldAcNo", gModuleName, True)
        End Try
        Return mIsError
    End Function
End Class
