' Builds two Crystal Reports documents for loans whose loandetails row is flagged as consortium:
' one lists each account with its partner-bank details and one lists meetings held on those loans.
' Each method builds a query that joins loandetails, accounts and a detail table, filtered by an
' inclusive account-number range and a date range, then runs it. If rows come back, it loads a
' numbered report definition, fills four header text objects, binds the table and returns the
' document. blnData tells the caller whether rows were found, and any error is wrapped and
' rethrown.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports VB = Microsoft.VisualBasic

Partial Public Class clsReport4
    Inherits clsCommon

    Public Function GetConsortiumLoanDtl(ByRef blnData As Boolean, mStDate As Date, mEndDate As Date, pBranchcode As Integer, mFromAcno As Double, mToAcno As Double, mWorkingDate As Date, mUserId As String, mTerminalId As Integer, Optional ByVal mNotDispzeroBal As Boolean = False, Optional ByVal pNPAAcOnly As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQLQuery As String
        Dim RsTemp As DataTable
        Dim m_Report As New clsCallReport
        Try
            ' The outer join keeps consortium accounts that have no partner-bank rows, with the
            ' bank columns null, and gives one row per live partner-bank row, so an account with
            ' three partner banks prints three times. OwnLoan sums drawingpower over limit rows
            ' whose status is not 9: rows of 500000 and 300000 give 800000, and no rows give null.
            ' A null isconsortium counts as 0, so the account is left out. The date range applies
            ' to the account opening date, and both BETWEEN bounds are inclusive.
            mSQLQuery = " select a.acno,a.name,a.openingdate,c.Bankname,c.address1,c.address2,c.city,c.pincode,c.contactperson,c.emailid,c.contactNo,c.loangiven " & _
                        ",l.TotalLoanAmt, (select sum(drawingpower) from limitaccount where acno =a.acno and status <> 9 group by acno) as OwnLoan " & _
                        " from loandetails l,accounts a left outer join ConsortiumLoanDtl c on a.acno=c.acno and c.status <> 9 " & _
                        " where a.status <> 9" & _
                        " and l.acno=a.acno and " & GetIsNullForSQL() & "(l.isconsortium,0)=1  and a.openingdate between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and a.acno between " & mFromAcno & " and " & mToAcno


            mSQLQuery = mSQLQuery & " order by a.acno"

            RsTemp = OpenDataTable(mSQLQuery, RsTemp, , True)

            ' An empty result returns Nothing with blnData False, so the caller must check blnData
            ' before using the return value.
            If RsTemp.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            Else
                ' If report definition 13534 cannot be loaded, Nothing is returned but blnData
                ' keeps whatever value the caller passed in.
                If m_Report.GetReport(13534, EnumClass.RptFileTypeEnum.edmsrpt, True) = True Then
                    ' Any failure while setting the header text is ignored, so the report is still
                    ' bound and returned.
                    Try
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Consortium Loan Details Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & VB.Today.ToString("dd/MM/yyyy")
                    Catch ex As Exception

                    End Try
                Else
                    Return Nothing
                End If
                ' The query columns feed the report's first table, so its field names must match
                ' the selected column names.
                m_Report.m_Report.Database.Tables(0).SetDataSource(RsTemp)
                blnData = True
                GetConsortiumLoanDtl = m_Report.m_Report
                ' Clearing the locals does not affect the returned document, because the function
                ' result still refers to it.
                RsTemp = Nothing
                m_Report = Nothing
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetConsortiumLoanDtl", g_modName, True)
        End Try
    End Function
    Public Function GetConsortiumLoanMeetingDtl(ByRef blnData As Boolean, mStDate As Date, mEndDate As Date, pBranchcode As Integer, mFromAcno As Double, mToAcno As Double, mWorkingDate As Date, mUserId As String, mTerminalId As Integer, Optional ByVal mNotDispzeroBal As Boolean = False, Optional ByVal pNPAAcOnly As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQLQuery As String
        Dim RsTemp As DataTable
        Dim m_Report As New clsCallReport
        Try
            ' Because the WHERE clause tests M.Meetingdate, accounts with no meeting rows fail the
            ' date range and drop out, so only accounts with a meeting in the period appear. Rows
            ' are sorted by meeting date rather than by account.
            mSQLQuery = " select a.acno,a.name,a.openingdate,m.Meetingdate,m.Meetingby,m.remarks,m.nextmeetingdate" & _
                        ",l.TotalLoanAmt, (select sum(drawingpower) from limitaccount where acno =a.acno and status <> 9 group by acno) as OwnLoan " & _
                        " from loandetails l,accounts a left outer join ConsortiumMeetingDtl m on a.acno=m.acno " & _
                        " where a.status <> 9 and l.acno=a.acno and " & GetIsNullForSQL() & "(l.isconsortium,0)=1 " & _
                        " and M.Meetingdate between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and a.acno between " & mFromAcno & " and " & mToAcno


            mSQLQuery = mSQLQuery & " order by m.meetingdate "

            RsTemp = OpenDataTable(mSQLQuery, RsTemp, , True)

            ' Same contract as the first report: when no rows come back, blnData is False and the
            ' result is Nothing.
            If RsTemp.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            Else
                ' Report definition 13535 is used here. If it fails to load, Nothing is returned
                ' and blnData is left untouched.
                If m_Report.GetReport(13535, EnumClass.RptFileTypeEnum.edmsrpt, True) = True Then
                    Try
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Consortium Loan Meeting Details Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                        CType(m_Report.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & VB.Today.ToString("dd/MM/yyyy")
                    Catch ex As Exception

                    End Try
                Else
                    Return Nothing
                End If
                m_Report.m_Report.Database.Tables(0).SetDataSource(RsTemp)
                blnData = True
                GetConsortiumLoanMeetingDtl = m_Report.m_Report
                RsTemp = Nothing
                m_Report = Nothing
            End If

        Catch ex As Exception
            ' The error is rethrown with this method's name so the caller can tell which report
            ' failed.
            Throw basGen.LANVOVEXError(ex, "GetConsortiumLoanMeetingDtl", g_modName, True)
        End Try
    End Function
End Class
