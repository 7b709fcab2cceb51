' Builds an account's quarterly schedule from the bank year-end and the branch working date,
' restores account fields from a correction history table, and wraps data-layer calls for flexi
' details, interest updates, balances and report data. GenerateQISSchedule relies on GetQtrlyDates
' for the four quarter-end dates, then inserts one bQISTransaction row for each quarter not yet
' passed. ReverseCorrectionDetails and Dispose share the rsMain table, which must already hold the
' account row before a reversal. The data wrappers each create a fresh dAccountMaster and rethrow
' failures through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData.clsCommon

Partial Public Class bAccountMaster
    Inherits BusinessCommon
    Implements IDisposable


    ''' <summary>
    ''' Inserts schedule rows only for quarters whose end is on or after the working date, so a
    ''' schedule created mid-year skips the quarters already over.
    ''' </summary>
    Function GenerateQISSchedule() As Boolean
        Dim strYrEndDt As Object = ""
        Dim strSecQtrEndDt As Object = "", strThirdQtrEndDt As Object = "", vFourthQtrEndDt As Object = ""
        Dim vRtnStartQtrDt(4)
        Dim vWrkDate As Object, strLastInstDate As Object
        Dim objclsQISTran As bQISTransaction
        Dim objclsSysParam As bBankParameters
        Dim pos As Short, iCount As Short
        Try
            objclsQISTran = New bQISTransaction
            objclsSysParam = New bBankParameters
            If objclsSysParam.GetRecord = True Then
                strLastInstDate = objclsSysParam.YearEndDate
            End If

            vWrkDate = FetchWorkingDate(BranchCode)
            ' The first argument receives the first quarter's end, not the year-end, and
            ' vFourthQtrEndDt receives the year-end itself.
            Call GetQtrlyDates(strYrEndDt, strSecQtrEndDt, strThirdQtrEndDt, vFourthQtrEndDt)
            ' Example: with the year ending in March, quarters end in June, September, December
            ' and March; a working date in November fails the first two tests, matches the third,
            ' and gives pos 2 with December and March. The four ranges cannot overlap, so at most
            ' one block sets pos.
            If CDate(vWrkDate) <= CDate(strYrEndDt) Then
                pos = 4
                vRtnStartQtrDt(0) = strYrEndDt
                vRtnStartQtrDt(1) = strSecQtrEndDt
                vRtnStartQtrDt(2) = strThirdQtrEndDt
                vRtnStartQtrDt(3) = vFourthQtrEndDt
            End If
            If CDate(vWrkDate) > CDate(strYrEndDt) And CDate(vWrkDate) <= CDate(strSecQtrEndDt) Then
                pos = 3
                vRtnStartQtrDt(0) = strSecQtrEndDt
                vRtnStartQtrDt(1) = strThirdQtrEndDt
                vRtnStartQtrDt(2) = vFourthQtrEndDt
            End If
            If CDate(vWrkDate) > CDate(strSecQtrEndDt) And CDate(vWrkDate) <= CDate(strThirdQtrEndDt) Then
                pos = 2
                vRtnStartQtrDt(0) = strThirdQtrEndDt
                vRtnStartQtrDt(1) = vFourthQtrEndDt
            End If
            If CDate(vWrkDate) > CDate(strThirdQtrEndDt) And CDate(vWrkDate) <= CDate(vFourthQtrEndDt) Then
                pos = 1
                vRtnStartQtrDt(0) = vFourthQtrEndDt
            End If
            ' A working date after the year-end matches no range, leaves pos at 0, and the loop
            ' inserts nothing while still returning True.
            For iCount = 0 To pos - 1
                ' The same bQISTransaction instance is reused, so every field is reassigned before
                ' each insert.
                With objclsQISTran
                    .Acno = Me.Acno
                    .BranchCode = Me.BranchCode
                    .QISMth = Month(CDate(vRtnStartQtrDt(iCount)))
                    ' QISMth and QISYr are the month and four-digit year of the same due date.
                    .QISYr = Val(CStr(Microsoft.VisualBasic.Compatibility.VB6.Format(vRtnStartQtrDt(iCount), "YYYY")))
                    .DueDate = vRtnStartQtrDt(iCount)
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            Next
            objclsSysParam = Nothing
            objclsQISTran = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateQISSchedule", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Derives the first day of the financial year from the parameter year-end, then steps 3, 6 and
    ''' 9 months forward and back one day to reach each quarter end; the fourth is the year-end
    ''' unchanged.
    ''' </summary>
    Public Sub GetQtrlyDates(ByRef vRtnIst As Object, ByRef vRtnIInd As Object, ByRef vRtnIIIrd As Object, ByRef vRtnIVth As Object)
        Dim vPrevYrEndDt As Object = ""
        Dim strYrEndDt As Object = ""
        Dim objclsSysParam As bBankParameters
        Try
            objclsSysParam = New bBankParameters
            If objclsSysParam.GetRecord = True Then
                strYrEndDt = objclsSysParam.YearEndDate
                ' Example: year-end 31 March, minus one year is 31 March of the prior year, plus
                ' one day is 1 April, the year's first day.
                vPrevYrEndDt = DateAdd(Microsoft.VisualBasic.DateInterval.Year, -1, strYrEndDt)
                vPrevYrEndDt = DateAdd(Microsoft.VisualBasic.DateInterval.Day, +1, vPrevYrEndDt)
            End If
            ' Counting months from the first day and then subtracting a day always lands on a
            ' month end: 1 April plus 3 months is 1 July, minus a day is 30 June. Adding months to
            ' a month end would keep the day number instead.
            vRtnIst = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 3, vPrevYrEndDt)
            vRtnIst = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, vRtnIst)
            vRtnIInd = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 6, vPrevYrEndDt)
            vRtnIInd = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, vRtnIInd)
            vRtnIIIrd = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 9, vPrevYrEndDt)
            vRtnIIIrd = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, vRtnIIIrd)
            vRtnIVth = strYrEndDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQtrlyDates", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Resets FlxAccountNo and FlxBalance to zero first, so an account with no flexi row leaves
    ''' zeros rather than values from an earlier call. Only the first returned row is read, DBNull
    ''' becomes 0, and the result is True unless an exception is rethrown.
    ''' </summary>
    Public Function GetFlexiDetails(ByVal AccountNo As Double) As Boolean
        Dim dAcMaster As dAccountMaster
        Dim objDT As New DataTable
        Try
            dAcMaster = New dAccountMaster

            FlxAccountNo = 0
            FlxBalance = 0

            objDT = dAcMaster.GetFlexiDetails(AccountNo)
            If objDT.Rows.Count Then
                FlxAccountNo = IIf(IsDBNull(objDT.Rows(0)("FlexiAcNo")), 0, objDT.Rows(0)("FlexiAcNo"))
                FlxBalance = IIf(IsDBNull(objDT.Rows(0)("FlexiBalance")), 0, objDT.Rows(0)("FlexiBalance"))
            End If
            dAcMaster = Nothing
            objDT = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFlexiDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Each history row's FieldCode is taken as a column index in rsMain, and its OldValue is
    ''' written back into rsMain's first row before the whole row is saved. Column 0 is never
    ''' restored because matching starts at 1, codes outside the column range are ignored, and a
    ''' later history row for the same field overwrites an earlier one. An empty history table skips
    ''' the save and returns False.
    ''' </summary>
    Public Function ReverseCorrectionDetails(ByRef rsHist As DataTable) As Boolean
        Dim i As Short
        Dim daM As dAccountMaster
        Dim dRow As DataRow

        Try
            If rsHist.Rows.Count Then
                For Each dRow In rsHist.Rows
                    For i = 1 To rsMain.Columns.Count - 1
                        With rsHist
                            ' Exit For leaves only the column loop, moving on to the next history
                            ' row once its column is found.
                            If dRow("FieldCode") = i Then
                                rsMain.Rows(0)(i) = dRow("OldValue")
                                Exit For
                            End If
                        End With
                    Next
                Next dRow
                daM = New dAccountMaster
                Return daM.InsertUpdateRecord(rsMain)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseCorrectionDetails", gModuleName)
        End Try
    End Function

    Public Function ChangeRatePattern(ByVal pPatternType As Solroza.Banking.CBS.Enums.EnumClass.InterestRateTypeEnum, ByVal pOldRatePattern As Short, ByVal pNewRatePattern As Short) As Boolean

    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' objHist is disposed only on an explicit Dispose call, while rsMain is cleared and disposed
    ''' on any pass; the disposed flag makes repeated calls do nothing.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If Not objHist Is Nothing Then objHist.Dispose()
            End If

            disposed = True
            objHist = Nothing

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

    Public Function InsertRecordInLetterAck(ByVal iAccountNo As Double, ByVal iReceivDate As Object, ByVal iRemarks As String, ByVal iReceiveOpr As Short) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns the data layer's own result for the acknowledgement insert.
            Return New dAccountMaster().InsertRecordInLetterAck(iAccountNo, iReceivDate, iRemarks, iReceiveOpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFlexiDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' decRevInt defaults to 0 when omitted, and all four amounts go to the data layer in one call.
    ''' </summary>
    Public Sub UpdateAcInterest(ByVal dblAcno As Double, ByVal decPenalInt As Decimal, ByVal decInd7Int As Decimal, ByVal decDrInt As Decimal, Optional ByVal decRevInt As Decimal = 0)
        Dim daM As New dAccountMaster
        Try
            daM.UpdateAcInterest(dblAcno, decPenalInt, decInd7Int, decDrInt, decRevInt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcInterest", gModuleName)
        Finally
            daM = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Overload for a single account and debit interest amount; the String overload below instead
    ''' passes a prebuilt update string and returns the data layer's result.
    ''' </summary>
    Public Sub UpdateDRInterest(ByVal dblAcno As Double, ByVal decDrInt As Decimal)
        Dim daM As New dAccountMaster
        Try
            daM.UpdateDrInterest(dblAcno, decDrInt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcInterest", gModuleName)
        Finally
            daM = Nothing
        End Try
    End Sub


    Public Function GetDrInterestEntryData(ByVal branchCode As Integer, ByVal openingDate As Date, ByVal currencyCode As String, ByVal fromAcType As Integer, ByVal toActype As Integer) As DataTable
        Dim daM As New dAccountMaster
        Try
            Return daM.GetDrInterestEntryData(branchCode, openingDate, currencyCode, fromAcType, toActype)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDrInterestEntryData", gModuleName)
        Finally
            daM = Nothing
        End Try
    End Function

    Public Function UpdateDRInterest(ByVal updateString As String) As Boolean
        Dim daM As New dAccountMaster
        Try
            Return daM.UpdateDrInterest(updateString)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDrInterest", gModuleName)
        Finally
            daM = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads only the clear balance through GetOnlyClearBalance rather than loading the full
    ''' account record.
    ''' </summary>
    Public Function GetClearBalance(ByVal pAcNo As Double) As Decimal
        Dim dAcMast As dAccountMaster
        Try
            dAcMast = New dAccountMaster
            Return dAcMast.GetOnlyClearBalance(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearBalance", gModuleName)
        Finally
            dAcMast = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Date range, branch, account-type string and amount range pass to the data layer unchanged.
    ''' </summary>
    Public Function GetDepositExcelFileGenerationdata(ByVal sDate As Date, ByVal eDate As Date, ByVal iBranchCode As Integer, ByVal StrAcType As String, ByVal sAmount As Decimal, ByVal eAmount As Decimal) As DataTable
        Try
            Dim dTran As New dAccountMaster
            Return dTran.GetDepositExcelFileGenerationdata(sDate, eDate, iBranchCode, StrAcType, sAmount, eAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositExcelFileGenerationdata", gModuleName)
        End Try
    End Function

End Class
