''' <summary>
''' Reads and writes ExternalFileDtl rows, identified by branch, ExtFileHdrAuto and SrNo, and drives
''' their approval along with the matching ExternalFileHdr row. New detail rows are numbered from
''' the current maximum SrNo before the table is saved. Authorising and rejecting set Authorised,
''' Status and Supervisor on the detail rows and then on the header. Each of these updates skips
''' rows whose Operator equals the supervisor code, so a supervisor cannot approve their own
''' entries. Every failure is wrapped by LANVOVEXError and rethrown.
''' </summary>
Public Class dExternalFileDtl
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dExternalFileDtl"
    Protected Const TableName As String = "ExternalFileDtl"

    ''' <summary>
    ''' A non-blank sQuery replaces the built query completely, so the key parameters are then
    ''' ignored. dt is passed on to OpenDataTable together with the query.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pExtFileHdrAuto As Integer, ByVal pSrNo As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim stSql As String
        Try
            If sQuery.Trim = "" Then
                stSql = dbHelper.GetSelectQuery(TableName) & " where branchcode=" & pBranchCode & " and ExtFileHdrAuto=" & pExtFileHdrAuto & " and srno=" & pSrNo
            Else
                stSql = sQuery
            End If
            Return OpenDataTable(stSql, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim nxtSrNo As Integer
        Try

            ' The BranchCode and ExtFileHdrAuto of the first row are used to number every row, so
            ' the table must hold at least one row and all its rows should share that header. For
            ' example, with a current maximum SrNo of 5 and three added rows, the added rows get
            ' 6, 7 and 8, while modified rows keep their numbers.
            nxtSrNo = getNextExtFileSrNo(CInt(dt.Rows(0)("BranchCode")), CInt(dt.Rows(0)("ExtFileHdrAuto")))
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("SrNo") = nxtSrNo
                    nxtSrNo = nxtSrNo + 1
                End If
            Next
            Return Me.UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Private Function getNextExtFileSrNo(ByVal pBranchCode As Integer, ByVal pHdrAuto As Integer) As Integer
        Dim dt As DataTable = New DataTable

        Try

            ' max(SrNo)+1 comes back as NULL when no detail row exists for the header; the IIf
            ' below turns that into 1.
            dt = OpenDataTable("select max(SrNo)+ 1 as NewValue from ExternalFileDtl where branchcode=" & pBranchCode & " and extfilehdrauto=" & pHdrAuto, dt, TableName, True)
            getNextExtFileSrNo = CInt(IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0)))
            dt = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextExtFileSrNo", gModuleName, True)
        End Try
    End Function

    Public Function GetRSUnAutho(ByVal pExtFileHdrAuto As Integer, ByVal pBranchCode As Integer) As DataTable
        Dim stSql As String
        Try
            ' This selects rows that are not yet authorised and not at status 9, treating null as
            ' 0 through the null-replacing function that GetIsNullForSQL names for the current
            ' database.
            stSql = dbHelper.GetSelectQuery(TableName) & " where BranchCode=" & pBranchCode & " And ExtFileHdrAuto=" & pExtFileHdrAuto & " And " _
                & GetIsNullForSQL() & "(Authorised,0) <> 1 And " & GetIsNullForSQL() & "(Status,0) <> 9 "
            Return OpenDataTable(stSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAutho", gModuleName, True)
        End Try

    End Function

    Public Function UpdateUnAutho(ByVal pSpr As Short, ByVal pHdrAuto As Integer, ByVal pBranchCode As Integer) As Boolean
        Dim sqlQuery As String
        Try
            ' The detail rows are updated first and the header second, each under the same filter
            ' that the operator differs from pSpr.
            sqlQuery = "Update ExternalFileDtl Set Authorised=1, Status = 1, " _
                & "Supervisor = " & pSpr _
                & " Where ExtFileHdrAuto = " & pHdrAuto & " And " _
                & GetIsNullForSQL() & "(Operator,0) <> " & pSpr _
                & " And BranchCode = " & pBranchCode
            ExecuteQuery(sqlQuery, True, 180)

            sqlQuery = "Update ExternalFileHdr Set Authorised=1, Status = 1, " _
                & "Supervisor = " & pSpr _
                & " Where Auto = " & pHdrAuto & " And " _
                & GetIsNullForSQL() & "(Operator,0) <> " & pSpr _
                & " And BranchCode = " & pBranchCode
            ExecuteQuery(sqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAutho", gModuleName, True)
        End Try

    End Function

    Public Function RejectRecords(ByVal pSpr As Short, ByVal pHdrAuto As Integer, ByVal pBranchCode As Short) As Boolean
        Dim stSql As String
        Try
            ' Status 9 with Authorised 0 marks the rows as rejected, which also removes them from
            ' GetRSUnAutho's results.
            stSql = "Update ExternalFileDtl Set Authorised=0, Status = 9, " _
                & "Supervisor = " & pSpr _
                & " Where ExtFileHdrAuto = " & pHdrAuto & " And " _
                & GetIsNullForSQL() & "(Operator,0) <> " & pSpr _
                & " And BranchCode = " & pBranchCode
            ExecuteQuery(stSql, True, 180)

            stSql = "Update ExternalFileHdr Set Authorised=0, Status = 9, " _
                & "Supervisor = " & pSpr _
                & " Where Auto = " & pHdrAuto & " And " _
                & GetIsNullForSQL() & "(Operator,0) <> " & pSpr _
                & " And BranchCode = " & pBranchCode
            ExecuteQuery(stSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecords", gModuleName, True)
        End Try
    End Function

    Public Function MarkAuthorise(ByVal pSpr As Short, ByVal pSrNo As Integer, ByVal pHdrAuto As Integer, ByVal pBranchCode As Integer, ByVal pTDBatchNumber As Integer, ByVal blnDetailOnly As Boolean) As Boolean
        Dim stSql As String
        Try

            ' Only the single detail row with SrNo pSrNo is authorised and stamped with
            ' pTDBatchNumber.
            stSql = "Update ExternalFileDtl Set Authorised=1, Status = 1, " _
                & "Supervisor = " & pSpr & ", TDBatchNumber = " & pTDBatchNumber _
                & " Where ExtFileHdrAuto = " & pHdrAuto & " And " _
                & GetIsNullForSQL() & "(Operator,0) <> " & pSpr _
                & " And BranchCode = " & pBranchCode & " and SrNo = " & pSrNo
            ExecuteQuery(stSql, True, 180)

            ' Passing True for blnDetailOnly leaves the header untouched, so rows can be
            ' authorised one at a time before the header is finally marked.
            If Not blnDetailOnly Then
                stSql = "Update ExternalFileHdr Set Authorised=1, Status = 1, " _
                    & "Supervisor = " & pSpr & ", TDBatchNumber = " & pTDBatchNumber _
                    & " Where Auto = " & pHdrAuto & " And " _
                    & GetIsNullForSQL() & "(Operator,0) <> " & pSpr _
                    & " And BranchCode = " & pBranchCode
                ExecuteQuery(stSql, True, 180)
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAuthorise", gModuleName, True)
        End Try

    End Function
End Class
