' Reads and writes BimbMaster rows, which are keyed by an Auto number and looked up by currency
' and denomination. Reads skip rows whose status is 9. DeleteBimb sets that status instead of
' removing the row, so a deleted entry drops out of GetRecord and of both GetList overloads.
' InsertUpdateRecord assigns Auto numbers to new rows before saving.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dBimbMaster
    Inherits DataCommon

    Private Const TableName As String = "BimbMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBimbMaster"

    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName) & " WHERE Auto = " & AutoNo & " AND " _
                 & GetIsNullForSQL() & "(Status,0) <> 9 "

            dt = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' New rows get consecutive Auto numbers: the first one fetches GetNextAutoNo and each later
    ''' one adds 1. A next number of 41 with three added rows yields 41, 42 and 43. Rows that are
    ''' not newly added keep their number.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Try
            Dim LastNo As Integer
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If LastNo = 0 Then
                        LastNo = Me.GetNextAutoNo(TableName)
                    Else
                        LastNo = LastNo + 1
                    End If
                    dr("Auto") = LastNo
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql As String
            ' Upper-casing both sides makes the currency match case-insensitive. Doubling single
            ' quotes stops a quote in the code from ending the literal.
            sSql = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(Currency) = '" & CurrencyCode.ToUpper.Replace("'", "''") _
                 & "' AND " & GetIsNullForSQL() & "(Status,0) <> 9 "

            dt = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Adds a Balance column made of Auto, a hyphen, and denomination times note count. Auto 7 with
    ''' 20 notes of 500 gives 7-10000.
    ''' </summary>
    Public Function GetList(ByVal CurrencyCode As String, ByVal Denomination As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql As String
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSql = "SELECT BimbMaster.*,ltrim(rtrim(cast(Auto as varchar2(50)))) || '-' || cast(ltrim(rtrim(denomination*noofnotes)) as varchar2(50)) as Balance FROM BimbMaster WHERE UPPER(Currency) = '" & CurrencyCode.ToUpper.Replace("'", "''") _
                 & "' AND Denomination=" & Denomination & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            Else
                ' The non-Oracle form compares Currency without UPPER, so its case handling
                ' follows the database collation, and it uses ISNULL directly instead of
                ' GetIsNullForSQL.
                sSql = "SELECT *,ltrim(rtrim(cast(Auto as char))) + '-' + cast(ltrim(rtrim(denomination*noofnotes)) as char) as Balance FROM BimbMaster WHERE Currency = '" & CurrencyCode.Replace("'", "''") _
                     & "' AND Denomination=" & Denomination & " AND ISNULL(Status,0) <> 9 "
            End If
            dt = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

    Public Function DeleteBimb(ByVal AutoNo As Integer) As Boolean
        Dim InsertSQL As String
        Dim RetVal As Boolean = False
        Try
            InsertSQL = "UPDATE BimbMaster SET Status=9 WHERE Auto = " & AutoNo
            ExecuteQuery(InsertSQL)
            RetVal = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBimb", gModuleName)
        End Try
        Return RetVal
    End Function
End Class
