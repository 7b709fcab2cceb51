' Rebuilds two SQL Server stored procedures for posting transactions, but only while the bank is
' in day-end mode, and keeps a cached list of enabled business rules. Each builder reads
' systemlock from bankparameters and refuses with a message when it is zero. Otherwise, on any
' database other than Oracle, it drops an existing procedure of the same name and sends the full
' CREATE text through ExecuteQuery. When OfflineMode is 1, the posting procedure executes
' LANVOVEX_GetNextofflineDailyAuto, so that procedure must exist before an offline-mode posting
' runs, although either builder may run first. GetRuleMaster fills the dtRuleMaster field and keys
' it on RuleNo, and IsRuleEnable depends on that key for every lookup.
Imports System.Data
Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums
Imports System.Text
Partial Public Class DataCommon

    ''' <summary>
    ''' Values start at 1 and rise by one in declaration order, so the enum's default value 0
    ''' matches no member and an unset variable of this type differs from every resource.
    ''' </summary>
    Public Enum BusinessResource
        TransResource = 1
        AccountResource = 2
        CommonResource = 3
        CustomerResource = 4
        CommonResource2 = 5
        ReportResource = 6
    End Enum

#Region "Create Offline Trans Stored Proc"
    ''' <summary>
    ''' Rebuilds lanvovexProc_DailyTransInsertNew, which posts one transaction and updates balances.
    ''' Returns False with poutErrMsg set only when the bank is not in day-end mode. Any other
    ''' failure is thrown through LANVOVEXError, and poutErrMsg is left unchanged. On Oracle nothing
    ''' is created, yet True is still returned.
    ''' </summary>
    Public Function CreateOfflineTransStoredProc(ByRef poutErrMsg As String) As Boolean
        ' The systemlock read, the drop and the CREATE all run inside this one Try, so a failure
        ' reading bankparameters and a failure compiling the procedure reach the caller the same
        ' way.
        Try
            Dim strQuery As String
            Dim intSysLock As Integer
            Dim dt As DataTable
            Dim sb As New Text.StringBuilder

            ' A NULL systemlock counts as 0, which means the bank is not in day-end mode.
            strQuery = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            ' Only column 0 of row 0 is read from this result, and the value is systemlock wrapped
            ' in the function named by GetIsNullForSQL, with 0 as the replacement.
            dt = OpenDataTable(strQuery, "bankparameters", True)
            ' With no bankparameters row, intSysLock keeps its default 0, so an empty table is
            ' refused the same way as an unlocked bank.
            If dt.Rows.Count > 0 Then
                ' Any nonzero value, such as 2, passes the check below just as 1 does. When
                ' bankparameters holds more than one row, only the first row returned decides.
                intSysLock = CInt(dt.Rows(0)(0))
            End If
            dt = Nothing
            ' Both procedures are rebuilt only during day-end, when systemlock is nonzero.
            If intSysLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                ' The refusal comes before the DBType check, so an unlocked bank gets False on
                ' Oracle too, even though nothing would be created there.
                Return False
            End If
            ' Every DBType other than Oracle is sent T-SQL that relies on TRY/CATCH, @@trancount
            ' and XACT_STATE. In the created procedure, the CATCH block copies ERROR_MESSAGE into
            ' @poutErrMsg and sets @Auto to 0. It rolls back only a transaction the procedure
            ' began itself, then re-raises with RAISERROR, so the client executing it sees an
            ' error instead of the return value 1.
            If DBType <> EnumClass.DataBaseTypeEnum.Oracle Then
                ' CREATE PROCEDURE fails when the name already exists, so any existing copy is
                ' dropped first. Between the drop and the create, calls to the procedure fail.
                If CheckStoredProcedureExists("lanvovexProc_DailyTransInsertNew") = True Then
                    ' The drop runs only after CheckStoredProcedureExists reports the name, so a
                    ' first build on a database without the procedure goes straight to the CREATE.
                    DropStoredProcedure("lanvovexProc_DailyTransInsertNew")
                End If
                ' WITH ENCRYPTION keeps the procedure text out of the catalog views. Changes must
                ' be made here, because the stored copy cannot be read back and edited.
                strQuery = " Create Procedure lanvovexProc_DailyTransInsertNew " & vbCrLf
                ' A NULL or non-matching @pCheckSum returns 0 with @poutReturnInd 99 before any
                ' transaction or table is touched; @poutReturnInd is set only on these two
                ' rejections. A transaction is begun only when @@trancount is 0, so inside a
                ' caller's transaction this procedure neither commits nor rolls back and leaves
                ' that to the caller.
                strQuery = strQuery & " @pCheckSum varchar(30)," & vbCrLf & _
                " @Auto   int Out, " & vbCrLf & _
                " @TrnDate    datetime," & vbCrLf & _
                " @BranchCode int," & vbCrLf & _
                " @Acno   numeric(15,0)," & vbCrLf & _
                " @DepositNumber  smallint," & vbCrLf & _
                " @Status tinyint," & vbCrLf & _
                " @Type   smallint," & vbCrLf & _
                " @CrDr   tinyint," & vbCrLf & _
                " @Amount money," & vbCrLf & _
                " @WorkingBalance money," & vbCrLf & _
                " @Particulars    nvarchar(400)," & vbCrLf & _
                " @AcType smallint," & vbCrLf & _
                " @LedgerNumber   smallint," & vbCrLf & _
                " @ChequeNumber   int," & vbCrLf & _
                " @ChequeAlpha    varchar(5)," & vbCrLf & _
                " @ChequeDate datetime," & vbCrLf & _
                " @PassingIndicator   tinyint," & vbCrLf & _
                " @LoanAdjIndicator   tinyint," & vbCrLf & _
                " @FriTransIndicator  tinyint," & vbCrLf & _
                " @VoucherNumber  int," & vbCrLf & _
                " @VoucherTakenFrom   smallint," & vbCrLf & _
                " @VoucherType    smallint," & vbCrLf & _
                " @ScrollID   int OUTPUT," & vbCrLf & _
                " @TokenID    nvarchar(40)," & vbCrLf & _
                " @TDBatchNumber  int OUTPUT," & vbCrLf & _
                " @CashierAuto    int," & vbCrLf & _
                " @CashierOption  tinyint," & vbCrLf & _
                " @AdviceFlag tinyint," & vbCrLf & _
                " @DenominationFlag   tinyint," & vbCrLf & _
                " @SystemGenerated    tinyint," & vbCrLf & _
                " @CorrectionInd  tinyint," & vbCrLf & _
                " @CorrectionTime datetime," & vbCrLf & _
                " @CorrectionOperator int," & vbCrLf & _
                " @CorrectionAuthoriser   int," & vbCrLf & _
                " @CorrectionNode int," & vbCrLf & _
                " @ValueDate  datetime," & vbCrLf & _
                " @PrintedInPassBook  tinyint," & vbCrLf & _
                " @EntryTime  datetime," & vbCrLf & _
                " @EntryNode  smallint," & vbCrLf & _
                " @AuthorisationTime  datetime," & vbCrLf & _
                " @AuthorisationNode  smallint," & vbCrLf & _
                " @Operator   int," & vbCrLf & _
                " @Supervisor int," & vbCrLf & _
                " @Authorised tinyint," & vbCrLf & _
                " @ChannelID  smallint," & vbCrLf & _
                " @ChannelSubID   smallint," & vbCrLf & _
                " @PrintAdvice    tinyint," & vbCrLf & _
                " @PrintVoucher   tinyint," & vbCrLf & _
                " @PrintReceipt   tinyint," & vbCrLf & _
                " @PrintImmediate tinyint," & vbCrLf & _
                " @TransactionCode    int," & vbCrLf & _
                " @RejectCode smallint," & vbCrLf & _
                " @ActualCharge   smallmoney," & vbCrLf & _
                " @OffLineInd tinyint," & vbCrLf & _
                " @FundsTrf   tinyint," & vbCrLf & _
                " @DeleteFlag tinyint," & vbCrLf & _
                " @CurrencyCode   nvarchar(20)," & vbCrLf & _
                " @CurrencyRate   smallmoney," & vbCrLf & _
                " @CurrencyAmount money," & vbCrLf & _
                " @TrnProcessType tinyint," & vbCrLf & _
                " @Commission smallmoney," & vbCrLf & _
                " @SubTrfCode varchar(5)= NULL," & vbCrLf & _
                " @RemmiterName   varchar(100)= NULL," & vbCrLf & _
                " @Beneficiary    varchar(100)= NULL," & vbCrLf & _
                " @PtrParticulars varchar(500)=NULL," & vbCrLf & _
                " @PtrRefNo   numeric(15,0)," & vbCrLf & _
                " @PtrRemAdd1 varchar(35) = NULL," & vbCrLf & _
                " @PtrRemAdd2 varchar(35) = NULL," & vbCrLf & _
                " @PtrRemAdd3 varchar(35) = NULL," & vbCrLf & _
                " @RemCellPhoneNo varchar(15) = NULL," & vbCrLf & _
                " @RemOccupation  varchar(35) = NULL," & vbCrLf & _
                " @RemIdentityNo  varchar(25) = NULL," & vbCrLf & _
                " @BenfAdd1   varchar(35) = NULL," & vbCrLf & _
                " @BenfAdd2   varchar(35) = NULL," & vbCrLf & _
                " @BenfAdd3   varchar(35) = NULL," & vbCrLf & _
                " @BenfCellPhoneNo    varchar(15) = NULL, " & vbCrLf & _
                " @BenfOccupation varchar(35) = NULL, " & vbCrLf & _
                " @BenfIdentityNo varchar(25) = NULL, " & vbCrLf & _
                " @poutErrMsg varchar(2000)   OUT," & vbCrLf & _
                " @poutReturnInd  tinyint OUT " & vbCrLf & _
                " With ENCRYPTION " & vbCrLf & _
                " AS " & vbCrLf & _
                " Declare @tmpAutoNo  int " & vbCrLf & _
                " Declare @tmpScrollID    int " & vbCrLf & _
                " Declare @tmpTDBatchNo   int " & vbCrLf & _
                " Declare @tmpParticulars nvarchar(400) " & vbCrLf & _
                " Declare @TranCount smallint " & vbCrLf & _
                " Declare @Offlinemode smallint " & vbCrLf & _
                " Declare " & vbCrLf & _
                " @ErrorMessage    NVARCHAR(4000), " & vbCrLf & _
                " @ErrorNumber     INT, " & vbCrLf & _
                " @ErrorSeverity   INT, " & vbCrLf & _
                " @ErrorState      INT, " & vbCrLf & _
                " @ErrorLine       INT, " & vbCrLf & _
                " @ErrorProcedure  NVARCHAR(200); " & vbCrLf & _
                " if @pCheckSum is NULL" & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " select @poutReturnInd=99 " & vbCrLf & _
                " select @poutErrMsg='Key Cannot Be NULL' " & vbCrLf & _
                " return  0 " & vbCrLf & _
                " End " & vbCrLf & _
                " if @pCheckSum<>'CHECKSUM_KEY_PLACEHOLDER'" & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " select @poutReturnInd=99 " & vbCrLf & _
                " select @poutErrMsg='Invalid Key' " & vbCrLf & _
                " return  0 " & vbCrLf & _
                " End " & vbCrLf & _
                " select @TranCount =@@trancount " & vbCrLf & _
                " if @TranCount =0 " & vbCrLf & _
                " Begin " & vbCrLf & _
                "      BEGIN TRANSACTION " & vbCrLf & _
                " End " & vbCrLf

                ' A zero @ScrollID or @TDBatchNumber asks for a new number, and any other value is
                ' kept as given. Scroll numbers come from GetNextRunningNumber, with a counter
                ' chosen by @CrDr: 1 uses 7, 2 uses 5, 3 and 6 use 4, 4 uses 8, and 5 uses 6. Any
                ' other @CrDr leaves the scroll ID at 0. Batch numbers always use counter 10. Both
                ' numbers go back to the caller through the OUTPUT parameters. If @Acno matches no
                ' account row, the base type stays NULL and none of the balance branches below
                ' match. Branch 9999 always clears the linked GL account, so only the account's
                ' own rows move. When OfflineMode is 1 and the voucher comes from 1008, 1003 or
                ' 1006, the row goes to offlinetrn instead, numbered by
                ' LANVOVEX_GetNextofflineDailyAuto. In that case only FreezingAmount changes, for
                ' base types 2 to 5 with Type below 26: credits (CrDr below 4) lower it and debits
                ' raise it. The procedure then returns 1 before the dailytransactions insert, the
                ' side tables and the balance updates.
                strQuery = strQuery & _
                " select @tmpScrollID=@ScrollID " & vbCrLf & _
                " select @tmpTDBatchNo=@TDBatchNumber " & vbCrLf & _
                " BEGIN TRY " & vbCrLf & _
                " select @Offlinemode=isnull(OfflineMode,0)  from bankparameters " & vbCrLf & _
                " --if @Offlinemode=2 " & vbCrLf & _
                " --begin " & vbCrLf & _
                " --select @poutErrMsg='Branch is in Maintainance mode' " & vbCrLf & _
                " --return 0 " & vbCrLf & _
                " --end " & vbCrLf & _
                " --party account balance updation  " & vbCrLf & _
                " Declare @tmpAcType  smallint " & vbCrLf & _
                " Declare @tmpBaseType    smallint " & vbCrLf & _
                " Declare @tmpAcCCy   varchar(10) " & vbCrLf & _
                " Declare @tmpGLAcno  numeric(15,0) " & vbCrLf & _
                " Declare @tmpAmountUpdate    money " & vbCrLf & _
                " select @tmpGLAcno=0 " & vbCrLf & _
                " select @tmpAmountUpdate=@Amount     --Assigning Original Trans Amount " & vbCrLf & _
                " select @tmpAcType=a.actype,@tmpBaseType=a.basetype,@tmpAcCCy=a.currencycode,@tmpGLAcno=isnull(a1.glaccountnumber,0) from " & vbCrLf & _
                " accounts a,accounttype a1 where a.acno=@Acno and a.actype=a1.code and a.currencycode=a1.currencycode " & vbCrLf & _
                " if @BranchCode=9999 " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " select @tmpGLAcno=0 " & vbCrLf & _
                " --select @tmpGLAcno=isnull(glaccountnumber,0) from accounttype a,accounts ab where ab.acno=@Acno and a.code=ab.actype and a.code=@tmpAcType and ab.currencycode=a.currencycode " & vbCrLf & _
                " End " & vbCrLf & _
                "  if @tmpScrollID=0 " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " if @CrDr=1 --Cr Cash " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " Exec @tmpScrollID=dbo.GetNextRunningNumber 7 " & vbCrLf & _
                " End " & vbCrLf & _
                " if @CrDr=2      --Cr Clg " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " Exec @tmpScrollID=dbo.GetNextRunningNumber 5 " & vbCrLf & _
                " End " & vbCrLf & _
                " if @CrDr=3 or @CrDr=6   --Cr And Dr Transfer " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " Exec @tmpScrollID=dbo.GetNextRunningNumber 4 " & vbCrLf & _
                " End " & vbCrLf & _
                " if @CrDr=4  --Dr Cash " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " Exec @tmpScrollID=dbo.GetNextRunningNumber 8 " & vbCrLf & _
                " End " & vbCrLf & _
                "      if @CrDr=5  --Dr Clg " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " Exec @tmpScrollID=dbo.GetNextRunningNumber 6 " & vbCrLf & _
                " End " & vbCrLf & _
                " End " & vbCrLf & _
                " if @tmpTDBatchNo=0 " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " Exec @tmpTDBatchNo=dbo.GetNextRunningNumber 10 " & vbCrLf & _
                " End " & vbCrLf & _
                " if @Offlinemode = 1 and (@VoucherTakenFrom =1008 or @VoucherTakenFrom =1003 or @VoucherTakenFrom =1006)  -- for offline mode " & vbCrLf & _
                " begin" & vbCrLf & _
                " " & vbTab & " --select @tmpAutoNo=isnull(max(auto),0)+1 from dailytransactions where branchcode=@BranchCode And trndate=@TrnDate and auto > 0 " & vbCrLf & _
                " Exec @tmpAutoNo=dbo.LANVOVEX_GetNextofflineDailyAuto @BranchCode,@TrnDate " & vbCrLf & _
                " --Inserting into dailytransactions " & vbCrLf & _
                " insert into offlinetrn " & vbCrLf & _
                " (Auto,TrnDate,BranchCode,Acno,DepositNumber,Status,Type,CrDr,Amount, " & vbCrLf & _
                " WorkingBalance,Particulars,AcType,LedgerNumber,ChequeNumber,ChequeAlpha, " & vbCrLf & _
                " ChequeDate,PassingIndicator,LoanAdjIndicator,FriTransIndicator,VoucherNumber, " & vbCrLf & _
                " VoucherTakenFrom,VoucherType,ScrollID,TokenID,TDBatchNumber,CashierAuto," & vbCrLf & _
                " CashierOption,AdviceFlag,DenominationFlag,SystemGenerated,CorrectionInd," & vbCrLf & _
                " CorrectionTime,CorrectionOperator,CorrectionAuthoriser,CorrectionNode," & vbCrLf & _
                " ValueDate,PrintedInPassBook,EntryTime,EntryNode,AuthorisationTime," & vbCrLf & _
                " AuthorisationNode,Operator,Supervisor,Authorised,ChannelID,ChannelSubID," & vbCrLf & _
                " PrintAdvice,PrintVoucher,PrintReceipt,PrintImmediate,TransactionCode," & vbCrLf & _
                " RejectCode,ActualCharge,OffLineInd,FundsTrf,DeleteFlag," & vbCrLf & _
                " CurrencyCode,CurrencyRate,CurrencyAmount)" & vbCrLf & _
                " Values " & vbCrLf & _
                " (@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@DepositNumber,@Status,@Type,@CrDr,@Amount, " & vbCrLf & _
                " @WorkingBalance,@Particulars,@AcType,@LedgerNumber,@ChequeNumber,@ChequeAlpha," & vbCrLf & _
                " @ChequeDate,@PassingIndicator,@LoanAdjIndicator,@FriTransIndicator,@VoucherNumber," & vbCrLf & _
                " @VoucherTakenFrom,@VoucherType,@tmpScrollID,@TokenID,@tmpTDBatchNo,@CashierAuto," & vbCrLf & _
                " @CashierOption,@AdviceFlag,@DenominationFlag,@SystemGenerated,@CorrectionInd," & vbCrLf & _
                " @CorrectionTime,@CorrectionOperator,@CorrectionAuthoriser,@CorrectionNode," & vbCrLf & _
                " @ValueDate,@PrintedInPassBook,@EntryTime,@EntryNode,@AuthorisationTime," & vbCrLf & _
                " @AuthorisationNode,@Operator,@Supervisor,@Authorised,@ChannelID,@ChannelSubID," & vbCrLf & _
                " @PrintAdvice,@PrintVoucher,@PrintReceipt,@PrintImmediate,@TransactionCode," & vbCrLf & _
                " @RejectCode,@ActualCharge,@OffLineInd,@FundsTrf,@DeleteFlag," & vbCrLf & _
                " @CurrencyCode,@CurrencyRate,@CurrencyAmount)" & vbCrLf & _
                " if @CrDr <4 " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " select @tmpAmountUpdate = -@tmpAmountUpdate " & vbCrLf & _
                " End " & vbCrLf & _
                " if (@tmpBaseType > 1 and @tmpBaseType <=5) and @type <26      --SB/CA/ADV/Loans " & vbCrLf & _
                " Begin   --AccountMaster balance update " & vbCrLf & _
                " update accountmaster set FreezingAmount=isnull(FreezingAmount,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & _
                " end" & vbCrLf & _
                " select @Auto=@tmpAutoNo " & vbCrLf & _
                " select @ScrollID=@tmpScrollID " & vbCrLf & _
                " select @TDBatchNumber=@tmpTDBatchNo " & vbCrLf & _
                " select @poutErrMsg='Success' " & vbCrLf & _
                " if @TranCount=0 and XACT_STATE() = 1 " & vbCrLf & _
                " Begin " & vbCrLf & _
                " Commit TRANSACTION " & vbCrLf & _
                " End " & vbCrLf & _
                " return 1" & vbCrLf & _
                " end" & vbCrLf & _
                " --select @tmpAutoNo=isnull(max(auto),0)+1 from dailytransactions where branchcode=@BranchCode And trndate=@TrnDate and auto > 0 " & vbCrLf & _
                " Exec @tmpAutoNo=dbo.LANVOVEX_GetNextDailyAuto @BranchCode,@TrnDate " & vbCrLf & _
                " --Inserting into dailytransactions " & vbCrLf & _
                " insert into dailytransactions " & vbCrLf & _
                " (Auto,TrnDate,BranchCode,Acno,DepositNumber,Status,Type,CrDr,Amount, " & vbCrLf & _
                " WorkingBalance,Particulars,AcType,LedgerNumber,ChequeNumber,ChequeAlpha, " & vbCrLf & _
                " ChequeDate,PassingIndicator,LoanAdjIndicator,FriTransIndicator,VoucherNumber, " & vbCrLf & _
                " VoucherTakenFrom,VoucherType,ScrollID,TokenID,TDBatchNumber,CashierAuto," & vbCrLf & _
                " CashierOption,AdviceFlag,DenominationFlag,SystemGenerated,CorrectionInd," & vbCrLf & _
                " CorrectionTime,CorrectionOperator,CorrectionAuthoriser,CorrectionNode," & vbCrLf & _
                " ValueDate,PrintedInPassBook,EntryTime,EntryNode,AuthorisationTime," & vbCrLf & _
                " AuthorisationNode,Operator,Supervisor,Authorised,ChannelID,ChannelSubID," & vbCrLf & _
                " PrintAdvice,PrintVoucher,PrintReceipt,PrintImmediate,TransactionCode," & vbCrLf & _
                " RejectCode,ActualCharge,OffLineInd,FundsTrf,DeleteFlag," & vbCrLf & _
                " CurrencyCode,CurrencyRate,CurrencyAmount)" & vbCrLf & _
                " Values " & vbCrLf & _
                " (@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@DepositNumber,@Status,@Type,@CrDr,@Amount, " & vbCrLf & _
                " @WorkingBalance,@Particulars,@AcType,@LedgerNumber,@ChequeNumber,@ChequeAlpha," & vbCrLf & _
                " @ChequeDate,@PassingIndicator,@LoanAdjIndicator,@FriTransIndicator,@VoucherNumber," & vbCrLf & _
                " @VoucherTakenFrom,@VoucherType,@tmpScrollID,@TokenID,@tmpTDBatchNo,@CashierAuto," & vbCrLf & _
                " @CashierOption,@AdviceFlag,@DenominationFlag,@SystemGenerated,@CorrectionInd," & vbCrLf & _
                " @CorrectionTime,@CorrectionOperator,@CorrectionAuthoriser,@CorrectionNode," & vbCrLf & _
                " @ValueDate,@PrintedInPassBook,@EntryTime,@EntryNode,@AuthorisationTime," & vbCrLf & _
                " @AuthorisationNode,@Operator,@Supervisor,@Authorised,@ChannelID,@ChannelSubID," & vbCrLf & _
                " @PrintAdvice,@PrintVoucher,@PrintReceipt,@PrintImmediate,@TransactionCode," & vbCrLf & _
                " @RejectCode,@ActualCharge,@OffLineInd,@FundsTrf,@DeleteFlag," & vbCrLf & _
                " @CurrencyCode,@CurrencyRate,@CurrencyAmount)" & vbCrLf

                ' Balances move by @tmpAmountUpdate, which starts as @Amount and is negated for a
                ' debit (CrDr above 3) unless it is a deletion, and for a deleted credit, so a
                ' deletion undoes its pass: passing a CrDr 4 debit of 100 adds -100 and deleting
                ' it adds +100. Passes and deletions update glpl for base type 1, accountmaster
                ' for base types 2 to 5 with Type below 26, and the linked GL rows when the branch
                ' is not 9999. A passed debit of voucher type 1 for cheque 107, in a book starting
                ' at 100, sets character 8 of paidind to 1.
                strQuery = strQuery & _
                " --Daily Insert Over " & vbCrLf & _
                " --Inserting into trnremitdetails and pointertransactions in case of pointer transactions " & vbCrLf & _
                " if @TrnProcessType=5 and @VoucherType=1039      --Pointer Transactions " & vbCrLf & _
                "      BEGIN " & vbCrLf & _
                " insert into trnremitdetails(Auto,TrnDate,BranchCode,Acno,SubTrCode,Favouring,RemmiterName,Commission) " & vbCrLf & _
                " values (@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@SubTrfCode,@Beneficiary,@RemmiterName,@Commission) " & vbCrLf & _
                " insert into pointertransactions " & vbCrLf & _
                " (Auto,TrnDate,BranchCode,RemBrCode,Acno,CrDr,Amount,Particulars, " & vbCrLf & _
                " ScrollID,TDBatchNumber,VoucherType,VoucherTakenFrom,BeneficiaryName," & vbCrLf & _
                " ReferenceNumber,Operator,Supervisor,CreditAmount,SendToGateway,Status," & vbCrLf & _
                " CurrencyCode,CurrencyRate,CurrencyAmount,RemitterName,Commission," & vbCrLf & _
                " RemAdd1,RemAdd2,RemAdd3,RemCellPhoneNo,RemOccupation,RemIdentityNo," & vbCrLf & _
                " BenfAdd1,BenfAdd2,BenfAdd3,BenfCellPhoneNo,BenfOccupation,BenfIdentityNo)" & vbCrLf & _
                " Values " & vbCrLf & _
                " (@tmpAutoNo,@TrnDate,@BranchCode,@TransactionCode,@Acno,@CrDr,@Amount,@PtrParticulars," & vbCrLf & _
                " @tmpScrollID,@tmpTDBatchNo,@VoucherType,@VoucherTakenFrom,@Beneficiary," & vbCrLf & _
                " @PtrRefNo,@Operator,@Operator,0,0,0,@CurrencyCode,@CurrencyRate,@CurrencyAmount," & vbCrLf & _
                " @RemmiterName,@Commission,@PtrRemAdd1,@PtrRemAdd2,@PtrRemAdd3,@RemCellPhoneNo," & vbCrLf & _
                " @RemOccupation,@RemIdentityNo,@BenfAdd1,@BenfAdd2,@BenfAdd3,@BenfCellPhoneNo," & vbCrLf & _
                " @BenfOccupation,@BenfIdentityNo)" & vbCrLf & _
                " End " & vbCrLf & _
                " --trnremitdetails and pointer transaction insert over " & vbCrLf & _
                " --Inserting into Cash In Transit In case of Voucher Type vtCashInTransit " & vbCrLf & _
                " IF @TrnProcessType=5 and @VoucherType = 1041 --vtCashInTransit " & vbCrLf & _
                "      BEGIN " & vbCrLf & _
                " Insert Into TrnCashInTransit " & vbCrLf & _
                " (Auto,TrnDate,BranchCode,RemBrCode,Acno,CrDr,Amount,Particulars,ScrollID,TDBatchNumber, " & vbCrLf & _
                " VoucherType,VoucherTakenFrom,CreditAmount,BeneficiaryName,ReferenceNumber,Operator,Supervisor,SendToBranch, " & vbCrLf & _
                " RecdByBranch,Status,CurrencyCode,CurrencyRate,CurrencyAmount,RefCashierAuto,RefDailyAutoNo,RefDailyDate, " & vbCrLf & _
                " CancelRefAuto,CancelRefDate,RemitterName,SendToGateway) " & vbCrLf & _
                " Values " & vbCrLf & _
                " (@tmpAutoNo,@TrnDate,@BranchCode,@TransactionCode,@Acno,@CrDr,@Amount,@PtrParticulars,@tmpScrollID,@tmpTDBatchNo, " & vbCrLf & _
                " @VoucherType,@VoucherTakenFrom,NULL,@Beneficiary,@PtrRefNo,@Operator,@Operator,1, " & vbCrLf & _
                " NULL,NULL,@CurrencyCode,@CurrencyRate,@CurrencyAmount,@CashierAuto,NULL,NULL, " & vbCrLf & _
                " NULL,NULL,@RemmiterName,NULL) " & vbCrLf & _
                " END " & vbCrLf & _
                " --Cash In Transit Process Over " & vbCrLf & _
                " if @CrDr > 3 and @TrnProcessType <> 6 -- Debits and not deletion " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " select @tmpAmountUpdate = -@tmpAmountUpdate " & vbCrLf & _
                " End " & vbCrLf & _
                " if @TrnProcessType=6 and @CrDr < 4  --Deletion And Credit Voucher " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " select @tmpAmountUpdate = -@tmpAmountUpdate " & vbCrLf & _
                " End " & vbCrLf & _
                " if @TrnProcessType = 5 or @TrnProcessType = 6       --5:Pass, 6:Deletion " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " if @tmpBaseType = 1     --GLPL " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " ---GL Balance Update " & vbCrLf & _
                " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & _
                " if @BranchCode<>9999    --BranchGLPL Balance Updation " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@Acno and branchcode=@BranchCode " & vbCrLf & _
                " if @tmpAcType=2 and @tmpGLAcno>0    --PL GL A/c Updation " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno " & vbCrLf & _
                " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno and branchcode=@BranchCode " & vbCrLf & _
                " End " & vbCrLf & _
                " End " & vbCrLf & _
                " End " & vbCrLf & _
                " ----By Dev When offline mode = 2" & vbCrLf & _
                " if @Offlinemode=2 and (@tmpBaseType > 1 and @tmpBaseType <=5) and @type <26      --SB/CA/ADV/Loans " & vbCrLf & _
                " Begin   --AccountMaster balance update " & vbCrLf & _
                " " & vbTab & "update accountmaster set FreezingAmount=isnull(FreezingAmount,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & _
                " end" & vbCrLf & _
                " ----------- " & vbCrLf & _
                " if (@tmpBaseType > 1 and @tmpBaseType <=5) and @type <26      --SB/CA/ADV/Loans " & vbCrLf & _
                " Begin   --AccountMaster balance update " & vbCrLf & _
                "  update accountmaster set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & _
                " if @BranchCode<>9999 and @tmpGLAcno>0       --GLPL And BranchGLPL balance update " & vbCrLf & _
                " BEGIN " & vbCrLf & _
                " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno " & vbCrLf & _
                " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno and branchcode=@BranchCode " & vbCrLf & _
                " End " & vbCrLf & _
                " End " & vbCrLf & _
                "      if @tmpBaseType=6 and @BranchCode<>9999 and @tmpGLAcno>0    --Term Deposit " & vbCrLf & _
                " BEGIN  " & vbCrLf & _
                " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno  " & vbCrLf & _
                " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno and branchcode=@BranchCode  " & vbCrLf & _
                " End   " & vbCrLf & _
                " End     --Pass Over  " & vbCrLf & _
                " if @TrnProcessType = 3  --Post Clearing  " & vbCrLf & _
                " BEGIN  " & vbCrLf & _
                " if @tmpBaseType = 1         --GLPL  " & vbCrLf & _
                " BEGIN  " & vbCrLf & _
                " update glpl set clearbalance = isnull(clearbalance,0) + @tmpAmountUpdate where acno = @Acno  " & vbCrLf & _
                " End  " & vbCrLf & _
                " if @tmpBaseType > 1 and @tmpBaseType < 6     --Other Than GLPL And Deposit  " & vbCrLf & _
                " BEGIN  " & vbCrLf & _
                " update accountmaster set pendingclg = isnull(pendingclg,0) + @tmpAmountUpdate where acno = @Acno  " & vbCrLf & _
                " End  " & vbCrLf & _
                " End  " & vbCrLf & _
                " --Accounts Balance Updation Over  " & vbCrLf & _
                " --Cheque Number Updation & Entry In CheqPaid Table When Authorised Entry  " & vbCrLf & _
                " BEGIN  " & vbCrLf & _
                " if @TrnProcessType=5 and @ChequeNumber>0 and @VoucherType=1 and @tmpBaseType<>1 and @tmpBaseType<>6 and @CrDr>3   " & vbCrLf & _
                " BEGIN   " & vbCrLf & _
                " update chequebook set paidind=stuff(paidind,@ChequeNumber-chequenumber+1,1,'1') where acno=@Acno and @ChequeNumber between chequenumber and chequenumber+pages-1   " & vbCrLf & _
                " insert into chequepaid(acno,chequealpha,chequeno,amount,paiddate)values(@Acno,@ChequeAlpha,@ChequeNumber,@Amount,@TrnDate)   " & vbCrLf & _
                " End   " & vbCrLf & _
                " End   " & vbCrLf & _
                " --Cheque Updation Over   " & vbCrLf & _
                " --Make Entry Into TrnPassBook When Authorised Entry   " & vbCrLf & _
                " BEGIN   " & vbCrLf & _
                " if @TrnProcessType=5 and @tmpBaseType<>1 and @Type<27   " & vbCrLf & _
                " BEGIN   " & vbCrLf & _
                " insert into trnpassbook(auto,trndate,branchcode,acno,depositnumber,printed)values(@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@DepositNumber,0)   " & vbCrLf & _
                " End   " & vbCrLf & _
                " End   " & vbCrLf & _
                " --Entry Into TrnPassBook Over   " & vbCrLf & _
                " if @TranCount=0 and  XACT_STATE() = 1  " & vbCrLf & _
                " Begin  " & vbCrLf & _
                " Commit TRANSACTION  " & vbCrLf & _
                " End  " & vbCrLf & _
                " select @Auto=@tmpAutoNo  " & vbCrLf & _
                " select @ScrollID=@tmpScrollID  " & vbCrLf & _
                " select @TDBatchNumber=@tmpTDBatchNo  " & vbCrLf & _
                " select @poutErrMsg='Success'  " & vbCrLf & _
                " Return 1  " & vbCrLf & _
                " END TRY   " & vbCrLf & _
                " BEGIN CATCH  " & vbCrLf & _
                " SELECT  " & vbCrLf & _
                " @ErrorMessage=ERROR_MESSAGE(),  " & vbCrLf & _
                " @ErrorNumber = ERROR_NUMBER(),  " & vbCrLf & _
                " @ErrorSeverity = ERROR_SEVERITY(),  " & vbCrLf & _
                " @ErrorState = ERROR_STATE(),  " & vbCrLf & _
                " @ErrorLine = ERROR_LINE(),  " & vbCrLf & _
                " @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-');  " & vbCrLf & _
                " select @poutErrMsg=ERROR_MESSAGE()  " & vbCrLf & _
                " select @Auto=0  " & vbCrLf & _
                " if @TranCount=0 and XACT_STATE() <> 0  " & vbCrLf & _
                " begin  " & vbCrLf & _
                " ROLLBACK TRANSACTION  " & vbCrLf & _
                " End  " & vbCrLf & _
                " RAISERROR(  " & vbCrLf & _
                " @ErrorMessage,  " & vbCrLf & _
                " @ErrorSeverity,1,@ErrorNumber,@ErrorSeverity,@ErrorState,@ErrorProcedure, @ErrorLine);  " & vbCrLf & _
                " END CATCH  "

                ' CREATE PROCEDURE must be the first statement in its batch, so the whole text
                ' goes to the server as one command.
                ExecuteQuery(strQuery, True, 180)
            End If
            ' Reached once ExecuteQuery returns, or straight away on Oracle. True says only that
            ' the procedure text was sent; the procedure is not run and its behaviour is not
            ' checked.
            Return True
        Catch ex As Exception
            ' Wrapped with this method's and the class's names. Because this path throws, a caller
            ' must handle an exception as well as a False return.
            Throw LANVOVEXError(ex, "CreateOfflineTransStoredProc", "DataCommon", True)
        End Try
    End Function
