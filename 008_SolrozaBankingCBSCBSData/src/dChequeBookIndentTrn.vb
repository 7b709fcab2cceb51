' Reads and writes cheque-book and stationery indent data for a branch, building SQL text directly
' and passing it to the inherited DataCommon helpers. GetDataToCreateIndent joins a branch to its
' indent parameters and works out how much stock is still available. MarkIndentStockReceived and
' IsIndentAlreadyExists use that data and the indent table. Both first check the IBS product
' integration row, and they touch the database only when that row exists and IsLive is set. Every
' method reports a failure by throwing the result of LANVOVEXError with its own method name.
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dChequeBookIndentTrn
    Inherits DataCommon
    ''' <summary>
    ''' Table name passed to the select-query builder and to OpenDataTable.
    ''' </summary>
    Const TableName As String = "ChequeBookIndentTrn"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookIndentTrn"

    ''' <summary>
    ''' Returns the rows whose Auto column equals pAuto, using the standard select for the table; an
    ''' unknown value gives an empty table.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Integer) As DataTable
        Try
            Dim gSQLString As String = dbHelper.GetSelectQuery(TableName) & " where Auto=" & pAuto
            Return OpenDataTable(gSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Hands the caller's table to UpdateDataTable, so whether each row is inserted or updated
    ''' depends on the row states the caller has set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns one row per matching branch: the indent parameter columns (aliased s) plus an
    ''' Available figure from a scalar subquery. The branch table is left-joined to the parameters,
    ''' so a known branch still yields a row with null parameter columns when no parameter matches.
    ''' A stationery type outside the three handled branches leaves the SQL empty and returns an
    ''' empty table.
    ''' </summary>
    Public Function GetDataToCreateIndent(ByVal pBranchCode As Integer, ByVal pPages As Int16, ByVal pChequeType As Int16, ByVal pStationaryType As enChqStationaryType, ByVal pSchemeAlpha As String, ByVal pSeries As String, ByVal pReceiptNo As Long) As DataTable
        Dim gSQLString As String = ""
        Dim dt As New DataTable
        Try
            ' Doubles single quotes so the values can sit inside quoted SQL literals.
            If pSchemeAlpha IsNot Nothing Then pSchemeAlpha = pSchemeAlpha.Replace("'", "''")
            If pSeries IsNot Nothing Then pSeries = pSeries.Replace("'", "''")
            If pStationaryType = enChqStationaryType.Cheque Then
                ' Cheque stock: Available counts the branch's non-loose books of the requested
                ' page count whose status is 0 or 1 (null counts as 0) and which are not yet
                ' issue-authorised.
                gSQLString = "select " & dbHelper.GetFieldNames("ChequeBookIndentPara", "s") & ", " & _
                    "(SELECT count(*)  from  chequebookstocktrnbr c, branchmaster b  where c.branchcode=" & pBranchCode & _
                    " and c.pages=" & pPages & _
                    " and c.BranchCode=b.code " & _
                    " and (c.IslooseCheqBook Is Null Or c.IsLooseCheqBook=0) " & _
                    " and " & GetIsNullForSQL() & "(c.Status,0) In (0,1) " & _
                    " and " & GetIsNullForSQL() & "(c.IssueAuthorised,0)=0 ) Available " & _
                    " from branchmaster b Left Outer Join ChequeBookIndentPara s On s.BranchGrade=b.branchgrade and s.StationaryType=" & enChqStationaryType.Cheque & _
                    " and s.ChequeType=" & pChequeType & _
                    " And s.Pages = " & pPages & _
                    " And " & GetIsNullForSQL() & "(s.ChequeType, 0) = " & pChequeType & _
                    " and UPPER(s.SchemeAlpha)='" & pSchemeAlpha.Trim & _
                    "' and UPPER(s.Series)='" & pSeries.Trim & "'" & _
                    " Where b.code=" & pBranchCode
            ElseIf pStationaryType = enChqStationaryType.FixedDepositReceipt Then
                ' FD receipts: Available sums the receipts left in each series stock range. A
                ' range holding pReceiptNo counts from that number to its end, and any other range
                ' counts in full. With ranges 100–149 and 200–249 and receipt 120, the sum is 30 +
                ' 50 = 80. The scheme filter is added only when pSchemeAlpha is not blank.
                gSQLString = "select " & dbHelper.GetFieldNames("ChequeBookIndentPara", "s") & ", " & _
                    "(SELECT Sum(case when " & pReceiptNo & " between c.StartingNo and c.EndingNo then c.EndingNo-" & pReceiptNo & "+1 else c.EndingNo-c.StartingNo+1 end) " & _
                    " from  FDBranchStock c, branchmaster b " & _
                    " where c.branchcode=" & pBranchCode & _
                    " and c.BranchCode=b.code " & _
                    " and UPPER(c.Series)='" & pSeries.ToUpper & "' " & _
                    IIf(pSchemeAlpha.Trim <> "", " and UPPER(c.SchemeAlpha)='" & pSchemeAlpha.ToUpper & "' ", "") & _
                    " and " & GetIsNullForSQL() & "(c.SeriesOver,0)=0 " & _
                    " and " & GetIsNullForSQL() & "(c.Status,0)<>9 ) Available " & _
                    " from branchmaster b Left Outer Join ChequeBookIndentPara s On s.BranchGrade=b.branchgrade and s.StationaryType=" & enChqStationaryType.FixedDepositReceipt & _
                    " and s.ChequeType=" & pChequeType & _
                    " And s.Pages = " & pPages & _
                    " And " & GetIsNullForSQL() & "(s.ChequeType, 0) = " & pChequeType & _
                    " and UPPER(s.SchemeAlpha)='" & pSchemeAlpha.Trim & "'" & _
                    " and UPPER(s.Series)='" & pSeries.Trim & "'" & _
                    " Where b.code=" & pBranchCode
            ElseIf pStationaryType = enChqStationaryType.DD Or pStationaryType = enChqStationaryType.PO Then
                ' DD/PO stock uses the same remaining-range sum, with DDPOInd 1 for DD and 2 for
                ' PO. Only dispatch-authorised ranges count, and none whose series is over or
                ' whose status is 9.
                gSQLString = "select " & dbHelper.GetFieldNames("ChequeBookIndentPara", "s") & ", " & _
                    "(SELECT Sum(case when " & pReceiptNo & " between c.StartingNo and c.EndingNo then c.EndingNo-" & pReceiptNo & "+1 else c.EndingNo-c.StartingNo+1 end) " & _
                    " from  DDPOBranchStock c, branchmaster b " & _
                    " where c.branchcode=" & pBranchCode & _
                    " and UPPER(c.DDPOInd)=" & IIf(pStationaryType = enChqStationaryType.DD, 1, 2) & _
                    " and c.BranchCode=b.code " & _
                    " and UPPER(c.Series)='" & pSeries.ToUpper & _
                    "' and c.DispatchAuthorised=1 " & _
                    " and " & GetIsNullForSQL() & "(c.SeriesOver,0)=0 " & _
                    " and " & GetIsNullForSQL() & "(c.Status,0)<>9 ) Available " & _
                    " from branchmaster b Left Outer Join ChequeBookIndentPara s On s.BranchGrade=b.branchgrade and s.StationaryType=" & pStationaryType & _
                    " and s.ChequeType=" & pChequeType & _
                    " And s.Pages = " & pPages & _
                    " And " & GetIsNullForSQL() & "(s.ChequeType, 0) = " & pChequeType & _
                    " and UPPER(s.SchemeAlpha)='" & pSchemeAlpha.Trim & _
                    "' and UPPER(s.Series)='" & pSeries.Trim & "'" & _
                    " Where b.code=" & pBranchCode
            End If
            ' An empty string here means no branch matched, so the new empty table is returned.
            If gSQLString <> "" Then dt = OpenDataTable(gSQLString, "", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataToCreateIndent", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns True on every path that does not throw, whether or not anything was updated.
    ''' </summary>
    Public Function MarkIndentStockReceived(ByVal pBranchCode As Integer, ByVal pPages As Int16, ByVal pChequeType As Int16, ByVal pRecDate As Date) As Boolean
        Dim dr() As DataRow = Nothing
        Dim dt As DataTable = Nothing
        Try
            Dim gSQLString As String
            Try
                ' IBS integration gate: a missing row, or an IsLive that is null or 0, ends the
                ' method with nothing updated.
                dt = GetProductIntegrationList()
                dr = dt.Select("Code=" & enProductIntegration.IBS)
                If dr.Length <> 0 Then
                    If dr(0).IsNull("IsLive") Then
                        Return True
                    ElseIf dr(0)("IsLive") = 0 Then
                        Return True
                    End If
                Else
                    Return True
                End If

                ' Reads cheque availability for the branch with blank scheme and series and
                ' receipt number 0.
                dt = GetDataToCreateIndent(pBranchCode, pPages, pChequeType, enChqStationaryType.Cheque, "", "", 0)
                If dt.Rows.Count > 0 Then
                    ' Both values pass through Val of their text, so a null becomes 0. With
                    ' Available 12 and MinStock 10, pending indents are marked. With 10 and 10,
                    ' nothing changes.
                    If Val(dt.Rows(0).Item("Available").ToString) > Val(dt.Rows(0).Item("MinStock").ToString) Then
                        ' Marks every pending indent (FlagReceived null or 0) for this branch,
                        ' page count and cheque type as received, recording pRecDate and the
                        ' current time.
                        gSQLString = "Update ChequeBookIndentTrn Set FlagReceived=1,ReceiveDate='" & GetDateStringForSQL(pRecDate, False) & _
                            "',ReceiveTime='" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & _
                            "' where BranchCode=" & pBranchCode & _
                            " and Pages=" & pPages & _
                            " and " & GetIsNullForSQL() & "(ChequeType,0)=" & pChequeType & _
                            " and " & GetIsNullForSQL() & "(FlagReceived,0)=0"
                        ' Allows 180 seconds, since this update can touch several rows.
                        ExecuteQuery(gSQLString, True, 180)
                    End If
                End If
                Return True
            Catch ex As Exception
                Throw LANVOVEXError(ex, "MarkIndentStockReceived", gModuleName, True)
            End Try
        Finally
            ' Clears and disposes whichever table dt refers to when the method exits.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If dr IsNot Nothing Then
                dr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Counts pending indents for the same branch, pages, cheque type, stationery type and series,
    ''' and returns True when at least one exists.
    ''' </summary>
    Public Function IsIndentAlreadyExists(ByVal pBranchCode As Integer, ByVal pPages As Int16, ByVal pChequeType As Int16, ByVal pStationaryType As enChqStationaryType, ByVal pSchemeAlpha As String, ByVal pSeries As String) As Boolean
        Dim dr() As DataRow = Nothing
        Dim dt As DataTable = Nothing
        Try
            Dim gSQLString As String
            Dim gDataValue
            ' Same IBS gate as MarkIndentStockReceived, except that here a non-live or missing
            ' integration returns True without querying.
            dt = GetProductIntegrationList()
            dr = dt.Select("Code=" & enProductIntegration.IBS)
            If dr.Length <> 0 Then
                If dr(0).IsNull("IsLive") Then
                    Return True
                ElseIf dr(0)("IsLive") = 0 Then
                    Return True
                End If
            Else
                Return True
            End If
            If pSchemeAlpha IsNot Nothing Then pSchemeAlpha = pSchemeAlpha.Replace("'", "''")
            If pSeries IsNot Nothing Then pSeries = pSeries.Replace("'", "''")
            ' The scheme condition is included only when pSchemeAlpha is not blank. An unreceived
            ' indent is one whose FlagReceived is null or 0.
            gSQLString = "select count(*) from ChequeBookIndentTrn where BranchCode=" & pBranchCode & _
                                " and Pages=" & pPages & _
                                " and " & GetIsNullForSQL() & "(ChequeType,0)=" & pChequeType & _
                                " and " & GetIsNullForSQL() & "(FlagReceived,0)=0 " & _
                      IIf(pSchemeAlpha.Trim <> "", " and UPPER(SchemeAlpha)='" & pSchemeAlpha.ToUpper & "'", "") & _
                      " and StationaryType=" & pStationaryType & " and UPPER(Series)='" & pSeries & "'"
            gDataValue = ExecuteScalar(gSQLString, True)
            ' A null scalar is treated like a zero count.
            If IsDBNull(gDataValue) OrElse gDataValue = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsIndentAlreadyExists", gModuleName, True)
        Finally
            ' Releases the integration table before returning.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If dr IsNot Nothing Then
                dr = Nothing
            End If
        End Try
    End Function

End Class
