' Posts the contingent voucher pair for a letter of credit on opening, amendment and cancellation,
' and passes rejection, limit checks and limit updates through to dLCMaster. VoucherPosting picks
' a signed amount by module, looks up the currency's LC control row and calls VoucherGeneration
' once per leg. The two calls share batch and scroll numbers through ByRef variables, so the first
' insert fixes them and the second reuses them. Those numbers are also stored in lcTdBatchNumber
' and lcScrollId. Errors are appended to the caller's error string, and exceptions are rethrown
' wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bLCMaster
    Inherits BusinessCommon
#Region "Properties"
#End Region

#Region "VoucherPosting"
    ' The contingent pair on the LC control GLs of the LC's currency, as bIBC posts for bills.
    ' Opening debits the asset and credits the liability control GL by Amount; an amendment does so
    ' by DAmount (reversed when DAmount is negative); a cancellation reverses RemAmount. Other
    ' modules post nothing. With pOnlyValidate nothing is inserted.
    Private Function VoucherPosting(ByVal pBranchId As Integer, ByVal pModuleId As LC_Module_Type, ByVal pLCTable As DataTable, ByVal pOnlyValidate As Boolean, ByVal pOperatorId As Integer, ByVal pTerminalId As Integer, ByRef mErrorStr As String) As Boolean
        Dim objLCTran As New bDailyTransactions
        Dim objLCMasterData As New dLCMaster
        Dim mLcControlTable As DataTable
        Dim drLC As DataRow = pLCTable.Rows(0)
        Dim mAmount As Double
        Dim mAssetCrDr As TransactionNatureEnum = TransactionNatureEnum.Debit
        Dim mLiabilityCrDr As TransactionNatureEnum = TransactionNatureEnum.Credit
        Dim mRemarks As String
        Dim mTDBatchNumber As Integer
        Dim mScrollID As Integer
        Try
            Select Case pModuleId
                Case LC_Module_Type.LC_Account_Open
                    ' Non-numeric or null amounts become 0, which later exits without posting
                    ' anything.
                    mAmount = IIf(IsNumeric(drLC("Amount")), drLC("Amount"), 0)
                Case LC_Module_Type.Amendment
                    mAmount = IIf(IsNumeric(drLC("DAmount")), drLC("DAmount"), 0)
                Case LC_Module_Type.Cancellation
                    ' The negation lets a cancellation use the same sign flip below: RemAmount 300
                    ' gives -300, so the asset is credited and the liability debited by 300.
                    mAmount = -IIf(IsNumeric(drLC("RemAmount")), drLC("RemAmount"), 0)
                Case Else
                    Return True
            End Select
            ' A zero amount needs no voucher, so success is returned and the caller carries on.
            If mAmount = 0 Then Return True
            ' Amounts are always posted positive, with the direction carried by CrDr. For example,
            ' an amendment with DAmount -500 becomes 500 with the asset credited and the liability
            ' debited.
            If mAmount < 0 Then
                mAmount = -mAmount
                mAssetCrDr = TransactionNatureEnum.Credit
                mLiabilityCrDr = TransactionNatureEnum.Debit
            End If
            mRemarks = "LC No. " & drLC("LCNo")
            ' Appending "" turns a null currency code into an empty string for the lookup.
            mLcControlTable = objLCMasterData.GetLcControl(drLC("CurrencyCode") & "")
            If mLcControlTable.Rows.Count = 0 Then
                ' The message is appended rather than replaced, so messages from earlier steps
                ' stay in the string.
                mErrorStr = mErrorStr & "LC control not defined for currency " & drLC("CurrencyCode")
                Return False
            End If
            With mLcControlTable.Rows(0)
                ' Null GL number, type or ledger columns are passed as 0. The asset leg runs
                ' first, and its insert fills in mTDBatchNumber and mScrollID.
                If Not VoucherGeneration(objLCTran, pBranchId, IIf(IsDBNull(.Item("ContralAssetGLAcNo")), 0, .Item("ContralAssetGLAcNo")), IIf(IsDBNull(.Item("AssetType")), 0, .Item("AssetType")), IIf(IsDBNull(.Item("AssetLedger")), 0, .Item("AssetLedger")), mAmount, mAssetCrDr, mRemarks, pOperatorId, pTerminalId, mErrorStr, mTDBatchNumber, mScrollID, pOnlyValidate) Then
                    Return False
                End If
                ' The liability leg starts from a new transaction object rather than the one just
                ' used for the asset leg.
                objLCTran = New bDailyTransactions
                ' This leg receives the batch and scroll numbers from the asset leg, so both legs
                ' land in the same batch and scroll. In validate-only mode both numbers stay 0.
                If Not VoucherGeneration(objLCTran, pBranchId, IIf(IsDBNull(.Item("ContraLiabilityGLAcNo")), 0, .Item("ContraLiabilityGLAcNo")), IIf(IsDBNull(.Item("LiabilityType")), 0, .Item("LiabilityType")), IIf(IsDBNull(.Item("LiabilityLedger")), 0, .Item("LiabilityLedger")), mAmount, mLiabilityCrDr, mRemarks, pOperatorId, pTerminalId, mErrorStr, mTDBatchNumber, mScrollID, pOnlyValidate) Then
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VoucherPosting", gModuleName)
        End Try
    End Function
