''' <summary>
''' Keeps guardian signature rows for a minor customer (CustNo) and tracks their authorisation.
''' IsEntryUnAuthorised finds the minor's pending entry, and UpdateStatus sets an entry's Status.
''' GetRecordByCustCode leaves out rows whose Status is 9. GetListForGuardianSignAuthorisation lists
''' a branch's pending entries, and InsertUpdateRecord numbers new rows across the whole table
''' before saving.
''' </summary>
Public Class dGuardianSignatures
    Inherits DataCommon
#Region "CBS Base subs and functions"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuardianSignatures"
    ' Table related Constants
    Protected Const TableName As String = "GuardianSignatures"

    Public Function GetRecord(ByVal pAuto As Int32) As DataTable
        Try
            Dim sSQL As String = "Select " & dbHelper.GetFieldNames(TableName) _
                & " from GuardianSignatures where Auto = " & pAuto

            GetRecord = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Unlike Guardian, numbering is not per branch. The start comes from GetNextAutoNo for
            ' the whole table, and each Added row takes the next value in turn.
            Dim nAuto As Double : nAuto = GetNextAutoNo(TableName)
            For Each oRow As DataRow In rs.Rows
                If oRow.RowState = DataRowState.Added Then
                    oRow!auto = nAuto
                    nAuto = nAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordByCustCode(ByVal pCustNoMinor As Int32) As DataTable
        Dim sSQL As String
        Try
            ' A null Status counts as 0, so only rows explicitly set to 9 are left out.
            sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from GuardianSignatures where " & GetIsNullForSQL() & _
                    "(Status,0) <> 9 and CustNo = " & pCustNoMinor
            GetRecordByCustCode = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustCode", gModuleName)
        End Try
    End Function
    'If the Signature for the Minor is unauthorised then no Signature entries for the Guardian can be done
    Public Function IsEntryUnAuthorised(ByVal pCustNoMinor As Int32, ByRef pUnAuthoAutoNo As Integer) As Boolean
        Dim oUnAuthoAutoNo As Object, sSQL As String
        Try
            ' Reports the highest Auto among this minor's unauthorised rows (a null Authorised
            ' counts as 0). When there are none, MAX yields NULL, the result stays False and
            ' pUnAuthoAutoNo keeps the caller's value.
            sSQL = "SELECT Max(Auto) FROM GuardianSignatures WHERE CustNo =" & pCustNoMinor & " AND " & GetIsNullForSQL() & "(Authorised,0)=0 "
            oUnAuthoAutoNo = ExecuteScalar(sSQL, True)
            If Not IsDBNull(oUnAuthoAutoNo) AndAlso oUnAuthoAutoNo > 0 Then
                IsEntryUnAuthorised = True
                pUnAuthoAutoNo = oUnAuthoAutoNo
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsEntryUnAuthorised", gModuleName)
        End Try

    End Function

    Public Function UpdateStatus(ByVal pAutoNo As Integer, ByVal pStatus As Short) As Boolean
        Dim sSQL As String
        ' Every failure is thrown, so in practice the method either returns True or throws.
        UpdateStatus = False
        Try
            sSQL = "UPDATE GuardianSignatures" _
                    & " SET Status=" & pStatus _
                    & " WHERE Auto=" & pAutoNo
            ExecuteQuery(sSQL, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatus", gModuleName)
        End Try
    End Function

    Public Function GetListForGuardianSignAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String
        Try
            ' The inner join with Customer supplies the minor's name and drops signatures whose
            ' CustNo has no customer. The left join to Users keeps rows whose operator is unknown.
            sSQL = "select t.Auto,t.PrevAuto,t.CustNo,t.Name as GName,c.Name as CustName," _
            & " t.BirthDate,t.Operator,t.EntryNode,u.alphacode,t.PassportNumber " _
            & " from Customer C,GuardianSignatures t Left Outer Join Users u on t.Operator=u.code " _
            & " Where t.CustNo=C.Code and " & GetIsNullForSQL() & "(t.Authorised,0)=0 and t.BranchCode=" & pBranchCode

            GetListForGuardianSignAuthorisation = OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGuardianSignAuthorisation", gModuleName)
        End Try
    End Function
#End Region
End Class
