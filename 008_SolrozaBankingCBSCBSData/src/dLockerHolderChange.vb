' Keeps requests to change the customer who holds a locker in the LockerHolderChange table.
' SaveLockerHolder records a pending request with Status 0 and Authorised 0.
' GetUnAuthoriseRecordList lists pending requests. PassRecord or RejectRecord then settles the row
' found by LockerAuto and OldCustomerNumber. Passing also moves the locker's account to the new
' customer.
Imports Solroza.Banking.CBS.iCBSData

Public Class dLockerHolderChange
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerHolderChange"
    Protected Const TableName As String = "LockerHolderChange"

    Public Function GetRecord(ByVal pLockerAuto As Int32) As DataTable
        Dim lQuery As String = ""
        Try
            ' Rows with Status 9 from RejectRecord are left out, but passed rows keep Status 0, so
            ' this can return pending and already authorised changes alike. Both customer joins
            ' are inner, so a row whose old or new number has no customer record is not returned.
            lQuery = "SELECT l.Acno,l.LockerNumber,lh.OldCustomerNumber as OldCustNo, " & _
                " oc.Name as OldCustName,lh.NewCustomerNumber as NewCustNo, " & _
                " nc.Name as NewCustName,lh.Authorised,lh.Operator FROM LockerHolderChange lh " & _
                " inner join Locker l on lh.LockerAuto = l.AUTO " & _
                " inner join customer oc on oc.Code = lh.OldCustomerNumber " & _
                " inner join customer nc on nc.Code = lh.NewCustomerNumber " & _
                " where lh.Status = 0 and LockerAuto = " & pLockerAuto & ""
            Return OpenDataTable(lQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function SaveLockerHolder(ByVal pLockerAuto As Int32, ByVal pOldCustNo As Int32, _
    ByVal pNewCustNo As Int32, ByVal pOperator As Int32, ByVal pEntryDate As Object, ByVal pEntryNode As Int32) As Boolean
        Dim lQuery As String = ""
        Try
            lQuery = "Insert into LockerHolderChange (LockerAuto,OldCustomerNumber,NewCustomerNumber,Status, " & _
                " Authorised,Operator,EntryDate,EntryNode) values " & _
                " (" & pLockerAuto & "," & pOldCustNo & "," & pNewCustNo & ",0,0," & pOperator & ", " & _
                " '" & GetDateStringForSQL(pEntryDate, False) & "'," & pEntryNode & ")"
            ' If the insert throws for any reason, the existing row for this locker and old
            ' customer is overwritten instead, which also resets an authorised or rejected row to
            ' pending. An error from that update reaches the outer handler.
            Try
                ' When neither statement affects a row, control reaches End Function and the
                ' Boolean result is False.
                If ExecuteQuery(lQuery, True, 180) > 0 Then
                    Return True
                End If
            Catch ex As Exception
                lQuery = "update LockerHolderChange set NewCustomerNumber = " & pNewCustNo & ", " & _
                " Operator = " & pOperator & ",EntryDate = '" & GetDateStringForSQL(pEntryDate, False) & "'," & _
                " Status = 0, Authorised = 0, " & _
                " EntryNode = " & pEntryNode & " where LockerAuto = " & pLockerAuto & " " & _
                " and OldCustomerNumber = " & pOldCustNo & ""
                If ExecuteQuery(lQuery, True, 180) > 0 Then
                    Return True
                End If
            End Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveLockerHolder", gModuleName, True)
        End Try
    End Function
    Public Function GetUnAuthoriseRecordList() As DataTable
        Dim lQuery As String = ""
        Try
            lQuery = "SELECT l.Acno,l.LockerNumber,lh.OldCustomerNumber as OldCustNo, " &
                " lh.NewCustomerNumber as NewCustNo,lh.LockerAuto FROM LockerHolderChange lh " &
                " inner join Locker l on lh.LockerAuto = l.AUTO " &
                " where lh.status = 0 and lh.Authorised = 0 "
            Return OpenDataTable(lQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName, True)
        End Try
    End Function
    Public Function PassRecord(ByVal pLockerAuto As Int32, ByVal pOldCustNo As Int32, _
    ByVal pNewCustNo As Int32, ByVal pNewCustName As String, ByVal pSupervisor As Int32, _
    ByVal pAuthoDate As Object, ByVal pAuthoNode As Int32) As Boolean
        Dim lQuery As String
        Try
            ' Authorised becomes 1 while Status stays 0, so the row leaves the unauthorised list
            ' but still shows in GetRecord. NewCustomerNumber is rewritten from the caller's
            ' value, replacing the one saved at entry.
            lQuery = "update LockerHolderChange set NewCustomerNumber = " & pNewCustNo & ", " & _
                " Supervisor = " & pSupervisor & ",AuthoDate = '" & GetDateStringForSQL(pAuthoDate, False) & "'," & _
                " Status = 0, Authorised = 1, " & _
                " AuthoNode = " & pAuthoNode & " where LockerAuto = " & pLockerAuto & " " & _
                " and OldCustomerNumber = " & pOldCustNo & ""

            If ExecuteQuery(lQuery, True, 180) > 0 Then
                '' query to update Customer in account of locker
                lQuery = "Update Accounts set CustomerNumber = " & pNewCustNo & ", " & _
                        " Name = '" & Replace(pNewCustName, "'", "''") & "' " & _
                        " where AcNo = (Select AcNo from Locker where Auto = " & pLockerAuto & ")"
                ' The account is found through the locker's AcNo. If this second update touches no
                ' row, the function returns False even though the holder change is already marked
                ' authorised.
                If ExecuteQuery(lQuery, True, 180) > 0 Then
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName, True)
        End Try
    End Function
    Public Function RejectRecord(ByVal pLockerAuto As Int32, ByVal pOldCustNo As Int32, _
    ByVal pNewCustNo As Int32, ByVal pSupervisor As Int32, _
    ByVal pAuthoDate As Object, ByVal pAuthoNode As Int32) As Boolean
        Dim lQuery As String
        Try
            ' Status 9 with Authorised 0 drops the row from both GetRecord and
            ' GetUnAuthoriseRecordList. A later SaveLockerHolder whose insert throws can bring it
            ' back to pending through its update.
            lQuery = "update LockerHolderChange set NewCustomerNumber = " & pNewCustNo & ", " & _
                " Supervisor = " & pSupervisor & ",AuthoDate = '" & GetDateStringForSQL(pAuthoDate, False) & "'," & _
                " Status = 9, Authorised = 0, " & _
                " AuthoNode = " & pAuthoNode & " where LockerAuto = " & pLockerAuto & " " & _
                " and OldCustomerNumber = " & pOldCustNo & ""
            If ExecuteQuery(lQuery, True, 180) > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName, True)
        End Try
    End Function
    Public Function GetLockerAutoNo(ByVal pBranchCode As Integer, ByVal lockertype As String, _
    ByVal plockernumber As Integer) As Integer
        Dim lQuery As String
        Try
            ' Matches an active locker (status 1) whose account's main customer has a DeathDate
            ' and which has at least one joint holder without one. DISTINCT collapses the repeats
            ' from several living joint holders, so a locker with two living joint holders yields
            ' one Auto value.
            lQuery = "SELECT distinct isnull(l.Auto,0) " & _
                    " FROM Locker l" & _
                    " inner join accounts a on a.Acno = l.Acno " & _
                    " inner join Customer c on a.CustomerNumber = c.Code " & _
                    " and c.DeathDate is not null " & _
                    " inner join jointnames jn on jn.Acno = l.Acno " & _
                    " inner join Customer jc on jc.Code = jn.CustNo " & _
                    " and jc.DeathDate is null " & _
                    " where l.branchcode = " & pBranchCode & "" & _
                    "  and l.lockertype='" & Replace(lockertype, "'", "''") & "' and l.lockernumber=" & plockernumber & "" & _
                    "  and l.status = 1"
            Return ExecuteScalar(lQuery, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerAutoNo", gModuleName, True)
        End Try
    End Function

End Class
