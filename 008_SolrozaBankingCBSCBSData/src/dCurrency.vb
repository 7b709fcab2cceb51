' Reads and writes the currency master table and its history, modification-log and rate-import
' tables by building SQL text and handing it to the inherited OpenDataTable, ExecuteQuery and
' ExecuteScalar helpers. Most list queries drop rows whose status is 9, often also require islive
' 1, and sort by IndexKey. GetBackDatedList only finds a dated snapshot after
' TransferToCurrencyHistory has written one for that date; otherwise it falls back to the current
' master list. Rate-import rows whose authorised flag is 1 are treated as pending:
' GetCurrecyImportRecord lists them, and UpdateCurrecyImportRecordForAutho clears the flag on pass
' or reject. Errors inside each method's Try block are rethrown through LANVOVEXError with the
' method and module names.
Imports Solroza.Banking.CBS.Enums
Public Class dCurrency
    Inherits DataCommon

    ''' <summary>
    ''' Used both as the table in generated select queries and as the name given to the returned
    ''' DataTable.
    ''' </summary>
    Private Const TableName As String = "Currency"
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError so a raised error shows where it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCurrency"

    Public Function GetListForTrfBatch() As DataTable
        Try
            ' Null status counts as 0 and so is kept, but null islive also counts as 0 and so is
            ' dropped; only live, non-deleted currencies reach the batch list.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) + " where " + GetIsNullForSQL() + "(status,0)<>9 and " + GetIsNullForSQL() + "(islive,0)=1 Order By IndexKey"

            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTrfBatch", gModuleName, True)
        End Try
    End Function


    ''pInclDeletedCurrency=True will include the currecs with status =9


    Public Function GetList(ByVal pInclDeletedCurrency As Boolean, Optional ByVal blnoderbynumcode As Boolean = False) As DataTable
        Try
            Dim sSQL As String = dbHelper.GetSelectQuery("currency")

            If pInclDeletedCurrency = False Then
                ' Excluding deleted rows also requires islive 1, so a currency that is not deleted
                ' but not live disappears as well.
                sSQL = dbHelper.GetSelectQuery(TableName) + " WHERE " + GetIsNullForSQL() + "(status,0) <> 9 and " + GetIsNullForSQL() + "(islive,0) = 1"
            End If

            ' The sort is appended after any WHERE clause, so both paths give valid SQL;
            ' GetList(False, True) ends with "(islive,0) = 1 order by numcode".
            If blnoderbynumcode Then
                sSQL = sSQL + " order by numcode"
            Else
                sSQL = sSQL + " Order By IndexKey"
            End If

            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Function GetBaseCurrency() As DataTable
        Try
            ' There is no status filter here, so a flagged row with status 9 is still returned,
            ' and more than one flagged row gives more than one result row.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) + " where isbasecurrency=1"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseCurrency", gModuleName, True)
        End Try
    End Function

    Public Function GetRecord(ByVal pCode As String, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' sQuery is ByRef, so a blank value is replaced by the built query and the caller sees
            ' it; a non-blank value is run as given and pCode is ignored. Both sides are
            ' uppercased, so "usd" matches "USD".
            If sQuery.Trim() = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) + " where UPPER(code) = UPPER('" + Replace(pCode, "'", "''") + "')"
            End If

            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Returns whatever the inherited UpdateDataTable reports for the table passed in.
            Return Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Function GetRecordByNumCode(ByVal pCode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim sSQL As String
            ' pCode is an Integer, so it is concatenated without quotes; unlike GetRecord, sQuery
            ' is ByVal and the built text is not passed back.
            If sQuery.Trim() = "" Then
                sSQL = dbHelper.GetSelectQuery(TableName) + " where NumCode = " & pCode
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByNumCode", gModuleName, True)
        End Try
    End Function

    Public Function GetListForCurrencyConv(Optional ByVal pblnOnlyOthCurrencies As Boolean = False) As DataTable
        Try
            Dim strSQL As String = "select code,notrate from currency where " + GetIsNullForSQL() + "(status,0)<>9 "

            ' The flag picks one of two disjoint sets: True gives live currencies, and the default
            ' False gives only those with islive 0 or null.
            If pblnOnlyOthCurrencies = True Then
                strSQL = strSQL + " and " + GetIsNullForSQL() + "(islive,0)=1"
            Else
                strSQL = strSQL + " and " + GetIsNullForSQL() + "(islive,0)=0"
            End If

            strSQL = strSQL + " Order By IndexKey"
            Return OpenDataTable(strSQL, "currency", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCurrencyConv", gModuleName, True)
        End Try
    End Function


    Public Function GetListForCableRateEntry() As DataTable
        Try
            ' No status or islive filter is applied, so every row, including status 9 rows, is
            ' listed; the DataTable is given an empty name.
            Dim strSQL As String = "select code,name,notrate,cablerate,commissionpct,buyingrate,sellingrate,applcableRatedate from currency Order By IndexKey"
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCableRateEntry", gModuleName, True)
        End Try
    End Function
    Function TransferToCurrencyHistory(ByVal pWorkingDate) As Boolean
        Try

            Dim strSQL As String

            ' Deleting that date's snapshot before inserting means a rerun for the same working
            ' date replaces the rows rather than duplicating them. CDate throws on a value it
            ' cannot convert.
            strSQL = "delete from currencyhistory where ApplCableRateDate = '" + GetDateStringForSQL(CDate(pWorkingDate), False) + "'"
            ExecuteQuery(strSQL, True, 180)

            ' Copies every currency row whatever its status or islive, and stamps
            ' ApplCableRateDate with the working date instead of the row's own value, so the whole
            ' snapshot can later be found by that one date.
            strSQL = "insert into CurrencyHistory(code,numcode,name,shortname,notrate,fracname,cablerate,buyingrate,sellingrate,interestdays,operator,supervisor,entrydate,authodate" & _
                     ",status,nostroglacno,isbasecurrency,roundoff,indexkey,GovtTrnGlAcno,IncomeGLAcno,islive,commissionPCT,ApplCableRateDate,ExchangeAcno,TransferBuyingRate,TransferSellingRate,NonMonetaryNostroGLAc)" & _
                     " select code,numcode,name,shortname,notrate,fracname,cablerate,buyingrate,sellingrate,interestdays,operator,supervisor,entrydate,authodate" & _
                     ",status,nostroglacno,isbasecurrency,roundoff,indexkey,GovtTrnGlAcno,IncomeGLAcno,islive,commissionPCT,'" & GetDateStringForSQL(CDate(pWorkingDate), False) & "',ExchangeAcno,TransferBuyingRate,TransferSellingRate,NonMonetaryNostroGLAc From Currency"
            ExecuteQuery(strSQL, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TransferToCurrencyHistory", gModuleName, True)
        End Try
    End Function

    Public Function GetBackDatedList(ByVal pDate As Date) As DataTable
        Try
            Dim sSQL As String
            Dim dt As DataTable

            ' Reads the snapshot for exactly this date with the same status and islive filter that
            ' GetList(False) uses.
            sSQL = dbHelper.GetSelectQuery("currencyhistory") + " where applcableratedate='" + GetDateStringForSQL(pDate, False) + "' and " + GetIsNullForSQL() + "(status,0)<>9 and " + GetIsNullForSQL() + "(islive,0)=1 Order By IndexKey"
            dt = OpenDataTable(sSQL, "", True)

            ' With no snapshot for the date, the live master list is returned instead, and the
            ' caller cannot tell which source was used; a date before any transfer ran gives the
            ' current rates.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                dt = GetList(False)
            End If

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBackDatedList", gModuleName, True)
        End Try
    End Function


    Public Function GetCurrency(ByRef pCurr As String) As DataTable
        'pCurr = "ALL" or Actual code
        Dim strQuery As String = ""
        ' The comparison with "ALL" is case-sensitive, so "all" is treated as a currency code and
        ' filtered on. This part runs outside the Try block.
        If pCurr <> "ALL" Then
            strQuery = "where UPPER(code) = UPPER('" + Replace(pCurr, "'", "''") + "') "
        End If

        Try
            Dim sSQL As String = " select  code as CurrencyCode from  Currency  " + strQuery

            sSQL = sSQL + " Order By IndexKey"
            Return OpenDataTable(sSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrency", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' To check if any other currency is already being considered has base Currency  
    ''' </summary>
    ''' <param name="pCurrencyCode"></param>
    ''' <returns>True: No Currency selected has base Currency ,False:Other Currency is selected as base Currency </returns>
    Public Function CheckBaseCurrency(ByVal pCurrencyCode As String) As Boolean
        Dim sSQL As String = ""

        Try
            ' Counts base-currency rows other than the given code, which is trimmed and uppercased
            ' first, ignoring status 9. If USD is the base, "usd " gives count 0 and True, while
            ' "EUR" gives count 1 and False.
            sSQL = "select COUNT(CODE) from currency where isbasecurrency  = 1  And upper(code)  <> '" + Replace(pCurrencyCode.Trim().ToUpper, "'", "''") + "'  And " + GetIsNullForSQL() + "(Status,0) <> 9"

            If ExecuteScalar(sSQL, True) > 0 Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckBaseCurrency", gModuleName, True)
        End Try
    End Function
    Public Function GetBaseCurrencyNostroGlAcno() As Double
        Dim sSQL As String
        Dim dValue

        Try
            ' Tier1 banks always use NostroGLAcno. Other banks use NONMONETARYNOSTROGLAC unless it
            ' is null or 0; with 0 there and 1001 in NostroGLAcno, the result is 1001.
            If getBankNature() = EnumClass.BankNatureEnum.Tier1Bank Then
                sSQL = "select  NostroGLAcno as NostroGLAcno from currency where IsBaseCurrency = 1"
            Else
                sSQL = "select case when " + Me.GetIsNullForSQL + "(NONMONETARYNOSTROGLAC,0) = 0 then NostroGLAcno else NONMONETARYNOSTROGLAC end as NostroGLAcno from currency where IsBaseCurrency = 1"
            End If

            dValue = ExecuteScalar(sSQL, True)

            ' With no base-currency row or a null value, 0 is returned, so a 0 result means no
            ' account was found.
            If IsNothing(dValue) OrElse IsDBNull(dValue) Then
                dValue = 0
            End If

            Return dValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseCurrencyNostroGlAcno", gModuleName, True)
        Finally
            ' The Finally block runs after the return value has been evaluated, so clearing dValue
            ' does not change the result.
            dValue = Nothing
        End Try

    End Function
    Function InsertIntoCurrecnyModificationLog(ByVal currModLog As String) As Boolean
        Try
            ' currModLog is the caller's full VALUES list text. On Oracle the sequence's next
            ' value is prepended as the first column; on other database types the list is used
            ' unchanged and must match the table's columns by itself.
            If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                currModLog = " SEQ_CurrencyModificationLog.nextval, " + currModLog
            End If

            Return ExecuteQuery(" insert into CurrencyModificationLog values (" + currModLog + ")", True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoCurrecnyModificationLog", gModuleName, True)
        End Try
    End Function
    Function InsertIntoCurrencyRateImport(ByVal Auto As Long, _
                                           ByVal Code As String, _
                                           ByVal Name As String, _
                                           ByVal NotRate As Decimal, _
                                           ByVal CableRate As Decimal, _
                                           ByVal BuyingRate As Decimal, _
                                           ByVal SellingRate As Decimal, _
                                           ByVal TransferBuyingRate As Decimal, _
                                           ByVal TransferSellingRate As Decimal, _
                                           ByVal ApplCableRateDate As Object, _
                                           ByVal Status As Int16, _
                                           ByVal Authorised As Int16, _
                                           ByVal EntryDate As Object, _
                                           ByVal OperatorId As Int16, _
                                           ByVal pEntryNode As Int32) As Boolean


        Dim strSQL As String = ""
        Try

            strSQL = " Insert into CurrencyRateImport (Auto,Code,Name,NotRate,CableRate,BuyingRate,SellingRate,TransferBuyingRate,TransferSellingRate,ApplCableRateDate,Status,Authorised,EntryDate,Operator,EntryNode) values ("
            ' Text values have their single quotes doubled, numbers are concatenated unquoted, and
            ' both dates go through GetDateStringForSQL inside quotes; OperatorId fills the
            ' Operator column.
            strSQL = strSQL & Auto & "," & "'" & Replace(Code, "'", "''") & "','" & Replace(Name, "'", "''") & "'," & NotRate & "," & CableRate & "," & BuyingRate & "," & SellingRate & "," & TransferBuyingRate & "," & TransferSellingRate & _
                     ",'" & GetDateStringForSQL(ApplCableRateDate, False) & "'," & Status & "," & Authorised & ",'" & GetDateStringForSQL(EntryDate, False) & "'," & OperatorId & "," & pEntryNode & ")"

            ' Returns what ExecuteQuery reports for the insert.
            InsertIntoCurrencyRateImport = ExecuteQuery(strSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoCurrencyRateImport", gModuleName, True)
        End Try

    End Function
    Public Function GetCurrecyImportRecord(ByVal auto As Long, ByVal authorised As Int16) As DataTable
        Dim strSQL As String
        Try
            ' authorised chooses the query shape rather than a filter value. A value of 1 lists
            ' distinct pending batches across all autos with the operator's Alphacode and ignores
            ' the auto argument; the inner join drops rows whose operator has no users row. Any
            ' other value returns all columns of the pending rows for the given auto.
            If (authorised = 1) Then
                strSQL = "select distinct c.Auto,c.ApplCableRateDate,u.Alphacode as Opr from CurrencyRateImport c inner join users u on c.operator = u.code WHERE " + GetIsNullForSQL() + "(c.status,0) <> 9 and " + GetIsNullForSQL() + "(c.authorised,0) = 1 "
            Else
                strSQL = dbHelper.GetSelectQuery("CurrencyRateImport") & " WHERE auto =" & auto & " and " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(authorised,0) = 1 "
            End If
            Return OpenDataTable(strSQL, "CurrencyRateImport", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrecyImportRecordForAutho", gModuleName, True)
        End Try
    End Function
    Public Function UpdateCurrecyImportRecordForAutho(ByVal auto As Long, ByVal code As String, ByVal supervisor As Int32, ByVal authoDate As Object, ByVal passReject As Int16, ByVal pAuthoNode As Int32) As Boolean
        Dim strSQL As String = ""
        Try
            ' Quotes are doubled once here because code is used in every branch below.
            code = Replace(code, "'", "''")

            ' SqlServer stamps authodate with the server's getdate() and ignores authoDate, while
            ' Oracle writes the formatted authoDate. Pass only clears authorised, and reject also
            ' sets Status 9. Both updates match only pending, non-deleted rows, so a second call
            ' on the same row changes nothing.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.SqlServer
                    Select Case passReject
                        Case EnumClass.AuthoEnum.PassEntry
                            strSQL = " update CurrencyRateImport set authorised=0,supervisor=" & supervisor & ",authodate=getdate(),AuthoNode=" & pAuthoNode & " WHERE auto =" & auto & " and Code='" & code & "' and " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(authorised,0) = 1 "


                        Case EnumClass.AuthoEnum.RejectEntry
                            strSQL = " update CurrencyRateImport set authorised=0,Status=9,supervisor=" & supervisor & ",authodate=getdate(),AuthoNode=" & pAuthoNode & " WHERE auto =" & auto & " and Code='" & code & "' and " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(authorised,0) = 1 "

                    End Select

                Case EnumClass.DataBaseTypeEnum.Oracle
                    Select Case passReject
                        Case EnumClass.AuthoEnum.PassEntry
                            strSQL = " update CurrencyRateImport set authorised=0,supervisor=" & supervisor & ",authodate='" & GetDateStringForSQL(authoDate, False) & "',AuthoNode=" & pAuthoNode & " WHERE auto =" & auto & " and Code='" & code & "' and " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(authorised,0) = 1 "

                        Case EnumClass.AuthoEnum.RejectEntry
                            strSQL = " update CurrencyRateImport set authorised=0,Status=9,supervisor=" & supervisor & ",authodate='" & GetDateStringForSQL(authoDate, False) & "',AuthoNode=" & pAuthoNode & " WHERE auto =" & auto & " and Code='" & code & "' and " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(authorised,0) = 1 "

                    End Select

            End Select

            ' When DBType or passReject matches no case, strSQL is still the empty string and that
            ' is what goes to ExecuteQuery.
            UpdateCurrecyImportRecordForAutho = ExecuteQuery(strSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCurrecyImportRecordForAutho", gModuleName, True)
        End Try


    End Function
    Public Function GetNextCurrecyImportAuto() As Long
        Try
            ' The number comes from the inherited GetNextAutoNo for the CurrencyRateImport table.
            Return GetNextAutoNo("CurrencyRateImport")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCurrecyImportAuto", gModuleName, True)
        End Try
    End Function
    Function getInsurancePremiumPaybleGLAcno(ByVal strCurrencycode As String) As Double
        Try
            Dim dReturnValue As Object

            ' A null column becomes 0 in SQL. The code is matched exactly, without UPPER, so case
            ' matters here, unlike in GetRecord.
            dReturnValue = ExecuteScalar("select " + Me.GetIsNullForSQL + "(InsurancePremiumPaybleGLAcno,0) from currency where code ='" + Replace(strCurrencycode, "'", "''") + "'", True)

            ' No matching currency row yields no value, which is returned as 0.
            If IsNothing(dReturnValue) OrElse IsDBNull(dReturnValue) Then
                Return 0.0
            End If

            Return CType(dReturnValue, Double)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInsurancePremiumPaybleGLAcno", gModuleName, True)
        Finally
        End Try
    End Function
End Class
