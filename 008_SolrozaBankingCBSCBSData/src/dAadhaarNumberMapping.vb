' Reads and writes the AadhaarNumberMapping table, which links an Aadhaar number to an account,
' and builds the lists used to map, authorise and export those links. A change goes in as an
' unauthorised row through UpdateAadhaarDetails. GetListForAuthorisation lists it per branch and
' GetListForAuthoDisplay shows it, then UpdateRecordForAuthorise settles it. Only rows with
' Authorised=1 reach GetListForMapperFileGeneration or GetAccountMappeToAadhaarNo. Both
' file-generation methods return pending rows; given a file name, they add one AadhaarFileHistory
' row and stamp each returned row with its AutoNo in one transaction, so later calls skip those
' rows. Each catch block rethrows through LANVOVEXError tagged with gModuleName.
#Region " Namespaces to Import "

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Data.SqlDbType
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared

#End Region

Public Class dAadhaarNumberMapping : Inherits DataCommon

#Region " Variables "

    ''' <summary>
    ''' dbHelper builds GetRecord's select and the mapper file's field list from this table's
    ''' columns, and it is also the name given to the loaded DataTable.
    ''' </summary>
    Private Const TableName As String = "AadhaarNumberMapping"
    ''' <summary>
    ''' Passed with a method name to LANVOVEXError in each catch block, so wrapped errors point back
    ''' to this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAadhaarNumberMapping"

#End Region


#Region " Get a Record "

    ''' <summary>
    ''' Returns the row with the given AutoNo, or an empty table with the table's columns when none
    ''' matches. UpdateAadhaarDetails calls it with -1 to get such an empty table, relying on no row
    ''' having AutoNo -1.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " where AutoNo = " & pAutoNo
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try

    End Function

#End Region

#Region " Insert,Update Functions "

    ''' <summary>
    ''' Hands dt to UpdateDataTable and returns its result. Neither this method nor
    ''' UpdateAadhaarDetails sets AutoNo before an insert.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        InsertUpdateRecord = False
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch excp As Exception
            InsertUpdateRecord = False
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

#End Region


