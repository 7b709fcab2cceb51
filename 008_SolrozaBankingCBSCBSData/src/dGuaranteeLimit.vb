''' <summary>
''' Reads and maintains guarantee limit rows, keyed by account number and limit number.
''' InsertUpdateRecord numbers new rows from GetNextLimitNo before saving them. GetUnAuthorisedList
''' serves authorisation, and UpdateLCLimit moves the used amounts that GetLCAvailableLimit and
''' GetLimitEntryTimeDtl read back. Every method passes a failure to LANVOVEXError with its own name
''' and gModuleName and throws the result, so callers get the wrapped error.
''' </summary>
Public Class dGuaranteeLimit
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuaranteeLimit"

    ' Table related Constants
    Protected Const TableName As String = "GuaranteeLimit"
    Public Function GetRecord(ByVal pAcno As Long, ByVal pLimitNo As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSql As String
            ' A non-blank sQuery is run as given, and pAcno and pLimitNo are then ignored; dt is
            ' passed on to OpenDataTable either way.
            If sQuery.Trim = "" Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where Acno = " & pAcno & " and LimitNo = " & pLimitNo
            Else
                sSql = sQuery
            End If
            GetRecord = OpenDataTable(sSql, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The starting number comes only from the first row's AcNo, so the table needs at
            ' least one row. If the highest stored LimitNo for that account is 3, the first Added
            ' row gets 4 and the next gets 5. Modified and Deleted rows keep their numbers.
            Dim nLimitNo As Integer : nLimitNo = GetNextLimitNo(dt.Rows(0)("AcNo"))
            Dim oRow As DataRow
            For Each oRow In dt.Rows
                If oRow.RowState = DataRowState.Added Then
                    oRow!LimitNo = nLimitNo
                    nLimitNo = nLimitNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Private Function GetNextLimitNo(ByVal pAcno As Long) As Short
        Dim dt As New DataTable
        Try
            dt = OpenDataTable("Select max(LimitNo) from GuaranteeLimit where Acno = " & pAcno)
            ' MAX over no matching rows yields a single NULL row, so an account with no limits
            ' starts at 1.
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then
                GetNextLimitNo = 1
                Exit Function
            End If
            GetNextLimitNo = CInt(dt.Rows(0)(0)) + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextLimitNo", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sSql As String : sSql = ""
        Dim oBMData As New DataTable
        Dim DataRows As Integer
        Dim AuthWhere As String = ""
        Dim dt As DataTable
        Dim Dba As New dBranchMaster
        Try
            oBMData = Dba.GetRecord(pBranchCode)
            ' Only a branch whose UserDeptWiseAutho is 1 limits the list to pSpr's department; a
            ' null or any other value lists every department.
            If IsDBNull(oBMData.Rows(0)("UserDeptWiseAutho")) = False AndAlso oBMData.Rows(0)("UserDeptWiseAutho") = 1 Then

                DataRows = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                ' A user without a department (a null is read as 0) gets an empty table with no
                ' columns instead of the list.
                If DataRows > 0 Then
                    AuthWhere = " and u.userdeptcode=" & DataRows & " "
                Else
                    dt = New DataTable
                    Return dt
                End If
            End If
            sSql = "select a.BranchCode, a.AcNo, a.LimitNo, a.Favouring, a.Limit,u.AlphaCode as operator"
            sSql &= " From Accounts Ac, GuaranteeLimit a"
            sSql &= " left outer join Users u on a.Operator = u.Code"
            ' Lists limits that are unauthorised (a null counts as 0) on accounts that are also
            ' unauthorised. The left join keeps rows whose operator has no Users entry.
            sSql &= " Where a.acno=ac.acno and ac.authorised=0 and " & GetIsNullForSQL() & "(a.Authorised, 0) = 0  " _
                        & " And a.BranchCode = " & pBranchCode
            sSql += AuthWhere
            GetUnAuthorisedList = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    Public Function GetLimitEntryTimeDtl(ByVal pAcno As Double) As DataTable
        Try
            Dim sSql As String
            ' Only authorised limits count. With limits of 1000 and 500 and 200 used, NoOfLimit is
            ' 2, TotalAvailLimit is 1500 and AvailLimit is 1300. With no authorised rows, the
            ' count is 0 and both sums fall back to 0.
            sSql = " SELECT Count(*) AS NoOfLimit," & GetIsNullForSQL() & "(Sum(Limit),0) AS TotalAvailLimit," _
                    & GetIsNullForSQL() & "(Sum(Limit) - " & GetIsNullForSQL() & "(Sum(UsedLimit),0),0) AS AvailLimit" _
                    & " FROM GuaranteeLimit WHERE acno=" & pAcno & " AND Authorised=1 "

            GetLimitEntryTimeDtl = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitEntryTimeDtl", gModuleName)
        End Try
    End Function

    Public Function GetLCAvailableLimit(ByVal GuaranteeAcNo As Long, ByVal Limitno As Integer) As Decimal
        Try
            ' Nulls count as 0, so an LC limit of 1000 with 400 used returns 600.
            Return ExecuteScalar("select " & GetIsNullForSQL() & "(LcLimitAmt,0)-" & GetIsNullForSQL() & "(LcUsedLimitAmt,0) from guaranteelimit  where AcNo = " _
                                & GuaranteeAcNo & " and LimitNo =" & Limitno, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLCAvailableLimit", gModuleName)
        End Try
    End Function

    Public Function UpdateLCLimit(ByVal GuaranteeAcNo As Long, ByVal Limitno As Integer, ByVal Amount As Decimal) As Boolean
        Try
            ' Amount is added in parentheses to both UsedLimit and LcUsedLimitAmt, so a negative
            ' amount releases usage. The results of GetLCAvailableLimit and of AvailLimit in
            ' GetLimitEntryTimeDtl both drop by Amount.
            Return ExecuteQuery("Update guaranteelimit set UsedLimit = " & GetIsNullForSQL() & _
                                "(UsedLimit,0) + (" & Amount & "), LcUsedLimitAmt = " & GetIsNullForSQL() & _
                                "(LcUsedLimitAmt,0) + (" & Amount & ") where AcNo = " & GuaranteeAcNo & " and LimitNo =" & Limitno, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLCLimit", gModuleName)
        End Try
    End Function

End Class
