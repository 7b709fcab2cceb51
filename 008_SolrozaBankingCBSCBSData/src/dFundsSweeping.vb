' Handles FundsSweeping instructions that move money from a source account to a destination
' account. It can read one instruction by auto or by a caller's query, list the instructions for a
' source account, and list those valid for transfer to a destination on a working date together
' with the source balances. It can also check whether a live instruction already exists for an
' account pair. InsertUpdateRecord numbers new rows before saving them.
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums

Public Class dFundsSweeping
    Inherits DataCommon

#Region "Private Vars"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFundsSweeping"
    Protected Const TableName As String = "FundsSweeping"
#End Region

#Region "Class Specific Functions"
    'Class Specific Functions

    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        '  Get Single Record based on A Primary Key
        'Optional argument sQuery , if passed can execute a general run query
        Try
            Dim SQry As String
            ' A blank sQuery selects by auto. A Nothing sQuery makes Trim throw, which is rethrown
            ' through LANVOVEXError.
            If sQuery.Trim = "" Then
                SQry = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            Else
                SQry = sQuery
            End If

            Return OpenDataTable(SQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        '  For saving a new or updating an existing record available in the data table
        Try
            Dim PrimKey As Integer
            ' Added rows get consecutive autos from the next auto number, in row order. If it is
            ' 40, two new rows become 40 and 41.
            PrimKey = GetNextAutoNo(TableName)
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    r("auto") = PrimKey
                    PrimKey += 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal vSourceAcno As Double) As DataTable
        'Gets the list of records for the source account
        Try
            Dim SQry As String
            ' No status or authorisation filter is applied, so rows of every status for the source
            ' account are returned.
            SQry = dbHelper.GetSelectQuery("fundssweeping") & " where sourceacno=" & vSourceAcno

            Return OpenDataTable(SQry, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetValidListForTrf(ByVal dblDestAcno As Long, ByVal vWorkingdate As Date) As DataTable
        'Gets the list for the specified criteria
        Try

            ' A row qualifies only if it is authorised, its status is not 9 and the working date
            ' lies between effectivefrom and validupto inclusive. The joins to accounts and
            ' accountmaster add the source account's name, clearbalance, shadowdr and monthminbal
            ' next to the sweep limits.
            Dim sSql As String = "select f.auto,a.acno,a.name,f.destminbal,f.maxamtfortrf,f.inmultipleof,b.clearbalance,b.shadowdr,b.monthminbal" &
                    " from fundssweeping f,accounts a,accountmaster b where a.acno=f.sourceacno and a.acno=b.acno and " &
                    GetIsNullForSQL() & "(f.status,0)<>9 and f.authorised=1" &
                    " and '" & GetDateStringForSQL(vWorkingdate, False) & "' between f.effectivefrom and f.validupto" &
                    " and f.destinationacno=" & dblDestAcno & " order by f.auto"

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForTrf", gModuleName, True)
        End Try
    End Function

    Public Function SweepInstrExists(ByVal dblSourceAcno As Double, ByVal dblDestAcno As Double) As Boolean
        Dim dt As New DataTable
        Try
            Dim sSql As String = dbHelper.GetSelectQuery(TableName) &
                " Where SourceAcno=" & dblSourceAcno &
                " And DestinationAcno=" & dblDestAcno &
                " And " & GetIsNullForSQL() & "(Status,0)<>9"
            dt = OpenDataTable(sSql, TableName, True)
            ' Any row for the pair with a status other than 9 counts, whatever its authorisation
            ' or dates. With no row the function reaches its end and returns the default False.
            If dt.Rows.Count <> 0 Then
                Return True
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SweepInstrExists", gModuleName, True)
        End Try
    End Function
#End Region

End Class
