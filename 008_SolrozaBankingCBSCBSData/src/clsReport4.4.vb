' Builds Crystal Reports documents for three registers: sureties on loan accounts, non-resident
' customers, and fixed-deposit overdraft activations. Each public function follows the same path.
' It loads a report layout through clsCallReport.GetReport, builds SQL text from the caller's
' ranges and filters, and logs that SQL with AddToLog. It then fills a DataTable with
' OpenDataTable and binds it to the report's first table. Finally it stamps header and footer text
' objects and returns the ReportDocument. The ByRef flag is set False and Nothing is returned when
' the query yields no rows, and set True when a report is returned. Failures from the main steps
' are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon



    ''' <summary>
    ''' Returns the surety register, ordered by surety when intSuretyOrder is 1 and by account when
    ''' it is 2. Custtype 3 skips the member-type filter. A nonzero SuretyLoanDtl fills the
    ''' "SuretyLoanDetails" subreport of the account-ordered layout. If GetReport fails, the
    ''' function exits early, returns Nothing and does not touch blndata.
    ''' </summary>
    Public Function GetSuretyReport(ByRef blndata As Boolean, ByVal Custtype As Integer, ByVal intSuretyOrder As Short, ByVal mStSuretyNo As Integer, ByVal mEnSuretyNo As Integer, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "", Optional ByVal SuretyLoanDtl As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsReport As New DataTable
        Dim objReport As clsCallReport
        Dim sSql, stitle As String
        Dim whereclause As String = ""
        sSql = ""
        stitle = ""
        objReport = New clsCallReport
        Try
            ' Only a non-head-office branch code narrows the rows to that branch, so the
            ' head-office code sees every branch.
            If mBranchCode <> HOBRANCHCODE Then
                sSql = " and A.branchcode = " & mBranchCode
            End If

            ' Each fragment in sSql starts with " and" so the whole string can be appended after
            ' either query's fixed WHERE conditions. For example, branch 12 (not head office),
            ' sureties 1 to 50 and accounts 100 to 200 give " and A.branchcode = 12 and A.Auto
            ' between 1 and 50 and B.Acno between 100 and 200".
            sSql = sSql & " and A.Auto between " & mStSuretyNo & " and " & mEnSuretyNo

            sSql = sSql & " and B.Acno between " & mStAcNo & " and " & mEnAcNo

            ' Only values 1 and 2 set the layout, the SQL and the title.
            Select Case intSuretyOrder
                Case 1
                    If Not objReport.GetReport(190, RptFileTypeEnum.CrystalReport, True) Then
                        Exit Function
                    End If

                    ' The Oracle and non-Oracle texts differ in their null function (NVL against
                    ' IsNull) and in how one row is taken (rownum < 2 against top 1). Neither form
                    ' has an ORDER BY, so DisbDate is whichever qualifying disbursement row the
                    ' engine returns first.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' Balance adds pending clearing, draft clearing and clear balance, with
                        ' each null counted as 0. LimitAmt sums every limit row for the account
                        ' whose status is not 9. Surety, link and account rows with status 9 are
                        ' excluded, and a null status counts as 0.
                        whereclause = "select A.Auto as SuretyNo,A.CustNo as SurCustNo, E.Name as SuretyName," & _
                            "B.BranchCode,C.CustomerNumber,B.AcNo, " & _
                            "C.Name as PartyName,NVL(D.PendingClg,0) +NVL(D.DraftClg,0) +NVL(D.ClearBalance,0) as Balance, " & _
                            "(Select Sum(F.Amount)  From limitaccount F where F.AcNo=B.AcNo and NVL(F.Status,0)<>9 Group by F.AcNo) as LimitAmt" & _
                            ",at.AlphaCode,at.CurrencyCode, (select * from (select Disbdate from  DisbursementSchedule S where s.acno=b.acno and s.actualamount>0) where rownum < 2) as DisbDate " & _
                            "from SuretyMaster A,SuretyAccount B,Accounts C,AccountType at, AccountMaster D, Customer E " & _
                            "where at.Code = C.Actype and UPPER(at.CurrencyCode) = UPPER(C.CurrencyCOde) and A.Auto=B.SuretyCode and " & _
                            "A.CustNo=E.Code and B.AcNo=C.Acno and C.AcNo=D.AcNo and B.AcNo=D.AcNo and NVL(a.Status,0)<>9 and NVL(b.Status,0)<>9 and nvl(c.status,0) <> 9" & _
                            " " & sSql
                    Else
                        ' PinCode comes out as an empty string when ResPin is 0; otherwise it is
                        ' ResPin cast to text. Like LimitDate, it comes from a single limit row.
                        whereclause = "select A.Auto as SuretyNo,A.CustNo as SurCustNo, E.Name as SuretyName," & _
                            "B.BranchCode,C.CustomerNumber,B.AcNo, E.MemberNo,isnull(E.ResAddress1,'') Addr1, isnull(E.ResAddress2,'') Addr2, " & _
                            "isnull(E.ResAddress3,'') Addr3,isnull(E.ResCity,'') City,case E.ResPin when null then '' when 0 then '' else cast(E.ResPin as varchar) end PinCode, " & _
                            " C.Name as PartyName,IsNull(D.PendingClg,0) +IsNull(D.DraftClg,0) +IsNull(D.ClearBalance,0) as Balance, " & _
                            "(Select Sum(F.Amount)  From limitaccount F where F.AcNo=B.AcNo and isNull(F.Status,0)<>9 Group by F.AcNo) as LimitAmt" & _
                            ",at.AlphaCode,at.CurrencyCode, (select top 1 Disbdate from  DisbursementSchedule S where s.acno=b.acno and s.actualamount>0) as DisbDate " & _
                            ",(Select top 1 EffectiveDate From limitaccount F where F.AcNo=B.AcNo and IsNull(F.Status,0)<>9 ) as LimitDate  " & _
                            " from SuretyMaster A,SuretyAccount B,Accounts C,AccountType at, AccountMaster D, Customer E " & _
                            "where at.Code = C.Actype and UPPER(at.CurrencyCode) = UPPER(C.CurrencyCOde) and A.Auto=B.SuretyCode and " & _
                            "A.CustNo=E.Code and B.AcNo=C.Acno and C.AcNo=D.AcNo and B.AcNo=D.AcNo and IsNull(a.Status,0)<>9 and IsNull(b.Status,0)<>9 and isnull(c.status,0) <> 9" & _
                            " " & sSql
                    End If

                    ' The null function named by GetIsNullForSQL is written in front of the
                    ' argument list, so a null member type compares as 0. With Custtype 1, for
                    ' example, only customers whose Membertype is 1 remain.
                    If Custtype <> 3 Then
                        whereclause = whereclause & " and " & GetIsNullForSQL() & "(E.Membertype, 0)=" & Custtype & " "
                    End If
                    ' The currency match ignores case on both sides, and any single quote in the
                    ' code is doubled before it is placed in the literal.
                    If mCurrencyCode <> "" Then
                        whereclause = whereclause & " and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' Sorting by account-type alpha code first groups the sureties under each
                    ' account type.
                    whereclause = whereclause & " Order By at.AlphaCode,A.Auto"

                    stitle = "Surety wise Register From " & mStSuretyNo & " To " & mEnSuretyNo

                Case 2
                    If Not objReport.GetReport(191, RptFileTypeEnum.CrystalReport, True) Then
                        Exit Function
                    End If
                    ' The account-ordered query returns the same columns on both engines,
                    ' including member number, residential address, PinCode and LimitDate.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        whereclause = "select A.Auto as SuretyNo,A.CustNo as SurCustNo, E.Name as SuretyName,B.BranchCode," & _
                            "C.CustomerNumber,B.AcNo, E.MemberNo,NVL(E.ResAddress1,'') Addr1, NVL(E.ResAddress2,'') Addr2, NVL(E.ResAddress3,'') Addr3,NVL(E.ResCity,'') City,case E.ResPin when null then '' when 0 then '' else to_char(E.ResPin) end PinCode, " & _
                            " C.Name as PartyName,NVL(D.PendingClg, 0) +NVL(D.DraftClg,0) +NVL(D.ClearBalance,0)  as Balance, " & _
                            "(Select Sum(F.Amount)  From limitaccount F where F.AcNo=B.AcNo and NVL(F.Status,0)<>9 Group by F.AcNo) as LimitAmt" & _
                            ",at.AlphaCode,at.CurrencyCode, (select * from (select Disbdate from  DisbursementSchedule S where s.acno=b.acno and s.actualamount>0) where rownum < 2) as DisbDate " & _
                            " ,(select * from (Select EffectiveDate From limitaccount F where F.AcNo=B.AcNo and NVL(F.Status,0)<>9) where rownum < 2) as LimitDate  " & _
                            " from SuretyMaster A,SuretyAccount B,Accounts C, " & _
                            " AccountMaster D, Customer E,AccountType at " & _
                            " where at.Code = C.Actype and UPPER(at.CurrencyCode) = UPPER(C.CurrencyCode) and A.Auto=B.SuretyCode and " & _
                            "A.CustNo=E.Code and B.AcNo=C.Acno and " & _
                            " C.AcNo=D.AcNo and B.AcNo=D.AcNo and NVL(a.Status,0)<>9 and NVL(b.Status,0)<>9" & _
                            " and nvl(c.status,0) <> 9 " & sSql
                    Else
                        whereclause = "select A.Auto as SuretyNo,A.CustNo as SurCustNo, E.Name as SuretyName,B.BranchCode," & _
                            "C.CustomerNumber,B.AcNo, E.MemberNo,isnull(E.ResAddress1,'') Addr1, isnull(E.ResAddress2,'') Addr2, isnull(E.ResAddress3,'') Addr3,isnull(E.ResCity,'') City,case E.ResPin when null then '' when 0 then '' else cast(E.ResPin as varchar) end PinCode, " & _
                            " C.Name as PartyName,IsNull(D.PendingClg, 0) +IsNull(D.DraftClg,0) +IsNull(D.ClearBalance,0)  as Balance, " & _
                            "(Select Sum(F.Amount)  From limitaccount F where F.AcNo=B.AcNo and IsNull(F.Status,0)<>9 Group by F.AcNo) as LimitAmt" & _
                            ",at.AlphaCode,at.CurrencyCode, (select top 1 Disbdate from  DisbursementSchedule S where s.acno=b.acno and s.actualamount>0) as DisbDate " & _
                            ",(Select top 1 EffectiveDate From limitaccount F where F.AcNo=B.AcNo and IsNull(F.Status,0)<>9 ) as LimitDate  " & _
                            " from SuretyMaster A,SuretyAccount B,Accounts C, " & _
                            " AccountMaster D, Customer E,AccountType at " & _
                            " where at.Code = C.Actype and UPPER(at.CurrencyCode) = UPPER(C.CurrencyCode) and A.Auto=B.SuretyCode and " & _
                            "A.CustNo=E.Code and B.AcNo=C.Acno and " & _
                            " C.AcNo=D.AcNo and B.AcNo=D.AcNo and IsNull(a.Status,0)<>9 and IsNull(b.Status,0)<>9" & _
                            " and isnull(c.status,0) <> 9 " & sSql
                    End If

                    If Custtype <> 3 Then
                        whereclause = whereclause & " and " & GetIsNullForSQL() & "(E.Membertype, 0)=" & Custtype & " "
                    End If
                    If mCurrencyCode <> "" Then
                        whereclause = whereclause & " and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If


                    ' In this order, rows are grouped by account type and then listed by loan
                    ' account number.
                    whereclause = whereclause & " order by at.AlphaCode,b.acno "

                    stitle = "Accountwise Surety Register From " & mStAcNo & " To " & mEnAcNo

                    Dim rsLoanDetails As New DataTable
                    Dim strLoanDtls As New StringBuilder

                    ' Anything that goes wrong while binding the subreport is swallowed by the
                    ' empty Catch. The main report is still queried and returned, with or without
                    ' loan details.
                    Try
                        If SuretyLoanDtl <> 0 Then
                            ' Exit Try jumps straight to the Finally block, so no loan query runs.
                            If IsNothing(objReport.m_Report.Subreports.Item("SuretyLoanDetails")) = True Then Exit Try
                            If DBType = DataBaseTypeEnum.ORACLE Then
                                ' The loan-details query lists every account with basetype 5 whose
                                ' customer is also a surety customer, sorted by customer number.
                                ' It does not use the branch, surety or account ranges given to
                                ' the main query.
                                strLoanDtls.Append(" select A.CustNo,C.acno, E.Name as SuretyName,NVL(E.ResAddress1,'') Addr1, NVL(E.ResAddress2,'') Addr2," & _
                                    " NVL(E.ResAddress3,'') Addr3,NVL(E.ResCity,'') City, ")
                                strLoanDtls.Append(" E.ResPin PinCode,  C.Name as PartyName,NVL(D.PendingClg, 0) +NVL(D.DraftClg,0) +NVL(D.ClearBalance,0) " & _
                                    " as Balance, ")
                                strLoanDtls.Append(" (Select Sum(F.Amount)  From limitaccount F where F.AcNo=C.AcNo and NVL(F.Status,0)<>9 Group by F.AcNo) as LimitAmt, ")
                                strLoanDtls.Append(" (select Disbdate from  DisbursementSchedule S where s.acno=c.acno and s.actualamount>0" & _
                                            " and rownum < 2) as DisbDate ")
                                strLoanDtls.Append(" ,(Select EffectiveDate From limitaccount F where F.AcNo=c.AcNo and NVL(F.Status,0)<>9 and rownum < 2) as LimitDate ")
                                strLoanDtls.Append(" from SuretyMaster A ,Accounts C, " & _
                                        " AccountMaster D, Customer E ")
                                strLoanDtls.Append(" where A.CustNo=C.Customernumber and c.customernumber =E.Code and  C.AcNo=D.AcNo and NVL(a.Status,0)<>9  ")
                                strLoanDtls.Append(" and NVL(c.status,0) <> 9 ")
                                strLoanDtls.Append(" and c.basetype=5 order by A.custno ")
                            Else
                                strLoanDtls.Append(" select A.CustNo,C.acno, E.Name as SuretyName,isnull(E.ResAddress1,'') Addr1, isnull(E.ResAddress2,'') Addr2," & _
                                    " isnull(E.ResAddress3,'') Addr3,isnull(E.ResCity,'') City, ")
                                strLoanDtls.Append(" case E.ResPin when null then '' when 0 then '' else cast(E.ResPin as varchar) end PinCode,  C.Name" & _
                                    " as PartyName,IsNull(D.PendingClg, 0) +IsNull(D.DraftClg,0) +IsNull(D.ClearBalance,0) " & _
                                    " as Balance, ")
                                strLoanDtls.Append(" (Select Sum(F.Amount)  From limitaccount F where F.AcNo=C.AcNo and IsNull(F.Status,0)<>9 Group by F.AcNo) as LimitAmt, ")
                                strLoanDtls.Append(" (select top 1 Disbdate from  DisbursementSchedule S where s.acno=c.acno and s.actualamount>0" & _
                                            ") as DisbDate , ")
                                strLoanDtls.Append(" (Select top 1 EffectiveDate From limitaccount F where F.AcNo=c.AcNo and IsNull(F.Status,0)<>9 ) as LimitDate ")
                                strLoanDtls.Append(" from SuretyMaster A ,Accounts C, " & _
                                        " AccountMaster D, Customer E ")
                                strLoanDtls.Append(" where A.CustNo=C.Customernumber and c.customernumber =E.Code and  C.AcNo=D.AcNo and IsNull(a.Status,0)<>9  ")
                                strLoanDtls.Append(" and isnull(c.status,0) <> 9 ")
                                strLoanDtls.Append(" and c.basetype=5 order by A.custno ")
                            End If

                            ' This table is bound only to the subreport's first table. The main
                            ' report's data source is set later, once the main query has run.
                            rsLoanDetails = OpenDataTable(strLoanDtls.ToString, "", True)

                            objReport.m_Report.Subreports.Item("SuretyLoanDetails").Database.Tables(0).SetDataSource(rsLoanDetails)

                        Else
                            ' When loan details are not requested, the subreport gets a one-row
                            ' table whose single CustNo column holds 0, instead of the loan query
                            ' being run.
                            If IsNothing(objReport.m_Report.Subreports.Item("SuretyLoanDetails")) = False Then
                                rsLoanDetails.Columns.Add(New DataColumn("CustNo", GetType(Int16)))
                                Dim rowLoan As DataRow = rsLoanDetails.NewRow
                                rowLoan.Item("CustNo") = 0
                                rsLoanDetails.Rows.Add(rowLoan)
                                objReport.m_Report.Subreports.Item("SuretyLoanDetails").Database.Tables(0).SetDataSource(rsLoanDetails)

                            End If
                        End If
                    Catch ex As Exception
                    Finally
                        ' Finally runs on every path, including Exit Try and a swallowed
                        ' exception.
                        If Not IsNothing(rsLoanDetails) Then
                            rsLoanDetails.Rows.Clear()
                            rsLoanDetails.Clear()
                            rsLoanDetails = Nothing
                        End If
                        strLoanDtls = Nothing
                    End Try

            End Select
            ' The exact SQL is logged before it runs, so the logged text matches what
            ' OpenDataTable receives.
            AddToLog("GetSuretyReport", whereclause)

            rsReport = OpenDataTable(whereclause, "", True)
            ' An empty result sets the flag to False and returns Nothing. Callers must check the
            ' flag or the return value before showing the report.
            If rsReport.Rows.Count <= 0 Then
                blndata = False
                GetSuretyReport = Nothing
                Exit Function
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(rsReport)

            Try
                ' The text objects are looked up by section and name. An exception raised by a
                ' missing object is ignored, so the report is still returned with whatever text
                ' was set before it.
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                ' The working date is written as dd/MM/yyyy. For example, 5 March 2024 becomes
                ' "05/03/2024".
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = stitle & ", As on " & mWorkingDate.ToString("dd/MM/yyyy")
                ' The footer uses the machine's current date and time, not the banking working
                ' date.
                CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            blndata = True
            GetSuretyReport = objReport.m_Report
        Catch ex As Exception
            ' Any failure outside the inner Try blocks is wrapped by LANVOVEXError with this
            ' function's name and then rethrown. The blndata flag keeps whatever value it had.
            Throw LANVOVEXError(ex, "GetSuretyReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists customers with nri greater than 0 within a customer-code range, together with their
    ''' country description. mOrder 1 sorts by code, mOrder 2 sorts by name, and any other value
    ''' adds no ORDER BY.
    ''' </summary>
    Public Function getNRIRegister(ByRef blnDataChk As Boolean, ByVal mStCustNo As Integer, ByVal mEnCustNo As Integer, ByVal mOrder As Short, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsNRIList As New DataTable
        Dim objReport As clsCallReport
        Dim sSql, stitle As String
        Dim whereclause As String = ""
        sSql = ""

        objReport = New clsCallReport
        Try
            ' The report layout is loaded before the SQL is built. If loading fails, the function
            ' returns Nothing and blnDataChk is not set.
            If Not objReport.GetReport(192, RptFileTypeEnum.CrystalReport, True) Then
                Exit Function
            End If
            ' A customer whose status is null, or whose status is anything other than 9, is kept.
            ' Because of the inner join on country, a customer with no matching country code is
            ' left out.
            whereclause = "select a.*,b.Descr as Country from customer  a,country b " & _
                " where a.country = b.code and (a.status is null or " & GetIsNullForSQL() & "(a.status,0)<>9) and a.nri >0 " & _
                " and a.code between " & mStCustNo & " and " & mEnCustNo

            ' As in the surety register, only a non-head-office branch adds a branch filter.
            If mBranchCode <> HOBRANCHCODE Then
                whereclause = whereclause & " and a.branchcode = " & mBranchCode
            End If

            If mOrder = 1 Then
                whereclause = whereclause & " order by a.code"
            ElseIf mOrder = 2 Then
                whereclause = whereclause & " order by a.Name"
            End If

            stitle = "Non Resident Citizen List For Customer " & mStCustNo & " To " & mEnCustNo

            AddToLog("getNRIRegister", whereclause)

            ' Every customer column, plus Country, is bound to the report's first table.
            rsNRIList = OpenDataTable(whereclause, "", True)
            If rsNRIList.Rows.Count <= 0 Then
                blnDataChk = False
                getNRIRegister = Nothing
                Exit Function
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(rsNRIList)

            Try
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                ' The title combines the customer range with the working date. For example,
                ' customers 1 to 500 on 31/03/2024 give "Non Resident Citizen List For Customer 1
                ' To 500, As On 31/03/2024".
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = stitle & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try
            blnDataChk = True
            getNRIRegister = objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNRIRegister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Produces one of three FDOD activation layouts chosen by ReportType. The detailed layouts
    ''' (types 1 and 2) filter on AsOnDate. If AsOnDate is not supplied, it defaults to midnight of
    ''' the minimum Date value, so the activation-date test in those layouts matches only
    ''' activations dated on or before that default.
    ''' </summary>
    Public Function GetFDODActivation(ByRef blndata As Boolean, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "", Optional ByVal ReportType As Integer = 0, Optional ByVal AsOnDate As Date = #12:00:00 AM#) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsReport As New DataTable
        Dim objReport As New clsCallReport
        Dim whereclause As New StringBuilder
        ' The bank nature is read once here and is used to choose the sort order for ReportType 2.
        Dim Banknature As Short = getBankNature()

        Try
            Dim reportformula As Integer
            Dim reportid As Integer
            ' ReportType 0 selects layout 193 with 1 as the second GetReport argument. ReportType
            ' 1 selects 10309, and any other value selects 10310, both with 4 as that argument.
            If ReportType = 0 Then
                reportid = 193
                reportformula = 1
            ElseIf ReportType = 1 Then
                reportid = 10309
                reportformula = 4
            Else
                reportid = 10310
                reportformula = 4
            End If

            If Not objReport.GetReport(reportid, reportformula, True) Then
                Exit Function
            End If

            ' Layout 193 gets the activation summary query; both other layouts get the deposit and
            ' lien detail query.
            If reportid = 193 Then
                whereclause.Append("select a.ActivationDate,a.acno,b.name,a.depAcno,a.depositNo,a.activateAMT,")
                ' LimitDt and LimitRnDt are the earliest sanction date and the earliest renewal
                ' date among the limit rows for the same account and limit number whose status is
                ' not 9.
                whereclause.Append(" (select min(Sanctiondate) from limitaccount where a.acno=acno and " & _
                        " limitnumber = a.limitno and  " & GetIsNullForSQL() & "(status,0)<>9) as LimitDt, ")

                whereclause.Append(" (select min(RenewalDate) from limitaccount where a.acno=acno " & _
                        " and  limitnumber = a.limitno and  " & GetIsNullForSQL() & "(status,0)<>9) as LimitRnDt, ")

                whereclause.Append(" a.intrate,a.FDODIntRate,op.Alphacode as OPR,sp.Alphacode as SPR,at.AlphaCode,at.CurrencyCode   ")
                whereclause.Append(" from  accounts b,AccountType at,fdodactivation a ")
                ' Left outer joins keep an activation even when no matching operator or supervisor
                ' exists in Users; OPR and SPR are then null.
                whereclause.Append(" left outer join Users Op on a.Operator = op.Code ")
                whereclause.Append(" left outer join Users Sp on a.Supervisor = sp.Code ")
                whereclause.Append(" Where at.Code = b.Actype and UPPER(at.CurrencyCode) = UPPER(b.CurrencyCode) and " & _
                " a.Acno = b.Acno ")
                ' Only activations with Authorised equal to 1 appear, where a null value counts as
                ' 0 and so excludes the row.
                whereclause.Append(" and " & GetIsNullForSQL() & "(b.status,0)<>9 and " & GetIsNullForSQL() & "(a.status,0)<>9 and " & _
                                        GetIsNullForSQL() & "(a.Authorised,0) = 1 ")
                If mBranchCode <> HOBRANCHCODE Then
                    whereclause.Append(" and A.branchcode = " & mBranchCode)
                End If
                If mCurrencyCode <> "" Then
                    whereclause.Append(" and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' ")
                End If

                whereclause.Append(" and a.acno between " & mStAcNo & " and " & mEnAcNo)
                whereclause.Append(" Order By at.AlphaCode,A.Acno,a.DepositNo")
            Else
                ' The AsOnDate is placed into every row as a quoted text column, using CStr and
                ' therefore the current culture's date format. DISTINCT removes duplicate rows
                ' that the joins can produce.
                whereclause.Append("select distinct f.IntRate, f.DepAmount,f.ActivateAmt, f.depositno,l.renewaldate,d.receiptnumber," & _
                                   "d.depositdate,d.maturitydate,a.AcNo ,a.Name  , '" & CStr(AsOnDate) & "' as ASOnDate," & _
                                    "c.resaddress1,resaddress2,resaddress3,rescity ,respin from fdodactivation f,depositmaster " & _
                                    "d,limitaccount l  ,accounts a,Customer c, lien ")

                whereclause.Append(" where a.AcNo = f.acno ")
                whereclause.Append(" and f.depacno= d.acno and f.depositno = d.depositnumber ")
                whereclause.Append(" and l.acno = f.acno and l.limitnumber= f.limitno ")
                ' The lien join requires a lien on the same deposit account and deposit number. An
                ' activation with no lien rows is therefore not listed.
                whereclause.Append(" and a.customernumber = c.code and lien.acno = f.depacno " & _
                                   "and lien.depositnumber = f.depositno ")
                ' An activation on or before AsOnDate is included if its limit renews on or after
                ' the working date, or if its lien was in force on AsOnDate. For example, with
                ' AsOnDate 31/03, a lien effective 01/01 and cancelled 15/04 keeps the row even if
                ' the limit renewal date has already passed.
                whereclause.Append(" and f.Activationdate <='" & GetDateStringForSQL(AsOnDate, False) & "' and (l.Renewaldate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' or (lien.canceldate > '" & GetDateStringForSQL(AsOnDate, False) & "' and lien.EffectiveDate <= '" & GetDateStringForSQL(AsOnDate, False) & "' )) ")
                If mBranchCode <> HOBRANCHCODE Then
                    whereclause.Append(" and a.branchcode = " & mBranchCode)
                End If
                If mCurrencyCode <> "" Then
                    ' This layout filters currency on the accounts table, not on the account type,
                    ' because AccountType is not joined here.
                    whereclause.Append(" and UPPER(a.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' ")
                End If

                whereclause.Append(" and a.acno between " & mStAcNo & " and " & mEnAcNo)
                ' For ReportType 2 at banks whose nature is not 10, rows are sorted by customer
                ' name. Every other combination is sorted by account number; deposit number breaks
                ' ties in both cases.
                If (ReportType = 2 AndAlso Banknature <> 10) Then
                    whereclause.Append(" Order By A.name,f.depositno ")
                Else
                    whereclause.Append(" Order By A.Acno,f.depositno ")
                End If
            End If

            AddToLog("GetFDODActivation", whereclause.ToString)

            rsReport = OpenDataTable(whereclause.ToString, "", True)
            ' Having no rows returns Nothing with blndata set to False, the same contract as the
            ' other two registers.
            If rsReport.Rows.Count <= 0 Then
                blndata = False
                GetFDODActivation = Nothing
                Exit Function
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(rsReport)

            ' This runs the same test as the sort choice above but calls getBankNature again
            ' instead of using Banknature.
            If getBankNature() = 10 AndAlso ReportType = 2 Then
                Dim rsjtnm As DataTable
                Try
                    ' The joint-names subreport receives every row of jointnames, not only the
                    ' accounts in range. Any failure here is ignored, so the main report is still
                    ' returned.
                    rsjtnm = OpenDataTable("select acno, name, birthdate from jointnames order by auto", "", True)
                    objReport.m_Report.Subreports.Item("JointNamesSubRep").Database.Tables(0).SetDataSource(rsjtnm)
                Catch ex1 As Exception
                Finally
                    rsjtnm = Nothing
                End Try
            End If

            Try
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbankname"), TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "FDOD Activation Report From A/c No Between " & mStAcNo & " To " & mEnAcNo
                ' Unlike the other two registers, the footer date here is the working date. Only
                ' the time comes from the machine clock.
                CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex2 As Exception
            End Try

            blndata = True
            GetFDODActivation = objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDODActivation", g_modName, True)
        Finally
            ' The builder reference is released whether the function returns a report, returns
            ' Nothing or rethrows.
            whereclause = Nothing
        End Try
    End Function
End Class
