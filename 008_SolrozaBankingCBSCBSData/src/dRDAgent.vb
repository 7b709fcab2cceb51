' Data access for RD agents: builds SQL text against RDAgent and the related accounts and users
' tables, runs it through the inherited DataCommon helpers (OpenDataTable, ExecuteScalar,
' UpdateDataTable), and returns DataTables or single values. Read methods filter by branch, and
' list methods also filter on the Indicator column according to a GetRecordConditionEnum value.
' Writes go through InsertUpdateRecord with a caller-filled DataTable, or through a direct UPDATE
' of LastCreditDate. GetAutoNo proposes the next agent code per branch, and IsLoginIdExists with
' GetRecordByLoginId work on case-insensitive agent login ids. Each method wraps any failure with
' LANVOVEXError and rethrows it.
Option Strict Off
Option Explicit On

#Region "ManagerInformation"
'****************************************************************************
'Class Name		        :	dRDAgent 
'Created                 :   Thursday, January 9, 2003
'****************************************************************************
#End Region

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dRDAgent
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in most handlers so that wrapped errors name this class;
    ''' GetAgentDetail and GetAllAgent pass other names instead.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRDAgent"

    ''' <summary>
    ''' Table name given to dbHelper.GetSelectQuery to build the column list, and to OpenDataTable
    ''' as the name of the result table.
    ''' </summary>
    Protected Const TableName As String = "RDAgent"

#Region " Function GetRecord "

    ''' <summary>
    ''' Returns the agent row for one branch and agent code, or runs sQuery as given when it is not
    ''' blank, in which case the branch and code are ignored.
    ''' </summary>
    Public Function GetRecord( _
    ByVal pBranchCode As Integer, _
 ByVal pAgentCode As Integer, _
    Optional ByRef pGetCondition As GetRecordConditionEnum = GetRecordConditionEnum.All_Records, _
    Optional ByRef sQuery As String = "", _
    Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim mOpenQuery As String

        Try

            If sQuery.Trim = "" Then

                mOpenQuery = dbHelper.GetSelectQuery(TableName) & " where BranchCode = " & pBranchCode & " and Code = " & pAgentCode

            Else

                mOpenQuery = sQuery

            End If

            If pGetCondition = GetRecordConditionEnum.RecordModified Then

            ElseIf pGetCondition = GetRecordConditionEnum.Only_UnAuthorised Then

            ElseIf pGetCondition = GetRecordConditionEnum.Only_Deleted_Records Then

            ElseIf pGetCondition = GetRecordConditionEnum.Only_Authorised Then

            End If

            Return OpenDataTable(mOpenQuery, dt, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

    End Function

#End Region

#Region " Function InsertUpdateRecord "

    ''' <summary>
    ''' Hands the caller's DataTable to the inherited UpdateDataTable and returns its Boolean
    ''' result; a failure comes back wrapped by LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            Return UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

    End Function

#End Region

#Region " Function GetList "


    ''' <summary>
    ''' Lists a branch's agents with a fixed set of columns, always leaving out rows whose Indicator
    ''' is 9 while keeping rows where Indicator is null.
    ''' </summary>
    Public Function GetList( _
        ByVal pBranchCode As Integer, _
    Optional ByVal pGetCondition As GetRecordConditionEnum = GetRecordConditionEnum.Only_Deleted_Records) As DataTable
        Dim mDataTable As DataTable

        Try

            mDataTable = New DataTable

            Dim cSearchString As String
            cSearchString = " Code,AgentName,AccountCode,CollectionAccount,EntryDate,LastCreditDate,Operator  ,AllowDebit "

            Dim mOpenQuery As String
            mOpenQuery = " Select " & cSearchString & " from RDAgent " & _
                         " where BranchCode = " & pBranchCode & " and (Indicator is null or Indicator <> 9) "

            ' Condition filters are appended after the base filter: Only_Deleted_Records, the
            ' default, adds Indicator = 1, while Only_Authorised and Only_UnAuthorised both add
            ' the same null-or-0 condition; All_Records and any other value add nothing.
            If pGetCondition = GetRecordConditionEnum.Only_Authorised Then
                mOpenQuery = mOpenQuery & " And (Indicator is null or indicator = 0)"
            ElseIf pGetCondition = GetRecordConditionEnum.Only_Deleted_Records Then
                mOpenQuery = mOpenQuery & " And (Indicator = 1)"
            ElseIf pGetCondition = GetRecordConditionEnum.Only_UnAuthorised Then
                mOpenQuery = mOpenQuery & " And (Indicator is null or indicator = 0)"
            End If

            mDataTable = OpenDataTable(mOpenQuery, mDataTable, TableName, True)

            ' Both checks return what the final line returns, so an empty result reaches the
            ' caller as a table with no rows rather than Nothing.
            If mDataTable Is Nothing Then Return Nothing

            If mDataTable.Rows.Count <= 0 Then Return mDataTable

            Return mDataTable

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try

    End Function

