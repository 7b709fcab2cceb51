' Reads and saves MHCFDTDS rows through the DataCommon base, looking them up by code, listing them
' joined to incometax, and testing whether a code already exists. Each method builds SQL text,
' either from dbHelper.GetSelectQuery plus a where clause or from a literal. It then hands that
' text to OpenDataTable, or hands the table to UpdateDataTable when saving. Any exception is
' rethrown through LANVOVEXError with a method label and gModuleName. No state is kept beyond the
' two constants, and DBType only picks between two SQL spellings in the list methods.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for MHCFDTDS. Rows are keyed by code alone and carry no dates, so the methods here
''' filter on code only.
''' </summary>
Public Class dMHCFDTDS
    Inherits DataCommon
    ''' <summary>
    ''' gModuleName tags every error raised here, and TableName both feeds GetSelectQuery and is
    ''' passed as the name of each returned DataTable.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMHCFDTDS"
    Protected Const TableName As String = "MHCFDTDS"

    ''' <summary>
    ''' sQuery is converted with CStr and run unchanged, so a caller-built query bypasses the code
    ''' filter. For example, code 5 with no query gives the base select followed by " where code =
    ''' 5".
    ''' </summary>
    Public Function GetRecord(ByVal intITAXNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sPQuery As String

            ' Code 0 with no query returns an empty, schema-only table. A supplied sQuery
            ' overrides the code in every case.
            If intITAXNo = 0 Then
                If IsNothing(sQuery) Then
                    ' The condition 1=2 is false for every row, so the table comes back with the
                    ' MHCFDTDS columns but no rows.
                    sPQuery = dbHelper.GetSelectQuery(TableName) & " where 1=2"
                Else
                    sPQuery = CStr(sQuery)
                End If
            ElseIf IsNothing(sQuery) Then
                sPQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & CStr(intITAXNo)
            Else
                sPQuery = CStr(sQuery)
            End If

            GetRecord = OpenDataTable(sPQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The DataTable is passed straight to UpdateDataTable, and its Boolean result is returned as
    ''' is, so how inserts and updates are told apart is decided by that base method.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordByDateCondition(ByVal intPatternCd As Short) As DataTable
        Try
            Dim sQuery As String
            ' Despite the method name, there is no date condition here, only the code.
            sQuery = dbHelper.GetSelectQuery(TableName) & " where code=" & CStr(intPatternCd)
            GetRecordByDateCondition = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDateCondition", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            ' DBType comes from the base class. Both branches return the same four columns, but
            ' the non-Oracle text uses convert() for the amount and the Oracle text uses cast.
            If DBType <> EnumClass.DataBaseTypeEnum.Oracle Then
                ' Rate and Amount are aliased to ITAXrate and limit, the same column names that
                ' dITAXPattern.GetList returns.
                sQuery = "select p.descr,cast(pl.rate as numeric(10,2)) as ITAXrate,pl.Code,convert(numeric(13,2),pl.Amount) as limit from incometax p,MHCFDTDS  pl where p.code=pl.code"
            Else
                ' The join on p.code=pl.code lists only codes found in both tables, so an MHCFDTDS
                ' row with no matching incometax row is left out.
                sQuery = "select p.descr,cast(pl.rate as numeric(10,2)) as ITAXrate,pl.Code,cast(pl.Amount as numeric(13,2)) as limit from incometax p,MHCFDTDS  pl where p.code=pl.code"
            End If
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetListForEdit() As DataTable
        Try
            Dim sQuery As String
            If DBType <> EnumClass.DataBaseTypeEnum.Oracle Then
                ' Same query as GetList: there is no authorised filter, so every row is listed.
                sQuery = "select p.descr,cast(pl.rate as numeric(10,2)) as ITAXrate,pl.Code,convert(numeric(13,2),pl.Amount) as limit from incometax p,MHCFDTDS  pl where p.code=pl.code"
            Else
                sQuery = "select p.descr,cast(pl.rate as numeric(10,2)) as ITAXrate,pl.Code,cast(pl.Amount as numeric(13,2)) as limit from incometax p,MHCFDTDS  pl where p.code=pl.code"
            End If
            GetListForEdit = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pPattern is an Integer rather than a Short, and &amp; turns it into text for the where
    ''' clause.
    ''' </summary>
    Public Function GetRecordForPatternAndDate(ByVal pPattern As Integer) As DataTable
        Try
            Dim sQuery As String
            sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & pPattern

            GetRecordForPatternAndDate = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForPatternAndDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The result is True as soon as at least one row carries the code. For example, ITaxNo 3 with
    ''' one stored row gives Rows.Count 1 and True, and no stored row gives False.
    ''' </summary>
    Public Function CheckDuplicate(ByVal ITaxNo As Short) As Boolean
        Dim Tb As New DataTable
        Dim Sq As String
        Try
            ' Any row with this code counts. CheckDuplicatePattern runs the identical check.
            Sq = dbHelper.GetSelectQuery(TableName) & " where code  = " & ITaxNo
            Tb = OpenDataTable(Sq, TableName, True)
            If Tb.Rows.Count > 0 Then
                CheckDuplicate = True
            Else
                CheckDuplicate = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        Finally
            ' Clearing Tb only drops the local reference, because the return value was already set
            ' inside the Try.
            Tb = Nothing
        End Try
    End Function
    Public Function CheckDuplicatePattern(ByVal ITaxNo As Short) As Boolean
        ' The new DataTable is replaced by the one OpenDataTable returns, so it is never filled
        ' itself.
        Dim Tb As New DataTable
        Dim Sq As String
        Try
            Sq = dbHelper.GetSelectQuery(TableName) & " where code  = " & ITaxNo
            Tb = OpenDataTable(Sq, TableName, True)
            If Tb.Rows.Count > 0 Then
                CheckDuplicatePattern = True
            Else
                CheckDuplicatePattern = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        Finally
            Tb = Nothing
        End Try
    End Function
End Class
