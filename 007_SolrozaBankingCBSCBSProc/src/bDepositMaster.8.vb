' Adds deposit validations and list lookups to bDepositMaster. The list functions call
' dDepositmaster and mostly turn an empty result into Nothing. The Is…Valid checks read the
' deposit state this object already holds (Status, ReceiptInCustody, ProvisionDate,
' InterestPaidDate, DepositDate), so that record must be loaded before they are called.
' isValidForFdRenRequest is the exception: it loads the record itself through GetRecord, replacing
' the object's current state. Each check builds its messages in mvarErrorStr and returns False on
' failure. Any exception is wrapped by LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSProc.basGen
Partial Public Class bDepositMaster
    Inherits BusinessCommon

#Region "Protected Variable"

    'these variables are private and can be accessible directly 
    'by properties

#End Region


#Region "Property Values which can't be directly modified to database"
#End Region

#Region "Property Variables"

#End Region

    ''' <summary>
    ''' Fills description properties from codes already on the object, so the deposit must be loaded
    ''' first. Each description comes from gStatisticsDescr, using the statistics category and the
    ''' stored code.
    ''' </summary>
    Public Function FillRelatedDescrProp()
        Try
            ' Interest indicator 1 gives the cumulative deposit type and 2 the non-cumulative one.
            ' Any other value leaves mvarDepositType as it was rather than clearing it.
            If mvarInterestIndicator = 1 Then
                mvarDepositType = CSTCUMMDEP
            ElseIf mvarInterestIndicator = 2 Then
                mvarDepositType = CSTNONCUMMDEP
            End If

            mvarITCodeDesc = gStatisticsDescr(Enums.iEnumClass.spStatictics.INTEREST_TRN_CODE, mvarITCode)

            mvarAcStatusDesc = gStatisticsDescr(Enums.iEnumClass.spStatictics.AccountStatus, mvarStatus)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRelatedDescrProp", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Returns the customer's deposit list from the data layer, or Nothing when it has no rows, so
    ''' callers only need to test for Nothing.
    ''' </summary>
    Public Function GetListByCustNo(ByVal lgCustNo As Integer) As DataTable
        Dim oBusObj As dDepositmaster
        Dim oDataTab As New DataTable
        Dim strCriteria As String
        Try
            oBusObj = New dDepositmaster
            oDataTab = oBusObj.GetListByCustNo(lgCustNo)
            ' Under Option Strict Off, the row count converts to Boolean: any nonzero count is
            ' True and zero is False.
            If oDataTab.Rows.Count Then
                Return oDataTab
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", g_modName)
        Finally
            ' The return value is already fixed before Finally runs, so clearing the local here
            ' does not take the table away from the caller.
            oDataTab = Nothing
            oBusObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other list functions, this passes the data layer's table through unchanged, so an
    ''' empty table reaches the caller as-is rather than as Nothing.
    ''' </summary>
    Public Function GetDepositRenewableList(ByVal Acno As Double) As DataTable
        Dim oBusObj As dDepositmaster
        Try
            oBusObj = New dDepositmaster
            GetDepositRenewableList = oBusObj.GetDepositRenewableList(Acno)
            oBusObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositRenewableList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The account is checked first, then the deposit. The first failure sets mvarErrorStr,
    ''' replacing any earlier text, and exits with False. If the account exists, DispAcAlpha,
    ''' DispAcCurrency and strRtnName are set even when a later check fails.
    ''' </summary>
    Public Function isValidForFdRenRequest(ByVal dblAcNo As Double, ByVal intDepNo As Short, ByRef strRtnName As String) As Boolean
        Dim oBusAc As New bAccounts
        Try
            isValidForFdRenRequest = True
            oBusAc = New bAccounts
            If oBusAc.GetRecord(dblAcNo) Then
                DispAcAlpha = oBusAc.AccountType.AlphaCode
                DispAcCurrency = oBusAc.CurrencyCode
                strRtnName = oBusAc.Name
                If oBusAc.IsValidAccount Then
                    ' An account type with AllowFlexi = 1 cannot take a renewal request. Here the
                    ' text is joined to the account's own ErrorStr without the "|" separator the
                    ' other branches add.
                    If oBusAc.AccountType.AllowFlexi = 1 Then
                        isValidForFdRenRequest = False
                        mvarErrorStr = oBusAc.ErrorStr & "FD Renewal Request option not applicable for Flexi Account"
                        Exit Function
                    End If
                Else
                    isValidForFdRenRequest = False
                    mvarErrorStr = oBusAc.ErrorStr & "|"
                    Exit Function
                End If
            Else
                isValidForFdRenRequest = False
                mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0542") & "|"
                Exit Function
            End If
            ' This loads the deposit into this object with all options, overwriting whatever
            ' deposit was held before. Later checks, and any later caller, see the new state.
            If GetRecord(dblAcNo, intDepNo, TrnFDOptionEnum.AllOption) Then
                If Status = 9 Then
                    isValidForFdRenRequest = False
                    mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0543") & "|"
                    Exit Function
                End If
                ' Only deposits whose scheme nature is "F" pass. Any other value, including an
                ' empty one, fails.
                If mvarSchemeNature <> "F" Then
                    isValidForFdRenRequest = False
                    mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0544") & "|"
                    Exit Function
                End If
            Else
                isValidForFdRenRequest = False
                mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0545") & "|"
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForFdRenRequest", g_modName)
        Finally
            oBusAc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the loaded deposit can be extended. Only the general branch check and Status
    ''' 9 return at once. Every other failing check appends its message and continues, so one call
    ''' can report several reasons together.
    ''' </summary>
    Public Function IsExtValid(ByVal pAcNo As Double, ByVal pDepositNo As Short) As Boolean
        'Date: 18/03/1999 To validate for extend
        'In month extend the parameter changed to paceno & pdeposit no
        Dim oInterestRun As bInterestRun
        Dim fPeriodOkay As Boolean
        Dim mstrErrorStr As String
        Dim oAwxInt As dAwxInterest
        Dim oAccount As bAccounts
        Dim oLien As bLien
        Dim oSqlTrans As dSqlTransactions

        Try
            mstrErrorStr = ""
            oAccount = New bAccounts
            oLien = New bLien
            mvarErrorStr = ""
            IsExtValid = True

            ' When isValidGeneral fails, no message is added here, so any error text must come
            ' from that call.
            If Not (isValidGeneral(BranchCode)) Then
                IsExtValid = False
                Exit Function
            ElseIf Status = 9 Then

                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0546") & "|"
                IsExtValid = False
                Exit Function

            ElseIf FDRprinted < 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0547") & "|"
                IsExtValid = False
            End If
            'extension not allowed when deposit is lien
            If oLien.GetRecordAcno(Acno, (DepositNumber)) Then
                ' A lien with no cancel date always blocks extension. A lien that has a cancel
                ' date blocks it only when CancelSpr is 0. For example, cancel date set and
                ' CancelSpr 1 passes, while cancel date set and CancelSpr 0 fails.
                If Not IsDateNull(oLien.CancelDate) Then
                    If oLien.CancelSpr = 0 Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0548")
                        IsExtValid = False
                    End If
                Else
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0548")
                    IsExtValid = False
                End If
            End If

            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0549")
                IsExtValid = False
            End If

            ' If no account record is found, no message is added and the result is left alone.
            ' Only an account that exists but is invalid, or whose type forbids extension, fails
            ' here.
            If oAccount.GetRecord(pAcNo) Then
                If oAccount.IsValidAccount Then
                    If oAccount.AccountType.GetRecord(oAccount.AcType, oAccount.CurrencyCode) Then
                        If oAccount.AccountType.ExtensionAllows <> 1 Then
                            mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0550")
                            IsExtValid = False
                        End If
                    End If
                Else
                    mvarErrorStr = mvarErrorStr & oAccount.ErrorStr
                    IsExtValid = False
                End If
            End If

            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0551")
                IsExtValid = False
            End If

            ' The date checks run only while ErrorStr trims to empty. So they run only when none
            ' of the earlier checks has recorded text.
            If Trim(ErrorStr) = "" Then
                If Not IsDateNull(ProvisionDate) Then
                    ' A provision date equal to the deposit date counts as no provision yet and
                    ' passes. Any other non-null provision date fails.
                    If CDate(ProvisionDate) = CDate(DepositDate) Then
                        'ok do extension
                    Else
                        IsExtValid = False
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0552") & "|"
                    End If
                End If

                If Not IsDateNull(InterestPaidDate) Then

                    'out of interest run
                    IsExtValid = False
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0553") & "|"
                End If

                ' Because this sits inside the blank-ErrorStr branch, the closing text is added
                ' only when the failure came from the date checks, not from the earlier checks.
                If Not IsExtValid Then
                    mvarErrorStr = mvarErrorStr & " Extension is not allowed"
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0554")
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExtValid", g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same order as IsExtValid, with conversion-specific messages. A part withdrawal also blocks
    ''' conversion, and the closing text is added for any failure.
    ''' </summary>
    Public Function IsConvValid(ByVal pAcNo As Double, ByVal pDepositNo As Short) As Boolean
        Dim oInterestRun As bInterestRun
        Dim fPeriodOkay As Boolean
        Dim mstrErrorStr As String
        Dim oAwxInt As dAwxInterest
        Dim oAccount As bAccounts
        Dim oLien As bLien
        Dim oSqlTrans As dSqlTransactions
        Try
            mstrErrorStr = ""
            oAccount = New bAccounts
            oLien = New bLien
            mvarErrorStr = ""
            IsConvValid = True
            If Not (isValidGeneral(BranchCode)) Then
                IsConvValid = False
                Exit Function
            ElseIf Status = 9 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0546") & "|"
                IsConvValid = False
                Exit Function
            ElseIf FDRprinted < 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0547") & "|"
                IsConvValid = False
            End If

            ' Here a lien blocks conversion unless it has a cancel date and CancelSpr is nonzero.
            ' This is the same CancelSpr test as IsExtValid. The message is appended to the
            ' error text.
            If oLien.GetRecordAcno(Acno, (DepositNumber)) Then
                If Not IsDateNull(oLien.CancelDate) Then
                    If oLien.CancelSpr = 0 Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0555")
                        IsConvValid = False
                    End If
                Else
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0555")
                    IsConvValid = False
                End If
            End If
            ' The account must allow conversion (ConversionAllows = 1) on its type record, which
            ' is looked up by account type and currency. If either the account or the type record
            ' is missing, this step is skipped without failing.
            If oAccount.GetRecord(pAcNo) Then
                If oAccount.IsValidAccount Then
                    If oAccount.AccountType.GetRecord(oAccount.AcType, oAccount.CurrencyCode) Then
                        If oAccount.AccountType.ConversionAllows <> 1 Then
                            mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0556")
                            IsConvValid = False
                        End If
                    End If
                Else
                    mvarErrorStr = mvarErrorStr & oAccount.ErrorStr
                    IsConvValid = False
                End If
            End If

            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0551")
                IsConvValid = False
            End If

            If Trim(ErrorStr) = "" Then

                If Not IsDateNull(InterestPaidDate) Then
                    IsConvValid = False
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0553") & "|"
                End If
                If Not IsDateNull(ProvisionDate) Then
                    If CDate(ProvisionDate) = CDate(DepositDate) Then
                        'ok do extension
                    Else
                        IsConvValid = False
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0552") & "|"
                    End If
                End If
                ' Any nonzero PartWithdrawal value fails the conversion, whether it is a count or
                ' an amount.
                If PartWithdrawal <> 0 Then
                    IsConvValid = False
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0557") & "|"
                End If
            End If
            ' This is outside the ErrorStr branch, so the closing text is appended after any
            ' failure, including the lien, account and custody failures.
            If IsConvValid = False Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0558")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsConvValid", g_modName)
        Finally
            oAccount = Nothing
            oLien = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the due date can be changed. An invalid account replaces mvarErrorStr with
    ''' the account's message but does not stop the checks. A missing account adds no message at
    ''' all.
    ''' </summary>
    Public Function IsValidDueDateChange(ByVal pAcNo As Double, ByVal pDepositNo As Short) As Boolean
        Dim oInterestRun As bInterestRun
        Dim fPeriodOkay As Boolean
        Dim mstrErrorStr As String
        Dim oAwxInt As dAwxInterest
        Dim vWorkingDate As Object
        Dim oAccount As bAccounts
        Try
            mstrErrorStr = ""
            vWorkingDate = ""
            oAccount = New bAccounts
            mvarErrorStr = ""
            IsValidDueDateChange = True
            If oAccount.GetRecord(pAcNo) Then
                If oAccount.IsValidAccount Then
                    ' This jumps to the label that follows anyway, so valid and missing accounts
                    ' both continue to the status checks.
                    GoTo lblContinue
                Else
                    mvarErrorStr = oAccount.ErrorStr
                    IsValidDueDateChange = False
                End If

            End If
