' Builds and installs the database procedures behind four exception reports: stop payments placed,
' stop payments reversed, minors reaching majority and customer information changes. Each public
' function picks Oracle or SQL Server text from DBType and builds a CREATE PROCEDURE statement as
' a string. It passes that statement to ExecuteQuery and turns any thrown exception into a False
' return. On SQL Server an existing procedure is first removed through CheckStoredProcedureExists
' and DropStoredProcedure, while the Oracle text relies on CREATE OR REPLACE. Each generated
' procedure assembles its SELECT at run time: Oracle opens it into the io_CV1 ref cursor and SQL
' Server runs it with SP_ExecuteSQL. A TOBranchCode of 9999 leaves out the branch filter in every
' one of them.
Imports Solroza.Banking.CBS.Enums
Partial Public Class dExceptionalProcedure
    Inherits DataCommon

#Region "Create Stored Procedure For Exceptional Report"

#Region "Stop Payment Instructions"

    ''' <summary>
    ''' Builds LANVOVEX_REPEXCPPAYMENTINSTRECV for the current DBType and runs the DDL. It returns
    ''' False on any exception and discards the error detail, so a False result does not say which
    ''' step failed.
    ''' </summary>
    Public Function CreateStopPaymentRecvStoredProc() As Boolean
        ' The builder is filled only on the Oracle path; the SQL Server path assigns strQuery
        ' directly from one concatenated literal.
        Dim strStpPayRecvSP As New System.Text.StringBuilder
        Try
            Dim strQuery As String
            ' Only Oracle is tested here, so any other DBType value gets the SQL Server dialect
            ' from the Else branch.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' CREATE OR REPLACE overwrites an existing Oracle procedure in place, which is why
                ' this branch does no existence check or drop. The builder adds no separators, so
                ' each fragment keeps its own leading and trailing spaces; removing one would glue
                ' two SQL tokens together.
                strStpPayRecvSP.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPPAYMENTINSTRECV  ")
                strStpPayRecvSP.Append(" (  ")
                strStpPayRecvSP.Append("    p_BranchCode        IN  NUMBER,  ")
                strStpPayRecvSP.Append("    p_WorkingDate       IN  DATE,  ")
                strStpPayRecvSP.Append("    p_ShowSecondDate    IN  NUMBER,  ")
                strStpPayRecvSP.Append("    p_ByteReportType    IN  NUMBER,  ")
                strStpPayRecvSP.Append("    p_TOBranchCode      IN  NUMBER, ")
                ' The procedure returns its rows only by opening this cursor, so Oracle callers
                ' must bind a ref cursor parameter in this last position after the five inputs.
                strStpPayRecvSP.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                strStpPayRecvSP.Append(") ")
                strStpPayRecvSP.Append("AS ")
                ' The assembled SELECT, including the optional date columns and branch filter,
                ' must fit in these 8000 characters, or the concatenation fails at run time and
                ' reaches the handler below.
                strStpPayRecvSP.Append("   v_strsql     VARCHAR2 (8000); ")
                strStpPayRecvSP.Append("   v_err_code   NUMBER; ")
                strStpPayRecvSP.Append("   v_err_msg    VARCHAR2 (200); ")
                strStpPayRecvSP.Append("BEGIN   ")
                strStpPayRecvSP.Append("   BEGIN       ")

                ' Base list of 15 columns. sp.acno is returned twice, the second time under the
                ' alias macno.
                strStpPayRecvSP.Append("        v_strsql  :=  'select sp.acno,sp.chequenumber,sp.pages,sp.instructiondate,sp.stoppaydate,   ")
                strStpPayRecvSP.Append("             sp.stoppaytime,sp.amount,a.alphacode as mactype, sp.acno macno,b.name,   ")
                strStpPayRecvSP.Append("             sp.stopcharges as charges, op.alphacode as opr,spr.alphacode as sup,a.CurrencyCode,sp.branchcode ';  ")

                ' Column shape: when p_ByteReportType is 2, neither IF adds anything and the
                ' cursor has 15 columns. Otherwise it gets two more, oinstructiondate and
                ' ostoppaydate. These come from RegionDateMst lookups when p_ShowSecondDate is 1
                ' and are blank for any other value. For example, ShowSecondDate 0 with ReportType
                ' 1 gives 17 columns, the last two empty.
                strStpPayRecvSP.Append("        IF p_ShowSecondDate=1 THEN   ")
                strStpPayRecvSP.Append("           IF p_ByteReportType<>2 THEN   ")
                ' Each scalar subquery must match at most one RegionDateMst row per date. A date
                ' with no entry yields NULL in that column instead of dropping the row.
                strStpPayRecvSP.Append("                v_strsql := v_strsql || ' , (Select RegionDate From RegionDateMst where Englishdate = sp.instructiondate) as oinstructiondate   ")
                strStpPayRecvSP.Append("                                     , (Select RegionDate From RegionDateMst where Englishdate = sp.stoppaydate) as ostoppaydate ' ; ")
                strStpPayRecvSP.Append("           END IF;  ")
                strStpPayRecvSP.Append("        END IF;  ")
                strStpPayRecvSP.Append("        IF p_ShowSecondDate<>1 THEN   ")
                strStpPayRecvSP.Append("           IF p_ByteReportType<>2 THEN  ")
                ' The doubled quotes in the PL/SQL literal become a single pair in the built SQL,
                ' an empty string literal, which Oracle treats as NULL.
                strStpPayRecvSP.Append("                v_strsql := v_strsql || ', '''' as oinstructiondate , '''' as ostoppaydate';  ")
                strStpPayRecvSP.Append("           END IF;  ")
                strStpPayRecvSP.Append("        END IF; ")

                strStpPayRecvSP.Append("         ")
                ' The joins are written as a comma list, with every join condition in the WHERE
                ' clause. users appears twice: once for the operator who recorded the stop and
                ' once for the supervisor.
                strStpPayRecvSP.Append("        v_strsql := v_strsql || ' from stoppayment sp ,accounttype a   ")
                strStpPayRecvSP.Append("           ,accountmaster m,accounts b,users op,users spr   ")
                strStpPayRecvSP.Append("           Where sp.acno = b.acno And b.AcType = a.Code  ")
                strStpPayRecvSP.Append("           And sp.Operator = op.Code and a.CurrencyCode = b.CurrencyCode   ")
                strStpPayRecvSP.Append("           And sp.Supervisor = spr.Code  and sp.acno = m.acno and   ")
                ' Row filter: status NULL or 0, authorised 1, and not both a reversal date and a
                ' reversal supervisor set. A stop carrying both is left to the reversal report.
                strStpPayRecvSP.Append("           NVL(sp.status,0)=0 and (sp.reversaldate is null or sp.reversalsupervisor is null)   ")
                ' The working date is rendered by TO_CHAR as a quoted dd-MON-yyyy text literal,
                ' which drops any time part. Matching StoppayDate then depends on Oracle
                ' converting that text back to a date under the session's date format.
                strStpPayRecvSP.Append("           and sp.authorised=1 and sp.StoppayDate=''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''  ';  ")

                strStpPayRecvSP.Append("         ")

                ' A to-code of 9999 adds no branch clause, so every branch is listed. Otherwise
                ' BETWEEN is inclusive: 3 and 7 keep branches 3 through 7, and a from-code above
                ' the to-code returns no rows.
                strStpPayRecvSP.Append("        IF p_TOBranchCode <> 9999 THEN   ")
                strStpPayRecvSP.Append("            v_strsql := v_strsql || ' and sp.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                strStpPayRecvSP.Append("        END IF;  ")
                strStpPayRecvSP.Append("              ")

                ' ORDER BY has to be the last fragment, after the optional branch filter, because
                ' it must follow every WHERE condition.
                strStpPayRecvSP.Append("        v_strsql := v_strsql || ' order by sp.branchcode ';  ")

                ' OPEN FOR parses and runs the built text at this point, so an error in the
                ' assembled query surfaces here and goes to the handler below.
                strStpPayRecvSP.Append("        OPEN  io_CV1 FOR v_strsql;  ")

                ' Run-time errors are re-raised as ORA-20000 with SQLERRM cut to 200 characters,
                ' so the caller sees the message but not the original error number. This handler
                ' does not apply while the CREATE statement itself is being compiled.
                strStpPayRecvSP.Append("   EXCEPTION ")
                strStpPayRecvSP.Append("      WHEN OTHERS ")
                strStpPayRecvSP.Append("      THEN ")
                strStpPayRecvSP.Append("         v_err_code := SQLCODE; ")
                strStpPayRecvSP.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strStpPayRecvSP.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strStpPayRecvSP.Append("   END; ")
                strStpPayRecvSP.Append("END; ")
                ' The Oracle text contains no vbCrLf, so the Replace before execution leaves it
                ' unchanged.
                strQuery = strStpPayRecvSP.ToString()
            Else
                ' SQL Server's CREATE PROCEDURE fails if the name already exists, so the old
                ' procedure is dropped first. If the create below then throws, no procedure of
                ' this name remains.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPPAYMENTINSTRECV") Then
                    Me.DropStoredProcedure("LANVOVEX_REPEXCPPAYMENTINSTRECV")
                End If
                ' vbCrLf is placed between lines for readability only and is stripped before
                ' execution, so each line keeps a leading space or tab to stop words from merging.
                ' str(@BranchCode,4) right-justifies in four characters (12 becomes two spaces
                ' then 12), and convert style 101 renders the working date as mm/dd/yyyy without
                ' its time. Rows come back as the SP_ExecuteSQL result set, and the procedure
                ' returns 1, or 0 after RAISERROR passes on the original message, severity and
                ' state.
                strQuery = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPPAYMENTINSTRECV] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                    " 	@WorkingDate DATETIME, " & vbCrLf & _
                    " 	@ShowSecondDate INT, " & vbCrLf & _
                    " 	@ByteReportType  INT , " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " 	BEGIN " & vbCrLf & _
                    " 			SET @StrSql='select sp.acno,sp.chequenumber,sp.pages,sp.instructiondate,sp.stoppaydate,  " & vbCrLf & _
                    " 					sp.stoppaytime,sp.amount,a.alphacode as mactype, sp.acno macno,b.name,  " & vbCrLf & _
                    " 					sp.stopcharges as charges, op.alphacode as opr,spr.alphacode as sup,a.CurrencyCode,sp.branchcode ' " & vbCrLf & _
                    " 				if @ShowSecondDate=1  " & vbCrLf & _
                    " 					begin " & vbCrLf & _
                    " 						if @ByteReportType<>2  " & vbCrLf & _
                    " 							begin " & vbCrLf & _
                    " 								set @StrSql=@StrSql + ' , (Select RegionDate From RegionDateMst where Englishdate = sp.instructiondate) as oinstructiondate  " & vbCrLf & _
                    " 										, (Select RegionDate From RegionDateMst where Englishdate = sp.stoppaydate) as ostoppaydate ' " & vbCrLf & _
                    " 							end " & vbCrLf & _
                    " 					end " & vbCrLf & _
                    " 			if  @ShowSecondDate<>1  " & vbCrLf & _
                    " 				begin " & vbCrLf & _
                    " 					if @ByteReportType<>2 " & vbCrLf & _
                    " 						begin " & vbCrLf & _
                    " 							set @StrSql=@StrSql + ', '''' as oinstructiondate , '''' as ostoppaydate' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    " 				end " & vbCrLf & _
                    " 			set @StrSql=@StrSql + ' from stoppayment sp ,accounttype a  " & vbCrLf & _
                    " 		 						  ,accountmaster m,accounts b,users op,users spr  " & vbCrLf & _
                    " 								  Where sp.acno = b.acno And b.AcType = a.Code " & vbCrLf & _
                    " 								  And sp.Operator = op.Code and a.CurrencyCode = b.CurrencyCode  " & vbCrLf & _
                    " 								  And sp.Supervisor = spr.Code  and sp.acno = m.acno and  " & vbCrLf & _
                    " 								  IsNull(sp.status,0)=0 and (sp.reversaldate is null or sp.reversalsupervisor is null)  " & vbCrLf & _
                    " 								  and sp.authorised=1 and sp.StoppayDate=''' + convert(varchar(10),@WORKINGDATE,101) + '''  ' " & vbCrLf & _
                    " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                    " 						Begin " & vbCrLf & _
                    " 							set @strSql = @strSql + ' and sp.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    "             set @strSql = @strSql + ' order by sp.branchcode ' " & vbCrLf & _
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
                    " 	Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If
            ' Flattens the SQL Server text to one line before it is executed.
            Me.ExecuteQuery(strQuery.Replace(vbCrLf, ""), True, 180)
            ' True only means ExecuteQuery returned without throwing; the generated query is not
            ' run here.
            Return True
        Catch ex As Exception
            ' The exception object is discarded, so callers see only False.
            Return False
        End Try
    End Function

#End Region

#Region "Stop Payment Reversal"

    ''' <summary>
    ''' Builds LANVOVEX_REPEXCPPAYMENTREVERSAL for the current DBType. It shares the column,
    ''' branch-range and error rules of the stop-payment-received procedure and also returns False
    ''' on any exception.
    ''' </summary>
    Public Function CreateStopPaymentReversalStoredProc() As Boolean
        ' As in the received procedure, this builder is used only for the Oracle text.
        Dim strStopPayReverseSP As New System.Text.StringBuilder
        Try
            Dim strQuery As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Same construction rules as the received procedure: fragments carry their own
                ' spacing, and CREATE OR REPLACE stands in for the drop that the SQL Server branch
                ' performs.
                strStopPayReverseSP.Append(" CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPPAYMENTREVERSAL  ")
                strStopPayReverseSP.Append(" (  ")
                strStopPayReverseSP.Append("    p_BranchCode            IN  NUMBER,  ")
                strStopPayReverseSP.Append("    p_WorkingDate           IN  DATE,  ")
                strStopPayReverseSP.Append("    p_ShowSecondDate        IN  NUMBER,  ")
                strStopPayReverseSP.Append("    p_ByteReportType        IN  NUMBER,  ")
                strStopPayReverseSP.Append("    p_StopPayReversalChg    IN  NUMBER,  ")
                strStopPayReverseSP.Append("    p_TOBranchCode          IN  NUMBER, ")
                ' Results again come back through io_CV1, which now follows six inputs, including
                ' p_StopPayReversalChg.
                strStopPayReverseSP.Append("    io_CV1 IN OUT SYS_REFCURSOR ")
                strStopPayReverseSP.Append(") ")
                strStopPayReverseSP.Append("AS ")
                strStopPayReverseSP.Append("   v_strsql     VARCHAR2 (8000); ")
                strStopPayReverseSP.Append("   v_err_code   NUMBER; ")
                strStopPayReverseSP.Append("   v_err_msg    VARCHAR2 (200); ")
                strStopPayReverseSP.Append("BEGIN   ")
                strStopPayReverseSP.Append("   BEGIN       ")
                ' This column list starts with sp.branchcode. It adds the reversal date and time,
                ' and it returns two user pairs: operator and supervisor, and opr and sup for the
                ' reversal.
                strStopPayReverseSP.Append("        v_strsql  :=  'select sp.branchcode,sp.acno,sp.chequenumber,sp.pages,sp.stoppaydate,sp.stoppaytime,   ")
                strStopPayReverseSP.Append("             op.alphacode as operator,spr.alphacode as supervisor,sp.reversaldate,sp.reversaltime,  ")
                strStopPayReverseSP.Append("             a.alphacode as mactype, sp.acno as macno,b.name ,   ")
                ' charges is a correlated subquery that sums amount over every dailytransactions
                ' row of the account with status NULL or 0 and the given voucher type. It is not
                ' limited to the working date, and it returns NULL when no row matches.
                strStopPayReverseSP.Append("             (select sum(amount) from dailytransactions dt where dt.acno=sp.acno  and NVL(dt.status,0)=0   ")
                ' p_StopPayReversalChg is concatenated into the text as a bare number, so a value
                ' of 45 produces vouchertype=45 in the built query.
                strStopPayReverseSP.Append("             and vouchertype=' || p_StopPayReversalChg || ') as charges,revop.alphacode as opr,revsp.alphacode as sup,a.CurrencyCode';   ")
                strStopPayReverseSP.Append("         ")

                ' Same column-shape rule as the received report. When p_ByteReportType is not 2,
                ' the added pair is ostoppaydate and oreversaldate, from RegionDateMst lookups or
                ' blank.
                strStopPayReverseSP.Append("        IF p_ShowSecondDate=1 THEN   ")
                strStopPayReverseSP.Append("            IF p_ByteReportType<>2 THEN   ")
                strStopPayReverseSP.Append("                v_strsql := v_strsql || ' , (Select Regiondate From regionDateMst where EnglishDate = sp.stoppaydate) as ostoppaydate  ")
                strStopPayReverseSP.Append("                        , (Select Regiondate From regionDateMst where EnglishDate = sp.reversaldate) as oreversaldate';  ")
                strStopPayReverseSP.Append("            END IF;  ")
                strStopPayReverseSP.Append("        END IF; ")
                strStopPayReverseSP.Append("              ")
                strStopPayReverseSP.Append("        IF p_ShowSecondDate<>1 THEN   ")
                strStopPayReverseSP.Append("            IF p_ByteReportType<>2 THEN  ")
                strStopPayReverseSP.Append("                v_strsql := v_strsql || ', '''' as ostoppaydate , '''' as oreversaldate';  ")
                strStopPayReverseSP.Append("            END IF;  ")
                strStopPayReverseSP.Append("        END IF;  ")
                strStopPayReverseSP.Append("              ")
                ' users is joined four times: op and spr through the account's operator and
                ' supervisor codes, revop and revsp through the stop's reversal operator and
                ' reversal supervisor.
                strStopPayReverseSP.Append("        v_strsql := v_strsql || ' from stoppayment sp ,accounttype a ,accounts b,accountmaster m,  users op,users spr,  ")
                strStopPayReverseSP.Append("             users revop, users revsp  Where sp.acno = m.acno And sp.acno = b.acno And  ")
                strStopPayReverseSP.Append("             a.Code = b.AcType and a.CurrencyCode = b.CurrencyCode  and b.acno=m.acno  and  ")
                strStopPayReverseSP.Append("             b.operator=op.code and b.supervisor=spr.code  and sp.reversaloperator = revop.code  ")
                ' Only stops whose status is 1 are selected, the counterpart of the status-0
                ' filter in the received report. Because reversaloperator and reversalsupervisor
                ' are inner joins, a reversal missing either user does not appear.
                strStopPayReverseSP.Append("             and sp.reversalsupervisor = revsp.code  and NVL(sp.status,0)=1 and sp.authorised=1   ")
                ' The day is matched on reversaldate rather than stoppaydate, with the same
                ' TO_CHAR text-literal conversion and loss of the time part.
                strStopPayReverseSP.Append("             and sp.reversaldate=''' || to_char(p_WorkingDate,'dd-MON-yyyy') || '''  ';  ")

                strStopPayReverseSP.Append("              ")
                ' Same 9999 rule and inclusive BETWEEN range as the received report.
                strStopPayReverseSP.Append("        IF p_TOBranchCode <> 9999 THEN ")
                strStopPayReverseSP.Append("            v_strsql := v_strsql || ' and sp.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  ")
                strStopPayReverseSP.Append("        END IF;  ")
                ' The internal spaces in this fragment are harmless; what matters is that it comes
                ' after every condition.
                strStopPayReverseSP.Append("        v_strsql := v_strsql || ' Order by     sp.branchcode ';  ")

                ' The built query runs only here, so a bad voucher-type value or an oversized
                ' statement fails at this point and is re-raised by the handler.
                strStopPayReverseSP.Append("        OPEN  io_CV1 FOR v_strsql;  ")

                strStopPayReverseSP.Append("   EXCEPTION ")
                strStopPayReverseSP.Append("      WHEN OTHERS ")
                strStopPayReverseSP.Append("      THEN ")
                strStopPayReverseSP.Append("         v_err_code := SQLCODE; ")
                strStopPayReverseSP.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                strStopPayReverseSP.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                strStopPayReverseSP.Append("   END; ")
                strStopPayReverseSP.Append("END; ")
                ' As before, the Oracle string carries no line breaks for the later Replace to
                ' remove.
                strQuery = strStopPayReverseSP.ToString()
            Else
                ' The drop comes before the create for the same reason as in the received
                ' procedure, and the same window applies if the create fails.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPPAYMENTREVERSAL") Then
                    Me.DropStoredProcedure("LANVOVEX_REPEXCPPAYMENTREVERSAL")
                End If
                ' str(@StopPayReversalChg) uses the default width of 10, so 45 becomes eight
                ' spaces then 45, still a valid number in the built condition. The Order by
                ' fragment has no leading space, so it relies on the preceding date or branch
                ' fragment ending in spaces.
                strQuery = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPPAYMENTREVERSAL] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                    " 	@WorkingDate DATETIME, " & vbCrLf & _
                    " 	@ShowSecondDate INT, " & vbCrLf & _
                    " 	@ByteReportType  INT, " & vbCrLf & _
                    " 	@StopPayReversalChg INT, " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT     " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " 	BEGIN " & vbCrLf & _
                    " 			SET @StrSql='select sp.branchcode,sp.acno,sp.chequenumber,sp.pages,sp.stoppaydate,sp.stoppaytime,  " & vbCrLf & _
                    " 					op.alphacode as operator,spr.alphacode as supervisor,sp.reversaldate,sp.reversaltime, " & vbCrLf & _
                    " 					a.alphacode as mactype, sp.acno as macno,b.name ,  " & vbCrLf & _
                    " 					(select sum(amount) from dailytransactions dt where dt.acno=sp.acno  and IsNull(dt.status,0)=0  " & vbCrLf & _
                    " 					and vouchertype='+ str(@StopPayReversalChg) +') as charges,revop.alphacode as opr,revsp.alphacode as sup,a.CurrencyCode'  " & vbCrLf & _
                    " 				if @ShowSecondDate=1  " & vbCrLf & _
                    " 					begin " & vbCrLf & _
                    " 						if @ByteReportType<>2  " & vbCrLf & _
                    " 							begin " & vbCrLf & _
                    " 								set @StrSql=@StrSql + ' , (Select Regiondate From regionDateMst where EnglishDate = sp.stoppaydate) as ostoppaydate " & vbCrLf & _
                    " 														, (Select Regiondate From regionDateMst where EnglishDate = sp.reversaldate) as oreversaldate' " & vbCrLf & _
                    " 							end " & vbCrLf & _
                    " 					end " & vbCrLf & _
                    " 			if  @ShowSecondDate<>1  " & vbCrLf & _
                    " 				begin " & vbCrLf & _
                    " 					if @ByteReportType<>2 " & vbCrLf & _
                    " 						begin " & vbCrLf & _
                    " 							set @StrSql=@StrSql + ', '''' as ostoppaydate , '''' as oreversaldate' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    " 				end " & vbCrLf & _
                    " 			set @StrSql=@StrSql + ' from stoppayment sp ,accounttype a ,accounts b,accountmaster m,  users op,users spr, " & vbCrLf & _
                    " 								users revop, users revsp  Where sp.acno = m.acno And sp.acno = b.acno And " & vbCrLf & _
                    " 								a.Code = b.AcType and a.CurrencyCode = b.CurrencyCode  and b.acno=m.acno  and " & vbCrLf & _
                    " 								b.operator=op.code and b.supervisor=spr.code  and sp.reversaloperator = revop.code " & vbCrLf & _
                    " 								and sp.reversalsupervisor = revsp.code  and IsNull(sp.status,0)=1 and sp.authorised=1  " & vbCrLf & _
                    " 								and sp.reversaldate=''' + convert(varchar(10),@WORKINGDATE,101) + '''  ' " & vbCrLf & _
                    " 			if @TOBranchCode <> 9999  " & vbCrLf & _
                    " 						Begin " & vbCrLf & _
                    " 							set @strSql = @strSql + ' and sp.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    "         set @strSql = @strSql + 'Order by 	sp.branchcode ' " & vbCrLf & _
                    " 						Execute SP_ExecuteSQL @strSql " & vbCrLf & _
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
                    " 	Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If
            ' Same flattening and execution step as the received procedure.
            Me.ExecuteQuery(strQuery.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Any failure in the drop, the existence check or the create ends here as a plain
            ' False.
            Return False
        End Try
    End Function


#End Region


#Region "Minors Attain Majority"
    ''' <summary>
    ''' Builds LANVOVEX_REPEXCPMINOTATTNMAJOR, listing customers flagged minor = 1 whose eighteenth
    ''' birthday falls on the working date or the next day. It returns False on any exception.
    ''' </summary>
    Public Function CreateMinorAttnMajorStoredProc() As Boolean
        ' This function uses a plain string rather than a StringBuilder, and the Oracle text is
        ' one continued concatenation.
        Try
            Dim strMinorPrc As String
            ' As above, every non-Oracle DBType is given the SQL Server text.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' ADD_MONTHS with -18*12 steps back 216 months, and the query matches birthdate on
                ' that day or the day after it. For a working date on the 10th, births on the 10th
                ' or 11th of the same month 18 years earlier are listed, so tomorrow's birthday is
                ' reported a day early. For a last day of the month, ADD_MONTHS returns the last
                ' day of the target month, which can fall on a different day from SQL Server's
                ' dateadd. The branch filter is appended after the closing parenthesis, so it
                ' applies to both birthdate alternatives. This Oracle query adds no ORDER BY.
                strMinorPrc = " Create Or Replace PROCEDURE LANVOVEX_REPEXCPMINOTATTNMAJOR  (  " & _
                    "	p_BranchCode IN NUMBER,  " & _
                    "	p_WorkingDate IN DATE,    " & _
                    "p_TOBranchCode IN NUMBER,  " & _
                    "io_CV1 IN OUT SYS_REFCURSOR  " & _
                    "	)  " & _
                    "AS   " & _
                    "v_strSql varchar(2000);  " & _
                    "v_err_msg VARCHAR2 (200);  " & _
                    "v_err_code   NUMBER;  " & _
                    "BEGIN  " & _
                    "	BEGIN  " & _
                    "		v_strSql  :=  'select c.code,m.acno as acc,c.name, c.birthdate, op.alphacode as opr,  " & _
                    "			sp.alphacode as spr,ac.BranchCode,at.AlphaCode, at.CurrencyCode   " & _
                    "			from customer c, accountmaster m, accounts ac, users op, users sp,Accounttype at  " & _
                    "			Where c.Code = ac.CustomerNumber And at.code = ac.Actype And m.acno = ac.acno And  " & _
                    "			ac.Operator = op.Code And  ac.CurrencyCode  = at.CurrencyCode and    " & _
                    "			ac.supervisor = sp.code and c.minor = 1 and (birthdate = ''' || TO_CHAR(ADD_MONTHS(p_workingDate, - 18 * 12), 'DD-MON-YYYY') || '''  " & _
                    "			 or birthdate =''' || TO_CHAR(ADD_MONTHS(p_workingDate,-18*12) + 1, 'DD-MON-YYYY') || ''' )';   " & _
                    "		IF p_TOBranchCode <> 9999 THEN  " & _
                    "			v_strSql  :=  v_strSql || ' and ac.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';  " & _
                    "		END IF;  " & _
                    "	    OPEN io_CV1 For v_strSql;   END;  EXCEPTION  " & _
                    "		WHEN OTHERS  " & _
                    "	    THEN  " & _
                    "	    v_err_code := SQLCODE;        " & _
                    "v_err_msg := SUBSTR (SQLERRM, 1, 200);        " & _
                    "RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " & _
                    "END; "
            Else
                ' The existing SQL Server procedure is dropped before the create, for the same
                ' reason as the stop-payment procedures.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPMINOTATTNMAJOR") Then
                    Me.DropStoredProcedure("LANVOVEX_REPEXCPMINOTATTNMAJOR")
                End If
                ' dateadd(year,-18,...) gives the first birthdate and dateadd(day,1,...) the next
                ' day. Both are rendered in style 101 as mm/dd/yyyy strings inside the built
                ' query. Unlike the Oracle text, this version sorts by branch and then account
                ' number, and the ORDER BY is added after the optional branch range.
                strMinorPrc = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPMINOTATTNMAJOR] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                    " 	@WorkingDate DATETIME, " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                    " 	) " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " 	BEGIN " & vbCrLf & _
                    " 				set @strSql='select c.code,m.acno as acc,c.name, c.birthdate, op.alphacode as opr,  " & vbCrLf & _
                    " 							 sp.alphacode as spr,ac.BranchCode,at.AlphaCode, at.CurrencyCode  " & vbCrLf & _
                    " 							 from customer c, accountmaster m, accounts ac, users op, users sp,Accounttype at " & vbCrLf & _
                    " 							 Where c.Code = ac.CustomerNumber And at.code = ac.Actype And m.acno = ac.acno And " & vbCrLf & _
                    " 							 ac.Operator = op.Code And  ac.CurrencyCode  = at.CurrencyCode and   " & vbCrLf & _
                    " 							 ac.supervisor = sp.code and c.minor = 1 and (birthdate = ''' + convert(varchar(10),dateadd(year,-18,@workingDate),101) + '''  " & vbCrLf & _
                    " 							 or birthdate =''' + convert(varchar(10),dateadd(day,1,dateadd(year,-18,@workingDate)),101) + ''' )' " & vbCrLf & _
                    " 					if @TOBranchCode <> 9999  " & vbCrLf & _
                    " 						Begin " & vbCrLf & _
                    " 							set @strSql = @strSql + ' and ac.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    "                 set @strSql = @strSql + ' order by ac.branchcode,m.acno '   " & vbCrLf & _
                    " 						Execute SP_ExecuteSQL @strSql " & vbCrLf & _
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
                    " 	Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If

            ' The Oracle text contains no vbCrLf, so only the SQL Server text is altered by the
            ' Replace before execution.
            Me.ExecuteQuery(strMinorPrc.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Failures are reported only as False, as in the other builders.
            Return False
        End Try
    End Function
#End Region


#Region "Customer Info Change"
    ''' <summary>
    ''' Builds LANVOVEX_REPEXCPCUSTINFOCHG, listing change-history rows recorded on the working
    ''' date.
    ''' </summary>
    Public Function CreateCustInfoChgStoredProc() As Boolean

        ' The string is declared outside the Try and is left unassigned unless one of the two
        ' DBType branches below sets it.
        Dim strCustInfoChg As String
        Try

            ' This builder tests explicitly for SQLServer in the second branch. For any other
            ' DBType, strCustInfoChg stays Nothing, the Replace call below throws
            ' NullReferenceException, and the function returns False without executing anything.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Change rows are joined to tableandfieldnames for the table and field names and
                ' to customer through b.acno = c.code. Only customers with status other than 9
                ' (NULL counts as 0) and authorised 0 are kept. alphacode and currencyCode are
                ' returned as empty string literals, which Oracle treats as NULL. The branch range
                ' is appended before the date condition, and ORDER BY travels with the date
                ' condition in the last fragment.
                strCustInfoChg = "CREATE OR REPLACE PROCEDURE LANVOVEX_REPEXCPCUSTINFOCHG  " & _
                    "(P_BranchCode IN Number , P_WorkingDate IN Date ,  " & _
                    "P_TOBranchCode IN Number,  " & _
                    "io_CV1 IN OUT SYS_REFCURSOR   ) " & _
                    "AS  " & _
                    "v_strSql VARCHAR (8000);  " & _
                    "v_err_code   NUMBER;  " & _
                    "v_err_msg    VARCHAR2 (200);  " & _
                    "BEGIN  " & _
                    "BEGIN  " & _
                    "v_strSql  :=  ' select a.tablename, a.fieldname, b.branchcode, c.code as customernumber,   " & _
                    "b.acno, b.depositnumber,  " & _
                    "b.OldDesc as OldValue, b.NewDesc as NewValue, opr.alphacode opr,  " & _
                    "spr.alphacode spr,b.corrdate,c.name as partyname,'''' as alphacode,'''' as currencyCode   " & _
                    "from tableandfieldnames a, changehistory b, customer c, users opr, users spr    " & _
                    "Where(a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode And b.acno = c.code)  " & _
                    "and b.operator = opr.code  " & _
                    "and b.supervisor = spr.code and nvl(c.status,0)<>9 and    " & _
                    "c.authorised = 0 ';   " & _
                    "If P_TOBranchCode <> 9999 Then  " & _
                    "v_strSql  :=  v_strSql || ' and b.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' ';  " & _
                    "END IF;       " & _
                    "v_strSql  :=  v_strSql || ' and b.corrdate = ''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || '''  and b.acno = c.code  ORDER BY b.branchcode,corrdate ';   " & _
                    "OPEN io_CV1 FOR v_strSql;  " & _
                    "Exception  " & _
                    "WHEN OTHERS  " & _
                    "THEN  " & _
                    "v_err_code := SQLCODE;  " & _
                    "v_err_msg := SUBSTR (SQLERRM, 1, 200);  " & _
                    "RAISE_APPLICATION_ERROR (-20000, v_err_msg);  " & _
                    "END;  " & _
                    "END;"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Dropping first is required because SQL Server's CREATE PROCEDURE fails when the
                ' name already exists.
                If CheckStoredProcedureExists("LANVOVEX_REPEXCPCUSTINFOCHG") Then
                    Me.DropStoredProcedure("LANVOVEX_REPEXCPCUSTINFOCHG")
                End If
                ' Same layout as the Oracle query, with str(...,4) for branch codes and convert
                ' style 101 for the correction date, which drops any time part before the compare.
                strCustInfoChg = " Create PROCEDURE [dbo].[LANVOVEX_REPEXCPCUSTINFOCHG] " & vbCrLf & _
                    " ( " & vbCrLf & _
                    " 	@BranchCode SMALLINT, " & vbCrLf & _
                    " 	@WorkingDate DATETIME , " & vbCrLf & _
                    "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                    " ) " & vbCrLf & _
                    " AS  " & vbCrLf & _
                    " Declare @strSql nvarchar(4000) " & vbCrLf & _
                    " SET NOCOUNT ON; " & vbCrLf & _
                    " BEGIN TRY " & vbCrLf & _
                    " 	BEGIN " & vbCrLf & _
                    " 				set @strSql=' select a.tablename, a.fieldname, b.branchcode, c.code as customernumber,  " & vbCrLf & _
                    " 							b.acno, b.depositnumber,  b.OldDesc as OldValue, b.NewDesc as NewValue, opr.alphacode opr, " & vbCrLf & _
                    " 							spr.alphacode spr,b.corrdate,c.name as partyname,'''' as alphacode,'''' as currencyCode " & vbCrLf & _
                    " 							from tableandfieldnames a, changehistory b, customer c, users opr, users spr  " & vbCrLf & _
                    " 							Where a.tablenumber = b.tablecode And a.fieldnumber = b.fieldcode and b.acno = c.code " & vbCrLf & _
                    " 							and b.operator = opr.code  and b.supervisor = spr.code and IsNull(c.status,0)<>9 and  " & vbCrLf & _
                    " 							c.authorised =0' " & vbCrLf & _
                    " 					if @TOBranchCode <> 9999  " & vbCrLf & _
                    " 						Begin " & vbCrLf & _
                    " 							set @strSql = @strSql + ' and b.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                    " 						end " & vbCrLf & _
                    " 					set @strSql = @strSql + ' and b.corrdate = ''' + convert(varchar(10),@workingDate,101) + '''  and b.acno = c.code  ORDER BY b.branchcode,corrdate ' " & vbCrLf & _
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
                    " 	Return 0 " & vbCrLf & _
                    " END CATCH " & vbCrLf
            End If

            ' Reached with a Nothing string for an unsupported DBType, in which case the exception
            ' goes straight to the handler below.
            Me.ExecuteQuery(strCustInfoChg.Replace(vbCrLf, ""), True, 180)
            Return True
        Catch ex As Exception
            ' Like the other three builders, any failure here, including an unsupported DBType,
            ' returns False with no error detail.
            Return False
        End Try

    End Function


#End Region

#End Region


End Class
