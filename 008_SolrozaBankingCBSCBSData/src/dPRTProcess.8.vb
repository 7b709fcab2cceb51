' Builds the SQL behind printed customer documents and returns the rows as DataTables: TDS
' certificates, fixed-deposit interest advices, transactions flagged for immediate printing,
' thank-you letters to introducers, new-account confirmations, minimum-balance notices and
' overdue-inspection notices. Each method concatenates its parameters into one query string,
' passes it to OpenDataTable and returns the result. Any exception is wrapped by
' basGen.LANVOVEXError with the method name and rethrown. The methods share no state of their own;
' they only read members such as DBType, HOBranchCode, TableName and strLang. In most letter
' queries, CustInd "A" (any case) applies the StAcno..EndAcno range to the account number and any
' other value applies it to the customer code.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

Partial Public Class dPRTProcess
    Inherits clsCommon


    ''' <summary>
    ''' Returns one row per TDS record of each account in the inclusive range StAcno..EndAcno,
    ''' ordered by account. Because monthlytransactions is joined on account number alone, an
    ''' account with three monthly transactions and one TDS row yields three rows that differ only
    ''' in Tr.Trndate.
    ''' </summary>
    Public Function GetTdsCerti(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef RePrint As Boolean, ByRef WorkingDate As Object) As DataTable
        Dim dt As DataTable
        Dim strsql As String
        Try
            ' The account type is matched on both code and currency, compared in upper case. If a
            ' type code exists for several currencies, only the row in the account's currency
            ' joins, so each account row is not repeated once per currency.
            strsql = "select a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity," & _
                "d.code as Custno,e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber," & _
                "e.interestrate,e.interestAmount,e.periodmonth,e.depositnumber, c.CurrencyCode, b.trndate," & _
            "e.interestfrequency,e.intfrequency,e.interestPaid,j.descr as ITDesc,Tr.Trndate from accounttype a,tdsmaster b,accounts c,customer d, depositmaster e,incometax j," & _
            "monthlytransactions Tr Where b.Acno = c.Acno And c.CustomerNumber = d.Code and b.acno=e.acno and e.itcode=j.code " & _
            "and a.code=c.actype " & _
            "and UPPER(a.currencycode) = UPPER(c.currencycode) and b.acno=tr.acno and b.acno between " & StAcno & " and " & EndAcno & " order by b.acno "

            ' Unlike the other methods, this one passes an empty name instead of TableName as
            ' OpenDataTable's table-name argument.
            dt = OpenDataTable(strsql, "", True)

        Catch ex As Exception
            ' dt is assigned only inside the Try, so a failed query always leaves through this
            ' Throw and never returns an unassigned table.
            Throw basGen.LANVOVEXError(ex, "GetTdsCerti", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Interest-advice rows carry both the residence and the contact address, so the printed letter
    ''' can use either one. All joins are inner joins. An account with no jointnames row is dropped,
    ''' and an account with two joint names gives two rows, one for each JName.
    ''' </summary>
    Public Function GetFdIntAdv(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef RePrint As Boolean, ByRef WorkingDate As Object) As DataTable
        Dim dt As DataTable
        Dim strsql As String
        Try
            ' e.InterestPaid is selected along with the deposit terms, so the advice can show
            ' interest already paid next to the rate and amount.
            strsql = "select a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity," & _
            "d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3, d.contactCity,d.contactPin," & _
            "e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber, e.interestrate," & _
            "e.interestAmount,e.periodmonth,e.depositnumber, c.CurrencyCode, " & _
                 " b.trndate," & _
            "e.interestfrequency,e.intfrequency,j.name as JName,e.InterestPaid from accounttype a,tdsmaster b,accounts c,customer d,depositmaster e,jointnames j Where b.Acno = c.Acno And c.CustomerNumber = d.Code and b.acno=e.acno and b.acno=j.acno " & _
            "and a.code=c.actype and UPPER(a.currencycode) = UPPER(c.currencycode) and b.acno between " & StAcno & " and " & EndAcno & " order by b.acno "
            dt = OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetFdIntAdv", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Returns every dailytransactions row in the branch whose printimmediate flag is 1. The column
    ''' list comes from dbHelper.GetFieldNames rather than "*".
    ''' </summary>
    Public Function GetNewImmediatPrint(ByRef BrCode As Short) As DataTable

        Dim strsql As String
        Dim dt As DataTable

        Try
            strsql = ""
            ' The SQL Server and Oracle branches build the same text. If DBType is neither of
            ' them, strsql stays the empty string set above and that empty string is passed to
            ' OpenDataTable.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                strsql = "select " & dbHelper.GetFieldNames("dailytransactions") & " from dailytransactions where printimmediate =1 " & _
                  "AND branchcode = " & BrCode

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strsql = "select " & dbHelper.GetFieldNames("dailytransactions") & " from dailytransactions where printimmediate =1 " & _
                  "AND branchcode = " & BrCode
            End If
            dt = OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNewImmediatPrint", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Builds the data for thank-you letters to introducers. It pairs each account opened between
    ''' StDate and Endate with the account and customer named in its introduceracno. The m-prefixed
    ''' columns describe the new holder and the i-prefixed columns describe the introducer.
    ''' </summary>
    Public Function ThanksToIntroducer(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                                    ByVal EndAcno As Double, ByVal WorkingDate As Date, _
                                    ByVal StDate As Date, ByVal Endate As Date, _
                                            Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim strsql As String
        Dim dt As DataTable

        Try
            ' Columns are aliased to fixed short names such as mname and iname, so the report
            ' layout does not depend on the table column names. customer is read twice, as c for
            ' the holder and as c1 for the introducer.
            strsql = " select i.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype,  " & _
                " c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex,  " & _
                " c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, c.ResCity as mcity, " & _
                "c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2,  " & _
                "c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1,  " & _
                " c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin,  " & _
                " c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate,  " & _
                " introduceracno as  iacno ,c1.Code as icode, s1.BranchCode as ibrcode,  " & _
                " c1.Title as ititle , c1.Name as iname, c1.ShortName as ishortname,  " & _
                " c1.ResAddress1 as iadd1, c1.ResAddress2 as iadd2, c1.ResAddress3 as iadd3,  " & _
                " c1.ResCity as icity, c1.ResPin as ipin , c1.ResPhone1 as iphone,c1.ResPhone2 as iphone2,  " & _
                "c1.Office as ioffice,c1.OfficeAddress1 as ioadd1, c1.OfficeAddress2 as ioadd2,  " & _
                " c1.OfficeAddress3 as ioadd3, c1.OffCity as iocity, c1.OffPin as ioPin, s.CurrencyCode,  " & _
                "c1.OffPhone1 as ioPhone, c1.OffPhone2 as iophone2 "
            ' When mShowSecondDate is True, a scalar subquery looks up the RegionDateMst date
            ' matching the opening date. Otherwise an empty literal is used, so the column oopdate
            ' exists in both cases.
            If mShowSecondDate = True Then
                strsql = strsql & " , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate "
            Else
                strsql = strsql & " , '' as oopdate "
            End If

            ' The introducer is joined through its own accounts row (s1) to its customer (c1). An
            ' account whose introduceracno matches no account is therefore left out of the
            ' letters.
            strsql = strsql & " from accountmaster i, accounts s ,customer c ,accounts s1 ,customer c1  " & _
                 " Where i.Acno = s.Acno And s.CustomerNumber = c.Code " & _
                 " and i.introduceracno = s1.acno " & _
                 "and s1.customernumber =c1.code " & _
                 " and " & IIf(VB.UCase(CustInd) = "A", "i.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & " and s.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "'"

            ' The head-office branch sees every branch. Any other BrCode limits rows to that
            ' branch: BrCode 5 adds "and s.branchcode = 5", while BrCode equal to HOBranchCode
            ' adds nothing.
            If BrCode <> HOBranchCode Then
                strsql = strsql & " and s.branchcode = " & BrCode
            End If
            strsql = strsql & " order by i.acno "
            dt = OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ThanksToIntroducer", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Builds new-account confirmations from a UNION ALL of two selects with identical column lists
    ''' and types. The first half uses accountmaster, with clearbalance as bal and WithBalLimit as
    ''' minbal. The second half covers only account types with basetype 6 and needs no accountmaster
    ''' row; it reports OpeningBalance as bal and a zero minbal.
    ''' </summary>
    Public Function NewAcConformation(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                                    ByVal EndAcno As Double, ByVal StDate As Date, _
                                    ByVal EndDate As Date, ByVal WorkingDate As Date, _
                                            Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim strsql As String
        Dim dt As DataTable

        Try
            ' The constant mdepno, cast to Numeric(5), keeps the column count and types of both
            ' union halves equal and gives the final ORDER BY a second key.
            strsql = "select am.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, " & _
                    "c.CustomerType as mctype, cast(0 as Numeric(5)) as mdepno, " & _
                    "c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex, " & _
                    "c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, s.CurrencyCode, " & _
                    "c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, " & _
                    "c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, " & _
                    "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, " & _
                    "c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, " & _
                    "clearbalance as bal,am.WithBalLimit as minbal,a.alphacode as actyp,c.CellPhone "
            If mShowSecondDate = True Then
                strsql = strsql & " , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate "
            Else
                strsql = strsql & " , '' as oopdate "
            End If
            ' A status of 9 is excluded, but a null status is kept, because the explicit "is null"
            ' test is needed for null rows to pass "<> 9".
            strsql = strsql & " from accountmaster am, accounts s ,customer c, accounttype a " & _
                    "Where (s.status is null or s.status <> 9) and am.Acno = s.Acno And s.CustomerNumber = c.Code  " & _
                    "and UPPER(a.currencycode) = UPPER(s.currencycode) " & _
                    " and " & IIf(VB.UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & _
                    " and s.actype = a.code "

            strsql = strsql & " and s.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            If BrCode <> HOBranchCode Then
                strsql = strsql & " and s.branchcode = " & BrCode
            End If
            ' The function named by GetIsNullForSQL is applied to (a.subtypeind,0), so a null
            ' subtype counts as 0 and passes. Only subtype 2 is excluded. The second half repeats
            ' this filter.
            strsql = strsql & " and " & GetIsNullForSQL() & "(a.subtypeind,0) <> 2  "
            ' Every filter built so far belongs to the first select. The text after this point
            ' forms the second select, which repeats the account-range, date, branch and subtype
            ' filters on its own.
            strsql = strsql & " Union all "
            strsql = strsql & "select s.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, " & _
                    "c.CustomerType as mctype, cast(0 as Numeric(5)) as mdepno, c.Title as mtitl, " & _
                    "c.Name as mname, c.ShortName as mshortname, c.Sex as msex, " & _
                    "c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, s.CurrencyCode, " & _
                    "c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, " & _
                    "c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, " & _
                    "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, " & _
                    "c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, " & _
                    "s.OpeningBalance as bal,cast(0 as numeric(19,4)) as minbal, a.alphacode as actyp," & _
                    "c.CellPhone "
            If mShowSecondDate = True Then
                strsql = strsql & " , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate "
            Else
                strsql = strsql & " , '' as oopdate "
            End If
            strsql = strsql & " from  accounts s ,customer c, accounttype a " & _
                    "Where (s.status is null or s.status <> 9) And s.CustomerNumber = c.Code  " & _
                    "and UPPER(a.currencycode) = UPPER(s.currencycode) " & _
                    " and " & IIf(VB.UCase(CustInd) = "A", "s.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & _
                    " and s.actype = a.code "

            ' basetype 6 is what restricts the second half. Without it, the second half would
            ' return every account in range, and no accountmaster row would be needed to match.
            strsql = strsql & " and s.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and a.basetype = 6 "
            If BrCode <> HOBranchCode Then
                strsql = strsql & " and s.branchcode = " & BrCode
            End If
            strsql = strsql & " and " & GetIsNullForSQL() & "(a.subtypeind,0) <> 2  "
            ' In a union the ORDER BY refers to the column aliases, so macno and mdepno sort the
            ' combined rows from both halves.
            strsql = strsql & " order by macno,mdepno"
            dt = OpenDataTable(strsql, TableName, True)


        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "NewAcConformation", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Lists savings-type accounts (basetype 2 or 3) whose balance is below minimumamount. With Ind
    ''' non-zero the Average column is compared; with Ind 0 clearbalance is compared. For example,
    ''' Ind 1 emits "Average &lt; minimumamount".
    ''' </summary>
    Public Function MinBalanceNotMaintein(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, _
                                          ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StAmt As Decimal, _
                                          ByVal EndAmt As Decimal, ByVal WorkingDate As Date, _
                                                        Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim strsql As String
        Dim dt As DataTable

        Try
            strsql = "select am.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype, " & _
                "c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex, " & _
                "c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, s.CurrencyCode, " & _
                "c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, " & _
                "s.CurrencyCode,  c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, " & _
                "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, " & _
                "c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, " & _
                "clearbalance as bal , minimumamount as minbal "
            If mShowSecondDate = True Then
                strsql = strsql & " , (Select RegionDate From RegionDateMst Where EnglishDate = s.openingdate ) as oopdate "
            Else
                strsql = strsql & " , '' as oopdate "
            End If
            ' The account type must match on both code and currency, the same rule the other
            ' queries use.
            strsql = strsql & " from accountmaster am, accounts s ,customer c ,accounttype t " & _
                "Where am.Acno = s.Acno " & _
                "And s.CustomerNumber = c.Code and s.actype = t.code  and UPPER(s.currencycode) = UPPER(t.currencycode) " & _
                "and s.basetype in(2,3) " & _
                "and " & IIf(Ind <> 0, "Average", "clearbalance") & " < minimumamount and " & IIf(VB.UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            ' The average-balance range applies only when EndAmt is positive. With EndAmt 0, StAmt
            ' is ignored and no amount filter is added.
            If EndAmt > 0 Then
                strsql = strsql & " and am.average between  " & StAmt & " and " & EndAmt
            End If
            If BrCode <> HOBranchCode Then
                strsql = strsql & " and s.branchcode = " & BrCode
            End If
            strsql = strsql & " order by am.acno "
            dt = OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "MinBalanceNotMaintein", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Variant of the minimum-balance notice that judges each account by its lowest daily closing
    ''' balance between sDate and eDate, compared with WithBalLimit. It does not use the current
    ''' balance for this test. Ind is not part of this query.
    ''' </summary>
    Public Function MinBalanceNotMainteinForDataCeter(ByVal BrCode As Short, _
                                          ByVal Ind As Short, ByVal CustInd As String, _
                                          ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StAmt As Decimal, _
                                          ByVal EndAmt As Decimal, ByVal WorkingDate As Date, ByVal sDate As Date, ByVal eDate As Date, _
                                                         Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim strsql As String
        Dim dt As DataTable

        Try
            strsql = "select am.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype, " & _
                "c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex, " & _
                "c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, s.CurrencyCode, " & _
                "c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, " & _
                "s.CurrencyCode,  c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, " & _
                "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, " & _
                "c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, " & _
                "clearbalance as bal , minimumamount as minbal "
            If mShowSecondDate = True Then
                strsql = strsql & " , (Select RegionDate From RegionDateMst Where EnglishDate = s.openingdate ) as oopdate "
            Else
                strsql = strsql & " , '' as oopdate "
            End If
            ' Derived table N groups Balances by account and keeps MIN(ClosingBalance). When
            ' CustInd is "A", the account range is repeated inside N to limit the rows grouped.
            ' Otherwise N covers every account and the outer customer-code range does the
            ' filtering.
            strsql = strsql & " from accountmaster am, accounts s ,customer c ,accounttype t, " & _
            " (Select AcNo, Min(ClosingBalance) As MinBal from Balances " & _
            "Where " & IIf(VB.UCase(CustInd) = "A", "AcNo Between " & StAcno & " and " & EndAcno & " And ", "") & _
            "TrnDate Between '" & GetDateStringForSQL(sDate, False) & "' " & _
            "And '" & GetDateStringForSQL(eDate, False) & "'  Group By AcNo ) N " & _
            " Where am.Acno = s.Acno " & _
                "And s.CustomerNumber = c.Code and s.actype = t.code  and UPPER(s.currencycode) = UPPER(t.currencycode) " & _
                " and s.basetype in(2,3) " & _
                "and " & IIf(VB.UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & " " & _
                "And N.AcNo = am.Acno And " & GetIsNullForSQL() & "(MinBal,0) < " & _
                "" & GetIsNullForSQL() & "(WithBalLimit,0)"
            ' Worked case: closing balances of 500, 200 and 800 in the period give MinBal 200, and
            ' with WithBalLimit 300 the account is listed. An account with no Balances row in the
            ' period has no row in N and is not listed. Nulls on either side count as 0.
            If EndAmt > 0 Then
                strsql = strsql & " and am.average between  " & StAmt & " and " & EndAmt
            End If
            If BrCode <> HOBranchCode Then
                strsql = strsql & " and s.branchcode = " & BrCode
            End If
            strsql = strsql & " order by am.acno "
            dt = OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "MinBalanceNotMainteinForDataCeter", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Lists securities whose inspection renewal date is on or before StDate, each with the limit
    ''' it backs, for overdue-inspection notices. No ORDER BY is appended, so row order is left to
    ''' the database.
    ''' </summary>
    Public Function InspectionNotDone(ByVal BrCode As Short, ByVal CustInd As String, _
                                    ByVal StAcno As Double, ByVal EndAcno As Double, _
                                    ByVal StDate As Date, ByVal EndDate As Date, _
                                    ByVal WorkingDate As Date, _
                                                    Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim strsql As String
        Dim dt As DataTable

        Try
            ' secnat and classification are scalar subqueries filtered by upper-cased langid, so
            ' each must find at most one description row per code and language for the query to
            ' succeed.
            strsql = "select am.acno as macno, c.Code , s.BranchCode as mbrcode, c.CustomerType as mctype, " & _
                "c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex, " & _
                "c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, " & _
                "c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, " & _
                "c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, " & _
                "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, " & _
                "c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, " & _
                "t.AlphaCode as alpha, t.AccountName as actyp, am.CLearBalance as bal, i.LimitNo as lno, " & _
                "i.Code as Seccode, i.SerialNo as secno,i.insprenewaldate as InsprenDate,i.inspFreq ," & _
                "i.inspdate,i.expirydate as secexpdt, i.Stockvalue As stock, i.stockrenewaldate As stkrendt, " & _
                "s.CurrencyCode, " & _
                 "(select descr from SecurityNature where code =i.Code and UPPER(langid) = " & strLang.ToUpper & "  ) as secnat, " & _
                "(select descr from classification where code = c.classification and UPPER(langid) = " & strLang.ToUpper & " ) as classification ," & _
                "l.amount as lmtAmt, l.sanctiondate as LmtDt, l.renewaldate as lmtRenDt, " & _
                "l.drawingpower as dp, l.inspdate as inspdate, l.insprenewaldate as inspduedt "
            ' With mShowSecondDate, each date column gets a RegionDateMst lookup. Otherwise empty
            ' literals take their place, so the report always receives the same set of o-prefixed
            ' columns.
            If mShowSecondDate = True Then
                strsql = strsql & " , (Select RegionDate From RegionDateMst Where EnglishDate = s.openingdate ) as oopdate " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = i.insprenewaldate) as oInsprenDate " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = i.inspdate ) as oinspdate " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = i.expirydate ) as osecexpdt " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = i.stockrenewaldate ) As ostkrendt " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = l.renewaldate) as olmtRenDt " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = l.inspdate ) as oinspdate " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = l.sanctiondate) as OLmtDt " & _
                    " , (Select RegionDate From RegionDateMst Where EnglishDate = l.insprenewaldate ) as oinspduedt "

            Else
                strsql = strsql & " , '' as oopdate " & _
                    ", '' as oInsprenDate , '' as oinspdate , '' as osecexpdt  , '' As ostkrendt " & _
                    ", '' as olmtRenDt , '' as oinspdate , '' as oinspduedt "
            End If
            ' A security is tied to its limit by account, branch and limit number (i.limitno =
            ' l.limitnumber). An account with several securities under one limit yields one row
            ' per security, and a security with no matching limitaccount row is dropped.
            strsql = strsql & " from accountmaster am,accounts s, customer c ,accounttype t," & _
                "SecurityDetails  i, limitaccount l " & _
                "Where i.Acno = am.Acno " & _
                "And am.Acno = s.Acno " & _
                "And s.CustomerNumber = c.Code " & _
                "and s.actype = t.code  and UPPER(s.currencycode) = UPPER(t.currencycode) " & _
                "and i.acno = l.acno and i.branchcode = l.branchcode and i.limitno = l.limitnumber " & _
                "and i.insprenewaldate <= '" & GetDateStringForSQL(StDate, False) & "' and " & _
                        IIf(VB.UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            ' As in the other notices, only a non-head-office BrCode adds a branch filter.
            If BrCode <> HOBranchCode Then
                strsql = strsql & " and s.branchcode = " & BrCode
            End If
            ' The table is named TableName, the same as most other methods in this class.
            dt = OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InspectionNotDone", gModuleName, True)
        End Try
        Return dt
    End Function

End Class
