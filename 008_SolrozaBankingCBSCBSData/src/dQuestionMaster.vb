' Reads and saves QuestionMaster rows through the DataCommon helpers, keyed by a numeric Code
' rather than Auto. InsertUpdateRecord numbers the added rows from GetAutoNo, which reads
' max(Code)+1, and then saves the table with UpdateDataTable. GetList gives every row whose status
' is not 9, in Code order.
Imports Solroza.Banking.CBS.Enums

Public Class dQuestionMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dQuestionMaster"
    Private Const tablename As String = "QuestionMaster"

    ''' <summary>
    ''' Any non-Nothing sQuery is used as the whole query, and pCode is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelectQuery As String

            If IsNothing(sQuery) Then
                sSelectQuery = "select * from QuestionMaster where " & _
                               " code = " & pCode
            Else
                sSelectQuery = sQuery
            End If

            Return OpenDataTable(sSelectQuery, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim mCode As Double
        Dim mRow As DataRow
        Try
            ' With a current maximum Code of 20, a single added row gets 21 and a second added row
            ' in the same table gets 22. Rows that are not newly added keep their Code.
            mCode = GetAutoNo()
            For Each mRow In rs.Rows
                If mRow.RowState = DataRowState.Added Then
                    mRow("Code") = mCode
                    mCode = mCode + 1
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
            ' The null-to-zero function differs by database, so an empty QuestionMaster yields
            ' Code 1.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                mQuery = " select isnull(max(Code),0)+1 as Code from QuestionMaster"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mQuery = " select nvl(max(Code),0)+1 as Code from QuestionMaster"
            End If

            tempTable = OpenDataTable(mQuery, tablename, True)
            ' The value comes from the one row of the aggregate query, aliased Code.
            Return tempTable.Rows(0)("Code")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim mQuery As String = "select * from QuestionMaster where " & GetIsNullForSQL() & "(status,0)<> 9 order by code"

            Return OpenDataTable(mQuery, tablename, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
