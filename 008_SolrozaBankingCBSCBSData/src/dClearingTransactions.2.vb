' Builds and runs SQL against the clearingtransactions table to list, number, lock and summarise
' clearing cheques for credit posting and unposting, and to find returns. Each query is assembled
' as a string from the branch, clearing date, clearing type and an enum that picks status 0 (to be
' posted) or status 2 (posted, to be unposted), then read through OpenDataTable or run through
' ExecuteQuery. InsertUpdateRecord relies on GetNextClgAuto to number new rows before the table is
' saved. Every method passes failures through LANVOVEXError and rethrows, so callers see an
' exception rather than a False or Nothing result.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class dClearingTransactions
    Inherits DataCommon


    ''' <summary>
    ''' Returns the auto and trndate of authorised, lotted clearing rows for one branch and date,
    ''' ordered by auto, or Nothing when no row matches, so callers must test for Nothing rather
    ''' than for an empty table. The optional clearing type and auto number narrow the list only
    ''' when they are passed.
    ''' </summary>
    Public Function GetListForPosting_Cr(ByRef Posting_Cr As ClearingPostCreditEnum, ByVal BranchID As Integer, _
                ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, _
                Optional ByRef lgAutoNo As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim iClgTyp As Short
            ' With no clearing type given, iClgTyp stays 0, so the non-return (type other than 6)
            ' filter below is the one applied.
            If IsNothing(iClgType) Then
                iClgTyp = 0
            End If
            Dim rsCold As DataTable
            If (Not IsNothing(iClgType)) Then
                iClgTyp = Val(iClgType)
            End If
            sqlStr = "select auto,trndate from clearingtransactions where branchcode=" & BranchID & " and trndate='" & GetDateStringForSQL(vrClgDate, False) & "' and authorised=1 and lotno>0 "
            If (Not IsNothing(iClgType)) Then
                sqlStr = sqlStr & " and clgtype=" & Val(iClgType)
            End If
            If (Not IsNothing(lgAutoNo)) Then
                sqlStr = sqlStr & " and auto=" & Val(lgAutoNo)
            End If
            ' Type 6 picks return-indicated rows with voucher type 1036 taken from source 1. Every
            ' other type picks rows whose returnindicator is 0 or null. In both cases posting
            ' needs status 0 and unposting needs status 2, and rows with locktrn set are left out.
            ' Any other enum value adds no status filter.
            If Posting_Cr = ClearingPostCreditEnum.Posting_Cr Then
                If iClgTyp = 6 Then
                    sqlStr = sqlStr & " and " & GetIsNullForSQL() & "(status,0)=0 and locktrn=0 and returnindicator=1 and vouchertype=1036 and vouchertakenfrom=1"
                End If
                If iClgTyp <> 6 Then
                    sqlStr = sqlStr & " and " & GetIsNullForSQL() & "(status,0)=0 and locktrn=0 and (returnindicator=0 or returnindicator is null)"
                End If
            ElseIf Posting_Cr = ClearingPostCreditEnum.UnPosting_Cr Then
                If iClgTyp = 6 Then
                    sqlStr = sqlStr & " and " & GetIsNullForSQL() & "(status,0)=2 and locktrn=0 and returnindicator=1 and vouchertype=1036 and vouchertakenfrom=1"
                End If
                If iClgTyp <> 6 Then
                    sqlStr = sqlStr & " and " & GetIsNullForSQL() & "(status,0)=2 and locktrn=0 and (returnindicator=0 or returnindicator is null)"
                End If
            End If
            sqlStr = sqlStr & " order by auto"
            rsCold = OpenDataTable(sqlStr, TableName, True)
            If ((Not rsCold Is Nothing) AndAlso rsCold.Rows.Count > 0) Then
                GetListForPosting_Cr = rsCold
            Else
                rsCold = Nothing
                GetListForPosting_Cr = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPosting_Cr", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads one clearing row by auto, date and branch. When sQuery is given it is run as the whole
    ''' SQL text, and AutoNo, TrnDate and BranchCode are then ignored.
    ''' </summary>
    Public Function GetRecord(ByRef AutoNo As Integer, ByRef TrnDate As Object, ByRef BranchCode As Integer, _
            Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim rsCold As DataTable
            Dim Q As String
            If IsNothing(sQuery) Then
                Q = dbHelper.GetSelectQuery("clearingtransactions") & " where auto=" & AutoNo & " and trndate='" & GetDateStringForSQL(TrnDate, False) & "' and branchcode=" & BranchCode
            Else
                Q = CStr(sQuery)
            End If
            rsCold = OpenDataTable(Q, TableName, True)
            GetRecord = rsCold
            rsCold = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fills VoucherNumber and Auto for every row in the Added state, then saves the whole table,
    ''' including modified rows, through UpdateDataTable and returns its result. Rows in any other
    ''' state keep their values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim DRun As dRunningNumbers = Nothing
        Try
            Dim dblAutoNo As Integer
            Dim Dt As DateTime
            Dim BCode As Integer
            Dim dblVoucherNo As Integer
            Dim i As Integer

            DRun = New dRunningNumbers

            For i = 0 To rs.Rows.Count - 1
                If (rs.Rows(i).RowState = DataRowState.Added) Then
                    BCode = rs.Rows(i)("BranchCode")
                    Dt = rs.Rows(i)("TrnDate")
                    ' A voucher number is drawn from the running-number series for each added row
                    ' before the save, so a save that later fails still consumes those numbers.
                    dblVoucherNo = DRun.NextNumber(RunningNumbersEnum.VoucherNo)
                    rs.Rows(i)("VoucherNumber") = dblVoucherNo
                    ' SQL Server computes the next auto with the inline query in GetNextClgAuto.
                    ' Every other database type uses GetNextClgAutoBySP.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        dblAutoNo = GetNextClgAuto(BCode, Dt)
                    Else
                        dblAutoNo = GetNextClgAutoBySP(BCode, Dt)
                    End If
                    ' The database only knows saved rows, so two new rows in one batch with the
                    ' same branch and date would get the same auto. This loop lifts the value
                    ' above any earlier added row in the batch. Example: the database returns
                    ' 1200001 for both rows; row 0 keeps 1200001 and row 1 becomes 1200002.
                    For j As Integer = 0 To i - 1
                        If rs.Rows(j).RowState = DataRowState.Added AndAlso rs.Rows(j)("BranchCode") = BCode AndAlso rs.Rows(j)("TrnDate") = Dt AndAlso rs.Rows(j)("Auto") >= dblAutoNo Then
                            dblAutoNo = rs.Rows(j)("Auto") + 1
                        End If
                    Next
                    rs.Rows(i)("Auto") = dblAutoNo
                End If
            Next

            Dim blnValue As Boolean
            blnValue = UpdateDataTable(rs, True)
            InsertUpdateRecord = blnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        Finally
            If Not DRun Is Nothing Then
                DRun = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns max(auto)+1 for the branch and date inside the auto range owned by this
    ''' installation's INI branch code. An aggregate query yields one row even when nothing matches,
    ''' so the empty case shows up as DBNull and gets the first number of the range.
    ''' </summary>
    Public Function GetNextClgAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim lgQuery As String
        Dim lgBrPrefix As Integer
        Dim rsCold As DataTable
        Try
            lgBrPrefix = GetINIBranchCode()
            ' The range is built by text joining, so prefix 12 gives autos 1200001 to 1299999. The
            ' fallback below, 12 * 100000 + 1 = 1200001, is the first value of that same range.
            ' Prefix 9999 uses a single range below 100100000 that starts at 1.
            If lgBrPrefix <> 9999 Then
                lgQuery = " and auto between " & lgBrPrefix & "00001 and " & lgBrPrefix & "99999"
            Else
                lgQuery = " and auto < 100100000"
            End If
            lgQuery = "select max(AUTO)+ 1 as NewValue from clearingtransactions where BranchCode = " & BranchID & " and " & _
        "trndate = '" & GetDateStringForSQL(TrnDate, False) & "'" & lgQuery

            rsCold = OpenDataTable(lgQuery, TableName, True)
            ' If no row comes back the function returns its default of 0.
            If rsCold.Rows.Count <> 0 Then
                If IsDBNull(rsCold.Rows(0).Item(0)) Then
                    If lgBrPrefix <> 9999 Then
                        GetNextClgAuto = (lgBrPrefix * 100000) + 1
                    Else
                        GetNextClgAuto = 1
                    End If
                Else
                    GetNextClgAuto = rsCold.Rows(0).Item(0)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextClgAuto", gModuleName, True)
        Finally
            rsCold = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets or clears locktrn on authorised clearing rows of one clearing bank, optionally narrowed
    ''' to one clearing branch. Returns True when the update statement returns a count of zero or
    ''' more.
    ''' </summary>
    Public Function Lock_UnLockBankBranch(ByVal blnLock As Boolean, ByRef EnForPostCr As ClearingPostCreditEnum, _
            ByVal BranchID As Integer, ByVal ClgBank As Integer, Optional ByVal ClgBranch As Object = Nothing) As Boolean
        ' The return value is used first as a service-branch flag. It is True only when the branch
        ' master row has BrType equal to Service_Branch, and it is overwritten by the update
        ' result further down.
        Lock_UnLockBankBranch = False
        Dim sqlStr As String
        Dim lgRow As Integer
        Dim rsBrMAster As DataTable
        Dim objBranchMaster As dBranchMaster
        Try
            objBranchMaster = New dBranchMaster
            rsBrMAster = objBranchMaster.GetRecord(BranchID, Nothing)
            If rsBrMAster.Rows.Count > 0 Then
                If Val(rsBrMAster.Rows(0).Item("BrType") & "") = BranchTypeEnum.Service_Branch Then
                    Lock_UnLockBankBranch = True
                End If
            End If
            lgRow = 0
            sqlStr = "update clearingtransactions set locktrn=" & IIf(blnLock, "1", "0")
            If Lock_UnLockBankBranch = True Then
                ' A service branch locks its own rows and also those of every branch whose
                ' servicebranchcode points to it.
                sqlStr = sqlStr & " where  bankcode=" & ClgBank & " and authorised=1 and (branchcode =" & BranchID & " or branchcode in (select code from branchmaster where servicebranchcode = " & BranchID & " ))"
            Else
                sqlStr = sqlStr & " where branchcode=" & BranchID & " and bankcode=" & ClgBank & " and authorised=1"
            End If
            If (Not IsNothing(ClgBranch)) Then
                sqlStr = sqlStr & " and clgbranch=" & Val(ClgBranch)
            End If
            ' Posting locks only status 0 rows and unposting locks only status 2 rows. Any other
            ' enum value locks or unlocks rows of every status.
            If EnForPostCr = ClearingPostCreditEnum.Posting_Cr Then
                sqlStr = sqlStr & " and " & GetIsNullForSQL() & "(status,0)=0"
            ElseIf EnForPostCr = ClearingPostCreditEnum.UnPosting_Cr Then
                sqlStr = sqlStr & " and " & GetIsNullForSQL() & "(status,0)=2"
            End If
            ' A result of zero counts as success, so a call that matched no rows still returns
            ' True.
            lgRow = ExecuteQuery(sqlStr, True, 180)
            If lgRow >= 0 Then
                Lock_UnLockBankBranch = True
            Else
                Lock_UnLockBankBranch = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Lock_UnLockBankBranch", gModuleName, True)
        Finally
            rsBrMAster = Nothing
            objBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Summarises unlocked, authorised, lotted clearing rows as a total amount and voucher count
    ''' per date and clearing type. With blnIsClgThroughServiceBranch it also groups per branch,
    ''' adds the branch name, and covers the branches served by BranchID.
    ''' </summary>
    Public Function GetNormalClearingList(ByVal BranchID As Integer, ByRef EnForPosting_Cr As ClearingPostCreditEnum, _
            Optional ByVal pClgType As Short = 0, Optional ByVal blnIsClgThroughServiceBranch As Boolean = False) As DataTable
        Try
            Dim SSQL As String
            If blnIsClgThroughServiceBranch = True Then
                SSQL = "select branchcode,name ,trndate,clgtype,sum(amount) as totalamount,count(amount) as totalvouchers" & _
                        " from clearingtransactions c inner join BranchMaster b" & _
                       " on  b.Code=c.branchcode and (c.BranchCode  =" & BranchID & " or c.BranchCode in(select Code from BranchMaster where ServiceBranchCode=" & BranchID & ") )" & _
                       " where  locktrn=0 and authorised=1 and lotno>0"
            Else
                SSQL = "select trndate,clgtype,sum(amount) as totalamount,count(amount) as totalvouchers from clearingtransactions " & _
                        "where branchcode=" & BranchID & " and locktrn=0 and authorised=1 and lotno>0"

            End If
            ' Type 6 counts only rows with returnindicator 1. Other types count rows whose
            ' indicator is 0 or null. The status filter is the same 0-or-2 choice made by
            ' GetListForPosting_Cr.
            If EnForPosting_Cr = ClearingPostCreditEnum.Posting_Cr Then
                If pClgType = 6 Then
                    SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=0 and returnindicator=1"
                Else
                    SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=0 and (returnindicator=0 or returnindicator is null)"
                End If
            ElseIf EnForPosting_Cr = ClearingPostCreditEnum.UnPosting_Cr Then
                If pClgType = 6 Then
                    SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=2 and returnindicator=1"
                Else
                    SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=2 and (returnindicator=0 or returnindicator is null)"
                End If
            End If
            ' When home clearing is enabled, bytHomeLocal 1 keeps only cheques on banks flagged
            ' IsSelfBank and any other value keeps only the other banks. The table qualifier
            ' follows the alias used by the chosen FROM clause.
            If blnIsEnableHomeClearing = True Then

                If bytHomeLocal = 1 Then
                    SSQL = SSQL & "and  " & IIf(blnIsClgThroughServiceBranch, "c", "clearingtransactions") & ".BankCode in(select code from clearingbanks where " & GetIsNullForSQL() & "(IsSelfBank,0)=1)"
                Else
                    SSQL = SSQL & "and  " & IIf(blnIsClgThroughServiceBranch, "c", "clearingtransactions") & ".BankCode not in(select code from clearingbanks where " & GetIsNullForSQL() & "(IsSelfBank,0)=1)"
                End If
            End If

            If blnIsClgThroughServiceBranch = True Then
                SSQL = SSQL & "group by trndate,clgtype ,BranchCode,b.Name order by TrnDate,BranchCode"
            Else
                SSQL = SSQL & " group by trndate,clgtype"
            End If
            Return OpenDataTable(SSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNormalClearingList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives the same per-date, per-type totals as the branch-only form of GetNormalClearingList,
    ''' limited to authorised, unlocked, lotted, non-return rows. The enum is compared with the
    ''' literals 1 and 2, which select status 0 and status 2; any other value adds no status filter.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal EnForPosting_Cr As ClearingPostCreditEnum) As DataTable
        Dim SSQL As String
        Try
            SSQL = "select trndate,clgtype,sum(amount) as totalamount,count(amount) as totalvouchers from clearingtransactions " & _
                  "where branchcode=" & lgBranchId & " and locktrn=0 and authorised=1 and lotno>0"
            If EnForPosting_Cr = 1 Then
                SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=0 and (returnindicator=0 or returnindicator is null)"
            ElseIf EnForPosting_Cr = 2 Then
                SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=2 and (returnindicator=0 or returnindicator is null)"
            End If
            SSQL = SSQL & " group by trndate,clgtype"
            GetUnAuthorisedListForDayEnd = OpenDataTable(SSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Totals authorised rows that have locktrn set, per date and clearing type, and per branch
    ''' with its name in the service-branch form. Unlike the unlocked lists it has no lotno filter.
    ''' </summary>
    Public Function GetLockTransactionsList(ByVal BranchID As Integer, ByVal EnForPosting_Cr As ClearingPostCreditEnum _
            , Optional ByVal blnIsClgThroughServiceBranch As Boolean = False) As DataTable
        Try
            Dim SSQL As String
            If blnIsClgThroughServiceBranch = True Then
                SSQL = "select c.BranchCode,b.Name,trndate,clgtype,sum(amount) as totalamount,count(amount) as totalvouchers from " & _
                            "clearingtransactions  c,BranchMaster b  where b.code=c.branchcode and (branchcode= " & BranchID & " or BranchCode in (select Code from BranchMaster where ServiceBranchCode = " & BranchID & " ))"
            Else
                SSQL = "select trndate,clgtype,sum(amount) as totalamount,count(amount) as totalvouchers from clearingtransactions " & _
                       "where branchcode=" & BranchID
            End If
            SSQL = SSQL & " and locktrn=1 and authorised=1"
            ' Value 1 adds status 0 and value 2 adds status 2, each limited to non-return rows.
            If EnForPosting_Cr = 1 Then
                SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=0 and (returnindicator=0 or returnindicator is null)"
            ElseIf EnForPosting_Cr = 2 Then
                SSQL = SSQL & " and " & GetIsNullForSQL() & "(status,0)=2 and (returnindicator=0 or returnindicator is null)"
            End If

            If blnIsClgThroughServiceBranch = True Then
                SSQL = SSQL & " group by c.branchcode,c.trndate,c.clgtype,b.name order by c.branchcode,c.trndate,c.clgtype"
            Else
                SSQL = SSQL & " group by trndate,clgtype"
            End If
            Return OpenDataTable(SSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockTransactionsList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the clearing rows of one account for an enquiry screen. QryType 1 reads status 0 and
    ''' QryType 2 reads status 2; any other value keeps the default 0.
    ''' </summary>
    Public Function GetTransactionListForQry(ByVal dblAcNo As Double, ByVal QryType As Short, Optional ByVal returnClgType As Boolean = False, Optional ByVal fromDate As Object = Nothing, Optional ByVal toDate As Object = Nothing) As DataTable
        Dim sqlStr As String
        Dim lgClgAuth As Short
        Dim rsMthTran As DataTable
        Dim lgCondition As String = ""
        Try
            If QryType = 1 Then
                lgClgAuth = 0
            ElseIf QryType = 2 Then
                lgClgAuth = 2
            End If
            ' The date range is applied only when both dates are given and both are later than
            ' DateTime.MinValue. Otherwise all dates are returned.
            If (Not IsNothing(fromDate)) AndAlso (Not IsNothing(toDate)) AndAlso fromDate > DateTime.MinValue AndAlso toDate > DateTime.MinValue Then
                lgCondition = " and c.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"
            End If
            ' With returnClgType, inward and outward return rows are combined with clgtype fixed
            ' at 6 and labelled by returnType. The inward part has no particulars column, so it
            ' returns an empty string there, which keeps both halves of the union the same shape.
            If returnClgType Then
                sqlStr = " select c.acno,c.trndate,c.auto,6 as clgtype,'' as clgtypedesc,c.amount,cb.name as clgbnk,cbr.name as clgbrn,'' particulars,c.authorised,'' as authodesc,c.chequeno chequenumber,'Inward' returnType  " & _
                    " from inwardreturn c,clearingbanks cb,clearingbranches cbr,branchmaster b  " & _
                    " where c.status=" & lgClgAuth & lgCondition & " and c.acno=" & dblAcNo & _
                    " and c.bankcode=cb.code and c.clgbranchcode=cbr.code and cbr.bankcode=cb.code  " & _
                    " and cbr.citycode=b.citycode and cb.citycode=b.citycode and b.code=c.branchcode and cb.citycode=cbr.citycode " & _
                    " union all " & _
                    " select c.acno,c.trndate,c.auto,6 as clgtype,'' as clgtypedesc,c.amount,cb.name as clgbnk,cbr.name as clgbrn,c.particulars,c.authorised,'' as authodesc,c.chequeno chequenumber,'Outward' returnType  " & _
                    " from outwardreturn c,clearingbanks cb,clearingbranches cbr,branchmaster b  " & _
                    " where c.status=" & lgClgAuth & lgCondition & " and c.acno=" & dblAcNo & _
                    " and c.bankcode=cb.code and c.clgbranchcode=cbr.code and cbr.bankcode=cb.code  " & _
                    " and cbr.citycode=b.citycode and cb.citycode=b.citycode and b.code=c.branchcode and cb.citycode=cbr.citycode " & _
                    " order by c.trndate,c.auto "
            Else
                ' Every join requires the clearing bank, the clearing branch and the account's
                ' home branch to share one city code, so rows whose codes fall in another city are
                ' dropped.
                sqlStr = "select c.trndate,c.auto,c.clgtype as clgtype,'' as clgtypedesc,c.amount,cb.name as clgbnk,cbr.name as clgbrn,c.particulars,c.authorised,'' as authodesc,c.chequenumber,'' returnType from clearingtransactions c,clearingbanks cb,clearingbranches cbr,branchmaster b" & _
                      " where c.status=" & lgClgAuth & lgCondition & " and c.bankcode=cb.code and c.clgbranch=cbr.code and cbr.bankcode=cb.code and" & _
                      " c.acno=" & dblAcNo & " and cbr.citycode=b.citycode and cb.citycode=b.citycode and b.code=c.branchcode and cb.citycode=cbr.citycode order by c.trndate,c.auto"
            End If
            rsMthTran = OpenDataTable(sqlStr, TableName, True)
            Return rsMthTran
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransactionListForQry", gModuleName, True)
        Finally
            rsMthTran = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists posted clearing cheques (status 2) that can still be marked as returned. These are
    ''' authorised, unlocked, lotted, not already returned, and have no CTSAuto, filtered by
    ''' clearing type and date and restricted to clearing branches in the home branch's city.
    ''' </summary>
    Public Function GetListToMarkReturn(ByVal iBranchId As Integer, _
        ByVal vrClgDate As Object, _
        ByVal iClgTp As Short, _
        ByVal lgClgBank As Integer, _
        ByVal pChequeNo As Integer) As DataTable
        Dim sqlstr As String
        Dim rsBrMaster As DataTable
        Dim objBranchMaster As dBranchMaster
        Dim objClikHelp As String
        Dim lgCityCode As Short
        Dim blnIsServiceBranch As Boolean
        Try
            objBranchMaster = New dBranchMaster
            rsBrMaster = objBranchMaster.GetRecord(iBranchId, Nothing)
            If rsBrMaster.Rows.Count > 0 Then
                ' A null CityCode becomes 0, which then matches only clearing branches stored with
                ' city code 0.
                lgCityCode = IIf(IsDBNull(rsBrMaster.Rows(0).Item("CityCode")), 0, rsBrMaster.Rows(0).Item("CityCode"))
            End If
            If IIf(IsDBNull(rsBrMaster.Rows(0).Item("BrType")), 0, rsBrMaster.Rows(0).Item("BrType")) = BranchTypeEnum.Service_Branch Then
                blnIsServiceBranch = True
            Else
                blnIsServiceBranch = False

            End If
            rsBrMaster = Nothing
            sqlstr = " where a.acno=ct.acno and " & GetIsNullForSQL() & "(ct.status,0)=2 " & _
                     "and ct.authorised=1 and ct.locktrn=0 " & _
                     "and ct.returnindicator=0 and ct.clgtype=" & iClgTp & " and ct.trndate='" & GetDateStringForSQL(vrClgDate, False) & "' " & _
                     "and ct.lotno>0"
            ' A service branch sees rows from every branch, so the branchcode filter is added only
            ' for ordinary branches.
            If blnIsServiceBranch = False Then
                sqlstr = sqlstr & " and ct.branchcode=" & iBranchId
            End If
            ' The bank and cheque-number filters are added only for values above zero, so passing
            ' 0 means any bank or any cheque.
            If lgClgBank > 0 Then
                sqlstr = sqlstr & " and ct.bankcode=" & lgClgBank
            End If
            If pChequeNo > 0 Then
                sqlstr = sqlstr & " and ct.chequenumber=" & pChequeNo
            End If
            objClikHelp = "select ct.auto,ct.acno,a.name,ct.particulars,ct.amount,ct.chequenumber,ct.chequedate,cbr.name as cbrnm,ct.branchcode" & _
                          " from clearingtransactions ct,accounts a,clearingbranches cbr"
            objClikHelp = objClikHelp & sqlstr & " and cbr.code=ct.clgbranch and cbr.bankcode=ct.bankcode and cbr.citycode=" & lgCityCode
            objClikHelp = objClikHelp & " and " & GetIsNullForSQL() & "(ct.CTSAuto,0) = 0 "
            objClikHelp = objClikHelp & " order by ct.auto"
            Return OpenDataTable(objClikHelp, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturn", gModuleName, True)
        Finally
            objBranchMaster = Nothing
            rsBrMaster = Nothing
        End Try
    End Function

End Class
