''' <summary>
''' Reads and writes the DDPOBranchStock table, where each row holds a branch's range of instrument
''' numbers (StartingNo to EndingNo) for one Series and one DDPOInd value. A range moves through
''' stages shown by its columns: it is dispatched and the dispatch authorised, then it is received
''' and the receipt authorised, and finally SeriesOver is set to 1. New rows are numbered by
''' InsertUpdateRecord, and the overlap checks are expected to run before that save. Every query is
''' built as concatenated SQL, with Series compared in upper case and single quotes doubled, and
''' every error is rethrown through LANVOVEXError. The lookups other than GetRecord,
''' GetEndingNoForBr_Series and UpdateSeriesOver ignore rows whose status is 9.
''' </summary>
Public Class dDDPOBranchStock
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDDPOBranchStock"
    Protected Const TableName As String = "DDPOBranchStock"
    ''' <summary>
    ''' Returns one row by its Auto key when sQuery is blank or only spaces; otherwise it runs the
    ''' caller's sQuery unchanged and ignores pAutoNo. The dt argument is passed on to
    ''' OpenDataTable, so a caller can supply the table to be filled.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim pSQLString As String
        Try
            If sQuery.Trim = "" Then
                pSQLString = dbHelper.GetSelectQuery(TableName) & " Where Auto=" & pAutoNo
            Else
                pSQLString = sQuery
            End If
            Return OpenDataTable(pSQLString, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Numbers only the rows in Added state, taking consecutive values that start from
    ''' GetNextAutoNo. For example, if the next number is 50 and three rows were added, they get
    ''' Auto 50, 51 and 52. Modified rows keep their Auto. All changes are then saved in one
    ''' UpdateDataTable call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim intNextAutoNo As Integer
        Dim pDR As DataRow
        Try
            intNextAutoNo = GetNextAutoNo(TableName)
            For Each pDR In dt.Rows
                If pDR.RowState = DataRowState.Added Then
                    pDR("auto") = intNextAutoNo
                    intNextAutoNo = intNextAutoNo + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function isDuplicateEntryForSameBr(ByVal pBranchId As Integer, ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pStartNo As Integer, _
    ByVal pEndNo As Integer) As Boolean

        Dim pDT As New DataTable
        Dim pSQLString As String
        Try
            ' A row counts as a duplicate when its StartingNo to EndingNo range overlaps pStartNo
            ' to pEndNo. Rows with status 9 are ignored, and a null status counts as 0.
            pSQLString = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & pSeries.ToUpper.Replace("'", "''") & "' And StartingNo <= " & pEndNo & " And EndingNo >= " & pStartNo & " And DDPOInd=" & pDDPOInd & " And BranchCode=" & pBranchId & " and " & GetIsNullForSQL() & "(status,0) <> 9 "

            ' Here is an example of the overlap test. An existing range 100 to 199 and a new range
            ' 150 to 250 match, because 100 <= 250 and 199 >= 150. A new range 200 to 250 does not
            ' match, because 199 >= 200 is false, so ranges that only touch at the ends are
            ' allowed.
            pDT = OpenDataTable(pSQLString, pDT, TableName, True)
            ' When no row matches, the function result is never assigned, so it returns its
            ' default of False.
            If pDT.Rows.Count <> 0 Then
                isDuplicateEntryForSameBr = True
            Else
                pDT = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDuplicateEntryForSameBr", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same overlap test as isDuplicateEntryForSameBr, but it matches only rows of other
    ''' branches. This lets a caller tell a clash inside the branch apart from a range already held
    ''' elsewhere.
    ''' </summary>
    Public Function isDuplicateEntryForOtherBr(ByVal pBranchId As Integer, ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal pEndNo As Integer) As Boolean

        Dim pDT As New DataTable
        Dim pSQLString As String
        Try
            pSQLString = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & pSeries.ToUpper.Replace("'", "''") & "' And StartingNo <= " & pEndNo & " And EndingNo >= " & pStartNo & " And DDPOInd=" & pDDPOInd & " And BranchCode<>" & pBranchId & " and " & GetIsNullForSQL() & "(status,0) <> 9"

            pDT = OpenDataTable(pSQLString, pDT, TableName, True)
            If pDT.Rows.Count <> 0 Then
                Return True
            Else
                pDT = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDuplicateEntryForOtherBr", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Joins DDPOBranchStock to Users so that each pending range is shown with the operator who
    ''' acted on it. A pDispRecdInd of 1 lists dispatches that wait for authorisation and have no
    ''' receiving operator yet, across all branches. A pDispRecdInd of 2 lists, for pBranchId only,
    ''' ranges that were dispatched and authorised and then received but whose receipt is not yet
    ''' authorised.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchId As Integer, ByVal pDispRecdInd As Int16, ByVal pDDPOInd As Int16) As DataTable
        Dim pSQLString As String
        Dim pDT As DataTable
        Try
            pSQLString = "Select D.Auto,D.Series,D.StartingNo,D.EndingNo,U.AlphaCode,U.Code From DDPOBranchStock D,Users U Where " & GetIsNullForSQL() & "(D.Status,0) <> 9 And D.DDPOInd=" & pDDPOInd & ""

            ' Limits the list to the given branch only at the receipt stage. At the dispatch stage
            ' the list covers every branch.
            If pDispRecdInd = 2 Then pSQLString = pSQLString & " And D.BranchCode=" & pBranchId
            If pDispRecdInd = 1 Then
                pSQLString = pSQLString & " And D.DispatchAuthorised=0 And D.ReceivedOpr Is Null And D.DispatchOpr=U.Code "
            ElseIf pDispRecdInd = 2 Then
                pSQLString = pSQLString & " And D.DispatchAuthorised=1 And D.ReceivedOpr Is Not Null And D.ReceivedAuthorised=0 And D.ReceivedOpr=U.Code "
            End If
            pDT = OpenDataTable(pSQLString, TableName, True)
            Return pDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists, in Auto order, the ranges sent to this branch whose dispatch is authorised but which
    ''' no operator has received yet. Ranges whose series is over are left out. Each row carries the
    ''' AlphaCode of the user matched through DispatchSpr.
    ''' </summary>
    Public Function GetListToMarkReceived(ByVal pBranchId As Integer, ByVal pDDPOInd As Int16) As DataTable
        Dim pDT As DataTable
        Dim pSQLString As String
        Try
            pSQLString = "Select D.Auto,D.Series,D.StartingNo,D.EndingNo,U.AlphaCode From DDPOBranchStock D,Users U Where DDPOInd=" & pDDPOInd & " And D.BranchCode=" & pBranchId & " And D.DispatchSpr=U.Code And D.DispatchAuthorised=1 And D.ReceivedAuthorised=0 And D.ReceivedOpr is Null And " & GetIsNullForSQL() & "(D.Status,0)<>9 And D.SeriesOver=0 Order By D.Auto "

            pDT = OpenDataTable(pSQLString, TableName, True)
            Return pDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReceived", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' True only when pInstrNo lies inside a range at this branch that has been received and
    ''' authorised and is not yet marked SeriesOver. The Series is trimmed before it is compared.
    ''' </summary>
    Public Function stockExists(ByVal pBranchId As Integer, ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pInstrNo As Integer) As Boolean
        Dim pDT As New DataTable
        Dim pSQLString As String

        Try

            pSQLString = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchId & " And UPPER(Series)='" & pSeries.Trim.ToUpper.Replace("'", "''") & "' And " & pInstrNo & " Between StartingNo And EndingNo And SeriesOver=0 And ReceivedAuthorised=1 And " & GetIsNullForSQL() & "(Status,0)<>9 And DDPOInd=" & pDDPOInd
            pDT = OpenDataTable(pSQLString, pDT, TableName, True)

            If pDT.Rows.Count > 0 Then
                Return True
            Else
                pDT = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "stockExists", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the range at this branch that contains pInstrNo and returns its Auto and EndingNo
    ''' through the ByRef arguments. These are left unchanged when nothing matches. The query has no
    ''' filter on status, SeriesOver or authorisation. When several rows match, the first row
    ''' returned is used.
    ''' </summary>
    Public Function GetEndingNoForBr_Series(ByVal pBranchId As Integer, ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pInstrNo As Integer, ByRef lgRtnAuto As Long, ByRef lgRtnEndingNo As Long) As Boolean

        Dim pSQLString As String
        Dim pDT As DataTable
        Try
            pSQLString = dbHelper.GetSelectQuery(TableName) & " Where DDPOInd=" & pDDPOInd & " And BranchCode=" & pBranchId & " And UPPER(Series)='" & pSeries.Trim.ToUpper.Replace("'", "''") & "' And " & pInstrNo & " Between StartingNo And EndingNo "
            pDT = OpenDataTable(pSQLString, TableName, True)
            If pDT.Rows.Count > 0 Then
                lgRtnAuto = pDT.Rows(0).Item("auto")
                lgRtnEndingNo = pDT.Rows(0).Item("EndingNo")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEndingNoForBr_Series", gModuleName, True)
        Finally
            If Not pDT Is Nothing Then pDT = Nothing
        End Try
    End Function

    Public Function UpdateSeriesOver(ByVal pBranchId As Integer, ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pInstrNo As Integer) As Boolean
        Dim pSQLString As String = ""
        Try
            pSQLString = " Update DDPOBranchStock Set SeriesOver =1 where DDPOInd=" & pDDPOInd & " And BranchCode=" & pBranchId & " And UPPER(Series)='" & pSeries.Trim.ToUpper.Replace("'", "''") & "' And " & pInstrNo & " Between StartingNo And EndingNo "
            ' Marks the whole range that contains pInstrNo as SeriesOver = 1. From then on,
            ' stockExists, GetListToMarkReceived and dDDPOStock.CheckDDStock no longer match that
            ' range. The result is True when ExecuteQuery returns a nonzero value.
            UpdateSeriesOver = ExecuteQuery(pSQLString, True, 180) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSeriesOver", gModuleName, True)
        End Try
    End Function

End Class
