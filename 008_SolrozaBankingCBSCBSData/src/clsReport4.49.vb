Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' This function returns report document of term deposits for the given account types and account numbers.
    ''' </summary>
    ''' <param name="blnData">This parameter is used as OBJECT of boolean</param>
    ''' <param name="ActypeFrom">This parameter is used as short Actypefrom</param>
    ''' <param name="ActypeTo">This parameter is used as short AcType</param>
    ''' <param name="accountFrom">This parameter is used as double Account No. From</param>
    ''' <param name="accountTo">This parameter is used as double Account No. To </param>
    ''' <param name="strTitle">This parameter is used as string for report title.</param>
    ''' <returns>This function will return REPORT OBJECT by passing following parameters.</returns>
    ''' <remarks>AccType, Account No. From, Account No. To</remarks>
    Public Function TDFallBack(ByRef blnData As Boolean, _
                                 ByVal ActypeFrom As Short, ByVal ActypeTo As Short, _
            ByVal accountFrom As Double, ByVal accountTo As Double, ByVal strTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String 'Variable of string is declared
        Dim tb1 As DataTable 'Variable of datatable type is declared
        Dim objReplib1 As New clsCallReport 'Object of cal call report class is created
        tb1 = Nothing 'Blank sets to table which is on datatype
        Dim objHeader As Solroza.General.NewHeader
        Try 'try statement is started for error handling
            ' The query is built and run only when report 10203 loads, as editable RTF.
            If objReplib1.GetReport(10203, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.cdxiRtfEditableFormat, True) Then 'function is called from another class with parameters 
                ' Rows with status 9 are left out. Both ranges are inclusive through BETWEEN, so a
                ' From value above the To value returns no rows and ends in blnData = False.
                strQuery = " SELECT ACNO, AT.CODE ACTYPE, AT.ACCOUNTNAME, DEPOSITNUMBER DEPNO, DEPOSITAMOUNT DEPAMT " _
                            + " FROM DEPOSITMASTER DM, ACCOUNTTYPE AT " _
                            + " WHERE DM.SCHEME = AT.CODE " _
                            + " AND STATUS <> 9 " _
                            + " AND SCHEME BETWEEN " & ActypeFrom & " AND " & ActypeTo _
                            & " AND ACNO BETWEEN " & accountFrom & " AND " & accountTo
                tb1 = OpenDataTable(strQuery, "TDFallBack", True) 'Database connection is opened with table1 value and table name
            End If 'if end

            AddToLog("TDFallBack", strQuery) 'procedure is called with parameters
            ' An empty result sets blnData to False and leaves the function with no report, so the
            ' caller gets Nothing. Otherwise blnData keeps the value the caller passed in.
            If tb1 Is Nothing OrElse tb1.Rows.Count = 0 Then 'accounting condition
                blnData = False 'values is set to boolean value
                Exit Function 'function is exited
            End If 'if end
            ' The client name for the header is read through NewHeader from the application's base
            ' directory.
            objHeader = New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.PBcbs, System.AppDomain.CurrentDomain.BaseDirectory)
            ' The object names "PageHeaderArea1", "txtBank" and "txtRepSubTitle" must match the
            ' names in the report template.
            CType(objReplib1.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = objHeader.ClientName1 'values are assigned 
            CType(objReplib1.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle 'values are assigned
            ' The column aliases ACNO, ACTYPE, ACCOUNTNAME, DEPNO and DEPAMT are the names the
            ' report's first table is bound to.
            objReplib1.m_Report.Database.Tables(0).SetDataSource(tb1) 'values are assigned 
            TDFallBack = objReplib1.m_Report
        Catch ex As Exception 'exception
            ' The wrapped exception is rethrown, so the caller gets no report and blnData stays
            ' unchanged.
            Throw LANVOVEXError(ex, "GetFreezeAccounts", g_modName, True)
        Finally 'finally blocks used for clearing object items
            ' Finally runs on Exit Function as well as on an error.
            tb1 = Nothing 'Blank values are initialized
            objHeader = Nothing
            If TDFallBack Is Nothing Then ReleaseReport(objReplib1)
        End Try 'try end
    End Function 'function end
    ''' <summary>
    ''' This function returns report document of security and insurance details of limit accounts.
    ''' </summary>
    ''' <param name="blnData">This parameter is used as OBJECT of boolean</param>
    ''' <param name="ActypeFrom">This parameter is used as short ActypeFrom</param>
    ''' <param name="ActypeTo">This parameter is used as short ActypeTo</param>
    ''' <param name="accountFrom">This parameter is used as double Account No. From</param>
    ''' <param name="accountTo">This parameter is used as double Account No. To </param>
    ''' <param name="LimitNoFrom">This parameter is used as short Limit no. From</param>
    ''' <param name="LimitNoTo">This parameter is used as short Limit no.To </param>
    ''' <param name="Terminalid">This parameter is used as Integer of terminal id</param>
    ''' <param name="UserId">This parameter is used as String of user id.</param>
    ''' <param name="strTitle">This parameter is used as string for report title.</param>
    ''' <returns>This function will return REPORT OBJECT by passing following parameters.</returns>
    ''' <remarks>AccType, Account No. From, Account No. To, Limit No. From, Limit No. To, user id , Terminal Id</remarks>
    Public Function SecurityInsurance(ByRef blnData As Boolean, _
                                 ByVal ActypeFrom As Short, ByVal ActypeTo As Short, _
              ByVal accountFrom As Double, ByVal accountTo As Double, ByVal LimitNoFrom As Short, _
              ByVal LimitNoTo As Short, ByVal UserId As String, ByVal Terminalid As Integer, ByVal strTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String 'Variable of string is declared here
        Dim tb1 As DataTable 'Variable of datatable type is declared here
        Dim objReplib1 As New clsCallReport 'Object of class is initialized
        tb1 = Nothing 'Table set to NULL
        Dim objHeader As Solroza.General.NewHeader
        Dim strCheck As String = ""
        Dim obj As System.Globalization.CultureInfo
        ' The UI culture name, such as "en-US", picks the language of the security nature
        ' descriptions.
        obj = System.Threading.Thread.CurrentThread.CurrentUICulture
        strCheck = obj.TextInfo.CultureName
        Try 'Try block is started for error handling
            ' Report 10204 is loaded as editable RTF, and the query runs only if it loads.
            If objReplib1.GetReport(10204, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.cdxiRtfEditableFormat, True) Then 'if the condition 
                ' The left joins keep limits that have no matching security nature and securities
                ' that have no insurance record. For such rows the insurance amount comes back as
                ' 0 through the null function. Only security rows with field number 1 are listed.
                strQuery = " SELECT AT.ACCOUNTNAME ACTYPE, SD.ACNO, A.NAME, SD.LIMITNUMBER,SERIALNUMBER, " _
                             & " LA.AMOUNT LIMITAMOUNT, " _
                             & " LA.STOCKVALUE SECURITYVALUE, " _
                             & " SECURITYNATURE.DESCR SECURITYNATURE, " _
                             & " ID.INSURANCEDATE, ID.POLICYNO, " _
                             & " ID.RENEWALDATE, INSURANCEAMOUNT ,ID.InsuranceDate," & GetIsNullForSQL() & "(ID.InsuranceAmount,0) " _
                             & " FROM LIMITACCOUNT LA left outer join " & GetSubQueryForLang("SECURITYNATURE", strCheck) & " " _
                             & " on LA.SECURITYCODE = SECURITYNATURE.CODE ,ACCOUNTS A,ACCOUNTTYPE AT, " _
                             & " SECURITYDATA SD" _
                             & " left outer join  INSURANCEDETAILS ID on SD.ACNO = ID.ACNO " _
                             & " AND SD.LIMITNUMBER = ID.LIMITNUMBER " _
                             & " AND SD.SERIALNUMBER = ID.SECURITYSRNO " _
                             & " WHERE LA.ACNO = SD.ACNO " _
                             & " AND LA.LIMITNUMBER = SD.LIMITNUMBER " _
                             & " AND SD.FIELDNUMBER = 1 " _
                             & " AND LA.ACNO = A.ACNO " _
                             & " AND A.ACTYPE = AT.CODE " _
                             & " AND A.STATUS <> 9 " _
                             & " AND A.ACTYPE BETWEEN " & ActypeFrom & " AND " & ActypeTo _
                             & " AND SD.ACNO BETWEEN " & accountFrom & " AND " & accountTo _
                             & " AND SD.LIMITNUMBER BETWEEN " & LimitNoFrom & " AND " & LimitNoTo

                tb1 = OpenDataTable(strQuery, "SecurityInsurance", True) 'open the database connection and pull up data
            End If 'if the condition end
            'procedure is called here with parameters
            AddToLog("SecurityInsurance", strQuery)
            ' An empty result sets blnData to False and returns Nothing. Otherwise blnData keeps
            ' the caller's value.
            If tb1 Is Nothing OrElse tb1.Rows.Count = 0 Then 'accounting condition
                blnData = False 'set the value 
                Exit Function 'function is exited here
            End If 'if end
            objHeader = New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.PBcbs, System.AppDomain.CurrentDomain.BaseDirectory)
            ' The names "Area2", "txtBankName", "txtRepTitle", "txtSystemDate" and "txtUser" must
            ' match the names in the report template.
            CType(objReplib1.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = objHeader.ClientName1 'values assigned
            CType(objReplib1.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle 'values assigned
            ' The time uses the 24-hour HH:mm form. MMM gives the month abbreviation of the
            ' current culture.
            CType(objReplib1.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm") 'values assigned
            ' This prints as "User Id/Terminal Id: " followed by the user id, a slash and the
            ' terminal number.
            CType(objReplib1.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id/Terminal Id: " & UserId & "/" & Terminalid 'values assigned
            objReplib1.m_Report.Database.Tables(0).SetDataSource(tb1) 'data source is set here
            SecurityInsurance = objReplib1.m_Report 'value assigned
            Return SecurityInsurance
        Catch ex As Exception 'exception handling
            Throw LANVOVEXError(ex, "SecurityInsurance", g_modName, True) 'error function is called here
        Finally 'finally block
            tb1 = Nothing 'table set to NULL
            objHeader = Nothing
            If SecurityInsurance Is Nothing Then ReleaseReport(objReplib1)
        End Try 'try block end here
    End Function 'function end here

    ''' <summary>
    ''' Releases the document of a report that is not handed back: Dispose runs even if Close fails,
    ''' and m_Report is cleared so the disposed document is not handed out again.
    ''' </summary>
    Private Sub ReleaseReport(ByVal objReport As clsCallReport)
        If objReport.m_Report Is Nothing Then Exit Sub
        Try
            objReport.m_Report.Close()
        Catch ex As Exception

        End Try
        objReport.m_Report.Dispose()
        objReport.m_Report = Nothing
    End Sub

    ''' <summary>
    ''' mintExceptionRep 11 gives inward cheque returns and any other value gives outward returns.
    ''' blndata becomes True only on success. If the report template cannot be loaded, the function
    ''' returns Nothing and leaves blndata as passed. For a branch other than head office, mToBrCode
    ''' must be given, because with the default 0 the range mBranchCode to 0 holds no positive
    ''' branch code.
    ''' </summary>
    Public Function GetInWardReturn(ByRef blndata As Boolean, ByVal mintExceptionRep As Short, _
                                   ByVal mvrReportFor As Object, ByVal mWorkingDate As Object, _
                                   ByVal mCityCode As Integer, ByVal mBranchCode As Integer, _
                                   ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mToBrCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objReplib1 As New clsCallReport 'object of class is created 
        Dim strSqlCmd As String 'variable of string is declared
        Dim tblInward As New DataTable 'datatable type variable is intialized with New
        Dim sql1 As New clsSqlServer 'object of other class in initialized here
        Dim strTrnTable As String 'variable declared

        Try 'Try block is started for error handling
            ' The working day's transactions are read from dailytransactions, and any other date
            ' is read from the monthly table named by GetTrnMonthTableName.
            strTrnTable = "dailytransactions" 'value is assigned

            If CDate(mvrReportFor) <> mWorkingDate Then 'check the condition
                strTrnTable = GetTrnMonthTableName(CDate(mvrReportFor), True) 'call function in case condition is true
            End If 'condition end
            Dim strCheck As String = ""
            Dim obj As System.Globalization.CultureInfo
            obj = System.Threading.Thread.CurrentThread.CurrentUICulture
            strCheck = obj.TextInfo.CultureName
            ' Report 120 in plain RTF serves both the inward and the outward layouts.
            If objReplib1.GetReport(120, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.cdxiRtfFormat, True) Then

                If mintExceptionRep = 11 Then
                    ' Each reasonN column looks up the reason text in the UI language first and
                    ' falls back to the EN-US text when none exists for that language. Account
                    ' types above 2 match on code alone, while types 2 and below must also match
                    ' the transaction currency. Only authorised rows with status 1 on the report
                    ' date are taken.
                    strSqlCmd = " select t.branchcode,t.auto,t.vouchernumber, t.acno as tacno,ac.name,t.amount,tc.returncharges as returncharges, " _
                    & " t.chequenumber,t.particulars,op.alphacode as opr ,sp.alphacode as spr, " _
                    & " (select z.name from clearingbanks z where z.code = tc.bankcode " _
                    & " and citycode =  bm.citycode ) as bank, " _
                    & " " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason1 = code and UPPER(Langid) = '" & strCheck.ToUpper & "' ),(select reasonhead from returnreason where tc.reason1 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc, " _
                    & " " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason2 = code and UPPER(Langid) = '" & strCheck.ToUpper & "' ),(select reasonhead from returnreason where tc.reason2 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc2, " _
                    & " " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason3 = code and UPPER(Langid) = '" & strCheck.ToUpper & "' ),(select reasonhead from returnreason where tc.reason3 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc3, " _
                    & " " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason4 = code and UPPER(Langid) = '" & strCheck.ToUpper & "' ),(select reasonhead from returnreason where tc.reason4 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc4, " _
                    & " " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason5 = code and UPPER(Langid) = '" & strCheck.ToUpper & "' ),(select reasonhead from returnreason where tc.reason5 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc5, " _
                    & " tc.clgbranchcode, " _
                    & " (select z.name from clearingbranches z  where z.code = tc.clgbranchcode and z.bankcode = tc.bankcode " _
                    & " and z.citycode =  bm.citycode )as clrbname,at.ALphaCode,at.code,t.CurrencyCode ,am.ClearBalance,tc.reason1 as ReasonCode,tc.BankCode,am.PendingClg,c.ResPhone1 " _
                    & " ,tc.ClearBalance as Clearbal " _
                    & " from " & strTrnTable & " t inner join accounts ac on t.acno = ac.acno " _
                    & " left outer join AccountMaster am on am.acno=ac.acno " _
                    & " and t.acno=am.acno  " _
                    & " left outer join Customer c on c.code=ac.CustomerNumber  " _
                    & " ,inwardreturn tc,Accounttype at,users op,users sp , branchmaster bm " _
                    & " Where at.code = ac.Actype  " _
                    & " and t.acno = tc.acno And t.Auto = tc.dailyauto " _
                    & " and bm.code = tc.branchcode" _
                    & " and UPPER(ac.CurrencyCode) = UPPER(at.CurrencyCode)" _
                    & " And ((t.actype=at.code and t.actype>2) or (t.actype=at.code and t.actype<=2" _
                    & " and UPPER(t.currencycode)=UPPER(at.currencycode)))  " _
                    & " and t.branchcode = tc.branchcode and t.trndate= tc.trndate " _
                    & " and t.operator=op.code and t.supervisor=sp.code " _
                    & " and t.authorised = 1 and " & GetIsNullForSQL() & "(t.status,0) = 1 and t.trndate = '" & GetDateStringForSQL(CDate(mvrReportFor), False) & "'  "

                    ' Head office sees every branch, and other branches are limited to the
                    ' inclusive range mBranchCode to mToBrCode.
                    If mBranchCode <> HOBRANCHCODE Then
                        strSqlCmd = strSqlCmd & " and t.branchcode between  " & mBranchCode & " and  " & mToBrCode & ""
                    End If
                    ' ORDER BY has to be the last clause, so it is appended only after the
                    ' optional branch filter.
                    strSqlCmd = strSqlCmd & " and t.type = 2 order by t.branchcode,t.acno,t.auto"

                    ' A failure while setting the title is swallowed so the report can still be
                    ' produced.
                    Try
                        CType(objReplib1.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inward clearing cheques return Taken As On date " & CDate(mvrReportFor).ToString("dd/MMM/yyyy")
                    Catch ex As Exception

                    End Try

                Else

                    ' Oracle takes a single name with rownum < 2 and the other database with top
                    ' 1, because several rows can match. Only the Oracle form compares currency
                    ' codes through UPPER.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' The derived table r takes every EN-US reason and uses the text in the UI
                        ' language when one exists, so each code yields one row and a missing
                        ' translation falls back to English. Only reason1 is shown, and columns
                        ' rerurndisc2 to rerurndisc5 are blank so the outward rows fit the same
                        ' columns as the inward layout.
                        strSqlCmd = "select t.branchcode,t.status,t.auto,t.vouchernumber,t.acno as tacno,ac.name,t.amount,t.returncharges as returncharges," _
                                 & " t.chequeno as chequenumber,t.particulars,op.alphacode as opr ,sp.alphacode as spr, " _
                                 & " (select z.name  from clearingbanks z, branchmaster y where z.citycode =y.citycode " _
                                 & " and z.code = t.bankcode and y.code = t.branchcode and rownum < 2)as bank, " _
                                 & " r.reasonhead as rerurndisc,'' as rerurndisc2,'' as rerurndisc3, " _
                                 & " '' as rerurndisc4,'' as rerurndisc5,t.clgbranchcode, " _
                                 & " (select z.name from clearingbranches z, branchmaster y where z.code = t.clgbranchcode and z.bankcode = t.bankcode and z.citycode = y.citycode and y.code = t.branchcode and rownum < 2) as clrbname,at.AlphaCode,at.CurrencyCode,t.ChequeDate,t.TrnDate " _
                                 & " from outwardreturn t LEFT OUTER JOIN (SELECT a.Code as Code," _
                                 & GetIsNullForSQL() & "(b.reasonhead,a.reasonhead) AS reasonhead" _
                                 & ",a.langid FROM returnreason a LEFT OUTER JOIN returnreason b " _
                                 & "ON a.Code=b.Code AND UPPER(b.LangID)='" & strCheck.ToUpper & "' " _
                                 & "WHERE UPPER(a.LangID)='EN-US') r ON t.reason1=r.code " _
                                 & " ,accounts ac,Accounttype at, " _
                                 & " users op,users sp where t.acno = ac.acno" _
                                 & " and UPPER(ac.CurrencyCode) = UPPER(at.CurrencyCode)" _
                                 & " and at.code = ac.actype and t.operator=op.code and t.supervisor=sp.code " _
                                 & " and (t.status = 0 or t.status is null) " _
                                 & " and t.trndate = '" & GetDateStringForSQL(CDate(mvrReportFor), False) & "' "
                    Else
                        strSqlCmd = "select t.branchcode,t.status,t.auto,t.vouchernumber,t.acno as tacno,ac.name,t.amount,t.returncharges as returncharges," _
                                 & " t.chequeno as chequenumber,t.particulars,op.alphacode as opr ,sp.alphacode as spr, " _
                                 & " (select top 1 z.name  from clearingbanks z, branchmaster y where z.citycode =y.citycode " _
                                 & " and z.code = t.bankcode and y.code = t.branchcode)as bank, " _
                                 & " r.reasonhead as rerurndisc,'' as rerurndisc2,'' as rerurndisc3, " _
                                 & " '' as rerurndisc4,'' as rerurndisc5,t.clgbranchcode, " _
                                 & " (select top 1 z.name from clearingbranches z, branchmaster y where z.code = t.clgbranchcode and z.bankcode = t.bankcode and z.citycode = y.citycode and y.code = t.branchcode)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,t.ChequeDate,t.TrnDate " _
                                 & " from outwardreturn t LEFT OUTER JOIN (SELECT a.Code as Code," _
                                 & GetIsNullForSQL() & "(b.reasonhead,a.reasonhead) AS reasonhead" _
                                 & ",a.langid FROM returnreason a LEFT OUTER JOIN returnreason b " _
                                 & "ON a.Code=b.Code AND UPPER(b.LangID)='" & strCheck.ToUpper & "' " _
                                 & "WHERE UPPER(a.LangID)='EN-US') r ON t.reason1=r.code " _
                                 & " ,accounts ac,Accounttype at, " _
                                 & " users op,users sp where t.acno = ac.acno" _
                                 & " and ac.CurrencyCode = at.CurrencyCode " _
                                 & " and at.code = ac.actype and t.operator=op.code and t.supervisor=sp.code " _
                                 & " and (t.status = 0 or t.status is null) " _
                                 & " and t.trndate = '" & GetDateStringForSQL(CDate(mvrReportFor), False) & "' "
                    End If

                    If mBranchCode <> HOBRANCHCODE Then
                        strSqlCmd = strSqlCmd & " and t.branchcode between  " & mBranchCode & " and  " & mToBrCode
                    End If
                    strSqlCmd = strSqlCmd & " order by t.branchcode, t.acno, t.auto"

                    Try
                        CType(objReplib1.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Outward clearing cheques return Taken As On date " & CDate(mvrReportFor).ToString("dd/MMM/yyyy")
                    Catch ex As Exception

                    End Try
                End If
            Else
                GetInWardReturn = Nothing
                Exit Function 'function end
            End If 'if end

            AddToLog("GetInWardReturn", strSqlCmd)
            tblInward = OpenDataTable(strSqlCmd, "", True) 'open the database connection here
            ' No rows sets blndata to False, and the Finally block then closes and disposes the
            ' report.
            If tblInward.Rows.Count <= 0 Then 'accounting condition is given here
                blndata = False 'set the value
                GetInWardReturn = Nothing
                Exit Function 'function is exited here
            End If 'if end
            ' The data is bound before the header texts are set, and the header texts sit in a Try
            ' so that a missing text object does not stop the report.
            objReplib1.m_Report.Database.Tables(0).SetDataSource(tblInward) 'data source is set here
            Try
                CType(objReplib1.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader 'field text is set here
                CType(objReplib1.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm") 'field text is set here
                CType(objReplib1.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid 'field text is set here
            Catch ex As Exception

            End Try
            ' The Finally block keeps the report only once it is the return value.
            blndata = True 'set the value here
            GetInWardReturn = objReplib1.m_Report
        Catch ex As Exception 'exception handling is done here
            Throw LANVOVEXError(ex, "GetInWardReturn", g_modName, True) 'error log function is called here
        Finally 'finally block
            ' An unset return value here means either the result was empty or an exception struck
            ' before success (blndata is only False on those paths), so the report document is
            ' released rather than left open. Close sits in its own Try so that Dispose still runs
            ' if Close fails, and m_Report is cleared so the disposed document is not handed out again.
            If GetInWardReturn Is Nothing Then
                If Not objReplib1.m_Report Is Nothing Then
                    Try 'try block is started for error handling
                        objReplib1.m_Report.Close() 'report close
                    Catch ex As Exception 'exception

                    End Try
                    objReplib1.m_Report.Dispose() 'report disposed
                    objReplib1.m_Report = Nothing 'report set to nothing
                End If
            End If
        End Try 'try end
    End Function 'function end
End Class
