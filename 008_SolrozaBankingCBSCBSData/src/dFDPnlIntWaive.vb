' Stores penal-interest waiver rows in the FDPnlIntWaive table and looks them up by account and
' deposit number, by auto number, or as whole lists. Each read builds a select from
' dbHelper.GetSelectQuery, adds a where clause and passes it to OpenDataTable. Writes number the
' new rows before UpdateDataTable saves the table. Every failure is rethrown through LANVOVEXError
' with the method name and this module's name.
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dFDPnlIntWaive
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDPnlIntWaive"
    Protected Const TableName As String = "FDPnlIntWaive"

    ''' <summary>
    ''' A non-blank sQuery is run unchanged and pAcno and pDepositNo are then ignored. Otherwise the
    ''' rows that match both the account and the deposit number are selected.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Long, ByVal pDepositNo As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String
            If (sQuery.Trim = "") Then
                Sql = dbHelper.GetSelectQuery(TableName) & " where acno = " & pAcno & " and DepositNo= " & pDepositNo
            Else
                Sql = sQuery
            End If
            Return OpenDataTable(Sql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAuto(ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String
            If (sQuery.Trim = "") Then
                Sql = dbHelper.GetSelectQuery(TableName) & " where auto = " & pAuto
            Else
                Sql = sQuery
            End If
            Return OpenDataTable(Sql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim Auto As Integer
            ' One number is fetched for the whole batch and then counted up locally. If
            ' GetNextAutoNo returns 41 and the table holds three added rows, they get 41, 42 and
            ' 43, and modified rows keep their auto.
            Auto = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = Auto
                    Auto = Auto + 1
                End If
            Next dr
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetUnAuthorisedList() As DataTable
        Try
            Dim Sql As String
            ' A row counts as unauthorised when its status is null or 0.
            Sql = dbHelper.GetSelectQuery(TableName) & " where (status is null or status = 0)"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim Sql As String
            Sql = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