#End Region

#Region "VoucherGeneration"
    Private Function VoucherGeneration(ByRef objDaily As bDailyTransactions, ByVal pBranchId As Integer, ByVal mAcNo As Double, ByVal mAcType As Integer, ByVal mLedger As Integer, ByVal mAmout As Double, ByVal mCrDrType As TransactionNatureEnum, ByVal mParticulars As String, ByVal mOperatorId As Integer, ByVal mTerminalId As Integer, ByRef mErrorStr As String, ByRef mTDBatchNumber As Integer, ByRef mScrollID As Integer, ByVal mOnlyValidate As Boolean, Optional ByVal pStaxAmount As Decimal = 0) As Boolean
        Try
            With objDaily
                .InitTrn()
                .AcNo = mAcNo
                .Amount = mAmout
                .BranchCode = pBranchId
                .CrDr = mCrDrType
                .AcType = mAcType
                ' Each leg is posted as an authorised, system-generated clearing transaction. The
                ' operator acts as its own supervisor and the current time is the authorisation
                ' time.
                .TrnType = TransactionTypeEnum.CLEARING
                .Particulars = mParticulars
                .EntryNode = mTerminalId
                .Authorised = TrueFalseEnum.Yes

                .OperatorID = mOperatorId
                .Supervisor = mOperatorId
                .AuthorisationNode = mTerminalId
                .AuthorisationTime = Now
                .LedgerNumber = mLedger
                .VoucherNumber = 1
                .VoucherTakenFrom = ModuleTypesEnum.ClearingModule
                .VoucherType = VoucherTypesEnum.MiscVoucher

                .TrnProcessType = TransProcessEnum.iCBS

                .DepositNumber = 0
                .SystemGenerated = TrueFalseEnum.Yes
                If pStaxAmount <> 0 Then
                    .ServiceTaxVoucherInfo = pStaxAmount
                End If

                ' Zero means the number is not known yet. The first leg leaves these unset, and
                ' the second leg carries the values from the first insert.
                If mTDBatchNumber > 0 Then
                    .TDBatchNumber = mTDBatchNumber
                End If

                If mScrollID > 0 Then
                    .ScrollID = mScrollID
                End If

                ' On failure the object's ErrorStr is appended, the caller's reference is cleared
                ' and nothing is inserted.
                If Not .IsValid Then
                    mErrorStr = mErrorStr & .ErrorStr
                    objDaily = Nothing
                    Return False
                End If
                ' With mOnlyValidate only IsValid runs, so batch and scroll numbers are never
                ' captured.
                If Not mOnlyValidate Then
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                    ' Only the first insert captures the batch and scroll numbers, reading them
                    ' back from the object into the ByRef arguments and into lcTdBatchNumber and
                    ' lcScrollId.
                    If mTDBatchNumber = 0 Then
                        mTDBatchNumber = .TDBatchNumber
                        lcTdBatchNumber = mTDBatchNumber
                    End If
                    If mScrollID = 0 Then
                        mScrollID = .ScrollID
                        lcScrollId = mScrollID
                    End If
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VoucherGeneration", gModuleName)
        End Try

    End Function
#End Region
    ''' <summary>
    ''' Rejection is delegated to dLCMaster and its result is returned unchanged.
    ''' </summary>
    Public Function RejectRecord(pLcNo As Double, pModuleId As LC_Module_Type, pSupervisor As Integer, pAuthoDate As Object, pAuthoNode As Integer) As Boolean
        Dim lcdata As dLCMaster
        Try
            lcdata = New dLCMaster
            Return lcdata.RejectRecord(pLcNo, pModuleId, pSupervisor, pAuthoDate, pAuthoNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        Finally
            lcdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the value computed by dLCMaster. Here pModuleId comes before pTrnType, while in
    ''' UpdateCBSLimit it comes after.
    ''' </summary>
    Public Overloads Function CheckLCLimit(pLcNo As Double, pLimitAcNo As Long, pLimitNo As Integer, pAmount As Double, pModuleId As LC_Module_Type, pTrnType As Integer) As Double
        Dim lcdata As dLCMaster
        Try
            lcdata = New dLCMaster
            Return lcdata.CheckLCLimit(pLcNo, pLimitAcNo, pLimitNo, pAmount, pModuleId, pTrnType)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckLCLimit", gModuleName)
        Finally
            lcdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The arguments go through to dLCMaster's UpdateCBSLimit in the same order, and any exception
    ''' is wrapped with LANVOVEXError.
    ''' </summary>
    Public Overloads Function UpdateCBSLimit(pLcNo As Double, pLimitAcNo As Long, pLimitNo As Integer, pAmount As Double, pTrnType As Integer, pModuleId As LC_Module_Type) As Boolean
        Dim lcdata As dLCMaster
        Try
            lcdata = New dLCMaster
            Return lcdata.UpdateCBSLimit(pLcNo, pLimitAcNo, pLimitNo, pAmount, pTrnType, pModuleId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCBSLimit", gModuleName)
        Finally
            lcdata = Nothing
        End Try
    End Function
End Class
