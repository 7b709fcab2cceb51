' Reads and writes FriTransMaster rows. It can fetch one row by Auto, list every row, list rows
' with IsReverse shown as Yes or No, and list rows joined to account types for integrity checks.
' Saving goes through UpdateDataTable, deletion is by Auto, and GetNextSrNo supplies the next
' number. Every failure is rethrown through LANVOVEXError, tagged with a method name and
' gModuleName.
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums

Public Class dFriTransMaster
    Inherits DataCommon

#Region "Private Vars"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFriTransMaster"
    Protected Const TableName As String = "FriTransMaster"
#End Region

#Region "List/GetList Functions"
    ''' <summary>
    ''' When sQuery is supplied it replaces the built query completely and PrimKey is ignored. The
    ''' result table is still named FriTransMaster.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        'For a record in Fri Trans Master Table.  
        Try
            Dim SQry As String
            If IsNothing(sQuery) Then
                SQry = dbHelper.GetSelectQuery(TableName) & " where Auto = " & PrimKey
            Else
                SQry = sQuery
            End If
            Return OpenDataTable(SQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Which rows are inserted, updated or deleted depends on each row's RowState. No Auto is
    ''' assigned here, so added rows must already carry one, for example from GetNextSrNo.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        'For saving a new or updating an existing record 
        'available in the data set. 
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True even when no row had that Auto. Any failure is rethrown through LANVOVEXError, so
    ''' the caller gets an exception rather than False.
    ''' </summary>
    Public Function DeleteRecord(ByVal auto_Renamed As Integer) As Boolean
        'For deleting a single record
        Try
            Dim SQry As String = "delete from FriTransMaster where Auto = " & auto_Renamed
            ExecuteQuery(SQry, True, 180)
            Return True
        Catch ex As Exception
            DeleteRecord = False
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        'For getting a list of all the records in Fri Trans Master Table
        Try
            Dim sQry As String
            Dim rs As DataTable

            sQry = dbHelper.GetSelectQuery(TableName)

            rs = OpenDataTable(sQry, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListYN() As DataTable

        Try
            Dim No, Yes As String
            Dim rs As DataTable
            No = "No"
            Yes = "Yes"
            ' IsReverse 0 becomes 'No' and every other value becomes 'Yes'. A null IsReverse does
            ' not equal 0, so it also shows as 'Yes'. The returned IsReverse column is text, not a
            ' number.
            Dim sQry As String = " select Auto,TransferIndicator,FromAcno,toAcno,case when IsReverse = 0 then  '" & No &
                                "' else  '" & Yes & "' end as IsReverse from FriTransMaster "
            rs = OpenDataTable(sQry, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    Public Function GetNextSrNo() As Integer
        Try
            ' The number comes from a new DataCommon instance, not from this object, and is looked
            ' up by the FriTransMaster table name.
            Dim dAll As New DataCommon
            Return dAll.GetNextAutoNo(TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListForIntegrityCheck() As DataTable
        Try

            ' This is an inner join on FromAcno = GLAccountNumber. A row whose FromAcno matches no
            ' account type is left out, and one that matches several account types appears once
            ' per match. Rows come back ordered by basetype.
            Dim sSql As String = "select a.basetype," & dbHelper.GetFieldNames(TableName, "f") &
                    " from fritransmaster f,accounttype a Where f.fromacno = a.GLAccountNumber Order By a.basetype"
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            GetListForIntegrityCheck = Nothing
            Throw LANVOVEXError(ex, "GetListForIntegrityCheck", gModuleName, True)
        End Try
    End Function

#End Region

End Class
