' Reads and saves rows of the ITAXRatePattern table. Each row holds a rate and a limit for an ITAX
' pattern number over a starting-to-ending date range, and the display lists join it to incometax
' and users. Lookups build SQL text, picking the Oracle or the other dialect where functions
' differ, and pass it to OpenDataTable. Saves hand a caller's DataTable to UpdateDataTable. The
' authorised column decides where a row shows up: 0 feeds the authorisation list, 1 the edit list,
' and the duplicate checks ignore 9.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for the ITAXRatePattern table. Every method wraps failures with LANVOVEXError under this
''' module name, so callers see that wrapped error instead of the raw one.
''' </summary>
Public Class dITAXPattern
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dITAXPattern"
    Protected Const TableName As String = "ITAXRatePattern"

    ''' <summary>
    ''' Returns one pattern version by number and exact starting date, or the result of sQuery when
    ''' one is given. An unset date equals the Date default, so passing 0 with no date and no sQuery
    ''' matches nothing. The caller then gets an empty table of this layout to add a new row to
    ''' before calling InsertUpdateRecord.
    ''' </summary>
    Public Function GetRecord(ByVal intITAXNo As Short, ByRef sDate As Date, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sPQuery As String

            If intITAXNo = 0 And sDate = Nothing Then
                If IsNothing(sQuery) Then
                    sPQuery = dbHelper.GetSelectQuery(TableName) & " where 1=2"
                Else
                    sPQuery = CStr(sQuery)
                End If
            ElseIf IsNothing(sQuery) Then
                sPQuery = dbHelper.GetSelectQuery(TableName) & " where ITAXno = " & CStr(intITAXNo) & " and StartingDate = '" & GetDateStringForSQL(sDate, False) & "' "
            Else
                sPQuery = CStr(sQuery)
            End If

            GetRecord = OpenDataTable(sPQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Passes rs straight to UpdateDataTable with no numbering or defaults, so every value,
    ''' including ITAXno and StartingDate, comes from the caller.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Finds versions still running after vEffectiveFrom, where endingdate must be strictly later.
    ''' GetRecordForPatternAndDate uses &gt;= instead. For example, a version ending 31-03, asked
    ''' for 31-03, is returned there but not here. An unset date yields an empty table.
    ''' </summary>
    Public Function GetRecordByDateCondition(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Date) As DataTable
        Try
            Dim sQuery As String
            If vEffectiveFrom = Nothing Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where 1=2 "
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " where ITAXno=" & CStr(intPatternCd) & " and endingdate>'" & GetDateStringForSQL(vEffectiveFrom, False) & "'"
            End If
            GetRecordByDateCondition = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDateCondition", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Display list of the pattern description, rate and limits rounded to two decimals, dates as
    ''' text and the operator's alphacode. It covers rows whose authorised flag is null, 0 or 1.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' nvl reads a null authorised as 0. users is an inner join here, so a row whose
                ' operator has no users row is dropped.
                sQuery = "select p.descr,cast(ITAXrate as numeric(10,2)) as ITAXrate,to_char(createdate,'dd-MON-yyyy')as createdate,to_char(startingdate,'dd-MON-yyyy') as startingdate,to_char(endingdate,'dd-MON-yyyy') as endingdate,cast(minrate as numeric(13,2)) as minrate,cast(maxrate as numeric(13,2)) as maxrate,u.alphacode,remarks,pl.ITAXno,pl.operator,cast(pl.limit as numeric(13,2)) as limit from ITAXRatePattern pl,incometax p,users u where u.code=pl.operator and p.code=pl.ITAXno and (nvl(pl.authorised,0)= " & CStr(0) & " " & " or pl.authorised=1)"
            Else
                ' Style 103 renders dates as dd/mm/yyyy in char(10). users is a left outer join
                ' here, so rows without a matching operator still appear with a null alphacode.
                sQuery = "select p.descr,cast(ITAXrate as numeric(10,2)) as ITAXrate,convert(char(10),createdate,103)as createdate,convert(char(10),startingdate,103) as startingdate,convert(char(10),endingdate,103) as endingdate,convert(numeric(13,2),minrate) as minrate,convert(numeric(13,2),maxrate) as maxrate,u.alphacode,remarks,pl.ITAXno,pl.operator,convert(numeric(13,2),pl.limit) as limit from incometax p,ITAXRatePattern pl left outer join users u on u.code=pl.operator where p.code=pl.ITAXno and (isnull(pl.authorised,0)= " & CStr(0) & " " & " or pl.authorised=1)"
            End If
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same columns as GetList but only rows with authorised 1, where a null counts as 0 and is
    ''' left out. Both dialects inner-join users.
    ''' </summary>
    Public Function GetListForEdit() As DataTable
        Try
            Dim sQuery As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "select p.descr,cast(ITAXrate as numeric(10,2)) as ITAXrate,to_char(createdate,'dd-MON-yyyy')as createdate,to_char(startingdate,'dd-MON-yyyy') as startingdate,to_char(endingdate,'dd-MON-yyyy') as endingdate,cast(minrate as numeric(13,2)) as minrate,cast(maxrate as numeric(13,2)) as maxrate,u.alphacode,remarks,pl.ITAXno,pl.operator,cast(pl.limit as numeric(13,2)) as limit from ITAXRatePattern pl,incometax p,users u where u.code=pl.operator and p.code=pl.ITAXno and nvl(pl.authorised,0)= " & CStr(1)
            Else
                sQuery = "select p.descr,cast(ITAXrate as numeric(10,2)) as ITAXrate,convert(char(10),createdate,103)as createdate,convert(char(10),startingdate,103) as startingdate,convert(char(10),endingdate,103) as endingdate,convert(numeric(13,2),minrate) as minrate,convert(numeric(13,2),maxrate) as maxrate,u.alphacode,remarks,pl.ITAXno,pl.operator,convert(numeric(13,2),pl.limit) as limit from ITAXRatePattern pl,incometax p,users u where u.code=pl.operator and p.code=pl.ITAXno and isnull(pl.authorised,0)= " & CStr(1)
            End If

            GetListForEdit = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists patterns with authorised=0 together with the operator's alphacode. When the branch
    ''' record for pBranchCode has UserDeptWiseAutho set to 1, only patterns entered by users in the
    ''' same department as user pSpr are listed.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim dt As New DataTable
        Dim t As DataTable
        Dim deptCode As Integer

        Dim dbBranch As New dBranchMaster
        Dim sQuery As String
        Dim sDeptStr As String = ""

        Try
            ' Reads dt.Rows(0) unconditionally, so a missing branch record raises an error, which
            ' is then wrapped by LANVOVEXError.
            dt = dbBranch.GetRecord(pBranchCode, Nothing)

            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' GetIsNullForSQL supplies the dialect's null function, so a user without a
                    ' userdeptcode reads as 0.
                    deptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If deptCode > 0 Then
                        sDeptStr = " and u.userdeptcode=" & deptCode & " "
                    Else
                        ' With a zero department nothing can match, so an empty table with no
                        ' columns is returned without querying.
                        t = New DataTable
                        GetListForAuthorisation = t
                        Exit Function
                    End If
                End If
            End If

            sQuery = "select p.ITAXno,p.ITAXrate,p.startingdate,p.endingdate,u.alphacode from ITAXRatePattern p,users u where u.code=p.operator and p.authorised=0"
            sQuery = sQuery & sDeptStr

            GetListForAuthorisation = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordForPatternAndDate(ByVal pPattern As Integer, ByVal pDate As Object) As DataTable
        Try
            Dim sQuery As String

            sQuery = dbHelper.GetSelectQuery(TableName) & " where ITaxNo = " & pPattern & " and EndingDate >= '" & GetDateStringForSQL(pDate, False) & "' "

            GetRecordForPatternAndDate = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForPatternAndDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' True when a row exists for this pattern and starting date, ignoring rows with authorised 9.
    ''' A null never satisfies &lt;&gt; 9 in SQL, so rows whose authorised is null are not counted
    ''' either.
    ''' </summary>
    Public Function CheckDuplicate(ByVal ITaxNo As Short, ByVal StDate As Date) As Boolean
        Dim Tb As New DataTable
        Dim Sq As String
        Try
            Sq = dbHelper.GetSelectQuery(TableName) & " where itaxno  = " & ITaxNo & "  and startingdate = '" & GetDateStringForSQL(StDate, False) & "' and authorised <> 9 "
            Tb = OpenDataTable(Sq, TableName, True)
            If Tb.Rows.Count > 0 Then
                CheckDuplicate = True
            Else
                CheckDuplicate = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        Finally
            Tb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same test across all starting dates: true if the pattern has any row whose authorised is
    ''' neither 9 nor null.
    ''' </summary>
    Public Function CheckDuplicatePattern(ByVal ITaxNo As Short) As Boolean
        Dim Tb As New DataTable
        Dim Sq As String
        Try
            Sq = dbHelper.GetSelectQuery(TableName) & " where itaxno  = " & ITaxNo & "  and authorised <> 9 "
            Tb = OpenDataTable(Sq, TableName, True)
            If Tb.Rows.Count > 0 Then
                CheckDuplicatePattern = True
            Else
                CheckDuplicatePattern = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        Finally
            Tb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills dblITaxRate and decLimit from the first version whose endingdate is after sDate and
    ''' returns True. If there is none, it returns False and leaves both ByRef values unchanged.
    ''' nvl/isnull turn a null rate or limit into 0, so a matching row with a null limit gives
    ''' decLimit 0 and True.
    ''' </summary>
    Public Function GetRateAndLimit(ByVal intITAXNo As Short, ByVal sDate As Object, ByRef dblITaxRate As Double, ByRef decLimit As Decimal) As Boolean
        Dim t As DataTable
        Try
            Dim sQuery As String

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "select nvl(ItaxRate,0) as ItaxRate,nvl(limit,0) as limit " & _
                                  " from ITAXRatePattern where ITAXno=" & CStr(intITAXNo) & "  and endingdate>'" & _
                                  GetDateStringForSQL(CDate(sDate), False) & "'"
            Else
                sQuery = "select isnull(ItaxRate,0) as ItaxRate,isnull(limit,0) as limit " & _
                         " from ITAXRatePattern where ITAXno=" & CStr(intITAXNo) & "  and endingdate > '" & _
                         GetDateStringForSQL(CDate(sDate), False) & "'"
            End If

            t = OpenDataTable(sQuery, "", True)
            If t.Rows.Count = 0 Then
                GetRateAndLimit = False
                Exit Function
            Else
                dblITaxRate = CDbl(t.Rows(0).Item("ItaxRate"))
                decLimit = CDec(t.Rows(0).Item("limit"))
                GetRateAndLimit = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateAndLimit", gModuleName, True)

        Finally
            ' Finally also runs after Exit Function, so the table is cleared and disposed on the
            ' False path too.
            If Not IsNothing(t) Then
                t.Rows.Clear()
                t.Dispose()
            End If
            t = Nothing
        End Try
    End Function
End Class
