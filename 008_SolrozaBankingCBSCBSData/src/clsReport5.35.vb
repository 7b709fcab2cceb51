' Builds Crystal Reports documents for several banking reports. It picks a report template, builds
' an SQL query from the caller's dates, branch and filters, loads the rows into a DataTable and
' binds them to the report. Each public method follows the same order: GetReport loads the
' template into mRepObj.m_Report, OpenDataTable runs the query, the header text objects are
' filled, and the report is returned only when rows exist. The ByRef blndata flag tells the caller
' whether data was found. GetECSReturnMemo chooses one of four layouts from ProgId, and the other
' two public methods read transaction or balance-check tables. GetClearing sums one account's
' clearing credits whose credit date falls after a given date.
Imports System
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions

Imports iCBSFunctions.modMain
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing and leaves blndata as the caller passed it in three cases: the first or last
    ''' template fails to load (Exit Function), a ProgId 80067 query finds no rows, or an exception
    ''' reaches the outer Catch. In each case the function's default return value is used. For
    ''' ProgId 79748 and 80067 a failed GetReport instead falls through to the row check with an
    ''' empty table, so blndata becomes False.
    ''' </summary>
    Public Function GetECSReturnMemo(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal WorkingDate As Date, ByVal UserId As String, _
     ByVal TerminalId As Integer, ByVal ProgId As Long, ByVal pBranchid As Int32, Optional ByVal EcsTrnCode As Short = 0, Optional ByVal mIncludeInvalidTrans As Boolean = False, Optional ByVal sAcType As Integer = 0, Optional ByVal eAcType As Integer = 0, Optional ByVal blnIsCityClearingThroughServiceBranch As Boolean = False _
      , Optional ByVal fromBrCode As Integer = 0, Optional ByVal toBrCode As Integer = 0) As ReportDocument
        Dim mSql As String = ""
        Dim mTitle As String = ""
        Dim dtTable As DataTable = New DataTable
        Dim mRepObj As clsCallReport = New clsCallReport
        ' Placed directly before "(column,0)" throughout the queries, so each test on a nullable
        ' status or flag treats a null as 0 on either database type.
        Dim nullValue As String = GetIsNullForSQL()
        Try
            If ProgId = 76810L Then
                If mRepObj.GetReport(1025, RptFileTypeEnum.excel, True) Then
                    ' The Oracle and other-database queries differ only in column typing and
                    ' ordering. Here InvalidAcno is converted with to_char so it matches the ''
                    ' placeholder in the UNION ALL part. The ORDER BY uses the output column names
                    ' rather than e.-qualified ones.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        mSql = "Select e.Auto,e.ECSFileAuto,e.ECSTransDate,e.ECSTransCode,e.ECSTransAmount,e.LedgerNo,e.DestAcHolder,e.DestAcType" + _
                                ",e.DestAcno as destacno,e.DestSortCode,e.UserNumber,e.UserName,e.UserDebit, e.ItemSeqNo,e.CheckSum," + _
                                "e.UserShortName,e.Status,e.Authorised,e.Operator,e.Supervisor,e.EntryGenerated,r.Code as ReasonCode,r.Descr as Reason,to_char(e.InvalidAcno) as InvalidAcno,e.BranchCode,e.ReturnCharge " + _
                                " From ecsrbifiledtl e left outer join ECSReturnReason r on e.reason=r.code " + _
                                " Where e.entrygenerated=0 and e.ECStransdate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "

                        ' The head-office branch code applies no branch filter, so every branch is
                        ' listed. With the service-branch option, branches whose servicebranchcode
                        ' is pBranchid are included as well as pBranchid itself.
                        If pBranchid <> HOBRANCHCODE Then
                            If blnIsCityClearingThroughServiceBranch Then
                                mSql &= " and (e.branchcode = " & pBranchid & " or e.branchcode in(select code from branchmaster where servicebranchcode=" & pBranchid & "))"
                            Else
                                mSql &= " and e.branchcode = " & pBranchid
                            End If
                        End If
                        ' Only rows with Status 2, Authorised 1, EntryGenerated 0 and the
                        ' requested transaction code are listed. If EcsTrnCode is left at its
                        ' default of 0, only rows stored with code 0 match.
                        mSql &= " and e.ECSTransCode = " & EcsTrnCode & " and e.Status=2 and e.Authorised=1 "

                        ' Invalid transactions are appended with constant values for
                        ' EntryGenerated, ReasonCode, Reason, InvalidAcno and ReturnCharge. This
                        ' keeps both halves of the UNION ALL the same width and column order, so
                        ' they bind to one report table.
                        If mIncludeInvalidTrans Then
                            mSql = mSql & " Union all "
                            mSql &= " select e.Auto,e.ECSFileAuto,e.ECSTransDate,e.ECSTransCode,e.ECSTransAmount,e.LedgerNo,e.DestAcHolder,e.DestAcType," + _
                            "e.DestAcno as destacno, " + _
                            " e.DestSortCode,e.UserNumber,e.UserName,e.UserDebit, e.ItemSeqNo,e.CheckSum," + _
                            "e.UserShortName,e.Status,e.Authorised, " + _
                            " e.Operator,e.Supervisor,0 as EntryGenerated,0 as " + _
                            " ReasonCode,'' as Reason,'' as InvalidAcno, e.BranchCode,0 as ReturnCharge from ecsrbiinvalidtrans e "
                            ' Invalid rows need only a null or zero status. They have no
                            ' Authorised condition, unlike the file-detail half above.
                            mSql &= " Where " & nullValue & "(e.status,0) = 0 and e.ECStransdate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "

                            If pBranchid <> HOBRANCHCODE Then
                                If blnIsCityClearingThroughServiceBranch Then
                                    mSql &= " and (e.branchcode = " & pBranchid & " or e.branchcode in(select code from branchmaster where servicebranchcode=" & pBranchid & "))"
                                Else
                                    mSql &= " and e.branchcode = " & pBranchid
                                End If
                            End If
                            mSql &= " and e.ECSTransCode = " & EcsTrnCode

                        End If

                        ' Sorts by the alias destacno, which both halves of the union define.
                        mSql &= " Order by ECStransdate,BranchCode, destacno "
                    Else
                        ' Same query as the Oracle branch, except InvalidAcno is read as stored.
                        ' The invalid-transaction half therefore supplies numeric 0 for it and
                        ' carries e.Reason through instead of an empty string.
                        mSql = "Select e.Auto,e.ECSFileAuto,e.ECSTransDate,e.ECSTransCode,e.ECSTransAmount,e.LedgerNo,e.DestAcHolder,e.DestAcType" + _
                                ",e.DestAcno as destacno,e.DestSortCode,e.UserNumber,e.UserName,e.UserDebit, e.ItemSeqNo,e.CheckSum," + _
                                "e.UserShortName,e.Status,e.Authorised,e.Operator,e.Supervisor,e.EntryGenerated,r.Code as ReasonCode,r.Descr as Reason,e.InvalidAcno,e.BranchCode,e.ReturnCharge " + _
                                " From ecsrbifiledtl e left outer join ECSReturnReason r on e.reason=r.code " + _
                                " Where e.entrygenerated=0 and e.ECStransdate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "

                        If pBranchid <> HOBRANCHCODE Then
                            If blnIsCityClearingThroughServiceBranch Then
                                mSql &= " and (e.branchcode = " & pBranchid & " or e.branchcode in(select code from branchmaster where servicebranchcode=" & pBranchid & "))"
                            Else
                                mSql &= " and e.branchcode = " & pBranchid
                            End If
                        End If
                        mSql &= " and e.ECSTransCode = " & EcsTrnCode & " and e.Status=2 and e.Authorised=1 "

                        If mIncludeInvalidTrans Then
                            mSql = mSql & " Union all "
                            mSql &= " select e.Auto,e.ECSFileAuto,e.ECSTransDate,e.ECSTransCode,e.ECSTransAmount,e.LedgerNo,e.DestAcHolder,e.DestAcType," + _
                            "e.DestAcno as destacno, " + _
                            " e.DestSortCode,e.UserNumber,e.UserName,e.UserDebit, e.ItemSeqNo,e.CheckSum," + _
                            "e.UserShortName,e.Status,e.Authorised, " + _
                            " e.Operator,e.Supervisor,0 as EntryGenerated,0 as " + _
                            " ReasonCode,e.Reason,0 as InvalidAcno, e.BranchCode,0 as ReturnCharge from ecsrbiinvalidtrans e "
                            mSql &= " Where " & nullValue & "(e.status,0) = 0 and e.ECStransdate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "

                            If pBranchid <> HOBRANCHCODE Then
                                If blnIsCityClearingThroughServiceBranch Then
                                    mSql &= " and (e.branchcode = " & pBranchid & " or e.branchcode in(select code from branchmaster where servicebranchcode=" & pBranchid & "))"
                                Else
                                    mSql &= " and e.branchcode = " & pBranchid
                                End If
                            End If
                            mSql &= " and e.ECSTransCode = " & EcsTrnCode

                        End If

                        ' The qualified column names here rely on the first SELECT's e alias, as
                        ' this database type accepts.
                        mSql &= " Order by e.ECStransdate,e.BranchCode, e.destacno "
                    End If
                    ' Transaction code 22 is titled as credit returns; every other code, including
                    ' the default 0, is titled as debit returns.
                    If EcsTrnCode = 22 Then
                        mTitle = "ESC Return List of Credit returned items for settlement date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy")
                    Else
                        mTitle = "ESC Return List of Debit returned items for settlement date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy")
                    End If
                    dtTable = OpenDataTable(mSql, "", True)
                    ' Characters four to six of the first row's DestSortCode are appended as the
                    ' bank code. For example, "400123456" gives Substring(3, 3) = "123". The
                    ' length check of at least 6 keeps Substring from throwing on a short code.
                    ' Only the first row is read, so a mixed-code result shows that row's code
                    ' alone.
                    If dtTable.Rows.Count > 0 AndAlso dtTable.Rows(0)("DestSortCode").ToString.Length >= 6 Then
                        mTitle = mTitle & " Bank Code : " & dtTable.Rows(0)("DestSortCode").ToString.Substring(3, 3)
                    End If
                    ' The object names Text14, text13, text16 and Text24 must exist in the first
                    ' section of area index 1 of the loaded template. A missing name throws and
                    ' ends in the outer Catch, returning Nothing.
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text14"), TextObject).Text = mTitle & " As on " & WorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text16"), TextObject).Text = UserId & " / " & TerminalId
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Else
                    Exit Function
                End If
            ElseIf ProgId = 79748L Then
                ' Mandate register: open mandates (null or 0 status, authorised) on accounts whose
                ' status is not 9. PaymentType and ECSFreq codes are turned into labels in SQL,
                ' and unknown codes become an empty string.
                If mRepObj.GetReport(13493, RptFileTypeEnum.excel, True) Then
                    mSql = " Select A.AcNo, A.Name, E.UserName, E.UserNumber, E.LimitAmount, E.EffectiveDate, E.ValidUpto, " & _
                        " Case " & nullValue & "(E.PaymentType,0) When 1 Then 'Utility Payment' When 2 Then 'EMI' When 3 Then 'Others' Else '' End PaymentType, " & _
                        " Case " & nullValue & "(E.ECSFreq,0) When 1 Then 'Daily' When 2 Then 'Weekly' When 3 Then 'Monthly' When 4 Then 'Quarterly' When 5 Then 'Half-Yearly' When 6 Then 'Yearly' Else '' End Frequency " & _
                        " From ECSMandate E, Accounts A " & _
                        " Where E.AcNo = A.AcNo And " & nullValue & "(A.Status, 0) <> 9 And " & nullValue & "(E.Authorised, 0) = 1 And " & nullValue & "(E.Status, 0) = 0 "
                    If pBranchid <> HOBRANCHCODE Then
                        mSql &= " and E.BranchCode = " & pBranchid
                    End If
                    ' The account-type range applies only when both bounds are non-zero. Leaving
                    ' either at its default of 0 lists every type.
                    If sAcType <> 0 And eAcType <> 0 Then
                        mSql &= " And A.AcType Between " & sAcType & " And " & eAcType
                    End If
                    ' Comparing a Date with Nothing tests for the default Date value. The
                    ' effective-date filter is therefore added only when the caller set both
                    ' dates.
                    If Stdate <> Nothing And EnDate <> Nothing Then
                        mSql = mSql & " And E.EffectiveDate Between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "
                    End If
                    dtTable = OpenDataTable(mSql, "", True)
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text14"), TextObject).Text = " ECS Mandate Register As On " & WorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text16"), TextObject).Text = UserId & " / " & TerminalId
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                End If
            ElseIf ProgId = 80067L Then
                ' Deposit-interest-through-ECS listing. The derived table d keeps one row per
                ' account and deposit number marked intthroughecs=1 and not at status 9. Joining
                ' it on depno limits the ECS transactions to those deposits.
                If mRepObj.GetReport(13596, RptFileTypeEnum.excel, True) Then
                    mSql = " select c.acno,c.name,et.ecstransamount,ec.usernumber,ec.username,ec.userdebit,et.srno,et.ecsclientauto, " & _
                        " ec.destacno,ec.destsortcode,ec.destacholder,Et.ecstrnDate, et.depno " & _
                        " from accounts c,ecsclientmaster ec,ecstransactions et, " & _
                    " (select distinct acno,DepositNumber from depositmaster where intthroughecs=1 and " & nullValue & "(status,0) <> 9) d " & _
                    " Where c.acno = ec.acno and ec.acno = et.acno and c.acno = d.acno " & _
                   " and ec.auto =et.ECSClientAuto and d.depositnumber = et.depno  And " & nullValue & "(c.Status, 0) <> 9 And " & _
                   nullValue & "(et.Authorised, 0) = 1 And " & nullValue & "(Et.Status, 0) = 1  And " & _
                   nullValue & "(ec.Status, 0) <> 9 And " & nullValue & "(ec.Authorised, 0) = 0 "

                    ' At head office the branch range fromBrCode to toBrCode is used instead of
                    ' all branches. With both optional bounds left at 0, only rows with BranchCode
                    ' 0 match.
                    If pBranchid <> HOBRANCHCODE Then
                        mSql &= " and Et.BranchCode = " & pBranchid
                    Else
                        mSql &= " and Et.BranchCode between " & fromBrCode & " and " & toBrCode
                    End If

                    If Stdate <> Nothing And EnDate <> Nothing Then
                        mSql = mSql & " And Et.ecstrnDate Between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "
                    End If
                    mSql &= " order by et.acno "
                    dtTable = OpenDataTable(mSql, "", True)
                    ' Returns before the shared row check, so blndata is not written on this empty
                    ' path.
                    If dtTable.Rows.Count = 0 Then
                        Return Nothing
                    End If
                    ' Header text failures here are ignored, so a template lacking one of these
                    ' objects still returns the bound report.
                    Try
                        DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text14"), TextObject).Text = " Deposit Interest Through ECS For Trn Date From " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy")
                        DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
                        DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text16"), TextObject).Text = UserId & " / " & TerminalId
                        DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                End If
            Else
                ' Any other ProgId lists authorised invalid transactions for exactly pBranchid. No
                ' head-office widening is applied, so at head office only rows carrying that
                ' branch code appear.
                If mRepObj.GetReport(1026, RptFileTypeEnum.excel, True) Then
                    mSql = dbHelper.GetSelectQuery("ecsrbiinvalidtrans") & " where " & nullValue & "(status,0)=0 and authorised=1 and ECStransdate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode = " & pBranchid
                    dtTable = OpenDataTable(mSql, "", True)
                    ' Unlike the other titles, the dates here use the default Date-to-String
                    ' conversion and ToShortDateString. They follow the current culture rather
                    ' than dd/MM/yyyy.
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text14"), TextObject).Text = "ESC Invalid List  For The Period Of  " & Stdate.Date & " To " & EnDate.Date & " As on " & WorkingDate.ToShortDateString.ToString()
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("text16"), TextObject).Text = UserId & " / " & TerminalId
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Else
                    Exit Function
                End If

            End If

            ' Logs whichever query was last built for the chosen ProgId, after it has already run.
            AddToLog("GetECSReturnMemo", mSql)
            If dtTable.Rows.Count > 0 Then
                ' The table is bound to the template's first database table, so the query's column
                ' names must match the fields that table defines.
                mRepObj.m_Report.Database.Tables(0).SetDataSource(dtTable)
                blndata = True
                Return mRepObj.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
        Finally
            ' Clearing the locals does not affect the report already returned, because the Return
            ' value was taken before Finally runs.
            dtTable = Nothing
            mRepObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists system-generated minimum-balance charge postings for one branch on one date. Returns
    ''' Nothing with blndata unchanged if the template fails to load or an exception occurs.
    ''' </summary>
    Public Function GetChargesOnLessThanMinBalance(ByRef blndata As Boolean, ByVal edate As Date, ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument

        Dim mSql As String = ""
        Dim dtTable As DataTable = New DataTable
        Dim mRepObj As clsCallReport = New clsCallReport
        Try
            If mRepObj.GetReport(288, RptFileTypeEnum.excel, True) Then
                Dim TrnTableName As String
                ' Dates are compared through ToShortDateString, so only the day matters. The
                ' working day is read from DailyTransactions. Any other day is read from the month
                ' table named "trn" plus the month abbreviation and four-digit year, formatted
                ' with usCulture so the name does not depend on the machine's culture.
                If edate.ToShortDateString = WorkingDate.ToShortDateString Then
                    TrnTableName = "DailyTransactions"
                Else
                    TrnTableName = "trn" & edate.ToString("MMMyyyy", usCulture)
                End If
                ' A row must satisfy all of the following: type 15, voucher source 191 or 195,
                ' system-generated, status not 1, base type 2 or 3, and Particulars exactly 'Min
                ' Bal Charges'. The crdr values 1, 2 and 3 show as D and the rest as W. Operator
                ' and supervisor codes are replaced by their users' Alphacode through scalar
                ' subqueries.
                mSql = "Select voucherNumber as VoucherNo, d.Acno, a.Name as Name, amount," & _
                "case when crdr in (1,2,3) then 'D' else 'W' end as  DW, " & _
                " (Select Name From TransactionType where Code = d.Type) as trntype," & _
                " am.withballimit as MinBal, am.clearbalance as Balance, " & _
                " (Select Alphacode From users where code = d.operator) as Operator ,(Select Alphacode From users where code = d.supervisor) as  Supervisor " & _
                " from " & TrnTableName & " d, accounts a, accountmaster am" & _
                " where Type = 15 And vouchertakenfrom in (191,195) And systemgenerated = 1 And d.status <> 1 " & _
                " and a.acno = d.acno and a.acno = am.acno and a.basetype in (2,3) and Particulars = 'Min Bal Charges'" & _
                " and trndate = '" & GetDateStringForSQL(edate, False) & "' and d.branchcode = " & mBranchCode.ToString
            Else
                Exit Function
            End If
            dtTable = OpenDataTable(mSql, "", True)
            AddToLog("GetChargesOnLessThanMinBalance", mSql)
            If dtTable.Rows.Count > 0 Then
                mRepObj.m_Report.Database.Tables(0).SetDataSource(dtTable)
                ' Header failures are ignored here too, so the data is returned even if a named
                ' text object is missing from PageHeaderArea1.
                Try
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Charges on Minimum Balance Report For " & edate.ToString("dd/MM/yyyy") & "  As On " & WorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception
                End Try
                blndata = True
                Return mRepObj.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
        Finally
            dtTable = Nothing
            mRepObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists balcheck rows with their opening balance, debits, credits, calculated closing balance
    ''' and master closing balance, joined to the account name.
    ''' </summary>
    Public Function GetOpeningVsClosingBalance(ByRef blndata As Boolean, ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal stDate As Date, ByVal EDate As Date, ByVal StActype As Integer, ByVal EActype As Integer) As ReportDocument

        Dim mSql As String = ""
        Dim dtTable As DataTable = New DataTable
        Dim mRepObj As clsCallReport = New clsCallReport
        Try
            If mRepObj.GetReport(289, RptFileTypeEnum.excel, True) Then
                ' When stDate is the working day, only the working day's rows are listed: EDate
                ' and the StActype to EActype range are ignored. Otherwise rows between stDate and
                ' EDate are listed, limited to a.BaseType values in that range.
                If stDate.ToShortDateString = WorkingDate.ToShortDateString Then
                    mSql = "Select b.acno, a.name, b.openingbalance as OpBal , b.totaldebit as Debit," & _
                    " b.totalcredit as Credit, b.calculatebalance as ClosingBalance ," & _
                    " b.closingbalance as MasterBalance,trndate  from balcheck b, accounts a" & _
                    " where b.acno = a.acno and trndate = '" & GetDateStringForSQL(WorkingDate, False) & "'" & _
                     " and (totaldebit <> 0 or totalcredit <> 0) " & _
                    " order by B.acno"
                Else
                    mSql = " Select b.acno, a.name, b.openingbalance as OpBal , b.totaldebit as Debit," & _
                    " b.totalcredit as Credit, b.calculatebalance as ClosingBalance ," & _
                    " b.closingbalance as MasterBalance,trndate  from balcheck b, accounts a" & _
                    " where b.acno = a.acno and trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EDate, False) & "' " & _
                    " and a.BaseType between " & StActype & " and " & EActype & _
                    " and (totaldebit <> 0 or totalcredit <> 0) " & _
                    " order by B.acno"
                End If
            Else
                Exit Function
            End If
            dtTable = OpenDataTable(mSql, "", True)
            AddToLog("GetOpeningVsClosingBalance", mSql)
            If dtTable.Rows.Count > 0 Then
                mRepObj.m_Report.Database.Tables(0).SetDataSource(dtTable)
                Try
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Opening Vs Closing Balance Report As On " & WorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception

                End Try
                blndata = True
                Return mRepObj.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
        Finally
            dtTable = Nothing
            mRepObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sums the crdr=2 amounts for mAcno posted on or before dtpDate whose matching trnclgdetails
    ''' row has a CreditDate after dtpDate. Rows are matched on auto, trndate and branchcode. Only
    ''' the month table for dtpDate's month is read, so earlier months' postings are not counted. An
    ''' exception leaves the Double default of 0 as the result.
    ''' </summary>
    Private Function GetClearing(ByVal mAcno As Double, ByVal dtpDate As Date) As Double

        Dim trnTableDate As String
        Dim sqlstr As String
        Dim dtAvailed As New DataTable
        Try
            trnTableDate = "TRN" & GetMonthName(Month(dtpDate), True) & CStr(Year(dtpDate))

            sqlstr = "select " & GetIsNullForSQL() & "(sum(m.amount),0) from " & trnTableDate & _
                        " m , trnclgdetails t where m.crdr = 2 and m.trndate <= '" & GetDateStringForSQL(dtpDate, False) & "' and t.CreditDate > '" & GetDateStringForSQL(dtpDate, False) & "' and m.acno = " & mAcno & " and m.auto = t.auto and m.trndate = t.trndate and m.branchcode = t.branchcode"
            dtAvailed = OpenDataTable(sqlstr, "", True)
            ' An aggregate without GROUP BY always returns one row, and the null-replacing call
            ' turns an empty sum into 0, so Rows(0)(0) is always present.
            GetClearing = CDbl(dtAvailed.Rows(0)(0))
            dtAvailed = Nothing
        Catch ex As Exception

        End Try
    End Function
End Class
