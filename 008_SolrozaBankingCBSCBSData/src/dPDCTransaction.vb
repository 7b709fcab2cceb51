''' <summary>
''' Reads and saves rows of the PDCTransaction header table and of its detail table
''' PDCTransactionDet, through the SQL helpers inherited from DataCommon. Header rows are keyed by
''' Auto, and detail rows carry the header's Auto in PDCAuto and add a per-header SrNo; the joins on
''' p.auto = d.pdcauto rely on this link. Each query builds SQL text, runs it with OpenDataTable and
''' rethrows any failure wrapped by LANVOVEXError with a method name. Saving gives keys to newly
''' added rows first and then writes the whole table with UpdateDataTable. A header's Auto must
''' therefore be known before its detail rows are saved.
''' </summary>
Public Class dPDCTransaction
    Inherits DataCommon
    Const TableName As String = "PDCTransaction"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPDCTransaction"
    Public Function GetRecord(ByVal pAutoNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            ' GetIsNullForSQL supplies the name of the null-replacing function, so a null Status
            ' is read as 0 and kept, and only Status 9 rows are dropped.
            sSQL = "SELECT " & GetFieldNames(TableName) & _
                    " FROM PDCTransaction" & _
                    " WHERE Auto=" & pAutoNo & _
                    " AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim fReturn As Boolean = False
        Dim lngNextCode As Long
        ' to update the table, following steps required for saving...
        ' 1. check if data row is added, get next code
        ' 2. assign to code field
        ' 3. move to next code for multiple added rows if any

        Dim dr As DataRow
        Try
            ' Only rows in the Added state get a key; modified and deleted rows keep their Auto
            ' and are passed to UpdateDataTable unchanged.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next number is fetched once, on the first added row, and then counted up
                    ' locally. For example, if GetNextAutoNo returns 120 and three rows were
                    ' added, they get 120, 121 and 122.
                    If lngNextCode = 0 Then lngNextCode = GetNextAutoNo(TableName, "Auto")
                    dr("Auto") = lngNextCode  ' assign code value
                    lngNextCode = lngNextCode + 1  ' increment code value if more added rows
                End If
            Next dr
            ' UpdateDataTable writes every pending change in the table, and its result is what the
            ' method returns.
            fReturn = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

        Return fReturn
    End Function

    'Codecomment: Get the list of unauthorised entries
    Public Function GetUnauthorisedEntryList(ByVal pBranchCode As Integer, ByVal pTrnDate As Object) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            sSQL = " SELECT a.Auto,a.AcNo,b.Name AS AcName,a.TotalAmount,a.NoOfCheques,a.DrawerName,u.AlphaCode AS Opr,a.EntryNode AS Node FROM PDCTransaction a "
            ' The Users left join keeps entries whose Opr has no matching user, with a null Opr.
            ' The comma join to Accounts works as an inner join, so entries without a matching
            ' account are left out.
            sSQL = sSQL & " LEFT OUTER JOIN Users u ON a.Opr=u.Code,Accounts b "
            ' Unauthorised means Authorised is null or 0. TrnDate must equal the given date string
            ' exactly.
            sSQL = sSQL & " WHERE a.AcNo=b.AcNo AND a.BranchCode=" & pBranchCode & _
                    " AND a.TrnDate='" & GetDateStringForSQL(pTrnDate) & "' AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND " & _
                    GetIsNullForSQL() & "(a.Authorised,0)=0 "
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedEntryList", gModuleName)
        End Try
        Return dt
    End Function

    'CodeComment: Get list which are to be cleared.
    Public Function GetListForTransactionForClearingMerge(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pClgType As Integer, ByVal pTrnType As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            ' The result has one row per cheque, not per entry, and is ordered by p.auto so
            ' cheques of the same entry sit together. Here a null detail status is read as 1, so
            ' such cheques count as clearable. The header must have Authorised exactly 1, and
            ' neither the header nor the account may have status 9.
            sSQL = "select p.Auto,p.TrnDate,D.ChequeDate,p.ClgType,p.TrnType,d.Amount,p.*,d.*,a.acno,a.name  from PDCTransaction p,PDCTransactionDet d, Accounts A " & _
                   "where p.auto=d.pdcauto And p.AcNo = A.AcNo  and p.branchcode= " & pBranchCode & _
                   " and d.ChequeDate<='" & GetDateStringForSQL(pTrnDate) & "' and " & GetIsNullForSQL() & "(d.status,1) = 1 and p.authorised=1  AND " & _
                   GetIsNullForSQL() & "(p.Status,0) <> 9 And " & GetIsNullForSQL() & " (A.Status,0) <> 9 " & _
                   " and p.ClgType= " & pClgType & " and p.trntype= " & pTrnType & " order by p.auto "
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedEntryList", gModuleName)
        End Try
        Return dt

    End Function
    'CodeComment: Get Total Record which are to be cleared.
    Public Function GetrecordForLotEntryChecking(ByVal pBranchCode As Integer, ByVal pTrnDate As Object) As Integer
        Dim dt As DataTable = Nothing
        Dim MyNoOfRecord As Integer
        Dim sSQL As String
        Try
            ' This counts cheques dated on or before pTrnDate with detail status 1, across all
            ' clearing and transaction types. Unlike the clearing list, a null detail status is
            ' read as 0 and not counted, and the header status must be null or 0.
            sSQL = " select " & GetIsNullForSQL() & "(count(*),0) as TotalRec  from PDCTransaction p,PDCTransactionDet d where p.auto=d.pdcauto  and p.branchcode = " & pBranchCode & " and ChequeDate <='" & GetDateStringForSQL(pTrnDate) & "' and " & GetIsNullForSQL() & "(d.status,0)= 1 and " & GetIsNullForSQL() & "(p.status,0) = 0 and authorised=1   "
            dt = OpenDataTable(sSQL, TableName)
            ' COUNT returns one row even when nothing matches, and the empty-table branch only
            ' covers a result with no rows at all.
            If dt.Rows.Count > 0 Then
                MyNoOfRecord = dt.Rows(0)("TotalRec")
            Else
                MyNoOfRecord = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetrecordForLotEntryChecking", gModuleName)
        End Try
        Return MyNoOfRecord
    End Function


    Public Function GetListByAcNo(ByVal pBranchCode As Integer, ByVal pAcNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            sSQL = "SELECT Auto,NoOfCheques,TotalAmount,DrawerName FROM PDCTransaction "
            ' Only authorised, non-status-9 entries of the given account and branch are listed,
            ' oldest Auto first.
            sSQL = sSQL & " WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 AND " & GetIsNullForSQL() & "(Authorised,0)=1" & _
                    " AND BranchCode=" & pBranchCode
            sSQL = sSQL & " AND AcNo=" & pAcNo & " ORDER BY Auto "
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNo", gModuleName)
        End Try
        Return dt

    End Function

End Class

''' <summary>
''' Holds the cheque-level detail rows, one per SrNo under a header's Auto stored in PDCAuto.
''' </summary>
Public Class dPDCTransactionDet
    Inherits DataCommon
    Const TableName As String = "PDCTransactionDet"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPDCTransactionDet"
    Public Function GetRecord(ByVal pAutoNo As Long, ByVal pSrNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            sSQL = "SELECT " & GetFieldNames(TableName) & _
                    " FROM {0} WHERE PDCAuto={1} AND SrNo={2} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            ' String.Format fills {0} with the table name and {1} and {2} with the header key and
            ' serial number.
            sSQL = String.Format(sSQL, TableName, pAutoNo, pSrNo)
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim fReturn As Boolean = False
        ' To update the table, following steps required for saving...
        ' 1. check if data row is added, get next code
        ' 2. assign to code field
        ' 3. move to next code for multiple added rows if any
        Dim dr As DataRow
        Dim dv As DataView
        Dim iSrNo As Integer
        Dim iAutoNo As Integer
        Dim iLastAuto As Integer

        Dim drv As DataRowView
        Try
            ' Clearing RowFilter makes sure every row is visited, and sorting by PDCAuto puts
            ' added rows of the same header next to each other so numbering can restart per
            ' header. This also leaves the table's DefaultView sorted for callers.
            dv = dt.DefaultView
            dv.RowFilter = ""
            dv.Sort = "PDCAuto"
            For Each drv In dv
                dr = drv.Row
                If dr.RowState = DataRowState.Added Then
                    iAutoNo = dr("PDCAuto")
                    ' Numbering restarts when the header changes. For example, if header 7 already
                    ' has MAX(SrNo) 3 and header 8 has no rows, two added rows for 7 get 4 and 5,
                    ' and two for 8 get 1 and 2.
                    If iAutoNo <> iLastAuto Then iSrNo = 0
                    If iSrNo = 0 Then iSrNo = GetNextSrNo(iAutoNo)
                    dr("SrNo") = iSrNo  ' assign code value
                    iSrNo = iSrNo + 1  ' increment code value if more added rows
                    iLastAuto = iAutoNo
                End If
            Next
            fReturn = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return fReturn
    End Function

    Public Function GetList(ByVal pAutoNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            sSQL = "SELECT " & GetFieldNames(TableName) & _
                    " FROM {0} WHERE PDCAuto={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9  ORDER BY SrNo "
            sSQL = String.Format(sSQL, TableName, pAutoNo)
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

    Public Function GetNextSrNo(ByVal PDCAutoNo As Integer) As Integer
        Dim fReturn As Integer
        Dim obj As Object
        Dim sSQL As String
        Try
            fReturn = 0
            ' MAX runs over every detail row of the header, including status 9 rows, so their
            ' numbers are not reused. When there are no rows, MAX is null and the result is 1.
            sSQL = "SELECT MAX(SrNo) AS SrNo FROM PDCTransactionDet WHERE PDCAuto=" & PDCAutoNo
            obj = ExecuteScalar(sSQL)
            If Not IsDBNull(obj) Then fReturn = CInt(obj)
            fReturn = fReturn + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSrNo", gModuleName)
        End Try

        Return fReturn
    End Function
    Public Function GetListForReturnMaring(ByVal pAutoNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            sSQL = "SELECT " & GetFieldNames(TableName) & _
                    " FROM {0} WHERE PDCAuto={1} AND " & GetIsNullForSQL() & "(Status,0) = 1 ORDER BY SrNo "
            sSQL = String.Format(sSQL, TableName, pAutoNo)
            dt = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReturnMaring", gModuleName)
        End Try
        Return dt
    End Function

End Class
