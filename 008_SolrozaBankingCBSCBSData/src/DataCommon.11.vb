' Rebuilds the SQL Server stored procedure VSTL_REPLCTR, which produces the LCTR report rows, and
' only does so while the bank's system lock is set. CreateLCTRStoredProc reads systemlock from
' bankparameters and stops with a message when it is zero. Otherwise it drops any existing
' procedure of that name, assembles the full CREATE PROCEDURE text in one string, and executes it
' in a single call. When the generated procedure runs, it copies qualifying rows from one monthly
' transaction table into a temp table. It then groups those rows, together with matching
' DailyTransactions rows, into a second temp table tagged with report codes chosen by @rptsel,
' @CRDR and @TrnType. Finally it selects account and customer details for those rows and adds
' forex remittance rows read from the database named by @sForexDB.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Environment
Imports System.Security.AccessControl
Imports System.Transactions
Imports Solroza.Banking.CBS.Utility

Partial Public Class DataCommon

#Region "LCTR Report"

    ''' <summary>
    ''' This function drops and recreates VSTL_REPLCTR. It returns False with a message only when
    ''' the bank is not in day-end mode. Any other failure is passed through LANVOVEXError and thrown,
    ''' so callers must handle both outcomes.
    ''' </summary>
    Public Function CreateLCTRStoredProc(ByRef poutErrMsg As String) As Boolean
        ' Every statement sits inside this Try, so a failure in the lock lookup, the drop or the
        ' final create all reach the same Catch. The lock check is the only way the method can end
        ' normally with False.
        Try
            ' lSysLock starts at 0 because Visual Basic initialises Integer locals to zero. If
            ' bankparameters returns no rows, the value stays 0 and the method reports the day-end
            ' message instead of rebuilding the procedure.
            Dim lSQL As String, lDT As DataTable, lSysLock As Integer

            ' isnull turns a NULL systemlock into 0, so a NULL is handled like an unlocked bank:
            ' NULL becomes 0, and the method returns False with the message. Only the first row of
            ' the result is examined, so any further rows in bankparameters have no effect on the
            ' decision.
            lSQL = "select isnull(systemlock,0) from bankparameters"
            ' The DataTable is used only to read this single flag and is released straight
            ' afterwards. No other query in the method depends on it.
            lDT = OpenDataTable(lSQL, "bankparameters", True)
            ' This guard keeps Rows(0) from being indexed on an empty result, which would throw
            ' and reach the Catch instead of returning the day-end message.
            If lDT.Rows.Count > 0 Then
                ' CInt converts the first column. For example, a stored 1 becomes 1 and allows the
                ' rebuild to go ahead. Because the later test is only "= 0", any non-zero value,
                ' negative ones included, counts as locked. A value CInt cannot convert throws,
                ' and that exception goes to the Catch.
                lSysLock = CInt(lDT.Rows(0).Item(0))
            End If
            ' The table is not used again after the flag has been read.
            lDT = Nothing

            ' This is the precondition for the whole method: the procedure is rebuilt only while
            ' systemlock is non-zero. Returning here leaves any existing VSTL_REPLCTR untouched,
            ' because the drop below runs only after this check has passed.
            If lSysLock = 0 Then
                ' poutErrMsg is assigned only on this path. After a successful rebuild, it still
                ' holds whatever value the caller passed in, so callers should look at the Boolean
                ' result, not at the message.
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If

            'StoredProcedures

            If CheckStoredProcedureExists("VSTL_REPLCTR") Then
                ' The procedure is dropped first because CREATE PROCEDURE fails when an object
                ' with that name already exists. From this point until ExecuteQuery succeeds,
                ' VSTL_REPLCTR does not exist. If the create then throws, the method has to be run
                ' again to put the procedure back.
                DropStoredProcedure("VSTL_REPLCTR")
            End If

            ' The first fragment holds the parameter list and local declarations. Only @Curr and
            ' @sForexDB have defaults, both the empty string, so callers must supply every other
            ' parameter. WITH ENCRYPTION makes SQL Server store the definition encrypted, so its
            ' text cannot be read back from the catalog. @strSql and @strTemp hold the dynamic
            ' statements assembled further down.
            lSQL = " Create PROCEDURE [dbo].[VSTL_REPLCTR] " & vbCrLf _
                   & " ( " & vbCrLf _
                   & " 	@rptsel Int, " & vbCrLf _
                   & " @FDate	DATETIME, " & vbCrLf _
                   & " @TDate	DATETIME, " & vbCrLf _
                   & " @STAmt	Money, " & vbCrLf _
                   & " @EndAmt	Money, " & vbCrLf _
                   & " @FAcNo	Numeric(15), " & vbCrLf _
                   & " @TAcNo	Numeric(15), " & vbCrLf _
                   & " @CRDR Int, " & vbCrLf _
                   & " @TrnType	Int, " & vbCrLf _
                   & " @Curr	varchar(20)='', " & vbCrLf _
                   & " @mWorkingDate	DATETIME, " & vbCrLf _
                   & " @mBranchCode	Int, " & vbCrLf _
                   & " @sForexDB	varchar(50)='', " & vbCrLf _
                   & " @pCustType	int, " & vbCrLf _
                   & " @Terminal	int " & vbCrLf _
                   & " ) " & vbCrLf _
                   & " with ENCRYPTION " & vbCrLf _
                   & " AS " & vbCrLf _
                   & " Declare @strSql varchar(4000) " & vbCrLf _
                   & " Declare @strTemp varchar(4000)  " & vbCrLf _
                   & " Declare	@mCond	varchar(100) " & vbCrLf _
                   & " Declare @strCurrCond	varchar(100) " & vbCrLf _
                   & " Declare @strCurrTemCond	varchar(100)    " & vbCrLf _
                   & " DECLARE @sTableName VARCHAR(100) " & vbCrLf _
                   & " DECLARE @StrFTrnDate VARCHAR(10) " & vbCrLf _
                   & " DECLARE @StrTTrnDate VARCHAR(30) " & vbCrLf
            ' SET NOCOUNT ON stops each insert from sending a row-count message, which leaves the
            ' final SELECT as the result the caller reads. The two temp tables are created in the
            ' procedure's own scope. Local temp tables created there are visible to batches run
            ' through EXEC inside it, which is why the dynamic INSERT strings can write to them,
            ' and they are dropped automatically when the procedure ends.
            lSQL = lSQL _
                   & " SET NOCOUNT ON; " & vbCrLf _
                   & " BEGIN TRY " & vbCrLf _
                   & " 	BEGIN " & vbCrLf _
                   & " 		Create Table #TmpLCTR@Terminal " & vbCrLf _
                   & " 			( " & vbCrLf _
                   & " 				rep varchar(200),acno numeric(15),trnDate	Datetime,CrDR	int,Particulars	varchar(200),Deposit Money " & vbCrLf _
                   & " 			) " & vbCrLf _
                   & "     Create Table	#MontlyTrn@Terminal " & vbCrLf _
                   & "         (  " & vbCrLf _
                   & "                 acno	Numeric(15),trndate	Datetime,CRDR	int,Particulars	varchar(200),Amount	money,Status	int,Authorised	int,Vouchertakenfrom	int,type	int,Currencycode varchar(30),TransactionCode	int,BranchCode	int " & vbCrLf _
                   & "         )	 " & vbCrLf
            ' The source table name comes from the from-date only. Style 109 starts with the month
            ' abbreviation, so the first three characters give, for example, 'Mar' under an
            ' English session language, and appending the four-digit year gives 'TrnMar' followed
            ' by that year. @TDate does not affect which table is read. Style 101 renders each
            ' date as mm/dd/yyyy in ten characters, and those strings are spliced into the dynamic
            ' WHERE clauses as quoted literals.
            lSQL = lSQL _
                   & "		SET @sTableName = 'Trn' + CONVERT(VARCHAR(3),@FDate,109) + CAST(Year(@FDate) AS VARCHAR(4)) " & vbCrLf _
                   & " 		SET @StrFTrnDate=convert(varchar(10),@FDate,101) " & vbCrLf _
                   & " 		SET @StrTTrnDate=convert(varchar(10),@TDate,101) " & vbCrLf
            ' @TrnType 1, 2 and 3 map to a ' and m.type=N ' fragment carrying the same number. For
            ' any other value, such as 4, none of the three IF tests matches and @mCond stays
            ' NULL.
            lSQL = lSQL _
                   & "	if @TrnType = 1  " & vbCrLf _
                   & "			Begin " & vbCrLf _
                   & "				set @mCond = ' and m.type=1  ' " & vbCrLf _
                   & "			End " & vbCrLf _
                   & "		 if @TrnType = 2  " & vbCrLf _
                   & "			Begin	 " & vbCrLf _
                   & "				set @mCond = ' and m.type=2  '" & vbCrLf _
                   & "			End " & vbCrLf _
                   & "		if @TrnType = 3  " & vbCrLf _
                   & "			Begin	 " & vbCrLf _
                   & "				set @mCond = ' and m.type=3  ' " & vbCrLf _
                   & "			End " & vbCrLf
            ' Two currency fragments are built: one with the M. alias for queries on the temp
            ' table, and one without an alias for the copy from the monthly table. The comparison
            ' is case-insensitive, so 'usd' becomes " and UPPER(M.Currencycode) = 'USD' ". REPLACE
            ' doubles any single quote so the value stays inside its literal. A NULL @Curr makes
            ' the test unknown, so the ELSE branch runs and no filter is applied. The default ''
            ' is not 'ALL' and therefore yields a filter on an empty currency code. @strTemp then
            ' copies rows in the amount, account and date ranges that have Status 0, Authorised 1
            ' and Vouchertakenfrom other than 401.
            lSQL = lSQL _
                   & "	If Upper(@Curr) <> 'ALL'  " & vbCrLf _
                   & "			Begin " & vbCrLf _
                   & "				set @strCurrCond = ' and UPPER(M.Currencycode) = ''' + UPPER(REPLACE(@Curr, '''', '''''')) + ''' ' " & vbCrLf _
                   & "             set @strCurrTemCond = ' and UPPER(Currencycode) = ''' + UPPER(REPLACE(@Curr, '''', '''''')) + ''' '  " & vbCrLf _
                   & "			End " & vbCrLf _
                   & "		ELse Begin " & vbCrLf _
                   & "			set @strCurrCond = '  ' " & vbCrLf _
                   & "         set @strCurrTemCond = '	' End " & vbCrLf _
                   & "       set @strTemp = 'Insert Into #MontlyTrn@Terminal(acno,trndate,CRDR,Particulars,Amount,Status,Authorised,Vouchertakenfrom,type,Currencycode,TransactionCode,BranchCode)     " & vbCrLf _
                   & "          (select acno,trndate,CRDR,Particulars,Amount,Status,Authorised,Vouchertakenfrom,type,Currencycode,TransactionCode,BranchCode " & vbCrLf _
                   & "          from ' + @sTableName + ' where Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '  " & vbCrLf _
                   & "          and acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + ' " & vbCrLf _
                   & "          and trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' " & vbCrLf _
                   & "          and Status = 0 and Authorised = 1 And Vouchertakenfrom <> 401 ' + @strCurrTemCond + '  ) ' " & vbCrLf _
                   & "         exec(@strTemp)   " & vbCrLf
            ' This block covers @rptsel 1 with @CRDR 1. For @TrnType 1, rep 1 is built from
            ' #MontlyTrn alone, without a DailyTransactions part. It takes crdr 1 rows, plus crdr
            ' 3 rows from voucher source 13 whose transactioncode differs from branchcode, all
            ' limited to type 1. Amounts are summed per account, date, crdr and particulars. For
            ' example, rows of 600 and 500 sharing those four values become one Deposit of 1100.
            lSQL = lSQL _
                   & "	If @rptsel = 1  " & vbCrLf _
                   & "			Begin " & vbCrLf _
                   & "				If @CRDR = 1  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						if @TrnType = 1  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "						set @strsql=	' Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    " & vbCrLf _
                   & "									(Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    " & vbCrLf _
                   & "									from  #MontlyTrn@Terminal  m  where   " & vbCrLf _
                   & "									m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   " & vbCrLf _
                   & "									and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    " & vbCrLf _
                   & "									and M.Status = 0 and M.Authorised = 1 AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    " & vbCrLf _
                   & "									and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and M.type = 1 and M.Vouchertakenfrom <> 401   " & vbCrLf _
                   & "									AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '  " & vbCrLf _
                   & "									' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  ) '  " & vbCrLf
            ' For @TrnType 2, rep 2 takes crdr 2 rows of type 2 from both #MontlyTrn and
            ' DailyTransactions, combined with UNION ALL so each source contributes its own
            ' grouped rows. For @TrnType 3, rep 3 takes crdr 3 rows of type 3 that did not come
            ' from voucher source 13. Taken together, crdr 3 rows divide by source: inter-branch
            ' rows from source 13 are counted in rep 1, and the rest in rep 3.
            lSQL = lSQL _
                   & "							End  " & vbCrLf _
                   & "						Else if @TrnType = 2  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "								set @strSql = ' Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)   " & vbCrLf _
                   & "									(Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "									 m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '  And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "									 and  m.crdr = 2 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 2  " & vbCrLf _
                   & "									 ' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "									 Union All  " & vbCrLf _
                   & "									 Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "									 m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "									 and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '  and M.Status = 0  and M.Authorised = 1   AND  M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "									 and  m.crdr = 2  and M.type = 2   " & vbCrLf _
                   & "									 ' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars ) '	 " & vbCrLf _
                   & "							End  " & vbCrLf _
                   & "						Else if @TrnType = 3  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "								set @strSql = '  Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)      (Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "									 m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "									 and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 3  " & vbCrLf _
                   & "									 ' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "									 Union All  " & vbCrLf _
                   & "									 Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "									 m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "									 and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "									 and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 3  " & vbCrLf _
                   & "									 ' + @strCurrCond + '  Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars ) '		 " & vbCrLf _
                   & "							End  " & vbCrLf
            ' @TrnType 4 under @CRDR 1 combines reps 1, 2 and 3, each read from both the monthly
            ' temp table and DailyTransactions, in six SELECTs joined by UNION ALL. No m.type
            ' condition appears here, so each row's rep code is decided by its crdr value and
            ' voucher source alone.
            lSQL = lSQL _
                   & "					Else if @TrnType = 4  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "								set @strSql = '  Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)     ( Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit     from  #MontlyTrn@Terminal  m    where  " & vbCrLf _
                   & "								M.Vouchertakenfrom <> 401 and   m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   " & vbCrLf _
                   & "								and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  Union All  " & vbCrLf _
                   & "								Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where   " & vbCrLf _
                   & "								m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  union all  " & vbCrLf _
                   & "								Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '  And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 2 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars Union All  " & vbCrLf _
                   & "								Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '  and M.Status = 0  and M.Authorised = 1   AND  M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 2  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  Union All  " & vbCrLf _
                   & "								Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  Union All  " & vbCrLf _
                   & "								Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit from DailyTransactions m  where  " & vbCrLf _
                   & "								m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )' 		 " & vbCrLf _
                   & "							End  " & vbCrLf
            ' @CRDR 2 follows the same pattern with codes 4 to 6. For @TrnType 1, rep 4 takes crdr
            ' 4 rows, plus crdr 6 rows from voucher source 13 whose transactioncode differs from
            ' branchcode. Unlike the @CRDR 1 branches, these SELECTs carry no m.type condition,
            ' and each one reads both the monthly temp table and DailyTransactions. The @TrnType 2
            ' statement that starts here builds rep 5 from crdr 5 rows.
            lSQL = lSQL _
                   & "				End  " & vbCrLf _
                   & "				Else If @CRDR = 2  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						if @TrnType = 1  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "							set @strSql = ' Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    (  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit     from  #MontlyTrn@Terminal  m    where  " & vbCrLf _
                   & "							m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "							and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "							' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "							union all  " & vbCrLf _
                   & "							Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "							m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "							and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "							' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )' 										End  " & vbCrLf _
                   & "						Else if @TrnType = 2  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "							set @strSql = '  Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    ( Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "							m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "							and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "							' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "							union all  " & vbCrLf _
                   & "							Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf
            ' This completes the daily half of rep 5. For @TrnType 3, rep 6 takes crdr 6 rows that
            ' did not come from voucher source 13, the complement of the source-13 crdr 6 rows
            ' counted in rep 4. For @TrnType 4, the statement begins with rep 4 and goes on to
            ' combine reps 4, 5 and 6.
            lSQL = lSQL _
                   & "						m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "							and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "							' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )' 	" & vbCrLf _
                   & "							End  " & vbCrLf _
                   & "						Else if @TrnType = 3  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "							set @strSql = ' Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    (  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m    where    " & vbCrLf _
                   & "							m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401     " & vbCrLf _
                   & "							and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   " & vbCrLf _
                   & "							' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "							Union all   " & vbCrLf _
                   & "							Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "							m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "							and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "							' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )'  " & vbCrLf _
                   & "							End   " & vbCrLf _
                   & "						Else if @TrnType = 4   " & vbCrLf _
                   & "							Begin  " & vbCrLf _
                   & "								set @strSql = '  Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    ( Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m    where   " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars union all   " & vbCrLf _
                   & "								Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf
            ' This finishes @TrnType 4 for @CRDR 2: reps 4, 5 and 6 are each read from both
            ' sources, giving six SELECTs in one INSERT. The fragment then closes the @CRDR 2
            ' block and opens the @CRDR 3 branch, which reports both sides of each transaction
            ' type together.
            lSQL = lSQL _
                   & "							m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  Union All  " & vbCrLf _
                   & "								Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  union all  " & vbCrLf _
                   & "								Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   union all  " & vbCrLf _
                   & "								Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars Union all  " & vbCrLf _
                   & "								Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )'  " & vbCrLf _
                   & "							End  " & vbCrLf _
                   & "					End  " & vbCrLf _
                   & "				Else If @CRDR = 3  " & vbCrLf
            ' Under @CRDR 3, each @TrnType joins its credit-side code with the matching debit-side
            ' code. @TrnType 1 gives rep 1, still limited to type 1, plus rep 4, which has no type
            ' filter, each from both sources. The @TrnType 2 statement that starts here opens with
            ' the monthly rep 2 rows of type 2.
            lSQL = lSQL _
                   & "				Begin " & vbCrLf _
                   & "						if @TrnType = 1  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "								set @strSql = ' Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    (   Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m    where  " & vbCrLf _
                   & "								M.Vouchertakenfrom <> 401 and   m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   " & vbCrLf _
                   & "								and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 1  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								Union All  " & vbCrLf _
                   & "								Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and M.type = 1  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "								union all  " & vbCrLf _
                   & "								Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								union all  " & vbCrLf _
                   & "								Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )' 			" & vbCrLf _
                   & "							End " & vbCrLf _
                   & "						Else if @TrnType = 2 " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "								set @strSql = '  Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)   (   Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '  And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 2 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 2  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf
            ' This continues @TrnType 2 under @CRDR 3: daily rep 2 rows of type 2, then rep 5 from
            ' both sources. @TrnType 3 starts with rep 3, made of crdr 3 rows of type 3 outside
            ' voucher source 13, taken from the monthly temp table and from DailyTransactions.
            lSQL = lSQL _
                   & "							Union All  " & vbCrLf _
                   & "								Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								and m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '  and M.Status = 0  and M.Authorised = 1   AND  M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 2  and M.type = 2   " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								union all  " & vbCrLf _
                   & "								Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								union all  " & vbCrLf _
                   & "								Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )' 		 " & vbCrLf _
                   & "							End  " & vbCrLf _
                   & "						Else if @TrnType = 3  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "								set @strSql = ' Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    (   Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    from  #MontlyTrn@Terminal  m    where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 3  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								Union All  " & vbCrLf _
                   & "								Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' and M.type = 3  " & vbCrLf
            ' @TrnType 3 ends with rep 6 from both sources. For @TrnType 4, the monthly part is a
            ' single SELECT labelled rep 1 whose WHERE clause chains the six credit and debit
            ' conditions with OR. The six daily SELECTs that follow keep their own codes, 1 to 6.
            ' This branch does not splice in @strCurrCond, so currency filtering of monthly rows
            ' relies on the earlier copy into #MontlyTrn.
            lSQL = lSQL _
                   & "							' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								union all  " & vbCrLf _
                   & "								Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit from   #MontlyTrn@Terminal  m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "								Union all  " & vbCrLf _
                   & "								Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  " & vbCrLf _
                   & "								m.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '    and M.Status = 0  and M.Authorised = 1   AND M.Amount between  ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    And M.Vouchertakenfrom <> 401  " & vbCrLf _
                   & "								and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "								' + @strCurrCond + ' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars )'  " & vbCrLf _
                   & "							End  " & vbCrLf _
                   & "						Else if @TrnType = 4  " & vbCrLf _
                   & "							Begin " & vbCrLf _
                   & "       set @strSql = 'Insert Into #TmpLCTR@Terminal(rep,Acno,trnDate,CrDR,Particulars,Deposit)    ( Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit    " & vbCrLf _
                   & "             from #MontlyTrn@Terminal m    where    " & vbCrLf _
                   & "             M.Vouchertakenfrom <> 401  and m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   " & vbCrLf _
                   & "             and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''    " & vbCrLf _
                   & "             and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + ' " & vbCrLf _
                   & "             and ( ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and  Type = 1  ) " & vbCrLf _
                   & "             or ( M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   and  m.crdr = 2 ) " & vbCrLf _
                   & "             or (m.crdr = 3 and m.vouchertakenfrom<>13)  " & vbCrLf _
                   & "             or ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) " & vbCrLf _
                   & "             or (m.crdr = 5 ) " & vbCrLf _
                   & "             or (m.crdr = 6 and vouchertakenFrom <> 13)   " & vbCrLf _
                   & "             Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "             union all  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   and m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and  Type = 1   Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "             union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   and m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  and  m.crdr = 2   Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "             Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''    Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "             union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '  and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + ''' Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "             union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  and  m.crdr = 5 and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   " & vbCrLf _
                   & "             Union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit  from DailyTransactions m  where  m.acno between ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '   and M.Status = 0  and M.Authorised = 1   AND M.Amount between ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   And M.Vouchertakenfrom <> 401  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''   Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  " & vbCrLf _
                   & "             ) ' " & vbCrLf _
                   & "							End  " & vbCrLf
            ' This closes the @CRDR chain and the @rptsel block, then runs the assembled INSERT.
            ' If @rptsel is not 1, or @CRDR or @TrnType falls outside the handled values, @strSql
            ' is still NULL here. EXEC of a NULL string does nothing, so #TmpLCTR stays empty.
            lSQL = lSQL _
                   & "  End  " & vbCrLf _
                   & "			End " & vbCrLf _
                   & "			exec(@strSql)  " & vbCrLf
            ' For @rptsel 1, the result joins the grouped temp rows to Accounts, Customer and
            ' Accounttype through acno, customer number and account type. CustType is a correlated
            ' subquery: it is NULL when no Customertypecontrol row matches and raises an error if
            ' more than one does. The doubled quotes produce the literals 'TT', 'TR1' and 'TR4',
            ' which keep this SELECT aligned column for column with the rep 9 SELECT appended
            ' below.
            lSQL = lSQL _
                   & "	if @rptsel = 1  " & vbCrLf _
                   & "			Begin " & vbCrLf _
                   & "				set @strSql = ' Select b.rep,a.Name, b.acno ,b.Deposit as amount ,b.crdr,b.TrnDate as trandate, C.Pan as PAN,  " & vbCrLf _
                   & "				C.ResAddress1,C.ResAddress2,C.ResAddress3,  " & vbCrLf _
                   & "				CustType = (Select Description from Customertypecontrol where basetype = c.basetype and Customertype = c.customertype),  " & vbCrLf _
                   & "				c.BirthDate  , c.PassportNumber ,c.ResPhone1 ,C.ResPhone2 , a.CurrencyCode ,  " & vbCrLf _
                   & "				''TT'' as Remitinformation,''TR1'' as expcode,''TR4'' expname,  " & vbCrLf _
                   & "				B.Particulars,at.AccountName ,c.IdentityNo,c.basetype as custbasetype,c.OffPhone1,c.offPhone2,c.cellphone,c.rescity,at.basetype as acbasetype  from Accounts a ,  " & vbCrLf _
                   & "				#TmpLCTR@Terminal b, Customer c , Accounttype at  " & vbCrLf _
                   & "				where a.acno = b.acno  and c.code = a.CustomerNumber  " & vbCrLf _
                   & "				and a.Actype = at.Code and a.acno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + ' '  " & vbCrLf
            ' Customer type 1 keeps base types 1, 2 and 5, and type 2 keeps base type 3. Any other
            ' value, such as 0, adds no condition, so every base type is kept. The fragment is
            ' appended before UNION ALL is added, so it restricts only the first SELECT.
            lSQL = lSQL _
                   & "			If @pCustType = 1       " & vbCrLf _
                   & "					Begin   " & vbCrLf _
                   & "                    set @strSql = @strSql + ' and c.basetype in (1,2,5) ' " & vbCrLf _
                   & "					ENd " & vbCrLf _
                   & "                Else If @pCustType = 2  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						set @strSql = @strSql + ' and c.basetype=3 ' " & vbCrLf _
                   & "					End " & vbCrLf
            ' The currency rule is applied again here, this time to the account's currency. A NULL
            ' @Curr makes the test unknown, so no condition is added.
            lSQL = lSQL _
                   & "               If Upper(@Curr) <> 'ALL'   " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						set @strSql = @strSql + ' and UPPER(a.CurrencyCode) = ''' + UPPER(REPLACE(@Curr, '''', '''''')) + ''' ' " & vbCrLf _
                   & "					End  " & vbCrLf
            ' This adds rep 9 rows from FSwiftremittance in the database named by @sForexDB.
            ' QUOTENAME wraps that name in brackets, turning ForexDb into [ForexDb], so it is read
            ' as a single identifier. A remittance row qualifies when its cbsaccno is an account
            ' in range, its settlement amount and date fall within the limits, and its settlement
            ' currency equals the account currency. crdr is fixed at 0, and Particulars is always
            ' 'PR'.
            lSQL = lSQL _
                   & "				set  @strSql = @strSql + '  Union All  " & vbCrLf _
                   & "					Select 9 as rep, A.Name, a.acno ,f.interbnksettldamt32a as Amount ,0 as crdr,f.TranDate ,  " & vbCrLf _
                   & "					C1.Pan, C1.ResAddress1, C1.ResAddress2, C1.ResAddress3,  " & vbCrLf _
                   & "					CustType = (Select Description from Customertypecontrol Where Basetype = c1.basetype and Customertype = c1.customertype),  " & vbCrLf _
                   & "					c1.BirthDate  , c1.PassportNumber ,c1.ResPhone1 ,C1.ResPhone2 , a.CurrencyCode,  " & vbCrLf _
                   & "					''TT'' as Remitinformation ,''TT1'' as expcode, ''SR'' as expname , ''PR'' as Particulars,at.AccountName,c1.IdentityNo,c1.basetype as custbasetype,c1.OffPhone1,c1.offPhone2,c1.cellphone,c1.rescity,at.basetype as acbasetype  " & vbCrLf _
                   & "					From  ' + QUOTENAME(@sForexDB) + ' .dbo.FSwiftremittance F , Accounts A , Customer C1 , accounttype at  " & vbCrLf _
                   & "					Where F.cbsaccno = A.acno and A.customernumber = C1.code And F.interbnksettldamt32a between   ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '   " & vbCrLf _
                   & "					and A.actype = at.code And UPPER(F.Settcurrency32A) = UPPER(a.CurrencyCode) and F.Trandate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "					And F.Cbsaccno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + '  ' " & vbCrLf
            ' The customer-type and currency filters are repeated against the c1 alias so they
            ' also apply to the rep 9 SELECT. The ELSE branch handles any @rptsel other than 1 and
            ' returns rep 8 rows from Foutremittance, with crdr derived as follows: transfermode
            ' 'CRED' at branchcode 9999 gives 1, 'CRED' elsewhere gives 3, any other mode at 9999
            ' gives 4, and otherwise 6. In this branch the account currency must equal both the
            ' account-type currency and the remittance currency.
            lSQL = lSQL _
                   & "			If @pCustType = 1         " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						set @strSql = @strSql + ' and c1.basetype in (1,2,5) ' " & vbCrLf _
                   & "					End " & vbCrLf _
                   & "               Else If @pCustType = 2  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						set @strSql = @strSql + ' and c1.basetype=3 ' " & vbCrLf _
                   & "					End " & vbCrLf _
                   & "            If Upper(@Curr) <> 'ALL'  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "					    set @strSql = @strSql + ' and UPPER(a.CurrencyCode) = ''' + UPPER(REPLACE(@Curr, '''', '''''')) + ''' ' " & vbCrLf _
                   & "					end " & vbCrLf _
                   & "		End " & vbCrLf _
                   & "	 Else " & vbCrLf _
                   & "		Begin " & vbCrLf _
                   & "					set @strSql = '  Select  8 as rep, A.Name, a.acno ,f.Amount ,crdr=case transfermode when ''CRED'' then case when f.branchcode=9999 then 1 else 3 end  " & vbCrLf _
                   & "					else case when f.branchcode=9999 then 4 else 6 end end,f.TranDate ,  " & vbCrLf _
                   & "					C1.Pan, C1.ResAddress1, C1.ResAddress2,C1.ResAddress3,  " & vbCrLf _
                   & "					CustType = (Select Description from Customertypecontrol Where Basetype = c1.basetype and Customertype = c1.customertype),  " & vbCrLf _
                   & "					c1.BirthDate  , c1.PassportNumber ,c1.ResPhone1 ,C1.ResPhone2 , a.CurrencyCode ,  " & vbCrLf _
                   & "					F.Remitinformation as Paticulars ,F.expcode as BanefiAcno ,f.expname as BenefiName ,  " & vbCrLf _
                   & "					F.expAdd1 As Address1, F.expAdd2 As Address2,F.expAdd3 As Address3,at.AccountName ,c1.IdentityNo,c1.basetype as custbasetype,c1.OffPhone1,c1.offPhone2,c1.cellphone,c1.rescity,at.basetype as acbasetype  " & vbCrLf _
                   & "					From  ' + QUOTENAME(@sForexDB) + '.dbo.Foutremittance F,accounttype at, Accounts A Left Outer Join Customer C1 on  A.customernumber = C1.code  " & vbCrLf _
                   & "					Where F.cbsaccno = A.acno And F.Amount between   ' + CAST(@STAmt AS VARCHAR(19)) + '  and  ' + CAST(@EndAmt AS VARCHAR(19)) + '    " & vbCrLf _
                   & "					and A.actype = at.code and UPPER(A.CurrencyCode)=UPPER(at.CurrencyCode) And UPPER(F.Currencycode) = UPPER(A.CurrencyCode) and F.Trandate between ''' + @StrFTrnDate + ''' and  ''' + @StrTTrnDate + '''  " & vbCrLf _
                   & "					And F.Cbsaccno between  ' + CAST(@FAcNo AS VARCHAR(13)) + '  and  ' + CAST(@TAcNo AS VARCHAR(13)) + ' ' 		 " & vbCrLf _
                   & "				If @pCustType = 1         " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						set @strSql = @strSql + ' and c1.basetype in (1,2,5) ' " & vbCrLf _
                   & "					End " & vbCrLf
            ' Comparing at.CurrencyCode is equivalent to comparing the account currency here,
            ' because the join has already required the two codes to be equal.
            lSQL = lSQL _
                   & "             Else If @pCustType = 2  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "						set @strSql = @strSql + ' and c1.basetype=3 ' " & vbCrLf _
                   & "					End " & vbCrLf _
                   & "             If Upper(@Curr) <> 'ALL'  " & vbCrLf _
                   & "					Begin " & vbCrLf _
                   & "					    set @strSql = @strSql + ' and UPPER(at.CurrencyCode) = ''' + UPPER(REPLACE(@Curr, '''', '''''')) + ''' ' " & vbCrLf _
                   & "				end " & vbCrLf
            ' A single EXEC of the assembled query returns the report rows to the caller, and the
            ' procedure returns 1 after it succeeds. Any error raised inside the dynamic batch
            ' transfers control to the CATCH block below.
            lSQL = lSQL _
                   & "		End " & vbCrLf _
                   & "	exec(@strSql) " & vbCrLf _
                   & "	END " & vbCrLf _
                   & "	SET NOCOUNT OFF; " & vbCrLf _
                   & "	Return 1 " & vbCrLf _
                   & " END TRY " & vbCrLf _
                   & " BEGIN CATCH " & vbCrLf _
                   & "	DECLARE @ErrorMessage VARCHAR(4000); " & vbCrLf _
                   & "	DECLARE @ErrorSeverity INT; " & vbCrLf _
                   & "	DECLARE @ErrorState INT; " & vbCrLf
            ' The CATCH block captures the message, severity and state of whatever failed inside
            ' TRY, including errors raised by the dynamic EXEC batches, before anything else can
            ' overwrite them.
            lSQL = lSQL _
                   & "	SET NOCOUNT OFF; " & vbCrLf _
                   & "	SELECT  " & vbCrLf _
                   & "    @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf _
                   & "    @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf _
                   & "    @ErrorState = ERROR_STATE(); " & vbCrLf
            ' RAISERROR re-raises the captured error with its original severity and state, so the
            ' client executing the procedure receives an error instead of a bare return value.
            ' RAISERROR does not end the procedure, so Return 0 still runs afterwards.
            lSQL = lSQL _
                   & "	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf _
                   & "	Return 0 " & vbCrLf _
                   & " END CATCH " & vbCrLf

            ' The whole text goes to the server as one batch, and CREATE PROCEDURE must be the
            ' first statement in its batch. Only the fixed T-SQL is checked at creation. The
            ' dynamic strings are parsed only when the procedure runs, so an error inside them
            ' appears at report time, not here.
            ExecuteQuery(lSQL, True, 180)

            ' True means the lock check passed and the create statement executed without raising
            ' an exception.
            Return True
        Catch ex As Exception
            ' The exception is passed to LANVOVEXError along with the method and class names, and
            ' whatever that returns is thrown. Because the method leaves through an exception on
            ' this path, poutErrMsg is left unchanged.
            Throw LANVOVEXError(ex, "CreateLCTRStoredProc", "DataCommon", True)
        End Try

    End Function

#End Region

End Class
