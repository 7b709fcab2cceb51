' Reads and writes rows of the CustTemplateMaster table through the DataCommon helpers. GetRecord
' and GetList build select text from dbHelper and return a DataTable. InsertUpdateRecord gives
' newly added rows TemplateID values that start at GetAutoNo, then pushes every pending change
' with UpdateDataTable. Each failure is rethrown as the error LANVOVEXError builds from the
' exception, the method name and gModuleName.
Imports System
Public Class dCustTemplateMst
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustTemplateMaster"
    Private Const TableName As String = "CustTemplateMaster"

    Public Function GetRecord(ByVal Code As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strSQL As String

        Try
            'Form a Query string
            If IsNothing(sQuery) Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where TemplateID = " & Code
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dblAutoNo As Double
        Dim Row As DataRow
        Try
            ' The starting number is read once, and each added row takes the next value in order.
            ' For example, with a stored maximum of 7, two added rows get 8 and 9. Modified and
            ' deleted rows keep their existing TemplateID.
            dblAutoNo = GetAutoNo()
            For Each Row In rs.Rows
                If Row.RowState = DataRowState.Added Then
                    Row("TemplateID") = dblAutoNo
                    dblAutoNo = dblAutoNo + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Try
            ' The null-substitution function turns the maximum of an empty table into 0, so the
            ' first template gets 1.
            strSQL = " select " & GetIsNullForSQL() & "(max(TemplateID),0)+1 as TemplateID from CustTemplateMaster "
            dt = OpenDataTable(strSQL, TableName, True)

            GetAutoNo = Val(dt.Rows(0).Item("TemplateID"))

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "AutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim strSQL As String

        Try
            strSQL = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(strSQL, TableName, True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetList", gModuleName, True)
        End Try
    End Function

End Class
