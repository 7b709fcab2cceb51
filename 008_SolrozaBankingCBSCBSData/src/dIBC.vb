' Reads and updates IBC rows and related lcmaster, billscontrol and DrawerAcceptorMaster data
' through the inherited DataCommon helpers, building each SQL statement as a string with the
' arguments concatenated in. Most methods turn any failure into the exception returned by
' LANVOVEXError, tagged with the method name and gModuleName. The exceptions are the address and
' drawer/acceptor list lookups, which return Nothing instead. The lcmaster methods pair up: one
' raises UseAmount, and the others take that amount back or move it between UseAmount and
' RemAmount.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports iCORECBS.MainModule
Imports Solroza.iCBS.CBSFunctions
Public Class dIBC
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIBC"
    Protected Const TableName As String = "IBC"

    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
    Private Const vcfICCNumberLen As Byte = 6

    Private Const vcIBCTable As String = "IBC"
    Private Const vcBillsCtrlTable As String = "billscontrol"
    Private Const vcBillsCtrlBranchTable As String = "billscontrolbranch"
    Private Const vcYesFlag As Byte = 1


    ''' <summary>
    ''' Returns the single IBC identified by type, number, year and branch, leaving out rows whose
    ''' status is null or 9. A caller-supplied sQuery replaces the built query entirely, so none of
    ''' the key arguments are applied in that case.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal ICCNumber As Integer, ByVal pYear As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = GetSelectQuery(TableName) & " where IBCtype = " & pBillsType & " And IBCNumber = " & ICCNumber & " And IBCYear = " & pYear & " And BranchCode = " & pBranchCode & " and (status is not null and status <> 9) "
            Else
                sSql = sQuery
            End If
            GetRecord = (OpenDataTable(sSql, TableName))
        Catch myerror As Exception

            Throw LANVOVEXError(myerror, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Pushes the table's pending changes through the inherited UpdateDataTable, so a row read by
    ''' GetRecord can be edited and saved with this call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Lists IBC keys for one branch at a given stage, chosen by pListType; each case checks the
    ''' previous stage's flag against vcYesFlag and excludes cheques flagged cancelled.
    ''' </summary>
    Public Function fGetList(ByVal pListType As EnIBcOperationType, ByVal pBranchCode As Integer, Optional ByVal pIBCType As Integer = 0) As DataTable
        Try
            Dim sSql As String = ""
            sSql = " Select IBCType,IBCNumber,IBCYear from IBC where branchcode = " & pBranchCode
            ' A pIBCType of 0 (the default) leaves the type filter off, so every IBC type in the
            ' branch is listed.
            If IsNothing(pIBCType) Or pIBCType = 0 Then

            Else
                sSql = sSql & " and IBCTYPE = " & pIBCType
            End If
            Select Case pListType
                Case EnIBcOperationType.AuthorisationOfIBC
                    ' For example, AuthorisationOfIBC lists IBCs whose booking is authorised but
                    ' whose cheque is neither cancelled nor yet received.
                    sSql = sSql & " and isBookingAuthorised = " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag & " and isChqReceived <> " & vcYesFlag
                Case EnIBcOperationType.ChequeReceived
                    sSql = sSql & " and ischqReceivedAuthorised = " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag & " and ischqrealised <> " & vcYesFlag
                Case EnIBcOperationType.ChequeRealisation
                    sSql = sSql & " and ischqRealisedAuthorised =  " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag & " and ischqRemitted <> " & vcYesFlag
                Case EnIBcOperationType.ChequeRealisationReject
                    sSql = sSql & " and isBookingAuthorised <> " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag
                Case EnIBcOperationType.ChequeReceivedAuthorisation
                    sSql = sSql & " and isChqReceived = " & vcYesFlag & " and ischqReceivedAuthorised <>  " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag
                Case EnIBcOperationType.ChequeRealisedAuthorisation
                    sSql = sSql & " and ischqrealised = " & vcYesFlag & " and ischqrealisedauthorised <>  " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag
                Case EnIBcOperationType.ChequeRemit
                    ' ChequeRemit keeps remitted cheques that have no remittance supervisor yet,
                    ' where a null or zero supervisor counts the same.
                    sSql = sSql & " and ischqremitted = " & vcYesFlag & " and (RemtSupervisor is null or RemtSupervisor = 0) and ischqcanceled <>  " & vcYesFlag
            End Select
            Dim lREt As DataTable
            lREt = OpenDataTable(sSql, "IBC")
            fGetList = lREt

        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "fGetList", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Counts IBCs in a branch still waiting for the authorisation named by pListFor, returning the
    ''' number rather than the rows.
    ''' </summary>
    Public Function GetUnAuthoList(ByVal pListFor As AuthoIDEnum, ByVal pBranchId As Integer) As Integer
        Try
            Dim lRet As DataTable
            Dim sSql As String = ""
            If pListFor = AuthoIDEnum.IBCEntryAuthorise Then
                ' The prefix from GetIsNullForSQL is applied to (column, 0), so a null flag is
                ' counted as 0, meaning not yet authorised.
                sSql = "select count(*) from ibc i where " & GetIsNullForSQL() & "(i.isbookingauthorised,0)=0 and i.status<> 9 and i.branchcode = " & pBranchId
            ElseIf pListFor = AuthoIDEnum.IBCChequeReceivedAuthorise Then
                sSql = "select count(*) from ibc i where " & GetIsNullForSQL() & "(i.bookingauthorised,0)=0 and i.status<> 9 and " _
                        & GetIsNullForSQL() & "(i.ischqreceived,0) = 1 and " _
                        & GetIsNullForSQL() & "(i.ischqreceivedauthorised,0) = 0 and i.branchcode = " & pBranchId
            ElseIf pListFor = AuthoIDEnum.IBCChequeCancellationAuthorise Then
                ' Counts rows whose status is 9 and whose cancel flag is set, unlike the other two
                ' cases, which leave status 9 out.
                sSql = "select count(*) from ibc i where " & GetIsNullForSQL() & "(i.status,0)=9 and " & GetIsNullForSQL() & "(i.isChqCanceled,0) = 1 and i.branchcode = " & pBranchId
            End If
            lRet = OpenDataTable(sSql, "IBC")
            If lRet.Rows.Count > 0 Then
                ' A count query normally yields one row. A DBNull or an empty result is reported
                ' as 0 rather than raising an error.
                GetUnAuthoList = IIf(IsDBNull(lRet.Rows(0)(0)), 0, lRet.Rows(0)(0))
            Else
                GetUnAuthoList = 0
            End If
        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "GetUnAuthoList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Finds IBC rows that reference the given OBC number, year and type at the receiving branch. A
    ''' non-empty result means that OBC is already linked to an IBC.
    ''' </summary>
    Public Function fIsOBCInIBC(ByVal pBranchCode As Integer, ByVal pOBCNo As Integer, ByVal pOBCYear As Integer, ByVal pOBCType As Byte) As DataTable
        Try
            Dim sSql As String = ""
            ' Wrapping status with a default of 0 keeps rows whose status is null, whereas
            ' GetRecord drops them.
            sSql = GetSelectQuery(TableName) & " where OBCNumber = " & pOBCNo & " and recbranch = " & pBranchCode & " and OBCYear = " & pOBCYear & " and OBCType = " & pOBCType & " and " & GetIsNullForSQL() & "(status,0) <> 9"
            fIsOBCInIBC = OpenDataTable(sSql, "IBC")

        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "fIsOBCInIBC", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Reads BaseType for one billscontrol code as a single scalar, which is converted to Integer
    ''' on return.
    ''' </summary>
    Public Function GetBaseTypeFromBillscontrol(ByVal pCode As Integer) As Integer
        Try
            Dim vcSql As String
            vcSql = "select BaseType from Billscontrol where code = " & pCode & ""
            GetBaseTypeFromBillscontrol = ExecuteScalar(vcSql)
        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "GetBaseTypeFromBillscontrol", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns an lcmaster row joined to its account's Name (as AcName). Only rows with a null or
    ''' zero moduleid, authorised equal to vcYesFlag and a status of 0 are returned.
    ''' </summary>
    Public Function GetLcDetails(ByVal pLcNo As Double) As DataTable
        Try
            Dim sSql As String
            sSql = "SELECT a.Name as AcName,l.* FROM lcmaster l  " & _
                   " inner join accounts a  on l.acno = a.acno " & _
                   " where(" & GetIsNullForSQL() & "(l.moduleid, 0) = 0)  and " & _
                   GetIsNullForSQL() & "(l.authorised,0) = " & vcYesFlag & "  and " & _
                   GetIsNullForSQL() & "(l.status,0) = 0  and l.lcno = " & pLcNo & ""
            GetLcDetails = OpenDataTable(sSql, "lcmaster")

        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "GetLcDetails", gModuleName)
        End Try

    End Function

    Public Function GetLCCurrency(ByVal pLcNo As Integer) As String
        Try
            Dim sSql As String = ""
            ' Takes the currency from the account linked to the lcmaster row, only when that
            ' account's basetype is 3 or 4. A null currency is returned as an empty string.
            sSql = "select " & GetIsNullForSQL() & "(a.CurrencyCode,'') as CurrencyCode from lcmaster l inner join accounts a  on l.acno = a.acno and a.basetype in (3,4)  WHERE L.LcNo = " & pLcNo & " "
            GetLCCurrency = ExecuteScalar(sSql)

        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "GetLCCurrency", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Deducts the bill amount from both RemAmount and UseAmount, with null balances read as 0. For
    ''' example, RemAmount 1000 and UseAmount 500 with a bill of 200 become 800 and 300.
    ''' </summary>
    Public Function UpdateLCRemAmount(ByVal pLcNo As Integer, ByVal pBillAmount As Double) As Boolean
        Try
            Dim sSql As String = ""
            sSql = "update lcmaster  set RemAmount = " & GetIsNullForSQL() & "(RemAmount,0) - " & pBillAmount & ",  UseAmount = " & GetIsNullForSQL() & "(UseAmount,0) - " & pBillAmount & " where LcNo = " & pLcNo & " and ModuleId = " & 0 & ""
            ExecuteQuery(sSql)

        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "UpdateLCRemAmount", gModuleName)
        End Try
        ' Returns True whether or not any lcmaster row matched LcNo with ModuleId 0; only an
        ' exception signals failure.
        Return True
    End Function

    ''' <summary>
    ''' Reverses UpdateLCUseAmount by deducting the bill from UseAmount alone, leaving RemAmount
    ''' unchanged. For example, UseAmount 500 less 200 gives 300.
    ''' </summary>
    Public Function RejUpdateLCRemAmount(ByVal pLcNo As Integer, ByVal pBillAmount As Double) As Boolean
        Try
            Dim sSql As String = ""
            sSql = "update lcmaster  set UseAmount = " & GetIsNullForSQL() & "(UseAmount,0) - " & pBillAmount & " where LcNo = " & pLcNo & " and ModuleId = " & 0 & ""
            ExecuteQuery(sSql)
        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "RejUpdateLCRemAmount", gModuleName)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds the bill amount to UseAmount, with null read as 0. For example, UseAmount 300 plus a
    ''' bill of 200 gives 500, and either UpdateLCRemAmount or RejUpdateLCRemAmount later deducts it
    ''' again.
    ''' </summary>
    Public Function UpdateLCUseAmount(ByVal pLcNo As Integer, ByVal pBillAmount As Double) As Boolean
        Try
            Dim sSql As String = ""
            sSql = "update lcmaster  set UseAmount = " & GetIsNullForSQL() & "(UseAmount,0) + " & pBillAmount & " where LcNo = " & pLcNo & " and ModuleId = " & 0 & ""
            ExecuteQuery(sSql)
        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "UpdateLCUseAmount", gModuleName)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds the bill amount back to RemAmount only, reversing the RemAmount half of
    ''' UpdateLCRemAmount. For example, 800 plus 200 restores 1000.
    ''' </summary>
    Public Function UpdateLCRemAmountForCancellation(ByVal pLcNo As Integer, ByVal pBillAmount As Double) As Boolean
        Try
            Dim sSql As String = ""
            sSql = "update lcmaster  set RemAmount = " & GetIsNullForSQL() & "(RemAmount,0) + " & pBillAmount & "  where LcNo = " & pLcNo & " and ModuleId = " & 0 & ""
            ExecuteQuery(sSql)
        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "UpdateLCRemAmountForCancellation", gModuleName)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Looks up the three acceptor address lines from IBC rows with an exact name match, returning
    ''' each null line as an empty string. Several rows can come back when the same name appears on
    ''' more than one IBC.
    ''' </summary>
    Public Function GetAccepertAddress(ByVal AccepterName As String) As DataTable
        Dim lRetDt As System.Data.DataTable
        Try
            lRetDt = New System.Data.DataTable
            ' Single quotes in the name are doubled so that the value stays inside its SQL string
            ' literal.
            Return OpenDataTable("SElect " & GetIsNullForSQL() & "(acceptoraddress1,'') as acceptoraddress1 ," & GetIsNullForSQL() & "(acceptoraddress2,'') as acceptoraddress2 ," & GetIsNullForSQL() & "(acceptoraddress3,'')  as acceptoraddress3  from IBC where acceptorname = '" & Replace(AccepterName, "'", "''") & "'", lRetDt)
        Catch ex As Exception
            ' Failures return Nothing instead of throwing, so callers must check for Nothing
            ' before reading rows.
            Return Nothing
        Finally
            ' The return value is already evaluated when Finally runs, so clearing the local
            ' reference does not affect the table handed back.
            lRetDt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works like GetAccepertAddress but reads the drawee address columns matched on draweename.
    ''' Quotes are doubled the same way, and Nothing is returned on error.
    ''' </summary>
    Public Function GetDraweeAddress(ByVal DraeweeName As String) As DataTable
        Dim lRetDt As System.Data.DataTable
        Try
            lRetDt = New System.Data.DataTable
            Return OpenDataTable("SElect " & GetIsNullForSQL() & "(draweeaddress1,'') as draweeaddress1," & GetIsNullForSQL() & "(draweeaddress2,'') as draweeaddress2 ," & GetIsNullForSQL() & "(draweeaddress3,'') as draweeaddress3  from IBC where draweename = '" & Replace(DraeweeName, "'", "''") & "'", lRetDt)
        Catch ex As Exception
            Return Nothing
        Finally
            lRetDt = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Saves one DrawerAcceptorMaster entry: an iAddEdit of 1 inserts a new row and any other value
    ''' updates the row matched by iCode.
    ''' </summary>
    Public Function InsertIntoDrawerAcceptorTable(ByVal iCode As Integer, ByVal iName As String, ByVal iAddress1 As String, _
ByVal iAddress2 As String, ByVal iAddress3 As String, ByVal iDrawerAcceptor As Short, _
ByVal iAddEdit As Short) As Boolean
        Try
            Dim lStr As String = ""
            If iAddEdit = 1 Then
                ' The insert does not list Code, so iCode is ignored in this branch.
                lStr = " Insert Into DrawerAcceptorMaster (Name, Address1, Address2, Address3, DrawerAcceptor ) " _
                        & "Values ('" & Replace(iName, "'", "''") & "', '" & Replace(iAddress1, "'", "''") & "', '" & Replace(iAddress2, "'", "''") & "', '" & Replace(iAddress3, "'", "''") & "', " & iDrawerAcceptor & " ) "
            Else
                lStr = " Update DrawerAcceptorMaster  Set Name = '" & Replace(iName, "'", "''") & "', Address1 = '" & Replace(iAddress1, "'", "''") _
                        & "',  Address2 = '" & Replace(iAddress2, "'", "''") & "', Address3 = '" & Replace(iAddress3, "'", "''") _
                        & "', DrawerAcceptor = " & iDrawerAcceptor & " Where Code = " & iCode
            End If

            ExecuteQuery(lStr)



        Catch myerror As Exception
            Throw LANVOVEXError(myerror, "InsertIntoDrawerAcceptorTable", gModuleName)
        End Try
        ' Returns True once the statement runs, even if the update matched no Code; errors are
        ' thrown via LANVOVEXError instead.
        Return True
    End Function
    Public Function GetDrawerAcceptorList(Optional ByVal iCode As Integer = 0, Optional ByVal iDrawerAcceptor As Short = 0) As DataTable

        Dim strSelect As String
        ' Starting with "Where 1=1" lets each optional filter be appended as " And ...", whether
        ' or not an earlier filter was added.
        strSelect = " Where 1=1 "
        Dim lRetDT As System.Data.DataTable

        Try

            lRetDT = New System.Data.DataTable
            ' A zero argument means no filter, so calling with both defaults returns every
            ' DrawerAcceptorMaster row.
            If iCode <> 0 Then
                strSelect = strSelect + " And Code = " & iCode
            End If

            If iDrawerAcceptor <> 0 Then
                strSelect = strSelect + " And DrawerAcceptor = " & iDrawerAcceptor
            End If
            Return OpenDataTable("Select * From DrawerAcceptorMaster " & strSelect, lRetDT)

        Catch myerror As Exception
            ' Like the address lookups, errors here yield Nothing rather than an exception.
            Return Nothing
        Finally
            lRetDT = Nothing

        End Try

    End Function


End Class
