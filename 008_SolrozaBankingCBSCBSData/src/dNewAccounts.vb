' Reads and writes account data by building SQL text from the arguments, running it through the
' inherited helpers OpenDataTable, RunSPReturnRS and UpdateDataTable, and returning a DataTable, a
' Boolean or a name. Every method wraps its work in Try and rethrows through LANVOVEXError with
' its own name and gModuleName. GetList picks its path from the inherited DBType: SQL Server calls
' a stored procedure, Oracle runs inline SQL, and any other type gets Nothing. The methods keep no
' state of their own beyond two constants, so they can be called in any order.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Public Class dNewAccounts
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every handler so that a rethrown error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNewAccounts"

    ''' <summary>
    ''' Given to OpenDataTable as the table name, even by GetDirectory and ExcessBalanceList, which
    ''' query other tables.
    ''' </summary>
    Protected Const TableName As String = "Accounts"


    ''' <summary>
    ''' When sQuery is supplied it is run verbatim and AcNo is ignored; otherwise the column list
    ''' comes from dbHelper.GetFieldNames for Accounts.
    ''' </summary>
    Function GetRecord(ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then   ' if user defined query is not provided then create 
                ' The Double is joined in as text, so AcNo 1001 gives "... from Accounts where
                ' Acno = 1001".
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from Accounts where Acno = " & AcNo
            Else
                sSQL = sQuery
            End If
            GetRecord = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            ' Errors are passed through LANVOVEXError with the method and module name and rethrown,
            ' never swallowed.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' The result is whatever Boolean the inherited UpdateDataTable returns for this table.
            Return Me.UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions, Optional BranchCode As Integer = 0, Optional BaseType As Int16 = 0) As DataTable
        Try
            ' On SQL Server the filtering happens inside the Account_GetList procedure; on Oracle
            ' the same choices are spelled out as SQL below.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Each parameter is an array of name, OleDb type, size and value in that order;
                ' cmd(2) gives room for three.
                Dim cmd(2) As Object
                cmd(0) = New Object() {"@Option", OleDbType.TinyInt, 2, intListOpt}
                cmd(1) = New Object() {"@BrCode", OleDbType.Integer, 4, BranchCode}
                cmd(2) = New Object() {"@AcBaseType", OleDbType.Integer, 4, BaseType}
                Return Me.RunSPReturnRS("Account_GetList", cmd)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Dim sSQL As String
                ' ListCodeAndAcNoOnly returns BranchCode and Acno only, and any other option also
                ' returns Name. A BranchCode of 0 means all branches, and a BaseType of 0 means
                ' every base type except 1.
                If intListOpt = EnumClass.myListOptions.ListCodeAndAcNoOnly Then
                    If BranchCode = 0 Then
                        If BaseType = 0 Then
                            sSQL = "select BranchCode,Acno from Accounts where BaseType<>1 order by Acno"
                        Else
                            sSQL = "select BranchCode,Acno from Accounts where BaseType = " + BaseType.ToString + " order by Acno"
                        End If
                    Else
                        If BaseType = 0 Then
                            ' Example: BranchCode 5 with BaseType 0 gives "where BranchCode = 5
                            ' and BaseType<>1 order by Acno".
                            sSQL = "select BranchCode,Acno from Accounts where BranchCode = " + BranchCode.ToString + " and BaseType<>1 order by Acno"
                        Else
                            sSQL = "select BranchCode,Acno from Accounts where BaseType = " + BaseType.ToString + " and BranchCode = " + BranchCode.ToString + " order by Acno"
                        End If
                    End If
                Else
                    If BaseType = 0 Then
                        If BranchCode = 0 Then
                            sSQL = "select BranchCode,Acno,Name from Accounts where BaseType<>1  order by Acno"
                        Else
                            sSQL = "select BranchCode,Acno,Name from Accounts where BranchCode = " + BranchCode.ToString + " and BaseType<>1 order by Acno"
                        End If
                    Else
                        If BranchCode = 0 Then
                            sSQL = "select BranchCode,Acno,Name from Accounts where BaseType = " + BaseType.ToString + " order by Acno"
                        Else
                            sSQL = "select BranchCode,Acno,Name from Accounts where BranchCode = " + BranchCode.ToString + " and BaseType = " + BaseType.ToString + " order by Acno"
                        End If
                    End If
                End If
                Return Me.OpenDataTable(sSQL, TableName, True)
            Else
                ' Callers must handle Nothing when the database is neither SQL Server nor Oracle.
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ' use this function to get the account list from Accountdirectory table. ( table which is non cumulative)
    Function GetDirectory(ByRef StartAccountType As Int16, ByRef EndAccountType As Int16, ByRef SearchName As String, ByRef SearchPosition As Int16, ByRef AccountStatus As Short) As DataTable
        Try
            ' BETWEEN includes both ends, so types 10 and 20 also match accounts of type 10 or 20.
            Dim SQL As String = "select Acno,Name,status,balance,LinkAccount from accountdirectory where actype between " & StartAccountType & " and " & EndAccountType
            ' The name filter is added only when SearchName is non-empty and SearchPosition is
            ' nonzero. Position 1 matches names that start with the text, 2 those that end with it
            ' and 3 those that contain it, and any other value adds nothing. Both sides are
            ' uppercased, and single quotes are doubled so they stay inside the literal.
            If SearchName <> "" And SearchPosition <> 0 Then
                Select Case SearchPosition
                    Case 1
                        SQL = SQL & " and UPPER(name) like '" & SearchName.Trim.ToUpper.Replace("'", "''") & "%'"
                    Case 2
                        SQL = SQL & " and UPPER(name) like '%" & SearchName.Trim.ToUpper.Replace("'", "''") & "'"
                    Case 3
                        SQL = SQL & " and UPPER(name) like '%" & SearchName.Trim.ToUpper.Replace("'", "''") & "%'"
                    Case Else
                End Select
            End If
            ' 999 stands for any status, so no status filter is added.
            If AccountStatus <> 999 Then
                SQL = SQL & " and status = " & AccountStatus
            End If
            SQL = SQL & " order by acno"
            Dim rs As DataTable = Me.OpenDataTable(SQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectory", gModuleName, True)
        End Try
    End Function


    Function ExcessBalanceList(ByVal iBranchCode As Integer, ByVal iAccountType As Int16) As DataTable


        Try
            ' NetBalance sums four columns, so a clear balance of 1000, pending clearing of 200,
            ' draft clearing of 0 and accumulated interest of 50 give 1250.
            Dim strSQL As String = "SELECT gb.Acno, c.Name, (gb.ClearBalance + gb.PendingClg + gb.DraftClg + gb.accumulatedint) as NetBalance, gb.Wfund , gb.FreezingAmount, gb.drawingpower FROM GroupBalancesAccountMaster gb INNER JOIN Customer c  ON gb.CustomerNumber = c.Code "
            strSQL = strSQL & " where gb.branchcode = " & iBranchCode
            ' The branch filter is always applied, while an account type of 0 means all types.
            If iAccountType <> 0 Then
                strSQL = strSQL & " and gb.actype = " & iAccountType
            End If
            strSQL = strSQL & " order by gb.acno "
            Dim rs As DataTable = Me.OpenDataTable(strSQL, TableName, True)
            ' rs1 refers to the same table object, so clearing rs leaves the returned table
            ' intact.
            Dim rs1 As DataTable = rs
            rs = Nothing
            Return rs1

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExcessBalanceList", gModuleName, True)
        End Try
    End Function
    Function CheckAccountForSameCustomerAndAccountType(ByVal CustomerNumber As Integer, ByVal AccountType As Int16, ByVal BranchCode As Integer) As Boolean
        Dim rs As DataTable
        Dim strSQL As String
        Try
            ' Returns True when the customer already has any account of this type in this branch
            ' whose status, read as 0 when null, is not 9. The null-handling function name comes
            ' from GetIsNullForSQL.
            strSQL = "select acno from accounts where customernumber = " & CustomerNumber & " and actype = " & AccountType & " and branchcode = " & BranchCode & " and " & GetIsNullForSQL() & "(status,0) <> 9"
            rs = Me.OpenDataTable(strSQL, TableName, True)
            If Not rs Is Nothing Then
                If rs.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                rs = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAccountForSameCustomerAndAccountType", gModuleName, True)
        End Try

    End Function
 
    Function GetOnlyAcName(ByVal dblAcNo As Double) As String
        Try
            Dim strSQL As String = "select name from accounts where acno=" + dblAcNo.ToString()
            Dim rs As DataTable = Me.OpenDataTable(strSQL, TableName, True)

            ' Gives back the trimmed name from the first row, or an empty string when no row
            ' matches or the name is null.
            If rs.Rows.Count > 0 Then
                If Not IsDBNull(rs.Rows(0).Item(0)) Then
                    Return Trim(rs.Rows(0).Item(0))
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyAcName", gModuleName, True)
        End Try
    End Function
End Class
