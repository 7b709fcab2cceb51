' Reads and writes customer-to-director relation rows, and keeps the customer's RelWithDir flag in
' step with them. New rows take their Auto key from GetAutoNo before InsertUpdateRecord saves them
' through UpdateDataTable. Lookups return rows by key, by branch or by customer. Rows with status
' 9 are left out of the lists and of the flag update. All SQL is built as strings and run through
' the inherited OpenDataTable, UpdateDataTable and ExecuteQuery helpers, and every failure is
' rethrown through LANVOVEXError with the method name.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Web.HttpContext
Imports System.Web
Imports Solroza.Banking.CBS.Functions

Public Class dCustDirRelation
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustDirRelation"
    Private Const TableName = "CustDirRelation"

    Public Function GetRecord(ByVal Auto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim mQuery As String
            ' A caller-supplied query wins whenever it is non-empty, and the Auto argument is then
            ' ignored; only a missing or empty sQuery falls back to the key lookup.
            If IsNothing(sQuery) OrElse CStr(sQuery) = "" Then
                mQuery = "select * from CustDirRelation where Auto = " & Auto
            Else
                mQuery = sQuery
            End If
            GetRecord = OpenDataTable(mQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state get keys, numbered one after another from the next free Auto.
    ''' For example, if the largest stored Auto is 7, three new rows get 8, 9 and 10, while modified
    ''' or deleted rows keep theirs. The whole table is then saved in a single UpdateDataTable call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim nAuto As Double = GetAutoNo()
            Dim dRow As DataRow
            For Each dRow In rs.Rows
                If dRow.RowState = DataRowState.Added Then
                    dRow("Auto") = nAuto
                    nAuto = nAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Function GetAutoNo() As Integer
        Dim mQuery As String = ""
        Dim rs As New DataTable
        Try
            ' The null wrapper makes an empty table yield 0+1, so numbering starts at 1.
            mQuery = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CustDirRelation "
            rs = OpenDataTable(mQuery, TableName)
            GetAutoNo = Val(rs.Rows(0)("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        Finally
            rs = Nothing
        End Try
    End Function

    Function GetList(ByVal mBranchcode As Integer) As DataTable
        Try
            Dim mQuery As String = "select * from CustDirRelation " & _
                                        " where branchcode = " & mBranchcode & " and " & GetIsNullForSQL() & "(status,0) <> 9 "
            GetList = OpenDataTable(mQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Function GetListByCustNo(ByVal mCustNo As Integer) As DataTable
        Try
            Dim mQuery As String = "select r.Auto,r.CustNo,c.Name,d.Name as Director,dr.Descr as Relation, " & _
                            GetIsNullForSQL() & "(r.dircode,0) as dircode," & GetIsNullForSQL() & "(r.relcode,0) as relcode " & _
                            " from CustDirRelation r left outer join customer c on c.code = r.custno , DirRelation dr ,directormaster d" & _
                            " where r.status <> 9 " & _
                            " and r.dircode = d.code and r.relcode =dr.code and dr.langid = 'en-US' and d.langid = 'en-US' " & _
                            " and r.Custno =  " & mCustNo
            GetListByCustNo = OpenDataTable(mQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName)
        End Try
    End Function

    Public Function UpdateCustomerDirectorStatus(Optional ByVal pCode As Integer = 0)
        Try
            Dim rQuery As String
            If pCode <> 0 Then

                ' The flag is cleared first and then set again only if some relation row with a
                ' status other than 9 exists. A customer whose rows all have status 9 therefore
                ' ends with RelWithDir = 0.
                rQuery = "update customer set RelWithDir = 0 where isnull(RelWithDir,0) <> 0 and code =  " & pCode
                ExecuteQuery(rQuery)
                rQuery = "update C set RelWithDir = 1 " & _
                         " from CustDirRelation R , Customer C " & _
                         " where r.status <> 9 " & _
                         " and c.code = r.custno and c.code =  " & pCode
                ExecuteQuery(rQuery)
            Else
                rQuery = "update customer set RelWithDir = 0 where isnull(RelWithDir,0) <> 0 and code =  " & pCode
                ExecuteQuery(rQuery)
                rQuery = "update C set RelWithDir = 1 " & _
                       " from CustDirRelation R , Customer C " & _
                       " where r.status <> 9 " & _
                       " and c.code = r.custno  and c.code =  " & pCode
                ExecuteQuery(rQuery)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerDirectorStatus", gModuleName)
        End Try
    End Function

End Class
