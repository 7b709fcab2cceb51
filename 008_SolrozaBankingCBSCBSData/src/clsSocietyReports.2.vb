' Builds Crystal Reports documents for society reports from SQL run through OpenDataTable. Each
' public method assembles a query, often with separate text for SQL Server and Oracle, and loads
' the result into a DataTable. Some methods then fill derived columns row by row. The table is
' bound to the report fetched by clsCallReport.GetReport, and the branch header and title text
' objects are set. Every public method returns objCall.m_Report whether or not rows came back and
' sets the ByRef blnData flag to say whether the table had rows, so callers should check blnData
' before showing the report.
Option Explicit On
Imports System.Data.OracleClient
Imports System.Web
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic
Imports VstlCKBarcode128

Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Builds the period-wise deposit summary from dt, a table of slab limits with a Fromrange
    ''' value, a Period unit and a bound in column 0. dt1 keeps the values as given for the row
    ''' labels, while dt's Fromrange is converted to days in place. Because DataTable is a reference
    ''' type, that conversion is also visible in the caller's table after the call.
    ''' </summary>
    Public Function GetDCBPeriodWiseDeposit(ByRef blnData As Boolean, ByVal dt As dataTable, ByVal mworkingdate As DateTime, ByVal mactype As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport
        Dim dt1 As New dataTable
        ' The copy is taken before conversion so labels such as 6 Month show the units as entered
        ' rather than day counts.
        dt1 = dt.Copy
        Try
            Dim mSql As String
            If dt.Rows.Count > 0 Then
                Dim I As Integer
                For I = 0 To dt.Rows.Count - 1
                    ' Months become 30 days and years 360, matching the PeriodMonth * 30 +
                    ' perioddays term length used in the query, so 6 Month becomes 180 and 1 Year
                    ' becomes 360. Other Period values are left unchanged and so are compared as
                    ' if already in days.
                    If UCase(dt.Rows(I)("Period").ToString) = "MONTH" Then
                        dt.Rows(I)("Fromrange") = dt.Rows(I)("Fromrange") * 30

                    End If
                    If UCase(dt.Rows(I)("Period").ToString) = "YEAR" Then
                        dt.Rows(I)("Fromrange") = dt.Rows(I)("Fromrange") * 360

                    End If
                Next
            End If
            If dt.Rows.Count > 0 Then
                Dim I As Integer
                For I = 0 To dt.Rows.Count - 1
                    ' The first slab counts deposits from 0 up to and including its bound, and
                    ' each later slab counts terms above the previous bound up to its own. With
                    ' bounds 180 and 360 the slabs are 0 to 180 and above 180 up to 360 days, so
                    ' no deposit falls in two slabs. This needs the rows in ascending order. Recno
                    ' numbers the slabs from 1 so the report can keep that order.
                    If I = 0 Then

                        mSql = " Select  1 as  Recno, " & _
                            " count(*) as NoOfAc, sum(DepositAmount) as DepositAmount, " & _
                             "'period upto " & dt1.Rows(I)("fromRange") & " " & dt1.Rows(I)("Period") & "' as period " & _
                             " from depositmaster where status <> 9 " & _
                             "and (PeriodMonth * 30 + perioddays) between 0 and  " _
                              & dt.Rows(I)(0)

                    Else
                        mSql = mSql & _
                            "  Union ALL " & _
                            " Select " & CStr(I + 1) & " as  Recno, " & _
                            " count(*) as NoOfAc, sum(DepositAmount) as DepositAmount," & _
                             "'period from " & dt1.Rows(I - 1)("fromRange") & " " & dt1.Rows(I - 1)("Period") & " to " & dt1.Rows(I)("fromRange") & " " & dt1.Rows(I)("Period") & "' as period " & _
                             " from depositmaster where status <> 9 " & _
                             " and (PeriodMonth * 30 + perioddays) > " _
                             & dt.Rows(I - 1)(0) & " and (PeriodMonth * 30 + perioddays) <= " _
                              & dt.Rows(I)(0)
                    End If
                Next
            End If
            ' When dt had no rows, mSql is still Nothing, which compares equal to an empty string
            ' in Visual Basic. The query is then skipped and dt1 stays the empty copy, so blnData
            ' ends up False.
            If mSql <> "" Then
                dt1 = OpenDataTable(mSql, "", True)
            End If
            ' GetReport is only called, and the report only bound, when rows came back. Otherwise
            ' m_Report is returned without GetReport having been called on it.
            If dt1.Rows.Count > 0 Then
                If objCall.GetReport(CRPTID.RD_PERIODWISEDEPOSIT, RptFileTypeEnum.RPF, True) Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dt1)
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Period Wise Deposit Summary As On Date  " & mworkingdate.ToString("dd/MM/yyyy")
                End If
            End If

            GetDCBPeriodWiseDeposit = objCall.m_Report
            blnData = (dt1.Rows.Count > 0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPeriodWiseDeposit", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns SQL text that counts deposits and sums DepositAmount for terms of 0 to 360 days,
    ''' leaving out status 9. ID 1 gives one SELECT, and any other ID gives two identical SELECTs
    ''' joined by UNION ALL. The SQL Server text joins the label parts with + and the Oracle text
    ''' with ||.
    ''' </summary>
    Private Function GetAmount(ByVal test As DataTable, ByVal FSlab As Integer, ByVal SSlab As Integer, ByVal ID As Integer) As Double
        Dim mSql As String
        If ID = 1 Then
            If DBType = DataBaseTypeEnum.SQLSERVER Then

                mSql = " Select  count(*) as NoOfrec, sum(DepositAmount) as DepositAmount, " & _
                 "'Period ' + 0 + 'To' + 12 + 'Month' as Periodfrom depositmaster where status <> 9 " & _
                     "and (PeriodMonth * 30 + perioddays) between 0 and 360 "



            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                mSql = " Select  count(*) as NoOfrec, sum(DepositAmount) as DepositAmount, " & _
                "'Period ' || 0 || 'To' || 12 || 'Month' as Periodfrom depositmaster where status <> 9 " & _
                 "and (PeriodMonth * 30 + perioddays) between 0 and 360 "

            End If
        Else
            If DBType = DataBaseTypeEnum.SQLSERVER Then

                mSql = " Select  count(*) as NoOfrec, sum(DepositAmount) as DepositAmount, " & _
                 "'Period ' + 0 + 'To' + 12 + 'Month' as Periodfrom depositmaster where status <> 9 " & _
                     "and (PeriodMonth * 30 + perioddays) between 0 and 360 " & _
                     "  Union(ALL) " & _
                     " Select  count(*) as NoOfrec, sum(DepositAmount) as DepositAmount, " & _
                    "'Period ' + 0 + 'To' + 12 + 'Month' as Periodfrom depositmaster where status <> 9 " & _
                     "and (PeriodMonth * 30 + perioddays) between 0 and 360 "

            ElseIf DBType = DataBaseTypeEnum.ORACLE Then

                mSql = " Select  count(*) as NoOfrec, sum(DepositAmount) as DepositAmount, " & _
                "'Period ' || 0 || 'To' || 12 || 'Month' as Periodfrom depositmaster where status <> 9 " & _
                 "and (PeriodMonth * 30 + perioddays) between 0 and 360 " & _
                    "  Union ALL " & _
                    " Select  count(*) as NoOfrec, sum(DepositAmount) as DepositAmount, " & _
                    "'Period ' || 0 || 'To' || 12 || 'Month' as Periodfrom depositmaster where status <> 9 " & _
                     "and (PeriodMonth * 30 + perioddays) between 0 and 360 "
            End If

        End If

        Return mSql



    End Function


    ''' <summary>
    ''' Builds the recovery, advancement and balance statement for loan accounts. One query lists
    ''' every matching loan account, and then each row is filled one account at a time with
    ''' component amounts and advance or recovery figures for mFromDate to mToDate. This means one
    ''' to four extra lookups per account. mSummary decides whether Section3 is shown.
    ''' </summary>
    Public Function GetDCBComponenetList(ByRef blnData As Boolean, ByVal mFromDate As DateTime, ByVal mToDate As DateTime, ByVal mSummary As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As DateTime, ByVal mAcType As String, ByVal mAComp As String, ByVal mBComp As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objCall As New clsCallReport
        Dim test As New DataTable
        Dim test1 As New DataTable
        Dim test2 As New DataTable
        Dim test3 As New DataTable
        Dim test4 As New DataTable

        Try
            Dim mSql As String


            If DBType = DataBaseTypeEnum.SQLSERVER Then

                ' Only types with basetype 4 or 5 are selected, and mAcType is pasted in as it
                ' stands, so it must be a comma-separated list of type codes. overdue1 is read
                ' four times only to create the Acomp, Bcomp, Other and Recover columns that the
                ' loop below overwrites. A column keeps its overdue1 value when its lookup returns
                ' no rows or, for Acomp and Bcomp, when no component was named.
                mSql = " select am.acno as number," & _
                       " am. acno,ac.name,ac.actype,am.clearbalance, " & _
                       " dueprinciple,dueinterest,duecharges,recprinciple,recinterest ,reccharges," & _
                       " accountname, " & _
                       " alphacode," & _
                       " overdue1 as acomp,overdue1 as bcomp, " & _
                       " overdue1 as other, overdue1 as recover " & _
                       " from accountmaster am,loandetails ld , accounts ac ,accounttype t " & _
                       " where am.acno = ld.acno and ld.Acno=ac.Acno and " & _
                       " Ac.Acno =am.Acno and t.basetype in(4,5) and t.code in ( " _
                       & mAcType & " )  " & _
                       " and ac.actype = t.code and status <> 9  "
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then

                ' This is the same query for Oracle, where the alias number is double-quoted
                ' because NUMBER is a reserved word there.
                mSql = " select am.acno as ""number""," & _
                     " am. acno,ac.name,ac.actype,am.clearbalance, " & _
                     " dueprinciple,dueinterest,duecharges,recprinciple,recinterest ,reccharges," & _
                     " accountname, " & _
                     " alphacode," & _
                     " overdue1 as acomp,overdue1 as bcomp, " & _
                     " overdue1 as other, overdue1 as recover " & _
                     " from accountmaster am,loandetails ld , accounts ac ,accounttype t " & _
                     " where am.acno = ld.acno and ld.Acno=ac.Acno and " & _
                     " Ac.Acno =am.Acno and t.basetype in(4,5) and t.code in ( " _
                     & mAcType & " )  " & _
                     " and ac.actype = t.code and status <> 9  "

            End If
            ' test is the table later bound to the report, so the per-account values written into
            ' it below appear directly in the output.
            test = OpenDataTable(mSql, "", True)

            If test.Rows.Count > 0 Then
                Dim J As Integer
                For J = 0 To test.Rows.Count - 1
                    ' Component A is looked up only when one was named. The comp column of the
                    ' first row GetAmount returns becomes this account's Acomp.
                    If mAComp <> "" Then
                        test1 = GetAmount(test.Rows(J)("Acno"), mFromDate, mToDate, mAComp)

                        If test1.Rows.Count > 0 Then
                            test.Rows(J)("Acomp") = test1.Rows(0)("comp")

                        End If
                    End If
                    ' Component B follows the same rule as component A, writing into Bcomp.
                    If mBComp <> "" Then
                        test2 = GetAmount(test.Rows(J)("Acno"), mFromDate, mToDate, mBComp)

                        If test2.Rows.Count > 0 Then
                            test.Rows(J)("Bcomp") = test2.Rows(0)("comp")

                        End If
                    End If
                    ' GetAdvanceReconvery is called with 1 for the Other column and with 2 for the
                    ' Recover column, each time taking the Advance value of the first returned
                    ' row.
                    test3 = GetAdvanceReconvery(test.Rows(J)("Acno"), mFromDate, mToDate, 1)
                    If test3.Rows.Count > 0 Then
                        test.Rows(J)("Other") = test3.Rows(0)("Advance")

                    End If

                    test4 = GetAdvanceReconvery(test.Rows(J)("Acno"), mFromDate, mToDate, 2)
                    If test4.Rows.Count > 0 Then
                        test.Rows(J)("Recover") = test4.Rows(0)("Advance")

                    End If

                Next J
            End If

            If test.Rows.Count > 0 Then
                If objCall.GetReport(CRPTID.RD_DCBCOMPONENTWISE, RptFileTypeEnum.RPF, True) Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(test)
                    ' In summary mode Section3 is suppressed; otherwise it is shown.
                    If mSummary = False Then
                        objCall.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = False
                    Else
                        objCall.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = True
                    End If
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title shows the period from mFromDate to mToDate, each formatted by
                    ' GetDateStringForSQL and wrapped in single quotes.
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Recovery Advancement and Balance Statement during : '" & GetDateStringForSQL(mFromDate, False) & "' To '" & GetDateStringForSQL(mToDate, False) & "'"
                End If
            End If
            GetDCBComponenetList = objCall.m_Report
            blnData = (test.Rows.Count > 0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPurposeWiseRegister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds the rate-wise product report, where each row pairs an interest rate with a balance
    ''' and Product is their absolute product. reporttype 1 reads rates per account from
    ''' IntRateMaster. Any other reporttype combines AccountMaster accounts priced by their credit
    ''' rate pattern with deposits priced by their own InterestRate.
    ''' </summary>
    Public Function GetDCBRateWiseProduct(ByRef blnData As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As DateTime, ByVal mAcType As String, ByVal reporttype As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport
        Dim dt As New DataTable

        Try
            Dim mSql As String

            If reporttype = 1 Then
                ' RBal adds pending clearing and accumulated interest to the clear balance, but
                ' Product multiplies the rate by the clear balance alone. For example, rate 12 and
                ' clear balance -5000 give Product 60000. Rows are ordered by rate.
                mSql = " Select T.Code, T.AccountName as Account," & _
                                    "abs(i.Rate1) as IntRateDr, " & _
                                    "   (A.ClearBalance+A.pendingclg+A.Accumulatedint) as RBal," & _
                                    "abs(i.Rate1) * abs(A.ClearBalance) as Product " & _
                    " From AccountMaster A,AccountType T, Accounts ac, IntRateMaster i " & _
                    " Where A.Acno = Ac.acno and Ac.acno = i.acno and ac.AcType = T.Code " & _
                    " And T.code in (" & mAcType & " ) " & _
                    " order by i.rate1 "
            Else
                ' DBType 1 uses SQL Server style alias = expression syntax and the *= outer join.
                ' Accounts whose crpattern has no matching creditratepattern row therefore still
                ' appear, with a null rate and product.
                If DBType = 1 Then
                    mSql = " Select T.Code, T.AccountName as Account,  " & _
                        "  IntRateDr=abs(crp.rate1) , RBal= abs(c.Clearbalance),  " & _
                        "  Product= abs(crp.rate1)*abs(c.Clearbalance)   " & _
                        " From AccountType T,AccountMaster c  , Accounts A1, creditratepattern crp " & _
                        " Where A1.Actype = T.Code And c.acno = a1.acno and c.crpattern *= crp.code " & _
                        " and A1.status<>9  and T.code in (" & mAcType & " ) " & _
                        " union all " & _
                        " Select T.Code, T.AccountName as Account,  " & _
                        "  IntRateDr= abs(A.InterestRate) , RBal=(" & GetIsNullForSQL() & "(A.DepositAmount,0)-" & GetIsNullForSQL() & "(A.Partwithdrawal,0)) , " & _
                        "  Product= abs(A.InterestRate) * abs(" & GetIsNullForSQL() & "(A.DepositAmount,0)-" & GetIsNullForSQL() & "(A.Partwithdrawal,0)) " & _
                        " From DepositMaster A,AccountType T, Accounts A1 " & _
                        " Where A1.Actype = T.Code And A.Depositamount <>0  and A.acno = A1.acno  " & _
                        " and InterestRate<>0  And a.Status <> 9 and A1.status<>9  " & _
                        " and T.code in (" & mAcType & " ) "
                ElseIf DBType = 2 Then
                    ' DBType 2 builds the same union in Oracle syntax, with aliases after each
                    ' expression, the (+) outer join on crp.code, and NVL in place of
                    ' GetIsNullForSQL.
                    mSql = "  Select T.Code, T.AccountName as Account,    "
                    mSql = mSql & " abs(crp.rate1) as IntRateDr, abs(c.Clearbalance) as RBal,    "
                    mSql = mSql & "  abs(crp.rate1)*abs(c.Clearbalance) as Product    "
                    mSql = mSql & " From AccountType T,AccountMaster c  , Accounts A1, creditratepattern crp  "
                    mSql = mSql & " Where A1.Actype = T.Code And c.acno = a1.acno and c.crpattern = crp.code (+)  "
                    mSql = mSql & " and A1.status<>9   "
                    mSql = mSql & " and T.code in (" & mAcType & ")  "
                    mSql = mSql & " union all  "
                    mSql = mSql & " Select T.Code, T.AccountName as Account,    "
                    ' A null DepositAmount or Partwithdrawal counts as 0. For example, rate 7.5,
                    ' deposit 100000 and part withdrawal 20000 give RBal 80000 and Product 600000.
                    ' Deposits with zero amount or zero rate are excluded by the conditions below.
                    mSql = mSql & "  abs(A.InterestRate) as IntRateDr, ( NVL (A.DepositAmount,0)- NVL (A.Partwithdrawal,0)) as RBal ,   "
                    mSql = mSql & "  abs(A.InterestRate) * abs( NVL (A.DepositAmount,0)- NVL (A.Partwithdrawal,0)) as Product  "
                    mSql = mSql & " From DepositMaster A,AccountType T, Accounts A1  "
                    mSql = mSql & " Where A1.Actype = T.Code And A.Depositamount <>0  and A.acno = A1.acno   "
                    mSql = mSql & " and InterestRate<>0  And a.Status <> 9 and A1.status<>9 "
                    mSql = mSql & " and T.code in (" & mAcType & ")  "
                End If
            End If
            dt = OpenDataTable(mSql, "", True)
            If dt.Rows.Count > 0 Then
                If objCall.GetReport(CRPTID.RW_PRODUCT, RptFileTypeEnum.RPF, True) Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dt)
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rate Wise Product  As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The user line shows the user id and terminal id separated by a slash, for
                    ' example U1/3.
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & "/" & mTerminalId
                End If
            End If

            GetDCBRateWiseProduct = objCall.m_Report
            blnData = (dt.Rows.Count > 0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPurposeWiseRegister", g_modName, True)
        End Try
    End Function

End Class
