' Builds an ICC register as a Crystal report. It first checks the register and option codes, then
' assembles one SQL query over the icc table and narrows it by the caller's ranges,
' register-specific status flags and a destination option. It loads the rows and binds them to a
' report template picked by register code. Finally it fills the header and footer text objects and
' shows or hides some sections. The ByRef flag tells the caller whether any rows were found, and
' any unexpected error is rethrown in wrapped form.
Option Strict Off
Option Explicit On


Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing in four cases: bad codes, no rows, or a template that fails to load. In
    ''' every other case it returns the loaded report document, and blndata becomes True only on
    ''' that path.
    ''' </summary>
    Public Function GetICCRegister(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mICCRegister As Short, ByVal mStartICCType As Short, ByVal mEndICCType As Short, ByVal mStartICCYear As Short, ByVal mEndICCYear As Short, ByVal mStartICCNumber As Double, ByVal mEndICCNumber As Double, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal mOptions As Short, ByVal mStartAmount As Double, ByVal mEndAmount As Double, ByVal mGroup As Short, ByVal mWorkingDate As Date, ByVal mCityCode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mStartBank As String = "", Optional ByVal mEndBank As String = "", Optional ByVal mStartBranch As Short = 0, Optional ByVal mEndBranch As Short = 0, Optional ByVal mTransfer As Short = 2, Optional ByVal mReturned As Short = 2) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As New StringBuilder
        Dim Heading As String = ""
        Dim Header1 As String = ""

        Dim clsreport As New clsCallReport
        Dim clsSql As New clsSqlServer
        Dim tblData As New DataTable
        Try

            ' Register codes 1 to 8 pass this check. Zero or anything above eight returns Nothing
            ' without running a query.
            If mICCRegister = 0 Or mICCRegister > 8 Then
                GetICCRegister = Nothing
                Exit Function
            End If

            ' Options 1 to 4 are valid. Each option picks a destination filter and the ORDER BY
            ' that is appended near the end.
            If mOptions = 0 Or mOptions > 4 Then
                GetICCRegister = Nothing
                Exit Function
            End If


            ' The select list includes RemtBank and RemtBranch names, looked up per row by
            ' subqueries that are keyed on mCityCode. ischqreturned is read with null mapped to 0.
            strQuery.Append("select a.iccdate, d.callingcode,a.iccnumber,a.AccountNumber,b.name as pname,a.yourreferance,a.chqddnumber, ")
            strQuery.Append(" a.chqdddate,a.creditamount,a.clearingtype,a.sendbank,a.sendbranch, ")
            strQuery.Append(" a.sendaddress1,a.sendaddress2,a.sendaddress3,a.sendcity,a.sendpincode,a.schedulenumber, ")
            strQuery.Append(" a.realisedate,a.remtchqddnumber,a.remtchqdddate,a.remtcommission,a.remtpostage,a.remtadjustment, ")
            strQuery.Append(" a.remtamount,  a.receivedate,a.recbank,a.recbranch,a.draweebankcode,a.draweebankname,  a.draweebranchname, ")
            strQuery.Append(" a.favouring, a.remmittancebank,a.remmittancebranch, a.returnreason, ")
            strQuery.Append(" a.returndate, a.remtremark,opr.alphacode as enterby,remtopr.alphacode as RemitBy, ")
            strQuery.Append(" (select name from clearingbanks where code =a.remmittancebank and citycode =" & mCityCode & ") as RemtBank, ")
            strQuery.Append(" (select name from clearingbranches where bankcode =a.remmittancebank and code =a.remmittancebranch and citycode =" & mCityCode & ") as RemtBranch ")
            strQuery.Append(" ,cntrl.cntrlBrnachName,cntrl.acno cntrlAcNo," & GetIsNullForSQL() & "(a.ischqreturned,0) as ischqreturned,a.iccindicator ")
            strQuery.Append(" from icc a ")

            strQuery.Append(" LEFT OUTER JOIN users opr ON a.operator=opr.code ")
            strQuery.Append(" LEFT OUTER JOIN users remtopr ON a.remtoperator=remtopr.code ")

            ' This is a left join, so ICC rows whose recbank has no controlling-branch entry are
            ' kept, with null cntrl columns.
            strQuery.Append(" left outer join (select a.name cntrlBrnachName,cbm.branchcode,cbm.acno from controllingbranchmaster cbm inner join accounts a on cbm.acno=a.acno ) cntrl on cntrl.branchcode = a.recbank ")
            ' The comma-joined accounts and billscontrol tables act as inner joins through the
            ' WHERE clause. ICC rows with no matching account or ICC type are therefore dropped.
            strQuery.Append(" ,accounts b, billscontrol d ")
            strQuery.Append(" Where a.AccountNumber = b.acno And a.icctype = d.Code ")
            ' Every range uses BETWEEN, so both ends are included. For example, types 1 to 3
            ' return types 1, 2 and 3, and a start equal to the end selects a single value.
            strQuery.Append(" and a.icctype between ")
            strQuery.Append(mStartICCType & " and " & mEndICCType & " and a.iccyear between ")
            strQuery.Append(mStartICCYear & " and " & mEndICCYear & " and a.iccnumber between ")
            strQuery.Append(mStartICCNumber & " and " & mEndICCNumber & " and a.accountnumber between " & mStartAcNo & " and " & mEndAcNo)
            strQuery.Append(" and a.iccdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'")
            strQuery.Append(" and a.creditamount between " & mStartAmount & " and " & mEndAmount)

            ' A head-office caller gets all branches. Any other branch code limits the rows to
            ' that branch.
            If mbranchcode <> HOBRANCHCODE Then
                strQuery.Append(" and a.BranchCode=" & mbranchcode)
            End If
            ' Header1 echoes the filters for the title. Dates are formatted as dd/MMM/yyyy in
            ' usCulture and amounts to two decimals, so 1500 shows as 1500.00.
            Header1 = " ICC Type : " & mStartICCType & " And " & mEndICCType & ", Year : " & mStartICCYear & " And " & mEndICCYear & ", ICC No : " & mStartICCNumber & " And " & mEndICCNumber & ", A/c No : " & mStartAcNo & " And " & mEndAcNo & ", ICC Date : " & mStartDate.ToString("dd/MMM/yyyy", usCulture) & " And " & mEndDate.ToString("dd/MMM/yyyy", usCulture) & ", Amount : " & mStartAmount.ToString("0.00") & " And " & mEndAmount.ToString("0.00")
            Select Case mOptions
                Case 1
                    ' Option 1 narrows by a receiving-branch range. The branch arguments are
                    ' Short, so Trim works on their text form, and the defaults of 0 become "0".
                    If Trim(mStartBranch) <> "" And Trim(mEndBranch) <> "" Then
                        strQuery.Append(" and a.recbranch between " & mStartBranch & " and " & mEndBranch & " ")

                    End If
                Case 2
                    ' Option 2 narrows by a sending-bank range of quoted strings, with single
                    ' quotes doubled. The filter is skipped when either bound is blank, as it is
                    ' with the default empty strings.
                    If Trim(mStartBank) <> "" And Trim(mEndBank) <> "" Then
                        strQuery.Append(" and a.sendbank between '" & mStartBank.Replace("'", "''") & "' and '" & mEndBank.Replace("'", "''") & "' ")
                    End If
                ' Options 3 and 4 add nothing at this point. Their conditions come in the final
                ' Select below.
                Case 3
                Case 4
            End Select
            ' Each register code adds its own status condition and sets the report heading.
            Select Case mICCRegister
                Case 1

                    ' Register 1 takes entries that are not cancelled and have booking authorised,
                    ' with null flags treated as 0.
                    strQuery.Append(" and " & GetIsNullForSQL() & "(a.ischqcanceled,0) = 0  and " & GetIsNullForSQL() & "(a.isbookingauthorised,0) = 1  ")
                    ' mTransfer 0 or 1 filters on draweeonownbranch. The default of 2 leaves that
                    ' column unfiltered.
                    Select Case mTransfer
                        Case 0
                            strQuery.Append(" and a.draweeonownbranch=0")
                        Case 1
                            strQuery.Append(" and a.draweeonownbranch=1")
                        Case Else

                    End Select

                    Heading = "ICC Collection Entry Register "
                Case 2
                    strQuery.Append(" and (" & GetIsNullForSQL() & "(a.ischqrealisedAuthorised,0) = 1 ) ")
                    Select Case mTransfer
                        Case 0
                            strQuery.Append(" and a.draweeonownbranch=0")
                        Case 1
                            strQuery.Append(" and a.draweeonownbranch=1")
                        Case Else

                    End Select
                    Heading = "ICC Realised Register "
                Case 3
                    strQuery.Append(" and (a.ischqremitted = 1 or a.iccindicator =7) ")
                    Heading = "ICC Remittance Register "
                Case 4
                    strQuery.Append(" and a.iccindicator=8")
                    Heading = "ICC Despached Register "
                Case 5
                    ' Register 5 adds no status condition, so only the shared filters apply.
                    Heading = "ICC Cheque/DD Collection Register "
                Case 6
                    ' Register 6 takes entries that are booked but not realised. It also excludes
                    ' indicators 10 and 11, cancel-authorised entries and any row with a realise
                    ' date.
                    strQuery.Append(" and (a.isbookingauthorised = 1 and " & GetIsNullForSQL() & "(a.ischqrealised,0) = 0)  and " & GetIsNullForSQL() & "(a.iccindicator,0) not in(10,11)")
                    strQuery.Append(" and IsNull(a.IsChqCanceledAuthorised,0) = 0 And a.RealiseDate Is Null ")
                    Heading = "ICC Books But Not Realised Register "
                Case 7
                    strQuery.Append(" and (a.ischqrealised = 1 and " & GetIsNullForSQL() & "(a.ischqremitted,0) = 0) ")
                    Heading = "ICC Realised But Not Remitted Register "
                Case 8
                    strQuery.Append(" and a.ischqremitted = 1 and a.iccindicator<>8")
                    Heading = "ICC Remitted But Not Despatched Register "
            End Select

            'For cooperative bank ICC Booked but not realised, realised but not remitted and remitted but not despatched register
            If getBankNature() = 10 Then
                If mICCRegister = 6 Or mICCRegister = 7 Or mICCRegister = 8 Then
                    If mReturned = 1 Then
                        strQuery.Append(" and a.ischqreturned = 1 ")
                    ElseIf mReturned = 0 Then
                        strQuery.Append(" and (a.ischqreturned = 0 or a.ischqreturned is null) ")
                    End If
                End If
            End If

            ' Indicator 9 is excluded from every register.
            strQuery.Append(" and a.iccindicator <> 9 ")
            ' This Select appends the last conditions and the ORDER BY, so it must stay at the end
            ' of the query. Options 1 to 3 filter on recbank and recbranch and extend the heading.
            ' Option 4 only sorts by ICC number.
            Select Case mOptions


                Case 1
                    strQuery.Append(" and a.recbranch is not null And A.recbank = 999998 order by a.iccnumber")
                    Heading = Heading & " (Own Branch) Branch : " + Trim(mStartBranch) + " And " + Trim(mEndBranch)

                Case 2
                    strQuery.Append(" and a.recbranch is null And A.recbank < 999998 order by a.iccnumber")
                    Heading = Heading & " (Bank) Bank : " + Trim(mStartBank) + " And " + Trim(mEndBank)

                Case 3
                    strQuery.Append(" and a.recbranch is null and a.recbank=999999 order by a.iccnumber")

                    Heading = Heading & " (Other Bank) Bank : " + Trim(mStartBank) + " And " + Trim(mEndBank)
                Case 4
                    strQuery.Append(" order by a.iccnumber")
            End Select

            ' The query is logged after it has run, so a failing query is not logged here.
            tblData = OpenDataTable(strQuery.ToString, "", True)
            AddToLog("GetICCRegister", strQuery.ToString)
            ' blndata is set to False only here. The earlier Nothing returns leave the caller's
            ' value unchanged.
            If tblData.Rows.Count <= 0 Then blndata = False : GetICCRegister = Nothing : Exit Function

            ' Registers 1, 2, 6 and 7 share template 281, and registers 3 and 8 share template
            ' 282. Register 4 uses template 93 and register 5 uses template 94. If a template
            ' fails to load, the method returns Nothing and blndata is not touched.
            Select Case mICCRegister
                Case 1, 2, 6, 7
                    If clsreport.GetReport(281, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then
                        GetICCRegister = Nothing
                        Exit Function
                    End If
                Case 3, 8
                    If clsreport.GetReport(282, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then
                        GetICCRegister = Nothing
                        Exit Function
                    End If
                Case 4
                    If clsreport.GetReport(93, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then
                        GetICCRegister = Nothing
                        Exit Function
                    End If
                Case 5
                    If clsreport.GetReport(94, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then
                        GetICCRegister = Nothing
                        Exit Function
                    End If
            End Select
            ' The rows are bound to the first table of the loaded template.
            With clsreport.m_Report
                .Database.Tables(0).SetDataSource(tblData)
                ' Errors while formatting are swallowed. A template without one of the named
                ' objects or areas still returns the bound report, and the remaining settings in
                ' this block are skipped.
                Try
                    ' Register 5 keeps its template's own group header. For the other registers,
                    ' mGroup 1 shows the group header and any other value hides it.
                    If mICCRegister <> 5 Then
                        If mGroup = 1 Then
                            .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        Else
                            .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        End If

                    End If
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The footer stamps the machine's current date and time at the moment the
                    ' report is built.
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy", usCulture) & "   " & TimeOfDay.ToString("HH:mm")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    ' The title is the register heading followed by the filter text from Header1.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Heading & Header1
                    ' Registers 2 and 7 show the realise-date heading and column, and registers 1
                    ' and 6 hide them. The other registers leave the template's default setting.
                    If mICCRegister = 2 Or mICCRegister = 7 Then

                        .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text24").ObjectFormat.EnableSuppress = False
                        .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("realisedate1").ObjectFormat.EnableSuppress = False
                    ElseIf mICCRegister = 1 Or mICCRegister = 6 Then
                        .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text24").ObjectFormat.EnableSuppress = True
                        .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("realisedate1").ObjectFormat.EnableSuppress = True
                    End If
                Catch ex As Exception

                End Try
            End With
            blndata = True
            GetICCRegister = clsreport.m_Report
        Catch ex As Exception
            ' Outer failures, such as a query error, are wrapped with the method and module name
            ' and rethrown rather than returned as Nothing.
            Throw LANVOVEXError(ex, "GetICCRegister", g_modName, True)

        End Try
    End Function

  
End Class
