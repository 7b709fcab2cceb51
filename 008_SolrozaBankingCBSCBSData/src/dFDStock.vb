' Tracks FD receipt stock as numbered ranges per series in FDStock, with checks against
' FDBranchStock. Series always match case-insensitively, and rows at status 9 are ignored. Before
' stock is added, isDuplicateEntry rejects any overlapping range. CheckFDStock confirms that an
' instrument number lies inside an authorised, open range at head office or at a branch. The
' authorisation list is narrowed by the operator's department when the branch enables it.
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dFDStock
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDStock"
    Protected Const TableName As String = "FDStock"

    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String
            If (sQuery.Trim = "") Then
                Sql = dbHelper.GetSelectQuery(TableName) & " where Auto=" & pAutoNo
            Else
                Sql = sQuery
            End If
            Return OpenDataTable(Sql, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim Auto As Integer
            ' All added rows get consecutive numbers from a single GetNextAutoNo call, starting at
            ' the value it returns.
            Auto = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = Auto
                    Auto = Auto + 1
                End If
            Next dr

            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A series counts as a duplicate when any row with status other than 9 has the same series,
    ''' ignoring case, and a range overlapping pStartNo to pEndNo. For example, existing stock A
    ''' 100-199 makes A 150-249 or A 1-200 a duplicate.
    ''' </summary>
    Public Function isDuplicateEntry(ByVal pSeries As String, ByVal pStartNo As Integer, ByVal pEndNo As Integer) As Boolean
        Dim dt As New DataTable
        Try
            Dim Sql As String

            ' Two inclusive ranges overlap when the stored start is no greater than the new end
            ' and the stored end is no less than the new start. Existing 100-199 against a new
            ' 200-249 fails the second test, so adjacent ranges are allowed.
            Sql = "Select * From FDStock Where UPPER(Series)='" & pSeries.ToUpper.Replace("'", "''") & _
                  "' And StartingNo <= " & pEndNo & " And EndingNo >= " & pStartNo & " And " & GetIsNullForSQL() & "(Status,0)<>9"
            dt = OpenDataTable(Sql, TableName, True)

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDuplicateEntry", gModuleName, True)
        Finally
            dt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows whose range contains pStartNo.
    ''' </summary>
    Public Function GetRecordBySeries_No(ByVal pSeries As String, ByVal pStartNo As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String

            ' With stock A 100-199, a start of 150 or of 199 finds that row, and 200 finds
            ' nothing.
            Sql = dbHelper.GetSelectQuery(TableName) & " Where UPPER(Series)='" & pSeries.ToUpper.Replace("'", "''") & _
                  "' And " & pStartNo & " Between StartingNo And EndingNo And " & GetIsNullForSQL() & "(Status,0)<>9"
            Return OpenDataTable(Sql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySeries_No", gModuleName, True)
        End Try
    End Function
    '' For FD opening where TrnFDSeries Validations
    Public Function GetValidSeriesList() As DataTable
        Try
            Dim Sql As String

            ' SeriesOver and Authorised are compared without null handling, so rows where either
            ' is null are left out. Ordering by series and then start number lists each series'
            ' ranges in sequence.
            Sql = "Select Series,StartingNo,EndingNo,Auto From FDStock Where SeriesOver = 0 And Authorised = 1 And " & GetIsNullForSQL() & "(Status,0) <> 9 Order By Series,StartingNo"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidSeriesList", gModuleName, True)
        End Try
    End Function

    Public Function CheckFDStock(ByVal blnChkFromHOStock As Boolean, ByVal lgBranchId As Int32, ByVal strAlpha As String, _
        ByVal lgInstrumentNo As Int32) As Boolean

        Dim strCriteria As String = ""
        Dim dtSeriesDetails As New DataTable
        Dim strTableName As String = ""

        Try
            CheckFDStock = False
            ' Head-office stock requires Authorised = 1. Branch stock also has to belong to
            ' lgBranchId and be both dispatch- and receipt-authorised. Both require status other
            ' than 9 and a null or 0 SeriesOver. In either case the instrument number has to lie
            ' inside the range, ends included.
            If blnChkFromHOStock Then
                strTableName = TableName
            Else
                strTableName = "FDBranchStock"
            End If

            If blnChkFromHOStock Then
                strCriteria = dbHelper.GetSelectQuery(strTableName) & " Where UPPER(Series)='" & strAlpha.ToUpper.Replace("'", "''") & _
                    "' And " & lgInstrumentNo & " Between StartingNo And EndingNo And " & GetIsNullForSQL() & "(Status,0)<>9 And Authorised=1 And " & GetIsNullForSQL() & "(SeriesOver,0)=0"
            Else
                strCriteria = dbHelper.GetSelectQuery(strTableName) & " Where BranchCode=" & lgBranchId & _
                              " And UPPER(Series)='" & strAlpha.ToUpper.Replace("'", "''") & "' And " & lgInstrumentNo & _
                             " Between StartingNo And EndingNo And DispatchAuthorised=1 And " & GetIsNullForSQL() & "(Status,0)<>9"
                strCriteria = strCriteria & " And ReceivedAuthorised=1  And " & GetIsNullForSQL() & "(SeriesOver,0)=0"
            End If

            dtSeriesDetails = OpenDataTable(strCriteria, dtSeriesDetails, TableName, True)

            If dtSeriesDetails IsNot Nothing Then
                If dtSeriesDetails.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckFDStock", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim dtBranch As New DataTable
        Dim objdBranchMaster As New dBranchMaster
        Dim Sql As String
        Dim Dept As Integer
        Dim strCriteria As String = ""

        Try
            dtBranch = objdBranchMaster.GetRecord(pBranchCode, Nothing)

            ' When the branch enables department-wise authorisation, only stock entered by users
            ' in pSpr's department is listed. A user with no department gets an empty table.
            ' pBranchCode only selects this setting and does not filter the stock rows.
            If Not (IsDBNull(dtBranch.Rows(0).Item("UserDeptWiseAutho"))) Then
                If dtBranch.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    Dept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If Dept > 0 Then
                        strCriteria = " and u.userdeptcode=" & Dept & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Stock waiting for authorisation has Authorised = 0 and a status other than 9. The
            ' join to Users supplies the entering operator's AlphaCode and Code.
            Sql = "Select Auto,SchemeAlpha,Series,StartingNo,EndingNo,U.AlphaCode,U.Code From FDStock D,Users U " & _
                  "Where U.Code = D.Operator And D.Authorised = 0 And " & GetIsNullForSQL() & "(D.Status,0) <> 9"

            Sql = Sql & strCriteria

            Return OpenDataTable(Sql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try

    End Function

End Class
