' Loads and saves fixed-deposit transaction records (renewals, extensions, conversions,
' account-number and date changes, RD reversals) through the data-layer class dTrnFixedDeposit.
' The current record is kept in the shared rsMain table, and the row being edited in dr. Loading
' methods fill rsMain and call FillProperties to copy its first row into the object's properties;
' some also reload DepositMaster. InsertUpdateRecord checks the request, records cashier
' denominations, makes sure a row exists, copies properties back with FillRs, saves, then writes
' change history and may authorise a renewal. The list methods pass straight through to the data
' layer, and every public method wraps errors with LANVOVEXError and rethrows them.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bTrnFixedDeposit
   Inherits BusinessCommon
   ''' <summary>
   ''' Copies the object's properties into row 0 of rsMain, so rsMain must already hold at least one
   ''' row; InsertUpdateRecord adds one before calling this on insert. Most numeric and string
   ''' values are stored as DBNull when they are zero or empty, so a real zero reads back the same
   ''' as a missing value.
   ''' </summary>
   Private Sub FillRs()

      With rsMain
         ' Points the shared dr field at row 0, and every write below goes to that row only.
         dr = rsMain.Rows(0)
         dr("BranchCode") = BranchCode
         dr("TrnDate") = GetDateForDB((TrnDate))
         dr("Auto") = Auto_Renamed
         dr("Acno") = Acno
         dr("DepositNumber") = DepositNumber
         dr("OptionType") = OptionType
         ' For example, ExcessPeriodMonths = 0 stores DBNull and ExcessPeriodMonths = 3 stores 3;
         ' most of the following lines use the same zero-to-null pattern.
         dr("ExcessPeriodMonths") = IIf(ExcessPeriodMonths = 0, DBNull.Value, ExcessPeriodMonths)
         dr("ExcessPeriodDays") = IIf(ExcessPeriodDays = 0, DBNull.Value, ExcessPeriodDays)
         dr("InterestRate") = IIf(InterestRate = 0, DBNull.Value, InterestRate)
         dr("TDSAmount") = IIf(TDSAmount = 0, DBNull.Value, TDSAmount)
         dr("NetPayable") = IIf(NetPayable = 0, DBNull.Value, NetPayable)

         ' These two columns are written as they are, with no null mapping, so zero is stored as
         ' zero.
         dr("RemainingAmountPayReceive") = RemainingAmountPayReceive
         dr("RemainingAmountMode") = RemainingAmountMode

         dr("RemainingAmount") = IIf(RemainingAmount = 0, DBNull.Value, RemainingAmount)
         dr("TokenID") = IIf(TokenID = "", DBNull.Value, TokenID)
         dr("RemainingAmountAcno") = IIf(RemainingAmountAcno = 0, DBNull.Value, RemainingAmountAcno)
         dr("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
         dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
         dr("NewPeriodMonths") = IIf(NewPeriodMonths = 0, DBNull.Value, NewPeriodMonths)
         dr("NewPeriodDays") = IIf(NewPeriodDays = 0, DBNull.Value, NewPeriodDays)
         dr("Scheme") = Scheme
         dr("RatePattern") = RatePattern
         dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
         dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
         dr("Authorised") = Authorised
         dr("RenewalAmount") = IIf(RenewalAmount = 0, DBNull.Value, RenewalAmount)
         dr("ExtMaturityAmount") = IIf(ExtMaturityAmount = 0, DBNull.Value, ExtMaturityAmount)
         ' Dates are not checked for zero here; GetDateForDB alone decides how an empty date is
         ' stored.
         dr("ExtMaturityDate") = (GetDateForDB((ExtMaturityDate)))
         dr("ExtFDRate") = IIf(ExtFDRate = 0, DBNull.Value, ExtFDRate)
         dr("ExtensionSupervisor") = IIf(ExtensionSupervisor = 0, DBNull.Value, ExtensionSupervisor)
         dr("ExtensionOperator") = IIf(ExtensionOperator = 0, DBNull.Value, ExtensionOperator)
         ' The authorised flags store 0 instead of DBNull, so the column gets 0 whether or not the
         ' flag is set; both branches of the IIf give the same value.
         dr("ExtensionAuthorised") = IIf(ExtensionAuthorised = 0, 0, ExtensionAuthorised)
         dr("ExtensionNode") = IIf(ExtensionNode = 0, DBNull.Value, ExtensionNode)
         dr("ConvSupervisor") = IIf(ConvSupervisor = 0, DBNull.Value, ConvSupervisor)
         dr("ConvOperator") = IIf(ConvOperator = 0, DBNull.Value, ConvOperator)
         dr("ConvAuthorised") = IIf(ConvAuthorised = 0, 0, ConvAuthorised)
         dr("ConvNode") = IIf(ConvNode = 0, DBNull.Value, ConvNode)
         dr("ConvMaturityAmount") = IIf(ConvMaturityAmount = 0, DBNull.Value, ConvMaturityAmount)
         dr("AutoRenewal") = IIf(AutoRenewal = 0, DBNull.Value, AutoRenewal)
         dr("IntPaymentAcNo") = IIf(IntPaymentAcNo = 0, DBNull.Value, IntPaymentAcNo)
         dr("ConvToAcNo") = IIf(ConvToAcNo = 0, DBNull.Value, ConvToAcNo)
         dr("NoOfRenewal") = IIf(NoOfRenewal = 0, DBNull.Value, NoOfRenewal)
         dr("TotalRenewal") = IIf(TotalRenewal = 0, DBNull.Value, TotalRenewal)
         dr("ToDepositNo") = IIf(ToDepositNo = 0, DBNull.Value, ToDepositNo)
         dr("EffDate") = (GetDateForDB((EffDate)))
         dr("TrnAmount") = IIf(TrnAmount = 0, DBNull.Value, TrnAmount)
         dr("RejectCode") = IIf(RejectCode = 0, DBNull.Value, RejectCode)
         dr("NewInterestFrequency") = IIf(NewInterestFrequency = 0, DBNull.Value, NewInterestFrequency)
         ' This value is tested with IsDBNull rather than against zero, so a receipt number of 0
         ' is stored as 0.
         dr("NewReceiptNumber") = IIf(IsDBNull(NewReceiptNumber), DBNull.Value, NewReceiptNumber)
         dr("IsFwdChqIssued") = IIf(IsFwdChqIssued = 0, DBNull.Value, IsFwdChqIssued)
         dr("RenewalMode") = IIf(mvarRenewalMode = 0, DBNull.Value, mvarRenewalMode)
         dr("MaturityAcNo") = IIf(MaturityAcNo = 0, DBNull.Value, MaturityAcNo)
         dr("TDSAcNo") = IIf(mvarTDSAcNo = 0, DBNull.Value, mvarTDSAcNo)
         dr("CrIntAcNo") = IIf(mvarCrIntAcNo = 0, DBNull.Value, mvarCrIntAcNo)
         dr("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
         ' Booleans are stored as 0 or 1, never as DBNull.
         dr("RenewToOtherScheme") = IIf(mvarRenewToOtherScheme = False, 0, 1)
         dr("RenewAcNo") = IIf(mvarRenewAcNo = 0, DBNull.Value, mvarRenewAcNo)
         dr("RenewDepNo") = IIf(mvarRenewDepNo = 0, DBNull.Value, mvarRenewDepNo)
         dr("NewAcGenerate") = IIf(mvarNewAcGenerate = False, 0, 1)
         dr("DailyAuto") = IIf(mvarDailyAuto = 0, DBNull.Value, mvarDailyAuto)
         ' For account-number changes, the Particulars and DepDtChangeReason columns hold the
         ' interest and maturity distribution strings. This block must come after the earlier
         ' Particulars assignment, which it overwrites.
         If OptionType = TrnFDOptionEnum.AcNoChange Then
            dr("Particulars") = IIf(TDIntDistributionStr = "", DBNull.Value, TDIntDistributionStr)
            dr("DepDtChangeReason") = IIf(TDMatDistributionStr = "", DBNull.Value, TDMatDistributionStr)
         End If
         dr("ApplyToAllDeposits") = IIf(mvarApplyToAllDeposits = 0, DBNull.Value, mvarApplyToAllDeposits)
         dr("DiffRate") = IIf(mvarDiffRate = 0, DBNull.Value, mvarDiffRate)
         dr("CashierAuto") = IIf(CashierAuto = 0, DBNull.Value, CashierAuto)
         ' The column name is spelt as the table defines it; changing the spelling would break the
         ' assignment.
         dr("InsterstSlabs") = IIf(InsterstSlabs = "", DBNull.Value, InsterstSlabs)

      End With
   End Sub

   ''' <summary>
   ''' Loads the transaction by branch, date and Auto key and returns True when a row is found. If
   ''' no row is found, the result stays False and rsMain is left empty. For renewals it also works
   ''' out the renewal maturity and reloads DepositMaster; if that reload fails, ErrorStr is copied
   ''' and the method returns False.
   ''' </summary>
   Public Function GetRecord(ByVal iBranchCode As Integer, ByVal iTrnDate As Date, ByVal iAuto As Integer) As Boolean
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Dim AccruedInterest As Decimal
      ' This local shares its name with the class's InterestRate member used in FillRs; within
      ' this method, the name refers to the local.
      Dim InterestRate As Single
      Try
         Dim NewEffDate As Object = Nothing
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         rsMain = objTrnFixedDeposit.GetRecord(iBranchCode, iTrnDate, iAuto, "")
         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            GetRecord = True
            If OptionType = TrnFDOptionEnum.Renewal Then
               ' Runs after FillProperties so that it reads the loaded RatePattern, EffDate,
               ' period, account and deposit values.
               Call GetRenewalMaturityAmount(RatePattern, EffDate, mvarRenewalAmount, mvarNewPeriodDays, mvarNewPeriodMonths, Acno, DepositNumber, InterestRate, NewEffDate, AccruedInterest, 0, False, Nothing, 0)
               If DepositMaster.GetRecord(Acno, DepositNumber, 0, Nothing, 0, 0) Then
                  GetRecord = True
               Else
                  ErrorStr = DepositMaster.ErrorStr
                  GetRecord = False
               End If
            End If
         End If
      Catch ex As Exception
         ' Every failure is wrapped by LANVOVEXError and rethrown, so callers get an exception rather
         ' than False.
         Throw LANVOVEXError(ex, "GetRecord", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Loads the transaction by Auto alone and then reloads DepositMaster, passing pTrnFDType. It
   ''' returns True only when both lookups succeed. If no row is found, the result stays False and
   ''' DepositMaster is not touched.
   ''' </summary>
   Public Function GetRecordByAuto(ByVal iAuto As Integer, Optional ByRef pTrnFDType As TrnFDOptionEnum = 0) As Boolean
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Try
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         rsMain = objTrnFixedDeposit.GetRecordByAuto(iAuto, "")
         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            If DepositMaster.GetRecord(Acno, DepositNumber, pTrnFDType, Nothing, 0, 0) Then
               GetRecordByAuto = True
            Else
               ErrorStr = DepositMaster.ErrorStr
               GetRecordByAuto = False
            End If
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetRecordByAuto", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Loads the transaction by account and deposit number. Unlike the other loaders, it does not
   ''' reload DepositMaster.
   ''' </summary>
   Public Function GetRecordByAcNoDepNo(ByVal pdblAcNo As Double, ByVal pintDepNo As Short) As Boolean
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Try

         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         rsMain = objTrnFixedDeposit.GetRecordByAcNoDepNo(pdblAcNo, pintDepNo)
         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            GetRecordByAcNoDepNo = True
         Else
            GetRecordByAcNoDepNo = False
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetRecordByAcNoDepNo", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Saves in a fixed order: RD-reversal validation, cashier denomination entry, row preparation,
   ''' FillRs, data-layer save, change history, property refresh and then optional renewal
   ''' authorisation. An early return False means nothing after that step ran; messages are added to
   ''' ErrorStr, separated by "|".
   ''' </summary>
   Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, Optional ByVal pntPassReject As TransactionPassRejectEnum = TransactionPassRejectEnum.Pass) As Boolean
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Dim objCommon As dCommon
      Dim blnRecordFound As Boolean
      Try
         objCommon = New dCommon
         Dim ReasonStr As String
         If Me.OptionType = TrnFDOptionEnum.RDReversal Then
            ' An RD reversal is checked against the branch's current working date and stops the
            ' save before anything is written.
            If IsRDInstValidForReversal(Acno, DepositNumber, EffDate, TrnAmount, ConvToAcNo, ToDepositNo, objCommon.GetWorkingDate(Me.BranchCode), Me.DailyAuto, True) = False Then
               Return False
            End If
         ElseIf Me.OptionType = TrnFDOptionEnum.Conversion Then
         End If

         ' When cashier updating is on, CashierTrn must exist and pass IsValid. Its denomination
         ' record is inserted before the deposit row is saved.
         If blnUpdateCashier Then
            If Not CashierTrn Is Nothing Then
               CashierTrn.OnlyDenominationEntry = True
               If CashierTrn.IsValid = False Then
                  ErrorStr = ErrorStr & CashierTrn.ErrorStr & "|"
                  Return False
               End If
               If Not CashierTrn.InsertUpdateRecord(DataUpdateEnum.Insert, False, 0) Then
                  ErrorStr = ErrorStr & CashierTrn.ErrorStr & "|"
                  Return False
               End If
            Else
               ErrorStr += "Denomination Details not found|"
               Return False
            End If
         End If
         ' CashierAuto links the deposit row to the cashier entry. It is taken whenever CashierTrn
         ' exists, even if cashier updating is off.
         If Not CashierTrn Is Nothing Then
            CashierAuto = CashierTrn.Auto
         End If
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         ' On insert, or when nothing is loaded yet, GetRecord fills rsMain with a table for the
         ' key so that NewRow has the right columns. The new row is then appended.
         If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
            GetRecord(BranchCode, TrnDate, Auto_Renamed)
            dr = rsMain.NewRow
            rsMain.Rows.Add(dr)
         End If
         FillRs()
         ' The data layer's Boolean result decides whether history, refresh and authorisation run.
         blnRecordFound = objTrnFixedDeposit.InsertUpdateRecord(rsMain)
         If blnRecordFound Then
            If UpdateMode = DataUpdateEnum.Insert Then
               ' Sets ReasonStr for the history text. An option type that is not listed leaves it
               ' Nothing, which concatenates as empty, for example "New  For A/c :123".
               Select Case OptionType
                  Case TrnFDOptionEnum.AcNoChange
                     ReasonStr = "Deposit A/c No Correction "
                  Case TrnFDOptionEnum.Conversion
                     ReasonStr = "Deposit Conversion"
                  Case TrnFDOptionEnum.DpstDtChange
                     ReasonStr = "Deposit Date Change "
                  Case TrnFDOptionEnum.Extension
                     ReasonStr = "FD Extension"
                  Case TrnFDOptionEnum.FDSimulatedReversal
                     ReasonStr = "FD Interest Reversal"
                  Case TrnFDOptionEnum.New_Deposit
                     ReasonStr = "New Deposit"
                  Case TrnFDOptionEnum.Renewal
                     ReasonStr = "Deposit Renewal"
                  Case TrnFDOptionEnum.RenewRenewalRqst
                     ReasonStr = "Deposit Renewal Request"
                  Case TrnFDOptionEnum.DpstIRChangeRqst
                     ReasonStr = "Deposit Interest Rate Change"
                  Case TrnFDOptionEnum.RDReversal
                     ReasonStr = "RD Instalment Reversal"
               End Select
               ' Reads back the Auto value the save assigned (DBNull becomes 0). This must happen
               ' before ADDChangeHistory, which is keyed on Auto.
               Me.Auto_Renamed = CType(IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto")), Integer)
               Call ADDChangeHistory(gBranchCode(Acno), "TRNFIXEDDEPOSIT", "AUTO", Auto_Renamed, "New " & ReasonStr & " For A/c :" & Acno, Acno, DepositNumber, Operator_Renamed, 0, 0, 0, Auto_Renamed, 0, Nothing, Nothing, 0)
            End If
            ' Reloads the properties from the saved row so that they match what was stored.
            Call FillProperties()
            ' Renewals created by the renewal process (single date or date range) are passed at
            ' once. The authorisation result replaces the save result as the return value.
            If VoucherTakenFrom = MainVoucherTakenFromEnum.vtRenewalProcess Or VoucherTakenFrom = MainVoucherTakenFromEnum.vtRenewalPRocessDateRange Then
               blnRecordFound = AuthoriseRenewal(TransactionPassRejectEnum.Pass, mvarBranchCode, mvarTrnDate, mvarAuto, mvarOperator, 1, 0)
            End If
         End If
         Return blnRecordFound
      Catch ex As Exception
         Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Returns unauthorised extensions for the branch directly from the data layer; pSpr is passed
   ''' through by reference.
   ''' </summary>
   Public Function GetUnAuthorisedExtensionList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Try
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         GetUnAuthorisedExtensionList = objTrnFixedDeposit.GetUnAuthorisedExtensionList(pBranchCode, pSpr)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetUnAuthorisedExtensionList", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' A pass-through to the data layer, like the extension list, but for deposit-date changes.
   ''' </summary>
   Public Function GetUnAuthorisedDepDtList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Try
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         GetUnAuthorisedDepDtList = objTrnFixedDeposit.GetUnAuthorisedDepDtList(pBranchCode, pSpr)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetUnAuthorisedDepDtList", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' A pass-through to the data layer, like the extension list, but for conversions.
   ''' </summary>
   Public Function GetUnAuthorisedConvList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Try
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         GetUnAuthorisedConvList = objTrnFixedDeposit.GetUnAuthorisedConvList(pBranchCode, pSpr)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetUnAuthorisedConvList", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

   ''' <summary>
   ''' A pass-through to the data layer, like the extension list, but for account-number changes.
   ''' </summary>
   Public Function GetUnAuthorisedAcNoChangeList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
      Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
      Try
         objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
         GetUnAuthorisedAcNoChangeList = objTrnFixedDeposit.GetUnAuthorisedAcNoChangeList(pBranchCode, pSpr)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetUnAuthorisedAcNoChangeList", g_modName)
      Finally
         objTrnFixedDeposit = Nothing
      End Try
   End Function

End Class
