''' <summary>
''' Reads and writes rows of the CLIENTFOLLOWUPMST table through the DataCommon helpers. GetAutoNo
''' supplies the next free Auto key, which InsertUpdateRecord stamps onto newly added rows before
''' saving the whole table. GetRecord fetches one row by that key, and GetList returns the table's
''' standard select. Each method rethrows failures through LANVOVEXError, tagged with its own name.
''' </summary>
Public Class dClientFollowUpMst
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClientFollowUpMst"
    Const tablename As String = "CLIENTFOLLOWUPMST"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim sSql As String
            ' When a query is passed in, it is run exactly as given and pAuto is ignored.
            If IsNothing(sQuery) Then
                sSql = "select " & dbHelper.GetFieldNames(tablename) _
                                                & " from CLIENTFOLLOWUPMST where  Auto = " & pAuto
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, tablename, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim autoNo As Double
        Dim dr As DataRow
        Try
            autoNo = GetAutoNo()
            For Each dr In rs.Rows
                ' Only added rows get keys, numbered in sequence from GetAutoNo. With a highest
                ' stored Auto of 41, two new rows get 42 and 43, and modified rows keep their
                ' keys.
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = autoNo
                    autoNo = autoNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function


    Public Function GetAutoNo() As Integer
        Dim rs As New DataTable
        Dim sql As String
        Try
            ' On an empty table max(Auto) is null, so the null replacement makes the first key 1.
            sql = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CLIENTFOLLOWUPMST "

            rs = OpenDataTable(sql, tablename, True)

            Return CInt(rs.Rows(0)("Auto"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try

    End Function


    Public Function GetList() As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(tablename)
            Return OpenDataTable(sSql, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
