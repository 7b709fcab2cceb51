' Reads and updates the BranchWiseCheques table, which holds per-branch cheque counts and amounts
' for one clearing type and date. Rows move through a status cycle: pending rows have Status null
' or 0 and are listed or deleted; MarkAsDespToBrn then sets SendToBranch and Status to 1; the
' receive queries find sent rows that have RecdByBranch 0; MarkChequesRecdByBranchForServiceBranch
' sets RecdByBranch to 1; and the data-generation checks read the received rows. Most methods
' build separate Oracle and SQL Server query text that differs only in how the date literal is
' formatted. Every method wraps any exception through LANVOVEXError with its own name and rethrows
' it.
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dBranchWiseCheques
    Inherits DataCommon

    ''' <summary>
    ''' This table name is used to build the generic select, to name the returned DataTables and to
    ''' get the next Auto number.
    ''' </summary>
    Private Const TableName As String = "BranchWiseCheques"
    ''' <summary>
    ''' Passed to LANVOVEXError so that a wrapped error records which class raised it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchWiseCheques"

#Region "General Cheques Functions"
    ''' <summary>
    ''' Returns the row whose Auto equals lgAuto.
    ''' </summary>
    Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A query is built only when the caller passes none, so a non-blank sQuery makes
            ' lgAuto ignored. Because sQuery is ByRef, the caller gets back the query that was
            ' actually run.
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto

            Return OpenDataTable(sQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives new rows their keys and then saves every change in the table.
    ''' </summary>
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim intAuto As Integer
        Try
            ' The next number is fetched once and then counted up locally, so if it is 101, three
            ' added rows receive 101, 102 and 103. Modified and deleted rows keep their existing
            ' Auto.
            intAuto = GetNextAutoNo(TableName)
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row.Item("Auto") = intAuto
                    intAuto = intAuto + 1
                End If
            Next row

            Return UpdateDataTable(dt, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''function to get branch wise cheques summary for a city
    Function GetListByCity_Dt_Tp(ByVal lgServiceBr As Int32, ByVal intCityCode As Int16, ByVal intClgTp As Int16, ByVal vrClgDate As Date) As DataTable
        Dim strQuery As String = ""
        Try
            ' Only Oracle and SQL Server produce query text. Any other database type leaves the
            ' query empty.
            If DBType = DatabaseTypeEnum.Oracle Then
                ' The WHERE clause tests columns of b, so a branch with no matching cheque row
                ' drops out even though the join is an outer join. Rows are kept only while unsent
                ' or not yet dispatched, and only while not received by the branch.
                strQuery = "select b.auto,br.code,br.name,b.noofcheques,b.amount" & _
                   " from branchmaster br left outer join branchwisecheques b on br.code=b.branchcode" & _
                   " where br.citycode=" & intCityCode & " and b.entrybranchcode=" & lgServiceBr & " and b.clgtype=" & intClgTp & " and b.clgdate='" & GetDateStringForSQL(vrClgDate, False) & "' and (" & GetIsNullForSQL() & "(b.status,0)=0 or b.sendtobranch=0)" & " and br.code<>9999 and b.recdbybranch=0" & _
                   " order by br.code"
            Else
                If DBType = DatabaseTypeEnum.SQLSERVER Then

                    strQuery = "select b.auto,br.code,br.name,b.noofcheques,b.amount" & _
                      " from branchmaster br left outer join branchwisecheques b on br.code=b.branchcode" & _
                      " where br.citycode=" & intCityCode & " and b.entrybranchcode=" & lgServiceBr & " and b.clgtype=" & intClgTp & " and b.clgdate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' and (" & GetIsNullForSQL() & "(b.status,0)=0 or b.sendtobranch=0)" & " and br.code<>9999 and b.recdbybranch=0" & _
                      " order by br.code"
                End If
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListByCity_Dt_Tp", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the cheque strips of every branch in the service branch's city for one clearing type
    ''' and date, with branch names attached.
    ''' </summary>
    Function BuildRecordSetForBrWiseChqStrips(ByVal intClgTp As Int16, ByVal vrClgDate As Date, ByVal lgServiceBr As Int32) As DataTable
        Dim dt As New DataTable
        Dim objBranchMaster As New dBranchMaster
        Try
            With objBranchMaster
                ' The city code comes from the service branch's own branch-master record.
                dt = .GetRecord(lgServiceBr, Nothing)
                Dim intCityCode As Int16
                ' Any non-zero row count counts as true. If the branch is not found, intCityCode
                ' stays 0 and the query filters on city 0.
                If dt.Rows.Count Then
                    ' Appending "" turns a DBNull city code into an empty string, which Val reads
                    ' as 0.
                    intCityCode = Val(dt.Rows(0).Item("CityCode") & "")
                End If
                Dim strQuery As String
                If DBType = DatabaseTypeEnum.Oracle Then
                    ' Unlike GetListByCity_Dt_Tp, this query has no status, dispatch or
                    ' entry-branch filter, so it returns every row for the city, type and date.
                    strQuery = "select br.branchcode,b.name,br.noofcheques,br.amount from branchwisecheques br,branchmaster b" & _
                          " where b.code=br.branchcode and b.citycode=" & intCityCode & " and br.clgtype=" & intClgTp & " and br.clgdate='" & GetDateStringForSQL(vrClgDate, False) & "' order by br.branchcode"
                ElseIf DBType = DatabaseTypeEnum.SQLSERVER Then
                    strQuery = "select br.branchcode,b.name,br.noofcheques,br.amount from branchwisecheques br,branchmaster b" & _
                           " where b.code=br.branchcode and b.citycode=" & intCityCode & " and br.clgtype=" & intClgTp & " and br.clgdate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' order by br.branchcode"
                End If
                Return OpenDataTable(strQuery, TableName, True)
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "BuildRecordSetForBrWiseChqStrips", gModuleName, True)
        Finally
            objBranchMaster = Nothing
            dt = Nothing
        End Try
    End Function

    '' method to delete all the branchwise cheques where their status is NULL for a particular city, entry branch, date, cleg type
    Function DeleteRecords(ByVal intCity As Int16, ByVal vrClgDate As Date, ByVal intClgTp As Int16, ByVal lgServiceBr As Int32) As Boolean
        Dim strQuery As String
        Try
            If DBType = DatabaseTypeEnum.Oracle Then
                strQuery = "delete from branchwisecheques where citycode=" & intCity & " and clgtype=" & intClgTp & " and clgdate='" & GetDateStringForSQL(vrClgDate, False) & "' and EntryBranchCode=" & lgServiceBr & " and " & GetIsNullForSQL() & "(status,0)=0"

            ElseIf DBType = DatabaseTypeEnum.SQLSERVER Then
                strQuery = "delete from branchwisecheques where citycode=" & intCity & " and clgtype=" & intClgTp & " and clgdate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' and EntryBranchCode=" & lgServiceBr & " and " & GetIsNullForSQL() & "(status,0)=0"

            End If
            ' The delete runs with a 180-second timeout.
            ExecuteQuery(strQuery, True, 180)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "DeleteRecords", gModuleName, True)
        End Try
    End Function

    ''function to get branch wise cheque strips sent
    Function GetRecordToMarkRecd(ByVal lgBranchId As Integer, ByVal intCityCd As Int16, ByVal intClgTp As Int16, ByVal vrClgDate As Date) As DataTable
        Try
            Dim strQuery As String
            If DBType = DatabaseTypeEnum.Oracle Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchCode=" & lgBranchId & " AND CityCode=" & intCityCd & " AND ClgType=" & intClgTp & " AND ClgDate='" & GetDateStringForSQL(vrClgDate, False) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=0"
            ElseIf DBType = DatabaseTypeEnum.SQLSERVER Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchCode=" & lgBranchId & " AND CityCode=" & intCityCd & " AND ClgType=" & intClgTp & " AND ClgDate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=0"

            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordToMarkRecd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Works from the service branch's side and drops the city filter. The WHERE clause selects on
    ''' EntryBranchCode, not BranchCode.
    ''' </summary>
    Function GetRecordToMarkRecdForServiceBranch(ByVal lgBranchId As Integer, ByVal intCityCd As Int16, ByVal intClgTp As Int16, ByVal vrClgDate As Date) As DataTable
        Try
            Dim strQuery As String
            If DBType = DatabaseTypeEnum.Oracle Then
                ' Rows are summed for each clearing auto and generated file. Two dispatched rows
                ' that share one file, with 5 and 3 cheques, come back as one row of 8. Both
                ' database branches format the date the same way.
                strQuery = "select SUM(NoofCheques) as NoofCheques,SUM(Amount) as  Amount,ClgAuto,GeneratedFileName,FileWithFiller,FileWithHdrFtr from BranchWiseCheques " & " WHERE  EntryBranchCode=" & lgBranchId & " AND ClgType=" & intClgTp & " AND ClgDate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=0 group by ClgAuto,GeneratedFileName,FileWithFiller,FileWithHdrFtr"
            ElseIf DBType = DatabaseTypeEnum.SQLSERVER Then
                strQuery = "select SUM(NoofCheques) as NoofCheques,SUM(Amount) as  Amount,ClgAuto,GeneratedFileName,FileWithFiller,FileWithHdrFtr from BranchWiseCheques " & " WHERE  EntryBranchCode=" & lgBranchId & " AND ClgType=" & intClgTp & " AND ClgDate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=0 group by ClgAuto,GeneratedFileName,FileWithFiller,FileWithHdrFtr"

            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordToMarkRecdForServiceBranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pBranchesArr, pFileNameArr and strCityList are pipe-separated lists read in parallel by
    ''' position. Each file name and city must be at the same index as its branch, and every list
    ''' needs an entry for each branch.
    ''' </summary>
    Function MarkAsDespToBrn(ByVal pServiceBr As Integer, ByVal pBranchesArr As String, ByVal pFileNameArr As String, ByVal pCityCode As Int16, ByVal pClgDate As Date, ByVal pClgType As Int16, ByVal pSendOpr As Integer, Optional ByVal strCityList As String = "") As Boolean
        Dim objBanks As New dBankWiseCheques
        Dim objChqFromBrh As New dChequesRecdClgHouse
        Dim strQuery As String

        Try
            Dim arrBrh() As String = Split(pBranchesArr, "|")
            Dim arrFileNm() As String = Split(pFileNameArr, "|")
            Dim arrCity() As String = Split(strCityList, "|")
            Dim i As Integer
            ' Each branch gets its own update, which sets the dispatch flags, the operator and
            ' that branch's generated file name.
            For i = 0 To UBound(arrBrh)
                '' mark all the branch data as dispatched to respective branches
                If DBType = DatabaseTypeEnum.Oracle Then
                    ' Single quotes in the file name are doubled so that they stay inside the SQL
                    ' string literal.
                    strQuery = "Update BranchWiseCheques Set SendToBranch=1,Status=1,SendOpr=" & pSendOpr & " ,GeneratedFileName='" & Replace(arrFileNm(i), "'", "''") & "' Where EntryBranchCode=" & pServiceBr & " And CityCode=" & Val(arrCity(i)) & " And ClgDate='" & GetDateStringForSQL(pClgDate, False) & "' And ClgType=" & pClgType & " And BranchCode = " & Val(arrBrh(i))
                ElseIf DBType = DatabaseTypeEnum.SQLSERVER Then
                    strQuery = "Update BranchWiseCheques Set SendToBranch=1,Status=1,SendOpr=" & pSendOpr & " ,GeneratedFileName='" & Replace(arrFileNm(i), "'", "''") & "' Where EntryBranchCode=" & pServiceBr & " And CityCode=" & Val(arrCity(i)) & " And ClgDate='" & pClgDate.ToString(SQLDATEFORMAT(False)) & "' And ClgType=" & pClgType & " And BranchCode = " & Val(arrBrh(i))
                End If
                ' Each update runs with a 180-second timeout.
                ExecuteQuery(strQuery, True, 180)
            Next

            ' After all branch rows are updated, the matching bank-wise and clearing-house records
            ' are marked too. These calls use the single pCityCode, not the per-branch cities from
            ' the list.
            objBanks.MarkAsDespToBrn(pServiceBr, pCityCode, pClgDate, pClgType, pSendOpr)
            objChqFromBrh.MarkAsDespToBrn(pServiceBr, pCityCode, pClgDate, pClgType, pSendOpr)
            Return True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "MarkAsDespToBrn", gModuleName, True)
        Finally
            objBanks = Nothing
            objChqFromBrh = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the branch's rows that are already marked as received, for checking before data
    ''' generation runs.
    ''' </summary>
    Function GetRecordToCheckFile_Before_DataGen(ByVal lgBranchId As Integer, ByVal intCityCd As Int16, ByVal intClgTp As Int16, ByVal vrClgDate As Date) As DataTable
        Try
            Dim strQuery As String
            If DBType = DatabaseTypeEnum.Oracle Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchCode=" & lgBranchId & " AND CityCode=" & intCityCd & " AND ClgType=" & intClgTp & " AND ClgDate='" & GetDateStringForSQL(vrClgDate, False) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=1"
            ElseIf DBType = DatabaseTypeEnum.SQLSERVER Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchCode=" & lgBranchId & " AND CityCode=" & intCityCd & " AND ClgType=" & intClgTp & " AND ClgDate='" & vrClgDate.ToString(SQLDATEFORMAT(False)) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=1"
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordToCheckFile_Before_DataGen", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Marks dispatched rows as received for one clearing-house entry, city, type and date.
    ''' </summary>
    Function MarkChequesRecdByBranchForServiceBranch(ByVal lngClgHouseAuto As Long, ByVal intCityCd As Int16, ByVal dtClgDate As Date, ByVal intClgType As Int32, Optional ByVal intBranchCode As Integer = 0) As Boolean
        Dim strUpdate As String
        Try
            ' This query is the same for both database types, with the date always formatted by
            ' GetDateStringForSQL.
            strUpdate = "update BranchWiseCheques set  RecdByBranch=1 where CityCode = " & intCityCd & " And ClgType = " & intClgType & " and ClgAuto= " & lngClgHouseAuto & " and ClgDate='" & GetDateStringForSQL(dtClgDate, False) & "' AND SendToBranch=1 AND ISNULL(Status,0)=1"
            ' A branch code of 0 or less leaves the branch unfiltered, so every matching branch in
            ' the city is marked at once.
            If intBranchCode > 0 Then
                strUpdate = strUpdate & " and BranchCode= " & intBranchCode
            End If
            ExecuteQuery(strUpdate, True, 180)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "MarkChequesRecdByBranchForServiceBranch", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists branches, with names, whose rows for the clearing-house entry are sent but not
    ''' received. Null amounts and counts come back as 0.
    ''' </summary>
    Public Function GetListToBranchRecFromServiceBranch(ByVal lngClgHouseId As Long, ByVal intCityCode As Long) As DataTable
        Dim strQuery As String
        Try
            strQuery = "select Branchcode,b.Name," & GetIsNullForSQL() & "(Amount,0) as Amount," & GetIsNullForSQL() & "(NoofCheques,0) as NoofCheques from BranchWiseCheques bcw inner join branchmaster b " & " on bcw.BranchCode=b.Code where  clgauto=" & lngClgHouseId & " and bcw.SendToBranch=1 and isnull(RecdByBranch,0)=0 "
            ' The result table is given an empty name, not TableName.
            Return OpenDataTable(strQuery, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListToBranchRecFromServiceBranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same as the receive list, but it takes rows already received and adds a filter on the given
    ''' city.
    ''' </summary>
    Public Function GetListToBranchRecFromServiceBranchForDataGeneration(ByVal lngClgHouseId As Long, ByVal intCityCode As Long) As DataTable
        Dim strQuery As String
        Try
            strQuery = "select Branchcode,b.Name," & GetIsNullForSQL() & "(Amount,0) as Amount," & GetIsNullForSQL() & "(NoofCheques,0) as NoofCheques from BranchWiseCheques bcw inner join branchmaster b " & " on bcw.BranchCode=b.Code where  clgauto=" & lngClgHouseId & " and bcw.SendToBranch=1 and isnull(RecdByBranch,0)=1 and bcw.citycode =" & intCityCode
            Return OpenDataTable(strQuery, "", True)
        Catch exp As Exception
            ' The error is reported under the name GetListToBranchRecFromServiceBranch.
            Throw LANVOVEXError(exp, "GetListToBranchRecFromServiceBranch", gModuleName, True)
        End Try
    End Function

#End Region

End Class
