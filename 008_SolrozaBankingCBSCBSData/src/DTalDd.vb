' Data-access classes, each derived from DataCommon, build SQL text by string concatenation and
' pass it to the inherited OpenDataTable, then write rows back through UpdateDataTable. Several
' queries branch on DBType, because SQL Server, Oracle and Access each need a different
' null-replacement and join syntax. dTodayStmtPrnAcs keeps a queue of statement accounts that
' SetStatusMark ticks off one at a time. dTokenMaster lists branch tokens by their status flag.
' dTouchScreen answers account enquiries either as DataTables or as strings flattened by
' GetStrings; GetTScrOtherDetail must run before its TScr properties hold anything for an account.
' Errors are wrapped by LANVOVEXError and rethrown, except in dTppInsuranceTrn.InsertUpdateRecord,
' which returns False.
Imports Solroza.Banking.CBS.Enums
Imports System.Text

#Region "TALLY DD"

#Region "TODAYSTMTPRNACS"
''' <summary>
''' Holds customer and account pairs whose statements are still to be printed. A pair counts as
''' pending while its Status is null or 0, and SetStatusMark moves it to 1, which drops it from
''' later GetStatmentDetails results.
''' </summary>
Public Class dTodayStmtPrnAcs
    Inherits DataCommon

    ''' <summary>
    ''' Passed as the module label to every LANVOVEXError call in this class, so wrapped errors
    ''' carry it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTerminals"
    ''' <summary>
    ''' Used both to build the column list through dbHelper.GetFieldNames and as the table name for
    ''' OpenDataTable, which keeps selected columns matched to the table that UpdateDataTable later
    ''' writes.
    ''' </summary>
    Protected Const TableName As String = "TODAYSTMTPRNACS"

    ''' <summary>
    ''' Returns the pending rows, either for all customers or for an inclusive customer range. The
    ''' range arguments are read only when pIsForAll is False.
    ''' </summary>
    Public Function GetStatmentDetails(ByVal pIsForAll As Boolean, Optional ByVal pStartCustNo As Integer = 0, Optional ByVal pEndCustNo As Integer = 0) As DataTable
        Try

            Dim sQuery As String
            Dim rs As DataTable
            ' GetIsNullForSQL supplies the database's null-replacement function in front of
            ' "(status,0)", so a null status is treated as pending like 0.
            sQuery = "select " & dbHelper.GetFieldNames(TableName) & " from TODAYSTMTPRNACS where   " & GetIsNullForSQL() & "(status,0) =0 "
            ' BETWEEN includes both ends, so 100 and 105 cover six customer numbers. If pIsForAll
            ' is False and the defaults are left in place, only custid 0 matches.
            If pIsForAll Then
            Else
                sQuery = sQuery & " and custid between " & pStartCustNo & " and " & pEndCustNo
            End If
            ' Ordering by custid and then acno keeps each customer's accounts together and in
            ' account order.
            sQuery = sQuery & " order by custid,acno"
            rs = OpenDataTable(sQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatmentDetails", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Loads the row for one customer and account pair, sets Status to 1 and saves it. Returns
    ''' False when the table is Nothing, has no rows, or UpdateDataTable reports failure. If several
    ''' rows match, only the first is marked.
    ''' </summary>
    Public Function SetStatusMark(ByVal pCustId As Integer, ByVal pAcno As Double) As Boolean
        Try
            Dim rs As DataTable
            Dim sQuery As String

            sQuery = " Select " & dbHelper.GetFieldNames(TableName) & " from TODAYSTMTPRNACS where " & _
                    " CustId = " & pCustId & " and AcNo = " & pAcno
            rs = OpenDataTable(sQuery, TableName, True)
            If rs Is Nothing Then
                Return False
            End If

            If rs.Rows.Count = 0 Then
                Return False
            End If

            ' 1 is the value that GetStatmentDetails filters out, because it keeps only status
            ' null or 0.
            rs.Rows(0)("Status") = 1

            If UpdateDataTable(rs, True) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetStatusMark", gModuleName, True)
        End Try
    End Function
