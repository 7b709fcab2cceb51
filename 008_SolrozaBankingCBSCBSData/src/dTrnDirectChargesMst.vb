''' <summary>
''' Reads and saves the DirectChargesMst master table, in which each row carries an Auto key, a
''' ChargesNo and a PLAcNo account number. Rows with Status 9 are excluded from GetList and from the
''' three scalar lookups, and a null Status counts as 0, so such rows stay in. The scalar lookups
''' translate between Auto, ChargesNo and PLAcNo, letting a caller go from a charges number to its
''' Auto and from an Auto to its account or charges number. GetDirectChargesPLAcList joins to
''' accounts for the account names and applies no Status filter.
''' </summary>
Public Class dTrnDirectChargesMst
    Inherits DataCommon

#Region "Constants"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnDirectChargesMst"
    Protected Const TableName As String = "DirectChargesMst"
#End Region
    Public Function GetRecord(ByVal pAutoNo As Long) As DataTable
        Dim dt As DataTable = Nothing

        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & pAutoNo
            dt = OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function
    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' The null-replacement makes a row with null Status compare as 0, so it stays in the
            ' list; only rows whose Status is exactly 9 drop out.
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0) <> 9 "
            dt = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function
    Public Function GetAccountNo(ByVal iAuto As Integer) As Long
        Dim lngAcno As Long = 0
        Try
            ' Returns the PLAcNo of the row with this Auto whose Status is not 9, converted to
            ' Long on assignment.
            lngAcno = ExecuteScalar("Select PLAcNo From DirectChargesMst Where Auto = " & iAuto & " And " & GetIsNullForSQL() & " (Status,0) <> 9 ", True)
            Return lngAcno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountNo", gModuleName, True)
        End Try
    End Function
    Public Function GetChargesNo(ByVal iAuto As Integer) As Long
        Dim lngAcno As Long = 0
        Try
            ' Same lookup as GetAccountNo, returning the ChargesNo column instead of PLAcNo.
            lngAcno = ExecuteScalar("Select ChargesNo From DirectChargesMst Where Auto = " & iAuto & " And " & GetIsNullForSQL() & " (Status,0) <> 9 ", True)
            Return lngAcno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountNo", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo(ByVal lngchargesType As Long) As Long
        Dim lngAcno As Long = 0
        Try
            ' Works the other way from GetChargesNo, finding the Auto of the row whose ChargesNo
            ' matches and whose Status is not 9.
            lngAcno = ExecuteScalar("Select Auto From DirectChargesMst Where ChargesNo = " & lngchargesType & " And " & GetIsNullForSQL() & " (Status,0) <> 9 ", True)
            Return lngAcno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetDirectChargesPLAcList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' The inner join keeps only master rows whose PLAcNo exists in accounts. With no
            ' Status condition, rows with Status 9 appear here too.
            Dim strSql As String = "select a.name,a.acno from DirectChargesMst d inner join accounts a on d.placno = a.acno"
            dt = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectChargesPLAcList", gModuleName, True)
        End Try
        Return dt
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bytRetValue As Boolean = False
        Try
            bytRetValue = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bytRetValue
    End Function

End Class
