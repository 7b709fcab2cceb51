' Reads and saves rows of the CIBILGapDataEntry table through helpers inherited from DataCommon:
' SQL text goes to OpenDataTable, edited tables to UpdateDataTable. New rows get consecutive
' AutoNo values before the save. Every method rethrows failures wrapped by basGen.LANVOVEXError
' with its own name and the module name.
Option Strict Off
Option Explicit On

Public Class dCIBILGapDataEntry
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCIBILGapDataEntry"
    Protected Const TableName As String = "CIBILGapDataEntry"
    ''' <summary>
    ''' Returns one account's rows whose status is 0 or null, since GetIsNullForSQL counts a null
    ''' status as 0. A non-Nothing sQuery replaces the default query outright, and acno then has no
    ''' effect.
    ''' </summary>
    Public Function GetRecord(ByVal acno As Long, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim qurstring As String
            If IsNothing(sQuery) = True Then
                qurstring = dbHelper.GetSelectQuery(TableName) & " where acno = " & acno & " and " & GetIsNullForSQL() & "(status,0)=0"
            Else
                qurstring = sQuery
            End If

            Return OpenDataTable(qurstring, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dr As DataRow
        Dim LocalAuto As Long
        Try

            For Each dr In dt.Rows

                ' Only Added rows are numbered, so modified rows keep their AutoNo. GetNextAutoNo
                ' is called once per call, and later numbers count on locally: three new rows with
                ' a first value of 41 get 41, 42 and 43.
                If dr.RowState = DataRowState.Added Then
                    If LocalAuto = 0 Then
                        LocalAuto = GetNextAutoNo(TableName, "AutoNo")
                    End If
                    dr("AutoNo") = LocalAuto
                    LocalAuto += 1
                End If
            Next

            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable

        Try
            Dim qurstring As String
            qurstring = "select " & dbHelper.GetFieldNames(TableName) & " from CIBILGapDataEntry order by autono"
            Return OpenDataTable(qurstring, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists a branch's pending entries (status 0, not authorised) keyed by anyone but operatorId,
    ''' so an operator is never offered their own entries. The inner joins drop entries with no
    ''' matching account or user.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal branchCode As Integer, ByVal operatorId As Integer) As DataTable
        Dim qurstring As String = ""
        Try
            qurstring = " select c.custid,c.acno,a.name,u.alphacode " _
                        & " from CIBILGapDataEntry c inner join accounts a on c.acno = a.acno" _
                        & " inner join users u on c.operatorid = u.code " _
                        & " where c.status=0 and c.authorised=0 and c.branchcode=" & branchCode & " and c.operatorid <> " & operatorId
            Return OpenDataTable(qurstring)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

End Class
