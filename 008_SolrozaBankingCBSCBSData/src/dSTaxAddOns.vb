' Reads and saves tax add-on rows keyed by tax code, pattern code and add-on item code.
' GetListByTax_PatternCode joins each row to staxmaster for its description and GL account
' columns. GetList and GetRecord return only STaxAddOns columns. InsertUpdateRecord writes the
' edited table back and reports failure as False rather than rethrowing.
Option Strict On

Public Class dSTaxAddOns
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSTaxAddOns"
    Protected Const TableName As String = "STaxAddOns"


    Public Function GetListByTax_PatternCode(ByVal pTaxCode As Short, ByVal pPatternCode As Short) As DataTable
        Dim SQLstr As String
        Try
            ' Each row gets the literal 2 as its status column. Rows whose item code has no
            ' staxmaster match are dropped by the join.
            SQLstr = "select s.taxaddonitemcode,sm.descr,s.rate,s.exemption,2 as status, sm.GlAcNo, sm.RecGLAcNo from STaxAddOns s,staxmaster sm" & _
                    " where s.taxaddonitemcode=sm.code and s.taxcode=" & pTaxCode & " and s.patterncode=" & pPatternCode & " order by s.taxaddonitemcode"

            Return OpenDataTable(SQLstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByTax_PatternCode", gModuleName)
        End Try
    End Function

    Public Function GetRecord(ByVal pTaxCode As Short, ByVal pPatternCode As Short, ByVal pTaxAddOnItemCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim SQLstr As String
        Try
            ' Any non-Nothing sQuery is converted with CStr and replaces the built query, and the
            ' three key parameters are then unused.
            If IsNothing(sQuery) Then
                SQLstr = "Select " & dbHelper.GetFieldNames(TableName) & " from STaxAddOns where taxcode=" & pTaxCode & " and PatternCode=" & pPatternCode & " and TaxAddOnItemCode=" & pTaxAddOnItemCode
            Else
                SQLstr = CStr(sQuery)
            End If
            Return OpenDataTable(SQLstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            ' The exception is discarded, so callers see only False and no error detail.
            Return False
        End Try
    End Function

    Public Function GetList(ByVal pTaxCode As Short, ByVal pPatternCode As Short) As DataTable
        Dim SQLstr As String
        Try
            SQLstr = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM STaxAddOns WHERE TaxCode=" & pTaxCode & " AND PatternCode=" & pPatternCode & " ORDER BY TaxAddOnItemCode"
            Return OpenDataTable(SQLstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
