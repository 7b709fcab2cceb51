' Builds Crystal Reports due registers for limit accounts. GetDueRegister chooses a report layout
' and a SQL query by register type, fills the report's first table from the query, and writes the
' branch header, user/terminal and title text into it. Types 1 and 4 list document or limit
' renewals, type 2 lists stock renewals, type 3 lists insurance policies with their slab details,
' and type 5 lists limit reviews. Each type is bounded by an inclusive account number range and a
' due date range. The layout is always loaded through clsCallReport.GetReport before its query
' runs, and the ByRef blndata flag tells the caller whether a report was produced.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled m_Report, or Nothing with blndata False when the layout cannot be loaded
    ''' or, for types 1 and 4, when the query returns no rows. InsRegType is read only by types 3
    ''' and 5, and mDetails only by type 3. mOnlyStock is read only by type 2, and mOrderBy only by
    ''' types 1, 2 and 4.
    ''' </summary>
    Public Function GetDueRegister(ByRef blndata As Boolean, ByVal InsRegType As Integer, ByVal mbranchcode As Integer, ByVal mRegType As Short, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mDueDate As Date, ByVal mDetails As Boolean, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, ByVal mDueDateTo As Date, Optional ByVal mOnlyStock As Boolean = False, Optional ByVal mOrderBy As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mRepH As New clsCallReport
        Dim Str, StrHead As String

        Str = ""
        StrHead = ""
        Dim DataTable As New DataTable, objSQL As New clsSqlServer

        Try
            Dim mRepCriteria, mRepCriteriaDocument, langcode, mRepTitle As String
            mRepCriteria = ""
            mRepCriteriaDocument = ""
            langcode = ""
            mRepTitle = ""

            Dim ci As System.Globalization.CultureInfo
            ' langcode takes the UI culture name, for example "en-US". Types 2 and 3 pass it to
            ' the language subquery helpers or compare it upper-cased, so their descriptions
            ' follow the user's language.
            ci = System.Threading.Thread.CurrentThread().CurrentUICulture
            langcode = ci.TextInfo.CultureName
            ci = Nothing

            ' Only types 1 and 4 get a date filter here. Type 1 tests the document renewal date,
            ' and type 4 tests the limit renewal date and also requires todatint to be null or 0.
            ' For example, type 4 with mStAcNo 1001 and mEnAcNo 2000 gives the title "Limit Due
            ' Register For The A/c From 1001 To 2000 Due As On " followed by mDueDate as
            ' dd/MM/yyyy.
            Select Case mRegType
                Case 1 ' Document.
                    mRepTitle = "Document Due Register For The A/c From " & mStAcNo & " To " & mEnAcNo & " Due As On " & mDueDate.ToString("dd/MM/yyyy")

                    mRepCriteria = " and l.docrenewaldate  between  '" & GetDateStringForSQL(mDueDate, False) & "'   and '" _
                     & GetDateStringForSQL(mDueDateTo, False) & "'  "

                Case 4 ' Limit.
                    mRepTitle = "Limit Due Register For The A/c From " & mStAcNo & " To " & mEnAcNo & " Due As On " & mDueDate.ToString("dd/MM/yyyy")

                    mRepCriteria = " and l.renewaldate  between   '" & GetDateStringForSQL(mDueDate, False) & "'  and '" & GetDateStringForSQL(mDueDateTo, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0) = 0 "
            End Select

            ' The insurance renewal date filter is built for every type, but only type 3 appends
            ' it, and only when mDetails is False.
            mRepCriteriaDocument = mRepCriteriaDocument & " and i.renewaldate between '" & GetDateStringForSQL(mDueDate, False) & "' and '" & GetDateStringForSQL(mDueDateTo, False) & "' "

            ' Each branch loads its layout first; if GetReport fails, the method returns Nothing
            ' at once, before any query runs.
            Select Case mRegType
                Case 1, 4
                    Dim rptid As ReportId
                    ' Type 1 always uses layout 117. Type 4 uses 13624 when getBankNature()
                    ' returns 20, and 117 otherwise.
                    If mRegType = 1 Then
                        rptid = 117
                    Else
                        If getBankNature() = 20 Then
                            rptid = 13624
                        Else
                            rptid = 117
                        End If
                    End If

                    If mRepH.GetReport(rptid, 1, True) Then
                        ' Security descriptions in this query are fixed to the EN-US language row,
                        ' unlike types 2 and 3, which follow langcode.
                        Str = " select distinct l.acno as dacno,a.acno as acn, ac.name as nm, sn.descr,  cm.resphone1, cm.resphone2,l.Amount,l.DrawingPower, "

                        ' effdate and rendate come from the document dates for type 1 and from the
                        ' limit's own effective and renewal dates for type 4, so the shared
                        ' columns carry whichever pair the type needs.
                        If mRegType = 1 Then
                            Str = Str & " l.doceffectivedate as effdate,  l.docrenewaldate as rendate"
                        Else
                            Str = Str & " l.Effectivedate as effdate,  l.RenewalDate as rendate"
                        End If

                        ' Rows are kept only when the account and limit status are not 9, the
                        ' authorised flag is 0, and the limit account lies inside the range.
                        ' mRepCriteria then adds the date filter chosen above, and DISTINCT
                        ' collapses repeated rows from the joins.
                        Str = Str & ",l.insprenewaldate,l.inspdate, l.stockvalue," _
                             & "at.AlphaCode,at.CurrencyCode,a.clearbalance,ac.openingdate acopeningdate,l.sanctiondate,l.Amount limitamount ," _
                             & "a.Interestind7,a.penalinterestind7    " _
                             & "from limitaccount l,accountmaster a,accounts ac,  securitynature sn,customer cm,AccountType at  " _
                             & "Where l.acno = a.acno And l.acno = ac.acno  and at.code = ac.Actype And at.CurrencyCode = ac.CurrencyCode  " _
                             & "and upper(sn.langid)  = 'EN-US' and  cm.code= ac.customernumber " _
                             & "and " _
                             & GetIsNullForSQL() & "(ac.status,0) <>9 and l.authorised =0 " _
                             & "and sn.code = l.securitycode   and " & GetIsNullForSQL() & "(l.Status,0) <> 9 " _
                             & "and l.acno between " & mStAcNo & " and " & mEnAcNo & mRepCriteria

                        ' With mOrderBy 1, type 1 sorts by account type code, currency and
                        ' document renewal date, while type 4 sorts by renewal date alone. Any
                        ' other value sorts by limit account number.
                        If mOrderBy = 1 Then
                            If mRegType = 1 Then
                                Str = Str + " order by at.AlphaCode,at.CurrencyCode,l.docrenewaldate"
                            Else
                                Str = Str + " order by l.RenewalDate"
                            End If
                        Else
                            Str = Str + " order by l.acno"
                        End If

                        ' The complete SQL text is logged before it is executed.
                        AddToLog("GetDueRegister-Document", Str)
                        DataTable = OpenDataTable(Str, "", True)
                        ' For types 1 and 4 an empty result ends the method with Nothing, so the
                        ' caller never receives an empty register.
                        If DataTable.Rows.Count <= 0 Then
                            blndata = False
                            GetDueRegister = Nothing
                            Exit Function
                        End If
                        With mRepH.m_Report
                            ' The data table is bound before the header text is set. The text
                            ' assignments sit in their own Try, so a layout lacking one of these
                            ' named objects still returns its data.
                            .Database.Tables(0).SetDataSource(DataTable)
                            Try
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & CStr(TerminalId)
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mRepTitle
                                If mRegType = 3 Then
                                    .ReportDefinition.Areas(1).Sections(0).ReportObjects("Text14").ObjectFormat.EnableSuppress = True
                                    .ReportDefinition.Areas(1).Sections(0).ReportObjects("Text15").ObjectFormat.EnableSuppress = True
                                    .ReportDefinition.Areas(1).Sections(0).ReportObjects("DrawingPower1").ObjectFormat.EnableSuppress = True
                                    .ReportDefinition.Areas(1).Sections(0).ReportObjects("Amount1").ObjectFormat.EnableSuppress = True
                                End If
                            Catch ex As Exception

                            End Try
                        End With
                        ' blndata True tells the caller that the returned report holds rows.
                        blndata = True
                    Else
                        blndata = False
                        GetDueRegister = Nothing
                        Exit Function
                    End If
                Case 2

                    If mRepH.GetReport(117, 1, True) Then
                        ' SecurityNature comes from GetSubQueryForLang1 with langcode through a
                        ' left outer join, so a limit without a matching description still appears
                        ' with a null descr. The due date range here is tested against the stock
                        ' renewal date.
                        Str = "select distinct l.acno as dacno,a.acno as acn, ac.name as nm, SecurityNature.descr,  cm.resphone1, cm.resphone2,l.stockeffectivedate as effdate, " _
                        & " l.stockrenewaldate as rendate,l.insprenewaldate,l.inspdate,l.stockvalue,at.AlphaCode,at.currencyCOde ,a.clearbalance,a.Interestind7,a.penalinterestind7  " _
                            & " from limitaccount l left outer join " & GetSubQueryForLang1("SecurityNature", langcode) & " on code = l.securitycode " _
                            & ",accountmaster a,accounts ac,   customer cm,AccountType at  " _
                            & "Where at.code =ac.Actype And at.CurrencyCode = ac.CurrencyCode and  l.acno = a.acno And l.acno = ac.acno    and  cm.code= ac.customernumber " _
                            & "and " & GetIsNullForSQL() & "(l.status,0) <>9 and l.authorised =0 and " _
                            & "l.acno between " & mStAcNo & " and " & mEnAcNo _
                            & " and l.stockrenewaldate between  '" & GetDateStringForSQL(mDueDate, False) _
                            & "' and '" & GetDateStringForSQL(mDueDateTo, False) & "'"
                        ' mOnlyStock narrows the rows to those whose basecode is 24.
                        If mOnlyStock = True Then
                            Str = Str + " and basecode = 24 "
                        End If

                        ' mOrderBy 1 sorts by account type code, currency and stock renewal date;
                        ' any other value sorts by limit account number.
                        If mOrderBy = 1 Then
                            Str = Str + " order by at.AlphaCode,at.CurrencyCode,l.stockrenewaldate"
                        Else
                            Str = Str + "  order by l.acno"
                        End If
                        AddToLog("GetDueRegister-Stock", Str)
                        DataTable = OpenDataTable(Str, "", True)
                        With mRepH.m_Report
                            .Database.Tables(0).SetDataSource(DataTable)
                            Try
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & CStr(TerminalId)
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Stock Details Report For The A/c From " & mStAcNo & " To " & mEnAcNo & " Due As On " & mDueDate.ToString("dd/MM/yyyy")
                            Catch ex As Exception

                            End Try
                        End With
                        ' This branch has no row count check, so blndata is set True whatever the
                        ' query returned.
                        blndata = True
                    Else
                        blndata = False
                        GetDueRegister = Nothing
                        Exit Function
                    End If
                Case 3 ' Insurance Register
                    ' StrTitle collects the party/bank wording that is appended to the insurance
                    ' report title; each value it receives starts with a space.
                    Dim StrTitle As String
                    StrTitle = ""
                    If mRepH.GetReport(116, 1, True) Then

                        ' Security and risk descriptions use the row for the current UI language
                        ' and fall back to the EN-US row, through the null function wrapped around
                        ' two scalar subqueries. Slab details, operator, supervisor and insurer
                        ' are left outer joined. The id.status test also goes through the null
                        ' function, so a policy with no slab row still passes it.
                        Str = " select distinct i.policyno, id.serialno, id.securitysrno, id.riskfactor, " _
                        & " id.slabamount, id.add1, id.add2, id.city, id.remarks, " _
                        & " op.alphacode as opr,sp.alphacode sp,  " _
                        & GetIsNullForSQL() & "((select descr from securitynature where id.SecurityCode=code and upper(langid) ='" & langcode.ToUpper & "')," _
                        & "(select descr from securitynature where id.SecurityCode=code and UPPER(langid) ='EN-US')) sec,  " _
                        & GetIsNullForSQL() & "((select descr from riskfactor where id.riskfactor=code and upper(langid) ='" & langcode.ToUpper & "')," _
                        & "(select descr from riskfactor where id.riskfactor=code and UPPER(langid) ='EN-US')) risk, " _
                        & " i.acno as dacno, a.acno as acn, a.name as nm, " _
                        & " InsuranceCompanyMaster.Descr Description , i.AgentCode, i.insurancedate, i.renewaldate, i.insuranceamount,at.AlphaCode,at.CurrencyCode ," _
                            & "i.insuranceby,i.inspremiumamount " _
                            & " from insurancedetails i " _
                            & " LEFT OUTER JOIN users op ON i.operator=op.code " _
                            & " LEFT OUTER JOIN users sp ON i.supervisor=sp.code " _
                            & " LEFT OUTER JOIN insuranceslabdetails id ON id.acno = i.acno and i.LimitNumber = id.limitNumber and i.SecuritySrno = id.securitysrno and i.SecurityCode=id.SecurityCode " _
                            & " LEFT OUTER JOIN " & GetSubQueryForLang("InsuranceCompanyMaster", langcode) & " on i.inscompcode=InsuranceCompanyMaster.code " _
                            & " , accounts a,AccountType at,LimitAccount l " _
                            & "  where at.code = a.Actype And at.CurrencyCode = a.CurrencyCode and a.acno=i.acno  and " & GetIsNullForSQL() & "(i.status,0) <>9  And " _
                            & GetIsNullForSQL() & "(a.status,0) <> 9 and l.AcNo = a.acno and l.acno = i.acno  and " & GetIsNullForSQL() & "(l.status,0) <> 9   and " _
                            & GetIsNullForSQL() & "(id.status,0) <> 9   and i.acno=a.acno  and i.acno between " & mStAcNo & " and " & mEnAcNo
                        ' InsRegType 0 keeps policies whose insuranceby is 0 or null, and 1 keeps
                        ' those whose insuranceby is 1. Any other value keeps both kinds and only
                        ' changes the title wording.
                        If InsRegType = 0 Then
                            Str = Str & " and " & GetIsNullForSQL() & "(i.insuranceby,0)=0"
                            StrTitle = StrTitle & " Partywise"
                        ElseIf InsRegType = 1 Then
                            Str = Str & " and " & GetIsNullForSQL() & "(i.insuranceby,0)=1"
                            StrTitle = StrTitle & " Bankwise"
                        Else
                            StrTitle = StrTitle & " Party And Bankwise "
                        End If

                        If mDetails = False And mRepCriteriaDocument <> "" Then ' not form single account
                            Str = Str & mRepCriteriaDocument
                        End If

                        ' Sorting by account type code, account and slab serial number keeps the
                        ' slabs of one account together and in serial order.
                        Str = Str & " order by at.AlphaCode,i.acno,id.serialno"

                        AddToLog("GetDueRegister-Insurance", Str)
                        DataTable = OpenDataTable(Str, "", True)
                        ' This layout's header objects are reached through the area named
                        ' PageHeaderArea1, not by index as in the other branches.
                        mRepH.m_Report.Database.Tables(0).SetDataSource(DataTable)
                        With mRepH.m_Report
                            Try
                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & CStr(TerminalId)

                                ' For example, InsRegType 1 with range 1001 to 2000 gives
                                ' "Insurance Details Report For The A/c From 1001 To 2000 Bankwise
                                ' Due Date From " followed by both dates as dd/MM/yyyy.
                                StrHead = "Insurance Details Report For The A/c From " & mStAcNo & " To " & mEnAcNo & StrTitle
                                StrHead = StrHead & " Due Date From " & mDueDate.ToString("dd/MM/yyyy") & " To " & mDueDateTo.ToString("dd/MM/yyyy")


                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrHead

                            Catch ex As Exception

                            End Try
                        End With

                        blndata = True
                    Else
                        blndata = False
                        GetDueRegister = Nothing
                        Exit Function
                    End If
                Case 5 ' limitreview
                    If mRepH.GetReport(10271, 1, True) Then

                        ' Reviews are joined to limits on account and limit number, and to users
                        ' on the operator code as an inner join, so a review whose operator has no
                        ' users row is dropped. Only limits with Authorised 0 or null, status not
                        ' 9 and TodAtInt 0 or null qualify, and the review due date must fall in
                        ' the range.
                        Str = "select LR.Acno,LR.BranchCode,Lr.LimitNo,LR.ReveiewDate,LR.DueDate,Lr.ReveiewBy,LR.Remarks,U.Alphacode Operator,LR.DocumentDetails,LR.ScrutinyReq,LR.ScrutinyDetails " _
                            & " from limitreviewtrn LR,LimitAccount l,users U " _
                            & " where LR.Operator = U.Code  and " & GetIsNullForSQL() & "(LR.Status,0) <> 9 " _
                            & " and LR.acno between " & mStAcNo & " and " & mEnAcNo _
                            & " and Lr.DueDate between  '" & GetDateStringForSQL(mDueDate, False) & "' and '" & GetDateStringForSQL(mDueDateTo, False) & "' " _
                            & " and l.acno = LR.acno And " & GetIsNullForSQL() & "(l.Authorised, 0) = 0 And " _
                            & GetIsNullForSQL() & "(l.status, 0) <> 9  and " & GetIsNullForSQL() & "(l.TodAtInt,0) = 0 and LR.LimitNo = l.LimitNumber  "
                        ' InsRegType 1 keeps reviews with no review date, and 2 keeps reviewed
                        ' rows with ScrutinyReq 1. 3 keeps reviewed rows with ScrutinyReq 0 or
                        ' null, and any other value adds no filter.
                        If InsRegType = 1 Then
                            Str = Str + " And LR.Reveiewdate Is Null "
                        ElseIf InsRegType = 2 Then
                            Str = Str + " And LR.Reveiewdate Is not null and LR.ScrutinyReq=1"
                        ElseIf InsRegType = 3 Then
                            Str = Str + " And LR.Reveiewdate Is not null and " & GetIsNullForSQL() & "(LR.ScrutinyReq,0)=0"
                        End If
                        ' Rows come out grouped by account, with each account's reviews in due
                        ' date order.
                        Str = Str + " order by LR.acno,LR.DueDate"
                        AddToLog("GetDueRegister-Review", Str)
                        DataTable = OpenDataTable(Str, "", True)
                        With mRepH.m_Report
                            .Database.Tables(0).SetDataSource(DataTable)
                            Try
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                                ' This layout's header also shows the working date, and it names
                                ' its bank header object txtBankName rather than txtbrname.
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mWorkingDate.ToString("dd/MM/yyyy")
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & CStr(TerminalId)
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit Review Details Report For The A/c From " & mStAcNo & " To " & mEnAcNo & " Due As On " & mDueDate.ToString("dd/MM/yyyy")
                            Catch ex As Exception

                            End Try
                        End With
                        blndata = True
                    Else
                        blndata = False
                        GetDueRegister = Nothing
                        Exit Function
                    End If
            End Select
            ' Reached after any branch that did not exit early. For an mRegType outside 1 to 5 no
            ' case runs, blndata keeps its incoming value, and m_Report is returned without
            ' GetReport being called here.
            GetDueRegister = mRepH.m_Report
        Catch ex As Exception
            ' Any failure, including a failing query, is wrapped by LANVOVEXError with the method
            ' name and g_modName and rethrown to the caller.
            Throw LANVOVEXError(ex, "GetDueRegister", g_modName, True)
        End Try
    End Function



End Class
