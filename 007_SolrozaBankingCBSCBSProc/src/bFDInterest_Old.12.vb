' Posts term-deposit interest or tax for a party account into daily transactions and, for
' non-cumulative interest, spreads the net amount across linked accounts by percentage. The main
' function builds one bDailyTransactions object and reuses it for every posting, changing only the
' fields each posting needs, so a value left by one posting carries into the next unless it is set
' again. It relies on class state: objDeposit and objAcType must describe the deposit before the
' call, and the daily scroll and batch numbers are filled by the first posting and shared by later
' ones. GetConstBankCode supplies the bank code for demand-draft postings.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFDInterest_Old : Inherits BusinessCommon

    ''' <summary>
    ''' Returns False without posting when PartyEffect is off or pCurAmt is zero. Otherwise the
    ''' result starts as True and turns False only if the party posting or the day-begin
    ''' interest-payable posting fails to insert; later inserts ignore their result. pIsTDSEntry
    ''' picks the mode: 1 posts a tax-payable credit, 0 posts interest and may distribute it, and -1
    ''' leaves TrnType as the new object has it.
    ''' </summary>
    Private Function PostForCummPartyApplyForCloseAc(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pIsTDSEntry As Short, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, Optional ByVal pCurAmtOverInt As Decimal = 0, Optional ByVal pCurTaxAmt As Decimal = 0, Optional ByVal pIsPayThroughECS As Boolean = False, Optional ByVal bECSClientRefno As Integer = 0, Optional ByVal pCloseAcNo As Double = 0, Optional ByVal pCloseDepNo As Integer = 0) As Boolean
        Dim objTxns As New bDailyTransactions()
        Dim vBankParticulars As String = ""
        Try
            If Not PartyEffect Then Exit Function
            objTxns = New bDailyTransactions()
            ' All three GL numbers come from the account type. When the interest-payable GL equals
            ' the deposit GL, no separate payable posting is made anywhere below, and the party
            ' account stands in for it.
            Dim vIntPaidGL, vIntPayableGL, vIntTDPayGL, lDepositGL As Double
            Dim vDistAmt, vDistAmt1 As Decimal
            vIntTDPayGL = objAcType.TDSPayableGLAccount
            vIntPaidGL = objAcType.InterestPaidAccount
            vIntPayableGL = objAcType.InterestPayableAccount
            lDepositGL = objAcType.GLAccountNumber
            ' Exiting here happens before the result is set to True, so a zero amount returns
            ' False.
            If pCurAmt = 0 Then
                Exit Function
            End If
            PostForCummPartyApplyForCloseAc = True
            With objTxns
                '    ** Setting the Properties in DB object to Post int
                .CrDr = TransactionNatureEnum.Debit
                .DepositNumber = objDeposit.DepositNumber
                ' TrnType is 26 when a separate interest-payable GL exists and 21 when it is the
                ' deposit GL itself.
                If pIsTDSEntry <> -1 Then
                    If vIntPayableGL <> lDepositGL Then
                        .TrnType = 26
                    Else
                        .TrnType = 21
                    End If
                End If
                .AcNo = pAcNo
                .TrnDate = WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                ' A tax entry is a credit to the party. An interest entry is a debit, flipped to a
                ' credit of the absolute amount when pCurAmt is negative, so -50 posts a credit of
                ' 50 labelled as a reversal.
                If pIsTDSEntry = 1 Then
                    .Particulars = " Tax Payable - by party For A/c " & pCloseAcNo & "\" & pCloseDepNo & " from " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                    .CrDr = TransactionNatureEnum.Credit
                Else
                    .Particulars = " Interest Receive  Int.Rate = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & vIntPaidGL
                    If pCurAmt < 0 Then
                        .CrDr = TransactionNatureEnum.Credit
                        .Amount = System.Math.Abs(pCurAmt)
                        .Particulars = "Reversal of Excess Interest = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & vIntPaidGL
                    End If
                End If
                .SystemGenerated = 1
                .DenominationFlag = 1
                .Authorised = 1
                .TrnProcessType = TransProcessEnum.DayBegin
                .ScrollID = vlngDailyScrollId

                ' The first successful insert seeds the shared scroll and batch numbers, so every
                ' later posting in the run lands on the same scroll. The party account's name is
                ' kept as the fallback favouring name for remittances below.
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    vBankParticulars = .Accounts.Name
                    If vlngDailyScrollId = 0 Then
                        vlngDailyScrollId = .ScrollID
                    End If
                    If vlngTDBatchNumber = 0 Then
                        vlngTDBatchNumber = .TDBatchNumber
                    End If

                    If Not (pIsTDSEntry = 1) Then
                        ' Only a day-begin run posts the interest-payable entry. It reuses the
                        ' amount, direction and particulars of the party posting, changing only
                        ' account, type and deposit number, and its failure makes the result
                        ' False.
                        If vblnIsCalledFromDayBegin Then
                            If Not (vIntPayableGL = lDepositGL) Then
                                ' ** Posting the Interest Receivable Entry if provision is live
                                .TrnType = 21
                                .AcNo = vIntPayableGL
                                .ScrollID = vlngDailyScrollId
                                .DepositNumber = 0
                                .TrnProcessType = TransProcessEnum.DayBegin
                            End If
                            If Not (vIntPayableGL = lDepositGL) Then
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                Else
                                    PostForCummPartyApplyForCloseAc = False
                                End If
                            End If
                        End If
                    End If
                Else
                    PostForCummPartyApplyForCloseAc = False
                End If

                ' For a tax entry, a credit of the same amount goes to the interest-payable GL
                ' with TrnType 3; its insert result is not checked.
                If PostForCummPartyApplyForCloseAc AndAlso pIsTDSEntry = 1 Then
                    If Not (vIntPayableGL = lDepositGL) Then
                        .CrDr = TransactionNatureEnum.Credit
                        .DepositNumber = 0
                        .Particulars = " Tax Payable - by party For A/c " & pCloseAcNo & "\" & pCloseDepNo & " from " & objDeposit.Acno & " / " & objDeposit.DepositNumber
                        .TrnType = 3
                        .AcNo = vIntPayableGL
                        .ScrollID = vlngDailyScrollId
                        .TrnProcessType = TransProcessEnum.DayBegin
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        End If
                    End If
                End If

                If pCurAmt < 0 Then
                    'Since we are not posting in party a/c because interest not to be distributed on negative(Reversal) interest
                    'We will exit the Fun
                    Exit Function
                End If

                ' Tax entries and a pIsTDSEntry of -1 stop here, so distribution runs only for a
                ' non-negative amount with pIsTDSEntry 0.
                If pIsTDSEntry <> 0 Then Exit Function

                If pIsForNonCum = True Then
                    ' Tax is netted off only when it is non-zero and smaller than the interest:
                    ' 1000 with tax 100 distributes 900, while tax of 1200 leaves 1000.
                    If pCurTaxAmt <> 0 And pCurTaxAmt < pCurAmt Then pCurAmt = pCurAmt - pCurTaxAmt
                    'Distribute The Interest

                    Dim strMultAcNo As String
                    Dim vDiscription As Object
                    Dim vIndex As Object
                    Dim vMulAcNo() As Double
                    Dim vMulIRate() As Single
                    Dim vMulParticulars() As String
                    Dim vMulName() As String
                    Dim vaCType As Object

                    ' Linked accounts come back as records joined by '|', each with fields joined
                    ' by '^'. Field 0 is the account, 1 the percentage, 5 a name and 9 the
                    ' favouring text, so every record needs at least ten fields.
                    strMultAcNo = fGetMultipleIntAplAc((pAcNo))

                    If strMultAcNo = "" Then Exit Function
                    ' vnTotDistAmt holds the net amount before the recurring top-up is added. It
                    ' is overwritten with the total actually posted at the end.
                    vnTotDistAmt = pCurAmt
                    ' Appending '|' makes Split yield one trailing element that the UBound - 1
                    ' sizing drops: 'A^..' becomes 'A^..|', splits into two elements and gives
                    ' one-slot arrays.
                    strMultAcNo = strMultAcNo & "|"
                    vDiscription = Split(strMultAcNo, "|")
                    ReDim vMulAcNo(UBound(vDiscription) - 1)
                    ReDim vMulIRate(UBound(vDiscription) - 1)
                    ReDim vMulParticulars(UBound(vDiscription) - 1)
                    ReDim vMulName(UBound(vDiscription) - 1)
                    '    ** Getting the Multiple A/c's
                    For vIndex = 0 To UBound(vDiscription) - 1
                        vaCType = Split(vDiscription(vIndex), "^")
                        vMulAcNo(vIndex) = vaCType(0)
                        vMulIRate(vIndex) = vaCType(1)
                        vMulParticulars(vIndex) = vaCType(9)
                        vMulName(vIndex) = vaCType(5)
                    Next
                    vDiscription = ""

                    ' ** Adding interest for RD Account in Interest Applied Case
                    pCurAmt += pCurAmtOverInt
                    For vIndex = 0 To UBound(vMulAcNo)
                        ' Accounts that are not found, closed accounts and the deposit's own
                        ' account are skipped without posting, so their share is left
                        ' undistributed.
                        If .Accounts.GetRecord(vMulAcNo(vIndex), Nothing, 0, 0, True, True) AndAlso .Accounts.Status <> AccountStatusEnum.AccountClosed Then
                            If vMulAcNo(vIndex) = objDeposit.Acno Then
                                GoTo NextRecord
                            End If

                            ' The share is worked out in Decimal; 900 at 25 percent gives 225.
                            ' Percentages are not checked to total 100.
                            vDistAmt = pCurAmt * CDec(vMulIRate(vIndex)) / 100
                            ' Most fields are set again on each pass because the postings above
                            ' and the previous share changed account, amount and voucher type.
                            .CrDr = TransactionNatureEnum.Debit
                            .AcNo = vMulAcNo(vIndex)
                            .TrnType = 21
                            .TrnDate = WorkingDate
                            .Amount = vDistAmt
                            .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                            .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
                            .OperatorID = Operator_Renamed
                            .Supervisor = Operator_Renamed
                            .Authorised = 1
                            .BranchCode = pBrCode
                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & vMulIRate(vIndex) & " %  :" & ((objDeposit.ReceiptNumber))
                            ' When the BankShortName setting reads DEMOBANK in any letter case,
                            ' the narration is replaced by the scheme's alpha code, the numeric
                            ' value of the last six characters of the deposit account and the
                            ' deposit number.
                            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "DEMOBANK" Then
                                .Particulars = objAcType.AlphaCode & "-" & Val(Right(objDeposit.Acno, 6)) & "/" & objDeposit.DepositNumber & " Int."
                            End If
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .Authorised = 1
                            .TrnProcessType = TransProcessEnum.DayBegin
                            .ScrollID = vlngDailyScrollId
                            ' A loan-and-advance account whose GL is a liability gets a banker's
                            ' cheque. One whose GL is an asset gets a demand draft carrying the
                            ' constituent bank code of that account. The favouring name falls back
                            ' to the party account's name when field 9 is blank.
                            If .Accounts.BaseType = BaseTypeEnum.LoansAndAdvances AndAlso (.Accounts.GLPL.AccountNature = AccountNatureEnum.Liability Or .Accounts.GLPL.AccountNature = AccountNatureEnum.Asset) Then
                                If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                If .Accounts.GLPL.AccountNature = AccountNatureEnum.Liability Then
                                    .VoucherType = VoucherTypesEnum.BankersCheque
                                    .RemitDetails.SUBTRCODE = "BC"
                                Else
                                    .VoucherType = VoucherTypesEnum.DemandDraft
                                    .RemitDetails.SUBTRCODE = "DD"
                                    .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                End If
                                .RemitDetails.RemmiterName = vBankParticulars
                                If Trim(vMulParticulars(vIndex)) = "" Then
                                    .RemitDetails.Favouring = vBankParticulars
                                Else
                                    .RemitDetails.Favouring = Trim(vMulParticulars(vIndex))
                                End If
                                .RemitDetails.BCRemarks = objDeposit.Acno & "/" & objDeposit.DepositNumber
                                ' The due date is appended in dd-MM-yyyy form only when it parses
                                ' as a date.
                                If IsDate(objDeposit.ProvisionDueDate) Then
                                    .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                End If
                                .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                .RemitDetails.Commission = 0
                            End If
                            ' Deposit and recurring targets override the voucher type. A recurring
                            ' scheme of nature R is posted against deposit number 1.
                            If .Accounts.BaseType = BaseTypeEnum.Deposit Then
                                .VoucherType = VoucherTypesEnum.TDTransfer
                            End If
                            If .Accounts.BaseType = BaseTypeEnum.Recurring And .Accounts.SchemeNature = "R" Then
                                .VoucherType = VoucherTypesEnum.RDAQMTI
                                .DepositNumber = 1
                            End If

                            ' Only successful inserts add to the posted total and to the
                            ' 'account=percent / ' list used in the party narration below, so a
                            ' failed share is neither offset nor reported.
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vDistAmt1 = vDistAmt1 + vDistAmt
                                vDiscription = vDiscription & vMulAcNo(vIndex) & "=" & vMulIRate(vIndex) & " / "
                            End If
                        End If
NextRecord:
                    Next
                    ' The voucher type is reset because the last share may have left a cheque,
                    ' draft or transfer type.
                    .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                    ' The posted total is credited in one entry to the interest-payable GL, or to
                    ' the party account when that GL is the deposit GL. For example, shares of 225
                    ' and 675 give one credit of 900.
                    If vDistAmt1 > 0 Then
                        If vIntPayableGL <> lDepositGL Then
                            .AcNo = vIntPayableGL
                        Else
                            .AcNo = pAcNo
                        End If
                        .Amount = vDistAmt1
                        .CrDr = TransactionNatureEnum.Credit
                        .Particulars = objDeposit.Acno & "- Interest distributed on " & objDeposit.DepositAmount & " from Int.Paid A/c " & vIntPaidGL
                        .TrnProcessType = TransProcessEnum.DayBegin
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        End If

                        ' With a separate non-zero payable GL, the party account is also credited
                        ' the same total with TrnType 26, carrying the distribution list in its
                        ' narration; neither this insert nor the one above is checked.
                        If Not (vIntPayableGL = 0) And Not (vIntPayableGL = lDepositGL) Then
                            .AcNo = pAcNo
                            .DepositNumber = objDeposit.DepositNumber
                            .TrnDate = WorkingDate
                            .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
                            .OperatorID = Operator_Renamed
                            .Supervisor = Operator_Renamed
                            .BranchCode = pBrCode
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .Authorised = 1
                            .TrnProcessType = TransProcessEnum.DayBegin
                            .ScrollID = vlngDailyScrollId
                            .Amount = vDistAmt1
                            .CrDr = TransactionNatureEnum.Credit
                            .Particulars = vDiscription & "- Interest distributed into" & vDiscription
                            .TrnType = 26

                            .TrnProcessType = TransProcessEnum.DayBegin
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            End If
                        End If
                    End If
                End If
                ' vnTotDistAmt ends as the total actually posted, which is zero when pIsForNonCum
                ' is False.
                vnTotDistAmt = vDistAmt1
            End With
            objTxns = Nothing
        Catch ex As Exception
            ' Any failure is wrapped with the function and module names and rethrown, so a partial
            ' set of postings may already be inserted.
            Throw LANVOVEXError(ex, "PostForCummPartyApplyForCloseAc", g_modName)
        End Try
        Return PostForCummPartyApplyForCloseAc
    End Function
    ''' <summary>
    ''' Looks up the constituent bank linked to a GL account and returns the BankCode of the first
    ''' row, or 0 when no row matches. Val turns an empty or non-numeric code into 0.
    ''' </summary>
    Private Function GetConstBankCode(ByVal pGLACno As Double) As Integer
        Dim RsData As DataTable
        Dim objData As New dConstituentBank
        Try
            RsData = objData.GetRecordByGlAcNo(pGLACno)
            If RsData.Rows.Count > 0 Then
                GetConstBankCode = Val(RsData.Rows(0).Item("BankCode") & "")
                Exit Function
            End If
            GetConstBankCode = 0
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetConstBankCode", g_modName)
        Finally
            objData = Nothing
            RsData = Nothing
        End Try
    End Function
	
    ''' <summary>
    ''' Signatures for callbacks carrying a provision account amount, an information message and
    ''' print data.
    ''' </summary>
    Public Delegate Sub ApplProvAcAmountEventHandler(ByVal Acno As Double, ByVal pProvAppl As Short, ByVal pDepositNo As Short, ByVal Amount As Decimal)
    Public Delegate Sub InfoMsgEventHandler(ByVal pMsg As String)
    Public Delegate Sub PrintDataEventHandler(ByVal pPrintData As String)

End Class
