''' <summary>
''' Reads and saves CustomerSharesDetails rows, the shares held against an account's limit, keyed by
''' account number, limit number and script code. GetAcListForDPCalculation joins these holdings for
''' one branch to accounts, limits, latest share prices and balances. This puts each holding's
''' current market value beside the limit's recorded stock value, drawing power and margin.
''' </summary>
Public Class dCustomerSharesDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerSharesDetails"
    Protected Const TableName As String = "CustomerSharesDetails"

#Region "Get Record"
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intLimitNo As Int16, ByVal strScriptCd As String, Optional ByVal sQuery As String = "") As DataTable

        Dim strSql As String
        Dim dt As DataTable
        Try

            If sQuery.Trim <> "" Then
                strSql = sQuery
            Else
                ' ScriptCode is matched case-insensitively by upper-casing both sides, and single
                ' quotes in the code are doubled so they stay literal inside the SQL string.
                strSql = dbHelper.GetSelectQuery(TableName) & " where Acno=" & dblAcNo & " And LimitNo=" & intLimitNo & " And UPPER(ScriptCode)='" & strScriptCd.ToUpper.Replace("'", "''") & "'"
            End If

            dt = OpenDataTable(strSql, TableName)

            Return dt

        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetRecord", gModuleName)
        End Try
    End Function
#End Region

#Region "Insert Update Record"
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Return UpdateDataTable(dt)
        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetRecord", gModuleName)
        End Try

    End Function
#End Region

#Region "Get Account List To Recalculate Drawing power and Margin"

    Public Function GetAcListForDPCalculation(ByVal lgBranchId As Integer) As DataTable

        Dim dt As New DataTable
        Dim strSql As String

        Try
            ' CurrValue is TotalShares times LastPrice, so 200 shares at 15.50 give 3100, shown
            ' beside the limit's original StockValue. ClearBalance is selected twice, the second
            ' copy under the name DPExcess. Customer is joined only as a filter, so the account's
            ' customer must exist. Rows are limited to the branch, accounts and limits with
            ' authorised=0, accounts with ProcessOver=1 and limit status other than 9, and are
            ' ordered by account then limit.
            strSql = "Select A.Acno,A.Name,S.ScriptCode,S.LastPrice,CS.TotalShares" _
                        & ",L.Amount,L.StockValue As OrgStockValue" _
                        & ",CS.TotalShares * S.LastPrice As CurrValue, L.DrawingPower" _
                        & ",L.Margin,AM.ClearBalance,AM.ClearBalance As DPExcess, L.LimitNumber" _
                        & " From Accounts A,LimitAccount L,CustomerSharesDetails CS, ShareScriptMaster S,AccountMaster AM,Customer C" _
                        & " Where A.Acno = L.Acno" _
                        & " And L.LimitNumber = CS.LimitNo" _
                        & " And CS.Acno=A.Acno" _
                        & " And S.ScriptCode=CS.ScriptCode" _
                        & " And AM.Acno=A.Acno" _
                        & " And L.Authorised=0" _
                        & " And A.Authorised=0" _
                        & " And A.ProcessOver=1" _
                        & " And " & GETISNULLFORSQL() & "(L.Status,0)<>9" _
                        & " And C.Code=A.CustomerNumber" _
                        & " And CS.BranchCode=" & lgBranchId _
                        & " Order By A.Acno,CS.LimitNo "

            dt = OpenDataTable(strSql, dt, TableName)

            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForDPCalculation", gModuleName)
        End Try

    End Function

#End Region

End Class
