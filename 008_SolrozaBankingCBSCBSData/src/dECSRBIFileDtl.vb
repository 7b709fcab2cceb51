' Data access for ECSRBIFileDtl rows: plain reads and saves, authorising or rejecting one row,
' return-reason lookup, selecting status 2 rows for a date and branch range, and per-account
' totals of unauthorised amounts. markECSAuthorised writes status 2 on rejection, and
' GenerateECSReturnAscii later selects exactly the rows with status 2 and authorised 1 for a date.
' The authorise path also copies the transaction date into matching ECSMANDATE rows, so it touches
' two tables. Shared SQL fragments come from DataCommon, such as GetIsNullForSQL for the
' database's null-replacement function.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Globalization
Public Class dECSRBIFileDtl : Inherits DataCommon
#Region "Class Data Members"
    Private Const TableName As String = "ECSRBIFileDtl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dECSRBIFileDtl"
#End Region

#Region "Class Methods"
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName)
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The numeric auto value is concatenated into the filter. The result is assigned to the
    ''' function name, and VB returns that as the function's value.
    ''' </summary>
    Public Function GetRecordFromAuto(ByVal mAuto As Double) As DataTable
        Try
            Dim sQuery As String
            sQuery = GetSelectQuery(TableName) & " where auto =" & mAuto
            GetRecordFromAuto = OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecordFromAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Checks the customer table rather than ECSRBIFileDtl. The Finally block clears and disposes
    ''' the table on both the success path and the failure path.
    ''' </summary>
    Private Function CustIDExists(ByVal intCustID As Long) As Boolean
        Dim mdt As DataTable
        mdt = New DataTable
        Try
            Dim sQuery As String
            sQuery = "select code from customer where code = " & intCustID
            mdt = OpenDataTable(sQuery, TableName, True)
            If mdt.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "CustIDExists", gModuleName, True)
        Finally
            If Not (mdt Is Nothing) Then
                mdt.Clear()
                mdt.Dispose()
                mdt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Marks one row, picked by auto and branch, as authorised. On rejection it sets status 2,
    ''' leaves entrygenerated at 0, and stores the reason and the return charge. Otherwise it sets
    ''' entrygenerated to 1 and builds a second update for the matching mandate. Quotes in the
    ''' supervisor and reason text are doubled so they fit inside the SQL literal.
    ''' </summary>
    Public Function markECSAuthorised(ByVal mauto As Double, ByVal mBranchCode As Integer, ByVal mSupervisor As String, Optional ByVal mReject As Boolean = False, Optional ByVal mReason As String = "", Optional ByVal pReturnCharges As Decimal = 0) As Boolean
        Dim dCmd As DataCommon
        Try
            dCmd = New dECSRBIFileDtl
            Dim xsupdate As String = ""
            Dim xstext As String
            If mReject Then
                xstext = "update ecsrbifiledtl set authorised = 1," & _
                         "supervisor = '" & Replace(mSupervisor, "'", "''") & _
                         "',entrygenerated = 0,status = 2,reason='" & Replace(mReason, "'", "''") & "',ReturnCharge=" & pReturnCharges & _
                         " where auto = " & mauto & " and branchcode =" & mBranchCode
            Else
                xstext = "update ecsrbifiledtl set authorised = 1," & _
                         "supervisor = '" & Replace(mSupervisor, "'", "''") & _
                         "',entrygenerated = 1 where auto = " & mauto & " and branchcode =" & mBranchCode
                ' Oracle has no UPDATE ... FROM join, so the date comes from a subquery. The same
                ' join, repeated inside the IN filter, limits which mandate accounts get updated.
                If DBType = DataBaseTypeEnum.Oracle Then
                    xsupdate = "update ecsmandate e set e.ecsexecutiondate = (select l.ecstransdate " & _
                               "from ecsmandate e,ecsrbifiledtl l " & _
                               "where e.acno=l.Destacno  and e.usernumber=l.usernumber and l.ecstranscode = 66 " & _
                               "and l.auto = " & mauto & " and e.branchcode =" & mBranchCode & " and " & GetIsNullForSQL() & "(e.status,0) not in (7,9) and " & GetIsNullForSQL() & "(e.authorised,0)=1 " & _
                               " and e.effectivedate <=l.ecstransdate and e.validupto >=l.EcsTransdate) " & _
                               " where e.acno in (select e.acno " & _
                               "from ecsmandate e,ecsrbifiledtl l " & _
                               "where e.acno=l.Destacno  and e.usernumber=l.usernumber and l.ecstranscode = 66 " & _
                               "and l.auto = " & mauto & " and e.branchcode =" & mBranchCode & " and " & GetIsNullForSQL() & "(e.status,0) not in (7,9) and " & GetIsNullForSQL() & "(e.authorised,0)=1 " & _
                               " and e.effectivedate <=l.ecstransdate and e.validupto >=l.EcsTransdate) "
                Else
                    ' Other databases use the UPDATE ... FROM join form. In both forms a mandate
                    ' qualifies only when all of these hold: account and user number match the
                    ' detail row, the row's transaction code is 66, the mandate status is not 7 or
                    ' 9, the mandate is authorised, and the transaction date lies between its
                    ' effective and valid-up-to dates.
                    xsupdate = "update ecsmandate " & _
                               "set ecsexecutiondate = l.ecstransdate from ecsmandate e,ecsrbifiledtl l " & _
                               "where e.acno=l.Destacno  and e.usernumber=l.usernumber and l.ecstranscode = 66 " & _
                               "and l.auto = " & mauto & " and e.branchcode =" & mBranchCode & " and " & GetIsNullForSQL() & "(e.status,0) not in (7,9) " & _
                               " and " & GetIsNullForSQL() & "(e.authorised,0)=1  and e.effectivedate <=l.ecstransdate and e.validupto >=l.EcsTransdate "
                End If
            End If
            ' The mandate update runs only when the detail row itself changed. If no row matched
            ' auto and branch, nothing is returned explicitly, so the function yields False, the
            ' Boolean default.
            If ExecuteQuery(xstext, True, 180) > 0 Then
                If xsupdate <> "" Then
                    ExecuteQuery(xsupdate, True, 180)
                End If
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "markECSAuthorised", gModuleName, True)
        Finally
            dCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Credit requests get reasons with ApplyTo 0 or 2, and all others get 1 or 2. Reasons with
    ''' ApplyTo 2 therefore appear in both lists, which are ordered by Code.
    ''' </summary>
    Public Function GetECSReturnReason(ByVal mIsCredit As Boolean) As DataTable
        Dim sQuery As String
        Try
            If mIsCredit = True Then
                sQuery = GetSelectQuery("ECSReturnReason") & " where ApplyTo in (0,2) order by Code "
            Else
                sQuery = GetSelectQuery("ECSReturnReason") & " where ApplyTo in (1,2) order by Code "
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetECSReturnReason", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pBranchCode is trimmed and parsed as an invariant integer, so " 12 " becomes 12. Non-numeric
    ''' text throws before any query runs. The branch range includes both ends.
    ''' </summary>
    Public Function GenerateECSReturnAscii(ByVal pBranchCode As String, ByVal toBrCode As Integer, ByVal pTrnDate As Object, Optional ByVal pCrDr As Short = 0) As DataTable
        Dim sQuery As String
        Try
            sQuery = GetSelectQuery("ecsrbifiledtl") & " where status = 2 and authorised = 1  and ECSTransDate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "'"
            sQuery = sQuery & " and branchcode between " & Integer.Parse(pBranchCode.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) & " and " & toBrCode
            ' pCrDr 1 keeps only transaction code 66 and 2 keeps only 22. Any other value,
            ' including the default 0, keeps both.
            If pCrDr = 1 Then
                sQuery = sQuery & " and ECSTransCode = 66 "
            ElseIf pCrDr = 2 Then
                sQuery = sQuery & " and ECSTransCode = 22 "
            End If
            Return OpenDataTable(sQuery, "ecsrbifiledtl", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateECSReturnAscii", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Both outputs are reset to 0 first, so each stays 0 unless its sum is read. Each query totals
    ''' the unauthorised, status 0 rows for the account: code 22 goes into ShadowCR and code 66 into
    ''' ShadowDR. With no such rows, the null replacement gives 0 instead of DBNull, which CDec
    ''' could not convert.
    ''' </summary>
    Public Sub GetAcShadowBalances(ByVal AcNo As Long, ByRef ShadowCR As Decimal, ByRef ShadowDR As Decimal)
        Dim mdt As New DataTable
        ShadowCR = 0
        ShadowDR = 0
        Dim sSql As String
        Try
            sSql = "select " & GetIsNullForSQL() & "(sum(e.EcsTransAmount),0) from ecsrbifiledtl e, AccountMaster am where e.EcsTranscode= 22 and e.DestAcno=am.acno and " & GetIsNullForSQL() & "(e.status,0)=0 and " & _
                GetIsNullForSQL() & "(e.authorised,0)=0 and am.acno =  " & AcNo
            mdt = OpenDataTable(sSql, TableName, True)
            If mdt.Rows.Count > 0 Then
                ShadowCR = CDec(mdt.Rows(0)(0))
            End If
            sSql = "select " & GetIsNullForSQL() & "(sum(e.EcsTransAmount),0) from ecsrbifiledtl e, AccountMaster am where e.EcsTranscode= 66 and e.DestAcno=am.acno and " & GetIsNullForSQL() & "(e.status,0)=0 and " & _
                GetIsNullForSQL() & "(e.authorised,0)=0 and am.acno =  " & AcNo
            mdt = OpenDataTable(sSql, TableName, True)
            If mdt.Rows.Count > 0 Then
                ShadowDR = CDec(mdt.Rows(0)(0))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcShadowBalances", gModuleName, True)
        End Try
    End Sub
#End Region

End Class
