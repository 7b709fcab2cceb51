' Validates and deletes cashier cash transactions by working on the denomination counts
' (mvarC10000 through mvarCoin10) already held in the instance. IsValidCashInTransitTrans reloads
' a stored transaction and checks that every note and coin count matches the instance's counts. It
' can also run a credit-balance check through IsCashInTransAcInCredit. IsValid checks that the
' receiving cashier holds enough of each denomination. DeleteCashierTrn briefly switches
' mvarOptionID for the UpdateCashier call, then saves the row with a new status. Every check
' appends "|"-separated messages to the shared ErrorStr rather than throwing, and callers read
' ErrorStr after a False result.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bCashierTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Checks that the stored transaction named by auto number, date and branch has exactly the
    ''' same denomination counts as this instance. The Boolean result says whether they match, and
    ''' the reasons go into ErrorStr.
    ''' </summary>
    Public Function IsValidCashInTransitTrans(ByVal pOrgCashierAuto As Long, ByVal pOrgCashierTrnDate As Object, ByVal pOrgCashierTrnBrCode As Long) As Boolean
        Try
            Dim rsTemp As DataTable
            Dim mvarC10000 As Long
            Dim mvarC5000 As Long
            Dim mvarC2000 As Long
            Dim mvarC1000 As Long
            Dim mvarC500 As Long
            Dim mvarC200 As Long
            Dim mvarC100 As Long
            Dim mvarC50 As Long
            Dim mvarC25 As Long
            Dim mvarC20 As Long
            Dim mvarC10 As Long
            Dim mvarC5 As Long
            Dim mvarC2 As Long
            Dim mvarC1 As Long
            Dim mvarCoins As Decimal
            Dim mvarC250 As Long
            Dim mvarCoin1 As Long
            Dim mvarCoin2 As Long
            Dim mvarCoin5 As Long
            Dim mvarCoin10 As Long

            ' objDCashier is created on first use and then reused on later calls to this object.
            If objDCashier Is Nothing Then
                objDCashier = New Solroza.Banking.CBS.CBSData.dCashierTransactions
            End If

            rsTemp = objDCashier.GetRecord(pOrgCashierAuto, pOrgCashierTrnDate, pOrgCashierTrnBrCode, "")

            ' A missing record replaces anything already in ErrorStr with message Msg0191 and
            ' stops before any denomination is compared.
            If rsTemp.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0191") & "|"
                Return False
            End If

            With rsTemp

                ' A DBNull column counts as zero, so a NULL stored count matches an instance count
                ' of 0. IIf evaluates both branches, but reading the DBNull value itself is
                ' harmless; only the chosen result is converted to Long.
                mvarC10000 = IIf(IsDBNull(.Rows(0)("C10000")), 0, .Rows(0)("C10000"))
                mvarC5000 = IIf(IsDBNull(.Rows(0)("C5000")), 0, .Rows(0)("C5000"))
                mvarC2000 = IIf(IsDBNull(.Rows(0)("C2000")), 0, .Rows(0)("C2000"))
                mvarC1000 = IIf(IsDBNull(.Rows(0)("C1000")), 0, .Rows(0)("C1000"))
                mvarC500 = IIf(IsDBNull(.Rows(0)("C500")), 0, .Rows(0)("C500"))
                mvarC200 = IIf(IsDBNull(.Rows(0)("C200")), 0, .Rows(0)("C200"))
                mvarC100 = IIf(IsDBNull(.Rows(0)("C100")), 0, .Rows(0)("C100"))
                mvarC50 = IIf(IsDBNull(.Rows(0)("C50")), 0, .Rows(0)("C50"))
                mvarC25 = IIf(IsDBNull(.Rows(0)("C25")), 0, .Rows(0)("C25"))
                mvarC20 = IIf(IsDBNull(.Rows(0)("C20")), 0, .Rows(0)("C20"))
                mvarC10 = IIf(IsDBNull(.Rows(0)("C10")), 0, .Rows(0)("C10"))
                mvarC5 = IIf(IsDBNull(.Rows(0)("C5")), 0, .Rows(0)("C5"))
                mvarC2 = IIf(IsDBNull(.Rows(0)("C2")), 0, .Rows(0)("C2"))
                mvarC1 = IIf(IsDBNull(.Rows(0)("C1")), 0, .Rows(0)("C1"))
                ' Coins is read into a Decimal, unlike the other counts, so fractional coin
                ' amounts survive the comparison below.
                mvarCoins = IIf(IsDBNull(.Rows(0)("Coins")), 0, .Rows(0)("Coins"))
                mvarC250 = IIf(IsDBNull(.Rows(0)("C250")), 0, .Rows(0)("C250"))
                mvarCoin1 = IIf(IsDBNull(.Rows(0)("Coin1")), 0, .Rows(0)("Coin1"))
                mvarCoin2 = IIf(IsDBNull(.Rows(0)("Coin2")), 0, .Rows(0)("Coin2"))
                mvarCoin5 = IIf(IsDBNull(.Rows(0)("Coin5")), 0, .Rows(0)("Coin5"))
                mvarCoin10 = IIf(IsDBNull(.Rows(0)("Coin10")), 0, .Rows(0)("Coin10"))

            End With

            ' Each mismatch appends one message and the checks carry on, so every differing
            ' denomination is reported together. For example, if the instance holds 12 of C10000
            ' and the stored row 15, the message is "Denomination 10000 Differs By 3 Numbers|".
            If Me.mvarC10000 <> mvarC10000 Then
                ErrorStr = ErrorStr & "Denomination 10000 Differs By " & Math.Abs(Me.mvarC10000 - mvarC10000) & " Numbers|"
            End If
            If Me.mvarC5000 <> mvarC5000 Then
                ErrorStr = ErrorStr & "Denomination 5000 Differs By " & Math.Abs(Me.mvarC5000 - mvarC5000) & " Numbers|"
            End If
            If Me.mvarC2000 <> mvarC2000 Then
                ErrorStr = ErrorStr & "Denomination 2000 Differs By " & Math.Abs(Me.mvarC2000 - mvarC2000) & " Numbers|"
            End If
            If Me.mvarC1000 <> mvarC1000 Then
                ErrorStr = ErrorStr & "Denomination 1000 Differs By " & Math.Abs(Me.mvarC1000 - mvarC1000) & " Numbers|"
            End If
            If Me.mvarC500 <> mvarC500 Then
                ErrorStr = ErrorStr & "Denomination 500 Differs By " & Math.Abs(Me.mvarC500 - mvarC500) & " Numbers|"
            End If
            If Me.mvarC200 <> mvarC200 Then
                ErrorStr = ErrorStr & "Denomination 200 Differs By " & Math.Abs(Me.mvarC200 - mvarC200) & " Numbers|"
            End If
            If Me.mvarC100 <> mvarC100 Then
                ErrorStr = ErrorStr & "Denomination 100 Differs By " & Math.Abs(Me.mvarC100 - mvarC100) & " Numbers|"
            End If
            If Me.mvarC50 <> mvarC50 Then
                ErrorStr = ErrorStr & "Denomination 50 Differs By " & Math.Abs(Me.mvarC50 - mvarC50) & " Numbers|"
            End If
            If Me.mvarC25 <> mvarC25 Then
                ErrorStr = ErrorStr & "Denomination 25 Differs By " & Math.Abs(Me.mvarC25 - mvarC25) & " Numbers|"
            End If
            If Me.mvarC20 <> mvarC20 Then
                ErrorStr = ErrorStr & "Denomination 20 Differs By " & Math.Abs(Me.mvarC20 - mvarC20) & " Numbers|"
            End If
            If Me.mvarC10 <> mvarC10 Then
                ErrorStr = ErrorStr & "Denomination 10 Differs By " & Math.Abs(Me.mvarC10 - mvarC10) & " Numbers|"
            End If
            If Me.mvarC5 <> mvarC5 Then
                ErrorStr = ErrorStr & "Denomination 5 Differs By " & Math.Abs(Me.mvarC5 - mvarC5) & " Numbers|"
            End If
            If Me.mvarC2 <> mvarC2 Then
                ErrorStr = ErrorStr & "Denomination 2 Differs By " & Math.Abs(Me.mvarC2 - mvarC2) & " Numbers|"
            End If
            If Me.mvarC1 <> mvarC1 Then
                ErrorStr = ErrorStr & "Denomination 1 Differs By " & Math.Abs(Me.mvarC1 - mvarC1) & " Numbers|"
            End If
            If Me.mvarCoins <> mvarCoins Then
                ErrorStr = ErrorStr & "Denomination Coins Differs By " & Math.Abs(Me.mvarCoins - mvarCoins) & " Numbers|"
            End If
            If Me.mvarC250 <> mvarC250 Then
                ErrorStr = ErrorStr & "Denomination 250 Differs By " & Math.Abs(Me.mvarC250 - mvarC250) & " Numbers|"
            End If
            If Me.mvarCoin1 <> mvarCoin1 Then
                ErrorStr = ErrorStr & "Denomination Coins 1 Differs By " & Math.Abs(Me.mvarCoin1 - mvarCoin1) & " Numbers|"
            End If
            If Me.mvarCoin2 <> mvarCoin2 Then
                ErrorStr = ErrorStr & "Denomination Coins 2 Differs By " & Math.Abs(Me.mvarCoin2 - mvarCoin2) & " Numbers|"
            End If
            If Me.mvarCoin5 <> mvarCoin5 Then
                ErrorStr = ErrorStr & "Denomination Coins 5 Differs By " & Math.Abs(Me.mvarCoin5 - mvarCoin5) & " Numbers|"
            End If
            If Me.mvarCoin10 <> mvarCoin10 Then
                ErrorStr = ErrorStr & "Denomination Coins 10 Differs By " & Math.Abs(Me.mvarCoin10 - mvarCoin10) & " Numbers|"
            End If
            ' The extra balance check runs only when a daily transaction object is attached and it
            ' is a credit of voucher type 1041. Otherwise only the denomination comparison decides
            ' the result.
            If MyDailyTrn IsNot Nothing Then
                With MyDailyTrn
                    If .VoucherType = 1041 And .CrDr = TransactionNatureEnum.TransCredit Then
                        If IsCashInTransAcInCredit() Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0192") & "|"
                            ' This returns at once, so ErrorStr keeps any denomination messages
                            ' already added, followed by Msg0192.
                            Return False
                        End If
                    End If
                End With
            End If


            ' Success requires ErrorStr to be blank after trimming, so text left in ErrorStr
            ' before this call also makes the result False. When messages exist, control falls
            ' through to the end and the function returns its default, False.
            If Trim(ErrorStr) = "" Then
                Return True
            End If

            rsTemp = Nothing

        Catch ex As Exception

            ' Any exception is rethrown through LANVOVEXError, tagged with this method name and
            ' the module name.
            Throw LANVOVEXError(ex, "IsValidCashInTransitTrans", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the branch GL/PL account for mvarBranchCode and mvarAcNo and reports whether adding
    ''' mvarAmount to its closing balance gives a positive result.
    ''' </summary>
    Private Function IsCashInTransAcInCredit() As Boolean
        Dim objAC As New bBranchGLPL
        Try
            If objAC.GetRecord(Me.mvarBranchCode, Me.mvarAcNo) Then
                ' For example, a closing balance of -5000 plus an amount of 3000 gives -2000, so
                ' the result is False; with an amount of 6000 it gives 1000, so the result is
                ' True. A result of exactly zero counts as not in credit.
                If objAC.ClosingBalance + Me.mvarAmount > 0 Then
                    Return True
                End If
            End If

            ' When the account is not found or the sum is not positive, no Return runs and the
            ' function yields False.
            objAC = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCashInTransAcInCredit", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Starts as True and only turns False when the receiving cashier's holdings fall short of this
    ''' transaction's counts or the cashier cannot be found. For any other option or direction the
    ''' method returns True without checking.
    ''' </summary>
    Public Function IsValid() As Boolean
        IsValid = True
        Dim objCashier As bCashier
        Try
            ' The check applies only to option 13 with mvarCrDr equal to 1. VB And evaluates both
            ' comparisons, but both are plain field tests.
            If mvarOptionID = 13 And mvarCrDr = 1 Then
                objCashier = New bCashier
                ' The cashier record is looked up by branch, currency and the destination cashier
                ' number, so the counts compared are those of mvarToCashierNo.
                If objCashier.GetRecordByCurrCode(mvarBranchCode, mvarCurrencyCode, mvarToCashierNo) Then
                    With objCashier
                        ' Each test subtracts the requested count from the cashier's count and
                        ' flags a negative result. For example, if the cashier has 4 of C1 and the
                        ' transaction needs 10, 4 - 10 = -6 and the message is "One By 6 No(s)|".
                        ' Every short denomination is listed, not just the first.
                        If .C1 - mvarC1 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "One By " & Math.Abs(.C1 - mvarC1) & " No(s)|"
                        End If
                        If .C10 - mvarC10 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Ten By " & Math.Abs(.C10 - mvarC10) & " No(s)|"
                        End If
                        If .C100 - mvarC100 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "One Hundred By " & Math.Abs(.C100 - mvarC100) & " No(s)|"
                        End If
                        If .C1000 - mvarC1000 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "One Thousand By " & Math.Abs(.C1000 - mvarC1000) & " No(s)|"
                        End If
                        If .C10000 - mvarC10000 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Ten Thousand By " & Math.Abs(.C10000 - mvarC10000) & " No(s)|"
                        End If
                        If .C2 - mvarC2 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Two By " & Math.Abs(.C2 - mvarC2) & " No(s)|"
                        End If
                        If .C20 - mvarC20 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Twenty By " & Math.Abs(.C20 - mvarC20) & " No(s)|"
                        End If
                        If .C25 - mvarC25 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Twenty Five By " & Math.Abs(.C25 - mvarC25) & " No(s)|"
                        End If
                        If .C200 - mvarC200 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Two Hundred By " & Math.Abs(.C200 - mvarC200) & " No(s)|"
                        End If
                        If .C2000 - mvarC2000 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Two Thousand By " & Math.Abs(.C2000 - mvarC2000) & " No(s)|"
                        End If
                        If .C5 - mvarC5 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Five By " & Math.Abs(.C5 - mvarC5) & " No(s)|"
                        End If
                        If .C50 - mvarC50 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Fifty By " & Math.Abs(.C50 - mvarC50) & " No(s)|"
                        End If
                        If .C500 - mvarC500 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Five Hundred By " & Math.Abs(.C500 - mvarC500) & " No(s)|"
                        End If
                        If .C5000 - mvarC5000 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Five Thousand By " & Math.Abs(.C5000 - mvarC5000) & " No(s)|"
                        End If
                        If .Coins - mvarCoins < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Coins By " & Math.Abs(.Coins - mvarCoins) & " No(s)|"
                        End If
                        If .C250 - mvarC250 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Two Fifty By " & Math.Abs(.C250 - mvarC250) & " No(s)|"
                        End If
                        If .Coin1 - mvarCoin1 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Coins 1 By " & Math.Abs(.Coin1 - mvarCoin1) & " No(s)|"
                        End If
                        If .Coin2 - mvarCoin2 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Coins 2 By " & Math.Abs(.Coin2 - mvarCoin2) & " No(s)|"
                        End If
                        If .Coin5 - mvarCoin5 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Coins 5 By " & Math.Abs(.Coin5 - mvarCoin5) & " No(s)|"
                        End If
                        If .Coin10 - mvarCoin10 < 0 Then
                            IsValid = False
                            ErrorStr = ErrorStr & "Coins 10 By " & Math.Abs(.Coin10 - mvarCoin10) & " No(s)|"
                        End If
                    End With
                    ' Msg0193 is put in front of the shortfall list, so the header comes before
                    ' the per-denomination lines and any earlier ErrorStr text.
                    If IsValid = False Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0193") & "|" & ErrorStr
                    End If
                Else
                    ' When the cashier record is missing, ErrorStr is overwritten rather than
                    ' appended to, and any earlier messages are lost.
                    IsValid = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0194") & "|"
                End If
            End If
            objCashier = Nothing
            Return IsValid
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Marks the transaction as deleted in two steps: it first calls UpdateCashier with option 7,
    ''' then saves the row with status 9. The result is whether the final save succeeded.
    ''' </summary>
    Public Function DeleteCashierTrn() As Boolean
        Dim lngOptionID As Integer
        Dim objCashierTran As Solroza.Banking.CBS.CBSData.dCashierTransactions
        Try
            lngOptionID = mvarOptionID
            ' The caller's option ID is saved first so it can be restored. Only the UpdateCashier
            ' call runs with option 7.
            mvarOptionID = 7
            If UpdateCashier() = True Then
                ' The option ID is restored before FillRs and the save, so the stored row carries
                ' the caller's option and not 7.
                mvarOptionID = lngOptionID
                mvarStatus = 9
                FillRs()
                objCashierTran = New Solroza.Banking.CBS.CBSData.dCashierTransactions
                ' The deletion is written through the data layer's insert/update routine using
                ' rsMain, as filled just above.
                DeleteCashierTrn = objCashierTran.InsertUpdateRecord(rsMain)
            Else
                ' If UpdateCashier fails, nothing is saved and the function returns its default,
                ' False.
                Exit Function
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteCashierTrn", gModuleName)
        Finally
            ' Finally restores the original option ID on every path, including the failed
            ' UpdateCashier branch and exceptions, so the object is never left holding option 7.
            mvarOptionID = lngOptionID
            objCashierTran = Nothing
        End Try
    End Function


End Class
