' Business logic for clearing transactions. It passes clearing list queries to the data layer and
' fills readable type and status descriptions into search results. It checks first-entry and
' new-account-period credits against account-type settings, appending "|"-terminated messages to
' ErrorStr. It also adjusts loan, recurring-deposit and disbursement records when clearing credits
' are posted, deleted or returned. These methods read instance properties such as Acno, Amount,
' ValueDate, ValueAuto and the LoanRec* values; setLoanRecValues fills the LoanRec* values, and
' the loan shadow updates read them afterwards.
#Region "Imports"
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region
Partial Public Class bClearingTransactions
    Inherits BusinessCommon

#Region "Public Into String"

#End Region
#Region "Internal Variable Declerations"



#End Region
#Region "General Insulating Methods"
#Region "various search methods"
    'purpose : to get list of records satisfying critiria
    '          which are passed given branch
    '          and dates. Applicable to Credits and Returns
    '          only. Debits are inlcuded seperately in Inward Clg Beta area
    '          If user demands search for the records which match the given 
    '          cheq.no also then gAllowChkNoSearch is true and cheq.no
    '          will be passed. Otherwise, 0 will be passed to DL layer and 
    '          no check for cheq.no will be made in DL layer
    Public Function GetListForSpecifiedCritierias(ByVal lgBranchCode As Integer,
                                                  ByVal vFDate As Object,
                                                  ByVal vTDate As Object,
                                                  ByVal lgChqNo As Integer,
                                                  ByVal crFAmount As Decimal,
                                                  ByVal crTAmount As Decimal,
                                                  ByVal iClgBk As Short,
                                                  ByVal iClgBr As Short) As DataTable
        Dim objClearingTrans As dClearingTransactions
        Dim objRow As DataRow

        Try
            objClearingTrans = New dClearingTransactions

            ' The data layer does all the filtering. This method only writes the display columns
            ' clgdesc and StatDesc into the returned rows in place, so the table must already have
            ' both columns or the DataRow indexer throws.
            Dim dt As DataTable = objClearingTrans.GetListForSpecifiedCritierias(lgBranchCode,
                                                                                 vFDate,
                                                                                 vTDate,
                                                                                 lgChqNo,
                                                                                 crFAmount,
                                                                                 crTAmount,
                                                                                 iClgBk,
                                                                                 iClgBr)
            ' With zero rows the function result is never assigned, so the caller receives Nothing
            ' instead of an empty table.
            If dt.Rows.Count > 0 Then
                For Each objRow In dt.Rows
                    ' ClgType values 1 to 6 map to fixed labels. Any other value leaves clgdesc as
                    ' the data layer returned it.
                    If objRow("ClgType") = 1 Then
                        objRow("clgdesc") = "Normal"
                    ElseIf objRow("ClgType") = 2 Then
                        objRow("clgdesc") = "Second"
                    ElseIf objRow("ClgType") = 3 Then
                        objRow("clgdesc") = "High Value"
                    ElseIf objRow("ClgType") = 4 Then
                        objRow("clgdesc") = "Instrument"
                    ElseIf objRow("ClgType") = 5 Then
                        objRow("clgdesc") = "Special"
                    ElseIf objRow("ClgType") = 6 Then
                        objRow("clgdesc") = "Returned"
                    End If
                    ' The return flag is checked after the type mapping so that it overrides it.
                    ' For example, a row with ClgType 1 and ReturnIndicator 1 shows "Returned",
                    ' not "Normal".
                    If objRow("ReturnIndicator") = 1 Then
                        objRow("clgdesc") = "Returned"
                    End If

                    ' Only statuses 0, 2 and 3 get a label. A status of 1 or any other value keeps
                    ' whatever StatDesc the query supplied.
                    If objRow("Status") = 0 Then
                        objRow("StatDesc") = "Booked"
                    ElseIf objRow("Status") = 2 Then
                        objRow("StatDesc") = "Pending"
                    ElseIf objRow("Status") = 3 Then
                        objRow("StatDesc") = "Credited"
                    End If
                Next
                GetListForSpecifiedCritierias = dt
            End If
        Catch ex As Exception
            ' Every failure is wrapped with the method name and gModuleName and rethrown, so
            ' callers see one exception type. The Finally block still releases the data-layer
            ' object.
            Throw LANVOVEXError(ex, "GetListForSpecifiedCritierias", gModuleName)
        Finally
            objClearingTrans = Nothing
        End Try
    End Function
