' Stores safe custody receipts per branch and tracks each one through three flags: Authorised,
' then Delivered, then DelAuthorised. InsertUpdateRecord numbers newly added rows per branch
' before saving, using GetNextReceiptNo to read the branch's current maximum. GetUnAuthorisedList
' and GetDelUnAuthorisedList list entries waiting for the first authorisation and for the delivery
' authorisation. Both can be narrowed to the caller's user department when the branch requires it.
' GetRecordforDelivery and GetListForDelivery return authorised entries that are not yet
' delivered.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports System.Data
Imports System.Data.OracleClient

Public Class dSafeCustody
    Inherits DataCommon

#Region "Module Level Constants Declaration Section"

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSafeCustody"

#End Region

    Protected Const TableName As String = "SafeCustody"

    Public Function GetRecord(ByVal pBrCode As Integer, ByVal pReceiptNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try
            If IsNothing(sQuery) Then
                ' A query supplied by the caller replaces the branch and receipt lookup; otherwise
                ' one receipt is read by its branch and number.
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & _
                                      " from SafeCustody where BranchCode = " & pBrCode & " and ReceiptNo = " & pReceiptNo
            Else
                strQuery = CStr(sQuery)
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' One dictionary keyed by branch code is created once per save and passed to
            ' NextNumberInSave for each added row, together with that row's branch code.
            Dim nextNos As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each dtRow As DataRow In rs.Rows
                If dtRow.RowState = DataRowState.Added Then
                    ' brCode is declared inside the loop, so each lambda captures the branch of
                    ' its own row and not the last one seen.
                    Dim brCode As Integer = CInt(dtRow("BranchCode"))
                    dtRow("ReceiptNo") = NextNumberInSave(nextNos, brCode, Function() GetNextReceiptNo(brCode))
                End If
            Next

            Return UpdateDataTable(rs, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Private Function GetNextReceiptNo(ByVal pBrCode As Integer) As Integer
        Try
            Dim rs As DataTable
            ' Numbers run per branch: the next receipt is the branch's highest ReceiptNo plus one,
            ' so a maximum of 17 gives 18, and a branch with no receipts yields a null maximum and
            ' starts at 1.
            rs = OpenDataTable("Select max(ReceiptNo) from SafeCustody where BranchCode = " & pBrCode, "", True)

            If rs.Rows.Count > 0 Then
                If IsDBNull(rs.Rows(0).Item(0)) Then Return 1

                Return Val(rs.Rows(0).Item(0)) + 1
            Else
                Return 1
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetNextReceiptNo", gModuleName, True)
        End Try
    End Function

    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim rsBrLimit As New DataTable
        Dim dlBranLimit As dBranchMaster
        Dim strQuery As String
        Dim pUserMasterCode As Integer
        Dim strnew As String = ""

        dlBranLimit = New dBranchMaster
        Try
            With dlBranLimit
                rsBrLimit = .GetRecord(pBranchCode, Nothing)
                ' The branch record must exist. With no row, Rows(0) throws, and the error is
                ' rethrown through LANVOVEXError.
                If Not IsDBNull(rsBrLimit.Rows(0).Item("UserDeptWiseAutho")) Then
                    ' With department-wise authorisation on, the list keeps only entries whose
                    ' operator is in the same user department as pSpr; if that department comes
                    ' back as 0, including a user whose department is null, an empty table with no
                    ' columns is returned instead.
                    If rsBrLimit.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                        pUserMasterCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                        If pUserMasterCode > 0 Then
                            strnew = " and u.userdeptcode=" & pUserMasterCode & " "
                        Else
                            Return New DataTable
                        End If
                    End If
                End If
                ' Pending means Authorised is null or 0. The outer join to Users keeps entries
                ' whose operator has no user row, but once the department filter is added, their
                ' null userdeptcode fails it.
                strQuery = "select A.AcNo, S.ReceiptNo,A.Name From Accounts A, " & _
                           " SafeCustody S left outer join Users u on s.operator=u.code " & _
                           " Where S.Acno=A.Acno And " & GetIsNullForSQL() & "(S.Authorised, 0) = 0 And S.BranchCode = " & pBranchCode & strnew & " Order by S.Acno"

                Return OpenDataTable(strQuery, TableName, True)
            End With

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetUnAuthorisedList", gModuleName, True)
        Finally
            ' The branch table is used only inside this call, so it is cleared and disposed on
            ' every exit, including the early empty return and an error.
            If Not (rsBrLimit Is Nothing) Then
                rsBrLimit.Clear()
                rsBrLimit.Dispose()
                rsBrLimit = Nothing
            End If

            dlBranLimit = Nothing
        End Try

    End Function

    Public Function GetDelUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim rsBrLimit As New DataTable
        Dim dlBranLimit As dBranchMaster
        Dim strQuery As String
        Dim pUserMasterCode As Integer
        Dim strnew As String = ""

        dlBranLimit = New dBranchMaster
        Try
            With dlBranLimit
                rsBrLimit = .GetRecord(pBranchCode, Nothing)
                If Not IsDBNull(rsBrLimit.Rows(0).Item("UserDeptWiseAutho")) Then
                    If rsBrLimit.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                        pUserMasterCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                        If pUserMasterCode > 0 Then
                            strnew = " and u.userdeptcode=" & pUserMasterCode & " "
                        Else
                            Return New DataTable
                        End If
                    End If
                End If

                ' Lists deliveries awaiting authorisation: entries already authorised and marked
                ' delivered whose DelAuthorised is still null or 0. Here the department filter is
                ' checked against the delivering operator, DelOperator.
                strQuery = "Select A.AcNo,S.ReceiptNo,A.Name From Accounts A, " & _
                           " SafeCustody S left outer join Users u on s.DelOperator=u.code " & _
                           " Where A.Acno=S.Acno And " & _
                           GetIsNullForSQL() & "(S.Authorised, 0) = 1 And " & _
                           GetIsNullForSQL() & "(S.Delivered,0) = 1 And " & _
                           GetIsNullForSQL() & "(S.DelAuthorised, 0) = 0 And S.BranchCode = " & pBranchCode & strnew & " Order by S.Acno"

                Return OpenDataTable(strQuery, TableName, True)
            End With

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetDelUnAuthorisedList", gModuleName, True)
        Finally
            If Not (rsBrLimit Is Nothing) Then
                rsBrLimit.Clear()
                rsBrLimit.Dispose()
                rsBrLimit = Nothing
            End If

            dlBranLimit = Nothing
        End Try

    End Function

    Public Function GetRecordforDelivery(ByVal pBrCode As Integer, ByVal pReceiptNo As Short) As DataTable
        Dim strQuery As String


        Try
            ' Returns the receipt only while it is authorised and not yet delivered, so an
            ' unauthorised or already delivered receipt comes back as an empty table.
            strQuery = "Select " & dbHelper.GetFieldNames(TableName) & _
                         " from SafeCustody where " & GetIsNullForSQL() & "(Authorised,0) = 1 And " & _
                         GetIsNullForSQL() & "(Delivered,0) = 0 And BranchCode = " & pBrCode & " and ReceiptNo = " & pReceiptNo

            Return OpenDataTable(strQuery, TableName, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecordforDelivery", gModuleName, True)
        End Try
    End Function

    Public Function GetListForDelivery(ByVal pBranchCode As Integer) As DataTable

        Try
            Dim STrQuery As String

            ' Uses the same authorised-but-undelivered filter as GetRecordforDelivery, across
            ' every receipt of the branch, ordered by account number.
            STRQuery = "select AcNo, ReceiptNo, ContentDescr From SafeCustody Where " & _
                       GetIsNullForSQL() & "(Authorised, 0) = 1 And " & _
                       GetIsNullForSQL() & "(Delivered, 0) = 0 And BranchCode = " & pBranchCode & " Order by Acno"

            Return OpenDataTable(STrQuery, TableName, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListForDelivery", gModuleName, True)
        End Try
    End Function
End Class
