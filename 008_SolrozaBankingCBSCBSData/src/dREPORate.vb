' Reads and writes rows of the RepoRate table in the same way as the PLR rate class. Rows are
' keyed by plrno and StartingDate, saved through UpdateDataTable, and listed through joins to
' PatternMaster and users. Failures are rethrown through LANVOVEXError tagged with gModuleName.
' Listings here are limited to PatternMaster type 7. Queries select * from RepoRate, so the
' returned columns follow the table itself rather than a field list.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

#Region "Importer"
#End Region
Public Class dREPORate
    Inherits DataCommon
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError so that a rethrown error identifies its
    ''' source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dREPORate"
    ''' <summary>
    ''' Name given to every DataTable that OpenDataTable returns here, including
    ''' GetDescForPatternNo's result, which is read from other tables.
    ''' </summary>
    Protected Const TableName As String = "RepoRate"

#Region "Business Methods"
    Public Function GetRecord(ByVal intPLRNo As Short, ByRef sDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim tblPLR As DataTable
        Dim strQuery As String

        Try
            ' Both keys must be empty to reach the blank-table branch. A zero plrno with a real
            ' date, or a non-zero plrno with DBNull, goes to the lookup instead. A supplied sQuery
            ' overrides the built query in both branches.
            If intPLRNo = 0 And IsDBNull(sDate) Then
                If IsNothing(sQuery) Then
                    ' 1=2 matches nothing, so the result holds RepoRate's columns and no rows,
                    ' ready for a new row.
                    strQuery = "select * from RepoRate where 1=2"
                Else
                    strQuery = sQuery
                End If
            Else
                If IsNothing(sQuery) Then
                    ' Example: plrno 4 with a start date returns the repo rate row for pattern 4
                    ' that begins on that day.
                    strQuery = "Select * from RepoRate where plrno = " & intPLRNo & " and StartingDate = '" & GetDateStringForSQL(sDate, False) & "' "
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
    ''' Returns UpdateDataTable's result unchanged. The caller's table is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    Public Function GetRecordByDateCondition(ByVal intPatternCd As Short, _
                                             ByVal vEffectiveFrom As Object) As DataTable
        Dim rsCommon As DataTable
        Dim strQuery As String
        Try
            ' Keeps rows whose endingdate is on or after the effective date. Example: an effective
            ' date of 1 May skips a row ending 30 Apr and keeps one ending 31 May.
            strQuery = "select * from " & _
            "RepoRate where plrno=" & intPatternCd & _
                   " and endingdate>='" & GetDateStringForSQL(vEffectiveFrom, False) & "'"
            rsCommon = OpenDataTable(strQuery, TableName, True)
            Return rsCommon
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDateCondition", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists rows with authorised 0 or 1. This listing selects no marginRate column, while
    ''' GetListForEdit does.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim strQuery As String

            ' With DBType 2 the values come back raw. Otherwise convert gives numeric(13,2) rates
            ' and dd/mm/yyyy date strings (style 103).
            If DBType = 2 Then
                strQuery = " select p.description,plrrate,createdate ," & _
                    "startingdate,endingdate, minrate,maxrate,u.alphacode," & _
                    "remarks,pl.plrno,pl.operator, pl.authorised " & _
                            " from RepoRate pl, " & _
                            "patternmaster p,users u " & _
                            " where u.code=pl.operator and " & _
                            "p.code=pl.plrno  and p.type=" & 7 & _
                            " and (pl.authorised=0 or pl.authorised=1) "

            Else
                strQuery = " select p.description,convert(numeric(13,2),plrrate) as plrrate," & _
                    "convert(char(10),createdate,103) as createdate, " & _
                        "convert(char(10),startingdate,103) as startingdate," & _
                            "convert(char(10),endingdate,103) as endingdate ," & _
                                " convert(numeric(13,2),minrate) as minrate,convert(numeric(13,2),maxrate) as maxrate," & _
                                    "u.alphacode,remarks,pl.plrno,pl.operator, pl.authorised " & _
                                       " from RepoRate pl, patternmaster p,users u " & _
                                            "where u.code=pl.operator and p.code=pl.plrno and " & _
                                                "p.type=" & 7 & _
                                                    " and (pl.authorised=0 or pl.authorised=1) "
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Restricted to authorised = 1 rows, and adds marginRate to the columns GetList returns.
    ''' </summary>
    Public Function GetListForEdit() As DataTable
        Try
            Dim strQuery As String

            If DBType = 2 Then
                strQuery = " select p.description,plrrate,createdate," & _
                    "startingdate,endingdate, " & _
                    " minrate,maxrate,u.alphacode," & _
                    "remarks,pl.plrno,pl.operator, pl.authorised ,marginRate" & _
                        " from RepoRate pl,patternmaster p,users u " & _
                        " where u.code=pl.operator and" & _
                        " p.code=pl.plrno and p.type=" & 7 & _
                        " and pl.authorised=1 "

            Else
                strQuery = " select p.description,convert(numeric(13,2),plrrate) as plrrate," & _
                           "convert(char(10),createdate,103) as createdate, " & _
                               " convert(char(10),startingdate,103) as startingdate," & _
                                  "convert(char(10),endingdate,103) as endingdate ," & _
                                  " convert(numeric(13,2),minrate) as minrate,convert(numeric(13,2),maxrate) as maxrate," & _
                                      "u.alphacode,remarks,pl.plrno,pl.operator, pl.authorised,marginRate " & _
                                        " from RepoRate pl, patternmaster p,users u" & _
                                        " where u.code=pl.operator and p.code=pl.plrno and p.type=" & 7 & _
                                        " and pl.authorised=1 "
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised = 0 rows of type-7 patterns. It can filter them by the department of user
    ''' pSpr.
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

            ' The code assumes the branch lookup returns at least one row, since Rows(0) is read
            ' without a count check.
            dtBranch = objBranch.GetRecord(pBranchCode, Nothing)
            ' Only a UserDeptWiseAutho value of 1 turns on department filtering.
            If Not IsDBNull(dtBranch.Rows(0).Item("UserDeptWiseAutho")) AndAlso dtBranch.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                lnguserdeptcode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                ' A department of 0 returns an empty, column-less table without querying RepoRate.
                ' Example: department 2 appends " and u.userdeptcode=2 ".
                If lnguserdeptcode > 0 Then
                    strDeptCondition = " and u.userdeptcode=" & lnguserdeptcode & " "
                Else
                    rs = New DataTable
                    Return rs
                End If
            End If

            strQueryText = " select p.plrno,pm.description,p.plrrate,p.startingdate,p.endingdate,u.alphacode" &
                " from RepoRate p,users u , PatternMaster pm" & _
                " where u.code=p.operator and pm.code = p.plrno " & _
                " and p.authorised=0 and pm.type= " & 7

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
            ' Selects authorised = 1 rows whose inclusive start–end range contains the working
            ' date. Example: for 10 Jun, a row from 1 Jun to 30 Jun is listed.
            strQuery = "select pl.plrno,p.description,pl.plrrate,pl.minrate,pl.maxrate" & _
                " from RepoRate pl,patternmaster p,users u" & _
                " where u.code=pl.operator and p.code=pl.plrno" & _
                " and p.type=" & 7 & _
                " and pl.authorised= 1 and pl.endingdate>='" & GetDateStringForSQL(vrWorkingDate, False) & "'" & _
                " and pl.startingdate <='" & GetDateStringForSQL(vrWorkingDate, False) & "'"


            rsCommon = OpenDataTable(strQuery, TableName, True)

            Return rsCommon

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentValidPLRList", gModuleName, True)

        End Try
    End Function

    Public Function GetDescForPatternNo(ByRef intPatternCd As Short, _
                                    Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try


            If IsNothing(sQuery) Then
                ' Reads from CreditRatePattern and PatternMaster, not RepoRate. Distinct returns
                ' one code/description pair per matching code.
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

    Public Function GetAllRecordForPatternNo(ByRef intPatternCd As Short, _
                                   Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try


            If IsNothing(sQuery) Then
                ' Returns every RepoRate row for the pattern, with no filter on authorised or
                ' dates.
                strQuery = "Select * from RepoRate where PLRNO=" & intPatternCd

            Else
                strQuery = sQuery

            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllRecordForPatternNo", gModuleName, True)
        End Try
    End Function

    Public Function CheckDuplicatePattern(ByVal PLRNo As Short) As Boolean

        Try
            Dim tblPLR As New DataTable
            Dim strQuery As String
            ' Returns True when any row for the pattern has an authorised value other than 9. Rows
            ' with 9 are ignored.
            strQuery = "select * from RepoRate where PLrno  = " & PLRNo & "  and authorised <> 9  "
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
            ' Deletes only the rows matching all three of plrno, StartingDate and authorised. The
            ' call returns True when at least one row was removed and False otherwise.
            strQuery = "Delete from RepoRate where plrno = " & intPlrNo & " and StartingDate = '" & GetDateStringForSQL(sDate, False) & "' and authorised = " & Status & ""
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


#End Region

End Class

#Region "Importer"
#End Region
