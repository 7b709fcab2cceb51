' Maintains KPI entries in KPIEntry, which hold the desirable, unit, industry and own values of
' each factor under a KPI master code. InsertUpdateRecord numbers new rows from GetNextCode before
' UpdateDataTable writes the table. GetList joins the factor master for the current UI language,
' so every factor of that language is listed even when it has no entry. DeleteKPIMstCode removes
' all entries of one master code at once.
Imports System.Threading
Imports System.Globalization

Public Class dKPIEntry
    Inherits DataCommon

#Region "Class Level Variables & Constants"
    Private Const TableName As String = "KPIEntry"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dKPIEntry"
#End Region

    ''' <summary>
    ''' Whatever sQuery the caller passes is replaced by the query built here.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Long, Optional sQuery As String = "") As DataTable
        Try
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecord(ByVal pKPICode As Integer, ByVal pKPIFactor As Integer) As DataTable
        Dim sQuery As String = ""
        Try
            sQuery = dbHelper.GetSelectQuery(TableName) & " where KPIMstCode = " & pKPICode & " and KPIFactor=" & pKPIFactor
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' GetNextCode runs once per save, and each Added row then takes the next number in row order.
    ''' With a max Code of 41 and three new rows, they get 42, 43 and 44, while modified rows keep
    ''' their codes.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bResult As Boolean
        Dim nextCode As Long
        Dim dr As DataRow
        Try
            nextCode = GetNextCode()
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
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

    Public Function GetList(ByVal KPIMstCode As Short) As DataTable
        Dim AppLangId As String = ""
        Dim objLocalFormat As CultureInfo = Thread.CurrentThread.CurrentUICulture
        AppLangId = objLocalFormat.TextInfo.CultureName
        Dim dt As New DataTable
        Try
            ' The master-code filter sits in the join condition rather than the WHERE clause.
            ' Factors of the current language with no entry for this KPIMstCode therefore still
            ' come back, with null entry columns.
            Dim sQuery As String = " select e.KPIMstCode,e.Desirable,e.Unit,E.industryvalue,e.ourvalue,m.code,m.descr " & _
                    "  from KPIEntry e right outer join kpifactormst m on m.code = e.kpifactor " & _
                    " and e.KPIMstCode = " & KPIMstCode & " where m.langid= '" & AppLangId & "' "
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function


    Public Function GetNextCode() As Long
        Dim dt As DataTable
        Dim pCode As Long
        Try
            ' MAX over an empty table gives NULL, which becomes 1 below, so the first code is 1.
            dt = OpenDataTable("select max(Code)+ 1 as NewValue from KPIEntry", TableName)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                pCode = 1
            Else
                pCode = CLng(IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0)))
            End If
            Return pCode
        Catch ex As Exception
            pCode = 0
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function

    Public Function DeleteKPIMstCode(ByVal KPIMstCode As Integer) As Boolean
        Try
            ' Rows are removed outright rather than marked with status 9, and the method returns
            ' True even when no row matched.
            Dim sSql = "delete from KPIEntry where KPIMstCode = " & KPIMstCode
            ExecuteQuery(sSql)
            Return True
        Catch ex As Exception
            DeleteKPIMstCode = False
            Throw LANVOVEXError(ex, "DeleteKPIMstCode", gModuleName)
        End Try
    End Function
End Class
