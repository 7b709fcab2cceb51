''' <summary>
''' Reads, saves and deletes Introducer rows keyed by the account number acno: GetRecord and GetList
''' return the rows for one account, and RemoveContents deletes all of them, with the numeric key
''' concatenated into the SQL text.
''' </summary>
Public Class dIntroducer
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntroducer"
    Protected Const TableName As String = "Introducer"

    Public Function GetRecord(ByVal AccountID As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Try
            ' A supplied sQuery is used verbatim, and AccountID is then ignored.
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where acno = " & AccountID
            Else
                sSql = CType(sQuery, String)
            End If
            GetRecord = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True))
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True))
        End Try

    End Function

    Public Function GetList(ByRef AcNo As Double) As DataTable
        Dim sSql As String

        Try
            ' Unlike GetRecord, this returns only these five columns and takes no replacement
            ' query.
            sSql = "SELECT branchcode,acno,name,introducedbybranchcode,introducedbyacno FROM Introducer where acno = " & AcNo
            GetList = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetList", gModuleName, True))
        End Try

    End Function

    Public Function RemoveContents(ByRef AcnoID As Double) As Boolean
        Dim sSql As String
        Dim lRowCount As Long

        Try
            sSql = "delete from Introducer where acno = " & AcnoID

            ' The returned row count is never checked, so True comes back whether rows matched or
            ' not; a failed delete reaches the Catch and is rethrown.
            lRowCount = ExecuteQuery(sSql, True, 180)

            RemoveContents = True

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "RemoveContents", gModuleName, True))
        End Try
    End Function

End Class
