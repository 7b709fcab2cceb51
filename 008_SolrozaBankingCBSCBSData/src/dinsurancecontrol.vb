Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for insurancecontrol, one row of amount slabs, reserve GLs and percentages per
''' InsuranceType.
''' </summary>
Public Class dinsurancecontrol
    Inherits DataCommon

    Private Const TableName As String = "insurancecontrol"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dinsurancecontrol"

    ''' <summary>
    ''' A non-blank sQuery is run exactly as given; otherwise the row of this InsuranceType is read.
    ''' The table holds no date, so pDate does not narrow the read.
    ''' </summary>
    Public Function GetRecord(ByVal intInsuranceType As Integer, ByVal pDate As Date, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery IsNot Nothing AndAlso sQuery.Trim <> "" Then Return OpenDataTable(sQuery, TableName)
            Dim cmd As DbCommand = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE InsuranceType=@InsuranceType")
            cmd.Parameters.Add(GetDBParameter(cmd, "@InsuranceType", System.Data.DbType.Int32, intInsuranceType))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Return OpenDataTable(dbHelper.GetSelectQuery(TableName) & " ORDER BY InsuranceType", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
