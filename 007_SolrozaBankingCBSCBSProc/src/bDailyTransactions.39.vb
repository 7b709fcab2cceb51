' Validates remittance ("pointer") entries and staff or third-party transfers for a daily
' transaction, and passes some forex payment calls through to the data layer. GetPointerTrn fills
' the shared PointerTrans from the pipe-separated particulars of an unauthorised entry, or from
' the stored pointer record of an authorised one. IsValidPointerTrans then checks that object, so
' it must run after GetPointerTrn: while PointerTrans is Nothing it passes everything. The
' validators add pipe-terminated messages to the shared ErrorStr. Caught exceptions are wrapped by
' basGen.LANVOVEXError with the method name and rethrown.
Option Strict Off
Option Explicit On

Partial Public Class bDailyTransactions
	Inherits BusinessCommon
	Implements IDisposable
	
	

	''' <summary>
	''' For voucher type 1039 with CrDr up to 3 and TrnType other than 8, the account must have
	''' AcType 1 and a GL nature from 12 to 21. Inter-branch use must also be allowed unless the
	''' nature is 18 or 19. Each of these failures returns at once. For CrDr above 3, the original
	''' pointer record is looked up by OrgAutoNo and OrgTrnDate.
	''' </summary>
	Private Function IsValidPointerTrans() As Boolean
		Dim RetVal As Boolean = True
		Try
			If PointerTrans Is Nothing Then Return True
			
			With PointerTrans
				If mvarVoucherType = 1039 AndAlso (mvarCrDr <= 3 And TrnType <> 8) Then
					If myAccount Is Nothing = False Then
						If myAccount.AcType <> 1 Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0467") & "|"
							Return False
						End If
						
						If (myAccount.GLPL.AccountNature > 11 And myAccount.GLPL.AccountNature <= 21) Then
						Else
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0468") & "|"
							Return False
						End If
						
						If myAccount.GLPL.InterBranchAllowed = 0 And (myAccount.GLPL.AccountNature <> 18 And myAccount.GLPL.AccountNature <> 19) Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0469") & "|"
							Return False
						End If

						' The nature-12 checks set RetVal instead of returning, so every missing
						' remitter or beneficiary field adds its own message. For example, a blank
						' phone and a blank occupation add two messages, and the method returns
						' False. Because these checks do not return, the CrDr above 3 block below
						' still runs after them.
						If myAccount.GLPL.AccountNature = 12 Then
							If Trim(.RemAdd1) = "" And Trim(.RemAdd2) = "" And Trim(.RemAdd3) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0470") & "|"
							End If
							If Trim(.RemCellPhoneNo) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0471") & "|"
							End If
							If Trim(.RemOccupation) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0472") & "|"
							End If
							If Trim(.RemIdentityNo) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0473") & "|"
							End If

							If Trim(.BenfAdd1) = "" And Trim(.BenfAdd2) = "" And Trim(.BenfAdd3) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0474") & "|"
							End If
							If Trim(.BenfCellPhoneNo) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0475") & "|"
							End If
							If Trim(.BenfOccupation) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0476") & "|"
							End If
							If Trim(.BenfIdentityNo) = "" Then
								RetVal = False
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0477") & "|"
							End If
						End If
					End If
				End If
				
				If mvarCrDr > 3 Then
					Dim ObjPtrs As New bPointerTransactions
					If ObjPtrs.GetRecord(.OrgAutoNo, .OrgTrnDate, mvarBranchCode) = True Then
						' An original with Status 1 is rejected only when this entry is itself
						' authorised.
						If ObjPtrs.Status = 1 And Authorised = 1 Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0478") & "|"
							Return False
						End If
						
						If ObjPtrs.SendToGateway = 1 Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0479") & "|"
							Return False
						End If
						
						If mvarCrDr = 4 Then
							' An original with no beneficiary identity skips the match. Otherwise
							' the two are compared trimmed and case-insensitively, so " ab12"
							' matches "AB12".
							If Trim(ObjPtrs.BenfIdentityNo) <> "" Then
								If UCase(Trim(ObjPtrs.BenfIdentityNo)) <> UCase(Trim(.BenfIdentityNo)) Then
									ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0480") & "|"
									Return False
								End If
							End If
						End If
					Else
						' The original record could not be found, so the reversal is rejected.
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0481") & "|"
						Return False
					End If
					ObjPtrs = Nothing
				End If
			End With
			
			IsValidPointerTrans = RetVal
			Exit Function
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "IsValidPointerTrans", g_modName))
		End Try
	End Function
	
	'TO BE USE FOR Marking PTRN/PTRS (Authorised TRANSACTION)
	Private Function GetPointerTrn() As Boolean
		Try
			' Voucher types other than 1039 and 1040 need no pointer data and count as success.
			If mvarVoucherType <> 1039 And mvarVoucherType <> 1040 Then
				Return True
			End If
			
            ' An unauthorised entry rebuilds PointerTrans from the Particulars text of its bTrnSpl
            ' record. If that record is missing, the function falls through and returns False,
            ' because mvarAuthorised is 0.
            If mvarAuthorised = 0 Then
				Dim TmpdTrnsSpl As New bTrnSpl

                Dim lstrparticulars As String
                Dim VarArrStr As Object

                If TmpdTrnsSpl.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode, Nothing) Then
                    PointerTrans = New bPointerTransactions

                    lstrparticulars = TmpdTrnsSpl.Particulars

                    VarArrStr = Split(lstrparticulars, "|")

                    With PointerTrans
                        .BeneficiaryName = VarArrStr(0)
                        ' With fewer than sixteen parts only the beneficiary name is set.
                        If UBound(VarArrStr) >= 15 Then
                            .BeneficiaryName = VarArrStr(0)
                            ' Fields are indexed back from the last part. With 17 parts (UBound
                            ' 16), RemitterName is part 1, ReferenceNumber part 2, Commission part
                            ' 3, and RemAdd1 through BenfIdentityNo are parts 4 to 15. Part 16 is
                            ' not read here.
                            .Commission = Val(VarArrStr(UBound(VarArrStr) - 13))
                            .ReferenceNumber = VarArrStr(UBound(VarArrStr) - 14)
                            .RemitterName = VarArrStr(UBound(VarArrStr) - 15)

                            .RemAdd1 = Trim(VarArrStr(UBound(VarArrStr) - 12))
                            .RemAdd2 = Trim(VarArrStr(UBound(VarArrStr) - 11))
                            .RemAdd3 = Trim(VarArrStr(UBound(VarArrStr) - 10))
                            .RemCellPhoneNo = Trim(VarArrStr(UBound(VarArrStr) - 9))
                            .RemOccupation = Trim(VarArrStr(UBound(VarArrStr) - 8))
                            .RemIdentityNo = Trim(VarArrStr(UBound(VarArrStr) - 7))

                            .BenfAdd1 = Trim(VarArrStr(UBound(VarArrStr) - 6))
                            .BenfAdd2 = Trim(VarArrStr(UBound(VarArrStr) - 5))
                            .BenfAdd3 = Trim(VarArrStr(UBound(VarArrStr) - 4))
                            .BenfCellPhoneNo = Trim(VarArrStr(UBound(VarArrStr) - 3))
                            .BenfOccupation = Trim(VarArrStr(UBound(VarArrStr) - 2))
                            .BenfIdentityNo = Trim(VarArrStr(UBound(VarArrStr) - 1))
                        End If
                    End With
                    Return True
                End If
            End If
			
			' An authorised entry loads the stored pointer record. If GetRecord fails, the
			' function returns False but leaves a new, unloaded PointerTrans in place.
			If mvarAuthorised = 1 Then
				PointerTrans = New bPointerTransactions
				With PointerTrans
					If .GetRecord(mvarAuto, CDate(mvarTrnDate), mvarBranchCode) Then
						Return True
					End If
				End With
			End If
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "GetPointerTrn", g_modName))
		End Try
	End Function
	
	Private Function UpdateRecMarkInIntMst(ByVal pUpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objAccount As bAccounts
        Dim objInterestMaster As CBSData.dInterestMaster
        Dim TblTrnType As DataTable
		
		Try
			
			
			' Returns True whatever pUpdateMode is. The Finally block releases the local
			' references.
			Return True
			
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "UpdateRecMarkInIntMst", g_modName))
		Finally
			objInterestMaster = Nothing
			TblTrnType = Nothing
			objAccount = Nothing
        End Try
    End Function
	
	Private Function DeletePointerTrans(ByVal pTDBatchNumber As Long, ByVal pTrnDate As Date, ByVal pBrCode As Long, ByVal pTransactionCode As Long) As Boolean
		Dim ObjDb As New CBSData.dPointerTransactions
		Try
			' The arguments are passed in the order transaction code, branch, batch number and
			' date. CInt throws on a Long outside Integer range, and the Catch wraps that error.
			Return (ObjDb.DeleteTrans(CInt(pTransactionCode), CInt(pBrCode), CInt(pTDBatchNumber), pTrnDate))
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "DeletePointerTrans", g_modName))
		End Try
	End Function
	
	''' <summary>
	''' Month numbers outside 1 to 12 fall to Case Else and give 30.
	''' </summary>
	Private Function getLastDayOfMonth(ByVal pMonth As Integer, ByVal pYear As Integer) As Integer
        Dim TmpDay As Integer
		
		Select Case pMonth
			Case 1, 3, 5, 7, 8, 10, 12
				TmpDay = 31
			Case 2
				TmpDay = 28
				' This is the Gregorian leap-year rule: 2024 and 2000 give 29, while 1900 gives
				' 28.
				If (pYear Mod 4 = 0 And pYear Mod 100 <> 0) Or pYear Mod 400 = 0 Then
					TmpDay = 29
				End If
			Case Else
				TmpDay = 30
		End Select
		
		getLastDayOfMonth = TmpDay
	End Function
	
	
	''' <summary>
	''' Only the first returned row is read. DBNull values become 0 or an empty string. On success
	''' the trimmed currency code is stored in mvarCurrencyCode. On failure ErrorStr is replaced
	''' rather than appended to, and the function returns False by falling off the end.
	''' </summary>
	Public Function IsValidForStaffTrn() As Boolean
		Try
			Dim lstrError As String
			Dim TmpAcStatus As Integer
			Dim TmpAcAutho As Integer
			Dim TmpCustStat As Integer
			Dim TmpCustAutho As Integer
			
			Dim TmpBaseType As Integer
			Dim TmpClearBal As Decimal
			Dim TmpCurrCode As String
			Dim TmpCustNo As Long
			Dim ObjDb As New CBSData.dDailytransactions
			
			TmpBaseType = gBaseType(mvarAcNo)
			
			Dim dtbl As DataTable = ObjDb.GetAcDetailsForValidation(TmpBaseType, mvarAcNo, CLng(mvarBranchCode), CDate(mvarTrnDate))
			
			If dtbl.Rows.Count = 0 Then
				lstrError = "A/c Not Found"
				ErrorStr = lstrError & "|"
				Return False
			End If
			
			With dtbl
				' Status 9 is treated as closed, and any nonzero authorisation value as
				' unauthorised. For example, AcStatus 9 with AcAutho 2 yields "A/c Is Closed|"
				' followed by the Trn0028 message.
				TmpAcStatus = CInt(IIf(IsDBNull(.Rows(0).Item("AcStatus")) = True, 0, .Rows(0).Item("AcStatus")))
				TmpAcAutho = CInt(IIf(IsDBNull(.Rows(0).Item("AcAutho")) = True, 0, .Rows(0).Item("AcAutho")))
				TmpCustStat = CInt(IIf(IsDBNull(.Rows(0).Item("custstat")) = True, 0, .Rows(0).Item("custstat")))
				TmpCustAutho = CInt(IIf(IsDBNull(.Rows(0).Item("CustAutho")) = True, 0, .Rows(0).Item("CustAutho")))
				TmpCurrCode = CStr(IIf(IsDBNull(.Rows(0).Item("CurrencyCode")) = True, "", .Rows(0).Item("CurrencyCode")))
				TmpCustNo = CLng(IIf(IsDBNull(.Rows(0).Item("CustomerNumber")) = True, 0, .Rows(0).Item("CustomerNumber")))
				TmpClearBal = CDec(IIf(IsDBNull(.Rows(0).Item("ClearBalance")) = True, 0, .Rows(0).Item("ClearBalance")))
				TmpClearBal = TmpClearBal + IIf(IsDBNull(.Rows(0).Item("PendingClg")) = True, 0, .Rows(0).Item("PendingClg"))
				
				If TmpAcStatus = 9 Then lstrError = "A/c Is Closed|"

                If TmpAcAutho <> 0 Then lstrError = lstrError & GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
				
				' Customer status and authorisation are checked only when the base type from
				' gBaseType is not 1.
				If TmpBaseType <> 1 Then
					If TmpCustStat = 9 Then lstrError = lstrError & GetBusinessMessage(BusinessResource.TransResource, "Trn0482") & "|"
                    If TmpCustAutho <> 0 Then lstrError = lstrError & "Customer is unauthorised|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0483") & "|"
                End If
				
				If lstrError = "" Then
					mvarCurrencyCode = Trim(TmpCurrCode)
					Return True
				Else
					ErrorStr = lstrError
				End If
				
			End With
			
			ObjDb = Nothing
			dtbl = Nothing
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "IsValidForStaffTrn", g_modName))
		End Try
	End Function

    ''' <summary>
    ''' Checks the other entries in the same transfer batch that belong to a different customer from
    ''' the current account.
    ''' </summary>
    Private Function isValidThirdPartyTransfer() As Boolean
        Dim objDB As CBSData.dDailytransactions
        Dim dTbl As DataTable

        Dim lPartyAcNo As Double = 0
        Dim lcAcNo As Double
        Dim lTrnFlag As Boolean
        Dim lciTrnFlag As Boolean

        Try
            objDB = New CBSData.dDailytransactions
            ' The batch is keyed by mvarTransactionCode, or by the branch code when the
            ' transaction code is 0, together with the scroll ID and batch number.
            dTbl = objDB.GetOnLineAcIndListInTrfBatch(CLng(IIf(Me.mvarTransactionCode = 0, mvarBranchCode, mvarTransactionCode)), CLng(Me.mvarScrollID), CLng(Me.mvarTDBatchNumber))

            If dTbl.Rows.Count = 0 Then Return True

            If Me.Accounts Is Nothing = False Then
                ' With no account loaded, the party number stays 0. Rows with a null customer
                ' number also read as 0, so they then count as the same party.
                lPartyAcNo = myAccount.CustomerNumber
            End If

            With dTbl
                For iNo As Integer = 0 To .Rows.Count - 1
                    lTrnFlag = False
                    lciTrnFlag = False
                    lcAcNo = IIf(IsDBNull(.Rows(iNo).Item("CustomerNumber")) = True, 0, .Rows(iNo).Item("CustomerNumber"))

                    If Not IsDBNull(.Rows(iNo).Item("ThirdPartyCrTrfAllow")) = True AndAlso .Rows(iNo).Item("ThirdPartyCrTrfAllow") = 1 Then
                        lTrnFlag = True
                    End If

                    If Not IsDBNull(.Rows(iNo).Item("ThirdPartyDrTrfAllow")) = True AndAlso .Rows(iNo).Item("ThirdPartyDrTrfAllow") = 1 Then
                        lciTrnFlag = True
                    End If

                    ' Only rows on the opposite side from this entry are rejected. Both the credit
                    ' and the debit third-party flags must be 1. For example, with this entry at
                    ' CrDr 1 and another customer's row at CrDr 2, a credit flag of 1 and a debit
                    ' flag of 0 give Trn0485. Rows on the same side are never rejected.
                    If lcAcNo <> lPartyAcNo Then
                        If lTrnFlag = False And Me.mvarCrDr <> .Rows(iNo).Item("CRDR") Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0484") & "|"
                            Return False
                        End If

                        If lciTrnFlag = False And Me.mvarCrDr <> .Rows(iNo).Item("CrDr") Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0485") & "|"
                            Return False
                        End If
                    End If
                Next
            End With

            Return True
        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "isValidThirdPartyTransfer", g_modName))
        Finally
            dTbl = Nothing
            objDB = Nothing
        End Try
    End Function

    Public Function GetListForForexPayment(ByVal pBranchCode As Long, ByVal pAcNo As Double) As DataTable
        Dim ObjDb As New CBSData.dDailytransactions

		Try
			' Returns the data layer's table for the branch and account unchanged.
			Return ObjDb.GetListForForexPayment(pBranchCode, pAcNo)			
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "GetListForForexPayment", g_modName))
		End Try
    End Function
	
	Public Function UpdatePrintedPassBookFlag_Forex(ByVal pBranchCode As Long, ByVal pTrnDate As Date, ByVal pAutoNo As Long) As Boolean
		Dim ObjDb As New CBSData.dDailytransactions

		Try
			' Returns the data layer's result for the entry identified by branch, date and auto
			' number.
			Return (ObjDb.UpdatePrintedPassBookFlag_Forex(pBranchCode, pTrnDate, pAutoNo))
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "UpdatePrintedPassBookFlag_Forex", g_modName))
		End Try
	End Function
	
	Public Function MarkPrintedFlagFromForex_Payment(ByVal pAutoNos As String) As Boolean
		Dim ObjDb As New CBSData.dDailytransactions
		
		Try
			' The pAutoNos text is passed through unchanged, and the data layer's result is
			' returned.
			Return ObjDb.MarkPrintedFlagFromForex_Payment(pAutoNos)
		Catch ex As Exception
			Throw (basGen.LANVOVEXError(ex, "MarkPrintedFlagFromForex_Payment", g_modName))
		End Try
	End Function

End Class
