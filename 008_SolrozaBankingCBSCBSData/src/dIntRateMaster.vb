' Builds SQL text for the IntRateMaster rate table from account number, rate type and dates, and
' returns the rows as DataTables through the inherited OpenDataTable. Several lookups accept a
' query in sQuery that replaces the generated text outright. InsertUpdateRecord numbers new rows
' from GetNextAutoNo before saving with UpdateDataTable, and GetRecordByAutoNo, the two-argument
' GetList and the ordering in GetRecordForRateChgGBL read that Auto value back. The file also
' reads loan repayment schedules and writes loan alerts. Each method rethrows failures through
' LANVOVEXError with a label string and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dIntRateMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntRateMaster"

    Protected Const TableName As String = "IntRateMaster"

    ''' <summary>
    ''' Returns the rows for one account and rate type whose period covers pForDate. The enum is
    ''' concatenated into the text, so ratetype is compared with its numeric value.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intRtTp As InterestRateTypeEnum, ByVal pForDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' BETWEEN includes both ends, so a rate whose starting or ending date equals
                ' pForDate still matches. pForDate must convert with CDate, or the error is
                ' rethrown through LANVOVEXError.
                sSql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo & " and ratetype=" & intRtTp & " and '" & GetDateStringForSQL(CDate(pForDate)) & "' between startingdate and endingdate "
            Else
                ' A supplied sQuery is run as given, dblAcNo, intRtTp and pForDate are then
                ' ignored, and its value must convert to String.
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetRecord, this matches only a period whose startingdate equals pForDate exactly: a
    ''' period that begins on that day is found, one that merely covers it is not.
    ''' </summary>
    Public Function GetChangeIntRate(ByVal dblAcNo As Double, ByVal intRtTp As InterestRateTypeEnum, ByVal pForDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo & " and ratetype=" & intRtTp & " and  startingdate  =  '" & GetDateStringForSQL(CDate(pForDate)) & "' "
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeIntRate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Gives each newly added row the next Auto number, then saves all pending changes and returns
    ''' the result of UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lngAutoNo As Long
            Dim dr As DataRow
            ' GetNextAutoNo is called once and the number is then raised locally, so added rows
            ' get consecutive values. Example: it returns 120 and the table holds two Added rows
            ' and one Modified row; the Added rows get 120 and 121 in Rows order, and the Modified
            ' row keeps its Auto.
            lngAutoNo = GetNextAutoNo(TableName)
            For Each dr In rs.Rows
                ' Only Added rows are numbered; modified and unchanged rows keep the Auto already
                ' stored. The numbers are set before UpdateDataTable so they go in with the
                ' insert.
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lngAutoNo
                    lngAutoNo = lngAutoNo + 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns every rate row of the account, all rate types and periods, in no set order.
    ''' </summary>
    Public Function GetList(ByVal dblAcNo As Double) As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The strict greater-than keeps periods ending after vEffectiveFrom and drops one that ends on
    ''' that very date, so both the period in force and any later periods are returned.
    ''' </summary>
    Public Function GetRecordByConditional(ByVal dblAcNo As Double, ByVal intRateType As InterestRateTypeEnum, ByVal vEffectiveFrom As Object) As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo & " and ratetype=" & intRateType & " and endingdate>'" & GetDateStringForSQL(CDate(vEffectiveFrom)) & "'"
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByConditional", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same filter as GetRecordByConditional but ordered by Auto descending; because
    ''' InsertUpdateRecord hands out rising numbers, the most recently inserted row comes first.
    ''' </summary>
    Public Function GetRecordForRateChgGBL(ByVal dblAcNo As Double, ByVal intRateType As InterestRateTypeEnum, ByVal vEffectiveFrom As Object) As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo & " and ratetype=" & intRateType & " and endingdate>'" & GetDateStringForSQL(CDate(vEffectiveFrom)) & " ' order by auto desc"
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForRateChgGBL", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches rows by the Auto number given in InsertUpdateRecord; a supplied sQuery replaces the
    ''' generated text and pAutoNo is ignored.
    ''' </summary>
    Public Function GetRecordByAutoNo(ByVal pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " Where Auto=" & pAutoNo
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Joins IntRateMaster to accounts for the inclusive account range pFromAc to pToAcNo and keeps
    ''' the rates of pRateType in force on pWorkingDate.
    ''' </summary>
    Public Function GetIntRateDetailsForPartyStmt(ByVal pBranchId As Integer, ByVal pFromAc As Double, ByVal pToAcNo As Double, ByVal pWorkingDate As Object, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pRateType As InterestRateTypeEnum, Optional ByVal pDispAllRate As Boolean = False, Optional ByVal mIsByFreq As Boolean = False) As DataTable
        Try
            Dim sSql As String
            ' Without pDispAllRate only the first five amount and rate pairs are selected; with
            ' it, ten pairs.
            If Not pDispAllRate Then
                sSql = "select a.acno,amount1,rate1,amount2,rate2,amount3,rate3,amount4,rate4,amount5,rate5 from IntRateMaster i,accounts a where i.acno=a.acno and i.acno between " & pFromAc & " and " & pToAcNo & " and '" & GetDateStringForSQL(CDate(pWorkingDate)) & "' between i.startingdate and i.endingdate and i.ratetype=" & pRateType

            Else
                sSql = "select a.acno,amount1,rate1,amount2,rate2,amount3,rate3,amount4,rate4,amount5,rate5,amount6,rate6,amount7,rate7,amount8,rate8,amount9,rate9,amount10,rate10 from IntRateMaster i,accounts a where i.acno=a.acno and i.acno between " & pFromAc & " and " & pToAcNo & " and '" & GetDateStringForSQL(CDate(pWorkingDate)) & "' between i.startingdate and i.endingdate and i.ratetype=" & pRateType
            End If
            ' mIsByFreq narrows the list to accounts in TodayStmtPrnAcs with status 0 that have no
            ' IOReturn row with a status other than 9; an account whose only IOReturn rows have
            ' status 9 still qualifies.
            If mIsByFreq Then
                sSql &= " and a.acno in (select acno from TodayStmtPrnAcs where status = 0) " & _
                    " and a.acno not in(select Acno from IOReturn where status <> 9) "

            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntRateDetailsForPartyStmt", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The 1=2 condition returns no rows, only columns: account fields, the current rate period and
    ''' the aliased copies newstdate, newenddate, namt1 to namt5 and nrate1 to nrate5, which take
    ''' the types of their source columns so new values can sit beside the old ones in one row.
    ''' </summary>
    Public Function GetBlankRsForRateChgGBL() As DataTable
        Try
            Dim sSql = "select a.acno,a.branchcode,a.name,i.ratetype,i.startingdate,i.endingdate,i.startingdate as newstdate,i.startingdate as newenddate,i.amount1,i.amount2,i.amount3,i.amount4,i.amount5,i.rate1,i.rate2,i.rate3,i.rate4,i.rate5,i.amount1 as namt1,i.amount2 as namt2,i.amount3 as namt3,i.amount4 as namt4,i.amount5 as namt5,i.rate1 as nrate1,i.rate2 as nrate2,i.rate3 as nrate3,i.rate4 as nrate4,i.rate5 as nrate5 from accounts a,IntRateMaster i where 1=2"
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBlankRsForRateChgGBL", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns all rows for the account and rate type whatever their dates, unlike GetRecord, which
    ''' also filters on a date.
    ''' </summary>
    Public Function GetIntRate(ByVal Prate As Integer, ByVal pAcno As Double) As DataTable
        Dim sSql As String = ""
        Try
            sSql = dbHelper.GetSelectQuery("intratemaster") & " where ratetype = " & Prate & "  and Acno = " & pAcno
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListToActivateEBankingByCustID", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Narrows GetList to the row of the account that carries the Auto number lngAuto.
    ''' </summary>
    Public Function GetList(ByVal dblAcNo As Double, ByVal lngAuto As Long) As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo & " and Auto = " & lngAuto
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Picks instalments due at least two months after dtworkingdate (the dateadd month step) whose
    ''' amount differs from the latest instalment on or before that date for the same account, and
    ''' from the amount of that account's latest loanalert.
    ''' </summary>
    Public Function getListforInstallmentAlertchange(ByVal dtworkingdate As Date) As DataTable

        Dim sSql As String
        Try
            ' Example: latest past instalment 500, future instalment 550. If the latest alert says
            ' 550 the row is dropped; if it says 500, or the account has no alerts, the row is
            ' kept. With no past instalment the first subquery yields no value, the comparison is
            ' unknown, and the row is dropped.
            sSql = "select *  from loanrepaymentsschedule  l   where instalmentdate >= dateadd(m,2,'" & GetDateStringForSQL(dtworkingdate) & "')  and   l.amount <> (select  top 1 amount from loanrepaymentsschedule ld where ld.acno =l.acno and   ld.instalmentdate <='" & GetDateStringForSQL(dtworkingdate) & "' order by instalmentdate desc ) and    l.amount  not in (select  top 1 amount from loanalert al where  al.acno = l.acno order by alertdate desc) "

            getListforInstallmentAlertchange = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforInstallmentAlertchange", gModuleName)
        End Try

    End Function

    Public Function insertintoloanalert(ByVal dblacno As Double, ByVal dtalertdate As Date, ByVal intdepno As Integer, ByVal decamount As Decimal, ByVal strMessage As String, ByVal lngcustno As Long) As Boolean
        Dim sSql As String
        Try
            ' Single quotes in strMessage are doubled so the text stays one SQL string literal;
            ' the numeric values go in unquoted and the date through GetDateStringForSQL.
            sSql = "insert into  loanalert (acno,alertdate,depositnumber,amount,message,customernumber) values (" & dblacno & ",'" & GetDateStringForSQL(dtalertdate) & "'," & intdepno & " ," & decamount & ",'" & Replace(strMessage, "'", "''") & "'," & lngcustno & ")"
            ExecuteByStoredProcedure(CInt(sSql))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforInstallmentAlertchange", gModuleName)
        End Try
    End Function

End Class
