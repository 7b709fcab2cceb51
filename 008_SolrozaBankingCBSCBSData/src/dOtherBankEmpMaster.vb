' Reads and saves OtherBankEmpMaster rows keyed by account number and employee code, lists them,
' and reads or deletes the matching rows in the history table. The lookups compare EmpCode without
' regard to case by upper-casing both sides and doubling any single quote in the value. The
' history delete matches EmpCode exactly as stored. Failures are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Public Class dOtherBankEmpMaster
    Inherits DataCommon

    Private Const TableName As String = "OtherBankEmpMaster"

    Private Const HistoryTableName As String = "OtherBankEmpMasterHistory"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster"

    Public Function GetRecord(ByVal AcNo As Double, ByVal EmpCode As String, Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim pQuery As String
            ' An empty sQuery means the lookup is built here; any other text runs as given and
            ' AcNo and EmpCode are ignored.
            If sQuery = "" Then
                pQuery = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AcNo & " and UPPER(EmpCode) ='" & EmpCode.Trim().ToUpper().Replace("'", "''") & "'"
            Else
                pQuery = sQuery
            End If

            Return OpenDataTable(pQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try

            Return UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "") As DataTable
        Try


            Dim lQuery As String
            ' The Authorised column is compared with the InstrId value.
            lQuery = dbHelper.GetSelectQuery(TableName) & " Where Authorised = " & InstrId
            ' Unless incDeleted is True, rows with status 9 are dropped, and a null status counts
            ' as 0.
            If Not incDeleted Then
                lQuery = lQuery & " and " & GetIsNullForSQL() & "(status,0)<> 9 "
            End If
            ' strCon is appended as it stands before the ORDER BY, so it must begin with its own
            ' connector, such as " and ...".
            lQuery = lQuery & strCon
            lQuery = lQuery & " Order by EmpCode"
            Return OpenDataTable(lQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetHistoryRecord(ByVal AcNo As Double, ByVal EmpCode As String, Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim pQuery As String
            ' Mirrors GetRecord against the history table, with the same case-insensitive EmpCode
            ' match.
            If sQuery = "" Then
                pQuery = dbHelper.GetSelectQuery(HistoryTableName) & " where Acno = " & AcNo & " and UPPER(EmpCode) ='" & EmpCode.Trim().ToUpper().Replace("'", "''") & "'"
            Else
                pQuery = sQuery
            End If

            Return OpenDataTable(pQuery, HistoryTableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every history row for the account and EmpCode and returns True; unlike the lookups,
    ''' EmpCode is neither trimmed nor upper-cased, and any failure is rethrown rather than returned
    ''' as False.
    ''' </summary>
    Public Function RemoveHistroy(ByVal Acno As Double, ByVal EmpCode As String) As Boolean
        Dim pQuery As String
        pQuery = "delete from OtherBankEmpMasterHistory where Acno = " & Acno & " and EmpCode = '" & Replace(EmpCode, "'", "''") & "'"
        Try
            Me.ExecuteQuery(pQuery, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveHistroy", gModuleName)
        Finally

        End Try
    End Function
End Class
