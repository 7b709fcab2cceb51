' Reads and saves bulletin board messages. Each message row is keyed by branch, transaction date
' and a running Auto number within that branch and date. GetRecord loads a message for editing and
' InsertUpdateRecord saves the table back. Before UpdateDataTable writes the batch,
' InsertUpdateRecord gives each added row its Auto number through getNextAuto. GetCommonMessages
' and GetPrivateMessages choose which messages to show, keeping only live ones: not expired,
' expiry after the bank's working date, and a display counter still under its maximum. Queries are
' built as SQL text, with separate forms where SQL Server and Oracle syntax differ.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dBulletInBoard
    Inherits DataCommon
    Private Const TableName As String = "BulletInBoard"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBulletInBoard"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' When sQuery is blank, the key query is built and written back to the caller through ByRef. A
    ''' non-blank sQuery is run as given, and the three key arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchCode As Integer, ByVal iTrnDate As Date, ByVal iAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("BulletinBoard") & " where branchcode = " & iBranchCode & " and trndate = '" & GetDateStringForSQL(iTrnDate, False) & "' and auto = " & iAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim bankCode As Integer
            Dim oDate As Date
            ' This dictionary lives only for this call. It is keyed by branch code, a pipe and the
            ' date in SQLDATEFORMAT(False) form, so rows added for the same branch and date share
            ' one entry when NextNumberInSave is asked for their numbers.
            Dim lastAuto As New System.Collections.Generic.Dictionary(Of String, Integer)
            For Each dr As DataRow In dt.Rows
                ' Only new rows are numbered; modified and deleted rows keep their stored Auto
                ' value.
                If dr.RowState = DataRowState.Added Then
                    bankCode = dr("BranchCode")
                    oDate = dr("TrnDate")
                    ' The lambda reads bankCode and oDate as they are set for this row, so
                    ' getNextAuto is asked about this row's branch and date.
                    dr("Auto") = NextNumberInSave(lastAuto, bankCode & "|" & oDate.ToString(SQLDATEFORMAT(False)), Function() getNextAuto(bankCode, oDate))
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetCommonMessages() As DataTable
        Dim sSql As String
        Try
            ' Message id 1 is the bank-wide message. The working date comes from the first row of
            ' bankparameters, taken with TOP 1 here and with ROWNUM on Oracle. A row also passes
            ' when either maxcount or counter is null.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                sSql = "select particulars from bulletinboard  where messageid = 1 and expired = 0 and " & _
                        " (expirydate is null or expirydate > (select top 1 workingdate from bankparameters))  and (maxcount is null or counter is null " & _
                        "or (counter is not null and counter < maxcount)) "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select particulars from bulletinboard  where messageid = 1 and expired = 0 and " & _
                        " (expirydate is null or expirydate > (select workingdate from bankparameters where  rownum =1 ))  and (maxcount is null or counter is null " & _
                        "or (counter is not null and counter < maxcount)) "
            End If


            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommonMessages", gModuleName, True)
        End Try
    End Function

    Public Function GetPrivateMessages(ByVal iBranchCode As Integer, ByRef iUserID As Integer, ByRef iNodeId As Integer, ByRef iLevelID As Integer) As DataTable
        Dim sSql As String
        Try
            ' The query is built first in SQL Server form and replaced below for Oracle. Each
            ' message id has its own audience: 6 by node, 5 by user, 4 by branch and level, 3 by
            ' branch, 2 by level. Level matches use levelid >= iLevelID, so a user passed level 3
            ' sees level messages stored with levelid 3, 4 and higher.
            sSql = "select particulars from bulletinboard where messageid <> 1 and expired = 0 and " & _
                   "(expirydate is null or expirydate > (select top 1 workingdate from bankparameters))  and ((messageid = 6 and nodeid = " & iNodeId & ") " & _
                    "or (messageid = 5 and userid = " & iUserID & ") or (messageid = 4 and branchcode = " & iBranchCode & " and levelid >= " & iLevelID & ")" & _
                    " or (messageid = 3 and branchcode = " & iBranchCode & ") or (messageid = 2 and levelid >= " & iLevelID & "))  and (maxcount is null or counter is null " & _
                    "or (counter is not null and counter < maxcount)) "

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select particulars from bulletinboard where messageid <> 1 and expired = 0 and " & _
                       "(expirydate is null or expirydate > (select workingdate from bankparameters where rowNum < 2)) and ((messageid = 6 and nodeid = " & iNodeId & ") " & _
                        "or (messageid = 5 and userid = " & iUserID & ") or (messageid = 4 and branchcode = " & iBranchCode & " and levelid >= " & iLevelID & ")" & _
                        " or (messageid = 3 and branchcode = " & iBranchCode & ") or (messageid = 2 and levelid >= " & iLevelID & "))  and (maxcount is null or counter is null " & _
                        "or (counter is not null and counter < maxcount)) "
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrivateMessages", gModuleName, True)
        End Try
    End Function

    Public Function getNextAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim sSql As String
        Dim dt As New DataTable
        Try
            ' The next number is the highest Auto for the branch and date plus one. With no rows
            ' MAX gives NULL, so the first message of a day gets 1, and stored numbers 1, 2 and 5
            ' give 6.
            sSql = "select max(AUTO)+ 1 as NewValue from bulletinboard where BranchCode = " & BranchID & " and trndate = '" & TrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            dt = OpenDataTable(sSql, TableName, True)
            If dt.Rows.Count <> 0 Then
                If dt.Rows(0).IsNull(0) Then
                    Return 1
                Else
                    Return dt.Rows(0)(0)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", gModuleName, True)
        End Try
    End Function
End Class
