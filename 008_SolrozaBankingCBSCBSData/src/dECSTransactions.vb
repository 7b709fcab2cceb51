' Reads and saves ECSTransactions rows, and computes the next Auto value from the table's current
' maximum by reading through GetRecord.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dECSTransactions : Inherits DataCommon
#Region "Class Data Members"
    Private Const TableName As String = "ECSTransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dECSTransactions"
#End Region

#Region "Class Methods"
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName)
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Passes True as the second argument to UpdateDataTable. Errors are rethrown wrapped, so False
    ''' comes back only when UpdateDataTable itself returns it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim mflag As Boolean = False
        Try
            mflag = UpdateDataTable(dt, True)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try


        Return mflag
    End Function

    ''' <summary>
    ''' Computes max(Auto) plus one, with null replaced by 0. An empty table yields 1, and a highest
    ''' Auto of 41 yields 42. The column alias MandateNo is never read, because the value is taken
    ''' by position.
    ''' </summary>
    Public Function GenerateAutoNo() As Integer
        Dim mdt As DataTable
        Try
            Dim sSQL As String
            sSQL = "select " & GetIsNullForSQL() & "(max(Auto),0) + 1 as MandateNo from ECSTransactions "
            mdt = GetRecord(sSQL)
            If mdt.Rows.Count <> 0 Then
                Return CInt(mdt.Rows(0).Item(0))
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateAutoNo", gModuleName, True)
        Finally
            mdt = Nothing
        End Try

    End Function
#End Region

End Class
