' Builds a Crystal credit commitment report for one branch's accounts within an inclusive account
' type range, with each row's limit, guarantee, interest rate and balance as of toDate. The
' regulatory capital figure is read first because it is embedded as a constant column in the
' query. The report template is loaded through clsCallReport. The query result then becomes the
' report's first table, and the header text objects are filled in. If the template does not load,
' Nothing is returned and blnData is left unchanged.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports iCBSReport
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports System.Text
Imports LanvovexCKBarcode128
Partial Public Class ClsReport2
    Inherits clsCommon

    Function GetCreditCommitmentReport(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal PTAcType As Integer,
         ByVal fromDate As Date, ByVal toDate As Date, ByVal pIncludeClosedAc As Short, ByVal mworkingdate As Date,
         ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSQL As New StringBuilder
        Dim StrFilter As String = ""
        Dim DT As DataTable
        Dim mcallReport As clsCallReport
        Dim mRegulatoryCapital As Object
        mcallReport = New clsCallReport
        Try

            ' Takes the amount of the earliest-entered row with status 0. A null, blank, zero or
            ' negative value gives 0, so "-5" becomes 0 and "150000" becomes 150000D.
            mRegulatoryCapital = ExecuteScalar(" select top 1 isnull(amount,0) from RegulatoryCapital  where status=0 order by entrydate ", True)
            If Val(mRegulatoryCapital & "") > 0 Then
                mRegulatoryCapital = CDec(mRegulatoryCapital)
            Else
                mRegulatoryCapital = 0
            End If

            If (mcallReport.GetReport(13741, EnumClass.RptFileTypeEnum.CrystalReport, True)) = True Then
                StrSQL.Append("select c.code,a.acno,c.name,Presidents.Code as Presidentcode,Presidents.Name as PresidentName,Presidents.FatherName as PresidentFatherName,")
                StrSQL.Append(" VisePresidents.Code as VisePresidentcode,VisePresidents.Name as VisePresidentName,VisePresidents.FatherName as VisePresidentFatherName,")
                StrSQL.Append(" c.RegistrationNo,c.RegistrationDate,at.AlphaCode as AcTypeAlpha,at.BaseType,la.amount as limitamount,a.CurrencyCode,la.sanctiondate,la.Renewaldate as Renewaldate,la.effectivedate,la.DrawingPower,")
                StrSQL.Append(" BG.amount as BGAmount,BG.issuedate as BGissuedate,BG.ExpiryDate as BGExpiryDate,BG.effectivedate as BGEffectivedate, ")
                ' Picks the rate type 2 row with the highest auto among those starting on or
                ' before toDate. If there is none, IntRate is null.
                StrSQL.Append(" (select ir.rate1 from IntRateMaster ir where ir.acno=a.Acno and ir.auto=(select max(ir1.auto) from intratemaster ir1 where ir1.Acno=ir.Acno and ir1.ratetype=2 and ir1.startingdate <= '" & GetDateStringForSQL(toDate, False) & "')) as IntRate,")
                ' The balance falls back in order. It is the closing balance on toDate if one
                ' exists, otherwise the opening balance of the first later dated row, otherwise
                ' the current clear balance from AccountMaster.
                StrSQL.Append(" isnull((select closingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate='" & GetDateStringForSQL(toDate, False) & "'), isnull((select top 1 openingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate>'" & GetDateStringForSQL(toDate, False) & "' order by trndate),am.clearbalance))  as clearbalance,")
                StrSQL.Append(" cur.notrate as notrate,am.TODDate,cast('" & GetDateStringForSQL(fromDate, False) & "' as date) as FromDate,cast('" & GetDateStringForSQL(toDate, False) & "' as date) as ToDate,cast('" & GetDateStringForSQL(mworkingdate, False) & "' as date) as WorkingDate,cast(" & mRegulatoryCapital & " as money) as RegulatoryCapital ")
                StrSQL.Append(" from Accounttype at, AccountMaster am,Currency cur, Accounts a ")
                ' Only limits with a null or zero Todatint that were sanctioned by toDate and
                ' renew on or after it are counted. They are summed per account, keeping the
                ' earliest sanction and effective dates and the latest renewal date.
                StrSQL.Append(" left outer join (select acno,sum(amount) as amount,min(sanctiondate) as sanctiondate,max(RenewalDate) as RenewalDate,sum(DrawingPower) DrawingPower,min(effectivedate) effectivedate from limitaccount where " & GetIsNullForSQL() & "(Todatint,0)=0 and SanctionDate<='" & GetDateStringForSQL(toDate, False) & "' and RenewalDate>='" & GetDateStringForSQL(toDate, False) & "' group by acno) la on la.acno=a.AcNo")
                ' Guarantees whose status is not 9 and that have not expired before toDate are
                ' summed per account. Accounts with neither a limit nor a guarantee still appear,
                ' with null amounts.
                StrSQL.Append(" left outer join (select acno,sum(amount) as amount,min(issuedate) as issuedate,max(ExpiryDate) as ExpiryDate,min(effectivedate) effectivedate from guaranteeissue where " & GetIsNullForSQL() & "(status,0)<>9 and ExpiryDate>='" & GetDateStringForSQL(toDate, False) & "' group by acno) BG on BG.acno=a.AcNo")
                StrSQL.Append(" , customer c")
                ' ChmName and secName hold customer codes as text, so the code is cast to varchar
                ' for the match. A non-matching value yields null president fields.
                StrSQL.Append(" left outer join (select code,name,FatherName from customer) Presidents on c.ChmName=cast(Presidents.Code as varchar)")
                StrSQL.Append(" left outer join (select code,name,FatherName from customer) VisePresidents on c.secName=cast(VisePresidents.Code as varchar)")
                StrSQL.Append(" where a.CustomerNumber=c.code and a.Actype=at.code and a.CurrencyCode=at.CurrencyCode and am.acno=a.acno")
                StrSQL.Append(" and a.openingdate <= '" & GetDateStringForSQL(toDate, False) & "'")

                ' Status 9 marks a closed account. With the flag set, a closed account is kept
                ' only if its closing date is on or after fromDate.
                If pIncludeClosedAc = 1 Then
                    StrSQL.Append(" and (a.status <> 9 or (a.status = 9 and a.closingdate >='" & GetDateStringForSQL(fromDate, False) & "')) ")
                Else
                    StrSQL.Append(" and a.status <> 9 ")
                End If

                StrSQL.Append(" and a.currencycode=cur.code and a.BaseType in (4,5,12) ")

                ' The branch and type bounds are concatenated as numbers. The between range is
                ' inclusive, so types 10 to 12 include 10, 11 and 12.
                StrSQL.Append(" and a.branchcode = " & mbranchcode & " and " & " a.actype between " & pFAcType & " and " & PTAcType)
                StrSQL.Append(" order by a.acno ")
                AddToLog("GetCreditCommitmentReport", StrSQL.ToString)
                DT = OpenDataTable(StrSQL.ToString, "", True)
                ' With no rows, the loaded template is closed before returning, so the caller gets
                ' Nothing with blnData False.
                If DT.Rows.Count = 0 Then mcallReport.m_Report.Close() : blnData = False : Return Nothing
                mcallReport.m_Report.Database.Tables(0).SetDataSource(DT)

                CType(mcallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBankName
                ' Dates are formatted day first regardless of the current culture.
                CType(mcallReport.m_Report.ReportDefinition.ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Credit Commitment Report for period of " & fromDate.ToString("dd/MM/yyyy") & " and " & toDate.ToString("dd/MM/yyyy") & " AS on " & mworkingdate.ToString("dd/MM/yyyy")
                CType(mcallReport.m_Report.ReportDefinition.ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(mcallReport.m_Report.ReportDefinition.ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                GetCreditCommitmentReport = mcallReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' The template is closed on any failure, and the exception is rethrown wrapped with
            ' this method's name.
            mcallReport.m_Report.Close()
            Throw LANVOVEXError(ex, "GetCreditCommitmentReport", g_modName, True)
        Finally
            StrSQL = Nothing : DT = Nothing
        End Try
    End Function

End Class
