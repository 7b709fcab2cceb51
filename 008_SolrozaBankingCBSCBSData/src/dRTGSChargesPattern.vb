' Manages RTGS charge slabs, each keyed by a FromTime–ToTime range, along with lookups used for
' remittances: payee bank BIC codes, return codes and currency rates. Slab rows are soft-deleted.
' Status 0 marks a live row and Status 9 a deleted one, and GetRecord, CheckRecord and
' DeleteRecord only consider Status 0 rows. CheckRecord counts live slabs that overlap a given
' range, which lets a caller test a new range before InsertUpdateRecord saves it.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient

Public Class dRTGSChargesPattern
    Inherits DataCommon
    Private Const TableName As String = "RTGSChargesPattern"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRTGSChargesPattern"

    Public Function GetRecord() As DataTable
        Try
            GetRecord = OpenDataTable("Select * from RTGSChargesPattern where Status = 0", TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' An empty table skips the sequence step but still goes through UpdateDataTable.
            If dt.Rows.Count <> 0 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    For Each dRow As DataRow In dt.Rows
                        ' On Oracle, every new row in the table gets a fresh Auto from the sequence
                        ' before saving. On other databases, Auto is left as the caller set it.
                        If dRow.RowState = DataRowState.Added Then
                            dRow("Auto") = GetNextSequenceValue("SEQ_RTGSChargesPattern")
                        End If
                    Next
                End If
            End If
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function DeleteRecord(ByVal pFromTime As Integer, ByVal pToTime As Integer) As Integer
        Try
            ' Only a live slab whose FromTime and ToTime both match exactly is marked deleted. The
            ' method returns what ExecuteQuery returns.
            DeleteRecord = ExecuteQuery("update RTGSChargesPattern set Status = 9 where Status = 0 " _
                                        & " and FromTime = " & pFromTime & " and ToTime = " & pToTime & "", True, 180S)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function CheckRecord(ByVal pFromTime As Integer, ByVal pToTime As Integer) As Integer
        Try
            ' Two ranges overlap when each starts before the other ends. Against an existing
            ' 900–1100 slab, a new 1000–1200 is counted, since 900<1200 and 1000<1100. A new
            ' 1100–1300 is not counted, since 1100<1100 fails, so ranges that only touch are
            ' allowed.
            CheckRecord = ExecuteScalar("select count(*) from RTGSChargesPattern  where Status = 0 and (FromTime < " & pToTime & " and " _
                                        & pFromTime & " < ToTime)", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckRecord", gModuleName, True)
        End Try
    End Function
   
    '-------------------------------------------------------------------
    ' Function gets Records for the BIC Payee's Bank Code from FPayeeBank 
    '-------------------------------------------------------------------
    Public Function GetBICPayeeBankList()
        Try
            ' Only payee banks with AuthoInd = 0 are listed.
            GetBICPayeeBankList = OpenDataTable("Select BICCode,Name,Address from FPayeeBank where AuthoInd=0", "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBICPayeeBankList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Like GetBICPayeeBankList, this is declared without As, so it returns Object and callers must
    ''' cast it to DataTable.
    ''' </summary>
    Public Function GetRemittanceTypeList()
        Try
            GetRemittanceTypeList = OpenDataTable("Select RReturnCode,Description from FRReturnmaster", "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRemittanceTypeList", gModuleName, True)
        End Try
    End Function

    Public Function GetCurrencyRateAndAmount(ByVal pBuyAcCurrency As String, ByVal pSellAcCurrency As String, ByVal pType As Integer, ByRef pBuyingRate As Double, ByRef pSellingRate As Double) As Boolean
        Dim rs As New DataTable
        Try

            Dim sSQL As String
            ' pType 1 reads the plain rates. Any other value reads the transfer rates, aliased to
            ' the same column names so the code below reads one pair of names.
            If pType = 1 Then
                sSQL = "SELECT b.BuyingRate,s.SellingRate  FROM currency b "
            Else
                sSQL = "SELECT b.TransferBuyingRate as BuyingRate,s.TransferSellingRate as SellingRate FROM currency b "
            End If

            ' Joining Currency to itself gives one row with the buy currency's buying rate and the
            ' sell currency's selling rate. If either code is missing, no row comes back, the
            ' method returns False, and the ByRef rates are left unchanged.
            sSQL = sSQL & " cross join Currency s  where b.code='" & String.Concat(pBuyAcCurrency, "").Replace("'", "''") & "' " _
                & " and s.code='" & String.Concat(pSellAcCurrency, "").Replace("'", "''") & "'"

            rs = OpenDataTable(sSQL, "Currency", True)
            If rs IsNot Nothing AndAlso rs.Rows.Count > 0 Then
                ' A non-numeric value, including DBNull, is stored as 0.
                pBuyingRate = IIf(Not IsNumeric(rs.Rows(0)("BuyingRate")), 0, rs.Rows(0)("BuyingRate"))
                pSellingRate = IIf(Not IsNumeric(rs.Rows(0)("SellingRate")), 0, rs.Rows(0)("SellingRate"))
                GetCurrencyRateAndAmount = True
            Else
                GetCurrencyRateAndAmount = False
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCurrencyRateAndAmount", gModuleName, True)
        Finally
            ' The Finally block clears and disposes the result table whether the lookup succeeded
            ' or threw.
            If rs IsNot Nothing Then
                rs.Rows.Clear()
                rs.Dispose()
                rs = Nothing
            End If
        End Try
    End Function
End Class
