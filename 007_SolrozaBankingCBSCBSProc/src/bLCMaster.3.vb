' Moves letter-of-credit master data between this object's properties and the DataTable held in
' rsMain, and hands all database work to dLCMaster. GetRecord loads rsMain and fills the
' properties from it. InsertUpdateRecord makes sure rsMain has a row to write, calls FillRs to
' copy the properties into row 0, saves it, and for module id 1 also saves the amendment table.
' FillRs needs rsMain to already hold a row, so it only works after GetRecord or after
' InsertUpdateRecord has appended one. The remaining functions pass lookups straight through to
' dLCMaster.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSProc.basADO
Imports Solroza.Banking.CBS.CBSProc.basGenFunctions
Imports Solroza.Banking.CBS.CBSProc.bLoans.basCBS

Partial Public Class bLCMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Copies properties into the first row of rsMain. Zero numbers, empty strings and values that
    ''' fail IsDate become DBNull, so the column is stored empty. For example, LCNo 0 is written as
    ''' DBNull and LCNo 125 is written as 125. ModuleId decides which group of columns is written,
    ''' and columns outside that group keep whatever the row already held.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain

                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0)("LCNo") = IIf(LCNo = 0, System.DBNull.Value, LCNo)
                .Rows(0)("LCDate") = IIf(IsDate(LCDate) = False, System.DBNull.Value, LCDate)
                ' Status is first set to 0. For LC, LG and Custom it is overwritten further down,
                ' and there a zero Status becomes DBNull instead.
                .Rows(0)("Status") = 0

                ' LC, LG and Custom share the main column set. Only LC and Custom also write the
                ' limit columns, so an LG row keeps its existing limit values.
                If ModuleId = EnumClass.LC_Module_Type.LC Or ModuleId = EnumClass.LC_Module_Type.LG Or ModuleId = LC_Module_Type.Custom Then
                    If ModuleId = LC_Module_Type.LC Or ModuleId = LC_Module_Type.Custom Then
                        .Rows(0)("LimitType") = IIf(LimitType = 0, System.DBNull.Value, LimitType)
                        .Rows(0)("FreezAuto") = IIf(FreezAuto = 0, System.DBNull.Value, FreezAuto)
                        .Rows(0)("LimitAc") = IIf(LimitAc = 0, System.DBNull.Value, LimitAc)
                        'The limit no. is held in the loan master, not in the LC master
                        .Rows(0)("LIMITNO") = IIf(LIMITNO = 0, System.DBNull.Value, LIMITNO)
                        'The available limit is held in the loan master, not in the LC master
                        .Rows(0)("AVAILABLELIMIT") = IIf(AVAILABLELIMIT = 0, System.DBNull.Value, AVAILABLELIMIT)
                    End If
                    .Rows(0)("AcNo") = IIf(AcNo = 0, System.DBNull.Value, AcNo)
                    .Rows(0)("ReferenceNo") = IIf(ReferenceNo = "", System.DBNull.Value, ReferenceNo)
                    ' TenorType, LcStatus and the shipment flags are stored as they are, with no
                    ' zero-to-null mapping, so zero is saved as a real value.
                    .Rows(0)("TenorType") = TenorType
                    .Rows(0)("TenorDays") = IIf(TenorDays = 0, System.DBNull.Value, TenorDays)
                    .Rows(0)("UsanceFrom") = IIf(UsanceFrom = "", System.DBNull.Value, UsanceFrom)
                    .Rows(0)("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                    .Rows(0)("Tolerance") = IIf(Tolerance = 0, System.DBNull.Value, Tolerance)
                    .Rows(0)("LastShipmentDate") = IIf(IsDate(LastShipmentDate) = False, System.DBNull.Value, LastShipmentDate)
                    .Rows(0)("LCExpiryDate") = IIf(IsDate(LCExpiryDate) = False, System.DBNull.Value, LCExpiryDate)
                    .Rows(0)("PlaceofExpiry") = IIf(PlaceofExpiry = "", System.DBNull.Value, PlaceofExpiry)
                    .Rows(0)("LcStatus") = LcStatus
                    .Rows(0)("CommitmentCharge") = IIf(CommitmentCharge = 0, System.DBNull.Value, CommitmentCharge)
                    .Rows(0)("MarginPer") = IIf(MarginPer = 0, System.DBNull.Value, MarginPer)
                    .Rows(0)("OtherCharges") = IIf(OtherCharges = 0, System.DBNull.Value, OtherCharges)
                    .Rows(0)("CommissionPer") = IIf(CommissionPer = 0, System.DBNull.Value, CommissionPer)
                    .Rows(0)("ServiceTax") = IIf(ServiceTax = 0, System.DBNull.Value, ServiceTax)
                    .Rows(0)("InsuranceCompany") = IIf(InsuranceCompany = "", System.DBNull.Value, InsuranceCompany)
                    .Rows(0)("PolicyNo") = IIf(PolicyNo = "", System.DBNull.Value, PolicyNo)
                    .Rows(0)("InsuranceAmount") = IIf(InsuranceAmount = 0, System.DBNull.Value, InsuranceAmount)
                    .Rows(0)("InsuranceExpDate") = IIf(IsDate(InsuranceExpDate) = False, System.DBNull.Value, InsuranceExpDate)
                    .Rows(0)("LcTerms") = IIf(LcTerms = "", System.DBNull.Value, LcTerms)
                    .Rows(0)("BeneficiaryName") = IIf(BeneficiaryName = "", System.DBNull.Value, BeneficiaryName)
                    .Rows(0)("BeneficiaryAddress") = IIf(BeneficiaryAddress = "", System.DBNull.Value, BeneficiaryAddress)
                    .Rows(0)("CommodityName") = IIf(CommodityName = "", System.DBNull.Value, CommodityName)
                    .Rows(0)("PartShipment") = PartShipment
                    .Rows(0)("TranShipment") = TranShipment
                    .Rows(0)("DockShipment") = DockShipment
                    .Rows(0)("TransportMode") = IIf(TransportMode = "", System.DBNull.Value, TransportMode)
                    .Rows(0)("ShipmentFrom") = IIf(IsDate(ShipmentFrom) = False, System.DBNull.Value, ShipmentFrom)
                    .Rows(0)("ShipmentTo") = IIf(IsDate(ShipmentTo) = False, System.DBNull.Value, ShipmentTo)
                    .Rows(0)("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
                    .Rows(0)("GoodDescription") = IIf(GoodDescription = "", System.DBNull.Value, GoodDescription)
                    .Rows(0)("DocumentRequired") = IIf(DocumentRequired = "", System.DBNull.Value, DocumentRequired)
                    .Rows(0)("AdditionalCondition") = IIf(AdditionalCondition = "", System.DBNull.Value, AdditionalCondition)
                    .Rows(0)("InstructionToBank") = IIf(InstructionToBank = "", System.DBNull.Value, InstructionToBank)
                    .Rows(0)("ChargesDetailsInstruction") = IIf(ChargesDetailsInstruction = "", System.DBNull.Value, ChargesDetailsInstruction)
                    .Rows(0)("SenderToReceiverInformation") = IIf(SenderToReceiverInformation = "", System.DBNull.Value, SenderToReceiverInformation)
                    .Rows(0)("RemAmount") = IIf(RemAmount = 0, System.DBNull.Value, RemAmount)
                    .Rows(0)("ModuleId") = ModuleId
                    .Rows(0)("Operator") = IIf(Entry_Operator = 0, System.DBNull.Value, Entry_Operator)
                    .Rows(0)("EntryDate") = IIf(IsDate(EntryDate) = False, System.DBNull.Value, EntryDate)
                    .Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
                    .Rows(0)("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
                    .Rows(0)("ApplicableRules") = IIf(ApplicableRules = "", System.DBNull.Value, ApplicableRules)
                    .Rows(0)("ApplName") = IIf(ApplName = "", System.DBNull.Value, ApplName)
                    .Rows(0)("ApplAddress") = IIf(ApplAddress = "", System.DBNull.Value, ApplAddress)
                    .Rows(0)("ApplBank") = IIf(ApplBank = "", System.DBNull.Value, ApplBank)
                    .Rows(0)("ReimbursingBank") = IIf(ReimbursingBank = "", System.DBNull.Value, ReimbursingBank)
                    .Rows(0)("AvailableBy") = IIf(AvailableBy = "", System.DBNull.Value, AvailableBy)
                    .Rows(0)("ConfirmationInstruction") = IIf(ConfirmationInstruction = "", System.DBNull.Value, ConfirmationInstruction)

                    ' When the field holds Nothing, the column is left untouched.
                    If (Not IsNothing(mvarCommChargesNo)) Then
                        .Rows(0)("CommChargesNo") = IIf(mvarCommChargesNo = 0, System.DBNull.Value, mvarCommChargesNo)
                    End If
                    ' A blank or whitespace-only code is stored as DBNull; any other code is
                    ' trimmed first, so " C01 " is stored as "C01".
                    If (Not IsNothing(mvarCommChargeCode)) Then
                        .Rows(0)("CommChargeCode") = IIf((Not IsNothing(mvarCommChargeCode)) AndAlso mvarCommChargeCode.Trim() <> String.Empty, mvarCommChargeCode.Trim(), DBNull.Value)
                    End If

                    ' DepositNo and FDAcno are written unconverted, so zero is stored as zero
                    ' rather than null.
                    .Rows(0)("DepositNo") = DepositNo
                    .Rows(0)("FDAcno") = FDAcno

                    ' The bill-of-lading dates and the document received date go through
                    ' GetDateForDB rather than the IsDate test used for the other dates.
                    .Rows(0)("BillLandingDate") = GetDateForDB(BillLandingDate)
                    .Rows(0)("BillLandingPeriod") = IIf(BillLandingPeriod = 0, System.DBNull.Value, BillLandingPeriod)
                    .Rows(0)("BillLandingDueDate") = GetDateForDB(BillLandingDueDate)
                    .Rows(0)("DocumentRecDate") = GetDateForDB(DocumentRecDate)

                End If
                ' The amendment, cancellation and retirement blocks each match a single ModuleId
                ' value. Each one writes only its own columns on top of the row as it was loaded.
                If ModuleId = EnumClass.LC_Module_Type.AmdBook Then 'Document Amendment Entry
                    .Rows(0)("DiffAmount") = IIf(DiffAmount = 0, System.DBNull.Value, DiffAmount)
                    .Rows(0)("AmdDate") = IIf(IsDate(AmdDate) = False, System.DBNull.Value, AmdDate)
                    .Rows(0)("AmdCharges") = IIf(AmdCharges = 0, System.DBNull.Value, AmdCharges)
                    .Rows(0)("AmdOperator") = IIf(AmdOperator = 0, System.DBNull.Value, AmdOperator)
                    .Rows(0)("AmdEntryDate") = IIf(IsDate(AmdEntryDate) = False, System.DBNull.Value, AmdEntryDate)
                    .Rows(0)("AmdRemarks") = IIf(AmdRemarks = "", System.DBNull.Value, AmdRemarks)
                End If
                If ModuleId = EnumClass.LC_Module_Type.CanBook Then 'Cancellation
                    .Rows(0)("CanDate") = IIf(IsDate(CanDate) = False, System.DBNull.Value, CanDate)
                    .Rows(0)("CanCharges") = IIf(CanCharges = 0, System.DBNull.Value, CanCharges)
                    .Rows(0)("CanOperator") = IIf(CanOperator = 0, System.DBNull.Value, CanOperator)
                    .Rows(0)("CanEntryDate") = IIf(IsDate(CanEntryDate) = False, System.DBNull.Value, CanEntryDate)
                    .Rows(0)("CanRemarks") = IIf(CanRemarks = "", System.DBNull.Value, CanRemarks)
                End If

                If ModuleId = EnumClass.LC_Module_Type.RetBook Then
                    .Rows(0)("RetireDate") = IIf(IsDate(RetireDate) = False, System.DBNull.Value, RetireDate)
                    .Rows(0)("RetireOperator") = IIf(RetireOperator = 0, System.DBNull.Value, RetireOperator)
                    .Rows(0)("RetireEntryNode") = IIf(RetireEntryNode = 0, System.DBNull.Value, RetireEntryNode)
                    .Rows(0)("RetireEntryDate") = IIf(IsDate(RetireEntryDate) = False, System.DBNull.Value, RetireEntryDate)
                    .Rows(0)("RetireRemarks") = IIf(RetireRemarks = "", System.DBNull.Value, RetireRemarks)
                End If

            End With

        Catch ex As Exception
            ' Any error is wrapped with the method name and gModuleName by LANVOVEXError and
            ' rethrown.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the rows for pLcNo and pModuleId. When at least one row comes back, it
    ''' fills the properties for that module and returns True. With no rows it returns the default
    ''' False, and rsMain is left with no row. bOnlyAuthorisedRecord is not read here.
    ''' </summary>
    Public Function GetRecord(ByVal pLcNo As Double, ByVal pModuleId As EnumClass.LC_Module_Type, Optional ByVal bOnlyAuthorisedRecord As Boolean = False) As Boolean
        Try
            Dim lDLcMaster As dLCMaster
            lDLcMaster = New dLCMaster
            rsMain = lDLcMaster.GetRecord(pLcNo, pModuleId)
            If rsMain.Rows.Count <> 0 Then
                FillProperties(pModuleId)
                GetRecord = True
                Exit Function
            End If
            lDLcMaster = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between reusing the loaded row and appending a new one, then fills that row from the
    ''' properties and saves it through dLCMaster. Returns the result of the last save that runs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim lDataRow As DataRow
            Dim lDLCMaster As dLCMaster
            Dim dt As DataTable

            lDLCMaster = New dLCMaster

            If UpdateMode = DataUpdateEnum.Update Then

                ' For RetBook, the existence check queries the Custom module; every other module
                ' checks itself. When a record is found, rsMain is not reloaded here, so the
                ' update writes into the row already held from an earlier GetRecord.
                dt = lDLCMaster.GetRecord(LCNo, IIf(ModuleId = LC_Module_Type.RetBook, LC_Module_Type.Custom, ModuleId))
                If dt.Rows.Count = 0 Then
                    ' No existing record: load the table for ModuleId, append a blank row, and
                    ' treat the save as an insert. mvarMode changes, but the ByRef UpdateMode is
                    ' left as it was.
                    rsMain = lDLCMaster.GetRecord(LCNo, ModuleId)
                    lDataRow = rsMain.NewRow
                    rsMain.Rows.Add(lDataRow)
                    ' A new number is taken from GexMaxLCNo only when none was set. A nonzero LCNo
                    ' supplied by the caller is kept.
                    If Me.LCNo = 0 Then
                        LCNo = lDLCMaster.GexMaxLCNo()
                    End If
                    Me.mvarMode = DataUpdateEnum.Insert
                End If
            Else

                ' Insert mode always appends a fresh row to the loaded table. If that table
                ' already had rows, Rows(0) is still the one FillRs writes.
                rsMain = lDLCMaster.GetRecord(LCNo, ModuleId)
                lDataRow = rsMain.NewRow
                rsMain.Rows.Add(lDataRow)
                If Me.LCNo = 0 Then
                    LCNo = lDLCMaster.GexMaxLCNo()
                End If
            End If

            ' The fill must run after rsMain has been set up above, because FillRs writes into
            ' Rows(0).
            FillRs()
            InsertUpdateRecord = lDLCMaster.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                ' Module id 1 is compared as a literal. The amendment table is saved only after
                ' the main save succeeds and only when it has rows, and the method then returns
                ' the result of this second save.
                If ModuleId = 1 AndAlso Not dtAmdmentTable Is Nothing Then
                    If dtAmdmentTable.Rows.Count > 0 Then
                        InsertUpdateRecord = lDLCMaster.InsertUpdateRecord(dtAmdmentTable)
                    End If
                End If
            End If
            ' The dLCMaster instance is released only when no exception occurs; on error the Catch
            ' rethrows first.
            lDLCMaster = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Clears ErrorStr and always returns True; the Try block runs no checks.
    ''' </summary>
    Public Function IsValid() As Boolean
        ErrorStr = ""
        IsValid = True
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to dLCMaster, which fills the ByRef outputs (alpha code, name,
    ''' currency and clear balance) for pAcno. depositNo defaults to 0 when the caller omits it.
    ''' </summary>
    Public Function GetAcAlpha_Name_Currency_WithBalance(ByVal pAcno As Double, ByRef poutAcAlpha As String, ByRef poutName As String, ByRef poutCurrency As String, ByRef pClearBalance As Double, Optional ByVal depositNo As Integer = 0) As Boolean
        Try
            Dim lLCmaster As New dLCMaster
            GetAcAlpha_Name_Currency_WithBalance = lLCmaster.GetAcAlpha_Name_Currency_WithBalance(pAcno, poutAcAlpha, poutName, poutCurrency, pClearBalance, depositNo)
            lLCmaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcAlpha_Name_Currency_WithBalance", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the amendment number that dLCMaster reports for pAcno, with errors wrapped and
    ''' rethrown like the other methods.
    ''' </summary>
    Public Function GetAmendNo(ByVal pAcno As Double) As Double
        Try
            Dim lLCmaster As New dLCMaster

            GetAmendNo = lLCmaster.GetAmendNo(pAcno)
            lLCmaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAmendNo", gModuleName)
        End Try
    End Function
End Class
