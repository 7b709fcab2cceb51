''' <summary>
''' Reads and writes the JointNames rows that link customers to an account, and through
''' depositnumber to a deposit within it. Reads build SQL text and pass it to the inherited
''' OpenDataTable, while deletes and the name update go through ExecuteQuery. InsertUpdateRecord
''' numbers new rows per branch with GetNextJointAuto before UpdateDataTable saves them, and
''' DeleteRecord and GetRecord address a row by that branch and Auto pair. Most lists leave out rows
''' whose Status is 9, and several sort by Auto, which follows the order rows were numbered. Every
''' failure is passed to LANVOVEXError with the method name, and the result is thrown.
''' </summary>
Public Class dJointNames
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dJointNames"
    Protected Const TableName As String = "JointNames"

    ' Gets recordset for a given Auto
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                ' Without sQuery the row is picked by branch and Auto together, because Auto
                ' values are counted per branch in GetNextJointAuto. A supplied sQuery is run
                ' exactly as given, and both numbers are then ignored.
                sSQL = GetSelectQuery(TableName) & " where branchcode=" & pBranchCode & " and auto = " & RecordNumber
            Else
                sSQL = CStr(sQuery)
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ' Update/Insert record into Table 'JointNames'
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lngAuto As Long
            Dim dr As DataRow
            ' Only the first row's BranchCode sets the numbering, so every added row is taken to
            ' belong to that branch, and the table needs at least one row. When that first row is
            ' deleted, its current values can't be read, so its Original version is used instead.
            lngAuto = GetNextJointAuto(rs.Rows(0)("BranchCode", If(rs.Rows(0).RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Default)))
            For Each dr In rs.Rows
                ' Added rows get consecutive numbers, while modified and deleted rows keep their
                ' Auto. Example: if the next value is 42 and there are three added rows, they get
                ' 42, 43 and 44.
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lngAuto
                    lngAuto = lngAuto + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ' Gets Recordset with fields name,auto,BranchCode,acno,BirthDate,CustNo,status,DepositNumber from JointNames table
    Public Function GetList(ByVal AcNo As Double, ByVal SerialNumber As Short) As DataTable
        Try
            Dim rs As DataTable
            Dim strSQL As String
            ' Rows with Status 9 are left out of the result.
            strSQL = "SELECT Name,Auto, BranchCode, Acno , BirthDate, CustNo,Status,DepositNumber FROM JointNames where " & GetIsNullForSQL() & "(Status,0) <> 9 and acno = " & AcNo & ""
            ' SerialNumber 0 or below drops the deposit filter, which gives the joint holders of
            ' every deposit on the account.
            If SerialNumber > 0 Then strSQL = strSQL & " and depositnumber=" & SerialNumber
            strSQL = strSQL & " order by auto"
            rs = OpenDataTable(strSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ' Get Valid Joint Names
    Public Function GetValidJointList(ByVal pAcno As Double, ByVal pDepNo As Short) As DataTable
        Try
            Dim strQuery As String
            Dim rs As DataTable
            ' Names come from the customer master, not from JointNames.Name. A joint row is kept
            ' only if its customer has authorised 0 or null and a status other than 9 (or null),
            ' and the joint row's own status is not 9.
            strQuery = "select j.custno,c.name from JointNames j,customer c where j.Acno = " & pAcno & " and j.custno = c.Code and (c.authorised=0 or c.authorised is null) and (" _
                        & GetIsNullForSQL() & "(c.status,0)<>9 or c.status is null) and " & GetIsNullForSQL() & "(j.status,0)<>9"
            ' As in GetList, pDepNo 0 or below covers every deposit of the account.
            If pDepNo > 0 Then strQuery = strQuery & " and j.depositnumber=" & pDepNo
            strQuery = strQuery & " order by j.Auto"
            rs = OpenDataTable(strQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidJointList", gModuleName, True)
        End Try
    End Function
    ' Delete the Joint Names from JointNames Table
    Public Function RemoveContents(ByRef AcnoID As Double, ByVal SerialNumber As Short) As Boolean
        Try
            Dim strSQL As String
            ' Deletes rows of any status for the account and deposit. Unlike the list methods,
            ' SerialNumber 0 is not a wildcard here: it removes only the rows whose depositnumber
            ' is 0.
            strSQL = "delete from JointNames where acno = " & AcnoID & " and depositnumber = " & CInt(SerialNumber)
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Removes one row by the branch and Auto pair that InsertUpdateRecord assigns. It returns True
    ''' or throws, and never returns False.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try
            Dim strSQL As String
            strSQL = "delete from JointNames where branchcode=" & pBranchCode & " and auto=" & lgAuto
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListOfAcByCustNo(ByVal lngCustID As Integer) As DataTable
        Try
            Dim strSQL As String
            ' Neither table is filtered by status, so joint rows with Status 9 still list their
            ' account. A customer with two joint rows on one account, for example under two
            ' deposit numbers, gets that account back twice.
            strSQL = "select a.acno,a.name,a.status,a.openingdate from accounts a,JointNames j where j.custno = " & lngCustID & " and j.Acno = a.acno"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAcByCustNo", gModuleName, True)
        End Try
    End Function
    ' Get the list of joint names for cheque book printing
    Public Function GetListForChqBkPrint(ByVal dblAcNo As Double) As DataTable
        Try
            Dim strQuery As String
            Dim rs As DataTable
            ' Returns names only, in Auto order, across all deposits of the account.
            strQuery = " Select Name from JointNames Where Acno=" & dblAcNo & " and " & GetIsNullForSQL() & "(Status,0) <> 9 Order by Auto"
            rs = OpenDataTable(strQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChqBkPrint", gModuleName, True)
        End Try
    End Function

    Public Function GetNextJointAuto(ByVal BranchID As Integer) As Integer
        Try
            Dim rs As DataTable
            ' max(AUTO) is taken within one branch. A branch with no rows gives null, which
            ' becomes 1. Example: if the highest Auto in the branch is 41, the method returns 42.
            Dim StrQuery As String = "select max(AUTO)+ 1 as NewValue from JointNames where BranchCode = " & BranchID
            rs = OpenDataTable(StrQuery, TableName, True)
            If rs.Rows.Count > 0 Then
                Return IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0))
            Else
                rs = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextJointAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetValidJointDetails(ByVal pAcno As Double, ByVal pDepNo As Short) As DataTable
        Try
            Dim strQuery As String
            Dim rs As DataTable
            strQuery = "select j.custno,c.name, C.ResAddress1, C.ResAddress2, C.ResAddress3, C.ResCity, C.ResPin  from JointNames j,customer c where j.Acno = " & pAcno & " and j.custno = c.Code and (c.authorised=0 or c.authorised is null) and (" _
                        & GetIsNullForSQL() & "(c.status,0)<>9 or c.status is null) and " & GetIsNullForSQL() & "(j.status,0)<>9"
            If pDepNo > 0 Then strQuery = strQuery & " and j.depositnumber=" & pDepNo
            strQuery = strQuery & " order by j.auto"
            rs = OpenDataTable(strQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidJointDetails", gModuleName, True)
        End Try
    End Function

    Public Function GetListName(ByVal AcNo As Double) As DataTable
        Try
            Dim rs As DataTable
            Dim strSQL As String
            ' Uses the same columns and Status filter as GetList, but covers all deposits and has
            ' no ORDER BY, so the row order is whatever the database returns.
            strSQL = "SELECT Auto, BranchCode, Acno, Name, BirthDate,CustNo,Status,DepositNumber FROM JointNames where " & GetIsNullForSQL() & "(Status,0) <> 9 and acno = " & AcNo & " "
            rs = OpenDataTable(strSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListName", gModuleName, True)
        End Try
    End Function
    Public Function GetListForPartyStatement(ByVal pFromAc As Double, ByVal pToAc As Double, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mIsByFreq As Boolean = False) As DataTable
        Try
            Dim rs As DataTable
            Dim strSql As String
            strSql = "select AcNo,Name,CustNo  "
            ' With mShowSecondDate, the birth date is replaced by the RegionDate whose EnglishDate
            ' matches it. The column keeps the name BirthDate, so callers read the same column
            ' either way. When no date matches, the value is null.
            If mShowSecondDate = True Then
                strSql = strSql & " , (Select RegionDate from RegionDateMst where Englishdate = BirthDate) as BirthDate "
            Else
                strSql = strSql & " , BirthDate "
            End If
            ' Both ends of the account range are included: a range of 100 to 200 takes accounts
            ' 100 and 200.
            strSql = strSql & " from JointNames where Acno between " & pFromAc & " and " & pToAc & " and " & GetIsNullForSQL() & "(status,0)<>9"
            If mIsByFreq = True Then
                ' mIsByFreq keeps only accounts that are listed in TodayStmtPrnAcs with status 0
                ' and that have no IOReturn row with a status other than 9.
                strSql = strSql & " and acno in (select acno from TodayStmtPrnAcs where status = 0)  and acno not in(select Acno from IOReturn where status <> 9) "
            End If
            rs = OpenDataTable(strSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPartyStatement", gModuleName, True)
        End Try
    End Function
    Public Function GetListForPartyStatementCustomerCodeWise(ByVal pFCustcode As Double, ByVal pToCustCode As Double, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim rs As DataTable
            Dim strSql As String
            strSql = "select AcNo,Name,CustNo  "
            If mShowSecondDate = True Then
                strSql = strSql & " , (Select RegionDate from RegionDateMst where Englishdate = BirthDate) as BirthDate "
            Else
                strSql = strSql & " , BirthDate "
            End If
            ' Works like GetListForPartyStatement, but the inclusive range is on CustNo and there
            ' is no mIsByFreq filter.
            strSql = strSql & " from JointNames where CustNo between " & pFCustcode & " and " & pToCustCode & " and " & GetIsNullForSQL() & "(status,0)<>9"
            rs = OpenDataTable(strSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPartyStatement", gModuleName, True)
        End Try
    End Function
    Public Function UpdateJointNames(ByVal lngCstId As Integer, ByVal sName As String) As Boolean
        Try

            ' Renames the customer on every joint row of every account. Single quotes are doubled
            ' so the name stays one SQL literal: a'b is sent as 'a''b'.
            Dim sQuery As String = "Update JointNames Set Name = '" & Replace(sName, "'", "''") & "' Where custno=" & lngCstId
            ExecuteQuery(sQuery, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateJointNames", gModuleName, True)
        End Try
    End Function
    Public Function GetListOfAllFieldsForAccount(ByVal pAcNo As Long) As DataTable
        Try
            Dim rs As DataTable
            Dim strSQL As String
            ' Takes every field named by GetFieldNames and all rows of the account, including
            ' Status 9 rows, in no set order.
            strSQL = "Select " & GetFieldNames(TableName) & " from JointNames where AcNo=" & pAcNo
            rs = OpenDataTable(strSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllFields", gModuleName, True)
        End Try
    End Function
End Class
