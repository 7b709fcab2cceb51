Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

'Purpose            : Class which interacts with the Database OCC Bank Master table
'Added on           : Aug 05 2003
Public Class dOCCBankMaster
    Inherits DataCommon

    Const TableName As String = "OCCBankMaster"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOCCBankMaster"

#Region "Data Retrieve Functions"
    '***********************************************************************************************
    'Procedure Name    : GetRecord
    'Purpose           : Would return the given Bank record from the DB.
    '                  : The Basic Check Field is the Bank Code.
    'Inputs            : Bank Code for which record we need to check
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function GetRecord(ByVal BankCode As Integer, _
                              Optional ByVal sQuery As String = "") As DataTable
        Dim myDataTable As DataTable

        Try
            ' An empty or whitespace-only sQuery selects the default lookup by BankCode. A Nothing
            ' sQuery throws at Trim, and that error is rethrown through LANVOVEXError.
            If sQuery.Trim = "" Then
                sQuery = "SELECT " & GetFieldNames(TableName) & _
                         " FROM OCCBankMaster WHERE BankCode = " & BankCode
            End If
            ' An unknown BankCode gives an empty table, not Nothing.
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

#End Region

#Region "Data Set Functions"
    '***********************************************************************************************
    'Procedure Name    : InsertUpdateRecord
    'Purpose           : Common Function to Save both new Bank and update a modified Bank
    'Inputs            : DataTable
    'Outputs           : If committed returns True
    '***********************************************************************************************
    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Try
            ' ByVal copies only the reference, so the caller's own table is the one passed to
            ' UpdateDataTable.
            Return UpdateDataTable(dt, True)
        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "List Display Functions"

    '***********************************************************************************************
    'Procedure Name    : GetList
    'Purpose           : Gives Master Bank records in a DataTable
    'Inputs            : ListOptions - Option for displaying the List
    'Outputs           : Datatable
    '***********************************************************************************************
    Public Function GetList(ByVal intListOpt As myListOptions) As DataTable
        Dim sFieldName As String
        Dim sSQLStr As String

        Try
            ' Codes returns only BankCode. RCZ returns code and name sorted by name. Any other
            ' option returns every column sorted by BankCode.
            If intListOpt = myListOptions.Codes Then
                sFieldName = "BankCode"
            ElseIf intListOpt = myListOptions.RCZ Then
                sFieldName = "BankCode,BankName"
            Else
                ' "*" takes every column of the table as it stands, rather than the list from
                ' GetFieldNames.
                sFieldName = "*"
            End If
            sSQLStr = "SELECT " & sFieldName & " FROM OCCBankMaster"
            ' Only RCZ is sorted by name, so a list shown by name must be requested with RCZ.
            If intListOpt = myListOptions.RCZ Then
                sSQLStr = sSQLStr & " Order By BankName"
            Else
                sSQLStr = sSQLStr & " Order By BankCode"
            End If

            Return OpenDataTable(sSQLStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

#End Region

End Class
