' Reads and saves rows of the AmortiseAcNoPattern table: the two getters build a select filtered
' by auto or AcNo, and InsertUpdateRecord numbers added rows before writing the table back. Every
' method rethrows errors wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.CBSEnums.genEnums.enumDBTableName
Imports Solroza.Banking.CBS.Data
Public Class dAmortiseAcNoPattern
    Inherits DataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAmortiseAcNoPattern"
    Private Const TableName As String = "AmortiseAcNoPattern"
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' A non-blank sQuery runs as given and pAuto is ignored; a blank one is replaced by the built
    ''' query, which the caller gets back through ByRef.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto = " & pAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' Added rows are numbered on from this value: if it gives 5 and two rows are Added, they
        ' get Auto 5 and 6, while other rows keep theirs.
        Dim nextNo As Integer = GetNextAutoNo(TableName)
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = nextNo
                    nextNo += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Same sQuery rule as GetRecord, with the filter on AcNo.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal pAcno As Double, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where AcNo = " & pAcno
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        End Try
    End Function
End Class
