' Loads one account's data for a particular screen and, in authorisation mode, moves the
' authorisation screen sequence forward. Most loaders call GetRecord. They then set CurrentProcess
' to that screen's number and call GetNextScreenToProcess, which leaves the result in
' NextScreenToProcess. Some loaders re-point CurrentProcess at NextScreenToProcess and advance
' again to skip screens that need no review, depending on BaseType and the per-screen process
' flags. The disbursement and TD-link loaders resolve the base type through gAcBAT instead and
' fill a freshly created child object. Private helpers fetch a change-history batch number and a
' customer's base type.
Partial Public Class bAccounts : Inherits BusinessCommon : Implements IDisposable

    '/////////////////////////////////////////// Account Authorisation Methods Start /////////////////////////////////////////////


    Public Function GetDisbursementRecords(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double) As Boolean
        ' The result is set True after the base-type lookup, and the outcome of GetRecords is
        ' never checked, so the caller gets True unless an exception is raised.
        Try
            Dim pBATAvl As Boolean
            Dim pBAT As Short
            ' gAcBAT reports whether a base type was found; only then is cmBaseType copied into
            ' BaseType as a Short, otherwise BaseType keeps whatever value it already had.
            pBATAvl = gAcBAT(dblAcNo)
            If pBATAvl = True Then
                pBAT = CShort(cmBaseType)
                BaseType = pBAT
            End If
            ' Each call replaces LoanDetails with a new instance before its disbursement schedule
            ' is filled for dblAcNo.
            LoanDetails = New bLoanDetails
            GetDisbursementRecords = True

            With LoanDetails
                .myDisbSchdColl.GetRecords(dblAcNo)
            End With

            ' Screen 11 is made current so that GetNextScreenToProcess works out what follows the
            ' disbursement screen.
            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                CurrentProcess = 11
                GetNextScreenToProcess()
            End If

        Catch ex As Exception
            ' Failures are wrapped with the method and module name and rethrown, so callers see
            ' exceptions, not a False result.
            Throw LANVOVEXError(ex, "GetDisbursementRecords", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Declared without a return type, so the result is an Object holding a boxed True or False.
    ''' </summary>
    Public Function GetStatisticalCodesRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double)
        Try
            GetStatisticalCodesRecord = True

            ' A failed account load returns False at once and skips the screen advance.
            If GetRecord(dblAcNo) = False Then
                GetStatisticalCodesRecord = False
                Exit Function
            End If
            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                CurrentProcess = 7
                GetNextScreenToProcess()
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatisticalCodesRecord", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Also lacks a return type, so it returns a boxed Boolean as an Object.
    ''' </summary>
    Public Function GetLoanDetailsRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double)
        Try
            GetLoanDetailsRecord = True

            If GetRecord(dblAcNo) = False Then
                GetLoanDetailsRecord = False
                Exit Function
            End If
            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                ' Screen 10 is the loan-details screen number used for the advance.
                CurrentProcess = 10
                GetNextScreenToProcess()
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanDetailsRecord", gModuleName)
        End Try
    End Function
    Public Function GetDailyDepositRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double) As Boolean

        Try
            GetDailyDepositRecord = True

            ' Unlike the other loaders, GetRecord receives a second argument of 1 here.
            If GetRecord(dblAcNo, 1) = False Then
                GetDailyDepositRecord = False
                Exit Function
            End If

            ' Runs in both view and authorise modes, and before the screen advance, using the
            ' AcType loaded by GetRecord.
            MarkNotAvailableScreens(AcType)

            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                CurrentProcess = 20
                GetNextScreenToProcess()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyDepositRecord", gModuleName)
        End Try

    End Function
    Public Function GetGeneralDetailsRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double) As Boolean
        Dim CanView As Boolean
        Dim dtCurrentJointAcNames As DataTable
        ' The result is set True before the Try, so only a failed load or an invalid customer
        ' turns it False.
        GetGeneralDetailsRecord = True
        Try
            If GetRecord(dblAcNo) = False Then
                GetGeneralDetailsRecord = False
                Exit Function
            End If
            MarkNotAvailableScreens(AcType)
            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                ' An invalid customer sets the result False, but the screen sequencing below still
                ' runs, so callers must check the return value.
                If CustomerValidToAuthoriseAc(CustomerNumber, BranchCode) = False Then
                    GetGeneralDetailsRecord = False
                End If
                CurrentProcess = 1
                GetNextScreenToProcess()

                ' Base types 11 and 12 bypass the joint, signatory and nominee skip chain; type 11
                ' is handled separately further down.
                If BaseType <> 12 And BaseType <> 11 Then

                    CanView = False
                    ' For base type 6, CanView becomes True when the account has at least one
                    ' joint-name row, and that blocks the skip chain.
                    If BaseType = 6 Then

                        Dim myJointNames As New bJointNames
                        dtCurrentJointAcNames = myJointNames.GetList(AcNo, vbNullString)
                        If dtCurrentJointAcNames IsNot Nothing Then
                            If dtCurrentJointAcNames.Rows.Count > 0 Then
                                CanView = True
                            End If
                            ' The table is disposed once its row count has been read.
                            dtCurrentJointAcNames.Dispose()
                            dtCurrentJointAcNames = Nothing
                        End If

                    End If
                    ' When the joint flag is YesInc or the account is not joint, and CanView is
                    ' False, the next screen is skipped by making it current and advancing again.
                    ' For example, if the advance from screen 1 gave 2, CurrentProcess becomes 2
                    ' and NextScreenToProcess moves past it.
                    If (mvarJointProcess = Enums.EnumClass.AccountPrimaryScreenProcess.YesInc Or AccountMaster.Joint = False) AndAlso CanView <> True Then
                        CurrentProcess = NextScreenToProcess
                        GetNextScreenToProcess()

                        ' If the skip lands on screen 4 and the signatories flag is YesInc, screen
                        ' 4 is skipped as well.
                        If NextScreenToProcess = 4 Then
                            If mvarSignatoriesProcess = Enums.EnumClass.AccountPrimaryScreenProcess.YesInc Then
                                CurrentProcess = NextScreenToProcess
                                GetNextScreenToProcess()
                            End If
                        End If
                        ' Only loan accounts also skip screen 3 when the nominees flag is YesInc.
                        If mvarBaseType = Enums.EnumClass.BaseTypeEnum.LoanAccounts Then
                            If NextScreenToProcess = 3 And mvarNomineesProcess = Enums.EnumClass.AccountPrimaryScreenProcess.YesInc Then
                                CurrentProcess = NextScreenToProcess
                                GetNextScreenToProcess()
                            End If
                        End If


                        ' CurrentProcess goes back to 1 so that the general screen stays current,
                        ' while NextScreenToProcess keeps the result of the skips.
                        CurrentProcess = 1
                    End If
                End If

                ' A base-type-11 account whose locker record is not joint skips exactly one
                ' following screen.
                If BaseType = 11 AndAlso LockerAccount.Joint = False Then
                    CurrentProcess = NextScreenToProcess
                    GetNextScreenToProcess()
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralDetailsRecord", gModuleName)
        End Try

    End Function
    Public Function GetChargesDetailsRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double) As Boolean
        ' True unless the account load fails; the screen logic below does not change the result.
        GetChargesDetailsRecord = True
        Try
            If GetRecord(dblAcNo) = False Then
                GetChargesDetailsRecord = False
                Exit Function
            End If
            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                ' Screen 14 is the charges screen.
                CurrentProcess = 14
                GetNextScreenToProcess()

                ' For base types 2 and 3, if the next screen is 15 and debit-interest processing
                ' is YesInc, screen 15 is skipped. LastProcess records 14, and CurrentProcess is
                ' put back to 14 afterwards so that the charges screen remains current.
                If BaseType = 2 Or BaseType = 3 Then
                    If NextScreenToProcess = 15 And DrIntProcess = Enums.EnumClass.AccountPrimaryScreenProcess.YesInc Then
                        LastProcess = 14
                        CurrentProcess = NextScreenToProcess
                        GetNextScreenToProcess()
                        CurrentProcess = 14
                    End If
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesDetailsRecord", gModuleName)
        End Try
    End Function
    Public Function GetPenalIntCalcRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double) As Boolean
        GetPenalIntCalcRecord = True
        Try
            If GetRecord(dblAcNo) = False Then
                GetPenalIntCalcRecord = False
                Exit Function
            End If
            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                ' After screen 18, base type 3 with AgClgIntProcess YesInc advances again from
                ' screen 19 directly, not from NextScreenToProcess.
                CurrentProcess = 18
                GetNextScreenToProcess()
                If BaseType = 3 Then
                    If AgClgIntProcess = Enums.EnumClass.AccountPrimaryScreenProcess.YesInc Then
                        CurrentProcess = 19
                        GetNextScreenToProcess()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPenalIntCalcRecord", gModuleName)
        End Try
    End Function
    Public Function GetTDLinkRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal dblAcNo As Double) As Boolean
        Dim pBATAvl As Boolean
        Dim pBAT As Short

        Try
            ' Resolves the base type exactly as GetDisbursementRecords does, leaving BaseType
            ' unchanged when gAcBAT returns False.
            pBATAvl = gAcBAT(dblAcNo)
            If pBATAvl = True Then
                pBAT = CShort(CmBaseType)
                BaseType = pBAT
            End If

            TDLink = New bTDLink
            ' Returns True whatever TDLink.GetRecord finds; only exceptions escape.
            GetTDLinkRecord = True

            With TDLink
                .GetRecord(dblAcNo)
            End With

            If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                ' Screen 13 is the TD-link screen.
                CurrentProcess = 13
                GetNextScreenToProcess()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDLinkRecord", gModuleName)
        End Try

    End Function

    Public Function GetIntPayDetails(ByVal dblAcNo As Double) As DataTable
        Try
            Dim MyRecord As New bInterestPaymentDetail
            ' Always asks for the AccountOperative rate type, whatever the account.
            GetIntPayDetails = MyRecord.GetList(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.AccountOperative)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntPayDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' strRtnOtherAcStr is filled only in the AccountOperative and AccountDebitRate branches; the
    ''' other branches leave the caller's table as passed.
    ''' </summary>
    Public Function GetInterestDetailsRecord(ByVal iMode As Enums.EnumClass.AccountGetOptionsEnum, ByVal intRateOpt As Enums.EnumClass.InterestRateTypeEnum, ByVal dblAcNo As Double, ByRef strRtnOtherAcStr As DataTable) As Boolean
        Dim RtnDate As Object
        Dim MyRecord As bInterestPaymentDetail
        Try
            MyRecord = New bInterestPaymentDetail
            ' All five rate and amount slabs are zeroed first, so values from an earlier call are
            ' cleared before this account's rates are read.
            If Not InterestRates Is Nothing Then
                With InterestRates
                    .Rate1 = 0
                    .Rate2 = 0
                    .Rate3 = 0
                    .Rate4 = 0
                    .Rate5 = 0
                    .Amount1 = 0
                    .Amount2 = 0
                    .Amount3 = 0
                    .Amount4 = 0
                    .Amount5 = 0
                End With
            End If


            Select Case intRateOpt
                Case Enums.EnumClass.InterestRateTypeEnum.AccountOperative
                    ' A failed load appends message Msg0079 plus a "|" separator to ErrorStr, so
                    ' several messages can build up in one string, and then returns False.
                    If GetRecord(dblAcNo) = False Then
                        GetInterestDetailsRecord = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0079") & "|"
                        Exit Function
                    End If
                    ' The branch's working date is the as-of date passed to the rate lookup below.
                    RtnDate = FetchWorkingDate(BranchCode)
                    If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                        CurrentProcess = 16
                        GetNextScreenToProcess()

                        ' For base type 2 with AgClgIntProcess YesInc, the sequence advances again
                        ' from screen 19 after screen 16.
                        If BaseType = 2 AndAlso AgClgIntProcess = Enums.EnumClass.AccountPrimaryScreenProcess.YesInc Then
                            CurrentProcess = 19
                            GetNextScreenToProcess()
                        End If
                    End If
                    ' The payment-detail list is fetched only when the operative rates load. If it
                    ' has rows, they are joined with "^" and "|" through GetStrings and checked
                    ' against the customer.
                    If InterestRates.GetRecord(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.AccountOperative, RtnDate) Then
                        strRtnOtherAcStr = MyRecord.GetList(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.AccountOperative)
                        If strRtnOtherAcStr.Rows.Count <> 0 Then
                            IsValidInterestDetails(CustomerNumber, Enums.EnumClass.InterestRateTypeEnum.AccountOperative, GetStrings(strRtnOtherAcStr, "^", "|"))
                        End If
                    End If

                Case Enums.EnumClass.InterestRateTypeEnum.AccountDebitRate
                    If GetRecord(dblAcNo) = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0079") & "|"
                        GetInterestDetailsRecord = False
                        Exit Function
                    End If
                    RtnDate = FetchWorkingDate(BranchCode)
                    ' Here the list is loaded before the rate lookup and whatever that lookup
                    ' returns, so an empty table can reach Rows.Count.
                    MyRecord = New bInterestPaymentDetail
                    strRtnOtherAcStr = MyRecord.GetList(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.AccountDebitRate)

                    If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                        ' Screen 15 is the debit-rate screen.
                        CurrentProcess = 15
                        GetNextScreenToProcess()
                    End If
                    If InterestRates.GetRecord(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.AccountDebitRate, RtnDate) Then
                        GetInterestDetailsRecord = True
                        If strRtnOtherAcStr.Rows.Count <> 0 Then
                            IsValidInterestDetails(CustomerNumber, Enums.EnumClass.InterestRateTypeEnum.AccountDebitRate, GetStrings(strRtnOtherAcStr, "^", "|"))
                        End If
                    End If
                Case Enums.EnumClass.InterestRateTypeEnum.DISBURSEMENTSCHEDULE
                    If GetRecord(dblAcNo) = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0079") & "|"
                        GetInterestDetailsRecord = False
                        Exit Function
                    End If
                    RtnDate = FetchWorkingDate(BranchCode)

                    If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                        ' The disbursement-schedule rate type maps to screen 19.
                        CurrentProcess = 19
                        GetNextScreenToProcess()
                    End If
                    If InterestRates.GetRecord(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.DISBURSEMENTSCHEDULE, RtnDate) Then
                        GetInterestDetailsRecord = True
                    End If

                ' Threshold and penal PLR rates share screen 17; the inner If chooses which rate
                ' type to load.
                Case Enums.EnumClass.InterestRateTypeEnum.ThresholdInterest, Enums.EnumClass.InterestRateTypeEnum.PenalPLRRate
                    If GetRecord(dblAcNo) = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0079") & "|"
                        GetInterestDetailsRecord = False
                        Exit Function
                    End If
                    RtnDate = FetchWorkingDate(BranchCode)
                    If iMode = Enums.EnumClass.AccountGetOptionsEnum.AccountGetAuthorise Then
                        CurrentProcess = 17
                        GetNextScreenToProcess()
                    End If
                    If intRateOpt = Enums.EnumClass.InterestRateTypeEnum.ThresholdInterest Then
                        If InterestRates.GetRecord(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.ThresholdInterest, RtnDate) Then
                            GetInterestDetailsRecord = True
                        End If
                    ElseIf intRateOpt = Enums.EnumClass.InterestRateTypeEnum.PenalPLRRate Then
                        If InterestRates.GetRecord(dblAcNo, Enums.EnumClass.InterestRateTypeEnum.PenalPLRRate, RtnDate) Then
                            GetInterestDetailsRecord = True
                        End If
                    End If
                Case Enums.EnumClass.InterestRateTypeEnum.PLRType
                    ' PLRType only loads the account and working date: no rate lookup, no screen
                    ' advance, and the failure message is not added.
                    If GetRecord(dblAcNo) Then
                        RtnDate = FetchWorkingDate(BranchCode)
                    End If
            End Select
            ' Set after the Select, so any branch that did not exit early returns True even when
            ' InterestRates.GetRecord returned False.
            GetInterestDetailsRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestDetailsRecord", gModuleName)

        Finally
            ' The local reference is cleared on both the success and exception paths.
            MyRecord = Nothing
        End Try
    End Function
    '/////////////////////////////////////////// Account Authorisation Methods End ///////////////////////////////////////////////
    Private Function GetCorrectionBatchID() As Integer
        Try
            Dim mybRunning As New bRunningNumbers
            Dim rType As Enums.EnumClass.RunningNumbersEnum
            rType = Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID
            ' Draws from the ChangeHistoryBatchID running-number series, converting the result to
            ' Integer.
            GetCorrectionBatchID = CInt(mybRunning.NextNumber(rType))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchID", gModuleName)
        End Try
    End Function


    Public Function GetUnAuthoListForAcClose(pBranachCode As Integer) As String

    End Function
    Private Function GetCustomerBaseType(lgCustNo As Integer) As Short
        Dim TempData2 As New DataTable
        Try

            Dim MyRecord As New CBSData.dCustomer
            With MyRecord
                ' The customer row is read through the data-layer dCustomer object, keyed by
                ' customer number.
                TempData2 = .GetRecord(lgCustNo)
            End With

            ' With no rows the function returns its default of 0. With a row, a DBNull BaseType
            ' also gives 0, otherwise the stored value is converted to Short.
            If TempData2.Rows.Count <> 0 Then
                GetCustomerBaseType = CShort(IIf(IsDBNull(TempData2.Rows(0).Item("BaseType")), 0, TempData2.Rows(0).Item("BaseType")))

            End If
        Catch ex As Exception
            ' Conversion or data-access errors are wrapped and rethrown like those of the public
            ' loaders.
            Throw LANVOVEXError(ex, "GetCustomerBaseType", gModuleName)
        End Try


    End Function


End Class
