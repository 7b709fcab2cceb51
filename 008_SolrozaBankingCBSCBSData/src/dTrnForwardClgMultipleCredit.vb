' Reads and saves the credit lines of a forward clearing entry, each keyed by the clearing Auto,
' TrnDate, BranchCode and a CreditID. On save, InsertUpdateRecord gives each added row a CreditID
' through NextNumberInSave. It passes a key for the row's Auto, branch and date, plus a lambda
' that asks GetNextCreditSrNo for the database's next number. GetRecord and GetList read back one
' line or the CreditIDs of one entry.
Imports System.Data
Public Class dTrnForwardClgMultipleCredit
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnForwardClgMultipleCredit"
    Protected Const TableName As String = "TRNFORWARDCLGMULTIPLECREDIT"


#Region "GetRecord"
    ''' <summary>
    ''' An empty sQuery is replaced by the key query and written back through ByRef, so the caller
    ''' can reuse the SQL; any other text is run unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal ClgAuto As Integer, ByVal TrnDate As Object, ByVal BranchCode As Integer, ByVal CreditSrNo As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If String.IsNullOrEmpty(sQuery) Then
                sQuery = "select " & dbHelper.GetFieldNames(TableName) & " from TRNFORWARDCLGMULTIPLECREDIT where auto=" & ClgAuto & " and trndate='" & GetDateStringForSQL(CDate(TrnDate), False) & "' and branchcode=" & BranchCode & " and creditid=" & CreditSrNo
            Else
                sQuery = sQuery
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "InsertUpdateRecord"
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Created per save, so the values it holds last only for this call; it is handed to
            ' NextNumberInSave with each key.
            Dim assignedIds As New System.Collections.Generic.Dictionary(Of String, Integer)
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    Dim ClgAuto As Integer = CInt(dr("Auto"))
                    Dim TrnDate As Object = dr("TrnDate")
                    Dim BranchId As Integer = CInt(dr("BranchCode"))
                    ' The key joins Auto, BranchCode and the date as yyyyMMdd, so Auto 45 on
                    ' branch 3 gives "45|3|" plus eight date digits. A null TrnDate makes CDate
                    ' throw.
                    dr("CreditID") = NextNumberInSave(assignedIds, ClgAuto & "|" & BranchId & "|" & CDate(TrnDate).ToString("yyyyMMdd"), Function() GetNextCreditSrNo(ClgAuto, BranchId, CDate(TrnDate)))
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetNextValue"
    Private Function GetNextCreditSrNo(ByVal ClgAuto As Integer, ByVal BranchID As Integer, ByVal TrnDate As Date) As Short
        Try

            Dim sCriteria As String = ""
            sCriteria = "select " & GetIsNullForSQL() & "(max(creditid),0)+ 1 as NewValue from TRNFORWARDCLGMULTIPLECREDIT where auto=" & ClgAuto & " and branchcode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' "
            Dim rsOpen As DataTable = OpenDataTable(sCriteria, TableName, True)
            If rsOpen.Rows.Count <> 0 Then
                ' CShort throws OverflowException above 32767, and the catch rethrows it through
                ' LANVOVEXError.
                GetNextCreditSrNo = CShort(IIf(IsDBNull(rsOpen.Rows(0)(0)), 1, rsOpen.Rows(0)(0)))
                Exit Function
            End If
            rsOpen = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetList"
    ''' <summary>
    ''' Returns only the creditid column for the entry, in no set order.
    ''' </summary>
    Public Function GetList(ByVal BranchID As Integer, ByVal iRecNo As Integer, ByVal vTrnDate As Object) As DataTable
        Dim sCriteria As String = ""
        Try
            sCriteria = "select creditid from TRNFORWARDCLGMULTIPLECREDIT where branchcode=" & BranchID & " and auto=" & iRecNo & " and trndate='" & GetDateStringForSQL(CDate(vTrnDate), False) & "'"
            Dim rsOpen As DataTable = OpenDataTable(sCriteria, TableName, True)
            Return rsOpen
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

#End Region

End Class
