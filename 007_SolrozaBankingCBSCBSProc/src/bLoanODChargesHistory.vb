' Keeps one loan overdue-charge history record in properties, and in bulk computes overdue charges
' and posts their vouchers. GetRecord loads a table through dLoanODChargesHistory and copies row 0
' into the properties; InsertUpdateRecord copies the properties back into row 0 and saves the
' table. fCalcLoanOverdueCharges fetches pending overdue accounts into rsCalc and appends one
' history row per account to rsMain. It then has ApplyCharge post a debit/credit voucher pair per
' charged account through sSaveDailyTrn, and saves rsMain. LastApplyDate, OperatorId, Supervisor
' and EntryNode must be set before the calculation, because every row and voucher takes them.
' Option Strict Off lets IIf results and Left's string convert implicitly to the typed properties.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bLoanODChargesHistory
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch, and the result is thrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanODChargesHistory"

    Private mvarAuto As Int32
    Private mvarAcno As Double
    ''' <summary>
    ''' In the calculation this one date becomes each row's LastApplyDate and ToDate, and each
    ''' voucher's TrnDate and ValueDate.
    ''' </summary>
    Private mvarLastApplyDate As Date
    Private mvarFromDate As Date
    Private mvarToDate As Date
    Private mvarDueInstalment As Int16
    Private mvarCharges As Decimal
    Private mvarPercentage As Decimal
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    Private mvarEntryNode As Int32

    Public ErrorStr As String
    ''' <summary>
    ''' Row 0 is what the properties read from and write to. During the calculation it collects
    ''' every new history row, and all of them are saved in one call.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Pending overdue rows, filled by fCalcLoanOverdueCharges before ApplyCharge reads them.
    ''' </summary>
    Dim rsCalc As DataTable

    ''' <summary>
    ''' InfoMsg reports voucher progress; ErrorProcess carries the accumulated voucher errors.
    ''' </summary>
    Public Event InfoMsg(ByVal pMsg As String)
    Public Event ErrorProcess(ByVal pErrorStr As String)

    ''' <summary>
    ''' Carry the scroll and batch ids returned by a saved debit voucher into the matching credit
    ''' voucher; ApplyCharge resets both to 0 for each account.
    ''' </summary>
    Private lngScrollid As Long
    Private lngTDBatchid As Long

    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property LastApplyDate() As Date
        Get
            LastApplyDate = mvarLastApplyDate
        End Get
        Set(ByVal Value As Date)
            mvarLastApplyDate = Value
        End Set
    End Property

    Public Property FromDate() As Date
        Get
            FromDate = mvarFromDate
        End Get
        Set(ByVal Value As Date)
            mvarFromDate = Value
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            ToDate = mvarToDate
        End Get
        Set(ByVal Value As Date)
            mvarToDate = Value
        End Set
    End Property

    Public Property DueInstalment() As Int16
        Get
            DueInstalment = mvarDueInstalment
        End Get
        Set(ByVal Value As Int16)
            mvarDueInstalment = Value
        End Set
    End Property

    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property

    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property

    Public Property OperatorId() As Int32
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Int32)
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only row 0, so callers must ensure a row exists (GetRecord checks the count first);
    ''' DBNull becomes 0 and dates go through GetDateFromDB.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                LastApplyDate = GetDateFromDB(.Rows(0).Item("LastApplyDate"))
                FromDate = GetDateFromDB(.Rows(0).Item("FromDate"))
                ToDate = GetDateFromDB(.Rows(0).Item("ToDate"))
                DueInstalment = IIf(IsDBNull(.Rows(0).Item("DueInstalment")), 0, .Rows(0).Item("DueInstalment"))
                Charges = IIf(IsDBNull(.Rows(0).Item("Charges")), 0, .Rows(0).Item("Charges"))
                Percentage = IIf(IsDBNull(.Rows(0).Item("Percentage")), 0, .Rows(0).Item("Percentage"))
                OperatorId = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties. A zero value is written as DBNull, so 0 and null read back the
    ''' same, while Auto is written as-is even when 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = Auto_Renamed
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("LastApplyDate") = GetDateForDB(LastApplyDate)
                .Rows(0).Item("FromDate") = GetDateForDB(FromDate)
                .Rows(0).Item("ToDate") = GetDateForDB(ToDate)
                .Rows(0).Item("DueInstalment") = IIf(DueInstalment = 0, DBNull.Value, DueInstalment)
                .Rows(0).Item("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
                .Rows(0).Item("Percentage") = IIf(Percentage = 0, DBNull.Value, Percentage)
                .Rows(0).Item("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a row comes back. Otherwise it returns False, but rsMain is still
    ''' replaced by the returned table, so later inserts use its columns.
    ''' </summary>
    Function GetRecord(ByVal iAuto As Int32) As Boolean
        Try
            Dim RS As dLoanODChargesHistory = New dLoanODChargesHistory
            rsMain = RS.GetRecord(iAuto, Nothing, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            RS = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' In Insert mode a blank row is put at index 0 so FillRs fills it. In any other mode row 0 of
    ''' the loaded record is overwritten, so a record must be loaded first or Rows(0) throws.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim RS As dLoanODChargesHistory
        Try
            RS = New dLoanODChargesHistory
            ' GetRecord replaces this new table with the one it loads.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim RSNewRow As DataRow = rsMain.NewRow
                rsMain.Rows.InsertAt(RSNewRow, 0)
            End If
            Call FillRs()

            InsertUpdateRecord = RS.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            RS = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Success means either nothing was found or the history table was saved; voucher failures
    ''' surface only through ErrorProcess.
    ''' </summary>
    Public Function fCalcLoanOverdueCharges(ByVal pFromBranch As Integer, ByVal pToBranch As Integer, ByVal pFromAcType As Int16, ByVal pToAcType As Int16) As Boolean
        Dim RSRow As DataRow
        Dim RS As dLoanODChargesHistory
        Try
            RS = New dLoanODChargesHistory
            ' Gives rsMain its columns. Any rows this load returns stay in rsMain and are saved
            ' along with the new ones.
            GetRecord(0)
            rsCalc = RS.GetPendingOverdueDetails(pFromBranch, pToBranch, pFromAcType, pToAcType)
            Dim i As Integer
            For i = 0 To rsCalc.Rows.Count - 1
                RSRow = rsMain.NewRow
                RSRow("Auto") = 0
                RSRow("Acno") = rsCalc.Rows(i).Item("Acno")
                RSRow("LastApplyDate") = LastApplyDate
                RSRow("FromDate") = rsCalc.Rows(i).Item("FromDate")
                ' The charge period runs from the pending row's FromDate to the apply date.
                RSRow("ToDate") = LastApplyDate
                RSRow("DueInstalment") = IIf(IsDBNull(rsCalc.Rows(i).Item("DueInst")), 0, rsCalc.Rows(i).Item("DueInst"))
                RSRow("Percentage") = IIf(IsDBNull(rsCalc.Rows(i).Item("Perc")), 0, rsCalc.Rows(i).Item("Perc"))
                ' Val of the value concatenated with "" turns DBNull into 0. For example, NetDue
                ' 1200 and Perc 0.5 give Charges 600. Perc is multiplied as stored, with no
                ' division by 100.
                RSRow("Charges") = Val(rsCalc.Rows(i).Item("NetDue") & "") * Val(rsCalc.Rows(i).Item("Perc") & "")
                RSRow("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
                RSRow("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                RSRow("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                rsMain.Rows.Add(RSRow)
            Next
            ' Nothing pending and nothing loaded counts as success, with no vouchers posted.
            If rsMain.Rows.Count = 0 Then
                fCalcLoanOverdueCharges = True
                Exit Function
            Else
                ' Vouchers are posted before the history is saved, and the rows are saved whatever
                ' ApplyCharge managed to post.
                Call ApplyCharge()
                fCalcLoanOverdueCharges = RS.InsertUpdateRecord(rsMain)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCalcLoanOverdueCharges", gModuleName)
        Finally
            RS = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Walks rsCalc rather than rsMain and recomputes the same NetDue times Perc product, so it
    ''' needs fCalcLoanOverdueCharges to have filled rsCalc first.
    ''' </summary>
    Private Sub ApplyCharge()
        Dim ChargeAmount As Decimal
        Dim lMsg As String
        Dim iCount As Integer
        Dim ldrRow As DataRow
        Dim RSTrnDet As bDailyTransactions
        Try
            RSTrnDet = New bDailyTransactions

            For Each ldrRow In rsCalc.Rows 'Dr Entry
                ChargeAmount = Val(ldrRow("NetDue") & "") * Val(ldrRow("Perc") & "")
                ' Zero or negative charges get a history row but no vouchers and no progress
                ' message.
                If ChargeAmount > 0 Then

                    iCount = iCount + 1
                    ' The counter counts only charged accounts while the total counts all pending
                    ' rows, so the message can read "3\10" at the end.
                    lMsg = "Generating Vouchers For A/c " & ldrRow("AcNo") & "...... Total Records " & iCount & "\" & rsCalc.Rows.Count
                    RaiseEvent InfoMsg(lMsg)

                    Dim ChargeATotal As Decimal
                    ChargeATotal = ChargeATotal + ChargeAmount
                    Dim lAcno As String
                    Dim lAcType As Integer
                    lAcno = Left("Dr party for Loan Overdue Charge", 100)
                    ' The leading four characters of the account number, as an integer, go to
                    ' sSaveDailyTrn as the branch code; for example, 1001200345 gives 1001.
                    lAcType = Left(ldrRow("Acno"), 4)
                    ' Each account's voucher pair starts with no scroll or batch id.
                    lngScrollid = 0 : lngTDBatchid = 0
                    ' Accounts without a positive PLAcNo get no vouchers.
                    If ldrRow("PLAcNo") > 0 Then
                        ' Cleared per account, so an ErrorProcess message holds only the errors
                        ' for the current account.
                        ErrorStr = ""
                        ' The credit to PLAcNo is posted only if the debit was saved, and it
                        ' reuses the scroll and batch ids the debit returned.
                        If sSaveDailyTrn(ChargeAmount, TransactionNatureEnum.Debit, lAcno, ldrRow("Acno"), TransactionCodeEnum.LoanODCharge, lAcType, VoucherTypesEnum.OTHERSVOUCHER) Then
                            lAcno = "Cr PL for Loan Overdue Charge For A/c " & ldrRow("ACNo")
                            Call sSaveDailyTrn(ChargeAmount, TransactionNatureEnum.Credit, lAcno, ldrRow("PLAcNo"), TransactionCodeEnum.LoanODCharge, lAcType, VoucherTypesEnum.TransferVoucher)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyCharge", gModuleName)
        Finally
            RSTrnDet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the voucher passes IsValid and is saved. Otherwise it appends the
    ''' voucher's ErrorStr and raises ErrorProcess with it.
    ''' </summary>
    Private Function sSaveDailyTrn(ByVal pnDTAmount As Decimal, ByVal pnDTCrDr As Byte,
                                      ByVal psParticular As String, ByVal pnAcno As Double, ByVal pnTrnType As Int16, ByVal pnBrCode As Integer, ByVal pVoucherType As VoucherTypesEnum) As Boolean
        Try
            ' Builds a new voucher for each call; only the scroll and batch ids link consecutive
            ' calls.
            Dim RSTrnDet As bDailyTransactions = New bDailyTransactions
            With RSTrnDet
                .ScrollID = lngScrollid
                .TDBatchNumber = lngTDBatchid
                .TrnAuto = 0
                .Amount = pnDTAmount
                .CrDr = pnDTCrDr
                .Particulars = psParticular
                .AcNo = pnAcno
                .TrnType = pnTrnType
                .BranchCode = pnBrCode
                .VoucherType = pVoucherType
                .VoucherTakenFrom = ModuleTypesEnum.Accounts
                ' The authorisation node is the entry node, so the voucher is recorded as
                ' authorised at the node that entered it.
                .TrnDate = LastApplyDate : .OperatorID = OperatorId : .EntryNode = EntryNode : .AuthorisationNode = EntryNode : .Supervisor = Supervisor
                ' Marked authorised and system-generated at insert time.
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = TransProcessEnum.InterestProcessing
                .ValueDate = LastApplyDate
                ' The ids the saved voucher holds after the insert are kept for the next voucher
                ' in the same pair.
                If .IsValid Then
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        lngScrollid = .ScrollID
                        lngTDBatchid = .TDBatchNumber
                        sSaveDailyTrn = True
                    Else
                        ErrorStr = ErrorStr & .ErrorStr
                        RaiseEvent ErrorProcess(ErrorStr)
                        Exit Function
                    End If
                Else
                    ErrorStr = ErrorStr & .ErrorStr
                    RaiseEvent ErrorProcess(ErrorStr)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSaveDailyTrn", gModuleName)
        End Try
    End Function
End Class
