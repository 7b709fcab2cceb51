' Builds and runs the SQL behind several printed outputs: locker agreements, MT and DD remittance
' advices, stop-payment advices, a head-office extract, and the marking of vouchers as printed.
' Each read method picks a transaction source table from the dates it is given, appends the query
' text to a StringBuilder, and hands it to OpenDataTable. Any exception is rethrown through
' LANVOVEXError, tagged with the method name. The advice methods share one rule for the source
' table: the daily table when the transaction date equals the working date, otherwise the month
' table that GetTrnMonthTableName returns for that date.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Partial Public Class dPRTProcess
    Inherits clsCommon


    ''' <summary>
    ''' Returns one row per locker account in a type range and a number range, joined to its
    ''' account, customer and branch, for agreement printing; accounts with status 9 are excluded.
    ''' </summary>
    Public Function GetAgreementofLockerData(ByVal mFromLockerNo As Integer, ByVal mToLockerNo As Integer, ByVal mFromLockerType As String, ByVal mToLockerType As String) As DataTable
        Dim sql As New Text.StringBuilder
        ' The null function and the concatenation operator differ between Oracle and the other
        ' supported database, so both are chosen from DBType before any SQL is written.
        Dim sIsNull As String = GetIsNullForSQL()
        Dim sCat As String = If(DBType = DataBaseTypeEnum.Oracle, " || ", " + ")
        Try
            sql.Append(" select LA.Acno,LA.LockerType,LA.LockerNumber,LA.Period,bm.name branchName ")
            ' Glues the three residential address lines, city and pin into one Address column with
            ' single spaces between them; each part goes through the null function first, so a
            ' missing part adds an empty piece.
            sql.Append(" ,C.Name," & sIsNull & "(C.REsAddress1,'')" & sCat & "' '" & sCat & sIsNull & "(C.ResAddress2,'')" & sCat & "' '" & sCat & sIsNull & "(ResAddress3,'')" & sCat & "' '" & sCat & sIsNull & "(ResCity,'')" & sCat & "' '" & sCat & sIsNull & "(ResPin,'') Address, ")
            ' Only the first active joint holder is wanted, and Oracle has no TOP, so it limits
            ' with rownum < 2 instead; neither form has an ORDER BY, so the database picks which
            ' joint name is returned.
            Select Case DBType
                Case DataBaseTypeEnum.Oracle
                    sql.Append(" (select name from jointnames where acno=LA.acno and status = 0 and rownum < 2) JointName ")
                Case Else
                    sql.Append(" (select top 1 name from jointnames where acno=LA.acno and status = 0) JointName ")
            End Select
            sql.Append(" from lockeraccount LA  ")
            sql.Append(" inner join Accounts a on La.Acno = A.acno and a.status <> 9 ")
            sql.Append(" inner join customer c on a.customernumber = c.code ")
            sql.Append(" inner join branchmaster bm on LA.branchcode = bm.code ")
            ' Locker types are compared as strings, so BETWEEN uses text ordering; any single
            ' quote in the bounds is doubled so it stays inside the SQL literal.
            sql.Append(" where LA.LockerType between '" & Replace(mFromLockerType, "'", "''") & "' and '" & Replace(mToLockerType, "'", "''") & "'")
            ' Locker numbers are Integers and are appended without quotes; with from 5 and to 10,
            ' lockers 5 through 10 inclusive are returned.
            sql.Append(" and LA.LockerNumber between " & mFromLockerNo & " and " & mToLockerNo)
            Return OpenDataTable(sql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgreementofLockerData", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches the single MT remittance advice for one account and instrument number on one date,
    ''' with the receiving constituent bank and branch names and the issuing branch's mascode.
    ''' </summary>
    Public Function GetMASKMTAdviceData(ByVal mAcNo As Long, ByVal mInstrumentNo As Integer, ByVal trnDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer) As DataTable
        Dim sql As New Text.StringBuilder
        Dim mTrnTableName As String = ""
        Try
            ' The working date's transactions are still in dailytransactions; any earlier date is
            ' read from the month table for trnDate.
            If mWorkingDate = trnDate Then
                mTrnTableName = "dailytransactions"
            Else
                mTrnTableName = GetTrnMonthTableName(trnDate, True)
            End If

            sql.Append(" select tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,tr.InstrumentNumber,d.amount,d.trndate  ")
            ' issuingBankCode comes from a scalar subquery on BranchMaster using mBranchCode,
            ' which does not have to be the branch of the transaction itself.
            sql.Append(" ,cyphercode,tr.favouring,tr.mtacno,tr.remconstituentbranchcode,(select mascode from BranchMaster where code=" & mBranchCode & ") issuingBankCode ")
            sql.Append(" from trnremitdetails tr ")
            sql.Append(" inner join " & mTrnTableName & " d on  d.branchcode = tr.branchcode and d.trndate = tr.trndate ")
            ' Only live, authorised ledger rows match (status 0, authorised 1), and the remit
            ' detail must be subtrcode MT with ismas 1; the other advice methods differ mainly in
            ' these two values.
            sql.Append(" and d.auto = tr.auto and d.acno = tr.acno and d.status = 0 and d.authorised=1 and tr.subtrcode='MT' and tr.ismas = 1 ")
            sql.Append(" and tr.acno = " & mAcNo & " and tr.instrumentnumber=" & mInstrumentNo)
            sql.Append(" and tr.trndate = '" & GetDateStringForSQL(trnDate, False) & "' ")
            ' These are inner joins, so an advice whose constituent branch or bank code has no
            ' master row returns no data at all.
            sql.Append(" inner join ConstituentBranch CBR on tr.remconstituentbranchcode = cbr.CBrCode and tr.remconstituentbankcode = CBR.CBCode ")
            sql.Append(" inner join ConstituentBank CB on tr.remconstituentbankcode = CB.BankCode ")

            Return OpenDataTable(sql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMASKMTAdviceData", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetMASKMTAdviceData but for DD rows with ismas = 2, and it also returns the
    ''' constituent bank's address and its apex bank's name and address.
    ''' </summary>
    Public Function GetDDAIMASKAdviceData(ByVal mAcNo As Long, ByVal mInstrumentNo As Integer, ByVal trnDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer) As DataTable
        Dim sql As New Text.StringBuilder
        Dim mTrnTableName As String = ""
        Try
            If mWorkingDate = trnDate Then
                mTrnTableName = "dailytransactions"
            Else
                mTrnTableName = GetTrnMonthTableName(trnDate, True)
            End If

            sql.Append(" select tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,tr.InstrumentNumber,d.amount,d.trndate  ")
            sql.Append(" ,cyphercode,tr.favouring,tr.mtacno,tr.remconstituentbranchcode,(select mascode from BranchMaster where code=" & mBranchCode & ") issuingBankCode ")
            sql.Append(" ,CB.Address1,CB.Address2,CB.Address3,CB.City,CB.Pin, ")
            sql.Append(" APEX.name AppexBankName,APEX.Address1 AppexAdr1,APEX.Address2 AppexAdr2,APEX.Address3 AppexAdr3,APEX.City AppexCity,APEX.Pin AppexPin ")
            sql.Append(" from trnremitdetails tr ")
            sql.Append(" inner join " & mTrnTableName & " d on  d.branchcode = tr.branchcode and d.trndate = tr.trndate ")
            sql.Append(" and d.auto = tr.auto and d.acno = tr.acno and d.status = 0 and d.authorised=1 and tr.subtrcode='DD' and tr.ismas = 2 ")
            sql.Append(" and tr.acno = " & mAcNo & " and tr.instrumentnumber=" & mInstrumentNo)
            sql.Append(" and tr.trndate = '" & GetDateStringForSQL(trnDate, False) & "' ")
            sql.Append(" inner join ConstituentBranch CBR on tr.remconstituentbranchcode = cbr.CBrCode and tr.remconstituentbankcode = CBR.CBCode ")
            sql.Append(" inner join ConstituentBank CB on tr.remconstituentbankcode = CB.BankCode ")
            ' The apex bank is a left join, so a bank with no ApexBankCode, or an unknown one,
            ' still gives a row, with the Appex columns null.
            sql.Append(" left outer join ConstituentBank APEX on CB.ApexBankCode = APEX.BankCode ")
            Return OpenDataTable(sql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDAIMASKAdviceData", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same DD advice query with ismas = 1, restricted to drafts that also have a cancellation
    ''' entry in remittransaction.
    ''' </summary>
    Public Function GetDDCalcellationMASKAdviceData(ByVal mAcNo As Long, ByVal mInstrumentNo As Integer, ByVal trnDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer) As DataTable
        Dim sql As New Text.StringBuilder
        Dim mTrnTableName As String = ""
        Try
            If mWorkingDate = trnDate Then
                mTrnTableName = "dailytransactions"
            Else
                mTrnTableName = GetTrnMonthTableName(trnDate, True)
            End If

            sql.Append(" select tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,tr.InstrumentNumber,d.amount,d.trndate  ")
            sql.Append(" ,cyphercode,tr.favouring,tr.mtacno,tr.remconstituentbranchcode,(select mascode from BranchMaster where code=" & mBranchCode & ") issuingBankCode ")
            sql.Append(" ,CB.Address1,CB.Address2,CB.Address3,CB.City,CB.Pin, ")
            sql.Append(" APEX.name AppexBankName,APEX.Address1 AppexAdr1,APEX.Address2 AppexAdr2,APEX.Address3 AppexAdr3,APEX.City AppexCity,APEX.Pin AppexPin ")
            sql.Append(" from trnremitdetails tr ")
            sql.Append(" inner join " & mTrnTableName & " d on  d.branchcode = tr.branchcode and d.trndate = tr.trndate ")
            sql.Append(" and d.auto = tr.auto and d.acno = tr.acno and d.status = 0 and d.authorised=1 and tr.subtrcode='DD' and tr.ismas = 1 ")
            sql.Append(" and tr.acno = " & mAcNo & " and tr.instrumentnumber=" & mInstrumentNo)
            sql.Append(" and tr.trndate = '" & GetDateStringForSQL(trnDate, False) & "' ")
            ' The match to remittransaction uses branch, instrument number, alpha series and
            ' instrument date equal to the transaction date. TrnType 2, indicator not 9 and DDBC
            ' 'DD' pick the qualifying record; if none exists the inner join drops the row.
            sql.Append(" inner join remittransaction rm on tr.branchcode = rm.branchcode and tr.instrumentnumber = rm.instrumentnumber and ")
            sql.Append(" tr.trndate = rm.instrumentdate and tr.InstrumentAlpha = rm.InstrumentAlpha and rm.TrnType =  2 and rm.indicator <> 9 and rm.DDBC = 'DD' ")
            sql.Append(" inner join ConstituentBranch CBR on tr.remconstituentbranchcode = cbr.CBrCode and tr.remconstituentbankcode = CBR.CBCode ")
            sql.Append(" inner join ConstituentBank CB on tr.remconstituentbankcode = CB.BankCode ")
            sql.Append(" left outer join ConstituentBank APEX on CB.ApexBankCode = APEX.BankCode ")
            Return OpenDataTable(sql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDCalcellationMASKAdviceData", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds the stop-payment advice data, and issuePaying selects one of two queries: case 1
    ''' starts from the issued draft's transaction, case 2 reads the draftlost record directly.
    ''' </summary>
    Public Function GetDDStopMASKAdviceData(ByVal issuePaying As Int16, ByVal mAcNo As Long, ByVal mInstrumentNo As Integer, ByVal trnDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer) As DataTable
        Dim sql As New Text.StringBuilder
        Dim mTrnTableName As String = ""
        Try
            If mWorkingDate = trnDate Then
                mTrnTableName = "dailytransactions"
            Else
                mTrnTableName = GetTrnMonthTableName(trnDate, True)
            End If
            Select Case issuePaying
                Case 1
                    sql.Append(" select tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,tr.InstrumentNumber,d.amount,d.trndate  ")
                    sql.Append(" ,cyphercode,tr.favouring,tr.mtacno,tr.remconstituentbranchcode,(select mascode from BranchMaster where code=" & mBranchCode & ") issuingBankCode ")
                    sql.Append(" ,CB.Address1,CB.Address2,CB.Address3,CB.City,CB.Pin, ")
                    sql.Append(" APEX.name AppexBankName,APEX.Address1 AppexAdr1,APEX.Address2 AppexAdr2,APEX.Address3 AppexAdr3,APEX.City AppexCity,APEX.Pin AppexPin ")
                    sql.Append(" from trnremitdetails tr ")
                    sql.Append(" inner join " & mTrnTableName & " d on  d.branchcode = tr.branchcode and d.trndate = tr.trndate ")
                    sql.Append(" and d.auto = tr.auto and d.acno = tr.acno and d.status = 0 and d.authorised=1 and tr.subtrcode='DD' and tr.ismas = 1 ")
                    sql.Append(" and tr.acno = " & mAcNo & " and tr.instrumentnumber=" & mInstrumentNo)
                    sql.Append(" and tr.trndate = '" & GetDateStringForSQL(trnDate, False) & "' ")
                    ' Case 1 only returns a draft that has an authorised draftlost entry
                    ' (islostddauthorised 1, DDMTTT 'DD') for the same branch, number, alpha
                    ' series and date.
                    sql.Append(" inner join draftlost rm on tr.branchcode = rm.branchcode and tr.instrumentnumber = rm.instrumentnumber and ")
                    sql.Append(" tr.trndate = rm.transactiondate and tr.InstrumentAlpha = rm.Alphaseries and rm.islostddauthorised=1 and rm.DDMTTT = 'DD' ")
                    sql.Append(" inner join ConstituentBranch CBR on tr.remconstituentbranchcode = cbr.CBrCode and tr.remconstituentbankcode = CBR.CBCode ")
                    sql.Append(" inner join ConstituentBank CB on tr.remconstituentbankcode = CB.BankCode ")
                    sql.Append(" left outer join ConstituentBank APEX on CB.ApexBankCode = APEX.BankCode ")
                Case 2
                    ' Case 2 aliases draftlost columns to the names case 1 returns (acno, trndate,
                    ' mtacno, remconstituentbranchcode), so a caller can read both results by the
                    ' same column names. draftcode fills both acno and mtacno.
                    sql.Append(" select tr.draftcode acno ,CB.Name BankName,CBR.mascode,tr.BranchName,tr.InstrumentNumber,tr.amount,tr.transactiondate trndate, ")
                    sql.Append(" tr.favouring,tr.draftcode mtacno,tr.lostbranchcode remconstituentbranchcode,(select mascode from BranchMaster where code=" & mBranchCode & ") issuingBankCode,")
                    sql.Append(" CB.Address1,CB.Address2,CB.Address3,CB.City,CB.Pin ")
                    sql.Append(" from draftlost tr ")
                    ' Both joins are left outer here, so a lost-draft row with no matching
                    ' constituent bank or branch is still returned, with those columns null.
                    sql.Append(" left outer join ConstituentBank CB on tr.refno = CB.BankCode ")
                    sql.Append(" left outer join ConstituentBranch CBR on tr.lostbranchcode = cbr.CBrCode and  tr.refno= CBR.CBCode ")
                    sql.Append(" where tr.draftcode = " & mAcNo & " and tr.instrumentnumber=" & mInstrumentNo)
                    sql.Append(" and tr.transactiondate = '" & GetDateStringForSQL(trnDate, False) & "' ")
            End Select
            Return OpenDataTable(sql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDStopMASKAdviceData", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists HO and DD remittance rows posted to one GL account, for a single date (mHoExtDt) or
    ''' for a date range. When scheduleTypePrint is 1 it also adds schedule-type details and the
    ''' schedule, branch and amount filters.
    ''' </summary>
    Public Function GetHoExtract(ByVal mHoExtDt As Date, ByVal GLAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, Optional ByVal scheduleTypePrint As Short = 0, Optional ByVal scheduleType As Short = 0, Optional ByVal fromBranchCode As Integer = 0, Optional ByVal toBranchCode As Integer = 0, Optional ByVal fromAmount As Decimal = 0, Optional ByVal toAmount As Decimal = 0, Optional ByVal toScheduleType As Short = 0, Optional ByVal fromDate As Date = Nothing, Optional ByVal toDate As Date = Nothing) As DataTable
        Dim sql As New Text.StringBuilder
        Dim sourceTable As String = ""
        Try
            ' A Date parameter left unset is Date.MinValue, so a caller uses the fromDate/toDate
            ' range by passing MinValue as mHoExtDt.
            If mHoExtDt > Date.MinValue Then
                If mHoExtDt = mWorkingDate Then
                    sourceTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions)"
                Else
                    sourceTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from " & GetTrnMonthTableName(mHoExtDt, True) & " )"
                End If
            Else
                ' For example, with a working date of 5 April: a 3–20 March range of the same year
                ' reads March's month table; a range ending on 5 April takes the final branch.
                ' That branch unions today's daily rows with monthlytransactions limited to the
                ' range.
                If fromDate = mWorkingDate AndAlso toDate = mWorkingDate Then
                    sourceTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions)"
                ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate.Year = mWorkingDate.Year AndAlso toDate <> mWorkingDate Then
                    sourceTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from " & GetTrnMonthTableName(fromDate, True) & " )"
                ElseIf fromDate <> toDate AndAlso toDate <> mWorkingDate Then
                    sourceTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytransactions where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "')"
                Else
                    sourceTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions union "
                    sourceTable &= "select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytransactions where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "')"
                End If
            End If

            sql.Append(" select a.acno,c.name,a.rembranchcode,BM.Name remitBranchNm,a.advicenumber,a.advicedate,a.schedulenumber,a.favouring,b.crdr, b.amount ")
            If scheduleTypePrint = 1 Then
                sql.Append(" ,STM.Code ScheduleCode,STM.AlphaCode as ScheduleAlhaCode,STM.Description ScheduleDescr ")
                ' ORGRESP is BOTH when any ORG flag and any RESP flag is set, ORG or RESP when
                ' only one side is, and null when neither is.
                sql.Append(" ,case when ((ORGDR =1 or ORGCR=1) and (RESPDR =1 or RESPCR=1)) then 'BOTH' when (ORGDR =1 or ORGCR=1) then 'ORG' when (RESPDR =1 or RESPCR=1) then 'RESP' end ORGRESP ")
            End If
            ' Every source subquery exposes the same eight columns, so this join and the later
            ' filters on b work whichever source was chosen.
            sql.Append(" from trnremitdetails a RIGHT OUTER JOIN " & sourceTable & " b ")
            sql.Append(" ON a.Auto=b.Auto AND a.TrnDate=b.TrnDate AND a.branchcode=b.branchcode ")
            sql.Append(" left outer join BranchMaster BM on a.rembranchcode=BM.Code ")
            If scheduleTypePrint = 1 Then
                sql.Append(" left outer join ScheduleTypeMst STM on a.scheduleType = STM.AlphaCode ")
            End If
            sql.Append(" , accounts c ")
            ' Conditions on a and c sit in the WHERE clause, so ledger rows with no matching remit
            ' detail or account are dropped despite the outer join.
            sql.Append(" Where a.acno = c.acno and " & GetIsNullForSQL() & "(b.status,0) <>9 and b.authorised =1 ")
            ' The head-office branch sees every branch's rows; any other branch is limited to its
            ' own.
            If mBranchCode <> HOBRANCHCODE Then
                sql.Append(" and a.branchcode = " & mBranchCode)
            End If
            If scheduleTypePrint = 1 Then
                sql.Append(" and STM.Code between " & scheduleType & " and " & toScheduleType)
                ' The remitting-branch filter is applied only when both bounds are positive; the
                ' amount filter is applied when either bound is positive.
                If fromBranchCode > 0 AndAlso toBranchCode > 0 Then
                    sql.Append(" and a.rembranchcode between " & fromBranchCode & " and " & toBranchCode)
                End If

                If fromAmount > 0 OrElse toAmount > 0 Then
                    sql.Append(" and b.amount between " & fromAmount & " and " & toAmount)
                End If
            End If
            sql.Append(" and (upper(a.subtrcode)='HO' or upper(a.subtrcode)='DD') and a.acno = " & GLAcNo)
            If mHoExtDt > Date.MinValue Then
                sql.Append(" and b.trndate = '" & GetDateStringForSQL(mHoExtDt, False) & "'")
            Else
                sql.Append(" and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
            End If
            ' With bank nature 20 the rows are grouped by branch before account; otherwise they
            ' are ordered by account alone.
            If getBankNature() = 20 Then
                sql.Append(" Order By b.branchcode,b.Acno")
            Else
                sql.Append(" Order By b.Acno")
            End If
            Return OpenDataTable(sql.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHoExtract", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets PrintVoucher to 1 on the given vouchers for one date, in the daily table for the
    ''' working date or in the month table for an earlier pDate.
    ''' </summary>
    Public Function MarkVoucherPrint(ByVal WorkingDate As Date, ByVal pDate As Date, ByVal pList As String)
        Dim tableName As String
        Try
            tableName = "DailyTransactions"
            If pDate < WorkingDate Then
                tableName = GetTrnMonthTableName(pDate, True)
            End If
            ' The auto list goes through ToNumericInList first, so only parsed whole numbers reach
            ' the IN clause; the statement is run with 180 passed as the timeout argument.
            ExecuteQuery("Update " & tableName & " set PrintVoucher = 1 where auto in (" & ToNumericInList(pList) & ") and TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False)) & "'", True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkVoucherPrint", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Splits a comma-separated list, parses each trimmed part as a Long in the invariant culture,
    ''' and rejoins the values; for example " 12, 7" becomes "12,7". Duplicates are kept.
    ''' </summary>
    Private Shared Function ToNumericInList(ByVal pList As String) As String
        Dim items As New List(Of String)
        ' Nothing, an empty string or a trailing comma gives an empty part, which fails to parse,
        ' so ArgumentException is thrown and no update runs.
        For Each part As String In If(pList, "").Split(","c)
            Dim value As Long
            If Not Long.TryParse(part.Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid voucher number in list.", "pList")
            End If
            items.Add(value.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", items.ToArray())
    End Function

End Class
