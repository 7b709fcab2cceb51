' Summarises DailyTransactions rows that are authorised, have a Status of 0 or null, have
' vouchertakenfrom 999 and have Type 3, 21 or 26, returning one row per AcType. Each row holds
' credit and debit voucher counts and amount totals. The single method optionally narrows the
' query to one branch and picks an Oracle or non-Oracle SQL dialect from DBType. It then passes
' the text to OpenDataTable and rethrows any failure through LANVOVEXError.
Partial Public Class dBranchDayEnd
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    ''' <summary>
    ''' Passing Nothing covers all branches; any other value must convert to Decimal, or the
    ''' conversion throws and is rewrapped below.
    ''' </summary>
    Public Function GetTodaysIntVchRs(Optional ByVal pBrCode As Object = Nothing) As DataTable
        Try
            Dim xCriteria As String
            Dim xSubCriteria As String = ""
            ' With no branch, both filters stay empty, so each AcType group and its subqueries
            ' span every branch.
            If IsNothing(pBrCode) Then
                xCriteria = ""
            Else
                ' Invariant culture on both the conversion and the formatting keeps the separator
                ' a period, e.g. "12" becomes " and dt.BranchCode = 12" under any server locale.
                Dim xBrCode As Decimal = Convert.ToDecimal(pBrCode, System.Globalization.CultureInfo.InvariantCulture)
                xCriteria = " and dt.BranchCode = " & xBrCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' The correlated subqueries need their own branch filter; without it their counts
                ' and sums would include that AcType from every branch while the outer groups
                ' cover one.
                xSubCriteria = " and d.BranchCode = " & xBrCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
            Dim strSQLCom As String
            If DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Rows with crdr below 4 count as credit and rows above 3 as debit. The outer
                ' filter admits AcType above 1, but the subqueries require above 2, so an AcType 2
                ' group appears with zero counts and totals.
                strSQLCom = "Select dt.AcType," _
                & "(Select nvl(count(*),0) from DailyTransactions d" _
                & " Where d.crdr<4 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as Crintvch," _
                & "(Select nvl(sum(amount),0) from DailyTransactions d" _
                & " Where d.crdr<4 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as crinttot," _
                & "(Select nvl(count(*),0) from DailyTransactions d" _
                & " Where d.crdr>3 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as drintvch," _
                & "(Select nvl(sum(amount),0) from DailyTransactions d" _
                & " Where d.crdr>3 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as drinttot" _
                & " from DailyTransactions Dt where nvl(dt.Status,0)=0 and (dt.Type=3 or dt.Type=21 or dt.Type=26) and dt.authorised=1 and AcType>1 and dt.vouchertakenfrom=999 " & xCriteria & " group by dt.AcType"
            Else
                ' Same query as the Oracle text, with IsNull in place of nvl.
                strSQLCom = "Select dt.AcType," _
                & "(Select isnull(count(*),0) from DailyTransactions d" _
                & " Where d.crdr<4 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as Crintvch, " _
                & "(Select isnull(sum(amount),0) from DailyTransactions d" _
                & " Where d.crdr<4 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as crinttot," _
                & "(Select isnull(count(*),0) from DailyTransactions d" _
                & " Where d.crdr>3 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as drintvch," _
                & "(Select isnull(sum(amount),0) from DailyTransactions d" _
                & " Where d.crdr>3 And Dt.AcType=d.AcType" & xSubCriteria & " and" _
                & " d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and (d.Type=3 or d.Type=21 or d.Type=26) and d.authorised=1 and d.AcType>2) as drinttot" _
                & " from DailyTransactions Dt where IsNull(dt.Status,0)=0 and (dt.Type=3 or dt.Type=21 or dt.Type=26) and dt.authorised=1 and AcType>1 and dt.vouchertakenfrom=999 " & xCriteria & " group by dt.AcType"
            End If

            Return OpenDataTable(strSQLCom, TableName, True)
        Catch ex As Exception
            ' Any failure, including the branch conversion, surfaces as the exception built by
            ' LANVOVEXError, tagged with this method's name and gModuleName.
            Throw LANVOVEXError(ex, "GetTodaysIntVchRs", gModuleName, True)
        End Try

    End Function
End Class
