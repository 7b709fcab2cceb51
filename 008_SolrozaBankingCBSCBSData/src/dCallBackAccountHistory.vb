' Records call-back marks on accounts in CallBackAccountHistory and keeps the CallBackStatus flag
' on AccountMaster. Saves number new history rows from GetNextAutoNo. The unmark list joins
' authorised marked entries with Accounts for the name and with Users for the marking operator's
' AlphaCode, and AlreadyMarked reports whether an account has such an entry.
' UpdateAccountCallBackStatus writes 1 or 0 to the flag, depending on whether the authorisation is
' a mark or an unmark.
Imports Solroza.Banking.CBS.Enums
Public Class dCallBackAccountHistory
    Inherits DataCommon

    Private Const TableName = "CallBackAccountHistory"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCallBackAccountHistory"

    ''' <summary>
    ''' When sQuery is empty, the record is fetched by its Auto number; otherwise sQuery is run as given.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' Copying into lsQuery leaves the caller's ByRef sQuery unchanged, unlike the other
            ' GetRecord methods, and a whitespace-only sQuery is run as given rather than
            ' replaced.
            Dim lsQuery As String = sQuery
            If lsQuery = "" Then lsQuery = "Select * From " & TableName & " Where Auto=" & pAutoNo
            GetRecord = Me.OpenDataTable(lsQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' The next number is read outside the Try, so a failure there is not wrapped by
        ' LANVOVEXError. Only Added rows get consecutive Auto values. Modified rows keep their
        ' own.
        Dim liNewAuto As Integer = GetNextAutoNo(TableName)
        Try
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = liNewAuto
                    liNewAuto = liNewAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListToUnMarkAccount(ByVal pBranchCode As Integer) As DataTable
        Dim lsQuery As String
        Try
            ' Results come in Auto order, limited to the given branch, Authorised 1, and Status 1
            ' after the GetIsNullForSQL function is applied with 0 as its second argument.
            lsQuery = "Select C.Auto,A.Acno,A.Name,C.MarkDate,U.AlphaCode MrkOpr,C.MarkNode From CallBackAccountHistory C,Accounts A,Users U Where " & _
            "C.Acno=A.Acno And U.Code=C.MarkOpr And " & GetIsNullForSQL() & "(C.Status,0)=1 And C.Authorised=1 And " & _
            "C.BranchCode=" & pBranchCode & " Order By C.Auto"
            Return OpenDataTable(lsQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToUnMarkAccount", gModuleName, True)
        End Try
    End Function

    Public Function UpdateAccountCallBackStatus(ByVal pAcno As Double, ByVal pAuthoId As Enums.EnumClass.AuthoIDEnum) As Boolean
        Dim gsSQl As String = ""
        Try
            ' Any other pAuthoId leaves gsSQl empty when it reaches ExecuteQuery; the method
            ' returns True unless ExecuteQuery throws.
            If pAuthoId = EnumClass.AuthoIDEnum.CallBackAccount Then
                gsSQl = "Update AccountMaster Set CallBackStatus=1 Where Acno=" & pAcno
            ElseIf pAuthoId = EnumClass.AuthoIDEnum.CallBackAccountUnMark Then
                gsSQl = "Update AccountMaster Set CallBackStatus=0 Where Acno=" & pAcno
            End If
            ExecuteQuery(gsSQl, True, CShort(180))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountCallBackStatus", gModuleName, True)
        End Try
    End Function

    Public Function AlreadyMarked(ByVal pAcno As Double) As Boolean
        Dim gsSQL As String
        Dim ds As New DataTable
        Try
            gsSQL = "Select Acno From CallBackAccountHistory Where Acno=" & pAcno & " And " & GetIsNullForSQL() & "(Status,0)=1"
            ds = OpenDataTable(gsSQL, TableName)
            ' Any matching row, whatever its branch, gives True; with none the function ends
            ' without a Return and gives the default False.
            If ds.Rows.Count <> 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AlreadyMarked", gModuleName, True)
        Finally
            ds = Nothing
        End Try
    End Function

End Class
