' Builds two Crystal Reports documents and refreshes the overdue figure stored on loan accounts.
' The two report functions load a report definition through clsCallReport and bind DataTables to
' the main report and its subreports. They then fill header text from gStrRepHeader and from their
' arguments. UpdateLoanOverDueAsOnDate works out loan account-number ranges and runs an overdue
' calculation routine for each range. It then copies LoanOverdue from a per-terminal work table
' into loandetails.overdue5, which is why each update has to come after the calculation call
' before it. DBType decides the work-table name, the update syntax and the cleanup.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport1
    Inherits clsCommon



#Region "Advance"


#Region "Calling Function"
    ''' <summary>
    ''' Returns the loaded report, or Nothing when the report definition cannot be loaded. DT feeds
    ''' the main report, dtsub feeds the FDSupplementrySubRep subreport and dtjoint feeds the
    ''' FdSuppJointName subreport.
    ''' </summary>
    Public Function getFDSupplementary(ByVal dtsub As DataTable, ByVal DT As DataTable, ByVal DrCr As eSupplimentryOpt, ByVal PgBrk As Boolean, ByVal varDate As Date, ByVal mWorkingDate As Date,
                                       ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer,
                                       Optional ByVal BrCode As Integer = 0, Optional ByVal BrName As String = "", Optional ByVal showsecondDate As Boolean = False,
                                       Optional ByVal sTitle As String = "", Optional ByVal dtjoint As DataTable = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim obj As New clsCallReport
        Try
            Dim DrCrvar As String
            DrCrvar = ""
            obj = New clsCallReport
            ' A failed load returns Nothing instead of throwing, so callers must check the result.
            If obj.GetReport(10132, RptFileTypeEnum.CRY, True) = True Then
                obj.m_Report.Database.Tables(0).SetDataSource(DT)
                Try
                    Dim obj1 As Object
                    Dim SecTrnDate As String
                    Dim strSQL As String
                    SecTrnDate = ""
                    ' The region date is looked up only when showsecondDate is set and
                    ' mByteReportType is not 2. Otherwise SecTrnDate stays empty and the header
                    ' shows only the dd/MM/yyyy date.
                    If showsecondDate = True And obj.mByteReportType <> 2 Then
                        strSQL = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(varDate, False) & "'"
                        AddToLog("getSupplementary", strSQL)
                        obj1 = ExecuteScalar(strSQL, True)
                        ' No matching row (Nothing) and a NULL column are both shown as no region
                        ' date. Any other value v becomes " Region Date ( v ) ", appended right
                        ' after the formatted date.
                        If IsNothing(obj1) = True Then
                            SecTrnDate = ""
                        ElseIf IsDBNull(obj1) = True Then
                            SecTrnDate = ""
                        Else
                            SecTrnDate = " Region Date ( " & obj1 & " ) "
                        End If
                    End If
                    ' The head-office layout keeps its header objects inside the first
                    ' PageHeaderArea1 section and honours PgBrk. Other branches address the
                    ' objects directly, also set the txtT_Title text and never change page breaks.
                    If mBranchCode = HOBRANCHCODE Then
                        With obj.m_Report
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text10").Text = gStrRepHeader
                            ' A DrCr value other than Credit, Debit or Both leaves DrCrvar empty,
                            ' so no transaction-type text is shown.
                            If DrCr = eSupplimentryOpt.Credit Then DrCrvar = ", Trn Type : Credit"
                            If DrCr = eSupplimentryOpt.Debit Then DrCrvar = ", Trn Type : Debit"
                            If DrCr = eSupplimentryOpt.Both Then DrCrvar = ", Trn Type : Credit & Debit (Both)"
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text23").Text = "DATE OF TRANSACTION : " & varDate.ToString("dd/MM/yyyy") & SecTrnDate & DrCrvar
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text24").Text = "User ID :" & UserID & "/" & TerminalId
                            ' PgBrk turns on a new page after the first group header section, so
                            ' each group starts on its own page.
                            If PgBrk = True Then
                                .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableNewPageAfter = True
                            Else
                                .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableNewPageAfter = False
                            End If
                            ' Subreport names must match those in the report file. An exception
                            ' here or in any header step skips the remaining steps in this block,
                            ' but the report is still returned.
                            .Subreports("FDSupplementrySubRep.rpt").Database.Tables(0).SetDataSource(dtsub)
                            .Subreports("FdSuppJointName.rpt").Database.Tables(0).SetDataSource(dtjoint)
                        End With
                    Else
                        With obj.m_Report
                            .ReportDefinition.ReportObjects("Text10").Text = gStrRepHeader
                            If DrCr = eSupplimentryOpt.Credit Then DrCrvar = ", Trn Type : Credit"
                            If DrCr = eSupplimentryOpt.Debit Then DrCrvar = ", Trn Type : Debit"
                            If DrCr = eSupplimentryOpt.Both Then DrCrvar = ", Trn Type : Credit & Debit (Both)"
                            .ReportDefinition.ReportObjects("Text23").Text = "DATE OF TRANSACTION : " & varDate.ToString("dd/MM/yyyy") & SecTrnDate & DrCrvar
                            .ReportDefinition.ReportObjects("Text24").Text = "User ID :" & UserID & "/" & TerminalId
                            .ReportDefinition.ReportObjects("txtT_Title").Text = sTitle
                            .Subreports("FDSupplementrySubRep.rpt").Database.Tables(0).SetDataSource(dtsub)
                            .Subreports("FdSuppJointName.rpt").Database.Tables(0).SetDataSource(dtjoint)
                        End With
                    End If
                Catch ex As Exception
                End Try
                Return obj.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Failures outside the header block, such as loading the report or binding DT, are
            ' wrapped by LANVOVEXError and rethrown.
            Throw LANVOVEXError(ex, "getFDSupplementary", g_modName, True)
        End Try
    End Function
#End Region
#End Region


#Region "IntCalc"
    ''' <summary>
    ''' The return value is assigned True only on the early exit when no loan account range exists.
    ''' Every other path that completes leaves the Boolean at its default, False. Errors are
    ''' rethrown, and the Finally block always tidies the work table or the connection.
    ''' </summary>
    Public Function UpdateLoanOverDueAsOnDate(ByVal mWorkingDate As Date, ByVal TerminalId As Object, Optional ByVal pAcNoInput As Boolean = False, Optional ByVal pStartAcno As Decimal = 0, Optional ByVal pEndAcNo As Decimal = 0, Optional ByVal mIsForIntcalc As Boolean = False) As Boolean
        Dim objtable As DataTable
        Dim strSQL As String
        Dim strMsg As String = ""
        Dim BnkNature As Short
        Dim vendAcNo As Double
        Dim vstrAcNo As Double
        Dim varLoanOverdueTableName As String
        Try
            BnkNature = getBankNature()
            ' When pAcNoInput is False the ranges come from the database. When it is True,
            ' pStartAcno to pEndAcNo is used as one range.
            If pAcNoInput = False Then
                ' ARS banks with mIsForIntcalc get one row per branch and account type. The rows
                ' cover only loan accounts (basetype 5, status not 9) whose branch parameters have
                ' InterestAfterMaturity equal to 1. Without mIsForIntcalc, a single min/max row
                ' spans every such loan account present in loandetails.
                If BnkNature = BankNatureEnum.ARS Then
                    If mIsForIntcalc = True Then
                        strSQL = " select a.branchcode,Actype,Min(a.Acno) as StartAcno,Max(a.Acno) as EndAcno from accounts a,loandetails l,accounttypebranchparameters at " & _
                                " where a.acno = l.acno and a.branchcode = l.branchcode and at.branchcode = a.branchcode and at.code =a.actype and a.currencycode =at.currencycode and a.basetype = 5 and a.status <> 9 " & _
                                "  and " & GetIsNullForSQL() & "(at.InterestAfterMaturity,0) = 1 group by a.branchcode ,Actype"
                    Else
                        strSQL = " select Min(Acno) as StartAcno,Max(Acno) as EndAcno from accounts where basetype = 5 and status <> 9 and acno in(select acno from loandetails) "
                    End If
                Else
                    ' Other banks doing interest calculation get one range per branch rather than
                    ' per branch and account type.
                    If mIsForIntcalc = True Then
                        strSQL = " select a.branchcode,Min(a.Acno) as StartAcno,Max(a.Acno) as EndAcno from accounts a,loandetails l,accounttypebranchparameters at " & _
                            " where a.acno = l.acno and a.branchcode = l.branchcode and at.branchcode = a.branchcode and at.code =a.actype and a.currencycode =at.currencycode and a.basetype = 5 and a.status <> 9 " & _
                            "  and " & GetIsNullForSQL() & "(at.InterestAfterMaturity,0) = 1 group by a.branchcode "
                    Else
                        strSQL = " select Min(Acno) as StartAcno,Max(Acno) as EndAcno from accounts where basetype = 5 and status <> 9 and acno in(select acno from loandetails) "
                    End If
                End If

                objtable = OpenDataTable(strSQL, objtable, "", True)
                If objtable.Rows.Count > 0 Then
                    ' The ungrouped query always returns one row, and with no matching accounts
                    ' its Min and Max are NULL. Appending "" turns them into empty strings that
                    ' Val reads as 0, so the function exits with True. The grouped queries return
                    ' no rows instead, and the loop below simply does not run.
                    If Val(objtable.Rows(0)("StartAcNo") & "") = 0 And Val(objtable.Rows(0)("EndAcno") & "") = 0 Then ' There is no loan account exist
                        UpdateLoanOverDueAsOnDate = True
                        Exit Function
                    End If
                End If
                Dim objRow As DataRow
                For Each objRow In objtable.Rows
                    vstrAcNo = CDbl(objRow("StartAcNo"))
                    vendAcNo = CDbl(objRow("EndAcno"))
                    Dim varLoanAmount As Decimal
                    Dim varLoanIntFrom As Decimal
                    Dim varLoanIntTo As Decimal
                    Dim varLoanIntDays As Decimal
                    Dim varLoanIntAmount As Decimal
                    Dim varLoanIntPaidUpto As Decimal
                    Dim varLoanDrIntRate As Decimal
                    Dim varLoanOverdueInt As Decimal
                    Dim varLoanDocumentDate As Decimal
                    Dim varPenalAmount As Decimal
                    Dim varShareholderClass As Integer
                    Dim varIntCalcUpto As Date
                    Dim varSanctionedLimit As Decimal
                    ' On SQL Server the leading '#' makes a session-local temporary table. Other
                    ' databases get an ordinary table whose name ends in the terminal id, so
                    ' terminals running at the same time do not share a work table.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        varLoanOverdueTableName = "#LoanOverDue" & TerminalId
                    Else
                        varLoanOverdueTableName = "LoanOverDue" & TerminalId
                    End If
                    ' ARS and DAR banks use the ARS routine and every other bank uses the general
                    ' one. Both receive the range, working date and terminal id, and the long list
                    ' of zero-valued locals is passed in alongside them.
                    If BnkNature = BankNatureEnum.ARS OrElse BnkNature = BankNatureEnum.DAR Then
                        Call Loan_OverDue_Calculation_Table_ARS(vstrAcNo, vendAcNo, varLoanDocumentDate, varLoanAmount, varLoanIntPaidUpto, varLoanOverdueInt, varPenalAmount, _
                                                                 varLoanIntFrom, varLoanIntTo, varLoanIntDays, varLoanIntAmount, varSanctionedLimit, varShareholderClass, varIntCalcUpto, _
                                                                 varLoanDrIntRate, strMsg, mWorkingDate, TerminalId, True, 0)
                    Else
                        Call Loan_OverDue_Calculation_Table(vstrAcNo, vendAcNo, varLoanDocumentDate, varLoanAmount, varLoanIntPaidUpto, varLoanOverdueInt, varPenalAmount, _
                                               varLoanIntFrom, varLoanIntTo, varLoanIntDays, varLoanIntAmount, varSanctionedLimit, varShareholderClass, varIntCalcUpto, _
                                               varLoanDrIntRate, strMsg, mWorkingDate, TerminalId, True, 0)
                    End If
                    ' The whole range is first reset to 0 because the next update only touches
                    ' accounts that appear in the work table. Accounts without a work-table row
                    ' would otherwise keep an old overdue5 value.
                    strSQL = " update loandetails set overdue5 = 0 where acno between " & vstrAcNo & " and " & vendAcNo & " and Acno in(select acno from accounts where basetype = 5) "
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        Call ExecuteQuery(strSQL, False, 180)
                    Else
                        Call ExecuteQuery(strSQL, True, 180)
                    End If
                    ' Oracle has no UPDATE ... FROM join, so it uses a correlated subquery. The
                    ' WHERE ... IN clause limits the update to accounts that are in the work
                    ' table, so other rows are not set to NULL.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "update loandetails l set overdue5 = (Select a.LoanOverdue from " & varLoanOverdueTableName & " a where  l.acno=a.acno and l.acno between " & vstrAcNo & " and " & vendAcNo & ")" & _
                                " where l.acno in (select a.acno from " & varLoanOverdueTableName & " a where a.acno between " & vstrAcNo & " and " & vendAcNo & ")"

                    Else
                        ' SQL Server style update joining loandetails to the work table on acno
                        ' within the current range.
                        strSQL = "update loandetails set overdue5 = a.LoanOverdue from loandetails l," & varLoanOverdueTableName & " a where  l.acno=a.acno and l.acno between " & vstrAcNo & " and " & vendAcNo
                    End If
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        Call ExecuteQuery(strSQL, False, 180)
                    Else
                        Call ExecuteQuery(strSQL, True, 180)
                    End If
                    ' The work table is removed after each range, before the next iteration's
                    ' calculation runs.
                    Call DeleteDummyTable(varLoanOverdueTableName)
                Next

            Else
                ' A caller-supplied range goes through the same calculate, reset, copy and delete
                ' steps exactly once. Here the reset skips status 9 accounts, so their overdue5
                ' keeps its old value, whereas the range path above resets every loan account in
                ' the range.
                vstrAcNo = CDbl(pStartAcno)
                vendAcNo = CDbl(pEndAcNo)
                Dim varLoanAmount As Decimal
                Dim varLoanIntFrom As Decimal
                Dim varLoanIntTo As Decimal
                Dim varLoanIntDays As Decimal
                Dim varLoanIntAmount As Decimal
                Dim varLoanIntPaidUpto As Decimal
                Dim varLoanDrIntRate As Decimal
                Dim varLoanOverdueInt As Decimal
                Dim varLoanDocumentDate As Decimal
                Dim varPenalAmount As Decimal
                Dim varShareholderClass As Integer
                Dim varIntCalcUpto As Date
                Dim varSanctionedLimit As Decimal
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    varLoanOverdueTableName = "#LoanOverDue" & TerminalId
                Else
                    varLoanOverdueTableName = "LoanOverDue" & TerminalId
                End If
                If BnkNature = BankNatureEnum.ARS OrElse BnkNature = BankNatureEnum.DAR Then
                    Call Loan_OverDue_Calculation_Table_ARS(vstrAcNo, vendAcNo, varLoanDocumentDate, varLoanAmount, varLoanIntPaidUpto, varLoanOverdueInt, varPenalAmount, _
                                                             varLoanIntFrom, varLoanIntTo, varLoanIntDays, varLoanIntAmount, varSanctionedLimit, varShareholderClass, varIntCalcUpto, _
                                                             varLoanDrIntRate, strMsg, mWorkingDate, TerminalId, True, 0)
                Else
                    Call Loan_OverDue_Calculation_Table(vstrAcNo, vendAcNo, varLoanDocumentDate, varLoanAmount, varLoanIntPaidUpto, varLoanOverdueInt, varPenalAmount, _
                                           varLoanIntFrom, varLoanIntTo, varLoanIntDays, varLoanIntAmount, varSanctionedLimit, varShareholderClass, varIntCalcUpto, _
                                           varLoanDrIntRate, strMsg, mWorkingDate, TerminalId, True, 0)
                End If
                strSQL = " update loandetails set overdue5 = 0 where acno between " & vstrAcNo & " and " & vendAcNo & " and Acno in(select acno from accounts where status <> 9 and basetype = 5) "
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    Call ExecuteQuery(strSQL, False, 180)
                Else
                    Call ExecuteQuery(strSQL, True, 180)
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle form: the inner join with loandetails restricts the update to
                    ' accounts in both tables within the range, and the correlated subquery
                    ' supplies each account's LoanOverdue.
                    strSQL = "update loandetails l set overdue5 =(select l1.loanoverdue from  " & varLoanOverdueTableName & " l1 where l.acno =l1.acno ) where l.acno in " & _
                                " (select l.acno from loandetails l ," & varLoanOverdueTableName & " l1 where l.acno =l1.acno and l.acno between " & vstrAcNo & " and " & vendAcNo & ")"
                    Call ExecuteQuery(strSQL, True, 180)
                Else
                    strSQL = "update loandetails set overdue5 = a.LoanOverdue from loandetails l," & varLoanOverdueTableName & " a where  l.acno=a.acno and l.acno between " & vstrAcNo & " and " & vendAcNo
                    Call ExecuteQuery(strSQL, False, 180)
                End If
                Call DeleteDummyTable(varLoanOverdueTableName)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanOverDueAsOnDate", g_modName, True)
        Finally
            ' On databases other than SQL Server, the work table is dropped if it still exists,
            ' which covers an error before DeleteDummyTable. On SQL Server the connection is
            ' closed instead.
            If DBType <> DataBaseTypeEnum.SQLSERVER Then
                Call DropTableExist(varLoanOverdueTableName, True)
            Else
                Call cnClose()
            End If
        End Try
    End Function
