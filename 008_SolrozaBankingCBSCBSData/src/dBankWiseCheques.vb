' Keeps a per-bank count and amount of cheques for a clearing batch, which is identified by city,
' clearing type, clearing date and entry branch. Rows are read by Auto or listed against the
' city's clearing banks. DeleteRecords clears the unsent rows of a batch. MarkAsDespToBrn sets
' Send and Status to 1 on every row of the batch. After that, those rows no longer match the
' delete (status 0 only) or the list (send = 0 only). Errors are rethrown through LANVOVEXError
' with gModuleName.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Public Class dBankWiseCheques
    Inherits DataCommon
    Private Const TableName As String = "BankWiseCheques"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBankWiseCheques" ' Const for holding the Module Name

    ' To get record from BankWiseCheques Table
    Public Function GetRecord(ByVal lgAuto As Integer, _
                              Optional ByRef sQuery As String = "") As DataTable
        Try
            ' sQuery is ByRef, so the built select is written back to the caller's variable.
            ' Passing Nothing makes Trim throw, and the error is wrapped below.
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery(TableName) + _
            " where auto=" & lgAuto
            Return OpenDataTable(sQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName)
        End Try
    End Function

    ' To Insert Record In BankWiseCheques
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim lgAuto As Integer
            Dim myRow As DataRow

            ' Every added row in dt gets a fresh Auto, numbered on from GetNextAutoNo. For
            ' example, if the next number is 50, three added rows get 50, 51 and 52.
            lgAuto = GetNextAutoNo(TableName)
            For Each myRow In dt.Rows
                If myRow.RowState = DataRowState.Added Then
                    myRow.Item("Auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            Return UpdateDataTable(dt)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function DeleteRecords(ByVal intCity As Short, ByVal vrClgDate As DateTime, ByVal intClgTp As Short, lgServiceBr As Integer) As Boolean
        Try
            ' Only rows whose status is null or 0 are deleted, so rows already marked with status
            ' 1 stay.
            Dim sSql As String = "Delete From BankWiseCheques Where CityCode=" & intCity & " and clgtype=" & intClgTp & _
                                 " and clgdate='" & GetDateStringForSQL(vrClgDate) & "' and EntryBranchCode=" & lgServiceBr & " and " & _
                                 GetIsNullForSQL() & "(status,0)=0"
            ExecuteQuery(sSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecords", gModuleName)
        End Try
    End Function

    Public Function GetListByCity_Dt_Tp(ByVal lgServiceBr As Integer, ByVal intCityCode As Short, ByVal intClgTp As Short, ByVal vrClgDate As DateTime) As DataTable
        Dim sQuery As String = ""

        Try
            ' Returns each clearing bank of the city with its entry's Auto, cheque count and
            ' amount, ordered by bank code. Entries with status 9 or send other than 0 are left
            ' out. clgType and clgdate are not prefixed with a table alias.
            sQuery = "select b.auto,cb.code,cb.name,b.noofcheques,b.amount from clearingbanks cb left outer join bankwisecheques b on " & _
                     " cb.code=b.bankcode where " & _
                     " cb.citycode=" & intCityCode & " and clgType=" & intClgTp & " and clgdate='" & GetDateStringForSQL(vrClgDate) & _
                     "' and b.entrybranchcode=" & lgServiceBr & " and " & GetIsNullForSQL() & _
                     "(b.status,0)<>9 and b.send=0 order by cb.code"

            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCity_Dt_Tp", gModuleName)
        End Try
    End Function

    Public Function MarkAsDespToBrn(ByVal pBranchId As Integer, ByVal pCityCode As Short, _
                                    ByVal pClgDate As Date, ByVal pClgType As Short, _
                                    ByVal pSendOpr As Integer) As Boolean
        Try
            ' Every row of the batch is updated whatever its current status. SendOpr records the
            ' operator passed in.
            Dim sSql As String = "Update BankWiseCheques Set Send=1,Status=1,SendOpr=" & pSendOpr & _
                                 " Where EntryBranchCode=" & pBranchId & _
                                 " And CityCode=" & pCityCode & _
                                 " And ClgDate='" & GetDateStringForSQL(pClgDate) & "' And ClgType=" & pClgType
            ExecuteQuery(sSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsDespToBrn", gModuleName)
        End Try
    End Function

End Class
