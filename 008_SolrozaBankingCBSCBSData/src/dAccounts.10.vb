' Data-access methods for accounts: they record why an account was rejected, read an account's
' opening date, list accounts by number range, by type list or by customer, check whether a
' customer has pending base-type-4 accounts, and reset per-section process flags before
' authorisation. Each method builds SQL text or a DataTable and runs it through the inherited
' DataCommon helpers OpenDataTable, ExecuteScalar, ExecuteQuery and UpdateDataTable. Any exception
' is rethrown through LANVOVEXError with a method label and gModuleName. The methods keep no state
' of their own apart from inherited members such as DBType and TableName, so they can be called in
' any order.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.CBSData.DataCommon

Partial Public Class dAccounts
    Inherits DataCommon

#Region "Class Data"

#End Region

#Region "Add New Methods"

    ''' <summary>
    ''' Builds one new AccountRejectReasons row in memory and returns whatever UpdateDataTable
    ''' reports after writing it.
    ''' </summary>
    Public Function AddRejectReason(ByVal pAcNo As Long, ByVal pReason As String, ByVal pOpr As Integer, ByVal pSpr As Integer, ByVal pWorkingdate As Date) As Boolean
        Try
            Dim lAccountRejectReasonsTable As DataTable
            Dim lAccountRejectReasonsRow As DataRow
            ' The filter auto=-99 is meant to match no existing rows, so the table comes back
            ' holding only the column layout that NewRow needs.
            lAccountRejectReasonsTable = OpenDataTable("Select Auto,AcNo,Reason,Opr,Spr,Entrytime,RejectDate from AccountRejectReasons where auto=-99", "AccountRejectReasons", True)
            lAccountRejectReasonsRow = lAccountRejectReasonsTable.NewRow()
            ' Auto is filled from the sequence only on Oracle; for any other database type the row
            ' is added with Auto left unassigned.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lAccountRejectReasonsRow.Item("Auto") = GetNextSequenceValue("SEQ_AccountRejectReasons")
            End If
            lAccountRejectReasonsRow.Item("AcNo") = pAcNo
            lAccountRejectReasonsRow.Item("Reason") = pReason
            lAccountRejectReasonsRow.Item("Opr") = pOpr
            lAccountRejectReasonsRow.Item("Spr") = pSpr
            ' Entrytime takes the machine clock at insert time, while RejectDate takes the
            ' caller's working date converted by GetDateForDB.
            lAccountRejectReasonsRow.Item("Entrytime") = Now
            lAccountRejectReasonsRow.Item("RejectDate") = GetDateForDB(pWorkingdate)

            ' The row must be in Rows before UpdateDataTable runs; a row that is only created by
            ' NewRow is not part of the table and would not be written.
            lAccountRejectReasonsTable.Rows.Add(lAccountRejectReasonsRow)
            Return UpdateDataTable(lAccountRejectReasonsTable)
        Catch ex As Exception
            ' The label passed here becomes part of the wrapped error, so it identifies which data
            ' method failed.
            Throw LANVOVEXError(ex, "AddRejectReason", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object; when the column holds DBNull,
    ''' nothing is assigned and the result stays Nothing.
    ''' </summary>
    Public Function GetAcOpeningDate(ByVal Acno As Double)
        Dim obj As Object
        Try
            obj = ExecuteScalar("Select OpeningDate From Accounts WHERE AcNo = " & Acno, True)
            If Not IsDBNull(obj) Then
                ' The scalar is converted with CDate, so a value that is not a date raises an
                ' exception, which the Catch block wraps.
                GetAcOpeningDate = CDate(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerNumber", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Account-number range overload; Between includes both ends. For example, StAcNo 100 and
    ''' EndAcNo 105 with the default pCloseInd 0 return accounts 100 to 105 whose Status is not 9,
    ''' ordered by Acno.
    ''' </summary>
    Public Function GetListOfAc(ByVal StAcNo As Double, ByVal EndAcNo As Double, Optional ByVal pCloseInd As Short = 0) As DataTable
        Dim lQuery As String
        Try
            ' Only a pCloseInd of 0 drops Status 9 rows; any other value keeps every status.
            If pCloseInd = 0 Then
                lQuery = "Select BranchCode,Acno,Name from Accounts where Acno Between " & StAcNo & " and " & EndAcNo & " and Status <> 9 order by Acno"
            Else
                lQuery = "Select BranchCode,Acno,Name from Accounts where Acno Between " & StAcNo & " and " & EndAcNo & " order by Acno"
            End If
            ' The result is loaded under the inherited TableName.
            Return OpenDataTable(lQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' acTypes is placed into the IN list exactly as given, so the caller must pass an SQL-ready
    ''' comma list; for example, "3,5" yields actype in (3,5).
    ''' </summary>
    Public Function GetListOfAc(ByVal acTypes As String, Optional ByVal pCloseInd As Short = 0) As DataTable
        Dim lQuery As String
        Try
            If pCloseInd = 0 Then
                lQuery = "Select BranchCode,Acno,Name from Accounts where actype  in (" & acTypes & ")  and Status <> 9 order by Acno"
            Else
                lQuery = "Select BranchCode,Acno,Name from Accounts where actype  in (" & acTypes & ")  order by Acno"
            End If
            Return OpenDataTable(lQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Customer overload: it joins accounttype and keeps only accounts whose type is not itself a
    ''' borrower type (isborrowertype null or 0) but names a nonzero borroweractype.
    ''' </summary>
    Public Function GetListOfAc(ByVal custNo As Double, Optional ByVal pCloseInd As Short = 0) As DataTable
        Dim lQuery As String
        Try
            If pCloseInd = 0 Then
                ' The closed and open variants differ only in the Status <> 9 condition; the join
                ' conditions are the same in both.
                lQuery = "Select BranchCode,Acno,Name from Accounts  a,accounttype at where a.actype = at.code and (at.isborrowertype is null or at.isborrowertype = 0) and at.borroweractype is not null and at.borroweractype <> 0 and customernumber=" & custNo & " and Status <> 9 order by Acno"
            Else
                lQuery = "Select BranchCode,Acno,Name from Accounts  a,accounttype at where a.actype = at.code  and (at.isborrowertype is null or at.isborrowertype = 0) and at.borroweractype is not null and at.borroweractype <> 0 and customernumber=" & custNo & " order by Acno"
            End If
            Return OpenDataTable(lQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts the customer's accounts with authorised = 0, basetype = 4 and Status not 9; one such
    ''' account is enough to return True.
    ''' </summary>
    Public Function IsCustomerhavaodac(ByVal dblCustno As Double) As Boolean
        Dim obj As Object
        Try
            Dim lquery As String
            lquery = "select  count(*) from accounts where customernumber =" & dblCustno & " and authorised=0 and basetype=4 and status <> 9 "
            obj = ExecuteScalar(lquery, True)
            ' A missing or DBNull scalar counts as zero, so the method returns False instead of
            ' failing in CInt.
            If IsNothing(obj) OrElse IsDBNull(obj) Then obj = 0
            If CInt(obj) > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerhavaodac", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For base types 2 to 6, sets GeneralDetProccess to 0, lastprocess to 1 and processover to 99,
    ''' and turns each listed section flag from 1 back to 0. Each base type resets its own set of
    ''' sections. For any other mBaseType, no case matches and lquery stays unassigned.
    ''' </summary>
    Public Function UpdateAcForCorrectionBeforeAutho(ByVal PAcNo As Double, ByVal mBaseType As Short) As Boolean
        Dim lquery As String
        Try
            Select Case mBaseType
                Case 2
                    ' Each CASE changes only a value of 1; for example, JointProcess 1 becomes 0,
                    ' while 0 or 2 is written back unchanged.
                    lquery = "update accounts set GeneralDetProccess = 0 " & _
                             ",JointProcess = case when JointProcess = 1 then 0 else JointProcess end " & _
                             ",NomineesProcess = case when NomineesProcess = 1 then 0 else NomineesProcess end " & _
                             ",SignatoriesProcess = case when SignatoriesProcess = 1 then 0 else SignatoriesProcess end " & _
                             ",RemarksProcess = case when RemarksProcess = 1 then 0 else RemarksProcess end " & _
                             ",PowerofAttProcess = case when PowerofAttProcess = 1 then 0 else PowerofAttProcess end " & _
                             ",ChargesProcess = case when ChargesProcess = 1 then 0 else ChargesProcess end " & _
                             ",DrIntProcess = case when DrIntProcess = 1 then 0 else DrIntProcess end " & _
                             ",CrIntProcess = case when CrIntProcess = 1 then 0 else CrIntProcess end " & _
                             ",AgClgIntProcess = case when AgClgIntProcess = 1 then 0 else AgClgIntProcess end " & _
                             ",lastprocess = 1 " & _
                             " ,processover = 99 " & _
                             " where acno = " & PAcNo
                ' Base type 3 resets the same sections as base type 2, plus LimitSec, PenalInt and
                ' PenalIntCalc.
                Case 3
                    lquery = "update accounts set GeneralDetProccess = 0" & _
                             ",JointProcess = case when JointProcess = 1 then 0 else JointProcess end " & _
                             ",NomineesProcess = case when NomineesProcess = 1 then 0 else NomineesProcess end " & _
                             ",SignatoriesProcess = case when SignatoriesProcess = 1 then 0 else SignatoriesProcess end " & _
                             ",RemarksProcess = case when RemarksProcess = 1 then 0 else RemarksProcess end " & _
                             ",PowerofAttProcess = case when PowerofAttProcess = 1 then 0 else PowerofAttProcess end " & _
                             ",LimitSecProcess = case when LimitSecProcess = 1 then 0 else LimitSecProcess end " & _
                             ",ChargesProcess = case when ChargesProcess = 1 then 0 else ChargesProcess end " & _
                             ",DrIntProcess = case when DrIntProcess = 1 then 0 else DrIntProcess end " & _
                             ",CrIntProcess = case when CrIntProcess = 1 then 0 else CrIntProcess end " & _
                             ",PenalIntProcess = case when PenalIntProcess = 1 then 0 else PenalIntProcess end " & _
                             ",PenalIntCalcProcess= case when PenalIntCalcProcess = 1 then 0 else PenalIntCalcProcess end " & _
                             ",AgClgIntProcess = case when AgClgIntProcess = 1 then 0 else AgClgIntProcess end " & _
                             ",lastprocess = 1 " & _
                             " ,processover = 99" & _
                             " where acno = " & PAcNo
                ' Base type 4 leaves out Nominees and CrInt compared with base type 3, and adds
                ' StatCodes and Surety.
                Case 4
                    lquery = "update accounts set GeneralDetProccess = 0" & _
                             ",JointProcess = case when JointProcess = 1 then 0 else JointProcess end " & _
                             ",SignatoriesProcess = case when SignatoriesProcess = 1 then 0 else SignatoriesProcess end " & _
                             ",RemarksProcess = case when RemarksProcess = 1 then 0 else RemarksProcess end " & _
                             ",PowerofAttProcess = case when PowerofAttProcess = 1 then 0 else PowerofAttProcess end " & _
                             ",StatCodesProcess = case when StatCodesProcess = 1 then 0 else StatCodesProcess end " & _
                             ",LimitSecProcess = case when LimitSecProcess = 1 then 0 else LimitSecProcess end " & _
                             ",SuretyProcess = case when SuretyProcess = 1 then 0 else SuretyProcess end " & _
                             ",ChargesProcess = case when ChargesProcess = 1 then 0 else ChargesProcess end " & _
                             ",DrIntProcess = case when DrIntProcess = 1 then 0 else DrIntProcess end " & _
                             ",PenalIntProcess = case when PenalIntProcess = 1 then 0 else PenalIntProcess end " & _
                             ",PenalIntCalcProcess= case when PenalIntCalcProcess = 1 then 0 else PenalIntCalcProcess end " & _
                             ",AgClgIntProcess = case when AgClgIntProcess = 1 then 0 else AgClgIntProcess end " & _
                             ",lastprocess = 1 " & _
                             ",processover = 99 " & _
                             " where acno = " & PAcNo
                ' Base type 5 drops PowerofAtt, Charges, CrInt and AgClgInt, and adds LoanDetails,
                ' RepaySch and Disb.
                Case 5
                    lquery = "update accounts set GeneralDetProccess = 0" & _
                             ",JointProcess = case when JointProcess = 1 then 0 else JointProcess end " & _
                             ",SignatoriesProcess = case when SignatoriesProcess = 1 then 0 else SignatoriesProcess end " & _
                             ",RemarksProcess = case when RemarksProcess = 1 then 0 else RemarksProcess end " & _
                             ",StatCodesProcess = case when StatCodesProcess = 1 then 0 else StatCodesProcess end " & _
                             ",LimitSecProcess = case when LimitSecProcess = 1 then 0 else LimitSecProcess end " & _
                             ",SuretyProcess = case when SuretyProcess = 1 then 0 else SuretyProcess end " & _
                             ",DrIntProcess = case when DrIntProcess = 1 then 0 else DrIntProcess end " & _
                             ",LoanDetailsProcess = case when LoanDetailsProcess = 1 then 0 else LoanDetailsProcess end " & _
                             ",RepaySchProcess = case when RepaySchProcess = 1 then 0 else RepaySchProcess end " & _
                             ",DisbProcess = case when DisbProcess = 1 then 0 else DisbProcess end " & _
                             ",PenalIntProcess = case when PenalIntProcess = 1 then 0 else PenalIntProcess end " & _
                             ",PenalIntCalcProcess= case when PenalIntCalcProcess = 1 then 0 else PenalIntCalcProcess end " & _
                             ",lastprocess = 1 " & _
                             ",processover = 99" & _
                             " where acno = " & PAcNo
                ' Base type 6 has the smallest set: only Joint, Nominees and Remarks are reset
                ' besides the general fields.
                Case 6
                    lquery = "update accounts set GeneralDetProccess = 0" & _
                             ",JointProcess = case when JointProcess = 1 then 0 else JointProcess end " & _
                             ",NomineesProcess = case when NomineesProcess = 1 then 0 else NomineesProcess end " & _
                             ",RemarksProcess = case when RemarksProcess = 1 then 0 else RemarksProcess end " & _
                             ",lastprocess = 1 " & _
                             ",processover = 99" & _
                             " where acno = " & PAcNo
            End Select
            ExecuteQuery(lquery, True, 180)
            ' True only means that ExecuteQuery did not throw; the number of rows updated is not
            ' checked, so an unknown account number also returns True.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcForCorrectionBeforeAutho", gModuleName, True)
        End Try
    End Function

#End Region

End Class
