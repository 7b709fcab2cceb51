' Maintains DayEndSweepMst entries, each pairing a FromAcNo with a ToAcNo for a branch. Rows are
' never removed: DeleteRecord sets status to 9, and each list query keeps only status 0, so a
' deleted entry leaves every list. GetList and GetListWithName treat a null status as 0.
' GetListName requires status to be exactly 0. GetAutoNo yields the next Auto as one more than the
' current highest.
Imports System
Imports System.Text

Public Class dDayEndSweepMst
    Inherits DataCommon
    '  *************************************************************************************
    '  * Class Module:  dDayEndSweepMst                                                    *
    '  *************************************************************************************

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDayEndSweepMst"
    Private Const TableName As String = "DayEndSweepMst"

    ''' <summary>
    ''' When the caller supplies sQuery, it is run as given and pAuto is ignored. Otherwise the
    ''' single entry with that Auto is selected.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim rsRecord As DataTable

            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where  Auto = " & pAuto
            Else
                sSQL = CStr(sQuery)
            End If
            rsRecord = OpenDataTable(sSQL, TableName, True)
            Return rsRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sSql As String = ""
            Dim rs As DataTable = New DataTable
            ' Null is replaced by 0, so an empty table yields 1. A highest Auto of 41 yields 42.
            sSql = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from DayEndSweepMst "
            rs = OpenDataTable(sSql, TableName, True)
            ' Val turns the returned value into a number before CInt narrows it to Integer.
            Return CInt(Val(rs.Rows(0).Item("Auto")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function


    Public Function GetList(ByVal pBrCode As Integer) As DataTable
        Try
            Dim sQuery As String
            Dim rsList As DataTable

            sQuery = dbHelper.GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(status,0) = 0 and BranchCode = " & pBrCode & ""
            rsList = OpenDataTable(sQuery, TableName, True)
            Return rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Marks the entry with status 9 rather than deleting it, so the row stays in the table but
    ''' drops out of the list queries.
    ''' </summary>
    Public Function DeleteRecord(ByVal pAuto As Integer) As Boolean
        Try
            Dim sSQL As String

            sSQL = "update " & TableName & " set status = 9 where Auto = " & pAuto & " "
            ExecuteQuery(sSQL, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Inner joins to Users (opr = code) and Accounts drop any entry whose operator or from-account
    ''' has no match. The operator's AlphaCode comes back as Opr, along with the from-account
    ''' currency.
    ''' </summary>
    Public Function GetListName(ByVal pBrCode As Integer) As DataTable
        Try

            Dim sQuery As String = "" _
                & " select d.Auto,d.FromAcNo,d.ToAcNo,u.AlphaCode as Opr ,a.Currencycode " _
                & " from DayEndSweepMst d,Users u,Accounts a " _
                & " where d.status = 0 and d.BranchCode = " & pBrCode _
                & "  and d.opr = u.code " _
                & " and d.FromAcNo = a.acno "
            GetListName = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListName", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists active entries for a branch whose from-account clear balance (null as 0) is above
    ''' zero. Each row carries both account names, the branch name, and the from-account's clear
    ''' balance and freezing amount.
    ''' </summary>
    Public Function GetListWithName(ByVal intBranchcode As Integer) As DataTable

        Dim sSql As New StringBuilder
        Try
            sSql.Append("select f.auto,f.branchcode,b.name as BranchName,fromacno,a.name as FName,am.clearbalance,am.freezingamount,toacno ,a1.name  as TName")
            sSql.Append(" From DayEndSweepMst f,accounts a,branchmaster b ,accounts a1,accountmaster am ")
            sSql.Append(" where f.fromacno = a.acno And f.branchcode = b.code And f.toacno = a1.acno and b.code=" & intBranchcode & "  and a.acno =am.acno and " & GetIsNullForSQL() & "(am.clearbalance,0) > 0")
            sSql.Append(" and " & GetIsNullForSQL() & "(f.status,0) = 0")
            GetListWithName = OpenDataTable(sSql.ToString(), "", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListWithName", gModuleName, True)
        Finally
            sSql = Nothing
        End Try


    End Function
End Class
