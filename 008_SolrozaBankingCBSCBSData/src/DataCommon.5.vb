' Generates and installs the database procedure vstlProc_DailyTransInsert. The procedure records
' one voucher row in dailytransactions and then applies its side effects: pointer and
' cash-in-transit rows, signed balance updates on glpl, branchglpl and accountmaster, cheque-paid
' marks and a pending passbook row. CreateDailyTransStoredProc first reads systemlock from
' bankparameters and refuses to run while it is zero. It then builds either an Oracle PL/SQL body
' or a SQL Server T-SQL body, depending on DBType, and executes that text as DDL through
' ExecuteQuery. Both bodies follow the same order of steps, so a change to one usually needs the
' same change in the other.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Transactions
Imports System.Text

Imports CBSEnums = Solroza.Banking.CBS.Enums

Partial Public Class DataCommon

#Region "Declarations"
#End Region
#Region "Functions"

#End Region
#Region "Procedures"

#End Region

#Region "CreateDailyTransStoredProc"
    ''' <summary>
    ''' Returns True once the procedure text has been executed, or False with poutErrMsg set when
    ''' the bank is not locked; poutErrMsg is written only on that False path. Any database or build
    ''' failure is rethrown as an exception rather than returned. The created procedure checks a
    ''' key, assigns Auto, ScrollID and TDBatchNumber, and reports its outcome through poutErrMsg
    ''' and poutReturnInd. Callers must pass parameters in the declared order and shape for the
    ''' chosen database.
    ''' </summary>
    Public Function CreateDailyTransStoredProc(ByRef poutErrMsg As String) As Boolean
        Dim SysLock As Integer
        Dim dtTemp As DataTable
        Dim sSQL As String
        Dim sbQry As New StringBuilder

        Try
            ' The query substitutes 0 for a null systemlock, so a null column and a missing row
            ' both leave SysLock at 0 and block the run below.
            sSQL = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            dtTemp = OpenDataTable(sSQL, "bankparameters", True)
            ' Only the first row is read. With no row, SysLock keeps its default 0. CInt throws on
            ' a non-numeric value, which lands in the Catch below and is rethrown instead of being
            ' reported through poutErrMsg.
            If dtTemp.Rows.Count > 0 Then SysLock = CInt(dtTemp.Rows(0)(0))
            dtTemp = Nothing

            ' Zero means the lock is off, so the procedure is not rebuilt. Any nonzero value, not
            ' only 1, lets the run continue.
            If SysLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If

            ' Oracle gets a Create Or Replace statement, which overwrites an existing procedure in
            ' one step. Every other DBType falls to the T-SQL branch, which has to drop the old
            ' procedure first.
            If DBType = CBSEnums.EnumClass.DataBaseTypeEnum.Oracle Then

                sbQry.AppendLine(" Create Or Replace Procedure vstlProc_DailyTransInsert ")
                sbQry.AppendLine("(  ")
                ' Parameters without a mode are IN. This order defines the positional order for
                ' any caller that binds by position, and it mirrors the T-SQL list. No defaults
                ' are declared here, so Oracle callers must supply every argument.
                sbQry.AppendLine(" p_pCheckSum VARCHAR2 , ")
                ' OUT only: any value the caller binds is ignored. It comes back as the Auto
                ' assigned to the new dailytransactions row, or 0 after a key rejection.
                sbQry.AppendLine(" p_Auto   OUT NUMBER, ")
                sbQry.AppendLine(" p_TrnDate    Date, ")
                sbQry.AppendLine(" p_BranchCode NUMBER, ")
                sbQry.AppendLine(" p_Acno   NUMBER, ")
                sbQry.AppendLine(" p_DepositNumber  NUMBER, ")
                sbQry.AppendLine(" p_Status NUMBER, ")
                sbQry.AppendLine(" p_Type   NUMBER, ")
                sbQry.AppendLine(" p_CrDr   NUMBER, ")
                sbQry.AppendLine(" p_Amount NUMERIC, ")
                sbQry.AppendLine(" p_WorkingBalance NUMERIC, ")
                sbQry.AppendLine(" p_Particulars    NVARCHAR2 , ")
                sbQry.AppendLine(" p_AcType NUMBER, ")
                sbQry.AppendLine(" p_LedgerNumber   NUMBER, ")
                sbQry.AppendLine(" p_ChequeNumber   NUMBER, ")
                sbQry.AppendLine(" p_ChequeAlpha    VARCHAR2  , ")
                sbQry.AppendLine(" p_ChequeDate Date, ")
                sbQry.AppendLine(" p_PassingIndicator   NUMBER, ")
                sbQry.AppendLine(" p_LoanAdjIndicator   NUMBER, ")
                sbQry.AppendLine(" p_FriTransIndicator  NUMBER, ")
                sbQry.AppendLine(" p_VoucherNumber  NUMBER, ")
                sbQry.AppendLine(" p_VoucherTakenFrom   NUMBER, ")
                sbQry.AppendLine(" p_VoucherType    NUMBER, ")
                ' IN OUT: a caller passes 0 to have a scroll number drawn from a running counter,
                ' or a nonzero value to reuse an existing one. The value actually used is written
                ' back.
                sbQry.AppendLine(" p_ScrollID   IN OUT NUMBER, ")
                sbQry.AppendLine(" p_TokenID    VARCHAR2 , ")
                ' Same pattern as p_ScrollID: 0 requests a fresh number from counter 10, and any
                ' other value is kept and echoed back.
                sbQry.AppendLine(" p_TDBatchNumber  IN OUT NUMBER, ")
                sbQry.AppendLine(" p_CashierAuto    NUMBER, ")
                sbQry.AppendLine(" p_CashierOption  NUMBER, ")
                sbQry.AppendLine(" p_AdviceFlag NUMBER, ")
                sbQry.AppendLine(" p_DenominationFlag   NUMBER, ")
                sbQry.AppendLine(" p_SystemGenerated    NUMBER, ")
                sbQry.AppendLine(" p_CorrectionInd  NUMBER, ")
                sbQry.AppendLine(" p_CorrectionTime Date, ")
                sbQry.AppendLine(" p_CorrectionOperator NUMBER, ")
                sbQry.AppendLine(" p_CorrectionAuthoriser   NUMBER, ")
                sbQry.AppendLine(" p_CorrectionNode NUMBER, ")
                sbQry.AppendLine(" p_ValueDate  Date, ")
                sbQry.AppendLine(" p_PrintedInPassBook  NUMBER, ")
                sbQry.AppendLine(" p_EntryTime  Date, ")
                sbQry.AppendLine(" p_EntryNode  NUMBER, ")
                sbQry.AppendLine(" p_AuthorisationTime  Date, ")
                sbQry.AppendLine(" p_AuthorisationNode  NUMBER, ")
                sbQry.AppendLine(" p_Operator   NUMBER, ")
                sbQry.AppendLine(" p_Supervisor NUMBER, ")
                sbQry.AppendLine(" p_Authorised NUMBER, ")
                sbQry.AppendLine(" p_ChannelID  NUMBER, ")
                sbQry.AppendLine(" p_ChannelSubID   NUMBER, ")
                sbQry.AppendLine(" p_PrintAdvice    NUMBER, ")
                sbQry.AppendLine(" p_PrintVoucher   NUMBER, ")
                sbQry.AppendLine(" p_PrintReceipt   NUMBER, ")
                sbQry.AppendLine(" p_PrintImmediate NUMBER, ")
                sbQry.AppendLine(" p_TransactionCode    NUMBER, ")
                sbQry.AppendLine(" p_RejectCode NUMBER, ")
                sbQry.AppendLine(" p_ActualCharge   NUMERIC, ")
                sbQry.AppendLine(" p_OffLineInd NUMBER, ")
                sbQry.AppendLine(" p_FundsTrf   NUMBER, ")
                sbQry.AppendLine(" p_DeleteFlag NUMBER, ")
                sbQry.AppendLine(" p_CurrencyCode   NVARCHAR2 , ")
                sbQry.AppendLine(" p_CurrencyRate   NUMERIC, ")
                sbQry.AppendLine(" p_CurrencyAmount NUMERIC, ")
                sbQry.AppendLine(" p_TrnProcessType NUMBER, ")
                sbQry.AppendLine(" p_Commission NUMERIC, ")
                sbQry.AppendLine(" p_SubTrfCode VARCHAR2 , ")
                sbQry.AppendLine(" p_RemmiterName   NVARCHAR2 , ")
                sbQry.AppendLine(" p_Beneficiary    NVARCHAR2 , ")
                sbQry.AppendLine(" p_PtrParticulars NVARCHAR2 , ")
                sbQry.AppendLine(" p_PtrRefNo   NUMBER, ")
                sbQry.AppendLine(" p_PtrRemAdd1 NVARCHAR2 , ")
                sbQry.AppendLine(" p_PtrRemAdd2 NVARCHAR2 , ")
                sbQry.AppendLine(" p_PtrRemAdd3 NVARCHAR2 , ")
                sbQry.AppendLine(" p_RemCellPhoneNo VARCHAR2 , ")
                sbQry.AppendLine(" p_RemOccupation  NVARCHAR2 , ")
                sbQry.AppendLine(" p_RemIdentityNo  VARCHAR2 , ")
                sbQry.AppendLine(" p_BenfAdd1   NVARCHAR2 , ")
                sbQry.AppendLine(" p_BenfAdd2   NVARCHAR2 , ")
                sbQry.AppendLine(" p_BenfAdd3   NVARCHAR2 , ")
                sbQry.AppendLine(" p_BenfCellPhoneNo    VARCHAR2 ,  ")
                sbQry.AppendLine(" p_BenfOccupation NVARCHAR2 ,  ")
                sbQry.AppendLine(" p_BenfIdentityNo VARCHAR2 ,  ")
                ' Together with p_poutReturnInd it reports the outcome: 99 with a message for a
                ' missing or wrong key, or 0 with 'Success' after all steps complete.
                sbQry.AppendLine(" p_poutErrMsg OUT VARCHAR2, ")

                sbQry.AppendLine(" p_poutReturnInd  OUT NUMBER ")
                sbQry.AppendLine(" )  ")
                ' Inside a comment this clause has no effect, so the Oracle procedure is created
                ' with readable text, unlike the T-SQL one below.
                sbQry.AppendLine(" /* With ENCRYPTION*/  ")
                sbQry.AppendLine(" AS  ")
                ' Working copies of the two IN OUT numbers and of the new row's Auto. The
                ' parameters themselves are overwritten only at the end, after every insert and
                ' update has run.
                sbQry.AppendLine("     v_tmpAutoNo        NUMBER(10);  ")
                sbQry.AppendLine("     v_tmpScrollID      NUMBER(10);  ")
                sbQry.AppendLine("     v_tmpTDBatchNo     NUMBER(10);  ")
                sbQry.AppendLine("     v_tmpParticulars   NVARCHAR2(400); ")
                'Declare the party account balance updation Variables 
                sbQry.AppendLine("     /*party account balance updation Variables*/ ")
                ' Filled from accounts and accounttype for p_Acno. v_tmpBaseType decides which
                ' balance tables are touched, and v_tmpAmountUpdate carries the signed amount
                ' applied to them.
                sbQry.AppendLine("     v_tmpAcType    NUMBER(10); ")
                sbQry.AppendLine("     v_tmpBaseType  NUMBER(10); ")
                sbQry.AppendLine("     v_tmpAcCCy        VARCHAR2(10); ")
                sbQry.AppendLine("     v_tmpGLAcno    NUMBER(15); ")
                ' NUMERIC(15,2) rounds the assigned amount to two decimals, so every balance
                ' update below uses that rounded figure rather than the raw p_Amount.
                sbQry.AppendLine("     v_tmpAmountUpdate    NUMERIC(15,2);  ")

                sbQry.AppendLine("    /*Error Message*/ ")
                sbQry.AppendLine("    v_err_code   NUMBER;  ")
                sbQry.AppendLine("    v_err_msg    VARCHAR2 (200);  ")
                sbQry.AppendLine("       ")

                sbQry.AppendLine(" BEGIN ")

                sbQry.AppendLine("    BEGIN ")
                ' Outputs are reset first, so an early Return on a bad key leaves p_Auto at 0 and
                ' p_poutErrMsg empty rather than unassigned.
                sbQry.AppendLine("            p_Auto:=0; ")
                sbQry.AppendLine("            p_poutErrMsg:=''; ")
                sbQry.AppendLine("            p_poutReturnInd:=0;                       ")


                ' This test must come before the comparison below. In PL/SQL, NULL <> 'x' is not
                ' true, so a NULL key would otherwise pass straight through that test.
                sbQry.AppendLine("            IF p_pCheckSum is NULL THEN ")
                sbQry.AppendLine("                p_poutReturnInd:=99;  ")
                sbQry.AppendLine("                p_poutErrMsg:='Key Cannot Be NULL';  ")
                sbQry.AppendLine("                Return;  ")
                sbQry.AppendLine("            END IF;  ")
                ' The key must equal the literal compiled into the body. A mismatch returns
                ' indicator 99 before any table is touched.
                sbQry.AppendLine("            IF p_pCheckSum<>'CHECKSUM_KEY_PLACEHOLDER' THEN ")
                sbQry.AppendLine("                p_poutReturnInd:=99;  ")
                sbQry.AppendLine("                p_poutErrMsg:='Invalid Key';  ")
                sbQry.AppendLine("                Return;  ")
                sbQry.AppendLine("            END IF; ")

                sbQry.AppendLine("            /*BEGIN TRANSACTION*/ ")
                sbQry.AppendLine("                                    ")
                sbQry.AppendLine("            v_tmpScrollID:=p_ScrollID;  ")
                sbQry.AppendLine("            v_tmpTDBatchNo:=p_TDBatchNumber; ")
                ' A scroll number is drawn only when the caller passed 0, and p_CrDr picks the
                ' counter: 1 uses 7, 2 uses 5, 3 or 6 use 4, 4 uses 8 and 5 uses 6. Any other CrDr
                ' leaves v_tmpScrollID at 0, so the row is stored with scroll 0.
                sbQry.AppendLine("            IF v_tmpScrollID=0 THEN ")
                sbQry.AppendLine("                IF p_CrDr=1 THEN                /*Cr Cash*/ ")
                sbQry.AppendLine("                    v_tmpScrollID:=GetNextRunningNumber(7);  ")
                sbQry.AppendLine("                END IF;  ")
                sbQry.AppendLine("                IF p_CrDr=2 THEN                /*Cr Clg*/  ")
                sbQry.AppendLine("                    v_tmpScrollID:=GetNextRunningNumber(5);  ")
                sbQry.AppendLine("                END IF; ")
                sbQry.AppendLine("                IF p_CrDr=3 or p_CrDr=6 THEN    /*Cr And Dr Transfer*/ ")
                sbQry.AppendLine("                    v_tmpScrollID:=GetNextRunningNumber(4); ")
                sbQry.AppendLine("                END IF;  ")
                sbQry.AppendLine("                IF p_CrDr=4 THEN                /*Dr Cash*/ ")
                sbQry.AppendLine("                    v_tmpScrollID:=GetNextRunningNumber(8); ")
                sbQry.AppendLine("                END IF;  ")
                sbQry.AppendLine("                IF p_CrDr=5 THEN                /*Dr Clg*/ ")
                sbQry.AppendLine("                    v_tmpScrollID:=GetNextRunningNumber(6); ")
                sbQry.AppendLine("                END IF;  ")
                sbQry.AppendLine("            END IF;  ")
                sbQry.AppendLine("                          ")
                ' Each call that passes 0 consumes a new value from counter 10. Rows meant to
                ' share a batch must therefore pass back the number returned by the first call.
                sbQry.AppendLine("            IF v_tmpTDBatchNo=0 THEN  ")
                sbQry.AppendLine("                v_tmpTDBatchNo:=GetNextRunningNumber(10); ")
                sbQry.AppendLine("            END IF; ")
                ' This line is inactive; the Auto value comes from LANVOVEX_GetNextDailyAuto,
                ' called with branch and transaction date.
                sbQry.AppendLine("            /*select @tmpAutoNo=isnull(max(auto),0)+1 from dailytransactions where branchcode=@BranchCode And trndate=@TrnDate  and auto > 0*/  ")
                'Inserting into dailytransactions
                sbQry.AppendLine("            /*Inserting into dailytransactions*/  ")
                ' Auto is allocated per branch and transaction date. The same value keys the
                ' remit, pointer, cash-in-transit and passbook rows inserted later.
                sbQry.AppendLine("            v_tmpAutoNo := LANVOVEX_GetNextDailyAuto(p_BranchCode,p_TrnDate); ")
                ' The column list and the VALUES list are matched by position. Adding a column
                ' means adding it at the same place in both lists and in the T-SQL text. ScrollID
                ' and TDBatchNumber take the resolved working values, not the raw parameters.
                sbQry.AppendLine("            insert into dailytransactions  ")
                sbQry.AppendLine("            (Auto,TrnDate,BranchCode,Acno,DepositNumber,Status,Type,CrDr,Amount,  ")
                sbQry.AppendLine("            WorkingBalance,Particulars,AcType,LedgerNumber,ChequeNumber,ChequeAlpha,  ")
                sbQry.AppendLine("            ChequeDate,PassingIndicator,LoanAdjIndicator,FriTransIndicator,VoucherNumber,  ")
                sbQry.AppendLine("            VoucherTakenFrom,VoucherType,ScrollID,TokenID,TDBatchNumber,CashierAuto, ")
                sbQry.AppendLine("            CashierOption,AdviceFlag,DenominationFlag,SystemGenerated,CorrectionInd, ")
                sbQry.AppendLine("            CorrectionTime,CorrectionOperator,CorrectionAuthoriser,CorrectionNode, ")
                sbQry.AppendLine("            ValueDate,PrintedInPassBook,EntryTime,EntryNode,AuthorisationTime, ")
                sbQry.AppendLine("            AuthorisationNode,Operator,Supervisor,Authorised,ChannelID,ChannelSubID, ")
                sbQry.AppendLine("            PrintAdvice,PrintVoucher,PrintReceipt,PrintImmediate,TransactionCode, ")
                sbQry.AppendLine("            RejectCode,ActualCharge,OffLineInd,FundsTrf,DeleteFlag, ")
                sbQry.AppendLine("            CurrencyCode,CurrencyRate,CurrencyAmount) ")
                sbQry.AppendLine("            Values  ")



                sbQry.AppendLine("            (v_tmpAutoNo,p_TrnDate,p_BranchCode,p_Acno,p_DepositNumber,p_Status,p_Type,p_CrDr,p_Amount,  ")
                sbQry.AppendLine("            p_WorkingBalance,p_Particulars,p_AcType,p_LedgerNumber,p_ChequeNumber,p_ChequeAlpha, ")
                sbQry.AppendLine("            p_ChequeDate,p_PassingIndicator,p_LoanAdjIndicator,p_FriTransIndicator,p_VoucherNumber, ")
                sbQry.AppendLine("            p_VoucherTakenFrom,p_VoucherType,v_tmpScrollID,p_TokenID,v_tmpTDBatchNo,p_CashierAuto, ")
                sbQry.AppendLine("            p_CashierOption,p_AdviceFlag,p_DenominationFlag,p_SystemGenerated,p_CorrectionInd, ")
                sbQry.AppendLine("            p_CorrectionTime,p_CorrectionOperator,p_CorrectionAuthoriser,p_CorrectionNode, ")
                sbQry.AppendLine("            p_ValueDate,p_PrintedInPassBook,p_EntryTime,p_EntryNode,p_AuthorisationTime, ")
                sbQry.AppendLine("            p_AuthorisationNode,p_Operator,p_Supervisor,p_Authorised,p_ChannelID,p_ChannelSubID, ")
                sbQry.AppendLine("            p_PrintAdvice,p_PrintVoucher,p_PrintReceipt,p_PrintImmediate,p_TransactionCode, ")
                sbQry.AppendLine("            p_RejectCode,p_ActualCharge,p_OffLineInd,p_FundsTrf,p_DeleteFlag, ")
                sbQry.AppendLine("            p_CurrencyCode,p_CurrencyRate,p_CurrencyAmount); ")

                sbQry.AppendLine("            /*Daily Insert Over*/  ")
                sbQry.AppendLine("            /*Inserting into trnremitdetails and pointertransactions in case of pointer transactions*/  ")
                ' Only a pass (process type 5) of voucher type 1039 writes the remittance detail
                ' and pointer rows, both keyed by v_tmpAutoNo. In pointertransactions,
                ' p_TransactionCode goes into RemBrCode, p_Operator fills both Operator and
                ' Supervisor, and CreditAmount, SendToGateway and Status are fixed at 0.
                sbQry.AppendLine("            IF p_TrnProcessType=5 and p_VoucherType=1039 THEN     /*Pointer Transactions*/  ")
                sbQry.AppendLine("                insert into trnremitdetails(Auto,TrnDate,BranchCode,Acno,SubTrCode,Favouring,RemmiterName,Commission)  ")
                sbQry.AppendLine("                values (v_tmpAutoNo,p_TrnDate,p_BranchCode,p_Acno,p_SubTrfCode,p_Beneficiary,p_RemmiterName,p_Commission);  ")
                sbQry.AppendLine("                insert into pointertransactions  ")
                sbQry.AppendLine("                (Auto,TrnDate,BranchCode,RemBrCode,Acno,CrDr,Amount,Particulars,  ")
                sbQry.AppendLine("                ScrollID,TDBatchNumber,VoucherType,VoucherTakenFrom,BeneficiaryName, ")
                sbQry.AppendLine("                ReferenceNumber,Operator,Supervisor,CreditAmount,SendToGateway,Status, ")
                sbQry.AppendLine("                CurrencyCode,CurrencyRate,CurrencyAmount,RemitterName,Commission, ")
                sbQry.AppendLine("                RemAdd1,RemAdd2,RemAdd3,RemCellPhoneNo,RemOccupation,RemIdentityNo, ")
                sbQry.AppendLine("                BenfAdd1,BenfAdd2,BenfAdd3,BenfCellPhoneNo,BenfOccupation,BenfIdentityNo) ")
                sbQry.AppendLine("                Values  ")
                sbQry.AppendLine("                (v_tmpAutoNo,p_TrnDate,p_BranchCode,p_TransactionCode,p_Acno,p_CrDr,p_Amount,p_PtrParticulars, ")
                sbQry.AppendLine("                v_tmpScrollID,v_tmpTDBatchNo,p_VoucherType,p_VoucherTakenFrom,p_Beneficiary, ")
                sbQry.AppendLine("                p_PtrRefNo,p_Operator,p_Operator,0,0,0,p_CurrencyCode,p_CurrencyRate,p_CurrencyAmount, ")
                sbQry.AppendLine("                p_RemmiterName,p_Commission,p_PtrRemAdd1,p_PtrRemAdd2,p_PtrRemAdd3,p_RemCellPhoneNo, ")
                sbQry.AppendLine("                p_RemOccupation,p_RemIdentityNo,p_BenfAdd1,p_BenfAdd2,p_BenfAdd3,p_BenfCellPhoneNo, ")
                sbQry.AppendLine("                p_BenfOccupation,p_BenfIdentityNo); ")
                sbQry.AppendLine("            END IF; ")
                sbQry.AppendLine("            /*trnremitdetails and pointer transaction insert over*/ ")

                sbQry.AppendLine("                      ")
                sbQry.AppendLine("            /*Inserting into Cash In Transit In case of Voucher Type vtCashInTransit*/  ")
                ' Same gate on process type 5, here with voucher type 1041. The row starts with
                ' SendToBranch 1 and RefCashierAuto from p_CashierAuto, and the receipt,
                ' daily-reference and cancel columns are NULL.
                sbQry.AppendLine("            IF p_TrnProcessType=5 and p_VoucherType = 1041 THEN /*vtCashInTransit*/  ")
                sbQry.AppendLine("                Insert Into TrnCashInTransit  ")
                sbQry.AppendLine("                (Auto,TrnDate,BranchCode,RemBrCode,Acno,CrDr,Amount,Particulars,ScrollID,TDBatchNumber,  ")
                sbQry.AppendLine("                VoucherType,VoucherTakenFrom,CreditAmount,BeneficiaryName,ReferenceNumber,Operator,Supervisor,SendToBranch,  ")
                sbQry.AppendLine("                RecdByBranch,Status,CurrencyCode,CurrencyRate,CurrencyAmount,RefCashierAuto,RefDailyAutoNo,RefDailyDate,  ")
                sbQry.AppendLine("                CancelRefAuto,CancelRefDate,RemitterName,SendToGateway)  ")
                sbQry.AppendLine("                Values  ")
                sbQry.AppendLine("                (v_tmpAutoNo,p_TrnDate,p_BranchCode,p_TransactionCode,p_Acno,p_CrDr,p_Amount,p_PtrParticulars,v_tmpScrollID,v_tmpTDBatchNo,  ")
                sbQry.AppendLine("                p_VoucherType,p_VoucherTakenFrom,NULL,p_Beneficiary,p_PtrRefNo,p_Operator,p_Operator,1,  ")
                sbQry.AppendLine("                NULL,NULL,p_CurrencyCode,p_CurrencyRate,p_CurrencyAmount,p_CashierAuto,NULL,NULL,  ")
                sbQry.AppendLine("                NULL,NULL,p_RemmiterName,NULL);  ")
                sbQry.AppendLine("            END IF; ")
                sbQry.AppendLine("            /*Cash In Transit Process Over*/ ")

                sbQry.AppendLine("                      ")
                sbQry.AppendLine("            /*party account balance updation*/ ")
                ' v_tmpGLAcno is preset, but the SELECT INTO below overwrites it. The sign of
                ' v_tmpAmountUpdate is fixed only after the account lookup.
                sbQry.AppendLine("            v_tmpGLAcno := 0; ")
                sbQry.AppendLine("            v_tmpAmountUpdate:=p_Amount;     /*Assigning Original Trans Amount*/ ")

                sbQry.AppendLine("                         ")
                ' Joins the account to its type on both code and currency. SELECT INTO raises
                ' NO_DATA_FOUND when nothing matches and TOO_MANY_ROWS for several matches, so an
                ' unknown account number ends in the exception handler rather than being skipped.
                sbQry.AppendLine("            select a.actype,a.basetype,a.currencycode,NVL(a1.glaccountnumber,0)  ")
                sbQry.AppendLine("            into v_tmpAcType,v_tmpBaseType,v_tmpAcCCy,v_tmpGLAcno ")
                sbQry.AppendLine("            from  accounts a,accounttype a1 where a.acno=p_Acno and a.actype=a1.code and a.currencycode=a1.currencycode; ")

                sbQry.AppendLine("                         ")
                ' For branch 9999 the GL link is cleared. This skips every update below that
                ' requires v_tmpGLAcno > 0, and the branchglpl updates are skipped anyway because
                ' they test p_BranchCode <> 9999.
                sbQry.AppendLine("            IF p_BranchCode=9999 THEN   ")
                sbQry.AppendLine("                v_tmpGLAcno:=0;  ")
                sbQry.AppendLine("                /*select NVL(glaccountnumber,0) into v_tmpGLAcno from accounttype a,accounts ab where ab.acno=p_Acno and a.code=ab.actype and a.code=v_tmpAcType and ab.currencycode=a.currencycode ;*/ ")
                sbQry.AppendLine("            END IF;  ")
                ' CrDr above 3 is treated as a debit and 3 or below as a credit. A debit is
                ' negated unless the process is a deletion (6), and a deleted credit is negated,
                ' so a deletion reverses the original effect. Example: Amount 500 with CrDr 4 and
                ' process 5 gives -500; CrDr 1 with process 6 gives -500; CrDr 5 with process 6
                ' stays +500.
                sbQry.AppendLine("            IF p_CrDr > 3 and p_TrnProcessType <> 6 THEN  /*Debits and not deletion*/  ")
                sbQry.AppendLine("                v_tmpAmountUpdate := - v_tmpAmountUpdate; ")
                sbQry.AppendLine("            END IF;  ")
                ' With the test above, at most one negation applies. Process 6 with CrDr 4 or
                ' more, and any other process with CrDr 3 or less, leave the amount positive.
                sbQry.AppendLine("            IF p_TrnProcessType=6 and p_CrDr < 4 THEN /*Deletion And Credit Voucher*/  ")
                sbQry.AppendLine("                v_tmpAmountUpdate := - v_tmpAmountUpdate;  ")
                sbQry.AppendLine("            END IF; ")

                sbQry.AppendLine("                          ")
                ' Only process types 5 and 6 change cleared balances, and type 3 changes pending
                ' clearing below. Any other type updates no balance, though the dailytransactions
                ' row has still been written.
                sbQry.AppendLine("            IF p_TrnProcessType = 5 or p_TrnProcessType = 6 THEN /*5:Pass, 6:Deletion*/  ")
                ' A base type 1 account is itself a GL head, so its own glpl row always moves. Its
                ' branchglpl row also moves unless the branch is 9999.
                sbQry.AppendLine("                IF v_tmpBaseType = 1 THEN /*GLPL*/  ")
                sbQry.AppendLine("                    /*GL Balance Update*/  ")
                sbQry.AppendLine("                    update glpl set clearbalance=NVL(clearbalance,0) + v_tmpAmountUpdate where acno=p_Acno ; ")
                sbQry.AppendLine("                    IF p_BranchCode<>9999 THEN  /*BranchGLPL Balance Updation*/  ")
                sbQry.AppendLine("                        update branchglpl set closingbalance=NVL(closingbalance,0) + v_tmpAmountUpdate where acno=p_Acno and branchcode=p_BranchCode;  ")
                ' Account type 2 is the only case where the GL head also rolls into a second GL.
                ' The test needs v_tmpGLAcno above 0, so a null glaccountnumber, mapped to 0 by
                ' NVL, skips it.
                sbQry.AppendLine("                        IF v_tmpAcType=2 and v_tmpGLAcno>0 THEN    /*PL GL A/c Updation*/  ")
                sbQry.AppendLine("                            update glpl set clearbalance=NVL(clearbalance,0) + v_tmpAmountUpdate where acno=v_tmpGLAcno;  ")
                sbQry.AppendLine("                            update branchglpl set closingbalance=NVL(closingbalance,0) + v_tmpAmountUpdate where acno=v_tmpGLAcno and branchcode=p_BranchCode; ")
                sbQry.AppendLine("                        END IF; ")
                sbQry.AppendLine("                    END IF; ")
                sbQry.AppendLine("                END IF;                                                  ")

                ' Base types 2 to 5, with p_Type below 26 and a voucher type other than 1011, move
                ' accountmaster.clearbalance. They then move the linked GL in glpl and branchglpl
                ' when a GL number exists and the branch is not 9999. An UPDATE that matches no
                ' row changes nothing and raises no error, so a missing accountmaster or
                ' branchglpl row is passed over silently.
                sbQry.AppendLine("                IF (v_tmpBaseType > 1 and v_tmpBaseType <= 5) and p_Type < 26  and  p_VoucherType <> 1011 THEN /*SB/CA/ADV/Loans*/  ")
                sbQry.AppendLine("                    /*AccountMaster balance update*/  ")
                sbQry.AppendLine("                    update accountmaster set clearbalance=NVL(clearbalance,0) + v_tmpAmountUpdate where acno=p_Acno;  ")
                sbQry.AppendLine("                    IF p_BranchCode<>9999 and v_tmpGLAcno>0 THEN  /*GLPL And BranchGLPL balance update*/  ")
                sbQry.AppendLine("                        update glpl set clearbalance=NVL(clearbalance,0) + v_tmpAmountUpdate where acno=v_tmpGLAcno;  ")
                sbQry.AppendLine("                        update branchglpl set closingbalance=NVL(closingbalance,0) + v_tmpAmountUpdate where acno=v_tmpGLAcno and branchcode=p_BranchCode;  ")
                sbQry.AppendLine("                    END IF;  ")
                sbQry.AppendLine("                END IF;  ")
                ' Base type 6 touches only the linked GL, never accountmaster, and only outside
                ' branch 9999.
                sbQry.AppendLine("                IF v_tmpBaseType=6 and p_BranchCode<>9999 and v_tmpGLAcno>0 THEN /*Term Deposit*/  ")
                sbQry.AppendLine("                    update glpl set clearbalance=NVL(clearbalance,0) + v_tmpAmountUpdate where acno=v_tmpGLAcno;   ")
                sbQry.AppendLine("                    update branchglpl set closingbalance=NVL(closingbalance,0) + v_tmpAmountUpdate where acno=v_tmpGLAcno and branchcode=p_BranchCode;   ")
                sbQry.AppendLine("                END IF;   ")

                sbQry.AppendLine("            END IF;     /*Pass Over*/  ")

                sbQry.AppendLine("                         ")
                ' Process type 3 applies the same signed amount in two places: glpl.clearbalance
                ' for base type 1, and accountmaster.pendingclg for base types 2 to 5. Base type 6
                ' and the GL link take no part.
                sbQry.AppendLine("            IF p_TrnProcessType = 3 THEN /*Post Clearing*/  ")
                sbQry.AppendLine("                IF v_tmpBaseType = 1 THEN /*GLPL*/  ")
                sbQry.AppendLine("                    update glpl set clearbalance = NVL(clearbalance,0) + v_tmpAmountUpdate where acno = p_Acno;  ")
                sbQry.AppendLine("                END IF;  ")
                sbQry.AppendLine("                IF v_tmpBaseType > 1 and v_tmpBaseType < 6 THEN /*Other Than GLPL And Deposit*/  ")
                sbQry.AppendLine("                    update accountmaster set pendingclg = NVL(pendingclg,0) + v_tmpAmountUpdate where acno = p_Acno;  ")
                sbQry.AppendLine("                END IF;  ")
                sbQry.AppendLine("            END IF; ")
                sbQry.AppendLine("            /*Accounts Balance Updation Over*/ ")

                sbQry.AppendLine("                          ")
                sbQry.AppendLine("            /*Cheque Number Updation & Entry In CheqPaid Table When Authorised Entry*/  ")
                ' Cheque tracking runs only on a pass of voucher type 1 that is a debit (CrDr
                ' above 3) and carries a cheque number. The account must be neither base type 1
                ' nor base type 6.
                sbQry.AppendLine("            IF p_TrnProcessType=5 and p_ChequeNumber>0 and p_VoucherType=1 and v_tmpBaseType<>1 and v_tmpBaseType<>6 and p_CrDr>3 THEN ")

                ' Marks one position of the paidind string. The book is found by the range
                ' chequenumber to chequenumber+pages-1, and the offset is p_ChequeNumber -
                ' ChequeNumber. Example: a book starting at 100 with 50 pages and cheque 103 gives
                ' offset 3, so characters 1 to 3 are kept, '1' replaces character 4, and the rest
                ' resumes from character 5.
                sbQry.AppendLine("                update chequebook set paidind=SUBSTR(PaidInd, 1, p_ChequeNumber - ChequeNumber) || '1' || SUBSTR(PaidInd, p_ChequeNumber - ChequeNumber + 2) where acno=p_Acno and p_ChequeNumber between chequenumber and chequenumber+pages-1; ")

                ' The chequepaid row is recorded even when no chequebook range matched, because
                ' the update above does not stop on zero rows.
                sbQry.AppendLine("                insert into chequepaid(acno,chequealpha,chequeno,amount,paiddate)values(p_Acno,p_ChequeAlpha,p_ChequeNumber,p_Amount,p_TrnDate);   ")
                sbQry.AppendLine("            END IF;   ")
                sbQry.AppendLine("            /*Cheque Updation Over*/ ")

                sbQry.AppendLine("                       ")
                sbQry.AppendLine("            /*Make Entry Into TrnPassBook When Authorised Entry*/   ")
                ' A passbook row with printed 0 is queued for every pass on an account other than
                ' base type 1 with p_Type below 27. The balance rule above uses 26, so p_Type 26
                ' gets a passbook row without an accountmaster balance change.
                sbQry.AppendLine("            IF p_TrnProcessType=5 and v_tmpBaseType<>1 and p_Type<27 THEN   ")
                sbQry.AppendLine("                insert into trnpassbook(auto,trndate,branchcode,acno,depositnumber,printed)values(v_tmpAutoNo,p_TrnDate,p_BranchCode,p_Acno,p_DepositNumber,0);   ")
                sbQry.AppendLine("            END IF;   ")
                sbQry.AppendLine("            /*Entry Into TrnPassBook Over*/ ")
                ' Outputs are assigned only here, after every step has run. The body issues no
                ' COMMIT itself, so the inserts and updates remain part of the caller's
                ' transaction.
                sbQry.AppendLine("            p_Auto:=v_tmpAutoNo; ")
                sbQry.AppendLine("            p_ScrollID:=v_tmpScrollID;  ")
                sbQry.AppendLine("            p_TDBatchNumber:=v_tmpTDBatchNo;              ")
                sbQry.AppendLine("            p_poutErrMsg:='Success'; ")
                sbQry.AppendLine("            p_poutReturnInd:=0;                       ")

                sbQry.AppendLine("            /*Commit TRANSACTION*/  ")
                sbQry.AppendLine("            Return; ")

                ' Any error, including NO_DATA_FOUND from the account lookup, is re-raised as
                ' ORA-20000 with its message cut to 200 characters. The original code is stored in
                ' v_err_code but not passed out.
                sbQry.AppendLine("    EXCEPTION  ")
                sbQry.AppendLine("      WHEN OTHERS  ")
                sbQry.AppendLine("      THEN  ")
                sbQry.AppendLine("         v_err_code := SQLCODE;  ")
                sbQry.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);  ")
                ' Because the call ends with an exception, the caller gets the error rather than
                ' the values of p_poutErrMsg or p_poutReturnInd.
                sbQry.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);  ")
                sbQry.AppendLine("    END;  ")
                sbQry.AppendLine("END; ")

                ' Replace joins the text into one line before execution. This relies on AppendLine
                ' ending lines with vbCrLf, which is the line ending on Windows.
                Call ExecuteQuery(sbQry.ToString.Replace(vbCrLf, " "), True, 180)

            Else

                ' A plain Create Procedure fails when the name already exists, so any existing
                ' copy is dropped first. Between the drop and the create, the procedure is absent
                ' for other sessions.
                If CheckStoredProcedureExists("vstlProc_DailyTransInsert") Then Call DropStoredProcedure("vstlProc_DailyTransInsert")

                ' The T-SQL text keeps vbCrLf between lines because it uses -- comments. Each of
                ' those ends at its line break, and removing one would comment out the code that
                ' follows on the same line.
                sSQL = " Create Procedure vstlProc_DailyTransInsert " & vbCrLf
                ' Parameter order matches the Oracle list. The outputs are @Auto, @ScrollID,
                ' @TDBatchNumber, @poutErrMsg and @poutReturnInd.
                sSQL = sSQL & " @pCheckSum varchar(30)," & vbCrLf & " @Auto   int Out, " & vbCrLf & " @TrnDate    datetime," & vbCrLf & " @BranchCode int," & vbCrLf & " @Acno   numeric(15,0)," & vbCrLf & " @DepositNumber  smallint," & vbCrLf & " @Status tinyint," & vbCrLf & " @Type   smallint," & vbCrLf & " @CrDr   tinyint," & vbCrLf & " @Amount money," & vbCrLf & " @WorkingBalance money," & vbCrLf & " @Particulars    nvarchar(400)," & vbCrLf & " @AcType smallint," & vbCrLf & " @LedgerNumber   smallint," & vbCrLf & " @ChequeNumber   int," & vbCrLf & " @ChequeAlpha    varchar(5)," & vbCrLf & " @ChequeDate datetime," & vbCrLf & " @PassingIndicator   tinyint," & vbCrLf & " @LoanAdjIndicator   tinyint," & vbCrLf & " @FriTransIndicator  tinyint," & vbCrLf & " @VoucherNumber  int," & vbCrLf & " @VoucherTakenFrom   smallint," & vbCrLf & " @VoucherType    smallint," & vbCrLf & " @ScrollID   int OUTPUT," & vbCrLf & " @TokenID    nvarchar(40)," & vbCrLf
                sSQL = sSQL & " @TDBatchNumber  int OUTPUT," & vbCrLf & " @CashierAuto    int," & vbCrLf & " @CashierOption  tinyint," & vbCrLf & " @AdviceFlag tinyint," & vbCrLf & " @DenominationFlag   tinyint," & vbCrLf & " @SystemGenerated    tinyint," & vbCrLf & " @CorrectionInd  tinyint," & vbCrLf & " @CorrectionTime datetime," & vbCrLf & " @CorrectionOperator int," & vbCrLf & " @CorrectionAuthoriser   int," & vbCrLf & " @CorrectionNode int," & vbCrLf & " @ValueDate  datetime," & vbCrLf & " @PrintedInPassBook  tinyint," & vbCrLf & " @EntryTime  datetime," & vbCrLf & " @EntryNode  smallint," & vbCrLf & " @AuthorisationTime  datetime," & vbCrLf & " @AuthorisationNode  smallint," & vbCrLf & " @Operator   int," & vbCrLf & " @Supervisor int," & vbCrLf & " @Authorised tinyint," & vbCrLf & " @ChannelID  smallint," & vbCrLf & " @ChannelSubID   smallint," & vbCrLf & " @PrintAdvice    tinyint," & vbCrLf & " @PrintVoucher   tinyint," & vbCrLf & " @PrintReceipt   tinyint," & vbCrLf
                ' From @SubTrfCode on, most remittance fields default to NULL, so callers may omit
                ' them. @PtrRefNo has no default and must still be supplied.
                sSQL = sSQL & " @PrintImmediate tinyint," & vbCrLf & " @TransactionCode    int," & vbCrLf & " @RejectCode smallint," & vbCrLf & " @ActualCharge   smallmoney," & vbCrLf & " @OffLineInd tinyint," & vbCrLf & " @FundsTrf   tinyint," & vbCrLf & " @DeleteFlag tinyint," & vbCrLf & " @CurrencyCode   nvarchar(20)," & vbCrLf & " @CurrencyRate   smallmoney," & vbCrLf & " @CurrencyAmount money," & vbCrLf & " @TrnProcessType tinyint," & vbCrLf & " @Commission smallmoney," & vbCrLf & " @SubTrfCode varchar(5)= NULL," & vbCrLf & " @RemmiterName   varchar(100)= NULL," & vbCrLf & " @Beneficiary    varchar(100)= NULL," & vbCrLf & " @PtrParticulars varchar(500)=NULL," & vbCrLf & " @PtrRefNo   numeric(15,0)," & vbCrLf & " @PtrRemAdd1 varchar(35) = NULL," & vbCrLf & " @PtrRemAdd2 varchar(35) = NULL," & vbCrLf & " @PtrRemAdd3 varchar(35) = NULL," & vbCrLf & " @RemCellPhoneNo varchar(15) = NULL," & vbCrLf & " @RemOccupation  varchar(35) = NULL," & vbCrLf & " @RemIdentityNo  varchar(25) = NULL," & vbCrLf & " @BenfAdd1   varchar(35) = NULL," & vbCrLf & " @BenfAdd2   varchar(35) = NULL," & vbCrLf
                sSQL = sSQL & " @BenfAdd3   varchar(35) = NULL," & vbCrLf & " @BenfCellPhoneNo    varchar(15) = NULL, " & vbCrLf & " @BenfOccupation varchar(35) = NULL, " & vbCrLf & " @BenfIdentityNo varchar(25) = NULL, " & vbCrLf & " @poutErrMsg varchar(2000)   OUT," & vbCrLf & " @poutReturnInd  tinyint OUT " & vbCrLf
                ' WITH ENCRYPTION means the definition cannot be read back from the server's
                ' catalog. @TranCount and @Offlinemode are declared here for the transaction and
                ' offline-mode checks below.
                sSQL = sSQL & " With ENCRYPTION " & vbCrLf & " AS " & vbCrLf & " Declare @tmpAutoNo  int " & vbCrLf & " Declare @tmpScrollID    int " & vbCrLf & " Declare @tmpTDBatchNo   int " & vbCrLf & " Declare @tmpParticulars nvarchar(400) " & vbCrLf & "  Declare @TranCount smallint " & vbCrLf & " Declare @Offlinemode smallint " & vbCrLf
                sSQL = sSQL & " Declare " & vbCrLf & " @ErrorMessage    NVARCHAR(4000), " & vbCrLf & " @ErrorNumber     INT, " & vbCrLf & " @ErrorSeverity   INT, " & vbCrLf & " @ErrorState      INT, " & vbCrLf & " @ErrorLine       INT, " & vbCrLf & " @ErrorProcedure  NVARCHAR(200); " & vbCrLf
                ' Key failures set @poutReturnInd to 99 and return 0 before any transaction is
                ' opened, so nothing needs rolling back.
                sSQL = sSQL & " if @pCheckSum is NULL" & vbCrLf & " BEGIN " & vbCrLf & " select @poutReturnInd=99 " & vbCrLf & " select @poutErrMsg='Key Cannot Be NULL' " & vbCrLf & " return  0 " & vbCrLf & " End " & vbCrLf
                sSQL = sSQL & " if @pCheckSum<>'CHECKSUM_KEY_PLACEHOLDER'" & vbCrLf & " BEGIN " & vbCrLf & " select @poutReturnInd=99 " & vbCrLf & " select @poutErrMsg='Invalid Key' " & vbCrLf & " return  0 " & vbCrLf & " End " & vbCrLf
                ' @@trancount is captured before any work is done, to tell whether a caller
                ' already has a transaction open. The procedure begins, commits or rolls back its
                ' own transaction only when that count was 0.
                sSQL = sSQL & "  select @TranCount =@@trancount " & vbCrLf
                ' @Offlinemode is read inside the TRY. With several bankparameters rows the last
                ' one read wins; with none it stays NULL, so the offline-mode branch below is
                ' skipped. The scroll counters are chosen exactly as in the Oracle body, and Exec
                ' @var = proc captures the procedure's return value.
                sSQL = sSQL & " if @TranCount =0 " & vbCrLf & " Begin " & vbCrLf & "     BEGIN TRANSACTION " & vbCrLf & " End " & vbCrLf & " select @tmpScrollID=@ScrollID " & vbCrLf & " select @tmpTDBatchNo=@TDBatchNumber" & vbCrLf & " BEGIN TRY " & vbCrLf & " select @Offlinemode=isnull(OfflineMode,0)  from bankparameters " & vbCrLf & " if @tmpScrollID=0 " & vbCrLf & " BEGIN " & vbCrLf & " if @CrDr=1 --Cr Cash " & vbCrLf & " BEGIN " & vbCrLf & " Exec @tmpScrollID=dbo.GetNextRunningNumber 7 " & vbCrLf & " End " & vbCrLf
                sSQL = sSQL & "         if @CrDr=2      --Cr Clg " & vbCrLf & " BEGIN " & vbCrLf & " Exec @tmpScrollID=dbo.GetNextRunningNumber 5 " & vbCrLf & " End " & vbCrLf & " if @CrDr=3 or @CrDr=6   --Cr And Dr Transfer " & vbCrLf & " BEGIN " & vbCrLf & " Exec @tmpScrollID=dbo.GetNextRunningNumber 4 " & vbCrLf & " End " & vbCrLf & " if @CrDr=4  --Dr Cash " & vbCrLf & " BEGIN " & vbCrLf & " Exec @tmpScrollID=dbo.GetNextRunningNumber 8 " & vbCrLf & " End " & vbCrLf
                sSQL = sSQL & "     if @CrDr=5  --Dr Clg " & vbCrLf & " BEGIN " & vbCrLf & " Exec @tmpScrollID=dbo.GetNextRunningNumber 6 " & vbCrLf & " End " & vbCrLf & " End " & vbCrLf
                ' The Auto value is taken from the return code of LANVOVEX_GetNextDailyAuto, not
                ' from a result set or output parameter.
                sSQL = sSQL & " if @tmpTDBatchNo=0 " & vbCrLf & " BEGIN " & vbCrLf & " Exec @tmpTDBatchNo=dbo.GetNextRunningNumber 10 " & vbCrLf & " End " & vbCrLf & " --select @tmpAutoNo=isnull(max(auto),0)+1 from dailytransactions where branchcode=@BranchCode And trndate=@TrnDate and auto > 0 " & vbCrLf & " Exec @tmpAutoNo=dbo.LANVOVEX_GetNextDailyAuto @BranchCode,@TrnDate " & vbCrLf & " --Inserting into dailytransactions " & vbCrLf
                sSQL = sSQL & " insert into dailytransactions " & vbCrLf & " (Auto,TrnDate,BranchCode,Acno,DepositNumber,Status,Type,CrDr,Amount, " & vbCrLf & " WorkingBalance,Particulars,AcType,LedgerNumber,ChequeNumber,ChequeAlpha, " & vbCrLf & " ChequeDate,PassingIndicator,LoanAdjIndicator,FriTransIndicator,VoucherNumber, " & vbCrLf & " VoucherTakenFrom,VoucherType,ScrollID,TokenID,TDBatchNumber,CashierAuto," _
                    & vbCrLf & " CashierOption,AdviceFlag,DenominationFlag,SystemGenerated,CorrectionInd," _
                    & vbCrLf & " CorrectionTime,CorrectionOperator,CorrectionAuthoriser,CorrectionNode," _
                    & vbCrLf & " ValueDate,PrintedInPassBook,EntryTime,EntryNode,AuthorisationTime," _
                    & vbCrLf & " AuthorisationNode,Operator,Supervisor,Authorised,ChannelID,ChannelSubID," _
                    & vbCrLf & " PrintAdvice,PrintVoucher,PrintReceipt,PrintImmediate,TransactionCode," _
                    & vbCrLf & " RejectCode,ActualCharge,OffLineInd,FundsTrf,DeleteFlag," _
                    & vbCrLf & " CurrencyCode,CurrencyRate,CurrencyAmount)" & vbCrLf & " Values " & vbCrLf
                ' Values are positional against the column list above. They must stay in step with
                ' it and with the Oracle insert.
                sSQL = sSQL & " (@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@DepositNumber,@Status,@Type,@CrDr,@Amount, " & vbCrLf & " @WorkingBalance,@Particulars,@AcType,@LedgerNumber,@ChequeNumber,@ChequeAlpha," & vbCrLf & " @ChequeDate,@PassingIndicator,@LoanAdjIndicator,@FriTransIndicator,@VoucherNumber," & vbCrLf & " @VoucherTakenFrom,@VoucherType,@tmpScrollID,@TokenID,@tmpTDBatchNo,@CashierAuto," & vbCrLf & " @CashierOption,@AdviceFlag,@DenominationFlag,@SystemGenerated,@CorrectionInd," & vbCrLf & " @CorrectionTime,@CorrectionOperator,@CorrectionAuthoriser,@CorrectionNode," & vbCrLf & " @ValueDate,@PrintedInPassBook,@EntryTime,@EntryNode,@AuthorisationTime," & vbCrLf _
                                    & " @AuthorisationNode,@Operator,@Supervisor,@Authorised,@ChannelID,@ChannelSubID," & vbCrLf & " @PrintAdvice,@PrintVoucher,@PrintReceipt,@PrintImmediate,@TransactionCode," & vbCrLf & " @RejectCode,@ActualCharge,@OffLineInd,@FundsTrf,@DeleteFlag," & vbCrLf & " @CurrencyCode,@CurrencyRate,@CurrencyAmount)" & vbCrLf & " --Daily Insert Over " & vbCrLf
                ' Writes the same pointer and remittance rows as the Oracle body. BEGIN and End
                ' are needed because a T-SQL IF otherwise covers only one statement.
                sSQL = sSQL & "--Inserting into trnremitdetails and pointertransactions in case of pointer transactions " & vbCrLf & " if @TrnProcessType=5 and @VoucherType=1039      --Pointer Transactions " & vbCrLf & "     BEGIN " & vbCrLf & " insert into trnremitdetails(Auto,TrnDate,BranchCode,Acno,SubTrCode,Favouring,RemmiterName,Commission) " & vbCrLf & " values (@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@SubTrfCode,@Beneficiary,@RemmiterName,@Commission) " & vbCrLf & " insert into pointertransactions " & vbCrLf & " (Auto,TrnDate,BranchCode,RemBrCode,Acno,CrDr,Amount,Particulars, " & vbCrLf & " ScrollID,TDBatchNumber,VoucherType,VoucherTakenFrom,BeneficiaryName," & vbCrLf & " ReferenceNumber,Operator,Supervisor,CreditAmount,SendToGateway,Status," & vbCrLf & " CurrencyCode,CurrencyRate,CurrencyAmount,RemitterName,Commission," & vbCrLf & " RemAdd1,RemAdd2,RemAdd3,RemCellPhoneNo,RemOccupation,RemIdentityNo," & vbCrLf & " BenfAdd1,BenfAdd2,BenfAdd3,BenfCellPhoneNo,BenfOccupation,BenfIdentityNo)" & vbCrLf & " Values " & vbCrLf & " (@tmpAutoNo,@TrnDate,@BranchCode,@TransactionCode,@Acno,@CrDr,@Amount,@PtrParticulars," & vbCrLf & " @tmpScrollID,@tmpTDBatchNo,@VoucherType,@VoucherTakenFrom,@Beneficiary," & vbCrLf & " @PtrRefNo,@Operator,@Operator,0,0,0,@CurrencyCode,@CurrencyRate,@CurrencyAmount," & vbCrLf & " @RemmiterName,@Commission,@PtrRemAdd1,@PtrRemAdd2,@PtrRemAdd3,@RemCellPhoneNo," & vbCrLf & " @RemOccupation,@RemIdentityNo,@BenfAdd1,@BenfAdd2,@BenfAdd3,@BenfCellPhoneNo," & vbCrLf & " @BenfOccupation,@BenfIdentityNo)" & vbCrLf & " End " & vbCrLf & " --trnremitdetails and pointer transaction insert over " & vbCrLf
                sSQL = sSQL & "--Inserting into Cash In Transit In case of Voucher Type vtCashInTransit " & vbCrLf & " IF @TrnProcessType=5 and @VoucherType = 1041 --vtCashInTransit " & vbCrLf & "     BEGIN " & vbCrLf & " Insert Into TrnCashInTransit " & vbCrLf & " (Auto,TrnDate,BranchCode,RemBrCode,Acno,CrDr,Amount,Particulars,ScrollID,TDBatchNumber, " & vbCrLf & " VoucherType,VoucherTakenFrom,CreditAmount,BeneficiaryName,ReferenceNumber,Operator,Supervisor,SendToBranch, " & vbCrLf & " RecdByBranch,Status,CurrencyCode,CurrencyRate,CurrencyAmount,RefCashierAuto,RefDailyAutoNo,RefDailyDate, " & vbCrLf & " CancelRefAuto,CancelRefDate,RemitterName,SendToGateway) " & vbCrLf & " Values " & vbCrLf & " (@tmpAutoNo,@TrnDate,@BranchCode,@TransactionCode,@Acno,@CrDr,@Amount,@PtrParticulars,@tmpScrollID,@tmpTDBatchNo, " & vbCrLf & " @VoucherType,@VoucherTakenFrom,NULL,@Beneficiary,@PtrRefNo,@Operator,@Operator,1, " & vbCrLf & " NULL,NULL,@CurrencyCode,@CurrencyRate,@CurrencyAmount,@CashierAuto,NULL,NULL, " & vbCrLf & " NULL,NULL,@RemmiterName,NULL) " & vbCrLf & " END " & vbCrLf & " --Cash In Transit Process Over " & vbCrLf
                ' @tmpGLAcno is set to 0 first because a SELECT that matches no row leaves
                ' variables unchanged. For an unknown account number, @tmpGLAcno stays 0 and the
                ' other variables stay NULL, so no base type test below is true and no balance
                ' changes. In Oracle, the same lookup raises an error instead.
                sSQL = sSQL & " --party account balance updation " & vbCrLf & " Declare @tmpAcType  smallint " & vbCrLf & " Declare @tmpBaseType    smallint " & vbCrLf & " Declare @tmpAcCCy   varchar(10) " & vbCrLf & " Declare @tmpGLAcno  numeric(15,0) " & vbCrLf & " Declare @tmpAmountUpdate    money " & vbCrLf & " select @tmpGLAcno=0 " & vbCrLf
                sSQL = sSQL _
                    & " select @tmpAmountUpdate=@Amount     --Assigning Original Trans Amount " & vbCrLf & " select @tmpAcType=a.actype,@tmpBaseType=a.basetype,@tmpAcCCy=a.currencycode,@tmpGLAcno=isnull(a1.glaccountnumber,0) from " & vbCrLf & " accounts a,accounttype a1 where a.acno=@Acno and a.actype=a1.code and a.currencycode=a1.currencycode " & vbCrLf
                ' Applies the same branch 9999 rule and the same sign rule as the Oracle body. The
                ' money type keeps four decimal places, whereas the Oracle working variable rounds
                ' to two.
                sSQL = sSQL & " if @BranchCode=9999 " & vbCrLf & " BEGIN " & vbCrLf & " select @tmpGLAcno=0 " & vbCrLf & " --select @tmpGLAcno=isnull(glaccountnumber,0) from accounttype a,accounts ab where ab.acno=@Acno and a.code=ab.actype and a.code=@tmpAcType and ab.currencycode=a.currencycode " & vbCrLf & " End " & vbCrLf & " if @CrDr > 3 and @TrnProcessType <> 6 -- Debits and not deletion " & vbCrLf _
                                    & " BEGIN " & vbCrLf & " select @tmpAmountUpdate = -@tmpAmountUpdate " & vbCrLf & " End " & vbCrLf & " if @TrnProcessType=6 and @CrDr < 4  --Deletion And Credit Voucher " & vbCrLf _
                                    & " BEGIN " & vbCrLf & " select @tmpAmountUpdate = -@tmpAmountUpdate " & vbCrLf & " End " & vbCrLf & " if @TrnProcessType = 5 or @TrnProcessType = 6       --5:Pass, 6:Deletion " & vbCrLf _
                                    & " BEGIN " & vbCrLf & " if @tmpBaseType = 1     --GLPL " & vbCrLf & " BEGIN " & vbCrLf & " ---GL Balance Update " & vbCrLf & " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & " if @BranchCode<>9999    --BranchGLPL Balance Updation " & vbCrLf & " BEGIN " & vbCrLf & " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@Acno and branchcode=@BranchCode " & vbCrLf _
                                    & " if @tmpAcType=2 and @tmpGLAcno>0    --PL GL A/c Updation " & vbCrLf
                ' When OfflineMode is 2, base types 2 to 5 with @type below 26 also add the signed
                ' amount to accountmaster.FreezingAmount. This check has no voucher type 1011
                ' exclusion and no counterpart in the Oracle body. The clearbalance update that
                ' follows matches the Oracle one.
                sSQL = sSQL _
                    & "                         BEGIN " & vbCrLf & " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno " & vbCrLf & " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno and branchcode=@BranchCode " & vbCrLf & " End " & vbCrLf & " End " & vbCrLf & " End " & vbCrLf & "----By Devon When offline mode = 2 " & vbCrLf & "if @Offlinemode=2 and (@tmpBaseType > 1 and @tmpBaseType <=5) and @type <26      --SB/CA/ADV/Loans " & vbCrLf & " Begin   --AccountMaster balance update " & vbCrLf & vbTab & "update accountmaster set FreezingAmount=isnull(FreezingAmount,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & " End " & vbCrLf & " if (@tmpBaseType > 1 and @tmpBaseType <=5) and @type <26 and  @VoucherType  <> 1011      --voucher type add by marlo on 01072011 as bug found at ABC SB/CA/ADV/Loans " & vbCrLf & " Begin   --AccountMaster balance update " & vbCrLf & " update accountmaster set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@Acno " & vbCrLf & " if @BranchCode<>9999 and @tmpGLAcno>0       --GLPL And BranchGLPL balance update " & vbCrLf & " BEGIN " & vbCrLf & " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno " & vbCrLf & " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno and branchcode=@BranchCode " & vbCrLf & " End " & vbCrLf & " End " & vbCrLf
                ' The term-deposit GL step and the post-clearing step here have the same effect as
                ' in the Oracle body.
                sSQL = sSQL & "     if @tmpBaseType=6 and @BranchCode<>9999 and @tmpGLAcno>0    --Term Deposit " & vbCrLf & " BEGIN  " & vbCrLf & " update glpl set clearbalance=isnull(clearbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno  " & vbCrLf & " update branchglpl set closingbalance=isnull(closingbalance,0) + @tmpAmountUpdate where acno=@tmpGLAcno and branchcode=@BranchCode  " & vbCrLf & " End  " & vbCrLf & " End     --Pass Over " & vbCrLf & " if @TrnProcessType = 3  --Post Clearing " & vbCrLf & " BEGIN " & vbCrLf & " if @tmpBaseType = 1         --GLPL " & vbCrLf & " BEGIN " & vbCrLf & " update glpl set clearbalance = isnull(clearbalance,0) + @tmpAmountUpdate where acno = @Acno " & vbCrLf & " End " & vbCrLf & " if @tmpBaseType > 1 and @tmpBaseType < 6     --Other Than GLPL And Deposit " & vbCrLf & " BEGIN " & vbCrLf & " update accountmaster set pendingclg = isnull(pendingclg,0) + @tmpAmountUpdate where acno = @Acno " & vbCrLf & " End " & vbCrLf & " End " & vbCrLf & " --Accounts Balance Updation Over " & vbCrLf & " --Cheque Number Updation & Entry In CheqPaid Table When Authorised Entry " & vbCrLf
                ' STUFF replaces one character at position offset+1, matching the Oracle SUBSTR
                ' splice: for a book starting at 100 and cheque 103, position 4 becomes '1'. The
                ' commit runs only when this procedure opened the transaction and XACT_STATE() is
                ' 1. The outputs are then set and 1 is returned, while @poutReturnInd keeps
                ' whatever value was passed in.
                sSQL = sSQL & " BEGIN " & vbCrLf & " if @TrnProcessType=5 and @ChequeNumber>0 and @VoucherType=1 and @tmpBaseType<>1 and @tmpBaseType<>6 and @CrDr>3  " & vbCrLf & " BEGIN  " & vbCrLf & " update chequebook set paidind=stuff(paidind,@ChequeNumber-chequenumber+1,1,'1') where acno=@Acno and @ChequeNumber between chequenumber and chequenumber+pages-1  " & vbCrLf & " insert into chequepaid(acno,chequealpha,chequeno,amount,paiddate)values(@Acno,@ChequeAlpha,@ChequeNumber,@Amount,@TrnDate)  " & vbCrLf & " End  " & vbCrLf & " End  " & vbCrLf & " --Cheque Updation Over  " & vbCrLf & " --Make Entry Into TrnPassBook When Authorised Entry  " & vbCrLf & " BEGIN  " & vbCrLf & " if @TrnProcessType=5 and @tmpBaseType<>1 and @Type<27  " & vbCrLf & " BEGIN  " & vbCrLf & " insert into trnpassbook(auto,trndate,branchcode,acno,depositnumber,printed)values(@tmpAutoNo,@TrnDate,@BranchCode,@Acno,@DepositNumber,0)  " & vbCrLf & " End  " & vbCrLf & " End  " & vbCrLf & " --Entry Into TrnPassBook Over  " & vbCrLf & " if @TranCount=0 and  XACT_STATE() = 1 " & vbCrLf & " Begin " & vbCrLf & " Commit TRANSACTION " & vbCrLf & " End " & vbCrLf _
                                    & " select @Auto=@tmpAutoNo " & vbCrLf & " select @ScrollID=@tmpScrollID " & vbCrLf & " select @TDBatchNumber=@tmpTDBatchNo " & vbCrLf & " select @poutErrMsg='Success' " & vbCrLf & " Return 1 " & vbCrLf & " END TRY  " & vbCrLf
                sSQL = sSQL & " BEGIN CATCH " & vbCrLf
                ' The error details are captured at the top of CATCH, while the ERROR_* functions
                ' still describe the failure that was caught.
                sSQL = sSQL & " SELECT " & vbCrLf & " @ErrorMessage=ERROR_MESSAGE(), " & vbCrLf & " @ErrorNumber = ERROR_NUMBER(), " & vbCrLf & " @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & " @ErrorState = ERROR_STATE(), " & vbCrLf & " @ErrorLine = ERROR_LINE(), " & vbCrLf & " @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-'); " & vbCrLf & " select @poutErrMsg=ERROR_MESSAGE() " & vbCrLf & " select @Auto=0 " & vbCrLf
                ' The rollback runs only when this procedure owns the transaction and it is still
                ' open (XACT_STATE() <> 0). The error is then raised again with its
                ' original severity, so the caller still sees the failure. @Auto is set to 0 and
                ' @poutErrMsg to the error text first.
                sSQL = sSQL & " if @TranCount=0 and XACT_STATE() <> 0 " & vbCrLf & " begin " & vbCrLf & " ROLLBACK TRANSACTION " & vbCrLf & " End " & vbCrLf
                ' The captured message serves as the RAISERROR text, with the original number,
                ' severity, state, procedure and line supplied as arguments. The caller therefore
                ' sees the error with its original severity.
                sSQL = sSQL & " RAISERROR( " & vbCrLf & " @ErrorMessage, " & vbCrLf & " @ErrorSeverity,1,@ErrorNumber,@ErrorSeverity,@ErrorState,@ErrorProcedure, @ErrorLine); " & vbCrLf & " END CATCH "

                ' Unlike the Oracle text, this one is executed with its line breaks intact.
                Call ExecuteQuery(sSQL, True, 180)

            End If

            ' Reached for either database once ExecuteQuery returns; poutErrMsg is left untouched
            ' on this path.
            Return True

        Catch ex As Exception
            ' Errors from the lock check, the drop or the create are wrapped by
            ' basGen.LANVOVEXError together with the method and class names, then thrown, so a
            ' failure never comes back as False.
            Throw basGen.LANVOVEXError(ex, "CreateDailyTransStoredProc", "DataCommon", True)
        End Try
    End Function
#End Region

End Class
