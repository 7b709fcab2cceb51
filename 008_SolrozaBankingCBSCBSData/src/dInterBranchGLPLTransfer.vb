' Stores rows of the InterBranchGLPLTransfer table and lists them at three stages: unauthorised
' entries, authorised entries still awaiting acknowledgement by the debit or credit branch, and
' fully acknowledged entries not yet posted at day end. To post an entry,
' Proc_InsertTrans_SP_InterBranchGLPLTrf opens its own connection and transaction, looks up
' head-office accounts for both sides, and calls Proc_InsertTrans_SP_NoCommit once for the debit
' dTransactions object and once for the credit one. Each of those calls writes one voucher, or
' three when the account sits in another branch, through Proc_InsertDailyTrans_SP, which runs the
' vstlProc_DailyTransInsert stored procedure. The dTransactions objects carry state between calls:
' the batch number, scroll ID and voucher auto number come back through them, and the debit side's
' batch number is copied to the credit side. The transfer row is flagged as posted inside the same
' transaction, before the commit.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dInterBranchGLPLTransfer : Inherits DataCommon

    ''' <summary>
    ''' Used as the source table for GetSelectQuery, as the DataTable name for OpenDataTable and as
    ''' the table for GetNextAutoNo; the hand-written SQL further down spells the table name out
    ''' separately, so renaming the table means changing both places.
    ''' </summary>
    Private Const TableName As String = "InterBranchGLPLTransfer"
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError so that each wrapped exception records which
    ''' class raised it.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInterBranchGLPLTransfer"
    ''' <summary>
    ''' Sent as the first, checksum parameter of every vstlProc_DailyTransInsert call, on both the
    ''' Oracle path and the generic path.
    ''' </summary>
    Const cstKeyGenID As String = "CHECKSUM_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Returns the transfer row whose AutoNo matches, using the column list that dbHelper builds
    ''' for the table; if no row matches, the table comes back with no rows.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Try
            ' pAutoNo is an Integer, so it is concatenated straight into the where clause as a
            ' number.
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " where AutoNo=" & pAutoNo

            GetRecord = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            ' Every method in this class rethrows through LANVOVEXError rather than returning
            ' False, so callers must catch exceptions as well as check results.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives each newly added row its own consecutive AutoNo and then saves the whole table, so
    ''' modified and deleted rows go through UpdateDataTable unchanged; dt is ByRef and the new keys
    ''' are visible to the caller afterwards.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Starts at zero, which is used as the sign that no key has been fetched yet in this
            ' call.
            Dim _autoNo As Integer
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' Fetches the next free number only once, for the first added row; later added
                    ' rows count up from it in memory. For example, if GetNextAutoNo returns 50,
                    ' three added rows get 50, 51 and 52.
                    If (_autoNo = 0) Then
                        _autoNo = GetNextAutoNo(TableName, "AutoNo")
                    End If
                    dr("AutoNo") = _autoNo
                    ' The increment happens only for Added rows, so rows in other states between
                    ' them leave no gaps in the sequence.
                    _autoNo += 1
                End If
            Next

            ' The result is whatever UpdateDataTable reports; the keys assigned above are already
            ' written into the rows even if the save then fails.
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists transfers that are not yet authorised, together with the entry operator's code and the
    ''' names of both accounts.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable

        Try

            ' The filter compares I.TransactionCode, not a branch column, with the value passed
            ' in. The comma joins to Accounts act as inner joins, so an entry whose debit or
            ' credit account has no Accounts row is left out. The Users join is outer, so a
            ' missing operator gives a null AlphaCode and does not drop the row.
            Dim strSQL As String = "select I.AutoNo,I.Amount,I.DrBranchCode,I.DebitAcNo,I.CrBranchCode," +
                                    "I.CreditAcNo,I.EntryDate,U.AlphaCode,A1.Name as DrAcName,A2.Name as CrAcName " +
                                    "from  InterBranchGLPLTransfer I Left Outer Join Users U On I.EntryOpr = U.Code, " +
                                    "Accounts A1, Accounts A2 " +
                                    "where I.TransactionCode=" & pBranchCode & " and I.DebitAcNo=A1.AcNo " +
                                    "and I.CreditAcNo=A2.AcNo  and I.Authorised=0 "

            ' The rows come back named as InterBranchGLPLTransfer even though they hold joined
            ' columns, so they are for display and not for saving back through InsertUpdateRecord.
            GetListForAuthorisation = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised, status-0 transfers that the given branch still has to acknowledge, from
    ''' either the credit side or the debit side. It also returns each side's acknowledgement flag
    ''' and the code of the operator who acknowledged it.
    ''' </summary>
    Public Function GetListForAcknowledgement(ByVal pBranchCode As Integer) As DataTable
        Dim sbSQL As New System.Text.StringBuilder
        Try
            ' The OR means a branch sees an entry only while its own side is unacknowledged. For
            ' example, with DrBranchCode 5, CrBranchCode 7, IsCrAcknowledged=1 and
            ' IsDrAcknowledged=0, the entry appears for branch 5 but no longer for branch 7. When
            ' both sides belong to the same branch, the entry stays listed until both flags are 1.
            ' U1 and U2 are outer joins, so an unacknowledged side shows a null code.
            sbSQL.Append("select I.AutoNo,I.Amount,I.DrBranchCode,I.DebitAcNo,I.CrBranchCode," +
                                    "I.CreditAcNo,I.EntryDate, U.AlphaCode,A1.Name as DrAcName,A2.Name as CrAcName," +
                                     "I.IsCrAcknowledged,I.IsDrAcknowledged,U1.AlphaCode CrAckAlpha,U2.AlphaCode DrAckAlpha " +
                                     "from  InterBranchGLPLTransfer I Left Outer Join Users U On I.EntryOpr = U.Code " +
                                    "Left Outer Join Users U1 On I.CrAckOpr = U1.Code Left Outer Join Users U2 On I.DrAckOpr = U2.Code  " +
                                    ", Accounts A1, Accounts A2 " +
                                    "where I.DebitAcNo=A1.AcNo " +
                                    "and I.CreditAcNo=A2.AcNo  and I.Authorised=1 " +
                                    "and I.Status=0 and ((I.CrBranchCode=" & pBranchCode & " and I.IsCrAcknowledged=0) " +
                                    "OR (I.DrBranchCode=" & pBranchCode & " and I.IsDrAcknowledged=0))")

            GetListForAcknowledgement = OpenDataTable(sbSQL.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcknowledgement", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Selects the transfers ready for day-end posting: authorised, status 0, acknowledged by both
    ''' branches and not yet posted. Each row is what the caller feeds into
    ''' Proc_InsertTrans_SP_InterBranchGLPLTrf.
    ''' </summary>
    Public Function GetListForDayEndEntries() As DataTable
        Dim sbSQL As New System.Text.StringBuilder
        Try
            sbSQL.Append(dbHelper.GetSelectQuery(TableName, "I") + ", Accounts A1,Accounts A2 " _
                        & " where I.DebitAcNo=A1.AcNo and A1.Status<>9 and I.CreditAcNo=A2.AcNo and A2.Status<>9" _
                        & " and I.Authorised=1 and I.Status=0 and I.IsCrAcknowledged=1" _
                        & " and I.IsDrAcknowledged=1 and (I.IsDayEndEntryDone is null or I.IsDayEndEntryDone=0)")

            ' Once Proc_InsertTrans_SP_InterBranchGLPLTrf sets IsDayEndEntryDone=1 on a row, that
            ' row drops out of this list, so running the day end a second time does not post it
            ' again.
            GetListForDayEndEntries = OpenDataTable(sbSQL.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDayEndEntries", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Posts one acknowledged transfer as daily transactions: the debit leg from pobjDBDr, the
    ''' credit leg from pobjDBCr, and, when a third branch's HO accounts are involved, two extra HO
    ''' vouchers. It then marks the transfer row as posted, all in one database transaction. It
    ''' returns True on commit. It returns False with ErrorStr filled when the connection does not
    ''' open or a voucher step reports failure, and it throws on exceptions after rolling back.
    ''' </summary>
    Function Proc_InsertTrans_SP_InterBranchGLPLTrf(ByRef pobjDBDr As dTransactions, ByRef pobjDBCr As dTransactions,
                                                    ByVal pDrAcBranch As Integer, ByVal pCrAcBranch As Integer, ByVal pAutoNo As Integer) As Boolean
        Dim trn As Common.DbTransaction
        ' Set to True right after BeginTransaction and back to False after Commit, so the Catch
        ' block rolls back only a transaction that is open and not yet committed.
        Dim blnTrnFlag As Boolean
        Dim strSQL As String
        Dim intDrHoBrCode As Integer
        Dim intCrHoBrCode As Integer

        Dim objBbankNo As Long
        Dim objBbankBranchNo As Long
        Dim objBGLNo As Long
        Dim objBSubGLNo As Long

        Dim objCbankNo As Long
        Dim objCbankBranchNo As Long
        Dim objCGLNo As Long
        Dim objCSubGLNo As Long
        Dim blnIsDrAcnoofHOBranch As Boolean
        Dim blnIsCrAcnoofHOBranch As Boolean
        Dim cnSP As Common.DbConnection
        Try
            Dim blnIsTrnBrDrHOBranch As Boolean
            Dim blnIsTrnBrCrHOBranch As Boolean

            ' The transaction is started on this separate connection, and every stored procedure
            ' call and update below must use this same connection and transaction.
            cnSP = cnOpenSP()
            If Not cnSP.State = ConnectionState.Open Then
                pobjDBDr.ErrorStr = "Error while opening connection"
                Return False
            End If

            Dim objHO As New dBranchHOAccounts

            ' Fills, through ByRef arguments, the debit side's HO account numbers and HO branch
            ' code (objB*, intDrHoBrCode) and the credit side's (objC*, intCrHoBrCode). The first
            ' argument is 1 in both calls. Lookups that find nothing leave zeros, and NoCommit
            ' checks for zeros later.
            If getBankNature() = 11 Then

                objHO.GetBranchHOAccountsForInterBranch(1, pobjDBDr.BranchCode, pDrAcBranch, pobjDBDr.CurrencyCode, objBbankNo, objBbankBranchNo, objBGLNo, objBSubGLNo, intDrHoBrCode)

                objHO.GetBranchHOAccountsForInterBranch(1, pobjDBCr.BranchCode, pCrAcBranch, pobjDBCr.CurrencyCode, objCbankNo, objCbankBranchNo, objCGLNo, objCSubGLNo, intCrHoBrCode)

            Else

                objHO.GetBranchHOAccountsForInterBranch(1, pobjDBDr.BranchCode, pDrAcBranch, pobjDBDr.CurrencyCode, objBbankNo, objBbankBranchNo, objBGLNo, objBSubGLNo, intDrHoBrCode)

                objHO.GetBranchHOAccountsForInterBranch(1, pobjDBCr.BranchCode, pCrAcBranch, pobjDBCr.CurrencyCode, objCbankNo, objCbankBranchNo, objCGLNo, objCSubGLNo, intCrHoBrCode)

            End If

            objHO = Nothing

            Dim objHO1 As New dBranchHOAccounts
            ' Records for each side whether the account belongs to the HO branch and whether the
            ' transaction branch has type 10. NoCommit uses these two flags to choose the branch
            ' and account of the HO vouchers.
            blnIsDrAcnoofHOBranch = objHO1.IsAcnoOfHObranch(pobjDBDr.Acno)
            If objHO1.GetBranchType(pobjDBDr.BranchCode) = 10 Then
                blnIsTrnBrDrHOBranch = True
            Else
                blnIsTrnBrDrHOBranch = False
            End If

            ' A fresh instance is created for the credit side. Nothing is carried over from the
            ' debit lookups.
            objHO1 = New dBranchHOAccounts
            blnIsCrAcnoofHOBranch = objHO1.IsAcnoOfHObranch(pobjDBCr.Acno)
            If objHO1.GetBranchType(pobjDBCr.BranchCode) = 10 Then
                blnIsTrnBrCrHOBranch = True
            Else
                blnIsTrnBrCrHOBranch = False
            End If

            ' All lookups above run before the transaction starts, so only the voucher inserts and
            ' the flag update are covered by it.
            trn = cnSP.BeginTransaction
            blnTrnFlag = True

            ' NoCommit reads pobjDBDr and writes into it. After this call its dlyTDBatchNo holds
            ' the batch allocated or returned for the debit leg.
            If Not Proc_InsertTrans_SP_NoCommit(pobjDBDr, cnSP, trn,
                                                 pDrAcBranch, objBbankNo, objBbankBranchNo,
                                                objBGLNo, objBSubGLNo, intDrHoBrCode,
                                                blnIsTrnBrDrHOBranch, blnIsDrAcnoofHOBranch) Then
                ' Exit Function returns the default False and leaves the reason in
                ' pobjDBDr.ErrorStr; the Finally block still closes the connection.
                Exit Function
            End If

            ' NoCommit allocates a new batch number only when dlyTDBatchNo is 0, so copying it
            ' here puts both legs under the debit side's batch.
            pobjDBCr.dlyTDBatchNo = pobjDBDr.dlyTDBatchNo       'for common batchnumber in day end

            If Not Proc_InsertTrans_SP_NoCommit(pobjDBCr, cnSP, trn,
                                                pCrAcBranch, objCbankNo, objCbankBranchNo,
                                                objCGLNo, objCSubGLNo, intCrHoBrCode,
                                                blnIsTrnBrCrHOBranch, blnIsCrAcnoofHOBranch) Then
                Exit Function
            End If

            ' Extra HO vouchers are written only when both HO sub-GL numbers and the debit HO
            ' branch code are known and neither account branch is that HO branch. With debit
            ' branch 5, credit branch 7 and HO branch 1, both vouchers are posted; if either
            ' account branch were 1, they would not be. Each operand of And is evaluated.
            If objBSubGLNo > 0 And objCSubGLNo > 0 And intDrHoBrCode > 0 And
                    pDrAcBranch <> intDrHoBrCode And pCrAcBranch <> intDrHoBrCode Then
                With pobjDBDr
                    ' Reuses the amount, dates and other fields left in pobjDBDr by NoCommit and
                    ' only changes the listed fields. The debit-side sub-GL is posted at the HO
                    ' branch with CrDr 6, as a system-generated, authorised funds-transfer
                    ' voucher.
                    .dlyAuto = 0 : .dlyBranchCode = intDrHoBrCode : .dlyAcno = objBSubGLNo : .dlyCrDr = 6 : .dlySystemGenerated = 1 : .dlyAuthorised = 1 : .dlyFundsTrf = 1
                    .dlyTrnProcessType = TransProcessEnum.ReverseVch
                    If Not Proc_InsertDailyTrans_SP(pobjDBDr, cnSP, trn) Then
                        pobjDBDr.ErrorStr &= " Error While HO Branch A/c Voucher"
                        Return False
                    End If
                    ' Proc_InsertDailyTrans_SP copies the stored procedure's Auto output into
                    ' dlyAuto; a 0 after the call is treated as a failed insert even though no
                    ' exception was raised.
                    If pobjDBDr.dlyAuto = 0 Then
                        pobjDBDr.ErrorStr &= " Error While HO Branch A/c Voucher"
                        Return False
                    End If
                End With

                With pobjDBCr
                    ' The credit-side sub-GL is also booked at intDrHoBrCode, not at the credit
                    ' side's HO branch, with CrDr 3, so it pairs with the debit-side voucher
                    ' above.
                    .dlyAuto = 0 : .dlyBranchCode = intDrHoBrCode : .dlyAcno = objCSubGLNo : .dlyCrDr = 3 : .dlySystemGenerated = 1 : .dlyAuthorised = 1 : .dlyFundsTrf = 1
                    .dlyTrnProcessType = TransProcessEnum.ReverseVch
                    If Not Proc_InsertDailyTrans_SP(pobjDBCr, cnSP, trn) Then
                        pobjDBCr.ErrorStr &= " Error While HO Branch A/c Voucher"
                        Return False
                    End If

                    If pobjDBCr.dlyAuto = 0 Then
                        pobjDBCr.ErrorStr &= " Error While HO Branch A/c Voucher"
                        Return False
                    End If
                End With
            End If

            ' update IsDayEndEntryDone column
            strSQL = "update InterBranchGLPLTransfer set IsDayEndEntryDone=1, TrnDate='" & GetDateStringForSQL(pobjDBDr.TrnDate, False) &
              "',  TDBatchNumber=" & pobjDBCr.dlyTDBatchNo & " where AutoNo = " & pAutoNo & ""

            ' Runs on cnSP inside trn, so a rollback removes this flag together with the vouchers.
            ' TrnDate is the working date that NoCommit stored, and TDBatchNumber is the credit
            ' object's batch number after the last insert.
            ExecuteQuery(strSQL, cnSP, trn)

            ' Commit comes only after every voucher and the flag update have succeeded; blnTrnFlag
            ' is cleared straight after so that a later exception does not try to roll back a
            ' committed transaction.
            trn.Commit()
            blnTrnFlag = False
            Proc_InsertTrans_SP_InterBranchGLPLTrf = True

            cnSP.Close()
        Catch ex As Exception
            Proc_InsertTrans_SP_InterBranchGLPLTrf = False
            ' Rollback is skipped when the failure happened before BeginTransaction, for example
            ' during the HO lookups.
            If blnTrnFlag Then trn.Rollback()
            Throw LANVOVEXError(ex, "Proc_InsertTrans_SP_InterBranchGLPLTrf", gModuleName, True)
        Finally
            ' Runs on every exit path, including the early Return and Exit Function paths, and
            ' closes the connection only if it is still open.
            If Not IsNothing(cnSP) Then
                If cnSP.State = ConnectionState.Open Then cnSP.Close()
            End If
            cnSP = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes the voucher set for one side of a transfer inside the caller's transaction without
    ''' committing. When the account's branch equals the transaction branch, it writes one party
    ''' voucher. Otherwise it writes three: the account branch's HO account, the party account at
    ''' its own branch, and the host branch HO account. Returns False with ErrorStr set on a
    ''' validation or insert failure.
    ''' </summary>
    Private Function Proc_InsertTrans_SP_NoCommit(ByRef pobjDB As dTransactions, ByRef pObjConn As Common.DbConnection, ByRef pObjTrn As Common.DbTransaction,
                                                  ByVal pAcBranchCode As Integer, dblHostBrHOAcno As Long, dblAcBrHOAcno As Long, dblHOAcnoForTrnBr As Long, dblHOAcnoForAcBr As Long, intHoBrCode As Integer, blnIsTrnBrHO As Boolean, blnIsAcnoofHOBranch As Boolean) As Boolean

        Dim dblHoldAuto As Long, lngHoldScroll As Long, iholdBatchNo As Long
        Dim objRN As dRunningNumbers

        Dim strSQL As String
        Dim dtTransDetails As DataTable
        Dim blnIsOtherBranchAcno As Boolean
        Dim curDate As Object

        Try
            ' The working date from bankparameters becomes the transaction date of every voucher.
            ' Row 0 is read directly, so an empty bankparameters table raises an exception and the
            ' caller rolls back.
            strSQL = "select workingdate from bankparameters"
            dtTransDetails = OpenDataTable(strSQL, pObjConn, pObjTrn, "")

            curDate = dtTransDetails.Rows(0).Item("WorkingDate")


            ' Only an account branch that differs from the transaction branch sets the flag;
            ' otherwise it keeps its default False.
            Select Case pAcBranchCode  '=> validate..........
                Case Is <> pobjDB.BranchCode : blnIsOtherBranchAcno = True
            End Select
            If blnIsOtherBranchAcno Then
                ' Both HO accounts must be known for the three-voucher path. The first message
                ' overwrites ErrorStr and the second appends, so when both are missing ErrorStr
                ' reads "Transaction Branch HO Account is not set |Account Branch HO Account is
                ' not set |".
                If dblHostBrHOAcno = 0 Or dblAcBrHOAcno = 0 Then
                    If dblHostBrHOAcno = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    If dblAcBrHOAcno = 0 Then pobjDB.ErrorStr &= "Account Branch HO Account is not set |"
                    Return False
                End If
            End If

            ' A batch number that is already set, such as the one the caller copies to the credit
            ' leg, is kept; otherwise the next TDBatchNumber running number is taken.
            If pobjDB.dlyTDBatchNo = 0 Then
                objRN = New dRunningNumbers
                iholdBatchNo = objRN.NextNumber(RunningNumbersEnum.TDBatchNumber)
                pobjDB.dlyTDBatchNo = iholdBatchNo
                objRN = Nothing
            End If

            ' Both the object's TrnDate and the voucher date are overwritten with the working
            ' date, whatever the caller supplied.
            pobjDB.TrnDate = curDate
            pobjDB.dlyTrnDate = curDate

            ' Cheque and value dates default to the working date only when the current value is
            ' not a valid date.
            If Not IsDate(pobjDB.dlyChequeDate) Then pobjDB.dlyChequeDate = curDate
            If Not IsDate(pobjDB.dlyValueDate) Then pobjDB.dlyValueDate = curDate

            '----------------------------------------------------------------------------------------------------------
            '  To Save Input Data into Variable
            '----------------------------------------------------------------------------------------------------------

            Dim dblAcno As Double = pobjDB.Acno
            ' The With blocks below overwrite these pobjDB fields from one voucher to the next, so
            ' the party voucher and the host branch voucher restore CrDr, voucher type, cheque
            ' number, deposit number, value date, transaction type and particulars from these
            ' copies.
            Dim intCrDr As Integer = pobjDB.dlyCrDr
            Dim intVchType As VoucherTypesEnum = pobjDB.dlyVoucherType
            Dim intVoucherTakenFrom As ModuleTypesEnum = pobjDB.dlyVoucherTakenFrom
            Dim intTrnType As Integer = pobjDB.dlyTrnType
            Dim curTrnAmt As Decimal = pobjDB.dlyTrnAmount
            Dim curCurrencyAmt As Decimal = pobjDB.dlyCurrencyAmt
            Dim curCurrencyRate As Decimal = pobjDB.dlyCurrencyRate
            Dim strCurrencyCode As String = pobjDB.dlyCurrencyCode
            Dim strTrnPartculars As String = pobjDB.dlyParticulars

            Dim objChequeDate As Object = pobjDB.dlyChequeDate
            Dim lngChequeNo As Long = pobjDB.dlyChequeNo
            Dim intDeposit As Integer = pobjDB.dlyDepositNumber
            Dim objValueDate As Object = pobjDB.dlyValueDate

            '-------------  Insertion for Party A/c ---------------------------------
            If Not blnIsOtherBranchAcno Then

                ' Single-voucher path: the party account at its own branch. Statements joined by
                ' colons run left to right, so dlyTransactionCode gets the branch code that was
                ' set earlier on the same line.
                With pobjDB
                    .dlyAcno = pobjDB.Acno : .dlyBranchCode = pobjDB.BranchCode : .dlyTrnDate = curDate : .CashierAuto = 0 : .dlyAuto = 0 : .dlyTransactionCode = .dlyBranchCode : .dlyFundsTrf = 0
                    If Not Proc_InsertDailyTrans_SP(pobjDB, pObjConn, pObjTrn) Then
                        pobjDB.ErrorStr &= " Error While Generating Party A/c Voucher"
                        Return False
                    End If

                    ' A zero dlyAuto after a call that did not throw still counts as failure,
                    ' because the stored procedure did not return a voucher number.
                    If pobjDB.dlyAuto = 0 Then
                        pobjDB.ErrorStr &= " Error While Generating Party A/c Voucher"
                        Return False
                    End If

                    ' These values are restored into pobjDB at the end, so the caller sees the
                    ' party voucher's auto number, scroll ID and batch number.
                    dblHoldAuto = pobjDB.dlyAuto
                    lngHoldScroll = pobjDB.dlyScrollID
                    iholdBatchNo = pobjDB.dlyTDBatchNo

                End With
            End If

            If blnIsOtherBranchAcno Then
                '=========================================================================================================
                '       Insertion for Inter Branch HO A/c
                '=========================================================================================================
                With pobjDB
                    ' First of three vouchers. An account that belongs to the HO branch is booked
                    ' at the transaction branch; any other account is booked at its own branch.
                    .dlyAuto = 0
                    If blnIsAcnoofHOBranch Then
                        .dlyBranchCode = pobjDB.BranchCode
                    Else
                        .dlyBranchCode = pAcBranchCode
                    End If
                    .dlyAcno = dblAcBrHOAcno : .dlySystemGenerated = 1 : .dlyValueDate = .TrnDate
                    .dlyTrnType = 3
                    ' The HO leg takes the opposite side of the input. An input CrDr of 3 gives 6
                    ' here, 3 on the party voucher and 3 on the host branch voucher; an input of 6
                    ' gives 3, 6 and 6.
                    If intCrDr < 4 Then
                        .dlyCrDr = 6 'G/L Credit
                    Else
                        .dlyCrDr = 3 'G/L Debit
                    End If
                    .dlyVoucherType = VoucherTypesEnum.TransferVoucher
                    .dlyVoucherTakenFrom = intVoucherTakenFrom : .dlyTransactionCode = .BranchCode : .dlyChequeDate = .dlyTrnDate : .dlyChequeNo = 0 : .dlyDepositNumber = 0
                    ' dlyStatus, dlyAuthorised and dlyTrnProcessType are set only here. The party
                    ' and host branch vouchers that follow inherit 0, 1 and ReverseVch from this
                    ' block.
                    .dlyStatus = 0 : .dlyAuthorised = 1 : .dlyFundsTrf = 1 : .dlyTrnProcessType = TransProcessEnum.ReverseVch
                    If Not Proc_InsertDailyTrans_SP(pobjDB, pObjConn, pObjTrn) Then
                        pobjDB.ErrorStr &= " Error While Inter Branch HO A/c Voucher"
                        Return False
                    End If

                    If pobjDB.dlyAuto = 0 Then
                        pobjDB.ErrorStr &= " Error While Inter Branch HO A/c Voucher"
                        Return False
                    End If
                End With

                '=========================================================================================================
                '       Insertion for Inter Branch Party A/c
                '=========================================================================================================

                With pobjDB
                    ' Second voucher: the party account at the account branch. It is
                    ' user-generated (SystemGenerated 0) and gets back the cheque number, deposit
                    ' number, value date and voucher type saved before the first voucher overwrote
                    ' them.
                    .CashierAuto = 0 : .dlyAuto = 0
                    .dlyAcno = pobjDB.Acno
                    .dlyBranchCode = pAcBranchCode : .dlySystemGenerated = 0 : .dlyChequeDate = objChequeDate : .dlyChequeNo = lngChequeNo : .dlyDepositNumber = intDeposit
                    .dlyVoucherType = intVchType : .dlyVoucherTakenFrom = intVoucherTakenFrom : .dlyValueDate = objValueDate : .dlyTrnType = 3
                    .dlyFundsTrf = 0
                    ' The party leg has the same side as the input, but as code 3 or 6: inputs
                    ' below 4 become 3 and all others become 6.
                    If intCrDr < 4 Then
                        .dlyCrDr = 3
                    Else
                        .dlyCrDr = 6
                    End If
                    If Not Proc_InsertDailyTrans_SP(pobjDB, pObjConn, pObjTrn) Then
                        pobjDB.ErrorStr &= " Error While Inter Branch Party A/c Voucher"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        pobjDB.ErrorStr &= " Error While Inter Branch Party A/c Voucher"
                        Return False
                    End If

                End With

                '=========================================================================================================
                '       Insertion for Inter Branch Host Branch HO A/c
                '=========================================================================================================
                With pobjDB
                    ' Third voucher. When the transaction branch has type 10, the account branch's
                    ' HO sub-account is posted at the HO branch. When the account belongs to the
                    ' HO branch, the transaction branch's HO sub-account is posted there.
                    ' Otherwise the transaction branch's own HO account is posted at the
                    ' transaction branch.
                    .CashierAuto = 0 : .dlyAuto = 0
                    If blnIsTrnBrHO Then
                        .dlyAcno = dblHOAcnoForAcBr : .dlyBranchCode = intHoBrCode
                    ElseIf blnIsAcnoofHOBranch = True Then
                        .dlyAcno = dblHOAcnoForTrnBr : .dlyBranchCode = intHoBrCode
                    Else
                        .dlyAcno = dblHostBrHOAcno : .dlyBranchCode = .BranchCode
                    End If
                    .dlyTrnDate = curDate : .dlyTransactionCode = .BranchCode
                    .dlyVoucherType = VoucherTypesEnum.TransferVoucher
                    .dlyVoucherTakenFrom = intVoucherTakenFrom
                    .dlyTrnType = intTrnType : .dlyParticulars = strTrnPartculars
                    ' This leg keeps the original CrDr, transaction type and particulars, so it
                    ' balances the first voucher. SystemGenerated is still 0 from the party
                    ' voucher.
                    .dlyCrDr = intCrDr : .dlyChequeDate = .TrnDate : .dlyValueDate = .TrnDate : .dlyChequeNo = lngChequeNo : .dlyDepositNumber = 0
                    .dlyFundsTrf = 1 : .dlyTrnProcessType = TransProcessEnum.ReverseVch
                    If Not Proc_InsertDailyTrans_SP(pobjDB, pObjConn, pObjTrn) Then
                        pobjDB.ErrorStr &= " Error While Inter Branch Host Branch A/c Voucher"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        pobjDB.ErrorStr &= " Error While Inter Branch Host Branch A/c Voucher"
                        Return False
                    End If

                    ' On the three-voucher path the caller gets back the identifiers of this host
                    ' branch voucher, not those of the party voucher.
                    dblHoldAuto = pobjDB.dlyAuto
                    lngHoldScroll = pobjDB.dlyScrollID
                    iholdBatchNo = pobjDB.dlyTDBatchNo
                End With
            End If

            ' The held values are put back into pobjDB because the caller reads dlyTDBatchNo from
            ' it to share the batch and to stamp the transfer row.
            pobjDB.dlyAuto = dblHoldAuto
            pobjDB.dlyScrollID = lngHoldScroll
            pobjDB.dlyTDBatchNo = iholdBatchNo

            Proc_InsertTrans_SP_NoCommit = True

        Catch ex As Exception
            Proc_InsertTrans_SP_NoCommit = False
            ' Any exception is wrapped and thrown; the caller's Catch rolls back the shared
            ' transaction.
            Throw LANVOVEXError(ex, "Proc_InsertTrans_SP_NoCommit", gModuleName, True)
        Finally
            dtTransDetails = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts one daily-transaction voucher from the dly* fields of pobjDB by calling
    ''' vstlProc_DailyTransInsert on the caller's connection and transaction. Afterwards it writes
    ''' the generated Auto into dlyAuto and the returned ScrollID and TDBatchNumber back into
    ''' pobjDB. It returns True whenever the procedure runs without an exception, so callers also
    ''' check dlyAuto for 0.
    ''' </summary>
    Private Function Proc_InsertDailyTrans_SP(ByRef pobjDB As dTransactions,
                                              ByRef cnSP As Common.DbConnection,
                                              ByRef objBeginTrnObj As Common.DbTransaction) As Boolean
        Dim cm As Common.DbCommand
        Dim _vchAutoOutputValue As Long
        Dim _retIntOutputValue As Int32
        Dim OraCmd As OracleClient.OracleCommand = Nothing
        Dim ErrorDesc As String = ""
        Try
            ' Oracle uses OracleClient types with p_-prefixed names; other databases go through
            ' GetDBParameter with @-prefixed names. The two lists must stay in the same order and
            ' carry the same parameters.
            If DBType = DataBaseTypeEnum.ORACLE Then
                With pobjDB

                    OraCmd = cnSP.CreateCommand
                    ' The command must be enlisted in the open transaction; otherwise it would run
                    ' outside the caller's rollback scope.
                    OraCmd.Transaction = objBeginTrnObj
                    OraCmd.CommandType = CommandType.StoredProcedure
                    OraCmd.CommandText = "vstlProc_DailyTransInsert"

                    OraCmd.Parameters.Add("p_pCheckSum", OracleClient.OracleType.VarChar).Value = cstKeyGenID
                    OraCmd.Parameters.Add("p_Auto", OracleClient.OracleType.Number).Direction = ParameterDirection.Output
                    OraCmd.Parameters.Add("p_TrnDate", OracleClient.OracleType.DateTime).Value = .dlyTrnDate
                    OraCmd.Parameters.Add("p_BranchCode", OracleClient.OracleType.Number).Value = .dlyBranchCode
                    OraCmd.Parameters.Add("p_Acno", OracleClient.OracleType.Number).Value = .dlyAcno
                    OraCmd.Parameters.Add("p_DepositNumber", OracleClient.OracleType.Number).Value = .dlyDepositNumber
                    OraCmd.Parameters.Add("p_Status", OracleClient.OracleType.Number).Value = .dlyStatus
                    OraCmd.Parameters.Add("p_Type", OracleClient.OracleType.Number).Value = .dlyTrnType
                    OraCmd.Parameters.Add("p_CrDr", OracleClient.OracleType.Number).Value = .dlyCrDr
                    OraCmd.Parameters.Add("p_Amount", OracleClient.OracleType.Number).Value = .dlyTrnAmount
                    OraCmd.Parameters.Add("p_WorkingBalance", OracleClient.OracleType.Number).Value = 0
                    ' Appending "" turns a Nothing string into an empty string, so the parameter
                    ' always has a value.
                    OraCmd.Parameters.Add("p_Particulars", OracleClient.OracleType.VarChar).Value = .dlyParticulars & ""
                    ' The account type is looked up by gAccountType from the account number for
                    ' each voucher, not taken from pobjDB.
                    OraCmd.Parameters.Add("p_AcType", OracleClient.OracleType.Number).Value = gAccountType(.dlyAcno)
                    OraCmd.Parameters.Add("p_LedgerNumber", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_ChequeNumber", OracleClient.OracleType.Number).Value = .dlyChequeNo
                    OraCmd.Parameters.Add("p_ChequeAlpha", OracleClient.OracleType.VarChar).Value = ""
                    OraCmd.Parameters.Add("p_ChequeDate", OracleClient.OracleType.DateTime).Value = .dlyChequeDate
                    OraCmd.Parameters.Add("p_PassingIndicator", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_LoanAdjIndicator", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_FriTransIndicator", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_VoucherNumber", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_VoucherTakenFrom", OracleClient.OracleType.Number).Value = .dlyVoucherTakenFrom
                    OraCmd.Parameters.Add("p_VoucherType", OracleClient.OracleType.Number).Value = .dlyVoucherType
                    OraCmd.Parameters.Add("p_ScrollID", OracleClient.OracleType.Number).Value = .dlyScrollID
                    ' ScrollID and TDBatchNumber are sent in and read back, so the values the
                    ' procedure assigns flow back through pobjDB to the next voucher and to the
                    ' caller.
                    OraCmd.Parameters("p_ScrollID").Direction = ParameterDirection.InputOutput
                    OraCmd.Parameters.Add("p_TokenID", OracleClient.OracleType.VarChar).Value = .TokenID & ""
                    OraCmd.Parameters.Add("p_TDBatchNumber", OracleClient.OracleType.Number).Value = .dlyTDBatchNo
                    OraCmd.Parameters("p_TDBatchNumber").Direction = ParameterDirection.InputOutput
                    OraCmd.Parameters.Add("p_CashierAuto", OracleClient.OracleType.Number).Value = 0

                    OraCmd.Parameters.Add("p_CashierOption", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_AdviceFlag", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_DenominationFlag", OracleClient.OracleType.Number).Value = 1
                    OraCmd.Parameters.Add("p_SystemGenerated", OracleClient.OracleType.Number).Value = .dlySystemGenerated
                    OraCmd.Parameters.Add("p_CorrectionInd", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_CorrectionTime", OracleClient.OracleType.DateTime).Value = Now
                    OraCmd.Parameters.Add("p_CorrectionOperator", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_CorrectionAuthoriser", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_CorrectionNode", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_ValueDate", OracleClient.OracleType.DateTime).Value = .dlyValueDate
                    OraCmd.Parameters.Add("p_PrintedInPassBook", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_EntryTime", OracleClient.OracleType.DateTime).Value = Now
                    OraCmd.Parameters.Add("p_EntryNode", OracleClient.OracleType.Number).Value = .EntryNode
                    OraCmd.Parameters.Add("p_AuthorisationTime", OracleClient.OracleType.DateTime).Value = Now
                    OraCmd.Parameters.Add("p_AuthorisationNode", OracleClient.OracleType.Number).Value = .dlyAuthoNode
                    OraCmd.Parameters.Add("p_Operator", OracleClient.OracleType.Number).Value = .dlyOperator
                    OraCmd.Parameters.Add("p_Supervisor", OracleClient.OracleType.Number).Value = .dlySupervisor
                    OraCmd.Parameters.Add("p_Authorised", OracleClient.OracleType.Number).Value = .dlyAuthorised
                    OraCmd.Parameters.Add("p_ChannelID", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_ChannelSubID", OracleClient.OracleType.Number).Value = 0
                    ' The stopalert app setting is read on every call; a missing setting gives
                    ' Val("") = 0, so PrintAdvice is 2 only when the setting is exactly 1 and 0
                    ' otherwise.
                    If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        OraCmd.Parameters.Add("p_PrintAdvice", OracleClient.OracleType.Number).Value = 2
                    Else
                        OraCmd.Parameters.Add("p_PrintAdvice", OracleClient.OracleType.Number).Value = 0
                    End If

                    OraCmd.Parameters.Add("p_PrintVoucher", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_PrintReceipt", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_PrintImmediate", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_TransactionCode", OracleClient.OracleType.Number).Value = .dlyTransactionCode
                    OraCmd.Parameters.Add("p_RejectCode", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_ActualCharge", OracleClient.OracleType.Number).Value = .dlyActualChg
                    OraCmd.Parameters.Add("p_OffLineInd", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_FundsTrf", OracleClient.OracleType.Number).Value = .dlyFundsTrf
                    OraCmd.Parameters.Add("p_DeleteFlag", OracleClient.OracleType.Number).Value = 0
                    OraCmd.Parameters.Add("p_CurrencyCode", OracleClient.OracleType.VarChar).Value = .dlyCurrencyCode & ""
                    OraCmd.Parameters.Add("p_CurrencyRate", OracleClient.OracleType.Number).Value = .dlyCurrencyRate
                    OraCmd.Parameters.Add("p_CurrencyAmount", OracleClient.OracleType.Number).Value = .dlyCurrencyAmt
                    OraCmd.Parameters.Add("p_TrnProcessType", OracleClient.OracleType.Number).Value = .dlyTrnProcessType
                    OraCmd.Parameters.Add("p_Commission", OracleClient.OracleType.Number).Value = .dlyCommission


                    OraCmd.Parameters.Add("p_SubTrfCode", OracleClient.OracleType.VarChar).Value = .dlySubTrfCode & ""
                    OraCmd.Parameters.Add("p_RemmiterName", OracleClient.OracleType.VarChar).Value = .dlyRemmiterName & ""
                    OraCmd.Parameters.Add("p_Beneficiary", OracleClient.OracleType.VarChar).Value = .dlyBeneficiary & ""
                    OraCmd.Parameters.Add("p_PtrParticulars", OracleClient.OracleType.VarChar).Value = .dlyPtrParticulars & ""
                    OraCmd.Parameters.Add("p_PtrRefNo", OracleClient.OracleType.Number).Value = .dlyPtrRefNo
                    OraCmd.Parameters.Add("p_PtrRemAdd1", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd1 & ""
                    OraCmd.Parameters.Add("p_PtrRemAdd2", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd2 & ""
                    OraCmd.Parameters.Add("p_PtrRemAdd3", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd3 & ""
                    OraCmd.Parameters.Add("p_RemCellPhoneNo", OracleClient.OracleType.VarChar).Value = .dlyRemCellPhoneNo & ""
                    OraCmd.Parameters.Add("p_RemOccupation", OracleClient.OracleType.VarChar).Value = .dlyRemOccupation & ""
                    OraCmd.Parameters.Add("p_RemIdentityNo", OracleClient.OracleType.VarChar).Value = .dlyRemIdentityNo & ""
                    OraCmd.Parameters.Add("p_BenfAdd1", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd1 & ""
                    OraCmd.Parameters.Add("p_BenfAdd2", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd2 & ""
                    OraCmd.Parameters.Add("p_BenfAdd3", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd3 & ""
                    OraCmd.Parameters.Add("p_BenfCellPhoneNo", OracleClient.OracleType.VarChar).Value = .dlyBenfCellPhoneNo & ""
                    OraCmd.Parameters.Add("p_BenfOccupation", OracleClient.OracleType.VarChar).Value = .dlyBenfOccupation & ""
                    OraCmd.Parameters.Add("p_BenfIdentityNo", OracleClient.OracleType.VarChar).Value = .dlyBenfIdentityNo & ""

                    ' The error message output needs an explicit size of 200; the other outputs
                    ' are numeric.
                    OraCmd.Parameters.Add("p_poutErrMsg", OracleClient.OracleType.VarChar, 200).Direction = ParameterDirection.Output
                    OraCmd.Parameters.Add("p_poutReturnInd", OracleClient.OracleType.Number).Direction = ParameterDirection.Output
                    OraCmd.ExecuteNonQuery()

                    ' Outputs are converted with CLng and CInt after the call.
                    _vchAutoOutputValue = CLng(OraCmd.Parameters("p_Auto").Value)
                    .dlyScrollID = CInt(OraCmd.Parameters("p_ScrollID").Value)
                    .dlyTDBatchNo = CInt(OraCmd.Parameters("p_TDBatchNumber").Value)
                    ErrorDesc = CStr(OraCmd.Parameters("p_poutErrMsg").Value)
                    _retIntOutputValue = CInt(OraCmd.Parameters("p_poutReturnInd").Value)

                End With
            Else

                With pobjDB

                    cm = cnSP.CreateCommand
                    cm.Transaction = objBeginTrnObj
                    cm.CommandType = CommandType.StoredProcedure
                    cm.CommandText = "vstlProc_DailyTransInsert"

                    ' The generic path sends DBNull in several places where the Oracle path sends
                    ' 0, for example the passing, correction, channel and reject parameters.
                    cm.Parameters.Add(GetDBParameter(cm, "@pCheckSum", System.Data.DbType.String, cstKeyGenID, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Auto", System.Data.DbType.Int32, _vchAutoOutputValue, ParameterDirection.Output)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@TrnDate", System.Data.DbType.DateTime, .dlyTrnDate, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@BranchCode", System.Data.DbType.Int16, .dlyBranchCode, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Acno", System.Data.DbType.Int64, .dlyAcno, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@DepositNumber", System.Data.DbType.Int16, .dlyDepositNumber, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Status", System.Data.DbType.Int16, .dlyStatus, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Type", System.Data.DbType.Int16, .dlyTrnType, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CrDr", System.Data.DbType.Int16, .dlyCrDr, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Amount", System.Data.DbType.Decimal, .dlyTrnAmount, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@WorkingBalance", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Particulars", System.Data.DbType.String, .dlyParticulars, ParameterDirection.Input)) ' => cParam

                    cm.Parameters.Add(GetDBParameter(cm, "@AcType", System.Data.DbType.Int16, gAccountType(.dlyAcno), ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@LedgerNumber", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    ' A cheque number of 0 is sent as DBNull; the other numeric inputs are sent as
                    ' they are.
                    cm.Parameters.Add(GetDBParameter(cm, "@ChequeNumber", System.Data.DbType.Int32, IIf(.dlyChequeNo = 0, DBNull.Value, .dlyChequeNo), ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ChequeAlpha", System.Data.DbType.String, "", ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ChequeDate", System.Data.DbType.DateTime, .dlyChequeDate, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@PassingIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@LoanAdjIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@FriTransIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@VoucherNumber", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@VoucherTakenFrom", System.Data.DbType.Int16, .dlyVoucherTakenFrom, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@VoucherType", System.Data.DbType.Int16, .dlyVoucherType, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ScrollID", System.Data.DbType.Int32, .dlyScrollID, ParameterDirection.InputOutput)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@TokenID", System.Data.DbType.String, Trim(.TokenID & ""), ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@TDBatchNumber", System.Data.DbType.Int32, .dlyTDBatchNo, ParameterDirection.InputOutput)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CashierAuto", System.Data.DbType.Int32, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CashierOption", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@AdviceFlag", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@DenominationFlag", System.Data.DbType.Int16, 1, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@SystemGenerated", System.Data.DbType.Int16, .dlySystemGenerated, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CorrectionInd", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CorrectionTime", System.Data.DbType.DateTime, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CorrectionOperator", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CorrectionAuthoriser", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CorrectionNode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ValueDate", System.Data.DbType.DateTime, .dlyValueDate, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@PrintedInPassBook", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@EntryTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@EntryNode", System.Data.DbType.Int16, .EntryNode, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@AuthorisationTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@AuthorisationNode", System.Data.DbType.Int16, .dlyAuthoNode, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Operator", System.Data.DbType.Int32, .dlyOperator, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Supervisor", System.Data.DbType.Int32, .dlySupervisor, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Authorised", System.Data.DbType.Int16, .dlyAuthorised, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ChannelID", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ChannelSubID", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    ' Same stopalert rule as on the Oracle path, except that the "not set" case
                    ' sends DBNull instead of 0.
                    If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cm.Parameters.Add(GetDBParameter(cm, "@PrintAdvice", System.Data.DbType.Int16, 2, ParameterDirection.Input)) ' => cParam
                    Else
                        cm.Parameters.Add(GetDBParameter(cm, "@PrintAdvice", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    End If
                    cm.Parameters.Add(GetDBParameter(cm, "@PrintVoucher", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@PrintReceipt", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@PrintImmediate", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@TransactionCode", System.Data.DbType.Int32, .dlyTransactionCode, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@RejectCode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@ActualCharge", System.Data.DbType.Decimal, .dlyActualChg, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@OffLineInd", System.Data.DbType.Int16, 0, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@FundsTrf", System.Data.DbType.Int16, .dlyFundsTrf, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@DeleteFlag", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CurrencyCode", System.Data.DbType.String, .dlyCurrencyCode, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CurrencyRate", System.Data.DbType.Decimal, .dlyCurrencyRate, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@CurrencyAmount", System.Data.DbType.Decimal, .dlyCurrencyAmt, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@TrnProcessType", System.Data.DbType.Int16, .dlyTrnProcessType, ParameterDirection.Input)) ' => cParam
                    cm.Parameters.Add(GetDBParameter(cm, "@Commission", System.Data.DbType.Decimal, .dlyCommission, ParameterDirection.Input)) ' => cParam

                    ' Empty remitter, beneficiary and reference strings are sent as DBNull, and so
                    ' is a PtrRefNo of 0.
                    cm.Parameters.Add(GetDBParameter(cm, "@SubTrfCode", System.Data.DbType.String, IIf(.dlySubTrfCode = "", DBNull.Value, .dlySubTrfCode), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@RemmiterName", System.Data.DbType.String, IIf(.dlyRemmiterName = "", DBNull.Value, .dlyRemmiterName), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@Beneficiary", System.Data.DbType.String, IIf(.dlyBeneficiary = "", DBNull.Value, .dlyBeneficiary), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@PtrParticulars", System.Data.DbType.String, IIf(.dlyPtrParticulars = "", DBNull.Value, .dlyPtrParticulars), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@PtrRefNo", System.Data.DbType.Int32, IIf(.dlyPtrRefNo = 0, DBNull.Value, .dlyPtrRefNo), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@PtrRemAdd1", System.Data.DbType.String, IIf(.dlyPtrRemAdd1 = "", DBNull.Value, .dlyPtrRemAdd1), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@PtrRemAdd2", System.Data.DbType.String, IIf(.dlyPtrRemAdd2 = "", DBNull.Value, .dlyPtrRemAdd2), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@PtrRemAdd3", System.Data.DbType.String, IIf(.dlyPtrRemAdd3 = "", DBNull.Value, .dlyPtrRemAdd3), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@RemCellPhoneNo", System.Data.DbType.String, IIf(.dlyRemCellPhoneNo = "", DBNull.Value, .dlyRemCellPhoneNo), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@RemOccupation", System.Data.DbType.String, IIf(.dlyRemOccupation = "", DBNull.Value, .dlyRemOccupation), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@RemIdentityNo", System.Data.DbType.String, IIf(.dlyRemIdentityNo = "", DBNull.Value, .dlyRemIdentityNo), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@BenfAdd1", System.Data.DbType.String, IIf(.dlyBenfAdd1 = "", DBNull.Value, .dlyBenfAdd1), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@BenfAdd2", System.Data.DbType.String, IIf(.dlyBenfAdd2 = "", DBNull.Value, .dlyBenfAdd2), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@BenfAdd3", System.Data.DbType.String, IIf(.dlyBenfAdd3 = "", DBNull.Value, .dlyBenfAdd3), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@BenfCellPhoneNo", System.Data.DbType.String, IIf(.dlyBenfCellPhoneNo = "", DBNull.Value, .dlyBenfCellPhoneNo), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@BenfOccupation", System.Data.DbType.String, IIf(.dlyBenfOccupation = "", DBNull.Value, .dlyBenfOccupation), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@BenfIdentityNo", System.Data.DbType.String, IIf(.dlyBenfIdentityNo = "", DBNull.Value, .dlyBenfIdentityNo), ParameterDirection.Input))
                    cm.Parameters.Add(GetDBParameter(cm, "@poutErrMsg", System.Data.DbType.String, ErrorDesc, ParameterDirection.Output))
                    ' The return indicator is declared InputOutput here but Output on the Oracle
                    ' path; its value is read back after execution on both paths.
                    cm.Parameters.Add(GetDBParameter(cm, "@poutReturnInd", System.Data.DbType.Int16, _retIntOutputValue, ParameterDirection.InputOutput)) ' => cParam
                    cm.ExecuteNonQuery()

                    ' The output values are assigned through late-bound conversion, so a type the
                    ' procedure returns that does not fit raises an exception here.
                    _vchAutoOutputValue = cm.Parameters("@Auto").Value
                    .dlyScrollID = cm.Parameters("@ScrollID").Value
                    .dlyTDBatchNo = cm.Parameters("@TDBatchNumber").Value
                    ErrorDesc = cm.Parameters("@poutErrMsg").Value
                    _retIntOutputValue = cm.Parameters("@poutReturnInd").Value

                End With
            End If

            ' Only the procedure's Auto output sets dlyAuto, so a procedure that runs without
            ' error but returns 0 shows up to callers as dlyAuto = 0.
            pobjDB.dlyAuto = _vchAutoOutputValue
            Proc_InsertDailyTrans_SP = True
        Catch ex As Exception
            ' Failures surface only as exceptions wrapped by LANVOVEXError, which the top-level Catch
            ' rolls back on.
            Throw LANVOVEXError(ex, "Proc_InsertDailyTrans_SP", gModuleName, True)
        Finally
            ' Releases only the local references. The connection and transaction belong to the
            ' caller, which closes or commits them.
            cm = Nothing

            OraCmd = Nothing

        End Try

    End Function
End Class
