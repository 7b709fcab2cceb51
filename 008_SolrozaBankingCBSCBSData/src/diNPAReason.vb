''' <summary>
''' Reads and saves iNPAReason rows through the DataCommon helpers, keyed by a short Code. GetList
''' returns the table's full select with no filter. InsertUpdateRecord gives a newly added first row
''' its Code from GetNextCodeNo before UpdateDataTable saves the table.
''' </summary>
Public Class diNPAReason
    Inherits DataCommon
    Private Const gModuleName As String = "CBSData.diNPAReason"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Any non-Nothing sQuery is used as the whole query, and pCode is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelectQuery As String

            If IsNothing(sQuery) Then
                sSelectQuery = dbHelper.GetSelectQuery("iNPAReason") & " where code = " & pCode
            Else
                sSelectQuery = sQuery
            End If

            GetRecord = OpenDataTable(sSelectQuery, "iNPAReason", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Only Rows(0) is checked, so rs must hold at least one row.
            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0)("Code") = GetNextCodeNo("iNPAReason")
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSelectQuery As String
            sSelectQuery = dbHelper.GetSelectQuery("iNPAReason")
            GetList = OpenDataTable(sSelectQuery, "iNPAReason", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function


End Class
