' Builds a Crystal report of the other entries in every voucher that posted to one GL account over
' a date range. It picks a transaction source from how the range sits against the working date,
' then copies the matching GL postings into one temp table and all qualifying transactions into a
' second. It joins the two on batch, scroll, date and branch to list the counter-entries. Branch
' and credit/debit filters narrow both copies. The rows feed report 13526, whose header texts and
' SummDetail formula are filled before the report is returned.
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' blndata comes back False with Nothing when the template cannot be loaded or no rows match,
    ''' and True alongside the filled report otherwise.
    ''' </summary>
    Public Function GetInterBranchGLRep(ByRef blndata As Boolean, _
                            ByVal GLAcNo As Long, ByVal mWorkingDate As Date, _
                            ByVal byBranchId As Short, ByVal crDr As Short, ByVal mBranchCode As Integer, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal SummDetail As Short) As ReportDocument

        Dim mStrSql As String = ""
        Dim mDtTable As New DataTable
        Dim mCrystalReport As New clsCallReport
        Dim mTrnTableName As String = ""
        Dim gTrnTableName As String = ""
        Dim mTxnTempTable As String = ""
        Dim gBranchCodeWhere As String = ""
        Dim gAcCrDrWhere As String = ""
        Dim gTempTable As String = ""
        Dim gTxnTempTable As String = ""

        Try

            ' The branches are tested in order, so the single-day case for the working date is
            ' settled first and takes only DailyTransactions.
            If mStartDate = mEndDate And mStartDate = mWorkingDate Then
                mTrnTableName = "(select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from DailyTransactions) a "

            ElseIf mStartDate <> mWorkingDate And mEndDate <> mWorkingDate And mStartDate.Month = mEndDate.Month And mStartDate.Year = mEndDate.Year Then
                ' Both ends are in one month and neither is the working date. For example, 3rd to
                ' 10th March with a 20 March working date reads only that month's table from
                ' GetTrnMonthTableName.
                mTrnTableName = "(select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from " & GetTrnMonthTableName(mStartDate, True) & ") a "

            ElseIf mStartDate <> mWorkingDate And mEndDate = mWorkingDate And mStartDate.Month = mEndDate.Month And mStartDate.Year = mEndDate.Year Then
                ' The range ends on the working date within one month, so today's rows in
                ' DailyTransactions are added to the month table.
                mTrnTableName = "(select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from DailyTransactions union all " & _
                                    "select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from " & GetTrnMonthTableName(mStartDate, True) & ") a "

            ElseIf mStartDate <> mWorkingDate And mEndDate <> mWorkingDate Then
                ' The range crosses a month boundary without touching the working date, so
                ' MonthlyTransactions is read.
                mTrnTableName = "(select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from MonthlyTransactions) a "

            ElseIf mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                ' The range crosses months and ends on the working date, so daily and monthly rows
                ' are combined.
                mTrnTableName = "(select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from DailyTransactions union all " & _
                                    "select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator from MonthlyTransactions) a "
            End If

            ' Rows are always limited to the posting branch. byBranchId 1 keeps rows whose
            ' transactioncode equals that branch, 2 keeps the rest, and 3 or any other value adds
            ' nothing.
            gBranchCodeWhere = " and a.branchcode=" & mBranchCode

            Select Case byBranchId
                Case 1    ' Own Branch Tran
                    gBranchCodeWhere = gBranchCodeWhere & " and a.transactioncode=" & mBranchCode
                Case 2  ' Inter Branch Tran
                    gBranchCodeWhere = gBranchCodeWhere & " and a.transactioncode<>" & mBranchCode
                Case 3
                    gBranchCodeWhere = gBranchCodeWhere & " "
            End Select

            ' crdr codes below 4 count as credits and above 3 as debits, the same split used for
            ' the Cr/Dr label below. A value of 3 or any other value leaves both sides in.
            Select Case crDr
                Case 1    ' CR
                    gAcCrDrWhere = " and a.crdr < 4"
                Case 2  ' DR
                    gAcCrDrWhere = " and a.crdr > 3"
                Case 3
                    gAcCrDrWhere = ""
            End Select

            ' If the template fails to load, the method returns before any SQL is run.
            If mCrystalReport.GetReport(13526, EnumClass.RptFileTypeEnum.STANDARDREPORT, True) = True Then

                ' The clock time, a random 0–999 and the terminal id go into the name to keep
                ' concurrent runs from picking the same temp table.
                mTxnTempTable = "#TmpMonthGLTrnTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                gTempTable = "select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator " & _
                                    " into " & mTxnTempTable & " from " & mTrnTableName & " where a.trndate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'"

                ' This first copy holds only the GL account's own postings, after the credit/debit
                ' filter. They must be active (status 0), authorised, have fritransindicator null
                ' or 0, and have type below 26.
                gTempTable = gTempTable & "and a.acno=" & GLAcNo & gAcCrDrWhere & " and a.status=0 and a.authorised=1 and isnull(a.fritransindicator,0)=0 " & gBranchCodeWhere & " and a.type < 26 "
                ExecuteQuery(gTempTable, False, 180)

                gTxnTempTable = "#TmpMonthTrnTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                gTempTable = "select amount,acno,trndate,status,authorised,actype,operator,supervisor,crdr,type," & _
                                    "tdbatchnumber,scrollid,branchcode,transactioncode,fritransindicator " & _
                                    " into " & gTxnTempTable & " from " & mTrnTableName & " where a.trndate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'"

                ' The second copy uses the same filters but no account or credit/debit condition,
                ' so it holds every leg of each voucher.
                gTempTable = gTempTable & " and a.status=0 and a.authorised=1 and isnull(a.fritransindicator,0)=0 " & gBranchCodeWhere & " and a.type < 26 "
                ExecuteQuery(gTempTable, False, 180)

                ' Legs are matched to a GL posting by batch, scroll, date and branch. The GL
                ' account itself and branch 9991 are dropped. Account type 1 shows the row's own
                ' account and name, and other types show the type's GL account. distinct matters
                ' because two GL postings in one voucher would otherwise list each counter-leg
                ' twice.
                mStrSql = " select distinct t.tdbatchnumber,t.scrollid,case t.actype when 1 then t.acno else at.glaccountnumber end acno,t.trndate,t.branchcode," & _
                        "case when t.crdr < 4 then 'Cr' when t.crdr > 3 then 'Dr' end CrDr,t.amount,ou.alphacode opr,su.alphacode spr, " & _
                        " case t.actype when 1 then trnacno.name else actypeacno.name end acname " & _
                        " from " & gTxnTempTable & " t left outer join users ou on t.operator = ou.code " & _
                        " left outer join users su on t.supervisor = su.code " & _
                        " inner join accounttype at on t.actype = at.code  " & _
                        " left outer join accounts trnacno on t.acno = trnacno.acno " & _
                        " left outer join accounts actypeacno on actypeacno.acno = at.glaccountnumber," & mTxnTempTable & " temp " & _
                        " where t.tdbatchnumber = temp.tdbatchnumber and t.scrollid = temp.scrollid  and t.acno <> " & GLAcNo & _
                        " and t.type < 26 and isnull(t.fritransindicator,0)=0  " & _
                        " and t.status=0 and t.authorised=1 and t.trndate = temp.trndate " & _
                        " and t.branchcode = temp.branchcode and t.branchcode <> 9991 " & _
                        " order by t.trndate "

            Else
                blndata = False
                Return Nothing
            End If

            mDtTable = OpenDataTable(mStrSql, "", True)
            AddToLog("GetInterBranchGLRep", mStrSql)
            ' An empty result is reported through blndata instead of an empty report.
            If mDtTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The query columns must match the first table defined in the template.
            mCrystalReport.m_Report.Database.Tables(0).SetDataSource(mDtTable)

            ' Errors setting header objects are swallowed, so a template lacking one of these
            ' objects still returns its data.
            Try
                CType(mCrystalReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(mCrystalReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Inter Branch GL (" & GLAcNo & ") Report For " & mStartDate.ToString("dd/MM/yyyy") & " to" & " " & mEndDate.ToString("dd/MM/yyyy") & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(mCrystalReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                ' The numeric option is written as the formula's text.
                mCrystalReport.m_Report.DataDefinition.FormulaFields("SummDetail").Text = SummDetail
            Catch ex As Exception

            End Try

            blndata = True
            Return mCrystalReport.m_Report

        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError with the method and module names and
            ' rethrown.
            Throw LANVOVEXError(ex, "GetInterBranchGLRep", g_modName, True)
        Finally
            ' Clearing the locals does not affect the report already returned, since the caller
            ' holds its own reference to m_Report.
            mDtTable = Nothing
            mCrystalReport = Nothing
        End Try
    End Function

End Class
