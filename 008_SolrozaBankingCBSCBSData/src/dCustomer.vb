' Reads and updates customer records and the tables tied to them: accounts, group balances,
' spouses, security lines, PINs, employee retirement, Aadhaar mappings and field-agent cards. Each
' method builds SQL text, usually choosing Oracle or SQL Server syntax from DBType. It runs that
' text through the OpenDataTable, ExecuteScalar, ExecuteQuery or UpdateDataTable members inherited
' from DataCommon. Every catch block rethrows through LANVOVEXError with the method name and
' gModuleName. ToNumberList cleans the comma-separated id strings that callers pass in before they
' go into IN lists. Some work is split across paired methods that must run in order, such as
' export then import of cards, or retirement marking then status update, and UpdateCustomerNo runs
' all its statements in one transaction.
Imports System.Data.Common
Imports System.Xml
Imports System.Text

Public Class dCustomer
    Inherits DataCommon
    ''' <summary>
    ''' Passed as the table name to most OpenDataTable calls in this class, including queries that
    ''' read other tables such as customertypecontrol, the group balance views or CustomerSpouse.
    ''' </summary>
    Const TableName As String = "Customer"
    ''' <summary>
    ''' Module identifier passed to LANVOVEXError together with the method name in every catch block
    ''' below.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomer"

    ''' <summary>
    ''' Turns a comma-separated string of ids into a canonical list of whole numbers for use inside
    ''' SQL IN (...) clauses. Blank parts are dropped, and any part that is not a signed whole
    ''' number raises ArgumentException, so no other text reaches the SQL. A Nothing or all-blank
    ''' input gives an empty string.
    ''' </summary>
    Private Function ToNumberList(ByVal pList As String) As String
        Dim lItems As New System.Collections.Generic.List(Of String)
        Dim lValue As Long
        ' Appending "" turns a Nothing argument into an empty string, so Split never runs on a
        ' null reference.
        For Each lPart As String In (pList & "").Split(","c)
            If lPart.Trim = "" Then Continue For
            ' Only a leading sign is allowed, and parts are trimmed first; "+5" is accepted and
            ' becomes "5", while "1.5" or "12a" throws.
            If Not Long.TryParse(lPart.Trim, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, lValue) Then
                Throw New ArgumentException("Invalid number in list: " & lPart.Trim)
            End If
            ' Each value is re-rendered with the invariant culture, so the output holds only
            ' digits and an optional minus sign, whatever the thread culture is.
            lItems.Add(lValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Example: " 12, +3,,7 " splits into " 12", " +3", "", "7 ". The blank part is skipped and
        ' the rest become 12, 3 and 7, giving "12,3,7".
        Return String.Join(",", lItems.ToArray())
    End Function

    ''' <summary>
    ''' Returns the title and name of one customer joined by a space, or "" when no Customer row has
    ''' that code. Both columns are wrapped in a null default, so a missing title or name still
    ''' yields a string.
    ''' </summary>
    Public Function GetCustomerName(ByVal pCustomerNo As Integer) As String
        Dim lRs As New DataTable
        Dim lSQL As String
        Try


            ' Oracle concatenates with || and defaults nulls with nvl; SQL Server uses + and
            ' isnull. Both branches produce a single column named custname.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                lSQL = "select nvl(title,'') || ' ' || nvl(name,'') as custname from customer where code=" & pCustomerNo
            Else
                lSQL = "select isnull(title,'') + ' ' + isnull(name,'') as custname from customer where code=" & pCustomerNo
            End If
            lRs = OpenDataTable(lSQL, TableName, True)
            If lRs.Rows.Count = 0 Then Return ""
            ' Trim removes the space left when the title is empty. For example, a null title and
            ' name "ABC" give " ABC", which is returned as "ABC".
            Return lRs.Rows(0).Item(0).ToString.Trim
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerName", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as the overload above, but it also reports through blnFound whether a Customer
    ''' row existed. Callers can then tell an unknown code apart from a customer whose name is
    ''' blank.
    ''' </summary>
    Public Function GetCustomerName(ByVal pCustomerNo As Integer, ByRef blnFound As Boolean) As String
        Dim lRs As New DataTable
        Dim lSQL As String
        Try


            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                lSQL = "select nvl(title,'') || ' ' || name as custname from customer where code=" & pCustomerNo
            Else
                lSQL = "select isnull(title,'') + ' ' + name as custname from customer where code=" & pCustomerNo
            End If
            lRs = OpenDataTable(lSQL, TableName, True)
            ' blnFound is set on both paths, so the caller's variable is always overwritten when
            ' no exception occurs.
            If lRs.Rows.Count = 0 Then
                blnFound = False : Return ""
            End If
            blnFound = True : Return lRs.Rows(0).Item(0).ToString.Trim
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerName", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the full Customer row for one code, using the column list from
    ''' dbHelper.GetSelectQuery, unless the caller supplies its own query in sQuery.
    ''' </summary>
    Public Function GetRecord(ByRef CustomerCode As Int32, Optional ByRef sQuery As String = "") As DataTable
        Dim dtData As DataTable
        Try
            ' sQuery is ByRef, so when it is blank the generated query is written back into the
            ' caller's variable. A caller that reuses that variable on a later call gets the
            ' earlier customer's query, not a new one.
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery(Me.TableName) & " WHERE Code = " & CustomerCode
            dtData = Me.OpenDataTable(sQuery, Me.TableName, True)
            Return dtData
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists customer codes, or codes with names, optionally limited to one branch and a name
    ''' prefix. SQL Server reads the list from a stored procedure, while other databases use inline
    ''' SQL built below. A BranchCode of 0 and an empty Name mean no filter.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions, Optional ByVal BranchCode As Integer = 0, Optional ByVal Name As String = "") As DataTable
        Dim lSQL As String
        Try

            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The three stored-procedure parameters are given as name, OleDb type, size and
                ' value; @NamePattern is declared as a VarChar of size 10.
                Return RunSPReturnRS("Customer_GetList", {New Object() {"@Option", OleDb.OleDbType.TinyInt, 2, intListOpt}, New Object() {"@BrCode", OleDb.OleDbType.Integer, 4, BranchCode}, New Object() {"@NamePattern", OleDb.OleDbType.VarChar, 10, Name}})
            Else
                ' List_By_CustomerCode returns only the Code column ordered by code. Every other
                ' option returns Code plus a right-trimmed Name ordered by name.
                If intListOpt = Enums.EnumClass.myListOptions.List_By_CustomerCode Then
                    If BranchCode = 0 Then
                        lSQL = "select Code from Customer order by Code"
                    Else
                        lSQL = "select Code from Customer where BranchCode =" & BranchCode & " order by Code"

                    End If
                Else
                    If Name = "" Then
                        If BranchCode = 0 Then
                            lSQL = "select Code, rtrim(Name) as Name from Customer order by Name"
                        Else
                            lSQL = "select Code, rtrim(Name) as Name from Customer where BranchCode = " & BranchCode & " order by Name"
                        End If
                    Else
                        If BranchCode = 0 Then
                            ' Prefix match on the upper-cased name, with single quotes doubled so
                            ' the literal stays intact. For example, Name "o'ne" becomes LIKE
                            ' 'O''NE%'.
                            lSQL = " select Code, rtrim(Name) as Name from Customer where UPPER(Name) like '" & Replace(Name.ToUpper, "'", "''") & "%' order by Name"
                        Else
                            lSQL = " select Code, rtrim(Name) as Name from Customer where UPPER(Name) like '" & Replace(Name.ToUpper, "'", "''") & "%' and Branchcode=" & BranchCode & " order by Name"
                        End If
                    End If
                End If
                Return OpenDataTable(lSQL, TableName, True)
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads balance rows for every account of one customer from the group balance views, choosing
    ''' the view and filter by iOption. Option 1 reads all rows of groupbalancesaccountmaster, 2
    ''' reads groupbalancesloan, and 3 reads groupbalancesTD ordered by account and deposit. Option
    ''' 4 reads groupbalancesaccountmaster rows with BaseType 2 only, and option 5 reads those with
    ''' BaseType 3 or 4.
    ''' </summary>
    Public Function GroupBalances(ByRef CustomerNo As Integer, ByRef iOption As Short) As DataTable
        Dim dtCust As New DataTable
        Dim dtAcc As New DataTable
        Dim dtResults As DataTable
        Dim strSQL As String = ""
        Try

            Select Case iOption

                Case 1  ' list all accounts for group exp acbal for a/c type d

                    strSQL = "select Acno, ClearBalance, PendingClg, DraftClg, FreezingAmount, AccumulatedInt, ShadowCr, ShadowDr, TDLinkAccount, drawingpower, limit, Wfund, CustomerNumber, BaseType,Status,AlphaCode,CurrencyCode,BalanceVisibleLevel from groupbalancesaccountmaster" & _
                            " where customernumber = " & CustomerNo & " order by acno"
                Case 2

                    strSQL = "select Acno, ClearBalance, PendingClg, DraftClg, FreezingAmount, AccumulatedInt, ShadowCr, ShadowDr, CustomerNumber, BaseType, InstalmentAmount, DuePrinciple, DueInterest, DueCharges, DuePenal, RecPrinciple, RecInterest, RecCharges, RecPenal, InstallmentType, NumberOfInst, DueInstalment, PaidInstalment, InstFrequency, limit, drawingpower, OverDueAmount,Status,AlphaCode,CurrencyCode,BalanceVisibleLevel" & _
    " from groupbalancesloan where customernumber = " & CustomerNo & " order by acno"
                Case 3
                    strSQL = "select Acno, DepositNumber, DepositAmount, DepositDate, InterestRate, InterestAmount, InterestPaid, CummulativeTax, YearlyTax, FiscalAmount, ExcessInterest, AccumulateInterest, SBLinkAccount, MaturityAmount, MaturityDate, OverDueDate, CustomerNumber, ITDescr, ITlimit, ITRate,Status,SchemeNature,AlphaCode,CurrencyCode,BalanceVisibleLevel from groupbalancesTD" & _
     " where customernumber = " & CustomerNo & " order by acno, depositnumber"
                Case 4

                    strSQL = "select Acno, ClearBalance, PendingClg, DraftClg, FreezingAmount, AccumulatedInt, ShadowCr, ShadowDr, TDLinkAccount, drawingpower, limit, Wfund, CustomerNumber, BaseType,Status,AlphaCode,CurrencyCode,BalanceVisibleLevel from groupbalancesaccountmaster" & _
                    " where customernumber = " & CustomerNo & " and Basetype=2 order by acno"

                Case 5
                    strSQL = "select Acno, ClearBalance, PendingClg, DraftClg, FreezingAmount, AccumulatedInt, ShadowCr, ShadowDr, TDLinkAccount, drawingpower, limit, Wfund, CustomerNumber, BaseType,Status,AlphaCode,CurrencyCode,BalanceVisibleLevel from groupbalancesaccountmaster" & _
                           " where customernumber = " & CustomerNo & " and (Basetype=3 or Basetype=4) order by acno"

            End Select
            ' strSQL stays "" for any iOption other than 1 to 5, so the method then returns
            ' Nothing instead of an empty table. Callers must check for Nothing.
            If strSQL.Trim <> "" Then dtResults = OpenDataTable(strSQL, TableName, True) Else dtResults = Nothing

            Return dtResults

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GroupBalances", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Group-level variant of GroupBalances. It joins each balance row to Customer and keeps rows
    ''' whose customer has the given GroupNo. Only options 1 to 3 are handled; any other value
    ''' returns Nothing.
    ''' </summary>
    Public Function GroupBalancesByGroupNo(ByVal pCustGrpNo As Integer, ByVal iOption As Short) As DataTable
        Dim dtAcc As New DataTable
        Dim dtCust As New DataTable
        Dim dtResults As DataTable
        Dim strSQL As String = ""
        Try

            Select Case iOption

                Case 1  ' list all accounts for group exp acbal for a/c type d

                    strSQL = "select g.Acno, g.ClearBalance, g.PendingClg, g.DraftClg, g.FreezingAmount, g.AccumulatedInt, g.ShadowCr, g.ShadowDr, g.TDLinkAccount, g.drawingpower, g.limit, g.Wfund, g.CustomerNumber, g.BaseType,g.Status,g.AlphaCode,g.CurrencyCode from groupbalancesaccountmaster g, Customer c where g.customernumber = c.Code and c.GroupNo=" & pCustGrpNo & " order by g.acno"

                Case 2
                    strSQL = "select g.Acno, g.ClearBalance, g.PendingClg, g.DraftClg, g.FreezingAmount, g.AccumulatedInt, g.ShadowCr, g.ShadowDr, g.CustomerNumber, g.BaseType, g.InstalmentAmount, g.DuePrinciple, g.DueInterest, g.DueCharges, g.DuePenal, g.RecPrinciple, g.RecInterest, g.RecCharges, g.RecPenal, g.InstallmentType, g.NumberOfInst, g.DueInstalment, g.PaidInstalment, g.InstFrequency, g.limit, g.drawingpower, g.OverDueAmount,g.Status,g.AlphaCode,g.CurrencyCode from groupbalancesloan g, Customer c where g.customernumber = c.Code and c.GroupNo=" & pCustGrpNo & " order by g.acno"

                Case 3
                    strSQL = "select g.Acno, g.DepositNumber, g.DepositAmount, g.DepositDate, g.InterestRate, g.InterestAmount, g.InterestPaid, g.CummulativeTax, g.YearlyTax, g.FiscalAmount, g.ExcessInterest, g.AccumulateInterest, g.SBLinkAccount, g.MaturityAmount, g.MaturityDate, g.OverDueDate, g.CustomerNumber, g.ITDescr, g.ITlimit, g.ITRate,g.Status,g.SchemeNature,g.AlphaCode,g.CurrencyCode from groupbalancesTD g, Customer c where g.customernumber = c.Code and c.GroupNo=" & pCustGrpNo & " order by g.acno, g.depositnumber"

            End Select
            If strSQL.Trim <> "" Then dtResults = OpenDataTable(strSQL, TableName, True) Else dtResults = Nothing
            Return dtResults
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GroupBalancesByGroupNo", gModuleName, True)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Appends one "BaseType^Acno^ClearBalance|" entry to mData for each row of GroupBalances
    ''' option 1. mData is ByRef and is appended to, not reset, so text the caller already holds is
    ''' kept in front.
    ''' </summary>
    Function JointBalances(ByVal mCustno As Integer, ByRef mData As String) As Boolean
        Dim mList As New DataTable
        Try
            Dim d As DataRow
            mList = GroupBalances(mCustno, 1)
            If mList.Rows.Count <> 0 Then
                For Each d In mList.Rows
                    ' Example: a row with BaseType 2, Acno 1001 and ClearBalance 500 adds
                    ' "2^1001^500|"; the balance text follows the value's default string
                    ' conversion.
                    mData &= d.Item("BaseType") & "^" & d.Item("Acno") & "^" & d.Item("CLearBalance")
                    mData &= "|"
                Next
            End If
            JointBalances = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "JointBalances", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the customer and, when TeleBankingAllowed is "1", returns the stored
    ''' TeleBankingPassword through mPass and sets mAllowFlag. When the flag is anything else,
    ''' mAllowFlag is set False and mPass is left unchanged.
    ''' </summary>
    Public Function GetPassword(ByVal mCustno As Integer, ByRef mPass As String, ByRef mAllowFlag As Boolean) As Boolean
        Dim mlist As New DataTable
        Try
            Dim d As DataRow
            mlist = Me.GetRecord(mCustno, "")
            ' The ByRef outputs are only touched when exactly one row comes back; for a missing
            ' customer both keep their incoming values.
            If mlist.Rows.Count = 1 Then
                d = mlist.Rows(0)
                If d.Item("TeleBankingAllowed").ToString = "1" Then
                    mPass = d.Item("TeleBankingPassword").ToString
                    mAllowFlag = True
                Else
                    mAllowFlag = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPassword", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Turns on telebanking for a customer and stores mPass in TeleBankingPassword. It loads the
    ''' row with GetRecord, edits it in the DataTable and saves it through InsertUpdateRecord, so
    ''' the change goes through the table adapter rather than an UPDATE statement.
    ''' </summary>
    Public Function SetPassword(ByVal mCustno As Integer, ByVal mPass As String) As Boolean
        Dim mList As New DataTable
        Try
            Dim d As DataRow
            mList = Me.GetRecord(mCustno, "")
            ' Rows(0) needs GetRecord to have found the customer; an unknown code raises an
            ' exception here, which the catch rethrows.
            d = mList.Rows(0)
            d.Item("TeleBankingAllowed") = 1
            d.Item("TeleBankingPassword") = mPass
            If Me.InsertUpdateRecord(mList) Then Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "SetPassword", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves the changed Customer rows of dt.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The table's row states decide which rows are inserted or updated, so rows must be
            ' edited in place, not replaced.
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#Region "Unused Functions"

    ''' <summary>
    ''' Case-insensitive exact match on shortname, comparing the upper-cased column against the
    ''' upper-cased argument with quotes doubled.
    ''' </summary>
    Public Function GetRecordByShortName(ByVal strShortName As String) As DataTable
        Dim dtResult As DataTable
        Try
            Dim lsSql As String = dbHelper.GetSelectQuery("customer") & " where UPPER(shortname)='" & Replace(strShortName.ToUpper, "'", "''") & "'"
            dtResult = Me.OpenDataTable(lsSql, Me.TableName, True)
            Return dtResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByShortName", gModuleName, True)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Draws customer numbers from the CustomerNo running-number series until it gets one that no
    ''' Customer row already uses, then returns it. Numbers that are already taken are skipped and
    ''' used up.
    ''' </summary>
    Public Function GetNextCustomerNo() As Integer
        Dim blExistsCustID As Boolean = True
        Dim dtRunningNumbers As New DataTable
        Dim ldNewNumber As Int64
        Dim iTempCustNo As Int64 = 0

        blExistsCustID = True
        Try

            Do While blExistsCustID = True
                ' A new dRunningNumbers instance is created on each pass; each NextNumber call
                ' gives the next candidate.
                Dim clsRunnings As New dRunningNumbers
                ldNewNumber = clsRunnings.NextNumber(Enums.EnumClass.RunningNumbersEnum.CustomerNo)


                ' The loop ends as soon as CustIDExists reports that no Customer row has the
                ' candidate code.
                blExistsCustID = CustIDExists(ldNewNumber)
            Loop

            iTempCustNo = ldNewNumber

            Return iTempCustNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCustomerNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' True when at least one Customer row has this code; used by GetNextCustomerNo to reject
    ''' numbers already in use.
    ''' </summary>
    Private Function CustIDExists(ByVal intCustID As Int64) As Boolean
        Dim dtOp As New DataTable
        Try
            Dim strSQL As String = "select code from customer where code = " & intCustID
            dtOp = OpenDataTable(strSQL, TableName, True)
            If dtOp.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "CustIDExists", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists liability accounts for a customer in three ways chosen by intInd. With 1, accounts
    ''' held in the customer's own number, restricted to BaseType 4 or 5. With 2, accounts where the
    ''' customer appears in JointNames, again restricted to BaseType 4 or 5. With 3, accounts linked
    ''' through SuretyMaster and SuretyAccount. All three keep only accounts with Authorised 0,
    ''' ProcessOver 1 and a status other than 9. lgBranchId is not used in the SQL.
    ''' </summary>
    Public Function GetMembersLiabilityDtls(ByVal intInd As Short, ByVal lgCustId As Integer, ByVal lgBranchId As Integer) As DataTable
        Dim strSQL As String = ""
        Try


            If intInd = 1 Then
                strSQL = "SELECT A.BaseType,A.Acno,A.Name," & _
                         "AM.PenalOnLimitRen,AM.PenalOnDocRen,AM.PenalOnStockRen,AM.PenalOnInsuranceRen,AM.PenalOnQISRen," & _
                         "AM.ClearBalance AS Lmt,AM.ClearBalance,AM.ClearBalance AS OverDueAmt,AM.MonthMinBal AS OverDueInst," & _
                         "AM.NPACode,AM.PenalInterestInd7,AM.InterestInd7,AM.npadate,A.ClosingDate" & _
                         " FROM Accounts A,AccountMaster AM" & _
                         " WHERE A.Authorised=0 AND " & Me.GetIsNullForSQL & "(A.Status,0)<>9 AND A.ProcessOver=1 AND A.Acno=AM.Acno" & _
                         " AND (A.BaseType=" & 4 & " OR A.BaseType=" & 5 & ") AND A.CustomerNumber=" & lgCustId & _
                         " ORDER BY A.BaseType,A.Acno"
            End If
            If intInd = 2 Then
                strSQL = "SELECT A.BaseType,A.Acno,A.Name," & _
                      "AM.PenalOnLimitRen,AM.PenalOnDocRen,AM.PenalOnStockRen,AM.PenalOnInsuranceRen,AM.PenalOnQISRen," & _
                      "AM.ClearBalance AS Lmt,AM.ClearBalance,AM.ClearBalance AS OverDueAmt,AM.MonthMinBal AS OverDueInst," & _
                      "AM.NPACode,AM.PenalInterestInd7,AM.InterestInd7,AM.npadate,A.ClosingDate " & _
                      " FROM Accounts A,AccountMaster AM,JointNames JT" & _
                      " WHERE A.Authorised=0 AND " & Me.GetIsNullForSQL & "(A.Status,0)<>9 AND A.ProcessOver=1 AND A.Acno=AM.Acno" & _
                      " AND A.BaseType IN (4,5) AND JT.CustNo=" & lgCustId & _
                      " AND A.Acno=JT.Acno" & _
                      " ORDER BY A.BaseType,A.Acno"
            End If
            ' The surety case joins SuretyAccount.SuretyCode to SuretyMaster.Auto. It has no
            ' BaseType filter, unlike cases 1 and 2.
            If intInd = 3 Then
                strSQL = "SELECT A.BaseType,A.Acno,A.Name," & _
                         "AM.PenalOnLimitRen,AM.PenalOnDocRen,AM.PenalOnStockRen,AM.PenalOnInsuranceRen,AM.PenalOnQISRen," & _
                         "AM.ClearBalance AS Lmt,AM.ClearBalance,AM.ClearBalance AS OverDueAmt,AM.MonthMinBal AS OverDueInst," & _
                         "AM.NPACode,AM.PenalInterestInd7,AM.InterestInd7,AM.npadate,A.ClosingDate " & _
                         " FROM Accounts A,AccountMaster AM,SuretyMaster SM,SuretyAccount SA" & _
                         " WHERE A.Authorised=0 AND " & Me.GetIsNullForSQL & "(A.Status,0)<>9 AND A.ProcessOver=1 AND A.Acno=AM.Acno" & _
                         " AND SM.CustNo=" & lgCustId & " AND SA.SuretyCode=SM.Auto AND SA.Acno=A.Acno" & _
                         " ORDER BY A.BaseType,A.Acno"
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMembersLiabilityDtls", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reports whether the customer-type number series still has room. This is True only while
    ''' CurrentSeriesNo is below SeriesTo in the dCustomerTypeControl row for pCustType.
    ''' </summary>
    Public Function IsNextCustNoAvailable(ByVal pCustType As Short) As Boolean
        Dim iCurrentNo As Integer
        Dim iTo As Integer
        Dim clsCustTpCtrl As New dCustomerTypeControl
        Dim dtCustTpCtrl As New DataTable

        Try
            Dim dtResult As New DataTable

            dtResult = New dCustomerTypeControl().GetRecord(pCustType, "", Nothing)
            If dtResult.Rows.Count <> 0 Then
                ' Val of the value joined with "" turns a null column into 0 instead of raising an
                ' exception.
                iCurrentNo = Val(dtResult.Rows(0).Item("CurrentSeriesNo") & "")
                iTo = Val(dtResult.Rows(0).Item("SeriesTo") & "")
                ' Example: CurrentSeriesNo 499 and SeriesTo 500 give True; 500 and 500 give False.
                ' When no control row exists, neither Return runs and the function gives the
                ' Boolean default, False.
                If iCurrentNo < iTo Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsNextCustNoAvailable", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds customer codes whose stored cell number ends with the last MobileNumberLength digits
    ''' of MobileNo. Country prefixes or leading zeros in either value therefore do not stop a
    ''' match.
    ''' </summary>
    Public Function GetCustNoFromMobileNo(ByVal MobileNo As String, _
                                            ByVal MobileNumberLength As Short) As DataTable
        Dim lSQL As String
        Try
            ' Lengths outside 1 to 10 fall back to 10.
            If (MobileNumberLength < 1 Or MobileNumberLength > 10) Then MobileNumberLength = 10
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle's substr with a negative start takes the last N characters of CellNo.
                ' Example: MobileNo "009812345678" with length 10 compares against '9812345678'.
                lSQL = "select CustID as Code from custcelldetails where substr(CellNo,-" & MobileNumberLength & ") = '" & Replace(Right(Trim(MobileNo), MobileNumberLength), "'", "''") & "'"
            Else
                ' SQL Server gets the same suffix match through LIKE '%' followed by the trimmed
                ' tail of the number.
                lSQL = "select CustID  as Code from custcelldetails where CellNo like '%" & Replace(Right(Trim(MobileNo), MobileNumberLength), "'", "''") & "'"
            End If
            Return OpenDataTable(lSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustNoFromMobileNo", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Lists each account of the customer with its type's alpha code and name. The inner join needs
    ''' a matching AccountType row on base type, currency and type code, so an account without one
    ''' is left out.
    ''' </summary>
    Public Function GetListOfAccount(ByRef CustNo As Integer) As DataTable
        Dim lsSQL As String
        Try

            lsSQL = "select a.AcNo,a.AcType,a.BaseType,at.Alphacode,at.accountname from accounts a inner join accounttype at on a.basetype = at.basetype and a.currencycode = at.currencycode and a.actype = at.code" & _
            " where a.customernumber = " & CustNo & " order by a.basetype,a.AcNo"
            Return OpenDataTable(lsSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAccount", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the customer's security lines with their nature description. Three subqueries run per
    ''' row: DP totals drawing power over all of the customer's security lines, CrCount counts the
    ''' customer's credit lines, and LimitAlloted sums limits raised against a security line whose
    ''' status is not 9, defaulting to 0.
    ''' </summary>
    Public Function GetListOfSecView(ByRef CustNo As Integer) As DataTable
        Dim lsSQL As String
        Try

            lsSQL = "select cst.code,cst.name,c.securitycrLineNo,c.securitycode," & _
                     " c.securityvalue,sn.descr,c.margin,c.DrawingPower,sn.basecode,sn.InsuranceReqd, (select sum(drawingpower) as dp1 from customersecurityline" & _
                     " a where a.custno=c.custno) DP, (SELECT count(*) from CUSTOMERcreditline" & _
                     " cr where c.custno=cr.custno) as CrCount," & GetIsNullForSQL() & "(c.usedamount,0) as UsedAmount," & _
                     " (select " & GetIsNullForSQL() & "(sum(l.amount),0) from limit l,securitydetails sc" & _
                     " where l.limitnumber=sc.limitno  and sc.custno=c.custno and l.againstsecurityline=1" & _
                     " and " & GetIsNullForSQL() & "(l.status,0)<>9) LimitAlloted " & _
                     " from CustomersecurityMaster C ,securitynature sn,Customer cst" & _
                     " Where sn.Code = c.SecurityCode And cst.Code = c.CustNo " & _
                     " And c.CustNo = " & CustNo & " order by c.securitycrlineno"
            Return OpenDataTable(lsSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfSecView", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Pairs each security line of the customer with its SecurityDetails serial numbers, matching
    ''' on customer and line number, so a line with several details returns several rows.
    ''' </summary>
    Public Function GetListOFSecGrid(ByRef CustN0 As Integer) As DataTable
        Dim lSQL As String
        Try

            lSQL = "select cst.code,c.securitycrLineNo,c.securitycode,s.serialNo" & _
                     " from Customersecurityline C,Securitydetails S,securitynature sn,Customer cst Where" & _
                     " c.CustNo = s.CustNo And sn.Code = c.SecurityCode And cst.Code = c.CustNo " & _
                     " and c.securitycrlineno=s.custseclineno and c.custno=" & CustN0 & " order by c.securitycrlineno"
            Return OpenDataTable(lSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfSecView", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds one fixed-width text record per ATM-enabled account for an ATM export. Fields are
    ''' branch, zero-padded customer code and account number, currency code, a product code from
    ''' BaseType, short name, customer type, dates, statement frequency, name, address and phone
    ''' fields, then today's date and a trailing 'I'. Each text field is padded with spaces and cut
    ''' to a fixed width so every field starts at the same position.
    ''' </summary>
    Public Function GetListForATMAscii(ByVal StCustno As Int64, ByVal endCustNo As Int64, _
                                            ByVal StAcno As Double, ByVal EndAcno As Double, _
                                            ByVal pOpenDate As Object) As DataTable

        Dim lsSQL As New StringBuilder
        Dim lsWhereCalusle As String
        Dim dtCustList As DataTable
        Try

            ' Oracle uses ||, nvl, lpad and substr; SQL Server uses +, isnull, space and left or
            ' right. The field order and widths listed are the same in both branches.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                lsSQL.Append(" select cast(c.branchcode as varchar2(50)) ||  ")
                lsSQL.Append(" substr('000000000' || rtrim(ltrim(cast(c.code as varchar2(50)))),2,9) ||  ")
                lsSQL.Append(" substr('0000000000000' || rtrim(ltrim(cast(a.acno as varchar2(25)))),2,13) || ")
                lsSQL.Append(" substr(CU.NumCode || lpad(' ',3),1,3) || (case a.BaseType when 2 then '10' when 3 then '20' when 4 then '30' else '00' end) ||  ")
                lsSQL.Append(" substr(nvl(c.shortname,'') || lpad(' ',35),1,35) || ")
                lsSQL.Append(" (case customertype when 1 then 'IND  ' when 2 then 'CORP ' else 'OTHER' end) ||  ")
                lsSQL.Append(" NVL(to_char(a.openingdate, 'DDMON-YYYY'),lpad(' ',10))  ")
                lsSQL.Append(" || substr((case c.statementind when 1 then (case c.statementfrq when 1 then 'Daily' when 2 then 'Weekly' when 3 then 'Fortnightly' when 4 then 'Monthly' when 5 then 'Quarterly' when 6 then 'Half Yearly' when 7 then 'Yearly' else '' end)  ")
                lsSQL.Append("    else '' end) || lpad(' ',30),1,30) ||  ")
                lsSQL.Append(" nvl(to_char(a.closingdate, 'DD-MON-YYYY'),lpad(' ',10)) || ")
                lsSQL.Append(" nvl(to_char(c.birthdate, 'DD-MON-YYYY'),lpad(' ',10)) || ")
                lsSQL.Append(" substr(nvl(c.Name,'') || lpad(' ',35),1,35) ||  ")
                lsSQL.Append(" substr(nvl(c.ResAddress1,'') || lpad(' ',35),1,35) ||  ")
                lsSQL.Append(" substr(nvl(c.ResAddress2,'') || lpad(' ',35),1,35) || ")
                lsSQL.Append(" substr(nvl(c.ResAddress3,'') || lpad(' ',35),1,35) ||  ")
                lsSQL.Append(" substr(nvl(c.ResCity,'') || lpad(' ',35),1,35) ||  ")
                lsSQL.Append(" substr(nvl(c.offphone1,'') || lpad(' ',15),1,15) ||  ")
                lsSQL.Append(" substr(nvl(c.offphone2,'') || lpad(' ',15),1,15) || ")
                lsSQL.Append(" substr(nvl(c.resphone1,'') || lpad(' ',15),1,15) ||  ")
                lsSQL.Append(" substr(nvl(c.cellphone,'') || lpad(' ',15),1,15) || ")
                lsSQL.Append(" to_char(sysdate,'DD-MON-YYYY')  ")
                lsSQL.Append(" || 'I'  ")
                lsSQL.Append(" from accounts a, customer c, Currency CU  ")
                lsSQL.Append(" Where a.CurrencyCode = CU.Code and a.CustomerNumber = c.code and nvl(C.ATMAllowed,0) = 1 ")
            Else
                'atmcardascii
                lsSQL.Append("select convert(char(4), c.branchcode) + ")
                ' Zero-padding example for SQL Server: code 123 becomes '000000000123' and
                ' Right(...,9) keeps '000000123'.
                lsSQL.Append(" Right('000000000' + rtrim(ltrim(convert(char(9),c.code))),9) + ")
                lsSQL.Append(" Right('0000000000000' + rtrim(ltrim(convert(char(13),a.acno))),13) + ")
                ' BaseType 2, 3 and 4 map to '10', '20' and '30'; any other base type gives '00'.
                lsSQL.Append(" left(CU.NumCode + space(3),3) + (case a.BaseType when 2 then '10' when 3 then '20' when 4 then '30' else '00' end) + ")
                lsSQL.Append(" left(isnull(c.shortname,'') + space(35),35) + ")
                lsSQL.Append(" (case customertype when 1 then 'IND  ' when 2 then 'CORP ' else 'OTHER' end) + ")
                ' Style 103 formats dates as dd/mm/yyyy, ten characters; a null date becomes ten
                ' spaces so the following fields do not shift.
                lsSQL.Append(" isnull(convert(char(10),a.openingdate, 103),space(10)) ")
                lsSQL.Append(" + left((case c.statementind when 1 then ")
                ' statementfrq 1 to 7 become the words shown, padded to 30 characters, but only
                ' when statementind is 1; otherwise the field is 30 spaces.
                lsSQL.Append("(case c.statementfrq when 1 then 'Daily' when 2 then 'Weekly' when 3 then 'Fortnightly' when 4 then 'Monthly' when 5 then 'Quarterly' when 6 then 'Half Yearly' when 7 then 'Yearly' else '' end) ")
                lsSQL.Append("else '' end) + space(30),30) + ")
                lsSQL.Append(" isnull(convert(char(10),a.closingdate, 103),space(10)) +          ")
                lsSQL.Append(" isnull(convert(char(10),c.birthdate, 103),space(10)) + ")
                lsSQL.Append(" left(isnull(c.Name,'') + space(35),35) + ")
                lsSQL.Append(" left(isnull(c.ResAddress1,'') + space(35),35) + ")
                lsSQL.Append(" left(isnull(c.ResAddress2,'') + space(35),35) + ")
                lsSQL.Append(" left(isnull(c.ResAddress3,'') + space(35),35) + ")
                lsSQL.Append(" left(isnull(c.ResCity,'') + space(35),35) + ")
                lsSQL.Append(" left(isnull(c.offphone1,'') + space(15),15) + ")
                lsSQL.Append(" left(isnull(c.offphone2,'') + space(15),15) + ")
                lsSQL.Append(" left(isnull(c.resphone1,'') + space(15),15) + ")
                lsSQL.Append(" left(isnull(c.cellphone,'') + space(15),15) + ")
                lsSQL.Append(" convert(char(10),getdate(),103) + 'I' ")
                lsSQL.Append(" from accounts a, customer c, Currency CU ")
                lsSQL.Append(" Where a.CurrencyCode = CU.Code and a.CustomerNumber = c.code and isnull(C.ATMAllowed,0) = 1 ")
            End If

            ' The base query already ends in a WHERE clause, so each optional filter below begins
            ' with "And".
            lsWhereCalusle = lsSQL.ToString
            'Where clause
            If StCustno > 0 AndAlso endCustNo > 0 Then
                lsWhereCalusle &= " And C.Code Between " & StCustno & " And " & endCustNo
            End If

            If StAcno > 0 AndAlso EndAcno > 0 Then
                lsWhereCalusle &= " And A.AcNo Between " & StAcno & " And " & EndAcno
            End If
            ' A non-null pOpenDate limits the output to customers whose OpenDate equals that day,
            ' formatted by GetDateStringForSQL.
            If Not IsDateNull(pOpenDate) Then
                lsWhereCalusle &= " And C.OpenDate = '" & Me.GetDateStringForSQL(pOpenDate, False) & "' "
            End If
            lsWhereCalusle &= " Order by A.AcNo "

            dtCustList = Me.OpenDataTable(lsWhereCalusle, TableName, True)

            Return dtCustList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForATMAscii", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the customer's spouse and family rows with the relation description, skipping rows
    ''' whose status is 9. Rows whose Relation has no match in Relation are left out by the join.
    ''' </summary>
    Public Function GetCustSpouseName(ByVal CustNo As Integer) As DataTable
        Dim lsSQL As String
        Try


            lsSQL = "select C.CustNO,C.SpouseName,C.Relation,C.DateofBirth,C.OCcupation,R.Descr,C.CustId ,c.spousecode from  CustomerSpouse C ,Relation R where C.CustNo = " & CustNo & " and " & _
             " R.Code = C.Relation and " & GetIsNullForSQL() & "(status,0) <> 9"
            Return OpenDataTable(lsSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustSpouseName", gModuleName, True)
        End Try
    End Function

    Function GetMaritalStatus(ByVal CustNo As Integer) As Short
        Dim lsSQL As String
        Dim lsResult As Object
        Try

            'Check for Marirl Status Y of N 
            lsSQL = "select " & Me.GetIsNullForSQL & "(Marital,0) as Marital from customer where code = " & CustNo
            ' GetIsNullForSQL in the SQL turns a null Marital value into 0, and the IsNothing
            ' check covers a customer with no row, so both give 0.
            lsResult = Me.ExecuteScalar(lsSQL, True)
            If IsNothing(lsResult) Then Return 0
            Return lsResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaritalStatus", gModuleName, True)
        Finally
            lsResult = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the customer's AnniversaryDate. When the value is null or missing, CDate(Nothing)
    ''' returns the default Date value, which callers must treat as "no date".
    ''' </summary>
    Public Function GetAnniversaryDate(ByVal CustNo As Integer) As Date
        Dim lsSQL As String
        Dim lsResult As Object
        Try

            lsSQL = "select AnniversaryDate from customer where code = " & CustNo
            lsResult = Me.ExecuteScalar(lsSQL, True)
            If IsDateNull(lsResult) Then Return CDate(Nothing)
            Return lsResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAnniversaryDate", gModuleName, True)
        Finally
            lsResult = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns one spouse or family row of a customer, picked by CustId within CustNo.
    ''' </summary>
    Public Function GetListCustId(ByVal lgCustNo As Integer, ByVal lgcustid As Integer) As DataTable
        Dim lsSQL As String
        Try

            lsSQL = "select C.CustNO,C.SpouseName,C.Relation,C.DateofBirth,C.OCcupation,R.Descr,c.CustId from " & _
                    " CustomerSpouse C ,Relation R where C.CustNo = " & lgCustNo & " and " & _
                    " R.Code = C.Relation and CustId = " & lgcustid & ""
            Return OpenDataTable(lsSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListCustId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists each customer of a branch that has at least one CustomerSpouse row. DISTINCT collapses
    ''' customers with several family rows to one line.
    ''' </summary>
    Public Function GetListFamilySumm(ByVal lgBracnh As Int64) As DataTable
        Dim lSQL As String
        Try

            lSQL = " select Distinct C.Code,c.Name from Customer C ,CustomerSpouse s " & _
                   " where  C.Code = s.CustNo and c.BranchCode =  " & lgBracnh & ""
            Return OpenDataTable(lSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListCustId", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the CustomerSpouse rows matching both the customer and spousecode, and returns what
    ''' ExecuteQuery returns, run with a 180-second timeout.
    ''' </summary>
    Public Function GetDeleteAll(ByVal lgCustNo As Integer, ByVal lgSpouseid As Integer) As Integer
        Dim lsSQL As String
        Try
            lsSQL = "delete  from CustomerSpouse where Custno =  " & lgCustNo & " and  " & _
                    "spousecode = " & lgSpouseid & ""
            Return ExecuteQuery(lsSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDeleteAll", gModuleName, True)

        End Try
    End Function
    ''' <summary>
    ''' Reads every row of customertypecontrol using the column list from dbHelper.
    ''' </summary>
    Public Function GetCustType() As DataTable
        Try
            Dim lSQL As String
            lSQL = dbHelper.GetSelectQuery("customertypecontrol")
            Return Me.OpenDataTable(lSQL, Me.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustType", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the customer's PAN and income-tax code with the IncomeTax description, limit and
    ''' rate, followed by every Customer column. The inner join returns no row when the customer's
    ''' itcode has no IncomeTax entry.
    ''' </summary>
    Function GetPanTds(ByVal pCustomerCode As Integer) As DataTable
        Try

            Dim lSQL As String
            lSQL = " select  c.Pan,c.itcode" & _
                  " ,c.Code,c.Name" & _
                  " ,i.descr,i.Limit,i.Rate, c.*" & _
                  " from  Customer c,IncomeTax i " & _
                  " where (c.itcode =i.code)" & _
                  " and c.code = " & pCustomerCode & " "

            Return Me.OpenDataTable(lSQL, Me.TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets NPACode and NPADate on AccountMaster for every account of the customer and returns True
    ''' once the update has run. For customers whose first account found is of the S_GODOWN or
    ''' INVENTORY base type, it also sets InterestIndDr.
    ''' </summary>
    Function UpdateNPACode( _
        ByVal CustomerCode As Long, _
        ByVal NPACode As Integer, _
        ByVal NPADate As Object, Optional ByVal interestIndDr As Short = 0) As Object
        Dim blnResult As Boolean = False
        Try
            Dim strSQL As String
            Dim strNPADate As String = ""
            ' A real date is written as a quoted literal in SQLDATEFORMAT; a null date becomes the
            ' bare word NULL so the column is cleared. Example: NPADate Nothing gives
            ' NPADate=NULL.
            If Not IsDateNull(NPADate) Then
                strNPADate = "'" & CDate(NPADate).ToString(SQLDATEFORMAT(False)) & "'"
            Else
                strNPADate = "NULL"
            End If
            Dim iAcBaseType As Integer
            ' Only one account's base type is read: Rownum <2 on Oracle and TOP 1 on SQL Server.
            ' Which account that is depends on the database's row order.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                iAcBaseType = Me.ExecuteScalar("select basetype from accounts where customernumber=" & CustomerCode & " and Rownum <2 ", True)
            Else
                iAcBaseType = Me.ExecuteScalar("select top 1 basetype from accounts where customernumber=" & CustomerCode, True)
            End If
            Select Case iAcBaseType
                Case Enums.EnumClass.BaseTypeEnum.S_GODOWN, Enums.EnumClass.BaseTypeEnum.INVENTORY
                    ' Format slots {0} to {3} hold NPACode, the date text, the customer number and
                    ' interestIndDr. The WHERE subquery picks every AcNo owned by the customer.
                    strSQL = String.Format("UPDATE AccountMaster SET NPACode={0},NPADate={1},InterestIndDr={3} WHERE AcNo IN(SELECT AcNo FROM Accounts WHERE CustomerNumber={2})", NPACode, strNPADate, CustomerCode, interestIndDr)
                Case Else
                    strSQL = String.Format("UPDATE AccountMaster SET NPACode={0},NPADate={1} WHERE AcNo IN(SELECT AcNo FROM Accounts WHERE CustomerNumber={2})", NPACode, strNPADate, CustomerCode)
            End Select

            ExecuteQuery(strSQL, True, 180)
            blnResult = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateNPACode", gModuleName, True)
        End Try
        Return blnResult
    End Function
    ''' <summary>
    ''' Reads Customer.BaseType as a Short. A DBNull value leaves the result at 0.
    ''' </summary>
    Function GetCustomerBaseType(ByVal CustNo As Int64) As Short
        Dim iCustBaseType As Integer
        Dim strSQL As String
        Dim oResult As Object
        Try
            iCustBaseType = 0
            strSQL = "SELECT BaseType FROM Customer WHERE Code=" & CustNo
            oResult = Me.ExecuteScalar(strSQL, True)
            If Not IsDBNull(oResult) Then
                iCustBaseType = CShort(oResult)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerBaseType", gModuleName, True)
        End Try
        Return iCustBaseType
    End Function

    ''' <summary>
    ''' Finds the owning customer and that customer's base type for an account and returns them
    ''' through pCustNo and pCustBaseType. The function result is True only when the account exists.
    ''' </summary>
    Public Function GetCustNoAndBaseType(ByVal pAcNo As Int64, ByRef pCustNo As Int64, ByRef pCustBaseType As Short) As Boolean
        Dim dtCustDtls As DataTable
        Dim lsSQL As String
        Try
            lsSQL = "SELECT a.CustomerNumber,c.BaseType FROM Accounts a, Customer c WHERE a.CustomerNumber=c.Code AND a.AcNo=" & pAcNo
            dtCustDtls = Me.OpenDataTable(lsSQL, "", True)
            ' Both outputs are reset to 0 before the check, so an unknown account leaves zeros
            ' instead of the caller's old values.
            pCustNo = 0 : pCustBaseType = 0
            If Not (dtCustDtls Is Nothing) AndAlso dtCustDtls.Rows.Count > 0 Then
                GetCustNoAndBaseType = True
                pCustNo = dtCustDtls.Rows(0)("CustomerNumber")
                pCustBaseType = dtCustDtls.Rows(0)("BaseType")
            End If
            ' The table is cleared and disposed here once its values have been copied into the
            ' ByRef outputs.
            If Not (dtCustDtls Is Nothing) Then dtCustDtls.Clear() : dtCustDtls.Dispose() : dtCustDtls = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustNoAndBaseType", gModuleName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns details of the account's owner (base types of customer and account, minor flag,
    ''' guardian) and SignAtAccount, with a null SignAtAccount shown as 0.
    ''' </summary>
    Public Function GetCustDetailsByAcNo(ByVal pAcNo As Int64) As DataTable
        Dim lsSQL As String
        Try
            lsSQL = "SELECT a.CustomerNumber,c.BaseType as CustBaseType, c.Minor, c.GuardianCustNo, c.GuardianName,a.BaseType as AcBaseType ," & GetIsNullForSQL() & "(a.SignAtAccount,0) as SignAtAccount " & _
                " FROM Accounts a, Customer c WHERE a.CustomerNumber=c.Code AND a.AcNo=" & pAcNo
            Return Me.OpenDataTable(lsSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustDetailsByAcNo", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Selects customers allowed RAT access, excluding status 9, with branch and contact details
    ''' for PIN generation. pGenMode 0 keeps customers with no RATPassword, 1 keeps those who
    ''' already have one, and any other value applies no password filter.
    ''' </summary>
    Public Function GetRsForRATPinGenerate(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, _
    Optional ByVal pGenMode As Short = 0) As DataTable

        Dim dtCust As DataTable
        Dim strSQL As String = ""

        Try


            strSQL = "Select distinct B.Code as BranchCode," & _
                    " B.Name as BranchName," & _
                    " C.Code as CustId," & _
                    " C.Name," & _
                    "C.ResAddress1 as CAddr1, C.ResAddress2 as CAddr2, C.ResAddress3 as CAddr3," & _
                    "C.ResCity as CCity, C.ResPin as CPinCode," & _
                    " C.ResPhone1 as CPhone1, C.ResPhone2 as CPhone2," & _
                    " C.EmailID, C.PAN " & _
                    " From BranchMaster B, Customer C" & _
                    " where C.BranchCode = B.Code And " & GetIsNullForSQL() & "(C.RATAllowed,0) = 1 and (" & _
                    GetIsNullForSQL() & "(C.Status,0) <> 9 OR C.Status Is Null) "
            ' Oracle stores an empty string as NULL, so the Oracle branch uses a single space as
            ' the null default and compares against ' '. The SQL Server branch compares against
            ' ''.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                If pGenMode = 0 Then
                    strSQL = strSQL & "And " & GetIsNullForSQL() & "(C.RATPassword,' ') = ' '"
                ElseIf pGenMode = 1 Then
                    strSQL = strSQL & "And " & GetIsNullForSQL() & "(C.RATPassword,' ') <> ' '"
                End If
            Else
                If pGenMode = 0 Then
                    strSQL = strSQL & "And " & GetIsNullForSQL() & "(C.RATPassword,'') = ''"
                ElseIf pGenMode = 1 Then
                    strSQL = strSQL & "And " & GetIsNullForSQL() & "(C.RATPassword,'') <> ''"
                End If
            End If
            If pBranch <> "" Then
                ' Val turns the branch text into a number, so non-numeric text becomes 0 and
                ' matches no branch code.
                strSQL += " AND B.CODE=" & Val(pBranch) & " "
            End If
            ' IsNothing on an Integer is always False, so only the > 0 test decides; 0 or a
            ' negative number leaves that end of the range open.
            If Not IsNothing(pFromCustId) AndAlso pFromCustId > 0 Then
                strSQL += " AND C.Code >= " & pFromCustId & " "
            End If
            If Not IsNothing(pToCustId) AndAlso pToCustId > 0 Then
                strSQL += " AND C.Code <= " & pToCustId & " "
            End If
            strSQL += " ORDER BY B.Code, C.Code"
            dtCust = OpenDataTable(strSQL, TableName, True)

            Return dtCust
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForRATPinGenerate", gModuleName, True)
        End Try

    End Function
    'Password printing
    Public Function GetRsForRATPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, _
        Optional ByVal pCustIds As String = "", Optional ByVal pPrintMode As Short = 0) As DataTable
        Dim dtCust As DataTable
        Dim strSQL As String = ""

        Try

            ' Selects customers with RAT access and a stored RATPassword, together with branch
            ' address fields, for printing PIN letters. It has the same branch and code-range
            ' filters as GetRsForRATPinGenerate, plus an optional explicit list of codes.
            strSQL = "Select distinct B.Code as BranchCode," & _
                    " B.Name as BranchName," & _
                    " C.Code as CustId," & _
                    " C.Name as CName," & _
                     " B.ADDRESS1 AS BADD1,B.ADDRESS2 AS BADD2,B.ADDRESS3 AS BADD3,B.CITY AS BCITY,B.PIN AS BPINCODE,B.STATE AS BSTATE," & _
                    " C.ResAddress1 as CAddr1, C.ResAddress2 as CAddr2, C.ResAddress3 as CAddr3," & _
                    "C.ResCity as CCity, C.ResPin as CPinCode," & _
                    " C.ResPhone1 as CPhone1, C.ResPhone2 as CPhone2," & _
                    " C.EmailID, C.PAN, C.RATPassword " & _
                     " From BranchMaster B, Customer C " & _
                    " Where C.BranchCode = B.Code And " & GetIsNullForSQL() & "(C.Status,0) <> 9  And " & GetIsNullForSQL() & "(C.RATAllowed,0) = 1  And " & GetIsNullForSQL() & "(C.RATPassword,' ') <> ' ' "

            If pBranch <> "" Then strSQL += " AND B.CODE=" & Val(pBranch) & " "
            If Not IsNothing(pFromCustId) AndAlso pFromCustId > 0 Then
                strSQL += " AND C.Code >= " & pFromCustId & " "
            End If
            If Not IsNothing(pToCustId) AndAlso pToCustId > 0 Then
                strSQL += " AND C.Code <= " & pToCustId & " "
            End If
            If Not IsNothing(pCustIds) AndAlso pCustIds <> "" Then
                ' The caller's list goes through ToNumberList first, so only canonical numbers go
                ' into the IN clause.
                strSQL += " AND C.Code in (" & ToNumberList(pCustIds) & ") "
            End If

            strSQL += " ORDER BY B.Code, C.Code"
            dtCust = OpenDataTable(strSQL, TableName, True)

            Return dtCust
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForRATPinPrinting", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Clears RATAllowed and RATPassword for every code in the comma-separated list, after
    ''' ToNumberList has checked the list.
    ''' </summary>
    Public Function DeActivateRATPins(ByVal pCustIds As String) As Boolean
        Try
            Me.ExecuteQuery("UPDATE Customer SET RATAllowed=Null, RATPassword=Null WHERE Code IN (" & ToNumberList(pCustIds) & ")", True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeActivateRATPins", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets a new RAT PIN for one customer and logs a history entry when it differs. The PIN is
    ''' either pNewPIN or a random 4-digit value. It is stored 3DES-encrypted through
    ''' clsFunctions.Encrypt3Des, and an IB PIN history row is written when the stored value
    ''' changes.
    ''' </summary>
    Public Function GeneratePin(ByVal pCustId As Integer, ByVal pWorkingDate As Date, _
                                ByVal pOpr As Integer, ByVal pTerminalId As Integer, _
                                ByVal pClientIP As String, _
                                Optional ByVal pNewPIN As String = "") As Boolean
        Dim lName As Object
        Dim lCode As Long
        Dim strPin As String

        Dim objGenFuncs As Solroza.General.clsFunctions
        Dim objIB As dIBUserMaster
        Try
            ' lName keeps the previously stored encrypted password, with DBNull changed to "", so
            ' it can be compared with the new value and recorded as the old value in the history
            ' row.
            lName = Me.ExecuteScalar("Select RATPassword from Customer where Code=" & pCustId, True)
            If IsDBNull(lName) Then lName = ""

            objGenFuncs = New Solroza.General.clsFunctions()
            If pNewPIN = "" Then
                Using rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
                    Dim randomBytes(7) As Byte
                    rng.GetBytes(randomBytes)
                    ' Eight cryptographic random bytes are read as an unsigned 64-bit number and
                    ' reduced modulo 10^12 so the value fits in a Long.
                    lCode = CLng(BitConverter.ToUInt64(randomBytes, 0) Mod 1000000000000UL)
                End Using
                ' Right keeps the last four decimal digits. For example, 123456789012 gives
                ' "9012".
                strPin = Right(CStr(lCode), 4)
            Else
                strPin = pNewPIN
            End If

            strPin = objGenFuncs.Encrypt3Des(strPin, Solroza.General.clsFunctions.eSoftware.swCBS)
            Me.ExecuteQuery("UPDATE Customer SET RATPassword='" & strPin & "' WHERE Code = " & pCustId, True, 180)
            ' The old and new values are compared in encrypted form, so no history row is added
            ' when the encrypted text is unchanged.
            If CStr(lName) <> strPin Then
                objIB = New dIBUserMaster()
                objIB.AddInIBPinGenerateHistory(ChequeBook.IBPINPrinted.PIN_PRINTED, pCustId, "", lName, strPin, Now, pWorkingDate, pOpr, _
                                                                         pTerminalId, pClientIP)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GeneratePin", gModuleName, True)
        Finally
            objIB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds active customers whose chosen identity field exactly matches sDesc, ignoring case and
    ''' surrounding spaces, and lists each with their active accounts. pInd selects the column: 1
    ''' PAN, 2 passport, 3 licence, 4 citizen id, 5 cell phone, 6 name.
    ''' </summary>
    Public Function GetListByPANOrPassportOrLicence(ByVal sDesc As String, ByVal pInd As Short) As DataTable
        Dim strSql As String
        Dim strColumn As String
        Dim dtResult As DataTable
        Dim dtList As New DataTable
        Try
            ' Out-of-range selectors fall back to PAN, so strColumn is always set before it is
            ' used in the SQL.
            If pInd < 1 Or pInd > 6 Then pInd = 1

            Select Case pInd
                Case 1 : strColumn = "c.PAN"
                Case 2 : strColumn = "c.PassportNumber"
                Case 3 : strColumn = "c.LicenceNo"
                Case 4 : strColumn = "c.CitizenId"
                Case 5 : strColumn = "c.CellPhone"
                Case 6 : strColumn = "c.Name"
            End Select

            ' The left outer joins keep customers who have no active account; their rows carry
            ' null AcNo and AlphaCode.
            strSql = "SELECT c.Code,c.Name,A.AcNo,At.AlphaCode " & _
              "FROM Customer c " & _
              "left outer join Accounts a on c.code=a.customernumber And " & GetIsNullForSQL() & "(a.Status,0)<>9 " & _
              " left outer join AccountType at on a.actype=at.code and a.currencycode=at.currencycode " & _
              " WHERE " & GetIsNullForSQL() & "(c.Status,0)<>9 " & _
              " AND UPPER(" & strColumn & ")='" & Replace(sDesc.Trim.ToUpper, "'", "''") & "'" & _
              " Order by C.Code,A.AcNo"

            dtList = Me.OpenDataTable(strSql, "Cust", True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByPANOrPassportOrLicence", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Stamps LastAcCloseDate on the customer when the customer has no account left whose status is
    ''' other than 9. It returns True whether or not the stamp was written.
    ''' </summary>
    Public Function UpdateLastAcCloseDateForCustomer(ByVal pCustNo As Integer, ByVal pCloseDate As Date) As Boolean
        Try
            Dim lCount As Object
            Dim lSQL As String

            lSQL = "Select Count(AcNo) from Accounts where " & Me.GetIsNullForSQL & "(Status,0)<>9 and CustomerNumber=" & pCustNo
            lCount = Me.ExecuteScalar(lSQL, True)
            ' A null count is treated like zero, so the date is written in that case too.
            If IsDBNull(lCount) OrElse lCount = 0 Then
                lSQL = "Update Customer Set LastAcCloseDate = '" & Me.GetDateStringForSQL(pCloseDate, False) & "' Where Code=" & pCustNo
                Me.ExecuteQuery(lSQL, True, 180)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLastAcCloseDateForCustomer", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Clears the inoperative flag, the inoperative date and LastAcCloseDate in one update. The
    ''' return value -1 is the numeric value of True in VB.
    ''' </summary>
    Public Function MarkCustomerOperative(ByVal pCustNo As Integer) As Integer
        Try
            Dim lSQL As String

            lSQL = "Update Customer Set IsInoperative = null, InOperativeDate = null, LastAcCloseDate = null Where Code=" & pCustNo
            Me.ExecuteQuery(lSQL, True, 180)
            Return -1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkCustomerOperative", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Marks every customer carrying the given employee id as retired. For each match it adds an
    ''' EmployeeRetireHistory row, and for each active account or deposit it adds a Remarks row and
    ''' a retireemployeeac row with status 0. Then it clears the staff link, disables the matching
    ''' Users login and saves the history rows. It returns the number of customers matched, or 0
    ''' when none matched.
    ''' </summary>
    Public Function MareEmployeeAsRetire(ByVal pEmpId As String, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pRetireReason As Short) As Integer
        Dim dtCust As DataTable = Nothing
        Dim dtAcList As DataTable
        Dim drowAc As DataRow
        Dim dtRetireAc As DataTable = Nothing
        Dim retirereason As String
        Dim strsql As String
        Try
            ' Matching is case-insensitive on trimmed EmpId. The same normalised value is used
            ' again later in the Customer and Users updates.
            strsql = "select EmpId,Code from Customer where UPPER(EmpId)='" & Replace(pEmpId.Trim.ToUpper, "'", "''") & "' "
            dtCust = Me.OpenDataTable(strsql, "", True)
            If dtCust Is Nothing OrElse dtCust.Rows.Count = 0 Then Return 0
            ' All remark texts and history rows use the bank working date; EntryTime uses the
            ' machine clock.
            Dim pCurrDate As Date = Me.getBankWorkingDate
            ' "where 1=2" returns no rows but gives an empty table with the EmployeeRetireHistory
            ' schema, so new rows can be added and saved with UpdateDataTable.
            dtRetireAc = Me.OpenDataTable(dbHelper.GetSelectQuery("EmployeeRetireHistory") & " where 1=2", "EmployeeRetireHistory", True)
            For Each dr As DataRow In dtCust.Rows
                drowAc = dtRetireAc.NewRow
                drowAc("EmpId") = dr("EmpId")
                drowAc("CustNo") = dr("Code")
                drowAc("WorkingDate") = pCurrDate
                drowAc("EntryTime") = Now
                drowAc("Opr") = pOpr
                drowAc("Node") = pNode
                drowAc("RetireReason") = pRetireReason
                drowAc("Status") = 1
                dtRetireAc.Rows.Add(drowAc)
                'dataupdate to accounts and deposit

                dtAcList = Me.OpenDataTable("select AcNo,0 as DepositNumber, BranchCode from accounts where status <> 9 and basetype not in(1,6) and Customernumber=" & dr("Code") & " union all " & _
                                            "select AcNo,DepositNumber,BranchCode from depositmaster where status <> 9 and Acno in(select acno from accounts where Customernumber=" & dr("Code") & ")", "", True)
                Dim objRemark As New dRemarks
                ' The reason code becomes the word placed in each account remark. Codes 1 to 6
                ' match the CASE in GetEmploeeRetirementList, and any other code leaves the word
                ' blank.
                Select Case pRetireReason
                    Case 1
                        retirereason = "VRS"
                    Case 2
                        retirereason = "SUSPENTION"
                    Case 3
                        retirereason = "DEATH"
                    Case 4
                        retirereason = "DISABILITY"
                    Case 5
                        retirereason = "RESIGNATION"
                    Case 6
                        retirereason = "TERMINATION"
                    Case Else
                        retirereason = ""
                End Select
                Dim drAc As DataRow
                ' dtAcList combines the customer's accounts that are not status 9 and not base
                ' type 1 or 6, with DepositNumber 0, and the customer's deposits that are not
                ' status 9 with their real deposit number. Each pair gets one remark and one
                ' retireemployeeac row.
                For Each drAc In dtAcList.Rows
                    ' Oracle has no identity column for Remarks here, so Auto is taken from
                    ' SEQ_Remarks.NextVal. The SQL Server insert leaves Auto out.
                    If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        Me.ExecuteQuery("Insert into Remarks (Auto,BranchCode,AcNo,DepositNumber,Remarks,type,Status) values(SEQ_Remarks.NextVal," &
                                        drAc("BranchCode") & "," & drAc("AcNo") & "," & drAc("DepositNumber") & ",'" & " Status of Employee Marked as " & retirereason & " on " & pCurrDate.ToString("dd-MMM-yyyy") & "',1,0)", True, 180)

                    Else
                        Me.ExecuteQuery("Insert into Remarks (BranchCode,AcNo,DepositNumber,Remarks,type,Status) values(" & drAc("BranchCode") & "," & drAc("AcNo") & "," & drAc("DepositNumber") & ",'" & " Status of Employee Marked as " & retirereason & " on " & pCurrDate.ToString("dd-MMM-yyyy") & "',1,0)", True, 180)

                    End If
                    ' Status 0 marks the account as pending; GetEmploeeRetirementList lists these
                    ' rows and UpdateStatusOfEmpretirement later sets them to 1.
                    Me.ExecuteQuery("Insert into retireemployeeac (CustNo,AcNo,DepositNumber,Status) values(" & dr("Code") & "," & drAc("AcNo") & "," & drAc("DepositNumber") & ",0)", True, 180)
                Next
                dtAcList = Nothing
            Next
            ' This runs after the loop because it nulls EmpId. Running it earlier would make the
            ' customers impossible to find by employee id.
            Me.ExecuteQuery("Update Customer set Staff=Null,EmpId=Null where UPPER(EmpId)='" & Replace(pEmpId.Trim.ToUpper, "'", "''") & "' ", True, 180)
            Me.ExecuteQuery("Update Users set Disabled=1 where UPPER(EmployeeId)='" & Replace(pEmpId.Trim.ToUpper, "'", "''") & "' ", True, 180)
            ' On Oracle each history row gets its Auto key from seq_EmployeeRetireHistory before
            ' saving; on SQL Server the column is left for the database to fill.
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                Dim dr As DataRow
                For Each dr In dtRetireAc.Rows
                    dr("Auto") = Me.GetNextSequenceValue("seq_EmployeeRetireHistory")
                Next
            End If
            Me.UpdateDataTable(dtRetireAc)

            ' The count comes from dtCust, which is disposed in Finally only after this value has
            ' been computed.
            Return dtCust.Rows.Count
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MareEmployeeAsRetire", gModuleName, True)
        Finally
            If dtCust IsNot Nothing Then dtCust.Rows.Clear() : dtCust.Dispose() : dtCust = Nothing
            If dtRetireAc IsNot Nothing Then dtRetireAc.Rows.Clear() : dtRetireAc.Dispose() : dtRetireAc = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Lists retirement account rows still at status 0, with the customer, employee id, account
    ''' name, deposit number, retirement date and reason word. pCustNo 0 lists every customer; any
    ''' other value limits the list to that customer.
    ''' </summary>
    Public Function GetEmploeeRetirementList(Optional ByVal pCustNo As Integer = 0) As DataTable

        Try
            Dim strsql As String

            strsql = "select a.Customernumber,e.empid,A.Acno,A.name,r.depositnumber,r.Status,e.workingdate as RetireDate, " & _
                    " case " & _
                    " when e.retirereason = 1 then 'VRS'" & _
                    " when e.retirereason = 2 then 'SUSPENTION'" & _
                    " when e.retirereason = 3 then 'DEATH'" & _
                    " when e.retirereason = 4 then 'DISABILITY'" & _
                    " when e.retirereason = 5 then 'RESIGNATION'" & _
                    " when e.retirereason = 6 then 'TERMINATION'" & _
                    " else ''" & _
                    " end as Reason " & _
                    " from retireemployeeac r,accounts a,employeeretirehistory e where r.acno =a.acno " & _
                    "and r.custno = a.customernumber  and e.custno = r.custno and r.status = 0 "

            If Not pCustNo = 0 Then
                strsql += " and a.customernumber = " & pCustNo
            End If

            strsql += " order by a.Customernumber,a.Acno,e.WorkingDate "

            Return Me.OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmploeeRetirementList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets one retireemployeeac row to status 1 and records the operator and node. The row is
    ''' identified by customer, account and deposit number, with deposit 0 for plain accounts. It
    ''' returns ExecuteQuery's result.
    ''' </summary>
    Public Function UpdateStatusOfEmpretirement(ByVal pCustNo As Integer, ByVal pAcNo As Double, ByVal pDepositNumber As Integer, ByVal pOpr As Integer, ByVal pNodeId As Integer) As Integer
        Dim strSQL As String

        Try
            strSQL = "update retireemployeeac set status = 1,opr=" & pOpr & ",entryNode =" & pNodeId & " where CustNo = " & pCustNo & " and AcNo=" & pAcNo & " and DepositNumber = " & pDepositNumber

            Return Me.ExecuteQuery(strSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatusOfEmpretirement", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists active customers, those with status other than 9, with code, name, PAN and the
    ''' residential address lines joined without separators into Address. Each optional argument
    ''' adds one AND filter, and its default value leaves that filter out.
    ''' </summary>
    Public Function GetCustomerList(Optional ByVal fromBranchCode As Integer = 0, Optional ByVal toBranchCode As Integer = 0, _
    Optional ByVal pCustBaseType As Integer = 0, Optional ByVal pPanNo As String = "", Optional ByVal pNonTD As Short = 0, _
    Optional ByVal pAcExist As Boolean = False, Optional ByVal pNameLike As String = "") As DataTable
        Dim lsSQL As New StringBuilder
        Try

            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                lsSQL.Append(" select Code,name,Pan,trim(nvl(ResAddress1,'')) || trim(nvl(ResAddress2,'')) ||  ")
                lsSQL.Append(" trim(nvl(ResAddress3,'')) || trim(nvl(ResCity,'')) Address ")
                lsSQL.Append(" from customer where nvl(status,0) <> 9 ")
            Else
                lsSQL.Append(" select Code,name,Pan, ltrim(rtrim(isnull(ResAddress1,''))) +  ")
                lsSQL.Append(" ltrim(rtrim(isnull(ResAddress2,''))) + ltrim(rtrim(isnull(ResAddress3,''))) +  ")
                lsSQL.Append(" ltrim(rtrim(isnull(ResCity,''))) Address ")
                lsSQL.Append(" from customer where isnull(status,0) <> 9 ")
            End If

            ' A branch range is applied only when both ends are non-zero.
            If fromBranchCode <> 0 AndAlso toBranchCode <> 0 Then
                lsSQL.Append(" and branchcode between " & fromBranchCode & " and " & toBranchCode)
            End If
            If pCustBaseType <> 0 Then
                lsSQL.Append(" and basetype = " & pCustBaseType)
            End If

            ' String.Concat with "" lets a Nothing argument pass the blank test without raising an
            ' exception. PAN is matched exactly and without regard to case.
            If String.Concat(pPanNo, "").Trim <> "" Then lsSQL.Append(" and UPPER(Pan) = '" & Replace(String.Concat(pPanNo, "").ToUpper, "'", "''") & "' ")
            ' pNonTD 1 keeps customers owning at least one active account whose base type is not
            ' 6. pAcExist keeps customers owning any active account.
            If pNonTD = 1 Then lsSQL.Append(" and Code in (select customernumber from accounts where customernumber is not null and basetype<>6 and (status is null or status<>9)) ")
            If pAcExist Then lsSQL.Append(" and Code in (select customernumber from accounts where customernumber is not null and (status is null or status<>9)) ")
            ' The name filter is a contains match: the value is wrapped in % on both sides,
            ' upper-cased, and has its quotes doubled.
            If String.Concat(pNameLike, "").Trim <> "" Then lsSQL.Append(" and UPPER(Name) Like '%" & Replace(String.Concat(pNameLike, "").ToUpper, "'", "''") & "%' ")
            Return Me.OpenDataTable(lsSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerList", gModuleName, True)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Merges one or more customer numbers in mappedCustNo into mainCustNo. All statements run in a
    ''' single transaction: accounts, joint names, guardians, signatories, nominees, cards, CAMS, IB
    ''' users and other customer-keyed tables are repointed to the main number. Blank contact fields
    ''' on the main customer are filled from the mapped ones, the mapped customers get status 9, and
    ''' the change is logged. pAcNo &gt; 0 moves only that one account. Any failure rolls the whole
    ''' transaction back.
    ''' </summary>
    Public Function UpdateCustomerNo(ByVal mainCustNo As Integer, ByVal mappedCustNo As String, ByRef sAcNo As String, ByRef sJoint As String, ByRef sGuardian As String, _
                                        ByRef sSignatories As String, ByRef sNominees As String, ByRef sSuretyMaster As String, _
                                        ByVal pOpr As Integer, ByVal pNode As Integer, _
                                        ByVal pWorkingDate As Date, Optional ByVal pAcNo As Int64 = 0) As Boolean
        Dim cn As System.Data.Common.DbConnection
        Dim trn As System.Data.Common.DbTransaction
        Dim sQuery As New StringBuilder
        Dim sAcMapped As String = ""
        Dim sMQuery As New StringBuilder
        Try
            Dim dtX As DataTable
            Dim iResult As Object
            Dim drrow As DataRow
            ' The checked list decides the SQL operator. For example, "105, 107" gives "105,107"
            ' and then " In (105,107) ", while "105" gives " = 105 ".
            Dim sCustList As String = ToNumberList(mappedCustNo)
            If sCustList.Contains(",") Then
                sAcMapped = " In (" & sCustList & ") "
            Else
                sAcMapped = " = " & sCustList & " "
            End If
            Dim iBankNature As Short = getBankNature()
            ' The account snapshot for the history log is read before the transaction starts and
            ' before Accounts is repointed, so it lists the accounts that are about to move.
            If pAcNo > 0 Then
                dtX = OpenDataTable("Select CustomerNumber,AcNo,Name From Accounts where AcNo = " & pAcNo & " and CustomerNumber<>" & mainCustNo, "", True)
            Else
                dtX = OpenDataTable("Select CustomerNumber,AcNo,Name From Accounts where CustomerNumber " & sAcMapped & " and CustomerNumber<>" & mainCustNo, "", True)
            End If
            For Each drrow In dtX.Rows
                ' Each entry is "AcNo-Name,". Hyphens, commas and semicolons in the name become
                ' spaces and quotes become backticks, so the log text keeps its own separators and
                ' stays a valid SQL literal.
                sMQuery.Append(drrow("AcNo") & "-" & drrow("Name").ToString.Trim.Replace("-", " ").Replace(",", " ").Replace("'", "`").Replace(";", " ") & ",")
            Next
            ' Every statement from here on is given the same cn and trn, so they commit or roll
            ' back together.
            cn = cnOpenSP()
            trn = cn.BeginTransaction

            If pAcNo > 0 Then
                sQuery.Append(" Update Accounts set CustomerNumber =" & mainCustNo & " where AcNo In (" & pAcNo & ") ")
            ElseIf iBankNature = Enums.EnumClass.BankNatureEnum.VCB Then
                sQuery.Append(" Update Accounts set CustomerNumber =" & mainCustNo & " where CustomerNumber " & sAcMapped)
            Else
                ' For banks other than the VCB nature, accounts also take the main customer's
                ' name. Max(name) reduces the subquery to a single value.
                sQuery.Append(" Update Accounts set CustomerNumber =" & mainCustNo & ",name=(select Max(name) from customer where code=" & mainCustNo & ") where CustomerNumber " & sAcMapped)
            End If

            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update jointnames
            If iBankNature = Enums.EnumClass.BankNatureEnum.VCB Then
                sQuery.Append(" Update jointnames set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            Else
                sQuery.Append(" Update jointnames set CustNo =" & mainCustNo & " ,name=(select Max(name) from jointnames where custno=" & mainCustNo & " ) where CustNo " & sAcMapped)
            End If

            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0

            If iBankNature = Enums.EnumClass.BankNatureEnum.VCB Then
                sQuery.Append(" Update Customer set GuardianCustNo =" & mainCustNo & " where GuardianCustNo " & sAcMapped)
            Else
                sQuery.Append(" Update Customer set GuardianCustNo =" & mainCustNo & ",GuardianName=(select Max(name) from customer where code=" & mainCustNo & ") where GuardianCustNo " & sAcMapped)
            End If

            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0

            'Update Signatories
            sQuery.Append(" Update Signatories set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0

            'Update Nominees 
            sQuery.Append(" Update Nominees set NomineeCustNo =" & mainCustNo & " where NomineeCustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update SuretyMaster 
            sQuery.Append(" Update SuretyMaster set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update CustomerCardRequest 
            sQuery.Append(" Update CustomerCardRequest set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update CustomerCards 
            sQuery.Append(" Update CustomerCards set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update CustomerNominee 
            sQuery.Append(" Update CustomerNominee set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update CustomerRemarks 
            sQuery.Append(" Update CustomerRemarks set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update CustomerSpouse 
            sQuery.Append(" Update CustomerSpouse set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update FDODActivation 
            sQuery.Append(" Update FDODActivation set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update InspectionTransaction 
            sQuery.Append(" Update InspectionTransaction set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update LockerWaiting 
            sQuery.Append(" Update LockerWaiting set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update StatementPrintLog 
            sQuery.Append(" Update StatementPrintLog set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            'Update StockTransaction 
            sQuery.Append(" Update StockTransaction set CustNo =" & mainCustNo & " where CustNo " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0

            'CAMS Account no
            sQuery.Append(" Update CAMSAccountMaster set CustomerNumber =" & mainCustNo & " where CustomerNumber " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update IBUserMaster set CustId =" & mainCustNo & " where CustId " & sAcMapped)
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0

            ' This and the following updates copy a field from the mapped customers only when the
            ' main customer's value is null or blank. MAX picks one value when several mapped
            ' customers have it.
            sQuery.Append("Update Customer set EmailAllowed = (select MAX(EmailAllowed) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (EmailAllowed is null or EmailAllowed =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set EBankAllowed = (select MAX(EmailAllowed) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (EBankAllowed is null or EBankAllowed ='')")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set ATMAllowed = (select MAX(ATMAllowed) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (ATMAllowed is null or ATMAllowed =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set ATMpassword = (select MAX(ATMpassword) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (ATMpassword is null or ATMpassword ='')")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set WAPAllowed = (select MAX(WAPAllowed) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (WAPAllowed is null or WAPAllowed =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set cellno1 = (select MAX(cellno1) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (cellno1 is null or cellno1 =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set CellProvider1 = (select MAX(CellProvider1) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (CellProvider1 is null or CellProvider1 =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set cellno2 = (select MAX(cellno2) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (cellno2 is null or cellno2 =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set CellProvider2 = (select MAX(CellProvider2) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (CellProvider2 is null or CellProvider2 =0)")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set CellPhone = (select MAX(CellPhone) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (CellPhone is null or CellPhone ='')")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            sQuery.Append("Update Customer set Emailid = (select MAX(Emailid) from Customer where Code " & sAcMapped & ") where code=" & mainCustNo & " and (Emailid is null or Emailid ='')")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            ' Cell details are copied only when the main customer has none, and only the first
            ' mapped row is inserted.
            iResult = Me.ExecuteScalar("select count(*) from CustCellDetails where CustId=" & mainCustNo, cn, trn)
            If Val(iResult & "") = 0 Then
                dtX = OpenDataTable("select " & dbHelper.GetFieldNames("CustCellDetails") & " from CustCellDetails where CustId " & sAcMapped & "", cn, trn, "")
                If dtX.Rows.Count > 0 Then
                    ' CellNo is written as a quoted string, while ProviderId and Status go in as
                    ' bare values.
                    sQuery.Append("Insert into CustCellDetails (CustId,CellNo,ProviderId,Status) values (" & mainCustNo & ",'" & dtX.Rows(0).Item("CellNo") & "'," & dtX.Rows(0).Item("ProviderId") & "," & dtX.Rows(0).Item("Status") & ") ")
                    ExecuteQuery(sQuery.ToString, cn, trn)
                    sQuery.Length = 0
                End If
            End If
            ' The main number is excluded, so listing it among the mapped numbers does not close
            ' the main customer.
            sQuery.Append(" Update Customer set status =9 where code " & sAcMapped & " and code<>" & mainCustNo & "")
            ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            ' No history row is written when the mapped list is just the main number itself.
            ' Otherwise Oracle takes the history key from a sequence and SQL Server omits it.
            If mappedCustNo.Split(",").Length = 1 And Val(mappedCustNo.Split(",")(0)) = mainCustNo Then
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' MappedCustNo is cut to 1000 characters. AcNoList holds the snapshot from before
                ' the update, without its trailing comma.
                sQuery.Append(" Insert Into CustNoChangeHistory(Auto,CustNo,MappedCustNo,Opr,Node,CorrDate,CorrTime,AcNoList) " & _
                              " values (SEQ_CustNoChangeHistory.NextVal," & mainCustNo & ",'" & Left(sCustList, 1000) & "', " & pOpr & "," & pNode & ",'" & Me.GetDateStringForSQL(pWorkingDate, False) & "',sysdate,'" & sMQuery.ToString.TrimEnd(",") & "')")
                ExecuteQuery(sQuery.ToString, cn, trn)
                sQuery.Length = 0
            Else
                sQuery.Append(" Insert Into CustNoChangeHistory(CustNo,MappedCustNo,Opr,Node,CorrDate,CorrTime,AcNoList) " & _
                " values (" & mainCustNo & ",'" & Left(sCustList, 1000) & "', " & pOpr & "," & pNode & ",'" & Me.GetDateStringForSQL(pWorkingDate, False) & "',getdate(),'" & sMQuery.ToString.TrimEnd(",") & "')")
                ExecuteQuery(sQuery.ToString, cn, trn)
                sQuery.Length = 0
            End If



            ' When the ENCRYPTED app setting is "1", CustUpdateMapping holds encrypted numbers, so
            ' both numbers are left-padded to nine digits and encrypted the same way before
            ' matching. For example, 105 becomes "000000105" before encryption.
            If System.Configuration.ConfigurationManager.AppSettings("ENCRYPTED") & "" = "1" Then
                Dim objOldfunctions As New Solroza.General.clsFunctions
                Dim strOldCustNo, strNewCustNo As String
                strOldCustNo = objOldfunctions.Encrypt3Des(mappedCustNo.PadLeft(9, "0"), Solroza.General.clsFunctions.eSoftware.swCBS)
                strNewCustNo = objOldfunctions.Encrypt3Des(CStr(mainCustNo).PadLeft(9, "0"), Solroza.General.clsFunctions.eSoftware.swCBS)
                sQuery.Append("Update CustUpdateMapping Set Status=1 where OldCustNo = '" & (strOldCustNo) & "' and NewCustNo='" & strNewCustNo & "' ")
            Else
                sQuery.Append("Update CustUpdateMapping Set Status=1 where OldCustNo " & sAcMapped & " and NewCustNo=" & mainCustNo)
            End If
            iResult = Me.ExecuteQuery(sQuery.ToString, cn, trn)
            sQuery.Length = 0
            ' The commit runs only after every statement above has succeeded; an exception at any
            ' step skips it and goes to the rollback.
            trn.Commit()

            UpdateCustomerNo = True
        Catch ex As Exception

            Try
                ' Errors from the rollback itself are swallowed, so the exception that is rethrown
                ' is the one that caused the failure.
                If Not (trn Is Nothing) Then trn.Rollback()
            Catch
            End Try
            Throw LANVOVEXError(ex, "UpdateCustomerNo", gModuleName, True)
        Finally
            sMQuery.Length = 0
            ' The transaction and connection are disposed whether the merge committed or failed.
            If Not (trn Is Nothing) Then trn.Dispose() : trn = Nothing
            If Not (cn Is Nothing) Then
                If cn.State <> System.Data.ConnectionState.Closed Then cn.Close()
                cn.Dispose() : cn = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the identity and risk fields used when working with an account. Null phone, id, PAN,
    ''' flag and risk values become 0, and a null MemberNo becomes ''.
    ''' </summary>
    Public Function GetCustomerDetailsForAccount(ByVal lngCustomerNumber As Long) As DataTable
        Dim strSQL As New StringBuilder
        Try
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strSQL.Append("select code,name,nvl(RESPHONE1,0) as RESPHONE1,nvl(CitizenId,0) as CitizenId,nvl(PAN,0) as PAN,nvl(CellPhone,0) as CellPhone,nvl(BaseType,0) as BaseType,nvl(VIP,0) as VIP,nvl(PEP,0) as PEP,nvl(MemberNo,'') as MemberNo,nvl(RiskScore,0) as RiskScore,nvl(RiskCategory,0) as RiskCategory  from  Customer where code=" & lngCustomerNumber)
            Else
                strSQL.Append("select code,name,isnull(RESPHONE1,0) as RESPHONE1,isnull(CitizenId,0) as CitizenId,isnull(PAN,0) as PAN,isnull(CellPhone,0) as CellPhone,isnull(BaseType,0) as BaseType,isnull(VIP,0) as VIP,isnull(PEP,0) as PEP,isnull(MemberNo,'') as MemberNo ,isnull(RiskScore,0) as RiskScore,isnull(RiskCategory,0) as RiskCategory  from  Customer where code=" & lngCustomerNumber)
            End If
            Return Me.OpenDataTable(strSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerDetailsForAccount", gModuleName, True)
        Finally
            strSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True only when the customer's Staff value is 1. A null Staff is read as 0, and a missing
    ''' customer yields Nothing, so both give False.
    ''' </summary>
    Public Function IsCustomerStaff(ByVal lngCustomercode As Long) As Boolean
        Dim oResult As Object
        Dim strSQL As New System.Text.StringBuilder
        Try
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strSQL.Append("select isnull(Staff,0) as Staff from customer where code=" & lngCustomercode)
            Else
                strSQL.Append("select nvl(Staff,0) as Staff from customer where code=" & lngCustomercode)
            End If

            oResult = Me.ExecuteScalar(strSQL.ToString, True)
            If Not oResult Is Nothing Then
                If CByte(oResult) = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerStaff", gModuleName, True)
        Finally
            oResult = Nothing
            strSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True only when PEP equals 1. A missing row or a null value gives False.
    ''' </summary>
    Public Function IsPEP(ByVal pCustId As Integer) As Boolean
        Dim oResult As Object
        Try
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                oResult = Me.ExecuteScalar("select isnull(PEP,0) as PEP from customer where code=" & pCustId, True)
            Else
                oResult = Me.ExecuteScalar("select nvl(PEP,0) as PEP from customer where code=" & pCustId, True)
            End If
            If Not (oResult Is Nothing) AndAlso Not (IsDBNull(oResult)) AndAlso oResult = 1 Then Return True
            Return False
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsPEP", gModuleName, True)
        Finally
            oResult = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the title plus name, passport, citizen id, address and country of a customer. The
    ''' left join keeps the row when the country code has no match, leaving countryDescr null.
    ''' </summary>
    Public Function GetCustDetails(ByVal custNo As Int32) As DataTable

        Dim sSQL As New StringBuilder

        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sSQL.Append(" select nvl(title,'') || ' ' || nvl(name,'') as custname, ")
                sSQL.Append(" passportnumber,citizenid,(nvl(resaddress1,'')) Addr1, nvl(resaddress2,'') Addr2, ")
                sSQL.Append(" nvl(resaddress3,'') Addr3, nvl(rescity,'')  city, ")
                sSQL.Append(" country,ct.descr countryDescr ")
                sSQL.Append(" from customer c left outer join country ct on c.country = ct.code where c.code=" & custNo)
            Else
                sSQL.Append(" select isnull(title,'') + ' ' + isnull(name,'') as custname, ")
                sSQL.Append(" passportnumber,citizenid,(isnull(resaddress1,'')) Addr1, isnull(resaddress2,'') Addr2, ")
                sSQL.Append(" isnull(resaddress3,'') Addr3, isnull(rescity,'')  city, ")
                sSQL.Append(" country,ct.descr countryDescr ")
                sSQL.Append(" from customer c left outer join country ct on c.country = ct.code where c.code=" & custNo)
            End If

            Return Me.OpenDataTable(sSQL.ToString, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustDetails", gModuleName, True)
        Finally
            sSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts the customer's accounts whose authorised flag is not 0 and whose status is not 9. A
    ''' Nothing result gives 0.
    ''' </summary>
    Public Function UnAuthoAcForCustomer(ByVal pCustId As Integer) As Short
        Dim oResult As Object
        Try
            oResult = Me.ExecuteScalar("select count(*) as TotalAc from accounts where  authorised <> 0 and status <> 9 and  customernumber =" & pCustId, True)
            If IsNothing(oResult) Then Return 0
            Return oResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnAuthoAcForCustomer", gModuleName, True)
        Finally
            oResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when the customer's authorised value is 0, with null read as 0. Any non-zero value, or
    ''' a missing customer, gives False.
    ''' </summary>
    Public Function IsCustomerAuthorised(ByVal pCustId As Integer) As Boolean
        Dim oResult As Object
        Try
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                oResult = Me.ExecuteScalar("select isnull(authorised,0) as Autho from customer where code=" & pCustId, True)
            Else
                oResult = Me.ExecuteScalar("select nvl(authorised,0) as Autho from customer where code=" & pCustId, True)
            End If


            If IsNothing(oResult) Then
                Return False
            ElseIf CShort(oResult) <> 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerAuthorised", gModuleName, True)
        Finally
            oResult = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes ATMAllowed only when it differs from the stored value. The stored value is returned
    ''' through pOldATMAllowed, with null read as 0, so the caller can log or undo the change.
    ''' </summary>
    Public Function UpdateCustATMAllowed(ByVal pCustNo As Integer, ByVal shATMAllowed As Short, ByRef pOldATMAllowed As Short) As Boolean
        Dim lBalance As Object
        Try
            lBalance = Me.ExecuteScalar("Select ATMAllowed from Customer where Code=" & pCustNo, True)
            pOldATMAllowed = Val(lBalance & "")
            If pOldATMAllowed <> shATMAllowed Then
                Me.ExecuteQuery("Update Customer Set ATMAllowed=" & shATMAllowed & " where Code=" & pCustNo, True, 180)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerAuthorised", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' True when another active customer already has this Aadhaar number. Passing customerNumber
    ''' &gt; 0 leaves that customer out, so a record is not reported as a duplicate of itself when
    ''' it is edited; passing 0 checks every active customer.
    ''' </summary>
    Public Function IsDuplicateAADHARNo(ByVal aadharNumber As Long, ByVal customerNumber As Long) As Boolean
        Dim oResult As Object
        Try
            Dim strSQL As String
            strSQL = "select count(code) from customer where aadharnumber = " & aadharNumber & " and " & GetIsNullForSQL() & "(Status,0)<>9"
            If customerNumber > 0 Then
                strSQL += " and code <> " & customerNumber
            End If
            oResult = ExecuteScalar(strSQL, True)
            If IsNothing(oResult) Then Return False
            If CShort(oResult) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicateAADHARNo", gModuleName, True)
        Finally
            oResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves the active (status 0) Aadhaar mappings of every account the customer owns or holds
    ''' jointly to a new number. A new number of 0 closes those mappings instead. Closed rows get
    ''' status 9 and Authorised 1.
    ''' </summary>
    Public Function UpdateAadharNumber(ByVal aadharNumber As Long, ByVal custNo As Long, _
                                       ByVal iSpr As Integer, Optional ByVal iTerminalId As Integer = 0, _
                                       Optional ByVal pWorkingDate As Object = Nothing) As Boolean
        Dim strSQL As String = ""
        Dim dtAcno As DataTable
        Dim drrow As DataRow
        Try
            ' UNION merges the owned-account and joint-account results and drops rows that appear
            ' in both, so no mapping is processed twice.
            strSQL = " select an.* from customer c inner join accounts a on c.code = a.customernumber and c.code = " & custNo & " inner join AadhaarNumberMapping an on a.acno = an.acno and an.status = 0" &
                    " Union " &
                    " select an.* from Customer c, JointNames j, Accounts a, AadhaarNumberMapping an " &
                    " where an.AcNo=a.acno and an.status=0 and a.acno=j.acno and j.CustNo=c.code and c.code=" & custNo
            dtAcno = OpenDataTable(strSQL, "", True)
            If Not IsNothing(dtAcno) AndAlso dtAcno.Rows.Count > 0 Then
                For Each drrow In dtAcno.Rows
                    ' aadharNumber 0 closes each active mapping without adding a replacement.
                    If aadharNumber = 0 Then
                        ExecuteQuery("update AadhaarNumberMapping set status=9,Authorised=1 where acno=" & Val(drrow("acno") & "") & " and aadhaarnumber=" & Val(drrow("aadhaarnumber") & ""), True, 180)
                    Else
                        ' Mappings that already carry the new number are left as they are.
                        If Val(drrow("aadhaarnumber") & "") = aadharNumber Then Continue For
                        ' One batch inserts the new active mapping and closes the old one.
                        ' Example: account 1001 mapped to 111 with new number 222 gets a row (222,
                        ' 1001, status 0), and the 111 row moves to status 9. The WHERE clause
                        ' names the old number, so the new row is not touched.
                        ExecuteQuery(" insert into AadhaarNumberMapping (aadhaarnumber,acno,oprid,entrydate,entrytime,entrynode,status,authorised,sprid) " & _
                                     " values (" & aadharNumber & "," & Val(drrow("acno") & "") & "," & _
                                    iSpr & ",'" & Me.GetDateStringForSQL(pWorkingDate, False) & "',getdate()," & iTerminalId & ",0,1," & _
                                    iSpr & ");" & _
                                     " update AadhaarNumberMapping set status=9,Authorised=1 where acno=" & Val(drrow("acno") & "") & " and aadhaarnumber=" & Val(drrow("aadhaarnumber") & ""), True, 180)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAadharNumber", gModuleName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns birth date, father's and mother's names and the active FI card number for one active
    ''' customer and account. Style 112 renders the birth date as yyyymmdd, and a missing card gives
    ''' 0.
    ''' </summary>
    Public Function GetCustomerDetailForAcBalWS(ByVal pCustomerNumber As Integer, ByVal pAcNo As Int64) As DataTable
        Dim strSQL As String
        Try
            strSQL = "SELECT " & GetIsNullForSQL() & "(convert(varchar,c.BirthDate,112),'') as BirthDate, " _
                     & " " & GetIsNullForSQL() & "(c.FatherName,'') as FatherName, " _
                     & " " & GetIsNullForSQL() & "(cn.MotherName,'') as MotherName, " _
                     & " isnull((select CardNo from ficarddetails  where acno = " & pAcNo & " and status = 0),0) AS CardNo" _
                     & " FROM Customer c " _
                     & " left outer join customernames cn on c.Code = cn.Code " _
                     & " where Status <> 9 and c.Code = " & pCustomerNumber & ""

            Return Me.OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerDetailForAcBalWS", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists field agents not yet exported, with their account, balances, drawing power, NPA
    ''' fields, identity details and photo, ordered by agent code. UpdateAgentCardExportDetails
    ''' later marks the agents as exported. Balance nulls count as 0, and AvBal is clear balance
    ''' plus pending clearing.
    ''' </summary>
    Function ExportBCCardDetail() As DataTable
        Dim dtImg As DataTable
        Try


            Dim strSQL As String
            strSQL = "select " & _
                " a.Acno,a.OpeningDate as OpnDate,a.OperationMode as OpMode, ISNULL(am.ClearBalance,0) as CurrBal,  " & _
                " ISNULL(am.ClearBalance,0)+ISNULL(am.PendingClg,0) as AvBal, " & _
                " l.DrawingPower as DrPower,am.NPACode as NPACode,am.NPADate as NPASince , " & _
                " d.Code as OPCode,c.name,cn.mothername, " & _
                " c.ResAddress1,c.ResAddress2,c.ResAddress3, " & _
                " c.sex,c.birthdate as dob,'EN' as Language,cn.PrimIDType, " & _
                " c.pan as PrimIDNo,cn.IssueDate,cn.UniqueID, cs.Photo " & _
                " from dailyagent d " & _
                " inner join accounts a on d.accountcode = a.acno " & _
                " inner join accountmaster am on a.Acno = am.Acno  " & _
                " inner join customer c on c.code = a.customernumber " & _
                " left outer join limitaccount l on l.acno = a.acno   " & _
                " inner join customernames cn on cn.code = c.code " & _
                " left outer join CustomerSignatures cs on cs.CustNo = a.CustomerNumber " & _
                " where(" & GetIsNullForSQL() & "(d.exported, 0) = 0 " & _
                " And " & GetIsNullForSQL() & "(a.status, 0) <> 9)  " & _
                " order by d.Code "
            dtImg = OpenDataTable(strSQL, "", True)
            Return dtImg
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "ExportBCCardDetail", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists FI cards waiting for export, with status other than 9, not exported and no export
    ''' date. Each comes with account name, first address line and agent name, and Checked starts at
    ''' 0 for every row.
    ''' </summary>
    Public Function GetCard_AcNo() As DataTable
        Dim dtCard As DataTable
        Try
            Dim strSql As String
            strSql = "SELECT 0 as Checked,c.AcNo,a.Name,cust.ResAddress1 as Address,da.AgentName FROM ficarddetails c " & _
            " inner join AgentAccountMapping am on c.acno = am.acno " & _
            " inner join accounts a on a.acno  = c.acno and c.status <> 9 " & _
            " inner join Customer cust on cust.Code = a.CustomerNumber " & _
            " inner join DailyAgent da on da.Code = am.AgentId " & _
            " where c.exported = 0 And c.ExpDate Is null And c.status <> 9 " & _
            " order by c.AcNo"
            dtCard = OpenDataTable(strSql, "", True)
            Return dtCard
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCard_AcNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored thumb images for the listed accounts; the list is checked by ToNumberList
    ''' first.
    ''' </summary>
    Public Function GetCustThumbImpression(ByVal pAcNo As String) As DataTable
        Try
            Dim strSql As String = "select CustNo,AcNo,ThumbImage,FingerId,ThumbTextFIR from ThumbImpressions where AcNo in (" & ToNumberList(pAcNo) & ")"
            Dim dtImg As DataTable = OpenDataTable(strSql, "", True)
            Return dtImg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustThumbImpression", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns thumb images of the listed agents' own accounts. It matches both account and
    ''' customer number and leaves out closed accounts.
    ''' </summary>
    Public Function GetAgentThumbImpression(ByVal pAgentCode As String) As DataTable
        Try

            Dim strSql As String
            strSql = "Select d.Code as AgentCode,i.CustNo,i.AcNo,i.ThumbImage,i.FingerId,i.ThumbTextFIR " & _
            " from dailyagent d " & _
            " inner join accounts a on d.accountcode = a.acno " & _
            " inner join ThumbImpressions i on i.AcNo = a.acno and i.custno  = a.customernumber " & _
            " where d.Code in (" & ToNumberList(pAgentCode) & ") and a.status <> 9"
            Dim dtImg As DataTable = OpenDataTable(strSql, "", True)
            Return dtImg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentThumbImpression", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns card data for active accounts in two halves joined by UNION ALL. Accounts with an
    ''' AccountMaster row supply live balances and NPA fields. Accounts with a DepositMaster row use
    ''' OpeningBalance for both balances and null NPA fields. A blank pAcNo returns every active
    ''' account; otherwise the same checked list filters both halves.
    ''' </summary>
    Public Function GetFICardDetails(ByVal pAcNo As String) As DataTable
        Try
            Dim strSql As String
            strSql = " SELECT a.Acno,a.OpeningDate as OpnDate,a.OperationMode as OpMode, " _
                    & " " & GetIsNullForSQL() & "(am.ClearBalance,0) as CurrBal, " _
                    & " " & GetIsNullForSQL() & "(am.ClearBalance,0)+" & GetIsNullForSQL() & "(am.PendingClg,0) as AvBal,  " _
                    & " l.DrawingPower as DrPower,am.NPACode as NPACode,am.NPADate as NPASince , " _
                    & " a.Name,'' as MotherName,c.ResAddress1,c.ResAddress2,c.ResAddress3, " _
                    & " c.sex,c.BirthDate as DOB,'EN' as Language,'04' as PrimIdType,  cs.Photo " _
                    & " FROM accounts a inner join accountmaster am on a.Acno = am.Acno " _
                    & " inner join customer c on a.CustomerNumber = c.code " _
                    & " left outer join limitaccount l on l.acno = a.acno  " _
                    & " left outer join CustomerSignatures cs on cs.CustNo = a.CustomerNumber " _
                    & " where a.Status <> 9 "

            If pAcNo <> "" Then strSql += " and a.AcNo in (" & ToNumberList(pAcNo) & ")"
            strSql += " union all " _
                & " SELECT a.Acno,a.OpeningDate as OpnDate,a.OperationMode as OpMode,  " _
                & " isnull(a.OpeningBalance,0) as CurrBal, " _
                & " isnull(a.OpeningBalance,0) as AvBal,   " _
                & " l.DrawingPower as DrPower,null as NPACode,null as NPASince ,  " _
                & " a.Name,'' as MotherName,c.ResAddress1,c.ResAddress2,c.ResAddress3,  " _
                & " c.sex,c.BirthDate as DOB,'EN' as Language,'04' as PrimIdType, cs.Photo " _
                & " FROM accounts a inner join DepositMaster am on a.Acno = am.Acno " _
                & " inner join customer c on a.CustomerNumber = c.code  " _
                & " left outer join limitaccount l on l.acno = a.acno  " _
                & " left outer join CustomerSignatures cs on cs.CustNo = a.CustomerNumber " _
                & " where a.Status <> 9 "

            If pAcNo <> "" Then strSql += " and a.AcNo in (" & ToNumberList(pAcNo) & ")"
            Dim dtImg As DataTable = OpenDataTable(strSql, "", True)
            Return dtImg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFICardDetails", gModuleName, True)
        End Try
    End Function

    Public Function UpdateAgentCardExportDetails(ByVal pAcNo As String, ByVal pExportBy As Integer, ByVal pExpDate As Object) As Boolean
        Dim pExportDate As String = ""
        Dim strSql As String
        Try
            ' Each database gets its own date literal: a quoted dd/MMM/yyyy HH:mm:ss string for
            ' SQL Server, and TO_TIMESTAMP with a matching mask for Oracle. pExpDate must convert
            ' with CDate.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                pExportDate = "'" & CDate(pExpDate).ToString("dd/MMM/yyyy HH:mm:ss") & "'"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then

                pExportDate = CDate(pExpDate).ToString("dd-MMM-yyyy HH:mm:ss")
                pExportDate = "TO_TIMESTAMP('" & pExportDate & "','DD-MON-YYYY HH24:MI:SS')"
            End If
            ' Marks the listed agent codes as exported, with who exported them and when. After
            ' this, ExportBCCardDetail no longer lists them.
            strSql = "Update dailyagent set Exported = 1 , ExportBy = " & pExportBy & " , " _
                     & " ExpDate = " & pExportDate & " " _
                     & " where Code in (" & ToNumberList(pAcNo) & ")"
            ExecuteQuery(strSql, True, 180)
            UpdateAgentCardExportDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAgentCardExportDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same as UpdateAgentCardExportDetails, but it updates ficarddetails by account number. After
    ''' this, GetCard_AcNo no longer lists those cards.
    ''' </summary>
    Public Function UpdateCardExportDetails(ByVal pAcNo As String, ByVal pExportBy As Integer, ByVal pExpDate As Object) As Boolean
        Dim pExportDate As String = ""
        Dim strSql As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                pExportDate = "'" & CDate(pExpDate).ToString("dd/MMM/yyyy HH:mm:ss") & "'"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then

                pExportDate = CDate(pExpDate).ToString("dd-MMM-yyyy HH:mm:ss")
                pExportDate = "TO_TIMESTAMP('" & pExportDate & "','DD-MON-YYYY HH24:MI:SS')"
            End If
            strSql = "Update ficarddetails set Exported = 1 , ExportBy = " & pExportBy & " , " _
                     & " ExpDate = " & pExportDate & " " _
                     & " where AcNo in (" & ToNumberList(pAcNo) & ")"
            ExecuteQuery(strSql, True, 180)
            UpdateCardExportDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCardExportDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes imported card numbers into ficarddetails rows that have no card and no import date
    ''' yet. dtCard must have AcNo and CardNo columns. Every pending row of a matching account gets
    ''' the card number, importer and import date, and the whole table is saved in one
    ''' UpdateDataTable call.
    ''' </summary>
    Public Function ImportFICardNo(ByVal dtCard As DataTable, ByVal pImpBy As Integer, ByVal pImpDate As Object) As Boolean
        Dim dtRowCard() As DataRow

        Dim drrowCard As DataRow
        Dim dtCardDetails As New DataTable
        Dim strSql As String = ""
        Dim i, j As Integer

        Try
            strSql = "Select * from ficarddetails where ImpDate is null " & _
                 "  and CardNo is null  and status <> 9"
            dtCardDetails = OpenDataTable(strSql, "ficarddetails", True)
            For i = 0 To dtCard.Rows.Count - 1
                ' DataTable.Select filters in memory on the loaded rows. AcNo is placed in the
                ' filter unquoted, so it must be numeric.
                dtRowCard = dtCardDetails.Select("AcNo = " & dtCard.Rows(i).Item("AcNo") & "")
                If dtRowCard.Length > 0 Then
                    For j = 0 To dtRowCard.Length - 1
                        drrowCard = dtRowCard(j)
                        drrowCard.BeginEdit()
                        drrowCard.Item("CardNo") = dtCard.Rows(i).Item("CardNo")
                        drrowCard.Item("ImpBy") = pImpBy
                        drrowCard.Item("ImpDate") = pImpDate
                        drrowCard.EndEdit()
                    Next
                End If
            Next
            ImportFICardNo = UpdateDataTable(dtCardDetails)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ImportFICardNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Handles lost-card reports in dtCard, which has CardNo, LossDate and LossRemarks. For each
    ''' imported card found, it adds a FiCardLostDetails row pointing back to the card row through
    ''' RefAuto. It then clears the card fields on ficarddetails, which puts the account back in the
    ''' export queue with Exported 0. pErrorMessage is set when no imported card matches or when an
    ''' exception occurs.
    ''' </summary>
    Public Function ImportLostFICardNo(ByVal dtCard As DataTable, ByVal pImpBy As Integer, ByVal pImpDate As Object, ByRef pErrorMessage As String) As Boolean
        Dim dtRowCard() As DataRow
        Dim drrow As DataRow
        Dim dtCardDetails As New DataTable
        Dim strSql As String = ""
        Dim i As Integer
        Dim strCardNo As String = ""
        Dim dtCardLostDetails As DataTable
        Try
            If Not dtCard Is Nothing AndAlso dtCard.Rows.Count > 0 Then
                For i = 0 To dtCard.Rows.Count - 1

                    ' Non-numeric card numbers are skipped here and again in the matching loop, so
                    ' they never reach the IN list or the Select filter.
                    If IsNumeric(dtCard.Rows(i).Item("CardNo")) Then
                        strCardNo &= dtCard.Rows(i).Item("CardNo") & ","
                    End If
                Next
                ' Removes the trailing comma left by the loop above. For example, "111,222,"
                ' becomes "111,222".
                strCardNo = Left(strCardNo, strCardNo.Length - 1)
                strSql = "Select * from ficarddetails where ImpDate is not null  " & _
                         " and CardNo in (" & strCardNo & ")  and status <> 9"
                dtCardDetails = OpenDataTable(strSql, "ficarddetails", True)
                dtCardLostDetails = New DataTable
                ' "where 1 = 2" loads no rows and only supplies the FiCardLostDetails schema for
                ' the new rows.
                strSql = "Select * from FiCardLostDetails where 1 = 2 "
                dtCardLostDetails = OpenDataTable(strSql, "FiCardLostDetails", True)
                If Not dtCardDetails Is Nothing AndAlso dtCardDetails.Rows.Count > 0 Then
                    For i = 0 To dtCard.Rows.Count - 1
                        If IsNumeric(dtCard.Rows(i).Item("CardNo")) Then
                            dtRowCard = dtCardDetails.Select("CardNo  = " & dtCard.Rows(i).Item("CardNo") & " ")
                            If Not dtRowCard Is Nothing AndAlso dtRowCard.Length > 0 Then
                                drrow = dtCardLostDetails.NewRow
                                drrow.Item("AcNo") = dtRowCard(0).Item("AcNo")
                                drrow.Item("CardNo") = dtRowCard(0).Item("CardNo")
                                drrow.Item("LostDate") = dtCard.Rows(i).Item("LossDate")
                                drrow.Item("LostRemark") = dtCard.Rows(i).Item("LossRemarks")
                                drrow.Item("LostBy") = pImpBy
                                drrow.Item("RefAuto") = dtRowCard(0).Item("Auto")
                                drrow.Item("ReValidBy") = DBNull.Value
                                drrow.Item("ReValidDate") = DBNull.Value
                                drrow.Item("ReValidRemark") = DBNull.Value
                                drrow.Item("RefAuto") = dtRowCard(0).Item("Auto")
                                dtCardLostDetails.Rows.Add(drrow)
                                ' Only the first matching card row is moved to the lost table and
                                ' cleared, even if several rows share the number.
                                dtRowCard(0).BeginEdit()
                                dtRowCard(0).Item("CardNo") = DBNull.Value
                                dtRowCard(0).Item("Exported") = 0
                                dtRowCard(0).Item("ExportBy") = DBNull.Value
                                dtRowCard(0).Item("ExpDate") = DBNull.Value
                                dtRowCard(0).Item("ImpBy") = DBNull.Value
                                dtRowCard(0).Item("ImpDate") = DBNull.Value
                                dtRowCard(0).EndEdit()
                            End If
                        End If
                    Next
                    ' Card details are saved first. The lost rows are saved only if that succeeds;
                    ' otherwise the function returns its default, False.
                    If Me.UpdateDataTable(dtCardDetails) Then
                        Return Me.UpdateDataTable(dtCardLostDetails)
                    End If
                Else
                    pErrorMessage = "No Data Found"
                End If
            End If
        Catch ex As Exception
            ' The message is copied out before the rethrow so a caller that catches the exception
            ' can still read it through pErrorMessage.
            pErrorMessage = ex.Message.ToString
            Throw LANVOVEXError(ex, "ImportLostFICardNo", gModuleName, True)
        Finally
            If Not dtCardDetails Is Nothing Then dtCardDetails.Dispose() : dtCardDetails = Nothing
            If Not dtCardLostDetails Is Nothing Then dtCardLostDetails.Dispose() : dtCardLostDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reverses a lost-card report. For each card in dtCard that has an open lost row, meaning
    ''' ReValidDate is null, it fills the revalidation fields. It then finds the original card row
    ''' through RefAuto among rows with no card and no import date, and puts the card number and
    ''' export/import stamps back. Both tables are saved in the same order as ImportLostFICardNo.
    ''' </summary>
    Public Function ImportReValidateFICardNo(ByVal dtCard As DataTable, ByVal pImpBy As Integer, ByVal pImpDate As Object, ByRef pErrorMessage As String) As Boolean
        Dim dtRowCard() As DataRow
        Dim dtCardDetails As New DataTable
        Dim dtCardLostDetails As DataTable
        Dim strSql As String = ""
        Dim i As Integer
        Dim strCardNo As String = ""

        Try
            If Not dtCard Is Nothing AndAlso dtCard.Rows.Count > 0 Then
                For i = 0 To dtCard.Rows.Count - 1
                    If IsNumeric(dtCard.Rows(i).Item("CardNo")) Then
                        strCardNo &= dtCard.Rows(i).Item("CardNo") & ","
                    End If
                Next
                strCardNo = Left(strCardNo, strCardNo.Length - 1)
                ' Only card rows cleared by ImportLostFICardNo qualify: no import date, and a card
                ' number that is null or 0.
                strSql = "Select * from ficarddetails where ImpDate is null  " & _
                         " and " & GetIsNullForSQL() & "(CardNo,0) = 0  and status <> 9"
                dtCardDetails = OpenDataTable(strSql, "ficarddetails", True)
                dtCardLostDetails = New DataTable
                strSql = "Select * from FiCardLostDetails where CardNo in (" & strCardNo & ") and ReValidDate is null"
                dtCardLostDetails = OpenDataTable(strSql, "FiCardLostDetails", True)
                If Not dtCardDetails Is Nothing AndAlso dtCardDetails.Rows.Count > 0 Then
                    For i = 0 To dtCard.Rows.Count - 1
                        If IsNumeric(dtCard.Rows(i).Item("CardNo")) Then
                            dtRowCard = dtCardLostDetails.Select("CardNo  = " & dtCard.Rows(i).Item("CardNo") & " ")
                            If Not dtRowCard Is Nothing AndAlso dtRowCard.Length > 0 Then
                                dtRowCard(0).BeginEdit()
                                ' A missing or invalid revalidation date is stored as DBNull, and
                                ' a null remark as "".
                                dtRowCard(0).Item("ReValidDate") = IIf(IsDate(dtCard.Rows(i).Item("ReValidDate")), dtCard.Rows(i).Item("ReValidDate"), DBNull.Value)
                                dtRowCard(0).Item("ReValidRemark") = IIf(IsDBNull(dtCard.Rows(i).Item("ReValidRemarks")), "", dtCard.Rows(i).Item("ReValidRemarks"))
                                dtRowCard(0).Item("ReValidBy") = pImpBy
                                dtRowCard(0).EndEdit()
                                ' dtRowCard is reassigned from the lost row to the matching card
                                ' row. The lost row's RefAuto holds the Auto of the card row it
                                ' came from.
                                dtRowCard = dtCardDetails.Select("Auto = " & dtRowCard(0).Item("RefAuto") & " ")
                                If dtRowCard.Length > 0 Then
                                    dtRowCard(0).BeginEdit()
                                    dtRowCard(0).Item("CardNo") = IIf(Not IsNumeric(dtCard.Rows(i).Item("CardNo")), 0, dtCard.Rows(i).Item("CardNo"))
                                    dtRowCard(0).Item("Exported") = 1
                                    dtRowCard(0).Item("ExportBy") = pImpBy
                                    dtRowCard(0).Item("ExpDate") = pImpDate
                                    dtRowCard(0).Item("ImpBy") = pImpBy
                                    dtRowCard(0).Item("ImpDate") = pImpDate
                                    dtRowCard(0).EndEdit()
                                End If
                            End If
                        End If
                    Next
                    If Me.UpdateDataTable(dtCardDetails) Then
                        Return Me.UpdateDataTable(dtCardLostDetails)
                    End If
                Else
                    pErrorMessage = "No Data Found"

                End If
            End If
        Catch ex As Exception
            pErrorMessage = ex.Message.ToString
            Throw LANVOVEXError(ex, "ImportReValidateFICardNo", gModuleName, True)
        Finally
            If Not dtCardDetails Is Nothing Then dtCardDetails.Dispose() : dtCardDetails = Nothing
            If Not dtCardLostDetails Is Nothing Then dtCardLostDetails.Dispose() : dtCardLostDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when the account has a card recorded as lost and not yet revalidated, with neither the
    ''' card row nor the lost row at status 9.
    ''' </summary>
    Public Function IsCardLost(ByVal pAcNo As Long) As Boolean
        Dim strSql As String
        Dim oResult As Object
        Try
            strSql = "SELECT count(*) FROM FICardDetails c " & _
                     " inner join FiCardLostDetails l on l.AcNo = c.AcNo and c.CardNo = l.CardNo and revaliddate is null " & _
                     " where l.AcNo = " & pAcNo & " and " & GetIsNullForSQL() & "(l.status,0)  <> 9 and  " & _
                     " " & GetIsNullForSQL() & "(c.Status,0) <> 9 "
            oResult = Me.ExecuteScalar(strSql, True)
            If IsNumeric(oResult) Then
                If Val(oResult) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCardLost", gModuleName, True)
        Finally
        End Try


    End Function
    ''' <summary>
    ''' True only when the death flag equals 1. Null, 0 or a missing customer all give False.
    ''' </summary>
    Public Function isCustomerDeath(ByVal lngcustomernumber As Long) As Boolean
        Dim objects As Object
        Try
            objects = Me.ExecuteScalar("select " & GetIsNullForSQL() & "(death,0) from customer where code =" & lngcustomernumber, True)
            If IsNothing(objects) OrElse IsDBNull(objects) Then
                Return False
            ElseIf CLng(objects) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isCustomerDeath", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Checks that an agent may work on a device and returns the first problem found. 1 means no
    ''' agent or user row, 2 means a non-zero user status, 3 means the due date is before the bank
    ''' working date, 4 means a device id was given but no mapping exists for it, and 5 means the
    ''' mapping's status is non-zero. 0 means every check passed.
    ''' </summary>
    Public Function CheckAgentWithDevice(ByVal pAgentId As Integer, ByVal pDeviceId As String) As Integer
        '0-Success, 1-AgentNotExist, 2-Status,3-Due Date 
        Dim dtImg As New DataTable
        Try
            Dim strSQL As String = "SELECT a.Code,u.Status,u.DueDate,ad.DeviceId,ad.Status as DeviceStatus, " & _
                     " (Select WorkingDate from BankParameters) as WorkingDate " & _
                     " FROM DailyAgent a " & _
                     " inner join users u on a.Code = u.DailyAgentCode" & _
                     " left outer join AgentDeviceMapping ad on a.Code = ad.AgentId and ad.DeviceId = '" & Replace(pDeviceId, "'", "''") & "' where a.Code = " & pAgentId
            dtImg = OpenDataTable(strSQL, dtImg, "DailyAgent", True)
            If Not dtImg Is Nothing AndAlso dtImg.Rows.Count > 0 Then
                ' The checks run in this order, so a disabled user reports 2 even when the due
                ' date has also passed.
                If IIf(Not IsNumeric(dtImg.Rows(0).Item("Status")), 0, dtImg.Rows(0).Item("Status")) <> 0 Then
                    Return 2
                ElseIf IsDate(dtImg.Rows(0).Item("DueDate")) AndAlso CDate(dtImg.Rows(0).Item("DueDate")) < CDate(dtImg.Rows(0).Item("WorkingDate")) Then
                    Return 3
                ElseIf pDeviceId.Trim <> "" AndAlso IIf(Not IsNumeric(dtImg.Rows(0).Item("DeviceId")), 0, dtImg.Rows(0).Item("DeviceId")) = 0 Then
                    Return 4
                ElseIf pDeviceId.Trim <> "" AndAlso IIf(Not IsNumeric(dtImg.Rows(0).Item("DeviceStatus")), 0, dtImg.Rows(0).Item("DeviceStatus")) <> 0 Then
                    Return 5
                End If
            Else
                Return 1
            End If
            Return 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAgentWithDevice", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the customer's occupation and constitution codes, with nulls read as 0. A row comes
    ''' back only when at least one of them is above 0, so an empty table means neither is set.
    ''' </summary>
    Public Function GetDataForCustomerRiskCategorization(ByVal lngCustomerNumber As Long) As DataTable
        Try
            Dim strSQL As String
            strSQL = "select " & GetIsNullForSQL() & "(c.occupation,0) as occupation," & GetIsNullForSQL() & "(c.Constitution,0) as Constitution from customer c where (" & GetIsNullForSQL() & "(c.occupation,0) > 0  or " & GetIsNullForSQL() & "(c.Constitution,0) > 0) and c.code = " & lngCustomerNumber
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForCustomerRiskCategorization", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored risk score and passes the risk category back through bytRiskType, with
    ''' nulls read as 0. When the customer is not found, the function returns 0 and bytRiskType
    ''' keeps the caller's value.
    ''' </summary>
    Public Function GetCustomerRisk(ByVal lngCustomerNumber As Long, ByRef bytRiskType As Byte) As Integer
        Dim dtCustRisk As DataTable
        Dim strSQL As String
        Try
            strSQL = "select " & GetIsNullForSQL() & "(RiskScore,0) as RiskScore," & GetIsNullForSQL() & "(RiskCategory,0) as RiskCategory from customer where code=" & lngCustomerNumber
            dtCustRisk = OpenDataTable(strSQL, "", True)
            If Not dtCustRisk Is Nothing AndAlso dtCustRisk.Rows.Count > 0 Then
                bytRiskType = CByte(dtCustRisk.Rows(0).Item("RiskCategory"))
                Return CInt(dtCustRisk.Rows(0).Item("RiskScore"))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetcustomerRisk", gModuleName, True)
        End Try
    End Function
End Class
