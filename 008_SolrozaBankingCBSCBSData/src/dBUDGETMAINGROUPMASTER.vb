' Data access for the BUDGETMAINGROUPMASTER table, whose rows are keyed by code, built on
' DataCommon's query and table-update helpers. Reads go through GetRecord or GetList. Saves go
' through InsertUpdateRecord, which on Oracle gives new rows their code from a sequence. Removal
' is a soft delete that sets Status to 9, and GetList filters those rows out. GetNextAutoNo offers
' one more than the current maximum code.
Imports Solroza.Banking.CBS.Enums

Public Class dBUDGETMAINGROUPMASTER
    Inherits DataCommon

    Private Const TableName As String = "BUDGETMAINGROUPMASTER"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBUDGETMAINGROUPMASTER"

    ''' <summary>
    ''' A caller's sQuery with any non-blank text is run unchanged; otherwise the default select
    ''' fetches the row whose code equals pcode.
    ''' </summary>
    Public Function GetRecord(ByVal pcode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code= " & _
                         pcode
            End If
            Return MyBase.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only Oracle rows are numbered here: each row still in Added state gets the next
            ' SEQ_BUDGETMAINGROUPMASTER value, through Val, before UpdateDataTable writes it, so
            ' modified and deleted rows keep their code.
            If DBType = DataBaseTypeEnum.oracle Then
                For Each drowcheck As DataRow In dt.Rows
                    If drowcheck.RowState = DataRowState.Added Then
                        drowcheck("code") = Val(GetNextSequenceValue("SEQ_BUDGETMAINGROUPMASTER"))
                    End If
                Next
            End If
            Return MyBase.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetList(ByVal pcode As Integer) As DataTable
        Try
            Dim sSql As String
            Dim sFilter As String
            ' A pcode of 0 leaves sFilter unset, which concatenates as nothing, so every group not
            ' marked deleted is listed; a null Status counts as 0 and is listed too.
            If pcode <> 0 Then sFilter = " and code = " & pcode
            sSql = "Select * From BUDGETMAINGROUPMASTER" & _
                   " where " & GetIsNullForSQL() & "(Status,0) <> 9" & sFilter & _
                   " Order By code "
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function


    Public Function DeleteBudgetGroup(ByVal icode As Integer)
        Try
            Dim sSql As String
            sSql = " Update BUDGETMAINGROUPMASTER Set Status = 9 Where code = " & icode
            Return MyBase.ExecuteQuery(sSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBudgetGroup", gModuleName, True)
        End Try
    End Function
    Public Function GetNextAutoNo() As Integer
        Dim dt As New DataTable
        Try
            Dim SQLString As String
            ' The maximum is replaced by 0 on an empty table, so the result there is 0 + 1 = 1;
            ' with a highest code of 41 it returns 42.
            SQLString = "Select " & GetIsNullForSQL() & "(Max(code),0) As AutoNo From BUDGETMAINGROUPMASTER"
            dt = MyBase.OpenDataTable(SQLString, TableName, True)
            If dt.Rows(0).IsNull(0) Then
                GetNextAutoNo = 1
            Else
                GetNextAutoNo = dt.Rows(0)("AutoNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        Finally
            dt = Nothing
        End Try
    End Function
End Class
