' Reads and saves QuestionMapping rows through the DataCommon helpers, keyed by Auto and listed by
' brgrade. A caller loads rows with GetRecord or GetList and edits the DataTable. It then passes
' the table to InsertUpdateRecord, which numbers the added rows from GetAutoNo before
' UpdateDataTable writes the table.
Imports Solroza.Banking.CBS.Enums

Public Class dQuestionMapping
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dQuestionMapping"
    Private Const tablename As String = "QuestionMapping"

    ''' <summary>
    ''' A non-Nothing sQuery is used as the whole query, and pauto is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pauto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelectQuery As String

            If IsNothing(sQuery) Then
                sSelectQuery = "select * from QuestionMapping where " & _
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
            ' GetAutoNo is read once per save. For example, with a maximum Auto of 12 and two
            ' added rows, those rows get 13 and 14; rows in any other state keep their Auto.
            mAuto = GetAutoNo()
            For Each mRow In rs.Rows
                ' Added rows take consecutive Auto values after the current maximum.
                If mRow.RowState = DataRowState.Added Then
                    mRow("Auto") = mAuto
                    mAuto = mAuto + 1
                End If
            Next mRow

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns max Auto plus one, or 1 on an empty table; isnull or nvl is chosen by database type.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim mQuery As String = ""
        Dim tempTable As New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                mQuery = " select isnull(max(Auto),0)+1 as Auto from QuestionMapping"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mQuery = " select nvl(max(Auto),0)+1 as Auto from QuestionMapping"
            End If

            tempTable = OpenDataTable(mQuery, tablename, True)
            ' The single row of the aggregate query holds the next number under the alias Auto.
            Return tempTable.Rows(0)("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal mBrGrade As Short) As DataTable
        Dim mQuery As String
        Try
            ' Only rows with the given brgrade and a status other than 9 are listed, ordered by
            ' Auto.
            mQuery = "select * from QuestionMapping where " & GetIsNullForSQL() & "(status,0)<> 9 and brgrade = " & mBrGrade & " order by Auto "

            Return OpenDataTable(mQuery, tablename, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
