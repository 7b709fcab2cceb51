' Maintains ProfitSharingAccounts rows, which pair an account with a code and a status. Rows with
' status 9 count as deleted. GetRecord skips them, while the two list queries return every row
' with the account's name. InsertUpdateRecord assigns auto keys to added rows before saving.
' DeleteRecord marks rows as deleted by setting status 9 for a validated list of account numbers
' instead of removing them.
Option Explicit On
Option Strict On

Imports Solroza.Banking.CBS.Enums

#Region " dProductRate "

Public Class dProfitSharingAccounts : Inherits DataCommon

#Region " Data Members "

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dProfitSharingAccounts"
    Protected Const TableName As String = "ProfitSharingAccounts"

#End Region

#Region " Function GetRecord "

    ''' <summary>
    ''' A non-blank sQuery replaces the built query entirely. Otherwise the row must match both acno
    ''' and code and must not have status 9, with a NULL status treated as 0 so it is included.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pCode As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sSelect As String

        Try
            If sQuery.Trim = "" Then
                sSelect = dbHelper.GetSelectQuery(TableName) & _
                          " where acno = " & pAcno & _
                          " and  code = " & CShort(pCode) & _
                          " and " & GetIsNullForSQL() & "(status,0) <> 9 "
            Else
                sSelect = sQuery
            End If

            Return OpenDataTable(sSelect, dt, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function
#End Region

#Region " InsertUpdateData "

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim bResult As Boolean
        Try

            Dim nAutoCode As Integer

            ' Added rows are numbered consecutively from this value into the auto column. For
            ' example, a start of 70 with two new rows gives 70 and 71.
            nAutoCode = GetNextAutoNo(TableName)

            Dim theRow As DataRow

            For Each theRow In dt.Rows
                If theRow.RowState = DataRowState.Added Then
                    theRow("auto") = nAutoCode
                    nAutoCode = nAutoCode + 1
                End If
            Next

            bResult = UpdateDataTable(dt)
            Return bResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

#End Region

#Region "GetList"

    Public Function GetList() As DataTable

        Try
            Dim sSelect As String
            ' Rows are not filtered by status, so rows marked 9 by DeleteRecord are listed too.
            sSelect = "select a.name,g.*  from accounts a,profitsharingaccounts g where a.acno=g.acno order by a.acno"

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try

    End Function

#End Region

#Region "GetProfitSharingCodeList"

    Public Function GetProfitSharingCodeList(ByVal code As Integer) As DataTable

        Try
            Dim sSelect As String
            ' Same as GetList but limited to one profit-sharing code, again including rows with
            ' status 9.
            sSelect = "select a.name,g.*  from accounts a,profitsharingaccounts g where a.acno=g.acno and g.code=" & code & " order by a.acno"

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try

    End Function

#End Region

#Region " Function DeleteRecord "

    Public Function DeleteRecord(ByVal pAcNo As String) As Boolean

        Dim dbPSA As New dGroupBalanceAccounts

        Try
            Dim sSelect As String

            ' Sets status 9, which GetRecord excludes, instead of deleting rows. Account numbers
            ' pass through ToAcNoList first.
            sSelect = "update profitsharingaccounts set status=9 where acno in (" & ToAcNoList(pAcNo) & ")"
            ExecuteQuery(sSelect)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Splits on commas, trims spaces and single quotes, and rewrites each part as an
    ''' invariant-culture number. For example, "'205',206" becomes "205,206". Any empty or
    ''' non-numeric part raises ArgumentException before the update runs.
    ''' </summary>
    Private Shared Function ToAcNoList(ByVal pAcNo As String) As String
        Dim parts() As String = pAcNo.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            Dim nAcNo As Decimal
            If Not Decimal.TryParse(parts(i).Trim().Trim("'"c), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, nAcNo) Then
                Throw New ArgumentException("Invalid account number list.", "pAcNo")
            End If
            parts(i) = nAcNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

#End Region

End Class

#End Region
