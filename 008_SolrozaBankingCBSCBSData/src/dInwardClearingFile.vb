' Handles inward clearing cheque records and the related sub-member and ECS detail tables through
' SQL text given to the inherited OpenDataTable, ExecuteQuery and UpdateDataTable. Cheques move
' through a Status chain: null or 0 becomes 1 by bank, 1 becomes 2 by own branch, and 2 becomes 3
' for data generation, each step taking only rows left by the previous one. Rows at status 3 are
' then found by cheque number, given an account through UpdateAcNo and counted by
' GetPendingChqList. The insert methods number new rows from GetNextAutoNo before saving, and some
' methods rethrow errors while others only pass them to LANVOVEXError.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dInwardClearingFile
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInwardClearingFile"
    Protected Const TableName As String = "InwardClearingFile"


    Public Function GetRecord(ByRef AutoId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String

        Try
            If IsNothing(sQuery) Then
                ' A supplied sQuery replaces the built query entirely, and AutoId is then ignored.
                sSql = dbHelper.GetSelectQuery(TableName) & " where Auto = " & AutoId
            Else
                sSql = CType(sQuery, String)
            End If
            GetRecord = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True))
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim i As Integer
        Dim dr As DataRow
        Try
            ' Only rows in Added state are numbered, consecutively from the next free value: with
            ' next value 50 and three added rows, they get 50, 51 and 52, while changed rows keep
            ' their Auto.
            i = GetNextAutoNo(TableName)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = i
                    i = i + 1

                End If

            Next


            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True))
        End Try

    End Function

    Public Function GetList(ByVal lngClgId As Long) As DataTable
        Dim strSQL As String

        Try
            strSQL = dbHelper.GetSelectQuery(TableName)
            ' A clearing-house id of zero or less adds no filter, so every row of the table is
            ' returned. An error is not rethrown, so the function then returns Nothing.
            If lngClgId > 0 Then
                strSQL = strSQL & " Where ClgHouseID = " & lngClgId
            End If
            GetList = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function


    'made for clearing data generation
    Public Function GetList(ByVal lngClgId As Long, ByVal Status As Integer) As DataTable
        Dim strSQL As String
        Dim tempTable As New DataTable

        Try
            strSQL = dbHelper.GetSelectQuery(TableName)
            If lngClgId > 0 Then
                ' Status is compared with null read as 0, but both filters are added only for a
                ' positive id; otherwise every row comes back whatever Status is passed.
                strSQL = strSQL & " Where ClgHouseID = " & lngClgId & " AND " & GetIsNullForSQL() & "(Status,0)=" & Status
            End If
            tempTable = OpenDataTable(strSQL, TableName, True)
            ' Returns Nothing rather than an empty table when no row matches, so callers must test
            ' for Nothing.
            If tempTable.Rows.Count > 0 Then
                GetList = tempTable
            Else
                GetList = Nothing
            End If

        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
            ' Clearing the local reference does not affect the table already assigned as the
            ' return value.
            tempTable = Nothing
        End Try

    End Function

    Public Function UpdateStatusBankWise(ByVal ClgHouseId As Integer, ByVal BankCode As Integer) As Boolean
        Dim strSQL As String

        Try
            strSQL = String.Empty
            ' First step of the chain: only rows with null or 0 status for this bank code in the
            ' clearing house become 1.
            strSQL = "UPDATE InwardClearingFile SET status=1 WHERE ClgHouseID=" & ClgHouseId & " AND ClgBankCd=" & BankCode & " and (Status is null or status=0)"
            ExecuteQuery(strSQL, True, 180)

        Catch ex As Exception
            basGen.LANVOVEXError(ex, "UpdateStatusBankWise", gModuleName, True)
        End Try
        ' Errors are passed to LANVOVEXError and not rethrown, so this returns True on every path. The
        ' same holds for the two branch-wise updates below.
        Return True

    End Function
    'Made For Clearing Data Generation
    Public Function UpdateStatusBranchWise(ByVal ClgHouseId As Integer, ByVal OwnBranchCode As Integer) As Boolean
        Dim strSQL As String

        Try
            strSQL = String.Empty
            ' Second step: takes only rows already at status 1, so UpdateStatusBankWise must run
            ' first for those rows.
            strSQL = "UPDATE InwardClearingFile SET status=2 WHERE ClgHouseID=" & ClgHouseId & " AND OwnBrCd=" & OwnBranchCode & " and status = 1"
            ExecuteQuery(strSQL, True, 180)

        Catch ex As Exception
            basGen.LANVOVEXError(ex, "UpdateStatusBranchWise", gModuleName, True)
        End Try
        Return True

    End Function

    'Made For Clearing Data Generation
    Public Function UpdateStatusBranchWiseDataGeneration(ByVal ClgHouseId As Integer, ByVal OwnBranchCode As Integer) As Boolean
        Dim strSQL As String

        Try
            strSQL = String.Empty
            ' Third step: rows at status 2 become 3, the only status GetRecordForChequeNo and
            ' GetPendingChqList read.
            strSQL = "UPDATE InwardClearingFile SET status=3 WHERE ClgHouseID=" & ClgHouseId & " AND OwnBrCd=" & OwnBranchCode & " and status = 2"
            ExecuteQuery(strSQL, True, 180)

        Catch ex As Exception
            basGen.LANVOVEXError(ex, "UpdateStatusBranchWiseDataGeneration", gModuleName, True)
        End Try
        Return True

    End Function

    'For any record for given cheque no based on Status
    Public Function GetRecordForChequeNo(ByVal lngClgId As Long, ByVal ChequeNo As Integer, ByVal CityCode As Integer, ByVal SelfBankClg As Integer, ByVal SelfBrClg As Integer) As DataTable
        GetRecordForChequeNo = Nothing
        Dim strSQL As String

        Try
            strSQL = dbHelper.GetSelectQuery(TableName)
            ' Matches a single cheque number at status 3 within one clearing house, city, own bank
            ' and own branch.
            strSQL = strSQL & " Where ClgHouseID = " & lngClgId & " AND " & GetIsNullForSQL() & "(Status,0)=3 and ClgBankCityCd = " & CityCode & " and OWNBankCd=" & SelfBankClg & " and OWNBrCd=" & SelfBrClg & " and FLCHQNO=" & ChequeNo
            GetRecordForChequeNo = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetRecordForChequeNo", gModuleName, True)
        End Try
    End Function

    'Update Ac No
    Public Function UpdateAcNo(ByVal intAuto As Integer, ByVal AcNo As Double, ByVal mParticulars As String, ByVal mTerminalId As Integer, ByVal pChqAlpha As String) As Boolean
        UpdateAcNo = False
        Dim strSQL As String

        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Both branches write the same columns and differ only in the server clock
                ' function for entrytime: sysdate for Oracle, GETDATE() otherwise. Particulars is
                ' trimmed but the cheque alpha is not, and quotes are doubled in both.
                strSQL = "UPDATE InwardClearingFile SET AcNo=" & AcNo & ",Particulars ='" & Replace(mParticulars.Trim, "'", "''") & "',TerminalId = " & mTerminalId & ",ChequeAlpha='" & Replace(pChqAlpha, "'", "''") & "',entrytime=sysdate WHERE Auto=" & intAuto
            Else
                strSQL = "UPDATE InwardClearingFile SET AcNo=" & AcNo & ",Particulars ='" & Replace(mParticulars.Trim, "'", "''") & "',TerminalId = " & mTerminalId & ",ChequeAlpha='" & Replace(pChqAlpha, "'", "''") & "',entrytime=GETDATE() WHERE Auto=" & intAuto
            End If

            ExecuteQuery(strSQL, True, 180)
            ' Set only after ExecuteQuery returns, because a failure is rethrown from the Catch.
            UpdateAcNo = True

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "UpdateAcNo", gModuleName, True))
        End Try
    End Function


    'made for branch wise processing
    'to get list of pending cheques
    Public Function GetPendingChqList(ByVal lngClgId As Long, ByVal CityCode As Integer, ByVal SelfBankClg As Integer, ByVal SelfBrClg As Integer) As DataTable
        GetPendingChqList = Nothing
        Dim strSQL As String

        Try
            ' The two single-row counts are cross-joined into one row. With 40 status-3 cheques,
            ' 12 of them with null or 0 acno, it gives PendingChq 12 and TotalCheques 40; a
            ' nonzero AcNo set through UpdateAcNo takes a cheque out of PendingChq.
            strSQL = " select a.PendingChq , b.TotalCheques from " & _
                     " (select count(*) as PendingChq from inwardclearingfile where clghouseid = " & lngClgId & " and  ClgBankCityCd = " & CityCode & " and OWNBankCd=" & SelfBankClg & " and OWNBrCd=" & SelfBrClg & " and  " & GetIsNullForSQL & "(status,0) = 3  and " & GetIsNullForSQL & "(acno ,0)=0) a, " & _
                     " (select count(*) as TotalCheques from inwardclearingfile where clghouseid = " & lngClgId & " and  ClgBankCityCd = " & CityCode & " and OWNBankCd=" & SelfBankClg & " and OWNBrCd=" & SelfBrClg & " and  " & GetIsNullForSQL & "(status,0) = 3 ) b "

            GetPendingChqList = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetPendingChqList", gModuleName, True)
        End Try

    End Function

    'getting list of sub member banks
    Public Function GetSubMemberList() As DataTable
        Dim strSQL As String

        Try
            strSQL = " select * from SubMemberBanks"

            GetSubMemberList = OpenDataTable(strSQL, "SubMemberBanks", True)

        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetSubMemberList", gModuleName, True)
        End Try

    End Function


    Public Function GetSubMemberFileData(ByVal pClgType As Integer, _
                                    ByVal pCityCode As Integer, _
                                    ByVal pSelfBankClg As Integer, _
                                    ByVal pSelfBranchClg As Integer, _
                                    ByVal pDate As Date) As DataTable
        Dim strSQL As StringBuilder
        strSQL = New StringBuilder
        Try
            ' The date filter is always applied, and ClgType is added only when positive.
            strSQL.Append(" select * from InwardClearingFileSubMember Where FLDATE='" & GetDateStringForSQL(pDate, False) & "' ")
            If pClgType > 0 Then
                strSQL.Append(" and ClgType=" & pClgType)
            End If

            ' A positive pCityCode adds the city filter and also the bank and branch filters after
            ' it, using pSelfBankClg and pSelfBranchClg as passed, even when they are zero.
            If pCityCode > 0 Then
                strSQL.Append(" and OWNBrCityCd=" & pCityCode)
            End If

            If pCityCode > 0 Then
                strSQL.Append(" and OWNBankCd=" & pSelfBankClg)
            End If

            If pCityCode > 0 Then
                strSQL.Append(" and OWNBrCd=" & pSelfBranchClg)
            End If

            ' The string is built before Finally clears the builder, so emptying it there does not
            ' change the query or the result.
            Return (OpenDataTable(strSQL.ToString, "InwardClearingFileSubMember", True))
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetSubMemberFileData", gModuleName, True)
        Finally
            If Not strSQL Is Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
    End Function
    'Insert Into InwardClearingFileSubMember
    Public Function InsertUpdateRecordForSubMember(ByRef rs As DataTable) As Boolean
        Dim i As Integer
        Dim dr As DataRow
        Try
            ' Numbers new sub-member rows the same way InsertUpdateRecord does, but from
            ' InwardClearingFileSubMember's own sequence.
            i = GetNextAutoNo("InwardClearingFileSubMember")
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = i
                    i = i + 1

                End If

            Next


            InsertUpdateRecordForSubMember = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "InsertUpdateRecordForSubMember", gModuleName, True))
        End Try

    End Function
    'To get Inward Clearing Sub Member Data For File Generate Based On Date, CityCodeList, Status
    Public Function GetSubMemberFileDataForFileGenerate(ByVal pDate As Date, ByVal pCityCodeList As String, ByVal pStatus As Integer) As DataTable
        Dim strSQL As StringBuilder
        strSQL = New StringBuilder
        Try
            ' The left outer joins keep sub-member rows that have no matching clearing bank or
            ' branch, leaving bankname or branchname null. City codes pass through BuildCodeList
            ' before entering the in list.
            strSQL.Append(" select I.*,cb.name as bankname,cbr.name as branchname  from InwardClearingFileSubMember I " & _
                            " left outer join clearingbanks cb on I.ClgBankCityCd=cb.citycode and I.ClgBankCd = cb.code " & _
                            " left outer join clearingbranches cbr on I.ClgBankCityCd=cbr.citycode and I.ClgBankCd = cbr.bankcode and I.ClgBrCd = cbr.code " & _
                            " Where I.Status=9 and I.FLDATE='" & GetDateStringForSQL(pDate, False) & "' " & _
                            " and I.ClgBankCityCd in (" & BuildCodeList(pCityCodeList) & ") ")
            ' A pStatus of -1 skips the extra status filter, leaving only the fixed I.Status=9
            ' test.
            If pStatus <> -1 Then
                strSQL.Append(" and " & GetIsNullForSQL() & "(I.Status,0)=" & pStatus)
            End If
            Return (OpenDataTable(strSQL.ToString, "InwardClearingFileSubMember", True))
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetSubMemberFileDataForFileGenerate", gModuleName, True)
        Finally
            If Not strSQL Is Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated code list as integers in invariant form: ' 12', '007' becomes
    ''' 12,7. Spaces and single quotes around each part are stripped, and any part that does not
    ''' parse, including an empty list, throws ArgumentException.
    ''' </summary>
    Private Function BuildCodeList(ByVal pCodeList As String) As String
        Dim codes As New System.Collections.Generic.List(Of String)
        For Each part As String In pCodeList.Split(","c)
            Dim value As Long
            ' NumberStyles.Integer allows surrounding white space and a leading sign, so -5 is
            ' accepted, but decimals and group separators are not.
            If Not Long.TryParse(part.Trim().Trim("'"c).Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid code list.", "pCodeList")
            End If
            codes.Add(value.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", codes.ToArray())
    End Function

    Public Function GetECSSubMemberFileDetails(ByVal pECSTransDate As Date, Optional ByVal pCrDr As Int16 = 0) As DataTable
        Dim strSQL As String

        Try
            strSQL = " select * from ECSRBIFileDtlSubMember where ECSTransDate = '" & GetDateStringForSQL(pECSTransDate, False) & "' "

            ' pCrDr 1 keeps transaction code 66 and 2 keeps code 22; the default 0 or any other
            ' value adds no code filter.
            If pCrDr = 1 Then
                strSQL = strSQL & " and ECSTransCode = 66 "
            ElseIf pCrDr = 2 Then
                strSQL = strSQL & " and ECSTransCode = 22 "
            End If
            GetECSSubMemberFileDetails = OpenDataTable(strSQL, "ECSRBIFileDtlSubMember", True)
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "GetECSSubMemberFileDetails", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecordForECSSubMemberFile(ByRef rs As DataTable) As Boolean
        Dim i As Integer
        Dim dr As DataRow
        Try
            i = GetNextAutoNo("ECSRBIFileDtlSubMember")
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = i
                    i = i + 1

                End If

            Next


            InsertUpdateRecordForECSSubMemberFile = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "InsertUpdateRecordForECSSubMemberFile", gModuleName, True))
        End Try

    End Function

    Public Function InsertUpdateRecordForSubMemberBanks(ByRef rs As DataTable) As Boolean
        Dim i As Integer
        Dim dr As DataRow
        Try
            ' The two-argument GetNextAutoNo call numbers on MemberNumber instead of auto, and
            ' added rows get consecutive member numbers.
            i = GetNextAutoNo("SubMemberBanks", "MemberNumber")
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("MemberNumber") = i
                    i = i + 1
                End If
            Next

            InsertUpdateRecordForSubMemberBanks = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "InsertUpdateRecordForSubMemberBanks", gModuleName, True))
        End Try

    End Function

    Public Function GetListForInwardClearingFileListforServiceBranch(ByVal lngClgHouseID As Long) As DataTable

        Dim strSql As String

        Try
            ' b.Code is aliased as branchcode ahead of the * columns, which include every column
            ' of both tables; branches are matched on their own clearing bank and branch codes.
            strSql = "select  b.Code as branchcode, * From InwardClearingFile i,BranchMaster b " _
                     & " where b.SelfBankClg =OWNBankCd and b.SelfBranchClg =OWNBrCd and " _
                     & " ClgHouseID=" & lngClgHouseID

            GetListForInwardClearingFileListforServiceBranch = OpenDataTable(strSql, "", True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetListForInwardClearingFileListforServiceBranch", gModuleName, True))
        End Try

    End Function

    Public Function GetListForRecByBranchFromServiceBranch(ByVal intClgHouseID As Integer, _
                                                            ByVal intCitycode As Integer, _
                                                            ByVal intBranchcode As Integer) As DataTable

        Dim strSQL As String

        Try
            ' Branch rows are matched by city and own branch code, and BranchWiseCheques by
            ' clearing house and branch code. Only iw columns are returned, one row for each
            ' matching BranchWiseCheques row.
            strSQL = "select iw.* from InwardClearingFile iw ,branchmaster b , BranchWiseCheques bw" _
                     & " where  b.CityCode = iw.OWNBrCityCd" _
                     & " And b.SelfBranchClg = iw.OWNBrCd" _
                     & " And iw.ClgHouseID = " & intClgHouseID & "" _
                     & " and bw.ClgAuto =iw.ClgHouseID" _
                     & " and bw.BranchCode =b.Code" _
                     & " and   b.code = " & intBranchcode


            GetListForRecByBranchFromServiceBranch = OpenDataTable(strSQL, "", True)

        Catch ex As Exception
            Throw (basGen.LANVOVEXError(ex, "GetListForRecByBranchFromServiceBranch", gModuleName, True))
        End Try

    End Function

End Class
