' Reads and writes TrnSpl rows, which hold extra details for a posted transaction keyed by its
' number, date and branch, and serves related account, account-type and purpose-code lookups. Most
' methods build one SQL statement (or use a caller's sQuery instead), run it through OpenDataTable
' and rethrow any error through LANVOVEXError with the method name and gModuleName.
' GetMofAcTrnsForDAB is the heavy path: it stages filtered transactions into temporary tables,
' joins them to accounts, balances and TrnSpl, fills transfer-counterpart columns, and returns the
' UNION ALL of monthly, daily and, for customer groups, no-activity rows. On Oracle the staging
' tables are real tables dropped in Finally; otherwise they are SQL Server # temporary tables.
' Purpose details live in TrnPurposeDetails and are read by bank reference number or by the daily
' transaction key, and written by InsertUpdateTrnPurposeDetails.
Option Strict Off
Option Explicit On

''' <summary>
''' Relies on inherited helpers it does not define here (OpenDataTable, ExecuteQuery,
''' UpdateDataTable, DBType, GetDateStringForSQL, DropTableExist), so every query goes through the
''' same connection handling as other data classes.
''' </summary>
Public Class dTrnSpl
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError with each method's name, so a rethrown error identifies this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnSpl"
    ''' <summary>
    ''' Used both as the source of the column list through dbHelper.GetFieldNames and as the name
    ''' given to most returned DataTables, including ones whose rows come from other tables.
    ''' </summary>
    Protected Const TableName As String = "TrnSpl"

    ''' <summary>
    ''' Reads TrnSpl rows for one transaction by its three-part key; when sQuery is passed it is run
    ''' verbatim and TrnNo, TrnDate and BranchID are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal TrnNo As Integer, ByVal TrnDate As Object, ByVal BranchID As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable


        'Returns TrnSpl record
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            If IsNothing(sQuery) = True Then
                ' TrnDate is turned into SQL text by GetDateStringForSQL and wrapped in quotes;
                ' the numeric key parts are concatenated unquoted.
                mStrSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnSpl where TrnNo = " & CStr(TrnNo) & " and " & _
                        " TrnDate = '" & GetDateStringForSQL(TrnDate, False) & "' " & _
                        " and BranchCode = " & CStr(BranchID)

            Else
                ' sQuery is an Object under Option Strict Off, so it is converted to String here
                ' at run time.
                mStrSQL = sQuery
            End If
            mRsGet = OpenDataTable(mStrSQL, TableName, True)
        Catch ex As Exception
            ' Any failure, including a bad sQuery, is handed to LANVOVEXError and whatever it
            ' returns is thrown; no partial table is returned.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        GetRecord = mRsGet
        Exit Function


    End Function
    ''' <summary>
    ''' Writes the caller's edits in rs back through UpdateDataTable and returns its result; nothing
    ''' here chooses between insert and update, so that choice rests on UpdateDataTable and the
    ''' state of the rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean


        'Inserts / Updates Transaction spl record
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Exit Function

    End Function

    ''' <summary>
    ''' The match is case-insensitive, because both sides are upper-cased. The caller supplies any %
    ''' or _ wildcards. Single quotes are doubled so the literal stays closed. A Nothing
    ''' pParticulars raises an error on ToUpper, which is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecordByParticulars(ByVal pParticulars As String, Optional ByRef sQuery As Object = Nothing) As DataTable


        'Returns TrnSpl record on particulars
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            ' When the caller supplies sQuery, pParticulars is never read, so a Nothing
            ' pParticulars only fails on the default path.
            If IsNothing(sQuery) = True Then
                mStrSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnSpl where UPPER(particulars) like '" & pParticulars.ToUpper.Replace("'", "''") & "'"

            Else
                mStrSQL = sQuery
            End If
            mRsGet = OpenDataTable(mStrSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByParticulars", gModuleName, True)
        End Try
        GetRecordByParticulars = mRsGet
        Exit Function


    End Function

    ''' <summary>
    ''' Builds the transaction listing: pInd 1 selects an account-number range and any other value a
    ''' customer-group range; pPeriodInd 1 is the daily table, 2 the working date's month table plus
    ''' daily rows, 3 a date range; pCrDrInd 1 keeps credits, 2 debits, any other value both. The
    ''' result has 33 columns in a fixed order, and every branch keeps that order so the UNION ALL
    ''' steps line up.
    ''' </summary>
    Public Function GetMofAcTrnsForDAB(ByVal pInd As Short, ByVal pPeriodInd As Short, ByVal pFromAcNo As Long, ByVal pToAcNo As Long, ByVal pFromGrpNo As Short, ByVal pToGrpNo As Short, _
                                        ByVal pFromTrnDate As Date, ByVal pToTrnDate As Date, ByVal pWorkingDate As Date, ByVal pCrDrInd As Short) As DataTable
        Dim mRsGet As DataTable = Nothing
        Dim mFilterCond As String
        Dim mStrSQL As String
        Dim mTrnTableName As String
        Dim mCrtTmpTable As String
        Dim mSqlQuery As String
        Dim mTmpTable, mStrSQL1 As String
        Dim ExTable As DataTable
        ' Set when daily rows must be merged into the monthly result instead of being returned
        ' alone; it also makes the group filler exclude accounts already seen in the daily staging
        ' table.
        Dim FlgExcludeAc As Boolean = False
        ' Starts empty so the Finally block can tell whether a daily staging table was created.
        mTmpTable = ""
        Try
            Dim CntTop As Integer
            ' Chooses the source for the monthly staging step; for example a period-3 range whose
            ' From and To share month and year reads that one "Trn" month table, while a range
            ' crossing months reads MonthlyTrnView.
            If pPeriodInd = 1 Then
                mTrnTableName = "DailyTransactions"
            ElseIf pPeriodInd = 2 Then
                mTrnTableName = "Trn" & GetMonthName(pWorkingDate.Month, True) & pWorkingDate.Year
            Else
                If pFromTrnDate.Month = pToTrnDate.Month AndAlso pFromTrnDate.Year = pToTrnDate.Year Then
                    mTrnTableName = "Trn" & GetMonthName(pFromTrnDate.Month, True) & pFromTrnDate.Year
                Else
                    mTrnTableName = "MonthlyTrnView"
                End If
            End If

            mFilterCond = ""
            ' CrDr codes below 4 are credits and above 3 debits, so 3 counts as a credit and 6 as
            ' a debit; the text uses alias m because it is pasted into both staging statements.
            If pCrDrInd = 1 Then
                mFilterCond = mFilterCond & " AND m.CrDr < 4"
            ElseIf pCrDrInd = 2 Then
                mFilterCond = mFilterCond & " AND m.CrDr > 3"
            End If

            ' Daily rows are needed for periods 1 and 2, and for period 3 only when the working
            ' date lies inside the From–To range; the daily staging statement carries no TrnDate
            ' filter of its own.
            If pPeriodInd = 1 OrElse pPeriodInd = 2 OrElse (pPeriodInd = 3 AndAlso (pWorkingDate >= pFromTrnDate AndAlso pWorkingDate <= pToTrnDate)) Then

                ' Oracle stages with CREATE TABLE ... AS SELECT into a fixed table name; the other
                ' branch uses SELECT ... INTO a # temporary table.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    mTmpTable = "TmpTrnDaily"
                    If pInd = 1 Then
                        ' Equal bounds produce an equality test instead of BETWEEN; for example
                        ' 100 to 100 gives AcNo=100, while 100 to 250 gives BETWEEN 100 AND 250.
                        If pFromAcNo = pToAcNo Then

                            mSqlQuery = "Create table " & mTmpTable & " as" & _
                                                " SELECT m.* FROM DailyTransactions m" & _
                                                " WHERE m.Status=0 AND m.Authorised=1 " & _
                                                mFilterCond & " AND m.AcNo=" & pFromAcNo
                        Else
                            mSqlQuery = "Create table " & mTmpTable & " as" & _
                                                " SELECT m.* FROM DailyTransactions m" & _
                                                " WHERE m.Status=0 AND m.Authorised=1 " & _
                                                mFilterCond & " AND m.AcNo BETWEEN " & _
                                                pFromAcNo & " AND " & pToAcNo
                        End If
                    Else
                        ' Group mode joins Accounts and customer to reach GroupNo; customers
                        ' without a group are excluded, and mFilterCond goes at the end because
                        ' the WHERE clause opens earlier in the text.
                        If pFromGrpNo = pToGrpNo Then

                            mSqlQuery = "Create table " & mTmpTable & " as" & _
                                                " SELECT m.* FROM DailyTransactions m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                                " AND c.GroupNo IS NOT NULL AND c.GroupNo = " & pFromGrpNo & mFilterCond

                        Else
                            mSqlQuery = "Create table " & mTmpTable & " as" & _
                                                " SELECT m.* FROM DailyTransactions m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                                " AND c.GroupNo IS NOT NULL AND c.GroupNo BETWEEN " & _
                                                pFromGrpNo & " AND " & pToGrpNo & mFilterCond

                        End If

                    End If
                Else
                    mTmpTable = "#TmpTrnDaily"
                    If pInd = 1 Then
                        If pFromAcNo = pToAcNo Then

                            mSqlQuery = "SELECT m.* INTO " & mTmpTable & " FROM DailyTransactions m" & _
                                                " WHERE m.Status=0 AND m.Authorised=1 " & _
                                                mFilterCond & " AND m.AcNo=" & pFromAcNo
                        Else
                            mSqlQuery = "SELECT m.* INTO " & mTmpTable & " FROM DailyTransactions m" & _
                                                " WHERE m.Status=0 AND m.Authorised=1 " & _
                                                mFilterCond & " AND m.AcNo BETWEEN " & _
                                                pFromAcNo & " AND " & pToAcNo
                        End If
                    Else
                        If pFromGrpNo = pToGrpNo Then

                            mSqlQuery = "SELECT m.* INTO " & mTmpTable & " FROM DailyTransactions m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                                " AND c.GroupNo IS NOT NULL AND c.GroupNo = " & pFromGrpNo & mFilterCond

                        Else
                            mSqlQuery = "SELECT m.* INTO " & mTmpTable & " FROM DailyTransactions m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                                " AND c.GroupNo IS NOT NULL AND c.GroupNo BETWEEN " & _
                                                pFromGrpNo & " AND " & pToGrpNo & mFilterCond

                        End If

                    End If

                End If
                ' The staging table must exist before the report query runs, since that query
                ' reads it twice: as d and inside the Credits and Debits subqueries.
                ExecuteQuery(mSqlQuery, False, 180)

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Credits and Debits are per-account, per-date totals over staged rows with a
                    ' non-null Type below 26, so each row of that account and date repeats the
                    ' same totals; the balances here come from Accounts and AccountMaster, not
                    ' from Balances. When TrnSpl has a non-zero MOFAmount, the currency code and
                    ' amount come from TrnSpl instead of the transaction; for example MOFAmount
                    ' 500 on an Amount of 1000 gives ConversionRate 0.5. d.Amount is the divisor,
                    ' so posted amounts are expected to be non-zero. The Trf columns are filled
                    ' only for legs with CrDr 3 or 6, from the first authorised, non-system
                    ' counterpart leg in the same batch and date on another account.
                    mSqlQuery = " SELECT am.OldAcNo,a.AcNo,a.Name,a.OpeningBalance,  " & _
                        " (SELECT NVL(SUM(dc.Amount),0) FROM " & mTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr < 4 AND dc.Type IS NOT NULL AND dc.Type < 26) Credits, " & _
                        " (SELECT NVL(SUM(dc.Amount),0) FROM " & mTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr > 3 AND dc.Type IS NOT NULL AND dc.Type < 26) Debits, " & _
                        " m.ClearBalance ClosingBalance,d.TrnDate,r.RegionDate,d.Auto,d.ScrollID, " & _
                        " CASE WHEN d.crdr < 4 THEN d.Amount ELSE CAST(0 AS Number) END CreditAmount, " & _
                        " CASE WHEN d.crdr > 3 THEN d.Amount ELSE CAST(0 AS Number) END DebitAmount, " & _
                        " d.CrDr,d.ChequeNumber,d.Particulars," & _
                        "CASE NVL(t.MOFAMount,0) WHEN 0 THEN cast(d.CurrencyCode as NVARCHAR2(10)) ELSE cast(t.MOFCurrencyCode as NVARCHAR2(10)) END AS CurrencyCode,a.CurrencyCode AcCurrencyCode,d.CurrencyRate, " & _
                        " CASE NVL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END AS CurrencyAmount,CASE NVL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END/d.Amount as ConversionRate" & _
                        " ,(SELECT dcc.AcNo FROM DailyTransactions dcc WHERE dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND NVL(SystemGenerated,0)=0 and rownum < 2) TrfAcNo" & _
                        " ,(SELECT acc.Name FROM DailyTransactions dcc,Accounts acc WHERE dcc.AcNo=acc.AcNo AND dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND NVL(SystemGenerated,0)=0 and rownum < 2) TrfAcName" & _
                        " ,(SELECT dcc.BranchCode FROM DailyTransactions dcc WHERE dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND NVL(SystemGenerated,0)=0 and rownum < 2) TrfBranchCode" & _
                        " ,(SELECT b.Name FROM DailyTransactions dcc,BranchMaster b WHERE dcc.BranchCode=b.Code AND dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND NVL(SystemGenerated,0)=0 and rownum < 2) TrfBranchName" & _
                        " ,(SELECT acc.CurrencyCode FROM DailyTransactions dcc,Accounts acc WHERE dcc.AcNo=acc.AcNo AND dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND NVL(SystemGenerated,0)=0 and rownum < 2) TrfCurrencyCode,d.tdbatchnumber " & _
                        " ,t.CorrAcNo,t.CorrAcName,t.CorrBranchCode,t.CorrBranchName,t.MOFParticulars,t.chequeno AS MOFChequeNo " & _
                         " FROM " & mTmpTable & " d LEFT OUTER JOIN AccountMapping am ON d.AcNo= am.AcNo " & _
                          "  LEFT OUTER JOIN TrnSpl t ON d.TrnDate=t.TrnDate AND d.Auto=t.TrnNo AND d.BranchCode=t.BranchCode " & _
                           "  LEFT OUTER JOIN RegiondateMst r ON r.EnglishDate=d.TrnDate " & _
                            "  ,Accounts a,AccountMaster m,Currency y " & _
                         " WHERE a.AcNo=d.AcNo AND a.AcNo=m.AcNo AND y.Code=d.CurrencyCode "

                Else
                    ' Same columns as the Oracle text, except that CurrencyAmount and
                    ' ConversionRate first take the amount of a matching TrnCrossCurrency leg
                    ' (same date, batch, currency and branch, opposite CrDr, other account, lowest
                    ' account number) and fall back to the TrnSpl or transaction amount when none
                    ' exists.
                    mSqlQuery = " SELECT am.OldAcNo,a.AcNo,a.Name,a.OpeningBalance,  " & _
                        " (SELECT ISNULL(SUM(dc.Amount),0) FROM " & mTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr < 4 AND dc.Type IS NOT NULL AND dc.Type < 26) Credits, " & _
                        " (SELECT ISNULL(SUM(dc.Amount),0) FROM " & mTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr > 3 AND dc.Type IS NOT NULL AND dc.Type < 26) Debits, " & _
                        " m.ClearBalance ClosingBalance,d.TrnDate,r.RegionDate,d.Auto,d.ScrollID, " & _
                        " CASE WHEN d.crdr < 4 THEN d.Amount ELSE CAST(0 AS Money) END CreditAmount, " & _
                        " CASE WHEN d.crdr > 3 THEN d.Amount ELSE CAST(0 AS Money) END DebitAmount, " & _
                        " d.CrDr,d.ChequeNumber,d.Particulars," & _
                         "CASE ISNULL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyCode ELSE t.MOFCurrencyCode END AS CurrencyCode,a.CurrencyCode AcCurrencyCode,d.CurrencyRate, " & _
                        " isnull((select   top 1 t.amount  From TrnCrossCurrency t where t.trndate = d.trndate And d.tdbatchnumber = t.tdbatchnumber and t.currencycode=d.currencycode  and d.branchcode=t.branchcode and t.crdr<>d.crdr and t.acno<>d.acno order by t.acno) ,CASE ISNULL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END) " & _
                        " AS CurrencyAmount,isnull((select   top 1 t.amount  From TrnCrossCurrency t where t.trndate = d.trndate And d.tdbatchnumber = t.tdbatchnumber and t.currencycode=d.currencycode  and d.branchcode=t.branchcode and t.crdr<>d.crdr and t.acno<>d.acno order by t.acno) ,CASE ISNULL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END)/d.Amount as ConversionRate" & _
                        " ,(SELECT TOP 1 dcc.AcNo FROM DailyTransactions dcc WHERE dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND ISNULL(SystemGenerated,0)=0) TrfAcNo" & _
                        " ,(SELECT TOP 1 acc.Name FROM DailyTransactions dcc,Accounts acc WHERE dcc.AcNo=acc.AcNo AND dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND ISNULL(SystemGenerated,0)=0) TrfAcName" & _
                        " ,(SELECT TOP 1 dcc.BranchCode FROM DailyTransactions dcc WHERE dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND ISNULL(SystemGenerated,0)=0) TrfBranchCode" & _
                        " ,(SELECT TOP 1 b.Name FROM DailyTransactions dcc,BranchMaster b WHERE dcc.BranchCode=b.Code AND dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND ISNULL(SystemGenerated,0)=0) TrfBranchName" & _
                        " ,(SELECT TOP 1 acc.CurrencyCode FROM DailyTransactions dcc,Accounts acc WHERE dcc.AcNo=acc.AcNo AND dcc.TrnDate = d.TrnDate AND dcc.TDBatchNumber = d.TDBatchNumber AND dcc.CrDr <> d.CrDr AND d.CrDr IN (3,6) AND d.AcNo <> dcc.AcNo AND dcc.Status = 0 AND dcc.Authorised = 1 AND ISNULL(SystemGenerated,0)=0) TrfCurrencyCode,d.tdbatchnumber " & _
                        " ,t.CorrAcNo,t.CorrAcName,t.CorrBranchCode,t.CorrBranchName,t.MOFParticulars,t.chequeno AS MOFChequeNo " & _
                        " FROM " & mTmpTable & " d LEFT OUTER JOIN AccountMapping am ON d.AcNo= am.AcNo " & _
                        "  LEFT OUTER JOIN TrnSpl t ON d.TrnDate=t.TrnDate AND d.Auto=t.TrnNo AND d.BranchCode=t.BranchCode " & _
                        "  LEFT OUTER JOIN RegiondateMst r ON r.EnglishDate=d.TrnDate " & _
                         "  ,Accounts a,AccountMaster m,Currency y " & _
                        " WHERE a.AcNo=d.AcNo AND a.AcNo=m.AcNo AND y.Code=d.CurrencyCode "
                End If

                ' Only daily data is wanted when the period is 1 or the range is exactly the
                ' working date, so the result is returned from here without touching the monthly
                ' tables.
                If pPeriodInd = 1 OrElse (pPeriodInd = 3 AndAlso pFromTrnDate = pWorkingDate AndAlso pToTrnDate = pWorkingDate) Then

                    ' In group mode, accounts of the group with no staged daily transaction still
                    ' get one row, built from their current balance and last operation date.
                    If pInd = 2 Then
                        mStrSQL = " SELECT am.OldAcNo,a.AcNo,a.Name,a.OpeningBalance,NULL Credits,NULL Debits,b.ClearBalance ClosingBalance " & _
                       " ,b.LastOperationDate AS TrnDate,r.RegionDate AS RegionDate,NULL Auto,NULL ScrollID,NULL CreditAmount,NULL DebitAmount, NULL CrDr,NULL ChequeNumber,NULL Particulars,NULL CurrencyCode,a.CurrencyCode AcCurrencyCode,NULL CurrencyRate, " & _
                       " NULL CurrencyAmount,NULL ConversionRate,NULL TrfAcNo,NULL TrfAcName,NULL TrfBranchCode,NULL TrfBranchName,NULL CorrCurrencyCode,NULL tdbatchnumber, NULL CorrAcNo,NULL CorrAcName,NULL CorrBranchCode,NULL CorrBranchName,NULL MOFParticulars,NULL MOFChequeNo " & _
                       " FROM Accounts a LEFT OUTER JOIN AccountMapping am ON a.AcNo= am.AcNo ,AccountMaster b LEFT OUTER JOIN RegiondateMst r ON r.EnglishDate=b.LastOperationDate , Customer c" & _
                       " WHERE a.CustomerNumber=c.Code AND c.GroupNo IS NOT NULL "

                        If pFromGrpNo = pToGrpNo Then
                            mStrSQL = mStrSQL & " AND c.GroupNo = " & pFromGrpNo
                        Else
                            mStrSQL = mStrSQL & " AND c.GroupNo BETWEEN " & pFromGrpNo & " AND " & pToGrpNo
                        End If
                        ' NOT IN against the staged rows keeps an account from appearing both with
                        ' transactions and as a filler row.
                        mStrSQL = mStrSQL & " AND a.AcNo=b.AcNo" & _
                        " AND a.AcNo NOT IN(SELECT AcNo FROM " & mTmpTable & ")"

                        ' UNION ALL matches columns by position: the filler has the same 33
                        ' columns, its CorrCurrencyCode alias sits in the TrfCurrencyCode slot,
                        ' and the result takes the first query's names.
                        Dim ActualCString As String = mSqlQuery + vbCrLf + " UNION ALL " + vbCrLf + mStrSQL
                        mSqlQuery = ActualCString


                    End If

                    mRsGet = OpenDataTable(mSqlQuery, "TrnDaily", True)
                    ' Exit Try still runs the Finally block, so Oracle staging tables are dropped
                    ' on this path too.
                    Exit Try
                Else
                    ' For period 2, or a period-3 range wider than the working date, the daily
                    ' query is kept in mStrSQL1 and appended after the monthly result.
                    FlgExcludeAc = True
                    mStrSQL1 = mSqlQuery
                End If
            End If

            'Select the correct month table
            mCrtTmpTable = ""
            ' Monthly staging repeats the daily filters against mTrnTableName; the table is named
            ' TmpTrn on Oracle and #TmpTrn otherwise.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mCrtTmpTable = "TmpTrn"
                If pInd = 1 Then
                    If pFromAcNo = pToAcNo Then

                        mSqlQuery = "Create table " & mCrtTmpTable & " as" & _
                                            " SELECT m.* FROM " & mTrnTableName & " m" & _
                                            " WHERE m.Status=0 AND m.Authorised=1 " & _
                                            mFilterCond & " AND m.AcNo=" & pFromAcNo
                    Else
                        mSqlQuery = "Create table " & mCrtTmpTable & " as" & _
                                            " SELECT m.* FROM " & mTrnTableName & " m" & _
                                            " WHERE m.Status=0 AND m.Authorised=1 " & _
                                            mFilterCond & " AND m.AcNo BETWEEN " & _
                                            pFromAcNo & " AND " & pToAcNo
                    End If
                Else
                    If pFromGrpNo = pToGrpNo Then

                        mSqlQuery = "Create table " & mCrtTmpTable & " as" & _
                                            " SELECT m.* FROM " & mTrnTableName & " m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                            " AND c.GroupNo IS NOT NULL AND c.GroupNo = " & pFromGrpNo & mFilterCond

                    Else
                        mSqlQuery = "Create table " & mCrtTmpTable & " as" & _
                                            " SELECT m.* FROM " & mTrnTableName & " m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                            " AND c.GroupNo IS NOT NULL AND c.GroupNo BETWEEN " & _
                                            pFromGrpNo & " AND " & pToGrpNo & mFilterCond

                    End If

                End If
            Else
                mCrtTmpTable = "#TmpTrn"
                If pInd = 1 Then
                    If pFromAcNo = pToAcNo Then

                        mSqlQuery = "SELECT m.* INTO " & mCrtTmpTable & " FROM " & mTrnTableName & " m" & _
                                            " WHERE m.Status=0 AND m.Authorised=1 " & _
                                            mFilterCond & " AND m.AcNo=" & pFromAcNo
                    Else
                        mSqlQuery = "SELECT m.* INTO " & mCrtTmpTable & " FROM " & mTrnTableName & " m" & _
                                            " WHERE m.Status=0 AND m.Authorised=1 " & _
                                            mFilterCond & " AND m.AcNo BETWEEN " & _
                                            pFromAcNo & " AND " & pToAcNo
                    End If
                Else
                    If pFromGrpNo = pToGrpNo Then

                        mSqlQuery = "SELECT m.* INTO " & mCrtTmpTable & " FROM " & mTrnTableName & " m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                            " AND c.GroupNo IS NOT NULL AND c.GroupNo = " & pFromGrpNo & mFilterCond

                    Else
                        mSqlQuery = "SELECT m.* INTO " & mCrtTmpTable & " FROM " & mTrnTableName & " m, Accounts A, customer c where m.acno=a.acno and a.CustomerNumber=c.Code and m.Status=0 AND m.Authorised=1" & _
                                            " AND c.GroupNo IS NOT NULL AND c.GroupNo BETWEEN " & _
                                            pFromGrpNo & " AND " & pToGrpNo & mFilterCond

                    End If

                End If

            End If

            ' Only period 3 restricts dates; the staging statement already ends inside a WHERE
            ' clause, so the AND extends it. Equal From and To dates give an equality test,
            ' otherwise BETWEEN on the two quoted date strings.
            If pPeriodInd = 3 Then

                If pFromTrnDate = pToTrnDate Then
                    mSqlQuery = mSqlQuery & " AND m.TrnDate = '" & GetDateStringForSQL(pFromTrnDate, False) & "' "
                Else
                    mSqlQuery = mSqlQuery & " AND m.TrnDate BETWEEN '" & _
                                                GetDateStringForSQL(pFromTrnDate, False) & "' AND '" & GetDateStringForSQL(pToTrnDate, False) & "' "
                End If

            End If

            ExecuteQuery(mSqlQuery, False, 180)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Trf columns start as typed placeholders (0 and empty strings cast to fixed
                ' sizes) so the created table gets columns wide enough for the later UPDATEs.
                ' Balances is inner-joined on account and date, so a staged transaction appears
                ' only when Balances has a row for that account and date, and its opening and
                ' closing balances are those of that date.
                mSqlQuery = "CREATE TABLE TmpTop " & _
                      " AS SELECT am.OldAcNo,a.AcNo,a.Name,b.OpeningBalance,  " & _
                        " (SELECT NVL(SUM(dc.Amount),0) FROM " & mCrtTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr < 4 AND dc.Type IS NOT NULL AND dc.Type < 26) Credits, " & _
                        " (SELECT NVL(SUM(dc.Amount),0) FROM " & mCrtTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr > 3 AND dc.Type IS NOT NULL AND dc.Type < 26) Debits, " & _
                        " b.ClosingBalance,d.TrnDate,r.RegionDate,d.Auto,d.ScrollID, " & _
                        " CASE WHEN d.crdr < 4 THEN d.Amount ELSE 0 END CreditAmount, " & _
                        " CASE WHEN d.crdr > 3 THEN d.Amount ELSE 0 END DebitAmount, " & _
                        " d.CrDr,d.ChequeNumber,d.Particulars," & _
                           "CASE WHEN NVL(t.MOFAMount,0) = 0 THEN CAST(d.CurrencyCode AS NVARCHAR2(10)) ELSE  cast(t.MOFCurrencyCode as NVARCHAR2(10)) END AS CurrencyCode,a.CurrencyCode AcCurrencyCode,d.CurrencyRate, " & _
                            " CASE NVL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END AS CurrencyAmount,CASE NVL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END/d.Amount as ConversionRate " & _
                            " ,cast(0 as numeric(15,0)) TrfAcNo,cast('' as nvarchar2(200)) TrfAcName,cast(0 as int) TrfBranchCode,cast('' as nvarchar2(200)) TrfBranchName,cast('' as nvarchar2(20)) TrfCurrencyCode,d.tdbatchnumber " & _
                            " ,t.CorrAcNo,t.CorrAcName,t.CorrBranchCode,t.CorrBranchName,t.MOFParticulars,t.chequeno AS MOFChequeNo " & _
                         " FROM " & mCrtTmpTable & " d LEFT OUTER JOIN AccountMapping am ON d.AcNo= am.AcNo " & _
                          "  LEFT OUTER JOIN TrnSpl t ON d.TrnDate=t.TrnDate AND d.Auto=t.TrnNo AND d.BranchCode=t.BranchCode " & _
                           "  LEFT OUTER JOIN RegiondateMst r ON r.EnglishDate=d.TrnDate " & _
                            "  ,Accounts a,AccountMaster m,Balances b,Currency y " & _
                         " WHERE a.AcNo=d.AcNo AND a.AcNo=m.AcNo AND d.AcNo = b.AcNo AND d.TrnDate = b.TrnDate AND y.Code=d.CurrencyCode "
                CntTop = ExecuteQuery(mSqlQuery, False, 180)

                ' The index matches the date-and-batch lookup the next UPDATE makes for every
                ' TmpTop row.
                ExecuteQuery("create index index01 on TmpTop (TrnDate,TDBatchNumber)", False, 180)
                ' For each row, looks for a counterpart leg in the month table or view: same date
                ' and batch, another account, opposite CrDr, counterpart CrDr 3 or 6, status 0,
                ' authorised and not system-generated; rownum < 2 takes one. A row with no
                ' counterpart gets NULL, because a scalar subquery with no rows yields NULL.
                ' Period 3 adds the date range to narrow the scan.
                mSqlQuery = "Update TmpTop a Set (TrfAcNo,TrfBranchCode ) = " & _
                 "(SELECT ab.AcNo, ab.branchcode From " & _
                  mTrnTableName & " ab WHERE " & _
                  IIf(pPeriodInd = 3, " ab.TrnDate BETWEEN '" & _
                                        GetDateStringForSQL(pFromTrnDate, False) & "' AND '" & GetDateStringForSQL(pToTrnDate, False) & "' and ", "") & _
                  " a.TrnDate = ab.TrnDate AND a.TDBatchNumber = ab.TDBatchNumber and ab.status=0 and ab.CrDr IN (3,6) and ab.Authorised = 1 and NVL(ab.SystemGenerated,0)=0 and a.CrDr <> ab.CrDr AND a.AcNo <> ab.AcNo and rownum < 2) "
                ExecuteQuery(mSqlQuery, False, 180)
                ' Depends on TrfAcNo from the previous UPDATE; rows whose TrfAcNo is NULL find no
                ' account and get NULL name and currency.
                mSqlQuery = "Update TmpTop a Set (TrfAcName,TrfCurrencyCode ) = " & _
                 "(SELECT ac.name, ac.CurrencyCode From Accounts ac WHERE a.TrfAcNo = ac.AcNo and rownum < 2)"
                ExecuteQuery(mSqlQuery, False, 180)
                ' Depends on TrfBranchCode from the first UPDATE.
                mSqlQuery = "Update TmpTop a Set TrfBranchName= " & _
                "(sELECT b.name From BranchMaster b WHERE a.TrfBranchCode=b.code and rownum < 2)"
                ExecuteQuery(mSqlQuery, False, 180)
                mSqlQuery = "Select * from TmpTop "

            Else
                ' These indexes support the correlated Credits and Debits subqueries (TrnDate,
                ' AcNo, CrDr, Type) and the joins on Auto, BranchCode and CurrencyCode in the next
                ' statement.
                ExecuteQuery("create index " & mCrtTmpTable & "01 on " & mCrtTmpTable & " (TrnDate)", False, 180)
                ExecuteQuery("create index " & mCrtTmpTable & "02 on " & mCrtTmpTable & " (AcNo)", False, 180)
                ExecuteQuery("create index " & mCrtTmpTable & "03 on " & mCrtTmpTable & " (CrDr)", False, 180)
                ExecuteQuery("create index " & mCrtTmpTable & "04 on " & mCrtTmpTable & " (Type)", False, 180)
                ExecuteQuery("create index " & mCrtTmpTable & "05 on " & mCrtTmpTable & " (Auto)", False, 180)
                ExecuteQuery("create index " & mCrtTmpTable & "06 on " & mCrtTmpTable & " (BranchCode)", False, 180)
                ExecuteQuery("create index " & mCrtTmpTable & "07 on " & mCrtTmpTable & " (CurrencyCode)", False, 180)

                ' SELECT ... INTO creates #TmpTop in one step with the same column order as the
                ' Oracle TmpTop; unlike the Oracle text it joins only Accounts and Balances, not
                ' AccountMaster or Currency.
                mSqlQuery = " SELECT am.OldAcNo,a.AcNo,a.Name,b.OpeningBalance,  " & _
             " (SELECT ISNULL(SUM(dc.Amount),0) FROM " & mCrtTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr < 4 AND dc.Type IS NOT NULL AND dc.Type < 26) Credits, " & _
             " (SELECT ISNULL(SUM(dc.Amount),0) FROM " & mCrtTmpTable & " dc WHERE dc.TrnDate = d.TrnDate AND dc.Acno = d.Acno AND dc.CrDr > 3 AND dc.Type IS NOT NULL AND dc.Type < 26) Debits, " & _
             " b.ClosingBalance,d.TrnDate,r.RegionDate,d.Auto,d.ScrollID, " & _
             " CASE WHEN d.crdr < 4 THEN d.Amount ELSE CAST(0 AS Money) END CreditAmount, " & _
             " CASE WHEN d.crdr > 3 THEN d.Amount ELSE CAST(0 AS Money) END DebitAmount, " & _
             " d.CrDr,d.ChequeNumber,d.Particulars," & _
              "CASE ISNULL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyCode ELSE t.MOFCurrencyCode END AS CurrencyCode,a.CurrencyCode AcCurrencyCode,d.CurrencyRate, " & _
               " isnull((select   top 1 t.amount  From TrnCrossCurrency t where t.trndate = d.trndate And d.tdbatchnumber = t.tdbatchnumber and t.currencycode=d.currencycode  and d.branchcode=t.branchcode and t.crdr<>d.crdr and t.acno<>d.acno order by t.acno) ,CASE ISNULL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END) " & _
             " AS CurrencyAmount,isnull((select   top 1 t.amount  From TrnCrossCurrency t where t.trndate = d.trndate And d.tdbatchnumber = t.tdbatchnumber and t.currencycode=d.currencycode  and d.branchcode=t.branchcode and t.crdr<>d.crdr and t.acno<>d.acno order by t.acno) ,CASE ISNULL(t.MOFAMount,0) WHEN 0 THEN d.CurrencyAmount ELSE t.MOFAmount END)/d.Amount as ConversionRate" & _
             " ,cast(0 as numeric(15,0)) TrfAcNo,cast('' as nvarchar(200)) TrfAcName,cast(0 as int) TrfBranchCode,cast('' as nvarchar(200)) TrfBranchName,cast('' as nvarchar(20)) TrfCurrencyCode,d.tdbatchnumber " & _
               " ,t.CorrAcNo,t.CorrAcName,t.CorrBranchCode,t.CorrBranchName,t.MOFParticulars,t.chequeno AS MOFChequeNo " & _
             " Into #TmpTop FROM " & mCrtTmpTable & " d LEFT OUTER JOIN AccountMapping am ON d.AcNo= am.AcNo " & _
             "  LEFT OUTER JOIN TrnSpl t ON d.TrnDate=t.TrnDate AND d.Auto=t.TrnNo AND d.BranchCode=t.BranchCode " & _
             "  LEFT OUTER JOIN RegiondateMst r ON r.EnglishDate=d.TrnDate " & _
              "  ,Accounts a,Balances b " & _
             " WHERE a.AcNo=d.AcNo AND d.AcNo = b.AcNo AND d.TrnDate = b.TrnDate and d.branchcode=d.branchcode  "
                CntTop = ExecuteQuery(mSqlQuery, False, 180)

                ExecuteQuery("create index index01 on #TmpTop (TrnDate,TDBatchNumber,CrDr,AcNo)", False, 180)
                ' UPDATE ... FROM joins each row to its counterpart legs under the same rules as
                ' the Oracle UPDATE; if several legs match, SQL Server applies one of them, and a
                ' row with no match keeps the 0 and empty placeholders.
                mSqlQuery = "Update #TmpTop Set TrfAcNo=ab.AcNo,TrfBranchCode=ab.branchcode From #TmpTop a, " & mTrnTableName & " ab WHERE " & _
                  IIf(pPeriodInd = 3, " ab.TrnDate BETWEEN '" & _
                                       GetDateStringForSQL(pFromTrnDate, False) & "' AND '" & GetDateStringForSQL(pToTrnDate, False) & "' and ", "") & _
                  " a.TrnDate = ab.TrnDate AND a.TDBatchNumber = ab.TDBatchNumber and ab.status=0 and ab.CrDr IN (3,6) and ab.Authorised = 1 and ISNULL(ab.SystemGenerated,0)=0 and a.CrDr <> ab.CrDr AND a.AcNo <> ab.AcNo "
                ExecuteQuery(mSqlQuery, False, 180)
                ' Indexed after TrfAcNo and TrfBranchCode are filled, ahead of the two lookups
                ' that join on them.
                ExecuteQuery("create index index02 on #TmpTop (TrfAcNo)", False, 180)
                ExecuteQuery("create index index03 on #TmpTop (TrfBranchCode)", False, 180)
                mSqlQuery = "Update #TmpTop Set TrfAcName=ac.name,TrfCurrencyCode=ac.CurrencyCode From #TmpTop a, Accounts ac WHERE a.TrfAcNo = ac.AcNo"
                ExecuteQuery(mSqlQuery, False, 180)
                mSqlQuery = "Update #TmpTop Set TrfBranchName=b.name From #TmpTop a, BranchMaster b WHERE a.TrfBranchCode=b.code "
                ExecuteQuery(mSqlQuery, False, 180)
                mSqlQuery = "Select * from #TmpTop "

            End If

            ' Group filler for the monthly result: it leaves out accounts present in the monthly
            ' staging table and, when daily rows will be appended, those in the daily staging
            ' table too, so each group account appears either with its transactions or as one
            ' filler row.
            If pInd = 2 Then
                mStrSQL = " SELECT am.OldAcNo,a.AcNo,a.Name,a.OpeningBalance,NULL Credits,NULL Debits,b.ClearBalance ClosingBalance " & _
               " ,b.LastOperationDate AS TrnDate,r.RegionDate AS RegionDate,NULL Auto,NULL ScrollID,NULL CreditAmount,NULL DebitAmount, NULL CrDr,NULL ChequeNumber,NULL Particulars,NULL CurrencyCode,a.CurrencyCode AcCurrencyCode,NULL CurrencyRate, " & _
               " NULL CurrencyAmount,NULL ConversionRate,NULL TrfAcNo,NULL TrfAcName,NULL TrfBranchCode,NULL TrfBranchName,NULL CorrCurrencyCode,NULL tdbatchnumber,NULL CorrAcNo,NULL CorrAcName,NULL CorrBranchCode,NULL CorrBranchName,NULL MOFParticulars, NULL MOFChequeNo " & _
               " FROM Accounts a LEFT OUTER JOIN AccountMapping am ON a.AcNo= am.AcNo ,AccountMaster b LEFT OUTER JOIN RegiondateMst r ON r.EnglishDate=b.LastOperationDate, Customer c" & _
               " WHERE a.CustomerNumber=c.Code AND c.GroupNo IS NOT NULL "

                If pFromGrpNo = pToGrpNo Then
                    mStrSQL = mStrSQL & " AND c.GroupNo = " & pFromGrpNo
                Else
                    mStrSQL = mStrSQL & " AND c.GroupNo BETWEEN " & pFromGrpNo & " AND " & pToGrpNo
                End If
                mStrSQL = mStrSQL & " AND a.AcNo=b.AcNo" & _
                " AND a.AcNo NOT IN(SELECT Distinct AcNo FROM " & mCrtTmpTable & ")"
                If FlgExcludeAc Then
                    mStrSQL = mStrSQL & " AND a.AcNo NOT IN(SELECT Distinct AcNo FROM " & mTmpTable & ")"
                End If

                ' The filler follows the monthly rows; its 33 columns line up by position as in
                ' the daily-only branch.
                Dim ActualCString As String = mSqlQuery + vbCrLf + " UNION ALL " + vbCrLf + mStrSQL
                mSqlQuery = ActualCString
            End If

            ' Daily rows saved in mStrSQL1 go last, giving monthly, then filler, then daily rows.
            If FlgExcludeAc Then
                Dim ActualCString As String = mSqlQuery + vbCrLf + " UNION ALL " + vbCrLf + mStrSQL1
                mSqlQuery = ActualCString
            End If

            mRsGet = OpenDataTable(mSqlQuery, "TrnMonthly", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMofAcTrnsForDAB", gModuleName, True)
        Finally
            ' Only Oracle's staging tables are real tables; they are dropped here whether the
            ' method succeeded, failed or left through Exit Try, so the next call can create them
            ' again under the same names.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist("TmpTop", True)
                ' mTmpTable stays empty when no daily staging happened, so no drop is attempted
                ' for it.
                If mTmpTable <> "" Then DropTableExist(mTmpTable, True)
                ' On the daily-only path mCrtTmpTable is never assigned; VB compares a Nothing
                ' string as equal to "", so the drop is skipped.
                If mCrtTmpTable <> "" Then DropTableExist(mCrtTmpTable, True)
            End If
        End Try

        GetMofAcTrnsForDAB = mRsGet

    End Function

    ''' <summary>
    ''' Finds TrnSpl rows by cheque number; the number is concatenated unquoted, and several rows
    ''' can share one cheque number. GetMofAcTrnsForDAB exposes the same column as MOFChequeNo.
    ''' </summary>
    Public Function GetRecordByChequeNo(ByVal lngChequeNo As Long, Optional ByRef sQuery As Object = Nothing) As DataTable


        'Returns TrnSpl record on cheque no
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            If IsNothing(sQuery) = True Then
                mStrSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnSpl  where chequeno= " & lngChequeNo

            Else
                mStrSQL = sQuery
            End If
            mRsGet = OpenDataTable(mStrSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        GetRecordByChequeNo = mRsGet
        Exit Function


    End Function

    Public Function GetAcDetails(ByVal dblacno As Double) As DataTable


        'Returns account related details
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            ' Returns one row holding the account's ISMOF and BASETYPE, with NULLs shown as 0; the
            ' null-substitution function name comes from GetIsNullForSQL. An unknown account gives
            ' an empty table.
            mStrSQL = "select " & GetIsNullForSQL() & "(ismof,0) as ISMOF," & GetIsNullForSQL() & "(basetype,0) as BASETYPE from accounts where acno =" & dblacno

            mRsGet = OpenDataTable(mStrSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        GetAcDetails = mRsGet
        Exit Function

    End Function

    Public Function GetMofAccountsList() As DataTable


        'Returns MOF Accounts List
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            ' Lists accounts flagged ismof = 1 (NULL counts as 0) whose status is not 9 and whose
            ' authorised value is 0.
            mStrSQL = "select AcNo,Name from accounts where " & GetIsNullForSQL() & "(ismof,0)=1 and status<>9 and authorised=0"
            mRsGet = OpenDataTable(mStrSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMofAccountsList", gModuleName, True)
        End Try
        GetMofAccountsList = mRsGet
        Exit Function

    End Function

    Public Function GetMofAcTypeList(ByVal pCurrencyCode As String) As DataTable

        Dim mRsGet As DataTable
        Dim mStrSQL As String
        'Returns MOF account types
        Try
            ' Distinct account types used by flagged accounts, where the account's currency equals
            ' the type's currency ignoring case.
            mStrSQL = "select Distinct at.Code,at.AlphaCode,at.CurrencyCode from accounts a, AccountType at " & _
                        " where a.ismof=1 and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode)"
            ' Appending "" turns a Nothing pCurrencyCode into an empty string, so Nothing and ""
            ' both skip the currency filter; otherwise the code is trimmed, upper-cased and has
            ' quotes doubled, so "usd " becomes 'USD'.
            If pCurrencyCode & "" <> "" Then
                mStrSQL = mStrSQL & " and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper().Trim().Replace("'", "''") & "' "
            End If
            mRsGet = OpenDataTable(mStrSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMofAcTypeList", gModuleName, True)
        End Try

        GetMofAcTypeList = mRsGet
        Exit Function

    End Function

    ''' <summary>
    ''' Returns its results through pRefNoRequired and pRefNoUnique instead of a value.
    ''' </summary>
    Public Sub GetBankRefNoParameters(ByVal pPurposeCode As Short, ByRef pRefNoRequired As Short, ByRef pRefNoUnique As Short)
        Dim mRsGet As DataTable = Nothing
        Try
            ' MAX without GROUP BY returns one row even when no TrnPurpose row matches, with NULLs
            ' in both columns.
            mRsGet = OpenDataTable("Select max(RefNoRequired) RefNoRequired,max(RefNoUnique) RefNoUnique from TrnPurpose where code=" & pPurposeCode, "", True)
            If mRsGet.Rows.Count = 0 Then
                pRefNoRequired = 0
                pRefNoUnique = 0
                Exit Sub
            End If
            ' A NULL becomes "" through ToString and Val turns "" into 0, so an unknown purpose
            ' code leaves both outputs at 0.
            pRefNoRequired = Val(mRsGet.Rows(0)("RefNoRequired").ToString)
            pRefNoUnique = Val(mRsGet.Rows(0)("RefNoUnique").ToString)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankRefNoParameters", gModuleName, True)
        End Try
        Exit Sub
    End Sub

    Public Function GetPurposeDetailsByRefNo(ByVal pBankRefNo As Integer) As DataTable
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            ' Reads every TrnPurposeDetails row that carries the given bank reference number; more
            ' than one row can come back.
            mStrSQL = "Select " & dbHelper.GetFieldNames("TrnPurposeDetails") & " from TrnPurposeDetails where BankRefNo=" & pBankRefNo
            mRsGet = OpenDataTable(mStrSQL, "TrnPurposeDetails", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        GetPurposeDetailsByRefNo = mRsGet
        Exit Function
    End Function

    'Purpose 
    Public Function GetRecordTrnPurposeDetails(ByVal pDailyAuto As Integer, ByVal pTrnDate As Date, ByVal pTrnBranch As Integer, _
                                               ByRef mPurposeCode As Integer, ByRef mBankRefNo As Integer) As Boolean
        Dim mRsGet As DataTable
        Dim mStrSQL As String
        Try
            ' Outputs are cleared first so a missing row leaves them at 0 instead of keeping the
            ' caller's old values.
            mPurposeCode = 0
            mBankRefNo = 0

            ' Looks the row up by the daily transaction's key: its Auto number, date and branch.
            mStrSQL = "Select " & dbHelper.GetFieldNames("TrnPurposeDetails") & " from TrnPurposeDetails where DailyAuto=" & pDailyAuto & _
                                " and TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' and TrnBranch=" & pTrnBranch
            mRsGet = OpenDataTable(mStrSQL, "TrnPurposeDetails", True)

            ' When several rows match, only the first one read supplies the outputs.
            If mRsGet.Rows.Count > 0 Then
                mPurposeCode = Val(mRsGet.Rows(0)("PurposeCode").ToString)
                mBankRefNo = Val(mRsGet.Rows(0)("BankRefNo").ToString)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordTrnPurposeDetails", gModuleName, True)
        End Try
        Exit Function
    End Function

    Public Function InsertUpdateTrnPurposeDetails(ByVal pInsUpdate As Enums.EnumClass.DataUpdateEnum, ByVal pDailyAuto As Integer, _
                                ByVal pTrnDate As Date, ByVal pTrnBranch As Integer, ByVal pPurposeCode As Short, ByVal pBankRefNo As Integer, _
                                ByVal pTDBatchNo As Integer, ByVal pScrollID As Integer) As Boolean
        Dim mStrSQL As String
        Dim mRowInserted As Integer
        Try
            ' Any pInsUpdate other than Insert runs the Update; it matches on all five key columns
            ' and changes only PurposeCode and BankRefNo.
            If pInsUpdate = Enums.EnumClass.DataUpdateEnum.Insert Then
                mStrSQL = "Insert into TrnPurposeDetails (DailyAuto,TrnDate,TrnBranch,PurposeCode,BankRefNo,TDBatchNo,ScrollID) " & _
                            " values (" & pDailyAuto & ",'" & GetDateStringForSQL(pTrnDate, False) & "'," & pTrnBranch & "," & _
                            pPurposeCode & "," & pBankRefNo & "," & pTDBatchNo & "," & pScrollID & ")"
            Else
                mStrSQL = "Update TrnPurposeDetails set PurposeCode=" & pPurposeCode & ",BankRefNo=" & pBankRefNo & _
                        " where DailyAuto=" & pDailyAuto & " and TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                        " and TrnBranch=" & pTrnBranch & " and TDBatchNo=" & pTDBatchNo & " and ScrollID=" & pScrollID
            End If


            ' True means the statement ran without error; an Update that matches no row also
            ' returns True, since the row count in mRowInserted is not compared.
            mRowInserted = ExecuteQuery(mStrSQL, True, 180)
            InsertUpdateTrnPurposeDetails = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateTrnPurposeDetails", gModuleName, True)
        End Try
        Exit Function
    End Function

End Class