#End Region
#Region "find out return charges to be levied"
    'Purpose :  function to calculate return charges
    '           based on responses given by user in various
    '           screens

    Private Function GetReturnCharges(ByVal dblAcNo As Double,
                                      ByVal lgBranchCode As Integer,
                                      ByVal crAmount As Decimal,
                                      ByRef dblPLChgAcno As Double,
                                      ByVal pRetPattern As String,
                                      ByVal pRetSubPattern As String) As Decimal
        Dim objChgCalc As bChargeCalc
        Dim vClosingDate As Object

        Try
            objChgCalc = New bChargeCalc
            vClosingDate = FetchWorkingDate(lgBranchCode)
            ' The charge comes entirely from bChargeCalc, based on the account, the return pattern
            ' and the sub-pattern. crAmount is given for both amount arguments. dblPLChgAcno is
            ' forwarded unchanged, and because it is ByRef here, any value that call writes into
            ' it by reference flows back to this method's caller.
            GetReturnCharges = objChgCalc.GetRunTimeChgForPatternSubPattern(dblAcNo,
                                                                            11,
                                                                            pRetPattern,
                                                                            pRetSubPattern,
                                                                            dblPLChgAcno,
                                                                            crAmount,
                                                                            crAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReturnCharges", gModuleName)
        Finally
            objChgCalc = Nothing
        End Try
    End Function
#End Region
#Region "Get Cleaning Status City-WISE"
    Public Function GetClearingStatusListCityWise(ByVal vrClgDate As Object,
                                                  ByVal intClgTp As Short,
                                                  ByVal intCityCode As Short) As DataTable
        Dim objClg As dClearingTransactions
        Try
            objClg = New dClearingTransactions
            ' A plain pass-through: the table comes back exactly as the data layer built it, with
            ' no description columns filled in, unlike the specified-criteria search.
            Dim dt As DataTable = objClg.GetClearingStatusListCityWise(vrClgDate, intClgTp, intCityCode)
            GetClearingStatusListCityWise = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearingStatusListCityWise", gModuleName)
        Finally
            objClg = Nothing
        End Try
    End Function
#End Region
#Region "Get Clearing Status Branch WISE"
    Public Function GetClearingStatusListBrWise(ByVal vrClgDate As Object,
                                                ByVal intClgTp As Short,
                                                ByVal intCityCode As Short) As DataTable
        Dim objClg As dClearingTransactions
        Try
            objClg = New dClearingTransactions
            ' Takes the same arguments as the city-wise list. The third argument, named
            ' intCityCode, is forwarded unchanged to the branch-wise query.
            Dim dt As DataTable = objClg.GetClearingStatusListBrWise(vrClgDate, intClgTp, intCityCode)
            GetClearingStatusListBrWise = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearingStatusListBrWise", gModuleName)
        Finally
            objClg = Nothing
        End Try
    End Function
#End Region
#Region "Change Clearing Cheque Type"
    ' this function is used to get all the records of clearing cheques
    ' which are to be marked by passing the branch code, clearing type,clearing date,
    ' start record number &end record number.
    Public Function GetListToChangeClearingType(ByVal lgBranchCode As Integer,
                                                   ByVal intClgType As Short,
                                                   ByVal vrClgDate As Object,
                                                   ByVal lgStRecNo As Integer,
                                                   ByVal lgEndRecNo As Integer) As DataTable
        Dim objClearingTrans As dClearingTransactions
        Try
            objClearingTrans = New dClearingTransactions
            ' The start and end record numbers limit which of the branch's records for that
            ' clearing type and date the data layer returns.
            Dim dt As DataTable = objClearingTrans.GetListToChangeClearingType(lgBranchCode,
                                                                               intClgType,
                                                                               vrClgDate,
                                                                               lgStRecNo,
                                                                               lgEndRecNo)
            GetListToChangeClearingType = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToChangeClearingType", gModuleName)
        Finally
            objClearingTrans = Nothing
        End Try
    End Function

    ' This function is used to mark the records selected.
    ' It calls the function of the DL layer, which updates the value of ClgType
    Public Function MarkClearingTypeChange(ByVal lgBranchCode As Integer,
                                           ByVal intOldClgType As Short,
                                           ByVal intNewClgType As Short,
                                           ByVal vrClgDate As Object,
                                           ByVal strAutoNos As String) As Boolean
        Dim arrAutoNos, strAut As Object
        Dim count As Integer

        ' Empty input puts Msg0371 in ErrorStr and returns False without touching any record.
        If strAutoNos = "" Then
            MarkClearingTypeChange = False
            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0371")
            Exit Function
        End If
        MarkClearingTypeChange = True
        ' Entries are separated by "|", and only the text before "^" in each entry is used, read
        ' through Val as the record number. The loop stops one short of UBound, so the input is
        ' expected to end with "|". For example, "101^A|102^B|" splits into three parts (UBound
        ' 2), and records 101 and 102 are processed.
        arrAutoNos = Split(strAutoNos, "|")
        For count = 0 To UBound(arrAutoNos) - 1
            strAut = Split(arrAutoNos(count), "^")
            ' Records that GetRecord cannot find for that date and branch are skipped. For each
            ' one found, ClgType is set to the new type and written back as an update. The
            ' function returns the result of the last update performed, or True if none was found.
            If GetRecord(Val(strAut(0)), vrClgDate, lgBranchCode) Then
                ClgType = intNewClgType
                MarkClearingTypeChange = InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Next
    End Function
    Private Function MarkNarrationRemarks(ByVal lgDlyAuto As Integer,
                                      ByVal lgDlyBr As Integer,
                                      ByVal vrTrnDate As Object,
                                      ByVal lgOpr As Integer,
                                      ByVal strRemarks As String) As Boolean
        Dim objTrnMemo As bTrnMemoDetails
        Try
            objTrnMemo = New bTrnMemoDetails

            ' Each call inserts a new memo row carrying the branch, daily auto number, transaction
            ' date, operator and remarks. It never updates an existing memo.
            With objTrnMemo
                .BranchCode = lgDlyBr
                .DailyAuto = lgDlyAuto
                .TrnDate = vrTrnDate
                .OperatorID = lgOpr
                .Remarks = strRemarks
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkNarrationRemarks", gModuleName)
        Finally
            objTrnMemo = Nothing
        End Try
    End Function
#End Region
#Region "Update Loan Details , during credit (normal) clearing posting or Deletion of resulted trn"
    'purpose : this function to update trn loan details table during Clearing Credit Posting,

    Private Function UpdateTrnLoanDetails(ByVal iClgPost As ClearingPostCreditEnum) As Boolean
        Dim objTrnLoanDetails As bTrnLoanDetails
        Try
            ' The result defaults to True. For any posting kind other than normal credit posting,
            ' or when objDlyPost is Nothing, nothing is written and True is returned.
            UpdateTrnLoanDetails = True
            objTrnLoanDetails = New bTrnLoanDetails
            If iClgPost = ClearingPostCreditEnum.gNormalCreditClgPosting Then

                With objTrnLoanDetails
                    .Acno = Acno
                    .BranchCode = BranchCode
                    .TrnDate = ValueDate
                    .DailyAuto = ValueAuto
                    .RecPrinciple = LoanRecPrinciple
                    .RecCharges = LoanRecCharges
                    .RecInterest = LoanRecInterest
                    .RecPenal = LoanRecPenal
                    ' The loan details are reached through the posting object's Accounts, which is
                    ' created on demand so that the lookup below has an object to call.
                    If Not objDlyPost Is Nothing Then
                        If objDlyPost.Accounts Is Nothing Then
                            objDlyPost.Accounts = New bAccounts
                        End If
                        If objDlyPost.Accounts.LoanDetails.GetRecord(Acno) Then
                            With objDlyPost.Accounts.LoanDetails
                                ' Each shadow amount is reduced by the matching recovered amount.
                                ' For example, a shadow principal of 5000 with LoanRecPrinciple
                                ' 1200 becomes 3800.
                                .ShadowPrinciple = .ShadowPrinciple - LoanRecPrinciple
                                .ShadowCharges = .ShadowCharges - LoanRecCharges
                                .ShadowInterest = .ShadowInterest - LoanRecInterest
                                .ShadowPenal = .ShadowPenal - LoanRecPenal
                                UpdateTrnLoanDetails = .InsertUpdateRecord(DataUpdateEnum.Update)
                            End With
                        End If
                        ' The transaction loan row is inserted even when no loan details record
                        ' was found for Acno. Its result replaces the update result, so the return
                        ' value reflects the insert only.
                        UpdateTrnLoanDetails = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTrnLoanDetails", gModuleName)
        Finally
            objTrnLoanDetails = Nothing
        End Try
    End Function
    'Purpose : Function to update loan details, during deletion of transactions
    '          when loan a/c is credited val in the case of clg credits
    Private Function DeleteLoanDetails() As Boolean
        Dim objLoanDetails As bLoanDetails

        Try
            ' The result defaults to True, and nothing changes unless setToDelete is True.
            DeleteLoanDetails = True
            objLoanDetails = New bLoanDetails
            If setToDelete = True Then
                ' Applies the same shadow subtraction as normal credit posting, but through a
                ' freshly created bLoanDetails instead of the posting object's Accounts.
                If objLoanDetails.GetRecord(Acno) Then
                    With objLoanDetails
                        .ShadowPrinciple = .ShadowPrinciple - LoanRecPrinciple
                        .ShadowCharges = .ShadowCharges - LoanRecCharges
                        .ShadowInterest = .ShadowInterest - LoanRecInterest
                        .ShadowPenal = .ShadowPenal - LoanRecPenal
                        DeleteLoanDetails = .InsertUpdateRecord(DataUpdateEnum.Update)
                    End With
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteLoanDetails", gModuleName)
        Finally
            objLoanDetails = Nothing
        End Try
    End Function
#End Region
#Region "save all overriden for clg transactions"
    Public Function SaveAll() As Boolean
        Try
            ' Performs no saving and returns True in every case.
            SaveAll = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Function
#End Region
#Region "Clg Type Desp"
    Private Function GetClearingTypeDescr(ByVal intClgType As Short) As String
        ' Clearing types outside 1 to 6 return an empty string.
        Dim strClgTypeDescr As String = ""

        Try
            If intClgType = 1 Then strClgTypeDescr = "Normal"
            If intClgType = 2 Then strClgTypeDescr = "Second"
            If intClgType = 3 Then strClgTypeDescr = "High Value"
            If intClgType = 4 Then strClgTypeDescr = "Instrument"
            If intClgType = 5 Then strClgTypeDescr = "Special"
            ' Type 6 reads "Return" here, while the search list labels the same type "Returned".
            If intClgType = 6 Then strClgTypeDescr = "Return"
            Return strClgTypeDescr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearingTypeDescr", gModuleName)
        End Try
    End Function
#End Region
#Region "check trn is of another city"
    'Purpose : function to check whether the given  a/c no belongs to
    '          same or different city
    '          according to which TransitFlag will be set
    '          when clg trns are entered through current branch
    '          relevant only to credit trns 
    '          evaluates to true if the trn is of other city, and to false if it is of same one
    Private Function IsTrnOfOtherCity(ByVal pAcNo As Double, ByVal pBranchId As Integer) As Boolean
        Dim lBranchCityId As Short
        Dim pTrnAcBrId As Short
        Try

            ' Compares the city of the entering branch with the city of the account's branch. The
            ' result stays False when the two match.
            lBranchCityId = getBranchCityId(pBranchId)
            ' The account's branch is taken from the first four characters of the account number
            ' as text. For example, 1234000567 gives "1234", which is looked up as branch 1234.
            pTrnAcBrId = getBranchCityId(Val(Mid(pAcNo, 1, 4)))
            If lBranchCityId <> pTrnAcBrId Then IsTrnOfOtherCity = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrnOfOtherCity", gModuleName)
        End Try
    End Function
#End Region
#Region "isvalid for the First Entry of the a/c"
    Private Function IsFirstTrnEntryofTheAc(ByVal dblAcNo As Double) As Boolean
        Dim objdDlyTrns As dDailytransactions
        Dim objAcMast As bAccounts

        Try
            objdDlyTrns = New dDailytransactions
            objAcMast = New bAccounts

            ' An account that cannot be found is never treated as a first entry.
            If Not objAcMast.GetRecord(dblAcNo) Then
                IsFirstTrnEntryofTheAc = False
                Exit Function
            End If
            If Not objAcMast Is Nothing Then
                If Not objAcMast.AccountMaster Is Nothing Then
                    ' Any recorded last operation date rules out a first entry. Only when that
                    ' date is null does the daily-transactions data layer decide.
                    If Not IsDateNull(objAcMast.AccountMaster.LastOperationDate) Then
                        IsFirstTrnEntryofTheAc = False
                        Exit Function
                    End If
                End If
            End If
            IsFirstTrnEntryofTheAc = objdDlyTrns.IsFirstTrnEntryofTheAc(dblAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFirstTrnEntryofTheAc", gModuleName)
        Finally
            objdDlyTrns = Nothing
        End Try

    End Function
#End Region
#Region "Check trn validity"
    Private Function isTrnValidForFirstEntry(ByVal intAcType As Short, ByVal crTrnAmount As Decimal, ByVal pCurrencyCode As String) As Boolean
        Dim objAcType As bAccountType

        ' The result defaults to True. Each rejection appends its message followed by "|", so
        ' ErrorStr builds up a "|"-separated list across checks.
        isTrnValidForFirstEntry = True
        Try
            objAcType = New bAccountType
            If objAcType.GetRecord(intAcType, pCurrencyCode) Then
                ' When first-entry clearing is allowed, the amount must be at least
                ' MinFirstEntryClgAmt. For example, with a minimum of 500, an amount of 499.99 is
                ' rejected with Msg0372 and 500 passes.
                If objAcType.FirstEntryClgAllowed = 1 Then
                    If crTrnAmount < objAcType.MinFirstEntryClgAmt Then

                        isTrnValidForFirstEntry = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0372") & "|"
                    End If
                ElseIf objAcType.FirstEntryClgAllowed = 0 Or
                        objAcType.FirstEntryCashAllowed = 1 Or
                        objAcType.FirstEntryTrfAllowed = 1 Then
                    ' Reached when first-entry clearing is 0, or when the type allows first-entry
                    ' cash or transfer. A FirstEntryClgAllowed value other than 0 or 1, with
                    ' neither cash nor transfer flagged 1, passes without a message.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0642") & "|"
                    isTrnValidForFirstEntry = False

                End If
            Else
                ' A missing account type rejects the entry, and Msg0373 is appended with a
                ' trailing "|".
                isTrnValidForFirstEntry = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0373") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidForFirstEntry", gModuleName)
        Finally
            objAcType = Nothing
        End Try
    End Function
    Private Function isTrnValidDuringNewAcPeriod(ByVal intAcType As Short, ByVal crAmount As Decimal, ByVal pCurrencyCode As String) As Boolean
        Dim objAcType As bAccountType

        ' The result defaults to True, and an account type that cannot be found passes without any
        ' message.
        isTrnValidDuringNewAcPeriod = True
        Try
            objAcType = New bAccountType
            If objAcType.GetRecord(intAcType, pCurrencyCode) Then
                ' The comparison is strict. With CrOtherLimit 10000, a credit of 10000 passes and
                ' 10000.01 is rejected with Msg0374.
                If crAmount > objAcType.CrOtherLimit Then
                    isTrnValidDuringNewAcPeriod = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0374") & "|"
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidDuringNewAcPeriod", gModuleName)
        Finally
            objAcType = Nothing
        End Try
    End Function
    Private Function isNewAcPeriod() As Boolean
        Dim objAcMast As bAccounts
        Dim intParamDays As Integer

        Try
            objAcMast = New bAccounts
            ' The account is looked up by the instance's Acno and DepositNumber. If it is missing,
            ' or its opening date is null or not a date, the result stays False.
            If objAcMast.GetRecord(Acno, DepositNumber) Then
                With objAcMast
                    If Not IsDBNull(.OpeningDate) AndAlso IsDate(.OpeningDate) Then
                        ' Counts calendar days from opening to TrnDate, inclusive of the limit. An
                        ' account opened 30 days before TrnDate, with NewAccountPeriod 30, is
                        ' still in its new period. WarningMessages is replaced, not appended to,
                        ' before True is returned.
                        intParamDays = DateDiff(DateInterval.Day, .OpeningDate, TrnDate)
                        If intParamDays <= .AccountType.NewAccountPeriod Then
                            WarningMessages = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0375")

                            isNewAcPeriod = True
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isNewAcPeriod", gModuleName)
        Finally
            objAcMast = Nothing
        End Try
    End Function
#End Region
#Region "get selfbankcode from CityMaster"
    Public Function getSelfBankCode(ByVal intCityCode As Short) As Short
        Dim objCities As dCities
        Dim dt As DataTable

        Try
            objCities = New dCities
            ' Returns 0, the Short default, when the city is not found or its SelfBankCode is
            ' null.
            dt = objCities.GetRecord(intCityCode)
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("SelfBankCode")) Then
                    getSelfBankCode = dt.Rows(0)("SelfBankCode")
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSelfBankCode", gModuleName)
        Finally
            dt = Nothing
            objCities = Nothing
        End Try
    End Function
