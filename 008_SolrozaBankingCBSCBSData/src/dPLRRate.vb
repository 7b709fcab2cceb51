' Reads and writes rows of the PLRRate table, each keyed by a pattern number (plrno) and a
' StartingDate and carrying a start–end date range, rate limits and an authorised value. Every
' method builds a SQL string and hands it to OpenDataTable, UpdateDataTable or ExecuteQuery
' inherited from DataCommon, then rethrows any failure through LANVOVEXError tagged with
' gModuleName and the method's name. GetRecord can return an empty table with the column layout,
' and InsertUpdateRecord passes a filled table to UpdateDataTable. The listing methods join
' PatternMaster rows of type 2 and the users table, and separate rows by the authorised values 0
' and 1.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

#Region "Importer"
#End Region
Public Class dPLRRate
    Inherits DataCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError so that a rethrown error records which class
    ''' and method raised it.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPLRRate"
    ''' <summary>
    ''' Used both as the table whose column list dbHelper.GetFieldNames supplies and as the name
    ''' given to each DataTable that OpenDataTable returns.
    ''' </summary>
    Protected Const TableName As String = "PLRRate"

#Region "Business Methods"
    Public Function GetRecord(ByVal intPLRNo As Short, ByRef sDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim tblPLR As DataTable
        Dim strQuery As String

        Try
            ' The blank-table branch needs both keys empty. Plrno 0 with a real date, or a
            ' non-zero plrno with a DBNull date, falls to the lookup branch. In either branch a
            ' non-Nothing sQuery replaces the built query entirely.
            If intPLRNo = 0 And IsDBNull(sDate) Then
                If IsNothing(sQuery) Then
                    ' The always-false 1=2 returns no rows but still brings back the column
                    ' layout, giving the caller an empty table to add a new rate row to.
                    strQuery = "select " & dbHelper.GetFieldNames(TableName) & " from PLRRate where 1=2"
                Else
                    strQuery = sQuery
                End If
            Else
                If IsNothing(sQuery) Then
                    ' Example: plrno 3 and a start date yield the row for pattern 3 starting that
                    ' day. The date is formatted by GetDateStringForSQL and quoted as text.
                    strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from PLRRate where plrno = " & intPLRNo & " and StartingDate = '" & GetDateStringForSQL(sDate, False) & "' "
                Else
                    strQuery = sQuery

                End If
            End If
            tblPLR = OpenDataTable(strQuery, TableName, True)
            Return tblPLR

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' The Boolean is UpdateDataTable's own result, passed straight through. The table is taken
    ''' ByRef, so the caller's reference is the one saved.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Returns every row of the pattern whose period ends on or after the given date, so the
    ''' current rate and any later ones come back together. Example: with rows ending 31 Mar and 30
    ''' Jun and an effective-from date of 15 Apr, only the 30 Jun row is returned.
    ''' </summary>
    Public Function GetRecordByDateCondition(ByVal intPatternCd As Short, _
                                             ByVal vEffectiveFrom As Object) As DataTable
        Dim rsCommon As DataTable
        Dim strQuery As String
        Try
            strQuery = "select " & dbHelper.GetFieldNames(TableName) & " from " & _
            "PLRRate where plrno=" & intPatternCd & _
                    " and endingdate>='" & GetDateStringForSQL(vEffectiveFrom, False) & "'"
            rsCommon = OpenDataTable(strQuery, TableName, True)
            Return rsCommon
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDateCondition", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists rows with authorised 0 or 1 alongside the pattern description and the operator's
    ''' alphacode. The inner join on users drops any rate row whose operator has no users record.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim strQuery As String

            ' When DBType is 2 the columns come back raw. Otherwise SQL Server convert rounds
            ' rates to numeric(13,2) and turns dates into dd/mm/yyyy text (style 103), so callers
            ' receive strings rather than dates in that branch.
            If DBType = 2 Then
                strQuery = " select p.description,plrrate,createdate ," & _
                    "startingdate,endingdate, minrate,maxrate,u.alphacode," & _
                    "remarks,pl.plrno,pl.operator, pl.authorised, marginRate " & _
                            " from PLRRate pl, " & _
                            "patternmaster p,users u " & _
                            " where u.code=pl.operator and " & _
                            "p.code=pl.plrno  and p.type=" & 2 & _
                            " and (pl.authorised=0 or pl.authorised=1) "

            Else
                strQuery = " select p.description,convert(numeric(13,2),plrrate) as plrrate," & _
                    "convert(char(10),createdate,103) as createdate, " & _
                        "convert(char(10),startingdate,103) as startingdate," & _
                            "convert(char(10),endingdate,103) as endingdate ," & _
                                " convert(numeric(13,2),minrate) as minrate,convert(numeric(13,2),maxrate) as maxrate," & _
                                    "u.alphacode,remarks,pl.plrno,pl.operator, pl.authorised , marginRate " & _
                                       " from PLRRate pl, patternmaster p,users u " & _
                                            "where u.code=pl.operator and p.code=pl.plrno and " & _
                                                "p.type=" & 2 & _
                                                    " and (pl.authorised=0 or pl.authorised=1) "
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same columns and joins as GetList, but only rows with authorised = 1 are returned.
    ''' </summary>
    Public Function GetListForEdit() As DataTable
        Try
            Dim strQuery As String

            If DBType = 2 Then
                strQuery = " select p.description,plrrate,createdate," & _
                    "startingdate,endingdate, " & _
                    " minrate,maxrate,u.alphacode," & _
                    "remarks,pl.plrno,pl.operator, pl.authorised ,marginRate" & _
                        " from PLRRate pl,patternmaster p,users u " & _
                        " where u.code=pl.operator and" & _
                        " p.code=pl.plrno and p.type=" & 2 & _
                        " and pl.authorised=1 "

            Else
                strQuery = " select p.description,convert(numeric(13,2),plrrate) as plrrate," & _
                           "convert(char(10),createdate,103) as createdate, " & _
                               " convert(char(10),startingdate,103) as startingdate," & _
                                  "convert(char(10),endingdate,103) as endingdate ," & _
                                  " convert(numeric(13,2),minrate) as minrate,convert(numeric(13,2),maxrate) as maxrate," & _
                                      "u.alphacode,remarks,pl.plrno,pl.operator, pl.authorised,marginRate " & _
                                        " from PLRRate pl, patternmaster p,users u" & _
                                        " where u.code=pl.operator and p.code=pl.plrno and p.type=" & 2 & _
                                        " and pl.authorised=1 "
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised = 0 rows of type-2 patterns. It can limit them to rows entered by users in
    ''' the same department as user pSpr.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional pBranchCode As Integer = 0, Optional pSpr As Integer = 0) As DataTable
        Dim strQuery As String
        Dim rs As DataTable
        Dim objBranch As New dBranchMaster
        Dim dtBranch As New DataTable
        Dim lnguserdeptcode As Integer
        Dim strQueryText As String
        Dim strDeptCondition As String = ""
        Try

            ' Rows(0) is read directly, so the branch lookup is expected to return at least one
            ' row for pBranchCode.
            dtBranch = objBranch.GetRecord(pBranchCode, Nothing)
            ' Department filtering applies only when the branch's UserDeptWiseAutho is 1. A null
            ' or any other value lists rows from every department.
            If Not IsDBNull(dtBranch.Rows(0).Item("UserDeptWiseAutho")) AndAlso dtBranch.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                lnguserdeptcode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                ' A user whose department comes back as 0 gets an empty DataTable with no columns,
                ' and the rate query never runs. Example: a pSpr whose userdeptcode is 5 adds "
                ' and u.userdeptcode=5 " to the query.
                If lnguserdeptcode > 0 Then
                    strDeptCondition = " and u.userdeptcode=" & lnguserdeptcode & " "
                Else
                    rs = New DataTable
                    Return rs
                End If
            End If

            strQueryText = " select p.plrno,pm.description,p.plrrate,p.startingdate,p.endingdate,u.alphacode" &
                " from PLRRate p,users u , PatternMaster pm" & _
                " where u.code=p.operator and pm.code = p.plrno " & _
                " and p.authorised=0 and pm.type= " & 2

            ' The condition is appended last so it extends the existing where clause with "and".
            ' It is an empty string when department filtering is off.
            strQueryText = strQueryText + strDeptCondition
            strQuery = strQueryText
            rs = OpenDataTable(strQuery, TableName, True)
            Return rs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try

    End Function
    'Used for populating the list of valid rates in the new sb account opening/joint a/c joining screen
    Public Function GetCurrentValidPLRList(ByVal vrWorkingDate As Object) As DataTable
        Dim rsCommon As DataTable
        Dim strQuery As String
        Try
            ' A row is valid when startingdate <= working date <= endingdate, with both ends
            ' inclusive, and authorised is 1. Example: for 15 Mar, a row running from 1 Mar to 31
            ' Mar qualifies, while one ending 14 Mar does not.
            strQuery = "select pl.plrno,p.description,pl.plrrate,pl.minrate,pl.maxrate" & _
                " from PLRRate pl,patternmaster p,users u" & _
                " where u.code=pl.operator and p.code=pl.plrno" & _
                " and p.type=" & 2 & _
                " and pl.authorised= 1 and pl.endingdate>='" & GetDateStringForSQL(vrWorkingDate, False) & "'" & _
                " and pl.startingdate <='" & GetDateStringForSQL(vrWorkingDate, False) & "'"


            rsCommon = OpenDataTable(strQuery, TableName, True)

            Return rsCommon

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentValidPLRList", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Reads the description from CreditRatePattern and PatternMaster, not from PLRRate. Distinct
    ''' collapses the repeated CreditRatePattern rows of one code into a single code/description
    ''' row. The returned table still carries the PLRRate name.
    ''' </summary>
    Public Function GetDescForPatternNo(ByRef intPatternCd As Short, _
                                    Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try


            If IsNothing(sQuery) Then
                strQuery = " Select distinct a.Code,b.Description from CreditRatePattern a, " & _
                    "PatternMaster b where a.code= b.code  and a.code = " & intPatternCd

            Else
                strQuery = sQuery

            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescForPatternNo", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns every row of the pattern whatever its authorised value or dates.
    ''' </summary>
    Public Function GetAllRecordForPatternNo(ByRef intPatternCd As Short, _
                                   Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try


            If IsNothing(sQuery) Then
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from PLRRate where PLRNO=" & intPatternCd

            Else
                strQuery = sQuery

            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllRecordForPatternNo", gModuleName, True)
        End Try
    End Function

    'For checking authorised record only
    Public Function GetAuthorisedRecordForPatternNo(ByRef intPatternCd As Short, _
                                   Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try

            If IsNothing(sQuery) Then
                ' Narrows GetAllRecordForPatternNo to authorised = 1 rows. An empty result means
                ' the pattern has no row with that value.
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from PLRRate where PLRNO=" & intPatternCd & " and authorised = 1"

            Else
                strQuery = sQuery

            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthorisedRecordForPatternNo", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns True when the pattern has any row whose authorised value is not 9, regardless of
    ''' dates. A pattern whose rows are all 9, or that has no rows, returns False.
    ''' </summary>
    Public Function CheckDuplicatePattern(ByVal PLRNo As Short) As Boolean

        Try
            Dim tblPLR As New DataTable
            Dim strQuery As String
            strQuery = "select " & dbHelper.GetFieldNames(TableName) & " from PLRRate where PLrno  = " & PLRNo & "  and authorised <> 9  "
            tblPLR = OpenDataTable(strQuery, TableName, True)
            If tblPLR.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)

        End Try
    End Function

    Public Function DeleteRecord(ByVal intPlrNo As Short, ByVal sDate As Date, ByVal Status As Short) As Boolean

        Dim rowsaffected As Integer
        Dim strQuery As String
        Try
            ' Only rows matching plrno, StartingDate and authorised all together are removed. A
            ' wrong Status deletes nothing and returns False. Several matching rows would all be
            ' removed, and the call still returns True.
            strQuery = "Delete from PLRRate where plrno = " & intPlrNo & " and StartingDate = '" & GetDateStringForSQL(sDate, False) & "' and authorised = " & Status & ""
            rowsaffected = ExecuteQuery(strQuery, True, 180)
            If rowsaffected <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)

        End Try
    End Function
    ''' <summary>
    ''' Returns loan details for accounts with status other than 9, authorised 0 and ratetype 4
    ''' whose firstinstdate plus MonthForFixedRate months equals the working date. Because the
    ''' comparison is equality, an account is picked up on that one day only. Example: a first
    ''' instalment on 10 Jan with 6 months matches only a working date of 10 Jul. The table name is
    ''' blank because the rows come from loandetails.
    ''' </summary>
    Public Function getListforRateChange(ByVal dtWorkingDate As Date) As DataTable
        Try
            Dim strQuery As String
            strQuery = "select ld.* " & _
                        "from accounts a inner join  accountmaster am  on a.acno =am.acno and a.status <> 9 and a.authorised=0 " & _
                         " inner join loandetails  ld on ld.acno =am.acno and " & _
                          " ratetype = 4 and '" & GetDateStringForSQL(dtWorkingDate, False) & "' = " & _
                         " DateAdd(m, am.MonthForFixedRate, ld.firstinstdate) "
            Return OpenDataTable(strQuery, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforRateChange", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Pairs each PLR rate row that starts exactly on the working date with every account whose
    ''' plrpattern is that plrno. The result has one row per account per matching rate, and select *
    ''' returns the columns of both tables side by side.
    ''' </summary>
    Public Function getListforOnlyPLRRateChange(ByVal dtWorkingDate As Date) As DataTable
        Try
            Dim strQuery As String
            strQuery = " select * from plrrate pl " &
                "inner join accountmaster am on pl.plrno = am.plrpattern " &
                "where startingdate ='" & GetDateStringForSQL(dtWorkingDate, False) & "'"
            Return OpenDataTable(strQuery, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforOnlyPLRRateChange", gModuleName, True)
        End Try
    End Function
#End Region
End Class
#Region "Importer"
#End Region
