Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dDailytransactions
	Inherits DataCommon
	
	''' <summary>
	''' Only active (status 0), unauthorised rows with type below 26 of this branch and scroll are
	''' returned. The sibling batch queries below use the same filter.
	''' </summary>
	Public Function GetRSForLoanAdvRecoveryFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Try
			Dim strQuery As String
			
			'we dont need account number to filter out the oustanding adv entreis
			' because the whole batch will be authorised by supervisor before commit so no
			' standing instruction will check for balance against entire single ouststanding advance
			strQuery = GetSelectQuery("dailytransactions") & _
				" where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
				" and status = 0 and authorised = 0 and type < 26 and vouchertype = " & VoucherTypesEnum.vLoanAdvRecoverD
			
			GetRSForLoanAdvRecoveryFromTransferBatch = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			' Every failure is wrapped with the method and module name and rethrown, so callers
			' never receive a partial table.
			Throw LANVOVEXError(ex, "GetRSForLoanAdvRecoveryFromTransferBatch", g_modName)
			
		End Try
		
	End Function

	Public Function GetRSForLoanPrecloserFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Try
			Dim strQuery As String
			
			'we dont need account number to filter out the oustanding adv entreis
			' because the whole batch will be authorised by supervisor before commit so no
			' standing instruction will check for balance against entire single ouststanding advance
			strQuery = GetSelectQuery("dailytransactions") & _
				" where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
				" and status = 0 and authorised = 0 and type < 26 and vouchertype = " & VoucherTypesEnum.vLoanPreclosing
			
			GetRSForLoanPrecloserFromTransferBatch = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRSForLoanPrecloserFromTransferBatch", g_modName)
			
		End Try
		
	End Function

	Public Function GetRSForLoanSubsidyFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Try
			Dim strQuery As String
			
			'we dont need account number to filter out the oustanding adv entreis
			' because the whole batch will be authorised by supervisor before commit so no
			' standing instruction will check for balance against entire single ouststanding advance
			strQuery = GetSelectQuery("dailytransactions") & _
				" where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
				" and status = 0 and authorised = 0 and type < 26 and vouchertype = " & VoucherTypesEnum.LoanSubsidy
			
			GetRSForLoanSubsidyFromTransferBatch = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRSForLoanSubsidyFromTransferBatch", g_modName)
			
		End Try
		
	End Function

	Public Function GetRSForCPCSTransFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Try
			Dim strQuery As String
			
			'we dont need account number to filter out the oustanding adv entreis
			' because the whole batch will be authorised by supervisor before commit so no
			' standing instruction will check for balance against entire single ouststanding advance
			strQuery = GetSelectQuery("dailytransactions") & _
				" where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
				" and status = 0 and authorised = 0 and type < 26 and (vouchertype = " & VoucherTypesEnum.vConsolidtFromCR & _
				" OR vouchertype = " & VoucherTypesEnum.vConsolidtFromDR & ")"

			GetRSForCPCSTransFromTransferBatch = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRSForCPCSTransFromTransferBatch", g_modName)
			
		End Try
		
	End Function

	Public Function GetRsForNewTD_RD(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Try
			Dim strQuery As String
			
			'we dont need account number to filter out the oustanding adv entreis
			' because the whole batch will be authorised by supervisor before commit so no
			' standing instruction will check for balance against entire single ouststanding advance
			strQuery = GetSelectQuery("dailytransactions") & _
                        " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
                        " and status = 0 and authorised = 0 and type < 26 and vouchertype in (" & VoucherTypesEnum.vTDDepositScheme & _
                        "," & VoucherTypesEnum.RecurringDeposit & ")"
            ' The second part picks entries of other branches whose transactioncode is this branch
            ' and which are already authorised. It cannot overlap the first part, which requires
            ' authorised = 0, so union all returns no duplicates.
            strQuery = strQuery & " union all  " & GetSelectQuery("dailytransactions") & _
                " where transactioncode = " & iBranchCode & " and transactioncode <> branchcode and scrollid = " & _
                iBatchID & " and status = 0 and authorised = 1 and status =0  and type < 26 and vouchertype in (" & _
                VoucherTypesEnum.vTDDepositScheme & "," & VoucherTypesEnum.RecurringDeposit & ")"
			
			GetRsForNewTD_RD = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRsForNewTD_RD", g_modName)
			
		End Try
		
	End Function
	
	Public Function InsertTrfBatchInComplete(ByVal intTrfBatchID As Integer) As Short
        Dim rsTmp As DataTable
		Dim strQuery As String
		
		Try
            strQuery = GetSelectQuery("TrfBatchInComplete") & " where TrfBatchId = " & intTrfBatchID

            ' The existing rows are read first, so a batch is recorded only once. When it is
            ' already recorded, the existing row count is returned (for example 1) instead of the
            ' insert result.
            rsTmp = OpenDataTable(strQuery)

            ' Oracle has no identity column for Auto here, so the value comes from
            ' SEQ_TrfBatchInComplete. Other databases get only TrfBatchId.
            If Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strQuery = "Insert Into TrfBatchInComplete (Auto,TrfBatchId) values (SEQ_TrfBatchInComplete.NextVal," & intTrfBatchID & ") "
            Else
                strQuery = "Insert Into TrfBatchInComplete (TrfBatchId) values (" & intTrfBatchID & ") "
            End If

            If rsTmp.Rows.Count = 0 Then
                InsertTrfBatchInComplete = ExecuteQuery(strQuery)
            Else
                InsertTrfBatchInComplete = rsTmp.Rows.Count
            End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertTrfBatchInComplete", g_modName)
		End Try
	End Function
	
	Public Function DeleteTrfBatchInCompleteEntry(ByVal intTrfBatchID As Integer) As Short
		Try
			' This removes every mark for the batch and returns 0 when there was none.
			DeleteTrfBatchInCompleteEntry = ExecuteQuery("Delete from TrfBatchInComplete where TrfBatchId = " & intTrfBatchID)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "DeleteTrfBatchInCompleteEntry", g_modName)
		End Try
	End Function
	
	Public Function IsTrfBatchInComplete(ByVal intTrfBatchID As Integer) As Boolean
		Try
			Dim strQuery As String
			Dim vTmp As Object
			
			strQuery = "SELECT Count(TrfBatchId) FROM TrfBatchInComplete WHERE TrfBatchId=" & intTrfBatchID
			vTmp = ExecuteScalar(strQuery)
			
			' A NULL from COUNT is treated as "not incomplete" rather than raising an error.
			If Not IsDBNull(vTmp) Then
				If (CInt(vTmp) > 0) Then
					IsTrfBatchInComplete = True
				Else
					IsTrfBatchInComplete = False
				End If
			Else
				IsTrfBatchInComplete = False
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsTrfBatchInComplete", g_modName)
		End Try
	End Function

    Public Function GetDailyAutoByTDBatchAndVoucherType(ByVal intTDBatchNumber As Integer, ByVal vouchertype As EnumClass.VoucherTypesEnum, ByVal tAuthoStat As TransactionAuthoriseEnum, _
                                                        ByVal OnlyDeletedRecords As Boolean) As Integer
        Try
            Dim rsTmp As DataTable
            Dim strQuery As String

            strQuery = "Select Auto,CrDr,VoucherType,VoucherTakenFrom,branchcode From Dailytransactions " & _
            "Where TDBatchNumber=" & intTDBatchNumber & " And VoucherType=" & vouchertype
            ' Any other value of tAuthoStat adds no Authorised filter, so rows of both states
            ' match.
            If tAuthoStat = TransactionAuthoriseEnum.Authorised Then
                strQuery = strQuery & " And Authorised=1"
            ElseIf tAuthoStat = TransactionAuthoriseEnum.UnAuthorised Then
                strQuery = strQuery & " And Authorised=0"
            End If

            If OnlyDeletedRecords Then
                ' A NULL Status counts as 0, meaning not deleted.
                strQuery = strQuery & " And " & GetIsNullForSQL() & "(Status,0)=1"
            Else
                strQuery = strQuery & " And " & GetIsNullForSQL() & "(Status,0)=0"
            End If

            ' Ordering by Auto means the lowest matching Auto is returned. The result is 0 when
            ' nothing matches.
            strQuery = strQuery & " Order By Auto"
            rsTmp = OpenDataTable(strQuery, TableName)

            If rsTmp.Rows.Count > 0 Then
                GetDailyAutoByTDBatchAndVoucherType = rsTmp.Rows(0).Item(0)
            Else
                GetDailyAutoByTDBatchAndVoucherType = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyAutoByTDBatchAndVoucherType", g_modName)
        End Try
    End Function
	
	Public Function GetRsForCustPISTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Dim strQuery As String = String.Empty
		
		Try
			
			' Unlike the loan and deposit batch queries, there is no type < 26 filter here, so
			' rows of every type are returned.
			strQuery = GetSelectQuery("dailytransactions") & _
                " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
                " and status = 0 and authorised = 0 and vouchertype=" & VoucherTypesEnum.vCustPIS
			
			GetRsForCustPISTransferBatch = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRsForCustPISTransferBatch", g_modName)
		End Try
		
	End Function
	
	Public Function GetRsForIBIT_TransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
		Dim strQuery As String = String.Empty
		
		Try
			
			' The three voucher types are returned together so the batch can be handled as one
			' set.
			strQuery = GetSelectQuery("dailytransactions") & _
                " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
                " and status = 0 and authorised = 0 and (vouchertype=" & VoucherTypesEnum.vDDIsuue & " or vouchertype=" & VoucherTypesEnum.vreversalDDissue & " or vouchertype=" & VoucherTypesEnum.InterBranch & ") "
			
			GetRsForIBIT_TransferBatch = OpenDataTable(strQuery, TableName)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRsForIBIT_TransferBatch", g_modName)
		End Try
		
    End Function

