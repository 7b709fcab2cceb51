' Validates a teller cash-GL posting for the daily transaction held in the class's fields, and
' offers thin query wrappers over the dDailytransactions data layer. The validation reads the
' operator, branch, currency, account, credit/debit nature, amount and transaction date from mvar
' fields. It appends failures to ErrorStr as "|"-terminated messages and teller-limit notices to
' WarningMessages, then returns whether the entry may proceed. The list methods pass their
' criteria straight through and turn a missing or empty table into Nothing, so callers must test
' for Nothing rather than zero rows. Every method rethrows any exception through LANVOVEXError,
' tagged with its own name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBConnect

Partial Public Class bDailyTransactions
	Inherits BusinessCommon

    ''' <summary>
    ''' Returns False when any blocking rule fails; warnings alone never change the result. Messages
    ''' accumulate, so callers should read ErrorStr after a False result and WarningMessages in
    ''' either case.
    ''' </summary>
    Private Function isValidTellerGLEntry() As Boolean
        Dim pTellerGLAcno As Double
        Dim pTellerCURRBAL, pMisctrnAmt As Decimal
        Dim plValid As Boolean
        Dim lAccs As bAccounts
        Dim oBankPara As bBankParameters
        Dim oSYSUSERS As dUsers
        Dim ouUsers As bUsers
        Dim oCashierAccounts As bCashierAccounts
        Dim odDailyTran As dDailytransactions
        Dim oTellerLimit As bTellerCashLimit
        Dim pTellerAmt As Decimal
        Try
            ' Valid by default: each failing branch below clears this flag and adds exactly one
            ' message.
            plValid = True
            oBankPara = New bBankParameters()
            ' The checks run when the teller GL entry flag is non-zero, and also when the bank
            ' parameter record cannot be read, so a missing record does not skip validation.
            If Not oBankPara.GetRecord() OrElse oBankPara.TellerGLAcEntryReqd <> 0 Then
                oSYSUSERS = New dUsers
                ouUsers = New bUsers
                If ouUsers.GetRecord(mvarOperator) Then
                    'Find the Teller GL Account Number
                    oCashierAccounts = New bCashierAccounts
                    ' If no cashier mapping exists for this branch, operator and currency,
                    ' pTellerGLAcno keeps its default of 0 and is caught by the next test.
                    If oCashierAccounts.GetRecord(mvarBranchCode, mvarOperator, mvarCurrencyCode) Then
                        pTellerGLAcno = oCashierAccounts.TellerGLAcNo
                    End If
                    ' Zero means no teller GL is configured. When the posted account equals the
                    ' operator's own teller GL, neither branch below runs and the entry is
                    ' accepted without balance checks.
                    If pTellerGLAcno = 0 Then
                        plValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0011") & "|"
                    ElseIf mvarAcNo <> pTellerGLAcno Then
                        'Check for Same TellerGLAcnoexists or not
                        If oSYSUSERS.CheckTellerGLAcnoExists(mvarAcNo) Then
                            ' The posted account is a teller GL account but not this operator's,
                            ' so the posting is rejected.
                            plValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0456") & "|"
                        Else
                            lAccs = New bAccounts
                            ' Loads the operator's teller GL account, not the posted account, so
                            ' the balance checks below apply to the teller's own cash position.
                            If lAccs.GetRecord(pTellerGLAcno, Nothing, 0, 0, True, True) Then
                                'If Credit Then checking available for clear balance for teller
                                If mvarCrDr = Enums.EnumClass.TransactionNatureEnum.enClCredit OrElse (oBankPara.TellerLimitmaintenance = YesNoEnum.Yes AndAlso Me.mvarCrDr = Enums.EnumClass.TransactionNatureEnum.enClDebit) Then
                                    'If GLPL the use of GLPL of BaseType
                                    If lAccs.BaseType = BaseTypes.GLPL Then
                                        ' The clear balance is read from whichever record type the
                                        ' account is based on.
                                        pTellerCURRBAL = lAccs.GLPL.ClearBalance
                                    Else
                                        pTellerCURRBAL = lAccs.AccountMaster.ClearBalance
                                    End If
                                    If oBankPara.TellerLimitmaintenance = YesNoEnum.Yes Then
                                        oTellerLimit = New bTellerCashLimit
                                        ' When the operator has no limit record, the limit
                                        ' warnings are skipped without any message.
                                        If oTellerLimit.GetRecord(mvarOperator, Nothing) Then
                                            ' The limit comparison works on the magnitude of the
                                            ' balance; a credit lowers it and a debit raises it.
                                            ' With a balance of -20000 and an amount of 5000, a
                                            ' credit gives 15000 and a debit gives 25000.
                                            pTellerAmt = Math.Abs(pTellerCURRBAL)
                                            If mvarCrDr = Enums.EnumClass.TransactionNatureEnum.enClCredit Then
                                                pTellerAmt = pTellerAmt - mvarAmount
                                            ElseIf mvarCrDr = Enums.EnumClass.TransactionNatureEnum.enClDebit Then
                                                pTellerAmt = pTellerAmt + mvarAmount
                                            End If
                                            pTellerAmt = Math.Round(pTellerAmt, 2)
                                            ' ExtraApproveLimit widens both bounds. With min 1000,
                                            ' max 50000 and extra 500, a warning appears below
                                            ' 500 or above 50500. The entry stays valid either
                                            ' way.
                                            If pTellerAmt < oTellerLimit.MinTellerLimit - oTellerLimit.ExtraApproveLimit Then
                                                WarningMessages = WarningMessages & _
                                                    String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0576"), (oTellerLimit.MinTellerLimit - oTellerLimit.ExtraApproveLimit).ToString("0.00"))
                                            ElseIf pTellerAmt > oTellerLimit.MaxTellerLimit + oTellerLimit.ExtraApproveLimit Then
                                                WarningMessages = WarningMessages & _
                                                     String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0577"), (oTellerLimit.MaxTellerLimit + oTellerLimit.ExtraApproveLimit).ToString("0.00"))
                                            End If
                                        End If
                                    End If

                                    'If this function is used in execution of approve 
                                    'Unauthorised transactions handling
                                    If mvarCrDr = Enums.EnumClass.TransactionNatureEnum.enClCredit Then
                                        odDailyTran = New dDailytransactions
                                        ' Adds the day's unauthorised amounts for this teller, so
                                        ' entries still awaiting approval count toward the balance
                                        ' before the credit is tested.
                                        pMisctrnAmt = odDailyTran.GetUnAuthoTellerAmount(mvarBranchCode, mvarOperator, mvarTrnDate)
                                        pTellerCURRBAL = pTellerCURRBAL + pMisctrnAmt
                                        ' Rejects the credit if it would take the adjusted balance
                                        ' above zero. Example: a clear balance of -1000 plus
                                        ' pending -200 gives -1200; a credit of 1000 leaves -200
                                        ' and passes, while 1300 gives 100 and fails.
                                        If pTellerCURRBAL + mvarAmount > 0 Then
                                            plValid = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0457") & "|"
                                        End If
                                    End If
                                End If
                            Else
                                'Teller GL Account is not found
                                plValid = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0458") & "|"
                            End If
                        End If
                    End If
                Else
                    plValid = False
                    ' Reached when no user record exists for the operator.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0459") & "|"
                End If
            End If
            ' References are released only on the normal path; an exception skips these lines.
            odDailyTran = Nothing
            lAccs = Nothing
            oSYSUSERS = Nothing
            ouUsers = Nothing
            oBankPara = Nothing
            oTellerLimit = Nothing
        Catch ex As Exception
            ' Wraps the error with the method and module names before passing it to the caller.
            Throw LANVOVEXError(ex, "isValidTellerGLEntry", g_modName)
        End Try
        ' Placed after the Try block, so it is reached only when no exception was raised.
        Return plValid
    End Function
    ''' <summary>
    ''' Returns the data layer's table for the branch and date unchanged, without the
    ''' empty-to-Nothing conversion that the list methods apply.
    ''' </summary>
    Public Function GetTellerPosition(ByVal pBranchCode As Integer, ByVal PDate As Object) As DataTable
        Dim odDailyTran As dDailytransactions
        Try
            odDailyTran = New dDailytransactions
            Return odDailyTran.GetTellerPosition(pBranchCode, PDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerPosition", g_modName)
        Finally
            odDailyTran = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards every criterion to the data layer in the same order. The optional ones default to
    ''' 0, an empty string or the default date, and the data layer decides how each acts as a
    ''' filter.
    ''' </summary>
    Public Function GetListBySpecificCriteria _
    (ByVal pAutoNo As Integer, ByVal pTrnDate As Object _
    , ByVal pBranchCode As Integer, ByVal pWorkingDate As Object _
    , Optional ByVal pCurrencyCode As String = "" _
    , Optional ByVal pAcNo As Long = 0 _
    , Optional ByVal pCrDr As Short = 0 _
    , Optional ByVal pAmount As Decimal = 0.0 _
    , Optional ByVal pBatchNumber As Long = 0 _
    , Optional ByVal pScrollId As Long = 0 _
    , Optional ByVal pCheckTrnCode As Short = 0 _
    , Optional ByVal ptoTrnDate As Date = #12:00:00 AM# _
    , Optional ByVal ptoBranchCode As Integer = 0) As DataTable
        Dim lResults As DataTable
        Dim odDailyTran As dDailytransactions
        ' Placeholder only: it is replaced by the data-layer result, and an empty table is never
        ' returned.
        lResults = New DataTable
        Try
            odDailyTran = New dDailytransactions
            lResults = odDailyTran.GetListBySpecificCriteria _
            (pAutoNo, pTrnDate, pBranchCode _
            , pWorkingDate, pCurrencyCode, pAcNo, pCrDr _
            , pAmount, pBatchNumber, pScrollId, pCheckTrnCode, ptoTrnDate, ptoBranchCode)
            If Not lResults Is Nothing Then
                ' Under Option Strict Off the row count converts to Boolean: any non-zero count
                ' returns the table, and zero falls through to Nothing.
                If lResults.Rows.Count Then
                    Return lResults
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListBySpecificCriteria", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as GetListBySpecificCriteria, but it filters by one search indicator and value.
    ''' </summary>
    Public Function GetListBasedOnSearchCriteria _
    (ByVal pAutoNo As Integer, ByVal pTrnDate As Object _
    , ByVal pBranchCode As Integer, ByVal pWorkingDate As Object _
    , ByVal pSearchInd As Short, ByVal pSearchValue As String _
    , Optional ByVal pCurrencyCode As String = "") As DataTable
        Dim lResults As DataTable
        Dim odDailyTran As dDailytransactions
        lResults = New DataTable
        Try
            odDailyTran = New dDailytransactions
            lResults = odDailyTran.GetListBasedOnSearchCriteria _
            (pAutoNo, pTrnDate, pBranchCode _
            , pWorkingDate, pSearchInd, pSearchValue, pCurrencyCode)
            If Not lResults Is Nothing Then
                ' As above, a zero row count falls through and the caller receives Nothing.
                If lResults.Rows.Count Then
                    Return lResults
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListBasedOnSearchCriteria", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Takes the previous and the current search indicator/value pairs and forwards both to the
    ''' data layer; an empty outcome also becomes Nothing.
    ''' </summary>
    Public Function GetFinalListForSearchCriteria _
    (ByVal pAutoNo As Integer, ByVal pTrnDate As Object _
    , ByVal pBranchCode As Integer, ByVal pWorkingDate As Object _
    , ByVal pOldSearchInd As Short, ByVal pOldSearchValue As String _
    , ByVal pSearchInd As Short, ByVal pSearchValue As String _
    , Optional ByVal pCurrencyCode As String = "") As DataTable
        Dim lResults As New DataTable
        ' Constructed at declaration, outside the Try, so an exception from the constructor
        ' reaches the caller without the LANVOVEXError wrapping.
        Dim odDailyTran As New dDailytransactions
        Try
            lResults = odDailyTran.GetFinalListForSearchCriteria _
            (pAutoNo, pTrnDate, pBranchCode _
            , pWorkingDate, pOldSearchInd, pOldSearchValue, pSearchInd, pSearchValue, pCurrencyCode)
            If Not lResults Is Nothing Then
                If lResults.Rows.Count Then
                    Return lResults
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFinalListForSearchCriteria", g_modName)
        End Try
    End Function
End Class
