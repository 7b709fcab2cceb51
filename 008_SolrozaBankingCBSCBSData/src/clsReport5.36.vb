' Builds Crystal Reports documents for bank accounts: a drawing-power excess listing, a
' change-history listing and an excess-balance listing, plus a limit lookup that the excess
' listing uses. Each report method gets its rows (by SQL, by computing them, or from the caller),
' loads a template by numeric id through clsCallReport.GetReport, binds the table to the
' template's first database table and then fills the header text objects. The excess listing calls
' GetLimit for each account and date to get the drawing power, filtered by renewal dates pushed
' forward by the account type's grace period. The first two report methods report an empty result
' through a ByRef flag and return Nothing, and all three rethrow other exceptions to the caller.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
#End Region

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Report Header"


#End Region


    '*************************************************************************************************************
    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Function GetLimit(ByVal iAcno As Long, ByVal iLimitDrPwrOption As Integer, ByVal ForDate As Date) As Double

        ' Returns the summed Amount (option 1) or drawingpower (any other option) of an account's
        ' limitAccount rows valid on ForDate, or 0 when the account has no accountmaster row.
        Dim Limit As Double
        Dim strSql, strWhere As String
        Dim dtLimit As New DataTable

        ' The accountmaster read only checks that the account exists; its columns are not used
        ' further.
        strSql = dbHelper.GetSelectQuery("accountmaster") & " where acno = " & iAcno

        dtLimit = OpenDataTable(strSql, "", True)

        If dtLimit.Rows.Count = 0 Then
            Return 0
        End If

        Dim blnLimitCheck, blnDPCheck As Boolean
        Dim iCalType As Integer
        Dim objParameters As New dBankParameters
        Dim objAccountType As New dAccountType
        Dim LimitGracePeriod As Integer
        strWhere = ""
        ' Fills the two flags by reference; they decide whether the renewal-date and stock-renewal
        ' filters are added to the limit query.
        objParameters.GetDPChekingDetails(blnLimitCheck, blnDPCheck, iCalType)

        LimitGracePeriod = 0
        ' Number of days added to each renewal date before it is compared with ForDate.
        LimitGracePeriod = objAccountType.GetLimitGracePeriodFromAcType(iAcno)

        ' Example: RenewalDate 1 Mar, grace 15 days, so the limit counts up to 16 Mar; for ForDate
        ' 10 Mar it is included, for 20 Mar it is left out. A null renewal date always passes.
        If blnLimitCheck Then
            ' Oracle adds days with date + integer, while other databases need DATEADD. Each
            ' fragment ends in " and " so it can sit in front of the fixed conditions below.
            If dbType = DataBaseTypeEnum.Oracle Then
                strWhere = "(RenewalDate is null or (RenewalDate + " & LimitGracePeriod & ") >='" & GetDateStringForSQL(ForDate, False) & "')" & _
                                " and (docrenewalDate is null or (docrenewalDate + " & LimitGracePeriod & ") >='" & GetDateStringForSQL(ForDate, False) & "')" & _
                                " and "
            Else
                strWhere = "(RenewalDate is null or DATEADD(day," & LimitGracePeriod & ",RenewalDate) >='" & GetDateStringForSQL(ForDate, False) & "')" & _
                                " and (docrenewalDate is null or DATEADD(day," & LimitGracePeriod & ",docrenewalDate) >='" & GetDateStringForSQL(ForDate, False) & "')" & _
                                " and "
            End If

        End If


        ' A stock renewal date, once set, must still be within grace and todatint must be 0 (null
        ' counts as 0); a null stockrenewaldate passes without either check.
        If blnDPCheck = True Then
            If dbType = DataBaseTypeEnum.Oracle Then
                strWhere = strWhere & " (stockrenewaldate IS NULL or ((stockrenewaldate + " & LimitGracePeriod & ")>='" & GetDateStringForSQL(ForDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) AND "
            Else
                strWhere = strWhere & " (stockrenewaldate IS NULL or (DATEADD(DAY," & LimitGracePeriod & ",stockrenewaldate)>='" & GetDateStringForSQL(ForDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) AND "
            End If
        End If

        ' Limits with status 9 and rows whose authorised is not 0 are left out of both sums.
        If iLimitDrPwrOption = 1 Then
            strSql = "select " & GetIsNullForSQL() & "(sum(Amount),0) as Limit from limitAccount where " & strWhere & " " & GetIsNullForSQL() & "(status,0) <> 9 and authorised=0 and acno = " & iAcno
        Else
            strSql = "select " & GetIsNullForSQL() & "(sum(drawingpower),0) as DrawingPower from limitAccount where " & strWhere & " " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0 and acno = " & iAcno
        End If

        dtLimit = Nothing
        ' The IsNull around the sum keeps the result at exactly one row, holding 0 when no limit
        ' row matches, so Rows(0) below always exists.
        dtLimit = OpenDataTable(strSql, "", True)

        Limit = dtLimit.Rows(0).Item(0)
        dtLimit = Nothing
        Return Limit

    End Function
    '********************************************************************************************************
    Public Function PrograssiveDPExcessReport(ByRef blndata As Boolean, ByVal Basetype As String, ByVal mFromAc As Double, ByVal mToAc As Double, _
                                                ByVal mReportOption As Integer, ByVal mCurrentDate As Boolean, ByVal dtpFromDate As Date, ByVal dtpToDate As Date, _
                                                ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer) _
                                                As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Lists accounts whose debit balance goes beyond their drawing power after setting off
        ' pending clearing. With mCurrentDate it checks one snapshot from stored balances;
        ' otherwise it walks every day of the period for each account and records one row per
        ' spell of negative balance.
        Dim mWorkingDate As Date

        Dim dtmain As New DataTable
        Dim dt As New DataTable
        Dim mOpClear, mAgClearing, mPendingclearing, mDpAmount, mExcessDp As Decimal
        Dim mLimitamt As Decimal
        Dim row As DataRow
        Dim objCallReport As New clsCallReport
        Dim db As New dBalances
        Dim strSql As String

        Dim dtrow, newrow As DataRow
        Dim mStartDate As Date
        Dim blnNegative As Boolean
        Try

            ' dtmain is the report's data source; these column names and types are the fields each
            ' output row carries.
            With dtmain
                .Columns.Add("Acno", GetType(System.Double))
                .Columns.Add("Name", GetType(System.String))
                .Columns.Add("StartDate", GetType(System.DateTime))
                .Columns.Add("AmtAdvance", GetType(System.Decimal))
                .Columns.Add("DP", GetType(System.Decimal))
                .Columns.Add("Clearing", GetType(System.Decimal))
                .Columns.Add("AgClg", GetType(System.Decimal))
                .Columns.Add("ExcessDP", GetType(System.Decimal))
                .Columns.Add("EndDate", GetType(System.DateTime))
                .Columns.Add("CurrBal", GetType(System.Decimal))
            End With

            If mCurrentDate = True Then
                ' Accounts with status 5 are skipped. Basetype is placed into the IN list as
                ' given, so the caller passes an SQL-ready list.
                strSql = "Select * from AccountMaster a, Accounts b where a.acno = b.acno and status <> 5" _
                        & " and a.acno between " & mFromAc & " and " & mToAc & " and b.basetype in (" & Basetype & ")" _
                        & " order by a.acno"

                dt = OpenDataTable(strSql, "", True)

                AddToLog("PrograssiveDPExcessReport", strSql)

                For Each dtrow In dt.Rows
                    mWorkingDate = WorkingDate
                    ' The debit position includes accumulated and penal interest; only a negative
                    ' total is checked further.
                    mOpClear = dtrow("clearbalance") + dtrow("AccumulatedInt") + dtrow("PenalAccumulatedInt")
                    If mOpClear < 0 Then
                        mPendingclearing = dtrow("pendingclg")
                        mLimitamt = GetLimit(dtrow("Acno"), 2, mWorkingDate)
                        mAgClearing = 0
                        ' Example: limit 100000 and balance -120000 give -20000. With no pending
                        ' clearing, AgClg stays 0 and ExcessDP is -20000, so the account is
                        ' listed; with 5000 pending, 5000 > -20000 sets AgClg to -20000 and
                        ' ExcessDP to 0, so it is not.
                        mDpAmount = mLimitamt + mOpClear
                        If mPendingclearing > 0 Then
                            If mPendingclearing > mDpAmount Then
                                mAgClearing = mDpAmount
                            Else
                                mAgClearing = mPendingclearing
                            End If
                        End If
                        mExcessDp = mDpAmount - mAgClearing
                        If mExcessDp < 0 Then
                            ' Option 0 keeps excess rows with no clearing set-off, option 1 only
                            ' those with a set-off, and option 2 all of them; any other value adds
                            ' nothing.
                            If mReportOption = 0 Then
                                If mAgClearing = 0 Then
                                    newrow = dtmain.NewRow
                                    newrow("Acno") = dtrow("Acno")
                                    newrow("Name") = dtrow("name")
                                    newrow("StartDate") = mWorkingDate
                                    newrow("AmtAdvance") = mOpClear
                                    newrow("DP") = mLimitamt
                                    newrow("Clearing") = mPendingclearing
                                    newrow("AgClg") = mAgClearing
                                    newrow("ExcessDP") = mExcessDp
                                    ' CurrBal is the stored clear balance without interest, and
                                    ' EndDate stays empty in this snapshot mode.
                                    newrow("CurrBal") = dtrow("clearbalance")
                                    dtmain.Rows.Add(newrow)
                                End If
                            ElseIf mReportOption = 1 Then
                                If mAgClearing <> 0 Then
                                    newrow = dtmain.NewRow
                                    newrow("Acno") = dtrow("Acno")
                                    newrow("Name") = dtrow("name")
                                    newrow("StartDate") = mWorkingDate
                                    newrow("AmtAdvance") = mOpClear
                                    newrow("DP") = mLimitamt
                                    newrow("Clearing") = mPendingclearing
                                    newrow("AgClg") = mAgClearing
                                    newrow("ExcessDP") = mExcessDp
                                    newrow("CurrBal") = dtrow("clearbalance")
                                    dtmain.Rows.Add(newrow)
                                End If
                            ElseIf mReportOption = 2 Then
                                newrow = dtmain.NewRow
                                newrow("Acno") = dtrow("Acno")
                                newrow("Name") = dtrow("name")
                                newrow("StartDate") = mWorkingDate
                                newrow("AmtAdvance") = mOpClear
                                newrow("DP") = mLimitamt
                                newrow("Clearing") = mPendingclearing
                                newrow("AgClg") = mAgClearing
                                newrow("ExcessDP") = mExcessDp
                                newrow("CurrBal") = dtrow("clearbalance")
                                dtmain.Rows.Add(newrow)
                            End If
                        End If
                    End If

                Next

                ' Skips the day-by-day walk and goes straight to binding the report.
                GoTo Proceed

            End If

            strSql = "Select * from AccountMaster a, Accounts b where a.acno = b.acno and status <> 5" _
                         & " and a.acno between " & mFromAc & " and " & mToAc & " and b.basetype in(" & Basetype & ")" _
                         & " order by a.acno"

            dt = OpenDataTable(strSql, "", True)

            mWorkingDate = dtpFromDate.ToString

            For Each dtrow In dt.Rows

                ' Restarts the walk for each account, so every account is checked over the whole
                ' period.
                mWorkingDate = dtpFromDate

                ' The loop is inclusive of both ends and advances one day per pass.
                While mWorkingDate <= dtpToDate
                    mOpClear = db.GetOpBalOnDate(dtrow("Acno"), mWorkingDate, 0)

                    ' blnNegative marks an open negative spell, so only its first negative day is
                    ' evaluated and StartDate is that day.
                    If mOpClear < 0 And blnNegative = False Then
                        blnNegative = True
                        ' Cleared so that a spell without an excess row does not get EndDate
                        ' written onto the previous spell's row.
                        newrow = Nothing
                        ' In this mode pending clearing comes from GetClearing for that date, not
                        ' from the stored pendingclg column.
                        mPendingclearing = GetClearing(dtrow("Acno"), mWorkingDate)
                        mLimitamt = GetLimit(dtrow("Acno"), 2, mWorkingDate)
                        mAgClearing = 0
                        mDpAmount = mLimitamt + mOpClear
                        If mPendingclearing > 0 Then
                            If mPendingclearing > mDpAmount Then
                                mAgClearing = mDpAmount
                            Else
                                mAgClearing = mPendingclearing
                            End If
                        End If
                        mExcessDp = mDpAmount - mAgClearing
                        If mExcessDp < 0 Then

                            If mReportOption = 0 Then
                                If mAgClearing = 0 Then
                                    newrow = dtmain.NewRow
                                    newrow("Acno") = dtrow("Acno")
                                    newrow("Name") = dtrow("name")
                                    newrow("StartDate") = mWorkingDate
                                    newrow("AmtAdvance") = mOpClear
                                    newrow("DP") = mLimitamt
                                    newrow("Clearing") = mPendingclearing
                                    newrow("AgClg") = mAgClearing
                                    newrow("ExcessDP") = mExcessDp
                                    newrow("CurrBal") = dtrow("clearbalance")
                                    dtmain.Rows.Add(newrow)
                                End If
                            ElseIf mReportOption = 1 Then
                                If mAgClearing <> 0 Then
                                    newrow = dtmain.NewRow
                                    newrow("Acno") = dtrow("Acno")
                                    newrow("Name") = dtrow("name")
                                    newrow("StartDate") = mWorkingDate
                                    newrow("AmtAdvance") = mOpClear
                                    newrow("DP") = mLimitamt
                                    newrow("Clearing") = mPendingclearing
                                    newrow("AgClg") = mAgClearing
                                    newrow("ExcessDP") = mExcessDp
                                    newrow("CurrBal") = dtrow("clearbalance")
                                    dtmain.Rows.Add(newrow)
                                End If
                            ElseIf mReportOption = 2 Then
                                newrow = dtmain.NewRow
                                newrow("Acno") = dtrow("Acno")
                                newrow("Name") = dtrow("name")
                                newrow("StartDate") = mWorkingDate
                                newrow("AmtAdvance") = mOpClear
                                newrow("DP") = mLimitamt
                                newrow("Clearing") = mPendingclearing
                                newrow("AgClg") = mAgClearing
                                newrow("ExcessDP") = mExcessDp
                                newrow("CurrBal") = dtrow("clearbalance")
                                dtmain.Rows.Add(newrow)
                            End If
                        End If
                    ElseIf mOpClear > 0 And blnNegative = True Then
                        If newrow IsNot Nothing Then
                            newrow("EndDate") = mWorkingDate
                        End If
                        blnNegative = False
                    End If
                    mWorkingDate = DateAdd(DateInterval.Day, 1, mWorkingDate)
                End While
                ' Resets the flag so a spell still open at period end does not carry into the next
                ' account; that row keeps an empty EndDate.
                blnNegative = False
            Next
