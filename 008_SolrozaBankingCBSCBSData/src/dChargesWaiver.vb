' Reads and writes charge waiver rows in the ChargesWaiver table. InsertUpdateRecord numbers each
' new row before saving. GetRecordByAcno_ChgType_Date finds waivers with a zero or null status for
' one account, transaction date and charge type. Its query text depends on the DBType database
' setting. Any failure is rethrown through LANVOVEXError with this module's name.
#Region "Imports"
Imports System.Data
Imports Solroza.Banking.CBS.CBSData.dbHelper
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Imports Solroza.Banking.CBS.CBSData.basGen
#End Region


Public Class dChargesWaiver
    Inherits DataCommon

#Region "Private Constant"
    Private Const TableName As String = "ChargesWaiver"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesWaiver"
#End Region

#Region "Constructors"
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' The default query keys on Auto; a non-blank sQuery is run unchanged.
                sQuery = GetSelectQuery(TableName) & " where auto = " & lgAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The next number is fetched once and then counted up locally, so for a start of 17
            ' three added rows get 17, 18 and 19. Modified and deleted rows keep their Auto value.
            Dim lNextNo As Integer = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = lNextNo
                    lNextNo = lNextNo + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "public Functions"
    Public Function GetRecordByAcno_ChgType_Date(ByVal dblAcNo As Double, ByVal vTrnDate As Date, ByVal iChgType As ChargesEnum) As DataTable
        Try
            Dim strQry As String
            ' SQL Server formats the date with SQLDATEFORMAT under the invariant culture and
            ' returns every match. The other branch uses GetDateStringForSQL and adds RowNum<2,
            ' which keeps at most one row.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strQry = GetSelectQuery("chargeswaiver") + " where acno=" & dblAcNo & " and trndate='" & vTrnDate.ToString(SQLDATEFORMAT(False), System.Globalization.CultureInfo.InvariantCulture) & "' and chargestype=" & iChgType & " and " & GetIsNullForSQL() & "(status,0)=0"
            Else
                strQry = GetSelectQuery("chargeswaiver") + " where acno=" & dblAcNo & " and trndate='" & GetDateStringForSQL(vTrnDate, False) & "' and chargestype=" & iChgType & " and " & GetIsNullForSQL() & "(status,0)=0 and RowNum<2  "
            End If
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcno_ChgType_Date", gModuleName, True)
        End Try
    End Function

#End Region


End Class
