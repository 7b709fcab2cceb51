' Reads and saves cheque book indent parameters, held in rows of ChequeBookIndentPara. GetRecord
' finds the row for one combination of branch grade, page count, cheque type, stationery type,
' scheme and series. InsertUpdateRecord writes the caller's changed rows back. GetBranchGrade
' supplies the branch grade list as Code/Name pairs.
Option Strict On
Option Explicit On

Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports Ctlib.clsCommon
Imports Ctlib.ctlDatabase
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dChequeBookIndentPara
    Inherits DataCommon

    'Const Declaration
    Private Const TableName As String = "ChequeBookIndentPara"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookIndentPara"

    Public Function GetRecord(ByVal pBranchGrade As Short, ByVal pPages As Integer, ByVal pChequeType As Short, ByVal pStationaryType As enChqStationaryType, ByVal pSchemeAlpha As String, ByVal pSeries As String) As DataTable
        Dim dt As DataTable
        Dim sQuery As String

        Try
            ' A null ChequeType counts as 0 through the database's null-replacement function. The
            ' two strings are trimmed and their single quotes doubled before they go into the SQL,
            ' then compared with the upper-cased SchemeAlpha and Series columns. The numeric and
            ' enum arguments are joined in as numbers.
            sQuery = dbHelper.GetSelectQuery(TableName) & _
                " where BranchGrade=" & pBranchGrade & " and Pages=" & pPages & " and " & GetIsNullForSQL() & _
                "(ChequeType,0)=" & pChequeType & " and StationaryType=" & pStationaryType & _
                " and UPPER(SchemeAlpha)='" & pSchemeAlpha.Trim.Replace("'", "''") & "' and UPPER(Series)='" & pSeries.Trim.Replace("'", "''") & "'"
            dt = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Rows are written as they stand. No key is assigned here, unlike the Auto numbering
            ' in the delete-history table.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetBranchGrade() As DataTable
        Try
            ' Grade id and description are renamed Code and Name, and the result table is labelled
            ' with this class's table name, not branchGrade.
            Return OpenDataTable("Select GradeId as Code,GradeDesc as Name from branchGrade", TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchGrade", gModuleName, True)
        End Try
    End Function
End Class
