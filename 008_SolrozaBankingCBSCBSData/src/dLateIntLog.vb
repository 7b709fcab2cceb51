' Reads LateIntLog rows by Auto and saves changed tables, numbering new rows from a database
' sequence only when the database is Oracle. A supplied sQuery replaces the built query, which
' lists the fields from GetFieldNames. Failures are wrapped by LANVOVEXError and thrown.
Imports Solroza.Banking.CBS.Enums
Public Class dLateIntLog
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLateIntLog"
    Protected Const TableName As String = "LateIntLog"

    Public Function GetRecord(ByVal mAuto As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "Select " & GetFieldNames(TableName) & " from LateIntLog where Auto = " & mAuto
            Else
                ' sQuery is ByVal here, so unlike the KYCDetails and SuspiciousCustomer lookups,
                ' the caller never gets the SQL back.
                strSQL = CStr(sQuery)
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim lgAuto As Long = 0
        Try
            If rs.Rows.Count <> 0 Then
                ' On other database types, Auto is left as the caller set it. An empty table skips
                ' the numbering but is still passed to UpdateDataTable.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Every added row is checked and numbered from the sequence.
                    For Each dr As DataRow In rs.Rows
                        If dr.RowState = DataRowState.Added Then
                            lgAuto = GetNextSequenceValue("SEQ_LateIntLog")
                            dr("Auto") = lgAuto
                        End If
                    Next
                End If
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
