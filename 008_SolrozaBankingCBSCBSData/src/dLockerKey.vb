' Reads and saves locker key records by branch and party in LockerKey. Both lookups filter on
' status, with a null status read as 0. They narrow by locker type only when a type is given and
' getBankNature() returns 11. On Oracle, saving takes Auto from a sequence; on other databases the
' Auto already on the row is written as is.
Imports Solroza.Banking.CBS.Enums

Public Class dLockerKey
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerKey"
    Protected Const TableName As String = "LockerKey"

    Public Function GetRecord(ByRef pBranchCode As Int32, ByRef pPartyKey As Int32, ByVal pLockerType As String) As DataTable
        Try
            Dim sSelQry As String
            sSelQry = "Select " & GetFieldNames(TableName) & " from LockerKey where  " & GetIsNullForSQL() & "(Status,0) <> 9 and BranchCode = " & pBranchCode & " and PartyKey = " & pPartyKey
            ' String.Concat with "" turns a Nothing type into an empty string, so Trim cannot
            ' fail, and a blank type skips the filter.
            If String.Concat(pLockerType, "").Trim <> "" Then
                If getBankNature() = 11 Then
                    sSelQry += " and UPPER(Lockertype)='" & String.Concat(pLockerType, "").Trim.ToUpper.Replace("'", "''") & "' "
                End If
            End If
            GetRecord = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            If rs.Rows.Count <> 0 Then
                ' Only the first row receives a sequence value, and only when the table has rows.
                ' Any further rows keep their own Auto.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    rs.Rows(0)("Auto") = GetNextSequenceValue("SEQ_LockerKey")
                End If
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByRef pBranchCode As Int32, ByVal pLockerType As String) As DataTable
        Try
            Dim sSelQry As String
            ' Returns only PartyKey for keys with status 0 in the branch, whereas GetRecord
            ' accepts any status except 9.
            sSelQry = "Select PartyKey from LockerKey Where  " & GetIsNullForSQL() & "(Status,0) = 0 and BranchCode = " & pBranchCode
            If String.Concat(pLockerType, "").Trim <> "" Then
                If getBankNature() = 11 Then
                    sSelQry += " and UPPER(Lockertype)='" & String.Concat(pLockerType, "").Trim.ToUpper.Replace("'", "''") & "' "
                End If
            End If
            Dim rsList As DataTable = OpenDataTable(sSelQry, TableName, True)
            GetList = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
