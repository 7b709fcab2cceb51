' Reads and saves rows of the customer insolvency history table and builds the lists a branch
' works through when authorising them. New rows get their Auto numbers from GetNextAutoNo before
' the whole table goes to UpdateDataTable. The filters show two authorisation stages. Entries with
' entryauthorised=0 are listed first, and only once entryauthorised=1 do rows reach the
' authority-to-operate lists, which show rows where authorityentryautho=0. Each method passes its
' failure, its own name and the module name to LANVOVEXError and throws what that returns.
Option Strict Off
Option Explicit On
Public Class dCustomerInsolventHistory
    Inherits DataCommon
    Private Const TableName As String = "CustomerInsolventHistory"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerInsolventHistory"


    ''' <summary>
    ''' When sQuery is blank it is filled with a select by Auto, and because it is ByRef the caller
    ''' sees the built text; a non-blank sQuery runs unchanged and lngAuto is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lngAuto
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetRecord", gModuleName, True)

        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Added rows take consecutive numbers starting from this value; for example, 57 with
            ' three added rows and one modified row gives 57, 58 and 59, and the modified row
            ' keeps its Auto.
            Dim lngNextAutoNo As Integer = GetNextAutoNo(dCustomerInsolventHistory.TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lngNextAutoNo
                    lngNextAutoNo = lngNextAutoNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function
    Public Function GetListForInsolventEntryAuthorisation(ByVal lngBranchId As Integer, ByVal intMark As Short, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dtBranch As New DataTable
        Dim dtResult As DataTable
        Dim iDeptCode As Integer
        Dim oBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim strAppend As String = ""
        Try
            '-- check for department wise authentication
            With oBranchMaster
                dtBranch = .GetRecord(lngBranchId, Nothing)
            End With
            ' When the branch has department-wise authorisation set to 1, only entries made by
            ' users of pSpr's department are listed, and a user with no department code (null read
            ' as 0) gets an empty table with no columns. The branch is read from row 0, so the
            ' branch record must exist.
            If Not IsDBNull(dtBranch.Rows(0)("UserDeptWiseAutho")) Then
                If dtBranch.Rows(0)("UserDeptWiseAutho") = 1 Then
                    iDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If iDeptCode > 0 Then
                        strAppend = " and u.userdeptcode=" & iDeptCode & " "
                    Else
                        dtResult = New DataTable
                        Return dtResult
                    End If
                End If
            End If
            ' Lists the branch's unauthorised entries with the given markind, skipping entrystatus
            ' 9 (null counts as 0), joined to the entering user and to the customer for name, city
            ' and sex.
            sQuery = "select c.custno,cm.name,cm.rescity,cm.sex,u.alphacode,c.auto,c.insolventdate,c.insolventremarks,c.entryopr from customerinsolventhistory c,users u,customer cm where u.code=c.entryopr and c.branchcode=" & lngBranchId & " and c.entryauthorised=0 and " & GetIsNullForSQL() & "(c.entrystatus,0)<>9 and cm.code=c.custno and c.markind=" & intMark
            sQuery = sQuery & strAppend
            dtResult = OpenDataTable(sQuery, TableName, True)
            Return dtResult
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetListForInsolventEntryAuthorisation", gModuleName, True)

        End Try
    End Function
    Public Function GetAuthorityToOperateListForAutho(ByVal lngBranchId As Integer) As DataTable
        Dim dtResult As DataTable
        Dim sQuery As String
        Try
            ' Lists entries that are authorised and not at entrystatus 9 whose authority entry is
            ' still unauthorised and not at status 9, together with the user who made the
            ' authority entry.
            sQuery = "select c.auto,c.custno,c.insolventdate,c.authorityentrydate,u.alphacode from  customerinsolventhistory c,users u where u.code=c.authorityopr " & " and c.branchcode=" & lngBranchId & " and c.authorityentryautho=0 " & " and " & GetIsNullForSQL() & "(c.authorityentrystatus,0)<>9 and entryauthorised=1 and " & GetIsNullForSQL() & "(entrystatus,0)<>9"
            dtResult = OpenDataTable(sQuery, TableName, True)
            Return dtResult
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetAuthorityToOperateListForAutho", gModuleName, True)

        End Try
    End Function
    Public Function GetRecordForAuthorityByCustNo(ByVal lngBranchId As Integer, ByVal lngCustNo As Integer) As DataTable
        Dim dtResult As DataTable
        '-- function to select already inserted record, using customer number and branch id
        Dim sQuery As String
        Try
            ' Uses the same filters as the authority list, narrowed to one customer and returning
            ' the columns of the base select.
            sQuery = dbHelper.GetSelectQuery("customerinsolventhistory") & " where branchcode=" & lngBranchId & " and custno=" & lngCustNo & " and entryauthorised=1 and " & GetIsNullForSQL() & "(entrystatus,0)<>9 " & " and authorityentryautho=0 and " & GetIsNullForSQL() & "(authorityentrystatus,0)<>9"
            dtResult = OpenDataTable(sQuery, TableName, True)
            Return dtResult
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetRecordForAuthorityByCustNo", gModuleName, True)

        End Try
    End Function
End Class
