' Installs four report stored procedures in the connected database, writing Oracle or SQL Server
' DDL depending on the inherited DBType. Each method builds the full CREATE text for its engine
' and removes the line breaks from it. On SQL Server it first drops any procedure with the same
' name, because plain CREATE PROCEDURE cannot replace one; the Oracle text uses CREATE OR REPLACE
' instead. It then runs the text through ExecuteQuery and reports success as a Boolean. Each
' generated procedure assembles a dynamic SELECT at run time and accepts a TOBranchCode of 9999 to
' mean no branch filter. Oracle procedures hand results back through the io_CV1 ref cursor, while
' the SQL Server ones return the result set produced by SP_ExecuteSQL. The methods share no state
' beyond DBType and the inherited helpers, and they can be called in any order.
Imports System.Text
Imports System.Data.OracleClient

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Installs the report on authorised transactions for one date that go above the account type's
    ''' minimum first-entry amount for their cash, clearing or transfer code, on accounts whose
    ''' AccountMaster row has no LastOperationDate. It returns True once the DDL has run without an
    ''' exception.
    ''' </summary>
    Public Function CreateNewACHavgNPAOVERLMTStoredProc() As Boolean
        ' Any exception from the existence check, the drop or the CREATE is caught below and
        ' turned into False, and the exception itself is discarded.
        Try
            ' Holds the DDL for whichever engine is selected; both branches assign it before it is
            ' executed.
            Dim sql As String
            ' The Oracle procedure is named VSTL_REPEXCPNewAcHavingOvLmTrn and the SQL Server one
            ' VSTL_REPEXCPNewAcHavingOverLimitTrn, so callers must use the name that matches the
            ' engine. CREATE OR REPLACE makes an existence check unnecessary here.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' p_TableName must pass DBMS_ASSERT.SQL_OBJECT_NAME, which raises an error for a
                ' name that is not an existing object, before it is spliced into the FROM clause.
                ' The date literal in DD-MON-YYYY form is compared with trndate through implicit
                ' conversion, so it relies on the session date settings accepting that form.
                ' Errors are re-raised as -20000, with the message cut to its first 200
                ' characters.
                sql = " Create Or Replace PROCEDURE VSTL_REPEXCPNewAcHavingOvLmTrn (  	" & _
                            "p_BranchCode IN NUMBER,  	" & _
                            "p_TrnDate IN DATE,  	" & _
                            "p_TableName IN VARCHAR,  	" & _
                            "p_ShowSecondDate IN NUMBER,  	" & _
                            "p_ByteReportType IN NUMBER,    p_TOBranchCode IN Number,  " & _
                            "  io_CV1 IN OUT SYS_REFCURSOR  )  AS  v_strSql varchar(4000);  v_err_code   NUMBER; v_err_msg    VARCHAR2 (200);  BEGIN        BEGIN  			" & _
                            "v_strSql  := ' select A.TrnDate,C.CustomerNumber,A.BranchCode,A.AcNo,C.Name,A.CrDr,                         " & _
                                                         "CrCashTrnsLimit,CrOtherLimit,DrCashTrnsLimit,DrOtherLimit ,(NVL(D.PendingClg, 0.00) + NVL(D.DraftClg, 0.00) + NVL(D.ClearBalance,0.00)) as Balance,                        " & _
                                                         "B.NewAccountPeriod , C.OpeningDate, A.currencyAmount as Amount,E.AlphaCode as Opr,F.AlphaCode as Sup,A.currencyCode,                        " & _
                                                         "b.minfirstentrycashamt, b.minfirstentrytrfamt, b.minfirstentryclgamt   ';            IF p_ShowSecondDate = 1 THEN  			" & _
                            "    IF p_ByteReportType <> 2 THEN" & _
                            "                    v_strSql := v_strSql || ' , (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate';  				End IF;            Else  				v_strSql := v_strSql || ' , Null as otrndate ';            END IF;            v_strSql := v_strSql || ' from ' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) || ' A right Outer Join Users E On A.Operator = E.code" & _
                            "                        right Outer Join Users F On A.Supervisor =F.Code                        Right Outer Join AccountType B On A.actype =  B.Code  						Right Outer Join  Accounts C On A.acno = C.Acno and c.CurrencyCode = B.CurrencyCode" & _
                                                       "                        Right Outer Join  AccountMaster D On A.Acno =D.Acno  			            where a.crdr <4  and d.LastOperationDate is null and ((a.amount >  MinFirstEntryCashAmt and a.crdr=1)  						or  (a.amount > MinFirstEntryTrfAmt and a.crdr=3 ) or  (a.amount > MinFirstEntryClgAmt and a.crdr=2))  " & _
                                                       "						and NVL(a.status,0)<>1 and a.authorised = 1 and NVL(c.status,0) <> 9  " & _
                                                       "						and C.OpeningDate is not Null and B.NewAccountPeriod>0   						and a.trndate =''' || to_char(p_TrnDate,'DD-MON-YYYY') || '''';  			IF p_TOBranchCode <> 9999 THEN    				v_strSql := v_strSql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  			End IF;  			v_strSql := v_strSql || ' ORDER BY A.branchcode,a.CurrencyCode,A.AcNo';            OPEN io_CV1 For v_strSql;  		End;  EXCEPTION  		WHEN OTHERS             THEN  			 v_err_code := SQLCODE;  		     v_err_msg := SUBSTR (SQLERRM, 1, 200);             RAISE_APPLICATION_ERROR (-20000, v_err_msg);  END;"
            Else

                ' Plain CREATE PROCEDURE fails when the name already exists, so the old procedure
                ' is dropped first. If the CREATE then fails, the procedure stays missing and the
                ' method returns False.
                If CheckStoredProcedureExists("VSTL_REPEXCPNewAcHavingOverLimitTrn") Then
                    DropStoredProcedure("VSTL_REPEXCPNewAcHavingOverLimitTrn")
                End If

                ' The number of columns depends on the flags. With ShowSecondDate 1 and
                ' ByteReportType 1, otrndate is looked up in RegionDateMst for the transaction
                ' date. With ShowSecondDate 1 and ByteReportType 2, no otrndate column is added at
                ' all. With any other ShowSecondDate, otrndate is a Null column. Each CrDr code
                ' has its own threshold: a CrDr 3 row for 5000 against MinFirstEntryTrfAmt 4000
                ' qualifies, while a CrDr 1 row is checked against MinFirstEntryCashAmt. Because
                ' the WHERE clause tests a's columns, the right outer joins yield only rows that
                ' have a transaction.
                sql = " Create PROCEDURE [dbo].[VSTL_REPEXCPNewAcHavingOverLimitTrn]" & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                    " 	@TrnDate DATETIME, " & vbCrLf & _
                    " 	@TableName	VARCHAR(25), " & vbCrLf & _
                    " 	@ShowSecondDate	SMALLINT, " & vbCrLf & _
                    " 	@ByteReportType	SMALLINT, " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT	" & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    "             BEGIN " & vbCrLf & _
                    " 			set @strSql  = ' select A.TrnDate,C.CustomerNumber,A.BranchCode,A.AcNo,C.Name,A.CrDr, " & vbCrLf & _
                    "                          CrCashTrnsLimit,CrOtherLimit,DrCashTrnsLimit,DrOtherLimit ," & vbCrLf & _
                    "                          (IsNull(D.PendingClg, 0.00) + IsNull(D.DraftClg, 0.00) + IsNull(D.ClearBalance,0.00)) as Balance, " & vbCrLf & _
                    "                          B.NewAccountPeriod , C.OpeningDate, A.currencyAmount as Amount,E.AlphaCode as Opr,F.AlphaCode as Sup,A.currencyCode, " & vbCrLf & _
                    "             b.minfirstentrycashamt, b.minfirstentrytrfamt, b.minfirstentryclgamt   ' " & vbCrLf & _
                    " 			if @ShowSecondDate = 1  " & vbCrLf & _
                    "             Begin " & vbCrLf & _
                    " 					if @ByteReportType <> 2  " & vbCrLf & _
                    "             Begin " & vbCrLf & _
                    " 						set @strSql = @strSql + ' , (Select Regiondate From RegionDateMst where EnglishDate = a.trndate ) as otrndate' " & vbCrLf & _
                    "             End " & vbCrLf & _
                    "             End " & vbCrLf & _
                    "             Else " & vbCrLf & _
                    "                 Begin " & vbCrLf & _
                    " 						set @strSql = @strSql + ' , Null as otrndate ' " & vbCrLf & _
                    "                 End " & vbCrLf & _
                    " 			if OBJECT_ID(@TableName) is null RAISERROR('Invalid table name', 16, 1) " & vbCrLf & _
                    " 			set @strSql = @strSql + ' from ' + @TableName + ' A right Outer Join Users E On A.Operator = E.code  " & vbCrLf & _
                    " 						right Outer Join Users F On A.Supervisor =F.Code " & vbCrLf & _
                    " 						Right Outer Join AccountType B On A.actype =  B.Code  " & vbCrLf & _
                    " 						Right Outer Join  Accounts C On A.acno = C.Acno and c.CurrencyCode = B.CurrencyCode " & vbCrLf & _
                    " 						Right Outer Join  AccountMaster D On A.Acno =D.Acno   " & vbCrLf & _
                    " 						where a.crdr <4  and d.LastOperationDate is null and ((a.amount >  MinFirstEntryCashAmt and a.crdr=1 )  " & vbCrLf & _
                    " 						or  (a.amount > MinFirstEntryTrfAmt and a.crdr=3 ) or  (a.amount > MinFirstEntryClgAmt and a.crdr=2))  " & vbCrLf & _
                    " 						and IsNull(a.status,0)<>1 and a.authorised = 1 and isNull(c.status,0) <> 9   " & vbCrLf & _
                    " 						and C.OpeningDate is not Null and B.NewAccountPeriod>0  " & vbCrLf & _
                    "                         and a.trndate =''' + convert(varchar(10),@TrnDate,101) + '''' " & vbCrLf & _
                    " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                    "             Begin " & vbCrLf & _
                    " 				set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    "             End " & vbCrLf & _
                    " 				set @strSql = @strSql + ' ORDER BY A.branchcode,a.CurrencyCode,A.AcNo'			" & vbCrLf & _
                    " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    "             End " & vbCrLf & _
                    " 	SET NOCOUNT OFF;" & vbCrLf & _
                    "             Return 1 " & vbCrLf & _
                    "         End Try " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " 	DECLARE @ErrorState INT; " & vbCrLf & _
                    " 	SET NOCOUNT OFF; " & vbCrLf & _
                    " 	SELECT  " & vbCrLf & _
                    "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    "             Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If
            ' Removing vbCrLf turns the text into one line, so every fragment must keep its own
            ' leading or trailing space; for example, "Return 1 " only stays apart from "End Try"
            ' because of that space. A "--" comment inside the text would swallow everything after
            ' it. The Oracle text in this method contains no vbCrLf, so the Replace leaves it
            ' unchanged.
            ExecuteQuery(sql.Replace(vbCrLf, ""), True, 180)
            ' True only means ExecuteQuery did not throw.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs the report on authorised transactions with status 0 on one date whose
    ''' trnRemitDetails row, matched on Auto, TrnDate and Acno, is flagged isforconstituentbank = 1.
    ''' It adds the names of the constituent bank and branch to each row.
    ''' </summary>
    Public Function CreateTranTieupStoredProc() As Boolean
        Dim sql As String
        ' As in the other methods, any failure is reduced to a False return.
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Every table is listed with commas and joined in the WHERE clause, so these are
                ' all inner joins. A row appears only when both the operator and the supervisor
                ' codes are found in Users, which differs from the SQL Server text. The table name
                ' is checked with DBMS_ASSERT, and the date literal depends on implicit conversion
                ' as in the first procedure.
                sql = " CREATE OR REPLACE PROCEDURE VSTL_REPEXCPTRNTIEUPBANKBRANCH " & vbCrLf & _
                       "(  " & vbCrLf & _
                       "    p_BranchCode IN NUMBER,  " & vbCrLf & _
                       "    p_WorkingDate IN DATE,  " & vbCrLf & _
                       "    p_TableName  IN VARCHAR,  " & vbCrLf & _
                       "    p_TOBranchCode    IN NUMBER, " & vbCrLf & _
                       "    io_CV1 IN OUT SYS_REFCURSOR " & vbCrLf & _
                       ")  " & vbCrLf & _
                       " AS   " & vbCrLf & _
                       " v_strSql varchar(4000); " & vbCrLf & _
                       " v_err_code   NUMBER; " & vbCrLf & _
                       " v_err_msg    VARCHAR2 (200); " & vbCrLf & _
                       "BEGIN  " & vbCrLf & _
                       "    BEGIN  " & vbCrLf & _
                       "        v_strSql := 'SELECT a.TrnDate, b.RemConstituentBankCode, b.RemConstituentBranchCode, ba.Name AS BankName, br.Name AS BranchName, a.Acno, c.Name, a.CrDr,   " & vbCrLf & _
                       "                  a.Type, d.Name AS TrnType, a.ChequeNumber, a.Amount, b.Commission AS charges, a.Amount AS balance, u1.AlphaCode AS opr, u2.AlphaCode AS spr,   " & vbCrLf & _
                       "                  a.CurrencyCode, b.RemmiterName, b.Favouring ,A.branchcode  " & vbCrLf & _
                       "                  FROM ' || DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) || ' a, trnRemitDetails b , ConstituentBank ba , ConstituentBranch br , Users u1, Accounts c , TransactionType d, users u2 " & vbCrLf & _
                       "                  where a.trndate = ''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' AND b.Acno = a.Acno and isforconstituentbank =1 and a.authorised =1 and br.CBCode = b.RemConstituentBankCode AND br.CBrcode = b.RemConstituentBranchCode  " & vbCrLf & _
                       "                  and nvl(a.status,0) =0 and br.CBCode = ba.BankCode and b.Auto = a.Auto AND b.TrnDate = a.TrnDate and a.Acno = c.Acno and a.Type = d.Code  and a.Supervisor = u2.Code and u1.Code = a.Operator' ; " & vbCrLf & _
                       "        if p_TOBranchCode <> 9999 then " & vbCrLf & _
                       "            v_strSql := v_strSql || ' and A.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' '; " & vbCrLf & _
                       "        end if; " & vbCrLf & _
                       "        v_strSql := v_strSql || ' ORDER BY A.branchcode,A.Acno,a.CurrencyCode '; " & vbCrLf & _
                       "        OPEN io_CV1 FOR v_strsql; " & vbCrLf & _
                       "           EXCEPTION " & vbCrLf & _
                       "              WHEN OTHERS THEN " & vbCrLf & _
                       "             v_err_code := SQLCODE; " & vbCrLf & _
                       "             v_err_msg := SUBSTR (SQLERRM, 1, 200); " & vbCrLf & _
                       "             RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & vbCrLf & _
                       "       END; " & vbCrLf & _
                       "END; "
            Else

                ' The procedure is dropped first because the SQL Server text uses plain CREATE.
                If CheckStoredProcedureExists("VSTL_REPEXCPTRNTIEUPBANKBRANCH") Then
                    DropStoredProcedure("VSTL_REPEXCPTRNTIEUPBANKBRANCH")
                End If

                ' OBJECT_ID returns null for an unknown @TableName, and the RAISERROR at severity
                ' 16 jumps to CATCH before any SQL is built. In the join chain, the final "ON
                ' u1.Code = a.Operator" binds the RIGHT OUTER JOIN to the whole inner-joined
                ' group, and u2 is a LEFT OUTER JOIN. Rows therefore survive with a null opr or
                ' spr when no user matches. Style 101 renders @WorkingDate as month/day/four-digit
                ' year, with no time part.
                sql = " Create PROCEDURE [dbo].[VSTL_REPEXCPTRNTIEUPBANKBRANCH] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                    " 	@WorkingDate DATETIME, " & vbCrLf & _
                    " 	@TableName  VARCHAR(25), " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT " & vbCrLf & _
                    " 	) " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " 	BEGIN " & vbCrLf & _
                    " 				if OBJECT_ID(@TableName) is null RAISERROR('Invalid table name', 16, 1) " & vbCrLf & _
                    " 				set @strSql= 'SELECT a.TrnDate, b.RemConstituentBankCode, b.RemConstituentBranchCode, ba.Name AS BankName, br.Name AS BranchName, a.Acno, c.Name, a.CrDr,  " & vbCrLf & _
                    " 							  a.Type, d.Name AS TrnType, a.ChequeNumber, a.Amount, b.Commission AS charges, a.Amount AS balance, u1.AlphaCode AS opr, u2.AlphaCode AS spr,  " & vbCrLf & _
                    " 							  a.CurrencyCode, b.RemmiterName, b.Favouring ,A.branchcode " & vbCrLf & _
                    " 							  FROM         Users AS u1 RIGHT OUTER JOIN " & vbCrLf & _
                    " 							  ConstituentBranch AS br INNER JOIN " & vbCrLf & _
                    " 							  ConstituentBank AS ba ON br.CBCode = ba.BankCode INNER JOIN " & vbCrLf & _
                    " 							  TrnRemitDetails AS b ON br.CBCode = b.RemConstituentBankCode AND br.CBrcode = b.RemConstituentBranchCode INNER JOIN " & vbCrLf & _
                    " 							  ' + @TableName + ' AS a ON b.Auto = a.Auto AND b.TrnDate = a.TrnDate AND b.Acno = a.Acno INNER JOIN " & vbCrLf & _
                    " 							  Accounts AS c ON a.Acno = c.Acno INNER JOIN " & vbCrLf & _
                    " 							  TransactionType AS d ON a.Type = d.Code LEFT OUTER JOIN " & vbCrLf & _
                    " 							  Users AS u2 ON a.Supervisor = u2.Code ON u1.Code = a.Operator " & vbCrLf & _
                    " 							  where a.trndate = ''' + convert(varchar(10),@workingDate,101) + ''' and isforconstituentbank =1 and a.authorised =1 and IsNull(a.status,0) =0' " & vbCrLf & _
                    " 					if @TOBranchCode <> 9999  " & vbCrLf & _
                    " 						Begin " & vbCrLf & _
                    " 							set @strSql = @strSql + ' and A.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    " 					set @strSql = @strSql + ' ORDER BY A.branchcode,A.Acno,a.CurrencyCode ' " & vbCrLf & _
                    " 					Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    " 		END " & vbCrLf & _
                    " 	SET NOCOUNT OFF; " & vbCrLf & _
                    " 	Return 1 " & vbCrLf & _
                    " END TRY " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " 	DECLARE @ErrorState INT; " & vbCrLf & _
                    " 	SET NOCOUNT OFF; " & vbCrLf & _
                    " 	SELECT  " & vbCrLf & _
                    "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    " 	Return 0  " & vbCrLf & _
                    " END CATCH " & vbCrLf

            End If
            ' Strips the line breaks so the text is submitted as one line, as in the first method.
            ExecuteQuery(sql.Replace(vbCrLf, ""), True, 180)
            ' Reached only when the DDL executed without an exception.
            Return True
        Catch ex As Exception
            ' The exception is discarded, so callers cannot tell which step failed.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs the report on authorised transactions on one date whose status is 1, the value the
    ''' first report excludes. It keeps only rows whose account's basetype is below 6, whose type is
    ''' not 51 and whose deleteflag is null or 0. For each row it lists the reject reason and the
    ''' operator and supervisor codes.
    ''' </summary>
    Public Function CreateRejectedTrnListStoredProc() As Boolean
        Dim sql As String
        ' Each engine branch runs its own ExecuteQuery, so a failure in either one reaches the
        ' Catch and returns False.
        Try

            ' In this branch, sql1 holds the text and runs immediately; sql is never assigned.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' AppendLine ends each piece with Environment.NewLine, which is vbCrLf on Windows
                ' and is removed before execution. Every line must therefore carry the spacing it
                ' needs at the join.
                Dim sql1 As New System.Text.StringBuilder
                sql1.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPRejectedTrnList")
                sql1.AppendLine("(")
                sql1.AppendLine("    p_BranchCode IN NUMBER,")
                sql1.AppendLine("    p_TrnDate IN DATE,")
                sql1.AppendLine("    p_TableName IN VARCHAR,")
                sql1.AppendLine("    p_TOBranchCode IN NUMBER,")
                sql1.AppendLine("    io_CV1 IN OUT SYS_REFCURSOR")
                sql1.AppendLine(" )")
                sql1.AppendLine(" AS")
                sql1.AppendLine(" v_strSql varchar(4000);")
                sql1.AppendLine(" v_err_code   NUMBER;")
                sql1.AppendLine(" v_err_msg    VARCHAR2 (200);")
                sql1.AppendLine(" BEGIN ")
                sql1.AppendLine("    BEGIN")
                ' The outer query reads from derived table D1 and resolves the reject code,
                ' operator and supervisor through scalar subqueries. A code with no match yields
                ' null instead of dropping the row.
                sql1.AppendLine("            v_strSql  := ' select d1.branchcode,d1.voucherno,d1.acno,d1.name,d1.trntype,")
                sql1.AppendLine("                    d1.crdr,d1.amount,d1.particulars,d1.CurrencyCode,")
                sql1.AppendLine("                    (Select Description from Rejectcode R where R.code = D1.Rejectcode)as RejectReason,")
                sql1.AppendLine("                    (select alphacode from users u where u.code=d1.operator) as opr,")
                sql1.AppendLine("                    (select alphacode from users u1 where u1.code=d1.supervisor) as spr From")
                sql1.AppendLine("                    (select d.branchcode,d.auto as voucherno,d.acno,a.name,")
                sql1.AppendLine("                    (select Name from TransactionType t where t.code = d.type) As TrnType , d.crdr,")
                sql1.AppendLine("                    d.currencyAmount as Amount , d.Particulars, d.RejectCode, d.Operator, d.Supervisor,d.currencyCode")
                ' DBMS_ASSERT.SQL_OBJECT_NAME makes the procedure fail when p_TableName is not an
                ' existing object.
                sql1.AppendLine("                    from ' ||  DBMS_ASSERT.SQL_OBJECT_NAME(p_TableName) || ' d,accounts a")
                ' The date is formatted as dd-MON-yyyy text and compared through implicit
                ' conversion, so it depends on the session date settings.
                sql1.AppendLine("                    where d.trndate=''' || to_char(p_TrnDate,'dd-MON-yyyy') || ''' ")
                sql1.AppendLine("                    and d.acno = a.acno And d.Authorised = 1 And nvl(d.status,0) = 1")
                sql1.AppendLine("                    and a.basetype < 6 and d.type <> 51 ';")
                sql1.AppendLine("            ")
                ' A TOBranchCode of 9999 skips this filter, so every branch is included.
                sql1.AppendLine("            if p_TOBranchCode <> 9999 then")
                sql1.AppendLine("                v_strSql  := v_strSql || ' and d.branchcode between ' || p_BranchCode || ' and ' || p_TOBranchCode || ' ';")
                sql1.AppendLine("            end if;")
                ' This fragment also closes the D1 subquery and adds the ORDER BY. The branch
                ' condition must therefore be appended before it, because it belongs inside D1.
                sql1.AppendLine("            v_strSql  := v_strSql || ' and (d.deleteflag is null or d.deleteflag = 0) and (d.vouchertype<>1038 ")
                sql1.AppendLine("                                Or d.vouchertype<>1039 ))D1 order by d1.branchcode,d1.voucherno ';")
                sql1.AppendLine("                        ")
                sql1.AppendLine("          OPEN io_CV1 FOR v_strsql;")
                ' Any error is re-raised as -20000, with the message cut to its first 200
                ' characters.
                sql1.AppendLine("   EXCEPTION")
                sql1.AppendLine("      WHEN OTHERS")
                sql1.AppendLine("      THEN")
                sql1.AppendLine("         v_err_code := SQLCODE;")
                sql1.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                sql1.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                sql1.AppendLine("   END;")
                sql1.AppendLine("END;")
                ' Executed here rather than after the If, because the SQL Server branch assigns a
                ' different variable.
                ExecuteQuery(sql1.ToString.Replace(vbCrLf, ""), True, 180)
                sql1 = Nothing

            Else

                ' The procedure is dropped first because the SQL Server text uses plain CREATE.
                ' Its name, VSTL_REPEXCPRejectedTransactionList, differs from the Oracle
                ' VSTL_REPEXCPRejectedTrnList.
                If CheckStoredProcedureExists("VSTL_REPEXCPRejectedTransactionList") Then
                    DropStoredProcedure("VSTL_REPEXCPRejectedTransactionList")
                End If

                ' STR pads each branch code to a width of 4. For example, @BranchCode 5 and
                ' @TOBranchCode 120 produce "between    5 and  120", and the extra spaces do not
                ' affect the comparison. The OBJECT_ID check sends an unknown table name to CATCH.
                sql = " Create PROCEDURE [dbo].[VSTL_REPEXCPRejectedTransactionList] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT," & vbCrLf & _
                    " 	@TrnDate DATETIME, " & vbCrLf & _
                    " 	@TableName	VARCHAR(25), " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    "             BEGIN " & vbCrLf & _
                    " 			if OBJECT_ID(@TableName) is null RAISERROR('Invalid table name', 16, 1) " & vbCrLf & _
                    " 			set @strSql  = ' select d1.branchcode,d1.voucherno,d1.acno,d1.name,d1.trntype, " & vbCrLf & _
                    " 					d1.crdr,d1.amount,d1.particulars,d1.CurrencyCode, " & vbCrLf & _
                    " 					(Select Description from Rejectcode R where R.code = D1.Rejectcode)as RejectReason, " & vbCrLf & _
                    " 					(select alphacode from users u where u.code=d1.operator) as opr, " & vbCrLf & _
                    " 					(select alphacode from users u1 where u1.code=d1.supervisor) as spr From " & vbCrLf & _
                    " 					(select d.branchcode,d.auto as voucherno,d.acno,a.name, " & vbCrLf & _
                    " 					(select Name from TransactionType t where t.code = d.type) As TrnType , d.crdr, " & vbCrLf & _
                    " 					d.currencyAmount as Amount , d.Particulars, d.RejectCode, d.Operator, d.Supervisor,d.currencyCode " & vbCrLf & _
                    "             from ' +  @TableName + ' d,accounts a " & vbCrLf & _
                    " 					where d.trndate=''' + convert(varchar(10),@TrnDate,101) + '''  " & vbCrLf & _
                    " 					and d.acno = a.acno And d.Authorised = 1 And IsNull(d.status,0) = 1 " & vbCrLf & _
                    " 					and a.basetype < 6 and d.type <> 51 ' " & vbCrLf & _
                    " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                    "             Begin " & vbCrLf & _
                    " 				set @strSql = @strSql + ' and d.branchcode between ' + str(@BranchCode,4) + ' and ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    "             End " & vbCrLf & _
                    " 				set @strSql = @strSql + ' and (d.deleteflag is null or d.deleteflag = 0) and (d.vouchertype<>1038  " & vbCrLf & _
                    " 								Or d.vouchertype<>1039 ))D1 order by d1.branchcode,d1.voucherno ' " & vbCrLf & _
                    " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                    "             End " & vbCrLf & _
                    " 	SET NOCOUNT OFF; " & vbCrLf & _
                    "             Return 1 " & vbCrLf & _
                    "         End Try " & vbCrLf & _
                    " BEGIN CATCH " & vbCrLf & _
                    " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                    " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                    " 	DECLARE @ErrorState INT; " & vbCrLf & _
                    " 	SET NOCOUNT OFF; " & vbCrLf & _
                    " 	SELECT  " & vbCrLf & _
                    "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                    "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                    "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                    " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                    "             Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf

                ' The SQL Server text is executed inside its own branch, in the same way as the
                ' Oracle text.
                ExecuteQuery(sql.Replace(vbCrLf, ""), True, 180)
            End If
            ' Reached on either engine only when the DDL executed without an exception.
            Return True
        Catch ex As Exception
            ' Any exception, including one from the drop, ends here as False.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs the report listing joint-name rows from jointnames, with no date and no table-name
    ''' parameter. It selects rows either by account-number range or by branch range, depending on
    ''' the exception flag.
    ''' </summary>
    Public Function CreateNewACSubJointNmStoredProc() As Boolean
        ' Used only by the Oracle branch. Append adds no line breaks, so every fragment ends with
        ' spaces to keep tokens apart.
        Dim sql As New StringBuilder
        Try
            ' Holds the final text from either branch so that a single ExecuteQuery call can run
            ' it.
            Dim str As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sql.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPNewAcOpnSubJntNm  ")
                sql.Append(" (  ")
                sql.Append("     p_ExceptionReport IN NUMBER, ")
                sql.Append("     p_BranchCode IN NUMBER,  ")
                sql.Append("     p_ShowSecondDate IN NUMBER,  ")
                sql.Append("     p_ByteReportType IN NUMBER,  ")
                sql.Append("     p_StAcno IN NUMBER,  ")
                sql.Append("     p_EnAcno IN NUMBER,  ")
                sql.Append("     p_TOBranchCode IN NUMBER, ")
                sql.Append("     io_CV1 IN OUT SYS_REFCURSOR     ")
                sql.Append(" )  ")
                sql.Append(" AS  ")
                sql.Append("v_strSql varchar(4000);   ")
                sql.Append("v_err_code   NUMBER;   ")
                sql.Append("v_err_msg    VARCHAR2 (200);  ")
                sql.Append(" BEGIN  ")
                sql.Append("     BEGIN  ")
                sql.Append("             v_strSql  := ' select branchcode,acno, name, birthdate  ';  ")
                ' With ShowSecondDate 1 and ByteReportType 1, obirthdate is looked up in
                ' RegionDateMSt. With ByteReportType 2, no obirthdate column is added. With any
                ' other ShowSecondDate, obirthdate is a Null column.
                sql.Append("             IF p_ShowSecondDate = 1 THEN  ")
                sql.Append("               if p_ByteReportType <> 2 THEN   ")
                sql.Append("                   v_strSql := v_strSql || ' , (Select regionDate From RegionDateMSt where Englishdate = birthdate ) as obirthdate';  ")
                sql.Append("               End IF;  ")
                sql.Append("             Else  ")
                sql.Append("                v_strSql := v_strSql || ' , Null as obirthdate '; ")
                sql.Append("             End IF;  ")
                ' With p_ExceptionReport 1, the Oracle WHERE clause is only the account range; for
                ' example, p_StAcno 100 and p_EnAcno 200 give "acno between 100 and 200", and both
                ' branch parameters are ignored.
                sql.Append("            IF p_ExceptionReport = 1 THEN  ")
                sql.Append("               v_strSql := v_strSql || ' from jointnames  where acno between ' || p_StAcno || '  and ' || p_EnAcno || ' '; ")
                sql.Append("            Else  ")
                ' In this case the branch range that follows, or 1=1 for all branches, supplies
                ' the whole WHERE condition.
                sql.Append("              v_strSql := v_strSql || ' from jointnames where ';  ")
                sql.Append("              If p_TOBranchCode <> 9999 THEN   ")
                sql.Append("                  v_strSql := v_strSql || ' branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                sql.Append("              Else  ")
                sql.Append("                  v_strSql := v_strSql || ' 1=1 ';  ")
                sql.Append("              End IF; ")
                sql.Append("            END IF; ")
                ' The ordering by branchcode and then auto applies in both filter cases.
                sql.Append("                 v_strSql := v_strSql || ' order by branchcode,auto ';  ")
                sql.Append("                open io_CV1 For v_strSql; ")
                sql.Append("    END;  ")
                sql.Append("EXCEPTION                   ")
                sql.Append("    WHEN OTHERS                   ")
                sql.Append("    THEN               ")
                sql.Append("        v_err_code := SQLCODE;                   ")
                sql.Append("        v_err_msg := SUBSTR (SQLERRM, 1, 200);                 ")
                sql.Append("        RAISE_APPLICATION_ERROR (-20000, v_err_msg);         ")
                sql.Append("END; ")
                ' The finished Oracle text moves into str so that both branches share the
                ' execution step.
                str = sql.ToString()
            Else
                ' The procedure is dropped first because the SQL Server text uses plain CREATE.
                If CheckStoredProcedureExists("VSTL_REPEXCPNewAcOpeningSubJointName") Then
                    DropStoredProcedure("VSTL_REPEXCPNewAcOpeningSubJointName")
                End If

                ' When @ExceptionReport is 1, the account range ends in " and ", and the branch
                ' condition or 1=1 is always appended after it. The SQL Server filter is therefore
                ' the account range combined with the branch range. For example, accounts 100 to
                ' 200 with @TOBranchCode 9999 give "acno between 100 and 200 and 1=1". STR pads
                ' account numbers to a width of 13.
                str = " Create PROCEDURE [dbo].[VSTL_REPEXCPNewAcOpeningSubJointName] " & vbCrLf & _
                      " ( " & vbCrLf & _
                      " 	@ExceptionReport	TinyInt," & vbCrLf & _
                      " 	@BranchCode SMALLINT, " & vbCrLf & _
                      " 	@ShowSecondDate	TinyInt, " & vbCrLf & _
                      " 	@ByteReportType	SMALLINT, " & vbCrLf & _
                      " 	@StAcno	Numeric(15), " & vbCrLf & _
                      " 	@EnAcno	Numeric(15), " & vbCrLf & _
                      "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                      " ) " & vbCrLf & _
                      " AS " & vbCrLf & _
                      " Declare @strSql nvarchar(4000) " & vbCrLf & _
                      " SET NOCOUNT ON;  " & vbCrLf & _
                      " BEGIN TRY " & vbCrLf & _
                      "             BEGIN " & vbCrLf & _
                      " 			set @strSql  = ' select branchcode,acno, name, birthdate  ' " & vbCrLf & _
                      " 			if @ShowSecondDate = 1 " & vbCrLf & _
                      "             Begin " & vbCrLf & _
                      " 					if @ByteReportType <> 2  " & vbCrLf & _
                      "             Begin " & vbCrLf & _
                      " 						set @strSql = @strSql + ' , (Select regionDate From RegionDateMSt where Englishdate = birthdate ) as obirthdate' " & vbCrLf & _
                      "             End " & vbCrLf & _
                      "             End " & vbCrLf & _
                      "             Else " & vbCrLf & _
                      "                 Begin " & vbCrLf & _
                      " 						set @strSql = @strSql + ' , Null as obirthdate ' " & vbCrLf & _
                      "                 End " & vbCrLf & _
                      " 			if @ExceptionReport = 1 " & vbCrLf & _
                      "             Begin " & vbCrLf & _
                      " 						Set @strSql = @strSql + ' from jointnames  where acno between ' + str(@StAcno,13) + '  and ' + str(@EnAcno,13) + ' and ' " & vbCrLf & _
                      "             End " & vbCrLf & _
                      "                 Else " & vbCrLf & _
                      " 						Set @strSql = @strSql + ' from jointnames  where ' " & vbCrLf & _
                      " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                      "             Begin " & vbCrLf & _
                      " 				set @strSql = @strSql + ' branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                      "             End " & vbCrLf & _
                      "             else set @strSql = @strSql + ' 1=1 ' " & vbCrLf & _
                      " 				set @strSql = @strSql + ' order by branchcode,auto ' " & vbCrLf & _
                      " 		Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                      "             End " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      "             Return 1 " & vbCrLf & _
                      "         End Try " & vbCrLf & _
                      " BEGIN CATCH " & vbCrLf & _
                      " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                      " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                      " 	DECLARE @ErrorState INT; " & vbCrLf & _
                      " 	SET NOCOUNT OFF; " & vbCrLf & _
                      " 	SELECT  " & vbCrLf & _
                      "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                      "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                      "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                      " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                      "             Return 0 " & vbCrLf & _
                      " END CATCH " & vbCrLf
            End If
            ' Runs whichever text was built, with the line breaks removed.
            ExecuteQuery(str.Replace(vbCrLf, ""), True, 180)
            ' True only means that ExecuteQuery did not throw.
            Return True
        Catch ex As Exception
            ' The exception is discarded, so the caller only learns that installation failed.
            Return False
        End Try
    End Function

End Class
