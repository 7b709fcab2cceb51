' Maintains currency rate patterns, which are named sets of buy and sell variances per currency,
' stored in FCurrencyRatePattern with a snapshot history in FHCurrencyRatePattern. The reader
' joins every currency that has a rate parameter to the chosen pattern, so missing variances show
' as zero. The updater parses a delimited string, copies the pattern's current rows into history,
' then edits or adds one row per currency. It saves the main table before the history inside a
' transaction scope. The dtMain and dtHistory fields hold the tables of the latest update call.
Imports System.Transactions

Public Class dMoneyExRatePattern
    Inherits DataCommon

    Private Const gModuleName As String = "Currency Rate Pattern"
    Private TableName As String = "FCurrencyRatePattern"
    Private Const HisTableName As String = "FHCurrencyRatePattern"
    Private dtMain As DataTable
    Private dtHistory As DataTable

    Public Function GetCurrencyRatePattern(ByVal pCode As Integer) As DataTable
        Try
            Dim sSql As String
            ' GetIsNullForSQL supplies the null-replacement function placed before each
            ' parenthesised pair. The inner join keeps only currencies with a rate parameter row.
            ' Putting the pattern code in the left join condition, rather than in a WHERE clause,
            ' keeps currencies absent from the pattern, which come back with zero variances and an
            ' empty Name.
            sSql = "SELECT " & GetIsNullForSQL() & "(r.BuyingRate,0) as BuyingRate," & GetIsNullForSQL() & _
            "(r.SellingRate,0) as SellingRate, " & GetIsNullForSQL() & "(r.MinRate,0) as MinRate," & GetIsNullForSQL() & _
            "(r.MaxRate,0) as MaxRate,  " & GetIsNullForSQL() & "(c.Name,'') as Name,cm.Code as Currency,r.LastUpdateDate,  " & _
            GetIsNullForSQL() & "(c.BuyVariancePlus,0) as BuyVariancePlus," & GetIsNullForSQL() & _
            "(c.BuyVarianceMinus,0) as BuyVarianceMinus,   " & GetIsNullForSQL() & "(c.SellVariancePlus,0) as SellVariancePlus," & _
            GetIsNullForSQL() & "(c.SellVarianceMinus,0) as SellVarianceMinus  FROM Currency cm  " & _
            " inner join FCurrencyRateParameter r on r.Code = cm.Code" & _
            " left outer join FCurrencyRatePattern c on cm.Code = c.CurrencyCode " & _
            " and c.Code = " & pCode & ""
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCurrencyRatePattern", gModuleName, True)
        End Try
    End Function

    Public Function UpdateCurrencyRatePattern(ByVal pCode As Integer, ByVal pName As String, ByVal pData As String, _
    ByRef pErrorMessage As String, ByVal Terminalid As Integer, ByVal BranchCode As Integer, ByVal OprUserId As Integer, ByVal OprRunDate As Date, ByVal AuthoInd As Integer) As Boolean
        Try
            Dim Ro As DataRow
            Dim ICode As Integer = 0
            Dim PKey(0) As DataColumn
            Dim FindKey(0) As Object
            Dim i As Integer
            Dim nTmpSrNo As Object
            Dim pTime As TimeSpan

            ' Records are separated by | and fields by ^, currency code first, e.g.
            ' 1^0.5^0.5^0.25^0.25|2^1^1^0.5^0.5. Empty records are dropped, so an input made only
            ' of separators yields no records and the no-data message.
            Dim pRateRecords() As String = pData.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            If pRateRecords.Length = 0 OrElse pData.Trim = "" Then
                pErrorMessage = "No Data Found"
                Return False
            End If

            Dim Transtype As TransactionScopeOption
            ' Only a TransactionScope setting of exactly 1 enlists the work in an ambient
            ' transaction; any other value suppresses it, so the saves below are then not rolled
            ' back together.
            If (System.Configuration.ConfigurationManager.AppSettings.Get("TransactionScope") = "1") Then
                Transtype = TransactionScopeOption.Required
            Else
                Transtype = TransactionScopeOption.Suppress
            End If
            Dim tOptions As New System.Transactions.TransactionOptions
            tOptions.IsolationLevel = Transactions.IsolationLevel.ReadCommitted
            tOptions.Timeout = pTime

            Using scope As New TransactionScope(Transtype, tOptions)

                Dim sSql As String
                sSql = "Select * from " & TableName & " where Code = " & pCode & ""

                dtMain = OpenDataTable(sSql, TableName, True)
                ' Keying the loaded rows by CurrencyCode lets Rows.Find match each incoming record
                ' to its existing row.
                PKey(0) = dtMain.Columns("CurrencyCode")
                dtMain.PrimaryKey = PKey

                ' A code of 0 requests a new pattern numbered one past the highest existing code,
                ' e.g. a maximum of 7 gives 8 and an empty table gives 1.
                If pCode = 0 Then
                    sSql = "select " & GetIsNullForSQL() & "(max(Code),0) + 1 from FCurrencyRatePattern"
                    pCode = CInt(ExecuteScalar(sSql, True))
                End If

                ICode = dtMain.Rows.Count

                ' The 1 = 2 condition returns no rows, only the history table's columns, ready to
                ' receive the snapshot.
                sSql = "Select * from FHCurrencyRatePattern where 1 = 2 "
                dtHistory = OpenDataTable(sSql, HisTableName, True)

                sSql = "Select max(SrNo) from FHCurrencyRatePattern"
                nTmpSrNo = ExecuteScalar(sSql, True)
                ' An empty history table yields a non-numeric result, treated as 0, so the first
                ' SrNo is 1; every snapshot row written by this call shares this one SrNo.
                nTmpSrNo = IIf(Not IsNumeric(nTmpSrNo), 0, nTmpSrNo) + 1

                ' Copies each existing row into history before any edit, matching columns by name,
                ' skipping SrNo and ignoring history columns the main table lacks; TrnDate is set
                ' to the operator's run date.
                For i = 0 To dtMain.Rows.Count - 1
                    Ro = dtHistory.NewRow()
                    For Each col As DataColumn In dtHistory.Columns
                        If col.ColumnName.ToString.ToUpper <> "SRNO" Then
                            If dtMain.Columns.Contains(col.ColumnName.ToString) Then
                                Ro(col.ColumnName.ToString) = dtMain.Rows(i)(col.ColumnName.ToString)
                            End If
                        End If
                    Next
                    Ro("TrnDate") = OprRunDate
                    Ro("SrNo") = nTmpSrNo
                    dtHistory.Rows.Add(Ro)
                Next

                Dim sCode() As String

                ' Each record needs at least five fields. Fewer throws, and the error is
                ' rethrown through LANVOVEXError.
                For i = 0 To pRateRecords.Length - 1
                    sCode = pRateRecords(i).Split("^")

                    ' A record whose currency is already in the pattern updates that row in place;
                    ' otherwise a new row is added. Currencies left out of pData keep their stored
                    ' values.
                    FindKey(0) = sCode(0)
                    Ro = dtMain.Rows.Find(FindKey)
                    If Not Ro Is Nothing Then
                        Ro.BeginEdit()
                        Ro("LastUpdateDate") = System.DateTime.Now
                        Ro("Code") = pCode
                        Ro("Name") = pName
                        Ro("CurrencyCode") = sCode(0)
                        Ro("BuyVariancePlus") = sCode(1)
                        Ro("BuyVarianceMinus") = sCode(2)
                        Ro("SellVariancePlus") = sCode(3)
                        Ro("SellVarianceMinus") = sCode(4)
                        Ro("TerminalId") = Terminalid
                        Ro("OprUserId") = OprUserId
                        Ro("OprRundate") = OprRunDate
                        Ro("AuthoInd") = AuthoInd
                        Ro.EndEdit()
                    Else
                        '' row not found 
                        Ro = dtMain.NewRow()
                        Ro("Code") = pCode
                        Ro("Name") = pName
                        Ro("LastUpdateDate") = System.DateTime.Now
                        Ro("CurrencyCode") = sCode(0)

                        Ro("BuyVariancePlus") = sCode(1)
                        Ro("BuyVarianceMinus") = sCode(2)
                        Ro("SellVariancePlus") = sCode(3)
                        Ro("SellVarianceMinus") = sCode(4)
                        Ro("TerminalId") = Terminalid
                        Ro("OprUserId") = OprUserId
                        Ro("OprRundate") = OprRunDate
                        Ro("AuthoInd") = AuthoInd
                        dtMain.Rows.Add(Ro)
                    End If
                Next

                ' The main table is saved first, and history is saved only when there were
                ' existing rows. Leaving the scope before Complete after either failed save ends
                ' it without committing, which discards the main save only when the scope is
                ' Required.
                If UpdateDataTable(dtMain) Then
                    If dtHistory.Rows.Count > 0 Then
                        If Not UpdateDataTable(dtHistory) Then
                            cnClose()
                            Return False
                        End If
                    End If
                    scope.Complete()
                    Return True
                End If
            End Using
            Return False

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateCurrencyRatePattern", gModuleName, True)
        End Try
    End Function

End Class
