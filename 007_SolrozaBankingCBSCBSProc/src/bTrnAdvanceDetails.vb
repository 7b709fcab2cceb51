' Loads and saves one trnAdvancedetails row and posts silent interest recoveries. The row sits in
' the shared rsMain table: GetRecord loads it and copies row 0 into the properties, and
' InsertUpdateRecord copies the properties back, saves through dTrnAdvanceDetails and re-reads
' them. GetLateInt also replaces rsMain, with a summed late-interest result.
' Silent_Interest_Vouchers splits a received amount between the account's penal and regular
' interest balances and posts each part through GenerateGLPLVoucherForSilent. It then lowers those
' balances on the account master and, for loans, updates the loan record.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTrnAdvanceDetails
    Inherits BusinessCommon

	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnAdvanceDetails"

    ''' <summary>
    ''' Backing fields for one trnAdvancedetails row. A zero here stands for a NULL column in both
    ''' directions, through FillProperties and FillRs.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarDailyAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarAcNo As Double
    Private mvarLateIntDue As Decimal
    Private mvarLateIntRec As Decimal
    Private mvarSilentIntRec As Decimal
    Private mvarSilentcharges As Decimal
    Private mvarSilentPenal As Decimal

    ''' <summary>
    ''' Shared table holding the current row. It is replaced by every GetRecord and GetLateInt call
    ''' and written by FillRs, so its content depends on whichever of these ran last.
    ''' </summary>
    Private rsMain As DataTable
	
	Public Property TrnDate() As Object
		Get
			TrnDate = mvarTrnDate
		End Get
		Set(ByVal Value As Object)
			mvarTrnDate = Value
		End Set
	End Property

	Public Property DailyAuto() As Int32
		Get
			DailyAuto = mvarDailyAuto
		End Get
		Set(ByVal Value As Int32)
			mvarDailyAuto = Value
		End Set
	End Property

	Public Property BranchCode() As Int32
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Int32)
			mvarBranchCode = Value
		End Set
	End Property

	Public Property AcNo() As Double
		Get
			AcNo = mvarAcNo
		End Get
		Set(ByVal Value As Double)
			mvarAcNo = Value
		End Set
	End Property

	Public Property LateIntDue() As Decimal
		Get
			LateIntDue = mvarLateIntDue
		End Get
		Set(ByVal Value As Decimal)
			mvarLateIntDue = Value
		End Set
	End Property

	Public Property LateIntRec() As Decimal
		Get
			LateIntRec = mvarLateIntRec
		End Get
		Set(ByVal Value As Decimal)
			mvarLateIntRec = Value
		End Set
	End Property

	Public Property SilentIntRec() As Decimal
		Get
			SilentIntRec = mvarSilentIntRec
		End Get
		Set(ByVal Value As Decimal)
			mvarSilentIntRec = Value
		End Set
	End Property

	Public Property Silentcharges() As Decimal
		Get
			Silentcharges = mvarSilentcharges
		End Get
		Set(ByVal Value As Decimal)
			mvarSilentcharges = Value
		End Set
	End Property

	Public Property SilentPenal() As Decimal
		Get
			SilentPenal = mvarSilentPenal
		End Get
		Set(ByVal Value As Decimal)
			mvarSilentPenal = Value
		End Set
	End Property

	''' <summary>
	''' Copies row 0 of rsMain into the properties, turning NULL into 0 for the numeric columns and
	''' keeping DBNull for TrnDate. It needs at least one row, otherwise Rows(0) throws.
	''' </summary>
	Private Sub FillProperties()
		Try
			With rsMain
				TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")) = True, DBNull.Value, .Rows(0)("TrnDate"))
				DailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")) = True, 0, .Rows(0)("DailyAuto"))
				BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")) = True, 0, .Rows(0)("BranchCode"))
				AcNo = IIf(IsDBNull(.Rows(0)("AcNo")) = True, 0, .Rows(0)("AcNo"))
                LateIntDue = IIf(IsDBNull(.Rows(0)("LateIntDue")) = True, 0, .Rows(0)("LateIntDue"))
				LateIntRec = IIf(IsDBNull(.Rows(0)("LateIntRec")) = True, 0, .Rows(0)("LateIntRec"))
				SilentIntRec = IIf(IsDBNull(.Rows(0)("SilentIntRec")) = True, 0, .Rows(0)("SilentIntRec"))
				Silentcharges = IIf(IsDBNull(.Rows(0)("Silentcharges")) = True, 0, .Rows(0)("Silentcharges"))
                SilentPenal = IIf(IsDBNull(.Rows(0)("SilentPenal")) = True, 0, .Rows(0)("SilentPenal"))
            End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub

	''' <summary>
	''' Reverse of FillProperties: it writes each property into row 0 and stores 0 as NULL. A real
	''' zero amount is therefore saved as NULL and reads back as 0. TrnDate is written as held,
	''' DBNull included.
	''' </summary>
	Private Sub FillRs()
		Try
			With rsMain
				.Rows(0)("TrnDate") = TrnDate
				.Rows(0)("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
				.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
				.Rows(0)("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Rows(0)("LateIntDue") = IIf(LateIntDue = 0, DBNull.Value, LateIntDue)
				.Rows(0)("LateIntRec") = IIf(LateIntRec = 0, DBNull.Value, LateIntRec)
				.Rows(0)("SilentIntRec") = IIf(SilentIntRec = 0, DBNull.Value, SilentIntRec)
				.Rows(0)("Silentcharges") = IIf(Silentcharges = 0, DBNull.Value, Silentcharges)
                .Rows(0)("SilentPenal") = IIf(SilentPenal = 0, DBNull.Value, SilentPenal)
            End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub

	''' <summary>
	''' Returns True only when the query yields a row, after loading that row into the properties.
	''' With no rows, rsMain is still replaced by the empty result and the function returns False by
	''' default, leaving the properties unchanged.
	''' </summary>
	Public Function GetRecord(ByVal mTrnDate As Object, ByVal mDailyAuto As Int32, Optional ByVal strsql As Object = Nothing) As Boolean
        Dim objDtrnAdvance As dTrnAdvanceDetails
        Try
            objDtrnAdvance = New dTrnAdvanceDetails
            rsMain = objDtrnAdvance.GetRecord(mTrnDate, mDailyAuto, strsql)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objDtrnAdvance = Nothing
        End Try
    End Function

	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objDtrnAdvance As dTrnAdvanceDetails
		Try
            objDtrnAdvance = New dTrnAdvanceDetails
			' With no table loaded, the always-false condition 1=2 fetches the column layout of
			' trnAdvancedetails with no rows. GetRecord then returns False, so the properties the
			' caller has set are not overwritten.
			If rsMain Is Nothing Then
				rsMain = New DataTable
				GetRecord(TrnDate, DailyAuto, dbHelper.GetSelectQuery("trnAdvancedetails") & " where 1=2")
			End If
			' Insert appends a blank row; on the table from the 1=2 query it becomes row 0, the
			' row FillRs writes. Update writes over row 0 of whatever rsMain holds, so it needs a
			' row loaded earlier.
			If UpdateMode = DataUpdateEnum.Insert Then
				Dim dRow As DataRow = rsMain.NewRow
				rsMain.Rows.Add(dRow)
			End If
			FillRs()
            Dim blnReturn As Boolean = objDtrnAdvance.InsertUpdateRecord(rsMain)
			' Reading the row back brings the properties in line with what was saved.
			FillProperties()
			objDtrnAdvance = Nothing
			Return blnReturn
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		Finally
			objDtrnAdvance = Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the late interest logged for one account on one date. For example, log rows of 1.234
	''' and 2.345 sum to 3.579 and round to 3.58. With no log rows SUM yields NULL, and the
	''' null-replacement function turns that into 0.
	''' </summary>
	Public Function GetLateInt(ByVal mTrnDate As Object, ByVal mAcNo As Double) As Decimal
		Dim objDTrnAdvance As dTrnAdvanceDetails
		Try
			objDTrnAdvance = New dTrnAdvanceDetails
            Dim strSql As String = "select " & objDTrnAdvance.GetIsNullForSQL & "(round(sum(lateint),2),0) as LateIntDue from lateintlog " & _
                                    "where acno = " & CStr(mAcNo) & " and trndate = '" & objDTrnAdvance.GetDateStringForSQL(CDate(mTrnDate), False) & "'"
			' The custom SQL goes through GetRecord with a DailyAuto of 1. The result replaces
			' rsMain, so any advance row loaded earlier is no longer held afterwards.
			rsMain = objDTrnAdvance.GetRecord(mTrnDate, 1, strSql)
			If rsMain.Rows.Count <> 0 Then
				Return CDec(rsMain.Rows(0)("LateIntDue"))
			Else
				Return CDec(0)
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetLateInt", g_modName)
		Finally
			objDTrnAdvance = Nothing
		End Try
	End Function

	''' <summary>
	''' Applies RecAmt first to the account master's PenalInterestInd7 and then to InterestInd7,
	''' posts a voucher for each part taken, and writes back what remains of each balance. For
	''' example, RecAmt 150 with PenalInterestInd7 100 and InterestInd7 80 gives a 100 Penal
	''' Interest voucher and a 50 Debit Interest voucher. That leaves penal at 0 and interest at 30,
	''' and for a loan it adds 50 to the loan's due silent interest.
	''' </summary>
	Public Sub Silent_Interest_Vouchers(ByVal RecAmt As Decimal, ByVal objDaily As uDailyTransactions,
											ByVal mWorkingDate As Object, ByVal mBranchCode As Int32, ByVal mTerminalId As Int16, ByVal mOperator As Int32, ByVal mCurrencyCode As String, Optional ByRef pShowVchrList As Boolean = False)
		' These locals hide the class properties of the same names, so nothing done here changes
		' SilentIntRec or SilentPenal on the object.
		Dim SilentIntRec As Decimal
		Dim SilentIntRecDue As Decimal
		Dim SilentChargesBal As Decimal
		Dim SilentPenal As Decimal
        ' tmpInt ends up holding the amount of the last voucher generated, and that is the value
        ' later added to the loan record.
        Dim tmpInt As Decimal
		Dim rsAcType As bAccountType
		Dim rsAcTypeBr As bAccountTypeBr
		Dim objAcMaster As bAccountMaster

		Dim BaseType As Int32
		Dim GlAcNo As Double
		Dim rsLoan As bLoanDetails
		Dim objDailyTrn As bDailyTransactions
		Dim mParticulars As String
		Dim DueSilentCharges As Decimal
		Dim trncrdrsil As Int32
		Dim trntypesil As Integer
		Dim trnnumsil As Long
		Dim accountsil As Double
		Try
			' pShowVchrList is reset only after this check, so a zero amount returns with the
			' caller's value untouched.
			If RecAmt = 0 Then Exit Sub
			pShowVchrList = False
			trncrdrsil = objDaily.CrDr
			trntypesil = objDaily.TrnType
			trnnumsil = objDaily.Auto_Renamed
			' The original account is kept aside because GenerateGLPLVoucherForSilent can point
			' objDaily.AcNo at a GL account before the loan record is read.
			accountsil = objDaily.AcNo
			objDailyTrn = New bDailyTransactions
			rsAcTypeBr = New bAccountTypeBr
			objAcMaster = New bAccountMaster
			rsAcType = New bAccountType

            ' Only accounts whose master has InterestIndDr equal to 2 go further. A missing master
            ' also ends the sub without error.
            If objAcMaster.GetRecord(objDaily.AcNo, True) Then
                If objAcMaster.InterestIndDr <> 2 Then Exit Sub
            Else
                Exit Sub
            End If

            If rsAcType.GetRecord(gAccountType(objDaily.AcNo), mCurrencyCode) = False Then Exit Sub

            BaseType = rsAcType.BaseType

            ' The branch-level account type must exist and have ReceivedCPI set. Its
            ' ReceivableAccounting, CreatePartyVoucher and ReceivableEntry flags steer the
            ' postings below.
            If rsAcTypeBr.GetRecord(gAccountType(objDaily.AcNo), mBranchCode, mCurrencyCode, True) Then
                If rsAcTypeBr.ReceivedCPI Then
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            'Total Silent Interest And charges
            SilentIntRecDue = RecAmt

            'Calculating Penalinterest and Regular Interest
            With objDailyTrn
                ' objDailyTrn is a template shared by every voucher posted below. The Amount set
                ' here is 0 because tmpInt is not yet assigned, and GenerateGLPLVoucherForSilent
                ' overwrites it for each voucher.
                .InitTrn()
                .Amount = tmpInt
                .EntryNode = mTerminalId
                .OperatorID = mOperator
                .Supervisor = mOperator
                .Authorised = True
                .AuthorisationNode = mTerminalId
                ' The date comes from the branch working date, while scroll, voucher source and
                ' type, batch number and value date are copied from the originating transaction.
                .TrnDate = FetchWorkingDate(mBranchCode)
                .SystemGenerated = 1
                .ScrollID = objDaily.ScrollID
                .VoucherTakenFrom = objDaily.VoucherTakenFrom
                .VoucherType = objDaily.VoucherType
                .TDBatchNumber = objDaily.TDBatchNumber
                .ValueDate = objDaily.ValueDate
            End With
            SilentIntRec = RecAmt
            mParticulars = "Charges"
            ' Penal interest is taken first. When RecAmt exceeds the absolute size of the penal
            ' balance, the whole balance is recovered and the rest carries on to regular interest.
            ' Otherwise all of RecAmt goes here and RecAmt becomes 0, which is Nothing for
            ' Decimal.
            If (RecAmt <> 0) And (objAcMaster.PenalInterestInd7 <> 0) Then
                If RecAmt > Math.Abs(objAcMaster.PenalInterestInd7) Then
                    SilentIntRec = Math.Abs(objAcMaster.PenalInterestInd7)
                    RecAmt = RecAmt - objAcMaster.PenalInterestInd7
                Else
                    SilentIntRec = RecAmt
                    RecAmt = Nothing
                End If
                mParticulars = "Penal Interest"
                'Purpose:Writing L/a Penal Entry for LoanAcc if Silentcharges here
                If SilentIntRec > Math.Abs(objAcMaster.PenalInterestInd7) Then
                    SilentPenal = Nothing
                Else
                    SilentPenal = objAcMaster.PenalInterestInd7 - SilentIntRec
                End If
                ' A ReceivableAccounting of 0 posts to the type's interest received account, and
                ' any other value posts to its interest payable account.
                If rsAcTypeBr.ReceivableAccounting = 0 Then
                    GlAcNo = rsAcType.InterestReceivedAccount
                Else
                    GlAcNo = rsAcType.InterestPayableAccount
                End If
                If (GlAcNo <> 0) And (SilentIntRec <> 0) Then
                    tmpInt = SilentIntRec
                    GenerateGLPLVoucherForSilent(SilentIntRec, GlAcNo, objDailyTrn, objAcMaster, mParticulars, mOperator, mTerminalId, rsAcTypeBr, objDaily) 'For generating GLPL Vochers for Silent 
                End If
            End If
            ' Regular interest gets only what the penal step left over, split the same way. Any
            ' RecAmt still left after both steps is not posted here.
            If (RecAmt <> 0) And (objAcMaster.InterestInd7 <> 0) Then
                If RecAmt > Math.Abs(objAcMaster.InterestInd7) Then
                    SilentIntRec = Math.Abs(objAcMaster.InterestInd7)
                    RecAmt = RecAmt - objAcMaster.InterestInd7
                Else
                    SilentIntRec = RecAmt
                    RecAmt = Nothing
                End If
                mParticulars = "Debit Interest"

                'Purpose:Writing L/a Penal Entry for LoanAcc if Silentcharges here
                If SilentIntRec > Math.Abs(objAcMaster.InterestInd7) Then
                    SilentChargesBal = Nothing
                Else
                    SilentChargesBal = objAcMaster.InterestInd7 - SilentIntRec
                End If

                If rsAcTypeBr.ReceivableAccounting = 0 Then
                    GlAcNo = rsAcType.InterestReceivedAccount
                Else
                    GlAcNo = rsAcType.InterestPayableAccount
                End If
                If (GlAcNo <> 0) And (SilentIntRec <> 0) Then
                    tmpInt = SilentIntRec
                    GenerateGLPLVoucherForSilent(SilentIntRec, GlAcNo, objDailyTrn, objAcMaster, mParticulars, mOperator, mTerminalId, rsAcTypeBr, objDaily) 'For generating GLPL Vochers for Silent 
                End If
            End If

            ' The master is read again. Only balances that are non-zero on the reloaded record are
            ' replaced with the remainders computed above before saving.
            If objAcMaster.GetRecord(objDaily.AcNo, True) Then
                If (SilentIntRecDue <> 0) And (objAcMaster.PenalInterestInd7 <> 0) Then
                    objAcMaster.PenalInterestInd7 = SilentPenal
                End If
                If (SilentIntRecDue <> 0) And (objAcMaster.InterestInd7 <> 0) Then
                    objAcMaster.InterestInd7 = SilentChargesBal
                End If
                objAcMaster.InsertUpdateRecord(DataUpdateEnum.Update)
            End If

            ' For loan accounts, tmpInt is added to the loan's due silent interest, due interest
            ' and received interest, and the same amount is taken off the recovered principal on
            ' the originating transaction.
            If BaseType = BaseTypeEnum.LoansAndAdvances Then
                rsLoan = New bLoanDetails
                If rsLoan.GetRecord(accountsil) Then
                    rsLoan.DueSilentCharges = rsLoan.DueSilentCharges + DueSilentCharges
                    rsLoan.DueSilentInterest = rsLoan.DueSilentInterest + tmpInt
                    rsLoan.DueCharges = rsLoan.DueCharges + DueSilentCharges
                    rsLoan.RecCharges = rsLoan.RecCharges + DueSilentCharges
                    rsLoan.DueInterest = rsLoan.DueInterest + tmpInt
                    rsLoan.RecInterest = rsLoan.RecInterest + tmpInt
                    objDaily.LoanRecPrinciple = objDaily.LoanRecPrinciple - (tmpInt + DueSilentCharges)
                    rsLoan.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Silent_Interest_Vouchers", g_modName)
        Finally
            objDailyTrn = Nothing
            rsAcTypeBr = Nothing
            objAcMaster = Nothing
            rsAcType = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Posts one silent recovery of Amount to GL account tAccount through the shared objTrn. Fields
    ''' of objTrn not set here carry over from the caller's template and from earlier inserts. With
    ''' CreatePartyVoucher set, the customer account is debited and the GL account credited as
    ''' separate transfers. Otherwise the GL leg takes the originating transaction's CrDr and type,
    ''' and the originating transaction itself is adjusted and inserted.
    ''' </summary>
    Private Sub GenerateGLPLVoucherForSilent(ByVal Amount As Decimal, ByVal tAccount As Double,
                                              ByVal objTrn As bDailyTransactions, ByVal objAcMAster As bAccountMaster,
                                              ByVal Particulars As String, ByVal mOperator As Int32, ByVal mTerminalId As Int32,
                                              ByVal objActypeBr As bAccountTypeBr, ByVal objDaily As uDailyTransactions)
        Dim objGlPl As bGLPL
        Dim bCrDr As Int32
        Dim bTrnType As Int32

        Try
            bCrDr = objDaily.CrDr
            bTrnType = objDaily.TrnType
            objTrn.Amount = Amount

            If objActypeBr.CreatePartyVoucher Then
                With objTrn
                    .AcType = gAccountType(objAcMAster.Acno)
                    .CrDr = TransactionNatureEnum.Debit
                    .TrnType = TransactionTypeEnum.Transfer
                    .AcNo = objAcMAster.Acno
                    .BranchCode = objDaily.BranchCode
                    .Particulars = Particulars
                    .Supervisor = mOperator
                    .Authorised = True
                    .EntryNode = mTerminalId
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
                ' Once the party has been debited, the GL leg becomes the matching credit
                ' transfer.
                bCrDr = TransactionNatureEnum.Credit
                bTrnType = TransactionTypeEnum.Transfer
            End If

            objGlPl = New bGLPL
            ' Nothing is posted on the GL side unless the GL account record is found.
            If objGlPl.GetRecord(tAccount, Nothing) Then
                With objTrn
                    .BranchCode = objDaily.BranchCode
                    .CrDr = bCrDr
                    .TrnType = bTrnType
                    .AcNo = tAccount
                    .AcType = gAccountType(tAccount)
                    .Particulars = objAcMAster.Acno & " " & Particulars
                    .Supervisor = mOperator
                    .Authorised = True
                    .AuthorisationNode = mTerminalId
                    .TrnProcessType = TransProcessEnum.Silent
                    If objActypeBr.CreatePartyVoucher Then
                        objTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
                    Else
                        With objDaily
                            ' When the recovery equals the whole transaction, the transaction is
                            ' redirected to the GL account instead of adding a second entry.
                            ' Otherwise it is reduced by Amount and a separate GL entry carries
                            ' the recovery; for example, a 500 transaction with Amount 100 leaves
                            ' 400 on it and posts a 100 GL entry.
                            If objDaily.Amount = Amount Then
                                .AcNo = objGlPl.AcNo
                                .AcType = gAccountType(objGlPl.AcNo)
                            Else
                                If gBaseType(objDaily.AcNo) = BaseTypeEnum.LoansAndAdvances Then
                                    'NA
                                End If
                                .Amount = .Amount - Amount
                                .TrnProcessType = TransProcessEnum.Silent
                                objTrn.Particulars = .AcNo & " " & Particulars
                                objTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            ' The originating transaction is inserted in both cases, with its
                            ' account or amount as changed above.
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If
                End With
                ' With ReceivableEntry set, one more entry with the same CrDr as the GL leg is
                ' posted against the customer account under the NewLoanLedgerfees transaction
                ' type.
                If objActypeBr.ReceivableEntry Then
                    With objTrn
                        .AcType = gAccountType(objAcMAster.Acno)
                        .CrDr = bCrDr
                        .TrnType = TransactionTypeEnum.NewLoanLedgerfees
                        .AcNo = objAcMAster.Acno
                        .Particulars = Particulars
                        .Supervisor = mOperator
                        .AuthorisationNode = mTerminalId
                        .Authorised = True
                        .TrnProcessType = TransProcessEnum.Silent
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                End If
            Else
                tAccount = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateGLPLVoucherForSilent", g_modName)
        Finally
            objGlPl = Nothing
        End Try
    End Sub
End Class
