' Builds several banking reports from SQL queries: account card print register, branch deposit
' position, RTGS register and RTGS summary, plus KYC, and two queries that return raw overdue
' history tables. Each report method follows the same order. It validates any comma list that will
' be spliced into SQL, builds the SQL text, opens a DataTable, and returns Nothing with blnData
' False when no rows come back. Otherwise it loads a numbered report template through
' clsCallReport and binds the table to its first database table. It then fills header text objects
' and returns the ReportDocument. Failures are rethrown through LANVOVEXError with the method name
' and g_modName.
Imports System.Data.OracleClient
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Accepts a string only if every character is a digit, a comma or a space, so "101, 205"
    ''' passes and "101;x" fails. Nothing passes, and so does an empty string because the loop never
    ''' runs. Callers use it before placing account numbers or message types inside an SQL IN list.
    ''' </summary>
    Private Function IsSafeNumericList(ByVal pValue As String) As Boolean
        If pValue Is Nothing Then Return True
        For Each ch As Char In pValue
            If Not ((ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c OrElse ch = " "c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the account card print register for an inclusive account number range and print date
    ''' range. blnData is set to False with a Nothing result when no rows match, and to True when a
    ''' report is returned.
    ''' </summary>
    Public Function GetAcCardPrintReport(ByRef blnData As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal groupBy As Short, mWorkingDate As Date, ByVal userId As String, ByVal terminalId As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim mDT As New DataTable
            Dim mSQLStr As String

            ' Uses a left outer join on users, so print rows whose operator has no user record
            ' still appear, with a null PrintOprName. Accounts and AccountType are inner joins, so
            ' a row is dropped if its account or account type is missing.
            mSQLStr = "select A.*,U.AlphaCode PrintOprName,AC.Basetype,AC.Name,AC.ACtype,ACT.AccountName AcTypeName  " & _
            " from AccountCardPrintDtl A left outer join users U on A.Operator = U.Code,Accounts AC,AccountType ACT " & _
            " where A.Acno= AC.Acno and AC.AcType = ACT.Code and" & _
            " A.AcNo between " & mStartAcNo & "  and " & mEndAcNo
            ' The date filter depends on the database type. If DBType is neither Oracle nor
            ' SQLSERVER, no date condition is added and every print date in the account range is
            ' returned.
            Select Case DBType
                Case DataBaseTypeEnum.Oracle
                    mSQLStr = mSQLStr & " and to_date(A.PrintDateTime) Between to_date('" & GetDateStringForSQL(mFromDate, False) & "') and to_date('" & GetDateStringForSQL(mToDate, False) & "')"
                Case DataBaseTypeEnum.SQLSERVER
                    ' Style 101 turns PrintDateTime into mm/dd/yyyy text without the time part, so
                    ' prints at any hour of a day fall on that day.
                    mSQLStr = mSQLStr & " and convert(varchar(10),A.PrintDateTime,101) Between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'"
            End Select
            mDT = OpenDataTable(mSQLStr, "", True)
            If mDT.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            Dim mReport As New clsCallReport
            ' If template 13342 cannot be loaded, the method returns Nothing without setting
            ' blnData, so the caller's prior value remains.
            If Not mReport.GetReport(13342, RptFileTypeEnum.Standard, True) Then Return Nothing
            mReport.m_Report.Database.Tables(0).SetDataSource(mDT)

            With mReport.m_Report.ReportDefinition
                ' The inner Try discards any failure while setting text objects or formulas. A
                ' template missing one of these named objects still yields a bound report with
                ' default header text.
                Try
                    CType(.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Account Card Print Register For AcNo between " & mStartAcNo & " and " & mEndAcNo & " and Print Date between " & mFromDate.ToString("dd-MMM-yyyy") & " and " & mToDate.ToString("dd-MMM-yyyy")
                    CType(.ReportObjects.Item("txtSysDate"), TextObject).Text = "Print Date : " & mWorkingDate.ToString("dd-MMM-yyyy")
                    CType(.ReportObjects.Item("txtUserId"), TextObject).Text = "User Id/Terminal Id : " & userId & "/" & terminalId
                    ' groupBy 1 groups the report by account type; any other value groups it by
                    ' print date. The two flag formulas, supDate and supActype, are always set to
                    ' opposite values, 1/0 or 0/1, to match the chosen grouping.
                    If groupBy = 1 Then

                        mReport.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{AccountCardPrint.ACtype}"
                        mReport.m_Report.DataDefinition.FormulaFields("supDate").Text = CStr(1)
                        mReport.m_Report.DataDefinition.FormulaFields("supActype").Text = CStr(0)
                    Else
                        mReport.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{AccountCardPrint.PrintDateTime}"
                        mReport.m_Report.DataDefinition.FormulaFields("supDate").Text = CStr(0)
                        mReport.m_Report.DataDefinition.FormulaFields("supActype").Text = CStr(1)
                    End If
                Catch ex As Exception

                End Try

            End With
            blnData = True
            Return mReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcCardPrintReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns counts and converted balances of deposit accounts per branch, base type and
    ''' currency, for inclusive branch code and currency NumCode ranges.
    ''' </summary>
    Public Function GetBranchwisePosition(ByRef blnData As Boolean, ByVal pFBranchCode As Integer, ByVal pTBranchCode As Integer, ByVal pFCurrencyCode As Long, ByVal pTCurrencyCode As Long, ByVal BaseType As Long, mworkingdate As Date, mbranchcode As Short, userid As String, terminalid As Integer, ByVal BaseCurrency As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable()
        Dim Report As New clsCallReport
        Dim mSQLStr As String
        Dim mAccountCriteria As String = ""
        Try
            If Report.GetReport(13344, RptFileTypeEnum.Standard, True) Then
                ' BaseType 4 selects both base types 2 and 3. Any other value filters on that
                ' single base type.
                If BaseType <> 4 Then
                    mAccountCriteria = " and a.BaseType = " & BaseType & ""
                Else
                    mAccountCriteria = " and a.BaseType in (2,3) "
                End If
                ' Balances is the sum of clearBalance in a group multiplied by that currency's
                ' NotRate; null balances and null rates count as 0. For example, two accounts
                ' holding 100 and 250 with a rate of 2 give 700. NotRate is in the GROUP BY, so
                ' each group has one rate.
                mSQLStr = " select Count(a.acno) as  NoOfAccounts,(sum(" & GetIsNullForSQL() & "(b.clearBalance,0)) " & _
                                " * " & GetIsNullForSQL() & "(e.NotRate,0))  as Balances,a.BaseType  ,d.Code as BranchCode, " & _
                                " d.Name as BranchName , a.CurrencyCode, " & _
                                " (case a.BaseType when 2 then 'Saving'  when 3 then 'Current'  end) as BaseTypeDesc " & _
                                " from accounts a,accountMaster b, " & _
                                " BranchMaster d, " & _
                                " Currency e  where(a.Acno = b.acno)  and " & GetIsNullForSQL() & "(a.status,0) <> 9  and " & GetIsNullForSQL() & "(a.AUTHORISED,0) <> 1  and " & GetIsNullForSQL() & "(a.PROCESSOVER,0) = 1  and a.BranchCode = d.Code  and a.CurrencyCode = e.Code and a.BranchCode  >= " & pFBranchCode & " and a.BranchCode  <= " & pTBranchCode & " " & " and e.NumCode  >= " & pFCurrencyCode & " and e.NumCode  <= " & pTCurrencyCode & "  " & mAccountCriteria & "  " & " group by a.BaseType  ,d.Code,d.Name, " & " a.CurrencyCode,e.NotRate "
                dt = OpenDataTable(mSQLStr, "", True)
            End If
            ' When template 13344 fails to load, no query runs and mSQLStr is logged unset. dt
            ' then stays empty, so the next check returns Nothing with blnData False.
            AddToLog("GetBranchwisePosition", mSQLStr)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The header objects are looked up in the first section of ReportHeaderArea1. The
            ' title date uses the default Date to String conversion, not a fixed format.
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Branch position and depositors position of Deposits as on " & mworkingdate & " and Report in BaseCurrency - " & BaseCurrency & " "
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = userid & " / " & terminalid
            Report.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True

            Return Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPeriodWiseSanctionRep", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per account and calendar month that has overdue history between the two
    ''' dates. The Overdue column is a constant 0 in these rows. With pForOdue on SQL Server, it
    ''' instead returns the single overdue value described below.
    ''' </summary>
    Public Function GetMonthlyLoanRebateSchdule(FromDate As Date, ToDate As Date, AcNo As String, Optional pForOdue As Boolean = False, Optional pIsForDate As Object = Nothing) As DataTable
        Dim mSqlStr As String = ""
        Try
            ' AcNo is spliced into an IN list, so it must be digits, commas and spaces only.
            ' Anything else raises ArgumentException, which the Catch wraps through LANVOVEXError.
            If Not IsSafeNumericList(AcNo) Then
                Throw New ArgumentException("Invalid account number list.", "AcNo")
            End If
            Dim mDT As New DataTable
            If DBType = DataBaseTypeEnum.Oracle Then
                mSqlStr = " select a.Acno  ,  month(a.trndate) as Month1,year(a.trndate) as Year1, " & _
                   "0 as Overdue ,b.Name as AcName from overduehistory a,Accounts b where " & _
                   " a.trndate between  '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'" & _
                   " and a.AcNo in (" & AcNo & ") and a.AcNo = b.AcNo  group by " & _
                   " a.acno ,b.Name,month(a.trndate),year(a.trndate)  order by a.acno,b.Name,month(a.trndate),year(a.trndate) "
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                ' The SQL Server query text is identical to the Oracle one. Grouping by account,
                ' name, month and year collapses several history rows in the same month into one
                ' row.
                mSqlStr = " select a.Acno  ,  month(a.trndate) as Month1,year(a.trndate) as Year1, " & _
                     "0 as Overdue ,b.Name as AcName from overduehistory a,Accounts b where " & _
                     " a.trndate between  '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'" & _
                     " and a.AcNo in (" & AcNo & ") and a.AcNo = b.AcNo  group by " & _
                     " a.acno ,b.Name,month(a.trndate),year(a.trndate)  order by a.acno,b.Name,month(a.trndate),year(a.trndate) "
                ' This replaces the monthly query entirely. It reads OverDue, with null as 0, from
                ' the earliest history row on or after pIsForDate, and AcNo is compared with "=",
                ' so it must hold a single account here. This branch exists only for SQL Server.
                If pForOdue Then
                    mSqlStr = "select  top 1 isnull(overdue,0) as OverDue from Overduehistory where trndate>='" & CDate(pIsForDate).ToString(SQLDATEFORMAT(False)) & "'  and acno =  " & AcNo & " order by trndate "
                End If
            End If
            ' If DBType is neither Oracle nor SQLSERVER, mSqlStr is still the empty string when it
            ' reaches OpenDataTable.
            mDT = OpenDataTable(mSqlStr, "", True)
            Return mDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthlyLoanRebateSchdule", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns every overdue history row for the listed accounts between FromDate and ToDate
    ''' inclusive, oldest first. Each row carries OverDue with null as 0, plus its month and year,
    ''' and is not grouped.
    ''' </summary>
    Public Function GetOverdueAmount(ByVal FromDate As Date, ByVal ToDate As Date, ByVal AcNo As String) As DataTable
        Dim mSqlStr As String = ""
        Dim mDt As New DataTable
        Try
            ' Same list check as the monthly schedule, because AcNo goes into an IN clause.
            If Not IsSafeNumericList(AcNo) Then
                Throw New ArgumentException("Invalid account number list.", "AcNo")
            End If
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' Both database branches build the same filter and ordering; they differ only in
                ' SQL spacing and the column alias form.
                mSqlStr = "Select AcNo, " & GetIsNullForSQL() & "(OverDue,0) as OverDue ,Month(TrnDate) as Month1 ,Year(Trndate) as Year1 from " & _
                    "overduehistory where  AcNo in (" & AcNo & ")" & _
                    " and TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "'" & _
                    " and TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' " & _
                    " Order by Trndate  "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                mSqlStr = "Select AcNo," & GetIsNullForSQL() & "(OverDue,0) OverDue ,Month(TrnDate) as Month1 ,Year(Trndate) as Year1  from" & _
                  " overduehistory where  AcNo in (" & AcNo & ")" & _
                  " and TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "'" & _
                  " and TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                  " Order by Trndate  "
            End If
            mDt = OpenDataTable(mSqlStr, "", True)
            Return mDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOverdueAmount", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the RTGS/NEFT outward register for an inclusive date range and an inclusive branch
    ''' reference range. It covers only authorised transactions whose status is not 9.
    ''' </summary>
    Public Function GetRTGSRegister(ByRef blnData As Boolean, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromRefNo As Long, ByVal pToRefNo As Long, ByVal MessageType As String, mworkingdate As Date, mbranchcode As Short, userid As String, terminalid As Integer, mActualUTRInd As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable()
        Dim Report As New clsCallReport
        Dim mSQLStr As String
        Dim mAccountCriteria As String = ""
        Try
            ' MessageType is a comma list of numeric codes placed in an IN clause, such as "1,2",
            ' so it goes through the same character check.
            If Not IsSafeNumericList(MessageType) Then
                Throw New ArgumentException("Invalid message type list.", "MessageType")
            End If
            If Report.GetReport(13358, RptFileTypeEnum.Standard, True) Then
                ' Accounts, RTGSBankMaster and Users are left outer joins, so a transaction still
                ' appears when its debit account, receiving bank or authorising user has no match.
                ' The looked-up names are then null.
                mSQLStr = "SElect a.TrnDate as TranDate,a.BranchRefNo  as RefNo," & _
                                "a.DrAcNo as CBSAccNo , " & _
                                " b.Name as PartyName," & _
                                "a.ValueDate as ValueDate32A, " & _
                                " b.CurrencyCode as SettCurrency32A," & _
                                "a.TransAmount as InterBnkSettldAmt32A, " & _
                                " a.SenderDetails3 as OrderingName50K, " & _
                                " (case a.MessageType when 1 then 'RTGS' when 2 then 'NEFT'  end) as MessageType,a.SenderDetails4 as OrderingAdd50K, " & _
                                " a.RecBankCode as BeniBankRTGSCode  ,c.BranchName as BeniBranchName, " & _
                                " a.BenfAcno as BenAcNo59,a.BenfDetails1 as BenName59, " & _
                                " (" & GetIsNullForSQL() & "(a.BankRemarks1,'') +  " & GetIsNullForSQL() & "(a.BankRemarks2,'') + " & _
                                GetIsNullForSQL() & "(a.BankRemarks3,'') " & _
                                " + " & GetIsNullForSQL() & "(a.BankRemarks4,'') + " & GetIsNullForSQL() & "(a.BankRemarks5,'') + " & _
                                 " " & GetIsNullForSQL() & "(a.BankRemarks6,'')) as RemittanceInformation70, " & _
                                " d.Name as AuthoInd,a.ActualUTRNo " & _
                                " from rtgsouttransactions a " & _
                                " left Outer Join Accounts b " & _
                                " on(a.DrAcNo = b.AcNo) left Outer join RTGSBankMaster c " & _
                                " on(a.RecBankCode  = c.BankCode) " & _
                                " left Outer join Users d " & _
                                " on (a.AuthoOpr = d.Code) " & _
                                " where " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.Authorised = 1 and a.BranchRefNo >= " & pFromRefNo & "" & _
                                " and a.BranchRefNo <= " & pToRefNo & " and a.TrnDate >= '" & GetDateStringForSQL(pFromDate, False) & "'" & _
                                " and a.TrnDate <= '" & GetDateStringForSQL(pToDate, False) & "' and a.MessageType in (" & MessageType & ")  "
                ' mActualUTRInd 1 keeps only rows with a non-empty ActualUTRNo, and 2 keeps only
                ' rows where it is null or empty. Any other value applies no UTR filter.
                If mActualUTRInd = 1 Then
                    mSQLStr &= " and (a.ActualUTRNo is not null and a.ActualUTRNo<>'')"
                ElseIf mActualUTRInd = 2 Then
                    mSQLStr &= " and (a.ActualUTRNo is null or a.ActualUTRNo='')"
                End If
                mSQLStr &= " Order by a.TrnDate "
                dt = OpenDataTable(mSQLStr, "", True)
            End If
            ' Reached whether or not template 13358 loaded. If it failed, dt is empty and the
            ' method returns Nothing with blnData False.
            AddToLog("GetBranchwisePosition", mSQLStr)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The title shows the requested dates in dd/MM/yyyy form; mworkingdate and mbranchcode
            ' are not used in this method.
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "RTGS Register For From Date " & pFromDate.ToString("dd/MM/yyyy") & " To " & pToDate.ToString("dd/MM/yyyy")
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = userid & " / " & terminalid
            Report.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True

            Return Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the RTGS/NEFT summary for one transaction date, filtered by inclusive reference and
    ''' amount ranges and by the message type list. Only authorised, non-status-9 rows are included.
    ''' </summary>
    Public Function GetRTGSummary(ByRef blnData As Boolean, ByVal pDate As Date, ByVal pFromRefNo As Long, ByVal pToRefNo As Long, ByVal MessageType As String, ByVal FromAmount As Double, ByVal ToAmount As Double, mworkingdate As Date, mbranchcode As Short, userid As String, terminalid As Integer, mActualUTRInd As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable()
        Dim Report As New clsCallReport
        Dim mSQLStr As String
        Dim mAccountCriteria As String = ""
        Try
            If Not IsSafeNumericList(MessageType) Then
                Throw New ArgumentException("Invalid message type list.", "MessageType")
            End If
            If Report.GetReport(13359, RptFileTypeEnum.Standard, True) Then
                ' sendersreference20 is always returned as an empty string. Ourrefno comes from
                ' RelatedRef, and refno comes from BranchRefNo.
                mSQLStr = "select sr.RelatedRef as Ourrefno,sr.trndate,sr.MessageType, " & _
                                "sr.BranchRefNo as refno,'' as sendersreference20," & _
                                "b.CurrencyCode as settcurrency32a,  " & _
                                 " sr.TransAmount as interbnksettldamt32a, " & _
                                " sr.SenderDetails4 as OrderingName50k, " & _
                                " r.BranchName as BenName59, sr.BenfAcno as BenAcno59, " & _
                                " sr.RecBankCode as BeniBankRTGScode,sr.ActualUTRNo,sr.DrAcNo as CBSAccNo " & _
                               " from rtgsouttransactions sr" & _
                                " left outer join RTGSBankMaster r  " & _
                                " on sr.RecBankCode=r.BankCode " & _
                                " left Outer Join Accounts b " & _
                                " on(sr.DrAcNo = b.AcNo) " & _
                                " where " & GetIsNullForSQL() & "(sr.status,0) <> 9 and  sr.Authorised = 1 and sr.BranchRefNo" & _
                                " >= " & pFromRefNo & " and sr.BranchRefNo <= " & pToRefNo & " and sr.TrnDate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                                " and sr.MessageType in (" & MessageType & ") " & _
                                "and sr.TransAmount >= " & FromAmount & " and sr.TransAmount <= " & ToAmount
                ' Uses the same UTR filter as the register: 1 means UTR present, 2 means UTR
                ' absent, and any other value means no filter.
                If mActualUTRInd = 1 Then
                    mSQLStr &= " and (sr.ActualUTRNo is not null and sr.ActualUTRNo<>'')"
                ElseIf mActualUTRInd = 2 Then
                    mSQLStr &= " and (sr.ActualUTRNo is null or sr.ActualUTRNo='')"
                End If
                mSQLStr &= "  Order by sr.TrnDate "
                dt = OpenDataTable(mSQLStr, "", True)
            End If
            AddToLog("GetRTGSummary", mSQLStr)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "RTGS Summary For Date " & pDate.ToString("dd/MM/yyyy")
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(Report.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = userid & " / " & terminalid
            Report.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True

            Return Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSummary", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the KYC report for an inclusive account range and period. The row data comes from
    ''' ShowKYCReport into a table whose columns are defined here, and the report uses template
    ''' 13367 with a customer documents subreport.
    ''' </summary>
    Public Function GetKYCReport(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mMonthWise As Short = 0, Optional ByVal mReportType As Short = 0, Optional ByVal mStartDate As Date = Nothing, Optional ByVal mEndDate As Date = Nothing, Optional ByVal mNullValue As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim Report As New clsCallReport
        Dim dtMain As New DataTable
        Dim dt As New DataTable
        Dim regKey(0) As DataColumn
        Dim rsTmp As DataTable
        Dim sTmp As String

        Try

            ' A reversed account range returns Nothing at once without touching blnData.
            If mStartAcNo > mEndAcNo Then
                Return Nothing
            End If

            ' The column names and types must match the fields of the report's first database
            ' table. ShowKYCReport is handed this table to fill, so renaming a column here affects
            ' both.
            dtMain.Columns.Add("acno", GetType(Double))
            dtMain.Columns.Add("alphacode", GetType(String))
            dtMain.Columns.Add("name", GetType(String))
            dtMain.Columns.Add("fromtrndate", GetType(Date))
            dtMain.Columns.Add("totrndate", GetType(Date))
            dtMain.Columns.Add("acopdate", GetType(Date))
            dtMain.Columns.Add("limit", GetType(Double))
            dtMain.Columns.Add("fixedopbal", GetType(Double))
            dtMain.Columns.Add("openingbal", GetType(Double))
            dtMain.Columns.Add("closingbal", GetType(Double))
            dtMain.Columns.Add("drturnover", GetType(Double))
            dtMain.Columns.Add("crturnover", GetType(Double))
            dtMain.Columns.Add("maxbal", GetType(Double))
            dtMain.Columns.Add("minbal", GetType(Double))
            dtMain.Columns.Add("avgbal", GetType(Double))
            dtMain.Columns.Add("maxdr", GetType(Double))
            dtMain.Columns.Add("mindr", GetType(Double))
            dtMain.Columns.Add("maxcr", GetType(Double))
            dtMain.Columns.Add("mincr", GetType(Double))
            dtMain.Columns.Add("drvch", GetType(Integer))
            dtMain.Columns.Add("crvch", GetType(Integer))
            dtMain.Columns.Add("drbal", GetType(Integer))
            dtMain.Columns.Add("crbal", GetType(Integer))
            dtMain.Columns.Add("monthname", GetType(String))
            dtMain.Columns.Add("Status", GetType(String))
            dtMain.Columns.Add("CustNo", GetType(Integer))
            dtMain.Columns.Add("CustomerType", GetType(Integer))
            dtMain.Columns.Add("citizenid", GetType(String))
            dtMain.Columns.Add("TINNo", GetType(String))
            dtMain.Columns.Add("riskcategory", GetType(Integer))
            dtMain.Columns.Add("riskcategoryType", GetType(Integer))
            dtMain.Columns.Add("riskcategoryTypeTran", GetType(Integer))
            dtMain.Columns.Add("riskcategoryTran", GetType(Integer))

            sTmp = "Monthlytransactions"
            ' Passes the empty main table, a working table, the range, the period, the branch, the
            ' working date, mNullValue and the Monthlytransactions table name. A False result ends
            ' the method with Nothing and leaves blnData unchanged.
            If Not ShowKYCReport(dtMain, dt, mStartAcNo, mEndAcNo, mStartDate, mEndDate, sTmp, mNullValue, mBranchCode, mWorkingDate) Then
                Return Nothing
            End If

            If Report.GetReport(13367, RptFileTypeEnum.Standard, True) Then
                With Report.m_Report
                    .Database.Tables(0).SetDataSource(dtMain)
                    Try
                        ' Loads every customerdocreceived row ordered by Code into the
                        ' CustDocRecSubRep subreport. Any failure here is ignored, so the main
                        ' report is still produced without document data.
                        rsTmp = OpenDataTable("select Code,CustId,DocumentName from customerdocreceived Order by Code", "", True)
                        Report.m_Report.Subreports("CustDocRecSubRep").Database.Tables(0).SetDataSource(rsTmp)
                    Catch ex As Exception

                    Finally
                        rsTmp = Nothing
                    End Try
                    Try
                        ' The row check runs after the data source is bound; an empty main table
                        ' returns Nothing while setting blnData to True.
                        If dtMain.Rows.Count = 0 Then
                            blnData = True
                            Return Nothing
                        End If
                        CType(.ReportDefinition.ReportObjects.Item("txtBr"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.ReportObjects.Item("txtuser"), TextObject).Text = UserID & " / " & TerminalId
                        CType(.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Know Your Customer(KYC) Report For The A/c From " & mStartAcNo & " To " & mEndAcNo & " And For The Period Of " & _
                                        mStartDate.ToString("dd/MM/yyyy") & " To " & mEndDate.ToString("dd/MM/yyyy")
                        ' The footer stamp uses the machine's current date and time, not
                        ' mWorkingDate.
                        CType(.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date " & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try

                    blnData = True
                End With
            Else
                ' If the template cannot be loaded, the method returns Nothing and blnData is left
                ' unchanged.
                Return Nothing
            End If

            Return Report.m_Report

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetKYCReport", g_modName, True)
        End Try
    End Function

End Class
