' Reads TrnAdvanceDetails rows by transaction date and daily Auto, and saves changed tables
' through UpdateDataTable. The date is written as a quoted SQL literal whose format depends on the
' database type. Failures are wrapped by LANVOVEXError and thrown.
Imports Solroza.Banking.CBS.Enums
Public Class dTrnAdvanceDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnAdvanceDetails"
    Protected Const TableName As String = "TrnAdvanceDetails"

    Public Function GetRecord(ByVal mtrnDate As Object, ByVal mdailyAuto As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                ' Oracle takes its date text from GetDateStringForSQL, and other databases from
                ' SQLDATEFORMAT. mtrnDate must convert with CDate, or the error is wrapped and
                ' thrown.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = "Select " & GetFieldNames(TableName) & " from TrnAdvanceDetails where TrnDate = '" & GetDateStringForSQL(CDate(mtrnDate), False) & "' and dailyAuto = " & mdailyAuto
                Else
                    strSQL = "Select " & GetFieldNames(TableName) & " from TrnAdvanceDetails where TrnDate = '" & CDate(mtrnDate).ToString(SQLDATEFORMAT(False)) & "' and dailyAuto = " & mdailyAuto
                End If
            Else
                strSQL = CStr(sQuery)
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' UpdateDataTable receives only the table here, without the True that the other data
            ' classes pass, and no key values are assigned.
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
