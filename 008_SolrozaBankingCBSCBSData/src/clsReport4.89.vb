' Builds Crystal Reports documents for several loan and account listings and returns each as a
' ReportDocument. Every function follows the same sequence: get rows (from SQL it composes and
' runs through OpenDataTable, or from a DataTable the caller supplies), fill header text objects
' on a loaded template, then bind the rows to the template's first table. The ByRef blnData flag
' tells the caller whether a report was produced. When there are no rows, or the template cannot
' be loaded, blnData is False and the function returns Nothing. Other exceptions are rethrown,
' wrapped by LANVOVEXError with the function name.
Option Strict Off
Option Explicit On

Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Lists limit accounts whose current security value is compared against their sanctioned
    ''' limit, labelling each as a shortage or an excess of security.
    ''' </summary>
    Public Function GEtLimitAssetValuation(ByRef blnData As Boolean, ByVal dblstacno As Double, _
                                                     ByVal dblenacno As Double, ByVal Basetype As Integer, _
                                                     ByVal FrmDate As Date, ByVal ToDate As Date, _
                                                     ByVal OptionType As Short, ByVal mworkingdate As Date, _
                                                                        ByVal mbranchcode As Short, ByVal userid As String, _
                                                                        ByVal terminalid As Integer) As ReportDocument
        Dim rs As New DataTable
        Dim mSqlStr As String
        Dim callrpt As New clsCallReport
        Try
            ' The subquery collapses each account's live limit rows (status not 9, renewal date on
            ' or after the working date) into one total and the largest margin. For example,
            ' limits of 50000 and 30000 with margins 20 and 25 give Limit 80000 and Margin 25. A
            ' new security amount of 60000 then gives round(60000*100/80000) = 75. Since 75 >=
            ' 100-25 = 75, the row reads Excess Security. The account range is inclusive at both
            ' ends.
            mSqlStr = "select  a.acno,a.name,l.limit,d.oldsecurityamt,d.newsecamount," & _
                       "round(d.newsecamount*100/l.limit,0) as SecToLoanPEr,100-margin as Margin,1 status," & _
                       "case when round(d.newsecamount*100/l.limit,0) < (100-margin) then 'Shortage of Security' " & _
                       "when  round(d.newsecamount*100/l.limit,0) >= (100-margin)  then 'Excess Security' else '' end as StatusDescr " & _
                       "from DeprApprHistory d,accounts a,(select acno,sum(amount) as Limit,max(margin) as Margin " & _
                       "from limitaccount where status <> 9 and renewaldate >='" & GetDateStringForSQL(mworkingdate, False) & "' group by acno) l " & _
                       " where l.acno = d.acno And a.acno = l.acno And a.status <> 9 " & _
                       " and a.acno between " & dblstacno & " and " & dblenacno

            ' When mbranchcode differs from HOBRANCHCODE, only that branch's accounts are listed.
            ' Otherwise every branch in the account range is included.
            If mbranchcode <> HOBRANCHCODE Then
                mSqlStr = mSqlStr & " and a.branchcode =  " & mbranchcode
            End If
            ' OptionType 2 repeats the shortage condition as a filter, so only Shortage of
            ' Security rows remain. Any other value lists both kinds.
            If OptionType = 2 Then
                mSqlStr = mSqlStr & " and round(d.newsecamount*100/l.limit,0) < (100-margin)  "
            End If

            rs = OpenDataTable(mSqlStr, rs, "", True)
            ' An empty result ends the call before a template is loaded, so the caller receives
            ' Nothing with blnData False.
            If rs.Rows.Count <= 0 Then
                blnData = False : GEtLimitAssetValuation = Nothing : Exit Function
            End If

            ' If GetReport returns False, no template is available. The function then reports no
            ' data even though rows were found.
            If callrpt.GetReport(13566, EnumClass.RptFileTypeEnum.File_PDF, True) Then
                ' Header assignments are wrapped so that a template lacking one of these text
                ' objects still produces the report, keeping the template's own text for that
                ' field.
                Try
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Asset Exceeds Report As On Date : " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
            Else
                blnData = False : GEtLimitAssetValuation = Nothing : Exit Function
            End If
            ' The rows are bound after the headers are set. The query's column names must match
            ' the template's first table for the fields to fill.
            callrpt.m_Report.Database.Tables(0).SetDataSource(rs)
            blnData = True
            GEtLimitAssetValuation = callrpt.m_Report

            ' Clearing the locals does not affect the returned report, which keeps its own
            ' reference to the bound data source.
            rs = Nothing
            callrpt = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GEtLimitAssetValuation", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists records of interest not applied within a date window, joined with account name, branch
    ''' and account type details.
    ''' </summary>
    Public Function GetNotAppliedInterestRep(ByRef blnData As Boolean, ByVal dblstacno As Double, _
                                                        ByVal dblenacno As Double, _
                                                        ByVal mFromActype As Integer, _
                                                        ByVal mToAcType As Integer, _
                                                        ByVal Basetype As Integer, _
                                                        ByVal FrmDate As Date, ByVal ToDate As Date, _
                                                        ByVal OptionType As Short, ByVal mworkingdate As Date, _
                                                        ByVal mbranchcode As Short, ByVal userid As String, _
                                                                           ByVal terminalid As Integer) As ReportDocument

        Dim rs As New DataTable
        Dim mSqlStr As String
        Dim callrpt As New clsCallReport
        Try
            ' Account type, account number and interest apply date are all filtered with BETWEEN,
            ' so both ends of each range are included. A FrmDate later than ToDate returns no rows
            ' and leads to the no-data result.
            mSqlStr = " select i.*,a.Branchcode,A.Name,t.Alphacode,t.accountname" & _
                       " from IntNotApplyRec i,accounts a,accounttype t" & _
                        " where i.acno = a.acno and a.status <> 9 " & _
                        " and a.actype = t.code and a.actype between " & mFromActype & " and " & mToAcType & _
                        " and intapplydate between '" & GetDateStringForSQL(FrmDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and a.Acno between " & dblstacno & " and " & dblenacno

            ' As in the valuation report, a non-HOBRANCHCODE branch sees only its own accounts.
            If mbranchcode <> HOBRANCHCODE Then
                mSqlStr = mSqlStr & " and a.branchcode =  " & mbranchcode
            End If

            rs = OpenDataTable(mSqlStr, rs, "", True)
            If rs.Rows.Count <= 0 Then
                blnData = False : GetNotAppliedInterestRep = Nothing : Exit Function
            End If

            If callrpt.GetReport(13568, EnumClass.RptFileTypeEnum.File_PDF, True) Then
                Try
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The title shows the requested period and the working date. The System Date
                    ' header uses the machine's current date, which can differ from the working
                    ' date.
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Interest Not Applied For Period between " & FrmDate.ToString("dd/MM/yyyy") & " and " & ToDate.ToString("dd/MM/yyyy") & " as On : " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
            Else
                blnData = False : GetNotAppliedInterestRep = Nothing : Exit Function
            End If
            callrpt.m_Report.Database.Tables(0).SetDataSource(rs)
            blnData = True
            GetNotAppliedInterestRep = callrpt.m_Report

            rs = Nothing
            callrpt = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNotAppliedInterestRep", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Renders a bonus eligibility list from a DataTable the caller has already built. No query is
    ''' run here, so the caller's columns must fit the template.
    ''' </summary>
    Public Function GETPELRegularIrrregularBonusList(ByRef blnData As Boolean, ByVal rs As DataTable, _
                                                              ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                                              ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim callrpt As New clsCallReport
        Try
            ' A table with no rows gives blnData False. A Nothing table raises, and the exception
            ' is rethrown through LANVOVEXError.
            If rs.Rows.Count <= 0 Then
                blnData = False : GETPELRegularIrrregularBonusList = Nothing : Exit Function
            End If

            If callrpt.GetReport(13573, EnumClass.RptFileTypeEnum.File_PDF, True) Then
                Try
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "PEL A/c List For Bonus Eligibility As On Date : " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(callrpt.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
            Else
                blnData = False : GETPELRegularIrrregularBonusList = Nothing : Exit Function
            End If
            callrpt.m_Report.Database.Tables(0).SetDataSource(rs)

            blnData = True
            GETPELRegularIrrregularBonusList = callrpt.m_Report

            ' This only clears the local parameter, so the caller's table and the report's binding
            ' to it are unaffected.
            rs = Nothing
            callrpt = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETPELRegularIrrregularBonusList", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists authorised, unprocessed clearing transactions dated on the working date for an
    ''' inclusive range of account types, with bank, clearing branch and transaction type names.
    ''' </summary>
    Public Function GetBookibClgTransactions(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, _
                                             ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                             ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim mSqlStr As String
        Dim rsData As New DataTable
        Dim callrpt As New clsCallReport
        Try
            ' The template is loaded before querying. If loading fails, rsData stays an empty
            ' table and the row-count check below returns the no-data result.
            If callrpt.GetReport(13581, EnumClass.RptFileTypeEnum.File_PDF, True) Then
                ' A transaction belongs to this branch when its branchcode matches, or when the
                ' first four characters of its account number, cast to text, equal mbranchcode.
                ' For example, with branch 1234, account 12340056 entered at branch 5678 is
                ' included. Only transaction types 1 to 25 with authorised = 1 and status = 0 are
                ' selected.
                mSqlStr = " select t.auto,t.BranchCode,t.acno,t.acno as macno,at.alphacode mactype,a.basetype," & _
                         "t.Amount as SlipAmount,t.chequeNumber as Totalcheques ,  " & _
                         " t.Type as trnType ,t.clgType,t.Amount,t.BankCode,t.ClgBranch,t.ClgBranch branch,t.ChequeAlpha,t.ChequeNumber,t.ChequeDate,  " & _
                         " t.Particulars,t.DrawerName,1 as isposted,t.TrnDate,t.Auto,0 as dailyAuto,'' as DailyTrnDate,  " & _
                         "  b.name as BankName,b.name cname,cb.name as BranchName,cb.name bname,(select Name from Accounts where acno = t.acno) as Name," & _
                         "  t.CurrencyCode,t.actype,t.actype as atype,t.entrynode ,t.clgtype as type,t.creditmultiindicator,tt.name as tname " & _
                         " from Clearingtransactions t   " & _
                         " ,clearingbranches cb,clearingbanks b,accounts a, accounttype at,transactiontype tt  " & _
                         " where t.acno = a.acno and at.currencyCode = a.CurrencyCode and  at.code = a.actype and tt.code = t.type  " & _
                         " and cb.bankcode = b.code and cb.citycode = b.citycode and t.clgbranch = cb.code and (t.bankcode = b.code ) " & _
                         "   and (t.branchcode=" & mbranchcode & " or (t.branchcode<>" & mbranchcode & " and " & mbranchcode & "=substring(cast(t.acno as nvarchar),1,4)))  " & _
                         "and t.type<26  and t.type>0 " & _
                         " and t.trndate='" & GetDateStringForSQL(mworkingdate, False) & "'  and t.authorised=1 and t.status = 0 " & _
                         " and at.code between  " & pFAcType & " and " & pTAcType
                rsData = OpenDataTable(mSqlStr, "", True)
            End If
            ' The SQL is logged whether or not the template loaded. When it did not, mSqlStr has
            ' not been assigned.
            AddToLog("GetBookibClgTransactions", mSqlStr)
            If rsData.Rows.Count = 0 Then
                blnData = False : GetBookibClgTransactions = Nothing : Exit Function
            End If

            ' These header assignments have no local guard. A template lacking Text14, text13 or
            ' text16 raises through LANVOVEXError, which the other reports avoid.
            CType(callrpt.m_Report.ReportDefinition.ReportObjects("Text14"), TextObject).Text = "Booking Clearing Transactions For AcType From " & pFAcType & " To " & pTAcType & " , As on : " & mworkingdate.ToString("dd/MM/yyyy")
            CType(callrpt.m_Report.ReportDefinition.ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(callrpt.m_Report.ReportDefinition.ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            ' Binding happens only after the headers are set. This report's template uses generic
            ' object names rather than the txtBankName-style names the other reports use.
            callrpt.m_Report.Database.Tables(0).SetDataSource(rsData)

            blnData = True
            GetBookibClgTransactions = callrpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBookibClgTransactions", g_modName, True)
        End Try


    End Function

End Class