#End Region

#Region "Create Get Next Offline Auto Generation Stored Proc"
    ''' <summary>
    ''' Rebuilds LANVOVEX_GetNextofflineDailyAuto, which the posting procedure executes to number
    ''' the rows it writes to offlinetrn. It follows the same contract as
    ''' CreateOfflineTransStoredProc: it returns False with poutErrMsg set only when systemlock is
    ''' 0, and True otherwise, including on Oracle, where nothing is created. Any failure is thrown
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function CreateGetNextOfflineAutoProc(ByRef poutErrMsg As String) As Boolean
        Try
            Dim strQuery As String
            Dim intSysLock As Integer
            Dim dt As DataTable
            Dim sb As New Text.StringBuilder

            ' This repeats the day-end gate of the posting builder, so this method also refuses on
            ' its own when systemlock is 0 or bankparameters has no row.
            strQuery = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            ' An empty table name is passed here, unlike in the other builder. Only column 0 of
            ' row 0 is read, so the result does not depend on that name.
            dt = OpenDataTable(strQuery, "", True)
            If dt.Rows.Count > 0 Then
                intSysLock = CInt(dt.Rows(0)(0))
            End If
            dt = Nothing
            If intSysLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            If DBType <> EnumClass.DataBaseTypeEnum.Oracle Then
                ' Dropping first lets the CREATE below succeed on a rerun. Until the procedure is
                ' created again, the posting procedure's offline branch cannot get numbers.
                If CheckStoredProcedureExists("LANVOVEX_GetNextofflineDailyAuto") = True Then
                    DropStoredProcedure("LANVOVEX_GetNextofflineDailyAuto")
                End If
                ' The procedure takes @BranchCode and @TrnDate, but the number it returns comes
                ' only from the OfflinedailyAuto identity.
                strQuery = " Create PROCEDURE LANVOVEX_GetNextofflineDailyAuto  " & vbCrLf & _
                " (@BranchCode int,  " & vbCrLf & _
                " @TrnDate datetime)  " & vbCrLf & _
                " AS  " & vbCrLf & _
                " Declare @intDailyAuto  int  " & vbCrLf & _
                " declare @poutErrMsg     varchar(2000)  " & vbCrLf & _
                " Declare @ErrorMessage    NVARCHAR(4000),  " & vbCrLf & _
                " @ErrorNumber     INT,  " & vbCrLf & _
                " @ErrorSeverity   INT,  " & vbCrLf & _
                " @ErrorState      INT,  " & vbCrLf & _
                " @ErrorLine       INT,  " & vbCrLf & _
                " @ErrorProcedure  NVARCHAR(200);  " & vbCrLf & _
                " SET NOCOUNT ON  " & vbCrLf & _
                " BEGIN TRY  " & vbCrLf & _
                " set @intDailyAuto=0 " & vbCrLf & _
                " insert into OfflinedailyAuto default values " & vbCrLf & _
                " select @intDailyAuto = scope_identity() " & vbCrLf & _
                " if @intDailyAuto =1  " & vbCrLf & _
                " SET NOCOUNT OFF  " & vbCrLf & _
                " return  @intDailyAuto  " & vbCrLf & _
                " END TRY  " & vbCrLf & _
                " BEGIN CATCH  " & vbCrLf & _
                " SET NOCOUNT OFF  " & vbCrLf & _
                " SELECT   " & vbCrLf & _
                " @ErrorMessage=ERROR_MESSAGE(),  " & vbCrLf & _
                "         @ErrorNumber = ERROR_NUMBER(),  " & vbCrLf & _
                " @ErrorSeverity = ERROR_SEVERITY(),  " & vbCrLf & _
                " @ErrorState = ERROR_STATE(),  " & vbCrLf & _
                " @ErrorLine = ERROR_LINE(),  " & vbCrLf & _
                " @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-');  " & vbCrLf & _
                " select @intDailyAuto=0   " & vbCrLf & _
                " select @poutErrMsg=ERROR_MESSAGE()   " & vbCrLf & _
                " RAISERROR   " & vbCrLf & _
                " (  " & vbCrLf & _
                " @ErrorMessage,  " & vbCrLf & _
                " @ErrorSeverity,   " & vbCrLf & _
                " 1,                 " & vbCrLf & _
                " @ErrorNumber,  " & vbCrLf & _
                " @ErrorSeverity,  " & vbCrLf & _
                " @ErrorState,   " & vbCrLf & _
                " @ErrorProcedure,  " & vbCrLf & _
                " @ErrorLine  " & vbCrLf & _
                " );  " & vbCrLf & _
                " END CATCH  "

                ' The created procedure inserts a row of default values into OfflinedailyAuto and
                ' returns SCOPE_IDENTITY as its integer return value, which is why callers read it
                ' with Exec @var = procedure. One sequence serves every branch and date. Identity
                ' values used by a rolled-back posting are not reused, so offlinetrn Auto numbers
                ' can have gaps. When the procedure is called from the posting procedure's TRY
                ' block, an error it raises moves control to that procedure's CATCH.
                ExecuteQuery(strQuery, True, 180)
            End If
            ' From True alone a caller cannot tell whether the procedure was created or the Oracle
            ' branch skipped it; only DBType tells the two apart.
            Return True
        Catch ex As Exception
            ' A failure reading systemlock, dropping the old procedure or creating the new one
            ' surfaces here as one wrapped exception that names this method.
            Throw LANVOVEXError(ex, "CreateGetNextOfflineAutoProc", "DataCommon", True)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Returns the enabled rule numbers, loading them on first use and keeping them in dtRuleMaster
    ''' for later calls. Every caller gets the same DataTable instance, not a copy, so a change one
    ''' caller makes to its rows is seen by later IsRuleEnable checks. This method reloads only when
    ''' dtRuleMaster is Nothing or TestMode is "1". Without that, rules enabled or disabled in the
    ''' database after the load are not seen here.
    ''' </summary>
    Public Function GetRuleMaster() As DataTable
        Try
            ' With appSettings TestMode set to "1", the table is reloaded on every call.
            ' String.Concat turns a missing setting into an empty string, which counts as off.
            If dtRuleMaster Is Nothing OrElse (String.Concat(System.Configuration.ConfigurationManager.AppSettings("TestMode"), "").Trim = "1") Then
                ' Only enabled rows and only the RuleNo column are selected, so the presence of a
                ' row is the whole test of enablement.
                dtRuleMaster = Me.OpenDataTable("select RuleNo from rulemaster where isenable=1", "", True)
                ' The key on RuleNo lets Rows.Find look up a rule directly. Duplicate RuleNo
                ' values among enabled rows would make this assignment throw.
                dtRuleMaster.PrimaryKey = New DataColumn() {dtRuleMaster.Columns(0)}
            End If
            Return dtRuleMaster
        Catch ex As Exception
            ' If OpenDataTable throws, dtRuleMaster keeps its earlier value. When that value is
            ' still Nothing, the next call tries the load again.
            Throw LANVOVEXError(ex, "GetRuleMaster", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' True only when the rule number is among the rows with isenable = 1. A rule that is absent or
    ''' disabled gives False rather than an error.
    ''' </summary>
    Public Function IsRuleEnable(ByVal pCode As EnumClass.RuleNo) As Boolean
        Dim dr As DataRow
        Try
            ' GetRuleMaster is called on every check, so with TestMode set each IsRuleEnable costs
            ' a database query. Rows.Find needs the primary key that GetRuleMaster sets on RuleNo
            ' and throws MissingPrimaryKeyException without it. Any exception here, including a
            ' failed load, is rethrown instead of being turned into False.
            dr = GetRuleMaster.Rows.Find(pCode)
            If IsNothing(dr) Then 'Given Type is Not Defined in the RuleMaster Page, which is the General case
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRuleEnable", "DataCommon", True)
        End Try
    End Function

End Class
