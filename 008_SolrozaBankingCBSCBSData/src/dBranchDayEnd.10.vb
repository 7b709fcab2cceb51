' Builds a day's cash book for one branch or for all branches: one row per account with credit and
' debit amounts and voucher counts split by the transaction's crdr code. It also returns, through
' ByRef arguments, the cash GL account's opening balance and the day's cash credit and debit
' totals. GetCashBookRs either hands the whole job to the vstl_REPCashBook stored procedure or
' builds the result from SQL text through two work tables. CBTable1 takes one row per account and
' crdr code, CBTable2 folds those rows into one row per account with totals, and a final query
' picks the shape of the result. The work tables are created, read and dropped within one call. On
' SQL Server the Finally block closes the connection; on other engines it drops the tables.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' pDate is the book date. A pBrCode of Nothing leaves out the branch filter, and an empty
    ''' pCurrencyCode leaves out the currency filter. mFromAcType to mToAcType bounds M.AcType
    ''' inclusively, from 0 to 999 by default. blnPLSeperate lists type 2 accounts one by one
    ''' alongside type 1. pForGLPLConsole and blnCompressed choose the result shape, and the console
    ''' form wins if both are set. GLPL with an mAcNatureVal other than 100 limits the totals table
    ''' to GLPL accounts of that nature. rpOpeningBal, rpTotalCrCash and rpTotalDrCash are outputs.
    ''' </summary>
    Public Function GetCashBookRs(ByVal pDate As Date, ByRef rpOpeningBal As Decimal, ByRef rpTotalCrCash As Decimal, ByRef rpTotalDrCash As Decimal, Optional ByVal pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromAcType As Integer = 0, Optional ByVal mToAcType As Integer = 999, Optional ByVal blnPLSeperate As Boolean = False, Optional ByVal pForGLPLConsole As Boolean = False, Optional ByVal mAcNatureVal As Short = 100, Optional ByVal GLPL As Boolean = False, Optional ByVal blnExclFritrn As Boolean = False, Optional ByVal blnExclPLInit As Boolean = False, Optional ByVal blnCompressed As Boolean = False) As DataTable
        '============================================================
        'Purpose    :   Function returns Cash Book Resultset object
        'Date       :   04/07/2006
        '============================================================

        Dim mSQLStr As New System.Text.StringBuilder
        ' Reused for each helper result in turn: the cash total row, the cash GL account lookup
        ' and the opening balance row.
        Dim RsTemp As DataTable
        ' The table handed back to the caller, coming either from the stored procedure or from one
        ' of the three final queries.
        Dim RsTemp1 As DataTable
        Dim vUseNRE As Boolean
        ' Work table names. CBTable1 receives one row per account (or GL roll-up) and crdr code.
        ' CBTable2 receives one row per account with the six sums, the four totals and their
        ' voucher counts.
        Dim CBTable1 As String
        Dim CBTable2 As String
        Dim mLastMonthlyGenTrnDate As Double
        Dim GLAcNo As Double
        Dim mWorkingDate As Date
        Dim strOr As String = String.Empty
        Dim strOr1 As String
        Dim dbBalances As dBalances
        Dim oDataCommon As DataCommon
        Dim osqlPara() As SqlParameter
        Dim strBranchCode As String


        ' Starts as the currency test or as empty, then collects the account type range and the
        ' voucher exclusions. Every piece ends in And, so the fixed conditions that follow can be
        ' appended directly.
        Dim filterCondition As Object
        Dim TrnDateStr As String
        Dim strTrnTable As String
        Dim strPLAcType As String = ""
        Dim strOtherAcType As String = ""
        Dim strVoucherToExclude As String = ""
        Dim strVoucherToContinue As String = ""

        Try
            oDataCommon = New DataCommon
            ' The result of this call decides the path. True on SQL Server sends the whole report
            ' to the stored procedure; any other outcome builds the report from the SQL text
            ' below.
            vUseNRE = oDataCommon.ExecuteByStoredProcedure(StoredProcedureType.vstl_REPCashBook)
            oDataCommon = Nothing
            If vUseNRE = True AndAlso DBType = DataBaseTypeEnum.SQLSERVER Then
                ' ReDim with an upper bound of 11 gives twelve slots, indexes 0 through 11, one
                ' for each parameter below.
                ReDim osqlPara(11)
                osqlPara(0) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.Date, pDate, System.Data.ParameterDirection.Input)
                osqlPara(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int16, pBrCode, System.Data.ParameterDirection.Input)
                osqlPara(2) = GetDBParameterWithoutCMD("@CurrencyCode", System.Data.DbType.String, pCurrencyCode, System.Data.ParameterDirection.Input)
                osqlPara(3) = GetDBParameterWithoutCMD("@FromAcType", System.Data.DbType.Int16, mFromAcType, System.Data.ParameterDirection.Input)
                osqlPara(4) = GetDBParameterWithoutCMD("@ToAcType", System.Data.DbType.Int16, mToAcType, System.Data.ParameterDirection.Input)
                ' The three balances are output parameters. The current ByRef values only seed
                ' them, and they are read back after the call.
                osqlPara(5) = GetDBParameterWithoutCMD("@OpeningBal", System.Data.DbType.Currency, rpOpeningBal, System.Data.ParameterDirection.Output)
                osqlPara(6) = GetDBParameterWithoutCMD("@TotalCrCash", System.Data.DbType.Currency, rpTotalCrCash, System.Data.ParameterDirection.Output)
                osqlPara(7) = GetDBParameterWithoutCMD("@TotalDrCash ", System.Data.DbType.Currency, rpTotalDrCash, System.Data.ParameterDirection.Output)
                osqlPara(8) = GetDBParameterWithoutCMD("@blnExclFritrn", System.Data.DbType.Byte, blnExclFritrn, System.Data.ParameterDirection.Input)
                osqlPara(9) = GetDBParameterWithoutCMD("@blnExclPLInit", System.Data.DbType.Byte, blnExclPLInit, System.Data.ParameterDirection.Input)
                osqlPara(10) = GetDBParameterWithoutCMD("@blnCompressed", System.Data.DbType.Byte, blnCompressed, System.Data.ParameterDirection.Input)
                osqlPara(11) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, System.Data.ParameterDirection.ReturnValue)
                ' The procedure's rows are returned as they come. None of the filters, grouping or
                ' opening balance logic below runs on this path, but Finally still closes the
                ' connection.
                RsTemp1 = OpenDataTableWithStoredProc("vstl_REPCashBook", osqlPara, False, 0, True)
                ' Each DBNull output becomes 0, so the three ByRef arguments always end as
                ' numbers.
                If Not IsDBNull(osqlPara(5).Value) Then
                    rpOpeningBal = osqlPara(5).Value
                Else
                    rpOpeningBal = 0
                End If
                If Not IsDBNull(osqlPara(6).Value) Then
                    rpTotalCrCash = osqlPara(6).Value
                Else
                    rpTotalCrCash = 0
                End If
                If Not IsDBNull(osqlPara(7).Value) Then
                    rpTotalDrCash = osqlPara(7).Value
                Else
                    rpTotalDrCash = 0
                End If
                osqlPara = Nothing
                Return RsTemp1
            End If
            ' mSQLStr holds one statement at a time. It is emptied before each new statement is
            ' built.
            mSQLStr.Length = 0
            mLastMonthlyGenTrnDate = 0
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' Suffixing the names with the time to the second keeps a fresh name per call.
                ' With hh, the same clock time in the morning and the afternoon yields the same
                ' suffix. On SQL Server the # prefix makes the tables local to the session. On
                ' Oracle they are ordinary tables shared by all sessions, so their names carry a
                ' suffix unique to this call, and the Finally block drops them.
                CBTable1 = "#CB1" & Now.ToString("ddMMyyhhmmss")
                CBTable2 = "#CB2" & Now.ToString("ddMMyyhhmmss")
            Else
                ' The first 20 hex digits of a new GUID, upper-cased, follow CB1 or CB2, giving a
                ' 23-character table name.
                Dim vTblSuffix As String = System.Guid.NewGuid().ToString("N").Substring(0, 20).ToUpper()
                CBTable1 = "CB1" & vTblSuffix
                CBTable2 = "CB2" & vTblSuffix
            End If
            RsTemp = New DataTable
            ' Any leftover table with the same name is dropped first, because both SELECT INTO and
            ' CREATE TABLE AS fail when the target table already exists.
            DropTableExist(CBTable1, True)
            DropTableExist(CBTable2, True)
            'Change of GetWorkingDate
            If Not IsNothing(pBrCode) Then
                ' The working date decides both the transaction table and how the opening balance
                ' is found. When no branch is given, the call passes 9999 as the branch argument.
                mWorkingDate = GetWorkingDate(CLng(pBrCode))
            Else
                mWorkingDate = GetWorkingDate(9999)
            End If
            ' mWorkingDate is a Date, which is never DBNull, so this test is True on every call
            ' and the whole build below runs.
            If Not IsDBNull(mWorkingDate) Then
                ' The date becomes a quoted literal in SQLDATEFORMAT(False) form. The fragment
                ' ends in and so that the next fragment can follow it directly.
                TrnDateStr = " TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False)) & "' and"
                If IsNothing(pBrCode) Then
                    strBranchCode = ""
                Else
                    ' pBrCode goes into the SQL as text. For branch 5 the fragment reads
                    ' M.BranchCode = 5 And.
                    strBranchCode = " M.BranchCode = " & pBrCode & " And "
                End If
                If pCurrencyCode = "" Then
                    filterCondition = ""
                    strOr1 = ""
                Else
                    ' The comparison is on upper case, and single quotes are doubled. For example,
                    ' usd yields UPPER(AM.CurrencyCode) = 'USD' And.
                    filterCondition = " UPPER(AM.CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "' And "
                End If
                ' BETWEEN includes both ends. With the defaults the range is 0 to 999, and
                ' mFromAcType 2 with mToAcType 2 keeps only type 2.
                filterCondition = filterCondition & " m.actype between " & mFromAcType & " and " & mToAcType & " and "

                If blnExclFritrn = True Then
                    ' Rows whose VoucherTakenFrom is 191 stay only when FriTransIndicator is not
                    ' 1, with NULL counting as 0. Rows from 195 stay only when TokenId is not 'Y',
                    ' with NULL counting as empty. Rows from any other source pass both tests.
                    strVoucherToExclude = " ( m.VoucherTakenFrom<>191 Or (m.VoucherTakenFrom=191 and IsNull(M.FriTransIndicator,0)<>1) )  and ( m.VoucherTakenFrom<>195 Or (m.VoucherTakenFrom=195 and IsNull(M.TokenId,'')<>'Y') ) and "
                End If
                If blnExclPLInit = True Then
                    ' Drops every row whose VoucherTakenFrom is 1037 or 1059.
                    strVoucherToContinue = " m.VoucherTakenFrom<>1037 and m.VoucherTakenFrom<>1059 and "
                End If
                filterCondition = filterCondition & strVoucherToExclude & strVoucherToContinue
                ' Past dates read the month table that GetTrnMonthTableName gives for pDate, while
                ' the working date reads DailyTransactions. The trailing space is required because
                ' several selects append M straight after the table name. It makes
                ' DailyTransactions M an alias rather than DailyTransactionsM.
                If pDate <> mWorkingDate Then
                    strTrnTable = "MonthlyTransactions "
                    strTrnTable = GetTrnMonthTableName(pDate, True) & " "
                Else
                    strTrnTable = "DailyTransactions "
                End If
                ' Decides which types are listed account by account and which are folded into
                ' their GL account. When False, type 1 is listed per account and types 2 and up
                ' are rolled up per GL account. When True, types 1 and 2 are listed per account
                ' and types 3 and up are rolled up. Each type lands in exactly one of the two
                ' groups.
                If blnPLSeperate = True Then
                    strPLAcType = " M.AcType in (1,2) "
                    strOtherAcType = " M.AcType>2 "
                Else
                    strPLAcType = " M.AcType=1 "
                    strOtherAcType = " M.AcType>1 "
                End If
                Dim isSDCB As Boolean = False
                Dim strConsoleBal As String = ""
                Dim strConsoleGrp As String = ""
                Try
                    ' Appending an empty string turns a missing BankShortName into an empty
                    ' string, so ToUpper never runs on Nothing. A configuration error is swallowed
                    ' and leaves isSDCB False.
                    If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "SDCB" Then
                        isSDCB = True
                    End If
                Catch ex As Exception
                End Try
                ' The SDCB build adds a ClearBalance column to every row. It is written in SQL
                ' Server syntax (SELECT INTO, TOP, IsNull) whatever DBType is.
                If isSDCB = True Then
                    Dim SDCB_Cond As String = ""
                    ' On the working date the balance is the live one: the BranchGLPL closing
                    ' balance for base type 1, or the AccountMaster clear balance otherwise. For a
                    ' past date it is the latest Balances row on or before the transaction date,
                    ' else the earliest row after it, else the live value.
                    If pDate = mWorkingDate Then
                        SDCB_Cond = ",case am.basetype when 1 then (select closingbalance from branchglpl where acno=m.acno and branchcode=m.branchcode) else (select clearbalance from accountmaster where acno=m.acno) end ClearBalance "
                    Else
                        SDCB_Cond = ",case am.basetype when 1 then isnull((Select top 1 closingbalance from Balances where acno=m.acno and trndate<=m.trndate order by trndate desc),isnull((Select top 1 closingbalance from Balances where acno=m.acno and trndate>m.trndate order by trndate),(select closingbalance from branchglpl where acno=m.acno and branchcode=m.branchcode))) else isnull((Select top 1 closingbalance from Balances where acno=m.acno and trndate<=m.trndate order by trndate desc),isnull((Select top 1 closingbalance from Balances where acno=m.acno and trndate>m.trndate order by trndate),(select clearbalance from accountmaster where acno=m.acno))) end ClearBalance"
                    End If
                    ' There are six selects, one per crdr code. Each puts SUM(amount) and
                    ' COUNT(amount) into the column pair for its code (1 crcash, 2 crclg, 3 crtrf,
                    ' 4 drcash, 5 drclg, 6 drtrf) and 0 everywhere else, so the union lines up
                    ' column by column. The INTO on the first select receives the whole UNION ALL.
                    ' Grouping adds branchcode, basetype and trndate because the ClearBalance
                    ' subqueries refer to them.
                    mSQLStr.Append("SELECT M.AcType as AccountType,M.acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & SDCB_Cond & " into [dbo].[" & CBTable1 & "] from " & strTrnTable & " M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND " & strPLAcType & " AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND isnull(M.FriTransIndicator,0)<2 GROUP BY  m.branchcode,am.basetype,M.AcType,M.acno ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    ' GetIsNullForSQL is called here without parentheses, which VB allows. Its
                    ' text is used as the name of the null-replacing function.
                    mSQLStr.Append("SELECT M.AcType As AccountType,M.Acno,0 AS crcash,Sum(M.Amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf  " & SDCB_Cond & " From " & strTrnTable & " M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=2 AND " & strPLAcType & " AND " & GetIsNullForSQL & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL & "(FriTransIndicator,0)<2 GROUP BY m.branchcode,am.basetype,M.AcType,M.acno ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,Sum(M.Amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf  " & SDCB_Cond & " From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=3 AND " & strPLAcType & " AND " & GetIsNullForSQL & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL & "(FriTransIndicator,0)<2 GROUP BY m.branchcode,am.basetype,M.AcType,M.acno ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,Sum(M.Amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf  " & SDCB_Cond & " From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=4 AND " & strPLAcType & " AND " & GetIsNullForSQL & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL & "(FriTransIndicator,0)<2 GROUP BY m.branchcode,am.basetype,M.AcType,M.acno ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,Sum(M.Amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf  " & SDCB_Cond & " From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=5 AND " & strPLAcType & " AND " & GetIsNullForSQL & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL & "(FriTransIndicator,0)<2 GROUP BY m.branchcode,am.basetype,M.AcType,M.acno ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    ' TrnDateStr and filterCondition swap places in this select only. Both end
                    ' with and, so the WHERE clause means the same.
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,Sum(M.Amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) As vdrtrf  " & SDCB_Cond & " From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & TrnDateStr & filterCondition & " crdr=6 AND " & strPLAcType & " AND " & GetIsNullForSQL & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL & "(FriTransIndicator,0)<2 GROUP BY m.branchcode,am.basetype,M.AcType,M.acno ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    ' Roll-up rows carry a GL account number rather than the transaction account.
                    ' The balance lookup is therefore rebuilt against a.GLAccountNumber, and its
                    ' base type is read from Accounts.
                    If pDate = mWorkingDate Then
                        SDCB_Cond = ",case (select basetype from accounts where acno=a.GLAccountNumber) when 1 then (select closingbalance from branchglpl where acno=a.GLAccountNumber and branchcode=m.branchcode) else (select clearbalance from accountmaster where acno=a.GLAccountNumber) end ClearBalance "
                    Else
                        SDCB_Cond = ",case (select basetype from accounts where acno=a.GLAccountNumber) when 1 then isnull((Select top 1 closingbalance from Balances where acno=a.GLAccountNumber and trndate<=m.trndate order by trndate desc),isnull((Select top 1 closingbalance from Balances where acno=a.GLAccountNumber and trndate>m.trndate order by trndate),(select closingbalance from branchglpl where acno=a.GLAccountNumber and branchcode=m.branchcode))) else isnull((Select top 1 closingbalance from Balances where acno=a.GLAccountNumber and trndate<=m.trndate order by trndate desc),isnull((Select top 1 closingbalance from Balances where acno=a.GLAccountNumber and trndate>m.trndate order by trndate),(select clearbalance from accountmaster where acno=a.GLAccountNumber))) end ClearBalance"
                    End If
                    ' Every select in one UNION ALL must have the same number of columns. Keeping
                    ' the ClearBalance expression and the extra grouping here lets the console
                    ' selects below match the SDCB column list. Outside SDCB both strings stay
                    ' empty.
                    strConsoleBal = SDCB_Cond
                    strConsoleGrp = ",m.branchcode,m.trndate"
                    ' Roll-up rows sum the transactions of the non-listed types under
                    ' AccountType.GLAccountNumber. The join matches on type code and on currency
                    ' for both the account and the transaction, so a type defined per currency
                    ' maps to that currency's GL account.
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & SDCB_Cond & "  From " & strTrnTable & " M ,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  m.branchcode,am.basetype,M.AcType,A.GLAccountNumber ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & SDCB_Cond & "  From " & strTrnTable & " M,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=2 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  m.branchcode,am.basetype,M.AcType,A.GLAccountNumber ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & SDCB_Cond & "  From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=3 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  m.branchcode,am.basetype,M.AcType,A.GLAccountNumber ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & SDCB_Cond & "  From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=4 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  m.branchcode,am.basetype,M.AcType,A.GLAccountNumber ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf " & SDCB_Cond & "  From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=5 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  m.branchcode,am.basetype,M.AcType,A.GLAccountNumber ,m.trndate")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf " & SDCB_Cond & "  From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=6 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  m.branchcode,am.basetype,M.AcType,A.GLAccountNumber ,m.trndate")
                Else

                    ' Oracle has no SELECT INTO, so the first select is wrapped in CREATE TABLE
                    ' ... AS and the rest of the union follows it. On SQL Server the INTO clause
                    ' in the first select does the same job.
                    If DBType = DataBaseTypeEnum.ORACLE Then

                        mSQLStr.Append("Create Table " & CBTable1 & " as SELECT M.AcType as AccountType,M.acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf from " & strTrnTable & " M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND " & strPLAcType & " AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND nvl(M.FriTransIndicator,0)<2 GROUP BY  M.AcType,M.acno")

                    ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                        ' Without SDCB the grouping is by type and account only, so each account
                        ' gets at most one row per crdr code.
                        mSQLStr.Append("SELECT M.AcType as AccountType,M.acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf into [dbo].[" & CBTable1 & "] from " & strTrnTable & " M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND " & strPLAcType & " AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND isnull(M.FriTransIndicator,0)<2 GROUP BY  M.AcType,M.acno")
                    End If


                    mSQLStr.Append(" Union All ")
                    ' The same filters repeat in every select because each UNION ALL member sees
                    ' only its own WHERE clause.
                    mSQLStr.Append("SELECT M.AcType As AccountType,M.Acno,0 AS crcash,Sum(M.Amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=2 AND " & strPLAcType & " AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,Sum(M.Amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=3 AND " & strPLAcType & " AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,Sum(M.Amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=4 AND " & strPLAcType & " AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,Sum(M.Amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & filterCondition & TrnDateStr & " crdr=5 AND " & strPLAcType & " AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno")
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,Sum(M.Amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) As vdrtrf From " & strTrnTable & "M,Accounts AM Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & strBranchCode & TrnDateStr & filterCondition & " crdr=6 AND " & strPLAcType & " AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 GROUP BY M.AcType ,M.acno")
                    mSQLStr.Append(" Union All ")

                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M ,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=2 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=3 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=4 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=5 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=6 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                    ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                        ' On Oracle, currency codes are compared through UPPER and nvl replaces
                        ' IsNull. Otherwise these selects match the SQL Server roll-ups.
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M ,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and UPPER(am.currencycode)=UPPER(a.currencycode) and UPPER(m.currencycode)=UPPER(a.currencycode) and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and UPPER(am.currencycode)=UPPER(a.currencycode) and UPPER(m.currencycode)=UPPER(a.currencycode) and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=2 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and UPPER(am.currencycode)=UPPER(a.currencycode) and UPPER(m.currencycode)=UPPER(a.currencycode) and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=3 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and UPPER(am.currencycode)=UPPER(a.currencycode) and UPPER(m.currencycode)=UPPER(a.currencycode) and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=4 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and UPPER(am.currencycode)=UPPER(a.currencycode) and UPPER(m.currencycode)=UPPER(a.currencycode) and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=5 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                        mSQLStr.Append(" Union All ")
                        mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and UPPER(am.currencycode)=UPPER(a.currencycode) and UPPER(m.currencycode)=UPPER(a.currencycode) and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=6 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND " & strOtherAcType & " AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 ")
                        mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber")
                    End If

                End If

                ' Adds roll-ups of types 1 and 2 under their GL account numbers to the same
                ' statement, so these rows also go into CBTable1. strConsoleBal and strConsoleGrp
                ' keep the column list and grouping in step with the SDCB build.
                If pForGLPLConsole = True Then

                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & strConsoleBal & " From " & strTrnTable & " M ,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=1 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 And M.AcType in (1,2) AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber" & strConsoleGrp)
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & strConsoleBal & " From " & strTrnTable & " M,AccountType a,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=2 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 And M.AcType in (1,2) AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber" & strConsoleGrp)
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & strConsoleBal & " From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=3 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 And M.AcType in (1,2) AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber" & strConsoleGrp)
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf " & strConsoleBal & " From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=4 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 And M.AcType in (1,2) AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber" & strConsoleGrp)
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf " & strConsoleBal & " From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=5 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 And M.AcType in (1,2) AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber" & strConsoleGrp)
                    mSQLStr.Append(" Union All ")
                    mSQLStr.Append("Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf " & strConsoleBal & " From " & strTrnTable & " M,AccountType a ,Accounts AM where M.Acno=AM.Acno and m.actype=am.actype and am.actype=a.code and am.currencycode=a.currencycode and m.currencycode=a.currencycode and M.AcType =a.code and " & strBranchCode & filterCondition & TrnDateStr & " crdr=6 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 And M.AcType in (1,2) AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 ")
                    mSQLStr.Append(" GROUP BY  M.AcType,A.GLAccountNumber" & strConsoleGrp)
                End If

                ' The whole union runs as one statement that creates and fills CBTable1 in a
                ' single step.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(mSQLStr.ToString, False, 180)
                Else
                    ExecuteQuery(mSQLStr.ToString, True, 180)
                End If

                mSQLStr.Length = 0

                ' A nature of 100, the default, means no filter. Otherwise strOr adds GLPL to the
                ' FROM list with its own WHERE clause. For example, mAcNatureVal 3 keeps only rows
                ' whose account has AccountNature 3 in GLPL, and rows with no GLPL entry drop out.
                If GLPL = True And mAcNatureVal <> 100 Then
                    strOr = " ,GLPL gl where gl.acno=cb.acno and gl.AccountNature = " & CInt(mAcNatureVal) & " "
                End If
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ' Folds CBTable1 into one row per account. For example, an account with crcash
                    ' 500 from 2 vouchers and crtrf 300 from 1 voucher becomes crcash 500, crtrf
                    ' 300, crtot 800, vcrcash 2, vcrtrf 1 and vcrtot 3.
                    mSQLStr.Append("SELECT cb.acno,a.Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg,")
                    mSQLStr.Append("SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash,")
                    mSQLStr.Append("SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf, SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot,")
                    mSQLStr.Append("SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot,")
                    mSQLStr.Append("SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf,SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot")
                    ' Under SDCB each CBTable1 row of an account carries a ClearBalance, and AVG
                    ' reduces these to one value per account.
                    If isSDCB = True Then mSQLStr.Append(",avg(clearBalance) clearBalance")
                    ' The left outer join keeps acno values that have no Accounts row, with a NULL
                    ' Name. strOr comes after the join and before GROUP BY because it holds both a
                    ' FROM item and the WHERE clause.
                    mSQLStr.Append(" Into " & CBTable2 & " FROM " & CBTable1 & " cb left outer JOIN Accounts a ON cb.acno=a.acno " & strOr & " GROUP BY cb.acno,a.Name")
                ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                    ' The Oracle form uses CREATE TABLE AS and has no ClearBalance column.
                    ' Otherwise its columns and grouping match the SQL Server form.
                    mSQLStr.Append(" Create Table " & CBTable2 & " As SELECT cb.acno,a.Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg,")
                    mSQLStr.Append("SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash,")
                    mSQLStr.Append("SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf, SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot,")
                    mSQLStr.Append("SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot,")
                    mSQLStr.Append("SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf,SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot")
                    mSQLStr.Append(" FROM " & CBTable1 & " cb left outer JOIN Accounts a ON cb.acno=a.acno  " & strOr & " GROUP BY cb.acno,a.Name")
                End If

                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(mSQLStr.ToString, False, 180)
                Else
                    ExecuteQuery(mSQLStr.ToString, True, 180)
                End If
                mSQLStr.Length = 0

                ' The console result lists every GL/PL account of the branch, moved or not, with
                ' its IMFCode and BranchGLPL closing balance. pBrCode is placed straight into the
                ' text, so this path needs a branch. The work uses a # table and SQL Server
                ' functions.
                If pForGLPLConsole = True Then
                    Dim strSQL As New System.Text.StringBuilder
                    ' The first part holds accounts with movement, inner-joined to Accounts and to
                    ' this branch's BranchGLPL. A CBTable2 row with no BranchGLPL entry for the
                    ' branch is left out.
                    strSQL.Append("Select a.*,b.IMFCode,ISNULL(c.ClosingBalance,0) AS ClosingBalance from " & CBTable2 & " a,Accounts b,BranchGLPL c WHERE a.AcNo=b.AcNo AND a.AcNo=c.AcNo AND c.BranchCode=" & pBrCode)
                    strSQL.Append(" UNION ALL ")
                    ' The second part holds this branch's BranchGLPL accounts that are absent from
                    ' CBTable2, with every amount and count at 0. Its columns must match a.* from
                    ' the first part, hence the NULL clearBalance column under SDCB.
                    strSQL.Append(" SELECT a.AcNo,a.Name,0.00 AS crcash, 0.00 as crclg, 0.00 as crtrf, 0.00 as crtot , 0.00 as drcash, 0.00 as drclg, 0.00 as drtrf, 0 as drtot, ")
                    strSQL.Append(" 0 as vcrcash, 0 as vcrclg, 0 as vcrtrf, 0 as vcrtot, 0 as vdrcash, 0 as vdrclg, 0 as vdrtrf, 0 as vdrtot, ")
                    If isSDCB = True Then strSQL.Append(" NULL as clearBalance, ")
                    strSQL.Append(" A.IMFCode,ISNULL(c.ClosingBalance,0) AS ClosingBalance FROM Accounts A,BranchGLPL c WHERE a.AcNo=c.AcNo AND c.BranchCode=" & pBrCode & " AND a.AcNo NOT IN(SELECT AcNo from " & CBTable2 & ") ")

                    ' Wrapping the union in a derived table lets SELECT INTO create
                    ' #tmpGLPLConsole from its columns. The two UPDATEs below then work on this
                    ' copy.
                    mSQLStr.Append("SELECT d.* INTO #tmpGLPLConsole FROM (" & strSQL.ToString & ") d")

                    ExecuteQuery(mSQLStr.ToString, False, 180)
                    mSQLStr.Length = 0
                    strSQL = Nothing

                    ' Moves negative closing balances to contra accounts. Take a GLPL account with
                    ' BalanceSheetType 2, a closing balance below 0 and a ContraAcNo above 0: its
                    ' contra account's row takes that balance. For example, account 100 at -250
                    ' with contra 200 gives row 200 a closing balance of -250.
                    mSQLStr.Append("UPDATE #tmpGLPLConsole SET ClosingBalance = b.ClosingBalance FROM #tmpGLPLConsole a, ")
                    mSQLStr.Append(" (SELECT f.ContraAcNo,e.ClosingBalance FROM #tmpGLPLConsole e, GLPL f where e.AcNo=f.AcNo AND f.BalanceSheetType = 2 AND e.ClosingBalance < 0 AND ISNULL(f.ContraAcNo,0) > 0) b ")
                    mSQLStr.Append(" WHERE a.AcNo=b.ContraAcNo")

                    ExecuteQuery(mSQLStr.ToString, False, 180)
                    mSQLStr.Length = 0

                    ' Zeroes the source rows that matched the same test, so in the example row 100
                    ' ends at 0. This must run after the copy, because zeroing first would leave
                    ' no negative balance to move.
                    mSQLStr.Append("UPDATE #tmpGLPLConsole SET ClosingBalance = 0 FROM #tmpGLPLConsole a, GLPL b WHERE a.AcNo=b.AcNo AND ")
                    mSQLStr.Append(" b.BalanceSheetType = 2 AND a.ClosingBalance < 0 AND ISNULL(b.ContraAcNo,0) > 0 ")

                    ExecuteQuery(mSQLStr.ToString, False, 180)
                    mSQLStr.Length = 0

                    mSQLStr.Append("SELECT * FROM #tmpGLPLConsole ORDER BY AcNo")
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        RsTemp1 = OpenDataTable(mSQLStr.ToString, TableName, False)
                    Else
                        RsTemp1 = OpenDataTable(mSQLStr.ToString, TableName, True)
                    End If

                    mSQLStr.Length = 0
                ElseIf blnCompressed = True Then

                    ' The compressed form sums CBTable1 by balance sheet group. Each account maps
                    ' through GLPL.SubGroupAuto to a sub group, whose GroupID gives the group; the
                    ' group's code and Descr stand in for acno and Name. Inner joins drop accounts
                    ' with no GLPL or sub group entry, and the GLPL nature filter of CBTable2 does
                    ' not apply here.
                    mSQLStr.Append("select m.code as acno,m.Descr as Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg,")
                    mSQLStr.Append("SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash,")
                    mSQLStr.Append("SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf, SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot,")
                    mSQLStr.Append("SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot,")
                    mSQLStr.Append("SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf,SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot")
                    mSQLStr.Append(" FROM " & CBTable1 & " cb, GLPL g, balancesheetsubgroupmst s ,balancesheetgroupmst m ")
                    mSQLStr.Append(" where s.GroupID=m.code and cb.acno=g.acno and g.SubGroupAuto = s.auto GROUP BY m.Code,m.Descr")
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        RsTemp1 = OpenDataTable(mSQLStr.ToString, TableName, False)
                    Else
                        RsTemp1 = OpenDataTable(mSQLStr.ToString, TableName, True)
                    End If
                Else
                    ' The default form returns the CBTable2 rows as built, ordered by account
                    ' number.
                    mSQLStr.Append("Select * from " & CBTable2 & " Order by acno")
                    RsTemp1 = OpenDataTable(mSQLStr.ToString, TableName, False)
                End If


                mSQLStr.Length = 0
                ' The cash totals for the ByRef outputs sum crcash and drcash over every CBTable2
                ' row, GL roll-ups included. The null function turns an empty table's totals into
                ' 0.
                mSQLStr.Append("Select " & GetIsNullForSQL() & "(sum(crcash),0) as cr," & GetIsNullForSQL() & "(sum(drcash),0) as dr from " & CBTable2)
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    RsTemp = OpenDataTable(mSQLStr.ToString, TableName, False)
                Else
                    RsTemp = OpenDataTable(mSQLStr.ToString, TableName, True)
                End If

                mSQLStr.Length = 0
                ' An aggregate with no GROUP BY returns one row even for an empty table. Val of
                ' the text form turns each total into a number.
                If RsTemp.Rows.Count > 0 Then
                    rpTotalCrCash = Val(RsTemp.Rows(0).Item(0) & "")
                    rpTotalDrCash = Val(RsTemp.Rows(0).Item(1) & "")
                End If
                ' Both work tables are dropped here, after the last query that reads them.
                DropTableExist(CBTable1, True)
                DropTableExist(CBTable2, True)

                'To Find the Opening Balance
                If pCurrencyCode <> "" Then
                    ' The cash GL account is the GLAccountNumber of account type 1, for the given
                    ' currency when one is set. Without a currency, the first row returned is
                    ' taken. If no row matches, GLAcNo stays 0.
                    RsTemp = OpenDataTable("Select GLAccountNumber from AccountType where code=1 and UPPER(CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "'", "", True)
                Else
                    RsTemp = OpenDataTable("Select GLAccountNumber from AccountType where code=1", "", True)
                End If
                If RsTemp.Rows.Count > 0 Then
                    GLAcNo = Val(RsTemp.Rows(0).Item(0) & "")
                End If

                ' For a past date, dBalances.GetOpBalOnDate gives the opening balance, with branch
                ' 0 when no branch was given. On the working date the value is read from Accounts
                ' across all branches, or from BranchGLPL for one branch. If no row comes back,
                ' rpOpeningBal keeps its incoming value.
                If pDate <> mWorkingDate Then
                    dbBalances = New dBalances
                    If IsNothing(pBrCode) Then
                        rpOpeningBal = dbBalances.GetOpBalOnDate(GLAcNo, pDate, 0)
                    Else
                        rpOpeningBal = dbBalances.GetOpBalOnDate(GLAcNo, pDate, CInt(pBrCode))
                    End If
                Else
                    mSQLStr.Length = 0
                    If IsNothing(pBrCode) Then
                        mSQLStr.Append("Select " & GetIsNullForSQL() & "(OpeningBalance,0) from Accounts where acno = " & GLAcNo)
                    Else
                        mSQLStr.Append(" Select " & GetIsNullForSQL() & "(openingbalance,0) from branchglpl where acno = " & GLAcNo & " and branchcode = " & pBrCode)
                    End If
                    RsTemp = OpenDataTable(mSQLStr.ToString, TableName, True)
                    If RsTemp.Rows.Count <> 0 Then
                        rpOpeningBal = Val(RsTemp.Rows(0).Item(0) & "")
                    End If
                End If
            End If
            ' By this point the opening balance and the cash totals are already in the ByRef
            ' arguments.
            Return RsTemp1
        Catch myerror As Exception
            ' Any failure is wrapped by LANVOVEXError with the method and module names and
            ' rethrown. Finally runs before the exception leaves the method.
            Throw LANVOVEXError(myerror, "GetCashBookRs", gModuleName, True)
        Finally
            ' Other engines hold the work tables as ordinary tables, so they are dropped here even
            ' after a failure. On SQL Server the connection is closed instead.
            If DBType <> DataBaseTypeEnum.SQLSERVER Then
                DropTableExist(CBTable1, True)
                DropTableExist(CBTable2, True)
            Else
                cnClose()
            End If

            If IsNothing(RsTemp) = False Then
                RsTemp = Nothing
            End If
            ' Local references are cleared; the table being returned is not touched.
            dbBalances = Nothing
            oDataCommon = Nothing
            mSQLStr = Nothing
        End Try

    End Function

End Class
