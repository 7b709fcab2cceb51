' Builds a Crystal Reports party statement for one account from a transaction table the caller
' supplies. The method first reads the account's base type, joint holders, customer address and
' balance, and branch and status from the database. It then walks the transaction rows twice: the
' first pass finds the closing balance, and the second builds one output row per transaction with
' a running balance. It loads a template through dDataCenterReport and binds the built table and a
' limit-change history to it. It then fills text objects, formula fields and suppress flags
' according to configuration settings, the selection mode and the base type. Most writes to report
' objects sit in Try blocks that ignore errors, and any other failure is rethrown through
' basGen.LANVOVEXError.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Configuration
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class ClsReport2
    Inherits clsCommon
    ''' <summary>
    ''' Returns the loaded ReportDocument. dtParty is read partly by column position: 0 date, 2
    ''' particulars, 3 and 4 document numbers, 5 a type code where values below 4 count as credits,
    ''' 6 amount, 7 transaction id and 11 value date. It is also read by the names ttype,
    ''' TransactionCode, BranchCode and vouchertype. dblStartAcNo is concatenated directly into
    ''' every query, and blndata is set to True whenever the report is built.
    ''' </summary>
    Public Function GetSinglePartyStatmentDataCenter(ByVal dtParty As DataTable, ByVal dblStartAcNo As Long, ByVal intAcSelection As Short, ByVal curOpBal As Decimal, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal strLmtDtl As String, ByVal strIntRate As String, ByVal strPrtyStmtRemark As String, ByVal intPrnBal As Short, ByVal intPrnChk As Short, Optional ByVal vrStDate As Object = Nothing, Optional ByVal vrEnDate As Object = Nothing, Optional ByVal pLimIntAcno As Double = 0, Optional ByRef blndata As Boolean = True) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As DataTable
        Dim rsBr As DataTable
        Dim rsTrans As DataTable
        Dim rsCustomer As DataTable
        Dim rsJT0 As DataTable
        Dim rsTmp As DataTable
        Dim rsChangeHis As DataTable
        Dim rpt As ReportDocument

        Dim intRow As Integer
        Dim strBrName As String
        Dim strBrCity As String
        Dim strStdt As String
        Dim strEndDt As String
        ' Set from the Oman application setting. When True, the LoanPartyStatement template is
        ' chosen and the sub-report, joint-name and limit blocks are skipped.
        Dim blDisplayOldAcno As Boolean
        Dim R As Integer
        Dim strMailingAdd As String
        Dim T10 As String
        Dim iExpiryDate As Date, iUnadjstdate As Date
        Dim blLimitAcNo As Boolean
        Dim sSQL As String
        Dim sTtype As Short, sBaseType As Short
        Dim vArr, vLimit, vDPLimit, vArrIntRate, vLimitDT, vDPLimitDT, vLimitIT As Object
        Dim curBal As Decimal
        ' vCuAc collects the final closing balance in the first pass, and vCuTr is the running
        ' balance shown on each row in the second pass. Both start at curOpBal.
        Dim vCuTr As Decimal, vCuAc As Decimal
        Dim OldAccno As Object
        Dim sSep As String = ""
        ' Holds the original account number found in acccheck, which is printed in the oldAcno
        ' field. Empty means nothing is printed.
        Dim sTrType As String = ""
        Dim BaseType As Short = 0
        Dim sJointName As String = String.Empty
        Dim sCRep As String, sAr As String, sCurrencyCode As String
        Dim FStatmentDt As Date
        Dim rsLmtINtresult As DataTable
        Dim iLimitINt As Double
        Dim fromDate2 As Date, todate2 As Date, dtfrom2 As String, dtto2 As String
        Dim dr As DataRow, dr1 As DataRow
        ' Owns the report loaded by GetReport, and every later report write goes through its
        ' m_Report.
        Dim oDataCenterReport As New Solroza.Banking.CBS.CBSData.dDataCenterReport
        Try
            Dim blIsLoanAcount As Boolean = False
            ' Row 0 is read without a count check, so an account number that does not exist fails
            ' here and goes to the outer Catch.
            sSQL = " select basetype,statementdate,openingdate from accounts where acno = " & dblStartAcNo
            AddToLog("GetSinglePartyStatmentDataCenter", sSQL)
            rsTrans = OpenDataTable(sSQL, "", True)
            ' The flag set for base type 6 switches the cheque column to dtParty column 4 and the
            ' column heading to "Dep No.".
            If rsTrans.Rows(0)("BaseType") = 6 Then
                blIsLoanAcount = True
            End If
            ' For every base type except 1, the statement date is used when it is a valid date,
            ' and the opening date is the fallback. Otherwise FStatmentDt keeps its default.
            If rsTrans.Rows(0)("BaseType") <> 1 Then
                If IsDate(rsTrans.Rows(0)("StatementDate")) Then
                    FStatmentDt = CDate(rsTrans.Rows(0)("StatementDate"))
                ElseIf IsDate(rsTrans.Rows(0)("OpeningDate")) Then
                    FStatmentDt = CDate(rsTrans.Rows(0)("OpeningDate"))
                End If
            End If
            ' Joins the holder names with commas, so rows A and B give "A,B". With no rows,
            ' sJointName stays empty.
            sSQL = dbHelper.GetSelectQuery("JointNames") & "  where acno =  " & dblStartAcNo
            rsJT0 = OpenDataTable(sSQL, "", True)
            Dim i As Integer
            For i = 0 To rsJT0.Rows.Count - 1
                If sJointName = "" Then
                    sJointName = rsJT0.Rows(i)("Name")
                Else
                    sJointName = sJointName & "," & rsJT0.Rows(i)("Name")
                End If
            Next
            rpt = Nothing
            ' In-memory table that the report's first database table binds to. The column names
            ' must match the fields in the template.
            dt = New DataTable
            dt.Columns.Add("acno", GetType(System.Double))
            dt.Columns.Add("name", GetType(System.String))
            dt.Columns.Add("Status", GetType(System.String))
            dt.Columns.Add("OpenBal", GetType(System.Decimal))
            dt.Columns.Add("CloseBal", GetType(System.Decimal))
            dt.Columns.Add("Date", GetType(System.DateTime))
            dt.Columns.Add("Particulars", GetType(System.String))
            dt.Columns.Add("ChequeNo", GetType(System.Int32))
            dt.Columns.Add("Debit", GetType(System.Decimal))
            dt.Columns.Add("Credit", GetType(System.Decimal))
            dt.Columns.Add("Balance", GetType(System.Decimal))
            dt.Columns.Add("CurrencyCode", GetType(System.String))
            dt.Columns.Add("ValueDate", GetType(System.DateTime))
            dt.Columns.Add("TrnId", GetType(System.Decimal))
            dt.Columns.Add("Opr", GetType(System.String))
            dt.Columns.Add("Sup", GetType(System.String))
            dt.Columns.Add("ClosingDate", GetType(System.DateTime))
            ' Balance adds clear balance, pending clearing and accumulated interest, with nulls
            ' counted as zero through the database-specific function from GetIsNullForSQL. The
            ' account type is matched on code and on currency code compared without regard to
            ' case.
            sSQL = " select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.EmailID,at.alphacode ," & GetIsNullForSQL() & "(am.ClearBalance,0) + " & _
                    GetIsNullForSQL() & "(am.PendingClg,0) + " & _
                    GetIsNullForSQL() & "(am.AccumulatedInt,0) Balance from accounts a, customer c,accounttype at,AccountMaster am " & _
                    "where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.code=a.actype and  a.customernumber = c.code and a.branchcode=am.branchcode  and a.acno = am.acno and a.acno = " & dblStartAcNo
            AddToLog("GetSinglePartyStatmentDataCenter", sSQL)
            rsCustomer = OpenDataTable(sSQL, "", True)
            sCRep = System.Configuration.ConfigurationManager.AppSettings("DISPLAYOLDACNO")
            ' Appending "" turns a missing setting into an empty string, so UCase does not fail
            ' and the flag becomes False.
            blDisplayOldAcno = VB.Interaction.IIf(UCase(System.Configuration.ConfigurationManager.AppSettings("Oman") & "") = "YES", True, False)
            ' The old account number is only looked up when DISPLAYOLDACNO is YES. A null or
            ' missing result leaves sTrType empty.
            If UCase(sCRep) = "YES" Then
                '*****fetch old account no
                sSQL = "select originalaccno from acccheck where newAccNo=" & dblStartAcNo
                AddToLog("GetSinglePartyStatmentDataCenter", sSQL)
                rsTmp = OpenDataTable(sSQL, "", True)
                If rsTmp.Rows.Count > 0 Then
                    sTrType = VB.Interaction.IIf(IsDBNull(rsTmp.Rows(0)(0)), "", rsTmp.Rows(0)(0))
                End If
                rsTmp = Nothing
            End If
            ' The LEFT OUTER JOINs on users keep the account row when no closing operator or
            ' supervisor is set, and Opr and Sup then come back null. The status and branch joins
            ' are inner joins.
            sSQL = "select a.acno,br.Name as BranchName ,br.City ,Br.State , a.name,b.descr as status,a.CurrencyCode,a.BranchCode,Br.AlphaCode ,u1.AlphaCode as Opr,u2.AlphaCode as Sup,a.ClosingDate  from accounts a LEFT OUTER JOIN users u1 ON a.ClosingOperator = u1.code LEFT OUTER JOIN users u2 ON a.ClosingSupervisor = u2.code , accountstatus b,BranchMaster Br where a.status = b.code and a.acno =" & dblStartAcNo & " and a.branchcode = br.code"
            AddToLog("GetSinglePartyStatmentDataCenter", sSQL)
            rsBr = OpenDataTable(sSQL, "", True)
            ' Row 0 is read here before the row count is tested below, so an empty result already
            ' fails at this point.
            strBrName = rsBr.Rows(0)("BranchName") & ""
            strBrCity = rsBr.Rows(0)("City") & ""
            strStdt = rsBr.Rows(0)("Status")
            If rsBr.Rows.Count > 0 Then
                vCuTr = curOpBal
                vCuAc = curOpBal
                ' First pass: each credit (column 5 below 4) is added and each other row is
                ' subtracted, and ttype 26 rows are skipped. For example, opening 1000, a credit
                ' of 500 and a debit of 200 give 1300, which every output row then carries as
                ' CloseBal.
                For intRow = 0 To dtParty.Rows.Count - 1
                    sTtype = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item("ttype")), 0, dtParty.Rows(intRow).Item("ttype"))
                    If dtParty.Rows(intRow).Item(5) < 4 Then ' if CR
                        If sTtype <> 26 Then
                            vCuAc = vCuAc + VB.Val(dtParty.Rows(intRow).Item(6))
                        End If
                    Else
                        If sTtype <> 26 Then
                            vCuAc = vCuAc - VB.Val(dtParty.Rows(intRow).Item(6))
                        End If
                    End If
                Next
                ' Second pass: one output row per transaction, in dtParty order, so the running
                ' balance depends on the caller's sort.
                For intRow = 0 To dtParty.Rows.Count - 1
                    sTtype = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item("ttype")), 0, dtParty.Rows(intRow).Item("ttype"))


                    ' The branch note is never added for account numbers whose first four digits
                    ' are 9999. Otherwise it is added when the transaction and account branch
                    ' codes differ by Val: TransactionCode 12 with BranchCode 7 appends " (Trn
                    ' From 12 Br)".
                    If VB.Left(dblStartAcNo, 4) <> "9999" Then
                        If VB.Val(dtParty.Rows(intRow).Item("TransactionCode") & "") <> VB.Val(dtParty.Rows(intRow).Item("BranchCode") & "") Then
                            strMailingAdd = " (Trn From " & dtParty.Rows(intRow).Item("TransactionCode") & " Br)"
                        Else
                            strMailingAdd = ""
                        End If
                    Else
                        strMailingAdd = ""
                    End If

                    dr = dt.NewRow
                    dr!acno = dblStartAcNo
                    Dim i1 As Double = dr!acno
                    dr!Name = rsBr.Rows(0)!Name
                    dr!status = rsBr.Rows(0)!status
                    dr!OpenBal = curOpBal
                    dr!CloseBal = vCuAc
                    dr!Date = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(0)), "", dtParty.Rows(intRow).Item(0))
                    dr!Particulars = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(2)), " ", dtParty.Rows(intRow).Item(2)) & strMailingAdd
                    dr!currencycode = rsBr.Rows(0)("CurrencyCode")
                    ' When column 11 is null, the value date falls back to the row's own date.
                    dr!ValueDate = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(11)), dr!Date, dtParty.Rows(intRow).Item(11))
                    dr!TrnId = VB.Val(dtParty.Rows(intRow).Item(7))
                    dr!Opr = rsBr.Rows(0)("Opr")
                    dr!Sup = rsBr.Rows(0)("Sup")
                    dr!ClosingDate = rsBr.Rows(0)("ClosingDate")
                    ' The cheque number comes from column 3, or from column 4 when base type is 6,
                    ' and a null becomes 0.
                    If Not blIsLoanAcount Then
                        dr!ChequeNo = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(3)), 0, dtParty.Rows(intRow).Item(3))
                    Else
                        dr!ChequeNo = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(4)), 0, dtParty.Rows(intRow).Item(4))
                    End If
                    ' The running balance skips both ttype 26 and BreakDepositPenal voucher rows,
                    ' while the first pass skips only ttype 26. The last row's Balance can
                    ' therefore differ from CloseBal when penal rows exist. The amount is still
                    ' shown in Credit or Debit either way.
                    If dtParty.Rows(intRow).Item(5) < 4 Then ' if CR
                        If sTtype <> 26 And VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow)("vouchertype")), 0, dtParty.Rows(intRow)("vouchertype")) <> Enums.EnumClass.VoucherTypesEnum.BreakDepositPenal Then
                            vCuTr = vCuTr + VB.Val(dtParty.Rows(intRow).Item(6))
                        End If
                        dr!Credit = VB.Val(dtParty.Rows(intRow).Item(6))
                        dr!Debit = 0
                        ' The credit branch stores a two-decimal string, which the Decimal column
                        ' converts back. The debit branch stores the Decimal directly.
                        dr!Balance = vCuTr.ToString("0.00")
                    Else
                        If sTtype <> 26 And VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow)("vouchertype")), 0, dtParty.Rows(intRow)("vouchertype")) <> Enums.EnumClass.VoucherTypesEnum.BreakDepositPenal Then
                            vCuTr = vCuTr - VB.Val(dtParty.Rows(intRow).Item(6))
                        End If
                        dr!Debit = VB.Val(dtParty.Rows(intRow).Item(6))
                        dr!Credit = 0
                        dr!Balance = vCuTr
                    End If

                    ' The range for the limit history runs from the first row's value date to the
                    ' last row's value date, because iExpiryDate is overwritten on every later
                    ' row. With a single row only the start is set here.
                    If intRow = 0 Then
                        iUnadjstdate = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(11)), dr!Date, dtParty.Rows(intRow).Item(11))
                        If IsDateNull(iUnadjstdate) Then iUnadjstdate = mWorkingDate
                    ElseIf dtParty.Rows.Count - 1 <> 0 Then
                        iExpiryDate = VB.Interaction.IIf(IsDBNull(dtParty.Rows(intRow).Item(11)), dr!Date, dtParty.Rows(intRow).Item(11))
                        If IsDateNull(iExpiryDate) Then iExpiryDate = mWorkingDate
                    End If
                    dt.Rows.Add(dr)
                Next
                ' Any date still unset after the loop, for example with no rows at all, is
                ' replaced by the working date when IsDateNull reports it.
                If IsDateNull(iUnadjstdate) Then iUnadjstdate = mWorkingDate
                If IsDateNull(iExpiryDate) Then iExpiryDate = mWorkingDate

                'FETCH LIMIT CHANGE HISTORY OF THE CUSTOMER
                rsChangeHis = New DataTable()
                ' Fetches the limit-change history for pLimIntAcno over that date range. It is
                ' bound to the LimitInt sub-report below.
                rsChangeHis = GetPartyStaChangeHis(iUnadjstdate, iExpiryDate, pLimIntAcno, False, False, rsTrans.Rows(0)("BaseType"))

                'BANKNAME FROM CBSPARAMS
                sAr = gBankName

                ' Template choice: with the Oman setting off, intPrnChk 1 loads PartyStatement and
                ' 0 loads LoansStatement, and other values load nothing here. With it on,
                ' LoanPartyStatement is always loaded.
                If Not blDisplayOldAcno Then
                    If intPrnChk = 1 Then
                        oDataCenterReport.GetReport( _
                           Solroza.Banking.CBS.Enums.EnumClass.ReportId.PartyStatement, _
                           Enums.EnumClass.RptFileTypeEnum.ReportObject, _
                           "", _
                           True)
                    End If

                    If intPrnChk = 0 Then
                        oDataCenterReport.GetReport( _
                            Enums.EnumClass.ReportId.LoansStatement, _
                            Enums.EnumClass.RptFileTypeEnum.ReportObject, _
                            "", _
                            True)
                    End If
                Else
                    oDataCenterReport.GetReport( _
                            Enums.EnumClass.ReportId.LoanPartyStatement, _
                            Enums.EnumClass.RptFileTypeEnum.ReportObject, _
                            "", _
                            True)
                End If
                blndata = True

                ' With no transactions, a single placeholder row carries name, status and balances
                ' so the header and footer still have data. The detail area is suppressed so the
                ' row does not print, and its Balance equals the opening balance.
                If dtParty.Rows.Count = 0 Then
                    dr1 = dt.NewRow
                    dr1!acno = dblStartAcNo
                    Dim i1 As Double = dr1!acno
                    dr1!Name = rsBr.Rows(0)!Name
                    dr1!status = rsBr.Rows(0)!status
                    dr1!OpenBal = curOpBal
                    dr1!CloseBal = vCuAc
                    dr1!Particulars = ""
                    dr1!currencycode = rsBr.Rows(0)("CurrencyCode")
                    dr1!TrnId = 0
                    dr1!ChequeNo = 0
                    dr1!Credit = 0
                    dr1!Debit = 0
                    dr1!Balance = vCuTr.ToString("0.00")
                    dt.Rows.Add(dr1)
                    oDataCenterReport.m_Report.ReportDefinition.Areas("DetailArea1").AreaFormat.EnableSuppress = True
                End If
                ' Binds after every row is added, including the placeholder.
                oDataCenterReport.m_Report.Database.Tables(0).SetDataSource(dt)


                If Not blDisplayOldAcno Then
                    Try
                        ' Both suppress states are set explicitly, so the sub-report headers and
                        ' detail show only when history rows exist. An error here is ignored and
                        ' leaves the sub-report as the template has it.
                        oDataCenterReport.m_Report.Subreports("LimitInt").Database.Tables(0).SetDataSource(rsChangeHis)
                        If rsChangeHis.Rows.Count = 0 Then
                            oDataCenterReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            oDataCenterReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                            oDataCenterReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        Else
                            oDataCenterReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                            oDataCenterReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                            oDataCenterReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' Joint names and the global report header go into text objects in section
                        ' 1. A missing object is ignored.
                        CType(oDataCenterReport.m_Report.ReportDefinition.Sections(1).ReportObjects("JointName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sJointName
                        CType(oDataCenterReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    Catch ex As Exception
                    End Try
                End If
                Try
                    ' The title depends on intAcSelection. Case 0 keeps the template title, cases
                    ' 1 and 2 use the working date, and case 3 prints the month and year. Case 4
                    ' needs vrStDate and vrEnDate to convert to Date, otherwise the error is
                    ' ignored and the title stays unchanged.
                    Select Case intAcSelection
                        Case 0
                        Case 1
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "From : " & mWorkingDate & " To : " & mWorkingDate & " As On " & mWorkingDate
                        Case 3
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Party Statement Of Month " & mWorkingDate.ToString("MMMM - yyyy")
                        Case 2
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Party Statement From Last Statement Date to " & mWorkingDate
                        Case 4
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "From : " & CType(vrStDate, Date).ToString("dd/MMM/yyyy") & " To : " & CType(vrEnDate, Date).ToString("dd/MMM/yyyy") & " As On " & mWorkingDate
                    End Select

                Catch ex As Exception
                End Try

                If Not blDisplayOldAcno Then
                    Try
                        If Not blIsLoanAcount Then
                            ' The heading matches the column chosen for ChequeNo above.
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Chq No."
                        Else
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Dep No."
                        End If
                    Catch ex As Exception
                    End Try
                End If
                Try
                    If rsCustomer.Rows.Count > 0 Then
                        'FETCH PARTY ADDRESS
                        T10 = VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("resaddress1")), "", rsCustomer.Rows(0)("resaddress1")) & ", " & VB.vbNewLine & VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("resaddress2")), "", rsCustomer.Rows(0)("resaddress2") & ",") & VB.vbNewLine
                        '********** TO PRINTPINCODE IN ADDREESS ***********
                        T10 = T10 & VB.Interaction.IIf(Trim(rsCustomer.Rows(0)("resaddress3").ToString()) = "", "", Trim(rsCustomer.Rows(0)("resaddress3").ToString()) + "," & VB.vbNewLine) & VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("rescity").ToString), "", rsCustomer.Rows(0)("rescity").ToString) & "-" & VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("respin").ToString), "", rsCustomer.Rows(0)("respin").ToString)
                        ' Single quotes are doubled in the copy of the address used by the formula.
                        Dim sAddrFormula As String = VB.Strings.Replace(T10, "'", "''")
                        ' Unlike the e-mail field, these writes share one Try, so a failure in any
                        ' of them skips the rest of the header and footer fields.
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("custid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rsCustomer.Rows(0)("code")
                        Try
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Emailid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("EmailID")), "", rsCustomer.Rows(0)("EmailID"))
                        Catch ex As Exception
                        End Try
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("Balance")), "", rsCustomer.Rows(0)("Balance"))
                        ' A positive balance gets " Cr", and zero or negative gets " Dr". For
                        ' example, 250.5 shows "250.5 Cr" and -40 shows "-40 Dr".
                        If rsCustomer.Rows(0)("Balance") > 0 Then
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("Balance") & " Cr"), "", rsCustomer.Rows(0)("Balance") & " Cr")
                        Else
                            CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = VB.Interaction.IIf(IsDBNull(rsCustomer.Rows(0)("Balance") & " Dr"), "", rsCustomer.Rows(0)("Balance") & " Dr")
                        End If
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TxtActype"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rsCustomer.Rows(0)("AlphaCode")
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BranchCode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rsBr.Rows(0)("BranchCode")


                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("AlphaCodeBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "/ " & VB.Interaction.IIf(IsDBNull(rsBr.Rows(0)("AlphaCode")), "", rsBr.Rows(0)("AlphaCode"))
                        ' The text object gets the raw address, while the Address formula gets the
                        ' escaped copy passed through getlinebreak.
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Address1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = T10
                        oDataCenterReport.m_Report.DataDefinition.FormulaFields("Address").Text = getlinebreak(sAddrFormula)
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "For, " & sAr
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtBranch"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBranchName
                    Else
                        ' With no customer row, only the branch code parameter is printed.
                        CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BranchCode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mBranchCode
                    End If
                Catch ex As Exception
                End Try


                'OLD ACCNO PRINT
                If sTrType <> "" Then
                    ' This block has no Try of its own, so a missing oldAcno or Text28 object
                    ' sends the whole method to the outer Catch. Both are unsuppressed only when
                    ' an old number was found.
                    CType(oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("oldAcno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sTrType
                    oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("oldAcno").ObjectFormat.EnableSuppress = False
                    oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text28").ObjectFormat.EnableSuppress = False
                End If
                Try
                    If Not blDisplayOldAcno Then
                        ' Base types 3, 4 and 5 print limit details from strLmtDtl split on "^".
                        ' Index 0 is the limit amount and 1 the DP amount, and indexes 4, 5 and 7
                        ' are wrapped in double quotes to form formula string literals. Fewer than
                        ' eight fields raises an index error, which is ignored and leaves the
                        ' later formulas unset.
                        If (rsTrans.Rows(0)("BaseType") = 3 Or rsTrans.Rows(0)("BaseType") = 4 Or rsTrans.Rows(0)("BaseType") = 5) Then
                            vLimit = Split(strLmtDtl, "^")
                            Try
                                If Trim(strLmtDtl) = "" Then
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("LimitAmt").Text = 0
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("DPAmt").Text = 0
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("LmtRenDt").Text = ""
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("DocRenDt").Text = ""
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("StockDueDt").Text = ""
                                Else
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("LimitAmt").Text = VB.Val(VB.Interaction.IIf(IsDBNull(vLimit(0)), 0, vLimit(0)))
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("DPAmt").Text = VB.Val(VB.Interaction.IIf(IsDBNull(vLimit(1)), 0, vLimit(1)))
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("LmtRenDt").Text = VB.Interaction.IIf(IsDBNull(vLimit(4)), "", Chr(34) & vLimit(4) & Chr(34))
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("DocRenDt").Text = VB.Interaction.IIf(IsDBNull(vLimit(5)), "", Chr(34) & vLimit(5) & Chr(34))
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("StockDueDt").Text = VB.Interaction.IIf(IsDBNull(vLimit(7)), "", Chr(34) & vLimit(7) & Chr(34))
                                End If
                            Catch ex As Exception
                            End Try
                            ' Rate entries are "|"-separated "rate^amount" pairs, and the loop
                            ' stops one before UBound, so the piece after the last "|" is ignored.
                            ' For example, "9.5^120|10^80|" sets IntRate1=9.5, IntAmt1=120,
                            ' IntRate2=10 and IntAmt2=80. Each IntRateN and IntAmtN must exist in
                            ' the template.
                            vArrIntRate = Split(strIntRate, "|")
                            If Trim(strIntRate) <> "" Then
                                For intRow = 0 To UBound(vArrIntRate) - 1
                                    vArr = Split(vArrIntRate(intRow), "^")
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("IntRate" & intRow + 1).Text = VB.Val(VB.Interaction.IIf(IsDBNull(vArr(0)), 0, vArr(0)))
                                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("IntAmt" & intRow + 1).Text = VB.Val(VB.Interaction.IIf(IsDBNull(vArr(1)), 0, vArr(1)))
                                Next
                            End If
                        Else
                            ' For other base types, the limit section of the page header is
                            ' hidden.
                            oDataCenterReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                        End If
                    End If
                    ' This write and the Remark write share the Try above, so an error in the
                    ' limit or rate steps leaves both unset.
                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("BalEachRow").Text = intPrnBal
                    strPrtyStmtRemark = VB.Strings.Replace(strPrtyStmtRemark, "'", "''")
                    ' Turns the remark into a Crystal formula string literal: quotes are doubled
                    ' and each newline becomes a chr(13) concatenation. A remark of "Line A", a
                    ' newline and "It's" becomes 'Line A'+chr(13)+'It''s'.
                    strPrtyStmtRemark = "'" & VB.Strings.Replace(strPrtyStmtRemark, vbNewLine, "'+chr(13)+'") & "'"
                    oDataCenterReport.m_Report.DataDefinition.FormulaFields("Remark").Text = VB.Strings.Trim(strPrtyStmtRemark)
                Catch ex As Exception
                End Try
                ' The report is taken before the holder object is released, and the caller owns it
                ' from here on.
                rpt = oDataCenterReport.m_Report
                dt = Nothing
                rsBr = Nothing
                oDataCenterReport = Nothing
            End If
        Catch ex As Exception
            ' Any error not ignored above is wrapped with the method and module name and thrown,
            ' so the caller never receives a partly built report through the return value.
            Throw basGen.LANVOVEXError(ex, "GetSinglePartyStatmentDataCenter", g_modName, True)
        End Try
        Return rpt
    End Function

End Class
