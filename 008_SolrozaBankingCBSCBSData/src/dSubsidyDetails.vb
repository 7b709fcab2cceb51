' Reads and saves rows of the SubsidyDetails table for loan accounts. Most queries skip rows whose
' status is 9, with a null status counted as 0. GetRecordForReceive ties a subsidy to the
' SubsidyRecDetails and loandetails tables to find accounts still awaiting a receipt. Two lists
' return inspection and forfeiture entries that have an operator recorded but are not yet
' authorised. Errors are rethrown through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dSubsidyDetails
    Inherits DataCommon
    Private Const TableName As String = "SubsidyDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSubsidyDetails"
    Public Function GetRecord(ByVal pAcno As Double, Optional ByVal pWithoutStatus As Boolean = False) As DataTable
        'This will return only one record'
        Dim dtFrmRecord As DataTable = Nothing
        Try
            Dim myQuery As String
            ' When pWithoutStatus is True, rows with status 9 are also returned.
            If pWithoutStatus = True Then
                myQuery = "SELECT * FROM SubsidyDetails WHERE AcNo = " & pAcno
            Else
                myQuery = "SELECT * FROM SubsidyDetails WHERE AcNo = " & pAcno & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            End If
            dtFrmRecord = OpenDataTable(myQuery, TableName)
            GetRecord = dtFrmRecord
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Rows go straight to UpdateDataTable, and no auto value is assigned here.
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        'Returns all the records'
        Try
            Dim myQuery As String
            myQuery = "select * from SubsidyDetails where " & GetIsNullForSQL() & "(status,0) <> 9"
            GetList = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetRecordForReceive(ByVal pAcno As Double) As DataTable
        Dim dtRecord As DataTable = Nothing
        Try
            Dim myQuery As String
            ' An account qualifies only while it is authorised, not status 9, has no row in
            ' SubsidyRecDetails and has a non-zero loan principle. After a receipt row exists, the
            ' result is empty.
            myQuery = "select * from subsidydetails where authorised=1 and " & GetIsNullForSQL() & "(status,0)<>9 and " & _
                    " acno not in(select acno from SubsidyRecDetails)  and acno in(select acno from loandetails where " & GetIsNullForSQL() & "(Principle,0)<>0) and Acno = " & pAcno
            GetRecordForReceive = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordForReceive", gModuleName)
        End Try
    End Function
    Public Function GetSubsidyDetails(ByVal pAcno As Double) As DataTable
        Dim dtRecord As DataTable = Nothing
        Try
            Dim myQuery As String
            ' Returns the scheme's columns and the detail's columns side by side, matched on
            ' scheme code.
            myQuery = "Select s.*,d.* from SubsidySchemes S, SubsidyDetails D where s.code = d.SubsidyScheme and " & GetIsNullForSQL() & "(d.status,0) <> 9  and d.Acno=" & pAcno
            GetSubsidyDetails = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubsidyDetails", gModuleName)
        End Try
    End Function
    Public Function GetListInspectionAuthorised() As DataTable
        Try
            Dim myQuery As String
            ' Picks entries with an inspection operator set (non-zero) and inspAuthorised still 0
            ' or null. The operator's alphacode comes from Users.
            myQuery = " select s.AcNo,s.Amount,s.InspectionBy,s.InspectionRemarks,s.Inspectiondate," & _
                      "u.alphacode as Operator " & _
                      " from SUBSIDYDETAILS s,Users u where s.InspOpr = u.code " & _
                      " and " & GetIsNullForSQL() & "(s.inspAuthorised,0)= 0 and " & GetIsNullForSQL() & "(s.inspOpr,0) <> 0 "

            GetListInspectionAuthorised = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListInspectionAuthorised", gModuleName)
        End Try
    End Function
    Public Function GetListForFeightAuthorised() As DataTable
        Try
            Dim myQuery As String
            ' Picks forfeiture entries with FFOperator set and FFAuthorised still 0 or null,
            ' together with the operator's alphacode.
            myQuery = " select s.AcNo,s.ForFeightAmount,s.ForfeightRemarks,s.FFEntryDate," & _
                      "u.alphacode as Operator  " & _
                      " from SUBSIDYDETAILS s,Users u where s.FFOperator = u.code " & _
                      " and " & GetIsNullForSQL() & "(s.FFAuthorised,0)= 0 and " & GetIsNullForSQL() & "(s.FFOperator,0) <> 0 "

            GetListForFeightAuthorised = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForFeightAuthorised", gModuleName)
        End Try
    End Function

End Class
