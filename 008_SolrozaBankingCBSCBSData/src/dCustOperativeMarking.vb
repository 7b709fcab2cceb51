' Reads, numbers and saves customer operative-marking rows, and lists the ones still awaiting
' authorisation. Added rows get their Auto key here, just before the save. A row counts as pending
' while Authorised is 0 or null, and both the pending check and the authorisation list use that
' test. When the branch turns on department-wise authorisation, the list can be narrowed to the
' approver's user department.
Imports System.Data
Imports System.Data.OracleClient
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms

Public Class dCustOperativeMarking : Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustOperativeMarking"
    Private Const TableName As String = "CustOperativeMarking"

    Public Function GetRecord(ByVal pAutoNo As Int64) As DataTable
        Try
            Dim strSQL As String
            strSQL = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAutoNo
            GetRecord = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' One number is fetched and then advanced for each added row. For example, if 41 comes
            ' back, two new rows get 41 and 42, while modified and deleted rows keep their Auto.
            Dim lgNextNo As Integer = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lgNextNo
                    lgNextNo = lgNextNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function IsMarkingReqeustExist(ByVal pCustNo As Integer) As Boolean
        Try
            Dim lgCnt As Integer, strSQL As String
            Dim blnReturn As Boolean

            ' A null Authorised is treated as 0, so rows never marked either way still count as
            ' pending.
            strSQL = "Select Count(*) From CustOperativeMarking where CustNo=" & pCustNo & " and " & GetIsNullForSQL() & "(Authorised,0)=0 "
            lgCnt = ExecuteScalar(strSQL)
            blnReturn = IIf(lgCnt > 0, True, False)

            Return blnReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsMarkingReqeustExist", gModuleName)
        End Try
    End Function

    Public Function GetListForAutho(ByVal pBranchID As Integer, ByVal pNodeId As Integer, ByVal pSpr As Integer) As DataTable
        Dim dt As New DataTable, strSQL As String
        Dim dtBranchDetails As DataTable, objBranchMaster As New dBranchMaster, strAdd As String = "", intDeptCode As Integer
        Try

            dt = objBranchMaster.GetRecord(pBranchID)

            ' Department filtering applies only when the branch flag is exactly 1; with a null
            ' flag or any other value, pending markings from every department are listed.
            If Not IsDBNull(dt.Rows(0)("UserDeptWiseAutho")) AndAlso dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                intDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                ' A user with no department (null mapped to 0) gets back an empty table with no
                ' columns, not an unfiltered list.
                If intDeptCode > 0 Then
                    strAdd = " and u.userdeptcode=" & intDeptCode & " "
                Else
                    dtBranchDetails = New DataTable
                    Return dtBranchDetails
                End If
            End If

            strSQL = "Select m.Auto,m.CustNo,m.Remarks,m.operativedate," & _
                    "m.Operator,m.EntryNode, u.AlphaCode,c.Name from Customer C, CustOperativemarking m " & _
                     "Left Outer Join users u on m.operator=u.code where " & _
                    "m.custno=c.code and " & GetIsNullForSQL() & "(m.Authorised,0)=0 "
            strSQL = strSQL & strAdd
            If pNodeId > 0 Then
                strSQL = strSQL & " and m.EntryNode=" & pNodeId
            End If
            ' With 9999 no branch condition is added, so markings of customers in every branch
            ' qualify.
            If pBranchID <> 9999 Then
                strSQL = strSQL & " and c.branchcode=" & pBranchID
            End If

            strSQL = strSQL & " order by m.auto"

            GetListForAutho = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAutho", gModuleName)
        Finally
            objBranchMaster = Nothing
            ' Only the branch-master table read above is cleared here; the list handed back to the
            ' caller is a separate table.
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

End Class
