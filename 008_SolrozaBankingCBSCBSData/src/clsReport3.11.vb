' Builds two Crystal Reports over non-performing asset data: a per-account NPA summary with
' provisions, security, limits and overdue interest, and a customer list of NPA, death or
' insolvency marks or unmarks. Both functions follow the same path. They build a branch filter,
' load a report template through clsCallReport.GetReport, compose a SQL string and fill a
' DataTable with OpenDataTable, then log the SQL. They then bind the table to the report's first
' table and set header and footer text objects. When the query returns no rows, blndata becomes
' False and Nothing is returned. Any exception is rethrown as the result of LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions.clsMasters
Imports Solroza.Banking.CBS.Functions.Enums
Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Generic
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport3
	Inherits clsCommon

#Region "NPA Summary"
    ''' <summary>
    ''' Returns the loaded report with blndata True, or Nothing with blndata False when no account
    ''' qualifies. The branch range arguments are read only when mBranchCode equals HOBRANCHCODE.
    ''' </summary>
    Public Function GetNPASummary(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mlngStBranch As Integer = 0, Optional ByVal mlngEnBranch As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tmpdt As DataTable = New DataTable
        Dim clsRepObj1 As New clsCallReport
        Dim mStrsql, mstrCondbranch As String
        mStrsql = ""
        Try
            ' The head office branch code selects a range of branches and any other code selects
            ' just that branch. For example, HOBRANCHCODE with a range of 1 to 5 gives " and
            ' s.branchcode between 1 and 5". Because both range bounds default to 0, a head office
            ' call that omits them filters on branch 0 only.
            If mBranchCode = HOBRANCHCODE Then
                mstrCondbranch = " and s.branchcode between " & mlngStBranch & " and " & mlngEnBranch
            Else
                mstrCondbranch = " and s.branchcode = " & mBranchCode
            End If
            ' Template 268 is loaded for PDF output. The query and binding run only when GetReport
            ' returns True.
            If clsRepObj1.GetReport(268, RptFileTypeEnum.Pdf, True) Then
                If DBType = DataBaseTypeEnum.Oracle Then

                    ' Oracle dialect. amtProv sums active provisions (status 1) whose npanature is
                    ' 2, and intProv sums the other active provisions. secvalue and limit total
                    ' limitaccount rows whose status is not 9. odint is the unpaid part of the
                    ' latest interest row, with nulls read as 0: amount 1000, received 300,
                    ' reversed 50 and waived 0 give 650. RowNum = 1 keeps a single row when
                    ' several rows share the latest date. An account with a null NPACode joins
                    ' npaparameter code 1. Only base types 4 and 5 are included, and currency
                    ' codes are compared case-insensitively.
                    mStrsql = " select am.Acno, NpaCode,n.classification as npadesc, s.Actype, s.basetype,t.accountname, " & _
                                " Customernumber, Name, Openingdate, Ledger, clearbalance,NPADate,t.alphacode, " & _
                                " n.amtprorateloan,n.intprorateloan,n.amtprorateadvance,n.intprorateadvance, " & _
                                " (select sum(netamount) from npaprovisionmaster where status =1 " & _
                                " and npanature =2 and acno = am.acno) as amtProv, " & _
                                " (select sum(netamount) from npaprovisionmaster where status =1 " & _
                                " and npanature <>2 and acno = am.acno) as intProv, " & _
                                " (select sum(stockvalue) from limitaccount where am.acno = acno and nvl(status,0) <>9) as secvalue, " & _
                                " (select sum(amount) from limitaccount where am.acno = acno and nvl(status,0) <>9) as limit, " & _
                                " (select nvl(amount,0) - (nvl(amountrec,0) + nvl(reverseamount,0) + nvl(waiveamount,0)) " & _
                                " from interestmaster where acno = s.acno and nvl(status,0) <>9 " & _
                                " and intapplydate =(select max(intapplydate) from interestmaster where acno = s.acno and nvl(status,0) <>9 ) And RowNum = 1) as odint" & _
                                " from accountmaster am,accounttype t,accounts s,npaparameter n " & _
                                " Where s.AcType = t.Code And UPPER(s.CurrencyCode)=UPPER(t.CurrencyCode) And am.acno = s.acno" & _
                                " And nvl(am.NPACode, 1) = n.Code " & _
                                " and n.status =1 and s.basetype in(4,5) and nvl(s.status,0) <> 9 and npacalculationdate = (select max(npacalculationdate) from accounttype) " & _
                                mstrCondbranch & _
                                " order by am.acno "
                Else
                    ' SQL Server dialect of the same query. It uses isNull, and "top 1 ... order
                    ' by intapplydate desc" picks the latest interest row. Currency codes are
                    ' compared directly, not through UPPER.
                    mStrsql = " select am.Acno, NpaCode,n.classification as npadesc, s.Actype, s.basetype,t.accountname, " & _
                                " Customernumber, Name, Openingdate, Ledger, clearbalance,NPADate,t.alphacode, " & _
                                " n.amtprorateloan,n.intprorateloan,n.amtprorateadvance,n.intprorateadvance, " & _
                                " (select sum(netamount) from npaprovisionmaster where status =1 " & _
                                " and npanature =2 and acno = am.acno) as amtProv, " & _
                                " (select sum(netamount) from npaprovisionmaster where status =1 " & _
                                " and npanature <>2 and acno = am.acno) as intProv, " & _
                                " (select sum(stockvalue) from limitaccount where am.acno = acno and isNull(status,0) <>9) as secvalue, " & _
                                " (select sum(amount) from limitaccount where am.acno = acno and isNull(status,0) <>9) as limit, " & _
                                " (select top 1 isnull(amount,0) - (isnull(amountrec,0) + isnull(reverseamount,0) + isnull(waiveamount,0)) " & _
                                " from interestmaster where acno = s.acno and isnull(status,0) <>9 " & _
                                " order by intapplydate desc) as odint" & _
                                " from accountmaster am,accounttype t,accounts s,npaparameter n " & _
                                " Where s.AcType = t.Code And s.CurrencyCode=t.CurrencyCode And am.acno = s.acno" & _
                                " And IsNull(am.NPACode, 1) = n.Code " & _
                                " and n.status =1 and s.basetype in(4,5) and IsNull(s.status,0) <> 9 and npacalculationdate = (select max(npacalculationdate) from accounttype) " & _
                                mstrCondbranch & _
                                " order by am.acno "

                End If

                ' The SQL is logged only after OpenDataTable returns, so a query that throws goes
                ' straight to the outer Catch without a log entry.
                tmpdt = OpenDataTable(mStrsql, "", True)
                AddToLog("GetNPASummary", mStrsql)
                ' On an empty result the report is closed and disposed before Nothing is returned,
                ' so no open document is left behind.
                If tmpdt.Rows.Count <= 0 Then
                    blndata = False
                    clsRepObj1.m_Report.Close()
                    clsRepObj1.m_Report.Dispose()
                    Return Nothing
                Else
                    clsRepObj1.m_Report.Database.Tables(0).SetDataSource(tmpdt)
                    ' Failures while setting the text objects are swallowed, so a template that
                    ' lacks one of these named objects still returns with its data bound. Any
                    ' assignments after the failing one are skipped.
                    Try

                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Summary Report "
                        ' The footer shows the working date that was passed in, together with the
                        ' machine's current time of day.
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid


                    Catch ex As Exception

                    End Try
                End If
            Else

            End If
            blndata = True
            Return clsRepObj1.m_Report
        Catch exp As Exception
            ' Errors are passed to LANVOVEXError with this method's name and g_modName, and its result
            ' is thrown.
            Throw LANVOVEXError(exp, "GetNPASummary", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' mProgID chooses the mode: 10017 uses NPA dates and codes, 79357 uses death history, and any
    ''' other value uses insolvency history. An mUnMark of 0 lists marks, and any other value lists
    ''' unmarks. When mFDate or mTdate is omitted, it is DateTime.MinValue. The result contract is
    ''' the same as GetNPASummary.
    ''' </summary>
    Public Function GetNPACustList(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mlngStBranch As Integer = 0, Optional ByVal mlngEnBranch As Integer = 0, Optional ByVal mProgID As Integer = 10017, Optional ByVal mFDate As Date = Nothing, Optional ByVal mTdate As Date = Nothing, Optional ByVal mUnMark As Int16 = 0, Optional ByVal mRepTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tmpdt As DataTable = New DataTable
        Dim clsRepObj1 As New clsCallReport
        Dim mStrsql, mstrCondbranch As String
        Try
            If mBranchCode = HOBRANCHCODE Then
                mstrCondbranch = " and s.branchcode between " & mlngStBranch & " and " & mlngEnBranch
            Else
                mstrCondbranch = " and s.branchcode = " & mBranchCode
            End If
            ' Template 269 serves all six mode combinations. The report can tell the modes apart
            ' through the mProgID column, and in unmark mode also through the UnMark column, both
            ' selected into the data.
            If clsRepObj1.GetReport(269, RptFileTypeEnum.Pdf, True) Then
                If mUnMark = 0 Then

                    ' Mark query. CustDate is NpAdate, Deathdate or Insolventdate. The filter
                    ' requires npacode > 1, death = 1 or Insolvent = 1 respectively, and CustDate
                    ' must lie within mFDate and mTdate. For example, with mProgID 79357 it joins
                    ' CustomerDeathHistory on customer and branch and reads Remarks from it. Every
                    ' matching history row is repeated once for each of the customer's accounts.
                    ' For NPA, npaparameter is left-joined, so an unmatched code still lists with
                    ' a null NpaDesc. The sub-code description matches nulls as 0 and -1 on both
                    ' sides.
                    mStrsql = "" & _
                        " select " & mProgID & " as mProgID,c.BaseType, " & _
                        IIf(mProgID = 10017, " c.NpAdate ", IIf(mProgID = 79357, " c.Deathdate ", " C.Insolventdate ")) & " as CustDate, " & _
                        " C.CODE,C.Name , c.ShortName," & _
                        " ResAddress1,ResAddress2, ResAddress3,ResCity,ResPin, ResPhone1,ResPhone2,ResFax, " & _
                        " office, officeAddress1,officeAddress2, officeAddress3,offCity,offPin," & _
                        " offPhone1,offPhone2,offFax,  " & _
                        " " & GetIsNullForSQL() & "(s.Status,0) as Status ," & _
                        "m.Clearbalance,S.ACNO ," & _
                        "" & GetIsNullForSQL() & "(m.npacode,0) as npacode ," & _
                        " (select  " & GetIsNullForSQL() & "(l.Name,'') from	NPASubCodeMst l where " & GetIsNullForSQL() & "(l.NpaCode,0) = " & GetIsNullForSQL() & "(m.npacode,0) and  " & GetIsNullForSQL() & "(l.NpaSubCode,-1) = " & GetIsNullForSQL() & "(m.NpaSubCode,-1) ) as NpaSubCodeDescr  , " & _
                        IIf(mProgID = 10017, " n.classification ", "''") & " as NpaDesc," & _
                        IIf(mProgID = 10017, " ' ' ", IIf(mProgID = 79357, " Ch.Remarks ", " ch.InsolventRemarks ")) & " as Remarks " & _
                        " from customer C inner join ACCOUNTS S on c.code = s.customernumber " & _
                        " inner join ACCOUNTMASTER M on s.branchcode = m.branchcode and s.acno = m.acno " & _
                        "  " & IIf(mProgID = 10017, " ", IIf(mProgID = 79357, " inner join CustomerDeathHistory CH on CH.custno = c.code and ch.branchcode =c.branchcode ", " inner join CustomerInsolventHistory CH on CH.custno = c.code and ch.branchcode =c.branchcode ")) & " " & _
                        " " & IIf(mProgID = 10017, "left outer join npaparameter n on m.npacode = n.code   ", "") & " " & _
                        " where c.code between " & mlngStCustNo & " And " & mlngEnCustNo & " " & mstrCondbranch & " and " & _
                        " " & IIf(mProgID = 10017, " m.npacode > 1 ", (IIf(mProgID = 79357, GetIsNullForSQL() & "(c.death,0) = 1 ", GetIsNullForSQL() & "(c.Insolvent, 0) = 1 "))) & " and " & _
                        IIf(mProgID = 10017, " c.NpAdate ", IIf(mProgID = 79357, " c.Deathdate ", " C.Insolventdate ")) & " between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "'  " & _
                        " and " & GetIsNullForSQL() & "(s.status,0) <> 9 " & _
                        " order by c.code, s.acno "

                Else


                    ' Unmark query. For NPA, only NpARevdate in range is required. For death or
                    ' insolvency, only history rows with MarkInd = 2 and EntryDate in range are
                    ' kept. The customer's current death or insolvency flag is not tested, so a
                    ' customer who was later marked again still appears.
                    mStrsql = "" & _
                    "select " & mUnMark & " as UnMark ," & mProgID & " as mProgID,c.BaseType, " & _
                        IIf(mProgID = 10017, "c.NpARevdate", "Ch.EntryDate") & " as CustDate, " & _
                        " C.CODE,C.Name , c.ShortName," & _
                        " ResAddress1,ResAddress2, ResAddress3,ResCity,ResPin, ResPhone1,ResPhone2,ResFax, " & _
                        " office, officeAddress1,officeAddress2, officeAddress3,offCity,offPin," & _
                        " offPhone1,offPhone2,offFax,  " & _
                        " " & GetIsNullForSQL() & "(s.Status,0) as Status ," & _
                        "m.Clearbalance,S.ACNO ," & _
                        "" & GetIsNullForSQL() & "(m.npacode,0) as npacode ," & _
                        " (select  " & GetIsNullForSQL() & "(l.Name,'') from	NPASubCodeMst l where " & GetIsNullForSQL() & "(l.NpaCode,0) = " & GetIsNullForSQL() & "(m.npacode,0) and  " & GetIsNullForSQL() & "(l.NpaSubCode,-1) = " & GetIsNullForSQL() & "(m.NpaSubCode,-1) ) as NpaSubCodeDescr , " & _
                        IIf(mProgID = 10017, " n.classification ", "''") & " as NpaDesc," & _
                        IIf(mProgID = 10017, " ' ' ", IIf(mProgID = 79357, " Ch.Remarks ", " ch.InsolventRemarks ")) & " as Remarks " & _
                        " from customer C inner join ACCOUNTS S on c.code = s.customernumber " & _
                        " inner join ACCOUNTMASTER M on s.branchcode = m.branchcode and s.acno = m.acno " & _
                        " " & IIf(mProgID = 10017, " ", IIf(mProgID = 79357, " inner join  CustomerDeathHistory CH on CH.custno = c.code and ch.branchcode =c.branchcode ", " inner join  CustomerInsolventHistory CH on CH.custno = c.code and ch.branchcode =c.branchcode ")) & "  " & _
                        " " & IIf(mProgID = 10017, "left outer join npaparameter n on m.npacode = n.code  ", "") & " " & _
                        " where c.code between " & mlngStCustNo & " And " & mlngEnCustNo & " " & mstrCondbranch & " " & _
                        " " & IIf(mProgID = 10017, " and c.NpARevdate ", " and ch.MarkInd = 2 and Ch.EntryDate ") & "  between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "' " & _
                        " and " & GetIsNullForSQL() & "(s.status,0) <> 9 " & _
                        " order by c.code, s.acno "

                End If
                tmpdt = OpenDataTable(mStrsql, "", True)
                AddToLog("GetNPACustList", mStrsql)
                ' Returns without binding anything. blndata tells the caller to skip display.
                If tmpdt.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                Else
                    clsRepObj1.m_Report.Database.Tables(0).SetDataSource(tmpdt)
                    Try
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title is built from the mode. With mProgID 10017, mUnMark 0 and
                        ' customers 100 to 200, it starts " NPA Customer  Mark  List Report For
                        ' Customer No Between 100 And 200 :: Date Between ", followed by both
                        ' dates as dd/MM/yyyy.
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(mProgID = 10017, " NPA ", IIf(mProgID = 79357, " DEATH ", " INSOLVENT ")) & "Customer " & IIf(mUnMark = 0, " Mark ", " UnMark ") & " List Report For Customer No Between " & mlngStCustNo & " And " & mlngEnCustNo & " :: Date Between " & mFDate.ToString("dd/MM/yyyy") & " and " & mTdate.ToString("dd/MM/yyyy")
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(clsRepObj1.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch ex As Exception

                    End Try
                End If
            Else

            End If
            ' Reached both after binding and when GetReport returns False, so blndata is True on
            ' both paths.
            blndata = True
            Return clsRepObj1.m_Report
        Catch exp As Exception
            ' The same wrapping as GetNPASummary, tagged with this method's name.
            Throw LANVOVEXError(exp, "GetNPACustList", g_modName, True)
        End Try
    End Function
#End Region
End Class
