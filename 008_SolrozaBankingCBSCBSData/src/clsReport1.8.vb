' Builds the signature and photo coverage report for a range of customer numbers as a Crystal
' report. It turns the filter flags into SQL fragments and a caption, writes the matching account
' rows into a timestamp-named temporary table, and reads that table back. In summary mode it also
' groups the same table by branch and by account type for two subreports. It then shows or hides
' report sections for the chosen mode and sets the header text. The Finally block drops the
' temporary table on every path, including an early return or an error.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Configuration

Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Signature Report"

    ''' <summary>
    ''' Returns the loaded report, or Nothing when no rows match. In that case blnDataChk is False
    ''' and the function leaves before any value is assigned. blnDataChk is also True when the
    ''' report file fails to load. Customer numbers come in as Double and are joined straight into
    ''' the SQL text.
    ''' </summary>
    Public Function GetNEWSignature(ByRef blnDataChk As Boolean, ByVal mStartCust As Double, ByVal mEndCust As Double, ByVal MisPhoto As Boolean, ByVal MisSign As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, ByVal Accust As Integer, Optional ByVal pFAcType As Integer = 0, Optional ByVal pTAcType As Integer = 0, Optional ByVal pForSummary As Boolean = False) As ReportDocument
        Dim mStrSQL As String = ""
        Dim clsr As New clsCallReport
        Dim m_DatSet As New DataTable
        Dim mCondition1 As String = ""
        Dim mstrSign As String = "" ''Variable to store Signature data
        Dim mstrCaption As String = "" ''Variable to store the type of report
        Dim mCondition As String
        Dim mCondition2 As String
        Dim mdatSetSignSummary As DataTable
        Dim mdatSetsignByGroup As DataTable
        Dim strTmpTableName As String = ""

        Try
            ' Each later check overwrites the filter set by the one before it, so when both flags
            ' are set only the combined filter applies. For example, MisSign alone gives "and
            ' cs.sign is null", and both flags give "photo is null and Sign is null".
            mstrCaption = "  For All "
            If MisSign Then
                mCondition1 = " and cs.sign is null"
                mstrCaption = "  Without Signature  "
            End If
            If MisPhoto Then
                mCondition1 = " and cs.Photo is null "
                mstrCaption = "  WithOut Photo "
            End If
            If MisSign And MisPhoto Then
                mCondition1 = " and cs.photo is null and cs.Sign is null"
                mstrCaption = " WithOut Photo and Without Sign"
            End If

            ' Only the head-office branch code sees every branch. Any other branch adds a branch
            ' filter and appends "For Branch n" to the caption.
            If mBranchCode <> HOBRANCHCODE Then
                mCondition = " and a.branchcode=" & mBranchCode & " "
                mstrCaption = mstrCaption & " For Branch " & mBranchCode
            End If

            ' Accust = 1 keeps only customers whose guardian customer number is null or 0.
            If Accust = 1 Then
                mCondition = mCondition & " and " & GetIsNullForSQL() & "(c.guardiancustno,0)=0 "
            End If

            ' Both bounds must be non-zero, otherwise no account-type filter is applied. The
            ' fragment ends in " and " because it is spliced in right after "where". For example,
            ' 10 and 20 give "a.AcType between 10 and 20 and".
            If pFAcType <> 0 And pTAcType <> 0 Then
                mCondition2 = " a.AcType between " & pFAcType & " and " & pTAcType & " and "
                mstrCaption = mstrCaption & " For A/c Type between " & pFAcType & " and " & pTAcType
            End If

            ' The time stamp in the name keeps calls made at different seconds from sharing a
            ' table. On the non-Oracle path the "#" prefix makes it a session temporary table.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then ''For Oracle
                strTmpTableName = "tmpSign" & Now.ToString("ssmmhhddYYYY")
            Else
                strTmpTableName = "#tmpSign" & Now.ToString("ssmmhhddYYYY")
            End If
            ' Clears any leftover table with the same name, because the SELECT INTO below fails if
            ' the table already exists.
            DropTableExist(strTmpTableName, True)

            ' Report 9080 is loaded into clsr.m_Report. If loading fails, every query and binding
            ' is skipped, and the report object is returned as it stands.
            If clsr.GetReport(9080, EnumClass.RptFileTypeEnum.FileCrystal, True) = True Then
                ' Appending "" turns a missing app setting into an empty string, so ToUpper cannot
                ' fail on Nothing. This branch covers bank nature 11 or one configured short name.
                If getBankNature() = 11 OrElse
                    (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SSBL" Then
                    ' First part of a three-part UNION ALL: accounts whose customer has a row in
                    ' customersignatures, with photo and sign shown as Yes or No. Base type 6 is
                    ' excluded here, while the other branch also excludes types 3 and 4.
                    mStrSQL = " select a.acno,c.code as CustomerNumber,c.name,case when cs.Photo is null then 'No' else 'Yes' end as photo, " _
                & " case when cs.sign is null then 'No' else 'Yes' end as Sign ,a.branchcode,a.Actype,at.alphacode "

                    ' INTO goes after the first select list only, and that list defines the
                    ' columns of the table that the whole union fills.
                    If DBType <> Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        mStrSQL = mStrSQL & " into " & strTmpTableName
                    End If
                    mStrSQL = mStrSQL & "  from customer c,customersignatures cs ,accounts a,accounttype at  where " & mCondition2 _
                & "  a.actype =at.code and a.CurrencyCode =at.CurrencyCode and  c.code = cs.custno and   c.basetype not in(6) and " _
                & GetIsNullForSQL() & "(c.status,0)<>9 and  " _
                & GetIsNullForSQL() & "(c.authorised,0)=0  and a.customernumber=c.code and a.customernumber=cs.custno and  " _
                & GetIsNullForSQL() & "(a.status,0) <> 9    " _
                & mCondition & "  and c.code  between " & mStartCust & " and " & mEndCust & "   " & mCondition1 _
                & "   Union All    select  a.acno,c.code as CustomerNumber,c.name,  'No' as photo,'No' as Sign ,a.branchcode,a.Actype,at.alphacode  from customer c,accounts a,accounttype at   where " & mCondition2 _
                & "  a.actype =at.code and a.CurrencyCode =at.CurrencyCode and  a.customernumber=c.code and " _
                & GetIsNullForSQL() & "(a.status,0) <> 9 and  c.code not   in(select custno from customersignatures cs where c.code=cs.custno and a.customernumber=cs.custno)   and a.Acno not   in(select Acno from signatures cs where a.Acno=cs.acno)   and c.basetype not in(6) and   " _
                & GetIsNullForSQL() & "(c.status,0) <> 9 and " _
                & GetIsNullForSQL() & "(c.authorised,0)=0    and c.code  between " & mStartCust & " and " & mEndCust & "    " _
                & mCondition

                    ' Third part: accounts with their own row in signatures, joined by account
                    ' number. The second part above adds 'No'/'No' rows only for accounts that
                    ' appear in neither signature table.
                    mStrSQL = mStrSQL & " union all select a.acno,c.code as CustomerNumber,c.name,case when cs.Photo is null then 'No' else 'Yes' end as photo, " _
                & " case when cs.sign is null then 'No' else 'Yes' end as Sign ,a.branchcode,a.Actype,at.alphacode  from customer c,signatures cs ,accounts a,accounttype at  where " & mCondition2 _
                & "  a.actype =at.code and a.CurrencyCode =at.CurrencyCode and  a.acno=cs.acno and    a.CustomerNumber=c.code and c.basetype not in(6) and " _
                & GetIsNullForSQL() & "(c.status,0)<>9 and  " _
                & GetIsNullForSQL() & "(c.authorised,0)=0  and  " _
                & GetIsNullForSQL() & "(a.status,0) <> 9    " _
                & mCondition & "  and c.code  between " & mStartCust & " and " & mEndCust & "   " & mCondition1
                Else
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then ''For Oracle
                        mStrSQL = mStrSQL & " create table " & strTmpTableName
                    End If
                    ' Two-part union: customer-level signatures, plus customers with no
                    ' customersignatures row, which always show 'No' for both photo and sign.
                    mStrSQL = " select a.acno,c.code as CustomerNumber,c.name,case when cs.Photo is null then 'No' else 'Yes' end as photo, " _
                    & " case when cs.sign is null then 'No' else 'Yes' end as Sign ,a.branchcode,a.Actype,at.alphacode "

                    If DBType <> Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        mStrSQL = mStrSQL & " into " & strTmpTableName
                    End If
                    mStrSQL = mStrSQL & " from customer c,customersignatures cs ,accounts a,accounttype at  where " & mCondition2 _
                   & "  a.actype =at.code and a.CurrencyCode =at.CurrencyCode and  c.code = cs.custno and   c.basetype not in(3,4,6) and " _
                   & GetIsNullForSQL() & "(c.status,0)<>9 and  " _
                   & GetIsNullForSQL() & "(c.authorised,0)=0  and a.customernumber=c.code and a.customernumber=cs.custno and  " _
                   & GetIsNullForSQL() & "(a.status,0) <> 9    " _
                   & mCondition & "  and c.code  between " & mStartCust & " and " & mEndCust & "   " & mCondition1 _
                   & "   Union All    select  a.acno,c.code as CustomerNumber,c.name,  'No' as photo,'No' as Sign ,a.branchcode,a.Actype,at.alphacode  from customer c,accounts a,accounttype at   where " & mCondition2 _
                   & "  a.actype =at.code and a.CurrencyCode =at.CurrencyCode and  a.customernumber=c.code and " _
                   & GetIsNullForSQL() & "(a.status,0) <> 9 and  c.code not   in(select custno from customersignatures cs where c.code=cs.custno and a.customernumber=cs.custno)   and c.basetype not in(3,4,6) and   " _
                   & GetIsNullForSQL() & "(c.status,0) <> 9 and " _
                   & GetIsNullForSQL() & "(c.authorised,0)=0    and c.code  between " & mStartCust & " and " & mEndCust & "    " _
                   & mCondition

                End If
                ' A 180 second timeout is passed because the union scans the customer, account and
                ' signature tables for the whole number range.
                If mStrSQL <> "" Then ExecuteQuery(mStrSQL, False, 180)
                ' Rows are read back ordered by account and branch, and this ordered set feeds the
                ' main report in both modes.
                mStrSQL = "select * from " & strTmpTableName & " order By acno,BranchCode "
                AddToLog("GetNEWSignature", mStrSQL)
                ' The flag is raised only around the reads and is cleared in Finally, so it does
                ' not stay set after an error.
                blnUseSignServer = True
                m_DatSet = OpenDataTable(mStrSQL, "", False)
                ' With no rows the function exits here. Finally still drops the temporary table.
                If m_DatSet.Rows.Count = 0 Then
                    blnDataChk = False
                    Exit Function
                End If

                ' The counts differ in kind. TotalCust and TotalAc count distinct values, while
                ' the photo and sign sums count rows. For example, one customer with two accounts
                ' and a photo gives TotalCust 1, TotalAc 2, WithPhoto 2.
                If pForSummary Then
                    mStrSQL = " select branchcode,count(distinct customernumber) as TotalCust,count(distinct Acno) as TotalAc" _
                    & ",sum(case photo when 'No' then 1 else 0 end) as NoPhoto " _
                    & ",sum(case photo when 'Yes' then 1 else 0 end) as WithPhoto" _
                    & ", sum(case Sign when 'No' then 1 else 0 end) as NoSign " _
                    & ",sum(case Sign when 'Yes' then 1 else 0 end) as WithSign  from " _
                    & strTmpTableName & " group by branchcode order by branchcode "
                    mdatSetsignByGroup = OpenDataTable(mStrSQL, "", False)

                    ' Same counts as the branch query, grouped by account type code and alpha
                    ' code, and ordered by account type.
                    mStrSQL = "select Alphacode,Actype,count(distinct customernumber) as TotalCust," _
                    & "count(distinct Acno) as TotalAc" _
                    & ",sum(case photo when 'No' then 1 else 0 end) as NoPhoto " _
                    & ", sum(case photo when 'Yes' then 1 else 0 end) as WithPhoto" _
                    & ",  sum(case Sign when 'No' then 1 else 0 end) as NoSign " _
                    & ",sum(case Sign when 'Yes' then 1 else 0 end) as WithSign " _
                    & " from " & strTmpTableName & " " _
                    & " group by Alphacode,Actype order by Actype"
                    mdatSetSignSummary = OpenDataTable(mStrSQL, "", False)

                    ' The subreports are looked up by file name, so renaming them inside the .rpt
                    ' file breaks these lines.
                    clsr.m_Report.Database.Tables(0).SetDataSource(m_DatSet) ''select * from temp Result

                    clsr.m_Report.Subreports("SignatureSub1.rpt").Database.Tables(0).SetDataSource(mdatSetsignByGroup)

                    clsr.m_Report.Subreports("SignatureSub2.rpt").Database.Tables(0).SetDataSource(mdatSetSignSummary)
                    ' Summary mode hides the detail, the group header and one page-header section,
                    ' and switches on report-footer sections 1 and 2.
                    clsr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = True
                    clsr.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                    clsr.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                    clsr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True

                    clsr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(1).SectionFormat.EnableSuppress = False
                    clsr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(2).SectionFormat.EnableSuppress = False

                Else

                    clsr.m_Report.Database.Tables(0).SetDataSource(m_DatSet) ''select * from temp Result

                    ' Detail mode hides the two footer sections that summary mode shows.
                    clsr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(1).SectionFormat.EnableSuppress = True
                    clsr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(2).SectionFormat.EnableSuppress = True
                End If
                ' Errors while setting header text are swallowed, so a report without these text
                ' objects is still returned.
                Try

                    Dim txt1 As TextObject

                    txt1 = clsr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtTitle")

                    ' For example, MisSign with branch 5 and customers 100 to 200 gives "Signature
                    ' Report   Without Signature   For Branch 5 For The Customer From : 100 To
                    ' 200".
                    txt1.Text = "Signature Report " & mstrCaption & " For The Customer From : " & mStartCust & " To " & mEndCust

                    txt1 = clsr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBr")
                    txt1.Text = gStrRepHeader

                    txt1 = clsr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser")
                    ' The header shows the user and terminal as "user / terminal".
                    txt1.Text = UserID & " / " & TerminalId

                Catch ex As Exception
                End Try
            End If

            ''------End Report-------------------

            blnDataChk = True
            ' The report is returned through the function name, so the Finally cleanup still runs
            ' after this line.
            GetNEWSignature = clsr.m_Report
        Catch ex As Exception
            ' The error is wrapped with the label "GetSignature" and this module's name before it
            ' is thrown again.
            Throw LANVOVEXError(ex, "GetSignature", g_modName, True)
        Finally
            ' The flag is reset first. The table is then dropped with the call that matches how it
            ' was created, a plain table on Oracle and a session temporary table elsewhere.
            blnUseSignServer = False
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                DropTableExist(strTmpTableName, True)
            Else
                DropTempTableExist(strTmpTableName, True)
            End If
        End Try
    End Function

#End Region

End Class