#End Region

#Region "GetUnAuthorisedList"

    ''' <summary>
    ''' Lists agents of a branch for authorisation, optionally narrowed to agents whose operator is
    ''' a user in the same department as user pSpr.
    ''' </summary>
    Public Function GetUnAuthorisedList( _
    ByVal pBranchCode As Integer, _
       Optional ByRef pGetCondition As GetRecordConditionEnum = GetRecordConditionEnum.All_Records, _
       Optional ByVal pSpr As Integer = 0) As DataTable

        Dim mDataTable As DataTable = New DataTable

        Dim dBranchMaster As New dBranchMaster
        Dim filterString As String = ""


        Try

            ' The branch row decides whether department-wise authorisation applies; Rows(0) is
            ' read directly, so dBranchMaster must return at least one row for the branch.
            mDataTable = dBranchMaster.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(mDataTable.Rows(0)("UserDeptWiseAutho")) Then
                ' Only a value of 1 turns the department filter on; a null or any other value
                ' leaves every operator's agents visible. Option Strict Off lets this late-bound
                ' comparison compile.
                If mDataTable.Rows(0)("UserDeptWiseAutho") = 1 Then
                    Dim udcode As Integer
                    ' Looks up the department of user pSpr, with a null department read as 0.
                    udcode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    ' Example: if pSpr belongs to department 3, only agents whose operator is a
                    ' user of department 3 are returned; a department of 0 returns a new table
                    ' with no columns and no query is run.
                    If udcode > 0 Then
                        filterString = " and operator in (select u.code from users u where u.userdeptcode=" & udcode & ") "
                    Else

                        Return New DataTable

                    End If

                End If

            End If
            Dim cSearchString As String

            cSearchString = "BranchCode,Code,AgentName,Indicator,AccountCode,   " & _
                            "CollectionAccount,EntryDate,LastCreditDate,  " & _
                            "CommPattern,operator,supervisor, AllowDebit "


            Dim mOpenQuery As String
            mOpenQuery = " Select " & cSearchString & " from RDAgent  " & _
                         " where  BranchCode = " & pBranchCode


            ' Only_Authorised keeps Indicator null or 0 and Only_UnAuthorised keeps Indicator 2;
            ' unlike GetList there is no Indicator 9 exclusion, so All_Records returns every row
            ' of the branch.
            If pGetCondition = GetRecordConditionEnum.Only_Authorised Then

                mOpenQuery = mOpenQuery & " and ( indicator is null or indicator = 0 ) "

            ElseIf pGetCondition = GetRecordConditionEnum.Only_UnAuthorised Then

                mOpenQuery = mOpenQuery & " and (indicator = 2) "

            End If

            ' The department filter goes last so it is ANDed onto whichever Indicator condition
            ' was added.
            mOpenQuery = mOpenQuery & filterString

            Return OpenDataTable(mOpenQuery, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)

        End Try

    End Function

#End Region

#Region " UpdateDetailsThruEntryGen "

    ''' <summary>
    ''' Sets LastCreditDate of one agent directly in the table, outside the DataTable update path,
    ''' and returns whatever OpenDataTable yields for the UPDATE statement.
    ''' </summary>
    Public Function UpdateDetailsThruEntryGen( _
    ByVal pBranchCode As Long, _
       ByVal pCode As Long, _
           ByVal pCreditDate As Object) As DataTable
        Dim mOpenQuery As String
        Dim mDataTable As DataTable

        Try


            ' pCreditDate goes through CDate first, so a value that is not a date raises an error
            ' that is wrapped below; GetDateStringForSQL with False then supplies the text of the
            ' SQL literal.
            mOpenQuery = "update RDAgent" & _
                        " set LastCreditDate='" & GetDateStringForSQL(CDate(pCreditDate), False) & "' where branchcode=" & pBranchCode & " and code=" & pCode

            mDataTable = OpenDataTable(mOpenQuery, "", True)

            Return mDataTable

        Catch ex As Exception

            Throw LANVOVEXError(ex, "UpdateDetailsThruEntryGen", gModuleName, True)

        End Try

    End Function

