' Reads and saves GLPLHeadMaster heads, whose key is Code. New heads get consecutive Codes from
' GetNextAutoNo before the table is saved. The list queries return raw LiabAsset and GLPL numbers,
' or turn them into labels, and GetlistHeadMapping can filter on GLPL.
Option Explicit On

Imports System.Data.SqlClient
Public Class dGLPLHeadMaster
    Inherits DataCommon


    Private Const TableName As String = "GLPLHeadMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGLPLHeadMaster"

    Public Function GetRecord(ByVal PCode As Long) As DataTable
        Dim vdt As DataTable = Nothing
        Try
            ' Code is numeric and put in unquoted; an unknown Code gives an empty table.
            Dim vsql As String = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM GLPLHeadMaster WHERE Code=" & PCode & ""
            vdt = OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return vdt
    End Function

    ''' <summary>
    ''' NextNo stays 0 until the first added row needs a key, so GetNextAutoNo runs at most once per
    ''' save and never runs when nothing was added. Added rows then take consecutive numbers, e.g. a
    ''' start of 15 gives three new rows 15, 16 and 17. Modified and deleted rows keep their Code.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim NextNo As Long = 0
        Dim vRetVal As Boolean = False
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If NextNo = 0 Then
                        NextNo = GetNextAutoNo(TableName, "Code")
                    End If
                    dr("Code") = NextNo
                    NextNo = NextNo + 1
                End If
            Next
            vRetVal = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return vRetVal
    End Function

    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim vsql As String = " SELECT Code,Descr,Schedule,LiabAsset,GLPL FROM GLPLHEADMASTER "
            dt = Me.OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function
    Public Function GetListDescr() As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' LiabAsset 1 becomes 'Liabilities' and 2 becomes 'Assets'. GLPL 1 becomes 'GL' and 2
            ' becomes 'PL'. Any other value, or NULL, shows as an empty string.
            Dim vsql As String = " SELECT Code,Descr,Schedule, " & _
                                 " case LiabAsset when 1 then 'Liabilities' when 2 then 'Assets' else '' end as  LiabAsset, " & _
                                 " case GLPL when 1 then 'GL' when 2 then 'PL' else '' end as  GLPl  " & _
                                 " FROM GLPLHEADMASTER  "
            dt = Me.OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function
    Public Function GetlistHeadMapping(ByVal pType As Integer) As DataTable
        Dim dt As DataTable
        Try
            ' Same labels as GetListDescr, but limited to heads whose raw GLPL equals pType. For
            ' example, 2 returns only heads labelled 'PL', and a value other than 1 or 2 returns
            ' heads with an empty label.
            Dim vsql As String = " SELECT Code,Descr,Schedule, " & _
                                 " case LiabAsset when 1 then 'Liabilities' when 2 then 'Assets' else '' end as  LiabAsset, " & _
                                 " case GLPL when 1 then 'GL' when 2 then 'PL' else '' end as  GLPl  " & _
                                 " FROM GLPLHEADMASTER  where GLPL = " & pType & " "
            dt = Me.OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

End Class
