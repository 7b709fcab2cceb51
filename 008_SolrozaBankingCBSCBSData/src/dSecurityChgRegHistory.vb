' Reads and saves SecurityChgRegHistory rows and lists the ones awaiting authorisation for a
' branch. Saving first numbers new rows from GetNextAutoNo, then lets UpdateDataTable write them.
' The authorisation list joins either customers or accounts, depending on the caller's flag.
#Region " Imports Directives"
Imports System.Data


#End Region
Public Class dSecurityChgRegHistory
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region " Class Level Variables"
    'The Name of the Module..
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityChgRegHistory"
    Protected Const TableName As String = "SecurityChgRegHistory"
#End Region

#Region " Get Record "

    ''' <summary>
    ''' Returns the row whose auto column equals lgAuto; a supplied sQuery replaces this query.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            'Check If Query Is Nothing
            If IsNothing(sQuery) Then
                strSQL = "Select " & _
                            dbHelper.GetFieldNames(TableName) & _
                            " from SecurityChgRegHistory where auto=" & lgAuto
            Else
                strSQL = CStr(sQuery)
            End If
            Return (OpenDataTable(strSQL, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

#End Region

#Region " Insert Update Record "

    ''' <summary>
    ''' Numbers only rows in Added state, with consecutive values starting at
    ''' GetNextAutoNo(TableName); modified and deleted rows keep their auto. Example: if the next
    ''' number is 50 and the table holds three new rows, they get 50, 51 and 52 in row order.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgAutoNo As Double
            Dim r As DataRow
            lgAutoNo = GetNextAutoNo(TableName)
            For Each r In rs.Rows
                If r.RowState = DataRowState.Added Then
                    r("auto") = lgAutoNo
                    lgAutoNo = lgAutoNo + 1
                End If
            Next
            Return (UpdateDataTable(rs))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Lists a branch's unauthorised rows (authorised=0) whose status, with null read as 0, is not
    ''' 9, ordered by auto. With blnByCustNo the row joins customer by custno; otherwise it joins
    ''' accounts by acno. Both forms also inner-join securitynature and users, so a row without a
    ''' matching customer or account, nature or operator is not listed.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, ByVal blnByCustNo As Boolean) As DataTable
        Try
            Dim strSQL As String

            If blnByCustNo = True Then
                'By Customer No.
                strSQL = "select sc.auto,sc.custno,c.name,sc.securityCode,sn.descr,u.alphacode from SecurityChgRegHistory sc,customer c," & _
                       "securitynature sn,users u where " & _
                       "sc.custno=c.code and sc.securitycode=sn.code and " & _
                       "u.code=sc.operator and sc.authorised=0 and " & GetIsNullForSQL() & "(sc.status,0)<>9 and " & _
                       "sc.branchcode=" & lgBranchId & " " & _
                       "order by sc.auto"
            Else

                strSQL = "select sc.auto,sc.acno,a.name,sc.securityCode,sn.descr,u.alphacode from SecurityChgRegHistory sc,accounts a," & _
                                       "securitynature sn,users u where " & _
                                       "sc.acno=a.acno and sc.securitycode=sn.code and " & _
                                       "u.code=sc.operator and sc.authorised=0 and " & GetIsNullForSQL() & "(sc.status,0)<>9 and " & _
                                       "sc.branchcode=" & lgBranchId & " " & _
                                       "order by sc.auto"
            End If


            Return (OpenDataTable(strSQL, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function


End Class
