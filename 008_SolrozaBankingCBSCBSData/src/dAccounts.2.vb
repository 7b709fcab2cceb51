' Builds SQL text that reads account rows for the partial dAccounts class: accounts of one type
' and branch, accounts joined with their account master data for charge runs, accounts eligible
' for mobile banking charges, and account or deposit lists over type, branch and number ranges.
' Each public method assembles its statement in a StringBuilder or string, passes it with the
' TableName constant to OpenDataTable, and returns the resulting DataTable. Many optional
' arguments add a clause only when given a non-default value. Any exception goes to LANVOVEXError
' with the method name and gModuleName, and whatever that returns is thrown. BuildInList turns
' comma-separated caller lists into SQL IN lists for the charge and deposit queries.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dAccounts
    Inherits DataCommon

#Region "Module Constants"
    ''' <summary>
    ''' Passed as the table name argument to every OpenDataTable call in this file.
    ''' </summary>
    Private Const TableName As String = "Accounts"
    ''' <summary>
    ''' Module name handed to LANVOVEXError by every catch block here, alongside the failing
    ''' method's name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccounts"
#End Region

    ''' <summary>
    ''' Returns every accounts row of one account type and branch whose status is not 9, using the
    ''' column list that dbHelper.GetSelectQuery produces for the accounts table.
    ''' </summary>
    Public Function GetRangeOfRecords(ByVal pAcType As Integer, ByVal pBrCode As Integer) As DataTable
        Try
            Dim strQuery As String = dbHelper.GetSelectQuery("accounts") & " where AcType =" & pAcType & _
                " and branchcode = " & pBrCode & " and status <> 9 "
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            ' The original exception is not rethrown directly; the object LANVOVEXError returns
            ' for it is thrown instead.
            Throw LANVOVEXError(ex, "GetRangeOfRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the account list for charge runs by joining accounts to accountmaster and then
    ''' narrowing it one optional filter at a time. The query has no WHERE clause, so each later "
    ''' and ..." extends the ON condition of the most recent inner join, which filters the same way
    ''' for inner joins. Rows are ordered by account number.
    ''' </summary>
    Public Function GetRangeOfRecordsForAcMst(ByVal pAcType As Integer, ByVal pBrCode As Integer, _
    Optional ByVal pAcno As Double = 0, Optional ByVal pCheckTrn As Boolean = False, _
    Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing, _
    Optional ByVal pFreeMonthsForChg As Short = 0, Optional ByVal blnAcInOperative As Boolean = False, Optional ByVal pForNPAcharges As Boolean = False, Optional ByVal pDoNotCalcForStaff As Boolean = False, _
    Optional ByVal pCustomerBasetype As String = "", _
    Optional ByVal pIsYearlyFolio As Boolean = False, Optional ByVal pFinYearDate As Date = Nothing) As DataTable

        Dim oRs As DataTable

        Dim strTrnTable As String
        Dim sbQuery As New System.Text.StringBuilder()

        Dim dtmSysDate As Object

        Dim strQuery As String
        Try
            If pIsYearlyFolio Then
                ' YearlyFolio adds two correlated counts for each account, one over
                ' dailytransactions and one over monthlytrnview, both between pFinYearDate and
                ' pEndDate with the same crdr, status and type conditions. IsNull-style wrapping
                ' turns a missing count into 0 before the two are added.
                strQuery = " (Select " & GetIsNullForSQL & "(count(*),0) as YearlyFolio  from dailytransactions m where  m.acno = a.acno and  m.TrnDate between  '" & _
                pFinYearDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                "'  and m.crdr >=  " & 4 & _
                " and m.status = 0 and m.type < 26  and m.type <> 15)  "

                strQuery = strQuery + " + (Select " & GetIsNullForSQL & "(count(*),0) as YearlyFolio  from monthlytrnview m where  m.acno = a.acno and  m.TrnDate between  '" & _
                pFinYearDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                      "'  and m.crdr >=  " & 4 & _
                " and m.status = 0 and m.type < 26  and m.type <> 15) as YearlyFolio "

                sbQuery.Append(" Select a.name,a.openingdate, " & dbHelper.GetFieldNames("AccountMaster", "b") & "," & strQuery & " from accounts a" & _
                  " Inner Join accountmaster b  on a.acno =b.acno and a.AcType =" & pAcType & " and a.branchcode = " & pBrCode & " and status <> 9  ")
            Else

                ' When yearly folios are not wanted, the column is still returned as a constant 0,
                ' so callers see the same columns either way.
                sbQuery.Append(" Select a.name,a.openingdate, " & dbHelper.GetFieldNames("AccountMaster", "b") & " ,0 as YearlyFolio from accounts a" & _
                  " Inner Join accountmaster b  on a.acno =b.acno and a.AcType =" & pAcType & " and a.branchcode = " & pBrCode & " and status <> 9  ")

            End If

            ' A zero pAcno means all accounts of the type and branch; any other value restricts
            ' the result to that single account.
            If pAcno = 0 Then
            Else
                sbQuery.Append(" and a.acno = " & pAcno)
            End If
            If pCheckTrn Then
                ' When both dates fall in the same month of the same year, the month table for
                ' pStDate is read; otherwise the combined MonthlyTransactions covers the range.
                If Month(pStDate) = Month(pEndDate) AndAlso Year(pStDate) = Year(pEndDate) Then
                    strTrnTable = GetTrnMonthTableName(pStDate, True)
                Else
                    strTrnTable = "MonthlyTransactions"
                End If

                ' Only accounts with at least one matching transaction between pStDate and
                ' pEndDate are kept. Both dates are inclusive because BETWEEN is used.
                sbQuery.Append(" and a.acno in (select acno from " & strTrnTable & " where status = 0 and type < 26 and " & _
                "type not in(13,14,15,16,17,20,21)  and TrnDate between  '" & _
                GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "')")

            End If

            If Not IsDateNull(pEndDate) Then
                ' Keeps accounts opened strictly before pEndDate, plus accounts with no opening
                ' date.
                sbQuery.Append(" and (a.openingdate IS NULL OR a.openingdate < '" & GetDateStringForSQL(pEndDate, False) & "') ")
            End If

            ' Skips accounts still inside their free period, counted back from the branch working
            ' date. For example, with pFreeMonthsForChg = 3 and a working date of 15 June, only
            ' accounts opened before 15 March (or with no opening date) remain.
            If pFreeMonthsForChg > 0 Then
                dtmSysDate = GetWorkingDate(pBrCode)
                'Instead to fetch monthly query use plsql date add months and insert parameter inside a system date
                If DBType = DataBaseTypeEnum.Oracle Then
                    sbQuery.Append(" and ( a.openingdate IS NULL OR a.openingdate < Add_Months('" & _
                    GetDateStringForSQL(CDate(dtmSysDate), False) & "' ,-" & CInt(pFreeMonthsForChg) & "))")
                Else
                    sbQuery.Append(" and ( a.openingdate IS NULL OR a.openingdate < DATEADD(m,-" & CInt(pFreeMonthsForChg) & ",'" & GetDateStringForSQL(CDate(dtmSysDate), False) & "') )")
                End If
            End If

            If blnAcInOperative Then
                ' Keeps only accounts whose status is 2.
                sbQuery.Append(" and a.Status = " & 2)
            End If
            If pForNPAcharges Then
                ' A null NPACode counts as 0, so such accounts are excluded when this filter is
                ' on.
                sbQuery.Append(" and " & GetIsNullForSQL() & "(b.NPACode,0) > 1")
            End If
            If pDoNotCalcForStaff Then
                ' Adds a join to Customer under alias c, which drops customers whose staff flag is
                ' set and keeps those with a null or 0 flag.
                sbQuery.Append(" inner join Customer c on a.customernumber=c.code and (c.staff is null or c.staff=0) ")
            End If

            ' The Customer join is added here only when the staff join above has not already added
            ' it, so alias c is never joined twice. When it already exists, the basetype condition
            ' just extends that join's ON clause.
            If pCustomerBasetype.ToString.Trim <> "" And pDoNotCalcForStaff <> True Then
                sbQuery.Append(" inner join Customer c on a.customernumber=c.code and c.basetype in (" & BuildInList(pCustomerBasetype) & ")")
            ElseIf pCustomerBasetype.ToString.Trim <> "" And pDoNotCalcForStaff = True Then
                sbQuery.Append(" and c.basetype in (" & BuildInList(pCustomerBasetype) & ")")
            End If

            sbQuery.Append(" order by a.acno")

            oRs = OpenDataTable(sbQuery.ToString, TableName, True)

            Return oRs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecordsForAcMst", gModuleName, True)
        Finally
            ' Runs on success and failure alike. The returned DataTable has already been built by
            ' the time it runs, so clearing the builder does not touch the result.
            If sbQuery IsNot Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
            dtmSysDate = Nothing
        End Try
    End Function

    ' For if mob charges skipped for account in the Skipcharges table
    Public Function GetRangeOfRecordsForMobileBankCharges(ByVal pAcType As Integer, ByVal pBrCode As Integer, _
    Optional ByVal pAcno As Double = 0, Optional ByVal pCheckTrn As Boolean = False, _
    Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing, _
    Optional ByVal pFreeMonthsForChg As Short = 0) As DataTable

        ' Mirrors the account master query above but fixes the Customer join, which requires a
        ' customer status other than 9 and WAPAllowed = 1, and always removes accounts listed in
        ' skipcharges.
        Dim strTrnTable As String
        Dim sbQuery As New System.Text.StringBuilder()
        Dim dtmSysDate As Object

        Try
            sbQuery.Append(" Select a.name,a.openingdate," & dbHelper.GetFieldNames("AccountMaster", "b") & " from accounts a" & _
              " Inner Join accountmaster b on a.acno =b.acno  and AcType =" & pAcType & _
                " and a.branchcode = " & pBrCode & " and a.status <> 9 " & _
                " Inner Join customer c on c.code=a.customernumber and c.status <> 9 and c.WAPAllowed=1 ")

            ' Unlike the account master query, only a positive pAcno filters, so zero or a
            ' negative value returns every account.
            If pAcno > 0 Then
                sbQuery.Append(" and a.acno = " & pAcno)
            End If

            If pCheckTrn Then
                ' Picks a single month table when both dates fall in the same month and year, for
                ' example 3 May to 28 May; a range such as 25 May to 2 June reads
                ' MonthlyTransactions.
                If Month(pStDate) = Month(pEndDate) AndAlso Year(pStDate) = Year(pEndDate) Then
                    strTrnTable = GetTrnMonthTableName(pStDate, True)
                Else
                    strTrnTable = "MonthlyTransactions"
                End If

                sbQuery.Append(" and a.acno in (select acno from " & strTrnTable & " where status = 0 and type < 26 and " & _
                "type not in(13,14,15,16,17,20,21)  and TrnDate between  '" & _
                GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "')")

            End If


            If pFreeMonthsForChg > 0 Then
                dtmSysDate = GetWorkingDate(pBrCode)
                'Instead to fetch monthly query use plsql date add months and insert parameter inside a system date
                If DBType = DataBaseTypeEnum.Oracle Then
                    sbQuery.Append(" and ( a.openingdate IS NULL OR a.openingdate < Add_Months('" & _
                    GetDateStringForSQL(CDate(dtmSysDate), False) & "' ,-" & CInt(pFreeMonthsForChg) & "))")
                Else
                    sbQuery.Append(" and ( a.openingdate IS NULL OR a.openingdate < DATEADD(m,-" & CInt(pFreeMonthsForChg) & ",'" & GetDateStringForSQL(CDate(dtmSysDate), False) & "') )")
                End If
            End If

            'Skipcharge
            sbQuery.Append(" and a.acno not in(select acno from skipcharges where " & GetIsNullForSQL() & "(MobCharges,0) = 1 and " & _
            GetIsNullForSQL() & "(Status,0)<> 9)")

            sbQuery.Append(" order by a.acno ")
            Return OpenDataTable(sbQuery.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecordsForMobileBankCharges", gModuleName, True)
        Finally
            If sbQuery IsNot Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
            dtmSysDate = Nothing
        End Try

    End Function

    ' Function returns the list of Accounts within the given account type and branch ranges
    Public Function GetListByAcType(ByVal plngAcType As Integer, ByVal plngToAcType As Integer, _
    ByVal plngFrBranch As Integer, ByVal plngToBranch As Integer, Optional ByVal pdblFromAcNo As Double = 0, _
    Optional ByVal pdblToAcNo As Double = 0, Optional ByVal pCurrencyCode As String = "") As DataTable

        Dim sbQuery As New StringBuilder

        Try

            ' Account type and branch limits are inclusive ranges; passing the same value for both
            ' ends selects one type or one branch.
            sbQuery.Append("select AcNo,AcType,BranchCode,Name,CurrencyCode" & _
                           " from accounts where status <> 9 and actype between " & plngAcType & _
                           " and  " & plngToAcType & " and branchcode between " & plngFrBranch & _
                           " and " & plngToBranch)

            ' The account number range applies once either bound is nonzero, and both bounds are
            ' used as given. For example, from 100 with to 0 produces BETWEEN 100 AND 0, which
            ' matches no rows.
            If pdblFromAcNo = 0 And pdblToAcNo = 0 Then
            Else

                sbQuery.Append(" and AcNo between " & pdblFromAcNo & " and " & pdblToAcNo)
            End If

            If pCurrencyCode <> "" Then
                ' Both sides are upper-cased, so the currency match ignores case, and any single
                ' quotes in the code are doubled inside the literal.
                sbQuery.Append(" and UPPER(currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
            End If

            Return OpenDataTable(sbQuery.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcType", gModuleName, True)
        Finally
            If sbQuery IsNot Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
        End Try

    End Function

    ' Function returns the list of Fixed Deposit Accounts
    Public Function GetListByAcTypeFordeposit(ByVal plngAcType As Integer, ByVal plngToAcType As Integer, _
    ByVal plngFrBranch As Integer, ByVal plngToBranch As Integer, Optional ByVal pdblFromAcNo As Double = 0, _
    Optional ByVal pdblToAcNo As Double = 0, Optional ByVal pCurrencyCode As String = "", _
    Optional ByVal pFDIntFreq As String = "9", Optional ByVal dtEndDate As Date = Nothing, Optional pIsTDSRateDirect As Boolean = False, Optional ByVal pIsIncludeFiscal As Boolean = False, Optional pYarEndDate As Object = Nothing) As DataTable

        ' Without an end date, lists deposit accounts joined to depositmaster on account, scheme
        ' and branch. With an end date, it also joins customer and income tax rate data and keeps
        ' only deposits whose provisioning and deposit dates fall before that date.
        Dim sbQuery As StringBuilder = New StringBuilder

        Try
            ' Date is a value type, so IsNothing is False for it. An omitted dtEndDate arrives as
            ' Date.MinValue, and the second test is what detects it.
            If IsNothing(dtEndDate) OrElse dtEndDate = Date.MinValue Then
                If pIsTDSRateDirect Then
                    ' Including d.depositnumber makes DISTINCT yield one row per deposit instead
                    ' of one per account.
                    sbQuery.Append("select distinct a.AcNo,a.AcType,a.BranchCode,a.Name,a.CurrencyCode,d.depositnumber,a.customernumber," & _
                                   GetIsNullForSQL() & "(d.ITCode,0) as ITCode from accounts a inner join depositmaster d " & _
                                                       " on A.Acno=D.Acno And a.actype=d.scheme and a.BranchCode=d.BranchCode where  A.status <> 9 And D.status<>9" & _
                                                       " and a.actype between " & plngAcType & _
                                                       " and  " & plngToAcType & " and a.branchcode between " & plngFrBranch & _
                                                       " and " & plngToBranch)

                Else
                    sbQuery.Append("select distinct a.AcNo,a.AcType,a.BranchCode,a.Name,a.CurrencyCode,a.customernumber," & _
                                   GetIsNullForSQL() & "(d.ITCode,0) as ITCode from accounts a inner join depositmaster d " & _
                                                       " on A.Acno=D.Acno And a.actype=d.scheme and a.BranchCode=d.BranchCode where  A.status <> 9 And D.status<>9" & _
                                                       " and a.actype between " & plngAcType & _
                                                       " and  " & plngToAcType & " and a.branchcode between " & plngFrBranch & _
                                                       " and " & plngToBranch)

                End If

                If pdblFromAcNo = 0 And pdblToAcNo = 0 Then
                Else

                    sbQuery.Append(" and a.AcNo between " & pdblFromAcNo & " and " & pdblToAcNo)
                End If

                If pCurrencyCode <> "" Then
                    sbQuery.Append(" and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
                End If

                ' "9" means any interest frequency. CDbl throws for non-numeric text, which the
                ' catch block wraps, and the value is inserted unquoted.
                If CDbl(pFDIntFreq) <> 9 Then
                    sbQuery.Append(" and d.interestfrequency = " & pFDIntFreq)
                End If
                sbQuery.Append(" order by a.acno")
            Else

                ' ITcode and TDSGroup come from the customer here, rather than from depositmaster
                ' as in the undated branch.
                sbQuery.Append("select a.AcNo,a.AcType,a.BranchCode,a.Name,a.CurrencyCode,a.customernumber ," & _
                          GetIsNullForSQL() & "(c.itcode,0) as ITcode," & _
                          GetIsNullForSQL() & "(c.tdsgroup,0) as TDSGroup,d.DepositNumber," & _
                          GetIsNullForSQL() & "(i.ItaxRate,0) as ItaxRate," & _
                          GetIsNullForSQL() & "(i.limit,0) as limit ")
                If pIsIncludeFiscal Then
                    ' FiscalAmount sums fiscalamount over the same customer's deposits in the same
                    ' branch, for account types flagged calculatetds = 1, counting deposits still
                    ' open or closed no later than pYarEndDate. CDate fails if pYarEndDate cannot
                    ' be converted. The inner d alias hides the outer one inside this subquery.
                    sbQuery.Append(", (select " & GetIsNullForSQL() & "(sum(fiscalamount),0) FiscalAmount from depositmaster d,accounts s,accounttype t  where D.ACNO=s.ACNO AND  s.customernumber= c.code and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or (dateofdeposit is null and depositdate>='01-jul-1995'))  and ((d.status=9 and d.closingdate <= '" & GetDateStringForSQL(CDate(pYarEndDate), False) & "') or d.status<>9)  and s.actype = t.code and s.currencycode= t.currencycode and t.calculatetds = 1  and s.branchcode = a.BranchCode and s.branchcode = d.branchcode ) FiscalAmount ")

                    ' Counts the same customer's deposits in this branch whose YearlyTax is
                    ' nonzero, with null treated as 0.
                    sbQuery.Append(" ,(select Count(*) as total from depositmaster d, accounts s where d.Acno=s.Acno and d.BranchCode =s.BranchCode and s.CustomerNumber =c.code and s.BranchCode =a.BranchCode and " & GetIsNullForSQL() & "(d.YearlyTax,0) <> 0 ) Yearlytaxtotal ")
                End If
                sbQuery.Append("from accounts a inner join depositmaster d " & _
                                       " on A.Acno=D.Acno inner join " & _
                               " customer c " & _
                               " on a.CustomerNumber =c.Code ")
                ' These conditions extend the customer join's ON clause. The left outer join keeps
                ' deposits that have no rate pattern ending after dtEndDate, and their ItaxRate
                ' and limit then read 0.
                sbQuery.Append("And a.actype=d.scheme and a.BranchCode=d.BranchCode" & _
                               " left outer join ITaxRatePattern i " & _
                               "on c.ITCode=i.ITAXno " & _
                                "and i.EndingDate" & vbTab & " > " & "'" & dtEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                               " where  A.status <> 9 And D.status<>9 ")

                sbQuery.Append("and a.actype between " & plngAcType & " and " & plngToAcType)
                sbQuery.Append(" and a.branchcode between " & plngFrBranch & " and " & plngToBranch)
                If pdblFromAcNo = 0 And pdblToAcNo = 0 Then
                Else

                    sbQuery.Append(" and a.AcNo between " & pdblFromAcNo & " and " & pdblToAcNo)
                End If


                ' Unlike the undated branch, this currency filter is always added, so the dated
                ' path always restricts to one currency code.
                sbQuery.Append(" and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
                ' Keeps deposits provisioned before dtEndDate, excluding those whose provision
                ' date, provision due date and maturity date are all equal. Example: a deposit
                ' with all three dates the same is dropped, while one provisioned earlier than its
                ' due date stays.
                sbQuery.Append(" and ProvisionDate <'" & dtEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                               " and ProvisionDate is not null and " & _
                               " not ((provisiondate = ProvisionDueDate)")
                sbQuery.Append(" and (ProvisiondueDate = MaturityDate )) and ProvisionDate is not null and depositdate < '" & dtEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "'")

                ' Here a list is accepted: "1, 3" becomes "in (1,3)", and "9" or blank leaves the
                ' frequency unfiltered.
                If Not pFDIntFreq.Trim = "9" AndAlso Not pFDIntFreq.Trim = "" Then
                    sbQuery.Append(" and d.interestfrequency in (" & BuildInList(pFDIntFreq) & ")")
                End If
                sbQuery.Append(" order by a.acno ")
            End If

            Return OpenDataTable(sbQuery.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcTypeFordeposit", gModuleName, True)
        Finally
            If sbQuery IsNot Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas and trims each item. Items wrapped in single quotes stay quoted, with inner
    ''' quotes doubled; items that parse as invariant-culture numbers pass through unchanged.
    ''' Example: "'SB', 2" becomes "'SB',2".
    ''' </summary>
    Private Shared Function BuildInList(ByVal pValues As String) As String
        Dim lstItems As New System.Collections.Generic.List(Of String)
        For Each strItem As String In pValues.Split(","c)
            Dim strValue As String = strItem.Trim()
            Dim dblValue As Double
            If strValue.Length >= 2 AndAlso strValue.StartsWith("'") AndAlso strValue.EndsWith("'") Then
                lstItems.Add("'" & strValue.Substring(1, strValue.Length - 2).Replace("'", "''") & "'")
            ElseIf Double.TryParse(strValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, dblValue) Then
                lstItems.Add(strValue)
            Else
                ' Anything else, including an empty item such as the middle of "1,,2" or a lone
                ' quote, stops the build. The exception then reaches the caller's catch block and
                ' is wrapped there.
                Throw New ArgumentException("Invalid list value: " & strValue)
            End If
        Next
        Return String.Join(",", lstItems.ToArray())
    End Function
End Class
