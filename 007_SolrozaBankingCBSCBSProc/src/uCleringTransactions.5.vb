' Supports the clearing-voucher part of day-end and authorisation. It reads unauthorised, locked
' and postable clearing rows through dClearingTransactions, authorises or rejects one clearing
' voucher, and posts clearing-type totals to the clearing GL account through uDailyTransactions.
' PassTrn and RejectTrn share objTrans, rsMain and drMain on the instance. Each one reloads the
' record with GetRecord, loads it into fields with FillProperties, changes the fields, then writes
' them back with FillRs and InsertUpdateRecord, so those calls must stay in that order. Before
' calling either method, the caller sets Supervisor and AuthorisationNode, and RejectCode for a
' rejection, because both methods read these values before the reload. Check failures come back as
' a False result with ErrorStr set, while exceptions are wrapped by LANVOVEXError and rethrown.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class uCleringTransactions
        Inherits BusinessCommon

#Region "Class Variables"

    'Authorisation Life Cycle Related fields

#End Region


    ''' <summary>
    ''' Builds one string for all unauthorised clearing groups of the branch, ending each row with
    ''' "|" and separating fields with "^". When the data layer returns no rows, the result is "".
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByRef EnForPosting_Cr As Solroza.Banking.CBS.Enums.EnumClass.ClearingPostCreditEnum) As String
        Dim rsTemp As DataTable = New DataTable
        Dim objVoucher As Solroza.Banking.CBS.CBSData.dClearingTransactions = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
        Dim StrGetUnAuthorisedListForDayEnd As String
        Try
            GetUnAuthorisedListForDayEnd = ""
            objVoucher = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
            rsTemp = objVoucher.GetUnAuthorisedListForDayEnd(lgBranchId, EnForPosting_Cr)
            If Not rsTemp.Rows.Count = 0 Then
                StrGetUnAuthorisedListForDayEnd = ""
                Dim dRow As DataRow
                ' Example: a row with a date, the Normal clearing type, TotalAmount 1500.5 and 3
                ' vouchers gives "date^Normal Clearing^1500.50^3|".
                For Each dRow In rsTemp.Rows
                    ' A null trndate adds no field, and neither does a clgtype that is zero,
                    ' negative or not matched by the Select. A row can therefore carry fewer "^"
                    ' fields, so a parser cannot rely on fixed positions.
                    If Not IsDBNull(dRow.Item("trndate")) Then StrGetUnAuthorisedListForDayEnd &= dRow.Item("TrnDate") & "^"
                    If dRow.Item("clgtype") > 0 Then

                        Select Case Val(dRow.Item("clgtype"))
                            Case EnumClearingTypes.Normal
                                StrGetUnAuthorisedListForDayEnd &= "Normal Clearing^"
                            Case EnumClearingTypes.Second
                                StrGetUnAuthorisedListForDayEnd &= "Clearing Type-2^"
                            Case EnumClearingTypes.HighValue
                                StrGetUnAuthorisedListForDayEnd &= "HighValue^"
                            Case EnumClearingTypes.Instrument
                                StrGetUnAuthorisedListForDayEnd &= "Instrument^"
                            Case EnumClearingTypes.Special
                                StrGetUnAuthorisedListForDayEnd &= "Special^"
                        End Select
                    End If
                    StrGetUnAuthorisedListForDayEnd &= Support.Format(dRow.Item("TotalAmount"), "0.00") & "^"
                    StrGetUnAuthorisedListForDayEnd &= dRow.Item("totalvouchers") & "|"
                Next
                GetUnAuthorisedListForDayEnd = StrGetUnAuthorisedListForDayEnd
            End If
            rsTemp = Nothing
            objVoucher = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes False as the third argument to the data layer. It returns Nothing instead of an empty
    ''' table, so callers must test for Nothing before reading Rows.
    ''' </summary>
    Public Function GetLockTransactionsList(ByVal BranchID As Integer, ByRef EnForPosting_Cr As Solroza.Banking.CBS.Enums.EnumClass.ClearingPostCreditEnum) As DataTable
        Dim rsTemp As DataTable = New DataTable
        Dim objVoucher As Solroza.Banking.CBS.CBSData.dClearingTransactions = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
        Try
            objVoucher = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
            rsTemp = objVoucher.GetLockTransactionsList(BranchID, EnForPosting_Cr, False)
            If Not rsTemp.Rows.Count = 0 Then
                Return rsTemp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockTransactionsList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises one clearing voucher, found by branch, record number and date, using the
    ''' Supervisor and AuthorisationNode already set on this instance as the authoriser. Any failed
    ''' check sets ErrorStr to a message ending in "|" and jumps to ErrorLine, returning False
    ''' without saving. Any non-Nothing vGlobalAutho only sets blnSpecialManagementVoucherAuth.
    ''' </summary>
    Public Function PassTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal TranDate As Object, Optional ByRef vGlobalAutho As Object = Nothing) As Boolean
        Try
            Dim lngLastSuprID As Integer
            Dim Success As Boolean
            Dim lngPLevel As Decimal
            Dim mvarLedBal As Decimal
            Dim mvarClrBal As Decimal
            Dim CashLimit As Decimal
            Dim oPLevel As bPassingLevel

            Dim objUser As bUsers
            Dim lngUsersPLevel As Integer
            Dim lngBranchGrade As Integer
            Dim lngSLastNode As Short
            Dim blnSpecialManagementVoucherAuth As Boolean = False

            PassTrn = False : blnPass = False : blnReject = False : blnSamePassingUsr = False
            blnSpecialManagementVoucherAuth = False
            If Not IsNothing(vGlobalAutho) Then blnSpecialManagementVoucherAuth = True

            ' Captured before the record is reloaded, so the authoriser given by the caller is the
            ' one written into mvarSupervisor and mvarAuthorisationNode after the checks, whatever
            ' FillProperties loads.
            lngLastSuprID = Me.Supervisor
            lngSLastNode = Me.AuthorisationNode

            blnPass = True
            mvarLedBal = Me.mvarLoanRecPrinciple
            mvarClrBal = Me.mvarLoanRecCharges
            CashLimit = Me.mvarLoanRecInterest
            lngPLevel = Me.mvarLoanRecPenal

            ' objTrans is created only when missing and is kept on the instance. RejectTrn sets it
            ' back to Nothing after its save, so both methods test it first.
            If objTrans Is Nothing Then objTrans = New Solroza.Banking.CBS.CBSData.dClearingTransactions
            rsMain = objTrans.GetRecord(RecordNo, TranDate, BranchID)
            If rsMain.Rows.Count = 0 Then
                PassTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0259") & "|"
                GoTo ErrorLine
            Else
                drMain = rsMain.Rows(0)
                FillProperties()
            End If

            ' The checks run in this order: record found, not already authorised, not cleared,
            ' maker different from authoriser, then the user and amount limits.
            If mvarAuthorised = AuthorisedEnum.Authorised Then
                PassTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0260") & "|"
                GoTo ErrorLine
            End If

            If mvarStatus = TransactionStatusEnum.Cleared Then
                PassTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0261") & "|"
                GoTo ErrorLine
            End If

            ' The voucher's operator cannot authorise it; the loaded operator id is compared with
            ' the captured supervisor id.
            If mvarOperator = lngLastSuprID Then
                PassTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0262") & "|"
                GoTo ErrorLine
            End If

            'Fetching the Passing Level of the Authorising User
            objUser = New bUsers
            Success = objUser.GetRecord(lngLastSuprID)
            If Not Success Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0263") & "|"
                PassTrn = False
                GoTo ErrorLine
            End If
            lngUsersPLevel = objUser.PassingLevel

            'Fetching the Passing Level of the Initiator/Operator
            Success = objUser.GetRecord(Operator_Renamed)
            If Success Then
                ' Fails when the authoriser's passing level number is greater than the operator's,
                ' e.g. authoriser 3 and operator 2 gives Msg0264. If the operator's user record is
                ' not found, this check is skipped.
                If lngUsersPLevel > objUser.PassingLevel Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0264") & "|"
                    PassTrn = False
                    GoTo ErrorLine
                End If
            End If
            objUser = Nothing

            oPLevel = New bPassingLevel

            lngBranchGrade = New Solroza.Banking.CBS.CBSData.dBranchMaster().GetBranchGrade(mvarBranchCode)
            'Fetching the Cash Passing Limit

            'Fixed- CashLimit from the passing level table that is common and independent at user level
            'Based on the limit specified for the different types of Loans and the disbursements Deno
            Success = oPLevel.GetRecord(CInt(basEnum.PassingLimitType.CashLimit), lngBranchGrade, mvarCurrencyCode)
            ' The cash-limit row is looked up by the CashLimit type, branch grade and currency.
            ' PassingLimit is indexed by the voucher's CrDr, so the two sides can carry different
            ' limits. With no such row, this check is skipped.
            If Success Then
                If Me.Amount > oPLevel.PassingLimit(CShort(Me.CrDr)) Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0265"), oPLevel.PassingLimit(CShort(Me.CrDr))) & "|"
                    PassTrn = False
                    GoTo ErrorLine
                End If
            End If

            ' The second limit comes from the row for the authoriser's own passing level. The
            ' comparison is strict, so an amount equal to the limit passes. An amount of 60000
            ' against a limit of 50000 fails with Msg0266 showing 50000.
            Success = oPLevel.GetRecord(lngUsersPLevel, lngBranchGrade, mvarCurrencyCode)
            Dim decPassingLimit As Decimal = CDec(oPLevel.PassingLimit(CShort(Me.CrDr)))
            If Me.Amount > decPassingLimit Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0266"), decPassingLimit) & "|"
                PassTrn = False
                GoTo ErrorLine
            End If

            ' Only after every check passes are the authoriser, node, current time and Authorised
            ' state set on the fields that FillRs copies into rsMain.
            mvarSupervisor = lngLastSuprID
            mvarAuthorisationNode = lngSLastNode

            mvarAuthorisationTime = Now
            mvarAuthorised = AuthorisedEnum.Authorised

            ' Together these two conditions run setLoanRecValues for every Paid_Loan voucher,
            ' whether or not vGlobalAutho was given.
            If blnSpecialManagementVoucherAuth = True And Me.VoucherType = VoucherTypesEnum.Paid_Loan Then
                setLoanRecValues()
            End If

            If blnSpecialManagementVoucherAuth = False And Me.VoucherType = VoucherTypesEnum.Paid_Loan Then
                setLoanRecValues()
            End If

            ' drMain is pointed back at the loaded row so that FillRs writes into it;
            ' InsertUpdateRecord then saves rsMain.
            drMain = rsMain.Rows(0)
            FillRs()
            Success = objTrans.InsertUpdateRecord(rsMain)
            If Not Success Then
                PassTrn = False
                ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0267"), mvarAuto)
            Else
                ' For Paid_Loan vouchers, the loan's shadow values are updated with the four
                ' recovery amounts, and the disbursement schedule is marked only if that update
                ' succeeds. A failure in either step returns False with Msg0267, which names
                ' mvarAuto.
                If Me.VoucherType = VoucherTypesEnum.Paid_Loan Then

                    Success = objTrans.UpdateShadowValuesInLoan(1, Me.mvarAcNo, Me.mvarLoanRecPrinciple, Me.mvarLoanRecInterest, Me.mvarLoanRecCharges, Me.mvarLoanRecPenal)
                    If Success Then Success = MarkUsedAmountInDisbSchd(1)
                End If
                PassTrn = Success
                If Not Success Then ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0267"), mvarAuto) & "|"
                ' The loan recovery amounts are zeroed once the voucher row is saved, so a later
                ' call on this instance cannot reuse them.
                Me.mvarLoanRecCharges = 0
                Me.mvarLoanRecPenal = 0
                Me.mvarLoanRecPrinciple = 0
                Me.mvarLoanRecInterest = 0

                mvarLedBal = 0
                mvarClrBal = 0
                CashLimit = 0
                lngPLevel = 0
            End If
            blnPass = False : blnReject = False : blnSamePassingUsr = False

' Every failed check lands here with the result still False; the Finally block below still runs.
ErrorLine:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrn", g_modName)
        Finally

            ' Repeating the reset in Finally leaves blnPass, blnReject and blnSamePassingUsr False
            ' after every return and every exception.
            blnPass = False : blnReject = False : blnSamePassingUsr = False

        End Try
    End Function

    ''' <summary>
    ''' Rejects one clearing voucher that is neither authorised nor in status 1. It reloads the
    ''' record, applies the caller-set RejectCode, Supervisor and AuthorisationNode, marks it
    ''' Authorised and Cleared with the current time, and saves it. It returns False with ErrorStr
    ''' set when the record is missing, a state check fails or the save fails, and unlike PassTrn
    ''' these messages have no trailing "|".
    ''' </summary>
    Public Function RejectTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal TranDate As Object) As Boolean
        Try
            Dim blnDone As Boolean
            blnDone = False : blnPass = False : blnReject = False
            Dim lngSLastSupr As Integer
            Dim lngSLastNode As Short
            Dim shoRejectCode As Short

            ' The values kept in these locals are Supervisor and AuthorisationNode, since those
            ' are assigned last.
            lngSLastSupr = Me.CorrectionAuthoriser
            lngSLastNode = Me.CorrectionNode
            lngSLastSupr = Me.Supervisor
            lngSLastNode = Me.AuthorisationNode
            shoRejectCode = Me.RejectCode

            If objTrans Is Nothing Then objTrans = New Solroza.Banking.CBS.CBSData.dClearingTransactions

            rsMain = objTrans.GetRecord(RecordNo, TranDate, BranchID)
            If rsMain.Rows.Count = 0 Then
                RejectTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0259")
                GoTo ErrorLine
            Else
                drMain = rsMain.Rows(0)
                FillProperties()
            End If

            If mvarAuthorised = AuthorisedEnum.Authorised Then
                RejectTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0260")
                GoTo ErrorLine
            End If

            If mvarStatus = 1 Then
                RejectTrn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0261")
                GoTo ErrorLine
            End If

            ' These are written after the reload, so the saved row carries the caller's rejection
            ' code and authoriser.
            Me.RejectCode = shoRejectCode
            Me.Supervisor = lngSLastSupr
            Me.AuthorisationNode = lngSLastNode
            Me.AuthorisationTime = Now
            Me.Authorised = AuthorisedEnum.Authorised
            Me.Status = TransactionStatusEnum.Cleared

            drMain = rsMain.Rows(0)
            FillRs()
            blnDone = objTrans.InsertUpdateRecord(rsMain)
            If Not blnDone Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0268")
            Else
                'Update the data to Reset Marker LoanPaymentFromSalaryDue Table
                If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "MELLETIA" Then
                    ' This runs only when the BankShortName setting, uppercased and with a missing
                    ' value treated as empty, equals the literal checked. For this voucher's date,
                    ' record number and branch, it sets ReceivedInd to 9 on
                    ' LoanPaymentFromSalaryDue rows whose ReceivedCrDr is 2. The SQL is built by
                    ' concatenation, with the date formatted by GetDateStringForSQL.
                    Dim dLDetails As Solroza.Banking.CBS.CBSData.dLoanDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails
                    dLDetails.executeQueryNew("Update LoanPaymentFromSalaryDue  Set ReceivedInd=9 where RefDate='" & dLDetails.GetDateStringForSQL(TranDate) & "'  and ReceivedCrDr=2 and RefAuto=" & RecordNo & " and RefBranchCode=" & BranchID & "", True, basEnum.LoanPaymentScheduleFlag.ReceivedInd_TransactionsWithdrawn)
                End If

            End If
            RejectTrn = blnDone
            ' objTrans and rsMain are released only on the path that reaches the save; early exits
            ' to ErrorLine keep them.
            objTrans = Nothing
            rsMain = Nothing

