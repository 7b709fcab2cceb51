' Reads and saves rows of the IntRatePickSlab interest-rate slab table, building SQL text by
' concatenation and passing it to the inherited OpenDataTable and UpdateDataTable. GetRecord and
' GetSlabForCode look slabs up by slab key or category, comparing upper-cased values.
' GetSlabForAcMaster instead queries the limit-slab table, joined to categories and PLR rates, and
' picks one row for an amount and a date. The SQL it sends depends on the inherited DBType.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dIntRatePickSlab
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntRatePickSlab"
    Protected Const TableName As String = "IntRatePickSlab"

    Public Function GetRecord(ByRef PrimKey As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String

        Try
            If IsNothing(sQuery) Then
                ' Both sides are upper-cased, so the match ignores case, and single quotes are
                ' doubled to keep the key one literal: o'k becomes 'O''K'.
                sSql = dbHelper.GetSelectQuery(TableName) & " where UPPER(PKSlab) = '" & Replace(PrimKey.ToUpper, "'", "''") & "' "
            Else
                sSql = CType(sQuery, String)
            End If

            GetRecord = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True))
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True))
        End Try
    End Function

    Public Function GetSlabForCode(ByVal pCode As String, Optional ByVal pSearchBaisis As SearchBasisEnum = SearchBasisEnum.NONE) As DataTable
        Dim sSql As String
        Try
            ' With SearchBasisEnum.NONE, or any basis not tested below, no where clause is added
            ' and the whole table is returned.
            sSql = dbHelper.GetSelectQuery(TableName) & "  "
            If pSearchBaisis = SearchBasisEnum.FETCH_BY_COMMONCODE Then
                sSql = sSql & " where UPPER(FKCategory) = '" & Replace(pCode.ToUpper, "'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.FETCH_BY_BASICKEY Then
                sSql = sSql & " where UPPER(PKSlab) = '" & Replace(pCode.ToUpper, "'", "''") & "' "

            ElseIf pSearchBaisis = SearchBasisEnum.FETCH_BY_FULLKEY Then
                ' Mid is 1-based, so the slab key is characters 10 to 14 of the full key:
                ' 123456789ABCDE gives ABCDE, and a key shorter than 10 characters gives an empty
                ' string.
                Dim strPKSlab As String = Mid(pCode, 10, 5)
                sSql = sSql & " where UPPER(PKSlab) = '" & Replace(strPKSlab.ToUpper, "'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.MULTIPLE_CATEGORY Then

                Dim strCategory As String = Left(pCode, 5)
                ' Only the first five characters are kept and matched as a prefix, so CAT01XYZ
                ' selects every category starting with CAT01.
                sSql = sSql & " where UPPER(FKCategory) like '" & Replace(strCategory.ToUpper, "'", "''") & "%' "
            End If
            GetSlabForCode = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetSlabForCode", gModuleName, True))
        End Try
    End Function


    Public Function GetSlabForAcMaster(ByVal pCode As String, ByVal pCurAmt As Decimal, ByVal pForDate As Object) As DataTable
        Dim sSql As String
        Try

            sSql = ""
            If DBType = DataBaseTypeEnum.SQLSERVER Then

                sSql = " Select top 1 " & dbHelper.GetFieldNames("intratepicklmtslab", "a") & " , c.plrrate from " & _
                       " intratepicklmtslab a, intratepickcategory b, PlrRate c "
                ' Mid(pCode, 6) drops the first five characters, and the leading % matches any
                ' FKSlab ending in the rest: ABCDE123 matches slabs ending in 123. Both between
                ' tests include their end values.
                sSql &= " where FKSlab like '%" & Replace(Mid(pCode, 6), "'", "''") & "'  and " & pCurAmt & " between SlabFrom and SlabTo " & _
                        " and b.FkCode = Left(a.PkLmtSlab, 5) " & _
                        " and '" & GetDateStringForSQL(pForDate, False) & "'  between EffFromdate and EffToDate " & _
                        " and a.defaultplrpattern = c.plrno Order By a.Auto "

            ElseIf DBType = DataBaseTypeEnum.ORACLE Then

                sSql = " select * from (Select  " & dbHelper.GetFieldNames("intratepicklmtslab", "a") & " , c.plrrate from intratepicklmtslab a, intratepickcategory b, PlrRate c "
                ' Oracle form of the same query: the inner Order By runs before the outer RowNum <
                ' 2, leaving the lowest-Auto row as top 1 does above. Oracle treats substr start 0
                ' as 1, and here FKSlab is compared upper-cased.
                sSql &= " where UPPER(FKSlab) like '%" & Replace(Mid(pCode.ToUpper, 6), "'", "''") & "' and " & pCurAmt & " between SlabFrom and SlabTo and b.FkCode = substr(a.PkLmtSlab,0, 5) and '" & GetDateStringForSQL(pForDate, False) & "' between EffFromdate and EffToDate and a.defaultplrpattern = c.plrno Order By a.Auto) where RowNum < 2  "
            End If

            GetSlabForAcMaster = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetSlabForAcMaster", gModuleName, True))
        End Try
    End Function


End Class
