' Keeps one currency master row in memory as a set of properties and saves it through the
' CBSData.dCurrency data layer. GetRecord or GetRecordByNumCode loads the row into rsMain,
' FillProperties copies it into the fields, and the caller then edits properties and calls
' InsertUpdateRecord. On a save of a loaded row outside mode 1, RecordChanges first compares the
' untouched row 0 of rsMain with the properties and writes one change-history entry per differing
' field. Only afterwards does FillRs copy the properties into that row for the data layer to
' store. A successful save marked as base currency also updates the bank parameters, and a mode 2
' save can append a modification-log text.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Business object for one currency master row. The properties hold the values being edited. rsMain
''' row 0 holds the values as loaded until FillRs overwrites them just before the save. Every public
''' method wraps its errors through LANVOVEXError with its own name and gModuleName.
''' </summary>
Public Class bCurrency
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Module tag passed to LANVOVEXError with every rethrown error.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCurrency"
    ''' <summary>
    ''' Currency code. FillRs stores an empty or Nothing code as DBNull. InsertUpdateRecord compares
    ''' it with the bank parameters' BaseCurrency and puts it in the new-currency history text, and
    ''' RecordChanges prefixes every history text with it.
    ''' </summary>
    Private mvarCode As String 'local copy
    ''' <summary>
    ''' Numeric code held as a Short, so values above 32767 cannot be loaded into it. FillRs writes
    ''' 0 as DBNull, and RecordChanges uses the stored value of this column as the key of every
    ''' entry it adds.
    ''' </summary>
    Private mvarNumCode As Short 'local copy
    Private mvarName As String 'local copy
    Private mvarShortName As String 'local copy
    ''' <summary>
    ''' Written by FillRs as it stands, so a rate of 0 is saved as 0 rather than DBNull, unlike the
    ''' account numbers further down.
    ''' </summary>
    Private mvarNotRate As Decimal 'local copy
    Private mvarFracName As String 'local copy
    Private mvarCableRate As Decimal 'local copy
    Private mvarBuyingRate As Decimal 'local copy
    Private mvarSellingRate As Decimal 'local copy
    ''' <summary>
    ''' Backs RateRoundOff and maps to the RoundOff column, both in FillRs and in FillProperties.
    ''' </summary>
    Private mvarRoundOff As Decimal 'local copy
    ''' <summary>
    ''' Backs ForexRateRoundOff and maps to the ForexRoundOff column. FillRs reads the field
    ''' directly, which gives the same value as the property.
    ''' </summary>
    Private mvarForexRoundOff As Decimal 'local copy
    Private mvarInterestDays As Short 'local copy
    ''' <summary>
    ''' Backs OperatorID. Along with mvarSupervisor it is passed as the operator to every
    ''' change-history entry, and FillRs stores a 0 as DBNull in the Operator column.
    ''' </summary>
    Private mvarOperator As Short 'local copy
    Private mvarSupervisor As Short 'local copy
    ''' <summary>
    ''' Declared as Object so it can hold DBNull after a load. FillRs saves anything that IsDate
    ''' rejects as DBNull.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarAuthoDate As Object 'local copy
    Private mvarStatus As Short 'local copy
    ''' <summary>
    ''' A value of exactly 1 makes a successful InsertUpdateRecord push mvarCode into the bank
    ''' parameters as BaseCurrency. Any other value leaves them untouched.
    ''' </summary>
    Private mvarIsBaseCurrency As Short 'local copy
    ''' <summary>
    ''' Stored as a Double. A 0 is saved as DBNull by FillRs and read back as 0 by FillProperties,
    ''' so round-tripping an unset account keeps it at 0.
    ''' </summary>
    Private mvarNostroGLAcno As Double 'local copy
    ''' <summary>
    ''' Filled by GetRecord for any account value and by GetRecordByNumCode only for an account
    ''' above 0. FillRs does not save it and RecordChanges does not compare it.
    ''' </summary>
    Public NostroGLAcName As String
    Private mvarGovtTrnGLAcno As Double 'local copy
    ''' <summary>
    ''' Filled by GetRecord and GetRecordByNumCode when the income account is above 0, else
    ''' cleared. It is not written back by FillRs.
    ''' </summary>
    Public IncomeGLAcName As String
    ''' <summary>
    ''' Held as an Integer, while most flags here are Shorts. It is written to the IsLive column as
    ''' it stands, 0 included.
    ''' </summary>
    Private mvarIsLive As Integer 'local copy
    Private mvarIncomeGLAcno As Double 'local copy
    Private mvarCommissionPCT As Decimal 'local copy
    ''' <summary>
    ''' Held as Object so a DBNull from the row survives FillProperties. FillRs writes it only when
    ''' IsDate accepts it, and RecordChanges converts a non-date to the default Date before
    ''' comparing.
    ''' </summary>
    Private mvarApplCableRateDate As Object 'local copy
    Private mvarExchangeAcno As Double 'local copy
    Private mvarTransferBuyingRate As Decimal 'local copy
    Private mvarTransferSellingRate As Decimal 'local copy
    Private mvarInitPLGLAcno As Double 'local copy
    Private mvarPointerCommPLAcno As Double 'local copy
    Private mvarRTGSOutAcNo As Long 'local copy
    Private mvarAuctionGLAcNo As Long 'local copy
    ''' <summary>
    ''' FillRs saves a value of 0 or below as DBNull. For example, -5 is stored as null and comes
    ''' back as 0 on the next load, so the negative value does not survive a round trip.
    ''' </summary>
    Private mvarTrnPurposeLimit As Decimal 'local copy
    ''' <summary>
    ''' The field is a Double, but the ECSDepositGLAc property exposes it as a Long. A value set
    ''' through the property is therefore always whole.
    ''' </summary>
    Private mvarECSDepositGLAc As Double 'local copy
    Private mvarMultiplePOIssueGLAcNo As Long 'local copy
    Private mvarMultipleDDIssueGLAcNo As Long 'local copy
    Private mvarCardGLAcNo As Long 'local copy
    ''' <summary>
    ''' This field and the other profit-and-loss and revaluation account fields that follow are
    ''' written raw by FillRs. A 0 is saved as 0, not DBNull.
    ''' </summary>
    Private mvarRealizedGainPLAC As Long 'local copy
    Private mvarRealizedLossPLAC As Long 'local copy
    Private mvarUnRealizedGainPLAC As Long 'local copy
    Private mvarUnRealizedLossPLAC As Long 'local copy
    Private mvarAssetLiabilityRevGLAcNo As Long 'local copy
    Private mvarAssetLiabilityRevPLAcNo As Long 'local copy
    ''' <summary>
    ''' Written raw by FillRs. The eight variance fields below it are likewise stored as they are,
    ''' zero included.
    ''' </summary>
    Private mvarIsVarianceApplicable As Short 'local copy
    Private mvarCashBuyVariancePlus As Decimal 'local copy
    Private mvarCashBuyVarianceMinus As Decimal 'local copy
    Private mvarCashSellVariancePlus As Decimal 'local copy
    Private mvarCashSellVarianceMinus As Decimal 'local copy
    Private mvarTrfBuyVariancePlus As Decimal 'local copy
    Private mvarTrfBuyVarianceMinus As Decimal 'local copy
    Private mvarTrfSellVariancePlus As Decimal 'local copy
    Private mvarTrfSellVarianceMinus As Decimal 'local copy
    ''' <summary>
    ''' Written raw by FillRs and compared by RecordChanges as a Long against the stored column.
    ''' </summary>
    Private mvarNonMonetaryNostroGLAc As Long 'local copy
    ''' <summary>
    ''' Integer field written raw by FillRs. Like most fields here, it is read back as 0 when the
    ''' column is DBNull.
    ''' </summary>
    Private mvarDefTDRatePtn As Integer 'local copy
    Private mvarGLAcNoForRangeTB As Long 'local copy
    Private mvarLCTRCutoffAmount As Decimal 'local copy
    Private mvarInsurancePremiumPaybleGLAcno As Double 'local copy
    Private mvarFrankingGLAcno As Double 'local copy
    ''' <summary>
    ''' Free text that InsertUpdateRecord hands to InsertIntoCurrecnyModificationLog after a
    ''' successful mode 2 save. It is skipped when Nothing, empty or whitespace only.
    ''' </summary>
    Private mvarCurrencyModLog As String
    ''' <summary>
    ''' Returns the data layer's save result, so True means the currency row was stored. The
    ''' follow-up work runs only after that success, and any failure in it is rethrown through
    ''' LANVOVEXError rather than returned as False. UpdateMode is compared with the plain numbers 1
    ''' and 2.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objBankParameters As bBankParameters
        Dim dCurr As CBSData.dCurrency
        Try
            dCurr = New CBSData.dCurrency
            ' A new row is built when nothing is loaded or the mode is 1. Otherwise the loaded row
            ' is diffed first. A rsMain that is Nothing in mode 2 also takes this branch, so no
            ' change history is written in that case.
            If rsMain Is Nothing Or UpdateMode = 1 Then
                rsMain = New DataTable
                ' GetRecord("") replaces the table created just above with the table the data
                ' layer returns. That table must carry every column FillRs writes. Its Boolean
                ' result is discarded, because InsertUpdateRecord is reassigned from the real save
                ' below.
                InsertUpdateRecord = GetRecord("")
                ' Adds the single row that FillRs fills. Without it Rows.Count is 0, FillRs writes
                ' nothing, and the data layer gets a table with no new values.
                Dim rsRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
            Else
                ' Must run before FillRs. It reads row 0 as the old values, and once FillRs has
                ' copied the properties in, every comparison would match and no history would be
                ' written.
                Call RecordChanges()
            End If
            ' Copies every property into rsMain row 0. This turns the zero and empty values of
            ' several fields into DBNull before the row goes to the data layer.
            Call FillRs()
            InsertUpdateRecord = dCurr.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                If mvarIsBaseCurrency = 1 Then
                    objBankParameters = New bBankParameters
                    ' The base-currency update happens only when the bank parameters load. If
                    ' GetRecord returns False, the currency is saved but the parameters keep their
                    ' old base currency.
                    If objBankParameters.GetRecord = True Then
                        ' Writes to the bank parameters only when the code actually differs.
                        ' Re-saving the existing base currency therefore leaves the parameters and
                        ' their correction stamp unchanged.
                        If objBankParameters.BaseCurrency <> mvarCode Then
                            objBankParameters.BaseCurrency = mvarCode
                            ' The correction is stamped with this object's OperatorID and
                            ' CorrectedNode, so both must be set before saving a base currency.
                            objBankParameters.LastCorrectionOpr = OperatorID
                            objBankParameters.CorrectedNode = CorrectedNode
                            ' The bank parameters are saved in Update mode. Their return value
                            ' does not affect this function's result.
                            Call objBankParameters.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If
                    End If
                    objBankParameters = Nothing
                End If
                If UpdateMode = 2 Then
                    ' Appending "" turns a Nothing log into an empty string, so Trim cannot fail
                    ' on null. A log of only spaces trims to length 0 and is not written.
                    If (CurrencyModLog & "").Trim.Length > 0 Then
                        Call dCurr.InsertIntoCurrecnyModificationLog(CurrencyModLog)
                    End If
                End If
            End If
            ' The new-currency entry is added only when the mode is 1 and the save reported
            ' success. It uses the same process ID 9999 as
            ' RecordChanges.
            If UpdateMode = 1 AndAlso InsertUpdateRecord = True Then
                ' NumCode is the property value. In the history text it shows as 0 even when
                ' FillRs stored it as DBNull. The same NumCode is passed in several key positions,
                ' and mvarOperator and mvarSupervisor are the operator and supervisor of the
                ' entry.
                Call ADDChangeHistory(9999, "Currency", "NumCode", NumCode, "New Currency " & NumCode & "-" & mvarCode, NumCode, 0, mvarOperator, mvarSupervisor, 1, CorrectedNode, NumCode, 0, Nothing, AuthoNode, 0)
            End If
        Catch ex As Exception
            ' Wraps any failure with the method name and module tag. The Finally block then
            ' releases the data object and the bank parameters object on both paths.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dCurr = Nothing
            objBankParameters = Nothing
            dCurr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares the loaded row (rsMain.Rows(0)) with the current property values and adds one
    ''' change-history entry for each field that differs. The locals carry a "New" prefix, but they
    ''' are read from the row and so hold the stored values, which the entries label "Old". The
    ''' properties supply the "New" side. rsMain must hold at least one row, otherwise Rows(0)
    ''' throws and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim lngProcID As Short
            Dim lngProcSubID As Short
            Dim TrnDate As Object
            Dim TrnNumber As Integer
            Dim bChange As Boolean
            Dim aChangeHistory As bChangeHistory
            ' The process ID is fixed at 9999 for this method. The same number drives the
            ' working-date lookup and is stamped on every entry added below.
            lngProcID = 9999
            lngProcSubID = 1
            ' The working date for process 9999 becomes the transaction date of each entry in this
            ' call.
            TrnDate = FetchWorkingDate(lngProcID)
            Dim objRunningNumbers As New bRunningNumbers
            ' One batch number is drawn per call and shared by all entries of this save, so one
            ' edit's changes carry the same number. The number is drawn even when no field
            ' differs.
            TrnNumber = objRunningNumbers.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            Dim tdatnewRow As DataTable
            tdatnewRow = rsMain
            Dim aCurrencyNewRow As DataRow
            aChangeHistory = New bChangeHistory
            ' Row 0 still holds the values as loaded, because InsertUpdateRecord calls FillRs only
            ' after this method returns.
            aCurrencyNewRow = rsMain.Rows(0)

            Dim intnewNumCode As Short
            Dim vcNewName As String
            Dim vcNewShortName As String
            Dim mccNewNotRate As Decimal
            Dim vcNewFracName As String
            Dim mccNewCableRate As Decimal
            Dim mccNewBuyingRate As Decimal
            Dim mccNewSellingRate As Decimal
            Dim intNewInterestDays As Short
            Dim doubNewNostroGLAcno As Double
            Dim intNewStatus As Short
            Dim intNewIsBaseCurrency As Short
            Dim mccNewRoundOff As Decimal
            Dim doubNewGovtTrnGLAcno As Double
            Dim doubNewIncomeGLAcno As Double
            Dim intNewIsLive As Integer
            Dim decNewCommissionPCT As Decimal
            Dim mccNewForexRoundOff As Decimal
            Dim dtmNewApplCableRatedate As Object
            Dim dtmApplCableRateDate As Object
            Dim doubNewExchangeAcno As Double
            Dim decNewTransferBuyingRate As Decimal
            Dim decNewTransferSellingRate As Decimal
            Dim doubNewInitPLGLAcno As Double
            Dim doubNewPointerCommPLAcno As Double
            Dim lngNewRTGSOutAcNo As Long
            Dim lngNewAuctionGLAcNo As Long
            Dim decNewTrnPurposeLimit As Decimal
            Dim dblNewECSDepositGLAc As Double
            Dim lngNewMultiplePOIssueGLAcNo As Long
            Dim lngNewMultipleDDIssueGLAcNo As Long
            Dim lngNewCardGLAcNo As Long
            Dim lngNewRealizedGainPLAC As Long
            Dim lngNewRealizedLossPLAC As Long
            Dim lngNewUnRealizedGainPLAC As Long
            Dim lngNewUnRealizedLossPLAC As Long
            Dim lngNewAssetLiabilityRevGLAcNo As Long
            Dim lngNewAssetLiabilityRevPLAcNo As Long
            Dim intNewIsVarianceApplicable As Short
            Dim decNewCashBuyVariancePlus As Decimal
            Dim decNewCashBuyVarianceMinus As Decimal
            Dim decNewCashSellVariancePlus As Decimal
            Dim decNewCashSellVarianceMinus As Decimal
            Dim decNewTrfBuyVariancePlus As Decimal
            Dim decNewTrfBuyVarianceMinus As Decimal
            Dim decNewTrfSellVariancePlus As Decimal
            Dim decNewTrfSellVarianceMinus As Decimal
            Dim lngNewNonMonetaryNostroGLAc As Long
            Dim intNewDefTDRatePtn As Integer
            Dim lngNewGLAcNoForRangeTB As Long
            Dim decNewLCTRCutoffAmount As Decimal

            ' IIf evaluates both branches, so each named column is read even when it is null, and
            ' a column the table lacks makes the indexer throw. The null-to-0 and null-to-""
            ' mapping matches FillProperties, so an untouched null field compares equal. For
            ' example, a stored DBNull account against a property of 0 adds no entry.
            intnewNumCode = IIf(IsDBNull(aCurrencyNewRow("NumCode")), 0, aCurrencyNewRow("NumCode"))
            vcNewName = IIf(IsDBNull(aCurrencyNewRow("Name")), "", aCurrencyNewRow("Name"))
            vcNewShortName = IIf(IsDBNull(aCurrencyNewRow("ShortName")), "", aCurrencyNewRow("ShortName"))
            mccNewNotRate = IIf(IsDBNull(aCurrencyNewRow("NotRate")), 0, aCurrencyNewRow("NotRate"))
            vcNewFracName = IIf(IsDBNull(aCurrencyNewRow("FracName")), "", aCurrencyNewRow("FracName"))
            mccNewCableRate = IIf(IsDBNull(aCurrencyNewRow("CableRate")), 0, aCurrencyNewRow("CableRate"))
            mccNewBuyingRate = IIf(IsDBNull(aCurrencyNewRow("BuyingRate")), 0, aCurrencyNewRow("BuyingRate"))
            mccNewSellingRate = IIf(IsDBNull(aCurrencyNewRow("SellingRate")), 0, aCurrencyNewRow("SellingRate"))
            intNewInterestDays = IIf(IsDBNull(aCurrencyNewRow("InterestDays")), 0, aCurrencyNewRow("InterestDays"))
            intNewStatus = IIf(IsDBNull(aCurrencyNewRow("Status")), 0, aCurrencyNewRow("Status"))
            doubNewNostroGLAcno = IIf(IsDBNull(aCurrencyNewRow("NostroGLAcno")), 0, aCurrencyNewRow("NostroGLAcno"))
            intNewIsBaseCurrency = IIf(IsDBNull(aCurrencyNewRow("IsBaseCurrency")), 0, aCurrencyNewRow("IsBaseCurrency"))
            mccNewRoundOff = IIf(IsDBNull(aCurrencyNewRow("RoundOff")), 0, aCurrencyNewRow("RoundOff"))
            doubNewGovtTrnGLAcno = IIf(IsDBNull(aCurrencyNewRow("GovtTrnGLAcno")), 0, aCurrencyNewRow("GovtTrnGLAcno"))
            doubNewIncomeGLAcno = IIf(IsDBNull(aCurrencyNewRow("IncomeGLAcno")), 0, aCurrencyNewRow("IncomeGLAcno"))
            intNewIsLive = IIf(IsDBNull(aCurrencyNewRow("IsLive")), 0, aCurrencyNewRow("IsLive"))
            decNewCommissionPCT = IIf(IsDBNull(aCurrencyNewRow("CommissionPCT")), 0, aCurrencyNewRow("CommissionPCT"))
            ' Unlike the numeric columns, the date keeps DBNull here. The date check further down
            ' turns it into the default Date before the comparison.
            dtmNewApplCableRatedate = IIf(IsDBNull(aCurrencyNewRow("ApplCableRateDate")), DBNull.Value, aCurrencyNewRow("ApplCableRateDate"))
            doubNewExchangeAcno = IIf(IsDBNull(aCurrencyNewRow("ExchangeAcno")), 0, aCurrencyNewRow("ExchangeAcno"))
            decNewTransferBuyingRate = IIf(IsDBNull(aCurrencyNewRow("TransferBuyingRate")), 0, aCurrencyNewRow("TransferBuyingRate"))
            decNewTransferSellingRate = IIf(IsDBNull(aCurrencyNewRow("TransferSellingRate")), 0, aCurrencyNewRow("TransferSellingRate"))
            doubNewInitPLGLAcno = IIf(IsDBNull(aCurrencyNewRow("InitPLGLAcno")), 0, aCurrencyNewRow("InitPLGLAcno"))
            doubNewPointerCommPLAcno = IIf(IsDBNull(aCurrencyNewRow("PointerCommPLAcno")), 0, aCurrencyNewRow("PointerCommPLAcno"))
            lngNewRTGSOutAcNo = IIf(IsDBNull(aCurrencyNewRow("RTGSOutAcNo")), 0, aCurrencyNewRow("RTGSOutAcNo"))
            lngNewAuctionGLAcNo = IIf(IsDBNull(aCurrencyNewRow("AuctionGLAcNo")), 0, aCurrencyNewRow("AuctionGLAcNo"))
            decNewTrnPurposeLimit = IIf(IsDBNull(aCurrencyNewRow("TrnPurposeLimit")), 0, aCurrencyNewRow("TrnPurposeLimit"))
            dblNewECSDepositGLAc = IIf(IsDBNull(aCurrencyNewRow("ECSDepositGLAc")), 0, aCurrencyNewRow("ECSDepositGLAc"))
            lngNewMultiplePOIssueGLAcNo = IIf(IsDBNull(aCurrencyNewRow("MultiplePOIssueGLAcNo")), 0, aCurrencyNewRow("MultiplePOIssueGLAcNo"))
            lngNewMultipleDDIssueGLAcNo = IIf(IsDBNull(aCurrencyNewRow("MultipleDDIssueGLAcNo")), 0, aCurrencyNewRow("MultipleDDIssueGLAcNo"))
            lngNewCardGLAcNo = IIf(IsDBNull(aCurrencyNewRow("CardGLAcNo")), 0, aCurrencyNewRow("CardGLAcNo"))
            lngNewRealizedGainPLAC = IIf(IsDBNull(aCurrencyNewRow("realizedgainplac")), 0, aCurrencyNewRow("realizedgainplac"))
            lngNewRealizedLossPLAC = IIf(IsDBNull(aCurrencyNewRow("realizedlossplac")), 0, aCurrencyNewRow("realizedlossplac"))
            lngNewUnRealizedGainPLAC = IIf(IsDBNull(aCurrencyNewRow("unrealizedgainplac")), 0, aCurrencyNewRow("unrealizedgainplac"))
            lngNewUnRealizedLossPLAC = IIf(IsDBNull(aCurrencyNewRow("unrealizedlossplac")), 0, aCurrencyNewRow("unrealizedlossplac"))
            lngNewAssetLiabilityRevGLAcNo = IIf(IsDBNull(aCurrencyNewRow("AssetLiabilityRevGLAcNo")), 0, aCurrencyNewRow("AssetLiabilityRevGLAcNo"))
            lngNewAssetLiabilityRevPLAcNo = IIf(IsDBNull(aCurrencyNewRow("AssetLiabilityRevPLAcNo")), 0, aCurrencyNewRow("AssetLiabilityRevPLAcNo"))
            intNewIsVarianceApplicable = IIf(IsDBNull(aCurrencyNewRow("IsVarianceApplicable")), 0, aCurrencyNewRow("IsVarianceApplicable"))
            decNewCashBuyVariancePlus = IIf(IsDBNull(aCurrencyNewRow("CashBuyVariancePlus")), 0, aCurrencyNewRow("CashBuyVariancePlus"))
            decNewCashBuyVarianceMinus = IIf(IsDBNull(aCurrencyNewRow("CashBuyVarianceMinus")), 0, aCurrencyNewRow("CashBuyVarianceMinus"))
            decNewCashSellVariancePlus = IIf(IsDBNull(aCurrencyNewRow("CashSellVariancePlus")), 0, aCurrencyNewRow("CashSellVariancePlus"))
            decNewCashSellVarianceMinus = IIf(IsDBNull(aCurrencyNewRow("CashSellVarianceMinus")), 0, aCurrencyNewRow("CashSellVarianceMinus"))
            decNewTrfBuyVariancePlus = IIf(IsDBNull(aCurrencyNewRow("TrfBuyVariancePlus")), 0, aCurrencyNewRow("TrfBuyVariancePlus"))
            decNewTrfBuyVarianceMinus = IIf(IsDBNull(aCurrencyNewRow("TrfBuyVarianceMinus")), 0, aCurrencyNewRow("TrfBuyVarianceMinus"))
            decNewTrfSellVariancePlus = IIf(IsDBNull(aCurrencyNewRow("TrfSellVariancePlus")), 0, aCurrencyNewRow("TrfSellVariancePlus"))
            decNewTrfSellVarianceMinus = IIf(IsDBNull(aCurrencyNewRow("TrfSellVarianceMinus")), 0, aCurrencyNewRow("TrfSellVarianceMinus"))
            lngNewNonMonetaryNostroGLAc = IIf(IsDBNull(aCurrencyNewRow("NonMonetaryNostroGLAc")), 0, aCurrencyNewRow("NonMonetaryNostroGLAc"))
            mccNewForexRoundOff = IIf(IsDBNull(aCurrencyNewRow("ForexRoundOff")), 0, aCurrencyNewRow("ForexRoundOff"))
            intNewDefTDRatePtn = IIf(IsDBNull(aCurrencyNewRow("DefTDRatePtn")), 0, aCurrencyNewRow("DefTDRatePtn"))
            lngNewGLAcNoForRangeTB = IIf(IsDBNull(aCurrencyNewRow("GLAcNoForRangeTB")), 0, aCurrencyNewRow("GLAcNoForRangeTB"))
            decNewLCTRCutoffAmount = IIf(IsDBNull(aCurrencyNewRow("LCTRCutoffAmount")), 0, aCurrencyNewRow("LCTRCutoffAmount"))

            'Checks begin
            If intnewNumCode <> NumCode Then
                bChange = True
                ' Each entry passes the stored value, a text such as "<Code> Old NumCode : <old>",
                ' the property value and its matching "New" text. The stored NumCode is used as
                ' the key, with TrnDate and the batch number shared by the whole call.
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "NumCode", intnewNumCode, Code & " Old NumCode : " & intnewNumCode, NumCode, Code & " New NumCode : " & NumCode, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' Both sides are trimmed after Nothing is turned into "". A stored "Euro " against a
            ' property "Euro" gives no entry, and neither does Nothing against an empty string.
            If String.Concat(vcNewName, "").Trim <> String.Concat(Name, "").Trim Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "Name", vcNewName, Code & " Old Name : " & vcNewName, Name, Code & " New Name : " & Name, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If String.Concat(vcNewShortName, "").Trim <> String.Concat(ShortName, "").Trim Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "ShortName", vcNewShortName, Code & " Old ShortName : " & vcNewShortName, ShortName, Code & " New ShortName : " & ShortName, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' Decimal equality ignores trailing zeros. A stored 1.50 and a property 1.5 compare
            ' equal and add no entry, while 1.50 against 1.51 adds one.
            If mccNewNotRate <> NotRate Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "NotRate", mccNewNotRate, Code & " Old NotRate : " & mccNewNotRate, NotRate, Code & " New NotRate : " & NotRate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If String.Concat(vcNewFracName, "").Trim <> String.Concat(FracName, "").Trim Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "FracName", vcNewFracName, Code & " Old FracName : " & vcNewFracName, FracName, Code & " New FracName : " & FracName, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If mccNewCableRate <> CableRate Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CableRate", mccNewCableRate, Code & " Old CableRate : " & mccNewCableRate, CableRate, Code & " New CableRate : " & CableRate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If mccNewBuyingRate <> BuyingRate Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "BuyingRate", mccNewBuyingRate, Code & " Old BuyingRate : " & mccNewBuyingRate, BuyingRate, Code & " New BuyingRate : " & BuyingRate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If mccNewSellingRate <> SellingRate Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "SellingRate", mccNewSellingRate, Code & " Old SellingRate : " & mccNewSellingRate, SellingRate, Code & " New SellingRate : " & SellingRate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If intNewInterestDays <> InterestDays Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "InterestDays", intNewInterestDays, Code & " Old InterestDays : " & intNewInterestDays, InterestDays, Code & " New InterestDays : " & InterestDays, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' Status is compared as a Short. A null stored status reads as 0, so setting the
            ' property to 0 on such a row logs nothing.
            If intNewStatus <> Status Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "Status", intNewStatus, Code & " Old Status : " & intNewStatus, Status, Code & " New Status : " & Status, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' Double comparison of account numbers. A null column and a property of 0 match
            ' because both sides read as 0.
            If doubNewNostroGLAcno <> NostroGLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "NostroGLAcno", doubNewNostroGLAcno, Code & " Old NostroGLAcno : " & doubNewNostroGLAcno, NostroGLAcno, Code & " New NostroGLAcno : " & NostroGLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If intNewIsBaseCurrency <> IsBaseCurrency Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "IsBaseCurrency", intNewIsBaseCurrency, Code & " Old IsBaseCurrency : " & intNewIsBaseCurrency, IsBaseCurrency, Code & " New IsBaseCurrency : " & IsBaseCurrency, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' The column is RoundOff while the property is RateRoundOff. The entry names the
            ' column as its field but uses RateRoundOff in both texts.
            If mccNewRoundOff <> RateRoundOff Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "RoundOff", mccNewRoundOff, Code & " Old RateRoundOff : " & mccNewRoundOff, RateRoundOff, Code & " New RateRoundOff : " & RateRoundOff, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If doubNewGovtTrnGLAcno <> GovtTrnGLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "GovtTrnGlAcno", doubNewGovtTrnGLAcno, Code & " Old GovtTrnGlAcno: " & doubNewGovtTrnGLAcno, GovtTrnGLAcno, Code & " New GovtTrnGlAcno: " & GovtTrnGLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' Compared as Doubles. IncomeGLAcName plays no part in this check, so a changed name
            ' with the same account logs nothing.
            If doubNewIncomeGLAcno <> IncomeGLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "IncomeGLAcno", doubNewIncomeGLAcno, Code & " Old IncomeGLAcno: " & doubNewIncomeGLAcno, IncomeGLAcno, Code & " New IncomeGLAcno: " & IncomeGLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If intNewIsLive <> IsLive Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "IsLive", intNewIsLive, Code & " Old IsLive: " & intNewIsLive, IsLive, Code & " New IsLive: " & IsLive, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewCommissionPCT <> CommissionPCT Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CommissionPCT", decNewCommissionPCT, Code & " Old CommissionPCT: " & decNewCommissionPCT, CommissionPCT, Code & " New CommissionPCT: " & CommissionPCT, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' A property that IsDate rejects, such as DBNull or Nothing, is replaced with the
            ' default Date so the CDate comparison below cannot fail on it.
            If Not IsDate(ApplCableRateDate) Then
                dtmApplCableRateDate = CDate(Nothing)
            Else
                dtmApplCableRateDate = CDate(ApplCableRateDate)
            End If
            ' The stored side gets the same treatment, so a null on both sides compares as the
            ' default Date against the default Date and logs nothing.
            If Not IsDate(dtmNewApplCableRatedate) Then
                dtmNewApplCableRatedate = CDate(Nothing)
            End If
            If CDate(dtmNewApplCableRatedate) <> CDate(dtmApplCableRateDate) Then
                ' Once a change is found, a null or default date on either side is replaced with
                ' "" so the history text shows a blank instead of the default Date. For example, a
                ' null stored date changed to a set date logs a blank old value and that date as
                ' the new one.
                If IsDateNull(dtmNewApplCableRatedate) = True OrElse dtmNewApplCableRatedate = CDate(Nothing) Then
                    dtmNewApplCableRatedate = ""
                End If
                If IsDateNull(dtmApplCableRateDate) = True OrElse CDate(dtmApplCableRateDate) = CDate(Nothing) Then
                    dtmApplCableRateDate = ""
                End If
                ' This is the only check that sets bChange after adding its entry instead of
                ' before. Both orders give the same result here.
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "ApplCableRateDate", dtmNewApplCableRatedate, Code & " " & "Old ApplCableRateDate: " & dtmNewApplCableRatedate, dtmApplCableRateDate, Code & " New ApplCableRateDate: " & dtmApplCableRateDate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
                bChange = True
            End If
            If doubNewExchangeAcno <> ExchangeAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "ExchangeAcno", doubNewExchangeAcno, Code & " Old ExchangeAcno: " & doubNewExchangeAcno, ExchangeAcno, Code & " New ExchangeAcno: " & ExchangeAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTransferBuyingRate <> TransferBuyingRate Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TransferBuyingRate", decNewTransferBuyingRate, Code & " Old TransferBuyingRate: " & decNewTransferBuyingRate, TransferBuyingRate, Code & " New TransferBuyingRate: " & TransferBuyingRate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTransferSellingRate <> TransferSellingRate Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TransferSellingRate", decNewTransferSellingRate, Code & " Old TransferSellingRate: " & decNewTransferSellingRate, TransferSellingRate, Code & " New TransferSellingRate: " & TransferSellingRate, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If doubNewInitPLGLAcno <> InitPLGLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "InitPLGLAcno", doubNewInitPLGLAcno, Code & " Old InitPLGLAcno: " & doubNewInitPLGLAcno, InitPLGLAcno, Code & " New InitPLGLAcno: " & InitPLGLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If doubNewPointerCommPLAcno <> PointerCommPLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "PointerCommPLAcno", doubNewPointerCommPLAcno, Code & " Old PointerCommPLAcno: " & doubNewPointerCommPLAcno, PointerCommPLAcno, Code & " New PointerCommPLAcno: " & PointerCommPLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' Compared as Longs. The field name in this entry is written "RTGSOutAcno", with a
            ' different case from the column used by FillRs.
            If lngNewRTGSOutAcNo <> RTGSOutAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "RTGSOutAcno", lngNewRTGSOutAcNo, Code & " Old RTGSOutAcno: " & lngNewRTGSOutAcNo, RTGSOutAcNo, Code & " New RTGSOutAcno: " & RTGSOutAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewAuctionGLAcNo <> AuctionGLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "AuctionGLAcno", lngNewAuctionGLAcNo, Code & " Old AuctionGLAcno: " & lngNewAuctionGLAcNo, AuctionGLAcNo, Code & " New AuctionGLAcno: " & AuctionGLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTrnPurposeLimit <> TrnPurposeLimit Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TrnPurposeLimit", decNewTrnPurposeLimit, Code & " Old TrnPurposeLimit: " & decNewTrnPurposeLimit, TrnPurposeLimit, Code & " New TrnPurposeLimit: " & TrnPurposeLimit, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' The stored Double is compared with the ECSDepositGLAc property, which returns the
            ' field as a Long.
            If dblNewECSDepositGLAc <> ECSDepositGLAc Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "ECSDepositGLAC", dblNewECSDepositGLAc, Code & " Old ECSDepositGLAC: " & dblNewECSDepositGLAc, ECSDepositGLAc, Code & " New ECSDepositGLAC: " & ECSDepositGLAc, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewMultiplePOIssueGLAcNo <> MultiplePOIssueGLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "MultiplePOIssueGLAcNo", lngNewMultiplePOIssueGLAcNo, Code & " Old MultiplePOIssueGLAcNo: " & lngNewMultiplePOIssueGLAcNo, MultiplePOIssueGLAcNo, Code & " New MultiplePOIssueGLAcNo: " & MultiplePOIssueGLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewMultipleDDIssueGLAcNo <> MultipleDDIssueGLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "MultipleDDIssueGLAcNo", lngNewMultipleDDIssueGLAcNo, Code & " Old MultipleDDIssueGLAcNo: " & lngNewMultipleDDIssueGLAcNo, MultipleDDIssueGLAcNo, Code & " New MultipleDDIssueGLAcNo: " & MultipleDDIssueGLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewCardGLAcNo <> CardGLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CardGLAcNo", lngNewCardGLAcNo, Code & " Old CardGLAcNo: " & lngNewCardGLAcNo, CardGLAcNo, Code & " New CardGLAcNo: " & CardGLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewRealizedGainPLAC <> RealizedGainPLAC Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "RealizedGainPLAC", lngNewRealizedGainPLAC, Code & " Old RealizedGainPLAC: " & lngNewRealizedGainPLAC, RealizedGainPLAC, Code & " New RealizedGainPLAC: " & RealizedGainPLAC, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewRealizedLossPLAC <> RealizedLossPLAC Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "RealizedLossPLAC", lngNewRealizedLossPLAC, Code & " Old RealizedLossPLAC: " & lngNewRealizedLossPLAC, RealizedLossPLAC, Code & " New RealizedLossPLAC: " & RealizedLossPLAC, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewUnRealizedGainPLAC <> UnRealizedGainPLAC Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "UnRealizedGainPLAC", lngNewUnRealizedGainPLAC, Code & " Old UnRealizedGainPLAC: " & lngNewUnRealizedGainPLAC, UnRealizedGainPLAC, Code & " New UnRealizedGainPLAC: " & UnRealizedGainPLAC, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewUnRealizedLossPLAC <> UnRealizedLossPLAC Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "UnRealizedLossPLAC", lngNewUnRealizedLossPLAC, Code & " Old UnRealizedLossPLAC: " & lngNewUnRealizedLossPLAC, UnRealizedLossPLAC, Code & " New UnRealizedLossPLAC: " & UnRealizedLossPLAC, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If intNewIsVarianceApplicable <> IsVarianceApplicable Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "IsVarianceApplicable", intNewIsVarianceApplicable, Code & " Old IsVarianceApplicable: " & intNewIsVarianceApplicable, IsVarianceApplicable, Code & " New IsVarianceApplicable: " & IsVarianceApplicable, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewCashBuyVariancePlus <> CashBuyVariancePlus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CashBuyVariancePlus", decNewCashBuyVariancePlus, Code & " Old CashBuyVariancePlus: " & decNewCashBuyVariancePlus, CashBuyVariancePlus, Code & " New CashBuyVariancePlus: " & CashBuyVariancePlus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewCashBuyVarianceMinus <> CashBuyVarianceMinus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CashBuyVarianceMinus", decNewCashBuyVarianceMinus, Code & " Old CashBuyVarianceMinus: " & decNewCashBuyVarianceMinus, CashBuyVarianceMinus, Code & " New CashBuyVarianceMinus: " & CashBuyVarianceMinus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewCashSellVariancePlus <> CashSellVariancePlus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CashSellVariancePlus", decNewCashSellVariancePlus, Code & " Old CashSellVariancePlus: " & decNewCashSellVariancePlus, CashSellVariancePlus, Code & " New CashSellVariancePlus: " & CashSellVariancePlus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewCashSellVarianceMinus <> CashSellVarianceMinus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "CashSellVarianceMinus", decNewCashSellVarianceMinus, Code & " Old CashSellVarianceMinus: " & decNewCashSellVarianceMinus, CashSellVarianceMinus, Code & " New CashSellVarianceMinus: " & CashSellVarianceMinus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTrfBuyVariancePlus <> TrfBuyVariancePlus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TrfBuyVariancePlus", decNewTrfBuyVariancePlus, Code & " Old TrfBuyVariancePlus: " & decNewTrfBuyVariancePlus, TrfBuyVariancePlus, Code & " New TrfBuyVariancePlus: " & TrfBuyVariancePlus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTrfBuyVarianceMinus <> TrfBuyVarianceMinus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TrfBuyVarianceMinus", decNewTrfBuyVarianceMinus, Code & " Old TrfBuyVarianceMinus: " & decNewTrfBuyVarianceMinus, TrfBuyVarianceMinus, Code & " New TrfBuyVarianceMinus: " & TrfBuyVarianceMinus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTrfSellVariancePlus <> TrfSellVariancePlus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TrfSellVariancePlus", decNewTrfSellVariancePlus, Code & " Old TrfSellVariancePlus: " & decNewTrfSellVariancePlus, TrfSellVariancePlus, Code & " New TrfSellVariancePlus: " & TrfSellVariancePlus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewTrfSellVarianceMinus <> TrfSellVarianceMinus Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TrfSellVarianceMinus", decNewTrfSellVarianceMinus, Code & " Old TrfSellVarianceMinus: " & decNewTrfSellVarianceMinus, TrfSellVarianceMinus, Code & " New TrfSellVarianceMinus: " & TrfSellVarianceMinus, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewAssetLiabilityRevGLAcNo <> AssetLiabilityRevGLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "AssetLiabilityRevGLAcNo", lngNewAssetLiabilityRevGLAcNo, Code & " Old AssetLiabilityRevGLAcNo: " & lngNewAssetLiabilityRevGLAcNo, AssetLiabilityRevGLAcNo, Code & " New AssetLiabilityRevGLAcNo: " & AssetLiabilityRevGLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewAssetLiabilityRevPLAcNo <> AssetLiabilityRevPLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "AssetLiabilityRevPLAcNo", lngNewAssetLiabilityRevPLAcNo, Code & " Old AssetLiabilityRevPLAcNo: " & lngNewAssetLiabilityRevPLAcNo, AssetLiabilityRevPLAcNo, Code & " New AssetLiabilityRevPLAcNo: " & AssetLiabilityRevPLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewNonMonetaryNostroGLAc <> NonMonetaryNostroGLAc Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "NonMonetaryNostroGLAc", lngNewNonMonetaryNostroGLAc, Code & " Old NonMonetaryNostroGlAc: " & lngNewNonMonetaryNostroGLAc, NonMonetaryNostroGLAc, Code & " New NonMonetaryNostroGlAc: " & NonMonetaryNostroGLAc, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            ' The column is ForexRoundOff while the property is ForexRateRoundOff. The entry uses
            ' the column name in both texts.
            If mccNewForexRoundOff <> ForexRateRoundOff Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "ForexRoundOff", mccNewForexRoundOff, Code & " Old ForexRoundOff: " & mccNewForexRoundOff, ForexRateRoundOff, Code & " New ForexRoundOff: " & ForexRateRoundOff, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If intNewDefTDRatePtn <> DefTDRatePtn Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "DefTDRatePtn", intNewDefTDRatePtn, Code & " Old DefTDRatePtn: " & intNewDefTDRatePtn, DefTDRatePtn, Code & " New DefTDRatePtn: " & DefTDRatePtn, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If lngNewGLAcNoForRangeTB <> GLAcNoForRangeTB Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "GLAcNoForRangeTB", lngNewGLAcNoForRangeTB, Code & " Old GLAcNoForRangeTB: " & lngNewGLAcNoForRangeTB, GLAcNoForRangeTB, Code & " New GLAcNoForRangeTB: " & GLAcNoForRangeTB, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If
            If decNewLCTRCutoffAmount <> LCTRCutoffAmount Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "LCTRCutoffAmount", decNewLCTRCutoffAmount, Code & " Old LCTRCutoffAmount: " & decNewLCTRCutoffAmount, LCTRCutoffAmount, Code & " New LCTRCutoffAmount: " & LCTRCutoffAmount, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            ' The last seven fields are not copied into locals. Each comparison reads the row
            ' directly through GetDoubleValue, and the "Old" text concatenates the raw item rather
            ' than the converted value.
            If GetDoubleValue(rsMain.Rows(0).Item("InsurancePremiumPaybleGLAcno")) <> Me.InsurancePremiumPaybleGLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "InsurancePremiumPaybleGLAcno", GetDoubleValue(rsMain.Rows(0).Item("InsurancePremiumPaybleGLAcno")), Code & " " & "Old InsurancePremiumPaybleGLAcno: " & rsMain.Rows(0).Item("InsurancePremiumPaybleGLAcno"), InsurancePremiumPaybleGLAcno, Code & " New InsurancePremiumPaybleGLAcno: " & InsurancePremiumPaybleGLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            If GetDoubleValue(rsMain.Rows(0).Item("FrankingGLAcno")) <> Me.FrankingGLAcno Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "FrankingGLAcno", GetDoubleValue(rsMain.Rows(0).Item("FrankingGLAcno")), Code & " " & "Old FrankingGLAcno: " & rsMain.Rows(0).Item("FrankingGLAcno"), FrankingGLAcno, Code & " New FrankingGLAcno: " & FrankingGLAcno, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            ' MoneyExchangePoolAcNo returns a Long field as a Double, so the comparison is between
            ' two whole numbers in Double form.
            If GetDoubleValue(rsMain.Rows(0).Item("MoneyExchangePoolAcNo")) <> Me.MoneyExchangePoolAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "MoneyExchangePoolAcNo", GetDoubleValue(rsMain.Rows(0).Item("MoneyExchangePoolAcNo")), Code & " " & "Old MoneyExchangePoolAcNo: " & rsMain.Rows(0).Item("MoneyExchangePoolAcNo"), MoneyExchangePoolAcNo, Code & " New MoneyExchangePoolAcNo: " & MoneyExchangePoolAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            If GetDoubleValue(rsMain.Rows(0).Item("ForexDealPoolAcNo")) <> Me.ForexDealPoolAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "ForexDealPoolAcNo", GetDoubleValue(rsMain.Rows(0).Item("ForexDealPoolAcNo")), Code & " " & "Old ForexDealPoolAcNo: " & rsMain.Rows(0).Item("ForexDealPoolAcNo"), ForexDealPoolAcNo, Code & " New ForexDealPoolAcNo: " & ForexDealPoolAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            If GetDoubleValue(rsMain.Rows(0).Item("TreasuryProfitLossAcNo")) <> Me.TreasuryProfitLossAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "TreasuryProfitLossAcNo", GetDoubleValue(rsMain.Rows(0).Item("TreasuryProfitLossAcNo")), Code & " " & "Old TreasuryProfitLossAcNo: " & rsMain.Rows(0).Item("TreasuryProfitLossAcNo"), TreasuryProfitLossAcNo, Code & " New TreasuryProfitLossAcNo: " & TreasuryProfitLossAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            If GetDoubleValue(rsMain.Rows(0).Item("RobberyGLAcNo")) <> Me.RobberyGLAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "RobberyGLAcNo", GetDoubleValue(rsMain.Rows(0).Item("RobberyGLAcNo")), Code & " " & "Old RobberyGLAcNo: " & rsMain.Rows(0).Item("RobberyGLAcNo"), RobberyGLAcNo, Code & " New RobberyGLAcNo: " & RobberyGLAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            If GetDoubleValue(rsMain.Rows(0).Item("RTGSInAcNo")) <> Me.RTGSInAcNo Then
                bChange = True
                Call aChangeHistory.AddChanges(lngProcID, TrnNumber, "Currency", "RTGSInAcNo", GetDoubleValue(rsMain.Rows(0).Item("RTGSInAcNo")), Code & " " & "Old RTGSInAcNo: " & rsMain.Rows(0).Item("RTGSInAcNo"), RTGSInAcNo, Code & " New RTGSInAcNo: " & RTGSInAcNo, intnewNumCode, 0, TrnDate, mvarOperator, mvarSupervisor, 1, CorrectedNode, DBNull.Value, intnewNumCode, 0, Nothing, AuthoNode)
            End If

            tdatnewRow = Nothing

        Catch ex As Exception
            ' Any failure in a lookup, a column read or an AddChanges call ends the method here.
            ' The entries already added stay with aChangeHistory.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Public dispose entry point. After this runs, rsMain is Nothing, so a later
    ''' InsertUpdateRecord goes down the fresh-row branch and reloads through GetRecord("").
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposed flag makes a second call do nothing. Rows are cleared before the table itself
    ''' is disposed, and the reference is dropped in both cases.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            disposed = True

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Currency code as edited. InsertUpdateRecord pushes it into the bank parameters when
    ''' IsBaseCurrency is 1.
    ''' </summary>
    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Short property. Both FillRs and the new-currency history entry read it, and FillRs stores 0
    ''' as DBNull.
    ''' </summary>
    Public Property NumCode() As Short
        Get
            NumCode = mvarNumCode
        End Get
        Set(ByVal Value As Short)
            mvarNumCode = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)
            mvarShortName = Value
        End Set
    End Property
    Public Property NotRate() As Decimal
        Get
            NotRate = mvarNotRate
        End Get
        Set(ByVal Value As Decimal)
            mvarNotRate = Value
        End Set
    End Property
    Public Property FracName() As String
        Get
            FracName = mvarFracName
        End Get
        Set(ByVal Value As String)
            mvarFracName = Value
        End Set
    End Property
    Public Property CableRate() As Decimal
        Get
            CableRate = mvarCableRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCableRate = Value
        End Set
    End Property
    Public Property BuyingRate() As Decimal
        Get
            BuyingRate = mvarBuyingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarBuyingRate = Value
        End Set
    End Property
    Public Property SellingRate() As Decimal
        Get
            SellingRate = mvarSellingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarSellingRate = Value
        End Set
    End Property
    Public Property InterestDays() As Short
        Get
            InterestDays = mvarInterestDays
        End Get
        Set(ByVal Value As Short)
            mvarInterestDays = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes mvarOperator. The column it maps to is named Operator, and the same value is stamped
    ''' on the bank parameters as LastCorrectionOpr.
    ''' </summary>
    Public Property OperatorID() As Short
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Short
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarSupervisor = Value
        End Set
    End Property
    ''' <summary>
    ''' Accepts any Object. FillRs saves it only when IsDate accepts it, so a string such as "n/a"
    ''' is stored as DBNull.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting 0 leads FillRs to store DBNull. NostroGLAcName is not refreshed when this changes,
    ''' only by the GetRecord methods.
    ''' </summary>
    Public Property NostroGLAcno() As Double
        Get
            NostroGLAcno = mvarNostroGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarNostroGLAcno = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike NostroGLAcno, FillRs writes this value raw, so 0 is stored as 0. RecordChanges
    ''' compares it after GetDoubleValue on the stored item.
    ''' </summary>
    Public Property InsurancePremiumPaybleGLAcno() As Double
        Get
            InsurancePremiumPaybleGLAcno = mvarInsurancePremiumPaybleGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsurancePremiumPaybleGLAcno = Value
        End Set
    End Property
    ''' <summary>
    ''' Any value other than 1 skips the bank parameters update after saving.
    ''' </summary>
    Public Property IsBaseCurrency() As Short
        Get
            IsBaseCurrency = mvarIsBaseCurrency
        End Get
        Set(ByVal Value As Short)
            mvarIsBaseCurrency = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes mvarRoundOff under a different name. It is stored in and compared against the
    ''' RoundOff column.
    ''' </summary>
    Public Property RateRoundOff() As Decimal
        Get
            RateRoundOff = mvarRoundOff
        End Get
        Set(ByVal Value As Decimal)
            mvarRoundOff = Value
        End Set
    End Property
    Public Property ForexRateRoundOff() As Decimal
        Get
            ForexRateRoundOff = mvarForexRoundOff
        End Get
        Set(ByVal Value As Decimal)
            mvarForexRoundOff = Value
        End Set
    End Property
    Public Property GovtTrnGLAcno() As Double
        Get
            GovtTrnGLAcno = mvarGovtTrnGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarGovtTrnGLAcno = Value
        End Set
    End Property
    Public Property TransferBuyingRate() As Decimal
        Get
            TransferBuyingRate = mvarTransferBuyingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarTransferBuyingRate = Value
        End Set
    End Property
    Public Property TransferSellingRate() As Decimal
        Get
            TransferSellingRate = mvarTransferSellingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarTransferSellingRate = Value
        End Set
    End Property
    Public Property InitPLGLAcno() As Double
        Get
            InitPLGLAcno = mvarInitPLGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInitPLGLAcno = Value
        End Set
    End Property
    Public Property IncomeGLAcno() As Double
        Get
            IncomeGLAcno = mvarIncomeGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarIncomeGLAcno = Value
        End Set
    End Property
    Public Property ExchangeAcno() As Double
        Get
            ExchangeAcno = mvarExchangeAcno
        End Get
        Set(ByVal Value As Double)
            mvarExchangeAcno = Value
        End Set
    End Property
    Public Property PointerCommPLAcno() As Double
        Get
            PointerCommPLAcno = mvarPointerCommPLAcno
        End Get
        Set(ByVal Value As Double)
            mvarPointerCommPLAcno = Value
        End Set
    End Property
    Public Property CommissionPCT() As Decimal
        Get
            CommissionPCT = mvarCommissionPCT
        End Get
        Set(ByVal Value As Decimal)
            mvarCommissionPCT = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds Object so it can carry DBNull. The checks in RecordChanges and FillRs both go through
    ''' IsDate, so non-dates behave as empty.
    ''' </summary>
    Public Property ApplCableRateDate() As Object
        Get
            ApplCableRateDate = mvarApplCableRateDate
        End Get
        Set(ByVal Value As Object)
            mvarApplCableRateDate = Value
        End Set
    End Property
    Public Property IsLive() As Integer
        Get
            IsLive = mvarIsLive
        End Get
        Set(ByVal Value As Integer)
            mvarIsLive = Value
        End Set
    End Property
    Public Property RTGSOutAcNo() As Long
        Get
            RTGSOutAcNo = mvarRTGSOutAcNo
        End Get
        Set(ByVal Value As Long)
            mvarRTGSOutAcNo = Value
        End Set
    End Property
    Public Property AuctionGLAcNo() As Long
        Get
            AuctionGLAcNo = mvarAuctionGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAuctionGLAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Values of 0 or below are saved as DBNull by FillRs.
    ''' </summary>
    Public Property TrnPurposeLimit() As Decimal
        Get
            TrnPurposeLimit = mvarTrnPurposeLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnPurposeLimit = Value
        End Set
    End Property
    ''' <summary>
    ''' The property type is Long but the field is Double. A Long set here widens into the field
    ''' without loss, and the getter converts the Double back to Long.
    ''' </summary>
    Public Property ECSDepositGLAc() As Long
        Get
            ECSDepositGLAc = mvarECSDepositGLAc
        End Get
        Set(ByVal Value As Long)
            mvarECSDepositGLAc = Value
        End Set
    End Property
    Public Property MultiplePOIssueGLAcNo() As Long
        Get
            MultiplePOIssueGLAcNo = mvarMultiplePOIssueGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarMultiplePOIssueGLAcNo = Value
        End Set
    End Property
    Public Property MultipleDDIssueGLAcNo() As Long
        Get
            MultipleDDIssueGLAcNo = mvarMultipleDDIssueGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarMultipleDDIssueGLAcNo = Value
        End Set
    End Property
    Public Property CardGLAcNo() As Long
        Get
            CardGLAcNo = mvarCardGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCardGLAcNo = Value
        End Set
    End Property
    Public Property AssetLiabilityRevGLAcNo() As Long
        Get
            AssetLiabilityRevGLAcNo = mvarAssetLiabilityRevGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAssetLiabilityRevGLAcNo = Value
        End Set
    End Property
    Public Property AssetLiabilityRevPLAcNo() As Long
        Get
            AssetLiabilityRevPLAcNo = mvarAssetLiabilityRevPLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAssetLiabilityRevPLAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Written raw by FillRs under the lower-case column name realizedgainplac. RecordChanges and
    ''' FillProperties use the same lower-case name.
    ''' </summary>
    Public Property RealizedGainPLAC() As Long
        Get
            RealizedGainPLAC = mvarRealizedGainPLAC
        End Get
        Set(ByVal Value As Long)
            mvarRealizedGainPLAC = Value
        End Set
    End Property
    Public Property RealizedLossPLAC() As Long
        Get
            RealizedLossPLAC = mvarRealizedLossPLAC
        End Get
        Set(ByVal Value As Long)
            mvarRealizedLossPLAC = Value
        End Set
    End Property
    Public Property UnRealizedGainPLAC() As Long
        Get
            UnRealizedGainPLAC = mvarUnRealizedGainPLAC
        End Get
        Set(ByVal Value As Long)
            mvarUnRealizedGainPLAC = Value
        End Set
    End Property
    Public Property UnRealizedLossPLAC() As Long
        Get
            UnRealizedLossPLAC = mvarUnRealizedLossPLAC
        End Get
        Set(ByVal Value As Long)
            mvarUnRealizedLossPLAC = Value
        End Set
    End Property
    Public Property IsVarianceApplicable() As Short
        Get
            IsVarianceApplicable = mvarIsVarianceApplicable
        End Get
        Set(ByVal Value As Short)
            mvarIsVarianceApplicable = Value
        End Set
    End Property
    ''' <summary>
    ''' One of eight variance values that FillRs writes raw and RecordChanges compares as a Decimal.
    ''' </summary>
    Public Property CashBuyVariancePlus() As Decimal
        Get
            CashBuyVariancePlus = mvarCashBuyVariancePlus
        End Get
        Set(ByVal Value As Decimal)
            mvarCashBuyVariancePlus = Value
        End Set
    End Property
    Public Property CashBuyVarianceMinus() As Decimal
        Get
            CashBuyVarianceMinus = mvarCashBuyVarianceMinus
        End Get
        Set(ByVal Value As Decimal)
            mvarCashBuyVarianceMinus = Value
        End Set
    End Property
    Public Property CashSellVariancePlus() As Decimal
        Get
            CashSellVariancePlus = mvarCashSellVariancePlus
        End Get
        Set(ByVal Value As Decimal)
            mvarCashSellVariancePlus = Value
        End Set
    End Property
    Public Property CashSellVarianceMinus() As Decimal
        Get
            CashSellVarianceMinus = mvarCashSellVarianceMinus
        End Get
        Set(ByVal Value As Decimal)
            mvarCashSellVarianceMinus = Value
        End Set
    End Property
    Public Property TrfBuyVariancePlus() As Decimal
        Get
            TrfBuyVariancePlus = mvarTrfBuyVariancePlus
        End Get
        Set(ByVal Value As Decimal)
            mvarTrfBuyVariancePlus = Value
        End Set
    End Property
    Public Property TrfBuyVarianceMinus() As Decimal
        Get
            TrfBuyVarianceMinus = mvarTrfBuyVarianceMinus
        End Get
        Set(ByVal Value As Decimal)
            mvarTrfBuyVarianceMinus = Value
        End Set
    End Property
    Public Property TrfSellVariancePlus() As Decimal
        Get
            TrfSellVariancePlus = mvarTrfSellVariancePlus
        End Get
        Set(ByVal Value As Decimal)
            mvarTrfSellVariancePlus = Value
        End Set
    End Property
    Public Property TrfSellVarianceMinus() As Decimal
        Get
            TrfSellVarianceMinus = mvarTrfSellVarianceMinus
        End Get
        Set(ByVal Value As Decimal)
            mvarTrfSellVarianceMinus = Value
        End Set
    End Property
    Public Property NonMonetaryNostroGLAc() As Long
        Get
            NonMonetaryNostroGLAc = mvarNonMonetaryNostroGLAc
        End Get
        Set(ByVal Value As Long)
            mvarNonMonetaryNostroGLAc = Value
        End Set
    End Property
    Public Property DefTDRatePtn() As Integer
        Get
            DefTDRatePtn = mvarDefTDRatePtn
        End Get
        Set(ByVal Value As Integer)
            mvarDefTDRatePtn = Value
        End Set
    End Property
    Public Property GLAcNoForRangeTB() As Long
        Get
            GLAcNoForRangeTB = mvarGLAcNoForRangeTB
        End Get
        Set(ByVal Value As Long)
            mvarGLAcNoForRangeTB = Value
        End Set
    End Property
    Public Property LCTRCutoffAmount() As Decimal
        Get
            LCTRCutoffAmount = mvarLCTRCutoffAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLCTRCutoffAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by InsertUpdateRecord only after a successful mode 2 save.
    ''' </summary>
    Public Property CurrencyModLog() As String
        Get
            CurrencyModLog = mvarCurrencyModLog
        End Get
        Set(ByVal Value As String)
            mvarCurrencyModLog = Value
        End Set
    End Property

    ''' <summary>
    ''' Written raw by FillRs and compared after GetDoubleValue in RecordChanges. It is not part of
    ''' the property-to-local block there.
    ''' </summary>
    Public Property FrankingGLAcno() As Double
        Get
            FrankingGLAcno = mvarFrankingGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarFrankingGLAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Guards Dispose so the table is released only once per object.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' The currency table this object works on. Each GetRecord call replaces it, RecordChanges
    ''' reads row 0 of it as the old values, and FillRs overwrites that row before the data layer
    ''' saves it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Passed to the bank parameters and to every change-history entry. It must be set before
    ''' saving for those entries to carry it.
    ''' </summary>
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Passed as the authorising node to the history entries of both RecordChanges and the
    ''' new-currency entry.
    ''' </summary>
    Public AuthoNode As Integer

    ''' <summary>
    ''' Delegates to the data layer. The two flags are passed through unchanged, and the result
    ''' table is returned without touching rsMain.
    ''' </summary>
    Public Function GetList(ByVal pInclDeletedCurrency As Boolean, Optional ByVal blnoderbynumcode As Boolean = False) As DataTable
        Dim objCurrency As CBSData.dCurrency
        Try
            objCurrency = New CBSData.dCurrency
            GetList = objCurrency.GetList(pInclDeletedCurrency, blnoderbynumcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objCurrency = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer without touching rsMain. Errors are rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetListForTrfBatch() As DataTable
        Dim objCurrency As CBSData.dCurrency
        Try
            objCurrency = New CBSData.dCurrency
            GetListForTrfBatch = objCurrency.GetListForTrfBatch()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objCurrency = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies the properties into rsMain row 0 and does nothing when the table has no rows. Zero or
    ''' empty values become DBNull for the code, names, operator fields and the earlier account
    ''' numbers. The later account and variance fields are written raw.
    ''' </summary>
    Private Sub FillRs()
        Dim rsRow As DataRow
        Try
            If rsMain.Rows.Count > 0 Then
                rsRow = rsMain.Rows(0)
                ' Appending "" turns Nothing into "", so both a Nothing code and an empty code are
                ' stored as DBNull.
                rsRow.Item("Code" & "") = IIf(Code & "" = "", System.DBNull.Value, Code & "")
                ' A NumCode of 0 is stored as DBNull, and FillProperties reads DBNull back as 0.
                rsRow.Item("NumCode") = IIf(NumCode = 0, System.DBNull.Value, NumCode)
                rsRow.Item("Name") = IIf(Name & "" = "", DBNull.Value, Name & "")
                rsRow.Item("ShortName") = IIf(ShortName & "" = "", DBNull.Value, ShortName & "")
                rsRow.Item("NotRate") = NotRate
                rsRow.Item("FracName" & "") = IIf(FracName & "" = "", DBNull.Value, FracName & "")
                rsRow.Item("CableRate") = CableRate
                rsRow.Item("BuyingRate") = BuyingRate
                rsRow.Item("SellingRate") = SellingRate
                rsRow.Item("InterestDays") = InterestDays
                ' An unset operator (0) is saved as DBNull rather than 0.
                rsRow.Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                rsRow.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ' A date is stored only when IsDate accepts it. The DBNull that FillProperties
                ' puts in for a null column is rejected and stored as DBNull again.
                rsRow.Item("EntryDate") = IIf(Not IsDate(EntryDate), DBNull.Value, EntryDate)
                rsRow.Item("AuthoDate") = IIf(Not IsDate(AuthoDate), DBNull.Value, AuthoDate)
                rsRow.Item("Status") = Status
                ' This account and the ones below that use IIf map 0 to DBNull. For example, a
                ' GovtTrnGLAcno of 0 is stored as null, while the raw fields further down store 0.
                rsRow.Item("GovtTrnGLAcno") = IIf(GovtTrnGLAcno = 0, DBNull.Value, GovtTrnGLAcno)
                rsRow.Item("NostroGLAcno") = IIf(NostroGLAcno = 0, DBNull.Value, NostroGLAcno)
                rsRow.Item("IsBaseCurrency") = IsBaseCurrency
                rsRow.Item("RoundOff") = RateRoundOff
                ' Uses the field directly. The value is the same as ForexRateRoundOff.
                rsRow.Item("ForexRoundOff") = mvarForexRoundOff
                rsRow.Item("IsLive") = IsLive
                rsRow.Item("IncomeGLAcno") = IIf(IncomeGLAcno = 0, DBNull.Value, IncomeGLAcno)
                rsRow.Item("CommissionPCT") = CommissionPCT
                ' Reads the field, not the property. Any value IsDate rejects is stored as DBNull.
                rsRow.Item("ApplCableRateDate") = IIf(Not IsDate(mvarApplCableRateDate), DBNull.Value, mvarApplCableRateDate)
                rsRow.Item("ExchangeAcno") = IIf(ExchangeAcno = 0, DBNull.Value, ExchangeAcno)
                rsRow.Item("TransferBuyingRate") = TransferBuyingRate
                rsRow.Item("TransferSellingRate") = TransferSellingRate
                rsRow.Item("InitPLGLAcno") = IIf(InitPLGLAcno = 0, DBNull.Value, InitPLGLAcno)
                rsRow.Item("PointerCommPLAcno") = IIf(PointerCommPLAcno = 0, DBNull.Value, PointerCommPLAcno)
                rsRow.Item("RTGSOutAcNo") = IIf(RTGSOutAcNo = 0, DBNull.Value, RTGSOutAcNo)
                rsRow.Item("AuctionGLAcNo") = IIf(AuctionGLAcNo = 0, DBNull.Value, AuctionGLAcNo)
                ' Uses <= rather than = 0, so a negative limit is stored as DBNull as well.
                rsRow.Item("TrnPurposeLimit") = IIf(TrnPurposeLimit <= 0, DBNull.Value, TrnPurposeLimit)
                rsRow.Item("ECSDepositGLAc") = IIf(ECSDepositGLAc = 0, DBNull.Value, ECSDepositGLAc)
                rsRow.Item("MultiplePOIssueGLAcNo") = IIf(MultiplePOIssueGLAcNo = 0, DBNull.Value, MultiplePOIssueGLAcNo)
                rsRow.Item("MultipleDDIssueGLAcNo") = IIf(MultipleDDIssueGLAcNo = 0, DBNull.Value, MultipleDDIssueGLAcNo)
                rsRow.Item("CardGLAcNo") = IIf(CardGLAcNo = 0, DBNull.Value, CardGLAcNo)
                ' From here on every field is written raw with no DBNull mapping, so a 0 account
                ' number is stored as 0.
                rsRow.Item("realizedgainplac") = mvarRealizedGainPLAC
                rsRow.Item("realizedlossplac") = mvarRealizedLossPLAC
                rsRow.Item("unrealizedgainplac") = mvarUnRealizedGainPLAC
                rsRow.Item("unrealizedlossplac") = mvarUnRealizedLossPLAC
                rsRow.Item("AssetLiabilityRevGLAcNo") = mvarAssetLiabilityRevGLAcNo
                rsRow.Item("AssetLiabilityRevPLAcNo") = mvarAssetLiabilityRevPLAcNo
                rsRow.Item("IsVarianceApplicable") = mvarIsVarianceApplicable
                rsRow.Item("CashBuyVariancePlus") = mvarCashBuyVariancePlus
                rsRow.Item("CashBuyVarianceMinus") = mvarCashBuyVarianceMinus
                rsRow.Item("CashSellVariancePlus") = mvarCashSellVariancePlus
                rsRow.Item("CashSellVarianceMinus") = mvarCashSellVarianceMinus
                rsRow.Item("TrfBuyVariancePlus") = mvarTrfBuyVariancePlus
                rsRow.Item("TrfBuyVarianceMinus") = mvarTrfBuyVarianceMinus
                rsRow.Item("TrfSellVariancePlus") = mvarTrfSellVariancePlus
                rsRow.Item("TrfSellVarianceMinus") = mvarTrfSellVarianceMinus
                rsRow.Item("NonMonetaryNostroGLAc") = mvarNonMonetaryNostroGLAc
                rsRow.Item("DefTDRatePtn") = mvarDefTDRatePtn
                rsRow.Item("GLAcNoForRangeTB") = mvarGLAcNoForRangeTB
                rsRow.Item("LCTRCutoffAmount") = mvarLCTRCutoffAmount
                rsRow.Item("InsurancePremiumPaybleGLAcno") = mvarInsurancePremiumPaybleGLAcno
                rsRow.Item("FrankingGLAcno") = mvarFrankingGLAcno
                ' The five Long fields declared after the properties are written here raw, through
                ' their fields and not their Double properties.
                rsRow.Item("MoneyExchangePoolAcNo") = mvarMoneyExchangePoolAcNo
                rsRow.Item("ForexDealPoolAcNo") = mvarForexDealPoolAcNo
                rsRow.Item("TreasuryProfitLossAcNo") = mvarTreasuryProfitLossAcNo
                rsRow.Item("RobberyGLAcNo") = mvarRobberyGLAcNo
                rsRow.Item("RTGSInAcNo") = mvarRTGSInAcNo
            End If
        Catch ex As Exception
            ' Any write to a column the table lacks ends up here and is rethrown with this
            ' method's name.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        Finally
            rsRow = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Loads one currency by Code into rsMain and copies it into the properties. Returns False when
    ''' no row is found, but rsMain is still replaced by the empty result. NostroGLAcName is looked
    ''' up even when the account is 0. IncomeGLAcName is looked up only when the account is above 0,
    ''' and is cleared otherwise.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String) As Boolean
        ' Uses a fresh data object for each call. The one shown here is released in Finally
        ' whether or not the lookup succeeds.
        Dim objCurrency As CBSData.dCurrency
        Try
            objCurrency = New CBSData.dCurrency
            ' rsMain is replaced before the row count is checked. A failed lookup therefore leaves
            ' an empty table, and a following mode 2 save would reach RecordChanges with no row 0.
            rsMain = objCurrency.GetRecord(pCode, "")
            GetRecord = False
            ' Properties are refreshed only when a row came back. On a miss, the values from any
            ' earlier load stay in the properties.
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                ' The nostro name is looked up even when the account is 0. GetRecordByNumCode
                ' clears it in that case instead.
                NostroGLAcName = gAccountName(mvarNostroGLAcno)

                If mvarIncomeGLAcno > 0 Then
                    IncomeGLAcName = gAccountName(mvarIncomeGLAcno)
                Else
                    IncomeGLAcName = ""
                End If
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objCurrency = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads one currency by numeric code. Rows.Count is used as a Boolean, so any nonzero count
    ''' counts as found. When nothing is found the function returns its default, False.
    ''' NostroGLAcName and IncomeGLAcName are looked up for an account above 0 and cleared otherwise.
    ''' </summary>
    Public Function GetRecordByNumCode(ByVal pCode As Integer) As Boolean
        Dim objCurrency As CBSData.dCurrency
        Try
            objCurrency = New CBSData.dCurrency
            ' Replaces rsMain, so the row this lookup returns becomes the old side for the next
            ' RecordChanges.
            rsMain = objCurrency.GetRecordByNumCode(pCode, "")
            If rsMain.Rows.Count Then
                Call FillProperties()
                ' Both names are looked up only for an account above 0 and are set to ""
                ' otherwise. Neither is saved by FillRs.
                If mvarNostroGLAcno > 0 Then NostroGLAcName = gAccountName(mvarNostroGLAcno) Else NostroGLAcName = ""
                If mvarIncomeGLAcno > 0 Then IncomeGLAcName = gAccountName(mvarIncomeGLAcno) Else IncomeGLAcName = ""
                GetRecordByNumCode = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByNumCode", gModuleName)
        Finally
            objCurrency = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, mapping DBNull to 0, "" or, for the three date
    ''' columns, DBNull. It does nothing on an empty table. Some fields go through their property
    ''' setters and others are set directly, which gives the same result since the setters only
    ''' assign.
    ''' </summary>
    Private Sub FillProperties()
        Dim objRow As DataRow
        Try
            If rsMain.Rows.Count > 0 Then
                objRow = rsMain.Rows(0)
                ' IIf evaluates both branches, so the column is read twice. A column the table
                ' lacks throws, and the error is rethrown through LANVOVEXError.
                Code = IIf(IsDBNull(objRow.Item("Code")), "", objRow.Item("Code"))
                ' The column value is converted to Short on assignment. A stored value outside the
                ' Short range would throw an overflow.
                NumCode = IIf(IsDBNull(objRow.Item("NumCode")), 0, objRow.Item("NumCode"))
                Name = IIf(IsDBNull(objRow.Item("Name")), "", objRow.Item("Name"))
                ShortName = IIf(IsDBNull(objRow.Item("ShortName")), "", objRow.Item("ShortName"))
                NotRate = IIf(IsDBNull(objRow.Item("NotRate")), 0, objRow.Item("NotRate"))
                FracName = IIf(IsDBNull(objRow.Item("FracName")), "", objRow.Item("FracName"))
                CableRate = IIf(IsDBNull(objRow.Item("CableRate")), 0, objRow.Item("CableRate"))
                BuyingRate = IIf(IsDBNull(objRow.Item("BuyingRate")), 0, objRow.Item("BuyingRate"))
                SellingRate = IIf(IsDBNull(objRow.Item("SellingRate")), 0, objRow.Item("SellingRate"))
                InterestDays = IIf(IsDBNull(objRow.Item("InterestDays")), 0, objRow.Item("InterestDays"))
                OperatorID = IIf(IsDBNull(objRow.Item("Operator")), 0, objRow.Item("Operator"))
                Supervisor = IIf(IsDBNull(objRow.Item("Supervisor")), 0, objRow.Item("Supervisor"))
                ' Dates keep DBNull rather than a default Date, so FillRs's IsDate check later
                ' saves them back as DBNull.
                EntryDate = IIf(IsDBNull(objRow.Item("EntryDate")), System.DBNull.Value, objRow.Item("EntryDate"))
                AuthoDate = IIf(IsDBNull(objRow.Item("AuthoDate")), System.DBNull.Value, objRow.Item("AuthoDate"))
                Status = IIf(IsDBNull(objRow.Item("Status")), 0, objRow.Item("Status"))
                ' Set directly rather than through NostroGLAcno. The result is the same, since the
                ' setter only assigns.
                mvarNostroGLAcno = IIf(IsDBNull(objRow.Item("NostroGLAcno")), 0, objRow.Item("NostroGLAcno"))
                GovtTrnGLAcno = IIf(IsDBNull(objRow.Item("GovtTrnGLAcno")), 0, objRow.Item("GovtTrnGLAcno"))
                mvarIsBaseCurrency = IIf(IsDBNull(objRow.Item("IsBaseCurrency")), 0, objRow.Item("IsBaseCurrency"))
                mvarRoundOff = IIf(IsDBNull(objRow.Item("RoundOff")), 0, objRow.Item("RoundOff"))
                mvarForexRoundOff = IIf(IsDBNull(objRow.Item("ForexRoundOff")), 0, objRow.Item("ForexRoundOff"))
                mvarIsLive = IIf(IsDBNull(objRow.Item("IsLive")), 0, objRow.Item("IsLive"))
                mvarIncomeGLAcno = IIf(IsDBNull(objRow.Item("IncomeGLAcno")), 0, objRow.Item("IncomeGLAcno"))
                mvarCommissionPCT = IIf(IsDBNull(objRow.Item("CommissionPCT")), 0, objRow.Item("CommissionPCT"))
                ' Keeps DBNull for a null column. RecordChanges later treats that as the default
                ' Date when it compares.
                mvarApplCableRateDate = IIf(IsDBNull(objRow.Item("ApplCableRateDate")), System.DBNull.Value, objRow.Item("ApplCableRateDate"))
                mvarExchangeAcno = IIf(IsDBNull(objRow.Item("ExchangeAcno")), 0, objRow.Item("ExchangeAcno"))
                TransferBuyingRate = IIf(IsDBNull(objRow.Item("TransferBuyingRate")), 0, objRow.Item("TransferBuyingRate"))
                TransferSellingRate = IIf(IsDBNull(objRow.Item("TransferSellingRate")), 0, objRow.Item("TransferSellingRate"))
                InitPLGLAcno = IIf(IsDBNull(objRow.Item("InitPLGLAcno")), 0, objRow.Item("InitPLGLAcno"))
                mvarPointerCommPLAcno = IIf(IsDBNull(objRow.Item("PointerCommPLAcno")), 0, objRow.Item("PointerCommPLAcno"))
                mvarRTGSOutAcNo = IIf(IsDBNull(objRow.Item("RTGSOutAcNo")), 0, objRow.Item("RTGSOutAcNo"))
                mvarAuctionGLAcNo = IIf(IsDBNull(objRow.Item("AuctionGLAcNo")), 0, objRow.Item("AuctionGLAcNo"))
                TrnPurposeLimit = IIf(IsDBNull(objRow.Item("TrnPurposeLimit")), 0, objRow.Item("TrnPurposeLimit"))
                ECSDepositGLAc = IIf(IsDBNull(objRow.Item("ECSDepositGLAc")), 0, objRow.Item("ECSDepositGLAc"))
                MultiplePOIssueGLAcNo = IIf(IsDBNull(objRow.Item("MultiplePOIssueGLAcNo")), 0, objRow.Item("MultiplePOIssueGLAcNo"))
                MultipleDDIssueGLAcNo = IIf(IsDBNull(objRow.Item("MultipleDDIssueGLAcNo")), 0, objRow.Item("MultipleDDIssueGLAcNo"))
                CardGLAcNo = IIf(IsDBNull(objRow.Item("CardGLAcNo")), 0, objRow.Item("CardGLAcNo"))
                mvarRealizedGainPLAC = IIf(IsDBNull(objRow.Item("realizedgainplac")), 0, objRow.Item("realizedgainplac"))
                mvarRealizedLossPLAC = IIf(IsDBNull(objRow.Item("realizedlossplac")), 0, objRow.Item("realizedlossplac"))
                mvarUnRealizedGainPLAC = IIf(IsDBNull(objRow.Item("unrealizedgainplac")), 0, objRow.Item("unrealizedgainplac"))
                mvarUnRealizedLossPLAC = IIf(IsDBNull(objRow.Item("unrealizedlossplac")), 0, objRow.Item("unrealizedlossplac"))
                mvarAssetLiabilityRevGLAcNo = IIf(IsDBNull(objRow.Item("AssetLiabilityRevGLAcNo")), 0, objRow.Item("AssetLiabilityRevGLAcNo"))
                mvarAssetLiabilityRevPLAcNo = IIf(IsDBNull(objRow.Item("AssetLiabilityRevPLAcNo")), 0, objRow.Item("AssetLiabilityRevPLAcNo"))
                mvarIsVarianceApplicable = IIf(IsDBNull(objRow.Item("IsVarianceApplicable")), 0, objRow.Item("IsVarianceApplicable"))
                mvarCashBuyVariancePlus = IIf(IsDBNull(objRow.Item("CashBuyVariancePlus")), 0, objRow.Item("CashBuyVariancePlus"))
                mvarCashBuyVarianceMinus = IIf(IsDBNull(objRow.Item("CashBuyVarianceMinus")), 0, objRow.Item("CashBuyVarianceMinus"))
                mvarCashSellVariancePlus = IIf(IsDBNull(objRow.Item("CashSellVariancePlus")), 0, objRow.Item("CashSellVariancePlus"))
                mvarCashSellVarianceMinus = IIf(IsDBNull(objRow.Item("CashSellVarianceMinus")), 0, objRow.Item("CashSellVarianceMinus"))
                mvarTrfBuyVariancePlus = IIf(IsDBNull(objRow.Item("TrfBuyVariancePlus")), 0, objRow.Item("TrfBuyVariancePlus"))
                mvarTrfBuyVarianceMinus = IIf(IsDBNull(objRow.Item("TrfBuyVarianceMinus")), 0, objRow.Item("TrfBuyVarianceMinus"))
                mvarTrfSellVariancePlus = IIf(IsDBNull(objRow.Item("TrfSellVariancePlus")), 0, objRow.Item("TrfSellVariancePlus"))
                mvarTrfSellVarianceMinus = IIf(IsDBNull(objRow.Item("TrfSellVarianceMinus")), 0, objRow.Item("TrfSellVarianceMinus"))
                mvarNonMonetaryNostroGLAc = IIf(IsDBNull(objRow.Item("NonMonetaryNostroGLAc")), 0, objRow.Item("NonMonetaryNostroGLAc"))
                mvarDefTDRatePtn = IIf(IsDBNull(objRow.Item("DefTDRatePtn")), 0, objRow.Item("DefTDRatePtn"))
                mvarGLAcNoForRangeTB = IIf(IsDBNull(objRow.Item("GLAcNoForRangeTB")), 0, objRow.Item("GLAcNoForRangeTB"))
                mvarLCTRCutoffAmount = IIf(IsDBNull(objRow.Item("LCTRCutoffAmount")), 0, objRow.Item("LCTRCutoffAmount"))
                ' These last seven account fields are loaded here, but their old values in
                ' RecordChanges come straight from the row, not from these fields.
                mvarInsurancePremiumPaybleGLAcno = IIf(IsDBNull(objRow.Item("InsurancePremiumPaybleGLAcno")), 0, objRow.Item("InsurancePremiumPaybleGLAcno"))
                mvarFrankingGLAcno = IIf(IsDBNull(objRow.Item("FrankingGLAcno")), 0, objRow.Item("FrankingGLAcno"))
                ' The column value is stored in a Long field. A fractional stored value would be
                ' rounded to a whole number by the implicit conversion.
                mvarMoneyExchangePoolAcNo = IIf(IsDBNull(objRow.Item("MoneyExchangePoolAcNo")), 0, objRow.Item("MoneyExchangePoolAcNo"))
                mvarForexDealPoolAcNo = IIf(IsDBNull(objRow.Item("ForexDealPoolAcNo")), 0, objRow.Item("ForexDealPoolAcNo"))
                mvarTreasuryProfitLossAcNo = IIf(IsDBNull(objRow.Item("TreasuryProfitLossAcNo")), 0, objRow.Item("TreasuryProfitLossAcNo"))
                mvarRobberyGLAcNo = IIf(IsDBNull(objRow.Item("RobberyGLAcNo")), 0, objRow.Item("RobberyGLAcNo"))
                mvarRTGSInAcNo = IIf(IsDBNull(objRow.Item("RTGSInAcNo")), 0, objRow.Item("RTGSInAcNo"))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        Finally
            objRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the data layer, passing through the flag that restricts the list to other
    ''' currencies.
    ''' </summary>
    Public Function GetListForCurrencyConv(Optional ByVal pblnOnlyOthCurrencies As Boolean = False) As DataTable
        Dim objCurrency As CBSData.dCurrency
        Try
            objCurrency = New CBSData.dCurrency
            GetListForCurrencyConv = objCurrency.GetListForCurrencyConv(pblnOnlyOthCurrencies)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCurrencyConv", gModuleName)
        Finally
            objCurrency = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer. It returns its table without changing rsMain or any property.
    ''' </summary>
    Public Function GetListForCableRateEntry() As DataTable
        Dim objCurrency As CBSData.dCurrency
        Try
            objCurrency = New CBSData.dCurrency
            GetListForCableRateEntry = objCurrency.GetListForCableRateEntry()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCableRateEntry", gModuleName)
        Finally
            objCurrency = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Creates its own data object inside the Try block and returns the data layer's answer for the
    ''' code given. It does not read or change this object's properties.
    ''' </summary>
    Public Function CheckBaseCurrency(ByVal pCurrencyCode As String) As Boolean
        Try
            Dim objCurrency As New CBSData.dCurrency
            CheckBaseCurrency = objCurrency.CheckBaseCurrency(pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckBaseCurrency", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The property is a Double but the field is a Long. A fractional value is rounded on set with
    ''' the language's banker's rounding, so 7.5 is stored as 8 and 6.5 as 6.
    ''' </summary>
    Public Property MoneyExchangePoolAcNo() As Double
        Get
            MoneyExchangePoolAcNo = mvarMoneyExchangePoolAcNo
        End Get
        Set(ByVal Value As Double)
            mvarMoneyExchangePoolAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Long backing field for MoneyExchangePoolAcNo. FillProperties loads it, FillRs writes it raw
    ''' and RecordChanges compares through the property.
    ''' </summary>
    Private mvarMoneyExchangePoolAcNo As Long

    ''' <summary>
    ''' Like MoneyExchangePoolAcNo, it exposes a Long field as a Double, so fractional values are
    ''' rounded when set.
    ''' </summary>
    Public Property ForexDealPoolAcNo() As Double
        Get
            ForexDealPoolAcNo = mvarForexDealPoolAcNo
        End Get
        Set(ByVal Value As Double)
            mvarForexDealPoolAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Long backing field for ForexDealPoolAcNo. FillRs writes it without mapping 0 to DBNull.
    ''' </summary>
    Private mvarForexDealPoolAcNo As Long
    ''' <summary>
    ''' Double property over a Long field. Values are rounded to whole numbers on set, and FillRs
    ''' stores the field raw.
    ''' </summary>
    Public Property TreasuryProfitLossAcNo() As Double
        Get
            TreasuryProfitLossAcNo = mvarTreasuryProfitLossAcNo
        End Get
        Set(ByVal Value As Double)
            mvarTreasuryProfitLossAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Long backing field for TreasuryProfitLossAcNo, loaded by FillProperties and written raw by
    ''' FillRs.
    ''' </summary>
    Private mvarTreasuryProfitLossAcNo As Long
    ''' <summary>
    ''' Double property over a Long field. The stored value is therefore always whole, and it is
    ''' compared in RecordChanges after GetDoubleValue on the row item.
    ''' </summary>
    Public Property RobberyGLAcNo() As Double
        Get
            RobberyGLAcNo = mvarRobberyGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRobberyGLAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Long backing field for RobberyGLAcNo. A null column loads as 0 and is saved back as 0.
    ''' </summary>
    Private mvarRobberyGLAcNo As Long
    ''' <summary>
    ''' Unlike the four properties above it, this one is a Long over a Long field, so no rounding
    ''' takes place on set.
    ''' </summary>
    Public Property RTGSInAcNo() As Long
        Get
            RTGSInAcNo = mvarRTGSInAcNo
        End Get
        Set(ByVal Value As Long)
            mvarRTGSInAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Long backing field for RTGSInAcNo, loaded by FillProperties, written raw by FillRs and
    ''' compared in RecordChanges.
    ''' </summary>
    Private mvarRTGSInAcNo As Long

End Class
