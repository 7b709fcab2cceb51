' Reads and saves rows of IWChqDetails, keyed by branch, transaction date and an auto number
' counted per branch and day. InsertUpdateRecord numbers newly added rows through GetNextAuto
' before saving. The status column drives the listing flow. GetListForBranch shows status 1 rows
' that have importedbyrbi set. MarkRecdByBranch moves a branch's status 1 rows to 2 and records
' the operator and date in importedby. GetListForAuthoriseByBranch then shows status 2 rows that
' have importedby set.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dIWChqDetails
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIWChqDetails"

    Protected Const TableName As String = "IWChqDetails"

#Region "Select commands"

    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sPQuery As String

            If IsNothing(sQuery) Then
                ' pTrnDate must convert with CDate. If it does not, the resulting error is wrapped
                ' by LANVOVEXError.
                sPQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & pAuto & " and trndate='" & CDate(pTrnDate).ToString(SQLDATEFORMAT(False)) & "' and branchcode=" & pBranchCode
            Else
                sPQuery = CStr(sQuery)
            End If

            GetRecord = OpenDataTable(sPQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region


#Region "Update commands"

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Dim dr As DataRow
            ' Numbers are tracked per "branch|date" key for this call only, so added rows sharing
            ' a branch and day reach NextNumberInSave under the same key. The lambda asks
            ' GetNextAuto for that branch and date.
            Dim nextAutos As New System.Collections.Generic.Dictionary(Of String, Integer)
            Dim sKey As String
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The date part is the SQLDATEFORMAT(False) text, the same form GetNextAuto
                    ' queries with. A row with a null BranchCode or TrnDate fails conversion here.
                    sKey = CInt(dr("BranchCode")) & "|" & CDate(dr("TrnDate")).ToString(SQLDATEFORMAT(False))
                    dr("auto") = NextNumberInSave(nextAutos, sKey, Function() GetNextAuto(CInt(dr("BranchCode")), CDate(dr("TrnDate"))))
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Private Function GetNextAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim Tb As DataTable

        Try

            ' Takes max(AUTO)+1 within the same branch and day, so autos 1 to 7 give 8.
            Dim sqr As String = "select max(AUTO)+ 1 as NewValue from IWChqDetails where BranchCode = " & BranchID & " and trndate = '" & TrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            Tb = OpenDataTable(sqr, TableName, True)
            If Tb.Rows.Count <> 0 Then
                ' With no rows for that branch and day, max is null and numbering starts at 1.
                If IsDBNull(Tb.Rows(0)(0)) Then Return 1
                Return Tb.Rows(0)(0)
            End If
            Tb = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAuthoriseByBranch(ByVal pBranchID As Integer, ByVal pTrnDate As Object) As DataTable
        Try
            Dim sSelStr As String = dbHelper.GetSelectQuery("iwchqdetails") & " i where " & GetIsNullForSQL() & "(i.status,0)=2 and i.importedby is not null"
            ' A branch of 0, a negative value or 9999 leaves the branch filter off and lists every
            ' branch.
            If pBranchID > 0 And pBranchID <> 9999 Then
                sSelStr = sSelStr & " and i.branchcode=" & pBranchID
            End If

            sSelStr = sSelStr & " order by i.branchcode,i.auto"

            GetListForAuthoriseByBranch = OpenDataTable(sSelStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthoriseByBranch", gModuleName, True)
        End Try

    End Function
    Public Function GetListForBranch(ByVal pBranchID As Integer) As DataTable
        Try
            Dim sSelStr As String = dbHelper.GetSelectQuery("iwchqdetails") & " i where " & GetIsNullForSQL() & "(i.status,0)=1 and i.importedbyrbi is not null"
            ' Same branch rule as GetListForAuthoriseByBranch.
            If pBranchID > 0 And pBranchID <> 9999 Then
                sSelStr = sSelStr & " and i.branchcode=" & pBranchID
            End If

            sSelStr = sSelStr & " order by i.branchcode,i.auto"

            GetListForBranch = OpenDataTable(sSelStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBranch", gModuleName, True)
        End Try

    End Function

    Public Function MarkRecdByBranch(ByVal pBranchCode As Integer, ByVal pMarkOpr As Short, ByVal pMarkDate As Object, ByVal pTrnDate As Object) As Boolean
        Dim sQuery As String

        Try
            ' Applies to every status 1 row of the branch whatever its trndate. The method returns
            ' True whenever the statement runs without error.
            sQuery = "update iwchqdetails set status=2,importedby=" & pMarkOpr & ",importeddate='" & CDate(pMarkDate).ToString(SQLDATEFORMAT(False)) & "' where branchcode=" & pBranchCode & " and status=1"
            ExecuteQuery(sQuery, True, 180)

            MarkRecdByBranch = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkRecdByBranch", gModuleName, True)

        End Try
    End Function
#End Region

End Class
