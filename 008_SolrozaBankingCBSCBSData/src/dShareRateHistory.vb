' Reads and saves share price rows in ShareRateHistory through the DataCommon helpers. Rows can be
' looked up by Auto number or by script code and effective date. GetRateListForEntry joins the
' script master to list prices for one exchange and date that are still awaiting authorisation.
' InsertUpdateRecord gives new rows their Auto numbers just before the table is written back.
Option Strict On
Option Explicit On

Public Class dShareRateHistory
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dShareRateHistory"
    Protected Const TableName As String = "ShareRateHistory"

    ''' <summary>
    ''' When sQuery is given, its text runs as it is and lgAuto is ignored; otherwise every column
    ''' of the one row with that Auto is read.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryToExecute As String

            If IsNothing(sQuery) = True Then
                sQueryToExecute = "Select " & dbHelper.GetFieldNames(TableName) & " from ShareRateHistory where Auto=" & lgAuto
            Else
                sQueryToExecute = CType(sQuery, String)
            End If
            GetRecord = OpenDataTable(sQueryToExecute, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state are numbered, counting up from GetNextAutoNo, so edited rows
    ''' keep their Auto. Example: a start of 50 over rows Added, Unchanged, Added gives 50 and 51 to
    ''' the two new rows.
    ''' </summary>
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Dim lgAuto As Double
            lgAuto = GetNextAutoNo(TableName)
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row.Item("auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByScriptCode_Date(ByVal strScriptCode As String, ByVal vrEffDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryToExecute As String

            If IsNothing(sQuery) = True Then
                ' Single quotes in the script code are doubled, so O'X becomes O''X inside the
                ' literal. vrEffDate must convert with CDate, or the error is rethrown.
                sQueryToExecute = "Select " & dbHelper.GetFieldNames(TableName) & " from ShareRateHistory where ScriptCode='" & Replace(strScriptCode, "'", "''") & "' And EffectiveDate='" & GetDateStringForSQL(CDate(vrEffDate), False) & "'"
            Else
                sQueryToExecute = CType(sQuery, String)
            End If
            GetRecordByScriptCode_Date = OpenDataTable(sQueryToExecute, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScriptCode_Date", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists scripts authorised in ShareScriptMaster whose rate row for the date is not yet
    ''' authorised. Rows with Status 9 on either side are left out, and a null Status counts as 0.
    ''' </summary>
    Public Function GetRateListForEntry(ByVal vrEffDate As Object, ByVal intStockExch As Int16) As DataTable
        Try
            Dim strQuery As String
            strQuery = ""
            ' The two queries differ only in the null-replacement function: IsNull for SQL Server
            ' and nvl for Oracle.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                strQuery = "SELECT SH.Auto,SM.ScriptCode,SM.CompanyName,SH.Price FROM ShareScriptMaster SM left outer join ShareRateHistory SH on  SM.ScriptCode=SH.ScriptCode WHERE  SM.Authorised=1 AND IsNull(SM.Status,0)<>9 AND SH.Authorised=0 AND IsNull(SH.Status,0)<>9 AND SH.EffectiveDate='" & GetDateStringForSQL(CDate(vrEffDate), False) & "' AND SM.StockExchg=" & intStockExch & " ORDER BY SH.Auto"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "SELECT SH.Auto,SM.ScriptCode,SM.CompanyName,SH.Price FROM ShareScriptMaster SM left outer join ShareRateHistory SH on  SM.ScriptCode=SH.ScriptCode WHERE  SM.Authorised=1 AND nvl(SM.Status,0)<>9 AND SH.Authorised=0 AND nvl(SH.Status,0)<>9 AND SH.EffectiveDate='" & GetDateStringForSQL(CDate(vrEffDate), False) & "' AND SM.StockExchg=" & intStockExch & " ORDER BY SH.Auto"
            End If

            GetRateListForEntry = OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateListForEntry", gModuleName, True)
        End Try
    End Function
End Class
