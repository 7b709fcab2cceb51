' Reads and writes IBIT rows through DataCommon's OpenDataTable, UpdateDataTable and ExecuteQuery,
' each query starting from dbHelper.GetSelectQuery or literal SQL and adding WHERE clauses.
' Lookups find a row by its originating or responding auto number, by its code, year and number
' key, or as pending items for the referenced branch. Before new rows are saved, each gets its
' IBITNo from the LastNumber counter held by dIBITDetails. Splitting runs across several methods:
' GetListToSplit lists parents whose IsEntrySplit is 0, GetListForIBITSplitAutho lists parents
' marked 2, GetSplittedRecords returns their status-10 children, and UpdateSplittedRecord settles
' a parent together with its children.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Text
Imports System.Data.OracleClient

''' <summary>
''' Data access for the IBIT table. Queries are built by concatenating argument values into SQL
''' text, and each error is rethrown through LANVOVEXError with the method name.
''' </summary>
Public Class dIBIT
    Inherits DataCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError. TableName is used both as the select source and as the
    ''' name of the DataTable that OpenDataTable fills.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIBIT"
    Protected Const TableName As String = "IBIT"

    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"

    ''' <summary>
    ''' Matches a single auto-numbered entry. The IBIT type decides which branch, auto number and
    ''' date columns are compared, so the same row can be found from the originating side or from
    ''' the responding side. A non-Nothing sQuery replaces the whole built query. It is never
    ''' written back, even though it is passed ByRef.
    ''' </summary>
    Public Function GetRecordByAutoNo(ByVal pIBITType As EnumClass.IBITOrgRespEnum, ByVal iBranchCode As Int32, ByVal vTrnDate As Object, ByVal lgAutoNo As Int32, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim StrSelectQuery As String = ""
            If IsNothing(sQuery) = True Then
                ' Originating entries are keyed by their own branch, DailyAuto and TrnDate.
                If pIBITType = EnumClass.IBITOrgRespEnum.IBITOrgCreditor Or pIBITType = EnumClass.IBITOrgRespEnum.IBITOrgDebtor Then
                    StrSelectQuery = dbHelper.GetSelectQuery(TableName) & " Where BranchCode = " & iBranchCode & _
                                    " And DailyAuto=" & lgAutoNo & " And TrnDate='" & GetDateStringForSQL(CType(vTrnDate, Date), False) & "'"

                ElseIf pIBITType = EnumClass.IBITOrgRespEnum.IBITRespCreditor Or pIBITType = EnumClass.IBITOrgRespEnum.IBITRespDebtor Then
                    StrSelectQuery = dbHelper.GetSelectQuery(TableName) & " Where RefBranch = " & iBranchCode & _
                                    " And RespondAuto=" & lgAutoNo & " And RespondDate='" & GetDateStringForSQL(CType(vTrnDate, Date), False) & "'"

                ElseIf pIBITType = EnumClass.IBITOrgRespEnum.AuthoRespCreditor Or pIBITType = EnumClass.IBITOrgRespEnum.AuthoRespDebtor Then
                    StrSelectQuery = dbHelper.GetSelectQuery(TableName) & " Where BranchCode = " & iBranchCode & _
                                    " And RespondAuto=" & lgAutoNo & " And TrnDate='" & GetDateStringForSQL(CType(vTrnDate, Date), False) & "'"

                End If
            Else
                ' A caller-supplied query is used as is, and none of the arguments above are
                ' applied.
                StrSelectQuery = CStr(sQuery)
            End If

            Return OpenDataTable(StrSelectQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up by the natural key of branch, IBITCode, year and IBITNo, which is the same key that
    ''' InsertUpdateRecord numbers and UpdateSplittedRecord updates by.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchCode As Int32, ByVal iCode As Int32, ByVal iYear As Int32, ByVal iNumber As Int32, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim StrSelectQuery As String
            If IsNothing(sQuery) = True Then
                StrSelectQuery = dbHelper.GetSelectQuery(TableName) & " where BranchCode = " & iBranchCode & _
                                  " and IBITCode = " & iCode & _
                                  " and year = " & iYear & _
                                  " and IBITNo = " & iNumber
            Else
                StrSelectQuery = CStr(sQuery)
            End If
            Return OpenDataTable(StrSelectQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds an entry that another branch raised against iBranchCode (Refbranch) and that this
    ''' branch may still answer. The entry must be authorised, must not have status 9, and must not
    ''' yet be authorised in the referenced branch.
    ''' </summary>
    Public Function GetRecordForResponse(ByVal iBranchCode As Int32, ByVal pIBITYear As Object, _
                                         ByVal pIBITCode As Int32, ByVal pNumber As Int32, _
                                         ByVal pRespCrOrDr As EnumClass.IBITOrgRespEnum, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim StrSelectQuery As String
            If IsNothing(sQuery) = True Then
                StrSelectQuery = dbHelper.GetSelectQuery(TableName) & " Where Refbranch = " & iBranchCode
                StrSelectQuery = StrSelectQuery & " And Year = " & pIBITYear & " And IBITCode = " & pIBITCode & " And IBITNo = " & pNumber
                ' Creditor responses match Ind 1 and debtor responses match Ind 2. Any other enum
                ' value adds no Ind filter, so both sides are returned.
                If pRespCrOrDr = EnumClass.IBITOrgRespEnum.IBITRespCreditor Then
                    StrSelectQuery = StrSelectQuery & " And  Ind  = " & 1
                ElseIf pRespCrOrDr = EnumClass.IBITOrgRespEnum.IBITRespDebtor Then
                    StrSelectQuery = StrSelectQuery & " And  Ind  = " & 2
                End If
                StrSelectQuery = StrSelectQuery & " And  (IsAuthoInRefBranch=0 Or IsAuthoInRefBranch Is NULL)"
                StrSelectQuery = StrSelectQuery & " And " & GetIsNullForSQL() & "(Status,0)<>9" & _
                " And Authorised=1"
            Else
                StrSelectQuery = CStr(sQuery)
            End If
            Return OpenDataTable(StrSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForResponse", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Numbers new rows before saving them. For each Added row, the dIBITDetails record for its
    ''' IBITCODE is read, the row takes LastNumber + 1, and the incremented counter is saved back.
    ''' For example, a stored LastNumber of 41 gives the row IBITNo 42 and saves 42 as the new
    ''' LastNumber. Modified and deleted rows skip numbering and go straight to UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim objdIBITDetails As New dIBITDetails
            Dim pdt As DataTable
            Dim tmprow As DataRow
            For Each tmprow In rs.Rows
                ' Only Added rows are numbered, so existing rows keep their IBITNo when the table
                ' is saved again.
                If tmprow.RowState = DataRowState.Added Then
                    pdt = objdIBITDetails.GetRecord(tmprow("IBITCODE"))
                    If pdt IsNot Nothing Then
                        tmprow("IBITNo") = pdt.Rows(0)("LastNumber") + 1
                        pdt.Rows(0)("LastNumber") = pdt.Rows(0)("LastNumber") + 1
                        Dim blnResult As Boolean = objdIBITDetails.InsertUpdateRecord(pdt)
                    End If
                End If
            Next
            pdt = Nothing
            objdIBITDetails = Nothing

            ' The save happens after numbering, so new rows reach the database with their IBITNo
            ' already set.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists this branch's entries of the given Ind whose status is null or 0. Callers must check
    ''' for Nothing, because both a missing table and an empty result return Nothing rather than an
    ''' empty table.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pListFor As EnumClass.IBITOrgRespEnum, _
                                      ByVal pBranchCode As Int32) As DataTable
        Dim pDt As DataTable
        Try
            Dim SqlStr As String
            SqlStr = dbHelper.GetSelectQuery(TableName) & " where (status is null or status = 0) "
            ' Concatenating the enum writes its numeric value, which is compared with the ind
            ' column.
            SqlStr &= " and ind = " & pListFor
            SqlStr &= " and branchcode = " & pBranchCode

            pDt = OpenDataTable(SqlStr, TableName, True)
            If pDt Is Nothing Then
                Return Nothing
            ElseIf pDt.Rows.Count <= 0 Then
                Return Nothing
            Else
                Return (pDt)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists entries this branch (refbranch) received that can still be split. They must have
    ''' status 1 or 2, be authorised, not themselves be split children (SplitIBITNumber null or 0),
    ''' and not be marked for splitting (IsEntrySplit null or 0). The rows are ordered by year and
    ''' number.
    ''' </summary>
    Public Function GetListToSplit(ByVal pListFor As EnumClass.IBITOrgRespEnum, _
                                      ByVal pBranchCode As Int32) As DataTable
        Try
            Dim StrQuery As String = ""

            StrQuery = " Select a.dailyauto,a.IBITCode,a.Year, "
            StrQuery &= " a.IBITNo,a.amount,a.BranchCode,a.trndate  "

            StrQuery &= "  from IBIT a where a.ind = " & pListFor & _
            " and a.status in (1,2) and a.authorised = 1 and ( refbranch is not null and refbranch <> 0 )" & _
            " and ( a.SplitIBITNumber is null or a.SplitIBITNumber =0)" & _
            " and refbranch = " & pBranchCode & _
            " and " & GetIsNullForSQL() & "(IsEntrySplit,0)=0"

            StrQuery &= " order by a.year,a.IBITNo "
            Return OpenDataTable(StrQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSplit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the IBITNo values of the rows split from the given entry as one comma-separated
    ''' string, skipping status 9. Children 15 and 16 build "15,16," and the trailing comma is cut
    ''' to give "15,16". When there are no children, the result is "".
    ''' </summary>
    Public Function GetSplitIBITNoFromOriginateIBITNo(ByVal IBITNo As Int64) As String
        Dim dt As DataTable
        Dim i As Integer
        Dim SplitIBITNumber As String = ""
        Try
            dt = OpenDataTable("SElect IBITNo from IBIT where SplitIBITNumber = " & IBITNo & " and " & GetIsNullForSQL() & "(status,0) <> 9 ", "", True)
            If dt.Rows.Count <> 0 Then
                For i = 0 To dt.Rows.Count - 1
                    SplitIBITNumber = SplitIBITNumber & dt.Rows(i)("IBITNo").ToString & ","
                Next
                ' This removes exactly the one comma added after the last number.
                If SplitIBITNumber <> "" Then
                    SplitIBITNumber = Left(SplitIBITNumber, SplitIBITNumber.Length - 1)
                End If
            End If
            Return SplitIBITNumber
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSplitIBITNoFromOriginateIBITNo", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Entries raised against this branch on the given date that are authorised, not status 9, and
    ''' still have no RespondAuto, meaning no response has been recorded yet.
    ''' </summary>
    Public Function GetPendingResponseList(ByVal iBranchCode As Int32, ByVal pIBITDate As Date, ByVal pRespCrOrDr As EnumClass.IBITOrgRespEnum) As DataTable
        Try
            Dim StrSelectQuery As String
            StrSelectQuery = dbHelper.GetSelectQuery(TableName) & " Where Refbranch = " & iBranchCode & _
                             " And Authorised=1" & _
                             " And " & GetIsNullForSQL() & "(Status,0)<>9 " & _
                             " And " & GetIsNullForSQL() & "(RespondAuto,0)=0 and trndate='" & GetDateStringForSQL(pIBITDate, False) & "' "

            Return OpenDataTable(StrSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingResponseList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Parents with IsEntrySplit 2 for this branch, on both sides (ind 1 shown as CR, ind 2 as DR),
    ''' with status 1 or 2. A parent stays here until UpdateSplittedRecord sets IsEntrySplit to 1 or
    ''' back to 0.
    ''' </summary>
    Public Function GetListForIBITSplitAutho(ByVal pBranchCode As Int32) As DataTable
        Dim StrQuery As String = ""
        Try
            StrQuery = " Select a.dailyauto,a.IBITCode,a.Year, "
            StrQuery &= " a.IBITNo,a.amount,a.BranchCode,a.trndate,a.ind,case a.ind when 1 then 'CR' when 2 then 'DR' end CRDR "
            StrQuery &= "  from IBIT a where a.ind in (1,2) and a.status in (1,2) "
            StrQuery &= " and a.authorised = 1 and refbranch = " & pBranchCode & _
            " and " & GetIsNullForSQL() & "(IsEntrySplit,0)=2 "

            StrQuery &= " order by a.year,a.IBITNo "
            Return OpenDataTable(StrQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForIBITSplitAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Children produced from one parent: rows whose SplitIBITNumber equals the parent's IBITNo and
    ''' whose status is 10, which is the same set that UpdateSplittedRecord changes.
    ''' </summary>
    Public Function GetSplittedRecords(ByVal pBranchCode As Int32, ByVal SplitIBITNumber As Int32, ByVal ind As Short) As DataTable
        Dim StrQuery As String = ""
        Try

            StrQuery = " Select a.IBITCode,a.Year, "
            StrQuery &= " a.IBITNo,a.amount,a.BranchCode,a.trndate,a.ind "

            StrQuery &= "  from IBIT a where a.ind = " & ind & " and a.status =10 "
            StrQuery &= " and a.authorised = 1 and a.SplitIBITNumber = " & SplitIBITNumber & " and refbranch = " & pBranchCode

            StrQuery &= " order by a.year,a.IBITNo "
            Return OpenDataTable(StrQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSplittedRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Settles a split. passReject 1 marks the parent IsEntrySplit=1 and moves its status-10
    ''' children to status ind. passReject 2 resets the parent to 0, so it shows in GetListToSplit
    ''' again, and sets the children to status 9. Both paths stamp issueSpr on every row they
    ''' change.
    ''' </summary>
    Public Function UpdateSplittedRecord(ByVal passReject As Short, ByVal ibitCode As Int32, ByVal ibitYear As Int32, ByVal ibitNo As Int32, ByVal pBranchCode As Int32, ByVal issueSpr As Int32, ByVal ind As Short) As Boolean
        Dim sqlStr As New StringBuilder
        Try
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    Select Case passReject
                        Case 1
                            sqlStr.Append(" update ibit set IsEntrySplit=1,issuesupervisor=" & issueSpr & _
                                          " where ind= " & ind & " and BranchCode=" & pBranchCode & _
                                          "  and IBITCode=" & ibitCode & " and year=" & ibitYear & " and IBITNo=" & ibitNo)
                            ExecuteQuery(sqlStr.ToString, True, 180)
                            ' The builder is cleared so the second statement is not appended to
                            ' the first one that was already run.
                            sqlStr.Length = 0
                            ' Children are found by SplitIBITNumber = ibitNo together with ind and
                            ' branch. Because of the Status=10 filter, children that were already
                            ' settled are not touched again.
                            sqlStr.Append(" update ibit set Status=" & ind & ",issuesupervisor=" & issueSpr & _
                                          " where SplitIBITNumber= " & ibitNo & " and Status=10" & _
                                          " and ind= " & ind & " and BranchCode=" & pBranchCode)
                            ExecuteQuery(sqlStr.ToString, True, 180)
                        Case 2
                            sqlStr.Append(" update ibit set IsEntrySplit=0,issuesupervisor=" & issueSpr & _
                                          " where ind= " & ind & " and BranchCode=" & pBranchCode & _
                                          "  and IBITCode=" & ibitCode & " and year=" & ibitYear & " and IBITNo=" & ibitNo)
                            ExecuteQuery(sqlStr.ToString, True, 180)
                            sqlStr.Length = 0
                            sqlStr.Append(" update ibit set Status=9,issuesupervisor=" & issueSpr & _
                                          " where SplitIBITNumber= " & ibitNo & " and Status=10" & _
                                          " and ind= " & ind & " and BranchCode=" & pBranchCode)
                            ExecuteQuery(sqlStr.ToString, True, 180)
                    End Select
                ' For SQL Server, both updates go to the server as one batch separated by a
                ' semicolon, run by the single ExecuteQuery call after the Select. Oracle instead
                ' runs each statement in its own call.
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    Select Case passReject
                        Case 1
                            sqlStr.Append(" update ibit set IsEntrySplit=1,issuesupervisor=" & issueSpr & _
                                         " where ind= " & ind & " and BranchCode=" & pBranchCode & _
                                         "  and IBITCode=" & ibitCode & " and year=" & ibitYear & " and IBITNo=" & ibitNo)
                            sqlStr.Append("; update ibit set Status=" & ind & ",issuesupervisor=" & issueSpr & _
                                         " where SplitIBITNumber= " & ibitNo & " and Status=10" & _
                                         " and ind= " & ind & " and BranchCode=" & pBranchCode)
                        Case 2
                            sqlStr.Append(" update ibit set IsEntrySplit=0,issuesupervisor=" & issueSpr & _
                                         " where ind= " & ind & " and BranchCode=" & pBranchCode & _
                                         "  and IBITCode=" & ibitCode & " and year=" & ibitYear & " and IBITNo=" & ibitNo)
                            sqlStr.Append("; update ibit set Status=9,issuesupervisor=" & issueSpr & _
                                         " where SplitIBITNumber= " & ibitNo & " and Status=10" & _
                                         " and ind= " & ind & " and BranchCode=" & pBranchCode)
                    End Select
                    ExecuteQuery(sqlStr.ToString, True, 180)
            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSplittedRecord", gModuleName, True)
        Finally
            sqlStr = Nothing
        End Try
    End Function
End Class
