' Books the ledger entries for returned clearing cheques, posts batches of cheques, passes or
' rejects listed transactions in bulk, and wraps clearing queries from dClearingTransactions. The
' posting methods each fill a bDailyTransactions object, insert it and report progress by
' formatting a business message into the shared strEventMsg and raising PostCreditEvent. Return
' charges and their PL credit share the class-level dblTrfBatchNo as ScrollID. The GL credit
' instead uses the instance's own ScrollID. The multiple-cheque methods consume the shared
' ObjMultipleChq collection and release it when done, so it must be filled again before each call.
' Failures in the posting methods are reported through the Boolean result, and the caught
' exceptions are rethrown wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Partial Public Class bClearingTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Credits the return charges to each credited party and, when a charges account is given,
    ''' debits the same amount to it. In the single-credit case the loop runs once using Acno and
    ''' ReturnCharges. In the multiple-credit case it runs once per stored credit, and
    ''' GetReturnCharges works out each amount. The first failed insert sets the result to False and
    ''' stops the loop, and rows inserted before it are kept.
    ''' </summary>
    Function DailyInsForPartyDrChgAmt_Return(ByVal dChargesAc As Double) As Boolean
        Const RET_CHGS As Boolean = True
        Dim lgAcNo As Double
        Dim lgChgsAc As Double
        Dim iCtr As Integer
        ' Starting at 1 makes the loop run exactly once when there are no multiple credits.
        Dim iCount As Integer = 1
        Dim objDalyTrn As bDailyTransactions
        Try
            DailyInsForPartyDrChgAmt_Return = True
            iCtr = 1
            lgChgsAc = dChargesAc
            If Me.CreditMultiIndicator = 1 Then
                ' The collection is rebuilt from the stored credits of this branch, TrnAuto and
                ' TrnDate. If it holds no items the loop does not run, nothing is posted and the
                ' result stays True.
                ObjTrnClgMultipleCrColl = New bTrnClgMultipleCreditColl
                With ObjTrnClgMultipleCrColl
                    .GetRecords(Me.BranchCode, Me.TrnAuto, Me.TrnDate)
                    iCount = .Count
                End With
            End If
            For iCtr = 1 To iCount
                objDalyTrn = New bDailyTransactions
                With objDalyTrn
                    .BranchCode = Me.BranchCode
                    If Me.CreditMultiIndicator = 0 Then
                        .AcNo = Me.Acno
                        .Amount = Me.ReturnCharges
                    ElseIf Me.CreditMultiIndicator = 1 Then 'for multiple credits
                        .AcNo = Me.ObjTrnClgMultipleCrColl.Item(iCtr).CreditAcno
                        ' The charge for each credit depends on its account, its amount, the
                        ' charges account and the return pattern and sub-pattern, so different
                        ' credits can carry different charges.
                        .Amount = Me.GetReturnCharges(Me.ObjTrnClgMultipleCrColl.Item(iCtr).CreditAcno, Me.BranchCode, Me.ObjTrnClgMultipleCrColl.Item(iCtr).Amount, lgChgsAc, Me.ReturnPattern, Me.ReturnSubPattern)
                    End If
                    ' The charge is recorded as both the posted amount and the actual charge.
                    .ActualCharge = .Amount
                    ' The party account is kept here because the object is reused for the debit
                    ' leg below, and that leg's particulars must still name the party.
                    lgAcNo = .AcNo
                    .VoucherType = Me.VoucherType
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.ClearingModule
                    .TrnType = Enums.EnumClass.TransactionTypeEnum.CLEARING
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit 'CrDr used to invert Dr to Cr
                    .Particulars = "Booking Clg Return Chgs,Clg Type:" & GetClearingTypeDescr(Me.ClgType)
                    .OperatorID = Me.OperatorID
                    .Supervisor = Me.Supervisor
                    .EntryNode = Me.EntryNode
                    .EntryTime = Now
                    ' This ScrollID also goes on the PL charges credit posted by
                    ' DailyInsForPLCrTotalChgAmt_Return, so the charge entries share a batch.
                    .ScrollID = dblTrfBatchNo
                    .AuthorisationNode = Me.EntryNode
                    .AuthorisationTime = Now
                    .ValueDate = Me.ValueDate
                    .DenominationFlag = DenominationFlagEnum.eWithoutDenomination
                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.ClgNonCBS
                    If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        DailyInsForPartyDrChgAmt_Return = False
                        Exit For
                    End If
                    ' The message is formatted after the insert so it reports the row's account,
                    ' amount and TrnAuto.
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0355"), objDalyTrn.AcNo, objDalyTrn.Amount, objDalyTrn.TrnAuto)
                    RaiseEvent PostCreditEvent(strEventMsg)

                    ' A charges account of zero or less skips the debit leg, so only the party
                    ' credit is posted.
                    If lgChgsAc > 0 Then
                        ' Only the fields set below change; branch, amount, operator, supervisor,
                        ' nodes and ScrollID carry over from the credit leg. For example, a charge
                        ' of 50 credited to the party is then debited as 50 to the charges
                        ' account.
                        .AcNo = lgChgsAc
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                        .VoucherType = VoucherTypesEnum.PaymentVoucher
                        .EntryTime = Now
                        .AuthorisationTime = Now
                        .Particulars = "Booking Clg Return Chgs,A/c:" & lgAcNo & ",Clg Tp:" & GetClearingTypeDescr(Me.ClgType)
                        ' The debit leg gets no value date, unlike the credit leg, which takes the
                        ' instance's ValueDate.
                        .ValueDate = DBNull.Value
                        .SystemGenerated = 1
                        .TrnProcessType = Enums.EnumClass.TransProcessEnum.ClgNonCBS
                        If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                            DailyInsForPartyDrChgAmt_Return = False
                            Exit For
                        End If
                    End If
                    ' This message is raised for every iteration, even when no debit leg was
                    ' inserted.
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0356"), objDalyTrn.Amount, objDalyTrn.TrnAuto)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End With
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForPartyDrChgAmt_Return", gModuleName)
        Finally
            objDalyTrn = Nothing
        End Try
    End Function 'DailyInsForPartyDrChgAmt


    ''' <summary>
    ''' Credits the total returned clearing amount to the clearing GL account set for the branch's
    ''' city. The account is found through the branch's city record. It must exist and have the
    ''' Assets base type before anything is posted. When either check fails, a message is raised and
    ''' the function exits without posting, leaving the result set at the start unchanged.
    ''' </summary>
    Function DailyInsForGLCrTotalClgAmt_Return(ByVal crTotalRtnClgAmt As Decimal) As Boolean
        Const GLCR As Boolean = True
        Dim objAcc As bAccounts
        Dim objDalyTrn As bDailyTransactions
        Dim objBranch As bBranchMaster
        Dim objCity As bCities
        Dim lngClgAcc As Double
        Dim intCityCode As Short
        Try
            DailyInsForGLCrTotalClgAmt_Return = True
            objAcc = New bAccounts
            objDalyTrn = New bDailyTransactions
            objBranch = New bBranchMaster
            objCity = New bCities
            'code added to get citycode
            If objBranch.GetRecord(Me.BranchCode) Then intCityCode = objBranch.CityCode

            If intCityCode > 0 Then
                If objCity.GetRecord(intCityCode) Then
                    lngClgAcc = objCity.ClearingGLAc
                End If
            End If

            If Not objAcc.GetRecord(lngClgAcc, Nothing, 0, 0, True, True) Then
                ' The trailing "|" ends the message like the error messages in PassTrnGlobally, so
                ' several messages can be joined and split again.
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0357"), lngClgAcc) & "|"
                RaiseEvent PostCreditEvent(strEventMsg)
                Exit Function
            ElseIf objAcc.BaseType <> BaseTypeEnum.Assets Then
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0358"), lngClgAcc) & "|"
                RaiseEvent PostCreditEvent(strEventMsg)
                Exit Function
            End If
            With objDalyTrn
                .BranchCode = Me.BranchCode
                .AcNo = lngClgAcc
                .Amount = crTotalRtnClgAmt
                .VoucherType = VoucherTypesEnum.PaymentVoucher
                .VoucherTakenFrom = ModuleTypesEnum.ClearingModule
                ' This entry is typed GL with a GLCredit nature, while the charge postings are
                ' typed CLEARING.
                .TrnType = TransactionTypeEnum.GL
                .CrDr = TransactionNatureEnum.GLCredit
                .Particulars = "Booking Clg Return, GL Entry"
                .OperatorID = Me.OperatorID
                .Supervisor = Me.Supervisor
                .EntryNode = Me.EntryNode
                ' Entry time and ScrollID come from the instance, not from Now and dblTrfBatchNo
                ' as in the charge postings.
                .EntryTime = Me.EntryTime
                .ScrollID = Me.ScrollID
                .AuthorisationNode = Me.EntryNode
                .AuthorisationTime = Now
                .SystemGenerated = 1
                .DenominationFlag = DenominationFlagEnum.eWithoutDenomination
                .TrnProcessType = Enums.EnumClass.TransProcessEnum.ClgNonCBS
                ' The clearing details link the GL entry to the returned cheque's account, branch
                ' and clearing type.
                .ClearingDetails.Acno = Me.Acno
                .ClearingDetails.BranchCode = Me.BranchCode
                .ClearingDetails.ClearingType = Me.ClgType
                If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                    DailyInsForGLCrTotalClgAmt_Return = False
                    Exit Function
                End If
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0359"), objDalyTrn.AcNo, objDalyTrn.Amount, objDalyTrn.TrnAuto)
                RaiseEvent PostCreditEvent(strEventMsg)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForGLCrTotalClgAmt_Return", gModuleName)
        Finally
            objDalyTrn = Nothing
            objAcc = Nothing
            objBranch = Nothing
            objCity = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This method has no Try block, so exceptions from the insert reach the caller without
    ''' LANVOVEXError wrapping.
    ''' </summary>
    Function DailyInsForPLCrTotalChgAmt_Return(ByVal crTotalRtnChgAmt As Object, ByVal vPLChargesAc As Double) As Boolean
        '----During Return of Clg cheques, the Charges Amt is to be inserted from PL
        '--------So, that that pertaining bank can be charged
        Const PLCR As Boolean = True
        DailyInsForPLCrTotalChgAmt_Return = True
        ' The Object amount is assigned to Amount with late-bound conversion, which Option Strict
        ' Off allows.
        Dim objDalyTrn As New bDailyTransactions
        With objDalyTrn
            .BranchCode = Me.BranchCode
            .AcNo = vPLChargesAc
            .Amount = crTotalRtnChgAmt
            .VoucherType = VoucherTypesEnum.PaymentVoucher
            .VoucherTakenFrom = ModuleTypesEnum.ClearingModule
            .TrnType = Enums.EnumClass.TransactionTypeEnum.CLEARING
            ' The PLCr nature credits the charges to the PL account passed in, which balances the
            ' party charges booked by DailyInsForPartyDrChgAmt_Return.
            .CrDr = TransactionNatureEnum.PLCr
            .Particulars = "Clearing Cheque Return Charges"
            .OperatorID = Me.OperatorID
            .Supervisor = Me.Supervisor
            .EntryNode = Me.EntryNode
            .EntryTime = Me.EntryTime
            .AuthorisationNode = Me.EntryNode
            .AuthorisationTime = Now
            .ScrollID = dblTrfBatchNo
            .SystemGenerated = 1
            .DenominationFlag = DenominationFlagEnum.eWithoutDenomination
            .TrnProcessType = Enums.EnumClass.TransProcessEnum.ClgNonCBS
            If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                DailyInsForPLCrTotalChgAmt_Return = False
                ' A failed insert skips the success message and goes straight to releasing the
                ' object.
                GoTo ExitPart
            End If

            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0360"), .AcNo, .Amount, .TrnAuto)
            RaiseEvent PostCreditEvent(strEventMsg)
        End With
ExitPart:
        objDalyTrn = Nothing
    End Function

    ''' <summary>
    ''' Only forwards its arguments to the data layer and wraps any exception.
    ''' </summary>
    Function GetAlreadyReturnMarkedList(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal lgClgBranch As Integer) As DataTable
        Try
            Dim objDBClg As dClearingTransactions
            objDBClg = New dClearingTransactions
            GetAlreadyReturnMarkedList = objDBClg.GetAlreadyReturnMarkedList(iBranchId, vrClgDate, iClgTp, lgClgBank, lgClgBranch)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlreadyReturnMarkedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies each cheque in ObjMultipleChq onto this instance and inserts it. It then links that
    ''' cheque's slip booking to Me.TrnAuto as it stands after the insert. The first failed insert
    ''' returns False and skips the rest, but earlier cheques stay inserted. The Finally block
    ''' always clears ObjMultipleChq, so the collection cannot be reused after this call.
    ''' </summary>
    Function InsertUpdateForMultipleCheques(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        InsertUpdateForMultipleCheques = True
        Dim ctr As Short
        Dim objClgDB As dClearingTransactions
        Try
            objClgDB = New dClearingTransactions
            With ObjMultipleChq
                For ctr = 1 To .Count
                    ' The instance's own fields are overwritten for each cheque, so values left
                    ' over from the previous cheque or the caller are replaced before each insert.
                    Me.setValuesToOwnObject(.Item(ctr))
                    If Not InsertUpdateRecord(UpdateMode) Then
                        InsertUpdateForMultipleCheques = False
                        GoTo ErrPart
                    End If
                    ' The slip booking update must follow the insert so that it receives the
                    ' TrnAuto of this cheque's transaction and not the previous one's.
                    objClgDB.UpdateClgAutoForSlipBooking(.Item(ctr).SlipBookingAuto, Me.TrnAuto)
                    RaiseEvent PostCreditEvent(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0361"), Me.TrnAuto))
                Next
            End With
ErrPart:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateForMultipleCheques", gModuleName)
        Finally
            ObjMultipleChq = Nothing
            objClgDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts all cheques in ObjMultipleChq and then marks the batch's slip booking rows as posted.
    ''' The total amount and the count are taken first because the overload called next clears
    ''' ObjMultipleChq in its Finally block. For example, cheques of 100, 250 and 50 give SlipAmount
    ''' 400 and TotalCheques 3 on every slip row.
    ''' </summary>
    Function InsertUpdateForMultipleCheques(ByVal BatchAuto As Long, ByVal BranchID As Integer) As Boolean
        Const gstrMATRIXColumnName_IsPosted As String = "IsPosted"
        Const gstrMatrixCol_SlipAmount = "SlipAmount"
        Const gstrMatrixCol_TotalCheques = "TotalCheques"
        InsertUpdateForMultipleCheques = True
        Dim ctr As Integer
        Dim TotalCheques As Integer
        Dim Rowctr As Integer
        Dim dblAmount As Decimal = 0
        Dim dt As DataTable
        Dim lRow As DataRow
        Try
            For ctr = 1 To ObjMultipleChq.Count
                dblAmount += Me.ObjMultipleChq.Item(ctr).Amount
            Next
            TotalCheques = Me.ObjMultipleChq.Count
            InsertUpdateForMultipleCheques = Me.InsertUpdateForMultipleCheques(EnumClass.DataUpdateEnum.Insert)
            ' The slip rows are updated only when every cheque was inserted. After a partial
            ' failure they are left as they were.
            If InsertUpdateForMultipleCheques Then

                dt = Me.GetSlipBookingRecords(BatchAuto, BranchID, 0)
                For Each lRow In dt.Rows
                    ' Every row returned for the batch gets the same posted flag, total amount and
                    ' cheque count.
                    lRow(gstrMATRIXColumnName_IsPosted) = 1
                    lRow(gstrMatrixCol_SlipAmount) = dblAmount
                    lRow(gstrMatrixCol_TotalCheques) = TotalCheques
                Next

                Me.InsertUpdateSlipBooking(dt, 0, 0)
                dt.Dispose()
                dt = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateForMultipleCheques", gModuleName)
        Finally
            ObjMultipleChq = Nothing
        End Try

    End Function
    ''' <summary>
    ''' vTransList holds entries ending in "|", each shaped "trnAuto^account^number". For example,
    ''' "101^5^7|102^6^8|" splits into three parts, the last of them empty, and the loop handles the
    ''' first two. A failed entry raises a message but does not stop the loop, so every entry is
    ''' tried.
    ''' </summary>
    Function PassTrnGlobally(ByVal OptionForAutho As EnumClass.TransactionPassRejectEnum, ByVal vTransList As Object) As Boolean

        Dim arrDetails As Object
        Dim tmpArr As Object
        Dim ctr As Integer
        Dim AccNo As Integer
        Dim arrAutho As Object
        Dim OptVal As Boolean
        Dim lgrnAuto As Integer
        Dim dblAcNo As Object
        Dim intSupervisor As Integer
        Dim AuthorisationNode As Integer
        Try
            ' The supervisor and authorisation node are saved once and restored before each entry,
            ' so every entry starts from the values the call began with.
            intSupervisor = Supervisor
            AuthorisationNode = Me.AuthorisationNode

            arrAutho = Split(vTransList, "|")
            OptVal = True
            ' Stopping at UBound minus one skips the text after the last "|", so an entry is
            ' processed only when a "|" follows it.
            For ctr = 0 To UBound(arrAutho) - 1
                arrDetails = Split(arrAutho(ctr), "^")
                lgrnAuto = arrDetails(0)
                AccNo = arrDetails(1)
                dblAcNo = arrDetails(2)

                Supervisor = intSupervisor 'There are 2 seperate class level vars for the SUps and the passing Users.

                Me.AuthorisationNode = AuthorisationNode
                ' The same-passing-user flag is cleared for each entry so a value left by the
                ' previous entry does not carry over.
                blnSamePassingUsr = False
                If OptionForAutho = EnumClass.TransactionPassRejectEnum.Pass Then
                    PassTrnGlobally = PassTrn(lgrnAuto, AccNo, dblAcNo, True)
                ElseIf OptionForAutho = EnumClass.TransactionPassRejectEnum.Reject Then
                    PassTrnGlobally = RejectTrn(lgrnAuto, AccNo, dblAcNo)
                End If

                ' Inside the loop the function's name holds only the current entry's result;
                ' OptVal keeps the overall outcome.
                If Not PassTrnGlobally Then
                    OptVal = False
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0362"), AccNo) & "|"
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
                If OptionForAutho = TransactionPassRejectEnum.Reject And PassTrnGlobally Then
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0363"), AccNo)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If

                If PassTrnGlobally And OptionForAutho = TransactionPassRejectEnum.Pass Then
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0364"), AccNo)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
            Next ctr
            ' The result is False when any entry failed, and True for an empty list. Failures are
            ' also reported through the raised events.
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrnGlobally", gModuleName)
        End Try
        PassTrnGlobally = OptVal
    End Function

    ''' <summary>
    ''' Only whether IsSlips is supplied matters: Nothing is passed on as Nothing, and any other
    ''' value is passed on as True.
    ''' </summary>
    Function GetListForSchdSlip(ByVal pBranchList As String, ByVal OnlyAuthoRcds As Boolean, ByVal pCityCode As String, Optional ByRef IsSlips As Object = Nothing, Optional ByVal homeClearing As Short = 0) As DataTable
        Dim dbClgTrn As dClearingTransactions
        Try
            dbClgTrn = New dClearingTransactions
            If IsNothing(IsSlips) Then
                GetListForSchdSlip = dbClgTrn.GetListForSchdSlip(pBranchList, OnlyAuthoRcds, pCityCode, Nothing, homeClearing)
            Else
                GetListForSchdSlip = dbClgTrn.GetListForSchdSlip(pBranchList, OnlyAuthoRcds, pCityCode, True, homeClearing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSchdSlip", gModuleName)
        Finally
            dbClgTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards its arguments to the data layer unchanged and wraps any exception.
    ''' </summary>
    Function GetBank_BranchListForSlipSchd(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As Object, ByVal vrClgHsLst As Object, ByVal strLots As String, ByVal pCityCode As String, Optional ByVal showClrBankList As Boolean = False) As DataTable
        Dim dbClgTrn As dClearingTransactions
        Try
            dbClgTrn = New dClearingTransactions
            GetBank_BranchListForSlipSchd = dbClgTrn.GetBank_BranchListForSlipSchd(pBranchList, vrBkDateClgTpLst, vrClgHsLst, strLots, pCityCode, showClrBankList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBank_BranchListForSlipSchd", gModuleName)
        Finally
            dbClgTrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the schedule query text built by the data layer from the given filters; only
    ''' exceptions are handled here.
    ''' </summary>
    Function BuildSqlStringForSchd(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As Object, ByVal vrClgHsLst As Object, ByVal vrClgType As Object, ByVal blnInclBanksWith0Chqs As Boolean, ByVal vrBkApprStr As String, ByVal vrBrApprStr As String, ByVal pCityCode As String, Optional ByVal strLots As String = "", Optional ByVal blnBranchWiseSummary As Boolean = False, Optional ByVal showClrBankList As Boolean = False, Optional ByVal homeClearing As Short = 0) As String
        Dim dbClgTrn As dClearingTransactions
        Try
            dbClgTrn = New dClearingTransactions
            BuildSqlStringForSchd = dbClgTrn.BuildSqlStringForSchd(pBranchList, vrBkDateClgTpLst, vrClgHsLst, vrClgType, blnInclBanksWith0Chqs, vrBkApprStr, vrBrApprStr, pCityCode, strLots, blnBranchWiseSummary, showClrBankList, homeClearing)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BuildSqlStringForSchd", gModuleName)
        Finally
            dbClgTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the branch, clearing type, end auto number and service-branch flag to the data
    ''' layer to get the rows for preparing lots.
    ''' </summary>
    Function GetListToPrepareLots(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal lgEndAuto As Integer, Optional ByVal blnIsClearingThroughServiceBranch As Boolean = False) As DataTable
        Dim dbClgTrn As dClearingTransactions
        Try
            dbClgTrn = New dClearingTransactions
            GetListToPrepareLots = dbClgTrn.GetListToPrepareLots(lgBranchId, intClgTp, lgEndAuto, blnIsClearingThroughServiceBranch)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToPrepareLots", gModuleName)
        Finally
            dbClgTrn = Nothing
        End Try
    End Function

End Class
