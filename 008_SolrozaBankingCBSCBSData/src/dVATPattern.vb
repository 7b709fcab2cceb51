' Reads and writes VAT pattern rows through the DataCommon helpers. Each query method builds a SQL
' string, passes it to OpenDataTable and returns the resulting DataTable. InsertUpdateRecord
' numbers new rows before UpdateDataTable saves them. Every method wraps failures with
' LANVOVEXError, tagged with a method name and the module name. Lookups by pattern number compare
' upper-cased text, so matching ignores case, and the VATTaxPattern reads filter EffectiveTo
' against a caller date.
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Data.OleDb
Public Class dVATPattern
    Inherits DataCommon 
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVATPattern"
    Protected Const TableName As String = "VATPattern"
    Public Function GetRecord(ByRef pAuto As Int16, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable

        Try
            Dim sSQL As String

            ' When sQuery is supplied, its text runs as is and pAuto is ignored; otherwise the row
            ' whose auto equals pAuto is fetched.
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from VATPattern where auto = " & pAuto
            Else
                sSQL = CStr(sQuery)
            End If


            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Try
            Dim dblAuto As Double
            ' GetNextAutoNo is read once and then counted up locally, so if it returns 41 and two
            ' rows are Added, they get 41 and 42, while modified and deleted rows keep their auto
            ' values.
            dblAuto = GetNextAutoNo(TableName)

            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = dblAuto
                    dblAuto = dblAuto + 1
                End If
            Next
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sSQL As String

            ' Rows with status 9 are left out, and a null status becomes 0 under the null
            ' function, so those rows are kept.
            sSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from VATPattern where (" & GetIsNullForSQL() & "(status,0) <> 9 or status  is null) "
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetListForPatternNo(ByVal pPatternNo As String) As DataTable
        Try
            Dim sSQL As String

            ' Single quotes are doubled so the pattern number stays inside the string literal.
            sSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from VATPattern where " & GetIsNullForSQL() & "(status,0) <> 9 and UPPER(PatternNo) = '" & pPatternNo.ToUpper().Replace("'", "''") & "' "
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNo", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordByConditional(ByVal strPatternNo As String, ByVal vEffectiveFrom As Object) As DataTable
        Try
            Dim sSQL As String

            ' EffectiveTo must be strictly later than the given date, so a row ending on that date
            ' is not returned; a vEffectiveFrom that CDate cannot convert ends in the wrapped
            ' error.
            sSQL = "select " & dbHelper.GetFieldNames("Vatpattern") & "  from  Vatpattern where UPPER(PatternNo) = '" & strPatternNo.ToUpper().Replace("'", "''") & "' and EffectiveTo >'" & GetDateStringForSQL(CDate(vEffectiveFrom), False) & "'"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByConditional", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordByConditionalTaxPattern(ByVal strPatternNo As String, ByVal vEffectiveFrom As Object) As DataTable
        Try
            Dim sSQL As String

            sSQL = "select * from  VATTaxPattern where UPPER(PatternNo) = '" & strPatternNo.ToUpper().Replace("'", "''") & "'  and EffectiveTo >'" & GetDateStringForSQL(CDate(vEffectiveFrom), False) & "'"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByConditional", gModuleName, True)
        End Try
    End Function
    Public Function GetValidPatternList(ByVal vrWorkingDate As Object) As DataTable
        Try
            Dim sSQL As String
            ' The test here is >=, so a pattern ending on the working date still counts; DISTINCT
            ' applies to the PatternNo and PatternDesc pair, so one number with two descriptions
            ' gives two rows.
            sSQL = "select distinct(PatternNo),PatternDesc from VATTaxPattern  where EffectiveTo>='" & GetDateStringForSQL(CDate(vrWorkingDate), False) & "'"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", gModuleName, True)
        End Try
    End Function

    Public Function GetRsByPatternNo(ByVal pPatternNo As String) As DataTable
        Try
            Dim sSQL As String

            sSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from VATPattern where UPPER(PatternNo) = '" & pPatternNo.ToUpper().Replace("'", "''") & "'  and (" & GetIsNullForSQL() & "(status,0) <> 9 or status is null) "
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsByPatternNo", gModuleName, True)
        End Try
    End Function

End Class
