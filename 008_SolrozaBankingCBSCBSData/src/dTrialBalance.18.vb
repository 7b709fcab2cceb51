' Builds a trial balance including profit and loss accounts and returns it as a DataTable; the
' work is done by staging ledger balances in database work tables and then grouping, totalling and
' ordering them there. The method first picks a balance source: live ledger figures when pDate
' equals the bank's working date, or stored daily balances for any other date, either for the
' whole bank or for one branch. It can then convert the amounts into one currency and join them to
' the balance-sheet group and subgroup masters. The work table names live in class-level fields
' that the Finally block reads to drop the Oracle tables. The steps must run in this order:
' staging, conversion, contra netting and sign change, main table, subgroup and group totals,
' compression, then scaling.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Enums

Partial Public Class dTrialBalance
#Region "Collectiongn and Properties"
    Inherits DataCommon
#End Region


#Region " Methods "
#Region "Special Public Method"
    ''' <summary>
    ''' When pBranchCode is Nothing the whole bank is reported; otherwise only that branch is.
    ''' pCurrencyCode limits the result to accounts in that currency, but only when pConsolidated is
    ''' False. A non-blank pConsoleCurrency restates every amount in that currency. pFiguresIn picks
    ''' the unit: 1 for thousands, 2 for millions, anything else for plain figures. When
    ''' pOffsiteBalance is False, rows flagged as offsite are left out. The result is ordered by
    ''' GroupIndex, SubGroupIndex and AcNo.
    ''' </summary>
    Public Function GenerateTrialBalanceWithPL( _
    ByVal pDate As Date, _
    Optional ByVal pBranchCode As Object = Nothing, _
    Optional ByRef pdblCurrRate As Double = 0, _
    Optional ByRef pdblCurAdjAcNo As Double = 0, _
    Optional ByRef pCurrencyCode As String = "", _
    Optional ByRef pConsolidated As Boolean = False, _
    Optional ByRef pConsoleCurrency As String = "", _
    Optional ByRef pFiguresIn As Integer = 0, _
    Optional ByRef pOffsiteBalance As Boolean = False, _
    Optional ByVal blnLandscape As Boolean = False _
    ) As DataTable

        Dim dt As DataTable
        Dim bankparam As New dBankParameters
        Dim strQuery As String
        Dim lsactype As String
        Dim rsacctypes As DataTable
        Dim rsbankprm As DataTable
        Dim ri As DataRow
        Dim bnklevel As Integer
        ' Declared as Object so that it can hold DBNull when the bank parameters do not give
        ' exactly one row; later comparisons test for that case.
        Dim wrkdate As Object
        Dim strTable As String = ""
        Dim strAppcTable As String = ""
        ' Starts as False and marks the second pass of the total-building step, after subgroups
        ' have been moved between balance-sheet types 3 and 4.
        Dim blnFlag As Boolean
        Dim dblAmount As Decimal
        ' Divisor for the figures-in scaling near the end; it stays 1 unless pFiguresIn is 1 or 2.
        Dim iCompaies As Long
        Dim rs As DataTable
        Dim obj As DataRow
        Dim dbcrFlag As Integer
        Dim intResult As Long
        Dim strBranchCode As String = ""

        Try
            wrkdate = DBNull.Value
            If Not IsNothing(pBranchCode) Then
                ' The branch code is pasted into the SQL as a plain number. CLng throws on a
                ' non-numeric value, and that exception ends up in Catch. A code such as "0012"
                ' becomes "12".
                strBranchCode = CLng(pBranchCode).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
            ' Bank parameters are used only when GetRecord returns exactly one row; with any other
            ' count, wrkdate stays DBNull.
            rsbankprm = bankparam.GetRecord(Nothing)
            bankparam = Nothing

            If rsbankprm IsNot Nothing Then
                If rsbankprm.Rows.Count = 1 Then

                    ' Val gives 0 for blank or non-numeric text. The value 10 is later used to
                    ' skip the sign change on balance-sheet types 1 and 4.
                    bnklevel = CInt(Val(rsbankprm.Rows(0)("BankNature").ToString))
                    wrkdate = rsbankprm.Rows(0)("WorkingDate")
                    ' vrWorkingDate is a class-level field, so code outside this method can see
                    ' the working date this call read.
                    vrWorkingDate = wrkdate
                Else
                    ' A DBNull working date sends the method down the stored-balances path further
                    ' on, because the live path needs a known working date.
                    wrkdate = DBNull.Value
                End If
            End If

            ' Removing Acctypes from Trial Balance
            rsacctypes = OpenDataTable("Select GLACCOUNTNUMBER from Accounttype where code =2", "AccountType", False)
            ' The list starts with "0" so that the NOT IN clause built from it is never empty. For
            ' example, rows 5001, 0 and 5002 give "0,5001,5002": the zero row is skipped by the
            ' Val test.
            lsactype = "0"
            If rsacctypes IsNot Nothing Then
                For Each obj In rsacctypes.Rows
                    ' Val is used so that blank, zero or non-numeric GL account numbers are left
                    ' out of the exclusion list.
                    If Val(obj("GLACCOUNTNUMBER").ToString) > 0 Then
                        lsactype = lsactype & "," & obj("GLACCOUNTNUMBER")
                    End If
                Next
            End If
            ' Removing Acctypes from Trial Balance

            ' Changes on account of Sr No Field in Trial Balance
            lngSrNo = 0
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' On Oracle these are ordinary tables and must be dropped in Finally. On SQL
                ' Server the # prefix makes them session temporary tables. A random suffix
                ' separates runs, also within the same second.
                Dim strRunId As String = Guid.NewGuid().ToString("N").Substring(0, 8)
                ' TableName is a member of the class and gives the Oracle main table its base
                ' name. All four names are class fields, which is why the Finally block can reach
                ' them.
                strMainTable = TableName & strRunId
                strTableName = "TrialBal" & strRunId
                strDumyTableName = "TrialBalAsset" & strRunId
                strDumyTableName1 = "TrialBalLiab" & strRunId
            Else
                ' On SQL Server the suffix is the current time in ddMMyyhhmmss format, on a
                ' 12-hour clock. Because these names start with #, the Finally block never drops
                ' them.
                strMainTable = "#TrialBalance" & Now.ToString("ddMMyyhhmmss")
                strTableName = "#TrialBal" & Now.ToString("ddMMyyhhmmss")
                strDumyTableName = "#TrialBalAsset" & Now.ToString("ddMMyyhhmmss")
                strDumyTableName1 = "#TrialBalLiab" & Now.ToString("ddMMyyhhmmss")
            End If
            ' The report date defaults to the working date read above.
            vrTrialBalDate = vrWorkingDate
            ' pDate is declared as a Date, so IsDate is true here and the report date always
            ' becomes pDate.
            If IsDate(pDate) Then
                vrTrialBalDate = pDate
            End If

            ' Because pDate is a Date, this block runs only when the working date is known and
            ' equals pDate; that is the live-balance path. The block at the next top-level If
            ' covers every other case, so exactly one of the two creates strTableName.
            If Not IsDate(pDate) OrElse (IsDate(pDate) AndAlso Not IsDBNull(wrkdate) AndAlso pDate = wrkdate) Then
                If IsNothing(pBranchCode) Then
                    ' GLPL holds the bank-wide ledger rows. In this query pclg comes from
                    ' PendingClg and rbal from ClearBalance.
                    strTable = "GLPL"
                    ' When the flag is set, the year table is named by appending pDate's
                    ' four-digit year to GLPL. If that table does not exist, the code falls back
                    ' to plain GLPL.
                    If blnBalanceBeforePLInit Then
                        strTable = "GLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(strTable, False) Then
                            strTable = "GLPL"
                        End If
                    End If

                    ' Oracle needs CREATE TABLE AS, while SQL Server uses SELECT INTO; both give
                    ' the same columns. SubGroupTotal and GroupTotal are created as numeric zeros
                    ' so that the later updates have typed columns to write into.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                "NVL(G.ContraAcno,0) as ContraAcno, NVL(g.PendingClg,0) as pclg, " & _
                "NVL(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal," & _
                "G.BalanceSheetType, G.SubGroupAuto, cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal  " & _
                "from " & strTable & " G, accounts a " & _
                "where a.acno = g.acno " & _
                "and a.actype in (1,2) " & _
                "and NVL(a.status,0) <> 9 "
                        ' Rows flagged as offsite are left out unless the caller asks for them.
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                        ' GL accounts belonging to account types with code 2 are dropped here.
                        ' They are dropped again through lsactype when the main table is built.
                        strQuery = strQuery & " and g.acno not in(select glaccountnumber  from accounttype where code = 2) "
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                "isnull(G.ContraAcno,0) as ContraAcno, isnull(g.PendingClg,0) as pclg, " & _
                "isnull(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal," & _
                "G.BalanceSheetType, G.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal  into " & strTableName & " " & _
                "from " & strTable & " G, accounts a " & _
                "where a.acno = g.acno " & _
                "and a.actype in (1,2) " & _
                "and IsNull(a.status,0) <> 9 "
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                        strQuery = strQuery & " and g.acno not in(select glaccountnumber  from accounttype where code = 2) "
                    End If
                Else

                    ' For a branch, BranchGLPL supplies the balances: ClosingBalance becomes rbal
                    ' and OpeningBalance becomes opBal, and pclg is fixed at 0. The join to GLPL
                    ' G2 supplies BalanceSheetType and SubGroupAuto.
                    strTable = "BranchGLPL"
                    ' This uses the same year-table choice as the whole-bank path, with BranchGLPL
                    ' as the base name.
                    If blnBalanceBeforePLInit Then
                        strTable = "BranchGLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(strTable, False) Then
                            strTable = "BranchGLPL"
                        End If
                    End If

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                "NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                "g.ClosingBalance as rbal,g.OpeningBalance as opBal, " & _
                "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Number(19,4)) as SubGroupTotal, cast(0 as Number(19,4)) as GroupTotal    " & _
                "From " & strTable & " G, accounts a, GLPL G2 " & _
                "where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype in (1,2) " & _
                "and NVL(a.status,0) <> 9 and g.BranchCode = " & strBranchCode
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                        strQuery = strQuery & " and g.acno not in(select glaccountnumber  from accounttype where code = 2) "
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                "isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                "g.ClosingBalance as rbal,g.OpeningBalance as opBal, " & _
                "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal    into " & strTableName & " " & _
                "From " & strTable & " G, accounts a, GLPL G2 " & _
                "where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype in (1,2) " & _
                "and IsNull(a.status,0) <> 9 and g.BranchCode = " & strBranchCode
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                        strQuery = strQuery & " and g.acno not in(select glaccountnumber  from accounttype where code = 2) "
                    End If
                End If

                ' The currency filter is added last, after all other conditions. The code is
                ' trimmed and upper-cased, and quotes are doubled before it goes into the SQL
                ' literal.
                If Not pConsolidated And pCurrencyCode <> "" Then
                    strQuery = strQuery & " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper).Replace("'", "''") & "') "
                End If

                ' Creates the staging table strTableName on the live-balance path.
                ExecuteQuery(strQuery, False, 180)
            End If

            ' This is the stored-balance path, taken when pDate differs from the working date or
            ' when no working date is known. Balances rows are matched by the date string from
            ' GetDateStringForSQL.
            If IsDate(pDate) AndAlso (IsDBNull(wrkdate) OrElse pDate <> wrkdate) Then

                If IsNothing(pBranchCode) Then
                    ' Each GLPL row is joined to Balances on account and branch code for pDate.
                    ' This supplies that day's closing balance as rbal and opening balance as
                    ' opBal, and pclg is 0 on this path.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table  " & strTableName & " AS " & _
                        "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  " & _
                        "NVL(G.ContraAcno,0) as ContraAcno,  0 as pclg,  b.closingbalance as rbal, b.openingbalance as opBal, " & _
                        "G.BalanceSheetType, G.SubGroupAuto, cast(0 as Number(19,4)) as SubGroupTotal, cast(0 as Number(19,4)) as GroupTotal   " & _
                        "from GLPL G, accounts a, Balances b  " & _
                        "where a.acno = g.acno and a.actype in (1,2) " & _
                        "and NVL(a.status,0) <> 9  " & _
                         "and a.acno = b.acno and g.branchcode = b.branchcode  " & _
                         "and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  " & _
                        "isnull(G.ContraAcno,0) as ContraAcno,  0 as pclg,  b.closingbalance as rbal, b.openingbalance as opBal, " & _
                        "G.BalanceSheetType, G.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal   into " & strTableName & " " & _
                        "from GLPL G, accounts a, Balances b  " & _
                        "where a.acno = g.acno and a.actype in (1,2) " & _
                        "and IsNull(a.status,0) <> 9  " & _
                         "and a.acno = b.acno and g.branchcode = b.branchcode  " & _
                         "and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                    ' If the year table exists, the query built above is replaced entirely. rbal
                    ' then comes from the year table's Clearbalance, while opBal is still read
                    ' from Balances for pDate.
                    If blnBalanceBeforePLInit Then
                        strTable = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strTable, False) Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                strQuery = "Create Table " & strTableName & " AS " & _
                                    "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  " & _
                                    "NVL(G.ContraAcno,0) as ContraAcno,  0 as pclg,  G.Clearbalance as rbal, b.openingbalance as opBal, " & _
                                    "G.BalanceSheetType, G.SubGroupAuto, cast(0 as Number(19,4)) as SubGroupTotal, cast(0 as Number(19,4)) as GroupTotal    " & _
                                    "from " & strTable & " G, Accounts a, Balances b  " & _
                                    "where a.acno = g.acno and a.actype in (1,2) " & _
                                    "and NVL(a.status,0) <> 9  " & _
                                     "and a.acno = b.acno and g.branchcode = b.branchcode  " & _
                                     "and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                                If pOffsiteBalance = False Then
                                    strQuery = strQuery & " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  " & _
                                "isnull(G.ContraAcno,0) as ContraAcno,  0 as pclg,  G.Clearbalance as rbal, b.openingbalance as opBal, " & _
                                "G.BalanceSheetType, G.SubGroupAuto, cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal  into " & strTableName & " " & _
                                   "from " & strTable & " G, Accounts a, Balances b  " & _
                                 "where a.acno = g.acno and a.actype in (1,2) " & _
                                 "and IsNull(a.status,0) <> 9  " & _
                                  "and a.acno = b.acno and g.branchcode = b.branchcode  " & _
                                  "and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                                If pOffsiteBalance = False Then
                                    strQuery = strQuery & " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If
                            End If
                        End If
                    End If

                    ' Applied to whichever of the two whole-bank queries was kept, so the currency
                    ' filter holds on both.
                    If Not pConsolidated And pCurrencyCode <> "" Then
                        strQuery = strQuery & " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper).Replace("'", "''") & "') "
                    End If
                Else
                    ' For a branch, Balances is filtered by both trndate and the branch code, and
                    ' GLPL G2 again supplies the classification columns.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                        "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                        " NVL(G.ContraAcno,0) as ContraAcno, " & _
                        " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, " & _
                        "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Number(19,4)) as SubGroupTotal, cast(0 as Number(19,4)) as GroupTotal   " & _
                        " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                        " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype in (1,2) " & _
                        " and g.acno = b.acno " & _
                        " and NVL(a.status,0) <> 9 and g.BranchCode = " & strBranchCode & _
                         " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                         " and b.branchcode = " & strBranchCode
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strQuery = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  " & _
                        "isnull(G.ContraAcno,0) as ContraAcno,  0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, " & _
                        "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal      into " & strTableName & _
                         " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                          " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype in (1,2) " & _
                          " and g.acno = b.acno " & _
                          " and IsNull(a.status,0) <> 9 and g.BranchCode = " & strBranchCode & _
                          " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                           " and b.branchcode = " & strBranchCode
                        If pOffsiteBalance = False Then
                            strQuery = strQuery & " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                    ' The year-table version for a branch reads both closing and opening balances
                    ' from that table and does not join Balances, so pDate only chooses the year.
                    If blnBalanceBeforePLInit Then
                        strTable = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strTable, False) Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                strQuery = "Create Table " & strTableName & " AS " & _
                                  "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                  " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                 " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, " & _
                                  "G2.BalanceSheetType, G2.SubGroupAuto ,cast(0 as Number(19,4)) as SubGroupTotal, cast(0 as Number(19,4)) as GroupTotal   " & _
                                   " From " & strTable & " G, accounts a, GLPL G2 " & _
                                  " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype in (1,2) " & _
                                " and NVL(a.status,0) <> 9 and g.BranchCode = " & strBranchCode
                                If pOffsiteBalance = False Then
                                    strQuery = strQuery & " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strQuery = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  " & _
                                 "isnull(G.ContraAcno,0) as ContraAcno,  0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, " & _
                                  "G2.BalanceSheetType, G2.SubGroupAuto ,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal     into " & strTableName & _
                                   " From " & strTable & " G, accounts a, GLPL G2 " & _
                                  " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype in (1,2) " & _
                                  " and IsNull(a.status,0) <> 9 and g.BranchCode = " & strBranchCode
                                If pOffsiteBalance = False Then
                                    strQuery = strQuery & " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If

                            End If

                        End If
                    End If
                    If Not pConsolidated And pCurrencyCode <> "" Then
                        strQuery = strQuery & " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper).Replace("'", "''") & "') "
                    End If
                End If ' If IsNothing(pBranchCode) Then
                ' Runs whichever stored-balance query survived to create strTableName.
                ExecuteQuery(strQuery, False, 180)

            End If

            ' Converts amounts in two steps: first into the base unit using each account's
            ' currency rate, then into pConsoleCurrency by dividing by that currency's rate.
            If pConsolidated And Trim(pConsoleCurrency) <> "" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Dim whcls As String = ""
                    ' The current currency table is used for the working date. For any other date,
                    ' rates come from currencyhistory filtered on that date.
                    strAppcTable = "currency"
                    If IsDBNull(wrkdate) OrElse pDate <> CDate(wrkdate) Then
                        strAppcTable = "currencyhistory"
                        whcls = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    ' Multiplies rbal, pclg and opbal by the rate for the account's currency and
                    ' rounds to 4 places. The outer WHERE limits the update to accounts with a
                    ' matching currency code, so the others keep their amounts. Example: rbal 100
                    ' at a rate of 80 becomes 8000.
                    strQuery = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from " & _
                        " accounts a, (select code,nvl(notrate,0) as notrate from " & strAppcTable & whcls & ") c " & _
                        " where t.acno = a.acno and a.currencycode = c.code) where t.acno in (select t.acno from " & _
                        " accounts a, (select code,nvl(notrate,0) as notrate from " & strAppcTable & whcls & ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "
                    ExecuteQuery(strQuery, False, 180)

                    ' The clause is rebuilt to start with "and", because in the next statement it
                    ' follows an existing WHERE on code.
                    whcls = ""
                    If IsDBNull(wrkdate) OrElse pDate <> CDate(wrkdate) Then
                        whcls = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    ' Divides by the target currency's rate, and NVL turns a null rate into 1.
                    ' Continuing the example, 8000 at a target rate of 4 becomes 2000.
                    strQuery = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strAppcTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & whcls & "),4), " & _
                    "pclg = round(pclg / (select NVL(notrate,1) from " & strAppcTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & whcls & "),4), " & _
                    "opbal = round(opbal / (select NVL(notrate,1) from " & strAppcTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & whcls & "),4)"
                    ExecuteQuery(strQuery, False, 180)

                Else

                    intResult = 0
                    strAppcTable = "currency"
                    If IsDBNull(wrkdate) OrElse pDate <> CDate(wrkdate) Then
                        ' On SQL Server the rates for pDate are copied into #TCCY123, which is
                        ' dropped first so a repeat call in the same session can recreate it. The
                        ' current currency table is used when the copy reports no rows.
                        DropTableExist("#TCCY123", False)
                        strQuery = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        intResult = ExecuteQuery(strQuery, False, 180)
                        If intResult > 0 Then strAppcTable = "#TCCY123"
                    End If

                    ' The UPDATE ... FROM join changes only rows whose account currency has a rate
                    ' row, and this side does no rounding.
                    strQuery = "update " & strTableName & " set rbal = t.rbal * c.notrate, " & _
                    "pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & strAppcTable & " c " & _
                    "where t.acno = a.acno and a.currencycode = c.code"
                    ExecuteQuery(strQuery, False, 180)

                    ' Here the currency code is compared as given, without UPPER, unlike the
                    ' Oracle statements.
                    strQuery = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strAppcTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "'), " & _
                    "pclg = pclg / (select isnull(notrate,1) from " & strAppcTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "'), " & _
                                            "opbal = opbal / (select isnull(notrate,1) from " & strAppcTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')"
                    ExecuteQuery(strQuery, False, 180)
                End If
            End If

            ' This block runs the same statements as the one above. As a result, conversion
            ' happens whenever pConsoleCurrency is not blank, whatever the value of pConsolidated.
            If Not pConsolidated And Trim(pConsoleCurrency) <> "" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Dim whcls As String = ""
                    strAppcTable = "currency"
                    If IsDBNull(wrkdate) OrElse pDate <> CDate(wrkdate) Then
                        strAppcTable = "currencyhistory"
                        whcls = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    strQuery = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from " & _
                        " accounts a, (select code,nvl(notrate,0) as notrate from " & strAppcTable & whcls & ") c " & _
                         " where t.acno = a.acno and a.currencycode = c.code) where t.acno in (select t.acno from " & _
                         " accounts a, (select code,nvl(notrate,0) as notrate from " & strAppcTable & whcls & ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "
                    ExecuteQuery(strQuery, False, 180)
                    whcls = ""
                    If IsDBNull(wrkdate) OrElse pDate <> CDate(wrkdate) Then
                        whcls = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    strQuery = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strAppcTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & whcls & "),4), " & _
                    "pclg = round(pclg / (select NVL(notrate,1) from " & strAppcTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & whcls & "),4), " & _
                    "opbal = round(opbal / (select NVL(notrate,1) from " & strAppcTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & whcls & "),4)"
                    ExecuteQuery(strQuery, False, 180)
                Else
                    intResult = 0
                    strAppcTable = "currency"
                    If IsDBNull(wrkdate) OrElse pDate <> CDate(wrkdate) Then
                        DropTableExist("#TCCY123", False)
                        strQuery = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        intResult = ExecuteQuery(strQuery, False, 180)
                        If intResult > 0 Then strAppcTable = "#TCCY123"
                    End If
                    strQuery = "update " & strTableName & " set rbal = t.rbal * c.notrate, " & _
                    "pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & strAppcTable & " c " & _
                    "where t.acno = a.acno and a.currencycode = c.code"
                    ExecuteQuery(strQuery, False, 180)

                    strQuery = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strAppcTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "'), " & _
                    "pclg = pclg / (select isnull(notrate,1) from " & strAppcTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "'), " & _
                    "opbal = opbal / (select isnull(notrate,1) from " & strAppcTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')"
                    ExecuteQuery(strQuery, False, 180)
                End If
            End If

            ' Changes on account of Sr No Field in Trial Balance
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Builds the main table from the staging rows joined to the group and subgroup
                ' masters. It drops zero balances and the excluded GL accounts, and adds group
                ' names, index columns and a Type placeholder of 0.
                strQuery = "Create Table " & strMainTable & " as" & _
                " Select b.Code as MainGroupCode, b.descr as MainGroup, c.Descr as SubGroup, a.*, 0 as Type,b.IndexId as GroupIndex,c.IndexId as SubGroupIndex from " & strTableName & " a, balancesheetgroupmst b, balancesheetsubgroupmst c where a.subgroupauto = c.auto And b.code = c.groupid And a.rbal <> 0 and a.acno not in (" & lsactype & ") order by c.groupid,a.subgroupauto,  a.acno"
                'Our new addition of SrNo in search

                ExecuteQuery(strQuery, False, 180)
