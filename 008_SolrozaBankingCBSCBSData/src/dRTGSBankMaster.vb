' Reads and maintains the RTGS bank and branch master table through the data-access helpers
' inherited from DataCommon. Lookups build SQL text with single quotes doubled and values
' uppercased, then compare them with UPPER() of the column, so searches ignore case. Saving hands
' the caller's DataTable to UpdateDataTable. Loading a new master takes two steps.
' BulkInsertRTGSMaster bulk-loads rows into a named table, and BulkInsertRTGSMasterFinal then
' reads rtgsbankmasterMain, so that table must already hold the new rows. Every error is wrapped
' by basGen.LANVOVEXError with the method and module names and rethrown.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dRTGSBankMaster
    Inherits DataCommon
    Private Const TableName As String = "RTGSBankMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRTGSBankMaster"

    Public Function GetRecord(ByVal BankCode As String, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' A blank or whitespace-only sQuery builds an exact, case-insensitive match on
            ' BankCode. For example, "ab'c" becomes WHERE UPPER(BankCode) = 'AB''C'. Any other
            ' sQuery is run as given, and BankCode is ignored.
            If sQuery.Trim = "" Then sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & _
                                            " FROM RTGSBankMaster WHERE UPPER(BankCode) = '" & _
                                            BankCode.Replace("'", "''").ToUpper & "'"
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal intListOpt As myListOptions) As DataTable
        Try
            Dim sQuery As String
            Dim sFields As String
            ' TypeCodeOnly selects just BankCode, TypeCodeName selects code and name, and any
            ' other option selects every column.
            If intListOpt = myListOptions.TypeCodeOnly Then
                sFields = "BankCode"
            ElseIf intListOpt = myListOptions.TypeCodeName Then
                sFields = "BankCode,BankName"
            Else
                sFields = "*"
            End If
            sQuery = "SELECT " & sFields & " FROM RTGSBankMaster"
            ' Only TypeCodeName sorts by BankName. Every other option sorts by BankCode.
            If intListOpt = myListOptions.TypeCodeName Then sQuery = sQuery & " Order By BankName" Else sQuery = sQuery & " Order By BankCode"
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordBankBrName(ByVal pBankName As String, ByVal pBrName As String) As DataTable
        Dim sQuery As String
        ' Concatenating with "" turns a Nothing argument into an empty string, so Trim cannot fail
        ' on it.
        Dim sBankName As String = String.Concat(pBankName, "").Trim
        Dim sBrName As String = String.Concat(pBrName, "").Trim
        sQuery = String.Empty
        Try
            ' When both filters are blank the method returns Nothing, not an empty table, so
            ' callers must test for Nothing.
            If sBankName.Length = 0 And sBrName.Length = 0 Then
                Return Nothing
            End If
            sQuery = dbHelper.GetSelectQuery(TableName)
            If sBankName.Length > 0 Or sBrName.Length > 0 Then
                sQuery &= " Where "
            End If
            ' Each filter that was given becomes a contains match, and the two are joined with
            ' AND. For example, "abc" and "main" give UPPER(BankName) LIKE '%ABC%' AND
            ' UPPER(BranchName) LIKE '%MAIN%'.
            If sBankName.Length > 0 Then
                sQuery &= String.Format(" UPPER(BankName) LIKE '%{0}%' ", sBankName.Replace("'", "''").ToUpper)
            End If
            If sBrName.Length > 0 Then
                If sBankName.Length > 0 Then sQuery &= " AND "
                sQuery &= String.Format(" UPPER(BranchName) LIKE '%{0}%' ", sBrName.Replace("'", "''").ToUpper)
            End If
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordBankBrName", gModuleName, True)
        End Try
    End Function
    Public Function GetListByBankNameAndBranchName(ByVal pCode As String, ByVal pBrName As String) As DataTable
        Dim sQuery As String = String.Empty
        Try
            pCode = String.Concat(pCode, "").Trim
            pBrName = String.Concat(pBrName, "").Trim
            ' Branch text shorter than three characters after trimming returns Nothing without
            ' querying.
            If pBrName.Length < 3 Then Return Nothing

            pCode = pCode.Replace("'", "''")
            pBrName = pBrName.Replace("'", "''")

            ' pCode is matched exactly against BankName, while the branch text is a contains
            ' match.
            sQuery = "Select BankCode,BankName,BranchName,BankAddr From RTGSBankMaster " _
                & " Where UPPER(BankName) = '" & pCode.ToUpper & "' " _
                & " AND UPPER(BranchName) LIKE '%" & pBrName.ToUpper & "%' "
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByCodeAndBranch", gModuleName, True)
        End Try
    End Function

    Public Function GetListOfBankNames(ByVal pBankName As String) As DataTable
        Dim sQuery As String = String.Empty
        Try
            pBankName = String.Concat(pBankName, "").Trim
            ' A bank name shorter than three characters returns Nothing. Otherwise it becomes a
            ' prefix match, so "ban" gives LIKE 'BAN%'. DISTINCT lists each bank name once.
            If pBankName.Length < 3 Then Return Nothing

            pBankName = pBankName.Replace("'", "''")

            sQuery = "Select Distinct BankName From RTGSBankMaster " _
                & " Where UPPER(BankName) LIKE '" & pBankName.ToUpper & "%' "
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByCodeAndBranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The target table name is placed straight into the TRUNCATE text. By default the table is
    ''' emptied before BulkInsertTable loads dt, and its result is returned.
    ''' </summary>
    Public Function BulkInsertRTGSMaster(ByRef dt As DataTable, ByVal pTableName As String, Optional ByVal pTruncateTable As Boolean = True) As Boolean
        Dim sQuery As String = ""
        Try
            If pTruncateTable Then
                sQuery = "Truncate table " & pTableName
                ExecuteQuery(sQuery, True, 180S)
            End If
            BulkInsertRTGSMaster = BulkInsertTable(dt, pTableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "BulkInsertRTGSMaster", gModuleName, True)
        End Try
    End Function

    Public Function BulkInsertRTGSMasterFinal(ByVal pNotDelMaster As Boolean) As Boolean
        Dim sQuery As String = ""
        Try
            ' When pNotDelMaster is False, the live master is emptied first. When it is True,
            ' existing rows stay and the copy below adds to them.
            If Not pNotDelMaster Then
                sQuery = "Truncate table rtgsbankmaster"
                ExecuteQuery(sQuery, True, 180S)
            End If

            ' For each BankCode, only the row with the lowest Auto is kept. Every other row with
            ' that code is deleted.
            sQuery = "delete from rtgsbankmasterMain  where auto not in(select min(auto) from rtgsbankmasterMain " & _
                     "group by bankcode)"
            ExecuteQuery(sQuery, True, 180S)


            ' The three statements run as separate ExecuteQuery calls with a 180-second timeout. A
            ' failure in a later step leaves the earlier truncate or delete already run.
            sQuery = "insert into rtgsbankmaster (BankCode,BankName,branchname,bankaddr,allowrtgs,allowneft,centre," & _
                     "district,state,contact1,contact2,contact3) " & _
                     " select BankCode,BankName,branchname,bankaddr,allowrtgs,allowneft,centre,district,state,contact1," & _
                     "contact2,contact3 from rtgsbankmasterMain "
            ExecuteQuery(sQuery, True, 180S)

            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "BulkInsertRTGSMaster", gModuleName, True)
        End Try
    End Function

End Class