#End Region
#Region "Adjust Loan return effects"
    Private Function LoanReturnEffects() As Boolean
        Dim objLoanDetails As bLoanDetails
        Dim objTrnLoanDetails As bTrnLoanDetails

        Try
            objTrnLoanDetails = New bTrnLoanDetails
            objLoanDetails = New bLoanDetails
            ' Looks up the transaction loan row by ValueDate, ValueAuto and BranchCode, the same
            ' values UpdateTrnLoanDetails wrote as TrnDate, DailyAuto and BranchCode. It then
            ' marks that row with status 1.
            If objTrnLoanDetails.GetRecord(ValueDate, ValueAuto, BranchCode) Then
                objTrnLoanDetails.Status = 1
                If objTrnLoanDetails.InsertUpdateRecord(DataUpdateEnum.Update) Then
                    If objLoanDetails.GetRecord(Acno) Then
                        With objLoanDetails
                            ' DueCharges is replaced by ReturnCharges, not added to it. The
                            ' function returns True only when both lookups and both updates
                            ' succeed; otherwise the default False stands.
                            .DueCharges = ReturnCharges
                            LoanReturnEffects = .InsertUpdateRecord(DataUpdateEnum.Update)
                        End With
                    End If
                End If
            End If
            ' The objects are released here, inside Try, rather than in a Finally block.
            objTrnLoanDetails = Nothing
            objLoanDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanReturnEffects", gModuleName)
        End Try
    End Function
