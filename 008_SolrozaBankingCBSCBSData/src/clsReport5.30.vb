' Builds two Crystal Reports documents from database rows: a cash-in-transit report for cash moved
' between branches, and a deposit listing for a quarterly return under section 206A. Each method
' builds SQL text from its arguments, loads it with OpenDataTable and logs the SQL. When rows come
' back, it binds them to the first table of a template loaded through clsCallReport.GetReport and
' fills header text objects. The ByRef blndata flag tells the caller whether rows were found; with
' no rows the method returns Nothing. Exceptions are wrapped by LANVOVEXError and rethrown.
Imports System.Windows.Forms
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns report 9037 for TrnCashINTransit rows of voucher type 1041 dated from vrTrnDate to
    ''' ToDate, both inclusive. intCashOpt picks the view: 1 remitted, 2 received, 3 remitted but
    ''' not received, 4 to be received. Type 1 filters a branch range from mBranchCode to
    ''' mToBranchCode, Type 2 filters the single mBranchCode, and any other Type adds no branch
    ''' filter. remitBranchCode limits the other side of the transfer.
    ''' </summary>
    Function GetCashInTransit(ByRef blndata As Boolean, ByVal strFromCurrency As String, ByVal vrTrnDate As Date, ByVal ToDate As Date _
                                    , ByVal intCashOpt As Integer, ByVal mBranchCode As Long, ByVal mToBranchCode As Long, ByVal Type As Int32, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal remitBranchCode As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rdoQry As DataTable
        Dim strsql As String = ""
        Dim strwhere As String = ""
        Dim StrCurrency As String = ""
        Dim strReport1Title As String = ""
        Dim objRpt2 As New clsCallReport
        Dim BankNature As Short
        Dim strTitle As String = ""
        Try
            ' The test ignores case, so "all" or "All" also take the Else branch. There the
            ' tautology keeps the appended " and ..." clause valid. Doubling single quotes keeps a
            ' quote in the code from ending the SQL literal.
            If UCase(strFromCurrency) <> "ALL" Then

                StrCurrency = " and UPPER(CurrencyCode) = '" & strFromCurrency.ToUpper.Trim.Replace("'", "''") & "'"

            Else
                StrCurrency = " and CurrencyCode = CurrencyCode "
            End If


            strsql = " select "

            ' Options 1 and 3 treat RemBrCode as the reporting branch and BranchCode as the
            ' counterpart. Options 2 and 4 reverse this and alias the columns crosswise, so the
            ' report always receives fields named BranchCode and RemBrCode.
            If Val(intCashOpt) = 1 Then
                'Remitted cash
                strwhere = " SendToBranch = 1  and VoucherType = 1041 "
                If Type = 1 Then
                    ' For example, Type 1 with mBranchCode 5 and mToBranchCode 9 adds "RemBrCode
                    ' >= 5 and RemBrCode <= 9", which includes both ends.
                    strwhere = strwhere & " and  RemBrCode >= " & mBranchCode & " and RemBrCode <= " & mToBranchCode & " "
                ElseIf Type = 2 Then
                    strwhere = strwhere & " and RemBrCode = " & mBranchCode & ""
                End If
                ' A remitBranchCode of 0 or 99999 adds no counterpart filter and no title suffix.
                ' The Particulars text below still appends the number whatever its value.
                If remitBranchCode > 0 AndAlso remitBranchCode <> 99999 Then
                    strwhere = strwhere & " and branchcode = " & remitBranchCode & ""
                    strTitle = " ,Remit Branchcode = " & remitBranchCode
                End If
                ' Each select fragment ends with ", " so the common column list appended after the
                ' If block follows directly.
                strsql = strsql & " BranchCode , RemBrCode , Particulars + ' Cash Remmitted to " & remitBranchCode & "' Particulars  , "
                strReport1Title = "Cash Remittance Report From Date"
            ElseIf Val(intCashOpt) = 2 Then
                'Received cash 
                strwhere = " SendToBranch = 1  and RecdByBranch = 1 and " & GetIsNullForSQL() & "(status,0) = 1 and VoucherType = 1041"
                If Type = 1 Then
                    strwhere = strwhere & " and  BranchCode >= " & mBranchCode & " and BranchCode <= " & mToBranchCode & " "
                ElseIf Type = 2 Then
                    strwhere = strwhere & " and BranchCode = " & mBranchCode & ""
                End If
                If remitBranchCode > 0 AndAlso remitBranchCode <> 99999 Then
                    strwhere = strwhere & " and RemBrCode = " & remitBranchCode & ""
                    strTitle = " ,Received Branchcode = " & remitBranchCode
                End If
                ' The swapped aliases put the receiving branch in the RemBrCode field and the
                ' sender in BranchCode, matching the layout used for remitted cash.
                strsql = strsql & " BranchCode as RemBrCode, RemBrCode as BranchCode, Particulars + ' Cash Received from " & remitBranchCode & "' Particulars  , "
                strReport1Title = "Cash Received Report From Date"
            ElseIf Val(intCashOpt) = 3 Then
                'Remitted but not received cash

                strwhere = " SendToBranch = 1  and " & GetIsNullForSQL() & "(RecdByBranch,0) = 0 and " & GetIsNullForSQL() & "(status,0) = 0 and VoucherType = 1041 and " & GetIsNullForSQL() & "(SendToGateway,0) = 0 "
                ' The base clause ends with a space, which is why this fragment can start with
                ' "and" without a leading space.
                If Type = 1 Then
                    strwhere = strwhere & "and  RemBrCode >= " & mBranchCode & " and RemBrCode <= " & mToBranchCode & " "
                ElseIf Type = 2 Then
                    strwhere = strwhere & "and RemBrCode = " & mBranchCode & ""
                End If
                If remitBranchCode > 0 AndAlso remitBranchCode <> 99999 Then
                    strwhere = strwhere & " and branchcode = " & remitBranchCode & ""
                    strTitle = " ,Remit Branchcode = " & remitBranchCode
                End If
                strsql = strsql & " BranchCode , RemBrCode , Particulars + ' Cash Remmitted but not Received " & remitBranchCode & "' Particulars  , "
                strReport1Title = "Cash Remitted But Not Received Report From Date"
            ElseIf Val(intCashOpt) = 4 Then
                'To be received cash
                strwhere = "SendToBranch = 1  and " & GetIsNullForSQL() & "(RecdByBranch,0) = 0 and " & GetIsNullForSQL() & "(status,0) = 0 and VoucherType = 1041 "
                If Type = 1 Then
                    strwhere = strwhere & "and  BranchCode >= " & mBranchCode & " and BranchCode <= " & mToBranchCode & " "
                ElseIf Type = 2 Then
                    strwhere = strwhere & "and BranchCode = " & mBranchCode & ""
                End If
                If remitBranchCode > 0 AndAlso remitBranchCode <> 99999 Then
                    strwhere = strwhere & " and RemBrCode = " & remitBranchCode & ""
                    strTitle = " ,Received Branchcode = " & remitBranchCode
                End If

                strsql = strsql & " BranchCode as RemBrCode, RemBrCode as BranchCode, Particulars + ' Cash to be Received From " & remitBranchCode & "' Particulars  , "

                ' The parentheses make the three alternatives one AND term. A row passes if any
                ' one of them holds: no cancel reference, a null cancel date, or SendToGateWay not
                ' equal to 1.
                strwhere = strwhere & " and  ( " & GetIsNullForSQL() & "(CancelRefAuto,0) = 0 or CancelRefdate Is Null or " & GetIsNullForSQL() & "(SendToGateWay,0) <> 1 ) "
                strReport1Title = "Cash To be Received Report From Date"

            End If


            ' These columns are common to every option. If intCashOpt is outside 1 to 4, strwhere
            ' stays empty and the query ends in "and  ", so building the SQL relies on a valid
            ' option.
            strsql = strsql & " TrnDate , Amount , CurrencyCode,RecdByBranch,SendToBranch  ,CancelRefAuto,CancelRefdate,SendToGateWay  "

            BankNature = getBankNature()
            ' With bank nature 11 the query adds four courier detail columns. The report sections
            ' that show them are unsuppressed further down under the same test.
            If BankNature = 11 Then
                strsql = strsql & ",NameOfPersonSentBy, VehicleDetails, SentTime, NameOfPersonSentTo "
            End If

            ' The date strings are built with GetDateStringForSQL and quoted. strwhere comes
            ' before the currency clause, which starts with its own " and".
            strsql = strsql & " From TrnCashINTransit where TrnDate >= '" & GetDateStringForSQL(vrTrnDate, False) & "' and TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' and " & strwhere & " " & StrCurrency & " "

            ' AddToLog runs only after OpenDataTable returns, so a query that throws is never
            ' logged here.
            rdoQry = OpenDataTable(strsql, "", True)
            AddToLog("GetCashInTransit", strsql)


            With rdoQry
                ' With no rows the method returns before any template is loaded; the Finally block
                ' still clears the locals.
                If rdoQry.Rows.Count <= 0 Then
                    blndata = False
                    GetCashInTransit = Nothing
                    Exit Function
                End If
            End With

            ' If the template cannot be loaded, the function exits returning Nothing, and blndata
            ' keeps the value the caller passed in.
            If objRpt2.GetReport(9037, RptFileTypeEnum.RPT_FILE_CRYSTAL, True) Then
                With objRpt2.m_Report
                    .Database.Tables(0).SetDataSource(rdoQry)
                    ' Lookup or cast failures on any named text object are swallowed, so a
                    ' template missing one of them still produces a report. The title reads, for
                    ' example, "Cash Received Report From Date dd/MM/yyyy To Date dd/MM/yyyy
                    ' ,Received Branchcode = 12".
                    Try
                        Dim TxtObj As TextObject
                        TxtObj = .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle")
                        TxtObj.Text = strReport1Title & " " & vrTrnDate.ToString("dd/MM/yyyy") & " To Date " & ToDate.ToString("dd/MM/yyyy") & strTitle

                        TxtObj = .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname")
                        TxtObj.Text = gStrRepHeader
                        TxtObj = .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser")
                        TxtObj.Text = "User ID : " & userid & "/" & terminalid
                        TxtObj = .ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate")
                        TxtObj.Text = "System Date : " & Now.Date & " Time : " & Now.ToString("HH:mm")

                    Catch ex As Exception
                    End Try

                    If BankNature = 11 Then
                        ' Each section has its own Try, so a missing PageHeaderSection3 does not
                        ' stop DetailSection2 from being shown.
                        Try
                            .ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False
                        Catch ex As Exception

                        End Try
                        Try
                            .ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                        Catch ex As Exception

                        End Try
                    End If

                End With
            Else
                Exit Function
            End If

            Try
                ' Only AFA, USD, EUR and PKR have a matching detail object to unsuppress. "ALL" or
                ' any other code leaves these objects unchanged.
                If UCase(strFromCurrency) = "AFA" Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AFA").ObjectFormat.EnableSuppress = False
                ElseIf UCase(strFromCurrency) = "USD" Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("USD").ObjectFormat.EnableSuppress = False
                ElseIf UCase(strFromCurrency) = "EUR" Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("EUR").ObjectFormat.EnableSuppress = False
                ElseIf UCase(strFromCurrency) = "PKR" Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("PKR").ObjectFormat.EnableSuppress = False
                End If


                'code = 1
                'Remitted cash
                'code = 2
                'Received cash
                'code = 3
                'Remitted but not received cash
                'code = 4
                'to be received cash
                If Val(intCashOpt) = 1 Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("RemBrCode1").ObjectFormat.EnableSuppress = False
                ElseIf Val(intCashOpt) = 2 Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("BranchCode1").ObjectFormat.EnableSuppress = False
                ElseIf Val(intCashOpt) = 3 Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("RemBrCode1").ObjectFormat.EnableSuppress = False
                ElseIf Val(intCashOpt) = 4 Then
                    objRpt2.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("BranchCode1").ObjectFormat.EnableSuppress = False
                End If
            Catch ex As Exception

            End Try
            ' blndata becomes True only on this path, after rows were bound to a loaded template.
            blndata = True
            GetCashInTransit = objRpt2.m_Report
        Catch ex As Exception
            ' The original exception is passed to LANVOVEXError with the method and module name
            ' and rethrown, so callers get an exception, not a Nothing result.
            Throw LANVOVEXError(ex, "GetCashInTransit", g_modName, True)
        Finally
            ' Finally runs on every exit, including the early Exit Function paths, and drops the
            ' local references.
            rdoQry = Nothing
            objRpt2 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a deposit listing for one branch, covering customer codes stCust to EnCust with
    ''' deposits dated stDate to EnDate, both ranges inclusive. mNewformat chooses template 10180
    ''' over 1019. pFianancial is printed in the Finance header field and mWorkingDate in the title.
    ''' </summary>
    Public Function GetForm26QA(ByRef blndata As Boolean, ByVal stCust As Integer, ByVal EnCust As Integer, ByVal stDate As Date, ByVal EnDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pFianancial As Integer = 0, Optional ByVal mNewformat As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL As String = ""
        Dim adult As New DataTable
        Dim objRpt2 As New clsCallReport
        Dim ReportCode As Integer
        Try

            ' Report code 1019.rpt:  Form26QA Report.
            ' Report code 10180.rpt: Form26QA Report, new format.
            If mNewformat = True Then
                ReportCode = 10180
            Else
                ReportCode = 1019
            End If

            ' The SQL is built only after the template loads. If loading fails, the function exits
            ' returning Nothing without touching blndata.
            If objRpt2.GetReport(ReportCode, RptFileTypeEnum.RPT_FILE_CRYSTAL, True) Then
                ' The left outer join keeps customers that have no CustAdditionalInfo row, leaving
                ' PanNoChangeTinNo null. DepositMaster, Accounts and BranchMaster are inner-joined
                ' through the WHERE clause, so a deposit appears only when its account has a
                ' customer and belongs to branch mBranchCode. DISTINCT collapses identical rows
                ' produced by the joins, and InterestAmount is exposed as FinancialDetails.
                strSQL = " select  distinct c.code ,a.name,c.Name as cusName, " & _
                " d.acno , d.depositnumber ,d.scheme,d.receiptnumber ,d.depositamount," & _
                "depositdate,  d.MaturityAmount,d.MaturityDate,d.ProvisionDate,d.ProvisionDueDate,d.ClosingDate,d.ClosingAmount,d.DateOfDeposit, " & _
                " ca.PanNoChangeTinNo, d.InterestAmount as FinancialDetails, c.PAN, " & _
                " C.ResAddress1, c.ResAddress2, c.ResAddress3, c.BSRCode, c.Location, c.ResCity, c.ResPin, c.EmailID, c.ResPhone1, c.ResPhone2, " & _
                " c.BirthDate , " & _
                " b.Name as BrName ,B.Address1 as BrAdd1 ,B.Address2 as BrAdd2,B.Address3 as BrAdd3 ,B.city as brCity , B.State as Brstate, b.pin as BrPin ,B.Phone1 as BrPhone1 ,B.Phone2 as BrPhone2 ,B.Email as BrEmail " & _
                " from Customer c left outer join  CustAdditionalInfo Ca on c.code = ca.code ,DepositMaster d, Accounts a ,BranchMaster B " & _
                " where c.code = a.CustomerNumber And d.acno = a.acno And  a.CustomerNumber is not null  and  a.BranchCode = b.Code and  b.Code = " & mBranchCode & _
                " and   c.code  between " & stCust & " and " & EnCust & "" & _
                " and   d.DateOfDeposit between '" & GetDateStringForSQL(stDate, False) & "' and " & "'" & GetDateStringForSQL(EnDate, False) & "' "
            Else
                Exit Function
            End If

            ' As in GetCashInTransit, the SQL is logged only after the query returns without
            ' throwing.
            adult = OpenDataTable(strSQL, "", True)
            AddToLog("GetForm26QA", strSQL)

            With adult
                If adult.Rows.Count <= 0 Then
                    blndata = False
                    GetForm26QA = Nothing
                    Exit Function
                End If
            End With

            ' The rows feed the first table of the report; the template's field names must match
            ' the aliases in the select list.
            objRpt2.m_Report.Database.Tables(0).SetDataSource(adult)


            ' Failures while setting any header text are swallowed, so the report is still
            ' returned if a named object is missing.
            Try
                Dim TxtObj As TextObject
                TxtObj = objRpt2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName")
                TxtObj.Text = gStrRepHeader

                TxtObj = objRpt2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text75")
                TxtObj.Text = gBankName

                TxtObj = objRpt2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle")
                ' mWorkingDate is joined by VB's default Date-to-String conversion, so its format
                ' follows the current culture, unlike the fixed dd/MM/yyyy used in the other
                ' report.
                TxtObj.Text = " Particulars Required to be maintained for furnishing Quarterly return under section 206A As On " & mWorkingDate

                TxtObj = objRpt2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId")
                TxtObj.Text = "User Id : " & userid & " / " & terminalid

                TxtObj = objRpt2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Finance")
                ' The integer is converted implicitly to text, so the default of 0 prints as "0".
                TxtObj.Text = pFianancial
            Catch ex As Exception

            End Try
            blndata = True
            GetForm26QA = objRpt2.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForm26QAA", g_modName, True)
        Finally
            adult = Nothing
            objRpt2 = Nothing
        End Try

    End Function

End Class
