''' <summary>
''' Reads and writes six location lookup tables (Block, District, Gram, Majhara, Tahsil, Thana),
''' chosen by a BankNatureLDB value that the TableName default property maps to a table name, and
''' every query here is built from that name. Rows are keyed by a code plus a langid; GetAutoNo
''' numbers new rows within the current UI culture, and InsertUpdateRecord either applies those
''' numbers or forces one given code before saving. GetList and GetFillAllCombo copy the en-US rows
''' into a temporary table, overlay descriptions from the current culture where the same code
''' exists, then select from that copy, so codes without a translation show their en-US text.
''' GetMajhara joins all six tables into one chain from Majhara up to District. Errors are rethrown
''' through LANVOVEXError with a method label and gModuleName.
''' </summary>
Public Class dLDB
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLDB"
    Public Function GetRecord(ByVal LDBCode As Enums.EnumClass.BankNatureLDB, ByVal Code As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sqlQuery As String
            Dim sTableName As String
            ' With no query supplied it selects every language row for the code, since there is no
            ' langid filter; a supplied query is used as is, but the table name passed to
            ' OpenDataTable still comes from LDBCode.
            If IsNothing(sQuery) Then
                sqlQuery = "select * from " & Me.TableName(LDBCode) & " where code = " & Code
            Else
                sqlQuery = CType(sQuery, String)
            End If
            sTableName = Me.TableName(LDBCode)
            GetRecord = OpenDataTable(sqlQuery, sTableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When pEnUS is 0, only rows in Added state are numbered, in row order, starting from
    ''' GetAutoNo: if the highest code in the current culture is 14, two new rows get 15 and 16, and
    ''' modified rows keep their codes. Any other pEnUS writes pCode into every row, whatever its
    ''' state, so all rows are saved under one code. UpdateDataTable's result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef LDBCode As Enums.EnumClass.BankNatureLDB, ByRef rs As DataTable, ByVal pEnUS As Integer, ByVal pCode As Integer) As Boolean
        Try
            Dim newval As Double
            Dim dRow As DataRow
            If pEnUS = 0 Then
                newval = Me.GetAutoNo(LDBCode)
                For Each dRow In rs.Rows
                    If dRow.RowState = DataRowState.Added Then
                        dRow("Code") = newval
                        newval = newval + 1
                    End If
                Next
            Else
                For Each dRow In rs.Rows
                    dRow("Code") = pCode
                Next
            End If
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest code among rows whose langid matches the current UI culture, ignoring
    ''' case, plus one; the null-replacement function turns an empty set into 0, so the first code
    ''' is 1. Codes held only under other languages are not counted.
    ''' </summary>
    Public Function GetAutoNo(ByVal LDBCode As Enums.EnumClass.BankNatureLDB) As Integer
        Try
            Dim sqlQuery As String = ""
            Dim RecSet As New DataTable
            Dim sTableName As String
            sTableName = Me.TableName(LDBCode)
            Dim strCulture As String = ""
            Dim CurrentUICulture As System.Globalization.CultureInfo
            CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' CultureName has the form "en-US"; it is upper-cased before comparing with
            ' UPPER(langid), so stored case does not matter.
            strCulture = CurrentUICulture.TextInfo.CultureName
            sqlQuery = " select " & GetIsNullForSQL() & "(max(code),0)+1 as code from " & sTableName & " where UPPER(langid) = '" & strCulture.ToUpper & "'"

            RecSet = OpenDataTable(sqlQuery, sTableName, True)
            ' The single result row is read through Conversion.Val and then CInt, whatever numeric
            ' type the database returns.
            Return CInt(Conversion.Val(RecSet.Rows(0).Item("code")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' As the default property, an instance can be indexed directly with an LDB value. Any value
    ''' not listed yields an empty name, and SQL built from it fails at the database, which the
    ''' callers' handlers then wrap.
    ''' </summary>
    Default Public ReadOnly Property TableName(ByVal LDBCode As Enums.EnumClass.BankNatureLDB) As String
        Get
            Select Case LDBCode
                Case Enums.EnumClass.BankNatureLDB.LDBBlock
                    TableName = "Block"
                Case Enums.EnumClass.BankNatureLDB.LDBDistrict
                    TableName = "District"
                Case Enums.EnumClass.BankNatureLDB.LDBGram
                    TableName = "Gram"
                Case Enums.EnumClass.BankNatureLDB.LDBMajhara
                    TableName = "Majhara"
                Case Enums.EnumClass.BankNatureLDB.LDBTahsil
                    TableName = "Tahsil"
                Case Enums.EnumClass.BankNatureLDB.LDBThana
                    TableName = "Thana"
                Case Else
                    TableName = ""
            End Select
        End Get
    End Property

    Public Function GetList(ByRef Order As Enums.EnumClass.myListOptions, ByRef LDBCode As Enums.EnumClass.BankNatureLDB) As DataTable
        Dim strTable As String = String.Empty
        Try
            Dim Cols As String = ""
            Dim [CLng] As String
            Dim CurrentUICulture As System.Globalization.CultureInfo
            Dim sqlQuery As String
            Dim strCulture As String = ""
            sqlQuery = ""
            [CLng] = ""
            Try
                CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture
                strCulture = CurrentUICulture.TextInfo.CultureName
                ' On SQL Server a "#" table is local to the connection's session; other databases
                ' get a real table whose name has a random suffix from 0 to 10,000,000, so
                ' concurrent callers are unlikely to share a name.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strTable = "#tmpStats"
                Else
                    Randomize()
                    strTable = "tmpStats_" & (CInt(Rnd() * 10000000)).ToString
                End If
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' SELECT INTO creates the temporary table and fills it with the en-US rows in
                    ' one statement; these rows are the base list.
                    sqlQuery = "select * into " & strTable & " from  " & TableName(LDBCode) & "  where langid = 'en-US'"
                    Call ExecuteQuery(sqlQuery, False, 180)
                    If Not strCulture.Trim.ToUpper = "EN-US" Then
                        ' Joins the copy to the source table on code and replaces descr and langid
                        ' with the current culture's row; codes without such a row keep their
                        ' en-US values.
                        sqlQuery = "update " & strTable & " set descr = f2.descr, langid = f2.langid from " & strTable & " f1, " & TableName(LDBCode) & " f2 where f2.langid = '" & strCulture & "' and f1.code = f2.code"
                        Call ExecuteQuery(sqlQuery, False, 180)
                    End If
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    sqlQuery = "Create Table " & strTable & " AS select * from  " & TableName(LDBCode) & " where UPPER(langid) = 'EN-US'"
                    Call ExecuteQuery(sqlQuery, False, 180)
                    If Not strCulture.Trim.ToUpper = "EN-US" Then
                        ' The correlated subquery is limited by rownum < 2 so that duplicate
                        ' culture rows for one code still return a single row, and the outer IN
                        ' clause restricts the update to codes that have a translation; without
                        ' it, untranslated rows would have descr and langid set to null.
                        sqlQuery = "update " & strTable & " a set (a.descr,a.langid)=(select descr,langid from " & TableName(LDBCode) & " where UPPER(langid)='" & strCulture.Trim.ToUpper & "' and code=a.code and rownum < 2 ) where (code) in (select code from " & TableName(LDBCode) & " where UPPER(langid)='" & strCulture.Trim.ToUpper & "')"
                        Call ExecuteQuery(sqlQuery, False, 180)
                    End If
                End If
            Catch ex As Exception
            End Try
            ' All selects every column; ListCodeAndDescription selects code, description and, for
            ' every level below District, that level's parent-code column.
            If Order = Enums.EnumClass.myListOptions.All Then Cols = " * "
            If Order = Enums.EnumClass.myListOptions.ListCodeAndDescription Then
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBDistrict Then
                    Cols = "m.code,m.Descr"
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBTahsil Then
                    Cols = "m.code,m.Descr,m.DistCode"
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBThana Then
                    Cols = "m.code,m.Descr,m.TahsilCode"
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBBlock Then
                    Cols = "m.code,m.Descr,m.ThanaCode"
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBGram Then
                    Cols = "m.code,m.Descr,m.BlockCode"
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBMajhara Then
                    Cols = "m.code,m.Descr,m.GramCode"
                End If
            End If
            ' The list is always ordered by code.
            [CLng] = "Order by m.Code"
            sqlQuery = "Select " & Cols & " From " & strTable & " m"
            sqlQuery = sqlQuery & " " & [CLng]
            GetList = OpenDataTable(sqlQuery, "", True)
            ' The temporary table is dropped once it has been read into the DataTable.
            DropTableExist(strTable, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
            ' On Oracle the Finally block drops the table again, so a real table is removed even
            ' when the select fails; a SQL Server "#" table disappears with the session.
            If strTable.Trim.Length > 0 AndAlso DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then DropTableExist(strTable, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns only the en-US row for the code, regardless of the current culture.
    ''' </summary>
    Public Function GetRecordEnUS(ByVal LDBCode As Enums.EnumClass.BankNatureLDB, ByVal Code As Short) As DataTable
        Try
            Dim sqlQuery As String
            sqlQuery = dbHelper.GetSelectQuery(TableName(LDBCode)) & " where code = " & Code & "  and UPPER(langid) = 'EN-US'"
            GetRecordEnUS = OpenDataTable(sqlQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListValues", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordLang(ByVal LDBCode As Enums.EnumClass.BankNatureLDB, ByVal Code As Short, ByRef plang As String) As DataTable
        Try
            Dim sqlQuery As String
            Dim sTableName As String
            ' The language is upper-cased and single quotes are doubled before it is placed in the
            ' literal, which is compared with UPPER(langid).
            sqlQuery = dbHelper.GetSelectQuery(TableName(LDBCode)) & " where code = " & Code & "  and UPPER(langid) = '" & plang.ToUpper().Replace("'", "''") & "'"
            sTableName = Me.TableName(LDBCode)
            GetRecordLang = OpenDataTable(sqlQuery, sTableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListValues", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds the same localised temporary table as GetList, then filters by parent code when
    ''' listing code and description: for LDBTahsil and PValue 3 the query gets " where m.Distcode =
    ''' 3". District has no parent column, so it gets no filter, and the All option is never
    ''' filtered.
    ''' </summary>
    Public Function GetFillAllCombo(ByVal PValue As Integer, ByRef Order As Enums.EnumClass.myListOptions, ByRef LDBCode As Enums.EnumClass.BankNatureLDB) As DataTable
        Dim strTable As String = String.Empty
        Try
            Dim Cols As String = ""
            Dim [CLng] As String
            Dim CurrentUICulture As System.Globalization.CultureInfo
            Dim sqlQuery As String
            Dim strCulture As String = ""
            Dim Pcode As String = ""
            sqlQuery = ""
            [CLng] = ""
            Try
                CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture
                strCulture = CurrentUICulture.TextInfo.CultureName
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strTable = "#tmpStats"
                Else
                    Randomize()
                    strTable = "tmpStats_" & (CInt(Rnd() * 10000000)).ToString
                End If
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    sqlQuery = "select * into " & strTable & " from  " & TableName(LDBCode) & "  where langid = 'en-US'"
                    Call ExecuteQuery(sqlQuery, False, 180)
                    If Not strCulture.Trim.ToUpper = "EN-US" Then
                        sqlQuery = "update " & strTable & " set descr = f2.descr, langid = f2.langid from " & strTable & " f1, " & TableName(LDBCode) & " f2 where f2.langid = '" & strCulture & "' and f1.code = f2.code"
                        Call ExecuteQuery(sqlQuery, False, 180)
                    End If
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    sqlQuery = "Create Table " & strTable & " AS select * from  " & TableName(LDBCode) & "  where UPPER(langid) = 'EN-US'"
                    Call ExecuteQuery(sqlQuery, False, 180)
                    If Not strCulture.Trim.ToUpper = "EN-US" Then
                        sqlQuery = "update " & strTable & " a set (a.descr,a.langid)=(select descr,langid from " & TableName(LDBCode) & " where UPPER(langid)='" & strCulture.Trim.ToUpper & "' and code=a.code and rownum < 2 ) where (code) in (select code from " & TableName(LDBCode) & " where UPPER(langid)='" & strCulture.Trim.ToUpper & "')"
                        Call ExecuteQuery(sqlQuery, False, 180)
                    End If
                End If
            Catch ex As Exception
            End Try
            If Order = Enums.EnumClass.myListOptions.All Then Cols = " * "
            If Order = Enums.EnumClass.myListOptions.ListCodeAndDescription Then
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBDistrict Then
                    Cols = "m.code,m.Descr"
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBTahsil Then
                    Cols = "m.code,m.Descr,m.DistCode"
                    Pcode = " where m.Distcode = " & PValue & ""
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBThana Then
                    Cols = "m.code,m.Descr,m.TahsilCode"
                    Pcode = " where m.TahsilCode = " & PValue & ""
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBBlock Then
                    Cols = "m.code,m.Descr,m.ThanaCode"
                    Pcode = " where m.ThanaCode = " & PValue & ""
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBGram Then
                    Cols = "m.code,m.Descr,m.BlockCode"
                    Pcode = " where m.BlockCode = " & PValue & ""
                End If
                If LDBCode = Enums.EnumClass.BankNatureLDB.LDBMajhara Then
                    Cols = "m.code,m.Descr,m.GramCode"
                    Pcode = " where m.GramCode = " & PValue & ""
                End If
            End If
            [CLng] = "Order by m.Code"
            ' Pcode stays empty unless a parent filter was set above, so the query then lists
            ' every row in the copy.
            sqlQuery = "Select " & Cols & " From " & strTable & " m " & Pcode & ""
            sqlQuery = sqlQuery & " " & [CLng]
            GetFillAllCombo = OpenDataTable(sqlQuery, "", True)
            DropTableExist(strTable, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
            If strTable.Trim.Length > 0 AndAlso DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then DropTableExist(strTable, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per Majhara per language, with the code and descr of each level up to
    ''' District, only where every level has a row in that same langid. Oracle compares langid
    ''' through UPPER; other databases compare the stored values directly.
    ''' </summary>
    Public Function GetMajhara() As DataTable
        Try
            Dim sqlQuery As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sqlQuery = " select   m.code,m.descr ,g.code as gramcode ,g.descr as gramdescr ,b.code as blockcode ,b.descr as blockdescr,  tn.code  as thanacode ,tn.descr as thanadescr ,t.code as thasilcode ,t.descr as thasildescr ,d.code as distcode,d.descr as distdescr from Majhara m , Gram g ,Block b ,Thana tn ,tahsil t,District d  where(m.GramCode = g.code And g.BlockCode = b.code And b.thanaCode = tn.code And tn.tahsilcode = t.code And t.distcode = d.code)  and UPPER(m.langid) = UPPER(g.langid) and UPPER(g.langid) = UPPER(b.langid) and UPPER(b.langid) = UPPER(tn.langid) and UPPER(tn.langid) = UPPER(t.langid) and   UPPER(t.langid) = UPPER(d.langid) And UPPER(d.langid) = UPPER(m.langid) "
            Else
                sqlQuery = " select   m.code,m.descr ,g.code as gramcode ,g.descr as gramdescr ,b.code as blockcode ,b.descr as blockdescr,  tn.code  as thanacode ,tn.descr as thanadescr ,t.code as thasilcode ,t.descr as thasildescr ,d.code as distcode,d.descr as distdescr from Majhara m , Gram g ,Block b ,Thana tn ,tahsil t,District d  where(m.GramCode = g.code And g.BlockCode = b.code And b.thanaCode = tn.code And tn.tahsilcode = t.code And t.distcode = d.code)  and m.langid = g.langid and g.langid = b.langid and b.langid = tn.langid and tn.langid = t.langid and   t.langid = d.langid And d.langid = m.langid "
            End If
            Return OpenDataTable(sqlQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListValues", gModuleName, True)
        End Try
    End Function
End Class
