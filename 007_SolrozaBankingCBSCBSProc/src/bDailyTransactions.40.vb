' Builds and inserts one accrual entry in the TDS master table for a deposit account. It loads the
' account first, then copies the deposit details together with the interest, tax amount and tax
' rate passed in, stamps the branch working date and the current operator, and returns whether the
' insert succeeded.
Imports Solroza.Banking.CBS.Enums
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    Public Function AddRecToTDSMaster(ByVal pAcNo As Double, ByVal pDepositMaster As Short, ByVal pIntAmt As Decimal, ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single) As Boolean
        Try
            Dim optTDSMst As New bTDSMaster
            Dim optAC As New bAccounts
            Dim pWorkingDate As Object

            'Accounts Record Details
            optTDSMst = New bTDSMaster
            optAC = New bAccounts
            With optAC
                ' The account must be loaded here, because every DepositMaster value read below
                ' comes from this call.
                .GetRecord(pAcNo, pDepositMaster, 0, 0, True, True)
            End With
            'Assign Values to the fields for TDSMaster
            With optTDSMst
                ' The working date is fetched once, so the provision date and the transaction date
                ' always match.
                pWorkingDate = FetchWorkingDate(BranchCode)
                .AcNo = optAC.DepositMaster.Acno          'AcNo
                .Authorised = 0                 'Authorised
                .BranchCode = optAC.DepositMaster.BranchCode    'BRANCHCODE
                .CustNo = optAC.CustomerNumber                '(CUSTNO)
                .DepositAmount = optAC.DepositMaster.DepositAmount 'DEPOSITAMOUNT
                .DepositDate = optAC.DepositMaster.DepositDate  'DEPOSITDATE
                .DepositNumber = optAC.DepositMaster.DepositNumber 'DEPOSITNUMBER
                .InterestAmount = pIntAmt            'INTERESTAMOUNT
                .InterestRate = optAC.DepositMaster.InterestRate    'INTERESTRATE
                .ITCode = optAC.DepositMaster.ITCode         'ITCODE
                .Operator_Renamed = OperatorID              'OPERATOR
                ' The same operator ID fills both the operator and the supervisor fields.
                .Supervisor = OperatorID       'SUPERVISOR
                .TaxRate = pTaxRate                  'TAXRATE
                .TDSAmount = pTaxAmt                 'TDSAMOUNT
                .TDSMaturityAmount = optAC.DepositMaster.TdsMaturity  'TDSMATURITYAMOUNT
                .Accounting = 1
                .ProvisionDate = pWorkingDate
                ' If the deposit has no separate TDS source account (null or 0), the reversal goes
                ' back to the deposit itself. For example, a TDSFromAcNo of 0 gives ReversalAcno =
                ' Acno, while 5012 gives 5012.
                If IsDBNull(optAC.DepositMaster.TDSFromAcNo) Or optAC.DepositMaster.TDSFromAcNo = 0 Then
                    .ReversalAcno = optAC.DepositMaster.Acno
                Else
                    .ReversalAcno = optAC.DepositMaster.TDSFromAcNo
                End If
                .TrnDate = pWorkingDate
                .ReversalInd = 1
                .TDSOperationsType = EnumClass.TDSOperationsEnum.AccrueInterestAmount
                .IsEntryFromIntApply = True
                ' True is returned only when the insert reports success; a failed insert returns
                ' False rather than throwing.
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                    AddRecToTDSMaster = True
                Else
                    AddRecToTDSMaster = False
                End If
            End With

        Catch ex As Exception
            ' Any error is rethrown with the method and module names attached.
            Throw LANVOVEXError(ex, "AddRecToTDSMaster", g_modName)
        End Try
    End Function


End Class
