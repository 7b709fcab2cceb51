' Posts inward clearing credits as daily transactions and then posts or releases individual
' clearing records. InsertMultiple_Cr_In_Daily walks ObjTrnClgMultipleCrColl and fills the shared
' objDlyPost transaction object once per credit. For each credit it inserts a daily transaction,
' links it back to the clearing credit record, adds to per-clearing-type totals and can update GL
' figures. Class state is shared across calls: ErrorStr collects failure messages, and
' fintCurrVch, lngTotVch and flgCtrVchPost pace the PostCreditEvent progress messages.
' Post_ReleaseIndividualClearing parses a delimited list of records and passes the transaction
' numbers, joined by commas, to PostClearing or ReleaseClearing.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uCleringTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' vTotClgChq and vTotClgAmt must be indexable by ClgType and hold numbers, because each
    ''' successful credit adds to them. intNumber only matters when PostTransactionScope is "1",
    ''' where it picks how GL figures are updated.
    ''' </summary>
    Public Function InsertMultiple_Cr_In_Daily(ByRef vTotClgChq As Object, ByRef vTotClgAmt As Object, Optional ByVal intNumber As Integer = 1) As Boolean
        Dim objTo As uDailyTransactions
        Dim objGlTrn As dDailytransactions
        Dim dtBank As DataTable = Nothing
        Dim dtBranch As DataTable = Nothing
        Dim rowBank As DataRow()
        Dim rowBr As DataRow()
        Dim cityCode As Integer
        Dim i As Short
        Dim rtnVal As Boolean
        Dim vTrnDate As Object
        Dim varAcNo As Double
        Dim decAmount As Double
        Dim dtSpl As dTrnSpl
        Dim dtbTo As DataTable
        Try
            ' The function name serves as a flag that stays True unless an insert fails or an
            ' account is not found, and it is combined with rtnVal on return.
            InsertMultiple_Cr_In_Daily = True
            With ObjTrnClgMultipleCrColl

                ' Every posted transaction takes the branch working date, while the clearing
                ' details below use the TrnDate property.
                vTrnDate = FetchWorkingDate(BranchCode)
                ' Bank nature 11 loads the city's clearing bank and branch lists once for the
                ' lookups in the loop. Other natures leave the tables Nothing, and only the nature
                ' 11 branch reads them.
                If GetBankNature() = 11 Then
                    cityCode = New dBranchMaster().GetBranchCityCode(BranchCode)
                    dtBank = New dClearingBanks().GetList(myListOptions.CitywiseList, cityCode)
                    dtBranch = New dClearingBranches().GetList(myListOptions.CitywiseList, cityCode)
                End If
                ' The loop overwrites mvarAcNo and mvarAmount for each credit, so the original
                ' values are kept here and restored in Finally. They are restored only if they
                ' were nonzero.
                varAcNo = mvarAcNo
                decAmount = mvarAmount

                ' The collection is indexed from 1. Because i is a Short, more than 32767 items
                ' would overflow it.
                For i = 1 To .Count

                    If objDlyPost.Accounts Is Nothing Then
                        objDlyPost.Accounts = New bAccounts()
                    End If
                    ' This loads the credit account into the shared Accounts object, and AcType
                    ' and BaseType are then read from it.
                    If objDlyPost.Accounts.GetRecord(.Item(i).CreditAcno, Nothing, 0, 0, True, True) Then
                        ' fintCurrVch counts the vouchers posted since the last progress event.
                        fintCurrVch = fintCurrVch + 1

                        objTo = objDlyPost
                        objTo.InitTrn()

                        objTo.BranchCode = BranchCode
                        objTo.AcNo = ObjTrnClgMultipleCrColl.Item(i).CreditAcno
                        mvarAcNo = ObjTrnClgMultipleCrColl.Item(i).CreditAcno
                        objTo.AcType = objDlyPost.Accounts.AcType
                        objTo.TrnDate = vTrnDate
                        objTo.Amount = ObjTrnClgMultipleCrColl.Item(i).Amount

                        ' The Particulars text depends on bank nature and is always cut to 100
                        ' characters. Nature 10 uses only the credit's own text. Nature 11 puts
                        ' the credit text first with ", " only when it is not blank, then adds the
                        ' drawee, bank and clearing-branch codes and names. Any other nature
                        ' always appends the drawee, bank and branch codes.
                        If GetBankNature() = 10 Then
                            objTo.Particulars = Left(ObjTrnClgMultipleCrColl.Item(i).Particulars, 100)
                        ElseIf GetBankNature() = 11 Then
                            ' The lookup uses the class-level BankCode and ClgBranch, not values
                            ' from the credit. The names are cleared first, so a code that is not
                            ' found leaves them empty.
                            rowBank = dtBank.Select("Code=" & BankCode)
                            mvarBankName = ""
                            mvarClgBrName = ""
                            If rowBank.Length > 0 Then
                                mvarBankName = rowBank(0)("Name").ToString().Trim
                            End If
                            rowBr = dtBranch.Select("BankCode=" & BankCode & " and Code=" & ClgBranch)
                            If rowBr.Length > 0 Then
                                mvarClgBrName = rowBr(0)("Name").ToString.Trim
                            End If
                            dtBranch = New dClearingBranches().GetList(myListOptions.CitywiseList, cityCode)
                            objTo.Particulars = Left(IIf((ObjTrnClgMultipleCrColl.Item(i).Particulars & "").Trim() = "", "", (ObjTrnClgMultipleCrColl.Item(i).Particulars & "").Trim() & ", ") & "Drawee:" & Trim(drawername) & ", Bank:" & BankCode & " " & BankName & ",Clg Br:" & ClgBranch & " " & ClgBranchName, 100)
                        Else
                            objTo.Particulars = Left(ObjTrnClgMultipleCrColl.Item(i).Particulars & ", Drawee:" & Trim(drawername) & ", Bank:" & BankCode & ",Clg Br:" & ClgBranch, 100)
                        End If
                        objTo.CrDr = CrDr
                        objTo.TrnType = TrnType

                        ' For loan accounts, mvarAmount is set to this credit's amount before
                        ' setLoanRecValues runs. The resulting principal, interest, penal and
                        ' charges split is then copied onto the transaction.
                        If objDlyPost.Accounts.BaseType = BaseTypeEnum.LoanAccounts Then
                            objTo.VoucherType = VoucherTypesEnum.LN
                            mvarAmount = objTo.Amount
                            setLoanRecValues()
                            objTo.LoanRecPrinciple = LoanRecPrinciple
                            objTo.LoanRecInterest = LoanRecInterest
                            objTo.LoanRecPenal = LoanRecPenal
                            objTo.LoanRecCharges = mvarLoanRecCharges
                        Else
                            objTo.VoucherType = VoucherType
                        End If
                        ' These checks run after the loan branch, so they override LN as well. For
                        ' example, a PO voucher posted to a loan account is inserted as CO.
                        If (VoucherType = VoucherTypesEnum.PO) Or (VoucherType = VoucherTypesEnum.IN) Then
                            objTo.VoucherType = VoucherTypesEnum.CO
                        End If
                        If VoucherType = VoucherTypesEnum.REBO Then
                            objTo.VoucherType = VoucherTypesEnum.CO
                        End If
                        If VoucherType = VoucherTypesEnum.SPCO Then
                            objTo.VoucherType = VoucherTypesEnum.CO
                        End If
                        objTo.VoucherTakenFrom = VoucherTakenFrom
                        objTo.SystemGenerated = SystemGeneratedEnum.NotGenerated
                        objTo.ScrollID = ScrollID
                        objTo.EntryNode = EntryNode
                        objTo.Status = StatusTypeEnum.Normal
                        objTo.Operator_Renamed = Operator_Renamed
                        objTo.Supervisor = Supervisor

                        ' The clearing details take TrnDate for both the transaction date and the
                        ' booking date.
                        objTo.ClearingDetails.ClearingType = ClgType
                        objTo.ClearingDetails.CreditMultiIndicator = CreditMultiIndicator
                        objTo.ClearingDetails.BankCode = BankCode
                        objTo.ClearingDetails.BranchCode = BranchCode
                        objTo.ClearingDetails.Branch = ClgBranch
                        objTo.ClearingDetails.TrnDate = TrnDate
                        objTo.ClearingDetails.BookingDate = TrnDate
                        objTo.TrnProcessType = TransProcessEnum.ClearingTransaction
                        ' This applies only when BankShortName is "SDCB", compared
                        ' case-insensitively. A missing setting becomes "" through the & "" and
                        ' skips the block. dTrnSpl is created once and reused for every credit.
                        If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SDCB" Then
                            If dtSpl Is Nothing Then dtSpl = New dTrnSpl
                            dtbTo = dtSpl.GetAcDetails(objTo.AcNo)
                            If dtbTo.Rows(0).Item("IsMOF").ToString() = "1" Then
                                With objTo.RemitDetails
                                    .Favouring = objDlyPost.Particulars
                                    .IsForConstituentBank = IsVarTrue.IsVarFalse
                                    .RemBranchCode = objDlyPost.BranchCode
                                    .InstrumentAlpha = ""
                                    .SUBTRCODE = "DD"
                                    .InstrumentStatus = IsVarTrue.IsVarFalse
                                    .ModuleType = ModuleTypesEnum.SBA_DDI
                                End With
                                ' This assignment comes after all the other voucher-type choices,
                                ' so an IsMOF account is always posted as a demand draft.
                                objTo.VoucherType = VoucherTypesEnum.DemandDraft
                            End If
                            dtbTo.Clear()
                            dtbTo.Rows.Clear()
                            dtbTo.Dispose()
                            dtbTo = Nothing
                        End If

                        ' A failed insert does not stop the loop.
                        If objTo.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            rtnVal = True
                            ' For loan accounts, ValueAuto and ValueDate are set from the inserted
                            ' transaction before UpdateTrnLoanDetails is called.
                            If objDlyPost.Accounts.BaseType = BaseTypeEnum.LoanAccounts Then
                                ValueAuto = objTo.Auto_Renamed
                                ValueDate = objTo.ValueDate

                                UpdateTrnLoanDetails(ClearingPostCreditEnum.PostClearing)
                            End If

                            ' The clearing credit is reloaded by its key and stamped with the
                            ' daily transaction's Auto_Renamed and date, which links the two
                            ' records. If the reload or the update fails, the function returns
                            ' False at once, and credits already inserted stay posted.
                            If ObjTrnClgMultipleCrColl.Item(i).GetRecord(ObjTrnClgMultipleCrColl.Item(i).Auto_Renamed, ObjTrnClgMultipleCrColl.Item(i).TrnDate, ObjTrnClgMultipleCrColl.Item(i).BranchCode, ObjTrnClgMultipleCrColl.Item(i).CreditID) Then
                                ObjTrnClgMultipleCrColl.Item(i).ValueAuto = objDlyPost.Auto_Renamed
                                ObjTrnClgMultipleCrColl.Item(i).ValueDate = objDlyPost.TrnDate
                                rtnVal = ObjTrnClgMultipleCrColl.Item(i).InsertUpdateRecord(DataUpdateEnum.Update)
                                If rtnVal = False Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0271") & "|"
                                    Return rtnVal
                                Else
                                    ' strEventMsg is reassigned for each credit, so an event
                                    ' carries only the text of the credit that triggered it.
                                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0272"), objDlyPost.AcNo, ChequeNumber, objDlyPost.Amount) & "|"
                                    strEventMsg = strEventMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0273"), ClgType) & "|"
                                    ' Progress events are batched. Once fintCurrVch reaches
                                    ' flgCtrVchPost, the event fires, the count is taken off
                                    ' lngTotVch and the threshold drops to what remains. With 25
                                    ' vouchers and a threshold of 10, events fire after 10 and 20.
                                    ' The remaining 5 then becomes the threshold, so one more
                                    ' event fires after 25.
                                    If fintCurrVch >= flgCtrVchPost Then
                                        RaiseEvent PostCreditEvent(strEventMsg)
                                        strEventMsg = ""
                                        lngTotVch = lngTotVch - fintCurrVch
                                        fintCurrVch = 0
                                        If lngTotVch < flgCtrVchPost Then
                                            flgCtrVchPost = lngTotVch
                                        End If
                                    End If
                                End If
                            Else
                                rtnVal = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0274") & "|"
                                Return rtnVal
                            End If
                        Else
                            ' An insert failure or an unknown account does not stop the loop. The
                            ' function then returns False, and the failures show in ErrorStr.
                            rtnVal = False
                            InsertMultiple_Cr_In_Daily = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0275") & "|"
                        End If
                        objTo = Nothing
                    Else
                        ' An account that cannot be loaded is skipped without inserting anything.
                        rtnVal = False
                        InsertMultiple_Cr_In_Daily = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0276") & "|"
                    End If

                    ' Totals grow only for credits whose insert and link both succeeded, and each
                    ' credit counts once under its ClgType.
                    If rtnVal = True Then
                        vTotClgAmt(ClgType) = vTotClgAmt(ClgType) + .Item(i).Amount
                        vTotClgChq(ClgType) = vTotClgChq(ClgType) + 1

                        ' With intNumber 0, Generate_GL_Voucher is called with the class-level
                        ' totals after each successful credit. Any other value updates the GL
                        ' transaction and the credit balance with this credit's amount.
                        If ConfigurationManager.AppSettings.Get("PostTransactionScope") = "1" Then
                            If intNumber = 0 Then
                                Generate_GL_Voucher(vrTotClgTpChq, vrTotClgTpAmt, lngoutGlAcnoAuto, dbloutGlAcno, bytOutBaseType)
                            Else
                                objGlTrn = New dDailytransactions
                                objGlTrn.UpdateGlTrnasctions(lngoutGlAcnoAuto, .Item(i).Amount)
                                objGlTrn = New dDailytransactions
                                objGlTrn.UpdateBalance(dbloutGlAcno, TransactionNatureEnum.Credit, .Item(i).Amount, TransProcessEnum.Normal, bytOutBaseType, BranchCode)
                            End If
                        End If

                    End If

                Next
            End With
            ' An empty collection leaves rtnVal False. Three credits where the second account is
            ' missing return False even though the first and third were posted.
            Return rtnVal AndAlso InsertMultiple_Cr_In_Daily
        Catch excp As Exception
            ' Any exception is wrapped with the method name before it is rethrown.
            Throw LANVOVEXError(excp, "InsertMultiple_Cr_In_Daily", g_modName)
        Finally
            ' Finally runs on the early Returns as well, so the lookup tables are always released.
            If dtBank IsNot Nothing Then
                dtBank.Rows.Clear()
                dtBank.Clear()
                dtBank.Dispose()
                dtBank = Nothing
            End If
            If dtBranch IsNot Nothing Then
                dtBranch.Rows.Clear()
                dtBranch.Clear()
                dtBranch.Dispose()
                dtBranch = Nothing
            End If
            rowBank = Nothing
            rowBr = Nothing
            objGlTrn = Nothing
            ' A saved value of 0 cannot be told apart from "not set", so in that case the last
            ' credit's values remain.
            If varAcNo <> 0 Then
                mvarAcNo = varAcNo
            End If
            If decAmount <> 0 Then
                mvarAmount = decAmount
            End If


        End Try
    End Function

    ''' <summary>
    ''' vrPostingTrnLst holds records of the form branch^date^transaction, each ending in "|". For
    ''' example, "1^d^45|1^d^46|" posts "45,46" for branch 1 on date d. The result is True unless
    ''' the list is too short or the post or release fails.
    ''' </summary>
    Public Function Post_ReleaseIndividualClearing(ByVal Posting_Cr As ClearingPostCreditEnum, ByVal vrPostingTrnLst As Object) As Boolean
        Dim i As Integer
        Dim iTrnAuto As Integer
        Dim iBranch As Integer
        Dim vTrnDate As Object
        Dim arrRecords As Object
        Dim arrTranData As Object
        Dim vPostStr As Object
        Dim blnPosted As Boolean
        Try

            arrRecords = Split(CStr(vrPostingTrnLst), "|")
            Post_ReleaseIndividualClearing = True
            ' Each record ends in "|", so a list without at least one "|" has no complete record
            ' and is rejected.
            If UBound(arrRecords) < 1 Then
                Post_ReleaseIndividualClearing = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0277") & "|"
                Exit Function
            End If
            ' The loop stops before the empty element after the last "|". Branch and date are
            ' overwritten on each pass, so the last record's values apply to the whole list.
            For i = 0 To UBound(arrRecords) - 1
                arrTranData = Split(arrRecords(i), "^")
                iBranch = arrTranData(0)
                vTrnDate = arrTranData(1)
                iTrnAuto = arrTranData(2)

                vPostStr = vPostStr & arrTranData(2) & ","
            Next

            ' ClgType is kept locally and the property is reset before posting. A type of 0 passes
            ' Nothing, and a positive type is passed on.
            Dim intClgType As Short = ClgType
            ClgType = Nothing
            If vPostStr <> "" Then
                vPostStr = Left(vPostStr, Len(vPostStr) - 1)
            End If
            If Posting_Cr = ClearingPostCreditEnum.PostClearing Then
                If intClgType = 0 Then
                    blnPosted = PostClearing(iBranch, vTrnDate, Nothing, vPostStr)
                End If
                If intClgType > 0 Then
                    blnPosted = PostClearing(iBranch, vTrnDate, intClgType, vPostStr)
                End If
                ' A negative clearing type calls neither PostClearing call, which leaves blnPosted
                ' False and is reported as a failure.
                If blnPosted = False Then
                    ' iTrnAuto is the last record's number, even though the whole list was posted.
                    ' The function returns False and the failure is also reported through the
                    ' event.
                    Post_ReleaseIndividualClearing = False
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0278"), iTrnAuto)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
            ElseIf Posting_Cr = ClearingPostCreditEnum.ReleaseClearing Then
                ' A release always passes Nothing as the clearing type. Any other Posting_Cr value
                ' does nothing and returns True.
                Dim ts As Boolean = ReleaseClearing(iBranch, vTrnDate, Nothing, vPostStr)
                If ts = False Then
                    Post_ReleaseIndividualClearing = False
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0279"), iTrnAuto)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
            End If
        Catch exp As Exception
            ' The exception is wrapped with this method's name and rethrown.
            Throw LANVOVEXError(exp, "Post_ReleaseIndividualClearing", g_modName)
        End Try
    End Function

End Class
