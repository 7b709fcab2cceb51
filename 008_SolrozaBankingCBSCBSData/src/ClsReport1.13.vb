' Builds one of twelve selectable OBC register reports: it filters the obc table by a set of
' ranges, runs the query, and binds the rows to a Crystal Reports layout. GetOBCRegister works as
' a pipeline. It validates the ranges, picks a status fragment and title from mObcRegister, adds a
' despatch-bank filter from mBankBranch, joins the base select, adds a purchase filter and a sort
' order, and runs the query. It then loads the matching layout, fills its header and footer text
' objects, and shows or hides the cancel-date columns. blndata reports whether rows were found,
' separately from the returned document.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Configuration.ConfigurationManager
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport1
    Inherits clsCommon

    '-------------------------------
    Function GetOBCRegister(ByRef blndata As Boolean, ByVal mObcRegister As Short, ByVal mdataselection As Short, ByVal mOptions As Short, ByVal mStartObcType As Short, ByVal mEndObcType As Short, ByVal mStartYear As Short, ByVal mEndYear As Short, ByVal mStartNumber As Double, ByVal mEndNumber As Double, ByVal mStartObcDt As Date, ByVal mEndObcDt As Date, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mStartAmt As Decimal, ByVal mEndAmt As Decimal, ByVal mBankBranch As Short, ByVal mWorkingDate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mStartDesDt As DateTime = Nothing, Optional ByVal mEndDesDt As DateTime = Nothing, Optional ByVal mStartDespBank As String = "", Optional ByVal mEndDespBank As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String = ""
        ' cReport loads the layout, and its m_Report document is what the function returns on
        ' success.
        Dim cReport As New clsCallReport
        Dim dsrep As DataTable = New DataTable
        Dim strreporttitle As String = ""
        Dim strreportpara As String = ""
        Dim strStatus As String = ""
        Dim sqlConnection1 As New clsSqlServer

        Try

            ' Each guard returns Nothing without assigning blndata, so the caller keeps its own
            ' prior value. Zero is rejected only for the upper bounds. For example, year 0 to 2
            ' fails, while OBC number 0 to 50 passes.
            If mEndObcType < mStartObcType Then GetOBCRegister = Nothing : Exit Function
            If mStartYear = 0 Then GetOBCRegister = Nothing : Exit Function
            If mEndYear = 0 Then GetOBCRegister = Nothing : Exit Function
            If mEndYear < mStartYear Then GetOBCRegister = Nothing : Exit Function
            If mEndNumber = 0 Then GetOBCRegister = Nothing : Exit Function
            If mEndNumber < mStartNumber Then GetOBCRegister = Nothing : Exit Function
            If mStartAcNo > mEndAcNo Then GetOBCRegister = Nothing : Exit Function
            If (mEndAmt = 0) Then GetOBCRegister = Nothing : Exit Function
            If (mEndAmt < mStartAmt) Then GetOBCRegister = Nothing : Exit Function

            ' The parameter summary is appended after the title in the header. For types 1 to 3
            ' and amounts 0 to 1500 it reads " OBC Type : 1 And 3, ... Amount : 0.00 And 1500.00".
            strreportpara = " OBC Type : " & mStartObcType & " And " & mEndObcType & ", " & "Year : " & mStartYear & " And " & mEndYear & ", " & "OBC No : " & mStartNumber & " And " & mEndNumber & ", " & "A/c No : " & mStartAcNo & " And " & mEndAcNo & ", " & "OBC Date : " & mStartObcDt.ToString(SQLDATEFORMAT(False)) & " And " & mEndObcDt.ToString(SQLDATEFORMAT(False)) & ", " & "Amount : " & mStartAmt.ToString("0.00") & " And " & mEndAmt.ToString("0.00")

            ' Each register value sets a status fragment that starts with " and", so it can be
            ' appended straight after the base where clause. Only registers 1, 9, 10 and 12 put
            ' the OBC date range into the title. The others prefix their name onto a title that is
            ' still empty at this point.
            Select Case mObcRegister
                Case 1
                    strreporttitle = "OBC Register Collection For the period " & mStartObcDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndObcDt.ToString(SQLDATEFORMAT(False))
                    strreporttitle = strreporttitle & " And For the Account " & mStartAcNo & " To " & mEndAcNo
                    ' The null-replacement wrapper makes a null status compare as 0, so rows with
                    ' no status are kept by the <>9 test.
                    strStatus = " and a.isreturned <>1 and " & GetIsNullForSQL() & "(a.status,0) <>9 "

                Case 2
                    ' This fragment ends on a.despatchdate with no condition of its own. The
                    ' Between clause added below for registers 2, 3, 7 and 8 completes it.
                    strStatus = " and a.despatchdate is not null and a.isdespatched= 1 and a.despatchdate "
                    strreporttitle = "OBC Register Despatched " & strreporttitle

                Case 3
                    strStatus = " and " & GetIsNullForSQL() & "(a.status,0) = 5 and a.isreceived =1 and a.receiveauthorised=1 and a.recdate "
                    strreporttitle = "OBC Register Received " & strreporttitle

                Case 4
                    ' Realised rows are also required to have no realise operator or supervisor
                    ' recorded.
                    strStatus = " and " & GetIsNullForSQL() & "(a.status,0) = 7 and a.isrealised =1 and a.realiseoperator is null and a.realisesupervisor is null  "
                    strreporttitle = "OBC Realised Register " & strreporttitle

                Case 5
                    strStatus = " and a.isreturned <>1 and " & GetIsNullForSQL() & "(a.status,0) <>12 "
                    strreporttitle = "OBC Full Details Register " & strreporttitle

                Case 6
                    strStatus = " and a.isdespatched =0 and " & GetIsNullForSQL() & "(a.status,0) =1 and a.isreceived = 0 and a.despatchdate is null "
                    strreporttitle = "OBC Register Collected, not Despatched " & strreporttitle

                Case 7
                    strStatus = " and a.despatchdate is not null and a.isdespatched =1 and a.isreceived =0 and a.receiveauthorised=0 and a.recdate is null and a.recsupervisor is null and a.recoperator is null and a.despatchdate  "
                    strreporttitle = "OBC Register Despatched, not received " & strreporttitle

                Case 8
                    strStatus = " and a.receiveauthorised=1 and a.isreceived =1 and a.isrealised =0 and a.realiseauthorised=0 and a.recdate "
                    strreporttitle = "OBC Register Received, not realised " & strreporttitle

                Case 9
                    strreporttitle = "OBC Register Realised, Not Credited " & mStartObcDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndObcDt.ToString(SQLDATEFORMAT(False))
                    ' Register 9 selects received rows whose isrealised flag is still 0.
                    strStatus = " and a.isrealised=0 AND A.ISRECEIVED =1"

                Case 10
                    strreporttitle = "OBC Register Returned(Unpaid) for the period " & mStartObcDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndObcDt.ToString(SQLDATEFORMAT(False))
                    strStatus = " and a.isreturned=1 and " & GetIsNullForSQL() & "(a.status,0) = 11  "

                Case 11
                    strStatus = " and " & GetIsNullForSQL() & "(a.status,0)= 3 and a.despatchdate is not null and a.isdespatched =1 and a.isrealised =0 and a.realiseauthorised=0 "
                    strreporttitle = "OBC Register Despatched, not realised " & strreporttitle

                Case 12
                    strStatus = " and " & GetIsNullForSQL() & "(a.status,0)=12  and a.Canceldate is not null"
                    strreporttitle = "OBC Register Cancelled for the period " & mStartObcDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndObcDt.ToString(SQLDATEFORMAT(False))

            End Select

            ' Registers 2, 3, 7 and 8 end their status fragment on a bare date column. This appends
            ' the mStartDesDt..mEndDesDt range to that column.
            Select Case mObcRegister
                Case 2, 3, 7, 8
                    ' When the caller omits mStartDesDt and mEndDesDt, both hold the DateTime
                    ' default value. The Between then uses that value at both ends.
                    strStatus = strStatus & " Between '" & GetDateStringForSQL(mStartDesDt, False) & "' And '" & GetDateStringForSQL(mEndDesDt, False) & "' "
            End Select
            ' mBankBranch 1 filters own-branch despatches by numeric branch code. Val turns "12"
            ' and "20" into "between 12 And 20", and turns an empty string into 0. Value 2
            ' compares bank names as text, doubling single quotes so a name such as O'Neil stays
            ' one literal. Value 3 keeps rows with no send branch. Value 4 adds only the title
            ' suffix, and any other value adds neither a filter nor a suffix.
            If mBankBranch = 1 Then
                strStatus = strStatus & " and a.sendbranchcode between " & Val(mStartDespBank) & " And " & Val(mEndDespBank) & " and a.sendtoselfbranch =1"
                strreporttitle = strreporttitle & " (Own Branch) : "
            ElseIf mBankBranch = 2 Then
                strStatus = strStatus & " and a.sendbranchcode is not null and a.sendbankname Between '" & Replace(mStartDespBank, "'", "''") & "' And '" & Replace(mEndDespBank, "'", "''") & "' "
                strreporttitle = strreporttitle & " (Bank) : "
            ElseIf mBankBranch = 3 Then
                strStatus = strStatus & " and a.sendbranchcode is null "
                strreporttitle = strreporttitle & " (Other Bank) : "
            ElseIf mBankBranch = 4 Then
                strreporttitle = strreporttitle & " (All) : "
            End If

            ' Both selects share the same column list and range conditions. Register 10 also joins
            ' returnreason through a.returnreason to supply reasonhead and returndate, and it
            ' leaves out CurrencyCode. The other registers return empty literals under those two
            ' names so the layouts see the same column names.
            Select Case mObcRegister
                Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 11, 12, 16
                    strSql = "select b.callingcode,a.obcno as onumber,a.obcdate as odate,c.alphacode, a.acno as acn,d.name,a.billnumber,a.billdate, " & _
                             " a.lrnumber,a.lrdate,a.goodsdetail,a.actname as acceptername,  " & _
                             " a.billamount,a.goodsvalue,a.despatchdate,a.recdate,a.realisedate as realdate,  " & _
                             " a.duedate,a.purchaseamount as purchaseamt,a.purchasedate,  " & _
                             " a.billremark,  " & _
                             " a.interestamount as intamt,a.discountamount,a.discountdate, " & _
                             "a.marginamount as marginamt,a.discountremark as discountrem,  " & _
                             " a.transportname as tranname,a.sendbankname as bankname,a.sendbranchname,  " & _
                             " a.commission,a.postage,a.status,a.recbank,a.recbranch,a.recremark,  " & _
                             " a.chqddno , a.chqdddate, a.chqddindicator, a.recamount, a.reccommission,  " & _
                             " a.recpostage,a.negotiablecharges,a.rebateamount,f.creditamount ,'' reasonhead, '' returndate ,a.Canceldate,c.CurrencyCode " & _
                             "from obc a  LEFT OUTER JOIN occobcreceive f ON a.branchcode=f.branchcode AND a.type=f.billtype AND a.year=f.receiveyear AND a.obcno=f.occobcno  " & _
                             ",billscontrol b,accounttype c, accounts d  " & _
                             "where a.type=b.code and a.acno=d.acno and  d.CurrencyCode = c.CurrencyCode and d.actype= c.code  and a.type between " & mStartObcType & " and " & mEndObcType & " and a.year between " & mStartYear & " and " & mEndYear & " and a.obcno between " & mStartNumber & " and " & mEndNumber & " and a.obcdate Between '" & GetDateStringForSQL(mStartObcDt, False) & "' and '" & GetDateStringForSQL(mEndObcDt, False) & "' and  a.acno between " & mStartAcNo & " and " & mEndAcNo & " and  a.billamount between " & mStartAmt & " and " & mEndAmt
                Case 10
                    strSql = "select b.callingcode,a.obcno as onumber,a.obcdate as odate,c.alphacode, a.acno as acn,d.name,a.billnumber,a.billdate, " & _
                             " a.lrnumber,a.lrdate,a.goodsdetail,a.actname as acceptername,  " & _
                             " a.billamount,a.goodsvalue,a.despatchdate,a.recdate,a.realisedate as realdate,  " & _
                             " a.duedate,a.purchaseamount as purchaseamt,a.purchasedate,  " & _
                             " a.billremark,  " & _
                             " a.interestamount as intamt,a.discountamount,a.discountdate,  " & _
                             "a.marginamount as marginamt,a.discountremark as discountrem,  " & _
                             " a.transportname as tranname,a.sendbankname as bankname,a.sendbranchname,  " & _
                             " a.commission,a.postage,a.status,a.recbank,a.recbranch,a.recremark,  " & _
                             " a.chqddno , a.chqdddate, a.chqddindicator, a.recamount, a.reccommission,  " & _
                             " a.recpostage,a.negotiablecharges,a.rebateamount,f.creditamount,r.reasonhead, a.returndate,a.Canceldate  " & _
                             "from obc a  LEFT OUTER JOIN occobcreceive f ON a.branchcode=f.branchcode AND a.type=f.billtype AND a.year=f.receiveyear AND a.obcno=f.occobcno  " & _
                             ",billscontrol b,accounttype c, accounts d,returnreason r  " & _
                             "where a.returnreason = r.code  and a.type=b.code and a.acno=d.acno and  d.actype= c.code And  d.CurrencyCode = c.CurrencyCode  and a.type between " & mStartObcType & " and " & mEndObcType & " and  a.year between " & mStartYear & " and " & mEndYear & " and  a.obcno between " & mStartNumber & " and " & mEndNumber & " and  a.obcdate Between '" & GetDateStringForSQL(mStartObcDt, False) & "' and '" & GetDateStringForSQL(mEndObcDt, False) & "' and  a.acno between " & mStartAcNo & " and " & mEndAcNo & " and  a.billamount between " & mStartAmt & " and " & mEndAmt

            End Select

            ' The status fragment, including any despatch-date range and bank filter, lands after
            ' the range conditions and before the purchase filter and ORDER BY.
            strSql = strSql & " " & strStatus

            ' Option 1 keeps purchased bills and option 2 keeps unpurchased ones. Both exclude
            ' discounted bills, and option 3 or any other value adds no condition.
            Select Case mOptions
                Case 1
                    strSql = strSql & " and a.ispurchased =1 and isdiscounted <>1 "
                Case 2
                    strSql = strSql & " and a.ispurchased =0 and isdiscounted <>1"
                Case 3
            End Select

            ' Every ordering starts with b.callingcode. For register 4 the realise date is
            ' inserted before the OBC date. With selection 2, the middle key is a.branchcode for
            ' own-branch despatches and a.sendbranchcode for modes 2 and 3. With any other mode,
            ' selection 2 adds no ORDER BY.
            Select Case mdataselection
                Case 0
                    If mObcRegister = 4 Then
                        strSql = strSql & " order by b.callingcode,a.acno,a.realisedate,a.obcdate"
                    Else
                        strSql = strSql & " order by b.callingcode,a.acno,a.obcdate"
                    End If
                Case 1
                    If mObcRegister = 4 Then
                        strSql = strSql & " order by b.callingcode,a.realisedate,a.obcdate"
                    Else
                        strSql = strSql & " order by b.callingcode,a.obcdate"
                    End If
                Case 2
                    If mBankBranch = 1 Then
                        If mObcRegister = 4 Then
                            strSql = strSql & " order by b.callingcode,a.branchcode,a.realisedate,a.obcdate "
                        Else
                            strSql = strSql & " order by b.callingcode,a.branchcode,a.obcdate "
                        End If
                    ElseIf mBankBranch = 2 Or mBankBranch = 3 Then
                        If mObcRegister = 4 Then
                            strSql = strSql & " order by b.callingcode,a.sendbranchcode,a.realisedate,a.obcdate "
                        Else
                            strSql = strSql & " order by b.callingcode,a.sendbranchcode,a.obcdate "
                        End If
                    End If
                Case 3
                    strSql = strSql & " order by b.callingcode,a.obcno"
            End Select

            ' The query runs and is logged before the layout is loaded, so a layout that cannot be
            ' found still costs a query.
            dsrep = OpenDataTable(strSql, "", True)
            AddToLog("GetOBCRegister", strSql)

            ' Registers map onto five layouts: collection (1, 6, 12), despatch (2, 7, 11), receipt
            ' (3, 8), realise (4, 9) and the full book (5, 10). When GetReport fails, the function
            ' returns Nothing and leaves blndata unchanged.
            Select Case mObcRegister
                Case 1, 6, 12
                    If Not cReport.GetReport(ReportId.OBC_REGISTER_BOOK_COLLECTION, RptFileTypeEnum.CrystalReport, True) Then Return Nothing

                Case 2, 7, 11
                    If Not cReport.GetReport(ReportId.OBC_REGISTER_BOOK_DESPATCH, RptFileTypeEnum.CrystalReport, True) Then Return Nothing

                Case 3, 8
                    If Not cReport.GetReport(ReportId.OBC_REGISTER_BOOK_RECEIPT, RptFileTypeEnum.CrystalReport, True) Then Return Nothing

                Case 4, 9
                    If Not cReport.GetReport(ReportId.OBC_REGISTER_BOOK_REALISE, RptFileTypeEnum.CrystalReport, True) Then Return Nothing

                Case 5, 10
                    If Not cReport.GetReport(ReportId.OBC_BOOK_REGISTER, RptFileTypeEnum.CrystalReport, True) Then Return Nothing
            End Select

            ' An empty result is the only path that sets blndata to False. This lets the caller
            ' tell "no rows" apart from a rejected range, which returns Nothing without touching
            ' blndata.
            If dsrep.Rows.Count <= 0 Then blndata = False : Return Nothing

            Try
                ' The rows feed the layout's first table, and the text objects are found by their
                ' names in the layout. Any exception in this block, such as a name the layout
                ' lacks, is caught and discarded. The report is still returned with blndata True.
                With cReport.m_Report
                    .Database.Tables(0).SetDataSource(dsrep)
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strreporttitle & strreportpara
                    ' The footer stamp uses the local clock, for example "System Date : 05/03/2024
                    ' Time : 14:07".
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                End With

                ' Register 12 shows the Text34 header object and the Canceldate1 detail field, and
                ' registers 1 and 6 hide them. Register 10 sets and then clears page-header
                ' suppression, so the header and the detail section end up shown. Register 5 and
                ' the others keep the layout's own settings.
                Select Case mObcRegister
                    Case 5
                    Case 10
                        cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        cReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                    Case 1, 6
                        cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text34").ObjectFormat.EnableSuppress = True
                        cReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("Canceldate1").ObjectFormat.EnableSuppress = True
                    Case 12
                        cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text34").ObjectFormat.EnableSuppress = False
                        cReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("Canceldate1").ObjectFormat.EnableSuppress = False
                    Case 2, 3, 4, 7, 8, 9, 11

                End Select
            Catch ex As Exception

            End Try


            ' This point is reached only when rows were found, so blndata True always comes with a
            ' non-empty data source.
            blndata = True
            GetOBCRegister = cReport.m_Report
            Exit Function

        Catch ex As Exception
            ' Any failure outside the inner formatting block, including a query error, is passed
            ' to LANVOVEXError with the function and module names, and the exception it returns is
            ' thrown.
            Throw LANVOVEXError(ex, "GetOBCRegister", g_modName, True)
        End Try
    End Function
    '---------------------------------------------------------------------------------------
End Class 'ClsReport1
