' Maintains society resolutions and the regulatory capital figure. Resolutions are never removed:
' DeleteRecord sets status to 9, and both read queries skip rows with status 9, treating a null
' status as 0. Regulatory capital keeps one active row with status 0. Each new amount first
' retires the active row, then inserts a new active one. GetRegulatoryCapital reads the active
' amount.
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

Public Class dSocietyResolution
    Inherits DataCommon

    Private Const TableName As String = "SocietyResolutionMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSocietyResolution"

    Public Function GetRecord(ByVal pCode As String) As DataTable
        Dim dt As DataTable
        dt = Nothing
        Dim sSQL As String
        Dim sCode As String
        Try
            ' {0} and {1} are filled by String.Format below. Wrapping Status in the null function
            ' returned by GetIsNullForSQL keeps rows whose status is null, because they compare as
            ' 0 rather than dropping out of the <> test.
            sSQL = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Code='{1}' AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            ' Doubling each quote lets a code such as O'Neil sit inside the quoted literal as
            ' O''Neil.
            sCode = Replace(pCode, "'", "''")
            sSQL = String.Format(sSQL, TableName, sCode)
            dt = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim ret As Boolean = False
        Dim dr As DataRow
        Try
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                End If
            Next

            ret = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return ret
    End Function

    Public Function DeleteRecord(ByVal pCode As String) As Boolean
        Try
            ' This is a soft delete: status 9 hides the row from GetRecord and GetListDescr. True
            ' comes back whatever number of rows matched, including none.
            Dim strCmd As String = "update SocietyResolutionMst set status = 9 " & "where Code = '" & Replace(pCode, "'", "''") & "' "
            Me.ExecuteQuery(strCmd, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListDescr() As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            ' The inner join with Users supplies the operator's alphacode. A resolution whose
            ' operator has no Users row does not appear in the list.
            sSQL = " select S.Code,S.ResolutionDate,S.Description,s.Remarks,s.status,s.entryDateTime,u.alphacode as operator " & _
                    " from SocietyResolutionMst s ,Users U " & _
                    " where s.operator = U.code and " & GetIsNullForSQL() & "(s.status,0) <> 9 order by s.resolutiondate "
            dt = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListDescr", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function GetRegulatoryCapital() As Decimal

        Try
            ' Of the rows with status 0, the one with the earliest entrydate is returned. After
            ' InsertRecordInRegulatoryCapital there is normally just one such row.
            Return CType(ExecuteScalar(" select " & GetIsNullForSQL() & "(amount,0) from RegulatoryCapital " & _
                                " where status=0 and entrydate = (select min(entrydate) from RegulatoryCapital where status=0) ", True), Decimal)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRegulatoryCapital", gModuleName, True)
        End Try

    End Function

    Public Function InsertRecordInRegulatoryCapital(ByVal amount As Decimal, ByVal opr As Integer) As Boolean

        Dim SQLCmd As String = ""

        Try
            ' Order matters here. Every active row is retired first, so the row inserted next with
            ' status 0 becomes the only active one that GetRegulatoryCapital can find.
            SQLCmd = " update RegulatoryCapital set status=9 where status=0 "
            Me.ExecuteQuery(SQLCmd, True, 180)

            ' The values are positional: amount, status 0, operator and the current timestamp.
            ' They must match the column order of RegulatoryCapital.
            SQLCmd = "insert into RegulatoryCapital values (" & amount & ",0," & opr & ",CURRENT_TIMESTAMP)"
            ' The result is True when the insert affected at least one row.
            Return (ExecuteQuery(SQLCmd, True, 180) <> 0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertRecordInRegulatoryCapital", gModuleName, True)
        End Try

    End Function
End Class
