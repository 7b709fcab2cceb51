' Loads and saves BillCollection rows, checks whether a FileName is already recorded, and lets a
' supervisor authorise or reject pending rows in bulk. A pending row has Authorised 0 or NULL and
' a Status other than 9. Rejection sets Status to 9, and rows that are authorised with Status 0
' are offered for payment by GetListForPayment, which joins them to the utility, account and
' service type tables. GetRSUnAutho, UpdateUnAutho and RejectRecords share the same WHERE text and
' the same optional Entrydate range, so the rows listed for a supervisor are the ones the bulk
' update touches.
Imports Solroza.Banking.CBS.BaseClasses
Imports Solroza.Banking.CBS.Enums
Public Class dBillCollection : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBillCollection"
    Protected Const TableName As String = "BillCollection"

#Region "Default Functions"
    ''' <summary>
    ''' A non-blank sQuery runs as given and pAuto is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Dim rs As DataTable
        Dim sSQL As String
        Try
            ' A blank or all-space sQuery falls back to a lookup by auto.
            If sQuery.Trim = "" Then sSQL = dbHelper.GetSelectQuery(TableName) & " where auto = " & pAuto Else sSQL = sQuery
            rs = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName, True))
        End Try
        Return rs
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iAutoNo As Integer
        Dim drRow As DataRow
        Try
            ' Added rows get consecutive keys from the value GetNextAutoNo returns. For example, a
            ' start of 100 gives three new rows 100, 101 and 102. Modified and deleted rows keep
            ' their Auto.
            iAutoNo = GetNextAutoNo(TableName)
            For Each drRow In dt.Rows
                If drRow.RowState = DataRowState.Added Then
                    drRow.Item("auto") = iAutoNo
                    iAutoNo = iAutoNo + 1
                End If
            Next

            ' Saving happens only after every added row has its key, so one UpdateDataTable call
            ' writes the whole table.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName, True))
        End Try
    End Function
