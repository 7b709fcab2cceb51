' Builds Crystal Reports register documents: each public function loads a numbered report layout
' through clsCallReport, queries the bank's tables, binds the resulting DataTable as the layout's
' first table and fills the page header and footer text objects. The ByRef flag is set True only
' when rows were found; in every other case the function returns Nothing. GetLockerRegister hands
' most register types to the private rent-received query, which binds its filters as command
' parameters with a prefix that depends on the database type. The other registers build SQL text
' by concatenation and add filters for branch, number ranges and options. A branch code equal to
' HOBRANCHCODE drops the branch filter so that all branches are listed, and exceptions are
' rethrown through LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class clsReport4
    Inherits clsCommon

#Region "Report"


    ''' <summary>
    ''' Picks the register by intLockerRegType. Types 1 to 13, 15, 18 and 19 all go to
    ''' GetLockerRentRecRegister with every argument passed on unchanged, so type 7 and type 1
    ''' produce the same rent-received register.
    ''' </summary>
    Public Function GetLockerRegister(ByRef blndata As Boolean, ByVal intLockerRegType As Short, ByVal strStLockerType As String, _
                                      ByVal strEnLockerType As String, ByVal lngStLockerNo As Integer, ByVal lngEnLockerNo As Integer, _
                                     ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal curStAmt As Decimal, ByVal curEnAmt As Decimal, ByVal varStDate As Object, ByVal varEnDate As Object, _
                                     ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, _
                                     Optional ByVal intStatus As Short = 0, Optional ByVal mFBrCode As Short = 0, Optional ByVal mTBrcode As Short = 0, _
                                     Optional ByVal markUnMark As Short = 0, Optional ByVal monthsDiff As Integer = 0, Optional ByVal crtOrder As Short = 0, _
                                     Optional ByVal pBankNature As Short = 0, Optional ByVal MonthNo As Integer = 0, _
                                     Optional ByVal FreezeUnFreezeReg As Integer = 0, Optional ByVal iStaffOther As Short = 0, _
                                     Optional ByVal iCalculateTax As Short = 0) As ReportDocument
        Try
            Select Case intLockerRegType
                Case 1 To 13, 15, 18, 19
                    ' Assigning to the function name sets the return value, and blndata is passed
                    ' ByRef so the callee's flag reaches the caller.
                    GetLockerRegister = GetLockerRentRecRegister(blndata, intLockerRegType, strStLockerType, strEnLockerType, lngStLockerNo, lngEnLockerNo, dblStAcNo, dblEnAcNo, curStAmt, curEnAmt, varStDate, varEnDate, mWorkingDate, _
                                                                 mBranchCode, UserId, TerminalId, intStatus, mFBrCode, mTBrcode, markUnMark, monthsDiff, crtOrder, pBankNature, MonthNo, FreezeUnFreezeReg, iStaffOther, iCalculateTax)
                Case 14, 16, 17

            End Select
        Catch ex As Exception
            ' Any failure, including one raised inside GetLockerRentRecRegister, is thrown again
            ' as whatever LANVOVEXError returns for this method name.
            Throw LANVOVEXError(ex, "GetLockerRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Locker rent received register: the rent receipts (TrnLocker) dated varStDate to varEnDate
    ''' for the locker type, locker number, account and amount ranges, at branches mFBrCode to
    ''' mTBrcode (mBranchCode when no branch range is given), in layout 180. Returns Nothing with
    ''' blndata False when the layout can't be loaded or nothing matches. The other options of
    ''' GetLockerRegister add no filter here.
    ''' </summary>
    Private Function GetLockerRentRecRegister(ByRef blndata As Boolean, ByVal intLockerRegType As Short, ByVal strStLockerType As String, _
                                      ByVal strEnLockerType As String, ByVal lngStLockerNo As Integer, ByVal lngEnLockerNo As Integer, _
                                      ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal curStAmt As Decimal, ByVal curEnAmt As Decimal, ByVal varStDate As Object, ByVal varEnDate As Object, _
                                      ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, _
                                      ByVal intStatus As Short, ByVal mFBrCode As Short, ByVal mTBrcode As Short, _
                                      ByVal markUnMark As Short, ByVal monthsDiff As Integer, ByVal crtOrder As Short, _
                                      ByVal pBankNature As Short, ByVal MonthNo As Integer, _
                                      ByVal FreezeUnFreezeReg As Integer, ByVal iStaffOther As Short, _
                                      ByVal iCalculateTax As Short) As ReportDocument
        Dim mReport As New clsCallReport
        Dim cmd As System.Data.Common.DbCommand = Nothing
        Dim DTReport As System.Data.DataTable
        Try
            ' Cleared before anything else, so every early Return below leaves the caller's flag
            ' False.
            blndata = False
            ' When the layout fails to load, the method returns before a command exists; the
            ' Finally block still runs cnClose, and cmd is still Nothing so nothing is disposed.
            If mReport.GetReport(180, RptFileTypeEnum.rpt, True) = False Then Return Nothing
            ' Both bounds must be zero or negative for the default to apply, because And evaluates
            ' both sides. For example, 0 and 0 with mBranchCode 5 gives the range 5 to 5, while 0
            ' and 3 keeps the range 0 to 3.
            If mFBrCode <= 0 And mTBrcode <= 0 Then
                mFBrCode = mBranchCode
                mTBrcode = mBranchCode
            End If
            ' Placeholder prefix for the SQL text and the parameter names: Oracle gets ":FBr", any
            ' other database type gets "@FBr".
            Dim m As String = If(DBType = DataBaseTypeEnum.ORACLE, ":", "@")
            ' Every filter is an inclusive BETWEEN, so StNo = EnNo = 12 selects locker 12 only.
            ' The inner join drops receipts whose Acno has no Accounts row, and null penal or
            ' service-tax amounts come back as 0.
            cmd = GetDataCommand("select L.BranchCode,L.TrnDate,L.Acno,a.Name,L.LockerType,L.LockerNumber as LockerNo,L.Amount as RentPaid,L.PeriodFrom,L.PeriodTo," & _
                                 GetIsNullForSQL() & "(L.PenalAmount,0) as PenalAmount," & GetIsNullForSQL() & "(L.ServiceTaxAmount,0) as ServiceTaxAmount " & _
                                 " from TrnLocker L inner join Accounts a on a.Acno = L.Acno " & _
                                 " where L.BranchCode between " & m & "FBr and " & m & "TBr and L.TrnDate between " & m & "StDate and " & m & "EnDate" & _
                                 " and L.LockerType between " & m & "StType and " & m & "EnType and L.LockerNumber between " & m & "StNo and " & m & "EnNo" & _
                                 " and L.Acno between " & m & "StAcNo and " & m & "EnAcNo and L.Amount between " & m & "StAmt and " & m & "EnAmt" & _
                                 " order by L.BranchCode,L.LockerType,L.LockerNumber,L.TrnDate")
            ' names and values are matched by index. Both are listed in the order the placeholders
            ' appear in the SQL, which matters to any provider that binds by position, so add or
            ' move entries in both arrays together.
            Dim names() As String = {"FBr", "TBr", "StDate", "EnDate", "StType", "EnType", "StNo", "EnNo", "StAcNo", "EnAcNo", "StAmt", "EnAmt"}
            ' Concatenating "" turns a Nothing locker type into an empty string before Trim; " sb
            ' " becomes "SB". CDate throws when a date argument can't be converted, and that error
            ' goes to the outer Catch.
            Dim values() As Object = {mFBrCode, mTBrcode, CDate(varStDate), CDate(varEnDate), (strStLockerType & "").Trim.ToUpper, (strEnLockerType & "").Trim.ToUpper, _
                                      lngStLockerNo, lngEnLockerNo, dblStAcNo, dblEnAcNo, curStAmt, curEnAmt}
            For i As Integer = 0 To names.Length - 1
                ' The parameter is created by the command itself, so it matches the command's
                ' provider whichever database type is in use.
                Dim p As System.Data.Common.DbParameter = cmd.CreateParameter()
                p.ParameterName = m & names(i)
                p.Value = values(i)
                cmd.Parameters.Add(p)
            Next
            ' OpenCommandTable runs the parameterised command; the Finally block below closes the
            ' connection afterwards.
            DTReport = OpenCommandTable(cmd, "")
            ' Only the SQL text with its placeholders is logged, not the bound values.
            AddToLog("GetLockerRentRecRegister", cmd.CommandText)
            ' No matching receipts: returns Nothing with blndata still False, and the Finally
            ' block still disposes the command and closes the connection.
            If DTReport.Rows.Count <= 0 Then Return Nothing

            ' Rows go into the layout's first table; the query's column aliases (LockerNo,
            ' RentPaid and the others) are the names that layout reads.
            mReport.m_Report.Database.Tables(0).SetDataSource(DTReport)
            ' As in the sibling registers, a text object missing from the layout leaves its heading unset.
            Try
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                ' The title shows the period in dd/MMM/yyyy format and the working date in
                ' dd/MM/yyyy format.
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Locker Rent Received Register From Date " & CDate(varStDate).ToString("dd/MMM/yyyy") & _
                                                                       " To " & CDate(varEnDate).ToString("dd/MMM/yyyy") & ", As On " & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & _
                                                                       " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserId & " / " & TerminalId
            Catch ex As Exception
            End Try
            ' Set only after the data is bound, so True always means a filled report is being
            ' returned.
            blndata = True
            Return mReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerRentRecRegister", g_modName, True)
        Finally
            ' Finally runs on every Return and on the rethrow, so the command is disposed and the
            ' connection closed on each path out of the method.
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Fund sweep register: authorised sweep instructions whose EffectiveFrom lies between
    ''' mStartDate and mEndDate, in layout 179, optionally narrowed by branch and currency.
    ''' mShowSecondDate adds region-calendar dates to the title and rows, and repTitle begins the
    ''' title text.
    ''' </summary>
    Public Function GetFundSweepReg(ByRef blndata As Boolean, ByVal mStartDate As Date, ByVal mEndDate As Date, _
                                    ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, _
                                    Optional ByVal mShowSecondDate As Boolean = False, _
                                    Optional ByVal mCurrencyCode As String = "", Optional ByVal repTitle As String = "") As ReportDocument


        Dim DTReport As New System.Data.DataTable
        Dim mReport As New clsCallReport
        Dim cls As New clsSqlServer
        Dim mSqlstr As String
        ' Suffixes holding the region-calendar form of the working, start and end dates; they stay
        ' empty unless second dates are requested.
        Dim r1, r2, r3 As String
        r1 = ""
        r2 = ""
        r3 = ""
        Try

            'Check if the mReport Exists and Call the report 

            If mReport.GetReport(179, RptFileTypeEnum.rpt, True) = True Then
                ' Both conditions are needed: the suffixes are filled only when second dates are
                ' asked for and mByteReportType is not 2. When the type is 2, the title carries no
                ' region dates even if mShowSecondDate is True.
                If mShowSecondDate = True And mReport.mByteReportType <> 2 Then
                    r1 = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                    r2 = " ( " & GetRegionDateString(mStartDate, True, 1, "", True) & " ) "
                    r3 = " ( " & GetRegionDateString(mEndDate, True, 1, "", True) & " ) "
                End If


                ' The SELECT is assembled in pieces: base columns here, optional region-date
                ' columns next, then FROM and WHERE, then the branch and currency filters, then
                ' ORDER BY.
                mSqlstr = "SELECT A.SourceAcNo as SourceAcNo,B.Name as Sou, A.DestinationAcNo as DestinationAcNo,C.Name as Dest, A.DestMinBal as DestMinBal,A.MaxAmtForTrf as MaxAmtForTrf,a.inmultipleof, " & _
                            " A.EffectiveFrom as EffectiveFrom ,A.ValidUpto as ValidUpto, D.AlphaCode as Sup,E.AlphaCode as Opr,at.AlphaCode,at.CurrencyCode  "
                If mShowSecondDate = True Then
                    If mReport.mByteReportType <> 2 Then
                        ' Each subquery looks up the region date whose Englishdate equals the
                        ' sweep date; a date missing from RegionDateMst yields null.
                        mSqlstr = mSqlstr & " , (Select RegionDate From RegionDateMst where Englishdate = A.EffectiveFrom ) as oEffectiveFrom " & _
                                          " , (Select RegionDate From RegionDateMst where Englishdate = A.Validupto ) as oValidupto "
                    End If
                Else
                    If mReport.mByteReportType <> 2 Then
                        ' Blank columns with the same names keep the row shape the layout reads
                        ' whenever second dates are not wanted. When mByteReportType is 2, neither
                        ' this nor the subqueries are added.
                        mSqlstr = mSqlstr & " , ' ' as oEffectiveFrom , ' ' as oValidupto "
                    End If
                End If

                ' Both Accounts rows join to the same AccountType row, so a sweep is listed only
                ' when source and destination share one account type code and both currencies
                ' match its CurrencyCode, ignoring case. The left joins keep sweeps that have no
                ' matching supervisor or operator user.
                mSqlstr = mSqlstr & " FROM fundssweeping A " & _
                            " LEFT OUTER JOIN Users D ON A.Supervisor=d.code " & _
                            " LEFT OUTER JOIN Users E ON A.Operator=e.code " & _
                            " ,Accounts B,Accounts C,AccountType at " & _
                            "WHERE  at.Code = C.Actype and UPPER(at.CurrencyCOde) = UPPER(C.CurrencyCode) and A.SourceAcNo=B.AcNo and A.DestinationAcno=C.AcNo and at.Code =B.Actype and UPPER(at.CurrencyCode) = UPPER(B.CurrencyCode) AND " & _
                            " A.Authorised = 1 and EffectiveFrom Between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & " '"
                'Branchwise/All Branches
                If mBranchCode <> HOBRANCHCODE Then
                    ' Filters on the sweep's own branch code; the head-office code lists every
                    ' branch.
                    mSqlstr = mSqlstr & " and A.branchcode = " & mBranchCode
                End If

                'Currencywise/All Currencies                
                If mCurrencyCode <> "" Then
                    ' The currency is upper-cased and single quotes are doubled, so o'x becomes
                    ' 'O''X' in the SQL text.
                    mSqlstr = mSqlstr & " and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                End If
                'Order By
                mSqlstr = mSqlstr & " ORDER BY at.AlphaCode,A.SourceAcNo"

                AddToLog("GetFundSweepReg", mSqlstr)
                ' OpenDataTable runs the finished text; ordering by account type code and then
                ' source account groups the rows as the layout prints them.
                DTReport = OpenDataTable(mSqlstr, "", True)

                ' An empty result returns Nothing, and the layout loaded above is not returned to
                ' the caller.
                If DTReport.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                Else
                    mReport.m_Report.Database.Tables(0).SetDataSource(DTReport)

                    Try
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        ' The title is repTitle followed by " Register From Date", each date in
                        ' dd/MMM/yyyy format followed by its region-date suffix, then the working
                        ' date.
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = repTitle + " Register From Date " & mStartDate.ToString("dd/MMM/yyyy") & r2 & " To " & mEndDate.ToString("dd/MMM/yyyy") & r3 & _
                                                                               ", As On " & mWorkingDate.ToString("dd/MM/yyyy") & r1
                        CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & _
                                                                                " Time : " & TimeOfDay.ToString("HH:mm")

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                        ' DetailSection2 is shown only with second dates and hidden otherwise.
                        ' Because this follows the heading lines inside the same Try, a missing
                        ' heading object also skips this step and leaves the section as the layout
                        ' defines it.
                        If mShowSecondDate = True Then
                            If mReport.mByteReportType <> 2 Then
                                mReport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                            End If
                        Else
                            If mReport.mByteReportType <> 2 Then
                                mReport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                            End If
                        End If


                    Catch ex As Exception

                    End Try
                    blndata = True
                    Return mReport.m_Report

                End If
            Else

                ' Layout load failure: the flag is set False here too, unlike the other registers,
                ' which leave it untouched on this path.
                blndata = False
                Return Nothing
            End If



        Catch ex As Exception
            ' Query and binding errors are thrown again through LANVOVEXError; heading errors
            ' never get here because the inner Try swallows them.
            Throw LANVOVEXError(ex, "GetFundSweepReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' PAN/GIR register: customers with a non-blank PAN and their accounts opened between sOpenDate
    ''' and eOpenDate, in layout 184. The list can be narrowed by branch, by lngOpt, and by customer
    ''' and account number ranges.
    ''' </summary>
    Public Function GetPANGIRReg(ByRef blnDataChk As Boolean, ByVal mStCustNo As Integer, ByVal mEnCustNo As Integer, _
                            ByVal mStAcNo As Long, ByVal mEnAcNo As Long, ByVal lngOpt As Short, ByVal sOpenDate As Date, _
                            ByVal eOpenDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, _
                            ByVal TerminalId As Integer) As ReportDocument


        Dim DTReport As New System.Data.DataTable
        Dim mReport As New clsCallReport
        Dim mSqlstr As String
        Try
            'Check if the mReport file exists and call the report
            If mReport.GetReport(184, RptFileTypeEnum.rpt, True) = True Then

                ' One row per customer account. A null status counts as 0 through the IsNull
                ' wrapper, so only rows with an explicit status of 9 are excluded, on both the
                ' customer and the account.
                mSqlstr = " select A.BranchCode, A.Code, A.Name, A.PAN, AM.AcNo, AM.OpeningDate " & _
                          " From Customer A, Accounts AM " & _
                          " Where A.Code = AM.CustomerNumber " & _
                          " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & _
                          " And " & GetIsNullForSQL() & "(AM.Status,0) <> 9 " & _
                          " And (A.PAN is not NULL and Ltrim(A.PAN)<>'') " & _
                          " And AM.OpeningDate Between '" & GetDateStringForSQL(sOpenDate, False) & "' And '" & GetDateStringForSQL(eOpenDate, False) & "'"
                'Brach Wise - All Branches
                If mBranchCode <> HOBRANCHCODE Then
                    ' Filters on the customer's branch, not the account's.
                    mSqlstr = mSqlstr & " and A.branchcode = " & mBranchCode
                End If
                ' lngOpt 1 drops customers whose PAN holds the text FORM60 or FORM61, 2 keeps only
                ' FORM60 and 3 keeps only FORM61. Any other value adds no PAN filter, and the
                ' comparison ignores case.
                If lngOpt = 1 Then
                    mSqlstr = mSqlstr & " and upper(a.pan) not in ('FORM60','FORM61') "
                ElseIf lngOpt = 2 Then
                    mSqlstr = mSqlstr & " and upper(a.pan) = 'FORM60' "
                ElseIf lngOpt = 3 Then
                    mSqlstr = mSqlstr & " and upper(a.pan) = 'FORM61' "
                End If

                ' The range is applied when either bound is non-zero. Bounds 0 and 0 list all
                ' customers; 100 and 0 give BETWEEN 100 AND 0, which matches no rows.
                If mStCustNo <> 0 Or mEnCustNo <> 0 Then
                    mSqlstr = mSqlstr & " And A.Code Between " & mStCustNo & " and " & mEnCustNo

                End If
                'Acno wise
                If mStAcNo <> 0 Or mEnAcNo <> 0 Then
                    ' Same rule for accounts: 500 to 600 limits the rows to those account numbers,
                    ' and 0 to 0 applies no account filter.
                    mSqlstr = mSqlstr & " And AM.AcNo Between " & mStAcNo & " and " & mEnAcNo
                End If


                'Order By
                mSqlstr = mSqlstr & " Order By A.BranchCode,A.Code "

                AddToLog("GetPANGIRReg", mSqlstr)
                DTReport = OpenDataTable(mSqlstr, "", True)

                ' No rows returns Nothing with the flag False.
                If DTReport.Rows.Count <= 0 Then
                    blnDataChk = False
                    Return Nothing
                Else
                    mReport.m_Report.Database.Tables(0).SetDataSource(DTReport)

                    Try
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        ' The title shows the customer range exactly as passed, including 0 To 0
                        ' when no range was applied.
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "PAN/GIR Register Customer " & mStCustNo & " To " & mEnCustNo & _
                                                                               ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & _
                                                                                " Time : " & TimeOfDay.ToString("HH:mm")

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                    Catch ex As Exception

                    End Try

                    blnDataChk = True
                    Return mReport.m_Report
                End If
            Else
                ' Layout load failure returns Nothing without setting blnDataChk, so the caller's
                ' incoming value stands.
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPANGIRReg", g_modName, True)

        End Try
    End Function

    ''' <summary>
    ''' Passport register: customers not at status 9 who either have nri = 1 or have a non-blank
    ''' passport number, within a customer number range, in layout 185. mShowSecondDate adds
    ''' region-calendar dates.
    ''' </summary>
    Public Function GetPassportReg(ByRef blnDataChk As Boolean, ByVal mStCustNo As Long, ByVal mEnCustNo As Long, _
                            ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
                            ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False) As ReportDocument


        Dim DTReport As New System.Data.DataTable
        Dim mReport As New clsCallReport
        Dim mSqlstr As String
        Dim r1 As String
        r1 = ""

        Try
            'Check if the mReport file exists and call the report

            If mReport.GetReport(185, RptFileTypeEnum.rpt, True) = True Then
                ' As in the fund sweep register, the working-date suffix is added only when second
                ' dates are asked for and mByteReportType is not 2.
                If mShowSecondDate = True And mReport.mByteReportType <> 2 Then
                    r1 = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                End If

                mSqlstr = "select A.BranchCode,A.Code,A.Name,A.PassportNumber, A.PassportIssueDate , A.PassportExpiryDate, A.PassportIssuePlace"
                If mShowSecondDate = True Then
                    If mReport.mByteReportType <> 2 Then
                        ' Region dates for the issue and expiry dates are taken from
                        ' RegionDateMSt; a date with no entry gives null.
                        mSqlstr = mSqlstr & " , (Select RegionDate From RegionDateMSt where EnglishDate = A.PassportIssueDate) as oPassportIssueDate " & _
                                          " , (Select RegionDate From RegionDateMSt where EnglishDate = A.PassportExpiryDate) as oPassportExpiryDate "
                    End If
                Else
                    If mReport.mByteReportType <> 2 Then
                        ' Blank placeholder columns keep the same column names for the layout when
                        ' second dates are off, except for report type 2, which gets neither.
                        mSqlstr = mSqlstr & " , ' ' as oPassportIssueDate , ' ' as oPassportExpiryDate "
                    End If
                End If

                ' When getBankNature is 19, accounts are left-joined, so a customer gets one row
                ' per account with status other than 9 and authorised 0, or a single row with a
                ' null AcNo when there is none. Otherwise a constant 0 AcNo column keeps the same
                ' shape.
                If getBankNature = 19 Then
                    mSqlstr = mSqlstr & ", Ac.AcNo "
                    mSqlstr = mSqlstr & " From Customer A Left Outer Join Accounts Ac on A.Code=Ac.CustomerNumber and Ac.status<>9 and Ac.authorised=0 Where " & GetIsNullForSQL() & "(A.Status,0) <> 9 and (a.nri =1 or(A.PassportNumber is not Null and LTrim(A.PassportNumber)<>''))"
                Else
                    mSqlstr = mSqlstr & ", 0 as AcNo "
                    mSqlstr = mSqlstr & " From Customer A Where " & GetIsNullForSQL() & "(A.Status,0) <> 9 and (a.nri =1 or(A.PassportNumber is not Null and LTrim(A.PassportNumber)<>''))"
                End If


                'Brach Wise - All Branches
                If mBranchCode <> HOBRANCHCODE Then
                    mSqlstr = mSqlstr & " and A.branchcode = " & mBranchCode

                End If

                ' Unlike the PAN register, the customer range is always applied, so 0 to 0 matches
                ' only customer code 0.
                mSqlstr = mSqlstr & " and a.code between " & mStCustNo & " and " & mEnCustNo

                'Order By
                mSqlstr = mSqlstr & " Order By A.BranchCode,A.Code"

                AddToLog("GetPassportReg", mSqlstr)
                DTReport = OpenDataTable(mSqlstr, "", True)

                ' No rows returns Nothing with the flag False.
                If DTReport.Rows.Count <= 0 Then
                    blnDataChk = False
                    Return Nothing
                Else
                    mReport.m_Report.Database.Tables(0).SetDataSource(DTReport)

                    Try
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Passport Register Customer " & mStCustNo & " To " & mEnCustNo & _
                                                                               ", As On " & mWorkingDate.ToString("dd/MM/yyyy") & r1
                        CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & _
                                                                                " Time : " & TimeOfDay.ToString("HH:mm")

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                        ' DetailSection2 is shown only when second dates are requested, and the
                        ' report type check leaves type 2 layouts untouched.
                        If mShowSecondDate = True Then
                            If mReport.mByteReportType <> 2 Then
                                mReport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                            End If
                        Else
                            If mReport.mByteReportType <> 2 Then
                                mReport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                    blnDataChk = True
                    Return mReport.m_Report
                End If
            Else
                ' Layout load failure returns Nothing without touching blnDataChk.
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPassportReg", g_modName, True)

        End Try
    End Function

    ''' <summary>
    ''' Deceased account listing: authorised customer death entries whose status is not 4, one row
    ''' per account of each customer, in layout 186, limited by branch and customer range.
    ''' </summary>
    Public Function GetDeceasedRegister(ByRef blnDataChk As Boolean, ByVal mStCustNo As Double, ByVal mEnCustNo As Double, _
                             ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
                             ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument


        Dim DTReport As New System.Data.DataTable
        Dim mReport As New clsCallReport
        Dim mSqlstr As String
        Try
            'Check if the mReport file exists and call the report

            If mReport.GetReport(186, RptFileTypeEnum.rpt, True) = True Then

                ' All joins are inner, so a death entry is listed only when its operator and
                ' supervisor codes both exist in Users, the customer has accounts, and each
                ' account has an AccountMaster row and an AccountType whose currency matches.
                mSqlstr = "select A.CustNo, B.Name,E.AcNo,A.DeathDate,A.Intimationdate, C.AlphaCode as Opr ,D.AlphaCode as Sup, F.PendingClg,F.DraftClg,F.ClearBalance,a.entrydate,at.AlphaCode,at.CurrencyCode " & _
                          " from CustomerDeathHistory A,Customer B,Users C,Users D, Accounts E,AccountMaster F,AccountType at " & _
                          "Where at.Code = E.actype and UPPER(at.CurrencyCode) = UPPER(E.CurrencyCode) and  A.CustNo=B.Code " & _
                          " and A.EntryOpr=C.Code and A.EntrySpr=D.Code  and a.CustNo = E.CustomerNumber and E.Acno=F.Acno " & _
                          " and a.entrystatus <>" & 4 & " and a.entryauthorised =1"

                'Brach Wise - All Branches
                If mBranchCode <> HOBRANCHCODE Then
                    ' Filters on the branch recorded in the death history row.
                    mSqlstr = mSqlstr & " and A.branchcode = " & mBranchCode
                End If

                ' The customer bounds are Doubles concatenated as text; 100 and 250 give "between
                ' 100 and 250".
                mSqlstr = mSqlstr & " and a.custno between " & mStCustNo & " and " & mEnCustNo

                'Order By
                mSqlstr = mSqlstr & " Order By at.AlphaCode,A.CustNo"

                AddToLog("GetDeceasedRegister", mSqlstr)
                DTReport = OpenDataTable(mSqlstr, "", True)

                ' No rows returns Nothing with the flag False.
                If DTReport.Rows.Count <= 0 Then

                    blnDataChk = False
                    Return Nothing
                Else
                    mReport.m_Report.Database.Tables(0).SetDataSource(DTReport)

                    Try
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Deceased Account Listing"
                        ' The footer shows the working date with the clock time, not the system
                        ' date the other registers print.
                        CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & _
                                                                            " Time : " & TimeOfDay.ToString("HH:mm")

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                    Catch ex As Exception

                    End Try

                    blnDataChk = True

                    Return mReport.m_Report
                End If
            Else
                ' Layout load failure returns Nothing and leaves blnDataChk unchanged.
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDeceasedRegister", g_modName, True)

        End Try
    End Function

    ''' <summary>
    ''' ATM allowed register: one row per card of each customer whose card is ATM-allowed and whose
    ''' status is not 9, in layout 13505, filtered by branch and customer range.
    ''' </summary>
    Public Function GetATMAllowedCustReg(ByRef blnDataChk As Boolean, ByVal mStCustNo As Double, ByVal mEnCustNo As Double, _
                   ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
                   ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument


        Dim DTReport As New System.Data.DataTable
        Dim mReport As New clsCallReport
        Dim mSqlstr As String
        ' The IsNull function name for the current database is fetched once and reused in both
        ' null checks.
        Dim strIsNull As String = GetIsNullForSQL()
        Dim strSQLAtmAllowed As String
        Try
            'Check if the mReport file exists and call the report
            If mReport.GetReport(13505, RptFileTypeEnum.rpt, True) = True Then

                ' The filters sit in the ON clause of an inner join, so they remove rows just as a
                ' WHERE would. A null atmallowed counts as 0 and excludes the card, and the card
                ' number is cast to varchar(25) so it reaches the layout as text.
                strSQLAtmAllowed = "select code,name,AcNo,EmbossLine1,cast(CardNumber as varchar(25)) CardNumber,ExpiryDate " & _
                                " from customer cm inner join customercards cc on cm.code = cc.custno " & _
                                " and " & strIsNull & "(atmallowed,0)=1 and " & strIsNull & "(cm.status,0) <> 9 "

                'Brach Wise - All Branches
                If mBranchCode <> HOBRANCHCODE Then
                    strSQLAtmAllowed = strSQLAtmAllowed & " and CM.branchcode = " & mBranchCode

                End If

                ' The customer range is always applied; 0 to 0 matches only customer code 0.
                strSQLAtmAllowed = strSQLAtmAllowed & " and CM.Code between " & mStCustNo & " and " & mEnCustNo

                'Order By
                strSQLAtmAllowed = strSQLAtmAllowed & " Order By CM.Code"
                AddToLog("GetATMAllowedCustReg", strSQLAtmAllowed)

                DTReport = OpenDataTable(strSQLAtmAllowed, "", True)
                ' No rows returns Nothing with the flag False.
                If DTReport.Rows.Count <= 0 Then
                    blnDataChk = False
                    Return Nothing
                Else
                    mReport.m_Report.Database.Tables(0).SetDataSource(DTReport)

                    Try
                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "ATM Allowed Customer Register"
                        ' As in the deceased listing, the footer date is the working date rather
                        ' than today's date.
                        CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & _
                                                                            " Time : " & TimeOfDay.ToString("HH:mm")

                        CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                    Catch ex As Exception

                    End Try

                    blnDataChk = True

                    Return mReport.m_Report
                End If
            Else
                ' Layout load failure returns Nothing without setting blnDataChk.
                Return Nothing
            End If

        Catch ex As Exception
            ' Errors from the query or the data binding are thrown again through LANVOVEXError
            ' with this method's name.
            Throw LANVOVEXError(ex, "GetATMAllowedCustReg", g_modName, True)

        End Try
    End Function


#End Region

End Class
