' Reads and writes DraftLost rows by building SQL strings and passing them to the inherited
' DataCommon helpers. Lookups by alpha series and instrument number take two steps: they first
' find the highest BatchNo for that instrument, skipping status 9 rows and filtering DDMTTT to
' 'BC' or 'DD' by remittance type, and then fetch that batch's rows. When no batch exists, they
' return a zero-row table that has the table's columns, from a "where 1 = 2" query. Batch-level
' reads and the CashierAuto update select rows by branch code, batch number and the same DDMTTT
' filter.
Imports Solroza.Banking.CBS.Enums.EnumClass
#Region " Imports "

#End Region

Public Class dDraftLost : Inherits DataCommon

#Region " Class Constants "

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so a wrapped exception shows which class and
    ''' method failed.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDraftLost"
    Protected Const TableName As String = "DraftLost"
#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Only the batch lookup uses the operation type. Example: if the instrument has non-status-9
    ''' rows in batches 3 and 5 for this DDMTTT and TrnIndicator, rows from batch 5 come back. A
    ''' non-empty sQuery replaces the second query only after a batch is found.
    ''' </summary>
    Public Function GetRecord(ByVal pAlphaSeries As String, ByVal pInstrumentNo As Integer, ByVal pRemitCancelType As RemittanceParam, ByVal pOperationType As RemitTransOperationType, Optional ByRef sQuery As String = "") As DataTable
        'This function can only be used by operator Screens (Not by Authorisation Screens)
        Dim dt As New DataTable
        Try
            Dim sSQL As String
            Dim pBatchno As Integer
            ' Quotes are doubled so a series containing an apostrophe stays inside the literal,
            ' and both sides are upper-cased so the match ignores case.
            sSQL = "Select max(BatchNo) from draftlost where UPPER(AlphaSeries) = '" & pAlphaSeries.ToUpper.Replace("'", "''") & "' and InstrumentNumber = " & pInstrumentNo
            ' GetIsNullForSQL gives this database's null-replacement function, so a null status
            ' counts as 0 and is kept; only status 9 is excluded.
            sSQL = sSQL & " and " & GetIsNullForSQL() & "(status,0) <> 9 "
            ' Any other RemittanceParam value adds no DDMTTT filter, so both kinds are counted.
            If pRemitCancelType = RemittanceParam.BC Then
                sSQL = sSQL & " and UPPER(DDMTTT) = 'BC' "
            ElseIf pRemitCancelType = RemittanceParam.DemandDraft Then
                sSQL = sSQL & " and UPPER(DDMTTT) = 'DD' "
            End If
            ' The enum goes into the SQL as its numeric value.
            sSQL &= " and TrnIndicator = " & pOperationType
            dt = OpenDataTable(sSQL, dt, TableName, True)
            ' MAX over no matching rows still returns one row holding NULL, so the IsDBNull test
            ' is the usual "not found" case.
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0).Item(0)) Then
                ' "1 = 2" matches nothing, which gives the caller an empty table with every column
                ' to add rows to and save through InsertUpdateRecord.
                sSQL = dbHelper.GetSelectQuery("draftlost") & " where 1 = 2 "
                Return OpenDataTable(sSQL, TableName, True)
            Else
                pBatchno = dt.Rows(0).Item(0)
                If IsNothing(sQuery) OrElse sQuery = "" Then
                    ' This fetch repeats neither the DDMTTT nor the TrnIndicator filter, so it
                    ' returns every non-status-9 row of that batch for the instrument.
                    sSQL = dbHelper.GetSelectQuery(TableName) & " where UPPER(AlphaSeries) = '" & pAlphaSeries.ToUpper.Replace("'", "''") & "' and InstrumentNumber = " & pInstrumentNo & " and BatchNo = " & pBatchno & " and " & GetIsNullForSQL() & "(status,0) <> 9 "
                Else
                    sSQL = sQuery
                End If
                Return OpenDataTable(sSQL, TableName, True)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        Finally
            ' Runs after either Return and releases only the intermediate MAX table; each returned
            ' table comes from a separate OpenDataTable call.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts, updates and deletes follow each row's RowState inside UpdateDataTable; no key
    ''' values are assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works the same two-step way as GetRecord but has no operation-type filter. bFlag marks the
    ''' case where no batch was found and only the empty structure is returned.
    ''' </summary>
    Public Function GetRecordOnInstNo(ByVal pAlphaSeries As String, ByVal pInstrumentNo As Integer, ByVal pRemitCancelType As RemittanceParam, Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim bFlag As Boolean = False
            Dim sSQL As String
            Dim pBatchno As Integer
            Dim sSql1 As String

            If DBType = DataBaseTypeEnum.SQLServer Then
                sSql1 = "Select max(BatchNo) from draftlost where UPPER(AlphaSeries) = '" & pAlphaSeries.ToUpper.Replace("'", "''") & "' and InstrumentNumber = " & pInstrumentNo
            Else
                ' nvl turns a null AlphaSeries into a space, so on this path passing " " matches
                ' rows whose series is null; on SQL Server a null series never matches.
                sSql1 = "Select max(BatchNo) from draftlost where UPPER(nvl(AlphaSeries,' ')) = '" & pAlphaSeries.ToUpper.Replace("'", "''") & "' and InstrumentNumber = " & pInstrumentNo
            End If

            sSql1 = sSql1 & " and (status is null or status <> 9 )"
            If pRemitCancelType = RemittanceParam.BC Then
                sSql1 = sSql1 & " and UPPER(DDMTTT) = 'BC' "
            ElseIf pRemitCancelType = RemittanceParam.DemandDraft Then
                sSql1 = sSql1 & " and UPPER(DDMTTT) = 'DD' "
            End If

            Dim ds As DataTable = OpenDataTable(sSql1, "draftlost", True)
            ' An absent result, zero rows or a NULL maximum all lead to the structure-only table.
            If IsNothing(ds) OrElse ds.Rows.Count = 0 Then
                sSql1 = dbHelper.GetSelectQuery("draftlost") & " where 1 = 2 "
                ds = OpenDataTable(sSql1, "draftlost", True) ' getting structure of the table only.
                bFlag = True
            ElseIf IsDBNull(ds.Rows(0)(0)) Then
                sSql1 = dbHelper.GetSelectQuery("draftlost") & " where 1 = 2 "
                ds = OpenDataTable(sSql1, "draftlost", True) ' getting structure of the table only.
                bFlag = True
            Else
                pBatchno = ds.Rows(0)(0)
            End If
            If Not bFlag Then
                ' The value is trimmed here, so an sQuery of only spaces counts as empty and the
                ' built query is used.
                If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                    If DBType = DataBaseTypeEnum.SQLServer Then
                        sSQL = dbHelper.GetSelectQuery(TableName) & "  where UPPER(AlphaSeries) = '" & pAlphaSeries.ToUpper.Replace("'", "''") & "' " & _
                        " and InstrumentNumber = " & pInstrumentNo & " and BatchNo = " & pBatchno & "   and (status is null or status <> 9 )"
                    Else
                        sSQL = dbHelper.GetSelectQuery(TableName) & "  where UPPER(nvl(AlphaSeries,' ')) = '" & pAlphaSeries.ToUpper.Replace("'", "''") & "' " & _
                        " and InstrumentNumber = " & pInstrumentNo & " and BatchNo = " & pBatchno & "   and (status is null or status <> 9 )"
                    End If
                Else
                    sSQL = sQuery
                End If
                Return OpenDataTable(sSQL, "draftlost", True)
            Else
                Return ds
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOnInstNo", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns every row of the batch in that branch, across instruments and with no status filter;
    ''' a non-empty sQuery replaces the built query.
    ''' </summary>
    Public Function GetRecordOnBatch(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pDDBCType As RemittanceParam, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim ssql As String
            If sQuery.Trim = "" Then
                ssql = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & pBranchCode & " and BatchNo = " & pBatchNo
                If pDDBCType = RemittanceParam.DemandDraft Then
                    ssql = ssql & " and UPPER(DDMTTT) = 'DD' "
                ElseIf pDDBCType = RemittanceParam.BC Then
                    ssql = ssql & " and UPPER(DDMTTT) = 'BC' "
                End If
            Else
                ssql = sQuery
            End If
            Return OpenDataTable(ssql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOnBatch", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Reads ConstituentBank, not DraftLost, and builds a display label. Example: Name "ABC" with
    ''' BankCode 12 gives "ABC-12". Oracle joins text with ||, the other databases with +.
    ''' </summary>
    Function GetListByName() As DataTable
        Try
            Dim sSQL As String = ""
            If DBType = DataBaseTypeEnum.Oracle Then
                sSQL = " Select Name || '-' || cast(BankCode as varchar(10)) as Name,Acno,BankCode  From ConstituentBank "
            Else
                sSQL = " Select Name + '-' + cast(BankCode as varchar(10)) as Name,Acno,BankCode  From ConstituentBank "
            End If

            Return (OpenDataTable(sSQL, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByName", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets CashierAuto on every row that matches the same branch, batch and DDMTTT filter as
    ''' GetRecordOnBatch. The affected-row count is not checked, so True also comes back when no row
    ''' matched.
    ''' </summary>
    Public Function UpdateCashierAuto(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pDDBCType As RemittanceParam, ByVal pCashierAuto As Integer) As Boolean
        Try
            Dim rowIns As Integer
            Dim ssql As String
            ssql = "Update DraftLost Set CashierAuto=" & pCashierAuto & " where branchcode = " & pBranchCode & " and BatchNo = " & pBatchNo
            If pDDBCType = RemittanceParam.DemandDraft Then
                ssql = ssql & " and UPPER(DDMTTT) = 'DD' "
            ElseIf pDDBCType = RemittanceParam.BC Then
                ssql = ssql & " and UPPER(DDMTTT) = 'BC' "
            End If
            rowIns = ExecuteQuery(ssql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCashierAuto", gModuleName, True)
        End Try
    End Function

#End Region

End Class
