' Builds a trial balance for one date as a DataTable. It first creates a uniquely named work table
' from the live GL tables when the date is the working date, or from the daily Balances history
' otherwise. The rows cover the head office, one branch, or all branches summed together. Further
' statements then reshape that table in a fixed order, and a final SELECT reads it back. The work
' table and currency scratch table names are class fields that the Finally block drops before
' closing the connection. Option Strict Off allows the late-bound comparisons and conversions on
' the Object branch code.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility

Imports Solroza.CBS.Utilities
Imports System.Collections.Generic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Entities

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' Works entirely through SQL on the work table named in strTableName rather than in memory:
    ''' each later step reads columns that the first CREATE or SELECT INTO defined (NotRate, rbal,
    ''' rbalUSD, SubGroupTotal, GroupTotal, OffsiteBalance). pBankingMethid 2 with no branch selects
    ''' head-office GLPL rows; 0 and 1 restrict the all-branch case to branch codes up to or above
    ''' 5000. pStartDate is read only when GLPLOption is 4.
    ''' </summary>
    Public Function GetTrialBalanceForFenvelor(ByVal pDate As Date, ByVal pBranchCode As Object, ByVal pCurrencyCode As String, ByVal pConsoleCurrency As String, _
                                   ByVal pFiguresIn As Integer, ByVal pOffsiteBalance As Boolean, ByVal pWithPL As Boolean, ByVal pShowZeroBalanceAccoutns As Boolean, _
                                   ByVal GLPLOption As Short, ByVal blnLocalLanguage As Boolean, ByVal pBankingMethid As Short, _
                                   Optional ByVal pStartDate As Date = Nothing) As DataTable
        'Return the trial balance at given date.
        'pFiguresIn: 0 = Actual, 1 = '000s, 2 = '000,000s
        'pConsoleCurrency: if "" - then balance is shown in respective currency units. Otherwise it can be 'PKR' or 'USD'. and the balance is shown total in the respective currencies

        Dim lngTemp As Long
        ' Name of the GL source table; it may receive a four-digit year suffix when the
        ' year-specific table exists.
        Dim tblfrom As String
        ' Holds each SQL statement in turn; every ExecuteQuery call below runs whatever was last
        ' assigned here.
        Dim strSQL As String
        ' AcType filter fragment chosen from GLPLOption and pasted into every source query; for an
        ' option with no Case it stays Nothing, which VB concatenates as an empty string, so no
        ' AcType filter applies.
        Dim strOpt As String
        ' Date condition on currencyhistory used by the Oracle rate updates; it stays empty when
        ' pDate is the working date so the current currency table is used unfiltered.
        Dim strRat As String
        ' Name of the table or subquery source that rates are read from: currency, currencyhistory
        ' or the SQL Server scratch table #TCCY123.
        Dim strND As String
        ' ORDER BY clause chosen from bank nature and the currency filter, appended to the final
        ' SELECT.
        Dim strOrder As String
        tblfrom = ""
        strND = ""
        Try
            'Get the current nature of the bank i.e. Normal or Islamic. Affects which accounts are reported etc ...
            If Not pBranchCode Is Nothing AndAlso pBranchCode > 0 Then
                ' Branch-specific working date when a positive branch code is given. A branch code
                ' of 0 falls to the bank date here, but the later Not IsNothing tests still route
                ' it to the single-branch queries.
                vrWorkingDate = GetWorkingDate(CLng(pBranchCode))
            Else
                ' Bank-wide working date. Comparing pDate with it decides between the live GL path
                ' and the Balances history path, and between current and historical exchange
                ' rates.
                vrWorkingDate = getBankWorkingDate()
            End If
            ' Read once here; only the value 12 matters below, where it switches the sort to
            ' account number alone.
            vBankNature = GetBankNature()
            lngSrNo = 0
            'Changes to implement Menu Item TBCR for Fenvelor Bank
            'Append a random suffix to the Table name, so that Multiple Instances can be run
            strTableName = TableName & Guid.NewGuid().ToString("N").Substring(0, 8)
            ' Defaults the trial balance date to the working date before it is replaced with pDate
            ' just below.
            vrTrialBalDate = vrWorkingDate
            'If Given date is PastDate, previoud working day then deisplay balance of that past date
            If IsDate(pDate) Then vrTrialBalDate = pDate

            'Based on the nature of the bank, choose accounts that need to be covered in the Trial Balance
            Select Case GLPLOption
                ' With P&L included, income and balance sheet accounts are both taken. Accounts
                ' whose number is a GLAccountNumber of AccountType Code 2 rows are left out.
                Case 0  'default selection
                    If pWithPL Then
                        strOpt = " and a.AcType in (1,2) and A.AcNo not in (Select GLAccountNumber from AccountType where Code=2 and GLAccountNumber>0) "
                    Else
                        ' Without P&L only AcType 1 (balance sheet) accounts are taken.
                        strOpt = " and a.AcType=1 "
                    End If
                ' Same filter as option 0 with P&L, regardless of pWithPL.
                Case 1  'gl selection
                    strOpt = " and a.AcType in (1,2) and A.AcNo not in (Select GLAccountNumber from AccountType where Code=2 and GLAccountNumber>0) "
                ' Option 4 uses the wide filter too, because its opening-balance adjustment below
                ' needs the AcType 2 rows to be present in the work table.
                Case 4  'gl selection
                    strOpt = " and a.AcType in (1,2) and A.AcNo not in (Select GLAccountNumber from AccountType where Code=2 and GLAccountNumber>0) "
                ' Balance sheet only, regardless of pWithPL.
                Case 2  'bs selection
                    strOpt = " and a.AcType=1 "
                ' P&L accounts only.
                Case 3  'pl selection
                    strOpt = " and a.AcType=2 "
            End Select

            'Changes to implement Menu Item TBCR for Fenvelor Bank - 
            '2. System fail to retrieve monthly data from 1/1/2010 to 31/12/2010

            'Changes to implement Menu Item TBCR for Fenvelor Bank - 
            '3. System fail to retrieve monthly data from 1/1/2010 to 31/12/2011 for certain missing days due to holidays
            'Enhanced for SQL SERVER as well
            'Use the following tables for TrialBalance data retrieval
            '   BRANCHGLPL - for Branch wise Accounts.
            '   GLPL - for Head Office Accounts
            '   GLPLYYYY - Opening balance effect as of first of the year
            '   BALANCES - Daily Balances
            If pDate = vrWorkingDate Then
                'Need to Get from GLPL, Since Balances are updated daily
                If IsNothing(pBranchCode) And pBankingMethid = 2 Then
                    'Head Office GLPL Accounts
                    'Get from GLPL, Since Balances are updated daily
                    tblfrom = "GLPL"
                    'Changes to implement Menu Item TBCR for Fenvelor Bank
                    'Include Balances before the First day of the first year of the specified year - e.g. 2010
                    If blnBalanceBeforePLInit Then
                        ' Year-specific table name, GLPL followed by the four-digit year of pDate.
                        tblfrom = "GLPL" & pDate.ToString("yyyy")
                        ' Falls back to the plain GLPL table when the year table is absent, so the
                        ' query always has a source.
                        If Not CheckTableExists(tblfrom, False) Then tblfrom = "GLPL" 'The year specific table does NOT exist.  Use Normal table: GLPL
                    End If

                    ' Oracle creates the work table with CREATE TABLE AS SELECT and SQL Server
                    ' with SELECT INTO; both branches must produce the same column list because
                    ' later updates reference these columns by name. Head-office rows take
                    ' ClearBalance and their grouping columns directly from the GL table itself.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSQL = "Create Table " & strTableName & " AS " & _
                            "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            "NVL(G.ContraAcno,0) as ContraAcno,NVL(g.ClearBalance,0) as rbal, NVL(g.ClearBalance,0) as rbalUSD, " & _
                            "G.BalanceSheetType, G.SubGroupAuto, cast(0 as Number(19,4)) as SubGroupTotal, cast(0 as Number(19,4)) as GroupTotal," & _
                            "NVL(G.OffsiteBalance,0) as OffsiteBalance " & _
                            "from " & tblfrom & " G left outer join balancesheetsubgroupmst bg on bg.auto = g.subgroupauto, accounts a where a.acno = g.acno " & _
                            strOpt & " and NVL(a.status,0) <> 9 "
                    Else
                        strSQL = "Select bg.descr as Subgroupdesc , cast(0 as Money) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            "isnull(G.ContraAcno,0) as ContraAcno, isnull(g.ClearBalance,0) as rbal, isnull(g.ClearBalance,0) as rbalUSD, " & _
                            "G.BalanceSheetType, G.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal," & _
                            "IsNull(G.OffsiteBalance,0) as OffsiteBalance  into " & strTableName & " from " & tblfrom & " G left outer join balancesheetsubgroupmst bg on bg.auto = g.subgroupauto, accounts a where a.acno = g.acno " & _
                            strOpt & " and IsNull(a.status,0) <> 9 "
                    End If
                ElseIf Not IsNothing(pBranchCode) Then
                    'Specific Branch GLPL Accounts
                    'Get from GLPL, Since Balances are updated daily
                    tblfrom = "BranchGLPL"
                    'Changes to implement Menu Item TBCR for Fenvelor Bank
                    'Include Balances before the First day of the first year of the specified year - e.g. 2010
                    If blnBalanceBeforePLInit Then
                        ' Year-specific branch table, BranchGLPL followed by the four-digit year
                        ' of pDate.
                        tblfrom = "BranchGLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(tblfrom, False) Then tblfrom = "BranchGLPL" 'The year specific table does NOT exist.  Use Normal table: GLPL
                    End If

                    ' Branch rows take ClosingBalance from the branch table but BalanceSheetType
                    ' and SubGroupAuto from GLPL joined on AcNo, so an account present only in
                    ' BranchGLPL produces no row.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSQL = "Create Table " & strTableName & " AS " & _
                            "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate,a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            "NVL(G.ContraAcno,0) as ContraAcno, g.ClosingBalance as rbal,g.ClosingBalance as rbalUSD, " & _
                            "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance " & _
                            "From " & tblfrom & " G , accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                    Else
                        ' SQL Server equivalent of the single-branch query; the branch filter uses
                        ' CLng of pBranchCode, so a value that is not numeric raises an error
                        ' here.
                        strSQL = "Select bg.descr as Subgroupdesc ,cast(0 as Money) as NotRate,  a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            "isnull(G.ContraAcno,0) as ContraAcno, g.ClosingBalance as rbal,g.ClosingBalance as rbalUSD, " & _
                            "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance  into " & strTableName & " From " & tblfrom & " G , accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                    End If
                Else
                    'All Branch GLPL Accounts
                    'Get from GLPL, Since Balances are updated daily
                    tblfrom = "BranchGLPL"
                    'Changes to implement Menu Item TBCR for Fenvelor Bank
                    'Include Balances before the First day of the first year of the specified year - e.g. 2010
                    If blnBalanceBeforePLInit Then
                        tblfrom = "BranchGLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(tblfrom, False) Then tblfrom = "BranchGLPL" 'The year specific table does NOT exist.  Use Normal table: GLPL
                    End If

                    ' All-branch rows are summed per account. BranchCode is not grouped, so each
                    ' row carries the literal branch code 9999 instead.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSQL = "Create Table " & strTableName & " AS " & _
                            "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate,a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                            "NVL(G.ContraAcno,0) as ContraAcno, SUM(g.ClosingBalance) as rbal,SUM(g.ClosingBalance) as rbalUSD, " & _
                            "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance " & _
                            "From " & tblfrom & " G , accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " and NVL(a.status,0) <> 9 "
                    Else
                        ' SQL Server equivalent of the summed all-branch query; the GROUP BY is
                        ' appended after the optional branch range filter.
                        strSQL = "Select bg.descr as Subgroupdesc ,cast(0 as Money) as NotRate,  a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                            "isnull(G.ContraAcno,0) as ContraAcno, SUM(g.ClosingBalance) as rbal,SUM(g.ClosingBalance) as rbalUSD, " & _
                            "G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance  into " & _
                            strTableName & " From " & tblfrom & " G , accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " and IsNull(a.status,0) <> 9 "
                    End If

                    ' The range filter must be appended before the GROUP BY clause added below,
                    ' because WHERE conditions cannot follow GROUP BY. Any other method value adds
                    ' no filter.
                    If pBankingMethid = 0 Then
                        strSQL = strSQL & " and g.BranchCode <= 5000"
                    ElseIf pBankingMethid = 1 Then
                        strSQL = strSQL & " and g.BranchCode > 5000"
                    End If
                    ' Groups by every non-aggregated selected column except BranchCode, giving one
                    ' row per account per descriptive combination.
                    strSQL = strSQL & " group by bg.descr,a.Actype,a.Name, a.currencycode, G.Acno,G.ContraAcno,G2.BalanceSheetType, G2.SubGroupAuto,G.OffsiteBalance"
                End If
                ' Creates the work table for the working-date case; every step that follows reads
                ' from it.
                ExecuteQuery(strSQL, False, 180)
            End If
            ' Exclusive with the working-date test above, so exactly one of the two blocks creates
            ' the work table.
            If pDate <> vrWorkingDate Then
                'Need to Get from Balances, Since Balances are updated daily
                If IsNothing(pBranchCode) And pBankingMethid = 2 Then
                    'Head Office GLPL Accounts
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        'To Resolve ORA-00972 error
                        strSQL = "Create Table  " & strTableName & " AS " & _
                            "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " NVL(G.ContraAcno,0) as ContraAcno, " & _
                            " b.closingbalance as rbal,b.closingbalance as rbalUSD, G.BalanceSheetType, G.SubGroupAuto," & _
                            " cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance  " & _
                            "from GLPL G left outer join balancesheetsubgroupmst bg on bg.auto = g.subgroupauto, " & _
                            "accounts a, Balances b " & _
                            " where a.acno = g.acno " & _
                            strOpt & " and NVL(a.status,0) <> 9  and a.acno = b.acno and g.branchcode = b.branchcode " & _
                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    Else
                        ' Inner join to Balances on account, branch and trndate equal to pDate. An
                        ' account with no Balances row for that exact day is absent from the
                        ' result.
                        strSQL = "Select bg.descr as Subgroupdesc ,cast(0 as Money) as NotRate,  a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " isnull(G.ContraAcno,0) as ContraAcno, " & _
                            " b.closingbalance as rbal,b.closingbalance as rbalUSD, G.BalanceSheetType, G.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance  into " & strTableName & " from GLPL G left outer join balancesheetsubgroupmst bg on bg.auto = g.subgroupauto, " & _
                            "accounts a, Balances b " & _
                            " where a.acno = g.acno " & _
                            strOpt & " and IsNull(a.status,0) <> 9  and a.acno = b.acno and g.branchcode = b.branchcode " & _
                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    End If

                    'Changes to implement Menu Item TBCR for Fenvelor Bank
                    'Include Balances before the First day of the first year of the specified year - e.g. 2010
                    If blnBalanceBeforePLInit Then
                        'Append to PLGL Balance found in the specific year.
                        'A fake year based GLPL table is used because 
                        tblfrom = "GLPL" & pDate.ToString("yyyy")
                        ' The year-specific statement is built only when that table exists;
                        ' otherwise strSQL keeps the Balances query built above.
                        If CheckTableExists(tblfrom, False) Then 'else, there is no need to search.
                            'Found, Append Balances for the PL Accounts to the Final List.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                ' Takes Clearbalance from the year table, while the Balances join
                                ' on pDate still limits rows to accounts that have a balance row
                                ' for that day.
                                strSQL = "Create Table " & strTableName & " AS " & _
                                    "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                    " G.Clearbalance as rbal, G.Clearbalance as rbalUSD, G.BalanceSheetType, G.SubGroupAuto," & _
                                    " cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance " & _
                                    "   from " & tblfrom & " G left outer join balancesheetsubgroupmst bg on bg.auto = g.subgroupauto, " & _
                                    "Accounts a, Balances b " & _
                                    " where a.acno = g.acno " & _
                                    strOpt & " and NVL(a.status,0) <> 9  and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                    " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            Else
                                ' SQL Server form of the year-table statement, with the same join
                                ' and filter as the Oracle one.
                                strSQL = "Select bg.descr as Subgroupdesc ,cast(0 as Money) as NotRate,  a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                    " G.Clearbalance as rbal, G.Clearbalance as rbalUSD, G.BalanceSheetType, G.SubGroupAuto, " & _
                                    "cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance into " & strTableName & " from " & tblfrom & " G left outer join balancesheetsubgroupmst bg on bg.auto = g.subgroupauto, " & _
                                    "Accounts a, Balances b " & _
                                    " where a.acno = g.acno " & _
                                    strOpt & " and IsNull(a.status,0) <> 9  and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                    " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            End If
                        End If 'No GLPL### table, ignore this part of the code.
                    End If
                ElseIf Not IsNothing(pBranchCode) Then
                    'Specific Branch GLPL Accounts
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Single-branch history: both the BranchGLPL row and the Balances row are
                        ' restricted to the given branch code as well as to the pDate balance row.
                        strSQL = "Create Table " & strTableName & " AS " & _
                            "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " NVL(G.ContraAcno,0) as ContraAcno, " & _
                            " b.ClosingBalance as rbal,b.ClosingBalance as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance  " & _
                            " From BranchGLPL G, accounts a , Balances b, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " " & _
                            " and g.acno = b.acno " & _
                            " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode) & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & " and b.branchcode = " & CLng(pBranchCode)
                    Else
                        ' SQL Server form of the single-branch history query.
                        strSQL = " Select bg.descr as Subgroupdesc , cast(0 as Money) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                            " isnull(G.ContraAcno,0) as ContraAcno, " & _
                            " b.ClosingBalance as rbal,b.ClosingBalance as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance   into " & strTableName & _
                            " From BranchGLPL G, accounts a , Balances b, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " " & _
                            " and g.acno = b.acno " & _
                            " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode) & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & " and b.branchcode = " & CLng(pBranchCode)
                    End If

                    'Changes to implement Menu Item TBCR for Fenvelor Bank
                    'Include Balances before the First day of the first year of the specified year - e.g. 2010
                    If blnBalanceBeforePLInit Then
                        'Append to PLGL Balance found in the specific year.
                        'A fake year based BranchGLPL table is used because 
                        tblfrom = "BranchGLPL" & pDate.ToString("yyyy")
                        ' Same existence check as for head office, using the branch year table.
                        If CheckTableExists(tblfrom, False) Then 'else, there is no need to search.
                            'Found, Append Balances for the PL Accounts to the Final List.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                ' Takes ClosingBalance from the branch year table and has no
                                ' Balances join, so it does not depend on a balance row for pDate.
                                strSQL = "Create Table " & strTableName & " AS " & _
                                    "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                    " G.ClosingBalance as rbal,G.ClosingBalance as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto ,cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance " & _
                                    " From " & tblfrom & " G, accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                                    strOpt & " " & _
                                    " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                            Else
                                ' SQL Server form of the branch year-table statement.
                                strSQL = " Select bg.descr as Subgroupdesc , cast(0 as Money) as NotRate, a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                    " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                    " G.ClosingBalance as rbal,G.ClosingBalance as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto ,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance  into " & strTableName & " From " & tblfrom & " G, accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                                    strOpt & " " & _
                                    " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                            End If
                        End If 'No GLPL### table, ignore this part of the code.
                    End If

                Else
                    'All Branch GLPL Accounts
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' All-branch history sums each account's pDate closing balance across
                        ' branches, matching each branch's GL row to its own Balances row.
                        strSQL = "Create Table " & strTableName & " AS " & _
                            "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                            " NVL(G.ContraAcno,0) as ContraAcno, " & _
                            " SUM(b.ClosingBalance) as rbal,SUM(b.ClosingBalance) as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance  " & _
                            " From BranchGLPL G, accounts a , Balances b, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " " & _
                            " and g.acno = b.acno " & _
                            " and NVL(a.status,0) <> 9 and g.BranchCode = b.BranchCode  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                        ' Range filter precedes the GROUP BY for the same reason as in the
                        ' working-date path.
                        If pBankingMethid = 0 Then
                            strSQL = strSQL & " and g.branchcode <= 5000"
                        ElseIf pBankingMethid = 1 Then
                            strSQL = strSQL & " and g.branchcode > 5000"
                        End If
                        ' Same grouping columns as the working-date all-branch query, so both
                        ' paths yield one row per account with branch 9999.
                        strSQL = strSQL + " group by bg.descr,a.Actype,a.Name, a.currencycode, G.Acno,G.ContraAcno,G2.BalanceSheetType, G2.SubGroupAuto,G.OffsiteBalance"
                    Else
                        ' SQL Server form of the summed all-branch history query.
                        strSQL = " Select bg.descr as Subgroupdesc , cast(0 as Money) as NotRate, a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                            " isnull(G.ContraAcno,0) as ContraAcno, " & _
                            " SUM(b.ClosingBalance) as rbal,SUM(b.ClosingBalance) as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance  " & _
                            " into " & strTableName & " From BranchGLPL G, accounts a , Balances b, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                            " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                            strOpt & " " & _
                            " and g.acno = b.acno " & _
                            " and IsNull(a.status,0) <> 9 and g.BranchCode = b.BranchCode  and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                        ' Same branch range rule as the Oracle branch: 0 keeps codes up to 5000, 1
                        ' keeps codes above 5000.
                        If pBankingMethid = 0 Then
                            strSQL = strSQL & " and g.branchcode <= 5000"
                        ElseIf pBankingMethid = 1 Then
                            strSQL = strSQL & " and g.branchcode > 5000"
                        End If
                        ' GROUP BY appended last, after the optional range filter.
                        strSQL = strSQL + " group by bg.descr,a.Actype,a.Name, a.currencycode, G.Acno,G.ContraAcno,G2.BalanceSheetType, G2.SubGroupAuto,G.OffsiteBalance"
                    End If

                    'Changes to implement Menu Item TBCR for Fenvelor Bank
                    'Include Balances before the First day of the first year of the specified year - e.g. 2010
                    If blnBalanceBeforePLInit Then
                        'Append to PLGL Balance found in the specific year.
                        'A fake year based BranchGLPL table is used because 
                        tblfrom = "BranchGLPL" & pDate.ToString("yyyy")
                        ' Built only if the branch year table exists for pDate's year.
                        If CheckTableExists(tblfrom, False) Then 'else, there is no need to search.
                            'Found, Append Balances for the PL Accounts to the Final List.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                ' Sums ClosingBalance from the branch year table across branches,
                                ' with no Balances join.
                                strSQL = "Create Table " & strTableName & " AS " & _
                                    "Select bg.descr as Subgroupdesc , cast(0 as Number(19,4)) as NotRate, a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                                    " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                    " SUM(G.ClosingBalance) as rbal,SUM(G.ClosingBalance) as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto ,cast(0 as Number) as SubGroupTotal, cast(0 as Number) as GroupTotal,NVL(G.OffsiteBalance,0) as OffsiteBalance " & _
                                    " From " & tblfrom & " G, accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                                    strOpt & " " & _
                                    " and NVL(a.status,0) <> 9 "
                                ' Range filter again placed ahead of the GROUP BY.
                                If pBankingMethid = 0 Then
                                    strSQL = strSQL & " and g.branchcode <= 5000"
                                ElseIf pBankingMethid = 1 Then
                                    strSQL = strSQL & " and g.branchcode > 5000"
                                End If
                                ' Completes the Oracle year-table statement with the same grouping
                                ' as the other summed queries.
                                strSQL = strSQL + " group by bg.descr,a.Actype,a.Name, a.currencycode, G.Acno,G.ContraAcno,G2.BalanceSheetType, G2.SubGroupAuto,G.OffsiteBalance"
                            Else
                                ' SQL Server form of the summed branch year-table statement.
                                strSQL = " Select bg.descr as Subgroupdesc , cast(0 as Money) as NotRate, a.Actype, a.Name, a.currencycode, 9999 as BranchCode, G.Acno, " & _
                                    " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                    " SUM(G.ClosingBalance) as rbal,SUM(G.ClosingBalance) as rbalUSD, G2.BalanceSheetType, G2.SubGroupAuto ,cast(0 as Money) as SubGroupTotal, cast(0 as Money) as GroupTotal,IsNull(G.OffsiteBalance,0) as OffsiteBalance " & _
                                    " into " & strTableName & " From " & tblfrom & " G, accounts a, GLPL G2 left outer join balancesheetsubgroupmst bg on bg.auto = g2.subgroupauto " & _
                                    " where G.AcNo = G2.AcNo and a.acno = g.acno " & _
                                    strOpt & " " & _
                                    " and IsNull(a.status,0) <> 9 "
                                ' Branch range filter for the SQL Server year-table statement.
                                If pBankingMethid = 0 Then
                                    strSQL = strSQL & " and g.branchcode <= 5000"
                                ElseIf pBankingMethid = 1 Then
                                    strSQL = strSQL & " and g.branchcode > 5000"
                                End If
                                ' GROUP BY appended after the range filter.
                                strSQL = strSQL + " group by bg.descr,a.Actype,a.Name, a.currencycode, G.Acno,G.ContraAcno,G2.BalanceSheetType, G2.SubGroupAuto,G.OffsiteBalance"
                            End If
                        End If 'No GLPL### table, ignore this part of the code.
                    End If
                End If
                ' Creates the work table for the history case from whichever statement strSQL
                ' holds at this point.
                ExecuteQuery(strSQL, False, 180)
            End If

            ' Range trial balance: moves each currency's P&L opening balance onto a designated GL
            ' account and removes it from the P&L rows. Example: P&L accounts in one currency with
            ' rbal 100 and 150 and opBal 40 and 60 become 60 and 90, and the currency's
            ' GLAcNoForRangeTB account rises by 100.
            If GLPLOption = 4 Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' On SQL Server the leading # makes this a session temporary table. The Oracle
                    ' name is a real table that is dropped in Finally. Its random suffix keeps
                    ' separate runs apart.
                    strDumyTableName = "TrialBalCurr" & Guid.NewGuid().ToString("N").Substring(0, 8)
                Else
                    ' Time-stamped SQL Server scratch name; the leading # keeps it out of the
                    ' explicit drop in Finally.
                    strDumyTableName = "#TrialBalCurr" & Now.ToString("ddMMyyhhmmss")
                End If
                'Append Opening Balance at the given year beginning and remove Nature effect of Closing Balance
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' New column to hold each P&L account's opening balance at the start of the
                    ' range.
                    Call ExecuteQuery("alter table " & strTableName & " Add opBal Number(19,4)", False, 180)
                    ' For AcType 2 rows, takes openingbalance from the earliest Balances row on or
                    ' after pStartDate for the same branch and account. If none exists it uses the
                    ' account master's openingbalance, or 0.
                    Call ExecuteQuery("Update " & strTableName & " set opBal = nvl((select b.openingbalance from balances b where b.Branchcode=" & _
                                         strTableName & ".Branchcode and b.Acno=" & strTableName & ".acno and b.trndate=(select Min(b2.trndate) from balances b2 where b2.branchcode=b.branchcode and b2.acno=b.acno and b2.trndate >= '" & GetDateStringForSQL(pStartDate, False) & "')),(select nvl(a.openingbalance,0) from accounts a where a.acno=" & strTableName & ".Acno)) where actype=2", False, 180)
                    ' One row per currency with its total P&L opening balance and target GL
                    ' account; currencies without GLAcNoForRangeTB are left out and get no
                    ' adjustment.
                    Call ExecuteQuery("Create Table " & strDumyTableName & " as " & _
                                       "Select a.CurrencyCode,SUM(a.opBal) as opbal,c.GLAcNoForRangeTB  from " & strTableName & " a,Currency c " & _
                                       " where a.Actype = 2 And a.currencycode = c.code  and c.GLAcNoForRangeTB is not null" & _
                                       " group by a.CurrencyCode,c.GLAcNoForRangeTB", False, 180)
                    ' Adds the currency total to the matching GL account. The outer WHERE limits
                    ' the correlated update to matching accounts, so other rows are not set to
                    ' null.
                    Call ExecuteQuery("update " & strTableName & " tmp1 set rbal =  (select nvl(tmp1.rbal,0) + nvl(tmp2.opbal,0) " & _
                                      " from " & strDumyTableName & " tmp2 where tmp1.Acno=tmp2.GLAcNoForRangeTB)" & _
                                      " where  tmp1.acno in (select tmp1.acno from  " & strTableName & " tmp1," & strDumyTableName & " tmp2 where tmp1.Acno=tmp2.GLAcNoForRangeTB)", False, 180)
                    ' Removes the opening amount from each P&L row, only for currencies present in
                    ' the scratch table, leaving the movement since the range start.
                    Call ExecuteQuery("update " & strTableName & " set rbal = nvl(rbal,0) - nvl(opbal,0) " & _
                                      " where AcType=2 and CurrencyCode in (Select CurrencyCode From " & strDumyTableName & ")", False, 180)
                Else
                    ' SQL Server column for the range opening balance.
                    Call ExecuteQuery("alter table " & strTableName & " Add opBal money", False, 180)
                    ' SQL Server form of the opening lookup: TOP 1 ordered by trndate selects the
                    ' earliest row on or after pStartDate, with the same fallback to the account
                    ' master.
                    Call ExecuteQuery("Update " & strTableName & " set opBal = isnull((select top 1 b.openingbalance from balances b where b.Branchcode=" & _
                                        strTableName & ".Branchcode and b.Acno=" & strTableName & ".acno and b.TrnDate >= '" & GetDateStringForSQL(pStartDate, False) & "' order by b.trndate),(select isnull(a.openingbalance,0) from accounts a where a.acno=" & strTableName & ".Acno)) where actype=2", False, 180)
                    ' SELECT INTO creates the per-currency scratch table with the same grouping as
                    ' the Oracle branch.
                    Call ExecuteQuery("Select a.CurrencyCode,SUM(a.opBal) as opbal,c.GLAcNoForRangeTB  into " & strDumyTableName & " from " & strTableName & " a,Currency c " & _
                                        " where a.Actype = 2 And a.currencycode = c.code  and c.GLAcNoForRangeTB is not null" & _
                                        " group by a.CurrencyCode,c.GLAcNoForRangeTB", False, 180)
                    ' UPDATE FROM join adds each currency total to its GL account; unmatched rows
                    ' are untouched.
                    Call ExecuteQuery("update tmp1 set rbal = isnull(rbal,0) + isnull(tmp2.opbal,0) from " & strTableName & " tmp1,  " & strDumyTableName & " tmp2" & _
                                    " where tmp1.Acno=tmp2.GLAcNoForRangeTB", False, 180)
                    ' Subtracts opBal from P&L rows in adjusted currencies, as in the Oracle
                    ' branch.
                    Call ExecuteQuery("update " & strTableName & " set rbal = isnull(rbal,0) - isnull(opbal,0) " & _
                                        " where AcType=2 and CurrencyCode in (Select CurrencyCode From " & strDumyTableName & ")", False, 180)
                End If
            End If
            'If console currency is specified by caller, then update rbalusd balance with the console currency exchange rate
            If Trim$(pConsoleCurrency) <> "" Then
                ' Converts rbal into the console currency in two passes: multiply by the account
                ' currency rate, then divide by the console currency rate. Example: rbal 100 at
                ' rate 3 gives 300, and a console rate of 1.5 gives 200.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strRat = ""
                    ' Current rates come from currency; a past date switches to currencyhistory
                    ' filtered to that date.
                    strND = "currency"
                    If pDate <> CDate(vrWorkingDate) Then
                        strND = "currencyhistory"
                        strRat = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    'multiply the notrate with rbal(local balance) to get rbalusd(console currency balance) for aggregation 
                    strSQL = "update " & strTableName & " t set rbalUSD=(select round(t.rbal * c.notrate,4) from " & _
                        " accounts a, (select code,nvl(notrate,0) as notrate from " & strND & strRat & ") c  where t.acno = a.acno and a.currencycode = c.code) " & _
                    "where t.acno in (select t.acno from  accounts a, (select code,nvl(notrate,0) as notrate from " & strND & strRat & ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "
                    ' Rows whose currency has no rate row for the chosen source keep rbalUSD equal
                    ' to rbal because of the IN restriction.
                    ExecuteQuery(strSQL, False, 180)

                    ' Rebuilt with AND because this filter follows the WHERE on code in the next
                    ' statement.
                    strRat = ""
                    If pDate <> CDate(vrWorkingDate) Then
                        strRat = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    'divide by the conole currency not rate to get the console currency value
                    strSQL = "update " & strTableName & " set rbalUSD = round(rbalUSD / (select NVL(notrate,1) from " & _
                        strND & " where UPPER(code) = '" & Replace(pConsoleCurrency.ToUpper(), "'", "''") & "'" & strRat & "),4)"
                    ' Divides by the console currency rate with NVL defaulting to 1; the code
                    ' comparison is case-insensitive and quotes in the code are doubled.
                    ExecuteQuery(strSQL, False, 180)

                Else
                    lngTemp = 0

                    ' Defaults to current rates; replaced only when history rows exist for pDate.
                    strND = "currency"
                    'Get the Exchange Rate for the Day Ended Date (pDate).  DO not Use Current Exchange Rate
                    If pDate <> CDate(vrWorkingDate) Then
                        ' Removed first because SELECT INTO fails if the target table already
                        ' exists in the session.
                        DropTableExist("#TCCY123", False)
                        strSQL = "select code,isnull(notrate,0) as notrate into #TCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        ' The returned count is used to tell whether any history rates were
                        ' copied.
                        lngTemp = ExecuteQuery(strSQL, False, 180)
                        If lngTemp > 0 Then
                            ' With no history rows for pDate the current currency table is kept,
                            ' so conversion never runs against an empty rate set.
                            strND = "#TCCY123"
                        End If
                    End If

                    ' Stores the account currency rate in NotRate and the converted amount in
                    ' rbalUSD in one UPDATE FROM join.
                    strSQL = "update " & strTableName & " set NotRate = c.NotRate, rbalUSD = t.rbal * c.notrate from " & strTableName & " t, accounts a, " & strND & " c " & _
                    "where t.acno = a.acno and a.currencycode = c.code"
                    ExecuteQuery(strSQL, False, 180)

                    ' Divides by the console currency rate, defaulting to 1 when that rate is
                    ' null; a console code missing from the rate table makes the subquery return
                    ' no value.
                    strSQL = "update " & strTableName & " set rbalUSD = rbalUSD / (select isnull(notrate,1) from " & strND & " where code = '" & Replace(pConsoleCurrency, "'", "''") & "')"
                    ExecuteQuery(strSQL, False, 180)
                End If
            End If
            'update the balances to the figures in option (0 = Actual, 1 - 1000 etc)
            lngTemp = 1
            ' Scale divisor: 1 for actual figures, 1000 or 1000000 otherwise; any other pFiguresIn
            ' value leaves amounts unscaled.
            If pFiguresIn = 1 Then lngTemp = 1000
            If pFiguresIn = 2 Then lngTemp = 1000000

            ' Example: rbal 2500000 with pFiguresIn 2 becomes 2.5. The group total columns are
            ' divided too, although they are still 0 at this point.
            If lngTemp > 1 Then
                strSQL = "update " & strTableName & " set rbal=rbal/" & lngTemp & ",rbalUSD=rbalUSD/" & lngTemp & ",subGrouptotal=subgrouptotal/" & lngTemp & ",grouptotal=grouptotal/" & lngTemp
                ExecuteQuery(strSQL, False, 180)
            End If

            ' Replaces account names with GLPL NameLocal where that value is not null or blank.
            If blnLocalLanguage Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The Oracle update is restricted by IN to accounts with a non-blank local
                    ' name, so other names are not set to null.
                    strSQL = "update " & strTableName & " t set Name= (select NameLocal from  GLPL where acno = t.acno) " & _
                    "where t.acno in   (select t.acno  from " & strTableName & " t, GLPL g  where t.acno = g.acno and g.NameLocal is not null and trim(NameLocal) is not null ) "
                    ExecuteQuery(strSQL, False, 180)
                Else
                    ' SQL Server form using UPDATE FROM; blank local names are skipped with ltrim
                    ' and rtrim.
                    strSQL = "update " & strTableName & " set Name = g.NameLocal from " & strTableName & " t, GLPL g where t.acno = g.acno and g.NameLocal is not null and ltrim(rtrim(NameLocal)) <> '' "

                    ExecuteQuery(strSQL, False, 180)
                End If
            End If

            ' Adds the reporting columns used by range output; this runs after scaling, so Balance
            ' holds scaled figures.
            If GLPLOption = 4 Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("alter table " & strTableName & " Add Balance Number(19,4)", False, 180)
                    ExecuteQuery("alter table " & strTableName & " Add GroupCode int", False, 180)
                    ExecuteQuery("alter table " & strTableName & " Add SubGroupCode int", False, 180)
                Else
                    ' SQL Server also gets the group and subgroup description columns, filled
                    ' below only for that database.
                    ExecuteQuery("alter table " & strTableName & " Add Balance money", False, 180)
                    ExecuteQuery("alter table " & strTableName & " Add GroupCode int", False, 180)
                    ExecuteQuery("alter table " & strTableName & " Add SubGroupCode int", False, 180)
                    ExecuteQuery("alter table " & strTableName & " Add GrpDescr nvarchar(100)", False, 180)
                    ExecuteQuery("alter table " & strTableName & " Add SubGrpDescr nvarchar(100)", False, 180)
                End If
                ' Balance copies rbal after the opening adjustment, conversion and scaling.
                ExecuteQuery("update " & strTableName & " set Balance=rbal", False, 180)
                ' GroupCode comes from the subgroup master's GroupId, matched by SubGroupAuto;
                ' rows with no subgroup get null.
                ExecuteQuery("update " & strTableName & " set GroupCode= (select GroupId from BalancesheetSubGroupMst where Auto = " & strTableName & ".SubGroupAuto)", False, 180)
                ExecuteQuery("update " & strTableName & " set SubGroupCode= (select SubGroupCode from BalancesheetSubGroupMst where Auto = " & strTableName & ".SubGroupAuto)", False, 180)
                ' Descriptions are filled only here because the Oracle branch did not add those
                ' columns.
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ExecuteQuery("update " & strTableName & " set GrpDescr= (select Descr from BALANCESHEETGROUPMST where code = " & strTableName & ".Groupcode)", False, 180)
                    ExecuteQuery("update " & strTableName & " set SubGrpDescr= (select Descr from BalancesheetSubGroupMst where Auto = " & strTableName & ".SubGroupAuto)", False, 180)
                End If
            End If

            ' Bank nature 12 sorts by account number alone. Without a currency filter, the
            ' currency table's indexkey leads the sort; with a filter, currency code and account
            ' are enough.
            If vBankNature = 12 Then
                'Order by AcNO instead of Currencycode,Acno
                strOrder = " Order By AcNo "
            ElseIf pCurrencyCode = "" Then
                'add index key to the result set table
                ExecuteQuery("alter table " & strTableName & " add indexkey int", False, 180)
                'update the approriate index key using the currency against the result set
                ExecuteQuery("update " & strTableName & " set indexkey= (select indexkey from currency where code = " & strTableName & ".currencycode)", False, 180)
                'set the order by as index key
                strOrder = " Order By indexkey,CurrencyCode,AcNo "
            Else
                'Order by CurrencyCode,AcNo
                strOrder = " Order By CurrencyCode,AcNo "
            End If

            'return either the entire result set if including zero balance records or only those with balance
            If Not pShowZeroBalanceAccoutns Then
                ' The zero-balance test uses the database's null function and runs on the scaled
                ' rbal, not on rbalUSD.
                If pCurrencyCode = "" Then
                    GetTrialBalanceForFenvelor = OpenDataTable("Select * from " & strTableName & " where " & GetIsNullForSQL() & "(rbal,0) <> 0 " & strOrder, strTableName, False)
                Else
                    ' The currency filter doubles single quotes so the code stays a literal.
                    GetTrialBalanceForFenvelor = OpenDataTable("Select * from " & strTableName & " where " & GetIsNullForSQL() & "(rbal,0) <> 0 and CurrencyCode='" & Replace(pCurrencyCode, "'", "''") & "' " & strOrder, strTableName, False)
                End If
            Else
                If pCurrencyCode = "" Then
                    ' All rows are returned, including zero balances.
                    GetTrialBalanceForFenvelor = OpenDataTable("Select * from " & strTableName & strOrder, strTableName, False)
                Else
                    ' All rows for the requested currency, zero balances included.
                    GetTrialBalanceForFenvelor = OpenDataTable("Select * from " & strTableName & " where CurrencyCode='" & Replace(pCurrencyCode, "'", "''") & "' " & strOrder, strTableName, False)
                End If
            End If

        Catch ex As Exception
            ' Wraps the exception with the method and module names and rethrows it, so callers
            ' never get a partial table.
            Throw LANVOVEXError(ex, "GetTrialBalanceForFenvelor", gModuleName, True)

        Finally
            'remove the Trial Balance Table Creation
            If Not strTableName Is Nothing Then
                ' Runs on success and on failure. Names beginning with # are left for the session
                ' to drop, while other work tables are dropped explicitly.
                If Not strTableName.StartsWith("#") Then
                    Call DropTableExist(strTableName, True)
                End If
            End If
            ' Applies the same rule to the currency scratch table; on SQL Server its # name is
            ' never dropped here.
            If Not strDumyTableName Is Nothing Then
                If Not strDumyTableName.StartsWith("#") Then
                    Call DropTableExist(strDumyTableName, True)
                End If
            End If
            ' Closes the connection last, after the drops that need it.
            Call cnClose()
        End Try
    End Function
End Class
