' Reads and saves RiskCategoryParameters, the per-currency settings whose review months are used
' elsewhere for risk reviews. GetRecord matches the currency code without regard to case and
' matches baseType exactly, defaulting to 0. InsertUpdateRecord saves an edited table, numbering
' new rows first only on Oracle.
Option Strict On
Option Explicit On
''' <summary>
'''     Summary description for dRiskCategoryParameters.
''' </summary>
Public Class dRiskCategoryParameters
    Inherits DataCommon

    Private Const TableName As String = "RiskCategoryParameters"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRiskCategoryParameters"

    Public Function GetRecord(ByVal pCurrencyCode As String, Optional ByVal baseType As Short = 0) As DataTable
        Try
            Dim pQuery As String = dbHelper.GetSelectQuery(TableName) & " where UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' and baseType=" & baseType
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' AutoNo is assigned here only on Oracle. It is fetched once at the first added row
            ' and then incremented for each added row. On other database types, added rows reach
            ' UpdateDataTable with whatever AutoNo they already hold.
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                Dim autoNumber As Integer
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        If autoNumber = 0 Then
                            autoNumber = CInt(Me.GetNextAutoNo("RiskCategoryParameters", "AutoNo"))
                        End If
                        dr("AutoNo") = autoNumber
                        autoNumber = autoNumber + 1
                    End If
                Next
            End If
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
