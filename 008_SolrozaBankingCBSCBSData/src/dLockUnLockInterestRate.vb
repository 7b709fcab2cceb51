' Reads and saves per-account interest-rate lock and unlock records in LockUnLockInterestRate.
' Each row is numbered by Auto, and "latest" in every account lookup means the row with the
' highest Auto. The lookups branch twice: on the lockUnLock flag, where 1 means the lock side and
' any other value the unlock side, and on the database type, since Oracle and the other database
' need different forms of a first-row query. InsertUpdateRecord numbers new rows before
' UpdateDataTable writes them. Every failure is rethrown through LANVOVEXError with the method and
' module name.
Imports Solroza.Banking.CBS.Enums

Public Class dLockUnLockInterestRate
    Inherits DataCommon
    Private Const TableName As String = "LockUnLockInterestRate"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockUnLockInterestRate"
    ''' <summary>
    ''' Builds on GetSelectQuery for the table and filters by Auto, so at most the row with that
    ''' number comes back.
    ''' </summary>
    Public Overloads Function GetRecordByAuto(ByVal pAutoNo As Int32) As DataTable
        Try
            Dim sSelQry As String
            sSelQry = GetSelectQuery(TableName) & " where Auto= " & pAutoNo

            GetRecordByAuto = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Numbers only rows in the Added state with consecutive Auto values. Modified or deleted rows
    ''' keep their Auto. Then the whole table, including those other rows, goes to UpdateDataTable.
    ''' For example, if GetNextAutoNo gives 50, three new rows get 50, 51 and 52.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim MaxAuto As Integer
        Dim dr As DataRow
        Try
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next number is fetched only when the first added row is met, so a save
                    ' with no new rows makes no extra database call.
                    If MaxAuto = 0 Then MaxAuto = GetNextAutoNo(TableName)
                    dr("Auto") = MaxAuto
                    MaxAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' With lockUnLock = 1 this returns the newest row whose status is not 9, treating a null
    ''' status as 0. Otherwise it returns the newest row with status 0 that has Authorised = 1,
    ''' again with nulls read as 0. In both cases at most one row comes back.
    ''' </summary>
    Public Overloads Function GetRecordByAcNo(ByVal pAcNo As Long, ByVal lockUnLock As Int16) As DataTable
        Try
            Dim sSelQry As String
            If lockUnLock = 1 Then
                ' Oracle assigns rownum before ORDER BY takes effect, so the sort runs in a
                ' subquery and the outer query keeps the first row. The other branch does the same
                ' with TOP 1.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSelQry = "Select * From (Select " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and NVL(status,0)<>9 order by auto desc) where rownum <= 1"
                Else
                    sSelQry = "Select top 1 " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and IsNull(status,0)<>9 order by auto desc"
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSelQry = "Select * From (Select " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and NVL(status,0)=0 and NVL(Authorised,0)=1 order by auto desc) where rownum <= 1"
                Else
                    sSelQry = "Select top 1 " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and IsNull(status,0)=0 and isnull(Authorised,0)=1 order by auto desc"
                End If
            End If


            GetRecordByAcNo = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the account's newest row by Auto whatever its status or authorisation.
    ''' </summary>
    Public Overloads Function GetRecordByAcNo(ByVal pAcNo As Long) As DataTable
        Try
            Dim sSelQry As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSelQry = "Select * From (Select " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " order by auto desc) where rownum <= 1"
            Else
                sSelQry = "Select top 1 " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " order by auto desc"
            End If
            GetRecordByAcNo = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The database branches differ here. For locks, SQL Server needs status 0 while Oracle only
    ''' excludes 9. For unlocks, both take status 2 unauthorised.
    ''' </summary>
    Public Overloads Function GetRecordByAcNoForAutho(ByVal pAcNo As Long, ByVal lockUnLock As Int16) As DataTable
        ' Both branches return at most one row, the pending record with the highest Auto for the
        ' account.
        Try
            Dim sSelQry As String
            If lockUnLock = 1 Then
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSelQry = "Select * From (Select " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and NVL(status,0)<>9 and NVL(Authorised,0)=0 order by auto desc) where rownum <= 1"
                Else
                    sSelQry = "Select top 1 " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and IsNull(status,0)=0 and isnull(Authorised,0)=0 order by auto desc"
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSelQry = "Select * From (Select " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and NVL(status,0)=2 and NVL(Authorised,0)=0 order by auto desc) where rownum <= 1"
                Else
                    'Here we are checking the status is 2 and authroised is 0 this is because,otherwise the data is not comming
                    sSelQry = "Select top 1 " & GetFieldNames(TableName) & " From LockUnLockInterestRate where AcNo= " & pAcNo & " and IsNull(status,0)=2 and isnull(Authorised,0)=0 order by auto desc"
                End If
            End If


            GetRecordByAcNoForAutho = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNoForAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists all pending rows, with Authorised null or 0. The lock side takes status 0 and returns
    ''' LockDate and LockOperator. The unlock side takes status 2 and returns UnLockDate and
    ''' UnLockOperator. GetIsNullForSQL() supplies the function name that wraps each column.
    ''' </summary>
    Public Overloads Function GetListForAuthorisation(ByVal pBranchCode As Int32, ByVal lockUnLock As Int16) As DataTable
        Dim sSelQry As String
        Try
            If lockUnLock = 1 Then
                sSelQry = "select Auto,AcNo,Remarks,LockDate,LockOperator from lockunlockinterestrate where " & GetIsNullForSQL() & "(Status,0)=0 and " & GetIsNullForSQL() & "(Authorised,0)=0"
            Else
                sSelQry = "select Auto,AcNo,Remarks,unLockDate,UnLockOperator from lockunlockinterestrate where " & GetIsNullForSQL() & "(Status,0)=2 and " & GetIsNullForSQL() & "(Authorised,0)=0"
            End If
            ' An empty table name is passed because this is a read-only projection rather than the
            ' full table layout.
            GetListForAuthorisation = OpenDataTable(sSelQry, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function
End Class
