' Runs SQL text against DepositMaster and the tables joined to it, and returns DataTables, scalars
' or Booleans for single deposits, accounts, customers, agents and report ranges. The class keeps
' no state of its own beyond the two constants that label result tables and wrapped errors.
' InsertUpdateRecord relies on GetNextDepositNumber to number new rows before saving them. On SQL
' Server, GetRsForIntApplyToAc may call CreateUnionForTrn to fill a temporary table that its own
' query then reads. The two interest-application readers first choose a transaction source from
' the date range and the working date (the daily table, one month's table, a monthly view or that
' temporary table), then build the query around it.
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Data access for DepositMaster and the tables around it. Every query is built as text and
''' branches on DBType, because the Oracle and SQL Server variants differ in null functions (nvl or
''' IsNull), date literal formatting, row limiting and case handling of currency codes. Every
''' failure is wrapped by LANVOVEXError with the method name and rethrown. CreateUnionForTrn is the
''' only method that lets errors through unwrapped.
''' </summary>
Public Class dDepositmaster
    Inherits DataCommon
    ''' <summary>
    ''' Passed as the module argument to every LANVOVEXError call in the class, so each wrapped
    ''' error names this class together with the method name given beside it.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDepositmaster"
    ''' <summary>
    ''' Passed as the table-name argument to most OpenDataTable calls, and used by
    ''' GetDepositsForScheme as the argument to dbHelper.GetFieldNames. A few methods pass "" or
    ''' "Dailytransactions" in its place.
    ''' </summary>
    Protected Const TableName As String = "Depositmaster"

    ''' <summary>
    ''' Returns deposit interest transactions in an account and date range whose interest goes to a
    ''' separate pay-to account recorded in interestpaymentdetail. Account-type columns describe the
    ''' pay-to account, not the deposit. pBrCode limits the deposit branch, pInd picks an extra
    ''' filter on the pay-to account, and pAcType..pTAcType bound the pay-to account type.
    ''' </summary>
    Public Function GetRsForIntApplyToAc(ByVal pFromAc As Double, ByVal pToAc As Double, ByVal pFDate As Date, ByVal pTDate As Date, ByVal pBrCode As Integer, ByVal pWorkingDate As Object, ByVal pInd As Int16 _
    , Optional ByVal pAcType As Int32 = 0, Optional ByVal pTAcType As Int32 = 0) As DataTable
        Dim strSQL As String
        Dim strProc As String

        Try

            ' Default source. It stays in force when no rule below matches, for example when both
            ' dates are equal but are not the working date, or when the range ends on or after the
            ' working date.
            strProc = "monthlytrnview"

            ' When both bounds equal the working date, only today's rows are needed, so the daily
            ' table is read. CDate throws if pWorkingDate cannot be converted, and that error is
            ' wrapped like any other.
            If pFDate = CDate(pWorkingDate) And pTDate = CDate(pWorkingDate) Then
                strProc = "DailyTransactions"
            End If

            ' Only ranges that end before the working date use the stored month data. If both
            ' bounds fall in one calendar month, that month's table is used: from the 3rd to the
            ' 28th of a past month reads the table named for that month. A range that crosses
            ' months uses a temporary union on SQL Server and the monthly view on Oracle.
            If pFDate <> pTDate And pTDate < CDate(pWorkingDate) Then
                If Month(pFDate) = Month(pTDate) And Year(pFDate) = Year(pTDate) Then
                    strProc = GetTrnMonthTableName(pFDate, True)
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' The Now-based suffix gives each call its own temporary table name.
                    ' CreateUnionForTrn is called with mcheckBrPara False, so it skips the
                    ' BankParameters step and collects only the months from pFDate to pTDate. The
                    ' same name then replaces strProc in the FROM clause below.
                    strProc = "#tmpMonthlyViewtbl" & Now.ToString("ddmmyyHHmmss")
                    CreateUnionForTrn(pFDate, pTDate, pBrCode, strProc, False)
                Else
                    strProc = "monthlytrnview"
                End If
            End If

            ' A branch code of 9999 drops the d.branchcode condition. Any other value adds
            ' d.branchcode = pBrCode. The four variants differ only in that condition and in
            ' dialect.
            If pBrCode = 9999 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Inner query d1 keeps transactions with crdr below 4, type 21 or 26, status
                    ' null or 0, authorised = 1 and a positive deposit number. Each must also have
                    ' an interestpaymentdetail row with a positive paytoacno and a null or zero
                    ' intmat. The outer join on d1.paytoacno makes a and AT the pay-to account,
                    ' while d1.acno and depname keep the deposit side. UPPER on both sides makes
                    ' the currency match ignore case.
                    strSQL = "select A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, " & _
                    "d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber,d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, " & _
                    "d1.interestrate from (select d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount,dm.interestfrequency , dm.interestrate from " & strProc & _
                    " d,interestpaymentdetail i,accounts a,depositmaster dm where d.crdr<4 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno " & _
                    "and a.basetype=6 and a.acno=d.acno and  nvl(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber " & _
                    "and i.paytoacno>0 and nvl(i.intmat,0) = 0  and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & _
                    GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' )d1,accounts a, AccountType AT Where d1.paytoacno = a.AcNo and A.AcType = AT.Code and UPPER(A.CurrencyCode) = UPPER(AT.CurrencyCode) "
                Else
                    ' Same selection as the Oracle text above, but with IsNull for the null
                    ' defaults and SQLDATEFORMAT for the date literals. Currency codes are
                    ' compared as stored, with no UPPER.
                    strSQL = "select A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, " & _
                    "d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber,d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, " & _
                    "d1.interestrate from (select d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount,dm.interestfrequency , dm.interestrate from " & strProc & _
                    " d,interestpaymentdetail i,accounts a,depositmaster dm where d.crdr<4 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno " & _
                    "and a.basetype=6 and a.acno=d.acno and  IsNull(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber " & _
                    "and i.paytoacno>0 and isnull(i.intmat,0) = 0  and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & _
                    pFDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT Where d1.paytoacno = a.AcNo and A.AcType = AT.Code and A.CurrencyCode = AT.CurrencyCode "
                    End If
                Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strSQL = "select A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, " & _
                        "d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber,d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, " & _
                        "d1.interestrate from (select d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount,dm.interestfrequency , dm.interestrate from " & strProc & _
                        " d,interestpaymentdetail i,accounts a,depositmaster dm where d.crdr<4 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno " & _
                        "and a.basetype=6 and a.acno=d.acno and  nvl(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber " & _
                        "and i.paytoacno>0 and nvl(i.intmat,0) = 0  and d.branchcode=" & pBrCode & " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & _
                        GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' )d1,accounts a, AccountType AT Where d1.paytoacno = a.AcNo and A.AcType = AT.Code and UPPER(A.CurrencyCode) = UPPER(AT.CurrencyCode) "
                Else
                        strSQL = "select A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, " & _
                        "d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber,d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, " & _
                        "d1.interestrate from (select d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount,dm.interestfrequency , dm.interestrate from " & strProc & _
                        " d,interestpaymentdetail i,accounts a,depositmaster dm where d.crdr<4 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno " & _
                        "and a.basetype=6 and a.acno=d.acno and  IsNull(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber " & _
                        "and i.paytoacno>0 and isnull(i.intmat,0) = 0 and d.branchcode=" & pBrCode & " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & _
                        pFDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT Where d1.paytoacno = a.AcNo and A.AcType = AT.Code and A.CurrencyCode = AT.CurrencyCode "
                    End If
                End If
            ' The pInd conditions are appended after the outer WHERE, so alias a here is the
            ' pay-to account, not the deposit. pInd 1 keeps Assets base-type pay-to accounts that
            ' appear in glpl with the ProvisionAC nature. It is the only choice that applies no
            ' AcType range. A pInd outside 0 to 3 adds no condition at all.
            If pInd = 1 Then
                strSQL = strSQL & " and a.basetype=" & Enums.EnumClass.BaseTypeEnum.Assets & " and a.acno in (select acno from glpl where accountnature=" & Enums.EnumClass.AccountNatureEnum.ProvisionAC & ")"
            End If
            If pInd = 2 Then
                ' pInd 2 keeps pay-to accounts whose first four characters differ both from
                ' pBrCode and from 9999. Example: with pBrCode 1001, paytoacno 1001000123 has
                ' prefix 1001 and is dropped, while 2002000045 is kept. Oracle's substr treats
                ' start position 0 as position 1, so both dialects take the same four characters.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = strSQL & " and substr(d1.paytoacno,0,4)<>" & pBrCode & " and substr(d1.paytoacno, 0,4) <> 9999 and a.AcType between  " & pAcType & "  And " & pTAcType & " "
                Else
                    strSQL = strSQL & " and left(d1.paytoacno,4)<>" & pBrCode & " and Left(d1.paytoacno, 4) <> 9999 and a.AcType between  " & pAcType & "  And  " & pTAcType & " "
                End If
            End If
            ' pInd 3 is the reverse of pInd 2. It keeps only pay-to accounts whose first four
            ' characters equal pBrCode, and it does not check the 9999 prefix.
            If pInd = 3 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = strSQL & " and substr(d1.paytoacno,0,4)=" & pBrCode & " and a.AcType between  " & pAcType & "  And  " & pTAcType & " "
                Else
                    strSQL = strSQL & " and left(d1.paytoacno,4)=" & pBrCode & " and a.AcType  between  " & pAcType & "  And  " & pTAcType & " "
                End If
            End If
            ' pInd 0 filters only on pay-to account type. With both optional bounds left at 0, the
            ' clause becomes "between 0 and 0" and keeps only AcType 0.
            If pInd = 0 Then
                strSQL = strSQL & " and a.AcType between  " & pAcType & "  And  " & pTAcType & " "
            End If
            ' ORDER BY is appended last because every pInd condition above extends the WHERE
            ' clause and must come before it.
            strSQL = strSQL & " order by A.AcType, AT.CurrencyCode, d1.branchcode,d1.acno,d1.depositnumber"

            GetRsForIntApplyToAc = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForIntApplyToAc", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns deposit interest transactions for one branch, with four switches. mForRD chooses
    ''' between rows paid to another account (crdr above 3) and rows credited to the deposit account
    ''' itself (crdr 3 or less). mIntAdv on SQL Server adds customer address columns and a period
    ''' window. pFCalcDate and pTCalcDate set that window instead of the transaction range.
    ''' </summary>
    Public Function GetRsForIntApplySumToAc(ByVal pFromAc As Double, ByVal pToAc As Double, ByVal pFDate As Date, ByVal pTDate As Date, ByVal pBrCode As Integer, ByVal pWorkingDate As Object, _
                                            Optional ByVal mForRD As Boolean = False, Optional ByVal mIntAdv As Boolean = False, Optional ByVal pFCalcDate As Date = Nothing, Optional ByVal pTCalcDate As Date = Nothing) As DataTable
        Dim strSQL As String
        Dim strProc As String
        Try

            ' Source choice follows the same date rules as GetRsForIntApplyToAc, with three
            ' differences. The default is MonthlyTransactions, the month table name comes from
            ' GetMonthTableName, and a past range spanning months falls back to
            ' MonthlyTransactions on both databases, so no temporary table is ever built here.
            strProc = "MonthlyTransactions"
            If pFDate = CDate(pWorkingDate) And pTDate = CDate(pWorkingDate) Then
                strProc = "DailyTransactions"
            End If

            If pFDate <> pTDate And pTDate < CDate(pWorkingDate) Then
                If Month(pFDate) = Month(pTDate) And Year(pFDate) = Year(pTDate) Then
                    strProc = GetMonthTableName(pFDate)
                Else
                    strProc = "MonthlyTransactions"
                End If
            End If
            '            pFCalcDate pTCalcDate mIntAdv
            If mIntAdv = False Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    If mForRD = False Then

                        ' Non-RD form: pay-to rows come from interestpaymentdetail. Rows whose
                        ' paytoacno equals the deposit's own account are excluded, as are rows
                        ' with a non-zero intmat. The intmat test is written as "= 0 or is null",
                        ' which has the same effect as the null-default test used elsewhere.
                        strSQL = "select d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                    ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                    " from (select d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount" & _
                                    ",dm.interestfrequency , dm.interestrate,dm.scheme from " & strProc & " d,interestpaymentdetail i,accounts a,depositmaster dm" & _
                                    " where d.crdr>3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno" & _
                                    " and a.basetype=6 and a.acno=d.acno and  nvl(d.status,0)=0 and d.authorised=1" & _
                                    " and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber and (i.intmat=0 or i.intmat is null) and i.paytoacno<>i.acno and i.paytoacno>0 and d.branchcode=" & pBrCode & _
                                    " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & GetDateStringForSQL(pFDate, False) & _
                                    "' and '" & GetDateStringForSQL(pTDate, False) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                    " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "

                    Else

                        ' RD form: interestpaymentdetail is not joined, and d.acno is aliased as
                        ' paytoacno. The outer join to accounts therefore resolves back to the
                        ' deposit account, so AcType, AlphaCode and paytoname describe the
                        ' deposit's own account.
                        strSQL = "select d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                   ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                    " from ( select d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,d.acno as paytoacno,d.amount" & _
                                    ",dm.interestfrequency , dm.interestrate ,dm.scheme from " & strProc & " d,accounts a,depositmaster dm where d.crdr<=3" & _
                                    " and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno" & _
                                    " and a.basetype=6 and a.acno=d.acno and  nvl(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.branchcode=" & pBrCode & _
                                    " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & GetDateStringForSQL(pFDate, False) & _
                                    "' and '" & GetDateStringForSQL(pTDate, False) & "' )d1,accounts a, AccountType AT,accounttype C  Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                    " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "

                    End If

                Else
                    If mForRD = False Then
                        strSQL = "select d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                     ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                     " from (select d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount" & _
                                     ",dm.interestfrequency , dm.interestrate,dm.scheme from " & strProc & " d,interestpaymentdetail i,accounts a,depositmaster dm" & _
                                     " where d.crdr>3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber " & _
                                     "and dm.acno=a.acno and a.basetype=6 and a.acno=d.acno " & _
                                     "and  IsNull(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.acno=i.acno " & _
                                     "and d.depositnumber=i.depositnumber and (i.intmat=0 or i.intmat is null) and i.paytoacno<>i.acno and i.paytoacno>0 and d.branchcode=" & pBrCode & _
                                     " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                     "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                     " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "

                    Else


                        strSQL = "select d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                      ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                      " from ( select d.crdr,d.branchcode,d.trndate,d.auto,d.acno" & _
                                      ",a.name as depname,d.depositnumber,d.acno as paytoacno,d.amount" & _
                                      ",dm.interestfrequency , dm.interestrate,dm.scheme from " & strProc & " d,accounts a,depositmaster dm" & _
                                      " where d.crdr<=3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno" & _
                                      " and a.basetype=6 and a.acno=d.acno and  IsNull(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.branchcode=" & pBrCode & _
                                      " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                      "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                      " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "
                    End If
                End If
            Else

                ' On Oracle, mIntAdv True produces the same columns as mIntAdv False. Only the SQL
                ' Server branch below adds customer, receipt and window columns, so callers that
                ' read those columns get them only on SQL Server.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                    If mForRD = False Then

                        strSQL = "select d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                    ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                    " from (select d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount" & _
                                    ",dm.interestfrequency , dm.interestrate,dm.scheme from " & strProc & " d,interestpaymentdetail i,accounts a,depositmaster dm" & _
                                    " where d.crdr>3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno" & _
                                    " and a.basetype=6 and a.acno=d.acno and  nvl(d.status,0)=0 and d.authorised=1" & _
                                    " and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber and (i.intmat=0 or i.intmat is null) and i.paytoacno<>i.acno and i.paytoacno>0 and d.branchcode=" & pBrCode & _
                                    " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & GetDateStringForSQL(pFDate, False) & _
                                    "' and '" & GetDateStringForSQL(pTDate, False) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                    " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "
                    Else


                        strSQL = "select d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                   ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                    " from ( select d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber" & _
                                    ",d.acno as paytoacno,d.amount,dm.interestfrequency , dm.interestrate,dm.scheme from " & strProc & _
                                    " d,accounts a,depositmaster dm where d.crdr<=3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber and dm.acno=a.acno" & _
                                    " and a.basetype=6 and a.acno=d.acno and  nvl(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.branchcode=" & pBrCode & _
                                    " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                    "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                    " and A.CurrencyCode = AT.CurrencyCode  and d1.scheme = c.code and c.currencycode = at.currencycode "
                    End If
                Else
                    If mForRD = False Then
                        ' SQL Server advice form: adds the deposit amount, receipt number and
                        ' customer residence columns through customer c joined on
                        ' a.CustomerNumber. Unlike the plain non-RD form, it does not exclude
                        ' pay-to rows that point back at the deposit account.
                        If Not IsDate(pFCalcDate) Or Not IsDate(pTCalcDate) Then
                            ' FromdT is the later of the deposit date and pFDate. A deposit opened
                            ' on the 10th with pFDate on the 1st gives the 10th; one opened a
                            ' month earlier gives pFDate. ToDate is pTDate written into the text
                            ' as a literal, not a computed column.
                            strSQL = "select a.name ,a.Acno as sAcno,d1.depositamount ,d1.code,d1.ResAddress1,d1.ResAddress2,d1.ResAddress3,d1.ResCity,d1.ResPin,d1.ResPhone1, d1.fromDT,d1.Todate, d1.ReceiptNumber" & _
                                         ", d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                         ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                         " from  (select dm.depositamount, a.name,c.code,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.ResPhone1, dm.ReceiptNumber" & _
                                         ", d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount" & _
                                         ",dm.interestfrequency , dm.interestrate,dm.scheme ,  (case when dm.depositdate > '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                         "' then dm.depositdate else '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' end) as FromdT,'" & pTDate & "' as ToDate  from " & strProc & _
                                         " d,interestpaymentdetail i,accounts a,depositmaster dm,customer c where d.crdr>3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber " & _
                                         " and dm.acno=a.acno and a.basetype=6 and a.acno=d.acno and c.code = a.CustomerNumber  and  IsNull(d.status,0)=0 and d.authorised=1" & _
                                         " and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber and (i.intmat=0 or i.intmat is null) and i.paytoacno>0 and d.branchcode=" & pBrCode & _
                                         " and a.acno between " & pFromAc & " and " & pToAc & "  and d.trndate between '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                         "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                         " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "
                        Else
                            ' With calculation dates, FromdT is the later of the deposit date and
                            ' pFCalcDate, and ToDate is the earlier of MaturityDate and
                            ' pTCalcDate. A deposit maturing on the 20th with pTCalcDate on the
                            ' 30th gets a ToDate of the 20th. The transaction-date filter still
                            ' uses pFDate..pTDate, so the calculation dates only shape the
                            ' reported window.
                            strSQL = "select a.name ,a.Acno as sAcno,d1.depositamount ,d1.code,d1.ResAddress1,d1.ResAddress2,d1.ResAddress3,d1.ResCity,d1.ResPin,d1.ResPhone1, d1.fromDT,d1.Todate, d1.ReceiptNumber" & _
                                         ", d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                         ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                         " from  (select dm.depositamount, a.name,c.code,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.ResPhone1, dm.ReceiptNumber" & _
                                         ", d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,i.paytoacno,d.amount" & _
                                         ",dm.interestfrequency , dm.interestrate,dm.scheme ,  (case when dm.depositdate > '" & pFCalcDate.ToString(SQLDATEFORMAT(False)) & _
                                         "' then dm.depositdate else '" & pFCalcDate.ToString(SQLDATEFORMAT(False)) & "' end) as FromdT,  (case when dm.MaturityDate < '" & pTCalcDate.ToString(SQLDATEFORMAT(False)) & _
                                         "' then dm.MaturityDate else '" & pTCalcDate.ToString(SQLDATEFORMAT(False)) & "' end) as ToDate   from " & strProc & _
                                         " d,interestpaymentdetail i,accounts a,depositmaster dm,customer c where d.crdr>3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber " & _
                                         " and dm.acno=a.acno and a.basetype=6 and a.acno=d.acno and c.code = a.CustomerNumber  and  IsNull(d.status,0)=0 and d.authorised=1" & _
                                         " and d.depositnumber>0 and d.acno=i.acno and d.depositnumber=i.depositnumber and (i.intmat=0 or i.intmat is null)  and i.paytoacno>0 and d.branchcode=" & pBrCode & _
                                         " and a.acno between " & pFromAc & " and " & pToAc & "  and d.trndate between '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                         "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                         " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "
                        End If
                    Else


                        ' RD advice form: rows with crdr 3 or less, the deposit account as its own
                        ' pay-to account, and the same FromdT and ToDate rule as the first advice
                        ' form, built from pFDate and pTDate.
                        strSQL = "select a.name ,a.Acno as sAcno, d1.depositamount ,d1.code,d1.ResAddress1,d1.ResAddress2,d1.ResAddress3,d1.ResCity,d1.ResPin,d1.ResPhone1, d1.fromDT,d1.Todate, d1.ReceiptNumber" & _
                                    ",  d1.crdr,A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode, d1.branchcode,d1.trndate,d1.auto,d1.acno,d1.depname,d1.depositnumber" & _
                                    ",d1.paytoacno,a.name as paytoname,d1.Amount,d1.interestfrequency, d1.interestrate,c.alphacode as DepAlpha" & _
                                    " from ( select dm.depositamount, a.name,c.code,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.ResPhone1, dm.ReceiptNumber" & _
                                    ", d.crdr,d.branchcode,d.trndate,d.auto,d.acno,a.name as depname,d.depositnumber,d.acno as paytoacno,d.amount" & _
                                    ",dm.interestfrequency , dm.interestrate,dm.scheme , (case when dm.depositdate > '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                    "' then dm.depositdate else '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' end) as FromdT,'" & pTDate & "' as ToDate  from " & strProc & _
                                    " d,accounts a,depositmaster dm,customer c  where d.crdr<=3 and d.type in (21,26) and dm.acno=d.acno and dm.depositnumber=d.depositnumber " & _
                                    " and dm.acno=a.acno and a.basetype=6 and a.acno=d.acno and c.code = a.CustomerNumber and  IsNull(d.status,0)=0 and d.authorised=1 and d.depositnumber>0 and d.branchcode=" & pBrCode & _
                                    " and a.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & pFDate.ToString(SQLDATEFORMAT(False)) & _
                                    "' and '" & pTDate.ToString(SQLDATEFORMAT(False)) & "' )d1,accounts a, AccountType AT,accounttype C Where d1.paytoacno = a.AcNo and A.AcType = AT.Code" & _
                                    " and A.CurrencyCode = AT.CurrencyCode and d1.scheme = c.code and c.currencycode = at.currencycode "

                    End If
                End If

            End If
            strSQL = strSQL & " order by A.AcType, AT.CurrencyCode, d1.branchcode,d1.acno,d1.depositnumber"
            GetRsForIntApplySumToAc = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForIntApplySumToAc", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' By default, reads every DepositMaster column for the deposit identified by account number
    ''' and deposit number. A non-blank sQuery replaces that text entirely, so AcNo and SerialNumber
    ''' are then ignored. sQuery is ByRef but is never assigned here, and dt is passed straight
    ''' through to OpenDataTable.
    ''' </summary>
    Public Function GetRecord(ByVal AcNo As Long, ByVal SerialNumber As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim altSQL As String

        Try
            If sQuery.Trim = "" Then
                altSQL = "Select  " & _
                dbHelper.GetFieldNames("DepositMaster") & " from DepositMaster where Acno = " & _
                AcNo & " and depositnumber = " & SerialNumber
            Else
                altSQL = sQuery
            End If
            GetRecord = OpenDataTable(altSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives every newly added row a deposit number, then saves the whole table in one
    ''' UpdateDataTable call and returns its result. Modified and unchanged rows keep their existing
    ''' numbers.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim intValue As Integer
        Dim dr As DataRow

        Try

            intValue = 0
            ' Only rows in the Added state are numbered. The first Added row triggers the single
            ' lookup, and each later Added row takes the next integer.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If intValue = 0 Then
                        ' The lookup always uses row 0's acno, even when row 0 is not an added
                        ' row, so every added row is numbered in that account's sequence. Example:
                        ' existing deposits up to 4 and three added rows give 5, 6 and 7.
                        ' GetNextDepositNumber returns 1 for an account with no deposits, so the
                        ' lookup runs only once.
                        intValue = GetNextDepositNumber(dt.Rows(0).Item("acno"))
                    End If
                    dr.Item("depositnumber") = intValue
                    intValue += 1
                End If
            Next
            ' Numbering has to finish before UpdateDataTable runs so that the assigned deposit
            ' numbers are written with the new rows.
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists one account's deposits. GetCloseDeposit decides whether status 9 rows are included.
    ''' IsForMultipleWithdraw adds InterestIndicator and a second DepositNumber column.
    ''' IsForLienCancellation keeps only lien-marked rows. Null PeriodMonth, PeriodDays and Lien
    ''' come back as 0. AcNo is ByRef but is not changed.
    ''' </summary>
    Public Function GetList(ByRef AcNo As Long, Optional ByVal GetCloseDeposit As Boolean = False, Optional ByVal IsForMultipleWithdraw As Boolean = False, Optional ByVal IsForLienCancellation As Boolean = False) As DataTable
        Dim altSQL As String
        'getlist
        Try
            ' With GetCloseDeposit True, neither form filters on status, so rows with status 9
            ' come back together with all other rows.
            If GetCloseDeposit Then
                If IsForMultipleWithdraw Then


                    altSQL = "SELECT DepositDate, DepositAmount, InterestRate, " & GetIsNullForSQL() & "(PeriodMonth,0) as PeriodMonth, " & _
    GetIsNullForSQL() & "(PeriodDays,0) as PeriodDays, MaturityDate, MaturityAmount, depositnumber, InterestAmount,PartWithdrawal,InterestPaid,CummulativeTax,BranchCode,ReceiptNumber,Status,DepositNumber,InterestIndicator,TenderDepositName," & GetIsNullForSQL() & "(Lien,0)  as Lien FROM DepositMaster where acno = " & AcNo
                Else
                    altSQL = "SELECT DepositDate, DepositAmount, InterestRate, " & GetIsNullForSQL() & "(PeriodMonth,0) as PeriodMonth, " & _
    GetIsNullForSQL() & "(PeriodDays,0) as PeriodDays, MaturityDate, MaturityAmount, depositnumber,InterestAmount,PartWithdrawal,InterestPaid,CummulativeTax,BranchCode,ReceiptNumber,Status,TenderDepositName," & GetIsNullForSQL() & "(Lien,0)  as Lien FROM DepositMaster where acno = " & AcNo
                End If

            Else

                ' Both forms exclude status 9. Only the plain form also requires BranchCode > 0
                ' and DepositNumber > 0, so rows with a zero branch or zero deposit number appear
                ' only in the multiple-withdrawal list.
                If IsForMultipleWithdraw Then


                    altSQL = "SELECT DepositDate, DepositAmount, InterestRate," & GetIsNullForSQL() & "(PeriodMonth,0) as PeriodMonth, " & _
    GetIsNullForSQL() & "(PeriodDays,0) as PeriodDays,MaturityDate,MaturityAmount,Depositnumber, InterestAmount,PartWithdrawal,InterestPaid,CummulativeTax,BranchCode,ReceiptNumber,Status,DepositNumber,InterestIndicator,TenderDepositName," & GetIsNullForSQL() & _
"(Lien,0)  as Lien FROM DepositMaster where " & GetIsNullForSQL() & _
"(status,0) <> 9 and acno = " & AcNo
                Else
                    altSQL = "SELECT DepositDate, DepositAmount, InterestRate," & GetIsNullForSQL() & "(PeriodMonth,0) as PeriodMonth, " & _
GetIsNullForSQL() & "(PeriodDays,0) as PeriodDays,MaturityDate,MaturityAmount,Depositnumber,InterestAmount,PartWithdrawal,InterestPaid,CummulativeTax,BranchCode,ReceiptNumber,Status,TenderDepositName," & GetIsNullForSQL() & "(Lien,0)  as Lien FROM DepositMaster where acno = " & AcNo & _
" and BranchCode > 0 and DepositNumber >0 and " & GetIsNullForSQL() & "(status,0) <> 9 "

                End If

            End If

            ' All four forms end inside their WHERE clause, which lets the lien condition be
            ' appended to any of them. A null Lien counts as 0, so unmarked rows are dropped.
            If IsForLienCancellation Then
                altSQL = altSQL + " AND " & GetIsNullForSQL() & "(Lien,0) = 1 "
            End If

            GetList = OpenDataTable(altSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' max(depositnumber)+1 is computed in SQL. Deposits numbered 1, 2 and 5 give 6, so gaps are
    ''' not reused. An account with no rows yields a null max, and that null or an empty result
    ''' returns 1.
    ''' </summary>
    Public Function GetNextDepositNumber(ByVal iAcno As Double) As Integer
        Dim altSQL As String
        Dim dt As New DataTable
        'getnextdepositnumber
        Try
            altSQL = "select max(depositnumber)+ 1 as NewValue from depositmaster where acno = " & iAcno
            dt = OpenDataTable(altSQL, dt, TableName, True)
            If dt.Rows.Count <> 0 Then
                If IsDBNull(dt.Rows(0).Item(0)) Then
                    GetNextDepositNumber = 1
                Else
                    GetNextDepositNumber = dt.Rows(0).Item(0)
                End If
            Else
                GetNextDepositNumber = 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextDepositNumber", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Formats up to three of the account's most recent deposits that are not status 9 into mTrans
    ''' and returns True. Any failure, including a date that cannot be converted, is rethrown
    ''' wrapped.
    ''' </summary>
    Public Function LastThreeDepositStatus(ByVal mAcNo As Double, ByRef mTrans As String) As Boolean
        Dim mstrDS As New DataTable
        Dim dr As DataRow
        Dim mDepAmount As String
        Dim mDepDate As String
        Dim mMatdate As String
        Dim mrate As String
        Dim mstrsql As String
        Dim i As Integer
        Dim mMsg As String
        'LastThreeDepositStatus
        Try
            ' Oracle has no TOP, so the rows are ordered inside a subquery and rownum < 4 is
            ' applied outside it. That order must be inside because rownum is assigned before an
            ' ORDER BY at the same level. Ties on deposit date are broken by the higher deposit
            ' number first.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                mstrsql = " select * from (select  depositdate, depositnumber, depositamount, interestrate, maturitydate " & _
" from depositmaster where nvl(status,0) <> 9 and acno = " & mAcNo & " order by depositdate desc, depositnumber desc ) where rownum<4 "
            Else
                mstrsql = " select top 3 depositdate, depositnumber, depositamount, interestrate, maturitydate " & _
" from depositmaster where IsNull(status,0) <> 9 and acno = " & mAcNo & " order by depositdate desc, depositnumber desc "
            End If


            mstrDS = OpenDataTable(mstrsql, mstrDS, TableName, True)
            ' mTrans is cleared first so text left in the ByRef argument is never carried over.
            ' With no rows it stays empty and the function still returns True.
            mTrans = ""
            With mstrDS
                For i = 0 To mstrDS.Rows.Count - 1
                    dr = mstrDS.Rows(i)
                    mDepAmount = dr("DepositAmount").ToString
                    mrate = dr("interestrate").ToString
                    ' These assignments convert the column to String. A null deposit or maturity
                    ' date cannot be converted, and the error is rethrown through LANVOVEXError.
                    mDepDate = dr("depositdate")
                    mMatdate = dr("maturitydate")
                    ' Entries are numbered from 0 and each is preceded by a space. Two deposits
                    ' give " 0. DEP:5000 Rate:7 Maturity:<date> 1. DEP:...", where the maturity
                    ' date appears in its String form. The deposit date is read but not placed in
                    ' the text.
                    mMsg = i.ToString & ". DEP:" & mDepAmount & " Rate:" & mrate & " Maturity:" & mMatdate
                    mTrans = mTrans & " " & mMsg
                Next
            End With

            LastThreeDepositStatus = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LastThreeDepositStatus", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same mechanics as LastThreeDepositStatus, but the three deposits with the earliest maturity
    ''' dates come first (ties by lower deposit number), and each entry also carries the maturity
    ''' amount. A null deposit or maturity date fails the String conversion and is rethrown wrapped.
    ''' </summary>
    Public Function LastThreeDepositMaturityStatus(ByVal mAcNo As Long, ByRef mTrans As String) As Boolean
        Dim mstrDS As New DataTable
        Dim dr As DataRow
        Dim mDepAmount As String
        Dim mDepDate As String
        Dim mMatdate As String
        Dim mrate As String
        Dim mstrsql As String
        Dim mMaturityAmount As String
        Dim i As Integer
        Dim mMsg As String
        'LastThreeDepositMaturityStatus
        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mstrsql = "select * from ( select  depositdate, depositnumber, depositamount, interestrate, maturitydate,maturityamount" & _
