' Provides data access for currency chest entries: a header table (CurrencyChestMast) and its
' per-denomination detail rows (CurrencyChestTrans). Both classes build SQL text and run it
' through the inherited DataCommon helpers (OpenDataTable, UpdateDataTable, ExecuteQuery), and
' wrap every failure with LANVOVEXError before rethrowing. New keys come from GetAutoNo, which
' reads the current maximum plus one. For a chest, detail rows are written first.
' UpdateDenominations then reads the header and detail rows and adds their note and coin counts
' into bimbmaster and coinmaster, or subtracts them.
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums


#Region "CurrencyChest"
Public Class dCurrencyChest
    Inherits DataCommon

#Region "Constants"
    ''' <summary>
    ''' Module name passed to LANVOVEXError, so a wrapped error can be traced to this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCurrencychest"
    Private Const TableName As String = "CurrencyChestMast"
#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns the header row whose ChestAuto equals Auto. A non-Nothing sQuery is run verbatim
    ''' instead, and Auto is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where ChestAuto = " & Auto
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Saves the added, changed and deleted rows of a table obtained from GetRecord through the
    ''' inherited UpdateDataTable, which also supplies the Boolean result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Next header key: the highest ChestAuto plus one. GetIsNullForSQL supplies the null-replacing
    ''' function, so an empty table yields 1 instead of NULL.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim sSQL As String = ""
        Dim rsTmp As New DataTable

        Try
            sSQL = " select " & GetIsNullForSQL() & " (max(ChestAuto),0)+1 as ChestAuto from CurrencyChestMast "
            rsTmp = OpenDataTable(sSQL, TableName, True)
            ' Val and CInt turn the database scalar into an Integer whatever numeric type the
            ' provider returns.
            Return CInt(Val(rsTmp.Rows(0).Item("ChestAuto")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

#End Region
End Class
#End Region


#Region "CurrencychestTrans"
''' <summary>
''' Data access for detail rows. Each row records the count of notes of one denomination for one
''' bimbno within a chest entry.
''' </summary>
Public Class dCurrencyChestTrans
    Inherits DataCommon

#Region "Constants"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCurrencychestTrans"
    Private Const TableName As String = "CurrencyChestTrans"
#End Region

#Region "Functions"
    ''' <summary>
    ''' Same contract as dCurrencyChest.GetRecord, but keyed on Auto. UpdateDenominations passes its
    ''' own query here to read coinmaster.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where Auto = " & Auto
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            ' Any error is raised to the caller.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Inserts every row of rs as a new detail row, one INSERT statement per row, and returns True
    ''' once all rows succeed. Existing rows are not updated, so callers that re-save a chest run
    ''' DeleteExistingRecordsForChest first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim SQLstring As String
            Dim dr As DataRow
            Dim iAuto As Integer
            ' Keys are taken once and then incremented locally. For example, if the max Auto is 41
            ' and rs has 3 rows, the rows get 42, 43 and 44.
            iAuto = GetAutoNo()
            For Each dr In rs.Rows
                ' ChestAuto is filled from the row's SrNo column and Amount from TotalAmount, so
                ' rs must carry those column names.
                SQLstring = "insert into CurrencyChestTrans (Auto,ChestAuto,BimbNo,Denomination,Notes,Amount)" & _
                        "values(" & iAuto & "," & ToSqlNumber(dr("SrNo")) & "," & ToSqlNumber(dr("BimbNo")) & "," & ToSqlNumber(dr("Denomination")) & "," & ToSqlNumber(dr("Notes")) & "," & ToSqlNumber(dr("TotalAmount")) & ")"
                ExecuteQuery(SQLstring, True, 180)
                iAuto = iAuto + 1
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Formats a cell as a SQL numeric literal with a dot as decimal separator whatever the thread
    ''' culture, so 12.5 becomes "12.5" and never "12,5". A DBNull or non-numeric cell throws, and
    ''' the calling method rethrows that through LANVOVEXError.
    ''' </summary>
    Private Shared Function ToSqlNumber(ByVal value As Object) As String
        Return Convert.ToDecimal(value).ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function GetAutoNo() As Integer
        Dim sSQL As String = ""
        Dim rsTmp As New DataTable

        Try
            ' Same max-plus-one rule as the header table, applied to Auto.
            sSQL = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CurrencyChestTrans "
            rsTmp = OpenDataTable(sSQL, TableName, True)
            Return CInt(Val(rsTmp.Rows(0).Item("Auto")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Removes all detail rows of one chest entry. No rows matching is not an error.
    ''' </summary>
    Public Sub DeleteExistingRecordsForChest(ByVal bmChestauto As Integer)
        Try
            Dim SQLstring As String = ""

            SQLstring = "Delete From CurrencyChestTrans where chestAuto = " & bmChestauto & ""
            ExecuteQuery(SQLstring, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a saved chest entry to stock. If bIndicator is 1, the chest's note counts are added
    ''' to bimbmaster.NoofNotes and its coin counts to coinmaster. Any other value subtracts them
    ''' instead. Each SQL statement only matches when the header's indicator column equals 1 or 2
    ''' respectively, so a header with the other indicator leaves the tables unchanged.
    ''' </summary>
    Public Sub UpdateDenominations(ByVal bmChestauto As Integer, ByVal bIndicator As Short)
        Try
            Dim SQLstring As String = ""
            Dim rsTmp As DataTable

            If bIndicator = 1 Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle has no UPDATE ... FROM, so each matching bimbmaster row gets the
                    ' summed notes from a correlated subquery. The outer IN limits the update to
                    ' bimbs present in this chest. Example: NoofNotes 10 plus detail rows of 5 and
                    ' 3 gives 18.
                    SQLstring = " update bimbmaster b set NoofNotes = NVL(b.NoofNotes,0) + (select sum(c.notes) " & _
                                " from  currencychesttrans c,currencychestMast m where b.auto=c.bimbno   and m.Chestauto = " & bmChestauto & _
                                " and c.chestAuto=m.ChestAuto and m.indicator = 1) " & _
                                " where b.auto in (select c.bimbno from currencychesttrans c,currencychestMast m where m.Chestauto = " & bmChestauto & _
                                " and c.chestAuto=m.ChestAuto and m.indicator = 1) "
                Else
                    ' SQL Server form: joins bimbmaster to the detail and header rows and adds
                    ' c.notes, with a NULL NoofNotes counted as 0.
                    SQLstring = " update bimbmaster set NoofNotes = isnull(NoofNotes,0) +  c.notes " & _
                                " from  bimbmaster b,currencychesttrans c,currencychestMast m where b.auto=c.bimbno   and m.Chestauto = " & bmChestauto & _
                                " and c.chestAuto=m.ChestAuto and m.indicator = 1 "
                End If
                ExecuteQuery(SQLstring, True, 180)
                ' coinmaster is read with a query passed through GetRecord. If it has no row, one
                ' zero row is inserted so the following UPDATE has a row to add into. This seeding
                ' happens only on the adding branch.
                rsTmp = GetRecord(0, dbHelper.GetSelectQuery("coinmaster"))
                If rsTmp.Rows.Count <= 0 Then
                    SQLstring = "insert into coinmaster values(0,0,0,0,0,0)"
                    ExecuteQuery(SQLstring, True, 180)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Adds the header's C1, C2, C5, C10, cother and cotherAmt to the coinmaster
                    ' columns, treating NULLs as 0. The EXISTS guard stops the row-value update
                    ' from setting NULLs when the header does not match.
                    SQLstring = " update coinmaster set (C1,C2,C5,C10,cOther ,cothAmt) = " & _
                                        " (select NVL(c.C1,0) + NVL(m.c1,0) as C1,NVL(c.C2,0) + NVL(m.c2,0) as C2,NVL(c.C5,0) + NVL(m.c5,0) as C5," & _
                                        " NVL(c.C10,0) + NVL(m.c10,0) as C10,NVL(c.cother,0) + NVL(m.cother,0) as cother,NVL(c.cothamt,0) + NVL(m.cotherAmt,0) as cothAmt" & _
                                        " from currencychestMast m,Coinmaster c   where m.Chestauto = " & bmChestauto & _
                                        " And m.indicator = 1 ) " & _
                                        " where exists (select 1 from currencychestMast m where m.Chestauto = " & bmChestauto & " and m.indicator = 1) "
                Else
                    SQLstring = " update coinmaster  set C1= isnull(c.C1,0) + isnull(m.c1,0),C2= isnull(c.C2,0) + isnull(m.c2,0)," & _
                                        "C5 = isnull(c.C5,0) + isnull(m.c5,0),  C10= isnull(c.C10,0) + isnull(m.c10,0)," & _
                                        "cOther = isnull(c.cother,0) + isnull(m.cother,0),cothAmt = isnull(c.cothamt,0) + isnull(m.cotherAmt,0) " & _
                                        " from currencychestMast m,Coinmaster c   where(m.Chestauto = " & bmChestauto & _
                                        " And m.indicator = 1) "
                End If

                ExecuteQuery(SQLstring, True, 180)
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Mirror of the adding statement with subtraction, matched on indicator 2.
                    SQLstring = " update bimbmaster b set NoofNotes = NVL(b.NoofNotes,0) - (select sum(c.notes) " & _
                                " from  currencychesttrans c,currencychestMast m where b.auto=c.bimbno   and m.Chestauto = " & bmChestauto & _
                                " and c.chestAuto=m.ChestAuto and m.indicator = 2 ) " & _
                                " where b.auto in (select c.bimbno from currencychesttrans c,currencychestMast m where m.Chestauto = " & bmChestauto & _
                                " and c.chestAuto=m.ChestAuto and m.indicator = 2) "
                Else
                    SQLstring = " update bimbmaster set NoofNotes = isnull(NoofNotes,0) -  c.notes " & _
                                " from  bimbmaster b,currencychesttrans c,currencychestMast m where b.auto=c.bimbno   and m.Chestauto = " & bmChestauto & _
                                " and c.chestAuto=m.ChestAuto and m.indicator = 2 "
                End If
                ExecuteQuery(SQLstring, True, 180)
                ' Subtracts the header's coin counts from coinmaster, again guarded by EXISTS on
                ' an indicator-2 header.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    SQLstring = " update coinmaster  set (C1,C2,C5,C10,cOther,cothAmt) = ( " & _
                    " select NVL(c.C1,0) - NVL(m.c1,0) as C1,NVL(c.C2,0) - NVL(m.c2,0) as C2,NVL(c.C5,0) - NVL(m.c5,0) as C5, NVL(c.C10,0) - NVL(m.c10,0) as C10,NVL(c.cother,0) - NVL(m.cother,0) as cother," & _
                    "NVL(c.cothamt,0) - NVL(m.cotherAmt,0) as cothamt  from currencychestMast m,Coinmaster c   where m.Chestauto = " & bmChestauto & _
                    " And m.indicator = 2) " & _
                    " where exists (select 1 from currencychestMast m where m.Chestauto = " & bmChestauto & " and m.indicator = 2) "
                Else
                    SQLstring = " update coinmaster  set C1= isnull(c.C1,0) - isnull(m.c1,0),C2= isnull(c.C2,0) - isnull(m.c2,0),C5= isnull(c.C5,0) - isnull(m.c5,0),  C10= isnull(c.C10,0) - isnull(m.c10,0)," & _
                    "cOther = isnull(c.cother,0) - isnull(m.cother,0),cothAmt = isnull(c.cothamt,0) - isnull(m.cotherAmt,0)  from currencychestMast m,Coinmaster c   where(m.Chestauto = " & bmChestauto & _
                    " And m.indicator = 2) "
                End If
                ExecuteQuery(SQLstring, True, 180)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Sub

#End Region
End Class
#End Region
