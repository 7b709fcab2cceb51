' Builds Crystal reports and data tables for salary ASCII transactions, card requests and
' responses, locker status, and disabled users, and works out locker rent due. Each report method
' loads a numbered report through clsCallReport and runs its query only when that load succeeds.
' It builds the SQL by concatenating filters and fills a DataTable with OpenDataTable. When no
' rows come back, the report methods set the ByRef flag to False and return Nothing. Otherwise
' they write the title, gStrRepHeader and "user / terminal" into header text objects and bind the
' table. CalcDueRent calls GetLockerRentHistory once per yearly cycle.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Globalization
Imports System.Threading
Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns report 10283 filled with TrnNormalAscii rows for one branch and one trndate, limited
    ''' to an inclusive account-number range. blnData tells the caller whether a report was
    ''' produced.
    ''' </summary>
    Public Function GetSalaryNormalAscii(ByRef blnData As Boolean, ByVal mDate As Date, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mAuthoStatus As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String) As ReportDocument
        Dim dt As New DataTable
        Dim strSql, AuthoStatus As String
        Dim cReport As New clsCallReport
        AuthoStatus = String.Empty
        Try
            If cReport.GetReport(10283, RptFileTypeEnum.CrystalLandscape, True) = True Then
                ' A status of 2 adds no filter, so both authorised and unauthorised rows are
                ' listed. Any other value becomes an equality test; for example, 1 gives " and
                ' t.Authorised = 1".
                AuthoStatus = IIf(mAuthoStatus = 2, " ", " and t.Authorised = " & mAuthoStatus)
                ' Each transaction is joined to its account and account type, and the account must
                ' belong to the same branch. companycode is a constant 0 column in the result.
                strSql = " Select a.Actype, at.alphacode,at.accountname, t.branchcode,t.batchid,t.PrimaryAcno,t.Acno,t.trndate,t.crdr,t.Amount,t.Particulars,A.Name,0 as companycode " & _
                        " from TrnNormalAscii t inner join Accounts a on t.Acno = a.Acno inner join Accounttype at on at.code = a.actype " & _
                        " where t.branchcode = " & mbranchcode & "  and trndate = '" & GetDateStringForSQL(mDate, False) & "' " & AuthoStatus & _
                        " and t.BranchCode= a.branchcode and t.acno  between  " & pFAcno & "  and " & pTAcno & " "
                dt = OpenDataTable(strSql, "", True)
            End If
            AddToLog("GetSalaryNormalAscii", strSql)
            ' If GetReport failed, dt is still the empty table created above, so this branch also
            ' handles that case and returns Nothing with blnData False.
            If dt.Rows.Count = 0 Then
                blnData = False
                GetSalaryNormalAscii = Nothing : Exit Function
            End If
            ' These text object names must exist in the page header of report 10283, or the cast
            ' throws and the error is rethrown through LANVOVEXError.
            CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = RepTitle
            ' text13 gets the bank header, and text16 shows the user id and terminal joined by " /
            ' ", e.g. "teller1 / 5".
            CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            ' The selected columns feed the report's first table, so renaming a column in the SQL
            ' changes what the report can bind.
            cReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            GetSalaryNormalAscii = cReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSalaryNormalAscii", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 10284 listing card requests with their matching responses, filtered by
    ''' customer, record date, request number, branch and optional card type. mResType chooses which
    ''' requests and dates appear.
    ''' </summary>
    Public Function GetCustomerCardReqResponseList(ByRef blnData As Boolean, _
            ByVal pFcustNo As Integer, ByVal pTCustNo As Integer, ByVal mFRecordDate As Date, _
            ByVal mToRecordDate As Date, ByVal mFromReqNo As Integer, _
            ByVal mToRegNo As Integer, ByVal mResType As Short, _
            ByVal mFrBrCode As Short, ByVal mToBrCode As Short, _
            ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
            ByVal userid As String, ByVal terminalid As Integer, _
            ByVal mRepTitle As String, Optional ByVal mStCardType As Short = 0, _
            Optional ByVal mEndcardType As Short = 0, Optional ByVal blnLastRecordonly As Boolean = False) As ReportDocument

        Dim dt As New DataTable
        Dim cReport As New clsCallReport
        Dim strSql As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim mLangID As String = ""
        Try
            Dim currculture As CultureInfo = Thread.CurrentThread.CurrentUICulture
            ' The UI culture name is upper-cased (for example "en-US" becomes "EN-US") and matched
            ' against CardType.langid, so the card type description appears in the current
            ' language.
            mLangID = (currculture.TextInfo.CultureName & "").Trim().ToUpper()
            Dim strResponseDate As String
            ' For type 3, NewCardReqDate comes from a subquery that reads the request date of an
            ' embossing request for the same card, and the row's own date becomes ResponseDate.
            ' OLEDB connections limit the subquery with RowNum<=1; other connections use Top 1.
            If mResType = 3 Then
                If DBType = DataBaseTypeEnum.OLEDB Then
                    strResponseDate = " (Select  RecordDate from CustomerCardRequest where CardProdStatus = " & CardRequestStatus.Embossing & " and CardNumber=C.CardNumber and RowNum<=1) as NewCardReqDate,  c.RecordDate As ResponseDate "
                Else
                    strResponseDate = " NewCardReqDate=(Select Top 1 RecordDate from CustomerCardRequest where CardProdStatus = " & CardRequestStatus.Embossing & " and CardNumber=C.CardNumber),  c.RecordDate As ResponseDate "
                End If
            Else
                ' For every other type, the request date is paired with the date of its joined
                ' response.
                strResponseDate = " C.RecordDate as NewCardReqDate, CR.RecordDate as ResponseDate "
            End If
            If cReport.GetReport(10284, RptFileTypeEnum.Crystal, True) = True Then
                ' Types 1 and 4 use an inner join, so they list only requests that have a
                ' response. The other types keep requests without one. A response counts only when
                ' it is authorised and its status is not 9. The card row is then matched by card
                ' number and account.
                strWhere = IIf(mResType = 1 Or mResType = 4, " Inner ", " Left Outer ") & " join customercardresponse cr on  cr.Auto = c.ResponseAuto and " & GetIsNullForSQL() & "(cr.Authorised,0) = 1 and " & GetIsNullForSQL() & "(cr.Status,0) <> 9 " & _
                " Left Outer join Customercards cd on  cr.cardnumber = cd.cardnumber and cd.acno=a.acno"

                ' The CardType derived table takes EN-US rows as the base and falls back to the
                ' English description when no row exists for the current language. When both
                ' branch bounds are 9999 the branch filter is dropped, which lists every branch.
                ' Request number and customer bounds are inclusive.
                strSql = " select distinct c.CardProdStatus,c.Auto as RequestAuto,c.BranchCode,c.CustNo,c.AcNo,c.EmbossLine1,c.ClientLimit," & _
                         "c.CardNumber,cast(c.CardNumber as varchar(25)) as CardNumberStr,c.ExpiryDate, cr.auto as ResponseAuto," & _
                         " c.BirthPlace, a.Name,u1.alphacode as ReqOpr,u2.alphacode as ReqSpr, " & mResType & " as ResType, " & _
                         strResponseDate & _
                         " ,u3.alphacode as RespOpr,u4.alphacode as RespSpr " & _
                         " ,c.AuthorisedTime as ReqAuthoDt,cr.AuthorisedTime as RespAuthoDt,CardType.Descr as CardTypeDescr " & _
                         " from customercardrequest c inner join accounts a on a.Acno = c.AcNo " & strWhere & "  " & _
                         " left outer join users u1 on c.Operator=u1.code " & _
                             " left outer join users u2 on c.Supervisor=u2.code " & _
                             " left outer join users u3 on cr.Operator=u3.code " & _
                             " left outer join users u4 on cr.Supervisor=u4.code " & _
                             " left outer join (select L1.Code," & GetIsNullForSQL & "(L2.Descr,L1.Descr) Descr from CardType L1 Left outer join CardType L2 on L1.Code=L2.code and UPPER(L2.langid)='" & mLangID & "' where UPPER(l1.langid)='EN-US') CardType on c.SettlementMethod=CardType.Code " & _
                         " where a.customerNumber between " & pFcustNo & "  and " & pTCustNo & " and c.RecordDate between '" & GetDateStringForSQL(mFRecordDate, False) & "' and '" & GetDateStringForSQL(mToRecordDate, False) & "' " & "  " & _
                         IIf(mFrBrCode = "9999" And mToBrCode = "9999", " ", " and c.branchcode between " & mFrBrCode & " and " & mToBrCode & " ") & _
                         " and  c.Auto between " & mFromReqNo & " and " & mToRegNo & _
                         " and " & GetIsNullForSQL() & "(c.status,0) <> 9 "
                ' Type 3 drops requests in status 100 or 109 unless the linked card has status 4.
                ' All other types keep only authorised requests in the Embossing status or status
                ' 109. The vbTab in the SQL acts as whitespace.
                If mResType = 3 Then
                    strSql &= " and (c.CardProdStatus not in (100,109) or cd.CardProdStatus=4) "
                Else
                    strSql &= " and c.CardProdStatus in (" & CardRequestStatus.Embossing & ",109) and c.Authorised" & vbTab & "=1 "
                End If
                ' Type 0 keeps requests that have no response, because a missing cr.Auto turns
                ' into 0. Type 1 narrows to Embossing and type 4 to ISOResponsed. Types 2 and 3
                ' get no extra filter here.
                If mResType = 0 Then
                    strSql &= " and  " & GetIsNullForSQL() & " (cr.Auto,0) = 0  "
                ElseIf mResType = 1 Or mResType = 4 Then
                    If mResType = 1 Then
                        strSql &= " and c.CardProdStatus=" & CardRequestStatus.Embossing
                    Else
                        strSql &= " and c.CardProdStatus=" & CardRequestStatus.ISOResponsed
                    End If

                End If
                ' When requested, only the request with the highest Auto for each account and
                ' customer among statuses 100 and 109 is kept. Type 3 ignores this option.
                If blnLastRecordonly = True And mResType <> 3 Then
                    strSql &= vbTab & "and c.auto in (select max(c1.auto) from customercardrequest c1 where c1.acno=c.acno and c1.CustNo=c.custno and c1.CardProdStatus in (100,109) and c.authorised=1 and isnull(c.status,0)<>9)"
                End If
                ' Card type bounds of 0 and 0 mean every card type. Any other pair filters
                ' SettlementMethod inclusively; for example, 0 and 5 keeps types 0 through 5.
                If (mStCardType = 0 And mEndcardType = 0) Then
                Else
                    strSql &= " and c.SettlementMethod between " & mStCardType & " and " & mEndcardType
                End If

                strSql = strSql & " Order by c.Auto"
                dt = OpenDataTable(strSql, "", True)
            End If
            AddToLog("GetCustomerCardReqResponseList", strSql)
            If dt.Rows.Count = 0 Then
                blnData = False
                GetCustomerCardReqResponseList = Nothing : Exit Function
            End If
            ' This report's header objects are found by area index 0 rather than by area name, and
            ' the text object names must exist in that section.
            CType(cReport.m_Report.ReportDefinition.Areas.Item(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle
            CType(cReport.m_Report.ReportDefinition.Areas.Item(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(cReport.m_Report.ReportDefinition.Areas.Item(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = userid & " / " & terminalid
            cReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            GetCustomerCardReqResponseList = cReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardReqResponseList", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 10291 with locker counts by status for one branch. It uses live Locker rows
    ''' when no date is given or the date equals the working date. For any other date it reads the
    ''' saved LockerHistory row for that day.
    ''' </summary>
    Public Function GetLockerSummary(ByRef blndata As Boolean, ByVal mWorkingDate As Object, _
     ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, _
     ByVal ReportTitle As String, Optional ByVal pFordate As Date = Nothing) As ReportDocument
        Dim dt As New DataTable
        Dim cReport As New clsCallReport
        Dim strSql As String
        Dim strLockerType As String = String.Empty
        Dim Str As String = String.Empty
        Try


            If cReport.GetReport(10291, RptFileTypeEnum.Crystal, True) = True Then

                ' An omitted pFordate holds Date's default value, which equals Nothing, so this
                ' branch handles the no-date call.
                If pFordate = Nothing Then

                    ' Each count considers only the latest row (maximum Auto) of each locker,
                    ' identified by type, number and branch, so earlier rows for that locker are
                    ' not counted. Statuses 0, 1, 2, 7 and 9 become Vacant, Allotement,
                    ' Surrunderd, Freezed and Removed. A type with no lockers in a status shows 0.
                    strSql = "SElect a.LockerType, " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 0 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Vacant,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 1 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Allotement,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 2 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Surrunderd,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 7 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Freezed,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 9 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Removed " & _
                        " From Locker a where a.BranchCode = " & mBranchCode & " " & _
                        " group by a.LockerType Order by a.LockerType"
                ElseIf pFordate = mWorkingDate Then
                    strSql = "SElect a.LockerType, " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 0 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Vacant,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 1 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Allotement,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 2 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Surrunderd,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 7 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Freezed,  " & GetIsNullForSQL() & "((SElect count(*) from Locker l1 where " & GetIsNullForSQL() & "(l1.status,0) = 9 and l1.LockerType = a.LockerType and l1.BranchCode = " & mBranchCode & " and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode) ),0) as Removed " & _
                        " From Locker a where a.BranchCode = " & mBranchCode & " " & _
                        " group by a.LockerType Order by a.LockerType"
                Else
                    ' The history columns are renamed to the live query's column names, so the
                    ' report reads the same fields from both sources.
                    strSql = "select LockerType,Vacant,Allotment as Allotement,Surrenderd as Surrunderd,Freezed,Removed from LockerHistory " & vbTab & _
                            "where BranchCode = " & mBranchCode & " and trndate = '" & GetDateStringForSQL(pFordate, False) & "' Order by LockerType"
                End If


                dt = OpenDataTable(strSql, "", True)
            End If
            AddToLog("GetCustomerCardReqResponseList", strSql)
            If dt.Rows.Count = 0 Then
                blndata = False
                GetLockerSummary = Nothing : Exit Function
            End If
            CType(cReport.m_Report.ReportDefinition.Areas.Item(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(cReport.m_Report.ReportDefinition.Areas.Item(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(cReport.m_Report.ReportDefinition.Areas.Item(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            cReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blndata = True
            GetLockerSummary = cReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardReqResponseList", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the entries in UsersDisableHistory dated within the range, joined to users whose
    ''' code falls in the inclusive user range. AlphaCode is taken from the history row.
    ''' </summary>
    Public Function GetUSerHistoryView(ByVal FromDate As Date, ByVal ToDate As Date, ByVal Fromuser As Integer, ByVal ToUser As Integer) As DataTable
        Dim dt As New DataTable
        ' The range sent to SQL starts on FromDate and ends before the day after ToDate.
        Dim TDate As Date = DateAdd(DateInterval.Day, 1, ToDate)
        Dim sql As String
        Try
            ' The date bounds are compared as strings produced by GetDateStringForSQL, so
            ' EntryDate times on ToDate still fall inside the range.
            sql = " SELECT Users.BranchCode , Users.Code as UserCode , UDH.AlphaCode as AlphaCode, " & _
            "Users.Name as UserName ,Users.Designation as Designation ,  UDH.NodeID as TerminalNumber ,   " & _
            "UDH.NodeAddress as TerminalIP   FROM         BranchMaster BM INNER JOIN  Users ON BM.Code = " & _
            "Users.BranchCode RIGHT OUTER JOIN  UsersDisableHistory UDH ON Users.AlphaCode = UDH.AlphaCode  " & _
            "where " & _
            " UDH.EntryDate >= '" & GetDateStringForSQL(FromDate, False) & "' and UDH.EntryDate < '" & _
            GetDateStringForSQL(TDate, False) & "' and Users.code between " & Fromuser & " and " & ToUser & "  "

            dt = OpenDataTable(sql, "", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUSerHistoryView", g_modName, True)
        Finally
            ' The Return value has already been read by this point, so clearing the local variable
            ' does not affect the table the caller receives.
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists users with disabled=1 whose indicator is not 9, each paired with their latest history
    ''' row (highest AutoNo for that alpha code), newest first. Dates are optional.
    ''' </summary>
    Public Function GetUserDisabledView(ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
        Dim dt As New DataTable
        Dim TDate As Date
        Try
            ' TDate is set only when both dates are present, and it is used only under the same
            ' condition further down.
            If IsDateNull(FromDate) = False AndAlso IsDateNull(ToDate) = False Then
                TDate = DateAdd(DateInterval.Day, 1, ToDate)
            End If
            Dim sql As String
            sql = " SELECT Users.BranchCode , Users.Code as UserCode ," & _
            " Users.AlphaCode as AlphaCode," & _
            " Users.Name as UserName ,Users.Designation as Designation ," & _
            "  UDH.NodeID as TerminalNumber ,   UDH.NodeAddress as TerminalIP " & _
            "  FROM         BranchMaster BM INNER JOIN  Users ON BM.Code = Users.BranchCode INNER JOIN  " & _
            "UsersDisableHistory UDH ON Users.AlphaCode = UDH.AlphaCode" & _
            " and UDH.autono=(select Max(UDH2.AutoNo) from UsersDisableHistory UDH2 where UDH.alphacode=UDH2.alphacode)  "
            ' The date test is part of the inner join condition, so a user whose latest history
            ' row falls outside the range is left out. For example, From 1st and To 31st of a
            ' month gives EntryDate from the 1st up to, but not including, the 1st of the next
            ' month.
            If IsDateNull(FromDate) = False AndAlso IsDateNull(ToDate) = False Then
                sql &= " and UDH.EntryDate >= '" & GetDateStringForSQL(FromDate, False) & "' and UDH.EntryDate < '" & _
                GetDateStringForSQL(TDate, False) & "' "
            End If
            ' WHERE is appended after every join condition, so the optional date clause must be
            ' added before this line for the SQL to stay valid.
            sql &= " where " & GetIsNullForSQL() & "(users.indicator,0)<>9 and users.disabled=1 Order by UDH.autono desc"

            dt = OpenDataTable(sql, "", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserDisabledView", g_modName, True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the rent due for one locker type by adding one year's rent for each yearly step from
    ''' dueDate until the year end is reached. A year that has a later rent change uses that
    ''' change's old rent; other years use the current rent.
    ''' </summary>
    Public Function CalcDueRent(ByVal lockerType As Char, ByVal dueDate As Date, ByVal rent As Decimal, ByVal BranchCode As Long, ByVal toDueDate As Date, Optional ByVal pStaff As Short = 0) As Decimal
        Dim dt As DataTable = Nothing
        Dim dr() As DataRow = Nothing
        Dim dtOpen As DataTable = Nothing
        Dim rCount As Integer = 0
        Dim newDueDate As Date = Nothing
        Dim auto As Long = 0
        Dim oldRent As Decimal = 0
        Dim curRent As Decimal = 0
        Dim yearEndDate As Object
        Dim decActualRent As Decimal = 0
        Dim dueYEndDate As Date
        Dim cycleDueDate As Date
        Try

            ' The latest date in YearEndDates is used first, then the value in BankParameters. If
            ' neither is set, toDueDate is used. A toDueDate later than the chosen year end
            ' replaces it.
            yearEndDate = ExecuteScalar("SELECT Max(YearEndDate) from YearEndDates", True)
            If IsDateNull(yearEndDate) = True Then
                yearEndDate = ExecuteScalar("SELECT YearEndDate from BankParameters", True)
            End If

            If IsDateNull(yearEndDate) = False Then
                dueYEndDate = CDate(yearEndDate)
            Else
                dueYEndDate = toDueDate
            End If

            If toDueDate > dueYEndDate Then
                dueYEndDate = toDueDate
            End If

            cycleDueDate = DateAdd(DateInterval.Year, -1, dueYEndDate)
            ' Trace: with dueDate one and a half years before the year end, the loop runs twice.
            ' Say the only rent change comes after the first dueDate but before the second, with
            ' old rent 500 and current rent 600. The first pass finds the change and adds 500. The
            ' second pass finds nothing and adds 600, for a total of 1100.
            While dueDate < dueYEndDate
                dt = GetLockerRentHistory(lockerType, dueDate, BranchCode, pStaff)
                If dt.Rows.Count > 0 Then
                    ' History rows are ordered by TrnDate, so the first row is the earliest change
                    ' after this due date, and its old rent was the rent in force for this year.
                    oldRent = dt.Rows(0).Item("OldLockerRent")
                    decActualRent = decActualRent + oldRent
                Else
                    decActualRent = decActualRent + rent
                End If
                dueDate = DateAdd(DateInterval.Year, 1, dueDate)
            End While
            ' If dueDate is already on or after the year end, the loop never runs, and the result
            ' is a single year's rent. The same happens when every rent summed was 0.
            If decActualRent = 0 Then
                decActualRent = rent
            End If
            ' Formatting with "00.00" rounds to two decimals before converting back; for example,
            ' 1234.567 gives 1234.57.
            CalcDueRent = CDec(decActualRent.ToString("00.00"))
            Exit Function
        Catch ex As Exception
            LANVOVEXError(ex, "CalcDueRent", g_modName, True)
        Finally
            dt = Nothing : dtOpen = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the rent changes for one locker type and branch dated strictly after dueDate,
    ''' earliest first. A non-zero pStaff reads the staff rent columns instead, with nulls as 0,
    ''' under the same column names, so CalcDueRent reads OldLockerRent either way.
    ''' </summary>
    Public Function GetLockerRentHistory(ByVal LockerType As Char, ByVal dueDate As Date, ByVal BranchCode As Long, Optional ByVal pStaff As Short = 0) As DataTable
        Dim strSQL As String = ""
        Try
            If pStaff = 0 Then
                strSQL = "select [Auto],LockerType,TrnDate,OldLockerRent,NewLockerRent from lockerRentHistory "
                ' Single quotes in the locker type are doubled so the SQL string literal stays
                ' valid.
                strSQL = strSQL & " where LockerType='" & CStr(LockerType).Replace("'", "''") & "' and trndate > '" & GetDateStringForSQL(dueDate, False) & "' and BranchCode  = " & BranchCode & ""
                strSQL = strSQL & " Order by TrnDate "
            Else
                strSQL = "select [Auto],LockerType,TrnDate," & GetIsNullForSQL() & "(OldStaffRent,0) as OldLockerRent," & GetIsNullForSQL() & "(NewStaffrent,0) as NewLockerRent from lockerRentHistory "
                strSQL = strSQL & " where LockerType='" & CStr(LockerType).Replace("'", "''") & "' and trndate > '" & GetDateStringForSQL(dueDate, False) & "' and BranchCode  = " & BranchCode & ""
                strSQL = strSQL & " Order by TrnDate "
            End If
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerRentHistory", g_modName, True)
        End Try
    End Function
End Class
