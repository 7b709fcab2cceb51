''' <summary>
''' Stores and lists documents attached to guarantees in the GuaranteeDocument table, keyed by
''' account number, limit number and file number. InsertUpdateRecord assigns the next file number to
''' a new row before saving, so callers leave FileNumber unset on insert. GetRecord reads one
''' document by its full key or by a query from the caller. GetGntDocumentList lists the documents
''' whose guarantee in GuaranteeIssue is authorised and not deleted. Errors are rethrown through
''' LANVOVEXError.
''' </summary>
Public Class dGuaranteeDocument
    Inherits DataCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSData.dGuaranteeDocument"

    Private Const TableName As String = "GuaranteeDocument"

    Public Function GetRecord(ByRef pAcno As Double, ByRef pLimitNo As Integer, ByRef pFileNo As Int16, _
            Optional ByRef sQuery As Object = Nothing) As DataTable


        'To Get A record from GuaranteeDocument
        'Input Parameter : pAcno, pLimitNo, pFileNo
        'Output Parameter : Datatable
        Try
            Dim SSQL As String = String.Empty
            ' A missing or blank query falls back to the key lookup; any other value is converted
            ' to a string and run unchanged.
            If IsNothing(sQuery) OrElse sQuery.Trim.Length = 0 Then
                SSQL = dbHelper.GetSelectQuery(TableName) & _
                            " where AcNo = " & pAcno & _
                            " and LimitNo = " & pLimitNo & _
                            " and FileNumber = " & pFileNo
            Else
                SSQL = CStr(sQuery)
            End If
            Return OpenDataTable(SSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean


        Dim b_Result As Boolean = False
        Try
            ' Only the first row is checked and numbered, so in a table with several new rows only
            ' row 0 gets a fresh file number.
            If rs.Rows(0).RowState = DataRowState.Added Then
                Dim dt As DataTable = OpenDataTable _
                ("select Max(FileNumber) from GuaranteeDocument where AcNo = " & rs.Rows(0).Item("AcNo") & " and LimitNo = " & rs.Rows(0).Item("LimitNo") & " ", "", True)

                If dt.Rows.Count > 0 Then
                    ' MAX over no matching rows returns one row holding NULL. Appending "" turns
                    ' that into an empty string and Val turns it into 0, so the first document for
                    ' an account and limit gets 1; with an existing maximum of 3 the new row gets
                    ' 4.
                    rs.Rows(0).Item("FileNumber") = Val(dt.Rows(0)(0) & "") + 1
                Else
                    rs.Rows(0).Item("FileNumber") = 1
                End If
                dt = Nothing
            End If
            b_Result = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName, True)
        End Try
        Return b_Result

    End Function

    Public Function GetGntDocumentList(ByVal pAcno As Double, Optional ByVal pLimitNo As Integer = 0 _
     ) As DataTable

        Try
            Dim SSQL As String
            ' The document's LimitNo is matched to the issue's GuaranteeNo, and only guarantees
            ' with Authorised 1 and a status other than 9 qualify.
            SSQL = "Select GD.FileNumber, GD.FileName, GD.LimitNo from GuaranteeDocument GD, GuaranteeIssue GI Where " & GetIsNullForSQL() & _
                "(GI.Status,0) <> 9 And " & GetIsNullForSQL() & "(GI.Authorised,0) = 1 And GD.AcNo = GI.AcNo And GD.LimitNo = GI.GuaranteeNo And GD.AcNo = " & pAcno

            ' Zero means no guarantee filter, so the result holds the qualifying documents across
            ' all of the account's guarantees.
            If pLimitNo <> 0 Then
                SSQL = SSQL & " And GI.GuaranteeNo = " & pLimitNo
            End If


            Return OpenDataTable(SSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGntDocumentList", g_modName, True)

        End Try
    End Function
End Class
