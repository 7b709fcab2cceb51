' Runs two batch jobs of the date-change process, both working through state shared on bNewDate.
' TODInterestCalculateDaily asks bIntCalc for each selected account's interest and drops amounts
' below the account-type minimums. It posts paired entries through DailyTransaction, setting the
' shared fields AcNo, Amount, CreditDebit, TrnType, Particulars and VoucherType before each call.
' It also builds application rows and, for base types 4 and 5, interest-master rows, and saves
' them in bulk after the loop. TransferIntoOverdue moves each selected deposit's principal and
' interest portion into its overdue GL accounts and stamps the deposit's overdue date; both jobs
' call TrnFieldINI first and report progress through the Process event.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bNewDate
    Inherits BusinessCommon

    ''' <summary>
    ''' Calculates and posts TOD interest for the accounts returned by one of two queries:
    ''' pDayEndBeginInd 1 uses the day-end query, 2 the day-begin one. The same flag decides
    ''' IntFromDate on the application rows and the fourteenth argument passed to
    ''' FindIntForAcClosing. Application rows and interest-master rows are only buffered in memory
    ''' during the loop and written once at the end, so a failure midway saves none of them.
    ''' </summary>
    Public Sub TODInterestCalculateDaily(ByVal pDayEndBeginInd As Short)
        Const CurrentLoc As String = "TODInterestCalculateDaily"
        Dim rsAppl As DataTable
        Dim rsInterestMaster As DataTable
        Dim UpdateAppl As Boolean
        Dim InsertIntMaster As Boolean
        Dim CrInterestAppl As Boolean
        Dim intNature As Short
        Dim CurrentDate As Object
        Dim MaxAuto As Integer
        Dim objIntCalc As bIntCalc
        Dim objIntMaster As dInterestMaster
        Dim SchType As Short
        Dim CustNo As Integer
        Dim ErrMsg As String
        Dim AcName As String
        Dim CardRate As Single
        Dim TaxAcNo As Double
        Dim TDSACNo As Double
        Dim AcBranchCode As Integer
        Dim RecordNo As Integer
        Dim TrnNature As TransactionNatureEnum
        Dim InterestAmount As Decimal
        Dim AcAgClgInterest As Decimal
        Dim AcPenalInterest As Decimal
        Dim CardOnDrInt As Decimal
        Try
            Call TrnFieldINI()
            objIntCalc = New bIntCalc

            If objNewDate Is Nothing Then objNewDate = New dNewDate()
            rsAppl = objNewDate.GetIntAppDetailsRs()
            objIntMaster = New dInterestMaster()
            rsInterestMaster = objIntMaster.InitialiseRecordSet()
            ' MaxAuto is the next free Auto key of the interest master; it is advanced once per
            ' master row added, so rows created in this run get consecutive keys starting from
            ' this value.
            MaxAuto = CInt(objIntMaster.GetNextNumber()) 'Max + 1
            UpdateAppl = False
            ' CurrentDate keeps LastDate as it stood at the start and is passed to the two
            ' application-date updates after the loop.
            CurrentDate = LastDate
            If pDayEndBeginInd = 1 Then
                rsMain = objNewDate.GetRecordsForTODInterestCalculateDaily(WorkingDate)
            ElseIf pDayEndBeginInd = 2 Then
                rsMain = objNewDate.GetRecordsForTODIntCalcDayBegin(WorkingDate)
            End If


            ' Each row carries at least AcNo; iCount below is the total used for progress
            ' reporting.
            For i As Integer = 0 To rsMain.Rows.Count - 1
                Dim DailyInterestRate As Double
                Dim CrInterestInd As Short
                Dim DrInterestInd As Short
                Dim AgainstClgInterest As Decimal
                Dim CrInterest As Decimal
                Dim DrInterest As Decimal
                Dim PenalInterest As Decimal
                Dim penalinterestind As Short
                Dim NPA As Short
                Dim NPADate As Object
                Dim NPACode As Short
                Dim ActNPACode As Short
                Dim IntApplDate As Object
                Dim iCount As Integer
                ' Locals declared inside a VB loop body keep their values from the previous
                ' iteration, so the interest amounts and indicators are reset here to stop one
                ' account's figures leaking into the next.
                CrInterestInd = 0
                DrInterestInd = 0
                AgainstClgInterest = 0
                CrInterest = 0
                DrInterest = 0
                PenalInterest = 0
                NPA = 0
                iCount = rsMain.Rows.Count
                ' Loads the account into objDaily.Accounts; every later read of BaseType,
                ' AccountType and AccountTypeBranch refers to this account, and accounts that fail
                ' to load are skipped with no postings or rows.
                If objDaily.Accounts.GetRecord(CDbl(rsMain.Rows(i)("AcNo")), Nothing, 0, 0, True, True) Then
                    SchType = objDaily.Accounts.BaseType
                    CustNo = objDaily.Accounts.CustomerNumber
                    AcName = objDaily.Accounts.Name
                    AcBranchCode = objDaily.Accounts.BranchCode
                    ActNPACode = objDaily.Accounts.AccountType.NPAAcType
                    TaxAcNo = objDaily.Accounts.AccountType.TaxOnDrIntGLAc
                    CardRate = objDaily.Accounts.AccountType.TaxRateOnDrInt
                    TDSACNo = objDaily.Accounts.AccountType.TDSPayableGLAccount
                    NPADate = DBNull.Value
                    With objDaily.Accounts.AccountMaster
                        ' Base type 2 with TOD option 5 is handled as a credit-interest account,
                        ' so it reads the credit application date and indicator; every other
                        ' account takes the debit side together with its penal indicator and NPA
                        ' flag, date and code.
                        If objDaily.Accounts.BaseType = 2 And objDaily.Accounts.AccountTypeBranch.TODoption = 5 Then
                            IntApplDate = .CrInterestApplDate
                            CrInterestInd = .InterestIndCr
                            penalinterestind = 0
                            CrInterestAppl = True
                        Else
                            CrInterestAppl = False
                            IntApplDate = .DrInterestApplDate
                            DrInterestInd = .InterestIndDr 'AccountType Debit Interest Indicator
                            penalinterestind = .InterestIndPenal
                            NPA = .NPA
                            NPADate = .NpaDate
                            NPACode = .NPACode
                        End If
                    End With
                    RecordNo = i
                    ErrMsg = "Processing " & rsMain.Rows(i)("AcNo") & " - " & Trim(AcName) & " Currency# " & objDaily.Accounts.CurrencyCode
                    ' Reports progress to any listener, then pumps pending window messages a few
                    ' times so a progress form can repaint during the long loop.
                    RaiseEvent Process(ErrMsg, RecordNo, iCount)
                    For j As Byte = 1 To 3
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    With objDaily.Accounts.AccountMaster
                        Dim TaxOnInt As Decimal = 0
                        ' AcNo is set to the customer account here; the debit-interest posting
                        ' further down does not set AcNo again and relies on it still holding this
                        ' value.
                        AcNo = CDbl(rsMain.Rows(i)("AcNo"))
                        If pDayEndBeginInd = 1 Then
                            ' Both calls are identical except for the fourteenth argument (False
                            ' for day end, True for day begin); InterestAmount, AcAgClgInterest,
                            ' AcPenalInterest and CardOnDrInt are read back after the call.
                            objIntCalc.FindIntForAcClosing(AcNo, objDaily.Accounts.BaseType, LastDate, TrnNature,
                                                           InterestAmount, AcAgClgInterest, AcPenalInterest,
                                                           Date.MinValue, 0, 0, True, False, True,
                                                           False, WorkingDate, CardOnDrInt, 0, 0)
                        ElseIf pDayEndBeginInd = 2 Then
                            objIntCalc.FindIntForAcClosing(AcNo, objDaily.Accounts.BaseType, LastDate, TrnNature,
                                                           InterestAmount, AcAgClgInterest, AcPenalInterest,
                                                           Date.MinValue, 0, 0, True, False, True,
                                                           True, WorkingDate, CardOnDrInt, 0, 0)
                        End If
                        ' Only the magnitude is kept; whether it is credit or debit interest is
                        ' decided by the account kind just below.
                        InterestAmount = System.Math.Abs(InterestAmount)

                        ' Same test as when the account was loaded, so CrInterest and DrInterest
                        ' are never both non-zero for one account.
                        If objDaily.Accounts.BaseType = 2 And objDaily.Accounts.AccountTypeBranch.TODoption = 5 Then
                            CrInterest = InterestAmount
                        Else
                            DrInterest = InterestAmount
                        End If

                        AgainstClgInterest = AcAgClgInterest
                        PenalInterest = AcPenalInterest

                        ''Check For the Minimum Amount to Charge Interest.
                        If DrInterest <> 0 And DrInterestInd <> 2 Then
                            ' Debit interest below the branch minimum is dropped, for example 4.50
                            ' against a minimum of 5 becomes 0; accounts with debit indicator 2
                            ' are exempt from this check.
                            If DrInterest < objDaily.Accounts.AccountTypeBranch.DebitInterestTocharge Then DrInterest = 0

                        End If
                        If PenalInterest < objDaily.Accounts.AccountTypeBranch.PenalInterestTocharge Then PenalInterest = 0
                        If AgainstClgInterest < objDaily.Accounts.AccountTypeBranch.AgainstClgInterestTocharge Then AgainstClgInterest = 0
                        If CrInterest < objDaily.Accounts.AccountTypeBranch.MinInterestTopay Then CrInterest = 0

                        ' Nothing left to post after the minimum checks, so the account gets no
                        ' postings, no application row and no master row.
                        If DrInterest = 0 And PenalInterest = 0 And AgainstClgInterest = 0 And CrInterest = 0 Then
                            GoTo NextRecord
                        End If

                        ' These shared transaction fields apply to every posting made for this
                        ' account below.
                        TransferBatchNumber = 0
                        DepositNumber = 0
                        BranchCode = objDaily.Accounts.BranchCode
                        LedgerNumber = objDaily.Accounts.Ledger
                        TrnType = 21

                        'Int. On Saving Account
                        If CrInterest <> 0 And objDaily.Accounts.AccountType.InterestPaidAccount <> 0 Then
                            ' Credit interest is posted as a code 3 entry on the account and then
                            ' as a code 6 entry of the same Amount on the interest-paid GL,
                            ' because AcNo is switched in between.
                            CreditDebit = 3
                            Amount = CrInterest
                            Particulars = "Interest On Savings As On " & LastDate
                            Call DailyTransaction(True)
                            AcNo = objDaily.Accounts.AccountType.InterestPaidAccount
                            CreditDebit = 6
                            Particulars = "Interest On Savings As On " & LastDate
                            Call DailyTransaction(True) 'Updating End

                            ' The TDS pair reuses CardOnDrInt from the interest calculation and
                            ' resets AcNo to the customer account, since AcNo still points at the
                            ' interest-paid GL at this point.
                            If CardOnDrInt > 0 And TDSACNo > 0 Then
                                CreditDebit = 3
                                Amount = CardOnDrInt
                                Particulars = "TDS On Credit Int."
                                AcNo = TDSACNo
                                Call DailyTransaction(True)

                                CreditDebit = 6
                                Amount = CardOnDrInt
                                Particulars = "TDS On Credit Int."
                                AcNo = CDbl(rsMain.Rows(i)("AcNo"))
                                Call DailyTransaction(True)
                            End If
                        End If
                        ' Posts debit interest as a code 6 entry on the account. The amount may
                        ' first be raised by penal interest (indicator 2) or by tax (indicator 3),
                        ' and the balancing side depends on the same indicator.
                        If DrInterest <> 0 And objDaily.Accounts.AccountType.InterestReceivedAccount <> 0 Then 'Int. On Loan Acs
                            CreditDebit = 6
                            Amount = DrInterest
                            Particulars = "Interest On Loans  As On " & LastDate

                            'To make entry in npa interest payable account(Cr) if int. is to check and int. applied type is debit
                            If DrInterestInd = 2 Then
                                ' For indicator 2 the penal interest is added into this one entry
                                ' with its own TrnType and VoucherType, and no GL counterpart is
                                ' posted below; the penal block later skips indicator 2 for the
                                ' same reason.
                                TrnType = 26 'InterestIndNature.InterestIndNature7
                                Amount = Amount + PenalInterest
                                Particulars = "Interest Ind7 On Loans As On " & LastDate
                                VoucherType = 1012
                            End If

                            'check tax calculate
                            If DrInterestInd = 3 Then
                                If CardRate > 0 And TaxAcNo > 0 Then
                                    ' Tax is a percentage of the interest, for example 1000 at
                                    ' CardRate 18 gives TaxOnInt 180, so the account is charged
                                    ' 1180; TaxOnInt is kept for the separate tax credit and the
                                    ' master row.
                                    TaxOnInt = Convert.ToSingle(Amount) * CardRate / 100
                                    Amount = Amount + TaxOnInt
                                End If
                            End If
                            Call DailyTransaction(True)
                            ' Restores the default TrnType and VoucherType so the special values
                            ' set for indicator 2 do not carry into the following postings.
                            TrnType = 21
                            VoucherType = 1
                            ''Updating end
                            If DrInterestInd <> 2 And DrInterestInd <> 3 Then
                                ' Only plain debit interest is balanced against the
                                ' interest-received GL; indicators 2 and 3 take other routes.
                                AcNo = objDaily.Accounts.AccountType.InterestReceivedAccount
                                CreditDebit = 3
                                Particulars = "Interest On Loans Acno : " & rsMain.Rows(i)("AcNo") & " As On " & LastDate
                                Call DailyTransaction(True) 'updating end
                            End If
                            'To make entry in npa interest payable account(Cr)
                            If DrInterestInd = 3 Then

                                Dim NPAParticulars As String
                                NPAParticulars = ""
                                ' For indicator 3 the interest side goes to an NPA account: the
                                ' account type's provision account when the account type has no
                                ' NPA code, otherwise the one returned by GetNPAInterestCrAc. The
                                ' entry is made only when a non-zero account results.
                                If ActNPACode = 0 Then
                                    AcNo = objDaily.Accounts.AccountType.NpaInterestProvisionCr
                                Else
                                    AcNo = GetNPAInterestCrAc(AcBranchCode, ActNPACode, CDbl(rsMain.Rows(i)("AcNo")),
                                                              CustNo, AcName, UserId, NodeID, WorkingDate, True, NPAParticulars)
                                End If

                                If AcNo > 0 Then
                                    Amount = DrInterest
                                    CreditDebit = 3

                                    Particulars = "Interest On Loans As On " & LastDate
                                    Call DailyTransaction(True)
                                End If

                                ' Balances the tax part of the indicator 3 charge, so the account
                                ' debit of interest plus tax is matched by the NPA credit plus
                                ' this tax credit.
                                If TaxOnInt > 0 And TaxAcNo > 0 Then
                                    AcNo = TaxAcNo
                                    Amount = TaxOnInt
                                    CreditDebit = 3
                                    Particulars = "Tax on Interest on Loans As On " & LastDate
                                    Call DailyTransaction(True)
                                End If
                            End If

                        End If

                        If PenalInterest <> 0 And objDaily.Accounts.AccountType.PenalInterestAccount <> 0 Then 'Penal Interest for OverDrawn Amount
                            ' For indicator 2 penal interest is folded into the debit-interest
                            ' entry above instead of being posted here.
                            If DrInterestInd <> 2 Then
                                AcNo = CDbl(rsMain.Rows(i)("AcNo"))
                                CreditDebit = 6
                                Amount = PenalInterest
                                Particulars = "TOD PenalInterest "
                                Call DailyTransaction(True)

                                AcNo = objDaily.Accounts.AccountType.PenalInterestAccount
                                CreditDebit = 3
                                Particulars = "TOD PenalInterest " & rsMain.Rows(i)("AcNo")
                                Call DailyTransaction(True) 'Updating End
                            End If
                        End If

                        ' Interest against clearing is posted as a code 6 entry on the account and
                        ' a code 3 entry on its GL, using the same Amount for both.
                        If AgainstClgInterest <> 0 And objDaily.Accounts.AccountType.AgainstClgInterestAccount <> 0 Then
                            AcNo = CDbl(rsMain.Rows(i)("AcNo"))
                            CreditDebit = 6
                            Amount = AgainstClgInterest
                            Particulars = "TOD AgClgInterest "
                            Call DailyTransaction(True)
                            AcNo = objDaily.Accounts.AccountType.AgainstClgInterestAccount
                            CreditDebit = 3
                            Particulars = "TOD AgClgInterest " & rsMain.Rows(i)("AcNo")
                            Call DailyTransaction(True)     'Updating End & End IF Of TOD AgainstClgInterest
                        End If

                        ' One application row is added for every account that got past the zero
                        ' check, whichever postings actually took place.
                        With rsAppl
                            Dim rsAppRow As DataRow = .NewRow
                            rsAppRow("AcNo") = rsMain.Rows(i)("AcNo")
                            rsAppRow("BranchCode") = BranchCode
                            ' A missing or non-date application date falls back to LastDate.
                            If IsDate(IntApplDate) Then
                            Else
                                IntApplDate = LastDate
                            End If

                            ' Day end records the period as LastDate only; day begin starts the
                            ' day after the last application date, so an account last applied on
                            ' day D is covered from D+1 to LastDate.
                            If pDayEndBeginInd = 1 Then
                                rsAppRow("IntFromDate") = LastDate
                            ElseIf pDayEndBeginInd = 2 Then
                                rsAppRow("IntFromDate") = DateAdd(DateInterval.Day, 1, CDate(IntApplDate))
                            End If

                            rsAppRow("IntToDate") = LastDate
                            rsAppRow("IntApplyDate") = WorkingDate
                            rsAppRow("CrInterest") = CrInterest
                            rsAppRow("CrInterestInd") = CrInterestInd
                            rsAppRow("DrInterest") = DrInterest
                            rsAppRow("PenalInterest") = PenalInterest
                            rsAppRow("AgClgInterest") = AgainstClgInterest
                            rsAppRow("drinterestind") = DrInterestInd
                            rsAppRow("penalinterestind") = penalinterestind
                            UpdateAppl = True
                            .Rows.Add(rsAppRow)
                        End With

                        ' Changes on 14 May 2013 for General setup based Interest calculation
                        If SchType = 4 Or SchType = 5 Then
                            Dim RowSeq As Integer
                            With rsInterestMaster
                                ' The first nature is the first non-zero amount in the order debit
                                ' (1), penal (2), against clearing (3); credit interest never
                                ' produces a master row.
                                intNature = 0
                                If DrInterest <> 0 Then
                                    intNature = 1
                                End If
                                If intNature = 0 Then
                                    If PenalInterest <> 0 Then
                                        intNature = 2
                                    End If
                                End If
                                If intNature = 0 Then
                                    If AgainstClgInterest <> 0 Then
                                        intNature = 3
                                    End If
                                End If

                                ' Adds one row per non-zero nature in order 1, 2, 3. For example
                                ' debit 100, penal 0 and clearing 20 gives a nature 1 row and then
                                ' a nature 3 row, each with its own Auto key.
                                Do While intNature > 0
                                    InsertIntMaster = True
                                    Dim rsMRow As DataRow = .NewRow
                                    rsMRow("Auto") = MaxAuto
                                    rsMRow("AcNo") = rsMain.Rows(i)("AcNo")
                                    rsMRow("IntApplyDate") = WorkingDate
                                    rsMRow("IntNature") = intNature
                                    If intNature = 1 Then
                                        ' For debit interest the stored amount includes the tax
                                        ' charged on the account, with the tax part also kept on
                                        ' its own.
                                        rsMRow("Amount") = DrInterest + TaxOnInt
                                        rsMRow("TaxAmount") = TaxOnInt
                                        rsMRow("TaxRate") = CardRate
                                        rsMRow("TaxRecAmount") = 0
                                    End If
                                    If intNature = 2 Then
                                        rsMRow("Amount") = PenalInterest
                                    End If
                                    If intNature = 3 Then
                                        rsMRow("Amount") = AgainstClgInterest
                                    End If
                                    rsMRow("AmountRec") = 0
                                    rsMRow("EffDate") = WorkingDate
                                    rsMRow("NetAmount") = rsMRow("Amount")
                                    rsMRow("Status") = 0
                                    rsMRow("InterestType") = 1
                                    rsMRow("Npastatus") = 0
                                    rsMRow("Operator") = UserId
                                    ' NPA accounts are flagged on the row, and the NPA date is
                                    ' copied only when it holds a real date.
                                    If NPA = 1 Then
                                        rsMRow("Npastatus") = 1
                                        If Not IsDBNull(NPADate) And IsDate(NPADate) Then rsMRow("NpaDate") = NPADate
                                    End If

                                    '' End of the Changes for the Penal Intr which is not in Pay
                                    If rsMRow("InterestType") = 1 Then    'It should a be Debit Interest
                                        ' The interest type follows the debit indicator, so
                                        ' indicator 2 and 3 accounts get types 2 and 3 even on
                                        ' their penal and clearing rows.
                                        If DrInterestInd = 2 Then rsMRow("InterestType") = 2
                                        If DrInterestInd = 3 Then rsMRow("InterestType") = 3
                                    End If
                                    MaxAuto = MaxAuto + 1
                                    ' Picks the next nature that still has an amount; once none is
                                    ' left, intNature becomes 0 and the loop ends.
                                    If intNature = 1 And PenalInterest <> 0 Then 'Penal Int to apply
                                        intNature = 2
                                    Else
                                        If (intNature = 1 Or intNature = 2) And AgainstClgInterest <> 0 Then 'Against Clg to be applies
                                            intNature = 3
                                        Else
                                            intNature = 0
                                        End If
                                    End If
                                    .Rows.Add(rsMRow)
                                Loop
                            End With
                        End If
                    End With
                End If
' Target of the skips above, for accounts with nothing to post.
NextRecord:
            Next

            'Update rstApplMaster
            If UpdateAppl Then Call objNewDate.UpdateRecord(rsAppl)
            ' Both tables are written only when at least one row was added during the loop.
            If InsertIntMaster Then Call objIntMaster.InsertUpdateRecord(rsInterestMaster)
            ' Updates the TOD application dates with the LastDate captured before the loop.
            Call objNewDate.UpdateDrIntDateForTODAppl(0, CurrentDate)
            Call objNewDate.UpdateCrIntDateForTODAppl(0, CurrentDate)
            Exit Sub
        Catch ex As Exception
            ' Wraps any failure with this method's location and the module name and rethrows it,
            ' so the caller decides how to handle an aborted run.
            Throw LANVOVEXError(ex, CurrentLoc, gModuleName)
        Finally
            ' Drops the references to the working tables and helpers, including the shared rsMain.
            rsAppl = Nothing
            objIntCalc = Nothing
            rsMain = Nothing
            objIntMaster = Nothing
            rsInterestMaster = Nothing
        End Try
    End Sub


    Private Sub TodInterestAtCredit()

    End Sub

#Region " End Of Month Transfer In-To Over Due"
    'Transfer The Outstanding Amount Of The Deposits Which Matures As Of Date
    'And Do Not Have Monthly Ins Into Over Due GL.
    Public Sub TransferIntoOverdue()
        ' Handles each deposit returned for WorkingDate as follows: it debits the deposit account
        ' for principal and interest, credits the overdue principal and interest GLs, then saves
        ' WorkingDate as the deposit's overdue date. Deposits with nothing payable, or recurring
        ' deposits behind on instalments, are skipped.
        Const CurrentLoc As String = "TransferIntoOverDue"
        Dim AccountDebit As Decimal
        Dim AccruedInterestDebit As Decimal
        Dim AccountNumber As Double
        Dim AccountExists As Boolean
        Dim OverdueAmount As Decimal
        Dim DPNO As Short
        Dim AccruedIntAmount As Decimal
        Dim OverdueGL As Double
        Dim OverDueGLInt As Double
        Dim InterestPayableAccount As Double
        Dim GLAccountNumber As Double
        Dim SchemeNat As String
        Dim ctr As Integer
        Try

            Call TrnFieldINI()

            rsMain = objNewDate.GetRecordsForTrfrIntoOverDue(WorkingDate)
            If rsMain Is Nothing Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count
            Dim objDeposit As New bDepositMaster()

            For ctr = 0 To rsMain.Rows.Count - 1
                AccountNumber = rsMain.Rows(ctr)("AcNo")
                ' A null deposit number is read as 0.
                DPNO = IIf(IsDBNull(rsMain.Rows(ctr)("DepositNumber")), 0, rsMain.Rows(ctr)("DepositNumber"))
                CurrentRecord = ctr

                RaiseEvent Process("Processing " & AccountNumber & "/" & DPNO, CurrentRecord, TotalRecords)

                For j As Byte = 1 To 5
                    System.Windows.Forms.Application.DoEvents()
                Next

                objDeposit.DoNotFillOtherProperties = True
                ' Loads the deposit; rows whose deposit cannot be loaded are skipped without any
                ' posting.
                If objDeposit.GetRecord(AccountNumber, DPNO, 0, Nothing, 0, 0) Then

                    ' GL accounts and scheme nature come from the selection row, not from the
                    ' deposit record.
                    OverdueGL = rsMain.Rows(ctr)("OverdueGLAccount")
                    OverDueGLInt = rsMain.Rows(ctr)("OverdueIntGLAccount")
                    InterestPayableAccount = rsMain.Rows(ctr)("InterestPayableAccount")
                    GLAccountNumber = rsMain.Rows(ctr)("GLAccountNumber")
                    SchemeNat = rsMain.Rows(ctr)("SchemeNature")

                    With objDeposit
                        ' NetPayable is the total to move; zero or negative means there is nothing
                        ' to transfer.
                        AccruedIntAmount = .NetPayable
                        If AccruedIntAmount <= 0 Then
                            GoTo NextRecord
                        End If

                        'NEED TO CHECK THE FROM DATE AND TO DATE FOR THE INTEREST 
                        'PAYMENT AND THEN TILL APPLY DATE THE INT. PAID INSTALL. SHOULD 
                        'BE PAID BEFORE TRANSFER  TO OVERDUE IN SYSTEM 5 (RECURRING)
                        If SchemeNat = "R" AndAlso GetBankNature() <> 11 Then
                            ' Recurring schemes must have paid every instalment due before
                            ' transfer, except when GetBankNature returns 11.
                            If .PaidInstallment < .DueInstallament Then GoTo NextRecord
                        End If

                        ' Splits NetPayable into principal and interest. For example DepositAmount
                        ' 10000, PartWithdrawal 2000 and NetPayable 9000 give 8000 principal and
                        ' 1000 interest; a NetPayable of 7000 would give -1000 interest, floored
                        ' to 0.
                        AccountDebit = .DepositAmount - .PartWithdrawal 'Principal to be moved to GL.
                        AccruedInterestDebit = AccruedIntAmount - AccountDebit ' Left Over Amount To Transwer
                        If AccruedInterestDebit < 0 Then
                            AccruedInterestDebit = 0
                        End If

                        TransferBatchNumber = 0
                        TrnType = 3
                        AcNo = .Acno
                        DepositNumber = .DepositNumber
                        BranchCode = .BranchCode

                        ' Debits the principal from the deposit account with voucher type 81; the
                        ' interest entry below reuses this CreditDebit value.
                        CreditDebit = 6
                        Amount = AccountDebit
                        Particulars = "Amt trfr to " & OverdueGL
                        LedgerNumber = rsMain.Rows(ctr)("Ledger")
                        VoucherType = 81
                        TransferBatchNumber = 0
                        TDBatchNumber = 0
                        Call DailyTransaction()

                        'If There Is Amount To Transfer To Int Gl Account Then.
                        If AccruedInterestDebit <> 0 Then
                            ' The interest leaves the deposit under TrnType 26 only when a
                            ' separate interest-payable account exists; with none, or one equal to
                            ' the deposit GL, it stays TrnType 3.
                            Amount = AccruedInterestDebit
                            Particulars = "Int trfr to " & OverDueGLInt
                            TrnType = 26

                            If InterestPayableAccount = 0 Or InterestPayableAccount = GLAccountNumber Then
                                TrnType = 3
                            End If
                            VoucherType = 72
                            Call DailyTransaction(True)

                            'If Interest Payable Account Exists Then Transfer Interest To Int Payable.
                            'Transfer Party Would Request For Int trfd to Int payable account .
                            If TrnType = 26 Then
                                ' With TrnType 26 the same amount is also posted against the
                                ' interest-payable account, but only if that account exists.
                                AcNo = InterestPayableAccount
                                AccountExists = objDaily.Accounts.IsAccountExists(AcNo)
                                Particulars = "Int trfr to " & OverDueGLInt & " For Dep " & .Acno & "/" & .DepositNumber
                                TrnType = 3
                                VoucherType = 1
                                If AccountExists Then
                                    Call DailyTransaction()
                                End If
                            End If
                        End If
                        'Variable AccruedInterestDebit Is Zero If Account Above The GLs ,Which Wouldnt Transfer to Overdue Int Gl.
                        'Hence If Account Is GL Code The Amount Transferred To Overdue Gl.
                        If OverdueGL = OverDueGLInt Then
                            ' When principal and interest share one overdue GL, the whole
                            ' NetPayable is credited there as a single entry, for example 8000
                            ' plus 1000 as 9000.
                            OverDueGLInt = 0
                            AccountDebit = AccruedIntAmount
                            AccruedInterestDebit = 0
                        End If

                        If AccruedInterestDebit < 0 Then AccruedInterestDebit = 0
                        'DEPOSITACCOUNT UPDATION
                        AcNo = OverdueGL
                        DepositNumber = 0
                        CreditDebit = 3
                        TrnType = 3
                        Amount = AccountDebit
                        Particulars = "Amt trfr from " & .Acno & "/" & .DepositNumber
                        LedgerNumber = 0
                        VoucherType = 1
                        'done for GL related voucher sholu be Charged only wehn there is account exist wnameey
                        AccountExists = objDaily.Accounts.IsAccountExists(AcNo)
                        If AccountExists Then Call DailyTransaction()
                        'Over Due GL Int Updation
                        If AccruedInterestDebit <> 0 Then
                            ' Credits the interest part to the overdue interest GL; the
                            ' particulars name the interest-payable account when one was used as
                            ' the route.
                            AcNo = OverDueGLInt
                            Amount = AccruedInterestDebit
                            Particulars = "Int trfr from " & .Acno & "/" & .DepositNumber
                            If InterestPayableAccount <> 0 And InterestPayableAccount <> GLAccountNumber Then
                                Particulars = "Int trfr from " & InterestPayableAccount & " For Dep " & .Acno & "/" & .DepositNumber
                            End If
                            VoucherType = 1
                            AccountExists = objDaily.Accounts.IsAccountExists(AcNo)
                            If AccountExists Then Call DailyTransaction()
                        End If
                        .DoNotFillOtherProperties = True
                        ' Re-reads the deposit, then stamps overduedate with WorkingDate and saves
                        ' the record.
                        AccountExists = .GetRecord(AccountNumber, DPNO, 0, Nothing, 0, 0)
                        .overduedate = WorkingDate
                        .InsertUpdateRecord(DataUpdateEnum.Update)
                    End With
                End If
NextRecord:
            Next
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, CurrentLoc, gModuleName)
        Finally
            rsMain = Nothing
        End Try
    End Sub

#End Region

End Class
