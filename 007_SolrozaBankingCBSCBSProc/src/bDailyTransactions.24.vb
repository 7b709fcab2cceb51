' Posts and prepares transfer vouchers by loading fields onto the current object (Me), checking
' them with IsValid and writing them with InsertUpdateRecord. Values set for one posting stay on
' the object for the next one unless they are overwritten, and only GenerateIRChargesVouchers
' calls InitTrn first. Back-dated corrections read an original entry, post its reversal to the old
' account and an opposite entry to the new account, and then commit both with SaveAll. Clearing
' files are handled in two steps: ProcessingNormalAsciiFileData parses fixed-width records into
' caret-delimited lists, and MakeEntryOFNormalAsciiData posts the voucher list that the first step
' returns.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bDailyTransactions
	Inherits BusinessCommon
	Implements IDisposable



    ''' <summary>
    ''' Moves an earlier entry from one account to another without changing its amount. The entry is
    ''' reversed on dblOldAcno and posted with the opposite side on dblNewAcno. Both postings take
    ''' the branch working date as their transaction date and vNewEffectiveDate as their value date.
    ''' On success the function returns True, and strRtnAutoNos holds both voucher numbers and the
    ''' scroll id. Any failure jumps to Cleanup and returns False without calling SaveAll.
    ''' </summary>
    Public Function MakeBackDatedCorrectionEntries(ByVal dblOldAcno As Double, ByVal lgOrgRecNo As Integer, ByVal lgOrgBranchId As Integer, ByVal vOrgTrnDate As Object, ByVal dblNewAcno As Double, ByVal vNewEffectiveDate As Object, ByVal strParticulars As String, ByVal lgBranchId As Integer, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer, ByRef strRtnAutoNos As String) As Boolean
        Dim bRtn As Boolean
        Dim dblNewAmount As Decimal
        Dim shCustType, shOrgCrDr As Short
        Dim lgChqNo As Integer
        Dim objDT As New dDailytransactions
        Dim rsTrnData As New DataTable
        Dim strAuto, strTemp As String
        Dim itemp, itemp1 As Object
        Try
            MakeBackDatedCorrectionEntries = False

            objDT = New dDailytransactions
            shCustType = Me(dblOldAcno)

            ' Get the data from the daily Transactions
            itemp = FetchWorkingDate(lgBranchId)

            ' Entries dated before the current working date are read from the monthly store, and
            ' entries dated on or after it are read from the daily store. The lookup key is the
            ' original branch, date and record number.
            If CDate(vOrgTrnDate) < CDate(itemp) Then
                rsTrnData = objDT.GetRecordFromMonthly(lgOrgBranchId, CDate(vOrgTrnDate), lgOrgRecNo, "", Nothing, False)
            Else
                rsTrnData = objDT.GetRecord(lgOrgBranchId, CDate(vOrgTrnDate), lgOrgRecNo, "", Nothing)
            End If

            ' No matching row means there is nothing to reverse, so the function sets ErrorStr and
            ' returns False.
            If rsTrnData.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0353")
                GoTo Cleanup
            End If
            '************ Getting the transaction data to reversal ***********

            lgChqNo = IIf(IsDBNull(rsTrnData.Rows(0).Item("ChequeNumber")), 0, rsTrnData.Rows(0).Item("ChequeNumber"))
            ' A missing cheque date becomes an empty string. That empty string is what the check
            ' near the end of the field setup uses to fall back to the working date.
            itemp1 = IIf(IsDBNull(rsTrnData.Rows(0).Item("ChequeDate")), "", rsTrnData.Rows(0).Item("ChequeDate"))
            shOrgCrDr = rsTrnData.Rows(0).Item("CrDr")

            dblNewAmount = CType(rsTrnData.Rows(0).Item("Amount"), Decimal)
            ' The caller's particulars are followed by a formatted reference built from the
            ' original record number, cheque number and cheque date. The result is cut to 100
            ' characters.
            strTemp = Left(strParticulars & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0354"), lgOrgRecNo, lgChqNo, itemp1), 100)

            ' This is the original Account Number
            Me.AcNo = dblOldAcno
            Me.AcType = shCustType
            Me.BranchCode = lgBranchId
            Me.Particulars = strTemp

            ' A CrDr value below 4 is counted as a credit elsewhere in this class, so an original
            ' credit is reversed here with a transfer debit, and any other value is reversed with
            ' a transfer credit.
            If shOrgCrDr < 4 Then
                Me.CrDr = Enums.EnumClass.TransactionNatureEnum.TransferDebit
                Me.TrnType = Enums.EnumClass.TransactionNatureEnum.TransferDebit
            Else
                Me.CrDr = Enums.EnumClass.TransactionNatureEnum.TransferCredit
                Me.TrnType = Enums.EnumClass.TransactionNatureEnum.TransferCredit
            End If

            Me.Amount = dblNewAmount

            Me.EntryNode = lgEntryNode
            Me.OperatorID = lgOpr
            Me.VoucherType = Enums.EnumClass.VoucherTypesEnum.CashVoucher
            Me.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Accounting

            Me.ValueDate = vNewEffectiveDate
            Me.TrnDate = itemp
            ' Unusual processing is set again before the second insert, which suggests the insert
            ' may change this value.
            Me.TrnProcessType = Enums.EnumClass.TransProcessEnum.UnusualTransaction   ' Force post
            If CStr(itemp1) = "" Then
                Me.ChequeDate = itemp
            End If

            ' Validation runs only once, on the old-account leg. The new-account leg reuses the
            ' same amount, dates and particulars without being validated again.
            If Not Me.IsValid() Then
                GoTo Cleanup
            End If

            ' Update the one reversal from the Original Account Number
            bRtn = Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)

            If bRtn = True Then
                ' The first voucher number is captured now, because TrnAuto is about to be cleared
                ' for the second posting.
                strAuto = CStr(Me.TrnAuto)

                ' Post the entry to the new Account Number
                shCustType = Me(dblNewAcno)
                Me.AcNo = dblNewAcno
                Me.AcType = shCustType
                ' The new account receives the side opposite to the reversal, which is the same
                ' side as the original entry.
                If shOrgCrDr < 4 Then
                    Me.CrDr = Enums.EnumClass.TransactionNatureEnum.TransferCredit
                    Me.TrnType = Enums.EnumClass.TransactionNatureEnum.TransferCredit
                Else
                    Me.CrDr = Enums.EnumClass.TransactionNatureEnum.TransferDebit
                    Me.TrnType = Enums.EnumClass.TransactionNatureEnum.TransferDebit
                End If
                ' TrnAuto is cleared so the second insert is not tied to the first voucher's
                ' number, which is already held in strAuto.
                Me.TrnAuto = 0
                Me.TrnProcessType = Enums.EnumClass.TransProcessEnum.UnusualTransaction   ' Force post
                bRtn = Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                If bRtn = False Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0355")
                    GoTo Cleanup
                End If
                ' strRtnAutoNos is built as the first voucher number followed by a formatted piece
                ' containing the second voucher number, "|" and the scroll id, and it ends with
                ' "|".
                strAuto = strAuto & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0356"), Me.TrnAuto, "|", Me.ScrollID) & "|"
                strRtnAutoNos = strAuto
            Else
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0355")
                GoTo Cleanup
            End If

            ' SaveAll is reached only after both inserts succeed, so a correction is committed as
            ' a pair or not at all by this method.
            Me.SaveAll()
            MakeBackDatedCorrectionEntries = True
            Exit Function
' Failure paths land here, and the function's value is still the False set at the start.
Cleanup:
            rsTrnData = Nothing
            objDT = Nothing

        Catch ex As Exception
            ' Each method in this class rethrows exceptions wrapped through LANVOVEXError,
            ' together with a method name and g_modName.
            Throw LANVOVEXError(ex, "MakeBackDatedCorrectionEntries", g_modName)
        End Try
    End Function

    '*********************************************************************************
    ' This procedure reads the normal clearing data that comes from 'NDC',
    ' validates each record and returns the credit, debit, voucher and invalid data.
    '*********************************************************************************
    Public Function ProcessingNormalAsciiFileData(ByVal sDataToProcess As String, ByVal lgBranchId As Integer, ByVal iOpr As Integer, _
                                 ByVal lgEntryNode As Integer, ByRef sRtnInValidData As String, ByRef sRtnCrData As String, _
                                 ByRef sRtnDrData As String, ByRef sRtnVoucherData As String, ByRef crTotCrAmt As Decimal, ByRef crTotDrAmt As Decimal, ByRef crTotRmgAmt As Decimal, ByRef bTrfBatchTallied As Boolean) As Boolean

        ' Splits the "|"-separated input into fixed-width records and validates each one by
        ' loading it onto the object. Valid records go to the credit or debit list and to the
        ' voucher list, and invalid ones go to the invalid list. The three total arguments are
        ' added to, not reset, so the caller must pass zeros to get totals for this file only.
        Dim intRecCount As Integer
        Dim bRtn As Boolean
        Dim strData, strCrData, strDrData, strVchData, strTmpVchData As String
        Dim InValidData As String = ""
        Dim bRtnStatus As Boolean
        Dim vTrnData, vRowData, vDate As Object
        strCrData = ""
        strTmpVchData = ""
        strDrData = ""
        Try
            strData = sDataToProcess
            bRtn = False
            vDate = FetchWorkingDate(lgBranchId)

            ' Each "|" segment is one record. An empty segment is not skipped here, unlike in
            ' MakeEntryOFNormalAsciiData.
            vRowData = Split(sDataToProcess, "|")
            For intRecCount = 0 To UBound(vRowData)

                vTrnData = Split(vRowData(intRecCount), " ")

                ' Fixed-width record: account in columns 1-13, CrDr in 14-15, amount in 16-29,
                ' cheque number in 30-36 and particulars in 37-66. For example, "0000000012345"
                ' followed by "01" gives account 12345 with CrDr 1. An empty record, such as one
                ' after a trailing "|", makes CDbl throw, and the error is rethrown through
                ' LANVOVEXError.
                Me.AcNo = CDbl(Mid(vRowData(intRecCount), 1, 13))
                Me.BranchCode = lgBranchId
                Me.TrnDate = vDate
                Me.ChequeDate = vDate
                ' Val returns 0 when the text is not numeric, so a malformed CrDr, amount or
                ' cheque field becomes zero instead of raising an error.
                Me.CrDr = Val(Mid(vRowData(intRecCount), 14, 2))
                Me.Amount = Val(Mid(vRowData(intRecCount), 16, 14))
                Me.ChequeNumber = Val(Mid(vRowData(intRecCount), 30, 7))
                Me.Particulars = Mid(vRowData(intRecCount), 37, 30)
                Me.TrnType = Enums.EnumClass.TransactionNatureEnum.TransferCredit
                Me.VoucherType = Enums.EnumClass.VoucherTypesEnum.CashVoucher
                Me.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.NDCClearing
                OperatorID = iOpr
                Me.EntryNode = lgEntryNode

                bRtnStatus = Me.IsValid()
                ' This display line includes the account name and is read after IsValid. It is the
                ' form kept for the credit, debit and invalid lists.
                strVchData = Me.AcNo & "^" & myAccount.Name & "^" & Me.CrDr & "^" & Me.Amount & "^" & Me.ChequeNumber & "^" & Me.Particulars
                If bRtnStatus = True Then
                    ' A CrDr value below 4 adds to the credit total, and any other value adds to
                    ' the debit total. For example, two valid records, 100 with CrDr 1 and 100
                    ' with CrDr 5, give credit 100 and debit 100.
                    If Me.CrDr < 4 Then
                        crTotCrAmt = crTotCrAmt + Me.Amount
                        strCrData = strCrData & strVchData & "|"
                    Else
                        crTotDrAmt = crTotDrAmt + Me.Amount
                        strDrData = strDrData + strVchData + "|"
                    End If

                    ' The voucher list uses the layout A/C^CrDr^Amount^ChqNo^ChqDate^Particulars,
                    ' which is the layout MakeEntryOFNormalAsciiData splits and posts.
                    strVchData = Me.AcNo & "^" & Me.CrDr & "^" & Me.Amount & "^" & Me.ChequeNumber & "^" & Me.ChequeDate & "^" & Me.Particulars
                    strTmpVchData = strTmpVchData & strVchData & "|"
                Else                    ''If bRtnStatus = True Then
                    ' An invalid record's amount goes into the remaining total only and is not
                    ' counted on either side of the balance check.
                    crTotRmgAmt = crTotRmgAmt + Me.Amount
                    InValidData = InValidData & strVchData & "|"
                End If                  ''If bRtnStatus = True Then
            Next

            sRtnCrData = strCrData  'Credit voucher data
            sRtnDrData = strDrData  'Debit voucher data
            sRtnInValidData = InValidData
            sRtnVoucherData = strTmpVchData

            ' The batch counts as tallied only when the accumulated credit and debit totals are
            ' exactly equal, as in the 100 and 100 example above.
            If crTotCrAmt = crTotDrAmt Then
                bTrfBatchTallied = True
            Else
                bTrfBatchTallied = False
            End If
            bRtn = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessingDDBCAsciiFileData", g_modName)
        End Try
        Return bRtn
    End Function
    '***********************************************************************************************
    ' This procedure is for NDC transfer.
    ' NDC file would have this data comes as intermediate like below.
    '***********************************************************************************************
    Public Function MakeEntryOFNormalAsciiData(ByVal lgBranchId As Integer, ByVal iOpr As Integer, ByVal lgEntryNode As Integer, ByVal strData As String) As Boolean
        '
        ' This function is to enter the voucher data from the ascii text to voucher
        '
        Dim intRecCount As Integer
        ' Holds the scroll id of the first record posted, which is reported once the whole batch
        ' has been posted.
        Dim intScrollId As Integer
        Dim blnRtn As Boolean
        Dim vTemp, vTemp1, vTemp2 As Object
        Try
            vTemp2 = FetchWorkingDate(lgBranchId)
            ' An empty input posts nothing and leaves the function's value at False.
            If strData <> "" Then
                intScrollId = 0
                blnRtn = False

                'Data coming as like below
                'NDC File
                'A/C^CrDr^Amount^ChqNo^ChqDate^Particulars
                vTemp = Split(strData, "|")
                For intRecCount = 0 To UBound(vTemp)
                    vTemp1 = Split(vTemp(intRecCount), "^")
                    ' Empty segments, such as the one after a trailing "|", are skipped. A
                    ' non-empty segment with fewer than six caret fields fails on the index and is
                    ' rethrown.
                    If CStr(vTemp(intRecCount)) = "" Then Continue For

                    Me.AcNo = Val(vTemp1(0))
                    Me.BranchCode = lgBranchId
                    Me.TrnDate = vTemp2
                    Me.CrDr = Val(vTemp1(1))
                    Me.Amount = Val(vTemp1(2))
                    Me.ChequeNumber = Val(vTemp1(3))
                    Me.ChequeDate = vTemp1(4)
                    Me.Particulars = vTemp1(5)

                    Me.TrnType = Enums.EnumClass.TransactionNatureEnum.TransferCredit
                    Me.OperatorID = iOpr
                    Me.EntryNode = lgEntryNode

                    Me.VoucherType = Enums.EnumClass.VoucherTypesEnum.NDCReject
                    Me.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.NDCTransfer

                    ' Each record is inserted on its own as it is read. If a record fails, the
                    ' loop stops and returns False, and this method does not undo records that
                    ' were already inserted.
                    blnRtn = Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)

                    If blnRtn = False Then
                        MakeEntryOFNormalAsciiData = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0357")) 'Error occured.')
                        Exit Function
                    Else
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0358"), Me.TrnAuto)) 'Voucher No: & .TrnAuto & Generated.')
                    End If

                    If intScrollId = 0 Then
                        intScrollId = Me.ScrollID
                    End If
                Next

                ' Success is reported only when the last attempted insert succeeded. Otherwise the
                ' function's value stays False.
                If blnRtn Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0359"), intScrollId)) 'Voucher No: & intScrollId & Passed Successfully.'

                    MakeEntryOFNormalAsciiData = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MakeEntryOFNormalAsciiData", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the charge calculation straight to GetChargesAmount. iPatternNo is passed by
    ''' reference, so any change the callee makes to it reaches the caller.
    ''' </summary>
    Private Function getCalChargesAmount(ByVal iChgType As Enums.EnumClass.ChargesPatternIdEnum, ByRef iPatternNo As Short, ByVal crAmount As Decimal) As Decimal
        Try
            getCalChargesAmount = GetChargesAmount(iChgType, iPatternNo, crAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCalChargesAmount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reduces a calculated charge by any waiver percentage found for the account, charge type and
    ''' date. For example, a charge of 200 with a 25% waiver gives 200 - (200 * 25) / 100 = 150.
    ''' With no waiver record, or a percentage of zero or less, the amount comes back unchanged.
    ''' </summary>
    Private Function getWaivedCharges(ByVal dblAcNo As Double, ByVal vTrnDate As Object, ByVal iChgType As Enums.EnumCharges.ChargesEnum, ByVal crCalcAmount As Decimal) As Decimal
        Dim objChgWv As bChargesWaiver
        Try
            'Check Waiver is available or not and get the percentage

            objChgWv = New bChargesWaiver
            getWaivedCharges = crCalcAmount
            ' If Waiver is present then calculate the final amount
            If objChgWv.GetRecordByAcno_ChgType_Date(dblAcNo, vTrnDate, iChgType) = True Then
                If objChgWv.Percentage > 0 Then
                    getWaivedCharges = crCalcAmount - (crCalcAmount * objChgWv.Percentage) / 100
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getWaivedCharges", g_modName)
        Finally
            objChgWv = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts a charge as a pair of system-generated transfers: a debit of pInwdChgAmt on dblAcNo,
    ''' then a credit of the same amount on dblPLAcno. The function returns False and raises a
    ''' notify message if either insert fails. If the first insert fails, the second is not
    ''' attempted.
    ''' </summary>
    Private Function GenerateIRChargesVouchers(ByVal dblAcNo As Long, ByVal dblPLAcno As Long, ByVal lgBranchId As Integer, ByVal pTrnAmt As Decimal, ByVal pInwdChgAmt As Decimal, _
                                         ByVal pOpr As Integer, ByVal pNodeId As Integer, ByVal pTrnDate As Object, ByVal pCheqDate As Object, ByVal pCheqNo As Integer) As Boolean
        Try
            GenerateIRChargesVouchers = True
            ' InitTrn runs first so the voucher starts from initialised fields rather than from
            ' whatever an earlier posting left on the object.
            InitTrn()
            Me.AcNo = dblAcNo
            Me.BranchCode = lgBranchId
            Me.Amount = pInwdChgAmt
            Me.CrDr = Enums.EnumClass.TransactionNatureEnum.TransferDebit
            Me.TrnType = 15
            Me.TrnDate = pTrnDate
            Me.ChequeDate = pCheqDate
            Me.ChequeNumber = 0
            ' The particulars quote the cheque number, while the voucher's own cheque number is
            ' set to 0.
            Me.Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0360"), pCheqNo)
            Me.OperatorID = pOpr
            Me.Supervisor = pOpr
            Me.EntryNode = pNodeId
            Me.AuthorisationNode = pNodeId
            Me.AuthorisationTime = Now ' This is done to easy display in the slip.
            Me.TrnProcessType = Enums.EnumClass.TransProcessEnum.SystemGeneratedTransaction
            Me.SystemGenerated = 1
            Me.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Accounting
            Me.VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher

            If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = True Then
                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0361"), Me.TrnAuto, pInwdChgAmt)) 'Charges Reversal Voucher: & .TrnAuto & Amount: & pInwdChgAmt & generated successfully.')
                ' Only the account, side, particulars, authorisation time and process type change
                ' for the second leg. The amount, dates, operator and voucher type carry over from
                ' the debit.
                Me.AcNo = dblPLAcno
                Me.CrDr = Enums.EnumClass.TransactionNatureEnum.TransferCredit
                ' TrnAuto still holds the debit voucher's number at this point, so the credit's
                ' particulars refer back to the debit voucher.
                Me.Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0362"), dblAcNo, Me.TrnAuto)
                Me.AuthorisationTime = Now ' This is done to easy display in the slip.
                Me.TrnProcessType = Enums.EnumClass.TransProcessEnum.SystemGeneratedTransaction
                If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = True Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0363"), Me.TrnAuto, Enums.EnumClass.PassingIndTrnEnum.OtherBranchCHG)) 'Charges Passing Voucher: & .TrnAuto & is passed under & CH & Other Branch Charges.')
                Else
                    GenerateIRChargesVouchers = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0364")) 'Error Occured while transferring charges account.')

                End If

            Else
                GenerateIRChargesVouchers = False
                RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0365"))  'Error Occured while transferring charges.')
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateIRChargesVouchers", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the matching transactions through the data layer, using the branch working date, and
    ''' labels them by status. Rows with status 0 get a status description. Rows with status 1 are
    ''' kept only when their passing indicator marks other-branch charges, and all other status-1
    ''' rows are removed. Rows with any other status are left as they are.
    ''' </summary>
    Public Function GetListForSpecifiedCriterias(ByVal lgBranchId As Integer, ByVal vFDate As Object, ByVal vTDate As Object, ByVal crFAmount As Decimal, ByVal crTAmount As Decimal, ByVal lgChqNo As Integer, Optional ByVal authoUnautho As Short = 0, Optional ByVal iClgBk As Short = 0, Optional ByVal iClgBr As Short = 0) As DataTable
        'Added for Clg Bank and Clg Branch
        '        Added Parameter authoUnautho for Authorised / Unauthorised Filter
        Dim dldata As New DataTable
        Dim rs As DataRow
        Dim oDailyTrn As dDailytransactions
        Try
            Dim vDate As Object = FetchWorkingDate(lgBranchId)
            oDailyTrn = New dDailytransactions
            dldata = oDailyTrn.GetListForSpecifiedCriterias(lgBranchId, vDate, vFDate, vTDate, crFAmount, crTAmount, lgChqNo, authoUnautho, iClgBk, iClgBr)

            If dldata IsNot Nothing AndAlso dldata.Rows.Count <> 0 Then
                For Each rs In dldata.Rows
                    If rs("Status") = 0 Then
                        rs("StatDesc") = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0366")  'NoAuth
                    End If
                    If rs("Status") = 1 Then
                        ' A null passing indicator is treated as 0, so such a status-1 row is
                        ' removed.
                        If IIf(IsDBNull(rs("PassingIndicator")), 0, rs("PassingIndicator")) = Enums.EnumClass.PassingIndTrnEnum.OtherBranchCHG Then
                            rs("StatDesc") = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0367") 'Charges
                        Else
                            rs.Delete()
                        End If
                    End If
                Next

                ' Rows marked with Delete are dropped from the table when AcceptChanges runs.
                dldata.AcceptChanges()
                ' If filtering removed every row, the function returns Nothing rather than an
                ' empty table.
                If dldata IsNot Nothing AndAlso dldata.Rows.Count > 0 Then
                    Return dldata
                Else
                    Return Nothing
                End If

            Else
                ' When the data layer returns Nothing or no rows, that result is passed back
                ' unchanged.
                Return dldata
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSpecifiedCriterias", g_modName)
        End Try
    End Function

    ' ChangeImmediatePrint W.E.F 01-03-2006
    Public Function UpdateImmediatePrintFlag(ByVal lgBranchId As Integer, ByVal lgAuto As Integer) As Boolean
        Dim dlDailyTrn As New dDailytransactions
        Try
            ' The initial True is always replaced by the data layer's result.
            UpdateImmediatePrintFlag = True
            dlDailyTrn = New dDailytransactions
            UpdateImmediatePrintFlag = dlDailyTrn.UpdateImmediatePrintFlag(lgBranchId, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateImmediatePrintFlag", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' The callee takes the cheque number first and the account number second, which is the reverse
    ''' of this method's parameter order.
    ''' </summary>
    Private Function getHowManyTimesChequeReturn(ByVal dblAcNo As Double, ByVal lgChqNo As Integer) As Short
        Dim obj As New bInwardReturn
        Try
            obj = New bInwardReturn
            getHowManyTimesChequeReturn = obj.NoofTimesChequeReturned(lgChqNo, dblAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getHowManyTimesChequeReturn", g_modName)
        End Try
    End Function

    'UpdateDataNotFound W.E.F. 16 Aug 2008
    Public Function UpdateDataNotFoundPrint(ByVal lgBranchId As Integer, ByVal lgAuto As Integer) As Boolean
        Dim dlDailyTrn As New dDailytransactions
        Try
            ' Like UpdateImmediatePrintFlag, this returns whatever the data layer reports for the
            ' branch and voucher number.
            UpdateDataNotFoundPrint = True
            dlDailyTrn = New dDailytransactions
            UpdateDataNotFoundPrint = dlDailyTrn.UpdateDataNotFoundPrint(lgBranchId, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateImmediatePrintFlag", g_modName)
        End Try
    End Function

End Class
