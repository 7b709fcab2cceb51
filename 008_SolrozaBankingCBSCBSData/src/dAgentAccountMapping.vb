' Maintains the link between daily agents and the accounts they serve, stored in
' AgentAccountMapping. Mappings are read and saved through OpenDataTable and UpdateDataTable and
' listed with the account name and the joined customer address. They can be deleted while their
' Status is still unset, and are then authorised or rejected in bulk per agent by setting
' AuthorisedStatus to 1 or 9. Most methods take an optional pCondition that is appended as raw SQL
' after their own WHERE clause, so it must begin with a connective such as " And ". Errors are
' rethrown through LANVOVEXError.
Option Strict Off
Imports System.Data


Public Class dAgentAccountMapping
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAgentAccountMapping"
    Protected Const TableName As String = "AgentAccountMapping"

    ''' <summary>
    ''' Selects the mapping of one agent to one account; a non-blank sQuery replaces that query
    ''' entirely.
    ''' </summary>
    Public Function GetRecord(ByVal pAgentId As Integer, ByVal pAcNo As Long, Optional ByRef sQuery As String = "", Optional ByVal dt As Data.DataTable = Nothing) As Data.DataTable
        Dim strSQL As String
        Try
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery(TableName) _
                    & " Where AgentId = " & pAgentId _
                    & " And AcNo = " & pAcNo
            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only on Oracle, and only for the first row, is Auto set from the sequence, whether
            ' or not that row is newly added; other rows keep the Auto they carry. Val turns the
            ' sequence result into a number.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                If dt.Rows.Count <> 0 Then
                    dt.Rows(0).Item("Auto") = Val(GetNextSequenceValue("seq_agentaccountmapping"))
                End If
            End If
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty table when no row matches, so callers must test for
    ''' Nothing before reading rows.
    ''' </summary>
    Public Function GetList(ByVal AgentId As Integer, Optional ByVal pCondition As String = "") As Data.DataTable
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            ' Rows with Status 9 are left out; a NULL Status counts as 0 and so stays in.
            sSQL = " Select * From AgentAccountMapping Where " & GetIsNullForSQL() & "(Status,0) <> 9 "
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            dt = OpenDataTable(sSQL, dt, TableName)
            If dt.Rows.Count > 0 Then
                GetList = dt
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The always-false WHERE 1&lt;&gt;1 returns no rows, so the result carries only the column
    ''' layout, ready for new rows to be added and saved with InsertUpdateRecord.
    ''' </summary>
    Public Function GetTableStructure() As Data.DataTable
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            sSQL = " Select * From AgentAccountMapping Where 1<>1"
            GetTableStructure = OpenDataTable(sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

    Public Function GetAgentExistAccount(ByVal iAgentId As Integer, Optional ByVal pCondition As String = "") As Data.DataTable
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            ' The two branches differ only in concatenation and null functions: || and NVL on
            ' Oracle, + and IsNull elsewhere. With +, one NULL address part makes the whole
            ' AccountAddress NULL, while Oracle's || treats NULL as empty, so the other parts
            ' remain.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = " Select AAM.Auto, AAM.AgentId," _
                     & " AAM.AcNo, A.Name As AccountName, " _
                     & " C.ResAddress1 || ',' || " _
                     & " C.ResAddress2 || ',' || " _
                     & " C.ResAddress3 || ',' || " _
                     & " C.ResCity As AccountAddress " _
                     & " From AgentAccountMapping AAM, Accounts A, Customer C " _
                     & " Where AAM.AcNo = A.AcNo " _
                     & " And AAM.AgentId = " & iAgentId _
                     & " And A.CustomerNumber = C.Code " _
                     & " And NVL(AAM.Status,0) <> 9 "
            Else
                sSQL = " Select AAM.Auto, AAM.AgentId," _
                     & " AAM.AcNo, A.Name As AccountName, " _
                     & " C.ResAddress1 + ',' + " _
                     & " C.ResAddress2 + ',' + " _
                     & " C.ResAddress3 + ',' + " _
                     & " C.ResCity As AccountAddress " _
                     & " From AgentAccountMapping AAM, Accounts A, Customer C " _
                     & " Where AAM.AcNo = A.AcNo " _
                     & " And AAM.AgentId = " & iAgentId _
                     & " And A.CustomerNumber = C.Code " _
                     & " And IsNull(AAM.Status,0) <> 9 "
            End If
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            GetAgentExistAccount = OpenDataTable(sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Deletes only mappings whose Status is 0 or NULL, leaving rows in any other status untouched.
    ''' Returns True when ExecuteQuery gives back a non-zero value.
    ''' </summary>
    Public Function DeleteRecordForAgent(ByVal iAgentId As Integer, Optional ByVal pCondition As String = "") As Boolean
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            sSQL = " Delete From AgentAccountMapping " _
                     & " Where " & GetIsNullForSQL() & "(Status,0) = 0 " _
                     & " And AgentId = " & iAgentId
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            DeleteRecordForAgent = ExecuteQuery(sSQL) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Distinct gives one row per agent that has any mapping, with its name taken from DailyAgent.
    ''' Unlike the other lists, it applies no Status filter of its own, so any narrowing comes from
    ''' pCondition.
    ''' </summary>
    Public Function GetGridForAuthorisation(Optional ByVal pCondition As String = "") As Data.DataTable
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            sSQL = " Select Distinct AAM.AgentId, DA.AgentName " _
                 & " From AgentAccountMapping AAM, DailyAgent DA " _
                 & " Where AAM.AgentId = DA.Code "
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            GetGridForAuthorisation = OpenDataTable(sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same join as GetAgentExistAccount, narrowed to rows still awaiting a decision,
    ''' meaning an AuthorisedStatus of 0 or NULL.
    ''' </summary>
    Public Function GetAgentExistAccountForAuthorise(ByVal iAgentId As Integer, Optional ByVal pCondition As String = "") As Data.DataTable
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = " Select AAM.Auto, AAM.AgentId," _
                     & " AAM.AcNo, A.Name As AccountName, " _
                     & " C.ResAddress1 || ',' || " _
                     & " C.ResAddress2 || ',' || " _
                     & " C.ResAddress3 || ',' || " _
                     & " C.ResCity As AccountAddress " _
                     & " From AgentAccountMapping AAM, Accounts A, Customer C " _
                     & " Where AAM.AcNo = A.AcNo " _
                     & " And AAM.AgentId = " & iAgentId _
                     & " And A.CustomerNumber = C.Code " _
                     & " And NVL(AAM.Status,0) <> 9 " _
                     & " And NVL(AAM.AuthorisedStatus,0) = 0 "
            Else
                sSQL = " Select AAM.Auto, AAM.AgentId," _
                     & " AAM.AcNo, A.Name As AccountName, " _
                     & " C.ResAddress1 + ',' + " _
                     & " C.ResAddress2 + ',' + " _
                     & " C.ResAddress3 + ',' + " _
                     & " C.ResCity As AccountAddress " _
                     & " From AgentAccountMapping AAM, Accounts A, Customer C " _
                     & " Where AAM.AcNo = A.AcNo " _
                     & " And AAM.AgentId = " & iAgentId _
                     & " And A.CustomerNumber = C.Code " _
                     & " And IsNull(AAM.Status,0) <> 9 " _
                     & " And IsNull(AAM.AuthorisedStatus,0) = 0 "
            End If
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            GetAgentExistAccountForAuthorise = OpenDataTable(sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' One statement sets AuthorisedStatus to 1, with the user and time, on every pending (0 or
    ''' NULL) row of the agent whose Status is not 9. Rows already authorised or rejected are not
    ''' touched, so a second run finds nothing left to change.
    ''' </summary>
    Public Function AuthorisRecordForAgent(ByVal iAgentId As Integer, ByVal iAuthorisedBy As Short, ByVal iAuthorisedTime As Date, Optional ByVal pCondition As String = "") As Boolean
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            sSQL = " Update AgentAccountMapping " _
                 & " Set AuthorisedStatus = 1, AuthorisedBy = " & iAuthorisedBy & ", AuthorisedTime = '" & GetDateStringForSQL(iAuthorisedTime) & "'" _
                 & " Where AgentId = " & iAgentId _
                 & " And " & GetIsNullForSQL() & "(Status,0) <> 9" _
                 & " And " & GetIsNullForSQL() & "(AuthorisedStatus,0) = 0 "
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            AuthorisRecordForAgent = ExecuteQuery(sSQL) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Marks the same pending rows as AuthorisedStatus 9. A rejected row then drops out of
    ''' GetAgentExistAccountForAuthorise but still shows in GetAgentExistAccount, which filters on
    ''' Status, not AuthorisedStatus.
    ''' </summary>
    Public Function RejectRecordForAgent(ByVal iAgentId As Integer, ByVal iAuthorisedBy As Short, ByVal iAuthorisedTime As Date, Optional ByVal pCondition As String = "") As Boolean
        Try
            Dim sSQL As String
            Dim dt As New Data.DataTable
            sSQL = " Update AgentAccountMapping " _
                 & " Set AuthorisedStatus = 9, AuthorisedBy = " & iAuthorisedBy & ", AuthorisedTime = '" & GetDateStringForSQL(iAuthorisedTime) & "'" _
                 & " Where AgentId = " & iAgentId _
                 & " And " & GetIsNullForSQL() & "(Status,0) <> 9" _
                 & " And " & GetIsNullForSQL() & "(AuthorisedStatus,0) = 0 "
            If pCondition.Trim.Length > 0 Then
                sSQL = sSQL & pCondition
            End If
            RejectRecordForAgent = ExecuteQuery(sSQL) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", gModuleName)
        End Try
    End Function

End Class