#End Region
#Region "Adjust R.D.Installment Reversal Due to R.D  Account Return"
    Private Function ReverseRDInstlEffects() As Boolean
        Dim objDepmast As bDepositMaster

        Try
            objDepmast = New bDepositMaster

            ' The recurring-deposit reversal for the returned amount and its charges is done
            ' entirely by bDepositMaster, and its result is returned directly.
            ReverseRDInstlEffects = objDepmast.MarkRDInstallmentReversal(Acno, DepositNumber, ValueDate, Amount, ReturnCharges)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseRDInstlEffects", gModuleName)
        Finally
            objDepmast = Nothing
        End Try
    End Function
#End Region
#Region "set the value to Loan Rec. variables according to Call report pattern"
    Private Function setLoanRecValues() As Boolean
        Dim objLoanDet As bLoanDetails
        Dim intCnt As Short
        Dim sRepPat As String
        Dim objAct As bAccountType
        Dim crLoanRec As Decimal
        Dim crPrinDue As Decimal
        Dim crIntDue As Decimal
        Dim crChgDue As Decimal
        Dim crPenalDue As Decimal
        Dim crSIntDue As Decimal
        Dim crSChgDue As Decimal
        Dim crSPenalDue As Decimal
        Dim crPrinRec As Decimal
        Dim crChgRec As Decimal
        Dim crIntRec As Decimal
        Dim crPenalRec As Decimal
        Dim crPrin As Decimal
        Dim crInt As Decimal
        Dim crChg As Decimal
        Dim crPenal As Decimal
        Dim crShadowPrin As Decimal
        Dim crShadowChg As Decimal
        Dim crShadowInt As Decimal
        Dim crShadowPenal As Decimal
        Dim crDueAmt As Decimal
        Dim crShDueAmt As Decimal

        Try
            objLoanDet = New bLoanDetails
            ' The allocation order comes from the instance's LoanRepPattern, then from the account
            ' type's pattern, and finally defaults to "1234".
            If LoanRepPattern = "" Then
                objAct = New bAccountType
                If objAct.GetRecord(AcType, CurrencyCode) Then
                    LoanRepPattern = objAct.LoanRepPattern
                End If
            End If
            If LoanRepPattern = "" Then
                LoanRepPattern = "1234"
            End If

            ' If no loan details exist for Acno, none of the LoanRec* values is assigned.
            If objLoanDet.GetRecord(Acno) Then
                crLoanRec = Amount
                With objLoanDet
                    crPrinDue = .DuePrinciple
                    crIntDue = .DueInterest
                    crChgDue = .DueCharges
                    crPenalDue = .DuePenal
                    crSChgDue = .DueSilentCharges
                    crSIntDue = .DueSilentInterest
                    crSPenalDue = .DueSilentPenal
                    crPrinRec = .RecPrinciple
                    crIntRec = .RecInterest
                    crChgRec = .RecCharges
                    crPenalRec = .RecPenal
                    crShadowPrin = .ShadowPrinciple
                    crShadowChg = .ShadowCharges
                    crShadowInt = .ShadowInterest
                    crShadowPenal = .ShadowPenal

                    crDueAmt = crPrinDue + crIntDue + crChgDue + crPenalDue + crSChgDue + crSIntDue + crSPenalDue
                    crShDueAmt = crPrinRec + crIntRec + crChgRec + crPenalRec + crShadowChg + crShadowInt + crShadowPenal + crShadowPrin
                    ' Outstanding per component is due minus already recovered. For example,
                    ' DuePrinciple 5000 with RecPrinciple 4500 leaves 500.
                    crPrin = crPrinDue - crPrinRec
                    crInt = crIntDue - crIntRec
                    crChg = crChgDue - crChgRec
                    crPenal = crPenalDue - crPenalRec
                End With

                ' The pattern is used only while principal is still outstanding. Otherwise the
                ' whole Amount is credited to principal.
                If crPrin > 0 Then
                    ' A pattern whose length is not exactly four assigns nothing at all.
                    If Len(LoanRepPattern) = 4 Then
                        For intCnt = 1 To 4
                            If crLoanRec = 0 Then
                                Exit For
                            End If
                            ' Digits are read left to right: 1 is principal, 2 interest, 3
                            ' charges, 4 penal. For example, Amount 1000, pattern "2134", and
                            ' outstanding interest 300, principal 500, charges 100, penal 50 give
                            ' interest 300, principal 500, charges 100 and penal 50, with 50 left
                            ' over.
                            sRepPat = Mid(LoanRepPattern, intCnt, 1)
                            If sRepPat = "1" Then
                                ' When a component's outstanding amount covers the rest of the
                                ' amount, the rest goes there and the method ends. Components not
                                ' reached keep whatever values they already had, because this
                                ' method never resets them.
                                If crPrin >= crLoanRec Then
                                    LoanRecPrinciple = crLoanRec
                                    Exit Function
                                Else
                                    crLoanRec = crLoanRec - crPrin
                                    LoanRecPrinciple = crPrin
                                End If

                            End If
                            If sRepPat = "2" Then
                                If crInt >= crLoanRec Then
                                    LoanRecInterest = crLoanRec
                                    Exit Function
                                Else
                                    crLoanRec = crLoanRec - crInt
                                    LoanRecInterest = crInt
                                End If

                            End If

                            If sRepPat = "3" Then
                                If crChg >= crLoanRec Then
                                    LoanRecCharges = crLoanRec
                                    Exit Function
                                Else
                                    crLoanRec = crLoanRec - crChg
                                    LoanRecCharges = crChg
                                End If

                            End If
                            If sRepPat = "4" Then
                                If crPenal >= crLoanRec Then
                                    LoanRecPenal = crLoanRec
                                    Exit Function
                                Else
                                    crLoanRec = crLoanRec - crPenal
                                    LoanRecPenal = crPenal
                                End If

                            End If
                        Next
                        ' Whatever remains after all four components is added on top of principal.
                        ' In the example above, the leftover 50 makes LoanRecPrinciple 550.
                        If crLoanRec > 0 Then
                            LoanRecPrinciple = LoanRecPrinciple + crLoanRec
                        End If

                    End If
                Else
                    LoanRecPrinciple = Amount
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "setLoanRecValues", gModuleName)
        Finally
            objAct = Nothing
            objLoanDet = Nothing
        End Try
    End Function

