' Validates and authorises fixed and recurring deposit changes: period extension, deposit date
' change, correction of the interest/maturity account, and reversal of a recurring deposit
' instalment. Each validator starts at True and, for every failed rule, appends a resource message
' plus "|" to the shared ErrorStr and sets itself to False, but keeps checking so that all
' failures are reported together. The validators read instance properties such as Acno,
' DepositNumber, NewPeriodDays, NewPeriodMonths, EffDate and ExtFDRate, so the caller must fill
' these first. The list lookups only delegate to dTrnFixedDeposit. PassRejectRDInstReversal must
' load its record by auto number before it saves the authorisation and then posts.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon

    ''' <summary>
    ''' Rejects an extension when the deposit already has a transaction of one of four option types,
    ''' when the new period is shorter than the current one, or when it is longer than the account
    ''' type's maximum. ErrorStr is appended to and never cleared, so messages from earlier calls
    ''' stay in it.
    ''' </summary>
    Public Function IsValidExtension() As Boolean
        Dim ldTrnFDR As dTrnFixedDeposit
        Dim ldtblTrnFD As DataTable
        Dim lAccount As bAccounts

        Try
            IsValidExtension = True
            ldTrnFDR = New dTrnFixedDeposit
            lAccount = New bAccounts

            ldtblTrnFD = ldTrnFDR.GetRecordByAcNoDepNo(Acno, DepositNumber)
            ' Only the first returned row is inspected, and an OptionType outside the four listed
            ' values raises no error.
            If ldtblTrnFD.Rows.Count <> 0 Then


                If ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.RepayDepConverstion Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0079") & "|"
                    IsValidExtension = False
                ElseIf ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.TempOverdraft Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0080") & "|"
                    IsValidExtension = False
                ElseIf ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.New_Deposit Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0081") & "|"
                    IsValidExtension = False
                ElseIf ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.matured Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0082") & "|"
                    IsValidExtension = False
                End If

            End If


            ' If the account or the deposit record cannot be found, the period rules are skipped
            ' and the result depends only on the option-type check above.
            If lAccount.GetRecord(Acno) Then

                If lAccount.DepositMaster.GetRecord(Acno, DepositNumber) Then

                    If lAccount.DepositMaster.PeriodDays <> 0 Then

                        ' A day-based deposit fails only when both the new days and the new
                        ' months, counted at 30 days each, fall short. Example: current 400 days,
                        ' new 365 days and 12 months (360) gives Msg0099; new 0 days and 14 months
                        ' (420) passes.
                        If NewPeriodDays < lAccount.DepositMaster.PeriodDays And _
                           (NewPeriodMonths * 30) < lAccount.DepositMaster.PeriodDays Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0099") & "|"
                            IsValidExtension = False
                        End If

                    ElseIf lAccount.DepositMaster.PeriodMonth <> 0 Then
                        If NewPeriodMonths < lAccount.DepositMaster.PeriodMonth Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0099") & "|"
                            IsValidExtension = False
                        End If
                    End If
                End If
                ' The account type's DepositPeriodUnit decides which new period is checked against
                ' MaximumPeriod: "M" checks months and "D" checks days. Any other unit skips the
                ' maximum check, and the limit is inserted into the message through String.Format.
                If lAccount.AccountType.GetRecord(lAccount.AcType, lAccount.CurrencyCode) Then
                    If lAccount.AccountType.DepositPeriodUnit = "M" Then
                        If NewPeriodMonths > lAccount.AccountType.MaximumPeriod Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0100"), CStr(lAccount.AccountType.MaximumPeriod)) & "|"
                            IsValidExtension = False
                        End If
                    ElseIf lAccount.AccountType.DepositPeriodUnit = "D" Then
                        If NewPeriodDays > lAccount.AccountType.MaximumPeriod Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0101"), CStr(lAccount.AccountType.MaximumPeriod)) & "|"
                            IsValidExtension = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidExtension", g_modName)
        Finally
            lAccount = Nothing
            ldTrnFDR = Nothing
            ldtblTrnFD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Allows the deposit date to be changed only when the deposit has no blocking pending option,
    ''' is not in status 9 or 0, has no provision booked on another date, has no interest paid and
    ''' has no part withdrawal. EffDate must also be a valid date no later than the branch working
    ''' date, EffDate plus the deposit period must not fall before that working date, and ExtFDRate
    ''' must be positive.
    ''' </summary>
    Public Function IsValidDepositDateChange() As Boolean
        Dim ldTrnFDR As dTrnFixedDeposit
        Dim ldtblTrnFD As DataTable
        Dim lAccount As bAccounts
        Dim lDepositMaster As bDepositMaster
        Dim lAccountType As bAccountType
        Dim FinalMaturityDate As Date
        Dim OD As Object = Nothing

        Try

            IsValidDepositDateChange = True
            lAccountType = New bAccountType
            lAccount = New bAccounts
            lDepositMaster = New bDepositMaster
            ldTrnFDR = New dTrnFixedDeposit

            ldtblTrnFD = ldTrnFDR.GetRecordByAcNoDepNo(Acno, DepositNumber)
            If ldtblTrnFD.Rows.Count <> 0 Then


                If ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.RepayDepConverstion Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0079") & "|"
                    IsValidDepositDateChange = False
                ElseIf ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.TempOverdraft Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0080") & "|"
                    IsValidDepositDateChange = False
                ElseIf ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.New_Deposit Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0081") & "|"
                    IsValidDepositDateChange = False
                ElseIf ldtblTrnFD.Rows(0)("OptionType") = TrnFDOptionEnum.matured Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0082") & "|"
                    IsValidDepositDateChange = False
                End If

            End If


            ' If the deposit master record is missing, the status, provision, interest and
            ' withdrawal checks are all skipped, but the date and rate checks below still run.
            If lDepositMaster.GetRecord(Acno, DepositNumber) Then

                FinalMaturityDate = lDepositMaster.DepositDate


                'Status = 9 Veto
                'Status = 0 Closed
                If Not IsDBNull(lDepositMaster.Status) Then

                    If lDepositMaster.Status = 9 Then
                        IsValidDepositDateChange = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0102") & "|"

                    ElseIf lDepositMaster.Status = 0 Then
                        IsValidDepositDateChange = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0103") & "|"
                    End If

                End If

                'Provision Date
                If IsDate(lDepositMaster.ProvisionDate) Then
                    ' A provision dated on the deposit date counts as no change. Any other valid
                    ' provision date blocks the change, and a value that is not a date is ignored.
                    If CDate(lDepositMaster.ProvisionDate) = CDate(lDepositMaster.DepositDate) Then
                    Else
                        IsValidDepositDateChange = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0104") & "|"
                    End If
                End If

                ' Any non-null InterestPaidDate blocks the change, whatever its value.
                If IsDBNull(lDepositMaster.InterestPaidDate) Then
                Else
                    IsValidDepositDateChange = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0105") & "|"
                End If

                'Wthdrawal from FD
                If lDepositMaster.PartWithdrawal <> 0 Then
                    IsValidDepositDateChange = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0106") & "|"
                End If

            End If

            ' When EffDate is not a date, only Msg0107 is added and the working-date comparison is
            ' not made.
            If Not IsDate(EffDate) Then
                IsValidDepositDateChange = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0107") & "|"
            Else
                If EffDate > CDate(lDepositMaster.DepositDate) Then


                End If

                ' FetchWorkingDate is called again for the message text, so the date shown is the
                ' one fetched for that branch.
                If EffDate > CDate(FetchWorkingDate(BranchCode)) Then
                    IsValidDepositDateChange = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0108"), CStr(FetchWorkingDate(BranchCode))) & "|"

                End If
            End If

            'Maturity date and present working date 
            If Not IsDBNull(lDepositMaster.PeriodDays) And lDepositMaster.PeriodDays > 0 Then
                ' The maturity date is projected from the new EffDate, not from the stored deposit
                ' date.
                OD = DateAdd(DateInterval.Day, lDepositMaster.PeriodDays, EffDate)
            End If
            If Not IsDBNull(lDepositMaster.PeriodMonth) And lDepositMaster.PeriodMonth > 0 Then
                ' Because the month rule is applied after the day rule, a deposit with both
                ' PeriodDays and PeriodMonth set is projected by months. Example: EffDate 1 Jan
                ' with PeriodMonth 12 gives 1 Jan of the next year, and Msg0109 follows if that is
                ' before the working date.
                OD = DateAdd(DateInterval.Month, lDepositMaster.PeriodMonth, EffDate)
            End If


            If CDate(OD) < CDate(FetchWorkingDate(BranchCode)) Then
                IsValidDepositDateChange = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0109") & "|"
            End If

            ' A zero or negative extension rate is rejected.
            If ExtFDRate <= 0 Then
                IsValidDepositDateChange = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0110") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDepositDateChange", g_modName)
        Finally
            lAccountType = Nothing
            lAccount = Nothing
            lDepositMaster = Nothing
            ldTrnFDR = Nothing
            ldtblTrnFD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fails when ErrorStr already holds messages from an earlier validation, or when
    ''' IsValidIntMatAcNoStr fails. ErrorStr is not reset here, so this is meant to run after the
    ''' other checks on the same instance.
    ''' </summary>
    Public Function IsValidCrIntTDSMatAcNoCorrection() As Boolean
        Dim lAccountType As bAccountType
        Dim lAccount As bAccounts
        Dim lDepositMaster As bDepositMaster

        Try
            IsValidCrIntTDSMatAcNoCorrection = True
            lAccountType = New bAccountType
            lAccount = New bAccounts
            lDepositMaster = New bDepositMaster

            'Is error present already
            If ErrorStr <> "" Then
                IsValidCrIntTDSMatAcNoCorrection = False
            End If
            If IsValidIntMatAcNoStr() = False Then
                IsValidCrIntTDSMatAcNoCorrection = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDepositDateChange", g_modName)
        Finally
            lAccountType = Nothing
            lAccount = Nothing
            lDepositMaster = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unauthorised renewals for a branch in the string form returned by the data layer.
    ''' </summary>
    Public Function GetUnAuthorisedRenewalList(ByVal pBranchCode As Integer) As String
        Dim ldTrnFD As dTrnFixedDeposit
        Try
            ldTrnFD = New dTrnFixedDeposit
            Return ldTrnFD.GetUnAuthorisedRenewalList(pBranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedRenewalList", g_modName)
        Finally
            ldTrnFD = Nothing
        End Try
    End Function

    ''' <summary>
    ''' DataTable form of the same list; RetDatatable and the optional pSpr (default 0) are passed
    ''' through unchanged.
    ''' </summary>
    Public Function GetUnAuthorisedRenewalList(ByVal pBranchCode As Integer, ByVal RetDatatable As String, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim ldTrnFD As dTrnFixedDeposit
        Try
            ldTrnFD = New dTrnFixedDeposit
            Return ldTrnFD.GetUnAuthorisedRenewalList(pBranchCode, RetDatatable, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedRenewalList", g_modName)
        Finally
            ldTrnFD = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks that a recurring deposit instalment can be reversed from the source account and
    ''' deposit to the target account and deposit. The source must have a matching daily
    ''' transaction, the target must exist and must not be a base type 6 account whose scheme nature
    ''' is "F", no special transaction may already exist for the instalment, and the value read for
    ''' each account must be present and equal on both sides.
    ''' </summary>
    Public Function IsRDInstValidForReversal(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pEffTrnDate As Object, ByVal pAmount As Decimal, ByVal pToAcNo As Double, ByVal pToDepositNo As Short, ByVal WorkingDate As Date, Optional ByVal pTrnAuto As Integer = 0, Optional ByVal pIsfromAutho As Boolean = False) As Boolean
        Dim ldTrnDailyBook As dDailytransactions
        Dim ldtblTrnDailyTrn As DataTable

        Dim lFromAccount As bAccounts
        Dim lToAccount As bAccounts
        Dim lFromAcname As String
        Dim lToAcname As String
        Dim ldTrnSpl As dTrnSpl
        Dim lWhere As String
        Dim ldtblTrnSpl As DataTable

        Try
            lFromAcname = ""
            lToAcname = ""
            IsRDInstValidForReversal = True


            ldTrnDailyBook = New dDailytransactions
            lFromAccount = New bAccounts
            lToAccount = New bAccounts
            ldTrnSpl = New dTrnSpl

            ' A reversal onto the same account and deposit number is flagged, but the remaining
            ' checks still run.
            If pAcNo = pToAcNo And pDepositNo = pToDepositNo Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0123") & "|"
                IsRDInstValidForReversal = False

            End If

            ' The data-layer flag is False for scheme nature "D" and True for any other nature. If
            ' the source account is not found, ldtblTrnDailyTrn is never assigned and the Nothing
            ' branch below reports Msg0119.
            If lFromAccount.GetRecord(pAcNo, pDepositNo) Then
                If lFromAccount.SchemeNature = "D" Then
                    ldtblTrnDailyTrn = ldTrnDailyBook.IsRDInstValidForReversal(pAcNo, pDepositNo, pEffTrnDate, pAmount, WorkingDate, False, pTrnAuto, pIsfromAutho)
                Else
                    ldtblTrnDailyTrn = ldTrnDailyBook.IsRDInstValidForReversal(pAcNo, pDepositNo, pEffTrnDate, pAmount, WorkingDate, True, pTrnAuto, pIsfromAutho)
                End If
            End If

            If ldtblTrnDailyTrn Is Nothing Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0119") & "|"
                IsRDInstValidForReversal = False
            Else
                If ldtblTrnDailyTrn.Rows.Count = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0119") & "|"
                    IsRDInstValidForReversal = False
                End If
            End If

            ' A target that cannot be loaded gives Msg0121. A loaded target fails only when its
            ' base type is 6 and its deposit scheme nature is "F".
            If lToAccount.GetRecord(pToAcNo, pToDepositNo) Then
                If lToAccount.BaseType = 6 Then
                    If lToAccount.DepositMaster.SchemeNature = "F" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0120") & "|"
                        IsRDInstValidForReversal = False
                    End If
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0121") & "|"
                IsRDInstValidForReversal = False
            End If
            If lFromAccount.SchemeNature = "D" Then
                ' The particulars key joins the voucher particular, account, deposit number,
                ' effective date and transaction auto number with Chr(28) separators and ends in
                ' "%". It uses the contra voucher particular for scheme nature "D" and the plain
                ' RD voucher particular otherwise.
                lWhere = TrnParticular.RDContraVoucher & Chr(28) & pAcNo & Chr(28) & pDepositNo & Chr(28) & CStr(pEffTrnDate) & Chr(28) & pTrnAuto & "%"
            Else
                lWhere = TrnParticular.RDVoucher & Chr(28) & pAcNo & Chr(28) & pDepositNo & Chr(28) & CStr(pEffTrnDate) & Chr(28) & pTrnAuto & "%"

            End If

            ' Any matching special transaction row blocks the reversal, and a Nothing result is
            ' treated as no match.
            ldtblTrnSpl = ldTrnSpl.GetRecordByParticulars(lWhere)
            If ldtblTrnSpl Is Nothing Then

            ElseIf ldtblTrnSpl.Rows.Count <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0122") & "|"
                IsRDInstValidForReversal = False
            End If
            ldtblTrnSpl = Nothing

            ' The fourth argument fills lFromAcname and lToAcname with the value the checks below
            ' compare. The same bAccounts instance is used for both lookups.
            lFromAccount.GetAcAlpha_Name_Currency(pAcNo, "", "", lFromAcname)
            lFromAccount.GetAcAlpha_Name_Currency(pToAcNo, "", "", lToAcname)


            ' If either value is blank, Msg0124 is added. If only one is blank, the comparison
            ' below also fails and adds Msg0125.
            If Trim(lFromAcname) = "" Or Trim(lToAcname) = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0124") & "|"
                IsRDInstValidForReversal = False
            End If
            'if Currency code is not equal
            If UCase(lFromAcname) <> UCase(lToAcname) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0125") & "|"
                IsRDInstValidForReversal = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRDInstValidForReversal ", g_modName)
        Finally
            lFromAccount = Nothing
            lToAccount = Nothing
            ldTrnDailyBook = Nothing
            ldtblTrnDailyTrn = Nothing
            ldTrnSpl = Nothing
            ldtblTrnSpl = Nothing
        End Try
    End Function
    Public Function GetUnAuthorisedRDReversal(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim ldTrnFD As dTrnFixedDeposit
        Try
            ldTrnFD = New dTrnFixedDeposit
            ' Passes a fixed 0 as the third argument to the data layer, after the branch and
            ' supervisor.
            Return ldTrnFD.GetUnAuthorisedRDReversal(pBranchCode, pSpr, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedRDReversal", g_modName)
        Finally
            ldTrnFD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises or rejects a pending RD instalment reversal. It returns False when the record for
    ''' pnAuto cannot be loaded, when the save fails, or when pntPassReject is neither Pass nor
    ''' Reject.
    ''' </summary>
    Public Function PassRejectRDInstReversal(ByVal pnSpr As Integer, ByVal pnAuto As Integer, ByVal pntPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Dim lEffDate As Object
        Try
            lEffDate = gWorkingDateOfHO()
            PassRejectRDInstReversal = False
            If GetRecordByAuto(pnAuto) Then
                ' Authorised and Supervisor are set before the branch on pass or reject, so both
                ' paths save them.
                Authorised = 1
                Supervisor = pnSpr
                If pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.AuthoriseRecord, pntPassReject) Then
                        ' Vouchers are posted and deposit details updated only after the
                        ' authorisation has been saved, so a failed save posts nothing. Posting
                        ' runs before the deposit update.
                        PostVouchersForReversal()
                        UpdateDepositDetailsOnReversal()
                        PassRejectRDInstReversal = True

                        ' The change history is written with flag 1 for a pass, compared with 0
                        ' for a reject below.
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, pnSpr, 1, AuthorisationNode, pnAuto, 0)
                    End If
                ElseIf pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ConvAuthorised = 9 'For Rejection.
                    ' The reject path saves with the Pass enum, and the rejection is carried only
                    ' by ConvAuthorised. No vouchers are posted and no deposit details are changed
                    ' on this path.
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.AuthoriseRecord, Enums.EnumClass.TransactionPassRejectEnum.Pass) Then
                        PassRejectRDInstReversal = True
                        'Change History 
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, pnSpr, 0, AuthorisationNode, pnAuto, 0)

                    End If
                End If

            End If
        Catch ex As Exception
            ' Every method in the class wraps an exception with its method name and g_modName
            ' through LANVOVEXError and rethrows it, and the Finally blocks only release local
            ' references.
            Throw LANVOVEXError(ex, "PassRejectRDInstReversal", g_modName)
        Finally

        End Try
    End Function

End Class
