Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports Solroza.Banking.CBS.ResourceManager
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

    'local variable(s) to hold property value(s)

    'Another thing(s) to hold

    'Nominees Povince
    'and lister
    'loan reference and lister

    'Signatories province

    'Surety Accounts Information

    ''' <summary>
    ''' Saves the first screen. Add mode inserts the account row. Any other mode updates the
    ''' master record, the statistics codes and the account row. Returns True on any normal
    ''' exit, even if an individual save returned False; only an exception reports failure.
    ''' </summary>
    Function SaveGeneralDetails(ByVal iMode As AcAddEditEnum, Optional ByVal blnByMobile As Boolean = False, Optional ByVal mIsForResume As Boolean = False) As Boolean

        'save the A/c type and the customer no.

        Dim wbaseType As Short
        ' the property bat ships the add mode when inserting the first screen
        'The corresponding Get property at the time of subsequent updates will
        'ship the edit MODE down to this procedure for updating the other table(s)
        Const gstrFunctionName As String = "SaveGeneralDetails"

        Try
            'class level variable to store which process is being currently processed

            intProcessToSave = AccountOpeningProcessEnum.GeneralDetails
            ' Cleared first so a previous call cannot leave correction mode switched on.
            blnRecordChanges = False

            Dim bIsEdit As Boolean = False
            ' Add mode computes the base type from the account type and currency. In the other
            ' branch wbaseType is never assigned and stays 0.
            If iMode = AcAddEditEnum.Add Then
                wbaseType = gBaseTypeByAcType(mvarAcType, mvarCurrencyCode)
                AddEdit = AcAddEditEnum.Add
                'Both Joint and Intro check should not present

                'Don't let the Add mode
                'For this stage and subsequent stages

                If wbaseType <> 11 Then
                    ' A joint account sets bIsEdit. That suppresses the second screen advance
                    ' for the general-details stage further down.
                    If AccountMaster.Joint = 1 Then
                        bIsEdit = True
                    Else
                        ' A joint stage already marked 2 is kept; only an unmarked one is set
                        ' to 1.
                        If mvarJointProcess <> 2 Then
                            mvarJointProcess = 1
                        End If
                        bIsEdit = False
                    End If
                Else
                    If AccountMaster.Joint = 1 Then
                        bIsEdit = True
                    Else
                        ' For base type 11 the joint stage is forced to 1 even if it was 2.
                        mvarJointProcess = 1
                    End If
                End If
                ' The only insert of the account row. Every later stage updates this row with
                ' UpdateRec.
                SaveGeneralDetails = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                If blnByMobile Then
                    Dim objdAccounts As New Solroza.Banking.CBS.CBSData.dAccounts
                    ' Mobile-app tracking is recorded only for Add mode and only after the
                    ' insert call.
                    objdAccounts.AddToAcOpenFromMobileApp(Me.AcNo)
                End If
            Else

                If objHist Is Nothing Then
                    objHist = New bChangeHistory
                End If
                'If this is a Add case but record is to be updated then set to Edit mode
                'Only for the first screen
                If mvarProcessOver = 0 Then
                    mvarGeneralDetProccess = 1
                    'Both Joint and Intro check should not present
                    If GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.Hospitals OrElse GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.HOUSING_FINANCE_COMPANY OrElse GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.RD_MUTUAL_BENEFIT_FUND OrElse GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.MELRETEC_STATE_COOPERATIVE_BANK_LTD Then
                        ' wbaseType is still 0 on this path, so the first branch always runs
                        ' here.
                        If wbaseType <> 11 Then
                            If AccountMaster.Joint = 1 Then
                                bIsEdit = True
                            Else
                                If mvarJointProcess <> 2 Then
                                    mvarJointProcess = 1
                                End If
                                bIsEdit = False
                            End If
                        Else
                            If AccountMaster.Joint = 1 Then
                                bIsEdit = True
                            Else
                                mvarJointProcess = 1
                            End If
                        End If
                    End If

                Else
                    ' Workflow over: the save becomes a correction. The master record and
                    ' statistics codes get the correction operator, the batch ID and Modify
                    ' mode before they are updated below.
                    AddEdit = AcAddEditEnum.Modify
                    blnRecordChanges = True
                    'And set the correction id & correction oper id
                    If mvarBaseType <> 11 And mvarBaseType <> 6 Then
                        iBatchID = GetCorrectionBatchID
                        AccountMaster.lngUserID = LastCorrectionOpr
                        AccountMaster.ProcessModified = AccountOpeningProcessEnum.GeneralDetails
                        AccountMaster.AddEdit = AcAddEditEnum.Modify
                        iBatchID = GetCorrectionBatchID
                        AccountMaster.iCorrectionBatchID = iBatchID
                        If AccountMaster.Joint = 1 Then
                            JointProcess = 1
                        End If
                        StatisticsCodes.lngUserID = LastCorrectionOpr
                        StatisticsCodes.AddEdit = AcAddEditEnum.Modify
                        StatisticsCodes.iBatchID = iBatchID
                    End If
                End If
                If mvarBaseType <> 11 And mvarBaseType <> 6 Then
                    ' The same change-history object is passed to each sub-record, so their
                    ' changes are logged together.
                    AccountMaster.objHist = objHist
                    SaveGeneralDetails = AccountMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    If AccountMaster.bDataChanged = True Then
                        bDataChanged = True
                    End If
                    StatisticsCodes.objHist = objHist
                    SaveGeneralDetails = StatisticsCodes.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    If StatisticsCodes.bDataChanged = True Then
                        bDataChanged = True
                    End If
                End If

                SaveGeneralDetails = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            End If

            ' Add mode always qualifies for screen advancing. Modify mode qualifies only
            ' through the condition below.
            Dim bitReopen As Boolean = (iMode = AcAddEditEnum.Add)

            Dim lExecutionFlow As Integer
            If GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.Hospitals OrElse GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.HOUSING_FINANCE_COMPANY OrElse GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.RD_MUTUAL_BENEFIT_FUND OrElse GetBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.MELRETEC_STATE_COOPERATIVE_BANK_LTD Then
                lExecutionFlow = 1
            Else
                lExecutionFlow = 0
            End If

            ' In VB, And binds tighter than Or, so this reads as Add, or (Modify and bank
            ' nature flag and resume). With Option Strict Off the middle part is evaluated
            ' bitwise: True (-1) And 1 And True (-1) gives 1, which is non-zero. Either way,
            ' the save must have succeeded and ProcessOver must still be 0.
            If (bitReopen Or (iMode = AcAddEditEnum.Modify) And lExecutionFlow And mIsForResume) AndAlso (SaveGeneralDetails = True And ProcessOver = 0) Then
                LastProcess = 1
                'In case the general process is over and if some body has
                'tried to make the ure of Add mode then the next process should get
                'over written to a different one
                CurrentProcess = NextScreenToProcess
                ' NextScreenToProcess must be copied into CurrentProcess before this call. As
                ' the comments in the later stages say, the call stores the following screen
                ' back into NextScreenToProcess.
                GetNextScreenToProcess()
                Dim lCustomerBaseType As Integer
                lCustomerBaseType = GetCustomerBaseType(mvarCustomerNumber)
                ' Only individual, staff and minor customers go on to the extra screen
                ' advances. Every other customer type jumps straight to the end and still
                ' returns True.
                Select Case lCustomerBaseType
                    Case CustomerTypesEnum.Individual, CustomerTypesEnum.StaffAccount, CustomerTypesEnum.Minor
                        'OK pass thru this loop
                    Case Else
                        'not eligible for A.O.S.
                        GoTo NotEligibleForAOS
                End Select
                ' Base type 12 gets only the single advance above. Other types advance a
                ' second time unless bIsEdit is set.
                If mvarBaseType <> 12 Then
                    If bIsEdit = False Then
                        LastProcess = 1         'General Details
                        CurrentProcess = NextScreenToProcess
                        GetNextScreenToProcess()
                    End If
                End If
                ' Base types 2, 3 and 4 mark the signatories stage as 2 and move past the
                ' signatures screen.
                If mvarBaseType = 3 Or mvarBaseType = 4 Or mvarBaseType = 2 Then
                    mvarSignatoriesProcess = 2
                    If bIsEdit = False Then
                        If CurrentProcess = AccountOpeningProcessEnum.Signatures Then
                            LastProcess = 1         'General Details
                            CurrentProcess = NextScreenToProcess
                            GetNextScreenToProcess()
                        ElseIf NextScreenToProcess = AccountOpeningProcessEnum.Signatures Then
                            ' lExecutionFlow is reused here to hold CurrentProcess. Only
                            ' NextScreenToProcess moves past signatures, and the current
                            ' screen is restored afterwards.
                            lExecutionFlow = CurrentProcess
                            CurrentProcess = NextScreenToProcess
                            GetNextScreenToProcess()
                            CurrentProcess = lExecutionFlow
                        End If
                    End If
                End If
            End If
' Jump target for customer types that are not eligible. The remaining screen advancing is skipped.
NotEligibleForAOS:
            SaveGeneralDetails = True
            Return SaveGeneralDetails
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Saves the joint-holder collection for the account, then updates the account row. On
    ''' failure it returns False and advances no screen.
    ''' </summary>
    Function SaveJointNames(ByVal iMode As AcAddEditEnum) As Boolean

        Const gstrFunctionName As String = "SaveJointNames"

        Try
            'class level variable to store which process is being currently processed
            intProcessToSave = AccountOpeningProcessEnum.JointNames
            'Assign the account number
            JointNames.dblAcNo = AcNo
            'General Details process was set to 1 This time beCause
            'Joint question was asked in this screen only But in case of modifiCation process
            If iMode = AcAddEditEnum.Add Then
                ' In Add mode the joint stage is marked 1 here, because the joint question was
                ' answered on the first screen.
                JointProcess = 1
            End If
            'if process is over then asign the record changed & AddEdit value
            If ProcessOver = 1 Then
                AddEdit = AcAddEditEnum.Modify
                JointNames.RecordChanges = True
            End If
            'if this is the case of correction then pass the oper id else
            'this value is assigned in accounts class property letstage
            If iMode = AcAddEditEnum.Modify Then
                JointNames.lngUserID = LastCorrectionOpr
            End If

            SaveJointNames = JointNames.Save(iMode)
            If SaveJointNames = True Then
                SaveJointNames = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                ' Entries are appended with a "|" separator, so errors from several stages
                ' build up in ErrorStr.
                ErrorStr = ErrorStr & JointNames.strError & "|"
                Exit Function
            End If

            ' Only while the workflow is still running. A correction after it is over leaves
            ' the screen order untouched.
            If SaveJointNames = True And ProcessOver = 0 Then
                'when this is the first process which is getting cleared
                'then assign the value of next screen to process to current process which was earlier
                'stored in class variable by getnextscreentoprocess
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()

                Select Case GetCustomerBaseType(CustomerNumber)
                    Case CustomerTypesEnum.Individual, CustomerTypesEnum.StaffAccount, CustomerTypesEnum.Minor
                        'OK pass thru this loop
                    Case Else
                        'not eligible for A.O.S.
                        GoTo NotEligibleForAOS
                End Select

                ' Base types 3 and 4 also mark signatories as 2 and advance one more screen.
                ' LastProcess is set to 2 so the joint stage is recorded as the last one done.
                If BaseType = 3 Or BaseType = 4 Then
                    'welld this is a foolish fix but dont understand how the following change in
                    'GetnextscreenToprocess for general details.. signatories stage to General
                    'Details ..joint names stage is so amazing that..it returns the value to MSFLEX
                    'next screen to process as 4 for signatories (which is not a correct value as
                    'signatories ahs been already prcessed for the account..

                    mvarSignatoriesProcess = 2
                    LastProcess = 2
                    CurrentProcess = NextScreenToProcess
                    GetNextScreenToProcess()
                End If
            End If
NotEligibleForAOS:
            Return SaveJointNames
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the nominee collection, then updates the account row. Unlike the joint stage, a
    ''' failure does not exit early, but screen advancing is still gated on success.
    ''' </summary>
    Function SaveNominees(ByVal iMode As AcAddEditEnum) As Boolean
        ' PopulateNominees is called on loading the form and gets the records for
        ' display in the lister.

        Const gstrFunctionName As String = "SaveNominees"

        Try

            intProcessToSave = AccountOpeningProcessEnum.Nominee
            'Assign the account number
            Nominees.dblAcNo = AcNo

            If iMode = AcAddEditEnum.Add Then NomineesProcess = 1
            If ProcessOver = 1 Then
                AddEdit = AcAddEditEnum.Modify
                Nominees.RecordChanges = True
            End If

            'if this is the case of correction then pass the oper id else this value is assigned in accounts class property LastStage

            If iMode = AcAddEditEnum.Modify Then
                Nominees.lngUserID = LastCorrectionOpr
            End If
            SaveNominees = Nominees.Save(iMode)
            If SaveNominees = True Then
                'Update until process is not over
                SaveNominees = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                ' Appended without a "|" separator, unlike the joint-holder errors.
                ErrorStr = ErrorStr & Nominees.strError
            End If

            'when this is the first process which is getting passed
            'then assign the value of next screen to process to current process which was earlier stored in class variable by getnextscreentoprocess
            If (SaveNominees = True) And ProcessOver = 0 Then

                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()

            End If

            Return SaveNominees
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ' Like SaveNominees: the rates set on InterestRates are saved for this account from
    ' pStartingDate; with pUpdateAccount the account record is saved as well. pHistory is passed as
    ' Nothing by every caller and is not used.
    Function SaveInterestDetails(ByVal iMode As AcAddEditEnum, ByVal pRateType As Short, ByVal pHistory As Object, ByVal pStartingDate As Object, ByVal pWorkingDate As Object, Optional ByVal pUpdateAccount As Boolean = True) As Boolean
        Try
            With InterestRates
                .Acno = AcNo
                .BranchCode = BranchCode
                .RateType = pRateType
                .StartingDate = pStartingDate
                .WorkingDate = pWorkingDate
                .Operator_Renamed = LastCorrectionOpr
                SaveInterestDetails = .InsertUpdateRecord(IIf(iMode = AcAddEditEnum.Add, DataUpdateEnum.Insert, DataUpdateEnum.Update))
            End With
            If SaveInterestDetails And pUpdateAccount Then
                SaveInterestDetails = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
            Return SaveInterestDetails
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, "SaveInterestDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the signatory collection, and the signatory memo on the master record, under one
    ''' correction batch ID.
    ''' </summary>
    Function SaveSignatories(ByVal iMode As AcAddEditEnum, Optional ByVal mIsDelExisting As Boolean = False) As Boolean
        Const gstrFunctionName As String = "SaveSignatories"
        Dim lngBatchID As Integer

        Try
            ' Read once, so the master record and the signatories share the same batch ID.
            lngBatchID = GetCorrectionBatchID
            intProcessToSave = AccountOpeningProcessEnum.Signatures
            'Assign the account number to the class object
            Signatories.dblAcNo = AcNo
            'General Details process was set to 1 This time beCause
            'Joint question was asked in this screen only But in case of modifiCation process
            If iMode = AcAddEditEnum.Add Then SignatoriesProcess = 1

            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If

            'Process in case signatories part is already over and record is being updated
            If ProcessOver = 1 Then
                'Set the addedit and process over property in case of correction or updation
                AddEdit = AcAddEditEnum.Modify
                ' Base type 6 never touches the master record in this stage.
                If Me.BaseType <> 6 Then
                    AccountMaster.AddEdit = AcAddEditEnum.Modify
                    AccountMaster.lngUserID = LastCorrectionOpr
                    AccountMaster.iCorrectionBatchID = lngBatchID
                    AccountMaster.ProcessModified = AccountOpeningProcessEnum.Signatures
                    AccountMaster.objHist = objHist
                End If
            End If
            'Update signatory memo to Memorandum table
            If Me.BaseType <> 6 Then
                ' In Add mode the master record is updated only when a memo was entered. In
                ' Modify mode it is always updated. Either result is then replaced by the
                ' collection save below.
                If Not AccountMaster.SignatoriesMemo = "" And iMode = AcAddEditEnum.Add Then
                    SaveSignatories = AccountMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
                If iMode = AcAddEditEnum.Modify Then
                    SaveSignatories = AccountMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
            End If

            'set the record changes and oper id value from here because the oper id
            'has to be changed in the process which is being modified and not in
            'general details or joint names because the oper id of the last
            'process is shown on the screen and returned by dacinfo
            If ProcessOver = 1 Then
                Signatories.lngUserID = LastCorrectionOpr
                Signatories.RecordChanges = True
            End If

            ' Set in every mode, not only for corrections.
            Signatories.pBatchID = lngBatchID

            If iMode = AcAddEditEnum.Modify Then
                Signatories.lngUserID = LastCorrectionOpr
                Signatories.objHist = objHist
            End If

            'Collection save function is called which itself calls the insert function
            SaveSignatories = Signatories.Save(iMode, mIsDelExisting)
            If SaveSignatories = True Then
                SaveSignatories = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                ErrorStr = ErrorStr & Signatories.strError
            End If

            'When this is the first process which is getting passed
            'then assign the value of next screen to process to current process
            'which was earlier stored in class variable by getnextscreentoprocess
            If SaveSignatories = True And ProcessOver = 0 Then
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()
            End If
            'Early in case the general process is over and if some body has
            'tried to make the ure of Add mode then the next process should get
            'over written to a different one

            'now again in case signatories process is over and
            'some body wants to make ure the add mode then the
            'next processes are still controlled
            Return SaveSignatories
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the power-of-attorney collection, then updates the account row. While the workflow
    ''' is running it advances one screen, or two in the case below.
    ''' </summary>
    Function SavePowerofAttorney(ByVal iMode As AcAddEditEnum, Optional ByVal mIsDelExisting As Boolean = False) As Boolean
        Const gstrFunctionName As String = "SavePowerofAttorney"

        Try
            intProcessToSave = AccountOpeningProcessEnum.PowerOfAttorney
            'Assign the account number to the class object
            PowerOfAttorney.dblAcNo = AcNo
            'General Details process was set to 1 This time beCause
            'Joint question was asked in this screen only But in case of modifiCation process
            If iMode = AcAddEditEnum.Add Then PowerofAttProcess = 1

            'Process in case PowerOfAttorney part is already over and record is being updated
            If ProcessOver = 1 Then
                'Set the addedit and process over property in case of correction or updation
                AddEdit = AcAddEditEnum.Modify
                PowerOfAttorney.RecordChanges = True
            End If

            'set the record changes and oper id value from here because the oper id
            'has to be changed in the process which is being modified and not in
            'general details or joint names because the oper id of the last
            'process is shown on the screen and returned by dacinfo
            If iMode = AcAddEditEnum.Modify Then

                PowerOfAttorney.lngUserID = LastCorrectionOpr

            End If
            'Collection save function is called which itself calls the insert function
            SavePowerofAttorney = PowerOfAttorney.Save(iMode, mIsDelExisting)
            If SavePowerofAttorney = True Then
                SavePowerofAttorney = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                ErrorStr = ErrorStr & PowerOfAttorney.strError
            End If

            'When this is the first process which is getting passed
            'then assign the value of next screen to process to current process
            'which was earlier stored in class variable by getnextscreentoprocess
            If (SavePowerofAttorney = True) And ProcessOver = 0 Then
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()
                ' For base types 2 and 3, if the next screen is 15 and the debit-interest
                ' stage is already 2, that screen is skipped too.
                If (BaseType = 2 Or BaseType = 3) AndAlso (NextScreenToProcess = 15 And DrIntProcess = 2) Then
                    CurrentProcess = NextScreenToProcess
                    GetNextScreenToProcess()
                End If
            End If

            'Early in case the general process is over and if some body has
            'tried to make the ure of Add mode then the next process should get
            'over written to a different one

            'now again in case signatories process is over and
            'some body wants to make ure the add mode then the
            'next processes are still controlled

            Return SavePowerofAttorney
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the statistics codes. Add mode inserts both the codes and the account row. Modify
    ''' mode updates the codes and then updates the account row only when something changed or
    ''' the workflow is still running.
    ''' </summary>
    Function SaveStatCodes(ByVal iMode As AcAddEditEnum) As Boolean

        Const gstrFunctionName As String = "SaveStatCodes"
        Dim blnDataChanged As Boolean

        Try

            intProcessToSave = AccountOpeningProcessEnum.StatisticsCodes

            'Assign the process as being processed
            If iMode = AcAddEditEnum.Add Then
                StatCodesProcess = 1
                SaveStatCodes = StatisticsCodes.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            Else
                'process is already over and record is being updated
                AddEdit = AcAddEditEnum.Modify

                ' Before the workflow is over, a modify is just a re-save of this stage. After
                ' it, the codes get Modify mode and the correction operator.
                If mvarProcessOver = 0 Then
                    'Process is not over for this account
                    StatCodesProcess = 1
                Else
                    'Process is over for the account then set recordchanges and add edit
                    AddEdit = AcAddEditEnum.Modify
                    StatisticsCodes.AddEdit = AcAddEditEnum.Modify
                    StatisticsCodes.lngUserID = LastCorrectionOpr
                End If

                SaveStatCodes = StatisticsCodes.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                ' Only assigned in this branch. It stays False in Add mode, where it is not
                ' used.
                blnDataChanged = StatisticsCodes.bDataChanged
            End If

            ' Modes other than Add and Modify update neither the codes' account row nor the
            ' screens, apart from the codes' own update above.
            If iMode = AcAddEditEnum.Modify Then
                If blnDataChanged = True Or ProcessOver = 0 Then
                    SaveStatCodes = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
            ElseIf iMode = AcAddEditEnum.Add Then
                SaveStatCodes = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End If

            'When this is the first process which is getting passed
            'then assign the value of next screen to process to current process
            'which was earlier stored in class variable by getnextscreentoprocess
            If SaveStatCodes = True And ProcessOver = 0 Then
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()
            End If
            'Early in case the general process is over and if some body has
            'tried to make the ure of Add mode then the next process should get
            'over written to a different one
            Return SaveStatCodes

        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the surety collection, then updates the account row. Only base type 4 advances to
    ''' the next screen from here.
    ''' </summary>
    Function SaveSuretyNames(ByVal iMode As AcAddEditEnum) As Boolean

        Const gstrFunctionName As String = "SaveSuretyNames"

        Try

            intProcessToSave = AccountOpeningProcessEnum.SuretyNames
            SuretyAccounts.dblAcNo = AcNo
            If iMode = AcAddEditEnum.Add Then
                SuretyProcess = 1
            End If
            If iMode = AcAddEditEnum.Modify Then
                SuretyAccounts.lngUserID = LastCorrectionOpr
                ' Record-change and Modify flags are set only for a correction after the
                ' workflow is over. A Modify before that only passes the operator.
                If mvarProcessOver = 1 Then
                    SuretyAccounts.RecordChanges = True
                    AddEdit = AcAddEditEnum.Modify
                End If
            End If
            SaveSuretyNames = SuretyAccounts.Save(iMode)
            If SaveSuretyNames = True Then
                SaveSuretyNames = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                SaveSuretyNames = False
                ' Replaces ErrorStr instead of appending to it, so earlier messages are lost
                ' on this failure.
                ErrorStr = SuretyAccounts.ErrorStr
                Exit Function
            End If

            ' Other base types return the save result here without moving the screen order.
            If BaseType <> 4 Then
                Exit Function
            End If

            If (SaveSuretyNames = True) And ProcessOver = 0 Then
                'when this is the first process which is getting passed
                'then assign the value of next screen to process to current process
                'which was earlier stored in class variable by getnextscreentoprocess
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()
            End If

            'Earlier in case the general process is over and if some body has
            'tried to make the ure of Add mode then the next process should get
            'over written to a different one

            'now again in case suretynames process is over and
            'some body wants to make ure the add mode then the
            'next processes are still controlled
            Return SaveSuretyNames
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the loan-reference collection and then updates the account row. It marks the
    ''' surety stage flag and never advances the screen order.
    ''' </summary>
    Function SaveLoanRefNames(ByVal iMode As AcAddEditEnum) As Boolean

        Const gstrFunctionName As String = "SaveLoanRefNames"

        Try

            intProcessToSave = AccountOpeningProcessEnum.SuretyNames
            LoanReference.dblAcno = AcNo
            If iMode = AcAddEditEnum.Add Then
                SuretyProcess = 1
            End If
            If iMode = AcAddEditEnum.Modify Then
                LoanReference.lngUserID = LastCorrectionOpr
                If mvarProcessOver = 1 Then
                    LoanReference.RecordChanges = True
                    AddEdit = AcAddEditEnum.Modify
                End If
            End If
            SaveLoanRefNames = LoanReference.Save(iMode)
            If SaveLoanRefNames = True Then
                SaveLoanRefNames = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                SaveLoanRefNames = False
                ErrorStr = SuretyAccounts.ErrorStr
                Exit Function
            End If

            Return SaveLoanRefNames
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks linked accounts and interest-rate slabs. Errors set the result to False and are
    ''' appended to ErrorStr with "|". Different-customer cases only add to
    ''' OtherAcInterestWarning. All checks run, so every problem is collected in one pass.
    ''' </summary>
    Function IsValidInterestDetails(ByVal lgCustNo As Integer, ByVal intCrDrType As EnumClass.InterestRateTypeEnum, ByVal OtherAcRateString As Object) As Boolean

        'This function performs the validation related to above

        Dim otherAcRates As Object 'unknown data type
        Dim otherAccounts As Object 'unknown data type
        Dim intCount As Short
        Dim dblOtherAc As Double
        Dim objOltherAc As bAccounts
        Dim oAcType As bAccountTypeBr
        Dim decFirstRows As Decimal
        Dim decTotFirstRows As Decimal
        Dim decDebitMin As Decimal
        Dim decDebitMax As Decimal
        Dim iCust As Int32

        Try

            ' One object is reused for every linked account in the loop.
            objOltherAc = New bAccounts
            oAcType = New bAccountTypeBr
            Me.OtherAcInterestWarning = ""
            ' Starts True. Every check below can only turn it False, never back to True.
            IsValidInterestDetails = True

            iCust = Me.AcType

            'incase of of fd acccount or if account is not new (edit) and the oter account for which
            'warning is being taken is being said as a joint account holder

            If (intCrDrType = EnumClass.InterestRateTypeEnum.FDInterest Or intCrDrType = EnumClass.InterestRateTypeEnum.DebitInterestRate) AndAlso OtherAcRateString <> "" Then
                'check for the existence of other account

                otherAcRates = Split(OtherAcRateString, "|")
                ' OtherAcRateString holds "|"-terminated records with "^"-separated fields,
                ' and field 4 is the account number. The loop stops at UBound - 1 because the
                ' trailing "|" leaves an empty last element. For example, "a^b^c^d^1001|"
                ' splits into two elements and only index 0 is checked.
                For intCount = 0 To UBound(otherAcRates) - 1
                    otherAccounts = Split(otherAcRates(intCount), "^")
                    dblOtherAc = Val(otherAccounts(4)) 'account number
                    ' Val returns 0 for empty or non-numeric text, so such records are skipped
                    ' without an error.
                    If dblOtherAc > 0 Then
                        If objOltherAc.GetRecord(dblOtherAc, Nothing, 0, 0, True, True) Then
                            'changed on 02-08-2002 intaccount to be introduced can be
                            'any existing account other than loan / advance accounts
                            If objOltherAc.BaseType = 2 Or objOltherAc.BaseType = 3 Or objOltherAc.BaseType = 4 Or objOltherAc.BaseType = 5 Then
                                If objOltherAc.IsValidAccount Then
                                    ' A different customer number only produces a warning, and
                                    ' cooperative banks skip even that.
                                    If (objOltherAc.CustomerNumber <> lgCustNo) And (GetBankNature() <> BankNatureEnum.CoOperativeBank) Then
                                        Me.OtherAcInterestWarning = Me.OtherAcInterestWarning & dblOtherAc & " - Customer No. different" & "|"
                                    End If
                                Else
                                    'the record returned indicates the account to be of some other type
                                    IsValidInterestDetails = False
                                    ErrorStr = ErrorStr & objOltherAc.ErrorStr & "|"
                                End If
                            Else
                                IsValidInterestDetails = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0010"), dblOtherAc) & "|"
                            End If
                        Else
                            'the record returned indicates the account does to exist
                            IsValidInterestDetails = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0011"), dblOtherAc) & "|"
                        End If
                    End If
                Next intCount
            End If


            ' FD interest is checked against the account type's debit-rate limits, and
            ' against-clearing against its clearing-rate limits. Other rate types skip the
            ' range checks.
            If intCrDrType = EnumClass.InterestRateTypeEnum.FDInterest Or intCrDrType = EnumClass.InterestRateTypeEnum.Against_Clearing Then

                ' decFirstRows is never assigned anything but 0, so each total below equals
                ' its rate.
                If BaseType <> 5 Then
                    decFirstRows = 0
                End If

                'there is something inaccurate here not taking into acount the case for
                'MULTIPLE corporate customers bothe having rates as 0
                'the account cerates to be updated are the
                'savings indivisual or current nonindividual

                If oAcType.GetRecord(CShort(iCust), (BranchCode), CurrencyCode, True) Then
                    If intCrDrType = EnumClass.InterestRateTypeEnum.FDInterest Then
                        decDebitMin = oAcType.MinDebitInterestRate
                        decDebitMax = oAcType.MaxDebitInterestRate
                    Else
                        decDebitMin = oAcType.minAgainstClgRate
                        decDebitMax = oAcType.maxAgainstClgRate
                    End If


                    'first interest rate

                    decTotFirstRows = InterestRates.Rate1 + decFirstRows

                    ' Only the first rate is checked against the minimum. Rates 2 to 5 are
                    ' checked only when above 0, and only against the maximum.
                    If decTotFirstRows < decDebitMin Then
                        IsValidInterestDetails = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0012"), decDebitMin) & "|"
                    End If

                    If decTotFirstRows > decDebitMax Then
                        IsValidInterestDetails = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0013"), decDebitMax) & "|"
                    End If

                    'second interest rate

                    If InterestRates.Rate2 > 0 Then
                        decTotFirstRows = InterestRates.Rate2 + decFirstRows

                        If decTotFirstRows > decDebitMax Then
                            IsValidInterestDetails = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0014"), decDebitMax) & "|"
                        End If
                    End If


                    'third interest rate

                    If InterestRates.Rate3 > 0 Then
                        decTotFirstRows = InterestRates.Rate3 + decFirstRows

                        If InterestRates.Rate3 > decDebitMax Then
                            IsValidInterestDetails = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0015"), decDebitMax) & "|"
                        End If
                    End If


                    'fourth interest rate

                    If InterestRates.Rate4 > 0 Then
                        decTotFirstRows = InterestRates.Rate4 + decFirstRows

                        If InterestRates.Rate4 > decDebitMax Then
                            IsValidInterestDetails = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0016"), decDebitMax) & "|"
                        End If
                    End If

                    'fifth interest rate

                    If InterestRates.Rate5 > 0 Then
                        decTotFirstRows = InterestRates.Rate5 + decFirstRows

                        If InterestRates.Rate5 > decDebitMax Then
                            IsValidInterestDetails = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0017"), decDebitMax) & "|"
                        End If
                    End If
                End If
            End If
            objOltherAc = Nothing
            oAcType = Nothing
            Exit Try


        Catch objExp As Exception
            Throw LANVOVEXError(objExp, "IsValidInterestDetails", gModuleName)
        Finally
            objOltherAc = Nothing
            oAcType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Marks the limits-and-security stage and updates the account row. It advances no screen.
    ''' </summary>
    Function LimitAndSecurity(ByVal iMode As AcAddEditEnum) As Boolean

        'We will not come in lImits n security page anymore

        Const gstrFunctionName As String = "LimitAndSecurity"
        Dim blnSaved As Boolean

        Try
            intProcessToSave = AccountOpeningProcessEnum.LimitsAndSecurity

            ' In Add mode AddEdit is set to Modify rather than Add, because the account row
            ' already exists by this stage.
            If iMode = AcAddEditEnum.Add Then
                LimitSecProcess = 1
                AddEdit = AcAddEditEnum.Modify
            Else
                AddEdit = iMode
            End If

            blnSaved = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            Exit Function
        Catch objExp As Exception
            Throw LANVOVEXError(objExp, gstrFunctionName, gModuleName)
        End Try

    End Function

End Class
