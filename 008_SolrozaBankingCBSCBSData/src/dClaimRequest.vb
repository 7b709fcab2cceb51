' Reads and saves rows of the ClaimRequest table for claim processing and pay order issue. Each
' lookup builds a SQL string from the caller's keys and runs it through the inherited
' OpenDataTable, and saving hands a caller-edited DataTable to the inherited UpdateDataTable. No
' state is kept between calls, so the methods can be called in any order. Every catch passes the
' exception, a method name and gModuleName to LANVOVEXError and throws what it returns.
Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dClaimRequest
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClaimRequest"
    Protected Const TableName As String = "ClaimRequest"

    ''' <summary>
    ''' Filters on policy number, claim date and claim number, for example policy 101, claim 5 and
    ''' lngAuto 0 give "where PolicyNumber = 101 and ClaimDate ='...' and claimnumber =5" with no
    ''' auto clause.
    ''' </summary>
    Public Function GetRecord(ByVal lngPolicyNumber As Int64, ByVal dtClaimDate As Date, ByVal lngClaimNumber As Long, Optional ByVal lngAuto As Long = 0, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim SQLQuery As String

        Try
            If IsNothing(sQuery) = True Then
                SQLQuery = dbHelper.GetSelectQuery(TableName) & " where PolicyNumber = " & lngPolicyNumber & " and ClaimDate ='" & GetDateStringForSQL(dtClaimDate) _
                    & "' and claimnumber =" & lngClaimNumber
                ' Zero or a negative lngAuto means no auto filter.
                If lngAuto > 0 Then
                    SQLQuery = SQLQuery & " and auto=" & lngAuto
                End If
            Else
                ' A caller-supplied sQuery replaces the built query entirely, and the built text
                ' is never written back to sQuery.
                SQLQuery = CStr(sQuery)
            End If
            Return OpenDataTable(SQLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordbyDailyAuto(ByVal lngDailyAuto As Int64, ByVal dtTrndate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim SQLQuery As String

        Try
            ' The transaction date is matched against the ProcessDate column, not ClaimDate.
            SQLQuery = dbHelper.GetSelectQuery(TableName) & " where dailyauto = " & lngDailyAuto & " and ProcessDate ='" & GetDateStringForSQL(dtTrndate) _
                & "' and branchcode =" & intBranchcode
            Return OpenDataTable(SQLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim row As DataRow
        Try
            For Each row In rs.Rows
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function getlistforPayorderIssue(ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Try
            ' Lists a branch's unprocessed claims (isprocess NULL or 0) whose ModeofPayment is 1,
            ' labelling InsuranceType 4 as general and any other value as life.
            sSQL = "select PolicyNumber,ClaimNumber,ClaimDate,ClaimantName,Amount,case InsuranceType when 4 then 'General Insurance' else 'life Insurance' end as InsuranceType,Auto" _
                & " from ClaimRequest where branchcode = " & intBranchcode & " and " & GetIsNullForSQL() & "(isprocess,0)=0 and " & GetIsNullForSQL() & "(ModeofPayment,0)=1 "
            Return OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistforPayorderIssue", gModuleName)
        End Try

    End Function

    Public Function getListOfClaimPayorderIssue(ByVal dtClaimIssueDate As Date) As DataTable
        Dim sSQL As String
        Try
            ' Returns claims processed on the given date (isprocess 1, where NULL counts as 0)
            ' that still have status 0.
            sSQL = "select * from ClaimRequest  where processdate ='" & GetDateStringForSQL(dtClaimIssueDate) & "' and " & GetIsNullForSQL() & "(isprocess,0)=1 and status =0"
            Return OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListOfInsurancePremiumReceived", gModuleName)
        End Try

    End Function

End Class
