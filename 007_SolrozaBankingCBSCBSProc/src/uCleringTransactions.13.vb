' Applies the follow-up effects of clearing transactions and checks an account before a credit
' posting. The three Update routines loop over a transaction table and split each row's
' Particulars on "@" to get the keys of a record. They then update that record: an inward cheque
' collection, an outward receive entry or an inward bill. The other routines reverse balances and
' remove the voucher when an inward return is deleted, mark rows as in batch while inward returns
' are posted, and check the account in mvarAcNo. They also use the class-level objTrans,
' EntryNode, WorkingDate and ErrorStr.
#Region " Imports "

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions.systemBase
Imports Solroza.Banking.CBS.Functions.Converter

#End Region

Partial Public Class uCleringTransactions
    Inherits BusinessCommon

#Region " Constants "

#End Region

    ''' <summary>
    ''' Each row's Particulars must hold at least three "@" parts, for example "3@105@1", which
    ''' gives Remtnode 3, Branchcode 105 and ChqIndicator 1. With fewer parts the array index fails,
    ''' and the catch wraps the exception and rethrows it. A row whose cheque record is not found is
    ''' skipped with nothing saved.
    ''' </summary>
    Private Function UpdateInwardChequesReleaseClearing(ByRef rsTrn As DataTable) As Boolean
        Dim objICC As New bicc
        Dim objBr As bControllingBranchMaster
        Dim objTrn As bDailyTransactions
        Dim objIccData As dICC
        Dim arrParts As Object
        Dim ParticularsStr As String
        Dim Remtnode As Short
        Dim Branchcode As Integer
        Dim ChqIndicator As Integer
        Dim RemtDoneFlag As Boolean
        Try

            ' One bicc instance serves every row, so each iteration sets OperationType and the
            ' operator fields again before GetRecord.
            objICC = New bicc

            For Each objRow As DataRow In rsTrn.Rows
                ParticularsStr = IIf(IsDBNull(objRow("Particulars")) = True, "", objRow("Particulars"))
                arrParts = Split(ParticularsStr, "@")


                Remtnode = Val(arrParts(0))
                Branchcode = Val(arrParts(1))
                ChqIndicator = Val(arrParts(2))

                With objICC

                    .OperationType = EnumClass.EnICCOperationType.ICC_OP_ICCRemit

                    .Operator_Renamed = IIf(IsDBNull(objRow("Operator")), 0, objRow("Operator"))
                    .Supervisor = IIf(IsDBNull(objRow("Supervisor")), 0, objRow("Supervisor"))
                    .remtnode = IIf(IsDBNull(objRow("EntryNode")), 0, objRow("EntryNode"))
                    .realisedate = objRow("TrnDate")
                    ' The flag is reset per row so that a remittance on an earlier row cannot
                    ' trigger the master update for this one.
                    RemtDoneFlag = False
                    ' The lookup uses the row's own BranchCode column together with the three
                    ' parsed keys.
                    If .GetRecord(objRow("BranchCode"), Remtnode, Branchcode, ChqIndicator, Nothing) = True Then

                        '-----This Part is only for Non-NCC Instruments and only when Nature is NCC------
                        If GetBankNature = BankNatureEnum.NCC Then
                            ' The remittance branch runs only when the bank nature is NCC and a
                            ' controlling-branch record exists for the loaded recbank value.
                            ' Otherwise the record is still saved below, but without the remit
                            ' fields.
                            objBr = New bControllingBranchMaster
                            If objBr.GetRecord(.recbank) = True Then
                                ' When the row's account is the controlling branch's own account,
                                ' no vouchers are posted, but the cheque is still marked as
                                ' remitted below.
                                If objBr.AcNo <> objRow("AcNo") Then
                                    ' Debit leg on the row's account. The matching credit leg
                                    ' below uses the same amount, scroll and batch, so the pair
                                    ' balances.
                                    objTrn = New bDailyTransactions
                                    With objTrn
                                        .InitTrn()
                                        .AcNo = objRow("Acno")
                                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                                        .TrnType = TransactionTypeEnum.CLEARING
                                        .Amount = objRow("Amount")
                                        .Particulars = objRow("Particulars")
                                        .VoucherType = EnumClass.VoucherTypesEnum.ClearingVoucher
                                        .BranchCode = objRow("Branchcode")
                                        .VoucherTakenFrom = EnumClass.VoucherTypesEnum.ClearingVoucher
                                        .ScrollID = objRow("Scrollid")
                                        .TDBatchNumber = objRow("TDBatchNumber")
                                        .OperatorID = IIf(IsDBNull(objRow("Operator")), 0, objRow("Operator"))
                                        .AuthorisationNode = objRow("EntryNode")
                                        .EntryNode = IIf(IsDBNull(objRow("EntryNode")), 0, objRow("EntryNode"))
                                        .Supervisor = IIf(IsDBNull(objRow("Supervisor")), 0, objRow("Supervisor"))
                                        .SystemGenerated = 1
                                    End With
                                    sSaveDailyTrn(objTrn)

                                    'Debit the Head office(Controlling Office)
                                    With objTrn
                                        .InitTrn()
                                        .AcNo = objBr.AcNo
                                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                                        .TrnType = TransactionTypeEnum.CLEARING
                                        .Amount = objRow("Amount")
                                        .Particulars = objRow("Particulars")
                                        .VoucherType = EnumClass.VoucherTypesEnum.ClearingVoucher
                                        .BranchCode = objRow("Branchcode")
                                        .VoucherTakenFrom = EnumClass.VoucherTypesEnum.ClearingVoucher
                                        .ScrollID = objRow("Scrollid")
                                        .TDBatchNumber = objRow("TDBatchNumber")
                                        .OperatorID = IIf(IsDBNull(objRow("Operator")), 0, objRow("Operator"))
                                        .AuthorisationNode = objRow("EntryNode")
                                        .EntryNode = IIf(IsDBNull(objRow("EntryNode")), 0, objRow("EntryNode"))
                                        .Supervisor = IIf(IsDBNull(objRow("Supervisor")), 0, objRow("Supervisor"))
                                        .SystemGenerated = 1
                                    End With
                                    sSaveDailyTrn(objTrn)
                                End If

                                ' The inner With block has ended here, so these members belong to
                                ' the cheque collection object, not to the transaction.
                                .remtamount = objRow("Amount")
                                .remtoperator = IIf(IsDBNull(objRow("Operator")), 0, objRow("Operator"))
                                .remtnode = objRow("EntryNode")
                                .isChqRemitted = EnumOnOff.On
                                .ICCIndicator = EnumICC.RemitChq
                                .remtsupervisor = IIf(IsDBNull(objRow("Supervisor")), 0, objRow("Supervisor"))

                                .RemittanceAuthorised = 1

                                RemtDoneFlag = True
                            End If

                            objTrn = Nothing
                            objBr = Nothing
                        End If

                        ' Update and SaveAll run for every record that was found, whether or not
                        ' the NCC remittance branch ran.
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        .SaveAll()

                        If RemtDoneFlag = True Then    'Update The ICC in Master
                            ' The master is marked as remitted only when the remit fields were
                            ' set. It uses the branch, number, year and type loaded by GetRecord,
                            ' plus the class WorkingDate.
                            objIccData = New dICC
                            objIccData.UpdateICCMarkasRemit(.BranchCode, .ICCNumber, .ICCYear, .iccType, WorkingDate)
                        End If

                    End If
                End With
            Next
            ' True is returned only after all rows are processed; any failure throws instead of
            ' returning False.
            UpdateInwardChequesReleaseClearing = True

            objICC = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInwardChequesReleaseClearing", g_modName)
        Finally
            ' Cleared in Finally so the references are dropped on both the success and the
            ' exception path.
            objTrn = Nothing
            objBr = Nothing
            objIccData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each row's Particulars needs at least two "@" parts. They are passed as strings without Val
    ''' conversion, and in swapped order: "45@12" calls GetRecord("12", "45", True, False).
    ''' </summary>
    Private Function UpdateOutwardReceiveChqsReleaseClearing(ByRef rsTrn As DataTable) As Boolean
        Dim objOccObcReceive As New bOCCOBCReceive
        Dim ParticularsStr As String
        Dim arrParts As Object
        Try
            objOccObcReceive = New bOCCOBCReceive
            For Each objRow As DataRow In rsTrn.Rows
                ParticularsStr = IIf(IsDBNull(objRow("Particulars")) = True, "", objRow("Particulars"))

                arrParts = Split(ParticularsStr, "@")

                With objOccObcReceive
                    ' The entry node comes from the class-level EntryNode, not from the row's
                    ' EntryNode column.
                    .EntryNode = EntryNode
                    .OperationType = EnumClass.OCCOBCReceiveOperations.ReceiveChqs_InterBr

                    'Find The CollectBill For This on the Basis of branchCode and Bill Number
                    If .GetRecord(arrParts(1), arrParts(0), True, False) Then
                        ' A record is updated and saved only when the lookup succeeds; otherwise
                        ' the row is silently skipped.
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        .SaveAll()
                    End If
                End With
            Next

            UpdateOutwardReceiveChqsReleaseClearing = True

            objOccObcReceive = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateOutwardReceiveChqsReleaseClearing", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Each row's Particulars must hold at least four "@" parts, each converted with Val, so
    ''' "12@3@1@9" passes 12, 3, 1 and 9. A non-numeric part becomes 0.
    ''' </summary>
    Private Function UpdateInwardBillsFromReleaseClearing(ByRef rsTrn As DataTable) As Boolean
        Dim objibc As New bibc
        Dim arrParts As Object
        Dim ParticularsStr As String
        Try
            objibc = New bibc

            For Each objRow As DataRow In rsTrn.Rows
                ParticularsStr = IIf(IsDBNull(objRow("Particulars")) = True, "", objRow("Particulars"))
                arrParts = Split(ParticularsStr, "@")

                With objibc
                    ' A null Operator or EntryNode is passed as 0. The call's result is not
                    ' checked, so only an exception stops the loop.
                    .ChqRealisedFromClearing(Val(arrParts(0)), Val(arrParts(1)), Val(arrParts(2)), Val(arrParts(3)), IIf(IsDBNull(objRow("Operator")), 0, objRow("Operator")), IIf(IsDBNull(objRow("EntryNode")), 0, objRow("EntryNode")), False)

                End With
            Next
            UpdateInwardBillsFromReleaseClearing = True

            objibc = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInwardBillsFromReleaseClearing", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reverses up to three balances, deletes the inward-return voucher and marks the return as
    ''' deleted, in that order. Each step overwrites the return value, and it ends as True once all
    ''' steps complete.
    ''' </summary>
    Private Function RevertInwardRtn_Deletion_Effects(ByVal pBranchId As Object, ByVal pTrnDate As Object, ByVal pAcno As Double, ByVal pTrnAmount As Decimal, ByVal pChgAmt As Decimal, ByVal pPatternNo As String, ByVal pSubPattern As String, ByVal pScrollId As Integer, ByVal pDailyAuto As Integer) As Boolean
        Dim objDailyTrn As New dClearingTransactions
        Dim glAcno As Double
        Dim CityID As Short
        Dim objCity As New bCities
        Dim lngChgGlAc As Double
        Dim objChgCalc As New bChargeCalc
        Try

            objDailyTrn = New dClearingTransactions

            'This indicates that by default  CreditAccount is debited
            RevertInwardRtn_Deletion_Effects = objDailyTrn.RevertBalance_InwdRtn_Deletion(pAcno, gAccountType(pAcno), pChgAmt, "CR")

            'Now Lets Get the Clearing Gl account of that city where the Branch lies
            CityID = getBranchCityId(pBranchId)
            ' A city id of 0 or less skips the clearing GL reversal entirely, as does a city with
            ' no clearing GL account.
            If CityID > 0 Then
                objCity = New bCities
                If objCity.GetRecord(CityID) = True Then
                    glAcno = objCity.ClearingGLAc
                    If glAcno > 0 Then
                        'Debit the Gl Here
                        RevertInwardRtn_Deletion_Effects = objDailyTrn.RevertBalance_InwdRtn_Deletion(glAcno, gAccountType(glAcno), pTrnAmount, "CR")
                    End If
                End If
            End If

            'Revert the balance from Chg GL Account
            lngChgGlAc = 0
            objChgCalc = New bChargeCalc
            ' Only lngChgGlAc is read after this call; it is the charge GL account for the
            ' clearing pattern and sub-pattern.
            objChgCalc.GetRunTimeChgForPatternSubPattern(pAcno, AccountModuleCodeEnum.Clearing, pPatternNo, pSubPattern, lngChgGlAc, 0, 0, 0, False, False, 0, 0, "", "", 0, False, 0, 0)
            If (lngChgGlAc > 0) Then
                'Credit The Gl Here
                RevertInwardRtn_Deletion_Effects = objDailyTrn.RevertBalance_InwdRtn_Deletion(lngChgGlAc, gAccountType(lngChgGlAc), pChgAmt, "DR")
            End If

            'Delete This transaction from DailyTransaction Table InwardRetrun VoucherTOken Value Is > 77 
            RevertInwardRtn_Deletion_Effects = objDailyTrn.DeleteDailyTrn_IwdRtn_Vch(pBranchId, pTrnDate, pScrollId)
            'And Mark Deleted the value of DeletingStatus in Clearing Transaction Edit is 8
            objDailyTrn.MarkDeleteStatusInInwardReturn(pBranchId, pDailyAuto, pTrnDate)

            ' Forced to True, so a False result from an earlier call is not reported to the
            ' caller.
            RevertInwardRtn_Deletion_Effects = True

            objCity = Nothing
            objChgCalc = Nothing
            objDailyTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertInwardRtn_Deletion_Effects", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Chooses a clearing GL account by whether the branch is its city's nodal branch, and totals
    ''' the rows' amounts. It marks each row with status 2 through objTrans, then reads Supervisor
    ''' and EntryNode from the first row. rsClg needs at least one row; an empty table makes Rows(0)
    ''' fail, and the catch wraps that failure.
    ''' </summary>
    Private Function GenerateGL_CrDr_IwdReturnEntriesWhilePosting(ByVal pBranchId As Integer, ByVal pWorkingDate As Object, ByRef rsClg As DataTable) As Boolean
        Dim objDailyTrn As New uDailyTransactions
        Dim CityID As Short
        Dim objCity As New bCities
        Dim glAcno As Double
        Dim SupervisorID As Integer
        Dim EntryNodeID As Integer
        Dim RsTempTable As DataTable
        Dim TotalTrnAmount As Decimal
        Dim Result As Boolean
        Try

            'Now Lets Get the Clearing Gl account of that city where the Branch lies
            CityID = getBranchCityId(pBranchId)
            objCity = New bCities
            If objCity.GetRecord(CityID) = True Then
                ' The nodal branch of the city uses the city clearing GL account, and any other
                ' branch uses the head-office clearing GL account. If the city is not found,
                ' glAcno stays 0.
                If objCity.NodalBranchCode = pBranchId Then
                    'Debit the Gl Here
                    glAcno = objCity.ClearingGLAc
                Else
                    glAcno = objCity.HOClearingGLAc
                End If
            End If

            RsTempTable = rsClg

            ' objTrans is created only on first use and then kept on the class for later calls.
            If objTrans Is Nothing = True Then
                objTrans = New dClearingTransactions
            End If

            TotalTrnAmount = Decimal.Zero

            For Each objRow As DataRow In rsClg.Rows
                ' Null amounts count as 0, so rows of 100, null and 50 total 150.
                TotalTrnAmount += IIf(IsDBNull(objRow("Amount")) = True, 0, objRow("Amount"))


                'Here We are These Rows Which are requested now for Vlearing Purpose
                'Just Mark the Status of this voucher as In Batch
                Result = objTrans.MarkStatusFromPosting(objRow("BranchCode"), objRow("TrnDate"), objRow("Auto"), 2, pWorkingDate, 0)

            Next

            'Get the initial operator ID from First Row Here
            SupervisorID = IIf(IsDBNull(rsClg.Rows(0)("Supervisor")) = True, 0, rsClg.Rows(0)("Supervisor"))
            EntryNodeID = IIf(IsDBNull(rsClg.Rows(0)("EntryNode")) = True, 0, rsClg.Rows(0)("EntryNode"))

            RsTempTable = Nothing

            GenerateGL_CrDr_IwdReturnEntriesWhilePosting = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateGL_CrDr_IwdReturnEntriesWhilePosting", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Starts valid, and each failed check sets False and overwrites ErrorStr, so the message of
    ''' the last failing check wins. For example, an inoperative account that also has Authorised 1
    ''' ends with Msg0074. Every message ends with "|".
    ''' </summary>
    Private Function IsValidAcForPosting_Credit() As Boolean
        Dim objAcc As New dAccounts
        Dim rsAc As New DataTable
        Dim AcStatus As Short
        Dim AcInactive As Short
        Dim AcAuthorised As Short

        Try

            'Assuming that the details to be valid
            IsValidAcForPosting_Credit = True

            objAcc = New dAccounts
            ' Looks up the class-level mvarAcNo, passing an empty string as the second argument.
            rsAc = objAcc.GetRecord(mvarAcNo, "")

            If rsAc.Rows.Count <> 0 Then
                ' Null Status or Authorised count as 0, so a null Authorised value passes the
                ' authorisation check.
                AcStatus = IIf(IsDBNull(rsAc.Rows(0).Item("Status")) = True, 0, rsAc.Rows(0).Item("Status"))
                AcAuthorised = IIf(IsDBNull(rsAc.Rows(0).Item("Authorised")) = True, 0, rsAc.Rows(0).Item("Authorised"))

                If AcStatus = AccountStatusEnum.AccountClosed Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0073") & "|"
                    IsValidAcForPosting_Credit = False
                End If

                If AcStatus = AccountStatusEnum.InOperativeAccount Then
                    ' For an inoperative account, IsInActive equal to 1 selects Msg0320; any other
                    ' value, including null, selects Msg0074.
                    AcInactive = IIf(IsDBNull(rsAc.Rows(0).Item("IsInActive")) = True, 0, rsAc.Rows(0).Item("IsInActive"))
                    If AcInactive = 1 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0320") & "|"
                    Else
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0074") & "|"
                    End If
                    IsValidAcForPosting_Credit = False
                End If

                ' Any non-zero Authorised value fails the check, so only 0 is accepted.
                If AcAuthorised <> 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0074") & "|"
                    IsValidAcForPosting_Credit = False
                End If

            Else
                ' No matching account row yields Msg0322 and False without running the other
                ' checks.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0322") & "|"
                IsValidAcForPosting_Credit = False
            End If

            rsAc = Nothing
            objAcc = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAcForPosting_Credit", g_modName)
        End Try
    End Function

End Class