#End Region
    Public Function CheckFileStatus(ByVal pFileName As String) As Boolean
        Dim rs As DataTable
        Try
            ' Quotes are doubled, so a stored name containing a quote matches as stored.
            pFileName = Replace(pFileName, "'", "''")
            ' The match ignores case and any spaces around the argument. A row with this name
            ' counts whatever its Status or Authorised value, so a rejected file still reports
            ' True.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where UPPER(FileName) = '" & pFileName.Trim.ToUpper & "' "

            rs = OpenDataTable(sSQL, TableName, True)
            If rs.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CheckFileStatus", gModuleName, True))
        Finally
            ' The Finally block still runs after either Return.
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' #12:00:00 AM# is the default Date (midnight, 1 January of year 1), so an omitted date adds
    ''' no Entrydate bound.
    ''' </summary>
    Public Function GetRSUnAutho(ByVal pSpr As Int16, Optional ByVal pStDate As Date = #12:00:00 AM#, Optional ByVal pEndDate As Date = #12:00:00 AM#) As DataTable
        Dim sSQL As String
        Try
            ' The Operator test hides the supervisor's own entries, so nobody authorises rows they
            ' entered.
            sSQL = dbHelper.GetSelectQuery(TableName) & " where " & _
                   GetIsNullForSQL() & "(Authorised,0) = 0 And " & _
                   GetIsNullForSQL() & "(Status,0) <> 9 And " & _
                   GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " "
            If pStDate <> #12:00:00 AM# AndAlso IsDate(pStDate) Then
                ' Both bounds are inclusive, so with equal start and end dates only that Entrydate
                ' is listed.
                sSQL = sSQL & " And Entrydate >= '" & GetDateStringForSQL(pStDate, False) & "' "

            End If
            If pEndDate <> #12:00:00 AM# AndAlso IsDate(pEndDate) Then
                sSQL = sSQL & " And Entrydate <= '" & GetDateStringForSQL(pEndDate, False) & "' "
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRSUnAutho", gModuleName, True))
        End Try
    End Function

    Public Function UpdateUnAutho(ByVal pSpr As Int16, ByVal pWorkingDate As Date, Optional ByVal pStDate As Date = #12:00:00 AM#, Optional ByVal pEndDate As Date = #12:00:00 AM#) As Boolean
        Dim sSQL As String
        Try
            ' Supervisor is written as the quoted text of pSpr, and AuthoriseTime takes
            ' pWorkingDate rather than the clock. The WHERE matches GetRSUnAutho, so only pending
            ' rows entered by other operators change. True is returned whenever the statement
            ' runs, even if no row matched.
            sSQL = "Update BillCollection Set Authorised=1, Supervisor = '" & pSpr & "', " & _
                                    "AuthoriseTime = '" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                                    "Where " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " And " & _
                                    GetIsNullForSQL() & "(Authorised,0) = 0 And " & _
                                    GetIsNullForSQL() & "(Status,0) <> 9 "
            If pStDate <> #12:00:00 AM# AndAlso IsDate(pStDate) Then
                sSQL = sSQL & " And Entrydate >= '" & GetDateStringForSQL(pStDate, False) & "' "

            End If
            If pEndDate <> #12:00:00 AM# AndAlso IsDate(pEndDate) Then
                sSQL = sSQL & " And Entrydate <= '" & GetDateStringForSQL(pEndDate, False) & "' "
            End If
            ExecuteQuery(sSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateUnAutho", gModuleName, True))
        End Try
    End Function

    Public Function RejectRecords(ByVal pSpr As Int16, ByVal pWorkingDate As Date, Optional ByVal pStDate As Date = #12:00:00 AM#, Optional ByVal pEndDate As Date = #12:00:00 AM#) As Boolean
        Dim sSQL As String
        Try
            ' Rejected rows keep Authorised 0 but get Status 9. They then drop out of
            ' GetRSUnAutho, of later bulk updates and of GetListForPayment.
            sSQL = "Update BillCollection Set Authorised=0, Status = 9, Supervisor = '" & pSpr & "', " & _
                                    "AuthoriseTime = '" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                                    "Where " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " And " & _
                                    GetIsNullForSQL() & "(Authorised,0) = 0 And " & _
                                    GetIsNullForSQL() & "(Status,0) <> 9 "
            If pStDate <> #12:00:00 AM# AndAlso IsDate(pStDate) Then
                sSQL = sSQL & " And Entrydate >= '" & GetDateStringForSQL(pStDate, False) & "' "

            End If
            If pEndDate <> #12:00:00 AM# AndAlso IsDate(pEndDate) Then
                sSQL = sSQL & " And Entrydate <= '" & GetDateStringForSQL(pEndDate, False) & "' "
            End If
            ExecuteQuery(sSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RejectRecords", gModuleName, True))
        End Try
    End Function

    Public Function GetNextBatchId() As Integer
        Dim rs As DataTable
        Try
            ' An empty table makes MAX NULL, giving batch 1; a highest BatchId of 12 gives 13.
            rs = OpenDataTable("select max(BatchId)+ 1 as NewValue from BillCollection", "", True)
            If Not rs Is Nothing AndAlso rs.Rows.Count > 0 Then
                GetNextBatchId = IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0))
            Else
                GetNextBatchId = 1
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextBatchId", gModuleName, True))
        End Try
    End Function
    Public Function GetListForPayment(ByVal lngStCustNo As Integer, ByVal lngEndCustNo As Integer, ByVal cStAmt As Decimal, ByVal cEndAmt As Decimal, ByVal strStRefNo As String, ByVal strEndRefNo As String) As DataTable
        Dim rs As DataTable
        Dim sSQL As String
        Dim sWhereClause As String = ""
        Try
            ' The comma joins act as inner joins, so a bill whose utility has no account or
            ' service type row is not listed. Only authorised rows with Status 0 or NULL qualify.
            sSQL = "select B.Auto,B.FileName,B.BatchID,B.BillRefNo,B.CustNo,B.CustName,B.UtilityCode," & _
                    "B.EntryDate,B.PeriodFrom,B.PeriodTo, B.Amount,B.PaymentDueDate,B.Operator," & _
                    "B.Supervisor,B.Authorised,B.AuthoriseTime,B.PaymentOpr,B.PaymentDate, " & _
                    "B.DailyTrnAuto,B.Status, UM.ServiceType,ST.Descr, A.Name " & _
                    "from BillCollection B, UtilityMaster um, Accounts A, utilservicetype ST " & _
                    "where UM.Code = B.UtilityCode and UM.AcNo = A.AcNo and UM.ServiceType=ST.Code and " & _
                    GetIsNullForSQL() & "(B.status,0) = 0 And B.Authorised =  1 "

            'Depending on the customer No.
            If lngStCustNo > 0 Then
                ' A zero argument adds no bound, and each bound that is given is exclusive. For
                ' example, start 100 and end 200 return customers 101 to 199, and the amount
                ' bounds work the same way.
                sWhereClause = sWhereClause & " And CustNo > " & lngStCustNo
            End If

            If lngEndCustNo > 0 Then
                sWhereClause = sWhereClause & " And CustNo < " & lngEndCustNo
            End If

            'Depending on the amount
            If cStAmt > 0 Then
                sWhereClause = sWhereClause & " And Amount > " & cStAmt
            End If

            If cEndAmt > 0 Then
                sWhereClause = sWhereClause & " And Amount < " & cEndAmt
            End If

            'Depending on the External REference No
            If Trim(strStRefNo) > "" Then
                sWhereClause = sWhereClause & " And UPPER(BillRefNo) > '" & strStRefNo.Trim.ToUpper.Replace("'", "''") & "' "
            End If

            If Trim(strEndRefNo) > "" Then
                sWhereClause = sWhereClause & " And UPPER(BillRefNo) < '" & strEndRefNo.Trim.ToUpper.Replace("'", "''") & "' "
            End If

            sSQL = sSQL & sWhereClause

            rs = OpenDataTable(sSQL, "", True)
            Return rs
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForPayment", gModuleName, True))
        End Try

    End Function

    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal vTrnDate As Date) As DataTable
        Dim rsBillCollection As DataTable
        Try
            ' A DailyTrnAuto is matched together with its Entrydate, so the same number on another
            ' day is not returned.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where DailyTrnAuto = " & pDailyAuto & " and Entrydate='" & GetDateStringForSQL(vTrnDate, False) & "' "
            rsBillCollection = OpenDataTable(sSQL, TableName, True)
            Return rsBillCollection
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForPayment", gModuleName, True))
        End Try

    End Function

End Class
