' Builds the transfer-batch and transfer-transaction lists for a branch from rows returned by the
' CBSData.dDailytransactions data layer. It adds to them amounts taken from remittance,
' special-transaction, locker and service-tax records. GetUnTalliedTransferBatchLst walks each
' batch's entries by scroll id and adds commission, exchange, MOF difference and locker penal
' amounts to the batch credit and debit totals; it also tags the batch kind, then keeps or deletes
' each batch row according to the requested filter. GetTrnLstForTransferByScroll works row by row
' on one scroll, splitting commission from service tax and appending a separate row for each
' exchange difference. A private check compares the class's amount field with the branch's maximum
' slip withdrawal and leaves a '|'-ended message in ErrorStr.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable
#Region " << BDailyTransactions - Declarations >> "


#End Region
#Region " << BDailyTransactions - Functions - Get Status >> "

#Region " << BDailyTransactions - Functions - GetUnTalliedTransferBatchLst >> "
    ''' <summary>This function is Used to to retrieve all unauthorised/Partially authorised Transfer No.</summary>
    ''' <param name="iTrfBtch">[TransferBatchListEnum]</param>
    Public Function GetUnTalliedTransferBatchLst(ByVal iTrfBtch As TransferBatchListEnum, ByVal lgBranchId As Integer) As DataTable
        Dim cDailyTran As New CBSData.dDailytransactions, dtTrfLst As New DataTable, dtrDailyTran As DataRow, dtAuto As New DataTable
        Dim bRemitRecord As bTrnRemitDetails, bLocker As bTrnLocker, bTrnSpl As bTrnSpl
        Dim Auto As Integer, udtTrnSpl As Object, n As Integer
        Dim CurCode As Short, ExchDiffDr As Decimal, ExchDiffCr As Decimal, vTrnDate As Object
        Try
            cDailyTran = New CBSData.dDailytransactions : bRemitRecord = New bTrnRemitDetails() : bTrnSpl = New bTrnSpl : bLocker = New bTrnLocker
            dtTrfLst = cDailyTran.GetUnTalliedTransferBatchLst(lgBranchId)
            ' The data layer returns one row per batch for the branch; a missing or empty table
            ' makes the method return Nothing rather than an empty table.
            If dtTrfLst Is Nothing Then
                GetUnTalliedTransferBatchLst = Nothing : Exit Function
            Else
                If dtTrfLst.Rows.Count = 0 Then GetUnTalliedTransferBatchLst = Nothing : Exit Function
            End If
            ' The branch working date is read once and used as the date for every entry and record
            ' lookup below, for all batches alike.
            vTrnDate = FetchWorkingDate(lgBranchId)
            For Each dtrDailyTran In dtTrfLst.Rows
                ' Each batch row is identified by its scroll id, which both the entry lookup and
                ' the completeness check at the end use.
                Auto = Val(dtrDailyTran("scrollid"))
                dtAuto = cDailyTran.GetAutoNoListByScrollID(vTrnDate, lgBranchId, Auto, 0, False)
                ' The difference totals are reset for each batch so amounts never carry from one
                ' batch row into the next.
                udtTrnSpl = Split("|", " ") : ExchDiffCr = 0 : CurCode = 0 : ExchDiffDr = 0
                ' Every batch starts as All; the code checks in the inner loop overwrite it, so
                ' the last matching entry in the batch decides its kind.
                dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.All
                For n = 0 To dtAuto.Rows.Count - 1
                    ' Column 1 of an entry decides which side its remittance and locker amounts go
                    ' to: 3 adds them to the credit total, 6 to the debit total, and remittance
                    ' amounts for other values are not counted.
                    CurCode = CShort(dtAuto.Rows(n)(1))
                    With bRemitRecord
                        ' For a CBC bank, an entry with crdr 3 and voucher type 20 or 4 falls into
                        ' this empty branch, so its remittance commission and exchange are not
                        ' added.
                        If _BankNature = BankNatureEnum.CBC AndAlso dtAuto.Rows(n)("crdr") = 3 AndAlso (dtAuto.Rows(n)("vouchertype") = 20 Or dtAuto.Rows(n)("vouchertype") = 4) Then
                        ElseIf .GetRecord(lgBranchId, vTrnDate, CInt(dtAuto.Rows(n)(0))) = True Then
                            If CurCode = 3 Then
                                ExchDiffCr = ExchDiffCr + .Commission + .Exchange
                            ElseIf CurCode = 6 Then
                                ExchDiffDr = ExchDiffDr + .Commission + .Exchange
                            End If
                        End If
                    End With
                    'Other CurrencyDiffAmt
                    With bTrnSpl
                        ' MOF difference goes by sign rather than by column 1: a positive amount
                        ' raises the credit side, while zero or a negative amount raises the debit
                        ' side by its absolute value, e.g. -40 adds 40 to ExchDiffDr.
                        If .GetRecord(CInt(dtAuto.Rows(n)(0)), vTrnDate, lgBranchId, Nothing) Then
                            If .MOFDiffAmt > 0 Then
                                ExchDiffCr = ExchDiffCr + .MOFDiffAmt
                            Else
                                ExchDiffDr = ExchDiffDr + Abs(.MOFDiffAmt)
                            End If
                        End If
                    End With
                    'locker Penal amount
                    If CurCode = 3 Then
                        ' Locker penal amounts are counted only for entries whose column 1 is 3,
                        ' and always on the credit side.
                        With bLocker
                            If .GetRecord(lgBranchId, vTrnDate, CInt(dtAuto.Rows(n)(0))) Then
                                ExchDiffCr = ExchDiffCr + .PenalAmount
                            End If
                        End With
                    End If
                    ' Column 3 codes and then column 2 codes set the batch kind; a DBNull code
                    ' leaves the kind as it was, and because the column 2 checks run afterwards
                    ' they win over a column 3 match in the same entry.
                    If Not IsDBNull(dtAuto.Rows(n)(3)) Then
                        If CInt(dtAuto.Rows(n)(3)) = 1022 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.UnifiedTransfer
                        If CInt(dtAuto.Rows(n)(3)) = 1070 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.TransferExpenditureReg
                        If CInt(dtAuto.Rows(n)(3)) = 1069 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.TransferSection
                    End If
                    If Not IsDBNull(dtAuto.Rows(n)(2)) Then
                        If CInt(dtAuto.Rows(n)(2)) = 31 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.KattaChada
                        If CInt(dtAuto.Rows(n)(2)) = 33 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.KattaUdhar
                        If CInt(dtAuto.Rows(n)(2)) = 35 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.BajarChada
                        If CInt(dtAuto.Rows(n)(2)) = 37 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.BajarUdhar
                        If CInt(dtAuto.Rows(n)(2)) = 38 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.MojudaChada
                        If CInt(dtAuto.Rows(n)(2)) = 38 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.MojudaUdhar
                        If CInt(dtAuto.Rows(n)(2)) = 32 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.PayOrderNo
                        If CInt(dtAuto.Rows(n)(2)) = 40 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.SendiNikasi
                        If CInt(dtAuto.Rows(n)(2)) = 55 Then dtrDailyTran("TrsfBatchEnum") = TransferBatchEnum.Chek_BG_FDR_INV
                    End If
                Next
                ' A DBNull crAmt or dramt counts as 0 before the differences are added; e.g. crAmt
                ' 1000, dramt 950 and ExchDiffDr 50 give CrAmt 1000 and DrAmt 1000.
                Dim CrAmt, DrAmt As Decimal
                'locker Penal amount/Sending /Receiving Amount
                CrAmt = IIf(IsDBNull(dtrDailyTran("crAmt")), 0, dtrDailyTran("crAmt")) + ExchDiffCr
                DrAmt = IIf(IsDBNull(dtrDailyTran("dramt")), 0, dtrDailyTran("dramt")) + ExchDiffDr


                '2=Cr
                '1=Dr
                '0=All

                If iTrfBtch = TransferBatchListEnum.Credit Then
                    ' Credit keeps only balanced batches, with Diff 0, and marks the rest deleted;
                    ' the example above is kept.
                    If CrAmt = DrAmt Then
                        dtrDailyTran("Diff") = 0
                    Else
                        dtrDailyTran.Delete()
                    End If
                ElseIf iTrfBtch = TransferBatchListEnum.Debit Then
                    ' Debit is the reverse: balanced batches are dropped and the others keep CrAmt
                    ' minus DrAmt, e.g. 1000 and 950 give Diff 50.
                    If CrAmt = DrAmt Then
                        dtrDailyTran.Delete()
                    Else
                        dtrDailyTran("Diff") = CrAmt - DrAmt
                    End If
                ElseIf iTrfBtch = TransferBatchListEnum.All Then
                    ' All keeps every batch with its signed difference.
                    dtrDailyTran("Diff") = CrAmt - DrAmt
                ElseIf iTrfBtch = TransferBatchListEnum.Tallied Then 'tallied Batch
                    If CrAmt <> DrAmt Then
                        dtrDailyTran("Diff") = CrAmt - DrAmt
                    Else
                        ' A balanced batch stays in the Tallied list only while the data layer
                        ' still reports its scroll as incomplete.
                        If cDailyTran.IsTrfBatchInComplete(Auto) = True Then
                            dtrDailyTran("Diff") = CrAmt - DrAmt
                        Else
                            dtrDailyTran.Delete()
                        End If
                    End If
                End If

                ' Delete only marks the row, and touching a deleted row's fields throws, so the
                ' adjusted totals are written back only to kept rows.
                If dtrDailyTran.RowState <> DataRowState.Deleted Then
                    dtrDailyTran("crAmt") = CrAmt
                    dtrDailyTran("dramt") = DrAmt
                End If
            Next
            ' AcceptChanges removes the rows marked deleted, so the caller gets only the batches
            ' that passed the filter, with totals that include the added differences.
            dtTrfLst.AcceptChanges()
            GetUnTalliedTransferBatchLst = dtTrfLst
        Catch ex As Exception
            ' A failure on any single batch ends the whole call with the wrapped exception, so no
            ' partial list is returned.
            Throw LANVOVEXError(ex, "GetUnTalliedTransferBatchLst", g_modName)
        End Try
    End Function
