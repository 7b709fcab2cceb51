' Reads and writes two tables through the DataCommon base: PM transaction rows and client stock
' holdings. Reads either build a WHERE clause after the base's generated SELECT or run
' caller-supplied SQL, and return the result of OpenDataTable. Saves give newly added rows Auto
' numbers from GetNextAutoNo, then pass the whole table to UpdateDataTable. ClientStockMaster rows
' carry a Status code: the lookups exclude 9 and list only 0, and MarkStockFromPhysicalToDemat
' moves qualifying rows from 2 to 0. Every method rethrows failures wrapped by LANVOVEXError with
' its name and the module name.
Option Strict Off
Option Explicit On
Imports System.Transactions


Public Class dPMTransaction
    Inherits DataCommon
    Private Const TableName As String = "PMTransaction"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPMTransaction"

    ''' <summary>
    ''' Returns the rows for one PMID on one transaction date, ordered by SrNo. A non-empty strSQL
    ''' replaces the built query, and the other arguments are then ignored. mTrnDate must convert
    ''' with CDate; a cast error is wrapped by the Catch.
    ''' </summary>
    Public Function GetRecord(ByVal pPMID As Integer, ByVal mTrnDate As Object, Optional ByVal strSQL As String = "") As DataTable
        Dim sQuery As String
        Try
            If IsNothing(strSQL) Or strSQL <> "" Then
                sQuery = strSQL
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " where PMID = " & pPMID & " and TrnDate ='" & Me.GetDateStringForSQL(CDate(mTrnDate), False) & "' order by SrNo"
            End If
            GetRecord = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAuto(ByVal pAuto As Integer, ByVal mTrnDate As Object, Optional ByVal strSQL As String = "") As DataTable
        Dim sQuery As String
        Try
            If IsNothing(strSQL) Or strSQL <> "" Then
                sQuery = strSQL
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto & " and TrnDate ='" & Me.GetDateStringForSQL(CDate(mTrnDate), False) & "' order by SrNo"
            End If
            GetRecordByAuto = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only added rows get an Auto value. GetNextAutoNo is called once, at the first added row, and
    ''' each later added row takes the next number. With a start of 50, three added rows get 50, 51
    ''' and 52. Modified rows keep their Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lAuto As Long
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If lAuto = 0 Then lAuto = GetNextAutoNo(TableName)
                    dr("Auto") = lAuto
                    lAuto = lAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    
End Class
Public Class dClientStockMaster
    Inherits DataCommon
    Private Const TableName As String = "ClientStockMaster"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClientStockMaster"

    ''' <summary>
    ''' Null Status is coalesced to 0, so such rows still match; only Status 9 is skipped.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal strSQL As String = "") As DataTable
        Dim sQuery As String
        Try
            If IsNothing(strSQL) Or strSQL <> "" Then
                sQuery = strSQL
            Else
                sQuery = dbHelper.GetSelectQuery("clientstockmaster") & " where Auto = " & pAuto & " and " + Me.GetIsNullForSQL + "(Status,0) <> 9 "
            End If
            GetRecord = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lAuto As Integer
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If lAuto = 0 Then lAuto = GetNextAutoNo(TableName)
                    dr("Auto") = lAuto
                    lAuto = lAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists holdings that are not locked in, are authorised and have Status 0, with nulls read as
    ''' 0. The DP Id is trimmed, upper-cased and has its single quotes doubled, then compared with
    ''' the upper-cased column, so case does not matter.
    ''' </summary>
    Public Function GetList(ByVal mTerminalType As Integer, ByVal mDPId As String, ByVal mClientId As Double) As DataTable
        Dim sQuery As String
        Try
            'Function to Check Stock in Client Stock Master whether it is avialable in Clients Account
            sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE TerminalType = " & mTerminalType & " AND UPPER(DpId) = '" & mDPId.Trim.ToUpper.Replace("'", "''") & "' AND ClientId = " & mClientId & " AND " + Me.GetIsNullForSQL + "(lockedin,0) = 0 and " + Me.GetIsNullForSQL + "(authorised,0)=1 and " + Me.GetIsNullForSQL + "(status,0)=0 order by Auto"

            GetList = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForScript", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same filters as GetList, narrowed to one script code matched case-insensitively, without
    ''' ordering.
    ''' </summary>
    Public Function GetRecordByScriptCode(ByVal mTerminalType As Integer, ByVal mDPId As String, ByVal mClientId As Double, _
    ByVal mScriptCode As String) As DataTable
        Dim sQuery As String
        Try
            'Function to Check Stock in Client Stock Master whether it is avialable in Clients Account

            sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE TerminalType = " & mTerminalType & " and UPPER(dpid)='" & mDPId.Trim.ToUpper.Replace("'", "''") & "'  and clientid = " & mClientId & " and UPPER(scriptcode) ='" & mScriptCode.Trim.ToUpper.Replace("'", "''") & "' and " + Me.GetIsNullForSQL + "(lockedin,0) = 0 and " + Me.GetIsNullForSQL + "(authorised,0)=1 and " + Me.GetIsNullForSQL + "(status,0)=0 "

            GetRecordByScriptCode = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets Status from 2 to 0 for matching terminal type 1 rows, which makes them visible to
    ''' GetList and GetRecordByScriptCode. Returns True once the update runs, even if no row
    ''' matched.
    ''' </summary>
    Public Function MarkStockFromPhysicalToDemat(ByVal mDPId As String, ByVal mClientId As Double, _
    ByVal mScriptCode As String) As Boolean
        Dim sQuery As String
        Try
            sQuery = "update ClientStockMaster set status = 0 WHERE TerminalType = 1 and UPPER(dpid)='" & mDPId.Trim.ToUpper.Replace("'", "''") & "'  and clientid = " & mClientId & " and UPPER(scriptcode) ='" & mScriptCode.Trim.ToUpper.Replace("'", "''") & "' and " + Me.GetIsNullForSQL + "(lockedin,0) = 0 and " + Me.GetIsNullForSQL + "(authorised,0)=1 and " + Me.GetIsNullForSQL + "(status,0)= 2 "
            ExecuteQuery(sQuery, True, 180)
            MarkStockFromPhysicalToDemat = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStockFromPhysicalToDemat", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Inner join to ShareScriptMaster adds company name, face value and last price, and drops
    ''' scripts with no match there. Status, NoOfShares and Authorised are compared without
    ''' coalescing, so nulls in them exclude the row.
    ''' </summary>
    Public Function GetClientStockList(ByVal pDPID As String, ByVal pClientID As Long) As DataTable

        Dim sQuery As String
        GetClientStockList = Nothing

        Try

            sQuery = " SELECT a.ScriptCode,a.ISINNo,a.NoOfShares,a.Exchange,a.TerminalType,b.CompanyName,b.FaceValue,b.LastPrice FROM ClientStockMaster a , ShareScriptMaster b "
            sQuery = sQuery & " WHERE UPPER(a.DPID)='" & pDPID.ToUpper.Replace("'", "''") & "' AND a.ClientID=" & pClientID & " AND a.Status <> 9 AND a.NoOfShares > 0 AND a.Authorised=1 "

            sQuery += " AND a.ScriptCode=b.ScriptCode ORDER BY a.ScriptCode "

            GetClientStockList = Me.OpenDataTable(sQuery, "ClientStockList", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientStockList", gModuleName, True)
        End Try
    End Function
   
End Class
