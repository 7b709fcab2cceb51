' Builds read-only SQL for interest reports and returns each result as a DataTable. The reports
' cover rate-change advices for credit, debit, penal, PLR and FLDSIQ rates, the change-history
' forms of three of them, interest distribution pairs, applied and paid interest, and branch or
' account-type summaries. Most report methods read range properties that the caller must set
' beforehand. The properties only store values, and each method concatenates the current ones into
' its SQL text when it runs. Where Oracle and SQL Server need different syntax, DBType picks one
' of two texts. OpenDataTable runs the text, and failures inside each method's Try are rethrown
' through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports System.Transactions
Partial Public Class dIntAdvice
    Inherits DataCommon

    '------------------------------
    '   MODULE NAME
    '------------------------------
    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dIntAdvice"
    ''' <summary>
    ''' Every method hands its query to OpenDataTable under this one name, so each returned
    ''' DataTable is called IntRateMaster whatever tables the query actually reads.
    ''' </summary>
    Protected Const TableName = "IntRateMaster"


    '-----------------------
    'PROPERTIES DECLARATIONS
    '-----------------------
    Private mvarRegister As Byte
    ''' <summary>
    ''' Short field behind a Byte property. With Option Strict Off the getter narrows it back to
    ''' Byte implicitly, which cannot overflow while the Byte setter is the only writer shown,
    ''' because that setter can only store 0 to 255.
    ''' </summary>
    Private mvarSelectionSlab As Short
    ''' <summary>
    ''' Inclusive lower branch bound, written unquoted into a BETWEEN clause. The column it bounds
    ''' depends on the method: the accounts, accountmaster, IntAppliedDetails, transaction or
    ''' BranchMaster branch code. The same branch numbers can therefore select different rows in
    ''' different reports.
    ''' </summary>
    Private mvarStartBranch As Integer
    Private mvarEndBranch As Integer
    ''' <summary>
    ''' Held as Object rather than Date, so whatever the caller assigns is kept as it is until a
    ''' method formats it. The default is Nothing, and no setter here checks that a date was given.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarEndDate As Object
    ''' <summary>
    ''' Double holds the account-number bound. Concatenation with &amp; turns it into text through
    ''' VB's default number-to-string conversion, so it enters the SQL unquoted as a plain number.
    ''' </summary>
    Private mvarStartAcNo As Double
    Private mvarEndAcNo As Double
    ''' <summary>
    ''' Stays Nothing until set. Trim of Nothing returns an empty string, so fGetOrderByStr treats
    ''' an unset OrderBy the same as a blank one and returns no ORDER BY clause.
    ''' </summary>
    Private mvarOrderBy As String
    Private mvarRepDate As Object
    ''' <summary>
    ''' Inclusive account-type code range. Only fAcTypeBrWiseSummary reads it, where it bounds
    ''' AcT.Code.
    ''' </summary>
    Private mvarStartAcType As Short
    Private mvarEndAcType As Short


    '=====================
    'PROPERTIES DEFINITION
    '=====================
    Public Property Register() As Byte
        Get
            Register = mvarRegister
        End Get
        Set(ByVal Value As Byte)
            mvarRegister = Value
        End Set
    End Property


    ''' <summary>
    ''' The backing field is Short but the property is Byte, so only values 0 to 255 can reach the
    ''' field through this setter.
    ''' </summary>
    Public Property SelectionSlab() As Byte
        Get
            SelectionSlab = mvarSelectionSlab
        End Get
        Set(ByVal Value As Byte)
            mvarSelectionSlab = Value
        End Set
    End Property

    ''' <summary>
    ''' No property setter in this class validates its value or compares one bound with the other.
    ''' The report methods use whatever is held at the moment they are called, so a property set
    ''' after a call has no effect on that call's result.
    ''' </summary>
    Public Property StartBranch() As Integer
        Get
            StartBranch = mvarStartBranch
        End Get
        Set(ByVal Value As Integer)
            mvarStartBranch = Value
        End Set
    End Property

    ''' <summary>
    ''' Every SQL method reads this with StartBranch except GetDataForZeroInterest, which takes its
    ''' branch range as arguments, and fAcTypeBrWiseSummary, which takes an optional single branch
    ''' code instead.
    ''' </summary>
    Public Property EndBranch() As Integer
        Get
            EndBranch = mvarEndBranch
        End Get
        Set(ByVal Value As Integer)
            mvarEndBranch = Value
        End Set
    End Property

    ''' <summary>
    ''' Account-number bound applied to a.acno, b.acno or c.acno, depending on the method.
    ''' fBrAcTypeWiseSummary and fAcTypeBrWiseSummary read no account range, and
    ''' GetDataForZeroInterest takes its own as arguments.
    ''' </summary>
    Public Property StartAcNo() As Double
        Get
            StartAcNo = mvarStartAcNo
        End Get
        Set(ByVal Value As Double)
            mvarStartAcNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Spelled EndAcno here while the field is mvarEndAcNo. VB names are case-insensitive, so every
    ''' query's reference to EndAcno reaches this property.
    ''' </summary>
    Public Property EndAcno() As Double
        Get
            EndAcno = mvarEndAcNo
        End Get
        Set(ByVal Value As Double)
            mvarEndAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as Object and passed to GetDateStringForSQL, or to CDate in the SQL Server
    ''' interest-paid query. The value must be something those accept.
    ''' </summary>
    Public Property StartDate() As Object
        Get
            StartDate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Upper date bound, inclusive in every BETWEEN that uses it. fGetForwardInt also matches
    ''' interestcalchistory.inttodate to it exactly. On Oracle, fGetSBCAIntPaidDetails uses it to
    ''' pick the balance of that exact day, and on SQL Server it picks the credit rate period
    ''' containing it.
    ''' </summary>
    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal Value As Object)
            mvarEndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated list of numeric codes, for example 1,2. Only fGetOrderByStr reads it, and
    ''' each code maps to a column there.
    ''' </summary>
    Public Property OrderBy() As String
        Get
            OrderBy = mvarOrderBy
        End Get
        Set(ByVal Value As String)
            mvarOrderBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only by the two summary methods, which match a single apply date rather than a range.
    ''' </summary>
    Public Property RepDate() As Object
        Get
            RepDate = mvarRepDate
        End Get
        Set(ByVal Value As Object)
            mvarRepDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Lower account-type bound. Like EndAcType, it is used only by fAcTypeBrWiseSummary. Both are
    ''' Short, so only codes up to 32767 can be expressed as bounds.
    ''' </summary>
    Public Property StartAcType() As Short
        Get
            StartAcType = mvarStartAcType
        End Get
        Set(ByVal Value As Short)
            mvarStartAcType = Value
        End Set
    End Property


    Public Property EndAcType() As Short
        Get
            EndAcType = mvarEndAcType
        End Get
        Set(ByVal Value As Short)
            mvarEndAcType = Value
        End Set
    End Property


    ''' <summary>
    ''' The credit-rate-pattern change report. Each pattern period starting between StartDate and
    ''' EndDate is joined to every account using that pattern. Branch, account and date bounds are
    ''' all inclusive. All rate reports here return the same column names, filling unused rate slots
    ''' and pattern columns with 0. Column order differs between the two database texts, so read the
    ''' columns by name.
    ''' </summary>
    Public Function fGetCrPattern() As DataTable
        ' Holds the whole statement. Every value is concatenated into it as text, and the query
        ' carries no parameters, so the properties' current values are fixed into the string once
        ' it has been built.
        Dim mSQLStr As String
        Try
            mSQLStr = ""
            ' Only Oracle is tested here; every other DBType gets the SQL Server text, and the
            ' other rate methods follow the same rule except fGetAgClPattern.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Old rates come from the period of the same code that ends the day before the new
                ' period starts. A period starting on the 1st matches an old row ending on the
                ' last day of the previous month. With no such row the old rate is NULL; NVL and
                ' ISNULL only replace a null rate inside a row that was found.
                mSQLStr = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                            " b.rate4 as newRate4,b.rate5 as newRate5,b.rate6 as newRate6,b.rate7 as newRate7, " & _
                            " b.rate8 as newRate8,b.rate9 as newRate9,b.rate10 as newRate10, " & _
                            " c.CurrencyCode,(select max(NVL(rate1,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate1 ," & _
                            "(select max(NVL(rate2,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate2," & _
                            "(select max(NVL(rate3,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate3 ," & _
                            "(select max(NVL(rate4,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate4 , " & _
                            "(select max(NVL(rate5,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate5 ," & _
                            "(select max(NVL(rate6,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate6 , " & _
                            "(select max(NVL(rate7,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As  oldrate7 ," & _
                            "(select max(NVL(rate8,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate8, " & _
                            "(select max(NVL(rate9,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As oldrate9, " & _
                            "(select max(NVL(rate10,0)) from creditratepattern d where code = b.code and endingdate = b.Startingdate - 1 and rownum < 2) As  oldrate10 ," & _
                            "b.StartingDate , b.EndingDate, b.code as crpattern, 0 as drpattern, 0 as plrpattern, 0 as fldsiq " & _
                            "from accountmaster a, creditratepattern b, accounts c, customer e " & _
                            " Where a.crpattern = b.Code And a.AcNo = c.AcNo And c.CustomerNumber = e.Code and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno
            Else
                ' SQL Server form. dateadd(Day,-1,STARTINGDATE) finds the predecessor period, so a
                ' period starting on the 15th looks for a row of the same code ending on the 14th.
                ' TOP 1 keeps the scalar subquery to a single row, and the alias = expression form
                ' is SQL Server syntax. The join gives one row per account per matching period: an
                ' account on pattern 7, whose pattern has periods starting on the 1st and the 15th
                ' inside the range, gets two rows.
                mSQLStr = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                            " b.rate4 as newRate4,b.rate5 as newRate5,b.rate6 as newRate6,b.rate7 as newRate7, " & _
                            " b.rate8 as newRate8,b.rate9 as newRate9,b.rate10 as newRate10, " & _
                            "c.CurrencyCode,oldrate1 =(select top 1 ISNULL(rate1,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate2 =(select top 1 ISNULL(rate2,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate3 =(select top 1 ISNULL(rate3,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate4 =(select top 1 ISNULL(rate4,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate5 =(select top 1 ISNULL(rate5,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate6 =(select top 1 ISNULL(rate6,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate7 =(select top 1 ISNULL(rate7,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate8 =(select top 1 ISNULL(rate8,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate9 =(select top 1 ISNULL(rate9,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),oldrate10 =(select top 1 ISNULL(rate10,0) from creditratepattern d where code = b.code and endingdate = dateadd(Day,-1,b.STARTINGDATE)),b.StartingDate , b.EndingDate, b.code as crpattern, 0 as drpattern, 0 as plrpattern,0 as fldsiq from accountmaster a, creditratepattern b, accounts c, customer e" & _
                            " Where a.crpattern = b.Code And a.Acno = c.Acno And c.CustomerNumber = e.Code and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno

            End If

            ' All the filters above are inclusive BETWEEN ranges. A start bound above its end
            ' bound returns an empty table, not an error.
            fGetCrPattern = OpenDataTable(mSQLStr, TableName, True)
        Catch ex As Exception
            ' The exception is rethrown as whatever LANVOVEXError returns, given this method's name
            ' and gModuleName. Every method below follows the same pattern.
            Throw LANVOVEXError(ex, "fGetCrPattern", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' An account matches a pattern when any of its five penal-pattern fields equals the type.
    ''' Because the five tests are ORed in one join, an account gives one row per pattern period
    ''' however many of its fields hold that type. Only slot 1 carries a rate.
    ''' </summary>
    Public Function fGetFLDSIQ() As DataTable
        Dim SQLStr As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The old rate is looked up by fldsiqtype alone. It is therefore the predecessor
                ' period of the same type, whichever of the five account fields selected that
                ' type. For example, a type 3 period starting on the 10th takes oldrate1 from the
                ' fldsiqrate of the type 3 period ending on the 9th. The other nine old and new
                ' slots are literal 0.
                SQLStr = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            " b.fldsiqrate as newRate1, 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5, " & _
                            " 0 as newRate6,0 as newRate7, 0 as newRate8, 0 as newRate9,0 as newRate10," & _
                            "(select max(nvl(fldsiqrate,0)) from fldsiqratepattern d where  fldsiqtype = b.fldsiqtype and endingdate = b.startingdate -1 and rownum < 2) As oldrate1, " & _
                            " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5, c.CurrencyCode, " & _
                            " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9,0 as oldrate10," & _
                            " b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern, 0 as plrpattern, b.fldsiqtype as fldsiq " & _
                            " from accountmaster a, fldsiqratepattern b, accounts c, customer e " & _
                            " Where (a.limitpenalpattern = b.fldsiqtype or a.docpenalpattern=b.fldsiqtype  or " & _
                            " a.stockpenalpattern = b.fldsiqtype or a.inspenalpattern = b.fldsiqtype  or " & _
                            " a.qispenalpattern = b.fldsiqtype) " & _
                            " and a.Acno = c.Acno and c.customernumber= e.code " & _
                            " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                            " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno
            Else

                ' Same joins and filters as the Oracle text. Only the lookup syntax and the column
                ' order differ, so a change to one text needs the same change in the other to keep
                ' both databases returning the same rows.
                SQLStr = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin, " & _
                     " b.fldsiqrate as newRate1, 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5, " & _
                     " 0 as newRate6,0 as newRate7, 0 as newRate8, 0 as newRate9,0 as newRate10," & _
                    "  oldrate1 =(select top 1 isnull(fldsiqrate,0) from fldsiqratepattern d where  fldsiqtype = b.fldsiqtype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                     " c.CurrencyCode, " & _
                     " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,  " & _
                     " 0 as oldrate8, 0 as oldrate9,0 as oldrate10," & _
                        " b.StartingDate , b.EndingDate, " & _
                        " 0 as crpattern, 0 as drpattern, 0 as plrpattern, b.fldsiqtype as fldsiq " & _
                        " from accountmaster a, fldsiqratepattern b, accounts c, customer e " & _
                        " Where (a.limitpenalpattern = b.fldsiqtype or a.docpenalpattern=b.fldsiqtype  or " & _
                        "a.stockpenalpattern = b.fldsiqtype or a.inspenalpattern = b.fldsiqtype  or " & _
                        "a.qispenalpattern = b.fldsiqtype) " & _
                        " and a.Acno = c.Acno and c.customernumber= e.code " & _
                        " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                        " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno


            End If
            fGetFLDSIQ = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetFLDSIQ", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Rates come from the PLR table through a.PLR. Only slot 1 is used, and the old rate is the
    ''' PLR period of the same number ending the day before the new start.
    ''' </summary>
    Public Function fGetPLRPattern() As DataTable
        Dim mSQLStr As String
        Try

            mSQLStr = ""

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Each account joins to every plrrate period of its PLR number that starts in the
                ' date range, giving one row per account per period. plrpattern carries the PLR
                ' number, and the crpattern, drpattern and fldsiq columns are 0.
                mSQLStr = " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            "b.plrrate as newRate1, " & _
                            " 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8, " & _
                            " 0 as newRate9,0 as newRate10, c.CurrencyCode, " & _
                            " (select max(nvl(plrrate,0)) from plrrate d where plrno = b.plrno and endingdate = b.startingdate - 1 and rownum < 2) As oldrate1 , " & _
                            " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,0 as oldrate8, " & _
                            " 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern, " & _
                            " b.plrno as plrpattern, 0 as fldsiq " & _
                            " from accountmaster a, plrrate b, accounts c, customer e " & _
                            " Where a.PLR = b.plrno And a.AcNo = c.AcNo And c.CustomerNumber = e.Code " & _
                            " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                            " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno
            Else
                ' A PLR period starting on the 10th finds its old rate in the same plrno's period
                ' ending on the 9th. If the earlier period ended on the 8th instead, no row
                ' matches and oldrate1 is NULL rather than 0.
                mSQLStr = " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                           "b.plrrate as newRate1, " & _
                           " 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8, " & _
                           " 0 as newRate9,0 as newRate10, c.CurrencyCode, " & _
                           "  oldrate1 =(select top 1 isnull(plrrate,0) from plrrate d where plrno = b.plrno and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                           " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,0 as oldrate8, " & _
                           " 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern, " & _
                           " b.plrno as plrpattern, 0 as fldsiq " & _
                           " from accountmaster a, plrrate b, accounts c, customer e " & _
                           " Where a.PLR = b.plrno And a.AcNo = c.AcNo And c.CustomerNumber = e.Code " & _
                            " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                            " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno

            End If
            ' None of the rate-change or change-history reports adds an ORDER BY, so their rows
            ' come back in whatever order the database produces. A caller that needs a fixed order
            ' must sort the returned table.
            fGetPLRPattern = OpenDataTable(mSQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetPLRPattern", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Reads IntRateMaster rows with ratetype 2, which give rate slots 1 to 5 and put ratetype in
    ''' drpattern. The old rates come from the row for the same account that ends the day before,
    ''' and acno, ratetype and the ending date are matched.
    ''' </summary>
    Public Function fGetDrPattern() As DataTable
        Dim SQLStr As String
        Try
            SQLStr = ""

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' IntRateMaster rows are per account, so b joins accounts directly and
                ' accountmaster is not needed. The old-rate subqueries test acno = c.acno as well
                ' as ratetype, so an account's previous rate is taken only from its own rows.
                ' Because the outer filter fixes ratetype at 2, d.ratetype = b.ratetype also means
                ' 2 here.
                SQLStr = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                             "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                             " b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8,0 as newRate9,0 as newRate10, " & _
                             "  (select max(nvl(rate1,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate1 , " & _
                             " (select max(nvl(rate2,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate2 , " & _
                             " (select max(nvl(rate3,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate3 , " & _
                             " (select max(nvl(rate4,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate4 , " & _
                             " (select max(nvl(rate5,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate5 , " & _
                             " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, " & _
                             "b.StartingDate , b.EndingDate, " & _
                             " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq, c.CurrencyCode " & _
                             " from accounts c, IntRateMaster b, customer e " & _
                             " Where c.Acno = b.Acno And c.CustomerNumber = e.Code " & _
                             " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                             " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                             " and b.ratetype =2 "
            Else

                ' Example: account 1001 has a ratetype 2 row starting on the 16th. Its rate1 to
                ' rate5 become newRate1 to newRate5, and the same slots of its ratetype 2 row
                ' ending on the 15th become oldRate1 to oldRate5. With no row ending on the 15th,
                ' all five old rates are NULL.
                SQLStr = "select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                             "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                             " b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8,0 as newRate9,0 as newRate10, " & _
                             "  oldrate1 =(select top 1 isnull(rate1,0) from IntRateMaster  d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate2 =(select top 1 isnull(rate2,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate3 =(select top 1 isnull(rate3,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate4 =(select top 1 isnull(rate4,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate5 =(select top 1 isnull(rate5,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, " & _
                             "b.StartingDate , b.EndingDate, " & _
                             " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq, c.CurrencyCode " & _
                             " from accounts c, IntRateMaster b, customer e " & _
                             " Where c.Acno = b.Acno And c.CustomerNumber = e.Code " & _
                             " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                             " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                             " and b.ratetype =2 "

            End If
            fGetDrPattern = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetDrPattern", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as fGetDrPattern but restricted to ratetype 3.
    ''' </summary>
    Public Function fGetPenalPattern() As DataTable
        Dim SQLStr As String

        Try

            SQLStr = ""

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                ' This text differs from fGetDrPattern's only in the ratetype literal, so the
                ' correlated lookups keep to ratetype 3 rows of the same account. Changes made to
                ' one of the three IntRateMaster methods need repeating in the other two to keep
                ' their table shapes alike.
                SQLStr = " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                             "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                             " b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8,0 as newRate9,0 as newRate10, " & _
                             "  (select max(nvl(rate1,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate1 , " & _
                             " (select max(nvl(rate2,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate2 , " & _
                             " (select max(nvl(rate3,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate3 , " & _
                             "  (select max(nvl(rate4,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate4 , " & _
                             " (select max(nvl(rate5,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate5, " & _
                             " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, " & _
                             "b.StartingDate , b.EndingDate, " & _
                             " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq, c.CurrencyCode " & _
                             " from accounts c, IntRateMaster b, customer e " & _
                             " Where c.Acno = b.Acno And c.CustomerNumber = e.Code " & _
                             " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                             " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                             " and b.ratetype =3 "


            Else
                ' drpattern carries b.ratetype, so every row from this method has 3 there, while
                ' rows from fGetDrPattern have 2 and rows from fGetAgClPattern have 4.
                SQLStr = " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                            " b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8,0 as newRate9,0 as newRate10, " & _
                            "  oldrate1 =(select top 1 isnull(rate1,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                            " oldrate2 =(select top 1 isnull(rate2,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                            " oldrate3 =(select top 1 isnull(rate3,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                            " oldrate4 =(select top 1 isnull(rate4,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                            " oldrate5 =(select top 1 isnull(rate5,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                            " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, " & _
                            "b.StartingDate , b.EndingDate, " & _
                            " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq, c.CurrencyCode " & _
                            " from accounts c, IntRateMaster b, customer e " & _
                            " Where c.Acno = b.Acno And c.CustomerNumber = e.Code " & _
                            " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                            " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                            " and b.ratetype =3 "

            End If
            fGetPenalPattern = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetPenalPattern", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as fGetDrPattern but restricted to ratetype 4.
    ''' </summary>
    Public Function fGetAgClPattern() As DataTable
        Dim mSQLStr As String

        Try

            mSQLStr = ""
            ' This test is the reverse of the other methods. Only SQL Server gets the dateadd
            ' text, and every other DBType, not just Oracle, gets the NVL/rownum text.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' mSQLStr is empty at this point, so appending to it gives the same result as
                ' assigning.
                mSQLStr = mSQLStr & " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                             "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                             " b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8,0 as newRate9,0 as newRate10, " & _
                             "  oldrate1 =(select top 1 isnull(rate1,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate2 =(select top 1 isnull(rate2,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate3 =(select top 1 isnull(rate3,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate4 =(select top 1 isnull(rate4,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " oldrate5 =(select top 1 isnull(rate5,0) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = dateadd(Day,-1,b.startingdate)), " & _
                             " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, " & _
                             "b.StartingDate , b.EndingDate, " & _
                             " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq, c.CurrencyCode " & _
                             " from accounts c, IntRateMaster b, customer e " & _
                             " Where c.Acno = b.Acno And c.CustomerNumber = e.Code " & _
                             " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                             " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                             " and b.ratetype =4 "

            Else
                ' Apart from the reversed DBType test, this text matches the Oracle text of the
                ' two methods above, with ratetype 4. Both branches here select the columns in the
                ' same order, CurrencyCode last.
                mSQLStr = mSQLStr & " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                           "b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                           " b.rate4 as newRate4,b.rate5 as newRate5,0 as newRate6,0 as newRate7, 0 as newRate8,0 as newRate9,0 as newRate10, " & _
                           "  (select max(nvl(rate1,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate1 , " & _
                           " (select max(nvl(rate2,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate2 , " & _
                           " (select max(nvl(rate3,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate3 , " & _
                           "  (select max(nvl(rate4,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate4 , " & _
                           " (select max(nvl(rate5,0)) from IntRateMaster d where acno = c.acno and d.ratetype = b.ratetype and endingdate = b.startingdate - 1 and rownum < 2) As oldrate5, " & _
                           " 0 as oldrate6,0 as oldrate7,0 as oldrate8,0 as oldrate9, 0 as oldrate10, " & _
                           "b.StartingDate , b.EndingDate, " & _
                           " 0 as crpattern, b.ratetype as drpattern, 0 as plrpattern, 0 as fldsiq, c.CurrencyCode " & _
                           " from accounts c, IntRateMaster b, customer e " & _
                           " Where c.Acno = b.Acno And c.CustomerNumber = e.Code " & _
                           " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                           " and c.branchcode between " & StartBranch & " and " & EndBranch & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                           " and b.ratetype =4 "

            End If
            fGetAgClPattern = OpenDataTable(mSQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetAgClPattern", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Pairs interest-distribution voucher legs dated StartDate to EndDate. Each pair returns its
    ''' From and To amount, account and CrDr side, plus the From leg's trnDate. The voucher type and
    ''' the date range are applied inside each derived table, but the branch and account ranges are
    ''' applied only to the From leg a. A To leg outside those ranges is therefore still paired and
    ''' returned. The voucher type enum is concatenated into the text as its numeric value.
    ''' </summary>
    Public Function fGetIntDistribution() As DataTable
        Dim SQLStr As String

        Try

            ' Each distribution voucher is joined with itself on Auto. Every leg therefore pairs
            ' with every leg of the same voucher, itself included. A voucher with three legs
            ' yields nine rows before the branch and account filters.
            SQLStr = "select a.amount as FromAmt, a.AcNo as FromAcNo, a.crdr as FromCrDr, a.trnDate ," & _
                     " b.Amount as ToAmt,b.acno as ToACno, b.CrDr as ToCrDr " & _
                     " From (" & dbHelper.GetSelectQuery("dailytransactions") & " Where VoucherType = " & EnumVoucherTypes.InterestDistribution & " and trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "') a, " & _
                     "  (" & dbHelper.GetSelectQuery("dailytransactions") & "  Where VoucherType = " & EnumVoucherTypes.InterestDistribution & " and trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "') b" & _
                     " Where a.Auto = b.auto" & _
                     " AND a.Branchcode between " & StartBranch & " AND " & EndBranch & " AND a.AcNo between " & StartAcNo & " AND " & EndAcno

            ' UNION, not UNION ALL, so rows identical in every column are returned once. That
            ' applies across the daily and monthly halves and within each half.
            SQLStr = SQLStr & " UNION "

            ' Monthly half. Legs are paired within monthlytransactions only, so a voucher whose
            ' legs sit partly in the daily table and partly in the monthly one is never paired
            ' across the two. Leg b selects the dailytransactions field list from
            ' monthlytransactions, so that table must have every column the daily field list
            ' names.
            SQLStr = SQLStr & " select a.amount as FromAmt, a.AcNo as FromAcNo, a.crdr as FromCrDr, a.trnDate , " & _
                     " b.Amount as ToAmt,b.acno as ToACno, b.CrDr as ToCrDr " & _
                     " From (" & dbHelper.GetSelectQuery("monthlytransactions") & " Where VoucherType = " & EnumVoucherTypes.InterestDistribution & " and trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "') a, " & _
                     "  (select " & dbHelper.GetFieldNames("dailytransactions") & " from monthlytransactions " & _
                     "  Where VoucherType = " & EnumVoucherTypes.InterestDistribution & " and trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "') b" & _
                     "  Where a.Auto = b.auto  " & _
                     " AND a.Branchcode between " & StartBranch & " AND " & EndBranch & " AND a.AcNo between " & StartAcNo & " AND " & EndAcno

            fGetIntDistribution = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntDistribution", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns all IntAppliedDetails columns for rows whose IntApplyDate, branchcode and acno fall
    ''' in the StartDate to EndDate, StartBranch to EndBranch and StartAcNo to EndAcNo ranges, all
    ''' inclusive. The same text runs on every database. No ORDER BY is added, so row order is
    ''' whatever the database returns.
    ''' </summary>
    Public Function fGetIntAppliedDetails() As DataTable
        Dim SQLStr As String

        Try
            ' The select from GetSelectQuery is aliased "a" directly, so it must end with the
            ' table name.
            SQLStr = dbHelper.GetSelectQuery("IntAppliedDetails") & " a where IntApplyDate Between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and a.branchcode between " & StartBranch & " and " & EndBranch & " and a.acno between " & StartAcNo & " and " & EndAcno

            fGetIntAppliedDetails = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAppliedDetails", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Maps a comma-separated list of numeric codes in OrderBy to an ORDER BY clause: 1 gives AcNo,
    ''' and 2 and 3 both give CustomerNumber. A blank OrderBy returns an empty string, so the result
    ''' can be appended unconditionally. A code CShort cannot convert throws inside the Try.
    ''' </summary>
    Private Function fGetOrderByStr() As String
        Dim pCommaCnt As Byte
        ' Counts the codes handled so far, the final one included. A separator goes before every
        ' code except the first, because the test is TotCommaCnt <> 1 after the count is raised.
        Dim TotCommaCnt As Byte
        ' pPos walks the trimmed text one character at a time from position 1, and TotStrLen is
        ' where it stops.
        Dim pPos, TotStrLen As Integer
        ' pStr collects the characters of the current code. pFinalStr is the clause built so far
        ' and stays empty until the first code is handled.
        Dim pStr, pFinalStr As String
        Try

            TotCommaCnt = 0
            pFinalStr = ""
            If Trim(OrderBy) = "" Then
                fGetOrderByStr = ""
            Else
                ' The trimmed text is written back to the OrderBy property, so callers see it
                ' trimmed afterwards.
                OrderBy = Trim(OrderBy)
                ' The length is taken after trimming, so the loop ends at the last non-space
                ' character.
                TotStrLen = Len(OrderBy)
                pPos = 1

                pStr = ""

                ' Worked example for OrderBy "1,2". Position 1 puts "1" in pStr. The comma at
                ' position 2 raises TotCommaCnt to 1, writes " order by ", maps 1 to "AcNo " and
                ' clears pStr. Position 3 adds "2". Then pPos is 4, past the length of 3, so the
                ' end branch raises the count to 2, adds ", " and maps 2 to "CustomerNumber ". The
                ' result is " order by AcNo , CustomerNumber ".
                Do While True
                    ' A comma closes the current code. The code is converted and mapped, and pStr
                    ' is then cleared so that the next code starts empty.
                    If Mid(OrderBy, pPos, 1) = "," Then
                        pCommaCnt = pPos
                        TotCommaCnt = TotCommaCnt + 1

                        ' The " order by " prefix is written only once, when the first code is
                        ' handled, because pFinalStr is no longer empty afterwards.
                        If pFinalStr = "" Then pFinalStr = " order by "
                        If TotCommaCnt <> 1 Then pFinalStr = pFinalStr & ", "

                        ' CShort is applied to the text collected since the last comma. An empty
                        ' segment, as in "1,,2", holds an empty string that CShort cannot convert,
                        ' so the call throws and the Catch rethrows it through LANVOVEXError.
                        If CShort(pStr) = 3 Then
                            pFinalStr = pFinalStr & "CustomerNumber "
                        ElseIf CShort(pStr) = 2 Then
                            pFinalStr = pFinalStr & "CustomerNumber "
                        ElseIf CShort(pStr) = 1 Then
                            pFinalStr = pFinalStr & "AcNo "
                        End If
                        pStr = ""
                    Else
                        ' Any character other than a comma is added to the current code unchanged,
                        ' whether it is a digit or not.
                        pStr = pStr & Mid(OrderBy, pPos, 1)
                    End If
                    pPos = pPos + 1
                    ' Reaching the end handles the last code, which has no trailing comma. A
                    ' single code such as 3 takes only this path: TotCommaCnt becomes 1, no
                    ' separator is added, and the result is " order by CustomerNumber ". A
                    ' trailing comma, as in "1,", leaves pStr empty here, so CShort throws.
                    If pPos > TotStrLen Then
                        TotCommaCnt = TotCommaCnt + 1

                        If pFinalStr = "" Then
                            pFinalStr = " order by "
                        End If

                        If TotCommaCnt <> 1 Then
                            pFinalStr = pFinalStr & ", "
                        End If

                        If CShort(pStr) = 3 Then
                            pFinalStr = pFinalStr & "CustomerNumber "
                        ElseIf CShort(pStr) = 2 Then
                            pFinalStr = pFinalStr & "CustomerNumber "
                        ElseIf CShort(pStr) = 1 Then
                            pFinalStr = pFinalStr & "AcNo "
                        End If
                        ' Exit Do is the only way out of the Do While True loop. The end test runs
                        ' after every character, so the loop stops once the last character has
                        ' been read.
                        Exit Do
                    End If
                Loop
                ' For a non-blank OrderBy that converts without error, the result begins with "
                ' order by ".
                fGetOrderByStr = pFinalStr
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetOrderByStr", gModuleName, True)
        End Try

    End Function

    
    ''' <summary>
    ''' History version of the credit-pattern report. Rows come from changehistory entries for the
    ''' CrPattern field whose new value is the account's current pattern. Dates are filtered on the
    ''' correction date, not the period start, and branch is taken from accountmaster.
    ''' </summary>
    Public Function fGetCrPatternHist() As DataTable
        Dim SQLStr As String
        Try
            SQLStr = ""
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' f is every changehistory row of the account. g limits f to the field named
                ' CrPattern in table 3 by matching tablecode and fieldcode, and f.newvalue =
                ' b.code keeps changes into the account's current pattern. b has no date filter,
                ' so one history row yields a row for each period of that pattern. The old rates
                ' come from f.oldvalue's period ending the day before the correction: a change on
                ' the 20th reads the old pattern's period ending on the 19th.
                SQLStr = " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            "  b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                            " b.rate4 as newRate4, " & _
                            " b.rate5 as newRate5,b.rate6 as newRate6,b.rate7 as newRate7, " & _
                            " b.rate8 as newRate8, " & _
                            " b.rate9 as newRate9,b.rate10 as newRate10, c.CurrencyCode," & _
                            " (select max(NVL(d.rate1,0)) from creditratepattern d where d.code = f.oldvalue " & _
                            "  and d.endingdate = f.corrdate - 1) As oldrate1 , " & _
                            " (select max(NVL(rate2,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate2," & _
                            " (select max(NVL(rate3,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate3 ," & _
                            " (select max(NVL(rate4,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate4 , " & _
                            " (select max(NVL(rate5,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate5 ," & _
                            " (select max(NVL(rate6,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate6 , " & _
                            " (select max(NVL(rate7,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As  oldrate7 ," & _
                            " (select max(NVL(rate8,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate8, " & _
                            " (select max(NVL(rate9,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As oldrate9,  " & _
                            " (select max(NVL(rate10,0)) from creditratepattern d where code = f.oldvalue  " & _
                            " and endingdate = f.corrdate - 1) As  oldrate10 , " & _
                            " b.StartingDate , b.EndingDate, b.code as crpattern, 0 as drpattern, " & _
                            "0 as plrpattern, 0 as fldsiq  " & _
                            " from accountmaster a, creditratepattern b,accounts c,customer e," & _
                            " changehistory f, tableandfieldnames g  " & _
                            " Where a.CrPattern = b.Code And a.Acno = c.Acno And c.CustomerNumber = e.Code  " & _
                            " and a.acno =f.acno and f.newvalue =b.code  " & _
                            " and g.tablenumber =3 and g.fieldname ='CrPattern'  " & _
                            " and f.tablecode =g.tablenumber and f.fieldcode = g.fieldnumber  " & _
                            " and c.acno between " & StartAcNo & " and " & EndAcno & _
                            " and f.corrdate between '" & GetDateStringForSQL(StartDate, False) & "' " & _
                            "  and '" & GetDateStringForSQL(EndDate, False) & "'" & _
                            "   and a.branchcode between " & StartBranch & " and " & EndBranch
            Else
                ' These subqueries have no TOP 1 and no ISNULL, so a missing old period gives NULL
                ' in the old-rate columns rather than 0.
                SQLStr = " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin," & _
                            "  b.rate1 as newRate1,b.rate2 as newRate2,b.rate3 as newRate3, " & _
                            " b.rate4 as newRate4,  " & _
                            " b.rate5 as newRate5,b.rate6 as newRate6,b.rate7 as newRate7, " & _
                            " b.rate8 as newRate8,  " & _
                            " b.rate9 as newRate9,b.rate10 as newRate10, c.CurrencyCode,  " & _
                            " oldrate1 =(select d.rate1 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate2 =(select d.rate2 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate3 =(select d.rate3 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate4 =(select d.rate4 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate5 =(select d.rate5 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate6 =(select d.rate6 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate7 =(select d.rate7 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate8 =(select d.rate8 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate9 =(select d.rate9 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   oldrate10 =(select d.rate10 from creditratepattern d where d.code = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate))," & _
                            "   b.StartingDate , b.EndingDate, b.code as crpattern," & _
                            " 0 as drpattern, 0 as plrpattern, 0 as fldsiq  " & _
                            " from accountmaster a, creditratepattern b,accounts c,customer e," & _
                            " changehistory f, tableandfieldnames g  " & _
                            " Where a.CrPattern = b.Code And a.Acno = c.Acno And c.CustomerNumber = e.Code  " & _
                            " and a.acno =f.acno and f.newvalue =b.code  " & _
                            " and g.tablenumber =3 and g.fieldname ='CrPattern'  " & _
                            " and f.tablecode =g.tablenumber and f.fieldcode = g.fieldnumber  " & _
                            " and c.acno between " & StartAcNo & " and " & EndAcno & _
                            " and f.corrdate between '" & GetDateStringForSQL(StartDate, False) & "' " & _
                            "  and '" & GetDateStringForSQL(EndDate, False) & "'" & _
                            "   and a.branchcode between " & StartBranch & " and " & EndBranch
            End If

            fGetCrPatternHist = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCrPatternHist", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' History version for the five penal patterns. The text above ends inside the WHERE clause
    ''' with no ORDER BY, so that the common filters can be appended after either branch.
    ''' </summary>
    Public Function fGetFLDSIQPatternHist() As DataTable
        Dim SQLStr As String

        Try
            ' Starts empty so that appending the head in either branch leaves just that head,
            ' ready for the shared tail.
            SQLStr = ""

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The five bracketed groups each require f.tablecode and f.fieldcode to match the
                ' g row. Together they admit g rows for any of the five penal-pattern field names,
                ' so a table 3 history row for any of those fields qualifies. The old rate is a
                ' plain subquery on f.oldvalue, so it is NULL when the old type has no period
                ' ending the day before the correction.
                SQLStr = SQLStr & " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin,  " & _
                                   " b.fldsiqrate as newRate1, 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,  " & _
                                   " 0 as newRate6,0 as newRate7, 0 as newRate8, 0 as newRate9,0 as newRate10,  " & _
                                   " (select d.fldsiqrate from fldsiqratepattern d where d.fldsiqtype = f.oldvalue and d.endingdate = f.corrdate-1) as oldrate1,  " & _
                                   " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,  " & _
                                   " 0 as oldrate8, 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate, " & _
                                   " 0 as crpattern, 0 as drpattern, 0 as plrpattern, b.fldsiqtype as fldsiq, c.CurrencyCode  " & _
                                   " from accountmaster a, fldsiqratepattern b, accounts c, customer e," & _
                                   " changehistory f, tableandfieldnames g  " & _
                                   " Where (a.limitpenalpattern = b.fldsiqtype or a.docpenalpattern=b.fldsiqtype  " & _
                                   " or a.stockpenalpattern = b.fldsiqtype or a.inspenalpattern = b.fldsiqtype  " & _
                                   " or a.qispenalpattern = b.fldsiqtype)  " & _
                                   " and a.Acno = c.Acno and c.customernumber= e.code   and g.tablenumber =3  " & _
                                   " and ((g.fieldname ='LimitPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='DocPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='StockPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='InsPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='QISPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)) "
            Else
                ' SQL Server form of the same head. dateadd(Day,-1,f.corrdate) gives the day
                ' before the correction, so a correction on the 5th looks for a period of the old
                ' type ending on the 4th.
                SQLStr = SQLStr & " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin,  " & _
                                   " b.fldsiqrate as newRate1, 0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,  " & _
                                   " 0 as newRate6,0 as newRate7, 0 as newRate8, 0 as newRate9,0 as newRate10,  " & _
                                   " oldrate1 =(select d.fldsiqrate from fldsiqratepattern d where d.fldsiqtype = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate)),  " & _
                                   " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,  " & _
                                   " 0 as oldrate8, 0 as oldrate9,0 as oldrate10, b.StartingDate , b.EndingDate, " & _
                                   " 0 as crpattern, 0 as drpattern, 0 as plrpattern, b.fldsiqtype as fldsiq, c.CurrencyCode  " & _
                                   " from accountmaster a, fldsiqratepattern b, accounts c, customer e," & _
                                   " changehistory f, tableandfieldnames g  " & _
                                   " Where (a.limitpenalpattern = b.fldsiqtype or a.docpenalpattern=b.fldsiqtype  " & _
                                   " or a.stockpenalpattern = b.fldsiqtype or a.inspenalpattern = b.fldsiqtype  " & _
                                   " or a.qispenalpattern = b.fldsiqtype)  " & _
                                   " and a.Acno = c.Acno and c.customernumber= e.code   and g.tablenumber =3  " & _
                                   " and ((g.fieldname ='LimitPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='DocPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='StockPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='InsPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)  " & _
                                   " or (g.fieldname ='QISPenalPattern' and f.tablecode =g.tablenumber  " & _
                                   " and f.fieldcode = g.fieldnumber)) "
            End If

            ' This tail is shared by both database texts. The date range applies to the pattern's
            ' StartingDate, not to the correction date.
            SQLStr = SQLStr & " and a.acno =f.acno and f.newvalue =b.fldsiqtype and c.acno between " & StartAcNo & " and " & EndAcno & _
                             " and b.StartingDate between '" & GetDateStringForSQL(StartDate, False) & "' " & _
                             "  and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                             "  and a.branchcode between " & StartBranch & " and " & EndBranch


            fGetFLDSIQPatternHist = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetFLDSIQPatternHist", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' History version for PLR changes, built the same way: a database-specific head, then a shared
    ''' tail of filters.
    ''' </summary>
    Public Function fGetPLRPatternHist() As DataTable
        Dim SQLStr As String

        Try

            SQLStr = ""
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' g is fixed to the field named PLR in table 3, and f.newvalue = b.plrno ties each
                ' history row to periods of the new PLR number. The account must also still be on
                ' that number, because a.PLR = b.PLRNo is required as well.
                SQLStr = SQLStr & " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin,  " & _
                                    " b.plrrate as newRate1,0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,  " & _
                                    " 0 as newRate7,0 as newRate8,0 as newRate9,0 as newRate10, c.CurrencyCode,  " & _
                                    " (select d.plrrate from plrrate d where d.plrno = f.oldvalue and d.endingdate = f.corrdate -1 ) As oldrate1 ,  " & _
                                    " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,  " & _
                                    " 0 as oldrate8,0 as oldrate9,0 as oldrate10,  " & _
                                    " b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern,  " & _
                                    " b.plrno as plrpattern, 0 as fldsiq  " & _
                                    " from accountmaster a, plrrate b, accounts c, customer e, changehistory f,tableandfieldnames g  " & _
                                    " Where a.PLR = b.PLRNo And a.Acno = c.Acno And c.CustomerNumber = e.Code  " & _
                                    " and a.acno =f.acno and f.newvalue =b.plrno  " & _
                                    " and g.tablenumber =3 and g.fieldname ='PLR'  " & _
                                    " and f.tablecode =g.tablenumber and f.fieldcode = g.fieldnumber "

            Else
                ' fGetCrPatternHist filters on the correction date, but this method and
                ' fGetFLDSIQPatternHist filter on the period's starting date. A change recorded
                ' outside the date range therefore still appears here when the new period starts
                ' inside it.
                SQLStr = SQLStr & " select c.acno,c.name,e.resaddress1,e.resaddress2,e.resaddress3,e.rescity,e.respin,  " & _
                                   " b.plrrate as newRate1,0 as newRate2,0 as newRate3,0 as newRate4,0 as newRate5,0 as newRate6,  " & _
                                   " 0 as newRate7,0 as newRate8,0 as newRate9,0 as newRate10,  " & _
                                   " oldrate1 =(select d.plrrate from plrrate d where d.plrno = f.oldvalue and d.endingdate = dateadd(Day,-1,f.corrdate)),  " & _
                                   " 0 as oldrate2,0 as oldrate3,0 as oldrate4,0 as oldrate5,0 as oldrate6,0 as oldrate7,  " & _
                                   " 0 as oldrate8,0 as oldrate9,0 as oldrate10, c.CurrencyCode,  " & _
                                   " b.StartingDate , b.EndingDate,0 as crpattern, 0 as drpattern,  " & _
                                   " b.plrno as plrpattern, 0 as fldsiq  " & _
                                   " from accountmaster a, plrrate b, accounts c, customer e, changehistory f,tableandfieldnames g  " & _
                                   " Where a.PLR = b.PLRNo And a.Acno = c.Acno And c.CustomerNumber = e.Code  " & _
                                   " and a.acno =f.acno and f.newvalue =b.plrno  " & _
                                   " and g.tablenumber =3 and g.fieldname ='PLR'  " & _
                                   " and f.tablecode =g.tablenumber and f.fieldcode = g.fieldnumber "

            End If

            ' The date range applies to the PLR period start. Branch is taken from accountmaster,
            ' account number from accounts.
            SQLStr = SQLStr & " and c.acno between " & StartAcNo & " and " & EndAcno & _
                          " and b.startingdate between '" & GetDateStringForSQL(StartDate, False) & "' " & _
                          "  and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                          "  and a.branchcode between " & StartBranch & " and " & EndBranch

            fGetPLRPatternHist = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetPLRPatternHist", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Paid interest for the savings and current base types, one row per IntAppliedDetails row in
    ''' the date, branch and account ranges, ordered by account and apply date. AccountType is
    ''' matched on code and currency together. On SQL Server, OpeningBalance is the opening balance
    ''' of the first balances row on or after the apply date, falling back to the account's opening
    ''' balance. ClosingBalance is the opening balance of the first row after the apply date,
    ''' falling back to clearbalance. Those SQL Server lookups match acno only, while the Oracle
    ''' text also matches branchcode.
    ''' </summary>
    Public Function fGetSBCAIntPaidDetails() As DataTable
        Dim SQLStr As String
        Try
            SQLStr = ""
            ' Oracle form. OpeningBalance is the opening balance of an inline1 row of the same
            ' account and branch on or after the apply date, or c.openingbalance if there is none.
            ' ClosingBalance tries three sources in turn: the closing balance on exactly EndDate,
            ' then the opening balance of an inline2 row after EndDate, then b.clearbalance. Here
            ' the closing figure is tied to EndDate, while the SQL Server text ties it to each
            ' row's apply date.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' inline1 holds balance rows from StartDate on and inline2 holds rows after
                ' EndDate. The lookups below read these instead of the whole balances table.
                SQLStr = "with inline1 as (SELECT branchcode,acno,openingbalance,trndate FROM balances " & _
                        "Where trndate >='" & GetDateStringForSQL(StartDate, False) & "' order by trndate), " & _
                        "      inline2 as (SELECT branchcode,acno,openingbalance,trndate FROM balances " & _
                        "Where trndate > '" & GetDateStringForSQL(EndDate, False) & "' order by trndate)  " & _
                        "  select C.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode," & _
                        " a.IntFromDate,a.IntToDate,a.acno,c.name," & _
                        "nvl((select openingbalance from inline1 where inline1.acno=a.acno and inline1.branchcode=a.branchcode and inline1.trndate >=a.intapplydate and RowNum < 2)," & _
                        "c.openingbalance) OpeningBalance,nvl((select closingbalance from balances where balances.acno=a.acno and balances.branchcode=a.branchcode and balances.trndate='" & GetDateStringForSQL(EndDate, False) & "')," & _
                        "nvl((select openingbalance from inline2 where inline2.acno=a.acno and inline2.branchcode=a.branchcode and RowNum < 2),b.clearbalance))" & _
                        "  ClosingBalance, a.crinterest as crinterest,a.drinterest as drinterest ," & _
                        "a.agclginterest as agclginterest,  " & _
                        " a.IntApplyDate , a.isodafterapply from intapplieddetails a, accountmaster b," & _
                        " accounts c, AccountType AT " & _
                        " Where C.AcType = AT.Code and c.currencycode=at.currencycode And a.AcNo = b.AcNo" & _
                        " And a.AcNo = c.AcNo   and c.basetype in (" & BaseTypeEnum.SavingAccounts & "," & BaseTypeEnum.CurrentAccount & ")" & _
                        " and a.branchcode between " & StartBranch & " and " & EndBranch & _
                        " and a.intapplydate between '" & GetDateStringForSQL(StartDate, False) & "'" & _
                        " and '" & GetDateStringForSQL(EndDate, False) & "' and a.acno between " & StartAcNo & _
                        " and " & EndAcno & " order by a.acno,a.intapplydate "
            Else
                ' This text returns crp.Rate1 as an extra column that the Oracle text does not
                ' return. Callers reading Rate1 must allow for it being absent.
                SQLStr = "  select C.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode," & _
                         " a.IntFromDate,a.IntToDate,a.acno,c.name," & _
                          "   OpeningBalance=isnull((select top 1 openingbalance from balances where acno=a.acno  " & _
                        " and trndate>=a.intapplydate order by trndate),c.openingbalance)," & _
                        "   ClosingBalance=isnull((select top 1 openingbalance from balances where acno=a.acno  " & _
                        " and trndate>a.intapplydate order by trndate),b.clearbalance), " & _
                        "  a.crinterest as crinterest,a.drinterest as drinterest ," & _
                        "a.agclginterest as agclginterest,  " & _
                        " a.IntApplyDate , a.isodafterapply, crp.Rate1 from intapplieddetails a, accountmaster b left outer join  " & _
                        " CreditRatePattern crp on b.crpattern=crp.code and '" & GetDateStringForSQL(EndDate, False) & "' between startingdate and endingdate, accounts c, AccountType AT " & _
                        " Where C.AcType = AT.Code and c.currencycode=at.currencycode And a.AcNo = b.AcNo" & _
                        " And a.AcNo = c.AcNo   and c.basetype in (" & BaseTypeEnum.SavingAccounts & "," & BaseTypeEnum.CurrentAccount & ")" & _
                        "   and a.branchcode between " & StartBranch & " and " & EndBranch & _
                        " and a.intapplydate between '" & CDate(StartDate).ToString(SQLDATEFORMAT(False)) & _
                        "'  and '" & CDate(EndDate).ToString(SQLDATEFORMAT(False)) & "'   and a.acno between " & StartAcNo & " and " & EndAcno & " order by a.acno,a.intapplydate "


            End If

            fGetSBCAIntPaidDetails = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetSBCAIntPaidDetails", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Interest for cash-credit and demand-loan base types, one row per IntAppliedDetails row,
    ''' ordered by account and apply date. mSelnpa All adds no filter, NPA keeps rows whose
    ''' drinterestind is 2, and Standard keeps every other row. A null drinterestind counts as 0, so
    ''' it falls under Standard. Any other mSelnpa value also adds no filter.
    ''' </summary>
    Public Function fGetCCODLNIntPaidDetails(Optional ByVal mSelnpa As Short = EnumNPA.All) As DataTable
        Dim SQLStr As String
        Dim strcond As String
        ' strcond is built before the Try, so an exception from GetIsNullForSQL is not passed
        ' through LANVOVEXError.
        strcond = String.Empty
        If mSelnpa <> EnumNPA.All Then
            If mSelnpa = EnumNPA.NPA Then
                ' GetIsNullForSQL is written directly before "(a.drinterestind,0)", so it must
                ' return a two-argument null-replacement function name that the current database
                ' accepts.
                strcond = " and  " & GetIsNullForSQL() & "(a.drinterestind,0) = 2 "
            ElseIf mSelnpa = EnumNPA.Standard Then
                strcond = " and  " & GetIsNullForSQL() & "(a.drinterestind,0) <> 2 "
            End If
        End If
        Try
            SQLStr = ""
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' In Oracle, ROWNUM is assigned before ORDER BY, so each sorted lookup sits in an
                ' inline view with "rownum < 2" outside it. Merging the two levels would return an
                ' arbitrary row, not the first one in trnDate order.
                SQLStr = " select C.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode," & _
                            " a.IntFromDate,a.IntToDate,a.acno,c.name," & _
                            "nvl((select * from " & _
                            "(select closingbalance from balances e where e.acno=a.acno and e.trnDate<a.IntApplydate order by e.acno,e.trnDate Desc)" & _
                            " where rownum < 2 ), " & _
                            "nvl((select * from (select openingbalance from balances e where  e.acno=a.acno " & _
                            "  and e.trnDate>=a.IntApplydate order by e.acno,e.trnDate) where rownum < 2)," & _
                            "c.openingbalance)) as Openingbalance," & _
                            "nvl((select * from (select openingbalance from balances e where  e.acno=a.acno  " & _
                            " and e.trnDate>a.IntApplydate   order by e.acno,e.trnDate) where rownum < 2)," & _
                            "b.clearbalance) as Closingbalance,  " & _
                            " round(a.drinterest,0) as drinterest,  " & _
                            " round(a.agclginterest,0) as agclginterest," & _
                            " round(a.penalinterest,0) as penalinterest,  " & _
                            " round(a.FLDSIQInterest,0) As FLDSIQInterest,  " & _
                            " a.IntApplyDate , a.isodafterapply,a.drinterestind from intapplieddetails a, accountmaster b," & _
                            " accounts c, AccountType AT " & _
                            " Where C.AcType = AT.Code and c.currencycode=at.currencycode and a.AcNo = b.AcNo" & _
                            " And a.AcNo = c.AcNo   and c.basetype in (" & BaseTypeEnum.CashCredit & "," & _
                            BaseTypeEnum.DemandLoan & ")   and a.branchcode between " & _
                            StartBranch & " and " & EndBranch & " " & _
                            " and a.intapplydate between '" & GetDateStringForSQL(StartDate, False) & "'  " & _
                            " and '" & GetDateStringForSQL(EndDate, False) & "'   and a.acno between " & StartAcNo & _
                            " and " & EndAcno & " " & strcond & " order by a.acno,a.IntApplyDate "
            Else
                ' OpeningBalance tries three values in turn: the closing balance of the latest
                ' balances row before the apply date, then the opening balance of the first row on
                ' or after it, then c.openingbalance. ClosingBalance takes the opening balance of
                ' the first row after the apply date, or b.clearbalance if there is none. For
                ' example, with a row on the 29th closing at 800 and a row on the 31st opening at
                ' 950, an apply date of the 30th gives 800 and 950. The four interest amounts are
                ' rounded to whole units, as in the Oracle text.
                SQLStr = " select C.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode," & _
                         " a.IntFromDate,a.IntToDate,a.acno,c.name," & _
                         "isnull((select top 1 closingbalance from balances e where  e.acno=a.acno  " & _
                         " and e.trnDate<a.IntApplydate  " & _
                         " order by e.acno,e.trnDate Desc), " & _
                         "isnull((select top 1 openingbalance from balances e where  e.acno=a.acno  " & _
                         " and e.trnDate>=a.IntApplydate" & _
                         " order by e.acno,e.trnDate),c.openingbalance)) as Openingbalance," & _
                         "isnull((select top 1 openingbalance from balances e where  e.acno=a.acno  " & _
                         " and e.trnDate>a.IntApplydate  " & _
                         " order by e.acno,e.trnDate),b.clearbalance) as Closingbalance,  " & _
                         " round(a.drinterest,0) as drinterest,  " & _
                         " round(a.agclginterest,0) as agclginterest," & _
                         " round(a.penalinterest,0) as penalinterest,  " & _
                         " round(a.FLDSIQInterest,0) As FLDSIQInterest,  " & _
                         " a.IntApplyDate , a.isodafterapply,a.drinterestind from intapplieddetails a, accountmaster b," & _
                         " accounts c, AccountType AT " & _
                         " Where C.AcType = AT.Code and c.currencycode=at.currencycode and a.AcNo = b.AcNo" & _
                         " And a.AcNo = c.AcNo   and c.basetype in (" & BaseTypeEnum.CashCredit & "," & _
                         BaseTypeEnum.DemandLoan & ")   and a.branchcode between " & _
                         StartBranch & " and " & EndBranch & " " & _
                         " and a.intapplydate between '" & GetDateStringForSQL(StartDate, False) & "'  " & _
                         " and '" & GetDateStringForSQL(EndDate, False) & "'   and a.acno between " & StartAcNo & _
                         " and " & EndAcno & " " & strcond & " order by a.acno,a.IntApplyDate "

            End If

            ' In both texts strcond is placed before ORDER BY, so the NPA test is part of the
            ' WHERE clause and does not affect ordering.
            fGetCCODLNIntPaidDetails = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCCODLNIntPaidDetails", gModuleName, True)
        End Try

    End Function


    '---------------------------------------------------------------------------------------
    ' Procedure  : fGetForwardInt
    ' DateTime   : 8/17/2004 02:14
    '---------------------------------------------------------------------------------------
    '
    Public Function fGetForwardInt() As DataTable
        Dim SQLStr As String

        Try
            SQLStr = ""
            ' One row per application whose to-date is on or after its apply date, i.e. interest
            ' applied before the period it covers had ended. For example, a period ending on the
            ' 31st that was applied on the 15th is kept, but one applied on the 1st of the next
            ' month is not. The same text runs on both databases.
            SQLStr = SQLStr & " select a.acno,c.name,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity,d.respin," & _
                              " a.drinterest,a.penalinterest,a.agclginterest,b.interestinddr,b.interestindpenal,  " & _
                              " b.penalonlimitren,b.penalondocren,b.penalonstockren,b.penalonqisren,b.penaloninsuranceren,  " & _
                              " a.intfromdate , a.inttodate, a.intapplydate, c.CurrencyCode,(select intcalcdate from interestcalchistory" & _
                              " where acno = a.acno  and inttodate = '" & GetDateStringForSQL(EndDate, False) & "' group by acno,intcalcdate) AsOnDate " & _
                              " from intapplieddetails a,  accountmaster b, accounts c, customer d " & _
                              "  Where a.Acno = b.Acno And a.Acno = c.Acno And c.CustomerNumber = d.Code  " & _
                              " and c.branchcode between " & StartBranch & " and " & EndBranch & " and a.acno between " & StartAcNo & " and " & EndAcno & _
                              " and a.intapplydate  between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'" & _
                              "  and a.inttodate>=a.intapplydate"

            ' AsOnDate is tied to EndDate, not to each row's own inttodate. The GROUP BY on acno
            ' and intcalcdate makes several history rows sharing one calc date count as one value.
            ' An account with no interestcalchistory row for EndDate gets NULL. The branch range
            ' is applied to the accounts branch code, while the account range is applied to
            ' a.acno.
            fGetForwardInt = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetForwardInt", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Interest applied on exactly RepDate, for branches StartBranch to EndBranch, ordered by
    ''' branch. There is no account-number filter. AccountType is matched on code and currency
    ''' together. Without the currency test, an account would repeat once for each currency sharing
    ''' its type code.
    ''' </summary>
    Public Function fBrAcTypeWiseSummary() As DataTable
        Dim SQLStr As String

        Try
            ' Br.Code equals I.BranchCode, so both the branch range and BranchName come from the
            ' interest row's branch. Inner joins drop any IntAppliedDetails row whose account,
            ' account type or branch has no matching row. Within one branch no further order is
            ' set, so that branch's rows can come back in any order.
            SQLStr = "SELECT I.AcNo,I.IntFromDate,I.IntToDate,I.IntApplyDate,I.CrInterest,I.DrInterest,I.PenalInterest,I.FLDSIQInterest,I.AgClgInterest," & _
                "Br.Name AS BranchName,AcT.AccountName AS AccountType, AcT.CurrencyCode " & _
                " FROM IntAppliedDetails I,BranchMaster Br, AccountType AcT,Accounts WHERE i.Acno = Accounts.Acno And Accounts.AcType = AcT.Code and Accounts.CurrencyCode=AcT.CurrencyCode AND" & _
                " I.BranchCode = Br.Code AND I.IntApplyDate = '" & GetDateStringForSQL(RepDate, False) & "' AND Br.Code BETWEEN " & StartBranch & " AND " & EndBranch & " ORDER BY Br.Code"
            fBrAcTypeWiseSummary = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fBrAcTypeWiseSummary", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' pBranchCode 9999 means all branches. Any other value restricts rows to Accounts.branchcode
    ''' equal to it, and in both cases account types StartAcType to EndAcType are included.
    ''' </summary>
    Public Function fAcTypeBrWiseSummary(Optional ByVal pBranchCode As Integer = 9999) As DataTable
        Dim SQLStr As String

        Try
            ' When a branch is given, the filter is on Accounts.branchcode, but BranchName still
            ' comes from I.BranchCode through BranchMaster. The two can therefore name different
            ' branches when an interest row's branch is not the account's branch.
            If pBranchCode <> 9999 Then
                ' Rows are ordered by AcT.Code only. The two texts differ only in the branch test,
                ' so the columns returned are the same either way.
                SQLStr = "SELECT I.AcNo,I.IntFromDate,I.IntToDate,I.IntApplyDate,I.CrInterest,I.DrInterest,I.PenalInterest,I.FLDSIQInterest,I.AgClgInterest," & _
                    " Br.Name AS BranchName,AcT.AccountName AS AccountType, AcT.CurrencyCode" & _
                    " FROM IntAppliedDetails I,BranchMaster Br, AccountType AcT,Accounts" & _
                    " WHERE i.Acno = Accounts.Acno And Accounts.AcType = AcT.Code And Accounts.CurrencyCode=AcT.CurrencyCode AND " & _
                    "I.BranchCode = Br.Code AND I.IntApplyDate = '" & GetDateStringForSQL(RepDate, False) & "' AND AcT.Code BETWEEN " & StartAcType & " AND " & EndAcType & " and  Accounts.branchcode = " & pBranchCode & " ORDER BY AcT.Code "
            Else
                SQLStr = "SELECT I.AcNo,I.IntFromDate,I.IntToDate,I.IntApplyDate,I.CrInterest,I.DrInterest,I.PenalInterest,I.FLDSIQInterest,I.AgClgInterest," & _
                    " Br.Name AS BranchName,AcT.AccountName AS AccountType, AcT.CurrencyCode" & _
                    " FROM IntAppliedDetails I,BranchMaster Br, AccountType AcT,Accounts" & _
                    " WHERE i.Acno = Accounts.Acno And Accounts.AcType = AcT.Code And Accounts.CurrencyCode=AcT.CurrencyCode AND " & _
                    "I.BranchCode = Br.Code AND I.IntApplyDate = '" & GetDateStringForSQL(RepDate, False) & "' AND AcT.Code BETWEEN " & StartAcType & " AND " & EndAcType & " ORDER BY AcT.Code "
            End If

            fAcTypeBrWiseSummary = OpenDataTable(SQLStr, TableName, True)
            ' The result was assigned just above, so leaving here returns that table. Reaching End
            ' Function would return the same value.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAcTypeBrWiseSummary", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists applied debit-side interest per account, with summed limits and drawing power. The
    ''' balance column comes from a left join to balances on the apply date, so the account is still
    ''' listed, with a NULL balance, when no balances row falls on that day. The branch range is
    ''' applied to accountmaster, while limitaccount rows are matched on the accounts branch code.
    ''' Rows are grouped by every selected column that is not summed, and ordered by account only.
    ''' </summary>
    Public Function DrIntPaidDetails() As DataTable
        Dim SQLStr As String
        Try


            ' Applied debit-side interest with limit totals, for base types 4 and 5. The same text
            ' runs on both databases. All limitaccount rows for the account and branch are summed,
            ' so limits of 50000 and 20000 give limit 70000. An account with no limitaccount row
            ' is left out because that join is inner.
            SQLStr = "select b.acno,b.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, d.drinterest,d.penalinterest,d.agclginterest,d.drinterestind,d.penalinterestind," & _
                     " d.fldsiqinterest,e.closingbalance as balance,d.isodafterapply as overdue, b.CurrencyCode ," & _
                     " d.intfromdate,d.inttodate,sum(l.amount) as limit,sum(l.drawingpower) as dp,a.clearbalance " & _
                     " from intapplieddetails d" & _
                     " LEFT OUTER JOIN balances e " & _
                     " ON e.acno=d.acno and e.trnDate=d.IntApplydate ,accountmaster a,accounts b,customer c," & _
                     "limitaccount l" & _
                     " Where d.AcNo = a.AcNo And a.AcNo = b.AcNo And b.CustomerNumber = c.Code" & _
                     " And b.BranchCode = l.BranchCode" & _
                     " and b.acno=l.acno " & _
                     " and a.branchcode between " & StartBranch & " and " & EndBranch & _
                     " and a.acno between " & StartAcNo & " and " & EndAcno & _
                     " and d.intapplydate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'" & _
                     " and b.basetype in (4,5) " & _
                     "group by b.acno,b.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin," & _
                     " d.drinterest,d.penalinterest,d.agclginterest,d.drinterestind,d.penalinterestind," & _
                     " d.fldsiqinterest , e.closingbalance, d.isodafterapply, b.currencycode,d.intfromdate, " & _
                     "d.inttodate,a.clearbalance " & _
                     "order by b.acno "

            DrIntPaidDetails = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DrIntPaidDetails", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Credit interest for base types 2 and 3, one row per applied row, ordered by account.
    ''' </summary>
    Public Function CrIntPaidDetails() As DataTable
        Dim SQLStr As String
        Try
            SQLStr = ""
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' balance is the closing balance of the latest balances row on or before the apply
                ' date, that day included. With rows on the 28th and the 30th and an apply date of
                ' the 30th, it takes the row of the 30th. With no such row balance is NULL, since
                ' there is no NVL fallback, and clearbalance is returned beside it as a separate
                ' column.
                SQLStr = " select b.acno,b.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,  " & _
                            " d.CrInterest , d.penalInterestInd,d.intfromdate,d.inttodate,   " & _
                            " (Select * from (select ClosingBalANCE from balances e where  e.acno=d.acno  " & _
                            " and e.trnDate<=d.IntApplydate  " & _
                            " order by e.acno,trnDate Desc) where RowNum<2 ) as balance,a.clearbalance, b.CurrencyCode   " & _
                            " from intapplieddetails d,accountmaster a, accounts b, customer c  " & _
                            " Where d.AcNo = a.AcNo And a.AcNo = b.AcNo And b.CustomerNumber = c.Code  " & _
                            " and b.basetype in (2,3)  " & _
                            " and a.branchcode between " & StartBranch & " and  " & EndBranch & _
                            " and a.acno between  " & StartAcNo & " and   " & EndAcno & _
                            " and d.intapplydate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' order by b.acno "
            Else
                ' TOP 1 with ORDER BY trnDate DESC selects the same row as the Oracle inline view
                ' with RowNum<2, so both texts return the same balance.
                SQLStr = " select b.acno,b.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,  " & _
                            " d.CrInterest , d.penalInterestInd,d.intfromdate,d.inttodate,   " & _
                            " (select top 1 ClosingBalANCE from balances e where  e.acno=d.acno  " & _
                            " and e.trnDate<=d.IntApplydate  " & _
                            " order by e.acno,trnDate Desc) as balance,a.clearbalance, b.CurrencyCode  " & _
                            " from intapplieddetails d,accountmaster a, accounts b, customer c  " & _
                            " Where d.AcNo = a.AcNo And a.AcNo = b.AcNo And b.CustomerNumber = c.Code  " & _
                            " and b.basetype in (2,3)  " & _
                            " and a.branchcode between " & StartBranch & " and  " & EndBranch & _
                            " and a.acno between  " & StartAcNo & " and   " & EndAcno & _
                            " and d.intapplydate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' order by b.acno "

            End If

            CrIntPaidDetails = OpenDataTable(SQLStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CrIntPaidDetails", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Takes its ranges as arguments and ignores the class properties. Bounds are inclusive, the
    ''' dates are formatted with SQLDATEFORMAT, and DISTINCT collapses rows that are identical in
    ''' every IntAppliedDetails column and Name.
    ''' </summary>
    Public Function GetDataForZeroInterest(ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromAcNo As Double, ByVal pToAcNo As Double) As DataTable
        Dim SQLStr As String
        Try

            ' a.* returns the IntAppliedDetails columns in the table's own order, followed by Name
            ' from Accounts. The inner join on acno drops applied rows with no Accounts entry, and
            ' no ORDER BY is given.
            SQLStr = " Select distinct a.* , b.Name  " & _
                " from IntAppliedDetails a , Accounts b " & _
                "  where a.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & _
                " and a.IntApplyDate between " & _
                "  '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "'   and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                "  and a.acno = b.acno   and a.AcNo between   " & pFromAcNo & " and " & pToAcNo
            GetDataForZeroInterest = OpenDataTable(SQLStr, TableName, True)
            ' The table has already been assigned to the function result, so leaving here returns
            ' it unchanged.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForZeroInterest", gModuleName, True)
        End Try

    End Function

End Class
