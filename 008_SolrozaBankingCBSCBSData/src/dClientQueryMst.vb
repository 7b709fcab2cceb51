''' <summary>
''' Keeps client queries raised against an account or a customer in CLIENTQUERYMST and reports those
''' still open. GetAutoNo derives the next key as the table's highest Auto plus one, and
''' InsertUpdateRecord numbers added rows upward from it before saving through UpdateDataTable. A
''' query counts as open while SolveDate is null. GetUnSolvedList also drops status 9, whereas the
''' two-key GetList does not.
''' </summary>
Public Class dClientQueryMst
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClientQueryMst"
    Private Const tablename As String = "CLIENTQUERYMST"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strQuery As String
            ' Without a supplied query the row is looked up by Auto; otherwise sQuery runs as
            ' given and pAuto is ignored.
            If IsNothing(sQuery) Then
                strQuery = "select " & GetFieldNames(tablename) & " from CLIENTQUERYMST where  Auto = " & pAuto
            Else
                strQuery = sQuery
            End If
            Return OpenDataTable(strQuery, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' GetAutoNo is read once per call, so each added row gets a distinct consecutive Auto.
            ' When the highest stored Auto is 17, the new rows get 18, 19 and 20.
            Dim i As Double = GetAutoNo()
            Dim row As DataRow
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = i
                    i = i + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Try

            ' DBTYPE 1 uses isnull and DBTYPE 2 uses nvl. With an empty table max(Auto) is null,
            ' so the result is 0+1 = 1.
            If DBTYPE = 1 Then
                strSQL = " select isnull(max(Auto),0)+1 as Auto from CLIENTQUERYMST"
            ElseIf DBTYPE = 2 Then
                strSQL = " select nvl(max(Auto),0)+1 as Auto from CLIENTQUERYMST"
            End If
            dt = OpenDataTable(strSQL, tablename, True)
            GetAutoNo = dt.Rows(0)("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim strSQL As String
            strSQL = GetSelectQuery(tablename)
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetUnSolvedList(ByVal pAcno As Double, _
                                    ByVal pCustNo As Integer) As DataTable
        Dim strSQL As String
        Try
            If DBTYPE = 2 Then
                ' The first half takes the name from Accounts for queries on pAcno, and the second
                ' takes it from Customer for queries on pCustNo. A null status is treated as 0, so
                ' only status 9 is excluded. A query carrying both keys appears once from each
                ' half.
                strSQL = " select cast(a.Name as nvarchar2(1000)) as name,cq.Auto,cq.BranchCode,cq.AcNo,cq.CustomerNo,cq.Remarks,cq.EntryDateTime,cq.EntryNode, " & _
                            " cq.QueryDate,cq.SolveDate,cq.Opr,cq.SolveBy,cq.OptionID,cq.audittype from ClientQueryMst  cq ,Accounts a  where " & GetIsNullForSQL & _
                            "(cq.status,0)<>9 and solvedate is Null and cq.AcNo = a.acno and a.acno  = " & pAcno & _
                            " union all " & _
                            " select cast(c.Name as nvarchar2(1000)) as name,cq.Auto,cq.BranchCode,cq.AcNo,cq.CustomerNo,cq.Remarks,cq.EntryDateTime,cq.EntryNode, " & _
                            " cq.QueryDate,cq.SolveDate,cq.Opr,cq.SolveBy,cq.OptionID,cq.audittype  from ClientQueryMst  cq ,Customer c  where " & GetIsNullForSQL() & _
                            "(cq.status,0)<>9 and solvedate is Null and cq.CustomerNo = c.code  and cq.CustomerNo = " & pCustNo & _
                            " order by Auto "
            Else
                ' The two branches differ only in the string type of the cast. Casting both names
                ' to the same type gives the two halves of the UNION ALL one common name column.
                strSQL = " select cast(a.Name as nvarchar(1000)) as name,cq.Auto,cq.BranchCode,cq.AcNo,cq.CustomerNo,cq.Remarks,cq.EntryDateTime,cq.EntryNode, " & _
                            " cq.QueryDate,cq.SolveDate,cq.Opr,cq.SolveBy,cq.OptionID,cq.audittype from ClientQueryMst  cq ,Accounts a  where " & GetIsNullForSQL & _
                            "(cq.status,0)<>9 and solvedate is Null and cq.AcNo = a.acno and a.acno  = " & pAcno & _
                            " union all " & _
                            " select cast(c.Name as nvarchar(1000)) as name,cq.Auto,cq.BranchCode,cq.AcNo,cq.CustomerNo,cq.Remarks,cq.EntryDateTime,cq.EntryNode, " & _
                            " cq.QueryDate,cq.SolveDate,cq.Opr,cq.SolveBy,cq.OptionID,cq.audittype  from ClientQueryMst  cq ,Customer c  where " & GetIsNullForSQL() & _
                            "(cq.status,0)<>9 and solvedate is Null and cq.CustomerNo = c.code  and cq.CustomerNo = " & pCustNo & _
                            " order by Auto "
            End If
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnSolvedList", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pAcNo As Long, ByVal pCustNo As Long) As DataTable
        Dim mSQLStr As String
        Try
          ' Each side of the OR also requires its key to be non-zero, so passing 0 switches that
          ' key off. With pAcNo 0 and pCustNo 55, only open queries whose CustomerNo is 55 are
          ' returned, oldest QueryDate first.
          mSQLStr = GetSelectQuery(tablename) & "  WHERE ((AcNo=" & _
                        pAcNo & " AND " & _
                        GetIsNullForSQL() & _
                        "(AcNo,0) <> 0) OR " & _
                        "(CustomerNo=" & pCustNo & " AND " & _
                        GetIsNullForSQL() & _
                        "(CustomerNo,0) <> 0)) " & _
                        "AND SolveDate IS NULL " & _
                        "ORDER BY QueryDate"

            Return OpenDataTable(mSQLStr, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    
End Class