#End Region
#Region " << BDailyTransactions - Functions - GetAutoNoListByScrollID >> "
    ''' <summary>
    ''' function selects List of Auto No of Daily Transaction table for a Given Scroll ID
    ''' </summary>
    ''' <param name="vTrnDate">Date thats required to identify the scroll</param>
    ''' <param name="lgBranchId">Branch Id</param>
    ''' <param name="lgScrollId">Scroll Id</param>
    ''' <param name="tAuthoStat">Transaction Authorisation Status</param>
    Public Function GetAutoNoListByScrollID(ByVal vTrnDate As Object, ByVal lgBranchId As Integer, ByVal lgScrollId As Integer, ByVal tAuthoStat As TransactionAuthoriseEnum) As DataTable
        Dim cDailyTran As New CBSData.dDailytransactions
        Try
            cDailyTran = New CBSData.dDailytransactions
            ' Passes False as the final argument, the same value the batch listing above uses.
            GetAutoNoListByScrollID = cDailyTran.GetAutoNoListByScrollID(vTrnDate, lgBranchId, lgScrollId, tAuthoStat, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNoListByScrollID", g_modName)
        End Try
    End Function

#End Region

#Region " << BDailyTransactions - Functions - GetTransListByTransferScrollID >> "
    ''' <summary>This function is Used to to retrieve the auto number of all tallied transactions in batch based on the scroll id.</summary>
    ''' <param name="pBranchCode">Code of the branch for which the ,ust select the daily transactions.</param>
    ''' <param name="pScrollID">Scroll  ID associated with this transaction.</param>
    ''' <param name="pTrnDate">Transaction date for which , transactions are displayed [Current  branch date].</param>
    Public Function GetTransListByTransferScrollID(ByVal pBranchCode As Integer, ByVal pScrollID As Integer, ByVal pTrnDate As Object, ByVal pWorkingDate As Object) As DataTable
        Dim cDailyTran As New CBSData.dDailytransactions, dtrDailyTran As DataRow, dtAuto As New DataTable
        Dim bRemitRecord As New bTrnRemitDetails, Auto As Integer, ExchDiffCr As Decimal, vTrnDate As Object
        Try
            cDailyTran = New CBSData.dDailytransactions : bRemitRecord = New bTrnRemitDetails
            dtAuto = cDailyTran.GetTransListByTransferScrollID(pBranchCode, pScrollID, pTrnDate, pWorkingDate)
            If dtAuto Is Nothing Then
                cDailyTran = Nothing : dtAuto = Nothing : bRemitRecord = Nothing : GetTransListByTransferScrollID = Nothing : Exit Function
            Else
                ' A missing or empty table returns Nothing rather than an empty table.
                If dtAuto.Rows.Count = 0 Then GetTransListByTransferScrollID = Nothing : Exit Function
            End If
            For Each dtrDailyTran In dtAuto.Rows
                ExchDiffCr = 0
                Auto = CInt(dtrDailyTran("Auto"))
                ' Each row is looked up with its own TrnDate, not the branch working date used for
                ' the batch totals.
                vTrnDate = dtrDailyTran("TrnDate")
                ' cmexch starts at 0 and becomes exchange plus commission only when a remittance
                ' record exists for the row's auto number.
                dtrDailyTran("cmexch") = 0
                With bRemitRecord
                    If .GetRecord(pBranchCode, vTrnDate, Auto) = True Then
                        dtrDailyTran("cmexch") = .Exchange + .Commission
                    End If
                End With
            Next
            GetTransListByTransferScrollID = dtAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransListByTransferScrollID", g_modName)
        End Try
    End Function
#End Region

#End Region

#Region " << BDailyTransactions - Functions - Get List >> "
#Region " << BDailyTransactions - GetTrnLstForTransferByScroll >>"
    ''' <summary>This Function is used to select the list of all the transactions with sundry head for a perticular trf version no.</summary>
    ''' <param name="lgScrollId">The scrolll No for which the Transaction List is fetched.</param>
    ''' <param name="lgBranchId">Branch id for which the Transaction List is fetched.</param>
    Function GetTrnLstForTransferByScroll(ByVal lgScrollId As Integer, ByVal lgBranchId As Integer, Optional ByRef Deletion_ID As Int16 = 0) As DataTable
        Dim cDaily As New CBSData.dDailytransactions, dtTrnLst As New DataTable
        Dim dtrTrns As DataRow, dtrnew As DataRow, Auto As Integer, vTrnDate As Object, bRemitRecord As bTrnRemitDetails, i As Integer
        Dim dtAuto As DataTable, cSTax As CBSData.dSTaxApplyLog, udtAmount As Decimal, n As Integer
        Try
            cDaily = New CBSData.dDailytransactions : bRemitRecord = New bTrnRemitDetails
            dtTrnLst = New DataTable
            ' Deletion_ID is passed ByRef, so any value the data layer sets reaches the caller.
            dtTrnLst = cDaily.GetTrnLstForTransferByScroll(lgScrollId, lgBranchId, Deletion_ID)
            ' The row count is taken before the loop, so the exchange-difference rows appended
            ' below are not themselves visited.
            Dim k As Integer = dtTrnLst.Rows.Count
            If dtTrnLst.Rows.Count <> 0 Then
                For i = 0 To k - 1
                    dtrTrns = dtTrnLst.Rows(i)
                    Dim udtAmt As Decimal = 0
                    Auto = CInt(dtrTrns("Auto"))
                    vTrnDate = dtrTrns("TrnDate")
                    dtrTrns("cmexch") = 0
                    With bRemitRecord
                        ' As in the batch totals, CBC credit rows of voucher type 20 or 4 take no
                        ' remittance commission or exchange.
                        If (_BankNature = BankNatureEnum.CBC) AndAlso dtrTrns("crdr") = 3 AndAlso (dtrTrns("vouchertype") = 20 OrElse dtrTrns("vouchertype") = 4) Then
                        ElseIf .GetRecord(lgBranchId, vTrnDate, Auto) = True Then
                            dtrTrns("cmexch") = .Exchange + .Commission
                            ' When the remittance carries commission, the service-tax log for the
                            ' same branch, date and auto number is summed over ChargesType 1 and
                            ' 2, and that part is moved out of commission; e.g. commission 100
                            ' with charges 18 gives commission 82 and serviceTax 18.
                            If Val(.Commission) > 0 Then
                                cSTax = New CBSData.dSTaxApplyLog() : udtAmount = 0 : dtAuto = New DataTable
                                ' A failure in this lookup is caught and ignored, so the row keeps
                                ' the cmexch already set and the loop goes on with the next
                                ' transaction.
                                Try
                                    dtAuto = cSTax.GetListByRefDate_No(lgBranchId, vTrnDate, Auto)

                                    If Not IsNothing(dtAuto) AndAlso dtAuto.Rows.Count > 0 Then
                                        udtAmount = dtAuto.Compute("sum(charges)", "ChargesType in (1,2)")
                                    End If
                                    dtrTrns("commission") = Val(.Commission) - udtAmount
                                    dtrTrns("serviceTax") = udtAmount
                                Catch ex As Exception
                                Finally
                                    cSTax = Nothing
                                    If Not IsNothing(dtAuto) Then dtAuto.Rows.Clear() : dtAuto.Clear() : dtAuto = Nothing
                                End Try
                            End If
                        End If
                    End With
                    ' The row's locker penal amount is added to cmexch for every row, whether or
                    ' not a remittance record was found.
                    dtrTrns("cmexch") = dtrTrns("cmexch") + dtrTrns("LockerPenal")

                    ' A non-zero MOF difference produces an extra row copied column by column from
                    ' the current one, with auto 0 and a particulars text naming the source auto
                    ' number.
                    If dtrTrns("MOFCrDiffAmt") <> 0 OrElse dtrTrns("MOFDrDiffAmt") <> 0 Then
                        dtrnew = dtTrnLst.NewRow
                        For n = 0 To dtTrnLst.Columns.Count - 1
                            dtrnew(n) = dtrTrns(n)
                        Next
                        dtrnew("auto") = 0
                        dtrnew("particulars") = "Exch. Diff. Against " & dtrTrns("auto")
                        ' The credit difference takes precedence: if both are non-zero only a
                        ' credit row with CrDr 3 is added, otherwise a debit row with CrDr 6; the
                        ' amount is absolute, e.g. -12.5 becomes 12.5, and currencyamount matches
                        ' it.
                        If dtrTrns("MOFCrDiffAmt") <> 0 Then
                            dtrnew("amount") = Math.Abs(dtrTrns("MOFCrDiffAmt"))
                            dtrnew("currencyamount") = dtrnew("amount")
                            dtrnew("CrDr") = 3

                        Else
                            dtrnew("amount") = Math.Abs(dtrTrns("MOFDrDiffAmt"))
                            dtrnew("currencyamount") = dtrnew("amount")
                            dtrnew("CrDr") = 6
                        End If
                        dtTrnLst.Rows.Add(dtrnew)
                    End If
                Next
                ' AcceptChanges commits the edited and appended rows so the returned table carries
                ' no pending changes.
                dtTrnLst.AcceptChanges()
                GetTrnLstForTransferByScroll = dtTrnLst
            Else
                GetTrnLstForTransferByScroll = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnLstForTransferByScroll", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks mvarAmount for mvarBranchCode against the branch's MaxSlipWithdraw; an amount equal
    ''' to the limit passes, and on failure it returns False with the reason left in ErrorStr.
    ''' </summary>
    Private Function IsValidDebitMaxSlipAmount() As Boolean
        Dim cBranch As New bBranchMaster

        Try
            cBranch = New bBranchMaster
            If cBranch.GetRecord(mvarBranchCode) = False Then
                ' A missing branch replaces ErrorStr with message Trn0014, while the limit check
                ' below appends Trn0275 to whatever ErrorStr already holds.
                ErrorStr = Me.GetBusinessMessage(BusinessResource.TransResource, "Trn0014") + "|"
                Return False
            End If
            If mvarAmount > cBranch.MaxSlipWithdraw Then
                ErrorStr = ErrorStr + Me.GetBusinessMessage(BusinessResource.TransResource, "Trn0275") + "|"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitMaxSlipAmount", g_modName)
        Finally
            cBranch = Nothing
        End Try
    End Function
#End Region
#End Region


End Class
