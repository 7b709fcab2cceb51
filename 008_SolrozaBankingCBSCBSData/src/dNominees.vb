' Manages account nominees in the Nominees table and pending nominee change requests in
' IBNominees. Direct edits use GetRecord, GetList and InsertUpdateRecord, which numbers added rows
' per branch and takes NomineeNo values from dRunningNumbers. A request is staged with
' SaveIBNominees, listed with GetIBNominees or GetListIBNominationChange, and settled by
' PassRejectIBNominees, which on approval copies the pending rows into Nominees and marks the
' account's other nominees with status 9. In IBNominees a ReqStatus of null or 0 means pending; it
' becomes 1 when passed and 9 when rejected or replaced.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dNominees
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNominees"
    Protected Const TableName As String = "Nominees"
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            GetRecord = Nothing
            Dim lgSQL As String
            ' When sQuery is given it is run as is, and pBranchCode and RecordNumber are ignored.
            If IsNothing(sQuery) Then
                lgSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from Nominees where branchcode=" & pBranchCode & " and auto = " & RecordNumber
            Else
                lgSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(lgSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim objDRunningNumbers As New dRunningNumbers
            If rs.Rows.Count <= 0 Then Exit Function
            ' The first row's branch is used for every added row; a deleted first row is read
            ' through its Original version, because the current version of a deleted row cannot be
            ' read.
            Dim Auto As Integer = GetNextNomineeAuto(rs.Rows(0).Item("BranchCode", If(rs.Rows(0).RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Default)))
            ' One running number is fetched up front, and added rows that need a NomineeNo take
            ' consecutive values from it: if NextNumber returns 500 and added rows carry NomineeNo
            ' 0, 7 and 0, they end with 500, 7 and 501.
            Dim RItemNO As Integer = objDRunningNumbers.NextNumber(RunningNumbersEnum.NomineeNo)
            For Each rw As DataRow In rs.Rows
                ' Only Added rows get a new Auto; modified and deleted rows keep their keys for
                ' UpdateDataTable.
                If rw.RowState = DataRowState.Added Then
                    rw("Auto") = Auto
                    Auto = Auto + 1
                    If rw("NomineeNo") = 0 Then
                        rw("NomineeNo") = RItemNO
                        RItemNO = RItemNO + 1
                    End If
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList(ByVal AcNo As Double, ByVal SerialNumber As Short) As DataTable
        Try
            Dim lgSQL As String = "SELECT auto, branchcode, acno, name, relation, birthdate, nomineeno, Status,RelationCode,Depositnumber,Percentage,CreatedOn,NomineeCustNo,Address1,PhoneNo,AuthoPerson,AuthoPersonRelation" & _
                                  " FROM nominees where " & GetIsNullForSQL() & "(status,0) <> 9 and acno = " & AcNo
            ' A SerialNumber of 0 or less leaves all deposit numbers of the account in the query.
            If SerialNumber > 0 Then lgSQL += " and depositnumber=" & SerialNumber
            lgSQL += " order by auto"
            GetList = OpenDataTable(lgSQL, TableName)
            If Not GetList Is Nothing Then
                ' Compute returns DBNull when no row has a deposit number, and then the full
                ' result is returned unchanged.
                Dim MaxSerialNumber As Object = GetList.Compute("Max(depositnumber)", "depositnumber is not null")
                If Not IsNothing(MaxSerialNumber) AndAlso Not IsDBNull(MaxSerialNumber) Then
                    ' Only the rows of the highest deposit number are kept: rows with deposit
                    ' numbers 1, 1 and 2 reduce to the single row with 2. A maximum of 0 keeps
                    ' every row.
                    If MaxSerialNumber > 0 Then
                        Dim dvMember As DataView = GetList.DefaultView
                        dvMember.RowFilter = "depositnumber=" & MaxSerialNumber
                        GetList = dvMember.ToTable(TableName)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetListforAutho(ByVal AcNo As Double, ByVal SerialNumber As Short) As DataTable
        Try
            Dim lgSQL As String = "SELECT auto, branchcode, acno, name, relation, birthdate, nomineeno, Status,RelationCode,Depositnumber,Percentage,CreatedOn,NomineeCustNo,AuthoPerson,AuthoPersonRelation" & _
                                  " FROM nominees where acno = " & AcNo
            If SerialNumber > 0 Then lgSQL += " and depositnumber=" & SerialNumber
            ' The subquery always compares DepositNumber with SerialNumber, even when SerialNumber
            ' is 0 and the outer deposit filter was skipped.
            lgSQL += " and auto in (select firstcode from ChangeHistory where Acno =" & AcNo & " and DepositNumber = " & SerialNumber & " and Authorised = 0 )  "
            lgSQL += " order by auto"
            GetListforAutho = OpenDataTable(lgSQL, TableName)
            If Not GetListforAutho Is Nothing Then
                Dim MaxSerialNumber As Object = GetListforAutho.Compute("Max(depositnumber)", "depositnumber is not null")
                If Not IsNothing(MaxSerialNumber) AndAlso Not IsDBNull(MaxSerialNumber) Then
                    If MaxSerialNumber > 0 Then
                        Dim dvMember As DataView = GetListforAutho.DefaultView
                        dvMember.RowFilter = "depositnumber=" & MaxSerialNumber
                        GetListforAutho = dvMember.ToTable(TableName)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListforAutho", gModuleName)
        End Try
    End Function
    Public Function RemoveContents(ByVal AcnoID As Double, ByVal SerialNumber As Short) As Boolean
        Try
            ' Physically deletes the rows of one deposit number of the account, whereas
            ' PassRejectIBNominees retires rows by setting status 9.
            Dim lgSQL As String = "delete from Nominees where acno = " & AcnoID & " and depositnumber = " & SerialNumber
            ExecuteQuery(lgSQL)

            RemoveContents = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Function
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try
            Dim lgsql As String = "delete from nominees where branchcode=" & pBranchCode & " and auto=" & lgAuto
            ExecuteQuery(lgsql)
            DeleteRecord = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
    Public Function GetNomineeListRsForPassBook(ByVal dblStAcno As Double, ByVal dblEdAcno As Double, ByVal intStDepNo As Short, ByVal intEdDepNo As Short) As DataTable
        Try
            ' BETWEEN is inclusive at both ends for the account and deposit ranges, and DISTINCT
            ' collapses nominees repeated across deposits to one row.
            Dim lgSQL As String = "Select distinct Acno, upper(Name), upper(Relation)" & _
                                  " from Nominees where acno Between " & dblStAcno & " And " & dblEdAcno & " And DepositNumber Between " & intStDepNo & " And " & intEdDepNo & " "
            GetNomineeListRsForPassBook = OpenDataTable(lgSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNomineeListRsForPassBook", gModuleName)
        End Try
    End Function
    Public Function GetNextNomineeAuto(ByVal BranchID As Integer) As Integer
        Dim ds As DataTable
        Try
            ' Unlike the witness version there is no null substitution, so a branch with no
            ' nominees yields DBNull, which is mapped to 1 below.
            Dim lgSQL As String = "select max(AUTO)+ 1 as NewValue from nominees where BranchCode = " & BranchID
            ds = OpenDataTable(lgSQL, TableName)
            If ds.Rows.Count > 0 Then
                GetNextNomineeAuto = IIf(IsDBNull(ds.Rows(0).Item(0)) = True, 1, ds.Rows(0).Item(0))
            Else
                GetNextNomineeAuto = 0
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextNomineeAuto", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function
    Public Function GetListOfAllFieldsForAccount(ByVal pAcNo As Long) As DataTable
        Try
            ' Returns every row of the account, including those with status 9.
            Dim lgSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from Nominees where AcNo=" & pAcNo
            GetListOfAllFieldsForAccount = OpenDataTable(lgSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListAllFields", gModuleName)
        End Try
    End Function
    Public Function GetIBNominees(ByVal pAcNo As Long) As DataTable
        Try
            Dim lgSql As String = "select IBAuto,NomineeAuto,BranchCode,Acno,Name,RelationCode,BirthDate,NomineeNo,Status,Percentage,ReqRecDate,ReqStatus,ReqSupervisor,ReqProcessTime " & _
                         " from IBNominees " & _
                         " where (ReqStatus is null or ReqStatus = 0) and acno=" & pAcNo
            Dim dt As DataTable = OpenDataTable(lgSql, "IBNominees")
            Return dt
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetIBNominees", gModuleName)
        End Try
    End Function
    Public Function SaveIBNominees(ByVal pAcNo As Long, ByVal dt As DataTable) As Boolean
        Try
            ' Existing pending requests for the account are set to 9 before the new rows are
            ' saved, so each save replaces the earlier pending set.
            ExecuteQuery("Update IBNominees Set ReqStatus=9 where (ReqStatus is null or ReqStatus = 0) and acno=" & pAcNo)
            ' Added rows take consecutive IBAuto values starting at the number returned by
            ' GetNextAutoNo.
            Dim ibAuto As Integer = GetNextAutoNo("IBNominees", "IBAuto")
            If Not dt Is Nothing Then
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr.Item("IBAuto") = ibAuto
                        ibAuto += 1
                    End If
                Next
                UpdateDataTable(dt)
            End If
            ' Returns True even when dt is Nothing and nothing was saved.
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "SaveIBNominees", gModuleName)
        End Try
    End Function
    Public Function PassRejectIBNominees(ByVal pAcNo As Long, ByVal pSpr As Integer, ByVal pAutho As TransactionPassRejectEnum) As Boolean
        Try
            If pAutho = TransactionPassRejectEnum.Pass Then
                Dim nDt As DataTable
                Dim dt As DataTable, dr As DataRow
                Dim dtNow As Date = getBankWorkingDate()
                Dim strSql As String, i As Integer

                strSql = "select ibn.NomineeAuto,ibn.BranchCode,ibn.Acno,ibn.Name,ibn.status,r.Descr as Relation,ibn.BirthDate,ibn.NomineeNo,ibn.RelationCode,ibn.Percentage " & _
                         " from IBNominees ibn , Relation r " & _
                         " where ibn.RelationCode=r.code  and (ibn.ReqStatus is null or ibn.ReqStatus = 0) and ibn.Acno=" & pAcNo
                nDt = OpenDataTable(strSql)

                i = GetNextAutoNo("IBNominees", "IBAuto")
                If Not nDt Is Nothing AndAlso nDt.Rows.Count > 0 Then
                    Dim str As New StringBuilder
                    For Each ndr As DataRow In nDt.Rows
                        ' A positive NomineeAuto points at an existing nominee that is edited in
                        ' place; otherwise a new row is added to the empty table that
                        ' GetRecord(-1, -1) returns with the Nominees columns.
                        If Val(ndr.Item("NomineeAuto").ToString) > 0 Then
                            dt = GetRecord(ndr.Item("BranchCode"), ndr.Item("NomineeAuto"))
                            If dt.Rows.Count > 0 Then
                                dr = dt.Rows(0)
                            Else
                                dr = dt.NewRow : dt.Rows.Add(dr)
                            End If
                        Else
                            dt = GetRecord(-1, -1)
                            dr = dt.NewRow : dt.Rows.Add(dr)
                        End If
                        dr.Item("Auto") = ndr.Item("NomineeAuto")
                        dr.Item("BranchCode") = ndr.Item("BranchCode")
                        dr.Item("Acno") = ndr.Item("Acno")
                        ' Approved nominees are stored under deposit number 0 and stamped with the
                        ' bank working date rather than the clock.
                        dr.Item("DepositNumber") = 0
                        dr.Item("Name") = ndr.Item("Name")
                        dr.Item("Relation") = ndr.Item("Relation")
                        dr.Item("BirthDate") = ndr.Item("BirthDate")
                        dr.Item("NomineeNo") = ndr.Item("NomineeNo")
                        dr.Item("CreatedOn") = dtNow
                        dr.Item("Status") = ndr.Item("Status")
                        dr.Item("RelationCode") = ndr.Item("RelationCode")
                        dr.Item("Percentage") = ndr.Item("Percentage")
                        ' For added rows InsertUpdateRecord replaces the copied Auto with the
                        ' branch's next number and assigns a NomineeNo when it is 0, so the Auto
                        ' collected below is the saved key.
                        InsertUpdateRecord(dt)
                        str.Append(Val(dr.Item("Auto").ToString) & ",")
                    Next
                    ' Every other nominee of the account gets status 9: saved autos 12 and 15
                    ' build "12,15," and the trailing comma is trimmed to give not in (12,15).
                    ExecuteQuery("Update Nominees Set Status=9 where acno=" & pAcNo & " and Auto not in (" & str.ToString.Trim(",").Trim & ")")
                Else
                    ' With no pending rows to approve, every nominee of the account is retired.
                    ExecuteQuery("Update Nominees Set Status=9 where acno=" & pAcNo)
                End If

                ' The pending requests are marked approved with the supervisor and a server
                ' timestamp, using sysdate on Oracle and getdate() otherwise.
                ExecuteQuery("Update IBNominees Set ReqStatus=1, ReqSupervisor=" & pSpr & ",ReqProcessTime=" & IIf(DBType = DataBaseTypeEnum.ORACLE, "sysdate", "getdate()") & " where (ReqStatus is null or ReqStatus = 0) and acno=" & pAcNo)

            Else
                ' Rejection changes only IBNominees; the Nominees table is left untouched.
                ExecuteQuery("Update IBNominees Set ReqStatus=9, ReqSupervisor=" & pSpr & ",ReqProcessTime=" & IIf(DBType = DataBaseTypeEnum.ORACLE, "sysdate", "getdate()") & " where (ReqStatus is null or ReqStatus = 0) and acno=" & pAcNo)
            End If
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "SaveIBNominees", gModuleName)
        End Try
    End Function
    Public Function GetListIBNominationChange(ByVal pBranchCode As Integer) As DataTable
        Dim strSql As New StringBuilder
        Try
            strSql.Append("select ibn.BranchCode,ibn.Acno,a.Name " & _
                         " from IBNominees ibn, Accounts a " & _
                         " where ibn.acno=a.acno  and (a.status is null or a.status<>9) and (ibn.ReqStatus is null or ibn.ReqStatus = 0) ")
            ' A branch code of 9999 or 0 lists pending requests from all branches.
            If Not pBranchCode = 9999 And Not pBranchCode = 0 Then strSql.Append(" and ibn.BranchCode=" & pBranchCode)
            ' Grouping gives one row per account, however many nominee rows its request holds.
            strSql.Append(" group by ibn.BranchCode,ibn.Acno,a.Name")
            Return OpenDataTable(strSql.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListIBNominationChange", gModuleName)
        End Try
    End Function
End Class
