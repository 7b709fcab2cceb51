' Records and authorises the pledging of deposits as security for an account's overdraft limit
' under a bank credit line. A caller sets the header properties and runs IsValidFDODMain, which
' resolves CustNo, the free credit-line amount and the rate bounds. It then runs
' isValidFDODActivationDTL on the chosen deposits, and CreateFDODActivation stores one pending row
' per deposit under a shared batch number. PassReject later loads a batch: rejecting only marks
' the rows, while passing reloads the header from the first row and writes liens, deposit flags,
' the bank credit line's used amount, limit and security records and new interest-rate slabs, then
' saves the rows with their limit numbers. Most validation messages are appended to ErrorStr
' ending in "|", and the slab methods share the arrays arrOLD, arrNew, MSlab, MDiff and MRate.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bFDODActivation
  Inherits BusinessCommon
  ''' <summary>
  ''' Module name handed to LANVOVEXError, together with the method name, whenever an exception is
  ''' wrapped and rethrown.
  ''' </summary>
  Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDODActivation"

  ''' <summary>
  ''' Backing fields for the properties at the end of the class; PassReject reloads these from the
  ''' first stored row before posting, so values a caller set earlier do not carry into
  ''' authorisation.
  ''' </summary>
  Private mvarAcno As Double
  Private mvarBranchCode As Integer
  Private mvarBankCrLineNo As Short
  Private mvarFDODInd As Short
  Private mvarInterestTypeInd As Short
  Private mvarInterestRate As Double
  Private mvarLimitNature As Short
  Private mvarRemarks As String
  Private mvarCustNo As Integer
  Private mvarMargin As Double
  Private mvarOperator As Integer
  ''' <summary>
  ''' Copied to the LienFreezeCode column of each activation row and, on authorisation, to the
  ''' LienReference column of each pledged deposit.
  ''' </summary>
  Private mvarLienFreezeInd As Short
  Private mvarSecurityCode As Integer

  ''' <summary>
  ''' Derived by isValidFDODActivationDTL and CreateFDODActivation, or read back from FDODIntRate in
  ''' PassReject; it is the rate the slab update merges in, and it keeps its previous value when
  ''' InterestTypeInd is not 1, 2 or 3.
  ''' </summary>
  Public ApplicableIntRate As Decimal
  Public AccountName As String
  ''' <summary>
  ''' These three are filled by FillAcTypeIntParam and keep earlier values (0 on a new instance)
  ''' when the matching account-type record is not found.
  ''' </summary>
  Public FDODDiffIntRate As Decimal
  Public MinDebitIntRate As Decimal
  Public MaxDebitIntRate As Decimal
  Public BankCrLineTitle As String
  Public ThirdPartyCustomerName As String
  ''' <summary>
  ''' Validation methods append to this rather than reset it, so text from an earlier call on the
  ''' same instance stays unless the caller clears it; the empty-account branch of IsValidFDODMain
  ''' and the PassReject failures assign it outright.
  ''' </summary>
  Public ErrorStr As String
  ''' <summary>
  ''' Set by IsValidFDODMain and read by isValidFDODActivationDTL, so the header check must run
  ''' first on the same instance.
  ''' </summary>
  Public TotAvailAmtForActivation As Decimal
  Private mvarLimitNo As Decimal
  Private mvarLimitEffectiveDate As Object

  ''' <summary>
  ''' Filled by IsValidAccount; isValidBankCrLine compares DispAcCurrency with the credit line's
  ''' currency.
  ''' </summary>
  Public DispAcCurrency As String
  Public DispAcAlpha As String

  ''' <summary>
  ''' One deposit taking part in an activation: its identity, amounts and rates, plus LimitNo, which
  ''' InsertNewLimitEntry fills with the limit created for it.
  ''' </summary>
  Structure FDODData
    Dim dblDepAcno As Double
    Dim intDepNo As Short
    Dim CrDepAmt As Decimal
    Dim crDepIntRate As Double
    Dim crLienAmt As Decimal
    Dim crAvailAmt As Decimal
    Dim crActivatedAmt As Decimal
    Dim vMaturityDate As Object
    Dim crDepODRate As Decimal
    Dim Margin As Decimal
    Dim LimitNo As Integer
    Dim LimitEffectiveDate As Object
  End Structure
  Dim vFDODDataArray() As FDODData
  ''' <summary>
  ''' Slab working storage for the interest-rate update, used from index 1 to 10; arrOLD and arrNew
  ''' hold amount in column 1 and rate in column 2, while MSlab, MRate and MDiff use only row 1. As
  ''' instance fields they keep their contents between calls on the same object.
  ''' </summary>
  Dim MSlab(10, 10) As Decimal
  Dim MDiff(10, 10) As Decimal
  Dim MRate(10, 10) As Decimal
  Dim arrOLD(10, 2) As Decimal
  Dim arrNew(10, 10) As Decimal
  Dim rsTmp As DataTable