#Region " Get List For Mapping"

    ''' <summary>
    ''' Lists the customer's accounts with base type 2, 3 or 4, processover=1 and status other than
    ''' 9. The first half takes accounts whose customernumber is the customer (ownjoint 0); the
    ''' second takes accounts linked to the customer by a JointNames row whose status, null counted
    ''' as 0, is not 9 (ownjoint 1). The outer join fills acno1 and AutoNo only when a mapping with
    ''' status other than 9 links the account to pAadhaarNo, so a null acno1 marks an unmapped
    ''' account. Because ownjoint differs, an account that is both owned and joint appears twice.
    ''' </summary>
    Public Function GetListForMapping(pCustNo As Integer, pAadhaarNo As Int64) As DataTable
        Try
            Dim SQL As String = "select c.AadharNumber,a.AcNo,a.Name,ast.Descr as StatusDescr, opm.Descr as OperationModeDescr,a.basetype,aa.acno as acno1, 0 as ownjoint,aa.AutoNo" & _
                                " from Customer c, Accounts a Left outer join AccountStatus ast on a.status=ast.code and ast.langid='EN-US'" & _
                                " left outer join operationmode opm on a.operationmode=opm.code and opm.langid='EN-US' " & _
                                " left outer join AadhaarNumberMapping aa on aa.AcNo=a.acno and aa.status<>9 and (aa.AadhaarNumber is not null and aa.AadhaarNumber=" & pAadhaarNo & ") " & _
                                "  where a.customernumber=c.code and a.basetype in (2,3,4) and a.customernumber=" & pCustNo & " and a.processover=1 and a.status <> 9 " & _
                                " Union  select c.AadharNumber,a.AcNo,a.Name,ast.Descr as StatusDescr, opm.Descr as OperationModeDescr,a.basetype,aa.acno as acno1, 1 as ownjoint,aa.AutoNo" & _
                                " from Customer c, JointNames j, Accounts a Left outer join AccountStatus ast on a.status=ast.code and ast.langid='EN-US'" & _
                                " left outer join operationmode opm on a.operationmode=opm.code and opm.langid='EN-US' " & _
                                " left outer join AadhaarNumberMapping aa on aa.AcNo=a.acno and aa.status<>9 and (aa.AadhaarNumber is not null and aa.AadhaarNumber=" & pAadhaarNo & ") " & _
                                "  where a.acno=j.acno and j.CustNo=c.code and isnull(j.Status,0)<>9 and a.basetype in (2,3,4) and c.code=" & pCustNo & " and a.processover=1 and a.status <> 9 " & _
                                " order by a.acno"
            Return OpenDataTable(SQL, "", True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", gModuleName, True)
        End Try

    End Function

#End Region


#Region " UpdateAadhaarDetails  "

    ''' <summary>
    ''' Returns False without writing when that check finds a pending row. If pPrevAuto &gt; 0 and
    ''' blnUnMapp is set, it flags the old row status 9 and unauthorised and stops, so the unmapping
    ''' awaits authorisation on that same row. If pPrevAuto &gt; 0 and blnUnMapp is clear, it flags
    ''' the old row status 9 and then inserts a new row. If pPrevAuto is 0, it only inserts.
    ''' </summary>
    Public Function UpdateAadhaarDetails(ByVal pCustNo As Integer, ByVal lngAcNo As Int64, ByVal pAaadharNumber As Int64, ByVal pOprId As Integer, _
                                        ByVal pWorkingDate As Date, ByVal pNode As Integer, ByVal branchCode As Integer, ByVal blnUnMapp As Boolean, pPrevAuto As Integer) As Boolean

        ' A pending row for the same Aadhaar number on any account blocks the request.
        ' Val(objAadhaarNo & "") turns a Nothing or DBNull count into 0. A pending unmapping
        ' (status 9, Authorised 0) is not counted.
        Try

            'check whether unauthed record exists with same Aadhaar number or not
            Dim objAadhaarNo As Object = ExecuteScalar("select count(*) from AadhaarNumberMapping where AadhaarNumber=" & pAaadharNumber & " and authorised=0 and status<>9", True)
            If Val(objAadhaarNo & "") > 0 Then Return False

            Dim st As String
            If pPrevAuto > 0 Then
                If blnUnMapp = True Then
                    'case of unmapping
                    st = "Update AadhaarNumberMapping set status=9,Authorised=0 where AutoNo=" & pPrevAuto
                    ExecuteQuery(st, True, 180)
                    Return True
                End If
                ' Flagging the old row status 9 before the insert drops it at once from
                ' GetListForMapping's join and from GetAccountMappeToAadhaarNo, while its
                ' Authorised value is left unchanged.
                st = "Update AadhaarNumberMapping set status=9 where AutoNo=" & pPrevAuto
                ExecuteQuery(st, True, 180)
            End If


            Dim dt As DataTable
            Dim dr As DataRow
            ' Fetches an empty table with the right columns to hold the new row.
            dt = GetRecord(-1)
            dr = dt.NewRow()

            dr("AadhaarNumber") = pAaadharNumber
            dr("AcNo") = lngAcNo
            dr("OprId") = pOprId
            dr("EntryDate") = pWorkingDate
            dr("Entrytime") = Now()
            dr("EntryNode") = pNode
            ' Status 0 with Authorised 0 puts the row in GetListForAuthorisation's list and keeps
            ' it out of GetAccountMappeToAadhaarNo and the mapper file until it is authorised.
            dr("Status") = 0
            dr("branchCode") = branchCode
            dr("Authorised") = 0
            ' Links back to the replaced row, or holds 0 for a first mapping.
            ' GetListForAuthorisation returns it so UpdateRecordForAuthorise mode 2 can restore
            ' that row.
            dr("PrevAuto") = pPrevAuto

            dt.Rows.Add(dr)

            Return UpdateDataTable(dt, True)


        Catch excp As Exception
            Throw LANVOVEXError(excp, "UpdateAadhaarDetails", gModuleName, True)
        End Try

    End Function

#End Region

#Region " GetListForMapperFileGeneration"
    ''' <summary>
    ''' Fills pOutList with every authorised mapping that has status other than 9 and no file yet,
    ''' plus the account name and customer number, and returns True. With a non-empty pFileName it
    ''' also adds an AadhaarFileHistory row of FileType 1 and sets FileGenerated=1 and FileRefAuto
    ''' on each returned row, all in one transaction. It returns False only when cnOpenSP's
    ''' connection is not open.
    ''' </summary>
    Public Function GetListForMapperFileGeneration(ByVal pGenOprId As Integer, ByVal pGenDate As Date, ByVal pFileName As String, ByRef pOutList As DataTable) As Boolean

        Dim tn As DbTransaction
        Dim blnTransStarted As Boolean
        Dim cn As DbConnection
        Dim dtHis As DataTable

        Try

            Dim dr As DataRow
            Dim sQuery As String = "select " & dbHelper.GetFieldNames(TableName, "a") & ",ac.Name as AcName,ac.CustomerNumber from AadhaarNumberMapping a, Accounts ac " & _
                                    " where a.acno=ac.acno and a.Authorised=1 and a.status<>9 and (a.FileGenerated is null or a.FileGenerated=0)"

            ' The list is read before the transaction starts, so the rows marked below are exactly
            ' those handed to the caller.
            pOutList = OpenDataTable(sQuery, TableName, True)
            ' With no pending rows, no history row is written even when a file name is given.
            If pOutList.Rows.Count = 0 Then Return True

            If pFileName <> "" Then
                'File name is very much there so we need to enter file details into AadhaarFileHistory Table

                cn = cnOpenSP()
                ' The Finally block still closes and disposes cn on this early return.
                If cn.State <> ConnectionState.Open Then Return False

                ' blnTransStarted tells the Catch block whether there is a transaction to roll
                ' back.
                tn = cn.BeginTransaction()
                blnTransStarted = True

                sQuery = "select " & dbHelper.GetFieldNames("AadhaarFileHistory") & " from AadhaarFileHistory where autono=-1"
                dtHis = OpenDataTable(sQuery, cn, tn, "AadhaarFileHistory")
                dr = dtHis.NewRow
                ' Next key is max+1 read inside the transaction, e.g. max 41 gives 42. On an empty
                ' table max is NULL, Val yields 0, and the first row gets 1.
                dr("AutoNo") = Val(ExecuteScalar("select max(AutoNo) from AadhaarFileHistory", cn, tn) & "") + 1
                dr("FileName") = pFileName
                dr("GenOprId") = pGenOprId
                dr("GenDate") = pGenDate
                dr("GenDateTime") = Now()
                ' A missing DestBankIIN appSetting gives Nothing, which Val turns into 0.
                dr("BankAadharIIN") = Val(System.Configuration.ConfigurationManager.AppSettings.Item("DestBankIIN") & "")
                ' FileType 1 here and 2 in GetListForReturnFileGeneration tell the two kinds of
                ' history rows apart.
                dr("FileType") = 1
                dtHis.Rows.Add(dr)
                UpdateDataTable(dtHis, True, cn, tn)

                'Mark all records with file generated
                For Each drNew As DataRow In pOutList.Rows
                    drNew("FileGenerated") = 1
                    ' Every returned row gets the same FileRefAuto, the key just given to the
                    ' history row.
                    drNew("FileRefAuto") = dr("AutoNo")
                Next
                ' Saved in the same transaction as the history row, so either the history row and
                ' all marks are stored or, after a rollback, none are.
                UpdateDataTable(pOutList, True, cn, tn)

                'Commit the transaction
                tn.Commit()
                cn.Close()
                ' Cleared only after commit, so a later error does not try to roll back committed
                ' work.
                blnTransStarted = False
            End If
            Return True
        Catch excp As Exception
            If blnTransStarted Then
                ' Rollback failures are swallowed so the original exception is the one rethrown.
                Try : tn.Rollback() : Catch excp2 As Exception : End Try
            End If
            Throw LANVOVEXError(excp, "GetListForMapperFileGeneration", gModuleName, True)

        Finally

            'Closing cn object
            If Not IsNothing(cn) Then
                If cn.State = ConnectionState.Open Then cn.Close()
                cn.Dispose()
                cn = Nothing
            End If

            'Disposing tn object
            If Not IsNothing(tn) Then tn.Dispose() : tn = Nothing
            'Disposing dtHis object
            If Not IsNothing(dtHis) Then dtHis.Clear() : dtHis.Dispose() : dtHis = Nothing
        End Try

    End Function
#End Region


#Region " GetListForReturnFileGeneration"
    ''' <summary>
    ''' Follows the same flow as GetListForMapperFileGeneration, but over AadhaarInwardDetails rows
    ''' with no file yet. It joins their header for settlementDate and outer-joins Accounts, so rows
    ''' with an unmatched account number still appear with null account columns. pReturn filters on
    ''' VoucherEntry, with null counted as 0: 0 keeps exactly 1, 1 keeps more than 1, 2 keeps 1 or
    ''' more, and any other value adds no filter. For example, VoucherEntry 3 is returned for
    ''' pReturn 1 or 2 but not 0. A file name records a history row of FileType 2.
    ''' </summary>
    Public Function GetListForReturnFileGeneration(ByVal pGenOprId As Integer, ByVal pGenDate As Date, ByVal pFileName As String, ByVal pReturn As Int16, ByRef pOutList As DataTable) As Boolean

        Dim tn As DbTransaction
        Dim blnTransStarted As Boolean
        Dim cn As DbConnection
        Dim dtHis As DataTable
        Dim dr As DataRow
        Dim sQuery As String

        Try

            sQuery = "select " & dbHelper.GetFieldNames("AadhaarInwardDetails", "a") & ",ac.Name as AcName,ac.CustomerNumber,ac.Basetype,h.settlementDate" & _
                                    " from AadhaarInwardheader h, AadhaarInwardDetails a left outer join Accounts ac " & _
                                    " on a.acno=ac.acno" & _
                                    " where h.autono=a.headerauto and (a.FileGenerated is null or a.FileGenerated=0) "

            If pReturn = 1 Then sQuery = sQuery & " and " & GetIsNullForSQL() & "(a.VoucherEntry,0) > 1 " '-- Cant be mapped because of multiple accounts
            If pReturn = 0 Then sQuery = sQuery & " and " & GetIsNullForSQL() & "(a.VoucherEntry,0) = 1 "
            If pReturn = 2 Then sQuery = sQuery & " and " & GetIsNullForSQL() & "(a.VoucherEntry,0) >= 1 "

            pOutList = OpenDataTable(sQuery, "AadhaarInwardDetails", True)
            If pOutList.Rows.Count = 0 Then Return True

            If pFileName <> "" Then
                'File name is very much there so we need to enter file details into AadhaarFileHistory Table

                cn = cnOpenSP()
                If cn.State <> ConnectionState.Open Then Return False

                tn = cn.BeginTransaction()
                blnTransStarted = True

                sQuery = "select " & dbHelper.GetFieldNames("AadhaarFileHistory") & " from AadhaarFileHistory where autono=-1"
                dtHis = OpenDataTable(sQuery, cn, tn, "AadhaarFileHistory")
                dr = dtHis.NewRow
                ' Same max+1 numbering as the mapper file, so both file kinds share one AutoNo
                ' sequence in AadhaarFileHistory.
                dr("AutoNo") = Val(ExecuteScalar("select max(AutoNo) from AadhaarFileHistory", cn, tn) & "") + 1
                dr("FileName") = pFileName
                dr("GenOprId") = pGenOprId
                dr("GenDate") = pGenDate
                dr("GenDateTime") = Now()
                dr("BankAadharIIN") = Val(System.Configuration.ConfigurationManager.AppSettings.Item("DestBankIIN") & "")
                dr("FileType") = 2
                dtHis.Rows.Add(dr)
                UpdateDataTable(dtHis, True, cn, tn)

                'Mark all records with file generated
                For Each drNew As DataRow In pOutList.Rows
                    drNew("FileGenerated") = 1
                    drNew("FileRefAuto") = dr("AutoNo")
                Next
                ' The marks on the inward detail rows are saved in the same transaction as the
                ' history row.
                UpdateDataTable(pOutList, True, cn, tn)

                'Commit the transaction
                tn.Commit()
                cn.Close()
                blnTransStarted = False
            End If
            Return True

        Catch excp As Exception
            If blnTransStarted Then
                Try : tn.Rollback() : Catch excp2 As Exception : End Try
            End If
            Throw LANVOVEXError(excp, "GetListForReturnFileGeneration", gModuleName, True)
        Finally

            'Closing cn object
            If Not IsNothing(cn) Then
                If cn.State = ConnectionState.Open Then cn.Close()
                cn.Dispose()
                cn = Nothing
            End If

            'Disposing tn object
            If Not IsNothing(tn) Then tn.Dispose() : tn = Nothing
            'Disposing dtHis object
            If Not IsNothing(dtHis) Then dtHis.Clear() : dtHis.Dispose() : dtHis = Nothing
        End Try

    End Function
#End Region





#Region " GetListForAuthorisation "
    ''' <summary>
    ''' Lists every unauthorised row of the branch, both new mappings (status 0) and pending
    ''' unmappings (status 9). The inner join on users drops rows whose oprid has no users entry.
    ''' Status and PrevAuto are the values that UpdateRecordForAuthorise's mode and pPrevAuto depend
    ''' on.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal branchCode As Integer, ByVal operatorId As Integer) As DataTable

        Dim sQuery As String = ""

        Try
            sQuery = " select autono,aadhaarnumber,acno,oprid,u.alphacode,a.Authorised,a.Status,a.PrevAuto " & _
                    " from AadhaarNumberMapping a inner join users u on a.oprid = u.code " & _
                    " where a.Authorised=0 and a.branchcode=" & branchCode

            Return OpenDataTable(sQuery, "", True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForAuthorisation", gModuleName, True)
        End Try

    End Function
#End Region

#Region " UpdateRecordForAuthorise "
    ''' <summary>
    ''' authoMode 1 sets Authorised=1 plus date, server time and sprid on autoNo and leaves its
    ''' status, so a new mapping goes live and a pending unmapping becomes final. authoMode 2 undoes
    ''' the request, as traced below. Any other mode changes nothing and returns True.
    ''' </summary>
    Public Function UpdateRecordForAuthorise(ByVal authoMode As Int16, ByVal autoNo As Integer, ByVal authoDate As Object, ByVal sprid As Integer, pPrevAuto As Int64) As Boolean
        Dim sQuery As String = ""

        Try

            Select Case authoMode
                Case 1
                    sQuery = "update AadhaarNumberMapping " & _
                             "set authorised=1" & _
                             ",authodate='" & GetDateStringForSQL(authoDate, False) & "'" & _
                             ",authotime=getdate(),sprid=" & sprid & _
                             " where autono=" & autoNo
                    ExecuteQuery(sQuery, True, 180)
                Case 2
                    ' An unmapping request flags its own row, so pPrevAuto equals autoNo. Setting
                    ' status 0 and Authorised 1 restores the mapping as it was, without audit
                    ' fields.
                    If pPrevAuto = autoNo Then
                        'Case of Updation of previous and current auto values are same
                        sQuery = "update AadhaarNumberMapping set status=0,authorised=1 where autono=" & pPrevAuto
                        ExecuteQuery(sQuery, True, 180)
                    Else
                        ' For a replacement, e.g. autoNo 12 with pPrevAuto 7, row 7 is restored to
                        ' status 0 and then row 12 is set to status 9.
                        If pPrevAuto > 0 Then
                            'Case of new Aadhaar no is set for already mapped account
                            sQuery = "update AadhaarNumberMapping set status=0,authorised=1 where autono=" & pPrevAuto
                            ExecuteQuery(sQuery, True, 180)
                        End If

                        'Case of unmapping
                        sQuery = "update AadhaarNumberMapping " & _
                                                "set status=9" & _
                                                ",authorised=1" & _
                                                ",authodate='" & GetDateStringForSQL(authoDate, False) & "'" & _
                                                ",authotime=getdate(),sprid=" & sprid & _
                                                " where autono=" & autoNo
                        ' Returns ExecuteQuery's result for this update rather than the fixed True
                        ' below.
                        Return ExecuteQuery(sQuery, True, 180)
                    End If
            End Select


            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "UpdateRecordForAuthorise", gModuleName, True)
        End Try

    End Function
#End Region

#Region " GetListForAuthoDisplay "
    ''' <summary>
    ''' Shows mapping autono against the owned (ownjoint 0) and joint (ownjoint 1) accounts it
    ''' covers, using GetListForMapping's base-type, processover and status filters. It keeps only
    ''' customers whose stored AadharNumber equals the mapping's. It also admits status 9 rows still
    ''' unauthorised, so pending unmappings can be displayed. Testing aa.autono in the WHERE makes
    ''' the outer join act as an inner one, which drops accounts without that mapping.
    ''' </summary>
    Public Function GetListForAuthoDisplay(ByVal autono As Integer) As DataTable

        Try

            Dim SQL As String = "select c.AadharNumber,a.AcNo,a.Name,ast.Descr as StatusDescr, opm.Descr as OperationModeDescr,a.basetype,aa.acno as acno1, 0 as ownjoint,aa.AutoNo,aa.AadhaarNumber,c.code,c.Name  " & _
                                " from Customer c, Accounts a Left outer join AccountStatus ast on a.status=ast.code and ast.langid='EN-US'" & _
                                " left outer join operationmode opm on a.operationmode=opm.code and opm.langid='EN-US' " & _
                                " left outer join AadhaarNumberMapping aa on aa.AcNo=a.acno and (aa.status<>9 or (aa.status=9 and aa.authorised=0)) " & _
                                " where a.customernumber=c.code and a.basetype in (2,3,4) and aa.autono=" & autono & " and a.processover=1 and a.status <> 9 " & _
                                " and c.AadharNumber=aa.AadhaarNumber " & _
                                " Union select c.AadharNumber,a.AcNo,a.Name,ast.Descr as StatusDescr, opm.Descr as OperationModeDescr,a.basetype,aa.acno as acno1, 1 as ownjoint,aa.AutoNo,aa.AadhaarNumber,c.code,c.Name  " & _
                                " from Customer c, JointNames j, Accounts a Left outer join AccountStatus ast on a.status=ast.code and ast.langid='EN-US'" & _
                                " left outer join operationmode opm on a.operationmode=opm.code and opm.langid='EN-US' " & _
                                " left outer join AadhaarNumberMapping aa on aa.AcNo=a.acno and (aa.status<>9 or (aa.status=9 and aa.authorised=0)) " & _
                                " where a.acno=j.acno and j.CustNo=c.code and isnull(j.Status,0)<>9 and a.basetype in (2,3,4) and aa.autono=" & autono & " and a.processover=1 and a.status <> 9 " & _
                                " and c.AadharNumber=aa.AadhaarNumber " & _
                                " order by a.acno"

            Return OpenDataTable(SQL, "", True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForAuthoDisplay", gModuleName, True)
        End Try

    End Function

#End Region


#Region " GetAccountMappeToAadhaarNo "

    ''' <summary>
    ''' Returns the lowest account number with an authorised mapping to the number whose status,
    ''' null counted as 0, is not 9. For example, live rows for 5002 and 4810 give 4810, while
    ''' unauthorised rows are ignored.
    ''' </summary>
    Public Function GetAccountMappeToAadhaarNo(aadharNumber As Int64) As Int64
        Try

            Dim SQL As String = "select min(AcNo) from AadhaarNumberMapping where AadhaarNumber = " & aadharNumber & " and Authorised=1 and " & _
            GetIsNullForSQL() & "(Status,0)<>9"
            Dim objAcno As Object = ExecuteScalar(SQL, True)

            ' MIN over no rows yields NULL, reported here as 0.
            If IsNothing(objAcno) OrElse IsDBNull(objAcno) Then Return 0

            GetAccountMappeToAadhaarNo = CLng(objAcno)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetAccountMappeToAadhaarNo", gModuleName, True)
        End Try
    End Function

#End Region


End Class
