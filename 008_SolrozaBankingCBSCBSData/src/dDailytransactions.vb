' Reads, numbers, authorises and totals the vouchers of the daily transactions table, and moves
' the account and GL balances that a passed voucher affects. Older members build SQL by pasting
' values into the text. The members in the business-layer region pass values as @p0, @p1… to
' OpenParamTable and ExecuteParamQuery. Every query goes through helpers inherited from
' DataCommon, and every public member rethrows failures through LANVOVEXError with g_modName. A
' new row gets its Auto from GetNextDailyAuto before UpdateDataTable saves it. UpdateBalance turns
' the amount into a signed figure with SignedBalanceAmount and then posts it to GL heads through
' UpdateGLBalance.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports CBSEnums = Solroza.Banking.CBS.Enums
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Transactions

Partial Public Class dDailytransactions
    Inherits DataCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError so that a wrapped error shows which class raised it.
    ''' </summary>
    Protected Const g_modName As String = "Solroza.Banking.CBS.CBSData.dDailytransactions"
    ''' <summary>
    ''' Passed to OpenDataTable and OpenParamTable as the name of the result table.
    ''' GetRecordFromMonthly also uses it as the source of the column list.
    ''' </summary>
    Protected Const TableName As String = "Dailytransactions"


    ''' <summary>
    ''' Backing value for the UseMobileServer override. It is False until it is assigned.
    ''' </summary>
    Private blnUseMobileServer As Boolean
    Public ErrorStr As String
    Public IsUTNDuplicate As Boolean

    Public MobileTrnType As Short

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reports blnUseMobileServer to the DataCommon base in place of the base's own value.
    ''' </summary>
    Protected Overrides ReadOnly Property UseMobileServer() As Boolean
        Get
            Return blnUseMobileServer
        End Get
    End Property

#Region "Get Record Count"

    Const TDSTMT As Short = 1
    Const FRMLSTPRNDT As Short = 2
    Const FORCRMTH As Short = 3
    Const FORPRTDT As Short = 4
    Const FRMACOPENDT As Short = 5
    Const PREVIOUSDAY As Short = 6
    Private Const cstKeyGenID As String = "CHECKSUM_KEY_PLACEHOLDER"


    ''' <summary>
    ''' Lists the pending entries of one account from authotrnlist, each with its transaction type
    ''' name. When balEnq is above zero, unprocessed ECS items for the same account are added in the
    ''' same column shape. Results are ordered by recno.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal Acno As Long, Optional ByVal balEnq As Short = 0, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim sQuery As String = ""
        Dim ResultSet As New DataTable
        Try
            sQuery = "select A.recno,A.amount,A.crdr,A.type, " _
                    & "cast(A.chequenumber As varchar(10)) chequenumber, " _
                    & " cast(A.particulars As varchar(2000)) Particulars, A.opr," _
                    & "A.entrytime,A.entrynode,A.vouchertakenfrom,A.depositnumber," _
                    & "A.currencycode,A.currencyamount,A.currencyrate," _
                    & "T.Name from authotrnlist A ,transactiontype T where " _
                    & "A.acno=" & Acno _
                    & " and t.Code = A.Type "

            ' The prefix is checked on the digits of the account number. For example, Acno
            ' 99990012 with pBranchCode 5 adds "and A.branchcode= 5". Branch 0 or 9999 adds no
            ' branch filter.
            If Acno.ToString.StartsWith("9999") AndAlso pBranchCode <> 0 AndAlso pBranchCode <> 9999 Then
                sQuery &= " and A.branchcode= " & pBranchCode
            End If
            ' The UNION part must yield the same columns, in the same order, as the first select.
            ' ECS code 66 maps to crdr 6 and code 22 to crdr 3; any other code gives 0. The type
            ' is fixed at 3 and the name at 'Transfer'. The bare acno resolves to am.acno through
            ' the join.
            If balEnq > 0 Then sQuery = sQuery & " union select e.Auto recno,e.EcsTransAmount as Amount," &
                         "case e.EcsTranscode when 66 then 6 when 22 then 3 else 0 end  crdr,3 type,itemSeqNo chequenumber," &
                         "'' Particulars,e.operator as Opr,e.ECSTransDate entrytime,0 entrynode," &
                         "0 vouchertakenfrom,0  depositnumber,'' currencycode,e.EcsTransAmount as " &
                         "CurrencyAmount,1 currencyrate,'Transfer' Name from ecsrbifiledtl e , " &
                         "AccountMaster am  Where e.DestAcno=am.acno and " & GetIsNullForSQL() &
                         "(e.status,0)=0 and " & GetIsNullForSQL() & "(e.authorised,0)=0 " &
                         "and acno=" & Acno & ""
            ' The ORDER BY sorts the whole union, so ECS rows, whose recno is e.Auto, interleave
            ' with the pending list by number.
            sQuery = sQuery & " order by recno "

            ResultSet = OpenDataTable(sQuery, TableName, True)
            Return ResultSet
        Catch err As Exception
            Throw LANVOVEXError(err, "GetUnAuthorisedList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads one voucher of the daily table by branch and Auto, and also by day when TrnDate is
    ''' set. A caller-supplied sQuery replaces the built query completely.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "", Optional ByVal Ddt As DataTable = Nothing) As DataTable

        Dim ResultSet As New DataTable
        Dim strQuery As String
        Dim sAcMnth As String

        Try
            sAcMnth = "dailytransactions"


            If sQuery.Trim() = "" Then
                ' A null date drops the day filter, so the same Auto on several days can return
                ' several rows.
                If IsDateNull(TrnDate) Then
                    strQuery = dbHelper.GetSelectQuery(sAcMnth) & " where BranchCode = " & BranchID _
                         & "  and auto = " & auto_Renamed
                Else
                    strQuery = dbHelper.GetSelectQuery(sAcMnth) & " where BranchCode = " & BranchID _
                         & " and trndate = '" & GetDateStringForSQL(TrnDate, False) _
                         & "' and auto = " & auto_Renamed
                End If
            Else
                strQuery = sQuery
            End If

            ' sAcMnth is fixed to the daily table above, so the overload that fills the local
            ' ResultSet is the one that runs.
            If UCase(sAcMnth) = "DAILYTRANSACTIONS" Then
                Return OpenDataTable(strQuery, ResultSet, TableName, True)
            Else
                Return OpenDataTable(strQuery, TableName, True)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Saves the rows of a table read by GetRecord. A new row without an Auto number takes the next
    ''' one of its branch and day from GetNextDailyAuto (as the posting procedure numbers them), so
    ''' the caller can read it back from the row after the save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added AndAlso IsDBNull(row("Auto")) Then row("Auto") = GetNextDailyAuto(CInt(row("BranchCode")), CDate(row("TrnDate")))
            Next
            ' Inserts and updates are written together, only after every new row has its Auto.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Marks one voucher as authorised. Because of the authorised=0 condition, the result is False
    ''' both for a missing voucher and for one that is already authorised. Calling it twice
    ''' therefore gives True and then False.
    ''' </summary>
    Public Function UpdateAuthorised(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer) As Boolean
        Dim Rows As Integer

        Dim sQuery As String

        Try
            sQuery = "Update Dailytransactions set authorised=1 where BranchCode = " _
                        & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) _
                        & "' and auto = " & auto_Renamed & " and authorised=0"
            Try
                ' ExecuteQuery returns the number of rows changed, and the result below rests on
                ' that count.
                Rows = ExecuteQuery(sQuery, True, 180)
                If Rows <= 0 Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "UpdateAuthorised", g_modName, True)
            End Try
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Chooses the source by date: the working day reads the daily table through the first
    ''' overload, and any other day reads its month table. The test compares full DateTime values,
    ''' so a TrnDate that carries a time of day differs from a date-only working date and goes to
    ''' the month table.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As DateTime, ByVal auto_Renamed As Integer, ByVal pWorkingDate As DateTime) As DataTable
        Dim ResultSet As New DataTable
        Try
            If TrnDate = pWorkingDate Then
                Return GetRecord(BranchID, TrnDate, auto_Renamed)
            Else
                Return GetRecordFromMonthly(BranchID, TrnDate, auto_Renamed)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Reads one voucher from the month table that GetTrnMonthTableName picks for TrnDate. The
    ''' column list comes from the daily table's definition, so the month table must have those same
    ''' columns.
    ''' </summary>
    Public Function GetRecordFromMonthly(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing, Optional ByVal blnByTransactioncode As Boolean = False) As DataTable

        Dim strQuery As String
        Dim sAcMnth As String

        Try
            'Check whether the transactions have been made on and after
            'converstion. If so, search records in corresponding trn table
            sAcMnth = GetTrnMonthTableName(TrnDate, True)


            If sQuery.Trim() = "" Then
                ' With blnByTransactioncode set, the BranchID argument is matched against
                ' transactioncode instead of BranchCode.
                If blnByTransactioncode Then
                    strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " From " & sAcMnth _
                   & " Where transactioncode = " & BranchID _
                   & " And TrnDate = '" & GetDateStringForSQL(TrnDate, False) & "' And Auto = " & pAuto
                Else
                    strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " From " & sAcMnth _
                       & " Where BranchCode = " & BranchID _
                       & " And TrnDate = '" & GetDateStringForSQL(TrnDate, False) & "' And Auto = " & pAuto
                End If
            Else
                strQuery = sQuery
            End If

            ' The month table's name becomes the result table's name. dt is filled when the caller
            ' passes one.
            Return OpenDataTable(strQuery, dt, sAcMnth, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordFromMonthly", g_modName, True)
        End Try

    End Function


    ''' <summary>
    ''' Finds one live cash debit (crdr 4) held by the token on the day, skipping type 18 and rows
    ''' whose denominations are entered. For a funds transfer, acno and cheque number are taken from
    ''' a live crdr 6 leg of the same TD batch.
    ''' </summary>
    Public Function GetRecordByTokenId(ByVal iBranchId As Integer, ByVal vTrnDate As Date, ByVal sTokenId As String, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strQuery As String

        Try
            ' The two branches return the same columns and the same single row; only the SQL
            ' dialect differs.
            If DBType = CBSEnums.EnumClass.DataBaseTypeEnum.ORACLE Then


                ' Oracle form: the WITH views hold the crdr 6 legs, each scalar subquery takes one
                ' row with rownum<2, and the outer rownum<2 keeps the first row after ordering by
                ' acno and then by descending auto.
                strQuery = " with inlineview1 as (select " & _
                " dr.tdbatchnumber,dr.acno" & _
                " from " & _
                " dailytransactions dr " & _
                " where dr.transactioncode = " & iBranchId & " and " & _
                " nvl(dr.status,0)=0 and dr.crdr = 6 ), " & _
                " inlineview2 as" & _
                " (select " & _
                " dr.tdbatchnumber,dr.Chequenumber" & _
                " from" & _
                " dailytransactions dr   " & _
                " where  " & _
                " dr.transactioncode = " & iBranchId & " and nvl(dr.status,0)=0 and dr.crdr = 6)  " & _
                " select * from ( select " & _
                " Auto,TrnDate,BranchCode,case when d.fundstrf=1 then  " & _
                " (select inlineview1.acno from inlineview1 where inlineview1.tdbatchnumber=d.tdbatchnumber and rownum <2  ) " & _
                " else d.acno end as acno , " & _
                "    case when d.fundstrf=1 then" & _
                " (select inlineview2.chequenumber from inlineview2 where inlineview2.tdbatchnumber=d.tdbatchnumber and rownum <2  )" & _
                " else d.Chequenumber end as Chequenumber,   " & _
                " DepositNumber,Status,Type,CrDr,Amount,WorkingBalance," & _
                " Particulars,AcType,LedgerNumber,ChequeAlpha,ChequeDate,PassingIndicator, " & _
                "  LoanAdjIndicator,  FriTransIndicator,VoucherNumber,VoucherTakenFrom,VoucherType,ScrollID,TokenID,TDBatchNumber,CashierAuto, " & _
                " CashierOption,AdviceFlag,DenominationFlag,SystemGenerated,CorrectionInd,CorrectionTime, " & _
                " CorrectionOperator, " & _
                " CorrectionAuthoriser,CorrectionNode,ValueDate,PrintedInPassBook,EntryTime,EntryNode," & _
                "AuthorisationTime,AuthorisationNode,  Operator,Supervisor,Authorised,ChannelID,  " & _
                " ChannelSubID, PrintAdvice, PrintVoucher, PrintReceipt, PrintImmediate, " & _
                " TransactionCode, RejectCode, ActualCharge, OffLineInd, FundsTrf, DeleteFlag, CurrencyCode, CurrencyRate, CurrencyAmount " & _
                " from dailytransactions d " & _
                " where branchcode=" & iBranchId & "  and trndate= '" & GetDateStringForSQL(vTrnDate, False) & "' " & _
                " and  tokenid= '" & Replace(sTokenId, "'", "''") & "' " & _
                " and denominationflag=0 and  type<>18 and nvl(status,0)=0 and crdr = 4  order by Acno,auto desc) where rownum<2  "
            Else

                ' SQL Server form: TOP 1 over the same ordering gives the lowest acno with its
                ' highest auto.
                strQuery = "select top 1 Auto,TrnDate,BranchCode,case when d.fundstrf=1 " & _
                                "then (select top 1 dr.acno from dailytransactions dr  " & _
                                "where(dr.TDBatchNumber = d.TDBatchNumber " & _
                                "And dr.transactioncode = " & iBranchId & " ) " & _
                                "and IsNull(dr.status,0)=0 and dr.crdr = 6) " & _
                                "else d.acno end as acno , " & _
                                " case when d.fundstrf=1 " & _
                                "then (select top 1 dr.Chequenumber from dailytransactions dr  " & _
                                "where(dr.TDBatchNumber =  d.TDBatchNumber " & _
                                "And dr.transactioncode = " & iBranchId & " ) " & _
                                "and IsNull(dr.status,0)=0 and dr.crdr = 6) " & _
                                "else d.Chequenumber end as Chequenumber," & _
                                "DepositNumber,Status,Type,CrDr,Amount,WorkingBalance, " & _
                                "Particulars,AcType,LedgerNumber," & _
                                "ChequeAlpha,ChequeDate,PassingIndicator,LoanAdjIndicator, " & _
                                "FriTransIndicator,VoucherNumber,VoucherTakenFrom,VoucherType,ScrollID," & _
                                "TokenID,TDBatchNumber,CashierAuto,CashierOption,AdviceFlag," & _
                                "DenominationFlag,SystemGenerated,CorrectionInd,CorrectionTime, " & _
                                "CorrectionOperator,CorrectionAuthoriser,CorrectionNode," & _
                                "ValueDate,PrintedInPassBook,EntryTime,EntryNode," & _
                                "AuthorisationTime,AuthorisationNode,Operator,Supervisor," & _
                                "Authorised,ChannelID,  ChannelSubID,PrintAdvice,PrintVoucher," & _
                                "PrintReceipt,PrintImmediate,TransactionCode,RejectCode,ActualCharge,OffLineInd,FundsTrf," & _
                                "DeleteFlag,CurrencyCode,CurrencyRate,CurrencyAmount " & _
                                " from dailytransactions d" & _
                                " where branchcode=" & iBranchId & " and trndate='" & GetDateStringForSQL(vTrnDate, False) & "'" & _
                                " and tokenid='" & Replace(sTokenId, "'", "''") & "'" & _
                                " and denominationflag=0" & _
                                " and type<>18 and IsNull(status,0)=0 and crdr = 4  order by Acno,auto desc "

            End If

            ' A caller-supplied dt is filled and returned; otherwise a new table named after
            ' TableName comes back.
            Return OpenDataTable(strQuery, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTokenId", g_modName, True)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Gives the next Auto within a numbering band chosen by the currency's indexkey; a null or 0
    ''' indexkey counts as 1. The band runs from indexkey*10000+1 to (indexkey+1)*10000-1, with the
    ''' branch code written in front of both bounds unless the branch is 9999. For example, indexkey
    ''' 2 at branch 12 searches between 1220001 and 1229999.
    ''' </summary>
    Private Function GetNextDailyAutoByCurrencyCode(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal pCurrencyCode As String) As Integer
        Dim ResultSet As New DataTable
        Dim CurrencyTable As New DataTable
        Dim CurrentMnth As Short
        Dim PrevMnth As String = ""
        Dim iBranchCode As Integer
        Dim iSqlQry As String
        Dim iCrntLimit As String

        Dim CBS_LDG_QRY As String
        Dim PrevLdgSeq As Integer

        Try
            iBranchCode = BranchID

            CurrentMnth = 1

            iSqlQry = "select indexkey from currency where code='" & Replace(pCurrencyCode, "'", "''") & "'"

            CurrencyTable = OpenDataTable(iSqlQry, "Currency", True)
            ' When the currency code is not found, PrevMnth stays empty and CurrentMnth stays 1.
            ' For branch 12 the range is then "between 12 and 1219999".
            If CurrencyTable.Rows.Count <> 0 Then
                If IsDBNull(CurrencyTable.Rows(0).Item("indexkey")) Then
                    CurrentMnth = 1
                Else
                    ' IIf evaluates both arguments, and Option Strict Off lets the Object value be
                    ' compared and assigned to a Short.
                    CurrentMnth = IIf(CurrencyTable.Rows(0).Item("indexkey") = 0, 1, CurrencyTable.Rows(0).Item("indexkey"))
                End If

                ' The Double converts to text: indexkey 2 gives "20000", which becomes 20001
                ' below. Only a negative indexkey takes the "00001" path.
                PrevMnth = CurrentMnth * 10000.0
                If Val(PrevMnth) <= 0 Then
                    PrevMnth = "00001"
                Else
                    PrevMnth = Val(PrevMnth) + 1
                End If


            End If
            CurrencyTable = Nothing


            If iBranchCode <> 9999 Then

                PrevLdgSeq = (CurrentMnth + 1) * 10000.0
                PrevLdgSeq -= 1

                ' The bounds are built by joining digits as text, not by adding numbers. For
                ' example, branch 12 and "20001" give 1220001.
                iCrntLimit = " and auto between " & iBranchCode & PrevMnth & " and " & iBranchCode & PrevLdgSeq

            Else

                PrevLdgSeq = (CurrentMnth + 1) * 10000.0
                PrevLdgSeq -= 1

                iCrntLimit = " and auto between " & PrevMnth & " and " & PrevLdgSeq

            End If
            ' There is no null replacement here, so an empty band comes back as NULL and starts
            ' the band below.
            CBS_LDG_QRY = "select max(auto)+ 1 as NewValue from dailytransactions" _
                            & " where BranchCode = " & BranchID _
                            & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "'"
            iSqlQry = CBS_LDG_QRY & iCrntLimit

            ResultSet = OpenDataTable(iSqlQry, TableName, True)
            If ResultSet.Rows.Count <> 0 Then
                If IsDBNull(ResultSet.Rows(0).Item(0)) Then
                    If iBranchCode <> 9999 Then
                        ' First voucher of the band: with branch 12 and indexkey 2 this returns
                        ' 1220001. For branch 9999 the example returns 20001.
                        Return Val(iBranchCode & PrevMnth)
                    Else
                        Return Val(PrevMnth)
                    End If
                Else
                    Return ResultSet.Rows(0).Item(0)
                End If
            Else
                Return 1
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextDailyAutoByCurrencyCode", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the next Auto of a branch and day as max+1. The first voucher of a day gets
    ''' BranchID*100000+1, so branch 12 starts at 1200001 and continues 1200002 and so on.
    ''' </summary>
    Public Function GetNextDailyAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim rsTemp As DataTable
        Dim iNextAuto As Integer
        Dim strQuery As String

        Try

            strQuery = "select " & GetIsNullForSQL() & "(max(auto),0)+1 as NewValue from dailytransactions" _
                & " where branchcode = " & BranchID _
                & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "'"
            rsTemp = OpenDataTable(strQuery, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                iNextAuto = rsTemp.Rows(0).Item(0)
                If iNextAuto = 1 Then
                    ' Integer multiplication overflows for branch codes above 21474. The
                    ' OverflowException is wrapped by the Catch below.
                    iNextAuto = (BranchID * 100000)
                    iNextAuto = iNextAuto + 1
                End If
                ' When the query returns no row, the Try ends without a Return and the function
                ' yields 0.
                Return iNextAuto
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextDailyAuto", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Gets the next Auto from the stored procedure LANVOVEX_GetNextDailyAuto over a connection
    ''' from cnOpenSP, reading the procedure's return value. The Finally block closes that
    ''' connection and disposes the command on success and on failure.
    ''' </summary>
    Public Function GetNextDailyAutoBySP(iBranchId As Integer, dTrnDate As Date) As Integer
        Dim dbcon As DbConnection
        Dim cmd As DbCommand
        Try
            dbcon = cnOpenSP()
            cmd = dbcon.CreateCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "LANVOVEX_GetNextDailyAuto"
            Dim recCount As Int16 = 0
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                cmd.Parameters.Add(GetDBParameter(cmd, "BranchCode", Data.DbType.Int32, iBranchId, Data.ParameterDirection.Input))
                cmd.Parameters.Add(GetDBParameter(cmd, "TrnDate", Data.DbType.DateTime, dTrnDate, Data.ParameterDirection.Input))

                ' The return parameter is created with the Oracle client type so that it matches
                ' the command of the Oracle connection.
                Dim returnValue As New System.Data.OracleClient.OracleParameter
                returnValue.ParameterName = "ReturnValue"
                returnValue.DbType = Data.DbType.Int32
                returnValue.Direction = ParameterDirection.ReturnValue
                cmd.Parameters.Add(returnValue)

                cmd.CommandTimeout = 180
                cmd.ExecuteNonQuery()
                ' Value is an Object. Option Strict Off converts it to Integer on return, and a
                ' DBNull here would raise an error.
                Return returnValue.Value
            Else

                ' SQL Server parameter names carry the @ prefix, while the Oracle branch uses bare
                ' names.
                cmd.Parameters.Add(GetDBParameter(cmd, "@BranchCode", Data.DbType.Int32, iBranchId, Data.ParameterDirection.Input))
                cmd.Parameters.Add(GetDBParameter(cmd, "@TrnDate", Data.DbType.DateTime, dTrnDate, Data.ParameterDirection.Input))

                Dim returnValue As New System.Data.SqlClient.SqlParameter
                returnValue.ParameterName = "@ReturnValue"
                returnValue.SqlDbType = SqlDbType.Int
                returnValue.Direction = ParameterDirection.ReturnValue
                cmd.Parameters.Add(returnValue)

                cmd.CommandTimeout = 180
                cmd.ExecuteNonQuery()
                Return returnValue.Value

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextDailyAutoBySP", g_modName, True)
        Finally
            ' dbcon is still Nothing when cnOpenSP throws, so it is checked before use.
            If Not IsNothing(dbcon) AndAlso dbcon.State = ConnectionState.Open Then dbcon.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dbcon = Nothing
            cmd = Nothing
        End Try

    End Function
    ''' <summary>
    ''' True when the cheque number of the account is on a live voucher that is either unauthorised
    ''' or authorised while marked offline. The row given by BranchCode and auto_Renamed does not
    ''' count against itself.
    ''' </summary>
    Public Function IsChequeInTransaction(ByVal Acno As Long, ByVal ChequeNo As Integer, ByVal auto_Renamed As Integer, ByVal BranchCode As Integer) As Boolean
        Dim rsTemp As New DataTable
        Dim rsRow As DataRow
        Dim strSQL As String

        Try
            strSQL = "select branchcode, auto, acno, chequenumber from dailytransactions" _
                    & " where acno=" & Acno _
                    & " and chequenumber=" & ChequeNo _
                    & " and " & GetIsNullForSQL() & "(status,0)=0 and " _
                    & "(authorised=0 or (authorised = 1 and offlineind = 1))"

            rsTemp = OpenDataTable(strSQL, TableName, True)
            If Not rsTemp Is Nothing Then
                If rsTemp.Rows.Count <> 0 Then
                    ' When both auto and branch are given, the caller's own row is skipped. Any
                    ' other row counts, including matches from other branches.
                    If ((auto_Renamed <> 0) And (BranchCode <> 0)) Then
                        For Each rsRow In rsTemp.Rows
                            If rsRow.Item("branchcode") <> BranchCode Or rsRow.Item("auto") <> auto_Renamed Then
                                ' The loop keeps going after a match, and the result stays False
                                ' when only the caller's row matched. For example, rows (5,10)
                                ' with arguments 5,10 give False, and adding a row (6,10) gives
                                ' True.
                                IsChequeInTransaction = True
                            End If
                        Next
                    Else
                        Return True
                    End If
                End If
                rsTemp = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsChequeInTransaction", g_modName, True)
        End Try

    End Function


#Region "Members called from the business layer (bDailyTransactions, uDailyTransactions, uCleringTransactions)"

    ''' <summary>
    ''' Posts pAmount to the account's balance the way the insert procedure does on passing:
    ''' credits (CrDr 1-3) add and debits (CrDr 4 and above) subtract, and a deletion
    ''' moves nothing. Base type 1 (GL/PL) moves GLPL and,
    ''' away from branch 9999, BranchGLPL; base types 2-5 move AccountMaster.ClearBalance and the
    ''' account type's GL head; base type 6 (term deposits) moves only the GL head.
    ''' </summary>
    Public Function UpdateBalance(ByVal pAcNo As Double, ByVal pCrDr As Short, ByVal pAmount As Decimal, ByVal pTrnProcessType As EnumClass.TransProcessEnum, ByVal pBaseType As Short, ByVal pBranchCode As Integer) As Boolean
        Try
            ' A deletion or a zero amount gives 0, and then no balance is touched.
            Dim amt As Decimal = SignedBalanceAmount(pCrDr, pAmount, pTrnProcessType)
            If amt = 0 Then Return True

            Dim glAcno As Double = 0
            Dim acType As Integer = 0
            ' The GL head comes from the account type whose currency matches the account's
            ' currency. A null glaccountnumber reads as 0, and a missing account leaves both
            ' acType and glAcno at 0.
            Dim dt As DataTable = OpenParamTable(TableName, "select a.actype, " & GetIsNullForSQL() & "(a1.glaccountnumber,0) as glacno from accounts a, accounttype a1" &
                                                 " where a.acno=@p0 and a.actype=a1.code and a.currencycode=a1.currencycode", pAcNo)
            If dt.Rows.Count > 0 Then
                acType = Val(dt.Rows(0)("actype") & "")
                glAcno = Val(dt.Rows(0)("glacno") & "")
            End If
            ' Branch 9999 never moves the type's GL head. A base type 1 account there still moves
            ' its own GLPL row.
            If pBranchCode = 9999 Then glAcno = 0

            Select Case pBaseType
                Case 1
                    UpdateGLBalance(pAcNo, pBranchCode, amt)
                    ' For a GL/PL account, the type's GL head moves as well only when the account
                    ' type is 2.
                    If acType = 2 And glAcno > 0 Then UpdateGLBalance(glAcno, pBranchCode, amt)
                Case 2 To 5
                    ' ClearBalance is moved in place, with null treated as 0. If no account row
                    ' matches, nothing changes and no error is raised.
                    ExecuteParamQuery("update accountmaster set clearbalance=" & GetIsNullForSQL() & "(clearbalance,0) + @p0 where acno=@p1", amt, pAcNo)
                    If glAcno > 0 Then UpdateGLBalance(glAcno, pBranchCode, amt)
                Case 6
                    If glAcno > 0 Then UpdateGLBalance(glAcno, pBranchCode, amt)
            End Select
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBalance", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' The amount UpdateBalance adds to the balance: credits (CrDr 1-3) count plus and debits
    ''' minus; a deletion gives 0 (only unpassed vouchers are deleted, and they moved no balance).
    ''' For example a debit of 100 gives -100.
    ''' </summary>
    Public Shared Function SignedBalanceAmount(ByVal pCrDr As Short, ByVal pAmount As Decimal, ByVal pTrnProcessType As EnumClass.TransProcessEnum) As Decimal
        Dim amt As Decimal = pAmount
        ' CrDr 4 and above count as debits, so a debit of 250 becomes -250.
        If pCrDr > 3 Then amt = -amt
        If pTrnProcessType = EnumClass.TransProcessEnum.Deletion Then amt = 0
        Return amt
    End Function

    ''' <summary>
    ''' Adds pAmount to the GLPL clear balance and, except at branch 9999, to that branch's
    ''' BranchGLPL closing balance. A missing row is skipped without error.
    ''' </summary>
    Private Sub UpdateGLBalance(ByVal pGLAcno As Double, ByVal pBranchCode As Integer, ByVal pAmount As Decimal)
        ExecuteParamQuery("update glpl set clearbalance=" & GetIsNullForSQL() & "(clearbalance,0) + @p0 where acno=@p1", pAmount, pGLAcno)
        If pBranchCode <> 9999 Then
            ExecuteParamQuery("update branchglpl set closingbalance=" & GetIsNullForSQL() & "(closingbalance,0) + @p0 where acno=@p1 and branchcode=@p2", pAmount, pGLAcno, pBranchCode)
        End If
    End Sub

    ''' <summary>
    ''' The transfer vouchers (CrDr 3 and 6; cash scrolls are numbered apart) of one transfer scroll
    ''' entered at lgBranchId, in entry order, with zero
    ''' columns for the exchange/commission figures the business layer fills in. Deletion_ID 0
    ''' gives the live vouchers; any other value gives those whose status is that value.
    ''' </summary>
    Public Function GetTrnLstForTransferByScroll(ByVal lgScrollId As Integer, ByVal lgBranchId As Integer, Optional ByVal Deletion_ID As Short = 0) As DataTable
        Try
            ' Deletion_ID is compared with the status column, with null taken as 0, so 0 selects
            ' the live vouchers.
            Return OpenParamTable(TableName, "select d.*, 0.0 as cmexch, 0.0 as commission, 0.0 as serviceTax, 0.0 as LockerPenal, 0.0 as MOFCrDiffAmt, 0.0 as MOFDrDiffAmt" &
                                  " from dailytransactions d where d.scrollid=@p0 and d.transactioncode=@p1 and d.crdr in (3,6) and " & GetIsNullForSQL() & "(d.status,0)=@p2 order by d.auto",
                                  lgScrollId, lgBranchId, Deletion_ID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnLstForTransferByScroll", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' The live vouchers of one transfer scroll of pBranchCode dated pTrnDate, with a zero cmexch
    ''' column the business layer fills in. pWorkingDate is not used for the selection.
    ''' </summary>
    Public Function GetTransListByTransferScrollID(ByVal pBranchCode As Integer, ByVal pScrollID As Integer, ByVal pTrnDate As Object, ByVal pWorkingDate As Object) As DataTable
        Try
            ' CDate converts pTrnDate and raises an error when the value is not a date.
            Return OpenParamTable(TableName, "select d.*, 0.0 as cmexch from dailytransactions d where d.scrollid=@p0 and d.transactioncode=@p1 and d.trndate=@p2 and " &
                                  GetIsNullForSQL() & "(d.status,0)=0 order by d.auto", pScrollID, pBranchCode, CDate(pTrnDate))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransListByTransferScrollID", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Hands the unauthorised vouchers of a scroll to another node and/or operator (a value of 0
    ''' leaves that field as it is). True when at least one voucher was changed.
    ''' </summary>
    Public Function UpdateUnTallyTransferBatchByOprOrNode(ByVal lgBranchId As Integer, ByVal lgScrollId As Integer, ByVal lgNewNode As Integer, ByVal lgNewOpr As Integer) As Boolean
        Try
            Dim sets As New List(Of String)
            ' @p2 and @p3 are always passed, so their positions stay fixed even when a field is
            ' left out of the SET list.
            If lgNewNode > 0 Then sets.Add("entrynode=@p2")
            If lgNewOpr > 0 Then sets.Add("operator=@p3")
            ' When neither node nor operator is given, the method returns False without reaching
            ' the database.
            If sets.Count = 0 Then Return False
            Return ExecuteParamQuery("update dailytransactions set " & String.Join(",", sets) & " where transactioncode=@p0 and scrollid=@p1 and " &
                                     GetIsNullForSQL() & "(authorised,0)=0 and " & GetIsNullForSQL() & "(status,0)=0", lgBranchId, lgScrollId, lgNewNode, lgNewOpr) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnTallyTransferBatchByOprOrNode", g_modName, True)
        End Try
    End Function

    ''' <summary>True when the token is held by a live, not yet authorised voucher of the branch.</summary>
    Public Function IsTokenInTrn(ByVal pTokenID As String, ByVal pBranchCode As Integer) As Boolean
        Try
            ' Any live, unauthorised row of the branch with the token counts, whatever its day.
            Return OpenParamTable(TableName, "select auto from dailytransactions where tokenid=@p0 and branchcode=@p1 and " & GetIsNullForSQL() & "(status,0)=0 and " &
                                  GetIsNullForSQL() & "(authorised,0)=0", pTokenID, pBranchCode).Rows.Count > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTokenInTrn", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' True when the draft (issuing branch, series, number) is already being paid by a live debit
    ''' voucher that is not yet authorised, so a second payment must wait.
    ''' </summary>
    Public Function CheckDDPaidInUnAuthorisedLst(ByVal lgRemitBr As Integer, ByVal sInstrAlpha As String, ByVal lgInstrNo As Integer) As Boolean
        Try
            ' The remittance detail is joined on auto, branch and date together, since Auto
            ' repeats across branches and days.
            Return OpenParamTable(TableName, "select d.auto from dailytransactions d, trnremitdetails r where r.auto=d.auto and r.branchcode=d.branchcode and r.trndate=d.trndate" &
                                  " and r.rembranchcode=@p0 and r.instrumentalpha=@p1 and r.instrumentnumber=@p2 and d.crdr>3 and " &
                                  GetIsNullForSQL() & "(d.status,0)=0 and " & GetIsNullForSQL() & "(d.authorised,0)=0", lgRemitBr, sInstrAlpha, lgInstrNo).Rows.Count > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDDPaidInUnAuthorisedLst", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Total of today's live remittance vouchers of the given remitting branch for DD: issues
    ''' (pDDIssuePayTp 1, credit natures) or payments (2, debit natures). Same-branch drafts, so the
    ''' amount is already in base currency. 0 when there are none.
    ''' </summary>
    ' Plain form written from its callers (branch-wise DD limit check).
    Public Function GetTotalDDIssueOrPaymentAmt(ByVal pDDIssuePayTp As Short, ByVal lgBranchId As Integer) As Decimal
        Try
            Return SumRemitAmount("DD", pDDIssuePayTp, lgBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalDDIssueOrPaymentAmt", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' As GetTotalDDIssueOrPaymentAmt for mail (pMTTTInd 1, "MT") or telegraphic (2, "TT")
    ''' transfers; pIssPayInd 1 totals issues and 2 payments.
    ''' </summary>
    ' Plain form written from its callers (branch-wise MT/TT limit check).
    Public Function GetTotalMTTTIssueOrPaymentAmt(ByVal pMTTTInd As Short, ByVal pIssPayInd As Short, ByVal pBranchId As Integer) As Decimal
        Try
            ' Any pMTTTInd other than 1 is treated as "TT".
            Return SumRemitAmount(IIf(pMTTTInd = 1, "MT", "TT"), pIssPayInd, pBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalMTTTIssueOrPaymentAmt", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums voucher amounts of live vouchers joined to their remittance details for one remitting
    ''' branch and one sub-transaction code. pIssPayInd 1 selects crdr up to 3, and any other value
    ''' selects crdr above 3. The code is compared with upper(subtrcode), so it must be passed in
    ''' capitals.
    ''' </summary>
    Private Function SumRemitAmount(ByVal pSubTrCode As String, ByVal pIssPayInd As Short, ByVal pRemBranch As Integer) As Decimal
        Dim dt As DataTable
        dt = OpenParamTable(TableName, "select sum(d.amount) from dailytransactions d, trnremitdetails r where r.auto=d.auto and r.branchcode=d.branchcode and r.trndate=d.trndate" &
                            " and r.rembranchcode=@p0 and upper(r.subtrcode)=@p1 and d.crdr" & IIf(pIssPayInd = 1, "<=3", ">3") & " and " &
                            GetIsNullForSQL() & "(d.status,0)=0", pRemBranch, pSubTrCode)
        ' SUM over no rows gives NULL, which is returned as 0.
        If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return 0
        Return CDec(dt.Rows(0)(0))
    End Function

    ''' <summary>
    ''' Live vouchers of the branch still waiting for their denominations (DenominationFlag not
    ''' set), optionally narrowed to a currency, one voucher (pAutoNo), unauthorised vouchers only
    ''' (blnUnAutho) and one operator (intOpr).
    ''' </summary>
    ' Plain form written from its caller (bDailyTransactions.GetListForDenominationEntry).
    Public Function GetListForDenominationEntry(ByVal lgBranchId As Integer, ByVal pCurrencyCode As String, ByVal pAutoNo As Integer, ByVal blnUnAutho As Boolean, ByVal intOpr As Integer) As DataTable
        Dim sSql As String
        Try
            ' Each filter is added only for a meaningful argument: a non-empty currency, an Auto
            ' above 0, the unauthorised flag, or an operator above 0.
            sSql = "select * from dailytransactions where branchcode=@p0 and " & GetIsNullForSQL() & "(status,0)=0 and " &
                   GetIsNullForSQL() & "(denominationflag,0)=0"
            If pCurrencyCode <> "" Then sSql = sSql & " and currencycode=@p1"
            If pAutoNo > 0 Then sSql = sSql & " and auto=@p2"
            If blnUnAutho Then sSql = sSql & " and " & GetIsNullForSQL() & "(authorised,0)=0"
            If intOpr > 0 Then sSql = sSql & " and operator=@p3"
            ' All four values are always passed in fixed @p positions. A value whose placeholder
            ' was not added to the SQL has no effect.
            Return OpenParamTable(TableName, sSql & " order by auto", lgBranchId, pCurrencyCode, pAutoNo, intOpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDenominationEntry", g_modName, True)
        End Try
    End Function

#End Region

End Class
