' Maintains the slab rows of service-tax charge patterns, where each pattern is identified by a
' tax code and pattern code and its rows are ordered by slab number. Read methods return a
' pattern's rows, an empty table with the same columns for new entries, distinct pattern names and
' a single pattern's name. InsertUpdateRecord fills in missing auto, pattern and slab numbers on
' added rows, taking pattern and slab numbers from the private max-plus-one queries. It then saves
' the whole table with UpdateDataTable.
Imports System.Data.OracleClient
Public Class dSTaxPatterns
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSTaxPatterns"
    Protected Const TableName As String = "STaxPatterns"

    Public Function GetListByTaxCode_PatternCode(ByVal pTaxCode As Int16, ByVal pPatternCode As Int16) As DataTable
        Try
            ' Returns every slab of one pattern sorted by slab number, together with its validity
            ' dates and rate columns.
            Dim query As String = "select auto,taxcode,patterncode,patternname,validfrom,validto,slab,fromrs,tors,flat,base,minimum,partof,charge,percentage,round,maximum,exemption from STaxPatterns where taxcode=" & pTaxCode & " and patterncode=" & pPatternCode & " order by slab"
            GetListByTaxCode_PatternCode = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByTaxCode_PatternCode", gModuleName)
        End Try
    End Function
    Public Function GetEmptyListByTaxCode_PatternCode() As DataTable
        Try
            ' The always-false condition returns no rows but the full column layout, so new slab
            ' rows can be added to it and later saved through InsertUpdateRecord.
            Dim query As String = "select auto,taxcode,patterncode,patternname,validfrom,validto,slab,fromrs,tors,flat,base,minimum,partof,charge,percentage,round,maximum,exemption from STaxPatterns where 1=2"
            GetEmptyListByTaxCode_PatternCode = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptyListByTaxCode_PatternCode", gModuleName)
        End Try
    End Function

    Public Function GetDistinctPatternList(ByVal pTaxCode As Int16) As DataTable
        Try
            Dim query As String
            ' On Oracle the names are uppercased, so case variants of one pattern name there yield
            ' a single row.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                query = "select distinct patterncode,UPPER(patternname) patternname from STaxPatterns where taxcode=" & pTaxCode & " order by patterncode"
            Else
                query = "select distinct patterncode,patternname from STaxPatterns where taxcode=" & pTaxCode & " order by patterncode"
            End If

            GetDistinctPatternList = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistinctPatternList", gModuleName)
        End Try
    End Function


    Public Function GetRecord(ByVal pAuto As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim query As String
            If IsNothing(sQuery) Then
                ' A query passed in replaces this default, and pAuto is then ignored.
                query = "Select " & GetFieldNames(TableName) & " from STaxPatterns where auto = " & pAuto
            Else
                query = sQuery
            End If
            GetRecord = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Auto numbers for added rows start at GetNextAutoNo's value and increase by one per
            ' added row.
            Dim mAutoNo As Double = GetNextAutoNo(TableName)
            Dim PatternCode, Slab As Int16
            Dim dr As DataRow
            Dim lastSlab As New System.Collections.Generic.Dictionary(Of String, Integer)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = mAutoNo
                    mAutoNo += 1


                    ' A null pattern code or slab is treated as 0, which means the value must be
                    ' generated.
                    PatternCode = IIf(IsDBNull(dr("PatternCode")) = True, 0, dr("PatternCode"))
                    Slab = IIf(IsDBNull(dr("Slab")) = True, 0, dr("Slab"))
                    If PatternCode = 0 Then
                        ' GetNextPatternCode reads only saved rows, so several added rows of one
                        ' new pattern each get the same next code, such as 4 when codes 1 to 3 are
                        ' saved.
                        dr("PatternCode") = GetNextPatternCode(dr("TaxCode"))
                    End If
                    If Slab = 0 Then
                        ' This runs after the pattern code is set, so the slab is numbered within
                        ' that pattern; a new pattern starts at 1.
                        ' Rows of one pattern added together count up from the first.
                        dr("Slab") = NextNumberInSave(lastSlab, dr("TaxCode") & "|" & dr("PatternCode"), Function() GetNextSlabID(dr("TaxCode"), dr("PatternCode")))
                    End If
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Private Function GetNextPatternCode(ByVal pTaxCode As Int16) As Int16
        Try
            ' Example: with saved pattern codes 1 and 2 for this tax code the query returns 3, and
            ' with none the null-replacing function makes it 0 + 1 = 1.
            Dim tTable As DataTable = OpenDataTable("select " & GetIsNullForSQL() & "(max(patterncode),0)+ 1 as NewValue from STaxPatterns where taxcode=" & pTaxCode)
            If tTable.Rows.Count > 0 Then
                ' The null and empty-result checks fall back to 1 as well.
                GetNextPatternCode = IIf(IsDBNull(tTable.Rows(0).Item(0)) = True, 1, tTable.Rows(0).Item(0))
                Exit Function
            End If
            GetNextPatternCode = 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextPatternCode", gModuleName)
        Finally

        End Try
    End Function

    Private Function GetNextSlabID(ByVal pTaxCode As Int16, ByVal pPatternCode As Int16) As Int16
        Try
            Dim tTable As DataTable
            Try

                ' This follows the same max-plus-one rule as pattern codes but is scoped to one
                ' tax code and pattern code, so saved slabs 1 to 3 give 4.
                tTable = OpenDataTable("select " & GetIsNullForSQL() & "(max(slab),0)+ 1 as NewValue from STaxPatterns where taxcode=" & pTaxCode & " and patterncode=" & pPatternCode)
                If tTable.Rows.Count > 0 Then
                    GetNextSlabID = IIf(IsDBNull(tTable.Rows(0).Item(0)) = True, 1, tTable.Rows(0).Item(0))
                    Exit Function
                End If
                GetNextSlabID = 1
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetNextSlabID", gModuleName)
            End Try
        Finally

        End Try
    End Function

    Public Function GetPatternName(ByVal pTaxCode As Int16, ByVal pPatternCode As Int16) As String
        Try

            Dim query As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle has no TOP, so the first row is taken with a ROWNUM filter around a
                ' subquery. When a pattern has several rows, whichever row comes first is used.
                query = "select * from (select patternname from STaxPatterns where taxcode=" & pTaxCode & " and patterncode=" & pPatternCode & " ) where rownum < 2"
            Else
                query = "select top 1 patternname from STaxPatterns where taxcode=" & pTaxCode & " and patterncode=" & pPatternCode
            End If

            Dim tTable As DataTable = OpenDataTable(query)

            If tTable.Rows.Count > 0 Then
                ' The name is trimmed, and a null name or no matching row gives an empty string.
                GetPatternName = If(IsDBNull(tTable.Rows(0).Item(0)) = True, "", Trim(tTable.Rows(0).Item(0)))
                Exit Function
            End If

            GetPatternName = ""
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatternName", gModuleName)
        Finally

        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            ' Lists every pattern row, one per slab, so each pattern name appears once for each of
            ' its slabs.
            Dim query As String = "select auto,patternname from STaxPatterns order by Auto"
            GetList = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
