' Reads and updates rows of the daily transaction table and the records tied to them (remittance
' instrument counters, pension master and payment rows, locker rent, cross-currency entries,
' government collection lists). Each method builds one SQL string by concatenation, passes it to
' OpenDataTable or ExecuteQuery, and wraps any exception through LANVOVEXError with the method
' name and g_modName before rethrowing it. Most readers pick the pending rows of one transfer
' batch, matched on branch code and scrollid, with status 0 and authorised 0; other methods later
' update the related records. Several methods branch on DBType to write SQL Server or Oracle
' syntax.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Class Data"

#End Region

#Region "Public Function UpdateMTTTInstrumentNo(ByVal pBranchCode As Integer, ByVal pAcno As Double)"
    ''' <summary>
    ''' Advances the branch's remittance instrument counter for one account and remittance type. The
    ''' WHERE clause also requires InstrumentNumber to equal pCurrentInstrNo, so the increment only
    ''' happens if the stored value is still the one the caller read. For example, stored 41 with
    ''' pCurrentInstrNo 41 becomes 42, while pCurrentInstrNo 40 leaves the row unchanged.
    ''' </summary>
    Public Function UpdateMTTTInstrumentNo(ByVal pBranchCode As Integer, ByVal pAcno As Double, _
                ByVal pCurrentInstrNo As Integer, ByVal pRmInd As EnumClass.RemittanceParam) As Boolean
        Dim sSql As String
        Try

            ' GetIsNullForSQL supplies the null-substitution function placed before
            ' "(InstrumentNumber,0)", so a null counter counts as 0 and becomes 1.
            sSql = "Update RemitBrParameters" _
                & " Set InstrumentNumber=" & GetIsNullForSQL() & "(InstrumentNumber,0) + 1" _
                & " Where BranchCode=" & pBranchCode & " And AccountCode=" & pAcno _
                & " And Type=" & pRmInd & " And InstrumentNumber=" & pCurrentInstrNo

            ExecuteQuery(sSql, True, 180)
            ' Returns True once the statement has run, whether or not a row matched the expected
            ' instrument number.
            Return True
        Catch err As Exception
            Throw LANVOVEXError(err, "UpdateMTTTInstrumentNo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns pending entries of one transfer batch, with the given CrDr value, whose currency
    ''' differs from the currency of their joined account. Only rows with status 0, authorised 0 and
    ''' Type below 26 are included, ordered by Auto.
    ''' </summary>
    Public Function GetRsForCrossCurrFromTransferBatch(ByVal pBranchCode As Integer, ByVal pBatchId As Integer, ByVal pCrDr As Int16) As DataTable
        Dim sSql As String
        Try
            sSql = "SELECT Auto,TrnDate,d.BranchCode,d.Acno,d.DepositNumber,d.Status,d.Type,CrDr,Amount," _
                & "WorkingBalance,Particulars,d.AcType,LedgerNumber,ChequeNumber,ChequeAlpha,ChequeDate," _
                & "PassingIndicator,LoanAdjIndicator,FriTransIndicator,VoucherNumber, " _
                & " VoucherTakenFrom,VoucherType,ScrollID,TokenID,TDBatchNumber,CashierAuto,CashierOption," _
                & "AdviceFlag, " _
                & " DenominationFlag,SystemGenerated,CorrectionInd,CorrectionTime,CorrectionOperator,CorrectionAuthoriser," _
                & "CorrectionNode,ValueDate, " _
                & " PrintedInPassBook,EntryTime,d.EntryNode,AuthorisationTime,AuthorisationNode,d.Operator,d.Supervisor, " _
                & " d.Authorised,ChannelID,ChannelSubID,PrintAdvice,PrintVoucher,PrintReceipt,PrintImmediate,TransactionCode, " _
                & " RejectCode, ActualCharge, OffLineInd, FundsTrf, DeleteFlag, d.CurrencyCode, CurrencyRate, CurrencyAmount " _
                & " FROM dailytransactions   d inner join accounts a on a.acno = d.acno and d.branchcode = d.branchcode " _
                & "And d.currencycode <> a.currencycode And d.auto > 0" _
                & " and a.acno > 0 and a.branchcode >0 and d.branchcode= " & pBranchCode & "  and d.scrollid = " & pBatchId _
                & " and crdr = " & pCrDr _
                & " and   d.authorised = 0 And d.status = 0 And Type < 26 order by auto "

            ' The result table takes the class's TableName even though the query joins accounts.
            Return (OpenDataTable(sSql, TableName, True))
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRsForCrossCurrFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Picks the pending remittance-related entries of a batch: deposit-transfer-to,
    ''' withdrawal-transfer-from, transfer and advice-payment vouchers with status 0 and type below
    ''' 26.
    ''' </summary>
    Public Function GetRSForRemittanceFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer, Optional ByVal blnIsInterBrGLPL As Boolean = False) As DataTable
        Dim sSql As String
        Dim s As String
        Try
            ' In the default case iBranchCode is matched against branchcode and only unauthorised
            ' rows qualify.
            If blnIsInterBrGLPL = False Then
                s = " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and status = 0 and authorised = 0 and type < 26" _
                                                      & " and vouchertype in (" & VoucherTypesEnum.DepositTransferToVoucher & ", " & VoucherTypesEnum.WithdrawalTransferFromVoucher & "," & VoucherTypesEnum.TransferVoucher & "," & VoucherTypesEnum.AdvicePayment & ")"
            Else
                ' When blnIsInterBrGLPL is True, the same argument is matched against
                ' transactioncode instead, and the authorised filter is dropped.
                s = " where transactioncode = " & iBranchCode & " and scrollid = " & iBatchID & " and status = 0 and type < 26" _
                                                & " and vouchertype in (" & VoucherTypesEnum.DepositTransferToVoucher & ", " & VoucherTypesEnum.WithdrawalTransferFromVoucher & "," & VoucherTypesEnum.TransferVoucher & "," & VoucherTypesEnum.AdvicePayment & ")"
            End If
            sSql = dbHelper.GetSelectQuery("dailytransactions") & s
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRSForRemittanceFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Joins batch entries to TrnSPL on branch code, transaction date and Auto = TrnNo, so only
    ''' entries with a TrnSPL row are returned.
    ''' </summary>
    Public Function GetRSForMOFSpecialChqFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer, Optional ByVal blnIsInterBrGLPL As Boolean = False) As DataTable
        Dim sSql As String
        Dim s As String
        Try
            If blnIsInterBrGLPL = False Then
                ' The text appended after the helper's SELECT adds TrnSPL as a second table and
                ' starts the WHERE clause. This relies on the helper's output ending at the
                ' aliased "d" table.
                s = dbHelper.GetSelectQuery("dailytransactions", "d") & ", TrnSPL SPL where d.branchcode=SPL.BranchCode and d.trndate=SPL.trndate and d.auto=SPL.TrnNo and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & " and d.status = 0 and d.authorised = 0 and d.type < 26 "
            Else
                ' Inter-branch GL/PL mode again filters on transactioncode in place of branchcode
                ' and drops the authorised = 0 condition.
                s = dbHelper.GetSelectQuery("dailytransactions", "d") & ", TrnSPL SPL where d.branchcode=SPL.BranchCode and d.trndate=SPL.trndate and d.auto=SPL.TrnNo and d.transactioncode = " & iBranchCode & " and d.scrollid = " & iBatchID & " and d.status = 0 and d.type < 26 "
            End If
            sSql = s
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRSForRemittanceFromTransferBatch", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Narrower form of the batch remittance reader. It keeps only the two transfer voucher types
    ''' and leaves out TransferVoucher and AdvicePayment.
    ''' </summary>
    Public Function GetRSForRemittanceFromTransferBatchDebitAcno(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim sSql As String

        Try
            Dim s As String
            s = " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and status = 0 and authorised = 0 and type < 26" _
            & " and vouchertype in (" & VoucherTypesEnum.DepositTransferToVoucher & ", " & VoucherTypesEnum.WithdrawalTransferFromVoucher & ")"
            sSql = dbHelper.GetSelectQuery("dailytransactions") & s
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRSForRemittanceFromTransferBatch", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' On Pass, adjusts the pension master's running commuted total for the PPO number. On any
    ''' other option, it sets Status 9 on the pension payment rows for that PPO. The PPO number is
    ''' trimmed, upper-cased and has quotes doubled, and it is compared with Upper(PPONo), so case
    ''' in the stored value does not matter.
    ''' </summary>
    Public Function UpdatePensionDetails(ByVal OptionForAutho As EnumClass.TransactionPassRejectEnum, _
              ByVal pPPONo As String, ByVal pVoucherType As VoucherTypesEnum, ByVal pAmount As Decimal) As Boolean
        Dim sSql As String = ""
        Try
            If OptionForAutho = TransactionPassRejectEnum.Pass Then
                ' A commuted voucher adds the row's own CommutedAmount column to
                ' TotalCommutedAmount, with nulls read as 0. pAmount is not used here.
                If pVoucherType = VoucherTypesEnum.PPCommuted Then
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        sSql = "update Pensionmaster set TotalCommutedAmount=isnull(TotalCommutedAmount,0)+isnull(CommutedAmount,0)" _
                                    & " where Upper(PPONo)='" & pPPONo.Trim.ToUpper.Replace("'", "''") & "' "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        sSql = "update Pensionmaster set TotalCommutedAmount=nvl(TotalCommutedAmount,0)+nvl(CommutedAmount,0) " _
                                      & "where Upper(PPONo)='" & pPPONo.Trim.ToUpper.Replace("'", "''") & "' "
                    End If
                ElseIf pVoucherType = VoucherTypesEnum.PPCOMMUTEDCREDIT Then
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        sSql = "update Pensionmaster set TotalCommutedAmount=isnull(TotalCommutedAmount,0)-" & pAmount _
                                   & " where Upper(PPONo)='" & pPPONo.Trim.ToUpper.Replace("'", "''") & "' "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        sSql = "update Pensionmaster set TotalCommutedAmount=nvl(TotalCommutedAmount,0)-" & pAmount _
                                     & " where Upper(PPONo)='" & pPPONo.Trim.ToUpper.Replace("'", "''") & "' "
                    End If
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    sSql = "update TrnPensionPayment set Status=9 " _
                                    & "where Upper(PPONo)='" & pPPONo.Trim.ToUpper.Replace("'", "''") & "' "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = "update TrnPensionPayment set Status=9 " _
                                     & "where Upper(PPONo)='" & pPPONo.Trim.ToUpper.Replace("'", "''") & "' "
                End If
            End If
            ' For a Pass with any other voucher type, or a DBType other than the two handled, sSql
            ' is still the empty string when it reaches ExecuteQuery.
            ExecuteQuery(sSql, True, 180)
            Return True
        Catch err As Exception
            Throw LANVOVEXError(err, "UpdatePensionDetails", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Records a locker rent payment in two statements, run in order. The first adds pTransAmount
    ''' to the locker's rentpaid and sets the paid and next-due dates. The second copies the same
    ''' dates onto the matching lockeraccount row for pAcno.
    ''' </summary>
    Public Function UpdateLockerDetails(ByVal pBranchId As Integer, _
                                ByVal pVoucherType As VoucherTypesEnum, ByVal pTransProcess As EnumClass.TransProcessEnum, _
                                  ByVal pTransAuto As Integer, ByVal pTransDate As Date, ByVal pAcno As Double, _
                                   ByVal pLockerType As String, ByVal pLockerNo As Integer, _
                                    ByVal pLockerStatus As Short, ByVal pTransAmount As Decimal, ByVal pNextRentDueDate As Date) As Boolean
        Dim sSql As String = ""
        Try
            ' The locker row must have status pLockerStatus or 6. Only this SQL Server branch
            ' trims pLockerType before matching it.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                sSql = "update locker set rentpaid=isnull(rentpaid,0)+" & pTransAmount & ",rentpaiddate='" & GetDateStringForSQL(pTransDate, False) _
                                    & "', rentduedate='" & GetDateStringForSQL(pNextRentDueDate, False) & "'" _
                                    & " where branchcode=" & pBranchId & " and lockertype='" & pLockerType.Trim.Replace("'", "''") _
                                    & "' and lockernumber=" & pLockerNo & " and status in(" & pLockerStatus & ",6)"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "update locker set rentpaid=nvl(rentpaid,0)+" & pTransAmount & ",rentpaiddate='" & GetDateStringForSQL(pTransDate, False) _
                                     & "',  rentduedate='" & GetDateStringForSQL(pNextRentDueDate, False) & "'" _
                                     & " where branchcode=" & pBranchId & " and lockertype='" & Replace(pLockerType, "'", "''") _
                                     & "' and lockernumber=" & pLockerNo & " and status in(" & pLockerStatus & ",6)"
            End If
            ExecuteQuery(sSql, True, 180)
            ' The lockeraccount update also accepts status 7, on top of pLockerStatus and 6. It
            ' has no rent amount, only dates.
            sSql = "update lockeraccount set rentpaiddate='" & GetDateStringForSQL(pTransDate, False) & "' ," _
                  & "DueDate='" & GetDateStringForSQL(pNextRentDueDate, False) & "'" _
                                    & " where Acno =" & pAcno & " and branchcode=" & pBranchId _
                                    & " and lockertype='" & Replace(pLockerType, "'", "''") & "' and lockernumber=" & pLockerNo _
                                    & " and status in(" & pLockerStatus & ",6,7)"
            ExecuteQuery(sSql, True, 180)
            Return True

        Catch err As Exception
            Throw LANVOVEXError(err, "UpdateLockerDetails", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Pending Locker-voucher entries of a batch. Unlike the remittance readers, it has no type
    ''' &lt; 26 filter.
    ''' </summary>
    Public Function GetRsForLockerFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim sSql As String = String.Empty
        Dim s As String
        Try
            s = " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and status = 0 and authorised = 0 and vouchertype=" & VoucherTypesEnum.Locker
            sSql = dbHelper.GetSelectQuery("dailytransactions") & s
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRsForLockerFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Pending batch entries with the two voucher types that UpdatePensionDetails acts on,
    ''' PPCommuted and PPCOMMUTEDCREDIT.
    ''' </summary>
    Public Function GetRsForPensionPaymentTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim sSql As String = String.Empty
        Dim s As String
        Try
            s = " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and status = 0 and authorised = 0 and (vouchertype=" & VoucherTypesEnum.PPCommuted & " or vouchertype=" & VoucherTypesEnum.PPCOMMUTEDCREDIT & ")"
            sSql = dbHelper.GetSelectQuery("dailytransactions") & s
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRsForPensionPaymentTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Pending batch entries with crdr = 3 whose account, joined on both acno and actype, has
    ''' basetype 4 or 5. The result is named "NPARecovery" rather than the class TableName.
    ''' </summary>
    Public Function GetRsForNPARecoveryFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Int64) As DataTable
        Dim sSql As String

        Try
            sSql = "select d.* from dailytransactions d,accounts a where d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & " and d.status = 0 and d.authorised = 0 and d.crdr=3 and d.acno=a.acno and d.actype=a.actype and a.basetype in (4,5)"
            Return OpenDataTable(sSql, "NPARecovery", True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRsForNPARecoveryFromTransferBatch", g_modName, True)
        End Try
    End Function
#End Region

#Region "Public Function GetListForOLTASTrns(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pTransNo As Integer) As DataTable"
    ''' <summary>
    ''' Lists authorised, non-cancelled Collection-voucher entries that have a government sub-head
    ''' and are not yet recorded in oltastransactions for the same branch and date. Each row
    ''' includes the operator's and supervisor's alpha codes.
    ''' </summary>
    Public Function GetListForOLTASTrns(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pTransNo As Integer) As DataTable
        Dim sSql As String
        Dim sTableName As String
        Try
            sTableName = TableName
            ' Entries for the branch's current working date are read from the class table. Any
            ' other date reads the table name returned by GetMthlyTrnForDate.
            If pTrnDate <> CDate(GetWorkingDate(pBranchCode)) Then
                sTableName = GetMthlyTrnForDate(pTrnDate)
            End If
            ' The two branches differ only in column alias syntax: Oracle uses "expression alias",
            ' SQL Server uses "alias=expression".
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select d.branchcode,d.trndate,d.auto,d.acno,a.name,g.descr," _
                    & " d.amount,(select alphacode from users where code=d.operator) opr," _
                    & " (select alphacode from users where code=d.supervisor) spr, a.acno,g.code" _
                    & " from accounts a," & sTableName & " d,trngovernment tg,governmentsubhead g " _
                    & " where a.acno=d.acno" _
                    & " and d.auto=tg.auto and d.trndate=tg.trndate " _
                    & " and d.branchcode=tg.branchcode" _
                    & " and tg.subhead=g.code " _
                    & " and d.authorised=1 and (d.status = 0 or d.status is null) " _
                    & " and d.vouchertype=" & VoucherTypesEnum.Collection _
                    & " and d.auto not in (select ot.transno from oltastransactions ot where ot.branchcode=d.branchcode " _
                    & " and ot.transdate=d.trndate)"
            Else
                sSql = "select d.branchcode,d.trndate,d.auto,d.acno,a.name,g.descr," _
                    & " d.amount,opr=(select alphacode from users where code=d.operator)," _
                    & " spr=(select alphacode from users where code=d.supervisor), a.acno,g.code" _
                    & " from accounts a," & sTableName & " d,trngovernment tg,governmentsubhead g " _
                    & " where a.acno=d.acno" _
                    & " and d.auto=tg.auto and d.trndate=tg.trndate " _
                    & " and d.branchcode=tg.branchcode" _
                    & " and tg.subhead=g.code " _
                    & " and d.authorised=1 and (d.status = 0 or d.status is null) " _
                    & " and d.vouchertype=" & VoucherTypesEnum.Collection _
                    & " and d.auto not in (select ot.transno from oltastransactions ot where ot.branchcode=d.branchcode " _
                    & " and ot.transdate=d.trndate)"
            End If


            ' A positive pTransNo narrows the list to that one Auto number. Zero or a negative
            ' value returns every unreported entry.
            If Val(pTransNo) > 0 Then
                sSql = sSql & " and d.auto=" & pTransNo
            End If
            sSql = sSql & " order by d.auto"
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetListForOLTASTrns", g_modName, True)
        End Try
    End Function
#End Region

#Region "Public Function IsUnAuthCollAccountEntriesFound(ByVal pBranchCode As Integer, ByVal pFAgentCode As Integer, ByVal pTAgentCode As Integer) As Boolean"
    ''' <summary>
    ''' Counts unauthorised, non-cancelled entries with crdr below 4 on the collection accounts of
    ''' the agents whose codes lie between pFAgentCode and pTAgentCode, inclusive. The function
    ''' value stays False unless the inner check sets it to True.
    ''' </summary>
    Public Function IsUnAuthCollAccountEntriesFound(ByVal pBranchCode As Integer, ByVal pFAgentCode As Integer, ByVal pTAgentCode As Integer) As Boolean
        Dim pRds As New DataTable
        Dim sSql As String
        Try

            ' The count query has no date filter, so it covers every row of dailytransactions for
            ' the branch.
            sSql = "select count(*) from dailytransactions d,dailyagent dg " _
                        & "where  dg.code between " & pFAgentCode & " and " & pTAgentCode _
                        & " and d.acno=dg.collectionaccount " _
                        & " and crdr<4 and d.authorised=0 and (d.status = 0 or d.status is null) " _
                        & " and d.branchcode=" & pBranchCode
            pRds = OpenDataTable(sSql, TableName, True)
            If pRds.Rows.Count > 0 Then
                If Not pRds.Rows(0)(0).ToString Then
                    If Val(pRds.Rows(0)(0)) > 0 Then
                        IsUnAuthCollAccountEntriesFound = True
                        Exit Function
                    Else
                        pRds = Nothing
                    End If
                End If
            End If
        Catch err As Exception
            Throw LANVOVEXError(err, "IsUnAuthCollAccountEntriesFound", g_modName, True)
        End Try
    End Function
#End Region

#Region "Public Function UpdateDetailsOfCrossCurrencyTrn(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pRecordNo As Integer, ByVal pNewCrDr As Int16, ByVal pNewScrollID As Integer) As Boolean"
    ''' <summary>
    ''' Moves one entry, found by branch, transaction date and Auto, into a new scroll and sets its
    ''' CrDr. When the new nature is Credit or Debit, type is also set to 3. Any other nature leaves
    ''' type unchanged.
    ''' </summary>
    Public Function UpdateDetailsOfCrossCurrencyTrn(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pRecordNo As Integer, ByVal pNewCrDr As Int16, ByVal pNewScrollID As Integer) As Boolean
        Dim sSql As String
        Try
            If pNewCrDr = TransactionNatureEnum.Credit Or pNewCrDr = TransactionNatureEnum.Debit Then
                ' The date is formatted with SQLDATEFORMAT(False) and usCulture so the literal
                ' does not depend on the machine's regional settings.
                sSql = "update dailytransactions set crdr=" & pNewCrDr & ",type=3,scrollid=" & pNewScrollID & " where branchcode=" & pBranchCode _
                    & " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and auto=" & pRecordNo
            Else
                sSql = "update dailytransactions set crdr=" & pNewCrDr & ",scrollid=" & pNewScrollID & " where branchcode=" & pBranchCode _
                   & " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and auto=" & pRecordNo
            End If
            ExecuteQuery(sSql, True, 180)
            Return True
        Catch err As Exception
            Throw LANVOVEXError(err, "UpdateDetailsOfCrossCurrencyTrn", g_modName, True)
        End Try
    End Function
#End Region

#Region "Public Function GetRecordForView(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal pAutoNo As Integer, ByVal pWorkingDate As Date) As DataTable"

    ''' <summary>
    ''' Fetches a single entry by branch, date and Auto. It reads dailytransactions when TrnDate
    ''' equals pWorkingDate and MonthlyTransactions otherwise.
    ''' </summary>
    Public Function GetRecordForView(ByVal BranchID As Integer, _
                                        ByVal TrnDate As Date, _
                                        ByVal pAutoNo As Integer, _
                                        ByVal pWorkingDate As Date) As DataTable
        Dim sSql As String
        Dim s As String
        Try
            s = "dailytransactions"
            ' The dates are compared as full Date values, so a time part on either one sends the
            ' lookup to MonthlyTransactions.
            If TrnDate <> pWorkingDate Then s = "MonthlyTransactions"

            ' The column list comes from the class TableName, so MonthlyTransactions must carry
            ' the same column names.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) _
                             & " FROM " & s _
                             & " WHERE BranchCode = " & BranchID _
                             & " and trndate = '" & TrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and auto = " & pAutoNo
            Return OpenDataTable(sSql, TableName, True)
        Catch err As Exception
            Throw LANVOVEXError(err, "GetRecordForView", g_modName, True)
        End Try
    End Function
#End Region

#Region "Public Function CheckAnyTellerGLEntryFnd(ByVal pBranchId As Integer, ByVal pTrnDate As DateTime) As Boolean"
    ''' <summary>
    ''' Counts authorised TellerGL entries on the given date whose status is 0 or null. The result
    ''' stays False unless the inner check sets it to True.
    ''' </summary>
    Public Function CheckAnyTellerGLEntryFnd(ByVal pBranchId As Integer, ByVal pTrnDate As DateTime) As Boolean

        Dim sSql As String
        Dim pString As Object = ""
        Dim rds As DataTable
        rds = New DataTable
        Try
            sSql = "select count(*) from dailytransactions where branchcode=" & pBranchId _
                & " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and " _
                & GetIsNullForSQL() & "(status,0)=0 and authorised=1 and vouchertype=" & VoucherTypesEnum.TellerGL
            rds = OpenDataTable(sSql, TableName, True)
            If rds.Rows.Count > 0 Then
                If Not rds.Rows(0)(0).ToString Then
                    If Val(rds.Rows(0)(0)) > 0 Then
                        CheckAnyTellerGLEntryFnd = True
                        Exit Function
                    Else
                        rds = Nothing
                    End If
                End If
            End If

        Catch err As Exception
            Throw LANVOVEXError(err, "CheckAnyTellerGLEntryFnd", g_modName, True)
        End Try
    End Function
#End Region

#Region "Function GetUnAuthoTellerAmount(ByVal pBranchId as integer,ByVal pUserId as integer,ByVal pTrnDate as Date) as Decimal"
    ''' <summary>
    ''' Gives zero for every branch, user and date.
    ''' </summary>
    Public Function GetUnAuthoTellerAmount(ByVal pBranchId As Integer, ByVal pUserId As Integer, ByVal pTrnDate As DateTime) As Decimal

        Dim sSql As String = ""
        Dim rds As DataTable
        rds = New DataTable
        Try
            Return 0
        Catch err As Exception
            Throw LANVOVEXError(err, "GetUnAuthoTellerAmount", g_modName, True)
        End Try
    End Function
#End Region
End Class
