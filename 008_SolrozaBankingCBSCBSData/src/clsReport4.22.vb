' Builds Crystal report documents for a sectoral balance sheet, five subsidy registers and an
' IMF-code account listing, and supplies lookup tables for charge types, account types and an
' account name. Each report method loads a numbered report template through clsCallReport, builds
' a SQL string from its arguments, fills a DataTable with OpenDataTable, binds it as the report's
' first table and writes the page-header text objects Text14, text13 and text16. When no rows come
' back the method sets blnData to False and returns Nothing; otherwise it sets blnData to True and
' returns the loaded report. Errors are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic.ControlChars
Imports System.Globalization
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Sectoral Balance Sheet"

    ''' <summary>
    ''' Returns the sectoral balance sheet report: one row per IMF code with its converted balance,
    ''' plus in-memory summary rows for each code whose BRLF is 'B'. FromDate appears only in the
    ''' heading; the query reads clearbalance values with no date filter.
    ''' </summary>
    Public Function GetSectoralbalanceSheet(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal BranchSele As String, ByVal BranchName As String, ByVal RoundVal As Integer, ByVal RoundNm As String, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mSql As String
        Dim sCurr As String
        Dim strHead As String
        Dim dtReport As New DataTable
        Dim dtData As New DataTable
        Dim dtIMFDet As New DataTable
        Dim dtCurrSel As New DataTable
        Dim drow As DataRow
        Dim k As Integer
        Dim mval As String
        Dim xchamnt As Double
        Dim rpt As New clsCallReport
        Dim TotRecords As Integer
        Dim mSql2 As String
        Dim dataRowassets As DataRow()
        Dim dataassets As DataRow
        Try
            ' If template 9116 cannot be loaded, no query is built, dtReport stays empty and the
            ' method falls through to the no-data return below.
            If rpt.GetReport(9116, EnumClass.RptFileTypeEnum.Crystal, True) Then
                strHead = " Sectoral Balance Sheet "
                ' A non-head-office caller always gets its own branch code and gBranchName in the
                ' heading; the head office uses the branch selection and name passed in.
                If mbranchcode <> HOBRANCHCODE Then
                    strHead = strHead & " For Branch " & CStr(mbranchcode) & " " & gBranchName
                Else
                    strHead = strHead & " For Branch " & BranchSele & BranchName
                End If
                ' For each account tied to an IMF code, the balance is the clearbalance sum from
                ' Accountmaster plus that from GLPL, each side counting as zero when missing.
                ' Amount keeps it raw, while CurrencyAmount multiplies it by the NotRate of the
                ' account's currency. The outer query sums CurrencyAmount per code, descr and BRLF
                ' into balance, and RoundVal rides along as RoundingValue for the report.
                mSql = " select " & RoundVal & " as RoundingValue,code," & _
                       "descr,ab.BRLF,sum(CurrencyAmount) as balance " & _
                       "from  (select IMF.Code,IMF.Descr,IMF.BRLF,a1.currencycode,c.notrate,  " & GetIsNullForSQL() & _
                       "((select sum(AM.clearbalance) from  Accountmaster AM  where A1.AcNo = AM.AcNo and A1.IMFCode = IMF.Id),0)  +   " & _
                       GetIsNullForSQL() & _
                       "((select sum(G.clearbalance) from GLPL G  where A1.AcNo = G.AcNo and  A1.IMFCode = IMF.Id),0) AS Amount, (" & _
                       GetIsNullForSQL() & _
                       "((select sum(AM.clearbalance) from  Accountmaster AM  where A1.AcNo = AM.AcNo and A1.IMFCode = IMF.Id),0)  +   " & _
                       GetIsNullForSQL() & _
                       "((select sum(G.clearbalance) from GLPL G  where A1.AcNo = G.AcNo and  A1.IMFCode = IMF.Id),0))*(Select NotRate from currency c where UPPER(C.code) = UPPER(a1.currencycode)) "
                ' Any BranchName other than "AFN" also divides each amount by the USD NotRate.
                ' Example: balance 100, account-currency NotRate 80 and USD NotRate 4 give 100 ×
                ' 80 / 4 = 2000; with "AFN" the amount stays 8000.
                If BranchName <> "AFN" Then
                    mSql = mSql & " / (select notrate from Currency c where C.Code='USD') "
                End If
                mSql = mSql & " As CurrencyAmount"
                mSql = mSql & " from IMFcodeMaster IMF, Accounts A1,currency c " & _
                               " where A1.IMFCode = IMF.Id AND UPPER(C.code) = UPPER(a1.currencycode)) ab  group by code,descr,BRLF "

                dtReport = OpenDataTable(mSql, "", True)

                ' Basecode removes every '0' in the code; it serves only the "AF" test below (the
                ' prefix is the code with its trailing zeros trimmed). Only codes whose BRLF is 'B'
                ' (any case) get summary rows, and they are processed in code order.
                sCurr = "select code,descr,BRLF,replace(code,'0','') as Basecode from imfcodemaster where UPPER(brlf)='B' order by code"

                ' The loop reads these columns by position: 0 code, 1 descr, 2 BRLF, 3 Basecode.
                dtIMFDet = OpenDataTable(sCurr, "imfcodemaster", True)

                mval = ""
                If dtIMFDet.Rows.Count > 0 Then

                    TotRecords = dtIMFDet.Rows.Count
                    For k = 0 To TotRecords - 1
                        ' A code whose zero-stripped form is exactly "AF" matches on the literal
                        ' prefix "AF"; any other code drops only its trailing zeros, so "1200"
                        ' becomes prefix "12".
                        If dtIMFDet.Rows(k).Item(3) <> "AF" Then
                            mval = Trim(CStr(dtIMFDet.Rows(k).Item(0))).TrimEnd("0"c)
                        Else
                            mval = "AF"
                        End If

                        ' The prefix is the code with only its trailing zeros removed. This is a
                        ' prefix match, so prefix "12" picks every row whose code
                        ' starts with "12". Summary rows from earlier passes are added to the same
                        ' table, so later passes can match them too.
                        dataRowassets = dtReport.Select("code like " & "'" & mval.ToUpper & "%'")
                        ' The total restarts for each summary code.
                        xchamnt = 0
                        For Each dataassets In dataRowassets
                            xchamnt = xchamnt + dataassets.Item("balance")
                        Next
                        ' A summary row is added only when something matched. Example: for code
                        ' "1200", rows "1210" (balance 50) and "1220" (30) give a new "1200" row
                        ' with balance 80. If a "1200" row already came from the query, its own
                        ' balance is in that total too.
                        If dataRowassets.Length <> 0 Then
                            drow = dtReport.NewRow
                            ' Column 0 is RoundingValue, so summary rows carry the same rounding
                            ' value as the queried rows.
                            drow.Item(0) = RoundVal
                            drow.Item("Code") = dtIMFDet.Rows(k).Item(0)
                            drow.Item("Descr") = dtIMFDet.Rows(k).Item(1)
                            drow.Item("BRLF") = dtIMFDet.Rows(k).Item(2)
                            drow.Item("Balance") = xchamnt
                            dtReport.Rows.Add(drow)
                        End If
                    Next
                End If

                ' BranchName also labels the currency here. FromDate is formatted with the en-US
                ' culture, so the month abbreviation does not depend on the machine's culture.
                strHead = strHead & "Sectoral Balance Sheet For Currency " & BranchName & " As On Date " & FromDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US"))


            End If

            AddToLog("GetSectoralbalanceSheet", mSql)
            dtData = dtReport
            If dtData.Rows.Count = 0 Then
                ' The loaded template is closed and disposed before Nothing is returned, so no
                ' unused report document stays open.
                If rpt.m_Report IsNot Nothing Then rpt.m_Report.Close() : rpt.m_Report.Dispose()
                blnData = False
                Return Nothing
            End If

            ' Binding must come before the method returns the report; the three text objects then
            ' get the heading, the common report header and the "user / terminal" stamp.
            rpt.m_Report.Database.Tables(0).SetDataSource(dtData)
            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = strHead
            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return rpt.m_Report
        Catch ex As Exception
            ' Every failure, including a template whose header lacks one of the named text
            ' objects, reaches the caller as the wrapped exception.
            Throw LANVOVEXError(ex, "GetSectoralbalanceSheet", g_modName, True)
        End Try
    End Function
#End Region

#Region "Subsidy Schemes"
    ''' <summary>
    ''' SchemeSelected 1 to 5 picks both the template (9118 to 9122) and the query: scheme register,
    ''' received register, inspection register, forfeit register and combined register. The account
    ''' range is inclusive at both ends, and each case filters a different date column between
    ''' FromDate and ToDate.
    ''' </summary>
    Public Function GetSubsidySchemes(ByRef blnData As Boolean, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromACNm As String, ByVal ToACNm As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal SchemeSelected As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim mSql As String
        Dim dtData As New DataTable
        Dim rpt As New clsCallReport
        Try
            If SchemeSelected = 1 Then
                If rpt.GetReport(9118, EnumClass.RptFileTypeEnum.Crystal, True) Then
                    ' Case 1 lists subsidy details by StartDate. The users table is joined twice,
                    ' as u and u1, to show the operator's and supervisor's alpha codes. Because
                    ' these are inner joins, a detail row whose operator or supervisor code has no
                    ' users row is dropped.
                    mSql = " select s.Acno,a.acno as AcNo1,  a.name as AcName,S.SubsidyScheme,N.SchemeName,s.Amount,s.AmountCrInd," & _
                             "subsidyAdjDate,InterestRate, s.InterestType, s.StartDate, s.DueDate, s.RefDepositNo, s.Remarks, s.Operator, s.Supervisor,u.alphacode as OPR,u1.alphacode as SPR  from subsidydetails s,subsidyschemes N,accounts A,users u,users u1 " & _
                             " where s.subsidyscheme=n.code and s.acno=a.acno and  s.acno between " & FromACNo & " and " & ToACNo & " and s.Operator = u.code And s.Supervisor = u1.code and " & _
                             " s.Startdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' order by s.subsidyscheme"

                    CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = " Schemewise Subsidy Register From A/C No" & FromACNo & "  To" & ToACNo & " From Date " & FromDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) & " To" & ToDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US"))
                End If
            End If
            If SchemeSelected = 2 Then
                If rpt.GetReport(9119, EnumClass.RptFileTypeEnum.Crystal, True) Then
                    ' Case 2 lists receipts by RecDate in date order. NonTDRefAcNo comes from
                    ' subsidydetails, joined on account number, and the scheme name is matched
                    ' through the receipt's Srno.
                    mSql = " select s.Acno,a.acno as AcNo1, a.name as AcName,S.srno,N.SchemeName,s.RecAmount,s.RecDate,  D.NonTDRefAcNo as NonTDAc  , s.EffectInAc , s.TDAcno, s.TdDepNo, s.Operator, s.Supervisor,u.alphacode as OPR,u1.alphacode as SPR " & _
                             " from subsidyrecdetails s,subsidyschemes N,subsidydetails D,Accounts A ,users u,users u1 " & _
                             " where s.AcNo = D.AcNo And s.Srno = n.code And s.acno = a.acno And s.Operator = u.code And s.Supervisor = u1.code " & _
                             " and s.acno between " & FromACNo & " and " & ToACNo & _
                             "  and s.Recdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' order by s.Recdate "

                    CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = " Subsidy Received Register From A/C No" & FromACNo & "  To" & ToACNo & " From Date " & FromDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) & " To" & ToDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US"))
                End If
            End If
            If SchemeSelected = 3 Then
                If rpt.GetReport(9120, EnumClass.RptFileTypeEnum.Crystal, True) Then
                    ' Case 3 filters on Inspectiondate and resolves the inspection operator and
                    ' supervisor (Inspopr, inspspr) through users.
                    mSql = " select s.Acno,a.acno as AcNo1, a.name as AcName,S.SubsidyScheme,N.schemeName,s.Amount,s.receiveamount," & _
                          "s.AmountCrInd,subsidyAdjDate,InterestRate, s.InterestType , s.StartDate, s.DueDate, s.RefDepositNo, s.Remarks,Inspectionby,s.Inspopr,s.inspspr,u.alphacode as InspOperator,u1.alphacode as InspSuperviser  " & _
                          " from subsidydetails s,subsidyschemes N,Accounts A,users u,users u1 " & _
                          " where(s.subsidyscheme = n.code And s.acno = a.acno) " & _
                          " and s.Inspopr=u.code and s.inspspr=u1.code " & _
                          " and s.acno between " & FromACNo & " and " & ToACNo & _
                              "   and s.Inspectiondate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' order by s.subsidyscheme "

                    ' Unlike cases 1 and 2, these dates are formatted with the current culture,
                    ' and the working date is joined with the default Date-to-String conversion.
                    CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = " Subsidy Inspection Register From A/C No" & FromACNo & "  To" & ToACNo & " From Date " & FromDate.ToString("dd-MMM-yyyy") & " To" & ToDate.ToString("dd-MMM-yyyy") & " As on " & mworkingdate

                End If
            End If
            If SchemeSelected = 4 Then
                If rpt.GetReport(9121, EnumClass.RptFileTypeEnum.Crystal, True) Then
                    ' Case 4 filters on Forfeightdate and resolves the forfeit operator and
                    ' supervisor (FFoperator, FFsupervisor) through users.
                    mSql = " select s.Acno,a.acno as AcNo1,  a.name as AcName,S.SubsidyScheme,N.SchemeName,s.Amount,s.AmountCrInd,s.receiveamount," & _
                          "subsidyAdjDate,InterestRate, s.InterestType , s.StartDate, s.DueDate, s.RefDepositNo, s.Remarks,s.FFoperator,s.FFsupervisor, forfeightAmount,forfeightdate,forfeightremarks ,u.alphacode as FreightOperator,u1.alphacode as FreightSuperviser " & _
                          " from subsidydetails s,subsidyschemes N,Accounts A,users u,users u1 " & _
                          " where s.subsidyscheme = n.code And s.acno = a.acno  and s.FFoperator=u.code and s.FFsupervisor=u1.code " & _
                          " and s.acno between " & FromACNo & " and " & ToACNo & _
                              "   and s.Forfeightdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' order by s.subsidyscheme "

                    CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = " Subsidy Forfeit Register From A/C No" & FromACNo & "  To" & ToACNo & " From Date " & FromDate.ToString("dd-MMM-yyyy") & " To" & ToDate.ToString("dd-MMM-yyyy") & " As on " & mworkingdate

                End If
            End If

            If SchemeSelected = 5 Then
                If rpt.GetReport(9122, EnumClass.RptFileTypeEnum.Crystal, True) Then

                    ' Case 5 pairs each subsidy detail with receipt rows for the same account and
                    ' scheme (subsidyscheme = srno), returns every column of both tables through
                    ' s.* and n.*, filters on StartDate and has no users join.
                    mSql = "select a.acno as AcNo1,a.name as AcName,M.SchemeName, S.NonTDRefAcNo as NonTDAc  ,a.CustomerNumber as custno, " & _
                           " s.*,n.* " & _
                           " from subsidydetails s,subsidyrecdetails N, " & _
                           " Accounts A,subsidyschemes M " & _
                           " Where(s.Acno = n.Acno) " & _
                           " and s.subsidyscheme=n.srno and n.Srno=m.code and s.acno=a.acno " & _
                           " and s.acno between " & FromACNo & " and " & ToACNo & _
                           "  and s.Startdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' order by s.subsidyscheme "

                    CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = " Subsidy  Register From A/C No" & FromACNo & "  To" & ToACNo & " From Date " & FromDate.ToString("dd-MMM-yyyy") & " To" & ToDate.ToString("dd-MMM-yyyy") & " As on " & mworkingdate

                End If
            End If

            AddToLog("GetSubsidySchemes", mSql)

            ' Runs whichever query the selected case built; all five share the binding and header
            ' code below.
            dtData = OpenDataTable(mSql, "", True)
            If dtData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            rpt.m_Report.Database.Tables(0).SetDataSource(dtData)


            ' These two header fields are set for all five templates, after the data is bound;
            ' Text14 was already set inside the chosen case.
            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid


            blnData = True
            Return rpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the account's name only when its Basetype is 5; otherwise, or when the account does
    ''' not exist, it returns an empty string.
    ''' </summary>
    Public Function GetOnlyACBName(ByVal dblAcNo As Double) As String
        Dim dtTable As New DataTable
        Dim nSql As String
        Try
            nSql = "select name from accounts where acno=" & dblAcNo & " And  Basetype= 5"

            dtTable = OpenDataTable(nSql, "accounts", True)
            ' With Option Strict Off, Rows.Count acts as a Boolean: any nonzero count is True, and
            ' the first row is used.
            If dtTable.Rows.Count Then
                ' Concatenating "" turns a DBNull name into an empty string rather than raising a
                ' cast error.
                GetOnlyACBName = dtTable.Rows(0).Item("Name") & ""
            Else
                GetOnlyACBName = ""
            End If
        Catch ex As Exception
            dtTable = Nothing

            Throw LANVOVEXError(ex, "GetOnlyAcName", g_modName, True)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Returns every charge as Code/Name pairs in charge-number order, suitable for binding to a
    ''' list.
    ''' </summary>
    Public Function GetChargeType() As DataTable
        Dim nSql As String
        Try

            nSql = "select chargesno as Code,description as Name from chargesmaster order by chargesno"
            Return OpenDataTable(nSql, "chargesmaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargeType", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as GetChargeType but starts at id inclusive; for example, id 5 returns charges 5
    ''' and up.
    ''' </summary>
    Public Function GetTChargeType(ByVal id As Integer) As DataTable
        Dim nSql As String
        Try

            nSql = "select chargesno as Code,description as Name from chargesmaster where chargesno>=" & id & " order by chargesno"
            Return OpenDataTable(nSql, "chargesmaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargeType", g_modName, True)
        End Try
    End Function

    Public Function GetAcType() As DataTable
        Dim nSql As String
        Try
            ' The bracketed display name is built with the concatenation syntax of each database:
            ' Oracle uses ||, the other branch uses + and str() to turn the numeric code into
            ' text. Code 12 with AlphaCode "SB" gives "[12] SB" either way.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                nSql = "select code,'[' || rtrim(ltrim(code)) || ']' || ' ' || AlphaCode as Name from accounttype order by code"
            Else
                nSql = "select code,'['+rtrim(ltrim(str(code)))+']'+ ' '+ AlphaCode as Name from accounttype order by code"
            End If
            Return OpenDataTable(nSql, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcType", g_modName, True)
        End Try
    End Function

#Region "IMF Report"

    ''' <summary>
    ''' Lists the accounts of one branch and base type with their IMF code, account type, currency
    ''' rate and current balance, filtered by IMF presence (Imfcode) and, optionally, by nonzero
    ''' balance (zerobal).
    ''' </summary>
    Public Function GetIMFReport(ByRef blnData As Boolean, ByVal Branchcode As Int32, ByVal Branchname As String, ByVal BaseTypeval As Integer, ByVal BaseTypeNm As String, ByVal Imfcode As Integer, ByVal zerobal As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim mstr As String
        Dim mHead As String
        Dim dtDetails As New DataTable
        Dim rpt As New clsCallReport
        Try
            If rpt.GetReport(9123, EnumClass.RptFileTypeEnum.Crystal, True) Then
                ' Balance comes from glpl when BaseType is 1 and from accountmaster otherwise,
                ' both limited to the branch. The left outer joins keep an account even when its
                ' IMF code, branch, account type or currency has no matching row. A null status
                ' counts as 0, so only status 9 is excluded.
                mstr = "select ab.* from " & _
                        "(SELECT A.BranchCode,A.Acno, A.Name, A.CurrencyCode, A.IMFCode,A.AcType,At.Alphacode,AT.AccountName, I.Code, I.Descr,BM.Name as BranchName, " & _
                         " (case A.BaseType  when 1 then  (select clearbalance from glpl B where B.acno=A.Acno and B.branchcode=" & Branchcode & _
                        ") else (select clearbalance from accountmaster AM where AM.acno=A.Acno and AM.branchcode=" & Branchcode & ")  End) Balance,CU.NotRate " & _
                         " FROM         Accounts A LEFT OUTER JOIN  IMFCodeMaster I ON A.IMFCode = I.ID " & _
                        " left outer join Branchmaster BM on A.Branchcode=BM.code " & _
                        " left outer join accounttype AT on A.Actype=AT.code and UPPER(A.currencycode)=UPPER(At.Currencycode) " & _
                        " left outer join Currency CU on A.CurrencyCode=CU.code " & _
                        " where A.branchcode =" & Branchcode & "  and A.Basetype=" & BaseTypeval & " and " & GetIsNullForSQL() & "(A.status,0)<>9 ) ab" & _
                        " where ab.branchcode= " & Branchcode & ""
                mHead = "IMF Report For Branch" & Branchcode & " " & Branchname & " For Base Type " & BaseTypeNm
                ' Imfcode 1 keeps accounts with no IMF code, 2 keeps those that have one, and any
                ' other value keeps all of them; the heading records the choice.
                If Imfcode = 1 Then
                    mstr = mstr & " and ab.IMFCode is null "
                    mHead = mHead & " For Blank IMF Code"
                ElseIf Imfcode = 2 Then
                    mstr = mstr & " and ab.IMFCode is not null "
                    mHead = mHead & " For Not Blank IMF Code"

                Else
                    mHead = mHead & " For ALL IMF Code"
                End If
                ' With zerobal 0, only rows whose balance is nonzero are kept; under SQL
                ' comparison rules a null balance also fails "<> 0" and is dropped. Any other
                ' zerobal value applies no balance filter.
                If zerobal = 0 Then
                    mstr = mstr & " and ab.balance <> 0"
                    mHead = mHead & " Not Including Zero Balance "
                Else

                    mHead = mHead & " Including Zero Balance "
                End If

                ' The heading is written before the data query, so it is set even when the method
                ' then returns Nothing for an empty result.
                CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = mHead & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US"))

            End If
            AddToLog("GetIMFReport", mstr)


            ' Runs the assembled query; the loaded template is the one that receives the rows
            ' below.
            dtDetails = OpenDataTable(mstr, "", True)
            If dtDetails.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If


            'Open the report



            rpt.m_Report.Database.Tables(0).SetDataSource(dtDetails)


            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return rpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFReport", g_modName, True)
        End Try
    End Function

#End Region

End Class
