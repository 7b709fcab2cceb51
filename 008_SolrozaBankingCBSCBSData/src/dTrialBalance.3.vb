' Builds a trial balance report as a DataTable by staging general-ledger balances in a per-call
' work table, optionally converting them between currencies, and then assembling liability and
' asset sections. The staging SQL is chosen by three things: whether pDate matches the bank's
' working date (current GL tables) or not (dated Balances rows), whether the report is whole-bank,
' single-branch or grouped across branches, and whether the server is Oracle or SQL Server. The
' steps run in a fixed order, and each reads what the previous one wrote: stage balances, convert
' them, call CheckContraAccountNew, flip signs, call AdjustCurrency, build the liability side and
' then the asset side, merge the asset rows, write them back, scale the figures and re-read the
' result. The table names, the running Srno counter and the working and trial-balance dates live
' in class fields that the helper calls share. A Finally block drops the non-temporary work tables
' and closes the connection.
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Math
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums

Partial Public Class dTrialBalance
    Inherits DataCommon
    ''' <summary>
    ''' Returns the rows of strMainTable ordered by Srno. pBranchCode set to Nothing means a
    ''' whole-bank report. shBrColsolidated = 2 keeps per-branch rows, while 0 or 1 sums branches
    ''' into one row per account. pFiguresIn 1 or 2 scales the figures to thousands or millions.
    ''' dtPL is filled only when ShowPLInTrialBalance is 1. pCurrencyCode and pConsoleCurrency are
    ''' ByRef, so the quote-escaping below is visible to the caller.
    ''' </summary>
    Public Function GenerateTrialBalanceNew(ByVal pDate As Date, _
Optional ByVal pBranchCode As Object = Nothing, _
Optional ByRef pdblCurrRate As Double = 0, _
Optional ByRef pdblCurAdjAcNo As Double = 0, _
Optional ByRef pCurrencyCode As String = "", _
Optional ByRef pConsolidated As Boolean = False, _
Optional ByRef pConsoleCurrency As String = "", _
Optional ByRef pFiguresIn As Integer = 0, _
Optional ByRef pOffsiteBalance As Boolean = False, _
Optional ByVal blnLandscape As Boolean = False, _
Optional ByRef dtPL As DataTable = Nothing, _
Optional showZeroBalAc As Short = 0, _
Optional ByVal shBrColsolidated As Short = 2) As DataTable
        Dim vBnkPara As New dBankParameters
        Dim dtBank, dtReturn, dtAsset As DataTable
        Dim lngGL As Long
        Dim strGLTableName, strRbal, strConSelectSql, strConfig, conStr As String
        Dim blnOnLineTB As Boolean
        Dim vNewTrialBalDate As Object
        strGLTableName = ""
        conStr = ""
        strConfig = ""
        Try
            ' VB.Val keeps only the leading numeric part, so "12A" becomes 12 and non-numeric text
            ' becomes 0. The branch code is later spliced into SQL as a bare number.
            If Not IsNothing(pBranchCode) Then pBranchCode = VB.Val(pBranchCode)
            ' Doubles single quotes so the code can sit inside SQL string literals, for example
            ' O'X becomes O''X. Because the parameter is ByRef, the caller's variable is changed
            ' too.
            If Not pCurrencyCode Is Nothing Then pCurrencyCode = pCurrencyCode.Replace("'", "''")
            If Not pConsoleCurrency Is Nothing Then pConsoleCurrency = pConsoleCurrency.Replace("'", "''")
            ' Stays DBNull unless exactly one BankParameters row exists. A DBNull working date
            ' sends every later date test down the historical (dated balances) path.
            vNewTrialBalDate = System.DBNull.Value
            dtBank = vBnkPara.GetRecord()
            ' Only the exact string "1" enables the online views. A missing key gives Nothing,
            ' which is not equal to "1", so the plain GL tables are used.
            If System.Configuration.ConfigurationManager.AppSettings.Get("OnlineTB") = "1" Then
                blnOnLineTB = True
            Else
                blnOnLineTB = False
            End If
            vBnkPara = Nothing
            If Not dtBank Is Nothing Then
                ' Zero rows or more than one row leave the working date unknown, and vrWorkingDate
                ' keeps whatever value it held before.
                If dtBank.Rows.Count = 1 Then
                    vBankNature = VB.Val(dtBank.Rows(0)("BankNature").ToString)
                    vNewTrialBalDate = dtBank.Rows(0)("WorkingDate")
                    vrWorkingDate = vNewTrialBalDate
                Else
                    vNewTrialBalDate = System.DBNull.Value
                End If
            End If
            ' Resets the shared row counter that the asset-merge loops below continue numbering
            ' from.
            lngSrNo = 0
            ' Takes eight hex characters of a fresh Guid, for example "3f2a9c1b", so that
            ' concurrent runs get distinct work-table names.
            Dim strYYYY As String = Guid.NewGuid().ToString.Replace("-", "").Substring(0, 8)
            ' Oracle gets permanent tables, which the Finally block drops. SQL Server gets '#'
            ' session temp tables that also carry a 12-hour-clock timestamp; Finally skips these
            ' because their names start with '#'.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strMainTable = TableName & strYYYY.ToString
                strTableName = "TrialBal" & strYYYY.ToString
                strDumyTableName = "TrialBalAsset" & strYYYY.ToString
            Else
                strMainTable = "#TrialBalance" & Now.ToString("ddMMyyhhmmss") & strYYYY.ToString
                strTableName = "#TrialBal" & Now.ToString("ddMMyyhhmmss") & strYYYY.ToString
                strDumyTableName = "#TrialBalAsset" & Now.ToString("ddMMyyhhmmss") & strYYYY.ToString
            End If
            ' The landscape layout is the one later filled through columns 5 to 9 of the main
            ' table. The portrait layout appends asset rows instead.
            If Not blnLandscape Then
                CreateTableNew()
            Else
                CreateTable()
            End If
            ' IsDate on a Date value is always True, so pDate always replaces the working-date
            ' default here.
            vrTrialBalDate = vrWorkingDate
            If IsDate(pDate) Then
                vrTrialBalDate = pDate
            End If
            ' Live path: this runs when pDate equals the bank's working date. Given a valid date,
            ' this test and the one at the historical block are exact complements, so exactly one
            ' staging statement is built and executed.
            If Not IsDate(pDate) OrElse (IsDate(pDate) AndAlso Not IsDBNull(vNewTrialBalDate) AndAlso pDate = vNewTrialBalDate) Then
                ' Selects one of three modes: whole bank (no branch and shBrColsolidated = 2), a
                ' single branch (branch given and 2), or grouped (any value other than 2).
                If IsNothing(pBranchCode) And shBrColsolidated = 2 Then
                    ' The V-prefixed names are used when OnlineTB is on. Otherwise the plain GLPL
                    ' table is read.
                    If blnOnLineTB = True Then
                        strGLTableName = "VGLPL"
                    Else
                        strGLTableName = "GLPL"
                    End If

                    ' In before-initialisation mode the table name gets the report year as a
                    ' four-digit suffix, such as GLPL followed by the yyyy of pDate. If that table
                    ' does not exist, the name falls back to the same default as above.
                    If blnBalanceBeforePLInit = True Then
                        strGLTableName = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTableName, False) = False Then
                            If blnOnLineTB = True Then
                                strGLTableName = "VGLPL"
                            Else
                                strGLTableName = "GLPL"
                            End If
                        End If
                    End If

                    ' Both dialects yield the same columns: Actype, Name, currencycode,
                    ' BranchCode, Acno, ContraAcno, pclg, rbal, opBal, BalanceSheetType and
                    ' SubGroupAuto. Every later update and helper works on these columns. Only
                    ' actype 1 rows are kept, and rows with status 9 are excluded, with a null
                    ' status treated as 0.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, " & _
                        "NVL(g.PendingClg,0) as pclg, NVL(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal,G.BalanceSheetType, G.SubGroupAuto " & _
                        "from " & strGLTableName & " G, accounts a where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 "
                        ' Offsite rows are dropped unless pOffsiteBalance is True. A null
                        ' OffsiteBalance counts as 0, so such rows are kept.
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        ' In whole-bank live mode rbal comes from ClearBalance and pclg from
                        ' PendingClg. Every other mode sets pclg to 0.
                        strConSelectSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, " & _
                        "isnull(g.PendingClg,0) as pclg, isnull(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal,G.BalanceSheetType, G.SubGroupAuto into " & strTableName & _
                        " from " & strGLTableName & " G, accounts a where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 "
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                ElseIf shBrColsolidated = 2 Then
                    If blnOnLineTB = True Then
                        strGLTableName = "VBranchGLPL"
                    Else
                        strGLTableName = "BranchGLPL"
                    End If
                    If blnBalanceBeforePLInit = True Then
                        strGLTableName = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTableName, False) = False Then
                            If blnOnLineTB = True Then
                                strGLTableName = "VBranchGLPL"
                            Else
                                strGLTableName = "BranchGLPL"
                            End If
                        End If
                    End If
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto  " & _
                        "From " & strGLTableName & " G, accounts a, GLPL G2 where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 and g.BranchCode = " & pBranchCode
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strConSelectSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   into " & strTableName & _
                        " From " & strGLTableName & " G, accounts a, GLPL G2 where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 and g.BranchCode = " & pBranchCode
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                ElseIf shBrColsolidated <> 2 Then
                    If blnOnLineTB = True Then
                        strGLTableName = "VBranchGLPL"
                    Else
                        strGLTableName = "BranchGLPL"
                    End If

                    If blnBalanceBeforePLInit = True Then
                        strGLTableName = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTableName, False) = False Then
                            If blnOnLineTB = True Then
                                strGLTableName = "VBranchGLPL"
                            Else
                                strGLTableName = "BranchGLPL"
                            End If
                        End If
                    End If
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, 0 as ContraAcno, 0 as pclg, SUM(g.ClosingBalance) as rbal,SUM(g.OpeningBalance) as opBal, G2.BalanceSheetType, G2.SubGroupAuto  " & _
                            "From " & strGLTableName & " G, accounts a, GLPL G2 where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 and g.BranchCode <> 9999 "
                        ' In this Oracle text the bound is pBranchCode. A value of 0 keeps
                        ' branches at or below it, 1 keeps branches above it, and any other non-2
                        ' value applies no bound.
                        If shBrColsolidated = 0 Then
                            strConSelectSql &= " and g.BranchCode <= " & pBranchCode
                        ElseIf shBrColsolidated = 1 Then
                            strConSelectSql &= " and g.BranchCode > " & pBranchCode
                        End If
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strConSelectSql = "Select a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, 0 as ContraAcno, 0 as pclg, SUM(g.ClosingBalance) as rbal,SUM(g.OpeningBalance) as opBal, G2.BalanceSheetType, G2.SubGroupAuto   into " & strTableName & _
                            " From " & strGLTableName & " G, accounts a, GLPL G2 where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 and g.BranchCode <> 9999 "
                        ' The SQL Server text bounds the branches against the constant 5000
                        ' instead of pBranchCode.
                        If shBrColsolidated = 0 Then
                            strConSelectSql &= " and g.BranchCode <= 5000 "
                        ElseIf shBrColsolidated = 1 Then
                            strConSelectSql &= " and g.BranchCode > 5000 "
                        End If
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                End If
                ' The currency filter applies only to unconsolidated runs and compares codes in
                ' upper case. A Nothing code equals "" in VB, so no filter is added.
                If pConsolidated = False And pCurrencyCode <> "" Then
                    strConSelectSql &= " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper) & "') "
                End If
                ' The GROUP BY is required because grouped mode uses SUM. It must be appended
                ' after every WHERE condition, including the currency filter above.
                If shBrColsolidated <> 2 Then
                    strConSelectSql &= " Group by a.Actype, a.Name, a.currencycode, G.Acno, G2.BalanceSheetType, G2.SubGroupAuto"
                End If
                ' Runs the staging statement, which creates and fills strTableName in both
                ' dialects.
                Call ExecuteQuery(strConSelectSql, False, 180)
            End If
            ' Historical path: rbal and opBal come from the Balances row whose trndate equals
            ' pDate, joined to the account and branch. pclg is always 0 here.
            If IsDate(pDate) AndAlso (IsDBNull(vNewTrialBalDate) OrElse pDate <> vNewTrialBalDate) Then
                If IsNothing(pBranchCode) And shBrColsolidated = 2 Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strConSelectSql = "Create Table  " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " NVL(G.ContraAcno,0) as ContraAcno,  0 as pclg,  b.closingbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto  " & _
                            "from GLPL G, accounts a, Balances b  where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9  " & _
                            "and a.acno = b.acno and g.branchcode = b.branchcode  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strConSelectSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " isnull(G.ContraAcno,0) as ContraAcno,  0 as pclg,  b.closingbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto into " & strTableName & _
                            " from GLPL G, accounts a, Balances b  where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9  " & _
                            "and a.acno = b.acno and g.branchcode = b.branchcode  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If


                    ' When the year-suffixed table exists, the statement above is replaced
                    ' completely. rbal then comes from that table's Clearbalance, while opBal
                    ' still comes from Balances on pDate. If the table is missing, the Balances
                    ' statement stands.
                    If blnBalanceBeforePLInit = True Then
                        '''Balance as on Dec 31 (i.e. Balance before Init)
                        strGLTableName = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTableName, False) = True Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                                    " NVL(G.ContraAcno,0) as ContraAcno,  0 as pclg,  G.Clearbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto  " & _
                                                    "from " & strGLTableName & " G, Accounts a, Balances b  where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9  " & _
                                                    "and a.acno = b.acno and g.branchcode = b.branchcode  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                                ' The offsite condition is re-added here because the replacement
                                ' statement starts from scratch.
                                If pOffsiteBalance = False Then
                                    strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strConSelectSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                                " isnull(G.ContraAcno,0) as ContraAcno,  0 as pclg,  G.Clearbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto into " & strTableName & _
                                                 " from " & strGLTableName & " G, Accounts a, Balances b  where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9  " & _
                                                 "and a.acno = b.acno and g.branchcode = b.branchcode  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                                If pOffsiteBalance = False Then
                                    strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If
                            End If
                        End If
                    End If
                    ' This currency filter is appended to whichever of the two statements
                    ' survived.
                    If pConsolidated = False And pCurrencyCode <> "" Then
                        strConSelectSql &= " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper) & "') "
                    End If
                ElseIf shBrColsolidated = 2 Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " NVL(G.ContraAcno,0) as ContraAcno, " & _
                            " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   " & _
                            " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                            " and g.acno = b.acno " & _
                            " and NVL(a.status,0) <> 9 and g.BranchCode = " & pBranchCode & " and b.trndate = '" & _
                                                    GetDateStringForSQL(pDate, False) & "' " & _
                                    " and b.branchcode = " & pBranchCode
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strConSelectSql = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " isnull(G.ContraAcno,0) as ContraAcno, " & _
                            " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & strTableName & _
                            " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                            " and g.acno = b.acno " & _
                            " and IsNull(a.status,0) <> 9 and g.BranchCode = " & pBranchCode & " and b.trndate = '" & _
                                                    GetDateStringForSQL(pDate, False) & "' " & _
                                    " and b.branchcode = " & pBranchCode
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If


                    ' The year-table replacement has no Balances join and no trndate test. Both
                    ' rbal and opBal come from the year table, still limited to pBranchCode.
                    If blnBalanceBeforePLInit = True Then
                        '''Balance as on Dec 31 (i.e. Balance before Init)
                        strGLTableName = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTableName, False) = True Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                    " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   " & _
                                    " From " & strGLTableName & " G, accounts a, GLPL G2 " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                                    " and NVL(a.status,0) <> 9 and g.BranchCode = " & pBranchCode
                                If pOffsiteBalance = False Then
                                    strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strConSelectSql = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                    " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & _
                                    strTableName & " From " & strGLTableName & " G, accounts a, GLPL G2 " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                                    " and IsNull(a.status,0) <> 9 and g.BranchCode = " & pBranchCode
                                If pOffsiteBalance = False Then
                                    strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If
                            End If
                        End If
                    End If

                    '*********************************************************************************END OF BALANCE BEFORE INITIALISATION - 3005

                    If pConsolidated = False And pCurrencyCode <> "" Then
                        strConSelectSql &= " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper) & "') "
                    End If
                ElseIf shBrColsolidated <> 2 Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, " & _
                            "9999 as BranchCode, G.Acno,  0 as ContraAcno,  0 as pclg, " & _
                            "SUM(b.ClosingBalance) as rbal,SUM(b.OpeningBalance) as opBal, G2.BalanceSheetType, G2.SubGroupAuto    From " & _
                            "BranchGLPL G, accounts a , Balances b, GLPL G2  where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1  and g.acno = b.acno " & _
                            " and NVL(a.status,0) <> 9 and g.BranchCode <> 9999  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                            " and g.BranchCode = b.branchcode "
                        ' shBrColsolidated 0 keeps branches up to and including 5000, and 1 keeps
                        ' branches above 5000.
                        If shBrColsolidated = 0 Then
                            strConSelectSql &= " and g.BranchCode <= 5000 "
                        ElseIf shBrColsolidated = 1 Then
                            strConSelectSql &= " and g.BranchCode > 5000 "
                        End If
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strConSelectSql = " Select a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                            " 0 as ContraAcno,  0 as pclg, " & _
                            "SUM(b.ClosingBalance) as rbal,SUM(b.OpeningBalance) as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & strTableName & _
                            " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                            " and g.acno = b.acno " & _
                            " and IsNull(a.status,0) <> 9 and g.BranchCode <> 9999 " & _
                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                                        " and g.BranchCode = b.branchcode "
                        If shBrColsolidated = 0 Then
                            strConSelectSql &= " and g.BranchCode <= 5000 "
                        ElseIf shBrColsolidated = 1 Then
                            strConSelectSql &= " and g.BranchCode > 5000 "
                        End If
                        If pOffsiteBalance = False Then
                            strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If

                    ' The grouped year-table statement sums the year table's own balances with no
                    ' date filter, and applies the same branch bound and offsite rules.
                    If blnBalanceBeforePLInit = True Then
                        '''Balance as on Dec 31 (i.e. Balance before Init)
                        strGLTableName = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTableName, False) = True Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                strConSelectSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, " & _
                                        "9999 as BranchCode, G.Acno,  0 as ContraAcno,  0 as pclg, " & _
                                        "SUM(G.ClosingBalance) as rbal,SUM(G.OpeningBalance) as opBal, G2.BalanceSheetType, G2.SubGroupAuto    From " & _
                                        strGLTableName & " G, accounts a, GLPL G2 " & _
                                        " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                                        " and NVL(a.status,0) <> 9 and g.BranchCode <> 9999 "
                                If shBrColsolidated = 0 Then
                                    strConSelectSql &= " and g.BranchCode <= 5000 "
                                ElseIf shBrColsolidated = 1 Then
                                    strConSelectSql &= " and g.BranchCode > 5000 "
                                End If
                                If pOffsiteBalance = False Then
                                    strConSelectSql &= " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strConSelectSql = " Select a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                                    " 0 as ContraAcno,  0 as pclg, " & _
                                    "SUM(G.ClosingBalance) as rbal,SUM(G.OpeningBalance) as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & _
                                    strTableName & " From " & strGLTableName & " G, accounts a, GLPL G2 " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 1 " & _
                                    " and IsNull(a.status,0) <> 9 and g.BranchCode <> 9999 "
                                If shBrColsolidated = 0 Then
                                    strConSelectSql &= " and g.BranchCode <= 5000 "
                                ElseIf shBrColsolidated = 1 Then
                                    strConSelectSql &= " and g.BranchCode > 5000 "
                                End If
                                If pOffsiteBalance = False Then
                                    strConSelectSql &= " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If
                            End If
                        End If
                    End If
                    If pConsolidated = False And pCurrencyCode <> "" Then
                        strConSelectSql &= " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper) & "') "
                    End If
                End If
                ' Needed for the SUM columns of every grouped variant. G2 columns are listed
                ' because they are selected without aggregation.
                If shBrColsolidated <> 2 Then
                    strConSelectSql &= " Group by a.Actype, a.Name, a.currencycode, G.Acno, G2.BalanceSheetType, G2.SubGroupAuto"
                End If
                Call ExecuteQuery(strConSelectSql, False, 180)
            End If
            ' This default expression is handed to both side builders. It refers to the alias bg,
            ' which the SQL those helpers build must supply. The conversion blocks below replace
            ' it with a rate-adjusted form.
            strRbal = GetIsNullForSQL() & "(bg.closingbalance,0) as rbal "
            'Included conversion process here only instead at multiple places if object is passed during call of this function
            If pConsolidated = True And Not Trim(pConsoleCurrency) = "" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Dim strRateDateCond As String = ""
                    Dim strCurr As String = "currency"
                    strRbal = "Cast(" & GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code='" & pConsoleCurrency & "'),0) as Numeric(19,4)) as rbal "
                    ' A date other than the working date takes rates from currencyhistory rows
                    ' whose applcableratedate equals pDate. Otherwise the live Currency table is
                    ' used.
                    If IsDBNull(vNewTrialBalDate) OrElse pDate <> CDate(vNewTrialBalDate) Then
                        strCurr = "currencyhistory"
                        strRateDateCond = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        strRbal = "Cast(" & GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code='" & pConsoleCurrency & "'),0) as Numeric(19,4)) as rbal  "
                    End If
                    ' The WHERE ... IN clause limits the update to rows that have a matching rate
                    ' row. Without it, Oracle's row-value update would set unmatched rows to NULL.
                    ' A null rate is read as 0 here, and amounts are rounded to four places.
                    strConSelectSql = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from " & _
                             " accounts a, (select code,nvl(notrate,0) as notrate from " & strCurr & strRateDateCond & ") c  where t.acno = a.acno and a.currencycode = c.code) where t.acno in (select t.acno from " & _
                             " accounts a, (select code,nvl(notrate,0) as notrate from " & strCurr & strRateDateCond & ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "
                    Call ExecuteQuery(strConSelectSql, False, 180)
                    ' Reset because this second pass needs an AND clause, not the WHERE clause
                    ' used in the derived table above.
                    strRateDateCond = ""
                    If IsDBNull(vNewTrialBalDate) OrElse pDate <> CDate(vNewTrialBalDate) Then
                        strRateDateCond = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    ' Divides all three amounts by the target currency's rate, matched
                    ' case-insensitively, with a null rate treated as 1.
                    strConSelectSql = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strCurr & " where UPPER(code) = '" & pConsoleCurrency.ToUpper & "'" & strRateDateCond & "),4), pclg = round(pclg / (select NVL(notrate,1) from " & strCurr & " where UPPER(code) = '" & pConsoleCurrency.ToUpper & "'" & strRateDateCond & "),4), opbal = round(opbal / (select NVL(notrate,1) from " & strCurr & " where UPPER(code) = '" & pConsoleCurrency.ToUpper & "'" & strRateDateCond & "),4)"
                    Call ExecuteQuery(strConSelectSql, False, 180)

                Else
                    ' lngCcy holds ExecuteQuery's return value. Only a positive value switches the
                    ' rate source to the #TCCY123 snapshot of the day's historical rates;
                    ' otherwise the live currency table is kept.
                    Dim lngCcy As Long = 0
                    Dim strCurr As String = "currency"
                    strRbal = GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code='" & pConsoleCurrency & "'),0) as rbal "
                    If IsDBNull(vNewTrialBalDate) OrElse pDate <> CDate(vNewTrialBalDate) Then
                        strConSelectSql = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        lngCcy = ExecuteQuery(strConSelectSql, False, 180)
                        If lngCcy > 0 Then
                            strCurr = "#TCCY123"
                            strRbal = GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code='" & pConsoleCurrency & "'),0) as rbal "
                        End If
                    End If

                    ' The UPDATE ... FROM join changes only rows whose account currency has a rate
                    ' row in strCurr. Rows without one keep their staged amounts.
                    strConSelectSql = "update " & strTableName & " set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & strCurr & " c where t.acno = a.acno and a.currencycode = c.code"
                    Call ExecuteQuery(strConSelectSql, False, 180)
                    strConSelectSql = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strCurr & " where code = '" & pConsoleCurrency & "'), pclg = pclg / (select isnull(notrate,1) from currency where code = '" & pConsoleCurrency & "'), opbal = opbal / (select isnull(notrate,1) from currency where code = '" & pConsoleCurrency & "')"
                    Call ExecuteQuery(strConSelectSql, False, 180)

                End If
            End If

            'Included conversion process here only instead at multiple places if object is passed during call of this function
            If pConsolidated = False And Not Trim(pConsoleCurrency) = "" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Dim strRateDateCond As String = ""
                    Dim strCurr As String = "currency"
                    strRbal = "Cast(" & GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code='" & pConsoleCurrency & "'),0) as Numeric(19,4)) as rbal "
                    If IsDBNull(vNewTrialBalDate) OrElse pDate <> CDate(vNewTrialBalDate) Then
                        strCurr = "currencyhistory"
                        strRateDateCond = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        strRbal = "Cast(" & GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code='" & pConsoleCurrency & "'),0) as Numeric(19,4)) as rbal "
                    End If
                    strConSelectSql = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from " & _
                             " accounts a, (select code,nvl(notrate,0) as notrate from " & strCurr & strRateDateCond & ") c  where t.acno = a.acno and a.currencycode = c.code) where t.acno in (select t.acno from " & _
                             " accounts a, (select code,nvl(notrate,0) as notrate from " & strCurr & strRateDateCond & ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "
                    ' Rows are rounded to four places, as in the consolidated Oracle branch.
                    Call ExecuteQuery(strConSelectSql, False, 180)
                    strRateDateCond = ""
                    If IsDBNull(vNewTrialBalDate) OrElse pDate <> CDate(vNewTrialBalDate) Then
                        strRateDateCond = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    strConSelectSql = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strCurr & " where UPPER(code) = '" & pConsoleCurrency.ToUpper & "'" & strRateDateCond & "),4), pclg = round(pclg / (select NVL(notrate,1) from " & strCurr & " where UPPER(code) = '" & pConsoleCurrency.ToUpper & "'" & strRateDateCond & "),4), opbal = round(opbal / (select NVL(notrate,1) from " & strCurr & " where UPPER(code) = '" & pConsoleCurrency.ToUpper & "'" & strRateDateCond & "),4)"
                    Call ExecuteQuery(strConSelectSql, False, 180)
                Else
                    Dim lngCcy As Long = 0
                    Dim strCurr As String = "currency"
                    strRbal = GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from Currency where Code='" & pConsoleCurrency & "'),0) as rbal "
                    If IsDBNull(vNewTrialBalDate) OrElse pDate <> CDate(vNewTrialBalDate) Then
                        strConSelectSql = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        lngCcy = ExecuteQuery(strConSelectSql, False, 180)
                        If lngCcy > 0 Then
                            strCurr = "#TCCY123"
                            strRbal = GetIsNullForSQL() & "(bg.closingbalance * (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code=a.currencycode) /  (select " & GetIsNullForSQL() & "(notrate,1) from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "' And Code='" & pConsoleCurrency & "'),0) as rbal "
                        End If
                    End If

                    ' Multiplies by each account currency's rate, then the next statement divides
                    ' by the target currency's rate. Both steps take their rates from strCurr.
                    strConSelectSql = "update " & strTableName & " set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & strCurr & " c where t.acno = a.acno and a.currencycode = c.code"
                    Call ExecuteQuery(strConSelectSql, False, 180)
                    strConSelectSql = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strCurr & " where code = '" & pConsoleCurrency & "'), pclg = pclg / (select isnull(notrate,1) from " & strCurr & " where code = '" & pConsoleCurrency & "'), opbal = opbal / (select isnull(notrate,1) from " & strCurr & " where code = '" & pConsoleCurrency & "')"
                    Call ExecuteQuery(strConSelectSql, False, 180)

                End If
            End If

            ' Called after staging and conversion, and before the sign flip, so it sees converted
            ' amounts in their original sign.
            CheckContraAccountNew(False)
            ' Negates rbal only, not opBal or pclg, on rows whose BalanceSheetType is 1; for
            ' example -500 becomes 500. Running it twice would undo the flip.
            strConSelectSql = " update " & strTableName & " set rBal = rBal * -1 " & _
             " where " & _
             " BalanceSheetType = " & 1
            Call ExecuteQuery(strConSelectSql, False, 180)
            ' Whole-bank reports take no branch-specific action here.
            If IsNothing(pBranchCode) Then
                ''''Non Branch Wise Trial Balance (if Branch code not passed)

            Else
                '''' Branchwise Trial Balance for a specific branch
                Dim datBWorkingdate As Date = Me.ExecuteScalar("Select WorkingDate from BranchMaster where Code = " & pBranchCode, False)
                If pDate < datBWorkingdate Then
                End If
            End If

            ' Runs only for unconsolidated reports with a positive rate, after the sign flip.
            If pConsolidated = False And pdblCurrRate > 0 Then
                Call AdjustCurrency(pdblCurrRate)
            End If

            ' Object comparison under late binding treats a stored 1 as a match. DBNull or any
            ' other value leaves dtPL untouched.
            Dim l_ShowPL As Object = Me.ExecuteScalar("Select ShowPLInTrialBalance From BankParameters", False)
            If Not IsDBNull(l_ShowPL) AndAlso l_ShowPL = 1 Then
                ' GetTblPL receives the same date, branch and currency arguments, so the PL table
                ' reflects the same selection as the trial balance.
                dtPL = GetTblPL(pDate, vNewTrialBalDate, pBranchCode, pConsolidated, pCurrencyCode, pConsoleCurrency)
            Else
                l_ShowPL = 0
            End If
            ' The liability side is built before the asset side. A branch code of 0 means whole
            ' bank, and both calls receive the same strRbal expression chosen above.
            If IsNothing(pBranchCode) Then
                ''''Nornal TrialBalance on specific date
                Call CreateLiabilitySideNew(0, strRbal, showZeroBalAc, shBrColsolidated)
            Else
                ''''Nornal TrialBalance on specific date
                Call CreateLiabilitySideNew(VB.Val(pBranchCode), strRbal, showZeroBalAc, shBrColsolidated)
            End If
            If IsNothing(pBranchCode) Then
                CreateAssetSideNew(0, strRbal, showZeroBalAc, shBrColsolidated)
            Else
                CreateAssetSideNew(VB.Val(pBranchCode), strRbal, showZeroBalAc, shBrColsolidated)
            End If
            If pConsolidated = False And pdblCurrRate > 0 Then

            End If
            ' Both sections are read back ordered by srno. The asset rows are then merged into the
            ' main table in memory.
            dtReturn = OpenDataTable("Select * from " & strMainTable & " order by srno", strMainTable, False)
            dtAsset = OpenDataTable("Select * from " & strDumyTableName & " order by srno", strDumyTableName, False)
            Dim r, r1 As DataRow
            ' In portrait layout every asset row is appended to the main rows, continuing Srno
            ' from lngSrNo. For example, a counter of 40 gives the first asset row Srno 41. Null
            ' amounts in columns 2 to 4 become 0, and Flag is set to "Assets".
            If blnLandscape = False Then
                For Each r1 In dtAsset.Rows
                    r = dtReturn.NewRow
                    lngSrNo += 1
                    r("Srno") = lngSrNo
                    r(0) = r1(0)
                    r(1) = r1(1)
                    r(2) = IIf(IsDBNull(r1(2)), 0, r1(2))
                    r(3) = IIf(IsDBNull(r1(3)), 0, r1(3))
                    r(4) = IIf(IsDBNull(r1(4)), 0, r1(4))
                    r("Flag") = "Assets"
                    r("LineType") = IIf(IsDBNull(r1("LineType")), 0, r1("LineType"))
                    dtReturn.Rows.Add(r)
                Next r1
            Else
                ' In landscape layout asset rows are paired by position with the existing rows and
                ' written into columns 5 to 9. lngGL starts at 0 and advances once per asset row.
                For Each r1 In dtAsset.Rows
                    ' When the asset rows outnumber the existing rows, a padding row with code
                    ' 9999999, a blank name and zero amounts is added for the left side. Example:
                    ' 3 main rows and 5 asset rows gives two padding rows.
                    If dtReturn.Rows.Count = lngGL Then
                        r = dtReturn.NewRow
                        dtReturn.Rows.Add(r)
                        lngSrNo += 1
                        r("Srno") = lngSrNo
                        r(0) = 9999999
                        r(1) = " "
                        r(2) = 0
                        r(3) = 0
                        r(4) = 0
                    Else
                        r = dtReturn.Rows(lngGL)
                    End If
                    r(5) = r1(0)
                    r(6) = r1(1)
                    r(7) = IIf(IsDBNull(r1(2)), 0, r1(2))
                    r(8) = IIf(IsDBNull(r1(3)), 0, r1(3))
                    r(9) = IIf(IsDBNull(r1(4)), 0, r1(4))
                    lngGL = lngGL + 1
                    If lngGL < dtReturn.Rows.Count Then
                        r = dtReturn.Rows(lngGL)
                    Else
                        r = dtReturn.NewRow
                    End If
                Next r1
            End If
            ' Writes the merged rows back to strMainTable. This must happen before the scaling
            ' update and the final select, because both work on the database table rather than the
            ' DataTable.
            Call UpdateDataTableOpenConn(dtReturn)
            ' pFiguresIn 1 divides amount, subtotal and maintotal by 1,000, and 2 divides them by
            ' 1,000,000. For example, 2,500,000 is divided by 1,000,000. Any other value leaves
            ' the figures unchanged.
            Dim longcube As Long = 1
            If pFiguresIn = 1 Then
                longcube = 1000
            ElseIf pFiguresIn = 2 Then
                longcube = 1000000
            End If
            If longcube > 1 Then
                strConSelectSql = "update " & strMainTable & " set amount=amount/" & longcube & _
                    ",subtotal=subtotal/" & longcube & ",maintotal=maintotal/" & longcube
                Call ExecuteQuery(strConSelectSql, False, 180)
            End If

            ' Re-reads the table so that the caller sees the scaled figures. The returned table is
            ' a new object, separate from dtReturn, which is disposed in Finally.
            Return OpenDataTable("Select * from " & strMainTable & " ORDER BY Srno", strMainTable, False)
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError, tagged with this method's name. The
            ' Finally block still runs.
            Throw LANVOVEXError(ex, "GenerateTrialBalanceNew", gModuleName, True)
        Finally
            ' Only names without '#' (the Oracle permanent tables) are dropped explicitly. SQL
            ' Server '#' temp tables are left for their session. The Nothing checks apply because
            ' these are class fields.
            If Not strTableName Is Nothing Then
                If Not strTableName.StartsWith("#") Then
                    Call DropTableExist(strTableName, True)
                End If
            End If
            If Not strDumyTableName Is Nothing Then
                If Not strDumyTableName.StartsWith("#") Then
                    Call DropTableExist(strDumyTableName, True)
                End If
            End If
            If Not strMainTable Is Nothing Then
                If Not strMainTable.StartsWith("#") Then
                    Call DropTableExist(strMainTable, True)
                End If
            End If
            ' The connection is closed after the drops, so the drop calls run before it.
            cnClose()
            ' Local tables are cleared and disposed whether or not the call succeeded.
            If Not dtBank Is Nothing Then
                dtBank.Clear()
                dtBank.Dispose()
                dtBank = Nothing
            End If
            If Not dtReturn Is Nothing Then
                dtReturn.Rows.Clear()
                dtReturn.Dispose()
                dtReturn = Nothing
            End If
            If Not dtAsset Is Nothing Then
                dtAsset.Clear()
                dtAsset.Dispose()
                dtAsset = Nothing
            End If
        End Try
    End Function

End Class
