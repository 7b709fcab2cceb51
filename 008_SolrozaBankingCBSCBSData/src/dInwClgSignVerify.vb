' Reads and saves rows of INWCLGSIGNVERIFY and lists the inward clearing transactions that still
' lack such a row. GetInwClgSign selects pending DailyTransactions (crdr 5, VoucherTakenFrom 31,
' status null or 0, type below 26) for a branch, base type and account range. Rows saved through
' InsertUpdateRecord with a matching auto, trndate and branch remove those transactions from that
' list. GetRecord fetches one verify row by its three-part key and GetList returns the whole
' table. Every method wraps any failure with LANVOVEXError and rethrows it, so callers never
' receive a partial result.
Option Strict Off
Option Explicit On

Imports System.Transactions
Public Class dInwClgSignVerify
    Inherits DataCommon
    ''' <summary>
    ''' Serves as the DataTable name given to OpenDataTable and as the table whose column list
    ''' dbHelper.GetFieldNames supplies to GetList.
    ''' </summary>
    Private Const TableName As String = "INWCLGSIGNVERIFY"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInwClgSignVerify"

    Public Function GetRecord(ByVal pAuto As Long, ByVal pTrnDate As Object, ByVal pBrCode As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Dim sqlStr As String
        Try
            ' A row is identified by auto, transaction date and branch together. pTrnDate must
            ' convert with CDate, or the cast error is rethrown through LANVOVEXError.
            sqlStr = "  select BranchCode,TrnDate,Auto,Opr,VerifyTime,verifyNode,ClientIP,VerifyStatus" & _
                     "   From INWCLGSIGNVERIFY  " & _
                     "where auto = " & pAuto & " and TrnDate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' " & _
                     " and BranchCode = " & pBrCode & " "
            rs = Me.OpenDataTable(sqlStr, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        Finally
        End Try

        Return rs
    End Function

    ''' <summary>
    ''' The table goes to UpdateDataTable as it is, and no Auto is assigned here, so each added row
    ''' must already carry the Auto, TrnDate and BranchCode of the transaction it marks. GetRecord
    ''' and the filter in GetInwClgSign both rely on those three values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim Status As Boolean = False
        Try
            Status = Me.UpdateDataTable(dt, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        Finally
        End Try
        Return Status
    End Function

    Public Function GetList() As DataTable
        Dim rs As DataTable = Nothing
        Try
            ' There is no WHERE clause, so every row in the table is returned.
            Dim strSelect As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} ", TableName)
            rs = OpenDataTable(strSelect, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName, True)
        Finally
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' pFAcno and pTAcno feed a SQL BETWEEN, so both ends are inclusive. If pFAcno is greater than
    ''' pTAcno, no rows come back.
    ''' </summary>
    Public Function GetInwClgSign(ByVal pBranchCode As Integer, _
                                  ByVal pBaseType As Integer, _
                                  ByVal pFAcno As Double, _
                                  ByVal pTAcno As Double, Optional blnIsCityClearingThroughServBr As Boolean = False) As DataTable
        Dim rs As DataTable = Nothing
        Dim sqlStr As String
        Dim rsResponse As DataTable

        Try
            ' This lists daily transactions that have no INWCLGSIGNVERIFY row for the same auto
            ' trndate and branch, so a transaction drops off the list once its verify row is saved. The
            ' account join matches acno, branch, actype and currency (case-insensitive).
            sqlStr = " select d.auto, d.acno ,a.name,d.Amount,d.currencyCOde,d.ChequeNumber,d.ChequeDate, u.Alphacode as Opr ,u1.Alphacode as Spr ,o.descr,a.CustomerNumber " & _
                     " from DailyTransactions d left Outer Join Users u " & _
                     " on u.code = d.Operator   left Outer Join Users u1 on u1.code = d.Supervisor " & _
                     " Left Outer Join Accounts a " & _
                     " on d.acno = a.acno   left Outer join OperationMode o on o.code = a.OperationMode " & _
                     " where " & GetIsNullForSQL() & "(d.status,0) = 0 and d.type < 26 " & _
                     " and d.acno = a.acno and d.BranchCode = a.BranchCode and d.actype = a.actype and UPPER(d.CurrencyCode) = UPPER(a.currencyCode) " & _
                     " and d.crdr = 5 and d.VoucherTakenFrom = 31 " & _
                     " and d.auto not in (select  auto from inwclgsignverify where trndate =  d.trndate and BranchCode = d.BranchCode) "
            ' With the flag set, accounts of branches served by pBranchCode are included as well.
            ' For example, pBranchCode 10 with branches 11 and 12 whose servicebranchcode is 10
            ' lists accounts of 10, 11 and 12.
            If blnIsCityClearingThroughServBr = True Then
                sqlStr = sqlStr & " and ( a.BranchCOde = " & pBranchCode & " or a.branchcode in(select code from branchmaster where servicebranchcode= " & pBranchCode & " ))"
            Else
                sqlStr = sqlStr & " and a.BranchCOde = " & pBranchCode
            End If
            sqlStr = sqlStr & "  and a.BaseType = " & pBaseType & _
                     "  and d.acno between  " & pFAcno & "  and  " & pTAcno & _
                     "  order by d.acno "

            rsResponse = Me.OpenDataTable(sqlStr, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetInwClgSign", gModuleName, True)
        Finally
        End Try
        ' This return is reached only when OpenDataTable succeeds, because the Catch block always
        ' rethrows.
        Return rsResponse
    End Function

End Class