#End Region


#Region "AutoNo"
    ''' <summary>
    ''' Proposes the next agent code for a branch as one more than the highest existing code in that
    ''' branch.
    ''' </summary>
    Public Function GetAutoNo(ByVal branchcode As Integer) As Integer
        Dim cString As String
        Dim mNewDataTable As DataTable

        Try

            cString = ""
            mNewDataTable = New DataTable

            ' Example: with codes 3 and 41 in branch 2 the query yields 42; with no agents MAX is
            ' null, the null substitute 0 is used, and the result is 1.
            cString = " select " & _
                       GetIsNullForSQL() & "(max(code),0)+1 as code from RDAgent where BranchCode=" & branchcode & " "

            mNewDataTable = OpenDataTable(cString, TableName, True)
            ' Val parses the returned value and CInt converts it to the Integer that is returned.
            GetAutoNo = CInt(Val(mNewDataTable.Rows(0).Item("code")))
            Return GetAutoNo

        Catch ex As Exception

            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)

        End Try
    End Function
#End Region

#Region "GetGridList"

    ''' <summary>
    ''' Returns every agent of a branch with display columns for a grid; no Indicator filter is
    ''' applied, so deleted and unauthorised rows are included.
    ''' </summary>
    Public Function GetGridList(ByVal branchcode As Integer) As DataTable
        Dim cSearchString As String
        Dim mDataTable As DataTable

        Try
            ' TDsapplicable1 shows Y for 1 and N for 0 or null, and any other value falls outside
            ' the CASE and comes back null. The LEFT OUTER JOIN on both pattern and sub-pattern
            ' numbers keeps agents with no matching ChargesSubPattern row, giving them a null
            ' Description.
            cSearchString = " SELECT RDAgent.BranchCode, RDAgent.Code, RDAgent.AgentName, RDAgent.Indicator, RDAgent.AccountCode, RDAgent.CollectionAccount, " & _
                            " RDAgent.EntryDate, RDAgent.LastCreditDate, RDAgent.CommPattern, RDAgent.operator, RDAgent.supervisor, RDAgent.IsAuthorised, " & _
                            " RDAgent.SecurityDepAcno, CASE " & GetIsNullForSQL() & "(Tdsapplicable, 0) WHEN 1 THEN 'Y' WHEN 0 THEN 'N' END AS TDsapplicable1, " & _
                            " RDAgent.CommSubPatternNo,RDAgent.loginid, P.Description, RDAgent.AllowDebit " & _
                            " FROM RDAgent LEFT OUTER JOIN " & _
                            " ChargesSubPattern P ON RDAgent.CommSubPatternNo = P.SubPatternNo AND RDAgent.CommPattern = P.PatternNo " & _
                            " where(branchcode = " & branchcode & ")"


            mDataTable = OpenDataTable(cSearchString, TableName, True)
            Return mDataTable

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try
    End Function

#End Region