End Class
#End Region


#End Region

#Region "ADD NEW FOR TPS"
#Region "TOKENMASTER"
''' <summary>
''' Manages tokens in TOKENMASTER, keyed by BranchCode and TokenNo. The list queries treat status
''' null or 0 as unused and 1 as used.
''' </summary>
Public Class dTokenMaster
    Inherits dataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTokenMaster"
    Protected Const TableName As String = "TOKENMASTER"

    ''' <summary>
    ''' BranchID and TokenID are ByRef but never changed. sQuery is ByRef, so when it is blank the
    ''' built query is written back into the caller's variable. A non-blank sQuery is run as given,
    ''' and the other arguments are ignored.
    ''' </summary>
    Public Function GetRecord(ByRef BranchID As Integer, ByRef TokenID As String, Optional ByRef sQuery As String = "") As DataTable
        Dim Rs As DataTable
        Try
            If sQuery.Trim() = "" Then
                ' The token is trimmed and each single quote is doubled, so A'1 becomes 'A''1' and
                ' stays inside the string literal.
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TOKENMASTER where BranchCode = " & BranchID & " and TokenNo = '" & Replace(Trim(TokenID), "'", "''") & "'"
            Else
                sQuery = sQuery
            End If

            Rs = OpenDataTable(sQuery, TableName, True)

            Return Rs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Saves the added and changed rows of a table, typically one obtained from GetRecord. The
    ''' result of UpdateDataTable is returned unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByRef BranchCode As Integer) As DataTable
        Dim sQuery As String = ""
        Dim Rs As DataTable
        Try
            ' This sorts TokenNo as text, so "10" comes before "9", unlike the numeric order used
            ' by GetUnUsedTokens and GetUsedTokens.
            sQuery = "select TokenNo from TOKENMASTER Where BranchCode=" & BranchCode & " Order By TokenNo"
            Rs = OpenDataTable(sQuery, TableName, True)
            Return Rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the branch already has a row with exactly this TokenNo. Unlike GetRecord,
    ''' the token is not trimmed, so " 5" and "5" compare as different values.
    ''' </summary>
    Function CheckDuplicate(ByRef BranchCode As Integer, ByRef TokenNum As String) As Boolean
        Dim sSql As String
        Dim Rs As DataTable
        Try
            sSql = ""
            CheckDuplicate = False
            sSql = "SELECT TokenNo FROM TOKENMASTER WHERE BranchCode=" & BranchCode & " AND TokenNo='" & Replace(TokenNum, "'", "''") & "'"
            Rs = OpenDataTable(sSql, TableName, True)
            If Rs.Rows.Count <> 0 Then
                CheckDuplicate = True
            End If
            Rs = Nothing
            Return CheckDuplicate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        End Try
    End Function

    Public Function GetUnUsedTokens(ByVal BranchCode As Integer) As DataTable
        Dim rs As DataTable
        Dim sSql As String = ""

        Try
            ' Tokens are cast to numbers so that "10" sorts after "9". A non-numeric TokenNo
            ' in the branch makes the cast fail, and the failure surfaces through LANVOVEXError. A
            ' null status counts as unused.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = "select TokenNo from TOKENMASTER where nvl(status,0) = 0 and BranchCode = " & BranchCode & " Order By to_number(TokenNo)"
            Else
                sSql = "select TokenNo from TOKENMASTER where isnull(status,0) = 0 and BranchCode = " & BranchCode & " Order By cast(TokenNo as int)"
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnUsedTokens", gModuleName, True)
        Finally
            ' Clearing rs in Finally does not affect the caller, because Return has already taken
            ' the table reference before Finally runs.
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works like GetUnUsedTokens but selects status 1. It uses the same numeric ordering, with the
    ''' same cast failure on a non-numeric TokenNo.
    ''' </summary>
    Public Function GetUsedTokens(ByVal BranchCode As Integer) As DataTable
        Dim rs As DataTable
        Dim sSql As String = ""

        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = "select TokenNo from TOKENMASTER where nvl(status,0) = 1 and BranchCode = " & BranchCode & " Order By to_number(TokenNo)"
            Else
                sSql = "select TokenNo from TOKENMASTER where isnull(status,0) = 1 and BranchCode = " & BranchCode & " Order By cast(TokenNo as int)"
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUsedTokens", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function

