' Reverses an amount against an account's interest-received records, taking it from each record's
' net amount in row order until it is used up. Each changed record is saved at once, and a failed
' save returns False.
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bNpaCal
    Inherits BusinessCommon

    Private Function IntMasterReve(ByRef Acno As Double, ByRef WorkingDate As Date, ByRef Amount As Decimal) As Boolean
        Dim Dt As DataTable
        Dim Interest As bInterestMaster
        Try
            IntMasterReve = False
            Dim dr As DataRow
            Dt = New DataTable
            Interest = New bInterestMaster
            Dt = Interest.IntReceiveOnMaster(Acno)
            For Each dr In Dt.Rows
                ' Rows whose record cannot be loaded are skipped and leave Amount unchanged.
                If Interest.GetRecord(dr.Item("Auto")) Then
                    ' Example: Amount 150 with net amounts 100 then 80 reverses 100 from the first
                    ' record and 50 from the second, leaving 30 there.
                    If Interest.NetAmount >= Amount Then
                        Interest.ReverseAmount += Amount
                        Interest.ReverseDate = Format(WorkingDate, "dd-MM-yyyy")
                        Interest.NetAmount -= Amount
                        If Not Interest.InsertUpdateRecord(DataUpdateEnum.Update) Then GoTo Err
                        Exit For
                    Else
                        Interest.ReverseAmount += Interest.NetAmount
                        Interest.ReverseDate = Format(WorkingDate, "dd-MM-yyyy")
                        ' Amount is ByRef, so the caller also sees the remainder shrink.
                        Amount -= Interest.NetAmount
                        Interest.NetAmount = 0
                        If Not Interest.InsertUpdateRecord(DataUpdateEnum.Update) Then GoTo Err
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IntMasterReceive", g_modName)
        Finally
            Dt = Nothing
            Interest = Nothing
        End Try
Err:
        ' Reached only through GoTo Err.
        Return False
    End Function
End Class
