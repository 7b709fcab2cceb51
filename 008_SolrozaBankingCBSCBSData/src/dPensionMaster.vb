Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for PensionMaster (one row per PPO number), used by bPensionMaster and by the
''' pension correction list of dChangeHistory. Values go to the database as parameters.
''' </summary>
Public Class dPensionMaster
    Inherits DataCommon

    Private Const TableName As String = "PensionMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPensionMaster"

    ''' <summary>The record of one PPO number (trimmed, upper case); an empty table with the columns when there is none.</summary>
    Public Function GetRecord(ByVal PPONo As String) As DataTable
        Try
            Return OpenTable("SELECT * FROM PensionMaster WHERE PPONo = {0}", (PPONo & "").Trim.ToUpper)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecord(ByVal AutoNo As Long) As DataTable
        Try
            Return OpenTable("SELECT * FROM PensionMaster WHERE Auto = {0}", AutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>Saves the rows; a new row gets the next Auto number.</summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nAutoNo As Long
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If nAutoNo = 0 Then nAutoNo = GetNextAutoNo(TableName)
                    dr("Auto") = nAutoNo
                    nAutoNo += 1
                End If
            Next
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>The pensions of a branch that are not closed.</summary>
    Public Function GetList(ByVal BranchCode As Integer) As DataTable
        Try
            Return OpenTable("SELECT Auto, PPONo, Name, CreditAcNo FROM PensionMaster WHERE BranchCode = {0} AND " & _
                             GetIsNullForSQL() & "(Status,0) <> {1} ORDER BY PPONo", BranchCode, CInt(EnumClass.StatusEnum.Closed))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Return GetPendingList(EnumClass.AuthorisedEnum.UnAuthorised, "Entry", pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedCloseList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Return GetPendingList(EnumClass.AuthorisedEnum.closingAuthorisation, "Closing", pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCloseList", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedCorrectionList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Return GetPendingList(EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED, "Corr", pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCorrectionList", gModuleName)
        End Try
    End Function

    ''' <summary>True when a record with this PPO number (trimmed, upper case) already stands.</summary>
    Public Function CheckDuplicate(ByVal PPONo As String) As Boolean
        Try
            Return OpenTable("SELECT Auto FROM PensionMaster WHERE PPONo = {0}", (PPONo & "").Trim.ToUpper).Rows.Count > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName)
        End Try
    End Function

    ''' <summary>The Auto number of a PPO number; 0 when there is none.</summary>
    Public Function GetAutoNo(ByVal PPONo As String) As Long
        Try
            Dim rs As DataTable = OpenTable("SELECT Auto FROM PensionMaster WHERE PPONo = {0}", (PPONo & "").Trim.ToUpper)
            If rs.Rows.Count = 0 OrElse IsDBNull(rs.Rows(0)("Auto")) Then Return 0
            Return CLng(rs.Rows(0)("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>The PPO number of an Auto number; "" when there is none.</summary>
    Public Function GetPPONo(ByVal AutoNo As Long) As String
        Try
            Dim rs As DataTable = OpenTable("SELECT PPONo FROM PensionMaster WHERE Auto = {0}", AutoNo)
            If rs.Rows.Count = 0 Then Return ""
            Return rs.Rows(0)("PPONo") & ""
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPPONo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Records of the branch waiting in one authorisation state, with the operator of that step
    ''' (EntryOpr, CorrOpr or ClosingOpr). A supervisor (pSpr &gt; 0) does not see his own
    ''' records, since he may not pass them.
    ''' </summary>
    Private Function GetPendingList(ByVal pAuthorised As EnumClass.AuthorisedEnum, ByVal pStep As String, ByVal pBranchCode As Integer, ByVal pSpr As Integer) As DataTable
        Dim sQuery As String = "SELECT p.Auto, p.PPONo, p.Name, p.CreditAcNo, u.AlphaCode AS Opr, p." & pStep & "Node AS Node " & _
                               "FROM PensionMaster p LEFT OUTER JOIN Users u ON p." & pStep & "Opr = u.Code " & _
                               "WHERE p.BranchCode = {0} AND p.Authorised = {1} AND " & GetIsNullForSQL() & "(p." & pStep & "Opr,0) <> {2} ORDER BY p.PPONo"
        Return OpenTable(sQuery, pBranchCode, CInt(pAuthorised), pSpr)
    End Function

    ''' <summary>Runs sQuery with the values as parameters ({0}, {1} ... mark their places).</summary>
    Private Function OpenTable(ByVal sQuery As String, ByVal ParamArray pValues() As Object) As DataTable
        Dim cmd As Common.DbCommand = Nothing
        Try
            Dim mark As String = If(DBType = EnumClass.DataBaseTypeEnum.ORACLE, ":", "@")
            Dim sNames(pValues.Length - 1) As Object
            For i As Integer = 0 To pValues.Length - 1
                sNames(i) = mark & "p" & i
            Next
            cmd = GetDataCommand(String.Format(sQuery, sNames))
            For i As Integer = 0 To pValues.Length - 1
                Dim p As Common.DbParameter = cmd.CreateParameter()
                p.ParameterName = CStr(sNames(i))
                p.Value = pValues(i)
                cmd.Parameters.Add(p)
            Next
            Return OpenCommandTable(cmd, TableName)
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

End Class
