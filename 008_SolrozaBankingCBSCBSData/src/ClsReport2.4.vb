' Builds Crystal Reports documents for two listings: banker's cheque (pay order) transactions and
' a borrower directory. Each function loads a report definition through clsCallReport, assembles a
' SQL string from its range and filter arguments, logs it, and fills a DataTable with
' OpenDataTable. When rows come back, the table becomes the report's first data source, header and
' footer text objects are filled, blnData is set to True and the report is returned. When no rows
' come back or the definition fails to load, the result is Nothing. Exceptions are wrapped by
' LANVOVEXError and rethrown.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns report 43 bound to payordertransactions rows whose account and instrument numbers
    ''' fall within the inclusive ranges given. mstrsttypeofreport selects both the status filter
    ''' and which pair of user codes is joined for operator and supervisor names.
    ''' </summary>
    Function getbankchequequery(ByRef blndata As Boolean, ByVal mdblstacno As Long, ByVal mdblendacno As Long, ByVal mlngstinstrument As Integer, ByVal mlngendinstrument As Integer, ByVal mstrsttypeofreport As String, ByVal mvrworkingdate As Object, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mcurstamount As Decimal = 0, Optional ByVal mcurendamount As Decimal = 0, Optional ByVal mvrstissuedate As Date = Nothing, Optional ByVal mvrendissuedate As Date = Nothing, Optional ByVal mvrstpaydate As Date = Nothing, Optional ByVal mvrendpaydate As Date = Nothing) As ReportDocument

        Dim objReport As clsCallReport
        Dim mstrqrystring As String
        Dim mdtrecord As New DataTable
        objReport = New clsCallReport
        Try
            getbankchequequery = Nothing
            ' When the report definition cannot be loaded, no query runs and the function returns
            ' Nothing.
            If objReport.GetReport(43, EnumClass.RptFileTypeEnum.File, True) Then

                ' users is joined twice: u1 supplies the operator's alphacode and u2 the
                ' supervisor's.
                mstrqrystring = "select a.auto,a.trndate,a.branchcode,a.acno,a.instrumentnumber,a.favouring,a.amount,a.commission, " & _
                                " a.paymentdate,a.status,a.duplicateinstno,a.duplicatedate,u1.alphacode as opr,u2.alphacode as spr  " & _
                                "from payordertransactions a, users u1, users u2 " & _
                                "where a.acno between " & mdblstacno & " and " & mdblendacno & _
                                " and a.instrumentnumber between  " & mlngstinstrument & " and " & mlngendinstrument

                ' Report type 1 is the paid listing, so it names the users who paid the
                ' instrument. Every other type names the users who issued it.
                If CDbl(mstrsttypeofreport) = 1 Then
                    mstrqrystring = mstrqrystring & " and a.paidoperator = u1.code and a.paidsupervisor = u2.code "
                Else
                    mstrqrystring = mstrqrystring & " and a.operator = u1.code and a.supervisor = u2.code "
                End If

                ' The issue-date range is applied only when both ends are set, so a single
                ' supplied date is ignored.
                If Not (IsDateNull(mvrstissuedate)) And Not (IsDateNull(mvrendissuedate)) Then
                    mstrqrystring = mstrqrystring & " and a.trndate between '" & GetDateStringForSQL(mvrstissuedate, False) & "' and '" & GetDateStringForSQL(mvrendissuedate, False) & "'"
                End If
                If mvrstpaydate <> Nothing AndAlso mvrendpaydate <> Nothing Then
                    mstrqrystring = mstrqrystring & " and a.paymentdate between '" & GetDateStringForSQL(mvrstpaydate, False) & "' and '" & GetDateStringForSQL(mvrendpaydate, False) & "'"
                End If
                ' The amount range is added only when both limits are nonzero. For example, 0 to
                ' 5000 adds no amount filter at all.
                If mcurstamount <> 0 And mcurendamount <> 0 Then
                    mstrqrystring = mstrqrystring & " and a.amount between " & mcurstamount & " and " & mcurendamount
                End If

                ' The string is compared with integer cases by implicit conversion. Type 0 keeps
                ' null or zero statuses, and types 1 to 4 map to status values 1, 2, 8 and 4. A
                ' value outside 0 to 5 adds no status filter.
                Select Case mstrsttypeofreport
                    Case 0
                        mstrqrystring = mstrqrystring & " and (status is null or status=0) "
                    Case 1
                        mstrqrystring = mstrqrystring & " and " & GetIsNullForSQL() & "(status,0) =1 "
                    Case 2
                        mstrqrystring = mstrqrystring & " and " & GetIsNullForSQL() & "(status,0) =2 "
                    Case 3
                        mstrqrystring = mstrqrystring & " and " & GetIsNullForSQL() & "(status,0) =8 "
                    Case 4
                        mstrqrystring = mstrqrystring & " and " & GetIsNullForSQL() & "(status,0) =4 "
                    Case 5
                        ' Type 5 keeps unpaid items issued more than six months before the working
                        ' date. A working date of 15 August gives a cutoff of 15 February.
                        mstrqrystring = mstrqrystring & " and a.trndate  < '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -6, CDate(mvrworkingdate)), False) & "' and (status is null or status=0) "
                End Select

                ' For any branch other than HOBRANCHCODE, the rows are limited to that branch.
                ' HOBRANCHCODE itself sees all branches.
                If mbranchcode <> HOBRANCHCODE Then

                    mstrqrystring = mstrqrystring & " and a.branchcode =" & mbranchcode

                End If
                mstrqrystring = mstrqrystring & " order by a.instrumentnumber"

                AddToLog("getbankchequequery", mstrqrystring)
                ' The SQL is logged first, so the exact statement can be traced even if
                ' OpenDataTable throws.
                mdtrecord = OpenDataTable(mstrqrystring, "", True)
                If mdtrecord.Rows.Count > 0 Then
                    objReport.m_Report.Database.Tables(0).SetDataSource(mdtrecord)
                    ' Failures while setting header text are swallowed, so the report is still
                    ' returned if a named text object is absent.
                    Try
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtreptitle"), TextObject).Text = "banker's cheque query as on " & mvrworkingdate
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = userid & " / " & terminalid
                    Catch ex As Exception

                    End Try
                Else
                    ' On an empty result the function returns Nothing and leaves blndata at its
                    ' incoming value.
                    Exit Function
                End If

                blndata = True
                getbankchequequery = objReport.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getbankchequequery", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 123 listing borrower accounts within the inclusive account range. Each
    ''' account is joined to its account type in the same currency and to its limit account on the
    ''' same branch, so accounts without a limitaccount row do not appear.
    ''' </summary>
    Function GetBorrowerDir(ByRef blnData As Boolean, ByVal mStAcNo As Long, ByVal mEnAcNo As Long, ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim objReport As New clsCallReport
        Dim mSqlStr As String = ""
        Dim mdtRecord As New DataTable
        Try

            GetBorrowerDir = Nothing
            If objReport.GetReport(123, EnumClass.RptFileTypeEnum.File, True) Then
                mSqlStr = " select b.acno, b.name, b.openingbalance, " & _
                          " c.alphacode,c.code,d.amount, " & _
                          " d.DrawingPower,c.CurrencyCode from  borrowermaster br, accounts b,accounttype c,limitaccount d " & _
                          " Where UPPER(c.CurrencyCode) = UPPER(b.CurrencyCode) and br.customercode = b.customernumber and b.AcType = c.code  " & _
                          " And b.Acno = d.Acno and b.branchcode = d.branchcode and  b.acno between " & mStAcNo & " and " & mEnAcNo

                If mBranchCode <> HOBRANCHCODE Then
                    mSqlStr = mSqlStr & " and b.branchcode = " & mBranchCode
                End If

                ' Ordering by type code, then alphacode, then account number keeps each account
                ' type's borrowers together.
                mSqlStr = mSqlStr & " order by c.code,c.alphacode,b.acno"
                AddToLog("GetBorrowerDir", mSqlStr)
                mdtRecord = OpenDataTable(mSqlStr, "", True)
                ' Unlike the cheque query, an empty result sets blnData to False and closes and
                ' disposes the loaded report before returning Nothing.
                If mdtRecord.Rows.Count = 0 Then
                    blnData = False
                    GetBorrowerDir = Nothing
                    objReport.m_Report.Close()
                    objReport.m_Report.Dispose()
                    Exit Function
                End If
                objReport.m_Report.Database.Tables(0).SetDataSource(mdtRecord)
                Try

                    ' Text objects are looked up by area and section. A working date of 5 March
                    ' 2024 renders as 05/03/2024.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Borrower Directory As On Date " & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    ' The footer shows the machine's current date and time at build time, not the
                    ' working date.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text7"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & " / " & terminalid

                Catch ex As Exception

                End Try
                blnData = True
            Else
                Exit Function
            End If

            GetBorrowerDir = objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBorrowerDir", g_modName, True)

        End Try
    End Function
End Class