End Class
#End Region
#End Region

#Region "TouchScreen"
''' <summary>
''' Serves touch-screen account enquiry. It returns a customer's account list as a DataTable,
''' returns one account's details and latest limit as GetStrings output, and reads FD rate tables.
''' GetTScrOtherDetail stores joint, guardian, signatory and remark text in fields that the TScr
''' properties expose.
''' </summary>
Public Class dTouchScreen
    Inherits DataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTouchScreen"
    Protected Const TableName As String = "TouchScreen"
    ''' <summary>
    ''' Backs strErr; no method in this class assigns it.
    ''' </summary>
    Private strError As String
    ''' <summary>
    ''' This field and the three after it are filled only by GetTScrOtherDetail. Before the first
    ''' call they are Nothing; after a call each holds "" or the GetStrings text for the last
    ''' account requested.
    ''' </summary>
    Private strJointName As String
    Private strGuardian As String
    Private strSignatouries As String
    Private strRemark As String

    ''''Purpose            : Lists the accounts of a customer with their balances.
    ''''Input Parameters   : customer number

    Public Function GetTScrAcLstGrid(ByVal lngCustNo As Integer) As DataTable
        ' The New DataTable assigned below is replaced by the OpenDataTable result, so it only
        ' ensures that Rs is never unassigned.
        Dim Rs As DataTable
        Try
            Dim strQuery As String = ""

            Rs = New DataTable
            ' For a DBType other than the three handled here, strQuery stays "" and that empty
            ' text reaches OpenDataTable.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' fund is clear balance + pending clearing + shadow credit - shadow debit +
                ' accumulated interest - freezing amount, with nulls taken as 0. For example, 1000
                ' + 200 + 50 - 30 + 10 - 100 = 1130. The left join keeps accounts that have no
                ' accountmaster row, showing 0 balances. Status 9 is excluded, and only base types
                ' 1 to 6 are listed.
                strQuery = " Select T.BaseType,a.acno as acn,A.name, " & _
                        " isnull(b.clearbalance,0) as rbal,isnull(b.pendingclg,0) as pclg,0 as dpwr,(isnull(b.clearbalance,0)+ " & _
                        " isnull(b.pendingclg,0) + isnull(b.shadowcr,0) - isnull(b.shadowdr,0) + " & _
                        " isnull(b.accumulatedint,0) - isnull(b.freezingamount,0)) as fund, " & _
                        " 0 as limit,a.Acno,a.branchcode " & _
                        " from AccountType T, customer C, Accounts A left outer join accountmaster b " & _
                        " on a.acno=b.acno " & _
                        " Where a.AcType = t.code and a.currencycode=t.currencycode and a.customernumber = c.code and " & _
                        " a.customernumber = " & lngCustNo & " and " & _
                        " IsNull(a.status,0)<>9 and a.basetype between 1 and 6 " & _
                        " order by a.acno "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strQuery = " Select T.BaseType,a.acno as acn,A.name, " & _
                       " nvl(b.clearbalance,0) as rbal,nvl(b.pendingclg,0) as pclg,0 as dpwr,(nvl(b.clearbalance,0)+ " & _
                       " nvl(b.pendingclg,0) + nvl(b.shadowcr,0) - nvl(b.shadowdr,0) + " & _
                       " nvl(b.accumulatedint,0) - nvl(b.freezingamount,0)) as fund, " & _
                       " 0 as limit,a.Acno,a.branchcode " & _
                       " from AccountType T, customer C, Accounts A left outer join accountmaster b " & _
                       " on a.acno=b.acno " & _
                       " Where a.AcType = t.code and a.currencycode=t.currencycode and a.customernumber = c.code and " & _
                       " a.customernumber = " & lngCustNo & " and " & _
                       " nvl(a.status,0)<>9 and a.basetype between 1 and 6 " & _
                       " order by a.acno "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.MSACCESS Then
                ' The Access form omits the trailing branchcode column, so branchcode is present
                ' only for SQL Server and Oracle.
                strQuery = " Select T.BaseType,a.acno as acn,A.name, " & _
                        " IIf(IsNull(b.clearbalance),0,b.clearbalance) as rbal,IIf(IsNull(b.pendingclg),0,b.pendingclg) as pclg,0 as dpwr,(IIf(IsNull(b.clearbalance),0,b.clearbalance)+ " & _
                        " IIf(IsNull(b.pendingclg),0,b.pendingclg) + IIf(IsNull(b.shadowcr),0,b.shadowcr) - IIf(IsNull(b.shadowdr),0,b.shadowdr) + " & _
                        " IIf(IsNull(b.accumulatedint),0,b.accumulatedint) - IIf(IsNull(b.freezingamount),0,b.freezingamount)) as fund, " & _
                        " 0 as limit,a.Acno " & _
                        " from (Accounts A left join accountmaster b on a.acno=b.acno), AccountType T, customer C " & _
                        " Where a.AcType = t.code and a.currencycode=t.currencycode and a.customernumber = c.code " & _
                        " and a.customernumber = " & lngCustNo & " and " & _
                        " IIf(IsNull(a.status),0,a.status)<>9 and a.basetype between 1 and 6 " & _
                        " order by a.acno "
            End If
            Rs = OpenDataTable(strQuery, TableName, True)
            ' An empty result returns Nothing rather than an empty table, so callers must test for
            ' Nothing before reading rows.
            If Rs.Rows.Count <= 0 Then
                GetTScrAcLstGrid = Nothing
                Exit Function
            Else
                GetTScrAcLstGrid = Rs
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTScrAcLstGrid", gModuleName, True)
        Finally
            Rs = Nothing
        End Try
    End Function

    ''''Purpose            : This procedure helps to populate account details
    ''''                     from the database..
    ''''Input Parameters   : acno as double

    Public Function GetTScrAcDetail(ByVal dblAcNo As Double) As String
        ' Returns one account's type, balances, operation mode and status description flattened
        ' into a single string by GetStrings with "^" and "|", or Nothing when no row matches.
        Try
            Dim strQuery As String = ""
            Dim Rs As DataTable
            Dim strDetails As String
            Rs = New DataTable
            ' The outer joins to operationmode and accountstatus keep the account when its code
            ' has no description, leaving those columns null. accountmaster is inner-joined, so an
            ' account without a master row returns Nothing. ShadowCR and ShadowDR are not
            ' null-replaced.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = " select a.acno,a.actype,b.basetype,a.name,a.openingbalance," & _
                    "isnull(c.accumulatedint,0) as accumulatedint,isnull(c.interestind7,0) as interestind7," & _
                    "isnull(c.npainterest,0) as npainterest, isnull(c.pendingclg,0) as pendingclg, isnull(c.withballimit,0) as withballimit," & _
                    "isnull(c.clearbalance,0) as clearbalance,f.descr as ModeOfOperation,g.descr as StatusDesc, " & _
                    "c.ShadowCR , c.ShadowDR " & _
                    " from operationmode f right outer join accounts a on a.operationmode = f.code" & _
                    " left outer join accountstatus g on a.status = g.code,accounttype b, accountmaster c " & _
                    " Where a.actype = b.code and a.currencycode=b.currencycode and  " & _
                    " a.acno =c.acno and a.acno = " & dblAcNo
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strQuery = " select a.acno,a.actype,b.basetype,a.name,a.openingbalance," & _
                    "nvl(c.accumulatedint,0) as accumulatedint,nvl(c.interestind7,0) as interestind7," & _
                    "nvl(c.npainterest,0) as npainterest, nvl(c.pendingclg,0) as pendingclg, nvl(c.withballimit,0) as withballimit," & _
                    "nvl(c.clearbalance,0) as clearbalance,f.descr as ModeOfOperation,g.descr as StatusDesc, " & _
                    "c.ShadowCR , c.ShadowDR " & _
                    " from operationmode f right outer join accounts a on a.operationmode = f.code" & _
                    " left outer join accountstatus g on a.status = g.code,accounttype b, accountmaster c " & _
                    " Where a.actype = b.code and a.currencycode=b.currencycode and  " & _
                    " a.acno =c.acno and a.acno = " & dblAcNo
            ElseIf DBType = EnumClass.DataBaseTypeEnum.MSACCESS Then
                strQuery = " select a.acno,a.actype,b.basetype,a.name,a.openingbalance, " & _
                    " IIf(IsNull(c.accumulatedint),0,c.accumulatedint) as accumulatedint,IIf(IsNull(c.interestind7),0,c.interestind7) as interestind7, " & _
                    " IIf(IsNull(c.npainterest),0,c.npainterest) as npainterest, " & _
                    " IIf(IsNull(c.pendingclg),0,c.pendingclg) as pendingclg, " & _
                    " IIf(IsNull(c.withballimit),0,c.withballimit) as withballimit,IIf(IsNull(c.clearbalance),0,c.clearbalance) as clearbalance,f.descr as ModeOfOperation, " & _
                    " g.descr as StatusDesc, c.ShadowCR , c.ShadowDR " & _
                    " from ((accounts a left join operationmode f on a.operationmode = f.code) left join accountstatus g on a.status = g.code), accounttype b, accountmaster c " & _
                    " Where a.actype = b.code and a.currencycode=b.currencycode " & _
                    " and a.acno =c.acno and a.acno = " & dblAcNo
            End If
            Rs = OpenDataTable(strQuery, TableName, True)
            ' No row gives Nothing. Otherwise the row is flattened with the same separators used
            ' by the other touch-screen string methods.
            If Rs.Rows.Count <= 0 Then
                Rs = Nothing
                GetTScrAcDetail = Nothing
                Exit Function
            End If
            strDetails = GetStrings(Rs, "^", "|")
            GetTScrAcDetail = strDetails
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTScrAcDetail", gModuleName, True)
        End Try
    End Function

    Public Function GetTScrOtherDetail(ByVal dblAcNo As Double) As Boolean
        ' Runs four lookups for the account and stores each result in a field for the TScr
        ' properties to read. It returns True whenever no exception occurs, even when all four
        ' lookups are empty, so the result shows only that the queries ran.
        Try
            Dim strQuery As String = ""
            Dim rsJntnme, rsGualst, rssignlst, rsrmklst As DataTable
            GetTScrOtherDetail = False
            rsJntnme = New DataTable
            strQuery = "select name as Joint from jointnames where acno  =" & dblAcNo
            ' Each lookup passes TableName "TouchScreen" to OpenDataTable, whichever table it
            ' actually queries.
            rsJntnme = OpenDataTable(strQuery, TableName, True)
            ' An account with no rows here gets "" rather than Nothing, so the property reads as
            ' empty text; the same holds for the other three lookups.
            If rsJntnme.Rows.Count <= 0 Then
                strJointName = ""
            Else
                strJointName = GetStrings(rsJntnme, "^", "|")
            End If

            strQuery = ""
            rsGualst = New DataTable
            strQuery = "select name as Guardian from Guardian where acno =" & dblAcNo
            rsGualst = OpenDataTable(strQuery, TableName, True)
            If rsGualst.Rows.Count <= 0 Then
                strGuardian = ""
            Else
                strGuardian = GetStrings(rsGualst, "^", "|")
            End If

            strQuery = ""
            rssignlst = New DataTable
            strQuery = "select name as Signatories from signatories where acno =" & dblAcNo
            rssignlst = OpenDataTable(strQuery, TableName, True)
            If rssignlst.Rows.Count <= 0 Then
                strSignatouries = ""
            Else
                strSignatouries = GetStrings(rssignlst, "^", "|")
            End If

            strQuery = ""
            rsrmklst = New DataTable
            strQuery = "select Remarks from remarks where acno =" & dblAcNo
            rsrmklst = OpenDataTable(strQuery, TableName, True)
            If rsrmklst.Rows.Count <= 0 Then
                strRemark = ""
            Else
                strRemark = GetStrings(rsrmklst, "^", "|")
            End If

            GetTScrOtherDetail = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTScrOtherDetail", gModuleName, True)
        End Try
    End Function

    ''''Purpose            : This procedure helps to search and find out drawing limit of 
    ''''                     limit account
    ''''Input Parameters   : acno

    Public Function GetTScrLimitDetail(ByVal pAcno As Double) As String
        ' Picks the highest limitnumber among the account's limits whose status is not 9. It
        ' returns drawing power, amount, sanction date and renewal date as one GetStrings string,
        ' or Nothing when no such limit exists.
        Try
            Dim sQuery As String = ""
            Dim rs As DataTable

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The subquery applies the same status filter as the outer query. For example, if
                ' limits 2 and 3 exist and 3 has status 9, limit 2 is returned.
                sQuery = "select acno,limitnumber,Isnull(drawingpower,0) as DrawingPower,Isnull(amount,0) as Limit, " & _
                     " sanctiondate as LimitSanctionDt, " & _
                     " renewaldate as LimitRenewalDt" & _
                     " from limitaccount " & _
                     " where acno = " & pAcno & " and limitnumber =  (select max(limitnumber) lmtno from limitaccount " & _
                     " where acno =" & pAcno & " and IsNull(status,0) <>9) " & _
                     " and IsNull(status,0) <>9 order by limitnumber desc"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sQuery = "select acno,limitnumber,nvl(drawingpower,0) as DrawingPower,nvl(amount,0) as Limit, " & _
                     " sanctiondate as LimitSanctionDt, " & _
                     " renewaldate as LimitRenewalDt" & _
                     " from limitaccount " & _
                     " where acno = " & pAcno & " and limitnumber =  (select max(limitnumber) lmtno from limitaccount " & _
                     " where acno =" & pAcno & " and nvl(status,0) <>9) " & _
                     " and nvl(status,0) <>9 order by limitnumber desc"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                sQuery = "select top  1 isnull(drawingpower,0) as DrawingPower,isnull(amount,0) as Limit, " & _
                     " sanctiondate as LimitSanctionDt, renewaldate as LimitRenewalDt " & _
                     " from limitaccount where acno = " & pAcno & _
                     " and IsNull(status,0) <>9 order by limitnumber desc "
            End If
            ' When no row matches, Nothing is returned instead of an empty string.
            rs = OpenDataTable(sQuery, TableName, True)
            If rs.Rows.Count <= 0 Then
                rs = Nothing
                GetTScrLimitDetail = Nothing
                Exit Function
            End If
            GetTScrLimitDetail = GetStrings(rs, "^", "|")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTScrLimitDetail", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads the branch's working date, then returns fdinterestrate rows whose expirydate is on or
    ''' after it. Rows are narrowed to one pattern unless intRatePattern is 0, and Nothing is
    ''' returned when nothing matches.
    ''' </summary>
    Public Function FDRatePattern(ByVal intRatePattern As Short, ByVal pBranchId As Integer) As DataTable
        Dim rs, rs1 As DataTable
        Dim objBranchMaster As dBranchMaster
        Try
            Dim sQuery As String = ""
            Dim sBDate As Object = Nothing
            Dim sDate As String = ""
            rs1 = New DataTable
            objBranchMaster = New dBranchMaster
            ' sDate holds SQL text, not a date, and is handed to dBranchMaster.GetRecord as its
            ' second argument.
            sDate = "select workingdate from branchmaster where code=" & pBranchId
            rs1 = objBranchMaster.GetRecord(pBranchId, sDate)
            If rs1.Rows.Count > 0 Then
                ' If the branch has no row or a null working date, sBDate keeps its initial value
                ' of Nothing.
                If Not IsDBNull(rs1.Rows(0).Item("WorkingDate")) = True Then
                    sBDate = Format(rs1.Rows(0).Item("WorkingDate"), "dd-MMM-yyyy")
                End If
            End If
            objBranchMaster = Nothing
            sQuery = "select " & dbHelper.GetFieldNames("fdinterestrate") & " from fdinterestrate where expirydate >='" & Format(sBDate, "dd-mmm-yyyy") & "'"
            ' A pattern of 0 applies no pattern filter, so rates of all patterns are returned.
            If Not intRatePattern = 0 Then
                sQuery = sQuery & " and PatternNumber = " & intRatePattern
            End If
            rs = OpenDataTable(sQuery, TableName, True)
            If rs.Rows.Count <= 0 Then
                rs = Nothing
                FDRatePattern = Nothing
                Exit Function
            End If
            FDRatePattern = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDRatePattern", gModuleName, True)
        Finally
            rs1 = Nothing
            rs = Nothing
            objBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds eleven SELECTs joined by UNION ALL, one per rate slab n from 1 to 11. Slab n reads
    ''' Day n and Month n, Day n+1 and Month n+1, and Regularrate n and PreMatureRate n, so each
    ''' output row is one slab of one pattern. In SQL the result columns take their names from the
    ''' first SELECT, so Day1, Month1, Day2, Month2, Regularrate1 and PreMatureRate1 name every
    ''' slab.
    ''' </summary>
    Public Function FDRatePatternNew(ByVal intRatePattern As Short, ByVal pWorkingdate As Date) As DataTable
        Try
            Dim strRPQuery As String
            Dim intCount As Integer
            Dim stbRatePattern As New StringBuilder
            Dim DayValue As Integer
            For intCount = 1 To 11
                ' Slab 1 tests Day2 and Month2 in its period filter, and each later slab n tests
                ' its own Day n and Month n. For example, n=1 checks Day2 and n=5 checks Day5.
                If intCount = 1 Then
                    DayValue = 2
                Else
                    DayValue = intCount
                End If
                ' Each SELECT keeps only English rows (langid compared case-insensitively),
                ' patterns whose Applicable is 1 or 4, and slabs where the regular or premature
                ' rate is non-zero.
                strRPQuery = "Select f.Day" & intCount & ", f.Month" & intCount & _
                                ",f.Day" & intCount + 1 & ", f.Month" & intCount + 1 & _
                                ", f.Regularrate" & intCount & ",f.PreMatureRate" & intCount & _
                                ",f.PatternNumber,r.descr as PatternDescr,r.Staff,r.seniorcitizen" & _
                                ",f.EffectiveDate From FDInterestRate f, FDRatePattern r " & _
                                "where f.PatternNumber=r.code and upper(r.langid)='EN-US' " & _
                                "and f.Expirydate >='" & pWorkingdate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                "and (" & GetIsNullForSQL() & "(f.Day" & DayValue & ",0) <> 0 or " & GetIsNullForSQL() & "(f.Month" & DayValue & ",0) <> 0) " & _
                                "and (r.Applicable=1 or r.Applicable=4) " & _
                                "and (" & GetIsNullForSQL() & "(f.Regularrate" & intCount & ",0)<>0 or " & GetIsNullForSQL() & "(f.PreMatureRate" & intCount & ",0)<>0)"
                stbRatePattern = stbRatePattern.Append(strRPQuery)
                ' The pattern filter is appended inside every SELECT, so it restricts all eleven
                ' slabs and not only the last one.
                If Not intRatePattern = 0 Then
                    stbRatePattern = stbRatePattern.Append(" and f.Patternnumber = " & intRatePattern)
                End If
                ' The separator is skipped after slab 11, so the text ends on a complete SELECT.
                If Not intCount = 11 Then
                    stbRatePattern.Append(" UNION ALL " & vbNewLine)
                End If
            Next intCount
            ' TableName is passed as "" here, unlike the other calls in this class, since the
            ' union spans two tables.
            Return OpenDataTable(stbRatePattern.ToString().Trim(), "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDRatePatternNew", gModuleName, True)
        End Try
    End Function


    Public Property strErr() As String
        Get
            Return strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the joint-name text from the last GetTScrOtherDetail call. The setter lets callers
    ''' overwrite it, and the next call replaces it again.
    ''' </summary>
    Public Property TScrJointName() As String
        Get
            Return strJointName
        End Get
        Set(ByVal Value As String)
            strJointName = Value
        End Set
    End Property
    Public Property TScrGuardian() As String
        Get
            Return strGuardian
        End Get
        Set(ByVal Value As String)
            strGuardian = Value
        End Set
    End Property
    Public Property TScrSignatouries() As String
        Get
            Return strSignatouries
        End Get
        Set(ByVal Value As String)
            strSignatouries = Value
        End Set
    End Property
    Public Property TScrRemark() As String
        Get
            Return strRemark
        End Get
        Set(ByVal Value As String)
            strRemark = Value
        End Set
    End Property
