' Reads and writes rows of the DPClientMaster table through the DataCommon helpers it inherits.
' Each query is built as a SQL string and run with OpenDataTable or ExecuteScalar, and any failure
' is rethrown through LANVOVEXError tagged with a method name and gModuleName. Lookups are keyed
' by Auto, by the DPID and ClientID pair, by ClientID alone or by CustNo, and most of them leave
' out rows whose Status is 9. A caller can edit the returned DataTables and pass them to
' InsertUpdateRecord, which numbers new rows before saving. Three list methods return entries
' awaiting authorisation, narrowed to one user department when the branch asks for it.
Imports Solroza.Banking.CBS.Enums

Public Class dDPClientMaster
    Inherits DataCommon

    ''' <summary>
    ''' Used as the FROM target in the queries and as the table name passed to GetFieldNames,
    ''' OpenDataTable and GetNextAutoNo.
    ''' </summary>
    Private Const TableName As String = "DPClientMaster"
    ''' <summary>
    ''' Identifies this class in every error rethrown through LANVOVEXError.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDPClientMaster"

    ''' <summary>
    ''' Get the single record from Depository Participant Client Master.
    ''' </summary>
    ''' <param name="AutoNo">Pass Auto No of the record.</param>
    ''' <returns>DataTable</returns>
    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Try
            ' Status is wrapped with the function name from GetIsNullForSQL and a default of 0, so
            ' a row with no Status is kept and only rows with Status 9 are dropped. AutoNo is an
            ' Integer, so it is formatted straight into the SQL.
            Dim sQuery As String = String.Format("SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE Auto={1} AND  " & GetIsNullForSQL() & "(Status,0) <> 9 ", TableName, AutoNo)
            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return rs
    End Function
    Public Function GetRecord(ByVal DPID As String, ByVal ClientID As Long) As DataTable
        Dim rs As DataTable = Nothing
        Try
            ' DPID is trimmed, upper-cased and has each single quote doubled before it goes inside
            ' the quoted literal, so " ab'c " becomes AB''C. ClientID is a number and is not
            ' quoted.
            Dim sQuery As String = String.Format("SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE DPID='{1}' AND ClientID={2} AND  " & GetIsNullForSQL() & "(Status,0) <> 9 ", TableName, Replace(DPID.Trim.ToUpper, "'", "''"), ClientID)
            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return rs
    End Function

    Public Function GetRecordByClientId(ByVal pClientID As Long) As DataTable
        Dim rs As DataTable = Nothing
        Try
            ' Matches on ClientID alone, so the same client number under different DPIDs gives
            ' several rows.
            Dim sQuery As String = "SELECT " + GetFieldNames(TableName) + " FROM DPClientMaster WHERE ClientID=" + CStr(pClientID) + " AND " + GetIsNullForSQL() & "(Status,0) <> 9 "
            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClientId", gModuleName)
        End Try
        Return rs
    End Function

    Public Function GetRecordByCustNo(ByVal pCustNo As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Try
            ' A customer may hold more than one row here, and every one of them that is not Status
            ' 9 is returned.
            Dim sQuery As String = "SELECT " + GetFieldNames(TableName) + " FROM DPClientMaster WHERE CustNo=" + CStr(pCustNo) + " AND " + GetIsNullForSQL() & "(Status,0) <> 9 "
            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustNo", gModuleName)
        End Try
        Return rs
    End Function
 

    Public Function GetListOfDematbyCustid(ByVal intCustomerNumber As Integer) As String
        Dim rs As DataTable = Nothing
        Dim sQuery As String
        Try
            sQuery = "SELECT " + GetFieldNames(TableName) + " FROM dpclientmaster WHERE custno=" + CStr(intCustomerNumber) + " and " + GetIsNullForSQL() & "(Status,0) <> 9"
            rs = OpenDataTable(sQuery, TableName)
            ' Only the first matching row is read, and further rows for the same customer are
            ' ignored.
            If rs.Rows.Count > 0 Then
                ' Joins dpid, ClientId, ClientName, jointname1 and jointname2 with tabs and turns
                ' each null into an empty string, so the result always has four tabs. For a row
                ' with dpid X1, ClientId 7, ClientName N and no joint names, the result is X1,
                ' tab, 7, tab, N, tab, tab.
                Return IIf(IsDBNull(rs.Rows(0)("dpid")), "", rs.Rows(0)("dpid")) & vbTab & IIf(IsDBNull(rs.Rows(0)("ClientId")), "", rs.Rows(0)("ClientId")) & vbTab _
                & IIf(IsDBNull(rs.Rows(0)("ClientName")), "", rs.Rows(0)("ClientName")) & vbTab _
                & IIf(IsDBNull(rs.Rows(0)("jointname1")), "", rs.Rows(0)("jointname1")) & vbTab _
                & IIf(IsDBNull(rs.Rows(0)("jointname2")), "", rs.Rows(0)("jointname2"))
            Else
                ' An empty string, not Nothing, means the customer has no matching row.
                Return ""
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustID", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Check whether the specified Record exists in Depository Participant Client Master 
    ''' </summary>
    ''' <param name="DPID">Pass DPID </param>
    ''' <param name="ClientID">Pass ClientID</param>
    ''' <returns>Boolean</returns>
    Public Function RecordExists(ByVal DPID As String, ByVal ClientID As Long) As Boolean
        Dim bExists As Boolean = False
        Try
            ' Returns True if Record Exists otherwise False
            Dim oValue As Object
            ' There is no Status filter here, so a row with Status 9 still counts as existing,
            ' unlike GetRecord with the same keys.
            Dim sQuery As String = String.Format("SELECT Count(*) FROM {0} WHERE DPID='{1}' AND ClientID={2} ", TableName, Replace(DPID.Trim.ToUpper, "'", "''"), ClientID)
            oValue = ExecuteScalar(sQuery)
            ' Any count above zero gives True, so duplicate rows for the pair do not change the
            ' answer.
            If Not IsDBNull(oValue) AndAlso CInt(oValue) > 0 Then
                bExists = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return bExists
    End Function

    ''' <summary>
    ''' Insert/Update the record in Depository Participant Client Master
    ''' </summary>
    ''' <param name="dt">DataTable</param>
    ''' <returns>Boolean</returns>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bSuccess As Boolean = False
        Try
            ' Returns True if Inserted or Updated Successfully otherwise False

            ' Get next Auto No for the added rows
            Dim nAutoNo As Long
            ' Only Added rows get a new Auto. Modified and deleted rows keep theirs and go to
            ' UpdateDataTable as they are.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is called once, at the first added row, and later rows take
                    ' the following numbers. If it returns 50 and three rows are added, they get
                    ' 50, 51 and 52. With no added rows it is not called at all.
                    If nAutoNo = 0 Then nAutoNo = GetNextAutoNo(TableName)
                    dr("Auto") = nAutoNo
                    nAutoNo += 1
                End If
            Next
            bSuccess = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return bSuccess
    End Function

    Public Function GetAutoNo(ByVal DPID As String, ByVal ClientID As Long) As Long
        Try
            ' A null, empty or all-blank DPID returns 0 without querying.
            If String.IsNullOrEmpty(DPID) OrElse DPID.Trim = "" Then Return 0
            Dim oValue As Object
            ' No Status filter is applied here, so the Auto of a Status 9 row can be returned.
            Dim sQuery As String = String.Format("SELECT Auto FROM {0} WHERE DPID='{1}' AND ClientID={2} ", TableName, Replace(DPID.Trim.ToUpper, "'", "''"), ClientID)
            oValue = ExecuteScalar(sQuery)
            ' A null Auto gives 0, the same value returned for a blank DPID.
            If IsDBNull(oValue) Then
                Return 0
            Else
                Return CLng(oValue)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function

    Public Function GetDPIDClienID(ByVal AutoNo As Integer, ByRef DPID As String, ByRef ClientID As Long) As Boolean
        Dim bSuccess As Boolean = False
        Try
            Dim rs As DataTable
            ' Selects only the two key columns and skips Status 9 rows, like GetRecord.
            Dim sQuery As String = String.Format("SELECT DPID,ClientID FROM {0} WHERE Auto={1} AND  " & GetIsNullForSQL() & "(Status,0) <> 9 ", TableName, AutoNo)
            rs = OpenDataTable(sQuery, TableName)
            ' When no row matches, False is returned and the ByRef DPID and ClientID keep whatever
            ' the caller passed in.
            If rs IsNot Nothing AndAlso rs.Rows.Count > 0 Then
                DPID = rs.Rows(0)("DPID").ToString
                ' A null ClientID in the row makes CLng raise an error, which goes out through
                ' LANVOVEXError.
                ClientID = CLng(rs.Rows(0)("ClientID"))
                bSuccess = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDPIDClienID", gModuleName)
        End Try
        Return bSuccess
    End Function

    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsBr As New DataTable
        Dim rs As DataTable
        Dim objBranch As New dBranchMaster
        Dim nUserDeptCode As Integer
        Dim sUserDeptCode As String = ""
        Try
            ' The branch row is read first. Rows(0) needs that row to exist, so a branch code with
            ' no row ends in an error rethrown through LANVOVEXError.
            rsBr = objBranch.GetRecord(pBranchCode)

            ' When the branch sets UserDeptWiseAutho to 1, the list is narrowed to entries whose
            ' operator shares the user department of pSpr.
            If IsDBNull(rsBr.Rows(0).Item("UserDeptWiseAutho")) = False AndAlso rsBr.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                nUserDeptCode = CInt(ExecuteScalar("select  " + GetIsNullForSQL() + "(userdeptcode,0) from users where code=" + CStr(pSpr), True))
                If nUserDeptCode > 0 Then
                    sUserDeptCode = " and u.userdeptcode=" + CStr(nUserDeptCode) + " "
                Else
                    ' If the user's department reads as 0 or null, an empty DataTable with no
                    ' columns is returned instead of an unfiltered list.
                    Return New DataTable
                End If
            End If

            ' Entries await entry authorisation when Authorised is 0 or null. The operator and
            ' node shown are those of the entry.
            Dim sQuery1 As String = "SELECT dp.Auto,dp.DPID,dp.ClientID,dp.ClientName,u.AlphaCode as Opr,dp.EntryNode as Node FroM DPCLientMaster dp LEFT OUTER JOIN Users u ON dp.EntryOpr=u.Code " _
                                    & " WHERE   " + GetIsNullForSQL() & "(dp.Authorised,0)=0 AND  " + GetIsNullForSQL() & "(dp.Status,0) <> 9 "

            ' The department filter, when set, is appended after the WHERE conditions and applies
            ' to the joined Users row u.
            Dim sQuery As String = sQuery1 + sUserDeptCode

            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName)
        End Try
        Return rs
    End Function

    Public Function GetUnAuthorisedCloseList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsBr As New DataTable
        Dim rs As DataTable
        Dim objBranch As New dBranchMaster
        Dim nUserDeptCode As Integer
        Dim sUserDeptCode As String = ""
        Try
            rsBr = objBranch.GetRecord(pBranchCode)

            ' Same branch and department check as GetUnAuthorisedEntryList.
            If IsDBNull(rsBr.Rows(0).Item("UserDeptWiseAutho")) = False AndAlso rsBr.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                nUserDeptCode = CInt(ExecuteScalar("select  " + GetIsNullForSQL() + "(userdeptcode,0) from users where code=" + CStr(pSpr), True))
                If nUserDeptCode > 0 Then
                    sUserDeptCode = " and u.userdeptcode=" + CStr(nUserDeptCode) + " "
                Else
                    Return New DataTable
                End If
            End If

            ' Null Authorised defaults to 3 here, so only rows with Authorised stored as 0 are
            ' listed and rows with no value are left out, unlike the entry list.
            Dim sQuery1 As String = "SELECT dp.Auto,dp.DPID,dp.ClientID,dp.ClientName,u.AlphaCode as Opr,dp.EntryNode as Node FroM DPCLientMaster dp LEFT OUTER JOIN Users u ON dp.EntryOpr=u.Code " _
                                    & " WHERE  " + GetIsNullForSQL() & "(dp.Authorised,3)=0 AND  " + GetIsNullForSQL() & "(dp.Status,0) <> 9 "

            Dim sQuery As String = sQuery1 + sUserDeptCode

            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCloseList", gModuleName)
        End Try
        Return rs
    End Function

    Public Function GetUnAuthorisedCorrectionList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsBr As New DataTable
        Dim rs As DataTable
        Dim objBranch As New dBranchMaster
        Dim nUserDeptCode As Integer
        Dim sUserDeptCode As String = ""
        Try
            rsBr = objBranch.GetRecord(pBranchCode)

            ' Same branch and department check as the other two lists.
            If IsDBNull(rsBr.Rows(0).Item("UserDeptWiseAutho")) = False AndAlso rsBr.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                nUserDeptCode = CInt(ExecuteScalar("select  " + GetIsNullForSQL() + "(userdeptcode,0) from users where code=" + CStr(pSpr), True))
                If nUserDeptCode > 0 Then
                    sUserDeptCode = " and u.userdeptcode=" + CStr(nUserDeptCode) + " "
                Else
                    Return New DataTable
                End If
            End If

            ' Rows with Authorised 2 are listed. The operator and node come from CorrOpr and
            ' CorrNode, so with the department filter on, it is the correcting operator's
            ' department that must match.
            Dim sQuery1 As String = "SELECT dp.Auto,dp.DPID,dp.ClientID,dp.ClientName,u.AlphaCode as Opr,dp.CorrNode as Node FroM DPCLientMaster dp LEFT OUTER JOIN Users u ON dp.CorrOpr=u.Code " _
                                    & " WHERE  " + GetIsNullForSQL() & "(dp.Authorised,0)=2 AND   " + GetIsNullForSQL() & "(dp.Status,0) <> 9 "
            Dim sQuery As String = sQuery1 + sUserDeptCode

            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCorrectionList", gModuleName)
        End Try
        Return rs
    End Function
    Public Function GetClientList(ByVal DPID As String) As DataTable
        Dim rs As DataTable = Nothing
        Dim sQuery As String = String.Empty
        Try
            ' Builds one query per database type. Any other DBType leaves sQuery empty when it
            ' reaches OpenDataTable.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The client columns are prefixed with alias a, and descriptions come from left
                ' joins on EN-US rows. A client whose codes have no description is still listed,
                ' with nulls in those columns.
                sQuery = "SELECT " + GetFieldNames(TableName, "a") + ",b.Descr AS ClientTypeDesc,c.Descr AS ClientSubTypeDesc,d.Descr AS CategoryDesc,e.Descr AS OccupationDesc "
                sQuery += " ,f.Descr AS NomRelationDesc, CASE a.BankAcType WHEN 1 THEN 'Saving' WHEN 2 THEN 'Current' ELSE '' END AS BankAcTypeDesc, "
                ' Gender 1 gives Female, and any other value, null included, gives Male. A
                ' BankAcType other than 1 or 2 gives an empty string.
                sQuery += " CASE a.Gender WHEN 1 THEN 'Female' ELSE 'Male' END AS GenderDesc  "
                sQuery += " FROM DPClientMaster a  "
                sQuery += " LEFT OUTER JOIN ClientType b ON a.ClientType=b.Code AND upper(b.LangID)='EN-US'  "
                sQuery += " LEFT OUTER JOIN ClientSubType c ON a.ClientType=c.ClientType AND a.ClientSubType=c.Code AND upper(c.LangID) ='EN-US' "
                sQuery += " LEFT OUTER JOIN CategoryType d ON a.Category=d.Code AND upper(d.LangID)='EN-US' "
                sQuery += " LEFT OUTER JOIN Occupation e ON a.Occupation=e.Code AND upper(e.LangID)='EN-US' "
                sQuery += " LEFT OUTER JOIN Relation f ON a.NomRelation=f.Code AND upper(f.LangID)='EN-US' "
                ' Only authorised (Authorised 1), non-Status-9 clients of the DPID are listed.
                ' Here the DPID only has its quotes doubled and is not trimmed or upper-cased as
                ' in the keyed lookups.
                sQuery += " WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND " & GetIsNullForSQL() & "(a.Authorised,0)=1 AND a.DPID='" & Replace(DPID, "'", "''") & "' "
                sQuery += " ORDER BY a.ClientID "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT " + GetFieldNames(TableName, "a") + ",b.Descr AS ClientTypeDesc,c.Descr AS ClientSubTypeDesc,d.Descr AS CategoryDesc,e.Descr AS OccupationDesc "
                sQuery += " ,f.Descr AS NomRelationDesc, decode(a.BankAcType,1,'Saving',2,'Current') AS BankAcTypeDesc, "
                ' Unlike the SQL Server branch, decode leaves Gender and BankAcType values other
                ' than 1 and 2 as null.
                sQuery += " decode(a.Gender,1,'Female',2,'Male') AS GenderDesc  "
                sQuery += " FROM DPClientMaster a  "
                sQuery += " LEFT OUTER JOIN ClientType b ON a.ClientType=b.Code AND upper(b.LangID)='EN-US'  "
                sQuery += " LEFT OUTER JOIN ClientSubType c ON a.ClientType=c.ClientType AND a.ClientSubType=c.Code AND upper(c.LangID) ='EN-US' "
                sQuery += " LEFT OUTER JOIN CategoryType d ON a.Category=d.Code AND upper(d.LangID) ='EN-US' "
                sQuery += " LEFT OUTER JOIN Occupation e ON a.Occupation=e.Code AND upper(e.LangID) ='EN-US' "
                sQuery += " LEFT OUTER JOIN Relation f ON a.NomRelation=f.Code AND upper(f.LangID) ='EN-US' "
                sQuery = sQuery + " WHERE nvl(a.Status,0) <> 9 AND nvl(a.Authorised,0)=1 AND a.DPID='" + Replace(DPID, "'", "''") + "' "
                sQuery += " ORDER BY a.ClientID "
            End If

            rs = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientList", gModuleName)
        End Try
        Return rs
    End Function
    ''' <summary>
    ''' Check whether the specified Record exists in Depository Participant Client Master 
    ''' </summary>
    ''' <param name="DPID">Pass DPID </param>
    ''' <param name="ClientID">Pass Customer No</param>
    ''' <returns>Boolean</returns>
    Public Function CustRecordExists(ByVal DPID As String, ByVal ClientID As Long) As Boolean
        Dim bExists As Boolean = False
        Try
            ' Returns True if Record Exists otherwise False
            Dim oValue As Object
            ' The ClientID argument is compared with the Custno column, not ClientID, and no
            ' Status filter applies.
            Dim sQuery As String = String.Format("SELECT Count(*) FROM {0} WHERE DPID='{1}' AND Custno={2} ", TableName, Replace(DPID.Trim.ToUpper, "'", "''"), ClientID)
            oValue = ExecuteScalar(sQuery)
            If Not IsDBNull(oValue) AndAlso CInt(oValue) > 0 Then
                bExists = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustRecordExists", gModuleName)
        End Try
        Return bExists
    End Function
End Class
