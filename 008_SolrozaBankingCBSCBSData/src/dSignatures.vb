' Reads and writes rows of the Signatures table, and builds lists and one Crystal report about
' missing photos and signatures, for a data layer that runs on either Oracle or SQL Server and
' picks its SQL dialect from DBType. Most methods set blnUseSignServer to True before touching the
' database and clear it in Finally, so the overridden UseSignServer property reports True only
' while such a call is running. GetShaheenRep and GetAcDtl never set it, and GetAuthorisedList
' sets it only after its branch and department lookups. Queries are built as strings and run
' through inherited helpers such as OpenDataTable, ExecuteQuery and ExecuteScalar, and every
' caught exception is rethrown wrapped by LANVOVEXError with a method label and gModuleName. The
' two missing-signature methods build a staging table, set its Photo and Sign flags through a
' fixed sequence of updates, and then read back only the rows that are still incomplete.
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine

Public Class dSignatures
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with each method's label, so a wrapped error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSignatures"
    ''' <summary>
    ''' Serves as the SQL table name, as the key for dbHelper.GetFieldNames and GetNextAutoNo, and
    ''' as the name given to most returned DataTables.
    ''' </summary>
    Protected Const TableName As String = "Signatures"

    ''' <summary>
    ''' Backing field for UseSignServer. It is True only between a method's first step and its
    ''' Finally block, and it is shared by every method of this instance.
    ''' </summary>
    Private blnUseSignServer As Boolean

    ''' <summary>
    ''' Overrides the base property so that it reports the per-call flag and not a fixed value.
    ''' </summary>
    Protected Overrides ReadOnly Property UseSignServer() As Boolean
        Get
            Return blnUseSignServer
        End Get
    End Property

    ''' <summary>
    ''' Returns the non-Status-9 rows for one account and signatory number. A non-Nothing sQuery
    ''' replaces the whole statement verbatim, so AcnoID and pSignNo are then ignored.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal AcnoID As Double, ByVal pSignNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strSQL As String
        Try
            ' The flag is set inside Try, so the Finally block clears it even when building the
            ' query or OpenDataTable throws.
            blnUseSignServer = True

            If IsNothing(sQuery) Then
                ' GetIsNullForSQL supplies the null-replacement function placed before
                ' "(Status,0)", so a null Status counts as 0 and the row is kept.
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where " & GetIsNullForSQL() & "(Status,0) <> 9 and Acno = " & AcnoID & " and SignatoriesNo = " & pSignNo
            Else
                strSQL = sQuery
            End If

            GetRecordByAcNo = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Lists, across all branches, the accounts opened on VDate and the customers opened on VDate
    ''' that have no account, keeping only those that still lack a photo or a sign.
    ''' </summary>
    Public Function GetSignaturewithout(ByVal VDate As Date) As DataTable
        Dim rs As New DataTable
        Dim query As String
        ' VB names are case-insensitive, so this local shadows the TableName constant for the
        ' whole method. As a result, the final OpenDataTable names its result after the staging
        ' table and not after Signatures.
        Dim Tablename As String = ""
        Try
            blnUseSignServer = True
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The staging name joins a clock stamp and a number from 0 to 999. For example, at
                ' 10:05:09 with Rnd() = 0.4567, Int(456.7) gives "tmpSign100509456".
                Tablename = "tmpSign" & VB.Format(Now, "hhmmss") & Int(Rnd() * 1000)
                ' The first half of the UNION gives one row per account opened on the date. The
                ' second half adds customers opened on the date with acno 0, but only when they
                ' own no account. Customer 501 with account 12345 therefore appears once, under
                ' 12345, while customer 502 with no account appears as (502, 0). Photo and Sign
                ' both start at 0.
                query = " create table " & Tablename & " as select a.customernumber,a.acno,a.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " from accounts a,users u1,users u2 " & _
                    " where a.openingdate='" & VDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                    " and a.operator=u1.code and a.supervisor=u2.code " & _
                    " and nvl(a.status,0)<>9" & _
                    " Union " & _
                    " select c.code as customernumber,0 as acno,C.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " from customer c,users u1,users u2 " & _
                    " where c.opendate =  '" & VDate.ToString(SQLDATEFORMAT, usCulture) & "'" & _
                    " and c.operator=u1.code and c.supervisor=u2.code " & _
                    " and nvl(c.status,0)<>9" & _
                    " and c.code not in (select customernumber from accounts where customernumber=c.code) "
                ' The table has to exist before the four flag updates below can run against it.
                ExecuteQuery(query, True)

                ' For base types 1 and 2, the photo is looked up per customer in
                ' customersignatures by custno, so every staged row of that customer is flagged.
                query = "update " & Tablename & " set photo=1 where CustomerNumber IN(select c.code from customer c,customersignatures cu " & _
                    " Where c.Code = cu.custno  " & _
                    " and c.basetype in (1,2) and cu.photo is not null)"
                ExecuteQuery(query, True)
                query = " update " & Tablename & " set sign=1 where customernumber in(select c.code from customer c,customersignatures cu " & _
                   " Where c.Code = cu.custno  " & _
                   " and c.basetype in (1,2) and cu.sign is not null )"
                ExecuteQuery(query, True)

                ' For base types 3 and 4, photos and signs are looked up per account in signatures
                ' by acno. Rows staged with acno 0 only match here if a signatures row carries
                ' acno 0.
                query = "update " & Tablename & " set photo=1 " & _
                    " where acno in(select a.acno from customer c,signatures cu,accounts a " & _
                    " Where a.acno=cu.acno and a.customernumber=c.code " & _
                    " and c.basetype in (3,4) and cu.photo is not null )"
                ExecuteQuery(query, True)
                query = "update " & Tablename & " set sign=1 " & _
                    " where acno in(select a.acno from customer c,signatures cu,accounts a " & _
                    " Where a.acno=cu.acno and a.customernumber=c.code " & _
                    " and c.basetype in (3,4) and cu.sign is not null )"
                ExecuteQuery(query, True)
            Else
                ' The '#' prefix makes a SQL Server local temporary table, which is visible only
                ' to the session that created it. It uses the same stamp-plus-random naming as the
                ' Oracle branch.
                Tablename = "#tmpSign" & VB.Format(Now, "hhmmss") & Int(Rnd() * 1000)

                ' SELECT ... INTO creates and fills the table in one statement, using the same
                ' UNION and the same rules as the Oracle branch.
                query = " select a.customernumber,a.acno,a.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " Into " & Tablename & _
                    " from accounts a,users u1,users u2 " & _
                    " where a.openingdate='" & VDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                    " and a.operator=u1.code and a.supervisor=u2.code " & _
                    " and IsNull(a.status,0)<>9" & _
                    " Union " & _
                    " select c.code as customernumber,0 as acno,C.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " from customer c,users u1,users u2 " & _
                    " where c.opendate =  '" & VDate.ToString(SQLDATEFORMAT, usCulture) & "'" & _
                    " and c.operator=u1.code and c.supervisor=u2.code " & _
                    " and IsNull(c.status,0)<>9" & _
                    " and c.code not in (select customernumber from accounts where customernumber=c.code) "
                ExecuteQuery(query, False)

                ' UPDATE ... FROM expresses the same base-type 1 and 2 photo rule as a join on the
                ' staging alias t1 and not as an IN subquery.
                query = "update " & Tablename & " set photo=1" & _
                    " from " & Tablename & " t1,customer c,customersignatures cu " & _
                    " Where t1.CustomerNumber = c.Code And c.Code = cu.custno  " & _
                    " and c.basetype in (1,2) and cu.photo is not null "
                ExecuteQuery(query, False)

                query = " update " & Tablename & " set sign=1" & _
                   " from " & Tablename & " t1,customer c,customersignatures cu " & _
                   " Where t1.CustomerNumber = c.Code And c.Code = cu.custno  " & _
                   " and c.basetype in (1,2) and cu.sign is not null "
                ExecuteQuery(query, False)

                ' The account-level rules join through accounts, so that the customer's base type
                ' decides whether this rule applies to a staged acno.
                query = "update " & Tablename & " set photo=1" & _
                    " from " & Tablename & " t1,customer c,signatures cu,accounts a " & _
                    " Where t1.acno= cu.acno and a.acno=t1.acno and a.customernumber=c.code " & _
                    " and c.basetype in (3,4) and cu.photo is not null "
                ExecuteQuery(query, False)
                query = "update " & Tablename & " set sign=1" & _
                    " from " & Tablename & " t1,customer c,signatures cu,accounts a " & _
                    " Where t1.acno= cu.acno and a.acno=t1.acno and a.customernumber=c.code " & _
                    "  and c.basetype in (3,4) and cu.sign is not null "
                ExecuteQuery(query, False)
            End If

            ' A row survives if either flag is still 0. For example, photo=1 and sign=0 is
            ' returned, while photo=1 and sign=1 is dropped.
            query = "select * from " & Tablename & " where photo=0 or sign=0 "
            rs = OpenDataTable(query, TableName, True)
            Return rs


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSignaturewithout", gModuleName)
        Finally
            ' Return has already taken the reference to rs, so clearing the local here does not
            ' affect the caller's table.
            rs = Nothing
            blnUseSignServer = False
            ' On Oracle the staging table is a real table and is dropped here on success and on
            ' failure. On SQL Server, cnClose is called instead, and a # table lasts only as long
            ' as its session.
            If DBType = DataBaseTypeEnum.Oracle Then
                If Tablename <> "" Then
                    DropTableExist(Tablename, True)
                End If
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            End If

        End Try
    End Function
    ''' <summary>
    ''' Same listing as GetSignaturewithout, but limited to mBranchCode and rendered as Crystal
    ''' report 9009. blndata tells the caller whether a report came back, because Nothing is
    ''' returned both when no rows qualify and when the report cannot be loaded.
    ''' </summary>
    Public Function GetSignaturewithoutRep(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal VDate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As String, ByVal workingdate As Date) As ReportDocument
        Dim rs As New DataTable
        Dim query As String
        Dim Tablename As String = ""
        Dim oRptData As New clsCallReport
        Try
            blnUseSignServer = True

            If DBType = DataBaseTypeEnum.Oracle Then
                Tablename = "tmpSign" & VB.Format(Now, "hhmmss") & Int(Rnd() * 1000)
                ' Removes any leftover table that happens to have the same generated name, so the
                ' CREATE TABLE below does not collide with it.
                DropTableExist(Tablename, True)
                ' The account half of the UNION is filtered by a.branchcode. The customer half has
                ' no branch condition of its own; mBranchCode only narrows the NOT IN test to
                ' accounts of that branch.
                query = "create table " & Tablename & " as select a.customernumber,a.acno,a.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " from accounts a,users u1,users u2 " & _
                    " where a.openingdate='" & VDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                    " and a.operator=u1.code and a.supervisor=u2.code " & _
                    " and nvl(a.status,0)<>9 and a.branchcode = " & mBranchCode & " Union " & _
                    " select c.code as customernumber,0 as acno,C.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " from customer c,users u1,users u2 " & _
                    " where c.opendate =  '" & VDate.ToString(SQLDATEFORMAT, usCulture) & "'" & _
                    " and c.operator=u1.code and c.supervisor=u2.code " & _
                    " and nvl(c.status,0)<>9" & _
                    " and c.code not in (select customernumber from accounts where customernumber=c.code  and branchcode = " & mBranchCode & ") "
                ExecuteQuery(query, True)

                query = "update " & Tablename & " set photo=1" & _
                    " where customernumber in(select c.code from customer c,customersignatures cu " & _
                    " Where c.Code = cu.custno  " & _
                    " and c.basetype in (1,2) and cu.photo is not null) "
                ExecuteQuery(query, True)

                query = "update " & Tablename & " set sign=1" & _
                   " where customernumber in(select c.code from customer c,customersignatures cu " & _
                   " Where c.Code = cu.custno  " & _
                   " and c.basetype in (1,2) and cu.sign is not null) "
                ExecuteQuery(query, True)

                query = "update " & Tablename & " set photo=1" & _
                    " where acno in(select a.acno from customer c,signatures cu,accounts a " & _
                    " Where a.acno= cu.acno and a.customernumber=c.code  " & _
                    "and c.basetype in (3,4) and cu.photo is not null) "
                ExecuteQuery(query, True)
                query = "update " & Tablename & " set sign=1" & _
                    " where acno in(select a.acno from customer c,signatures cu,accounts a " & _
                    " Where a.acno= cu.acno and a.customernumber=c.code " & _
                    " and c.basetype in (3,4) and cu.sign is not null) "
                ExecuteQuery(query, True)
            Else
                Tablename = "#tmpSign" & VB.Format(Now, "hhmmss") & Int(Rnd() * 1000)
                query = " select a.customernumber,a.acno,a.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " Into " & Tablename & _
                    " from accounts a,users u1,users u2 " & _
                    " where a.openingdate='" & VDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                    " and a.operator=u1.code and a.supervisor=u2.code " & _
                    " and IsNull(a.status,0)<>9 and a.branchcode = " & mBranchCode & " Union " & _
                    " select c.code as customernumber,0 as acno,C.name,0 as Photo,0 as sign,u1.alphacode as opr,u2.alphacode as spr " & _
                    " from customer c,users u1,users u2 " & _
                    " where c.opendate =  '" & VDate.ToString(SQLDATEFORMAT, usCulture) & "'" & _
                    " and c.operator=u1.code and c.supervisor=u2.code " & _
                    " and IsNull(c.status,0)<>9" & _
                    " and c.code not in (select customernumber from accounts where customernumber=c.code  and branchcode = " & mBranchCode & ") "
                ExecuteQuery(query, False)

                query = "update " & Tablename & " set photo=1" & _
                    " from " & Tablename & " t1,customer c,customersignatures cu " & _
                    " Where t1.CustomerNumber = c.Code And c.Code = cu.custno  " & _
                    " and c.basetype in (1,2) and cu.photo is not null "
                ExecuteQuery(query, False)
                query = " update " & Tablename & " set sign=1" & _
                   " from " & Tablename & " t1,customer c,customersignatures cu " & _
                   " Where t1.CustomerNumber = c.Code And c.Code = cu.custno  " & _
                   " and c.basetype in (1,2) and cu.sign is not null "
                ExecuteQuery(query, False)

                query = "update " & Tablename & " set photo=1" & _
                    " from " & Tablename & " t1,customer c,signatures cu,accounts a " & _
                    " Where t1.acno= cu.acno and a.acno=t1.acno and a.customernumber=c.code " & _
                    " and c.basetype in (3,4) and cu.photo is not null "
                ExecuteQuery(query, False)
                query = "update " & Tablename & " set sign=1" & _
                    " from " & Tablename & " t1,customer c,signatures cu,accounts a " & _
                    " Where t1.acno= cu.acno and a.acno=t1.acno and a.customernumber=c.code " & _
                    "  and c.basetype in (3,4) and cu.sign is not null "
                ExecuteQuery(query, False)
            End If

            ' The local Tablename again shadows the TableName constant, so both this query and the
            ' OpenDataTable name refer to the staging table.
            query = "select * from " & Tablename & " where photo=0 or sign=0 "
            rs = OpenDataTable(query, TableName, True)
            ' When nothing is missing, blndata becomes False and Nothing is returned. The Finally
            ' block still drops or closes the staging table.
            If rs.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' m_Report is read only after GetReport reports success. On failure, blndata is False
            ' and no report is returned.
            If oRptData.GetReport(9009, RptFileTypeEnum.CrystalReport, True) Then
                ' Binds the incomplete rows to the report's first table, so its columns must match
                ' the staging table's columns.
                oRptData.m_Report.Database.Tables(0).SetDataSource(rs)
                With oRptData.m_Report.ReportDefinition
                    ' The header text objects are found by name in the first section of
                    ' PageHeaderArea1. The bank, branch and city values are joined with single
                    ' spaces.
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                    ' For example, userid "U1" and terminalid "T3" give "User ID : U1/T3".
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    ' workingdate is turned into text by VB's default Date-to-string conversion,
                    ' so its layout follows the current culture.
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Signatures /PhotoGraph not Recevied As On  : " & workingdate
                    CType(.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date : " & Now.Date
                End With
            Else
                blndata = False
                Return Nothing
            End If
            ' Set to True only after the data source and all four text objects are filled.
            blndata = True
            Return oRptData.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSignaturewithout", gModuleName)
        Finally
            rs = Nothing
            If DBType = DataBaseTypeEnum.Oracle Then
                If Tablename <> "" Then
                    DropTableExist(Tablename, True)
                End If
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            End If
            ' Here the flag is cleared after the staging cleanup, so the cleanup runs while the
            ' flag is still True.
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Saves the table through UpdateDataTable. Only row 0 is checked: when it is new, it gets
    ''' the next Auto number first, and other added rows get none here. An empty table fails at
    ''' Rows(0) and surfaces through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            blnUseSignServer = True

            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0).Item("Auto") = GetNextAutoNo(TableName)
            End If
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Returns a short column list for one account, skips rows whose SignatoriesNo is null and
    ''' orders by SignatoriesNo. Unlike the GetRecord methods, it has no Status filter, so Status 9
    ''' rows are included.
    ''' </summary>
    Public Function GetList(ByVal AcNo As Double) As DataTable
        Try
            blnUseSignServer = True

            Dim strSQL As String = "SELECT BranchCode, Acno, SignatoriesNo, Name FROM " & TableName & " where acno = " & AcNo & " and SignatoriesNo is not null" & " order by SignatoriesNo"

            GetList = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetRecordByAcNo, keyed on CustNo. A non-Nothing sQuery is run unchanged in
    ''' place of the built statement.
    ''' </summary>
    Public Function GetRecordByCustID(ByVal pCustId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strSQL As String

        Try
            blnUseSignServer = True

            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where " & GetIsNullForSQL() & "(Status,0) <> 9 and CustNo = " _
                            & pCustId
            Else
                strSQL = sQuery
            End If
            GetRecordByCustID = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustID", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function


    ''' <summary>
    ''' Same pattern keyed on UserID. It excludes Status 9 unless sQuery replaces the statement.
    ''' </summary>
    Public Function GetRecordByUserID(ByVal pUserID As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strSQL As String
        Try
            blnUseSignServer = True
            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where " & GetIsNullForSQL() & "(Status,0) <> 9 and UserID = " _
                            & pUserID
            Else
                strSQL = sQuery
            End If

            GetRecordByUserID = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByUserID", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Has no Status filter, so a row is returned by its Auto number whatever its Status is.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Dim strSQL As String
        Try
            blnUseSignServer = True

            strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where auto=" & pAutoNo

            GetRecordByAuto = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of one branch that are not yet authorised, with pSigType choosing which
    ''' kind of signature row qualifies. When the branch enables department-wise authorisation, the
    ''' list is limited to rows whose operator is in pSpr's department.
    ''' </summary>
    Public Function GetAuthorisedList(ByVal pBranchCode As Integer, ByVal pSigType As Int16, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim strSQL As String = ""
        Dim rsBranch As New DataTable
        Dim objBranchReg As New dBranchMaster
        Dim strApp As String = ""

        Dim intDeptCode As Integer

        Try
            ' Rows(0) is read directly below, so a branch code with no record throws, and the
            ' error surfaces through LANVOVEXError.
            rsBranch = objBranchReg.GetRecord(pBranchCode)

            ' The department limit applies only when UserDeptWiseAutho is exactly 1. A null or any
            ' other value leaves strApp empty.
            If Not IsDBNull(rsBranch.Rows(0)("UserDeptWiseAutho")) Then
                If rsBranch.Rows(0)("UserDeptWiseAutho") = 1 Then
                    ' Looks up the department of user pSpr. For example, if pSpr is 17 and that
                    ' user's department is 4, strApp limits a.operator to users of department 4.
                    intDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If intDeptCode > 0 Then
                        strApp = " and a.operator in (select u.code from users u where u.userdeptcode=" & intDeptCode & ") "
                    Else
                        ' When pSpr has no department, an empty DataTable with no columns is
                        ' returned without any Signatures query being run.
                        Return New DataTable
                    End If
                End If
            End If

            ' Set only here, so the branch lookup and the department lookup above run while the
            ' flag is still False.
            blnUseSignServer = True
            Select Case pSigType
                ' Case 1 keeps rows that have a nonzero CustNo and an empty EmpCode.
                Case 1  'General Photo / Sign  (i.e. for WholeBranch)

                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        strSQL = "Select a.* from Signatures a " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.CustNo,0)<>0 and " & GetIsNullForSQL() & "(a.EmpCode,'')='' and " & _
                        "a.BranchCode = " & pBranchCode
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle stores '' as NULL, so the Oracle branches replace nulls with a
                        ' single space and compare with ' ' instead of ''.
                        strSQL = "Select a.* from Signatures a " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.CustNo,0)<>0 and " & GetIsNullForSQL() & "(a.EmpCode,' ')=' ' and " & _
                        "a.BranchCode = " & pBranchCode
                    End If

                ' Case 2 keeps rows with nonzero Acno and SignatoriesNo and an empty EmpCode. It
                ' returns a fixed column list with blank sign and photo placeholders, and with
                ' operator repeated under the name userid.
                Case 2  'Signatories Photo / Sign
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        strSQL = "Select a.Branchcode, a.custno, a.acno, a.signatoriesno, a.operator as userid, " & _
                            " a.name, '' as sign, '' as photo, a.operator, a.supervisor, a.authorised, a.nodeid, a.authoriseddatetime, a.status" & _
                        " from Signatures a  " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.Acno,0)<>0 and " & GetIsNullForSQL() & "(a.SignatoriesNo,0)<> 0 and " & GetIsNullForSQL() & "(a.EmpCode,'')='' and " & _
                        "a.BranchCode = " & pBranchCode
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "Select a.Branchcode, a.custno, a.acno, a.signatoriesno, a.operator as userid, " & _
                            " a.name, '' as sign, '' as photo, a.operator, a.supervisor, a.authorised, a.nodeid, a.authoriseddatetime, a.status" & _
                        " from Signatures a  " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.Acno,0)<>0 and " & GetIsNullForSQL() & "(a.SignatoriesNo,0)<> 0 and " & GetIsNullForSQL() & "(a.EmpCode,' ')=' ' and " & _
                        "a.BranchCode = " & pBranchCode
                    End If

                ' Case 3 keeps rows with a UserID and no EmpCode. SQL Server tests UserID against
                ' '', while Oracle tests it numerically against 0.
                Case 3  'LOANIVM
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        strSQL = "Select a.* from Signatures a  " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.UserID,'')<>'' and " & GetIsNullForSQL() & "(a.EmpCode,'')='' and " & _
                        "a.BranchCode = " & pBranchCode
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "Select a.* from Signatures a  " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.UserID,0)<>0 and " & GetIsNullForSQL() & "(a.EmpCode,' ')=' '  and " & _
                        "a.BranchCode = " & pBranchCode
                    End If

                ' Case 4 keeps rows with a nonzero Acno and a non-empty EmpCode, and adds EmpCode
                ' to the case 2 column list.
                Case 4       'Signature Module
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        strSQL = "Select a.Branchcode, a.custno, a.acno, a.signatoriesno, a.operator as userid, " & _
                            "a.name, '' as sign, '' as photo, a.operator, a.supervisor, a.authorised, a.nodeid, a.authoriseddatetime, a.status,a.EmpCode" & _
                        " from Signatures a  " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.Acno,0)<>0  and " & GetIsNullForSQL() & "(a.EmpCode,'')<>'' and " & _
                        "a.BranchCode = " & pBranchCode
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "Select a.Branchcode, a.custno, a.acno, a.signatoriesno, a.operator as userid, " & _
                            "a.name, '' as sign, '' as photo, a.operator, a.supervisor, a.authorised, a.nodeid, a.authoriseddatetime, a.status,a.EmpCode" & _
                        " from Signatures a  " & _
                        " Where " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & _
                        GetIsNullForSQL() & "(a.Acno,0)<>0  and " & GetIsNullForSQL() & "(a.EmpCode,' ')<>' ' and " & _
                        "a.BranchCode = " & pBranchCode
                    End If

            End Select
            ' Every case gets the common Status 9 exclusion plus strApp. strApp is either empty or
            ' the department filter built above.
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(Status,0) <> 9 " & strApp
            GetAuthorisedList = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthorisedList", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Returns authorised type-8 transactions with crdr 3 or 6, together with each scroll's
    ''' per-branch crdr 3 and crdr 6 totals. A date other than the working date reads
    ''' MonthlyTransactions for that date, and the working date reads dailytransactions without a
    ''' date filter.
    ''' </summary>
    Public Function GetShaheenRep(ByVal pFromCurrency As String, ByVal mWorkingDate As Date, ByVal mScrollDate As Date, ByVal mBranchCode As Long) As DataTable
        Dim strSQL As String
        Dim mCurSql As String
        Dim strCurrency As String
        Try
            ' The comparison ignores case, so "ALL", "all" or "All" selects every currency. Any
            ' other code is compared in upper case, with its quotes doubled for the SQL literal.
            If UCase(pFromCurrency) <> "ALL" Then
                strCurrency = " and UPPER(mt.CurrencyCode) = '" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
            Else
                ' This filter is always true except where CurrencyCode is null, because in SQL a
                ' null never equals itself.
                strCurrency = " and mt.CurrencyCode = mt.CurrencyCode "
            End If
            ' The comparison uses the full Date values, so two dates with different time parts
            ' count as different here.
            If mScrollDate <> mWorkingDate Then
                mCurSql = "MonthlyTransactions"
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Each correlated subquery totals the amounts of the same scrollid and branch
                    ' for one crdr value, filtered to the same status, type and date as the outer
                    ' rows.
                    strSQL = "select m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                                                " (select Sum(b.Amount) from " & mCurSql & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                                "and b.scrollid>0 and  b.crdr=3 and nvl(b.status,0)=0 and b.type<26 and mt.authorised= 1 and trndate='" & mScrollDate.ToString(SQLDATEFORMAT, usCulture) & "') as crdr3amt, " & _
                                                " (select Sum(b.Amount) from " & mCurSql & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                                "and b.scrollid>0 and  b.crdr=6 and nvl(b.status,0)=0 and b.type<26 and mt.authorised=1 and trndate='" & mScrollDate.ToString(SQLDATEFORMAT, usCulture) & "') as crdr6amt, " & _
                                                " mt.acno as macno,a.alphacode as mactype,(select alphacode from users where code = mt.operator) as operator, " & _
                                                "(select alphacode from users where code = mt.supervisor) as supervisor,  mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from " & mCurSql & " mt, accounttype a, accounts m " & _
                                                " where UPPER(a.CurrencyCode) = UPPER(m.CurrencyCode) and mt.Type  = 8 and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0  " & _
                                             strCurrency & " and (mt.crdr = 3 or mt.crdr = 6) and nvl(mt.status,0)=0 and mt.type<26 and mt.authorised= 1  and mt.trndate='" & mScrollDate.ToString(SQLDATEFORMAT, usCulture) & "'"
                Else
                    ' SUM without GROUP BY already yields a single row, so TOP 1 does not change
                    ' these totals.
                    strSQL = "select m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                                               " (select top 1 Sum(b.Amount) " & _
                                               " from " & mCurSql & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                               "and b.scrollid>0 and  b.crdr=3 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised= 1 and trndate='" & mScrollDate.ToString(SQLDATEFORMAT, usCulture) & "') as crdr3amt, " & _
                                               " (select top 1 Sum(b.Amount) from " & mCurSql & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                               "and b.scrollid>0 and  b.crdr=6 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised=1 and trndate='" & mScrollDate.ToString(SQLDATEFORMAT, usCulture) & "') as crdr6amt, " & _
                                               " mt.acno as macno,a.alphacode as mactype,(select alphacode from users where code = mt.operator) as operator, " & _
                                               "(select alphacode from users where code = mt.supervisor) as supervisor,  mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from " & mCurSql & " mt, accounttype a, accounts m " & _
                                               " where a.CurrencyCode = m.CurrencyCode and mt.Type  = 8 and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0  " & _
                                              strCurrency & " and (mt.crdr = 3 or mt.crdr = 6) and IsNull(mt.status,0)=0 and mt.type<26 and mt.authorised= 1  and mt.trndate='" & mScrollDate.ToString(SQLDATEFORMAT, usCulture) & "'"
                End If
            Else
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The working-date path also requires mt.actype to equal m.actype. That
                    ' condition is absent from the MonthlyTransactions path.
                    strSQL = "select m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                                                " (select Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                                "and b.scrollid>0 and  b.crdr=3 and nvl(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr3amt, " & _
                                                " (select Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                                "and b.scrollid>0 and  b.crdr=6 and nvl(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr6amt, " & _
                                                " mt.acno as macno,a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, " & _
                                                "(select alphacode from users where code = mt.supervisor) as supervisor,  mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from dailytransactions mt, accounttype a, accounts m " & _
                                                " where mt.Type  = 8 and a.currencycode=m.currencycode and mt.actype=m.actype and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0 " & strCurrency & " and " & _
                                                " (mt.crdr = 3 or mt.crdr = 6) and nvl(mt.status,0)=0 and mt.type<26 and mt.authorised= 1"
                Else
                    strSQL = "select m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                                               " (select top 1 Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                               "and b.scrollid>0 and  b.crdr=3 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised= 1 ) as crdr3amt, " & _
                                               " (select top 1  Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " & _
                                               "and b.scrollid>0 and  b.crdr=6 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr6amt, " & _
                                               " mt.acno as macno,a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, " & _
                                               "(select alphacode from users where code = mt.supervisor) as supervisor,  mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from dailytransactions mt, accounttype a, accounts m " & _
                                               " where mt.Type  = 8 and a.currencycode=m.currencycode and mt.actype=m.actype and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0 " & strCurrency & " and " & _
                                               " (mt.crdr = 3 or mt.crdr = 6) and IsNull(mt.status,0)=0 and mt.type<26 and mt.authorised= 1"
                End If
            End If
            ' 9999 skips the branch filter, and any other value limits the outer rows to that
            ' branch code.
            If mBranchCode <> 9999 Then
                strSQL = strSQL & " and mt.branchcode =" & mBranchCode
            End If
            ' The returned DataTable gets an empty table name, and this method leaves
            ' blnUseSignServer untouched.
            GetShaheenRep = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetShaheenRep", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes pStatus to the row with Auto = pAutoNo, with no range check. The Catch always
    ''' rethrows, so the method either returns True or throws, even when no row matches.
    ''' </summary>
    Public Function UpdateStatus(ByVal pAutoNo As Integer, ByVal pStatus As Integer) As Boolean
        Dim bReturn As Boolean = False

        Dim strSQL As String

        Try
            blnUseSignServer = True

            strSQL = "UPDATE Signatures SET Status=" & pStatus & " WHERE Auto=" & pAutoNo

            ExecuteQuery(strSQL, True)
            bReturn = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatus", gModuleName)

        Finally
            blnUseSignServer = False
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True when user pUserID has at least one Signatures row whose Authorised is null or
    ''' 0. It otherwise keeps the function's default of False.
    ''' </summary>
    Public Function IsSignatoriesPhotoSignUnAuthorised(ByVal pUserID As Integer) As Boolean
        Dim sqlQuery As String
        Dim intRows As Integer

        Try
            blnUseSignServer = True

            sqlQuery = "SELECT COUNT(UserID ) FROM Signatures WHERE UserID =" & pUserID & " AND " & _
                       GetIsNullForSQL() & "(Authorised,0)=0 "
            intRows = ExecuteScalar(sqlQuery, True)
            If intRows > 0 Then
                IsSignatoriesPhotoSignUnAuthorised = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSignatoriesPhotoSignUnAuthorised", gModuleName)

        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Matches EmpCode ignoring case and surrounding spaces, with quotes doubled. For example, "
    ''' ab'c " becomes 'AB''C'. Status 9 rows are excluded.
    ''' </summary>
    Public Function GetRecordByEmpCode(ByVal AcnoID As Double, ByVal pEmpCode As String) As DataTable
        Dim strSQL As String

        Try
            blnUseSignServer = True
            strSQL = "SELECT " & dbHelper.GetFieldNames(TableName) & _
                " FROM Signatures WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 AND AcNo = " & AcnoID & " AND UPPER(EmpCode) = '" & pEmpCode.Trim.ToUpper.Replace("'", "''") & "'"
            GetRecordByEmpCode = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByEmpCode", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Overload keyed on account and employee code, using the same trimmed, upper-case,
    ''' quote-doubled match. It counts unauthorised rows only.
    ''' </summary>
    Public Function IsSignatoriesPhotoSignUnAuthorised(ByVal pAcNo As Long, ByVal pEmpCode As String) As Boolean
        Dim sqlQuery As String
        Dim intRows As Integer

        Try
            blnUseSignServer = True

            sqlQuery = "SELECT COUNT(EmpCode) FROM Signatures WHERE AcNo=" & pAcNo & " AND UPPER(EmpCode) = '" & pEmpCode.Trim.ToUpper.Replace("'", "''") & "' AND " & _
                       GetIsNullForSQL() & "(Authorised,0)=0 "
            intRows = ExecuteScalar(sqlQuery, True)
            If intRows > 0 Then
                IsSignatoriesPhotoSignUnAuthorised = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSignatoriesPhotoSignUnAuthorised", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function


    ''' <summary>
    ''' Counts authorised, non-Status-9 rows that have an EmpCode. On SQL Server an empty-string
    ''' EmpCode is not null and so is also counted.
    ''' </summary>
    Public Function EmpSignatureExistsForAcNo(ByVal pAcNo As Long) As Boolean
        Dim sqlQuery As String
        Dim intRows As Integer

        Try
            blnUseSignServer = True

            sqlQuery = "SELECT COUNT(EmpCode) FROM Signatures WHERE AcNo=" & pAcNo & " AND EmpCode IS NOT NULL AND " & _
                       GetIsNullForSQL() & "(Authorised,0)=1 AND " & _
                       GetIsNullForSQL() & "(Status,0) <> 9 "
            intRows = ExecuteScalar(sqlQuery, True)
            If intRows > 0 Then
                EmpSignatureExistsForAcNo = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "EmpSignatureExistsForAcNo", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

    ''' <summary>
    ''' Returns at most one authorised, non-Status-9 employee row for the account, with no signatory
    ''' number and with a sign or a photo. The row with the lowest EmpCode is chosen.
    ''' </summary>
    Public Function GetFirstEmpPhotoSignForAcNo(ByVal pAcNo As Long) As DataTable
        Dim rsSign As DataTable = Nothing
        Dim strSQL As String = ""

        Try
            blnUseSignServer = True

            If DBType = DataBaseTypeEnum.Oracle Then
                ' ROWNUM is applied in the outer query, after the inner ORDER BY has sorted the
                ' rows, so "RowNum < 2" keeps the first EmpCode and not an arbitrary row.
                strSQL = "SELECT * FROM (SELECT " & dbHelper.GetFieldNames(TableName) & " FROM Signatures WHERE AcNo = " & _
                            pAcNo & " AND (SignatoriesNo IS NULL OR SignatoriesNo=0) AND (EmpCode IS NOT NULL) AND NVL(Status,0) <> 9 AND NVL(Authorised,0)=1 And (Sign is not null or Photo is not null) ORDER BY EmpCode) WHERE RowNum < 2"
            Else
                ' TOP 1 with ORDER BY gives the same choice on SQL Server. The explicit EmpCode <>
                ' '' check stands in for Oracle's treatment of '' as NULL.
                strSQL = "SELECT TOP 1 " & dbHelper.GetFieldNames(TableName) & " FROM Signatures WHERE AcNo = " & _
                            pAcNo & " AND (SignatoriesNo IS NULL OR SignatoriesNo=0) AND (EmpCode IS NOT NULL AND EmpCode <> '') AND ISNULL(Status,0) <> 9 AND ISNULL(Authorised,0)=1 And (Sign is not null or Photo is not null) ORDER BY EmpCode"
            End If
            rsSign = OpenDataTable(strSQL, "EmpPhotoSign", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFirstEmpPhotoSignForAcNo", gModuleName)
        Finally
            blnUseSignServer = False
        End Try

        ' This line is reached only when no exception occurred, because the Catch always rethrows.
        Return rsSign
    End Function


    ''' <summary>
    ''' Fills the ByRef outputs from the account joined to its customer, and returns True only when
    ''' the account exists. Otherwise it returns False and the outputs keep whatever the caller
    ''' passed in.
    ''' </summary>
    Public Function GetAcDtl(ByVal dblAcno As Double, ByRef intCustNo As Integer, ByRef bytBasetype As Byte, _
            ByRef bytSignAtAc As Byte, ByRef bytMinor As Byte, ByRef intBranchcode As Integer) As Boolean
        Dim myRs As DataTable = Nothing
        Dim strSql As String = String.Empty

        Try

            ' GetIsNullForSQL turns a null minor or SignAtAccount into 0 so that the Byte
            ' assignments below receive a number.
            strSql = "select a.acno,c.Code,c.BaseType," & GetIsNullForSQL() & "(c.minor,0) as minor," & GetIsNullForSQL() & "(a.SignAtAccount,0) as SignAtAccount,a.branchcode From accounts a,customer c where a.CustomerNumber =c.Code and a.Acno = " & dblAcno

            myRs = OpenDataTable(strSql, "", True)
            If myRs.Rows.Count > 0 Then
                ' The column values are converted implicitly to the ByRef types, so a null Code or
                ' BranchCode, which the query does not replace, would throw here.
                intCustNo = myRs.Rows(0)("Code")
                ' The Byte targets accept 0 to 255. A larger stored value throws
                ' OverflowException, which surfaces through LANVOVEXError.
                bytBasetype = myRs.Rows(0)("BaseType")
                bytMinor = myRs.Rows(0)("Minor")
                bytSignAtAc = myRs.Rows(0)("SignAtAccount")
                intBranchcode = myRs.Rows(0)("BranchCode")
                ' Set only after all five outputs are assigned, so True means every output holds
                ' the fetched values.
                GetAcDtl = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcDtl", gModuleName)
        End Try

    End Function

End Class
