' Manages RequestQueue rows, which are keyed by Code and tied to an account or customer. Besides a
' read by Code and a save that numbers new rows, it does three things. It counts pending requests
' (no DelDate) for an account or customer. It lists requests whose Status is null or 0, joined
' with the account name. It closes requests by setting Status and DelDate. Database-specific SQL
' comes from GetIsNullForSQL and GetSubStringForSQL or from a DBType branch.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSDatamaster
Imports Solroza.Banking.CBS.Enums
Public Class dRequestQueue
	Inherits DataCommon
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRequestQueue"
	Protected Const TableName As String = "RequestQueue"
	
	Public ErrorStr As String
	
    ''' <summary>
    ''' Returns the request with the given Code; a non-Nothing sQuery is run verbatim instead.
    ''' </summary>
    Public Function GetRecord(ByRef pCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim Str As String
            If IsNothing(sQuery) Then
                Str = "Select *  from RequestQueue where Code = " & CInt(pCode)
            Else
                Str = sQuery
            End If
            GetRecord = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim Len_Renamed As Double

            ' GetNextCodeNo gives the first Code to use, and Added rows are numbered from it one
            ' by one before UpdateDataTable writes the table. Modified rows keep their Code.
            Len_Renamed = GetNextCodeNo(TableName)

            Dim row As DataRow

            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("Code") = Len_Renamed
                    Len_Renamed = Len_Renamed + 1
                End If
            Next row
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A request counts as pending while DelDate is null. A count of 0, or DBNull, for the account
    ''' and request id means none is pending.
    ''' </summary>
    Public Function IsReqeustPending(ByVal pAcNo As Long, ByVal pRequestId As Short) As Boolean
        Try
            Dim Str As String
            Dim chk As Object

            Str = "Select Count(*) From RequestQueue where AcNo=" & pAcNo & " and RequestId=" & pRequestId & " and DelDate Is Null"
            chk = ExecuteScalar(Str, True)
            If IsDBNull(chk) OrElse chk = 0 Then
                IsReqeustPending = False
            Else
                IsReqeustPending = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReqeustPending", gModuleName, True)
        End Try
    End Function
    Public Function IsReqeustPendingForCustNo(ByVal pCustNo As Long, ByVal pRequestId As Short, ByVal pLoanType As Short) As Boolean
        Try
            Dim Str As String
            Dim chk As Object

            Str = "Select Count(*) From RequestQueue where CustID=" & pCustNo & " and RequestId=" & pRequestId & " and DelDate Is Null"
            ' A pLoanType of 0 or below adds no loan type filter, so requests of every loan type
            ' are counted.
            If pLoanType > 0 Then
                Str = Str & " and LoanType = " & pLoanType
            End If
            chk = ExecuteScalar(Str, True)
            If IsDBNull(chk) OrElse chk = 0 Then
                IsReqeustPendingForCustNo = False
            Else
                IsReqeustPendingForCustNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReqeustPendingForCustNo", gModuleName, True)
        End Try
    End Function
	
    Public Function GetRecordForCheque() As DataTable
        Try
            Dim Str As String
            Dim Rs As DataTable
            ' Lists all requests with Status null or 0 across every account, with the account name
            ' from Accounts. The table is opened with an empty name.
            Str = " Select RQ.Code, RQ.AcNo, A.Name As AccountName " & _
                  " From RequestQueue RQ, Accounts A " & _
                  " Where RQ.AcNo = A.AcNo " & _
                  " And " & GetIsNullForSQL() & "(RQ.Status,0) = 0 "
            Rs = OpenDataTable(Str, "", True)
            GetRecordForCheque = Rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForCheque", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordForVBChequeRequest(ByVal branchCode As Integer) As DataTable
        Try
            Dim Str As String
            Dim Rs As DataTable
            ' Only request id 1 is taken, and the branch code is echoed as a column. NoOfPages is
            ' the three characters from position 31 of requestdesc. Accounts are chosen by the
            ' text prefix of AcNo, so branch 12 matches AcNo 12045 and also 1234.
            Str = " Select " & branchCode & " branchcode,RQ.Code, RQ.AcNo, A.Name As AccountName," & GetSubStringForSQL() & "(requestdesc,31,3) NoOfPages," & GetIsNullForSQL() & "(RQ.RefNo,0) RefNo " & _
                  " From RequestQueue RQ, Accounts A " & _
                  " Where RQ.AcNo = A.AcNo and RQ.requestid=1 And " & GetIsNullForSQL() & "(RQ.Status,0) = 0  and rq.acno like '" & branchCode & "%'"
            Rs = OpenDataTable(Str, "", True)
            GetRecordForVBChequeRequest = Rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForVBChequeRequest", gModuleName, True)
        End Try
    End Function
    Public Function UpdateRequestQueueDetails(ByVal acNo As Long, ByVal pages As Short, ByVal pStatus As Short, ByVal pCheckstatus As Short) As Boolean
        Dim chk As Object
        Try
            Dim Str As String
            ' On Oracle, rows are chosen by acno and the expected current status only. SQL Server
            ' also requires requestdesc positions 31 to 33 to equal pages. Both set DelDate to the
            ' server time, which stops the rows counting as pending in IsReqeustPending.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Str = " update requestqueue set status=" & pStatus & ",deldate=sysdate where acno=" & acNo & " and status=" & pCheckstatus
            Else
                Str = " update requestqueue set status=" & pStatus & ",deldate=getdate() where substring(requestdesc,31,3)=" & pages & " and acno=" & acNo & " and status=" & pCheckstatus

            End If
            chk = ExecuteQuery(Str, True, 180)
            ' Returns True only when ExecuteQuery returns a non-zero value.
            If IsDBNull(chk) OrElse chk = 0 Then
                UpdateRequestQueueDetails = False
            Else
                UpdateRequestQueueDetails = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRequestQueueDetails", gModuleName, True)
        End Try
    End Function

End Class
