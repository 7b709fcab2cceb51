' Reads, saves and removes nominee rows for a customer in the CustomerNominee table. GetList and
' RemoveContents take an optional branch code as text. GetRecord and UpdateNomineeCustNo work on
' one row by Auto, and InsertUpdateRecord numbers new rows before saving the whole table.
Option Strict Off
Option Explicit On
Public Class dCustomerNominee
    Inherits DataCommon
    Private Const TableName As String = "CustomerNominee"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerNominee"

    Public Function GetList(ByVal lgCustNo As Integer, Optional ByRef lgBranchCode As String = "") As DataTable
        Try
            Dim sQuery As String = "Select Auto,Branchcode,Name,Relation,Birthdate,Percentage,RelationCode,NomineeCustNo From  CustomerNominee Where CustNo = " & lgCustNo
            ' The branch filter is added only when Val of the text is above 0, so "" or "abc"
            ' lists the customer's nominees in all branches.
            If lgBranchCode.Trim <> "" AndAlso Val(lgBranchCode) > 0 Then
                sQuery = sQuery & " And BranchCode=" & Val(lgBranchCode)
            End If
            ' Rows with status 9 are dropped, and because NULL<>9 is not true in SQL, rows with a
            ' null status are dropped too.
            sQuery = sQuery & " and status<>9 Order By Auto"

            GetList = OpenDataTable(sQuery, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetList", gModuleName, True)

        End Try
    End Function
    Public Function GetRecord(ByVal lgAutoNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try

            If sQuery.Trim = "" Then
                ' A blank sQuery is replaced by a select on Auto and returned to the caller
                ' through ByRef.
                sQuery = dbHelper.GetSelectQuery("customernominee") & " where auto=" & lgAutoNo
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetRecord", gModuleName, True)

        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Added rows get consecutive numbers starting from this value; other rows keep their
            ' Auto.
            Dim lngNextAutoNo As Integer = GetNextAutoNo(dCustomerNominee.TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lngNextAutoNo
                    lngNextAutoNo = lngNextAutoNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function
    Public Function RemoveContents(ByVal lgCustNo As Integer, Optional ByRef lgBranchId As String = "") As Boolean
        Try
            Dim pSQLString As String
            ' A blank branch deletes the customer's nominees in every branch; any other text is
            ' passed through Val, so "abc" becomes branchcode=0.
            If lgBranchId.Trim = "" Then
                pSQLString = "delete from CustomerNominee where custno=" & lgCustNo
            Else
                pSQLString = "delete from CustomerNominee where custno=" & lgCustNo & " and branchcode=" & Val(lgBranchId)
            End If
            ExecuteQuery(pSQLString, True, 180)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "RemoveContents", gModuleName, True)

        End Try
    End Function
    Public Function UpdateNomineeCustNo(ByVal pAutoNo As Integer, ByVal pNomineeCustNo As Integer) As Boolean
        Dim pSQLString As String
        Try
            pSQLString = "Update CustomerNominee Set NomineeCustNo=" & pNomineeCustNo & " where auto=" & pAutoNo
            ExecuteQuery(pSQLString, True, 180)

        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "UpdateNomineeCustNo", gModuleName, True)

        End Try
    End Function


End Class
