' Reads and writes BidderMaster rows through the shared DataCommon helpers. GetRecord, GetList and
' the license lookups build SELECT text from dbHelper.GetSelectQuery and run it through
' OpenDataTable, and InsertUpdateRecord passes an edited DataTable back to UpdateDataTable.
' License numbers are compared without regard to case, with single quotes doubled before the value
' is placed in the SQL text. GetUnAuthorisedList first reads the branch record to decide whether
' the pending rows must be limited to the supervisor's department.
Imports Solroza.Banking.CBS.BaseClasses
''' <summary>
''' Data access for BidderMaster. Each method rethrows any failure wrapped by LANVOVEXError with its own
''' name and this module name.
''' </summary>
Public Class dBidderMst : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBidderMst"
    Protected Const TableName As String = "BidderMaster"

    Public Function GetRecord(ByVal mAuto As Integer) As DataTable
        Dim rs As DataTable
        Try
            ' mAuto is an Integer, so it is appended as is; an unknown Auto gives an empty table.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where Auto=" & mAuto
            rs = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName, True))
        End Try
        Return rs
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' No Auto is assigned here, unlike dBillCollection.InsertUpdateRecord, so added rows
            ' must already carry their key, for example from GetAutoNo.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True))
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sSQL As String = "SELECT MAX(Auto) + 1 FROM  BidderMaster"
            Dim rs As DataTable = OpenDataTable(sSQL, TableName, True)
            ' MAX over an empty table yields NULL, so the first key is 1; otherwise a highest Auto
            ' of 41 returns 42.
            If IsDBNull(rs.Rows(0).Item(0)) Then
                Return 1
            Else
                Return rs.Rows(0).Item(0)
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetAutoNo", gModuleName, True))
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim rs As DataTable
            ' Rows with Status 9 are left out, a NULL Status counting as 0, and only rows with
            ' Authorised=1 are listed.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(Status,0)<>9  and Authorised=1"
            rs = OpenDataTable(sSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetList", gModuleName, True))
        End Try
    End Function

    Public Function CheckLicNumber(ByVal mLicNum As String) As Boolean
        Dim mStatus As Boolean = False
        Try
            ' BidderAuto 0 excludes no row, so any existing bidder holding the license counts as a
            ' clash.
            mStatus = CheckLicNumber(mLicNum, 0)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CheckLicNumber", gModuleName, True))
        End Try
        Return mStatus
    End Function

    Public Function CheckLicNumber(ByVal mLicNum As String, ByVal BidderAuto As Integer) As Boolean
        Dim rs As New DataTable
        Try
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(LicenseNumber) = '" & mLicNum.ToUpper.Replace("'", "''") & "'"
            ' When bidder 7 is edited, passing 7 skips its own row, so keeping its own license
            ' number does not report a clash.
            If BidderAuto > 0 Then sSQL = sSQL & " AND Auto <> " & BidderAuto
            rs = OpenDataTable(sSQL, TableName, True)
            ' True means some other row already holds this license number, ignoring case.
            If rs.Rows.Count > 0 Then
                CheckLicNumber = True
            Else
                CheckLicNumber = False
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CheckLicNumber", gModuleName, True))
        End Try
    End Function

#Region "Un-Authorized Functions "
    Public Function GetUnAuthorisedList(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsBidderMaster As DataTable
        Dim sSQL As String = ""
        rsBidderMaster = New DataTable
        Dim iDept As Integer
        Dim sDeptFilter As String = ""
        Dim odBranchMaster As New dBranchMaster
        Dim rsBranchMaster As DataTable
        Try
            ' Row 0 is read without a count check, so a branch row must exist for pBranchId,
            ' including the default 0.
            rsBranchMaster = odBranchMaster.GetRecord(pBranchId, Nothing)
            ' When the branch flag UserDeptWiseAutho is 1, the list is limited to the supervisor
            ' pSpr's department. A supervisor whose userdeptcode is 0 or NULL gets an empty table
            ' rather than every row.
            If Not IsDBNull(rsBranchMaster.Rows(0)("UserDeptWiseAutho")) AndAlso rsBranchMaster.Rows(0)("UserDeptWiseAutho") = 1 Then
                iDept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If iDept > 0 Then
                    sDeptFilter = " and u.userdeptcode=" & iDept & " "
                Else
                    Return New DataTable
                End If
            End If
            ' The LEFT JOIN keeps rows whose Operator has no Users row, with AlphaCode then NULL.
            ' Pending means Authorised is 0 or NULL.
            sSQL = "SELECT a.*, u.AlphaCode " & _
                " FROM  BidderMaster a LEFT OUTER JOIN " & _
                       "Users u ON a.Operator = u.Code " & _
                "WHERE  (" & GetIsNullForSQL() & "(a.Status, 0) <> 9) AND " & _
                   "(a.Authorised = 0 OR " & _
                      " a.Authorised IS NULL)"
            ' The filter tests u.userdeptcode, the operator's department. Rows with no matching
            ' user therefore drop out whenever the filter applies.
            sSQL = sSQL & sDeptFilter
            rsBidderMaster = OpenDataTable(sSQL, TableName, True)
            Return rsBidderMaster
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True))
        End Try

    End Function


#End Region

    Public Function GetRecordByLicNo(ByVal LicNo As String) As DataTable
        Dim rs As DataTable
        Try
            ' Unlike CheckLicNumber, LicNo is trimmed before the case-insensitive match.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(LicenseNumber) = '" & LicNo.Trim.ToUpper.Replace("'", "''") & "'"
            rs = OpenDataTable(sSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecordByLicNo", gModuleName, True))
        End Try
    End Function


End Class
