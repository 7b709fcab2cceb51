Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Partial Public Class bAccountTypeBr
	Inherits BusinessCommon
	Implements IDisposable
	'********************************************************************************
	'Class Name : bAccountTypeBr
	'********************************************************************************

	'********************************************************************************
	'Properties & Variables declaration section
	'********************************************************************************

	'local variable(s) to hold property value(s)
	'***************************************
	' Declare errors
	'***************************************

	'***************************************
	' Get the list of the valid account types
	'***************************************
    Public Function GetValidListOfMemAcTypesForAcOpening(ByVal pBranchId As Integer, ByVal pWorkingdate As DateTime, ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try

            Return New dAccountTypeBR().GetValidListOfMemAcTypesForAcOpening(pBranchId, pWorkingdate, pCurrencyCode, customerBaseType)

        Catch exp As Exception
            ' Failures from the data layer are rethrown through LANVOVEXError with the method name,
            ' not swallowed.
            Throw LANVOVEXError(exp, "GetValidListOfMemAcTypesForAcOpening", gModuleName)
        End Try
    End Function
    Public Function GetValidListForAcOpening(ByVal pBranchId As Integer, ByVal pWorkingdate As DateTime, ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try
            Return New dAccountTypeBR().GetValidListForAcOpening(pBranchId, pWorkingdate, pCurrencyCode, customerBaseType)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetValidListForAcOpening", gModuleName)
        End Try
    End Function
    '****************************************************************************
    'For CFA Account Opening of Linked Account
    '****************************************************************************
    Public Function GetValidListForAcOpeningForCFA(ByVal pBranchId As Integer, ByVal pWorkingdate As DateTime, ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try

            Return New dAccountTypeBR().GetValidListForAcOpeningCFA(pBranchId, pWorkingdate, pCurrencyCode, customerBaseType)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetValidListForAcOpeningForCFA", gModuleName)
        End Try
    End Function


    '************************************************************
    'Validations are to be carried out here
    'Min Int rate < Max Interest rate and
    'Current Interest Rate not below Min Rate
    '************************************************************
    Public Function IsValid() As Boolean
        Dim bAccountTypeCls As New bAccountType

        Try
            If bAccountTypeCls.GetRecord(Code, CurrencyCode) = False Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0122") & "|" '"No Account Type Found!"
                Return False
            End If

            ' Base type 1 skips every rate and per-account limit check below and passes at once.
            If bAccountTypeCls.BaseType = 1 Then
                Return True
            End If

            ' Rates are compared only when both bounds are above zero and a current rate is given.
            ' A minimum with no maximum, or the reverse, fails.
            If MinCreditInterestRate > 0 And MaxCreditInterestRate > 0 Then
                If CreditInterestRate > 0 Then

                    ' Checks stop at the first failure, so the current rate is tested against the
                    ' minimum before the minimum is tested against the maximum.
                    If MinCreditInterestRate > CreditInterestRate Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0118") & "|" '"Current Interest rate Between Min & Max values !"
                        Return False
                    End If

                    If MinCreditInterestRate > MaxCreditInterestRate Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0119") & "|" '"Min Interest Rate should be less than Max Interest Rate!"
                        Return False
                    End If
                End If
            ElseIf MinCreditInterestRate > 0 And MaxCreditInterestRate = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0120") & "|" '"Max Interest Rate has to be provided!"
                Return False
            ElseIf MaxCreditInterestRate > 0 And MinCreditInterestRate = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0121") & "|" '"Min Interest Rate has to be provided!"
                Return False
            End If
            'Validating against the Account Type defined for MaxLimitPerAc and MaxLimitAllowed
            If MaxLimitAllowedPerAc > bAccountTypeCls.MaxLimitAllowedPerAc Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0123") & "|" ' "Maximum Amount allowed per account is more than allowed for this account type!"
                Return False
            End If
            Return True

        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsValid", gModuleName)
        Finally
            ' Runs on every return path, so the head-office object is disposed even after an early
            ' return.
            If bAccountTypeCls IsNot Nothing Then
                bAccountTypeCls.Dispose()
                bAccountTypeCls = Nothing
            End If
        End Try
    End Function

	''' <summary>
	''' Collects every date failure into ErrorStr, each followed by "|", instead of stopping at the
	''' first, so one call can report several messages. The result is False if any check failed.
	''' </summary>
	Private Function IsValidSt_EndDate() As Boolean
		Dim mRtn As Boolean
		Dim bActypeCls As bAccountType
		Try
			mRtn = True
			bActypeCls = New bAccountType
			If bActypeCls.GetRecord(Code, CurrencyCode) Then
				' The product-day range is checked only for base type 2, and only when both bounds
				' are above zero. For example, a minimum of 30 with a maximum of 10 fails.
				If bActypeCls.BaseType = 2 Then
					If MinimumProductDay > 0 Then
						If MaximumProductDay > 0 Then
							If MaximumProductDay < MinimumProductDay Then
								mRtn = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0124") & "|" ' "Maximum must be >= Minimum Product Date !"
							End If
						End If
					End If
				End If
				' The branch dates must lie inside the head-office window. A head-office start of
				' 1 April with a branch start of 15 March fails, and the message ends with the
				' head-office date. When the head office sets a date, the branch date becomes
				' required.
				If IsDate(bActypeCls.StartingFromDate) Then
					If IsDate(StartingDate) Then
						If CDate(bActypeCls.StartingFromDate) > CDate(StartingDate) Then
							mRtn = False
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0125") & bActypeCls.StartingFromDate & "|" '"Starting Date should be > ="
						End If
					Else
						mRtn = False
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0126") & "|" '"Starting Date must be given!"
					End If
				End If
				If IsDate(bActypeCls.EndingDate) Then
					If IsDate(EndingDate) Then
						If CDate(EndingDate) > CDate(bActypeCls.EndingDate) Then
							mRtn = False
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0127") & bActypeCls.EndingDate & "|" '"Ending Date should be <= "
						End If
					Else
						mRtn = False
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0126") & "|"
					End If
				End If
			End If

			' These checks run even when no head-office record was found, so the branch's own
			' start must not be after its end.
			If IsDate(StartingDate) Then
				If Not IsDate(EndingDate) Then
					mRtn = False
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0128") & "|" '"Ending Date must be given !"
				Else
					If CDate(StartingDate) > CDate(EndingDate) Then
						mRtn = False
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0129") & "|" '"Starting Date should be <= Ending Date!"
					End If
				End If
			End If
			' An ending date with no starting date is rejected.
			If Not IsDateNull(EndingDate) Then
				If IsDateNull(StartingDate) Then
					mRtn = False
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0130") & "|" '"Starting Date must be given!"
				End If
			End If
			IsValidSt_EndDate = mRtn
		Catch exp As Exception
			Throw LANVOVEXError(exp, "IsValidSt_EndDate", gModuleName)
		Finally
			'UPGRADE_NOTE: Object bActypeCls may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			bActypeCls = Nothing
		End Try
	End Function

    ''' <summary>
    ''' If no head-office record is found, the stored head-office dates keep their earlier values.
    ''' </summary>
    Public Sub SetHOParameters(ByVal pCode As Short, ByVal pCurrencyCode As String)
        Dim bActypeCls As bAccountType
        Try

            bActypeCls = New bAccountType
            If bActypeCls.GetRecord(pCode, pCurrencyCode) Then
                mvarHOStartingDate = bActypeCls.StartingFromDate
                mvarHOEndingDate = bActypeCls.EndingDate
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "SetHOParameters", gModuleName)
        Finally
            'UPGRADE_NOTE: Object bActypeCls may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            bActypeCls = Nothing
        End Try

    End Sub

    Public Function GetValidAcTypeListByBaseType(ByVal pBranchId As Long, ByVal vWorkingDate As Object, ByVal pBaseType As Integer, Optional ByVal pCurrencyCode As String = "", Optional ByVal pSchemeNature As String = "") As DataTable

        Try

            Return New dAccountTypeBR().GetValidAcTypeListByBaseType(pBranchId, vWorkingDate, pBaseType, pCurrencyCode, pSchemeNature)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetValidAcTypeListByBaseType", gModuleName)
        End Try
    End Function

	''' <summary>
	''' The result is False unless the data layer reports success. Exceptions are rethrown, not
	''' turned into False.
	''' </summary>
	Public Function UpdateLastAccountNumber(ByVal AcType As Integer, ByVal BranchCode As Integer, ByVal pCurrencyCode As String, ByVal LastAccountNo As Long) As Boolean
		UpdateLastAccountNumber = False
        Try

            UpdateLastAccountNumber = New dAccountTypeBR().UpdateLastAccountNumber(AcType, BranchCode, pCurrencyCode, LastAccountNo)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateLastAccountNumber", gModuleName)
        End Try
    End Function

    Public Function IsLateIntApplicable(ByVal AcType As Integer, ByVal BranchCode As Integer, ByVal pCurrencyCode As String) As Boolean
        Try

            ' Returns False when no branch record is found, whatever the late-interest setting is.
            If GetRecord(AcType, BranchCode, pCurrencyCode, True) Then
                If LateIntApplicable Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsLateIntApplicable", gModuleName)
        End Try
    End Function

    Public Function GetSocietyAccounts(ByVal pBranchId As Integer, ByVal pCurrencyCode As String, ByVal pMemAcType As Integer) As DataTable
        Try

            Return New dAccountTypeBR().GetSocietyAccounts(pBranchId, pCurrencyCode, pMemAcType)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetSocietyAccounts", gModuleName)
        End Try
    End Function

    Public Function IsSilentIntApplicable(ByVal AcType As Integer, ByVal BranchCode As Integer, ByVal pCurrencyCode As String) As Boolean
        Try

            Return New dAccountTypeBR().IsSilentIntApplicable(AcType, BranchCode, pCurrencyCode)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsSilentIntApplicable", gModuleName)
        End Try
    End Function

	'********************************************************************************
	'Disposes the class object
	'********************************************************************************
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Private Sub Dispose(ByVal disposing As Boolean)
		' The flag is set first, so repeated Dispose calls do nothing.
		If Not Me.disposed Then
			Me.disposed = True
			If rsMain IsNot Nothing Then
				' Rows are cleared before the table is disposed and the reference is released.
				If rsMain.Rows.Count <> 0 Then
					rsMain.Rows.Clear()
				End If
				'UPGRADE_NOTE: Object rsMain may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				rsMain.Dispose()
			End If
			'UPGRADE_NOTE: Object rsMain may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			rsMain = Nothing
		End If
	End Sub
End Class
