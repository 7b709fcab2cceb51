' Builds SQL text for branch, ATM, city, currency, loan-purpose and account lookups, and for
' per-account transaction, cheque, bill, deposit and standing-instruction queries. It runs that
' text through OpenDataTable, ExecuteQuery or ExecuteParamQuery and returns either the resulting
' DataTable or a delimited string for the channel to split. Caller numbers go into the text as
' numbers, and caller strings either pass through CLng or have their single quotes doubled. DBType
' chooses between TOP and RowNum and between IsNull and NVL forms, dbHelper.GetSelectQuery
' supplies column lists, and a working date anchors every last-N transaction window. StopPayCheque
' writes a StopPayment row and a 2 digit in the cheque book's PaidInd marker, and GetChequeStatus
' and GetChequeStatusByCustID read both places back to report a cheque.
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Queries for the delivery channels. SQL text is built per database type (DBType 2 takes the
''' Oracle syntax in most methods), and every failure is rethrown through LANVOVEXError with the method
''' name and gModuleName.
''' </summary>
Public Class dDeliveryChennels
    Inherits DataCommon

    ''' <summary>
    ''' This name is passed to LANVOVEXError so wrapped exceptions identify this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDeliveryChennels"
    ''' <summary>
    ''' Most queries here pass this as the table name to OpenDataTable, including those that read
    ''' BranchMaster, Cities, Currency or transactions. A returned table therefore carries this name
    ''' rather than the name of the table it was read from. Several of the transaction-string
    ''' builders pass an empty name instead.
    ''' </summary>
    Protected Const TableName As String = "DeliveryChennels"

    ''' <summary>
    ''' Chooses which side of an entry the statement queries keep. Credit keeps rows with crdr below
    ''' 4 and Debit keeps rows with crdr above 3. All, like any other value, adds no crdr condition.
    ''' GetLastFiveTrn and GetPartyStatement compare the value with the literals 1 and 2, so these
    ''' numbers must not change.
    ''' </summary>
    Enum CRDRType
        Credit = 1
        Debit = 2
        All = 3
    End Enum

    ''' <summary>
    ''' Returns branch address and timing rows, with the set chosen by pDDPO. A value of 0 gives
    ''' every branch, 1 gives only branches with DDCanBeIssueOn = 1, and 2 gives only those with
    ''' POCanBeIssueOn = 1. A non-blank pCityID narrows any of these to one CityCode. For any other
    ''' pDDPO no branch of the If is taken, so the empty strSQL is what reaches OpenDataTable.
    ''' </summary>
    Public Function GetDD_POBranchList(ByVal pDDPO As Short, ByVal pChannelID As EnumClass.eDeliveryChannels, Optional ByVal pCityID As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            strSQL = ""
            If pDDPO = 0 Then
                ' A blank or whitespace-only pCityID means no city filter. A pCityID passed
                ' explicitly as Nothing makes Trim throw, and that error surfaces through the
                ' Catch below as a wrapped exception.
                If pCityID.Trim = "" Then
                    ' Code is selected last so callers also get the branch key. GetATMList selects
                    ' the same columns without it.
                    strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting, Code From BranchMaster "
                Else
                    ' CLng puts only a number into the SQL. A non-numeric pCityID throws, and the
                    ' exception is wrapped by LANVOVEXError. A fractional value is rounded to even, so
                    ' "12.5" becomes 12.
                    strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting, Code From BranchMaster where CityCode = " & CLng(pCityID)
                End If
            ElseIf pDDPO = 1 Then
                If pCityID.Trim = "" Then
                    ' Because the flag is compared with 1, rows where DDCanBeIssueOn is null or
                    ' holds any other value are left out.
                    strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting, Code From BranchMaster where DDCanBeIssueOn = 1 "
                Else
                    ' Same city narrowing as the pDDPO 0 case, combined with the DD flag by AND.
                    strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting, Code From BranchMaster where DDCanBeIssueOn = 1 and CityCode = " & CLng(pCityID)
                End If
            ElseIf pDDPO = 2 Then
                If pCityID.Trim = "" Then
                    ' Same pattern as the DD branch, filtered on POCanBeIssueOn instead.
                    strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting, Code From BranchMaster where POCanBeIssueOn = 1 "
                Else
                    strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting, Code From BranchMaster where POCanBeIssueOn = 1 and CityCode = " & CLng(pCityID)
                End If
            End If
            ' The optional dt goes to OpenDataTable together with TableName, and the table
            ' OpenDataTable hands back becomes the result.
            GetDD_POBranchList = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDD_POBranchList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Lists branches whose brtype is 9 or which have HaveOnSiteATM = 1, optionally limited to one
    ''' city. The address columns match GetDD_POBranchList, minus Code.
    ''' </summary>
    Public Function GetATMList(ByVal pChannelID As EnumClass.eDeliveryChannels, Optional ByVal pCityID As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            If pCityID.Trim = "" Then
                strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting From BranchMaster where brtype = 9 or HaveOnSiteATM  = 1 "
            Else
                ' The parentheses keep the city filter on both conditions. Without them, SQL binds
                ' AND first, so the text would read brtype = 9 OR (HaveOnSiteATM = 1 AND CityCode
                ' = 5). That would return brtype 9 branches from every city.
                strSQL = "Select Name,Address1,Address2,Address3,City,State,Pin,Phone1,Phone2,Holiday,TimeSting From BranchMaster where (brtype = 9 or HaveOnSiteATM  = 1) and CityCode = " & CLng(pCityID)
            End If
            GetATMList = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetATMList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Reads Cities rows: all of them when pCityID is blank, otherwise the row whose Code equals
    ''' pCityID as a whole number. The column list comes from dbHelper.GetSelectQuery.
    ''' </summary>
    Public Function GetPhoneMobileBankNos(ByVal pChannelID As EnumClass.eDeliveryChannels, Optional ByVal pCityID As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            If pCityID.Trim = "" Then
                strSQL = "Select * From Cities"
                strSQL = dbHelper.GetSelectQuery("Cities")
            Else
                ' The WHERE is appended directly after the generated select text. CLng turns
                ' pCityID into a number before it is spliced in, as in GetDD_POBranchList.
                strSQL = dbHelper.GetSelectQuery("Cities") & " where Code = " & CLng(pCityID)
            End If
            GetPhoneMobileBankNos = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPhoneMobileBankNos", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns each security nature with its margin and per-account cap, sorted alphabetically by
    ''' Descr. This overload of OpenDataTable receives no caller table.
    ''' </summary>
    Public Function GetSecuritywiseMargins(ByVal pChannelID As EnumClass.eDeliveryChannels) As DataTable
        Dim strSQL As String
        Try
            strSQL = "Select Code,Descr,Margin, MaxAmountPerAc From SecurityNature Order by Descr"
            GetSecuritywiseMargins = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecuritywiseMargins", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns Purpose rows with the dbHelper column list, ordered by Descr.
    ''' </summary>
    Public Function GetLoanPurposeList(ByVal pChannelID As EnumClass.eDeliveryChannels) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery("Purpose") & " Order by Descr"
            GetLoanPurposeList = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanPurposeList", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' With a blank pCurrCode, returns every Currency row in Code order. Otherwise it returns the
    ''' row whose code matches pCurrCode regardless of case.
    ''' </summary>
    Public Function GetForexRates(ByVal pChannelID As EnumClass.eDeliveryChannels, Optional ByVal pCurrCode As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            If pCurrCode.Trim = "" Then
                strSQL = dbHelper.GetSelectQuery("Currency") & " Order by Code"
            Else
                ' Both sides are upper-cased, so "usd" finds "USD". Each single quote is doubled,
                ' so O'K is sent as 'O''K' and the literal stays closed.
                strSQL = dbHelper.GetSelectQuery("Currency") & " where UPPER(Code) = '" & pCurrCode.ToUpper.Replace("'", "''") & "'"
            End If
            GetForexRates = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanPurposeList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' A pGovt_Util of 1 picks accounts whose GLPL row has accountnature 6. Every other value, zero
    ''' included, picks accountnature 10. Only acno and name come back, one row per Accounts-GLPL
    ''' pair joined on acno.
    ''' </summary>
    Public Function GetGovtUtilAcList(ByVal pGovt_Util As Short) As DataTable
        Dim strSQL As String
        Try
            If pGovt_Util = 1 Then
                strSQL = "select a.acno,a.name from accounts a, GLPL G where a.acno = g.acno and g.accountnature = 6"
            Else
                strSQL = "select a.acno,a.name from accounts a, GLPL G where a.acno = g.acno and g.accountnature = 10"
            End If
            GetGovtUtilAcList = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanPurposeList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Builds a text mini-statement for pAcno. It holds up to NumberOfTransactions authorised
    ''' entries with Type below 26 and Status 0 or null, newest first by TrnDate then entrytime.
    ''' Monthly entries are limited to the span from pLastMonths before the branch working date up
    ''' to that date. An unknown account gives an empty string.
    ''' </summary>
    Public Function GetLastFiveTrn(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pAcno As Long, Optional ByVal NumberOfTransactions As Short = 5, Optional ByVal bytCRDR As CRDRType = CRDRType.All, Optional ByVal pLastMonths As Short = 6) As String
        GetLastFiveTrn = ""
        Dim StrSql As String
        Dim dtTempBrn As New DataTable
        Dim dtTempTrn As New DataTable
        Dim ValueStr As String = ""
        Dim TrnStr As String = ""
        Dim LastWorkingDate As Date
        Dim CtrlctrlNumber As Short
        Dim Ctr As Short
        Dim objParameters As New dBankParameters
        Dim varCheck As String
        Try

            ValueStr = ""

            ' Joining Accounts to BranchMaster on branchcode means the date used is the working
            ' date of the branch that owns pAcno, not the system clock.
            StrSql = "select b.workingdate from Accounts a, BranchMaster b where a.branchcode = b.code and a.acno = " & pAcno
            dtTempBrn = OpenDataTable(StrSql, TableName)
            ' If no row matches, the method ends here and returns the empty string assigned on
            ' entry.
            If dtTempBrn.Rows.Count = 0 Then Exit Function

            ' varCheck is appended to every member of the union below, so the credit or debit
            ' filter applies to daily, monthly and offline rows alike.
            If bytCRDR = 1 Then
                varCheck = " and crdr < 4 "
            ElseIf bytCRDR = 2 Then
                varCheck = " and crdr > 3 "
            Else
                varCheck = ""
            End If

            ' Only the first row's WorkingDate is used.
            LastWorkingDate = dtTempBrn.Rows(0).Item("WorkingDate")

            ' decode(sign(crdr - 4), -1, 'CR', 'DR') labels crdr 3 as CR, since sign(-1) is -1,
            ' and crdr 4 as DR, since sign(0) is 0. The inner query is sorted first and RowNum is
            ' applied outside it, so the limit counts rows after sorting. DailyTransactions rows
            ' carry no date bound; only MonthlyTrnView rows are limited to the window.
            If (DBType = 2) Then
                'OracleServer
                StrSql = " select TrnDate,valuedate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode from " & _
                         " (select TrnDate,valuedate,decode(sign(crdr - 4) , -1 , 'CR' ,'DR') as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber,nvl(currencycode,'') as currencycode from DailyTransactions where  NVL(Status,0) = 0 and Type < 26 and Authorised = 1 and acno = " & _
                         pAcno & varCheck & " union all  select TrnDate,valuedate, decode(sign(crdr - 4) , -1 ,'CR' ,'DR') as CreditDebit , particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber,nvl(currencycode,'') as currencycode from MonthlyTrnView where NVL(Status,0) = 0 and Type < 26 and Authorised = 1 and acno = " & _
                         pAcno & varCheck & " and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' order by TrnDate desc, entrytime desc) Ab  Where RowNum <= " & NumberOfTransactions.ToString
            Else
                ' GetOffLineMode from dBankParameters decides whether offlinetrn is also read. Any
                ' nonzero value adds its rows to the union.
                CtrlctrlNumber = objParameters.GetOffLineMode
                If CtrlctrlNumber <> 0 Then
                    ' offlinetrn rows are taken only for the working date itself and only while
                    ' updatestatus is 0 or null. TOP belongs to the outer select, whose ORDER BY
                    ' sorts the combined union, so it keeps the newest rows across all three
                    ' sources. AddMonths clamps the day: day 31 moving back into a 30-day month
                    ' becomes day 30.
                    StrSql = " select top " & NumberOfTransactions.ToString & " TrnDate,valuedate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode " & _
                             " from (select TrnDate,valuedate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto,entrytime,isnull(chequenumber,0) as " & _
                             " chequenumber,isnull(currencycode,'') as currencycode from offlinetrn where IsNull(Status,0) = 0 and Type < 26 and Authorised = 1 and isnull(updatestatus,0)= 0 and trndate = '" & GetDateStringForSQL(LastWorkingDate) & "' and acno = " & _
                             pAcno & varCheck & " union all select TrnDate,valuedate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto,entrytime,isnull(chequenumber,0) as " & _
                             " chequenumber,isnull(currencycode,'') as currencycode from DailyTransactions where IsNull(Status,0) = 0 and Type < 26 and Authorised = 1 and acno = " & _
                             pAcno & varCheck & " union all  select TrnDate,valuedate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto,entrytime,isnull(chequenumber,0) as " & _
                             " chequenumber,isnull(currencycode,'') as currencycode from MonthlyTrnView where IsNull(Status,0) = 0 and Type < 26 and Authorised = 1 and acno = " & _
                             pAcno & varCheck & " and TrnDate between '" & _
                             GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                             & "' and '" & GetDateStringForSQL(LastWorkingDate) & "') ab  order by TrnDate desc, entrytime desc "
                Else
                    ' Same union as the offline form, but without the offlinetrn member.
                    StrSql = " select top " & NumberOfTransactions.ToString & " TrnDate,valuedate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode " & _
                              " from (select TrnDate,valuedate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto,entrytime,isnull(chequenumber,0) as " & _
                              " chequenumber,isnull(currencycode,'') as currencycode from DailyTransactions where IsNull(Status,0) = 0 and Type < 26 and Authorised = 1 and acno = " & _
                              pAcno & varCheck & " union all  select TrnDate,valuedate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto,entrytime,isnull(chequenumber,0) as " & _
                              " chequenumber,isnull(currencycode,'') as currencycode from MonthlyTrnView where IsNull(Status,0) = 0 and Type < 26 and Authorised = 1 and acno = " & _
                              pAcno & varCheck & " and TrnDate between '" & _
                              GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                              & "' and '" & GetDateStringForSQL(LastWorkingDate) & "') ab  order by TrnDate desc, entrytime desc "
                End If
            End If

            ' An empty table name is passed here instead of TableName.
            dtTempTrn = OpenDataTable(StrSql, "")
            ' Each entry becomes seven tab-separated fields followed by '|': TrnDate as
            ' dd-MMM-yyyy under usCulture, the CR/DR label, Particulars, Amount, cheque number,
            ' currency code and value date. An amount of 1234.5 appears as 1234.50, and 7 appears
            ' as 7.00.
            If dtTempTrn.Rows.Count <> 0 Then
                For Each mRowTrn As DataRow In dtTempTrn.Rows
                    TrnStr = IIf(IsDBNull(mRowTrn("TrnDate")), "", CDate(mRowTrn("TrnDate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & Chr(9)
                    ' Appending two spaces before Left makes the label exactly two characters
                    ' wide. A null or one-character value is padded, and anything longer is cut.
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("CreditDebit")), "", mRowTrn("CreditDebit")) + Strings.Space(2), 2)
                    ValueStr &= TrnStr & Chr(9)
                    ' Null particulars become 30 spaces, and text longer than 30 characters is cut
                    ' at 30, so this field always has a fixed width.
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("Particulars")), "", mRowTrn("Particulars")) + Strings.Space(30), 30)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("Amount")), 0, CDec(mRowTrn("Amount")).ToString("#0.00"))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("chequenumber")), 0, CDec(mRowTrn("chequenumber")))
                    ValueStr &= TrnStr & Chr(9)
                    ' A null currency code is written as 0 rather than left empty.
                    TrnStr = IIf(IsDBNull(mRowTrn("currencycode")), 0, mRowTrn("currencycode"))
                    ValueStr &= TrnStr & Chr(9)
                    ' If() evaluates only the chosen branch, so a null value date gives an empty
                    ' last field instead of reaching CDate.
                    TrnStr = If(IsDBNull(mRowTrn("valuedate")), "", CDate(mRowTrn("valuedate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & "|"
                    ' Ctr counts the records written and stops the loop at NumberOfTransactions,
                    ' the same limit already placed in the SQL by TOP or RowNum.
                    Ctr += 1
                    If Ctr >= NumberOfTransactions Then
                        Exit For
                    End If
                Next
            End If
            GetLastFiveTrn = ValueStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastFiveTrn", gModuleName)
        Finally
            ' Finally releases objParameters whether or not the query throws.
            objParameters = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns statement lines for pAcno with TrnDate between pSDate and pEDate inclusive, from
    ''' DailyTransactions and MonthlyTransactions joined to TransactionType. Only authorised entries
    ''' with Type 1 to 29 and Status 0 or null are included. bytCRDR narrows the lines to one side
    ''' as described for CRDRType.
    ''' </summary>
    Public Function GetPartyStatement(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pAcno As Double, ByVal pSDate As Date, ByVal pEDate As Date, Optional ByVal bytCRDR As CRDRType = CRDRType.All, Optional ByVal blnOrderDesc As Boolean = False) As DataTable
        Dim strSQL As String
        Dim strCRDR As String
        Try
            ' The m. prefix matches the alias that both union members give their transaction
            ' table.
            If bytCRDR = 1 Then
                strCRDR = " and m.crdr < 4 "
            ElseIf bytCRDR = 2 Then
                strCRDR = " and m.crdr > 3 "
            Else
                strCRDR = ""
            End If

            If (DBType = 2) Then
                ' decode(sign(3 - CrDr), -1, ...) gives 'To' when CrDr exceeds 3 and 'By'
                ' otherwise. For example, CrDr 5 with type name Cash and particulars Rent yields
                ' "To Cash - Rent". NVL turns null particulars into an empty string before
                ' trimming.
                strSQL = "SELECT Auto,TrnDate,decode(sign(3-M.CrDr),-1,'To ' ||  LTRIM(RTRIM(T.Name)) || ' - ' || LTRIM(RTRIM(NVL(M.Particulars,''))),'By ' || LTRIM(RTRIM(T.Name)) || ' - ' || " & _
                         "LTRIM(RTRIM(NVL(M.Particulars,'')))) as ToBy , nvl(ChequeNumber,0) as ChequeNumber, crdr, Amount,currencycode,M.valuedate FROM DailyTransactions M, TransactionType T WHERE m.type = t.code and NVL(M.Status,0)=0 AND M.Authorised=1 AND M.Type BETWEEN 1 AND 29 " & _
                         "and M.TrnDate BETWEEN '" & GetDateStringForSQL(pSDate) & "' AND '" & GetDateStringForSQL(pEDate) & "' and m.acno = " & pAcno & strCRDR
                ' This second member repeats the select over MonthlyTransactions, so entries from
                ' both tables come back in one result.
                strSQL = strSQL & "UNION ALL SELECT Auto, TrnDate, decode(sign(3-M.CrDr),-1,'To ' || LTRIM(RTRIM(T.Name)) || ' - ' || LTRIM(RTRIM(nvl(M.Particulars,''))),'By ' || " & _
                         "LTRIM(RTRIM(T.Name)) || ' - ' || LTRIM(RTRIM(NVl(M.Particulars,'')))) As ToBy, NVL(ChequeNumber,0)  as ChequeNumber, crdr, Amount,currencycode,M.valuedate FROM MonthlyTransactions M, TransactionType T WHERE m.type = t.code and NVL(M.Status,0)=0 AND M.Authorised=1 " & _
                         "AND M.Type BETWEEN 1 AND 29 and M.TrnDate BETWEEN '" & GetDateStringForSQL(pSDate) & "' AND '" & GetDateStringForSQL(pEDate) & "' and m.acno = " & pAcno & strCRDR
            Else
                ' The CASE gives 'By' for CrDr below 4 and 'To' above 3, the same split as the
                ' decode form. Dates are written with SQLDATEFORMAT rather than
                ' GetDateStringForSQL.
                strSQL = "SELECT Auto, TrnDate, ToBy= CASE WHEN M.CrDr < 4 THEN 'By ' + LTRIM(RTRIM(T.Name)) + ' - ' + LTRIM(RTRIM(isnull(M.Particulars,''))) WHEN " & _
                         "CrDr > 3 THEN 'To ' +LTRIM(RTRIM(T.Name)) + ' - ' + LTRIM(RTRIM(isnull(M.Particulars,''))) END, isnull(ChequeNumber,0) as ChequeNumber, crdr, " & _
                         "Amount,currencycode,M.valuedate FROM DailyTransactions M, TransactionType T WHERE m.type = t.code and IsNull(M.Status,0)=0 AND M.Authorised=1 AND M.Type BETWEEN 1 AND 29 " & _
                         "and M.TrnDate BETWEEN '" & pSDate.ToString(SQLDATEFORMAT) & "' AND '" & pEDate.ToString(SQLDATEFORMAT) & "' and m.acno = " & pAcno & strCRDR
                strSQL = strSQL & "UNION ALL SELECT Auto, TrnDate, ToBy= CASE WHEN M.CrDr < 4 THEN 'By ' + LTRIM(RTRIM(T.Name)) + ' - ' + LTRIM(RTRIM(isnull(M.Particulars,''))) " & _
                         "WHEN CrDr > 3 THEN 'To ' + LTRIM(RTRIM(T.Name)) + ' - ' + LTRIM(RTRIM(isnull(M.Particulars,''))) END, isnull(ChequeNumber,0) as ChequeNumber, " & _
                         "crdr, Amount,currencycode,M.valuedate FROM MonthlyTransactions M, TransactionType T WHERE m.type = t.code and IsNull(M.Status,0)=0 AND M.Authorised=1 AND M.Type BETWEEN " & _
                         "1 AND 29 and M.TrnDate BETWEEN '" & pSDate.ToString(SQLDATEFORMAT) & "' AND '" & pEDate.ToString(SQLDATEFORMAT) & "' and m.acno = " & pAcno & strCRDR
                ' The sort is appended after the whole union and so orders both members together.
                ' When blnOrderDesc is True it is newest first by trndate then auto; otherwise
                ' oldest first.
                If blnOrderDesc Then
                    strSQL = strSQL & " order by  trndate desc,auto desc"
                Else
                    strSQL = strSQL & " order by  trndate,auto"
                End If
            End If
            ' The table is opened with TableName and no caller-supplied table.
            GetPartyStatement = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatement", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Reports the state of cheque pChqNo on account pAcno as a '|'-separated string of five
    ''' fields, with any message in the fourth. The state comes from the matching cheque book's
    ''' PaidInd marker. For paid or stopped cheques the details come from chequepaid or StopPayment.
    ''' </summary>
    Public Function GetChequeStatus(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pAcno As Long, ByVal pChqNo As Long) As String
        GetChequeStatus = ""
        Dim mRowChq As DataRow
        Dim dtChqBook As New DataTable
        Dim dtChqPaid As New DataTable
        Dim dtChqStopPay As New DataTable
        Dim ValueStr As String
        Dim Indicator As Short
        Dim StrSql As String
        Try

            ValueStr = ""
            ' A book matches when pChqNo lies between ChequeNumber and ChequeNumber + Pages - 1,
            ' so a start of 100 with 25 pages covers 100 to 124. Books with Indicator 9 or not
            ' authorised are skipped, and only the first matching row is read.
            StrSql = "SELECT Acno, PaidInd, ChequeNumber FROM ChequeBook WHERE Indicator <> 9 AND Authorised = 1 and " & pChqNo & " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND Acno = " & pAcno
            dtChqBook = OpenDataTable(StrSql, dtChqBook, TableName)
            If dtChqBook.Rows.Count <> 0 Then
                ' PaidInd holds one digit per leaf. Leaf 107 of a book starting at 100 is position
                ' 8. PadRight fills a shorter marker with '0' up to that position, so "11" reads
                ' as "11000000" and the cheque counts as unpaid. A non-digit at that position
                ' makes CShort throw.
                Indicator = CShort(Mid(dtChqBook.Rows(0).Item("PaidInd").ToString.PadRight(pChqNo - dtChqBook.Rows(0).Item("ChequeNumber") + 1, "0"), pChqNo - dtChqBook.Rows(0).Item("ChequeNumber") + 1, 1))
                Select Case Indicator
                    Case 0
                        ' This is the five-field shape with only the status set: "Unpaid||||".
                        ValueStr = "Unpaid" & "||" & "||"
                    Case 1
                        ' The paid result reads "Paid|paid date|amount|particulars|". Particulars
                        ' is selected as an empty literal, so that field stays blank.
                        ValueStr = "Paid" & "|"
                        StrSql = "Select acno, paiddate,'' as particulars, amount, chequeno From chequepaid where acno = " & pAcno.ToString & " and chequeno = " & pChqNo.ToString
                        dtChqPaid = OpenDataTable(StrSql, dtChqPaid, TableName)
                        With dtChqPaid
                            If .Rows.Count <> 0 Then
                                ' The paid date uses dd-MMM-yyyy with the current thread culture,
                                ' because no culture is passed here.
                                ValueStr = ValueStr & CDate(.Rows(0).Item("paiddate")).ToString("dd-MMM-yyyy") & "|"
                                ValueStr = ValueStr & CDec(.Rows(0).Item("Amount")).ToString("#0.00") & "|" & .Rows(0).Item("Particulars") & "|"
                            Else
                                ' With no chequepaid row, the date and amount fields stay empty
                                ' and the fourth field carries the message.
                                ValueStr = ValueStr & "||Details not available|"
                            End If
                        End With

                    Case 2
                        ' The stop result reads "Stop Pay|stop date|amount||". A null StopPayDate
                        ' leaves the date field empty.
                        ValueStr = "Stop Pay" & "|"
                        ' GetIsNullForSQL supplies the function name placed before (Amount,0), so
                        ' a stop with no amount reports 0. The range test matches a stop recorded
                        ' for a run of leaves as well as a single one.
                        StrSql = "SELECT Acno, StopPayDate, " & GetIsNullForSQL() & "(Amount,0) as Amount FROM StopPayment WHERE Authorised = 1 and " & pChqNo.ToString & " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND Acno = " & pAcno.ToString
                        dtChqStopPay = OpenDataTable(StrSql, dtChqStopPay, TableName)
                        With dtChqStopPay
                            If .Rows.Count <> 0 Then
                                If .Rows(0).IsNull("StoppayDate") Then
                                    ValueStr = ValueStr & "|" & .Rows(0).Item("Amount") & "||"
                                Else
                                    ValueStr = ValueStr & CDate(.Rows(0).Item("StoppayDate")).ToString("dd-MMM-yyyy") & "|" & .Rows(0).Item("Amount") & "||"
                                End If
                            Else
                                ValueStr = ValueStr & "||Details not available|"
                            End If
                        End With
                    ' Digits other than 0, 1 and 2 in the marker get the same reply as a cheque
                    ' that lies outside every book.
                    Case Else
                        ValueStr = "|||Wrong cheque number|"
                End Select
            Else
                ValueStr = "|||Wrong cheque number|"
            End If
            GetChequeStatus = ValueStr
            dtChqBook = Nothing
            dtChqPaid = Nothing
            dtChqStopPay = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeStatus", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Records a stop on one cheque of pAcno. It finds the cheque book covering pChqNo, inserts a
    ''' StopPayment row, then sets that leaf's PaidInd digit to 2 in ChequeBook. It returns True
    ''' after both statements run, and False when no authorised, non-9 book covers the cheque.
    ''' </summary>
    Public Function StopPayCheque(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pAcno As Long, ByVal pChqNo As Long, ByVal pAmt As Decimal, ByVal pParticulars As String) As Boolean
        StopPayCheque = False
        Dim dtChequeBook As New DataTable
        Dim mRow As DataRow
        Dim Auto As Short
        Dim PaidIndicator As String
        Dim StrSql As String
        Try

            StrSql = dbHelper.GetSelectQuery("ChequeBook") & " WHERE Indicator <> 9 AND Authorised = 1 and " & pChqNo & " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND Acno = " & pAcno

            ' GetNextAutoNo supplies the Auto key for the new StopPayment row.
            Auto = GetNextAutoNo("StopPayment")


            dtChequeBook = OpenDataTable(StrSql, dtChequeBook, TableName)

            If dtChequeBook.Rows.Count <> 0 Then
                mRow = dtChequeBook.Rows(0)
                ' PaidInd is padded with '0' up to the cheque's position, then the Mid statement
                ' overwrites that one character with 2. With a book start of 100, cheque 104 and
                ' PaidInd "10", the position is 5, the padded marker is "10000", and "10002" is
                ' written back.
                PaidIndicator = mRow.Item("PaidInd").ToString.PadRight(pChqNo - mRow.Item("ChequeNumber") + 1, "0")
                Mid(PaidIndicator, pChqNo - mRow.Item("ChequeNumber") + 1, 1) = 2
                ' The stop covers this single cheque only (Pages 1). It is written with Status 0
                ' and Authorised 1, the filters GetChequeStatus uses, so the stop is visible to
                ' that lookup once PaidInd is written back to the cheque book below.
                StrSql = "Insert into StopPayment (Auto,BranchCode,Acno,ChequeAlpha," & _
                         "ChequeNumber,Pages, StopPayDate, StopPayTime, Amount, Favouring, Status, Authorised) " & _
                         " values (" & Auto & "," & mRow.Item("BranchCode") & "," & pAcno & ",'" & mRow.Item("ChequeAlpha") & "'," & pChqNo & _
                         ",1,'" & GetDateStringForSQL(Now) & "','" & Now.ToString(usCulture) & "'," & _
                         pAmt.ToString(usCulture) & ",'" & pParticulars.Replace("'", "''") & "',0,1)"
                ' The StopPayment insert runs before the ChequeBook update. pAmt and the entry
                ' time are formatted with usCulture rather than the thread culture.
                ExecuteQuery(StrSql, True, 180)
                ' Parameters carry the new marker and the key. The book row is identified by Acno
                ' and its starting ChequeNumber, together with the same Indicator and Authorised
                ' filters used to read it.
                ExecuteParamQuery("Update ChequeBook set PaidInd = @p0 WHERE Indicator <> 9 AND Authorised = 1 and Acno = @p1 and ChequeNumber = @p2", PaidIndicator, pAcno, mRow.Item("ChequeNumber"))
                ' The in-memory row is updated to match what was written.
                dtChequeBook.Rows(0).Item("PaidInd") = PaidIndicator
                StopPayCheque = True
            Else
                dtChequeBook = Nothing
                dtChequeBook = Nothing
                StopPayCheque = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "StopPayCheque", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A pChqBill of 1 reads OCC bills with despatched = 1 and realised = 0. Any other value reads
    ''' OBC bills with IsDespatched = 1 and IsRealised = 0. Both join BillsControl on type to get
    ''' callingcode, and both drop rows whose Status is 9, where a null Status counts as 0.
    ''' </summary>
    Public Function GetOutstandingBills(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pChqBill As Short, ByVal pAcno As Long, Optional ByVal pFromDt As Date = Nothing, Optional ByVal pToDt As Date = Nothing) As DataTable
        Dim strSQL As String
        Try
            If pChqBill = 1 Then
                strSQL = "Select b.callingcode, type, year, number, OccDate, acno, OccAmount, ChqDDNo, sendbankname, sendbranchname, sendaddress1,sendaddress2 , " & _
                         "sendaddress3, sendcity from OCC O, BillsControl B where o.type = b.code and " & GetIsNullForSQL() & "(o.Status,0) <> 9 and despatched = 1 and realised = 0 " & _
                         "and acno = " & pAcno
                ' An omitted Date parameter equals Nothing, so the date range is appended only
                ' when pFromDt is given. pToDt then closes it, with both ends inclusive.
                If pFromDt <> Nothing Then strSQL = strSQL & " and OccDate Between '" & GetDateStringForSQL(pFromDt) & "' and  '" & GetDateStringForSQL(pToDt) & "'"
            Else
                strSQL = "Select b.callingcode, type, year, number, date, acno, billamount, BillNumber, sendbankname, sendbranchname, sendaddress1,sendaddress2 , " & _
                         "sendaddress3, sendcity, sendpincode from OBC O, BillsControl B where o.type = b.code and " & GetIsNullForSQL() & "(o.Status,0) <> 9 and IsDespatched = 1 and IsRealised = 0 " & _
                         "and acno = " & pAcno
                ' Same optional range as the OCC branch, applied to the OBC Date column.
                If pFromDt <> Nothing Then strSQL = strSQL & " and Date Between '" & GetDateStringForSQL(pFromDt) & "' and  '" & GetDateStringForSQL(pToDt) & "'"
            End If
            GetOutstandingBills = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOutstandingBills", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the single deposit of pAcno with the highest DepositNumber and a status other than
    ''' 9, with scheme details from AccountType. DBType 1 limits the result with TOP 1. Any other
    ''' type wraps the ordered query and keeps RowNum &lt; 2, which is applied after the inner sort.
    ''' </summary>
    Public Function GetLastDepDetails(ByRef pAcno As Long) As DataTable
        Dim StrSql As String
        Try

            If DBType = 1 Then
                StrSql = "Select top 1 T.AccountName, d.DepositNumber,  D.InterestPattern, D.InterestRate , " & _
                         "D.InterestFrequency, D.Scheme, D.InterestIndicator, T.ReceiptAlphaCode" & _
                         "  from DepositMaster D, AccountType T where d.scheme = t.code and IsNull(d.status,0) <> 9 and d.acno = " & pAcno & _
                         " order by Acno, depositnumber desc"
            Else
                StrSql = "Select * From (Select  T.AccountName, d.DepositNumber,  D.InterestPattern, " & _
                         "D.InterestRate , D.InterestFrequency, D.Scheme, D.InterestIndicator, T.ReceiptAlphaCode" & _
                         " from DepositMaster D, AccountType T where d.scheme = t.code and " & _
                         GetIsNullForSQL() & "(d.status,0) <> 9 and d.acno = " & pAcno & _
                         " order by Acno, depositnumber desc) where RowNum < 2 "
            End If
            GetLastDepDetails = OpenDataTable(StrSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastDepDetails", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the standing instructions whose debit account is pAcno, with the column list from
    ''' dbHelper.GetSelectQuery.
    ''' </summary>
    Public Function GetSIRecords(ByRef pAcno As Long) As DataTable
        Dim StrSql As String
        Try

            StrSql = dbHelper.GetSelectQuery("StandingInstruction") & _
                    " where DebitAcNo = " & pAcno
            GetSIRecords = OpenDataTable(StrSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSIRecords", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Lists every deposit held in any account of customer pCustId, with the branch name, ordered
    ''' by account then deposit number. IntAmt is InterestAmount minus the sum of InterestPaid and
    ''' CummulativeTax, so 1000 - (600 + 100) = 300. A null in any of the three columns makes IntAmt
    ''' null.
    ''' </summary>
    Public Function GetDepAccounts(ByVal pCustId As Integer) As DataTable
        Dim StrSql As String
        Dim dtAccounts As New DataTable
        Try

            StrSql = "SELECT b.name,d.Acno, DepositNumber, DepositDate, DepositAmount, MaturityAmount, " & _
                      "MaturityDate,(InterestAmount-(InterestPaid+CummulativeTax)) as IntAmt " & _
                      "FROM DepositMaster D, BranchMaster b, Accounts A where b.code = d.branchcode and a.acno = d.acno and " & _
                      GetIsNullForSQL() & "(d.status,0) <> 9 and a.customernumber = " & pCustId & _
                      " order by d.acno, d.depositnumber"
            dtAccounts = OpenDataTable(StrSql, dtAccounts, TableName)
            GetDepAccounts = dtAccounts

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepAccounts", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Looks up cheque pChqNo in every cheque book of every account of customer pCustNo and returns
    ''' one record per matching book. Each record reads "ALPHA^indicator^acno^detail|", with
    ''' ChequeAlpha upper-cased. The detail holds paid or stop details, or stays empty. If no book
    ''' matches, the single record "^9^^|" is returned.
    ''' </summary>
    Public Function GetChequeStatusByCustID(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pCustNo As Integer, ByVal pChqNo As Double) As String

        Dim mRowChq As DataRow
        Dim dtChqBook As New DataTable
        Dim dtChqPaid As New DataTable
        Dim dtChqStopPay As New DataTable
        Dim ValueStr As String
        Dim Indicator As Short
        Dim StrSql As String
        Dim dteChequeDate As String
        Dim strChequeAmount As String
        Dim cnt As Integer
        Dim toReturn As New StringBuilder  '' Build a toReturn as string incrementally...
        Try

            ' Pages is selected so that each marker can be trimmed to the size of its book.
            StrSql = "SELECT Acno, PaidInd, ChequeAlpha, ChequeNumber,Pages FROM ChequeBook " & _
                         "WHERE Indicator <> 9 AND Authorised = 1 and " & _
                         pChqNo & " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND " & _
                         "Acno in (select acno from Accounts where CustomerNumber = " & _
                         pCustNo & ") "

            dtChqBook = OpenDataTable(StrSql, dtChqBook, TableName)

            If dtChqBook.Rows.Count <> 0 Then


                ' Several books can match when more than one of the customer's accounts has a book
                ' covering this number. Each matching book yields its own record, in row order.
                For cnt = 0 To dtChqBook.Rows.Count - 1

                    'If Indicator is less than pages(total cheques assigned) then add zeros(0) at the end of Indicator...
                    dtChqBook.Rows(cnt).Item("PaidInd") = (dtChqBook.Rows(cnt).Item("PaidInd").ToString.PadRight(Val(dtChqBook.Rows(cnt).Item("Pages").ToString), "0"))
                    ''if Indicator is greater than page...
                    dtChqBook.Rows(cnt).Item("PaidInd") = Left(dtChqBook.Rows(cnt).Item("PaidInd").ToString, Val(dtChqBook.Rows(cnt).Item("Pages").ToString))

                    ' After the padding and cutting above, the marker has exactly one digit per
                    ' leaf: with Pages 5, "12" becomes "12000" and "1200011" becomes "12000".
                    ' These changes stay in the in-memory row; nothing is written back. The
                    ' position read is pChqNo minus the book's start plus 1.
                    Indicator = CShort(Mid(dtChqBook.Rows(cnt).Item("PaidInd"), pChqNo - dtChqBook.Rows(cnt).Item("ChequeNumber") + 1, 1))


                    ' Indicator fills the record's second field, and a 1 or 2 also triggers a
                    ' details lookup.
                    Select Case Indicator
                        Case 0  '' If not Paied

                            ' Unpaid records end right after the account number, leaving the
                            ' detail empty.
                            toReturn.Append(dtChqBook.Rows(cnt).Item("ChequeAlpha").ToString.ToUpper & "^")
                            toReturn.Append("0^") 'Indicator
                            toReturn.Append(dtChqBook.Rows(cnt).Item("Acno") & "^") 'Account number.
                            toReturn.Append("|")

                        Case 1

                            ''If Cheque Paied
                            ''Append Cheque Alpha number

                            toReturn.Append(dtChqBook.Rows(cnt).Item("ChequeAlpha").ToString.ToUpper & "^")

                            ''Append Indictor value, 
                            toReturn.Append("1^")

                            ''Append Account number.
                            toReturn.Append(dtChqBook.Rows(cnt).Item("Acno") & "^")

                            ' Paid details are looked up by this cheque number and the current
                            ' book row's account.
                            StrSql = "select acno, paiddate, amount from chequepaid where chequeno = " & pChqNo.ToString & _
                                    " and acno = " & dtChqBook.Rows(cnt).Item("AcNo")
                            dtChqPaid = OpenDataTable(StrSql, dtChqPaid, TableName)

                            With dtChqPaid
                                If .Rows.Count <> 0 Then

                                    ' The paid detail reads "on dd/MM/yyyy (Amt. 250.00)". This
                                    ' date format differs from the dd-MMM-yyyy used by
                                    ' GetChequeStatus.
                                    dteChequeDate = IIf(IsDBNull(.Rows(0).Item("paiddate")), "", CDate(.Rows(0).Item("paiddate")).ToString("dd/MM/yyyy"))
                                    strChequeAmount = IIf(IsDBNull(.Rows(0).Item("amount")), "", CDec(.Rows(0).Item("amount")).ToString("#0.00"))

                                    toReturn.Append("on " & dteChequeDate & " (Amt. " & strChequeAmount & ")" & "|")

                                Else
                                    ' When there is no chequepaid row, the record is still closed
                                    ' with '|' and the detail is left empty.
                                    toReturn.Append("|")
                                End If
                            End With

                        Case 2  ''Stoppay

                            ''Append Cheque Alpha number

                            toReturn.Append(dtChqBook.Rows(cnt).Item("ChequeAlpha").ToString.ToUpper & "^")

                            ''Append Indictor value, 
                            toReturn.Append("2^")

                            ''Append Account number.
                            toReturn.Append(dtChqBook.Rows(cnt).Item("Acno") & "^")

                            ' The stop-payment lookup uses the current book row's Acno, so each
                            ' account's record shows its own stop.
                            StrSql = "SELECT Acno, StopPayDate, " & GetIsNullForSQL() & "(Amount,0) as Amount" & _
                                        " FROM StopPayment WHERE Authorised = 1 and " & _
                                        pChqNo & " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND " & _
                                        "Acno = " & _
                                        dtChqBook.Rows(cnt).Item("Acno")

                            dtChqStopPay = OpenDataTable(StrSql, dtChqStopPay, TableName)
                            With dtChqStopPay
                                If .Rows.Count <> 0 Then


                                    ' The stop date is formatted with SQLDATEFORMAT and the amount
                                    ' is written as stored. A null StopPayDate leaves "on  (Amt.
                                    ' 0)" when no amount is set.
                                    toReturn.Append("on " & If(.Rows(0).IsNull("StoppayDate"), "", CDate(.Rows(0).Item("StoppayDate")).ToString(SQLDATEFORMAT)) & " (Amt. " & .Rows(0).Item("Amount") & ")" & "|")

                                Else
                                    toReturn.Append("|")
                                End If
                            End With

                        ' Any other digit is reported with indicator 2 and an empty detail, so
                        ' callers see it the same way as a stop with no details.
                        Case Else

                            toReturn.Append(dtChqBook.Rows(cnt).Item("ChequeAlpha").ToString.ToUpper & "^")

                            ''Append Indictor value, 
                            toReturn.Append("2^")

                            ''Append Account number.
                            toReturn.Append(dtChqBook.Rows(cnt).Item("Acno") & "^")

                            toReturn.Append("|")

                    End Select

                Next


            Else
                'send only 9 value
                toReturn.Append("^")

                ''Append Indictor value, 
                toReturn.Append("9^")

                ''Append Account number.
                toReturn.Append("^")

                ' Closes the no-book record. The caller receives this record on its own.
                toReturn.Append("|")

            End If
            ' ToString copies the text out of the builder, so clearing the builder in Finally does
            ' not affect the value returned.
            GetChequeStatusByCustID = toReturn.ToString()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeStatusByCustID", gModuleName)
        Finally
            ' Finally runs on both success and failure, after the return value has already been
            ' taken.
            toReturn.Remove(0, toReturn.Length)
            toReturn.Length = 0
            toReturn = Nothing
            dtChqBook = Nothing
            dtChqPaid = Nothing
            dtChqStopPay = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Builds a fixed-width history for pAcno of at most five entries, newest first, ending at the
    ''' owning branch's working date. Entries need Status exactly 0, so rows with a null Status drop
    ''' out. The SQL sets no row limit; the loop stops after five records.
    ''' </summary>
    Public Function GetLastFiveTrnForATM(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pAcno As Double) As String
        GetLastFiveTrnForATM = ""
        Dim TrnStr As String
        Dim Ctr As Integer
        Dim StrSql As String
        Dim dtTempBrn As New DataTable
        Dim dtTempTrn As New DataTable
        Dim ValueStr As String
        Dim LastWorkingDate As Date
        Dim CtrlctrlNumber As Short
        Dim objParameters As New dBankParameters
        Try

            dtTempBrn = New DataTable
            dtTempTrn = New DataTable
            ValueStr = ""

            ' This is the working date of the account's branch. An unknown account returns the
            ' empty string assigned on entry.
            dtTempBrn = OpenDataTable("select b.workingdate from Accounts a, BranchMaster b where a.branchcode = b.code and a.acno = " & pAcno, "")
            If dtTempBrn.Rows.Count = 0 Then Exit Function
            LastWorkingDate = dtTempBrn.Rows(0).Item("WorkingDate")

            ' DailyTransactions rows are not date-bounded. MonthlyTransactions rows are limited to
            ' six months back from the working date, with DateAdd clamping the day as AddMonths
            ' does. The union's ORDER BY sorts the combined rows by TrnDate then Auto, both
            ' descending.
            If (DBType = 2) Then
                'OracleServer
                StrSql = " select TrnDate,decode(sign(crdr - 4) , -1 , 'CR' ,'DR') as CreditDebit, particulars, amount, auto " & _
                         " from DailyTransactions " & _
                         " where Status = 0 and Type < 26 and Authorised = 1 and acno = " & _
                         pAcno & _
                         " union all " & _
                         " select TrnDate, decode(sign(crdr - 4) , -1 ,'CR' ,'DR') as CreditDebit , particulars, amount, auto " & _
                         " from MonthlyTransactions " & _
                         " where Status = 0 and Type < 26 and Authorised = 1 and acno = " & _
                         pAcno & _
                         " and TrnDate between '" & GetDateStringForSQL(DateAdd("m", -6, LastWorkingDate)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & _
                         "' order by TrnDate desc, Auto desc "
            Else
                CtrlctrlNumber = objParameters.GetOffLineMode
                If CtrlctrlNumber <> 0 Then
                    ' Offline mode adds offlinetrn rows for the working date whose updatestatus is
                    ' 0 or null. Dates go in as dd-MMM-yyyy through Format under the current
                    ' culture, not through GetDateStringForSQL.
                    StrSql = " select TrnDate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto" & _
                             " from offlinetrn" & _
                             " where Status = 0 and Type < 26 and Authorised = 1 and isnull(updatestatus ,0) = 0 and trndate = '" & Format(LastWorkingDate, "dd-MMM-yyyy") & "' and acno = " & _
                             pAcno & _
                             " union all" & _
                             " select TrnDate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto" & _
                             " from DailyTransactions" & _
                             " where Status = 0 and Type < 26 and Authorised = 1 and acno = " & _
                             pAcno & _
                             " union all " & _
                             " select TrnDate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto" & _
                             " from MonthlyTransactions" & _
                             " where Status = 0 and Type < 26 and Authorised = 1 and acno = " & _
                             pAcno & _
                             " and TrnDate between '" & Format(DateAdd("m", -6, LastWorkingDate), "dd-MMM-yyyy") _
                             & "' and '" & Format(LastWorkingDate, "dd-MMM-yyyy") & _
                             "' order by TrnDate desc, Auto desc"
                Else
                    ' Same union as the offline form, without offlinetrn.
                    StrSql = "select TrnDate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto" & _
                             " from DailyTransactions" & _
                             " where Status = 0 and Type < 26 and Authorised = 1 and acno = " & _
                             pAcno & _
                             " union all " & _
                             " select TrnDate, CreditDebit = case when crdr < 4 then 'CR' else 'DR' end, particulars, amount, auto" & _
                             " from MonthlyTransactions" & _
                             " where Status = 0 and Type < 26 and Authorised = 1 and acno = " & _
                             pAcno & _
                             " and TrnDate between '" & Format(DateAdd("m", -6, LastWorkingDate), "dd-MMM-yyyy") _
                             & "' and '" & Format(LastWorkingDate, "dd-MMM-yyyy") & _
                             "' order by TrnDate desc, Auto desc"
                End If
            End If

            ' Rows arrive newest first, so the first five read are the five most recent.
            dtTempTrn = OpenDataTable(StrSql, TableName)
            With dtTempTrn

                If .Rows.Count <> 0 Then
                    Dim mRowTrn As DataRow
                    For Each mRowTrn In .Rows
                        ' Each ATM record is fixed width with no separator. It holds the TrnDate
                        ' formatted "ddMMyy", one character of CreditDebit and three of
                        ' Particulars, then the amount in hundredths, zero-padded to 12 digits. An
                        ' amount of 1234.50 becomes "000000123450".
                        ValueStr = ValueStr & _
                                    Format(mRowTrn.Item("TrnDate"), "ddMMyy") & _
                                    Left(mRowTrn.Item("CreditDebit") + Space(1), 1) & _
                                    Left(mRowTrn.Item("Particulars") + Space(3), 3) & _
                                    Format(mRowTrn.Item("Amount") * 100, "000000000000")
                        Ctr += 1
                        ' Ctr reaches 5 after the fifth record, so at most 5 × 22 = 110 characters
                        ' come back: 6 for the date, 1 for the side, 3 for particulars and 12 for
                        ' the amount in each record.
                        If Ctr > 4 Then Exit For
                    Next
                End If
            End With
            dtTempBrn = Nothing
            dtTempTrn = Nothing
            objParameters = Nothing
            GetLastFiveTrnForATM = ValueStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastFiveTrnForATM", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Formats up to NumberOfTransactions debits of pAcno with VoucherTakenFrom 1006 or 1003. Each
    ''' debit's batch must also hold a credit leg to an account listed in IBBeneficiaryAccounts
    ''' under a user whose CustId differs from that account's CustomerNumber. The window ends at
    ''' getBankWorkingDate rather than the branch working date.
    ''' </summary>
    Public Function GetLastFiveTPTTransactions(ByVal pAcno As Long, Optional ByVal NumberOfTransactions As Short = 5, Optional ByVal pLastMonths As Short = 6) As String
        Dim StrSql As String
        Dim dtTempTrnTotal As New DataTable
        Dim dtTempTrn As New DataTable
        Dim ValueStr As String = ""
        Dim TrnStr As String = ""
        Dim LastWorkingDate As Date
        Dim CtrlctrlNumber As Short
        Dim tempTable As String = ""
        Dim mLoop As Short
        Try
            ValueStr = ""
            ' Every window below is measured back from this date, in whole months.
            LastWorkingDate = getBankWorkingDate()

            ' In this form cracno is the constant 0. Both DailyTransactions and
            ' MonthlyTransactions rows are limited to the same pLastMonths window, and RowNum is
            ' applied after the inner sort.
            If (DBType = 2) Then
                'OracleServer
                StrSql = " select TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,0 cracno from  " & _
                         "(select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber,nvl(currencycode,'') as currencycode from DailyTransactions d " & _
                         "where  NVL(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " and TDBatchNumber in " & _
                         " (select t1.tdbatchnumber from dailytransactions t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                         " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                         " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) " & _
                         " union all " & _
                         " select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber," & _
                        "nvl(currencycode,'') as currencycode from MonthlyTransactions d where NVL(Status,0) = 0 " & _
                        "and Type < 26 and Authorised = 1 " & _
                        "and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                        " and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                        & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                        " and TDBatchNumber in " & _
                        " (select t1.tdbatchnumber from dailytransactions t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                        " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                        " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) " & _
                        " order by TrnDate desc, entrytime desc) Ab  Where RowNum <= " & NumberOfTransactions.ToString
            Else
                ' cracno is the account of the first credit leg (crdr below 4) that shares the
                ' debit's date, batch, scroll, transaction code and voucher source. TOP counts
                ' rows after the outer ORDER BY added at the end.
                StrSql = " select top " & NumberOfTransactions.ToString & " TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,cracno  from (" & _
                        "select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                        "isnull(currencycode,'') as currencycode  ,(select top 1 t1.acno from DailyTransactions t1  where t1.TrnDate=d.TrnDate  and t1.tdbatchnumber = d.tdbatchnumber and t1.scrollid = d.scrollid and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  ) cracno " & _
                        " from DailyTransactions d where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                        "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " and TDBatchNumber in " & _
                         " (select t1.tdbatchnumber from dailytransactions t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                         " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                         " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) "
                ' Adds one union member per past month. For mLoop from 1 to pLastMonths, the table
                ' is the one GetTrnMonthTableName returns for the date mLoop months back, filtered
                ' from that date up to the working date. With pLastMonths 3, the members are the
                ' tables for one, two and three months back. A zero or negative value adds no
                ' member.
                For mLoop = 1 To pLastMonths
                    tempTable = GetTrnMonthTableName(LastWorkingDate.AddMonths(-1 * mLoop), True)
                    StrSql = StrSql & _
                         " union all " & _
                         " select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                         "isnull(currencycode,'') as currencycode  ,(select top 1 t1.acno from " & tempTable & " t1  where t1.TrnDate=d.TrnDate  and t1.tdbatchnumber = d.tdbatchnumber and t1.scrollid = d.scrollid  and t1.tdbatchnumber = d.tdbatchnumber and t1.scrollid = d.scrollid  and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  ) cracno " & _
                         " from " & tempTable & " d where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * mLoop)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " and TDBatchNumber in " & _
                         " (select t1.tdbatchnumber from " & tempTable & " t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                         " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                         " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) "
                Next
                ' Closes the derived table opened after TOP, so the ORDER BY then applies to the
                ' whole union.
                StrSql = StrSql & " ) ab "
                StrSql = StrSql & " order by TrnDate desc, entrytime desc "
            End If

            dtTempTrn = OpenDataTable(StrSql, "")
            If dtTempTrn.Rows.Count <> 0 Then
                For Each mRowTrn As DataRow In dtTempTrn.Rows
                    TrnStr = IIf(IsDBNull(mRowTrn("TrnDate")), "", CDate(mRowTrn("TrnDate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("CreditDebit")), "", mRowTrn("CreditDebit")) + Strings.Space(2), 2)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("Particulars")), "", mRowTrn("Particulars")) + Strings.Space(30), 30)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("Amount")), 0, CDec(mRowTrn("Amount")).ToString("#0.00"))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("chequenumber")), 0, CDec(mRowTrn("chequenumber")))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("currencycode")), 0, mRowTrn("currencycode"))
                    ValueStr &= TrnStr & Chr(9)
                    ' The last field is the credited account, or 0 when cracno is null.
                    TrnStr = IIf(IsDBNull(mRowTrn("cracno")), 0, mRowTrn("cracno"))
                    ValueStr &= TrnStr & "|"
                    ' CtrlctrlNumber counts records written and stops the loop at
                    ' NumberOfTransactions.
                    CtrlctrlNumber += 1
                    If CtrlctrlNumber >= NumberOfTransactions Then
                        Exit For
                    End If
                Next
            End If
            GetLastFiveTPTTransactions = ValueStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastFiveTPTTransactions", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetLastFiveTPTTransactions, but it picks debits with VoucherTakenFrom 1008 and
    ''' has no beneficiary condition. Each record ends with the value date instead of a credited
    ''' account.
    ''' </summary>
    Public Function GetLastFiveATMTransactions(ByVal pAcno As Long, Optional ByVal NumberOfTransactions As Short = 5, Optional ByVal pLastMonths As Short = 6) As String
        Dim StrSql As String
        Dim dtTempTrnTotal As New DataTable
        Dim dtTempTrn As New DataTable
        Dim ValueStr As String = ""
        Dim TrnStr As String = ""
        Dim LastWorkingDate As Date
        Dim CtrlctrlNumber As Short
        Dim tempTable As String = ""
        Dim mLoop As Short
        Try

            ValueStr = ""
            LastWorkingDate = getBankWorkingDate()

            If (DBType = 2) Then
                'OracleServer
                StrSql = " select TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,valuedate from  " & _
                         "(select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber,nvl(currencycode,'') as currencycode,valuedate " & _
                         " from DailyTransactions d where  NVL(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1008 & " " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " union all " & _
                         " select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber," & _
                        "nvl(currencycode,'') as currencycode,valuedate from MonthlyTransactions d where NVL(Status,0) = 0 " & _
                        "and Type < 26 and Authorised = 1 " & _
                        "and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1008 & " " & _
                        "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                        & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " order by TrnDate desc, entrytime desc) Ab  Where RowNum <= " & NumberOfTransactions.ToString

            Else
                ' The DailyTransactions member is limited to pLastMonths back from the bank
                ' working date. The loop below appends the per-month tables.
                StrSql = " select top " & NumberOfTransactions.ToString & " TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,valuedate  from (" & _
                        "select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                        "isnull(currencycode,'') as currencycode,valuedate  from DailyTransactions d " & _
                        "where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1008 & " " & _
                        "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' "
                ' Builds the same per-month union as GetLastFiveTPTTransactions, each member
                ' filtered on source 1008.
                For mLoop = 1 To pLastMonths
                    tempTable = GetTrnMonthTableName(LastWorkingDate.AddMonths(-1 * mLoop), True)
                    StrSql = StrSql & _
                         " union all " & _
                         " select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                         "isnull(currencycode,'') as currencycode,valuedate  from " & tempTable & " d " & _
                         "where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1008 & " " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * mLoop)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' "
                Next
                ' The ORDER BY follows the closed derived table, so TOP takes the newest rows
                ' overall.
                StrSql = StrSql & " ) ab  order by TrnDate desc, entrytime desc "
            End If

            dtTempTrn = OpenDataTable(StrSql, "")
            If dtTempTrn.Rows.Count <> 0 Then
                For Each mRowTrn As DataRow In dtTempTrn.Rows
                    TrnStr = IIf(IsDBNull(mRowTrn("TrnDate")), "", CDate(mRowTrn("TrnDate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("CreditDebit")), "", mRowTrn("CreditDebit")) + Strings.Space(2), 2)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("Particulars")), "", mRowTrn("Particulars")) + Strings.Space(30), 30)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("Amount")), 0, CDec(mRowTrn("Amount")).ToString("#0.00"))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("chequenumber")), 0, CDec(mRowTrn("chequenumber")))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("currencycode")), 0, mRowTrn("currencycode"))
                    ValueStr &= TrnStr & Chr(9)
                    ' A null value date becomes "0". If() never evaluates CDate on a null.
                    TrnStr = If(IsDBNull(mRowTrn("valueDate")), "0", CDate(mRowTrn("valueDate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & "|"
                    CtrlctrlNumber += 1
                    If CtrlctrlNumber >= NumberOfTransactions Then
                        Exit For
                    End If
                Next
            End If
            GetLastFiveATMTransactions = ValueStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastFiveATMTransactions", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Identical to GetLastFiveATMTransactions, except that the source filter is VoucherTakenFrom
    ''' 1065.
    ''' </summary>
    Public Function GetLastFiveCreditCardTransactions(ByVal pAcno As Long, Optional ByVal NumberOfTransactions As Short = 5, Optional ByVal pLastMonths As Short = 6) As String
        Dim StrSql As String
        Dim dtTempTrnTotal As New DataTable
        Dim dtTempTrn As New DataTable
        Dim ValueStr As String = ""
        Dim TrnStr As String = ""
        Dim LastWorkingDate As Date
        Dim CtrlctrlNumber As Short
        Dim tempTable As String = ""
        Dim mLoop As Short
        Try

            ValueStr = ""
            LastWorkingDate = getBankWorkingDate()

            If (DBType = 2) Then
                'OracleServer
                StrSql = " select TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,valuedate from  " & _
                         "(select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber,nvl(currencycode,'') as currencycode,valuedate from DailyTransactions d " & _
                         "where  NVL(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1065 & " " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " union all " & _
                         " select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber," & _
                        "nvl(currencycode,'') as currencycode,valuedate from MonthlyTransactions d where NVL(Status,0) = 0 " & _
                        "and Type < 26 and Authorised = 1 " & _
                        "and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1065 & " " & _
                        "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                        & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " order by TrnDate desc, entrytime desc) Ab  Where RowNum <= " & NumberOfTransactions.ToString

            Else
                StrSql = " select top " & NumberOfTransactions.ToString & " TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,valuedate  from (" & _
                         "select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                         "isnull(currencycode,'') as currencycode  ,valuedate from DailyTransactions d where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1065 & " " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' "
                ' Builds the per-month union with the same bounds as the ATM variant.
                For mLoop = 1 To pLastMonths
                    tempTable = GetTrnMonthTableName(LastWorkingDate.AddMonths(-1 * mLoop), True)
                    StrSql = StrSql & _
                         " union all " & _
                         " select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                         "isnull(currencycode,'') as currencycode,valuedate  from " & tempTable & " d where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom=" & 1065 & " " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * mLoop)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' "
                Next
                StrSql = StrSql & " ) ab  order by TrnDate desc, entrytime desc "
            End If

            dtTempTrn = OpenDataTable(StrSql, "")
            If dtTempTrn.Rows.Count <> 0 Then
                For Each mRowTrn As DataRow In dtTempTrn.Rows
                    TrnStr = IIf(IsDBNull(mRowTrn("TrnDate")), "", CDate(mRowTrn("TrnDate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("CreditDebit")), "", mRowTrn("CreditDebit")) + Strings.Space(2), 2)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = Strings.Left(IIf(IsDBNull(mRowTrn("Particulars")), "", mRowTrn("Particulars")) + Strings.Space(30), 30)
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("Amount")), 0, CDec(mRowTrn("Amount")).ToString("#0.00"))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("chequenumber")), 0, CDec(mRowTrn("chequenumber")))
                    ValueStr &= TrnStr & Chr(9)
                    TrnStr = IIf(IsDBNull(mRowTrn("currencycode")), 0, mRowTrn("currencycode"))
                    ValueStr &= TrnStr & Chr(9)
                    ' As in the ATM variant, a null value date is written as "0".
                    TrnStr = If(IsDBNull(mRowTrn("valuedate")), "0", CDate(mRowTrn("valuedate")).ToString("dd-MMM-yyyy", usCulture))
                    ValueStr &= TrnStr & "|"
                    CtrlctrlNumber += 1
                    If CtrlctrlNumber >= NumberOfTransactions Then
                        Exit For
                    End If
                Next
            End If
            GetLastFiveCreditCardTransactions = ValueStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastFiveCreditCardTransactions", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same query as GetLastFiveTPTTransactions but returns the raw DataTable,
    ''' unformatted: TrnDate, CreditDebit, particulars, amount, auto, entrytime, chequenumber,
    ''' currencycode and cracno. Only TOP or RowNum in the SQL limits the row count; there is no
    ''' loop cap.
    ''' </summary>
    Public Function GetLastFiveTPTTransactionsTable(ByVal pAcno As Long, Optional ByVal NumberOfTransactions As Long = 5, Optional ByVal pLastMonths As Short = 6) As DataTable
        Dim StrSql As String
        Dim dtTempTrnTotal As New DataTable
        Dim dtTempTrn As New DataTable
        Dim LastWorkingDate As Date
        Dim tempTable As String = ""
        Dim mLoop As Short
        Try

            LastWorkingDate = getBankWorkingDate()

            If (DBType = 2) Then
                'OracleServer
                StrSql = " select TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,0 cracno from  " & _
                         "(select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber,nvl(currencycode,'') as currencycode from DailyTransactions d " & _
                         "where  NVL(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " and TDBatchNumber in " & _
                         " (select t1.tdbatchnumber from dailytransactions t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                         " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                         " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) " & _
                         " union all " & _
                         " select TrnDate,'DR' as CreditDebit, particulars, amount, auto,entrytime,nvl(chequenumber,0) as chequenumber," & _
                        "nvl(currencycode,'') as currencycode from MonthlyTransactions d where NVL(Status,0) = 0 " & _
                        "and Type < 26 and Authorised = 1 " & _
                        "and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                        "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                        & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                        " and TDBatchNumber in " & _
                        " (select t1.tdbatchnumber from dailytransactions t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                        " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                        " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) " & _
                         " order by TrnDate desc, entrytime desc) Ab  Where RowNum <= " & NumberOfTransactions.ToString
            Else
                StrSql = " select top " & NumberOfTransactions.ToString & " TrnDate,CreditDebit,particulars,amount,auto,entrytime,chequenumber,currencycode,cracno  from (" & _
                        "select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                        "isnull(currencycode,'') as currencycode  ,(select top 1 t1.acno from DailyTransactions t1  where t1.TrnDate=d.TrnDate  and t1.tdbatchnumber = d.tdbatchnumber and t1.scrollid = d.scrollid and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  ) cracno " & _
                        " from DailyTransactions d where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                        "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * pLastMonths)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " and TDBatchNumber in " & _
                         " (select t1.tdbatchnumber from dailytransactions t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                         " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                         " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) "
                ' Builds the per-month union members in the same way as
                ' GetLastFiveTPTTransactions.
                For mLoop = 1 To pLastMonths
                    tempTable = GetTrnMonthTableName(LastWorkingDate.AddMonths(-1 * mLoop), True)
                    StrSql = StrSql & _
                         " union all " & _
                         " select TrnDate, 'DR' as CreditDebit, particulars, amount, auto,entrytime,isnull(chequenumber,0) as  chequenumber," & _
                         "isnull(currencycode,'') as currencycode  ,(select top 1 t1.acno from " & tempTable & " t1  where t1.TrnDate=d.TrnDate  and t1.tdbatchnumber = d.tdbatchnumber and t1.scrollid = d.scrollid  and t1.tdbatchnumber = d.tdbatchnumber and t1.scrollid = d.scrollid  and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  ) cracno " & _
                         " from " & tempTable & " d where IsNull(Status,0) = 0 " & _
                         "and Type < 26 and Authorised = 1 and acno = " & pAcno & " and crdr > 3 and VoucherTakenFrom in (" & 1006 & "," & 1003 & ") " & _
                         "and TrnDate between '" & GetDateStringForSQL(LastWorkingDate.AddMonths(-1 * mLoop)) _
                         & "' and '" & GetDateStringForSQL(LastWorkingDate) & "' " & _
                         " and TDBatchNumber in " & _
                         " (select t1.tdbatchnumber from " & tempTable & " t1, IBBeneficiaryAccounts ibf1, IBUserMaster ib, Accounts ac1 " & _
                         " where t1.TrnDate=d.TrnDate and t1.TransactionCode=d.TransactionCode and t1.VoucherTakenFrom=d.VoucherTakenFrom and crdr<4  " & _
                         " and t1.acno=ibf1.AcNo and ibf1.UserId=ib.UserId and ibf1.Acno=ac1.Acno and ib.CustId<>ac1.CustomerNumber ) "
                Next
                StrSql = StrSql & " ) ab "
                StrSql = StrSql & " order by TrnDate desc, entrytime desc "
            End If

            dtTempTrn = OpenDataTable(StrSql, "")
            ' Rows are returned as read, in TrnDate then entrytime descending order.
            Return dtTempTrn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastFiveTPTTransactionsTable", gModuleName)
        End Try
    End Function

End Class
