' Reads, inserts, updates and soft-deletes rows of the VaultMaster table, and builds reporting
' queries that join vaults to Accounts, GLPL, VaultType and BranchMaster. Every method builds SQL
' text and hands it to the inherited OpenDataTable, ExecuteQuery or UpdateDataTable. Any exception
' is rethrown through LANVOVEXError, tagged with the method name and gModuleName. Most queries
' hide soft-deleted rows by treating a null Status as 0 and rejecting 9. Text parameters are
' upper-cased and have single quotes doubled before they are spliced in, while numeric parameters
' are concatenated directly. No state is kept between calls.
Imports System.Data, System.Data.OracleClient
Imports System.Text, System.Math
Imports Solroza.Banking.CBS.Functions.basGeneral
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dVaultMaster : Inherits DataCommon

    ''' <summary>
    ''' Used as the table name in SQL, as the name of most returned DataTables, and as the key
    ''' passed to dbHelper.GetFieldNames and GetNextAutoNo.
    ''' </summary>
    Private Const TableName As String = "VaultMaster"
    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block so a rethrown error names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVaultMaster"

    ''' <summary>
    ''' Returns the row for one vault Code with the column list supplied by dbHelper.GetFieldNames.
    ''' A code whose Status is 9 gives an empty table rather than an error.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Long) As DataTable
        Dim vTable As DataTable = Nothing
        Dim vSql As String
        Try
            ' GetIsNullForSQL supplies the function name placed before (Status,0), so a null
            ' Status compares as 0 and the row is kept.
            vSql = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Code={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9 ", TableName, pCode)
            vTable = OpenDataTable(vSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return vTable
    End Function

    ''' <summary>
    ''' Gives each newly added row the next free Code, then saves all pending changes in dt in one
    ''' UpdateDataTable call. Modified and deleted rows keep their Code. For example, if
    ''' GetNextAutoNo returns 15 and dt holds two added rows, they receive 15 and 16.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim vRetVal As Boolean = False
        Try

            Dim vNextAcNo As Long
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is asked only once, at the first added row, and later added
                    ' rows count up from that value locally.
                    If vNextAcNo = 0 Then vNextAcNo = GetNextAutoNo(TableName, "Code")
                    dr("Code") = vNextAcNo
                    vNextAcNo = vNextAcNo + 1
                End If
            Next
            ' The Boolean result is whatever UpdateDataTable reports. The codes assigned above
            ' stay in dt's rows for the caller to read.
            vRetVal = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return vRetVal
    End Function
    ''' <summary>
    ''' Lists every non-deleted vault ordered by Code. Each of the four DR/CR flags becomes 'Y' only
    ''' when it equals 1, so 0 or null gives 'N'. InstrumentTypeDesc maps 1 to 6 to short labels and
    ''' is null for any other value, because the CASE has no ELSE.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim vTable As DataTable = Nothing
        Dim vSql As String
        Try
            vSql = String.Format("SELECT Code,AlphaCode,Description,case ORGDR when 1 then 'Y' else 'N' end ORGDR,case ORGCR when 1 then 'Y' else 'N' end ORGCR,case RESPDR when 1 then 'Y' else 'N' end RESPDR,case RESPCR when 1 then 'Y' else 'N' end RESPCR,InstrumentType,Status,EntryDate,EntryOpr,EntryNode,case InstrumentType when 1 then 'DD'  when 2 then 'MT'  when 3 then 'TT'  when 4 then 'HO'  when 5 then 'BC' when 6 then 'BILLS' end InstrumentTypeDesc FROM {0} WHERE " + GetIsNullForSQL() + "(Status,0) <> 9 ORDER BY Code", TableName)
            vTable = OpenDataTable(vSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Soft delete that sets Status to 9, which the Status filters in the other queries then hide.
    ''' It returns True whenever ExecuteQuery does not throw, even if no row had that Code.
    ''' </summary>
    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean
        Try
            Dim pSQL As String = "update VaultMaster set status = 9 where Code = " & pCode & " "
            ExecuteQuery(pSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Lists the vaults of one currency, excluding VaultBaseType 6, ordered by branch. Both sides
    ''' are compared upper-cased, so "usd" matches a stored 'USD'.
    ''' </summary>
    Public Function GetListForVaultTransfer(ByVal pCurrencyCode As String) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = String.Format("SELECT Code,BranchCode,GLAcNo FROM VaultMaster WHERE UPPER(CurrencyCode)='{0}' AND " & GetIsNullForSQL() & "(Status,0)<>9 AND VaultBaseType <> 6 ORDER BY BranchCode", _
                    pCurrencyCode.ToUpper.Replace("'", "''"))
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForVaultTransfer", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Returns base type 1 vaults of one branch and currency, with each GL account's name taken
    ''' from Accounts. A vault whose GLAcNo has no Accounts row drops out because of the inner join.
    ''' </summary>
    Public Function GetListForHCReceviePayment(ByVal pCurrencyCode As String, ByVal pBranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = String.Format("SELECT a.Code,a.GLAcNo,b.Name AS GLAcName FROM VaultMaster a,Accounts b WHERE " & _
                                               "a.GLAcNo=b.AcNo AND UPPER(a.CurrencyCode)='{0}' AND " & _
                                               "a.BranchCode={1} AND " & GetIsNullForSQL() & "(a.Status,0)<>9 AND a.VaultBaseType = 1 ORDER BY a.GLAcNo ", _
                                               pCurrencyCode.ToUpper.Replace("'", "''"), pBranchCode)
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForHCReceviePayment", gModuleName)
        End Try
        Return vTable
    End Function

    ''' <summary>
    ''' Returns the vaults matching a currency, vault type, base type and branch, with the branch
    ''' name, a text label for the base type and a vault type description.
    ''' </summary>
    Public Function GetListDescr(ByVal pCurr As String, ByVal VaultType As Integer, _
                        ByVal VaultBaseType As Integer, ByVal BranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String
            ' Subquery t takes each EN-US VaultType row and, through the outer join and the
            ' null-replacement function, uses the EN-GB description when one exists, otherwise the
            ' EN-US one.
            vSQL = " SELECT v.code,v.VaultBaseType,t.VaultType ,t.Description ,v.CurrencyCode,b.Code as BranchCode," & _
            "b.Name,v.GLAcno, " & _
            " case when v.VaultBaseType =1 then 'InCirculation'  " & _
            " when v.VaultBaseType =2 then 'Storage' when v.VaultBaseType =3 then 'NewNotes'  " & _
            " when v.VaultBaseType =4 then 'Destruction' when v.VaultBaseType =5 then 'FederalReserve'  " & _
            " when v.VaultBaseType =6 then 'MixedNotes' end as vBaseType " & _
            " FROM VaultMaster v ,(SELECT a.vaulttype as vaulttype," & GetIsNullForSQL() & "(b.Description,a.Description) AS Description,a.langid" & _
            " FROM VaultType a LEFT OUTER JOIN VaultType b ON a.vaulttype=b.vaulttype " & _
            " AND UPPER(b.LangID)='EN-GB' WHERE UPPER(a.LangID)='EN-US') t,BranchMaster b " & _
            " where v.VaultType = t.VaultType  and v.BranchCOde = b.code and " & GetIsNullForSQL() & "(v.Status,0) <> 9 and UPPER(v.CurrencyCode) = '" & pCurr.ToUpper.Replace("'", "''") & "' and v.VaultType = " & VaultType & _
            "   and v.VaultBaseType = " & VaultBaseType & " and v.BranchCode = " & BranchCode & "  "
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListDescr", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Returns the vault rows posted to the given GL account number. This query has no Status
    ''' filter, so soft-deleted vaults are included too.
    ''' </summary>
    Public Function GetGlAcno(ByVal pGLAcno As Double) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = String.Format("SELECT Code,vaultType,VaultBaseType,CurrencyCode,BranchCode,GLAcNo,Status,EntryDate,EntryOpr,EntryNode FROM {0} WHERE GLACNO = " & pGLAcno & "", _
                                               TableName)
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGlAcno", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Totals GLPL.ClearBalance per currency over the GL accounts behind non-deleted vaults whose
    ''' Accounts currency matches the vault currency.
    ''' </summary>
    Public Function GetCurrWiseVaultBalances() As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT v.CurrencyCode, SUM(v.ClearBalance) AS Balance FROM ( "
            ' DISTINCT on GL account, currency and balance counts a GL account shared by several
            ' vaults only once. For example, two vaults on GL 1001 with 500 and one vault on GL
            ' 1002 with 300 give a USD total of 800, not 1300.
            vSQL &= " SELECT DISTINCT a.GLAcNo,UPPER(a.CurrencyCode) CurrencyCode,c.ClearBalance FROM VaultMaster a,Accounts b,GLPL c WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
            vSQL &= " AND b.AcNo=a.GLAcNo AND UPPER(b.CurrencyCode)=UPPER(a.CurrencyCode) AND c.AcNo=a.GLAcNo "
            vSQL &= " ) v GROUP BY v.CurrencyCode ORDER BY v.CurrencyCode "
            vTable = OpenDataTable(vSQL, "Vault Balances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrWiseVaultBalances", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Same per-currency totals as the overload above, limited to the vaults of one branch.
    ''' </summary>
    Public Function GetCurrWiseVaultBalances(ByVal pBranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT v.CurrencyCode, SUM(v.ClearBalance) AS Balance FROM ( "
            vSQL &= " SELECT DISTINCT a.GLAcNo,UPPER(a.CurrencyCode) CurrencyCode,c.ClearBalance FROM VaultMaster a,Accounts b,GLPL c WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.BranchCode=" & pBranchCode
            vSQL &= " AND b.AcNo=a.GLAcNo AND UPPER(b.CurrencyCode)=UPPER(a.CurrencyCode) AND c.AcNo=a.GLAcNo "
            vSQL &= " ) v GROUP BY v.CurrencyCode ORDER BY v.CurrencyCode "
            vTable = OpenDataTable(vSQL, "Vault Balances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrWiseVaultBalances", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Totals balances per VaultBaseType within one currency and adds a text label for each type.
    ''' The DISTINCT counts a shared GL account once per base type, in the same way as the currency
    ''' totals.
    ''' </summary>
    Public Function GetBaseTypeWiseVaultBalances(ByVal pCurrencyCode As String) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT v.VaultBaseType,CASE v.VaultBaseType WHEN 1 THEN 'Incirculation' WHEN 2 THEN 'Storage' WHEN 3 THEN 'New Notes' WHEN 4 THEN 'Destruction' WHEN 5 THEN 'Federal Reserve' WHEN 6 THEN 'Mixed Notes' END AS BaseTypeDesc, SUM(v.ClearBalance) AS Balance FROM ( "
            vSQL &= " SELECT DISTINCT a.VaultBaseType,a.GLAcNo,c.ClearBalance FROM VaultMaster a,Accounts b,GLPL c WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
            vSQL &= " AND b.AcNo=a.GLAcNo AND UPPER(b.CurrencyCode)=UPPER(a.CurrencyCode) AND c.AcNo=a.GLAcNo AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' "
            vSQL &= " ) v GROUP BY v.VaultBaseType ORDER BY v.VaultBaseType "
            vTable = OpenDataTable(vSQL, "Vault Balances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeWiseVaultBalances", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Same per-base-type totals as the overload above, limited to one branch.
    ''' </summary>
    Public Function GetBaseTypeWiseVaultBalances(ByVal pCurrencyCode As String, ByVal pBranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT v.VaultBaseType,CASE v.VaultBaseType WHEN 1 THEN 'Incirculation' WHEN 2 THEN 'Storage' WHEN 3 THEN 'New Notes' WHEN 4 THEN 'Destruction' WHEN 5 THEN 'Federal Reserve' WHEN 6 THEN 'Mixed Notes' END AS BaseTypeDesc, SUM(v.ClearBalance) AS Balance FROM ( "
            vSQL &= " SELECT DISTINCT a.VaultBaseType,a.GLAcNo,c.ClearBalance FROM VaultMaster a,Accounts b,GLPL c WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.BranchCode=" & pBranchCode
            vSQL &= " AND b.AcNo=a.GLAcNo AND UPPER(b.CurrencyCode)=UPPER(a.CurrencyCode) AND c.AcNo=a.GLAcNo AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' "
            vSQL &= " ) v GROUP BY v.VaultBaseType ORDER BY v.VaultBaseType "
            vTable = OpenDataTable(vSQL, "Vault Balances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeWiseVaultBalances", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Returns one detail row per vault for a given base type and currency across all branches,
    ''' with branch name, EN-US vault type description, account name and clear balance. There is no
    ''' DISTINCT here, so a GL account shared by two vaults appears on both rows.
    ''' </summary>
    Public Function GetBaseTypeAndCurrWiseVaultBalances(ByVal pVaultBaseType As Short, ByVal pCurrencyCode As String) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT a.BranchCode,e.Name AS BranchName,a.Code,b.Description,a.GlAcNo,c.Name AS AcName,d.ClearBalance "
            vSQL &= " FROM VaultMaster a, VaultType b , Accounts c, GLPL d, BranchMaster e "
            vSQL &= " WHERE a.VaultType=b.VaultType AND a.VaultBaseType=" & pVaultBaseType _
            & " AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
            vSQL &= " AND UPPER(b.LangID)='EN-US' AND c.AcNo=a.GLAcNo AND d.AcNo=a.GLAcNo AND UPPER(c.CurrencyCode)=UPPER(a.CurrencyCode) AND a.BranchCode=e.Code "
            vSQL &= " ORDER BY a.BranchCode,a.VaultType "
            vTable = OpenDataTable(vSQL, "Vault Balances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeAndCurrWiseVaultBalances", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Same detail rows as the overload above, restricted to one branch.
    ''' </summary>
    Public Function GetBaseTypeAndCurrWiseVaultBalances(ByVal pVaultBaseType As Short, ByVal pCurrencyCode As String, ByVal pBranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT a.BranchCode,e.Name AS BranchName,a.Code,b.Description,a.GlAcNo,c.Name AS AcName,d.ClearBalance "
            vSQL &= " FROM VaultMaster a, VaultType b , Accounts c, GLPL d, BranchMaster e "
            vSQL &= " WHERE a.VaultType=b.VaultType AND a.VaultBaseType=" & pVaultBaseType _
            & " AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.BranchCode=" & pBranchCode
            vSQL &= " AND UPPER(b.LangID)='EN-US' AND c.AcNo=a.GLAcNo AND d.AcNo=a.GLAcNo AND UPPER(c.CurrencyCode)=UPPER(a.CurrencyCode) AND a.BranchCode=e.Code "
            vSQL &= " ORDER BY a.BranchCode,a.VaultType "
            vTable = OpenDataTable(vSQL, "Vault Balances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeAndCurrWiseVaultBalances", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Lists every non-deleted vault in every currency and branch, with its balance and labels,
    ''' ordered so rows group by currency, then base type, then branch. A vault missing a matching
    ''' Accounts, GLPL, BranchMaster or EN-US VaultType row is left out.
    ''' </summary>
    Public Function GetHOVaultBalancesView() As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT a.CurrencyCode,a.VaultBaseType, "
            vSQL &= " CASE a.VaultBaseType WHEN 1 THEN 'Incirculation' WHEN 2 THEN 'Storage' WHEN 3 THEN 'New Notes' WHEN 4 THEN 'Destruction' WHEN 5 THEN 'Federal Reserve' WHEN 6 THEN 'Mixed Notes' END AS BaseTypeDesc "
            vSQL &= " ,a.BranchCode,e.Name AS BranchName,a.Code,b.Description,a.GlAcNo,c.Name AS AcName,d.ClearBalance "
            vSQL &= " FROM VaultMaster a, VaultType b , Accounts c, GLPL d, BranchMaster e  "
            vSQL &= " WHERE a.VaultType=b.VaultType AND " & GetIsNullForSQL() & "(a.Status,0) <> 9  AND UPPER(b.LangID)='EN-US' "
            vSQL &= " AND c.AcNo=a.GLAcNo AND d.AcNo=a.GLAcNo AND UPPER(c.CurrencyCode)=UPPER(a.CurrencyCode) AND a.BranchCode=e.Code "
            vSQL &= " ORDER BY a.CurrencyCode,a.VaultBaseType,a.BranchCode,a.VaultType "
            vTable = OpenDataTable(vSQL, "VaultBalances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOVaultBalancesView", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Same layout as GetHOVaultBalancesView for one branch, so the ordering drops BranchCode.
    ''' </summary>
    Public Function GetBranchVaultBalancesView(ByVal pBranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = " SELECT a.CurrencyCode,a.VaultBaseType, "
            vSQL &= " CASE a.VaultBaseType WHEN 1 THEN 'Incirculation' WHEN 2 THEN 'Storage' WHEN 3 THEN 'New Notes' WHEN 4 THEN 'Destruction' WHEN 5 THEN 'Federal Reserve' WHEN 6 THEN 'Mixed Notes' END AS BaseTypeDesc "
            vSQL &= " ,a.BranchCode,e.Name AS BranchName,a.Code,b.Description,a.GlAcNo,c.Name AS AcName,d.ClearBalance "
            vSQL &= " FROM VaultMaster a, VaultType b , Accounts c, GLPL d, BranchMaster e  "
            vSQL &= " WHERE a.BranchCode=" & pBranchCode & " AND a.VaultType=b.VaultType AND " & GetIsNullForSQL() & "(a.Status,0) <> 9  AND UPPER(b.LangID)='EN-US' "
            vSQL &= " AND c.AcNo=a.GLAcNo AND d.AcNo=a.GLAcNo AND UPPER(c.CurrencyCode)=UPPER(a.CurrencyCode) AND a.BranchCode=e.Code "
            vSQL &= " ORDER BY a.CurrencyCode,a.VaultBaseType,a.VaultType "
            vTable = OpenDataTable(vSQL, "VaultBalances")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchVaultBalancesView", gModuleName)
        End Try
        Return vTable
    End Function

    ''' <summary>
    ''' Lists the non-deleted vaults of one branch and currency with their EN-US type description
    ''' and GL account name.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = "SELECT a.Code,b.Description,a.GLAcNo,c.Name AS AcName FROM VaultMaster a,VaultType b,Accounts c "
            vSQL &= " WHERE a.VaultType=b.VaultType AND UPPER(b.LangID)='EN-US' AND a.BranchCode=" _
            & pBranchCode & " AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.GLAcNo=c.AcNo ORDER BY a.Code "
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return vTable
    End Function

    ''' <summary>
    ''' Lists base type 1 vaults of a branch for open/close handling, labelling Status 1 as Open and
    ''' 2 as Close.
    ''' </summary>
    Public Function GetVaultOprList(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String, ByVal oprMode As Short, Optional ByVal pCheckAutho As Boolean = False) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = "SELECT a.Code,b.Description,a.GLAcNo,c.Name AS AcName,case " & GetIsNullForSQL() & "(A.Status,0) when 1 then 'Open' when 2 then 'Close' end VaultOpr,a.CurrencyCode FROM VaultMaster a,VaultType b,Accounts c " _
                              & " WHERE a.VaultType=b.VaultType and a.vaultbasetype=1 AND UPPER(b.LangID)='EN-US' AND a.BranchCode=" & pBranchCode
            ' String.Concat turns a Nothing currency into "", so a null or blank currency leaves
            ' out the currency filter and every currency is returned.
            If String.Concat(pCurrencyCode, "").Trim <> "" Then
                vSQL &= " AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' "
            End If
            If pCheckAutho Then
                ' With pCheckAutho, the rows kept are those with Status 1 plus rows with any other
                ' Status whose Authorised value is non-zero.
                vSQL &= " and (" & GetIsNullForSQL() & "(A.Status,0) in (1) or (" & GetIsNullForSQL() & "(A.Status,0) not in (1) and " & GetIsNullForSQL() & "(a.authorised,0)<>0 ))  "
            Else
                ' Without pCheckAutho, oprMode selects the Status. A value of 3 means both 1 and
                ' 2, and any other value is used as is, so oprMode 2 produces "in (2)".
                vSQL &= " and " & GetIsNullForSQL() & "(A.Status,0) in (" & IIf(oprMode = 3, "1,2", oprMode) & ")"
            End If
            ' This filter keeps Status 9 rows out even in the pCheckAutho branch, where the "not
            ' in (1)" test alone would let them through.
            vSQL &= " AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.GLAcNo=c.AcNo ORDER BY a.Code "
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVaultOprList", gModuleName)
        End Try
        Return vTable
    End Function
    ''' <summary>
    ''' Returns base type 1 vaults of a branch whose Authorised value, with null read as 0, equals
    ''' oprMode. Passing 0 therefore also returns rows where Authorised is null.
    ''' </summary>
    Public Function GetVaultOprAuthorisation(ByVal pBranchCode As Integer, ByVal oprMode As Short) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vSQL As String = "SELECT a.Code,b.Description,a.GLAcNo,c.Name AS AcName,A.CurrencyCode FROM VaultMaster a,VaultType b,Accounts c "
            vSQL &= " WHERE a.VaultType=b.VaultType and a.vaultbasetype=1 and " & GetIsNullForSQL() & "(a.Authorised,0)=" & _
                    oprMode & " AND UPPER(b.LangID)='EN-US' AND a.BranchCode=" & _
                   pBranchCode & " AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.GLAcNo=c.AcNo ORDER BY a.Code "
            vTable = OpenDataTable(vSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVaultOprAuthorisation", gModuleName)
        End Try
        Return vTable
    End Function

    ''' <summary>
    ''' Writes one row to VaultOperation using positional VALUES, in the order code, branch, mode,
    ''' date, operator, iSpr. It returns True unless ExecuteQuery throws.
    ''' </summary>
    Public Function InsertIntoVaultOperation(ByVal Code As Integer, ByVal BranchCode As Integer, ByVal Operationmode As Short, _
                                             ByVal OperationEntryDate As DateTime, ByVal EntryOpr As Integer, ByVal iSpr As Integer) As Boolean
        Try
            ' On Oracle the leading value comes from seq_VaultOperation.nextval. On other database
            ' types that value is not sent and only the six parameters are inserted.
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery("insert into VaultOperation values(seq_VaultOperation.nextval," & _
                    Code & "," & BranchCode & "," & Operationmode & ",'" & _
                    GetDateStringForSQL(OperationEntryDate) & "'," & EntryOpr & "," & iSpr & ")")
            Else
                ExecuteQuery("insert into VaultOperation values(" & _
                    Code & "," & BranchCode & "," & Operationmode & ",'" & _
                    GetDateStringForSQL(OperationEntryDate) & "'," & EntryOpr & "," & iSpr & ")")
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoVaultOperation", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns a branch's vaults that are still open (Status 1), or closed (Status 2) with a
    ''' non-zero Authorised value, which is labelled Un-Authorised. A closed vault whose Authorised
    ''' is 0 or null is not returned. Status is tested directly, so a null Status matches neither
    ''' case.
    ''' </summary>
    Public Function GetVaultStatusForDayEnd(ByVal pBranchCode As Integer) As DataTable
        Dim vTable As DataTable = Nothing
        Try
            Dim vsql As String = "select a.Code,b.Description,a.GLAcNo,c.Name AS AcName,a.CurrencyCode , " & _
            "   case when a.VaultBaseType =1 then 'InCirculation' " & _
            "      when a.VaultBaseType =2 then 'Storage' when a.VaultBaseType =3 then 'NewNotes' " & _
            "      when a.VaultBaseType =4 then 'Destruction' when a.VaultBaseType =5 then 'FederalReserve' " & _
            "      when a.VaultBaseType =6 then 'MixedNotes' end as vBaseType, " & _
            "   case a.status when 1 then 'open' when 2 then 'Close' end as  VaultStatus, " & _
            "   case when " & GetIsNullForSQL() & "(a.authorised,0) <> 0 then 'Un-Authorised' else 'Authorised' end as AuthoStatus " & _
            " FROM VaultMaster a,VaultType b,Accounts c  where a.VaultType=b.VaultType  AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.GLAcNo=c.AcNo  AND UPPER(b.LangID)='EN-US' AND a.BranchCode=" & pBranchCode & _
            " and (a.status = 1 or (a.status=2 and " & GetIsNullForSQL() & "(a.authorised,0) <> 0))  ORDER BY a.Code "
            vTable = OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVaultStatusForDayEnd", gModuleName)
        End Try
        Return vTable
    End Function

End Class
