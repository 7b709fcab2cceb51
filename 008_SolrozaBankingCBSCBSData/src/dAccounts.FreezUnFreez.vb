' Keeps account freeze and unfreeze entries in AccountFreez, lists the ones awaiting authorisation
' or still open, and applies a freeze or unfreeze to the account tables. InsertUpdateRecord
' numbers new entries. UpdateAccountFeezDetails writes the freezing indicator, the frozen amount
' and the account status, then logs the change. To log it, GetAcStatusChangeHistoryRecord must run
' first, because the empty schema table it returns is filled and handed to
' AddInAcStatusChangeHistory. Where the SQL text differs between Oracle and SQL Server, DBType
' picks the variant.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dAccountFreez : Inherits DataCommon
    Private Const TableName As String = "AccountFreez"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountFreez"

    ''' <summary>
    ''' Returns the AccountFreez row whose Auto equals pAutoNo, or an empty table if there is none.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim sQuery As String
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto= " & pAutoNo
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' nextNo starts at 0, so GetNextAutoNo runs once and only if some row is Added. Later
            ' added rows take consecutive numbers: if it returns 41 and three rows are added, they
            ' get 41, 42 and 43. Modified or deleted rows keep their Auto.
            Dim nextNo As Integer
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If nextNo = 0 Then nextNo = GetNextAutoNo(TableName)
                    dr("Auto") = nextNo
                    nextNo += 1
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAcNo(ByVal pAcNo As Long) As DataTable
        Try
            Dim sQuery As String
            ' Both variants return at most one row, the newest entry (highest Auto) for the
            ' account that is not status 9. Oracle has no TOP, so the ordering happens in a
            ' subquery and ROWNUM is applied outside it. Applied in the same query, ROWNUM would
            ' be assigned before ORDER BY.
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "Select * From (Select " & dbHelper.GetFieldNames(TableName) & " From AccountFreez where AcNo= " & pAcNo & " and status<>9 order by auto desc) Where rownum <= 1"
            Else
                sQuery = "Select top 1 " & dbHelper.GetFieldNames(TableName) & " From AccountFreez where AcNo= " & pAcNo & " and status<>9 order by auto desc"
            End If
            'status<>9 for locker
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal shFreezUnfreez As Short) As DataTable
        Try
            Dim sQuery As String
            ' A value of 1 lists unauthorised freezes (FreezAuthorised 0, Status 0) entered at
            ' pBranchCode. Any other value lists unauthorised unfreezes (UnFreezAuthorised 0,
            ' Status 1). The outer join on users keeps entries whose operator has no user row,
            ' leaving AlphaCode NULL.
            If shFreezUnfreez = 1 Then
                sQuery = "select f.Auto,f.AcNo,A.name,f.FreezDate,f.FreezReason,f.FreezEntryNode,u.AlphaCode,f.FreezOperator from Accounts A,AccountFreez f left outer join users u on f.FreezOperator = u.code  where f.acno = a.acno and f.FreezAuthorised=0 and f.Freezbranchcode = " & pBranchCode & " and f.Status=0"
            Else
                sQuery = "select f.Auto,f.AcNo,A.name,f.UnFreezDate,f.UnFreezReason,f.UnFreezEntryNode,u.AlphaCode,f.UnFreezOperator from Accounts A,AccountFreez f left outer join users u on f.UnFreezOperator = u.code  where f.acno = a.acno and f.UnFreezAuthorised=0 and f.UnFreezbranchcode = " & pBranchCode & " and f.Status=1"
            End If
            Return OpenDataTable(sQuery, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    Public Function UpdateAccountFeezDetails(ByVal pAcNo As Long, ByVal pFreezInd As Integer, ByVal pFreezAmt As Decimal, Optional ByVal pBaseType As Short = 0, Optional ByVal pForUnFreeze As Boolean = False, Optional ByVal pIsForCardReq As Boolean = False, Optional ByVal iSpr As Int32 = 0, Optional ByVal iAuthoNode As Int32 = 0, Optional ByVal iOpr As Int32 = 0) As Boolean
        Try
            Dim sBegin As String
            ' For a locker, only Locker and LockerAccount are changed. An unfreeze sets status 1
            ' and Freezing 0. A freeze sets status 7 and Freezing to pFreezInd. No history row is
            ' written on this path.
            If pBaseType <> 0 And pBaseType = BaseTypeEnum.Locker Then
                If pForUnFreeze Then
                    sBegin = "Begin Update Locker set status = 1  where acno=" & pAcNo & "; Update LockerAccount set Freezing=" & 0 & ",status = 1   where acno=" & pAcNo & "; end; "
                    ExecuteQuery(sBegin, True, 180)
                Else
                    sBegin = "Begin Update Locker set status = 7  where acno=" & pAcNo & "; Update LockerAccount set Freezing=" & pFreezInd & ",status = 7 where acno=" & pAcNo & "; end; "
                    ExecuteQuery(sBegin, True, 180)
                End If
            Else
                ' For other accounts, FreezingInd is set, and pFreezAmt is added to FreezingAmount
                ' on a freeze, with NULL taken as 0, or subtracted from it on an unfreeze. The
                ' amount is formatted with InvariantCulture, so the SQL always gets 1500.5 rather
                ' than 1500,5 under a comma-decimal culture.
                Select Case DBType
                    Case DataBaseTypeEnum.Oracle
                        ' On Oracle, the statements are wrapped in a Begin ... end; block so they
                        ' go to the server as one call.
                        sBegin = "Begin Update AccountCodes set FreezingInd=" & pFreezInd & " where acno=" & pAcNo & ";" & "Update AccountMaster set FreezingAmount=" & IIf(pForUnFreeze, "FreezingAmount - ", "nvl(FreezingAmount,0) + ") & pFreezAmt.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where acno=" & pAcNo & ";"
                        ' With pIsForCardReq set, Accounts.status is left unchanged and only the
                        ' indicator and amount move.
                        If Not pIsForCardReq Then
                            If pForUnFreeze Then
                                ' An unfreeze restores Active only if the account has no
                                ' AccountFreez row left with status 0 and no unfreeze date. An
                                ' account with another open freeze therefore stays Frozen.
                                sBegin = sBegin & "Update Accounts set status=" & IIf(pForUnFreeze, AccountStatusEnum.Active, AccountStatusEnum.Frozen) & " where acno=" & pAcNo & " And Acno not in (select distinct Acno from accountfreez where status = 0 and unfreezdate is null) ; "
                            Else
                                ' A freeze sets Frozen without any further condition.
                                sBegin = sBegin & "Update Accounts set status=" & IIf(pForUnFreeze, AccountStatusEnum.Active, AccountStatusEnum.Frozen) & " where acno=" & pAcNo & " ;"
                            End If
                        End If
                        sBegin = sBegin & "end; "
                    Case DataBaseTypeEnum.SqlServer
                        sBegin = "Update AccountCodes set FreezingInd=" & pFreezInd & " where acno=" & pAcNo & ";"
                        sBegin = sBegin & "Update AccountMaster set FreezingAmount=" & IIf(pForUnFreeze, "FreezingAmount - ", GetIsNullForSQL() & "(FreezingAmount,0) + ") & pFreezAmt.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where acno=" & pAcNo & ";"
                        If Not pIsForCardReq Then
                            If pForUnFreeze Then
                                sBegin = sBegin & "Update Accounts set status=" & IIf(pForUnFreeze, AccountStatusEnum.Active, AccountStatusEnum.Frozen) & " where acno=" & pAcNo & " And Acno not in (select distinct Acno from accountfreez where status = 0 and unfreezdate is null) ;"
                            Else
                                sBegin = sBegin & "Update Accounts set status=" & IIf(pForUnFreeze, AccountStatusEnum.Active, AccountStatusEnum.Frozen) & " where acno=" & pAcNo & " ;"
                            End If
                        End If
                End Select

                ExecuteQuery(sBegin, True, 180)
                ' After an unfreeze, a negative balance is reset to 0. Unfreezing 700 from an
                ' amount of 500 gives -200, which becomes 0.
                If pForUnFreeze Then
                    sBegin = "Update AccountMaster set FreezingAmount=0 where acno=" & pAcNo & " and   FreezingAmount < 0 "
                    ExecuteQuery(sBegin, True, 180)
                End If


                'Insert History
                Dim history As New dAccountFreez
                ' An empty table shaped like AccountStatusChangeHistory is used to build the
                ' history row.
                Dim dt As DataTable = history.GetAcStatusChangeHistoryRecord()
                Dim dr As DataRow = dt.NewRow()
                dr("AcNo") = pAcNo
                ' An unfreeze records Frozen to Active, and a freeze records Active to Frozen.
                ' NewStatus is derived from OldStatus, so the pair is always opposite. The row is
                ' written even when pIsForCardReq left the status alone, or when another open
                ' freeze blocked the reset.
                dr("OldStatus") = IIf(pForUnFreeze, AccountStatusEnum.Frozen, AccountStatusEnum.Active)
                dr("NewStatus") = IIf(dr("OldStatus") = AccountStatusEnum.Frozen, AccountStatusEnum.Active, AccountStatusEnum.Frozen)
                ' EntryDate is the bank working date, while EntryTime is the machine's current
                ' time.
                dr("EntryDate") = getBankWorkingDate()
                dr("EntryTime") = Now
                ' iOpr, iAuthoNode and iSpr are 0 when callers omit them.
                dr("EntryOpr") = iOpr
                dr("EntryNode") = iAuthoNode
                dr("ChangeType") = AcStatusChangeType.AccountFreez
                dr("Supervisor") = iSpr
                dt.Rows.Add(dr)
                history.AddInAcStatusChangeHistory(dt)
                history = Nothing
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            ' Returns True whenever no exception occurs. A failure surfaces as the thrown error,
            ' never as False.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountFeezDetails", gModuleName, True)
        End Try
    End Function

    Public Function GetListByAcnoForFreezUnMark(ByVal mAcno As Double) As DataTable
        Try
            Dim sQuery As String
            ' Lists the account's open freezes (status 0), oldest first. The indicator description
            ' is taken in the current UI culture, for example fr-FR compared as FR-FR, and falls
            ' back to the EN-US text when no translation exists. The join on Terminals keeps
            ' entries with an unknown entry node, leaving FreezBranch NULL. Users is an inner
            ' join, so entries whose operator has no user row are dropped.
            sQuery = "select a.Auto, b.descr Freezingind, a.freezdate, a.freezingamount, a.freezreason,u.AlphaCode as FreezBy,t.BranchCode FreezBranch from accountfreez a left outer join Terminals t on t.Code=a.freezentrynode , users u,  (select c1.code," & GetIsNullForSQL() & "(c2.descr,c1.descr) as descr from freezingind c1 left outer join freezingind c2 on c1.code=c2.code and UPPER(c2.LangId)='" & (Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName & "").Trim().ToUpper() & "' where UPPER(c1.LangId)='EN-US') b where a.acno = " & mAcno & " and a.freezingind = b.code and a.freezoperator =u.code  and a.status = 0 order by a.auto "
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcnoForFreezUnMark", gModuleName, True)
        End Try
    End Function


    Public Function GetAcStatusChangeHistoryRecord() As DataTable
        Try
            Dim sQuery As String
            ' The filter AutoNo=-1 returns the column layout without existing rows, provided no
            ' row has AutoNo -1.
            sQuery = dbHelper.GetSelectQuery("AccountStatusChangeHistory") & " where AutoNo=-1"
            Return OpenDataTable(sQuery, "AccountStatusChangeHistory", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcStatusChangeHistoryRecord", gModuleName, True)
        End Try
    End Function
    Public Function AddInAcStatusChangeHistory(ByRef dt As DataTable) As Boolean
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' On Oracle, each added row gets AutoNo from SEQ_AccountStatusChangeHistory,
                    ' one call per row. On other databases, AutoNo is not set here.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        dr("AutoNo") = GetNextSequenceValue("SEQ_AccountStatusChangeHistory")
                    End If
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddInAcStatusChangeHistory", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' These values are stored in the ChangeType column of the history table.
    ''' UpdateAccountFeezDetails writes AccountFreez.
    ''' </summary>
    Public Enum AcStatusChangeType
        AccountStatusChange = 1
        DayBegin = 2
        AccountFreez = 3
        AccountClose = 4
        DirectAccountClose = 5
        CustomerDeath = 6
        CorrectionAuth = 7
    End Enum
End Class