#Region "BackDatedTransaction"

    ''' <summary>
    ''' This function will insert the records into the monthly transaction table 
    ''' and update the account balance 
    ''' </summary>
    ''' <param name="pBranchCode">Branch</param>
    ''' <param name="pTrnDate">Transaction date on which transaction to be posted</param>
    ''' <param name="pAmount">Transaction amount</param>
    ''' <param name="pDebitAcNo">Debit Account No</param>
    ''' <param name="pDebitAcType">Debit AC Type</param>
    ''' <param name="pDebitAcBaseType">Debit Account Base type</param>
    ''' <param name="pDebitAcCurr" >Debit Acc Currency code</param>
    ''' <param name="pDebitPart">Particulars</param>
    ''' <param name="pCreditAcNo">Credit Account No</param>
    ''' <param name="pCreditAcType">Credit AC Type</param>
    ''' <param name="pCreditAcBaseType">Credit Account Base type</param>
    ''' <param name="pCreditAcCurr">Credit Acc Currency code</param>
    ''' <param name="pCreditPart">Particulars</param>
    ''' <param name="pNode">Entry Node</param>
    ''' <param name="pOpr">Operator Code</param>
    ''' <param name="pWorkingDate">This parameter will be used to insert the working date.
    ''' If some previously closed working date's entries has to be changed then this func will be
    ''' called as a preceding step.
    ''' Suppose 13 Aug 2008 and 11 Aug 2008 entries need to be changed. In this case this procedure
    ''' will be called just to change the balance of the respective working date in form itself so
    ''' just before calling the procedure for the second time working date object will be set to 11 Aug 2008
    ''' </param>
    ''' <param name="sError">It will return when error pops in procedure</param>
    ''' <param name="poutScrollID">Integer paramter automatically returns the scrollid number after insertion 
    ''' from the running numbers table in dailytransaction table</param>
    ''' <param name="pVoucherTakenFrom">This parameter will be used to insert the source of the entry.
    ''' Suppose Eod shift on 13 Aug 2008 and 11 Aug 2008 entries need to be inserted. In this case this procedure
    ''' will be called within eod form and this parameter will receive the value as eod module type</param>
    ''' <returns>Returns true if entries are posted successfully else false</returns>
    ''' <remarks></remarks>
    Public Function InsertUpdateBackDatedTrn(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAmount As Decimal, _
                                             ByVal pDebitAcNo As Long, ByVal pDebitAcType As Integer, ByVal pDebitAcBaseType As BaseTypeEnum, _
                                             ByVal pDebitAcCurr As String, ByVal pDebitPart As String, ByVal pCreditAcNo As Long, _
                                             ByVal pCreditAcType As Integer, ByVal pCreditAcBaseType As BaseTypeEnum, ByVal pCreditAcCurr As String, _
                                             ByVal pCreditPart As String, ByVal pNode As Integer, ByVal pOpr As Integer, ByVal pWorkingDate As Date, _
                                             ByRef sError As String, ByRef poutScrollID As Integer, ByVal pVoucherTakenFrom As ModuleTypesEnum, _
                                             ByVal blnValidateOnly As Boolean, ByVal pSpr As Integer, ByRef poutTDBatchNo As Integer) As Boolean
        Dim rsTmp As DataTable, insertedAuto As Integer
        Dim scrollID As Integer, TDBatchNumber As Integer
        Dim strQueryForTrnPassbook As String
        Dim NewRow As DataRow

        Dim strTable As String 'Table Name
        Dim CN As DbConnection = Nothing
        Dim Trans As DbTransaction = Nothing

        Dim rsBack As DataTable, blnInsert As Boolean
        Dim oRunningNumbers As dRunningNumbers

        Try
            oRunningNumbers = New dRunningNumbers

            ' In validate-only mode no running numbers are consumed. scrollID and TDBatchNumber
            ' stay 0, and 0 is what goes into the rows and back to the caller.
            If Not blnValidateOnly Then
                'Generate new scrollId from runnigNumbers
                scrollID = oRunningNumbers.NextNumber(RunningNumbersEnum.ScrollID)
                TDBatchNumber = oRunningNumbers.NextNumber(RunningNumbersEnum.TDBatchNumber)
            End If
            poutScrollID = scrollID
            poutTDBatchNo = TDBatchNumber

            ' The monthly table is chosen from pTrnDate, not pWorkingDate. A back-dated entry
            ' therefore lands in the table of the month it is dated in. GetNextAutoForBackDatedTrn
            ' builds the same name, and the two must stay in step.
            strTable = "Trn" & GetMonthName(pTrnDate.Month, True) & pTrnDate.Year
            rsTmp = GetRecord(0, pTrnDate, 0, "", Nothing)
            rsTmp.TableName = strTable
            CN = cnOpenSP()
            Trans = CN.BeginTransaction
            ' Auto is read inside the same transaction that inserts the rows. The credit leg uses
            ' insertedAuto + 1, so the two legs always take consecutive Auto values for this
            ' branch and date.
            insertedAuto = GetNextAutoForBackDatedTrn(pBranchCode, pTrnDate, CN, Trans)

            NewRow = rsTmp.NewRow
            NewRow.Item("Auto") = insertedAuto 'deptAuto
            NewRow.Item("TrnDate") = pTrnDate
            NewRow.Item("BranchCode") = pBranchCode
            NewRow.Item("Acno") = pDebitAcNo
            NewRow.Item("DepositNumber") = 0
            NewRow.Item("Status") = 0

            NewRow.Item("Type") = CInt(TransactionTypeEnum.vDeposit)
            NewRow.Item("CrDr") = CInt(TransactionNatureEnum.Debit)
            NewRow.Item("Amount") = pAmount
            NewRow.Item("Particulars") = pDebitPart
            NewRow.Item("AcType") = pDebitAcType
            NewRow.Item("ChequeDate") = pTrnDate
            NewRow.Item("VoucherTakenFrom") = pVoucherTakenFrom
            NewRow.Item("VoucherType") = CInt(VoucherTypesEnum.CashVoucher)
            NewRow.Item("ScrollID") = scrollID
            NewRow.Item("TDBatchNumber") = TDBatchNumber
            NewRow.Item("ValueDate") = pTrnDate

            NewRow.Item("EntryTime") = DateTime.Now
            NewRow.Item("EntryNode") = pNode
            NewRow.Item("AuthorisationTime") = DateTime.Now
            NewRow.Item("AuthorisationNode") = pNode
            NewRow.Item("Operator") = pOpr
            NewRow.Item("Supervisor") = pSpr

            ' Back-dated rows are stored as already authorised, with the same node recorded for
            ' entry and authorisation.
            NewRow.Item("Authorised") = 1
            NewRow.Item("TransactionCode") = pBranchCode
            NewRow.Item("CurrencyCode") = pDebitAcCurr
            NewRow.Item("CurrencyRate") = 1
            NewRow.Item("CurrencyAmount") = pAmount
            rsTmp.Rows.Add(NewRow)
            If Not blnValidateOnly Then
                blnInsert = UpdateDataTable(rsTmp, False, CN, Trans)
            Else
                blnInsert = True
            End If

            ' Exit Function still runs the Finally block. Because blnInsert is False there, the
            ' open transaction is rolled back.
            If blnInsert = False Then
                InsertUpdateBackDatedTrn = False
                Exit Function
            End If

            ' The same rsTmp is saved again for the credit leg. Accepting the changes here marks
            ' the debit row as unchanged, so the second UpdateDataTable call inserts only the
            ' credit row and not the debit row a second time.
            rsTmp.AcceptChanges()

            ' A passbook row is written only for accounts of base type General. It reuses the
            ' transaction row's Auto and runs in the same transaction, so both are committed or
            ' rolled back together.
            If Not blnValidateOnly Then
                If pDebitAcBaseType = BaseTypeEnum.General Then
                    ' The date is formatted with SQLDATEFORMAT and usCulture so the literal does
                    ' not depend on the machine's regional settings.
                    strQueryForTrnPassbook = "INSERT INTO TrnPassBook(Auto,TrnDate,BranchCode,AcNo,DepositNumber,Printed) " & _
                    "VALUES({0},'{1}',{2},{3},0,0)"
                    strQueryForTrnPassbook = String.Format(strQueryForTrnPassbook, insertedAuto, _
                     pTrnDate.ToString(SQLDATEFORMAT(), usCulture), _
                     pBranchCode, pDebitAcNo)
                    ExecuteQuery(strQueryForTrnPassbook, CN, Trans)
                End If
            End If

            NewRow = rsTmp.NewRow
            NewRow.Item("Auto") = insertedAuto + 1 'deptAuto
            NewRow.Item("TrnDate") = pTrnDate
            NewRow.Item("BranchCode") = pBranchCode
            NewRow.Item("Acno") = pCreditAcNo
            NewRow.Item("DepositNumber") = 0
            NewRow.Item("Status") = 0

            NewRow.Item("Type") = CInt(TransactionTypeEnum.vDeposit)
            NewRow.Item("CrDr") = CInt(TransactionNatureEnum.Credit)
            NewRow.Item("Amount") = pAmount
            NewRow.Item("Particulars") = pCreditPart
            NewRow.Item("AcType") = pCreditAcType

            NewRow.Item("VoucherTakenFrom") = pVoucherTakenFrom
            NewRow.Item("VoucherType") = CInt(VoucherTypesEnum.CashVoucher)
            NewRow.Item("ScrollID") = scrollID
            NewRow.Item("TDBatchNumber") = TDBatchNumber
            NewRow.Item("ValueDate") = pTrnDate

            NewRow.Item("EntryTime") = DateTime.Now
            NewRow.Item("EntryNode") = pNode
            NewRow.Item("AuthorisationTime") = DateTime.Now
            NewRow.Item("AuthorisationNode") = pNode
            NewRow.Item("Operator") = pOpr
            NewRow.Item("Supervisor") = pSpr
            NewRow.Item("Authorised") = 1
            NewRow.Item("TransactionCode") = pBranchCode
            NewRow.Item("CurrencyCode") = pCreditAcCurr
            NewRow.Item("CurrencyRate") = 1
            NewRow.Item("CurrencyAmount") = pAmount
            rsTmp.Rows.Add(NewRow)

            If Not blnValidateOnly Then
                blnInsert = UpdateDataTable(rsTmp, False, CN, Trans)
            Else
                blnInsert = True
            End If

            If blnInsert = False Then
                InsertUpdateBackDatedTrn = False
                Exit Function
            End If

            If Not blnValidateOnly Then
                If pCreditAcBaseType = BaseTypeEnum.General Then
                    strQueryForTrnPassbook = "INSERT INTO TrnPassBook(Auto,TrnDate,BranchCode,AcNo,DepositNumber,Printed) " & _
                    "VALUES({0},'{1}',{2},{3},0,0)"
                    strQueryForTrnPassbook = String.Format(strQueryForTrnPassbook, insertedAuto + 1, _
                     pTrnDate.ToString(SQLDATEFORMAT(), usCulture), _
                     pBranchCode, pCreditAcNo)
                    ExecuteQuery(strQueryForTrnPassbook, CN, Trans)
                End If
            End If

            ' The debit balance is updated before the credit balance. A failure on either side
            ' abandons the whole posting.
            blnInsert = UpdateBalanceForBackDatedTrn(pDebitAcNo, pDebitAcType, pDebitAcCurr, pBranchCode, pTrnDate, TransactionNatureEnum.Debit, pAmount, _
                                                     pWorkingDate, pNode, pOpr, CN, Trans, blnValidateOnly, pSpr)
            ' sError is copied from ErrorStr, the class field, because the balance update reports
            ' its failure only through a False result.
            If blnInsert = False Then
                sError = Me.ErrorStr
                InsertUpdateBackDatedTrn = False
                Exit Function
            End If

            blnInsert = UpdateBalanceForBackDatedTrn(pCreditAcNo, pCreditAcType, pCreditAcCurr, pBranchCode, pTrnDate, _
                                                     TransactionNatureEnum.Credit, pAmount, pWorkingDate, pNode, pOpr, CN, Trans, _
                                                     blnValidateOnly, pSpr)
            If blnInsert = False Then
                sError = Me.ErrorStr
                InsertUpdateBackDatedTrn = False
                Exit Function
            End If


            'if blnvalidate only then add the batch entry
            If blnValidateOnly Then
                ' The batch row is saved without CN and Trans on purpose. In validate-only mode
                ' the Finally block always rolls Trans back, so only a row written outside it
                ' survives. It is stored with Authorised = 0, which queues the entry for
                ' authorisation, and its save result becomes the return value.
                rsBack = OpenDataTable(GetSelectQuery("BackDatedTrans") & " where 1=2", "BackDatedTrans")
                NewRow = rsBack.NewRow
                ' Only on Oracle is AutoNo filled here, from SEQ_BackDatedTrans.
                If Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then NewRow.Item("AutoNo") = ExecuteScalar("SELECT SEQ_BackDatedTrans.NextVal From Dual")
                NewRow.Item("BranchCode") = pBranchCode
                NewRow.Item("TrnDate") = pTrnDate
                NewRow.Item("Amount") = pAmount
                NewRow.Item("DebitAcNo") = pDebitAcNo
                NewRow.Item("DebitParti") = pDebitPart
                NewRow.Item("CreditAcNo") = pCreditAcNo
                NewRow.Item("CreditParti") = pCreditPart
                NewRow.Item("EntryOpr") = pOpr
                NewRow.Item("EntryNode") = pNode
                NewRow.Item("EntryDate") = pWorkingDate
                NewRow.Item("EntryTime") = Now
                NewRow.Item("ModuleType") = pVoucherTakenFrom
                NewRow.Item("Authorised") = 0
                NewRow.Item("Status") = 0
                rsBack.Rows.Add(NewRow)
                blnInsert = UpdateDataTable(rsBack)
            End If

        Catch ex As Exception
            ' blnInsert is cleared before the rethrow so that the Finally block rolls back rather
            ' than commits the partial posting.
            blnInsert = False
            Throw LANVOVEXError(ex, "InsertUpdateBackDatedTrn", g_modName)
        Finally
            oRunningNumbers = Nothing
            ' The transaction is committed only when every step succeeded and this is a real
            ' posting. Validate-only calls always roll back, so anything
            ' UpdateBalanceForBackDatedTrn wrote during validation is discarded with it.
            If blnInsert And Not blnValidateOnly Then
                If Not Trans Is Nothing Then
                    Trans.Commit()
                End If
            Else
                'rollback the transaction if validation error occurred
                If Not Trans Is Nothing Then
                    ' A failing rollback is swallowed so that it does not replace the exception
                    ' already being rethrown from the Catch block.
                    Try
                        Trans.Rollback()
                    Catch excTrnRoll As Exception

                    End Try
                End If
            End If
            If Not Trans Is Nothing Then
                Trans.Dispose()
                Trans = Nothing
            End If
            If Not CN Is Nothing Then
                If CN.State <> ConnectionState.Closed Then CN.Close()
                CN.Dispose()
                CN = Nothing
            End If
        End Try

        ' Only the success path reaches this line. The early exits above have already set the
        ' result to False.
        InsertUpdateBackDatedTrn = blnInsert
    End Function

    Public Function GetNextAutoForBackDatedTrn(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Integer
        'returns the next available Code
        'uses max of Code

        Dim rsTmp As DataTable
        Dim strQuery As String
        Dim strTable As String

        Try
            strTable = "Trn" & GetMonthName(TrnDate.Month, True) & TrnDate.Year
            ' An empty branch/date gives max(auto) = NULL, which becomes 0 and then 0 + 1 = 1.
            strQuery = "select " & GetIsNullForSQL() & "(max(auto),0)+1 as NewValue from " & _
             strTable & " where branchcode = " & BranchID & " and trndate = '" & TrnDate.ToString(SQLDATEFORMAT(), usCulture) & "'"
            rsTmp = OpenDataTable(strQuery, pConnObj, pTransObj, TableName)

            ' The aggregate query always returns one row. Under Option Strict Off the row count is
            ' read as a Boolean.
            If rsTmp.Rows.Count Then GetNextAutoForBackDatedTrn = rsTmp.Rows(0).Item(0)

            ' The first entry of a branch on a date starts in that branch's own number block. For
            ' example, branch 12 starts at 12 * 100000 + 1 = 1200001. Later entries continue from
            ' the max, so Autos of different branches only stay apart while a branch has fewer
            ' than 100000 entries for the day.
            If GetNextAutoForBackDatedTrn = 1 Then GetNextAutoForBackDatedTrn = (BranchID * 100000) + 1

            rsTmp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoForBackDatedTrn", g_modName)
        End Try
    End Function

#End Region


End Class
