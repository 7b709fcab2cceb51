' Holds one clearing transaction in properties and moves it to and from a single DataRow, which is
' loaded, validated and saved through a dClearingTransactions data object. GetRecord fills rsMain
' and drMain, copies the row into properties and, unless the transaction is being credit-posted or
' passed to authorisation, loads multiple-credit lines and runs IsValid. InsertUpdateRecord sets
' defaults for a new entry, writes the properties back with FillRs, saves the table and may then
' book the multiple-credit transactions. rsMain, drMain and the blnPass and blnReject flags are
' shared across these calls, so drMain must point at a row before FillRs runs.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class uCleringTransactions
	Inherits BusinessCommon


    Dim objDlyPost As New uDailyTransactions
    ''' <summary>
    ''' Declared with an upper bound of 6, so each array has seven slots, indexes 0 to 6.
    ''' </summary>
    Dim vrTotClgTpChq(6) As Object
    Dim vrTotClgTpAmt(6) As Object

    ''' <summary>
    ''' Both collections are created again in Class_Initialize_Renamed, so every new instance starts
    ''' with empty multiple-credit and multiple-cheque data.
    ''' </summary>
    Public ObjTrnClgMultipleCrColl As New bTrnClgMultipleCreditColl
    Public ObjMultipleChq As New bMultipleChqBookingClg

    Private objTrans As dClearingTransactions = New dClearingTransactions

    ''' <summary>
    ''' Copies every property into the current drMain row. Numeric zero, empty strings and values
    ''' that are not dates are stored as DBNull. Some columns, such as BranchCode, Status, LotNo and
    ''' the loan recovery amounts, are written as they stand. drMain must already be set, or the
    ''' With block fails and the error is wrapped and rethrown.
    ''' </summary>
    Private Sub FillRs()
        Try
            With drMain
                .Item("TrnDate") = IIf(IsDate(TrnDate), TrnDate, System.DBNull.Value)
                .Item("BranchCode") = BranchCode
                .Item("Acno") = AcNo
                .Item("DepositNumber") = DepositNumber
                .Item("Status") = Status
                .Item("Type") = IIf(TrnType = 0, System.DBNull.Value, TrnType)
                .Item("ClgType") = IIf(ClgType = 0, System.DBNull.Value, ClgType)
                .Item("CrDr") = IIf(CrDr = 0, System.DBNull.Value, CrDr)
                .Item("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                .Item("BankCode") = IIf(BankCode = 0, System.DBNull.Value, BankCode)
                .Item("ClgBranch") = ClgBranch
                .Item("CreditMultiIndicator") = CreditMultiIndicator
                .Item("Marking") = IIf(Marking = 0, System.DBNull.Value, Marking)
                .Item("ReasonCode") = ReasonCode
                .Item("ReturnIndicator") = ReturnIndicator
                .Item("ReturnCharges") = ReturnCharges
                .Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                .Item("DrawerName") = IIf(drawername = "", System.DBNull.Value, drawername)
                .Item("LocalHome") = IIf(LocalHome = 0, System.DBNull.Value, LocalHome)
                .Item("AcType") = IIf(AcType = 0, System.DBNull.Value, AcType)
                .Item("LedgerNumber") = IIf(LedgerNumber = 0, System.DBNull.Value, LedgerNumber)
                .Item("ChequeNumber") = IIf(ChequeNumber = 0, System.DBNull.Value, ChequeNumber)
                .Item("ChequeAlpha") = IIf(ChequeAlpha = "", System.DBNull.Value, ChequeAlpha)
                .Item("ChequeDate") = IIf(Not IsDate(ChequeDate), System.DBNull.Value, ChequeDate)
                .Item("GovtHead") = IIf(GovtHead = 0, System.DBNull.Value, GovtHead)
                .Item("GovtSubHead") = IIf(GovtSubHead = 0, System.DBNull.Value, GovtSubHead)
                .Item("RefNo") = IIf(RefNo = "", System.DBNull.Value, RefNo)
                .Item("RefDesc") = IIf(RefDesc = "", System.DBNull.Value, RefDesc)
                .Item("PartyName") = IIf(PartyName = "", System.DBNull.Value, PartyName)
                .Item("PassingIndicator") = IIf(PassingIndicator = 0, System.DBNull.Value, PassingIndicator)
                .Item("LoanAdjIndicator") = IIf(LoanAdjIndicator = 0, System.DBNull.Value, LoanAdjIndicator)
                .Item("FriTransIndicator") = IIf(FriTransIndicator = 0, System.DBNull.Value, FriTransIndicator)
                .Item("VoucherNumber") = IIf(VoucherNumber = 0, System.DBNull.Value, VoucherNumber)
                .Item("VoucherTakenFrom") = IIf(VoucherTakenFrom = 0, System.DBNull.Value, VoucherTakenFrom)
                .Item("VoucherType") = IIf(VoucherType = 0, System.DBNull.Value, VoucherType)
                .Item("ScrollID") = IIf(ScrollID = 0, System.DBNull.Value, ScrollID)
                .Item("TDBatchNumber") = IIf(TDBatchNumber = 0, System.DBNull.Value, TDBatchNumber)
                .Item("AdviceFlag") = IIf(AdviceFlag = 0, System.DBNull.Value, AdviceFlag)
                .Item("SystemGenerated") = IIf(SystemGenerated = 0, System.DBNull.Value, SystemGenerated)
                .Item("CorrectionInd") = IIf(CorrectionInd = 0, System.DBNull.Value, CorrectionInd)
                .Item("CorrectionTime") = IIf(IsNothing(CorrectionTime), System.DBNull.Value, CorrectionTime)
                .Item("CorrectionOperator") = IIf(CorrectionOperator = 0, System.DBNull.Value, CorrectionOperator)
                .Item("CorrectionAuthoriser") = IIf(CorrectionAuthoriser = 0, System.DBNull.Value, CorrectionAuthoriser)
                .Item("CorrectionNode") = IIf(CorrectionNode = 0, System.DBNull.Value, CorrectionNode)
                .Item("ValueDate") = IIf(IsDate(ValueDate), ValueDate, System.DBNull.Value)
                ' This is the reverse of the other columns: a DBNull value becomes 0 here, so the
                ' column always receives a number.
                .Item("ValueAuto") = IIf(IsDBNull(ValueAuto), 0, ValueAuto)
                .Item("PrintedInPassBook") = IIf(PrintedInPassBook = 0, System.DBNull.Value, PrintedInPassBook)
                .Item("LockTrn") = LockTrn
                .Item("EntryTime") = IIf(IsNothing(EntryTime), System.DBNull.Value, EntryTime)
                .Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
                .Item("AuthorisationTime") = IIf(IsNothing(AuthorisationTime), System.DBNull.Value, AuthorisationTime)
                .Item("AuthorisationNode") = IIf(AuthorisationNode = 0, System.DBNull.Value, AuthorisationNode)
                .Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Item("Authorised") = Authorised
                ' A channel that was never set is stored as 0, not DBNull.
                .Item("ChannelID") = IIf(IsNothing(mvarChannelID), 0, mvarChannelID)
                .Item("ChannelSubID") = IIf(IsNothing(mvarChannelSubID), 0, mvarChannelSubID)
                .Item("LotNo") = LotNo
                .Item("LotDate") = IIf(Not IsDate(LotDate), System.DBNull.Value, LotDate)
                .Item("LotMerged") = LotMerged
                .Item("RejectCode") = IIf(RejectCode = 0, System.DBNull.Value, RejectCode)
                .Item("LoanRecPrinciple") = LoanRecPrinciple
                .Item("LoanRecCharges") = LoanRecCharges
                .Item("LoanRecPenal") = LoanRecPenal
                .Item("LoanRecInterest") = LoanRecInterest
                .Item("UtilServiceType") = IIf(UtilServiceType = 0, System.DBNull.Value, UtilServiceType)
                .Item("UtilBillNo") = IIf(UtilBillNo = "", System.DBNull.Value, UtilBillNo)
                .Item("UtilBillDate") = IIf(Not IsDate(UtilBillDate), System.DBNull.Value, UtilBillDate)
                .Item("UtilRefDate") = IIf(Not IsDate(UtilRefDate), System.DBNull.Value, UtilRefDate)
                .Item("GovtFromDate") = IIf(Not IsDate(GovtFromDate), System.DBNull.Value, GovtFromDate)
                .Item("GovtToDate") = IIf(Not IsDate(GovtToDate), System.DBNull.Value, GovtToDate)
                .Item("FundsTrf") = mvarFundsTrf
                .Item("ReturnPattern") = IIf(ReturnPattern = "", System.DBNull.Value, ReturnPattern)
                .Item("ReturnSubPattern") = IIf(ReturnSubPattern = "", System.DBNull.Value, ReturnSubPattern)
                .Item("DeleteFlag") = mvarDeleteFlag
                .Item("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
                .Item("CurrencyRate") = mvarCurrencyRate
                .Item("CurrencyAmount") = mvarCurrencyAmount
            End With


        Catch ex As Exception
            ' Every exception is wrapped with the method name and module name and thrown again, so
            ' callers see one error type.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clears the pass and reject flags. InsertUpdateRecord books multiple-credit transactions only
    ''' when both flags are False.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ObjTrnClgMultipleCrColl = New bTrnClgMultipleCreditColl
        ObjMultipleChq = New bMultipleChqBookingClg
        blnPass = False
        blnReject = False
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub


    ''' <summary>
    ''' Returns True only when the data layer finds at least one row. A validation failure can still
    ''' turn that True into False for transactions that are not in credit posting or
    ''' pass-to-authorisation.
    ''' </summary>
    Public Function GetRecord(ByRef AutoNo As Integer,
                                ByRef TrnDate As Object,
                                ByRef BranchID As Integer,
                                Optional ByVal dt As DataTable = Nothing) As Boolean

        ' This local variable hides the class-level objTrans, so the load never touches the
        ' instance that InsertUpdateRecord uses.
        Dim objTrans As New dClearingTransactions

        objTrans = New dClearingTransactions
        Try

            rsMain = objTrans.GetRecord(AutoNo, TrnDate, BranchID, Nothing)

            ' With Option Strict Off, a non-zero row count counts as True. With zero rows, drMain
            ' and the properties stay as they were and the result is False.
            If rsMain.Rows.Count Then
                GetRecord = True
                drMain = rsMain.Rows(0)
                FillProperties()


                ' Credit-posting and pass-to-authorisation loads skip transaction options,
                ' multiple-credit loading and validation entirely.
                If Post_Credit <> ClearingPostCreditEnum.PostingCredit And Post_Credit <> ClearingPostCreditEnum.ClearingPasstoAuthroisation Then
                    If setToDelete = False Then
                        setMyTrnOption()
                    End If
                    ' Multiple-credit lines are loaded before validation, because IsValid checks
                    ' them through IsValidMultipleCredit.
                    If CreditMultiIndicator = 1 Then
                        ObjTrnClgMultipleCrColl.GetRecords(BranchID, AutoNo, TrnDate)
                    End If

                    If CreditMultiIndicator = 1 Then
                        ' Voucher types 111, 1027, 101 and 112 are never validated on load. For
                        ' other types, IsValid(1) passes a non-Nothing argument on to
                        ' IsValidMultipleCredit.
                        If Not mvarVoucherType = 111 And Not mvarVoucherType = 1027 And Not mvarVoucherType = 101 And Not mvarVoucherType = 112 Then
                            If IsValid(1) = False Then
                                GetRecord = False
                            End If
                        End If
                    Else
                        If Not mvarVoucherType = 111 And Not mvarVoucherType = 1027 And Not mvarVoucherType = 101 And Not mvarVoucherType = 112 Then
                            If IsValid() = False Then
                                GetRecord = False
                            End If
                        End If
                    End If
                End If
            End If

            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' For an insert, it builds a fresh row with defaults. For an update, it reuses row 0 of the
    ''' table already loaded. A failed save is raised as an error rather than returned as False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objNum As New dRunningNumbers

        Try

            objTrans = New dClearingTransactions
            ' Or evaluates both sides. An insert always discards any previously loaded table.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable()
            End If


            If UpdateMode = DataUpdateEnum.Insert Then

                ' A branch with no working date stops the insert with a message in ErrorStr and
                ' returns False, before any scroll number is taken.
                WorkingDate = FetchWorkingDate((BranchCode))
                If IsDBNull(WorkingDate) Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0215")
                    Return False
                End If

                ' A scroll id is allocated only when none is set. For example, ScrollID 0 takes
                ' the next ClgScroll running number, while a caller-supplied ScrollID is kept.
                If ScrollID = 0 Then
                    objNum = New dRunningNumbers
                    ScrollID = objNum.NextNumber(RunningNumbersEnum.ClgScrollId)
                End If

                AcType = gAccountType(AcNo)

                TrnDate = WorkingDate

                ' Replaces rsMain with the table returned by the data layer for AutoNo 0. The new
                ' row added next therefore takes that table's column layout.
                GetRecord(0, TrnDate, BranchCode)

                rsMain.Rows.Add(rsMain.NewRow)


                ' Every inserted clearing entry is stored with CrDr 2.
                CrDr = 2


                ' Type 51 keeps whatever Status the caller set. All other types start at Status 0.
                If TrnType <> 51 Then
                    Status = 0
                End If

                ' TrnDate is reset because GetRecord receives it by reference and FillProperties
                ' may have changed it.
                TrnDate = WorkingDate
                EntryTime = Now()
                ' FundsTrf is set to 1 only when IsTrnOfOtherCity is true. Otherwise it keeps its
                ' current value.
                If IsTrnOfOtherCity((AcNo), (BranchCode)) Then
                    FundsTrf = 1
                End If


            End If


            ' Both insert and update write through row 0. FillRs copies the prepared properties
            ' into that row before saving.
            drMain = rsMain.Rows(0)
            FillRs()

            InsertUpdateRecord = objTrans.InsertUpdateRecord(rsMain)
            If Not InsertUpdateRecord Then
                ' The raised error is caught below and rethrown through LANVOVEXError, so the
                ' function never returns False here.
                Err.Raise(-2147220503, g_modName, "Data Update Failed", Nothing, Nothing)
            Else
                drMain = rsMain.Rows(0)
                ' Reloads the properties from the saved row, so later checks such as Status and
                ' CreditMultiIndicator read the stored values.
                FillProperties()
                ' A record marked for deletion returns True right after the save, without booking
                ' multiple-credit transactions.
                If setToDelete Then
                    Exit Function
                End If
                'Doing accounting transaction when trn status is cleared
                'and Multiple Credit indicator is set
                If TrnType <> 51 Then
                    ' Multiple-credit booking runs only for types other than 51, when neither the
                    ' pass nor the reject flag is set, and when the entry is multi-credit with
                    ' Status 0. In that case the result of AddMultipleCrTrns becomes the return
                    ' value.
                    If Not blnPass And Not blnReject Then
                        If CreditMultiIndicator = 1 And Status = 0 Then
                            InsertUpdateRecord = AddMultipleCrTrns(UpdateMode)
                        End If
                    End If
                End If
            End If

            objTrans = Nothing
            objNum = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Starts as True and clears earlier messages. An account failure returns at once. General and
    ''' multiple-credit failures set the result to False but let the remaining checks run.
    ''' </summary>
    Public Function IsValid(Optional ByRef ChkMultipleCr As Object = Nothing) As Boolean

        Dim BaseType As Short

        Try

            ErrorStr = ""
            WarningMsg = ""
            IsValid = True

            ' A deposit number of 0 checks the account alone, and a positive one checks that
            ' deposit too. A negative deposit number skips the account check.
            If mvarDepositNumber = 0 Then


                If Not IsValidAccount(mvarAcNo, Nothing) Then
                    Return False
                End If
            ElseIf mvarDepositNumber > 0 Then

                If Not IsValidAccount(mvarAcNo, mvarDepositNumber) Then
                    Return False
                End If
            End If

            ' Reaching this line means the account checks passed.
            If isValidGeneral() = False Then IsValid = False

            ' The optional argument is handed to IsValidMultipleCredit as it is. When it is
            ' omitted, Nothing is passed.
            If CreditMultiIndicator = 1 Then

                If IsNothing(ChkMultipleCr) Then
                    If Not IsValidMultipleCredit(Nothing) Then IsValid = False
                ElseIf Not IsNothing(ChkMultipleCr) Then
                    If Not IsValidMultipleCredit(ChkMultipleCr) Then IsValid = False
                End If


            End If

            BaseType = gBaseType(AcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

End Class