#Region "Get functions..."


  ''' <summary>
  ''' Lists a customer's deposits through dFDODActivationTable, passing the trimmed currency, the
  ''' working date, the current Margin and whether customer credit-line checking is on. Margin is
  ''' loaded only by isValidBankCrLine, so its value here depends on whether a credit line was
  ''' validated on this instance first.
  ''' </summary>
  Public Function GetDepositListByCustNo(ByVal lgCustNo As Integer, Optional ByRef pCurrency As String = "", Optional ByVal Acno As Double = 0, Optional ByVal Bankcrline As Short = 0, Optional ByVal workingdate As Date = #12:00:00 AM#) As DataTable

    Dim strCurrency As String
    Dim objFDOD As New dFDODActivationTable
    Dim rsTmp As New DataTable
    Dim rsAcno As New DataTable
    Dim lgCurrency As String = ""
    strCurrency = ""
    Try
      ' A Nothing currency is left as an empty string instead of being trimmed.
      If Not IsNothing(pCurrency) Then strCurrency = Trim(pCurrency)
      rsTmp = objFDOD.GetListByCustNo(lgCustNo, strCurrency, 0, 0, workingdate, Margin, IsCustCrLineCheckingReq)
      Return rsTmp
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetDepositListByCustNo", g_modName)
    Finally
    End Try

  End Function

#End Region

#Region "Validation functions..."
  ''' <summary>
  ''' Checks the activation header and prepares state for the detail check. Account and credit-line
  ''' problems are all collected before returning, but a missing or invalid third-party customer
  ''' exits at once, leaving TotAvailAmtForActivation and the rate bounds unset for this call.
  ''' Returns True only when no check failed.
  ''' </summary>
  Public Function IsValidFDODMain() As Boolean
    Dim lgRtnCustNo As Integer
    Try
      IsValidFDODMain = True
      If Acno = 0 Then
        IsValidFDODMain = False
        ' Assigns rather than appends, clearing any text left from an earlier call.
        ErrorStr = "Please enter a/c no|"
      Else
        ' On success this also fills DispAcCurrency, which the credit-line check below compares
        ' against, so the account has to be checked first.
        If Not IsValidAccount(lgRtnCustNo) Then
          IsValidFDODMain = False
        End If
      End If
      If BankCrLineNo = 0 Then
        IsValidFDODMain = False
        ErrorStr = ErrorStr & "Please enter Bank Cr Line No|"
      Else
        If Not isValidBankCrLine() Then
          IsValidFDODMain = False
        End If
      End If

      ' With indicator 1 the customer becomes the account's owner; when Acno was 0 the owner
      ' number was never filled and CustNo becomes 0.
      If FDODInd = 1 Then
        CustNo = lgRtnCustNo
      ElseIf FDODInd = 2 Then
        If CustNo = 0 Then
          IsValidFDODMain = False
          ErrorStr = ErrorStr & "Please enter third Party's Customer ID|"
          Exit Function
        Else
          If Not IsValidCustomer(CustNo, ThirdPartyCustomerName) Then
            IsValidFDODMain = False
            Exit Function
          End If
        End If
      End If
      ' Uses the CustNo just resolved, so the sum covers the owner's or the third party's credit
      ' lines depending on FDODInd.
      TotAvailAmtForActivation = GetTotalAvailAmtFromCustCrLine()
      Call FillAcTypeIntParam()

    Catch ex As Exception
      Throw LANVOVEXError(ex, "IsValidFDODMain", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Loads the account and copies its currency, type code, owner and name into this class before
  ''' judging it; those fields are set even when the account then fails as invalid or not of deposit
  ''' base type. The owner comes back through lgRtnCustNo.
  ''' </summary>
  Private Function IsValidAccount(ByRef lgRtnCustNo As Integer) As Boolean
    Dim businessAccount As New bAccounts
    Try
      IsValidAccount = True
      businessAccount = New bAccounts
      With businessAccount
        If Not .GetRecord(Acno, Nothing, 0, 0, True, True) Then
          'Invalid A/c No
          IsValidAccount = False
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0649") & "|"
        Else
          DispAcCurrency = .CurrencyCode
          DispAcAlpha = .AccountType.AlphaCode
          lgRtnCustNo = .CustomerNumber
          AccountName = .Name
          If Not .IsValidAccount Then
            IsValidAccount = False
            ErrorStr = ErrorStr & .ErrorStr & "|"
          ElseIf Not .BaseType = AccountBaseTypeEnum.Deposit Then
            IsValidAccount = False
            'A/C No should be TD Deposit.
            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0650") & "|"
          End If
        End If
      End With
      businessAccount = Nothing
    Catch ex As Exception
      Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Loads the bank credit line and requires its currency to equal the account's; on a match it
  ''' copies the line's Margin into this class. Only an exact zero between Amount and UsedAmount is
  ''' rejected as having nothing left.
  ''' </summary>
  Private Function isValidBankCrLine() As Boolean
    Dim businessBankCreditLine As New bBankCreditLine
    Try
      isValidBankCrLine = True
      businessBankCreditLine = New bBankCreditLine
      With businessBankCreditLine
        If Not .GetRecord(BankCrLineNo) Then
          'Invalid  bank Cr line No.
          isValidBankCrLine = False
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0651") & "|"
        Else
          BankCrLineTitle = .TITLE
          ' PassReject calls this without IsValidAccount, so the currency is fetched from the
          ' account number when it is not already filled.
          If DispAcCurrency = "" Then DispAcCurrency = gAcCurrency(mvarAcno)
          If Not DispAcCurrency = .CurrencyCode Then
            isValidBankCrLine = False
            'A/C Currency and Bank credit line currency not same
            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0652"), DispAcCurrency) & "|"
          Else
            ' Set before the availability test, so Margin is updated even when the line turns out
            ' to have nothing left.
            Margin = .Margin
            If (.Amount - .UsedAmount) = 0 Then
              isValidBankCrLine = False
              'No amount available
              ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0653") & "|"
            End If
          End If
        End If
      End With
      businessBankCreditLine = Nothing
    Catch ex As Exception
      Throw LANVOVEXError(ex, "isValidBankCrLine", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Accepts any customer type and, on success, returns the customer's name through the ByRef
  ''' argument; a failure appends the customer object's own message.
  ''' </summary>
  Private Function IsValidCustomer(ByVal lgCustNo As Integer, ByRef strRtnThirdPartyCustName As String) As Boolean
    Dim objCust As New bCustomer
    Try
      IsValidCustomer = True
      objCust = New bCustomer
      With objCust
        If Not .IsValidCustomer(lgCustNo, CustomerTypeEnum.AllCustomer, Nothing, False, False) Then
          IsValidCustomer = False
          ErrorStr = ErrorStr & .ErrorStr
        Else
          strRtnThirdPartyCustName = .Name
        End If
      End With
      objCust = Nothing
    Catch ex As Exception
      Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Checks the deposit rows and derives ApplicableIntRate. Each row's activated amount must not
  ''' exceed its available amount, and rows feed a total, the lowest deposit rate and an
  ''' amount-weighted rate sum. Example: 100000 at 8 and 50000 at 6 give total 150000 and weighted
  ''' sum 8000 + 3000 = 11000, so type 2 yields 11000 × 100 / 150000 ≈ 7.33 and type 1 yields 6 plus
  ''' FDODDiffIntRate. The rate must then lie within the branch's debit bounds.
  ''' </summary>
  Public Function isValidFDODActivationDTL(ByRef vrFDODData() As bFDODActivation.FDODData) As Boolean
    Dim crTotalAmount As Decimal
    Dim crApplicableRate As Decimal
    Dim crTotalWeightedRate As Decimal
    Dim i As Short

    Try
      isValidFDODActivationDTL = True
      For i = 0 To vrFDODData.Length - 1
        If (vrFDODData(i).crActivatedAmt > vrFDODData(i).crAvailAmt) Then
          isValidFDODActivationDTL = False
          'Activation amount greater than available amount
          ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0654"), vrFDODData(i).dblDepAcno, vrFDODData(i).intDepNo) & "|"
        End If
        crTotalAmount = crTotalAmount + vrFDODData(i).crActivatedAmt

        ' Zero means no rate yet, so a row with a zero rate never becomes the lowest; rates 0 and
        ' 5 leave 5.
        If crApplicableRate = 0 Then
          crApplicableRate = vrFDODData(i).crDepIntRate
        ElseIf crApplicableRate > vrFDODData(i).crDepIntRate Then
          crApplicableRate = vrFDODData(i).crDepIntRate
        End If

        crTotalWeightedRate = crTotalWeightedRate + ((vrFDODData(i).crActivatedAmt * vrFDODData(i).crDepIntRate) / 100)
      Next

      ' Reloads FDODDiffIntRate and the debit bounds; if no branch record exists on a new instance
      ' both bounds stay 0, and any positive rate then fails the maximum check below.
      FillAcTypeIntParam()

      ' Type 3 takes the entered InterestRate, type 2 the weighted average and type 1 the lowest
      ' deposit rate plus the account type's differential.
      If InterestTypeInd = 3 Then
        ApplicableIntRate = mvarInterestRate
      ElseIf InterestTypeInd = 2 Then
        ' With a zero total amount the Decimal division throws, and the error is rethrown
        ' through LANVOVEXError.
        ApplicableIntRate = (crTotalWeightedRate * 100) / crTotalAmount
      ElseIf InterestTypeInd = 1 Then
        ApplicableIntRate = crApplicableRate + FDODDiffIntRate
      End If

      If ApplicableIntRate < MinDebitIntRate Then
        isValidFDODActivationDTL = False
        'Debit Rate is less than minimum Debit Rate 
        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0655"), ApplicableIntRate, MinDebitIntRate) & "|"
      End If

      If ApplicableIntRate > MaxDebitIntRate Then
        isValidFDODActivationDTL = False
        'Debit Rate is greater than maximum Debit Rate 
        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0656"), ApplicableIntRate, MaxDebitIntRate) & "|"
      End If

      ' Reads the bank parameter afresh; the total is compared with the figure IsValidFDODMain
      ' stored.
      If IsCustCrLineCheckingReq() Then
        If (crTotalAmount > TotAvailAmtForActivation) Then
          isValidFDODActivationDTL = False
          'Alert: Total Activaiton amount is greater than total available amount 
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0657")
        End If
      End If

    Catch ex As Exception
      Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)
    End Try
  End Function
#End Region

#Region "Process functions..."

  ''' <summary>
  ''' Stores the activation as pending rows, one per deposit, all under one new batch number,
  ''' without re-running the detail checks; the rate is derived from the rows passed in, as in
  ''' validation. An empty array writes nothing and still returns True.
  ''' </summary>
  Public Function CreateFDODActivation(ByRef vrFDODAct() As bFDODActivation.FDODData) As Boolean
    Dim crTotalAmount As Decimal
    Dim crApplicableRate As Decimal
    Dim crTotalWeightedRate As Decimal
    Dim i As Short
    Dim bankPara As bBankParameters
    Try
      CreateFDODActivation = True
      Dim objFDODActivation As New bFDODActivationTable
      Dim intBatchNo As Integer
      Dim WorkingDate As Object
      bankPara = New bBankParameters
      With bankPara
        ' The activation date comes from the bank-level working date, while the authorisation
        ' methods use FetchWorkingDate for the branch.
        .GetRecord()
        WorkingDate = .WorkingDate
      End With
      bankPara = Nothing
      If vrFDODAct.Length > 0 Then
        For i = 0 To vrFDODAct.Length - 1
          crTotalAmount = crTotalAmount + vrFDODAct(i).crActivatedAmt
          If crApplicableRate = 0 Then
            crApplicableRate = vrFDODAct(i).crDepIntRate
          ElseIf crApplicableRate > vrFDODAct(i).crDepIntRate Then
            crApplicableRate = vrFDODAct(i).crDepIntRate
          End If
          crTotalWeightedRate = crTotalWeightedRate + ((vrFDODAct(i).crActivatedAmt * vrFDODAct(i).crDepIntRate) / 100)
        Next
        FillAcTypeIntParam()

        ' This repeats the rate derivation of isValidFDODActivationDTL. Every row stores
        ' ApplicableIntRate in FDODIntRate, where PassReject reads it back.
        If InterestTypeInd = 3 Then
          ApplicableIntRate = mvarInterestRate
        ElseIf InterestTypeInd = 2 Then
          ApplicableIntRate = (crTotalWeightedRate * 100) / crTotalAmount
        ElseIf InterestTypeInd = 1 Then
          ApplicableIntRate = crApplicableRate + FDODDiffIntRate
        End If

        ' The shared batch number is the key, together with the branch, by which PassReject later
        ' loads these rows.
        intBatchNo = objFDODActivation.GetNextBatchNo

        For i = 0 To vrFDODAct.Length - 1
          ' The same table object is reused for every row; each pass sets all header and deposit
          ' columns again before inserting.
          With objFDODActivation
            .Acno = Acno
            .CustNo = CustNo
            .BatchID = intBatchNo
            .BranchCode = BranchCode
            .BankCrLineNo = BankCrLineNo
            .FDODInd = FDODInd
            .IntTypeInd = InterestTypeInd
            .LimitNature = LimitNature
            .LienFreezeCode = LienFreezeInd
            .Operator_Renamed = Operator_Renamed
            .Remarks = Remarks

            .DepAcno = vrFDODAct(i).dblDepAcno
            .DepositNo = vrFDODAct(i).intDepNo
            .DepAmount = vrFDODAct(i).CrDepAmt
            .ActivateAmt = vrFDODAct(i).crActivatedAmt
            .IntRate = Val(CStr(vrFDODAct(i).crDepIntRate))
            .Margin = vrFDODAct(i).Margin
            .ActivationDate = WorkingDate
            .LimitEffectiveDate = vrFDODAct(i).LimitEffectiveDate
            .FDODIntRate = ApplicableIntRate
            .SecurityCode = SecurityCode
            .InsertUpdateRecord(DataUpdateEnum.Insert)
          End With
        Next i
      End If
      Exit Function

    Catch ex As Exception
      Throw LANVOVEXError(ex, "CreateFDODActivation", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Creates limit accounts and their security rows for the pledged deposits. With customer
  ''' credit-line checking on, each deposit's activated amount is spread over the customer's open
  ''' credit lines under BankCrLineNo in listed order, one limit per line drawn from. Otherwise each
  ''' deposit gets one limit for its full amount with credit-line number 0. The limit number last
  ''' created for a deposit is written back into the caller's array.
  ''' </summary>
  Private Function InsertNewLimitEntry(ByRef vrFDODDtl() As bFDODActivation.FDODData) As Boolean
    Dim sngActivationAmount As Decimal
    Dim sngLimitAvailAmt As Decimal
    Dim sngLimitAmt As Decimal
    Dim sngLimitAmtNow As Decimal
    Dim intCustCrLimitNo As Short
    Dim intLoop As Short
    Dim lngCount As Short
    Dim objBLimitAccount As New bLimitAccount
    Dim objBSecurity As bSecurityData
    Dim arrBankCrLineNo() As Object
    Dim arrValue() As Object
    Dim rsCustCrLine As New DataTable
    Dim rsDepTmp As DataTable
    Dim dbRow As DataRow
    Dim mWorkingDate As Object
    Dim CustCrLineCheckingReq As Boolean

    Try
      ReDim Preserve arrBankCrLineNo(0)
      ReDim Preserve arrValue(0)
      mWorkingDate = FetchWorkingDate(BranchCode)
      InsertNewLimitEntry = True
      CustCrLineCheckingReq = IsCustCrLineCheckingReq()
      Dim objDepDtl As dDepositmaster
      Dim objBankCrLine As New dCustomerCreditLine

      rsCustCrLine = objBankCrLine.GetListByCustNo(CustNo, "", "")

      If rsCustCrLine.Rows.Count <> 0 Then
        For Each dbRow In rsCustCrLine.Rows
          sngLimitAvailAmt = 0
          ' Only lines of this bank credit line with Authorised = 0, Status other than 9 and
          ' something left free are queued, as parallel arrays of line number and free amount.
          If (dbRow("BankCrLineNo") = BankCrLineNo) AndAlso (dbRow("Authorised") = 0 And dbRow("Status") <> 9) Then
            If dbRow("Amount") - dbRow("UsedAmount") > 0 Then
              ReDim Preserve arrBankCrLineNo(lngCount)
              ReDim Preserve arrValue(lngCount)
              sngLimitAvailAmt = dbRow("Amount") - dbRow("UsedAmount")
              arrBankCrLineNo(lngCount) = dbRow("CrLineNo")
              arrValue(lngCount) = sngLimitAvailAmt
              lngCount = lngCount + 1
            End If
          End If
        Next
        ' Reset so it serves as the cursor into the queued lines in the loop below.
        lngCount = 0
      End If

      objBLimitAccount = New bLimitAccount
      objBSecurity = New bSecurityData
      objDepDtl = New dDepositmaster
      For intLoop = 0 To vrFDODDtl.Length - 1
        sngActivationAmount = vrFDODDtl(intLoop).crActivatedAmt
        ' Example with free amounts 30000 and 50000 and a 40000 deposit: the first pass books
        ' 30000 on the first line and carries 10000, and the second books 10000 on the next line
        ' and exits, leaving 40000 free there for the next deposit.
        Do
          If CustCrLineCheckingReq Then
            intCustCrLimitNo = arrBankCrLineNo(lngCount)
            sngLimitAvailAmt = arrValue(lngCount)
            sngLimitAmt = sngLimitAvailAmt - sngActivationAmount
            If sngLimitAmt < 0 Then
              sngLimitAmtNow = sngLimitAvailAmt
            Else
              sngLimitAmtNow = sngActivationAmount
            End If
          Else
            ' With checking off, sngLimitAmt and intCustCrLimitNo keep their initial 0, so the
            ' loop ends after one limit.
            sngLimitAmtNow = sngActivationAmount
          End If

          ' A zero portion skips the deposit entirely, including the free-amount update after the
          ' loop; this is how the empty last element PassReject passes is dropped.
          If sngLimitAmtNow = 0 Then Continue For
          rsDepTmp = New DataTable

          rsDepTmp = objDepDtl.GetRecord(CLng(vrFDODDtl(intLoop).dblDepAcno), vrFDODDtl(intLoop).intDepNo, "", Nothing)
          With objBLimitAccount
            .Acno = Acno
            .CustCreditLineNo = intCustCrLimitNo
            ' For the BankNatureEnum value tested here the limit amount is the whole deposit
            ' amount; otherwise it is the portion booked on this line.
            If GetBankNature() = BankNatureEnum.BangladeshBank Then
              .Amount = rsDepTmp.Rows(0).Item("DepositAmount")
            Else
              .Amount = sngLimitAmtNow
            End If
            .BranchCode = BranchCode
            .Operator_Renamed = Operator_Renamed
            .Supervisor = Operator_Renamed
            ' A deposit without its own limit effective date uses the branch working date for
            ' every date field of the limit.
            If IsNothing(vrFDODDtl(intLoop).LimitEffectiveDate) Then
              .EffectiveDate = mWorkingDate
              .DocumentDate = mWorkingDate
              .SanctionDate = mWorkingDate
              .DocEffectiveDate = mWorkingDate
              .DPEffectiveDate = mWorkingDate
            Else
              .EffectiveDate = vrFDODDtl(intLoop).LimitEffectiveDate
              .DocumentDate = vrFDODDtl(intLoop).LimitEffectiveDate
              .SanctionDate = vrFDODDtl(intLoop).LimitEffectiveDate
              .DocEffectiveDate = vrFDODDtl(intLoop).LimitEffectiveDate
              .DPEffectiveDate = vrFDODDtl(intLoop).LimitEffectiveDate
            End If
            ' Limits renew one day before the deposit matures.
            .RenewalDate = DateAdd(DateInterval.Day, -1, rsDepTmp.Rows(0).Item("MaturityDate"))
            .DocRenewalDate = DateAdd(DateInterval.Day, -1, rsDepTmp.Rows(0).Item("MaturityDate"))
            .DrawingPower = sngLimitAmtNow
            .LimitNature = LimitNature
            .SecurityCode = CShort(SecurityCode)
            .SecurityBaseCode = 6
            .IsLimitFromFDODActivation = True
            .Authorised = 0
            .MarginPercentage = vrFDODDtl(intLoop).Margin
            .StockValue = rsDepTmp.Rows(0).Item("DepositAmount")
            .InsertUpdateRecord(DataUpdateEnum.Insert)
            vrFDODDtl(intLoop).LimitNo = .LimitNumber

            ' One security record per deposit field, all under the new limit number; the serial is
            ' the deposit's position, so the parts of a split deposit share it under different
            ' limits.
            With objBSecurity
              .BranchCode = BranchCode
              .Acno = Acno
              .LimitNumber = objBLimitAccount.LimitNumber
              .SerialNumber = intLoop + 1
              .SecurityCode = objBLimitAccount.SecurityCode
              .SecurityBaseCode = 6
              .Status = 0
              .FieldNumber = 1
              .Caption = "A/c No"
              .ValueN = vrFDODDtl(intLoop).dblDepAcno
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 2
              .Caption = "Deposit Number"
              .ValueN = rsDepTmp.Rows(0).Item("DepositNumber")
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 3
              .Caption = "Receipt Number"
              ' The same object is reused for every field, so each field clears the value slots
              ' the previous one filled.
              .ValueN = 0
              .ValueV = rsDepTmp.Rows(0).Item("ReceiptNumber").ToString
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 4
              .Caption = "Deposit Amount"
              .ValueV = ""
              .ValueN = rsDepTmp.Rows(0).Item("DepositAmount")
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 5
              .Caption = "Deposit Date"
              .ValueN = 0
              .ValueV = ""
              .ValueD = rsDepTmp.Rows(0).Item("DepositDate")
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 6
              .Caption = "Maturity Date"
              .ValueN = 0
              .ValueV = ""
              .ValueD = rsDepTmp.Rows(0).Item("MaturityDate")
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 7
              .Caption = "Maturity Amount"
              .ValueD = Nothing
              .ValueV = ""
              ' Concatenating with "" turns a DBNull maturity amount into 0.
              .ValueN = Val(rsDepTmp.Rows(0).Item("MaturityAmount") & "")
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 8
              .Caption = "Interest Rate"
              .ValueV = ""
              .ValueN = rsDepTmp.Rows(0).Item("Interestrate")
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 9
              .Caption = "Interest Amount"
              .ValueN = 0
              .ValueV = ""
              .InsertUpdateRecord(DataUpdateEnum.Insert)
              .FieldNumber = 99
              .Caption = "Security Value"
              .ValueV = ""
              ' Records the deposit's whole activated amount, even when this limit covers only
              ' part of it.
              .ValueN = vrFDODDtl(intLoop).crActivatedAmt
              .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With

            rsDepTmp.Clear()
            rsDepTmp = Nothing
            ' Covered in full on this line; otherwise the remainder moves to the next queued line.
            If sngLimitAmt >= 0 Then Exit Do

            sngActivationAmount = Math.Abs(sngLimitAmt)
            lngCount = lngCount + 1
          End With
        Loop
        ' Lowers the free amount of the line that finished the deposit so the next deposit starts
        ' from what remains; lines used up by a split are passed over by the cursor instead.
        arrValue(lngCount) = Val(arrValue(lngCount)) - sngLimitAmtNow
      Next

    Catch ex As Exception
      Throw LANVOVEXError(ex, "InsertNewLimitEntry", g_modName)
    End Try
  End Function


  ''' <summary>
  ''' Notes an unauthorised lien on the pledged deposit for its activated amount in favour of the
  ''' overdraft account, with the deposit's receipt number placed before the remarks when there is
  ''' one. Operator_Renamed, which PassReject sets to the supervisor, is recorded as both noting
  ''' operator and supervisor.
  ''' </summary>
  Private Function UpdateLienAccount(ByRef vrFDODobj As FDODData) As Boolean
    Dim objDep As bDepositMaster
    Dim objLien As bLien
    Dim strMessage As String
    Try
      UpdateLienAccount = True
      Dim mWorkingDate As Object = FetchWorkingDate(BranchCode)

      objLien = New bLien

      objDep = New bDepositMaster

      strMessage = objDep.GetFDReceiptNumber(vrFDODobj.dblDepAcno, vrFDODobj.intDepNo)
      With objLien
        .AcNo = vrFDODobj.dblDepAcno
        .DepositNumber = vrFDODobj.intDepNo
        .Amount = vrFDODobj.crActivatedAmt
        .BranchCode = BranchCode
        If Not strMessage.Trim = "" Then
          .Remark = strMessage & " " & Remarks
        Else
          .Remark = Remarks
        End If
        .LienForAccount = Acno
        .NotingOpr = Operator_Renamed
        .NotingSpr = Operator_Renamed
        .NotingDate = mWorkingDate
        ' Uses the row's limit effective date, or the branch working date when that is Nothing.
        If IsNothing(vrFDODobj.LimitEffectiveDate) Then
          .EffectiveDate = mWorkingDate
        Else
          .EffectiveDate = vrFDODobj.LimitEffectiveDate
        End If
        .Indicator = 0
        .Authorised = 0
        .InsertUpdateRecord(DataUpdateEnum.Insert)
      End With
    Catch ex As Exception
      Throw LANVOVEXError(ex, "UpdateLienAccount", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Reads the differential rate from the account type for the account's currency, and the minimum
  ''' and maximum debit rates from the branch-level account type; a lookup that finds nothing leaves
  ''' the earlier values in place.
  ''' </summary>
  Private Function FillAcTypeIntParam()
    Dim ratebr As bAccountTypeBr
    Dim sAcCurrency As String = ""
    Dim AccTypeRate As bAccountType
    Try
      AccTypeRate = New bAccountType
      ratebr = New bAccountTypeBr
      'Denominated Currency of the account 
      sAcCurrency = gAcCurrency(Acno)
      If AccTypeRate.GetRecord(gAccountType(Acno), sAcCurrency) Then
        FDODDiffIntRate = AccTypeRate.FDODDiffIntRate
      End If
      If ratebr.GetRecord(gAccountType(Acno), (BranchCode), sAcCurrency, True) Then
        MinDebitIntRate = ratebr.MinDebitInterestRate
        MaxDebitIntRate = ratebr.MaxDebitInterestRate
      End If

      AccTypeRate = Nothing
      ratebr = Nothing

    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillAcTypeIntParam", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Adds the amount to the bank credit line's UsedAmount; if the line cannot be loaded nothing is
  ''' written and True is still returned.
  ''' </summary>
  Private Function UpdateBankCreditLine(ByVal crUpdateAmount As Decimal) As Boolean
    Dim objBankCreditLine As New bBankCreditLine
    Try
      UpdateBankCreditLine = True
      objBankCreditLine = New bBankCreditLine
      With objBankCreditLine
        If .GetRecord(BankCrLineNo) Then
          .UsedAmount = .UsedAmount + crUpdateAmount
          .InsertUpdateRecord(DataUpdateEnum.Update)
        End If
      End With
      objBankCreditLine = Nothing
    Catch ex As Exception
      Throw LANVOVEXError(ex, "UpdateBankCreditLine", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Marks the deposit as under lien, records LienFreezeInd as its lien reference and flags it as
  ''' activated, saving through the data table; a deposit that is not found is left alone.
  ''' </summary>
  Private Function UpdateDepositRecord(ByRef vrFDODobj As FDODData) As Boolean
    Dim objDepDtl As dDepositmaster
    Dim rsDepTmp As New DataTable
    Try
      With vrFDODobj
        UpdateDepositRecord = True
        objDepDtl = New dDepositmaster
        rsDepTmp = objDepDtl.GetRecord(.dblDepAcno, .intDepNo, "", Nothing)
        If rsDepTmp.Rows.Count <> 0 Then
          rsDepTmp.Rows(0).Item("Lien") = 1
          rsDepTmp.Rows(0).Item("LienReference") = LienFreezeInd
          rsDepTmp.Rows(0).Item("FDODActivated") = 1
          objDepDtl.InsertUpdateRecord(rsDepTmp)
        End If
        objDepDtl = Nothing
        rsDepTmp = Nothing
      End With
    Catch ex As Exception
      Throw LANVOVEXError(ex, "UpdateDepositRecord", g_modName)
    End Try
  End Function


  ''' <summary>
  ''' Sums, over the customer's lines of this bank credit line with Authorised = 0 and Status not 9,
  ''' the amount less used and shadow-used amounts, a null shadow amount counting as 0. Example:
  ''' 100000 − 40000 − 10000 and 50000 − 50000 − null give 50000. Lines with nothing left still
  ''' count, so a negative remainder lowers the total; an empty list returns 0.
  ''' </summary>
  Private Function GetTotalAvailAmtFromCustCrLine() As Decimal
    Dim dbRow As DataRow
    Dim TotalAvailAmt As Decimal
    Dim objBankCrLine As dCustomerCreditLine
    Dim rsCustCrLine As New DataTable
    Try
      objBankCrLine = New dCustomerCreditLine

      rsCustCrLine = objBankCrLine.GetListByCustNo(CustNo, "", "")

      If rsCustCrLine.Rows.Count <> 0 Then
        For Each dbRow In rsCustCrLine.Rows
          If (dbRow("BankCrLineNo") = BankCrLineNo) AndAlso (dbRow("Authorised") = 0 And dbRow("Status") <> 9) Then
            TotalAvailAmt = TotalAvailAmt + (dbRow("Amount") - dbRow("UsedAmount") - _
            IIf(IsDBNull(dbRow("ShadowUsedAmt")), 0, dbRow("ShadowUsedAmt")))
          End If
        Next
        GetTotalAvailAmtFromCustCrLine = TotalAvailAmt
      End If

    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetTotalAvailAmtFromCustCrLine", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' If the account already has a type-2 rate record as of the branch working date, its fifth slab
  ''' takes the amount and ApplicableIntRate; otherwise a new record is created with only the first
  ''' slab set and an open-ended ending date.
  ''' </summary>
  Private Function UpdateIntRateMaster(ByVal crTotalAmount As Decimal) As Boolean
    Dim objBusIntRateMaster As bIntRateMaster
    Dim mWorkingDate As Object
    Try
      UpdateIntRateMaster = True
      mWorkingDate = FetchWorkingDate(BranchCode)
      objBusIntRateMaster = New bIntRateMaster
      If objBusIntRateMaster.GetRecord(Acno, 2, mWorkingDate) Then
        'Update Defined Functionality
        objBusIntRateMaster.Amount5 = crTotalAmount
        objBusIntRateMaster.Rate5 = ApplicableIntRate
        objBusIntRateMaster.InsertUpdateRecord(DataUpdateEnum.Update)
      Else
        'Create Defined Functionality
        objBusIntRateMaster.Acno = Acno
        objBusIntRateMaster.RateType = 2
        objBusIntRateMaster.Operator_Renamed = Operator_Renamed
        objBusIntRateMaster.BranchCode = BranchCode
        objBusIntRateMaster.Amount1 = crTotalAmount
        objBusIntRateMaster.Rate1 = ApplicableIntRate
        objBusIntRateMaster.CreationDate = mWorkingDate
        objBusIntRateMaster.StartingDate = mWorkingDate
        objBusIntRateMaster.EndingDate = "31-Dec-2099"
        objBusIntRateMaster.InsertUpdateRecord(DataUpdateEnum.Insert)
      End If
    Catch ex As Exception
      Throw LANVOVEXError(ex, "UpdateIntRateMaster", g_modName)
    End Try
  End Function
#End Region
#Region "Authorization and Modification ..."

  ''' <summary>
  ''' Loads rows awaiting authorisation for the branch and supervisor and fills AvailableAmt as
  ''' deposit amount less its margin percentage less existing lien. Example: 100000 with margin 10
  ''' and lien 20000 gives 100000 − 10000 − 20000 = 70000; a null margin counts as 0.
  ''' </summary>
  Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
    Dim objFDODActivation As dFDODActivationTable
    Dim rsAuth As New DataTable
    Dim AvailAmount As Decimal
    Dim dbRow As DataRow
    Try
      objFDODActivation = New dFDODActivationTable
      rsAuth = objFDODActivation.GetListForAuthorisation(lgBranchId, pSpr)
      For Each dbRow In rsAuth.Rows
        AvailAmount = dbRow("DepositAmount") - (dbRow("DepositAmount") * IIf(IsDBNull(dbRow("Margin")), 0, dbRow("Margin"))) / 100 - dbRow("LienAmt")
        dbRow("AvailableAmt") = AvailAmount
      Next
      Return rsAuth
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Authorises or rejects one batch. Reject marks every row Status 9 and authorised and saves
  ''' them. Pass reloads the header from the first row, re-checks the bank credit line and, with
  ''' credit-line checking on, that the batch total fits the customer's free credit-line amount. It
  ''' then liens and flags each deposit, adds the total to the bank credit line, creates limits,
  ''' rewrites the interest slabs and saves the rows with their limit numbers.
  ''' </summary>
  Public Function PassReject(ByVal intPassReject As TransactionPassRejectEnum, ByVal lgBranchId As Integer,
                         ByVal lgBatchId As Integer, ByVal lgSpr As Integer, Optional ByVal lgserial As Integer = 0) As Boolean
    Dim rsTmp As New DataTable
    Dim rsRow As DataRow
    Dim arrFDODData() As FDODData
    Dim index As Short
    Dim drDtl() As DataRow
    Dim objFDODActivation As dFDODActivationTable
    Dim vUpDatereturnValue As Boolean

    Dim crActivatedAmount As Decimal
    Dim crTotalAvailAmount As Decimal

    Try
      objFDODActivation = New dFDODActivationTable

      rsTmp = objFDODActivation.GetListByBatchIdForAuthorisation(lgBranchId, lgBatchId, lgserial, Nothing)

      If Not rsTmp Is Nothing AndAlso rsTmp.Rows.Count <> 0 Then
        If intPassReject = TransactionPassRejectEnum.Reject Then
          For Each rsRow In rsTmp.Rows
            rsRow("Status") = 9
            rsRow("Supervisor") = lgSpr
            rsRow("Authorised") = 1
          Next
          PassReject = objFDODActivation.InsertUpdateRecord(rsTmp)
          Exit Function
        Else
          rsRow = Nothing
          index = 0

          rsRow = rsTmp.Rows(0)
          Acno = rsRow("Acno")
          BankCrLineNo = rsRow("BankCrLineNo")
          CustNo = IIf(IsDBNull(rsRow("CustNo")), 0, rsRow("CustNo"))
          FDODInd = rsRow("FDODInd")
          LimitNature = IIf(IsDBNull(rsRow("LimitNature")), 0, rsRow("LimitNature"))
          SecurityCode = IIf(IsDBNull(rsRow("SecurityCode")), 0, rsRow("SecurityCode"))
          LienFreezeInd = IIf(IsDBNull(rsRow("LienFreezeCode")), 0, rsRow("LienFreezeCode"))
          Remarks = IIf(IsDBNull(rsRow("Remarks")), "", rsRow("Remarks"))
          Operator_Renamed = lgSpr
          ' Both rates come from the stored FDODIntRate, so the slab update uses the rate fixed at
          ' creation instead of deriving it again.
          InterestRate = rsRow("FDODIntRate")
          InterestTypeInd = rsRow("IntTypeInd")
          BranchCode = rsRow("BranchCode")
          ApplicableIntRate = rsRow("FDODIntRate")
          ' Also reloads Margin; a failure returns False with the reason in ErrorStr before
          ' anything is written.
          If Not isValidBankCrLine() Then
            Return False
          End If

          rsRow = Nothing
          For Each rsRow In rsTmp.Rows
            crActivatedAmount = crActivatedAmount + rsRow("ActivateAmt")
          Next
          rsRow = Nothing


          If IsCustCrLineCheckingReq() Then
            crTotalAvailAmount = GetTotalAvailAmtFromCustCrLine()
            If (crActivatedAmount > crTotalAvailAmount) Then
              PassReject = False
              ErrorStr = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0658"), crActivatedAmount, crTotalAvailAmount) & "|"
              Exit Function
            End If
          End If

          ' ReDim gives upper bound Rows.Count, so the array ends with one empty element;
          ' InsertNewLimitEntry skips it because its activated amount is 0.
          ReDim arrFDODData(rsTmp.Rows.Count)

          For Each rsRow In rsTmp.Rows
            rsRow("Authorised") = 1
            rsRow("Supervisor") = lgSpr
            arrFDODData(index).dblDepAcno = rsRow("DepAcno")
            arrFDODData(index).intDepNo = rsRow("DepositNo")
            arrFDODData(index).crActivatedAmt = rsRow("ActivateAmt")
            arrFDODData(index).vMaturityDate = GetDepositMaturityDate(rsRow("DepAcno"), rsRow("DepositNo"))
            arrFDODData(index).Margin = rsRow("Margin")
            arrFDODData(index).LimitEffectiveDate = rsRow("LimitEffectiveDate")
            ' Lien and deposit flag are written per row, while the rows are only marked authorised
            ' in memory and saved at the end.
            vUpDatereturnValue = UpdateLienAccount(arrFDODData(index))
            vUpDatereturnValue = UpdateDepositRecord(arrFDODData(index))
            index = index + 1
          Next
          vUpDatereturnValue = UpdateBankCreditLine(crActivatedAmount)
          vUpDatereturnValue = InsertNewLimitEntry(arrFDODData)

          ' The array was just sized, so it is never Nothing here and the first row's limit
          ' effective date is passed.
          If Not IsNothing(arrFDODData) Then
            vUpDatereturnValue = UpdateMultipleInterestRate(crActivatedAmount, arrFDODData(0).LimitEffectiveDate)
          Else
            vUpDatereturnValue = UpdateMultipleInterestRate(crActivatedAmount, Nothing)
          End If

          For index = 0 To arrFDODData.Length - 1
            ' Copies each deposit's limit number onto the first activation row matching its
            ' deposit account and number.
            drDtl = rsTmp.Select("depacno=" & arrFDODData(index).dblDepAcno & " and depositno=" & arrFDODData(index).intDepNo)
            If drDtl.Length > 0 Then
              drDtl(0).Item("LimitNo") = arrFDODData(index).LimitNo
            End If
          Next
          vUpDatereturnValue = objFDODActivation.InsertUpdateRecord(rsTmp)
          Return vUpDatereturnValue
        End If
      Else
        ' No rows for the batch: returns False with a message.
        PassReject = False
        'No transaction pending for authorisation
        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0659") & "|"
      End If
      objFDODActivation = Nothing
      rsTmp = Nothing

    Catch ex As Exception
      Throw LANVOVEXError(ex, "PassReject", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Returns the deposit's maturity date, or Nothing when the deposit cannot be loaded.
  ''' </summary>
  Private Function GetDepositMaturityDate(ByVal dblDepAcno As Double, ByVal intDepNo As Short)
    Dim objDepDtl As bDepositMaster
    Try
      objDepDtl = New bDepositMaster
      If objDepDtl.GetRecord(dblDepAcno, intDepNo, Nothing, Nothing, 0, 0) Then
        GetDepositMaturityDate = objDepDtl.MaturityDate
      End If
      objDepDtl = Nothing
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetDepositMaturityDate", g_modName)
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Rebuilds the account's type-2 interest slabs after adding crTotalAmount at ApplicableIntRate.
  ''' When existing slabs are found they are copied into arrOLD and merged by SetMultiIntRateSlabs,
  ''' and the old record is closed the day before the start date. Slab widths are then computed,
  ''' ChangeInterestRate reorders them by rate, and a new record is inserted from arrNew.
  ''' </summary>
  Private Function UpdateMultipleInterestRate(ByVal crTotalAmount As Decimal, Optional ByVal mLimitEffectiveDate As Object = Nothing) As Boolean
    Dim index As Integer
    Dim subindex As Integer
    Dim objBusIntRateMaster As bIntRateMaster
    Dim rsIntRate As New DataTable

    Dim CreationDate As Object
    Dim mWorkingDate As Object

    Try
      objBusIntRateMaster = New bIntRateMaster
      mWorkingDate = FetchWorkingDate(BranchCode)
      ' The start date is the earlier of the limit effective date and the branch working date: a
      ' limit dated two days back starts the slabs two days back, while a later date is capped at
      ' the working date.
      If IsNothing(mLimitEffectiveDate) Then
        CreationDate = mWorkingDate
      Else
        If CDate(mLimitEffectiveDate) < CDate(mWorkingDate) Then
          CreationDate = CDate(mLimitEffectiveDate)
        Else
          CreationDate = mWorkingDate
        End If
      End If

      If Not objBusIntRateMaster.GetRecord(Acno, 2, CreationDate) Then
        rsIntRate = objBusIntRateMaster.GetRecordSet(0, 2, CreationDate)
      Else
        rsIntRate = objBusIntRateMaster.GetRecordSet(Acno, 2, CreationDate)
      End If

      ' arrOLD is filled from the object GetRecord loaded, amounts in column 1 and rates in column
      ' 2.
      With rsIntRate
        If .Rows.Count <> 0 Then
          arrOLD(1, 1) = objBusIntRateMaster.Amount1
          arrOLD(1, 2) = objBusIntRateMaster.Rate1
          arrOLD(2, 1) = objBusIntRateMaster.Amount2
          arrOLD(2, 2) = objBusIntRateMaster.Rate2
          arrOLD(3, 1) = objBusIntRateMaster.Amount3
          arrOLD(3, 2) = objBusIntRateMaster.Rate3
          arrOLD(4, 1) = objBusIntRateMaster.Amount4
          arrOLD(4, 2) = objBusIntRateMaster.Rate4
          arrOLD(5, 1) = objBusIntRateMaster.Amount5
          arrOLD(5, 2) = objBusIntRateMaster.Rate5
          arrOLD(6, 1) = objBusIntRateMaster.Amount6
          arrOLD(6, 2) = objBusIntRateMaster.Rate6
          arrOLD(7, 1) = objBusIntRateMaster.Amount7
          arrOLD(7, 2) = objBusIntRateMaster.Rate7
          arrOLD(8, 1) = objBusIntRateMaster.Amount8
          arrOLD(8, 2) = objBusIntRateMaster.Rate8
          arrOLD(9, 1) = objBusIntRateMaster.Amount9
          arrOLD(9, 2) = objBusIntRateMaster.Rate9
          arrOLD(10, 1) = objBusIntRateMaster.Amount10
          arrOLD(10, 2) = objBusIntRateMaster.Rate10
          SetMultiIntRateSlabs(crTotalAmount, ApplicableIntRate)
          objBusIntRateMaster.EndingDate = DateAdd(DateInterval.Day, -1, CreationDate)
          objBusIntRateMaster.Authorised = 0
          objBusIntRateMaster.InsertUpdateRecord(DataUpdateEnum.Update)
        Else
          ' No existing slabs: the whole amount becomes a single first slab.
          arrNew(1, 1) = crTotalAmount
          arrNew(1, 2) = ApplicableIntRate
        End If

        .Clear()
        For index = 1 To 1
          For subindex = 1 To 10
            MSlab(index, subindex) = arrNew(subindex, 1)
            MRate(index, subindex) = arrNew(subindex, 2)
          Next subindex
        Next index

        ' Turns cumulative slab amounts into widths: slabs 100000 and 250000 give widths 100000
        ' and 150000; a zero slab gets no width.
        For index = 1 To 1
          For subindex = 1 To 9
            If subindex = 1 Then MDiff(index, subindex) = MSlab(index, subindex) _
            Else If Not MSlab(index, subindex) = 0 Then _
            MDiff(index, subindex) = MSlab(index, subindex) - MSlab(index, subindex - 1)
          Next subindex
        Next index

        Call ChangeInterestRate()

        rsIntRate = objBusIntRateMaster.GetRecordSet(0, 2, CreationDate)
        objBusIntRateMaster.BranchCode = BranchCode
        objBusIntRateMaster.Acno = Acno
        objBusIntRateMaster.RateType = 2
        ' CreationDate records the working date, while StartingDate below carries the possibly
        ' earlier start.
        objBusIntRateMaster.CreationDate = mWorkingDate
        objBusIntRateMaster.Amount1 = arrNew(1, 1)
        objBusIntRateMaster.Amount2 = arrNew(2, 1)
        objBusIntRateMaster.Amount3 = arrNew(3, 1)
        objBusIntRateMaster.Amount4 = arrNew(4, 1)
        objBusIntRateMaster.Amount5 = arrNew(5, 1)
        objBusIntRateMaster.Amount6 = arrNew(6, 1)
        objBusIntRateMaster.Amount7 = arrNew(7, 1)
        objBusIntRateMaster.Amount8 = arrNew(8, 1)
        objBusIntRateMaster.Amount9 = arrNew(9, 1)
        objBusIntRateMaster.Amount10 = arrNew(10, 1)
        objBusIntRateMaster.Rate1 = arrNew(1, 2)
        objBusIntRateMaster.Rate2 = arrNew(2, 2)
        objBusIntRateMaster.Rate3 = arrNew(3, 2)
        objBusIntRateMaster.Rate4 = arrNew(4, 2)
        objBusIntRateMaster.Rate5 = arrNew(5, 2)
        objBusIntRateMaster.Rate6 = arrNew(6, 2)
        objBusIntRateMaster.Rate7 = arrNew(7, 2)
        objBusIntRateMaster.Rate8 = arrNew(8, 2)
        objBusIntRateMaster.Rate9 = arrNew(9, 2)
        objBusIntRateMaster.Rate10 = arrNew(10, 2)
        objBusIntRateMaster.Operator_Renamed = Operator_Renamed
        objBusIntRateMaster.Supervisor = Operator_Renamed
        objBusIntRateMaster.Authorised = 0
        objBusIntRateMaster.StartingDate = CreationDate
        objBusIntRateMaster.EndingDate = "31-Dec-2099"
        objBusIntRateMaster.InsertUpdateRecord(DataUpdateEnum.Insert)
        UpdateMultipleInterestRate = True
      End With
    Catch ex As Exception
      Throw LANVOVEXError(ex, "UpdateMultipleInterestRate", g_modName)
    End Try
  End Function

  ''' <summary>
  ''' Merges a new amount and rate into the old slabs in arrOLD, writing into arrNew. Old slabs are
  ''' copied until the first empty slot or the first slab with the same rate: an empty slot receives
  ''' the previous cumulative amount plus pAmt at pRate, and a same-rate slab has pAmt added.
  ''' Example: old 100000 at 8 plus 50000 at 9 gives 100000 at 8 and 150000 at 9; at rate 8 it gives
  ''' 150000 at 8.
  ''' </summary>
  Private Sub SetMultiIntRateSlabs(ByVal pAmt As Decimal, ByVal pRate As Single)
    Dim count As Object
    Dim arrCount As Short
    Dim parrCount As Short
    Try
      ' Counts slabs with a positive rate; when all ten are rated, no merge is done here.
      For count = 1 To 10
        If Val(arrOLD(count, 2)) > 0 Then
          arrCount = arrCount + 1
        End If
      Next count
      If arrCount < 10 Then
        parrCount = 1
        ' An amount of 0 or above 9999999990 marks a slot as empty; an empty first slot makes the
        ' new amount the only slab.
        If Val(arrOLD(1, 1)) = 0 Or Val(arrOLD(1, 1)) > 9999999990.0# Then
          arrNew(parrCount, 1) = pAmt
          arrNew(parrCount, 2) = pRate
        Else
          Dim dbaseAmount As Decimal = Val(arrOLD(1, 1))
          For count = 1 To 10
            If (Val(arrOLD(count, 1)) = 0) Or (Val(arrOLD(count, 1)) > 9999999990.0#) Then
              arrNew(parrCount, 1) = dbaseAmount + pAmt
              arrNew(parrCount, 2) = pRate
              parrCount = parrCount + 1
              Exit For
            Else
              If arrOLD(count, 2) = pRate Then
                arrNew(parrCount, 1) = arrOLD(count, 1) + pAmt
                arrNew(parrCount, 2) = pRate
                parrCount = parrCount + 1
                Exit For
              Else
                arrNew(parrCount, 1) = arrOLD(count, 1)
                arrNew(parrCount, 2) = arrOLD(count, 2)
                parrCount = parrCount + 1
                dbaseAmount = arrOLD(count, 1)
              End If
            End If
          Next count
          Exit Sub
        End If
      End If

      If count < 10 Then
        For parrCount = count + 1 To 10
          arrNew(parrCount, 1) = arrOLD(parrCount, 1)
          arrNew(parrCount, 2) = arrOLD(parrCount, 2)
        Next parrCount
      End If

    Catch ex As Exception
      Throw LANVOVEXError(ex, "SetMultiIntRateSlabs", g_modName)
    End Try
  End Sub

  ''' <summary>
  ''' Reorders the slabs by ascending rate with a bubble sort, moving each width in MDiff with its
  ''' rate, then rebuilds cumulative amounts into arrNew, skipping zero rates. Example: widths
  ''' 100000 at 9 and 50000 at 8 become 50000 at 8 and 150000 at 9.
  ''' </summary>
  Private Function ChangeInterestRate() As Boolean
    Dim index As Integer
    Dim subindex As Integer

    Dim arrIntRate(10) As Decimal
    Dim tmpAmount As Decimal
    Dim tmpIntRate As Decimal
    Dim tmpMargin As Decimal
    Try
      For index = 1 To 10
        If MRate(1, index) > 0 Then _
        arrIntRate(index) = MRate(1, index)
      Next

      ' Index 0 of arrIntRate is never filled; the passes compare positions 1 to 10.
      For index = 1 To UBound(arrIntRate, 1) - 1
        For subindex = 1 To UBound(arrIntRate, 1) - 1
          If arrIntRate(subindex) > arrIntRate(subindex + 1) Then
            tmpIntRate = arrIntRate(subindex)
            tmpMargin = MDiff(1, subindex)
            arrIntRate(subindex) = arrIntRate(subindex + 1)
            MDiff(1, subindex) = MDiff(1, subindex + 1)
            arrIntRate(subindex + 1) = tmpIntRate
            MDiff(1, subindex + 1) = tmpMargin
          End If
        Next
      Next

      Dim count1 As Integer = 0
      For index = 1 To 10
        If Val(arrIntRate(index)) = 0 Then
        Else
          count1 = count1 + 1
          tmpAmount = tmpAmount + MDiff(1, index)
          arrNew(count1, 1) = tmpAmount
          arrNew(count1, 2) = arrIntRate(index)
        End If
      Next

      ChangeInterestRate = True
    Catch ex As Exception
      Throw LANVOVEXError(ex, "ChangeInterestRate", g_modName)
    End Try
  End Function
  ''' <summary>
  ''' Reads bank parameters on every call; True only when the record loads and CustCrLine equals 1.
  ''' </summary>
  Private Function IsCustCrLineCheckingReq() As Boolean
    Try
      Dim objBankPara As New bBankParameters
      If objBankPara.GetRecord Then
        If objBankPara.CustCrLine = 1 Then
          IsCustCrLineCheckingReq = True
        End If
      End If
      objBankPara = Nothing

    Catch ex As Exception
      Throw LANVOVEXError(ex, "IsCustCrLineCheckingReq", g_modName)
    End Try
  End Function
  ''' <summary>
  ''' Hands the lookup straight to the data layer.
  ''' </summary>
  Public Function GetRecordByDepositAccount(ByVal mAcno As Double, ByVal mDepositNumber As Integer) As DataTable
    Try
      Dim obj As New dFDODActivationTable
      Return obj.GetRecordByDepositAccount(mAcno, mDepositNumber)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecordByDepositAccount", g_modName)
    End Try
  End Function
  Public Function MarkSetComplete()
    Try

    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetTotalAvailAmtFromCustCrLine", g_modName)
    End Try
  End Function
#Region "Properties ..."
  ''' <summary>
  ''' The properties are plain wrappers with no checks; PassReject reloads them from the stored
  ''' rows.
  ''' </summary>
  Public Property Acno() As Double
    Get
      Acno = mvarAcno
    End Get
    Set(ByVal Value As Double)
      mvarAcno = Value


    End Set
  End Property
  Public Property BankCrLineNo() As Short
    Get
      BankCrLineNo = mvarBankCrLineNo

    End Get
    Set(ByVal Value As Short)
      mvarBankCrLineNo = Value


    End Set
  End Property
  Public Property CustNo() As Integer
    Get
      CustNo = mvarCustNo

    End Get
    Set(ByVal Value As Integer)
      mvarCustNo = Value


    End Set
  End Property
  ''' <summary>
  ''' 1 takes the customer from the account's owner; 2 needs a third-party customer in CustNo.
  ''' </summary>
  Public Property FDODInd() As Short
    Get
      FDODInd = mvarFDODInd

    End Get
    Set(ByVal Value As Short)
      mvarFDODInd = Value


    End Set
  End Property


  ''' <summary>
  ''' Selects how ApplicableIntRate is derived: 1, 2 or 3 as laid out in isValidFDODActivationDTL.
  ''' </summary>
  Public Property InterestTypeInd() As Short
    Get
      InterestTypeInd = mvarInterestTypeInd

    End Get
    Set(ByVal Value As Short)
      mvarInterestTypeInd = Value


    End Set
  End Property


  ''' <summary>
  ''' Used as the applicable rate when InterestTypeInd is 3; PassReject loads it from FDODIntRate.
  ''' </summary>
  Public Property InterestRate() As Double
    Get
      InterestRate = mvarInterestRate

    End Get
    Set(ByVal Value As Double)
      mvarInterestRate = Value


    End Set
  End Property


  Public Property LimitNature() As Short
    Get
      LimitNature = mvarLimitNature

    End Get
    Set(ByVal Value As Short)
      mvarLimitNature = Value


    End Set
  End Property


  Public Property Remarks() As String
    Get
      Remarks = mvarRemarks

    End Get
    Set(ByVal Value As String)
      mvarRemarks = Value

    End Set
  End Property
  ''' <summary>
  ''' Filled from the bank credit line by isValidBankCrLine.
  ''' </summary>
  Public Property Margin() As Double
    Get
      Margin = mvarMargin
    End Get
    Set(ByVal Value As Double)
      mvarMargin = Value
    End Set
  End Property

  ''' <summary>
  ''' Drives FetchWorkingDate in the posting methods and the branch-level rate lookup.
  ''' </summary>
  Public Property BranchCode() As Integer
    Get
      BranchCode = mvarBranchCode
    End Get
    Set(ByVal Value As Integer)
      mvarBranchCode = Value


    End Set
  End Property
  Public Property LimitNo() As Integer
    Get
      LimitNo = mvarLimitNo

    End Get
    Set(ByVal Value As Integer)
      mvarLimitNo = Value
    End Set
  End Property
  ''' <summary>
  ''' During PassReject this holds the supervisor, so lien, limit and rate records carry the same
  ''' person as operator and supervisor.
  ''' </summary>
  Public Property Operator_Renamed() As Integer
    Get
      Operator_Renamed = mvarOperator
    End Get
    Set(ByVal Value As Integer)
      mvarOperator = Value
    End Set
  End Property
  Public Property LienFreezeInd() As Short
    Get
      LienFreezeInd = mvarLienFreezeInd
    End Get
    Set(value As Short)
      mvarLienFreezeInd = value
    End Set
  End Property
  Public Property SecurityCode() As Integer
    Get
      SecurityCode = mvarSecurityCode
    End Get
    Set(ByVal Value As Integer)
      mvarSecurityCode = Value
    End Set
  End Property

  ''' <summary>
  ''' Class-level date; each FDODData row carries its own LimitEffectiveDate, which is what the
  ''' posting methods read.
  ''' </summary>
  Public Property LimitEffectiveDate() As Object
    Get
      LimitEffectiveDate = mvarLimitEffectiveDate
    End Get
    Set(ByVal Value As Object)
      mvarLimitEffectiveDate = Value
    End Set
  End Property
#End Region

End Class
