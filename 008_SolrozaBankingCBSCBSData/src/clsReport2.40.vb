' Builds Crystal Reports documents for two banking registers: a rate change register comparing
' each account's new interest rates with those of the period just before, and an overdrawn
' discretion report filled by a stored procedure. Each public path loads a numbered report
' template through clsCallReport.GetReport, fills a DataTable, binds it to the template's first
' table, writes header text objects and returns the ReportDocument. The ByRef blndata flag tells
' the caller whether rows were found. SQL is built in two dialects chosen by DBType: when DBType
' is 2 it uses NVL, rownum and date arithmetic, otherwise ISNULL, TOP 1 and DATEADD.
' CloseRateChangeReport releases a half-built rate change report on empty or failed runs.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports System.Math

Partial Public Class ClsReport2
    Inherits clsCommon
#Region "Public Methods"


    ''' <summary>
    ''' Returns the rate change register for accounts whose rate rows start inside the given date
    ''' range, or Nothing. mintRateSelection chooses the rate source: 1 credit patterns, 2 to 4
    ''' per-account rates by rate type, 5 FLDSIQ patterns, 6 PLR rates. mintOrder chooses the sort.
    ''' baseType always filters accounts, and currencyCode filters them unless it is "ALL". The
    ''' branch range applies only when mBranchCode is the head office code. blndata becomes True
    ''' only when a report is returned.
    ''' </summary>
    Function GetIntRateChange(ByRef blndata As Boolean, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, _
                               ByVal mdblStAcNo As Long, ByVal mdblEndAcNo As Long, ByVal mintRateSelection As Short, _
                               ByVal mintOrder As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, _
                               ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mlngStBranch As Integer = 0, _
                               Optional ByVal mlngEnBranch As Integer = 0, Optional ByRef mShowSecondDate As Boolean = False, Optional ByVal baseType As Short = 0, Optional currencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsTemp As DataTable = New DataTable
        Dim objclscallreport As clsCallReport = New clsCallReport
        Dim mstrSQLQuery As String = ""
        Dim mSqlserver As clsSqlServer = New clsSqlServer
        Dim mSecondHead As String
        Dim mstrHeading As String = ""
        Dim mstrHeadReg As String = ""
        Dim mSecondHeadReg As String = ""
        ' These three variables serve only as the targets of the Catch clauses below, one for each
        ' nested Try.
        Dim xpr As Exception
        Dim gPr As Exception
        Dim hXPr As Exception

        Try

            ' The result is cleared first, so any jump to PROC_EXIT returns Nothing.
            GetIntRateChange = Nothing
            ' Template 254 is shared by all six rate selections. If it cannot be loaded, the
            ' function returns Nothing and leaves blndata at whatever the caller passed.
            If objclscallreport.GetReport(254, RptFileTypeEnum.RPT, True) = False Then
                GoTo PROC_EXIT
            End If
            ' The regional date suffixes stay empty unless a second date is wanted and the report
            ' type is not 2. The headings and the title then read without them.
            If mShowSecondDate = True And Not objclscallreport.mByteReportType = 2 Then
                mstrHeading = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                mstrHeadReg = " ( " & GetRegionDateString(mvarStDate, True, 1, "", True) & " ) "
                mSecondHeadReg = " ( " & GetRegionDateString(mvarEnDate, True, 1, "", True) & " ) "
            End If
            ' All six branches produce the same column list: account and address fields, newRate1
            ' to newRate10, oldRate1 to oldRate10, start and end dates, four pattern keys and the
            ' currency codes. One template can therefore print any selection. Rate slots a source
            ' does not have are filled with 0.
            Select Case mintRateSelection
                Case 1 'Cr rate Only
                    ' DBType 2 selects the dialect with NVL, rownum < 2 and "startingdate-1". The
                    ' other branch expresses the same logic with ISNULL, TOP 1 and
                    ' DATEADD(Day,-1,...).
                    If DBType = 2 Then
                        ' Each oldrateN subquery finds the row of the same credit pattern code
                        ' whose ending date is exactly one day before the new row's starting date,
                        ' taking at most one row. If no row ends on that day, the subquery returns
                        ' no row and the column is null. NVL only replaces a null rate inside a
                        ' row that exists.
                        mstrSQLQuery = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity, " & _
                                          " e.respin,b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                                          " b.rate4 as newRate4,b.rate5 as newRate5,b.rate6 as newRate6,b.rate7 as newRate7, " & _
                                          " b.rate8 as newRate8,b.rate9 as newRate9,b.rate10 as newRate10, " & _
                                          " (select NVL(rate1,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate1, " & _
                                          "(select  NVL(rate2,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate2, " & _
                                          " (select  NVL(rate3,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate3, " & _
                                          " (select  NVL(rate4,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate4, " & _
                                          " (select  NVL(rate5,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate5, " & _
                                          " (select  NVL(rate6,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate6, " & _
                                          " (select  NVL(rate7,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate7, " & _
                                          " (select  NVL(rate8, 0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2 ) as oldrate8, " & _
                                          " (select  NVL(rate9,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate9, " & _
                                          " (select  NVL(rate10,0) from creditratepattern d where D.code = b.code and D.endingdate = (b.startingdate-1) and rownum < 2) as oldrate10, " & _
                                          " b.StartingDate , b.EndingDate, b.code as crpattern, 0 as drpattern, 0 as plrpattern, 0 as fldsiq,at.CurrencyCode,at.AlphaCode "
                        ' oStartingDate is added only when the report type is not 2. With the
                        ' second date on, it holds the regional date mapped from RegionDateMst for
                        ' the start date. Otherwise it is an empty literal, so the column still
                        ' exists.
                        If mShowSecondDate = True Then
                            If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,(Select regionDate from RegionDateMst where EnglishDate = b.StartingDate) as oStartingDate"
                        Else
                            If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " , '' as oStartingDate"
                        End If


                        ' The credit pattern is reached through accountmaster.CrPattern. The
                        ' account type is matched on both type code and currency, compared
                        ' case-insensitively through UPPER here.
                        mstrSQLQuery += " from accountmaster a, creditratepattern b, accounts c, customer e,AccountType at " & _
                                        " Where a.CrPattern = b.Code And a.Acno = c.Acno and c.customernumber= e.code and at.code =c.Actype and UPPER(at.CurrencyCOde) = UPPER(c.CurrencyCode)  "
                        ' baseType is appended as a bare number, so no quoting is needed.
                        mstrSQLQuery = mstrSQLQuery & " and c.basetype = " & baseType

                        ' Single quotes in the currency code are doubled so the value stays one
                        ' SQL string literal.
                        If currencyCode <> "ALL" Then
                            mstrSQLQuery = mstrSQLQuery & " and c.currencycode='" & Replace(currencyCode, "'", "''") & "'"
                        End If
                    Else
                        mstrSQLQuery = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity, " & _
                                         " e.respin,b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                                         " b.rate4 as newRate4,b.rate5 as newRate5,b.rate6 as newRate6,b.rate7 as newRate7, " & _
                                         " b.rate8 as newRate8,b.rate9 as newRate9,b.rate10 as newRate10, " & _
                                         " (select top 1 ISNULL(rate1,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day,-1,b.startingdate)) as oldrate1, " & _
                                         "(select  top 1 ISNULL(rate2,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day,-1,b.startingdate)) as oldrate2, " & _
                                         " (select  top 1 ISNULL(rate3,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day,-1,b.startingdate)) as oldrate3, " & _
                                         " (select  top 1 ISNULL(rate4,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate4, " & _
                                         " (select  top 1 ISNULL(rate5,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day,-1,b.startingdate)) as oldrate5, " & _
                                         " (select  top 1 ISNULL(rate6,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate6, " & _
                                         " (select  top 1 ISNULL(rate7,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day,-1, b.startingdate)) as oldrate7, " & _
                                         " (select  top 1 ISNULL(rate8, 0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day,-1,b.startingdate)) as oldrate8, " & _
                                         " (select  top 1 ISNULL(rate9,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate9, " & _
                                         " (select  top 1 ISNULL(rate10,0) from creditratepattern d where D.code = b.code and D.endingdate = dateadd(Day, -1,b.startingdate)) as oldrate10, " & _
                                         " b.StartingDate , b.EndingDate, b.code as crpattern, 0 as drpattern, 0 as plrpattern, 0 as fldsiq,at.CurrencyCode,at.AlphaCode "

                        If mShowSecondDate = True Then
                            If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,(Select regionDate from RegionDateMst where EnglishDate = b.StartingDate) as oStartingDate"
                        Else
                            If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " , '' as oStartingDate"
                        End If


                        ' This dialect compares the account type currency without UPPER, unlike
                        ' the other branch.
                        mstrSQLQuery += " from accountmaster a, creditratepattern b, accounts c, customer e,AccountType at " & _
                                        " Where a.CrPattern = b.Code And a.Acno = c.Acno and c.customernumber= e.code and at.code =c.Actype and at.CurrencyCOde = c.CurrencyCode  "
                        mstrSQLQuery = mstrSQLQuery & " and c.basetype = " & baseType

                        If currencyCode <> "ALL" Then
                            mstrSQLQuery = mstrSQLQuery & " and c.currencycode='" & Replace(currencyCode, "'", "''") & "'"
                        End If
                    End If
                ' Selections 2, 3 and 4 read per-account rows from intratemaster, told apart only
                ' by the ratetype filter added further down. Only rate1 to rate5 exist here. The
                ' rate type travels in the drpattern column.
                Case 2, 3, 4
                    If DBType = 2 Then
                        ' mstrSQLQuery is still empty at this point, so appending works the same
                        ' as assigning.
                        mstrSQLQuery = mstrSQLQuery + "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity," & _
                                         "e.respin,b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                                        "b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, " & _
                                         "0 as newRate8,0 as newRate9,0 as newRate10, " & _
                                         " (select NVL(rate1, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = (b.startingdate-1) and rownum < 2) as oldrate1, " & _
                                         " (select NVL(rate2, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = (b.startingdate-1) and rownum < 2) as oldrate2, " & _
                                         " (select NVL(rate3, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = (b.startingdate-1) and rownum < 2) as oldrate3, " & _
                                         " (select NVL(rate4, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = (b.startingdate-1) and rownum < 2) as oldrate4, " & _
                                         " (select NVL(rate5, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = (b.startingdate-1) and rownum < 2) " & _
                                             " as oldrate5, 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, b.StartingDate , b.EndingDate, " & _
                                             " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq,at.CurrencyCode,at.AlphaCode "
                    Else
                        mstrSQLQuery = mstrSQLQuery + "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity," & _
                                        "e.respin,b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                                        "b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, " & _
                                        "0 as newRate8,0 as newRate9,0 as newRate10, " & _
                                        " (select  top 1 ISNULL(rate1, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate1, " & _
                                        " (select  top 1 ISNULL(rate2, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate2, " & _
                                        " (select top 1 ISNULL(rate3, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate3, " & _
                                        " (select top 1 ISNULL(rate4, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = dateadd(Day, -1, b.startingdate)) as oldrate4, " & _
                                        " (select top 1 ISNULL(rate5, 0) from intratemaster d where d.acno = c.acno and d.ratetype = b.ratetype and d.endingdate = dateadd(Day, -1, b.startingdate)) " & _
                                            " as oldrate5, 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, b.StartingDate , b.EndingDate, " & _
                                            " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq,at.CurrencyCode,at.AlphaCode "
                    End If

                    ' Gives this branch the same optional oStartingDate column as the credit
                    ' branch, under the same report type rule.
                    If mShowSecondDate = True Then
                        If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,(Select regionDate from RegionDateMst where EnglishDate = b.StartingDate) as oStartingDate"
                    Else
                        If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " , '' as oStartingDate"
                    End If
                    ' No accountmaster join is needed here, because intratemaster rows carry the
                    ' account number directly.
                    mstrSQLQuery += " from accounts c, intratemaster b, customer e,AccountType at " & _
                                  "Where c.Acno = b.Acno And c.CustomerNumber = e.Code and at.code =c.Actype and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) "
                    mstrSQLQuery = mstrSQLQuery & " and c.basetype = " & baseType

                    If currencyCode <> "ALL" Then
                        mstrSQLQuery = mstrSQLQuery & " and c.currencycode='" & Replace(currencyCode, "'", "''") & "'"
                    End If

                    ' The rate type equals the selection number. For example, selection 3 yields "
                    ' and b.ratetype =3".
                    mstrSQLQuery += " and b.ratetype ="

                    Select Case mintRateSelection
                        Case 2
                            mstrSQLQuery = mstrSQLQuery & 2
                        Case 3
                            mstrSQLQuery = mstrSQLQuery & 3
                        Case 4
                            mstrSQLQuery = mstrSQLQuery & 4
                    End Select

                ' The FLDSIQ selection carries a single rate, in newRate1 and oldRate1. The FLDSIQ
                ' type goes into the fldsiq column for the report.
                Case 5 'FLDSIQ Rate
                    If DBType = 2 Then
                        mstrSQLQuery = mstrSQLQuery + "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                                           "b.fldsiqrate as newRate1, " & _
                                           " 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,0 as newRate7, " & _
                                           "0 as newRate8, " & _
                                           " 0 as newRate9,0 as newRate10, " & _
                                           "(select  NVl(fldsiqrate, 0) from FLDSIQRatePattern d where FLDSIQType = b.FLDSIQType and " & _
                                           "endingdate = (b.startingdate - 1) and rownum < 2) as oldrate1, " & _
                                           " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,0 as oldrate8, " & _
                                           " 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern, " & _
                                           " 0 as plrpattern, b.FLDSIQType as fldsiq,at.CurrencyCode,at.AlphaCode "
                    Else
                        mstrSQLQuery = mstrSQLQuery + "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                                         "b.fldsiqrate as newRate1, " & _
                                         " 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,0 as newRate7, " & _
                                         "0 as newRate8, " & _
                                         " 0 as newRate9,0 as newRate10, " & _
                                         "(select  top 1 ISNULL(fldsiqrate, 0) from FLDSIQRatePattern d where FLDSIQType = b.FLDSIQType and " & _
                                         "endingdate = dateadd(Day, -1, b.startingdate)) as oldrate1, " & _
                                         " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,0 as oldrate8, " & _
                                         " 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern, " & _
                                         " 0 as plrpattern, b.FLDSIQType as fldsiq,at.CurrencyCode,at.AlphaCode "
                    End If

                    If mShowSecondDate = True Then
                        If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,(Select regionDate from RegionDateMst where EnglishDate = b.StartingDate) as oStartingDate"
                    Else
                        If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,'' as oStartingDate"
                    End If
                    ' An account joins a FLDSIQ pattern row when any one of its five penal pattern
                    ' columns names that type. The parenthesised OR group keeps the remaining AND
                    ' conditions applying to every alternative.
                    mstrSQLQuery += " from accountmaster a, FLDSIQRatePattern b, accounts c, customer e,AccountType at " & _
                                    " Where  at.code =c.Actype and (a.limitpenalpattern = b.FLDSIQType or a.docpenalpattern=b.FLDSIQType " & _
                                     " or a.stockpenalpattern = b.FLDSIQType or a.inspenalpattern = b.FLDSIQType " & _
                                     " or a.qispenalpattern = b.FLDSIQType) and a.Acno = c.Acno and c.customernumber= e.code and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) "

                    mstrSQLQuery = mstrSQLQuery & " and c.basetype = " & baseType

                    If currencyCode <> "ALL" Then
                        mstrSQLQuery = mstrSQLQuery & " and c.currencycode='" & Replace(currencyCode, "'", "''") & "'"
                    End If
                ' The PLR selection links accountmaster.PLR to plrrate.PLRNo and reports one rate.
                ' The PLR number is returned as plrpattern.
                Case 6
                    If DBType = 2 Then
                        mstrSQLQuery = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                                                       "b.plrrate as newRate1, " & _
                                                       " 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,0 as newRate7, " & _
                                                       "0 as newRate8, " & _
                                                       " 0 as newRate9,0 as newRate10," & _
                                                       "(select NVL(plrrate, 0) from plrrate d where d.plrno = b.plrno and d.endingdate = (b.startingdate-1) and rownum < 2) " & _
                                                       " as oldrate1,0 as oldrate2,0 as oldrate3,0 as oldrate4," & _
                                                        "0 as oldrate5,0 as oldrate6,0 as oldrate7,0 as oldrate8, " & _
                                                        " 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate,0 as crpattern, " & _
                                                        "0 as drpattern, " & _
                                                        " b.plrno as plrpattern, 0 as fldsiq,at.CurrencyCode,at.AlphaCode "
                    Else
                        mstrSQLQuery = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                                                      "b.plrrate as newRate1, " & _
                                                      " 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,0 as newRate7, " & _
                                                      "0 as newRate8, " & _
                                                      " 0 as newRate9,0 as newRate10," & _
                                                      "(select  top 1 ISNULL(plrrate, 0) from plrrate d where d.plrno = b.plrno and d.endingdate = dateadd(Day, -1, b.startingdate)) " & _
                                                      " as oldrate1,0 as oldrate2,0 as oldrate3,0 as oldrate4," & _
                                                       "0 as oldrate5,0 as oldrate6,0 as oldrate7,0 as oldrate8, " & _
                                                       " 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate,0 as crpattern, " & _
                                                       "0 as drpattern, " & _
                                                       " b.plrno as plrpattern, 0 as fldsiq,at.CurrencyCode,at.AlphaCode "
                    End If

                    If mShowSecondDate = True Then
                        If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,(Select regionDate from RegionDateMst where EnglishDate = b.StartingDate) as oStartingDate"
                    Else
                        If objclscallreport.mByteReportType <> 2 Then mstrSQLQuery += " ,'' as oStartingDate"
                    End If
                    ' As in the other branches, the WHERE clause is left open, so the common
                    ' filters below can be appended with "and".
                    mstrSQLQuery += " from accountmaster a, plrrate b, accounts c, customer e,AccountType at " & _
                                    " Where a.PLR = b.PLRNo and at.code =c.Actype And a.Acno = c.Acno " & _
                                    "And c.CustomerNumber = e.Code  and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) "

                    mstrSQLQuery = mstrSQLQuery & " and c.basetype = " & baseType

                    If currencyCode <> "ALL" Then
                        mstrSQLQuery = mstrSQLQuery & " and c.currencycode='" & Replace(currencyCode, "'", "''") & "'"
                    End If
            End Select

            ' Each of the six branches leaves its WHERE clause open for this common tail. BETWEEN
            ' makes both the date range and the account range inclusive. The dates are written as
            ' strings by GetDateStringForSQL, and the account numbers as bare numbers.
            mstrSQLQuery = mstrSQLQuery & " and b.startingdate between '" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                                     "and '" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                                     " And c.acno Between " & mdblStAcNo & " And " & mdblEndAcNo

            ' Head office can span a range of branches from the optional arguments, which default
            ' to 0 and 0. Any other branch sees only its own accounts.
            If mBranchCode = HOBRANCHCODE Then
                mstrSQLQuery = mstrSQLQuery + " and c.branchcode between " & mlngStBranch & " and " & mlngEnBranch
            Else
                mstrSQLQuery = mstrSQLQuery & " and c.branchcode = " & mBranchCode
            End If
            ' Each sort starts with the account type alpha code, so rows group by account type
            ' first. A mintOrder other than 1 to 3 adds no ORDER BY.
            Select Case mintOrder
                Case 1  'AcNo Wise
                    mstrSQLQuery = mstrSQLQuery & " order by at.AlphaCode,c.acno"
                Case 2  'startdate WISE
                    mstrSQLQuery = mstrSQLQuery & " order by at.AlphaCode,b.startingdate"
                Case 3  'Name WISE
                    mstrSQLQuery = mstrSQLQuery & " order by at.AlphaCode,c.name"
            End Select
            ' The final query text is logged under the function name before it runs.
            Call AddToLog("GetIntRateChange", mstrSQLQuery)

            ' With no rows, the loaded template is released and Nothing is returned with blndata
            ' set to False.
            rsTemp = OpenDataTable(mstrSQLQuery, "", True)
            If rsTemp.Rows.Count <= 0 Then
                blndata = False
                GetIntRateChange = Nothing
                CloseRateChangeReport(objclscallreport)
                GoTo PROC_EXIT
            End If

            ' The data is bound only after the row check, so an empty result never reaches the
            ' report.
            objclscallreport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
            ' The header assignments share one Try with an empty Catch. If a text object is
            ' missing from the template, the assignments after it are skipped, but the report is
            ' still returned.
            Try
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                ' DetailSection2 is shown only when a second date is wanted. With report type 2,
                ' its suppression is left as the template defines it.
                If mShowSecondDate = True Then
                    If Not objclscallreport.mByteReportType = 2 Then
                        objclscallreport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                    End If
                Else
                    If Not objclscallreport.mByteReportType = 2 Then
                        objclscallreport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                    End If
                End If
            Catch xpr

            End Try
            ' The title names the rate source chosen by mintRateSelection. A value outside 1 to 6
            ' leaves just the prefix.
            mSecondHead = "Rate Change Register For "
            Select Case mintRateSelection
                Case 1
                    mSecondHead = mSecondHead + "Cr Interest"
                Case 2
                    mSecondHead = mSecondHead + "Dr Interest"
                Case 3
                    mSecondHead = mSecondHead + "Pnl Interest"
                Case 4
                    mSecondHead = mSecondHead + "Ag. Clearing"
                Case 5
                    mSecondHead = mSecondHead + "FLDSIQ"
                Case 6
                    mSecondHead = mSecondHead + "PLR Rate "
            End Select

            ' For example, selection 2 with accounts 100 to 200 gives "Rate Change Register For Dr
            ' Interest Date : <start> To <end> A/c No : 100 To 200". The regional suffixes appear
            ' only when a second date was prepared above.
            mSecondHead = mSecondHead & " Date : " & mvarStDate.ToString("dd/MM/yyyy") & mstrHeadReg & " To " & mvarEnDate.ToString("dd/MM/yyyy") & mSecondHeadReg & " A/c No : " & mdblStAcNo & " To " & mdblEndAcNo
            If mBranchCode = HOBRANCHCODE Then
                ' The branch range is printed only for head office, matching the filter applied to
                ' the query.
                mSecondHead = mSecondHead & " Branch : " & mlngStBranch & " To " & mlngEnBranch
            End If

            Try
                ' The working date and its optional regional form close the title. A missing title
                ' object is ignored by the empty Catch.
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSecondHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy") & mstrHeading
            Catch gPr

            End Try

            ' On success, the local holder is dropped but the report is neither closed nor
            ' disposed. The returned ReportDocument passes to the caller.
            blndata = True
            GetIntRateChange = objclscallreport.m_Report
            rsTemp = Nothing
            objclscallreport = Nothing
        Catch hXPr
            CloseRateChangeReport(objclscallreport)
            Throw LANVOVEXError(hXPr, "GetIntRateChange", g_modName, True)
        End Try
' Early exits land here and return whatever GetIntRateChange currently holds, which is Nothing on
' every jump.
PROC_EXIT:

    End Function

    ''' <summary>
    ''' Returns the overdrawn discretion report for one day, using template 260 and a stored
    ''' procedure in either dialect. mWorkingDate is typed Object, so its comparison with the report
    ''' date is late-bound. The Finally block below decides whether the report is released.
    ''' </summary>
    Private Function GetOverDrawnDiscretion(ByRef blndata As Boolean, ByVal mvrReportFor As Date, ByVal mWorkingDate As Object, _
                                         ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mToBrCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objclscallreport As clsCallReport = New clsCallReport
        Dim mSqlCmd As System.Data.OracleClient.OracleCommand
        Dim rsTemp As DataTable = New DataTable
        Dim mSqlserver As clsSqlServer = New clsSqlServer
        Dim mTableName As String = String.Empty
        Dim xpr As Exception
        Dim UexPr As Exception
        Dim DexPr As Exception

        ' The command object is created only in the DBType 2 path, so it starts as Nothing for the
        ' other path.
        mSqlCmd = Nothing

        Try
            ' The current day's rows are read from dailytransactions. Any other report date uses
            ' the monthly table name from GetTrnMonthTableName, and the procedure receives that
            ' name as a parameter.
            mTableName = "dailytransactions"
            If mvrReportFor <> mWorkingDate Then
                mTableName = GetTrnMonthTableName(mvrReportFor, True)
            End If

            GetOverDrawnDiscretion = Nothing
            ' A failed template load jumps to PROC_EXIT without touching blndata, and the Finally
            ' block still runs on the way out.
            If objclscallreport.GetReport(260, RptFileTypeEnum.RPT, True) = False Then GoTo PROC_EXIT
            If DBType = 2 Then
                mSqlCmd = New System.Data.OracleClient.OracleCommand
                ' Parameters are added by name. The io_cv1 output cursor is how the procedure
                ' hands its result rows back to OpenDataTableWithSP_Oracle.
                mSqlCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                mSqlCmd.Parameters.Add("p_trndate", OracleType.DateTime).Value = mvrReportFor
                mSqlCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mWorkingDate
                mSqlCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTableName
                mSqlCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                mSqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                ' dExceptionalProcedure creates the procedure as VSTL_REPEXCPOverdrawnDiscr on Oracle
                ' and as VSTL_REPEXCPOverdrawnDiscretion on SQL Server, the name the SQL Server call
                ' below uses.
                rsTemp = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPOverdrawnDiscr", mSqlCmd, 0)
            Else
                ' The upper bound 5 gives six slots, one for each parameter built below.
                Dim mParam(5) As SqlClient.SqlParameter

                mParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                mParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                mParam(2) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input)
                mParam(3) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                mParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                ' @ReturnVal captures the procedure's return value and is not read again here.
                mParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                rsTemp = OpenDataTableWithStoredProc("VSTL_REPEXCPOverdrawnDiscretion", mParam, False, 0, True)
            End If

            ' With no rows, blndata is set False so the Finally block closes and disposes the
            ' template.
            If rsTemp.Rows.Count <= 0 Then
                blndata = False
                GetOverDrawnDiscretion = Nothing
                GoTo PROC_EXIT
            End If

            ' Binds the rows to the template's first table only after the empty check has passed.
            objclscallreport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
            ' All four header objects sit in Area1. A missing object ends the remaining
            ' assignments silently, but the report is still returned.
            Try
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                DirectCast(objclscallreport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "OverDrawn Discretion As On " & mvrReportFor.ToString("dd/MMM/yyyy")
            Catch xpr
            End Try
            ' On success, blndata is True, so the Finally block leaves the report open for the
            ' caller.
            blndata = True
            GetOverDrawnDiscretion = objclscallreport.m_Report

        Catch UexPr

            ' blndata is forced False before rethrowing, so the Finally block releases the report
            ' as the exception leaves.
            blndata = False
            Throw LANVOVEXError(UexPr, "GetOverDrawnDiscretion", g_modName, True)

        Finally
            ' This Finally block runs on every exit, including the GoTo jumps to PROC_EXIT and a
            ' rethrown error. The report is closed and disposed only while blndata is False. Since
            ' blndata is set False here only when no rows come back or an error is rethrown, on
            ' other paths the value the caller passed in decides.
            If blndata = False Then
                If Not objclscallreport.m_Report Is Nothing Then
                    Try
                        ' Close is guarded on its own, so a failing Close still lets Dispose run.
                        objclscallreport.m_Report.Close()
                    Catch DexPr

                    End Try
                    objclscallreport.m_Report.Dispose()
                    objclscallreport.m_Report = Nothing
                    objclscallreport = Nothing
                End If
            End If
        End Try

' Early exits reach here after the Finally block has run, and return Nothing.
PROC_EXIT:

    End Function

    ''' <summary>
    ''' Releases a clsCallReport's loaded report, tolerating a null holder or a null report.
    ''' GetIntRateChange calls it on both its empty-result path and its error path.
    ''' </summary>
    Private Sub CloseRateChangeReport(ByVal objReport As clsCallReport)
        If objReport Is Nothing OrElse objReport.m_Report Is Nothing Then Exit Sub
        Try
            ' Errors from Close are swallowed so that Dispose below always runs.
            objReport.m_Report.Close()
        Catch
        End Try
        objReport.m_Report.Dispose()
        ' Clearing the reference makes a second call return at the guard instead of disposing
        ' twice.
        objReport.m_Report = Nothing
    End Sub
#End Region

End Class
