Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for DocumentNotRecvLog, the documents recorded as not received against an
''' account, limit and security nature.
''' </summary>
Public Class dDocumentNotRecvLog

    Inherits DataCommon

    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dDocumentNotRecvLog"

    Protected Const TableName = "DocumentNotRecvLog"

    Public Function GetRecord(ByVal AutoNo As Int32, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sQry As String

        Try

            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " where Auto=" & AutoNo
            Else
                sQry = sQuery
            End If

            GetRecord = OpenDataTable(sQry, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim iNextAutoNo As Int32
        Dim drTemp As DataRow

        Try
            ' Do not use the AutoNo like this if the Database is Sql Server 2005 or later versions
            ' Do the following only for Oracle Databases
            ' Generate a new Auto to save
            iNextAutoNo = GetNextAutoNo(TableName)
            ' Set the next AutoNo for the Added rows on the Table, Crystal Report should be given the new Auto No.
            For Each drTemp In dt.Rows
                ' Same numbering as the receive master: only Added rows get an Auto, counting
                ' up one per row from GetNextAutoNo.
                If drTemp.RowState = DataRowState.Added Then
                    drTemp("auto") = iNextAutoNo
                    iNextAutoNo += 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAcno_Limit(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal intLmtNo As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sQry As String

        Try

            ' A non-blank sQuery replaces the built query, and the account and limit are then
            ' ignored.
            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And LimitNo=" & intLmtNo
            Else
                sQry = sQuery
            End If

            GetRecordByAcno_Limit = OpenDataTable(sQry, dt, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecordByAcno_Limit", gModuleName, True)
        End Try

    End Function
    Public Function DeleteRecordsForAccount(ByVal pAcno As Double, ByVal pLimitNo As Int32, ByVal pSecurityNature As Int32) As Boolean
        Dim sQuery As String
        Try
            ' Only rows matching all three of account, limit and security nature are removed.
            ' Other natures on the same limit are kept.
            sQuery = "Delete From DocumentNotRecvLog Where Acno = " & pAcno & " and LimitNo= " & pLimitNo & " and securitynature =" & pSecurityNature

            ExecuteQuery(sQuery, True, 180)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteRecordsForAccount", gModuleName, True)
        End Try
    End Function
End Class
