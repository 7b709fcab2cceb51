' Copies the instance's pending field values into the first row of rsMain, choosing the columns by
' OperationType, so that each step of the instrument's life (booking, authorisation, cheque
' receipt, realisation, return, cancellation, remittance) writes only its own columns. Most
' branches also move the row's status to an IBCStatusEnum value for that step. Zero numbers, empty
' strings and dates that IsDateNull rejects are mostly stored as DBNull. OperationType and the
' fields must be set before the call, and rsMain must already hold at least one row. Any exception
' is wrapped by LANVOVEXError with the method name and g_modName and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.DataAccess.Core
Imports Solroza.Banking.CBS.Functions.Core
Partial Public Class bibc
	Inherits BusinessCommon

	''' <summary>
	''' Only Rows(0) is written, and nothing is saved here; the caller owns rsMain and persists it
	''' afterwards.
	''' </summary>
	Private Sub FillRs()
		Try
			With rsMain

				' An OperationType with no matching Case leaves the row untouched and raises no
				' error.
				Select Case OperationType
					' Booking and lodgement share this full write of the instrument details.
					' Instrument acceptance also resets status further down.
					Case EnIBcOperationType.IbcInstrumentAcceptance, EnIBcOperationType.IbcIbcLodgement
						.Rows(0)("BranchCode") = BranchCode
						' GetRecord runs before YearEndDate is read, so ibcyear is the calendar
						' year of the loaded year-end date. CDate throws if that value is not a
						' date, and the Catch block then wraps the error.
						mBankParameters.GetRecord()
						.Rows(0)("ibcyear") = Year(CDate(mBankParameters.YearEndDate))
						' Each IIf maps an unset value to DBNull so the column stores NULL rather
						' than an empty string or zero. For example, acceptoraddress1 = "" stores
						' DBNull, and billamount = 1500 stores 1500. IIf is a function, so both
						' arms are evaluated and the result is an Object.
						.Rows(0)("AcceptorAddress1") = IIf(acceptoraddress1 = "", DBNull.Value, acceptoraddress1)
						.Rows(0)("AcceptorAddress2") = IIf(acceptoraddress2 = "", DBNull.Value, acceptoraddress2)
						.Rows(0)("AcceptorAddress3") = IIf(acceptoraddress3 = "", DBNull.Value, acceptoraddress3)
						.Rows(0)("AcceptorName") = IIf(acceptorname = "", DBNull.Value, acceptorname)
						.Rows(0)("BillAmount") = IIf(billamount = 0, DBNull.Value, billamount)
						' A date that IsDateNull reports as empty is stored as DBNull rather than
						' as a default date.
						.Rows(0)("BillDate") = IIf(IsDateNull(BillDate), DBNull.Value, BillDate)
						.Rows(0)("ibcdate") = IIf(IsDateNull(ibcdate), DBNull.Value, ibcdate)
						.Rows(0)("BillNumber") = IIf(billnumber = "", DBNull.Value, billnumber)
						.Rows(0)("Condition1") = IIf(condition1 = "", DBNull.Value, condition1)
						.Rows(0)("Condition2") = IIf(condition2 = "", DBNull.Value, condition2)
						.Rows(0)("Condition3") = IIf(condition3 = "", DBNull.Value, condition3)
						.Rows(0)("Condition4") = IIf(condition4 = "", DBNull.Value, condition4)
						.Rows(0)("Condition5") = IIf(condition5 = "", DBNull.Value, condition5)
						.Rows(0)("Condition5") = IIf(condition5 = "", DBNull.Value, condition5)
						.Rows(0)("ibcDate") = IIf(IsDateNull(ibcdate), DBNull.Value, ibcdate)
						.Rows(0)("DraweeAddress1") = IIf(draweeaddress1 = "", DBNull.Value, draweeaddress1)
						.Rows(0)("DraweeAddress2") = IIf(draweeaddress2 = "", DBNull.Value, draweeaddress2)
						.Rows(0)("DraweeAddress3") = IIf(draweeaddress3 = "", DBNull.Value, draweeaddress3)
						.Rows(0)("DraweeName") = IIf(draweename = "", DBNull.Value, draweename)
						.Rows(0)("DrCharge") = IIf(drcharge = 0, DBNull.Value, drcharge)
						.Rows(0)("Duedate") = IIf(IsDateNull(DueDate), DBNull.Value, DueDate)
						.Rows(0)("DueDateCalFrom") = IIf(duedatecalfrom = 0, DBNull.Value, duedatecalfrom)
						.Rows(0)("FromAddress1") = IIf(fromaddress1 = "", DBNull.Value, fromaddress1)
						.Rows(0)("FromAddress2") = IIf(fromaddress2 = "", DBNull.Value, fromaddress2)
						.Rows(0)("FromAddress3") = IIf(fromaddress3 = "", DBNull.Value, fromaddress3)
						.Rows(0)("Fromcity") = IIf(fromcity = "", DBNull.Value, fromcity)
						.Rows(0)("FromName") = IIf(fromname = "", DBNull.Value, fromname)
						.Rows(0)("FromPincode") = IIf(frompincode = 0, DBNull.Value, frompincode)
						.Rows(0)("GoodsDetail") = IIf(goodsdetail = "", DBNull.Value, goodsdetail)
						.Rows(0)("GoodsValue") = IIf(goodsvalue = 0, DBNull.Value, goodsvalue)
						.Rows(0)("Hundy") = IIf(hundy = "", DBNull.Value, hundy)
						.Rows(0)("HundyDate") = IIf(IsDateNull(hundydate), DBNull.Value, hundydate)
						.Rows(0)("IBCNumber") = IIf(ibcnumber = 0, DBNull.Value, ibcnumber)
						.Rows(0)("IBCType") = IIf(ibctype = 0, DBNull.Value, ibctype)
						.Rows(0)("Lrdate") = IIf(IsDateNull(lrdate), DBNull.Value, lrdate)
						.Rows(0)("LrNumber") = IIf(lrnumber = "", DBNull.Value, lrnumber)
						.Rows(0)("NegotiableCharges") = IIf(negotiablecharges = 0, DBNull.Value, negotiablecharges)
						.Rows(0)("OverdueRate") = IIf(overduerate = 0, DBNull.Value, overduerate)
						.Rows(0)("PartyName") = IIf(PartyName = "", DBNull.Value, PartyName)
						.Rows(0)("PartyRemark") = IIf(partyremark = "", DBNull.Value, partyremark)
						.Rows(0)("PeriodDays") = IIf(PeriodDays = 0, DBNull.Value, PeriodDays)
						.Rows(0)("RecCommissionPattern") = IIf(reccommissionpattern = 0, DBNull.Value, reccommissionpattern)
						' CommSubPattern, PostageSubPattern and the two SerTaxInfo values are
						' copied without the DBNull mapping, so a zero or empty value is stored as
						' it stands.
						.Rows(0)("CommSubPattern") = CommSubPattern
						.Rows(0)("reccommission") = IIf(reccommission = 0, DBNull.Value, reccommission)
						.Rows(0)("RecDate") = IIf(IsDateNull(RecDate), DBNull.Value, RecDate)
						.Rows(0)("RecPostagePattern") = IIf(recpostagepattern = 0, DBNull.Value, recpostagepattern)
						.Rows(0)("PostageSubPattern") = PostageSubPattern
						.Rows(0)("recpostage") = IIf(recpostage = 0, DBNull.Value, recpostage)
						.Rows(0)("RecAdjustment") = IIf(recadjustment = 0, DBNull.Value, recadjustment)
						.Rows(0)("Exchange") = IIf(Exchange = 0, DBNull.Value, Exchange)
						.Rows(0)("SBAssBank") = IIf(sbassbank = "", "", sbassbank)
						.Rows(0)("SBAssBranch") = IIf(sbassbranch = "", "", sbassbranch)
						.Rows(0)("recbank") = IIf(recbank = 0, DBNull.Value, recbank)
						.Rows(0)("recbranch") = IIf(recbranch = 0, DBNull.Value, recbranch)
						.Rows(0)("transportName") = IIf(transportname = "", DBNull.Value, transportname)
						.Rows(0)("transportpartyname") = IIf(transportpartyname = "", DBNull.Value, transportpartyname)
						.Rows(0)("YourReference") = IIf(yourreference = "", DBNull.Value, yourreference)
						.Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
						.Rows(0)("basetype") = IIf(BaseType = 0, DBNull.Value, BaseType)
						.Rows(0)("nodenumber") = IIf(nodenumber = 0, DBNull.Value, nodenumber)
						.Rows(0)("OBCType") = IIf(OBCType = 0, DBNull.Value, OBCType)
						.Rows(0)("OBCNumber") = IIf(OBCNumber = 0, DBNull.Value, OBCNumber)
						.Rows(0)("OBCYear") = IIf(OBCYear = 0, DBNull.Value, OBCYear)
						' Only instrument acceptance moves status back to IBCModified. A lodgement
						' keeps whatever status the row already had.
						If OperationType = EnIBcOperationType.IbcInstrumentAcceptance Then
							.Rows(0)("status") = IBCStatusEnum.IBCModified
						End If
						' The DataRow indexer throws for an unknown column name, so LcNo is
						' written only when the loaded table contains it.
						If .Columns.Contains("LcNo") Then
							.Rows(0)("LcNo") = IIf(LcNo = 0, DBNull.Value, LcNo)
						End If
						.Rows(0)("PartyReturnDate") = IIf(IsDateNull(PartyReturnDate), DBNull.Value, PartyReturnDate)
						.Rows(0)("Condition6") = IIf(condition6 = "", DBNull.Value, condition6)
						.Rows(0)("Condition7") = IIf(condition7 = "", DBNull.Value, condition7)
						.Rows(0)("Condition8") = IIf(condition8 = "", DBNull.Value, condition8)
						.Rows(0)("Condition9") = IIf(condition9 = "", DBNull.Value, condition9)
						.Rows(0)("Condition10") = IIf(condition10 = "", DBNull.Value, condition10)
						' The FormC column takes its value from FormCRequired, with zero stored as
						' DBNull.
						.Rows(0)("FormC") = IIf(FormCRequired = 0, DBNull.Value, FormCRequired)
						.Rows(0)("CommSerTaxInfo") = CommSerTaxInfo
						.Rows(0)("PostSerTaxInfo") = PostSerTaxInfo


					' Supervisor authorisation of the booking marks it authorised and records the
					' supervisor.
					Case EnIBcOperationType.IbcSupervisorAuthorisation
						.Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
						.Rows(0)("isBookingAuthorised") = 1S
						.Rows(0)("status") = IBCStatusEnum.IBCBookSupAuth
					' This branch writes the literal status code 9 instead of an IBCStatusEnum
					' member, and also sets isBookingAuthorised to 1.
					Case EnIBcOperationType.IbcDeleteSupervisorAuthorisation
						.Rows(0)("status") = 9
						.Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
						.Rows(0)("isBookingAuthorised") = 1S
					' Cheque receipt records the payment details and always sets ischqreceived to
					' 1 before the realisation test below reads it.
					Case EnIBcOperationType.ChqReceived
						.Rows(0)("trntypechqddrec") = IIf(trntypechqddrec = 0, DBNull.Value, trntypechqddrec)
						.Rows(0)("acno") = IIf(Acno = 0, DBNull.Value, Acno)
						.Rows(0)("chqddnumber") = IIf(chqddnumber = 0, DBNull.Value, chqddnumber)
						.Rows(0)("draweebankcode") = IIf(draweebankcode = 0, DBNull.Value, draweebankcode)
						.Rows(0)("draweebranchname") = IIf(draweebranchname = "", DBNull.Value, draweebranchname)
						.Rows(0)("draweebranchcode") = IIf(draweebranchcode = 0, DBNull.Value, draweebranchcode)
						.Rows(0)("draweebankname") = IIf(DraweebankName = "", DBNull.Value, DraweebankName)
						.Rows(0)("recchqddnumber") = IIf(recchqddnumber = 0, DBNull.Value, recchqddnumber)
						.Rows(0)("recchqdddate") = IIf(IsDateNull(recchqdddate), DBNull.Value, recchqdddate)
						.Rows(0)("rebateamount") = IIf(rebateamount = 0, DBNull.Value, rebateamount)
						.Rows(0)("overdueintererst") = IIf(overdueintererst = 0, DBNull.Value, overdueintererst)
						.Rows(0)("rebateamount") = IIf(rebateamount = 0, DBNull.Value, rebateamount)
						.Rows(0)("custodycharges") = IIf(CustodyCharges = 0, DBNull.Value, CustodyCharges)
						.Rows(0)("cformcharges") = IIf(cformcharges = 0, DBNull.Value, cformcharges)
						.Rows(0)("othercharges") = IIf(OtherCharges = 0, DBNull.Value, OtherCharges)
						.Rows(0)("recamount") = IIf(recamount = 0, DBNull.Value, recamount)
						.Rows(0)("clearingtype") = IIf(ClearingType = 0, DBNull.Value, ClearingType)
						.Rows(0)("recchqdate") = IIf(IsDateNull(recchqdate), DBNull.Value, recchqdate)
						.Rows(0)("recoperator") = IIf(recoperator = 0, DBNull.Value, recoperator)
						.Rows(0)("recchequeby") = IIf(recchequeby = 0, DBNull.Value, recchequeby)
						.Rows(0)("ischqreceived") = 1S
						.Rows(0)("DiscountAmt") = IIf(DiscountAmt = 0, DBNull.Value, DiscountAmt)
						' When recchequeby is not 2, the cheque counts as realised at receipt.
						' isChqRealised copies the 1 just written to isChqReceived, and
						' RealiseDate becomes the branch working date. When recchequeby is 2,
						' these writes wait for the IBcChequeRealised branch.
						If recchequeby <> 2 Then
							.Rows(0)("isChqRealised") = .Rows(0)("isChqReceived")
							.Rows(0)("RealiseDate") = FetchWorkingDate(BranchCode)
							.Rows(0)("status") = IBCStatusEnum.IBCChqReceived
						End If
						' For direct party receipts, the receipt is authorised in the same step.
						' Status becomes IBCChqReceived whatever the value of recchequeby.
						If IsDirectPartyChqReceAutho Then
							.Rows(0)("ChequeReceivedAuthorised") = 1
							.Rows(0)("RecSupervisor") = IIf(recsupervisor = 0, DBNull.Value, recsupervisor)
							.Rows(0)("isChqRealisedAuthorised") = IIf(isChqRealisedAuthorised = 0, DBNull.Value, isChqRealisedAuthorised)
							.Rows(0)("ischqreceivedauthorised") = 1S
							.Rows(0)("status") = IBCStatusEnum.IBCChqReceived
						End If

					' isChqRealisedAuthorised is written only when recchequeby is not 2, which is
					' the case where receipt already marked the cheque realised.
					Case EnIBcOperationType.ChqreceivedAuth
						.Rows(0)("ChequeReceivedAuthorised") = IIf(chequereceivedauthorised = 0, DBNull.Value, chequereceivedauthorised)
						.Rows(0)("RecSupervisor") = IIf(recsupervisor = 0, DBNull.Value, recsupervisor)
						If recchequeby <> 2 Then
							.Rows(0)("isChqRealisedAuthorised") = IIf(isChqRealisedAuthorised = 0, DBNull.Value, isChqRealisedAuthorised)
						End If
						.Rows(0)("ischqreceivedauthorised") = IsChqReceivedAuthorised
						.Rows(0)("ischqreceived") = isChqReceived
						.Rows(0)("status") = IBCStatusEnum.IBCChqReceived
					' Deleting a receipt authorisation rewrites the authorisation and receipt
					' flags from the fields but leaves status unchanged.
					Case EnIBcOperationType.IBcChequeRecDelAuth
						.Rows(0)("ChequeReceivedAuthorised") = IIf(chequereceivedauthorised = 0, DBNull.Value, chequereceivedauthorised)
						.Rows(0)("RecSupervisor") = IIf(recsupervisor = 0, DBNull.Value, recsupervisor)
						.Rows(0)("ischqreceivedauthorised") = IsChqReceivedAuthorised
						.Rows(0)("ischqreceived") = isChqReceived
					' With recchequeby = 2, the realisation is done here instead of at receipt.
					' isChqRealised copies isChqReceived, and RealiseDate is replaced by the
					' branch working date, overriding the realisedate field written just above.
					Case EnIBcOperationType.IBcChequeRealised
						.Rows(0)("RealiseNode") = IIf(RealiseNode = 0, DBNull.Value, RealiseNode)
						.Rows(0)("RealiseOperator") = IIf(RealiseOperator = 0, DBNull.Value, RealiseOperator)
						.Rows(0)("RealiseDate") = IIf(IsDateNull(realisedate), DBNull.Value, realisedate)
						.Rows(0)("RealisationAuthorised") = IIf(realisationauthorised = 0, DBNull.Value, realisationauthorised)
						If recchequeby = 2 Then
							.Rows(0)("isChqRealised") = .Rows(0)("isChqReceived")
							.Rows(0)("RealiseDate") = FetchWorkingDate(BranchCode)
						End If
						.Rows(0)("ischqrealised") = 1S
						.Rows(0)("status") = IBCStatusEnum.IBCChqRealised
					Case EnIBcOperationType.IBcChequeReturned
						' A null flag is stored as 0 rather than DBNull, unlike most other columns
						' in this method.
						.Rows(0)("isChqReturned") = IIf(IsDBNull(isChqReturned), 0, isChqReturned)
						.Rows(0)("isChqReturnedAuthorised") = IIf(IsDBNull(isChqReturnAuthorised), 0, isChqReturnAuthorised)
						If recchequeby = 2 Then
							.Rows(0)("isChqRealisedAuthorised") = IIf(isChqRealisedAuthorised = 0, DBNull.Value, isChqRealisedAuthorised)
						End If
						.Rows(0)("ischqrealisedauthorised") = 1S
						.Rows(0)("status") = IBCStatusEnum.IBCChqReturned
					' Cancellation and its authorisation set their own flags and operators but do
					' not change status.
					Case EnIBcOperationType.IBcChequeCanceled
						.Rows(0)("CancelledOperator") = IIf(cancelledoperator = 0, DBNull.Value, cancelledoperator)
						.Rows(0)("ischqcanceled") = 1S
					Case EnIBcOperationType.IBcChequeCancelledAuth
						.Rows(0)("CancelledSupervisor") = IIf(cancelledsupervisor = 0, DBNull.Value, cancelledsupervisor)
						.Rows(0)("ischqcanceledauthorised") = 1S
						.Rows(0)("OverdueDate") = IIf(IsDateNull(overduedate), DBNull.Value, overduedate)
					' Deleting a cancellation authorisation clears the cancelled flag and returns
					' status to IBCModified.
					Case EnIBcOperationType.IBcChqDelAuth
						.Rows(0)("ischqcanceled") = 0
						.Rows(0)("status") = IBCStatusEnum.IBCModified
					Case EnIBcOperationType.ChqRemittance
						' If no remittance date was supplied, the working date of mvarBranchCode
						' is used. The field remmittancedate is also updated so it matches the
						' row. If that date is also empty, the column stays DBNull.
						.Rows(0)("RemmittanceDate") = IIf(IsDateNull(remmittancedate), DBNull.Value, remmittancedate)
						If IsDateNull(.Rows(0)("RemmittanceDate")) Then
							remmittancedate = FetchWorkingDate(mvarBranchCode)
							.Rows(0)("RemmittanceDate") = IIf(IsDateNull(remmittancedate), DBNull.Value, remmittancedate)
						End If
						.Rows(0)("RemmittanceBank") = IIf(remmittancebank = "", DBNull.Value, remmittancebank)
						.Rows(0)("RemmittanceBranch") = IIf(remmittancebranch = "", DBNull.Value, remmittancebranch)
						.Rows(0)("Favouring") = IIf(Favouring = "", DBNull.Value, Favouring)
						.Rows(0)("RecCommission") = IIf(reccommission = 0, DBNull.Value, reccommission)
						.Rows(0)("RecPostage") = IIf(recpostage = 0, DBNull.Value, recpostage)
						.Rows(0)("Exchange") = IIf(Exchange = 0, DBNull.Value, Exchange)
						.Rows(0)("RemtAmount") = IIf(remtamount = 0, DBNull.Value, remtamount)
						.Rows(0)("rebateamount") = IIf(rebateamount = 0, DBNull.Value, rebateamount)
						.Rows(0)("overdueintererst") = IIf(overdueintererst = 0, DBNull.Value, overdueintererst)
						.Rows(0)("RemtOperator") = IIf(remtoperator = 0, DBNull.Value, remtoperator)
						.Rows(0)("RemtNode") = IIf(remtnode = 0, DBNull.Value, remtnode)
						.Rows(0)("RemtChqddDate") = IIf(IsDateNull(remtchqdddate), DBNull.Value, remtchqdddate)
						.Rows(0)("RemtChqddIndicator") = IIf(remtchqddindicator = 0, DBNull.Value, remtchqddindicator)
						.Rows(0)("RemtGlNo") = IIf(remtglno = 0, DBNull.Value, remtglno)
						.Rows(0)("RemtRemark") = IIf(remtremark = "", DBNull.Value, remtremark)
						.Rows(0)("VoucherNumber") = IIf(VoucherNumber = 0, DBNull.Value, VoucherNumber)
						.Rows(0)("ischqremitted") = 1S
						.Rows(0)("status") = IBCStatusEnum.IBCChqRemitted

					' Remittance authorisation records the supervisor and node and moves status to
					' IBCChqRemitAuth.
					Case EnIBcOperationType.ChqRemittanceAuth
						.Rows(0)("RemtSupervisor") = IIf(remtsupervisor = 0, DBNull.Value, remtsupervisor)
						.Rows(0)("RealiseNode") = IIf(RealiseNode = 0, DBNull.Value, RealiseNode)
						.Rows(0)("remittanceauthorised") = 1S
						.Rows(0)("status") = IBCStatusEnum.IBCChqRemitAuth

					' Recording a return moves status to IBCReturned and sets isbookingauthorised
					' to 1.
					Case EnIBcOperationType.IBcReturn
						.Rows(0)("ReturnNode") = IIf(returnnode = 0, DBNull.Value, returnnode)
						.Rows(0)("Returnoperator") = IIf(returnoperator = 0, DBNull.Value, returnoperator)
						.Rows(0)("ReturnReason") = IIf(ReturnReason = 0, DBNull.Value, ReturnReason)
						.Rows(0)("ReturnReason") = IIf(ReturnReason = 0, DBNull.Value, ReturnReason)
						.Rows(0)("status") = IBCStatusEnum.IBCReturned
						.Rows(0)("isbookingauthorised") = 1S
						.Rows(0)("ReturnChgReq") = IIf(ReturnChgReq = 0, DBNull.Value, ReturnChgReq)
						.Rows(0)("PatternNo") = IIf(PatternNo = "", DBNull.Value, PatternNo)
						.Rows(0)("subpatternno") = IIf(subpatternno = "", DBNull.Value, subpatternno)
						' ChgFromAcNo is gated on ReturnChgReq rather than on its own value. The
						' account is stored only when return charges are requested, and is DBNull
						' otherwise.
						.Rows(0)("ChgFromAcNo") = IIf(ReturnChgReq = 0, DBNull.Value, ChgFromAcNo)
						.Rows(0)("ChargesAmt") = IIf(ChargesAmt = 0, DBNull.Value, ChargesAmt)
					' Return authorisation also records OverdueDate, with empty dates stored as
					' DBNull.
					Case EnIBcOperationType.IBcReturnAuth
						.Rows(0)("ReturnSupervisor") = IIf(returnsupervisor = 0, DBNull.Value, returnsupervisor)
						.Rows(0)("status") = IBCStatusEnum.IBCReturnAuth
						.Rows(0)("isbookingauthorised") = 1S
						.Rows(0)("OverdueDate") = IIf(IsDateNull(overduedate), DBNull.Value, overduedate)
					' Deleting a return authorisation puts status back to IBCBookSupAuth and
					' clears the return reason, node and operator to 0 rather than DBNull.
					Case EnIBcOperationType.IBcDeleteReturnAuth
						.Rows(0)("ReturnSupervisor") = IIf(returnsupervisor = 0, DBNull.Value, returnsupervisor)
						.Rows(0)("status") = IBCStatusEnum.IBCBookSupAuth
						.Rows(0)("ReturnReason") = 0
						.Rows(0)("returnnode") = 0
						.Rows(0)("returnoperator") = 0
					Case EnIBcOperationType.IBcAcceptance

						' Acceptance only records the acceptance date and moves status to
						' IBCAccepted.
						.Rows(0)("AcceptanceDate") = IIf(IsDateNull(acceptancedate), DBNull.Value, acceptancedate)
						.Rows(0)("status") = IBCStatusEnum.IBCAccepted
					' Deleting a cheque remittance clears isChqRemitted and sets status back to
					' IBCReturnAuth.
					Case EnIBcOperationType.IBcDelChqRemit
						.Rows(0)("status") = IBCStatusEnum.IBCReturnAuth
						.Rows(0)("isChqRemitted") = 0
				End Select
			End With
		Catch ex As Exception
			' The error is rethrown wrapped, so callers get the method name and g_modName along
			' with the original exception.
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub
End Class
