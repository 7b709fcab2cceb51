' Reads and writes SuretyMaster rows, each a surety keyed by auto and tied to a customer through
' custno; SuretyAccount rows point back here by suretycode. Callers load rows with GetRecord or
' GetRecordByCustomer, edit the DataTable, and save it with InsertUpdateRecord. That method
' numbers new rows before the inherited UpdateDataTable persists them.
Imports System
Imports System.data
Imports System.data.OracleClient
Public Class dSuretyMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSuretyMaster"
    Protected Const TableName As String = "SuretyMaster"
    Function GetRecord(ByRef iSuretyCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim s As String
            If IsNothing(sQuery) Then
                s = "Select " & GetFieldNames(TableName) & " from SuretyMaster where auto = " & iSuretyCode
            Else
                s = CType(sQuery, String)
            End If
            Return OpenDataTable(s, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Numbering starts once from GetNextAutoNo for the whole table, not per branch, and steps by
    ''' one for each Added row. A start of 40 with three new rows gives 40, 41 and 42.
    ''' </summary>
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lNextAutoNo As Double = GetNextAutoNo(TableName)
            Dim r As DataRow
            For Each r In rs.Rows
                If r.RowState = DataRowState.Added Then
                    r.Item("auto") = lNextAutoNo
                    lNextAutoNo += 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Only customers with authorised = 0 and a status other than 9 appear, with a null status
    ''' counting as 0. Results are limited to sureties of the given branch.
    ''' </summary>
    Function GetList(ByVal iBranchId As Integer) As DataTable
        Try
            Dim s As String
            s = "select c.code,c.name,s.amount,s.authorised,s.status from SuretyMaster s,customer c where s.custno=c.code and c.authorised=0 and " & GetIsNullForSQL() & "(c.status,0)<>9 and s.branchcode=" & iBranchId
            Return OpenDataTable(s, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Function GetRecordByCustomer(iBranchId As Integer, iCustNo As Double) As DataTable
        Const ModuleName As String = "GetRecordByCustomer"
        Try
            Dim sQuery As String = "select " & GetFieldNames(TableName) & " from SuretyMaster where branchcode=" & iBranchId & " and custno=" & iCustNo
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, ModuleName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the staff value of the customer who owns the surety, reading null as 0. A Nothing
    ''' result converts to 0 through CType.
    ''' </summary>
    Function GetStaffCustomer(suretyAuto As Int64) As Int16
        Try
            Return CType(ExecuteScalar("select " & GetIsNullForSQL() & "(staff,0) from customer where code=(select custno from suretymaster where auto=" & suretyAuto & ")", True), Short)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getStaffCustomer", gModuleName, True)
        End Try
    End Function
End Class
