' Reads and updates DepositBooking rows and their link to ClearingTransactions. A booking is found
' by AutoNo or by the clearing branch, auto and date stored on it. UpdateFDAutoInClg writes the
' booking's AutoNo onto the matching clearing row, so the two rows refer to each other.
' PostingStatus is set to a given value by UpdateFDBookingStatus, or to 3 by
' UpdateFDBookingReleaseStatus, which also records DailyAuto, DailyTrnDate and DepNo.
' GetRecordsClgInQueue counts an account's bookings whose clearing row is not returned and whose
' status is not 9.
Imports Solroza.Banking.CBS.Enums
Public Class dDepositBooking

    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDepositBooking"
    Protected Const TableName As String = "DepositBooking"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Try
            Dim sSelect As String
            sSelect = "Select  " & dbHelper.GetFieldNames(TableName) & " from DepositBooking" & " where AutoNo = " & pAutoNo

            GetRecord = OpenDataTable(sSelect, "DepositBooking", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function GetRecordByClgDetails(ByVal pClgAuto As Integer, ByVal pClgTrnDate As DateTime, ByVal pClgBranch As Integer) As DataTable
        Try
            Dim sSelect As String
            sSelect = "Select  " & dbHelper.GetFieldNames(TableName) & " from DepositBooking " & _
                                    " where ClgTrnBranch = " & pClgBranch & " and ClgTrnAuto = " & pClgAuto & " and ClgTrnDate = '" & GetDateStringForSQL(pClgTrnDate, False) & "'"
            GetRecordByClgDetails = OpenDataTable(sSelect, "DepositBooking", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClgDetails", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' A HighAuto of 0 marks "not fetched yet", so GetNextAutoNo on the AutoNo column runs
            ' only if at least one row was added. If it returns 120, three added rows get 120, 121
            ' and 122.
            Dim HighAuto As Integer = 0
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If HighAuto = 0 Then
                        HighAuto = Me.GetNextAutoNo(TableName, "AutoNo")
                    End If
                    dr("AutoNo") = HighAuto
                    HighAuto += 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    Public Function UpdateFDAutoInClg(ByVal pAutoNo As Integer, ByVal pClgAuto As Integer, ByVal pClgTrnDate As DateTime, ByVal pClgBranch As Integer) As Boolean
        Try

            ' The result is True whenever ExecuteQuery does not throw, even if no clearing row
            ' matched.
            ExecuteQuery("Update ClearingTransactions set FDBookingAuto=" & pAutoNo & _
                         " where Auto=" & pClgAuto & _
                         " and TrnDate='" & GetDateStringForSQL(pClgTrnDate, False) & "'" & _
                         " and BranchCode=" & pClgBranch, True, 180)
            UpdateFDAutoInClg = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function UpdateFDBookingStatus(ByVal pAutoNo As Integer, ByVal pPostingStatus As Short) As Boolean

        Try

            ' Any status value is written as given; the only value this class hard-codes is 3, in
            ' the release update below.
            ExecuteQuery("Update DepositBooking set PostingStatus=" & pPostingStatus & _
                         " where AutoNo=" & pAutoNo, True, 180)
            UpdateFDBookingStatus = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateFDBookingStatus", gModuleName, True)
        End Try

    End Function
    Public Function UpdateFDBookingReleaseStatus(ByVal pAutoNo As Integer, ByVal pDailyAuto As Integer, ByVal pDailyTrnDate As Date, ByVal pDepNo As Integer) As Boolean

        Try

            ' Release sets status 3 and stores the posting details in one statement, so the status
            ' never changes without them.
            ExecuteQuery("Update DepositBooking set PostingStatus=3,DailyAuto=" & pDailyAuto & _
                         ",DailyTrnDate='" & GetDateStringForSQL(pDailyTrnDate, False) & "',DepNo=" & pDepNo & _
                         " where AutoNo=" & pAutoNo, True, 180)
            UpdateFDBookingReleaseStatus = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateFDBookingReleaseStatus", gModuleName, True)
        End Try

    End Function
    Public Function GetRecordsClgInQueue(ByVal pAcNo As Long) As Integer
        Try
            Dim obj As Object
            ' The text from GetIsNullForSQL is used as a null-replacing function. A missing
            ' ReturnIndicator counts as 0 (not returned), and a missing postingstatus counts as 0,
            ' so such bookings are counted.
            obj = Me.ExecuteScalar(" Select count(*) from DepositBooking d, ClearingTransactions c " & _
                                   " where d.ClgTrnAuto=c.Auto and d.ClgTrnDate=c.TrnDate and c.BranchCode=d.ClgTrnBranch " & _
                                   " and " & GetIsNullForSQL() & "(c.ReturnIndicator,0)=0 and " & GetIsNullForSQL() & "(d.postingstatus,0)<>9 " & _
                                   " and d.acno=" & pAcNo, True)
            ' With no rows, count(*) gives 0; a Nothing or DBNull result is also reported as 0.
            If obj Is Nothing OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CInt(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsClgInQueue", gModuleName, True)
        End Try
    End Function
End Class
