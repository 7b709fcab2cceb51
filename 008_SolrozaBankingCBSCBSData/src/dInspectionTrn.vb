' Reads and saves InspectionTrn rows through the DataCommon helpers, keyed by Auto and grouped by
' an inspauto value. GetList returns the rows of one inspauto in Auto order. InsertUpdateRecord
' saves an edited DataTable and, on Oracle only, first numbers the added rows from GetAutoNo.
Imports Solroza.Banking.CBS.Enums

Public Class dInspectionTrn
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInspectionTrn"
    Private Const tablename As String = "InspectionTrn"

    ''' <summary>
    ''' Any non-Nothing sQuery is used as the whole query, and pauto is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pauto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelectQuery As String

            If IsNothing(sQuery) Then
                sSelectQuery = "select * from InspectionTrn where " & _
                               " auto = " & pauto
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
            ' Auto values are assigned here only when the database type is Oracle; on any other
            ' type, added rows are saved with whatever Auto they already hold. For example, with a
            ' maximum Auto of 7, two added rows become 8 and 9.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mAuto = GetAutoNo()
                For Each mRow In rs.Rows
                    If mRow.RowState = DataRowState.Added Then
                        mRow("Auto") = mAuto
                        mAuto = mAuto + 1
                    End If
                Next mRow
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Dim mQuery As String = ""
        Dim tempTable As New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mQuery = " select nvl(max(Auto),0)+1 as Auto from InspectionTrn"
            End If

            tempTable = OpenDataTable(mQuery, tablename, True)
            Return tempTable.Rows(0)("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal mInspAuto As Integer) As DataTable
        Dim mQuery As String
        Try
            ' Rows whose status is 9 are left out, and mInspAuto is placed into the query as a
            ' number.
            mQuery = "select * from InspectionTrn where " & GetIsNullForSQL() & "(status,0)<> 9 and inspauto = " & mInspAuto & " order by Auto "

            Return OpenDataTable(mQuery, tablename, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
