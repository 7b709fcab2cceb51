' Builds a trial balance as a DataTable, either by handing the whole request to
' Proc_TrialBalance_SP or by staging rows in scratch tables whose names are kept in the shared
' fields strTableName, strMainTable and strDumyTableName. The staging path reads the bank's
' working date, then fills strTableName once: from the live GL tables when the requested date
' equals the working date, or from the Balances history otherwise. It then applies optional
' currency filtering, currency conversion and a sign flip. Next the class helpers
' CreateLiabilitySide and CreateAssetSide run, and the asset rows are merged into the main table
' either below it or beside it. The result is scaled to thousands or millions, read back, and
' Oracle's permanent scratch tables are dropped in the Finally block.
#Region "Imports"
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class dTrialBalance
    Inherits DataCommon

#Region "Functions/Methods"

    ''' <summary>
    ''' A Nothing pBranchCode means the whole bank, using the GLPL tables, while any other value is
    ''' read through Val as a branch number against the BranchGLPL tables. pFiguresIn 1 scales
    ''' amounts to thousands, 2 to millions, and any other value leaves them as they are.
    ''' pOffsiteBalance set to True keeps rows flagged as offsite. blnLandscape chooses both the
    ''' table layout, CreateTable or CreateTableNew, and how asset rows are merged at the end.
    ''' </summary>
    Public Function GenerateTrialBalance(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByRef pdblCurrRate As Double = 0, Optional ByRef pdblCurAdjAcNo As Double = 0, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByRef pFiguresIn As Integer = 0, Optional ByRef pOffsiteBalance As Boolean = False, Optional ByVal blnLandscape As Boolean = False) As DataTable
        Dim strSQLCom As String, strGLTable As String = "", strTemp As String = "", strAsOnDateTable As String = ""
        ' dtWorkingDate is an Object so it can hold DBNull.Value when no single bank-parameter row
        ' exists; every later date test checks IsDBNull before comparing it with pDate.
        Dim dtParam As DataTable, rowSRNo As DataRow, oBankParameters As dBankParameters, dtWorkingDate As Object
        Dim dtTB As DataTable, rowTB As DataRow
        Dim dtAssetSide As DataTable, dtAssetCount As DataTable, wcDesc As String
        Dim lngRows As Long, lngGLRows As Long, lngMainRow As Long, dblFigures As Long, blnSP As Boolean
        Try
            ' When the trial balance is configured to run by stored procedure, all arguments are
            ' passed on unchanged and none of the scratch-table code below runs. The Finally block
            ' still executes after this Return.
            blnSP = ExecuteByStoredProcedure(EnumClass.StoredProcedureType.TrialBalance)

            If blnSP Then
                Return Proc_TrialBalance_SP(pDate, pBranchCode, pdblCurrRate, pdblCurAdjAcNo, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape)
            End If

            dtWorkingDate = DBNull.Value
            oBankParameters = New dBankParameters
            dtParam = oBankParameters.GetRecord(Nothing)
            oBankParameters = Nothing
            ' The working date is taken only when the parameter table returns exactly one row.
            ' With no table, no rows or several rows, dtWorkingDate stays DBNull, and every later
            ' comparison then treats pDate as a historical date.
            If Not dtParam Is Nothing Then
                If dtParam.Rows.Count = 1 Then
                    dtWorkingDate = dtParam.Rows(0)("WorkingDate")

                    ' vrWorkingDate is updated only in the one-row case; otherwise it keeps
                    ' whatever value it already held, and that value feeds the default of
                    ' vrTrialBalDate below.
                    vrWorkingDate = dtWorkingDate
                Else
                    dtWorkingDate = DBNull.Value
                End If
            End If

            ' lngSrNo is a shared field, so it is reset on each call before the asset rows are
            ' numbered further down.
            lngSrNo = 0
            Dim sGuid As Guid
            sGuid = Guid.NewGuid
            ' The first 8 hex characters of a new GUID make the scratch-table names unique per
            ' call, so concurrent runs on Oracle, where these are ordinary tables, do not collide.
            wcDesc = sGuid.ToString.Replace("-", "").Substring(0, 8)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strMainTable = TableName & wcDesc.ToString
                strTableName = "TrialBal" & wcDesc.ToString
                strDumyTableName = "TrialBalAsset" & wcDesc.ToString
            Else
                ' On SQL Server the names start with "#", which makes them session-local temporary
                ' tables. A ddMMyyhhmmss timestamp is added ahead of the GUID part. The Finally
                ' block relies on the "#" prefix to skip dropping these tables.
                strMainTable = "#TrialBalance" & Now.ToString("ddMMyyhhmmss") & wcDesc.ToString
                strTableName = "#TrialBal" & Now.ToString("ddMMyyhhmmss") & wcDesc.ToString
                strDumyTableName = "#TrialBalAsset" & Now.ToString("ddMMyyhhmmss") & wcDesc.ToString
            End If

            ' The table names must be set before either create call, because the created tables
            ' and the later reads all use these fields.
            If Not blnLandscape Then
                CreateTableNew()
            Else
                CreateTable()
            End If

            'Print Trial Balance from the date provided
            vrTrialBalDate = vrWorkingDate
            If IsDate(pDate) Then
                vrTrialBalDate = pDate
            End If

            ' This block and the one at 127 use opposite conditions on the same values, so exactly
            ' one of them builds strTableName. This block runs when a working date exists and
            ' pDate equals it, which means the balances are read from the live GL tables rather
            ' than from Balances history.
            If Not IsDate(pDate) OrElse (IsDate(pDate) AndAlso Not IsDBNull(dtWorkingDate) AndAlso pDate = dtWorkingDate) Then
                If IsNothing(pBranchCode) Then
                    strGLTable = "GLPL"
                    'for Period Transfer - Make Year wise GLTables
                    If blnBalanceBeforePLInit Then
                        ' With blnBalanceBeforePLInit set, a year-specific table named GLPL plus
                        ' the four-digit year of pDate is preferred. The code falls back to plain
                        ' GLPL when CheckTableExists reports that table missing.
                        strGLTable = "GLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(strGLTable, False) Then
                            strGLTable = "GLPL"
                        End If
                    End If

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Oracle builds the scratch table with CREATE TABLE AS SELECT, while the
                        ' SQL Server branch does the same with SELECT INTO. Both keep only
                        ' accounts with actype 1 and a status other than 9, where a null status
                        ' counts as 0 and so is kept. In this whole-bank case rbal is the cleared
                        ' balance, pclg is the pending clearing amount and opBal comes from
                        ' accounts.
                        strSQLCom = "Create Table " & strTableName & " AS" & " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, NVL(g.PendingClg,0) as pclg, NVL(g.ClearBalance,0) as rbal,a.OpeningBalance as opBal" & " from " & strGLTable & " G, accounts a" & " where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 "  '[30/12/2016]
                        ' Rows with a non-zero OffsiteBalance are excluded unless the caller asks
                        ' for them. A null OffsiteBalance counts as 0, so such rows are kept.
                        If Not pOffsiteBalance Then
                            strSQLCom &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strSQLCom = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, isnull(g.PendingClg,0) as pclg, isnull(g.ClearBalance,0) as rbal,a.OpeningBalance as opBal into " & strTableName & " from " & strGLTable & " G, accounts a" & " where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 "   '[30/12/2016]
                        If Not pOffsiteBalance Then
                            strSQLCom &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                Else
                    ' For a single branch the BranchGLPL tables are used. Here pclg is fixed at 0,
                    ' and both rbal and opBal come from the branch GL row instead of from
                    ' accounts.
                    strGLTable = "BranchGLPL"
                    'for Period Transfer - Make Year wise GLTables
                    If blnBalanceBeforePLInit Then
                        strGLTable = "BranchGLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(strGLTable, False) Then
                            strGLTable = "BranchGLPL"
                        End If
                    End If

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Val turns the branch-code object into a number, so a non-numeric code
                        ' such as "abc" becomes 0 in the WHERE clause.
                        strSQLCom = "Create Table " & strTableName & " AS" & " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal " & " From " & strGLTable & " G, accounts a where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 and g.BranchCode = " & Val(pBranchCode)   '[30/12/2016]
                        If Not pOffsiteBalance Then
                            strSQLCom &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strSQLCom = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal  into " & strTableName & " From " & strGLTable & " G, accounts a where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 and g.BranchCode = " & Val(pBranchCode)   '[30/12/2016]
                        If Not pOffsiteBalance Then
                            strSQLCom &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If
                End If

                ' The currency filter applies only to a non-consolidated run with a currency code,
                ' and single quotes in the code are doubled. Rows of that currency are kept, and
                ' so is any account whose last six digits are a multiple of 100. For example,
                ' 9999001005100 has last six digits 5100, 5100 mod 1000 is 100, and 100 mod 100 is
                ' 0, so it passes. Oracle compares the code upper-cased; SQL Server compares it as
                ' stored.
                If Not pConsolidated And pCurrencyCode <> "" Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSQLCom &= " And (UPPER(a.currencycode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' or Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000)=0 or Mod(Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000),100)=0)"
                    Else
                        strSQLCom &= " And (a.currencycode='" & Trim(pCurrencyCode).Replace("'", "''") & "' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)"
                    End If
                End If

                ' Running this statement is what creates strTableName. Every update and helper
                ' call after this point depends on that table existing.
                lngRows = ExecuteQuery(strSQLCom, False, 180)


            End If


            ' For a date other than the working date, or when no working date is known, closing
            ' and opening balances are taken from Balances rows whose trndate equals pDate. pclg
            ' is forced to 0 because pending clearing is not taken from history.
            If (IsDate(pDate) AndAlso (IsDBNull(dtWorkingDate) OrElse pDate <> dtWorkingDate)) Then
                If IsNothing(pBranchCode) Then

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then    '-- [21/07/2018]
                        ' In the whole-bank case the Balances rows are matched on both acno and
                        ' branchcode, so each GL row picks up only its own branch's history for
                        ' pDate.
                        strSQLCom = "Create Table " & strTableName & " AS" & " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                    " 0 as pclg, " & _
                                    " b.closingbalance as rbal, b.openingbalance as opBal " & _
                                    " from GLPL G, accounts a, Balances b " & _
                                    " where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 " & _
                                    " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                    " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "     '[30/12/2016]


                        If Not pOffsiteBalance Then
                            strSQLCom &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strSQLCom = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                    " 0 as pclg, " & _
                                    " b.closingbalance as rbal, b.openingbalance as opBal into " & _
                                    strTableName & " from GLPL G, accounts a, Balances b " & _
                                    " where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 " & _
                                    " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                    " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "   '[30/12/2016]

                        If Not pOffsiteBalance Then
                            strSQLCom &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If

                    'for Period Transfer - Make Year wise GLTables
                    If blnBalanceBeforePLInit Then
                        ' When the year-specific table exists, the statement built above is
                        ' replaced entirely. rbal then comes from that table's Clearbalance, while
                        ' opBal still comes from Balances for pDate. The offsite filter is
                        ' appended again because the string was rebuilt.
                        strGLTable = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTable, False) Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then               '-- [21/07/2018]
                                strSQLCom = "Create Table " & strTableName & " AS" & " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                            " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                            " 0 as pclg, " & _
                                            " G.Clearbalance as rbal, b.openingbalance as opBal " & _
                                            " from " & strGLTable & " G, Accounts a, Balances b " & _
                                            " where a.acno = g.acno and a.actype = 1 and NVL(a.status,0) <> 9 " & _
                                            " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "     '[30/12/2016]
                                If Not pOffsiteBalance Then
                                    strSQLCom &= " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strSQLCom = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                            " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                            " 0 as pclg, " & _
                                            " G.Clearbalance as rbal, b.openingbalance as opBal into " & _
                                            strTableName & " from " & strGLTable & " G, Accounts a, Balances b " & _
                                            " where a.acno = g.acno and a.actype = 1 and IsNull(a.status,0) <> 9 " & _
                                            " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "  '[30/12/2016]
                                If Not pOffsiteBalance Then
                                    strSQLCom &= " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If
                            End If
                        End If
                    End If

                    If Not pConsolidated And pCurrencyCode <> "" Then
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then                       '-- [21/07/2018]
                            strSQLCom &= " And (UPPER(a.currencycode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' or Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000)=0 or Mod(Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000),100)=0)"
                        Else
                            strSQLCom &= " And (a.currencycode='" & Trim(pCurrencyCode).Replace("'", "''") & "' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)"
                        End If
                    End If

                    ' ORDER BY is added only after the currency filter, because it has to be the
                    ' last clause of the statement.
                    strSQLCom$ += " order by G.Acno, G.BranchCode "

                Else

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' For a branch on a historical date, Balances is restricted to the same
                        ' branch number and to pDate, and both balances are taken from it.
                        strSQLCom = " Create Table " & strTableName & " AS" & " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                    " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal " & _
                                    " From BranchGLPL G, accounts a , Balances b " & _
                                    " where a.acno = g.acno and a.actype = 1 " & _
                                    " and g.acno = b.acno " & _
                                    " and NVL(a.status,0) <> 9 and g.BranchCode = " & Val(pBranchCode) & _
                                    " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                                    " and b.branchcode = " & Val(pBranchCode)     '[30/12/2016]

                        If Not pOffsiteBalance Then
                            strSQLCom &= " and NVL(G.OffsiteBalance,0) = 0 "
                        End If
                    Else
                        strSQLCom = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                    " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal " & _
                                    " into " & strTableName & " From BranchGLPL G, accounts a , Balances b " & _
                                    " where a.acno = g.acno and a.actype = 1 " & _
                                    " and g.acno = b.acno " & _
                                    " and IsNull(a.status,0) <> 9 and g.BranchCode = " & Val(pBranchCode) & _
                                    " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                                    " and b.branchcode = " & Val(pBranchCode)   '[30/12/2016]

                        If Not pOffsiteBalance Then
                            strSQLCom &= " and IsNull(G.OffsiteBalance,0) = 0 "
                        End If
                    End If

                    'for Period Transfer - Make Year wise GLTables
                    If blnBalanceBeforePLInit Then
                        ' If a year-specific BranchGLPL table exists, the Balances join is dropped
                        ' and both balances come straight from that table, with no trndate
                        ' condition.
                        strGLTable = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strGLTable, False) Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then           '-- [21/07/2018]
                                strSQLCom = "Create Table " & strTableName & " AS" & " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                            " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                            " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal " & _
                                            " From " & strGLTable & " G, accounts a " & _
                                            " where a.acno = g.acno and a.actype = 1 " & _
                                            " and NVL(a.status,0) <> 9 and g.BranchCode = " & Val(pBranchCode)    '[30/12/2016]

                                If Not pOffsiteBalance Then
                                    strSQLCom &= " and NVL(G.OffsiteBalance,0) = 0 "
                                End If
                            Else
                                strSQLCom = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                            " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                            " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal " & _
                                            " into " & strTableName & " From " & strGLTable & " G, accounts a " & _
                                            " where a.acno = g.acno and a.actype = 1 " & _
                                            " and IsNull(a.status,0) <> 9 and g.BranchCode = " & Val(pBranchCode)

                                If Not pOffsiteBalance Then
                                    strSQLCom &= " and IsNull(G.OffsiteBalance,0) = 0 "
                                End If
                            End If
                        End If
                    End If

                    If Not pConsolidated And pCurrencyCode <> "" Then
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then           '-- [21/07/2018]
                            strSQLCom &= " And (UPPER(a.currencycode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' or Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) As Number),1000)=0 or Mod(Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000),100)=0)"
                        Else
                            strSQLCom &= " And (a.currencycode='" & Trim(pCurrencyCode).Replace("'", "''") & "' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)"
                        End If
                    End If

                End If

                lngRows = ExecuteQuery(strSQLCom, False, 180)
            End If

            '-- CONTRA CURRENCY Y AMOUNT WHEN DIFFERENT CURRENCY (Multicurrency) [16/04/2018]
            If pConsolidated And Not Trim(pConsoleCurrency) = "" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then      '-- [30/12/2016]  
                    strTemp = ""
                    strAsOnDateTable = "currency"

                    ' Rates come from the current currency table on the working date. For any
                    ' other date, or when the working date is unknown, they come from
                    ' currencyhistory rows whose applcableratedate equals pDate.
                    If IsDBNull(dtWorkingDate) OrElse pDate <> CDate(dtWorkingDate) Then
                        strAsOnDateTable = "currencyhistory"
                        strTemp = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    ' In this Oracle update the outer IN condition limits it to rows that have a
                    ' matching currency rate. Without it, Oracle would set rbal, pclg and opbal to
                    ' NULL for rows where the correlated subquery finds nothing. Each product is
                    ' rounded to 4 decimals.
                    strSQLCom = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from " & _
                                " accounts a, (select code,nvl(notrate,0) as notrate from " & strAsOnDateTable & strTemp & ") c " & _
                                " where t.acno = a.acno and a.currencycode = c.code) where t.acno in (select t.acno from " & _
                                " accounts a, (select code,nvl(notrate,0) as notrate from " & strAsOnDateTable & strTemp & ") c , " & strTableName & _
                                " t where t.acno = a.acno and a.currencycode = c.code) "

                    lngRows = ExecuteQuery(strSQLCom, False, 180)

                    strTemp = ""
                    If IsDBNull(dtWorkingDate) OrElse pDate <> CDate(dtWorkingDate) Then
                        strTemp = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    ' The second step divides every row by the console currency's rate, where a
                    ' null rate counts as 1, and rounds again to 4 decimals. The date condition is
                    ' rebuilt with "and" because it now follows an existing WHERE.
                    strSQLCom = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strAsOnDateTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strTemp & "),4), pclg = round(pclg / (select NVL(notrate,1) from " & strAsOnDateTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strTemp & "),4), " & _
                    "opbal = round(opbal / (select NVL(notrate,1) from " & strAsOnDateTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strTemp & "),4) "

                    lngRows = ExecuteQuery(strSQLCom, False, 180)

                Else         '-- IF SQL'
                    strAsOnDateTable = "currency"
                    lngGLRows = 0
                    If IsDBNull(dtWorkingDate) OrElse pDate <> CDate(dtWorkingDate) Then
                        ' On SQL Server the rates for pDate are copied into the temporary table
                        ' #TCCY123, which is dropped first if it already exists. That table is
                        ' used only when the copy reports a row count above zero; otherwise the
                        ' current currency table is used instead.
                        DropTableExist("#TCCY123", False)
                        strSQLCom = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        lngGLRows = ExecuteQuery(strSQLCom, False, 180)
                        If lngGLRows > 0 Then
                            strAsOnDateTable = "#TCCY123"
                        End If
                    End If

                    ' UPDATE ... FROM with a join changes only the rows that have a matching
                    ' currency code, so rows without a rate keep their amounts. Unlike the Oracle
                    ' path, no rounding is applied here.
                    strSQLCom = "update " & strTableName & " set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & strAsOnDateTable & " c where t.acno = a.acno and a.currencycode = c.code"
                    lngRows = ExecuteQuery(strSQLCom, False, 180)

                    strSQLCom = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strAsOnDateTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')" & ", pclg = pclg / (select isnull(notrate,1) from " & strAsOnDateTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')" & ", opbal = opbal / (select isnull(notrate,1) from " & strAsOnDateTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')"
                    lngRows = ExecuteQuery(strSQLCom, False, 180)
                End If
            End If

            '--[MULTI CURRENCY ROUND RBAL & OPBAL VALUES] [25/07/2018]
            If Not pConsolidated And Not Trim(pConsoleCurrency) = "" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then      '-- [30/12/2016]  
                    strTemp = ""
                    strAsOnDateTable = "currency"

                    If IsDBNull(dtWorkingDate) OrElse pDate <> CDate(dtWorkingDate) Then
                        strAsOnDateTable = "currencyhistory"
                        strTemp = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    strSQLCom = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from " & _
                                " accounts a, (select code,nvl(notrate,0) as notrate from " & strAsOnDateTable & strTemp & ") c " & _
                                " where t.acno = a.acno and a.currencycode = c.code) where t.acno in (select t.acno from " & _
                                " accounts a, (select code,nvl(notrate,0) as notrate from " & strAsOnDateTable & strTemp & ") c , " & strTableName & _
                                " t where t.acno = a.acno and a.currencycode = c.code) "

                    lngRows = ExecuteQuery(strSQLCom, False, 180)

                    strTemp = ""

                    If IsDBNull(dtWorkingDate) OrElse pDate <> CDate(dtWorkingDate) Then
                        strTemp = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    strSQLCom = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strAsOnDateTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strTemp & "),4), pclg = round(pclg / (select NVL(notrate,1) from " & strAsOnDateTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strTemp & "),4), " & _
                    "opbal = round(opbal / (select NVL(notrate,1) from " & strAsOnDateTable & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strTemp & "),4)"

                    lngRows = ExecuteQuery(strSQLCom, False, 180)

                Else         '-- IF SQL'
                    strAsOnDateTable = "currency"
                    lngGLRows = 0
                    If IsDBNull(dtWorkingDate) OrElse pDate <> CDate(dtWorkingDate) Then
                        DropTableExist("#TCCY123", False)
                        strSQLCom = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        lngGLRows = ExecuteQuery(strSQLCom, False, 180)
                        If lngGLRows > 0 Then
                            strAsOnDateTable = "#TCCY123"
                        End If
                    End If

                    strSQLCom = "update " & strTableName & " set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & strAsOnDateTable & " c where t.acno = a.acno and a.currencycode = c.code"
                    lngRows = ExecuteQuery(strSQLCom, False, 180)

                    strSQLCom = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strAsOnDateTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')" & ", pclg = pclg / (select isnull(notrate,1) from " & strAsOnDateTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')" & ", opbal = opbal / (select isnull(notrate,1) from " & strAsOnDateTable & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')"
                    lngRows = ExecuteQuery(strSQLCom, False, 180)
                End If
            End If

            ' CheckContraAccount is skipped when bTrialBalForAllBranches is set.
            If Not bTrialBalForAllBranches Then CheckContraAccount()
            ' rbal is negated for accounts above a fixed number threshold. For 9999001052000, the
            ' difference from 9999001000000 is 52000 and 52000 divided by 1000 is 52, which is
            ' above 50, so the value is flipped. For 9999001050999 the floor is 50, so rbal stays
            ' unchanged.
            strSQLCom = " update " & strTableName & " set rBal = rBal * -1 " & _
                        " where  floor((acno-9999001000000)/1000 )>50 "

            lngRows = ExecuteQuery(strSQLCom, False, 180)

            If IsNothing(pBranchCode) Then
            Else
                Dim dtBranchWorkingDate As Date
                ' The branch's working date is read from BranchMaster using the same Val
                ' conversion of the branch code.
                dtBranchWorkingDate = ExecuteScalar("Select WorkingDate from BranchMaster where Code = " & Val(pBranchCode), False)

                If pDate < dtBranchWorkingDate Then
                End If
            End If

            ' AdjustCurrency runs only for a non-consolidated run with a positive rate, after all
            ' currency conversion and the sign flip have been applied.
            If Not pConsolidated And pdblCurrRate > 0 Then
                AdjustCurrency(pdblCurrRate)
            End If

            'Dr/Cr calculation for Balance Row
            If IsNothing(pBranchCode) Then
                ' CreateLiabilitySide and CreateAssetSide are called in this order, with 0
                ' standing for the whole bank. The reads of strMainTable and strDumyTableName
                ' below expect those tables to be filled by this point.
                CreateLiabilitySide(0)
            Else
                CreateLiabilitySide(Val(pBranchCode))
            End If

            If IsNothing(pBranchCode) Then
                CreateAssetSide(0)
            Else
                CreateAssetSide(Val(pBranchCode))
            End If

            '--- Loading all the records

            If Not pConsolidated And pdblCurrRate > 0 Then
            Else
            End If

            ' The main table is loaded ordered by srno, so rows added below continue in that
            ' order.
            dtAssetSide = OpenDataTable("Select * from " & strMainTable & " order by srno", strMainTable, False)

            'Rows without Narration is added at the end, assign record number
            dtAssetCount = OpenDataTable("Select * from " & strDumyTableName & " order by srno", strDumyTableName, False)
            ' In portrait layout each asset row is appended below the existing rows with the next
            ' lngSrNo and the Flag "Assets". Null amounts become 0. Columns 0 to 4 are copied by
            ' position, so the asset table's first five columns must line up with the main table's
            ' first five.
            If Not blnLandscape Then     '-- IF PORTRAIT
                For Each rowTB In dtAssetCount.Rows
                    rowSRNo = dtAssetSide.NewRow
                    lngSrNo = lngSrNo + 1
                    rowSRNo("Srno") = lngSrNo
                    rowSRNo(0) = rowTB(0)     '-- AssetAcNo
                    rowSRNo(1) = rowTB(1)     '-- AssetAcDesc
                    rowSRNo(2) = IIf(IsDBNull(rowTB(2)), 0, rowTB(2))     '-- AssetClosingBal
                    rowSRNo(3) = IIf(IsDBNull(rowTB(3)), 0, rowTB(3))     '-- AssetPendingClg
                    rowSRNo(4) = IIf(IsDBNull(rowTB(4)), 0, rowTB(4))     '-- AssetOpenBal
                    rowSRNo("Flag") = "Assets"
                    rowSRNo("LineType") = IIf(IsDBNull(rowTB("LineType")), 0, rowTB("LineType"))
                    dtAssetSide.Rows.Add(rowSRNo)
                Next

            Else       '-- IF LANDSCAPE 
                ' In landscape layout asset rows fill columns 5 to 9 of the existing rows,
                ' starting at row 0, since lngMainRow starts at 0. If the main table has 3 rows
                ' and the asset table has 5, the first 3 asset rows go beside rows 0 to 2 and 2
                ' new rows are added for the rest.
                For Each rowTB In dtAssetCount.Rows
                    If dtAssetSide.Rows.Count = lngMainRow Then
                        rowSRNo = dtAssetSide.NewRow
                        dtAssetSide.Rows.Add(rowSRNo)
                        lngSrNo = lngSrNo + 1
                        rowSRNo("Srno") = lngSrNo
                        ' A new row added only to hold assets gets account number 9999999, a blank
                        ' description and zero amounts on the left-hand side.
                        rowSRNo(0) = 9999999      '-- AssetAcNo
                        rowSRNo(1) = " "           '-- AssetAcDesc
                        rowSRNo(2) = 0            '-- AssetClosingBal
                        rowSRNo(3) = 0            '-- AssetPendingClg
                        rowSRNo(4) = 0            '-- AssetOpenBal
                    Else
                        rowSRNo = dtAssetSide.Rows(lngMainRow)
                    End If

                    rowSRNo(5) = rowTB(0)
                    rowSRNo(6) = rowTB(1)
                    rowSRNo(7) = IIf(IsDBNull(rowTB(2)), 0, rowTB(2))
                    rowSRNo(8) = IIf(IsDBNull(rowTB(3)), 0, rowTB(3))
                    rowSRNo(9) = IIf(IsDBNull(rowTB(4)), 0, rowTB(4))
                    lngMainRow += 1
                    If lngMainRow < dtAssetSide.Rows.Count Then
                        rowSRNo = dtAssetSide.Rows(lngMainRow)
                    Else
                        rowSRNo = dtAssetSide.NewRow
                    End If
                Next
            End If


            ' Rows added or changed in dtAssetSide are passed to UpdateDataTableOpenConn before
            ' the scaling UPDATE and the final read. Both of those work on strMainTable in the
            ' database, not on dtAssetSide.
            UpdateDataTableOpenConn(dtAssetSide)

            ' For example, with pFiguresIn 2 the SQL divides amount, subtotal and maintotal by
            ' 1000000. With a value of 0 or any other value, no update runs.
            dblFigures = 1
            If pFiguresIn = 1 Then       'Figures are Thousand
                dblFigures = 1000
            ElseIf pFiguresIn = 2 Then      'Figures are Millions
                dblFigures = 1000000
            End If
            If dblFigures > 1 Then
                strSQLCom = "update " & strMainTable & " set amount=amount/" & dblFigures & ",subtotal=subtotal/" & dblFigures & ",maintotal=maintotal/" & dblFigures
                lngRows = ExecuteQuery(strSQLCom, False, 180)
            End If

            ' The returned table is read fresh from strMainTable in Srno order, so it includes the
            ' merged asset rows and the scaled amounts.
            dtTB = OpenDataTable("Select * from " & strMainTable & " ORDER BY Srno", strMainTable, False)


        Catch ex As Exception
            ' Every failure is wrapped by LANVOVEXError with the method and module names and
            ' rethrown, so the caller gets an exception rather than Nothing.
            Throw LANVOVEXError(ex, "GenerateTrialBalance", gModuleName, True)
        Finally
            ' Only names without "#" are dropped here, which covers Oracle's ordinary tables. SQL
            ' Server removes local temporary tables on its own when the session that created them
            ' ends.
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

            If Not strMainTable Is Nothing Then
                If Not strMainTable.StartsWith("#") Then
                    DropTableExist(strMainTable, True)
                End If
            End If

            ' The working DataTables are cleared and disposed after cnClose; dtTB is not disposed
            ' because it is the value returned to the caller.
            cnClose()

            If Not dtParam Is Nothing Then
                dtParam.Clear()
                dtParam.Dispose()
                dtParam = Nothing
            End If

            If Not dtAssetSide Is Nothing Then
                dtAssetSide.Rows.Clear()
                dtAssetSide.Dispose()
                dtAssetSide = Nothing
            End If

            If Not dtAssetCount Is Nothing Then
                dtAssetCount.Clear()
                dtAssetCount.Dispose()
                dtAssetCount = Nothing
            End If

        End Try
        ' dtTB holds the table read at 476.
        Return dtTB
    End Function

#End Region

End Class
