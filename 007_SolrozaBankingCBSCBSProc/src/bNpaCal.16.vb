' Moves an account into an NPA classification in two stores: the NPA account history and the
' account master. Any current NPA record for the account is retired first, and then a new current
' record is inserted with the given code, sub-code and reason flags. The account master is then
' marked with the same code and date. The NPA reason flags are read from state outside this
' method, so they must be set before it is called.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bNpaCal

    Inherits BusinessCommon

    ''' <summary>
    ''' Progress callback signature carrying the total record count, the current position and the
    ''' account number.
    ''' </summary>
    Public Delegate Sub RecordProcessEventHandler(ByVal TotalRecord As Double, ByVal Recordposition As Double, ByVal Acno As Double)

    '**  cFuncName -----------------  MarkCustomerOtherAccount
    Public Sub MarkCustomerOtherAccount(ByVal pAcno As Double, ByVal pWorkingDate As Date, ByVal blnUpdateActualNPADate As Boolean, _
                                        ByVal dtActualNPADate As Date, ByVal pOpr As Integer, ByVal mNPACode As Integer, _
                                        ByVal mNPASubCode As Integer, ByVal mDrIntIndicator As Byte, _
                                        ByVal blnForMovement As Boolean, Optional ByVal blnOtherAcofCustomer As Boolean = False)
        Dim objAcNpa As New dAccountMaster
        Try
            Dim objNPAAcMaster As biNPAAcMaster
            objNPAAcMaster = New biNPAAcMaster
            ' Retire the existing current record first so that the newly inserted one is the only
            ' current record.
            If objNPAAcMaster.GetCurrentNPAAcDetails(pAcno) = True Then
                ' A movement marks the old record reversed; otherwise its status becomes 9.
                If blnForMovement = True Then
                    objNPAAcMaster.IsReversed = 1
                Else
                    objNPAAcMaster.Status = 9
                End If
                objNPAAcMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE)
            End If
            'Perform the Operation for NPAAcMaster
            objNPAAcMaster = New biNPAAcMaster
            With objNPAAcMaster
                .Acno = pAcno
                ' The branch is the account number's first four digits, e.g. 1234000056 gives
                ' "1234", so 1234.
                .BranchCode = Val(Mid(CStr(pAcno), 1, 4))
                .DateofCal = pWorkingDate
                If blnUpdateActualNPADate = True Then
                    .EffDate = dtActualNPADate
                Else
                    .EffDate = pWorkingDate
                End If
                .NPACode = mNPACode
                .NPASubCode = mNPASubCode
                ' An account marked because of the customer's other account gets reason 6 alone.
                If blnOtherAcofCustomer = True Then
                    .NpaReasion6 = 1
                Else
                    .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                    .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                    .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                    .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                    .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                    .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                    .NpaReasion10 = IIf(blnDueInterestChgRec = True, 1, 0)
                    .NpaReasion11 = IIf(blnCreditTrn = True, 1, 0)
                End If
                .OperatorID = pOpr
                ' Status 1 with IsReversed 0 makes this the current record that the next call
                ' retires.
                .Status = 1
                .IsReversed = 0
                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With
            ' This uses the same date choice as EffDate, so the master and the history agree.
            If blnUpdateActualNPADate = True Then
                objAcNpa.MarkAccountNPA(pAcno, mNPACode, dtActualNPADate, 0, mDrIntIndicator, mNPASubCode)
            Else
                objAcNpa.MarkAccountNPA(pAcno, mNPACode, pWorkingDate, 0, mDrIntIndicator, mNPASubCode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkCustomerOtherAccount", g_modName)
        End Try
    End Sub
End Class