Proceed:
            ' GetReport loads template 9013 into m_Report. If it fails, the function returns
            ' Nothing and leaves blndata unchanged.
            If objCallReport.GetReport(9013, RptFileTypeEnum.Crystal, True) Then
                If dtmain.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                Else
                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dtmain)
                End If
            Else
                Exit Function
            End If

            ' Header writes are wrapped on their own so that a missing text object does not stop
            ' the report from being returned.
            Try
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title shows the period dates in dd/MM/yyyy even in snapshot mode, where they
                ' do not affect the rows.
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                            "DP Excess Report For A/c No From " & mFromAc & " To " & mToAc & " For The Period of " _
                                            & dtpFromDate.ToString("dd/MM/yyyy") & " To " & dtpToDate.ToString("dd/MM/yyyy") & " As On " & WorkingDate.ToString("dd/MM/yyyy")
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
            Catch ex As Exception
            End Try

            blndata = True
            Return objCallReport.m_Report

        Catch ex As Exception
            Throw
        End Try
    End Function
    '********************************************************************************************************
    Public Function GetChangeHistoryReport(ByRef blnData As Boolean, ByVal pBranchId As Integer, ByVal pTableCode As String, ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pFromDate As Date, _
                                            ByVal pToDate As Date, ByVal pOrder As Integer, ByVal pTableName As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As String, Optional ByVal mCode As Int16 = 0) _
                                            As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Lists ChangeHistory entries with their table and field names, account type code, account
        ' name, and operator and supervisor alpha codes, over a date range and chosen table codes.
        Dim dt As New DataTable
        Dim objCallReport As New clsCallReport
        Dim strSql As String

        Try

            ' The scalar subqueries return '' through IsNull when no name or user matches. The
            ' left joins keep history rows that have no matching account, type or field name.
            strSql = "Select " & GetIsNullForSQL() & "((Select Distinct TableName from TableAndFieldNames where TableNumber = h.tablecode),'') as TableName, tf.fieldname as TableFieldName, t.alphacode, h.acno as acn, h.oldvalue, h.newvalue, h.corrdate as Corrdate, " _
                    & " " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = h.Operator),'') as Operator," & GetIsNullForSQL() & "((Select Alphacode From Users where Code = h.Supervisor),'') as Supervisor, h.DepositNumber as DepNo, a.Name, h.effectivedate" _
                    & " from ChangeHistory h left outer join accounts a on a.acno = h.acno left outer join accounttype t on a.actype = t.code " _
                    & "  left outer join TableAndFieldNames tf on h.tablecode =tf.tablenumber and h.fieldcode = tf.fieldnumber where "

            ' mCode 0 or 1 (or below) filters by account range and branch, 2 by branch only, and 3
            ' by neither; pTableCode is inserted as an SQL list.
            If mCode <= 1 Then
                strSql = strSql & " h.acno between " & pFromAcno & " and " & pToAcno & " and "
            End If
            strSql = strSql & " h.corrdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and h.tablecode in( " & pTableCode & ") "
            If mCode <> 3 Then
                ' Because this compares a.branchcode in the WHERE clause, history rows with no
                ' joined account drop out whenever the branch filter applies.
                strSql = strSql & " and a.branchcode = " & pBranchId
            End If
            ' pOrder 0 groups by account, 1 by correction date, and any other value by table and
            ' field.
            If pOrder = 0 Then
                strSql = strSql & " Order by h.acno,h.tablecode, h.fieldcode ,h.CorrDate "
            ElseIf pOrder = 1 Then
                strSql = strSql & " Order by h.CorrDate,h.acno, h.tablecode, h.fieldcode "
            Else
                strSql = strSql & " Order by h.tablecode, h.fieldcode, h.acno, h.CorrDate "
            End If


            dt = OpenDataTable(strSql, "", True)
            AddToLog("GetChangeHistoryReport", strSql)

            ' Template 9065 must load. If it does not, Nothing is returned and blnData is left as
            ' the caller set it.
            If objCallReport.GetReport(9065, RptFileTypeEnum.Crystal, True) Then
                If dt.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                Else
                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dt)
                End If
            Else
                Exit Function
            End If

            Try
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title always shows the account range, even when mCode leaves it out of the
                ' query.
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                            "Change History Report From A/c " & pFromAcno & " To " & pToAcno & " For The Period of " _
                                            & pFromDate.ToString("dd/MM/yyyy") & " To " & pToDate.ToString("dd/MM/yyyy") & " As On " & WorkingDate.ToString("dd/MM/yyyy")
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
            Catch ex As Exception
            End Try

            blnData = True
            Return objCallReport.m_Report

        Catch ex As Exception
            Throw
        End Try

    End Function
    '****************************************************************************************************
    Public Function GetExcessBalanceReport(ByVal Dt As DataTable, ByVal pBranchId As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As String) _
                            As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Binds the caller's table as built, with no empty check, and returns Nothing only when
        ' template 9066 fails to load.
        Dim objCallReport As New clsCallReport
        Try
            If objCallReport.GetReport(9066, RptFileTypeEnum.Crystal, True) = False Then
                Return Nothing
            Else
                objCallReport.m_Report.Database.Tables(0).SetDataSource(Dt)
            End If

            Try
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Excess Balance Report As On " & WorkingDate.ToString("dd/MM/yyyy")
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                ' The system date and time come from the local clock, with the time in 24-hour
                ' HH:mm.
                DirectCast(objCallReport.m_Report.ReportDefinition.ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try

            ' Clearing the ByVal parameter only drops this method's reference; the caller's table
            ' and the report's binding are not affected.
            Dt = Nothing

            Return objCallReport.m_Report
        Catch ex As Exception
            ' Rethrows so the caller sees the original exception and stack.
            Throw
        End Try
    End Function
    '****************************************************************************************************
End Class
