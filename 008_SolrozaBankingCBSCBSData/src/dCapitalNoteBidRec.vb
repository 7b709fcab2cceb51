' Reads and writes capital note bid rows in CapitalNoteBidRec through the helpers inherited from
' DataCommon, building each query as a SQL string and returning a DataTable. Bids link to an issue
' through CapNoteAuto and to a bidder through BidderAcno, so the lookups filter or join on those
' columns. InsertUpdateRecord takes new Auto keys from GetAutoNo before saving. Each catch block
' rethrows what LANVOVEXError returns for the exception, method name and module constant.
Imports Solroza.Banking.CBS.Functions

Public Class dCapitalNoteBidRec
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCapitalNoteBidRec"
    Private Const TableName As String = "CapitalNoteBidRec"

    ''' <summary>
    ''' When sQuery is given, it is used verbatim as the SQL and PAutoId is ignored; otherwise only
    ''' the row whose Auto equals PAutoId is selected.
    ''' </summary>
    Public Function GetRecord(ByRef PAutoId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim ssql As String
            If IsNothing(sQuery) Then
                ssql = dbHelper.GetSelectQuery(TableName) + " where  Auto = " & PAutoId
            Else
                ssql = sQuery
            End If
            Return OpenDataTable(ssql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Added rows get consecutive Auto values starting from GetAutoNo, and then all pending changes
    ''' are saved. If GetAutoNo returns 42 and three rows were added, they get 42, 43 and 44, while
    ''' modified or deleted rows keep their existing Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lAutoId As Double
            lAutoId = GetAutoNo()
            Dim row As DataRow
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = lAutoId
                    lAutoId = lAutoId + 1
                End If
            Next row

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim strSQL As String = ""
            Dim tmpDt As DataTable
            tmpDt = New DataTable
            ' Returns one more than the highest Auto. The null-replacement function from
            ' GetIsNullForSQL turns an empty table's null maximum into 0, so the first row gets 1,
            ' and a largest Auto of 41 yields 42.
            strSQL = " select " + GetIsNullForSQL() + "(max(Auto),0)+1 as Auto from CapitalNoteBidRec "
            tmpDt = OpenDataTable(strSQL, TableName, True)
            Return Val(tmpDt.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSql As String
            sSql = "select   * from   CapitalNoteBidRec "
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetAllCapitalRec(ByVal PCode As Integer, ByVal pACno As Double) As DataTable
        Try
            Dim sSql As String

            sSql = dbHelper.GetSelectQuery(TableName) + " where CapNoteAuto = " & PCode & " and BidderAcno = " & pACno


            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllCapitalRec", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gets the list of Capital Note Bids for a Particular Series of Capital Note
    ''' </summary>
    ''' <param name="CapitalNoteCode">Code Field for  of Capital Note Issue Table</param>
    ''' <returns>List of Bids for a Capital Note Issue</returns>
    Public Function GetCapitalNoteBids(ByVal CapitalNoteCode As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String
            ' The inner join drops any bid whose BidderAcNo has no row in Accounts and adds that
            ' account's name as AcName.
            strSQL = "SELECT  cb.*,ac.Name AS AcName FROM CapitalNoteBidRec cb  INNER JOIN Accounts ac ON cb.BidderAcNo=ac.AcNo WHERE cb.CapNoteAuto=" & CapitalNoteCode & " ORDER BY cb.BidderAcno"
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalNoteBids", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Gets the list of Capital Note Bids for a Particular Series of Capital Note
    ''' </summary>
    ''' <param name="CapitalNoteCode">Code Field for  of Capital Note Issue Table</param>
    ''' <returns>List of Bids for a Capital Note Issue</returns>
    Public Function GetAllCapitalNoteBids(ByVal CapitalNoteCode As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String
            strSQL = dbHelper.GetSelectQuery(TableName) & " WHERE CapNoteAuto=" & CapitalNoteCode
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllCapitalNoteBids", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function GetBidRecord() As DataTable
        Try
            Dim sSql As String
            ' With the left outer join, a bid with no matching issue has a null IsExpired, which
            ' becomes 0, so such bids are returned along with those of issues not marked expired.
            sSql = " select  c.*  from   CapitalNoteBidRec c left outer join  CapitalNoteIssue cp on   c.CapNoteauto = cp.AUto where " + GetIsNullForSQL() + "(cp.IsExpired,0) <> 1 "
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBidRecord", gModuleName, True)
        End Try
    End Function
    Public Function IsFormNoDuplicate(ByVal FormNo As String, ByVal OldFormNo As String) As Boolean
        Dim bStatus As Boolean = False
        Try
            ' An unchanged form number during an edit is not a duplicate, so no query runs and
            ' False is returned. The two values are compared trimmed and case-insensitively, so '
            ' ab12 ' matches 'AB12'.
            If OldFormNo IsNot Nothing AndAlso OldFormNo.Trim.Length > 0 AndAlso FormNo.Trim.ToUpper = OldFormNo.Trim.ToUpper Then
                Exit Function
            End If

            Dim strsql As String
            ' Doubling single quotes keeps a value such as O'1 inside the SQL literal. A count
            ' above zero returns True; a null or zero count falls through to False.
            strsql = "SELECT COUNT(FormNo) FROM CapitalNoteBidRec WHERE UPPER(FormNo)='" & FormNo.ToUpper.Replace("'", "''") & "' AND FormNo IS NOT NULL"
            Dim count As Object = ExecuteScalar(strsql, True)
            If Not IsDBNull(count) Then
                If CInt(count) > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBidRecord", gModuleName, True)
        End Try
        Return bStatus
    End Function
End Class
