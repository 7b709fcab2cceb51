' Builds SQL against the daily transaction tables and related master tables, runs it through
' OpenDataTable, and returns DataTables or a computed cash figure. Each query is built by string
' concatenation, with an Oracle form using nvl and another form using IsNull, chosen by DBType.
' Dates are written with SQLDateFormat(False) and usCulture. Comma-separated list filters go
' through the shared ToSqlInList, which accepts only numeric or single-quoted items. Every public
' method catches any exception and throws the result of LANVOVEXError, tagged with a label and
' g_modName.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Get list of transactions to Marking for suspicious transactions.
    ''' </summary>
    Public Function GetListToMarkSuspiciousTrans(ByVal pBrCode As Integer, ByVal pTrnType As Int16, ByVal pCrDr As Byte, ByVal pFromAmount As Decimal, ByVal pToAmount As Decimal, ByVal pWorkingDate As Date, ByVal pTrnDate As Date, ByVal pAcBaseTypes As String, ByVal pCustID As Long, ByVal pAcno As Double) As DataTable
        Try
            Dim sSql As String, mStr As String
            ' The transaction rows are read from the month table whose name GetTrnMonthTableName
            ' returns for the transaction date, not from dailytransactions.
            Dim monTabName As String = GetTrnMonthTableName(pTrnDate, True)
            ' crdr encodes both direction and mode: 1, 2 and 3 are the credit codes for cash,
            ' clearing and transfer, and 4, 5 and 6 are the matching debit codes, which is why the
            ' select labels crdr<4 as 'Cr'.
            If pCrDr = eTranType.Credit Then
                If pTrnType = eTrnType.Cash Then
                    mStr = " and d.crdr=1"
                ElseIf pTrnType = eTrnType.Clearing Then
                    mStr = " and d.crdr=2"
                ElseIf pTrnType = eTrnType.Transfer Then
                    mStr = " and d.crdr=3"
                Else
                    ' With any other transaction type, every credit code (below 4) is matched.
                    mStr = " and d.crdr<4"
                End If
            ElseIf pCrDr = eTranType.Debit Then
                If pTrnType = eTrnType.Cash Then
                    mStr = " and d.crdr=4"
                ElseIf pTrnType = eTrnType.Clearing Then
                    mStr = " and d.crdr=5"
                ElseIf pTrnType = eTrnType.Transfer Then
                    mStr = " and d.crdr=6"
                Else
                    ' With any other transaction type, every debit code (above 3) is matched.
                    mStr = " and d.crdr>3"
                End If
            Else
                ' With neither credit nor debit, only the mode is filtered, e.g. Clearing matches
                ' crdr 2 or 5.
                If pTrnType = eTrnType.Cash Then
                    mStr = " and (d.crdr=1 or d.crdr=4)"
                ElseIf pTrnType = eTrnType.Clearing Then
                    mStr = " and (d.crdr=2 or d.crdr=5)"
                ElseIf pTrnType = eTrnType.Transfer Then
                    ' With no matching type here, mStr stays Nothing, which concatenates as an
                    ' empty string, so no crdr condition is added.
                    mStr = " and (d.crdr=3 or d.crdr=6)"
                End If
            End If

            ' An account number takes precedence over a customer ID; the customer filter is used
            ' only when pAcno is not positive.
            If pAcno > 0 Then
                mStr = mStr & " and a.acno=" & pAcno
            ElseIf pCustID > 0 Then
                mStr = mStr & " and a.customernumber=" & pCustID
            End If
            ' Base types are applied only when no account is given, e.g. "1, 2" splits and trims
            ' to "in (1,2)".
            If pAcno = 0 AndAlso pAcBaseTypes.Trim() <> "" Then
                mStr = mStr & " and a.basetype in (" & ToSqlInList(pAcBaseTypes.Split(","c)) & ")"
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The left joins keep transactions not yet marked, which come back with suspcode 0
                ' and an empty alphacode. Only authorised rows with status 0 are returned, in the
                ' inclusive amount range and ordered by auto.
                sSql = "select d.auto,d.acno,a.name,t.name as trntype,d.particulars,case when d.crdr<4 then 'Cr' else 'Dr' end crdr," & _
                        "  d.amount,d.currencycode,nvl(ts.suspiciouscode,0) as suspcode,u.alphacode" & _
                       " from " & monTabName & " d left outer join trnsuspiciousdetails ts " & _
                       " on d.trndate=ts.trndate and d.branchcode=ts.branchcode and d.auto=ts.auto" & _
                       " left outer join users u on ts.markopr=u.code,accounts a,transactiontype t " & _
                       " where d.branchcode=" & pBrCode & " and  d.trndate='" & pTrnDate.ToString(SQLDateFormat(False), usCulture) & _
                       "' and d.actype>2 and d.type<26 and d.type not in(15,21)  and d.amount between " & pFromAmount & _
                       " and " & pToAmount & mStr & _
                       " and d.acno=a.acno  and d.type=t.code and nvl(d.status,0)=0" & _
                       " and d.authorised=1 order by d.auto"
            Else
                sSql = "select d.auto,d.acno,a.name,t.name as trntype,d.particulars,crdr=case when d.crdr<4 then 'Cr' else 'Dr' end," & _
                       "  d.amount,d.currencycode,isnull(ts.suspiciouscode,0) as suspcode,u.alphacode" & _
                       " from " & monTabName & " d left outer join trnsuspiciousdetails ts " & _
                       " on d.trndate=ts.trndate and d.branchcode=ts.branchcode and d.auto=ts.auto" & _
                       " left outer join users u on ts.markopr=u.code,accounts a,transactiontype t " & _
                       " where d.branchcode=" & pBrCode & " and  d.trndate='" & pTrnDate.ToString(SQLDateFormat(False), usCulture) & _
                       "' and d.actype>2 and d.type<26 and d.type not in(15,21)  and d.amount between " & pFromAmount & _
                       " and " & pToAmount & mStr & _
                       " and d.acno=a.acno  and d.type=t.code and IsNull(d.status,0)=0" & _
                       " and d.authorised=1 order by d.auto"
            End If
            ' The result table is named SuspiciousMark.
            Dim dtSuspTrn As DataTable = OpenDataTable(sSql, "SuspiciousMark", True)
            Return dtSuspTrn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkSuspiciousTrans", g_modName, True)
        End Try

    End Function

    Public Function GetRSForClearBalanceForLoanMargin(ByVal AcNo() As String) As DataTable
        Try
            ' Returning Nothing for a null or empty array keeps ToSqlInList from producing an
            ' empty "In ()" clause.
            If IsNothing(AcNo) OrElse AcNo.Length = 0 Then
                Return Nothing
            End If
            ' Each account number must be numeric or single-quoted, or ToSqlInList throws before
            ' the query runs.
            Dim sSql As String = "select AcNo,ClearBalance From AccountMaster Where Acno In (" & ToSqlInList(AcNo) & ")"
            Dim dt As DataTable = OpenDataTable(sSql, "ClearBalanceForLoanMargin", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForClearBalanceForLoanMargin", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Turns items into a comma-separated SQL IN list. Each item is trimmed and kept only if it
    ''' parses as an invariant-culture decimal (sign and point only, no exponent or grouping) or is
    ''' wrapped in single quotes with none inside. Anything else, including a null or blank item,
    ''' raises ArgumentException. Example: {" 12 ", "'SB'"} gives "12,'SB'". An empty sequence gives
    ''' "".
    ''' </summary>
    Private Shared Function ToSqlInList(ByVal pItems As IEnumerable(Of String)) As String
        Dim parts As New List(Of String)
        For Each item As String In pItems
            Dim s As String = If(item Is Nothing, "", item.Trim())
            Dim num As Decimal
            If s.Length > 0 AndAlso Decimal.TryParse(s, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, num) Then
                parts.Add(s)
            ElseIf s.Length >= 2 AndAlso s.StartsWith("'") AndAlso s.EndsWith("'") AndAlso s.Substring(1, s.Length - 2).IndexOf("'"c) < 0 Then
                parts.Add(s)
            Else
                Throw New ArgumentException("Invalid list value: " & s)
            End If
        Next
        ' The trimmed text is kept as given, not the parsed number, so "007" stays "007".
        Return String.Join(",", parts.ToArray())
    End Function

    ''' <summary>
    ''' Finds cash-debit rows (crdr 4) for a token on a branch and date within one scroll. Rows must
    ''' have denominationflag 0 and status 0, and the token's quotes are doubled before it is
    ''' embedded.
    ''' </summary>
    Public Function GetRecordByTokenIdWithBatch(ByVal iBranchId As Int32, ByVal vTrnDate As Date, ByVal sTokenId As String, ByVal pScrollid As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSql As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sSql = dbHelper.GetSelectQuery("dailytransactions") & _
                " where branchcode=" & iBranchId & " and trndate='" & vTrnDate.ToString(SQLDateFormat(False), usCulture) & _
                "' and   tokenid='" & Replace(sTokenId, "'", "''") & _
                "' and denominationflag=0 and type<>18 and type < 26 and nvl(status,0)=0 and crdr = 4 and scrollid = " & pScrollid & " order by auto desc"
            Else
                sSql = dbHelper.GetSelectQuery("dailytransactions") & _
                " where branchcode=" & iBranchId & " and trndate='" & vTrnDate.ToString(SQLDateFormat(False), usCulture) & _
                "' and   tokenid='" & Replace(sTokenId, "'", "''") & _
                "' and denominationflag=0 and type<>18 and type < 26 and IsNull(status,0)=0  and crdr = 4 and scrollid = " & pScrollid & " order by auto desc"
            End If

            ' The optional dt is passed to OpenDataTable together with this class's TableName.
            Return OpenDataTable(sSql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTokenIdWithBatch", g_modName, True)
        End Try

    End Function

    Public Function GetPayOrderBC(ByVal pScrollId As Integer) As DataTable
        Try

            ' Returns every row of TableName for the scroll, whatever its status or type, in auto
            ' order.
            Dim sSql = dbHelper.GetSelectQuery(TableName) & " where scrollid = " & " " & pScrollId & " order by auto"

            Return OpenDataTable(sSql, "GetPayOrderBC", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBatchNo", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Find Available Cash as per working date for the day end process
    ''' </summary>
    ''' <param name="pWorkingDate">working date of the branch</param>
    ''' <param name="mBrCode">Branch code of the user</param>
    Public Function GetAvailableCash(ByVal pWorkingDate As Date, ByVal mBrCode As Integer, ByVal mCurCode As String) As Double
        Try
            Dim dtCash As DataTable
            Dim sSql As String
            ' Quotes in the currency code are doubled because it is embedded three times as a
            ' string literal.
            Dim sCurCode As String = Replace(mCurCode, "'", "''")
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The cash account is the branch's GL row for the account whose number AccountType
                ' code 1 lists for the currency. Payments sum authorised, non-cancelled crdr 4
                ' amounts below type 27 for the day, receipts sum crdr 1 the same way, and nvl
                ' turns an empty sum into 0.
                sSql = "SELECT M.Acno As CashAc,nvl(m.Openingbalance,0) as CashOpBal, " & _
                       " nvl((SELECT Sum(CurrencyAmount) From dailyTransactions " & _
                       " Where  TrnDate = '" & pWorkingDate.ToString(SQLDateFormat(False), usCulture) & "' And nvl(Status,0)=0 " & _
                       " And CrDr=4 And Type<27 And Authorised=1 and BranchCode = " & mBrCode & " and currencycode = '" & sCurCode & "' ), 0) CashPayments," & _
                       "  nvl((SELECT Sum(CurrencyAmount) From DailyTransactions " & _
                       " Where  TrnDate = '" & pWorkingDate.ToString(SQLDateFormat(False), usCulture) & "' And nvl(Status,0)=0" & _
                       " And CrDr=1  And Type<27 And Authorised=1 and BranchCode = " & mBrCode & " and currencycode = '" & sCurCode & "'), 0)  " & _
                       "CashReceipts  From branchglpl M Where Acno=(SELECT GLAccountNumber From AccountType Where Code=1 and currencycode ='" & sCurCode & "')" & _
                       " and branchcode = " & mBrCode
            Else
                sSql = "SELECT M.Acno As CashAc,m.Openingbalance as CashOpBal, " & _
                       " CashPayments=IsNull((SELECT Sum(CurrencyAmount) From dailyTransactions " & _
                       " Where  TrnDate = '" & pWorkingDate.ToString(SQLDateFormat(False), usCulture) & "' And IsNull(Status,0)=0 " & _
                       " And CrDr=4 And Type<27 And Authorised=1 and BranchCode = " & mBrCode & " and currencycode = '" & sCurCode & "' ), 0)," & _
                       "  CashReceipts=IsNull((SELECT Sum(CurrencyAmount) From DailyTransactions " & _
                       " Where  TrnDate = '" & pWorkingDate.ToString(SQLDateFormat(False), usCulture) & "' And IsNull(Status,0)=0" & _
                       " And CrDr=1  And Type<27 And Authorised=1 and BranchCode = " & mBrCode & " and currencycode = '" & sCurCode & "'), 0)  " & _
                       "  From branchglpl M Where Acno=(SELECT GLAccountNumber From AccountType Where Code=1 and currencycode ='" & sCurCode & "')" & _
                       " and branchcode = " & mBrCode
            End If
            dtCash = OpenDataTable(sSql, "GetAvailableCash", True)
            ' The balance is the absolute opening balance less payments plus receipts. Example:
            ' opening -5000, payments 1200, receipts 300 gives 5000 - 1200 + 300 = 4100.
            If dtCash.Rows.Count > 0 Then
                Return Math.Abs(dtCash.Rows(0).Item("CashOpBal")) - dtCash.Rows(0).Item("CashPayments") + dtCash.Rows(0).Item("CashReceipts")
            Else
                dtCash = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableCash", g_modName, True)
        End Try

    End Function

End Class
