' Reads and saves rows of the ClearingBranches table, where a branch row is identified by city
' code, clearing bank code and its own branch code, so every branch sits under a ClearingBanks
' key. Lookups build SQL from those keys and run it through the inherited OpenDataTable or
' ExecuteScalar, and saves pass the caller's DataTable to UpdateDataTable. GetRecord writes its
' built query back into the caller's ByRef sQuery for reuse. Each catch wraps the exception with
' LANVOVEXError, the method's name and gModuleName and throws it.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dClearingBranches
    Inherits DataCommon

    Private Const TableName As String = "ClearingBranches"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClearingBranches"

    Public Function GetRecord(ByVal CityCode As Integer, ByVal BankID As Integer, ByVal ClgBranchID As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' Runs only when sQuery is blank or spaces, and the built text replaces the
                ' caller's sQuery.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BankCode = " & BankID & " and Code = " & ClgBranchID & " and citycode = " & CityCode
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByVal intListOpt As myListOptions, ByVal CityCode As Integer) As DataTable

        Dim sSQL As String = ""
        Dim rs As New DataTable

        Try
            ' Option 1 returns bank and branch codes ordered by bank, then code; any other option
            ' adds the trimmed name and orders by name alone, so branches of different banks
            ' interleave.
            If intListOpt = 1 Then
                sSQL = "select BankCode,Code from ClearingBranches Where citycode=" & CityCode & " order by bankcode, code"
            Else
                sSQL = "select BankCode,Code,ltrim(rtrim(Name)) as Name from ClearingBranches Where citycode= " & CityCode & " order by name"
            End If
            rs = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            rs = Nothing
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally

        End Try
        Return rs
    End Function

    Public Function CheckDuplicate(ByVal intCityCode As Short, ByRef ClgBankCode As Integer, ByRef ClgBranchCode As Integer) As Boolean
        Dim lngPrimkey As Integer
        Try
            'Updated contraint for clearing banks
            With Me
                ' Matches on all three keys, and True comes back only when the returned code is
                ' above 0.
                lngPrimkey = .ExecuteScalar("SELECT Code FROM ClearingBranches WHERE CityCode=" & intCityCode & " AND BankCode=" & ClgBankCode & " AND Code=" & ClgBranchCode, True)
                If Not IsNothing(lngPrimkey) Then
                    If lngPrimkey > 0 Then
                        Return True
                    Else
                        Return False
                    End If

                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName)
        Finally
        End Try
    End Function
    'Procedure to get the branches based on Citycode and Clearing Banks.

    Public Function GetListByCity_BrCode(ByVal lgBranchId As Integer, ByVal intCityId As Short, Optional ByRef intClgBank As String = "") As DataTable
        Try
            Dim sSQL As String
            ' Filters on the branchcode column, not code. The bank filter is added only when
            ' intClgBank holds non-blank text, which goes through Val, so "12" gives bankcode=12
            ' and "abc" gives bankcode=0.
            sSQL = "select code,name from clearingbranches where branchcode=" & lgBranchId & " and citycode=" & intCityId
            If intClgBank.Trim <> "" Then
                sSQL = sSQL & " and bankcode=" & Val(intClgBank)
            End If
            sSQL = sSQL & " order by code"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCity_BrCode", gModuleName)
        End Try
    End Function

    Public Function GetRecordByCity_Bank_BrCode(ByVal intCityCode As Short, ByVal intBkCode As Short, ByVal intBrCode As Short) As DataTable
        Dim SQLQuery As String
        Try
            ' All three codes arrive as Short, limiting them to -32768 to 32767.
            SQLQuery = dbHelper.GetSelectQuery("clearingbranches") & " where citycode=" & intCityCode & " and code=" & intBrCode _
                        & " and bankcode=" & intBkCode
            Return OpenDataTable(SQLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCity_Bank_BrCode", gModuleName)
        End Try
    End Function

    Public Function GetListByCity_BankCode(ByVal intCityCode As Short, ByVal intBkCode As Integer) As DataTable
        Dim SQLQuery As String
        Dim dt As DataTable = Nothing
        Try
            ' Returns every branch of one bank in a city; the bank code is Integer here, unlike
            ' the Short used in GetRecordByCity_Bank_BrCode.
            SQLQuery = dbHelper.GetSelectQuery("clearingbranches") & " where citycode=" & intCityCode & " and bankcode=" & intBkCode
            dt = OpenDataTable(SQLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCity_BankCode", gModuleName)
        End Try
        ' dt is reached only when OpenDataTable succeeded, since the catch always rethrows.
        Return dt
    End Function

End Class
