' Builds Crystal Reports documents for three reports and returns one lookup table. Each report
' function loads a numbered template through clsCallReport.GetReport, then builds a SQL string
' whose syntax depends on DBType (Oracle or not). It logs the SQL with AddToLog, fills a DataTable
' with OpenDataTable, binds the table to the template's first table and writes the page-header
' text objects. The ByRef blnData flag tells the caller whether rows were found. When there are no
' rows, or the template does not load, the function returns Nothing. Any exception is wrapped by
' LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CRAI = CrystalDecisions.Shared
Imports CRApp = CrystalDecisions.CrystalReports
Imports CRAEngine = CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class clsReport4
	Inherits CBSData.clsCommon

    ''' <summary>
    ''' Builds a three-part UNION ALL over one day's authorised transactions (status 0 or null, Type
    ''' below 26). Part one holds transactions of the branch that are not booked on a clearing slip.
    ''' Part two holds slip-booked transactions as one row per slip, joined to lAmTable. Part three
    ''' does the same against GLPL for accounts whose BranchCode is 9999. Every part selects the
    ''' same column list, including the optional aCreditInt columns, because UNION ALL needs
    ''' matching columns.
    ''' </summary>
    Public Function GetSupplementryAcVsClosingBal(ByRef blnData As Boolean, ByVal pstAcno As Double, ByVal pEnAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mGLPL As Short = 0, Optional ByVal mAcNature As Short = 0, Optional ByVal mAcWiseSumm As Short = 0, Optional ByVal mPageBreak As Short = 0, Optional ByVal mForDate As Date = #12:00:00 AM#) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dsCal As New DataTable
        Dim SQLStr As String
        Dim lastClause As String
        Dim wAcType As String
        Dim DTable As String
        Dim lAmTable As String
        Dim aCreditInt As String
        Dim lTrnMonthTableName As String
        Dim lJoinClause As String
        Dim aReport1 As clsCallReport = New clsCallReport

        Try
            wAcType = String.Empty
            DTable = String.Empty
            aCreditInt = String.Empty
            lJoinClause = ""
            lTrnMonthTableName = String.Empty
            ' The optional mForDate defaults to the minimum Date. A supplied date reads the
            ' monthly table named by GetTrnMonthTableName. Otherwise the query reads
            ' DailyTransactions and mForDate takes the working date, so every later date filter
            ' and the header use one value.
            If mForDate <> #12:00:00 AM# Then
                lTrnMonthTableName = GetTrnMonthTableName(mForDate, True)
            Else
                lTrnMonthTableName = "DailyTransactions"
                mForDate = mworkingdate

            End If

            ' With mGLPL 0 the account master is AccountMaster and rows are limited to the
            ' pstAcno..pEnAcno range. Any other mGLPL switches to GLPL, unless mAcNature is 3.
            ' Only mGLPL 2 replaces the range filter with a supplementryacmapping match on
            ' mAcNature; other nonzero values keep the range.
            If mGLPL = 0 Then
                lAmTable = "AccountMaster"
                wAcType = " and d.acno Between " & pstAcno & " and " & pEnAcno & " "
            Else
                If mAcNature = 3 Then
                    lAmTable = "accountmaster"
                Else
                    lAmTable = "GLPL"
                End If
                If mGLPL = 2 Then
                    If mAcNature = 2 Then
                        ' For nature 2, remittance details with SubTrCode 'DD' are left joined on
                        ' date, auto and branch, so transactions without a remittance row still
                        ' appear with null Favouring and InstrumentNumber. aCreditInt starts with
                        ' a comma so it can follow the last fixed column in each select.
                        lJoinClause = " LEFT OUTER JOIN Trnremitdetails Tr  on Tr.trndate=d.TrnDate and Tr.auto=d.auto and tr.branchcode=d.branchcode and Tr.SubTrCode = 'DD' "
                        aCreditInt = ",Tr.Favouring,Tr.InstrumentNumber "
                        ' DTable starts with a comma and is appended to each FROM list as an
                        ' old-style join. wAcType starts with " and " so it can follow the other
                        ' WHERE conditions, and it ties d.acno to the mapping rows.
                        DTable = " ,supplementryacmapping Sm "

                        wAcType = " and d.acno = Sm.acno and Sm.acnature = " & mAcNature & " "
                    Else
                        DTable = " ,supplementryacmapping Sm "
                        wAcType = " and  d.acno = Sm.acno and Sm.acnature = " & mAcNature & " "
                    End If
                Else
                    wAcType = " and d.acno Between " & pstAcno & " and " & pEnAcno & " "

                End If
            End If

            ' GetReport must load template 9126 before any query is run. When it fails, the Else
            ' branch returns Nothing with blnData False.
            If aReport1.GetReport(9126, RptFileTypeEnum.CrystalReport, True) Then
                If DBType = DataBaseTypeEnum.Oracle Then

                    ' In the Oracle form, Particulars is NULL when 'Drawee:' starts the text.
                    ' Otherwise it keeps characters up to the position of 'Drawee:'. For "Cash
                    ' Drawee:X", instr gives 6 and the result is "Cash D". Credit takes the amount
                    ' when crdr is below 4 and Debit when it is above 4, so crdr 4 gives zero in
                    ' both.
                    SQLStr = " select d.depositnumber, " & mAcWiseSumm & " as AcSummary , " & mPageBreak & " as PageBreak , " & mAcNature & " as SelType, d.acno ,a.Name ,d.Particulars as DParticulars ,a.CurrencyCode,at.alphacode as AcType ,at.code,a.OpeningBalance,am.ClearBalance,  d.auto,d.crdr,case when instr(d.Particulars,'Drawee:',1) = 1 then NULL else substr(d.Particulars,1,instr(d.Particulars,'Drawee:',1))  end as Particulars,d.Amount,  " & GetIsNullForSQL() & "(case When d.crdr < 4 then " & GetIsNullForSQL() & "(d.Amount,0) end,0) Credit,  " & GetIsNullForSQL() & "(case When d.crdr > 4 then " & GetIsNullForSQL() & "(d.Amount,0) end,0) Debit,d.ChequeNumber,at.GLAccountNumber AS AcTypeGLAcNo,agl.Name AS AcTypeGLAcName " & aCreditInt & "   from " & lTrnMonthTableName & "  d " & lJoinClause & " left outer join " & lAmTable & " am on d.acno = am.acno ,Accounts a ,AccountType at INNER JOIN Accounts agl ON at.GLAccountNumber=agl.AcNo " & DTable & "   where d.acno = a.acno and a.actype = at.code   and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.Authorised = 1 and d.Type < 26   and d.BranchCode = " & mbranchcode & " " & wAcType & "  "
                    ' Part one excludes transactions whose auto appears as a dailyauto on a
                    ' clearing slip of the same date. Those transactions come back in parts two
                    ' and three with slip details, so no transaction is counted twice.
                    lastClause = SQLStr & " and  d.auto not in(select dailyauto from clearingslipbooking where dailyauto is not null and dailytrndate = '" & GetDateStringForSQL(mForDate, False) & "') and d.trndate = '" & GetDateStringForSQL(mForDate, False) & "' "
                    SQLStr = lastClause & " Union All "
                    ' Part two reports each clearing slip, with batchauto as Auto, SlipAmount as
                    ' Amount and TotalCheques as ChequeNumber. DParticulars is NULL. Here the
                    ' account master is an inner join, so accounts without a row in lAmTable drop
                    ' out. The branch filter is on a.BranchCode rather than d.BranchCode.
                    SQLStr = SQLStr & " select  distinct d.depositnumber, " & mAcWiseSumm & " as AcSummary , " & mPageBreak & " as PageBreak, " & mAcNature & " as SelType , d.acno ,a.Name , NULL as DParticulars ,a.CurrencyCode,at.alphacode as AcType ,at.code,a.OpeningBalance,am.ClearBalance,  c.batchauto as Auto,d.crdr,case when instr(d.Particulars,'Drawee:',1) = 1 then NULL else Substr(d.Particulars,1,instr(d.Particulars,'Drawee:',1))  end as Particulars,  c.SlipAmount as Amount,  " & GetIsNullForSQL() & "(case When d.crdr < 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Credit,  " & GetIsNullForSQL() & "(case When d.crdr > 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Debit, c.TotalCheques  as ChequeNumber,at.GLAccountNumber AS AcTypeGLAcNo,agl.Name AS AcTypeGLAcName " & aCreditInt & "   from Accounts a ," & lAmTable & " am, " & lTrnMonthTableName & " d  " & lJoinClause & " ,AccountType at INNER JOIN Accounts agl ON at.GLAccountNumber=agl.AcNo ,clearingslipbooking c  " & DTable & "   where(a.acno = am.acno And a.acno = d.acno And am.acno = d.acno And a.actype = at.code)  and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.Authorised = 1 and d.Type < 26   and a.BranchCode =  " & mbranchcode & " " & wAcType & "   and c.dailyauto = d.auto and c.dailytrndate = d.trndate and d.trndate = '" & GetDateStringForSQL(mForDate, False) & "' "
                    SQLStr = SQLStr & " Union All "
                    ' Part three repeats part two with GLPL fixed as the master table and
                    ' a.BranchCode 9999 in place of the caller's branch.
                    SQLStr = SQLStr & " select  distinct d.depositnumber, " & mAcWiseSumm & " as AcSummary , " & mPageBreak & " as PageBreak , " & mAcNature & " as SelType , d.acno ,a.Name ,NULL as DParticulars ,a.CurrencyCode,at.alphacode as AcType ,at.code,a.OpeningBalance,am.ClearBalance,  c.batchauto as Auto,d.crdr,case when instr(d.Particulars,'Drawee:',1) = 1 then NULL else SUBSTR(d.Particulars,1,instr(d.Particulars,'Drawee:',1))  end as Particulars,  c.SlipAmount as Amount,  " & GetIsNullForSQL() & "(case When d.crdr < 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Credit,  " & GetIsNullForSQL() & "(case When d.crdr > 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Debit, c.TotalCheques  as ChequeNumber,at.GLAccountNumber AS AcTypeGLAcNo,agl.Name AS AcTypeGLAcName " & aCreditInt & "   from Accounts a ,GLPL am," & lTrnMonthTableName & " d  " & lJoinClause & " ,AccountType at INNER JOIN Accounts agl ON at.GLAccountNumber=agl.AcNo ,clearingslipbooking c " & DTable & "   where(a.acno = am.acno And a.acno = d.acno And am.acno = d.acno And a.actype = at.code)  and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.Authorised = 1 and d.Type < 26   and a.BranchCode =  9999  " & wAcType & "   and c.dailyauto = d.auto and c.dailytrndate = d.trndate  and d.trndate = '" & GetDateStringForSQL(mForDate, False) & "' "
                Else
                    ' The non-Oracle form uses charindex and substring, and gives '' where the
                    ' Oracle form gives NULL. If 'Drawee:' is absent, charindex returns 0 and
                    ' substring of length 0 yields ''. Dates here are formatted with
                    ' SQLDATEFORMAT(False) instead of GetDateStringForSQL.
                    SQLStr = " select d.depositnumber, " & mAcWiseSumm & " as AcSummary , " & mPageBreak & " as PageBreak , " & mAcNature & " as SelType, d.acno ,a.Name ,d.Particulars as DParticulars ,a.CurrencyCode,at.alphacode as AcType ,at.code,a.OpeningBalance,am.ClearBalance,  d.auto,d.crdr,case when charindex('Drawee:',d.Particulars) = 1 then '' else substring(d.Particulars,1,charindex('Drawee:',d.Particulars))  end as Particulars,d.Amount,  " & GetIsNullForSQL() & "(case When d.crdr < 4 then " & GetIsNullForSQL() & "(d.Amount,0) end,0) Credit,  " & GetIsNullForSQL() & "(case When d.crdr > 4 then " & GetIsNullForSQL() & "(d.Amount,0) end,0) Debit,d.ChequeNumber,at.GLAccountNumber AS AcTypeGLAcNo,agl.Name AS AcTypeGLAcName " & aCreditInt & "   from " & lTrnMonthTableName & "  d " & lJoinClause & " left outer join " & lAmTable & " am on d.acno = am.acno ,Accounts a ,AccountType at INNER JOIN Accounts agl ON at.GLAccountNumber=agl.AcNo " & DTable & "   where d.acno = a.acno and a.actype = at.code   and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.Authorised = 1 and d.Type < 26   and d.BranchCode = " & mbranchcode & " " & wAcType & "  "
                    lastClause = SQLStr & " and  d.auto not in(select dailyauto from clearingslipbooking where dailyauto is not null and dailytrndate = '" & mForDate.ToString(SQLDATEFORMAT(False)) & "') and d.trndate = '" & mForDate.ToString(SQLDATEFORMAT(False)) & "'  "
                    SQLStr = lastClause & " Union All "
                    SQLStr = SQLStr & " select  distinct d.depositnumber, " & mAcWiseSumm & " as AcSummary , " & mPageBreak & " as PageBreak, " & mAcNature & " as SelType , d.acno ,a.Name , '' as DParticulars ,a.CurrencyCode,at.alphacode as AcType ,at.code,a.OpeningBalance,am.ClearBalance,  c.batchauto as Auto,d.crdr,case when charindex('Drawee:',d.Particulars) = 1 then '' else substring(d.Particulars,1,charindex('Drawee:',d.Particulars))  end as Particulars,  c.SlipAmount as Amount,  " & GetIsNullForSQL() & "(case When d.crdr < 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Credit,  " & GetIsNullForSQL() & "(case When d.crdr > 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Debit, c.TotalCheques  as ChequeNumber,at.GLAccountNumber AS AcTypeGLAcNo,agl.Name AS AcTypeGLAcName " & aCreditInt & "   from Accounts a ," & lAmTable & " am," & lTrnMonthTableName & " d  " & lJoinClause & " ,AccountType at INNER JOIN Accounts agl ON at.GLAccountNumber=agl.AcNo ,clearingslipbooking c  " & DTable & "   where(a.acno = am.acno And a.acno = d.acno And am.acno = d.acno And a.actype = at.code)  and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.Authorised = 1 and d.Type < 26   and a.BranchCode =  " & mbranchcode & " " & wAcType & "   and c.dailyauto = d.auto and c.dailytrndate = d.trndate and d.trndate = '" & mForDate.ToString(SQLDATEFORMAT(False)) & "' "
                    SQLStr = SQLStr & " Union All "
                    SQLStr = SQLStr & " select  distinct d.depositnumber, " & mAcWiseSumm & " as AcSummary , " & mPageBreak & " as PageBreak , " & mAcNature & " as SelType , d.acno ,a.Name ,'' as DParticulars ,a.CurrencyCode,at.alphacode as AcType ,at.code,a.OpeningBalance,am.ClearBalance,  c.batchauto as Auto,d.crdr,case when charindex('Drawee:',d.Particulars) = 1 then '' else substring(d.Particulars,1,charindex('Drawee:',d.Particulars))  end as Particulars,  c.SlipAmount as Amount,  " & GetIsNullForSQL() & "(case When d.crdr < 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Credit,  " & GetIsNullForSQL() & "(case When d.crdr > 4 then " & GetIsNullForSQL() & "(c.SlipAmount,0) end,0) Debit, c.TotalCheques  as ChequeNumber,at.GLAccountNumber AS AcTypeGLAcNo,agl.Name AS AcTypeGLAcName " & aCreditInt & "   from Accounts a ,GLPL am," & lTrnMonthTableName & " d  " & lJoinClause & " ,AccountType at INNER JOIN Accounts agl ON at.GLAccountNumber=agl.AcNo ,clearingslipbooking c " & DTable & "   where(a.acno = am.acno And a.acno = d.acno And am.acno = d.acno And a.actype = at.code)  and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.Authorised = 1 and d.Type < 26   and a.BranchCode =  9999  " & wAcType & "   and c.dailyauto = d.auto and c.dailytrndate = d.trndate  and d.trndate = '" & mForDate.ToString(SQLDATEFORMAT(False)) & "' "
                End If

                ' The log entry is labelled GetYearWiseOutStanding, so search the log under that
                ' name for this query.
                AddToLog("GetYearWiseOutStanding", SQLStr)
                dsCal = OpenDataTable(SQLStr, "", True)

                ' An empty result returns before any report object is touched, so the caller must
                ' check blnData before using the return value.
                If dsCal.Rows.Count = 0 Then
                    blnData = False
                    GetSupplementryAcVsClosingBal = Nothing
                    Exit Function
                End If
                ' The whole union is bound to table index 0 of the template, so the report's field
                ' definitions must match the selected column names.
                aReport1.m_Report.Database.Tables(0).SetDataSource(dsCal)

                ' Text14, text13 and text16 are looked up by name in the first section of
                ' PageHeaderArea1; renaming them in the template breaks these casts. The date uses
                ' en-US culture, giving a two-digit day, English month abbreviation and four-digit
                ' year whatever the machine locale.
                DirectCast(aReport1.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CRAEngine.TextObject).Text = " Supplementry For Date " & mForDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                DirectCast(aReport1.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CRAEngine.TextObject).Text = gStrRepHeader
                ' Shows the user id and terminal id joined as "user / terminal".
                DirectCast(aReport1.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CRAEngine.TextObject).Text = userid & " / " & terminalid

                blnData = True
                GetSupplementryAcVsClosingBal = aReport1.m_Report
            Else
                blnData = False
                GetSupplementryAcVsClosingBal = Nothing
            End If
        Catch ex As Exception
            ' The original exception is passed to LANVOVEXError with the method name, and the
            ' error it returns is what propagates to the caller.
            Throw LANVOVEXError(ex, "GetSupplementryAcVsClosingBal", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns every account type with basetype 5 as code plus a display text "[code] alphacode",
    ''' for example "[12] LN", ordered by code. The result table is named AccountType.
    ''' </summary>
    Public Function GetACLoanType() As DataTable
        Try
            Dim SQLstr As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle concatenates with ||, which converts the numeric code implicitly before
                ' trimming.
                SQLstr = "select code,'[' || rtrim(ltrim(code)) || ']' || ' ' || alphacode as Descr from AccountType where basetype=5 order by code"
            Else
                ' SQL Server needs str() to turn the numeric code into text. str pads it with
                ' leading spaces, which the ltrim/rtrim pair removes.
                SQLstr = "select code,'['+rtrim(ltrim(str(code)))+']'+ ' '+ alphacode as Descr from AccountType where basetype=5 order by code"
            End If
            GetACLoanType = OpenDataTable(SQLstr, "AccountType", True)
        Catch ex As Exception
            ' Errors from this lookup are tagged "GetOrg" rather than with this function's name.
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists LoanRebate rows joined to LoanDetails by branch and account. The rows are filtered by
    ''' account-type range, account-number range and calcDate between FromDate and ToDate inclusive.
    ''' Account status and type come through a nested left outer join, but the WHERE test on
    ''' AC.actype drops any rebate row that has no matching account. FAcTypeNM and TAcTypeNM only
    ''' label the header.
    ''' </summary>
    Public Function GetLoanRebateAppReport(ByRef blnData As Boolean, ByVal FAcType As Integer, ByVal TAcType As Integer, ByVal FAcTypeNM As String, ByVal TAcTypeNM As String, ByVal FAcNo As Double, ByVal TAcNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dsCal As New DataTable
        Dim SQLStr As String = Nothing
        Dim rptHead As String
        Dim aReport As clsCallReport = New clsCallReport

        Try
            ' The query text and the Text14 header are built only when template 9133 loads.
            If aReport.GetReport(9133, RptFileTypeEnum.CrystalReport, True) Then
                SQLStr = "SELECT     LR.AcNo, LR.AcName, LR.CalcDate, LR.InterestAmount, LR.RebatePer, LR.RebateAmount, LR.RebateForInst, LR.ODueInst, LR.PeriodFrom, " & _
            " LR.PeriodTo, LR.Opr, ACS.descr AS ACStatus, ACT.AlphaCode AS ACTYpe, LD.Principle " & _
            " FROM         LoanDetails LD INNER JOIN " & _
            " LoanRebate LR ON LD.BranchCode = LR.BranchCode AND LD.Acno = LR.AcNo LEFT OUTER JOIN " & _
            " AccountStatus ACS INNER JOIN " & _
            " Accounts AC ON ACS.code = AC.Status INNER JOIN " & _
            " AccountType ACT ON AC.Actype = ACT.Code AND AC.BaseType = ACT.BaseType ON LR.AcNo = AC.Acno AND LR.BranchCode = AC.BranchCode " & _
 " where AC.actype between " & FAcType & " and " & TAcType & " and LR.Acno between " & FAcNo & " and " & TAcNo & _
            "   and calcDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"

                ' The header names the branch code with gblBranchName, the period in en-US
                ' dd-MMM-yyyy form, the account-type names and the account-number range.
                rptHead = "Loan Rebate Application Report For Branch " & mbranchcode & "  " & gblBranchName & " From Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " From Actype " & FAcTypeNM & " To " & TAcTypeNM & " From A/C No " & FAcNo & " To " & TAcNo
                ' mworkingdate is joined with VB's default Date-to-string conversion, so its
                ' format follows the current culture, unlike the period dates.
                DirectCast(aReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CRAEngine.TextObject).Text = rptHead & " As on " & mworkingdate
            End If
            AddToLog("GetLoanRebateAppReport", SQLStr)
            dsCal = OpenDataTable(SQLStr, "", True)

            ' No rows clears blnData and returns Nothing before the data source and the remaining
            ' header objects are set.
            If dsCal.Rows.Count = 0 Then
                blnData = False
                GetLoanRebateAppReport = Nothing
                Exit Function
            End If
            aReport.m_Report.Database.Tables(0).SetDataSource(dsCal)
            ' gStrRepHeader and the user/terminal text go into the same named header objects used
            ' by the other reports.
            DirectCast(aReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CRAEngine.TextObject).Text = gStrRepHeader
            DirectCast(aReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CRAEngine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            GetLoanRebateAppReport = aReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRebateAppReport", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Reads BullionStocks rows whose ValueDate falls in the inclusive period. This report
    ''' returns Nothing with blnData False when the report file cannot be loaded.
    ''' </summary>
    Public Function GetGoldStockGainLoss(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dsCal As New DataTable
        Dim SQLStr As String
        Dim aReport As clsCallReport = New clsCallReport

        Try
            If aReport.GetReport(9134, RptFileTypeEnum.CrystalReport, True) Then
                ' There is no branch filter, so rows from all branches in the period are returned.
                ' mbranchcode is not used anywhere in this function.
                SQLStr = "SELECT BullionType, ValueDate, PWeight, PRate, PCuRate, PAmount, CWeight, CRate, CCuRate, CAmount " & _
                " FROM BullionStocks where ValueDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "

                AddToLog("GetGoldStockGainLoss", SQLStr)
                dsCal = OpenDataTable(SQLStr, "", True)

                ' An empty period returns Nothing with blnData False before the template is bound.
                If dsCal.Rows.Count = 0 Then
                    blnData = False
                    GetGoldStockGainLoss = Nothing
                    Exit Function
                End If
                aReport.m_Report.Database.Tables(0).SetDataSource(dsCal)
                ' The title gives both period bounds and the working date in en-US dd-MMM-yyyy
                ' form.
                DirectCast(aReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CRAEngine.TextObject).Text = "Gold Re-Valuation Gain/Loss  For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                DirectCast(aReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CRAEngine.TextObject).Text = gStrRepHeader
                DirectCast(aReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CRAEngine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                GetGoldStockGainLoss = aReport.m_Report
                Exit Function
            Else
                blnData = False
                GetGoldStockGainLoss = Nothing
                Exit Function
            End If
        Catch ex As Exception
            ' Failures from loading, querying or setting header objects are all wrapped and
            ' rethrown with this function's name.
            Throw LANVOVEXError(ex, "GetGoldStockGainLoss", g_modName, True)
        End Try
    End Function


End Class
