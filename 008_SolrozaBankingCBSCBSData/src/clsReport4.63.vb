' Builds a Crystal Reports document listing each selected account's lowest and highest balance
' between two dates. GetBankWiseMinMaxBal loads the report layout, selects matching accounts, and
' adds four columns to the result. For each account it queries the balances table for the extreme
' day balances and their dates. When an account has no balance rows in the range, it falls back to
' a carried-forward opening balance. It then adjusts report sections and labels and binds the
' rows. GetAcTypeList turns the caller's comma-separated account type selection into the numeric
' list used in the account query.
#Region "Imports"
Imports System.Math
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.VstlEncyrption
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports System.Transactions
#End Region

#Region "Clas clsReport "
Partial Public Class clsReport4
    Inherits clsCommon

#Region "    GetBankWiseMinMaxBal    "
    ''' <summary>
    ''' Builds the min/max balance report for the period. When no account matches, it returns
    ''' Nothing with blnData False. Any error is rethrown through LANVOVEXError.
    ''' </summary>
    Function GetBankWiseMinMaxBal(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal SelType As Short, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, Optional ByVal mRepType As Short = 0, Optional ByVal mAdvanceBorro As Short = 0, Optional ByVal mFCust As Double = 0, Optional ByVal mTCust As Double = 0, Optional ByVal mSkipZerobal As Short = 0, Optional ByVal strSelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' dtKccbal holds the first opening balance after mToDate for the current account. It is
        ' replaced on every pass of the row loop.
        Dim dtTemp As DataTable = New DataTable
        Dim dtKccbal As DataTable = New DataTable
        Dim objrep As New clsCallReport
        Dim strCurr As String
        Dim strAdvanBorro As String
        Dim strQry As String
        Dim strqry1 As String
        Dim KccBalance As String = ""
        Dim KccMaxDate As String = ""
        Try
            ' With "ALL", strCurr stays Nothing, and VB concatenates Nothing as an empty string,
            ' so no currency condition is added. mAdvanceBorro values other than 1 or 2 likewise
            ' leave strAdvanBorro empty.
            If pCurr <> "ALL" Then strCurr = " and a.CurrencyCode = '" & Replace(pCurr, "'", "''") & "'"
            If mAdvanceBorro = 1 Then
                strAdvanBorro = " and " & GetIsNullForSQL() & "(at.borroweractype,0) <> 0 "
            ElseIf mAdvanceBorro = 2 Then
                strAdvanBorro = " and " & GetIsNullForSQL() & "(at.isborrowertype,0) = 1"
            End If
            ' A non-zero mFCust selects the _M report variant and also narrows the query to a
            ' customer range. If GetReport returns False, no query runs, dtTemp stays empty and
            ' the method returns Nothing with blnData False.
            If objrep.GetReport(IIf(mFCust <> 0, EnumClass.ReportId.MemberMinMaxBalOtherBank_M, EnumClass.ReportId.MemberMinMaxBalOtherBank), EnumClass.RptFileTypeEnum.GrouByHeads, True) = True Then
                ' OldAcno is cut to the text before its first '-', using Instr on Oracle and
                ' charindex elsewhere, so "12-345" becomes "12". Accounts with a null Status count
                ' as 0, so only status 9 is excluded. mRepType and mSkipZerobal are selected as
                ' constant columns for the report to read.
                strQry = " select " & GetSubStringForSQL() & "(acm.OldAcno,1," & IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, "Instr(acm.OldAcno,'-')", "charindex('-',acm.OldAcno)") & " - 1) as OldAcno" & _
                 " ,c.Code as CustomerNo, " & mRepType & " as Details, " & _
          " a.openingbalance, at.accountname,at.code,at.AlphaCode,a.acno,rtrim(ltrim(a.name)) name,ir.Rate1," & _
          GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal," & mSkipZerobal & _
          " SkipZerobal " & " from Accounts a ,accountmaster b,accounttype At,IntRateMaster Ir,customer c,AccountMapping acm  " & _
           "   where " & _
          "  a.Acno=b.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and  " & _
          GetIsNullForSQL() & "(a.Status,0)<>9 " & _
          " and RateType=2 and Ir.Acno=a.Acno and a.customerNumber = c.code " & _
          " and at.code = a.actype and acm.Acno = a.Acno and a.actype in (" & GetAcTypeList(strSelection) & ") " & strCurr & strAdvanBorro & " "
                ' For example, mFCust=100 and mTCust=250 append "and c.code between 100 and 250".
                ' Rows are sorted by account name, then type code.
                strqry1 = strQry & IIf(mFCust <> 0, " and c.code between " & mFCust & " and  " & mTCust & " ", "") & " order by a.name,at.code"

                dtTemp = OpenDataTable(strqry1, "", True)
                ' These four columns are not in the query and are filled per row in the loop
                ' below.
                dtTemp.Columns.Add("MinTrnDate", GetType(Date))
                dtTemp.Columns.Add("MaxTrnDate", GetType(Date))
                dtTemp.Columns.Add("MinBalance", GetType(Decimal))
                dtTemp.Columns.Add("MaxBalance", GetType(Decimal))

                ' Each day's balance is judged by magnitude but reported with its sign. For the
                ' maximum, the day contributes whichever of opening or closing has the larger
                ' absolute value. For the minimum, it contributes the one with the smaller
                ' absolute value. For example, opening -500 and closing 200 give -500 for the
                ' maximum and 200 for the minimum. Each query returns "balance*date" or nothing.
                For Each dr As DataRow In dtTemp.Rows
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' In mode 2 the two queries are assigned the other way round: KccBalance
                        ' receives the largest-magnitude result and KccMaxDate the smallest.
                        If mAdvanceBorro = 2 Then
                            KccBalance = ExecuteScalar("SElect * From (select  cast(NVL(case when abs(openingbalance) < abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) || '*' || convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select max(case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate desc) Where RowNum <= 1 ", True)
                            KccMaxDate = ExecuteScalar("SElect * From (select  cast(NVL(case when abs(openingbalance) > abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) || '*' || convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select min(case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate desc) Where RowNum <= 1 ", True)
                        Else
                            ' The Oracle forms keep only the latest date among equal extremes,
                            ' using "order by trndate desc" with RowNum <= 1.
                            KccMaxDate = ExecuteScalar("SElect * From (select  cast(NVL(case when abs(openingbalance) < abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) || '*' || convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select max(case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate desc) Where RowNum <= 1 ", True)
                            KccBalance = ExecuteScalar("SElect * From (select  cast(NVL(case when abs(openingbalance) > abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) || '*' || convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select min(case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate desc) Where RowNum <= 1 ", True)
                        End If
                        ' This is the first balance row after the period, taken as the balance
                        ' that held through a period with no rows of its own.
                        dtKccbal = OpenDataTable("select * from (select " & GetIsNullForSQL() & "(openingbalance,0) from balances where acno = " & dr("acno") & " and trndate > '" & GetDateStringForSQL(mToDate, False) & "' order by trndate) where RowNum<=1 ", "", True)
                    Else

                        If mAdvanceBorro = 2 Then
                            ' On SQL Server, mode 2 keeps the earliest date among equal extremes
                            ' (ascending order). The other mode keeps the latest (descending
                            ' order).
                            KccBalance = ExecuteScalar("select top 1 cast(isnull(case when abs(openingbalance) < abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) +'*'+ convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select max(case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate ", True)
                            KccMaxDate = ExecuteScalar("select top 1 cast(isnull(case when abs(openingbalance) > abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) +'*'+ convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select min(case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate ", True)
                        Else
                            KccMaxDate = ExecuteScalar("select top 1 cast(isnull(case when abs(openingbalance) < abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) +'*'+ convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select max(case when abs(openingbalance) < abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate desc ", True)
                            KccBalance = ExecuteScalar("select top 1 cast(isnull(case when abs(openingbalance) > abs(closingbalance) then Closingbalance else OpeningBalance end,0) as varchar) +'*'+ convert(varchar,trndate,111) from balances ba where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and (case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end) =(select min(case when abs(openingbalance) > abs(closingbalance) then abs(Closingbalance) else abs(OpeningBalance) end ) from balances where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') order by trndate desc ", True)
                        End If
                        dtKccbal = OpenDataTable("select top 1 " & GetIsNullForSQL() & "(openingbalance,0) from balances where acno = " & dr("acno") & " and trndate > '" & GetDateStringForSQL(mToDate, False) & "' order by trndate", "", True)
                    End If
                    ' Split at '*' puts the signed balance in element 0 and the trndate text in
                    ' element 1. On SQL Server, style 111 gives yyyy/mm/dd. In mode 2 the date
                    ' comes from the other query's string, so it pairs with the crossed assignment
                    ' made above.
                    If IsNothing(KccBalance) = False AndAlso KccBalance.Trim.Length <> 0 Then
                        dr("MinBalance") = Split(KccBalance, "*")(0)
                        If mAdvanceBorro = 2 Then
                            dr("MinTrnDate") = Split(KccMaxDate, "*")(1)
                        Else
                            dr("MinTrnDate") = Split(KccBalance, "*")(1)
                        End If
                    Else

                        ' If there is no balance in the range, the account uses the next opening
                        ' balance after mToDate. If there is none of those either, it uses the
                        ' account's own openingbalance. The date is set to the start of the
                        ' period.
                        If dtKccbal.Rows.Count = 0 Then
                            dr("MinBalance") = dr("openingbalance")
                        Else
                            dr("MinBalance") = dtKccbal.Rows(0)(0)
                        End If
                        dr("MinTrnDate") = mFromDate.ToString("dd/MM/yyyy")
                    End If
                    ' The maximum follows the same rules as the minimum above, with the roles of
                    ' the two strings exchanged.
                    If IsNothing(KccMaxDate) = False AndAlso KccMaxDate.Trim.Length <> 0 Then
                        dr("MaxBalance") = Split(KccMaxDate, "*")(0)
                        If mAdvanceBorro = 2 Then
                            dr("MaxTrnDate") = Split(KccBalance, "*")(1)
                        Else
                            dr("MaxTrnDate") = Split(KccMaxDate, "*")(1)
                        End If
                    Else
                        If dtKccbal.Rows.Count = 0 Then
                            dr("MaxBalance") = dr("openingbalance")
                        Else
                            dr("MaxBalance") = dtKccbal.Rows(0)(0)
                        End If
                        dr("MaxTrnDate") = mFromDate.ToString("dd/MM/yyyy")

                    End If
                    ' Clearing the table here leaves nothing to carry over, because the next
                    ' account loads its own row.
                    dtKccbal = Nothing
                Next

            End If

            ' strqry1 is logged even when no report was loaded, in which case it is Nothing.
            AddToLog("GetBankWiseMinMaxBal", strqry1)

            ' An empty result returns Nothing rather than an empty report, and callers must check
            ' blnData.
            If dtTemp.Rows.Count = 0 Then
                blnData = False
                GetBankWiseMinMaxBal = Nothing
                Exit Function
            End If
            ' mRepType 1 hides the group header, detail and second group footer and shows the
            ' first group footer. This yields a summary-only layout.
            If mRepType = 1 Then
                objrep.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                objrep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                objrep.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                objrep.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True

            End If

            CType(objrep.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = StrTitle
            ' Not every layout has Text6 and Text7. Any exception from relabelling them is
            ' swallowed so the report still builds. Mode 1 changes the column captions to Maximum
            ' and Minimum.
            Try
                If mAdvanceBorro = 1 Then
                    CType(objrep.m_Report.ReportDefinition.ReportObjects("Text6"), TextObject).Text = "Maximum"
                    CType(objrep.m_Report.ReportDefinition.ReportObjects("Text7"), TextObject).Text = "Minimum"
                End If
            Catch ex As Exception

            End Try
            ' Only rows where both balances are zero are hidden. For example, min 0 and max 150
            ' stays visible. The filter works on the DefaultView, so dtTemp itself keeps every
            ' row.
            If mSkipZerobal = 1 Then
                Dim dtview As DataView
                dtview = dtTemp.DefaultView
                dtview.RowFilter = "maxbalance <> 0 or minbalance <> 0"
                objrep.m_Report.Database.Tables(0).SetDataSource(dtview)
                dtview = Nothing
            Else
                objrep.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            End If
            blnData = True

            ' The returned document is the one loaded by GetReport, now bound to the data.
            GetBankWiseMinMaxBal = objrep.m_Report
        Catch ex As Exception
            ' Errors raised anywhere above are rethrown here, including the ArgumentException from
            ' GetAcTypeList and a missing section or object name.
            Throw LANVOVEXError(ex, "GetBankWiseMinMaxBal", g_modName, True)
        Finally
            dtTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The selection is rebuilt from parsed numbers rather than used as given. Each code that
    ''' reaches the IN list is therefore a plain integer.
    ''' </summary>
    Private Function GetAcTypeList(ByVal pSelection As String) As String
        Dim lstCodes As New System.Collections.Generic.List(Of String)
        ' An empty selection, which is the default for strSelection, splits into a single empty
        ' item. That item fails parsing, so at least one code is required. A Nothing selection
        ' throws a NullReferenceException on Split.
        For Each strItem As String In pSelection.Split(","c)
            Dim lngCode As Long
            ' Only digits with an optional leading sign are accepted, and surrounding spaces are
            ' trimmed first. Thousands separators, decimals, or an empty item from a trailing
            ' comma throw an exception.
            If Not Long.TryParse(strItem.Trim, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, lngCode) Then
                Throw New ArgumentException("Invalid account type list.", "strSelection")
            End If
            lstCodes.Add(lngCode.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' For example, " 10, -3,20" becomes "10,-3,20". Duplicates are kept and order is
        ' preserved.
        Return String.Join(",", lstCodes.ToArray())
    End Function
#End Region

End Class
#End Region
