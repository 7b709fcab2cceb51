' Holds the account business logic for saving the penal-interest, term-deposit-link and NPA steps
' of account opening, for closing a previous interest-rate period, for checking a pay-to account,
' and for copying customer and guardian details onto the account. The save methods write their
' step and then update the account record itself. While ProcessOver is 0, a successful save moves
' the workflow on by shifting CurrentProcess into LastProcess, taking NextScreenToProcess and
' calling GetNextScreenToProcess. Most other methods are thin wrappers over the CBSData layer.
' Every method rethrows failures through LANVOVEXError, tagged with its own name and gModuleName.
#Region "Imports"
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

#Region "Constants"
#End Region

#Region "Class level Variable Declaration"
#End Region

#Region "Secondary Class Variables"
    'Linked with the number in the AccountApplicationBase table

#End Region

#Region "Class Methods"
#Region "Accounts Methods"

    ''' <summary>
    ''' Saves the penal-interest step by updating the account master first and then this account
    ''' record. The return value and the screen advance both depend only on the second update's
    ''' result. iMode is never read; the update mode is always forced to Modify.
    ''' </summary>
    Public Function SavePenalIntCalcuation(ByVal iMode As EnumClass.AcAddEditEnum) As Boolean
        Dim blnUpdationOK As Boolean
        Try
            ' Records which opening step is being saved, so the update can tell which part of the
            ' account is being written.
            intProcessToSave = Enums.EnumClass.AccountOpeningProcessEnum.PenalInterestCalculation
            AddEdit = Enums.EnumClass.AcAddEditEnum.Modify
            ' Reads the backing field mvarProcessOver, whereas the check below uses the
            ' ProcessOver property. A still-open opening marks this step as done by setting
            ' PenalIntCalcProcess.
            If mvarProcessOver = 0 Then
                PenalIntCalcProcess = 1
            End If
            ' Once opening is complete, the save becomes a correction. The master record is
            ' stamped with LastCorrectionOpr as its user.
            If ProcessOver = 1 Then
                AccountMaster.AddEdit = Enums.EnumClass.AcAddEditEnum.Modify
                AddEdit = Enums.EnumClass.AcAddEditEnum.Modify
                AccountMaster.lngUserID = LastCorrectionOpr
            End If
            AccountMaster.ProcessModified = Enums.EnumClass.AccountOpeningProcessEnum.PenalInterestCalculation
            blnUpdationOK = AccountMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            ' Overwrites the master update's result, so a failed master update followed by a
            ' successful account update still returns True.
            blnUpdationOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            If blnUpdationOK Then SavePenalIntCalcuation = True

            ' The workflow only moves to the next screen during opening (ProcessOver = 0). After
            ' opening, the current screen stays put.
            If blnUpdationOK And ProcessOver = 0 Then
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()
            End If
            Return SavePenalIntCalcuation
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SavePenalIntCalcuation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Closes the account's previous rate of type intRateType so that it ends the day before
    ''' vEffectiveFrom. The rate is found with InterestRates.GetRecordByConditional. If no rate is
    ''' found, nothing is written and the method returns True.
    ''' </summary>
    Public Function UpdatePreviousRateRecord(ByVal dblAcNo As Double, ByVal intRateType As Enums.EnumClass.InterestRateTypeEnum, _
                                             ByVal vEffectiveFrom As Object, ByVal lngBatchId As Integer, _
                                             ByVal pdtWorkingDate As Object, ByVal pintProcessId As Short) As Boolean
        Try
            Dim blnUpdationOK As Boolean
            Dim dIR As New CBSData.dIntRateMaster
            Dim bChng As bChangeHistory

            bChng = New bChangeHistory
            blnUpdationOK = True

            ' An empty Then branch is used, so only the found case does any work.
            If Not Me.InterestRates.GetRecordByConditional(dblAcNo, intRateType, vEffectiveFrom) Then
            Else
                With Me.InterestRates

                    ' A change-history row is written only when the ending date actually moves.
                    ' For example, if the new rate starts on day 10 of a month and the old rate
                    ' already ends on day 9, no history row is added, but the update below still
                    ' runs.
                    If CDate(.EndingDate) <> DateAdd(DateInterval.Day, -1, vEffectiveFrom) Then
                        ' Each recorded change draws a fresh batch number from the running-number
                        ' series. The same number is stored on the rate and used for the history
                        ' row.
                        .pBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.BatchNumber)
                        lngBatchId = .pBatchID
                        ' Logs both the old and the new ending date, with descriptive text,
                        ' against this account, the working date, the correction operator and the
                        ' rate's Auto_Renamed and RateType.
                        bChng.AddChanges(Me.BranchCode, lngBatchId, "IntRateMaster", "EndingDate", .EndingDate, "Old Previous Rate Ending Date : " & .EndingDate, DateAdd(DateInterval.Day, -1, vEffectiveFrom), "New Previous Rate Ending Date: " & DateAdd(DateInterval.Day, -1, vEffectiveFrom), Me.AcNo, 0, pdtWorkingDate, Me.LastCorrectionOpr, 0, 0, 0, System.DBNull.Value, .Auto_Renamed, .RateType, pintProcessId, Nothing)
                    End If

                    .EndingDate = DateAdd(DateInterval.Day, -1, vEffectiveFrom)

                    ' Flags the rate write as a date-only change before the update runs.
                    .IsForDateChange = True
                    blnUpdationOK = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End With

            End If
            Return blnUpdationOK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePreviousRateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the term-deposit link step, but only for accounts whose BaseType is PersonAsCustomer
    ''' or PersonsGroup. For any other type, nothing is written, the result stays False and the
    ''' screen does not advance.
    ''' </summary>
    Public Function SaveTDLinkDetails(ByVal iMode As EnumClass.AcAddEditEnum) As Boolean
        Try
            If Me.BaseType = EnumClass.CustomerTypesEnum.PersonAsCustomer _
                Or Me.BaseType = EnumClass.CustomerTypesEnum.PersonsGroup Then

                intProcessToSave = Enums.EnumClass.AccountOpeningProcessEnum.TDLinking
                AddEdit = EnumClass.AcAddEditEnum.Modify

                With Me.TDLink
                    ' Ties the link record to this account and branch before any write.
                    .Acno = mvarAcNo
                    .BranchCode = mvarBranchCode
                    ' In Add mode, TDLinkProcess is set to 1 in every case. The link row, however,
                    ' is inserted only when a linked account number greater than zero was chosen.
                    If iMode = EnumClass.AcAddEditEnum.Add Then
                        TDLinkProcess = 1
                        If .TDLinkAccount > 0 Then
                            ' History noting is enabled only for adds made after opening is over,
                            ' with LastCorrectionOpr as the correcting operator.
                            If Me.ProcessOver = 1 Then
                                .HistoryNotingReqd = True
                                .CorrectionOpr = LastCorrectionOpr
                            End If
                            SaveTDLinkDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                    Else
                        ' In modify mode, history noting is always enabled, and the existing link
                        ' row is updated rather than inserted.
                        .HistoryNotingReqd = True
                        .CorrectionOpr = LastCorrectionOpr
                        SaveTDLinkDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If
                End With

                ' Updates the account record, and this result replaces whatever the link write
                ' returned.
                SaveTDLinkDetails = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
            If SaveTDLinkDetails And Me.ProcessOver = 0 Then
                Me.LastProcess = Me.CurrentProcess
                Me.CurrentProcess = Me.NextScreenToProcess
                GetNextScreenToProcess()
            End If
            Return SaveTDLinkDetails
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveTDLinkDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the NPA step by updating the account master and then this record. The returned value
    ''' is the second update's result. AddEdit is forced to Modify, and the workflow is never
    ''' advanced here.
    ''' </summary>
    Public Function SaveNPADetails(ByVal iMode As EnumClass.AcAddEditEnum) As Boolean
        Try
            AddEdit = EnumClass.AcAddEditEnum.Modify
            SaveNPADetails = Me.AccountMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            SaveNPADetails = Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Return SaveNPADetails
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveNPADetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if the pay-to account exists, is authorised, is not Redeemed and has
    ''' finished opening. If no row is found, the method exits with False and leaves strRtnMsg
    ''' untouched.
    ''' </summary>
    Public Function IsValidPayToAcno(ByVal dblPayToAcno As Double, ByRef strRtnMsg As String) As Boolean
        Dim daAcc As CBSData.dAccounts
        Dim dt As New Data.DataTable
        Try
            daAcc = New CBSData.dAccounts
            dt = daAcc.GetRecord(dblPayToAcno)
            ' An unknown account returns the default False with no message.
            If dt.Rows.Count = 0 Then Exit Function
            IsValidPayToAcno = True
            ' A non-zero Authorised value is treated as "not authorised", per the message beside
            ' it.
            If dt.Rows(0).Item("Authorised") <> 0 Then
                IsValidPayToAcno = False
                strRtnMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0069"), dblPayToAcno)  '"Account says it is not authorised"
            End If
            ' The checks run in sequence and each one overwrites strRtnMsg. The message that comes
            ' back is from the last failing check. For example, a redeemed account whose opening
            ' is incomplete reports Msg0071.
            If dt.Rows(0).Item("Status") = EnumClass.AccountStatusEnum.Redeemed Then
                IsValidPayToAcno = False
                strRtnMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0070"), dblPayToAcno) '"Account is closed no transactions can take place"
            End If
            If dt.Rows(0).Item("ProcessOver") = 0 Then
                IsValidPayToAcno = False
                strRtnMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0071"), dblPayToAcno)  '"Account Opening process is yet to complete"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidPayToAcno", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists the customer's accounts through the data layer. A pBrCode of 0 is passed through
    ''' unchanged.
    ''' </summary>
    Public Function GetListByCustomerID(ByVal lngCustId As Integer, Optional ByVal pBrCode As Integer = 0) As DataTable
        Dim dAc As CBSData.dAccounts
        Try
            dAc = New CBSData.dAccounts
            GetListByCustomerID = dAc.GetListByCustomerID(lngCustId, pBrCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustomerID", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts between two account types and two branches, optionally within an
    ''' account-number range and for a currency code.
    ''' </summary>
    Public Function GetListByAcType(ByVal plngAcType As Integer, ByVal plngToAcType As Integer, ByVal plngFrBranch As Integer, ByVal plngToBranch As Integer, Optional ByVal pdblFromAcNo As Double = 0, Optional ByVal pdblToAcNo As Double = 0, Optional ByVal pCurrencyCode As String = "") As DataTable
        Try

            Dim dAc As CBSData.dAccounts
            dAc = New CBSData.dAccounts
            ' When both range bounds are zero, explicit zeros are passed. Otherwise the caller's
            ' bounds are passed exactly as given, even if only one of them is zero.
            If pdblFromAcNo = 0 And pdblToAcNo = 0 Then
                GetListByAcType = dAc.GetListByAcType(plngAcType, plngToAcType, plngFrBranch, plngToBranch, 0, 0, pCurrencyCode)
            Else
                GetListByAcType = dAc.GetListByAcType(plngAcType, plngToAcType, plngFrBranch, plngToBranch, pdblFromAcNo, pdblToAcNo, pCurrencyCode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcType", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Deposit version of the account-type listing. It also carries an interest-frequency code and
    ''' a TDS-rate flag, and always passes Date.MinValue, False and Nothing for the data layer's
    ''' remaining arguments.
    ''' </summary>
    Public Function GetListByAcTypeFordeposit(ByVal plngAcType As Integer, ByVal plngToAcType As Integer, ByVal plngFrBranch As Integer, ByVal plngToBranch As Integer, Optional ByVal pdblFromAcNo As Double = 0, Optional ByVal pdblToAcNo As Double = 0, Optional ByVal pCurrencyCode As String = "", Optional ByVal pFDIntFreq As String = "9", Optional ByVal pIsTDSRateDirect As Boolean = False) As DataTable
        Try

            Dim dAc As CBSData.dAccounts
            dAc = New CBSData.dAccounts
            ' With no account range, the caller's pFDIntFreq and pIsTDSRateDirect are ignored and
            ' "9" and False are sent instead. For example, a call with frequency "3" and no range
            ' still queries with "9".
            If pdblFromAcNo = 0 And pdblToAcNo = 0 Then
                GetListByAcTypeFordeposit = dAc.GetListByAcTypeFordeposit(plngAcType, plngToAcType, plngFrBranch, plngToBranch, 0, 0, pCurrencyCode, "9", Date.MinValue, False, False, Nothing)
            Else
                GetListByAcTypeFordeposit = dAc.GetListByAcTypeFordeposit(plngAcType, plngToAcType, plngFrBranch, plngToBranch, pdblFromAcNo, pdblToAcNo, pCurrencyCode, pFDIntFreq, Date.MinValue, pIsTDSRateDirect, False, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcTypeFordeposit", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Marks the account as a minor's account when the customer row has Minor = 1, and copies in
    ''' the guardian number. If no customer row exists, nothing is changed.
    ''' </summary>
    Public Sub SetMinorProperties()
        Try
            'Set the properites of minor if require
            Dim dCustomer As CBSData.dCustomer
            Dim dt As DataTable
            Dim objGuardianSignature As bGuardianSignatures

            dCustomer = New CBSData.dCustomer
            dt = dCustomer.GetRecord(Me.CustomerNumber)
            If dt.Rows.Count = 0 Then Exit Sub
            ' For non-minors, Minor, GuardianNo and GuardianName are left as they were.
            If dt.Rows(0).Item("Minor") = 1 Then
                Me.Minor = True
                If Not IsDBNull(dt.Rows(0).Item("GuardianCustNo")) Then Me.GuardianNo = dt.Rows(0).Item("GuardianCustNo")

                ' For these four bank natures, the guardian name comes from the guardian-signature
                ' record rather than the customer row. It is blanked when no such record exists.
                ' GetBankNature is called afresh for each comparison.
                If GetBankNature() = EnumClass.BankNatureEnum.PCPBL Or GetBankNature() = EnumClass.BankNatureEnum.RRBL Or GetBankNature() = EnumClass.BankNatureEnum.LCBL Or GetBankNature() = EnumClass.BankNatureEnum.DCCBL Then

                    objGuardianSignature = New bGuardianSignatures()
                    If objGuardianSignature.GetRecordByCustmerId(CustomerNumber) = True Then
                        GuardianName = objGuardianSignature.Name
                    Else
                        GuardianName = ""
                    End If
                    objGuardianSignature = Nothing

                Else
                    ' For other bank natures, the name is copied from the customer row only when
                    ' it is not null.
                    If Not IsDBNull(dt.Rows(0).Item("GuardianName")) Then Me.GuardianName = dt.Rows(0).Item("GuardianName")
                End If
            End If
            dCustomer = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetMinorProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the account's customer and reports through bCustFound whether a row exists. It returns
    ''' the customer's ITCode through pITCode, leaving it unchanged when null. It also sets the
    ''' customer base type and any minor and guardian details.
    ''' </summary>
    Public Sub SetCustomerRelatedProperties(ByRef pITCode As Short, ByRef bCustFound As Boolean)
        Dim dCustomer As CBSData.dCustomer
        Dim dt As DataTable = New DataTable
        Dim objGuardianSignature As bGuardianSignatures

        Try
            dCustomer = New CBSData.dCustomer

            dt = dCustomer.GetRecord(Me.mvarCustomerNumber)
            If dt.Rows.Count = 0 Then
                bCustFound = False
            Else
                bCustFound = True

                ' Val converts the stored BaseType to a number before it is saved in
                ' mvarCustomerBaseType.
                If Not IsDBNull(dt.Rows(0).Item("BaseType")) Then Me.mvarCustomerBaseType = Val(dt.Rows(0).Item("BaseType"))
                If Not IsDBNull(dt.Rows(0).Item("ITCode")) Then pITCode = dt.Rows(0).Item("ITCode")
                'Set the properites of minor if require
                If Val(dt.Rows(0).Item("Minor") & "") = 1 Then
                    Me.Minor = True

                    ' Unlike SetMinorProperties, for these bank natures the guardian number also
                    ' comes from the signature record's Auto. Both the name and the number are
                    ' reset to blank and 0 when no signature record exists.
                    If GetBankNature() = EnumClass.BankNatureEnum.PCPBL Or GetBankNature() = EnumClass.BankNatureEnum.RRBL Or GetBankNature() = EnumClass.BankNatureEnum.LCBL Or GetBankNature() = EnumClass.BankNatureEnum.DCCBL Then

                        objGuardianSignature = New bGuardianSignatures()
                        If objGuardianSignature.GetRecordByCustmerId(mvarCustomerNumber) = True Then
                            GuardianName = objGuardianSignature.Name
                            GuardianNo = objGuardianSignature.Auto
                        Else
                            GuardianName = ""
                            GuardianNo = 0
                        End If
                        objGuardianSignature = Nothing
                    Else
                        If Not IsDBNull(dt.Rows(0).Item("GuardianCustNo")) Then Me.GuardianNo = dt.Rows(0).Item("GuardianCustNo")
                        If Not IsDBNull(dt.Rows(0).Item("GuardianName")) Then Me.GuardianName = dt.Rows(0).Item("GuardianName")

                    End If
                End If
            End If
            dCustomer = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetCustomerRelatedProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when both account types are 0 or the range is reversed. For example, Start 5
    ''' and End 3 give Nothing, while Start 0 and End 4 run the query.
    ''' </summary>
    Public Function GetDirectory(ByRef StartAccountType As Short, ByRef EndAccountType As Short, Optional ByRef SearchName As Object = Nothing, Optional ByRef SearchPosition As Object = Nothing, Optional ByRef AccountStatus As Object = Nothing) As DataTable
        Dim mstrSearchName As String
        Dim mintSearchPosition As Short
        Dim mintAccountStatus As Short
        Dim dAC As CBSData.dAccounts

        Try
            If StartAccountType = 0 And EndAccountType = 0 Then
                GetDirectory = Nothing
            ElseIf EndAccountType < StartAccountType Then
                GetDirectory = Nothing
            Else

                mstrSearchName = ""
                mintSearchPosition = 0
                ' 999 is used as the account-status value whenever the caller supplies none.
                mintAccountStatus = 999
                ' A search name is applied only when both the name and the position are supplied.
                ' If either one is missing, an empty name and position 0 are sent.
                If Not IsNothing(SearchName) And Not IsNothing(SearchPosition) Then
                    mstrSearchName = SearchName
                    mintSearchPosition = SearchPosition
                End If
                If Not IsNothing(AccountStatus) Then
                    mintAccountStatus = AccountStatus
                End If
                dAC = New CBSData.dAccounts
                GetDirectory = dAC.GetDirectory(StartAccountType, EndAccountType, mstrSearchName, mintSearchPosition, mintAccountStatus, "")
            End If
            Return GetDirectory
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectory", gModuleName)
        Finally
            dAC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same guards as GetDirectory, but it filters on an array of account statuses. It also passes
    ''' fixed values ("" , False, False and 0) for the data layer's remaining arguments.
    ''' </summary>
    Public Function GetDirectoryByStatus(ByRef StartAccountType As Short, ByRef EndAccountType As Short, ByVal SearchName As String, ByVal SearchPosition As String, ByVal AccountStatus() As Short) As DataTable
        Dim mstrSearchName As String
        Dim mintSearchPosition As Object
        Dim dAC As CBSData.dAccounts

        Try
            If StartAccountType = 0 And EndAccountType = 0 Then
                Return Nothing
            ElseIf EndAccountType < StartAccountType Then
                Return Nothing
            End If

            mstrSearchName = ""
            mintSearchPosition = 0
            ' Both search strings must be non-Nothing for the name search to apply. Otherwise an
            ' empty name and position 0 are sent.
            If Not IsNothing(SearchName) And Not IsNothing(SearchPosition) Then
                mstrSearchName = SearchName
                mintSearchPosition = SearchPosition
            End If

            dAC = New CBSData.dAccounts
            Return dAC.GetDirectory(StartAccountType, EndAccountType, mstrSearchName, mintSearchPosition, AccountStatus, "", False, False, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectoryByStatus", gModuleName)
        Finally
            dAC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' When iAccountType is Nothing, 0 is sent to the data layer. pZeroBal and pNPA are passed
    ''' through unchanged.
    ''' </summary>
    Public Function ExcessBalanceList(ByRef OnlyExcessAccounts As Boolean, ByVal iBranchCode As Integer, Optional ByRef iAccountType As Object = Nothing, Optional ByVal mCurrencyCode As String = "", Optional ByVal pZeroBal As Integer = 0, Optional ByVal pNPA As Integer = 0) As DataTable
        '***********************************************************************************
        'Purpose    :   Get all accounts of the branch (all / particular account type of the
        '               same branch) with their available fund worked out in wFund; a
        '               negative wFund means the account is in excess of its balance.
        'Input      :   iBranchCode - Branch Code
        'Returns    :   Table of the accounts, optionally only those with negative wFund
        '***********************************************************************************
        Dim dtGrid As New DataTable
        Dim drRow As DataRow
        Dim dvGrid As DataView
        Dim dacTemp As CBSData.dAccounts
        Dim mAcctype As Short
        Try
            dacTemp = New CBSData.dAccounts
            If IsNothing(iAccountType) Then
                mAcctype = 0
            Else
                mAcctype = CShort(iAccountType)
            End If


            dtGrid = dacTemp.ExcessBalanceList(iBranchCode, mAcctype, mCurrencyCode, pZeroBal, pNPA)
            ' If the data layer returns Nothing, the method also returns Nothing and wFund is
            ' never computed.
            If dtGrid Is Nothing Then
                ExcessBalanceList = Nothing
            Else

                'The fund balance is the Net Balance less the freezing amount (if any)
                'plus the drawing power (if any).
                For Each drRow In dtGrid.Rows
                    ' Null amounts count as zero. For example, a net balance of 100, a freezing
                    ' amount of 300 and a null drawing power give a wFund of -200, so the row is
                    ' flagged as excess.
                    drRow.Item("wFund") = IIf(IsDBNull(drRow.Item("NetBalance")) = True, 0, drRow.Item("NetBalance")) - IIf(IsDBNull(drRow.Item("FreezingAmount")) = True, 0, drRow.Item("FreezingAmount")) + _
                                         IIf(IsDBNull(drRow.Item("DrawingPower")) = True, 0, drRow.Item("DrawingPower"))

                Next
                ' Commits the wFund edits so the rows are Unchanged before the view filter is
                ' applied.
                dtGrid.AcceptChanges()
                If OnlyExcessAccounts Then
                    dvGrid = dtGrid.DefaultView
                    ' Keeps only rows whose wFund is negative. ToTable copies them into a new
                    ' table that keeps the original table name.
                    dvGrid.RowFilter = "wfund < 0"
                    ExcessBalanceList = dvGrid.ToTable(dtGrid.TableName)
                Else
                    ExcessBalanceList = dtGrid
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExcessBalanceList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the list option, branch and base type straight to the data layer. The zero defaults
    ''' are sent as they are.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions, Optional ByVal BranchCode As Integer = 0, Optional ByVal BaseType As Short = 0) As DataTable
        '***********************************************************************************
        'Purpose    :   Get the all account of the branch (all / particular customer type of
        '               the same branch) as per the list option passed.
        'Input      :   BranchCode - Branch Code, BaseType - Base Type of the Account i.e.
        '                                                     A/c opened in the name of the
        '                                                     Person / Organisation / Group
        '               intListOpt - list option
        'Returns    :   See the puprose above.
        '***********************************************************************************
        Dim dac As CBSData.dAccounts
        Try
            dac = New CBSData.dAccounts
            Return dac.GetList(intListOpt, BranchCode, BaseType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fills the account's alpha code, name and currency through the ByRef outputs, and returns the
    ''' data layer's found flag.
    ''' </summary>
    Public Function GetAcAlpha_Name_Currency(ByVal pAcno As Double, ByRef poutAcAlpha As String, ByRef poutName As String, ByRef poutCurrency As String) As Boolean
        'Returns true if a record for the parameter passed is found in the database

        Dim dAC As CBSData.dAccounts
        Try
            dAC = New CBSData.dAccounts()
            Return dAC.GetAcAlpha_Name_Currency(pAcno, poutAcAlpha, poutName, poutCurrency)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcAlpha_Name_Currency", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Looks up the account holder's name through gAccountName, with no other processing.
    ''' </summary>
    Public Function GetOnlyName(ByVal pAccountNumber As Double) As String
        Try
            Dim strReturnString As String = gAccountName(pAccountNumber)
            Return strReturnString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the account with GetRecord and then refills each related collection from scratch. If
    ''' GetRecord fails, the method returns False and the collections keep whatever they held
    ''' before.
    ''' </summary>
    Public Function GetRecordAll(ByRef pAcno As Double, Optional ByRef SerialNumber As Object = Nothing, Optional ByVal pIntRateForPremature As Short = 0, Optional ByVal pPreMatRate As Single = 0) As Boolean
        '***********************************************************************************
        'Purpose    :   Read the Account Based on the Account Number.
        'Input      :   pAcno - Account Number
        '***********************************************************************************
        Dim mSerialnumber As Short
        Try
            If IsNothing(SerialNumber) Then
                mSerialnumber = 0
            Else
                ' CShort throws on a value that cannot be converted, and that exception is
                ' rethrown through LANVOVEXError.
                mSerialnumber = CShort(SerialNumber)
            End If
            If GetRecord(pAcno, mSerialnumber, pIntRateForPremature, pPreMatRate, True, True) = False Then
                GetRecordAll = False
                Exit Function
            End If

            ' Joint names, nominees, remarks and signatories are read by account number and serial
            ' number. Power of attorney, loan references and sureties are read by account number
            ' alone.
            JointNames = New bJointNamesColl
            JointNames.GetRecords(pAcno, mSerialnumber)

            Nominees = New bNomineesColl
            Nominees.GetRecords(pAcno, mSerialnumber)

            PowerOfAttorney = New bPowerOfAttorneyColl
            PowerOfAttorney.GetRecords(pAcno)

            Remarks = New bRemarksColl
            Remarks.GetRecords(pAcno, mSerialnumber)

            LoanReference = New bLoanReferenceColl
            LoanReference.GetRecords(pAcno)
            Signatories = New bSignatoriesColl
            Signatories.GetRecords(pAcno, mSerialnumber)

            SuretyAccounts = New bSuretyAccountColl
            SuretyAccounts.GetRecords(pAcno)

            GetRecordAll = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAll", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the total lien on the given deposit number of the account, as computed by bLien.
    ''' </summary>
    Public Function GetTotalLienAmount(ByVal dblAcNo As Double, ByVal DepositNumber As Short) As Decimal
        Try
            Dim bLien As bLien
            bLien = New bLien
            GetTotalLienAmount = bLien.GetTotalLienAmount(dblAcNo, DepositNumber)
            bLien = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalLienAmount", gModuleName)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns True when the data layer finds an account matching this customer, account type and
    ''' branch. Otherwise it falls through and returns the default False.
    ''' </summary>
    Public Function CheckAccountForSameCustomerAndAccountType(ByVal iCustomerNumber As Integer, _
                                                              ByVal iAccountType As Short, _
                                                              ByVal iBranchCode As Integer) As Boolean
        Try

            Dim vAccount As New CBSData.dAccounts
            If vAccount.CheckAccountForSameCustomerAndAccountType(iCustomerNumber, iAccountType, iBranchCode) Then
                Return True
            End If
            vAccount = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAccountForSameCustomerAndAccountType", gModuleName)
        End Try
    End Function


#End Region

End Class
