' Reads and saves vault transactions, whose Auto number is unique only within a branch and
' transaction date. InsertUpdateRecord asks GetNextVaultTrnAuto for the first free number of each
' branch and date pair, lets NextNumberInSave count on from it within one save, and then has
' UpdateDataTable write the table. GetNextVaultTrnAuto keeps numbers inside a band tied to the
' branch code from GetINIBranchCode, while 9999 uses a single low band. Rows can also be found by
' DailyAuto or by ScrollId and date.
Imports Solroza.Banking.CBS.Enums

Public Class dVaultTransactions
    Inherits DataCommon

#Region "Class Level Variables & Constants"

    Private Const TableName As String = "VaultTransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVaultTransactions"

#End Region

    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchId As Integer) As DataTable
        Try
            ' All three keys are needed, because the same Auto recurs on other dates and at other
            ' branches.
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & pAutoNo & " AND TrnDate='" & GetDateStringForSQL(pTrnDate) & "' AND BranchCode=" & pBranchId
            GetRecord = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordByDailyAuto(ByVal pDailyAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchId As Integer) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE DailyAuto=" & pDailyAutoNo & " AND Trndate='" & GetDateStringForSQL(pTrnDate) & "' AND BranchCode=" & pBranchId
            GetRecordByDailyAuto = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bResult As Boolean
        Dim dicNextAuto As New System.Collections.Generic.Dictionary(Of String, Integer)
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' Auto is looked up from the saved rows of that row's branch and date for the first
                    ' new row of each branch and day, and counted on for further new rows of that pair,
                    ' so numbering starts again for each branch and day.
                    Dim sKey As String = CInt(dr("BranchCode")) & "|" & GetDateStringForSQL(CDate(dr("TrnDate")))
                    ' The lambda reads the row's own branch and date, so the lookup covers the
                    ' same pair that sKey names.
                    dr("Auto") = NextNumberInSave(dicNextAuto, sKey, Function() GetNextVaultTrnAuto(CInt(dr("BranchCode")), CDate(dr("TrnDate"))))
                End If
            Next
            bResult = UpdateDataTable(dt)
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetNextVaultTrnAuto(ByVal pBranchId As Integer, ByVal pTrnDate As Date) As Integer
        Dim iNextNo As Integer
        Dim objNo As Object
        Dim iID As Integer
        Dim SqlAdd As String
        Dim sSql As String
        Try
            ' The band comes from GetINIBranchCode and not from pBranchId, which only filters the
            ' rows searched.
            iID = GetINIBranchCode()
            If iID <> 9999 Then
                ' The branch code is joined as text, so branch 12 gives the range 1200001 to
                ' 1299999, which allows up to 99999 numbers per branch and day.
                SqlAdd = " AND Auto BETWEEN " & iID & "00001 and " & iID & "99999"
            Else
                SqlAdd = " AND Auto < 100100000"
            End If
            sSql = "SELECT MAX(Auto) + 1 AS NewValue FROM VaultTransactions WHERE BranchCode = " & pBranchId & " AND TrnDate = '" & GetDateStringForSQL(pTrnDate) & "'"
            sSql += SqlAdd
            objNo = ExecuteScalar(sSql)
            ' When no row falls in the band the result is NULL, and numbering starts at the band's
            ' first value. Branch 12 gives 12 * 100000 + 1 = 1200001, which matches the lower
            ' bound above, and 9999 starts at 1.
            If IsDBNull(objNo) Then
                'If No data in Database then enter first no
                If iID <> 9999 Then
                    iNextNo = CInt(iID * 100000.0 + 1)
                Else
                    iNextNo = 1
                End If
            Else
                'Return next no
                iNextNo = CInt(objNo)
            End If
            GetNextVaultTrnAuto = iNextNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextVaultTrnAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other lookups this one has no branch filter, so rows from every branch with that
    ''' ScrollId and date are returned.
    ''' </summary>
    Public Function GetRecordByScrollId(ByVal pScrollID As Integer, ByVal pTrnDate As Date) As DataTable
        Dim sQuery As String
        Try
            sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE ScrollId=" & pScrollID & " AND Trndate='" & GetDateStringForSQL(pTrnDate) & "'"
            GetRecordByScrollId = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function

End Class
