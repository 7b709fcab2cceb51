' Builds CIBIL credit-reporting data for loan and advance accounts and binds it to Crystal
' check-list reports. GetCIBILData runs first: it either lists authorised gap-data entries alone,
' or builds two work tables (per-account turnover for a date range and the gap-data entries) and
' joins them onto account, customer, limit and loan data in one large query. It then fills in day
' counts row by row. GetCIBILCheckListReport takes the returned DataTable, loads one of two stored
' report definitions and sets it as the report's data source. Both rely on inherited helpers for
' database dialect, query execution and error wrapping.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport2
    Inherits clsCommon

#Region "CIBIL GAP Data"
    ''' <summary>
    ''' Returns Nothing with blnData set to False when the query yields no rows; otherwise returns
    ''' the filled table. reportFor 2 gives only gap-data entries, and any other value gives the
    ''' full CIBIL row per account. The account filters (base type, type range, account number
    ''' range, opening-date range) are the same in every query it builds. FromDate and ToDate only
    ''' bound the turnover window, the interest-rate lookup and the due-day count.
    ''' </summary>
    Public Function GetCIBILData(ByRef blnData As Boolean, ByVal reportFor As Short, _
                                  ByVal baseType As Short, ByVal fromAcType As Integer, _
                                 ByVal toAcType As Integer, _
                                 ByVal fromAcNo As Long, _
                                 ByVal ToAcNo As Long, _
                                 ByVal FromDate As Date, _
                                 ByVal ToDate As Date, _
                                 ByVal acOpenFromDate As Date, _
                                 ByVal acOpenToDate As Date, _
                                 ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As DataTable
        Dim dtCIBILData As DataTable
        Dim sqlStr As String
        ' Holds the gap-data work table's name so the main query can join it and the Oracle
        ' cleanup in Finally can drop it.
        Dim tmptableName As String = ""
        Dim STRBaseTable As String = String.Empty
        Dim strCondition As String = String.Empty
        Dim drCIBIL As DataRow
        ' Holds the dialect's null-substitution function name, which is written directly before
        ' "(column,0)" in every query below.
        Dim strIsNull As String = GetIsNullForSQL()
        ' Holds the turnover work table's name, which the main query and the Finally block both
        ' use.
        Dim temptable As String = String.Empty
        Try
            ' This branch builds no work tables and returns the gap-data columns only, so the
            ' due-day pass further down is skipped for it.
            If reportFor = 2 Then
                ' Gap entries and accounts marked with status 9 are excluded, and only authorised
                ' entries are kept. Each lookup is a left join, so an entry with an unmatched code
                ' still appears, with a null description.
                sqlStr = " select cg.AutoNo	,cg.Branchcode,cg.CustId,cg.Acno,a.name,a.actype,a.basetype,at.accountname " _
                & ",cg.PurposeOfFinancing ,pf.descr PurposeOfFinancingDescr, " _
                & " cg.ContractNegativeStatus ,nsc.descr ContractNegativeStatusDescr,cg.BirthSurname,cg.FateStatus ,fs.descr FateStatusdescr, " _
                & " cg.BusinessName ,cg.MonthlyExpense,cg.IndividualNegativeStatus , ns.descr IndividualNegativeStatusDescr, " _
                & " cg.NewTazkiraNumber,cg.PassportIssuerCountry ,c.descr PassportIssuerCountryDescr, " _
                & " cg.ForeignUniqueId,cg.LabourCard ,cg.IndividualResPostalCode ,cg.tradename,cg.legalform,lf.descr legalformdescr, " _
                & " cg.BusinessStatus,bs.name BusinessStatusDescr,cg.NoOfEmployees,cg.CompanyAddressPostalCode ,cg.AdditionalInformation,cg.status	,cg.authorised , " _
                & " cg.operatorid,opr.alphacode operatoralphacode ,cg.supervisorid ,spr.alphacode supervisoralphacode,cg.entrydate	,cg.authoriseddate	 " _
                & " from CIBILGapDataEntry cg " _
                & "  inner join accounts a on cg.acno = a.acno and " & GetIsNullForSQL() & "(cg.status,0) <> 9 and " & GetIsNullForSQL() & "(cg.authorised,0)=1 and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                & " inner join accounttype at on a.basetype = at.basetype and a.currencycode = at.currencycode and a.actype = at.code" _
                & " and a.basetype =" & baseType & " and a.actype between " & fromAcType & " and " & toAcType & " and a.acno between " & fromAcNo & " and " & ToAcNo _
                & " and a.openingdate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "'" _
                & " left outer join PurposeOfFinancingMst pf on cg.PurposeOfFinancing  = pf.code " _
                & " left outer join NegativeStatusOfContractMst nsc on cg.ContractNegativeStatus = nsc.code " _
                & " left outer join FateStatusMst fs  on cg.FateStatus = fs.code " _
                & " left outer join NegativeStatusMst ns on cg.IndividualNegativeStatus = ns.code " _
                & " left outer join Country c on cg.PassportIssuerCountry = c.code " _
                & " left outer join LegalFormMst lf on cg.legalform = lf.code " _
                & " left outer join BusinessStatusMst bs on cg.BusinessStatus = bs.code " _
                & " left outer join users opr on cg.operatorid = opr.code " _
                & " left outer join users spr on cg.supervisorid = spr.code " _
                & " "
            Else
                ' Starts with " where" so it can be appended straight after a table name. It
                ' filters the transaction period, unposted-status rows, authorisation and the
                ' account range inside every source subquery chosen below.
                strCondition = " where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and " & strIsNull & "(status,0)=0 and authorised=1 and acno between " & fromAcNo & " and " & ToAcNo

                ' Chooses which transaction tables cover FromDate to ToDate. For example, with
                ' working date 20 Mar: 20 Mar to 20 Mar reads dailytransactions only; 1 Feb to 28
                ' Feb reads February's month table; 1 Mar to 20 Mar reads March's month table plus
                ' dailytransactions; 1 Jan to 20 Mar reads monthlytransactions plus
                ' dailytransactions; 1 Jan to 28 Feb reads monthlytransactions only.
                If FromDate = mworkingdate AndAlso ToDate = mworkingdate Then
                    STRBaseTable = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions" & strCondition & ")"
                ElseIf FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate <> mworkingdate Then
                    ' Because both dates fall in the same month and year, the table named for
                    ' FromDate's month holds the whole range.
                    STRBaseTable = GetTrnMonthTableName(FromDate, True)
                    STRBaseTable = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from " & STRBaseTable & strCondition & ")"
                ElseIf FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate = mworkingdate Then
                    STRBaseTable = GetTrnMonthTableName(FromDate, True)
                    STRBaseTable = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from " & STRBaseTable & strCondition
                    ' The range ends on the working date, so rows from dailytransactions are
                    ' appended with union all. Duplicates are not removed, so the two tables must
                    ' not hold the same posting.
                    STRBaseTable = STRBaseTable & " union all select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions " & strCondition & ")"
                ElseIf (FromDate.Month <> ToDate.Month OrElse FromDate.Year <> ToDate.Year) AndAlso ToDate = mworkingdate Then
                    ' A range spanning months that ends on the working date combines the general
                    ' monthly table with the daily table.
                    STRBaseTable = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from monthlytransactions " & strCondition
                    STRBaseTable = STRBaseTable & " union all select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions" & strCondition & ")"
                Else
                    ' Covers every remaining case, which is a range ending on a date other than
                    ' the working date.
                    STRBaseTable = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from monthlytransactions" & strCondition & ") "
                End If

                ' SQL Server builds session-local # tables with "select into", while Oracle
                ' creates real tables that must be dropped in Finally. The two DBType values
                ' handled here are the only cases, so other database types build no work tables.
                Select Case DBType
                    Case DataBaseTypeEnum.SqlServer
                        ' The table name mixes the clock time, a random number from 0 to 999 and
                        ' the terminal id, so concurrent runs from different terminals get
                        ' distinct names.
                        temptable = "#tmpAdvLoanTurnOver" & DateAndTime.Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        ' Sums per account. Rows with crdr below 4 count as credits and rows above
                        ' 3 as debits, both only when type is below 21, while type 21 counts as
                        ' interest. For example, credit 500 (crdr 1, type 5), debit 200 (crdr 4,
                        ' type 5) and interest 30 (type 21) give 500, 200 and 30. A CASE with no
                        ' ELSE yields null, so a category with no rows sums to null. Accounts with
                        ' actype 1 or less are left out.
                        sqlStr = " select a.acno,sum(a.crTurnOver) crTurnOver,sum(a.drTurnOver) drTurnOver, sum(interestApplied) interestApplied into " & temptable & " from " _
                                                & "(select m.acno,case when m.crdr < 4 and m.type < 21 then m.amount end crTurnOver," _
                                                & "case when m.crdr > 3 and m.type < 21 then m.amount end drTurnOver, " _
                                                & " case when m.type = 21 then m.amount end interestApplied,a.name " _
                                                & " from " & STRBaseTable & " m" _
                                                & " inner join accounts a on m.acno = a.acno and a.basetype=" & baseType _
                                                & " where m.trndate between '" & GetDateStringForSQL(FromDate, False) & "' " _
                                                & " and '" & GetDateStringForSQL(ToDate, False) & "' and " & strIsNull & "(m.status,0)=0 and" _
                                                & " m.authorised=1 " _
                                                & " and m.actype > 1) " _
                                                & " a " _
                                                & " group by a.acno "
                        ' Allows up to 3 * 60 = 180 for the command timeout. The turnover table
                        ' must exist before the main query joins it.
                        ExecuteQuery(sqlStr, False, 3 * 60)

                        'Take the gap data; its complete columns are selected only when the report tyep is 3
                        If reportFor <> 2 Then
                            ' The gap-data table name is built from the date and time only, with
                            ' no random part or terminal id.
                            tmptableName = "#tCIBILGapData" & DateAndTime.Now.ToString("ddMMyyyyhhss")
                            sqlStr = " select cg.AutoNo	,cg.Branchcode,cg.CustId,cg.Acno,a.name,a.actype,a.basetype,at.accountname " _
                                & ",cg.PurposeOfFinancing ,pf.descr PurposeOfFinancingDescr, " _
                                & " cg.ContractNegativeStatus ,nsc.descr ContractNegativeStatusDescr,cg.BirthSurname,cg.FateStatus ,fs.descr FateStatusdescr, " _
                                & " cg.BusinessName ,cg.MonthlyExpense,cg.IndividualNegativeStatus , ns.descr IndividualNegativeStatusDescr, " _
                                & " cg.NewTazkiraNumber,cg.PassportIssuerCountry ,c.descr PassportIssuerCountryDescr, " _
                                & " cg.ForeignUniqueId,cg.LabourCard ,cg.IndividualResPostalCode ,cg.tradename,cg.legalform,lf.descr legalformdescr, " _
                                & " cg.BusinessStatus,bs.descr BusinessStatusDescr,cg.NoOfEmployees,cg.CompanyAddressPostalCode ,cg.AdditionalInformation,cg.status	,cg.authorised , " _
                                & " cg.operatorid,opr.alphacode operatoralphacode ,cg.supervisorid ,spr.alphacode supervisoralphacode,cg.entrydate	,cg.authoriseddate	 " _
                                & " into " & tmptableName _
                                & " from CIBILGapDataEntry cg " _
                                & " inner join accounts a on cg.acno = a.acno and " & GetIsNullForSQL() & "(cg.status,0) <> 9 and " & GetIsNullForSQL() & "(cg.authorised,0)=1 and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                                & " inner join accounttype at on a.basetype = at.basetype and a.currencycode = at.currencycode and a.actype = at.code" _
                                & " and a.basetype =" & baseType & " and a.actype between " & fromAcType & " and " & toAcType & " and a.acno between " & fromAcNo & " and " & ToAcNo _
                                & " and a.openingdate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "'" _
                                & " left outer join PurposeOfFinancingMst pf on cg.PurposeOfFinancing  = pf.code " _
                                & " left outer join NegativeStatusOfContractMst nsc on cg.ContractNegativeStatus = nsc.code " _
                                & " left outer join FateStatusMst fs  on cg.FateStatus = fs.code " _
                                & " left outer join NegativeStatusMst ns on cg.IndividualNegativeStatus = ns.code " _
                                & " left outer join Country c on cg.PassportIssuerCountry = c.code " _
                                & " left outer join LegalFormMst lf on cg.legalform = lf.code " _
                                & " left outer join BusinessStatusMst bs on cg.BusinessStatus = bs.code " _
                                & " left outer join users opr on cg.operatorid = opr.code " _
                                & " left outer join users spr on cg.supervisorid = spr.code " _
                                & " "

                            ' Same gap-data selection as the reportFor 2 query, but stored in a
                            ' table so the main query can left-join it by account number.
                            ExecuteQuery(sqlStr, False, 3 * 60)
                        End If
                    ' Oracle builds the same two work tables with "create table ... as". They
                    ' persist beyond the session, so the Finally block drops them.
                    Case DataBaseTypeEnum.Oracle
                        temptable = "tmpAdvLoanTurnOver" & DateAndTime.Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        sqlStr = " create table " & temptable & " as select a.acno,sum(a.crTurnOver) crTurnOver," _
                                                & "sum(a.drTurnOver) drTurnOver, sum(interestApplied) interestApplied " _
                                                & " from " _
                                                & "(select m.acno,case when m.crdr < 4 and m.type < 21 then m.amount end crTurnOver," _
                                                & "case when m.crdr > 3 and m.type < 21 then m.amount end drTurnOver, " _
                                                & " case when m.type = 21 then m.amount end interestApplied,a.name " _
                                                & " from " & STRBaseTable & " m" _
                                                & " inner join accounts a on m.acno = a.acno and a.basetype=" & baseType _
                                                & " where m.trndate between '" & GetDateStringForSQL(FromDate, False) & "' " _
                                                & " and '" & GetDateStringForSQL(ToDate, False) & "' and " & strIsNull & "(m.status,0)=0 and" _
                                                & " m.authorised=1 " _
                                                & " and m.actype > 1) " _
                                                & " a " _
                                                & " group by a.acno "
                        ' Uses the same 180 timeout as the SQL Server path, but passes True as the
                        ' second argument.
                        ExecuteQuery(sqlStr, True, 3 * 60)

                        'Take the gap data; its complete columns are selected only when the report tyep is 3
                        If reportFor <> 2 Then
                            ' Unlike the SQL Server name, this one carries a random part and the
                            ' terminal id, like the turnover table.
                            tmptableName = "tmpCIBILGapData" & DateAndTime.Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                            sqlStr = " create table " & tmptableName & " as" _
                                & " select cg.AutoNo	,cg.Branchcode,cg.CustId,cg.Acno,a.name,a.actype,a.basetype,at.accountname " _
                                & ",cg.PurposeOfFinancing ,pf.descr PurposeOfFinancingDescr, " _
                                & " cg.ContractNegativeStatus ,nsc.descr ContractNegativeStatusDescr,cg.BirthSurname,cg.FateStatus ,fs.descr FateStatusdescr, " _
                                & " cg.BusinessName ,cg.MonthlyExpense,cg.IndividualNegativeStatus , ns.descr IndividualNegativeStatusDescr, " _
                                & " cg.NewTazkiraNumber,cg.PassportIssuerCountry ,c.descr PassportIssuerCountryDescr, " _
                                & " cg.ForeignUniqueId,cg.LabourCard ,cg.IndividualResPostalCode ,cg.tradename,cg.legalform,lf.descr legalformdescr, " _
                                & " cg.BusinessStatus,bs.name BusinessStatusDescr,cg.NoOfEmployees,cg.CompanyAddressPostalCode ,cg.AdditionalInformation,cg.status	,cg.authorised , " _
                                & " cg.operatorid,opr.alphacode operatoralphacode ,cg.supervisorid ,spr.alphacode supervisoralphacode,cg.entrydate	,cg.authoriseddate	 " _
                                & " from CIBILGapDataEntry cg " _
                                & "  inner join accounts a on cg.acno = a.acno and " & GetIsNullForSQL() & "(cg.status,0) <> 9 and " & GetIsNullForSQL() & "(cg.authorised,0)=1 and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                                & " inner join accounttype at on a.basetype = at.basetype and a.currencycode = at.currencycode and a.actype = at.code" _
                                & " and a.basetype =" & baseType & " and a.actype between " & fromAcType & " and " & toAcType & " and a.acno between " & fromAcNo & " and " & ToAcNo _
                                & " and a.openingdate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "'" _
                                & " left outer join PurposeOfFinancingMst pf on cg.PurposeOfFinancing  = pf.code " _
                                & " left outer join NegativeStatusOfContractMst nsc on cg.ContractNegativeStatus = nsc.code " _
                                & " left outer join FateStatusMst fs  on cg.FateStatus = fs.code " _
                                & " left outer join NegativeStatusMst ns on cg.IndividualNegativeStatus = ns.code " _
                                & " left outer join Country c on cg.PassportIssuerCountry = c.code " _
                                & " left outer join LegalFormMst lf on cg.legalform = lf.code " _
                                & " left outer join BusinessStatusMst bs on cg.BusinessStatus = bs.code " _
                                & " left outer join users opr on cg.operatorid = opr.code " _
                                & " left outer join users spr on cg.supervisorid = spr.code " _
                                & " "
                            ExecuteQuery(sqlStr, True, 3 * 60)
                        End If
                End Select

                ' PhaseofContract is Closed only for status 9. For base type 4, ConstractStatus is
                ' SettledOnTime when closed, otherwise GrantedAndActivated. For base type 5, a
                ' closed loan whose maturity date is later than its closing date is
                ' SettledInAdvance, any other closed loan is SettledOnTime, and an open loan with
                ' principal 0 or null is GrantedButNotActivated. The interest rate is the latest
                ' type-2 rate whose period covers FromDate. totalmonthlypayment and
                ' creditusageindays take the credit and debit turnover, and duedays starts at 0
                ' until the pass below.
                sqlStr = " select a.branchcode,a.acno,a.actype,a.basetype,at.accountname,bm.name branchname,case " & strIsNull & "(a.status,0) when 9 then 'Closed'" _
                        & " else 'Open' end PhaseofContract, " _
                        & " case a.basetype" _
                        & " when 4 then" _
                        & " case a.status " _
                        & " when 9 then 'SettledOnTime'" _
                        & " else 'GrantedAndActivated'" _
                        & " end " _
                        & " when 5 then" _
                        & " case a.status" _
                        & " when 9 then" _
                        & " case when ld.loanmaturitydate > a.closingdate then 'SettledInAdvance'" _
                        & " else 'SettledOnTime'" _
                        & " end " _
                        & " else case " _
                        & strIsNull & "(ld.principle,0) " _
                        & " when 0 then 'GrantedButNotActivated'" _
                        & " else 'GrantedAndActivated'" _
                        & " end end end ConstractStatus," _
                        & "'NoTransfer' TransferStatus, " _
                        & " case a.basetype" _
                        & " when 4 then 'NonInstallment'" _
                        & " else 'Installment'" _
                        & " end" _
                        & " TypeOfContract,cge.PurposeOfFinancingDescr PurposeOfFinancing, " _
                        & " (select top 1 rate1 from intratemaster where ratetype=2 and acno=a.acno and '" & GetDateStringForSQL(FromDate, False) & "' between startingdate and endingdate order by startingdate desc) rateofinterest, " _
                        & " a.currencycode,lm.amount totalamount," _
                        & "case a.basetype when 4 then am.clearbalance" _
                        & " when 5 then ld.principle" _
                        & " end totalactualamount, " _
                        & " case a.basetype" _
                        & " when 4 then 0" _
                        & " else ld.instalmentamount" _
                        & " end" _
                        & " installmentamount,am.clearbalance outstandingamount, " _
                        & " case a.basetype" _
                        & " when 4 then" _
                        & " case" _
                        & " when abs(" & strIsNull & "(am.clearbalance,0))-" & strIsNull & "(lm.drawingpower,0) > 0" _
                        & " then abs(" & strIsNull & "(am.clearbalance,0))-" & strIsNull & "(lm.drawingpower,0)" _
                        & " end  " _
                        & " when 5 then " & strIsNull & "(ld.overdue5,0)" _
                        & " end pastdueamount, " _
                        & " case a.basetype" _
                        & " when 4 then 0" _
                        & " when 5 then " & strIsNull & "(ld.dueinstalment,0)-" & strIsNull & "(ld.paidinstalment,0)" _
                        & " end noofdueinstallment, " _
                        & " case a.basetype" _
                        & " when 4 then null" _
                        & " when 5 then " _
                        & " (select top 1 paymentdate from loanrepaymentsschedule " _
                        & " where paymentdate is not null and acno= a.acno" _
                        & " order by paymentdate desc) end dateoflastpayment,0 duedays," _
                        & "m.crTurnOver totalmonthlypayment,m.drTurnOver creditusageindays, " _
                        & " " & strIsNull & "(ld.instfrequency,0) instfrequency,lm.sanctiondate,lm.renewaldate,a.closingdate,cge.ContractNegativeStatusDescr NegativeStatusOfContract,a.customernumber,c.basetype custbasetype, " _
                        & " cn.lastname,cn.lastnamelocal,cn.firstname,cn.firstnamelocal,cn.middlename,cn.middlenamelocal,c.name,c.shortname,c.fathername,cn.fathernamelocal, " _
                        & " c.MotherMaidenName,cge.BirthSurname BirthSurname,cf.descr ClassficationofIndividual,case c.sex when 'M' then 'Male' else 'Female' end gender,c.birthdate,ca.placeofbrith, " _
                        & " case c.marital" _
                        & " when 1 then 'Married'" _
                        & " when 2 then 'Unmarried'" _
                        & " when 3 then 'Insance'" _
                        & " when 4 then 'Handicap'" _
                        & " when 5 then 'Mad'" _
                        & " when 6 then 'Minor'" _
                        & " when 7 then 'Divorcee'" _
                        & " when 8 then 'Vidhu'" _
                        & " end maritalstatus, " _
                        & " cge.FateStatusdescr FateStatus,cs.descr socialstatus,c.COUNTRY,ct.descr residency,'' Citizenship,ei.descr " _
                        & " employment,ed.descr education,cge.BusinessName BusinessName,0 IncomeAvailable,cge.MonthlyExpense MonthlyExpenses,cge.IndividualNegativeStatusDescr NegativeStatusOfIndividual,c.CitizenId tazkeranumber,cge.NewTazkiraNumber TazkeraNumberNew,c.pan taxnumber,c.CitizenId nationalid,c.PassportNumber," _
                        & "c.PassportIssuePlace, " _
                        & " c.LicenceNo,cge.ForeignUniqueId ForeignUniqueID,cge.LabourCard,c.resaddress1,c.resaddress2,c.resaddress3,c.respin,c.rescity,resst.name resprovince,'' District," _
                        & "ct.descr countrydescr,c.OfficeAddress1,c.OfficeAddress2,c.OfficeAddress3,c.OffCity,offst.name offprovince,c.offpin,c.cellphone,c.resphone1,c.emailid,c.web,c.resfax, " _
                        & " c.RegistrationNo,c.AnniversaryDate licenseexpirydate,ca.PanNoChangeTinNo businesstaxnumber,cge.tradename TradeName,cge.legalformdescr LegalForm,cge.BusinessStatusDescr BusinessStatus,'' EstablishmentDate,cge.NoOfEmployees NumberOfEmployeesLookup,'' IndustrySector "
                ' cge.* is valid only because of the gap-data join added further down; that join
                ' must cover every reportFor that selects it.
                If reportFor = 3 Then
                    sqlStr += " ,cge.* "
                End If
                ' accountmaster supplies the balance, limitaccount the drawing power and
                ' loandetails the loan figures for the amount columns above. For base type 4,
                ' pastdueamount is the excess of the absolute balance over drawing power: balance
                ' -120000 with drawing power 100000 gives 20000, and no excess gives null. Lookup
                ' tables are matched on the en-US language rows, and cities are matched by name to
                ' reach the province.
                sqlStr = sqlStr _
                        & " from  accounts a " _
                        & " inner join accounttype at on a.basetype = at.basetype and a.currencycode = at.currencycode and a.actype = at.code" _
                        & " and a.basetype =" & baseType & " and a.actype between " & fromAcType & " and " & toAcType & " and a.acno between " & fromAcNo & " and " & ToAcNo _
                        & " and a.openingdate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "'" _
                        & " inner join branchmaster bm on a.branchcode = bm.code " _
                        & " inner join customer c on a.customernumber = c.code " _
                        & " inner join customernames cn on c.code = cn.code " _
                        & " left outer join custadditionalinfo ca on c.code = ca.code " _
                        & " left outer join kycdetails kd on c.code = kd.code  " _
                        & " left outer join Constitution cs on c.constitution = cs.code and cs.langid = 'en-US' " _
                        & " left outer join Classification cf on c.Classification = cf.code and cf.langid = 'en-US' " _
                        & " left outer join COUNTRY ct on c.COUNTRY = ct.code and ct.langid='en-US' " _
                        & " left outer join cities resci on c.rescity = resci.Name " _
                        & " left outer join states resst on resci.state = resst.code " _
                        & " left outer join cities offci on c.offcity = offci.Name " _
                        & " left outer join states offst on offci.state = offst.code " _
                        & " left outer join EmployedIn ei on kd.EmployedIn = ei.code and  ei.langid='en-US' " _
                        & " left outer join Education ed on kd.EducationQualification = ed.code  and  ed.langid='en-US' " _
                        & " inner join accountmaster am on a.acno = am.acno " _
                        & " left outer join limitaccount lm on a.acno = lm.acno and " & strIsNull & "(lm.status,0) <> 9 " _
                        & " left outer join loandetails ld on a.acno = ld.acno " _
                        & " left outer join " & temptable & " m on a.acno = m.acno "
                ' This branch runs only when reportFor is not 2, so the gap-data table is always
                ' joined here. An account with no gap entry gets nulls in its cge columns.
                If reportFor <> 2 Then
                    sqlStr = sqlStr & " left outer join " & tmptableName & " cge on a.acno =cge.acno "
                End If
                ' Rows come out grouped by account type and then by account number.
                sqlStr = sqlStr & " order by a.actype,a.acno "
            End If

            ' Runs whichever query this call built, either the gap-data list or the full account
            ' query.
            dtCIBILData = OpenDataTable(sqlStr, "", True)

            ' Exit Function still passes through Finally, so the work tables are cleaned up on the
            ' empty path too.
            If dtCIBILData.Rows.Count = 0 Then
                blnData = False
                GetCIBILData = Nothing
                Exit Function
            End If
            ' Only the full account query returns dateoflastpayment and duedays, so the reportFor
            ' 2 table is not touched.
            If reportFor <> 2 Then
                For Each drCIBIL In dtCIBILData.Rows
                    If Not IsDBNull(drCIBIL("dateoflastpayment")) Then
                        If IsDate(drCIBIL("dateoflastpayment")) Then
                            ' Counts calendar days from the last scheduled payment to ToDate. For
                            ' example, a last payment on 10 Mar with ToDate 31 Mar gives 21. Rows
                            ' with no payment date keep the 0 from the query.
                            drCIBIL("duedays") = DateDiff(DateInterval.Day, CDate(drCIBIL("dateoflastpayment")), ToDate)
                        End If
                    End If
                Next
            End If
            GetCIBILData = dtCIBILData
        Catch ex As Exception
            ' Wraps any failure with the method name and module name and rethrows, so callers
            ' never receive a partial table.
            Throw LANVOVEXError(ex, "GetCIBILData", g_modName, True)
        Finally
            ' Runs on success, on the empty result and on error alike.
            Select Case DBType
                Case DataBaseTypeEnum.SqlServer
                    ' SQL Server's # tables belong to the session, so this branch drops no table
                    ' by name and only calls cnClose.
                    cnClose()
                Case DataBaseTypeEnum.Oracle
                    ' The turnover table and the gap-data table are dropped here.
                    DropTableExist(temptable, True)
                    DropTableExist(tmptableName, True)
            End Select
        End Try
    End Function
    ''' <summary>
    ''' Expects the DataTable produced by GetCIBILData with the same reportFor. reportFor 1 selects
    ''' report 13659 and any other value selects report 13667. It returns Nothing, leaving blnData
    ''' unchanged, if the report definition cannot be loaded; otherwise it sets blnData to True and
    ''' returns the bound document.
    ''' </summary>
    Public Function GetCIBILCheckListReport(ByRef blnData As Boolean, ByVal reportFor As Short, ByVal dtCIBILData As DataTable, ByVal fromAcNo As Long, _
                                 ByVal ToAcNo As Long, _
                                 ByVal acOpenFromDate As Date, _
                                 ByVal acOpenToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRep As New clsCallReport
        Dim strReportHeading As String = ""
        Dim tempString As String = ""
        Try

            Select Case reportFor
                Case 1
                Case 2
            End Select
            ' The two report ids are the layouts that correspond to the two column sets of the
            ' data table.
            If reportFor = 1 Then
                tempString = "(Existing Fields)"
                If objRep.GetReport(13659, RptFileTypeEnum.Crystal, True) = False Then
                    GetCIBILCheckListReport = Nothing
                    Exit Function
                End If
            Else
                tempString = "(Newly Added Fields For CIBIL)"
                If objRep.GetReport(13667, RptFileTypeEnum.Crystal, True) = False Then
                    GetCIBILCheckListReport = Nothing
                    Exit Function
                End If
            End If
            ' Failures while setting header text are swallowed, so a layout missing one of these
            ' text objects still produces a report with its default header text.
            Try
                ' The subtitle shows the account-number range, the opening-date range and the
                ' working date, each date written as day/month/year.
                CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), TextObject).Text = "CIBIL Data Check List Report For A/c No : " & fromAcNo & " and " & ToAcNo & " , A/c Opened Between " & acOpenFromDate.ToString("dd/MM/yyyy") & " to " & acOpenToDate.ToString("dd/MM/yyyy") & " As On " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            Catch ex As Exception
            End Try
            ' The table becomes the source of the report's first database table, so its column
            ' names must match the fields that layout expects.
            objRep.m_Report.Database.Tables(0).SetDataSource(dtCIBILData)
            blnData = True
            GetCIBILCheckListReport = objRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCIBILCheckListReport", g_modName, True)
        End Try
    End Function
#End Region

End Class
