' Reads and saves the per-account-type, per-currency control settings held in FDODControl:
' margins, interest-rate bounds, instalment rules and the premature rate. It also supplies the
' currency and account-type lookups used to choose those keys. Every read builds SQL text and
' passes it to the inherited OpenDataTable, and every failure is rethrown through LANVOVEXError
' with the method name. A table read by GetRecord and then edited is written back through
' InsertUpdateRecord, which passes it unchanged to UpdateDataTable.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dTDODCCOntrol
	Inherits DataCommon
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDODCControl"
	
	Private Const TableName As String = "FDODControl"
	
	Public Function GetCurrency() As DataTable
		Try
			
			Dim sSQL As String
			sSQL = "select code,shortname from Currency"
			GetCurrency = OpenDataTable(sSQL, "Currency", True)
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetCurrency", gModuleName, True)
		End Try
	End Function
	
	Public Function GetACType(ByVal Code As String) As DataTable
        Try
            ' Only account types with BaseType 4 or 5 are offered. Both sides are upper-cased, so
            ' the match ignores case ("usd" matches "USD"). Single quotes are doubled so the code
            ' stays inside the SQL literal.
            Dim sSQL As String = "select Code,Alphacode from AccountType where (BaseType=5 or basetype=4) and UPPER(currencycode)='" & Code.ToUpper.Replace("'", "''") & "' "
            GetACType = OpenDataTable(sSQL, "AccountType", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetACType", gModuleName, True)
        End Try
    End Function
	
	Public Function GetBaseType(ByVal dblAcNo As Double) As Integer
        Dim rs As New DataTable
        Try
            ' The numeric code is concatenated directly, so no quoting is needed.
            Dim sSQL As String = "select BaseType from AccountType where code=" & dblAcNo
            rs = OpenDataTable(sSQL, "AccountType", True)
            ' If the code has no AccountType row, 0 is returned instead of an error, so callers
            ' cannot tell an unknown code from a stored base type of 0.
            If rs.Rows.Count <> 0 Then
                GetBaseType = rs.Rows(0).Item("BaseType")
            Else
                GetBaseType = 0
            End If
        Catch ex As Exception
            rs = Nothing
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName, True)
        End Try
    End Function
	
	Public Function GetRecord(ByVal ACType As Integer, ByVal Currencycode As String, Optional ByRef sQuery As Object = Nothing) As DataTable
		Try
			
			Dim sSQL As String
			' When the caller passes sQuery, that text replaces the built query completely, and
			' ACType and Currencycode are ignored.
			If IsNothing(sQuery) Then
				' The parameter is upper-cased here as well, so it matches in any case.
				sSQL = "SELECT     AcType,CurrencyCode, Margin, BaseIntRate, MinIntRate, MaxIntRate, MinMargin, MaxMargin, ODOnOtherFD, " & "ODOnGovtSecurity, NoOfInstallments,  NextInstAfterMonths, InstType, FinalAdjustment, PrematureIntRate, " & "InstDateAsMatDate  FROM FDODControl where AcType=" & ACType & " and UPPER(CurrencyCode)='" & Replace(UCase(Currencycode), "'", "''") & "'"
			Else
				sSQL = sQuery
			End If
			GetRecord = OpenDataTable(sSQL, TableName, True)
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			' Whether rows are inserted or updated depends on each row's RowState, which
			' UpdateDataTable receives as it stands.
			InsertUpdateRecord = UpdateDataTable(rs, True)
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	
	Public Function GetList() As DataTable
		Try
			
			Dim SSQL As String
			' There are two variants because Oracle rejects AS before a table alias while SQL
			' Server accepts it. The LEFT OUTER JOIN keeps control rows whose AcType has no
			' AccountType entry, and AlphaCode comes back null for them.
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				SSQL = " SELECT     FDOD.AcType,FDOD.CurrencyCode, FDOD.Margin, FDOD.BaseIntRate, FDOD.MinIntRate, FDOD.MaxIntRate, FDOD.MinMargin, " & "FDOD.MaxMargin, FDOD.ODOnOtherFD, " & " FDOD.ODOnGovtSecurity, FDOD.NoOfInstallments, FDOD.NextInstAfterMonths, FDOD.InstType, FDOD.FinalAdjustment, FDOD.PrematureIntRate, " & " FDOD.InstDateAsMatDate, AT.AlphaCode " & " FROM         FDODControl  FDOD LEFT OUTER JOIN " & " AccountType  AT ON FDOD.AcType = AT.Code"
			ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
				SSQL = " SELECT     FDOD.AcType,FDOD.CurrencyCode, FDOD.Margin, FDOD.BaseIntRate, FDOD.MinIntRate, FDOD.MaxIntRate, FDOD.MinMargin, " & "FDOD.MaxMargin, FDOD.ODOnOtherFD, " & " FDOD.ODOnGovtSecurity, FDOD.NoOfInstallments, FDOD.NextInstAfterMonths, FDOD.InstType, FDOD.FinalAdjustment, FDOD.PrematureIntRate, " & " FDOD.InstDateAsMatDate, AT.AlphaCode " & " FROM         FDODControl AS FDOD LEFT OUTER JOIN " & " AccountType AS AT ON FDOD.AcType = AT.Code"
			End If
			GetList = OpenDataTable(SSQL, TableName, True)
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetList", gModuleName, True)
		End Try
	End Function
End Class
