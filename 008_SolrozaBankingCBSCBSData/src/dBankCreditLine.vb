' Reads and writes BankCreditLine rows by building SQL text and handing it to the inherited
' helpers OpenDataTable, ExecuteScalar and UpdateDataTable. Several reads branch on DBType so the
' same result comes out in SQL Server or Oracle syntax for null handling, string joining and row
' limiting. Each credit line carries three from/to code ranges for purpose, scheme and industry.
' The report and list methods show these ranges, filter on them, or expand them into the codes
' that fall inside. Every method rethrows failures through LANVOVEXError with its own name and
' gModuleName.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Data.OracleClient
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dBankCreditLine
	
	Inherits DataCommon

    ''' <summary>
    ''' Used as the table for the boilerplate select and the auto-number lookup, and as the name of
    ''' every DataTable returned.
    ''' </summary>
    Const TableName As String = "BankCreditLine"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBankCreditLine"
    Const UnAuthorised As Short = 1
    Const Authorised As Short = 0

    ''' <summary>
    ''' When sQuery is empty or only spaces, the boilerplate select for the table is built and
    ''' narrowed to one row; for lgAuto = 15 it ends in "where auto = 15". Because sQuery is ByRef,
    ''' the caller's variable gets the built text back. When the caller passes a non-blank query,
    ''' lgAuto is ignored and that text runs unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            'Query not given then form from Broilerplate
            If sQuery.Trim = "" Then
                'Get back select and Where clause
                sQuery = dbHelper.GetSelectQuery(TableName)
                'For report query for a record need not be added
                sQuery &= " where auto = " & lgAuto
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Numbers only the Added rows, consecutively in table order, starting from the single value
    ''' GetNextAutoNo returns. If it returns 40 and three rows were added, they get 40, 41 and 42.
    ''' UpdateDataTable then saves the whole table, so modified and deleted rows are sent in the
    ''' same call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Fetched once before the loop, even when no rows were added, so the loop itself does
            ' not go back to the database for each row.
            Dim lgAutoNo As Integer = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                ' Existing rows must keep their Auto value, otherwise an update would target a
                ' different key.
                If Not dr.RowState = DataRowState.Added Then
                    Continue For
                End If
                dr("Auto") = lgAutoNo
                lgAutoNo = lgAutoNo + 1
            Next
            'Try Updating 
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Joins to Users to show the operator's AlphaCode. For AuthoIDEnum.BankCreditLine it matches
    ''' on Operator with Authorised = 1. For BankCreditLineModify it matches on CorrectionOpr with
    ''' Authorised = 2, so the listed user is whoever made the correction.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal intAuthoId As AuthoIDEnum) As DataTable

        Try
            Dim sQuery As String = "select b.Auto,b.Title,b.Amount,b.StartDate,b.EndDate,u.AlphaCode,b.Operator from BankCreditLine b," & _
                                    "Users u " & _
                                    "Where "

            If intAuthoId = AuthoIDEnum.BankCreditLine Then
                sQuery = sQuery & " U.Code=B.Operator And B.Authorised=1"
            ElseIf intAuthoId = AuthoIDEnum.BankCreditLineModify Then
                sQuery = sQuery & " U.Code=B.CorrectionOpr And B.Authorised=2"
            End If
            sQuery = sQuery & " order by b.auto"

            Return OpenDataTable(sQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Builds the same report columns in each dialect. Aliases that contain spaces are quoted with
    ''' single quotes for SQL Server and with double quotes for Oracle. NoOfCustomers counts
    ''' distinct CustNo among CustomerCreditline rows with Authorised = 0 that point at the line.
    ''' TotalLimitForSanction is read from BankParameters as a scalar subquery, which fails if that
    ''' table returns more than one row.
    ''' </summary>
    Public Function GetQueryForReport() As DataTable
        Dim strQuery As String = ""
        Try

            If DBType = DataBaseTypeEnum.SqlServer Then
                strQuery = "select " & _
                            "a.Auto as CrLineNo,a.Title,a.Amount as 'Amount Sanctioned',isNull(a.UsedAmount,0) as 'Amount Alloted' ," & _
                            "NoOfCustomers = (Select Count(distinct b.CustNo) from CustomerCreditline b " & _
                            "where b.bankCrLineNo=a.Auto and b.Authorised=0 ), " & _
                            "EndDate as ExpiryDate,TotalLimitForSanction = (Select TotalLimitForSanction from BankParameters)," & _
                            "a.Purpose1From,a.Purpose2From,a.Purpose3From,a.Purpose1To,a.Purpose2To,a.Purpose3To," & _
                            "a.Scheme1From,a.Scheme2From,a.Scheme3From,a.Scheme1To,a.Scheme2To,a.Scheme3To," & _
                            "a.Industry1From , a.Industry2From, a.Industry3From, a.Industry1To, a.Industry2To, a.Industry3To,a.currencycode , " & _
                            "convert(varchar(10),Purpose1From) + '-' + convert(varchar(10),Purpose1To) as Activity " & _
                            " ,convert(varchar(10),Scheme1From) + '-' + convert(varchar(10),Scheme1To) as Scheme " & _
                            " ,convert(varchar(10),Industry1From) + '-' + convert(varchar(10),Industry1To) as Industry  " & _
                            " from BankCreditLine a where a.Status <> 9 "

            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strQuery = "select a.Auto as CrLineNo,a.Title,a.Amount as ""Amount Sanctioned"",  nvl(a.UsedAmount,0) as ""Amount Alloted"", " & _
                            "(Select Count(distinct b.CustNo)   " & _
                            " from CustomerCreditline b where b.bankCrLineNo=a.Auto and b.Authorised=0 ) as NoOfCustomers ,  " & _
                            " EndDate as ExpiryDate, (Select TotalLimitForSanction from  BankParameters) as TotalLimitForSanction ,  " & _
                            " a.Purpose1From, a.Purpose2From, a.Purpose3From, a.Purpose1To, a.Purpose2To, a.Purpose3To, " & _
                            " a.Scheme1From,a.Scheme2From,a.Scheme3From,a.Scheme1To,a.Scheme2To,a.Scheme3To," & _
                            " a.Industry1From , a.Industry2From, a.Industry3From, a.Industry1To, a.Industry2To, " & _
                            " a.Industry3To,a.currencycode , cast(Purpose1From as varchar(10)) || '-' || cast(Purpose1To as varchar(10)) as Activity, " & _
                            " cast(Scheme1From as varchar(10)) || '-' || cast(Scheme1To as varchar(10)) as Scheme, " & _
                            " cast(Industry1From as varchar(10)) || '-' || cast(Industry1To as varchar(10)) as Industry  from BankCreditLine a where a.Status <> 9 "

            End If
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQueryForReport", gModuleName)
        Finally
            strQuery = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sums the Amount column, not UsedAmount, over rows whose Status is not 9. SUM over no rows
    ''' yields NULL, and the isnull/nvl wrapper turns that into 0 so CDbl receives a number.
    ''' </summary>
    Public Function GetTotalUsedAmount() As Double

        Dim strQuery As String
        Try

            If DBType = DataBaseTypeEnum.SqlServer Then
                strQuery = "Select isnull(Sum(Amount),0) as TotalAmount From BankCreditLine Where Status <> 9 "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strQuery = "Select nvl(Sum(Amount),0) as TotalAmount From BankCreditLine Where Status <> 9 "
            End If
            Return CDbl(ExecuteScalar(strQuery))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalUsedAmount", gModuleName)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' The optional bounds default to 0, so a category chosen by CatIndx without its bounds filters
    ''' on the range 0 to 0. The language comes from CurrentCulture here, whereas the list methods
    ''' below read CurrentUICulture.
    ''' </summary>
    Public Function RsBankCreditLineForReport(ByVal StDate As Date, ByVal Endate As Date, ByVal CatIndx As Short, Optional ByRef StScheme As Short = 0, Optional ByRef EnScheme As Short = 0, Optional ByRef StPurpose As Short = 0, Optional ByRef EnPurpose As Short = 0, Optional ByRef StIndustry As Short = 0, Optional ByRef EnIndustry As Short = 0) As DataTable

        Dim strQuery As String
        Dim currCulture As CultureInfo
        Try

            currCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            Dim LangId As String = currCulture.TextInfo.CultureName

            ' Either branch ends with the trimmed culture name, which is then uppercased and
            ' compared against upper(langid). That makes the match case-insensitive; "fr-FR"
            ' becomes "FR-FR".
            If LangId.Trim.ToUpper <> "EN-US" Then
                LangId = "" & LangId.Trim & ""
            Else
                LangId = "en-US"
            End If
            LangId = LangId.ToUpper
            ' Each of the eighteen range codes gets its description from a correlated subquery on
            ' Purpose, Industry or Scheme for the current language. Each such lookup must find at
            ' most one row per code and language.
            strQuery = "select a.auto as AutoNo,a.Title,a.Startdate,a.EndDate," & _
                         " a.Amount as SancAmount, " & _
                         " a.purpose1from, " & _
                         " (select descr from purpose where code=a.purpose1from and upper(langid) = '" & LangId & "') as Purpose1FromDes, " & _
                         " a.purpose1To, " & _
                            "(select descr from purpose where code=a.purpose1To and upper(langid) = '" & LangId & "') as Purpose1ToDes, " & _
                            "a.purpose2from, " & _
                            "(select descr from purpose where code=a.purpose2from and upper(langid) = '" & LangId & "') as Purpose2FromDes, a.purpose2To, " & _
                            "(select descr from purpose where code=a.purpose2To and upper(langid) = '" & LangId & "') as Purpose2ToDes, a.purpose3from, " & _
                            "(select descr from purpose where code=a.purpose3from and upper(langid) = '" & LangId & "') as Purpose3FromDes, a.purpose3To, " & _
                            "(select descr from purpose where code=a.purpose3To and upper(langid) = '" & LangId & "') as Purpose3ToDes, " & _
                            " a.Industry1from,(select descr from Industry where code=a.Industry1from and upper(langid) = '" & LangId & "') as Industry1FromDes, " & _
                            "a.Industry1To, (select descr from Industry where code=a.Industry1To and upper(langid) = '" & LangId & "') as Industry1ToDes, a.Industry2from, " & _
                            "(select descr from Industry where code=a.Industry2from and upper(langid) = '" & LangId & "') as Industry2FromDes, a.Industry2To, " & _
                            "(select descr from Industry where code=a.Industry2To and upper(langid) = '" & LangId & "') as Industry2ToDes, a.Industry3from, " & _
                            "(select descr from Industry where code=a.Industry3from and upper(langid) = '" & LangId & "') as Industry3FromDes,a.Industry3To, " & _
                            "(select descr from Industry where code=a.Industry3To and upper(langid) = '" & LangId & "') as Industry3ToDes, " & _
                            " a.Scheme1from, (select descr from Scheme where code=a.Scheme1from and upper(langid) = '" & LangId & "') as Scheme1FromDes, a.Scheme1To, " & _
                            "(select descr from Scheme where code=a.Scheme1To and upper(langid) = '" & LangId & "') as Scheme1ToDes, a.Scheme2from, " & _
                            "(select descr from Scheme where code=a.Scheme2from and upper(langid) = '" & LangId & "') as Scheme2FromDes, a.Scheme2To, " & _
                            "(select descr from Scheme where code=a.Scheme2To and upper(langid) = '" & LangId & "') as Scheme2ToDes,a.Scheme3from, " & _
                            "(select descr from Scheme where code=a.Scheme3from and upper(langid) = '" & LangId & "') as Scheme3FromDes, " & _
                            "a.Scheme3To,  " & _
                            "(select descr from Scheme where code=a.Scheme3To and upper(langid) = '" & LangId & "') as Scheme3ToDes, "

            ' Counts limitaccount rows whose custcrlineno equals the line's auto, are authorised
            ' and whose status is not 9. A null status counts as 0, so those rows are kept. When
            ' nothing matches, the grouped subquery returns no row, and isnull/nvl make NoofAc 0.
            ' Only lines with authorised = 0 are reported.
            If DBType = DataBaseTypeEnum.SqlServer Then
                strQuery = strQuery & "isnull((select count(*) from limitaccount where custcrlineno=a.auto and " & _
                                        "authorised=0 and IsNull(status,0)<>9  group by custcrlineno) ,0) as NoofAc,a.UsedAmount " & _
                                        "from bankcreditLine a where a.authorised=0"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strQuery = strQuery & "nvl((select count(*) from limitaccount where custcrlineno=a.auto and authorised=0 and  " & _
                                        "nvl(status,0)<>9  group by custcrlineno) ,0) as NoofAc,a.UsedAmount " & _
                                        "from bankcreditLine a where a.authorised=0"
            End If
            ' CatIndx 0, 1 and 2 pick scheme, purpose and industry; any other value adds no
            ' category filter. A line qualifies when any one of its three ranges lies wholly
            ' inside the given bounds. With StScheme 5 and EnScheme 10, a Scheme1 range of 6 to 8
            ' matches, but 4 to 8 does not satisfy that branch.
            If CatIndx = 0 Then
                strQuery = strQuery & " and ((a.scheme1from >= " & StScheme & " and  a.scheme1To <= " & EnScheme & ") or " & _
                                       "(a.scheme2from>=" & StScheme & " and  a.scheme2to<=" & EnScheme & " ) " & _
                                       " or (a.scheme3from>=" & StScheme & " and  a.scheme3to<=" & EnScheme & ")) "
            ElseIf CatIndx = 1 Then
                strQuery = strQuery & " and ((a.purpose1from>=" & StPurpose & " and  a.purpose1To<=" & EnPurpose & ") or " & _
                                      "(a.purpose2from>=" & StPurpose & " and  a.purpose2to<=" & EnPurpose & " ) " & _
                                       " or (a.purpose3from>=" & StPurpose & " and  a.purpose3to<=" & EnPurpose & ")) "
            ElseIf CatIndx = 2 Then
                strQuery = strQuery & " and ((a.Industry1from>=" & StIndustry & " and  a.Industry1To<=" & EnIndustry & ") or " & _
                                      "(a.Industry2from>=" & StIndustry & " and  a.Industry2To<=" & EnIndustry & " ) " & _
                                       " or (a.Industry3from>=" & StIndustry & " and  a.Industry3To<=" & EnIndustry & ")) "
            End If

            ' BETWEEN includes both ends, so lines starting on StDate or on Endate are kept. Both
            ' dates are formatted by GetDateStringForSQL.
            strQuery = strQuery & " and startdate between '" & GetDateStringForSQL(StDate) & "' and '" & GetDateStringForSQL(Endate) & "'"

            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RsBankCreditLineForReport", gModuleName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Expands the three purpose ranges of one credit line into the individual purpose codes they
    ''' cover, each with its description. Each branch joins the line to the language fragment from
    ''' GetSubQueryForLang, which must be addressable as purpose. UNION drops duplicate rows, so
    ''' overlapping ranges such as 1 to 3 and 2 to 5 list codes 1 through 5 once each. The result is
    ''' sorted by pcode.
    ''' </summary>
    Public Function GetPurposeList(ByVal intBankCrLineNo As Short) As DataTable

        Dim currCulture As CultureInfo
        Dim LangId As String = ""
        Try
            currCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            LangId = currCulture.TextInfo.CultureName


            Dim strQuery As String = "select purpose.code as pcode,purpose.descr from bankcreditline c," & GetSubQueryForLang("purpose", LangId) & " where " & _
                                     "purpose.code between c.purpose1from and c.purpose1to and c.auto=" & intBankCrLineNo & _
                                     " Union select purpose.code as pcode,purpose.descr from bankcreditline c," & GetSubQueryForLang("purpose", LangId) & " " & _
                                     "where purpose.code between c.purpose2from and c.purpose2to and c.auto=" & intBankCrLineNo & _
                                      " Union select purpose.code as pcode,purpose.descr from bankcreditline c," & GetSubQueryForLang("purpose", LangId) & " " & _
                                     "where purpose.code between c.purpose3from and c.purpose3to and c.auto=" & intBankCrLineNo & _
                                     " order by pcode"

            Return OpenDataTable(strQuery, TableName)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPurposeList", gModuleName)
        Finally
            currCulture = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same three-branch union as GetPurposeList, run against the Scheme fragment and the Scheme
    ''' range columns.
    ''' </summary>
    Public Function GetSchemeList(ByVal intBankCrLineNo As Short) As DataTable

        Dim currCulture As CultureInfo
        Dim LangId As String = ""
        Try
            currCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            LangId = currCulture.TextInfo.CultureName


            Dim strQuery As String = "select Scheme.code as pcode,Scheme.descr from bankcreditline c,"
            strQuery = strQuery & GetSubQueryForLang("Scheme", LangId)
            strQuery = strQuery & " where Scheme.code between c.Scheme1from and c.Scheme1to and c.auto=" & intBankCrLineNo & _
                        " Union select Scheme.code as pcode,Scheme.descr from bankcreditline c," & GetSubQueryForLang("Scheme", LangId) & " where Scheme.code between c.Scheme2from and c.Scheme2to and c.auto=" & intBankCrLineNo & _
                        " Union select Scheme.code as pcode,Scheme.descr from bankcreditline c," & GetSubQueryForLang("Scheme", LangId) & " where Scheme.code between c.Scheme3from and c.Scheme3to and c.auto=" & intBankCrLineNo & _
                        " order by pcode"

            Return OpenDataTable(strQuery, TableName)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchemeList", gModuleName)
        Finally
            currCulture = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same three-branch union as GetPurposeList, run against the Industry fragment and the
    ''' Industry range columns.
    ''' </summary>
    Public Function GetIndustryList(ByVal intBankCrLineNo As Short) As DataTable

        Dim currCulture As CultureInfo
        Dim LangId As String = ""
        Try
            currCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            LangId = currCulture.TextInfo.CultureName


            Dim strQuery As String = "select Industry.code as pcode,Industry.descr from bankcreditline c,"
            strQuery = strQuery & GetSubQueryForLang("Industry", LangId)
            strQuery = strQuery & " where Industry.code between c.Industry1from and c.Industry1to and c.auto=" & intBankCrLineNo & _
                        " Union select Industry.code as pcode,Industry.descr from bankcreditline c," & GetSubQueryForLang("Industry", LangId) & " where Industry.code between c.Industry2from and c.Industry2to and c.auto=" & intBankCrLineNo & _
                        " Union select Industry.code as pcode,Industry.descr from bankcreditline c," & GetSubQueryForLang("Industry", LangId) & " where Industry.code between c.Industry3from and c.Industry3to and c.auto=" & intBankCrLineNo & _
                        " order by pcode"

            Return OpenDataTable(strQuery, TableName)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndustryList", gModuleName)
        Finally
            currCulture = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns only the keys of lines whose Authorised column is 0, which matches the Authorised
    ''' constant.
    ''' </summary>
    Public Function GetCrLineNosForModify() As DataTable
        Try

            Dim strQuery As String = "Select Auto From BankCreditLine Where Authorised=0 "
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrLineNosForModify", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Finds one line in the given currency whose start-to-end period contains pDate and whose
    ''' nonfundamount is above zero. SQL Server limits with top 1 and Oracle with rownum &lt; 2.
    ''' With no ORDER BY, the database decides which row comes back when several match. Oracle
    ''' uppercases both sides of the currency comparison; SQL Server compares the value as given.
    ''' Single quotes in the code are doubled so the value stays one SQL string literal.
    ''' </summary>
    Public Function GetBankCrLineByCurrencyCode(ByVal pCurrencyCode As String, ByVal pDate As Date) As DataTable
        Try
            Dim strQuery As String

            'SqlServer
            If DBType = DataBaseTypeEnum.SqlServer Then
                strQuery = "select top 1 * from bankcreditline where currencycode='" & Replace(pCurrencyCode, "'", "''") & "' and " & _
                           "'" & GetDateStringForSQL(pDate) & "' " & _
                           "between startdate and enddate and nonfundamount>0"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strQuery = "select * from bankcreditline where upper(currencycode)='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "' and " & _
                           "'" & GetDateStringForSQL(pDate) & "' " & _
                           "between startdate and enddate and nonfundamount>0 and rownum < 2"
            End If

            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankCrLineByCurrencyCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the distinct customer numbers holding authorised customer credit lines under bank
    ''' line pCustCrNo, not the bank line itself.
    ''' </summary>
    Public Function GetBankCreditLine(ByVal pCustCrNo As Integer) As DataTable
        Dim strQuery As String
        Try

            strQuery = "Select distinct b.custno from CustomerCreditline b  ,Bankcreditline a where b.bankCrLineNo=a.Auto  and b.Authorised=0 and a.Auto = " & pCustCrNo
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankCreditLine", gModuleName)
        Finally
            strQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Boilerplate select of every row whose Status is not 9, with no authorisation filter.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim strQuery As String
        Try

            strQuery = dbHelper.GetSelectQuery(TableName) & " where Status <> 9 "
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Narrows GetList to lines whose NonFundAmount is null or 0. GetIsNullForSQL supplies the
    ''' null-handling function name for the active database. This is the reverse of the
    ''' nonfundamount &gt; 0 test in GetBankCrLineByCurrencyCode.
    ''' </summary>
    Public Function GetListIslamic() As DataTable
        Dim strQuery As String
        Try

            strQuery = dbHelper.GetSelectQuery(TableName) & " where Status <> 9 and " & GetIsNullForSQL() & "(NonFundAmount,0) = 0 "
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListIslamic", gModuleName)
        End Try
    End Function


End Class