#End Region

    Private Function MarkUsedAmountInDisbSchd(ByVal intInd As Short) As Boolean
        Dim objDisb As bDisbursementSchedule

        Try
            objDisb = New bDisbursementSchedule
            MarkUsedAmountInDisbSchd = True
            ' An indicator of 1 records Amount as used in the disbursement schedule on TrnDate,
            ' and 2 reverses it. Any other value makes no call and returns True.
            If intInd = 1 Then
                MarkUsedAmountInDisbSchd = objDisb.UpdateUsedAmountInSchd(Acno, TrnDate, Amount)
            ElseIf intInd = 2 Then
                MarkUsedAmountInDisbSchd = objDisb.ReverseUsedAmtInSchd(Acno, TrnDate, Amount)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkUsedAmountInDisbSchd", gModuleName)
        Finally
            objDisb = Nothing
        End Try
    End Function


#End Region

#Region "Trn Deletion/Correction"
    ' Name          : GetListForTrnCorrection_Deletion
    ' Purpose       : To get list of clg trns which are to be displayed on
    '                    trncorrection screen
    Public Function GetListForTrnCorrection_Deletion(ByVal iInd As Short,
                                                     ByVal pTrnDate As Object,
                                                     ByVal pBranchId As Integer,
                                                     ByVal pFromNode As Integer,
                                                     ByVal pToNode As Integer,
                                                     ByVal pFromRecNo As Integer,
                                                     ByVal pToRecNo As Integer,
                                                     ByVal pFromAmt As Decimal,
                                                     ByVal pToAmt As Decimal,
                                                     Optional ByVal pChequeNumber As Long = 0) As DataTable
        Dim objClgCorr As dClearingTransactions
        Dim dt As DataTable

        Try
            objClgCorr = New dClearingTransactions
            ' A pass-through to the data layer, which interprets iInd and the node, record and
            ' amount ranges. When pChequeNumber is omitted it is sent as 0.
            dt = objClgCorr.GetListForTrnCorrection_Deletion(iInd, pTrnDate, pBranchId,
                                                             pFromNode, pToNode,
                                                             pFromRecNo, pToRecNo,
                                                             pFromAmt, pToAmt,
                                                             pChequeNumber)
            GetListForTrnCorrection_Deletion = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTrnCorrection_Deletion", gModuleName)
        Finally
            objClgCorr = Nothing
        End Try
    End Function

#End Region


End Class
