' Turns a batch of received OCC/OBC items into rows of a DataTable and saves them through a
' dOCCOBCReceive data object. After each save it runs the follow-on posting and marking steps that
' fit the operation. GetRecord loads the batch header into rsMain and its detail items into
' vColRecBatch. InsertUpdateRecord then points the shared field dr at each row and calls FillRs,
' which copies the class properties into that row according to OperationType and ReceiveBy. Each
' later step runs only while the previous one has returned True.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bOCCOBCReceive
    Inherits BusinessCommon
    '--> Error String
    'Master Record

    Private Sub FillRs()
        Try
            ' For add, edit and advice clearing, every column is rewritten. A numeric zero or an
            ' empty string is mostly stored as DBNull, but ReceiveBy, Returned, ReceiveAuthorised
            ' and Realised store 0 instead. IIf evaluates both arguments before choosing and
            ' returns Object.
            If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdd Or OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveEdit Or OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdviceClg Then
                dr("BatchNo") = IIf(BatchNo = 0, DBNull.Value, BatchNo)
                dr("ReceiveBy") = IIf(ReceiveBy = 0, 0, ReceiveBy)
                dr("ReceiveDate") = IIf(IsDateNull(ReceiveDate) = True, DBNull.Value, ReceiveDate)
                dr("Basetype") = IIf(BaseType = 0, DBNull.Value, BaseType)
                dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                dr("BillType") = IIf(BillType = 0, DBNull.Value, BillType)
                dr("OccObcNo") = IIf(Number = 0, DBNull.Value, Number)

                ' When no year has been set, the year is taken from the bank parameters' year-end
                ' date: a year-end date in year N stores N.
                If ReceiveYear > 0 Then
                    dr("ReceiveYear") = ReceiveYear
                Else
                    mBankParameters.GetRecord()
                    dr("ReceiveYear") = Year(mBankParameters.YearEndDate)
                End If
                dr("OCCAmount") = IIf(occamount = 0, DBNull.Value, occamount)
                dr("Commission") = IIf(Commission = 0, DBNull.Value, Commission)
                dr("Postage") = IIf(Postage = 0, DBNull.Value, Postage)
                dr("Exchange") = IIf(Exchange = 0, DBNull.Value, Exchange)
                dr("Rebate") = IIf(Rebate = 0, DBNull.Value, Rebate)
                dr("ODInterest") = IIf(ODInterest = 0, DBNull.Value, ODInterest)
                dr("CreditAmount") = IIf(CreditAmount = 0, DBNull.Value, CreditAmount)
                dr("Returned") = IIf(returned = 0, 0, returned)
                dr("ReturnCode") = IIf(ReturnCode = 0, DBNull.Value, ReturnCode)
                dr("ReceiveAmount") = IIf(ReceiveAmount = 0, DBNull.Value, ReceiveAmount)
                dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr("ReceiveAuthorised") = IIf(receiveauthorised = 0, 0, receiveauthorised)
                dr("Realised") = IIf(realised = 0, 0, realised)
                ' Status is reset to 0 here. The authorise, realise and cancel blocks below set it
                ' to 2, 2 and 9.
                dr("status") = CShort(0)
                ' Non-DD receipts get advice and schedule columns. DD receipts get cheque and
                ' clearing columns instead.
                If ReceiveBy <> EnumClass.ReceiveByEnum.DD Then
                    dr("AdviceDate") = IIf(IsDateNull(AdviceDate) = True, DBNull.Value, AdviceDate)
                    dr("ScheduleNumber") = IIf(schedulenumber = 0, DBNull.Value, schedulenumber)
                    dr("ScheduleType") = IIf(ScheduleType = "", DBNull.Value, ScheduleType)
                    dr("SubTrnCode") = IIf(SubTrnCode = "", DBNull.Value, SubTrnCode)
                    ' A zero GL account is stored as 999 rather than DBNull, unlike the
                    ' neighbouring columns.
                    dr("GLAccount") = IIf(GLAccount = 0, 999, GLAccount)
                    dr("SendingBranchCode") = IIf(SendingBranchCode = 0, DBNull.Value, SendingBranchCode)
                    dr("SendingBranchName") = IIf(SendingBranchName = "", DBNull.Value, SendingBranchName)
                    dr("ReturnCharges") = IIf(ReturnCharges = 0, DBNull.Value, ReturnCharges)
                    dr("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
                    ' Particulars are written only for Transfer receipts when the bank nature is
                    ' D_B or SFB. The cheque number and date are added only for SFB.
                    If ReceiveBy = EnumClass.ReceiveByEnum.Transfer And (GetBankNature = EnumClass.BankNatureEnum.D_B Or GetBankNature = EnumClass.BankNatureEnum.SFB) Then
                        dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                        If GetBankNature = EnumClass.BankNatureEnum.SFB Then
                            dr("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                            dr("ChequeDate") = IIf(IsDateNull(ChequeDate) = True, DBNull.Value, ChequeDate)
                        End If
                    End If
                Else
                    dr("ClearingType") = IIf(ClearingType = "", DBNull.Value, ClearingType)
                    dr("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                    dr("ChequeDate") = IIf(IsDateNull(ChequeDate) = True, DBNull.Value, ChequeDate)
                    dr("chequereference") = IIf(chequereference = "", DBNull.Value, chequereference)
                    ' For DD receipts this replaces the 0 written for Realised above, so a zero
                    ' Realised ends up as DBNull.
                    dr("Realised") = IIf(realised = 0, DBNull.Value, realised)
                    dr("RealiseDate") = IIf(IsDateNull(realisedate) = True, DBNull.Value, realisedate)
                    dr("ReturnCharges") = IIf(ReturnCharges = 0, DBNull.Value, ReturnCharges)
                    dr("ClgBankCode") = IIf(ClgBankCode = 0, DBNull.Value, ClgBankCode)
                    dr("ClgBranchCode") = IIf(ClgBranchCode = 0, DBNull.Value, ClgBranchCode)
                    dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                End If
                dr("ReturnPostage") = IIf(ReturnPostage = 0, DBNull.Value, ReturnPostage)
            End If
            ' These later blocks are independent Ifs that touch only a few columns. For authorise,
            ' DD clear, realise and cancel, the rest of the row keeps the values it was loaded
            ' with.
            If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAuthorise Or OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveDDClear Then
                dr("ReceiveAuthorised") = CByte(1)
                dr("status") = CShort(2)
                dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            End If
            If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveRealise Then
                dr("isrealised") = CByte(1)
                dr("realisedate") = IIf(IsDateNull(realisedate) = True, DBNull.Value, realisedate)
                dr("status") = CShort(2)
            End If
            If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveCancel Then
                dr("iscanceled") = CByte(1)
                dr("ReceiveAuthorised") = IIf(receiveauthorised = 0, 0, receiveauthorised)
                dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr("status") = CShort(9)
            End If
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and module name.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Used only for the branch lookup whose WorkingDate becomes the operation date.
    ''' </summary>
    Public mBranchMaster As New bBranchMaster
    Public mClearingBank As New bClearingBanks
    Public mClaeringBranch As New bClearingBranches
    ''' <summary>
    ''' Holds the batch's detail items. InsertUpdateRecord builds one row per item from it for add
    ''' and edit.
    ''' </summary>
    Public vColRecBatch As New bOCCOBCRecDtlCol
    ''' <summary>
    ''' Loaded from the same branch and batch keys as vColRecBatch whenever GetRecord fetches detail
    ''' data.
    ''' </summary>
    Public vColOrgBatch As New bOCCOBCRecDtlCol
    ''' <summary>
    ''' Read only by FillRs, for the receive-year fallback.
    ''' </summary>
    Public mBankParameters As New bBankParameters
    Dim objBillsCommon As New bBillsCommon
    ''' <summary>
    ''' Returns False if no header row exists for the branch and batch, and then leaves the
    ''' properties unchanged. If a row exists, its values are copied into the properties. With
    ''' pGetColData, the result then depends only on whether the detail collection loads.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, Optional ByVal pGetColData As Boolean = True, Optional ByVal pCheckReceivedAutho As Boolean = False) As Boolean
        Try
            Dim objData As New dOCCOBCReceive
            rsMain = objData.GetRecord(pBranchCode, pBatchNo, Nothing, pCheckReceivedAutho)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                If pGetColData = True Then
                    If vColRecBatch.GetRecords(BranchCode, BatchNo) = True Then
                        GetRecord = True
                        ' The result of loading this second collection is ignored.
                        vColOrgBatch.GetRecords(BranchCode, BatchNo)
                    Else
                        GetRecord = False
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Both branches pass the filter value through unchanged. The result is always
    ''' objData.GetList(pBranchCode, pFilterBatch).
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, Optional ByVal pFilterBatch As Integer = 0) As DataTable
        Try
            Dim objData As New dOCCOBCReceive
            If pFilterBatch = 0 Then
                Return objData.GetList(pBranchCode, 0)
            Else
                Return objData.GetList(pBranchCode, pFilterBatch)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Needs an existing branch, because the branch's working date is passed as the operation date
    ''' to every posting and marking step. An unknown branch appends a message to ErrorStr and
    ''' returns False before anything is saved.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            ErrorStr = ""
            Dim operDate As Object = ""
            With mBranchMaster
                If .GetRecord(BranchCode) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0274") & vbCrLf
                    Return False
                End If
                operDate = .WorkingDate
            End With

            Dim objData As New dOCCOBCReceive
            ' Keeps the NewRow and Rows calls below from failing when no record has been loaded
            ' yet.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' On insert the current keys are reloaded without detail data, so rsMain gets the
                ' table's structure. The batch number is then replaced by the next one from the
                ' data layer, and the new rows carry that number.
                Call GetRecord(BranchCode, BatchNo, False)
                BatchNo = objData.SetNextBatchNumber(BranchCode)
            End If

            If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdd Or OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveEdit _
                Or OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdviceClg Then
                ' On edit the loaded rows are discarded, and the batch is rebuilt wholly from
                ' vColRecBatch.
                If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveEdit Then rsMain.Rows.Clear()
                ' Advice clearing writes a single row from the current properties instead of one
                ' row per detail item.
                If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdviceClg Then
                    dr = rsMain.NewRow
                    rsMain.Rows.Add(dr)
                    FillRs()
                Else
                    Dim i As Short = 1
                    Dim ColCount As Short = vColRecBatch.Count
                    ' The collection is 1-based, so with 3 items i takes 1, 2 and 3. With no items
                    ' no rows are added, and the table is saved as it stands.
                    Do While i < ColCount + 1
                        dr = rsMain.NewRow
                        rsMain.Rows.Add(dr)
                        With vColRecBatch.Item(i)
                            BaseType = .BaseType
                            BillType = .billtype
                            Commission = .Commission
                            CreditAmount = .CreditAmount
                            Exchange = .Exchange
                            Number = .number
                            occamount = .OCCAmount
                            ODInterest = .ODInterest
                            Postage = .Postage
                            Rebate = .Rebate
                            ReturnCharges = .ReturnCharges
                            returned = .Returned
                            ReturnCode = .ReturnCode
                            GLAccount = .GLAccountNo
                            ReceiveYear = .receiveyear
                            ReturnPostage = .ReturnPostage
                        End With
                        FillRs()
                        i = i + 1
                    Loop
                End If

                ' Saves the table first. Edit then runs the revoke marking, advice clearing runs
                ' fExecAdvClr, and all three operations finish with the authorisation marking.
                ' Each step is skipped once a result is False.
                InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
                If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveEdit Then
                    If InsertUpdateRecord = True Then
                        InsertUpdateRecord = fMarkOCCOBCRecRevoke(BranchCode, BatchNo, operDate)
                    End If
                End If

                If OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdviceClg Then
                    If InsertUpdateRecord = True Then
                        InsertUpdateRecord = fExecAdvClr(operDate)
                    End If
                End If
                If InsertUpdateRecord = True Then
                    InsertUpdateRecord = fMarkOCCOBCRecAuthorised(BranchCode, BatchNo, operDate, False, True, False)
                End If
            ElseIf OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveDDClear Then
                Dim i As Short = 1
                Dim ColCount As Short = vColRecBatch.Count
                ' Accepting changes first marks the loaded rows unchanged, so the save sees only
                ' the edits FillRs makes to each row.
                rsMain.AcceptChanges()
                ' The class field dr is the loop variable, which is how FillRs reaches each loaded
                ' row in turn.
                For Each dr In rsMain.Rows
                    FillRs()
                Next
                InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
                ' After the save, DD receipts post account entries and Clearing receipts run
                ' advice clearing, each followed by the authorisation marking. For any other
                ' ReceiveBy, the result is just the save result.
                If ReceiveBy = EnumClass.ReceiveByEnum.DD Then
                    If InsertUpdateRecord = True Then InsertUpdateRecord = fPostAcEntriesForDDClr(operDate)
                    If InsertUpdateRecord = True Then
                        InsertUpdateRecord = fMarkOCCOBCRecAuthorised(BranchCode, BatchNo, operDate, False, False, False)
                    End If

                ElseIf ReceiveBy = EnumClass.ReceiveByEnum.Clearing Then

                    If InsertUpdateRecord = True Then InsertUpdateRecord = fExecAdvClr(operDate)
                    If InsertUpdateRecord = True Then
                        InsertUpdateRecord = fMarkOCCOBCRecAuthorised(BranchCode, BatchNo, operDate, False, False, False)
                    End If
                End If

            ElseIf OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveCancel Then
                Dim i As Short = 1
                Dim ColCount As Short = vColRecBatch.Count
                ' Without AcceptChanges, rows loaded unchanged are updated in place. The save is
                ' followed by the revoke marking.
                For Each dr In rsMain.Rows
                    FillRs()
                Next
                InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
                If InsertUpdateRecord = True Then
                    InsertUpdateRecord = fMarkOCCOBCRecRevoke(BranchCode, BatchNo, operDate)
                End If
            ElseIf OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveRealise Then
                ' Realisation saves no rows here. It runs cheque clearing, then the authorisation
                ' marking with its first flag set to True.
                InsertUpdateRecord = fExecCHQClr(operDate)
                If InsertUpdateRecord = True Then
                    InsertUpdateRecord = fMarkOCCOBCRecAuthorised(BranchCode, BatchNo, operDate, True, False, False)
                End If
            ElseIf OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveRevokRealisation Then

                If InsertUpdateRecord = True Then
                    InsertUpdateRecord = fMarkOCCOBCRecAuthorised(BranchCode, BatchNo, operDate, False, False, True)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function SaveAll()


    End Function
    Public Function AbortAll()


    End Function

End Class
