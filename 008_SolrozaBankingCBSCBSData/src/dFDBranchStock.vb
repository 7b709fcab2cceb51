''' <summary>
''' Reads and saves FDBranchStock rows, each a range of instrument numbers from StartingNo to
''' EndingNo in a series for one branch. Each row carries dispatch and receipt operators with their
''' authorised flags, a SeriesOver flag and a status. Most checks ask whether a number falls inside
''' some range using an inclusive BETWEEN, and they differ in which flags they also require. New
''' rows are numbered on save from GetNextAutoNo, and one listing reads DDPOBranchStock instead in
''' two of its modes. Errors are rethrown through LANVOVEXError.
''' </summary>
Public Class dFDBranchStock
    Inherits DataCommon


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDBranchStock"
    Protected Const TableName As String = "FDBranchStock"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A non-blank sQuery replaces the lookup by Auto. Unlike GetRecord in the other tables, dt is
    ''' passed on to OpenDataTable.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strQuery As String

            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where Auto=" & pAutoNo
            Else
                strQuery = sQuery
            End If
            Return OpenDataTable(strQuery, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iNextAutoNo As Integer
            ' Numbering is one sequence for the whole table rather than one per branch. The value
            ' from GetNextAutoNo goes to the first added row and each later added row gets one
            ' more, e.g. 41, 42 and 43 for three new rows, while modified rows keep their Auto.
            iNextAutoNo = GetNextAutoNo(TableName)

            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = iNextAutoNo
                    iNextAutoNo = iNextAutoNo + 1
                End If
            Next
            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when pStartNo falls inside an existing range of the same series at the same
    ''' branch, with the series compared case-insensitively and rows of any status counted. Example:
    ''' with a range 100 to 199, a start of 150 or 199 is a duplicate and 200 is not.
    ''' </summary>
    Public Function isDuplicateEntryForSameBr(ByVal pBranchId As Integer, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal pEndNo As Integer) As Boolean
        Dim myDt As New DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & Replace(pSeries.ToUpper, "'", "''") & "' And " & pStartNo & " Between StartingNo And EndingNo And BranchCode=" & pBranchId
            myDt = OpenDataTable(strQuery, myDt, TableName, True)
            ' A Nothing result is read as no overlap rather than as an error.
            If Not myDt Is Nothing Then
                If myDt.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDuplicateEntryForSameBr", gModuleName, True)
        Finally
            myDt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same inclusive range test as isDuplicateEntryForSameBr, but over every branch
    ''' except pBranchId.
    ''' </summary>
    Public Function isDuplicateEntryForOtherBr(ByVal pBranchId As Integer, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal pEndNo As Integer) As Boolean
        Dim myDt As New DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & Replace(pSeries.ToUpper, "'", "''") & "' And " & pStartNo & " Between StartingNo And EndingNo And BranchCode<>" & pBranchId
            myDt = OpenDataTable(strQuery, myDt, TableName, True)
            If Not myDt Is Nothing Then
                If myDt.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDuplicateEntryForOtherBr", gModuleName, True)
        Finally
            myDt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Lists ranges still awaiting authorisation, each with the user who did the step. With
    ''' pDispRecdInd 1 it shows dispatches not yet authorised and not yet received across all
    ''' branches, joined to the dispatching operator. With 2 it shows, for pBranchId only,
    ''' dispatched ranges whose receipt is recorded but not authorised, joined to the receiving
    ''' operator.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchId As Integer, ByVal pDispRecdInd As Int16) As DataTable
        Try
            Dim strQuery As String
            strQuery = "Select D.Auto,D.Series,D.StartingNo,D.EndingNo,U.AlphaCode,U.Code,D.SchemeCode From FDBranchStock D,Users U Where " & GetIsNullForSQL() & "(D.Status,0) <> 9"
            ' The branch filter is added only in mode 2, so mode 1 ignores pBranchId.
            If pDispRecdInd = 2 Then
                strQuery = strQuery & " And D.BranchCode=" & pBranchId
            End If
            If pDispRecdInd = 1 Then
                strQuery = strQuery & " And D.DispatchAuthorised=0 And D.ReceivedOpr Is Null"
                strQuery = strQuery & " And D.DispatchOpr=U.Code"
            ElseIf pDispRecdInd = 2 Then 'For Branch
                strQuery = strQuery & " And D.DispatchAuthorised=1 And D.ReceivedOpr Is Not Null And D.ReceivedAuthorised=0 And D.ReceivedOpr=U.Code"
            End If

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The default mode 3 reads FDBranchStock, while modes 1 and 2 read DDPOBranchStock and keep
    ''' rows whose ddPoInd, with null taken as 0, equals the mode. In each case the range must be
    ''' dispatched and authorised, not yet received, not status 9 and not SeriesOver, with the user
    ''' matched on DispatchSpr and rows ordered by Auto. The result table is named FDBranchStock in
    ''' every mode.
    ''' </summary>
    Public Function GetListToMarkReceived(ByVal pBranchId As Integer, Optional ByVal DDPOFD As Integer = 3) As DataTable
        Dim strQuery As String
        Try
            If DDPOFD = 3 Then
                strQuery = "Select D.Auto,D.Series,D.StartingNo,D.EndingNo,U.AlphaCode From FDBranchStock D,Users U Where D.BranchCode=" & pBranchId & " And D.DispatchSpr=U.Code And D.DispatchAuthorised=1 And D.ReceivedAuthorised=0 And D.ReceivedOpr is Null And " & GetIsNullForSQL() & "(D.Status,0)<>9 And D.SeriesOver=0 Order By D.Auto"
            ElseIf DDPOFD = 1 Then
                strQuery = "Select D.Auto,D.Series,D.StartingNo,D.EndingNo,U.AlphaCode From DDPOBranchStock D,Users U Where D.BranchCode=" & pBranchId & " And D.DispatchSpr=U.Code And D.DispatchAuthorised=1 And D.ReceivedAuthorised=0 And D.ReceivedOpr is Null And " & GetIsNullForSQL() & "(D.Status,0)<>9 And D.SeriesOver=0 and " & GetIsNullForSQL() & "(ddPoInd,0) = 1   Order By D.Auto"
            ElseIf DDPOFD = 2 Then
                strQuery = "Select D.Auto,D.Series,D.StartingNo,D.EndingNo,U.AlphaCode From DDPOBranchStock D,Users U Where D.BranchCode=" & pBranchId & " And D.DispatchSpr=U.Code And D.DispatchAuthorised=1 And D.ReceivedAuthorised=0 And D.ReceivedOpr is Null And " & GetIsNullForSQL() & "(D.Status,0)<>9 And D.SeriesOver=0 and " & GetIsNullForSQL() & "(ddPoInd,0) = 2   Order By D.Auto"
            End If

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReceived", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the number lies in an inclusive range of the series at the branch
    ''' whose receipt is authorised, whose SeriesOver is 0 and whose status is not 9. Example: a
    ''' range 500 to 549 gives True for 549 and False for 550, and gives False for any number once
    ''' SeriesOver is 1.
    ''' </summary>
    Public Function stockExists(ByVal pBranchId As Integer, ByVal pSeries As String, ByVal pInstrNo As Integer) As Boolean
        Dim myDt As New DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchId & " And UPPER(Series)='" & Replace(pSeries.ToUpper, "'", "''") & "' And " & pInstrNo & " Between StartingNo And EndingNo And SeriesOver=0 And ReceivedAuthorised=1 And " & GetIsNullForSQL() & "(Status,0)<>9"
            myDt = OpenDataTable(strQuery, TableName, True)

            If Not myDt Is Nothing Then
                If myDt.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "stockExists", gModuleName, True)
        Finally
            ' The table is cleared and disposed here because only the Boolean leaves the method.
            If Not myDt Is Nothing Then
                myDt.Clear()
                myDt.Dispose()
                myDt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the same range test as stockExists but without the SeriesOver, receipt and status
    ''' conditions, so a number in a finished or unreceived range still counts as valid.
    ''' </summary>
    Public Function IsReceiptAlphaNumberValid(ByVal pBranchCode As Int32, ByVal pReceiptAlpha As String, ByVal pReceiptNumber As Integer) As Boolean
        Dim myDt As New DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName)
            strQuery = strQuery & " where branchcode = " & pBranchCode & " and UPPER(Series) = '" & Replace(pReceiptAlpha.ToUpper, "'", "''") & "' "
            strQuery = strQuery & " and " & pReceiptNumber & " between StartingNo and EndingNo "

            myDt = OpenDataTable(strQuery, myDt, TableName, True)

            If myDt Is Nothing Then
                Return False
            Else
                If myDt.Rows.Count = 0 Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReceiptAlphaNumberValid", gModuleName, True)
        Finally
            If Not myDt Is Nothing Then
                myDt.Clear()
                myDt.Dispose()
                myDt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Matches only a range whose EndingNo equals the number, so with a range 100 to 199 it returns
    ''' True for 199 and False for 150.
    ''' </summary>
    Public Function IsReceiptAlphaNumberLast(ByVal pBranchCode As Int32, ByVal pReceiptAlpha As String, ByVal pReceiptNumber As Integer) As Boolean
        Dim myDt As New DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName)
            strQuery = strQuery & " where branchcode = " & pBranchCode & " and UPPER(Series) = '" & Replace(pReceiptAlpha.ToUpper, "'", "''") & "' "
            strQuery = strQuery & " and EndingNo = " & pReceiptNumber
            myDt = OpenDataTable(strQuery, myDt, TableName, True)
            If myDt Is Nothing Then
                Return False
            Else
                If myDt.Rows.Count = 0 Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReceiptAlphaNumberLast", gModuleName, True)
        Finally
            If Not myDt Is Nothing Then
                myDt.Clear()
                myDt.Dispose()
                myDt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns every range at the branch that contains the number, with no flag filters. Setting
    ''' myDt to Nothing in Finally does not affect the caller, since the return value is taken first
    ''' and this table is not disposed.
    ''' </summary>
    Public Function GetRecToMarkAsStockOver(ByVal pBranchCode As Int32, ByVal pReceiptAlpha As String, ByVal pReceiptNumber As Integer) As DataTable
        Dim myDt As New DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery(TableName)
            strQuery = strQuery & " where branchcode = " & pBranchCode & " and UPPER(Series) = '" & Replace(pReceiptAlpha.ToUpper, "'", "''") & "' "
            strQuery = strQuery & " and " & pReceiptNumber & " between StartingNo and EndingNo "

            myDt = OpenDataTable(strQuery, myDt, TableName, True)
            Return myDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecToMarkAsStockOver", gModuleName, True)
        Finally
            myDt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Finds the next series for a branch and scheme in two passes. The first pass takes the
    ''' highest FDAuto among ranges with SeriesOver 1, or 0 when there are none. The second returns
    ''' the still-open ranges with a higher FDAuto in ascending order. Example: finished ranges at
    ''' FDAuto 3 and 5 and open ones at 4, 6 and 7 give 6 then 7, and 4 is skipped.
    ''' </summary>
    Public Function GetNextAvailableSeriesForBranchScheme(ByVal pBranchCode As Integer, ByVal pSchemeType As Int16) As DataTable
        Dim myDt As New DataTable
        Dim iLastActiveAuto As Integer
        Try
            Dim strQuery As String
            ' The scheme is matched through AccountType, whose AlphaCode must equal the range's
            ' SchemeAlpha and whose Code must equal the scheme type.
            strQuery = " Select a.* from FDBranchStock a, AccountType b where a.BranchCode = " & pBranchCode & " and  a.SchemeAlpha =  b.AlphaCode  and b.Code = " & CType(pSchemeType, Int32) & " and a.SeriesOver = 1 "
            strQuery = strQuery & "Order by FDAuto desc "
            myDt = OpenDataTable(strQuery, myDt, TableName, True)
            If myDt Is Nothing Then
                iLastActiveAuto = 0
            Else
                If myDt.Rows.Count = 0 Then
                    iLastActiveAuto = 0
                Else
                    iLastActiveAuto = CType(myDt.Rows(0)("FDAuto"), Integer)
                End If
            End If
            strQuery = " Select a.* from FDBranchStock a , accounttype b where BranchCode = " & pBranchCode & " and  a.SchemeAlpha = b.AlphaCode  and b.Code = " & CType(pSchemeType, Int32) & " and a.SeriesOver = 0 " & " and a.FDAuto > " & iLastActiveAuto & " Order by FDAuto asc "
            myDt = OpenDataTable(strQuery, myDt, TableName, True)
            Return myDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAvailableSeriesForBranchScheme", gModuleName, True)
        Finally
            myDt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists ranges by SchemeCode. A non-blank sQuery is run instead, and dt is passed on to
    ''' OpenDataTable.
    ''' </summary>
    Public Function GetListByScheme(ByVal pScheme As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strQuery As String
            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where SchemeCode=" & pScheme
            Else
                strQuery = sQuery
            End If
            Return OpenDataTable(strQuery, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByScheme", gModuleName, True)
        End Try
    End Function

End Class
