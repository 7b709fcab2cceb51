' Validates a clearing transaction before it is accepted. IsValid is the entry point: it checks
' the account, then runs isValidGeneral for the field, branch, bank, cheque and operator rules.
' When CreditMultiIndicator is 1 it also runs IsValidMultipleCredit over the multiple-credit
' collection, and for base types 2 and 3 it applies the new-period and first-entry rules. Failures
' pile up in ErrorStr as messages each ending in "|", while WarningMsg carries a notice that does
' not fail validation. Lookups along the way fill mvarBankName, mvarClgBrName, mvarGovtHdName,
' mvarGovtSubHdName and WorkingDate for later use. Every method wraps any exception with
' LANVOVEXError, its own name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.dClearingTransactions
Imports Solroza.Banking.CBS.DBSQLUtility
Imports System.data.OleDb
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System
Imports System.Transactions

Partial Public Class bClearingTransactions

    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to LANVOVEXError in each Catch block so that wrapped errors name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClearingTransactions"


    ''' <summary>
    ''' Returns False if any check fails. An account failure jumps straight to the result, skipping
    ''' the rest. ChkMultipleCr is only passed on to IsValidMultipleCredit, where a non-Nothing
    ''' value also turns on the check of the credit total against Amount.
    ''' </summary>
    Public Function IsValid(Optional ByRef ChkMultipleCr As Object = Nothing) As Boolean
        Try

            Dim mvarBaseType As Short
            Dim tmpOK As Boolean

            ' isValidGeneral clears ErrorStr again, so when the account check passes, only
            ' messages from that call onward reach the caller.
            ErrorStr = ""
            WarningMsg = ""

            tmpOK = True

            ' A deposit number of 0 validates the plain account, and a positive one validates that
            ' deposit under the account. A negative deposit number matches neither branch, so no
            ' account check runs.
            If mvarDepositNumber = 0 Then
                If Not Me.IsValidAccount(mvarAcno, Nothing) Then tmpOK = False : GoTo InvalidStatus
            ElseIf mvarDepositNumber > 0 Then
                If Not Me.IsValidAccount(mvarAcno, mvarDepositNumber) Then tmpOK = False : GoTo InvalidStatus
            End If


            ' A general failure does not jump, so the multiple-credit and base-type checks still
            ' run and add their own messages.
            If Not Me.isValidGeneral() Then
                tmpOK = False
            End If

            ' Only an indicator of exactly 1 triggers the multiple-credit checks. Without
            ' ChkMultipleCr, only each item is validated; with it, the items must also add up to
            ' Amount.
            If Me.CreditMultiIndicator = 1 Then
                If IsNothing(ChkMultipleCr) Then
                    If Not IsValidMultipleCredit() Then
                        tmpOK = False
                    End If
                ElseIf Not IsNothing(ChkMultipleCr) Then
                    If Not IsValidMultipleCredit(ChkMultipleCr) Then
                        tmpOK = False
                    End If
                End If
            End If

            ' Base types 2 and 3 get two more rules, each using the account type, amount and
            ' currency. One applies during a new accounting period and one to the account's first
            ' transaction. Each can fail on its own, and neither stops the other.
            mvarBaseType = Me.gBaseType(Acno)
            If mvarBaseType = 2 Or mvarBaseType = 3 Then

                If isNewAcPeriod() Then
                    If Not isTrnValidDuringNewAcPeriod(Me.gAccountType(Acno), Me.Amount, mvarCurrencyCode) Then tmpOK = False
                End If

                If Me.IsFirstTrnEntryofTheAc(Me.Acno) Then
                    If Not isTrnValidForFirstEntry(Me.gAccountType(Acno), Me.Amount, Me.CurrencyCode) Then tmpOK = False
                End If

            End If

InvalidStatus:
            IsValid = tmpOK

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Collects as many failures as it can into ErrorStr instead of stopping at the first one. It
    ''' jumps straight to the result only on a system lock, maintenance mode, a zero voucher type or
    ''' source, a failed IsDateValidCLG check, a correction-operator failure or a duplicate booking.
    ''' On the way it fills WorkingDate and the looked-up names.
    ''' </summary>
    Private Function isValidGeneral() As Boolean

        Dim assigned As Boolean = True
        Dim tmpOK As Boolean

        Dim ClgExpiryDt As Object = ""
        Dim tmpHighValueAmt As Decimal

        Dim tmpMessage As String
        Dim tmpCityCode As Short

        Dim branchObject As bBranchMaster
        Dim clearingBankObject As bClearingBanks
        Dim clearingBranchObject As bClearingBranches
        Dim governmanetHeadObject As bGovernmentHead
        Dim governmanetSubHeadObject As bGovernmentSubHead

        Try

            ' Names are cleared first so that a failed lookup leaves them empty rather than
            ' holding values from an earlier call.
            mvarBankName = ""
            mvarClgBrName = ""
            mvarGovtHdName = ""
            mvarGovtSubHdName = ""
            Me.ErrorStr = ""
            tmpMessage = ""

            If Me.BranchCode = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0297") & "|"
                assigned = False
            End If


            If Me.BranchCode > 0 Then
                ' This working date is the reference date later handed to IsDateValidCLG.
                Me.WorkingDate = Me.FetchWorkingDate(Me.BranchCode)
                If IsDateNull(Me.WorkingDate) Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0296") & "|"
                    assigned = False
                End If
            End If

            'Acno
            If Me.Acno = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0298") & "|"
                assigned = False
            End If

            'Amount
            If Me.Amount = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0299") & "|"
                assigned = False
            End If

            'Cr/Dr
            If Me.CrDr < 1 Or Me.CrDr > 6 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0300") & "|"
                assigned = False
            End If

            branchObject = New bBranchMaster

            ' The branch record supplies the city code, the clearing presentation date and the
            ' high-value threshold. If BranchCode is 0 or the lookup fails, these keep their
            ' defaults. The bank lookups then use city 0, and the threshold checks do nothing
            ' because they need a threshold above 0.
            With branchObject

                If Me.BranchCode > 0 Then
                    tmpOK = .GetRecord(Me.BranchCode)
                    If Not tmpOK Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0274") & "|"
                        assigned = False
                    Else
                        tmpCityCode = .CityCode
                        ClgExpiryDt = .ClgPresentationDt
                        tmpHighValueAmt = .HighValueClgAmount

                        ' A locked branch or one in maintenance mode ends validation at once.
                        If .SystemLock <> 0 Then
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0301") & "|"
                            assigned = False
                            GoTo InvalidStatus
                        End If

                        If .MaintainanceMode <> 0 Then
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0302") & "|"
                            assigned = False
                            GoTo InvalidStatus
                        End If
                    End If
                End If

            End With

            ' For Transfer clearing the amount must reach the threshold. With a threshold of
            ' 200000, an amount of 150000 fails. For other types, an amount at or above the
            ' threshold only sets WarningMsg. A threshold of 0 turns off both checks.
            If Me.ClgType = ClearingType.None Then
                assigned = False
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0303") & "|"
            ElseIf Me.ClgType = ClearingType.Transfer Then
                If Me.Amount < tmpHighValueAmt And tmpHighValueAmt > 0 Then
                    assigned = False
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0304") & "|"
                End If
            Else
                If Me.Amount >= tmpHighValueAmt And tmpHighValueAmt > 0 Then
                    Me.WarningMsg = "Warning:High Value Amount Cheque"
                    Me.WarningMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg0305")
                End If
            End If

            If Me.BankCode = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0306") & "|"
                assigned = False
            End If

            Dim tmpSelfBankCode As Short
            ' The bank must exist for the branch's city, and it may not be the bank's own code
            ' when getSelfBankCode returns a positive code for that city.
            If Me.BankCode > 0 And Me.BranchCode > 0 Then

                clearingBankObject = New bClearingBanks()

                If Not clearingBankObject.GetRecordByCity_BankCode(tmpCityCode, Me.BankCode) Then
                    Me.ErrorStr = Me.ErrorStr & "Given Clearing Bank Not Found.|"
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0307") & "|"
                    assigned = False
                Else
                    mvarBankName = Trim(clearingBankObject.Name)

                    tmpSelfBankCode = Me.getSelfBankCode(tmpCityCode)
                    If tmpSelfBankCode > 0 Then
                        If Me.BankCode = tmpSelfBankCode Then
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0308") & "|"
                            assigned = False
                        End If
                    End If
                End If

            End If

            ' This check runs whenever BankCode is positive, even when BranchCode is 0, in which
            ' case it looks up city 0.
            If Me.BankCode > 0 Then

                clearingBranchObject = New bClearingBranches()

                If Not clearingBranchObject.GetRecordByCity_Bank_BrCode(tmpCityCode, Me.BankCode, Me.ClgBranch) Then
                    assigned = False
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0310") & "|"
                Else
                    mvarClgBrName = clearingBranchObject.Name
                    ' ClearingApplicable holds one digit per clearing type, and the character at
                    ' position ClgType is read. For example, "1101" with ClgType 3 gives "0", so
                    ' the check fails. A position past the end gives an empty string, whose Val is
                    ' 0, so that fails too. Return cheques skip this check.
                    If Me.ClgType <> ClearingType.ReturnCheque Then
                        If Val(Mid(clearingBranchObject.ClearingApplicable, Me.ClgType, 1)) = 0 Then 'Clearing
                            assigned = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0311") & "|"
                        End If
                    End If
                End If

            End If

            ' A zero voucher type or voucher source stops validation, because the cheque and
            ' voucher-type rules below depend on both values.
            If Me.VoucherType = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0312") & "|"
                assigned = False : GoTo InvalidStatus
            End If

            If Me.VoucherTakenFrom = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0313") & "|"
                assigned = False : GoTo InvalidStatus
            End If

            ' Self cheques taken from the SB module need no cheque number and no cheque date.
            If Me.VoucherType = VoucherTypesEnum.SelfCheque And Me.VoucherTakenFrom = ModuleTypesEnum.SBModule Then
                'nothing required
            Else
                If Me.ChequeNumber = 0 Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0314") & "|"
                    assigned = False
                End If
            End If

            If Me.VoucherType = VoucherTypesEnum.SelfCheque And Me.VoucherTakenFrom = ModuleTypesEnum.SBModule Then
                'nothing required
            Else
                If IsDateNull(Me.ChequeDate) Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0315") & "|"
                    assigned = False
                End If
            End If

            Dim tmpErrorStr As String
            ' A cheque dated after the branch's presentation date fails. Otherwise IsDateValidCLG
            ' checks the date against the working date and returns its own message text, which is
            ' appended as given before validation stops.
            If Not IsDateNull(Me.ChequeDate) Then
                If IsDateNull(ClgExpiryDt) Then
                    assigned = False
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0316") & "|"
                Else
                    If CDate(Me.ChequeDate) > CDate(ClgExpiryDt) Then
                        assigned = False
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0317") & "|"
                    ElseIf Not IsDateValidCLG(CDate(Me.ChequeDate), CDate(Me.WorkingDate), tmpErrorStr, 0) Then
                        assigned = False
                        Me.ErrorStr = Me.ErrorStr + tmpErrorStr : GoTo InvalidStatus
                    End If
                End If
            End If

            If Me.EntryNode = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0319") & "|"
                assigned = False
            End If

            ' A cash withdrawal needs a valid government head, a valid sub-head and RefDesc. A
            ' party name is needed for a cash withdrawal but not for an inter-branch GL entry. An
            ' inter-branch GL entry instead needs UtilServiceType, whose description is fetched
            ' through gStatisticsDescr.
            If Me.VoucherType = VoucherTypesEnum.CashWithdrawal Or Me.VoucherType = VoucherTypesEnum.InterBranchWithGLAccountEntry Then

                If Me.VoucherType = VoucherTypesEnum.CashWithdrawal Then
                    If Me.GovtHead = 0 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0320") & "|"
                        assigned = False
                    End If

                    If Me.GovtHead > 0 Then

                        governmanetHeadObject = New bGovernmentHead
                        With governmanetHeadObject
                            If .GetRecord(Me.GovtHead, Nothing) Then
                                mvarGovtHdName = Trim(.Discription)
                            Else
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0321") & "|"
                                assigned = False
                            End If
                        End With

                    End If

                    If Me.GovtSubHead = 0 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0322") & "|"
                        assigned = False
                    End If

                    If Me.GovtSubHead > 0 Then

                        governmanetSubHeadObject = New bGovernmentSubHead
                        With governmanetSubHeadObject

                            If .GetRecord(Me.GovtSubHead, Nothing) Then
                                mvarGovtSubHdName = Trim(.Descr)
                            Else
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0323") & "|"
                                assigned = False
                            End If

                        End With

                    End If

                    If Me.RefDesc = "" Then
                        assigned = False
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0324") & "|"
                    End If

                End If

                If Me.PartyName = "" And Me.VoucherType <> VoucherTypesEnum.InterBranchWithGLAccountEntry Then
                    assigned = False
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0326") & "|"
                End If

                If Me.VoucherType = VoucherTypesEnum.InterBranchWithGLAccountEntry Then
                    If Me.UtilServiceType = 0 Then
                        assigned = False
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0327") & "|"
                    Else
                        mvarUtilServiceTypeDescr = Me.gStatisticsDescr(Enums.iEnumClass.spStatictics.STTYUTILTYPE, Me.UtilServiceType)
                    End If
                End If

            End If

            ' The correction operator must exist, and that operator's passing level may not exceed
            ' the entering operator's. If OperatorID is not found, the level comparison is
            ' skipped.
            If Me.TrnProcessType = TransProcessEnum.Correction Then

                Dim userObject As New bUsers()
                Dim correctionOperationPassingLevel As Integer
                Dim operationPassingLevel As Integer

                If Not userObject.GetRecord(CorrectionOperator) Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0331") & "|"
                    assigned = False : GoTo InvalidStatus
                End If

                correctionOperationPassingLevel = userObject.PassingLevel

                If userObject.GetRecord(OperatorID) Then
                    operationPassingLevel = userObject.PassingLevel
                    If correctionOperationPassingLevel > operationPassingLevel Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0332") & "|"
                        assigned = False : GoTo InvalidStatus
                    End If

                End If

                userObject = Nothing

            End If

            If Me.TrnProcessType = TransProcessEnum.Modification Then

                ' Rejects a cheque already booked with the same branch, cheque number, account,
                ' transaction date, clearing bank and clearing branch. The message text is built
                ' here rather than taken from the resources.
                If New Solroza.Banking.CBS.CBSData.dClearingTransactions().IsDuplicateBookingEntry(Me.BranchCode, ChequeNumber, CLng(Acno), TrnDate, BankCode, ClgBranch) Then
                    ErrorStr = ErrorStr & "Cheque Number " & ChequeNumber & " already entered for specified Account, Clg bank and Clg branch..."
                    assigned = False : GoTo InvalidStatus
                End If

            End If

InvalidStatus:
            Return assigned

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "isValidGeneral", gModuleName)
        Finally

            ' Object references are released on every exit path, including after an exception.
            branchObject = Nothing
            clearingBankObject = Nothing
            governmanetHeadObject = Nothing
            governmanetSubHeadObject = Nothing
            clearingBranchObject = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Walks the 1-based ObjTrnClgMultipleCrColl and validates each item. The first failing item's
    ''' ErrorStr is appended between "|" separators, and the loop stops there. Item amounts are
    ''' summed as it goes. When ChkMultipleCr is given, the sum must equal Amount: items of 600 and
    ''' 400 pass for an Amount of 1000, while 600 and 300 fail. An empty collection sums to 0.
    ''' </summary>
    Private Function IsValidMultipleCredit(Optional ByRef ChkMultipleCr As Object = Nothing) As Boolean
        Try

            Dim objTrnClgMCr As bTrnClgMultipleCredit
            Dim assigned As Boolean = True
            Dim k As Short
            Dim TotalMultipleClgAmt As Decimal = 0

            For k = 1 To ObjTrnClgMultipleCrColl.Count
                objTrnClgMCr = ObjTrnClgMultipleCrColl.Item(k)
                If Not objTrnClgMCr.IsValid() Then
                    Me.ErrorStr = Me.ErrorStr & "|" & ObjTrnClgMultipleCrColl.Item(k).ErrorStr & "|" : assigned = False : GoTo InvalidStatus
                End If
                ' Each item's Amount is turned into a string and read back with Val before it is
                ' added to the total.
                TotalMultipleClgAmt = TotalMultipleClgAmt + Val(CStr(ObjTrnClgMultipleCrColl.Item(k).Amount))
            Next k

            ' The total is compared only after every item has passed, because any item failure
            ' jumps past this check.
            If Not IsNothing(ChkMultipleCr) Then
                If TotalMultipleClgAmt <> Me.Amount Then
                    ' This message is appended to ErrorStr.
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0333") & "|" : assigned = False : GoTo InvalidStatus
                End If
            End If

InvalidStatus:
            IsValidMultipleCredit = assigned

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "IsValidMultipleCredit", gModuleName)
        End Try


    End Function

End Class
