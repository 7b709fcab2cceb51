' Builds and installs two stored procedures and supplies helpers for SQL dialect fragments,
' parameters and stored-procedure reads. The first procedure turns a qualifying account
' transaction into an Alerts row and is installed on Oracle or SQL Server. The second generates
' lottery tickets and is installed on SQL Server. Both installers first read
' bankparameters.systemlock and stop unless it is nonzero, then send their DDL through
' ExecuteQuery. The read helpers share the class's Conn connection, opened with cnOpen and closed
' with cnClose, and pick the dialect from DBType. Most methods wrap any error with
' basGen.LANVOVEXError and rethrow it.
Imports System.Text
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports iCBSData.Functions

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class DataCommon

#Region "Method"

#Region "Common"

    ''' <summary>
    ''' Installs vstlProc_MakeAlertEntryInPool. It returns False with poutErrMsg set when the bank
    ''' is not in day-end mode, and True once the DDL has run; a DDL failure surfaces as an
    ''' exception rather than as False.
    ''' </summary>
    Function CreateAlertMarkingStoredProc(ByRef poutErrMsg As String) As Boolean

        ' Holds the systemlock value. It stays 0 when bankparameters has no row, and the check
        ' below treats that the same as "not in day-end mode".
        Dim blnSysLock As Integer
        Dim blnSuccess As Boolean

        Dim varStr As New StringBuilder
        Dim varQuery As String
        Dim dt As DataTable
        Try
            ' GetIsNullForSQL picks NVL or ISNULL so this one query runs on both databases; a NULL
            ' systemlock reads as 0.
            varQuery = "select " & GetIsNullForSQL() & "(systemlock,0) from bankparameters"
            dt = OpenDataTable(varQuery, "", True)
            If dt.Rows.Count > 0 Then blnSysLock = dt.Rows(0).Item(0)
            dt = Nothing
            If blnSysLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If
            ' Oracle uses CREATE OR REPLACE, so it needs no drop. The other branch drops an
            ' existing procedure first, because a T-SQL CREATE PROCEDURE fails when the name
            ' already exists.
            If DBType = DataBaseTypeEnum.Oracle Then
                varStr.AppendLine(" Create Or Replace Procedure vstlProc_MakeAlertEntryInPool  ")
                varStr.AppendLine("( ")
                varStr.AppendLine(" p_pCheckSum                VARCHAR2,  ")
                varStr.AppendLine(" p_pAcno                    NUMBER,  ")
                varStr.AppendLine(" p_pAmount                  NUMERIC,  ")
                ' p_pCrDr values above 3 are treated as debits and values of 3 or below as
                ' credits, both for the threshold column chosen and for the wording of the
                ' message.
                varStr.AppendLine(" p_pCrDr                    NUMBER,  ")
                varStr.AppendLine(" p_pTrnDate                 DATE, ")
                varStr.AppendLine(" p_pTerminalId              NUMBER,  ")
                varStr.AppendLine(" p_pUserID                  NUMBER,  ")
                varStr.AppendLine(" p_pTrnActualTime           VARCHAR2,  ")
                varStr.AppendLine(" p_pBankName                VARCHAR2,  ")
                varStr.AppendLine(" p_poutErrMsg       OUT     VARCHAR2, ")
                varStr.AppendLine(" p_poutReasonInd    OUT     NUMBER ")
                varStr.AppendLine(") ")
                varStr.AppendLine(" /*WITH ENCRYPTION*/ ")
                varStr.AppendLine(" AS  ")
                varStr.AppendLine("  v_tmpClearBal     NUMBER(19,4); ")
                varStr.AppendLine("  v_tmpAcCy         VARCHAR2(10); ")
                varStr.AppendLine("  v_tmpCustNo       NUMBER(10); ")
                varStr.AppendLine("  v_tmpCellNo       VARCHAR2(20); ")
                varStr.AppendLine("  v_tmpProvID       NUMBER(6); ")
                varStr.AppendLine("  v_tmpProvDescr    VARCHAR2(100); ")
                varStr.AppendLine("  v_tmpAutoNo       NUMBER(10); ")
                varStr.AppendLine("  v_tmpMsg          VARCHAR2(1000); ")
                varStr.AppendLine("  v_tmpStrAmt       VARCHAR2(20); ")
                varStr.AppendLine("    /*Error Message*/ ")
                varStr.AppendLine("    v_err_code   NUMBER;  ")
                varStr.AppendLine("    v_err_msg    VARCHAR2 (200);  ")
                varStr.AppendLine("       ")

                varStr.AppendLine(" BEGIN ")

                varStr.AppendLine("    BEGIN ")

                varStr.AppendLine("            p_poutErrMsg:=''; ")
                varStr.AppendLine("            p_poutReasonInd:=0;                       ")

                ' A NULL key ends the call with reason 99 and message 'Key Cannot Be NULL', and
                ' nothing is inserted.
                varStr.AppendLine("            IF p_pCheckSum is NULL THEN ")
                varStr.AppendLine("                p_poutReasonInd:=99;  ")
                varStr.AppendLine("                p_poutErrMsg:='Key Cannot Be NULL';  ")
                varStr.AppendLine("                Return;  ")
                varStr.AppendLine("            END IF; ")

                varStr.AppendLine("              ")

                varStr.AppendLine("            IF p_pCrDr>3 THEN  ")
                ' MAX() over the join makes this SELECT INTO always return exactly one row, so no
                ' match yields NULLs instead of raising NO_DATA_FOUND. A row counts only when the
                ' account is not base type 1 and has a customer, when its type's debit threshold
                ' is positive and no more than p_pAmount, and when the clear balance meets
                ' MinBalForMobileAlert.
                varStr.AppendLine("                select max(nvl(am.clearbalance,0)),max(a.customernumber),max(a.currencycode) Into v_tmpClearBal,v_tmpCustNo,v_tmpAcCy  ")
                varStr.AppendLine("                from accounts a,accountmaster am,accounttype at  ")
                varStr.AppendLine("                where a.acno=am.acno and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=p_pAcno and at.TrnAmtForMobileAlert>0  ")
                varStr.AppendLine("                and a.customernumber>0 and at.TrnAmtForMobileAlert<=p_pAmount and am.clearbalance>=at.MinBalForMobileAlert;  ")
                varStr.AppendLine("            END IF; ")

                varStr.AppendLine("            IF p_pCrDr<=3 THEN  ")
                ' Same lookup for credits, using TrnAmtForMobileAlertCr as the threshold. Example:
                ' with a threshold of 1000 and an amount of 999 no row qualifies, so the call ends
                ' as 'customer not found'.
                varStr.AppendLine("                select max(NVL(am.clearbalance,0)),max(a.customernumber),max(a.currencycode) Into v_tmpClearBal,v_tmpCustNo,v_tmpAcCy ")
                varStr.AppendLine("                from accounts a,accountmaster am,accounttype at  ")
                varStr.AppendLine("                where a.acno=am.acno and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=p_pAcno and at.TrnAmtForMobileAlertCr>0  ")
                varStr.AppendLine("                and a.customernumber>0 and at.TrnAmtForMobileAlertCr<=p_pAmount and am.clearbalance>=at.MinBalForMobileAlert;  ")
                varStr.AppendLine("            END IF; ")

                ' Turns the NULL left by an unmatched lookup into 0, so the next test catches it.
                varStr.AppendLine("            IF v_tmpCustNo is NULL THEN ")
                varStr.AppendLine("                v_tmpCustNo:=0; ")
                varStr.AppendLine("            END IF; ")

                ' Reason 1 covers every account that failed the filters above, including amounts
                ' below the threshold, and not only accounts with no customer.
                varStr.AppendLine("            IF v_tmpCustNo=0 THEN   ")
                varStr.AppendLine("                p_poutReasonInd:=1;  ")
                varStr.AppendLine("                p_poutErrMsg:='customer not found';  ")
                varStr.AppendLine("                RETURN; ")
                varStr.AppendLine("            END IF;      ")

                varStr.AppendLine("             ")

                ' Takes one customer cell number whose provider id is positive and exists in
                ' CellProviderMaster. Rownum<2 limits the rows before MAX is applied.
                varStr.AppendLine("            Select max(c.cellno), max(c.providerid), max(p.descr) Into v_tmpCellNo,v_tmpProvID,v_tmpProvDescr  ")
                varStr.AppendLine("            from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = v_tmpCustNo  ")
                varStr.AppendLine("            and C.CellNo is not null and C.ProviderID>0 and Rownum<2;  ")

                ' In Oracle an empty string is NULL, so this leaves v_tmpCellNo NULL. The next
                ' test then skips the insert, and the call ends with reason 0 and an empty
                ' message.
                varStr.AppendLine("            IF v_tmpCellNo is NULL THEN ")
                varStr.AppendLine("                v_tmpCellNo:=''; ")
                varStr.AppendLine("            END IF; ")

                varStr.AppendLine("             ")

                varStr.AppendLine("            IF v_tmpCellNo is not NULL THEN  ")
                ' Builds the text. Example: p_pCrDr 2, currency USD, amount 500, account 1001,
                ' time '10:30' and clear balance 2000 give 'Credited  USD 500 In Ac No. 1001 On
                ' 10:30 Balance USD 2000 ' followed by p_pBankName.
                varStr.AppendLine("                v_tmpStrAmt:=to_char(p_pAmount);  ")
                varStr.AppendLine("                IF p_pCrDr<4 THEN   ")
                varStr.AppendLine("                    v_tmpMsg:='Credited  ';   ")
                varStr.AppendLine("                END IF;  ")
                varStr.AppendLine("                IF p_pCrDr>3 THEN ")
                varStr.AppendLine("                    v_tmpMsg:='Debited  '; ")
                varStr.AppendLine("                END IF;  ")
                varStr.AppendLine("                v_tmpMsg:=v_tmpMsg || v_tmpAcCy || ' ' ||  v_tmpStrAmt || ' ';  ")
                varStr.AppendLine("                v_tmpStrAmt:=to_char(p_pAcno);  ")
                varStr.AppendLine("                v_tmpMsg:=v_tmpMsg || 'In Ac No. ' || v_tmpStrAmt || ' ';  ")
                varStr.AppendLine("                v_tmpMsg:=v_tmpMsg || 'On ' || p_pTrnActualTime || ' ';  ")
                varStr.AppendLine("                v_tmpStrAmt:=to_char(v_tmpClearBal);  ")
                varStr.AppendLine("                v_tmpMsg:=v_tmpMsg || 'Balance ' || v_tmpAcCy || ' ' || v_tmpStrAmt || ' ' || p_pBankName;  ")


                varStr.AppendLine("                /*Begin Transaction*/  ")

                ' The exclusive lock keeps max(auto)+1 unique across concurrent callers. The body
                ' issues no COMMIT, so Oracle holds the lock until the caller's transaction ends.
                varStr.AppendLine("                LOCK TABLE alerts IN EXCLUSIVE MODE; ")
                varStr.AppendLine("                select NVL(max(auto),0)+1 into v_tmpAutoNo from alerts; ")

                varStr.AppendLine("                IF v_tmpAutoNo is NULL then ")
                varStr.AppendLine("                    v_tmpAutoNo:=1; ")
                varStr.AppendLine("                END IF;  ")

                ' MobileAlert and Priority are fixed at 1. EntryDate takes p_pTrnDate and NodeID
                ' takes the terminal id.
                varStr.AppendLine("                Insert into Alerts(Auto,CustomerNumber,MobileNumber,Message,MobileAlert,Priority,ProviderID,EntryDate,NodeID,UserID)  ")
                varStr.AppendLine("                values(v_tmpAutoNo,v_tmpCustNo,v_tmpCellNo,v_tmpMsg,1,1,v_tmpProvID,p_pTrnDate,p_pTerminalID,p_pUserID);  ")


                ' On Oracle, success is reported as reason 0 with the message 'Success'.
                varStr.AppendLine("                p_poutErrMsg:='Success'; ")
                varStr.AppendLine("                p_poutReasonInd:=0;                       ")

                varStr.AppendLine("                /*Commit TRANSACTION*/  ")

                varStr.AppendLine("                Return; ")
                varStr.AppendLine("            END IF;                 ")
                ' Any error, the insert included, is re-raised as ORA-20000 carrying the first 200
                ' characters of SQLERRM, so the caller gets an exception instead of filled-in out
                ' parameters.
                varStr.AppendLine("    EXCEPTION  ")
                varStr.AppendLine("      WHEN OTHERS  ")
                varStr.AppendLine("      THEN  ")
                varStr.AppendLine("         /*RollBack Transaction*/  ")
                varStr.AppendLine("         v_err_code := SQLCODE;  ")
                varStr.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);  ")
                varStr.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);  ")
                varStr.AppendLine("    END;  ")

                varStr.AppendLine("END; ")
                ExecuteQuery(varStr.ToString.Replace(vbCrLf, " "), True, 180)
            Else
                ' The drop happens only when the procedure already exists.
                If CheckStoredProcedureExists("vstlProc_MakeAlertEntryInPool") Then
                    DropStoredProcedure("vstlProc_MakeAlertEntryInPool")
                End If
                varQuery = "Create Procedure vstlProc_MakeAlertEntryInPool " & vbCrLf
                varQuery &= " @pCheckSum varchar(30), " & vbCrLf
                varQuery &= " @pAcno numeric(15,0), " & vbCrLf
                varQuery &= " @pAmount money, " & vbCrLf
                varQuery &= " @pCrDr tinyint, " & vbCrLf
                varQuery &= " @pTrnDate DateTime, " & vbCrLf
                varQuery &= " @pTerminalId int, " & vbCrLf
                varQuery &= " @pUserID int, " & vbCrLf
                varQuery &= " @pTrnActualTime varchar(30), " & vbCrLf
                varQuery &= " @pBankName varchar(100), " & vbCrLf
                varQuery &= " @poutErrMsg varchar(1000) OUT,  " & vbCrLf
                ' The out parameters signal the outcome. Reason 99 means a bad key. Reason 1 means
                ' either 'customer not found' or 'success'. Reason 0 means an insert error or no
                ' cell number. Only @poutErrMsg tells apart the cases that share a reason code.
                varQuery &= " @poutReasonInd  tinyint OUT " & vbCrLf
                varQuery &= " WITH ENCRYPTION " & vbCrLf
                varQuery &= " AS " & vbCrLf
                varQuery &= " Declare @tmpClearBal    money  " & vbCrLf
                varQuery &= " Declare @tmpAcCy    varchar(10)  " & vbCrLf
                varQuery &= " Declare @tmpCustNo  int  " & vbCrLf
                varQuery &= " Declare @tmpCellNo  varchar(20)  " & vbCrLf
                varQuery &= " Declare @tmpProvID  smallint " & vbCrLf
                varQuery &= " Declare @tmpProvDescr varchar(100) " & vbCrLf
                varQuery &= " Declare @tmpAutoNo  int " & vbCrLf
                varQuery &= " Declare @tmpMsg varchar(1000) " & vbCrLf
                ' Both outputs are set up front so that every early return leaves them defined.
                varQuery &= " select @poutErrMsg='',@poutReasonInd=0 " & vbCrLf
                varQuery &= " if @pCheckSum is NULL " & vbCrLf
                varQuery &= " Begin  " & vbCrLf
                varQuery &= " select @poutReasonInd=99  " & vbCrLf
                varQuery &= " select @poutErrMsg='Key Cannot Be NULL'  " & vbCrLf
                varQuery &= " return  0  " & vbCrLf
                varQuery &= " End  " & vbCrLf
                ' The key must equal a fixed literal built into the procedure. Any other value
                ' ends with reason 99, 'Invalid Key' and return code 0.
                varQuery &= " if @pCheckSum<>'CHECKSUM_KEY_PLACEHOLDER' " & vbCrLf
                varQuery &= " Begin  " & vbCrLf
                varQuery &= " select @poutReasonInd=99  " & vbCrLf
                varQuery &= " select @poutErrMsg='Invalid Key'  " & vbCrLf
                varQuery &= " return  0  " & vbCrLf
                varQuery &= " End  " & vbCrLf
                varQuery &= " if @pCrDr>3 " & vbCrLf
                varQuery &= " Begin  " & vbCrLf
                ' When several rows match, a T-SQL assignment SELECT keeps the values from the
                ' last row it reads. When none match, the variables stay NULL.
                varQuery &= " select @tmpClearBal=isnull(am.clearbalance,0),@tmpCustNo=a.customernumber,@tmpAcCy=a.currencycode from accounts a,accountmaster am,accounttype at " & vbCrLf
                varQuery &= " where a.acno=am.acno and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=@pAcno and at.TrnAmtForMobileAlert>0 " & vbCrLf
                varQuery &= " and a.customernumber>0 and at.TrnAmtForMobileAlert<=@pAmount and am.clearbalance>=at.MinBalForMobileAlert " & vbCrLf
                varQuery &= " End  " & vbCrLf
                varQuery &= " if @pCrDr<=3 " & vbCrLf
                varQuery &= " Begin  " & vbCrLf
                varQuery &= " select @tmpClearBal=isnull(am.clearbalance,0),@tmpCustNo=a.customernumber,@tmpAcCy=a.currencycode from accounts a,accountmaster am,accounttype at " & vbCrLf
                varQuery &= " where a.acno=am.acno and a.actype=at.code and a.basetype<>1 and a.currencycode=at.currencycode and a.acno=@pAcno and at.TrnAmtForMobileAlertCr>0 " & vbCrLf
                varQuery &= " and a.customernumber>0 and at.TrnAmtForMobileAlertCr<=@pAmount and am.clearbalance>=at.MinBalForMobileAlert " & vbCrLf
                varQuery &= " End  " & vbCrLf
                ' An unmatched lookup leaves @tmpCustNo NULL, and isnull maps that to 0, so it
                ' takes this early return with reason 1.
                varQuery &= " if isnull(@tmpCustNo,0)=0 " & vbCrLf
                varQuery &= " Begin " & vbCrLf
                varQuery &= " select @poutReasonInd=1 " & vbCrLf
                varQuery &= " select @poutErrMsg='customer not found' " & vbCrLf
                varQuery &= " return " & vbCrLf
                varQuery &= " End " & vbCrLf
                varQuery &= " Begin " & vbCrLf
                ' When no usable cell number is found, @tmpCellNo stays NULL. NULL<>'' is not
                ' true, so no alert is written and the call ends with reason 0 and an empty
                ' message.
                varQuery &= " Select Top 1 @tmpCellNo=C.CellNo,@tmpProvID=C.ProviderId,@tmpProvDescr=P.Descr from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = @tmpCustNo and isnull(C.CellNo,'')<>'' and C.ProviderID>0 " & vbCrLf
                varQuery &= " if @tmpCellNo<>'' " & vbCrLf
                varQuery &= " Begin " & vbCrLf
                varQuery &= " Declare @tmpStrAmt varchar(20) " & vbCrLf
                ' str() with no length right-justifies its result in 10 characters and rounds to a
                ' whole number. An amount of 500.75 therefore appears in the text as '       501'.
                varQuery &= " Select @tmpStrAmt=str(@pAmount) " & vbCrLf
                varQuery &= " if @pCrDr<4  " & vbCrLf
                varQuery &= " Begin  " & vbCrLf
                varQuery &= " select @tmpMsg='Credited  '  " & vbCrLf
                varQuery &= " End " & vbCrLf
                varQuery &= " if @pCrDr>3 " & vbCrLf
                varQuery &= " Begin " & vbCrLf
                varQuery &= " select @tmpMsg='Debited  '  " & vbCrLf
                varQuery &= " End " & vbCrLf
                varQuery &= " Select @tmpMsg=@tmpMsg + @tmpAcCy + ' ' +  @tmpStrAmt + ' ' " & vbCrLf
                varQuery &= " Select @tmpStrAmt=cast(@pAcno as varchar(15)) " & vbCrLf
                varQuery &= " select @tmpMsg=@tmpMsg + 'In Ac No. ' + @tmpStrAmt + ' ' " & vbCrLf
                varQuery &= " select @tmpMsg=@tmpMsg + 'On ' + @pTrnActualTime + ' ' " & vbCrLf
                varQuery &= " select @tmpStrAmt=str(@tmpClearBal) " & vbCrLf
                varQuery &= " select @tmpMsg=@tmpMsg + 'Balance ' + @tmpAcCy + ' ' + @tmpStrAmt + ' ' + @pBankName " & vbCrLf
                varQuery &= " Begin Transaction " & vbCrLf
                ' tablockx with holdlock keeps an exclusive table lock until commit or rollback,
                ' so two calls cannot read the same max(auto). An empty table gives 1.
                varQuery &= " select @tmpAutoNo=isnull(max(auto),0)+1 from alerts with (tablockx, holdlock) " & vbCrLf
                ' Only the insert runs inside TRY. On failure the transaction rolls back, which
                ' releases the lock, ERROR_MESSAGE() goes to @poutErrMsg, and the procedure
                ' returns 0.
                varQuery &= " Begin Try " & vbCrLf
                varQuery &= " Insert into Alerts(Auto,CustomerNumber,MobileNumber,Message,MobileAlert,Priority,ProviderID,EntryDate,NodeID,UserID) " & vbCrLf
                varQuery &= " values(@tmpAutoNo,@tmpCustNo,@tmpCellNo,@tmpMsg,1,1,@tmpProvID,@pTrnDate,@pTerminalID,@pUserID) " & vbCrLf
                varQuery &= " End Try " & vbCrLf
                varQuery &= " Begin Catch " & vbCrLf
                varQuery &= " RollBack Transaction " & vbCrLf
                varQuery &= " select @poutErrMsg=ERROR_MESSAGE() " & vbCrLf
                varQuery &= " select @poutReasonInd=0 " & vbCrLf
                varQuery &= " return 0 " & vbCrLf
                varQuery &= " End Catch " & vbCrLf
                ' On success the procedure commits, sets reason 1 and 'success', and returns 1.
                varQuery &= " Commit Transaction " & vbCrLf
                varQuery &= " select @poutReasonInd=1 " & vbCrLf
                varQuery &= " select @poutErrMsg='success' " & vbCrLf
                varQuery &= " return 1 " & vbCrLf
                varQuery &= " End " & vbCrLf
                varQuery &= " End "
                ' CREATE PROCEDURE must be the only statement in its batch, so this text is sent
                ' on its own.
                ExecuteQuery(varQuery, True, 180)
            End If
            ' True means only that the DDL was sent without raising an error.
            blnSuccess = True
            Return blnSuccess
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CreateAlertMarkingStoredProc", "DataCommon", True)
        End Try
    End Function
    Function CreateWeeklyStoreProc(ByRef poutErrMsg As String) As Boolean

        Dim varQuery As String
        Dim blnSysLock As Integer
        Dim dt As DataTable
        Dim blnSuccess As Boolean
        Try
            varQuery = "select isnull(systemlock,0) from bankparameters"

            dt = OpenDataTable(varQuery, "", True)
            If dt.Rows.Count > 0 Then blnSysLock = dt.Rows(0).Item(0)
            dt = Nothing
            If blnSysLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If

            ' The procedure is dropped without the existence check used for the alert procedure.
            DropStoredProcedure("proc_LotteryGeneration")
            varQuery = " Create Procedure proc_LotteryGeneration " & vbCrLf
            varQuery &= " @pFromAcno  numeric(15,0)," & vbCrLf
            varQuery &= " @pToAcno    numeric(15,0)," & vbCrLf
            varQuery &= " @pFromTrnDate   datetime," & vbCrLf
            varQuery &= " @pToTrnDate     datetime," & vbCrLf
            varQuery &= " @pFromAcOpenDate    datetime," & vbCrLf
            varQuery &= " @pToAcOpenDate      datetime," & vbCrLf
            varQuery &= " @pWorkingDate       datetime," & vbCrLf
            varQuery &= " @pOpr           smallint," & vbCrLf
            varQuery &= " @pAcType        numeric(3,0)," & vbCrLf
            varQuery &= " @pKeyID         varchar(20)," & vbCrLf
            varQuery &= " @pReasonID      smallint OUT," & vbCrLf
            ' @pLotteryTblNm is spliced into dynamic SQL, so it must name a table that has the
            ' columns listed in the inserts.
            varQuery &= " @pLotteryTblNm  varchar(30) " & vbCrLf
            varQuery &= " With ENCRYPTION" & vbCrLf
            varQuery &= " As" & vbCrLf
            varQuery &= " DECLARE @tmpAcno numeric(15,0)," & vbCrLf
            varQuery &= " @tmpAcName varchar(100)," & vbCrLf
            varQuery &= " @tmpClBal numeric(17,2)," & vbCrLf
            varQuery &= " @tmpnoofunits int," & vbCrLf
            varQuery &= " @tmpnoof100units int," & vbCrLf
            varQuery &= " @tmpacnonotrate numeric(15,2)," & vbCrLf
            varQuery &= " @tmpunitccynotrate numeric(15,2)," & vbCrLf
            varQuery &= " @tmpamountperunit numeric(15,2)," & vbCrLf
            varQuery &= " @tmpcurrencyforamtperunit varchar(5)," & vbCrLf
            varQuery &= " @tmpCounter int," & vbCrLf
            varQuery &= " @tmpAutoNo  int, " & vbCrLf
            varQuery &= " @tmpTblName varchar(25), " & vbCrLf
            varQuery &= " @tmpSql varchar(4000) " & vbCrLf

            ' A NULL @pKeyID, or one that differs from the literal below, sets @pReasonID to 99,
            ' returns 99 and writes nothing.
            varQuery &= " if @pKeyID is NULL " & vbCrLf
            varQuery &= " Begin  " & vbCrLf
            varQuery &= " select @pReasonID=99" & vbCrLf
            varQuery &= " return  99 " & vbCrLf
            varQuery &= " End  " & vbCrLf

            varQuery &= " Begin" & vbCrLf
            varQuery &= " if @pKeyID<>'YOUR_CHECKSUM_KEY'" & vbCrLf
            varQuery &= " Begin" & vbCrLf
            varQuery &= " select @pReasonID=99" & vbCrLf
            varQuery &= " Return 99 " & vbCrLf
            varQuery &= " End" & vbCrLf
            varQuery &= " End" & vbCrLf

            varQuery &= " Begin " & vbCrLf
            ' Copies the balances rows for the account and date range into a session temp table.
            ' The cursor's left join reads that table, so only the period's rows are joined.
            varQuery &= " select @tmpTblName='myTempLty' + ltrim(str(floor(rand()*1000))) " & vbCrLf
            varQuery &= " select * into #@tmpTblName from balances where acno between @pFromAcno and @pToAcno " & vbCrLf
            varQuery &= " and trndate between @pFromTrnDate and @pToTrnDate " & vbCrLf
            varQuery &= " End " & vbCrLf

            varQuery &= "Declare tmpLottery_Cursor Cursor For" & vbCrLf
            ' Units are computed in the unit currency. Example: clbal 2500 at notrate 1 and
            ' amountperunit 1000 at notrate 1 give floor(2500/1000)=2 units. The remainder is
            ' 2500-2000=500, and 500/(1000/10) gives 5 tenths of a unit in noof100units.
            varQuery &= " select b1.acno,b1.name,b1.clbal,Floor((b1.clbal*b1.notrate)/(b1.amountperunit*c.notrate)) as noofunits, floor(((b1.clbal*b1.notrate)-(floor((b1.clbal*b1.notrate)/(b1.amountperunit*c.notrate))*(b1.amountperunit*c.notrate)))/(b1.amountperunit*c.notrate/10)) as noof100units, b1.notrate as acnonotrate,c.notrate as unitccynotrate,b1.amountperunit, b1.currencyforamtperunit From ( "
            varQuery &= "select a.acno,a.name, "
            ' The minimum balance works like this. If the first balance row is on @pFromTrnDate,
            ' it is the lowest closing balance. Otherwise it is the lower of the lowest opening
            ' and lowest closing balances. If the period has no rows, it is an opening balance
            ' from a row after @pToTrnDate, else the account's own opening balance.
            varQuery &= "clbal=isnull(case when min(b.trndate)=@pFromTrnDate then min(b.closingbalance) else case when min(b.openingbalance)<min(b.closingbalance) then min(b.openingbalance) else min(b.closingbalance) end end,isnull((select top 1 b1.openingbalance from balances b1 where b1.acno=a.acno and b1.trndate>@pToTrnDate),min(a.openingbalance))), "
            varQuery &= "c.notrate , a1.amountperunit, a1.currencyforamtperunit from accounts a left outer join #@tmpTblName b on a.acno=b.acno and b.trndate between @pFromTrnDate and @pToTrnDate,currency c,accounttype a1 where a.acno between @pFromAcno and @pToAcno and "
            ' Excludes status 9 and keeps only accounts whose authorised flag is 0 or NULL, that
            ' match the one account type @pAcType, and that were opened between the two opening
            ' dates.
            varQuery &= "IsNull(a.status,0)<>9 and (a.authorised=0 or a.authorised is null) and a.currencycode=c.code and a.actype=a1.code and a.actype=@pAcType and a.openingdate between @pFromAcOpenDate and @pToAcOpenDate "
            varQuery &= "group by b.acno,a.acno,a.name,c.NotRate,a1.amountperunit,a1.currencyforamtperunit )b1,currency c Where b1.currencyforamtperunit = c.Code order by b1.acno " & vbCrLf
            varQuery &= " Open tmpLottery_Cursor " & vbCrLf
            varQuery &= " FETCH NEXT FROM tmpLottery_Cursor into @tmpAcno,@tmpAcName,@tmpClBal,@tmpnoofunits, " & vbCrLf
            varQuery &= " @tmpnoof100units,@tmpacnonotrate,@tmpunitccynotrate," & vbCrLf
            varQuery &= " @tmpamountperunit,@tmpcurrencyforamtperunit " & vbCrLf
            varQuery &= "WHILE @@FETCH_STATUS = 0 " & vbCrLf
            varQuery &= " Begin " & vbCrLf
            ' Ticket numbers restart at 1 for each account, so TicketNumber is unique only within
            ' an account.
            varQuery &= " select @tmpAutoNo=1 " & vbCrLf
            varQuery &= " select @tmpCounter=0 " & vbCrLf
            ' A balance that reaches only part of a unit gets one row with TicketNumber 1,
            ' TotalUnits 0, D1000 0 and D100 set to the tenths count.
            varQuery &= " IF @tmpnoofunits=0 and @tmpnoof100units>0" & vbCrLf
            varQuery &= " Begin" & vbCrLf
            varQuery &= " Begin Transaction" & vbCrLf
            varQuery &= " select @tmpSql='insert into ' + @pLotteryTblNm + '(Acno,FromDate,ToDate,GenerateDate,MinBalance,TotalUnits,TicketNumber,AmountPerUnit,"
            ' Style 126 writes each date as an ISO 8601 literal, which SQL Server parses the same
            ' way under any language or date-format setting.
            varQuery &= "CurrencyForAmtPerUnit,ConvRateForUnitCCy,ConvRateForAcnoCCy,IsPrinted,Status,Operator,D1000,D100)values(' + cast(@tmpAcno as varchar(20)) + ',''' + convert(varchar(23),@pFromTrnDate,126) + ''',''' + convert(varchar(23),@pToTrnDate,126) + ''',''' + convert(varchar(23),@pWorkingDate,126) + ''',' + cast(@tmpClBal as varchar(20)) + ',' + cast(@tmpnoofunits as varchar(12)) + ',' + cast(@tmpAutoNo as varchar(12)) + ',' + cast(@tmpamountperunit as varchar(20)) + ',''' + @tmpcurrencyforamtperunit + ''',0,0,0,0,0,' + cast(@tmpnoofunits as varchar(12)) + ',' + cast(@tmpnoof100units as varchar(12)) + ')' " & vbCrLf
            varQuery &= " exec(@tmpSql) " & vbCrLf
            varQuery &= " Commit Transaction " & vbCrLf
            varQuery &= " End " & vbCrLf
            ' Each whole unit gets its own row, inserted and committed separately. TicketNumber
            ' runs from 1 to n, TotalUnits is n, D1000 is 1, and every row repeats D100. When both
            ' counts are 0, the account gets no row.
            varQuery &= " IF @tmpnoofunits>0 " & vbCrLf
            varQuery &= " Begin " & vbCrLf
            varQuery &= " select @tmpCounter=1 " & vbCrLf
            varQuery &= " while @tmpCounter<=@tmpnoofunits " & vbCrLf
            varQuery &= " Begin " & vbCrLf
            varQuery &= " Begin Transaction " & vbCrLf
            varQuery &= " select @tmpSql='insert into ' + @pLotteryTblNm + '(Acno,FromDate,ToDate,GenerateDate,MinBalance,TotalUnits,TicketNumber,AmountPerUnit,"
            varQuery &= "CurrencyForAmtPerUnit,ConvRateForUnitCCy,ConvRateForAcnoCCy,IsPrinted,Status,Operator,D1000,D100)values(' + cast(@tmpAcno as varchar(20)) + ',''' + convert(varchar(23),@pFromTrnDate,126) + ''',''' + convert(varchar(23),@pToTrnDate,126) + ''',''' + convert(varchar(23),@pWorkingDate,126) + ''',' + cast(@tmpClBal as varchar(20)) + ',' + cast(@tmpnoofunits as varchar(12)) + ',' + cast(@tmpAutoNo as varchar(12)) + ',' + cast(@tmpamountperunit as varchar(20)) + ',''' + @tmpcurrencyforamtperunit + ''',0,0,0,0,0,1,' + cast(@tmpnoof100units as varchar(12)) + ')' " & vbCrLf
            varQuery &= " exec(@tmpSql) " & vbCrLf

            varQuery &= " select @tmpCounter=@tmpCounter+1 " & vbCrLf
            varQuery &= " select @tmpAutoNo=@tmpAutoNo+1 " & vbCrLf
            varQuery &= " Commit Transaction " & vbCrLf
            varQuery &= " End " & vbCrLf
            varQuery &= " End " & vbCrLf
            varQuery &= " FETCH NEXT FROM tmpLottery_Cursor into @tmpAcno,@tmpAcName,@tmpClBal,@tmpnoofunits, " & vbCrLf
            varQuery &= " @tmpnoof100units,@tmpacnonotrate,@tmpunitccynotrate," & vbCrLf
            varQuery &= " @tmpamountperunit,@tmpcurrencyforamtperunit " & vbCrLf
            varQuery &= "     End " & vbCrLf
            varQuery &= " Close tmpLottery_Cursor " & vbCrLf
            varQuery &= " DEALLOCATE tmpLottery_Cursor " & vbCrLf
            ' @pReasonID becomes 1 only after the cursor has been read to the end.
            varQuery &= " select @pReasonID=1"

            ExecuteQuery(varQuery, True, 180)
            blnSuccess = True
            Return blnSuccess
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CreateWeeklyStoreProc", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a parameter of the command's own provider type through CreateParameter. The parameter
    ''' is not added to cmd, so the caller must add it to the Parameters collection.
    ''' </summary>
    Protected Function GetDBParameter(ByRef cmd As DbCommand, ByVal pName As String, ByVal pDBType As System.Data.DbType, ByVal pValue As Object, Optional ByVal pParaDirection As ParameterDirection = ParameterDirection.Input) As DbParameter
        Try
            Dim objParam As DbParameter

            objParam = cmd.CreateParameter
            objParam.ParameterName = pName
            objParam.DbType = pDBType
            objParam.Direction = pParaDirection
            objParam.Value = pValue
            Return objParam
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDBParameter", "DataCommon", True)
        End Try

    End Function
    ''' <summary>
    ''' Function for IsNull in TSQL and Oracle
    ''' </summary>
    Public Function GetIsNullForSQL() As String
        ' Any DBType value other than Oracle gets the T-SQL name.
        If DBType = DataBaseTypeEnum.Oracle Then
            Return "NVL"
        End If
        Return "ISNULL"
    End Function
    ''' <summary>
    ''' Returns the substring function name for the current DBType: SUBSTR on Oracle and SUBSTRING
    ''' for any other value.
    ''' </summary>
    Public Function GetSubStringForSQL() As String
        If DBType = DataBaseTypeEnum.Oracle Then
            Return "SUBSTR"
        End If
        Return "SUBSTRING"
    End Function
    ''' <summary>
    ''' Builds a SELECT that pairs every EN-US row of TableName with the same-key row in the current
    ''' UI language. DescrAlias takes the localized description, falling back to the English one
    ''' when no translation exists. All four arguments are concatenated into the SQL as given.
    ''' </summary>
    Public Function GetSubQueryForLangDesc(ByVal TableName As String, ByVal DescrField As String, ByVal DescrAlias As String, ByVal PKField As String) As String

        Dim Query As String = String.Empty
        Try
            Dim CurrentCulture As String = String.Empty
            ' The invariant culture has an empty CultureName, so it falls back to en-US here.
            CurrentCulture = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim

            If String.IsNullOrEmpty(CurrentCulture) Then
                CurrentCulture = "en-US"
            End If

            ' Upper-casing matches the UPPER(LangID) comparisons, so stored IDs may be in any
            ' case. Example: 'fr-FR' becomes 'FR-FR'.
            CurrentCulture = CurrentCulture.ToUpper.Trim

            ' Example: for table T, Descr aliased D and key Code, a French row exists as b and
            ' supplies D, while a missing French row leaves b NULL so a.Descr is used. Under
            ' EN-US, b is the same row as a.
            Query = "SELECT a.*," & GetIsNullForSQL() & "(b." & DescrField & ",a." & DescrField & ") AS " & DescrAlias
            Query &= " FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b ON a." & PKField & "=b." & PKField
            Query &= " AND UPPER(b.LangID)='" & CurrentCulture & "' WHERE UPPER(a.LangID)='EN-US'"

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubQueryForLangDesc", "DataCommon", True)
        End Try

        Return Query

    End Function
    ''' <summary>
    ''' Reports whether the StoredProcParameters row whose code matches pSP_Type has Status 1. A
    ''' missing row, a NULL status or any other value gives False.
    ''' </summary>
    Public Function ExecuteByStoredProcedure(ByVal pSP_Type As StoredProcedureType) As Boolean

        Dim IEBStored As Boolean = False
        Dim Query As String = String.Empty
        Try
            Query = "SELECT Status from StoredProcParameters where code=" & pSP_Type
            Dim dt As DataTable = OpenDataTable(Query, "", True)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0).Item(0)) AndAlso dt.Rows(0).Item(0) = 1 Then
                    IEBStored = True
                End If
            End If

            Return IEBStored

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ExecuteByStoredProcedure", "DataCommon", True)
        End Try

    End Function
    ''' <summary>
    ''' Returns every row of StoredProcParameters as read by OpenDataTable.
    ''' </summary>
    Public Function GetStoredProcedureParametersList() As DataTable

        Dim Query As String = String.Empty
        Try
            Query = "Select * from StoredProcParameters"
            Dim dt As DataTable = OpenDataTable(Query, "", True)
            Return dt

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetStoredProcedureParameters", "DataCommon", True)
        End Try

    End Function
    ''' <summary>
    ''' Returns every row of ProductIntegration, read into a table named ProductIntegration.
    ''' </summary>
    Public Function GetProductIntegrationList() As DataTable

        Try
            Dim dt As DataTable
            dt = OpenDataTable("SELECT * from ProductIntegration", "ProductIntegration", True)
            Return dt
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetProductIntegrationList", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Runs a SQL Server stored procedure on the shared Conn and fills one DataTable from its first
    ''' result set. Each SqlParameter is attached to this command, and ADO.NET rejects a parameter
    ''' that already belongs to another command's collection, so every call needs fresh parameter
    ''' objects. An empty array runs the procedure with no parameters.
    ''' </summary>
    Public Function OpenDataTableWithStoredProc(ByVal strProcName As String, ByVal spParametercol() As SqlParameter, Optional ByRef blnReturn As Boolean = False, Optional ByVal pQryTimeOut As Short = 0, Optional ByVal pCloseConn As Boolean = True) As DataTable
        Dim intCounter As Integer
        Dim Cmd As SqlCommand
        Dim DA As SqlDataAdapter
        Dim varTable As DataTable = Nothing
        intCounter = 0
        Try
            'Try the sql connection first
            cnOpen()
            Cmd = New SqlCommand
            If pQryTimeOut > 0 Then Cmd.CommandTimeout = pQryTimeOut
            Cmd.Connection = Conn
            Cmd.CommandText = strProcName
            Cmd.CommandType = CommandType.StoredProcedure
            For intCounter = 0 To spParametercol.Length - 1
                Cmd.Parameters.Add(spParametercol(intCounter))
            Next
            DA = New SqlDataAdapter(Cmd)
            varTable = New DataTable
            DA.Fill(varTable)
            Return varTable

        Catch ex As Exception
            ' Only the server and database names are added to the exception data, not the whole
            ' connection string.
            If Conn IsNot Nothing AndAlso (Not String.IsNullOrEmpty(Conn.ConnectionString)) Then
                ex.Data.Add("ConnString", "Server=" & Conn.DataSource & ";Database=" & Conn.Database)
            End If
            ex.Data.Add("StoredProcName", strProcName)
            Throw basGen.LANVOVEXError(ex, "OpenDataTableWithStoredProc", "DataCommon", True)
        Finally
            ' With pCloseConn False, Conn stays open so the caller can run further commands on the
            ' same connection.
            If pCloseConn Then
                cnClose()
            End If
            Cmd = Nothing
            DA = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Oracle counterpart of the method above. The caller builds pCmd with its parameters, and this
    ''' method sets the text, type, optional timeout and connection, then fills one DataTable.
    ''' </summary>
    Public Function OpenDataTableWithSP_Oracle(ByVal strProcName As String, ByVal pCmd As OracleCommand, Optional ByVal pQryTimeOut As Short = 0) As DataTable
        Dim intCounter As Integer
        Dim DA As OracleDataAdapter
        Dim varTable As DataTable = Nothing
        intCounter = 0
        Try
            If pQryTimeOut > 0 Then pCmd.CommandTimeout = pQryTimeOut
            pCmd.CommandText = strProcName
            pCmd.CommandType = CommandType.StoredProcedure
            DA = New OracleDataAdapter
            DA.SelectCommand = pCmd
            cnOpen()
            ' The connection is assigned only after cnOpen. The Finally block always closes Conn,
            ' because this method has no option to keep it open.
            pCmd.Connection = Conn
            varTable = New DataTable
            DA.Fill(varTable)
            Return varTable

        Catch ex As Exception
            If Conn IsNot Nothing AndAlso (Not String.IsNullOrEmpty(Conn.ConnectionString)) Then
                ex.Data.Add("ConnString", "Server=" & Conn.DataSource & ";Database=" & Conn.Database)
            End If
            ex.Data.Add("StoredProcName", strProcName)
            Throw basGen.LANVOVEXError(ex, "OpenDataTableWithStoredProc", "DataCommon", True)
        Finally
            cnClose()
            DA = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Always creates a SqlParameter, whatever DBType is, so the result suits SqlCommand calls such
    ''' as OpenDataTableWithStoredProc. Setting DbType on it also sets the matching SqlDbType.
    ''' </summary>
    Protected Function GetDBParameterWithoutCMD(ByVal pName As String, ByVal pDBType As System.Data.DbType, ByVal pValue As Object, Optional ByVal pParaDirection As ParameterDirection = ParameterDirection.Input) As DbParameter
        Dim objParam As DbParameter
        objParam = New SqlParameter
        Try
            objParam.ParameterName = pName
            objParam.DbType = pDBType
            objParam.Direction = pParaDirection
            objParam.Value = pValue
            Return objParam
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDBParameterWithoutCMD", "DataCommon", True)
        End Try
    End Function

#End Region

#End Region

End Class
