' Builds the TOD register Crystal report for overdrawn accounts. GetTODRegister loads one of two
' report layouts, depending on whether both requested dates equal the working date. It then writes
' Oracle or SQL Server query text and binds the result, along with header texts, to the loaded
' report. Bank nature decides the account filters, which limit column is summed and the EVBEFEN
' flag. BuildAcTypeList turns a comma list of account type codes into a checked IN list for the
' corporation type-wise path. Every query ends with a UNION ALL of zero-valued rows, one per
' matching account type, and an empty result returns Nothing with blnData set to False.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions

Imports VB = Microsoft.VisualBasic

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "TOD Report"
    ''' <summary>
    ''' Returns the loaded report with its data bound, or Nothing, and reports through blnData
    ''' whether rows were found. The optional dates default to Nothing, which for Date is
    ''' 01/01/0001, so leaving them out normally selects the date-range branch rather than the
    ''' same-day branch. mAcWise changes the filters only for corporation banks.
    ''' </summary>
    Function GetTODRegister(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pWithTOD As Integer = 0, Optional ByVal mvarStDate As Date = Nothing, Optional ByVal mvarEnDate As Date = Nothing, Optional ByVal StrAcType As String = "", Optional ByVal RepSubTitle As String = "", Optional ByVal mAcWise As Boolean = False) As ReportDocument

        Dim SqlStr As String
        Dim strAcsql As String
        Dim strLimitCondt As String
        Dim strACTypeCondt As String
        Dim strDrawingPower As String
        ' Starts as an empty table so the row-count check below still works when GetReport fails
        ' and no query runs.
        Dim rsEVBEFEN As New DataTable
        ' GetReport loads a layout by number into m_Report, which later receives the header texts,
        ' the formula value and the data source.
        Dim mClsReport As New clsCallReport
        Dim mBankParameters As New dBankParameters

        Dim mBankNature As Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum
        ' Written into every row as a literal column, including the unioned account type rows.
        Dim mEVBEFEN As Short
        Dim pReportHead As String
        strAcsql = String.Empty
        strLimitCondt = String.Empty
        strACTypeCondt = String.Empty
        pReportHead = String.Empty

        Try
            mBankNature = mBankParameters.GetBankNature
            ' For corporation banks, the EVBEFEN column is 1 and drawing power is summed. For other
            ' banks, EVBEFEN is 0 and the limit amount is summed. The report reads EVBEFEN to tell the
            ' two apart.
            If mBankNature = Enums.EnumClass.BankNatureEnum.Corporation Then
                ' False filters corporation accounts by the comma list in StrAcType. True filters
                ' them by inclusive account number and account type ranges.
                If mAcWise = False Then
                    ' With no account number range, strLimitCondt stays empty and strAcsql holds at
                    ' most the currency condition. The limit subquery then begins directly with
                    ' "l.acno = d.acno".
                    strACTypeCondt = " in (" & BuildAcTypeList(StrAcType) & ") "
                Else
                    ' The ranges are inclusive. With pFAcno 100 and pTAcno 200, strLimitCondt
                    ' becomes " l.acno between 100 and 200 and", and the subquery then completes
                    ' it with "l.acno = d.acno".
                    strAcsql = " and a.acno  between " & pFAcno & " and " & pTAcno & " "
                    strLimitCondt = " l.acno between " & pFAcno & " and " & pTAcno & " and   "
                    strACTypeCondt = " between " & pFAcType & " and " & pTAcType & " "
                End If
                ' Corporation banks sum each limit's drawing power in the Amount column, while
                ' other banks sum the limit amount.
                strDrawingPower = "l.drawingpower"
                mEVBEFEN = 1
            Else
                ' Non-corporation banks always use the range filters, whatever mAcWise holds.
                strAcsql = " and a.acno  between " & pFAcno & " and " & pTAcno & " "
                strLimitCondt = " l.acno between " & pFAcno & " and " & pTAcno & " and   "
                strACTypeCondt = " between " & pFAcType & " and " & pTAcType & " "
                strDrawingPower = "l.Amount"
                mEVBEFEN = 0
            End If

            If pCurr <> "ALL" Then
                ' Single quotes in the code are doubled so the value stays one SQL literal. The
                ' comparison with "ALL" is case-sensitive, and a null pCurr compares as empty,
                ' which filters on CurrencyCode = ''.
                strAcsql = strAcsql & " and a.CurrencyCode = '" & If(pCurr, String.Empty).Replace("'", "''") & "'"
            End If
            ' Same-day requests use report 9193 with current balances from AccountMaster. Any
            ' other pair of dates uses report 10137 with historical balances.
            If mvarStDate = mworkingdate And mvarEnDate = mworkingdate Then
                ' If GetReport returns False, rsEVBEFEN stays an empty table, so the function returns
                ' Nothing with blnData False.
                If mClsReport.GetReport(9193, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        If mBankNature = Enums.EnumClass.BankNatureEnum.Corporation Then
                            ' The limit filters sit in the ON clause, so accounts with no live
                            ' authorised limit still appear, with Amount 0 from nvl. Only negative
                            ' balances are kept. FDOD is the balance divided by 100000, so -250000
                            ' gives -2.5.
                            SqlStr = " select Distinct  " & mEVBEFEN & " as EVBEFEN, a.CurrencyCode,a.actype, a.acno , a.Name,at.Alphacode,at.accountname, nvl(am.ClearBalance,0)  as ClearBalance,(am.ClearBalance/100000) as FDOD," & _
                               " nvl((select sum(" & strDrawingPower & ") from LimitAccount l where " & strLimitCondt & _
                               "   l.acno = d.acno and nvl(l.status,0) <> 9 and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and l.authorised=0),0) Amount " & _
                               " from Accounts  a ,AccountMaster am left outer join LimitAccount D on (am.acno = d.acno) and nvl(d.status,0) <> 9 and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and d.authorised = 0 and nvl(d.TodatInt,0) = 0 " & _
                               " ,AccountType at   where a.acno = am.acno and am.acno = a.acno  and nvl(a.status,0) <> 9   " & strAcsql & "  and at.code = a.actype and a.actype " & strACTypeCondt & "  and nvl(am.ClearBalance,0) < 0  "
                        Else
                            ' Here the conditions on d are in the WHERE clause, so only accounts
                            ' that have a matching unexpired, authorised limit row are returned.
                            SqlStr = " select Distinct  " & mEVBEFEN & " as EVBEFEN, a.CurrencyCode,a.actype, a.acno , a.Name,at.Alphacode,at.accountname, nvl(am.ClearBalance,0)  as ClearBalance,(am.ClearBalance/100000) as FDOD, " & " nvl((select sum(" & strDrawingPower & ") from LimitAccount l where " & strLimitCondt & _
                        "   l.acno = d.acno and nvl(l.status,0) <> 9 and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and l.authorised=0),0) Amount " & _
                        " from Accounts a left outer join LimitAccount D on (a.acno = d.acno),AccountMaster am,AccountType at   where a.acno = am.acno and am.acno = a.acno  and nvl(a.status,0) <> 9 and nvl(d.status,0) <> 9 and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and d.authorised=0  " & _
                        strAcsql & "  and at.code = a.actype and a.actype " & strACTypeCondt & "  and nvl(am.ClearBalance,0) < 0 "
                            ' A pWithTOD of 0 drops limits whose TodatInt is non-zero, and any
                            ' other value keeps them. The corporation query always applies this
                            ' filter in its join.
                            If pWithTOD = 0 Then
                                SqlStr += "  and nvl(d.TodatInt,0) = 0  "
                            End If
                        End If

                        ' Adds one zero-valued row per account type in the type condition, so
                        ' every selected type shows in the report even without overdrawn accounts.
                        ' The ORDER BY applies to the whole union.
                        SqlStr = SqlStr & " union all  Select distinct  " & mEVBEFEN & " as EVBEFEN, 'INR' as CurrencyCode, code as actype, 0 as acno , '' as Name, Alphacode,Accountname,  0  as ClearBalance, 0 as FDOD,0 as Amount  from AccountType  where code   " & strACTypeCondt & "  order by actype"
                    Else
                        If mBankNature = Enums.EnumClass.BankNatureEnum.Corporation Then
                            ' The SQL Server form uses isnull and the "Amount = expression" alias
                            ' syntax in place of nvl and a trailing alias.
                            SqlStr = " select Distinct  " & mEVBEFEN & " as EVBEFEN, a.CurrencyCode,a.actype, a.acno , a.Name,at.Alphacode,at.accountname, isnull(am.ClearBalance,0)  as ClearBalance,(am.ClearBalance/100000) as FDOD, " & _
                           " Amount = isnull((select sum(" & strDrawingPower & ") from LimitAccount l where " & strLimitCondt & _
                           "   l.acno = d.acno and isnull(l.status,0) <> 9 and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and l.authorised=0),0) " & _
                           " from Accounts  a ,AccountMaster am left outer join LimitAccount D on (am.acno = d.acno) and IsNull(d.status,0) <> 9 and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and d.authorised = 0 and Isnull(d.TodatInt,0) = 0 " & _
                           " ,AccountType at   where a.acno = am.acno and am.acno = a.acno  and IsNull(a.status,0) <> 9   " & strAcsql & "  and at.code = a.actype and a.actype " & strACTypeCondt & "  and Isnull(am.ClearBalance,0) < 0  "
                        Else
                            ' Same as the Oracle non-corporation query. Because the d filters are
                            ' in WHERE, an account needs a qualifying limit row to appear.
                            SqlStr = " select Distinct  " & mEVBEFEN & " as EVBEFEN, a.CurrencyCode,a.actype, a.acno , a.Name,at.Alphacode,at.accountname, isnull(am.ClearBalance,0)  as ClearBalance,(am.ClearBalance/100000) as FDOD, " & _
                        " Amount = isnull((select sum(" & strDrawingPower & ") from LimitAccount l where " & strLimitCondt & _
                        "   l.acno = d.acno and isnull(l.status,0) <> 9 and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and l.authorised=0),0) " & _
                        " from Accounts a left outer join LimitAccount D on (a.acno = d.acno),AccountMaster am,AccountType at   where a.acno = am.acno and am.acno = a.acno  and IsNull(a.status,0) <> 9 and IsNull(d.status,0) <> 9 and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mworkingdate, False) & "' and d.authorised=0  " & _
                        strAcsql & "  and at.code = a.actype and a.actype " & strACTypeCondt & "  and Isnull(am.ClearBalance,0) < 0 "
                            If pWithTOD = 0 Then
                                SqlStr += "  and isnull(d.TodatInt,0) = 0  "
                            End If
                        End If

                        ' On SQL Server, acno is cast to money so the type-row column lines up
                        ' with the account rows in the union.
                        SqlStr = SqlStr & " union all  Select distinct  " & mEVBEFEN & " as EVBEFEN, 'INR' as CurrencyCode, code as actype, cast(0 as money) as acno , '' as Name, Alphacode,Accountname,  0  as ClearBalance, 0 as FDOD,0 as Amount  from AccountType  where code   " & strACTypeCondt & "  order by actype"
                    End If
                    rsEVBEFEN = OpenDataTable(SqlStr, "", True)
                    ' The header shows only the working date, formatted dd/MM/yyyy.
                    pReportHead = "TOD Register Report As On Date  : " & mworkingdate.ToString("dd/MM/yyyy")
                End If
            Else
                '-----------------------------------------------------------'
                If mClsReport.GetReport(10137, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                    If mBankNature = Enums.EnumClass.BankNatureEnum.Corporation Then
                        If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                            ' For corporation ranges, the balance is the opening balance of a
                            ' balances row dated after mvarStDate, or a.openingbalance when no
                            ' such row exists, and mvarEnDate is not used. TOverD is the absolute
                            ' balance minus the summed drawing power, so a balance of -500000 with
                            ' 300000 drawing power gives 200000.
                            SqlStr = " select Distinct  1 as EVBEFEN,'" & GetDateStringForSQL(mvarStDate, False) & "' as Trndate, a.CurrencyCode,a.actype, a.acno , " & _
                                    " a.Name,at.Alphacode,at.accountname, " & _
                                    "  nvl((Select * From (select openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "') where Rownum <2),a.openingbalance) as clearbalance, " & _
                                    " nvl((Select * from (select openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "') where Rownum < 2 ),a.openingbalance)/100000 as FDOD,  " & _
                                    " nvl((select sum(" & strDrawingPower & ") from LimitAccount l where  " & strLimitCondt & " l.acno = d.acno and nvl(l.status,0) <> 9   and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mvarStDate, False) & "' and l.authorised=0),0) Amount ," & _
                                    "  abs(nvl(nvl((select openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and rownum < 2 and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "'),a.openingbalance),0)) - nvl((select sum(l.drawingpower) from LimitAccount l where    l.acno = d.acno and nvl(l.status,0) <> 9   and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mvarStDate, False) & "' and l.authorised=0),0) as TOverD  " & _
                                    " from Accounts  a ,AccountMaster am  left outer join LimitAccount D on am.acno = d.acno and nvl(d.status,0) <> 9  and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mvarStDate, False) & "'   and d.authorised = 0 and nvl(d.TodatInt,0) = 0 , " & _
                                    "AccountType at    where a.acno = am.acno And am.acno = a.acno And nvl(a.status, 0) <> 9  " & _
                                    strAcsql & "  and at.code = a.actype and a.actype  " & strACTypeCondt & " and nvl((select openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "' and rownum <2 ),a.openingbalance)  < 0 "
                        Else
                            ' SQL Server equivalent of the corporation range query, with top 1
                            ' where Oracle nests a rownum filter.
                            SqlStr = " select Distinct  1 as EVBEFEN,'" & GetDateStringForSQL(mvarStDate, False) & "' as Trndate, a.CurrencyCode,a.actype, a.acno , " & _
                                      " a.Name,at.Alphacode,at.accountname, " & _
                                      "  isnull((select top 1 openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "'),a.openingbalance) as clearbalance, " & _
                                      " isnull((select top 1 openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "'),a.openingbalance)/100000 as FDOD,  " & _
                                      " Amount = isnull((select sum(" & strDrawingPower & ") from LimitAccount l where  " & strLimitCondt & " l.acno = d.acno and isnull(l.status,0) <> 9   and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mvarStDate, False) & "' and l.authorised=0),0), " & _
                                      "  abs(isnull(isnull((select top 1 openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "'),a.openingbalance),0)) - isnull((select sum(l.drawingpower) from LimitAccount l where    l.acno = d.acno and isnull(l.status,0) <> 9   and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mvarStDate, False) & "' and l.authorised=0),0) as TOverD  " & _
                                      " from Accounts  a ,AccountMaster am  left outer join LimitAccount D on am.acno = d.acno and IsNull(d.status,0) <> 9  and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mvarStDate, False) & "'   and d.authorised = 0 and Isnull(d.TodatInt,0) = 0 , " & _
                                      "AccountType at    where a.acno = am.acno And am.acno = a.acno And IsNull(a.status, 0) <> 9  " & _
                                      strAcsql & "  and at.code = a.actype and a.actype  " & strACTypeCondt & " and isnull((select top 1 openingbalance from balances where acno = a.Acno and a.branchcode = branchcode and trndate >'" & GetDateStringForSQL(mvarStDate, False) & "'),a.openingbalance)  < 0 "
                        End If
                    Else
                        If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                            ' For other banks, each balances row between the two dates with a
                            ' negative closing balance becomes one row, so an account can appear
                            ' once per day. Limits must take effect within the range and must not
                            ' be renewed before the end date. TOverD is fixed at 0 to match the
                            ' union's columns.
                            SqlStr = "select Distinct  " & mEVBEFEN & " as EVBEFEN, b.trndate,a.CurrencyCode,a.actype, a.acno , a.Name,at.Alphacode,at.accountname,nvl(b.Closingbalance,0) as ClearBalance,(b.Closingbalance/100000) as FDOD, " &
                                     "nvl((select sum(" & strDrawingPower & ") from LimitAccount l  where " & strLimitCondt & "  l.acno = d.acno and nvl(l.status,0) <> 9  and effectivedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mvarEnDate, False) &
                                     "' and l.authorised=0 ),0) Amount,0 as TOverD " &
                                     " from Accounts a left outer join LimitAccount D on (a.acno = d.acno and d.effectivedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) &
                                     "'),AccountMaster am,AccountType at  ,balances b where a.acno = am.acno and am.acno = a.acno   and a.acno=b.acno and b.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' and nvl(a.status,0) <> 9 and nvl(d.status,0) <> 9  and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mvarEnDate, False) &
                                     "' and d.authorised=0  " &
                                     strAcsql & "  and at.code = a.actype and a.actype " & strACTypeCondt & "  and nvl(b.Closingbalance,0) < 0 "
                            If pWithTOD = 0 Then
                                SqlStr += "  and nvl(d.TodatInt,0) = 0  "
                            End If
                        Else
                            ' SQL Server equivalent of the non-corporation range query, with the
                            ' same per-day rows and the same pWithTOD filter below.
                            SqlStr = "select Distinct  " & mEVBEFEN & " as EVBEFEN, b.trndate,a.CurrencyCode,a.actype, a.acno , a.Name,at.Alphacode,at.accountname,Isnull(b.Closingbalance,0) as ClearBalance,(b.Closingbalance/100000) as FDOD, " &
                                     "Amount = isnull((select sum(" & strDrawingPower & ") from LimitAccount l  where " & strLimitCondt & "  l.acno = d.acno and isnull(l.status,0) <> 9  and effectivedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and l.renewaldate is not null and l.renewaldate>='" & GetDateStringForSQL(mvarEnDate, False) &
                                     "' and l.authorised=0 ),0),0 as TOverD " &
                                     " from Accounts a left outer join LimitAccount D on (a.acno = d.acno and d.effectivedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) &
                                     "'),AccountMaster am,AccountType at  ,balances b where a.acno = am.acno and am.acno = a.acno   and a.acno=b.acno and b.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' and IsNull(a.status,0) <> 9 and IsNull(d.status,0) <> 9  and d.renewaldate is not null and d.renewaldate>='" & GetDateStringForSQL(mvarEnDate, False) &
                                     "' and d.authorised=0  " &
                                     strAcsql & "  and at.code = a.actype and a.actype " & strACTypeCondt & "  and Isnull(b.Closingbalance,0) < 0 "
                            If pWithTOD = 0 Then
                                SqlStr += "  and isnull(d.TodatInt,0) = 0  "
                            End If
                        End If
                    End If
                    ' The range type rows carry a trndate column to match the range queries.
                    ' Oracle uses Null here, and SQL Server uses an empty string.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        SqlStr = SqlStr & " union all  Select distinct " & mEVBEFEN & " as EVBEFEN, Null as trndate, 'INR' as CurrencyCode, code as actype, 0 as acno , '' as Name, Alphacode,Accountname,  0  as ClearBalance, 0 as FDOD,0 as Amount ,0 as TOverD from AccountType  where code " & strACTypeCondt & " order by actype"
                    Else
                        SqlStr = SqlStr & " union all  Select distinct " & mEVBEFEN & " as EVBEFEN, '' as trndate, 'INR' as CurrencyCode, code as actype, cast(0 as money) as acno , '' as Name, Alphacode,Accountname,  0  as ClearBalance, 0 as FDOD,0 as Amount ,0 as TOverD from AccountType  where code " & strACTypeCondt & " order by actype"
                    End If

                    rsEVBEFEN = OpenDataTable(SqlStr, "", True)
                    pReportHead = "TOD Register Report From Date  : " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")
                End If
            End If
            ' Logs the SQL text. When GetReport returned False, SqlStr was never assigned.
            AddToLog("GetTODRegister", SqlStr)
            ' Since the type rows are unioned in, an empty table arises, for example, when
            ' GetReport returned False or no account type matched the type condition.
            If rsEVBEFEN.Rows.Count = 0 Then
                blnData = False
                GetTODRegister = Nothing
                Exit Function
            End If

            ' Both layouts must hold objects with these names in the first section of
            ' PageHeaderArea1. Any lookup that fails throws, and the outer handler catches it.
            CType(mClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), TextObject).Text = pReportHead
            CType(mClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
            CType(mClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), TextObject).Text = userid & " / " & terminalid
            ' The formula field receives pWithTOD as text, so the layout can react to whether
            ' limits with a non-zero TodatInt were included.
            mClsReport.m_Report.DataDefinition.FormulaFields("WithTOD").Text = pWithTOD
            Try
                ' Any exception while setting the subtitle is ignored, so the report is still
                ' returned when this object can't be set.
                CType(mClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("RepSubTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try
            ' The table is bound to the report's first table, so its column names must match the
            ' fields the chosen layout expects.
            mClsReport.m_Report.Database.Tables(0).SetDataSource(rsEVBEFEN)
            blnData = True
            GetTODRegister = mClsReport.m_Report
        Catch ex As Exception
            ' Every failure, including an invalid account type list, leaves through LANVOVEXError.
            Throw LANVOVEXError(ex, "GetTODRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Turns a comma-separated list of account type codes into a list of plain integers for the SQL
    ''' IN clause. Each item may carry spaces or single quotes around it, so " '12', 15" gives
    ''' "12,15". Any item that isn't a whole number throws an ArgumentException naming StrAcType.
    ''' </summary>
    Private Function BuildAcTypeList(ByVal pList As String) As String
        Dim mParts As New System.Collections.Generic.List(Of String)
        ' A null list becomes empty. Splitting an empty string yields one empty item, which fails
        ' to parse, so an empty or null StrAcType always throws.
        For Each mItem As String In If(pList, String.Empty).Split(","c)
            Dim mCode As Long
            ' Trimming runs as whitespace, then quotes, then whitespace again, so " ' 7 ' " parses
            ' as 7. Only a leading sign is allowed, so "1 2", "12.0" and "1,000"-style grouping
            ' are rejected.
            If Not Long.TryParse(mItem.Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, mCode) Then
                Throw New ArgumentException("Invalid account type list.", "StrAcType")
            End If
            ' Each code is rewritten from the parsed number in invariant culture, so "+07" becomes
            ' "7" and only digits and an optional minus sign reach the SQL.
            mParts.Add(mCode.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", mParts.ToArray())
    End Function
#End Region

End Class