ErrorLine:
            ' blnReject is cleared on both the saved and failed paths, but an exception skips this
            ' line.
            blnReject = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts one system-generated voucher to the clearing GL account for each clearing type 1 to 6
    ''' whose vTotClgChg entry is non-zero, taking the amount from vTotClgAmt at the same index.
    ''' Both arguments must therefore be indexable from 1 through 6. lngAuto, dblClgGlAcno and
    ''' bytBaseType return values from the last voucher posted.
    ''' </summary>
    Public Function Generate_GL_Voucher(ByVal vTotClgChg As Object, ByVal vTotClgAmt As Object, Optional ByRef lngAuto As Long = 0, Optional ByRef dblClgGlAcno As Double = 0, Optional ByRef bytBaseType As Byte = 0) As Boolean
        Dim iCount As Short
        Dim rsBP As Solroza.Banking.CBS.CBSProc.bBankParameters = New Solroza.Banking.CBS.CBSProc.bBankParameters

        Dim cities As bCities = New bCities
        Dim rsBm As bBranchMaster = New bBranchMaster
        Dim intCityCode As Short
        Dim dClearingGlacno As Double
        Dim Narration As String
        Dim lgworkingdate As Object
        Try
            ' The result starts as True, so the method returns True when no type is posted.
            ' Otherwise it is False when any insert fails.
            Dim blnDone As Boolean = True
            Dim blnAllDone As Boolean = True

            If objDlyPost Is Nothing Then objDlyPost = New uDailyTransactions


            rsBP = New Solroza.Banking.CBS.CBSProc.bBankParameters
            cities = New bCities
            rsBm = New bBranchMaster
            ' The GL account follows the branch's city: the city's nodal branch uses ClearingGLAc
            ' and every other branch uses HOClearingGLAc. If the branch or city lookup fails,
            ' dClearingGlacno stays 0.
            If rsBm.GetRecord(Me.BranchCode) Then
                intCityCode = rsBm.CityCode
                lgworkingdate = rsBm.WorkingDate
            End If

            If Not intCityCode <= 0 Then
                If cities.GetRecord(intCityCode) Then
                    If cities.NodalBranchCode = BranchCode Then
                        dClearingGlacno = cities.ClearingGLAc
                    Else
                        dClearingGlacno = cities.HOClearingGLAc
                    End If
                End If
            End If


            cities = Nothing
            rsBm = Nothing

            If rsBP.GetRecord() Then
                ' Narration labels each type by index, e.g. iCount 3 gives "3- High Value", which
                ' is placed into Msg0269 as the Particulars.
                For iCount = 1 To 6

                    Narration = CStr(iCount) & "- Normal"
                    If iCount = 2 Then Narration = CStr(iCount) & "-  Second"
                    If iCount = 3 Then Narration = CStr(iCount) & "- High Value"
                    If iCount = 4 Then Narration = CStr(iCount) & "- Instrument"
                    If iCount = 5 Then Narration = CStr(iCount) & "- Special"
                    If iCount = 6 Then Narration = CStr(iCount) & "- Return"

                    ' The non-zero test uses vTotClgChg while the posted amount uses vTotClgAmt.
                    ' With vTotClgChg(2)=4 and vTotClgAmt(2)=12000, one voucher of 12000 is posted
                    ' labelled "2-  Second". If the account lookup fails, the type is skipped and
                    ' the result is unchanged.
                    If vTotClgChg(iCount) <> 0 Then
                        If objDlyPost.Accounts Is Nothing Then objDlyPost.Accounts = New bAccounts
                        If objDlyPost.Accounts.GetRecord(dClearingGlacno, Nothing, 0, 0, True, True) Then

                            With objDlyPost
                                .InitTrn()
                                .BranchCode = Me.BranchCode
                                .AcNo = dClearingGlacno
                                dblClgGlAcno = dClearingGlacno
                                .AcType = .Accounts.AcType
                                bytBaseType = .Accounts.BaseType
                                .Amount = CDec(vTotClgAmt(iCount))
                                .TrnDate = lgworkingdate
                                .CrDr = 5
                                .TrnType = 2
                                .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0269"), Narration)
                                .Status = 0
                                .VoucherType = 1
                                .VoucherTakenFrom = 182
                                ' Both Supervisor and Operator of the posted voucher are taken
                                ' from this instance's Operator_Renamed.
                                .Supervisor = Operator_Renamed
                                .Operator_Renamed = Operator_Renamed
                                .EntryNode = Me.EntryNode
                                .SystemGenerated = 1
                                .DenominationFlag = 1

                                .ClearingDetails.ClearingType = iCount

                                .TrnProcessType = 5
                                ' A failed insert sets blnAllDone to False, but the loop goes on
                                ' to the next type. The PostCreditEvent with Msg0270 is raised
                                ' only for types that saved, and lngAuto is overwritten on each
                                ' pass.
                                blnDone = .InsertUpdateRecord(1)
                                If Not blnDone Then blnAllDone = False
                                lngAuto = .Auto_Renamed
                                If blnDone Then
                                    strEventMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0270"), iCount, vTotClgChg(iCount), vTotClgAmt(iCount))
                                    RaiseEvent PostCreditEvent(strEventMsg)
                                End If
                                strEventMsg = ""
                            End With
                        End If
                    End If
                Next
            End If



            Generate_GL_Voucher = blnAllDone

            rsBP = Nothing
            cities = Nothing
            rsBm = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Generate_GL_Voucher", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes iClgType to the data layer only when it is given, and returns Nothing rather than an
    ''' empty table.
    ''' </summary>
    Public Function GetIndividualListForPosting_Cr(ByVal Posting_Cr As Solroza.Banking.CBS.Enums.EnumClass.ClearingPostCreditEnum, ByVal lgBranchId As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing) As DataTable
        Dim objClearingVchr As Solroza.Banking.CBS.CBSData.dClearingTransactions = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
        Dim rsTemp As DataTable = New DataTable
        Try
            objClearingVchr = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
            If IsNothing(iClgType) Then
                rsTemp = objClearingVchr.GetIndividualListForPosting_Cr(Posting_Cr, lgBranchId, vrClgDate)
            Else
                rsTemp = objClearingVchr.GetIndividualListForPosting_Cr(Posting_Cr, lgBranchId, vrClgDate, iClgType)
            End If
            If Not rsTemp.Rows.Count = 0 Then
                Return rsTemp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndividualListForPosting_Cr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the data-layer call by which of iClgType and lgAutoNo are given, leaving out the
    ''' missing ones. Unlike the other list methods, it returns the data layer's table as is, so an
    ''' empty table is not turned into Nothing.
    ''' </summary>
    Public Function GetListForPosting_Cr(ByVal Posting_Cr As Solroza.Banking.CBS.Enums.EnumClass.ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef lgAutoNo As Object = Nothing) As DataTable
        Dim dtClgTrn As Solroza.Banking.CBS.CBSData.dClearingTransactions = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
        Try
            dtClgTrn = New Solroza.Banking.CBS.CBSData.dClearingTransactions()
            If IsNothing(iClgType) Then
                If IsNothing(lgAutoNo) Then
                    Return dtClgTrn.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate)
                Else
                    Return dtClgTrn.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate, , lgAutoNo)
                End If
            Else
                If Not IsNothing(iClgType) Then
                    If IsNothing(lgAutoNo) Then
                        Return dtClgTrn.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate, iClgType)
                    Else
                        Return dtClgTrn.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate, iClgType, lgAutoNo)
                    End If

                End If
            End If
            dtClgTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPosting_Cr", g_modName)
        End Try
    End Function


End Class
