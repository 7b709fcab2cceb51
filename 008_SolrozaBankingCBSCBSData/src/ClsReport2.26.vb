' Builds Crystal Reports documents from banking data: mailing labels for customers or accounts,
' and lists of loan accounts grouped by the type of security pledged. Both methods follow the same
' path. They open a report definition through clsCallReport.GetReport, build a SQL string from the
' caller's ranges and filters, log it with AddToLog, and load it with OpenDataTable. They then
' bind the resulting table to the report's first database table and fill named header text
' objects. An empty result closes the report, returns Nothing and sets the ByRef blndata flag
' False; a bound report sets it True.
Imports Solroza.Banking.CBS.Enums
Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns a label report for a range of customer codes ("C") or account numbers ("A").
    ''' intnooflable picks one of three label layouts, and mailingAddress picks which address
    ''' columns feed them. blndata is the caller's signal that rows were found; it is written only
    ''' on the empty-result path and after data is bound.
    ''' </summary>
    Public Function getmaillist(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mstrtypeofreport As String, ByVal intnooflable As Short, ByVal mdblstacno As Double, ByVal mdblendacno As Double, ByVal mintcloseacno As Short, Optional ByVal mailingAddress As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mReportOpen As Boolean
        Dim mstrSQL As String
        Dim ds As New DataTable
        Dim clschk As New clsCallReport()
        Dim strCopyRight As String = ""
        Try
            ' Starting the result as Nothing means every early Exit Function below hands the
            ' caller Nothing.
            getmaillist = Nothing
            ' mReportOpen records whether GetReport succeeded, so the empty-result path closes the
            ' report only when one was actually opened.
            mReportOpen = False
            ' Only label counts 1, 2 and 3 open a report definition, each with its own report
            ' number passed to GetReport; any other value opens nothing and leaves mReportOpen
            ' False.
            If intnooflable = 1 Then
                ' GetReport loads the definition into clschk.m_Report; when it returns False the
                ' function exits at once with Nothing and blndata untouched, and the same holds
                ' for the other two counts.
                If clschk.GetReport(26, Enums.EnumClass.RptFileTypeEnum.FTCrystal, True) = True Then
                    mReportOpen = True
                Else
                    Exit Function
                End If
            ElseIf intnooflable = 2 Then
                If clschk.GetReport(27, Enums.EnumClass.RptFileTypeEnum.FTCrystal, True) = True Then
                    mReportOpen = True
                Else
                    Exit Function
                End If
            ElseIf intnooflable = 3 Then
                If clschk.GetReport(28, Enums.EnumClass.RptFileTypeEnum.FTCrystal, True) = True Then
                    mReportOpen = True
                Else
                    Exit Function
                End If
            End If

            ' The type code is upper-cased before comparison, so "c" and "C" select the same
            ' customer query.
            If UCase(mstrtypeofreport) = "C" Then
                ' Customer labels have no account, so alphacode and acno are selected as the
                ' constant 0, giving this dataset the same leading columns as the account query.
                mstrSQL = "select 0 as alphacode ,0 as acno ,c.code,c.name "
                ' mailingAddress 1 adds residence columns and 2 adds office columns; with the
                ' default 0 neither case matches and no address columns are selected.
                Select Case mailingAddress
                    Case 1
                        mstrSQL = mstrSQL & " ,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin "
                    Case 2
                        ' Office columns are aliased to the residence column names, so the same
                        ' report fields bind whichever address the caller picked.
                        mstrSQL = mstrSQL & " ,c.OfficeAddress1 resaddress1,c.OfficeAddress2 resaddress2,c.OfficeAddress3 resaddress3,c.OffCity rescity,c.OffPin respin "
                End Select
                ' BETWEEN is inclusive at both ends: a start of 100 and an end of 250 select every
                ' customer whose code is 100 through 250.
                mstrSQL = mstrSQL & " from customer c " _
                                  & " where  c.code between " & mdblstacno & " and " & mdblendacno

                ' The customer layout hides the account-type code and the account-number caption
                ' and shows the customer caption; the "A" branch sets the opposite value on the
                ' same three objects.
                clschk.m_Report.ReportDefinition.ReportObjects("alphacode1").ObjectFormat.EnableSuppress = True
                clschk.m_Report.ReportDefinition.ReportObjects("txtCust").ObjectFormat.EnableSuppress = False
                clschk.m_Report.ReportDefinition.ReportObjects("txtAcNo").ObjectFormat.EnableSuppress = True

                ' strCopyRight is appended to the report title later; a start of 100 and an end of
                ' 250 give " Customer No From 100 To 250".
                strCopyRight = " Customer No From " & mdblstacno & " To " & mdblendacno

            ElseIf UCase(mstrtypeofreport) = "A" Then
                ' Account labels join each account to its customer for the name and address, and
                ' to its account type for alphacode.
                mstrSQL = "select b.alphacode ,d.acno ,c.code,c.name "
                Select Case mailingAddress
                    Case 1
                        mstrSQL = mstrSQL & " ,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin "
                    Case 2
                        mstrSQL = mstrSQL & " ,c.OfficeAddress1 resaddress1,c.OfficeAddress2 resaddress2,c.OfficeAddress3 resaddress3,c.OffCity rescity,c.OffPin respin "
                End Select
                ' The account type is matched on both code and currency, compared
                ' case-insensitively through UPPER, so an account pairs only with the account-type
                ' row in its own currency.
                mstrSQL = mstrSQL & " from accounttype b,customer c,accounts d " _
                      & " where d.customernumber=c.code and d.actype=b.code and UPPER(d.CurrencyCode) = UPPER(b.CurrencyCode) " _
                      & "  and d.acno between " & mdblstacno & " and " & mdblendacno

                clschk.m_Report.ReportDefinition.ReportObjects("alphacode1").ObjectFormat.EnableSuppress = False
                clschk.m_Report.ReportDefinition.ReportObjects("txtCust").ObjectFormat.EnableSuppress = True
                clschk.m_Report.ReportDefinition.ReportObjects("txtAcNo").ObjectFormat.EnableSuppress = False

                ' When mintcloseacno is 0, accounts with status 9 are dropped. GetIsNullForSQL
                ' supplies the database's null-replacement function, so a NULL status counts as 0
                ' and that account is kept. Any nonzero mintcloseacno keeps status-9 accounts as
                ' well.
                If mintcloseacno = 0 Then
                    mstrSQL = mstrSQL & " and " & GetIsNullForSQL() & "(d.status,0) <> 9 "
                End If

                ' Same title suffix as the customer branch, worded for account numbers.
                strCopyRight = " A/c No From " & mdblstacno & " To " & mdblendacno
            End If

            ' The final statement is logged before it runs, so the exact SQL is on record even
            ' when OpenDataTable fails.
            AddToLog("getmaillist", mstrSQL)

            ds = OpenDataTable(mstrSQL, "", True)

            ' Zero rows means no labels: blndata goes False, the opened report is closed to
            ' release it, and Nothing is returned.
            If Not (ds.Rows.Count >= 1) Then
                blndata = False
                If mReportOpen Then clschk.m_Report.Close()
                getmaillist = Nothing
                Exit Function
            End If
            With clschk
                ' Failures while setting header text are caught and ignored, so a layout lacking
                ' txtBankName or txtRepTitle still gets its data bound and returned.
                Try

                    CType(.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title joins the working date from bankparameters, the region date whose
                    ' englishdate equals that working date, and the range suffix. An account run
                    ' for 100 to 250 reads "Report As on <working date> - Region Date <region
                    ' date> , A/c No From 100 To 250".
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Report As on " & ExecuteScalar("select workingdate from bankparameters", True) & " - Region Date " & ExecuteScalar("select regiondate from regiondatemst where englishdate = (select workingdate from bankparameters)", True) & " ," & strCopyRight

                Catch ex As Exception
                End Try
                ' The whole query result becomes the source of the report's first table; the
                ' layout reads fields by the column names and aliases chosen above.
                .m_Report.Database.Tables(0).SetDataSource(ds)
                blndata = True
                ' blndata becomes True only here, after the data is bound.
                getmaillist = .m_Report
            End With
            ' Only local references are dropped; the report document stays reachable through the
            ' function result.
            ds = Nothing
            clschk = Nothing
        Catch ex As Exception
            ' Any other failure is wrapped by LANVOVEXError with the method and module names and
            ' rethrown.
            Throw LANVOVEXError(ex, "getmaillist", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a list of loan accounts secured by one security type, chosen by mintExceptionRep,
    ''' for an account-number range and a date range. Types 1 to 6 return the same loan columns, and
    ''' type 7 returns deposit-security columns instead. blndata reports whether rows were found,
    ''' and the user id and terminal id are printed in the page header.
    ''' </summary>
    Public Function GetSecurityLoan(ByRef blndata As Boolean, _
                                            ByVal mintExceptionRep As Int16, _
                                            ByVal mdblStAcNo As Long, _
                                            ByVal mdblEndAcNo As Long, _
                                            ByVal mvrstSecDate As Date, _
                                            ByVal mvrEndSecDate As Date, _
                                            ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mstrSQL As String
        Dim ds As New DataTable
        Dim clschk As New clsCallReport()
        ' Type 7 is paired with report 13413 and every other value with 118; type 7's query
        ' returns sanction date, deposit and maturity figures and the pledged deposit account
        ' rather than the loan columns of the other types.
        Dim ReportNumber As Long = 0
        If mintExceptionRep = 7 Then
            ReportNumber = 13413
        Else
            ReportNumber = 118
        End If


        Try
            Dim LangName As String = ""
            ' The UI culture name, upper-cased, chooses the language of the health description: a
            ' thread running under "en-US" looks up Langid 'EN-US'.
            Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            LangName = ci.TextInfo.CultureName
            GetSecurityLoan = Nothing
            ' When GetReport returns False no query runs; control still reaches the final return
            ' with blndata unchanged.
            If clschk.GetReport(ReportNumber, Enums.EnumClass.RptFileTypeEnum.FTCrystal, True) = True Then
                ' Each branch repeats the same steps. It builds a query over one security table
                ' joined to loandetails, accounts, accounttype, limitaccount and accountcodes,
                ' adds a branch filter, logs and loads it, closes and returns Nothing on zero
                ' rows, then binds the data and sets header text. Values outside 1 to 7 match no
                ' branch and leave the report unbound.
                If mintExceptionRep = 1 Then

                    ' Vehicle securities: vehno carries the registration number. The health
                    ' description takes the current-language row and falls back to the 'EN-US' row
                    ' through the null-replacement function when that is NULL. Rows are kept when
                    ' stockeffectivedate lies inclusively between the two dates, each formatted by
                    ' GetDateStringForSQL and quoted here.
                    mstrSQL = "select b.alphacode,a.name,b.code as accode, t.registrationno as vehno, " _
                                    & " " & GetIsNullForSQL() & "((select descr from health where code=ac.health and UPPER(Langid) = '" & LangName.ToUpper & "' ),(select descr from health where code=ac.health and UPPER(Langid) = 'EN-US' )) as hlth, " _
                                    & " b.accountname as alphanm,lm.sanctiondate as lmtdate,a.acno as acn, " _
                                    & " l.acno, " _
                                    & " l.instalmentamount,l.principle,l.dueprinciple,l.dueinterest, " _
                                    & " l.RecPrinciple , " _
                                    & " l.RecInterest , l.LastDisbDate, l.NumberOfInst, t.acno,b.CurrencyCode " _
                                    & " from vehicle_security t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac " _
                                    & " Where t.acno = l.acno" _
                                    & " And t.branchcode = l.branchcode" _
                                    & " And t.acno = a.acno and UPPER(b.CurrencyCode) = UPPER(a.CurrencyCode) " _
                                    & " And a.AcType = b.Code and t.branchcode = lm.branchcode And t.acno = lm.acno " _
                                    & " and t.limitnumber=lm.limitnumber and a.branchcode = ac.branchcode and a.acno = ac.acno " _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                    & " and t.stockeffectivedate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "'"

                    ' The head-office branch code sees securities of every branch; any other
                    ' branch code restricts rows to that branch through the security table's
                    ' branchcode.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and t.branchcode = " & mBranchCode
                    End If

                    ' Every branch logs under the same method name, so the selected security type
                    ' can only be told from the logged SQL itself.
                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    ' Zero rows: the report is closed and Nothing returned, with blndata False.
                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If

                    ' Data is bound before header text here, the reverse of getmaillist's order;
                    ' the header block swallows its own errors, so the binding holds either way.
                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)

                    With clschk
                        Try
                            ' Header objects are found by name in the first section of
                            ' PageHeaderArea1, not at report level as in getmaillist.
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For Vehicle "
                            ' txtuser shows user and terminal joined by a slash: user "teller1" on
                            ' terminal 4 gives "teller1/4".
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid

                        Catch ex As Exception
                        End Try
                        ' Set only after binding, matching the rule that True means a populated
                        ' report.
                        blndata = True
                    End With
                ElseIf mintExceptionRep = 2 Then
                    ' Type 2 reads Securitydata, keeps only limits whose SecurityCode is 27, and
                    ' filters on the limit's sanctiondate instead of a security date. vehno is the
                    ' constant 0. DISTINCT collapses identical rows that the join yields when
                    ' several security rows share one account and limit.
                    mstrSQL = "select distinct  b.alphacode,a.name,b.code as accode, 0 as vehno, " _
                                    & " " & GetIsNullForSQL() & "((select descr from health where code=ac.health and UPPER(Langid) = '" & LangName.ToUpper & "' ),(select descr from health where code=ac.health and UPPER(Langid) = 'EN-US' )) as hlth, " _
                                    & " b.accountname as alphanm, " _
                                    & " lm.sanctiondate as lmtdate,a.acno as acn, " _
                                    & " l.acno,l.instalmentamount,l.principle, " _
                                    & " l.dueprinciple,l.dueinterest, " _
                                    & " l.RecPrinciple , l.RecInterest, l.LastDisbDate, " _
                                    & " l.NumberOfInst, t.acno,b.CurrencyCode " _
                                    & " from Securitydata t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac " _
                                    & " Where lm.SecurityCode  = 27 and t.acno = l.acno" _
                                    & " And t.branchcode = l.branchcode" _
                                    & " And t.acno = a.acno and UPPER(b.CurrencyCode) = UPPER(a.CurrencyCode) " _
                                    & " And a.AcType = b.Code and t.branchcode = lm.branchcode And t.acno = lm.acno " _
                                    & " and t.limitnumber=lm.limitnumber and a.branchcode = ac.branchcode and a.acno = ac.acno " _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                    & " and lm.sanctiondate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "' "

                    ' Same branch rule as type 1, applied through the security table's branchcode.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and t.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If

                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)
                    With clschk
                        Try

                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For Gold "
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                        blndata = True
                    End With
                ElseIf mintExceptionRep = 3 Then
                    ' Premises securities: vehno repeats the loan account number, and rows are
                    ' filtered on the security's stockeffectivedate.
                    mstrSQL = " select b.alphacode,a.name,b.code as accode, t.acno as vehno, " _
                                    & " " & GetIsNullForSQL() & "((select descr from health where code=ac.health and UPPER(Langid) = '" & LangName.ToUpper & "' ),(select descr from health where code=ac.health and UPPER(Langid) = 'EN-US' )) as hlth, " _
                                    & " b.accountname as alphanm, " _
                                    & " lm.sanctiondate as lmtdate,a.acno as acn,l.acno,l.instalmentamount,l.principle, " _
                                    & " l.dueprinciple,l.dueinterest,l.RecPrinciple,l.RecInterest,l.LastDisbDate, " _
                                    & " l.NumberOfInst , t.acno,b.CurrencyCode" _
                                    & " from Premises_Security t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac " _
                                    & " Where t.acno = l.acno And t.branchcode = l.branchcode" _
                                    & " And t.acno = a.acno And a.AcType = b.Code " _
                                    & " and UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                                    & " and t.branchcode = lm.branchcode And t.acno = lm.acno" _
                                    & " and t.limitnumber=lm.limitnumber " _
                                    & " and a.branchcode = ac.branchcode and a.acno = ac.acno " _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                    & " and t.stockeffectivedate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "' "

                    ' Same branch rule, through the security table.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and t.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If
                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)
                    With clschk
                        Try

                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For Premisis "
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                        blndata = True
                    End With
                ElseIf mintExceptionRep = 4 Then
                    ' Government-certificate securities, filtered on DepositDate. The security
                    ' table is joined to loandetails and limitaccount by account and limit number
                    ' only, without matching branch code.
                    mstrSQL = "select b.alphacode,a.name,b.code as accode, t.registrationno as vehno, " _
                                    & " " & GetIsNullForSQL() & "((select descr from health where code=ac.health and UPPER(Langid) = '" & LangName.ToUpper & "' ),(select descr from health where code=ac.health and UPPER(Langid) = 'EN-US' )) as hlth, " _
                                    & " b.accountname as alphanm,lm.sanctiondate as lmtdate,a.acno as acn, " _
                                    & " l.acno, " _
                                    & " l.instalmentamount,l.principle,l.dueprinciple,l.dueinterest, " _
                                    & " l.RecPrinciple , " _
                                    & " l.RecInterest , l.LastDisbDate, l.NumberOfInst, t.acno,b.CurrencyCode " _
                                    & " from GovtCertSecurity t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac " _
                                    & " Where t.acno = l.acno " _
                                    & " And t.acno = a.acno " _
                                    & " and UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                                    & " And a.AcType = b.Code " _
                                    & " And t.acno = lm.acno " _
                                    & " and t.limitnumber=lm.limitnumber" _
                                    & " and a.branchcode = ac.branchcode and a.acno = ac.acno " _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                    & " and t.DepositDate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "' "
                    ' Since the security table carries no branch join here, the branch restriction
                    ' is applied to loandetails instead.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and l.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If
                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)
                    With clschk
                        Try

                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For NSC/KVP "
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                        blndata = True
                    End With
                ElseIf mintExceptionRep = 7 Then
                    ' Type 7 uses accounts twice: a is the loan account and afd is the deposit
                    ' account named by t.AccountNo, whose number and name appear as FDAcNo and
                    ' FDAcName. It selects no health or account-type columns and filters on
                    ' DepositDate.
                    mstrSQL = "select  lm.sanctiondate ,t.DepositAmount ,t.MaturityDate ,t.MaturityAmount , t.Acno,a.Name,afd.acno as FDAcNo,afd.Name as FDAcName " _
                                   & "       from TermDepositSecurity t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac, accounts afd " _
                                   & " Where t.AccountNo = afd.acno" _
                                   & " and t.acno = l.acno " _
                                   & " And t.acno = a.acno " _
                                   & " and UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                                   & " And a.AcType = b.Code " _
                                   & " And t.acno = lm.acno " _
                                   & " and t.limitnumber=lm.limitnumber" _
                                   & " and a.branchcode = ac.branchcode and a.acno = ac.acno " _
                                   & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                   & " and t.DepositDate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "' "
                    ' As with type 4, the branch restriction goes on loandetails because the
                    ' security table is not joined by branch.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and l.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If
                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)
                    With clschk
                        Try

                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For FDR"
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                        blndata = True
                    End With
                ElseIf mintExceptionRep = 5 Then
                    ' Shares and stock securities: vehno repeats the loan account number, and rows
                    ' are filtered on stockeffectivedate.
                    mstrSQL = " select b.alphacode,a.name,b.code as accode, t.acno as vehno, " _
                                    & " " & GetIsNullForSQL() & "((select descr from health where code=ac.health and UPPER(Langid) = '" & LangName.ToUpper & "' ),(select descr from health where code=ac.health and UPPER(Langid) = 'EN-US' )) as hlth, " _
                                    & " b.accountname as alphanm, " _
                                    & " lm.sanctiondate as lmtdate,a.acno as acn,l.acno,l.instalmentamount,l.principle, " _
                                    & " l.dueprinciple,l.dueinterest,l.RecPrinciple,l.RecInterest,l.LastDisbDate,l.NumberOfInst,t.acno,B.CurrencyCOde " _
                                    & " from SharesStock_Security t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac " _
                                    & " Where t.acno = l.acno And t.branchcode = l.branchcode" _
                                    & " And t.acno = a.acno And a.AcType = b.Code" _
                                    & " and  UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                                    & " and t.branchcode = lm.branchcode And t.acno = lm.acno" _
                                    & " and t.limitnumber=lm.limitnumber " _
                                    & " and a.branchcode = ac.branchcode and a.acno = ac.acno " _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                    & " and t.stockeffectivedate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "' "

                    ' Same branch rule, through the security table.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and t.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If
                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)
                    With clschk
                        Try

                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For Shares "
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                        blndata = True
                    End With
                ElseIf mintExceptionRep = 6 Then
                    ' Consumer-goods securities, with the same column set and stockeffectivedate
                    ' filter as the premises and shares branches.
                    mstrSQL = " select b.alphacode,a.name,b.code as accode,t.acno as vehno, " _
                                    & " " & GetIsNullForSQL() & "((select descr from health where code=ac.health and UPPER(Langid) = '" & LangName.ToUpper & "' ),(select descr from health where code=ac.health and UPPER(Langid) = 'EN-US' )) as hlth, " _
                                    & " b.accountname as alphanm, " _
                                    & " lm.sanctiondate as lmtdate,a.acno as acn,l.acno,l.instalmentamount,l.principle, " _
                                    & " l.DuePrinciple , l.DueInterest, l.RecPrinciple, l.RecInterest, l.LastDisbDate, l.NumberOfInst, t.acno,b.CurrencyCode " _
                                    & " from Consumer_Security t, loandetails l, accounts a,accounttype b,limitaccount lm, accountcodes ac " _
                                    & " Where t.acno = l.acno And t.branchcode = l.branchcode" _
                                    & " And t.acno = a.acno And a.AcType = b.Code " _
                                    & " and UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                                    & " and t.branchcode = lm.branchcode And t.acno = lm.acno" _
                                    & " and t.limitnumber=lm.limitnumber " _
                                    & " and a.branchcode = ac.branchcode and a.acno = ac.acno" _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                    & " and t.stockeffectivedate between '" & GetDateStringForSQL(mvrstSecDate, False) & "' and '" & GetDateStringForSQL(mvrEndSecDate, False) & "' "

                    ' Same branch rule, through the security table.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and t.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetSecurityLoan", mstrSQL)

                    ds = OpenDataTable(mstrSQL, "", True)

                    If ds.Rows.Count <= 0 Then
                        blndata = False
                        clschk.m_Report.Close()
                        GetSecurityLoan = Nothing
                        Exit Function
                    End If
                    clschk.m_Report.Database.Tables(0).SetDataSource(ds)
                    With clschk
                        Try

                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Type-wise List For Consumer Loan "
                            CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                        blndata = True
                    End With
                End If
            End If
            ' Every path that gets here returns the report document; after a branch that found
            ' rows it is already bound and blndata is True.
            GetSecurityLoan = clschk.m_Report
            ds = Nothing
            clschk = Nothing
        Catch ex As Exception
            ' As in getmaillist, any failure outside the header blocks is wrapped with the method
            ' and module names and rethrown.
            Throw LANVOVEXError(ex, "GetSecurityLoan", g_modName, True)
        End Try
    End Function


End Class
