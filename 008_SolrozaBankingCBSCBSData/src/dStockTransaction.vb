' Reads and writes rows of the StockTransaction table for stock statement handling on loan limits.
' Each public method builds one SQL string and hands it to the inherited OpenDataTable or
' UpdateDataTable. Any exception is rethrown through basGen.LANVOVEXError, tagged with the method
' name and gModuleName. The list queries join StockTransaction to limitaccount and accounts. They
' leave out rows whose status is 9, and limits whose todatint is non-zero. Some lists also narrow
' pending entries to a window of one month before the working date.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dStockTransaction
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStockTransaction"
    Protected Const TableName As String = "StockTransaction"

    ''' <summary>
    ''' When sQuery is Nothing, fetches the row whose auto equals lngAuto, using the column list
    ''' from dbHelper.GetFieldNames. Otherwise it runs sQuery verbatim and ignores lngAuto.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try

            Dim myQuery As String
            If IsNothing(sQuery) Then
                myQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where auto=" & lngAuto

            Else
                myQuery = sQuery
            End If

            GetRecord = OpenDataTable(myQuery, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' GetNextAutoNo supplies the first free key, and each Added row takes the next consecutive
    ''' value in row order. For example, with a next number of 51, two new rows get 51 and 52.
    ''' Modified and deleted rows keep their stored auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            Dim lngAuto As Double

            ' get next auto number to insert
            lngAuto = Me.GetNextAutoNo(TableName)

            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lngAuto
                    lngAuto += 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetListForStockTrn(ByVal pAcno_CustNo As Double, ByVal blnByCustNo As Boolean, Optional ByVal mWorkingDate As Object = Nothing) As DataTable

        Try
            Dim strCulture As String = ""
            Dim _CultureInfo As System.Globalization.CultureInfo
            ' The current UI culture name picks the language subquery that supplies
            ' SecurityNature.descr.
            _CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            strCulture = _CultureInfo.TextInfo.CultureName

            Dim myQuery As String
            Dim whereClause As String

            ' By customer number, only customer-security-line rows (againstcustsecline=1) with no
            ' TrnDate are returned. mWorkingDate has no effect on this branch.
            If blnByCustNo = True Then
                ' byCUst no
                myQuery = "select sk.auto ,sk.limitno,sk.custseclineno,sk.securitycode,"
                whereClause = " where sk.custno=" & pAcno_CustNo & " and sk.againstcustsecline=1 "
                ' StockValue reads as 0 until TrnDate is set, so entries not yet transacted never
                ' show a stored value.
                myQuery = myQuery & "SecurityNature.descr, sk.stockmth,sk.stockyr,sk.duedate,sk.margin , (case when sk.TrnDate is not null then sk.StockValue else  0 end) as StockValue , sk.TrnDate,sk.BDMargin " & _
                " from StockTransaction sk left outer join " & GetSubQueryForLang("SecurityNature", strCulture) & " on code = sk.securitycode  " & whereClause & " and sk.trndate is null "
            Else
                ' By account number, rows must belong to a limit of the same account whose status
                ' is not 9 and whose todatint is null or 0.
                myQuery = "select Distinct sk.auto,sk.limitno,sk.custseclineno,sk.securitycode,"
                whereClause = " where sk.acno=" & pAcno_CustNo & " and sk.againstcustsecline=0"
                whereClause += " and sk.acno = l.acno and sk.limitno=l.limitnumber and l.status <> 9 and " & GetIsNullForSQL() & "(l.todatint,0)= 0"
                myQuery = myQuery & "SecurityNature.descr, sk.stockmth,sk.stockyr,sk.duedate,sk.margin, (case when sk.TrnDate is not null then sk.StockValue else  0 end) as StockValue , sk.TrnDate,sk.BDMargin" & _
                " from StockTransaction sk left outer join " & GetSubQueryForLang("SecurityNature", strCulture) & " on code = sk.securitycode ,limitaccount l " & whereClause & "  "
                ' With a working date, rows already transacted are also kept if their due date is
                ' no earlier than one month before it. DateAdd clamps the result, so the 31st
                ' falls back to the last day of a shorter previous month.
                If Not IsNothing(mWorkingDate) Then
                    myQuery = myQuery & " and (sk.trndate is null or (sk.trndate is not null and sk.duedate >= '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, mWorkingDate)) & "'))"
                Else
                    myQuery = myQuery & " and sk.trndate is null"
                End If

            End If

            GetListForStockTrn = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForStockTrn", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns each distinct account and limit pair that has stock entries. Both account and limit
    ''' must be non-status-9, the limit's stockfreq must be non-zero and its todatint zero, and the
    ''' pairs are sorted by account then limit.
    ''' </summary>
    Public Function GetListForLimitStockTrans() As DataTable

        Try
            Dim myQuery As String

            myQuery = "select distinct s.acno,s.Limitno  " & _
                     "from stocktransaction s,accounts a,limitaccount l " & _
                     " where s.acno = a.acno And s.acno = l.acno And s.limitno = l.limitnumber And a.status <> 9 And l.status <> 9  and " & GetIsNullForSQL() & "(l.stockfreq,0) <> 0  and " & GetIsNullForSQL() & "(l.todatint,0) = 0  " & _
                     " order by s.acno,s.Limitno "

            GetListForLimitStockTrans = OpenDataTable(myQuery)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForLimitStockTrans", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Lists account-level stock entries (againstcustsecline null or 0) for the given month and
    ''' year. Each row carries the account name, limit amount, drawing power and the localized
    ''' security nature description.
    ''' </summary>
    Public Function GetListForLimitStockTrnUpload(ByVal pStockMth As Short, ByVal pStockYr As Integer, ByVal mWorkingDate As Date) As DataTable

        Try
            Dim myQuery As String


            myQuery = "select " & dbHelper.GetFieldNames(TableName, "st") & ", Ac.Name as AcName,l.Amount Mainlimt,l.DrawingPower as MainDrawingPower,sn.snDescr" & _
                     " from stocktransaction st,accounts ac,limitaccount l " & _
                     "Left Outer Join (" & GetSubQueryForLangDesc("securitynature", "Descr", "snDescr", "Code") & ") sn on l.securitycode=sn.code " & _
                     " where st.acno = ac.acno And st.acno = l.acno And st.limitno = l.limitnumber And ac.status <> 9 And l.status <> 9  and " & GetIsNullForSQL() & "(l.stockfreq,0) <> 0  and " & GetIsNullForSQL() & "(st.againstcustsecline,0)=0 and " & GetIsNullForSQL() & "(l.todatint,0) = 0 " & _
                     "and st.StockMth=" & pStockMth & " and st.StockYr=" & pStockYr
            ' Entries not yet transacted always qualify. Transacted ones qualify only while their
            ' due date is on or after the working date less one month.
            myQuery = myQuery & " and (st.trndate is null or (st.trndate is not null and st.duedate >= '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, mWorkingDate)) & "'))"


            GetListForLimitStockTrnUpload = OpenDataTable(myQuery)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForLimitStockTrnUpload", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Gives one row per account in the inclusive range, using the lowest non-status-9 limit number
    ''' of that account. A row appears only when that limit's security nature has basecode 24.
    ''' </summary>
    Public Function GetListForStockGenerate(ByVal mFromAcno As Double, ByVal mToAcno As Double) As DataTable

        Try
            Dim myQuery As String

            myQuery = "select Distinct a.Acno , l.limitnumber from limitaccount l, securitynature s , accounts a where " & _
            "securitycode = s.code and l.acno = a.acno and a.status <> 9 and l.status <> 9 and l.limitnumber = " & _
            "(Select min(LimitNumber) From LimitAccount where acno = l.acno and status <> 9) and s.basecode = 24" & _
            " and a.acno between " & mFromAcno & " and " & mToAcno & " order by a.acno"

            GetListForStockGenerate = OpenDataTable(myQuery)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForStockGenerate", gModuleName)
        End Try

    End Function

End Class
