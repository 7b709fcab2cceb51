' Reads and writes rows of the DocumentMaster table using helpers inherited from DataCommon and
' imported from dbHelper. Lookups build SQL text keyed on the Auto column, sometimes narrowed by
' CustBankDocument, and pass it to OpenDataTable or ExecuteScalar. Saving first numbers new rows
' and then lets UpdateDataTable write the table back. Every method except GetDocumentList rethrows
' failures through LANVOVEXError, tagged with the method name and gModuleName.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData.dbHelper
Public Class dDocumentMaster : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDocumentMaster"
    Protected Const TableName As String = "DocumentMaster"

    ''' <summary>
    ''' When sQuery is blank or only spaces, the query selects the row whose Auto equals AutoNo.
    ''' Otherwise sQuery runs as given and AutoNo is ignored. The optional dt is passed on to
    ''' OpenDataTable together with the table name.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim dtTable As DataTable
        Dim strSQL As String
        Try
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery(TableName) & " Where Auto=" & AutoNo
            Else
                strSQL = sQuery
            End If
            dtTable = OpenDataTable(strSQL, dt, TableName)
            GetRecord = dtTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Takes the next free Auto value once, then gives consecutive numbers in row order only to
    ''' rows in the Added state. For example, if the next value is 10 and rows 1 and 3 are new, they
    ''' get 10 and 11, while modified rows keep their Auto. The Boolean returned is
    ''' UpdateDataTable's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lBank As Integer
        Dim dr As DataRow
        Try
            lBank = GetNextAutoNo(TableName)
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lBank
                    lBank += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' There is no Try block, so a failure here reaches the caller without the LANVOVEXError
    ''' wrapping.
    ''' </summary>
    Public Function GetDocumentList() As DataTable
        Dim strSQL As String
        strSQL = "Select Auto,Description From DocumentMaster Order By Auto"
        GetDocumentList = OpenDataTable(strSQL, TableName)
    End Function
    Public Function GetDescription(ByVal AutoNo As Long) As String
        Dim strSQL As String
        Dim objTemp
        GetDescription = ""
        Try
            strSQL = String.Format("SELECT Description FROM DocumentMaster WHERE Auto={0}", AutoNo)
            objTemp = ExecuteScalar(strSQL)
            ' A NULL Description leaves the empty string set above as the result.
            If Not IsDBNull(objTemp) Then
                GetDescription = objTemp
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescription", gModuleName)
        End Try
    End Function
    Public Function GetRecordCustBankDocu(ByVal AutoNo As Integer, ByVal pCustBankDoc As Integer) As DataTable
        Dim dtTable As DataTable
        Dim strSQL As String
        Try

            ' Both conditions must hold, so a row whose Auto matches but whose CustBankDocument
            ' differs returns an empty table.
            strSQL = GetSelectQuery(TableName) & " Where Auto=" & AutoNo & " and CustBankDocument = " & pCustBankDoc & ""

            dtTable = OpenDataTable(strSQL)
            GetRecordCustBankDocu = dtTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordCustBankDocu", gModuleName)
        End Try
    End Function
End Class
