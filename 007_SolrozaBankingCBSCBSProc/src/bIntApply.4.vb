' Posts periodic interest for the accounts loaded in rsAcMst. Each routine sets a RowFilter on the
' table's DefaultView and walks the matching rows. For each row it rounds the amount with RoundOff
' and adds it to a branch running total. It then loads the vnDT* fields and calls sSaveDailyTrn,
' which takes no arguments, once per voucher. Every routine replaces the filter on the same
' DefaultView, so the filter left behind is the last one set and the loops must not be
' interleaved. Minimums and round-off settings come from dr rather than from the account row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums

Partial Public Class bIntApply
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    

#Region "Interest Rate"


#Region "Apply Normal Cr"
    ''' <summary>
    ''' Posts positive credit interest for accounts with InterestIndCr = 0. Returns Nothing; any
    ''' error is rethrown through LANVOVEXError with this routine's name.
    ''' </summary>
    Private Function fApplyNormalCr() As Object
        Try


            Dim RDView As DataView

            Dim i As Int32
            Dim vnIntIndCr As Int16
            Dim vnCrInt, vnMinCrInt, vnTaxOnCrInt As Decimal
            Dim roundMult As Int32
            RDView = rsAcMst.DefaultView
            ' Only rows with no credit indicator and a positive credit interest pass. A null in
            ' either column counts as 0, so a null CrInterest is excluded.
            RDView.RowFilter = " isnull(InterestIndCr,0) = 0 and isnull(CrInterest,0) > 0 "
            Dim Message As String

            For i = 0 To RDView.Count - 1
                vnIntIndCr = IIf(IsDBNull(RDView(i)("InterestIndCr")), 0, RDView(i)("InterestIndCr"))
                vnCrInt = IIf(IsDBNull(RDView(i)("CrInterest")), 0, RDView(i)("CrInterest"))
                vnTaxOnCrInt = IIf(IsDBNull(RDView(i)("TaxOnCrInt")), 0, RDView(i)("TaxOnCrInt"))


                ' This repeats the filter test with the same null-to-0 handling, so every row in
                ' the view passes it.
                If vnIntIndCr = 0 And vnCrInt > 0 Then
                    vnMinCrInt = IIf(IsDBNull(dr("MinInterestTopay")), 0, dr("MinInterestTopay"))


                    Message = RDView(i)("AcNo") & " - " & RDView(i)("Name").ToString.Trim & " Currency : " & IIf(IsDBNull(RDView(i)("CurrencyCode")), "", RDView(i)("CurrencyCode"))
                    RaiseEvent InfoMsg(Message)
                    vnDTAmount = IIf(IsDBNull(RDView(i)("CrInterest")), 0, RDView(i)("CrInterest"))
                    ' The setting is converted through Decimal before CInt, so a fractional value
                    ' is rounded to a whole number; a .5 goes to the nearest even number.
                    roundMult = CInt(CDec(IIf(IsDBNull(dr("CreditInterestRoundOff")), 0, dr("CreditInterestRoundOff"))))

                    vnDTAmount = RoundOff(vnDTAmount, roundMult)
                    ' A rounded amount below the minimum is not posted, and the row's TaxOnCrInt
                    ' is zeroed in memory. E.g. with a minimum of 5, 4.00 posts nothing while 5.00
                    ' posts. A null minimum is 0, so then every positive amount posts.
                    If vnDTAmount < vnMinCrInt Then
                        RDView(i).Row("TaxOnCrInt") = 0
                        vnTaxOnCrInt = 0
                    Else
                        ' vnBrNormalCr is only added to here, never reset, so it carries totals
                        ' across calls.
                        vnBrNormalCr = vnBrNormalCr + vnDTAmount

                        vnDTCrDr = 3
                        vsDTParticular = "Normal Cr. Int. " & RDView(i)("AcNo")
                        vnDTAcNo = RDView(i)("AcNo")
                        vnDTTrnType = TransactionTypeEnum.IntAppl
                        vnDTBrCode = RDView(i)("BranchCode")
                        vnDTVchType = enuVoucherType.VchInterestCredit
                        sSaveDailyTrn()
                    End If

                End If

                ' The Windows Forms message queue is pumped three times for every row, posted or
                ' not, so InfoMsg handlers and the screen can update during long runs.
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
            Next i


            Exit Function

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "fApplyNormalCr", g_modName))
        End Try

    End Function
