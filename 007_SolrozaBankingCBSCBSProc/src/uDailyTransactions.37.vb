' Validation and posting helpers for daily transactions. The two validation functions record a
' refusal by appending a resource message and "|" to ErrorStr and returning False, so callers can
' collect several reasons before rejecting a voucher. Pointer-transaction upkeep follows the
' voucher's TrnProcessType: a new voucher copies its own keys into PointerTrans and saves it, and
' a deletion removes its batch's entries through DeletePointerTrans. AddRecToTDSMaster builds a
' TDS master row from a deposit account's details. Every method passes caught exceptions through
' LANVOVEXError and rethrows them instead of returning a failure value.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Configuration
Imports System.Transactions
Imports Solroza.Banking.Functions.Functions

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    '*****************************************************
    'Common Class Members And Properties
    '*****************************************************

    '*********************************************
    'Name: isGLPLInterBranchAc
    'Inputs: pTrnBrCode
    '        pAcno
    'Outputs: True/False
    'Returns: NA
    'Description: Checks whether the Passed AcNo is the Inter-branch A/c of the Branch of
    'the Transaction. If pOutOperatingBrCode is passed as a variable ByRef, it will take
    'the value of the Operating Br Code of the Inter-branch A/c
    Private Function isGLPLInterBranchAc(ByVal pTrnBrCode As Integer,
             ByVal pAcno As Double, ByRef pOutOperatingBrCode As Integer) As Boolean
        ' Returns True only when all four conditions hold: the account has a row, a nonzero
        ' operating branch, an operating branch that differs from the transaction branch, and a
        ' nonzero InterBranchAllowed flag. For example, with transaction branch 5,
        ' OperatedByBranchCode 12 and the flag set to 1, the result is True and 12 is written out;
        ' with OperatedByBranchCode 5, the result is False and nothing is written out.
        Const FUN_NAME As String = "isGLPLInterBranchAc"
        Dim ldtGLPL As DataTable
        Dim oGLPL As dGLPL
        Dim lintOperatingBrCode As Integer
        Dim lbytInterBranchAllowed As Byte
        Try
            oGLPL = New dGLPL
            ' False is set first, so every early Exit Function returns False and leaves
            ' pOutOperatingBrCode unchanged.
            isGLPLInterBranchAc = False
            ldtGLPL = oGLPL.getIsGLPLInterBranchAc(pAcno)
            If ldtGLPL.Rows.Count > 0 Then
                lintOperatingBrCode = GetIntegerValue(ldtGLPL.Rows(0).Item("OperatedByBranchCode"))
                lbytInterBranchAllowed = GetShortValue(ldtGLPL.Rows(0).Item("InterBranchAllowed"))
                ' An operating branch of 0 means the account is not treated as inter-branch; this
                ' is a plain False with no error message.
                If lintOperatingBrCode = 0 Then
                    Exit Function
                End If
                If lintOperatingBrCode = pTrnBrCode Then
                    Exit Function
                End If
                ' This is the only False path that adds to ErrorStr, which lets a caller tell an
                ' account that is blocked for inter-branch posting from one that is simply not
                ' inter-branch.
                If lbytInterBranchAllowed = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0463") & "|"
                    '"Not Allowed To Call GLPL Posting Entry"
                    Exit Function
                End If
                isGLPLInterBranchAc = True
                ' The out parameter is assigned only on the True path.
                pOutOperatingBrCode = lintOperatingBrCode
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, FUN_NAME, g_modName)
        Finally
            oGLPL = Nothing
        End Try
    End Function

    Private Function isValidForGLPLPassingLimit(ByVal pAcNo As Long,
    ByVal pCurrencyCode As String,
    ByVal pOperatorId As Integer,
    ByVal pCrDr As Short,
    ByVal pTransAmount As Decimal,
    ByVal pIsInterbranch As Boolean)
        Const FUN_NAME As String = "isValidForGLPLPassingLimit"
        Dim GLPLPAssingLimit As Decimal
        Try
            ' For program 79762, when the BankShortName setting is "PB", the limit check is
            ' skipped. Appending "" turns a missing setting (Nothing) into an empty string, so the
            ' comparison is still valid.
            If lngProgid = 79762 And ConfigurationManager.AppSettings("BankShortName") & "" = "PB" Then
                Return True
            End If
            Dim objPassingLimit As New dGLPLPassingLevels
            ' The looked-up limit depends on the account, currency, operator, debit or credit
            ' nature, and whether the posting is inter-branch.
            GLPLPAssingLimit = objPassingLimit.GetGLPLPassingLimitForUser(pAcNo, pCurrencyCode, pOperatorId, CType(pCrDr, TransactionNatureEnum), pIsInterbranch)

            ' Only a strictly greater amount fails: with a limit of 10000, an amount of 10000
            ' passes and 10000.01 adds Msg0163 and returns False.
            If pTransAmount > GLPLPAssingLimit Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0163") & "|"
                '"Transaction amount should be less than or equal to GLPL passing limit"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, FUN_NAME, g_modName)
        End Try
    End Function

    ' Called by InsertUpdateRecord; as in UpdateMTTT_Transactions, a new voucher that carries
    ' pointer details (PointerTrans set) stores them with its own keys, and a deleted voucher closes
    ' its batch's pointer entries through DeletePointerTrans.
    Private Sub UpdatePointerTransactions(ByRef UpdateMode As DataUpdateEnum)
        Try
            ' Nothing is done when no pointer details were attached or when posting is offline.
            If PointerTrans Is Nothing Or PostOffLine Then Exit Sub
            If TrnProcessType = TransProcessEnum.TransInserted Or TrnProcessType = TransProcessEnum.TransGenVchNo Then
                With PointerTrans
                    ' Auto_Renamed becomes RefDailyAutoNo, so the pointer row refers back to this
                    ' daily transaction's auto number.
                    .RefDailyAutoNo = Auto_Renamed
                    .TrnDate = TrnDate
                    .BranchCode = BranchCode
                    .AcNo = AcNo
                    .CrDr = CrDr
                    .Amount = Amount
                    .ScrollID = ScrollID
                    .TDBatchNumber = TDBatchNumber
                    .VoucherType = VoucherType
                    .VoucherTakenFrom = VoucherTakenFrom
                    .OperatorID = Operator_Renamed
                    .CurrencyCode = CurrencyCode
                    ' The caller's UpdateMode is passed on unchanged, so the pointer row is saved
                    ' in the same mode as the voucher.
                    .InsertUpdateRecord(UpdateMode)
                End With
            ElseIf TrnProcessType = TransProcessEnum.Deletion Then
                ' The whole batch is addressed by batch number, date, branch and transaction code.
                ' Process types other than insertion, voucher-number generation and deletion leave
                ' pointer data untouched.
                DeletePointerTrans(TDBatchNumber, TrnDate, BranchCode, mvarTransactionCode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePointerTransactions", g_modName)
        End Try
    End Sub

    'Currently it is added for CashTransaction
    '********************************************************************
    'Name: DeletePointerTrans
    'Input: Batch Number, Transaction Date, Branch code,trnCode 
    'Output  : True/False 
    'Return : NA
    'Description :delete the entry from the pointer transaction table on given input
    '********************************************************************
    Private Function DeletePointerTrans(ByVal pTDBatchNumber As Long,
                                    ByVal pTrnDate As Date, ByVal pBrCode As Long, ByVal pTransactionCode As Long) As Boolean
        Const FUN_NAME As String = "DeletePointerTrans"
        Dim VbPointerTrn As dPointerTransactions
        ' The object is created before the Try, so a failure in its constructor is not wrapped by
        ' LANVOVEXError.
        VbPointerTrn = New dPointerTransactions
        Try
            ' CInt throws OverflowException for values outside the Integer range. That
            ' exception is rethrown through LANVOVEXError like any other failure.
            Return VbPointerTrn.DeleteTrans(CInt(pTransactionCode), CInt(pBrCode), CInt(pTDBatchNumber), pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, FUN_NAME, g_modName)
        Finally
            VbPointerTrn = Nothing
        End Try
    End Function

    Private Function GetPtrCommissionPLAcno(ByVal pCurrencyCode As String) As Double
        Const FUN_NAME As String = "GetPtrCommisionPLAcno"
        Dim lobjCurrency As New bCurrency
        Try
            ' When no currency record is found, Exit Function returns the Double default of 0, so
            ' 0 means no commission P/L account was found.
            If lobjCurrency.GetRecord(pCurrencyCode) Then
                Return lobjCurrency.PointerCommPLAcno
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, FUN_NAME, g_modName)
        Finally
            lobjCurrency = Nothing
        End Try
    End Function

    '******************************************************************************************
    'Name     : UpdateRecMarkInIntMst
    'Inputs   : pUpdateMode
    'Outputs  : True/False 
    'Returns  : NA
    '******************************************************************************************
    Private Function UpdateRecMarkInIntMst(ByVal pUpdateMode As DataUpdateEnum) As Boolean
        Const FUN_NAME As String = "UpdateRecMarkInIntMst"
        Dim lobjInterestMaster As dInterestMaster
        Dim lobjAccounts As bAccounts
        Dim ldtInterestMaster As System.Data.DataTable
        Try
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, FUN_NAME, g_modName)
        Finally
            lobjInterestMaster = Nothing
            ldtInterestMaster = Nothing
            lobjAccounts = Nothing
        End Try
    End Function

    Public Function AddRecToTDSMaster(ByVal pAcNo As Double, ByVal pDepositMaster As Short,
                  ByVal pIntAmt As Decimal, ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single) As Boolean
        Const FUN_NAME As String = "AddRecToTDSMaster"
        Dim lobjAccounts As bAccounts
        Dim lobjTDSMaster As bTDSMaster
        Dim lstrWorkingDate As Object
        Try
            lobjTDSMaster = New bTDSMaster()
            lobjAccounts = New bAccounts
            lobjTDSMaster = New bTDSMaster()
            lobjAccounts = New bAccounts
            ' All deposit details copied below come from this account lookup.
            lobjAccounts.GetRecord(pAcNo, pDepositMaster)
            With lobjTDSMaster
                'Get Working Date
                lstrWorkingDate = FetchWorkingDate(BranchCode)
                .AcNo = lobjAccounts.DepositMaster.Acno
                .Authorised = 0
                .BranchCode = lobjAccounts.DepositMaster.BranchCode
                .CustNo = lobjAccounts.CustomerNumber
                .DepositAmount = lobjAccounts.DepositMaster.DepositAmount
                .DepositDate = lobjAccounts.DepositMaster.DepositDate
                .DepositNumber = lobjAccounts.DepositMaster.DepositNumber
                .InterestAmount = pIntAmt
                .InterestRate = lobjAccounts.DepositMaster.InterestRate
                .ITCode = lobjAccounts.DepositMaster.ITCode
                .Operator_Renamed = Operator_Renamed
                ' The current operator is recorded as both operator and supervisor.
                .Supervisor = Operator_Renamed
                .TaxRate = pTaxRate
                .TDSAmount = pTaxAmt
                .TDSMaturityAmount = lobjAccounts.DepositMaster.TdsMaturity
                .Accounting = 1
                .ProvisionDate = lstrWorkingDate
                ' The reversal is posted to the deposit account itself unless TDSFromAcNo names
                ' another account. For example, a TDSFromAcNo of DBNull or 0 gives ReversalAcno =
                ' Acno.
                If IsDBNull(lobjAccounts.DepositMaster.TDSFromAcNo) Or lobjAccounts.DepositMaster.TDSFromAcNo = 0 Then
                    .ReversalAcno = lobjAccounts.DepositMaster.Acno
                Else
                    .ReversalAcno = lobjAccounts.DepositMaster.TDSFromAcNo
                End If
                .TrnDate = lstrWorkingDate
                .ReversalInd = 1

                ' The row is tagged as a passbook-holder TDS addition that comes from interest
                ' application.
                .TDSOperationsType = TDSOperationsEnum.AddTDSForPassbookHolder
                .IsEntryFromIntApply = True
            End With

            ' The insert's success is the method's result. Any exception is rethrown through
            ' LANVOVEXError, not returned as False.
            If lobjTDSMaster.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, FUN_NAME, g_modName)
        End Try
    End Function

End Class