lblContinue:
            vWorkingDate = FetchWorkingDate(BranchCode)
            ' Both Status 9 and Status 0 reject the change, each with its own message. Any other
            ' status passes this step.
            If Status = 9 Then
                IsValidDueDateChange = False
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0559") & "|"
            ElseIf Status = 0 Then
                IsValidDueDateChange = False
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0560") & "|"
            End If

            ' This message is appended to any message gathered so far.
            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0561")
                IsValidDueDateChange = False
            End If

            ' The provision and interest-paid date checks run only when nothing has been recorded
            ' so far, using the same rule as the extension check.
            If Trim(ErrorStr) = "" Then
                If Not IsDateNull(ProvisionDate) Then
                    If CDate(ProvisionDate) = CDate(DepositDate) Then
                        'ok do extension
                    Else
                        IsValidDueDateChange = False
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0562") & "|"
                    End If
                End If
                If Not IsDateNull(InterestPaidDate) Then
                    'out of interest run
                    IsValidDueDateChange = False
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0563") & "|"
                End If
            End If
            ' The closing text is added whenever the result is False, whichever check caused it.
            If IsValidDueDateChange = False Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0564")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDueDateChange", g_modName)
        Finally
            oAccount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks whether an account-number correction is allowed. There are only the account-validity
    ''' and status checks here, with no date, lien or custody checks. The messages have no "|"
    ''' separators.
    ''' </summary>
    Public Function IsValidAcNoCorrection(ByVal pAcNo As Double, ByVal pDepositNo As Short) As Boolean
        Dim oAccount As bAccounts
        Try

            oAccount = New bAccounts
            mvarErrorStr = ""
            IsValidAcNoCorrection = True
            If oAccount.GetRecord(pAcNo) Then
                If oAccount.IsValidAccount Then
                    GoTo lblContinue
                Else
                    mvarErrorStr = oAccount.ErrorStr
                    IsValidAcNoCorrection = False
                End If
            End If
lblContinue:
            If Status = 9 Then
                IsValidAcNoCorrection = False
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0559")
            ElseIf Status = 0 Then
                IsValidAcNoCorrection = False
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0560")
            End If
            ' The same closing message as the conversion check is appended to any failure.
            If IsValidAcNoCorrection = False Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0558")
            End If
            oAccount = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAcNoCorrection", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Returns the deposits the customer can convert from. Both a null table and an empty table
    ''' come back as Nothing.
    ''' </summary>
    Public Function GetListForConversionFrom(ByVal plngCustId As Integer) As DataTable
        Try
            Dim oDepMaster As dDepositmaster
            Dim oDataTab As New DataTable
            oDepMaster = New dDepositmaster
            oDataTab = oDepMaster.GetListForConversionFrom(plngCustId)

            If oDataTab Is Nothing Then
                Return Nothing
            End If

            If oDataTab.Rows.Count = 0 Then
                Return Nothing
            End If

            Return oDataTab

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForConversionFrom", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the conversion targets for the customer, given the source account and deposit. Null
    ''' or empty results become Nothing, the same as in the conversion-from list.
    ''' </summary>
    Public Function GetListForConversionTo(ByVal plngCustId As Integer, ByVal pdblAcNo As Double, ByVal pIntDepositNo As Short) As DataTable
        Try
            Dim oDepMaster As dDepositmaster
            Dim oDataTab As New DataTable

            oDepMaster = New dDepositmaster
            oDataTab = oDepMaster.GetListForConversionTo(plngCustId, pdblAcNo, pIntDepositNo)

            If oDataTab Is Nothing Then
                Return Nothing
            End If

            If oDataTab.Rows.Count = 0 Then
                Return Nothing
            End If

            Return oDataTab
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForConversionTo", g_modName)

        End Try
    End Function

End Class
