''' <summary>
''' Records locker visits in LockerOperation, where each visit has InTime, OutTime and TrnDate. It
''' also answers which lockers are currently open and how many visits an account made in the
''' financial year. Its methods differ in how they handle errors: GetList and GetOpenLockers return
''' Nothing on empty results or failures, InsertUpdateRecord returns False, and the rest rethrow
''' through LANVOVEXError.
''' </summary>
Public Class dLockerOperation
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerOperation"
    Protected Const TableName As String = "LockerOperation"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelQry As String
            If IsNothing(sQuery) = True Then
                sSelQry = "Select " & GetFieldNames(TableName) & " from LockerOperation where Auto = " & pAuto
            Else
                sSelQry = sQuery
            End If
            GetRecord = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim MaxAuto As Double
        Dim dr As DataRow
        ' This runs before the Try and whether or not any row is new, so a failure here propagates
        ' unwrapped. New rows then get consecutive numbers starting from this value.
        MaxAuto = GetNextAutoNo(TableName)
        Try
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = MaxAuto
                    MaxAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            ' A failure while numbering or saving is reported only as False, so callers must check
            ' the result.
            InsertUpdateRecord = False
        End Try
    End Function

    Public Function GetList(ByRef pBranchCode As Int32, ByRef pAcno As Double) As DataTable

        Dim sSelQry As String
        Dim rsList As DataTable
        Try
            sSelQry = "Select " & GetFieldNames(TableName) & " from LockerOperation Where BranchCode = " & pBranchCode & " and Acno = " & pAcno & " order by TrnDate"
            rsList = OpenDataTable(sSelQry, TableName, True)
            ' Callers get Nothing rather than an empty table when the account has no visits, and
            ' also on any error.
            If rsList.Rows.Count > 0 Then
                Return rsList
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetOpenLockers(ByRef pBranchCode As Int32) As DataTable
        Dim sSelQry As String
        Dim rsList As DataTable
        Try
            sSelQry = "Select " & GetFieldNames(TableName) & " from LockerOperation Where OutTime is null and BranchCode = " & pBranchCode
            rsList = OpenDataTable(sSelQry, TableName, True)
            If rsList.Rows.Count > 0 Then
                Return rsList
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function IsLockerOpenForOperation(ByVal pAcno As Double, ByVal pBranchId As Integer, ByRef coutInTime As Object) As Boolean
        Try
            Dim rs As DataTable
            ' A locker counts as open when OutTime is null or InTime is later than OutTime.
            ' coutInTime gets InTime from the first returned row. With no rows the function ends
            ' without Return, so VB yields False and coutInTime is left unchanged.
            Dim sSelQry As String = "Select InTime From LockerOperation Where Acno=" & pAcno & " And BranchCode=" & pBranchId & " And (OutTime Is Null Or InTime>OutTime)"
            rs = OpenDataTable(sSelQry, TableName, True)
            If rs.Rows.Count > 0 Then
                coutInTime = rs.Rows(0)("InTime")
                Return True
            Else
                rs = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLockerOpenForOperation", gModuleName, True)
        End Try
    End Function

    Public Function GetNumberOfLockerOperationInYear(ByVal pWorkingDate As Date, ByVal pAcNo As Double) As Int16
        Try
            Dim dtFinancialyearFrom As Date

            ' The year starts on 1 April. A working date in February of year Y counts from 1 April
            ' of Y-1, and one in May counts from 1 April of Y, up to the working date inclusive.
            ' The count covers every branch.
            If pWorkingDate.Month <= 3 Then
                dtFinancialyearFrom = New Date(pWorkingDate.Year - 1, 4, 1)
            Else
                dtFinancialyearFrom = New Date(pWorkingDate.Year, 4, 1)
            End If

            Dim obj As Object = ExecuteScalar("select COUNT(*) from LockerOperation where AcNo=" & pAcNo & " and TrnDate between '" & GetDateStringForSQL(dtFinancialyearFrom, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' ", True)

            ' A null or DBNull scalar becomes 0 before it is converted to Int16.
            If IsNothing(obj) = True OrElse IsDBNull(obj) = True Then obj = 0

            GetNumberOfLockerOperationInYear = obj

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNumberOfLockerOperationInYear", gModuleName, True)
        End Try
    End Function

End Class
