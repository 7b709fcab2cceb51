' Supports listing and releasing process locks for a branch, and counts clearing transactions for
' credit posting. GetListForUnlock returns the locks still in force, meaning Status null or 0.
' UpdateProcessToUnLock releases a lock by setting Status to 1, which removes it from that list.
' Each method builds its SQL in a StringBuilder that is emptied in Finally.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text

Public Class dProcessLock
    Inherits DataCommon

#Region " Routine declarations "
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dProcessLock"
#End Region

#Region " Table information "
    Protected Const TableName As String = "ProcessLock"
#End Region

#Region " Field delimiters "
#End Region

#Region " Routine definitions "

    Public Function GetListForUnlock(ByVal BranchID As Integer) As DataTable
        Dim sqlstr As New System.Text.StringBuilder

        Try
            ' LockedByName carries the locking user's AlphaCode. The outer join keeps locks whose
            ' LockedBy matches no user.
            sqlstr.Append("Select " & dbHelper.GetFieldNames(TableName, "d") & ",U.AlphaCode as LockedByName " & _
                          " From ProcessLock d " & _
                          "Left Outer Join Users u on d.LockedBy=u.code " & _
                          " Where d.Branchcode=" & BranchID & " And (d.Status is null or d.Status = 0) ")
            Return OpenDataTable(sqlstr.ToString, "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnlock", gModuleName)
        Finally
            sqlstr.Length = 0
            sqlstr = Nothing
        End Try
    End Function

    Public Function GetClearingRecordCountPosting_Credit(ByRef Posting_Cr As ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal vrClgDate As Date) As Integer
        Dim sqlstr As New System.Text.StringBuilder

        Try
            sqlstr.Append("Select Count(Auto) From ClearingTransactions " & _
                          "Where Branchcode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate) & "' And Authorised=1 And Lotno>0 ")

            ' Process_Ready counts unlocked rows with Status 0, and Process_UnClear counts
            ' unlocked rows with Status 2, with a null Status counting as 0. Any other value adds
            ' no status or lock filter.
            If Posting_Cr = ClearingPostCreditEnum.Process_Ready Then
                sqlstr.Append(" And " & GetIsNullForSQL() & "(Status,0)=0 And Locktrn=0 ")
            ElseIf Posting_Cr = ClearingPostCreditEnum.Process_UnClear Then
                sqlstr.Append(" And " & GetIsNullForSQL() & "(Status,0)=2 And Locktrn=0 ")
            End If

            GetClearingRecordCountPosting_Credit = ExecuteScalar(sqlstr.ToString)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearingRecordCountPosting_Credit", gModuleName)
        Finally
            sqlstr.Length = 0
            sqlstr = Nothing
        End Try
    End Function

    Public Function UpdateProcessToUnLock(ByVal pAuto As Integer, ByVal pUnlockBy As Integer, ByVal pUnlockReason As String) As Boolean
        Try
            ' Appending an empty string turns Nothing into an empty string. Semicolons and single
            ' quotes are replaced so the reason cannot close the quoted literal below.
            pUnlockReason = CStr(pUnlockReason & "").Replace(";", ":").Replace("'", "`")
            ' Oracle uses sysdate for the unlock time and other databases use getdate(). An empty
            ' reason is stored as NULL, and UnlockType is set to 2.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery("Update ProcessLock Set UnlockTime=sysdate,UnlockType=2,Status=1,unlockby=" & pUnlockBy & ",unlockreason=" & _
                             IIf(pUnlockReason = "", "NULL", "'" & pUnlockReason & "'") & " where auto=" & pAuto)
            Else
                ExecuteQuery("Update ProcessLock Set UnlockTime=getdate(),UnlockType=2,Status=1,unlockby=" & pUnlockBy & ",unlockreason=" & _
                             IIf(pUnlockReason = "", "NULL", "'" & pUnlockReason & "'") & " where auto=" & pAuto)
            End If
            UpdateProcessToUnLock = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateProcessToUnLock", gModuleName)
        End Try
    End Function

#End Region
End Class