#Region "Only accounts Name"

    ''' <summary>
    ''' Returns the account name only when the account's BaseType is 1, 2 or 3, and an empty string
    ''' when no such account exists.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal dblAcNo As Double) As String
        Dim mDataTable As New DataTable

        Try

            Dim mOpenQuery As String

            mOpenQuery = "select name from accounts where acno=" & dblAcNo & " and BaseType in (1,2,3)"

            mDataTable = OpenDataTable(mOpenQuery, "accounts", True)

            ' If several rows match, only the first row's Name is used.
            If mDataTable.Rows.Count <> 0 Then

                GetOnlyAccName = mDataTable.Rows(0)("Name").ToString

            Else

                GetOnlyAccName = ""

            End If

        Catch ex As Exception

            mDataTable = Nothing

            Throw LANVOVEXError(ex, "GetOnlyAcName", gModuleName, True)

        End Try

    End Function

    ''' <summary>
    ''' Same lookup as GetOnlyAccName but restricted to BaseType 6, returning an empty string when
    ''' nothing matches.
    ''' </summary>
    Public Function GetOnlyAccNameFD(ByVal dblAcNo As Double) As String
        Dim mDataTable As New DataTable

        Try

            Dim mOpenQuery As String

            mOpenQuery = "select name from accounts where acno=" & dblAcNo & " and BaseType=6"

            mDataTable = OpenDataTable(mOpenQuery, "accounts", True)

            If mDataTable.Rows.Count <> 0 Then

                GetOnlyAccNameFD = mDataTable.Rows(0)("Name").ToString

            Else

                GetOnlyAccNameFD = ""

            End If


        Catch ex As Exception

            mDataTable = Nothing

            Throw LANVOVEXError(ex, "GetOnlyAcName", gModuleName, True)

        End Try

    End Function
#End Region

#Region "Commission Account"
    ''' <summary>
    ''' Same lookup restricted to BaseType 2, 3 or 4, so it accepts BaseType 4, which GetOnlyAccName
    ''' rejects, and rejects BaseType 1, which GetOnlyAccName accepts.
    ''' </summary>
    Public Function GetOnlyAccNameComm(ByVal dblAcNo As Double) As String
        Dim mDataTable As New DataTable

        Try

            Dim mOpenQuery As String

            mOpenQuery = "select name from accounts where acno=" & dblAcNo & " and BaseType in(2,3,4)"

            mDataTable = OpenDataTable(mOpenQuery, "accounts", True)

            If mDataTable.Rows.Count <> 0 Then

                GetOnlyAccNameComm = mDataTable.Rows(0)("Name").ToString

            Else

                GetOnlyAccNameComm = ""

            End If


        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetOnlyAcName", gModuleName, True)

        End Try

    End Function


#End Region

#Region "GetListMergeCodeName"
    ''' <summary>
    ''' Same rows and Indicator filters as GetList, but AgentName is returned as code, dash and
    ''' name: code 12 with name NORTH becomes 12 - NORTH.
    ''' </summary>
    Public Function GetListMergeCodeName(ByVal pBranchCode As Integer, _
            Optional ByVal pGetCondition As GetRecordConditionEnum = GetRecordConditionEnum.Only_Deleted_Records) As DataTable

        Dim mDataTable As DataTable
        Dim mOpenQuery As String
        Dim cSearchString As String

        Try
            mDataTable = New DataTable
            ' DBType 2 uses the || concatenation operator and any other value uses +, so the
            ' expression follows the SQL dialect that DBType selects.
            If DBType = 2 Then
                cSearchString = "  Code, Cast(Code as varchar(15)) || ' - ' || AgentName as AgentName,AccountCode,CollectionAccount,EntryDate,LastCreditDate,Operator ,AllowDebit  "
            Else
                cSearchString = "  Code, Cast(Code as varchar(15)) + ' - ' + AgentName as AgentName,AccountCode,CollectionAccount,EntryDate,LastCreditDate,Operator ,AllowDebit  "
            End If

            mOpenQuery = " Select " & cSearchString & " from RDAgent " & _
                         " where BranchCode = " & pBranchCode & " and (Indicator is null or Indicator <> 9) "

            If pGetCondition = GetRecordConditionEnum.Only_Authorised Then

                mOpenQuery = mOpenQuery & " And (Indicator is null or indicator = 0)"

            ElseIf pGetCondition = GetRecordConditionEnum.Only_Deleted_Records Then

                mOpenQuery = mOpenQuery & " And (Indicator = 1)"

            ElseIf pGetCondition = GetRecordConditionEnum.Only_UnAuthorised Then

                mOpenQuery = mOpenQuery & " And (Indicator is null or indicator = 0)"

            End If

            mDataTable = OpenDataTable(mOpenQuery, mDataTable, TableName, True)

            If mDataTable Is Nothing Then Return Nothing

            If mDataTable.Rows.Count <= 0 Then Return mDataTable

            Return mDataTable

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetListMergeCodeName", gModuleName, True)

        End Try

    End Function

#End Region

#Region " IsLoginIdExists "

    ''' <summary>
    ''' Returns True when the login id is already held by an agent other than the one given by
    ''' pBranchCode and pAgentCode, so an agent can be saved again with its own id.
    ''' </summary>
    Public Function IsLoginIdExists(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, ByVal pLoginId As String) As Boolean

        Dim mDataTable As DataTable
        Dim mOpenQuery As String

        Try
            ' Trimmed, upper-cased input is matched against upper-cased stored ids, which makes
            ' the check ignore case; apostrophes are doubled so the id stays one SQL literal.
            mOpenQuery = "Select BranchCode,Code from RDAgent where UPPER(loginid)='" & pLoginId.Trim.ToUpper.Replace("'", "''") & "' "
            mDataTable = OpenDataTable(mOpenQuery, "", True)
            If mDataTable.Rows.Count = 0 Then Return False
            ' Only the first matching row is compared. Example: if ABC belongs to branch 1 agent
            ' 5, checking branch 1 agent 5 returns False, while checking branch 1 agent 6 returns
            ' True.
            If mDataTable.Rows(0)("BranchCode") = pBranchCode AndAlso mDataTable.Rows(0)("Code") = pAgentCode Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLoginIdExists", gModuleName, True)
        End Try

    End Function

#End Region


#Region " Get Agent details by LoginId "

    ''' <summary>
    ''' Returns full agent rows whose login id matches pLoginId after trimming, ignoring case; an
    ''' unknown id yields no rows.
    ''' </summary>
    Public Function GetRecordByLoginId(ByVal pLoginId As String) As DataTable
        Dim mDataTable As DataTable
        Dim mOpenQuery As String

        Try
            mOpenQuery = dbHelper.GetSelectQuery(TableName) & " where UPPER(loginid) = '" & pLoginId.Trim.ToUpper.Replace("'", "''") & "' "
            mDataTable = OpenDataTable(mOpenQuery, "", True)

            Return mDataTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByLoginId", gModuleName, True)
        End Try
    End Function

#End Region

#Region " GetAgentDetail "
    ''' <summary>
    ''' Finds the agent linked to user pUserId through users.DailyAgentCode, but only when that
    ''' user's UserType, with null read as 0, is 1.
    ''' </summary>
    Public Function GetAgentDetail(ByVal pUserId As Integer) As DataTable

        Dim mDataTable As DataTable
        Dim mOpenQuery As String

        Try

            ' The join matches on agent code alone, so RDAgent rows with that code in every branch
            ' are returned.
            mOpenQuery = "select a.* from RDAgent a inner join users u " & _
                         " on u.DailyAgentCode = a.Code and " & GetIsNullForSQL() & "(u.UserType,0) = 1 " & _
                         " where u.Code = " & pUserId & ""

            mDataTable = OpenDataTable(mOpenQuery, TableName, True)
            Return mDataTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentDetail", "dUsers", True)
        End Try

    End Function
    ''' <summary>
    ''' Lists agents that have a user of UserType 1 linked through DailyAgentCode; an agent linked
    ''' to several such users appears once for each user.
    ''' </summary>
    Public Function GetAllAgent() As DataTable

        Dim mDataTable As DataTable
        Dim mOpenQuery As String

        Try

            mOpenQuery = "select a.BranchCode,a.Code,a.AgentName,a.AccountCode,a.CollectionAccount from RDAgent a inner join users u " & _
                         " on u.DailyAgentCode = a.Code and " & GetIsNullForSQL() & "(u.UserType,0) = 1 "

            mDataTable = OpenDataTable(mOpenQuery, TableName, True)
            Return mDataTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllAgent", "dDailyAgent", True)
        End Try
    End Function

#End Region

#Region "Get Loan Account Number for RD Account"

    ''' <summary>
    ''' Reads ClosingTrsfAcNo of the given account, with a null value read as 0.
    ''' </summary>
    Public Function GetLoanAcNoForRD(ByVal pAcno As Double) As Double
        Dim mOpenQuery As String
        Dim mScalarValue As Object

        Try
            mOpenQuery = "select " & GetIsNullForSQL() & "(ClosingTrsfAcNo,0) as LoanAcNo " & _
                         "from Accounts where acno = " & pAcno
            mScalarValue = ExecuteScalar(mOpenQuery, True)
            ' Returning Nothing from a Double function yields 0, so both a Nothing scalar and a
            ' null ClosingTrsfAcNo give 0.
            If IsNothing(mScalarValue) Then
                Return Nothing
            Else
                Return CDbl(mScalarValue)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanAcNoForRD", gModuleName, True)
        Finally
            mScalarValue = Nothing
        End Try
    End Function

#End Region

End Class
