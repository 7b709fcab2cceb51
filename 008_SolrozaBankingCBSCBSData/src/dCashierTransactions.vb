''' <summary>
''' Concrete class for CashierTransactions table.
''' </summary>
Public Class dCashierTransactions
    Inherits DataCommon

    Private Const TableName As String = "CashierTransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashierTransactions"

    ''' <summary>
    ''' Counts the cashier vouchers of the branch's working date that still wait for authorisation
    ''' (Authorised = 0), for the day-end check. Returns 0 when there are none.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer) As Integer
        Dim cmd As Common.DbCommand = Nothing
        Try
            Dim lWorkingDate As Date = CDate(GetWorkingDate(lgBranchId))
            Dim mark As String = If(DBType = EnumClass.DataBaseTypeEnum.ORACLE, ":", "@")
            cmd = GetDataCommand("select count(*) from " & TableName & " where BranchCode = " & mark & "BranchCode" & _
                                 " and TrnDate = " & mark & "TrnDate and Authorised = 0")
            cmd.Parameters.Add(GetDBParameter(cmd, mark & "BranchCode", System.Data.DbType.Int32, lgBranchId))
            cmd.Parameters.Add(GetDBParameter(cmd, mark & "TrnDate", System.Data.DbType.DateTime, lWorkingDate))
            Dim lCount As Object = cmd.ExecuteScalar()
            If lCount Is Nothing OrElse IsDBNull(lCount) Then Return 0
            Return CInt(lCount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

End Class
