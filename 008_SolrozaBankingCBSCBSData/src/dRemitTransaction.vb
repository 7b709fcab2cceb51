' Reads and updates RemitTransaction rows, each belonging to a branch and carrying a DDBC column
' compared against 'DD' or 'BC'. Lookups work in three ways: by instrument number and date, by
' batch number, or as the newest row for an instrument alpha and number. Remittance type 1 narrows
' to DD rows and type 5 to BC rows. Queries are built as SQL text for OpenDataTable, with single
' quotes in string arguments doubled. Changes are saved either from an edited DataTable through
' UpdateDataTable or by a direct update of CashierAuto for a whole batch.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSDatamaster
Imports Solroza.Banking.CBS.Enums
Public Class dRemitTransaction
	Inherits DataCommon
	
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRemitTransaction"
	Protected Const TableName As String = "RemitTransaction"
	
	Public ErrorStr As String
	
    ''' <summary>
    ''' Finds transactions for one instrument number and date within a branch, skipping rows whose
    ''' indicator is 9. An empty or Nothing sQuery selects the generated query; otherwise sQuery is
    ''' run as given.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pInstAlpha As String, ByVal pInstNo As String, ByVal pInstDate As Object, ByVal pRemitCancel As EnumClass.RemittanceParam, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim Str As String
            If IsNothing(sQuery) Or sQuery = "" Then
                Str = "Select " & dbHelper.GetFieldNames(TableName) & " from RemitTransaction " & _
                      " where branchcode = " & pBranchCode & " and InstrumentNumber = '" & Replace(pInstNo, "'", "''") & "' " & _
                      " and InstrumentDate = '" & GetDateStringForSQL(CDate(pInstDate), False) & "'"
                ' Type 1 also matches the instrument alpha case-insensitively and keeps DD rows.
                ' Type 5 keeps BC rows without checking the alpha, and any other type applies no
                ' DDBC filter.
                If pRemitCancel = 1 Then
                    Str = Str & " and UPPER(InstrumentAlpha) = '" & Replace(pInstAlpha.ToUpper, "'", "''") & "' "
                    Str = Str & " and UPPER(DDBC) = 'DD' "
                ElseIf pRemitCancel = 5 Then
                    Str = Str & " and UPPER(DDBC) = 'BC' "
                End If
                Str = Str & " and indicator <> 9 "
            Else
                Str = sQuery
            End If
            GetRecord = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Selects every transaction of one batch in a branch, with the same DDBC narrowing as
    ''' GetRecord but no indicator filter.
    ''' </summary>
    Public Function GetRecordOnBatch(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pDDBCType As EnumClass.RemittanceParam, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim Str As String
            If IsNothing(sQuery) Or sQuery = "" Then
                Str = "Select " & dbHelper.GetFieldNames(TableName) & " from RemitTransaction " & _
                      " where branchcode = " & pBranchCode & " and BatchNo = " & pBatchNo
                If pDDBCType = 1 Then
                    Str = Str & " and UPPER(DDBC) = 'DD' "
                ElseIf pDDBCType = 5 Then
                    Str = Str & " and UPPER(DDBC) = 'BC' "
                End If
            Else
                Str = sQuery
            End If
            GetRecordOnBatch = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOnBatch", gModuleName, True)
        End Try
    End Function
	
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the single newest transaction by TrnDate for an instrument number whose alpha
    ''' matches or is null.
    ''' </summary>
    Public Function GetLatestRecordByInstAlphaNum(ByVal pInstAlpha As String, _
                                ByVal pInstNo As Double, ByVal pRemitCancelType As EnumClass.RemittanceParam) As DataTable
        Try
            Dim Str As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle numbers rows with rownum before ORDER BY runs, so the ordering sits in a
                ' subquery and rownum < 2 is applied outside it to get the newest row.
                Str = "select * from (Select  " & dbHelper.GetFieldNames(TableName) & " from RemitTransaction " & " where (UPPER(InstrumentAlpha) = '" & Replace(pInstAlpha.ToUpper, "'", "''") & "' or InstrumentAlpha  is null) " & _
                " and InstrumentNumber = '" & pInstNo & "' " & " order by TrnDate desc ) where rownum <2 "

            Else
                ' SQL Server reaches the same single newest row with TOP 1. Here the alpha is
                ' compared without UPPER, so case matching follows the database collation.
                Str = "Select top 1 " & dbHelper.GetFieldNames(TableName) & " from RemitTransaction " & " where (InstrumentAlpha = '" & Replace(pInstAlpha, "'", "''") & "' or InstrumentAlpha  is null) " & _
                " and InstrumentNumber = '" & pInstNo & "' " & " order by TrnDate desc "
            End If

            GetLatestRecordByInstAlphaNum = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLatestRecordByInstAlphaNum ", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Update Cashier Auto for reprinting of original voucher after auth on paying / collecting batch
    ''' </summary>
    ''' <param name="pBranchCode">Branch code for remit trasaction</param>
    ''' <param name="pBatchNo">BatchNo of Trasnaction</param>
    ''' <param name="pDDBCType"></param>
    ''' <param name="pCashierAuto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateCashierAuto(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pDDBCType As EnumClass.RemittanceParam, ByVal pCashierAuto As Integer) As Boolean
        Dim RowCount As Integer
        Dim Str As String
        Try
            ' The DDBC narrowing below mirrors GetRecordOnBatch, so the same rows that method
            ' returns receive the new CashierAuto value.
            Str = "Update RemitTransaction Set CashierAuto=" & pCashierAuto & _
                  " where branchcode = " & pBranchCode & " and BatchNo = " & pBatchNo
            If pDDBCType = 1 Then
                Str = Str & " and UPPER(DDBC) = 'DD' "
            ElseIf pDDBCType = 5 Then
                Str = Str & " and UPPER(DDBC) = 'BC' "
            End If
            ' RowCount is stored but not checked: the function returns True whenever ExecuteQuery
            ' does not throw, including when no row matched.
            RowCount = ExecuteQuery(Str, True, 180)
            UpdateCashierAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCashierAuto", gModuleName, True)
        End Try
    End Function
	
	
End Class
