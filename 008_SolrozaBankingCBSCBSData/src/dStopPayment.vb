' Reads, writes and deletes StopPayment rows, where each row covers a run of cheques from
' ChequeNumber through ChequeNumber+Pages-1 on an account. Lookups match ChequeAlpha trimmed and
' upper-cased, with single quotes doubled before they enter the SQL text. New rows receive
' consecutive auto keys before UpdateDataTable saves them. The reversal queries and the
' transaction check test whether a cheque or a run of cheques falls inside a stored range. Errors
' are rethrown through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dStopPayment
	Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStopPayment"
    Protected Const TableName As String = "StopPayment"

    ''' <summary>
    ''' Lists an account's entries whose status is not 1, with a null status counted as 0. It adds
    ''' an authodesc column and an availpages column copied from pages.
    ''' </summary>
    Public Function GetDisplayList(ByRef BranchCode As Integer, ByRef AcNo As Double, Optional ByRef ChequeAlpha As Object = Nothing, Optional ByRef OnlyAuthorised As Object = Nothing) As DataTable

        Try
            Dim myQuery As String


            myQuery = "select Acno, BranchCode, chequealpha,chequenumber,pages, instructiondate,stoppaydate,stoppaytime,amount, " & _
                    "favouring,operator,paidind,authorised,auto,'' as authodesc, pages as availpages  from StopPayment " & _
                    "where " & GetIsNullForSQL() & "(status,0)<>1 and acno=" & AcNo
            ' The alpha prefix is compared case-insensitively after trimming.
            If Not IsNothing(ChequeAlpha) Then
                myQuery = myQuery & " and UPPER(chequealpha)='" & CType(ChequeAlpha, String).Trim.ToUpper.Replace("'", "''") & "'"
            End If
            ' Any non-Nothing OnlyAuthorised, even False, restricts the list to authorised=1.
            If Not IsNothing(OnlyAuthorised) Then
                myQuery += " and authorised=1"
            End If

            GetDisplayList = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDisplayList", gModuleName)
        End Try

    End Function
    Public Function GetRecordByAuto(ByVal iBranchId As Integer, ByVal iAutoNo As Integer) As DataTable

        Try
            Dim myQuery As String

            ' Only the auto key selects the row.
            myQuery = "select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & _
                    " where auto=" & iAutoNo

            GetRecordByAuto = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        End Try

    End Function
    Public Function GetRecord(ByRef BranchCode As Integer, ByRef AcNo As Double, ByRef ChequeAlpha As String, ByRef ChequeNumber As Integer, ByRef Pages As Short, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim myQuery As String

            ' Without sQuery, the account, alpha, first cheque number and page count must all
            ' match exactly. With sQuery, that text is run as given.
            If IsNothing(sQuery) Then
                myQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from StopPayment Where Acno=" & AcNo & " AND UPPER(ChequeAlpha)='" & (ChequeAlpha).Trim.ToUpper.Replace("'", "''") & "' AND ChequeNumber=" & ChequeNumber & " AND Pages=" & Pages
            Else
                myQuery = sQuery
            End If

            GetRecord = OpenDataTable(myQuery, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function


    ''' <summary>
    ''' sCompare is checked by ComparisonOperator before it goes into the SQL. For example, "&gt;="
    ''' with CheqNo 100 gives "chequenumber &gt;= 100", with status and authorised matched exactly.
    ''' </summary>
    Public Function getRecordForAutho(ByVal AcNo As Double, ByVal iStatus As Short, ByVal iAutho As Short, ByVal CheqNo As Integer, ByVal sCompare As String) As DataTable
        Try
            Dim myQuery As String

            myQuery = "select " & dbHelper.GetFieldNames(TableName) & " from StopPayment where acno=" & AcNo & " and chequenumber " & ComparisonOperator(sCompare) & " " & CheqNo & " and status = " & iStatus & " and authorised=" & iAutho

            getRecordForAutho = OpenDataTable(myQuery, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getRecordForAutho", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Only the seven listed operators pass, after trimming, so " &lt;= " becomes "&lt;=".
    ''' String.Concat turns Nothing into an empty string, which then fails the check like any other
    ''' value and raises ArgumentException.
    ''' </summary>
    Private Shared Function ComparisonOperator(ByVal sCompare As String) As String
        Dim sOp As String = String.Concat(sCompare, "").Trim
        Select Case sOp
            Case "=", "<>", "!=", "<", ">", "<=", ">="
                Return sOp
        End Select
        Throw New ArgumentException("Unsupported comparison operator.", "sCompare")
    End Function
    ''' <summary>
    ''' Added rows get consecutive auto values starting at GetNextAutoNo in row order, so three new
    ''' rows after a next number of 7 get 7, 8 and 9. Other rows are saved unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            Dim lngAuto As Double

            ' get next auto number to insert
            lngAuto = Me.GetNextAutoNo(TableName)

            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lngAuto
                    lngAuto += 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
    Public Function DeleteReversalRecord(ByVal AcNo As Double, ByVal CheqNo As Integer, ByVal iStatus As Short, ByVal iAutho As Short) As Boolean
        ' reversal of unauthorised free cheque
        Try
            Dim myQuery As String
            Dim iExecutedRows As Integer


            ' A null status is treated as 0 when it is compared with iStatus.
            myQuery = "delete from StopPayment where acno=" & AcNo & " and chequenumber=" & CheqNo & " and " & GetIsNullForSQL() & "(status,0)=" & iStatus & " and authorised=" & iAutho

            ' Returns False only when ExecuteQuery reports a negative count. A count of zero or
            ' more returns True.
            iExecutedRows = Me.ExecuteQuery(myQuery, True, 180)
            If iExecutedRows < 0 Then
                ' no row has been deleted
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DeleteReversalRecord", gModuleName)
        End Try

    End Function
    Public Function GetRecordForReversal(ByRef BranchCode As Integer, ByRef AcNo As Double, ByRef ChequeAlpha As String, ByRef ChequeNumber As Integer, ByRef NoOfPages As Short, Optional ByVal iAutho As Object = Nothing) As DataTable

        Try
            Dim myQuery As String

            ' Matches stored ranges that fully contain the requested run. For example, a stored
            ' 100 with 10 pages covers 100 to 109, so a request for 103 with 3 pages (103 to 105)
            ' matches, while 108 with 3 pages does not.
            myQuery = "select " & dbHelper.GetFieldNames(TableName) & " from StopPayment where acno=" & AcNo & " and UPPER(chequealpha)='" & ChequeAlpha.Trim.ToUpper.Replace("'", "''") & "' and " & ChequeNumber & " >=chequenumber and " & (ChequeNumber + (NoOfPages - 1)) & " <=chequenumber + pages-1 and status = 0"
            If Not IsNothing(iAutho) Then
                myQuery = myQuery & " and authorised=" & iAutho
            End If

            ' Ordering by auto returns the oldest matching entries first.
            myQuery += " order by auto"
            GetRecordForReversal = OpenDataTable(myQuery, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DeleteReversalRecord", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Counts unauthorised entries in the branch. StopPayRv narrows the count to status 0 and
    ''' StopPayRvFC to status 1, with null read as 0. Any other enum value counts every status.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal iAuthoSPRv As EnumClass.AuthoIDEnum) As Integer
        Dim dtToCheck As DataTable

        Try
            Dim myQuery As String
            myQuery = "select count(*) from StopPayment where branchcode=" & lgBranchId & " and authorised=0"
            If iAuthoSPRv = EnumClass.AuthoIDEnum.StopPayRv Then
                ' stop payment reversal
                myQuery = myQuery & " and " & GetIsNullForSQL() & "(status,0)=0"

            ElseIf iAuthoSPRv = EnumClass.AuthoIDEnum.StopPayRvFC Then
                ' stop payment reversal for free cheque
                myQuery = myQuery & " and " & GetIsNullForSQL() & "(status,0)=1"
            End If
            dtToCheck = OpenDataTable(myQuery, TableName)
            ' An empty result, a null count or a count of 0 or less all return 0.
            If Not dtToCheck.Rows.Count > 0 Then
                Return 0
            End If

            If Not IsDBNull(dtToCheck.Rows(0).Item(0)) Then
                If dtToCheck.Rows(0).Item(0) > 0 Then
                    Return dtToCheck.Rows(0).Item(0)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName)
        Finally

        End Try

    End Function
    Public Function GetStopListToValidateInTrns(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pChequeNumber As Integer, ByVal pChequeAlpha As String) As DataTable
        Try
            Dim myQuery As String

            ' A cheque is stopped when it falls inside an authorised range with status 0 or null.
            ' For example, 100 with 5 pages covers 100 to 104, so 104 matches and 105 does not.
            myQuery = "Select Auto,ChequeAlpha,ChequeNumber,Pages,PaidInd From StopPayment Where Acno=" & pAcno & " And " & pChequeNumber & " Between ChequeNumber And ChequeNumber+Pages-1 And Authorised=1 And " & GetIsNullForSQL() & "(Status,0)=0 "
            ' A blank or Nothing alpha leaves the prefix unfiltered, so ranges with any prefix
            ' match.
            If String.Concat(pChequeAlpha, "").Trim <> "" Then
                myQuery += " and UPPER(ChequeAlpha)='" & pChequeAlpha.Trim.ToUpper.Replace("'", "''") & "' "
            End If

            myQuery += " Order By Auto"
            GetStopListToValidateInTrns = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetStopListToValidateInTrns", gModuleName)
        End Try
    End Function
End Class
