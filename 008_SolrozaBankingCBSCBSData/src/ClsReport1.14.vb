' Builds a Crystal Reports document that lists authorised cheque and bill entries, from the occ
' table, the obc table or both, each joined with billscontrol, accounttype and accounts. The
' single function loads a template through clsCallReport and builds one SQL string filtered by
' inclusive date, account, type and number ranges. It reads the rows with OpenDataTable, binds
' them to the template's first table, and fills header, footer and formula text. When no rows
' match, the template is closed and disposed here. Otherwise the open document goes to the caller,
' with blndata reporting whether data was found.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CL
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Operations"

    ''' <summary>
    ''' All ranges are inclusive because they become SQL BETWEEN clauses. mChkBills = 1 keeps only
    ''' purchased rows and 2 keeps only discounted obc rows; 0 adds no filter. blndata is set True
    ''' only when a document is returned and False when the query finds no rows. It is left as
    ''' passed in when the template fails to load or an exception escapes.
    ''' </summary>
    Public Function GetOCCOperations(ByRef blndata As Boolean, _
        ByVal mbranchcode As Integer, _
        ByVal mOccObc As Int16, _
        ByVal mStartOCCType As Int16, _
        ByVal mEndOCCType As Int16, _
        ByVal mStartOCCNumber As Double, _
        ByVal mEndOCCNumber As Double, _
        ByVal mStartAcNo As Double, _
        ByVal mEndAcNo As Double, _
        ByVal mStartDate As Date, _
        ByVal mEndDate As Date, _
        ByVal mWorkingDate As Date, _
        ByVal terminalid As Int32, _
        ByVal userid As String, _
        Optional ByVal mChkBills As Int16 = 0) _
        As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String = ""
        Dim strBottom As String
        Dim objReport As New clsCallReport
        Dim oRep As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable
        Dim strReportName As String
        strReportName = ""
        strBottom = ""
        Try
            ' If the template cannot be loaded, the function returns Nothing before any query
            ' runs, and blndata is not touched.
            If objReport.GetReport(92, EnumClass.RptFileTypeEnum.Rpt, True) = False Then Return Nothing

            If mOccObc = 12308 Then
                strReportName = "Cheque Purchased operations report "
                ' occ has no purchase or discount flags, so this query supplies literal 0 or null
                ' under the same names the obc query uses, and tmpocc = 0 marks occ rows. This
                ' keeps one column layout for the template's single table and for the union in the
                ' combined case.
                strSql = "select c.callingcode, o.occno as onumber, b.alphacode, m.name, o.acno, o.occdate, o.occamount, " & _
                            " o.purchaseamount, o.purchasedate, o.realiseamount, o.realisedate, o.returndate, o.recdate, " & _
                            " o.returned, o.received, o.realised, o.recchqddind, o.sendamount, " & _
                            " 0 ispurchased, 0 isdiscounted, 0 discountamount, null discountdate, 0 billamount," & _
                            "0 tmpocc,b.CurrencyCode " & _
                            " from occ o, billscontrol c, accounttype b, accounts m " & _
                            " where b.CurrencyCode = m.CurrencyCode and o.type = c.code and o.entryauthorised = 1 and m.acno = o.acno and m.actype = b.code" & _
                            " and o.occdate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & _
                            "' and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and type between " & mStartOCCType & " and " & mEndOCCType & _
                            " and occno between " & mStartOCCNumber & " and " & mEndOCCNumber
                ' Here only the value 1 filters. With mChkBills = 2 every occ row in range is
                ' still listed.
                If mChkBills = 1 Then
                    strSql = strSql & " and o.ispurchased = 1"
                End If
            ElseIf mOccObc = 12309 Then
                strReportName = "Bills Purchased operations report "
                ' obc columns are aliased to the occ names (obcno to onumber, obcdate to occdate,
                ' billamount to occamount), so the template reads both sources through the same
                ' fields. tmpocc = 1 marks obc rows.
                strSql = "select c.callingcode, o.obcno as onumber, b.alphacode, m.name, o.acno, o.obcdate as occdate, o.billamount as occamount, " & _
                     " o.purchaseamount, o.purchasedate, o.realiseamount, o.realisedate, o.returndate, o.recdate, " & _
                     " o.isreturned as returned, o.isreceived as received, o.isrealised as realised, " & _
                     " o.chqddindicator as recchqddind, o.recamount as sendamount, " & _
                     " o.ispurchased , o.isdiscounted, o.discountamount, o.discountdate, o.billamount," & _
                     "1 tmpocc,b.CurrencyCode " & _
                     " from obc o, billscontrol c, accounttype b, accounts m " & _
                     " where b.CurrencyCode = m.CurrencyCode and o.type = c.code and o.entryauthorised = 1 and m.acno = o.acno and m.actype =b.code" & _
                     " and o.obcdate between '" & GetDateStringForSQL(mStartDate, False) & _
                     "' and '" & GetDateStringForSQL(mEndDate, False) & _
                     "' and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                     " and type between " & mStartOCCType & " and " & mEndOCCType & _
                     " and obcno between " & mStartOCCNumber & " and " & mEndOCCNumber
                ' The two checks are independent, but mChkBills holds one value, so at most one
                ' filter is appended.
                If mChkBills = 2 Then
                    strSql = strSql & " and o.isdiscounted = 1"
                End If
                If mChkBills = 1 Then
                    strSql = strSql & " and o.ispurchased= 1"
                End If
            ElseIf mOccObc = 12310 Then
                strReportName = "Cheques & Bills Purchased operations report "
                ' This first half of the combined query must list the same columns in the same
                ' order as the obc half, or the UNION ALL will fail.
                strSql = "select c.callingcode, o.occno as onumber, b.alphacode, m.name, o.acno, o.occdate, o.occamount, " & _
                    " o.purchaseamount, o.purchasedate, o.realiseamount, o.realisedate, o.returndate, o.recdate, " & _
                    " o.returned, o.received, o.realised, o.recchqddind, o.sendamount, " & _
                    " 0 ispurchased, 0 isdiscounted, 0 discountamount, null discountdate, 0 billamount," & _
                    "0 tmpocc,b.CurrencyCode " & _
                    " from occ o, billscontrol c, accounttype b, accounts m " & _
                    " where b.CurrencyCode = m.CurrencyCode and  o.type = c.code and o.entryauthorised = 1 and m.acno = o.acno and m.actype = b.code" & _
                    " and o.occdate between '" & GetDateStringForSQL(mStartDate, False) & _
                    "' and '" & GetDateStringForSQL(mEndDate, False) & _
                    "' and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                    " and type between " & mStartOCCType & " and " & mEndOCCType & _
                    " and o.occno between " & mStartOCCNumber & " and " & mEndOCCNumber
                If mChkBills = 1 Then
                    strSql = strSql & " and o.ispurchased= 1"
                End If
                ' Each half carries its own filters because they are appended on either side of
                ' this keyword. With mChkBills = 1, both halves get the ispurchased filter. With
                ' 2, only the obc half is limited to discounted rows. UNION ALL keeps every row
                ' from both halves.
                strSql = strSql & " union all "
                strSql = strSql & "select c.callingcode, o.obcno as onumber, b.alphacode, m.name, o.acno, o.obcdate as occdate, o.billamount as occamount, " & _
                     " o.purchaseamount, o.purchasedate, o.realiseamount, o.realisedate, o.returndate, o.recdate, " & _
                     " o.isreturned as returned, o.isreceived as received, o.isrealised as realised, " & _
                     " o.chqddindicator as recchqddind, o.recamount as sendamount, " & _
                     " o.ispurchased , o.isdiscounted, o.discountamount, o.discountdate, o.billamount," & _
                     "1 tmpocc,b.CurrencyCode " & _
                     " from obc o, billscontrol c, accounttype b, accounts m " & _
                     " where b.CurrencyCode = m.CurrencyCode and o.type = c.code and o.entryauthorised = 1 and m.acno = o.acno and m.actype =b.code" & _
                     " and o.obcdate between '" & GetDateStringForSQL(mStartDate, False) & _
                     "' and '" & GetDateStringForSQL(mEndDate, False) & "' " & _
                     " and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                     " and type between " & mStartOCCType & " and " & mEndOCCType & _
                     " and o.obcno between " & mStartOCCNumber & " and " & mEndOCCNumber
                If mChkBills = 2 Then
                    strSql = strSql & " and o.isdiscounted = 1"
                End If
                If mChkBills = 1 Then
                    strSql = strSql & " and o.ispurchased= 1"
                End If
            End If
            ' The ORDER BY follows the whole statement, so it sorts the combined result in the
            ' union case. The Oracle form names result columns. Other databases receive the
            ' table-qualified form.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql &= " order by AlphaCode,acno,onumber"
            Else
                strSql &= " order by b.AlphaCode,o.acno,onumber"
            End If
            ' For the bills case with numbers 1 to 999 and accounts 100 to 200, this gives "Bills
            ' Purchased operations report  Date Between <start> To <end>, No Between 1 To 999, A/c
            ' No Between 100 To 200". Dates are in dd/MM/yyyy form.
            strBottom = strReportName & " Date Between " & mStartDate.ToString("dd/MM/yyyy") & _
                " To " & mEndDate.ToString("dd/MM/yyyy") & ", No Between " & mStartOCCNumber & _
                " To " & mEndOCCNumber & ", A/c No Between " & mStartAcNo & " To " & mEndAcNo
            dt = OpenDataTable(strSql, "", True)

            ' The query is logged only after it has run, so a failing query reaches the outer
            ' handler unlogged.
            AddToLog("GetOCCOperations", strSql)
            If dt.Rows.Count <= 0 Then
                blndata = False
                ' With no rows there is no document for the caller to release, so the template is
                ' released here before returning Nothing.
                objReport.m_Report.Close()
                objReport.m_Report.Dispose()
                Return Nothing
            End If
            ' Any failure inside this block closes the report and is passed on to the caller.
            Try
                With objReport.m_Report
                    ' The data table is bound before the text objects are filled. The text objects
                    ' are found by the names the template gives them.
                    .Database.Tables(0).SetDataSource(dt)
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    Dim obj As CrystalDecisions.CrystalReports.Engine.TextObject
                    obj = CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    ' The footer shows the local clock at generation time in the form dd/MM/yyyy -
                    ' HH:mm.
                    obj.Text = "System Date " & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                    ' This shows who produced the report, for example "teller1/7" for user teller1
                    ' at terminal 7.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                        userid & "/" & terminalid
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBottom
                    ' Formula field 4 is found by position, so reordering formulas in the template
                    ' would change which one receives the code. The Int16 is widened and then
                    ' turned to text, so 12310 becomes "12310".
                    .DataDefinition.FormulaFields(4).Text = CStr(CInt(mOccObc))
                End With
            Catch ex As Exception
                objReport.m_Report.Close()
                objReport.m_Report.Dispose()
                Throw
            End Try
            ' blndata turns True only once binding and text filling have succeeded.
            blndata = True
            ' The caller now owns the open document and is the one to close and dispose it.
            Return objReport.m_Report
        Catch ex As Exception
            ' Failures rethrown from the inner block also land here, so every exception leaves
            ' through LANVOVEXError with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetOCCOperations", g_modName, True)
        End Try
    End Function

#End Region

End Class
