' Reads and saves subsidy scheme records in the SubsidySchemes table, and looks up related account
' types, TDS rate patterns and account names. Each method builds SQL text, passes it to the
' inherited OpenDataTable or UpdateDataTable, and returns the resulting table or value. Errors are
' rethrown through LANVOVEXError, tagged with the method name and gModuleName. GetAutoNo supplies
' the next code for a new scheme before InsertUpdateRecord saves it.
Imports Solroza.Banking.CBS.Enums

Public Class dSubsidyScheme
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSubsidyScheme"

    Const TableName As String = "SubsidySchemes"

    Public Function GetList() As DataTable

        Try
            Dim sSql As String
            ' Both SQL branches return StartDate and EndDate as dd/mm/yyyy text, so callers get
            ' the same format on either database. The left joins keep schemes that have no
            ' matching account type or pattern; AccountType and RatePattern are then null.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                sSql = " SELECT S.Code, S.SchemeName, S.Nature, S.Percentage, S.MaxAmount, convert(char(10),S.StartDate,103) as StartDate, convert(char(10),S.EndDate,103) as EndDate, S.GLReceivable, S.GLContra, S.GLSuspense, S.RefAcType,  S.FDIntRate, S.RatePattern as RatePatternID, A.AccountName as AccountType, P.Description as RatePattern  FROM         SubsidySchemes AS S LEFT OUTER JOIN  AccountType AS A ON S.RefAcType = A.Code LEFT OUTER JOIN  PatternMaster AS P ON S.RatePattern = P.Code"
            Else
                sSql = " SELECT S.Code, S.SchemeName, S.Nature, S.Percentage, S.MaxAmount, to_char(S.StartDate,'dd/mm/yyyy') as StartDate, to_char(S.EndDate,'dd/mm/yyyy') as EndDate, S.GLReceivable, S.GLContra, S.GLSuspense, S.RefAcType,  S.FDIntRate, S.RatePattern as RatePatternID, A.AccountName as AccountType, P.Description as RatePattern  FROM         SubsidySchemes  S LEFT OUTER JOIN  AccountType  A ON S.RefAcType = A.Code LEFT OUTER JOIN  PatternMaster  P ON S.RatePattern = P.Code"

            End If

            Return OpenDataTable(sSql, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName, True)
        End Try

    End Function
    Public Function GetACType() As DataTable
        Try
            Dim sSql As String

            sSql = "select Code,Accountname from AccountType where BaseType=6 and SchemeNature='F' "

            Return OpenDataTable(sSql, "AccountType", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetACType", gModuleName, True)
        End Try

    End Function
    Public Function GetTDRate() As DataTable
        Try
            Dim sSql As String

            ' Only TDS pattern rows with a matching patternmaster code are returned, because of
            ' the inner join on TDSno.
            sSql = "select p.code,p.description,TDSrate,createdate,startingdate,endingdate,minrate,maxrate, remarks, pl.TDSno, pl.operator " & _
            " from TDSRatePattern  pl, patternmaster p " & _
            " where p.code = pl.TDSno"

            Return OpenDataTable(sSql, "patternmaster", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetTDRate", gModuleName, True)
        End Try


    End Function
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String

            ' A query passed in sQuery replaces the built one completely, so pAuto is then
            ' ignored.
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) + " where  code = " & pAuto
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try


    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sSql As String = ""
            Dim rs As New DataTable

            ' An empty table gives 0+1 = 1; if the highest code is 7, this returns 8.
            sSql = " select " & GetIsNullForSQL() & "(max(code),0)+1 as code from SubsidySchemes "
            rs = OpenDataTable(sSql, TableName, True)
            ' Val turns a non-numeric value into 0 rather than throwing, and CInt then narrows the
            ' result to Integer.
            Return CInt(Val(rs.Rows(0).Item("code")))
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetOnlyAccName(ByVal dblAcNo As Double) As String
        Dim rs As New DataTable
        Try

            Dim sSql As String
            sSql = "select name from accounts where acno=" & dblAcNo & " And " & _
                   " actype = 1"
            rs = OpenDataTable(sSql, "accounts", True)
            ' With no matching row the name is an empty string, not an error; with several
            ' matching rows only the first row's name is returned.
            If rs.Rows.Count <> 0 Then
                Return rs.Rows(0).Item("Name").ToString
            Else
                Return ""
            End If
        Catch Ex As Exception
            rs = Nothing
            Throw LANVOVEXError(Ex, "GetOnlyAcName", gModuleName, True)
        End Try

    End Function



End Class
