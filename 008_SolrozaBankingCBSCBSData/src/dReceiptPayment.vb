' Provides data access for foreign-currency receipt and payment vouchers: header rows in
' FReceiptPayment, line rows in FReceiptPaymentdet joined to cashier denomination counts in
' CASHIERTRANSACTIONS, and lookups of currency rates, rate patterns, party details, charges and
' rate approvals. Each query is built as SQL text, with text values passed through SqlText and
' dates through GetDateStringForSQL, and is run through the shared helpers OpenDataTable,
' ExecuteScalar, ExecuteQuery and UpdateDataTable. GetRecord fills both the header table it
' returns and the dtFReceiptPaymentdet property, so callers read the detail lines after calling
' it. DeleteFunction reuses GetRecord and writes the deletion back through UpdateDataTable. Most
' methods write the class-level strSql field, so concurrent calls on one instance would overwrite
' each other's SQL, and any failure is rethrown as the exception LANVOVEXError returns.
Option Strict Off
Option Explicit On

Imports iCBS.DatabaseLayer
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dReceiptPayment
    Inherits DataCommon

    ''' <summary>
    ''' Header table name, also used as the DataTable name for header loads and for the charge list
    ''' in GetListByChargeId; GetEmptyTable's parameter of the same name hides it inside that
    ''' method.
    ''' </summary>
    Private Const TableName As String = "FReceiptPayment"
    ''' <summary>
    ''' GetAutoNo compares its table argument with this name to pick the voucher-scoped serial query
    ''' that filters on CurrencyDate.
    ''' </summary>
    Private Const HisTableName As String = "FHReceiptPayment"
    ''' <summary>
    ''' Cashier balance table read by GetCash; unlike the names above it is a field rather than a
    ''' constant, though nothing shown reassigns it.
    ''' </summary>
    Private CashTableName As String = "cashier"
    ''' <summary>
    ''' Per-transaction cashier rows, read by GetCashDetail and joined to detail lines in GetRecord
    ''' for the note counts.
    ''' </summary>
    Private CashDetailTableName As String = "cashiertransactions"

    ''' <summary>
    ''' Detail table name given to detail loads; GetLastNo1 compares its argument with it to decide
    ''' which exclusion filter applies in update mode.
    ''' </summary>
    Private Const DtlTableName As String = "FReceiptPaymentdet"
    Private Const HisDtlTableName As String = "FHReceiptPaymentDet"
    ''' <summary>
    ''' Module name passed to LANVOVEXError by most methods so a failure can be traced to this
    ''' class.
    ''' </summary>
    Private Const gModuleName As String = "dReceiptPayment"

    ''' <summary>
    ''' Holds the header rows of the last GetRecord call; DeleteFunction reloads it and deletes its
    ''' first row through it.
    ''' </summary>
    Private dtMain As New DataTable
    Private dtDetail As New DataTable
    Private dtDetail1 As New DataTable
    Private dtHistroy As New DataTable
    Private dtHistroy1 As New DataTable
    Private dtHistroy2 As New DataTable

    Private dtTemp As New DataTable
    Private dtCash As DataTable
    Private dtCashDtl As DataTable


    Private dr As DataRow
    Private drCash As DataRow
    Private drCashDtl As DataRow
    Private i As Integer
    ''' <summary>
    ''' SQL text shared by most methods; GetListForAuthoirsation, GetRateChangeData and
    ''' GetReceiptPringingData declare a local of the same name that hides it.
    ''' </summary>
    Private strSql As String

    ''' <summary>
    ''' Only Receipt (0) and Payment (1) build a query in GetCashDetail, where the value is written
    ''' as an integer into the Mode filter.
    ''' </summary>
    Public Enum Mode
        Receipt = 0
        Payment = 1
        Opening = 2
        StockTransferPayment = 3
        StockTransferReceipt = 4
        MoneyTransfer = 5
        MoneyReceipt = 6
    End Enum

    Private m_FReceiptPaymentdet As DataTable
    ''' <summary>
    ''' Detail lines of the voucher last loaded by GetRecord, each carrying the cashier note-count
    ''' columns; it is a schema-only table when the voucher was not found.
    ''' </summary>
    Public Property dtFReceiptPaymentdet() As DataTable
        Get
            Return m_FReceiptPaymentdet
        End Get
        Set(ByVal Value As DataTable)
            m_FReceiptPaymentdet = Value
        End Set
    End Property

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil; Nothing is returned unchanged and concatenates as empty text.
    ''' </summary>
    Private Shared Function SqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then Return pValue
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Loads one voucher header by date, reference and type, and as a side effect replaces
    ''' dtFReceiptPaymentdet. RefNo and Type are compared upper-cased on both sides, so the match
    ''' ignores case. A non-empty sQuery replaces only the header query; the detail query is still
    ''' built from CurrencyDate, RefNo and Type. The left join keeps headers with no matching
    ''' account and leaves PartyName1 null. The constant empty columns make the result carry
    ''' BranchName, DrLedgerName and the other listed column names.
    ''' </summary>
    Public Function GetRecord(ByVal CurrencyDate As Date, ByVal RefNo As String, ByVal Type As String, _
                                Optional ByRef m_refno1 As String = "", Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery = "" Then
                sQuery = "SELECT a.*, '' AS BranchName, f.Name AS PartyName1, a.CurrencyCode AS CurrencyName, " & _
                                " a.PayCurrencyCode AS PayCurrencyName, '' AS DrLedgerName, '' AS RReturnName, " & _
                                " '' AS CrLedgerName FROM FReceiptPayment a " & _
                                " LEFT OUTER JOIN accounts f ON a.acno = f.acno " & _
                                " where a.CurrencyDate = '" & GetDateStringForSQL(CurrencyDate, False) & "' " & _
                                " AND upper(a.RefNo) = '" & SqlText(RefNo.ToUpper) & "' AND upper(a.Type) = '" & SqlText(Type.ToUpper) & "'"

            End If
            dtMain = OpenDataTable(sQuery, TableName, True)
            ' A found header loads its detail lines. Because of the inner join, a line appears
            ' only if a cashier row matches it on DailyAuto, TrnDate and CurrencyCode.
            If dtMain.Rows.Count <> 0 Then
                sQuery = "SELECT rpd.*,ct.C10000,ct.C5000,ct.C2000,ct.C1000, " & _
                         " ct.C500,ct.C200,ct.C100,ct.C50,ct.C25, " & _
                         " ct.C20, ct.C10, ct.C5, ct.C2, ct.C1, ct.Coins " & _
                         " FROM FReceiptPaymentdet rpd inner join CASHIERTRANSACTIONS ct on ct.DailyAuto = rpd.DailyAuto and ct.DailyAuto = rpd.DailyAuto " & _
                         " and ct.TrnDate = rpd.CurrencyDate " & _
                         " and ct.CurrencyCode = rpd.CurrencyCode " & _
                         " and  rpd.CurrencyDate = '" & GetDateStringForSQL(CurrencyDate, False) & "' " & _
                         " AND upper(rpd.RefNo) = '" & SqlText(RefNo.ToUpper) & "' " & _
                         " AND upper(rpd.Type) = '" & SqlText(Type.ToUpper) & "'"
                dtFReceiptPaymentdet = OpenDataTable(sQuery, DtlTableName, True)
            Else
                ' No header found: the same select with 1 = 2 gives dtFReceiptPaymentdet the full
                ' column layout with no rows, ready for new lines to be added.
                sQuery = "SELECT rpd.*,ct.C10000,ct.C5000,ct.C2000,ct.C1000, " & _
                         " ct.C500,ct.C200,ct.C100,ct.C50,ct.C25, " & _
                         " ct.C20, ct.C10, ct.C5, ct.C2, ct.C1, ct.Coins " & _
                         " FROM FReceiptPaymentdet rpd inner join CASHIERTRANSACTIONS ct on ct.DailyAuto = rpd.DailyAuto and ct.DailyAuto = rpd.DailyAuto " & _
                         " and ct.TrnDate = rpd.CurrencyDate " & _
                         " and ct.CurrencyCode = rpd.CurrencyCode " & _
                         " where 1 = 2 "


                dtFReceiptPaymentdet = OpenDataTable(sQuery, DtlTableName, True)
            End If
            ' The returned table is the same object kept in dtMain.
            Return dtMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads plain detail lines without denomination columns, matched case-insensitively on RefNo
    ''' and Type. It returns Nothing rather than an empty table when no line matches, so callers
    ''' must test for Nothing before using the result.
    ''' </summary>
    Public Function GetDetail(ByVal TrnDate As Date, ByVal RefNo As String, ByVal Type As String, _
    Optional ByVal sQuery As String = "") As DataTable
        Dim t As New DataTable
        Try
            If sQuery = "" Then
                sQuery = "select * from FReceiptPaymentdet where CurrencyDate = '" & GetDateStringForSQL(TrnDate, False) & _
                            "' AND upper(RefNo) = '" & SqlText(RefNo.ToUpper) & "' AND upper(Type) = '" & SqlText(Type.ToUpper) & "'"
            End If
            t = OpenDataTable(sQuery, DtlTableName, True)
            If t.Rows.Count <> 0 Then
                Return t
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDetail", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every cashier row for a voucher reference, date and module that carries RefType
    ''' 'FRP'. pRefNo is compared as given, not upper-cased as in GetRecord. The method returns True
    ''' on success; any failure is rethrown instead.
    ''' </summary>
    Public Function DeleteCashierTransaction(ByVal pRefNo As String, ByVal pCurrencyDate As Date, ByVal pModuleId As Integer) As Boolean

        Try
            strSql = "Delete FROM CASHIERTRANSACTIONS " & _
                      " where ReferenceNo = '" & SqlText(pRefNo) & "' " & _
                      " and TrnDate = '" & GetDateStringForSQL(pCurrencyDate, False) & "'" & _
                      " and RefType = 'FRP'" & _
                      " AND ModuleId = " & pModuleId & ""
            Call ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reloads the header through GetRecord, which also replaces dtFReceiptPaymentdet, marks only
    ''' the first row deleted and writes it back with UpdateDataTable. Detail and cashier rows are
    ''' not touched here; DeleteCashierTransaction removes the cashier side. It returns False when
    ''' no header matches.
    ''' </summary>
    Public Function DeleteFunction(ByVal CurrencyDate As Date, ByVal RefNo As String, ByVal Type As String) As Boolean
        Dim lFound As Boolean
        Try
            dtMain = Me.GetRecord(CurrencyDate, RefNo, Type)
            lFound = dtMain.Rows.Count <> 0
            If lFound Then
                dtMain.Rows(0).Delete()
                UpdateDataTable(dtMain)
                Return True
            End If
            Return lFound
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteFunction", gModuleName, True)
        End Try
    End Function

    Public Function PassRecord() As Boolean

    End Function

    Public Function RejectRecord() As Boolean

    End Function

    ''' <summary>
    ''' Gives the next serial number within one voucher key, computed as ISNULL(MAX(srno),0)+1. For
    ''' example, rows numbered 1 to 3 give 4 and no rows give 1. Only HisTableName and
    ''' FHCurrencyDenomination are handled. The denomination history table filters on TrnDate
    ''' instead of CurrencyDate.
    ''' </summary>
    Public Overloads Function GetAutoNo(ByVal TableName1 As String, ByVal CurrencyDate As Date, ByVal RefNo As String, ByVal Type As String) As Integer
        Dim strsql As String = ""
        Dim dtAutoNo As New DataTable
        Try
            If TableName1 = HisTableName Then
                strsql = "Select " & GetIsNullForSQL() & "(Max(srno),0) As AutoNo From " & TableName1 & _
                         " where upper(RefNo) = '" & SqlText(RefNo.ToUpper) & "' and upper(Type) = '" & SqlText(Type.ToUpper) & _
                         "' and CurrencyDate = '" & GetDateStringForSQL(CurrencyDate, False) & "'"
            Else
                If TableName1 = "FHCurrencyDenomination" Then
                    strsql = "Select " & GetIsNullForSQL() & "(Max(srno),0) As AutoNo From " & _
                    TableName1 & " where upper(RefNo) = '" & SqlText(RefNo.ToUpper) & "' and upper(Type) = '" & SqlText(Type.ToUpper) & "' and TrnDate = '" & _
                                                          GetDateStringForSQL(CurrencyDate, False) & "'"
                End If
            End If
            dtAutoNo = OpenDataTable(strsql, "", True)
            ' ISNULL already turns an empty MAX into 0, which the Else branch turns into 1; this
            ' branch covers a null value coming back anyway.
            If dtAutoNo.Rows(0).IsNull(0) Then
                Return 1
            Else
                Return dtAutoNo.Rows(0)("AutoNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        Finally
            dtAutoNo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' With no query, returns a schema-only table for the named table. Any non-empty query
    ''' argument, whatever its text, switches to a document list of Code as Refno, Name as DocName,
    ''' FirstSet and SecondSet, ordered by code.
    ''' </summary>
    Public Function GetEmptyTable(ByVal TableName As String, Optional ByVal query As String = "") As DataTable
        Dim dt As DataTable = New DataTable
        If dt.Rows.Count > 0 Then dt.Rows.Clear()

        Dim sQuery As String

        If query = "" Then
            sQuery = "select * from " & TableName & " where 1 = 2"
        Else
            sQuery = "SELECT Code AS Refno, Name AS DocName, FirstSet, SecondSet FROM " & TableName & " order by code"
        End If
        dt = OpenDataTable(sQuery, TableName, True)
        Return dt
    End Function

    ''' <summary>
    ''' Next serial across the whole FCurrencyDenomination table, not scoped to a voucher: a highest
    ''' SrNo of 120 gives 121, and an empty table gives 1.
    ''' </summary>
    Public Overloads Function GetLastNo() As Double
        Dim dtAutoNo As DataTable = New DataTable
        Dim strsql As String

        Try
            strsql = "select " & GetIsNullForSQL() & "(max(SrNo),0) as SrNo from FCurrencyDenomination"
            dtAutoNo = OpenDataTable(strsql, "", True)

            If dtAutoNo.Rows(0).IsNull(0) Then
                Return 1
            Else
                Return dtAutoNo.Rows(0)("SrNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastNo", "DataCommon", True)
        Finally
            dtAutoNo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Next SrNo for the given table. Insert mode takes the table-wide maximum plus one. Update
    ''' mode leaves the voucher's own rows out of the maximum. For the detail table a row counts
    ''' only when its RefNo, TrnDate and Type all differ from the arguments; Type is compared as
    ''' given, not upper-cased. For any other table only RefNo is compared. For example, if the
    ''' highest SrNo among the counted rows is 40, the result is 41.
    ''' </summary>
    Public Overloads Function GetLastNo1(ByVal pRefNo As String, ByVal pCurrencyDate As Date, ByVal pType As String, _
                                         ByVal TableName As String, _
                                         Optional ByVal UpdateMode As DataUpdateEnum = DataUpdateEnum.Insert) As Double
        Dim dtAutoNo As DataTable = New DataTable
        Dim strsql As String = ""

        Try
            If UpdateMode = DataUpdateEnum.Update Then
                If TableName = DtlTableName Then
                    strsql = "select " & GetIsNullForSQL() & "(max(SrNo),0) as SrNo from " & TableName & _
                             " where upper(RefNo) <> '" & SqlText(pRefNo.ToUpper) & "'" & _
                             " AND  TrnDate <>'" & GetDateStringForSQL(pCurrencyDate, False) & "'" & _
                             " AND Type <> '" & SqlText(pType) & "'"

                Else
                    strsql = "select " & GetIsNullForSQL() & "(max(SrNo),0) as SrNo from " & TableName & _
                             " where upper(RefNo) <> '" & SqlText(pRefNo.ToUpper) & "'"
                End If
            Else
                strsql = "select " & GetIsNullForSQL() & "(max(SrNo),0) as SrNo from " & TableName & ""
            End If
            dtAutoNo = OpenDataTable(strsql, "", True)

            If dtAutoNo.Rows(0).IsNull(0) Then
                Return 1
            Else
                Return dtAutoNo.Rows(0)("SrNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        Finally
            dtAutoNo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads cashier transaction rows for one reference, date and branch. blank returns only the
    ''' column layout. The ModuleId filter is added only for positive ids and the currency filter
    ''' only for a non-blank code. TransactionDate is an Object and is converted with CType, so it
    ''' must hold a value convertible to Date. BranchCode is written as a quoted literal.
    ''' </summary>
    Public Function GetCashDetail(ByVal ReferenceNo As String, ByVal TransactionDate As Object, _
                                    ByVal Mode As Mode, ByVal pBranchCode As Integer, _
                                    Optional ByVal blank As Boolean = False, _
                                    Optional ByVal pModuleId As Integer = 0, _
                                    Optional ByVal pWithTransaction As Boolean = False, _
                                    Optional pCurrencyCode As String = "") As DataTable
        Dim dt As DataTable = New DataTable
        Try
            If blank Then
                strSql = "Select * from " & CashDetailTableName & " where 1=2"
            Else
                If Mode = Mode.Receipt Then
                    strSql = "Select * from " & CashDetailTableName & " where " & _
                                        "ReferenceNo = '" & SqlText(ReferenceNo) & "' and " & _
                                        "TrnDate = '" & GetDateStringForSQL(CType(TransactionDate, Date), False) & "' and " & _
                                               "BranchCode = '" & pBranchCode & "' and " & _
                                        "Mode = " & Mode.Receipt & ""
                ElseIf Mode = Mode.Payment Then
                    strSql = "Select * from " & CashDetailTableName & " where " & _
                                    "ReferenceNo = '" & SqlText(ReferenceNo) & "' and " & _
                                    "TrnDate = '" & GetDateStringForSQL(CType(TransactionDate, Date), False) & "' and " & _
                                           "BranchCode = '" & pBranchCode & "' and " & _
                                    "Mode = " & Mode.Payment & ""
                End If

                If pModuleId > 0 Then
                    strSql = strSql & " and ModuleId = " & pModuleId & ""
                End If
                If pCurrencyCode.Trim <> "" Then
                    strSql = strSql & " and CurrencyCode = '" & SqlText(pCurrencyCode) & "'"
                End If
            End If
            If pWithTransaction Then
                dt = OpenDataTable(strSql, CashDetailTableName, True)
                Return dt
            Else
                dt = OpenDataTable(strSql, CashDetailTableName, True)
                Return dt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashDetail", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads cashier balance rows for a currency, matched case-insensitively, and a branch; the
    ''' filter uses only these two values. blank returns only the column layout, for adding new
    ''' rows.
    ''' </summary>
    Public Function GetCash(ByVal Currencyode As String, ByVal UserId As String, ByVal BranchCode As String, Optional ByVal blank As Boolean = False) As DataTable
        Dim dt As DataTable = New DataTable
        Try

            If blank Then
                strSql = "Select * from " & CashTableName & " where 1=2"
            Else
                strSql = "Select * from " & CashTableName & " where upper(CurrencyCode) = '" & SqlText(Currencyode.ToUpper) & "' and BranchCode = '" & SqlText(BranchCode) & "'"
            End If

            dt = OpenDataTable(strSql, CashTableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCash", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Turns any value into a Double: Nothing and blank text give 0, and so does DBNull because its
    ''' ToString is empty. Other values are trimmed and converted, e.g. " 12.5 " gives 12.5. Text
    ''' that cannot be converted is passed to LANVOVEXError, and then the original exception is
    ''' rethrown.
    ''' </summary>
    Public Function getDoubleValue(ByVal s As Object) As Double
        Try
            If s Is Nothing Then Return 0

            If s.ToString.Trim = "" Then
                Return 0
            Else
                Return Convert.ToDouble(s.ToString.Trim)
            End If
        Catch ex As Exception
            LANVOVEXError(ex, "DataCommon", "GetDoubleValue", True)
            Throw ex
        End Try
    End Function

    Public Function PassCashData() As Boolean

    End Function

    Public Function GetPartyAddress(ByVal pAcNo As Long) As DataTable
        Dim pConfig As DataTable = New DataTable
        strSql = "Select Add1,Add2,Add3 from fpartymst where BranchCode = '" & pAcNo & "'"
        pConfig = OpenDataTable(strSql, "", True)
        Return pConfig
    End Function

    ''' <summary>
    ''' Looks up a currency name by code, ignoring case; a null name comes back as empty text
    ''' through the ISNULL wrapper. The local i hides the class field of the same name.
    ''' </summary>
    Public Function GetCurrencyName(ByVal CurrencyCode As String) As String
        strSql = "select " & GetIsNullForSQL() & "(NAME,'') AS Name from currency where upper(code) = '" & SqlText(CurrencyCode.ToUpper) & "'"
        Dim i As String = ExecuteScalar(strSql, True)
        Return i
    End Function
    ''' <summary>
    ''' Lists accounts whose status is not 9, with the linked customer's address, national id and
    ''' passport data. pType 1 filters by passport number and 2 by citizen id; any other value
    ''' applies no filter and returns every such account.
    ''' </summary>
    Public Function GetPartyDetails(ByVal pType As Integer, ByVal pValue As String) As DataTable
        Try
            strSql = "SELECT a.AcNo,a.Name,a.CurrencyCode, " & _
            " c.ResAddress1 as Add1, " & _
            " c.ResAddress2 as Add2, " & _
            " c.ResAddress3 as Add3, " & _
            " c.citizenid as NationalId,c.PassportNumber as PassportNo, " & _
            " c.PassportIssuePlace as IssuePlace, " & _
            " c.PassportIssueDate as PassIssueDate, " & _
            " c.PassportExpiryDate as PassExpDate,c.EmailId " & _
            " FROM accounts a " & _
            " inner join customer c on c.code = a.CustomerNumber  " & _
            " WHERE a.status <> 9 "

            If pType = 1 Then
                strSql = strSql & " and c.PassportNumber = '" & SqlText(pValue) & "'"
            ElseIf pType = 2 Then
                strSql = strSql & " and c.citizenid = '" & SqlText(pValue) & "'"
            End If

            Return OpenDataTable(strSql, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Divides the buy currency's BuyingRate by the sell currency's SellingRate and casts the
    ''' result to four decimals in SQL. For example, 3.6725 / 0.27 gives 13.6019. A non-numeric
    ''' result, such as NULL when either code has no row, is returned as 0.
    ''' </summary>
    Public Function GetCrossRate(ByVal pBuyCurrency As String, ByVal pSellCurrency As String) As Double
        Try
            strSql = "SELECT CAST((SELECT BuyingRate FROM currency where Code = '" & SqlText(pBuyCurrency) & "')/ " & _
                    " (SELECT SellingRate FROM currency where Code = '" & SqlText(pSellCurrency) & "') AS  NUMERIC(18,4)) AS CrossRate"
            Dim pVal As Object
            pVal = ExecuteScalar(strSql, True)
            Return IIf(IsNumeric(pVal) = False, 0, pVal)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrossRate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' pFieldName is inserted as a column name without quoting, so it must name a real column of
    ''' FCurrencyRateParameter. A missing currency row gives a non-numeric result, which becomes 0.
    ''' </summary>
    Public Function GetCurrRate(ByVal pCurrency As String, ByVal pFieldName As String) As Double
        Try
            strSql = "SELECT isnull(" & pFieldName & ",0) as TrnRate FROM FCurrencyRateParameter where Code = '" & SqlText(pCurrency) & "'"
            Dim pVal As Object
            pVal = ExecuteScalar(strSql, True)
            Return IIf(IsNumeric(pVal) = False, 0, pVal)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrossRate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the currency's notrate for the trimmed, upper-cased code. getDoubleValue turns a
    ''' null or missing value into 0.
    ''' </summary>
    Public Function GetCBSCurrencyRate(ByVal pCurrencyCode As String, ByVal pCBSConnected As Boolean, Optional ByVal IsMoneyExchange As Boolean = False, Optional ByVal pFieldName As String = "") As Double
        Try
            strSql = "select " & GetIsNullForSQL() & "(notrate,0) from Currency where upper(Code) = '" & SqlText(pCurrencyCode.Trim.ToUpper) & "'"
            Return getDoubleValue(ExecuteScalar(strSql, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSCurrencyRate", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Nothing and DBNull give empty text; any other value is converted implicitly to String, which
    ''' Option Strict Off allows.
    ''' </summary>
    Public Function GetString(ByVal obj As Object) As String
        If obj Is Nothing Then Return ""
        If IsDBNull(obj) Then Return ""
        Return obj
    End Function


    ''' <summary>
    ''' Loads a rate approval by AutoId for the cashier only when it is authorised (AuthoInd = 1),
    ''' has a positive ApprovRate and is not yet referenced by any voucher's RateChangeRefNo. The
    ''' inner joins require both currency codes to exist in currency. The left joins keep approvals
    ''' that have no account or customer.
    ''' </summary>
    Public Function GetRateApprovalData(ByVal pCashierId As Integer, ByVal pRefNo As Integer) As DataTable
        Try
            strSql = "SELECT rc.Name as CurrencyName,pc.Name as PayCurrencyName, " & _
            " a.CurrencyCode as PartyCurrency, " & _
            " c.ResAddress1 as PartyAddress1,c.ResAddress2 as PartyAddress2,c.ResAddress3 as PartyAddress3, r.* " & _
            " FROM FRateApproval r  " & _
            " left outer join accounts a on r.AcNo = a.Acno " & _
            " left outer join customer c on c.code = a.customernumber " & _
            " inner join currency rc on rc.Code = r.RecCurrency  " & _
            " inner join currency pc on pc.Code = r.PayCurrency  " & _
            " where r.AutoId = " & pRefNo & _
            " And r.OprUserId = " & pCashierId & " And r.AuthoInd = 1  and ISNULL(r.ApprovRate,0) > 0  " & _
            "  AND R.AUTOID NOT IN (SELECT ISNULL(RATECHANGEREFNO,0) FROM FRECEIPTPAYMENT)"

            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateApprovalData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Highest configured denomination for the currency, converted implicitly to Integer.
    ''' </summary>
    Public Function GetMaxDenomination(ByVal pCurrencyCode As String) As Integer
        Try
            strSql = "SELECT MAX(Denomination) as MaxDenomination  FROM DenoParameters where CurrencyCode = '" & SqlText(pCurrencyCode) & "'"
            Return ExecuteScalar(strSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxDenomination", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the first FControl row for the currency has a nonzero numeric value
    ''' in both CTC_GLFgnCurrencyPurchase and CTC_GLCentralOfficeIBITAcNo. Non-numeric values,
    ''' including nulls, count as 0. For example, a purchase GL of 0 gives False, and so does a
    ''' currency with no row.
    ''' </summary>
    Public Function CheckControl(ByVal pCurrencyCode As String) As Boolean
        Try
            strSql = "SELECT CTC_GLFgnCurrencyPurchase,CTC_GLCentralOfficeIBITAcNo,GP_Currency " & _
             " FROM FControl where GP_Currency = '" & SqlText(pCurrencyCode) & "'"
            Dim dt As DataTable = OpenDataTable(strSql, "FControl", True)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    If IIf(IsNumeric(dt.Rows(0)("CTC_GLFgnCurrencyPurchase")) = False, 0, dt.Rows(0)("CTC_GLFgnCurrencyPurchase")) = 0 Then
                        Return False
                    ElseIf IIf(IsNumeric(dt.Rows(0)("CTC_GLCentralOfficeIBITAcNo")) = False, 0, dt.Rows(0)("CTC_GLCentralOfficeIBITAcNo")) = 0 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckControl", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes the caller's pending row changes through UpdateDataTable and returns its result.
    ''' </summary>
    Public Function UpdateData(ByVal dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the branch's vouchers for the date whose status and authoind are both 0 or null,
    ''' ordered by refno. The party name falls back to the account name. Because the join to users
    ''' is inner, a voucher whose Operator has no users row is left out.
    ''' </summary>
    Public Function GetListForAuthoirsation(ByVal pTrnDate As DateTime, ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim strSql As String
            strSql = "select r.AcNo,isnull(r.PartyName,a.Name) as Name,r.RefNo,r.CurrencyDate, u.alphacode  " & _
                     " from freceiptpayment r  " & _
                     " left outer join accounts a on a.acno = r.acno  " & _
                     " inner join users u on r.Operator = u.code " & _
                     " where r.branchcode = " & pBranchCode & "  and r.CurrencyDate = '" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                     " And (r.status = 0 Or r.status Is null) " & _
                     " And (r.authoind = 0 Or r.authoind Is null) " & _
                     " order by r.refno"
            Return OpenDataTable(strSql, "AuthoList", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the currency's pool account number, converted implicitly to Long.
    ''' </summary>
    Public Function GetMoneyExchangePoolAcNo(ByVal pCurrencyCode As String) As Long
        Try
            strSql = "select MoneyExchangePoolAcNo from currency where code  = '" & SqlText(pCurrencyCode) & "'"
            Return ExecuteScalar(strSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMoneyExchangePoolAcNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists distinct charge patterns for a charge id at the branch's grade. The account-type query
    ''' is used only when both pAcType and pCurrencyCode are given. It is also gated by
    ''' getAcTypeWiseCharges unless pCheckBankPara is False. Otherwise the branch-grade query is
    ''' used, and it still gets the currency condition whenever a currency is given.
    ''' </summary>
    Public Function GetListByChargeId(ByVal pChargeId As Integer, ByVal pBranchId As Integer, Optional ByVal pAcType As Integer = 0, _
                                      Optional ByVal pCurrencyCode As String = "", Optional ByVal pCheckBankPara As Boolean = True) As DataTable
        Dim lCheck As Boolean
        Try
            If pAcType <> 0 And pCurrencyCode.Trim <> "" Then
                If pCheckBankPara Then
                    lCheck = getAcTypeWiseCharges()
                Else
                    lCheck = True
                End If
            Else
                lCheck = False
            End If

            If lCheck Then
                strSql = " Select distinct a.PatternNo,a.SubPatternNo,a.Description , a.ApplyAmtType " & _
                         " from ChargesSubPattern a, BranchMaster b, BrGradeAcTypeCharges c " & _
                         " where b.branchgrade =  c.branchgrade " & _
                         " and b.code = " & pBranchId & " and c.chargesno= " & pChargeId & _
                         " and a.patternno = c.patternno and c.actype = " & pAcType & _
                         " and c.currencycode = '" & SqlText(pCurrencyCode.Trim) & "'"
            Else
                strSql = " Select distinct a.PatternNo,a.SubPatternNo,a.Description , a.ApplyAmtType " & _
                         " from ChargesSubPattern a, BranchMaster b, BrGradeAcTypeCharges c " & _
                         " where b.branchgrade =  c.branchgrade " & _
                         " and b.code = " & pBranchId & " and c.chargesno= " & pChargeId & _
                         " and a.patternno = c.patternno "
            End If

            If pCurrencyCode.Trim <> "" Then
                strSql = strSql & "  and c.currencycode = '" & SqlText(pCurrencyCode.Trim) & "'"
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByChargeId", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Checks a rate against the first row of the rate pattern mapped to the branch, cashier or
    ''' account, ordered by TYPE descending. pType 1 checks buying fields and 2 checks selling
    ''' fields. TYPE 3 requires an exact rate: BuyingRate+BuyVariancePlus for buying,
    ''' SellingRate-SellVarianceMinus for selling. Other types allow a band: with BuyingRate 3.60,
    ''' plus 0.05 and minus 0.03, rates from 3.57 to 3.65 pass and 3.66 fails. MinRate and MaxRate
    ''' are checked even when pCheckOnlyMinMaxRate skips the pattern check. When no row is found,
    ''' the method returns True.
    ''' </summary>
    Public Function ValidateRatewithPattern(ByVal pAcNo As Long, ByVal pCashierId As Integer, ByVal pBranchCode As Integer, _
                                             ByVal pCurrency As String, ByVal pRate As Double, ByVal pType As Integer, Optional ByVal pCheckOnlyMinMaxRate As Boolean = False) As Boolean
        Dim pDt As DataTable
        Dim strsql As String = ""
        Try

            strsql = "select " & "PM.TYPE,r.BuyingRate,r.SellingRate,r.MinRate,r.MaxRate, " & _
                     " p.BuyVariancePlus, p.BuyVarianceMinus, p.SellVariancePlus, p.SellVarianceMinus " & _
                     " from FCurrencyRateParameter r " & _
                     " left outer join FCurrencyRatePattern p on p.CurrencyCode = r.Code " & _
                     " left outer join FCurrencyRatePatternMapping pm on r.Code  = p.CurrencyCode and pm.PatternCode = p.Code " & _
                     " AND pm.refno IN (" & pBranchCode & "," & pCashierId & "," & pAcNo & ") " & _
                     " where p.CurrencyCode = '" & SqlText(pCurrency.Trim.ToUpper) & "' " & _
                     " ORDER BY TYPE DESC"

            pDt = OpenDataTable(strsql, "FCurrencyRatePatternMapping", True)
            If Not pDt Is Nothing Then
                If pDt.Rows.Count > 0 Then
                    If pCheckOnlyMinMaxRate = False Then
                        If pType = 1 Then
                            If IIf(IsNumeric(pDt.Rows(0)("TYPE")) = False, 0, pDt.Rows(0)("TYPE")) = 3 Then   'New Customer Buy & Sell
                                If (IIf(IsNumeric(pDt.Rows(0)("BuyingRate")) = False, 0, pDt.Rows(0)("BuyingRate")) + IIf(IsNumeric(pDt.Rows(0)("BuyVariancePlus")) = False, 0, pDt.Rows(0)("BuyVariancePlus"))) <> pRate _
                                    Then
                                    Return False
                                End If
                            Else
                                If pRate > (IIf(IsNumeric(pDt.Rows(0)("BuyingRate")) = False, 0, pDt.Rows(0)("BuyingRate")) + IIf(IsNumeric(pDt.Rows(0)("BuyVariancePlus")) = False, 0, pDt.Rows(0)("BuyVariancePlus"))) _
                                   OrElse pRate < (IIf(IsNumeric(pDt.Rows(0)("BuyingRate")) = False, 0, pDt.Rows(0)("BuyingRate")) - IIf(IsNumeric(pDt.Rows(0)("BuyVarianceMinus")) = False, 0, pDt.Rows(0)("BuyVarianceMinus"))) _
                                   Then
                                    Return False
                                End If
                            End If
                        ElseIf pType = 2 Then
                            If IIf(IsNumeric(pDt.Rows(0)("TYPE")) = False, 0, pDt.Rows(0)("TYPE")) = 3 Then   'New Customer Buy & Sell
                                If (IIf(IsNumeric(pDt.Rows(0)("SellingRate")) = False, 0, pDt.Rows(0)("SellingRate")) - IIf(IsNumeric(pDt.Rows(0)("SellVarianceMinus")) = False, 0, pDt.Rows(0)("SellVarianceMinus"))) <> pRate _
                                   Then
                                    Return False
                                End If
                            Else
                                If pRate > (IIf(IsNumeric(pDt.Rows(0)("SellingRate")) = False, 0, pDt.Rows(0)("SellingRate")) + IIf(IsNumeric(pDt.Rows(0)("SellVariancePlus")) = False, 0, pDt.Rows(0)("SellVariancePlus"))) _
                                   OrElse pRate < (IIf(IsNumeric(pDt.Rows(0)("SellingRate")) = False, 0, pDt.Rows(0)("SellingRate")) - IIf(IsNumeric(pDt.Rows(0)("SellVarianceMinus")) = False, 0, pDt.Rows(0)("SellVarianceMinus"))) _
                                   Then
                                    Return False
                                End If
                            End If
                        End If
                    End If
                    If pRate > (IIf(IsNumeric(pDt.Rows(0)("MaxRate")) = False, 0, pDt.Rows(0)("MaxRate"))) _
                        OrElse pRate < (IIf(IsNumeric(pDt.Rows(0)("MinRate")) = False, 0, pDt.Rows(0)("MinRate"))) Then
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateRatewithPattern", gModuleName, True)
        Finally
            ' Clears and disposes the lookup table when it has rows; an empty table is left for
            ' garbage collection.
            If Not pDt Is Nothing Then
                If pDt.Rows.Count > 0 Then
                    pDt.Rows.Clear()
                    pDt.Dispose()
                    pDt = Nothing
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern lookup as ValidateRatewithPattern to suggest a rate. TYPE 3 returns
    ''' BuyingRate+BuyVariancePlus for buying or SellingRate-SellVarianceMinus for selling, and sets
    ''' pEnable False. Other types return the plain buying or selling rate and set pEnable True.
    ''' With no row, or a pType other than 1 or 2, the result is 0 and pEnable keeps the caller's
    ''' value.
    ''' </summary>
    Public Function GetPatternWiseRate(ByVal pAcNo As Long, ByVal pCashierId As Integer, ByVal pBranchCode As Integer, _
                                             ByVal pCurrency As String, ByVal pType As Double, ByRef pEnable As Boolean) As Double
        Dim pDt As DataTable
        Dim pRate As Double

        Dim strsql As String = ""
        Try

            strsql = "select " & "PM.TYPE,r.BuyingRate,r.SellingRate,r.MinRate,r.MaxRate, " & _
                     " p.BuyVariancePlus, p.BuyVarianceMinus, p.SellVariancePlus, p.SellVarianceMinus " & _
                     " from FCurrencyRateParameter r " & _
                     " left outer join FCurrencyRatePattern p on p.CurrencyCode = r.Code " & _
                     " left outer join FCurrencyRatePatternMapping pm on r.Code  = p.CurrencyCode and pm.PatternCode = p.Code " & _
                     " AND pm.refno IN (" & pBranchCode & "," & pCashierId & "," & pAcNo & ") " & _
                     " where p.CurrencyCode = '" & SqlText(pCurrency.Trim.ToUpper) & "' " & _
                     " ORDER BY TYPE DESC"

            pDt = OpenDataTable(strsql, "FCurrencyRatePatternMapping", True)
            If Not pDt Is Nothing Then
                If pDt.Rows.Count > 0 Then
                    If pType = 1 Then
                        If IIf(IsNumeric(pDt.Rows(0)("TYPE")) = False, 0, pDt.Rows(0)("TYPE")) = 3 Then   'New Customer Buy & Sell
                            pEnable = False
                            pRate = (IIf(IsNumeric(pDt.Rows(0)("BuyingRate")) = False, 0, pDt.Rows(0)("BuyingRate")) + IIf(IsNumeric(pDt.Rows(0)("BuyVariancePlus")) = False, 0, pDt.Rows(0)("BuyVariancePlus")))
                        Else
                            pEnable = True
                            pRate = IIf(IsNumeric(pDt.Rows(0)("BuyingRate")) = False, 0, pDt.Rows(0)("BuyingRate"))
                        End If
                    ElseIf pType = 2 Then
                        If IIf(IsNumeric(pDt.Rows(0)("TYPE")) = False, 0, pDt.Rows(0)("TYPE")) = 3 Then   'New Customer Buy & Sell
                            pEnable = False
                            pRate = (IIf(IsNumeric(pDt.Rows(0)("SellingRate")) = False, 0, pDt.Rows(0)("SellingRate")) - IIf(IsNumeric(pDt.Rows(0)("SellVarianceMinus")) = False, 0, pDt.Rows(0)("SellVarianceMinus")))
                        Else
                            pEnable = True
                            pRate = IIf(IsNumeric(pDt.Rows(0)("SellingRate")) = False, 0, pDt.Rows(0)("SellingRate"))
                        End If
                    End If
                End If
            End If
            Return pRate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatternWiseRate", gModuleName, True)
        Finally
            If Not pDt Is Nothing Then
                If pDt.Rows.Count > 0 Then
                    pDt.Rows.Clear()
                    pDt.Dispose()
                    pDt = Nothing
                End If
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists the cashier's authorised approvals whose status is not 9 and that no voucher has yet
    ''' used as its RateChangeRefNo. These are the same conditions GetRateApprovalData checks for a
    ''' single AutoId, apart from the positive-rate test.
    ''' </summary>
    Public Function GetRateChangeData(ByVal pCashierId As Integer) As DataTable
        Try
            Dim strSql As String

            strSql = "select AutoId from frateapproval where AuthoInd = 1 and status <> 9 and Opruserid= " & pCashierId & " and AutoId not in " & _
             " (select isnull(RateChangeRefNo,0) as RateChangeRefNo from FReceiptPayment )"

            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateChangeData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fills pdt with the voucher header for printing. It adds operator and supervisor alpha codes,
    ''' the entry time formatted hh:mm:ss (style 108) and the branch name. It then fills pdtDetail,
    ''' where rpType 0 lines show as Receipt with Amount and BuyingRate and any other value shows as
    ''' Payment with NetEqual and SellingRate. RefNo is matched as given. When no header is found,
    ''' the method returns False and leaves pdtDetail unchanged.
    ''' </summary>
    Public Function GetReceiptPringingData(ByVal pRefNo As String, ByVal pRefDate As Date, ByRef pdt As DataTable, ByRef pdtDetail As DataTable) As Boolean
        Dim strSql As String
        Try

            strSql = "SELECT uo.AlphaCode USERID,us.AlphaCode as AUTHID, " & _
                     " convert(varchar,rp.OprRunDate,108) as ENTTIME, " & _
                     " rp.PartyName as NAMEOFSELLER,bm.Name as BRANCHNAME,rp.* " & _
                     " FROM FReceiptPayment rp  " & _
                     " LEFT OUTER JOIN BranchMaster bm on bm.Code = RP.BRANCHCODE " & _
                     " left outer join users uo on uo.code = rp.Operator " & _
                     " left outer join users us on us.code = rp.Supervisor " & _
                     " where rp.refno = '" & SqlText(pRefNo) & "' " & _
                     " and rp.CurrencyDate  = '" & GetDateStringForSQL(pRefDate, False) & "'"

            pdt = OpenDataTable(strSql, TableName, True)
            If Not pdt Is Nothing AndAlso pdt.Rows.Count > 0 Then
                strSql = "SELECT refno,case when rpType = 0 then 'Receipt' else 'Payment' end as Type, " & _
                         " CurrencyCode,case when rpType = 0 then Amount else NetEqual end as Amount, " & _
                         " case when rpType = 0 then BuyingRate else SellingRate end as Rate FROM FReceiptPaymentdet " & _
                         " where refno = '" & SqlText(pRefNo) & "' " & _
                         " and CurrencyDate  = '" & GetDateStringForSQL(pRefDate, False) & "'"

                pdtDetail = OpenDataTable(strSql, DtlTableName, True)
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReceiptPringingData", gModuleName, True)
        End Try
    End Function
End Class