" from depositmaster where nvl(status,0) <> 9 and acno = " & mAcNo & " order by maturitydate, depositnumber ) where rownum<4"
            Else
                mstrsql = " select top 3 depositdate, depositnumber, depositamount, interestrate, maturitydate,maturityamount" & _
" from depositmaster where IsNull(status,0) <> 9 and acno = " & mAcNo & " order by maturitydate, depositnumber"
            End If


            mstrDS = OpenDataTable(mstrsql, mstrDS, TableName, True)
            mTrans = ""
            With mstrDS
                For i = 0 To mstrDS.Rows.Count - 1
                    dr = mstrDS.Rows(i)
                    mDepAmount = dr("DepositAmount").ToString
                    mrate = dr("interestrate").ToString
                    mDepDate = dr("depositdate")
                    mMatdate = dr("maturitydate")
                    mMaturityAmount = dr("MaturityAmount").ToString
                    ' Example entry: " 0. DEP:1000 MAT:1100 RATE:8 MATURITY:<date>". The labels
                    ' are upper case here, unlike the mixed-case labels of LastThreeDepositStatus.
                    mMsg = i.ToString & ". DEP:" & mDepAmount & " MAT:" & mMaturityAmount & " RATE:" & mrate & " MATURITY:" & mMatdate
                    mTrans = mTrans & " " & mMsg
                Next
            End With

            LastThreeDepositMaturityStatus = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LastThreeDepositMaturityStatus", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists a customer's deposits that are not status 9, have no CustodyDate and have not yet
    ''' matured, across all of the customer's accounts. The customer row must have status null or 0.
    ''' Each row carries the deposit's lien total and its type's alpha and currency codes. Acno and
    ''' Bankcrline are accepted but not read.
    ''' </summary>
    Public Function GetListByCustNo(ByVal lgCustNo As Integer, Optional ByRef pCurrency As String = "", Optional ByVal Acno As Integer = 0, Optional ByVal Bankcrline As Integer = 0, Optional ByVal workingdate As Date = Nothing) As DataTable
        Dim altSQL As String

        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' lienamt sums lien.amount for rows with authorised 0 and an indicator other than
                ' 9. The outer null default gives 0 when no lien row exists. Example: liens of 200
                ' (indicator 0) and 300 (indicator 9) give 200.
                altSQL = "select d.acno,d.depositnumber,d.depositdate,d.depositamount,d.interestrate,d.maturitydate" & _
                        ",nvl((select nvl(sum(l.amount),0) from lien l where l.acno=d.acno and l.depositnumber=d.depositnumber" & _
                        " and l.authorised=0 and l.indicator<>9),0) lienamt,at.alphacode,at.currencycode" & _
                        " from accounts a,customer c,depositmaster d,accounttype at where c.code=" & lgCustNo & _
                        " and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and d.scheme=at.code" & _
                        " and d.acno=a.acno and nvl(d.status,0)<>9 and a.customernumber=c.code and nvl(c.status,0)=0 " & _
                         " and d.CustodyDate is null " & _
                         " and d.maturitydate >=  '" & GetDateStringForSQL(workingdate, False) & "'"
            Else
                altSQL = "select d.acno,d.depositnumber,d.depositdate,d.depositamount,d.interestrate,d.maturitydate" & _
                        ",lienamt=isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and l.depositnumber=d.depositnumber" & _
                        " and l.authorised=0 and l.indicator<>9),0),at.alphacode,at.currencycode" & _
                        " from accounts a,customer c,depositmaster d,accounttype at where c.code=" & lgCustNo & _
                        " and a.actype=at.code and a.currencycode=at.currencycode and d.scheme=at.code" & _
                        " and d.acno=a.acno and IsNull(d.status,0)<>9 and a.customernumber=c.code and IsNull(c.status,0)=0 " & _
                         " and d.CustodyDate is null " & _
                         " and d.maturitydate >=  '" & workingdate.ToString(SQLDATEFORMAT(False)) & "'"
            End If

            ' The currency filter compares upper-cased codes and doubles any single quote, so a
            ' quote in pCurrency stays inside the literal.
            If pCurrency.ToString <> "" AndAlso pCurrency <> "" Then
                altSQL = altSQL & " and UPPER(a.currencycode)='" & pCurrency.ToUpper.Replace("'", "''") & "'"
            End If
            altSQL = altSQL & " order by d.acno,d.depositnumber"
            GetListByCustNo = OpenDataTable(altSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's rows from DepositRenewList with the type's alpha and currency codes.
    ''' It leaves out deposit numbers that have a trnfixeddeposit row for the same account with
    ''' optiontype 1 and authorised 0. The table handed back is the one from the second
    ''' OpenDataTable call.
    ''' </summary>
    Public Function GetDepositRenewableList(ByVal AcNo As Double) As DataTable
        Dim altSQL As String
        Dim dt As New DataTable
        Dim dt1 As DataTable
        Try
            altSQL = "Select d.Acno,d.DepositNumber,d.Scheme,d.Name,d.DepositDate,d.DepositAmount,d.MaturityDate,d.MaturityAmount,d.Status,d.InterestAmount,d.InterestPaid,d.ReceiptNumber" & _
                ",at.alphacode,at.currencycode" & _
                " from DepositRenewList d,Accounts a,accounttype at where d.Acno = " & AcNo & " and d.acno=a.acno" & _
                " and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) " & _
                "  and d.depositnumber not in(select depositnumber from trnfixeddeposit where acno =" & AcNo & "  and optiontype = 1  and authorised = 0)"
            dt = OpenDataTable(altSQL, dt, TableName, True)
            dt1 = OpenDataTable(altSQL, TableName, True)
            GetDepositRenewableList = dt1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositRenewableList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists a customer's deposits that may be converted. A deposit qualifies when it is not status
    ''' 9, its scheme has ConversionAllows = 1, its provision date is null or equal to its deposit
    ''' date, and InterestPaidDate is null. It must also not appear in a pending TrnFixedDeposit
    ''' row.
    ''' </summary>
    Public Function GetListForConversionFrom(ByVal plngCustId As Integer) As DataTable
        Dim altSQL As String
        Dim dt As New DataTable
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                altSQL = " Select a.AcNo,a.DepositNumber,a.DepositAmount,a.DepositDate,d.alphacode,d.currencycode" & _
                             " from DepositMaster a, Customer b,accounts c,accountType d" & _
                             " where a.acno = c.acno and UPPER(c.currencycode)=UPPER(d.currencycode)" & _
                             " and c.CustomerNumber = b.code and nvl(a.status,0) <> 9" & _
                             " and a.scheme = d.Code and d.ConversionAllows = 1" & _
                             " and ( a.Provisiondate is null or a.provisiondate = a.depositdate )" & _
                             " and ( a.InterestPaidDate is null )" & _
                             " and b.code = " & plngCustId
                ' Deposits are matched to TrnFixedDeposit by a text key made of the account number
                ' followed by the deposit number, so account 1001 with deposit 3 becomes '10013'.
                ' A row counts as pending only while ExtensionAuthorised, ConvAuthorised and
                ' Authorised are all null or 0; once any of them is set, it no longer blocks the
                ' deposit.
                altSQL = altSQL + " and cast(a.acno as varchar(13)) + cast(a.depositnumber as varchar(4)) not in ( select cast(z.acno as varchar(13)) +  cast(z.depositnumber as varchar(4)) from TrnFixedDeposit z where ((z.ExtensionAuthorised is null or z.ExtensionAuthorised =0)  and (z.ConvAuthorised is null or z.ConvAuthorised = 0) and (z.Authorised is null or z.Authorised =0) )) "
            Else
                altSQL = " Select a.AcNo,a.DepositNumber,a.DepositAmount," & _
                    "  a.DepositDate,d.alphacode,d.currencycode from DepositMaster a, Customer b,accounts c,accountType d" & _
                    " where a.acno = c.acno and c.currencycode=d.currencycode and c.CustomerNumber = b.code " & _
                    " and IsNull(a.status,0) <> 9 " & _
                    " and a.scheme = d.Code " & _
                    " and d.ConversionAllows = 1" & _
                    " and ( a.Provisiondate is null " & _
                    " or a.provisiondate = a.depositdate ) " & _
                    " and ( a.InterestPaidDate is null )" & _
                    " and b.code = " & plngCustId
                altSQL = altSQL + " and cast(a.acno as varchar) +  cast(a.depositnumber as varchar) not in ( select cast(z.acno as varchar) + cast(z.depositnumber as varchar) from TrnFixedDeposit z " & _
                " where ((z.ExtensionAuthorised is null or z.ExtensionAuthorised =0)  and  (z.ConvAuthorised is null or z.ConvAuthorised = 0) and (z.Authorised is null or z.Authorised =0) )) "
            End If
            dt = OpenDataTable(altSQL, dt, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForConversionFrom", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds accounts the given deposit could be converted into. It first reads the deposit's
    ''' scheme and scheme nature, then lists the customer's accounts that hold deposits under other
    ''' schemes of the same nature. When the first lookup finds nothing, it returns an empty new
    ''' DataTable.
    ''' </summary>
    Public Function GetListForConversionTo(ByVal plngCustId As Integer, ByVal pdblAcNo As Long, ByVal pIntDepositNo As Int16) As DataTable
        Dim altSQL As String
        Dim dt As New DataTable
        Dim pSchemeNature As String
        Dim pScheme
        Try

            ' This first lookup returns a row only when the deposit's own scheme has
            ' ConversionAllows = 1. For a deposit in any other scheme, the method ends with the
            ' empty table.
            altSQL = " Select b.SchemeNature,a.scheme " & _
                     " from DepositMaster a, AccountType b,Accounts ab where a.acno=ab.acno and UPPER(b.currencycode)=UPPER(ab.currencycode) and a.scheme=b.Code and a.AcNo = " & pdblAcNo & _
                     " and DepositNumber = " & pIntDepositNo & _
                     " and a.Scheme  = b.Code  and b.ConversionAllows = 1 "
            dt = OpenDataTable(altSQL, dt, TableName, True)
            GetListForConversionTo = New DataTable
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' SchemeNature is read into a String, so a null value fails the conversion and
                    ' is rethrown wrapped.
                    pSchemeNature = dt.Rows(0).Item("SchemeNature")
                    pScheme = dt.Rows(0).Item("Scheme")
                    ' The scheme nature is compared after upper-casing and the source scheme
                    ' itself is excluded. Example: for a source deposit in scheme 40 of nature
                    ' 'F', this returns each customer account that has a deposit in any other 'F'
                    ' scheme, listed once because of DISTINCT.
                    altSQL = " Select distinct c.AcNo,c.name,b.alphacode,b.currencycode from  accounts c , depositmaster a, accounttype b " & _
                    " where c.customernumber = " & plngCustId & _
                    " and UPPER(b.SchemeNature) = '" & pSchemeNature.ToUpper & "' " & _
                    " and a.scheme <> " & pScheme & _
                    " and b.code = a.scheme " & _
                    " and a.acno = c.acno and UPPER(b.currencycode)=UPPER(c.currencycode) "
                    GetListForConversionTo = OpenDataTable(altSQL, TableName, True)
                End If
            End If
            Return GetListForConversionTo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForConversionTo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns deposits of one scheme that are open at any point in the window. Maturity must be on
    ''' or after pFromDate and the deposit date on or before pToDate. Example for a window from the
    ''' 1st to the 31st: a deposit opened on the 20th of the previous month and maturing on the 5th
    ''' is included; one opened after the 31st is not. pBranchId 0 covers every branch.
    ''' </summary>
    Public Function GetDepositsForScheme(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pIntAcType As Integer, Optional ByVal pBranchId As Integer = 0) As DataTable
        Dim pSQL As String
        Try
            pSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from depositmaster a " & _
                   " where  maturitydate >= '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                   " and  depositdate <= '" & GetDateStringForSQL(pToDate, False) & "' " & _
                   " and Scheme = " & pIntAcType
            If pBranchId <> 0 Then
                pSQL = pSQL & " and a.branchcode = " & pBranchId
            End If
            GetDepositsForScheme = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositsForScheme", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns all columns of deposits opened within the inclusive date range under rate pattern
    ''' pPatterNo, excluding status 9, ordered by scheme.
    ''' </summary>
    Function GiveRateChangeEffect(ByVal pEffFromDate As DateTime, ByVal pDepositToDate As DateTime, ByVal pPatterNo As Int16) As DataTable
        Dim pSQL As String
        Dim dt As DataTable
        Try
            pSQL = " select " & dbHelper.GetFieldNames("DepositMaster") & _
                    " from depositmaster" & _
                    " where DepositDate >= '" & GetDateStringForSQL(pEffFromDate, False) & "' " & _
                    " and DepositDate <=  '" & GetDateStringForSQL(pDepositToDate, False) & "' " & _
                    " and interestpattern = " & pPatterNo & _
                    " and " & GetIsNullForSQL() & "(status,0) <> 9 order by Scheme "
            dt = OpenDataTable(pSQL, TableName, True)
            GiveRateChangeEffect = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GiveRateChangeEffect", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns every DepositMaster row, ordered by account ascending and then newest deposit number
    ''' first. The date parameters do not enter the query.
    ''' </summary>
    Function DepositHistory(ByVal pFromDate As DateTime, ByVal pToDate As DateTime) As DataTable
        Dim pSQL As String
        Dim dt As DataTable
        Try
            pSQL = " Select " & dbHelper.GetFieldNames("DepositMaster") & " from DepositMaster order by AcNo asc,DepositNumber desc "
            dt = OpenDataTable(pSQL, TableName, True)
            DepositHistory = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DepositHistory", gModuleName, True)
        Finally
            ' This clears only the local variable. The function result already holds the same
            ' table reference, so the caller still receives the data.
            dt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists custody entries in pBranchId that still await authorisation, excluding those made by
    ''' pSpr. When the branch requires department-wise authorisation, the list is further limited to
    ''' operators in pSpr's department.
    ''' </summary>
    Public Function GetUnAuthorisedCustodyList(ByVal pBranchId As Int16, ByVal pSpr As Int16) As DataTable
        Dim pstrSQL As String = ""
        Dim pint As Integer
        Dim pcoll As New DataTable
        Dim pdBranchMaster As New dBranchMaster
        Dim UserDeptCondn As String = ""
        Try
            ' The branch row is read by pcoll.Rows(0), so an unknown branch raises an exception
            ' that is rethrown wrapped.
            pcoll = pdBranchMaster.GetRecord(pBranchId, Nothing)
            If IsDBNull(pcoll.Rows(0).Item("UserDeptWiseAutho")) = False Then
                ' With UserDeptWiseAutho set to 1, the supervisor's department code is read, with
                ' null treated as 0. A code of 0 returns an empty table at once and runs no
                ' custody query. A positive code adds a condition that keeps only rows whose
                ' operator is in the same department.
                If pcoll.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    pint = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If pint > 0 Then
                        UserDeptCondn = " and u.userdeptcode=" & pint & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' An entry is pending while ReceiptInCustody = 1 and IsCustodyAuthorised is null or 0.
            ' The CustodyOperator <> pSpr condition hides a user's own entries from that user.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                pstrSQL = " Select AcNo,DepositNumber,CustodyDate,U.AlphaCode as operator " & _
                " from depositmaster a left outer join Users U " & _
                " on a.custodyoperator = U.code " & _
                " where  a.ReceiptInCustody = 1 " & _
                " and ( a.IsCustodyAuthorised is null or a.IsCustodyAuthorised = 0 ) " & _
                " and a.BranchCode = " & pBranchId & _
                " and CustodyOperator <> " & pSpr
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                pstrSQL = " Select AcNo,DepositNumber,CustodyDate,U.AlphaCode as operator from depositmaster a" & _
                        " left outer join Users U on a.custodyoperator = U.code " & _
                        " where a.ReceiptInCustody = 1 " & _
                        " and ( a.IsCustodyAuthorised is null or a.IsCustodyAuthorised = 0 ) and a.BranchCode = " & pBranchId & _
                        " and CustodyOperator <> " & pSpr
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                pstrSQL = " Select AcNo,DepositNumber,CustodyDate,U.AlphaCode as operator " & _
                " from depositmaster a left outer join Users U " & _
                " on a.custodyoperator = U.code" & _
                " where  a.ReceiptInCustody = 1 " & _
                " and ( a.IsCustodyAuthorised is null or a.IsCustodyAuthorised = 0 ) " & _
                " and a.BranchCode = " & pBranchId & _
                " and CustodyOperator <> " & pSpr
            End If
            ' The department condition is appended after the last predicate of whichever form was
            ' built. It is empty when no department rule applies.
            pstrSQL = pstrSQL & UserDeptCondn
            Return OpenDataTable(pstrSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCustodyList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists custody revocations awaiting authorisation in pBranchId. The custody must already be
    ''' authorised (IsCustodyAuthorised = 1), the revocation not yet authorised, and the revoking
    ''' operator must not be pSpr. No department rule is checked here.
    ''' </summary>
    Function GetUnAuthorisedRevokeList(ByVal pBranchId As Int16, ByVal pSpr As Int16) As DataTable
        Dim pstrSQL As String
        Dim pcoll As DataTable
        Try
            pcoll = New DataTable
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then

                pstrSQL = " Select AcNo,DepositNumber,CustodyRevokeDate,b.AlphaCode as operator " & _
                " from depositmaster a left outer join Users B on a.custodyrevokeoperator = b.code " & _
                " where  a.ReceiptInCustody = 1 " & _
                " and ( a.IsCustodyRevokeAuthorised is null or a.IsCustodyRevokeAuthorised= 0 ) " & _
                " and a.BranchCode = " & pBranchId & _
                " and CustodyRevokeOperator <> " & pSpr & _
                " and a.IsCustodyAuthorised = 1 "
            Else

                pstrSQL = " Select AcNo,DepositNumber,CustodyRevokeDate,b.AlphaCode as operator" & _
                          " from depositmaster a left outer join Users B on a.custodyrevokeoperator = b.code" & _
                          " where  a.ReceiptInCustody = 1 " & _
                          " and ( a.IsCustodyRevokeAuthorised is null or a.IsCustodyRevokeAuthorised= 0 )" & _
                          " and a.BranchCode = " & pBranchId & _
                          " and CustodyRevokeOperator <> " & pSpr & _
                          " and a.IsCustodyAuthorised = 1 "
            End If

            GetUnAuthorisedRevokeList = OpenDataTable(pstrSQL, pcoll, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedRevokeList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the account has at least one deposit with status null or other than 9. A
    ''' Nothing result, an empty table or a count of 0 all return False.
    ''' </summary>
    Public Function IsLiveDeposit(ByVal pAcno As Double) As Boolean
        Dim pstr As String
        Dim pcoll As New DataTable
        Try
            pstr = " Select count(*) " & _
                    " from depositmaster where " & GetIsNullForSQL() & "(status,0) <> 9 " & _
                    " and AcNo = " & pAcno

            pcoll = OpenDataTable(pstr, pcoll, TableName, True)
            If pcoll Is Nothing Then
                Return False
            End If
            If pcoll.Rows.Count = 0 Then
                Return False
            End If
            If pcoll.Rows(0).Item(0) = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLiveDeposit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns all columns of the branch's deposits whose receipt is in custody and whose custody
    ''' is authorised, which are the rows a revocation can start from.
    ''' </summary>
    Function GetListForRevoke(ByVal BranchID As Short) As DataTable
        Dim pstrSQL As String
        Dim pcoll As DataTable
        Try
            pcoll = New DataTable
            pstrSQL = " Select " & dbHelper.GetFieldNames("DepositMaster") & " from DepositMaster" & _
                      " where BranchCode = " & BranchID & _
                      " and ReceiptInCustody = 1 and (IsCustodyAuthorised = 1) "
            GetListForRevoke = OpenDataTable(pstrSQL, pcoll, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForRevoke", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Used in GEN5 for  GetDepHistData
    ''' </summary>
    ''' <param name="pFromDt"></param>
    ''' <param name="pToDt"></param>
    ''' <param name="pFromBr"></param>
    ''' <param name="pToBr"></param>
    ''' <param name="pFromAcNo"></param>
    ''' <param name="pToAcNo"></param>
    ''' <param name="pActiveDeposit"></param>
    ''' <param name="pClosedDeposit"></param>
    ''' <returns></returns>
    Function GetDepHistData(ByVal pFromBr As Integer, ByVal pToBr As Integer, Optional ByVal pFromDt As Object = Nothing, Optional ByVal pToDt As Object = Nothing _
            , Optional ByVal pFromAcNo As Double = 0, Optional ByVal pToAcNo As Double = 0 _
            , Optional ByVal pActiveDeposit As Boolean = False, Optional ByVal pClosedDeposit As Boolean = False) As DataTable
        Dim pstr As String
        Dim pstrCondn As String
        Dim pcoll As New DataTable
        Try
            pstr = ""
            ' pstrCondn is built once and appended to every part of the union, so each part gets
            ' the same branch, date and account limits. The branch range is inclusive.
            pstrCondn = " and a.BranchCode between " & pFromBr & " and " & pToBr
            ' The deposit-date range is added only when both bounds pass IsDate. Otherwise no date
            ' limit applies.
            If Not IsDate(pFromDt) Or Not IsDate(pToDt) Then
            Else
                pstrCondn = pstrCondn & " and a.depositdate between '" & GetDateStringForSQL(pFromDt, False) & "'  and '" & GetDateStringForSQL(pToDt, False) & "' "
            End If
            ' An account filter is added only when pFromAcNo is non-zero. If pToAcNo is 0, the
            ' range collapses to one account: 5001 and 0 give "between 5001 and 5001".
            If Not IsDBNull(pFromAcNo) And pFromAcNo <> 0 Then
                If IsDBNull(pToAcNo) Or pToAcNo = 0 Then
                    pstrCondn = pstrCondn & " and a.acno between " & pFromAcNo & " and " & pFromAcNo
                Else
                    pstrCondn = pstrCondn & " and a.acno between " & pFromAcNo & " and " & pToAcNo
                End If
            End If
            ' The active set is a union of three parts. The first holds deposits carrying a
            ' non-zero old account and old deposit number, excluding status 9. The second holds
            ' deposits that another deposit names as its old one, of any status. The third holds
            ' deposits without old references, excluding status 9. UNION removes rows that appear
            ' in more than one part.
            If pActiveDeposit = True Then

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The Oracle text adds acno1 and depositnumber1 to each part so that the
                    ' closing ORDER BY can name columns of the union's result.
                    pstr = pstr & "  select a.*, a.Acno as acno1, a.Depositnumber as Depositnumber1 from depositmaster a " & _
                                  " Where a.olddepositnumber Is Not Null And a.olddepositnumber <> 0 and a.oldacno is not null and a.oldacno <> 0 " & _
                                  " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.*,a.Acno as acno1, a.Depositnumber as Depositnumber1 " & _
                                  " from depositmaster a , depositmaster b Where b.olddepositnumber = a.DepositNumber and b.oldacno = a.acno "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.* , a.Acno as acno1, a.Depositnumber as Depositnumber1 from depositmaster a" & _
                                  " Where (a.olddepositnumber Is Null Or a.olddepositnumber = 0) and ( a.oldacno is null or a.oldacno =0 ) " & _
                                  " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " order by acno1 , depositnumber1 desc "
                Else
                    pstr = pstr & "  select a.* from depositmaster a" & _
                                  " Where a.olddepositnumber Is Not Null And a.olddepositnumber <> 0 and a.oldacno is not null and a.oldacno <> 0" & _
                                  " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.*  from depositmaster a , depositmaster b Where b.olddepositnumber = a.DepositNumber and b.oldacno = a.acno "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.*  from depositmaster a" & _
                                  " Where (a.olddepositnumber Is Null Or a.olddepositnumber = 0)" & _
                                  " and ( a.oldacno is null or a.oldacno =0 ) and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " order by a.acno , a.depositnumber desc "
                End If
                pcoll = OpenDataTable(pstr, TableName, True)
            End If

            ' The closed set repeats the first two parts. Its third part takes deposits without
            ' old references whose status is exactly 9, so a null status is not counted as closed
            ' here.
            If pClosedDeposit = True Then
                If pActiveDeposit = True Then
                    ' When both flags are set, the active text is cut at its last " order by " and
                    ' the closed parts are appended after " Union ". The second OpenDataTable then
                    ' runs one six-part union with a single ORDER BY, and its result replaces the
                    ' active-only table. With neither flag set, the empty table created at
                    ' declaration is returned.
                    pstr = pstr.Substring(0, pstr.LastIndexOf(" order by ")) & " Union "
                End If
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    pstr = pstr & "  select a.*, a.Acno as acno1, a.Depositnumber as Depositnumber1  " & _
                                  " from depositmaster a " & _
                                  " Where a.olddepositnumber Is Not Null And a.olddepositnumber <> 0 " & _
                                  " and a.oldacno is not null and a.oldacno <> 0 " & _
                                  " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.*, a.Acno as acno1, a.Depositnumber as Depositnumber1  " & _
                                  " from depositmaster a , depositmaster b " & _
                                  " Where b.olddepositnumber = a.DepositNumber " & _
                                  " and b.oldacno = a.acno "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.*, a.Acno as acno1, a.Depositnumber as Depositnumber1  " & _
                                  " from depositmaster a " & _
                                  " Where (a.olddepositnumber Is Null Or a.olddepositnumber = 0) " & _
                                  " and ( a.oldacno is null or a.oldacno =0 ) " & _
                                  " and a.status = 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " order by acno1 , depositnumber1 desc "
                Else
                    pstr = pstr & "  select a.* " & _
                                " from depositmaster a " & _
                                " Where a.olddepositnumber Is Not Null And a.olddepositnumber <> 0 " & _
                                " and a.oldacno is not null and a.oldacno <> 0 " & _
                                " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.* " & _
                                " from depositmaster a , depositmaster b " & _
                                " Where b.olddepositnumber = a.DepositNumber " & _
                                " and b.oldacno = a.acno "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " Union "
                    pstr = pstr & "  select a.* " & _
                                " from depositmaster a " & _
                                " Where (a.olddepositnumber Is Null Or a.olddepositnumber = 0) " & _
                                " and ( a.oldacno is null or a.oldacno =0 ) " & _
                                " and a.status = 9 "
                    pstr = pstr & pstrCondn
                    pstr = pstr & " order by a.acno , a.depositnumber desc "
                End If
                pcoll = OpenDataTable(pstr, TableName, True)
            End If

            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepHistData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Used in Gen3 for  RepDepRS
    ''' </summary>
    ''' <param name="dblSDepAcno"></param>
    ''' <param name="dblEDepAcno"></param>
    ''' <param name="intSDepNo"></param>
    ''' <param name="intEDepNo"></param>
    ''' <returns></returns>
    Function GetDepListRsForTDPassBook(ByVal dblSDepAcno As Long, ByVal dblEDepAcno As Long, _
                            ByVal intSDepNo As Int16, ByVal intEDepNo As Int16) As DataTable
        Dim pstr As String
        Dim ci As System.Globalization.CultureInfo
        Dim CurrentLanguage As String
        Try


            ' Oracle joins OperationMode through GetSubQueryForLang using the UI culture name,
            ' such as "en-US", and joins DepositMaster with the (+) syntax. SQL Server joins
            ' OperationMode directly with ANSI outer joins. Both keep account and deposit-number
            ' ranges inclusive and order by account, then deposit.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                CurrentLanguage = ""
                ci = System.Threading.Thread.CurrentThread.CurrentUICulture
                CurrentLanguage = ci.TextInfo.CultureName
                ci = Nothing

                pstr = "Select c.Code, c.name, c.GuardianName, c.resAddress1, c.resAddress2, c.resAddress3, c.sex, c.BirthDate" + ", A.OpeningDate" + ",Operationmode.Descr" + ", A.Acno" + ", d.DepositNumber" + ", d.DepositDate" + ", d.MaturityDate" + ", d.InterestRate" + ", d.DepositAmount" + _
                      ",d.PartWithdrawalTotal " + ", nvl(d.PeriodMonth,0) as PeriodMonth" + ", nvl(d.PeriodDays,0) as PeriodDays" + ", d.ReceiptNumber" + ", d.MaturityAmount" + _
                       "  from Accounts A left outer join " & GetSubQueryForLang("OperationMode", CurrentLanguage) & " on Operationmode.code  = a.operationmode,Customer C,DepositMaster d" + _
                       " where a.CustomerNumber = c.code" + " and a.acno = d.acno (+) " + " and  a.acno Between " & dblSDepAcno & " And " & dblEDepAcno & " And d.DepositNumber Between " & intSDepNo & " And " & intEDepNo & " Order by a.Acno,d.DepositNumber"
            Else
                pstr = "Select c.Code, c.name, c.GuardianName, c.resAddress1, c.resAddress2, c.resAddress3, c.sex, c.BirthDate, A.OpeningDate,O.Descr, A.Acno" + ", d.DepositNumber, d.DepositDate, d.MaturityDate, d.InterestRate" + ", d.DepositAmount" + ",d.PartWithdrawalTotal " + ", Isnull(d.PeriodMonth,0) as PeriodMonth" + ", isnull(d.PeriodDays,0) as PeriodDays, d.ReceiptNumber" + ", d.MaturityAmount" + " from Accounts A left outer join OperationMode O on a.OperationMode = o.code left outer join Customer C" + " on a.CustomerNumber = c.code" + " left outer join DepositMaster d" + " on a.acno = d.acno" + " Where a.acno Between " & dblSDepAcno & " And " & dblEDepAcno & " And d.DepositNumber Between " & intSDepNo & " And " & intEDepNo & " Order by a.Acno,d.DepositNumber"
            End If
            GetDepListRsForTDPassBook = OpenDataTable(pstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepListRsForTDPassBook", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists deposits for an account-type range with their interest amounts and the type's interest
    ''' payable account. Accounts with status 9 are always excluded.
    ''' </summary>
    Public Function GetDataForFDIntTallyRep(ByVal AddCloseDeposit As Boolean, ByVal ConsiderOverDueDeposit As Boolean _
            , ByVal pFromAcType As Integer, ByVal pToAcType As Integer) As DataTable
        Dim pstr As String
        Dim pcoll As New DataTable
        Try
            pstr = " Select b.AcNo, a.DepositNumber , b.Name, " & _
                 " a.DepositAmount, a.InterestRate , " & _
                 " InterestAmount , InterestPaid , c.InterestPayableAccount,c.AlphaCode,c.CurrencyCode from DepositMaster a, Accounts b, AccountType c" & _
                 " where a.scheme = c.code and a.acno = b.acno and UPPER(b.currencycode)=UPPER(c.currencycode) and " & GetIsNullForSQL() & "(b.status,0) <> 9 "

            pstr = pstr + " and c.code  between " & pFromAcType & " and " & pToAcType

            ' AddCloseDeposit True leaves deposit status unfiltered. False adds a condition that
            ' drops status 9 deposits. ConsiderOverDueDeposit True keeps only deposits with no
            ' OverDueDate.
            If AddCloseDeposit = True Then
            Else
                pstr = pstr & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
            End If
            If ConsiderOverDueDeposit Then
                pstr = pstr & " and a.OverDueDate is null "
            End If
            pstr = pstr & " order by b.AcNo,a.DepositNumber "
            pcoll = OpenDataTable(pstr, TableName, True)
            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepListRsForTDPassBook", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Extends GetDataForFDIntTallyRep with four more controls: suppression of all-zero rows, an
    ''' interest-amount range, a branch limit, and a check that the account's own type equals the
    ''' deposit scheme.
    ''' </summary>
    Public Function GetDataForFDIntTallyRep1(ByVal AddCloseDeposit As Boolean, ByVal ShowZero As Boolean, ByVal ConsiderOverDueDeposit As Boolean, ByVal pFromAcType As Double, ByVal pToAcType As Double, Optional ByVal FrIntAmt As Decimal = 0, Optional ByVal ToIntAmt As Decimal = 0, Optional ByVal mBranchCode As Integer = 9999) As DataTable
        Dim pstr As String
        Dim pcollstr As String
        Dim pstrCon As String
        Dim pcoll As New DataTable
        Try
            pstrCon = ""
            ' With ShowZero False, a deposit is dropped when its deposit amount, interest amount
            ' and interest paid are all zero. Any one non-zero value keeps it.
            If ShowZero = False Then
                pstrCon = " and (a.depositamount <>0 or a.interestamount <> 0 or interestpaid <> 0)"
            Else
                pstrCon = ""
            End If
            pstr = String.Empty
            ' The interest range is added when either bound is non-zero. 0 and 500 keep interest
            ' amounts from 0 to 500 inclusive; both bounds at 0 add no condition.
            If (FrIntAmt <> 0 Or ToIntAmt <> 0) Then
                pstr = " and a.interestamount between " & FrIntAmt & " and " & ToIntAmt & " "
            End If
            ' The default mBranchCode of 9999 adds no branch condition through the IIf. Any other
            ' value keeps only accounts of that branch.
            pcollstr = " Select b.AcNo, a.DepositNumber , b.Name, " & _
                 " a.DepositAmount, a.InterestRate , " & _
                " InterestAmount , InterestPaid , c.InterestPayableAccount,c.AlphaCode,c.CurrencyCode " & _
                 " from DepositMaster a, Accounts b, AccountType c" & _
                 " where a.scheme = c.code and a.acno = b.acno  and " & GetIsNullForSQL() & "(b.status,0) <> 9 " & pstrCon & " and b.actype=c.code and UPPER(b.currencycode)=UPPER(c.currencycode) " & IIf(mBranchCode = 9999, "", " and b.Branchcode = " & mBranchCode & " ") & "  "

            pcollstr = pcollstr + " and c.code  between " & pFromAcType & " and " & pToAcType & " " & pstr
            If AddCloseDeposit = True Then
            Else
                pcollstr = pcollstr & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
            End If
            If ConsiderOverDueDeposit Then
                pcollstr = pcollstr & " and a.OverDueDate is null "
            End If
            pcollstr = pcollstr & " order by b.AcNo,a.DepositNumber "
            pcoll = OpenDataTable(pcollstr, TableName, True)
            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepListRsForTDPassBook", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a single account's deposits that are not status 9, where the account's type equals
    ''' the deposit scheme and that type's scheme nature is 'D', compared case-insensitively.
    ''' </summary>
    Public Function GetListForDailyDepAcNoWise(ByVal pAcno As Double) As DataTable
        Dim pstr As String
        Try
            Dim pcoll As New DataTable
            pstr = " Select a.* " & _
                    " from Depositmaster a,AccountType b,accounts ab where" & _
                    " a.scheme = b.code and ab.acno=a.acno and ab.actype=a.scheme and ab.actype=b.code and UPPER(ab.currencycode)=UPPER(b.currencycode) and UPPER(b.schemeNature) = 'D' " & _
                    " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & _
                    " and a.acno = " & pAcno
            pcoll = OpenDataTable(pstr, pcoll, TableName, True)
            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepListRsForTDPassBook", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists an agent's deposits with the account name, with a null status returned as 0 in
    ''' DepStatus. Status 9 deposits are left out unless pblnGetStatus9Rec is True. pBranchCode 0
    ''' covers all branches.
    ''' </summary>
    Public Function GetListByAgentCode(ByVal pAgentCode As Integer, Optional ByVal pblnGetStatus9Rec As Boolean = False, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim pstr As String
        Try
            Dim pcoll As New DataTable
            pstr = " Select a.*,a.acno,b.name," & GetIsNullForSQL() & "(a.status,0) as DepStatus " & _
                    " from Depositmaster a, accounts b " & _
                    " where a.Agent = " & pAgentCode & _
                    " and a.acno = b.acno "
            If pblnGetStatus9Rec Then

            Else
                pstr = pstr & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
            End If
            If pBranchCode <> 0 Then
                pstr = pstr & " and a.branchcode =  " & pBranchCode
            End If
            pcoll = OpenDataTable(pstr, pcoll, TableName, True)
            ' An empty result returns Nothing rather than an empty table, so callers must test for
            ' Nothing before reading rows.
            If pcoll Is Nothing Then Return Nothing
            If pcoll.Rows.Count = 0 Then Return Nothing
            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAgentCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the deposits that an agent collected for one scheme in one branch, opened on or before
    ''' pTrnDate. Both the deposit and its account must not be status 9, and the account's type must
    ''' equal pAcType.
    ''' </summary>
    Public Function GetDailyDepListForAgCodeNacType(ByVal pAgCode As Integer, ByVal pAcType As Integer, ByVal pBrCode As Integer, ByVal pTrnDate As Date) As DataTable
        Dim pstr As String
        Dim pcoll As DataTable
        Try
            pcoll = New DataTable

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Period is periodmonth when perioddays is null or 0. When perioddays is positive,
                ' Period is perioddays divided by 12 as numeric(7,2): 90 days gives 7.50, while 12
                ' months with 0 days gives 12. A negative perioddays matches neither branch and
                ' gives null.
                pstr = " Select a.AcNo,A.Name ,b.depositamount, b.DepositDate, " & _
                         " case  when nvl(b.perioddays,0) = 0 then b.periodmonth " & _
                         " when nvl(b.perioddays,0) > 0 then  (cast(b.perioddays as numeric(7,2) )/12) " & _
                         " end as Period , b.PartWithdrawal " & _
                         " from Accounts a , DepositMaster b " & _
                         " where b.Agent = " & pAgCode & _
                         " and b.Scheme = " & pAcType & _
                         " and nvl(b.status,0) <> 9 " & _
                         " and b.Depositdate <= '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                         " and b.acno = a.acno " & _
                         " and nvl(a.status,0) <> 9 " & _
                         " and a.actype = " & pAcType & _
                         " and a.BranchCode = " & pBrCode & _
                         " order by a.Acno "
            Else
                ' The SQL Server text also returns alphacode and customernumber, and it joins
                ' accounttype on type, base type and currency, so an account with no matching type
                ' row is dropped. The Oracle text returns neither of these two columns.
                pstr = " Select a.AcNo,A.Name ,b.depositamount, b.DepositDate, " & _
                         "case" & _
                         " when isnull(b.perioddays,0) = 0 then b.periodmonth" & _
                         " when isnull(b.perioddays,0) > 0 then (cast(b.perioddays as numeric(7,2) )/12)" & _
                         " end as Period , b.PartWithdrawal,at.alphacode,a.customernumber " & _
                         " from Accounts a , DepositMaster b,accounttype at" & _
                         " where b.Agent = " & pAgCode & _
                         " and b.Scheme = " & pAcType & _
                         " and IsNull(b.status,0) <> 9" & _
                         " and b.Depositdate <= '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                         " and b.acno = a.acno and a.actype = at.code and a.basetype = at.basetype and a.currencycode = at.currencycode" & _
                         " and IsNull(a.status,0) <> 9" & _
                         " and a.actype = " & pAcType & _
                         " and a.BranchCode = " & pBrCode & _
                         " order by a.Acno "
            End If
            pcoll = OpenDataTable(pstr, pcoll, TableName, True)
            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyDepListForAgCodeNacType", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the next account number for an agent, branch and scheme: the highest existing AcNo
    ''' for that combination, excluding one composed number, plus 1.
    ''' </summary>
    Public Function GetNextAcNoForAgCode(ByVal pAgCode As Integer, ByVal pBrCode As Integer, ByVal pAcType As Integer) As Double
        Dim pstr As String
        Dim pcoll As DataTable
        Dim pintLenCount As Int16
        Dim pDblSchArray As Double
        Try

            pcoll = New DataTable
            ' The excluded number is built as text held in a Double: the branch code, then AcType
            ' padded with zeros to three digits, then the agent code padded to two digits, then
            ' "9999". The loop "For Len To 2" adds 3 minus Len zeros. Example: branch 12, type 5
            ' and agent 7 give 12 + 005 + 07 + 9999 = 12005079999.
            pDblSchArray = CStr(pBrCode)
            For pintLenCount = Len(CStr(pAcType)) To 2
                pDblSchArray = pDblSchArray & "0"
            Next pintLenCount
            pDblSchArray = pDblSchArray & pAcType
            For pintLenCount = Len(CStr(pAgCode)) To 1
                pDblSchArray = pDblSchArray & "0"
            Next pintLenCount
            pDblSchArray = pDblSchArray & pAgCode
            pDblSchArray = pDblSchArray & "9999"

            pstr = " Select max(AcNo) as NextAcNo " & _
                   " from Depositmaster" & _
                   " where Agent = " & pAgCode & _
                   " and BranchCode = " & pBrCode & _
                   " and scheme = " & pAcType & _
                   " and Acno <> " & pDblSchArray
            ' An empty result returns 1. A null max, meaning no deposit of that combination,
            ' becomes 0 through the IIf and also returns 1.
            pcoll = OpenDataTable(pstr, pcoll, TableName, True)
            If pcoll Is Nothing OrElse pcoll.Rows.Count = 0 Then
                Return 1
            Else
                Return IIf(IsDBNull(pcoll.Rows(0).Item(0)), 0, pcoll.Rows(0).Item(0)) + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAcNoForAgCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Descr of the fdratepattern row with the given code. When no row matches, it
    ''' returns an empty string.
    ''' </summary>
    Public Function GetRatePatternDescr(ByVal pPatternCode As Int16) As String
        Dim pstr As String
        Dim pcoll As New DataTable
        Try
            pstr = dbHelper.GetSelectQuery("fdratepattern") & " where code= " & pPatternCode
            pcoll = OpenDataTable(pstr, TableName, True)
            If pcoll Is Nothing Or pcoll.Rows.Count = 0 Then
                Return ""
            Else
                Return pcoll.Rows(0).Item("Descr")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRatePatternDescr", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Runs the caller's statement text unchanged with a timeout argument of 180 and returns
    ''' ExecuteQuery's integer result.
    ''' </summary>
    Public Function ExecuteStringQuery(ByVal strQuery As String) As Int32
        Try
            Return ExecuteQuery(strQuery, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRatePatternDescr", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns a single row of totals. A non-zero pCustomerNo totals every deposit in all of the
    ''' customer's accounts and ignores DepositAcNo; both the account and the deposit must then not
    ''' be status 9. Otherwise it totals one account's deposits that are not status 9.
    ''' </summary>
    Public Function GetTotalForDepositAcNo(ByVal DepositAcNo As Long, Optional ByVal pCustomerNo As Integer = 0) As DataTable
        Dim pstr As String
        Dim pcoll As DataTable = Nothing
        Try
            pstr = ""
            pstr = ""
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                pstr = pstr + " SELECT SUM(NVL(  DepositAmount,0)) AS TotalDepositAmount,SUM(NVL(MaturityAmount,0)) AS TotalMaturityAmount, "
                ' Each column is summed with nulls counted as 0. TotalTaxAmount is a constant 0,
                ' present only so the column exists in the result.
                pstr = pstr + " SUM(NVL(DueInstallament,0)) AS TotalDueInstallament,SUM(NVL(PaidInstallment,0)) AS TotalPaidInstallment,SUM(NVL(InterestAmount,0)) AS TotalInterestAmount,sum(NVL(FiscalAmount,0)) as TotalFiscalAmount,sum(NVL(PartWithdrawal,0)) as TotalPartWithdrawal,sum(NVL(InterestPaid,0)) as TotalInterestPaid,sum(NVL(PartWithdrawalPaid,0)) as TotalPartWithdrawalPaid,sum(NVL(CummulativeTax,0)) as TotalCummulativeTax,sum(NVL(PartWithdrawalTax,0)) as TotalPartWithdrawalTax,0 as TotalTaxAmount,sum(NVL(PenalAmount,0)) as TotalPenalAmount"
                If Not pCustomerNo = 0 Then
                    pstr = pstr + String.Format(" FROM DepositMaster d,Accounts a WHERE a.customernumber = {0} and d.AcNo = a.acno  AND NVL(a.Status,0) <> 9 and NVL(d.status,0)<>9 ", pCustomerNo)
                Else
                    pstr = pstr + String.Format(" FROM DepositMaster WHERE AcNo={0} AND NVL(Status,0) <> 9 ", DepositAcNo)
                End If
            Else
                pstr = pstr + " SELECT SUM(ISNULL(  DepositAmount,0)) AS TotalDepositAmount,SUM(ISNULL(MaturityAmount,0)) AS TotalMaturityAmount, "
                pstr = pstr + " SUM(ISNULL(DueInstallament,0)) AS TotalDueInstallament,SUM(ISNULL(PaidInstallment,0)) AS TotalPaidInstallment,SUM(ISNULL(InterestAmount,0)) AS TotalInterestAmount,sum(isnull(FiscalAmount,0)) as TotalFiscalAmount,sum(isnull(PartWithdrawal,0)) as TotalPartWithdrawal,sum(isnull(InterestPaid,0)) as TotalInterestPaid,sum(isnull(PartWithdrawalPaid,0)) as TotalPartWithdrawalPaid,sum(isnull(CummulativeTax,0)) as TotalCummulativeTax,sum(isnull(PartWithdrawalTax,0)) as TotalPartWithdrawalTax,0 as TotalTaxAmount,sum(isnull(PenalAmount,0)) as TotalPenalAmount"
                If Not pCustomerNo = 0 Then
                    pstr = pstr + String.Format(" FROM DepositMaster d,Accounts a WHERE a.customernumber = {0} and d.AcNo = a.acno  AND ISNULL(a.Status,0) <> 9 and isnull(d.status,0)<>9 ", pCustomerNo)
                Else
                    pstr = pstr + String.Format(" FROM DepositMaster WHERE AcNo={0} AND ISNULL(Status,0) <> 9 ", DepositAcNo)
                End If
            End If

            pcoll = OpenDataTable(pstr, TableName, True)
            Return pcoll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalForDepositAcNo", gModuleName, True)
        End Try
    End Function
    Public Function GetTotalTodayCashWithdrawFD(ByVal mCustNo As Long) As Decimal
        Try
            Dim dblAmount As Object
            Dim pstr As String
            ' Sums today's dailytransactions amounts for all of the customer's accounts whose type
            ' has base type 6 and scheme nature 'F', limited to crdr 4, status 0 and type below
            ' 26. The SQL null default turns an empty sum into 0, and the Nothing and DBNull
            ' checks below also give 0.
            pstr = "select " & GetIsNullForSQL() & "(sum(m.amount),0) from dailytransactions m, accounts a, accounttype at " & _
                    " where m.acno = a.acno and a.actype=at.code and a.currencycode=at.currencycode and at.basetype=6 and at.schemenature='F' " & _
                    " and m.crdr = 4 and m.status = 0 and m.type < 26 and a.customernumber=" & mCustNo
            dblAmount = ExecuteScalar(pstr, True)
            If dblAmount Is Nothing OrElse IsDBNull(dblAmount) Then
                dblAmount = 0
            End If
            Return dblAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalTodayCashWithdrawFD", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns a fixed list of DepositMaster columns. pWithAlias prefixes each column with "A." for
    ''' queries that alias DepositMaster as A. A column added to the table is not included until it
    ''' is added to both strings.
    ''' </summary>
    Private Function DepositFieldList(Optional ByVal pWithAlias As Boolean = False) As String
        Dim strSql As String
        'depositfieldlist
        Try
            If pWithAlias = False Then
                strSql = " BranchCode,Acno,DepositNumber,Scheme,ReceiptNumber,DepositAmount,DepositDate,DepositSource,PeriodMonth,PeriodDays,Dicgcfees,ITCode,Country,FEAmount,FERate,FECurrency,PartWithdrawalTotal,PartWithdrawal,PartWithdrawalDue,PartWithdrawalPaid,PartWithdrawalTax,PartWithdrawalDate,PartWithrawalMaturity,InterestIndicator,InterestPattern,InterestRate,InterestFrequency,InterestAmount,InterestProvision,InterestPaid,ProvisionDate,ProvisionDueDate,InterestPaidDate,InterestReference,MaturityAmount,MaturityDate,InstallmentFrequency,InstallmentAmount,DueInstallament,PaidInstallment,InstallmentPaidDate,InstallmentDueDate,PenalPattern,PenalAmount,OverDueDate,ClosingAmount,ClosingDate,ClosingSource,FERateClosing,PaymentMode,Agent,TDS,CummulativeTax,YearlyTax,FiscalAmount,ExcessInterest,MaturityProvision,Product,AccumulateInterest,TdsMaturity,MaturityProvDate,OriginalDepoDate,OriginalReceiptNo,OldAcNo,OldDepositNumber,DateOfDeposit,RenewalDate,NoOfRenewal,TotalRenewal,SBLinkBranchCode,SBLinkAccount,FirstDeposit,RDtoFDLinkBranchCode,RDtoFDLinkAccount,ByOldRate,IntFrequency,FDRprinted,FDRinCostody,Lien,LienReference,InterestPayment,Status,ReceiptPrintCnt,LastPrintDate,IsFwdChqIssued,MaturityCrAcNo,TDSFromAcNo,EnticipatedInterest,EnticipatedTDS,RenewInstruction,RenewalPeriodDays,RenewalPeriodMonth,RenewWithInterest,ReceiptInCustody,CustodyDate,CustodyRemarks,CustodyOperator,CustodySupervisor,IsCustodyAuthorised,CustodyRevokeDate,CustodyRevokeOperator,CustodyRevokeSupervisor,IsCustodyRevokeAuthorised,RevokeNode,CustodyNode,ExtConvRenInd,InterestCreditToAccount,TDSReceived,FDODActivated,PrematureRate,PrematureAmount,IntThroughECS,ECSRefAuto "
            Else

                strSql = " A.BranchCode,A.Acno,A.DepositNumber,A.Scheme,A.ReceiptNumber,A.DepositAmount,A.DepositDate,A.DepositSource,A.PeriodMonth,A.PeriodDays,A.Dicgcfees,A.ITCode,A.Country,A.FEAmount,A.FERate,A.FECurrency,A.PartWithdrawalTotal,A.PartWithdrawal,A.PartWithdrawalDue,A.PartWithdrawalPaid,A.PartWithdrawalTax,A.PartWithdrawalDate,A.PartWithrawalMaturity,A.InterestIndicator,A.InterestPattern,A.InterestRate,A.InterestFrequency,A.InterestAmount,A.InterestProvision,A.InterestPaid,A.ProvisionDate,A.ProvisionDueDate,A.InterestPaidDate,A.InterestReference,A.MaturityAmount,A.MaturityDate,A.InstallmentFrequency,A.InstallmentAmount,A.DueInstallament,A.PaidInstallment,A.InstallmentPaidDate,A.InstallmentDueDate,A.PenalPattern,A.PenalAmount,A.OverDueDate,A.ClosingAmount,A.ClosingDate,A.ClosingSource,A.FERateClosing,A.PaymentMode,A.Agent,A.TDS,A.CummulativeTax,A.YearlyTax,A.FiscalAmount,A.ExcessInterest,A.MaturityProvision,A.Product,A.AccumulateInterest,A.TdsMaturity,A.MaturityProvDate,A.OriginalDepoDate,A.OriginalReceiptNo,A.OldAcNo,A.OldDepositNumber,A.DateOfDeposit,A.RenewalDate,A.NoOfRenewal,A.TotalRenewal,A.SBLinkBranchCode,A.SBLinkAccount,A.FirstDeposit,A.RDtoFDLinkBranchCode,A.RDtoFDLinkAccount,A.ByOldRate,A.IntFrequency,A.FDRprinted,A.FDRinCostody,A.Lien,A.LienReference,A.InterestPayment,A.Status,A.ReceiptPrintCnt,A.LastPrintDate,A.IsFwdChqIssued,A.MaturityCrAcNo,A.TDSFromAcNo,A.EnticipatedInterest,A.EnticipatedTDS,A.RenewInstruction,A.RenewalPeriodDays,A.RenewalPeriodMonth,A.RenewWithInterest,A.ReceiptInCustody,A.CustodyDate,A.CustodyRemarks,A.CustodyOperator,A.CustodySupervisor,A.IsCustodyAuthorised,A.CustodyRevokeDate,A.CustodyRevokeOperator,A.CustodyRevokeSupervisor,A.IsCustodyRevokeAuthorised,A.RevokeNode,A.CustodyNode,A.ExtConvRenInd,A.InterestCreditToAccount,A.TDSReceived,A.FDODActivated,A.PrematureRate,A.PrematureAmount,A.IntThroughECS,A.ECSRefAuto "
            End If
            DepositFieldList = strSql
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DepositFieldList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns AccountType rows from two selects joined by UNION ALL, which keeps every row from
    ''' both without removing duplicates.
    ''' </summary>
    Public Function GetTransferACType() As DataTable
        Dim pCommand As String
        Dim dt As New DataTable
        Try
            pCommand = "  select   * from AccountType where BaseType not in (1)" & _
                          " Union all  select * from AccountType   where BaseType = 6 "

            dt = OpenDataTable(pCommand, dt, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransferACType", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the debit account of the StandingInstruction with Authorised 0 that credits this
    ''' account and deposit number. A DBNull result returns 0. A Nothing result passes the IsDBNull
    ''' test, but CLng(Nothing) also gives 0.
    ''' </summary>
    Public Function GetSIDebitAcNo(ByVal AcNo As Long, ByVal DepositNo As Integer) As Long

        Dim DebitAcno As Long = 0
        Dim strSql As String
        Dim dblAmount As Object
        Try
            strSql = "SELECT DebitAcNo FROM StandingInstruction WHERE CreditAcNo=" & _
                     AcNo & " AND DepositNumber=" & DepositNo & " AND Authorised=0"
            dblAmount = ExecuteScalar(strSql, True)
            If Not IsDBNull(dblAmount) Then
                DebitAcno = CLng(dblAmount)
            End If
            Return DebitAcno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSIDebitAcNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns interest transactions (type 21 or 26, crdr 3, status 0 or null, authorised, positive
    ''' Auto) for one deposit from monthlytrnview. Each must be dated from the deposit's
    ''' DateOfDeposit up to the working date of the branch on the transaction, and rows are ordered
    ''' by date.
    ''' </summary>
    Public Function GetDataForInterestDisplay(ByVal pAcNo As Long, ByVal pDepositNo As Integer) As DataTable
        Dim pstr As String
        Dim pDt As DataTable
        Try
            pstr = "select m.Acno,m.TrnDate,m.Amount from monthlytrnview m, depositmaster d, branchmaster b" & _
                " where  m.acno  = " & pAcNo & " and  m.Depositnumber = " & pDepositNo & _
                " and m.acno=d.acno and m.Depositnumber = d.Depositnumber and m.BranchCode=b.code and m.Auto>0 " & _
                " and m.TrnDate between d.DateOfDeposit and b.WorkingDate " & _
                " and m.type in(21,26) and m.crdr = 3 and (m.status = 0 or m.status is null) and m.authorised = 1 order by m.trndate "
            ' pDt has not been assigned at this point, so it is Nothing when passed, and the table
            ' name given is "".
            pDt = OpenDataTable(pstr, pDt, "", True)
            Return pDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForInterestDisplay", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns a deposit account's total FiscalAmount. With blnCalTDS True, every deposit counts.
    ''' Otherwise, only deposits whose scheme matches the account's type and has CalculateTDS = 1
    ''' count.
    ''' </summary>
    Public Function GetTotalIntAppliedInAcNo(ByVal pAcNo As Double, Optional ByVal blnCalTDS As Boolean = False) As Decimal
        Dim pDt As DataTable
        Dim objTotal As Object
        Dim pStr As String
        Try
            If blnCalTDS Then
                ' This path uses "status <> 9" with no null default, so deposits with a null
                ' status fail the comparison and are not summed. A Nothing or DBNull result
                ' returns 0.
                pStr = "select " & GetIsNullForSQL() & "(sum(FiscalAmount),0) as FiscalAmount from depositmaster where  acno = " & pAcNo & " and status <> 9 "
                objTotal = ExecuteScalar(pStr, True)
                If IsNothing(objTotal) OrElse IsDBNull(objTotal) Then
                    Return 0
                Else
                    Return CType(objTotal, Decimal)
                End If
            Else
                ' The null default around the sum turns an empty match into 0, and an empty table
                ' also returns 0. The account must match its type on code and currency, and the
                ' deposit scheme must be that same type.
                pStr = "select " & GetIsNullForSQL() & "(sum(FiscalAmount),0) as FiscalAmount from depositmaster d " & _
                       ",accounttype t ,accounts a where d.status <> 9 and a.acno = d.acno and a.actype = t.Code and a.currencycode = t.currencycode and d.scheme = t.code  " & _
                       "and " & GetIsNullForSQL() & "(t.CalculateTDS,0)=1 and d.acno = " & pAcNo
                pDt = OpenDataTable(pStr, pDt, "", True)
                If pDt.Rows.Count = 0 Then Return 0
                Return CType(pDt.Rows(0).Item("FiscalAmount"), Decimal)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalIntAppliedInAcNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the account number, customer number, ITCode and TDSGroup (nulls as 0) used for tax
    ''' handling of an account. lngCustNumber is accepted but not used in either query.
    ''' </summary>
    Public Function GetValidDataForTDS(ByVal pAcno As Long, Optional ByVal pBranchCode As Integer = 0, Optional ByVal blnCalTDS As Boolean = False, Optional lngCustNumber As Long = 0) As DataTable
        Dim pDt As DataTable
        Dim pStr As String
        Try

            ' The blnCalTDS True path always adds the branch condition, so the default pBranchCode
            ' of 0 matches only accounts whose branchcode is 0. The other path requires
            ' CalculateTDS = 1 on the account type and filters by branch only when pBranchCode is
            ' non-zero.
            If blnCalTDS Then
                pStr = "select a.acno," & GetIsNullForSQL() & "(c.itcode,0) as ITCode,a.CustomerNumber," & GetIsNullForSQL() & "(c.TDsGroup,0) as TDSGroup from accounts a,customer c " & _
                    " where c.code =a.customernumber and a.acno  = " & pAcno & "  and a.branchcode = " & pBranchCode
            Else
                pStr = "select a.acno," & GetIsNullForSQL() & "(c.itcode,0) as ITCode,a.CustomerNumber," & GetIsNullForSQL() & "(c.TDsGroup,0) as TDSGroup from accounts a,accounttype t,customer c " & _
               " where a.actype = t.code And a.basetype = t.basetype And a.currencycode = t.currencycode  and c.code =a.customernumber and a.acno  = " & pAcno & _
               " and t.CalculateTDS = 1 "
                If pBranchCode <> 0 Then
                    pStr = pStr & " and a.branchcode = " & pBranchCode
                End If
            End If

            pDt = OpenDataTable(pStr, pDt, "", True)
            Return pDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSIDebitAcNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the deposit whose OldAcNo and OldDepositNumber point at the given deposit, that is, a
    ''' deposit created from it. The result is typed Object even though it holds the DataTable.
    ''' </summary>
    Public Function GetRecordByOldDeposit(ByVal pOldAcNo As Double, ByVal pOldDepNo As Int16) As Object
        Dim pstr As String
        Dim pColl As Object
        Try
            pstr = "Select  " & dbHelper.GetFieldNames("DepositMaster") & " from DepositMaster where OldAcNo = " & pOldAcNo & " and OldDepositNumber = " & pOldDepNo
            pColl = OpenDataTable(pstr, TableName, True)
            Return pColl
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByOldDeposit", gModuleName, True)
        End Try
    End Function
    'code to check whether Denomination not entered during deposit update
    Public Function DenominationNotEntered(ByVal pAcNo As Double, ByVal pDepNo As Int16) As Boolean
        Dim pStrSql As String
        Dim pDt As DataTable
        Try
            ' Returns True when the deposit has at least one authorised, status 0, crdr 1 daily
            ' transaction of type below 21 whose denominationflag is null or 0.
            pStrSql = "select Auto from dailytransactions where acno = " & pAcNo & _
                    " and depositnumber = " & pDepNo & " and crdr = 1 and status = 0" & _
                    " and type<21 and " & GetIsNullForSQL() & "(denominationflag,0)=0 and authorised = 1 "
            pDt = OpenDataTable(pStrSql, "Dailytransactions", True)
            If pDt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DenominationNotEntered", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' With mDoNotCheckMaturityDate True, returns only the given deposit, and only if it has
    ''' FDODActivated = 1. Otherwise, returns every FDODActivated deposit maturing on or before
    ''' mWorkingDate. Both use "Status &lt;&gt; 9" without a null default, so rows with a null
    ''' status are excluded.
    ''' </summary>
    Public Function GetDepositListForFDODRateChange(ByVal mWorkingDate As Date, Optional ByVal mDoNotCheckMaturityDate As Boolean = False, Optional ByVal mAcno As Double = 0, Optional ByVal mDepno As Integer = 0) As DataTable
        Dim pStrSql As String
        Dim pDt As DataTable
        Try
            If mDoNotCheckMaturityDate Then
                pStrSql = "Select Acno, DepositNumber From Depositmaster where FDODActivated = 1 and Status <> 9  and acno =" & mAcno & " and depositnumber = " & mDepno & " Order By Acno, DepositNumber "
            Else
                pStrSql = "Select Acno, DepositNumber From Depositmaster where FDODActivated = 1 and Status <> 9 and MaturityDate <='" & GetDateStringForSQL(mWorkingDate, False) & "' Order By Acno, DepositNumber"
            End If
            pDt = OpenDataTable(pStrSql, TableName, True)
            Return pDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositListForFDODRateChange", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets DueInstallament and PaidInstallment to 1 and records InstPaidDate for one deposit. The
    ''' counts are overwritten, not incremented.
    ''' </summary>
    Public Function UpdateDuePaidInstForNewDeposit(ByVal DepAcNo As Long, ByVal DepNo As Integer, ByVal InstPaidDate As Date) As Boolean
        Dim pstr As String
        Dim pflg As Boolean = False
        Try
            pstr = "UPDATE DepositMaster SET DueInstallament=1,PaidInstallment=1,InstallmentPaidDate='" & GetDateStringForSQL(InstPaidDate, False) & "'" & _
                   " WHERE AcNo=" & DepAcNo & " AND DepositNumber=" & DepNo
            ExecuteQuery(pstr, True, 180)
            ' True is returned once ExecuteQuery completes without an exception, whether or not a
            ' row matched.
            pflg = True
            Return pflg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDuePaidInstForNewDeposit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the deposit's receipt number, with a null value replaced by the empty literal so the
    ''' column is never null.
    ''' </summary>
    Public Function GetFDReceiptNumber(ByVal pAcNo As Long, ByVal pDepositNo As Integer) As DataTable
        Dim pstr As String
        Dim pDt As DataTable
        Try
            pstr = "select " & GetIsNullForSQL() & "(Receiptnumber,'') as Receiptnumber from depositmaster where  acno  = " & pAcNo & " and  Depositnumber = " & pDepositNo

            pDt = OpenDataTable(pstr, pDt, "", True)
            Return pDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDReceiptNumber", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns deposit, interest, interest-paid and fiscal totals for one account, together with
    ''' MemberNo and ismember read from the joined accounts or customer row.
    ''' </summary>
    Public Function DepositqueryDetailsForEVBEFEN(ByVal pAcno As Double) As DataTable
        Dim pDt As DataTable
        Try

            Dim pstr As String
            ' Subquery a totals each account's deposits that are not status 9. Subquery b totals
            ' FiscalAmount over those deposits plus status 9 deposits closed after the fixed
            ' closing-date literal. Both group every account before the outer filter picks pAcno.
            ' An account with no live deposit has no row in a, so nothing is returned for it.
            pstr = "select a.Acno,a.DepositAmount,a.TotalInterest,a.InterestPaid,b.FiscalAmount,MemberNo,ismember from  " & _
                    " (select AcNo,sum(DepositAmount) as DepositAmount , sum(interestAmount) as TotalInterest , sum(interestPaid) as InterestPaid " & _
                    "  from depositmaster  a where status <> 9 group by acno ) a, " & _
                    " (select acno,sum(fiscalAmount) as FiscalAmount from depositmaster where  (status <> 9 or(status = 9 and closingdate > '01-Apr-2009')) group by acno) b,accounts s,customer c " & _
                    " where a.acno = b.acno And a.acno = s.acno And s.customernumber = c.code and a.acno =  " & pAcno

            pDt = OpenDataTable(pstr, pDt, "", True)
            Return pDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DepositqueryDetailsForEVBEFEN", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets fiscalamount to pFiscalAmount rather than adding to it, so the caller must pass the
    ''' resulting total. It returns True once the update runs without an exception.
    ''' </summary>
    Public Function RevertFiscalForPartWithdrawalInt(ByVal pAcno As Double, ByVal pDepNo As Integer, pFiscalAmount As Decimal) As Boolean

        Try

            Dim pstr As String
            pstr = "update depositmaster set fiscalamount = " & pFiscalAmount & "  where acno =" & pAcno & " and depositnumber = " & pDepNo
            ExecuteQuery(pstr, True, 180)
            RevertFiscalForPartWithdrawalInt = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DepositqueryDetailsForEVBEFEN", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists a deposit account's deposits eligible for interest up to dtToDate. A deposit qualifies
    ''' when it is not status 9, has a positive branch and deposit number, and has a non-null
    ''' ProvisionDate on or before dtToDate.
    ''' </summary>
    Public Function GetListForInterest(ByVal AcNo As Long, ByVal dtToDate As Date, Optional ByVal pIsForTDSProjection As Boolean = False) As DataTable
        Dim altSQL As String
        Try

            altSQL = "SELECT DepositDate, DepositAmount, InterestRate," & GetIsNullForSQL() & _
                     "(PeriodMonth,0) as PeriodMonth, " & GetIsNullForSQL() & _
                     "(PeriodDays,0) as PeriodDays,MaturityDate,MaturityAmount," & _
                     "Depositnumber,InterestAmount,PartWithdrawal,InterestPaid," & _
                     "CummulativeTax,BranchCode,ReceiptNumber,Status FROM " & _
                     "DepositMaster where acno = " & AcNo & _
                     " and BranchCode > 0 and DepositNumber >0 and " & _
                     GetIsNullForSQL() & "(status,0) <> 9  and ProvisionDate <= '" & dtToDate.ToString(SQLDATEFORMAT(False)) & "'"
            ' A deposit whose ProvisionDate, ProvisionDueDate and MaturityDate are all the same
            ' date is excluded. If any of the three differs, it is kept.
            altSQL = altSQL & " and ProvisionDate is not null and  not ((provisiondate = ProvisionDueDate) and (ProvisiondueDate = MaturityDate ))"
            If pIsForTDSProjection Then
                ' For TDS projection, the correlated count keeps only deposits that have no
                ' TDSProjection row with the same account and deposit number.
                altSQL = altSQL & " AND (SELECT " & GetIsNullForSQL() & "(count(ACNO),0) FROM TDSProjection WHERE acno =DepositMaster.acno and DepositNumber =DepositMaster.DepositNumber) = 0 "
            End If
            GetListForInterest = OpenDataTable(altSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads one deposit's yearlytax, with null returned as 0 by the query. No row gives Nothing
    ''' and returns False, leaving decYearlyTax as passed; otherwise it is set and True is returned.
    ''' </summary>
    Public Function GetYearlyTax(ByVal dblAcno As Double, ByVal intDepositNo As Integer, ByRef decYearlyTax As Decimal) As Boolean
        Dim objData As Object
        Dim pStr As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                pStr = "select isnull(yearlytax,0) as  yearlytax from DepositMaster where Acno = " & dblAcno & " and DepositNumber=" & intDepositNo
            Else
                pStr = "select nvl(yearlytax,0) as  yearlytax from DepositMaster where Acno = " & dblAcno & " and DepositNumber=" & intDepositNo
            End If

            objData = ExecuteScalar(pStr, True)
            If IsNothing(objData) Then Return False
            decYearlyTax = objData
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetYearlyTax", gModuleName, True)
        End Try
    End Function

    Public Function GetYearlyTaxCount(ByVal lngCustomerNumber As Long, Optional ByVal intBranchCode As Integer = 0) As Integer
        Dim objData As Object
        Dim pStr As String
        Try
            Try
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                    If intBranchCode <> 0 Then
                        ' With a branch given, the deposit's branch must equal the account's
                        ' branch and both must be intBranchCode. Without one, any branch counts.
                        ' Only deposits with a non-zero yearly tax are counted.
                        pStr = "select Count(*) as total from depositmaster d inner join  accounts a on d.Acno=a.Acno and d.BranchCode =a.BranchCode and a.CustomerNumber =" & lngCustomerNumber & " and a.BranchCode =" & intBranchCode & "  and isnull(d.YearlyTax,0) <> 0 "
                    Else
                        pStr = "select Count(*) as total from depositmaster d inner join  accounts a on d.Acno=a.Acno and a.CustomerNumber =" & lngCustomerNumber & "  and isnull(d.YearlyTax,0) <> 0 "
                    End If
                Else
                    If intBranchCode <> 0 Then
                        pStr = "select Count(*) as total from depositmaster d inner join  accounts a on d.Acno=a.Acno and d.BranchCode =a.BranchCode and a.CustomerNumber =" & lngCustomerNumber & " and a.BranchCode =" & intBranchCode & "  and nvl(d.YearlyTax,0) <> 0 "
                    Else
                        pStr = "select Count(*) as total from depositmaster d inner join  accounts a on d.Acno=a.Acno and a.CustomerNumber =" & lngCustomerNumber & "  and nvl(d.YearlyTax,0) <> 0 "
                    End If
                End If


                objData = ExecuteScalar(pStr, True)
                If IsNothing(objData) Then Return 0
                Return objData
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetYearlyTaxCount", gModuleName, True)
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Counts the account's deposits with status null or other than 9. GetNoDeposits below counts
    ''' all of them, whatever their status. Both return 0 for a Nothing or DBNull result.
    ''' </summary>
    Public Function GetNoOfLiveDeposits(ByVal pAcno As Long) As Integer
        Dim pDtob As Object
        Try
            pDtob = ExecuteScalar(" Select count(*)" & _
                    " from depositmaster where " & GetIsNullForSQL() & "(status,0) <> 9 " & _
                    " and AcNo = " & pAcno, True)
            If pDtob Is Nothing OrElse IsDBNull(pDtob) Then
                Return 0
            End If
            Return pDtob
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfLiveDeposits", gModuleName, True)
        End Try
    End Function
    Public Function GetNoDeposits(ByVal pAcno As Long) As Integer
        Dim pDtob As Object
        Try
            pDtob = ExecuteScalar(" Select count(*)" & _
                    " from depositmaster where " & _
                    " AcNo = " & pAcno, True)
            If pDtob Is Nothing OrElse IsDBNull(pDtob) Then
                Return 0
            End If
            Return pDtob
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoDeposits", gModuleName, True)
        End Try
    End Function

    Public Function GetListForDepositDetailForFlexi(ByRef AcNo As Long) As DataTable
        Dim pstr As String
        Dim ci As System.Globalization.CultureInfo
        Dim CurrentLanguage As String
        Try
            CurrentLanguage = ""
            ci = System.Threading.Thread.CurrentThread.CurrentUICulture
            CurrentLanguage = ci.TextInfo.CultureName
            ' The status description comes from AccountStatus through a left join on the
            ' upper-cased UI culture name, so "en-US" is matched as 'EN-US'. A deposit with no
            ' status row in that language still appears, with a null Status. No status filter is
            ' applied.
            pstr = " Select DM.DepositNumber, DM.DepositAmount, DM.DepositDate, " & GetIsNullForSQL() & "(DM.PeriodMonth,0) PeriodMonth, " & _
                    " " & GetIsNullForSQL() & "(DM.PeriodDays,0) PeriodDays, DM.InterestRate, DM.MaturityDate, DM.MaturityAmount" & _
                    ", A.Descr As Status, DM.PartWithdrawal  From DepositMaster DM " & _
                    " Left Outer Join AccountStatus A On DM.Status = A.Code And Upper(A.LangId) = '" & _
                    CurrentLanguage.ToUpper.ToString & "' Where AcNo = " & AcNo
            GetListForDepositDetailForFlexi = OpenDataTable(pstr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    'This function returns FD with CustNo. and given scheme nature
    Public Function GetListByCustNoAndSchemeWise(ByVal lgCustNo As Integer, ByVal bytSchme As Enums.EnumClass.TDNatureEnum, Optional ByRef pCurrency As String = "") As DataTable
        Try

            Dim altSQL As String
            'getlistbycustno
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                altSQL = "select d.*,at.alphacode,at.currencycode,B.NAME,a.name from accounts a,customer c,depositmaster d,accounttype at where c.code=" & lgCustNo & " and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and d.scheme=at.code and d.acno=a.acno and nvl(d.status,0)<>9 and a.customernumber=c.code and nvl(c.status,0)=0 "

            Else
                ' The SQL Server text joins branchmaster and requires the deposit's branch to
                ' equal the account's branch. It adds BRANCHNAME and BRANCHCODE, which the Oracle
                ' text does not return.
                altSQL = "select d.*,at.alphacode,at.currencycode,BM.NAME AS BRANCHNAME,BM.CODE AS BRANCHCODE,a.name from accounts a,customer c,depositmaster d,accounttype at,branchmaster bm where c.code=" & lgCustNo & " and a.actype=at.code and a.currencycode=at.currencycode and d.scheme=at.code and d.acno=a.acno and d.branchcode= bm.code and bm.code=a.branchcode and IsNull(d.status,0)<>9 and a.customernumber=c.code and IsNull(c.status,0)=0  "
            End If

            If pCurrency.ToString <> "" AndAlso pCurrency <> "" Then
                altSQL = altSQL & " and UPPER(a.currencycode)='" & pCurrency.ToUpper.Replace("'", "''") & "'"
            End If
            ' Flexi maps to scheme nature 'F' and Regular to 'R'. Any other TDNatureEnum value
            ' adds no nature condition.
            If bytSchme = Enums.EnumClass.TDNatureEnum.Flexi Then
                altSQL = altSQL & " and at.schemenature='F' "
            ElseIf bytSchme = Enums.EnumClass.TDNatureEnum.Regular Then
                altSQL = altSQL & " and  at.schemenature='R' "
            End If

            altSQL = altSQL & " order by d.acno,d.depositnumber"
            GetListByCustNoAndSchemeWise = OpenDataTable(altSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNoAndSchemeWise", gModuleName, True)
        End Try
    End Function

    Public Function getListForTaxQueryByAcno(ByVal dblacno As Double, ByVal dtFromDate As Date, ByVal dtToDate As Date) As DataTable
        Dim pstr As String
        Try
            ' Returns tdsmaster rows for one account dated within the inclusive range, joined to
            ' the matching deposit with status null or other than 9. Null rate, interest, tax-rate
            ' and TDS columns come back as 0, and rows are ordered by deposit, then date.
            pstr = "select t.acno ,t.depositnumber ,t.trndate ,t.depositamount,isnull(t.interestrate,0) as interestrate,isnull(t.interestamount,0) as interestamount,isnull(t.taxrate,0) as taxrate,isnull(t.tdsamount,0) as tdsamount from tdsmaster t inner join depositmaster d" & _
                    " on t.acno =d.acno and t.depositnumber =d.depositnumber and isnull(d.status,0) <> 9 and t.acno = " & dblacno & _
                    " and trndate between  '" & GetDateStringForSQL(dtFromDate, False) & "' and '" & GetDateStringForSQL(dtToDate, False) & _
                    "' order by t.acno,t.depositnumber,t.trndate"
            getListForTaxQueryByAcno = OpenDataTable(pstr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListForTaxQueryByAcno", gModuleName, True)
        End Try
    End Function
    Public Function MarkLienDeposit(ByVal dblAcno As Double, ByVal intDepositNumber As Integer) As Boolean
        Dim pstr As String
        Try
            ' Sets lien to 1 on one deposit. It returns True only when ExecuteQuery reports a
            ' non-zero result.
            pstr = "update depositmaster set lien=1 where acno = " & dblAcno & _
                  " and depositnumber = " & intDepositNumber
            Return (ExecuteQuery(pstr, True, 180) <> 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListForTaxQueryByAcno", gModuleName, True)
        End Try
    End Function
    Public Function getListNewDepositByDate(ByVal dtDepsositDate As Date) As DataTable
        Dim pstr As String
        Try
            ' Returns deposits dated exactly dtDepsositDate with InterestIndicator 2, in account
            ' types of base type 6 and nature 'F', excluding status 9. Each row carries
            ' CreditInterestRoundOff from the accounttypebranchparameters row matching the type's
            ' code, its currency and the account's branch.
            pstr = "select d.*,atb.CreditInterestRoundOff from depositmaster d, " & " accounttype at, accounts a, accounttypebranchparameters atb " & _
                " where a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno" & _
            " and at.code=atb.code and at.currencycode=atb.currencycode and atb.branchcode=a.branchcode "
            pstr = pstr + " and d.status <> 9 and at.BaseType=6 and at.SchemeNature='F' "
            pstr = pstr & " and depositdate ='" & GetDateStringForSQL(dtDepsositDate, False) & "' and d.InterestIndicator=2"
            getListNewDepositByDate = OpenDataTable(pstr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListNewDepositByDate", gModuleName, True)
        End Try
    End Function
    Public Sub removefromFDIntPaySchedule(ByVal dblAcno As Double, ByVal intDepositNumber As Integer)
        Dim pstr As String
        Try
            ' Deletes every FDIntPaySchedule row of the given deposit.
            pstr = "delete from FDIntPaySchedule where acno =" & dblAcno & " and depositnumber =" & intDepositNumber
            ExecuteQuery(pstr, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "removefromFDIntPaySchedule", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a table named strTmpTableName and fills it with transaction rows from mFromDate to
    ''' mToDate, drawn from the monthly Trn tables and from dailytransactions when the range ends on
    ''' the working date. Only rows with status 0 and authorised 1, and not of voucher type 1054,
    ''' are copied. It returns True.
    ''' </summary>
    Public Function CreateUnionForTrn(ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mBranchcode As Integer, ByVal strTmpTableName As String, ByVal mcheckBrPara As Boolean) As Boolean
        Dim strSQL As String
        Dim mMonth As String
        Dim mTable As New DataTable
        Dim mTrnTableName As String = ""
        Dim mFirstMthtrnLastTrndate As Date
        Dim oLoanDetails As dLoanDetails
        Dim mWorkingDate As Date
        'Createunionfortrn
        oLoanDetails = New dLoanDetails
        ' The branch's working date is read first because it decides at the end whether
        ' dailytransactions is added.
        mWorkingDate = GetWorkingDate(mBranchcode)
        ' A table of this name is dropped if one is listed in Sysobjects, so a repeated name
        ' starts empty.
        mTable = oLoanDetails.OpenDataTable("Select * From Sysobjects where Name = '" & strTmpTableName & "'", mTable, "", False)
        If mTable.Rows.Count > 0 Then
            ExecuteQuery("Drop TABLE " & strTmpTableName & "", False, 180)
        End If
        ' SELECT INTO with "WHERE 1=2" creates a table with these columns and no rows. The
        ' identity column Auto added next numbers each inserted row and later forms part of the
        ' primary key.
        ExecuteQuery("SELECT trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf into " & strTmpTableName & " From DAILYTRANSACTIONS WHERE 1=2", False, 180)
        ExecuteQuery("alter table " & strTmpTableName & " add auto int identity(1,1)", False, 180)
        If Not mTable Is Nothing Then
            mTable.Rows.Clear()
            mTable.Clear()
            mTable = Nothing
        End If
        mTable = oLoanDetails.OpenDataTable("Select * From BankParameters ", mTable, "", False)
        ' With mcheckBrPara True and a BankParameters row, the first-month table name and its
        ' cut-off date are read. If that table exists, its rows for the branch dated from the
        ' cut-off onward are copied without a type filter. The loop then starts the day after the
        ' cut-off, so a cut-off on the 10th starts it on the 11th.
        If mTable.Rows.Count > 0 And mcheckBrPara = True Then
            mFirstMthtrnLastTrndate = mTable.Rows(0).Item("FirstMthtrnLastTrndate")
            mTrnTableName = mTable.Rows(0).Item("FirstMthTrntableName")
            If Not mTable Is Nothing Then
                mTable.Rows.Clear()
                mTable.Clear()
                mTable = Nothing
            End If
            mTable = oLoanDetails.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = '" & mTrnTableName & "'", mTable, "", False)
            If mTable.Rows.Count > 0 Then
                strSQL = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From " & mTrnTableName & " where status = 0 and authorised = 1 and vouchertype <> 1054  and branchcode = " & mBranchcode & " and trndate >='" & GetDateStringForSQL(mFirstMthtrnLastTrndate, False) & "'"
                ExecuteQuery(strSQL, False, 180)
                mFromDate = DateAdd(DateInterval.Day, 1, mFirstMthtrnLastTrndate)

            End If
        End If

        ' Each pass reads the table named "Trn" plus the abbreviated month name plus the year (for
        ' example TrnJan followed by the year), then moves to the first of the next month. From
        ' the 15th of January to the 10th of March, the loop visits the January, February and
        ' March tables. A month with no such table adds nothing.
        While mFromDate <= mToDate
            mMonth = "Trn" & MonthName(Month(mFromDate), True) & Year(mFromDate)
            If Not mTable Is Nothing Then
                mTable.Rows.Clear()
                mTable.Clear()
                mTable = Nothing
            End If
            mTable = oLoanDetails.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = '" & mMonth & "'", mTable, "", False)
            ''dep fix add 
            If mBranchcode <> 9999 Then
                If mTable.Rows.Count > 0 Then
                    strSQL = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From " & mMonth & " where status = 0 and authorised = 1 and vouchertype <> 1054 and branchcode = " & mBranchcode & " and type in(21,26) "
                    ExecuteQuery(strSQL, False, 180)
                End If
            Else
                If mTable.Rows.Count > 0 Then
                    strSQL = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From " & mMonth & " where status = 0 and authorised = 1 and vouchertype <> 1054  and type in(21,26) "
                    ExecuteQuery(strSQL, False, 180)
                End If
            End If
            ''dep fix add end
            mFromDate = DateAdd(DateInterval.Month, 1, New Date(mFromDate.Year, mFromDate.Month, 1))
        End While
        ' Today's dailytransactions rows are added only when mToDate is exactly the branch's
        ' working date.
        If mToDate = mWorkingDate Then
            If mBranchcode <> 9999 Then
                strSQL = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From dailytransactions where status = 0 and authorised = 1 and vouchertype <> 1054 and type in(21,26) and branchcode = " & mBranchcode
            Else
                strSQL = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From dailytransactions where status = 0 and authorised = 1 and vouchertype <> 1054 and type in(21,26) "
            End If
            ExecuteQuery(strSQL, False, 180)
        End If

        ' The primary key on Auto, acno and trndate is added only after all inserts have finished.
        Me.ExecuteQuery("alter table " & strTmpTableName & " add constraint pk_" & strTmpTableName & " primary key (Auto, acno, trndate)", False, 180)
        CreateUnionForTrn = True
    End Function
    Public Function isDepositclose(ByVal dblAcno As Double, ByVal intDepNumber As Integer) As Boolean
        Dim objstatus As Object
        Try
            Try
                ' No row gives Nothing and returns True. A status of 9 also returns True. A null
                ' status is read as 0, so it returns False like any other status.
                objstatus = Me.ExecuteScalar("select " & GetIsNullForSQL() & "(status,0) from depositmaster where acno =" & dblAcno & " and depositnumber =" & intDepNumber, True)
                If IsNothing(objstatus) Then
                    Return True
                ElseIf CType(objstatus, Integer) = 9 Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Throw LANVOVEXError(ex, "isDepositclose", gModuleName, True)
            End Try
        Finally
            objstatus = Nothing
        End Try
    End Function
    Public Function UpdateDepMasterForIntCalc(ByVal pAcno As Double _
    , ByVal pDepNo As Integer _
    , ByVal InterestAmount As Decimal _
    , ByVal ProvisionDate As Object _
    , ByVal AccumulateInterest As Decimal _
    , ByVal InterestPaid As Decimal _
    , ByVal InterestPaidDate As Object _
    , ByVal FiscalAmount As Decimal _
    , ByVal TaxAmount As Decimal _
    , ByVal CummulativeTax As Decimal _
    , ByVal YearlyTax As Decimal _
    , ByVal TDSReceived As Decimal _
    , ByVal TDSRecoverable As Decimal _
    , ByVal TdsMaturity As Decimal _
    , ByVal ProvisionDueDate As Object _
    , ByVal EnticipatedInterest As Decimal) As Boolean
        Dim pUpdateQuery As String
        Try
            ' When InterestPaidDate is DBNull, the first form leaves the stored InterestPaidDate
            ' unchanged; otherwise the second form writes it. Both forms always write
            ' ProvisionDate and ProvisionDueDate as quoted date strings and overwrite every amount
            ' listed.
            If IsDBNull(InterestPaidDate) Then
                pUpdateQuery = " update depositmaster set InterestAmount=" & InterestAmount & ",ProvisionDate ='" & GetDateStringForSQL(ProvisionDate, False) & "', AccumulateInterest =" & AccumulateInterest & ",InterestPaid = " & InterestPaid & _
                 ", FiscalAmount = " & FiscalAmount & _
                    ", CummulativeTax = " & CummulativeTax & ", YearlyTax  = " & YearlyTax & ", TDSReceived = " & TDSReceived & _
                    ", TDSRecoverable = " & TDSRecoverable & " , TdsMaturity = " & TdsMaturity & ", ProvisionDueDate = '" & GetDateStringForSQL(ProvisionDueDate, False) & "', EnticipatedInterest = " & EnticipatedInterest & _
                    " where acno = " & pAcno & " and depositnumber = " & pDepNo
            Else
                pUpdateQuery = " update depositmaster set InterestAmount=" & InterestAmount & ",ProvisionDate ='" & GetDateStringForSQL(ProvisionDate, False) & "', AccumulateInterest =" & AccumulateInterest & ",InterestPaid = " & InterestPaid & _
                      ", InterestPaidDate = " & IIf(IsDBNull(InterestPaidDate), " Null ", "'" & GetDateStringForSQL(InterestPaidDate, False)) & _
                    "', FiscalAmount = " & FiscalAmount & _
                       ", CummulativeTax = " & CummulativeTax & ", YearlyTax  = " & YearlyTax & ", TDSReceived = " & TDSReceived & _
                       ", TDSRecoverable = " & TDSRecoverable & " , TdsMaturity =" & TdsMaturity & ", ProvisionDueDate = '" & GetDateStringForSQL(ProvisionDueDate, False) & "', EnticipatedInterest = " & EnticipatedInterest & _
                       " where acno = " & pAcno & " and depositnumber = " & pDepNo

            End If
            ExecuteQuery(pUpdateQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepMasterForIntCalc", gModuleName, True)
        End Try
    End Function
    Public Function GetInterestIndicator(ByVal pAcNo As Long, ByVal pDepositNumber As Int16) As Int16
        Dim pReturn As Object
        Try
            ' Returns the deposit's InterestIndicator. A missing row or a null value returns 0.
            pReturn = ExecuteScalar("select InterestIndicator from depositmaster where acno =" & pAcNo & " and depositnumber =" & pDepositNumber, True)
            If IsNothing(pReturn) OrElse IsDBNull(pReturn) Then
                Return 0
            Else
                Return pReturn
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestIndicator", gModuleName, True)
        Finally
            pReturn = Nothing
        End Try
    End Function

End Class
