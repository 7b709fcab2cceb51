''' <summary>
''' Stores and reads the photo and signature rows attached to power-of-attorney records. Rows with
''' Status 9 count as deleted and are left out of every lookup except GetNextAuto, which takes the
''' maximum Auto over all rows. GetPhotoSignByAcNo returns only authorised rows, while
''' GetUnAuthorisedList lists those still awaiting authorisation in a branch. InsertUpdateRecord
''' gives new rows their Auto key from GetNextAuto before UpdateDataTable saves the table.
''' </summary>
Public Class dPowerOfAttorneyPhotoSign
    Inherits DataCommon
    'Table Name

    Private Const TableName As String = "PowerOfAttorneyPhotoSign"
    'Module Name
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPowerOfAttorneyPhotoSign"

    Public Function GetRecord(ByVal Auto As Integer) As DataTable
        Try
            Dim sqlstr As String = "SELECT " & dbHelper.GetFieldNames(TableName) & _
                                   " FROM PowerOfAttorneyPhotoSign WHERE Auto = " & Auto & " AND " & GetIsNullForSQL & "(Status,0) <> 9 "
            GetRecord = OpenDataTable(sqlstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordByPowerOfAttorneyAuto(ByVal PowerOfAttorneyAuto As Integer, ByVal mBranchCode As Integer) As DataTable
        Try
            Dim sqlstr As String = "SELECT " & dbHelper.GetFieldNames(TableName) & _
                                   " FROM PowerOfAttorneyPhotoSign WHERE PowerOfAttorneyAuto = " & PowerOfAttorneyAuto & " AND " & GetIsNullForSQL & "(Status,0) <> 9 and branchcode = " & mBranchCode
            GetRecordByPowerOfAttorneyAuto = OpenDataTable(sqlstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Try
            Dim NextAuto As Integer
            ' Only Added rows get a key; modified and deleted rows keep theirs. An Integer
            ' compared with Nothing is compared with 0, so the database is asked only once, on the
            ' first Added row, and later rows count up from there. With a current maximum of 41,
            ' three new rows get 42, 43 and 44.
            For Each NewDataRow As DataRow In dt.Rows
                If NewDataRow.RowState = DataRowState.Added Then
                    If NextAuto = Nothing Then
                        NextAuto = GetNextAuto()
                    End If
                    NewDataRow("Auto") = NextAuto
                    NextAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
    Public Function GetNextAuto() As Integer
        Dim dt As New DataTable
        Try
            Dim sqlstr As String = "SELECT Max(Auto)FROM PowerOfAttorneyPhotoSign"
            dt = OpenDataTable(sqlstr, TableName)
            ' An empty table gives a null MAX, so numbering starts at 1.
            If dt.Rows(0).IsNull(0) Then GetNextAuto = 1 : Exit Function
            GetNextAuto = dt.Rows(0).Item(0) + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function

    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim mSql As String = ""
        Dim rsRet As New DataTable
        Dim dbBranchMaster As New dBranchMaster
        Dim mSqlN As String = ""
        Try
            rsRet = dbBranchMaster.GetRecord(pBranchCode)
            ' When the branch's UserDeptWiseAutho flag is 1, the list is narrowed to rows entered
            ' by users in the same department as user pSpr. A user with no department, or
            ' department 0, gets an empty DataTable with no columns. The branch record must exist,
            ' because Rows(0) is read without a check.
            If Not IsDBNull(rsRet.Rows(0).Item("UserDeptWiseAutho")) Then
                If rsRet.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    Dim mUserDeptCode As Integer = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                    If mUserDeptCode > 0 Then
                        mSqlN = " and u.userdeptcode=" & mUserDeptCode & " "
                    Else
                        GetUnAuthorisedList = New DataTable
                        Exit Function
                    End If
                End If
            End If
            ' The Users join is outer, so rows whose Opr matches no user still appear unless the
            ' department filter is appended. The PowerOfAttorney join ties each row to its parent
            ' on Auto and BranchCode.
            mSql = " SELECT a.*,u.AlphaCode,c.AcNo,c.Name " & _
                   " FROM PowerOfAttorneyPhotoSign a " & _
                   " LEFT OUTER JOIN Users U ON a.Opr=u.Code,PowerOfAttorney c " & _
                   " WHERE a.PowerOfAttorneyAuto=c.Auto AND a.BranchCode=c.BranchCode AND " & GetIsNullForSQL() & "(a.Authorised,0) <> 1 AND " & _
                   GetIsNullForSQL() & "(a.Status,0) <> 9 AND " & _
                   "c.BranchCode=" & pBranchCode
            mSql = mSql & mSqlN
            GetUnAuthorisedList = OpenDataTable(mSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetPhotoSignByAcNo(ByVal pAcNo As Long, ByVal pWDate As Date, Optional ByVal pLimit As Double = 0) As DataTable
        Try
            Dim sqlstr As String = "SELECT a.Name,b.Sign,b.Photo" & _
                                   " FROM PowerOfAttorney a,PowerOfAttorneyPhotoSign b" & _
                                   " WHERE a.AcNo=" & pAcNo & " AND a.Auto=b.PowerOfAttorneyAuto AND " & GetIsNullForSQL() & "(b.Status,0) <> 9 AND " & GetIsNullForSQL() & "(b.Authorised,0) = 1 and a.branchcode = b.branchcode "
            ' A Date left at Nothing skips the expiry filter; otherwise only powers of attorney
            ' expiring on or after pWDate are returned. A nonzero pLimit such as 50000 keeps only
            ' those with a limit of 50000 or more.
            If pWDate <> Nothing Then
                If IsDate(pWDate) Then sqlstr = sqlstr & " and a.expirydate >='" & GetDateStringForSQL(pWDate) & "'"
            End If
            If pLimit <> 0 Then sqlstr = sqlstr & " and a.limit >= " & pLimit
            GetPhotoSignByAcNo = OpenDataTable(sqlstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPhotoSignByAcNo", gModuleName)
        End Try
    End Function
End Class
