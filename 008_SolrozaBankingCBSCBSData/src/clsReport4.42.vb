' Builds two Crystal report documents for banking reports: a general summary of one day's
' authorised transactions split into six credit and debit columns, and an enquiry memo showing one
' account's balance position. Each method loads a report template through clsCallReport, builds
' SQL text by joining the parameters into it, fills a DataTable with OpenDataTable, writes the
' page header text objects and binds the table as the report's data source. The ByRef blnData flag
' tells the caller whether rows were found, and Nothing is returned when there are none.
' Exceptions are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
	Inherits clsCommon
	
    ''' <summary>
    ''' Returns the summary report for transactions on mworkingdate, filtered by account number
    ''' range, account type code range and branch, and optionally by a range of entry terminals or
    ''' of Auto record numbers.
    ''' </summary>
    Public Function GeneralSummary(ByRef blnData As Boolean, ByVal FAcType As Double, ByVal TAcType As Double, ByVal pStartAcNo As Double, ByVal pEndAcNo As Double, ByVal mworkingdate As Date, _
                                BranchId As Short, userid As String, terminalid As Integer, Optional pFTerminal As Integer = 0, Optional pTTerminal As Integer = 0, Optional ByVal mRecordwise As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String
        Dim mData As DataTable = New DataTable
        Dim mRep As clsCallReport = New clsCallReport
        Dim mselfor As String = ""
        Dim tTablename As String 'for Transaction Tablename

        ' Dates are compared as formatted day strings, so only today's date reads
        ' DailyTransactions; any other date, earlier or later, reads the month table given by
        ' GetTrnMonthTableName.
        If (mworkingdate.ToString("dd/MM/yyyy") = DateTime.Now.ToString("dd/MM/yyyy")) Then
            tTablename = "DailyTransactions"
        Else
            tTablename = GetTrnMonthTableName(mworkingdate, True)
        End If

        Try
            ' The query runs only when template 9190 loads; otherwise mData stays the empty table
            ' created above, so the method returns Nothing with blnData False.
            If (mRep.GetReport(9190, RptFileTypeEnum.RPTNT, True)) Then
                If (getBankNature <> bankNatureEnum.boiCoOperative) Then
                    ' Each row puts its Amount into exactly one of six columns chosen by crdr,
                    ' codes 1 to 3 being credits and 4 to 6 debits; for example crdr 5 with Amount
                    ' 100 gives DebitClearing 100 and zero in the other five. Only authorised rows
                    ' with status 0 and Type below 26 are taken.
                    strSQL = "SElect a.auto, c.AlphaCode as AcType,(case a.crdr when 1 then a.Amount  else 0  end) as CreditCase, (case a.crdr when 2 then a.Amount  else 0  end) as CreditClearing,(case a.crdr when 3 then a.Amount " & _
                          " else 0  end) as CreditTransfer ,  (case a.crdr when 4 then a.Amount  else 0  end) as DebitCase,(case a.crdr when 5 then a.Amount  else 0  end) as DebitClearing," & _
                          "  (case a.crdr when 6 then a.Amount  else 0  end) as DebitTransfer   from " & tTablename & " a ,Accounts b , AccountType c  where  a.Authorised = 1 and (a.Acno >= " & pStartAcNo & " and a.AcNO <= " & pEndAcNo & ") and a.Type < 26" & _
                         " and a.acno=b.acno  and b.acType = c.code and a.trndate = '" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                         " and b.BranchCode = " & BranchId & " and c.code >= " & FAcType & " and c.code <= " & TAcType & " and a.status = 0 "


                Else
                    ' For co-operative banks Type 26 is also taken, but only for account types
                    ' with BaseType 6 whose Schemenature is not 'R'; every other account type
                    ' keeps the Type below 26 rule.
                    strSQL = "SElect a.auto, c.AlphaCode as AcType,(case a.crdr when 1 then a.Amount  else 0  end) as CreditCase, (case a.crdr when 2 then a.Amount  else 0  end) as CreditClearing,(case a.crdr when 3 then a.Amount  else 0  end) as CreditTransfer ,  (case a.crdr when 4 then a.Amount  else 0  end) as DebitCase,(case a.crdr when 5 then a.Amount  else 0  end) as DebitClearing,  (case a.crdr when 6 then a.Amount  else 0  end) as DebitTransfer   from " & tTablename & " a ,Accounts b , AccountType c  where  a.Authorised = 1 and (a.Acno >= " & pStartAcNo & " and a.AcNO <= " & pEndAcNo & ") and  " & _
                               " ((c.BaseType = 6 and c.Schemenature <> 'R' and a.Type <= 26 ) or (c.BaseType = 6 and c.Schemenature = 'R' and a.Type < 26 )  or (c.BaseType <> 6 and a.Type < 26)) and a.acno=b.acno  and b.acType = c.code and a.trndate = '" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                              " and b.BranchCode = " & BranchId & " and c.code >= " & FAcType & " and c.code <= " & TAcType & " and a.status = 0 "
                End If

                ' The range filter applies only when both bounds are non-zero; if either is 0 no
                ' filter and no ORDER BY are added. The ORDER BY is appended last, so any further
                ' condition must be added before this block.
                If ((pFTerminal <> 0) AndAlso (pTTerminal <> 0)) Then
                    If (mRecordwise = False) Then
                        strSQL = strSQL & " and  a.EntryNode  between " & pFTerminal & "  and " & pTTerminal & " order By a.EntryNode "
                    Else
                        strSQL = strSQL & " and  a.Auto  between " & pFTerminal & "  and " & pTTerminal & " order by a.Auto "
                    End If
                End If
                mData = OpenDataTable(strSQL, "", True)
            End If

            AddToLog("GeneralSummary", strSQL)


            ' An empty result, including the case where the template did not load, reports no data
            ' instead of an empty report.
            If (mData.Rows.Count = 0) Then
                blnData = False
                Return Nothing
            Else
                ' Header objects are found by name in section 0 of PageHeaderArea1, so renaming
                ' them in the template makes these lookups fail inside the Try and surface as a
                ' wrapped exception.
                CType(mRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "General Summary Report As Date : " & mworkingdate.ToString("dd/MM/yyyy")
                CType(mRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(mRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuid_terminal"), TextObject).Text = userid & " / " & terminalid

                ' The whole result table is bound to the report's first database table.
                mRep.m_Report.Database.Tables.Item(0).SetDataSource(mData)
                blnData = True
                Return mRep.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GeneralSummary", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the memo for one account, computing its TOD figure as opening balance plus drawing
    ''' power minus the day's debits plus the day's credits.
    ''' </summary>
    Public Function GetEnquiryMemo(ByRef blnData As Boolean, ByVal pAcNo As Long, ByVal pWorkingDate As DateTime, _
                                 ByVal pUserID As String, ByVal pTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mData As DataTable = Nothing
        Dim mRep As clsCallReport = Nothing
        Dim strsql As String
        Dim mCr As Decimal
        Dim mTDr As Decimal
        Dim mOpnBal As Decimal
        Dim mDp As Decimal
        Dim mChkRENEWALDATEFOREBRD As Boolean
        Dim mChkDOCRENEWALDATE As Boolean
        Dim mDays As Integer

        Try
            blnData = False
            mRep = New clsCallReport

            If Not (mRep.GetReport(9192, RptFileTypeEnum.RPT, True)) Then
                Return Nothing
            End If

            ' The two flags read here decide which renewal conditions are added to the drawing
            ' power subquery below.
            With New dBankParameters
                .GetDPChekingDetails(mChkRENEWALDATEFOREBRD, mChkDOCRENEWALDATE, mDays)
            End With

            With New dAccountType
                ' mDays is replaced by the grace period of the account's type, so only that value
                ' is used in the date conditions.
                mDays = 0
                mDays = .GetLimitGracePeriodFromAcType(pAcNo)
            End With

            Dim strRenewal As String = ""
            ' With this flag set, a limit counts only if both RenewalDate and DocRenewalDate, each
            ' extended by mDays, are on or after the working date; for example RenewalDate 1 March
            ' with mDays 10 and working date 8 March gives 11 March, so the limit is kept.
            If mChkRENEWALDATEFOREBRD = True Then

                ' Oracle adds days by adding a number to a date, while the other database needs
                ' DATEADD, so each condition is written twice.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strRenewal = " AND l.RenewalDate IS NOT NULL " & _
                                " AND (l.RenewalDate + " & mDays & ") > ='" & GetDateStringForSQL(pWorkingDate, False) & "' AND l.DocRenewalDate IS NOT NULL " & _
                                " AND (l.DocRenewalDate + " & mDays & ") >='" & GetDateStringForSQL(pWorkingDate, False) & "' "

                Else

                    strRenewal = " AND l.RenewalDate IS NOT NULL " & _
                                " AND DATEADD(DAY," & mDays & ",l.RenewalDate)>='" & GetDateStringForSQL(pWorkingDate, False) & "' AND l.DocRenewalDate IS NOT NULL " & _
                                " AND DATEADD(DAY," & mDays & ",l.docrenewaldate)>='" & GetDateStringForSQL(pWorkingDate, False) & "' "

                End If

            End If

            If mChkDOCRENEWALDATE = True Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' A limit with no stock renewal date always passes this check; otherwise its
                    ' stock renewal date plus mDays must reach the working date and todatint must
                    ' be null or 0.
                    strRenewal = strRenewal & " AND (l.stockrenewaldate IS NULL or ((l.stockrenewaldate + " & mDays & ") >='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "

                Else
                    strRenewal = strRenewal & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY," & mDays & ",l.stockrenewaldate)>='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "

                End If
            End If

            ' TotalCR sums CrDr 1 to 3 and TotalDR sums CrDr 4 and above, from DailyTransactions
            ' only. TotalDP sums DrawingPower of matching limit rows and subtracts frozen amounts
            ' whose period covers the working date; the outer NVL or ISNULL gives 0 when no limit
            ' row matches. TOD is a placeholder filled below, and only the non-Oracle query also
            ' returns Pendingclg from accountmaster.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strsql = " SELECT a.AcNo,a.Name AS AcName,a.OpeningBalance, " & _
                        " (SELECT NVL(SUM(Amount),0) FROM DailyTransactions WHERE AcNo=a.AcNo AND Status=0 AND Authorised=1 AND CrDr <=3) TotalCR, " & _
                        " (SELECT NVL(SUM(Amount),0) FROM DailyTransactions WHERE AcNo=a.AcNo AND Status=0 AND Authorised=1 AND CrDr >=4) TotalDR, " & _
                        " NVL((SELECT NVL(SUM(l.DrawingPower),0)-NVL((SELECT NVL(Sum(f.FrozenAmount),0) FROM FrozenLimit f WHERE f.AcNo=l.AcNo   " & _
                        " AND '" & GetDateStringForSQL(pWorkingDate, False) & "' BETWEEN f.FrozenFrom AND f.FrozenUpTo AND f.Authorised=1 AND NVL(f.Status,0)<>9),0) TotalDP " & _
                        " FROM LimitAccount l WHERE (l.Status IS NULL OR l.Status <> 9) AND l.Authorised=0 AND l.AcNo=a.AcNo " & _
                        strRenewal & " GROUP BY l.AcNo),0) TotalDP, " & _
                        " 0.00 AS TOD FROM Accounts a WHERE a.Acno=" & pAcNo

            Else
                strsql = " SELECT a.AcNo,a.Name AS AcName,a.OpeningBalance, " & _
                        " (SELECT ISNULL(SUM(Amount),0) FROM DailyTransactions WHERE AcNo=a.AcNo AND Status=0 AND Authorised=1 AND CrDr <=3) TotalCR, " & _
                        " (SELECT ISNULL(SUM(Amount),0) FROM DailyTransactions WHERE AcNo=a.AcNo AND Status=0 AND Authorised=1 AND CrDr >=4) TotalDR, " & _
                        " ISNULL((SELECT ISNULL(SUM(l.DrawingPower),0)-ISNULL((SELECT ISNULL(Sum(f.FrozenAmount),0) FROM FrozenLimit f WHERE f.AcNo=l.AcNo   " & _
                        " AND '" & GetDateStringForSQL(pWorkingDate, False) & "' BETWEEN f.FrozenFrom AND f.FrozenUpTo AND f.Authorised=1 AND ISNULL(f.Status,0)<>9),0) TotalDP " & _
                        " FROM LimitAccount l WHERE (l.Status IS NULL OR l.Status <> 9) AND l.Authorised=0 AND l.AcNo=a.AcNo " & _
                        strRenewal & " GROUP BY l.AcNo),0) TotalDP, " & _
                        " 0.00 AS TOD,am.pendingclg  as Pendingclg  FROM Accounts a ,accountmaster am WHERE a.Acno=" & pAcNo & _
                        " and a.acno =am.acno "
            End If


            mData = OpenDataTable(strsql, "", True)
            AddToLog("GetEnquiryMemo", strsql)
            ' Both early returns leave blnData False, as set at the start of the Try.
            If (IsNothing(mData)) Then
                Return Nothing
            End If

            If mData.Rows.Count = 0 Then
                Return Nothing
            End If


            ' Each part starts at 0 so that a null column counts as zero in the TOD sum.
            mOpnBal = 0
            If Not mData.Rows(0).IsNull("OpeningBalance") Then
                mOpnBal = mData.Rows(0).Item("OpeningBalance")
            End If

            mCr = 0
            If Not mData.Rows(0).IsNull("TotalCR") Then
                mCr = mData.Rows(0).Item("TotalCR")
            End If

            mTDr = 0
            If Not mData.Rows(0).IsNull("TotalDR") Then
                mTDr = mData.Rows(0).Item("TotalDR")
            End If

            mDp = 0
            If Not mData.Rows(0).IsNull("TotalDP") Then
                mDp = mData.Rows(0).Item("TotalDP")
            End If

            ' For example opening 1000, drawing power 5000, debits 1500 and credits 200 give TOD
            ' 4700.
            mData.Rows(0).Item("TOD") = ((mOpnBal + mDp) - mTDr) + mCr


            ' Accepting the change leaves the row marked unchanged before it is bound to the
            ' report.
            mData.AcceptChanges()

            CType(mRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Enquiry Memo As On Date : " & pWorkingDate.ToString("dd/MM/yyyy")
            CType(mRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
            CType(mRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuid_terminal"), TextObject).Text = pUserID & " / " & pTerminalID

            mRep.m_Report.Database.Tables.Item(0).SetDataSource(mData)
            blnData = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEnquiryMemo", g_modName, True)
        End Try
        ' Reached only after the report was filled, since every earlier failure returns Nothing or
        ' throws.
        Return mRep.m_Report
    End Function

End Class
