''' <summary>
''' Stores and reads forward-booking rows, each identified within a branch and transaction date by
''' an Auto serial. InsertUpdateRecord gives a newly added first row a zero voucher number and the
''' next Auto from GetNextClgAuto, then saves the table. GetRecord reads a row back by the same
''' branch, date and Auto key. GetListToMergeIntoBookingClg lists authorised, unmerged bookings
''' whose forward date has arrived, in Auto order.
''' </summary>
Public Class dForwardBooking
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dForwardBooking"
    Protected Const TableName As String = "ForwardBooking"

    ''' <summary>
    ''' When sQuery is non-blank it runs unchanged instead of the lookup on auto, trndate and
    ''' branchcode. dt is handed on to OpenDataTable along with the query.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer, ByVal TrnDate As Object, ByVal BranchCode As Integer, _
                             Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Query As String
            If sQuery.Trim = "" Then
                Query = dbHelper.GetSelectQuery("forwardbooking") & " where auto=" & AutoNo & " and " & _
                                    "trndate='" & GetDateStringForSQL(CDate(TrnDate), False) & "' and " & _
                                    "branchcode=" & BranchCode

            Else
                Query = sQuery
            End If
            Return Me.OpenDataTable(Query, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only the first row is examined. If it is newly added, it gets vouchernumber 0 and the next
    ''' Auto for its branch and transaction date before the whole table is saved. A modified row
    ''' keeps its existing Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim Row As DataRow
        Dim BranchCode As Integer
        Dim vrPrsDate As Date
        Dim IsPresent As Boolean
        Dim lgRunNo As Long
        Dim cm As dRunningNumbers
        Try
            Row = dt.Rows(0)
            If Row.RowState = DataRowState.Added Then
                BranchCode = CInt(Row("BranchCode"))
                vrPrsDate = CDate(Row("TrnDate"))
                Row("vouchernumber") = 0
                Row("Auto") = GetNextClgAuto(BranchCode, vrPrsDate)
            End If
            InsertUpdateRecord = Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        Finally
            Row = Nothing
            cm = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the highest Auto stored for the branch and date, so numbering restarts
    ''' per branch and day. With Autos 1 to 4 present it returns 5. With none present, MAX yields
    ''' NULL and the result is 1. If no row comes back at all, the function ends with Integer's
    ''' default of 0.
    ''' </summary>
    Public Function GetNextClgAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim dt As New DataTable
        Dim Query As String
        Try
            Query = "select max(AUTO)+ 1 as NewValue from forwardbooking where BranchCode = " & BranchID & " and " & _
                        "trndate = '" & GetDateStringForSQL(TrnDate, False) & "'"

            dt = Me.OpenDataTable(Query, TableName, True)
            If dt.Rows.Count <> 0 Then
                GetNextClgAuto = CInt(IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0)))
                Exit Function
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextClgAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the branch's bookings whose forward booking date is on or before vrPrsDate, that are
    ''' authorised (1), and whose status and merge status are 0 or null, ordered by Auto.
    ''' </summary>
    Public Function GetListToMergeIntoBookingClg(ByVal lgBranchId As Integer, ByVal vrPrsDate As Object) As DataTable
        Try
            Dim Query As String = "select auto,trndate,forwardbookdate,clgtype,type,amount " & _
                            "from forwardbooking where branchcode=" & lgBranchId & " and " & _
                            "forwardbookdate<='" & GetDateStringForSQL(CDate(vrPrsDate), False) & "' and " & _
                            GetIsNullForSQL() & "(status,0)=0 and authorised=1 and " & _
                            GetIsNullForSQL() & "(mergestatus,0)=0 order by auto"
            Return Me.OpenDataTable(Query, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMergeIntoBookingClg", gModuleName, True)
        End Try
    End Function
End Class
