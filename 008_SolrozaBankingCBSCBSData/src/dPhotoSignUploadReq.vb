Imports System.Data.Common

''' <summary>
''' Data access for PhotoSignUploadReq, the requests to upload a photo or signature (keyed by
''' Auto), used by bPhotoSignUploadReq.
''' </summary>
Public Class dPhotoSignUploadReq
    Inherits DataCommon

    Private Const TableName As String = "PhotoSignUploadReq"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPhotoSignUploadReq"

    ''' <summary>
    ''' The request of this Auto (an empty table with the columns when there is none). A non-blank
    ''' sQuery replaces the lookup.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Dim cmd As DbCommand = Nothing
        Try
            If (sQuery & "").Trim <> "" Then Return OpenDataTable(sQuery, TableName)
            cmd = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE Auto=@Auto")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Auto", System.Data.DbType.Int32, Auto))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cnClose()
            End If
        End Try
    End Function

    ''' <summary>A new request that comes with Auto 0 gets the next Auto here.</summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added AndAlso (IsDBNull(dr("Auto")) OrElse CInt(dr("Auto")) = 0) Then
                    dr("Auto") = GetNextAutoNo(TableName)
                End If
            Next
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
