' Maintains TaxLocation rows keyed by Code, and lists tax types from TaxMaster whose IBApplicable
' flag is 1 together with the currency of their GL account. It also keeps per-user payee accounts
' in IBTaxPayee. New TaxLocation rows are numbered in InsertUpdateRecord. AddUpdateTaxPayee
' matches payee rows by code, user and account, then adds or updates them in place, and
' GetTaxPayeeList lists them with account details.
Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.Runtime.InteropServices

Public Class dTaxLocation
    Inherits DataCommon

    Const TableName As String = "TaxLocation"
    Const gModuleName = "Solroza.Banking.CBS.CBSData.dTaxLocation"

    ''' <summary>
    ''' sQuery is ByRef, so when it arrives blank the select built by Code is written back to the
    ''' caller. A non-blank value is run unchanged and pCode is unused.
    ''' </summary>
    Function GetRecord(ByVal pCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "Select " & GetFieldNames(TableName) & " from TaxLocation where Code = " & pCode
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Codes come from one GetNextCodeNo call and rise by one per Added row, so a start of 12 with
    ''' two new rows assigns 12 and 13.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nextCode As Integer = GetNextCodeNo(TableName)
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    r.Item("Code") = nextCode
                    nextCode += 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Function GetList() As DataTable
        Try
            Dim sQuery As String = "Select " & GetFieldNames(TableName) & " from TaxLocation"
            Return OpenDataTable(sQuery, TableName, True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, "GetList", gModuleName, True)
        End Try
    End Function

    Function GetTaxTypeList() As DataTable
        Try
            Dim sQuery As String = "select t.Code,t.TaxName,a.AcNo,A.CurrencyCode from TaxMaster t, Accounts a " &
                " where t.GLAccountNo=a.Acno and t.IBApplicable=1 "
            Return OpenDataTable(sQuery, TableName, True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, "GetTaxTypeList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The user match is case-insensitive and trims the argument, and single quotes are doubled so
    ''' the SQL literal stays intact. With no match a new row is added; otherwise the first match is
    ''' overwritten. UserId is stored exactly as passed, so a later call with "ABC" still finds a
    ''' row stored as "abc".
    ''' </summary>
    Public Function AddUpdateTaxPayee(ByVal pCode As Integer, ByVal pUserId As String, ByVal pAcNo As Long, ByVal pIsActive As Int16, ByVal pStatus As Int16) As Boolean
        Try
            Dim rs As DataTable
            Dim r As DataRow
            Dim sQuery As String = "select Code,UserId,AcNo,IsActive,Status from IBTaxPayee " _
                & " where Code=" & pCode & " and UPPER(UserId)='" & (pUserId & "").Trim.ToUpper.Replace("'", "''") & "' and AcNo=" & pAcNo
            rs = OpenDataTable(sQuery, "IBTaxPayee", True)

            If rs.Rows.Count = 0 Then
                r = rs.NewRow
                rs.Rows.Add(r)
            Else
                r = rs.Rows(0)
            End If
            r("Code") = pCode
            r("UserId") = pUserId
            r("AcNo") = pAcNo
            r("IsActive") = pIsActive
            r("Status") = pStatus

            Return UpdateDataTable(rs, sQuery, False)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, "AddTaxPayee", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Appending an empty string turns a Nothing user into an empty string before trimming.
    ''' Accounts with status 9 are left out, while a null status is kept.
    ''' </summary>
    Public Function GetTaxPayeeList(ByVal pUserId As String, ByVal pCode As Int16) As DataTable
        Try
            Dim sQuery As String = "select tp.AcNo,tp.IsActive,tp.Status,a.CurrencyCode,a.Name from IBTaxPayee tp, Accounts a " _
                & " where tp.acno=a.acno and (a.status is null or a.status<>9) " _
                & " and UPPER(tp.UserId)='" & (pUserId & "").Trim.ToUpper.Replace("'", "''") & "' and tp.Code=" & CInt(pCode)
            Return OpenDataTable(sQuery, "", True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, "GetTaxPayeeList", gModuleName, True)
        End Try
    End Function
End Class
