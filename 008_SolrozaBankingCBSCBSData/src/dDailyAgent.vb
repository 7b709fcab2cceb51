' Data access for the DailyAgent table, with a few account-name lookups. Each method builds SQL by
' concatenating its arguments and runs it through the DataCommon helpers OpenDataTable,
' ExecuteQuery or ExecuteScalar. The list methods choose rows by the Indicator column according to
' a GetRecordConditionEnum value. GetUnAuthorisedList first reads the branch through dBranchMaster
' and can narrow the list by the department of a given user. Each method rethrows any failure
' through LANVOVEXError.
Imports Microsoft.VisualBasic
Imports System
Public Class dDailyAgent
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDailyAgent"
    Protected Const TableName As String = "DailyAgent"

#Region "GetRecord Function"
    ''' <summary>
    ''' Selects one agent by branch and agent code, unless sQuery is non-blank, in which case that
    ''' text is run unchanged. The optional dt is passed to the OpenDataTable overload that takes a
    ''' table.
    ''' </summary>
    Function GetRecord(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, _
    Optional ByRef pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.All_Records, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            'Form a Query string
            If sQuery.Trim = "" Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where BranchCode = " & pBranchCode & " and Code = " & pAgentCode
            Else
                strSQL = sQuery
            End If

            If pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_Deleted_Records Then
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Except_Deleted_Records Then
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_Authorised Then
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
            End If

            Return OpenDataTable(strSQL, dt, TableName, True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetRecord", gModuleName, True)
        End Try

    End Function
#End Region

#Region "InsertUpdateRecord"
    ''' <summary>
    ''' No codes are assigned here, unlike the template table. A per-branch number for new rows is
    ''' available from GetAutoNo.
    ''' </summary>
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetList"
    ''' <summary>
    ''' Rows with Indicator 9 are always left out, and a branch code of 9999 drops the branch
    ''' filter. Only_UnAuthorised and Except_Deleted_Records both add "Indicator null or 0", and
    ''' Only_Authorised adds "Indicator = 1". Any other condition adds nothing. For example, branch
    ''' 3 with the default condition gives "(Indicator is null or Indicator &lt;&gt; 9) and
    ''' BranchCode = 3 And (Indicator = 1)".
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.Only_Authorised) As DataTable
        Dim strSQL As String
        Dim strSelect As String
        Dim dt As New DataTable
        Try
            strSelect = " Code,AgentName,AccountCode,CollectionAccount,EntryDate,LastCreditDate,Operator  ,AllowDebit "
            strSQL = " Select " & strSelect & " from dailyagent where (Indicator is null or Indicator <> 9) "
            If pBranchCode <> 9999 Then
                strSQL &= " and BranchCode = " & pBranchCode
            End If
            If pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                strSQL &= " And (Indicator is null or indicator = 0)"
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_Authorised Then
                strSQL &= " And (Indicator = 1)"
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Except_Deleted_Records Then
                strSQL &= " And (Indicator is null or indicator = 0)"
            End If
            dt = OpenDataTable(strSQL, dt, TableName, True)
            If dt Is Nothing Then Return Nothing
            If dt.Rows.Count <= 0 Then Return dt
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When the branch has UserDeptWiseAutho set to 1, the list is limited to the department of
    ''' user pSpr. If that user has no department, an empty table is returned without querying
    ''' agents.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByRef pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.All_Records, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String
        Dim strSelect As String
        Dim strUserDeptWiseAutho As String = ""
        Dim SprDeptCode As Integer
        Dim dBranch As New dBranchMaster

        Try
            ' The branch row must exist, because Rows(0) on an empty result throws and the error
            ' surfaces through LANVOVEXError.
            dt = dBranch.GetRecord(pBranchCode, Nothing)
            ' The DBNull test comes first so the comparison with 1 only runs on a real value.
            If Not IsDBNull(dt.Rows(0)("UserDeptWiseAutho")) Then
                If dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                    ' A user with no department, or a pSpr of 0 that matches no user, yields 0 or
                    ' nothing here, which leads to the empty-result branch below.
                    SprDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If SprDeptCode > 0 Then
                        strUserDeptWiseAutho = " and u.userdeptcode=" & SprDeptCode & " "

                    Else
                        ' A DataTable with no columns is returned, so callers get an empty list
                        ' rather than Nothing.
                        GetUnAuthorisedList = New DataTable
                        Exit Function
                    End If
                End If
            End If

            strSelect = "BranchCode,Code,AgentName,Indicator,AccountCode, " & _
                     "  CollectionAccount,EntryDate,LastCreditDate, " & _
                     " CommPattern,operator,supervisor, AllowDebit "

            strSQL = " Select " & strSelect & " from DailyAgent  " & _
                        " where  BranchCode = " & pBranchCode
            ' This method uses a different rule from GetList: Except_Deleted_Records selects
            ' Indicator 2 here. All_Records adds no Indicator filter, so rows with Indicator 9 are
            ' included.
            If pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                strSQL &= " and ( indicator is null or indicator = 0 ) "
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Except_Deleted_Records Then
                strSQL &= " and (indicator = 2) "
            End If

            strSQL &= strUserDeptWiseAutho
            GetUnAuthorisedList = OpenDataTable(strSQL, TableName, True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets LastCreditDate for one agent by passing an update statement to OpenDataTable with an
    ''' empty table name, and returns whatever that call yields. GetDateStringForSQL formats the
    ''' date, and the result is placed inside quotes.
    ''' </summary>
    Public Function UpdateDetailsThruEntryGen(ByVal pBranchCode As Long, ByVal pCode As Long, ByVal pCreditDate As Object) As DataTable
        Dim strSQL As String

        Try
            strSQL = "update dailyagent set LastCreditDate='" & GetDateStringForSQL(pCreditDate, False) & "' where branchcode=" & pBranchCode & " and code=" & pCode
            UpdateDetailsThruEntryGen = OpenDataTable(strSQL, "", True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "UpdateDetailsThruEntryGen", gModuleName, True)
        End Try
    End Function
