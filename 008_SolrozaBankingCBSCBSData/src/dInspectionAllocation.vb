' Reads and saves rows of the InspectionAllocation table through the DataCommon helpers, keyed by
' InspAuto. GetRecord and GetList return DataTables for a caller to edit. InsertUpdateRecord
' numbers the newly added rows from GetAutoNo, then hands the whole table to UpdateDataTable.
' GetList returns only the allocations whose SolveDate is still null.
Imports Solroza.Banking.CBS.Enums

Public Class dInspectionAllocation
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInspectionAllocation"
    Private Const tablename As String = "InspectionAllocation"

    ''' <summary>
    ''' Any non-Nothing sQuery is used as the whole query, and pAuto is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelectQuery As String

            If IsNothing(sQuery) Then
                sSelectQuery = "select * from InspectionAllocation where " & _
                               " InspAuto = " & pAuto
            Else
                sSelectQuery = sQuery
            End If

            Return OpenDataTable(sSelectQuery, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim mAuto As Double
        Dim mRow As DataRow
        Try
            ' Numbering starts at the next free InspAuto. For example, with a current maximum of
            ' 41 and three added rows, those rows get 42, 43 and 44, while modified or unchanged
            ' rows keep their keys.
            mAuto = GetAutoNo()
            For Each mRow In rs.Rows
                If mRow.RowState = DataRowState.Added Then
                    mRow("InspAuto") = mAuto
                    mAuto = mAuto + 1
                End If
            Next mRow
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Dim mQuery As String = ""
        Dim tempTable As New DataTable
        Try
            ' The two queries differ only in the null-to-zero function each database accepts, so
            ' an empty table yields 1.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                mQuery = " select isnull(max(InspAuto),0)+1 as InspAuto from InspectionAllocation"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mQuery = " select nvl(max(InspAuto),0)+1 as InspAuto from InspectionAllocation"
            End If

            tempTable = OpenDataTable(mQuery, tablename, True)
            ' The aggregate query returns exactly one row, aliased InspAuto, which carries the
            ' next number.
            Return tempTable.Rows(0)("InspAuto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim mQuery As String

            mQuery = "select * from InspectionAllocation where SolveDate IS NULL "

            Return OpenDataTable(mQuery, tablename, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