#End Region


#Region "R.DRegister"

    ''' <summary>
    ''' Sets blnData to False and returns Nothing when no deposit qualifies. Sets it to True and
    ''' returns the bound report when data is found. If the report cannot be loaded it returns
    ''' Nothing and leaves blnData unchanged.
    ''' </summary>
    Public Function GetRDDueRegisterReport(ByRef blnData As Boolean, ByVal mStartBranchCode As Long, ByVal mEndBranchCode As Long, _
                                           ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, ByVal mDueDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsReport As DataTable
        Dim strSql As String
        Dim obj As clsCallReport
        Try
            ' Keeps deposits (status not 9) whose InstallmentDueDate is on or after mDueDate and
            ' which still have installments outstanding, counting NULL counts as 0. For example,
            ' DueInstallament 12 with PaidInstallment 9 gives RemainingInsatallment 3 and is
            ' listed, while 5 due with 5 paid gives 0 and is dropped. The branch and account
            ' ranges are inclusive.
            strSql = "select d.AcNo,A.Name,D.InstallmentAmount,D.InstallmentDueDate,D.DueInstallament," & _
                    "  D.PaidInstallment," & GetIsNullForSQL() & "(D.DueInstallament,0) - " & GetIsNullForSQL() & "(D.PaidInstallment,0) " & _
                    " as RemainingInsatallment from DepositMaster d" & _
                    " inner join accounts A on A.Acno = d.Acno " & _
                    " where d.Status <> 9 and  D.InstallmentDueDate >= '" & GetDateStringForSQL(mDueDate, False) & "' " & _
                    " and " & GetIsNullForSQL() & "(D.DueInstallament,0) - " & GetIsNullForSQL() & "(D.PaidInstallment,0) > 0 " & _
                    " and a.branchcode between " & mStartBranchCode & " and " & mEndBranchCode & _
                    " and d.AcNo between " & mStartAcNo & "  and " & mEndAcNo & _
                    ""
            rsReport = New DataTable
            rsReport = OpenDataTable(strSql, "", True)
            If rsReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            obj = New clsCallReport
            ' The load request passes RptFileTypeEnum.RTF, unlike the CRY request used for the
            ' supplementary report.
            If obj.GetReport(10138, RptFileTypeEnum.RTF, True) Then
                obj.m_Report.Database.Tables(0).SetDataSource(rsReport)
                With obj.m_Report.ReportDefinition
                    ' A failure setting the bank name or title text is ignored, and the report is
                    ' still returned with its data bound.
                    Try
                        .ReportObjects("txtBkName").Text = gStrRepHeader
                        .ReportObjects("txtRepTitle").Text = "RD Due Regeister"
                    Catch ex As Exception
                    End Try
                End With
            Else
                ' Leaving here returns Nothing without touching blnData.
                Exit Function
            End If
            blnData = True
            Return obj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRDDueRegisterReport", g_modName, True)
        End Try
    End Function
#End Region

End Class