' This label is the target of the second pass. It creates subgroup totals for each balance-sheet
' type and subgroup.
uptablOra:      strQuery = "Create Table " & strDumyTableName & " as Select Balancesheettype as btype, Sum(rbal) as subgrptotal, subgroup as Descr, subgroupauto as Code from " & strMainTable & " group by Balancesheettype,SubGroupAuto,subgroup"
                ExecuteQuery(strQuery, False, 180)
                ' Copies each subgroup's total onto its rows in the main table.
                strQuery = "Update " & strMainTable & " set Subgrouptotal = (select subgrptotal from " & strDumyTableName & " where Code = SubGroupAuto) where SubGroupAuto in (select Code from " & strDumyTableName & " where Code = SubGroupAuto)"
                ExecuteQuery(strQuery, False, 180)

                ' Builds main-group totals for each balance-sheet type. The update below matches
                ' on both group code and type.
                strQuery = "Create Table " & strDumyTableName1 & " as Select Balancesheettype as btype, Sum(rbal) as maingrptotal, MainGroupCode as Code, Maingroup as Descr from " & strMainTable & " group by Balancesheettype,MainGroupCode,Maingroup"
                ExecuteQuery(strQuery, False, 180)
                strQuery = "Update " & strMainTable & " set grouptotal = (select maingrptotal from " & strDumyTableName1 & " where Code = MainGroupCode and btype=Balancesheettype) where MainGroupCode in (select Code from " & strDumyTableName1 & " where Code = MainGroupCode and btype=Balancesheettype)"
                ExecuteQuery(strQuery, False, 180)
                ' First pass only: subgroups of type 3 with a negative total move to type 4, and
                ' subgroups of type 4 with a positive total move to type 3. For example, a type 3
                ' subgroup totalling -250 becomes type 4. The total tables are then dropped and
                ' rebuilt for the new types.
                If blnFlag = False Then
                    ExecuteQuery("Update " & strMainTable & " set  balancesheettype = 4  where subgrouptotal < 0 and balancesheettype = 3", False, 180)
                    ExecuteQuery("Update " & strMainTable & " set  balancesheettype = 3  where subgrouptotal > 0 and balancesheettype = 4", False, 180)
                    ExecuteQuery("Drop table " & strDumyTableName, False, 180)
                    ExecuteQuery("Drop table " & strDumyTableName1, False, 180)
                    ' Setting the flag makes the second pass skip this block. The total tables
                    ' from that pass stay in place for the final updates.
                    blnFlag = True
                    GoTo uptablOra
                End If

                ' All totals are cleared so that only one row per subgroup and per group carries a
                ' figure.
                ExecuteQuery("Update " & strMainTable & " set subgrouptotal = 0, grouptotal = 0", False, 180)
                ' Types 1 and 4 are marked as one side with Type 1, and types 2 and 3 as the other
                ' side with Type 2.
                ExecuteQuery("Update " & strMainTable & " set  type = 1 where balancesheettype  in (1,4)", False, 180)
                ExecuteQuery("Update " & strMainTable & " set  type = 2 where balancesheettype  in (2,3)", False, 180)

                ' Puts each subgroup total only on the row with the highest account number in that
                ' subgroup and type. With accounts 101, 105 and 109, only row 109 shows the total.
                strQuery = "Update " & strMainTable & " set subgrouptotal = SubGrpTotal " & _
                        " from " & strDumyTableName & _
                        " where Code = SubGroupAuto and acno = (Select max(acno) from " & strMainTable & _
                        " where SubGroupAuto = Code and Balancesheettype=btype)"
                ExecuteQuery(strQuery, False, 180)
                ' Puts each main-group total on the row with the highest account number in that
                ' group and type.
                strQuery = "Update " & strMainTable & " set grouptotal = MainGrpTotal " & _
                        " from " & strDumyTableName1 & _
                        " where Code = MainGroupCode and acno = (Select max(acno) from " & strMainTable & _
                        " where MainGroupCode = Code and Balancesheettype=btype)"
                ExecuteQuery(strQuery, False, 180)

            Else
                ' On SQL Server, staging rows that have a contra account are read into memory,
                ' ordered by account. GetIsNullForSQL supplies the null-replacement function for
                ' the current database.
                strQuery = "Select * from " & strTableName & " Where AcType in (1,2) and " & GetIsNullForSQL() & "(ContraAcno,0) <> 0 Order by Acno"
                rs = OpenDataTable(strQuery, strTableName, False)

                ' The loop works on the rows as read, so values changed by the updates below are
                ' not seen by later iterations.
                For Each ri In rs.Rows
                    ' For types 2 and 3, negative balances are moved; for all other types,
                    ' positive balances are moved. Example: a type 2 account with rbal -500, pclg
                    ' 0 and contra 1001 sets account 1001's rbal to -500 and its own rbal to 0.
                    If (Val(ri("BalanceSheetType").ToString) = 2) OrElse (Val(ri("BalanceSheetType").ToString) = 3) Then
                        ' With Option Strict Off, these field values are compared and added
                        ' through late binding.
                        If ri("rbal") < 0 Then
                            dblAmount = ri("rbal") + ri("pclg")
                            ' The moved amount replaces the contra account's rbal rather than
                            ' being added to it. The source row is zeroed, and zeroed rows later
                            ' fall out through the rbal <> 0 filter.
                            If ri("ContraAcno") > 0 Then
                                dbcrFlag = ExecuteQuery("update " & strTableName & " set rbal=" & dblAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where acno=" & ri("ContraAcno"), False, 180)
                                dbcrFlag = ExecuteQuery("update " & strTableName & " set rbal=0 where acno=" & ri("Acno"), False, 180)
                            End If
                        End If
                    Else

                        If ri("rbal") > 0 Then
                            dblAmount = ri("rbal") + ri("pclg")
                            If ri("ContraAcno") > 0 Then
                                dbcrFlag = ExecuteQuery("update " & strTableName & " set rbal=" & dblAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where acno=" & ri("ContraAcno"), False, 180)
                                dbcrFlag = ExecuteQuery("update " & strTableName & " set rbal=0 where acno=" & ri("Acno"), False, 180)
                            End If
                        End If
                    End If

                Next
                ' Unless BankNature is 10, balances of types 1 and 4 change sign, so -1200 becomes
                ' 1200. This runs after contra netting and before any totals are built.
                If Not bnklevel = 10 Then
                    strQuery = " update " & strTableName & " set rBal = rBal * -1  where " & " BalanceSheetType in (" & 1 & "," & 4 & ")"
                    dbcrFlag = ExecuteQuery(strQuery, False, 180)
                End If
                ' Builds the same main table as the Oracle branch, using SELECT INTO.
                strQuery = "Select b.Code as MainGroupCode, b.descr as MainGroup, c.Descr as SubGroup, a.*, 0 as Type,b.IndexId as GroupIndex,c.IndexId as SubGroupIndex into " & strMainTable & " from " & strTableName & " a, balancesheetgroupmst b, balancesheetsubgroupmst c where a.subgroupauto = c.auto And b.code = c.groupid And a.rbal <> 0 and a.acno not in (" & lsactype & ") order by c.groupid,a.subgroupauto,  a.acno"
                'Our new addition of SrNo in search
                ExecuteQuery(strQuery, False, 180)
' The loop runs exactly twice: first to compute totals and reclassify, then to recompute totals
' for the new types.
uptabl:         Do While True
                    strQuery = "Select Balancesheettype as btype, Sum(rbal) as subgrptotal, subgroup as Descr, subgroupauto as Code into " & strDumyTableName & " from " & strMainTable & " group by Balancesheettype,SubGroupAuto,subgroup"
                    ExecuteQuery(strQuery, False, 180)
                    strQuery = "Update " & strMainTable & " set Subgrouptotal = subgrptotal from " & strDumyTableName & " where Code = SubGroupAuto"
                    ExecuteQuery(strQuery, False, 180)

                    ' Along with the total, this keeps each main group's highest SubGroupIndex as
                    ' SubGroupAut, which is used to place the group total.
                    strQuery = "Select Balancesheettype as btype, Sum(rbal) as maingrptotal, MainGroupCode as Code, Maingroup as Descr , max(SubGroupIndex) as SubGroupAut into " & strDumyTableName1 & " from " & strMainTable & " group by Balancesheettype,MainGroupCode,Maingroup"
                    ExecuteQuery(strQuery, False, 180)
                    strQuery = "Update " & strMainTable & " set grouptotal = maingrptotal from " & strDumyTableName1 & " where Code = MainGroupCode and btype=Balancesheettype "
                    ExecuteQuery(strQuery, False, 180)
                    ' Leaving on the second pass keeps both total tables for the final updates.
                    If blnFlag = True Then
                        Exit Do
                    End If
                    ' Same reclassification between types 3 and 4 as in the Oracle pass.
                    ExecuteQuery("Update " & strMainTable & " set  balancesheettype = 4  where subgrouptotal < 0 and balancesheettype = 3", False, 180)
                    ExecuteQuery("Update " & strMainTable & " set  balancesheettype = 3  where subgrouptotal > 0 and balancesheettype = 4", False, 180)
                    ExecuteQuery("Drop table " & strDumyTableName, False, 180)
                    ExecuteQuery("Drop table " & strDumyTableName1, False, 180)
                    blnFlag = True
                Loop


                ' Clears totals and sets Type before the single-row placement below.
                ExecuteQuery("Update " & strMainTable & " set subgrouptotal = 0, grouptotal = 0", False, 180)
                ExecuteQuery("Update " & strMainTable & " set  type = 1 where balancesheettype  in (1,4)", False, 180)
                ExecuteQuery("Update " & strMainTable & " set  type = 2 where balancesheettype  in (2,3)", False, 180)

                strQuery = "Update " & strMainTable & " set subgrouptotal = SubGrpTotal " & _
                        " from " & strDumyTableName & _
                        " where Code = SubGroupAuto and acno = (Select max(acno) from " & strMainTable & _
                        " where SubGroupAuto = Code and Balancesheettype=btype)"
                ExecuteQuery(strQuery, False, 180)
                ' The group total goes on the highest account number within the group's last
                ' subgroup. That row sorts last in the group under the final ordering.
                strQuery = "Update " & strMainTable & " set grouptotal = MainGrpTotal " & _
                        " from " & strDumyTableName1 & _
                        " where Code = MainGroupCode and acno = (Select max(acno) from " & strMainTable & _
                        " where MainGroupCode = Code and Balancesheettype=btype and SubGroupIndex = SubGroupAut)"
                ExecuteQuery(strQuery, False, 180)
            End If

            ' In compressed form, only rows that carry a subgroup or group total are kept. Each
            ' kept row shows the subgroup name with account 0, so the result has one line per
            ' subgroup.
            If blnCompressed Then
                ExecuteQuery("delete from " & strMainTable & " where subgrouptotal=0 and grouptotal=0", False, 180)
                ExecuteQuery("update " & strMainTable & " set acno=0, Name=SubGroup", False, 180)
            End If

            iCompaies = 1
            ' Example: with pFiguresIn 2, 2,500,000 becomes 2.5. Only rbal and the two totals are
            ' scaled; opbal and pclg are not.
            If pFiguresIn = 1 Then
                iCompaies = 1000
            ElseIf pFiguresIn = 2 Then
                iCompaies = 1000000
            End If
            If iCompaies > 1 Then
                strQuery = "update " & strMainTable & " set rbal=rbal/" & iCompaies & ",subGrouptotal=subgrouptotal/" & iCompaies & ",grouptotal=grouptotal/" & iCompaies
                ExecuteQuery(strQuery, False, 180)
            End If

            ' Sorting by GroupIndex, SubGroupIndex and AcNo puts each total on the last row of its
            ' subgroup or group.
            dt = OpenDataTable("Select * from " & strMainTable & " Order By GroupIndex,SubGroupIndex,AcNo", strMainTable, False)
            Return dt

        Catch Ex As Exception
            ' Any failure is rethrown as the exception that LANVOVEXError returns, given the
            ' method name and gModuleName.
            Throw LANVOVEXError(Ex, "GenerateTrialBalanceWithPL", gModuleName, True)
        Finally
            ' Only names without a # prefix, which are the Oracle tables, are dropped here. The
            ' Nothing checks cover fields that were never assigned.
            If Not strTableName Is Nothing Then
                If Not strTableName.StartsWith("#") Then
                    DropTableExist(strTableName, True)
                End If
            End If

            If Not strDumyTableName Is Nothing Then
                If Not strDumyTableName.StartsWith("#") Then
                    DropTableExist(strDumyTableName, True)
                End If
            End If

            If Not strDumyTableName1 Is Nothing Then
                If Not strDumyTableName1.StartsWith("#") Then
                    DropTableExist(strDumyTableName1, True)
                End If
            End If

            If Not strMainTable Is Nothing Then
                If Not strMainTable.StartsWith("#") Then
                    DropTableExist(strMainTable, True)
                End If
            End If

            ' The drops above are issued before cnClose is called.
            cnClose()

            ' rsacctypes is Nothing if the method failed before the account-type query ran, so it
            ' is checked before it is cleared and disposed.
            If Not rsacctypes Is Nothing Then
                rsacctypes.Clear()
                rsacctypes.Dispose()
                rsacctypes = Nothing
            End If
        End Try

    End Function
#End Region


#End Region
End Class
