' Builds Crystal Reports documents for customer audit and expiry registers, as part of the partial
' clsReport3 class that inherits clsCommon. Each public function loads a template through
' clsCallReport.GetReport and assembles SQL text in a StringBuilder from its arguments. It then
' fetches the rows with OpenDataTable, logs the query with AddToLog, binds the rows to the
' report's first table and fills the header text objects. Callers get the ReportDocument together
' with a ByRef blndata flag that is False when no rows matched. Outer failures are rethrown
' through LANVOVEXError, and a private helper builds an empty typed customer table.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Text
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Globalization
Imports System.Threading
Imports VstlCKBarcode128
Imports System.Transactions


Partial Public Class clsReport3
    Inherits clsCommon


    ''' <summary>
    ''' Reports authorised customer change-history rows. With reportFor 1 it covers the mobile flag
    ''' (WAPALLOWED), plus cell-number changes when OnlyActivateDeactivate is not 1. With reportFor
    ''' 2 it covers EmailAllowed. mUnMark 0 keeps changes to '1', 1 keeps changes to null or '0',
    ''' and 2 keeps both directions. blndata is set True only when a document with rows is returned.
    ''' </summary>
    Public Function GetMobileActivationReport(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, _
    ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, _
    ByVal mFDate As Date, ByVal mTdate As Date, ByVal mUnMark As Short, ByVal mRepTitle As String, Optional ByVal reportFor As Short = 0, _
    Optional ByVal OnlyActivateDeactivate As Short = 1) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' The report object holds the loaded template; its m_Report is what gets bound, filled and
        ' returned.
        Dim mobjReport As New clsCallReport

        Dim rsData As DataTable

        Dim mstrQry As New System.Text.StringBuilder

        Try

            ' GetReport must succeed before m_Report is used. When it returns False the body is
            ' skipped and the function ends returning Nothing, leaving blndata as the caller
            ' passed it.
            If (mobjReport.GetReport(13448, RptFileTypeEnum.PDF, True)) Then

                ' Only reportFor 1 and 2 append a SELECT and FROM. The date, customer and branch
                ' clauses added after this block begin with "and" and rely on the WHERE that one
                ' of these cases wrote.
                Select Case reportFor

                    Case 1
                        mstrQry.Append(" select c.Code,c.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, h.corrdate,h.BatchId, h.TableCode,h.FieldCode, " & _
                        " h.OldValue,h.OldDesc,h.NewValue,h.NewDesc,h.Operator,h.Supervisor,h.Node,h.CorrsysDate, ")

                        ' In this mode only flag rows are fetched, so the cell columns show the
                        ' customer's current CELLNO1 and CELLNO2 with 0 as the new values.
                        If OnlyActivateDeactivate = 1 Then

                            mstrQry.Append("  c.CELLNO1 OldCell1, " & _
                                " 0 NewCell1, " & _
                                " c.CELLNO2  OldCell2, " & _
                                " 0 NewCell2 ")

                        Else

                            ' Each row fills only the pair for the field it changed. For example,
                            ' a CELLNO2 row gives OldCell2 and NewCell2 from history and nulls for
                            ' the CELLNO1 pair, while a WAPALLOWED row gives nulls in all four.
                            mstrQry.Append(" case when upper(t.FieldName) = 'CELLNO1' then h.OldValue else null end OldCell1, " & _
                                " case when upper(t.FieldName) = 'CELLNO1' then h.NewValue else null end NewCell1, " & _
                                " case when upper(t.FieldName) = 'CELLNO2' then h.OldValue else null end OldCell2, " & _
                                " case when upper(t.FieldName) = 'CELLNO2' then h.NewValue else null end NewCell2 ")

                        End If

                        ' Users are left-joined, so a history row survives when its operator or
                        ' supervisor code has no users match, leaving that alpha code null. The
                        ' comma-joined tables depend on the WHERE below to pair history rows with
                        ' their table/field names and customers.
                        mstrQry.Append(" from changehistory h  " & _
                            " left outer join users u1 on h.operator = u1.code" & _
                            " left outer join users u2 on  h.supervisor = u2.code   " & _
                            " ,TABLEANDFIELDNAMES t, Customer c  " & _
                            " WHERE h.TABLECODE=t.TABLENUMBER  " & _
                            " AND h.FIELDCODE=t.FIELDNUMBER   " & _
                            " and h.Authorised=1 and h.acno=c.code " & _
                            " and upper(t.tablename)='CUSTOMER' ")

                        If OnlyActivateDeactivate = 1 Then

                            mstrQry.Append(" and upper(t.FieldName) = 'WAPALLOWED' ")

                            ' mUnMark 1 keeps rows that cleared the flag (new value null or '0'),
                            ' and 0 keeps rows that set it to '1'. Value 2, or any value not
                            ' listed, adds no filter, so both directions show.
                            Select Case mUnMark
                                Case 1
                                    mstrQry.Append(" and (h.NewValue is null or h.NewValue='0')")

                                Case 0
                                    mstrQry.Append(" and h.NewValue='1'")

                                Case 2
                                    'No Change

                            End Select

                        Else

                            ' The opening double parenthesis groups the WAPALLOWED test with its
                            ' mUnMark filter, so the value filter applies only to flag rows. The
                            ' closing text ORs in CELLNO1 and CELLNO2 changes, which are listed
                            ' whatever their values.
                            mstrQry.Append(" and ((upper(t.FieldName) = 'WAPALLOWED'  ")

                            Select Case mUnMark
                                Case 1
                                    mstrQry.Append(" and (h.NewValue is null or h.NewValue='0')")

                                Case 0
                                    mstrQry.Append(" and h.NewValue='1'")

                                Case 2
                                    'No Change

                            End Select

                            mstrQry.Append(") or upper(t.FieldName) = 'CELLNO1'  or upper(t.FieldName) = 'CELLNO2') ")


                        End If

                    Case 2

                        ' Blank string columns give the result the Prov and Cell field names with
                        ' empty values, because the email case has no cell history to show.
                        mstrQry.Append(" select c.Code,c.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, h.corrdate,h.BatchId, h.TableCode,h.FieldCode, " & _
                            " h.OldValue,h.OldDesc,h.NewValue,h.NewDesc,h.Operator,h.Supervisor,h.Node,h.CorrsysDate, " & _
                            " '' OldProv1,'' OldProvD1,'' NewProv1,'' NewProvD1, " & _
                            " '' OldProv2,'' OldProvD2,'' NewProv2,'' NewProvD2, " & _
                            " '' OldCell1,''  OldCellD1,'' NewCell1,'' NewCellD1, " & _
                                " '' OldCell2,''  OldCellD2,'' NewCell2,'' NewCellD2 " & _
                        " from changehistory h  " & _
                        " left outer join users u1 on h.operator = u1.code" & _
                        " left outer join users u2 on  h.supervisor = u2.code   " & _
                        " ,TABLEANDFIELDNAMES t, Customer c  " & _
                        " WHERE h.TABLECODE=t.TABLENUMBER  " & _
                        " AND h.FIELDCODE=t.FIELDNUMBER   " & _
                        " and h.Authorised=1" & _
                        " and h.acno=c.code " & _
                        " and t.tablename='Customer' and t.FieldName = 'EmailAllowed' ")

                        ' Same mUnMark meaning as for the mobile flag, applied here to
                        ' EmailAllowed rows.
                        Select Case mUnMark
                            Case 1
                                mstrQry.Append(" and (h.NewValue is null or h.NewValue='0')")

                            Case 0
                                mstrQry.Append(" and h.NewValue='1'")

                            Case 2
                                'No Change

                        End Select
                End Select

                ' BETWEEN includes both end dates. The IsNull test drops history rows without a
                ' customer number, so a customer range starting at 0 still excludes acno 0.
                mstrQry.Append(" and h.corrdate between '" & GetDateStringForSQL(mFDate, False) & "' " & _
                 " and '" & GetDateStringForSQL(mTdate, False) & "' " & _
                 " And IsNull(h.acno, 0) <> 0 " & _
                 " and h.acno between " & mlngStCustNo & " and " & mlngEnCustNo)

                ' Head office callers get the supplied branch range. Any other caller is held to
                ' its own branch and the range arguments are ignored; for example, mBranchCode 5
                ' yields "h.branchcode = 5".
                If mBranchCode = HOBRANCHCODE Then
                    mstrQry.Append(" and h.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                Else
                    mstrQry.Append(" and h.branchcode = " & mBranchCode)
                End If

                mstrQry.Append(" order by h.corrdate, h.batchid ")
                ' The query is logged only after the fetch returns. A failing fetch jumps to the
                ' outer Catch with no log entry.
                rsData = OpenDataTable(mstrQry.ToString, "", True)

                Call AddToLog("GetMobileActivationReport", mstrQry.ToString)

                ' An empty result sets blndata False and returns Nothing, so callers must test
                ' blndata before using the return value.
                If (rsData.Rows.Count <= 0) Then
                    blndata = False
                    Exit Function
                End If

                ' The whole result is bound to the report's first table only.
                mobjReport.m_Report.Database.Tables(0).SetDataSource(rsData)
                ' This inner Try swallows failures while filling header text, so the report still
                ' returns with its data. The first failure skips the rest; for example, a missing
                ' txtRepTitle object leaves txtSysdate, txtuserid and both formulas unset.
                Try
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mRepTitle
                    ' The header date comes from the working date passed in rather than the clock,
                    ' while the time is the current time of day. The "/" in the format is the
                    ' current culture's date separator.
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    ' With Option Strict Off, the Short converts implicitly to formula text, so
                    ' reportFor 2 becomes "2".
                    mobjReport.m_Report.DataDefinition.FormulaFields("ReportFor").Text = reportFor
                    mobjReport.m_Report.DataDefinition.FormulaFields("OnlyActivateDeactivate").Text = OnlyActivateDeactivate
                Catch ex As Exception

                End Try

                ' Set only after the rows are bound, so True means the returned document carries
                ' data.
                blndata = True

                Return mobjReport.m_Report

            End If

        Catch ex As Exception
            ' Any failure, including in query building or the data fetch, is rethrown wrapped by
            ' LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "GetMobileActivationReport", g_modName, True)

        End Try

    End Function

    ''' <summary>
    ''' Follows the same load, query, log, bind and fill steps as the mobile report, but is fixed to
    ''' authorised RISKCATEGORY changes on Customer and has no mode switches. The title is built
    ''' here from the date and customer ranges instead of being passed in.
    ''' </summary>
    Public Function GetCustomerRiskCategoryReport(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, _
    ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, _
    ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, ByVal mFDate As Date, ByVal mTdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mobjReport As New clsCallReport

        Dim rsData As DataTable

        Dim mstrQry As New System.Text.StringBuilder

        Try

            If (mobjReport.GetReport(13487, RptFileTypeEnum.PDF, True)) Then

                ' The SELECT, the date filter, the IsNull test and the customer range all sit in
                ' one literal, so the WHERE is complete before the branch clause is added.
                mstrQry.Append("Select c.Code,c.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, h.corrdate,h.BatchId, h.TableCode,h.FieldCode, " & _
                         " h.OldValue,h.OldDesc,h.NewValue,h.NewDesc,h.Operator,h.Supervisor,h.Node,h.CorrsysDate " & _
                        " from changehistory h  " & _
                        " left outer join users u1 on h.operator = u1.code" & _
                        " left outer join users u2 on  h.supervisor = u2.code   " & _
                        " ,TABLEANDFIELDNAMES t, Customer c  " & _
                        " WHERE h.TABLECODE=t.TABLENUMBER  " & _
                        " AND h.FIELDCODE=t.FIELDNUMBER   " & _
                        " and UPPER(t.TableName)='CUSTOMER'  and UPPER(t.FieldName) = 'RISKCATEGORY'  " & _
                        " and h.Authorised=1 and h.acno=c.code " & _
                        " and h.corrdate between '" & GetDateStringForSQL(mFDate, False) & "' " & _
                        " and '" & GetDateStringForSQL(mTdate, False) & "' " & _
                        " And IsNull(h.acno, 0) <> 0 " & _
                        " and h.acno between " & mlngStCustNo & " and " & mlngEnCustNo)

                ' Same branch rule as the mobile report: a head office caller gets the range, and
                ' any other caller gets only its own branch.
                If mBranchCode = HOBRANCHCODE Then
                    mstrQry.Append(" and h.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                Else
                    mstrQry.Append(" and h.branchcode = " & mBranchCode)
                End If

                mstrQry.Append(" order by h.corrdate, h.batchid ")
                ' Rows come back ordered by correction date and then batch, as built just above.
                rsData = OpenDataTable(mstrQry.ToString, "", True)

                Call AddToLog("GetCustomerRiskCategoryReport", mstrQry.ToString)

                ' No rows leaves blndata False and returns Nothing.
                If (rsData.Rows.Count <= 0) Then
                    blndata = False
                    Exit Function
                End If

                mobjReport.m_Report.Database.Tables(0).SetDataSource(rsData)
                Try
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' With mlngStCustNo 100 and mlngEnCustNo 250, the title ends ", Cust No 100 to
                    ' 250". The dates are formatted with usCulture, so month abbreviations do not
                    ' follow the user's culture.
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Risk Category Report For date " & mFDate.ToString("dd/MMM/yyyy", usCulture) & " to " & mTdate.ToString("dd/MMM/yyyy", usCulture) & ", Cust No " & mlngStCustNo & " to " & mlngEnCustNo
                    ' Unlike the mobile report, the stamp uses Now rather than mWorkingDate, which
                    ' this function does not read.
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                Catch ex As Exception

                End Try

                blndata = True

                Return mobjReport.m_Report

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerRiskCategoryReport", g_modName, True)

        End Try

    End Function

    ''' <summary>
    ''' Lists customers whose VisaExpiryDate falls in the date range, with one row per account and
    ''' separate rows for account-master balances and deposit totals. Country, nationality and
    ''' status descriptions are localized to the user's UI culture where a matching row exists.
    ''' </summary>
    Public Function GetVisaExpiryRegister(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, _
    ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, _
    ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, ByVal mFDate As Date, ByVal mTdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mobjReport As New clsCallReport

        Dim rsData As DataTable

        Dim mstrQry As New System.Text.StringBuilder
        Dim lngCultureCode As String = ""

        Try

            If (mobjReport.GetReport(13496, RptFileTypeEnum.PDF, True)) Then

                ' The UI culture name selects localized descriptions. String.Concat with "" turns
                ' a Nothing name into an empty string, so Trim and ToUpper cannot fail on it; for
                ' example, "en-US" becomes "EN-US".
                Dim CurCult As CultureInfo = Thread.CurrentThread.CurrentUICulture
                lngCultureCode = String.Concat(CurCult.TextInfo.CultureName, "").Trim.ToUpper

                ' In each description subquery, isnull shows cl.Descr when a same-code row in the
                ' upper-cased user language joined to an EN-US row, and otherwise falls back to
                ' ce.descr. This first half takes the balance from accountmaster.clearbalance.
                mstrQry.Append(" select c.branchcode,b.name as branchname,c.Code code,a.acno acno,a.Name,a.status,ast.statusDescr,c.VisaNo,c.VisaIsuueDate,c.VisaExpiryDate,c.VisaCountry,cc.CountryDescr,c.VisaType,am.clearbalance as Balance,a.CurrencyCode CurrencyCode,c.PassportIssuePlace,ccn.CountryDescr as NationalityDescr " & _
                    " from BranchMaster b, Customer c  " & _
                    "  left outer join (select ce.code as countrycode, isnull(cl.Descr,ce.descr) as CountryDescr from Country ce left outer Join Country cl  " & _
                    "   on ce.code=cl.code and UPPER(ce.langid)='EN-US' and UPPER(cl.LangId)='" & lngCultureCode & "') cc on c.VisaCountry=cc.countrycode  " & _
                    "  left outer join (select ce.code as countrycode, isnull(cl.Descr,ce.descr) as CountryDescr from Country ce left outer Join Country cl  " & _
                    "   on ce.code=cl.code and UPPER(ce.langid)='EN-US' and UPPER(cl.LangId)='" & lngCultureCode & "') ccn on c.Country=ccn.countrycode  " & _
                      ",accountmaster am, accounts a  " & _
                     "  left outer join (select se.code as statuscode, isnull(sl.Descr,se.descr) as StatusDescr from AccountStatus se left outer Join AccountStatus sl  " & _
                     "   on se.code=sl.code and UPPER(se.langid)='EN-US' and UPPER(sl.LangId)='" & lngCultureCode & "') ast on a.status=ast.statuscode " & _
                     " where c.branchcode=b.code and c.code=a.CustomerNumber and am.acno=a.acno " & _
                     " and c.code between " & mlngStCustNo & " and " & mlngEnCustNo & _
                     " and c.VisaExpiryDate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' ")
                ' The status 9 exclusion depends on getBankNature and is repeated in the second
                ' half, because each SELECT in a UNION ALL needs its own WHERE.
                If getBankNature() = 19 Then
                    mstrQry.Append(" and a.status  <> 9 ")
                End If
                ' The branch filter is also written twice, once per half, following the same head
                ' office rule as the other reports.
                If mBranchCode = HOBRANCHCODE Then
                    mstrQry.Append(" and c.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                Else
                    mstrQry.Append(" and c.branchcode = " & mBranchCode)
                End If
                ' UNION ALL keeps duplicates, so an account present in both accountmaster and the
                ' deposit totals yields two rows.
                mstrQry.Append(" Union all  ")
                ' Here the balance is the sum of DepositAmount over deposits whose status is not
                ' 9, grouped per account. The inner join on dm.acno drops accounts with no such
                ' deposits from this half.
                mstrQry.Append(" select c.branchcode,b.name as branchname,c.Code code,a.acno acno,a.Name,a.status,ast.statusDescr,c.VisaNo,c.VisaIsuueDate,c.VisaExpiryDate,c.VisaCountry,cc.CountryDescr,c.VisaType,dm.Balance,a.CurrencyCode CurrencyCode,c.PassportIssuePlace,ccn.CountryDescr as NationalityDescr " & _
                   " from BranchMaster b, Customer c  " & _
                    "  left outer join (select ce.code as countrycode, isnull(cl.Descr,ce.descr) as CountryDescr from Country ce left outer Join Country cl  " & _
                    "   on ce.code=cl.code and UPPER(ce.langid)='EN-US' and UPPER(cl.LangId)='" & lngCultureCode & "') cc on c.VisaCountry=cc.countrycode  " & _
                    "  left outer join (select ce.code as countrycode, isnull(cl.Descr,ce.descr) as CountryDescr from Country ce left outer Join Country cl  " & _
                    "   on ce.code=cl.code and UPPER(ce.langid)='EN-US' and UPPER(cl.LangId)='" & lngCultureCode & "') ccn on c.Country=ccn.countrycode  " & _
                      ",(Select AcNo,SUM(DepositAmount) as Balance from DepositMaster where status<>9 group by acno) dm, accounts a  " & _
                     "  left outer join (select se.code as statuscode, isnull(sl.Descr,se.descr) as StatusDescr from AccountStatus se left outer Join AccountStatus sl  " & _
                     "   on se.code=sl.code and UPPER(se.langid)='EN-US' and UPPER(sl.LangId)='" & lngCultureCode & "') ast on a.status=ast.statuscode " & _
                     " where c.branchcode=b.code and c.code=a.CustomerNumber and dm.acno=a.acno " & _
                     " and c.code between " & mlngStCustNo & " and " & mlngEnCustNo & _
                     " and c.VisaExpiryDate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' ")
                If getBankNature() = 19 Then
                    mstrQry.Append(" and a.status  <> 9 ")
                End If
                If mBranchCode = HOBRANCHCODE Then
                    mstrQry.Append(" and c.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                Else
                    mstrQry.Append(" and c.branchcode = " & mBranchCode)
                End If
                ' The ORDER BY applies to the whole union and uses the output aliases code,
                ' Currencycode and acno.
                mstrQry.Append(" order by code,Currencycode,acno")
                rsData = OpenDataTable(mstrQry.ToString, "", True)

                Call AddToLog("GetVisaExpiryRegister", mstrQry.ToString)

                ' No rows in either half leaves blndata False and returns Nothing.
                If (rsData.Rows.Count <= 0) Then
                    blndata = False
                    Exit Function
                End If

                mobjReport.m_Report.Database.Tables(0).SetDataSource(rsData)
                Try
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Same title pattern as the risk category report, with the dates in usCulture
                    ' format.
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Visa Expiry Report For date " & mFDate.ToString("dd/MMM/yyyy", usCulture) & " to " & mTdate.ToString("dd/MMM/yyyy", usCulture) & ", Cust No " & mlngStCustNo & " to " & mlngEnCustNo
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(mobjReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                Catch ex As Exception

                End Try

                blndata = True

                Return mobjReport.m_Report

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVisaExpiryRegister", g_modName, True)

        End Try

    End Function

    ''' <summary>
    ''' Returns an empty DataTable named CustomerReport with typed customer columns. Rows added to
    ''' it must supply values convertible to each type, such as Long for CustomerID and CustCapital,
    ''' Short for CustShares, and Date for BirthDate and CustAnniversary. The empty Catch makes the
    ''' function return Nothing on any failure.
    ''' </summary>
    Private Function getcustTable() As DataTable

        Try
            Dim tableOut As DataTable
            tableOut = New DataTable("CustomerReport")
            tableOut.Columns.Add(New DataColumn("CustomerID", GetType(Long)))
            tableOut.Columns.Add(New DataColumn("CustomerType", GetType(String)))
            tableOut.Columns.Add(New DataColumn("ShortName", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustomerName", GetType(String)))
            tableOut.Columns.Add(New DataColumn("GuardianName", GetType(String)))
            tableOut.Columns.Add(New DataColumn("Phone", GetType(String)))
            tableOut.Columns.Add(New DataColumn("BirthDate", GetType(Date)))
            tableOut.Columns.Add(New DataColumn("CustAdd1", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustAdd2", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustAdd3", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustCity", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustPin", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustMobile", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustAnniversary", GetType(Date)))
            tableOut.Columns.Add(New DataColumn("CustEmail", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustWeb", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustDesignation", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustMemberType", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustMemberNo", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustCapital", GetType(Long)))
            tableOut.Columns.Add(New DataColumn("CustRemarks", GetType(String)))
            tableOut.Columns.Add(New DataColumn("CustShares", GetType(Short)))
            Return tableOut
        Catch ex As Exception
        End Try

    End Function

End Class