#End Region

#Region "Apply Normal Cr Islamic"
    ''' <summary>
    ''' Islamic variant of the credit run. It takes accounts with any nonzero credit interest, so
    ''' negative amounts are posted as loss-sharing debits.
    ''' </summary>
    Private Function fApplyNormalCrIslamic() As Object
        Try


            Dim RDView As DataView

            Dim i As Int32
            Dim vnIntIndCr As Int16
            Dim vnCrInt, vnMinCrInt, vnTaxOnCrInt As Decimal
            Dim roundMult As Int32
            RDView = rsAcMst.DefaultView
            ' Unlike the conventional filter, <> 0 lets negative CrInterest through.
            RDView.RowFilter = " isnull(InterestIndCr,0) = 0 and isnull(CrInterest,0) <> 0 "
            Dim Message As String

            For i = 0 To RDView.Count - 1
                vnIntIndCr = IIf(IsDBNull(RDView(i)("InterestIndCr")), 0, RDView(i)("InterestIndCr"))
                vnCrInt = IIf(IsDBNull(RDView(i)("CrInterest")), 0, RDView(i)("CrInterest"))
                vnTaxOnCrInt = IIf(IsDBNull(RDView(i)("TaxOnCrInt")), 0, RDView(i)("TaxOnCrInt"))


                If vnIntIndCr = 0 And vnCrInt <> 0 Then
                    vnMinCrInt = IIf(IsDBNull(dr("MinInterestTopay")), 0, dr("MinInterestTopay"))


                    Message = RDView(i)("AcNo") & " - " & RDView(i)("Name").ToString.Trim & " Currency : " & IIf(IsDBNull(RDView(i)("CurrencyCode")), "", RDView(i)("CurrencyCode"))
                    RaiseEvent InfoMsg(Message)
                    vnDTAmount = IIf(IsDBNull(RDView(i)("CrInterest")), 0, RDView(i)("CrInterest"))
                    roundMult = CInt(CDec(IIf(IsDBNull(dr("CreditInterestRoundOff")), 0, dr("CreditInterestRoundOff"))))

                    vnDTAmount = RoundOff(vnDTAmount, roundMult)
                    ' Only positive amounts under the minimum are skipped; a negative amount
                    ' always posts. E.g. with a minimum of 5, 3.00 is skipped and 7.00 posts as
                    ' Profit Sharing. An amount of -3.00 posts as Loss Sharing of 3.00 with code
                    ' 6.
                    If vnDTAmount < vnMinCrInt And vnDTAmount > 0 Then
                    Else
                        ' The branch total is added before Math.Abs, so losses reduce
                        ' vnBrNormalCr. For example, +7.00 and -3.00 leave it 4.00 higher.
                        vnBrNormalCr = vnBrNormalCr + vnDTAmount

                        If vnDTAmount > 0 Then
                            vnDTCrDr = 3
                            vsDTParticular = "Profit Sharing " & RDView(i)("AcNo")
                        Else
                            vnDTCrDr = 6
                            vsDTParticular = "Loss Sharing " & RDView(i)("AcNo")
                        End If
                        ' The voucher amount is made positive; the direction is carried by
                        ' vnDTCrDr and the particular instead.
                        vnDTAmount = Math.Abs(vnDTAmount)
                        vnDTAcNo = RDView(i)("AcNo")
                        vnDTTrnType = TransactionTypeEnum.IntAppl
                        vnDTBrCode = RDView(i)("BranchCode")
                        vnDTVchType = enuVoucherType.VchInterestCredit
                        sSaveDailyTrn()
                    End If

                End If

                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
            Next i


            Exit Function

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "fApplyNormalCrIslamic", g_modName))
        End Try

    End Function
