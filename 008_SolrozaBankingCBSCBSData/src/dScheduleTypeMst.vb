' Reads and saves schedule types in ScheduleTypeMst, each with a numeric Code, an AlphaCode, four
' ORG/RESP debit/credit flags and an instrument type. Status 9 marks a row deleted: DeleteRecord
' sets it, and the record and list reads skip it, but CheckDuplicateAlphaCode does not. New rows
' get sequential codes from GetNextAutoNo on save. AlphaCode lookups compare in upper case.
Imports System
Imports System.Data



Public Class dScheduleTypeMst
    Inherits DataCommon


#Region "Class Level Variables & Constants"

    Private Const TableName As String = "ScheduleTypeMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dScheduleTypeMst"

#End Region


    Public Function GetRecord(ByVal pCode As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' Columns are listed explicitly, so a column added to the table is not returned by
            ' this read.
            Dim sQuery As String = "SELECT Code,AlphaCode,Description,ORGDR,ORGCR,RESPDR,RESPCR,InstrumentType,Status,EntryDate,EntryOpr,EntryNode " & _
                        " FROM {0} WHERE Code={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sQuery = String.Format(sQuery, TableName, pCode)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    Public Function GetRecordByAlphaCode(ByVal pAlphaCode As String) As DataTable
        Try
            ' Appending "" turns Nothing into an empty string. The value is then upper-cased,
            ' trimmed and has its quotes doubled before it is matched against UPPER(AlphaCode), so
            ' " ab " finds a row stored as "AB".
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(AlphaCode)='" & (pAlphaCode & "").ToUpper.Trim.Replace("'", "''") & "' AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            GetRecordByAlphaCode = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAlphaCode", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bResult As Boolean = False
        Dim nextCode As Long
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' One GetNextAutoNo call is made at the first Added row, and each further new
                    ' row counts on from it.
                    If nextCode = 0 Then
                        nextCode = GetNextAutoNo(TableName, "Code")
                    End If
                    dr("Code") = nextCode
                    nextCode = nextCode + 1
                End If
            Next
            bResult = UpdateDataTable(dt)
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' Each flag reads 'Y' only for 1 and 'N' for anything else, including null.
            ' InstrumentTypeDesc maps 1 to 5 to fixed labels and is null for any other value.
            Dim sQuery As String = String.Format("SELECT Code,AlphaCode,Description,case ORGDR when 1 then 'Y' else 'N' end ORGDR,case ORGCR when 1 then 'Y' else 'N' end ORGCR,case RESPDR when 1 then 'Y' else 'N' end RESPDR,case RESPCR when 1 then 'Y' else 'N' end RESPCR,InstrumentType,Status,EntryDate,EntryOpr,EntryNode,case InstrumentType when 1 then 'DD' " & _
                        " when 2 then 'MT' " & _
                        " when 3 then 'TT' " & _
                        " when 4 then 'HO' " & _
                        " when 5 then 'BC' end InstrumentTypeDesc FROM {0} WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY Code", TableName)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function


    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean
        Try
            Dim sSql = "update ScheduleTypeMst set status = 9 where Code = " & pCode & " "
            ExecuteQuery(sSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function CheckDuplicateAlphaCode(ByVal schAlphaCode As String) As Boolean
        Dim dt As New DataTable
        Try
            ' Unlike GetRecordByAlphaCode, the value is not trimmed and deleted rows are included,
            ' so an AlphaCode once used stays taken. A match counts only when its Code is above
            ' zero.
            Dim sSql = "SELECT Code FROM ScheduleTypeMst WHERE UPPER(AlphaCode)='" & schAlphaCode.ToUpper.Replace("'", "''") & "'"
            Dim ss As Short = ExecuteScalar(sSql)
            If ss > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateAlphaCode", gModuleName)
        End Try
    End Function
End Class
