' Acts as the branch data layer on top of DataCommon. Each public method builds one SQL string and
' hands it to OpenDataTable, ExecuteScalar or ExecuteQuery from the base class, then returns the
' table, single value or flag. No state is kept between calls apart from the two constants, so
' most methods can be called in any order. InsertUpdateRecord is the exception: it relies on
' GetNextCode to number new branches before saving them, then seeds that branch's product
' parameters and ledger rows. Option Strict Off lets scalar results and row values be assigned
' straight to enums, Shorts and Bytes, and lets Object parameters be compared with strings.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Reads and writes BranchMaster and the per-branch rows tied to it, building every query as
''' text. Numbers go in as they are, while names, cities and currency codes are upper-cased with
''' single quotes doubled before quoting. Where Oracle and SQL Server syntax differ, DBType
''' chooses the text. Every method passes any exception to LANVOVEXError with its own name and
''' throws what comes back.
''' </summary>
Public Class dBranchMaster
    Inherits DataCommon

    ''' <summary>
    ''' This module name is handed to LANVOVEXError in every Catch below.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchMaster"
    ''' <summary>
    ''' Used both as the table name given to OpenDataTable and as the table whose select list
    ''' GetSelectQuery builds.
    ''' </summary>
    Private Const TableName As String = "BranchMaster"

    'for branch new
    Public Function GetRecordNew(ByVal BranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim sSql As String
            ' Any sQuery other than Nothing is run verbatim, so the caller owns its correctness.
            If IsNothing(sQuery) Then
                sSql = GetSelectQuery(TableName) & " where code = " & BranchCode
            Else
                sSql = sQuery
            End If
            GetRecordNew = OpenDataTable(sSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordNew", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' BranchCode is ByRef but never changed here. A code of 0 returns every branch, any other code
    ''' filters on code, and a supplied sQuery overrides both.
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Zero is the only value that drops the filter; a code with no branch simply
                ' yields an empty table.
                If BranchCode = 0 Then
                    sSql = GetSelectQuery(TableName)
                Else
                    sSql = GetSelectQuery(TableName) & " where code = " & BranchCode
                End If

            Else
                sSql = sQuery
            End If
            GetRecord = OpenDataTable(sSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Gives each newly added row whose Code is 0 or blank a fresh code, then saves the whole table
    ''' with UpdateDataTable. If the save succeeds and the last row was an added one, it seeds
    ''' product parameters and ledger rows for that branch code. Added rows with a nonzero Code keep
    ''' it, and rows in any other state are saved as they are.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            Dim intCount As Short
            Dim mBranchCode As Integer = 0
            Dim mLastNewCode As Integer = 0

            For intCount = 0 To (CInt(rs.Rows.Count) - 1)
                If rs.Rows.Item(intCount).RowState = DataRowState.Added Then
                    ' Val turns a blank or non-numeric Code into 0, so such rows are treated as
                    ' needing a generated code.
                    If Val(rs.Rows(intCount)("Code").ToString) = 0 Then
                        ' GetNextCode reads the stored maximum, which does not yet include rows
                        ' numbered in this loop, so two new rows would get the same value; the
                        ' guard on the next line bumps the later one. Example: a stored max of
                        ' 1005 gives 1006 on both calls, so the first row keeps 1006 and the
                        ' second becomes 1007.
                        mBranchCode = GetNextCode()
                        If mBranchCode <= mLastNewCode Then mBranchCode = mLastNewCode + 1
                        mLastNewCode = mBranchCode
                        rs.Rows(intCount)("Code") = mBranchCode
                    Else
                        mBranchCode = Val(rs.Rows(intCount)("Code").ToString)
                    End If
                Else
                    ' mBranchCode is overwritten on every pass, so after the loop it reflects only
                    ' the last row: its code if that row was added, 0 otherwise. Only that one
                    ' branch is seeded below.
                    mBranchCode = 0
                End If
            Next

            ' Codes must be written into the rows before this save, since the seeding queries
            ' reuse the same number as the BranchCode of the new rows.
            InsertUpdateRecord = UpdateDataTable(rs, True)
            Dim acType As String
            ' Seeding runs only when the save reported success and the last row produced a code,
            ' so an update-only table never inserts parameter or ledger rows.
            If InsertUpdateRecord And mBranchCode <> 0 Then
                'As update data is successfully commit then insert the record in AccountTypeBranchParameter table 

                Select Case DBType
                    Case DataBaseTypeEnum.ORACLE
                        ' Inserts one AccountTypeBranchParameters row per account type whose
                        ' basetype is not 1. Each row gets fixed default limits, rates and flags,
                        ' and takes Code, StartingDate, EndingDate and CurrencyCode from
                        ' accounttype. The second insert gives the branch a branchglpl row for
                        ' every glpl account, with opening and closing balances of 0 and contra
                        ' account and nature copied.
                        acType = " Begin " & "INSERT INTO AccountTypeBranchParameters(BranchCode, Code, ProductCode, MinimumProductDay, ClearNetBalance, AgainstClearing, Roundoff, LastAccountNumber, TODoption, ClearingOption, WithdrawalPassing, CreditInterestRate, MinCreditInterestRate, MaxCreditInterestRate, CreditInterestRoundOff, MinInterestTopay, DebitInterestRate, MinDebitInterestRate, MaxDebitInterestRate, DebitInterestRoundOff, DebitInterestTocharge, MinDebitInterestTocharge, AgainstClgInterestRate, minAgainstClgRate, maxAgainstClgRate, AgainstClgInterestTocharge, MinAgainstClgInterestTocharge, PenalInterestRate, minPenalRate, maxPenalRate, PenalInterestTocharge, MinPenalInterestTocharge, InterestApplyDays, NextInterestDueDate, TaxRateOnInterestRate, TaxRateOnInterestAmount, AcountClosingCharges, MinimumBalance, ChargesAppliedDate, Int7Cumm, Live, ChargesType, FreeLeafs, ChargePerLeafs, ChargeMinBalance, NoofMonthForCharges, ChargesCutOffDate, InterestRatePattern, HolidayInterest, InterestAfterMaturity, NoOfPartWithdrawal, MinAmountWithdrawal, InMultipleOfAmount, MaxAmountPartWithdrawal, ReceiptNumber, ReceiptAlpha, PassbookCharges, GLAcForPBCharges, PBChargesAmt, CrCashTrnsLimit, CrOtherLimit, DrCashTrnsLimit, DrOtherLimit, TaxRateOnDrInterest, TDSRateOnCrInterest, FirstEntryCashAllowed, FirstEntryClgAllowed, FirstEntryTrfAllowed, MinFirstEntryCashAmt, MinFirstEntryClgAmt, MinFirstEntryTrfAmt, StartingDate, EndingDate, AllowIntOnPartMth, MaximumProductDay, IntroducerReqd,CurrencyCode) select " & mBranchCode & ", code, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 10, 1, 1, 10, 0, 50, 1, 0, 0, 0, 0, 50, 0, 0, 0, 0, 5, 0, 0, 30, null, 0, 0, 0, 0, null, 0, 1, 'N', 0, 0, 'N', 0, null, 0, 0, 0, 0, 100, 1, 99999, 0, '', 0, 0, 0, 99999, 99999, 99999, 99999, 0, 0, 1, 1, 1, 0, 0, 0, startingfromdate, endingdate, 0, 31,0,CurrencyCode from accounttype where basetype <> 1 ;" & _
                        "INSERT INTO branchglpl(branchcode, acno, openingbalance, closingbalance, contraacno, accountnature) select " & mBranchCode & ", acno, 0, 0, contraacno, accountnature from glpl;  end ;"
                    Case DataBaseTypeEnum.SQLSERVER
                        ' Same column list and defaults as the Oracle text; only the block wrapper
                        ' differs, so a change to one must be mirrored in the other.
                        acType = "INSERT INTO AccountTypeBranchParameters(BranchCode, Code, ProductCode, MinimumProductDay, ClearNetBalance, AgainstClearing, Roundoff, LastAccountNumber, TODoption, ClearingOption, WithdrawalPassing, CreditInterestRate, MinCreditInterestRate, MaxCreditInterestRate, CreditInterestRoundOff, MinInterestTopay, DebitInterestRate, MinDebitInterestRate, MaxDebitInterestRate, DebitInterestRoundOff, DebitInterestTocharge, MinDebitInterestTocharge, AgainstClgInterestRate, minAgainstClgRate, maxAgainstClgRate, AgainstClgInterestTocharge, MinAgainstClgInterestTocharge, PenalInterestRate, minPenalRate, maxPenalRate, PenalInterestTocharge, MinPenalInterestTocharge, InterestApplyDays, NextInterestDueDate, TaxRateOnInterestRate, TaxRateOnInterestAmount, AcountClosingCharges, MinimumBalance, ChargesAppliedDate, Int7Cumm, Live, ChargesType, FreeLeafs, ChargePerLeafs, ChargeMinBalance, NoofMonthForCharges, ChargesCutOffDate, InterestRatePattern, HolidayInterest, InterestAfterMaturity, NoOfPartWithdrawal, MinAmountWithdrawal, InMultipleOfAmount, MaxAmountPartWithdrawal, ReceiptNumber, ReceiptAlpha, PassbookCharges, GLAcForPBCharges, PBChargesAmt, CrCashTrnsLimit, CrOtherLimit, DrCashTrnsLimit, DrOtherLimit, TaxRateOnDrInterest, TDSRateOnCrInterest, FirstEntryCashAllowed, FirstEntryClgAllowed, FirstEntryTrfAllowed, MinFirstEntryCashAmt, MinFirstEntryClgAmt, MinFirstEntryTrfAmt, StartingDate, EndingDate, AllowIntOnPartMth, MaximumProductDay, IntroducerReqd,CurrencyCode) select " & mBranchCode & ", code, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 10, 1, 1, 10, 0, 50, 1, 0, 0, 0, 0, 50, 0, 0, 0, 0, 5, 0, 0, 30, null, 0, 0, 0, 0, null, 0, 1, 'N', 0, 0, 'N', 0, null, 0, 0, 0, 0, 100, 1, 99999, 0, '', 0, 0, 0, 99999, 99999, 99999, 99999, 0, 0, 1, 1, 1, 0, 0, 0, startingfromdate, endingdate, 0, 31,0,CurrencyCode from accounttype where basetype <> 1 ;" & _
                         "INSERT INTO branchglpl(branchcode, acno, openingbalance, closingbalance, contraacno, accountnature) select " & mBranchCode & ", acno, 0, 0, contraacno, accountnature from glpl; "
                End Select
                ExecuteQuery(acType, True, 180)
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the column list from intListOpt, then adds an exact, case-insensitive name filter
    ''' and, when pHoCode is 1, drops branch 9999. lngWhereClause records whether a where clause
    ''' already exists, so the second filter is joined with and instead of starting a new where.
    ''' Results are always ordered by code.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions, Optional ByVal Name As Object = "", Optional ByVal pHoCode As Integer = 0) As DataTable
        Dim sSql As String
        Dim lngWhereClause As Integer
        Try

            sSql = ""
            If intListOpt = EnumClass.myListOptions.Code_Branch_Name Then
                sSql = "select code, name from BranchMaster "

            ElseIf intListOpt = EnumClass.myListOptions.Code_Only Then
                sSql = "select code from BranchMaster "

            ElseIf intListOpt = EnumClass.myListOptions.AllFields Then
                sSql = GetSelectQuery(TableName)

            End If

            ' Name is an Object, so Nothing and an empty string both mean no name filter; the
            ' comparison with "" is late-bound under Option Strict Off.
            If Not IsNothing(Name) Then
                If Name <> "" Then
                    ' Example: the name St. Mary's becomes UPPER(name) = 'ST. MARY''S', which
                    ' matches any casing of the stored name.
                    sSql = sSql & " where UPPER(name) = '" & CStr(Name).ToUpper.Replace("'", "''") & "'"
                    lngWhereClause = 1
                End If
            End If
            ' Example: an empty Name with pHoCode 1 gives select code, name from BranchMaster
            ' where Code <> 9999  order by code.
            If pHoCode = 1 Then
                If lngWhereClause = 1 Then
                    sSql = sSql & " and Code <> 9999 "
                Else
                    sSql = sSql & " where Code <> 9999 "
                End If

            End If
            sSql = sSql & " order by code"
            GetList = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Offers the same column choices as GetList but has no name filter. When mIsForExportRep is
    ''' set, only branches whose corebankingstatus is 1 are returned.
    ''' </summary>
    Public Function GetListForExport(ByRef intListOpt As EnumClass.myListOptions, Optional ByVal mIsForExportRep As Boolean = False) As DataTable
        Dim sSql As String
        Try

            sSql = ""
            If intListOpt = EnumClass.myListOptions.Code_Branch_Name Then
                sSql = "select code, name from BranchMaster "
            ElseIf intListOpt = EnumClass.myListOptions.Code_Only Then
                sSql = "select code from BranchMaster "
            ElseIf intListOpt = EnumClass.myListOptions.AllFields Then
                sSql = GetSelectQuery(TableName)
            End If
            If mIsForExportRep Then
                ' The null-substituting function wraps corebankingstatus, so a null status reads
                ' as 0 and that branch is left out of the export list.
                sSql = sSql & " where " & GetIsNullForSQL() & "(corebankingstatus,0) = 1 "
            End If
            sSql = sSql & " order by code"
            GetListForExport = OpenDataTable(sSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForExport", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same name filter as GetList, but AllFields here is a plain select * rather than
    ''' GetSelectQuery.
    ''' </summary>
    Public Function GetLastBranch(ByRef intListOpt As EnumClass.myListOptions, Optional ByVal Name As Object = "") As DataTable
        Dim sSql As String
        Try

            sSql = ""
            If intListOpt = EnumClass.myListOptions.Code_Branch_Name Then
                sSql = "select code, name from BranchMaster"

            ElseIf intListOpt = EnumClass.myListOptions.Code_Only Then
                sSql = "select code from BranchMaster"

            ElseIf intListOpt = EnumClass.myListOptions.AllFields Then
                sSql = "select * from BranchMaster"

            End If

            If Not IsNothing(Name) Then
                If Name <> "" Then
                    sSql = sSql & " where UPPER(name) = '" & CStr(Name).ToUpper.Replace("'", "''") & "'"
                End If
            End If
            ' Descending order puts the highest code first, so row 0 is the highest-numbered
            ' branch matching the filter.
            sSql = sSql & " order by code desc"
            GetLastBranch = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLastBranch", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Proposes the next branch code from codes up to 2000 only, so higher codes such as 9999 do
    ''' not move it. Example: codes 1001, 1004 and 9999 give 1005. With no code at or below 2000 the
    ''' max is null and 1001 is returned.
    ''' </summary>
    Function GetNextCode() As Integer

        Dim dt As New DataTable
        Try
            dt = OpenDataTable("select max(Code)+ 1 as NewValue from BranchMaster where code <= 2000", "", True)
            If dt.Rows.Count > 0 Then
                ' The DBNull test must come before CInt, because CInt of DBNull raises an error.
                GetNextCode = CInt(IIf(IsDBNull(dt.Rows(0).Item(0)), 1001, dt.Rows(0).Item(0)))
                Exit Function
            Else
                ' Reached only if the query returns no rows. An aggregate without group by returns
                ' one row even on an empty table, so the DBNull branch above is the usual
                ' fallback.
                GetNextCode = 1001
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetNextCode", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' A non-blank city wins and the branch range is then ignored. The city is trimmed and compared
    ''' upper-cased, with single quotes doubled.
    ''' </summary>
    Public Function GetListByOptions(ByVal strCityName As String, ByVal lngFromBranch As Integer, ByVal lngToBranch As Integer) As DataTable
        Dim sSql As String

        Try
            If strCityName <> "" Then
                sSql = "select code,name from BranchMaster where UPPER(city)='" & Trim(strCityName).ToUpper.Replace("'", "''") & "'"
            Else
                ' The range is inclusive at both ends: 100 and 105 return codes 100 through 105. A
                ' reversed pair such as 105 and 100 returns nothing.
                sSql = "select code,name from BranchMaster where code between " & lngFromBranch & " and " & lngToBranch
            End If

            GetListByOptions = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListByOptions", gModuleName, True)
        End Try

    End Function

    Public Function GetDistinctCityList() As DataTable

        Try
            ' Cities that differ only in letter case collapse into one upper-cased entry, and the
            ' list is sorted on that upper-cased value.
            GetDistinctCityList = OpenDataTable("select distinct(UPPER(city)) from branchmaster order by UPPER(city)", TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetDistinctCityList", gModuleName, True)
        End Try

    End Function

    Public Function GetAlphaCodes() As DataTable
        Dim sSql As String

        Try
            sSql = "select AlphaCode from BranchMaster order by AlphaCode"
            GetAlphaCodes = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetAlphaCodes", gModuleName, True)
        End Try

    End Function

    Public Function GetBranchesNotCompletedDayEnd() As DataTable

        Try
            ' Returns branches in core banking that may run day end but still have systemlock 0,
            ' limited to brtype 5, 6, 7 and 9. ISAllBranchDayendComplete counts with the same
            ' filter, so the two must change together.
            GetBranchesNotCompletedDayEnd = OpenDataTable("select code, name, brtype from BranchMaster where corebankingstatus = 1 and canexecutedayend = 1 and systemlock = 0  and brtype in (5,6,7,9) order by code", TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchesNotCompletedDayEnd", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' blnAllFld picks select * instead of just code and name. No order by is applied, so row order
    ''' is left to the database.
    ''' </summary>
    Public Function GetBranchListByCityCode(ByVal intCityCode As Short, Optional ByVal blnAllFld As Boolean = False) As DataTable
        Dim sSql As String

        Try
            If Not blnAllFld Then
                sSql = "select code,name from branchmaster where citycode=" & intCityCode
            Else
                sSql = "select * from branchmaster where citycode=" & intCityCode
            End If

            GetBranchListByCityCode = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchListByCityCode", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' pCityCode narrows the match only when positive. checkSelfBrClgCodeExists uses the same rule,
    ''' so both agree on what counts as the same clearing code.
    ''' </summary>
    Public Function GetRecordBySelfBranchCode(ByVal intSelfBrCode As Short, Optional ByVal pCityCode As Integer = 0) As DataTable
        Dim sSql As String

        Try
            If pCityCode > 0 Then
                sSql = GetSelectQuery("branchmaster") & " where selfbranchclg=" & intSelfBrCode & " and citycode=" & pCityCode
            Else
                sSql = GetSelectQuery("branchmaster") & " where selfbranchclg=" & intSelfBrCode
            End If

            GetRecordBySelfBranchCode = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordBySelfBranchCode", gModuleName, True)
        End Try

    End Function

    Public Function GetRangeOfRecords(ByVal pStartBr As Integer, ByVal pEndBr As Integer) As DataTable
        Dim sSql As String

        Try
            ' Only when both bounds are 0 is every branch returned, in code order. Any other pair
            ' is an inclusive range with no ordering, so 0 and 50 returns codes 0 to 50.
            If pStartBr = 0 AndAlso pEndBr = 0 Then
                sSql = GetSelectQuery(TableName) & " order by code "
            Else
                sSql = GetSelectQuery(TableName) & " where code between  " & pStartBr & " and  " & pEndBr
            End If

            GetRangeOfRecords = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRangeOfRecords", gModuleName, True)
        End Try

    End Function

    Public Function GetListForBills() As DataTable


        Try

            GetListForBills = OpenDataTable("select code, name from branchmaster order by code", TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForBills", gModuleName, True)
        End Try

    End Function

    Public Function GetListForBankDiary(ByVal pBrCode As Integer) As DataTable
        Dim sSql As String
        Try

            sSql = "select code, name as Descr from branchmaster "
            ' 9999 stands for all branches here, so no filter is added. Any other value filters on
            ' that code, even if no branch has it.
            If pBrCode <> 9999 Then
                sSql = sSql & " Where code = " & pBrCode & " "
            End If
            sSql = sSql & " order by code"
            GetListForBankDiary = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForBankDiary", gModuleName, True)
        End Try

    End Function

    Public Function GetListForBranchesInCoreBanking() As DataTable


        Try

            GetListForBranchesInCoreBanking = OpenDataTable("select code from BranchMaster where corebankingstatus = 1 ", TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForBranchesInCoreBanking", gModuleName, True)
        End Try

    End Function

    Public Function GetBranchCityCode(ByVal pBranchId As Integer) As Short

        Try
            ' A null CityCode becomes 0 before CShort narrows the value.
            GetBranchCityCode = CShort(ExecuteScalar("Select " & GetIsNullForSQL() & "(CityCode,0) From BranchMaster Where Code=" & pBranchId, True))
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchCityCode", gModuleName, True)
        End Try

    End Function

    ' Returns branch status, whether branch is designated HO or not, branch WAN connectivity

    Public Function GetBranchConnectionStatus(ByVal pBranchId As Integer, ByRef pBranchStatus As EnumClass.BranchStatusEnum, ByRef pWanStatus As EnumClass.WanConnectionEnum, ByRef pAllowPostingAtHO As EnumClass.PostingStatusEnum, ByRef pAllowPostingAtBranch As EnumClass.PostingStatusEnum) As Boolean
        Dim sSql As String
        Dim dt As DataTable
        Try
            sSql = ""
            ' Each text maps nulls in all four flags to 0, using the null function of the current
            ' database.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sSql = "Select IsNull(HODesignatedStatus,0), IsNull(WANConnected,0), isnull(allowpostingatho,0), isnull(allowpostingatbranch,0) From BranchMaster Where Code = " & pBranchId
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                sSql = "Select NVL(HODesignatedStatus,0), NVL(WANConnected,0), NVL(allowpostingatho,0), NVL(allowpostingatbranch,0)  From BranchMaster Where Code = " & pBranchId
            End If
            dt = OpenDataTable(sSql, TableName, True)

            ' All outputs are reset to their defaults before the row check. If the branch is
            ' missing, the caller still gets defined values and a False result.
            pBranchStatus = EnumClass.BranchStatusEnum.Normal_Branch
            pWanStatus = EnumClass.WanConnectionEnum.No_Wan_Connection
            pAllowPostingAtHO = EnumClass.PostingStatusEnum.No_Posting
            pAllowPostingAtBranch = EnumClass.PostingStatusEnum.No_Posting

            GetBranchConnectionStatus = False
            If dt.Rows.Count > 0 Then
                ' With Option Strict Off the column values go straight into the enum outputs. The
                ' first column, HODesignatedStatus, feeds pBranchStatus.
                pBranchStatus = dt.Rows(0).Item(0)
                pWanStatus = dt.Rows(0).Item(1)
                pAllowPostingAtHO = dt.Rows(0).Item(2)
                pAllowPostingAtBranch = dt.Rows(0).Item(3)
                GetBranchConnectionStatus = True
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchConnectionStatus", gModuleName, True)
        Finally
            dt = Nothing
        End Try

    End Function


    'to get branches (subsids) according to nodal branch cities - Added on 10-july-97 for bills collection purpose

    Public Function GetBranchListByNodalBranchCities(ByVal pNodalBranch As Integer) As DataTable
        Dim sSql As String

        Try

            ' Lists branches in every city whose NodalBranchCode is pNodalBranch, through the
            ' CityCode join. The third column is the city code and carries no alias.
            sSql = "Select B.Code,B.Name,C.Code From BranchMaster B,Cities C Where C.NodalBranchCode=" & pNodalBranch & " And B.CityCode=C.Code Order By B.Code"
            GetBranchListByNodalBranchCities = OpenDataTable(sSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchListByNodalBranchCities", gModuleName, True)
        End Try
    End Function

    ' Returns TRUE if the branch code exists in the branchmaster table. FALSE otherwise. 
    Public Function checkSelfBrClgCodeExists(ByVal pSelfBrClgCode As Short, Optional ByVal pCityCode As Integer = 0) As Boolean
        Dim sSql As String
        Dim rsCode As Short
        rsCode = 0

        Try
            If pCityCode > 0 Then
                ' Counts the matches rather than reading a row, so several branches sharing the
                ' code still give True.
                rsCode = CShort(ExecuteScalar("select count(*) from BranchMaster where selfbranchclg=" & pSelfBrClgCode & " and citycode=" & pCityCode, True))
            Else
                rsCode = CShort(ExecuteScalar("select count(*) from BranchMaster where selfbranchclg=" & pSelfBrClgCode, True))
            End If

            If rsCode > 0 Then
                checkSelfBrClgCodeExists = True
            Else
                checkSelfBrClgCodeExists = False
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "checkSelfBrClgCodeExists", gModuleName, True)
        End Try
    End Function

    'This function is to get list with code , name of all branches of selected city from this city to that city

    Public Function GetBranchListByFrom_ToCityCode(ByVal pFromCityCode As Short, ByVal pToCityCode As Short) As DataTable
        '        'INPUT    : City codes from which to which needs to display branches
        '        'OUTPUT   : Branchlist form the table BranchMaster for the given city codes
        Try
            ' The city range is inclusive: codes 3 to 5 list the branches in cities 3, 4 and 5.
            GetBranchListByFrom_ToCityCode = OpenDataTable("select code,name from BranchMaster where citycode between " & pFromCityCode & " and " & pToCityCode & " order by code", TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchListByFrom_ToCityCode", gModuleName, True)
        End Try

    End Function

    Public Function GetBranchesCompletedDayEnd() As DataTable

        Try
            ' Uses the same filter as GetBranchesNotCompletedDayEnd, but with systemlock 1 and
            ' with brtype 10 added to the set.
            GetBranchesCompletedDayEnd = OpenDataTable("select code, name, brtype from BranchMaster where corebankingstatus = 1 and canexecutedayend = 1 and systemlock = 1 and brtype in (5,6,7,9,10) order by code", TableName, True)
            Exit Function
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchesCompletedDayEnd", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Expects pBrList to end each code with a pipe, because the loop stops one element short of
    ''' the last and the text after the final pipe is never used. Example: 101|105| splits into 101,
    ''' 105 and an empty piece and yields where code in (101,105). With no codes, no update runs and
    ''' True is still returned.
    ''' </summary>
    Public Function Mark_UnMarkSystemLock(ByVal pSystemLock As Short, ByVal pBrList As String) As Boolean
        'To Mark & Unmark System Lock when File Reorganization work takes place
        Dim i As Integer
        Dim strBrcode As String
        Dim strSql As String
        Dim lngSplitArray As Object
        Dim intNoofRecdEffected As Integer

        Try
            '        'INPUT    : p_systemlock = systemlock flag( if lock then 1 )
            strBrcode = ""
            'Split the string to get the branch list
            lngSplitArray = Split(pBrList, "|")
            '        'My branches are pipe (|) seperated....
            For i = 0 To (UBound(lngSplitArray) - 1)
                ' Val turns any non-numeric piece into 0, so such a piece adds code 0 to the list.
                strBrcode = strBrcode & Val(lngSplitArray(i))
                ' The comma goes after every code except the last one used, which sits at UBound -
                ' 1.
                If i <> UBound(lngSplitArray) - 1 Then
                    strBrcode = strBrcode & ","
                End If
            Next
            If strBrcode <> "" Then
                strSql = "update BranchMaster set systemlock=" & pSystemLock & " where code in (" & strBrcode & ")"
                intNoofRecdEffected = ExecuteQuery(strSql, True, 180)
            End If
            Mark_UnMarkSystemLock = True

        Catch excp As Exception
            Throw LANVOVEXError(excp, "Mark_UnMarkSystemLock", gModuleName, True)
        End Try
    End Function

    Public Function GetBranchBaseCurrency(ByVal pBranchCode As Integer) As String
        Dim strbasecurrency As String = ""
        Try
            strbasecurrency = ExecuteScalar("select " & GetIsNullForSQL() & "(currencycode,'') from BranchMaster where code=" & pBranchCode, True)
            Return strbasecurrency
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchBaseCurrency", gModuleName, True)
        Finally

        End Try
    End Function

    Public Function GetBranchListForForex() As DataTable
        Dim strsql As String
        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Both texts return one row per branch with fixed placeholder values for subcode,
                ' flags and user ids, plus today's date as dd/MM/yyyy text. The SQL Server text
                ' also selects code a second time after branchgrade, so the two results differ by
                ' one column.
                strsql = "select code, '000' as subcode, name, address1, address2, address3, city, phone1, fax, email, alphacode, branchgrade,1 as ActiveFlag, 0 as terminalid, 1 as authoind, 1 as supuserid, to_char(sysdate,'dd/MM/yyyy') as suprundate, 1 as opruserid, to_char(sysdate,'dd/MM/yyyy') as oprrundate, currencycode from BranchMaster order by code"
            Else
                ' Style 103 of convert gives the same dd/mm/yyyy text as the Oracle to_char
                ' format.
                strsql = "select code, '000' as subcode, name, address1, address2, address3, city, phone1, fax, email, alphacode, branchgrade, code, 1 as ActiveFlag, 0 as terminalid, 1 as authoind, 1 as supuserid, convert(char(10),getdate(),103) as suprundate, 1 as opruserid, convert(char(10),getdate(),103) as oprrundate, currencycode from BranchMaster order by code"
            End If
            GetBranchListForForex = OpenDataTable(strsql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchListForForex", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This overload takes an Int64. In service-branch mode, when getBankNature returns 11 and
    ''' pIsForSerBr is set, it matches on servicebranchcode instead of the city link. It names the
    ''' third column Nodal in both modes. A call with a single Integer argument binds to the Integer
    ''' overload above, which has no service-branch mode.
    ''' </summary>
    Public Function GetBranchListByNodalBranchCities(ByVal pNodalBranch As Int64, Optional ByVal pIsForSerBr As Boolean = False) As DataTable
        '############for service branch##################
        Dim sSql As String
        Try
            If getBankNature() = 11 And pIsForSerBr Then
                ' For an ordinary branch code the branch itself is listed along with the branches
                ' it serves. For 9999, only branches whose servicebranchcode is 9999 come back.
                If pNodalBranch <> 9999 Then
                    sSql = "Select B.Code,B.Name,b.citycode as Nodal From BranchMaster b where (servicebranchcode = " & pNodalBranch & " or code = " & pNodalBranch & ") Order By B.Code "
                Else
                    sSql = "Select B.Code,B.Name,b.citycode as Nodal From BranchMaster b where (servicebranchcode = " & pNodalBranch & ") Order By B.Code "
                End If
            Else
                sSql = "Select B.Code,B.Name,C.Code as Nodal From BranchMaster B,Cities C Where C.NodalBranchCode=" & pNodalBranch & " And B.CityCode=C.Code Order By B.Code"
            End If
            GetBranchListByNodalBranchCities = OpenDataTable(sSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchListByNodalBranchCities", gModuleName, True)
        End Try
    End Function
    Public Function getBranchListForDataGeneration(ByVal bytClgType As Byte, ByVal dtClgDate As Date) As DataTable
        Dim sSql As String
        Try
            ' Lists branches with BranchWiseCheques rows for the given clearing type and date that
            ' were sent to and received by the branch, with Status 1 (a null Status reads as 0).
            ' There is no distinct, so a branch appears once per matching cheque row.
            sSql = "select b.Code,b.Name from BranchWiseCheques bw inner join BranchMaster b on bw.BranchCode=b.code WHERE ClgType=" & bytClgType & " AND ClgDate='" & GetDateStringForSQL(dtClgDate, False) & "' AND SendToBranch=1 AND " & GetIsNullForSQL() & "(Status,0)=1 AND RecdByBranch=1"
            getBranchListForDataGeneration = OpenDataTable(sSql, "", True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "getBranchListForDataGeneration", gModuleName, True)
        End Try
    End Function

    Public Function GetBrList(ByVal pBranchCode As Int64) As DataTable
        Try
            Dim sSql As String
            ' 9999 returns all branches in code order; any other code filters on that code alone.
            If pBranchCode = 9999 Then
                sSql = "select code,Name  from BranchMaster order by code "
            Else
                sSql = "select code,Name  from BranchMaster  where code =  " & pBranchCode & ""
            End If
            GetBrList = OpenDataTable(sSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBrList", gModuleName, True)
        End Try
    End Function

    Public Function GetBranchGrade(ByVal BranchCode As Integer) As Integer

        Try
            Dim mQuery As String
            Dim mbrCode As Object
            mQuery = String.Format("SELECT BranchGrade FROM BranchMaster WHERE Code={0}", BranchCode)
            mbrCode = ExecuteScalar(mQuery, True)
            ' A null BranchGrade comes back as DBNull and is turned into 0; any other value goes
            ' through CInt.
            If IsDBNull(mbrCode) Then
                GetBranchGrade = 0
            Else
                GetBranchGrade = CInt(mbrCode)
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchGrade", gModuleName, True)
        End Try

    End Function

    ' This function retrieves teller limit and (teller balance +balance at banks) for each currency of given branches (if any specified) 
    Public Function GetBranchCurrencyWiseTellerBalances(ByVal BranchCode As Integer, ByVal Indicator As Integer, ByVal CurrencyCode As String) As DataTable
        '     'INPUT         : BranchCode     :-> Branchcode For Tellerbalances Display
        '     '                IndicatorOption
        '     '                -> 0 OR 1 Means All Branch
        '     '                -> 2 Means Within Limit
        '     '                -> 3 Means Less Than Min Limit
        '     '                -> 4 Means Greater Than Max Limit

        '     'OUTPUT        : DataTable  With All Requires Update/Fill.(To show the flag)
        Dim rstemp As DataTable
        Dim rows As DataRow
        Dim sSql As New System.Text.StringBuilder
        Try
            'Used Brwiseglpl.Closingbalance Instead Of CurrWiseGLBal Cur.. Closing Balance (Brwiseglpl.AcNo Has Teller Ac and Currwiseglba.AcNo Has only HO ACs so no need to care of this table)
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSql.Append(" SELECT A.Name as AcName,d.acno,d.BranchCode,e.Name,c.CurrencyCode, b.MinTellerLimit,b.MaxTellerLimit,d.ClosingBalance, ")
                ' TellerBalanceGL sums BranchGLPL closing balances of teller GL accounts for this
                ' branch and currency. Only cashiers who are authorised, not disabled, with
                ' Indicator other than 99 and 9 and with a currency set are counted.
                sSql.Append(" NVL((SELECT SUM(g.ClosingBalance) FROM BranchGLPL g, Accounts A WHERE G.AcNo=A.Acno ")
                sSql.Append(" And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode ")
                sSql.Append(" And G.AcNo in (Select ca.TellerGLAcNo from CashierAccounts CA, Users U where ")
                sSql.Append(" CA.CashierId = u.Code And Nvl(u.authorised, 0) = 1 And u.Indicator <> 99 ")
                sSql.Append(" AND u.Indicator <> 9 AND Nvl(u.Disabled,0)=0 AND Nvl(ca.TellerGLAcNo,0) > 0  ")
                ' Oracle stores an empty string as null, so IS NOT NULL here matches the SQL
                ' Server test ISNULL(ca.CurrencyCode,'') <> ''.
                sSql.Append(" AND ca.CurrencyCode IS NOT NULL) ")
                sSql.Append(" And G.AcNo not in (Select Nvl(GLAccountNumber,0) from AccountType)),0) As TellerBalanceGL, ")
                ' TellerBalanceCA applies the same cashier filter but sums ClearBalance from
                ' AccountMaster instead of BranchGLPL.
                sSql.Append(" Nvl((SELECT SUM(g.ClearBalance) FROM AccountMaster G, Accounts A WHERE G.AcNo=A.Acno ")
                sSql.Append(" And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode ")
                sSql.Append(" And G.AcNo in (Select ca.TellerGLAcNo from CashierAccounts CA, Users U where ")
                sSql.Append(" CA.CashierId = u.Code And Nvl(u.authorised, 0) = 1 And u.Indicator <> 99 ")
                sSql.Append(" AND u.Indicator <> 9 AND Nvl(u.Disabled,0)=0 AND Nvl(ca.TellerGLAcNo,0) > 0 ")
                sSql.Append(" AND ca.CurrencyCode IS NOT NULL) ")
                sSql.Append(" And G.AcNo not in (Select Nvl(GLAccountNumber,0) from AccountType)),0) As TellerBalanceCA, ")
                ' BalanceAtBanks sums closing balances of the branch's GroupBalanceAccounts
                ' entries with ApplyBy 'C'. GetBranchCurrencyWiseBalancesForGroupAccounts lists
                ' those same accounts one by one.
                sSql.Append(" Nvl((SELECT SUM(g.ClosingBalance) FROM BranchGLPL G, Accounts A,GroupBalanceAccounts GB ")
                sSql.Append(" WHERE G.AcNo=A.Acno and GB.AcNo=A.AcNo and GB.BranchCode=G.BranchCode ")
                sSql.Append(" And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode and GB.ApplyBy='C' ")
                sSql.Append(" And G.AcNo not in (Select Nvl(GLAccountNumber,0) from AccountType)),0) As BalanceAtBanks ")
                sSql.Append(" FROM CurrWiseBranchDtl b,AccountType c,BranchGLPL d,BranchMaster e, Accounts A  ")
                sSql.Append(" WHERE b.currencycode = c.CurrencyCode And b.BranchCode = d.BranchCode ")
                sSql.Append(" AND c.GLAccountNumber=d.AcNo and d.acno=a.acno ")
                sSql.Append(" And c.Code=1 and b.branchcode=e.code ")
                ' A BranchCode of 0 or less keeps every branch.
                If BranchCode > 0 Then
                    sSql.Append(" AND d.BranchCode=" & BranchCode)
                End If
                ' A blank or Nothing CurrencyCode keeps every currency; otherwise the code is
                ' trimmed, upper-cased and quote-doubled.
                If Not CurrencyCode Is Nothing AndAlso CurrencyCode.Trim.Length > 0 Then
                    sSql.Append(" AND c.CurrencyCode='" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "'")
                End If
                sSql.Append(" ORDER BY d.BranchCode,c.CurrencyCode ")
            Else
                sSql.Append(" SELECT A.Name as AcName,d.acno,d.BranchCode,e.Name,c.CurrencyCode, ")
                sSql.Append(" b.MinTellerLimit,b.MaxTellerLimit,d.ClosingBalance ")
                sSql.Append(",TellerBalanceGL=isnull((SELECT SUM(g.ClosingBalance)  ")
                sSql.Append(" FROM BranchGLPL g, Accounts A WHERE G.AcNo=A.Acno  ")
                sSql.Append(" And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode ")
                sSql.Append(" And G.AcNo in (Select ca.TellerGLAcNo from CashierAccounts CA, Users U where ")
                sSql.Append(" CA.CashierId=u.Code  and ISNULL(u.authorised,0)=1 AND u.Indicator<>99   ")
                sSql.Append(" AND u.Indicator <> 9 AND ISNULL(u.Disabled,0)=0 AND ISNULL(ca.TellerGLAcNo,0) > 0  ")
                sSql.Append(" AND ISNULL(ca.CurrencyCode,'') <> '') ")
                sSql.Append(" And G.AcNo not in (Select isnull(GLAccountNumber,0) from AccountType)),0) ")
                sSql.Append(",TellerBalanceCA=isnull((SELECT SUM(g.ClearBalance)  ")
                sSql.Append(" FROM AccountMaster G, Accounts A WHERE G.AcNo=A.Acno  ")
                sSql.Append(" And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode ")
                sSql.Append(" And G.AcNo in (Select ca.TellerGLAcNo from CashierAccounts CA, Users U where ")
                sSql.Append(" CA.CashierId=u.Code  and ISNULL(u.authorised,0)=1 AND u.Indicator<>99   ")
                sSql.Append(" AND u.Indicator <> 9 AND ISNULL(u.Disabled,0)=0 AND ISNULL(ca.TellerGLAcNo,0) > 0  ")
                sSql.Append(" AND ISNULL(ca.CurrencyCode,'') <> '') ")
                sSql.Append(" And G.AcNo not in (Select isnull(GLAccountNumber,0) from AccountType)),0) ")
                sSql.Append(" ,BalanceAtBanks=isnull((SELECT SUM(g.ClosingBalance)")
                sSql.Append(" FROM BranchGLPL G, Accounts A,GroupBalanceAccounts GB WHERE G.AcNo=A.Acno and GB.AcNo=A.AcNo and GB.BranchCode=G.BranchCode")
                sSql.Append(" And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode and GB.ApplyBy='C'")
                sSql.Append(" And G.AcNo not in (Select isnull(GLAccountNumber,0) from AccountType)),0)")
                sSql.Append(" FROM CurrWiseBranchDtl b,AccountType c,BranchGLPL d,BranchMaster e, Accounts A ")
                sSql.Append(" WHERE b.currencycode=c.CurrencyCode and b.BranchCode=d.BranchCode ")
                sSql.Append(" AND c.GLAccountNumber=d.AcNo and d.acno=a.acno ")
                sSql.Append(" And c.Code=1 ")
                sSql.Append(" and b.branchcode=e.code ")
                If BranchCode > 0 Then
                    sSql.Append(" AND d.BranchCode=" & BranchCode)
                End If
                If Not CurrencyCode Is Nothing AndAlso CurrencyCode.Trim.Length > 0 Then
                    sSql.Append(" AND c.CurrencyCode='" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "'")
                End If
                sSql.Append(" ORDER BY d.BranchCode,c.CurrencyCode ")
            End If

            rstemp = OpenDataTable(sSql.ToString, TableName, True)


            ' Out-of-range indicators fall back to 1, which, like 0, keeps every row.
            If Indicator < 0 Or Indicator > 4 Then
                Indicator = 1
            End If
            ' TotalBalance is added in memory, so it exists only in the returned table and not in
            ' the database.
            rstemp.Columns.Add(New DataColumn("TotalBalance", GetType(Decimal)))
            ' Example: ClosingBalance -500, TellerBalanceGL 200, TellerBalanceCA 100 and
            ' BalanceAtBanks 50 give 850. Only ClosingBalance is checked for DBNull, since the
            ' three sums are already wrapped to 0 in SQL.
            For Each rows In rstemp.Rows
                'Total balance is the absolute closing balance plus teller and bank balances
                rows.Item("TotalBalance") = _
                Math.Abs(IIf(IsDBNull(rows("ClosingBalance")), _
                0, rows("ClosingBalance"))) + rows("TellerBalanceGL") + rows("TellerBalanceCA") + rows("BalanceAtBanks")

                ' With limits 1000 and 5000, a total of 850 is dropped for indicators 2 and 4 and
                ' kept for 3. The limits are inclusive for indicator 2, so a total of exactly 1000
                ' stays.
                If Indicator = 2 Then
                    'Within Limit
                    If (rows("TotalBalance") < rows("MinTellerLimit")) _
                    Or (rows("TotalBalance") > rows("MaxTellerLimit")) Then
                        rows.Delete()
                    End If
                ElseIf Indicator = 3 Then
                    'Less Than Min Limit
                    If rows("TotalBalance") < rows("MinTellerLimit") Then
                    Else
                        rows.Delete()
                    End If
                ElseIf Indicator = 4 Then
                    'Greater Than Max Limit
                    If rows("TotalBalance") > rows("MaxTellerLimit") Then
                    Else
                        rows.Delete()
                    End If
                End If
            Next rows
            ' AcceptChanges commits the deletions, so the rows marked above drop out of the table
            ' handed back.
            rstemp.AcceptChanges()
            GetBranchCurrencyWiseTellerBalances = rstemp
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchCurrencyWiseTellerBalances", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function

    ' This function retrieves deposit balance for each base currency for given group accounts (if any specified) 
    Public Function GetBranchCurrencyWiseBalancesForGroupAccounts(ByVal BranchCode As Integer, ByVal CurrencyCode As String) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            ' Uses the same account set as the BalanceAtBanks column, but one row per account. A
            ' BranchCode of 0 or less and a blank currency each mean no filter.
            sSql.Append("Select A.AcNo, A.Name as AcName,g.ClosingBalance")
            sSql.Append(" FROM BranchGLPL G, Accounts A,GroupBalanceAccounts GB WHERE G.AcNo=A.Acno and GB.AcNo=A.AcNo and GB.BranchCode=G.BranchCode")
            sSql.Append(" and GB.ApplyBy='C'")
            sSql.Append(" And G.AcNo not in (Select " & GetIsNullForSQL() & "(GLAccountNumber,0) from AccountType)")
            If BranchCode > 0 Then
                sSql.Append(" AND G.BranchCode=" & BranchCode)
            End If
            If Not CurrencyCode Is Nothing AndAlso CurrencyCode.Trim.Length > 0 Then
                sSql.Append(" AND A.CurrencyCode='" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "'")
            End If
            sSql.Append(" ORDER BY G.BranchCode,A.CurrencyCode ")

            GetBranchCurrencyWiseBalancesForGroupAccounts = OpenDataTable(sSql.ToString, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchCurrencyWiseBalancesForGroupAccounts", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function

    Public Function GetPresentationDate(ByVal pBranchId As Integer) As Date
        Try
            ' CDate of a null ClgPresentationDate raises an error, which is rethrown through
            ' LANVOVEXError.
            GetPresentationDate = CDate(ExecuteScalar("Select ClgPresentationDate From BranchMaster Where Code=" & pBranchId, True))
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetPresentationDate", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The three ByRef outputs are written only when the branch row exists; otherwise they keep
    ''' whatever the caller passed in. Null columns arrive as 0, and Option Strict Off narrows them
    ''' to Byte and Decimal on assignment.
    ''' </summary>
    Public Function GetRecordForCashier(ByVal shtBranchid As Short, ByRef bytCashierWindowOption As Byte, ByRef bytBranchGrade As Byte, ByRef decTellerLimit As Decimal) As DataTable
        Try
            Dim rsTemp As DataTable
            rsTemp = OpenDataTable("select " & GetIsNullForSQL() & " (CashierWindowOption,0) as CashierWindowOption," & GetIsNullForSQL() & "(BranchGrade,0) as BranchGrade," & GetIsNullForSQL() & "(TellerLimit,0) as TellerLimit from BRANCHMASTER " & "where code= " & shtBranchid, TableName, True)
            If rsTemp.Rows.Count > 0 Then
                bytCashierWindowOption = rsTemp.Rows(0)("CashierWindowOption")
                bytBranchGrade = rsTemp.Rows(0)("BranchGrade")
                decTellerLimit = rsTemp.Rows(0)("TellerLimit")
            End If
            Exit Function
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordForCashier", gModuleName, True)
        Finally

        End Try

    End Function

    Public Function GetListByBrType(ByVal mBrType As Integer, ByVal mCitycode As Integer) As DataTable
        Dim sSql As String

        Try
            ' An mBrType of 0 means any branch type within the city.
            If mBrType = 0 Then
                sSql = "select code,name from BranchMaster where CityCode =" & mCitycode & " order by code "
            Else
                sSql = "select code,name from BranchMaster where brtype = " & mBrType & " and CityCode =" & mCitycode & "  order by code"
            End If

            GetListByBrType = OpenDataTable(sSql, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListByBrType", gModuleName, True)
        End Try

    End Function

    Public Function GetClearingview(ByVal branchCode As Integer) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            ' Two derived tables each list every branch with its sum of status-0 dailytransactions
            ' amounts: crdr 2 gives Outward and crdr 5 gives Inward. Putting crdr and status in
            ' the outer join condition keeps branches with no such rows, and their null sums
            ' become 0.
            sSql.Append(" select a.Code as BranchCode,a.name Branchname,a.Outward,b.inward,")
            ' At most one of Favouring and Against is nonzero. Outward 800 and Inward 300 give
            ' Favouring 500 and Against 0; Outward 300 and Inward 800 give Favouring 0 and Against
            ' 500.
            sSql.Append(" case when Outward >= Inward then Outward-inward else 0 end as Favouring ,")
            sSql.Append(" case when Outward < Inward then inward- Outward else 0 end as Against ")
            sSql.Append(" from (select b.Code,b.name, " & GetIsNullForSQL() & "(Sum(Amount),0)  as Outward ")
            sSql.Append(" from branchmaster b left outer join  dailytransactions d on d.branchcode = b.code  and crdr = 2  and status = 0 ")
            sSql.Append(" group by Code,Name) a,")
            sSql.Append(" (select b.Code,b.name, " & GetIsNullForSQL() & "(Sum(Amount),0)  as Inward")
            sSql.Append(" from branchmaster b left outer join  dailytransactions d on d.branchcode = b.code  and crdr = 5  and status = 0 ")
            ' Branch 9999 is never listed, and passing 9999 as branchCode returns all the other
            ' branches.
            sSql.Append(" group by Code,Name) b where a.code = b.code and a.code <> 9999 ")
            If branchCode <> 9999 Then
                sSql.Append(" and a.code = " & branchCode)
            End If

            GetClearingview = OpenDataTable(sSql.ToString, "", True)
            Exit Function
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetClearingview", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function

    Public Function GetMinBranchCode() As Integer
        Dim lngminbranch As Integer = 0
        Try
            ' An empty BranchMaster gives 0 rather than null.
            lngminbranch = ExecuteScalar("Select " & GetIsNullForSQL() & "(Min(Code),0) as MinBranch from BranchMaster", True)
            GetMinBranchCode = lngminbranch
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetMinBranchCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A branch counts as off line when its HODesignatedStatus is 0 or null, or when ExecuteScalar
    ''' returns Nothing. Any nonzero status means the branch is on line.
    ''' </summary>
    Public Function IsAccountBranchOffLine(ByVal intBranchCode As Integer) As Boolean

        Dim mState As Object
        Dim sSql As String

        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSql = "select nvl(HODesignatedStatus,0)  from branchmaster where code = " & intBranchCode
            Else
                sSql = "select isnull(HODesignatedStatus,0)  from branchmaster  where code = " & intBranchCode
            End If

            mState = ExecuteScalar(sSql, True)

            If IsNothing(mState) Then
                IsAccountBranchOffLine = True
                Exit Function
            End If

            If CInt(mState) = 0 Then
                IsAccountBranchOffLine = True
                Exit Function
            Else
                IsAccountBranchOffLine = False
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "IsAccountBranchOffLine", gModuleName, True)
        Finally
            mState = Nothing
        End Try

    End Function

    Public Function GetKeyCode(ByVal mBranchCode As Integer) As Integer
        Try
            ' A null KeyNo reads as 0.
            GetKeyCode = ExecuteScalar(" select " & GetIsNullForSQL() & "(KeyNo,0) as KeyNo from BranchMaster where Code = " & mBranchCode, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetKeyCode", gModuleName, True)
        End Try
    End Function

    Public Function GetBranchEmailID(ByVal intBranchCode As Integer) As String

        Dim mBrEmailID As Object
        Dim sSql As String

        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' On Oracle nvl(email,'') still yields null, because Oracle treats '' as null. The
                ' DBNull check below is what supplies the empty result there.
                sSql = "select nvl(email,'')  from branchmaster where code = " & intBranchCode
            Else
                sSql = "select isnull(email,'')  from branchmaster where code = " & intBranchCode
            End If

            mBrEmailID = ExecuteScalar(sSql, True)

            If IsNothing(mBrEmailID) OrElse IsDBNull(mBrEmailID) Then
                GetBranchEmailID = ""
                Exit Function
            Else
                GetBranchEmailID = mBrEmailID
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchEmailID", gModuleName, True)
        Finally
            mBrEmailID = Nothing
        End Try

    End Function

    Public Function GetLocalClearingAvailOrNot(ByVal branchCode As Integer) As Short
        Dim sngRetval As Short
        sngRetval = 0
        Try
            sngRetval = ExecuteScalar("Select " & GetIsNullForSQL() & "(notavaillocalclearing,0) from BranchMaster where code=" & branchCode, True)

            GetLocalClearingAvailOrNot = sngRetval

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLocalClearingAvailOrNot", gModuleName, True)
        End Try

    End Function

    Public Function SetMaintainanceMode(ByVal pISOpen As Short) As Integer
        Try
            SetMaintainanceMode = 0

        Catch excp As Exception
            Throw LANVOVEXError(excp, "SetMaintainanceMode", gModuleName, True)
        End Try
    End Function

    Public Function GetMasCode(ByVal intBranchCode As Integer) As String

        Dim mMasCode As Object
        Dim sSql As String

        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' As with the e-mail lookup, Oracle returns null for a missing Mascode, and the
                ' check below turns it into an empty string.
                sSql = "select nvl(Mascode,'')  from branchmaster where code = " & intBranchCode
            Else
                sSql = "select isnull(Mascode,'')  from branchmaster where code = " & intBranchCode
            End If

            mMasCode = ExecuteScalar(sSql, True)

            If IsNothing(mMasCode) OrElse IsDBNull(mMasCode) Then
                GetMasCode = ""
                Exit Function
            Else
                GetMasCode = mMasCode
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetMasCode", gModuleName, True)
        Finally
            mMasCode = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sums taxamount per account type, customer base type and currency over bctttransactions whose
    ''' status is not 9. For a branch it takes its own rows not yet voucher-generated. For a nodal
    ''' branch it takes rows of branches whose nodalbrparentcode is that branch, already generated
    ''' at branch level but not yet for the nodal. updateBCCTTrnDayendvchGen sets the matching flag
    ''' afterwards.
    ''' </summary>
    Public Function GetRecordforBCCT(ByVal intBranchcode As Integer, ByVal blnIsForNodal As Boolean) As DataTable

        Dim sSql As String

        Try
            If Not blnIsForNodal Then
                sSql = "select   a.currencycode,a.actype,c.basetype,sum(taxamount) as amount from bctttransactions b inner join accounts a on a.acno =b.acno inner join customer c on c.code =a.customernumber where " & GetIsNullForSQL() & "(b.status,0) <> 9 and " & GetIsNullForSQL() & "(b.VoucherGen,0) =0  and b.branchcode = " & intBranchcode & " group by a.actype,c.basetype,a.currencycode"
            Else
                sSql = sSql & "select   a.currencycode,a.actype,c.basetype,sum(taxamount) as amount from bctttransactions b inner join accounts a on a.acno =b.acno inner join customer c on c.code =a.customernumber where " & GetIsNullForSQL() & "(b.status,0) <> 9 and " & GetIsNullForSQL() & "(b.VoucherGenForNodal,0) =0  and " & GetIsNullForSQL() & "(b.VoucherGen,0) =1 and (b.branchcode in(select code from branchmaster where nodalbrparentcode =" & intBranchcode & "))  group by a.actype,c.basetype,a.currencycode"
            End If
            GetRecordforBCCT = OpenDataTable(sSql, "", True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordforBCCT", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Sets VoucherGen on the branch's own rows, or VoucherGenForNodal on its child branches' rows.
    ''' Neither update filters on status or on the other flag, so every row of those branches is
    ''' marked, and GetRecordforBCCT has to be read first.
    ''' </summary>
    Public Function updateBCCTTrnDayendvchGen(ByVal intBranchcode As Integer, ByVal blnIsForNodal As Boolean) As Boolean
        Dim sSql As String

        Try
            If Not blnIsForNodal Then
                sSql = "update  bctttransactions set  VoucherGen =1 where branchcode =" & intBranchcode
                ExecuteQuery(sSql, True, 180)
            Else
                sSql = "update  bctttransactions set  VoucherGenForNodal =1 where branchcode in(select code from branchmaster where nodalbrparentcode =" & intBranchcode & ")"
                ExecuteQuery(sSql, True, 180)
            End If
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "updateBCCTTrnDayendvchGen", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' A null glacno reads as 0, and a Nothing result from ExecuteScalar also gives 0.
    ''' </summary>
    Public Function GETBCTTGLACNO(ByVal intBranchcode As Integer) As Double

        Dim mAcNo As Object
        Dim sSql As String

        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSql = "select nvl(glacno,0)  from bcttparameters where branchcode = " & intBranchcode
            Else
                sSql = "select isnull(glacno,0)  from bcttparameters where branchcode = " & intBranchcode
            End If

            mAcNo = ExecuteScalar(sSql, True)

            If IsNothing(mAcNo) Then
                GETBCTTGLACNO = 0
                Exit Function
            Else
                GETBCTTGLACNO = mAcNo
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GETBCTTGLACNO", gModuleName, True)
        End Try
    End Function

    Public Function GetBranchName(ByVal branchCode As Integer) As String
        Try
            Dim strname As String
            ' A null name reads as an empty string.
            strname = ExecuteScalar("Select " & GetIsNullForSQL() & "(name,'') from branchmaster where code=" & branchCode, True)
            GetBranchName = strname
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchName", gModuleName, True)
        End Try
    End Function

    Public Function GetBranchType(ByVal branchCode As Integer) As Short
        Try
            Dim btype As Object
            btype = ExecuteScalar("Select " & GetIsNullForSQL() & "(BrType,0) from branchmaster where code=" & branchCode, True)
            ' A null BrType reads as 0, and a Nothing result also gives 0.
            If IsNothing(btype) Then
                GetBranchType = 0
            Else
                GetBranchType = btype
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchType", gModuleName, True)
        End Try
    End Function

    Public Function getHeadOfficeBranch() As Integer
        Dim objbranch As Object
        Try
            ' Concatenating BranchTypeEnum.HeadOffice puts its numeric value into the text. A
            ' Nothing result gives 0.
            objbranch = ExecuteScalar("select code from branchmaster where brtype=" & Enums.EnumClass.BranchTypeEnum.HeadOffice, True)
            If IsNothing(objbranch) Then
                getHeadOfficeBranch = 0
            Else
                getHeadOfficeBranch = objbranch
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "getHeadOfficeBranch", gModuleName, True)
        End Try

    End Function
    Public Function GetFPListerData(ByVal listerId As Short) As DataTable
        Dim sSql As String
        Try
            ' Matches listenermaster on its Auto column and returns all columns.
            sSql = " select * from listenermaster where Auto=" & listerId
            GetFPListerData = OpenDataTable(sSql, "", True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetFPListerData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when no branch passes the filter of GetBranchesNotCompletedDayEnd, meaning
    ''' every eligible branch has systemlock set. A Nothing count also counts as complete.
    ''' </summary>
    Public Function ISAllBranchDayendComplete() As Boolean

        Try
            Dim strcount As Object
            Dim sSql As String

            sSql = "select count(*) as TotalBranch from BranchMaster where corebankingstatus = 1 and canexecutedayend = 1 and systemlock = 0  and brtype in (5,6,7,9) "

            strcount = ExecuteScalar(sSql, True)

            If IsNothing(strcount) Then
                ISAllBranchDayendComplete = True
                Exit Function
            End If
            If CShort(strcount) > 0 Then
                ISAllBranchDayendComplete = False
                Exit Function
            Else
                ISAllBranchDayendComplete = True
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "ISAllBranchDayendComplete", gModuleName, True)
        End Try

    End Function
    Public Function GetBranchCoreBankingStatus(ByVal intBranchcode As Integer) As Short
        Dim strStatus As Object
        Dim sSql As String

        Try
            sSql = "select " & GetIsNullForSQL() & "(CoreBankingStatus,0) as CoreBankingStatus from branchmaster where code = " & intBranchcode

            strStatus = ExecuteScalar(sSql, True)

            ' A null or missing status reads as 0.
            If IsNothing(strStatus) Or IsDBNull(strStatus) Then
                GetBranchCoreBankingStatus = 0
                Exit Function
            Else
                GetBranchCoreBankingStatus = strStatus
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBranchCoreBankingStatus", gModuleName, True)
        End Try

    End Function
    Public Function GetMaxTransferBatchTrn(ByVal intBranchcode As Integer) As Integer
        Dim strStatus As Object
        Dim sSql As String

        Try
            sSql = "select " & GetIsNullForSQL() & "(MaxTransferBatchTrn,0) as MaxTransferBatchTrn from branchmaster where code = " & intBranchcode

            strStatus = ExecuteScalar(sSql, True)

            ' A null or missing MaxTransferBatchTrn reads as 0.
            If IsNothing(strStatus) Or IsDBNull(strStatus) Then
                GetMaxTransferBatchTrn = 0
                Exit Function
            Else
                GetMaxTransferBatchTrn = strStatus
                Exit Function
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetMaxTransferBatchTrn", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Records one BranchDayEnd row for the branch, working date and user, stamped with the
    ''' database server's clock. On Oracle, Auto comes from Seq_BranchDayEnd. The SQL Server text
    ''' leaves Auto out for the database to fill. The date text comes from GetDateStringForSQL and
    ''' is quoted as a literal.
    ''' </summary>
    Public Function GenDataForBranchDayend(ByVal BranchID As Integer, ByVal UserId As Integer, ByVal mWorkingDate As Object) As Integer
        Try
            Dim sqlStr As String
            If DBType = DataBaseTypeEnum.ORACLE Then
                sqlStr = "insert into BranchDayEnd(Auto,BranchCode,trndate,entrytime,opr) values (Seq_BranchDayEnd.nextval," & BranchID & ",'" & GetDateStringForSQL(mWorkingDate, False) & "',sysdate," & UserId & ")"
            Else
                sqlStr = "insert into BranchDayEnd(BranchCode,trndate,entrytime,opr) values (" & BranchID & ",'" & GetDateStringForSQL(mWorkingDate, False) & "',getdate()," & UserId & ")"
            End If
            GenDataForBranchDayend = ExecuteQuery(sqlStr, True, 180)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GenDataForBranchDayend", gModuleName, True)
        End Try
    End Function

End Class
