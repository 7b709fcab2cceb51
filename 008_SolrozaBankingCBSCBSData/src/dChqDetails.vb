' Loads and saves cheque detail rows, and looks up or updates entries in the virtual cheque book.
' New rows get consecutive Auto values from GetNextAutoNo before UpdateDataTable writes the table.
' Reads build their SQL from the branch, date and Auto key unless the caller passes a query of its
' own.
Option Explicit On


Imports VB = Microsoft.VisualBasic
Public Class dChqDetails
    Inherits DataCommon
    Const TableName As String = "ChequePaid"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequePaid"
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SQL As String
        Try
            ' A blank sQuery builds the key lookup from pAuto, pTrnDate and pBranchCode. Any other
            ' text is run verbatim, and the key arguments are then ignored.
            If sQuery.Trim = "" Then
                SQL = GetSelectQuery("ChqDetails") & " where auto=" & pAuto & " and trndate='" & GetDateStringForSQL(pTrnDate) & "' and branchcode=" & pBranchCode
            Else
                SQL = sQuery
            End If
            Return OpenDataTable(SQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim nxt As Integer
        Dim dr As DataRow
        Try
            ' The starting number is fetched even when no row is Added. Each Added row then takes
            ' the next value in turn, so the batch's keys are contiguous.
            nxt = GetNextAutoNo(TableName)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = nxt
                    nxt = nxt + 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Private Function GetNextAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim rs As New DataTable
        Dim mcmd As String
        Try
            ' Numbers are scoped per branch and transaction date. MAX over no matching rows yields
            ' NULL, which becomes 1, so the first cheque of a day gets 1 and later ones get MAX+1.
            mcmd = "select max(AUTO)+ 1 as NewValue from ChqDetails where BranchCode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate) & "'"
            rs = OpenDataTable(mcmd, TableName)
            If rs.Rows.Count Then
                If IsDBNull(rs.Rows(0).Item(0)) Then
                    GetNextAuto = 1
                Else
                    GetNextAuto = CType(rs.Rows(0).Item(0), Integer)
                End If
            End If
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName)
        End Try
    End Function

    Public Function GetVirtualChequeData(ByVal auto As Integer) As DataTable
        Dim cmd As String
        Try
            ' Only rows with status 1 and a print date are returned, so a cheque that
            ' UpdateVirtualCheque has moved to status 2 no longer appears through this lookup.
            cmd = "select * from virtualchequebook where auto =" & auto & " and status=1 and printdate is not null"
            Return OpenDataTable(cmd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVirtualChequeData", gModuleName)
        End Try

    End Function

    Public Function UpdateVirtualCheque(ByVal acno As Long, ByVal chequeNo As Integer, ByVal amount As Decimal) As Boolean
        Try
            Dim cmd As String
            cmd = "update virtualchequebook set status=2 where acno =" & acno & " and chequenumber=" & chequeNo & " and amount=" & amount & " and printdate is not null"
            ' True when ExecuteQuery returns a nonzero value. Account, cheque number and amount
            ' must all match a printed entry.
            UpdateVirtualCheque = ExecuteQuery(cmd) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateVirtualCheque", gModuleName)
        End Try
    End Function

    Public Function GetVirtualChequeData(ByVal acNo As Long, ByVal chequeNo As Integer) As DataTable
        Try
            Dim dt As DataTable
            Dim cmd As String
            cmd = "select * from virtualchequebook where acno =" & acNo & " and chequenumber=" & chequeNo & " and printdate is not null"
            dt = OpenDataTable(cmd)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVirtualChequeData", gModuleName)
        End Try

    End Function
End Class
