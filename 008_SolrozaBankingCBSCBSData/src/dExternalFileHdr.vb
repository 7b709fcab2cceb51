' Reads and saves rows of the ExternalFileHdr table through methods inherited from DataCommon,
' building each SELECT as a string. Rows are keyed by branch code plus an auto number. Before
' saving, InsertUpdateRecord asks getNextExtFileAuto for the next free auto in the branch of the
' first row and numbers the new rows from there. The listing methods leave out rows whose status
' is 9, with a null status counted as 0. Any failure is rethrown as the result of LANVOVEXError,
' called with the method and module names.
Imports System.Data.OracleClient

Public Class dExternalFileHdr
    Inherits DataCommon


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dExternalFileHdr"
    Protected Const TableName As String = "ExternalFileHdr"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A non-blank sQuery is run unchanged, and the branch code and auto are then ignored;
    ''' otherwise the row is looked up by both parts of its key.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Int32, ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strQuery As String
            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where branchcode=" & pBranchCode & " and auto=" & pAuto
            Else
                strQuery = sQuery
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function CheckFileStatus(ByVal pFileName As String) As Boolean
        Dim dt As New DataTable
        Try
            ' Single quotes are doubled, so a name with a quote matches the name as stored.
            pFileName = Replace(pFileName, "'", "''")
            dt = OpenDataTable("Select FileName from ExternalFileHdr where UPPER(FileName) = '" & pFileName.Trim.ToUpper & "'", dt, "", True)
            ' Any matching row gives True, whatever its status. The input name is trimmed before
            ' the compare but the stored name is not, so "report.txt " matches a stored
            ' "REPORT.TXT".
            If dt.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckFileStatus", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iNextExtFileAuto As Integer

            ' The branch of the first row sets the starting number for every added row, so all
            ' rows are expected to belong to one branch. An empty table fails here and is rethrown
            ' through LANVOVEXError. Example: with a highest auto of 7 in the branch, two added
            ' rows get 8 and 9, while modified rows keep their auto.
            iNextExtFileAuto = getNextExtFileAuto(dt.Rows(0)("BranchCode"))

            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = iNextExtFileAuto
                    iNextExtFileAuto = iNextExtFileAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Private Function getNextExtFileAuto(ByVal pBranchCode As Integer) As Integer
        Dim myDt As New DataTable
        Try
            Dim pAuto As Integer
            ' max(AUTO)+1 is null when the branch has no rows yet, and the next line turns that
            ' into 1; with existing autos 1 to 7 it yields 8.
            myDt = OpenDataTable("select max(AUTO)+ 1 as NewValue from ExternalFileHdr where branchcode= " & pBranchCode, myDt, "", True)
            pAuto = IIf(IsDBNull(myDt.Rows(0)(0)), 1, myDt.Rows(0)(0))
            Return pAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextExtFileAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pInclDeletedFile As Boolean) As DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName)
            If Not pInclDeletedFile Then
                ' Wrapping status with the GetIsNullForSQL function and a default of 0 keeps rows
                ' with a null status in the list, so only status 9 is left out.
                strQuery = dbHelper.GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(status,0)<>9"
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAutho(ByVal pSpr As Integer, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strQuery As String
            ' Rows qualify when they are not status 9, not authorised and not entered by pSpr, so
            ' a row whose Operator equals pSpr is never listed for pSpr. A null Operator counts as
            ' 0, so such a row is listed for any pSpr other than 0.
            strQuery = dbHelper.GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(Authorised,0) <> 1 and " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " And BranchCode = " & pBranchCode
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAutho", gModuleName, True)
        End Try
    End Function

End Class
