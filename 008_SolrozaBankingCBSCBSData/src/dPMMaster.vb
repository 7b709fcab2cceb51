' Reads and saves PMMaster rows through the DataCommon helpers. Single lookups select by Auto,
' CustNo or PMID, and a caller-supplied query can replace each one. InsertUpdateRecord numbers
' newly added rows consecutively, starting from GetNextAutoNo, before saving. The pending-entry
' list joins customer names and operator codes, and it narrows to the requesting user's department
' when the branch's UserDeptWiseAutho flag is 1. GetList returns the authorised rows.
#Region " Imports "

Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Public Class dPMMaster
    Inherits DataCommon

#Region " Class Constants "

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPMMaster"
    Private Const TableName As String = "PMMaster"

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' The number is written inside quotes, so pAuto 7 yields Auto = '7'. Any sQuery other than
    ''' Nothing replaces the query.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where  Auto = '" & pAuto & "'"
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function GetRecordByCustNo(ByVal pCustNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where  CustNo = " & pCustNo & ""
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Despite its name, the parameter is compared with PMID, not CustNo.
    ''' </summary>
    Public Function GetRecordByPMID(ByVal pCustNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where  PMID = " & pCustNo & ""
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPMID", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state get keys. The first one triggers a GetNextAutoNo call and later
    ''' ones follow in table order. Example: if it returns 10, three added rows get 10, 11 and 12,
    ''' while modified rows keep their Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim nextNumber As Integer
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    If nextNumber = Nothing OrElse nextNumber = 0 Then
                        nextNumber = GetNextAutoNo(TableName)
                    End If
                    row("Auto") = nextNumber
                    nextNumber += 1
                End If
            Next

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pBranchCode only chooses which branch flag applies, and the query itself has no branch
    ''' filter. pSpr is the user code used for the department lookup.
    ''' </summary>
    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As New DataTable
        Dim dt As DataTable
        Dim sSQL As String

        Dim pUserDeptCode As Integer, pUserDeptWs As String = ""
        Dim BranchMaster As New dBranchMaster

        Try
            rs = BranchMaster.GetRecord(pBranchCode)
            ' A null flag is treated as off, so every unauthorised entry is listed.
            If Not IsDBNull(rs.Rows(0)("UserDeptWiseAutho")) Then
                If rs.Rows(0)("UserDeptWiseAutho") = 1 Then
                    pUserDeptCode = ExecuteScalar("select  " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    ' A user with no department, or department 0, gets an empty table with no
                    ' columns.
                    If pUserDeptCode > 0 Then
                        pUserDeptWs = " and u.userdeptcode=" & pUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' The left join keeps entries whose operator has no Users row, with Opr null. Under
            ' the department filter, such entries drop out because u.userdeptcode is null.
            sSQL = "SELECT dp.Auto,dp.CustNO ClientID,c.name as ClientName, dp.registrationdate,u.AlphaCode as Opr FroM Customer c, PMMaster dp " & _
                   "LEFT OUTER JOIN Users u ON dp.Operator=u.Code  WHERE  c.code = dp.custno and " & GetIsNullForSQL() & "(dp.Authorised,0) = 0 " & pUserDeptWs
            dt = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Without sQuery, returns only rows whose Authorised is 1, with null counted as 0.
    ''' </summary>
    Public Function GetList(Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(Authorised,0) = 1"
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

#End Region

End Class
