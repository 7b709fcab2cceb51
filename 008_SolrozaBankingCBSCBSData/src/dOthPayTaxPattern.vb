' Reads and saves rows of the OthPayTaxPattern table through the inherited DataCommon helpers.
' Each query method builds a SQL string, hands it to OpenDataTable and returns the resulting
' DataTable. InsertUpdateRecord numbers newly added rows before passing the table to
' UpdateDataTable. Pattern-number lookups compare upper-cased values and double any single quotes
' in the input, three of the lookups skip rows whose status is 9, and date lookups compare
' EffectiveTo with a date formatted by GetDateStringForSQL. Every failure is rethrown as the
' exception built by basGen.LANVOVEXError from the method and module names.
Imports Solroza.Banking.CBS.Functions
Public Class dOthPayTaxPattern
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOthPayTaxPattern"
    Protected Const TableName As String = "OthPayTaxPattern"

    ''' <summary>
    ''' When sQuery is supplied it replaces the whole statement, so pAuto is ignored and the
    ''' caller's SQL runs as given.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Short, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim rs As DataTable
            Dim sSql As String

            If IsNothing(sQuery) Then
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from OthPayTaxPattern where auto = " & pAuto
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs

        Catch ex As Exception


            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try


    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim bSuccess As [Boolean]
            ' The next number is fetched once, and each row in the Added state then takes
            ' consecutive values. For example, a next number of 41 with two added rows gives 41
            ' and 42, while modified or deleted rows keep their existing auto.
            Dim dblNextno As Double = GetNextAutoNo(TableName)

            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("auto") = dblNextno
                    dblNextno = dblNextno + 1
                End If
            Next

            bSuccess = UpdateDataTable(rs, True)
            Return bSuccess
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim rs As DataTable
        Try
            ' GetIsNullForSQL supplies the null function applied to (status,0), so a null status
            ' counts as 0 and passes the test; only rows with status 9 are left out.
            Dim sSql As String = " Select " & dbHelper.GetFieldNames(TableName) & " from OthPayTaxPattern where " & GetIsNullForSQL() & "(status,0) <> 9 or status is null"
            rs = OpenDataTable(sSql, TableName, True)
            ' An empty result comes back as Nothing rather than as an empty table, so callers have
            ' to test for Nothing.
            If rs Is Nothing Or rs.Rows.Count = 0 Then
                Return Nothing
            Else
                Return rs
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
            ' Clearing the local variable here does not affect the caller, because the returned
            ' reference was already taken when Return ran.
            rs = Nothing
        End Try
    End Function


    Public Function GetListForPatternNo(ByVal pPatternNo As String) As DataTable
        Try
            ' Both sides are upper-cased, so the match ignores case. Doubling single quotes keeps
            ' a value such as A'B inside the SQL literal as A''B.
            Dim sSql As String = " Select " & dbHelper.GetFieldNames(TableName) & " from OthPayTaxPattern where " & GetIsNullForSQL() & "(status,0) <> 9 and UPPER(PatternNo) = '" & pPatternNo.ToUpper.Replace("'", "''") & "' "
            Dim rs As DataTable
            rs = OpenDataTable(sSql, TableName, True)
            Return rs

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListForPatternNo", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Returns rows for the trimmed pattern number whose EffectiveTo is strictly later than
    ''' vEffectiveFrom; a pattern number of Nothing becomes an empty string. No status filter
    ''' applies here.
    ''' </summary>
    Public Function GetRecordByConditional(ByVal strPatternNo As String, ByVal vEffectiveFrom As Object) As DataTable
        Try
            Dim rs As DataTable

            Dim sSql As String
            If strPatternNo Is Nothing Or strPatternNo Is DBNull.Value Then
                strPatternNo = ""
            Else
                strPatternNo = strPatternNo.Trim
            End If
            sSql = "select " & dbHelper.GetFieldNames(TableName) & " from  OthPayTaxPattern where UPPER(PatternNo) = '" & strPatternNo.ToUpper.Replace("'", "''") & "' and EffectiveTo >'" & GetDateStringForSQL(vEffectiveFrom, False) & "'"
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecordByConditional", gModuleName, True)

        End Try
    End Function

    Public Function GetValidPatternList(ByVal vrWorkingDate As Object) As DataTable

        Try
            Dim rs As DataTable
            Dim sSql As String
            ' DISTINCT covers the pair of PatternNo and upper-cased description, so one pattern
            ' number with two descriptions yields two rows. An EffectiveTo equal to the working
            ' date still counts here because of >=, unlike the strict > used in
            ' GetRecordByConditional. No status filter is applied.
            sSql = "select distinct(PatternNo),UPPER(PatternDesc) PatternDesc " & _
                    "from OthPayTaxPattern " & _
                    "where EffectiveTo>='" & GetDateStringForSQL(vrWorkingDate, False) & "'"
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetValidPatternList", gModuleName, True)

        End Try


    End Function
    Public Function GetRsByPatternNo(ByVal pPatternNo As String) As DataTable
        Try
            Dim rs As DataTable
            Dim sSql As String
            ' The parentheses keep the status test inside the pattern condition; without them the
            ' OR would return every row with a null status regardless of pattern number.
            sSql = " Select " & dbHelper.GetFieldNames(TableName) & _
              " from OthPayTaxPattern where UPPER(PatternNo) = '" & pPatternNo.ToUpper.Replace("'", "''") & "' and (" & GetIsNullForSQL() & "(status,0) <> 9 or status is null) "

            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRsByPatternNo", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as GetRecordByConditional, but matches on STaxPatternNo instead of
    ''' PatternNo.
    ''' </summary>
    Public Function GetRecordForSTax(ByVal strsPatternNo As String, ByVal vEffectiveFrom As Object) As DataTable


        Try
            Dim rs As DataTable
            Dim sSql As String

            If strsPatternNo Is Nothing Or strsPatternNo Is DBNull.Value Then
                strsPatternNo = ""
            Else
                strsPatternNo = strsPatternNo.Trim
            End If

            sSql = "select " & dbHelper.GetFieldNames(TableName) & " from  OthPayTaxPattern where UPPER(STaxPatternNo) = '" & strsPatternNo.ToUpper.Replace("'", "''") & "' and EffectiveTo >'" & GetDateStringForSQL(vEffectiveFrom, False) & "'"
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordForSTax", gModuleName, True)
        End Try
    End Function

End Class