#End Region

#Region "Apply Penal Dr"      'This routine is used for both OverDue Penal Int. and Min Dr. Int.
    ''''<summary>NO DB OBJECTS</summary>
    Private Function fApplyPenalDr() As Object
        Try

            Dim RDView As DataView
            Dim vnMinDrInt, vnPnlInt As Decimal
            Dim roundMult As Int32
            ' The bank nature decides both the row filter and whether the minimum is enforced
            ' below.
            Dim bankNature As BankNatureEnum = GetBankNature()
            Dim vnIntIndDr, vnIntIndPnl As Int16

            RDView = rsAcMst.DefaultView
            ' MELRETEC takes accounts with InterestIndDr = 1. Other natures take accounts with
            ' both the debit and penal indicators at 0.
            If bankNature = BankNatureEnum.MELRETEC Then
                RDView.RowFilter = " isnull(InterestIndDr,0) = 1 and isnull(PenalInterest,0)>0 "
            Else
                RDView.RowFilter = " isnull(InterestIndDr,0) = 0 and isnull(InterestIndPenal,0) = 0 and isnull(PenalInterest,0)>0 "
            End If
            Dim Message As String

            For i As Integer = 0 To RDView.Count - 1
                vnIntIndPnl = IIf(IsDBNull(RDView(i)("InterestIndPenal")), 0, RDView(i)("InterestIndPenal"))
                vnIntIndDr = IIf(IsDBNull(RDView(i)("InterestIndDr")), 0, RDView(i)("InterestIndDr"))
                vnPnlInt = IIf(IsDBNull(RDView(i)("PenalInterest")), 0, RDView(i)("PenalInterest"))

                ' This repeats the filter test. For MELRETEC the filter alone guarantees
                ' PenalInterest > 0.
                If (vnIntIndPnl = 0 And vnIntIndDr = 0 And vnPnlInt > 0) OrElse (vnIntIndDr = 1 AndAlso bankNature = BankNatureEnum.MELRETEC) Then
                    ' EVBEFEN raises a small penal amount to the minimum instead of skipping it.
                    ' E.g. penal 3.40 with a minimum of 10 posts 10.
                    If bankNature = BankNatureEnum.EVBEFEN Then
                        vnMinDrInt = IIf(IsDBNull(dr("MinDebitInterestTocharge")), 0, dr("MinDebitInterestTocharge"))
                        If vnPnlInt < vnMinDrInt Then
                            vnPnlInt = vnMinDrInt
                        End If
                    End If

                    vnDTAmount = vnPnlInt
                    ' Rounding happens after the minimum is applied, so a raised amount is rounded
                    ' too.
                    roundMult = CInt(CDec(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff"))))

                    vnDTAmount = RoundOff(vnDTAmount, roundMult)

                    ' Both vnBrPenal and decTodAmount further down take the rounded amount.
                    vnBrPenal = vnBrPenal + vnDTAmount

                    vnDTCrDr = 6
                    vsDTParticular = "Penal Dr. Int. "
                    vnDTAcNo = RDView(i)("AcNo")
                    vnDTTrnType = TransactionTypeEnum.IntAppl
                    vnDTBrCode = RDView(i)("BranchCode")
                    vnDTVchType = VoucherTypesEnum.Penal_Interest
                    ' Term-based accounts get the term debit interest voucher type in place of the
                    ' penal one.
                    If RDView(i)("BaseType") = BaseTypeEnum.Term Then
                        vnDTVchType = enuVoucherType.VchTermAcDebitInterest
                    End If
                    If bankNature = BankNatureEnum.MELRETEC Then
                        ' Writes the applied amount back into the in-memory row, for MELRETEC
                        ' only.
                        RDView(i)("PnlAppliedAmt") = vnDTAmount
                    End If

                    Message = RDView(i)("AcNo") & " - " & RDView(i)("Name").ToString.Trim & " Currency : " & IIf(IsDBNull(RDView(i)("CurrencyCode")), "", RDView(i)("CurrencyCode"))
                    RaiseEvent InfoMsg(Message)

                    decTodAmount = decTodAmount + vnDTAmount

                    ' One voucher is saved per qualifying row, after the progress message is
                    ' raised.
                    sSaveDailyTrn()
                End If
            Next i


            Exit Function

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "fApplyPenalDr", g_modName))
        End Try

    End Function
#End Region

#Region "Apply FLDS IntQ Dr"
    ''' <summary>
    ''' Posts FLDSIQInterest as a penal debit for rows whose FLDSIQ indicator is 0. It applies no
    ''' minimum check and raises no progress message.
    ''' </summary>
    Private Function fApplyFLDSIQDr() As Object
        Try

            Dim RDView As DataView

            Dim i As Int32
            Dim roundMult As Int32

            RDView = rsAcMst.DefaultView
            RDView.RowFilter = " isnull(InterestIndFLDSIQ,0) = 0  and isnull(FLDSIQInterest,0) > 0 "

            For i = 0 To RDView.Count - 1
                ' The filter keeps only rows with FLDSIQInterest > 0, so this direct read meets no
                ' null.
                vnDTAmount = RDView(i)("FLDSIQInterest")

                ' Here CInt converts the setting directly, without the Decimal step used in the
                ' credit and penal routines.
                roundMult = CInt(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))

                vnDTAmount = RoundOff(vnDTAmount, roundMult)

                ' This adds into vnBrPenal, the same total that fApplyPenalDr adds to, so both
                ' feed one branch penal figure.
                vnBrPenal = vnBrPenal + vnDTAmount

                vnDTCrDr = 6
                vsDTParticular = "Penal Dr. Int. "
                vnDTAcNo = RDView(i)("AcNo")
                vnDTTrnType = TransactionTypeEnum.IntAppl

                vnDTBrCode = RDView(i)("BranchCode")
                vnDTVchType = VoucherTypesEnum.Penal_Interest

                sSaveDailyTrn()

            Next i


            Exit Function

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "fApplyFLDSIQDr", g_modName))
        End Try

    End Function
#End Region

#Region "Apply Accumulate Dr"
    ''' <summary>
    ''' Posts accumulated debit interest for accounts with InterestIndDr = 1, the indicator value
    ''' that the non-MELRETEC penal filter excludes.
    ''' </summary>
    Private Function fApplyAccum() As Object
        Try


            Dim RDView As DataView

            Dim i As Int32
            Dim vnIntIndDr As Int16
            Dim vnDrInt As Decimal
            Dim roundMult As Int32
            RDView = rsAcMst.DefaultView
            RDView.RowFilter = " isnull(InterestIndDr,0) = 1 and isnull(DrInterest,0) > 0 "

            For i = 0 To RDView.Count - 1
                vnIntIndDr = IIf(IsDBNull(RDView(i)("InterestIndDr")), 0, RDView(i)("InterestIndDr"))
                vnDrInt = IIf(IsDBNull(RDView(i)("DrInterest")), 0, RDView(i)("DrInterest"))
                If vnIntIndDr = 1 And vnDrInt > 0 Then
                    ' Penal interest is folded into the same voucher. E.g. DrInterest 120.00 plus
                    ' PenalInterest 15.50 gives 135.50 before rounding, and a null penal adds 0.
                    vnDTAmount = RDView(i)("DrInterest") + IIf(IsDBNull(RDView(i)("PenalInterest")), 0, RDView(i)("PenalInterest"))

                    roundMult = CInt(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))
                    vnDTAmount = RoundOff(vnDTAmount, roundMult)

                    ' vnBrAccum is credited once per account with the rounded sum.
                    vnBrAccum = vnBrAccum + vnDTAmount

                    vnDTCrDr = 6
                    vsDTParticular = "Accumulated Int. "
                    vnDTAcNo = RDView(i)("AcNo")
                    vnDTTrnType = TransactionTypeEnum.IntAppl
                    vnDTBrCode = RDView(i)("BranchCode")
                    ' The voucher type is interest realisation, not the penal or term types used
                    ' by fApplyPenalDr.
                    vnDTVchType = enuVoucherType.VchInterestRealisation
                    sSaveDailyTrn()
                End If
            Next i


            Exit Function

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "fApplyAccum", g_modName))
        End Try

    End Function
#End Region

    ''' <summary>
    ''' EVBEFEN variant. Each account gets two vouchers: a contra on the account and an interest
    ''' apply on the interest receivable GL.
    ''' </summary>
    Private Function fApplyAccumEVBEFEN() As Object
        Try
            'This Accum for EVBEFEN bank
            Dim RDView As DataView
            Dim i As Int32
            Dim vnIntIndDr As Int16
            Dim vnDrInt As Decimal
            Dim vnIntReceivable As Double
            Dim roundMult As Int32

            RDView = rsAcMst.DefaultView
            ' Same filter as fApplyAccum, so the two routines select the same accounts.
            RDView.RowFilter = " isnull(InterestIndDr,0) = 1 and isnull(DrInterest,0) > 0 "

            ' The receivable GL number is read once, before the loop, and a null gives 0. It is
            ' held as Double and assigned to vnDTAcNo for the second voucher of every account.
            vnIntReceivable = IIf(IsDBNull(drAcType.Item("interestreceivableglacno")), 0, drAcType.Item("interestreceivableglacno"))

            For i = 0 To RDView.Count - 1
                vnIntIndDr = IIf(IsDBNull(RDView(i)("InterestIndDr")), 0, RDView(i)("InterestIndDr"))
                vnDrInt = IIf(IsDBNull(RDView(i)("DrInterest")), 0, RDView(i)("DrInterest"))
                If vnIntIndDr = 1 And vnDrInt > 0 Then
                    ' The amount is DrInterest plus a null-safe PenalInterest, as in fApplyAccum.
                    vnDTAmount = RDView(i)("DrInterest") + IIf(IsDBNull(RDView(i)("PenalInterest")), 0, RDView(i)("PenalInterest"))

                    roundMult = CInt(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))
                    vnDTAmount = RoundOff(vnDTAmount, roundMult)

                    ' The branch total counts the amount once, although two vouchers of that
                    ' amount are saved below.
                    vnBrAccum = vnBrAccum + vnDTAmount

                    vnDTCrDr = 6
                    vsDTParticular = "Accumulated Int. "
                    vnDTAcNo = RDView(i)("AcNo")
                    ' The first voucher is a Contra transaction on the customer account itself.
                    vnDTTrnType = TransactionTypeEnum.Contra
                    vnDTBrCode = RDView(i)("BranchCode")
                    vnDTVchType = enuVoucherType.VchInterestRealisation
                    sSaveDailyTrn()

                    ' The second voucher posts the same rounded amount against the receivable GL
                    ' as IntAppl. Its particular carries the customer account number so the two
                    ' entries can be matched.
                    vnDTCrDr = 6
                    vsDTParticular = "Accumulated Int. for A/c " & RDView(i)("AcNo")
                    vnDTAcNo = vnIntReceivable
                    vnDTTrnType = TransactionTypeEnum.IntAppl
                    vnDTBrCode = RDView(i)("BranchCode")
                    vnDTVchType = enuVoucherType.VchInterestRealisation
                    sSaveDailyTrn()
                End If
            Next i

            Exit Function

        Catch ex As Exception
            ' Errors from either save are wrapped with this routine's name. A failure in the
            ' second save comes after the first voucher has already been saved.
            Throw (LANVOVEXError(ex, "fApplyAccumEVBEFEN", g_modName))
        End Try

    End Function
#End Region

End Class
