' Holds the bNpaCal day-end NPA routines. They find an account's NPA provision account and move
' accounts to their customer's projected NPA code. They also post paired or four-leg vouchers
' through bDailyTransactions and compute an overdue ratio. Each voucher routine fills one
' bDailyTransactions object and posts a leg with InsertUpdateRecord. It then changes only the
' account, side and type on that same object for the next leg, so every field not reset carries
' over. Account type, branch and currency come from gAccountType, gBranchCode and gAcCurrency, and
' GL account numbers come from the account-type record. Every method wraps any exception through
' LANVOVEXError with a routine name and g_modName and rethrows it, so errors reach the caller
' rather than a return value.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bNpaCal
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns the account number that GetNPAInterestCrAc gives for the NPA provision account type
    ''' configured for pAcno's account type, pNPACode and currency. Returns 0 when no such provision
    ''' type exists.
    ''' </summary>
    Private Function GetNPAAccount(ByVal pAcno As Double, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, ByVal pNPACode As Integer, _
                                    ByVal pOpr As Long, _
                                    ByVal pNode As Long, _
                                    ByRef poutMsg As String, _
                                    ByRef pOutErrStr As String, _
                                    ByVal pCurrencyCode As String) As Double
        Dim clsAcType As bAccountType
        Dim intAcType As Integer
        Dim clsNPA As dNpaCal
        Dim NPAProvisionActype As Integer

        Try

            ' The account type is derived from the account number. The branch passed to
            ' GetNPAInterestCrAc below is also taken from pAcno.
            intAcType = Me.gAccountType(pAcno)

            clsAcType = New bAccountType
            ' When the account type record is not found, no Return runs, so the Double result
            ' falls back to its default of 0. That is the same value as the unconfigured case.
            If clsAcType.GetRecord(intAcType, pCurrencyCode) = True Then
                clsNPA = New dNpaCal
                NPAProvisionActype = clsNPA.GetNPAProvisionAcType(intAcType, pNPACode, pCurrencyCode)
                ' A zero or negative provision type means none is set for this account type, NPA
                ' code and currency.
                If NPAProvisionActype > 0 Then
                    ' Customer number 0, an empty name and an empty message are passed, so only
                    ' the branch, provision type, party account and currency vary per call.
                    Return Me.GetNPAInterestCrAc(gBranchCode(pAcno), NPAProvisionActype, pAcno, 0, "", pOpr, pNode, pWorkingDate, True, "", pCurrencyCode)
                Else
                    Return 0
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPAAccount", g_modName)
        Finally
            clsAcType = Nothing
            clsNPA = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Brings each account's projected NPA code in line with its customer's projected code, using
    ''' NPA reason 6 to decide whether advances, loans or both take part. Returns False only when
    ''' reason 6 applies to neither. Every other path returns True, including reason 6 not found and
    ''' no rows to process.
    ''' </summary>
    Private Function CustomerOthAcNPAMarkingForProjected(ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pIndicator As Integer) As Boolean
        Dim blnFullNPA As Boolean
        Dim blnLoanNPA As Boolean
        Dim drNPALoanLatest As DataRow
        Dim dtNPALoanLatest As DataTable
        Dim lngCategoryNo As Long
        Dim i As Integer
        Dim intNPAProjectedCode As Integer
        Dim intCUSTNPAProjectedCode As Integer
        Dim clsAccountMaster As dAccountMaster
        Dim clsNPAAcMaster As diNPAAcMaster
        Dim clsNPACal As dNpaCal
        Dim clsNPAParameter As biNPAParameter
        Dim clsNPAAccount As biNPAAcMaster
        Dim dtNPAProjectionData As DataTable
        Dim clsNPAReason As biNPAReason
        Try

            lngCategoryNo = 0

            clsNPAReason = New biNPAReason
            clsNPACal = New dNpaCal
            ' Reason 6's AdvApply and LoanApply flags become the full and loan switches passed to
            ' the dNpaCal calls below. Any value other than 1 leaves a switch False.
            If clsNPAReason.GetRecord(6) Then
                If clsNPAReason.AdvApply = 1 Then
                    blnFullNPA = True
                End If
                If clsNPAReason.LoanApply = 1 Then
                    blnLoanNPA = True
                End If
                'Calling Projection without 0 for Latest Customers NPA 
                'call to update projected code based on maxcustnpacode 
                If (blnFullNPA = False And blnLoanNPA = False) Then
                    Return False
                End If

                ' These two dNpaCal updates run in this order before the fetch, so the rows
                ' fetched next reflect both.
                Call clsNPACal.UpdateMaxCustNPACode(pWorkingDate, blnFullNPA, blnLoanNPA, True)

                Call clsNPACal.UpdateNPACodeWithNew(pWorkingDate, 1, blnFullNPA, blnLoanNPA, False)

                'If we get normal NPA where detailed NPA marked yesteady then we get them for further processing 
                'and update projected code in NPA cal and NPA Ac Master

                dtNPAProjectionData = clsNPACal.GetCustAcForNPAProvsion(pWorkingDate, 1, True)
                ' With no projection rows, no NPA account master or account master record is
                ' touched.
                If dtNPAProjectionData.Rows.Count = 0 Then
                    Return True
                End If

                clsNPAParameter = New biNPAParameter
                clsNPAAccount = New biNPAAcMaster
                For i = 0 To dtNPAProjectionData.Rows.Count - 1
                    ' A DBNull code counts as 0. For example, an account with no projected code
                    ' whose customer code is 3 differs and is processed.
                    intCUSTNPAProjectedCode = IIf(IsDBNull(dtNPAProjectionData.Rows(i)("custnpaProectedcode")), 0, dtNPAProjectionData.Rows(i)("custnpaProectedcode"))
                    intNPAProjectedCode = IIf(IsDBNull(dtNPAProjectionData.Rows(i)("npaprojectedcode")), 0, dtNPAProjectionData.Rows(i)("npaprojectedcode"))
                    'now insert  New acno and NPAcode in NPAACMaster 
                    If intNPAProjectedCode <> intCUSTNPAProjectedCode Then
                        ' Only non-negative account codes are re-marked. A negative code stays as
                        ' it is even when it differs from the customer's.
                        If intNPAProjectedCode >= 0 Then
                            'for the A/c which has been already Marked  but Staurs 1 need to Update to 9
                            clsNPAAcMaster = New diNPAAcMaster
                            ' The account's current projection entry, if any, stays in the same
                            ' table with Status 9, and a fresh Status 1 row is appended. One
                            ' InsertUpdateRecordForProjection call then writes both the closed and
                            ' the new entry.
                            dtNPALoanLatest = clsNPAAcMaster.GetCurrentNPAAcDetailsForProjection(dtNPAProjectionData.Rows(i).Item("AcNo"))
                            If dtNPALoanLatest.Rows.Count > 0 Then
                                dtNPALoanLatest.Rows(0)("Status") = 9
                            End If

                            drNPALoanLatest = dtNPALoanLatest.NewRow
                            dtNPALoanLatest.Rows.Add(drNPALoanLatest)

                            drNPALoanLatest("Acno") = dtNPAProjectionData.Rows(i).Item("AcNo")
                            ' The branch is the first four characters of the account number read
                            ' as a number. For example, account 10020000123 gives 1002.
                            drNPALoanLatest("BranchCode") = Val(Mid(dtNPAProjectionData.Rows(i).Item("AcNo"), 1, 4))
                            drNPALoanLatest("DateofCal") = pWorkingDate
                            drNPALoanLatest("EffDate") = pWorkingDate
                            drNPALoanLatest("NPACode") = intCUSTNPAProjectedCode
                            ' blnStockRenDate is not taken from the row; its value at the time of
                            ' the call is used for every account in the loop.
                            drNPALoanLatest("NpaReasion6") = IIf(blnStockRenDate = True, 1, 0)
                            drNPALoanLatest("Operator") = pOpr
                            drNPALoanLatest("Status") = 1
                            drNPALoanLatest("IsReversed") = 0
                            clsNPAAcMaster.InsertUpdateRecordForProjection(dtNPALoanLatest)
                            clsAccountMaster = New dAccountMaster
                            ' The account master gets the customer's code, the same value written
                            ' as NPACode in the new entry, so both stores agree for this account.
                            clsAccountMaster.MarkAccountNPAProjected(dtNPAProjectionData.Rows(i).Item("AcNo"), intCUSTNPAProjectedCode)
                            clsAccountMaster = Nothing
                        End If
                    End If
                Next i
            Else
                Return True
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustomerOthAcNPAMarking", g_modName)
        Finally
            dtNPAProjectionData = Nothing
            clsAccountMaster = Nothing
            clsNPAParameter = Nothing
            clsNPAReason = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverses an account's accrued Int7 amount. It credits the account type's interest received
    ''' account and debits its interest receivable GL account for the full amount, then clears Int7.
    ''' Returns True whenever no exception occurs, including when nothing was posted.
    ''' </summary>
    Private Function ReversInt7Voucher(ByVal pAcno As Double, _
                                            ByVal pBranchCode As Long, _
                                            ByVal pWorkingDate As Date, _
                                            ByVal pNPACode As Integer, _
                                            ByVal pOpr As Long, _
                                            ByVal pNode As Long, _
                                            ByRef poutMsg As String, _
                                            ByRef pOutErrStr As String, _
                                            ByVal pCurrencyCode As String) As Boolean

        Dim clsDailyTransactions As bDailyTransactions
        Dim clsAccountMaster As dAccountMaster
        Dim clsAcType As bAccountType
        Dim decInt7 As Decimal
        Dim intAcType As Integer

        Try
            clsAccountMaster = New dAccountMaster
            decInt7 = clsAccountMaster.GetInt7Amount(pAcno)

            ' A zero or negative Int7 means there is nothing to reverse, and no account type
            ' lookup is made.
            If decInt7 > 0 Then
                intAcType = Me.gAccountType(pAcno)
                clsAcType = New bAccountType
                ' Whether posting goes ahead rests on the two GL numbers read from the record,
                ' tested next.
                clsAcType.GetRecord(intAcType, pCurrencyCode)

                If clsAcType.InterestReceivableGLAcno > 0 And clsAcType.InterestReceivedAccount > 0 And decInt7 > 0 Then
                    clsDailyTransactions = New bDailyTransactions
                    With clsDailyTransactions
                        .AcNo = clsAcType.InterestReceivedAccount
                        ' Both legs carry the party account's branch, because BranchCode is set
                        ' once and kept for the debit leg.
                        .BranchCode = gBranchCode(pAcno)
                        .TrnDate = pWorkingDate
                        .CrDr = TransactionNatureEnum.Credit
                        .TrnType = TransactionTypeEnum.CLEARING
                        ' For example, an Int7 of 250.00 gives a 250.00 credit to interest
                        ' received and a 250.00 debit to interest receivable.
                        .Amount = decInt7
                        .AcType = Me.gAccountType(.AcNo)
                        .Particulars = "NPA code -" & pNPACode & " inerest accrual Reverse Voucher For" & pAcno
                        .VoucherType = VoucherTypesEnum.Normal
                        .VoucherTakenFrom = ModuleTypesEnum.PopGenerated
                        .OperatorID = pOpr
                        .EntryNode = pNode
                        .Supervisor = pOpr
                        .AuthorisationNode = pNode
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .CurrencyAmount = .Amount
                        .SystemGenerated = 1
                        ' The debit is posted only if the credit returned True. It changes only
                        ' the account, side and type, so the date, amount, particulars, operator
                        ' and nodes carry over from the credit leg.
                        If .InsertUpdateRecord(DataUpdateEnum.Customize) Then
                            .AcNo = clsAcType.InterestReceivableGLAcno
                            .CrDr = TransactionNatureEnum.Debit
                            .AcType = Me.gAccountType(.AcNo)
                            .TrnProcessType = TransProcessEnum.DayEndProcess
                            If .InsertUpdateRecord(DataUpdateEnum.Customize) Then
                                Call clsAccountMaster.SetInt7ToNull(pAcno)
                            End If
                        End If
                    End With
                    ' Int7 is cleared only when both GL accounts are set and both legs post.
                    ' Otherwise the account keeps its accrued amount for a later run.
                End If
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReversInt7Voucher", g_modName)
        Finally
            ' Dispose runs only on objects that exist; the type lookup and transaction object are
            ' never created when Int7 is not positive.
            If Not clsAcType Is Nothing Then
                clsAcType.Dispose()
                clsAcType = Nothing
            End If
            If Not clsDailyTransactions Is Nothing Then
                clsDailyTransactions.Dispose()
                clsDailyTransactions = Nothing
            End If
            clsAccountMaster = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Posts claim vouchers for guaranteed NPA rows from GetDetailsToGenClaimVouchers and adds each
    ''' posted amount to that account's loan guarantee claim. Returns True unless an exception is
    ''' thrown.
    ''' </summary>
    Private Function GenerateClaimVouchers(ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pNode As Long, ByVal pIndicator As Integer) As Boolean

        Dim clsNPACal As dNpaCal
        Dim clsAcType As bAccountType
        Dim clsDaily As bDailyTransactions
        Dim clsLoanGuarantee As bLoanGuarantee
        Dim dblAcNo As Double
        Dim dblBkAcno As Double
        Dim intAcType As Integer
        Dim lngCustNo As Long
        Dim strOutMsg As String
        Dim strName As String
        Dim dblGuaranteeAmount As Double
        Dim dblGLAcNo As Double
        Dim decNpaPrincipalProvisionCr As Double
        Dim decNpaPrincipalProvisionDr As Double
        Dim decReversedAmt As Double
        Dim dtClaimData As DataTable
        Dim AutoReverseOn As Long
        Dim IsvoucherReversed As Integer
        Dim NpaNature As Integer
        Dim strCurrencyCode As String
        Dim i As Integer

        Try

            clsNPACal = New dNpaCal

            dtClaimData = clsNPACal.GetDetailsToGenClaimVouchers(pWorkingDate, 1)
            ' With no rows, the loan guarantee object is never created.
            If dtClaimData.Rows.Count = 0 Then Return True
            clsLoanGuarantee = New bLoanGuarantee

            For i = 0 To dtClaimData.Rows.Count - 1
                strOutMsg = ""
                ' Joining the value with an empty string before Val turns DBNull into 0, so rows
                ' with no pending guarantee are skipped.
                If Val(dtClaimData.Rows(i)("PendingGuarantee") & "") <= 0 Then Continue For
                ' The claim is the smaller of pending guarantee and provision. Pending 5000
                ' against provision 3000 gives 3000, and pending 2000 against 3000 gives 2000. A
                ' tie uses the provision, which is the same figure.
                If Val(dtClaimData.Rows(i)("PendingGuarantee") & "") >= Val(dtClaimData.Rows(i)("Provision") & "") Then
                    dblGuaranteeAmount = IIf(IsDBNull(dtClaimData.Rows(i)("Provision")), 0, dtClaimData.Rows(i)("Provision"))
                Else
                    dblGuaranteeAmount = Val(dtClaimData.Rows(i)("PendingGuarantee") & "")
                End If

                AutoReverseOn = IIf(IsDBNull(dtClaimData.Rows(i)("Auto")), 0, dtClaimData.Rows(i)("Auto"))
                IsvoucherReversed = IIf(IsDBNull(dtClaimData.Rows(i)("IsReversed")), 0, dtClaimData.Rows(i)("IsReversed"))
                NpaNature = IIf(IsDBNull(dtClaimData.Rows(i)("NpaNature")), 0, dtClaimData.Rows(i)("NpaNature"))
                dblAcNo = dtClaimData.Rows(i)("Acno")
                strCurrencyCode = Me.gAcCurrency(dblAcNo)
                lngCustNo = IIf(IsDBNull(dtClaimData.Rows(i)("CustNo")), 0, dtClaimData.Rows(i)("CustNo"))
                strName = IIf(IsDBNull(dtClaimData.Rows(i)("AcName")), "", dtClaimData.Rows(i)("AcName"))
                ' The bank-side account comes from GetNPAInterestCrAc with provision type 0 and
                ' the row's customer number, name and currency. A result of 0 stops posting below.
                dblBkAcno = GetNPAInterestCrAc(gBranchCode(dblAcNo), 0, dblAcNo, lngCustNo, strName, pOpr, pNode, pWorkingDate, True, strOutMsg, strCurrencyCode)

                dblGLAcNo = IIf(IsDBNull(dtClaimData.Rows(i)("GLAccountNo")), 0, dtClaimData.Rows(i)("GLAccountNo"))
                decNpaPrincipalProvisionCr = IIf(IsDBNull(dtClaimData.Rows(i)("NpaPrincipalProvisionCr")), 0, dtClaimData.Rows(i)("NpaPrincipalProvisionCr"))
                decNpaPrincipalProvisionDr = IIf(IsDBNull(dtClaimData.Rows(i)("NpaPrincipalProvisionDr")), 0, dtClaimData.Rows(i)("NpaPrincipalProvisionDr"))
                If IsvoucherReversed = 1 Then
                    dblGuaranteeAmount = dblGuaranteeAmount - decReversedAmt
                End If

                ' Posting needs NpaNature 1, both accounts positive and a positive amount. Any
                ' other row is passed over with no message.
                If NpaNature = 1 And dblBkAcno > 0 And dblGLAcNo > 0 And dblGuaranteeAmount > 0 Then
                    clsDaily = New bDailyTransactions

                    With clsDaily
                        .AcNo = dblBkAcno
                        .BranchCode = gBranchCode(dblAcNo)
                        .TrnDate = pWorkingDate
                        .CrDr = TransactionNatureEnum.Debit
                        ' Normally the bank-side account is debited and the row's GL account
                        ' credited.
                        If IsvoucherReversed = 1 Then
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                        .TrnType = TransactionTypeEnum.CLEARING
                        .Amount = dblGuaranteeAmount
                        .AcType = Me.gAccountType(.AcNo)
                        .VoucherType = VoucherTypesEnum.Normal
                        .VoucherTakenFrom = ModuleTypesEnum.PopGenerated
                        ' The reversal text follows any nonzero IsReversed, while the sides change
                        ' only when IsReversed is exactly 1.
                        If IsvoucherReversed <> 0 Then
                            .Particulars = "NPA Interest Provision Reversal Against A/c# " & dblAcNo
                        Else
                            .Particulars = "NPA Interest Provision Against A/c# " & dblAcNo
                        End If
                        .OperatorID = pOpr
                        .EntryNode = pNode
                        .Supervisor = pOpr
                        .AuthorisationNode = pNode
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .CurrencyAmount = .Amount
                        .SystemGenerated = 1

                        ' Each step runs only after the previous one returned True, so a failed
                        ' first leg leaves no second leg and no claim change.
                        If .InsertUpdateRecord(DataUpdateEnum.Customize) Then
                            .AcNo = dblGLAcNo
                            .CrDr = TransactionNatureEnum.Credit
                            ' When IsReversed is 1, the sides of both legs are swapped.
                            If IsvoucherReversed = 1 Then
                                .CrDr = TransactionNatureEnum.Debit
                            End If
                            .AcType = Me.gAccountType(.AcNo)
                            .TrnProcessType = TransProcessEnum.DayEndProcess
                            If .InsertUpdateRecord(DataUpdateEnum.Customize) = True Then
                                'Direction to increase the Guaranteed Amount to honour the Outstanding Balance (Provision) amount for NPA Accounts
                                If clsLoanGuarantee.GetRecord(dblAcNo) = True Then
                                    clsLoanGuarantee.ClaimAmount = clsLoanGuarantee.ClaimAmount + .Amount
                                    clsLoanGuarantee.ClaimDate = pWorkingDate
                                    clsLoanGuarantee.InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            End If
                        End If
                    End With
                    ' A new transaction object is made for each posted row and disposed right
                    ' after, so no leg fields pass from one account to the next.
                    clsDaily.Dispose()
                    clsDaily = Nothing
                End If
            Next
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateClaimVouchers", g_modName)
        Finally
            dtClaimData = Nothing
            clsNPACal = Nothing
            clsAcType = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Posts four CLEARING legs of pInterestAmount against the GL accounts of the party account's
    ''' type. Interest received and interest receivable are credited, while interest payable and the
    ''' party account are debited, and all four sides flip when blnReverse is True. Returns False
    ''' with a message only when the account type has no record, and otherwise True, even when no
    ''' leg is posted.
    ''' </summary>
    Public Function GenerateInterestReverseVouchers(ByVal pAcno As Double, _
                                      ByVal pInterestAmount As Double, _
                                      ByVal pWorkingDate As Date, _
                                      ByVal pOpr As Long, _
                                      ByVal pEntryNode As Long, _
                                      ByRef pOutErrStr As String, _
                                      ByVal pCurrencyCode As String, _
                                      Optional blnReverse As Boolean = False) As Boolean
        Dim clsAccountTypeData As dAccountType
        Dim clsDailyTransactions As bDailyTransactions
        Dim dtAcType As DataTable
        Dim intAcType As Integer
        Dim dblIntPayAcNo As Double
        Dim dblIntReceivableAcno As Double
        Dim dblIntReceivedAcno As Double
        Try

            clsAccountTypeData = New dAccountType
            intAcType = Me.gAccountType(pAcno)

            dtAcType = clsAccountTypeData.GetRecord(intAcType, pCurrencyCode)
            If dtAcType.Rows.Count = 0 Then
                pOutErrStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1080") & "|"
                GenerateInterestReverseVouchers = False
                ' The GoTo skips all posting, and the Finally block still runs.
                GoTo ExitFunction
            End If

            dblIntReceivedAcno = IIf(IsDBNull(dtAcType.Rows(0)("InterestReceivedAccount")), 0, dtAcType.Rows(0)("InterestReceivedAccount"))
            dblIntReceivableAcno = IIf(IsDBNull(dtAcType.Rows(0)("InterestReceivableGLAcno")), 0, dtAcType.Rows(0)("InterestReceivableGLAcno"))
            dblIntPayAcNo = IIf(IsDBNull(dtAcType.Rows(0)("InterestPayableAccount")), 0, dtAcType.Rows(0)("InterestPayableAccount"))

            clsDailyTransactions = New bDailyTransactions
            With clsDailyTransactions
                ' All three GL accounts must be positive or nothing is posted, so the three inner
                ' checks always hold once inside.
                If dblIntReceivedAcno > 0 And dblIntReceivableAcno > 0 And dblIntPayAcNo > 0 Then
                    If dblIntReceivedAcno > 0 Then
                        .AcNo = dblIntReceivedAcno
                        .BranchCode = gBranchCode(pAcno)
                        .AcType = Me.gAccountType(dblIntReceivedAcno)
                        If blnReverse = True Then
                            .CrDr = TransactionNatureEnum.Debit
                        Else
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                        .TrnDate = pWorkingDate
                        .TrnType = TransactionTypeEnum.CLEARING
                        .VoucherType = VoucherTypesEnum.Normal
                        .VoucherTakenFrom = ModuleTypesEnum.PopGenerated
                        .Particulars = "Interest Received Reversed Against Party A/c# " & pAcno
                        ' For example, 100 with blnReverse False gives credits of 100 to received
                        ' and receivable and debits of 100 to payable and the party account, 200
                        ' on each side. With blnReverse True every side flips.
                        .Amount = pInterestAmount
                        .OperatorID = pOpr
                        .Supervisor = pOpr
                        .EntryNode = pEntryNode
                        .AuthorisationNode = pEntryNode
                        ' The date, voucher type, operator, nodes, Authorised 1, rate 1, batch 0
                        ' and CurrencyAmount are set only on this first leg. They carry over
                        ' unchanged to the three later legs on the same object, as does the
                        ' party's branch.
                        .Authorised = 1
                        .CurrencyAmount = .Amount
                        .CurrencyRate = 1
                        .TDBatchNumber = 0
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        ' The result of each insert is not read, so every later leg is attempted
                        ' whatever an earlier one returned.
                        .InsertUpdateRecord(DataUpdateEnum.Customize)
                    End If

                    If dblIntReceivableAcno > 0 Then
                        .AcNo = dblIntReceivableAcno
                        .AcType = Me.gAccountType(dblIntReceivableAcno)
                        If blnReverse = True Then
                            .CrDr = TransactionNatureEnum.Debit
                        Else
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                        .TrnType = TransactionTypeEnum.CLEARING
                        .Amount = pInterestAmount
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .Particulars = "Receivable Interest Credit Against Party A/c# " & pAcno
                        .InsertUpdateRecord(DataUpdateEnum.Customize)
                    End If

                    If dblIntPayAcNo > 0 Then
                        .AcNo = dblIntPayAcNo
                        .AcType = Me.gAccountType(dblIntPayAcNo)
                        If blnReverse = True Then
                            .CrDr = TransactionNatureEnum.Credit
                        Else
                            .CrDr = TransactionNatureEnum.Debit
                        End If
                        .TrnType = TransactionTypeEnum.CLEARING
                        .Amount = pInterestAmount
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .Particulars = "Receivable Interest Debit Against Party A/c# " & pAcno
                        .InsertUpdateRecord(DataUpdateEnum.Customize)
                        ' The party account leg reuses the payable leg's amount and its
                        ' particulars text.
                        .AcNo = pAcno
                        .AcType = Me.gAccountType(pAcno)
                        If blnReverse = True Then
                            .CrDr = TransactionNatureEnum.Credit
                        Else
                            .CrDr = TransactionNatureEnum.Debit
                        End If
                        .TrnType = TransactionTypeEnum.CLEARING
                        .Amount = pInterestAmount
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .Particulars = "Receivable Interest Debit Against Party A/c# " & pAcno
                        .InsertUpdateRecord(DataUpdateEnum.Customize)
                    End If
                End If
            End With
            Return True
