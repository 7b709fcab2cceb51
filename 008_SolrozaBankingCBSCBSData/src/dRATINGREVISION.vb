' Reads and saves RATINGREVISION rows through the inherited DataCommon helpers. GetRecord fetches
' one revision by Code, GetList joins revisions to their accounts, and InsertUpdateRecord numbers
' new rows before passing the whole table to UpdateDataTable.
Imports Solroza.Banking.CBS.Enums

Public Class dRATINGREVISION
    Inherits DataCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRATINGREVISION"
    Const TableName As String = "RATINGREVISION"

    Public Function GetRecord(ByVal pCode As Integer) As DataTable

        Dim dt As DataTable = Nothing
        Dim SQLStr As String
     
        Try

            SQLStr = "SELECT * FROM  RATINGREVISION WHERE Code = " & pCode
            dt = OpenDataTable(SQLStr, TableName, True)
            Return dt

        Catch ex As Exception
            ' Errors are rethrown wrapped with method and module name, as in every method here.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim CodeGen As Integer
        Dim dr As DataRow
        Try

            For Each dr In dt.Rows

                If dr.RowState = DataRowState.Added Then

                    ' Only the first added row calls GetNextAutoNo; later added rows count up from
                    ' it, so a returned 15 gives three new rows 15, 16 and 17, while modified rows
                    ' keep their Code.
                    If CodeGen = 0 Then
                        CodeGen = GetNextAutoNo(TableName, "Code")
                    Else
                        CodeGen += 1
                    End If
                    dr("Code") = CodeGen

                End If

            Next
            ' Called after the loop so each added row already carries its Code.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetList(ByVal pStatus As Short, Optional ByVal pForAuthorisation As Boolean = False) As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLStr As String
        Try
            ' Authorisation lists only revisions whose authorised flag is null or 0, without rate
            ' and limit columns; both branches drop accounts with status 9 and match a null
            ' revision status as 0.
            If pForAuthorisation Then
                SQLStr = "select r.Code,r.CBSAcNo as AcNo,a.Name,r.ApprovalDate " & _
                                "from RATINGREVISION r,Accounts a where r.Cbsacno = a.acno and a.status <> 9 and " & GetIsNullForSQL() & "(r.authorised,0) = 0 and " & GetIsNullForSQL() & "(r.status,0) = " & pStatus

            Else
                SQLStr = "select r.Code,r.CBSAcNo as AcNo,a.Name,r.ApprovalDate,r.OldRate,r.NewRate,R.NewLimit " & _
                                            "from RATINGREVISION r,Accounts a where r.Cbsacno = a.acno and a.status <> 9 and " & GetIsNullForSQL() & "(r.status,0) = " & pStatus
            End If

            dt = OpenDataTable(SQLStr, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

End Class
