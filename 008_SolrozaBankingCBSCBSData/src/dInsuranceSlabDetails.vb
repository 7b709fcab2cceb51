''' <summary>
''' Reads and saves insurance slab rows, which are grouped by account, limit number, security code
''' and security serial number and numbered within each group by SerialNo. The read methods select
''' one group, ordered by SerialNo, or a single slab. They differ in columns: the full row, the key
''' columns only, or the full row plus a risk-factor description for expiry letters.
''' InsertUpdateRecord fills SerialNo on new rows through NextNumberInSave, passing it a per-save
''' dictionary and a deferred call to GetNextSerialNo. It then saves with UpdateDataTable. Failures
''' are wrapped with LANVOVEXError and rethrown.
''' </summary>
Public Class dInsuranceSlabDetails
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsuranceSlabDetails"
    Protected Const TableName As String = "InsuranceSlabDetails"
    '*****************************Insert your source code here to override the default methods**************************************************
    Public Function GetListForDisplay(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Try
            sSQL = GetSelectQuery(TableName) & " Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecurityCode=" & pSecurityCode & " And SecuritySrNo=" & pSecuritySrNo & " Order By SerialNo"
            myTable = OpenDataTable(sSQL, TableName)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDisplay", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Try
            ' Selects only the five key columns, for callers that need to identify slabs but not
            ' read their details.
            sSQL = "Select Acno,LimitNumber,SecurityCode,SecuritySrNo,SerialNo From InsuranceSlabDetails Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecurityCode=" & pSecurityCode & " And SecuritySrNo=" & pSecuritySrNo & " Order By SerialNo"
            myTable = OpenDataTable(sSQL, TableName)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetRecord(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short, ByVal pSerialNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Try
            ' A caller-supplied sQuery is run as given, and the key parameters are ignored.
            If IsNothing(sQuery) Then
                sSQL = GetSelectQuery(TableName) & " Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecurityCode=" & pSecurityCode & " And SecuritySrNo=" & pSecuritySrNo & " And SerialNo=" & pSerialNo
            Else
                sSQL = CType(sQuery, String)
            End If
            myTable = OpenDataTable(sSQL, TableName)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Lives for one save call only. It is handed to NextNumberInSave together with each
            ' new row's group key.
            Dim nextSerials As New System.Collections.Generic.Dictionary(Of String, Integer)
            For Each r As DataRow In rs.Rows
                If r.RowState = DataRowState.Added Then
                    ' A null key column is treated as 0, both in the group key and in the serial
                    ' lookup.
                    Dim nAcno As Double = IIf(IsDBNull(r("Acno")), 0, r("Acno"))
                    Dim nLimitNumber As Short = IIf(IsDBNull(r("LimitNumber")), 0, r("LimitNumber"))
                    Dim nSecurityCode As Short = IIf(IsDBNull(r("SecurityCode")), 0, r("SecurityCode"))
                    Dim nSecuritySrNo As Short = IIf(IsDBNull(r("SecuritySrNo")), 0, r("SecuritySrNo"))
                    ' Joins the four group columns, for example Acno 1001, LimitNumber 2,
                    ' SecurityCode 3, SecuritySrNo 1 give "1001|2|3|1". New rows of the same group
                    ' therefore share one key in nextSerials.
                    Dim sKey As String = nAcno & "|" & nLimitNumber & "|" & nSecurityCode & "|" & nSecuritySrNo
                    ' The lambda defers the database lookup, so GetNextSerialNo runs only if
                    ' NextNumberInSave invokes it.
                    r("SerialNo") = NextNumberInSave(nextSerials, sKey, Function() GetNextSerialNo(nAcno, nLimitNumber, nSecurityCode, nSecuritySrNo))
                End If
            Next
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetNextSerialNo(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As Short
        Dim myTable As DataTable
        Try
            ' Computes the next serial within one group only. For example, existing serials 1 to 4
            ' give 5. A group with no rows yields NULL from max(), and 1 is returned.
            myTable = OpenDataTable("select max(SerialNo)+ 1 as NewValue From InsuranceSlabDetails Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecurityCode=" & pSecurityCode & " And SecuritySrno=" & pSecuritySrNo)

            If myTable.Rows.Count > 0 Then
                Return IIf(IsDBNull(myTable.Rows(0).Item(0)), 1, myTable.Rows(0).Item(0))
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNo", gModuleName, True)
        Finally
            myTable = Nothing
        End Try
    End Function
    'For Insurance Expire Letter
    Public Function GetListForInsuranceExpireLetter(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Try
            ' The left outer join keeps slabs with no matching risk-factor code, leaving
            ' RiskFactorName null. Status 9 rows are excluded, and a null status counts as 0 and
            ' is kept.
            sSQL = "select " & GetFieldNames(TableName, "i") & ", r.RiskFactorName from InsuranceSlabDetails i left outer join (" & GetSubQueryForLangDesc("RiskFactor", "Descr", "RiskFactorName", "Code") & ") r  on i.riskfactor=r.code Where i.Acno=" & pAcno & " And i.LimitNumber=" & pLimitNumber & " And i.SecurityCode=" & pSecurityCode & " And i.SecuritySrNo=" & pSecuritySrNo & " and " & GetIsNullForSQL() & "(i.Status,0) <> 9 Order By i.SerialNo"
            myTable = OpenDataTable(sSQL, TableName)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForInsuranceExpireLetter", gModuleName, True)
        End Try
    End Function
End Class
