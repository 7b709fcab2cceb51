Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System
Imports Solroza.Banking.CBS.Cache

Public Class dCustomerChangeHistory
    Inherits DataCommon

    'Table used by this component
    Const TableName As String = "CustomerChangeHistory"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerChangeHistory"
    '*------------------------------------------------------------------------------*
    '*  Name        :     GetRecord                                                 *
    '*  Description :     Returns a recordset based on the query. If query is not  *
    '*                    passed, the procedure assumes Auto No to be passed       *
    '*                    to it, reads the record with that Auto No and returns    *
    '*                    the recordset.                                           *
    '*------------------------------------------------------------------------------*
    Public Function GetRecord(ByVal lngAutoNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try

            ' A blank or whitespace-only query is replaced with the Auto lookup, and the caller's
            ' variable receives that query.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) + " where auto = " + CStr(lngAutoNo)
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    
    '*------------------------------------------------------------------------------*
    '*  Name        :     InsertUpdateRecord                                        *
    '*  Description :     Inserts a new record into CustomerChangeHistory table    *
    '*                    if passed recordset is a new record or updates record to *
    '*                    the database if the record already exists.You can detect *
    '*                    if record is already present by checking for Auto No.    *
    '*------------------------------------------------------------------------------*
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim nextAuto As Integer
        Dim retval As Boolean
        Dim row As DataRow

        Try
            ' Numbers for new rows are taken once and then counted up locally. If the next number
            ' is 101 and three rows are new, they get 101, 102 and 103.
            nextAuto = Me.GetNextAutoNo(TableName)

            For Each row In dt.Rows
                ' Only added rows get a number. Modified rows keep their existing Auto, so the
                ' same table can hold both inserts and updates.
                If row.RowState = DataRowState.Added Then
                    row("Auto") = nextAuto
                    nextAuto = nextAuto + 1

                End If
            Next
            retval = Me.UpdateDataTable(dt, True)
            
            Return retval

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function
    Public Function GetListForAuthorisation() As DataTable
        Try
            Dim sqlStr As String = "select c.auto,c.oldcustno,c.newcustno,c.entrydate,u.alphacode  " & _
                                    "from users u,customerchangehistory c " & _
                                    "where c.operator=u.code  and c.authorised=0 and  " & _
                                    GetIsNullForSQL() & "(c.status,0)<>9"

            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function
End Class
