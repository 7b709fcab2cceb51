' Business-layer bank parameter and lock methods that each forward to a data-layer object and
' return its result unchanged. Most methods build a fresh dBankParameters for the call, so nothing
' is cached between calls; the correction batch id comes from bRunningNumbers instead. Every
' method catches any exception and rethrows what LANVOVEXError builds from it, its own strMethod
' constant and g_modName, so the caller gets an error tagged with the failing method's name. The
' only instance state written here is strError, set when IsValidBeneficiary rejects an account.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.ReportCommon
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports System.Data

Partial Public Class bBankParameters
    Inherits BusinessCommon
	
	'**********************************************************
	'* Module Name      : Header.
	'* 
	'* Purpose          : Bank Parameters and Locks. 
	'**********************************************************
	
	'**********************************************************
	'* Purpose          : Getting Batch Id for Offline Voucher Correction.
	'**********************************************************
	Private Function GetCorrectionBatchID() As Integer
		' Batch ids come from the ChangeHistoryBatchID running-number sequence, and each call asks
		' that sequence for its next value.
		Dim oRunningNumbers As bRunningNumbers
		
		Const strMethod As String = "GetCorrectionBatchId"
		
		oRunningNumbers = New bRunningNumbers
		
		Try
			' CInt rounds a fractional value to the nearest even integer, so 2.5 becomes 2. It
			' throws on a non-numeric or out-of-range value, and that failure is wrapped by the
			' Catch like any other.
			GetCorrectionBatchID = CInt(oRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
		Catch ex As Exception
			' The original exception, this method's name and g_modName all go to LANVOVEXError,
			' and the caller sees its result rather than the raw exception.
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function

	'**********************************************************
	'* Purpose          : Checks weather Treasury Day End is Applicable or not.
	'**********************************************************
	Public Function GetTreasuryDayEndApplicable() As Boolean
        
		Const strMethod As String = "GetTreasuryDayEndApplicable"

        Try
            ' The instance lives only for this call and is created inside Try, so a constructor
            ' failure is wrapped too.
            Dim oBankParameters As New dBankParameters

            ' The flag is passed back as the data layer gives it, with no default or fallback
            ' added here.
            GetTreasuryDayEndApplicable = oBankParameters.GetTreasuryDayEndApplicable
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        End Try
	End Function
	 
	
	'**********************************************************
	'* Purpose          : Sets Treasury System Locks.
	'**********************************************************
    
	
	
	Public Function SetTreasurySystemLock() As Boolean
        Const strMethod As String = "SetTreasurySystemLock"
		
		Try
            Dim oBankParameters As New dBankParameters

            ' The lock result is returned as is. Nothing in this method checks whether the lock is
            ' already held before asking for it.
            SetTreasurySystemLock = oBankParameters.SetTreasurySystemLock
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	 
	
	'**********************************************************
	'* Purpose          : find out whether Treasury Day End is Pending.
	'**********************************************************
	Public Function CheckTreasuryDayEnd() As Boolean
		
		Const strMethod As String = "CheckTreasuryDayEnd"
		
		Try
            Dim oBankParameters As New dBankParameters

            ' True or False comes straight from the data layer's pending check, and this layer
            ' adds no condition of its own.
            CheckTreasuryDayEnd = oBankParameters.CheckTreasuryDayEnd
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	'**********************************************************
	'* Purpose          : Checks weather Forex Day End is Applicable or not.
	'**********************************************************
    
	
	Public Function GetForexDayEndApplicable() As Boolean
		
		Const strMethod As String = "GetForexDayEndApplicable"
		
		Try
            Dim oBankParameters As New dBankParameters

            GetForexDayEndApplicable = oBankParameters.GetForexDayEndApplicable
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	'**********************************************************
	'* Purpose          : Sets Forex System Locks.
	'**********************************************************
	Public Function SetForexSystemLock() As Boolean
		
		Const strMethod As String = "SetForexSystemLock"
		
		Try
            Dim oBankParameters As New dBankParameters

            SetForexSystemLock = oBankParameters.SetForexSystemLock
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	
	'**********************************************************
	'* Purpose          : find out whether Forex Day End is Pending.
	'**********************************************************
	Public Function CheckForexDayEnd() As Boolean
		
		Const strMethod As String = "CheckForexDayEnd"
		
		Try
            Dim oBankParameters As New dBankParameters

            CheckForexDayEnd = oBankParameters.CheckForexDayEnd
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	'**********************************************************
	'* Purpose          : Unlocks Forex control table and updates Working Date.
	'**********************************************************
	Public Function ProcessForexDayBegin(ByVal pWorkingDate As Object, ByVal pForexTreasury As Integer) As Boolean
		
		Const strMethod As String = "ProcessForexDayBegin"
		
		Try
            Dim oBankParameters As CBSData.DataCommon
            ' The variable is typed as DataCommon but holds a dBankParameters, and the day-begin
            ' call goes through that variable.
            oBankParameters = New CBSData.dBankParameters

            ' pWorkingDate stays an Object and is forwarded with no conversion or validation here,
            ' and pForexTreasury is forwarded as given.
            ProcessForexDayBegin = oBankParameters.ProcessForexDayBegin(pWorkingDate, pForexTreasury)
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	
	'**********************************************************
	'* Purpose          : Checks weather Cams Day End is Applicable or not.
	'**********************************************************
    
	
	
	Public Function GetCamsDayEndApplicable() As Boolean
		
		Const strMethod As String = "GetCamsDayEndApplicable"
		
		Try
            Dim oBankParameters As New dBankParameters

            GetCamsDayEndApplicable = oBankParameters.GetCamsDayEndApplicable
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	'**********************************************************
	'* Purpose          : Sets Cams System Locks.
	'**********************************************************
	
	Public Function SetCamsSystemLock() As Boolean
		
		Const strMethod As String = "SetCamsSystemLock"
		
		Try
            Dim oBankParameters As New dBankParameters

            ' The Cams lock is requested with no check or pairing here. The caller decides when
            ' ReleaseCamsSystemLock follows.
            SetCamsSystemLock = oBankParameters.SetCamsSystemLock
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	
	'**********************************************************
	'* Purpose          : Releases Cams System Locks.
	'**********************************************************
	Public Function ReleaseCamsSystemLock() As Boolean
		
		Const strMethod As String = "ReleaseCamsSystemLock"
		
		Try
            Dim oBankParameters As New dBankParameters
			
            ' Nothing in this class ties this release to an earlier SetCamsSystemLock, so
            ' releasing depends entirely on the caller.
            ReleaseCamsSystemLock = oBankParameters.ReleaseCamsSystemLock
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function
	 
	 
	'**********************************************************
	'* Purpose          : find out whether Cams Day End is Pending.
	'**********************************************************
	Public Function CheckCamsDayEnd() As Boolean
		
		Const strMethod As String = "CheckCamsDayEnd"
		
		Try
            Dim oBankParameters As New dBankParameters
			
            CheckCamsDayEnd = oBankParameters.CheckCamsDayEnd
        Catch ex As Exception
			Throw LANVOVEXError(ex, strMethod, g_modName)
		End Try
	End Function

	'**********************************************************
    '* Purpose          : Checks weather Insurance Day End is Applicable or not.
    '**********************************************************
    Public Function GetInsuranceDayEndApplicable() As Boolean
        Const strMethod As String = "GetInsuranceDayEndApplicable"

        Try
            Dim oBankParameters As New dBankParameters

            GetInsuranceDayEndApplicable = oBankParameters.GetInsuranceDayEndApplicable
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        End Try
    End Function

    '**********************************************************
    '* Purpose          : Sets Insurance System Locks.
    '**********************************************************
    Public Function SetInsuranceSystemLock() As Boolean

        Const strMethod As String = "SetInsuranceSystemLock"

        Try
            Dim oBankParameters As New dBankParameters

            ' This mirrors the Cams lock: a single forwarded call whose Boolean result is returned
            ' untouched.
            SetInsuranceSystemLock = oBankParameters.SetInsuranceSystemLock
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        End Try
    End Function

    '**********************************************************
    '* Purpose          : Releases Insurance System Locks.
    '**********************************************************
    Public Function ReleaseInsuranceSystemLock() As Boolean
        Const strMethod As String = "ReleaseInsuranceSystemLock"

        Try
            Dim oBankParameters As New dBankParameters

            ' As with Cams, the release stands alone and is not matched to a
            ' SetInsuranceSystemLock call in this class.
            ReleaseInsuranceSystemLock = oBankParameters.ReleaseInsuranceSystemLock
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        End Try
    End Function

    '**********************************************************
    '* Purpose          : find out whether Insurance Day End is Pending.
    '**********************************************************
    Public Function CheckInsuranceDayEnd() As Boolean

        Const strMethod As String = "CheckInsuranceDayEnd"

        Try
            Dim oBankParameters As New dBankParameters

            CheckInsuranceDayEnd = oBankParameters.CheckInsuranceDayEnd
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        End Try
    End Function

    'Purpose : Checks whether the bene inserted for the A/c no is a valid one.
    Public Function IsValidBeneficiary(ByVal strUserId As String, ByVal lngAcno As Long) As Boolean

        Const strMethod As String = "IsValidBeneficiary"
        Dim dtValidBeneficiary As DataTable
        ' This object is created before the Try, so an exception from its constructor escapes
        ' without being wrapped by LANVOVEXError.
        Dim oBankParameters As New dBankParameters

        Try
            ' The data method takes the account number first and the user id second, the reverse
            ' of this method's own parameters.
            dtValidBeneficiary = oBankParameters.GetValidBeneficiary(lngAcno, strUserId)
            ' Any matching row counts as a duplicate. For example, one existing row for lngAcno
            ' gives False and zero rows give True. If the call returns Nothing, reading Rows
            ' throws a NullReferenceException, which the Catch wraps.
            If dtValidBeneficiary.Rows.Count > 0 Then
                ' The message is left in strError for the caller to show. The True path leaves
                ' strError unchanged, so an earlier message stays there.
                strError = "Specified Beneficiary A/c Already Exists"
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        Finally
            ' Finally runs after either Return and after a throw, so both references are cleared
            ' on every exit path.
            oBankParameters = Nothing
            dtValidBeneficiary = Nothing
        End Try
    End Function
    Public Function GetOffLineMode() As Short
        Const strMethod As String = "GetOffLineMode"

        ' As in IsValidBeneficiary, the object is created outside the Try, so a constructor
        ' failure is not wrapped.
        Dim oBankParameters As New dBankParameters

        Try
            ' The Short mode value is returned as the data layer gives it. The empty Finally adds
            ' no cleanup.
            GetOffLineMode = oBankParameters.GetOffLineMode
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        Finally
        End Try
    End Function
    Public Function CheckChangeRiskCategory() As Boolean
        Const strMethod As String = "CheckChangeRiskCategory"
        Try
            Dim oBankParameters As New dBankParameters
            ' The object is created inside the Try here, so a failure while creating it or while
            ' making the check is wrapped with this method's name.
            CheckChangeRiskCategory = oBankParameters.CheckChangeRiskCategory
        Catch ex As Exception
            Throw LANVOVEXError(ex, strMethod, g_modName)
        End Try
    End Function

End Class
