' Keeps requests to move a locker from one locker type to another in the LockerTypeChange table,
' to be passed or rejected by a supervisor. IsValidLockerTypeForChange tells whether a free,
' authorised locker exists for the given branch, type and number. SaveLockerTypeChangeRecord
' records a request with Authorised 0, and GetUnAuthoriseRecordList lists a branch's pending ones.
' PassRejectRecord settles a request and rewrites the Locker row's type only when it is passed.
Imports Solroza.Banking.CBS.iCBSData

Public Class dLockerTypeChange
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerTypeChange"
    Protected Const TableName As String = "LockerTypeChange"
    Public Function GetChangeLockerTypeRecord(Optional ByVal auto As Int32 = 0, _
    Optional ByVal oldLockerType As String = "", Optional ByVal lockerNumber As Int32 = 0, _
    Optional ByVal newLockerType As String = "") As DataTable

        Try
            ' Comparing to Nothing acts as comparing to 0 for the number and to an empty string
            ' for the text, so a non-zero auto wins. Otherwise old type, number and new type must
            ' all be given, and branch is not filtered. When neither case holds, the function ends
            ' without a Return and gives Nothing.
            If auto <> Nothing Then
                Return OpenDataTable(" Select Auto,BranchCode,LockerType,LockerNumber,NewLockerType,Authorised,Operator from LockerTypeChange where auto=" & auto, "", True)
            ElseIf oldLockerType <> "" AndAlso lockerNumber <> Nothing AndAlso newLockerType <> Nothing Then
                Return OpenDataTable(" Select Auto,BranchCode,LockerType,LockerNumber,NewLockerType,Authorised,Operator from LockerTypeChange where " & _
                                     "Lockertype='" & Replace(oldLockerType, "'", "''") & "' and LockerNumber=" & lockerNumber & " and NewLockerType='" & Replace(newLockerType, "'", "''") & "'", "", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeLockerTypeRecord", gModuleName, True)
        End Try


    End Function
    Public Function SaveLockerTypeChangeRecord(ByVal branchCode As Int32, ByVal lockerNumber As Int32, _
    ByVal oldLockerType As String, ByVal newLockerType As String, _
    ByVal operatorId As Int32, ByVal entryDate As Object, ByVal entryNode As Int32) As Boolean
        Dim lQuery As String = ""
        Try
            lQuery = "Insert into LockerTypeChange (BranchCode,LockerType,LockerNumber,NewLockerType, " & _
                " Authorised,Operator,EntryDate,EntryNode) values " & _
                " (" & branchCode & ",'" & Replace(oldLockerType, "'", "''") & "'," & lockerNumber & ",'" & Replace(newLockerType, "'", "''") & "',0," & operatorId & ", " & _
                " '" & GetDateStringForSQL(entryDate, False) & "'," & entryNode & ")"
            ' Any error from the insert is passed on to the outer handler, so False means only
            ' that no row was inserted.
            Try
                If ExecuteQuery(lQuery, True, 180) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw
            End Try


        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveLockerTypeChangeRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetUnAuthoriseRecordList(ByVal branchCode As Int32) As DataTable
        Dim lQuery As String = ""
        Try
            ' The left outer join keeps requests whose operator has no users row. The Operator
            ' column then carries the user's AlphaCode, or null.
            lQuery = " Select Auto,LockerType,LockerNumber,NewLockerType,U.AlphaCode Operator  " & _
                " from  LockerTypeChange L left outer join users U on L.Operator = U.Code " & _
                " where L.authorised=0 and L.BranchCode =" & branchCode
            Return OpenDataTable(lQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName, True)
        End Try
    End Function
    Public Function PassRejectRecord(ByVal branchCode As Int32, ByVal authoMode As Int16, _
    ByVal lockerNumber As Int32, _
    ByVal oldLockerType As String, ByVal newLockerType As String, _
     ByVal pSupervisor As Int32, _
    ByVal pAuthoDate As Object, ByVal pAuthoNode As Int32) As Boolean
        Dim lQuery As String
        Try
            ' The request row is found by branch, number, old and new type, not by Auto. authoMode
            ' is stored as Authorised, so 9 removes the row from the Authorised = 0 list just as 1
            ' does.
            lQuery = " update LockerTypeChange set Supervisor = " & pSupervisor & ",AuthoDate = '" & GetDateStringForSQL(pAuthoDate, False) & "'," & _
                " Authorised = " & authoMode & ",  AuthoNode = " & pAuthoNode & " where LockerNumber = " & lockerNumber & " and" & _
                " LockerType = '" & Replace(oldLockerType, "'", "''") & "' and NewLockerType='" & Replace(newLockerType, "'", "''") & "' and branchCode=" & branchCode
            ' Mode 1 appends a second statement to the same batch that renames the Locker row's
            ' type. For example, branch 3, locker 12 going from 'A' to 'B' sets Authorised 1 on
            ' the request and LockerType 'B' on locker 12 of type 'A'. Mode 9, or any other value,
            ' runs only the request update.
            Select Case authoMode
                Case Is = 1
                    lQuery += ";"
                    lQuery = lQuery & "Update Locker set LockerType='" & Replace(newLockerType, "'", "''") & "' where LockerNumber=" & lockerNumber & " and LockerType='" & Replace(oldLockerType, "'", "''") & "' and branchCode=" & branchCode
                Case Is = 9

            End Select
            If ExecuteQuery(lQuery, True, 180) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectRecord", gModuleName, True)
        End Try
    End Function
    Public Function IsValidLockerTypeForChange(ByVal branchCode As Int32, ByVal lockerType As String, ByVal lockerNumber As Int32) As Boolean
        Dim lQuery As String = ""
        Try
            ' A locker qualifies only when it is authorised, has status 0, and has no
            ' lockeraccount row with the same branch, type and number. The scalar is its Auto, and
            ' a value above 0 counts as valid.
            lQuery = " select l.Auto from locker l where l.lockernumber=" & lockerNumber & " and l.branchCode = " & branchCode & " and lockertype='" & Replace(lockerType, "'", "''") & "' and l.lockernumber not in (select lockernumber " & _
                    "from lockeraccount la where l.branchcode = la.branchcode  and l.lockertype = la.lockertype and l.lockernumber = la.lockernumber)  and l.status = 0 and l.authorised=1 "
            If ExecuteScalar(lQuery, True) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidLockerTypeForChange", gModuleName, True)

        End Try

    End Function

End Class
