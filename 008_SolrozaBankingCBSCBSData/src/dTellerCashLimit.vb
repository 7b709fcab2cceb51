' Reads and saves teller cash limit rows and the change-history entries recorded against them
' under table code 449. Each query is built as SQL text with the numeric user code or account
' number appended. Each query runs through OpenDataTable under the table name TellerCashLimit.
' Filters on status or Authorised treat null as 0, using nvl on Oracle and IsNull otherwise. Each
' method wraps any failure with LANVOVEXError, passing its own name, and rethrows it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient


Public Class dTellerCashLimit
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTellerCashLimit"

    Const TableName As String = "TellerCashLimit"
    ''' <summary>
    ''' When sQuery is supplied it runs as given and pUser is ignored; otherwise all fields of the
    ''' row with this UserCode are selected.
    ''' </summary>
    Public Function GetRecord(ByVal pUser As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = "select " & dbHelper.GetFieldNames(TableName) & " from TellerCashLimit where  UserCode = " & pUser
            Else
                sSql = CStr(sQuery)
            End If

            Return OpenDataTable(sSql, TableName, True)
        Catch excep As Exception

            Throw LANVOVEXError(excep, "GetRecord", gModuleName, True)

        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch excep As Exception

            Throw LANVOVEXError(excep, "InsertUpdateRecord", gModuleName, True)


        End Try
    End Function

    ''' <summary>
    ''' Only rows whose status is 0 or null are listed.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim sSql As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = "select " & dbHelper.GetFieldNames(TableName) & " from TellerCashLimit where nvl(status,0) = 0 "
            Else
                sSql = "select " & dbHelper.GetFieldNames(TableName) & " from TellerCashLimit where IsNull(status,0) = 0 "
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch excep As Exception

            Throw LANVOVEXError(excep, "GetList", gModuleName, True)

        End Try
    End Function


    Public Function GetAuthorisedList() As DataTable

        Try
            Dim sSql As String
            ' Pairs each limit row with 449-coded change-history rows whose Acno and OldValue both
            ' equal the user code and whose Authorised flag is 0 or null.
            sSql = " select " & dbHelper.GetFieldNames("tellercashlimit", "t") & "," & dbHelper.GetFieldNames("ChangeHistory", "c") & " from tellercashlimit t,ChangeHistory c  where t.UserCode = c.Acno and c.TableCode = 449 " & " and t.usercode = c.OldValue and " & GetIsNullForSQL() & "(c.Authorised,0) = 0 "
            Return OpenDataTable(sSql, TableName, True)
        Catch excep As Exception

            Throw LANVOVEXError(excep, "GetAuthorisedList", gModuleName, True)

        End Try

    End Function

    Public Function GetRecordList(ByVal pAcno As Integer) As DataTable
        Try
            Dim sSql As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Returns this account's 449-coded change entries whose Authorised flag is still 0
                ' or null, with NewDesc cut at its first colon.
                sSql = " select Acno ,CorrDate , substr(NewDesc ,0, instr(NewDesc, ':')) as NewDesc,  OldValue,NewValue,EffectiveDate     from ChangeHistory " & " where TableCode  in (449) " & " and acno = " & pAcno & " and nvl(Authorised,0) = 0  "
            Else
                sSql = " select Acno ,CorrDate , SUBSTRING(NewDesc ,0, CHARINDEX(':', NewDesc)) as NewDesc,  OldValue,NewValue,EffectiveDate     from ChangeHistory " & " where TableCode  in (449) " & " and acno = " & pAcno & " and isnull(Authorised,0) = 0  "
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch excep As Exception

            Throw LANVOVEXError(excep, "GetRecordList", gModuleName, True)

        End Try
    End Function

    Public Function UpdateRecord(ByVal pAcno As Integer) As DataTable

        Try

            Dim sSql As String
            ' Sets Authorised to 1 on every 449-coded change entry for the account in one
            ' statement, whatever its current flag.
            sSql = " update ChangeHistory set Authorised = 1 " & " where acno = " & pAcno & " and TableCode = 449 "

            Return OpenDataTable(sSql, TableName, True)

        Catch excep As Exception

            Throw LANVOVEXError(excep, "UpdateRecord", gModuleName, True)

        End Try
    End Function
End Class
