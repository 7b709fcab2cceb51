' Reads and writes the ChequeBookNotAllowAcMst table through the DataCommon helpers OpenDataTable,
' ExecuteScalar and UpdateDataTable. Rows with Status 9 are treated as deleted and are left out of
' every lookup and list. The Authorised column splits rows into groups: null or 0 are pending
' marks, 2 is a pending unmark, and null or 1 count as authorised. Inserts get their Auto keys
' from GetNextAuto. Every error is wrapped by LANVOVEXError with the method name and rethrown.
Imports System.Data

Public Class dChequeBookNotAllowAcMst
    Inherits DataCommon
    Private Const TableName As String = "ChequeBookNotAllowAcMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookNotAllowAcMst"

    ''' <summary>
    ''' Returns a table with no rows when AutoNo matches nothing or matches a deleted row.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Long) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE (Status is null or Status <> 9) AND Auto=" & AutoNo
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAcNo(ByVal AcNo As Long) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE (Status is null or Status <> 9) AND AcNo=" & AcNo
            GetRecordByAcNo = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Counts only live rows whose Authorised is null or 1. An account whose mark is still pending
    ''' (Authorised 0), or whose unmark is pending (2), therefore returns False.
    ''' </summary>
    Public Function CheckAcNoExist(ByVal AcNo As Long) As Boolean
        Dim lRecCount As Integer = 0
        Try
            lRecCount = ExecuteScalar("select Count(*) from ChequeBookNotAllowAcMst WHERE (Status is null or Status <> 9) AND ( Authorised is null or Authorised = 1) AND AcNo=" & AcNo, True)
            If lRecCount > 0 Then
                CheckAcNoExist = True
            Else
                CheckAcNoExist = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoExist", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Lists pending marks (Authorised null or 0) for one branch. The left join adds the operator's
    ''' AlphaCode, which is null when Opr matches no user.
    ''' </summary>
    Public Function GetListForUnAuthorisedMarkEntries(ByVal BranchCode As Integer) As DataTable
        Try
            Dim sQuery As String = "SELECT a.*,b.AlphaCode FROM ChequeBookNotAllowAcMst a LEFT OUTER JOIN Users b ON a.Opr=b.Code" _
                                    & " WHERE a.BranchCode=" & BranchCode & " AND (a.Status is null or  a.Status <> 9) And (a.Authorised is null or a.Authorised=0) ORDER BY a.AcNo"
            GetListForUnAuthorisedMarkEntries = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnAuthorisedMarkEntries", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same as the mark list, but it picks pending unmarks (Authorised null or 2).
    ''' </summary>
    Public Function GetListForUnAuthorisedUnMarkEntries(ByVal BranchCode As Integer) As DataTable
        Try
            Dim sQuery As String = "SELECT a.*,b.AlphaCode FROM ChequeBookNotAllowAcMst a LEFT OUTER JOIN Users b ON a.Opr=b.Code" _
                                    & " WHERE a.BranchCode=" & BranchCode & " AND (a.Status is null or a.Status <> 9) And ( a.Authorised is null or a.Authorised=2) ORDER BY a.AcNo"
            GetListForUnAuthorisedUnMarkEntries = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnAuthorisedUnMarkEntries", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns both pending groups together, meaning every live row whose Authorised is not 1. It
    ''' adds a MarkStatus column that reads 'UnMark' for 2 and 'Mark' otherwise, so Authorised 0 or
    ''' null shows as 'Mark'.
    ''' </summary>
    Public Function GetListForUnAuthorisedEntries(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sQuery As String = ""
        Dim dtBrn As New DataTable
        Dim objBrn As dBranchMaster = New dBranchMaster
        Dim lUserDeptCode As Integer
        Dim strUserDeptCondition As String = ""
        Try
            ' The branch row must exist, because Rows(0) on an empty result throws and the
            ' error is rethrown through LANVOVEXError.
            dtBrn = objBrn.GetRecord(pBranchCode, Nothing)
            ' When the branch has UserDeptWiseAutho set to 1, only entries whose operator is in
            ' pSpr's department are listed. If pSpr has a null or 0 department code, an empty
            ' column-less table is returned and no query is run.
            If Not IsDBNull(dtBrn.Rows(0).Item("UserDeptWiseAutho")) Then
                If dtBrn.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    lUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)

                    If lUserDeptCode > 0 Then
                        strUserDeptCondition = " and u.userdeptcode=" & lUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If

                End If
            End If
            ' The Oracle and non-Oracle queries differ only in nvl versus ISNULL and in alias
            ' syntax. Both produce the same MarkStatus column.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT a.*,U.AlphaCode,Case nvl(a.Authorised,0) WHEN 2 THEN 'UnMark' ELSE 'Mark' END MarkStatus" _
                & " FROM ChequeBookNotAllowAcMst a LEFT OUTER JOIN Users u ON a.Opr=U.Code" _
                & " WHERE a.BranchCode=" & pBranchCode & " AND ( a.Status is null or a.Status <> 9) And ( a.Authorised is null or a.Authorised <> 1) " & strUserDeptCondition & " ORDER BY a.AcNo"
            Else
                sQuery = "SELECT a.*,U.AlphaCode,MarkStatus=Case ISNULL(a.Authorised,0) WHEN 2 THEN 'UnMark' ELSE 'Mark' END" _
            & " FROM ChequeBookNotAllowAcMst a LEFT OUTER JOIN Users u ON a.Opr=U.Code" _
            & " WHERE a.BranchCode=" & pBranchCode & " AND (a.Status is null or a.Status <> 9) And ( a.Authorised is null or a.Authorised <> 1) " & strUserDeptCondition & " ORDER BY a.AcNo"
            End If


            GetListForUnAuthorisedEntries = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnAuthorisedEntries", gModuleName, True)
        Finally
            ' Runs on success and on error, so the branch table is cleared either way.
            If Not dtBrn Is Nothing Then
                dtBrn.Clear()
                dtBrn = Nothing

            End If
            objBrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only Added rows get a key. The first one reads GetNextAuto once, and the rest count up
    ''' locally. For example, with MAX(Auto) at 40 and three new rows, they get 41, 42 and 43.
    ''' Modified rows keep their Auto. UpdateDataTable then saves every pending change.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lAuto As Long
        Try
            Dim drRow As DataRow
            For Each drRow In dt.Rows
                If drRow.RowState = DataRowState.Added Then
                    If lAuto = 0 Then
                        lAuto = GetNextAuto()
                    Else
                        lAuto = lAuto + 1
                    End If
                    drRow("Auto") = lAuto
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Private Function GetNextAuto() As Long
        Try
            ' MAX covers deleted rows too, so a number is not reused after a soft delete. An empty
            ' table gives 1.
            GetNextAuto = ExecuteScalar("SELECT " & GetIsNullForSQL() & "(MAX(Auto),0) + 1 FROM ChequeBookNotAllowAcMst ", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Lists only authorised rows (Authorised null or 1), ordered by AcNo. A BranchCode of 0 or
    ''' below drops the branch filter and returns all branches.
    ''' </summary>
    Public Function GetList(ByVal BranchCode As Integer) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE (Status is null or Status <> 9) And (Authorised is null or Authorised=1) "
            If BranchCode > 0 Then
                sQuery &= " AND BranchCode=" & BranchCode
            End If
            sQuery &= " ORDER BY AcNo"
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally

        End Try
    End Function
End Class
