' Binds DataCommon to the Dummy table with naming constants and no methods.
#Region " Imports "

#End Region

Public Class dDummy
    Inherits DataCommon

#Region " Class Constants "

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDummy"
    Protected Const TableName As String = "Dummy"

#End Region


End Class
