' Reads and writes DocumentMasterMapping rows, which tie a SecurityNature code to twenty document
' slots, Document1Id through Document20Id, each joined to a DocumentMaster Auto value. Rows are
' fetched by Auto or by SecurityNature. New rows are numbered from GetNextAutoNo before
' UpdateDataTable saves them. One query resolves every slot against DocumentMaster so that only
' documents of a requested CustBankDocument kind are kept. Each method rethrows errors through
' LANVOVEXError with the method name and gModuleName.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData.dbHelper

Public Class dDocumentMasterMapping : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDocumentMasterMapping"
    Protected Const TableName As String = "DocumentMasterMapping"
    ''' <summary>
    ''' A blank or whitespace sQuery selects the row whose Auto equals AutoNo. A non-blank sQuery is
    ''' executed unchanged, and AutoNo plays no part. OpenDataTable receives only the SQL and the
    ''' table name here.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim dtTable As DataTable
        Dim strSQL As String
        Try
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery(TableName) & " where Auto=" & AutoNo
            Else
                strSQL = sQuery
            End If
            dtTable = OpenDataTable(strSQL, TableName)
            GetRecord = dtTable
            ' Clearing the local variable does not touch the table already assigned as the return
            ' value.
            dtTable = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The filter is on SecurityNature rather than Auto, so the table can hold several mapping rows
    ''' for one code. As in GetRecord, a non-blank sQuery replaces the built query entirely.
    ''' </summary>
    Public Function GetRecordBySecurityNature(ByVal intSecurityCd As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery(TableName) & " where SecurityNature=" & intSecurityCd
            Else
                strSQL = sQuery
            End If
            GetRecordBySecurityNature = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySecurityNature", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' GetNextAutoNo is read once and then incremented in memory for each Added row, so numbers are
    ''' consecutive within one call. For example, a next value of 4 with two new rows assigns 4 and
    ''' 5. Rows in other states keep their Auto, and the Boolean comes from UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lDocMst As Integer
        Dim dr As DataRow
        Try
            lDocMst = GetNextAutoNo(TableName)
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lDocMst
                    lDocMst += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the mapping rows for intSecurityCd with each of the twenty slot columns replaced by
    ''' a DocumentMaster Auto that passes the CustBankDocument filter. Operator, Supervisor,
    ''' Authorised and Status are copied straight from the mapping row.
    ''' </summary>
    Public Function GetRecordBySecNatBanCustDocu(ByVal intSecurityCd As Short, ByVal pCustBankDoc As Integer) As DataTable

        Dim dtTable As DataTable
        Dim strSQL As String
        Try

            ' Each slot column is a scalar subquery that joins the mapping to DocumentMaster on
            ' that slot and keeps only documents whose CustBankDocument equals pCustBankDoc.
            ' GetIsNullForSQL supplies the database's null-replacement function name, which maps a
            ' NULL dc.Auto to 0. When the slot's document has another CustBankDocument value, the
            ' subquery finds no row and the column is NULL. For example, with security nature 5,
            ' Document1Id 7 of kind 1 and Document2Id 9 of kind 2, calling with pCustBankDoc 1
            ' gives Document1Id 7 and Document2Id NULL.
            strSQL = " select  Auto,Securitynature, " & _
                            "    ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document1Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document1Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document2Id and d.SecurityNature =   " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document2Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document3Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document3Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document4Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document4Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document5Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document5Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document6Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document6Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document7Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document7Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document8Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document8Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document9Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document9Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document10Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document10Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document11Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document11Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document12Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document12Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document13Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document13Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document14Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document14Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document15Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document15Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document16Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document16Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document17Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document17Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document18Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document18Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document19Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document19Id, " & _
                            " ( select " & GetIsNullForSQL() & "(dc.Auto,0) from  DocumentMasterMapping d,DocumentMaster dc " & _
                            " where  dc.Auto = d.Document20Id and d.SecurityNature =  " & intSecurityCd & " and dc.CustBankDocument = " & pCustBankDoc & ") Document20Id, " & _
                            " Operator,Supervisor,Authorised,Status from DocumentMasterMapping where SecurityNature = " & intSecurityCd & " "

            ' The subqueries select mapping rows by SecurityNature rather than by the outer row's
            ' Auto, so each one searches every mapping row for intSecurityCd.
            dtTable = OpenDataTable(strSQL, TableName)

            GetRecordBySecNatBanCustDocu = dtTable
            ' Only the local reference is released; the caller still gets the filled table.
            dtTable = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySecNatBanCustDocu", gModuleName)
        End Try

    End Function

End Class
