''' <summary>
''' Reads and saves locker rent settings per branch, locker type and rent period in
''' LockerBranchSUBPara. GetRecord fetches one combination, InsertUpdateRecord writes changes back,
''' and GetList gives a display list for a branch. Failures are rethrown through LANVOVEXError.
''' </summary>
Public Class dLockerBranchSUBPara
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerBranchSUBPara"
    Protected Const TableName As String = "LockerBranchSUBPara"

    ''' <summary>
    ''' A non-Nothing sQuery replaces the built query entirely. Otherwise LockerType is trimmed,
    ''' upper-cased and has its quotes doubled, then matched against the upper-cased column, so the
    ''' match ignores case.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal LockerType As String, ByVal RentPeriod As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelQry As String
            If IsNothing(sQuery) = True Then
                sSelQry = "Select * from LockerBranchSUBPara where Branchcode = " & BranchCode & " And Upper(LockerType)='" & Trim(LockerType).ToUpper.Replace("'", "''") & "' and rentperiod = " & RentPeriod
            Else
                sSelQry = sQuery
            End If
            GetRecord = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim sSelQry As String
            ' Rent period codes become month strings: code 3 shows as '36', and any code outside 1
            ' to 5 shows as '12'. Rows are sorted by type, then by the stored code.
            sSelQry = "select LockerType,case rentperiod when 1 then '12' when 2 then '24' when 3 then '36' when 4 then '48' when 5 then '60' else '12' end as RentPeriod,LockerRent,StaffRent " & _
                " from lockerbranchsubpara where branchcode = " & pBranchCode & " order by lockertype,rentperiod "
            GetList = OpenDataTable(sSelQry, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
