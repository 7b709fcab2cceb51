' Reverses account corrections and wraps data-layer lookups for the bAccounts business object,
' plus helpers used when accounts are opened or modified. ReverseOldValuesFromHistory turns a
' process number into one or more history table codes. For each code it loads the batch's
' change-history rows through dChangeHistory and passes any non-empty table to that table's own
' reverse routine. The lookup wrappers each create a fresh d* data object, delegate to it and
' rethrow failures through LANVOVEXError with the method name and gModuleName. Several members
' read or write instance state: rsMain, BaseType, ErrorStr, CurrencyCode, BranchCode, AcNo,
' OpeningDate, Supervisor, PPFMaster and IsDailyDepositSchemeAc.
#Region "Imports"
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region


Partial Public Class bAccounts
    Inherits BusinessCommon

#Region "Declaration Part"

#End Region

#Region "Methods / Subroutines"

    ''' <summary>
    ''' Returns the outcome of the last reverse routine that actually ran, not a combined result. An
    ''' empty history table skips its routine and leaves Success as it was. When no table has rows,
    ''' or pProcessNo matches no Case, the result is False.
    ''' </summary>
    Private Function ReverseOldValuesFromHistory(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pProcessNo As Int16) As Boolean
        Dim iTableCode As Int16
        Dim Success As Boolean
        Dim rsHist As DataTable

        Try
            Dim objHist As New dChangeHistory

            ' Some processes restore several tables in a fixed order. For example,
            ' ModifyInterestDetails restores IntRateMaster, then InterestPaymentDetail, then
            ' AccountMaster, and the returned value comes from the AccountMaster step when that
            ' step has rows.
            Select Case pProcessNo
                Case ModifyingEnum.AccountGeneralDetails
                    With objHist
                        'get Accounts record.
                        iTableCode = .GetTableCode("Accounts")
                        ' The history query is narrowed to this batch, branch and account, and to
                        ' the table code just looked up by name. The same call shape repeats in
                        ' every Case below.
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            ' ReverseGeneralDetails writes the old values into the in-memory
                            ' rsMain row. It does not write them to the database itself.
                            Success = ReverseGeneralDetails(rsHist)
                        End If
                    End With

                    With objHist
                        'get Account master record.
                        iTableCode = .GetTableCode("AccountMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            ' The AccountMaster reversal runs after the Accounts one. Its result
                            ' replaces the Accounts result in Success.
                            Success = AccountMaster.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.AccountJointNames
                    'get joint names record.
                    With objHist
                        iTableCode = .GetTableCode("JointNames")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            ' Joint names, nominees, signatories, remarks, power of attorney,
                            ' sureties, TD links and disbursement schedules are each restored by a
                            ' separate business object created on demand, and only when history
                            ' rows exist.
                            Dim objJoint As New bJointNames
                            Success = objJoint.ReverseJointDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.AccountNominees
                    'get nominee record.
                    With objHist
                        iTableCode = .GetTableCode("Nominees")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim objNominee As New bNominees
                            Success = objNominee.ReverseNomineesDetails(rsHist)
                        End If
                    End With

                ' For signatory corrections, the AccountMaster rows are restored before the
                ' Signatories rows.
                Case ModifyingEnum.AccountSignatories
                    'get Account master record.
                    With objHist
                        iTableCode = .GetTableCode("AccountMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = AccountMaster.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                    'get Signatories record.
                    With objHist
                        iTableCode = .GetTableCode("Signatories")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim objSign As New bSignatories
                            Success = objSign.ReverseSignatoriesDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.AccountRemarks
                    'get Remarks record.
                    With objHist
                        iTableCode = .GetTableCode("Remarks")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim obj As New bRemarks
                            Success = obj.ReverseRemarksDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.AccountPowerOfAttornery
                    'get power of attorney record.
                    With objHist
                        iTableCode = .GetTableCode("PowerofAttorney")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim obj As New bPowerOfAttorney
                            Success = obj.ReversePowerOfAttorney(rsHist)
                        End If
                    End With

                Case ModifyingEnum.AccountSureties
                    'get surety account record.
                    With objHist
                        iTableCode = .GetTableCode("SuretyAccount")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim objSuretyAccount As New bSuretyAccount
                            Success = objSuretyAccount.ReverseSuretyDetails(rsHist)
                        End If
                    End With

                    'Link Opcls Change
                Case ModifyingEnum.AccountLinkOpcls
                    'get TDLink record.
                    With objHist
                        iTableCode = .GetTableCode("TDLink")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim objSel As New bTDLink
                            Success = objSel.ReverseTDLinkDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.AccountStatisticalCodes
                    'get Account Codes record.
                    With objHist
                        iTableCode = .GetTableCode("AccountCodes")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            ' Statistical codes are reversed through the StatisticsCodes member
                            ' rather than a newly created object.
                            Success = StatisticsCodes.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                ' Adhoc correction and the three bulk processes change only AccountMaster history,
                ' so they share a single reversal path.
                Case ModifyingEnum.AdhocCorrection, ModifyingEnum.DormantInBulk, ModifyingEnum.RegularInBulk, ModifyingEnum.RemovePermanentLienInBulk
                    'get Account Master record.
                    With objHist
                        iTableCode = .GetTableCode("AccountMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = AccountMaster.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                ' All four interest-rate processes restore IntRateMaster and then AccountMaster.
                ' Only two of them also touch InterestPaymentDetail.
                Case ModifyingEnum.ModifyInterestDetails, ModifyingEnum.ModifyRateInBulk, ModifyingEnum.ModifyRateCode, ModifyingEnum.ModifyOpClsRateCode
                    'get Interest Rate Master record.
                    With objHist
                        iTableCode = .GetTableCode("IntRateMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim objIntRateMaster As New bIntRateMaster
                            Success = objIntRateMaster.ReverseInterestDetails(rsHist)
                        End If
                    End With

                    'get Interest Payment Detail record.
                    If pProcessNo = ModifyingEnum.ModifyInterestDetails Or pProcessNo = ModifyingEnum.ModifyRateInBulk Then
                        With objHist
                            iTableCode = .GetTableCode("InterestPaymentDetail")
                            rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                            'Update the records
                            If rsHist.Rows.Count Then
                                Dim objIntPayDetail As New bInterestPaymentDetail
                                Success = objIntPayDetail.ReverseIntPayDetails(rsHist)
                            End If
                        End With
                    End If

                    'get Account Master record.
                    With objHist
                        iTableCode = .GetTableCode("AccountMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = AccountMaster.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                    'get Loan Details record.
                Case ModifyingEnum.LoanDetails
                    With objHist
                        iTableCode = .GetTableCode("LoanDetails")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = LoanDetails.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.LoanDueDateChange
                    'get Account Master record.
                    With objHist
                        iTableCode = .GetTableCode("AccountMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = AccountMaster.ReverseCorrectionDetails(rsHist)
                        End If
                    End With

                Case ModifyingEnum.DisbursementSchedule
                    With objHist
                        iTableCode = .GetTableCode("DisbursementSchedule")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Dim obj As New bDisbursementSchedule
                            Success = obj.ReverseDisbSchdCorrDetails(rsHist)
                        End If
                    End With
                ' Daily-deposit account modification reuses the general-details path on the
                ' Accounts table, but unlike AccountGeneralDetails it does not follow up with
                ' AccountMaster.
                Case ModifyingEnum.AccountModificationDailyDeposit
                    With objHist
                        iTableCode = .GetTableCode("Accounts")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = ReverseGeneralDetails(rsHist)
                        End If
                    End With
                ' Daily deposit corrections are restored from DepositMaster history through the
                ' DepositMaster member.
                Case ModifyingEnum.DailyDepositCorrection
                    With objHist
                        iTableCode = .GetTableCode("DepositMaster")
                        rsHist = .GetListByBatchId(pBatchNo, pBranchId, pAcno, , iTableCode, "")

                        'Update the records
                        If rsHist.Rows.Count Then
                            Success = DepositMaster.ReverseDailyDepositCorrDetails(rsHist)
                        End If
                    End With

            End Select

        Catch ex As Exception
            ' Any failure, including one raised inside a reverse routine, is rethrown wrapped with
            ' this method's name.
            Throw LANVOVEXError(ex, "ReverseOldValuesFromHistory", gModuleName)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Treats each history row's FieldCode as a column index into rsMain. It copies OldValue into
    ''' that column of rsMain's first row. For example, a row with FieldCode 3 sets
    ''' rsMain.Rows(0).Item(3). A FieldCode outside 0 to Columns.Count-1 matches nothing and is
    ''' ignored. rsMain must already hold at least one row. The result is True unless an exception
    ''' is thrown.
    ''' </summary>
    Private Function ReverseGeneralDetails(ByRef rsHist As DataTable) As Boolean
        Dim i As Int16
        Dim rsTrans As DataRow

        ReverseGeneralDetails = True

        Try
            If rsHist.Rows.Count Then

                ' Rows are applied in table order, so if two history rows carry the same
                ' FieldCode, the later row's OldValue is the one kept.
                For Each rsTrans In rsHist.Rows
                    'now fetch the records
                    For i = 0 To rsMain.Columns.Count - 1
                        With rsHist
                            If rsTrans("FieldCode") = i Then
                                rsMain.Rows(0).Item(i) = rsTrans("OldValue")
                                ' Leaves only the column scan; the outer loop moves on to the next
                                ' history row.
                                Exit For
                            End If
                        End With
                    Next
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseGeneralDetails", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Passes every argument straight to dAccounts. Callers that omit the optional arguments get 0,
    ''' remParam 1 and False.
    ''' </summary>
    Public Function GetListByGLPLAcNature(ByVal pAcNature As GLPLAccountNatureEnum,
                                          Optional ByVal ForRemitanceReport As Int16 = 0,
                                          Optional ByVal remParam As RemittanceParam = 1,
                                          Optional ByVal pIsForPayable As Boolean = False) As DataTable

        Dim dTemp As DataTable
        Dim objaccounts As dAccounts

        Try
            objaccounts = New dAccounts

            dTemp = objaccounts.GetListByGLPLAcNature(pAcNature, ForRemitanceReport, remParam, pIsForPayable)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByGLPLAcNature", gModuleName)
        End Try

        Return dTemp

    End Function

    ''' <summary>
    ''' Thin wrapper. The list and its filtering come entirely from
    ''' dAccounts.GetListByGLAcNatureWithRemmitance.
    ''' </summary>
    Public Function GetListByGLAcNatureWithRemmitance(ByVal pAcNature As GLPLAccountNatureEnum) As DataTable

        Dim dTemp As DataTable
        Dim objaccounts As dAccounts

        Try
            objaccounts = New dAccounts

            dTemp = objaccounts.GetListByGLAcNatureWithRemmitance(pAcNature)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByGLAcNatureWithRemmitance", gModuleName)
        End Try

        Return dTemp

    End Function

    ''' <summary>
    ''' Same as the wrapper above, but delegates to the own-branch variant of the dAccounts query.
    ''' </summary>
    Public Function GetListByGLAcNatureWithRemmitanceForOWNBranch(ByVal pAcNature As GLPLAccountNatureEnum) As DataTable

        Dim dTemp As DataTable
        Dim objaccounts As dAccounts

        Try
            objaccounts = New dAccounts

            dTemp = objaccounts.GetListByGLAcNatureWithRemmitanceForOWNBranch(pAcNature)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByGLAcNatureWithRemmitanceForOWNBranch", gModuleName)
        End Try

        Return dTemp

    End Function

    ''' <summary>
    ''' Computes the account-opening charge for the account and queues it as a pending charge. An
    ''' amount is calculated only when bChargeCalc reports the ByFunction type; otherwise
    ''' FinalChgAmt stays 0 and nothing is queued. outChgAmt is assigned only when a charge is
    ''' queued, so callers keep their prior value otherwise. The function returns True unless an
    ''' exception occurs.
    ''' </summary>
    Private Function GenAccountOpenChgIntoPending(ByVal pBranchId As Integer, ByVal pAcno As Double, ByRef outChgAmt As Decimal) As Boolean

        Dim ErrMsg As String
        Dim sWhere As String
        Dim objChgCalc As bChargeCalc
        Dim oFun As ChgCalFunction
        Dim FinalChgAmt As Decimal
        Dim PlAcno As Double
        Dim objPendingChg As bPendingCharges

        ErrMsg = ""
        sWhere = ""


        GenAccountOpenChgIntoPending = True
        Try


            Dim mWorkingDate As Object
            ' Charges are dated with the branch's working date, which is also used when
            ' calculating the flat amount.
            mWorkingDate = FetchWorkingDate(pBranchId)

            objChgCalc = New bChargeCalc

            ' sWhere and PlAcno are handed to GetFunctionType and later reused for the amount
            ' calculation and the pending record.
            oFun = objChgCalc.GetFunctionType(pAcno, EnumCharges.ChargesEnum.chgAccountOpenCharges, pBranchId, ErrMsg, sWhere, PlAcno)
            If oFun = ChgCalFunction.ByFunction Then
                FinalChgAmt = objChgCalc.TrnChgForFlat(pAcno, pBranchId, sWhere, EnumCharges.ChargesEnum.chgAccountOpenCharges, mWorkingDate, PlAcno)
            End If


            ' Both conditions must hold. A positive amount with no PL account, or a PL account
            ' with a zero amount, queues nothing.
            If PlAcno > 0 And FinalChgAmt > 0 Then
                outChgAmt = FinalChgAmt
                objPendingChg = New bPendingCharges
                With objPendingChg
                    .Acno = pAcno
                    .BranchCode = pBranchId
                    .ChargesDate = mWorkingDate
                    .ChargesNo = EnumCharges.ChargesEnum.chgAccountOpenCharges
                    .Amount = FinalChgAmt
                    .OperatorID = Me.Supervisor
                    ' The whole charge starts as pending, so PendingAmount equals Amount when the
                    ' record is created.
                    .PendingAmount = FinalChgAmt
                    .PLAcNo = PlAcno
                    .Supervisor = Me.Supervisor
                    .InsertUpdateRecord(1)
                End With
            End If

            objChgCalc = Nothing
            objPendingChg = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenAccountOpenChgIntoPending", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Sets IsDailyDepositSchemeAc to True when the account type's scheme nature, trimmed, is "D".
    ''' It never sets the flag back to False, so an earlier True survives. The untyped return is
    ''' Nothing on success; after a runtime error it is the error's description.
    ''' </summary>
    Private Function SetDailyDepositSchemeProperty(ByVal intAcType As Int16)
        On Error GoTo ErrHandle
        Dim objAccountType As dAccountType
        Dim strSchemeNature As String = ""
        objAccountType = New dAccountType()
        SetDailyDepositSchemeProperty = Nothing
        ' If GetSchemeNature returns False, the flag is left untouched.
        If objAccountType.GetSchemeNature(intAcType, strSchemeNature) = True Then
            If Trim(strSchemeNature) = "D" Then
                Me.IsDailyDepositSchemeAc = True
            End If
        End If
        objAccountType = Nothing
        Exit Function
ErrHandle:
        SetDailyDepositSchemeProperty = Err.Description
    End Function

    ''' <summary>
    ''' Rate changes are allowed only for loan, deposit, other and bank accounts. For any other base
    ''' type it returns False and appends Msg0090 plus a "|" separator to ErrorStr. Repeated failed
    ''' checks therefore accumulate messages in ErrorStr rather than replacing them.
    ''' </summary>
    Public Function IsValidForRatechange() As Boolean

        Try
            'Populates the String Property ErrorStr with appropriate Business_Error Message if any error occured.
            If BaseType = BaseTypeEnum.LoanAccounts Or BaseType = BaseTypeEnum.Deposit Or BaseType = BaseTypeEnum.OtherAccount Or BaseType = BaseTypeEnum.BankAccounts Then
                IsValidForRatechange = True
            Else
                IsValidForRatechange = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0090") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForRatechange", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the account type at this branch and currency has a debit interest range. It
    ''' is True when the record is found and either bound is positive; for example, min 0 and max
    ''' 12.5 gives True. A missing record or both bounds at 0 leaves the default False.
    ''' </summary>
    Private Function isDrIntReqd(ByVal pAcType As Int16, ByVal pBranchId As Integer, ByVal pCurrencyCode As String) As Boolean

        Dim objAccTypeBr As bAccountTypeBr

        Try
            objAccTypeBr = New bAccountTypeBr
            With objAccTypeBr
                If .GetRecord(pAcType, pBranchId, pCurrencyCode, True) Then
                    If .MinDebitInterestRate > 0 Or .MaxDebitInterestRate > 0 Then
                        isDrIntReqd = True
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDrIntReqd", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same pattern as isDrIntReqd, but for the against-clearing rate bounds of the
    ''' account type at this branch and currency.
    ''' </summary>
    Private Function isAgstClgReqd(ByVal pAcType As Int16, ByVal pBranchId As Integer, ByVal pCurrencyCode As String) As Boolean

        Dim objAccTypeBr As bAccountTypeBr

        Try
            objAccTypeBr = New bAccountTypeBr
            With objAccTypeBr
                If .GetRecord(pAcType, pBranchId, pCurrencyCode, True) Then
                    If .minAgainstClgRate > 0 Or .maxAgainstClgRate > 0 Then
                        isAgstClgReqd = True
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isAgstClgReqd", gModuleName)
        End Try

    End Function

    ''To Populate all those accounts which are under "Account Status" of "Dormant and Inactive"
    Public Function GetListToResumeAccount(ByVal pBranchId As Integer) As DataTable

        ' The list is fetched with a fixed False second argument; this wrapper exposes no other
        ' variant.
        Dim dtAccount As New DataTable
        Dim dl As dAccounts
        Try
            dl = New dAccounts

            dtAccount = dl.GetListToResumeAccount(pBranchId, False)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToResumeAccount", gModuleName)
        Finally
            ' The reference is released in Finally, so it is cleared on both the success and the
            ' error path.
            dl = Nothing
        End Try

        Return dtAccount
    End Function

    ''' <summary>
    ''' The rates are returned through the five ByRef output parameters, which dAccounts fills. The
    ''' function's own return value is always Nothing, so callers must read the outputs instead.
    ''' </summary>
    Public Function GetCurrentInterestRates(ByVal pRateType As InterestRateTypeEnum, ByVal pBranchId As Integer, ByVal pWorkingDate As Object,
        ByVal pAcno As Double, ByRef pOutCrRate As Double, ByRef pOutDrRate As Double, ByRef pOutAgClgRate As Double,
        ByRef pOutPenRate As Double, ByRef pOutPenRateInt As Double) As Object

        Try
            Dim objAcc As New dAccounts
            With objAcc
                .GetCurrentInterestRates(pRateType, pBranchId, pWorkingDate, pAcno, pOutCrRate, pOutDrRate, pOutAgClgRate, pOutPenRate, pOutPenRateInt)
            End With
            objAcc = Nothing
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentInterestRates", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' The HO account number and name come back through the two ByRef parameters. The return value
    ''' is always Nothing.
    ''' </summary>
    Public Function GetHOAccount(ByVal pBranchCode As Integer,
                                 ByRef lOutHOAccount As Double,
                                 ByRef sOutHOAcName As String) As Object
        Try
            Dim objAcc As New dAccounts
            With objAcc
                .GetHOAccount(pBranchCode, lOutHOAccount, sOutHOAcName)
            End With
            objAcc = Nothing
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOAccount", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Creates PPFMaster on first use, then loads the PPF control record for this account's
    ''' currency. When the control record exists, it fills and saves the PPF master for this branch
    ''' and account and returns the save result. When no control record is found, nothing is saved
    ''' and the function returns False.
    ''' </summary>
    Private Function MakePPFMasterEntry() As Boolean
        Dim ObjBPPFControl As bPPFControl

        Try
            If PPFMaster Is Nothing Then PPFMaster = New bPPFMaster
            ObjBPPFControl = New bPPFControl

            With ObjBPPFControl
                .CurrencyCode = CurrencyCode
                If .GetRecord("") = True Then
                    With PPFMaster
                        .BranchCode = BranchCode
                        .Acno = AcNo
                        ' Maturity is 15 years after OpeningDate and the extended maturity is 20
                        ' years after it. An account opened on day D of year Y matures on day D of
                        ' year Y+15. OpeningDate must be convertible by CDate, or the conversion
                        ' raises an error that is rethrown below.
                        .MaturityDate = DateAdd(DateInterval.Year, 15, CDate(OpeningDate))
                        .ExtdMaturityDate = DateAdd(DateInterval.Year, 20, CDate(OpeningDate))
                        ' The available deposit and installment count start at the control
                        ' record's yearly maximums, since nothing has been deposited yet.
                        .AvailableDeposit = ObjBPPFControl.MaxDepositAmt
                        .AvailableDepositInstallment = ObjBPPFControl.MaxInstYear
                        MakePPFMasterEntry = .InsertUpdateRecord(1)
                    End With
                End If
            End With
            ObjBPPFControl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MakePPFMasterEntry", gModuleName)
        End Try
    End Function

#End Region

End Class
