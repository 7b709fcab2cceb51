' Reads and saves cheque image rows in ctsimgdetails, each tied to a CTS detail row through
' MasterId. Saving numbers rows the same way as the CTSDetails data class: new rows get
' consecutive Auto values from GetNextAutoNo before UpdateDataTable writes the table. Failures are
' rethrown through basGen.LANVOVEXError.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Utils.DBCommon
Imports Solroza.Banking.CBS.Utils
Public Class dctsimgdetails
    Inherits DataCommon

#Region " Class Methods "

    Const TableName As String = "ctsimgdetails"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dctsimgdetails"

    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where Auto= " & pAutoNo
            Return MyBase.OpenDataTable(strSql, TableName, True)
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only Added rows are numbered. If GetNextAutoNo yields 10 and two rows are new, they receive
    ''' 10 and 11.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim maxAuto As Integer = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = maxAuto
                    maxAuto = maxAuto + 1
                End If
            Next
            Return MyBase.UpdateDataTable(dt, True)
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every image row whose MasterId equals the given CTS detail Auto, the same key that
    ''' CheckImageUploadPending joins on.
    ''' </summary>
    Public Function GetCTSImgRecord(ByVal ctsAuto As Integer) As DataTable
        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where MasterId= " & ctsAuto
            Return MyBase.OpenDataTable(strSql, TableName, True)
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "GetCTSImgRecord", gModuleName, True)
        End Try
    End Function
#End Region

End Class