End Class
#End Region

#Region "TppInsuranceTrn"
''' <summary>
''' Reads TppInsuranceTrn rows by DailyAuto or TPPAuto, usually within one transaction date, and
''' saves new rows with sequential Auto numbers.
''' </summary>
Public Class dTppInsuranceTrn
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTppInsuranceTrn"
    Protected Const TableName As String = "TppInsuranceTrn"

    ''' <summary>
    ''' A non-Nothing sQuery is run as given, and the other arguments are ignored. If pTrnDate is
    ''' Nothing, the date clause is dropped and DailyAuto matches on any date. Otherwise the date is
    ''' formatted with SQLDATEFORMAT(False) and quoted.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim rs As DataTable
            Dim strQuery As String

            If IsNothing(sQuery) Then
                If IsNothing(pTrnDate) Then
                    strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TppInsuranceTrn Where DailyAuto=" & pDailyAuto
                Else
                    strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TppInsuranceTrn Where TrnDate='" & Format(pTrnDate, SQLDATEFORMAT(False)) & "' And DailyAuto=" & pDailyAuto
                End If
            Else
                strQuery = sQuery
            End If
            rs = OpenDataTable(strQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetRecordByDailyAuto, pTrnDate is not checked for Nothing here, so the TrnDate clause
    ''' is always part of the built query.
    ''' </summary>
    Public Function GetRecordByTPPAuto(ByVal pTPPAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim strQuery As String
        Try

            If IsNothing(sQuery) Then
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TppInsuranceTrn Where " & _
                       " TrnDate='" & Format(pTrnDate, SQLDATEFORMAT(False)) & "' And TPPAuto=" & pTPPAuto
            Else
                strQuery = sQuery
            End If

            rs = OpenDataTable(strQuery, TableName, True)

            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTPPAuto", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Rows in the Added state get numbers counting up from GetNextAutoNo.
    ''' Modified rows keep their key. Any exception returns False instead of being raised.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The number is fetched once, before the loop. For example, if it returns 50 and the
            ' table holds two Added rows and one Modified row, the Added rows get 50 and 51 and
            ' the Modified row keeps its Auto. It is fetched even when no row is Added.
            Dim Auto As Integer = GetNextAutoNo(TableName)

            For Each dr As DataRow In dt.Rows
                ' The colon places both statements inside the single-line If, so Auto increases
                ' only after it has been assigned to an Added row.
                If dr.RowState = DataRowState.Added Then dr("Auto") = Auto : Auto += 1
            Next

            ' The whole table goes to UpdateDataTable in one call, and its result becomes the
            ' return value. Any exception here or in the numbering yields False.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim SQl As String
            Dim rs As DataTable

            ' Lists the Code column of every row, with no date or key filter, in ascending order.
            SQl = "select Code from TppInsuranceTrn order by code"
            rs = OpenDataTable(SQl, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function
End Class
#End Region
