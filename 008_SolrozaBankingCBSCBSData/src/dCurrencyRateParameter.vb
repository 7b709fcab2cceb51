' Maintains per-currency buying, selling, minimum and maximum rates in FCurrencyRateParameter,
' with history copies in FHCurrencyRateParameter. UpdateCurrencyRate loads the whole rate table
' and snapshots it into history rows that share one SrNo. It then applies the new values and saves
' the main table before history inside one transaction scope. ValidateRate checks a proposed rate
' against the stored band.
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums


Public Class dCurrencyRateParameter
    Inherits DataCommon

    Const gModuleName As String = "Currency Rate Master"
    Dim TableName As String = "FCurrencyRateParameter"
    Const HisTableName As String = "FHCurrencyRateParameter"
    Dim dtMain As DataTable
    Dim dtHistory As DataTable

    Public Function GetCurrencyRate(Optional ByVal pTrnDate As Object = Nothing) As DataTable
        Try
            Dim sql As String

            ' The left outer join starts from Currency, so a currency with no rate row still
            ' appears, with a null date and each rate shown as 0.
            sql = "SELECT cm.Code as Currency,LastUpdateDate,  " & _
                         GetIsNullForSQL() & "(c.BuyingRate,0) as BuyingRate," & GetIsNullForSQL() & "(c.SellingRate,0) as SellingRate,   " & _
                         GetIsNullForSQL() & "(c.MinRate,0) as MinRate," & GetIsNullForSQL() & "(c.MaxRate,0) as MaxRate     FROM Currency cm" & _
                         "   left outer join FCurrencyRateParameter c on cm.Code = c.Code"
            GetCurrencyRate = OpenDataTable(sql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyRate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pData holds rows split by | and fields split by ^, in the order Code, BuyingRate,
    ''' SellingRate, MinRate, MaxRate; for example USD^82.1^82.9^80^85|EUR^90^91^88^93 updates or
    ''' adds two codes.
    ''' </summary>
    Public Function UpdateCurrencyRate(ByVal pData As String, ByRef pErrorMessage As String, ByVal Terminalid As Integer, ByVal BranchCode As Integer, ByVal OprUserId As Integer, ByVal OprRunDate As Date, ByVal AuthoInd As Integer) As Boolean
        Dim rows As Integer = 0
        Dim pk(0) As DataColumn
        Dim pkey(0) As Object
        Dim tsTimeout As TimeSpan

        Dim pVal() As String
        Dim pRowVal() As String

        Try
            Dim SQL As String
            Dim dr As DataRow
            Dim scp As System.Transactions.TransactionScopeOption

            Dim SrNo As Object
            pVal = pData.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)

            If pVal.Length = 0 OrElse pData.Trim = "" Then
                pErrorMessage = "No Data Found"
                Return False
            End If

            ' When the TransactionScope setting is 1 the database work joins an ambient
            ' transaction; otherwise the scope is suppressed and each save stands on its own.
            If System.Configuration.ConfigurationManager.AppSettings.Get("TransactionScope") = "1" Then
                scp = System.Transactions.TransactionScopeOption.Required
            Else
                scp = System.Transactions.TransactionScopeOption.Suppress
            End If

            Dim objTrasnOption As New System.Transactions.TransactionOptions
            Dim objTrasnScope As System.Transactions.TransactionScope

            With objTrasnOption
                .IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted
                .Timeout = tsTimeout
            End With
            objTrasnScope = New System.Transactions.TransactionScope(scp, objTrasnOption)

            Using objTrasnScope
                SQL = "Select * from " & TableName
                dtMain = OpenDataTable(SQL, TableName, True)
                ' Code becomes the primary key so that Rows.Find below can match each incoming
                ' code to an existing row.
                pk(0) = dtMain.Columns("Code")
                dtMain.PrimaryKey = pk
                rows = dtMain.Rows.Count

                ' The always-false condition returns no rows, but it gives the history table its
                ' columns for NewRow.
                SQL = "Select * from FHCurrencyRateParameter where 1 = 2 "
                dtHistory = OpenDataTable(SQL, HisTableName, True)

                SQL = "Select max(SrNo) from FHCurrencyRateParameter"
                SrNo = ExecuteScalar(SQL, True)
                ' A missing or non-numeric maximum, as in an empty history table, counts as 0, so
                ' the first batch gets SrNo 1; after a maximum of 7 this batch gets 8.
                SrNo = IIf(IsNumeric(SrNo) = False, 0, SrNo) + 1

                ' The snapshot is taken before any edits, so history keeps the old rates, with one
                ' row per existing code stamped with the run date.
                For i = 0 To dtMain.Rows.Count - 1
                    dr = dtHistory.NewRow
                    For Each dc As DataColumn In dtHistory.Columns
                        If dc.ColumnName.ToString.ToUpper <> "SRNO" Then
                            If dtMain.Columns.Contains(dc.ColumnName.ToString) Then
                                dr(dc.ColumnName.ToString) = dtMain.Rows(i)(dc.ColumnName.ToString)
                            End If
                        End If
                    Next
                    dr("TrnDate") = OprRunDate
                    dr("SrNo") = SrNo
                    dtHistory.Rows.Add(dr)
                Next

                For i = 0 To pVal.Length - 1
                    ' A row with fewer than five ^ fields makes the index reads below fail, and
                    ' the exception is rethrown through LANVOVEXError.
                    pRowVal = pVal(i).Split("^")
                    pkey(0) = pRowVal(0)
                    dr = dtMain.Rows.Find(pkey)
                    If Not dr Is Nothing Then
                        dr.BeginEdit()
                        ' LastUpdateDate takes the machine clock, while OprRundate takes the run
                        ' date passed in.
                        dr("LastUpdateDate") = Date.Now
                        dr("Code") = pRowVal(0)
                        dr("BuyingRate") = pRowVal(1)
                        dr("SellingRate") = pRowVal(2)
                        dr("MinRate") = pRowVal(3)
                        dr("MaxRate") = pRowVal(4)

                        dr("TerminalId") = Terminalid
                        dr("OprUserId") = OprUserId
                        dr("OprRundate") = OprRunDate
                        dr("AuthoInd") = AuthoInd
                        dr.EndEdit()
                    Else
                        dr = dtMain.NewRow
                        dr("LastUpdateDate") = Date.Now
                        dr("Code") = pRowVal(0)
                        dr("BuyingRate") = pRowVal(1)
                        dr("SellingRate") = pRowVal(2)
                        dr("MinRate") = pRowVal(3)
                        dr("MaxRate") = pRowVal(4)

                        dr("TerminalId") = Terminalid
                        dr("OprUserId") = OprUserId
                        dr("OprRundate") = OprRunDate
                        dr("AuthoInd") = AuthoInd
                        dtMain.Rows.Add(dr)
                    End If
                Next

                ' The main table is saved before history. If the history save fails, the method
                ' returns False without calling Complete, so a Required scope is disposed
                ' uncommitted.
                If UpdateDataTable(dtMain) Then
                    If dtHistory.Rows.Count > 0 Then
                        If Not UpdateDataTable(dtHistory) Then
                            If Not objTrasnScope Is Nothing Then
                                cnClose()
                            End If
                            Return False
                        End If
                    End If
                    If Not objTrasnScope Is Nothing Then
                        objTrasnScope.Complete()
                    End If
                    Return True
                Else
                    Return False
                End If
            End Using
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCurrencyRate", gModuleName, True)
        End Try
    End Function

    Public Function ValidateRate(ByVal pCurrencyCode As String, ByVal pRate As Double) As Boolean
        Try
            ' The rate is written with invariant culture, so the SQL always gets a dot as the
            ' decimal separator. BETWEEN includes both limits: with MinRate 80 and MaxRate 85,
            ' both 80 and 85 pass.
            Dim sql As String = "SELECT " & GetIsNullForSQL() & "(CODE,'') AS Code  FROM fcurrencyrateparameter " & _
                                  " where Code = '" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' AND " & pRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " BETWEEN MINRATE AND MaxRate"
            Dim res As Object = ExecuteScalar(sql, True)

            ' A code with no parameter row, or a rate outside its band, yields no value and
            ' therefore False.
            If Not res Is Nothing AndAlso res.ToString.Trim <> "" Then
                ValidateRate = True
            Else
                ValidateRate = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateRate", gModuleName, True)
        End Try
    End Function
End Class