#End Region

#Region "AutoNo"
    ''' <summary>
    ''' Returns the next code within a branch, which is the branch's highest Code plus 1, or 1 when
    ''' the branch has no agents. For example, branch 5 with a highest code of 12 gives 13.
    ''' </summary>
    Public Function GetAutoNo(ByVal branchcode As Integer) As Integer
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Try
            strSQL = " select " & GetIsNullForSQL() & "(max(code),0)+1 as code from DailyAgent where BranchCode=" & branchcode & " "
            dt = OpenDataTable(strSQL, TableName, True)
            GetAutoNo = Val(dt.Rows(0).Item("code"))

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "AutoNo", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetList for Checker"


    ''' <summary>
    ''' The left outer join keeps agents whose commission pattern and sub-pattern match no
    ''' ChargesSubPattern row; Description is null for those. A null Tdsapplicable is treated as 0
    ''' and shown as 'N', 1 shows 'Y', and any other value gives null. Errors are reported under the
    ''' name "GetList".
    ''' </summary>
    Public Function GetGridList(ByVal branchcode As Integer) As DataTable
        Dim strSQL As String
        Try
            strSQL = " SELECT DailyAgent.BranchCode, DailyAgent.Code, DailyAgent.AgentName, DailyAgent.Indicator, DailyAgent.AccountCode, DailyAgent.CollectionAccount, " & _
                     " DailyAgent.EntryDate, DailyAgent.LastCreditDate, DailyAgent.CommPattern, DailyAgent.operator, DailyAgent.supervisor, DailyAgent.IsAuthorised, " & _
                     " DailyAgent.SecurityDepAcno, CASE " & GetIsNullForSQL() & "(Tdsapplicable, 0) WHEN 1 THEN 'Y' WHEN 0 THEN 'N' END AS TDsapplicable1, " & _
                     " DailyAgent.CommSubPatternNo,DailyAgent.loginid, P.Description, DailyAgent.AllowDebit " & _
                        " FROM DailyAgent LEFT OUTER JOIN " & _
                     " ChargesSubPattern P ON DailyAgent.CommSubPatternNo = P.SubPatternNo AND DailyAgent.CommPattern = P.PatternNo " & _
                     " where(branchcode = " & branchcode & ")"
            GetGridList = OpenDataTable(strSQL, TableName, True)
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetList", gModuleName, True)
        End Try

    End Function
#End Region

