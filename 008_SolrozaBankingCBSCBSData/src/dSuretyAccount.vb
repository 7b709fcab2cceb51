' Reads and writes SuretyAccount rows, which tie an account number to a surety held in
' SuretyMaster (suretycode matches SuretyMaster.auto), and joins them to Customer and LimitAccount
' for listing. Rows are keyed by branchcode plus auto, and auto is numbered per branch:
' InsertUpdateRecord fills it for new rows through GetNextSuretyAuto, then hands the table to the
' inherited UpdateDataTable. Every method wraps a failure with LANVOVEXError and rethrows it, so
' the delete methods never return False and errors reach callers as exceptions.
Imports System
Imports System.data
Imports System.data.OracleClient
Public Class dSuretyAccount
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSuretyAccount"
    Protected Const TableName As String = "SuretyAccount"
    ''' <summary>
    ''' When sQuery is Nothing, the row is selected by branch and auto. Otherwise sQuery is cast to
    ''' String and run as given, and pBranchCode and iAutoNo are ignored.
    ''' </summary>
    Function GetRecord(ByVal pBranchCode As Integer, ByVal iAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim s As String
            If IsNothing(sQuery) Then
                s = "select " & GetFieldNames(TableName) & " from SuretyAccount where branchcode=" & pBranchCode & " and auto = " & iAutoNo
            Else
                s = CType(sQuery, String)
            End If
            Return OpenDataTable(s, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state get an auto, so modified and deleted rows keep theirs. lastAuto
    ''' is created fresh for each call and shared across the loop, keyed by branch. The lambda given
    ''' to NextNumberInSave always queries GetNextSuretyAuto for that row's own branch.
    ''' </summary>
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim r As DataRow
            Dim lastAuto As New Dictionary(Of Integer, Integer)
            For Each r In rs.Rows
                If r.RowState = DataRowState.Added Then
                    Dim iBranch As Integer = CInt(r.Item("BranchCode"))
                    r.Item("auto") = NextNumberInSave(lastAuto, iBranch, Function() GetNextSuretyAuto(iBranch))
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Removes every surety link for the account number, with no branch filter, and returns True
    ''' once ExecuteQuery completes.
    ''' </summary>
    Public Function RemoveContents(ByVal AcnoID As Double) As Boolean
        Try
            Dim s As String
            s = "delete from SuretyAccount where acno = " & AcnoID
            ExecuteQuery(s, True, 180)
            Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "RemoveContents", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the live sureties on one account. Status 9 rows are skipped, while a null status
    ''' counts as 0 and is kept. The inner joins drop any row whose suretycode or customer has no
    ''' match, and rows come back in auto order.
    ''' </summary>
    Function GetList(ByVal AcnoID As Double) As DataTable
        Try
            Dim s As String
            s = "select s.auto,s.branchcode,s.acno,s.suretycode,s.status,c.code,c.name,c.MemberNo,sm.Amount as SuretyAmount from SuretyAccount s,suretymaster sm,customer c where " &
                 GetIsNullForSQL() & "(s.status,0)<>9 and s.acno = " & AcnoID & " and sm.auto=s.suretycode and sm.custno=c.code order by s.auto"

            Return OpenDataTable(s, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the single row identified by the branch and auto pair that GetRecord also uses as
    ''' the key.
    ''' </summary>
    Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try
            Dim s As String
            s = "delete from SuretyAccount where branchcode=" & pBranchCode & " and auto=" & lgAuto
            ExecuteQuery(s, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' The query returns max(AUTO)+1 for the branch, and the GetIsNullForSQL function replaces a
    ''' missing maximum with 0. If branch 3 holds autos up to 7, the result is 8. No row, or a
    ''' DBNull value, falls back to 1.
    ''' </summary>
    Function GetNextSuretyAuto(ByVal BranchID As Integer) As Integer

        'Description :Returns the next SuretyAuto No from SuretyAccount table
        Dim rsSureties As DataTable
        Dim sQueryy As String

        Try
            sQueryy = "select " & GetIsNullForSQL() & "(max(AUTO),0)+ 1 as NewValue from SuretyAccount where BranchCode = " & BranchID
            rsSureties = OpenDataTable(sQueryy, TableName, True)

            If rsSureties.Rows.Count > 0 Then
                GetNextSuretyAuto = CInt(IIf(IsDBNull(rsSureties.Rows(0).Item(0)), 1, rsSureties.Rows(0).Item(0)))
            Else
                GetNextSuretyAuto = 1
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetNextSuretyAuto", gModuleName, True)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' For one surety master and branch, lists each account that uses it. The left outer join keeps
    ''' accounts that have no LimitAccount row with a status other than 9. Their limit columns then
    ''' come back null, while suretyamount defaults to 0.
    ''' </summary>
    Public Function GetSuretyUsedList(ByVal pBranchCode As Integer, ByVal pAutoNo As Integer) As DataTable
        Const ModuleName As String = "GetSuretyUsedList"
        Try

            Dim sQuery As String = "select l.acno, l.LimitNumber,l.Drawingpower,l.amount as limitamount, " _
                                & GetIsNullForSQL() & "(sm.amount,0) as suretyamount " _
                                & " from suretymaster sm, suretyaccount sa Left Outer Join LimitAccount l " _
                                & "on sa.Acno=l.AcNo and l.status <> 9  " _
                                & "where sa.suretycode = sm.auto  and sm.Auto = " & pAutoNo _
                                & " and sa.branchcode=" & pBranchCode
            Return OpenDataTable(sQuery, TableName, True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, ModuleName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Works the other way from GetSuretyUsedList, listing every surety on one limit account with
    ''' its customer. The inner joins keep only accounts that have a LimitAccount row, and no limit
    ''' status is filtered here.
    ''' </summary>
    Public Function GetSuretyUsedListForLimit(ByVal pLimitAcNo As Long) As DataTable
        Const ModuleName As String = "GetSuretyUsedListForLimit"
        Try
            Dim sQuery As String = "select sm.auto,sm.custno,c.name,  l.LimitNumber,l.Drawingpower,l.amount as limitamount, " _
                                & GetIsNullForSQL() & "(sm.amount,0) as suretyamount " _
                                & " from suretymaster sm, suretyaccount sa, LimitAccount l, customer c " _
                                & "where sa.Acno=l.AcNo  and sm.custno=c.code and sa.suretycode = sm.auto  and sa.Acno = " & pLimitAcNo

            Return OpenDataTable(sQuery, TableName, True)
        Catch oEx As Exception
            Throw LANVOVEXError(oEx, ModuleName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A Nothing result from ExecuteScalar, as when no surety matches, yields an empty string;
    ''' otherwise the name is trimmed.
    ''' </summary>
    Function GetCustNameBySuretyMasterAuto(ByVal pSuretyMasterAuto As Integer) As String
        Dim sQuery As String = String.Empty
        Try
            sQuery = "Select Customer.Name from SuretyMaster,Customer  WHERE SuretyMaster.CustNo=Customer.Code and SuretyMaster.Auto=" & pSuretyMasterAuto
            Dim objName As Object
            objName = ExecuteScalar(sQuery, True)
            If Not objName Is Nothing Then
                Return objName.ToString.Trim
            End If
            Return ""
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCustNameBySuretyMasterAuto", gModuleName, True)
        End Try
    End Function
End Class
