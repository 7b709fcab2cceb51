' Posts a branch's pending offline transactions one record at a time. The list comes from
' dDailytransactions.GetOffLineTrnList, is flattened into a delimited string, and each record's ID
' and fail-reason code go to bDailyTransactions.UpdateOffLineTransaction. Callers learn each
' record's outcome through the Posted or Error_Renamed event, which carries the record ID and the
' warning or error text; exceptions are wrapped with the module name and rethrown.
Imports Solroza.Banking.CBS.CBSData
Public Class bOffLineTransactions
    Inherits BusinessCommon
    Const g_modName = "Solroza.Banking.CBS.CBSProc.bOffLineTransactions"
    Public Event Posted(ByRef RecNo As Integer, ByRef Message As String)
    Public Event Error_Renamed(ByRef RecNo As Integer, ByRef Message As String)
    Public Function PostOffLineTransactions(ByVal BranchID As Integer) As Boolean
        Dim dr As Short
        Dim Data As Object, SplData As Object, mvarMsg As String
        Dim mvarFailReasonCode As Integer, mvarTrnBookDate As Date, vrID As Integer
        Dim bResult As Boolean
        Dim objDailyTrans As bDailyTransactions
        Dim objTrans As dDailytransactions
        Try
            objTrans = New dDailytransactions
            PostOffLineTransactions = False
            ' The list is split into records on "|" and into fields on "^"; fields 0, 1 and 2 are
            ' read as record ID, book date and fail-reason code.
            Dim mvarData As String = GetStrings(objTrans.GetOffLineTrnList(BranchID), "^", "|")
            objTrans = Nothing
            ' With no pending records the method returns True and raises no events.
            If mvarData = "" Then
                PostOffLineTransactions = True
                Exit Function
            End If
            objDailyTrans = New bDailyTransactions
            Data = Split(mvarData, "|")
            ' The loop stops one short of the last split element, so a trailing "|" yields no
            ' empty record: "5^x^0|7^x^2|" gives three elements and two records.
            For dr = 0 To UBound(Data) - 1
                SplData = Split(Data(dr), "^")
                vrID = Val(SplData(0))
                ' This is an implicit conversion to Date; a value that cannot be parsed throws,
                ' which ends the loop for the remaining records.
                mvarTrnBookDate = SplData(1)
                mvarFailReasonCode = Val(SplData(2))
                bResult = objDailyTrans.UpdateOffLineTransaction(mvarFailReasonCode, vrID)
                ' A failed record raises Error_Renamed and the loop moves on to the next record.
                If bResult = True Then
                    mvarMsg = objDailyTrans.WarningMessages
                    RaiseEvent Posted(vrID, mvarMsg)
                Else
                    mvarMsg = objDailyTrans.ErrorStr
                    RaiseEvent Error_Renamed(vrID, mvarMsg)
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostOffLineTransactions", g_modName)
        Finally
            objTrans = Nothing
            objDailyTrans = Nothing
            Data = Nothing
            SplData = Nothing
        End Try
    End Function

End Class
