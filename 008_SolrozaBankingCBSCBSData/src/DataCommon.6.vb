' Installs the server-side routines that number and record cashier transactions. There is a T-SQL
' (SQL Server) form and an Oracle form, chosen by DBType. The insert procedure writes one
' cashiertransactions row and applies signed note and coin counts to the cashier row for that
' cashier and currency. Two numbering routines return the next Auto for cashiertransactions and
' for dailytransactions per branch and date. Each method first reads systemlock from
' bankparameters and refuses unless it is nonzero, then sends a single DDL statement through
' ExecuteQuery.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class DataCommon

    ''' <summary>
    ''' Builds and installs lanvovexProc_CashierTransInsert, which inserts a cashier transaction and
    ''' moves its denomination counts into the matching cashier row. Returns True once the DDL has
    ''' run, or False with poutErrMsg set when the bank is not in day-end mode.
    ''' </summary>
    Function CreateCashierTransStoredProc(ByRef poutErrMsg As String) As Boolean
        Dim strSQL As String
        Dim intDayEndClosed As Integer
        Dim dt As DataTable
        Dim strBuilder As New Text.StringBuilder
        Try
            ' GetIsNullForSQL supplies the dialect's null-replacement function name, so a NULL
            ' systemlock reads as 0, the same as an unlocked bank.
            strSQL = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            dt = OpenDataTable(strSQL, "", True)
            ' With no bankparameters row, intDayEndClosed keeps its default 0 and the method
            ' refuses below. Only the first row is read, and the value is converted implicitly to
            ' Integer, so a non-numeric value throws and is wrapped by the Catch.
            If dt.Rows.Count > 0 Then intDayEndClosed = dt.Rows(0).Item(0)
            dt = Nothing
            ' Refusal is reported through poutErrMsg and a False return, not an exception. Any
            ' other failure is thrown wrapped by LANVOVEXError.
            If intDayEndClosed = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            ' Oracle branch: CREATE OR REPLACE overwrites any existing procedure, so no drop is
            ' needed first. The body is gathered with AppendLine and flattened before execution.
            If DBType = DataBaseTypeEnum.Oracle Then
                strBuilder.AppendLine(" CREATE OR REPLACE Procedure LanvovexProc_CashierTransInsert  ")
                strBuilder.AppendLine("( ")
                ' p_pCheckSum must equal the literal compared a few lines below; otherwise the
                ' procedure returns without touching any table.
                strBuilder.AppendLine(" p_pCheckSum         VARCHAR, ")
                strBuilder.AppendLine(" p_Auto       OUT    NUMBER, ")
                strBuilder.AppendLine(" p_TrnDate           DATE,   ")
                strBuilder.AppendLine(" p_BranchCode        NUMBER,   ")
                strBuilder.AppendLine(" p_Acno              NUMBER,   ")
                strBuilder.AppendLine(" p_DepositNumber     NUMBER,   ")
                strBuilder.AppendLine(" p_CashierNumber     NUMBER,  ")
                strBuilder.AppendLine(" p_CashierID         NUMBER,   ")
                strBuilder.AppendLine(" p_TokenID           VARCHAR2,   ")
                strBuilder.AppendLine(" p_Amount            NUMERIC,   ")
                ' Denomination counts are IN OUT, so after the call the caller reads back the
                ' values as signed by v_iX below rather than the counts it passed.
                strBuilder.AppendLine(" p_C10000    IN OUT    NUMBER,   ")
                strBuilder.AppendLine(" p_C5000     IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C2000     IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C1000     IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C500      IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C200      IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C100      IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C50       IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C25       IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C20       IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C10       IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C5        IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C2        IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_C1        IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_Coins     IN OUT    NUMERIC,  ")
                strBuilder.AppendLine(" p_C99       IN OUT    NUMBER,  ")
                strBuilder.AppendLine(" p_OptionId          NUMBER,  ")
                strBuilder.AppendLine(" p_Status            NUMBER,  ")
                strBuilder.AppendLine(" p_Authorised        NUMBER,  ")
                strBuilder.AppendLine(" p_EntryNode         NUMBER,  ")
                strBuilder.AppendLine(" p_ToCashierNo       NUMBER,  ")
                strBuilder.AppendLine(" p_CurrencyCode      NVARCHAR2,  ")
                strBuilder.AppendLine(" p_CurrencyRate      NUMERIC,  ")
                strBuilder.AppendLine(" p_CurrencyAmount    NUMERIC,  ")
                strBuilder.AppendLine(" p_CrDr              NUMBER,  ")
                strBuilder.AppendLine(" p_IsReversed        NUMBER,  ")
                strBuilder.AppendLine(" p_C250      IN OUT      NUMBER, ")
                strBuilder.AppendLine(" p_Coin1     IN OUT      NUMBER, ")
                strBuilder.AppendLine(" p_Coin2     IN OUT      NUMBER, ")
                strBuilder.AppendLine(" p_Coin5     IN OUT      NUMBER, ")
                strBuilder.AppendLine(" p_Coin10    IN OUT      NUMBER, ")
                strBuilder.AppendLine(" p_poutErrMsg   OUT      VARCHAR   ")
                strBuilder.AppendLine(")  ")
                strBuilder.AppendLine("IS ")
                strBuilder.AppendLine("    v_strsql            VARCHAR (8000); ")
                strBuilder.AppendLine("    v_err_code          NUMBER; ")
                strBuilder.AppendLine("    v_err_msg           VARCHAR2 (200); ")
                strBuilder.AppendLine("    v_tmpAutoNo         NUMBER;   ")
                strBuilder.AppendLine("    v_iX                NUMBER := 0;   ")
                strBuilder.AppendLine("    v_Credit            NUMBER := 0;   ")
                strBuilder.AppendLine("    v_Receipt           NUMBER := 0;   ")
                strBuilder.AppendLine("    v_Payment           NUMBER := 0;   ")
                strBuilder.AppendLine("    v_Debit             NUMBER := 0;  ")
                strBuilder.AppendLine("    v_TranCount         NUMBER;  ")
                strBuilder.AppendLine("    v_ErrorMessage      NVARCHAR2(2000); ")
                strBuilder.AppendLine("    v_ErrorNumber       NUMBER;  ")
                strBuilder.AppendLine("    v_ErrorSeverity     NUMBER;  ")
                strBuilder.AppendLine("    v_ErrorState        NUMBER; ")
                strBuilder.AppendLine("    v_ErrorLine         NUMBER;  ")
                strBuilder.AppendLine("    v_ErrorProcedure    NVARCHAR2(2000); ")
                strBuilder.AppendLine("    v_procstage         NUMBER; ")
                strBuilder.AppendLine(" BEGIN ")
                strBuilder.AppendLine("    BEGIN ")
                ' Outputs are reset first, so an early return for a missing or wrong key leaves
                ' p_Auto at 0 and p_poutErrMsg holding only the refusal text.
                strBuilder.AppendLine("        p_Auto:=0; ")
                strBuilder.AppendLine("        p_poutErrMsg :=''; ")
                strBuilder.AppendLine("        IF p_pCheckSum IS NULL THEN ")
                strBuilder.AppendLine("            p_poutErrMsg :='Key Cannot Be NULL';   ")
                strBuilder.AppendLine("            RETURN;   ")
                strBuilder.AppendLine("        END IF; ")
                strBuilder.AppendLine("         ")
                ' A key other than this exact literal is refused with 'Invalid Key'. No row is
                ' written and no exception is raised, so callers have to inspect p_poutErrMsg
                ' rather than wait for an error.
                strBuilder.AppendLine("        IF p_pCheckSum<>'CHECKSUM_KEY_PLACEHOLDER' THEN   ")
                strBuilder.AppendLine("             p_poutErrMsg :='Invalid Key';   ")
                strBuilder.AppendLine("            RETURN  ;  ")
                strBuilder.AppendLine("        END IF; ")
                strBuilder.AppendLine("         ")
                ' The number comes from LANVOVEX_GetNextCashierAuto, so that function must exist
                ' before this procedure is used. Unlike the SQL Server body, it does not skip rows
                ' with Auto of 0 or less.
                strBuilder.AppendLine("        select  LANVOVEX_GetNextCashierAuto (p_BranchCode,p_TrnDate) into v_tmpAutoNo from dual; ")
                ' Only block comments appear in this body because every line break is replaced
                ' with a space before execution. A -- comment would swallow everything after it on
                ' the single resulting line.
                strBuilder.AppendLine("        /*Set Transaction or lock Transactions*/ ")
                strBuilder.AppendLine("         ")
                strBuilder.AppendLine("        insert into cashiertransactions(Auto,TrnDate,BranchCode,Acno,DepositNumber,  ")
                strBuilder.AppendLine("         CashierNumber,CashierID,TokenID,Amount,C10000,C5000,C2000,C1000,C500,C200,C100,  ")
                strBuilder.AppendLine("         C50,C25,C20,C10,C5,C2,C1,Coins,C99,OptionId,Status,Authorised,EntryNode,ToCashierNo,  ")
                strBuilder.AppendLine("         CurrencyCode,CurrencyRate,CurrencyAmount,IsReversed,C250,Coin1,Coin2,Coin5,Coin10) ")
                ' The row stores the counts exactly as passed, before the sign is applied. The
                ' cashier table receives signed deltas instead.
                strBuilder.AppendLine("         values(v_tmpAutoNo,p_TrnDate,p_BranchCode,p_Acno, ")
                strBuilder.AppendLine("         p_DepositNumber,p_CashierNumber,p_CashierID,p_TokenID, ")
                strBuilder.AppendLine("         p_Amount,p_C10000,p_C5000,p_C2000,p_C1000, ")
                strBuilder.AppendLine("         p_C500,p_C200,p_C100,p_C50,p_C25,p_C20, ")
                strBuilder.AppendLine("         p_C10,p_C5,p_C2,p_C1,p_Coins,p_C99,p_OptionId,p_Status, ")
                strBuilder.AppendLine("         p_Authorised,p_EntryNode,p_ToCashierNo,p_CurrencyCode, ")
                strBuilder.AppendLine("         p_CurrencyRate,p_CurrencyAmount,p_IsReversed,p_C250,p_Coin1,p_Coin2,p_Coin5,p_Coin10); ")
                strBuilder.AppendLine("      ")
                ' p_Auto is set only after the insert succeeds. If the insert raises, the handler
                ' re-raises and p_Auto keeps the 0 from the reset.
                strBuilder.AppendLine("        p_Auto := v_tmpAutoNo; ")
                strBuilder.AppendLine("         ")
                ' A CrDr of 1, or an OptionId of 5, 6 or 14, takes the receipt path, so the drawer
                ' grows by p_Amount. The first test wins, so CrDr 1 with OptionId 8 is still a
                ' receipt.
                strBuilder.AppendLine("        IF p_CrDr = 1 Or ((p_OptionId = 1 Or p_OptionId = 9) And p_OptionId = 0) Or p_OptionId = 5 Or p_OptionId = 6 Or p_OptionId = 14 THEN ")
                strBuilder.AppendLine("            v_iX := 1;  ")
                strBuilder.AppendLine("            v_Credit := p_Amount;  ")
                strBuilder.AppendLine("            v_Debit := 0;  ")
                strBuilder.AppendLine("            v_Receipt := 1;  ")
                strBuilder.AppendLine("            v_Payment := 0; ")
                ' A CrDr of 4, or an OptionId of 8 or 15, takes the payment path. Any other
                ' combination matches neither branch, so v_iX stays 0 and every delta becomes 0.
                ' The row is still inserted and the cashier update still runs, but it only turns
                ' NULL columns into 0.
                strBuilder.AppendLine("        ELSIF p_CrDr = 4 Or ((p_OptionId = 2 Or p_OptionId = 10) And p_OptionId = 0) Or p_OptionId = 8 Or p_OptionId = 15 then ")
                strBuilder.AppendLine("            v_iX := -1;  ")
                strBuilder.AppendLine("            v_Credit := 0;  ")
                strBuilder.AppendLine("            v_Debit := p_Amount;  ")
                strBuilder.AppendLine("            v_Receipt := 0;  ")
                strBuilder.AppendLine("            v_Payment := 1;             ")
                strBuilder.AppendLine("        END IF; ")
                strBuilder.AppendLine("         ")
                ' Worked example: a payment with p_C500 = 3 gives v_iX = -1, so p_C500 becomes -3.
                ' The cashier's C500 then drops by 3, and the caller reads -3 back.
                strBuilder.AppendLine("        p_C10000:=p_C10000*v_iX;  ")
                strBuilder.AppendLine("        p_C5000:=p_C5000*v_iX;  ")
                strBuilder.AppendLine("        p_C2000:=p_C2000*v_iX;  ")
                strBuilder.AppendLine("        p_C1000:=p_C1000*v_iX;  ")
                strBuilder.AppendLine("        p_C500:=p_C500*v_iX;  ")
                strBuilder.AppendLine("        p_C200:=p_C200*v_iX;  ")
                strBuilder.AppendLine("        p_C100:=p_C100*v_iX;  ")
                strBuilder.AppendLine("        p_C50:=p_C50*v_iX;  ")
                strBuilder.AppendLine("        p_C25:=p_C25*v_iX;  ")
                strBuilder.AppendLine("        p_C20:=p_C20*v_iX;  ")
                strBuilder.AppendLine("        p_C10:=p_C10*v_iX;  ")
                strBuilder.AppendLine("        p_C5:=p_C5*v_iX;  ")
                strBuilder.AppendLine("        p_C2:=p_C2*v_iX;  ")
                strBuilder.AppendLine("        p_C1:=p_C1*v_iX;  ")
                strBuilder.AppendLine("        p_Coins:=p_Coins*v_iX; ")
                strBuilder.AppendLine("        p_C250:=p_C250*v_iX; ")
                strBuilder.AppendLine("        p_Coin1:=p_Coin1*v_iX; ")
                strBuilder.AppendLine("        p_Coin2:=p_Coin2*v_iX; ")
                strBuilder.AppendLine("        p_Coin5:=p_Coin5*v_iX; ")
                strBuilder.AppendLine("        p_Coin10:=p_Coin10*v_iX; ")
                strBuilder.AppendLine("      ")
                strBuilder.AppendLine("        v_procstage := 5; ")
                strBuilder.AppendLine("         ")
                ' nvl turns a NULL stored count into 0 before adding; otherwise NULL plus a delta
                ' would stay NULL. ClosingBalance moves by v_Credit - v_Debit: a receipt of 1500
                ' adds 1500 and a payment of 1500 subtracts it.
                strBuilder.AppendLine("        update cashier set C10000=nvl(C10000,0)+p_C10000,  ")
                strBuilder.AppendLine("         C5000=nvl(C5000,0)+p_C5000,C2000=nvl(C2000,0)+p_C2000,  ")
                strBuilder.AppendLine("         C1000=nvl(C1000,0)+p_C1000,C500=nvl(C500,0)+p_C500,  ")
                strBuilder.AppendLine("         C200=nvl(C200,0)+p_C200,C100=nvl(C100,0)+p_C100,  ")
                strBuilder.AppendLine("         C50=nvl(C50,0)+p_C50,C25=nvl(C25,0)+p_C25,  ")
                strBuilder.AppendLine("         C20=nvl(C20,0)+p_C20,C10=nvl(C10,0)+p_C10,  ")
                strBuilder.AppendLine("         C5=nvl(C5,0)+p_C5,C2=nvl(C2,0)+p_C2,  ")
                strBuilder.AppendLine("         C1=nvl(C1,0)+p_C1,Coins=nvl(Coins,0)+p_Coins,  ")
                strBuilder.AppendLine("         C250=nvl(C250,0)+p_C250,Coin1=nvl(Coin1,0)+p_Coin1, ")
                strBuilder.AppendLine("         Coin2=nvl(Coin2,0)+p_Coin2,Coin5=nvl(Coin5,0)+p_Coin5, ")
                strBuilder.AppendLine("         Coin10=nvl(Coin10,0)+p_Coin10, ")
                strBuilder.AppendLine("         Credit=nvl(Credit,0)+v_Credit,Debit=nvl(Debit,0)+v_Debit,  ")
                strBuilder.AppendLine("         Receipt=nvl(Receipt,0)+v_Receipt,Payment=nvl(Payment,0)+v_Payment,  ")
                strBuilder.AppendLine("         ClosingBalance=nvl(ClosingBalance,0)+v_Credit-v_Debit  ")
                ' Rows are matched by cashier code and currency. If none match, nothing is updated
                ' and the procedure still reports 'Success', leaving only the transaction row.
                strBuilder.AppendLine("         where code=p_CashierNumber and currencycode=p_CurrencyCode;       ")
                strBuilder.AppendLine("          ")
                strBuilder.AppendLine("        p_poutErrMsg :='Success'; ")
                strBuilder.AppendLine("        /*Commit TRANSACTION*/  ")
                ' No COMMIT is issued here, so the insert and update become permanent only when
                ' the calling session commits.
                strBuilder.AppendLine("        Return ; ")
                ' Any error is re-raised as application error -20000 with the first 200 characters
                ' of SQLERRM, so the client gets an exception rather than a message in
                ' p_poutErrMsg.
                strBuilder.AppendLine("    EXCEPTION  ")
                strBuilder.AppendLine("      WHEN OTHERS  ")
                strBuilder.AppendLine("      THEN  ")
                strBuilder.AppendLine("         v_err_code := SQLCODE;  ")
                strBuilder.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);  ")
                strBuilder.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);  ")
                strBuilder.AppendLine("    END;  ")
                strBuilder.AppendLine("END; ")
                ' Line breaks are replaced with spaces, so the whole CREATE statement reaches the
                ' server as one line.
                ExecuteQuery(strBuilder.ToString.Replace(vbNewLine, " "), True, 180)
            Else
                ' CREATE PROCEDURE fails when the name already exists, so any existing procedure
                ' is dropped first. From the drop until the create finishes, no procedure of this
                ' name exists.
                If CheckStoredProcedureExists("lanvovexProc_CashierTransInsert") = True Then DropStoredProcedure("lanvovexProc_CashierTransInsert")
                strSQL = "Create Procedure lanvovexProc_CashierTransInsert " & vbNewLine
                strSQL &= " @pCheckSum varchar(30),  " & vbNewLine
                strSQL &= " @Auto   int     OUT,  " & vbNewLine
                strSQL &= " @TrnDate    datetime,  " & vbNewLine
                strSQL &= " @BranchCode int,  " & vbNewLine
                strSQL &= " @Acno   numeric(15,0),  " & vbNewLine
                strSQL &= " @DepositNumber  smallint,  " & vbNewLine
                strSQL &= " @CashierNumber  int, " & vbNewLine
                strSQL &= " @CashierID      int,  " & vbNewLine
                strSQL &= " @TokenID        nvarchar(40),  " & vbNewLine
                strSQL &= " @Amount         money,  " & vbNewLine
                strSQL &= " @C10000         int,  " & vbNewLine
                strSQL &= " @C5000          int, " & vbNewLine
                strSQL &= " @C2000          int, " & vbNewLine
                strSQL &= " @C1000          int, " & vbNewLine
                strSQL &= " @C500           int, " & vbNewLine
                strSQL &= " @C200           int, " & vbNewLine
                strSQL &= " @C100           int, " & vbNewLine
                strSQL &= " @C50            int, " & vbNewLine
                strSQL &= " @C25            int, " & vbNewLine
                strSQL &= " @C20            int, " & vbNewLine
                strSQL &= " @C10            int, " & vbNewLine
                strSQL &= " @C5             int, " & vbNewLine
                strSQL &= " @C2             int, " & vbNewLine
                strSQL &= " @C1             int, " & vbNewLine
                strSQL &= " @Coins          money, " & vbNewLine
                strSQL &= " @C99            int, " & vbNewLine
                strSQL &= " @OptionId       smallint, " & vbNewLine
                strSQL &= " @Status         tinyint, " & vbNewLine
                strSQL &= " @Authorised     tinyint, " & vbNewLine
                strSQL &= " @EntryNode      smallint, " & vbNewLine
                strSQL &= " @ToCashierNo    int, " & vbNewLine
                strSQL &= " @CurrencyCode   nvarchar(20), " & vbNewLine
                strSQL &= " @CurrencyRate   smallmoney, " & vbNewLine
                strSQL &= " @CurrencyAmount money, " & vbNewLine
                strSQL &= " @CrDr           tinyint, " & vbNewLine
                ' Parameters from @IsReversed onward default to 0. Callers that omit them store 0
                ' in those columns and add nothing to the matching cashier columns.
                strSQL &= " @IsReversed     tinyint = 0, " & vbNewLine
                strSQL &= " @C250           Int = 0, " & vbNewLine
                strSQL &= " @Coin1          Int = 0, " & vbNewLine
                strSQL &= " @Coin2          Int = 0, " & vbNewLine
                strSQL &= " @Coin5          Int = 0, " & vbNewLine
                strSQL &= " @Coin10         Int = 0, " & vbNewLine
                strSQL &= " @poutErrMsg     varchar(2000)   OUT " & vbNewLine
                ' WITH ENCRYPTION stops the procedure text from being read back through
                ' sp_helptext or the catalog views.
                strSQL &= " WITH ENCRYPTION  " & vbNewLine
                strSQL &= " AS  " & vbNewLine
                strSQL &= " Declare @tmpAutoNo int  " & vbNewLine
                ' numeric(1,0) is enough for the sign multiplier, which is only ever 1, -1 or 0.
                strSQL &= " Declare @iX numeric(1,0)  " & vbNewLine
                strSQL &= " Declare @Credit money  " & vbNewLine
                strSQL &= " Declare @Receipt    money  " & vbNewLine
                strSQL &= " Declare @Payment    money  " & vbNewLine
                strSQL &= " Declare @Debit      money " & vbNewLine
                strSQL &= " Declare @TranCount int " & vbNewLine
                strSQL &= " Declare " & "   @ErrorMessage    NVARCHAR(4000)," & vbNewLine
                strSQL &= " @ErrorNumber     INT, " & vbNewLine
                strSQL &= " @ErrorSeverity   INT, " & vbNewLine
                strSQL &= " @ErrorState      INT," & "@ErrorLine INT, " & vbNewLine
                strSQL &= " @ErrorProcedure  NVARCHAR(200); " & vbNewLine
                ' A NULL or wrong key ends the call with return code 99 and a message in
                ' @poutErrMsg, before any transaction is opened. A successful run returns 1.
                strSQL &= " if @pCheckSum is NULL " & vbNewLine
                strSQL &= " Begin  " & vbNewLine
                strSQL &= " select @poutErrMsg='Key Cannot Be NULL'  " & vbNewLine
                strSQL &= " return  99  " & vbNewLine
                strSQL &= " End " & vbNewLine
                strSQL &= " if @pCheckSum<>'CHECKSUM_KEY_PLACEHOLDER'  " & vbNewLine
                strSQL &= " Begin  " & vbNewLine
                strSQL &= " select @poutErrMsg='Invalid Key'  " & vbNewLine
                strSQL &= " return  99  " & vbNewLine
                strSQL &= " End " & vbNewLine
                ' @@trancount decides ownership. The procedure opens, and later commits, its own
                ' transaction only when the caller has none open; otherwise the work joins the
                ' caller's transaction.
                strSQL &= " select @TranCount =@@trancount " & vbNewLine
                strSQL &= " if @TranCount =0 " & vbNewLine
                strSQL &= " begin " & vbNewLine
                strSQL &= " BEGIN TRANSACTION " & vbNewLine
                strSQL &= " End " & vbNewLine
                strSQL &= " Begin Try " & vbNewLine
                ' updlock with holdlock keeps the rows read for this branch and date locked until
                ' the transaction ends, so two concurrent calls cannot read the same maximum. With
                ' autos 1, 2 and 3 present the next is 4; with none, isnull gives 0 + 1 = 1. Rows
                ' with Auto of 0 or less are ignored.
                strSQL &= " select @tmpAutoNo=isnull(max(auto),0)+1 from cashiertransactions with (updlock, holdlock) where branchcode=@BranchCode And trndate=@TrnDate and auto > 0 " & vbNewLine
                strSQL &= " insert into cashiertransactions(Auto,TrnDate,BranchCode,Acno,DepositNumber, " & vbNewLine
                strSQL &= " CashierNumber,CashierID,TokenID,Amount,C10000,C5000,C2000,C1000,C500,C200,C100, " & vbNewLine
                strSQL &= " C50,C25,C20,C10,C5,C2,C1,Coins,C99,OptionId,Status,Authorised,EntryNode,ToCashierNo, " & vbNewLine
                strSQL &= " CurrencyCode,CurrencyRate,CurrencyAmount,IsReversed,C250,Coin1,Coin2,Coin5,Coin10)" & vbNewLine
                strSQL &= " values(@tmpAutoNo,@TrnDate,@BranchCode,@Acno," & vbNewLine
                strSQL &= " @DepositNumber,@CashierNumber,@CashierID,@TokenID," & vbNewLine
                strSQL &= " @Amount,@C10000,@C5000,@C2000,@C1000," & vbNewLine
                strSQL &= " @C500,@C200,@C100,@C50,@C25,@C20," & vbNewLine
                strSQL &= " @C10,@C5,@C2,@C1,@Coins,@C99,@OptionId,@Status," & vbNewLine
                strSQL &= " @Authorised,@EntryNode,@ToCashierNo,@CurrencyCode," & vbNewLine
                strSQL &= " @CurrencyRate,@CurrencyAmount,@IsReversed,@C250,@Coin1,@Coin2,@Coin5,@Coin10)" & vbNewLine
                ' @Auto is handed back only after the insert; the Catch block sets it to 0.
                strSQL &= " select @Auto=@tmpAutoNo" & vbNewLine
                ' These -- comments depend on the vbNewLine that ends each fragment. This text is
                ' sent with its line breaks, unlike the Oracle branch; without them the comment
                ' would cut off the rest of the body.
                strSQL &= " --Updation of cashier table " & vbNewLine
                strSQL &= " Begin " & vbNewLine
                ' Everything is reset before the branch, so an unmatched CrDr/OptionId pair leaves
                ' a zero multiplier and zero amounts, as on the Oracle side.
                strSQL &= " select @iX = 0, @Credit = 0, @Debit = 0, @Receipt = 0, @Payment = 0 " & vbNewLine
                ' A CrDr of 1, or an OptionId of 5, 6 or 14, makes a receipt. The Else If below
                ' handles payments: CrDr 4, or OptionId 8 or 15.
                strSQL &= " If @CrDr = 1 Or ((@OptionId = 1 Or @OptionId = 9) And @OptionId = 0) Or @OptionId = 5 Or @OptionId = 6 Or @OptionId = 14 " & vbNewLine
                strSQL &= " Begin " & vbNewLine
                strSQL &= " select @iX = 1 " & vbNewLine
                strSQL &= " select @Credit = @Amount " & vbNewLine
                strSQL &= " select @Debit = 0 " & vbNewLine
                strSQL &= " select @Receipt = 1 " & vbNewLine
                strSQL &= "         select @Payment = 0 " & vbNewLine
                strSQL &= " End " & vbNewLine
                strSQL &= " Else If @CrDr = 4 Or ((@OptionId = 2 Or @OptionId = 10) And @OptionId = 0) Or @OptionId = 8 Or @OptionId = 15  " & vbNewLine
                strSQL &= " Begin " & vbNewLine
                strSQL &= " select @iX = -1 " & vbNewLine
                strSQL &= " select @Credit = 0 " & vbNewLine
                strSQL &= " select @Debit = @Amount " & vbNewLine
                strSQL &= " select @Receipt = 0 " & vbNewLine
                strSQL &= "         select @Payment = 1 " & vbNewLine
                strSQL &= " End " & vbNewLine
                strSQL &= " End " & vbNewLine
                ' Counts are multiplied by the sign after the insert, so the stored transaction
                ' keeps the counts as passed. These parameters are not OUTPUT, so the caller never
                ' sees the signed values.
                strSQL &= " select @C10000=@C10000*@iX " & vbNewLine
                strSQL &= " select @C5000=@C5000*@iX " & vbNewLine
                strSQL &= " select @C2000=@C2000*@iX " & vbNewLine
                strSQL &= " select @C1000=@C1000*@iX " & vbNewLine
                strSQL &= " select @C500=@C500*@iX " & vbNewLine
                strSQL &= " select @C200=@C200*@iX " & vbNewLine
                strSQL &= " select @C100=@C100*@iX " & vbNewLine
                strSQL &= " select @C50=@C50*@iX " & vbNewLine
                strSQL &= " select @C25=@C25*@iX " & vbNewLine
                strSQL &= " select @C20=@C20*@iX " & vbNewLine
                strSQL &= " select @C10=@C10*@iX " & vbNewLine
                strSQL &= " select @C5=@C5*@iX " & vbNewLine
                strSQL &= " select @C2=@C2*@iX " & vbNewLine
                strSQL &= " select @C1=@C1*@iX " & vbNewLine
                strSQL &= " select @Coins=@Coins*@iX " & vbNewLine
                strSQL &= " select @C250=@C250*@iX " & vbNewLine
                strSQL &= " select @Coin1=@Coin1*@iX " & vbNewLine
                strSQL &= " select @Coin2=@Coin2*@iX " & vbNewLine
                strSQL &= " select @Coin5=@Coin5*@iX " & vbNewLine
                strSQL &= " select @Coin10=@Coin10*@iX " & vbNewLine
                ' isnull keeps a NULL stored count from turning the sum into NULL. Example: a
                ' cashier C100 of 20 plus a receipt with @C100 = 5 gives 25, and a payment of 5
                ' gives 15.
                strSQL &= " update cashier set C10000=isnull(C10000,0)+@C10000, " & vbNewLine
                strSQL &= " C5000=isnull(C5000,0)+@C5000,C2000=isnull(C2000,0)+@C2000, " & vbNewLine
                strSQL &= " C1000=isnull(C1000,0)+@C1000,C500=isnull(C500,0)+@C500, " & vbNewLine
                strSQL &= " C200=isnull(C200,0)+@C200,C100=isnull(C100,0)+@C100, " & vbNewLine
                strSQL &= " C50=isnull(C50,0)+@C50,C25=isnull(C25,0)+@C25, " & vbNewLine
                strSQL &= " C20=isnull(C20,0)+@C20,C10=isnull(C10,0)+@C10, " & vbNewLine
                strSQL &= " C5=isnull(C5,0)+@C5,C2=isnull(C2,0)+@C2, " & vbNewLine
                strSQL &= " C1=isnull(C1,0)+@C1,Coins=isnull(Coins,0)+@Coins, " & vbNewLine
                strSQL &= " C250=isnull(C250,0)+@C250,Coin1=isnull(Coin1,0)+@Coin1, " & vbNewLine
                strSQL &= " Coin2=isnull(Coin2,0)+@Coin2,Coin5=isnull(Coin5,0)+@Coin5, " & vbNewLine
                strSQL &= " Coin10=isnull(Coin10,0)+@Coin10, " & vbNewLine
                strSQL &= " Credit=isnull(Credit,0)+@Credit,Debit=isnull(Debit,0)+@Debit, " & vbNewLine
                strSQL &= " Receipt=isnull(Receipt,0)+@Receipt,Payment=isnull(Payment,0)+@Payment, " & vbNewLine
                strSQL &= " ClosingBalance=isnull(ClosingBalance,0)+@Credit-@Debit " & vbNewLine
                ' When no cashier row matches this code and currency, nothing is updated and the
                ' call still reports success.
                strSQL &= " where code=@CashierNumber and currencycode=@CurrencyCode " & vbNewLine
                strSQL &= " --cashier table updation over " & vbNewLine
                ' XACT_STATE() = 1 means the transaction is active and committable. The commit
                ' applies only to a transaction this procedure opened; a caller's transaction is
                ' left open for the caller.
                strSQL &= " if @TranCount=0 and  XACT_STATE() = 1 " & vbNewLine
                strSQL &= " Begin " & vbNewLine
                strSQL &= " Commit TRANSACTION " & vbNewLine
                strSQL &= " End " & vbNewLine
                strSQL &= " select @poutErrMsg='Success' " & vbNewLine
                strSQL &= " Return 1 " & vbNewLine
                strSQL &= " End Try " & vbNewLine
                strSQL &= " Begin Catch " & vbNewLine
                ' ERROR_* functions return values only inside a CATCH block, so they are captured
                ' here for the re-raise below.
                strSQL &= " SELECT  " & vbNewLine
                strSQL &= " @ErrorMessage=ERROR_MESSAGE(), " & vbNewLine
                strSQL &= " @ErrorNumber = ERROR_NUMBER(), " & vbNewLine
                strSQL &= " @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine
                strSQL &= " @ErrorState = ERROR_STATE(), " & vbNewLine
                strSQL &= " @ErrorLine = ERROR_LINE(), " & vbNewLine
                strSQL &= " @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-'); " & vbNewLine
                ' @poutErrMsg and @Auto are set for callers that read outputs, but RAISERROR still
                ' raises, so the client also receives an error.
                strSQL &= "    select @poutErrMsg=ERROR_MESSAGE()  " & vbNewLine
                strSQL &= "  select @Auto=0  " & vbNewLine
                strSQL &= " -- RollBack Transaction  " & vbNewLine
                ' The rollback happens only for a transaction this procedure opened and which is
                ' still active (XACT_STATE not 0). Errors inside a caller's transaction are left
                ' for the caller to roll back.
                strSQL &= " if @TranCount=0 and XACT_STATE() <> 0 " & vbNewLine
                strSQL &= " Begin " & vbNewLine
                strSQL &= " ROLLBACK TRANSACTION " & vbNewLine
                strSQL &= " End " & vbNewLine
                ' Re-raises with the original message and severity, so the caller gets an error
                ' carrying the original text rather than a silent failure.
                strSQL &= " RAISERROR (@ErrorMessage,@ErrorSeverity,1,@ErrorNumber,@ErrorSeverity,@ErrorState,@ErrorProcedure,@ErrorLine);" & vbNewLine
                strSQL &= " End Catch "
                ExecuteQuery(strSQL, True, 180)
            End If
            ' True only means the day-end check passed and the DDL ran without an exception.
            Return True
        Catch ex As Exception
            ' Exceptions from the check or the DDL are wrapped by LANVOVEXError with the method
            ' and class names and rethrown. They never produce a False result.
            Throw LANVOVEXError(ex, "CreateCashierTransStoredProc", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Installs LANVOVEX_GetNextDailyAuto, which returns the next Auto for dailytransactions per
    ''' branch and date. The first number of a day carries a branch offset: branch 12 starts at 12 *
    ''' 100000 + 1 = 1200001, and later calls return max + 1, giving 1200002 and onward.
    ''' </summary>
    Function CreateGetNextDailyAutoProc(ByRef poutErrMsg As String) As Boolean
        Dim strSQL As String
        Dim intDayEndClosed As Integer
        Dim dt As DataTable
        Dim strBuilder As New Text.StringBuilder
        Try
            ' Same day-end gate as the insert procedure: systemlock must be nonzero, and a missing
            ' row or NULL counts as 0.
            strSQL = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            dt = OpenDataTable(strSQL, "", True)
            If dt.Rows.Count > 0 Then intDayEndClosed = dt.Rows(0).Item(0)
            dt = Nothing
            If intDayEndClosed = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ' On Oracle this is a function, so it can be called from inside SQL statements, as
                ' the cashier insert procedure does with its counterpart.
                strSQL = " Create Or Replace function LANVOVEX_GetNextDailyAuto  " & vbNewLine
                strSQL &= " (BranchCode Number,TrnDate date) return Number   " & vbNewLine
                strSQL &= " AS  " & vbNewLine
                strSQL &= "     intDailyAuto  number;  " & vbNewLine
                strSQL &= "     v_err_code  NUMBER;  " & vbNewLine
                strSQL &= "     v_err_msg   VARCHAR2 (200);  " & vbNewLine
                strSQL &= " BEGIN   " & vbNewLine
                strSQL &= "     intDailyAuto :=0;  " & vbNewLine
                ' Parameters are qualified with the function name because they share names with
                ' table columns. In PL/SQL SQL statements an unqualified branchcode would resolve
                ' to the column and compare each row with itself.
                strSQL &= "     select nvl(max(auto),0)+1 into intDailyAuto from dailytransactions where branchcode = LANVOVEX_GetNextDailyAuto.BranchCode and trndate = LANVOVEX_GetNextDailyAuto.TrnDate;  " & vbNewLine
                ' The offset is added only when the day has no rows, that is when the computed
                ' value is exactly 1. Once a first row exists, max + 1 continues from the offset
                ' value.
                strSQL &= "     if intDailyAuto =1 then  " & vbNewLine
                strSQL &= "     begin  " & vbNewLine
                strSQL &= "         intDailyAuto := (BranchCode * 100000) + intDailyAuto;  " & vbNewLine
                strSQL &= "     end;  " & vbNewLine
                strSQL &= "     end if;  " & vbNewLine
                strSQL &= "     return  intDailyAuto;  " & vbNewLine
                strSQL &= "    EXCEPTION  " & vbNewLine
                strSQL &= "       WHEN OTHERS then   " & vbNewLine
                strSQL &= "          v_err_code := SQLCODE;  " & vbNewLine
                strSQL &= "          v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & vbNewLine
                ' Errors come back as application error -20000 with SQLERRM cut to 200 characters.
                strSQL &= "          RAISE_APPLICATION_ERROR (-20000, v_err_msg);      " & vbNewLine
                strSQL &= " END;  "
                ExecuteQuery(strSQL, True, 180)
            Else
                ' Any existing procedure is dropped first because CREATE PROCEDURE fails on an
                ' existing name.
                If CheckStoredProcedureExists("LANVOVEX_GetNextDailyAuto") = True Then DropStoredProcedure("LANVOVEX_GetNextDailyAuto")
                ' In T-SQL this is a procedure that hands the number back as its integer return
                ' code. Callers must read the RETURN value, not a result set or an output
                ' parameter.
                strSQL = " Create PROCEDURE LANVOVEX_GetNextDailyAuto  " & vbNewLine
                strSQL &= " (@BranchCode int, " & vbNewLine
                strSQL &= " @TrnDate datetime) " & vbNewLine
                strSQL &= " AS " & vbNewLine
                strSQL &= " Declare @intDailyAuto  int " & vbNewLine
                strSQL &= " declare @poutErrMsg     varchar(2000) " & vbNewLine
                strSQL &= " Declare @ErrorMessage    NVARCHAR(4000), " & vbNewLine
                strSQL &= "         @ErrorNumber     INT, " & vbNewLine
                strSQL &= "         @ErrorSeverity   INT, " & vbNewLine
                strSQL &= "         @ErrorState      INT, " & vbNewLine
                strSQL &= "         @ErrorLine       INT, " & vbNewLine
                strSQL &= "         @ErrorProcedure  NVARCHAR(200); " & vbNewLine
                ' SET NOCOUNT ON suppresses row-count messages while the number is computed.
                strSQL &= " " & vbTab & "SET NOCOUNT ON " & vbNewLine
                strSQL &= " BEGIN TRY " & vbNewLine
                strSQL &= " " & vbTab & "set @intDailyAuto=0 " & vbNewLine
                strSQL &= " " & vbTab & "select @intDailyAuto =isnull(max(auto),0)+1 from dailytransactions where branchcode =@Branchcode and trndate =@Trndate " & vbNewLine
                strSQL &= " " & vbTab & "if @intDailyAuto =1 " & vbNewLine
                strSQL &= " " & vbTab & "begin " & vbNewLine
                ' @BranchCode * 100000 is int arithmetic. A branch code above 21474 exceeds the
                ' int range, raises an overflow and lands in the CATCH block.
                strSQL &= " " & vbTab & vbTab & "set @intDailyAuto  =(@BranchCode * 100000) + @intDailyAuto " & vbNewLine
                strSQL &= " " & vbTab & "end " & vbNewLine
                strSQL &= " " & vbTab & "SET NOCOUNT OFF " & vbNewLine
                strSQL &= " " & vbTab & "return  @intDailyAuto " & vbNewLine
                strSQL &= " END TRY " & vbNewLine
                strSQL &= " BEGIN CATCH " & vbNewLine
                strSQL &= " " & vbTab & "SET NOCOUNT OFF " & vbNewLine
                strSQL &= " SELECT  " & vbNewLine
                strSQL &= " " & vbTab & vbTab & "@ErrorMessage=ERROR_MESSAGE(), " & vbNewLine
                strSQL &= "         @ErrorNumber = ERROR_NUMBER(), " & vbNewLine
                strSQL &= "         @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine
                strSQL &= "         @ErrorState = ERROR_STATE(), " & vbNewLine
                strSQL &= "         @ErrorLine = ERROR_LINE(), " & vbNewLine
                strSQL &= "         @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-'); " & vbNewLine
                strSQL &= "  " & vbNewLine
                ' The CATCH block re-raises with the original severity; the values it assigns to
                ' @intDailyAuto and @poutErrMsg are not returned to the caller.
                strSQL &= " " & vbTab & "select @intDailyAuto=0  " & vbNewLine
                strSQL &= " " & vbTab & "select @poutErrMsg=ERROR_MESSAGE()  " & vbNewLine
                strSQL &= " RAISERROR  " & vbNewLine
                strSQL &= "         ( " & vbNewLine
                strSQL &= "         @ErrorMessage, " & vbNewLine
                strSQL &= "         @ErrorSeverity,  " & vbNewLine
                strSQL &= "         1,                " & vbNewLine
                strSQL &= "         @ErrorNumber, " & vbNewLine
                strSQL &= "         @ErrorSeverity, " & vbNewLine
                strSQL &= "         @ErrorState,  " & vbNewLine
                strSQL &= "         @ErrorProcedure, " & vbNewLine
                strSQL &= "         @ErrorLine " & vbNewLine
                strSQL &= "         ); " & vbNewLine
                strSQL &= " END CATCH "
                ExecuteQuery(strSQL, True, 180)
            End If
            ' True only means the day-end check passed and the DDL ran without an exception.
            Return True
        Catch ex As Exception
            ' Other failures are wrapped by LANVOVEXError and rethrown instead of producing False.
            Throw LANVOVEXError(ex, "CreateGetNextDailyAutoProc", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Installs LANVOVEX_GetNextCashierAuto, which returns max(Auto) + 1 from cashiertransactions
    ''' for a branch and date, with no branch offset. It is gated by the same day-end check as the
    ''' other two methods.
    ''' </summary>
    Function CreateGetNextCashierAutoProc(ByRef poutErrMsg As String) As Boolean
        Dim strSQL As String
        Dim intDayEndClosed As Integer
        Dim dt As DataTable
        Dim strBuilder As New Text.StringBuilder
        Try
            strSQL = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            dt = OpenDataTable(strSQL, "", True)
            If dt.Rows.Count > 0 Then intDayEndClosed = dt.Rows(0).Item(0)
            dt = Nothing
            If intDayEndClosed = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            ' Oracle form: a function, replaced in place by CREATE OR REPLACE.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = " Create Or Replace function LANVOVEX_GetNextCashierAuto " & vbNewLine
                strSQL &= " (BranchCode Number,TrnDate date) return Number  " & vbNewLine
                strSQL &= " AS " & vbNewLine
                strSQL &= "     intDailyAuto  number; " & vbNewLine
                strSQL &= "     v_err_code  NUMBER; " & vbNewLine
                strSQL &= "     v_err_msg   VARCHAR2 (200); " & vbNewLine
                strSQL &= " BEGIN  " & vbNewLine
                strSQL &= "     intDailyAuto :=0; " & vbNewLine
                ' Unlike the daily routine, the first number of a day is plain 1: with no rows,
                ' nvl(NULL, 0) + 1 = 1. Parameters are qualified with the function name so they
                ' are not read as columns.
                strSQL &= "     select nvl(max(auto),0)+1 into intDailyAuto from cashiertransactions where branchcode = LANVOVEX_GetNextCashierAuto.BranchCode and trndate = LANVOVEX_GetNextCashierAuto.TrnDate; " & vbNewLine
                strSQL &= "     return  intDailyAuto; " & vbNewLine
                strSQL &= "    EXCEPTION " & vbNewLine
                strSQL &= "       WHEN OTHERS then  " & vbNewLine
                strSQL &= "          v_err_code := SQLCODE; " & vbNewLine
                strSQL &= "          v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbNewLine
                strSQL &= "          RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbNewLine
                strSQL &= " END; "
                ExecuteQuery(strSQL, True, 180)
            Else
                ' Any existing procedure is dropped before it is recreated.
                If CheckStoredProcedureExists("LANVOVEX_GetNextCashierAuto") = True Then DropStoredProcedure("LANVOVEX_GetNextCashierAuto")
                strSQL = " Create PROCEDURE LANVOVEX_GetNextCashierAuto " & vbNewLine
                strSQL &= " (@BranchCode int, " & vbNewLine
                strSQL &= " @TrnDate datetime) " & vbNewLine
                strSQL &= " AS " & vbNewLine
                strSQL &= " Declare @intCashierAuto  int " & vbNewLine
                strSQL &= " Declare @ErrorMessage    NVARCHAR(4000), " & vbNewLine
                strSQL &= "         @ErrorNumber     INT, " & vbNewLine
                strSQL &= "         @ErrorSeverity   INT, " & vbNewLine
                strSQL &= "         @ErrorState      INT, " & vbNewLine
                strSQL &= "         @ErrorLine       INT, " & vbNewLine
                strSQL &= "         @ErrorProcedure  NVARCHAR(200); " & vbNewLine
                strSQL &= " " & vbTab & "SET NOCOUNT ON " & vbNewLine
                strSQL &= " BEGIN TRY " & vbNewLine
                strSQL &= " " & vbTab & "set @intCashierAuto =0 " & vbNewLine
                ' This count includes rows with Auto of 0 or less and takes no locks. The T-SQL
                ' insert procedure does its own numbering and does not call this one.
                strSQL &= " " & vbTab & "select @intCashierAuto=isnull(max(auto),0)+1 from cashiertransactions where branchcode=@BranchCode And trndate=@TrnDate  " & vbNewLine
                strSQL &= " " & vbTab & "SET NOCOUNT OFF " & vbNewLine
                ' The number reaches the caller as the procedure's integer return code.
                strSQL &= " " & vbTab & "return  @intCashierAuto  " & vbNewLine
                strSQL &= " END TRY " & vbNewLine
                strSQL &= " BEGIN CATCH " & vbNewLine
                strSQL &= " " & vbTab & "SET NOCOUNT OFF " & vbNewLine
                strSQL &= " " & vbTab & "SELECT  " & vbNewLine
                strSQL &= " " & vbTab & vbTab & "@ErrorMessage=ERROR_MESSAGE(), " & vbNewLine
                strSQL &= "         @ErrorNumber = ERROR_NUMBER(), " & vbNewLine
                strSQL &= "         @ErrorSeverity = ERROR_SEVERITY(), " & vbNewLine
                strSQL &= "         @ErrorState = ERROR_STATE(), " & vbNewLine
                strSQL &= "         @ErrorLine = ERROR_LINE(), " & vbNewLine
                strSQL &= "         @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-'); " & vbNewLine
                strSQL &= " " & vbTab & "select @intCashierAuto =0  " & vbNewLine
                ' The original error is re-raised, so the caller gets an error instead of a return
                ' code; the 0 assigned just above is not returned.
                strSQL &= " " & vbTab & "RAISERROR (@ErrorMessage,@ErrorSeverity,1,@ErrorNumber,@ErrorSeverity,@ErrorState,@ErrorProcedure,@ErrorLine); " & vbNewLine
                strSQL &= " END CATCH "
                ExecuteQuery(strSQL, True, 180)
            End If
            ' True only means the day-end check passed and the DDL ran.
            Return True
        Catch ex As Exception
            ' Other failures are wrapped by LANVOVEXError and rethrown.
            Throw LANVOVEXError(ex, "CreateGetNextCashierAutoProc", "DataCommon", True)
        End Try
    End Function

End Class