ExitFunction:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateInterestReverseVouchers", g_modName)
        Finally
            clsAccountTypeData = Nothing
            dtAcType = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Divides the overdue amount by the installment amount, either directly or after spreading the
    ''' installment over intInstallmentFreq units. Returns 0 for a non-positive overdue or
    ''' installment amount, or for a zero frequency when blnMonth is False.
    ''' </summary>
    Private Function getOverdueDays(ByVal decOverdueAmount As Decimal, ByVal intInstallmentFreq As Byte, ByVal decInstallmentAmount As Decimal, Optional ByVal blnMonth As Boolean = False) As Decimal
        Dim decInstallmentFactored As Decimal

        Try
            If decOverdueAmount <= 0 OrElse decInstallmentAmount <= 0 Then Return 0

            If blnMonth = True Then
                ' With blnMonth the result is the number of installments overdue; for example,
                ' 3000 overdue on a 1000 installment gives 3, and the frequency is ignored.
                Return decOverdueAmount / decInstallmentAmount
            End If

            ' With a zero frequency the factored installment stays 0, and the result is 0 rather
            ' than a division error.
            If intInstallmentFreq > 0 Then
                decInstallmentFactored = decInstallmentAmount / intInstallmentFreq
            End If

            If decInstallmentFactored > 0 Then
                ' For example, 3000 overdue, a 1000 installment and frequency 30 give about 33.33
                ' per unit and a result of about 90.
                Return decOverdueAmount / decInstallmentFactored
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getOverdueDays", g_modName)
        End Try
    End Function

End Class
