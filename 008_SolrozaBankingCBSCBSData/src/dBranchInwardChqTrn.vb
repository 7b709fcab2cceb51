' Reads and writes rows of BranchInwardChqTrn, where cheque-book batches for branches move through
' despatch, despatch authorisation, receipt marking and receipt authorisation. The list queries
' choose rows at each stage by the despatch, despatchautho, rcdoperator and rcdsupervisor columns,
' and they skip rows with status 9 or rcdauthorised set. InsertUpdateRecord gives new rows Auto
' keys and then saves them through the inherited UpdateDataTable. Failures inside each Try block
' are rethrown through LANVOVEXError, tagged with the method name and gModuleName.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSData.DAObjects.dbHelper
Imports System.Transactions

Public Class dBranchInwardChqTrn : Inherits DataCommon

    Const TableName As String = "BranchInwardChqTrn"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchInwardChqTrn"

    ''' <summary>
    ''' Returns True only when no row has a startno in the inclusive range StartNo to StartNo +
    ''' Pages. For example, StartNo 101 with Pages 50 checks 101 through 151, and any match gives
    ''' False.
    ''' </summary>
    Public Function GetRecordByStartPage(ByVal StartNo As Integer, ByVal Pages As Integer) As Boolean
        Try
            Dim sSql As String = ""
            sSql = GetSelectQuery(TableName) & " where startno >= " & StartNo & " and " & _
                            " startno <= " & StartNo + Pages
            Dim dt As DataTable = OpenDataTable(sSql, TableName)
            If dt.Rows.Count > 0 Then
                Return False
            Else
                Return True
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecordByStartPage", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' sQuery is ByRef. When it is blank it is filled with the default lookup by Auto, and the
    ''' caller gets that text back. A non-blank sQuery runs as given, and lgAuto is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            End If

            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' The next key is read once, before the loop, and each added row takes the next number in
        ' turn. For example, a next value of 40 with three added rows gives 40, 41 and 42.
        ' Modified rows keep their Auto. This call sits outside the Try, so its errors are not
        ' wrapped.
        Dim lgNewAuto As Integer = GetNextAutoNo(TableName)

        Try
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row.Item("Auto") = lgNewAuto
                    lgNewAuto += 1
                End If
            Next
            Return Me.UpdateDataTable(dt)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetListForReceivedAutho(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim iDeptId As Integer
        Dim dbBranch As New dBranchMaster
        Dim sSql As String
        Dim sDeptSpecific As String = ""
        Try
            dt = dbBranch.GetRecord(lgBranchId)

            ' Uses row 0 of the branch record, so lgBranchId must exist. When UserDeptWiseAutho is
            ' 1, only batches whose receiving operator is in the department of user pSpr are
            ' listed. If that user's department is 0 or null, an empty table is returned instead.
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iDeptId = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                    If iDeptId > 0 Then
                        sDeptSpecific = " and u.userdeptcode=" & iDeptId & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Lists batches that are despatched and despatch-authorised, with a receiving operator
            ' recorded but no supervisor yet. The users join supplies that operator's alphacode.
            sSql = "select a.auto,a.pages,a.series,a.startno,a.noofbooks,u.alphacode,a.currencycode,a.ChequeType from branchinwardchqtrn a,users u where a.rcdauthorised=0 and " & GetIsNullForSQL() & _
                "(a.status,0)<>9 and a.branchcode=" & lgBranchId & " and a.despatch=1 and a.despatchautho=1 and a.rcdoperator is not null and a.rcdsupervisor is null and u.code=a.rcdoperator " & sDeptSpecific & " order by a.pages"
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReceivedAutho", gModuleName)
        End Try

    End Function
    Public Function GetListToMarkReceived(ByVal lgBranchId As Integer) As DataTable
        Dim dt As DataTable
        Dim sSql As String
        Try
            ' Lists batches at the step before GetListForReceivedAutho: despatched and authorised,
            ' but with no rcdoperator.
            sSql = "select a.auto,a.pages,a.series,a.startno,a.noofbooks,a.dispatchthru,a.dispatchregno,a.currencycode,a.ChequeType " & _
            "from branchinwardchqtrn a where a.rcdauthorised=0 and " & GetIsNullForSQL() & _
            "(a.status,0)<>9 and a.branchcode=" & lgBranchId & " and a.despatch=1 and a.despatchautho=1 " & _
            "and a.rcdoperator is null order by a.pages"
            dt = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReceived", gModuleName)
        End Try
    End Function
    Public Function GetListForDespatchAutho() As DataTable
        Dim dt As DataTable
        Dim sSql As String
        Try

            ' Lists despatched, unauthorised batches across all branches. DispatchBy is the
            ' highest DispatchBy among pending head-office stock rows with the same branch, pages,
            ' series and currency whose startpage falls inside the batch. For example, StartNo 1
            ' with 5 books of 25 pages covers pages 1 to 125. The left join keeps batches that
            ' have no matching stock row, with AlphaCode null.
            sSql = "Select ab.*,u.AlphaCode from            " & _
                       "(Select a.auto,a.branchcode,a.pages,a.series,a.startno,a.noofbooks,a.dispatchthru,a.dispatchregno,b.name,a.currencycode,a.ChequeType               " & _
                      ",(select Max(ho.DispatchBy) FROM chequebookstocktrnho ho where ho.pages=a.pages and ho.series=a.series and ho.branchcode=a.branchcode " & _
                        "and ho.startpage between a.StartNo and a.StartNo + ((a.NoOfBooks * a.pages) - 1)  and ho.status=1 and ho.dispatchauthorised=0 and ho.recby is null and ho.currencycode=a.currencycode) DispatchBy            " & _
                       "from branchinwardchqtrn a,branchmaster b where a.rcdauthorised=0 and " & GetIsNullForSQL() & _
                       "(a.status,0)<>9  and a.despatch=1 and a.branchcode=b.code and a.despatchautho=0            " & _
                       ") ab left outer join users u on ab.DispatchBy=u.code " & _
                       " order by ab.branchcode,ab.pages"

            dt = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDespatchAutho", gModuleName)
        End Try
    End Function

End Class
