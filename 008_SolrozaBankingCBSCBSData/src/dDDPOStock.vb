''' <summary>
''' Keeps the DDPOStock table, which holds central ranges of instrument numbers by Series and
''' DDPOInd, with an Authorised flag and a SeriesOver flag. New ranges are checked for overlaps,
''' saved with numbers from GetNextAutoNo, listed for authorisation and then offered as valid
''' series. CheckDDStock tests one instrument number against either this table or DDPOBranchStock,
''' the table that dDDPOBranchStock maintains. Rows with status 9 are left out of every lookup
''' except GetRecord.
''' </summary>
Public Class dDDPOStock
    Inherits DataCommon
    Protected Const gModName As String = "Solroza.Banking.CBS.CBSData.dDDPOStock"
    Protected Const TableName As String = "DDPOStock"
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
            Throw LANVOVEXError(ex, "GetRecord", gModName, True)
        End Try
    End Function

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
            Throw LANVOVEXError(ex, "GetRecord", gModName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the unauthorised ranges together with the user who entered each one. When the branch
    ''' record has UserDeptWiseAutho = 1, the list is limited to operators in the same user
    ''' department as the supervisor pSpr.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pDDPOInd As Int16, Optional pBranchCode As Integer = 0, Optional pSpr As Integer = 0) As DataTable
        Dim pSQLString As String
        Dim pDT As New DataTable
        Dim dBR As New dBranchMaster
        Dim lgUserDeptCode As Integer
        Dim strSQL1 As String = ""
        Try
            ' The branch lookup must return at least one row, because Rows(0) is read straight
            ' away. pBranchCode defaults to 0, so when it is omitted, branch 0 is looked up.
            pDT = dBR.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(pDT.Rows(0)("UserDeptWiseAutho")) AndAlso pDT.Rows(0)("UserDeptWiseAutho") = 1 Then
                lgUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                ' A supervisor with no department, where the department is null or 0, gets an
                ' empty table instead of the full list. For example, a supervisor in department 4
                ' sees only the ranges entered by operators of department 4.
                If lgUserDeptCode > 0 Then
                    strSQL1 = " and u.userdeptcode=" & lgUserDeptCode & " "
                Else
                    Return New DataTable
                End If
            End If
            pSQLString = _
            " Select Auto,Series,StartingNo,EndingNo,U.AlphaCode,U.Code From DDPOStock D,Users U " & _
            " Where U.Code = D.Operator And D.Authorised = 0 And " & _
            GetIsNullForSQL() & "(D.Status,0) <> 9 " & _
            " And DDPOInd=" & pDDPOInd & ""
            pSQLString += strSQL1
            pDT = OpenDataTable(pSQLString, TableName, True)
            Return pDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModName, True)
        End Try
    End Function

    Public Function isDuplicateEntry(ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pStartNo As Integer, _
    ByVal pEndNo As Integer) As Boolean

        Dim pDT As New DataTable
        Dim pSQLString As String
        Try
            ' An entry is a duplicate when an existing range of the same series and type overlaps
            ' pStartNo to pEndNo. Rows with status 9 are skipped.
            pSQLString = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & pSeries.ToUpper.Replace("'", "''") & "' And StartingNo <= " & pEndNo & " And EndingNo >= " & pStartNo & " And DDPOInd=" & pDDPOInd & " and isnull(status,0) <> 9 "
            pDT = OpenDataTable(pSQLString, pDT, TableName, True)
            ' When no overlapping row is found, the function falls through and returns False.
            If pDT.Rows.Count > 0 Then
                Return True
            Else
                pDT = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDuplicateEntry", gModName, True)
        End Try

    End Function
    ''' <summary>
    ''' Finds the range of the given Series and type that contains pStartNo, whatever its
    ''' authorisation or SeriesOver state. Only rows with status 9 are left out. The Series is
    ''' trimmed and upper-cased before the match.
    ''' </summary>
    Public Function GetRecordBySeries_No(ByVal pDDPOInd As Int16, ByVal pSeries As String, ByVal pStartNo As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim pSQLString As String
        Try
            pSQLString = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & pSeries.Trim.ToUpper.Replace("'", "''") & "' And DDPOInd=" & pDDPOInd & " And " & pStartNo & " Between StartingNo And EndingNo and " & GetIsNullForSQL() & "(status,0) <> 9 "
            Return OpenDataTable(pSQLString, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySeries_No", gModName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns only the ranges that are authorised, not yet over and not status 9, sorted by Series
    ''' and then by StartingNo for display.
    ''' </summary>
    Public Function GetValidSeriesList(ByVal pDDPOInd As Int16) As DataTable
        Dim pSQLString As String
        Try
            pSQLString = _
            " Select Series,StartingNo,EndingNo,Auto From DDPOStock" & _
            " Where SeriesOver = 0 And Authorised = 1 And " & _
            GetIsNullForSQL() & "(Status,0) <> 9 And DDPOInd=" & pDDPOInd & " Order By Series,StartingNo "
            Return OpenDataTable(pSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidSeriesList", gModName, True)
        End Try
    End Function

    Public Function CheckDDStock(ByVal intDDPOInd As Int16, ByVal blnChkFromHOStock As Boolean, ByVal lgBranchId As Int32, ByVal strAlpha As String, ByVal lgInstrumentNo As Int32) As Boolean
        Dim pSQLString As String
        Dim pDT As New DataTable
        Dim pTableName As String

        Dim mWhere As String = ""
        Dim mSerieOverCheckWhere As String = ""

        Try

            pTableName = ""
            ' blnChkFromHOStock selects the table. When it is True, the check runs against
            ' DDPOStock, needs Authorised = 1 and ignores lgBranchId. When it is False, the check
            ' runs against DDPOBranchStock for lgBranchId and needs both the dispatch and the
            ' receipt to be authorised. In both cases the range must contain lgInstrumentNo and
            ' must not be SeriesOver.
            If blnChkFromHOStock = True Then
                pTableName = TableName
            Else
                pTableName = "DDPOBranchStock"
            End If
            If blnChkFromHOStock = True Then
                mWhere = dbHelper.GetSelectQuery(pTableName) & " Where DDPOInd=" & intDDPOInd & " And UPPER(Series)='" & strAlpha.ToUpper.Replace("'", "''") & "' And " & lgInstrumentNo & " Between StartingNo And EndingNo  And " & GetIsNullForSQL() & "(Status,0)<>9 And Authorised=1 And SeriesOver=0"
            Else
                mWhere = dbHelper.GetSelectQuery(pTableName) & " Where BranchCode=" & lgBranchId & " And DDPOInd=" & intDDPOInd & " And UPPER(Series)='" & strAlpha.ToUpper.Replace("'", "''") & "' And " & lgInstrumentNo & " Between StartingNo And EndingNo  And DispatchAuthorised=1 And " & GetIsNullForSQL() & "(Status,0)<>9  And ReceivedAuthorised=1  And SeriesOver=0 "
            End If
            pSQLString = mWhere
            pDT = OpenDataTable(pSQLString, pDT, TableName, True)

            ' Any matching range makes the result True. When nothing matches, the function returns
            ' its default of False.
            If pDT.Rows.Count > 0 Then
                Return True
            Else
                pDT = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidSeriesList", gModName, True)
        End Try
    End Function

End Class
