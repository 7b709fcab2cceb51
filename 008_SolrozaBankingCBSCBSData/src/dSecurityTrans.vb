' Reads and saves SecurityTrans rows keyed by Auto, lists the unauthorised transactions of one
' type together with the operator's code, and finds the live accounts linked to a security.
' InsertUpdateRecord gives a newly added first row a new Auto before UpdateDataTable writes the
' table.
Option Strict Off
Option Explicit On 

Public Class dSecurityTrans : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityTrans"
    Protected Const TableName As String = "SecurityTrans"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal pSecurityId As Integer = 0, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQLSt As String
        Dim sCondition As String
        Try
            If Not IsNothing(sQuery) Then
                sSQLSt = sQuery
            Else
                ' A pSecurityId of 0 means no security filter, so Auto alone selects the row. A
                ' supplied sQuery overrides both keys.
                If pSecurityId <> 0 Then
                    sCondition = " Auto =" & pAuto & " and SecurityId =" & pSecurityId
                Else
                    sCondition = " Auto =" & pAuto
                End If
                sSQLSt = "select * from SecurityTrans where " & sCondition
            End If
            GetRecord = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iTransID As Integer
        Try
            ' A newly added first row draws a new Auto from GetNextAutoNo, written to that row
            ' only. An existing first row and all other rows keep their Auto.
            If dt.Rows(0).RowState = DataRowState.Added Then
                iTransID = GetNextAutoNo(TableName)
                dt.Rows(0).Item("Auto") = iTransID
            End If
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetUnauthorisedRecord(ByVal pTrnType As Short) As DataTable
        Dim sSQLSt As String
        Try
            ' Keeps transactions whose authorised value is NULL or 0 and whose status is not 9,
            ' with a NULL status treated as 0. The inner join with users drops rows whose Opr has
            ' no matching user.
            sSQLSt = "select Auto,SecurityId,TrnDate,TrnType,u.Alphacode as Opr " & _
                " from securityTrans s,users u  " & _
                " where u.code = s.Opr  and  " & GetIsNullForSQL() & "(s.authorised,0) = 0 and  " & _
                GetIsNullForSQL() & "(s.status,0) <> 9 and Trntype = " & pTrnType
            GetUnauthorisedRecord = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordBySecurityId(ByVal pAuto As Integer, ByVal pSecurityId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sCondition As String
        Dim sSQLSt As String
        Try
            If Not IsNothing(sQuery) Then
                sSQLSt = sQuery
            Else
                ' Same as GetRecord with both keys given, except that rows with status 9 are
                ' excluded.
                sCondition = " Auto =" & pAuto & " and SecurityId =" & pSecurityId & " and status <> 9 "
                sSQLSt = "select * from SecurityTrans where " & sCondition
            End If
            GetRecordBySecurityId = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function IsValidForRelease(ByVal pSecurityId As Integer) As DataTable
        Dim sSQLSt As String
        Try
            ' Returns the distinct accounts whose status is not 9, that have an accountmaster row,
            ' and that have a securitydata row for this security whose status is not 9. An empty
            ' table means there are none, and the caller decides what that implies for release.
            sSQLSt = "select distinct a.acno,a.name from accounts a,accountmaster b,securitydata d  " & _
            "where(a.acno = b.acno And a.acno = d.acno And a.status <> 9 And d.securityid = " & pSecurityId & " and d.status <> 9)"
            IsValidForRelease = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
End Class
