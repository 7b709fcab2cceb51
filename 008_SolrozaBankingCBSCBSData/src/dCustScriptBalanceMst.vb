' Reads CustScriptBalanceMst, one row per holding of a script by a customer, and saves it with
' sequential Auto numbers. Script codes are trimmed, upper-cased and have quotes doubled, then
' compared with UPPER(ScriptCode), so matching ignores case and surrounding spaces.
' GetBalanceForScript returns the summed Balance minus the quantity of pending sells, floored at
' zero. GetShadowSellBalanceForScript returns that pending-sell quantity by itself. A pending sell
' is a CustPISTransaction row with SelPurc=1 that is unauthorised and whose Status is not 9.
Imports Solroza.Banking.CBS.Enums

Public Class dCustScriptBalanceMst : Inherits DataCommon

    Private Const TableName As String = "CustScriptBalanceMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustScriptBalanceMst"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Dim rs As DataTable
        Try
            Dim strSQL As String
            strSQL = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
            rs = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        GetRecord = rs
    End Function


    ''' <summary>
    ''' Numbering works as in dCustPISTransaction.InsertUpdateRecord. GetNextAutoNo is asked once,
    ''' at the first added row, and each later new row takes the next value.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnSuccess As Boolean
        Try
            Dim intAuto As Integer
            For Each dR As DataRow In dt.Rows
                If dR.RowState = DataRowState.Added Then
                    If intAuto = 0 Then intAuto = GetNextAutoNo(TableName)
                    dR("Auto") = intAuto
                    intAuto += 1
                End If
            Next
            blnSuccess = UpdateDataTable(dt, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnSuccess
    End Function

    Public Function GetListForScript(ByVal CustomerCode As Integer, _
                                      ByVal ScriptCode As String) As DataTable
        Dim rs As DataTable
        Dim sSQL As String

        Try
            ' Rows with zero or negative Balance are skipped. Sorting by TrnDate ascending gives
            ' the oldest holding first.
            sSQL = dbHelper.GetSelectQuery(TableName) & _
                    " WHERE CustomerCode=" & CustomerCode & _
                    " AND UPPER(ScriptCode) = '" & ScriptCode.Trim.ToUpper.Replace("'", "''") & _
                    "' AND Balance > 0 " & _
                    "ORDER BY TrnDate ASC "
            rs = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForScript", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetBalanceForScript(ByVal CustomerCode As Integer, _
                                        ByVal ScriptCode As String) As Decimal
        Dim sVal As Object
        Dim sSQL As String

        Try
            ' The query takes the difference of two scalar subqueries, each wrapped in the null
            ' function so an empty sum becomes 0. For example, balances 100 and 40 with pending
            ' sells of 30 and 50 give 140 - 80 = 60.
            sSQL = "SELECT (SELECT " & GetIsNullForSQL() & "(SUM(Balance),0) FROM CustScriptBalanceMst " & _
                    "WHERE CustomerCode=" & CustomerCode & _
                    " AND UPPER(ScriptCode) = '" & ScriptCode.Trim.ToUpper.Replace("'", "''") & "' ) "

            sSQL &= " - (SELECT " & GetIsNullForSQL() & "(SUM(Qty),0) FROM CustPISTransaction WHERE SelPurc=1 AND " & _
                    GetIsNullForSQL() & "(Authorised,0)=0 AND " & _
                    GetIsNullForSQL() & "(Status,0) <> 9 AND CustomerCode=" & CustomerCode & _
                    " AND UPPER(ScriptCode) = '" & ScriptCode.Trim.ToUpper.Replace("'", "''") & "' ) "

            ' Oracle needs FROM Dual for a SELECT that names no table. Other database types run
            ' the query as it is.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then 'Oracle
                sSQL &= " From Dual"
            End If

            sVal = ExecuteScalar(sSQL, True)

            ' A negative difference is returned as 0. For example, a balance of 20 against pending
            ' sells of 35 gives -15, which returns 0. A DBNull result leaves the function at its
            ' default of 0.
            If Not IsDBNull(sVal) Then
                GetBalanceForScript = CDec(sVal)
                If GetBalanceForScript < 0 Then GetBalanceForScript = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForScript", gModuleName, True)
        End Try
    End Function

    Public Function GetShadowSellBalanceForScript(ByVal CustomerCode As Integer, _
                                                  ByVal ScriptCode As String) As Decimal
        Dim sVal As Object
        Dim sSQL As String

        Try
            ' As in GetBalanceForScript, rows whose Status is 9 are left out. SUM over no rows is
            ' NULL, which returns 0.
            sSQL = "SELECT SUM(Qty) FROM CustPISTransaction WHERE CustomerCode=" & CustomerCode & _
                    " AND UPPER(ScriptCode) = '" & ScriptCode.Trim.ToUpper.Replace("'", "''") & _
                    "' AND SelPurc=1 AND " & GetIsNullForSQL() & "(Authorised,0)=0 AND " & _
                    GetIsNullForSQL() & "(Status,0) <> 9 "

            sVal = ExecuteScalar(sSQL, True)

            ' Unlike GetBalanceForScript, this value is not floored and has no Oracle FROM Dual
            ' branch, since it selects from a real table.
            If Not IsDBNull(sVal) Then
                GetShadowSellBalanceForScript = CDec(sVal)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetShadowSellBalanceForScript", gModuleName, True)
        End Try
    End Function

End Class
