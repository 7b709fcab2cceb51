' Reads and writes rows of the QISTransaction table, keyed by account, month and year, using SQL
' text built by concatenation and run through OpenDataTable and UpdateDataTable from DataCommon.
' GetListForTransaction returns entries that are neither received nor authorised and are due by a
' working date, oldest first. GetListForAuthorisation returns received but unauthorised entries
' for a branch, optionally limited to one user's department. Every method rethrows failures
' wrapped by LANVOVEXError with its own name.
Imports Solroza.Banking.CBS.CBSFunctions.Utilities.DateFun
Imports Solroza.Banking.CBS.CBSFunctions.Enumerations

Public Class dQISTransaction
  Inherits DataCommon

#Region "Constants"
  Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dQISTransaction"
#End Region

#Region "Constants for Tables (& Global Tables)"

  Const TableName As String = "QISTransaction"
#End Region

#Region "Select all records Table"

  ''' <summary>
  ''' Selects by account, month and year unless sQuery is supplied; in that case that text is run as
  ''' is and the key arguments are ignored.
  ''' </summary>
  Public Function GetRecord(ByVal dblAcNo As Double, ByVal intMth As Short,
               ByRef intYr As Short,
               Optional ByRef sQuery As Object = Nothing) As DataTable
    Try
      Dim sSQL As String
      If IsNothing(sQuery) Then
        sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from QISTransaction where acno=" & dblAcNo & " and qismth=" & intMth & " and qisyr=" & intYr
      Else
        sSQL = sQuery
      End If

      GetRecord = OpenDataTable(sSQL, TableName, True)
    Catch exp As Exception
      Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
    End Try
  End Function


#End Region

#Region "Insert/Update records  (Table) "
  Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

    Try
      ' Writes the changes held in rs back to the table and returns whatever UpdateDataTable
      ' reports.
      InsertUpdateRecord = UpdateDataTable(rs, True)
    Catch exp As Exception
      Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
    End Try

  End Function


#End Region


#Region "Get List for point transaction(Table)"
  Public Function GetListForTransaction(ByVal dblAcNo As Double,
                                        ByVal vWorkingdate As Object) As DataTable

    Try
      Dim sSQL As String
      ' A null qisrecddate marks an unreceived entry. Sorting by qisyr then qismth puts month 12
      ' of one year before month 1 of the next.
      sSQL = "select qismth,qisyr,duedate from " & TableName &
             " where acno=" & dblAcNo &
             " and qisrecddate is null" &
             " and authorised=0" &
             " and duedate<='" & GetDateStringForSQL(CDate(vWorkingdate), False) & "'" &
             " order by qisyr,qismth"

      GetListForTransaction = OpenDataTable(sSQL, TableName, True)
    Catch exp As Exception
      Throw LANVOVEXError(exp, "GetListForTransaction", gModuleName, True)
    End Try
  End Function
#End Region

#Region "Get List for Authorisation (Table)"
  Public Function GetListForAuthorisation(ByVal lngBranchCode As Integer, Optional pSpr As Integer = 0) As DataTable
    Dim dtBankParam As New DataTable
    Dim intDeptCode As Integer
    Dim dBranchMaster As New dBranchMaster
    Dim sSelGrpSQL As String
    Dim sFinalWhere As String = ""

    Try
      ' Rows(0) is read without a row-count check, so the branch must exist.
      dtBankParam = dBranchMaster.GetRecord(lngBranchCode, Nothing)

      If (Not IsDBNull(dtBankParam.Rows(0)("UserDeptWiseAutho"))) _
        AndAlso dtBankParam.Rows(0)("UserDeptWiseAutho") = UserDeptWiseAuth.EnableDeptWiseAuth Then
        ' A user with no department reads as 0 through the null substitution, which leads to an
        ' empty table rather than every branch entry.
        intDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
        If intDeptCode > 0 Then
          sFinalWhere = " and u.userdeptcode=" & intDeptCode & " "
        Else
          Return New DataTable
        End If
      End If

      sSelGrpSQL = "select a.acno,a.name,q.qismth,q.qisyr,q.qisrecddate,u.alphacode" &
                   " from accounts a,users u,QISTransaction q" &
                   " where q.acno=a.acno" &
                   " and q.branchcode=" & lngBranchCode &
                   " and q.operator=u.code" &
                   " and q.qisrecddate is not null" &
                   " and q.authorised=0"

      sSelGrpSQL = sSelGrpSQL & sFinalWhere

      GetListForAuthorisation = OpenDataTable(sSelGrpSQL, TableName, True)

    Catch exp As Exception
      Throw LANVOVEXError(exp, "GetListForAuthorisation", gModuleName, True)
    End Try
  End Function

#End Region

End Class
