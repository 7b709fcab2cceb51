' Keeps the bank-wide parameter settings as one row in the DataTable rsMain and moves values
' between that row and this object's properties. GetRecord loads the row through a dBankParameters
' data object and, when a row exists, calls FillProperties. InsertUpdateRecord reverses the path:
' it loads the table if needed, calls RecordChanges in Modify mode, copies the properties back
' with FillRs, and passes the table to the data layer. rsMain is the shared state, so a load must
' come before FillRs. The yes/no and value queries skip rsMain and ask a fresh data object each
' time. Every method wraps any exception with LANVOVEXError and rethrows it.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum
Imports System.Text
Partial Public Class bBankParameters
    Inherits BusinessCommon
    Implements IDisposable
#Region "Data Table"
    ''' <summary>
    ''' Copies the properties into the loaded settings row ahead of saving, turning unset values
    ''' into DBNull.
    ''' </summary>
    Private Sub FillRs()
        ' When rsMain was never loaded, FillRs returns without writing and raises no error.
        ' InsertUpdateRecord avoids this by calling GetRecord first.
        If Not IsNothing(rsMain) Then
            ' Only the first row is ever written. An empty table leaves the data unchanged rather
            ' than adding a row.
            If rsMain.Rows.Count = 0 Then
                Exit Sub
            End If
            ' Every assignment in this block targets the same first row, by column name.
            With rsMain.Rows(0)
                ' Dates that IsDateNull reports as unset are stored as DBNull instead of a
                ' placeholder date.
                .Item("YearEndDate") = IIf(IsDateNull(YearEndDate), DBNull.Value, YearEndDate)
                .Item("QuarterEndingDate") = IIf(IsDateNull(QuarterEndingDate), DBNull.Value, QuarterEndingDate)
                .Item("HalfYearEndingDate") = IIf(IsDateNull(HalfYearEndingDate), DBNull.Value, HalfYearEndingDate)
                ' A zero here is saved as DBNull, so zero is read as "not set" for these fields
                ' and cannot be stored as a real value.
                .Item("SIChgRecAcno") = IIf(SIChgRecAcno = 0, DBNull.Value, SIChgRecAcno)
            .Item("Chqpg1") = IIf(Chqpg1 = 0, DBNull.Value, Chqpg1)
            .Item("Chqpg2") = IIf(Chqpg2 = 0, DBNull.Value, Chqpg2)
                .Item("Chqpg3") = IIf(Chqpg3 = 0, DBNull.Value, Chqpg3)
                .Item("Chqpg4") = IIf(Chqpg4 = 0, DBNull.Value, Chqpg4)
                .Item("Chqpg5") = IIf(Chqpg5 = 0, DBNull.Value, Chqpg5)
                ' IIf evaluates both of its arguments and returns Object, so the boxed value or
                ' DBNull.Value is what the column receives.
                .Item("DrBalanceTransferToGL") = IIf(DrBalanceTransferToGL = 0, DBNull.Value, DrBalanceTransferToGL)
                .Item("LapseBCTransferToHO") = IIf(LapseBCTransferToHO = 0, DBNull.Value, LapseBCTransferToHO)
                .Item("NoOfDayForFdToSbTransfer") = IIf(NoOfDayForFdToSbTransfer = 0, DBNull.Value, NoOfDayForFdToSbTransfer)
                .Item("LastBalTransferDate") = IIf(IsDateNull(LastBalTransferDate), DBNull.Value, LastBalTransferDate)
                .Item("NextBalTransferDate") = IIf(IsDateNull(NextBalTransferDate), DBNull.Value, NextBalTransferDate)
                .Item("IBRPrinting") = IIf(IBRPrinting = 0, DBNull.Value, IBRPrinting)
                .Item("ScheduleAsperTable") = IIf(ScheduleAsperTable = 0, DBNull.Value, ScheduleAsperTable)
                .Item("IBITAsperTable") = IIf(IBITAsperTable = 0, DBNull.Value, IBITAsperTable)
                .Item("GenerateCOTTrn") = IIf(GenerateCOTTrn = 0, DBNull.Value, GenerateCOTTrn)
                .Item("SIMinimumCharges") = IIf(SIMinimumCharges = 0, DBNull.Value, SIMinimumCharges)
            ' The next nine GL account columns read properties whose names differ from the
            ' columns. For example, ClearingType3GLAc takes clearingtype3glaccount and
            ' ReturnChgPLAc takes ReturnChgPLAccount. Visual Basic names ignore case, so the
            ' lowercase spelling is not a different member.
            .Item("InwardClgRetGLAc") = IIf(inwardclgretglac = 0, DBNull.Value, inwardclgretglac)
                .Item("BillsRecvGLAc") = IIf(billsrecvglac = 0, DBNull.Value, billsrecvglac)
            .Item("ClearingType1GLAc") = IIf(clearingtype1glaccount = 0, DBNull.Value, clearingtype1glaccount)
            .Item("ClearingType2GLAc") = IIf(clearingtype2glaccount = 0, DBNull.Value, clearingtype2glaccount)
            .Item("ClearingType3GLAc") = IIf(clearingtype3glaccount = 0, DBNull.Value, clearingtype3glaccount)
            .Item("ClearingType4GLAc") = IIf(clearingtype4glaccount = 0, DBNull.Value, clearingtype4glaccount)
            .Item("ClearingType5GLAc") = IIf(clearingtype5glaccount = 0, DBNull.Value, clearingtype5glaccount)
            .Item("ClearingType6GLAc") = IIf(clearingtype6glaccount = 0, DBNull.Value, clearingtype6glaccount)
            .Item("HomeClgGLAc") = IIf(homeclgglaccount = 0, DBNull.Value, homeclgglaccount)
            .Item("ReturnChgPLAc") = IIf(ReturnChgPLAccount = 0, DBNull.Value, ReturnChgPLAccount)
            .Item("HOGLAc") = IIf(HOGLAc = 0, DBNull.Value, HOGLAc)

            ' TDCashLimit and TotalLimitForSanction are written as they stand, so a zero limit is
            ' stored as 0, not DBNull.
            .Item("TDCashLimit") = TDCashLimit
                ' In Visual Basic a Nothing string compares equal to "", so a Nothing pattern is
                ' also stored as DBNull. The same holds for the other string columns tested
                ' against "".
                .Item("LoanRepPattern") = IIf(LoanRepPattern = "", DBNull.Value, LoanRepPattern)
                .Item("WorkingDate") = IIf(IsDateNull(WorkingDate), DBNull.Value, WorkingDate)
                .Item("TotalLimitForSanction") = TotalLimitForSanction
                .Item("PenalCapRate") = IIf(PenalCapRate = 0, DBNull.Value, PenalCapRate)
                ' This reads the backing field rather than a property and has no zero-to-DBNull
                ' rule. A zero lock value is therefore stored as 0.
                .Item("SystemLock") = mvarSystemLock
                .Item("MutipleCreditGLAcForClg") = IIf(mvarMutipleCreditGLAcForClg = 0, DBNull.Value, mvarMutipleCreditGLAcForClg)
                ' These four values are written unchanged, so a zero PAN amount or age is stored
                ' as 0 and not as DBNull.
                .Item("FDStockInventoryInd") = mvarFDStockInventoryInd
                .Item("PANCashAmount") = mvarPANCashAmount
                .Item("PANNoRequired") = mvarPANNoRequired
                .Item("SeniorCitizenAge") = mvarSeniorCitizenAge
                .Item("PLRAutoPick") = IIf(mvarPLRAutoPick = 0, DBNull.Value, mvarPLRAutoPick)
                ' Unlike the other GL account columns, abbglaccount gets its field as it stands,
                ' so a zero account number is stored as 0.
                .Item("abbglaccount") = mvarABBGLAccountNumber
                .Item("DBBackupPath") = IIf(mvarDBBackupPath = "", DBNull.Value, mvarDBBackupPath)
                .Item("PLInitYearEndGLAcno") = IIf(mvarPLInitYearEndGLAcno = 0, DBNull.Value, mvarPLInitYearEndGLAcno)
                .Item("DraftInitYearEndGLAcno") = IIf(mvarDraftInitYearEndGLAcno = 0, DBNull.Value, mvarDraftInitYearEndGLAcno)
                .Item("BaseCurrency") = IIf(mvarBaseCurrency = "", DBNull.Value, mvarBaseCurrency)
                .Item("TellerGLAcEntryReqd") = mvarTellerGLAcEntryReqd
                .Item("CustGuaranteeLineReqd") = mvarCustGuaranteeLineReqd
                .Item("EbankingPinDuration") = mvarEbankingPinDuration
                .Item("SIPriority") = mvarSIPriority
                .Item("CustomerKYC") = mvarCustomerKYC
                .Item("ShowSecondDate") = mvarShowSecondDate
                .Item("IsTransactionImageRequired") = mvarIsTransactionImageRequired
                .Item("CustAditionalInfo") = mvarCustAditionalInfo
                .Item("BrReqdForHOChqStkIssue") = mvarBrReqdForHOChqStkIssue
                .Item("BankNature") = mvarBankNature
                .Item("CustAuthoNotReq") = mvarCustAuthoNotReq
                .Item("CustCrLine") = mvarCustCrLine
                ' These three indicators follow the zero-means-unset rule: a value of 0 is saved
                ' as DBNull.
                .Item("OnlineVoucherPrint") = IIf(mvarOnlineVoucherPrint = 0, DBNull.Value, mvarOnlineVoucherPrint)
                .Item("DPChkRenewal") = IIf(mvarDPChkRenewal = 0, DBNull.Value, mvarDPChkRenewal)
                .Item("ECSMandateReq") = IIf(mvarECSMandateReq = 0, DBNull.Value, mvarECSMandateReq)
                ' These flags are saved differently when not positive. AllowTrnWithoutChqNo
                ' becomes DBNull, while the others below are stored as 0. A negative value
                ' therefore never reaches the table.
                .Item("AllowTrnWithoutChqNo") = IIf(AllowTrnWithoutChqNo <= 0, DBNull.Value, AllowTrnWithoutChqNo)
                ' A negative value is stored as 0 here. For example, -1 and 0 both become 0, while
                ' 2 stays 2.
                .Item("TellerLimitmaintenance") = IIf(TellerLimitmaintenance <= 0, 0, TellerLimitmaintenance)
                .Item("EmptyCashier") = IIf(EmptyCashier <= 0, 0, EmptyCashier)
                ' The single-line If/Else has the same effect as the IIf form above without boxing
                ' through IIf, so -3 is stored as 0.
                If VaultMaintenanceReqd <= 0 Then .Item("VaultMaintenanceReqd") = 0 Else .Item("VaultMaintenanceReqd") = VaultMaintenanceReqd
                If UserMaxLoginAttempts <= 0 Then .Item("UserMaxLoginAttempts") = 0 Else .Item("UserMaxLoginAttempts") = UserMaxLoginAttempts
                .Item("OtherDepInTDCashLimit") = IIf(mvarOtherDepInTDCashLimit = 0, DBNull.Value, mvarOtherDepInTDCashLimit)
            .Item("showplintrialbalance") = mvarShowPLInTrialbalance
            .Item("npaonline") = mvarNPAOnline
                .Item("InwClgMultipleAcInvalid") = mvarInwClgMultipleAcInvalid
                .Item("AllowCashDepCharge") = mvarAllowCashDepCharge
                .Item("ExcludeChgVchForMinBalChg") = mvarExcludeChgVchForMinBalChg
                .Item("MinBalChgOnDebitOnly") = mvarMinBalChgOnDebitOnly
                .Item("MinBalOnDayBegin") = mvarMinBalOnDayBegin
                .Item("SIExecuteOn") = mvarSIExecuteOn
                .Item("LimitGracePeriod") = mvarLimitGracePeriod
                .Item("UseReportServer") = mvarUseReportServer
                .Item("NotDispIntProVch") = mvarNotDispIntProVch
                .Item("UseMobileServer") = mvarUseMobileServer

                .Item("AllowInCompleteTrfBatch") = mvarAllowInCompleteTrfBatch
                ' This uses the same not-positive-becomes-0 rule as VaultMaintenanceReqd and
                ' UserMaxLoginAttempts.
                If CalcNPAAcTypeWise <= 0 Then .Item("CalcNPAAcTypeWise") = 0 Else .Item("CalcNPAAcTypeWise") = CalcNPAAcTypeWise
                .Item("DoNotReverseDeletedChqBook") = mvarDoNotReverseDeletedChqBook
                ' From here to the end, most values come through properties and are written
                ' without any null or range conversion.
                .Item("CrPatternCompWithCust") = CrPatternCompWithCust
                .Item("RTGSInterfaceBranch") = RTGSInterfaceBranch
                ' Column names differ from property names here: CustLimit takes MaximumLimite, and
                ' SecurePer and UnSecurePer take the share percentages.
                .Item("CustLimit") = MaximumLimite
                .Item("SecurePer") = PerSecureShare
                .Item("UnSecurePer") = PerUnSecureShare
                .Item("NPAIntvoucherNotReq") = NPAIntvoucherNotReq
                .Item("AcTypeWisechg") = AcTypeWisechg
                .Item("ChequeAlphaRequired") = ChequeAlphaRequired
                .Item("DormantNotAllowed") = DormantNotAllowed
                .Item("CustDocumentCheck") = CustDocumentCheck
                .Item("NotDispLimitExp") = NotDispLimitExp
                .Item("TreasuryDayEndApplicable") = TreasuryDayEndApplicable
                .Item("TreasurySystemLock") = TreasurySystemLock
                .Item("ForexDayEndApplicable") = ForexDayEndApplicable
                .Item("ForexSystemLock") = ForexSystemLock
                .Item("CAMSDayEndApplicable") = CAMSDayEndApplicable
                .Item("CAMSSystemLock") = CAMSSystemLock
                .Item("InsuranceDayEndApplicable") = InsuranceDayEndApplicable
                .Item("InsuranceSystemLock") = InsuranceSystemLock
                .Item("ECSFromServiceBr") = ECSFromServiceBr
                .Item("ISMASLive") = ISMASLive
                .Item("SigWithCust") = SigWithCust
                .Item("photosignsizelmt") = photosignsizelmt
                .Item("ValidateBlackListedCust") = ValidateBlackListedCust
                .Item("GLPLCashTranDivertReq") = GLPLCashTranDivertReq
                .Item("ScheduleNoAsPerMaster") = ScheduleNoAsPerMaster
                .Item("directAcOpen") = directAcOpen
                .Item("NotUpdMinBalOnChqIss") = NotUpdMinBalOnChqIss
                ' The column CheckBalForPendChrg takes the property CheckBalanceForPendingChrg.
                .Item("CheckBalForPendChrg") = CheckBalanceForPendingChrg
               .Item("AckForTelToTelTrf") = AckForTelToTelTrf
                .Item("DualAuthoReq") = DualAuthoReq
                .Item("DualAuthoReqFORGLPLTRF") = DualAuthoReqFORGLPLTRF
                .Item("StaticTerminals") = StaticTerminals
                .Item("ALLOWSBForRDPost") = ALLOWSBForRDPost
                .Item("chqValidPeriod") = chqValidPeriod
                .Item("UserDisabPeriod") = UserDisabPeriod
                .Item("AMLOnline") = AMLOnline
                .Item("DualauthoReqForSuspTrn") = DualauthoReqForSuspTrn
                .Item("ChangeRiskCategory") = ChangeRiskCategory
                ' An empty extra page list is saved as DBNull. GetChequeBookPagesList later splits
                ' this list on "|".
                .Item("ChqpgList") = IIf(ChqpgList = "", DBNull.Value, ChqpgList)
            End With
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise the function
    ''' result keeps its default value, False.
    ''' </summary>
    Public Function GetRecord() As Boolean
        Const c_ProcName As String = "GetRecord"
        ' A new data object is created for each load and released in Finally.
        Dim objData As New dBankParameters

        Try
            ' rsMain is replaced by the table just returned, so later FillRs and
            ' InsertUpdateRecord calls work on this table.
            rsMain = objData.GetRecord
            ' With no rows the result stays False, but rsMain still holds the empty table, and the
            ' properties keep their previous values.
            If (rsMain.Rows.Count > 0) Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            ' Failures are rethrown after wrapping with the procedure and module names, so a
            ' database error reaches the caller as an exception and not as False.
            Throw LANVOVEXError(ex, c_ProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the current properties into the loaded row and returns the data layer's save result.
    ''' AddEdit alone decides whether changes are recorded first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Const c_ProcName As String = "InsertUpdateRecord"
        Dim objData As New dBankParameters

        Try
            ' Without a loaded table FillRs has no row to write into. If the load finds no record,
            ' the table stays empty and FillRs writes nothing.
            If rsMain Is Nothing Then GetRecord()
            If AddEdit = Enums.EnumClass.AcAddEditEnum.Modify Then
                ' RecordChanges runs before FillRs, while rsMain still holds the values last
                ' loaded and not yet the edited ones. It is called only in Edit mode.
                RecordChanges()
            End If
            ' FillRs writes into row 0 only. If the table is still empty after loading, the data
            ' layer receives a table with no rows.
            FillRs()
            ' The whole table goes to the data layer, and its Boolean result becomes this method's
            ' result without change.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            ' A failure in GetRecord, RecordChanges, FillRs or the save itself reaches the caller
            ' wrapped in the same way.
            Throw LANVOVEXError(ex, c_ProcName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns all cheque book page sizes as one "|"-separated string.
    ''' </summary>
    Public Function GetChequeBookPagesList() As String
        Const c_ProcName As String = "GetChequeBookPagesList"

        Dim sbString As New StringBuilder
        Dim strArray() As String
        Dim count As Int16

        Try
            ' The result is set to "" first, so a missing record gives an empty string instead of
            ' Nothing.
            GetChequeBookPagesList = ""
            ' GetRecord reloads from the database and refills the properties, so any unsaved
            ' changes on this object are replaced before the list is built. With no record the
            ' result stays "".
            If GetRecord() Then
                ' Numbers are joined with "&", so a page size of 25 appears as "25".
                sbString.Append(Chqpg1 & "|" & Chqpg2 & "|" & Chqpg3 & "|" & Chqpg4 & "|" & Chqpg5)
                ' Fixed pages Chqpg1 to Chqpg5 are always listed, zeros included, and only entries
                ' of the extra list that Val reads as positive follow them. Example: pages 10, 20,
                ' 0, 0, 0 with list "50|abc|100" give "10|20|0|0|0|50|100". Appending "" turns a
                ' Nothing list into one empty entry, which Val reads as 0 and skips.
                strArray = (mvarChqpgList & "").Split("|"c)
                ' count is an Int16, so it can index at most 32767 entries.
                For count = 0 To strArray.Length - 1
                    If Val(strArray(count)) > 0 Then
                        ' Val reads leading digits and ignores spaces. For example, " 60" and
                        ' "60x" both append 60, "007" appends 7, and "-5" is skipped.
                        sbString.Append("|" & Val(strArray(count)))
                    End If
                Next
                ' Trim removes "|" only at the two ends, so zeros among the fixed pages stay in
                ' place.
                GetChequeBookPagesList = sbString.ToString().Trim("|"c)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, g_modName)
        Finally
            ' The result string already exists by this point, so clearing the builder in Finally
            ' does not affect the returned value.
            sbString.Length = 0
            sbString = Nothing
            strArray = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored bank nature as a Short, straight from the data layer.
    ''' </summary>
    Public Function GetBankNature() As Short
        Const c_ProcName As String = "GetBankNature"
        Dim objData As New dBankParameters

        Try
            ' This and the queries below ask a new data-layer object each time and do not read
            ' this object's properties. They reflect what is stored, not unsaved edits.
            GetBankNature = objData.GetBankNature
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    Public Function CustomerCreditLineYesNo() As Boolean
        Const c_ProcName As String = "CustomerCreditLineYesNo"
        Dim objData As dBankParameters

        Try
            objData = New dBankParameters()
            ' The data layer's answer is turned into an explicit True or False.
            If (objData.CustomerCreditLineYesNo) Then CustomerCreditLineYesNo = True Else CustomerCreditLineYesNo = False
        Catch ex As Exception
            ' This method and the ones below pass the literal class name instead of g_modName when
            ' wrapping errors.
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        Finally
            objData = Nothing
        End Try
    End Function
    Public Function OnlineVoucherPrintAllow() As Boolean
        Const c_ProcName As String = "OnlineVoucherPrintAllow"
        Dim objData As dBankParameters

        Try
            objData = New dBankParameters()
            ' The data layer's value is returned as it stands.
            OnlineVoucherPrintAllow = objData.OnlineVoucherPrintAllow
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function IsReportingServerEnable() As Boolean
        Const c_ProcName As String = "IsReportingServerEnable"
        Dim objData As dBankParameters

        Try
            objData = New dBankParameters()
            ' The result is returned from inside Try, and no Finally block is needed because
            ' nothing is released here.
            Return objData.IsReportingServerEnable
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        End Try
    End Function
    Public Function IsMobileServerEnable() As Boolean
        Const c_ProcName As String = "IsMobileServerEnable"
        Dim objData As dBankParameters
        ' The value stays False only until the data call returns. Because any exception is
        ' rethrown, this initial value is never returned on failure.
        Dim blnIsMobServerEnable As Boolean = False
        Try
            objData = New dBankParameters()
            blnIsMobServerEnable = objData.IsMobileServerEnable()
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        End Try
        Return blnIsMobServerEnable
    End Function
    Public Function AllowInCompleteTransferBatch() As Boolean
        Const c_ProcName As String = "AllowInCompleteTransferBatch"
        Dim objData As dBankParameters
        ' As in IsMobileServerEnable, the result is returned only after a successful data call.
        Dim blnRes As Boolean = False
        Try
            objData = New dBankParameters()
            blnRes = objData.AllowInCompleteTransferBatch()
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        End Try
        Return blnRes
    End Function
    Public Function GetNotDispIntProVch() As Integer
        Const c_ProcName As String = "GetNotDispIntProVch"
        Dim objData As dBankParameters

        Try
            objData = New dBankParameters()
            ' Returns an Integer setting, not a Boolean, directly from a new data object.
            Return objData.GetNotDispIntProVch()
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        End Try
    End Function


    ''' <summary>
    ''' Runs the cleanup once and stops the garbage collector from calling a finalizer for this
    ''' object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The cleanup below runs the same way whatever value disposing has.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes a second call do nothing. Rows are cleared before the table is
        ' released.
        If Not disposed Then
            disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            ' rsMain is set to Nothing, so a later InsertUpdateRecord on this object would load
            ' the table again through GetRecord.
            rsMain = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Reports the stored setting for whether deleted cheque books go back to stock.
    ''' </summary>
    Public Function ReverseDeletedChequeBookToStock() As Boolean
        Const c_ProcName As String = "ReverseDeletedChequeBookToStock"
        Dim objData As dBankParameters
        ' The initial True is replaced by the data layer's answer, and any failure is rethrown
        ' rather than returning True.
        Dim blnRes As Boolean = True
        Try
            objData = New dBankParameters
            blnRes = objData.ReverseDeletedChequeBookToStock()

        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        End Try
        Return blnRes
    End Function
    Public Function CheckBalanceForPendingCharges() As Boolean
        Const c_ProcName As String = "CheckBalanceForPendingCharges"
        ' As above, True is only the initial value, and the result is whatever the data layer
        ' reports.
        Dim blnFlag As Boolean = True
        Dim objData As New dBankParameters
        Try
            ' The data object is created at its declaration, before Try, and is released in
            ' Finally.
            blnFlag = (objData.CheckBalanceForPendingCharges())
        Catch ex As Exception
            Throw LANVOVEXError(ex, c_ProcName, "bBankParameters")
        Finally
            objData = Nothing
        End Try
        Return blnFlag
    End Function
End Class
