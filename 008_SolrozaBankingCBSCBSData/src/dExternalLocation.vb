' Reads and saves ExternalLocation rows, which hold a description for each alpha code and language
' id. Lookups compare codes case-insensitively. GetList returns each en-US code with its
' description in the language of the current thread culture where such a row exists. Saving passes
' the table straight to UpdateDataTable without assigning any key numbers.
Imports System.Data.OracleClient

Public Class dExternalLocation
    Inherits DataCommon


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dExternalLocation"
    Protected Const TableName As String = "ExternalLocation"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetRecord(ByVal pAlphaCode As String, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strQuery As String
            If sQuery.Trim = "" Then
                ' Both sides are trimmed and upper-cased and quotes in the code are doubled, so an
                ' input of " ab " finds a stored "AB".
                strQuery = dbHelper.GetSelectQuery(TableName) & " Where Rtrim(Ltrim(UPPER(AlphaCode)))='" & Replace(pAlphaCode.Trim.ToUpper, "'", "''") & "'"
            Else
                strQuery = sQuery
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim pCultureInfo As System.Globalization.CultureInfo
        Dim pLanguageId As String = ""
        Try
            pCultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            pLanguageId = pCultureInfo.TextInfo.CultureName

            Dim strSql As String
            ' The en-US rows form the base list, and a self left join looks for the same code in
            ' the culture's language; when none exists, the description falls back to the en-US
            ' one. Example: under fr-FR, a code with an FR-FR row shows that text and a code
            ' without one shows the en-US text.
            strSql = "select f1.AlphaCode," & GetIsNullForSQL() & "(f2.Descr,f1.descr) AS descr from ExternalLocation f1 left outer join ExternalLocation f2 on UPPER(f1.alphacode)=UPPER(f2.alphacode) and UPPER(f2.langid)='" & pLanguageId.Trim.ToUpper & "' Where UPPER(f1.langid)='EN-US'"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
            pCultureInfo = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
