' Reads and maintains service-tax head records and derives two results from them: a set-off amount
' per tax head from general-ledger balances, and the transaction rows behind a cheque number. Read
' methods build SQL text and return DataTables from OpenDataTable, and InsertUpdateRecord assigns
' codes to new rows and saves through UpdateDataTable. GetMOFGlobalChqQueryData first finds the
' cheque in trnspl. It then queries either the current day's table or a monthly table for each
' match.
Imports System.Data.OracleClient
''' <summary>
''' Data access for service-tax heads in STaxMaster. Every method rethrows failures wrapped by
''' LANVOVEXError with its own method name and this module name.
''' </summary>
Public Class dSTaxMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSTaxMaster"
    Protected Const TableName As String = "STaxMaster"

    Public Function GetList() As DataTable
        Try
            Dim query As String = "select code,descr,headingitem,glacno from STaxMaster order by code"
            GetList = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Try
            Dim mTable As New DataTable
            Dim tSQL As String = "select max(code) from STaxMaster"
            mTable = OpenDataTable(tSQL, TableName)
            ' Concatenating an empty string lets Val treat a null maximum as 0, so an empty table
            ' yields code 1.
            AutoNo = Val(mTable.Rows(0).Item(0) & "") + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        End Try
    End Function


    Public Function GetRecord(ByVal pCode As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim query As String
            ' When a query is passed in, it replaces the default one entirely and pCode is not
            ' used.
            If IsNothing(sQuery) Then
                query = "Select " & GetFieldNames(TableName) & " from STaxMaster where code = " & pCode
            Else
                query = sQuery
            End If
            GetRecord = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Codes for added rows count up from GetNextCodeNo, one per added row in row order,
            ' and existing rows keep theirs.
            Dim mAutoNo As Double = GetNextCodeNo(TableName)
            Dim dr As DataRow
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = mAutoNo
                    mAutoNo += 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function CalcSetOff(ByVal mDate As Object, ByVal mPercent As Double, ByVal mBranchCode As Integer) As DataTable
        Try
            Dim Query As String
            ' GlBalance takes the opening balance of a Balances row dated after mDate for the
            ' branch's tax GL account, and falls back to that account's BranchGLPL opening
            ' balance. RecGlBalance does the same for the receivable GL account. The null setoff
            ' column is a placeholder filled in below.
            Query = "Select Code, Descr, GLACNO, recGLACNO " & _
                    ", isnull((Select top 1 OpeningBalance From Balances where BranchCode = " & mBranchCode & " and Acno  = glacno and trndate > '" & GetDateStringForSQL(mDate) & "'), a.OpeningBalance) as GlBalance " & _
                    ", isnull((Select top 1 OpeningBalance From Balances where Acno  = recglacno and BranchCode = " & mBranchCode & " and trndate > '" & GetDateStringForSQL(mDate) & "'), b.OpeningBalance) as RecGlBalance" & _
                    ", cast(null as Money) as setoff " & _
                    "from staxmaster s, BranchGLPL a, BranchGLPL b " & _
                    "where s.glacno = a.acno And s.recglacno = b.acno And a.branchcode = " & mBranchCode & " And b.branchcode = " & mBranchCode & " " & _
                    "Order by s.code"
            Dim mTable As DataTable
            Dim dr As DataRow
            mTable = OpenDataTable(Query, mTable)
            For Each dr In mTable.Rows
                ' Set-off is the absolute GL balance times the percentage, so a balance of -20000
                ' at 12.5 gives 2500. Rows with no GL balance keep a null set-off.
                If Not IsDBNull(dr.Item("glbalance")) Then
                    dr.Item("setoff") = Math.Abs(dr.Item("glbalance")) * mPercent / 100
                End If
            Next dr
            CalcSetOff = mTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcSetOff", gModuleName)
        End Try
    End Function

    Function GetMOFGlobalChqQueryData(ByVal chequeNo As Long, ByVal workingDate As DateTime) As DataTable
        Dim trnNumber As Long = 0
        Dim branchCode As Integer = 0
        Dim DBTableName As String
        Dim sbTQuery As New System.Text.StringBuilder()
        Dim tTable As New DataTable()
        DBTableName = ""
        Try
            Dim trnDate As DateTime
            Dim dr As DataRow
            ' Rows with status 9 are skipped, and a null status counts as 0 and is kept.
            sbTQuery.Append("select trnNo,TRnDate,BranchCode from trnspl where chequeno=" & chequeNo & " and " & GetIsNullForSQL() & "(Status ,0) <> 9 ")
            tTable = OpenDataTable(sbTQuery.ToString)
            sbTQuery.Length = 0
            ' When no cheque matches, the method returns Nothing rather than an empty table, so
            ' callers must test for it.
            If tTable.Rows.Count = 0 Then
                Return Nothing
            End If
            For Each dr In tTable.Rows
                trnNumber = Val(dr.Item("trnNo") & "")
                trnDate = dr.Item("trnDate") & ""
                branchCode = Val(dr.Item("branchCode") & "")
                ' Transactions dated on the working date are read from DailyTransactions. Older
                ' ones come from a per-month table named Trn, followed by GetMonthName's result
                ' for the month and then the four-digit year.
                If trnDate = workingDate Then
                    DBTableName = "DailyTransactions"
                Else
                    DBTableName = "Trn"
                    DBTableName &= GetMonthName(trnDate.Month, True)
                    DBTableName &= trnDate.Year
                End If
                sbTQuery.Append("select t.Auto,t.TrnDate,t.AcNo,t.Amount,t.tdbatchnumber,a.name ")
                sbTQuery.Append("from  " & DBTableName & " t inner join accounts a on t.acno =a.acno  ")
                sbTQuery.Append("where t.auto= " & trnNumber & " and t.trndate='" & GetDateStringForSQL(trnDate) & "' and t.branchCode=" & branchCode)
                ' Only rows with status 0 that are authorised are returned, joined to accounts for
                ' the account name.
                sbTQuery.Append(" and " & GetIsNullForSQL() & "(t.status,0) = 0 and " & GetIsNullForSQL() & "(t.authorised,0)=1")
                ' With several cheque matches, each match adds one SELECT followed by Union, so a
                ' trailing Union is left after the last one.
                If tTable.Rows.Count > 1 Then sbTQuery.Append(" Union ")
            Next

            ' Dropping the last six characters removes the final "Union " and leaves the preceding
            ' space, which gives a complete combined query.
            If tTable.Rows.Count > 1 Then
                GetMOFGlobalChqQueryData = OpenDataTable(sbTQuery.ToString.Substring(0, sbTQuery.Length - 6))
            Else
                GetMOFGlobalChqQueryData = OpenDataTable(sbTQuery.ToString)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMOFGlobalChqQueryData", gModuleName)
        Finally
            sbTQuery = Nothing
            tTable = Nothing
        End Try
    End Function
End Class
