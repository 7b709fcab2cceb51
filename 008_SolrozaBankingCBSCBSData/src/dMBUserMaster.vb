' Reads and writes MBUserMaster rows for customers, builds filtered lists of users ready for PIN
' generation or PIN printing, and logs each generate or print event in a history table. Queries
' are built as SQL text and passed to the inherited OpenDataTable and ExecuteQuery. Text values go
' through SqlQuote, and comma-separated id lists go through ToIdList, before they are added to the
' SQL. Deactivation touches two tables: the MBUserMaster row ends up in status 8 or 9 and the
' matching Customer row loses its WAP fields. InsertUpdateRecord does this when a saved row
' carries status 8 or 9, and DeActivatePins does it for a list of ids.
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports System.Data.OracleClient

''' <summary>
''' Data access for MBUserMaster, joined to Customer and BranchMaster. Every public method rethrows
''' failures through LANVOVEXError.
''' </summary>
Public Class dMBUserMaster : Inherits DataCommon

    ''' <summary>
    ''' Shadows makes these two constants, not any base-class members of the same name, the values
    ''' read inside this class for field-list lookups and error wrapping.
    ''' </summary>
    Protected Shadows Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMBUserMaster"
    Protected Shadows Const TableName As String = "MBUserMaster"

#Region "Interface Methods"

    'Getting a record from the database and returing a DataTable object to the calling function.
    Public Function GetRecord(ByVal pCustId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' When the caller supplies sQuery, it runs as given and pCustId is ignored; otherwise
            ' every MBUserMaster column for that customer is selected.
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from MBUserMaster where CustID=" & pCustId
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByCellAndPin(ByVal pCellNo As String, pCellNoLength As Short, ByVal pPin As String) As DataTable
        Dim objSolroza As New Solroza.General.clsFunctions
        Dim sSQL As String
        Try
            ' Zero means no length was given, so 25 is used and Right keeps up to the last 25
            ' characters. Example: pCellNo "00911234567890" with length 10 keeps "1234567890", and
            ' any CellPhone containing that text matches.
            If pCellNoLength = 0 Then
                pCellNoLength = 25
            End If
            ' The PIN is compared in its Encrypt3Des form, so MB.PIN must hold the encrypted value
            ' of the same input for a match. The cell number matches by substring because LIKE has
            ' a wildcard on both sides.
            sSQL = "Select " & dbHelper.GetFieldNames(TableName, "MB") & " from MBUserMaster MB, Customer C " & _
                   " where MB.CustID=C.Code and MB.PIN='" & _
                   objSolroza.Encrypt3Des(pPin, Solroza.General.clsFunctions.eSoftware.swCBS) & "' " & _
                   " and C.CellPhone like '%" & SqlQuote(Right(pCellNo, CInt(pCellNoLength))) & "%'"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCellAndPin", gModuleName, True)
        End Try
    End Function

    'Inserting a record into the MBUserMaster Table.
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            ' The Customer update runs only after UpdateDataTable reports success. Only the first
            ' row's Status and CustId are read.
            InsertUpdateRecord = UpdateDataTable(rs, True)
            If InsertUpdateRecord = True Then
                ' AndAlso stops at a null Status before the comparisons run, so a row with no
                ' status leaves the Customer row untouched; status 8 or 9 clears that customer's
                ' WAPAllowed and WAPPassword.
                If Not IsDBNull(rs.Rows(0)("Status")) AndAlso (rs.Rows(0)("Status") = 8 Or rs.Rows(0)("Status") = 9) Then
                    'De activate Customer WAP
                    ExecuteQuery("UPDATE Customer SET WAPAllowed = Null, WAPPassword=Null WHERE Code = " & rs.Rows(0)("CustId"), True, 180)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pGenMode picks the set. Mode 0 gives authorised users whose PIN was never generated or
    ''' changed and whose status is not 8 or 9. Mode 1 gives authorised users not in 8 or 9 who
    ''' changed their PIN at least once. Mode 2 gives authorised users in status 8. Any other value
    ''' adds no mode filter. Customers with Status 9 are always dropped.
    ''' </summary>
    Public Function GetRsForPinGenerate(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pGenMode As Short = 0) As DataTable
        Try
            Dim sSQL As String
            ' GetIsNullForSQL supplies the null-replacing function name, so null counters come
            ' back as 0 instead of null.
            sSQL = "Select distinct B.Code as BranchCode, B.Name as BranchName, MB.CustId, C.Name, C.CellPhone, " & GetIsNullForSQL() & "(NoofTimesPinChanged,0) as NoofTimesPinChanged, " & GetIsNullForSQL() & "(MB.NoofTimesPinPrinted,0) as NoofTimesPinPrinted, C.ResAddress1 as CAddr1, C.ResAddress2 as CAddr2, C.ResAddress3 as CAddr3,C.ResCity as CCity, C.ResPin as CPinCode, C.ResPhone1 as CPhone1, C.ResPhone2 as CPhone2, C.EmailID, C.PAN " & _
            " From BranchMaster B, MBUserMaster MB, Customer C " & _
            " where C.BranchCode = B.Code and MB.CustID = C.Code And (" & GetIsNullForSQL() & "(C.Status,0) <> 9 OR C.Status Is Null) "
            If pGenMode = 0 Then
                sSQL = sSQL & "And " & GetIsNullForSQL() & "(MB.IsPinGenerated,0) = 0 and MB.Authorised = 1 and " & GetIsNullForSQL() & "(MB.Status,0) not in (8,9) And " & GetIsNullForSQL() & "(MB.NoofTimesPinChanged,0) = 0  "
            ElseIf pGenMode = 1 Then
                sSQL = sSQL & "And MB.Authorised = 1 and " & GetIsNullForSQL() & "(MB.Status,0) not in (8,9) And " & GetIsNullForSQL() & "(MB.NoofTimesPinChanged,0) >= 1 "
            ElseIf pGenMode = 2 Then
                sSQL = sSQL & "And MB.Authorised = 1 and MB.Status = 8  "
            End If

            ' An empty branch string skips the branch filter; otherwise Val turns it into a
            ' number, so "12" adds B.CODE=12.
            If pBranch <> "" Then
                sSQL = sSQL & " AND B.CODE=" & Val(pBranch) & " "
            End If
            ' A from or to id of zero adds no bound. For example, from 100 and to 0 returns ids
            ' from 100 upward, and 0 and 0 returns every matching user.
            If (Val(pFromCustId) = 0) = False And IsNothing(pFromCustId) = False Then
                sSQL = sSQL & " AND MB.CustId >= " & pFromCustId & " "
            End If
            If (Val(pToCustId) = 0) = False And IsNothing(pToCustId) = False Then
                sSQL = sSQL & " AND MB.CustId <= " & pToCustId & " "
            End If
            ' Sorting by branch code, then customer id, keeps each branch's users together in id
            ' order.
            sSQL = sSQL & " ORDER BY B.Code, MB.CustId"
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPinGenerate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns authorised users not in status 8 or 9 whose PIN has been generated but not yet
    ''' printed. Each row includes the stored MB.Pin and both the branch and customer address
    ''' columns. The branch, id-range and id-list filters all narrow this same set together.
    ''' </summary>
    Public Function GetRsForPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pCustIds As String = "", Optional ByVal pPrintMode As Short = 0) As DataTable
        Try
            Dim sSQL As String
            sSQL = "Select distinct B.Code as BranchCode, B.Name as BranchName, MB.CustId, C.Name as CName, C.CellPhone, MB.Pin," & _
            GetIsNullForSQL() & "(NoofTimesPinChanged,0) as NoofTimesPinChanged, " & _
            GetIsNullForSQL() & "(MB.NoofTimesPinPrinted,0) as NoofTimesPinPrinted, " & _
            " B.ADDRESS1 AS BADD1,B.ADDRESS2 AS BADD2,B.ADDRESS3 AS BADD3,B.CITY AS BCITY, B.PIN AS BPINCODE,B.STATE AS BSTATE, C.ResAddress1 as CAddr1, C.ResAddress2 as CAddr2, C.ResAddress3 as CAddr3,C.ResCity as CCity, C.ResPin as CPinCode, C.ResPhone1 as CPhone1, C.ResPhone2 as CPhone2, C.EmailID, C.PAN " & _
             " From BranchMaster B, MBUserMaster MB, Customer C " & _
                " where C.BranchCode = B.Code and MB.CustID = C.Code And (" & GetIsNullForSQL() & "(C.Status,0) <> 9 OR C.Status Is Null)  " & _
                " and " & GetIsNullForSQL() & "(MB.Status,0) not in (8,9) and IsPinGenerated = 1  And " & GetIsNullForSQL() & "(MB.IsPinPrinted,0) = 0 and MB.Authorised = 1 "
            If pBranch <> "" Then
                sSQL = sSQL & " AND B.CODE= " & Val(pBranch) & " "
            End If
            If (Val(pFromCustId) = 0) = False And IsNothing(pFromCustId) = False Then
                sSQL = sSQL & " AND MB.CustId >= " & pFromCustId & " "
            End If
            If (Val(pToCustId) = 0) = False And IsNothing(pToCustId) = False Then
                sSQL = sSQL & " AND MB.CustId <= " & pToCustId & " "
            End If
            ' For input such as "5, '7',9", ToIdList produces 5,7,9. An entry that is not a whole
            ' number throws, and the Catch below rethrows it.
            If (pCustIds = "") = False And IsNothing(pCustIds) = False Then
                sSQL = sSQL & " AND MB.CustId in (" & ToIdList(pCustIds) & ") "
            End If

            sSQL = sSQL & " ORDER BY B.Code, MB.CustId"
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPinPrinting", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Both updates use the same normalised id list. The users get status 8 and a null PIN, and
    ''' their Customer rows lose WAPAllowed and WAPPassword. True comes back only after both
    ''' statements have run.
    ''' </summary>
    Public Function DeActivatePins(ByVal pCustIds As String) As Boolean
        Try
            Dim sIdList As String = ToIdList(pCustIds)
            ExecuteQuery("UPDATE MBUserMaster SET STATUS=8, PIN=Null WHERE CustID IN (" & sIdList & ")", True, 180)
            ExecuteQuery("UPDATE Customer SET WAPAllowed=Null, WAPPassword=Null WHERE Code IN (" & sIdList & ")", True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeActivatePins", gModuleName, True)
        End Try
    End Function

    Public Function UpdateCmdByExc(ByVal pCustId As Integer, ByVal pUserID As Integer, ByVal pWorkingDate As Date) As Boolean
        Dim sSql As String = ""
        Try
            ' Marks one customer's PIN as printed and stamps the operator and working date. The
            ' print count goes up by one, with a null count read as 0, so the first print stores
            ' 1.
            sSql = "UPDATE MBUserMaster Set ISPINPRINTED=1,PINPRINTEDOPR=" & pUserID & ",PINPRINTEDDATETIME='" & GetDateStringForSQL(pWorkingDate, False) & "',NOOFTIMESPINPRINTED=" & GetIsNullForSQL() & "(NOOFTIMESPINPRINTED,0)+1 WHERE CustID = '" & pCustId & "'"
            ExecuteQuery(sSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCmdByExc", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' On Oracle, the Auto key comes from the sequence and GenerateTime is built with to_date;
    ''' otherwise Auto is not supplied and the time is sent as text. In both branches only the date
    ''' of pGenerateDateTime is used, and the time part is the current clock time from TimeOfDay.
    ''' </summary>
    Public Function AddInIBPinGenerateHistory(ByVal pPinType As String, ByVal pCustId As Integer, ByVal pUserID As String, ByVal pOldPassWord As String, ByVal pNewPassword As String, ByVal pGenerateDateTime As Date, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pClientIP As String) As Boolean
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ExecuteQuery("Insert Into IBPinGenerateHistory (Auto,PinType,CustId,UserID,OldPin,NewPin,GenerateTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values (seq_ibpingeneratehistory.NEXTVAL,'" & SqlQuote(pPinType) & "'," & pCustId & ",'" & SqlQuote(pUserID) & "','" & SqlQuote(pOldPassWord) & "','" & SqlQuote(pNewPassword) & "',to_date('" & GetDateStringForSQL(pGenerateDateTime, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-mon-yyyy hh24:mi:ss'),'" & pWorkingDate.ToString("dd/MMM/yyyy") & "'," & pOpr & "," & pNode & ",'" & SqlQuote(pClientIP) & "')", True, 180)
            Else
                ExecuteQuery("Insert Into IBPinGenerateHistory (PinType,CustId,UserID,OldPin,NewPin,GenerateTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values ('" & SqlQuote(pPinType) & "'," & pCustId & ",'" & SqlQuote(pUserID) & "','" & SqlQuote(pOldPassWord) & "','" & SqlQuote(pNewPassword) & "','" & pGenerateDateTime.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "','" & pWorkingDate.ToString("dd/MMM/yyyy") & "'," & pOpr & "," & pNode & ",'" & SqlQuote(pClientIP) & "')", True, 180)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddInIBPasswordHistory", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works like AddInIBPinGenerateHistory but has no old or new PIN columns. PrintTime follows
    ''' the same rule: the date comes from pPrintDateTime and the time from the current clock.
    ''' </summary>
    Public Function AddInIBPinPrintHistory(ByVal pPinType As String, ByVal pCustId As Integer, ByVal pUserID As String, ByVal pPrintDateTime As Date, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pClientIP As String) As Boolean
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ExecuteQuery("Insert Into IBPinPrintHistory (Auto,PinType,CustId,UserID,PrintTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values (SEQ_IBPINPRINTHISTORY.NEXTVAL,'" & SqlQuote(pPinType) & "'," & pCustId & ",'" & SqlQuote(pUserID) & "',to_date('" & GetDateStringForSQL(pPrintDateTime, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-mon-yyyy hh24:mi:ss'),'" & pWorkingDate.ToString("dd/MMM/yyyy") & "'," & pOpr & "," & pNode & ",'" & SqlQuote(pClientIP) & "')", True, 180)
            Else
                ExecuteQuery("Insert Into IBPinPrintHistory (PinType,CustId,UserID,PrintTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values ('" & SqlQuote(pPinType) & "'," & pCustId & ",'" & SqlQuote(pUserID) & "','" & pPrintDateTime.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "','" & pWorkingDate.ToString("dd/MMM/yyyy") & "'," & pOpr & "," & pNode & ",'" & SqlQuote(pClientIP) & "')", True, 180)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddInIBPasswordHistory", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal; it's becomes
    ''' it''s.
    ''' </summary>
    Private Shared Function SqlQuote(ByVal pValue As String) As String
        Return Replace(pValue, "'", "''")
    End Function

    ''' <summary>
    ''' Each entry is trimmed of spaces, then surrounding single quotes, then spaces again, and
    ''' parsed as a Long with the invariant culture. The parts are then rejoined with commas. An
    ''' empty entry or text like "abc" makes Long.Parse throw, so only whole numbers reach the SQL.
    ''' Example: "1, '2'" gives "1,2".
    ''' </summary>
    Private Shared Function ToIdList(ByVal pIds As String) As String
        Dim parts() As String = pIds.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i).Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

#End Region
End Class
