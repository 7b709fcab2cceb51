' Reads and saves currency denomination rows of the DenoParameters table through helpers inherited
' from DataCommon. Lookups by currency code return rows sorted by srno. GetFirstDenomiation
' returns only the denomination of the lowest-srno row, building the query in a different form for
' Oracle and for other databases. InsertUpdateRecord numbers newly added rows in the auto column
' before handing the whole table to UpdateDataTable. Every method rewraps any exception with
' LANVOVEXError and rethrows it.
Imports Solroza.Banking.CBS.Enums
Public Class dDenoParameters
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDenoParameters"
    Protected Const TableName As String = "DenoParameters"

    Public Function GetListByCurrencyCode(ByVal pCurrencyCode As String) As DataTable
        Try
            ' UPPER on the column and ToUpper on the argument make the match case-insensitive.
            ' Doubling single quotes keeps a code containing a quote inside the SQL literal. A
            ' Nothing code fails on ToUpper and surfaces as the rewrapped exception.
            Dim sSelect As String = dbHelper.GetSelectQuery("denoparameters") + " where UPPER(currencycode)='" + pCurrencyCode.ToUpper.Replace("'", "''") + "' order by srno"
            GetListByCurrencyCode = Me.OpenDataTable(sSelect, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCurrencyCode", gModuleName, True)
        End Try
    End Function

    Public Function GetRecord(ByVal pAuto As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSelect As String
            ' An empty or all-blank sQuery selects the row by auto; any other text is run
            ' unchanged.
            If sQuery.Trim = "" Then
                sSelect = dbHelper.GetSelectQuery(TableName) & " where auto = " & pAuto
            Else
                sSelect = sQuery
            End If
            GetRecord = Me.OpenDataTable(sSelect, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCurrencyCode", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' GetNextAutoNo is called once per save. Added rows then take consecutive numbers in
            ' row order, for example 41 and 42 when it returns 41. Modified rows keep their
            ' existing auto.
            Dim HighAuto As Integer = Me.GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = HighAuto
                    HighAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetFirstDenomiation(ByVal strCurrencyCode As String) As String
        Dim retVal As String
        Dim strQuery As String = String.Empty
        Dim obj As Object
        Try

            ' On Oracle the sort happens in the subquery and rownum is applied outside it, because
            ' rownum in the same query would be assigned before the ORDER BY.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "select * from (" & _
                           "select denomination from DENOPARAMETERS " & _
                           " where UPPER(currencycode)='" & If(IsNothing(strCurrencyCode) = True, "", strCurrencyCode.ToUpper.Replace("'", "''")) & "' order by srno" & _
                           ") where rownum<2 "
            Else
                ' This branch compares currencycode without UPPER, and If(strCurrencyCode, "")
                ' turns a Nothing code into an empty string.
                strQuery = "select TOP 1 denomination from DENOPARAMETERS " & _
                           " where currencycode='" & If(strCurrencyCode, "").Replace("'", "''") & "' order by srno"
            End If

            obj = ExecuteScalar(strQuery, True)

            ' When no row matches, retVal is never assigned, so the function returns Nothing.
            If Not IsNothing(obj) Then
                retVal = obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFirstDenomiation", gModuleName, True)
        Finally
            obj = Nothing
        End Try
        GetFirstDenomiation = retVal
    End Function
End Class
