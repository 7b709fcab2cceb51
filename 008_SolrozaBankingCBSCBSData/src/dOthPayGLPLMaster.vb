' Gives access to OthPayGLPLMaster, which holds per-account settings such as tax applicability,
' tax pattern, clause and certificate numbers keyed by GLPLAcNo. It also looks up the tax patterns
' and vendors used with those settings. Two list queries join the table to Accounts on the account
' number to add the account name, and one of them also adds the currency code. Saves go through
' UpdateDataTable with an extra True argument.
Option Strict Off
Option Explicit On

Public Class dOthPayGLPLMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster"

    Protected Const TableName As String = "OthPayGLPLMaster"

    Public Function GetRecord(ByRef pAcno As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim lQuery As String
            If IsNothing(sQuery) = True Then
                ' pAcno is a Double written straight into the query text; a supplied sQuery object
                ' replaces the lookup and pAcno is then ignored.
                lQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OthPayGLPLMaster where GLPLAcNo = " & pAcno
            Else
                lQuery = sQuery
            End If

            Return OpenDataTable(lQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetListForReport() As DataTable
        Try

            Dim lQuery As String
            ' The inner join drops master rows whose account number has no row in Accounts.
            lQuery = "Select a.GlPlAcNo,b.Name,a.taxpatternno from OthPayGLPLMaster a, Accounts b where a.glplacno = b.acno "

            Return OpenDataTable(lQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReport", gModuleName)
        End Try
    End Function
    Public Function GetListOfAc() As DataTable
        Try

            Dim lQuery As String
            ' Same join as GetListForReport, returning clause and currency code instead of the tax
            ' pattern.
            lQuery = "Select a.GlPlAcNo,b.Name,a.Clause,b.CurrencyCode from OthPayGLPLMaster a, Accounts b where a.glplacno = b.acno "

            Return OpenDataTable(lQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Return UpdateDataTable(rs,True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim ptable As DataTable
            Dim lQuery As String

            ' Rows with status 9 are left out; a null status counts as 0 and is kept.
            lQuery = " Select GlPlAcNo,IsTaxApplicable,TaxPatternNo,Clause,CertificateNo,ReturnFormNo,AcNoForCredit from OthPayGLPLMaster where " & GetIsNullForSQL() & "(status,0) <> 9 "
            ptable = OpenDataTable(lQuery, TableName)
            Return ptable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetListForOthPattern() As DataTable
        Dim lQuery As String = "", lTable As New DataTable
        Try
            ' Reads othpaytaxpattern rather than this class's table, in pattern-number order.
            lQuery = "select PatternNo,PatternDesc from othpaytaxpattern order by PatternNo"

            lTable = OpenDataTable(lQuery, lTable)
            Return lTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForOthPattern", gModuleName)
        End Try
    End Function
    Public Function GetListForVendorMaster() As DataTable
        Dim lQuery As String = "", lTable As New DataTable
        Try
            ' Concatenation and the cast differ by database: Oracle uses || with varchar(5), the
            ' other path uses + with an unsized varchar, both giving text such as "Acme (7)" in an
            ' unaliased second column.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                lQuery = "select Code,Name ||' ('|| cast(code as varchar(5))|| ')' from VendorMaster  order by code"
            Else
                lQuery = "select Code,Name +' ('+ cast(code as varchar)+ ')' from VendorMaster order by code"
            End If

            lTable = OpenDataTable(lQuery, lTable)
            Return lTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForVendorMaster", gModuleName)
        End Try
    End Function
End Class
