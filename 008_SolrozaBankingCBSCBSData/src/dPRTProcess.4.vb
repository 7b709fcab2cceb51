' Builds SQL text for banking advice and notice reports and runs it through OpenDataTable,
' returning a DataTable named by the inherited TableName. The reports cover stop-payment
' reversals, limit and drawing-power excesses, insurance renewals, limit document expiry, deposit
' maturities and general transaction advices. Each method has the same shape: a fixed column list,
' optional region-date lookup columns, joins across accounts, customer and accounttype, and then
' range filters built from its parameters. Dialect-specific pieces come from the inherited
' GetIsNullForSQL and GetDateStringForSQL helpers. Every failure is wrapped by LANVOVEXError with
' the method name and gModuleName and rethrown.
#Region "Imports"

Imports System.Data.OracleClient
Imports Solroza.Banking.Framework.ApplicationServer.ClientServices
Imports Solroza.Banking.Framework.DataAccess
Imports Solroza.Banking.Framework.CBS.Enums
#End Region


Partial Public Class dPRTProcess
    Inherits clsCommon

#Region "Private Variables"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Lists stop-payment records for a range of accounts or customers. CustInd "A", in any case,
    ''' filters on account number; any other value filters on customer code. When intprt is 27 the
    ''' date range is tested against StoppayDate; otherwise it is tested against ReversalDate.
    ''' </summary>
    Public Function GetStopPayRevAdv(ByRef CustInd As Object, ByRef StAcno As Double, ByRef EndAcno As Double, ByRef StDate As Object, ByRef EndDate As Object, ByRef WorkingDate As Object, Optional ByRef intprt As Short = 0, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim strSql As String
        Try

            ' Unqualified columns such as ChequeNumber and ReversalSupervisor resolve to whichever
            ' joined table holds them. Renaming a column in stoppayment or the other tables
            ' changes what these names bind to.
            strSql = "select a.branchcode,cs.auto," &
            "a.acno,c.name,c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin," &
            "c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin," &
            " t.AlphaCode, t.AccountName ,ReversalSupervisor," &
            "a.CurrencyCode, ChequeAlpha , ChequeNumber, Pages, InstructionDate, StoppayDate, " &
            "StoppayTime, Amount, Favouring , PaidInd, cs.Status, cs.Operator, ReversalDate, ReversalTime, ReversalOperator ,cs.StoppayRemarks "

            ' When mShowSecondDate is set, each O-column is a scalar subquery that maps the
            ' English date to its RegionDateMst equivalent. It yields null where no mapping row
            ' exists.
            If mShowSecondDate = True Then
                strSql = strSql & " , (Select RegionDate From RegionDateMst where EnglishDate = InstructionDate) as OInstructionDate " &
                 " , (Select RegionDate From RegionDateMst where EnglishDate = StoppayDate) as OStoppayDate " &
                  " , (Select RegionDate From RegionDateMst where EnglishDate = ReversalDate) as OReversalDate "

            Else
                ' Empty-string columns keep the same three column names as the region-date branch,
                ' so the result has the same shape whichever branch runs.
                strSql = strSql & " , '' as OInstructionDate" &
                 " , '' as OStoppayDate" &
                  ", '' as OReversalDate"

            End If

            ' BETWEEN is inclusive on both ends; for example, CustInd "a" with 100 and 200 gives
            ' "a.acno Between 100 and 200", and both 100 and 200 match. Accounts with status 9 are
            ' excluded, and a null status counts as 0 and is kept. StDate and EndDate go through
            ' CDate, so they must hold values that convert to dates.
            strSql = strSql & " from accounts a, customer c ,accounttype t,stoppayment cs " &
            "Where cs.Acno = a.Acno And a.CustomerNumber = c.Code And a.AcType = t.Code" &
            " and UPPER(t.currencycode) = UPPER(a.currencycode) and " &
            IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno &
            " and " & IIf(intprt = 27, "StoppayDate", "ReversalDate") & " between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(EndDate), False) & "' and " & GetIsNullForSQL() & "(a.status,0) <> 9 order by a.acno "

            ' Runs the assembled SQL and returns the rows as a DataTable named TableName.
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            ' Wraps any failure, including a CDate conversion error, with this method's name and
            ' rethrows it.
            Throw LANVOVEXError(ex, "GetStopPayRevAdv", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Finds loan accounts of base type 4 whose absolute clear balance is above either their total
    ''' sanctioned limit or their total drawing power.
    ''' </summary>
    Public Function GetLmtDPExcessAdv(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date) As DataTable
        Dim strSql As String
        Try

            ' The derived table l sums the active limits per account. For example, limits of 50000
            ' and 30000 with drawing powers of 40000 and 20000 give a limit of 80000 and a dp of
            ' 60000. A clear balance of -65000 has an absolute value of 65000, which is above the
            ' dp of 60000, so the account is listed. Because l is an inner join, accounts with no
            ' active limit row are dropped. With no ORDER BY, row order is left to the database.
            strSql = "select a.branchcode,am.acno,c.name,c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.resPhone1,c.resphone2," &
                "c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin, t.AlphaCode , t.AccountName, " &
                "CLearBalance, PendingClg, l.dp, l.Limit, a.CurrencyCode" &
                " from accountmaster am,accounts a, customer c ,accounttype t, " &
                "(select acno,sum(drawingpower) as dp, sum(amount) as limit from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 group by acno ) l " &
                "Where am.Acno = a.Acno And a.CustomerNumber = c.Code and UPPER(a.currencycode) = UPPER(t.currencycode) " &
                "and a.actype = t.code and a.acno =l.acno and a.basetype=4 and " & _
                IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & _
                " and (abs(clearbalance) > l.limit or abs(clearbalance) > l.dp) "

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLmtDPExcessAdv", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists insurance policies whose RenewalDate falls in the date range. Each row carries the
    ''' linked limit details and the customer and account details.
    ''' </summary>
    Public Function GetInsurRenew(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Object, Optional ByVal mShowSecondDate As Boolean = False, Optional intInsType As Integer = 2) As DataTable
        Dim strcon As String
        Dim strrespar As String

        Try

            strrespar = String.Empty
            ' intInsType 2 means no filter on who took the insurance. Any other value must equal
            ' InsuranceBy, with a null InsuranceBy treated as 0, so intInsType 0 also matches
            ' nulls.
            If intInsType <> 2 Then
                strrespar = " and " & GetIsNullForSQL() & "(i.InsuranceBy,0) = " & intInsType & " "

            End If

            strcon = ""

            ' dpexcess is the part of the absolute balance above drawing power. For example, a
            ' balance of -120000 with drawing power 100000 gives 20000, and any balance at or
            ' below drawing power gives 0. strLang.ToUpper() is placed in the text without quotes,
            ' so it must form a valid SQL expression in the langid comparison.
            strcon = "select a.branchcode,am.acno,c.name,c.resaddress1, c.resaddress2, c.resaddress3, " &
                     "C.rescity, c.resPin,c.resphone1,c.resphone2,c.office, c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, " &
                     "c.OffCity, c.OffPin, t.AlphaCode , t.AccountName, am.CLearBalance, i.LimitNumber as limitno, i.SecurityCode, " &
                     "i.SecuritySrNo, i.PolicyNo, i.InsCompCode, ic.InsCompName, i.AgentCode, i.InsuranceDate, i.RenewalDate, i.InsuranceAmount, " &
                     "i.CreatedOn, i.ModifiedOn, i.Status , i.Operator, i.Supervisor, i.Flag, c.code as CustNo , a.CurrencyCode" &
                     ", l.amount as limitamt,l.SANCTIONDATE AS LIMITDT,l.RENEWALDATE AS LIMITRENDT,l.DRAWINGPOWER, case when abs(am.clearbalance)> l.drawingpower " &
                     "then abs(am.clearbalance) - abs(l.drawingpower) else 0 end as dpexcess, (select descr from SecurityNature where code =l.limitnature  and langid = " & strLang.ToUpper() & ") as s, " &
                     "(select descr from classification where code = c.classification  and langid = " & strLang.ToUpper() & ") as classification "

            ' Four region-date lookups here, matching the four empty-string columns in the other
            ' branch.
            If mShowSecondDate = True Then
                strcon = strcon & " , (Select RegionDate From RegionDateMst where EnglishDate = i.InsuranceDate) as oInsuranceDate " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = i.RenewalDate) as oRenewalDate " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = l.SANCTIONDATE) as oLIMITDT " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = l.RENEWALDATE) as oLIMITRENDT "
            Else
                strcon = strcon & " , '' as oInsuranceDate" &
                   ", '' as oRenewalDate" &
                   ", '' as oLIMITDT" &
                   ", '' as oLIMITRENDT"
            End If

            ' Insurance rows must match a limit on account, branch and limit number. The left
            ' outer join keeps a policy whose company has no localized name, leaving InsCompName
            ' null. a.status is compared directly, so an account with a null status fails the test
            ' under SQL null rules, unlike the insurance status, which goes through the null
            ' helper.
            strcon = strcon & " from accountmaster am,accounts a, customer c ,accounttype t," &
                                " limitaccount l,InsuranceDetails  i" & _
                                " left outer join (" & GetSubQueryForLangDesc("InsuranceCompanyMaster", "Descr", "InsCompName", "Code") & ") ic on i.InsCompCode =ic.code " & _
                                "Where i.Acno = am.Acno And am.Acno = a.Acno And a.CustomerNumber = c.Code and a.status <> 9  " & _
                                 strrespar & _
                                "  and a.actype = t.code  and t.currencycode = a.currencycode and i." & _
                                "acno = l.acno and i.branchcode = l.branchcode and i.LimitNumber = l.limitnumber and " & _
                                GetIsNullForSQL() & " (i.status,0) <> 9 " & _
                                "and i.RenewalDate between '" & GetDateStringForSQL(StDate, False) & "'" & _
                                " and '" & GetDateStringForSQL(EndDate, False) & "'" & _
                                " and " & IIf(UCase(CustInd) = "A", "a.acno", "c.code") & _
                                " Between " & StAcno & " and " & EndAcno

            ' Runs the query and returns the rows as a DataTable named TableName.
            Return OpenDataTable(strcon, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsurRenew", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Lists limits due for document renewal (intRepInd 1), for limit renewal (2) or for
    ''' stock-statement renewal (3), within the branch, amount and account or customer ranges. Any
    ''' other intRepInd adds no date condition at all.
    ''' </summary>
    Public Function GetLmtDocExpir(ByVal intRepInd As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal WorkingDate As Date, ByVal mBranchCode As Integer, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim strcon As String
        Try

            strcon = ""

            ' l.* brings in every limitaccount column, which the unqualified date names below also
            ' rely on. StrStockMon is an empty placeholder column. CurrencyCode is selected twice.
            strcon = "select a.branchcode,am.acno,c.code as mcode,c.name,c.resaddress1, c.resaddress2," & _
                " c.resaddress3, C.rescity, c.resPin,c.ResPhone1 , c.ResPhone2 ,c.office,c.OfficeAddress1 ," & _
                " c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin, '' as StrStockMon , t.AlphaCode ," & _
                " t.AccountName, CLearBalance, PendingClg, l.*, a.CurrencyCode, a.CurrencyCode," & _
                " case when abs(clearbalance)> l.drawingpower then abs(clearbalance) - abs(l.drawingpower)" & _
                " else 0 end as dpexcess, (select descr from securitynature where code = l.limitnature and langid = " & strLang.ToUpper() & ") as SECNATURE , " & _
                "(select descr from classification where code = c.classification and langid = " & strLang.ToUpper() & " ) as Classification, am.interestind7, am.penalInterestind7 "

            ' The unqualified dates DocRenewalDate, RenewalDate, DocumentDate, SanctionDate and
            ' StockEffectiveDate must each exist in exactly one joined table, or the subquery
            ' becomes ambiguous.
            If mShowSecondDate = True Then
                strcon = strcon & " , (Select RegionDate From RegionDateMst where EnglishDate = DocRenewalDate) as oDocRenewalDate " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = RenewalDate) as oRenewalDate " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = DocumentDate) as oDocumentDate " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = SanctionDate) as oSanctionDate " &
                   " , (Select RegionDate From RegionDateMst where EnglishDate = StockEffectiveDate) as oStockEffectiveDate "

            Else
                strcon = strcon & " , '' as oDocRenewalDate" &
                   ", '' as oRenewalDate" &
                   ", '' as oDocumentDate" &
                   ", '' as oSanctionDate" &
                   ", '' as oStockEffectiveDate"

            End If

            ' The guarantor columns use alias c1, which exists only when the surety joins below
            ' are added. Both intRepInd tests must stay in step.
            If intRepInd <> 3 Then
                strcon = strcon & " ,c1.code as GUAR1NO ,  c1.name as GUAR1NAME ,c1.ResAddress1 as GUAR1ADD1 , c1.ResAddress2   as GUAR1ADD2" & _
                            " , c1.ResAddress3 as GUARADD3 , c1.ResCity as GUAR1CITY ,  c1.ResPin as GUAR1PINCODE  "

            End If

            strcon = strcon & " from accountmaster am,accounts a, customer c ," & _
                          "accounttype t, limitaccount l "
            '-----------------
            If intRepInd <> 3 Then
                ' These joins bind to limitaccount l, the last table in the comma list, so they
                ' must follow it directly. Being outer joins, they keep limits with no surety,
                ' giving null guarantor fields. A limit with several sureties produces one row per
                ' surety.
                strcon = strcon & "  left outer join SuretyAccount sa  " & _
                     " on sa.Acno = l.Acno and sa.BranchCode = l.branchcode  " & _
                     " left outer join SuretyMaster sm on sm.auto = sa.SuretyCode   " & _
                     " left outer join customer c1 on c1.code = sm.CustNo "
            End If
            '-------------------------------End

            strcon = strcon & " Where a.Acno = am.Acno and a.currencycode = t.currencycode " & _
                          " And a.Acno = l.Acno And a.CustomerNumber = c.Code " & _
                          "and a.actype = t.code and a.branchcode =" & mBranchCode & "and l.amount between " & StAmt & " and " & EndAmt & " and " & _
                          GetIsNullForSQL() & "(l.TodAtInt ,0) = 0  and " & _
                          GetIsNullForSQL() & "(l.Status,0)<>9 and " & IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & _
                          StAcno & " and " & EndAcno & _
                          " and " & GetIsNullForSQL() & "(a.status,0)<>9 "


            ' Mode 1 filters DocRenewalDate and mode 2 filters RenewalDate, each inclusively
            ' between StDate and EndDate.
            If intRepInd = 1 Then
                strcon = strcon & " and DocRenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & _
                          GetDateStringForSQL(EndDate, False) & "'"
            ElseIf intRepInd = 2 Then
                strcon = strcon & " and RenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & _
                          GetDateStringForSQL(EndDate, False) & "'"
            ElseIf intRepInd = 3 Then
                ' Mode 3 selects stock statements renewed before EndDate, so overdue ones are
                ' included and StDate plays no part. It is limited to security code 23 and to
                ' accounts whose InterestIndDr, with null treated as 0, is not 9.
                strcon = strcon & " and StockRenewalDate < '" & _
                          GetDateStringForSQL(EndDate, False) & "' and l.Securitycode = 23 and   " & GetIsNullForSQL() & "(am.InterestIndDr,0) <> 9  "
            End If

            ' Sorting by account keeps each account's repeated guarantor rows together.
            strcon = strcon & " order  by l.acno "

            ' Runs the query and returns the rows as a DataTable named TableName.
            Return OpenDataTable(strcon, TableName, True)
        Catch ex As Exception
            ' Wraps any failure with this method's name and rethrows it.
            Throw LANVOVEXError(ex, "GetLmtDocExpir", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Works like GetLmtDocExpir but for general advices. The surety details come through an inner
    ''' join, so only accounts with at least one surety appear, once per surety. There are no status
    ''' or TodAtInt filters, and mode 3 uses a full StDate-to-EndDate range.
    ''' </summary>
    Public Function GetLmtDocExpirForGenAdv(ByVal intRepInd As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal WorkingDate As Date, ByVal mBranchCode As Integer) As DataTable
        Dim strcon As String
        Try

            strcon = ""

            ' The derived table Sure pairs each surety link with the surety's customer record,
            ' exposing its name and residential address under short aliases.
            strcon = "select a.branchcode,am.acno,c.code as mcode,c.name,c.resaddress1, c.resaddress2," & _
                    " c.resaddress3, C.rescity, c.resPin,c.ResPhone1 , c.ResPhone2 ,c.office, c.OfficeAddress1 ," & _
                    " c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin,  t.AlphaCode ," & _
                    " t.AccountName, CLearBalance, PendingClg, l.*, a.CurrencyCode, a.CurrencyCode, " & _
                    " case when abs(clearbalance)> l.drawingpower then abs(clearbalance)" & _
                    " - abs(l.drawingpower) else 0 end as dpexcess, " & _
                    " sure.name as sname ,sure.custno as sno, sure.resaddress1 as sadd1," & "sure.resaddress2 as sadd2,sure.resaddress3 as sadd3,sure.rescity as scity, " & _
                    " (select descr from securitynature where code = l.limitnature  and langid = " & strLang.ToUpper & ") as SECNATURE , " & _
                    " (select descr from classification where code = c.classification  and langid = " & strLang.ToUpper & ") as Classification " & _
                    " from accountmaster am,accounts a, customer c ,accounttype t, limitaccount l," & _
                    "(select s.custno , sa.acno, c.* from suretymaster s , suretyaccount sa , customer c where " & _
                    "sa.suretycode = s.auto and s.custno = c.code) Sure " & _
                    " Where a.Acno = am.Acno And a.Acno = l.Acno And a.CustomerNumber = c.Code " & _
                    " and a.actype = t.code and a.currencycode = t.currencycode " & _
                    " and a.acno = sure.acno and a.branchcode =" & mBranchCode & "and l.amount between " & _
                      StAmt & " and " & EndAmt & " and "

            ' The account-or-customer range is appended after the trailing "and" of the text
            ' above, so this line must follow it directly.
            strcon = strcon & IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno

            ' Date filter per intRepInd, as in GetLmtDocExpir, except that mode 3 here tests
            ' StockRenewalDate inclusively between both dates.
            If intRepInd = 1 Then
                strcon = strcon & " and DocRenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & _
                          GetDateStringForSQL(EndDate, False) & "'"
            ElseIf intRepInd = 2 Then
                strcon = strcon & " and RenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & _
                          GetDateStringForSQL(EndDate, False) & "'"
            ElseIf intRepInd = 3 Then
                strcon = strcon & " and StockRenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & _
                          GetDateStringForSQL(EndDate, False) & "'"
            End If


            ' Sorting by account keeps one account's surety rows together.
            strcon = strcon & " order  by l.acno "

            ' Runs the query and returns the rows as a DataTable named TableName.
            Return OpenDataTable(strcon, TableName, True)
        Catch ex As Exception
            ' Wraps any failure with this method's name and rethrows it.
            Throw LANVOVEXError(ex, "GetLmtDocExpirForGenAdv", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists deposit accounts in an inclusive account-number range, with customer and account-type
    ''' details and all depositmaster columns.
    ''' </summary>
    Public Function GetFDMature(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef StDate As Object, ByRef EndDate As Object, ByRef WorkingDate As Object) As DataTable
        Dim strSql As String
        Try

            strSql = "select a.branchcode,c.name,c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin," &
            "c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin," &
            " a.CurrencyCode, t.AlphaCode , t.AccountName, " &
            " d.* from depositmaster d,accounts a, customer c ,accounttype t " &
            "Where a.Acno = d.Acno And a.CustomerNumber = c.Code and a.actype = t.code " &
            " and UPPER(a.currencycode) = UPPER(t.currencycode) and d.acno between " & StAcno & " and " & EndAcno

            ' The maturity date filter applies only when both dates are present. If either one is
            ' null, every deposit in the account range is returned regardless of maturity.
            If Not IsDateNull(StDate) AndAlso Not IsDateNull(EndDate) Then
                strSql = strSql & " and maturitydate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(EndDate), False) & "'"
            End If

            ' Sorting by deposit account keeps the result stable for printing.
            strSql = strSql & " order  by d.acno "

            ' Runs the query and returns the rows as a DataTable named TableName.
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            ' Wraps any failure with this method's name and rethrows it.
            Throw LANVOVEXError(ex, "GetFDMature", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists authorised, active transactions of types below 26 for an account range. It reads
    ''' monthlytransactions for dates before WorkingDate and dailytransactions for dates on or after
    ''' it, combining them with UNION ALL when the range spans both.
    ''' </summary>
    Public Function GetGeneralAdvice(ByRef BrCode As Short, ByRef StAcno As Double, ByRef EndAcno As Double, ByRef StDate As Object, ByRef EndDate As Object, ByRef Validation As String, ByRef WorkingDate As Object) As DataTable
        Dim strSql As String
        Try

            strSql = ""

            ' The history table is queried only when the range starts before the working date. For
            ' example, with WorkingDate on the 10th, a range from the 1st to the 5th reads only
            ' monthlytransactions.
            If CDate(StDate) < CDate(WorkingDate) Then

                strSql = "select a.branchcode,m.auto,a.acno," & _
              "c.name,c.resaddress1, c.resaddress2, c.resaddress3, C.rescity,c.resPin," & _
              "c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin," & _
              " t.AlphaCode, t.AccountName ,tt.name as tname," & _
              " m.Auto, TrnDate, " & _
              " DepositNumber, m.Status, Type, CrDr, a.CurrencyCode, Amount, Particulars, " & _
              "m.AcType, LedgerNumber, ChequeNumber, ChequeAlpha, " & _
              "ChequeDate, PassingIndicator, LoanAdjIndicator, VoucherNumber, " & _
              "VoucherTakenFrom , VoucherType, ScrollID, TokenID, m.AdviceFlag, EntryNode " & _
              "from accounts a, customer c ,accounttype t,monthlytransactions m,TransactionType tt " & _
              "Where m.Acno = a.Acno And a.CustomerNumber = c.Code And a.AcType = t.Code " & _
              " and UPPER(a.currencycode) = UPPER(t.currencycode) and m.type =tt.code and m.type < 26 and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0) =0 " & _
              "and m.trndate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(EndDate), False) & "' and a." & _
              "acno between " & StAcno & " and " & EndAcno

                ' Validation is added as a raw SQL condition in parentheses, so the caller must
                ' pass a predicate valid against these aliases.
                If Validation <> "" Then strSql = strSql & " and (" & Validation & ") "
            End If

            ' With WorkingDate on the 10th, a range from the 1st to the 15th reads both tables,
            ' and one from the 12th to the 15th reads only dailytransactions. The " union all "
            ' joiner is added only when a history part already exists. Both column lists must keep
            ' the same count and order for the union to work.
            If EndDate >= WorkingDate Then

                strSql = strSql & IIf(strSql = "", "", " union all ") & " select a.branchcode,m.auto,a.acno," & _
                "c.name,c.resaddress1, c.resaddress2, c.resaddress3, C.rescity," & _
                " c.resPin,c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, " & _
                " c.OffCity, c.OffPin, t.AlphaCode, t.AccountName ,tt.name as tname, " & _
                " m.Auto, TrnDate, " & _
                "DepositNumber, m.Status, Type, CrDr, a.CurrencyCode, " & _
                " Amount, Particulars, m.AcType, LedgerNumber, ChequeNumber, ChequeAlpha, " & _
                " ChequeDate, PassingIndicator, LoanAdjIndicator, VoucherNumber, " & _
                " VoucherTakenFrom , VoucherType, ScrollID, TokenID, m.AdviceFlag, EntryNode " & _
                " from accounts a, customer c ,accounttype t,dailytransactions  m,TransactionType tt " & _
                " Where m.Acno = a.Acno And a.CustomerNumber = c.Code And a.AcType = t.Code " & _
                " and UPPER(a.currencycode) = UPPER(t.currencycode) and m.type =tt.code and m.type < 26 and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0) =0 " & _
                " and m.trndate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(EndDate), False) & "' and a." & _
                "acno between " & StAcno & " and " & EndAcno

                ' The same caller condition is applied to the daily part so that both halves of
                ' the union are filtered alike.
                If Validation <> "" Then strSql = strSql & " and (" & Validation & ")"

            End If

            ' Runs the combined query and returns the rows as a DataTable named TableName.
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            ' Wraps any failure, including a date conversion error, with this method's name and
            ' rethrows it.
            Throw LANVOVEXError(ex, "GetGeneralAdvice", gModuleName, True)
        End Try

    End Function

#End Region

End Class
