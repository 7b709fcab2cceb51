' Reads and writes rows of the FLDSIQRatePattern table through the DataCommon helpers. Each lookup
' either builds SQL text from its arguments or runs a query the caller supplies, and returns the
' rows as a DataTable from OpenDataTable. The display lists pick Oracle or convert-based SQL from
' DBType. A caller can take a table from GetRecord, add or edit rows, and pass it to
' InsertUpdateRecord, which numbers added rows from GetNextFLDSIQTypeNo before UpdateDataTable
' saves them. Every method wraps any exception with LANVOVEXError, a method name and gModuleName,
' and rethrows it.
Imports iCBSEnum = Solroza.Banking.CBS.Enums.EnumClass
Public Class dFLDSIQRatePattern
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in each catch block so that a wrapped error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFLDSIQRatePattern"
    ''' <summary>
    ''' Table name given to OpenDataTable and GetSelectQuery; some queries spell it
    ''' "FLDSIQratePattern", which differs only in letter case.
    ''' </summary>
    Protected Const TableName As String = "FLDSIQRatePattern"

    ''' <summary>
    ''' Returns the pattern rows for one type and starting date. A non-blank sQuery replaces the
    ''' built SQL entirely. dt goes to OpenDataTable together with the SQL, and sDate is only read
    ''' here.
    ''' </summary>
    Public Function GetRecord(ByVal intFLDSIQType As Short, _
                    ByRef sDate As Date, _
                    Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim sSql As String
        Try
            ' A type of 0 with Date.MinValue asks for no particular pattern. Without a custom
            ' query, "1=2" returns an empty table that still has the pattern columns, so a caller
            ' can add new rows to it.
            If (intFLDSIQType = 0 And sDate = Date.MinValue) Then
                If sQuery.Trim() = "" Then
                    sSql = GetSelectQuery("FLDSIQratePattern") & " where 1=2"
                Else
                    sSql = sQuery
                End If
                GetRecord = OpenDataTable(sSql, dt, TableName)
                Exit Function
            End If

            ' For type 3 the filter reads "FLDSIQType = 3 and StartingDate = '<date>' and <null
            ' function>(status,0) <> 9". A null status counts as 0, so those rows are kept and
            ' only status 9 is left out.
            If sQuery.Trim() = "" Then
                ' Formatting with SQLDATEFORMAT and usCulture keeps the date text the same
                ' whatever the culture of the current thread.
                sSql = GetSelectQuery(TableName) & " where FLDSIQType = " & _
                    intFLDSIQType & " and StartingDate = '" & sDate.ToString(SQLDATEFORMAT, usCulture) & _
                    "'  and " & GetIsNullForSQL() & "(status,0) <> 9"
            Else
                sSql = sQuery
            End If

            GetRecord = OpenDataTable(sSql, dt, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever UpdateDataTable returns. Numbers are written into the caller's own rows, so
    ''' after the call the caller's table shows the FLDSIQType given to each new row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable, Optional ByVal blnRateUpdate As Boolean = False) As Boolean
        Try
            Dim intFLDSIQTypeNo As Integer
            Dim dr As DataRow
            ' For a rate update, added rows keep whatever FLDSIQType the caller already set.
            If blnRateUpdate = False Then
                ' New pattern numbers continue from the current maximum. If the maximum is 7, two
                ' added rows get 8 and 9. Modified and deleted rows keep their numbers.
                intFLDSIQTypeNo = GetNextFLDSIQTypeNo()
                For Each dr In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr.Item("FLDSIQType") = intFLDSIQTypeNo
                        intFLDSIQTypeNo = intFLDSIQTypeNo + 1
                    End If
                Next
            End If
            ' The whole table goes to UpdateDataTable, so added, modified and deleted rows are all
            ' saved in this one call.
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows of one pattern type whose ending date is strictly after vEffectiveFrom, so a
    ''' row ending on that same day is left out. It has no status or authorisation filter.
    ''' </summary>
    Public Function GetRecordByDateCondition(ByVal intPatternCd As Short, _
                                 ByVal vEffectiveFrom As Date, _
                                Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sSql As String
        Try

            sSql = GetSelectQuery("FLDSIQratePattern") & " where FLDSIQType =" & _
                intPatternCd & " and endingdate>'" & vEffectiveFrom.ToString(SQLDATEFORMAT, usCulture) & "'"

            GetRecordByDateCondition = OpenDataTable(sSql, dt, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordByDateCondition", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' With pDistinctPattern it returns each distinct remarks, type and base type combination
    ''' across the whole table. Otherwise it returns a display list joined to users, ordered by base
    ''' type and then starting date.
    ''' </summary>
    Public Function GetList(Optional ByVal pDistinctPattern As Boolean = False) As DataTable
        Try
            Dim sSql As String
            If pDistinctPattern Then
                ' The distinct list has no authorisation or operator filter, so it includes every
                ' status.
                sSql = " select distinct remarks,FLDSIQTYPE,FLDSIQBASETYPE from FLDSIQRatePattern pl "
            Else
                ' Both branches return the same column names and formats: rates with two decimals
                ' and dates as DD/MM/YYYY (style 103). Callers can bind them alike on either
                ' database.
                If DBType = iCBSEnum.DataBaseTypeEnum.Oracle Then
                    ' Oracle formatting with to_char. Because of the join on u.code = pl.operator,
                    ' a pattern whose operator has no users row is not listed. Descr turns base
                    ' types 0 to 4 into labels: base type 2 shows 'Security Rate', and any other
                    ' value shows an empty string.
                    sSql = " select remarks as description,to_char(FLDSIQrate,'9999999999.00') as FLDSIQrate, to_char(createdate,'DD/MM/YYYY') as createdate,to_char(startingdate,'DD/MM/YYYY') as startingdate, " & _
                        "to_char(endingdate,'DD/MM/YYYY') as endingdate, to_char(minrate,'9999999999.00') as minrate,to_char(maxrate,'9999999999.00') as maxrate, u.alphacode,remarks,pl.FLDSIQType,pl.operator," & _
                        "pl.FLDSIQBaseType, " & _
                        " case pl.FLDSIQBaseType when 0 then 'Limit Rate' when 1 then 'Doc. Rate'  when 2 then 'Security Rate' when 3 then 'Insurance Rate' when 4 then 'QIS Rate'  else '' end as Descr , pl.Authorised " & _
                        " from FLDSIQRatePattern pl, users u   where u.code=pl.operator and (pl.authorised=0 or pl.authorised=1) " & _
                        " order by pl.FLDSIQBaseType, pl.startingdate "
                Else
                    sSql = " select remarks as description,convert(numeric(10,2),FLDSIQrate) as FLDSIQrate, convert(char(10),createdate,103) as createdate,convert(char(10),startingdate,103) as startingdate, " & _
                        "convert(char(10),endingdate,103) as endingdate, convert(numeric(10,2),minrate) as minrate,convert(numeric(10,2),maxrate) as maxrate, u.alphacode,remarks,pl.FLDSIQType,pl.operator," & _
                        "pl.FLDSIQBaseType, " & _
                        " case pl.FLDSIQBaseType when 0 then 'Limit Rate' when 1 then 'Doc. Rate'  when 2 then 'Security Rate' when 3 then 'Insurance Rate' when 4 then 'QIS Rate'  else '' end as Descr , pl.Authorised " & _
                        " from FLDSIQRatePattern pl, users u   where u.code=pl.operator and (pl.authorised=0 or pl.authorised=1) " & _
                        " order by pl.FLDSIQBaseType, pl.startingdate "
                End If

            End If
            ' No DataTable is passed here, so the result always comes back as the table that
            ' OpenDataTable returns.
            Return OpenDataTable(sSql, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Has the same columns, distinct branch and ordering as GetList, but the detailed list keeps
    ''' only authorised = 1. Rows still waiting for authorisation (0) do not appear here.
    ''' </summary>
    Public Function GetListForEdit(Optional ByVal pDistinctPattern As Boolean = False) As DataTable
        Try
            Dim sSql As String
            If pDistinctPattern Then
                sSql = " select distinct remarks,FLDSIQTYPE,FLDSIQBASETYPE from FLDSIQRatePattern pl "
            Else
                If DBType = iCBSEnum.DataBaseTypeEnum.Oracle Then
                    sSql = " select remarks as description,to_char(FLDSIQrate,'9999999999.00') as FLDSIQrate, to_char(createdate,'DD/MM/YYYY') as createdate,to_char(startingdate,'DD/MM/YYYY') as startingdate, " & _
                        "to_char(endingdate,'DD/MM/YYYY') as endingdate, to_char(minrate,'9999999999.00') as minrate,to_char(maxrate,'9999999999.00') as maxrate, u.alphacode,remarks,pl.FLDSIQType,pl.operator," & _
                        "pl.FLDSIQBaseType," & _
                        " case pl.FLDSIQBaseType when 0 then 'Limit Rate' when 1 then 'Doc. Rate'  when 2 then 'Security Rate' when 3 then 'Insurance Rate' when 4 then 'QIS Rate'  else '' end as Descr , pl.Authorised " & _
                        " from FLDSIQRatePattern pl, users u   where u.code=pl.operator and  pl.authorised=1 " & _
                        " order by pl.FLDSIQBaseType, pl.startingdate "
                Else
                    sSql = " select remarks as description,convert(numeric(10,2),FLDSIQrate) as FLDSIQrate, convert(char(10),createdate,103) as createdate,convert(char(10),startingdate,103) as startingdate, " & _
                        "convert(char(10),endingdate,103) as endingdate, convert(numeric(10,2),minrate) as minrate,convert(numeric(10,2),maxrate) as maxrate, u.alphacode,remarks,pl.FLDSIQType,pl.operator," & _
                        "pl.FLDSIQBaseType," & _
                        " case pl.FLDSIQBaseType when 0 then 'Limit Rate' when 1 then 'Doc. Rate'  when 2 then 'Security Rate' when 3 then 'Insurance Rate' when 4 then 'QIS Rate'  else '' end as Descr , pl.Authorised " & _
                        " from FLDSIQRatePattern pl, users u   where u.code=pl.operator and  pl.authorised=1 " & _
                        " order by pl.FLDSIQBaseType, pl.startingdate "
                End If
            End If
            Return OpenDataTable(sSql, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists patterns awaiting authorisation, meaning authorised = 0 and status not 9. pBranchCode
    ''' selects the branch settings, and pSpr is used as the users code whose department is read.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim sSql As String
        Dim ds As DataTable = New DataTable
        Dim intUserDeptCode As Integer
        Dim oBranchMaster As New dBranchMaster
        Dim sCondition As String = ""

        Try
            ' The next check reads Rows(0). If no branch row comes back, that read throws, and the
            ' catch below wraps the error.
            ds = oBranchMaster.GetRecord(pBranchCode)

            ' This is the same department rule as the flexi list. With the flag set, an operator
            ' without a department gets an empty table.
            If (Not IsDBNull(ds.Rows(0).Item("UserDeptWiseAutho"))) Then
                ' Only the value 1 turns on the department filter. Any other value, or a null,
                ' lists pending rows from every department.
                If (ds.Rows(0).Item("UserDeptWiseAutho") = 1) Then

                    ' A null department becomes 0 and takes the empty-table branch. A department
                    ' of 4 adds " and u.userdeptcode=4 ", so only rows entered by operators in
                    ' department 4 are listed.
                    intUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                    If intUserDeptCode > 0 Then
                        sCondition = " and u.userdeptcode=" & intUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If

                End If

            End If

            ' A null status passes both through the null function and through the explicit "is
            ' null" test. The rates and dates come back unformatted, and there is no order by
            ' clause.
            sSql = "select p.FLDSIQType ," & _
            " case p.FLDSIQBaseType when 0 then 'Limit Rate' when 1 then 'Doc. Rate'  when 2 then 'Security Rate' when 3 then 'Insurance Rate' when 4 then 'QIS Rate'  else '' end as Descr , p.Authorised ," & _
            "p.FLDSIQrate,p.startingdate,p.endingdate,u.alphacode" & _
            " from FLDSIQratePattern p,users u where u.code=p.operator and p.authorised=0 and (" & GetIsNullForSQL() & "(p.status,0) <> 9  or p.status is null) "
            ' The condition is appended after the closing parenthesis, so it is ANDed with the
            ' whole where clause.
            sSql = sSql & sCondition

            GetListForAuthorisation = OpenDataTable(sSql, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForAuthorisation", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the pattern types of one base type whose ending date is on or after the working
    ''' date, so a pattern ending on that day is included. DISTINCT applies to type and remarks
    ''' together, so a type stored with two different remarks appears twice.
    ''' </summary>
    Public Function GetValidPatternList(ByVal vrWorkingDate As Date, _
               ByVal pFLDSIQBaseType As iCBSEnum.PenalRateTypeEnum) As DataTable
        Try
            Dim sSql As String = "select distinct(FLDSIQType),Remarks from fldsiqratepattern where endingdate>='" & _
                vrWorkingDate.ToString(SQLDATEFORMAT, usCulture) & _
                "'  and FLDSIQBaseType = " & pFLDSIQBaseType

            Return OpenDataTable(sSql, TableName)
        Catch exp As Exception

            Throw LANVOVEXError(exp, "GetValidPatternList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows whose fldsiqbasetype equals the argument. It returns True when the count is
    ''' zero or cannot be read (no table, no row, or DBNull), and False when three rows match, for
    ''' example.
    ''' </summary>
    Public Function IsValidFLDSIQType(ByVal pFLDSIQType As Short) As Boolean
        Try
            Dim dt As New DataTable
            Dim ssql As String = " Select count(*) from fldsiqratepattern " & _
                " where fldsiqbasetype = " & pFLDSIQType
            dt = OpenDataTable(ssql, TableName)
            If dt Is Nothing Then Return True
            If dt.Rows.Count = 0 Then Return True

            If IsDBNull(dt.Rows(0).Item(0)) Then
                Return True
            Else
                If dt.Rows(0).Item(0) = 0 Then
                    Return True
                Else
                    Return False
                End If
            End If


        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsValidFLDSIQType", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Maps a penal rate type to its label. An unlisted value gives "", and InsuranceRate gives
    ''' "Insurance Pattern ".
    ''' </summary>
    Public Function GetDescForPatternNo(ByRef intPatternCd As iCBSEnum.PenalRateTypeEnum, Optional ByRef sQuery As Object = Nothing) As String
        Try
            Dim sCriteria As String = ""
            ' An enum value not listed here returns an empty string. Each label ends in a space so
            ' text can follow it directly.
            Select Case intPatternCd
                Case iCBSEnum.PenalRateTypeEnum.LimitRate
                    sCriteria = "Limit Pattern "
                Case iCBSEnum.PenalRateTypeEnum.DocRate
                    sCriteria = "Document Pattern "
                Case iCBSEnum.PenalRateTypeEnum.StockRate
                    sCriteria = "Stock Pattern "
                Case iCBSEnum.PenalRateTypeEnum.InsuranceRate
                    sCriteria = "Insurance Pattern "
                Case iCBSEnum.PenalRateTypeEnum.QISRate
                    sCriteria = "QIS Pattern "
            End Select
            GetDescForPatternNo = sCriteria
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetDescForPatternNo", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns every row of one pattern number. A non-blank sQuery replaces the built SQL, and dt
    ''' is passed on to OpenDataTable.
    ''' </summary>
    Public Function GetAllRecordForPatternNo(ByRef intPatternCd As Short, _
                    Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim ssql As String
        Try
            If sQuery.Trim() = "" Then
                ' No status or authorisation filter, so every row of the pattern number is
                ' returned.
                ssql = GetSelectQuery(TableName) & " where FLDSIQTYPE=" & intPatternCd
            Else
                ssql = sQuery
            End If

            GetAllRecordForPatternNo = OpenDataTable(ssql, dt, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetAllRecordForPatternNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Takes the maximum FLDSIQType over the whole table with no where clause, so rows of any
    ''' status or authorisation still hold their numbers and are never reused.
    ''' </summary>
    Private Function GetNextFLDSIQTypeNo() As Integer
        Dim dt As New DataTable
        Try
            Dim ssql As String = " Select " & GetIsNullForSQL() & _
                "(max(FLDSIQType),0) from FLDSIQRatePattern  "
            dt = OpenDataTable(ssql, TableName)
            ' Returns 1 when nothing comes back.
            If dt Is Nothing Or dt.Rows.Count = 0 Then Return 1
            If IsDBNull(dt.Rows(0).Item(0)) Then Return 1
            ' An empty table yields max 0 through the ISNULL wrapper, so numbering starts at 1.
            If dt.Rows(0).Item(0) = 0 Then Return 1
            ' Returns max + 1. For a maximum of 12, the next number is 13.
            Return dt.Rows(0).Item(0) + 1


        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetNextFLDSIQTypeNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' FLDNo is compared with the base type, not with FLDSIQType. The filter is on authorised,
    ''' whereas GetRecord filters on status. A rate of 5 matches a stored 5.00 but not 5.25.
    ''' </summary>
    Public Function CheckDuplicatePattern(ByVal FLDNo As Short, ByVal Sdate As Date, ByVal Rate As Integer) As Boolean

        Try
            Dim dt As New DataTable
            ' A duplicate is the same base type, starting date and rate. Rows with authorised 9 do
            ' not count. Rate is an Integer, so only whole rates can match.
            Dim sSql As String = GetSelectQuery(TableName) & " where  FLDsiqbasetype  = " & FLDNo & _
                                  "  and startingdate = '" & Sdate.ToString(SQLDATEFORMAT, usCulture) & "' and FLDSIQrate= " & _
                                  Rate & " and " & GetIsNullForSQL() & "(authorised,0) <> 9 "
            dt = OpenDataTable(sSql, TableName)
            ' One matching row is already enough to report a duplicate.
            If dt.Rows.Count > 0 Then

                Return True
            Else
                Return False

            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckDuplicate", gModuleName)
        End Try

    End Function


End Class
