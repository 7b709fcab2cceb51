' Builds Crystal Reports documents for loan write-offs, buyer limits and account registers. Each
' report method loads a numbered template through clsCallReport and builds SQL text with the
' filter values written straight into it. It fills a DataTable with OpenDataTable, logs the SQL,
' binds the table to the report's first table and then fills heading text objects. The ByRef
' Boolean tells the caller whether rows were found. The constructors join bank, branch, city and
' state into gStrRepHeader, which each report heading here shows, and getRegister picks one of the
' other report methods from its option codes.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Partial Public Class ClsReport1
    Inherits Solroza.Banking.CBS.CBSData.clsCommon
    'Main variable Definition
    Public gOuterJoin As String
    ''' <summary>
    ''' Created by both full constructors, with its database type set from the base class's
    ''' DBaseName.
    ''' </summary>
    Public SqP As clsSqlParser
    ''' <summary>
    ''' Passed as the module name to basGen.LANVOVEXError when a report method wraps an exception.
    ''' </summary>
    Public g_modName As String
    Private strViewerDetail As String
    Private strError As String = ""
    ''' <summary>
    ''' Heading shared by the reports: bank, branch, city and state joined by ", ", e.g. "Bank,
    ''' Main, Pune, MH".
    ''' </summary>
    Private gStrRepHeader As String
    Private blnUseSignServer As Boolean

    ''' <summary>
    ''' Hands the base class the value of the private flag blnUseSignServer.
    ''' </summary>
    Protected Overrides ReadOnly Property UseSignServer As Boolean
        Get
            Return blnUseSignServer
        End Get
    End Property

    ''' <summary>
    ''' Reads all four heading parts from the CBS NewHeader found in the application's base
    ''' directory. ClientName1 becomes the bank name and ClientName2 the branch name.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, System.AppDomain.CurrentDomain.BaseDirectory)
        Me.gBankName = objNewHeader.ClientName1
        Me.gBranchState = objNewHeader.State
        Me.gBranchCity = objNewHeader.City
        Me.gBranchName = objNewHeader.ClientName2
        Me.gStrRepHeader = Me.gBankName & ", " & Me.gBranchName & ", " & Me.gBranchCity & ", " & Me.gBranchState
        ' Drops the header object once its values have been copied into the fields.
        objNewHeader = Nothing
    End Sub
    ''' <summary>
    ''' Uses the header-file constructor and does not use the reporting server.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub
    ''' <summary>
    ''' Only the bank name comes from the header file; branch, city and state come from the caller,
    ''' so the same bank can head reports for different branches.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, System.AppDomain.CurrentDomain.BaseDirectory)
        Me.gBankName = objNewHeader.ClientName1
        Me.gBranchState = strBranchState
        Me.gBranchCity = strBranchCity
        Me.gBranchName = strBranchName
        Me.gStrRepHeader = Me.gBankName & ", " & Me.gBranchName & ", " & Me.gBranchCity & ", " & Me.gBranchState
        objNewHeader = Nothing
    End Sub
    ''' <summary>
    ''' Same as the four-argument constructor, without the reporting server.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        Me.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub



    ''' <summary>
    ''' Builds the write-off memo (template 9060) for one account on one transaction date. It
    ''' returns Nothing with blndata False when the template can't be loaded or no row matches.
    ''' </summary>
    Public Function GetWrittenOff(ByRef blndata As Boolean, ByVal acno As Long, _
                ByVal trndate As Date, ByVal gBankName1 As String, _
                ByVal gBranchName1 As String, ByVal gBranchCity1 As String, ByVal gBranchState1 As String, _
                ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim objCRpt As New clsCallReport
        Dim objDT As New DataTable
        Dim StrSQL As String
        Try

            If objCRpt.GetReport(9060, EnumClass.RptFileTypeEnum.crptFileCrystalReport, True) = False Then
                blndata = False
                GetWrittenOff = Nothing
                Exit Function
            End If
            ' Joins the write-off rows to the account name and loan details by account number.
            ' Loan principle is aliased loanprinciple so it doesn't clash with the write-off's own
            ' principle column.
            StrSQL = "select trn.trndate,trn.branchcode," & _
                    "trn.acno,trn.amount,trn.charges,trn.interest,trn.principle," & _
                    "trn.memodetails, acc.name,loan.principle as loanprinciple from trnwrittenoff trn, accounts acc,loandetails loan " & _
                    "where trn.acno = acc.acno " & _
                    "And acc.acno = loan.acno and trn.acno = " & acno
            ' The date text from GetDateStringForSQL goes inside quotes, so the stored trndate
            ' must equal it exactly for a row to match.
            StrSQL += " and trn.trndate = '" & Me.GetDateStringForSQL(trndate, False) & "'"

            ' The SQL is logged only after the query returns. If OpenDataTable throws, control
            ' jumps to the Catch and nothing is logged.
            objDT = Me.OpenDataTable(StrSQL, "", True)
            Me.AddToLog("GetWrittenOff", StrSQL)
            If objDT.Rows.Count <= 0 Then
                blndata = False
                GetWrittenOff = Nothing
                Exit Function
            End If

            ' The template's first table takes the whole DataTable, so its fields must match the
            ' selected column names.
            objCRpt.m_Report.Database.Tables(0).SetDataSource(objDT)

            With objCRpt.m_Report.ReportDefinition
                ' If a text object is missing from the template, the error is swallowed and the
                ' report is still returned with that heading left as designed.
                Try
                    CType(.ReportObjects("txtBkName"), TextObject).Text = Me.gStrRepHeader
                    ' The working date is joined using VB's default Date-to-String conversion, so
                    ' its format follows the current culture.
                    CType(.ReportObjects("txtRepTitle"), TextObject).Text = "Written Off Memo As On Date : " & workingdate
                    CType(.ReportObjects("txtUserId"), TextObject).Text = "User Id/Terminal Id : " & userid & "/" & terminalid
                Catch ex As Exception
                End Try
            End With
            blndata = True
            GetWrittenOff = objCRpt.m_Report

        Catch ex As Exception
            ' Every unexpected error is wrapped with the method and module name and thrown again;
            ' blndata may then be left unset.
            Throw basGen.LANVOVEXError(ex, "GetWrittenOff", Me.g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists write-offs (template 9201) for an inclusive account range and an inclusive date range.
    ''' Rows with status 9 or not authorised (authorised&lt;&gt;1) are skipped, and the rest are
    ''' ordered by transaction date.
    ''' </summary>
    Public Function GetWrittenOffAcPeriodwise(ByRef blndata As Boolean, ByVal pFromDate As Date, _
                    ByVal pToDate As Date, ByVal pFromAcNo As Long, ByVal pToNo As Long, _
                    ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim objCRpt As New clsCallReport
        Dim objDT As New DataTable
        Dim StrSQL As String
        Try

            If objCRpt.GetReport(9201, EnumClass.RptFileTypeEnum.crptFileCrystalReport, True) = False Then
                blndata = False
                GetWrittenOffAcPeriodwise = Nothing
                Exit Function
            End If

            ' The two queries give the same columns but use each database's null function and
            ' subquery style.
            If (Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE) Then

                ' On Oracle, LastBalance is the opening balance in balances on the write-off date.
                ' Failing that, it is the balance on the earliest later date, and failing that,
                ' the account's own opening balance.
                StrSQL = "select a.CustomerNumber,a.Name,a.AcNo,a.actype,at.AlphaCode,at.CurrencyCode,t.trndate,   NVL((select Openingbalance from balances " & _
                        "where acno=t.acno and trndate =t.trndate),    NVL((Select Openingbalance from balances b1 where acno=t.acno and " & _
                        "trndate = (Select Min(Trndate) From Balances b2 where b1.acno = b2.acno and trndate >t.trndate)) ,    a.Openingbalance )) LastBalance,  NVL(t.amount,0) amount,NVL(t.charges,0) charges,NVL(t.Interest,0) Interest, " & _
                        "NVL(t.Principle,0) Principle,t.Particulars, t.Memodetails  from trnwrittenoff t,accounttype at,accounts a  " & _
                        "where t.acno=a.acno and a.actype=at.code and a.currencycode=at.currencycode  and t.status<>9 and t.authorised=1  " & _
                        "and t.acno between " & pFromAcNo & " and " & pToNo & " and t.trndate between '" & Me.GetDateStringForSQL(pFromDate, False) & _
                        "' and '" & Me.GetDateStringForSQL(pToDate, False) & "'  Order by t.trndate"
            Else

                ' Elsewhere, LastBalance takes the latest balances row on or before the write-off
                ' date (top 1 by date descending). Failing that, it takes the earliest later row,
                ' and then Accounts.Openingbalance. This differs from the Oracle branch, which
                ' needs an exact date match.
                StrSQL = "select a.CustomerNumber,a.Name,a.AcNo,a.actype,at.AlphaCode,at.CurrencyCode,t.trndate, LastBalance= " & _
                        "  IsNull((select top 1 Openingbalance from balances " & _
                        "where acno=t.acno and trndate<=t.trndate order by trndate desc),    isnull((select top 1 Openingbalance from balances " & _
                        "where acno=t.acno and trndate>t.trndate order by trndate),    (select Openingbalance from Accounts where acno=t.acno ))),  " & _
                        "IsNull(t.amount,0) amount,IsNull(t.charges,0) charges,IsNull(t.Interest,0) Interest, " & _
                        "IsNull(t.Principle,0) Principle,t.Particulars, t.Memodetails  " & _
                        "from trnwrittenoff t,accounttype at,accounts a  " & _
                        "where t.acno=a.acno and a.actype=at.code and a.currencycode=at.currencycode  and t.status<>9 and t.authorised=1  and t.acno between " & _
                        pFromAcNo & " and " & pToNo & " and t.trndate between '" & Me.GetDateStringForSQL(pFromDate, False) & _
                        "' and '" & Me.GetDateStringForSQL(pToDate, False) & "'  Order by t.trndate"
            End If

            ' Zero rows from the range gives blndata False and Nothing, not an empty report.
            objDT = Me.OpenDataTable(StrSQL, "", True)
            Me.AddToLog("GetWrittenOffAcPeriodwise", StrSQL)
            If objDT.Rows.Count <= 0 Then
                blndata = False
                GetWrittenOffAcPeriodwise = Nothing
                Exit Function
            End If
            objCRpt.m_Report.Database.Tables(0).SetDataSource(objDT)

            With objCRpt.m_Report.ReportDefinition
                Try
                    CType(.ReportObjects("txtBkName"), TextObject).Text = Me.gStrRepHeader
                    ' Both range dates are shown as day/month/year, e.g. 1 March 2024 as
                    ' 01/03/2024.
                    CType(.ReportObjects("txtRepTitle"), TextObject).Text = "Written Off Report Date Between : " & pFromDate.ToString("dd/MM/yyyy") & " and " & pToDate.ToString("dd/MM/yyyy")

                    CType(.ReportObjects("txtUserId"), TextObject).Text = "User Id/Terminal Id : " & userid & "/" & terminalid

                    ' The print time uses the 24-hour HH:mm form, e.g. 14:05.
                    CType(.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Catch ex As Exception
                End Try
            End With
            blndata = True
            GetWrittenOffAcPeriodwise = objCRpt.m_Report

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetWrittenOffAcPeriodwise", Me.g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists buyer limits (template 2) where account number, buyer code and buyer limit each fall
    ''' inside an inclusive range.
    ''' </summary>
    Public Function getBuyerLimit(ByRef blndata As Boolean, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mStBuyerFrom As Double, ByVal mEnBuyerFrom As Double, ByVal mStBuyerLimit As Double, ByVal mEnBuyerLimit As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument

        Dim objCRpt As New clsCallReport
        Dim objDT As New DataTable
        Dim StrSQL As String
        Try
            If objCRpt.GetReport(2, EnumClass.RptFileTypeEnum.crptFileCrystalReport, True) = False Then
                blndata = False
                getBuyerLimit = Nothing
                Exit Function
            End If

            ' Each bound is written into the SQL as a number. Val(CStr(...)) turns the Double
            ' account bounds into text and back, e.g. 1001 becomes "1001".
            StrSQL = "select a.acno, a.buyerlimit, a.totallimit, a.unusedlimit, a.totalunusedlimit, " & _
                   " b.buyername , b.bankname, c.alphacode, d.acno,c.CurrencyCode  from buyerlimit a, buyermaster b, accounttype c, accounts d " & _
                    " Where c.CurrencyCode = d.CurrencyCode and  a.buyercode = b.code And a.acno = d.acno And d.actype = c.code and d.currencycode=c.currencycode and  a.acno between " & Val(CStr(mStAcNo)) & _
                    " and " & Val(CStr(mEnAcNo)) & " and  a.buyercode between " & mStBuyerFrom & " and " & mEnBuyerFrom & "  and a.buyerlimit between " & mStBuyerLimit & " and " & mEnBuyerLimit
            ' The head office branch code sees every branch; any other branch sees only its own
            ' rows.
            If mBranchCode <> Me.HOBRANCHCODE Then
                StrSQL = StrSQL & " and a.branchcode =" & mBranchCode
            End If
            ' Groups the rows by account type alpha code and code, then by account number, for the
            ' report's grouping.
            StrSQL = StrSQL & " order by c.AlphaCode,c.code,a.acno"

            objDT = Me.OpenDataTable(StrSQL, "", True)
            Me.AddToLog("getBuyerLimit", StrSQL)
            If objDT.Rows.Count <= 0 Then
                blndata = False
                getBuyerLimit = Nothing
                Exit Function
            End If
            objCRpt.m_Report.Database.Tables(0).SetDataSource(objDT)
            Try
                ' Heading objects are found by area name, then section 0, then object name. A
                ' rename in the template drops into the empty Catch, and that text is silently
                ' skipped.
                CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11"), TextObject).Text = Me.gStrRepHeader
                CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text12"), TextObject).Text = "Buyer's Limit Details A/c No Between " & _
                                Trim(mStAcNo) & " And " & Trim(mEnAcNo) & ", Buyer Between " & mStBuyerFrom & " and " & _
                                mEnBuyerFrom & ", Buyer Limit Between " & mStBuyerLimit & " and " & mEnBuyerLimit & " As On Date  " & mWorkingDate.ToString("dd/MM/yyyy") & " "

                ' TimeOfDay is joined without a format string, so the footer time uses the default
                ' conversion.
                CType(objCRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "User ID : " & UserID & " / " & TerminalId

            Catch ex As Exception
            End Try

            blndata = True
            getBuyerLimit = objCRpt.m_Report

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getBuyerLimit", Me.g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sends the request to a register report using mOptRegister, and, when that is 4, using
    ''' mOptNames. If validation fails it returns Nothing and leaves blnDataChk as the caller passed
    ''' it.
    ''' </summary>
    Public Function getRegister(ByRef blnDataChk As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mOptRegister As Short = 0, Optional ByVal mOptNames As Short = 0, Optional ByVal mSDate As Date = #12:00:00 AM#, Optional ByVal mEDate As Date = #12:00:00 AM#, Optional ByVal mAppSup As Short = 0, Optional ByVal mAlpha As String = "", Optional ByVal mSkipAlpha As Short = 0, Optional ByVal mShowSecondDate As Boolean = False) As ReportDocument
        Try

            ' For example, a start of 500 and an end of 100 gives Nothing straight away.
            If mEndAcNo < mStartAcNo Then
                getRegister = Nothing
                Exit Function
            End If
            ' Trim of a Date gives its text, which is never empty, so the mSDate > mEDate test is
            ' what decides here.
            If (Trim(mSDate) <> "") And (Trim(mEDate) <> "") Then
                If mSDate > mEDate Then
                    getRegister = Nothing
                    Exit Function
                End If
            End If


            ' Option 4 chooses among name-based lists. Codes 3 and 5 both go to GetSignatories,
            ' which gets mOptNames so it can tell them apart.
            If mOptRegister = 4 Then
                Select Case mOptNames

                    Case 0 'Similar Account 
                        getRegister = GetSimilarAc(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId)
                    Case 1 'Nominee Name 
                        getRegister = getNominees(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId, mShowSecondDate)
                    Case 2 ' Joint Name 
                        getRegister = GetJointName(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId, mShowSecondDate)
                    Case 3, 5 'Signatories
                        getRegister = GetSignatories(blnDataChk, mStartAcNo, mEndAcNo, mOptNames, mWorkingDate, mBranchCode, UserID, TerminalId)
                    Case 4 ' Gurdian 
                        getRegister = getGuardian(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId)
                    Case 6 'Introducer
                        ' Only the introducer list also gets the start and end dates.
                        getRegister = getIntroducer(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId, mSDate, mEDate)
                    Case 7 'remark
                        getRegister = getremark(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId)
                    Case 8 'Partnership Firm
                        getRegister = GetCustomerPartnerList(blnDataChk, mStartAcNo, mEndAcNo, mWorkingDate, mBranchCode, UserID, TerminalId)
                    Case Else
                        getRegister = Nothing
                End Select
            End If

            ' Option 1 is the account directory, and options 2 and 3 are opening registers. Values
            ' of 0 or below give Nothing. Values above 4 match neither block, so the function ends
            ' without setting a result and returns Nothing.
            If mOptRegister < 4 Then
                Select Case mOptRegister
                    Case 1 'for Account Directory register
                        getRegister = getAcDir(blnDataChk, mStartAcNo, mEndAcNo, mAppSup, mWorkingDate, mBranchCode, UserID, TerminalId, mAlpha, mSkipAlpha)
                    Case 2, 3
                        ' #12:00:00 AM# is the default Date and is taken as "not supplied". Both
                        ' dates are needed for the opening register.
                        If (mSDate = #12:00:00 AM#) Or (mEDate = #12:00:00 AM#) Then
                            getRegister = Nothing
                            Exit Function
                        Else
                            getRegister = getAcOpReg(blnDataChk, mStartAcNo, mEndAcNo, mSDate, mEDate, mOptRegister, mWorkingDate, mBranchCode, UserID, TerminalId)
                        End If
                    Case Else
                        getRegister = Nothing
                End Select
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getRegister", Me.g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the account directory (template 4) with address and phone numbers for an account
    ''' range. Deleted accounts and customers (status 9, null counted as 0) are left out.
    ''' </summary>
    Public Function getAcDir(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mAppSup As Short, ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mAlpha As String = "", Optional ByVal mSkipAlpha As Short = 0) As ReportDocument

        Dim mCond As String = ""
        Dim objCRpt As New clsCallReport
        Dim objDT As New DataTable
        Dim StrSQL As String = ""
        Dim tCond As String = ""
        Try
            If objCRpt.GetReport(4, EnumClass.RptFileTypeEnum.crptFileCrystalReport, True) = True Then
                ' mInd goes into every row as the constant column "ind". It is 1 only when mAlpha
                ' is "?" and mSkipAlpha is 1, and the template can read it.
                Dim mInd As Byte = 0

                ' "?" means all names, with no name filter.
                If Trim(mAlpha) = "?" Then
                    If mSkipAlpha = 1 Then
                        mInd = 1
                    End If
                End If
                ' Query includes phone numbers for the account directory
                StrSQL = "select '" & mInd & "' as ind, a.acno, a.customernumber, a.name as pname, b.resaddress1, b.resaddress2, b.resaddress3, b.rescity," & _
                        "  b.respin,c.code, c.alphacode,c.currencyCode, a.acno as acn,b.ResPhone1,b.ResPhone2 from accounts a, customer b, accounttype c " & _
                        " where a.customernumber = b.code and a.actype = c.code and a.CurrencyCode=c.CurrencyCode  and a.acno between " & mStartAcNo & " and " & mEndAcNo & " and " & _
                        GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9 "
                ' Keeps names that begin with mAlpha, with single quotes doubled, e.g. O'B becomes
                ' like 'O''B%'.
                If Trim(mAlpha) <> "" And Trim(mAlpha) <> "?" Then
                    tCond = " and a.name like '" & Replace(mAlpha, "'", "''") & "%' "
                    StrSQL = StrSQL & tCond
                End If
                ' As in the buyer limit report, only a non-head-office branch is limited to its
                ' own accounts.
                If mBranchCode <> Me.HOBRANCHCODE Then
                    StrSQL = StrSQL & " and a.branchcode =" & mBranchCode
                End If
                ' Sorts by customer name, then account number, using the column aliases from the
                ' select list.
                StrSQL = StrSQL & " order by pname,acn"

                objDT = Me.OpenDataTable(StrSQL, "", True)
                Me.AddToLog("getAcDir", StrSQL)
                If objDT.Rows.Count <= 0 Then
                    blnData = False
                    getAcDir = Nothing
                    Exit Function
                End If
                objCRpt.m_Report.Database.Tables(0).SetDataSource(objDT)


                Try
                    ' A nonzero mAppSup shows detail sections 1 to 3 plus Field5 and Text3; zero
                    ' hides them, giving a shorter directory.
                    If mAppSup <> 0 Then
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = False
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(2).SectionFormat.EnableSuppress = False
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = False
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("Field5").ObjectFormat.EnableSuppress = False
                        objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text3").ObjectFormat.EnableSuppress = False
                    Else
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = True
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(2).SectionFormat.EnableSuppress = True
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = True
                        objCRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("Field5").ObjectFormat.EnableSuppress = True
                        objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text3").ObjectFormat.EnableSuppress = True
                    End If
                    CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = Me.gStrRepHeader
                    ' The title says "For All" only for "?". Any other value, including an empty
                    ' one, is quoted as a name prefix.
                    If mAlpha = "?" Then
                        CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = "Account Directory Register For All As On Date  " & CDate(mWorkingDate).ToString("dd/MM/yyyy") & " "
                    Else
                        CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = "Account Directory Register For Name Starting With '" & mAlpha & "'   As On Date  " & CDate(mWorkingDate).ToString("dd/MM/yyyy") & " "
                    End If
                    CType(objCRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try
                blnData = True
                getAcDir = objCRpt.m_Report
            Else
                ' Here the template failed to load, so the caller gets Nothing with blnData False.
                blnData = False
                getAcDir = Nothing
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getAcDir", Me.g_modName, True)
        End Try


    End Function

End Class
