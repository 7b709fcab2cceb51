' Stores and lists OldSignPhoto records, numbered by an AutoNo column. GetRecord reads one record
' by AutoNo. Four list methods select by customer, by account and signatory, by user, or by
' account and employee code; each joins USERS twice for the operator and supervisor names and
' orders by AutoNo. InsertUpdateRecord numbers added rows and then saves the table, and every
' failure is wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On
Public Class dOldSignPhoto
    Inherits DataCommon

    Private Const TableName As String = "OldSignPhoto"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOldSignPhoto"

    Protected Overrides ReadOnly Property UseSignServer() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        GetRecord = Nothing
        Try
            Dim sSql As String = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo=" & pAutoNo
            GetRecord = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        InsertUpdateRecord = False
        Dim MaxAutoNo As Integer
        Try
            'Add missing keys
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' MaxAutoNo starts at 0, so GetNextAutoNo runs once, at the first added row,
                    ' and later added rows count up from it, as 40, 41, 42; a table with no added
                    ' rows makes no lookup.
                    If MaxAutoNo = 0 Then
                        MaxAutoNo = GetNextAutoNo(TableName, "AutoNo")
                    End If
                    dr("AutoNo") = MaxAutoNo
                    MaxAutoNo += 1
                End If
            Next dr
            'Save the Signature Image into Database
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception : Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one customer's records, oldest AutoNo first, with the operator and supervisor names
    ''' taken from USERS.
    ''' </summary>
    Public Function GetListByCustNo(ByVal pCustNo As Integer) As DataTable
        GetListByCustNo = Nothing
        Try
            Dim sSql As String

            ' Both joins are LEFT OUTER, so a record stays listed when Operator or Supervisor has
            ' no USERS match; OprName or SprName is then DBNull.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName, "a") & ",b.AlphaCode AS OprName,c.AlphaCode AS SprName"
            sSql = sSql & " FROM OldSignPhoto a LEFT OUTER JOIN USERS b ON a.Operator=b.Code LEFT OUTER JOIN USERS c ON a.Supervisor=c.Code WHERE a.CustNo=" & pCustNo & " ORDER BY a.AutoNo"

            GetListByCustNo = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListByAcNoSignNo(ByVal pAcNo As Long, ByVal pSignatoryNo As Integer) As DataTable
        GetListByAcNoSignNo = Nothing
        Try
            Dim sSql As String

            sSql = "SELECT " & dbHelper.GetFieldNames(TableName, "a") & ",b.AlphaCode AS OprName,c.AlphaCode AS SprName"
            ' A record is listed only when both the account number and the signatory number match.
            sSql = sSql & " FROM OldSignPhoto a LEFT OUTER JOIN USERS b ON a.Operator=b.Code LEFT OUTER JOIN USERS c ON a.Supervisor=c.Code WHERE a.AcNo=" & pAcNo & " AND a.SignatoriesNo=" & pSignatoryNo & " ORDER BY a.AutoNo"

            GetListByAcNoSignNo = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNoSignNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListByUserID(ByVal pUserID As Integer) As DataTable
        GetListByUserID = Nothing
        Try
            Dim sSql As String

            sSql = "SELECT " & dbHelper.GetFieldNames(TableName, "a") & ",b.AlphaCode AS OprName,c.AlphaCode AS SprName"
            ' UserID here is a column of OldSignPhoto, not of USERS, so the filter selects records
            ' and not user rows.
            sSql = sSql & " FROM OldSignPhoto a LEFT OUTER JOIN USERS b ON a.Operator=b.Code LEFT OUTER JOIN USERS c ON a.Supervisor=c.Code WHERE a.UserID=" & pUserID & " ORDER BY a.AutoNo"

            GetListByUserID = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByUserID", gModuleName, True)
        End Try
    End Function

    Public Function GetListByAcNoEmpCode(ByVal pAcNo As Long, ByVal pEmpCode As String) As DataTable
        GetListByAcNoEmpCode = Nothing
        Try
            Dim sSql As String

            sSql = "SELECT " & dbHelper.GetFieldNames(TableName, "a") & ",b.AlphaCode AS OprName,c.AlphaCode AS SprName"
            ' EmpCode is trimmed, upper-cased and has quotes doubled, and is compared with
            ' UPPER(EmpCode), so the match ignores case. A Nothing pEmpCode throws, and the error
            ' is wrapped by LANVOVEXError.
            sSql = sSql & " FROM OldSignPhoto a LEFT OUTER JOIN USERS b ON a.Operator=b.Code LEFT OUTER JOIN USERS c ON a.Supervisor=c.Code WHERE a.AcNo=" & pAcNo & " AND UPPER(a.EmpCode)='" & pEmpCode.Trim.ToUpper.Replace("'", "''") & "' ORDER BY a.AutoNo"

            GetListByAcNoEmpCode = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNoEmpCode", gModuleName, True)
        End Try
    End Function

End Class
