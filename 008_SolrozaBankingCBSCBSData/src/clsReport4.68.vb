' Builds four Crystal Reports documents: a credit card statement, a card reconciliation list, a
' pending disbursement list and an inward clearing item list. Each method loads a report
' definition by numeric id through clsCallReport.GetReport, then builds a SQL string from its
' parameters and fills a DataTable through OpenDataTable. It logs the SQL with AddToLog and, if no
' rows come back, returns Nothing with blnData set to False. Otherwise it writes the title,
' gStrRepHeader and the user/terminal pair into named header text objects, binds the table to the
' report's first database table and returns m_Report. Any exception is rethrown wrapped by
' LANVOVEXError.
#Region "clsReport4"
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class clsReport4 : Inherits clsCommon

#Region "CreditCardReport"


    ''' <summary>
    ''' Returns report 10262, filled with card transaction lines whose counter bank account lies in
    ''' the inclusive account range and whose transaction date lies in the inclusive date range;
    ''' blnData tells the caller whether a document came back.
    ''' </summary>
    Public Function GetCreditCardStatement(ByRef blnData As Boolean, _
                                           ByVal mFTrndate As Date, _
                                          ByVal mTTrndate As Date, _
                                          ByVal mFAcNo As Double, _
                                          ByVal mTAcNo As Double, _
                                          ByVal MRepTitle As String, _
                                          ByVal mworkingdate As Date, _
                                          ByVal mbranchcode As Int16, _
                                          ByVal userid As String, _
                                          ByVal terminalid As Integer) As ReportDocument

        Dim mTab As New DataTable
        Dim mRepDef As New clsCallReport
        Dim mSQL As String
        Dim mstr As String = String.Empty

        Try

            ' When GetReport returns False, mTab stays the empty table created above, so the row
            ' check below returns Nothing with blnData False.
            If mRepDef.GetReport(10262, RptFileTypeEnum.Crystal, True) Then

                ' Only lines on accounts of type 311, 312 or 313 are included, and only where the
                ' header FileCategory is 0 and the line Status is 1, with a null counting as 0.
                ' DB_Cr_Indicator 1 becomes 'Credit' and 2 becomes 'Debit'; any other value gives
                ' a null CreditDebit.
                mSQL = " Select C.CounterBankAccount As AcNo, C.RecordDate, C.TransactionDate, C.AuthorizationNo, " _
                     & " C.MerchantName, C.MerchantCity, C.MerchantCountry, C.TransactionCurrency, " _
                     & " C.TransactionAmount, C.AccountingAmount," _
                     & " Case C.DB_Cr_Indicator When 1 Then 'Credit' When 2 Then 'Debit' End CreditDebit " _
                     & " From CardTrnDetailFile C , CardTrnHeaderFile H, Accounts A " _
                     & " Where C.HeaderAutoNo = H.AutoNo " _
                     & " And A.AcNo = C.CounterBankAccount " _
                     & " And A.AcType in (311,312,313) " _
                     & " And " & GetIsNullForSQL() & "(H.FileCategory,0) = 0 And " & GetIsNullForSQL() & "(C.Status,0) = 1 " _
                     & " And C.CounterBankAccount Between " & mFAcNo & " And " & mTAcNo _
                     & " And C.TransactionDate Between '" & GetDateStringForSQL(mFTrndate) & "' " _
                     & " and '" & GetDateStringForSQL(mTTrndate) & "' "

                mTab = OpenDataTable(mSQL)
            End If

            Call AddToLog("GetCreditCardStatement", mSQL)

            ' An empty result is reported through blnData rather than as an error, so callers must
            ' test blnData or the returned Nothing before showing the report.
            If mTab.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            Dim mTextObj As TextObject

            ' The object names must match the report file exactly. If one is missing, the
            ' error is rethrown through LANVOVEXError.
            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle")
            mTextObj.Text = MRepTitle

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname")
            mTextObj.Text = gStrRepHeader

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid")
            ' The footer shows user and terminal joined by a slash, for example "U01 / 7".
            mTextObj.Text = userid & " / " & terminalid

            ' The DataTable columns must match the fields the report file expects for its first
            ' table, so the SQL aliases such as AcNo and CreditDebit are part of that contract.
            mRepDef.m_Report.Database.Tables(0).SetDataSource(mTab)

            blnData = True
            Return mRepDef.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardTransactionList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns report 10247, listing processed card detail lines (IsProcessed = 1) within an
    ''' inclusive ProcessDate range and an inclusive detail AutoNo range, each matched where
    ''' possible to a TrnAudit row.
    ''' </summary>
    Public Function GetCustomerCardReconciliationList(ByRef blnData As Boolean, _
                                               ByVal mRepType As Int16, _
                                               ByVal mFRecNo As Double, _
                                               ByVal mTRecNo As Double, _
                                               ByVal mFTrndate As Date, _
                                               ByVal mTTrndate As Date, _
                                               ByVal MRepTitle As String, _
                                               ByVal mworkingdate As Date, _
                                               ByVal mbranchcode As Int16, _
                                               ByVal userid As String, _
                                               ByVal terminalid As Integer) As ReportDocument

        Dim mTab As New DataTable
        Dim mRepDef As New clsCallReport
        Dim mSQL As String
        Dim mstr As String = String.Empty

        Try

            If mRepDef.GetReport(10247, RptFileTypeEnum.Crystal, True) Then


                ' mRepType picks the audit filter: 1 keeps lines with AuditAuto above 0, 2 keeps
                ' lines where AuditAuto is 0 or null, and 3 adds no filter. Any other value leaves
                ' mstr empty, which also adds no filter.
                If mRepType = 1 Then
                    mstr = " and " & GetIsNullForSQL() & "(c.AuditAuto,0)>0 "
                ElseIf mRepType = 2 Then
                    mstr = " and " & GetIsNullForSQL() & "(c.AuditAuto,0)=0 "
                ElseIf mRepType = 3 Then
                    mstr = " "
                End If

                ' The Oracle and SQL Server texts are identical except for the CardNumber cast:
                ' varchar(20) on Oracle and varchar with no length on SQL Server.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Dbhelper.GetFieldNames supplies the detail-file column list, qualified with
                    ' C, between the fixed header columns and the description subqueries. Each
                    ' subquery reads customercardtables by tablecode: 12 for both currencies, 13
                    ' for type, 14 for class and 15 for category. TrnAudit is left-joined on
                    ' authorization number, card number, amount and the first 11 characters of the
                    ' dates as text, so a line with no audit match still appears with a null
                    ' t.auto.
                    mSQL = " Select ct.AutoNo as HAuto,ct.FileName,'' as Name,t.auto,t.RetrievalRefNO," _
                   & Dbhelper.GetFieldNames("CardTrnDetailFile", "C") _
                   & " , (select description from customercardtables where tablecode = 13 and code = C.TransactionType) as TransactionTypeDesc, " _
                   & " (select description from customercardtables where tablecode = 14 and code = C.TransactionClass) as TransactionClassDesc, " _
                   & " (select description from customercardtables where tablecode = 12 and code = C.TransactionCurrency) as TransactionCurrencyDesc,cd.AcNo " _
                   & " ,(select description from customercardtables where tablecode = 12 and code = C.AccountCurrency) as AccountCurrencyDesc " _
                   & " ,(select description from customercardtables where tablecode = 15 and code = C.TransactionCategory) as TransactionCategoryDesc,cast(C.CardNumber as varchar(20)) as CardNumberStr " _
                   & " from CardTrnHeaderFile CT Inner Join CardTrnDetailFile C on Ct.AutoNo = c.HeaderAutoNo " _
                   & " left outer join CustomerCards cd on cd.CardNumber = C.CardNumber  " _
                   & " Left Outer Join TrnAudit t " _
                   & " On t.AuditSrNo=c.AuthorizationNo and t.CardNo=c.CardNumber " _
                   & " and cast(t.trndate as varchar(11)) = cast(c.Recorddate  as varchar(11)) " _
                   & " and t.amount=c.AccountingAmount " _
                   & " Where " & GetIsNullForSQL() & "(c.IsProcessed,0)=1" _
                   & " and c.ProcessDate" _
                   & " Between '" & GetDateStringForSQL(mFTrndate, False) & "' " _
                   & " and '" & GetDateStringForSQL(mTTrndate, False) & "' " _
                   & " And C.AutoNo Between " & mFRecNo & " and " & mTRecNo & " " & mstr & " Order by ct.AutoNo, C.AutoNo"
                ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                    mSQL = " Select ct.AutoNo as HAuto,ct.FileName,'' as Name,t.auto,t.RetrievalRefNO," _
                   & Dbhelper.GetFieldNames("CardTrnDetailFile", "C") _
                   & " , (select description from customercardtables where tablecode = 13 and code = C.TransactionType) as TransactionTypeDesc, " _
                   & " (select description from customercardtables where tablecode = 14 and code = C.TransactionClass) as TransactionClassDesc, " _
                   & " (select description from customercardtables where tablecode = 12 and code = C.TransactionCurrency) as TransactionCurrencyDesc,cd.AcNo " _
                   & " ,(select description from customercardtables where tablecode = 12 and code = C.AccountCurrency) as AccountCurrencyDesc " _
                   & " ,(select description from customercardtables where tablecode = 15 and code = C.TransactionCategory) as TransactionCategoryDesc,cast(C.CardNumber as varchar) as CardNumberStr " _
                   & " from CardTrnHeaderFile CT Inner Join CardTrnDetailFile C on Ct.AutoNo = c.HeaderAutoNo " _
                   & " left outer join CustomerCards cd on cd.CardNumber = C.CardNumber  " _
                   & " Left Outer Join TrnAudit t " _
                   & " On t.AuditSrNo=c.AuthorizationNo and t.CardNo=c.CardNumber " _
                   & " and cast(t.trndate as varchar(11)) = cast(c.Recorddate  as varchar(11)) " _
                   & " and t.amount=c.AccountingAmount " _
                   & " Where " & GetIsNullForSQL() & "(c.IsProcessed,0)=1" _
                   & " and c.ProcessDate" _
                   & " Between '" & GetDateStringForSQL(mFTrndate, False) & "' " _
                   & " and '" & GetDateStringForSQL(mTTrndate, False) & "' " _
                   & " And C.AutoNo Between " & mFRecNo & " and " & mTRecNo & " " & mstr & " Order by ct.AutoNo, C.AutoNo"
                End If


                mTab = OpenDataTable(mSQL)
            End If

            Call AddToLog("GetCustomerCardReconciliationList", mSQL)

            ' The empty check follows the log call, so the SQL is logged even when nothing is
            ' found.
            If mTab.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            Dim mTextObj As TextObject

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle")
            mTextObj.Text = MRepTitle

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname")
            mTextObj.Text = gStrRepHeader

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid")
            mTextObj.Text = userid & " / " & terminalid

            ' The same header text objects as in the credit card statement are filled before the
            ' table is bound; a missing object name raises an error through the Catch below.
            mRepDef.m_Report.Database.Tables(0).SetDataSource(mTab)

            blnData = True
            Return mRepDef.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardReconciliationList", g_modName)
        End Try

    End Function