#Region " GetSB_CAAccName for SB account"
    ''' <summary>
    ''' Returns the account name only when the account's BaseType is 1, 2 or 3, and an empty string
    ''' when no such account exists. The two methods below differ only in the BaseType set they
    ''' accept.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal dblAcNo As Double) As String
        Dim rsAccounts As New DataTable
        Dim strSql As String
        Try
            strSql = "select name from accounts where acno=" & dblAcNo & " and BaseType in (1,2,3)"
            rsAccounts = OpenDataTable(strSql, "accounts", True)

            If rsAccounts.Rows.Count = 0 Then
                GetOnlyAccName = ""
            Else
                GetOnlyAccName = rsAccounts.Rows(0).Item("Name").ToString
            End If
        Catch Ex As Exception
            rsAccounts = Nothing
            Throw LANVOVEXError(Ex, "GetOnlyAcName", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The same lookup restricted to BaseType 6. Errors carry the name "GetOnlyAcName".
    ''' </summary>
    Public Function GetOnlyAccNameFD(ByVal dblAcNo As Double) As String
        Dim rsAccounts As New DataTable
        Dim strSql As String
        Try
            strSql = "select name from accounts where acno=" & dblAcNo & " and BaseType=6"
            rsAccounts = OpenDataTable(strSql, "accounts", True)

            If rsAccounts.Rows.Count = 0 Then
                GetOnlyAccNameFD = ""
            Else
                GetOnlyAccNameFD = rsAccounts.Rows(0).Item("Name").ToString
            End If
        Catch Ex As Exception
            rsAccounts = Nothing
            Throw LANVOVEXError(Ex, "GetOnlyAcName", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The same lookup restricted to BaseType 2, 3 or 4.
    ''' </summary>
    Public Function GetOnlyAccNameComm(ByVal dblAcNo As Double) As String
        Dim rsAccounts As New DataTable
        Dim strSql As String
        Try
            strSql = "select name from accounts where acno=" & dblAcNo & " and BaseType in(2,3,4)"
            rsAccounts = OpenDataTable(strSql, "accounts", True)

            If rsAccounts.Rows.Count = 0 Then
                GetOnlyAccNameComm = ""
            Else
                GetOnlyAccNameComm = rsAccounts.Rows(0).Item("Name").ToString
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetOnlyAcName", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetListMergeCodeName"
    ''' <summary>
    ''' Applies the same Indicator filters as GetList, but always filters by branch, with no 9999
    ''' case. AgentName comes back as code and name joined. For example, code 14 with name X gives
    ''' "14 - X".
    ''' </summary>
    Public Function GetListMergeCodeName(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.Only_Authorised) As DataTable
        Dim strCustCodeName As String, dt As New DataTable, strSql As String

        Try

            ' Oracle concatenates strings with ||, while the other database type uses +.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strCustCodeName = "  Code, Cast(Code as varchar(15)) || ' - ' || AgentName as AgentName,AccountCode,CollectionAccount,EntryDate,LastCreditDate,Operator ,AllowDebit  "
            Else
                strCustCodeName = "  Code, Cast(Code as varchar(15)) + ' - ' + AgentName as AgentName,AccountCode,CollectionAccount,EntryDate,LastCreditDate,Operator ,AllowDebit  "
            End If

            strSql = " Select " & strCustCodeName & " from dailyagent  where BranchCode = " & pBranchCode & " and (Indicator is null or Indicator <> 9) "

            If pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                strSql &= " And (Indicator is null or indicator = 0)"
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_Authorised Then
                strSql &= " And (Indicator = 1)"
            ElseIf pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Except_Deleted_Records Then
                strSql &= " And (Indicator is null or indicator = 0)"
            End If
            dt = OpenDataTable(strSql, dt, TableName, True)
            If dt Is Nothing Then Return Nothing
            If dt.Rows.Count <= 0 Then Return dt
            Return dt
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListMergeCodeName", gModuleName, True)
        End Try
    End Function

#End Region

#Region "CheckLoginIdExists"
    ''' <summary>
    ''' Compares login IDs case-insensitively after trimming, and doubles single quotes so the value
    ''' stays inside the SQL literal. It returns False when no agent has the ID, or when the first
    ''' matching row is the same branch and agent being checked, so an agent keeping its own ID is
    ''' not a clash.
    ''' </summary>
    Public Function IsLoginIdExists(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, ByVal pLoginId As String) As Boolean
        Dim dt As DataTable, strSql As String
        Try
            strSql = "Select BranchCode,Code from DailyAgent where UPPER(loginid)='" & pLoginId.Trim.ToUpper.Replace("'", "''") & "' "
            dt = OpenDataTable(strSql, "", True)
            If dt.Rows.Count = 0 Then Return False
            ' Only the first matching row is examined.
            If dt.Rows(0).Item("BranchCode") = pBranchCode AndAlso dt.Rows(0).Item("Code") = pAgentCode Then Return False
            Return True

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsLoginIdExists", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetRecordByLoginId"
    ''' <summary>
    ''' Uses the same trimming, upper-casing and quote doubling as IsLoginIdExists, and returns all
    ''' matching rows.
    ''' </summary>
    Public Function GetRecordByLoginId(ByVal pLoginId As String) As DataTable
        Dim strSql As String

        Try
            strSql = dbHelper.GetSelectQuery(TableName) & " where UPPER(loginid) = '" & pLoginId.Trim.ToUpper.Replace("'", "''") & "' "
            GetRecordByLoginId = OpenDataTable(strSql, "", True)
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetRecordByLoginId", gModuleName, True)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Finds the agent linked to a user through users.DailyAgentCode, only when that user's
    ''' UserType, with null treated as 0, is 1. Errors are reported under the module name "dUsers".
    ''' </summary>
    Public Function GetAgentDetail(ByVal pUserId As Integer) As DataTable
        Dim strsql As String
        Dim rs As DataTable

        Try

            strsql = "select a.* from DailyAgent a inner join users u " & _
            " on u.DailyAgentCode = a.Code and " & GetIsNullForSQL() & "(u.UserType,0) = 1 " & _
            " where u.Code = " & pUserId & ""
            rs = OpenDataTable(strsql, TableName, True)
            Return rs

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAgentDetail", "dUsers", True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same join without a user filter, so an agent linked to several qualifying users
    ''' appears once for each of them.
    ''' </summary>
    Public Function GetAllAgent() As DataTable
        Dim strsql As String
        Dim rs As DataTable
        Try
            strsql = "select a.BranchCode,a.Code,a.AgentName,a.AccountCode,a.CollectionAccount from DailyAgent a inner join users u " & _
            " on u.DailyAgentCode = a.Code and " & GetIsNullForSQL() & "(u.UserType,0) = 1 "
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAllAgent", "dDailyAgent", True)
        End Try
    End Function


    ''' <summary>
    ''' A null agent name comes back as an empty string, and a null collection account comes back as
    ''' 0.
    ''' </summary>
    Public Function getDailyAgentdetails(ByVal intAgentcode As Integer, ByVal intBranchcode As Integer) As DataTable
        Dim strSql As String
        Try

            strSql = "select " & GetIsNullForSQL() & "(agentname,'') as agentname," & _
                             GetIsNullForSQL() & "(collectionaccount,0) as  collectionaccount from dailyagent" & _
                        " where code = " & intAgentcode & "  and branchcode = " & intBranchcode
            getDailyAgentdetails = OpenDataTable(strSql, "", True)
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "getDailyAgent", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Writes a new entry date for one agent through ExecuteQuery, passing 180 as its third
    ''' argument.
    ''' </summary>
    Public Function updateDailyAgentEntryDate(ByVal intAgentcode As Integer, ByVal intBranchcode As Integer, ByVal dtEntryDate As DateTime) As Boolean

        Try
            ExecuteQuery("update dailyagent set entrydate ='" & GetDateStringForSQL(dtEntryDate, False) & "' where branchcode =" & intBranchcode & " and code =" & intAgentcode, True, 180)
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "updateDailyAgentEntryDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Does the same update as UpdateDetailsThruEntryGen, but through ExecuteQuery. Errors are
    ''' reported under the name "updateDailyAgentEntryDate".
    ''' </summary>
    Public Function updateDailyAgentLastCreditDate(ByVal intAgentcode As Integer, ByVal intBranchcode As Integer, ByVal dtLastCreditDate As DateTime) As Boolean

        Try
            ExecuteQuery("update dailyagent set LastCreditDate ='" & GetDateStringForSQL(dtLastCreditDate, False) & "' where branchcode =" & intBranchcode & " and code =" & intAgentcode, True, 180)
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "updateDailyAgentEntryDate", gModuleName, True)
        End Try
    End Function
End Class