#End Region


#Region "Pending disb"
    ''' <summary>
    ''' Returns report 10244, listing accounts in one branch and an inclusive account range that
    ''' still have an undisbursed amount. NewFormat 0 uses the disbursement schedule; any other
    ''' value uses limits against loan principal.
    ''' </summary>
    Public Function GetPendingDisbrusement(ByRef blnData As Boolean, _
                                          ByVal mFAcNo As Double, _
                                         ByVal mTAcNo As Double, _
                                         ByVal BranchId As Int16, _
                                         ByVal MRepTitle As String, _
                                         ByVal mworkingdate As Date, _
                                         ByVal userid As String, _
                                         ByVal terminalid As Integer, Optional ByVal NewFormat As Integer = 0) As ReportDocument
        '' 0 for Old Formate and 1 for New Format

        Dim mTab As New DataTable
        Dim mRepDef As New clsCallReport
        Dim mSQL As String
        Dim mstr As String = String.Empty

        Try

            ' This report is requested with RptFileTypeEnum.Excel, unlike the other three methods,
            ' and its header objects sit in area "Area1".
            If mRepDef.GetReport(10244, RptFileTypeEnum.Excel, True) Then
                If NewFormat = 0 Then
                    ' PendingAmount is DisbAmount minus ActualAmount with nulls as 0. For example,
                    ' 100000 scheduled and 60000 paid gives 40000, and rows at 0 or below are
                    ' dropped. Only schedule rows that are authorised (1 or 2), have status 0 and
                    ' are due on or before mworkingdate are kept, and closed accounts (status 9)
                    ' are excluded.
                    mSQL = "SElect a.Acno as AccountNo,  " _
                              & GetIsNullForSQL() & "(a.Name,'') as AccountName, " _
                              & " b.DisbDate as DisbrusementDate,  " _
                              & GetIsNullForSQL() & "(b.DisbAmount,0) as DisbrusementAmount, " _
                              & " (" & GetIsNullForSQL() & "(b.DisbAmount,0) - " & GetIsNullForSQL() & "(b.ActualAmount,0)) " _
                              & " as PendingAmount, " _
                              & " c.AlphaCode as AccountType " _
                              & " from Accounts a , DisbursementSchedule b, " _
                              & " accounttype c " _
                              & " where(a.Acno = b.Acno) " _
                              & " and " & GetIsNullForSQL() & "(b.Authorised,0) in(1,2) and " & GetIsNullForSQL() & "(b.Status,0) = 0 " _
                              & " and  (" & GetIsNullForSQL() & "(b.DisbAmount,0) - " & GetIsNullForSQL() & "(b.ActualAmount,0)) > 0" _
                              & " and a.Acno >= " & mFAcNo & " and a.Acno <= " & mTAcNo & " and b.DisbDate <= '" & GetDateStringForSQL(mworkingdate) & "' " _
                              & " and a.Actype = c.Code and a.BranchCode = " & BranchId & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                              & " Order By a.Acno,c.AlphaCode  "
                Else
                    ' Limit rows with status 9 or a nonzero todatint are left out, and the
                    ' remaining limits are summed per account. Principal from loandetails is then
                    ' subtracted. For example, limits of 300000 and 200000 with principle 350000
                    ' give PendingAmount 150000. The inner grouped subquery gives one row per
                    ' account before this join.
                    mSQL = "Select tab.Accountno,tab.accountname," & GetIsNullForSQL() & "(lm.amount,0) as limitamt," & GetIsNullForSQL() & "(ld.principle,0) as DisbrusementAmount,(" & GetIsNullForSQL() & "(lm.amount,0) - " & GetIsNullForSQL() & "(ld.principle,0))  as PendingAmount ,tab.accounttype " _
                              & " from " _
                               & "(Select a.Acno as AccountNo, " & GetIsNullForSQL() & "(a.Name,'') as AccountName, " _
                               & "c.AlphaCode as AccountType " _
                               & " from Accounts a   ,accounttype c ,LimitAccount lm ,loandetails ld  " _
                               & " where a.Acno = lm.AcNo and lm.acno = ld.acno and a.acno = ld.acno and " & GetIsNullForSQL() & "(lm.Status,0) <> 9  " _
                               & " and  a.Acno >= " & mFAcNo & " and a.Acno <= " & mTAcNo _
                               & "   and a.Actype = c.Code and a.BranchCode = " & BranchId & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                               & "   Group by  a.Acno , a.Name,c.AlphaCode ) tab, " _
                               & " (select acno,sum(Amount) as amount from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(todatint,0) = 0  " _
                               & " and acno between " & mFAcNo & " and " & mTAcNo & " " _
                               & " group by acno ) lm,loandetails ld " _
                               & " where tab.AccountNo = lm.acno and tab.AccountNo = ld.acno " _
                               & " and (" & GetIsNullForSQL() & "(lm.amount,0) - " & GetIsNullForSQL() & "(ld.principle,0))  > 0 " _
                               & " Order By tab.AccountNo,tab.AccountType  "

                End If

                mTab = OpenDataTable(mSQL)
            End If

            Call AddToLog("GetPendingDisbrusement", mSQL)

            If mTab.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            Dim mTextObj As TextObject

            ' The Excel layout names its header area "Area1" rather than "PageHeaderArea1", so the
            ' object lookups must use that area name.
            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle")
            mTextObj.Text = MRepTitle

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtbankname")
            mTextObj.Text = gStrRepHeader

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtuserid")
            mTextObj.Text = userid & " / " & terminalid

            mRepDef.m_Report.Database.Tables(0).SetDataSource(mTab)

            blnData = True
            Return mRepDef.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardTransactionList", g_modName)
        End Try

    End Function
#End Region
#Region "CTS Inward item list"
    ''' <summary>
    ''' Returns report 10248, listing inward clearing items for one date whose own branch code lies
    ''' in the inclusive mFBrcode to mTBrcode range and whose Auto is above 0, ordered by Auto. The
    ''' account name is left-joined, so an item with an unknown account still appears.
    ''' </summary>
    Public Function GetInwardClearingItemList(ByRef blnData As Boolean, _
                           ByVal mForDate As Date, _
                             ByVal mFBrcode As Int16, _
                             ByVal mTBrcode As Int16, _
                           ByVal mworkingdate As Date, _
                           ByVal mbranchcode As Int16, _
                           ByVal userid As String, _
                           ByVal terminalid As Integer, Optional ByVal mRepTitle As String = "") As ReportDocument
        Dim mTab As New DataTable
        Dim mRepDef As New clsCallReport
        Dim mSQL As String
        Try

            If mRepDef.GetReport(10248, RptFileTypeEnum.Crystal, True) Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' PRESBank and BankCode are built as a three-character city code followed by
                    ' bank and branch codes left-padded with zeros to three digits. For example,
                    ' city 400, bank 5 and branch 12 give "400005012". Oracle uses || and SUBSTR
                    ' with -3 to take the last three characters.
                    mSQL = " Select FLDATE,FLCHQNO,FLAMT,FLTRNCD,ClgBankCityCd,ClgBankCd,clgbrcd, " _
                              & " cast(ClgBankCityCd as char(3)) || SUBSTR('0000000' || rtrim(ltrim(cast(ClgBankCd as char(3)))),-3) || SUBSTR('0000000' || rtrim(ltrim(cast(clgbrcd as char(3)))),-3) as PRESBank, " _
                              & " OwnBrcityCd,OwnBankCd,OwnBrCd, " _
                              & " cast(OwnBrcityCd as char(3)) || SUBSTR('0000000' || rtrim(ltrim(cast(OwnBankCd as char(3)))),-3) || SUBSTR('0000000' || rtrim(ltrim(cast(OwnBrCd as char(3)))),-3) as BankCode " _
                              & ", a.acno,a.name " _
                              & "  from inwardclearingfile  i left outer join accounts a on a.acno = i.acno where FLDATE = '" & GetDateStringForSQL(mForDate, False) & "' and Auto > 0 and OwnBrCd between " & mFBrcode & "  and " & mTBrcode & " order by Auto "

                Else
                    ' This is the same code building as the Oracle text, using + concatenation,
                    ' convert and Right(…,3) in place of || and SUBSTR.
                    mSQL = " Select FLDATE,FLCHQNO,FLAMT,FLTRNCD,ClgBankCityCd,ClgBankCd,clgbrcd, " _
                             & " convert(char(3),ClgBankCityCd) + Right('0000000' + rtrim(ltrim(convert(char(3),ClgBankCd))),3) + Right('0000000' + rtrim(ltrim(convert(char(3),clgbrcd))),3) as PRESBank, " _
                             & " OwnBrcityCd,OwnBankCd,OwnBrCd, " _
                             & " convert(char(3),OwnBrcityCd) + Right('0000000' + rtrim(ltrim(convert(char(3),OwnBankCd))),3) + Right('0000000' + rtrim(ltrim(convert(char(3),OwnBrCd))),3) as BankCode " _
                             & ", a.acno,a.name " _
                             & "  from inwardclearingfile  i left outer join accounts a on a.acno = i.acno where FLDATE = '" & GetDateStringForSQL(mForDate, False) & "' and Auto > 0 and OwnBrCd between " & mFBrcode & "  and " & mTBrcode & " order by Auto "
                End If
                mTab = OpenDataTable(mSQL)
            End If

            Call AddToLog("GetInwardClearingItemList", mSQL)

            If mTab.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            Dim mTextObj As TextObject

            ' mRepTitle is optional and defaults to an empty string, so the title object may be
            ' blank; this report names its objects txtTitle, txtBankName and txtUserID.
            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle")
            mTextObj.Text = mRepTitle

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName")
            mTextObj.Text = gStrRepHeader

            mTextObj = mRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID")
            mTextObj.Text = userid & " / " & terminalid

            mRepDef.m_Report.Database.Tables(0).SetDataSource(mTab)

            ' The summary subreport is fed the same table. Its errors are swallowed, so a report
            ' file without an "rptSummary" subreport still returns the main report.
            Try
                mRepDef.m_Report.Subreports("rptSummary").Database.Tables(0).SetDataSource(mTab)
            Catch ex As Exception

            End Try


            blnData = True
            Return mRepDef.m_Report

        Catch ex As Exception
            ' Any failure, including a missing header object name, is rethrown wrapped by
            ' LANVOVEXError with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetInwardClearingItemList", g_modName)
        End Try

    End Function
#End Region
End Class
#End Region
