' Builds SQL text for customer cards, their accounts and alert activation dates, and runs it
' through the OpenDataTable, ExecuteQuery, ExecuteScalar and UpdateDataTable helpers, with every
' parameter concatenated into the statement as its text form. The two status updaters write the
' card status and the Resp columns in one UPDATE, and DBType decides whether date-time values go
' through to_Date or as plain quoted text. The activation-date methods share one load-or-create
' pattern: they read CustAlertActivationDetails by CustNo or by AcNo, take the first row or add a
' new one (with a sequence AutoNo on Oracle), set the operator fields and a date, and save the
' whole table. The first-activation variants write a date only while it is null, while the
' LastModify variants overwrite a date on each 0 to 1 or 1 to 0 change. Methods that read or
' change CustomerCards and customercardaccess directly rethrow failures, while the activation-date
' methods turn any failure into a False result.
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Data access for CustomerCards and the per-customer and per-account activation dates in
''' CustAlertActivationDetails. Errors in the query methods are wrapped by LANVOVEXError with
''' gModuleName.
''' </summary>
Public Class dCustomerCards
    Inherits DataCommon

    ''' <summary>
    ''' gModuleName goes into LANVOVEXError together with a method name string in each Catch that
    ''' rethrows.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerCards"
    ''' <summary>
    ''' TableName feeds GetSelectQuery and GetFieldNames, and it is also the second argument to
    ''' OpenDataTable, even for queries built mainly on CustomerCardRequest or Accounts.
    ''' </summary>
    Private Const TableName = "CustomerCards"

    ''' <summary>
    ''' Builds the query by appending filters to the CustomerCards select text. For card 1234 and
    ''' account 56 the tail reads "where CardNumber = 1234 and AcNo = 56 order by reqauto". For card
    ''' 1234 and account 0 it reads "where CardNumber = 1234 order by reqauto".
    ''' </summary>
    Public Function GetRecord(ByVal pCardNo As Decimal, ByVal pAcNo As Long) As DataTable
        Try
            Dim lQuery As String
            lQuery = dbHelper.GetSelectQuery(TableName) & " where CardNumber = " & pCardNo
            ' A pAcNo of 0 or less leaves out the account filter, so every account row for the
            ' card is returned in reqauto order.
            If pAcNo > 0 Then
                lQuery = lQuery & " and AcNo = " & pAcNo
            End If
            lQuery = lQuery & " order by reqauto"
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The caller's DataTable carries the pending changes. A failed save is rethrown as a wrapped
    ''' error, whereas the activation-date updaters further down turn a failure into False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The table is passed ByRef straight to UpdateDataTable, which saves its added and
            ' changed rows.
            Return UpdateDataTable(dt)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Because the join to Accounts is an inner join, a CustomerCards row whose AcNo has no
    ''' Accounts row is dropped as well. No order by is given, so the row order is left to the
    ''' database.
    ''' </summary>
    Public Function GetValidAcNoListByCardNo(ByVal pCardNo As Decimal) As DataTable
        Try
            Dim lQuery As String
            ' One row per linked account, with cards on status 9 accounts left out.
            lQuery = "Select C.AcNo, A.BaseType, A.Name,customernumber From CustomerCards c, Accounts a where c.CardNumber = " & pCardNo & " and a.acno=c.acno and a.status<>9 "
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcNoListByCardNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' No order by is given, so the row order is left to the database. A customer with no cards, or
    ''' whose cards all sit on status 9 accounts, gets an empty table rather than an error.
    ''' </summary>
    Public Function GetCardNoListByCustNo(ByVal pCustNo As Integer) As DataTable
        Try
            Dim lQuery As String
            ' The inner join to Accounts drops cards whose account has status 9. A card without an
            ' Accounts row is dropped too.
            lQuery = "Select c.CardNumber,c.AcNo,c.EmbossLine1,c.ExpiryDate,c.CardProdStatus  From CustomerCards c, Accounts a where c.acno=a.acno and a.status<>9 and c.CustNo = " & pCustNo
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcNoListByCardNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' pStatus is written as its numeric enum value. Unlike UpdateStatusByAccountNumber, rows that
    ''' already hold pStatus are rewritten too, so their Resp columns get the new stamps.
    ''' </summary>
    Public Function UpdateStatusByCardNumber(ByVal pCardNo As Decimal, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pStatus As EnumClass.CardProductionStatus) As Boolean
        Dim mQuery As String
        ' currentDatetime is read once, so RespRecordDate, RespEntryTime and RespAuthorisedTime
        ' share one date text. Each time part comes from its own TimeOfDay read while the string
        ' is built.
        Dim currentDatetime As Date = Now
        Try
            ' On Oracle the date and time text is parsed with the 'dd-Mon-yyyy HH24:MI:ss' mask.
            ' Other databases receive the same text as a plain literal. The text is the date from
            ' GetDateStringForSQL, a space, then the current time as HH:mm:ss.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Entry and authorisation columns get the same supervisor and node, and
                ' RespAuthorised=1, so the change is recorded as entered and authorised at once.
                mQuery = "Update CustomerCards set CardProdStatus=" & pStatus & ",RespRecordDate = '" & GetDateStringForSQL(currentDatetime) & "',RespOperator=" & pSpr & ",RespEntryTime=to_Date('" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-Mon-yyyy HH24:MI:ss')," & _
                                        "RespEntryNode=" & pAuthoNode & ",RespAuthorised=1,RespSupervisor=" & pSpr & ",RespAuthorisedTime=to_Date('" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-Mon-yyyy HH24:MI:ss')," & _
                                        "RespAuthoNode=" & pAuthoNode & "  where CardNumber=" & pCardNo
            Else
                ' This is the same SET list as the Oracle branch, but RespEntryTime and
                ' RespAuthorisedTime are sent as quoted text, so the database has to accept the
                ' GetDateStringForSQL format followed by HH:mm:ss as a date-time. In both branches
                ' RespRecordDate gets the date text alone, with no time part.
                mQuery = "Update CustomerCards set CardProdStatus=" & pStatus & ",RespRecordDate = '" & GetDateStringForSQL(currentDatetime) & "',RespOperator=" & pSpr & ",RespEntryTime='" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & _
                                      "RespEntryNode=" & pAuthoNode & ",RespAuthorised=1,RespSupervisor=" & pSpr & ",RespAuthorisedTime='" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & _
                                        "RespAuthoNode=" & pAuthoNode & "  where CardNumber=" & pCardNo
            End If
            ' Every CustomerCards row with this card number is updated, one per linked account.
            ExecuteQuery(mQuery)
            ' True only reports that no exception was raised. The number of rows changed is not
            ' checked, so a card number with no rows also returns True.
            Return True

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateStatusByCardNumber", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' No join to Accounts is made, so cards on status 9 accounts are returned here. Under SQL
    ''' rules a null CardProdStatus makes the NOT IN test unknown, so those rows are left out as
    ''' well.
    ''' </summary>
    Public Function GetValidCardNoListByAcNo(ByVal pAcNo As Long) As DataTable
        Try
            Dim lQuery As String
            ' Cards with production status 2, 3 or 4 are left out.
            ' GetAccountsAssociatedWithCustomer excludes the same list.
            lQuery = "Select CardNumber From CustomerCards where AcNo = " & pAcNo & " and CardProdStatus Not in (2,3,4) "
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcNoListByCardNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The filter is on NewCardReqAuto alone, so access rows that already hold a card number are
    ''' overwritten with pCardNumber too. True is returned without checking how many rows changed.
    ''' </summary>
    Public Function UpdateCardNumberForCardAccess(ByVal pNewCardReqAuto As Integer, ByVal pCardNumber As Decimal) As Boolean
        Try
            Dim lQuery As String
            ' Every access row for this request takes the card number.
            lQuery = "update customercardaccess set CardNumber=" & pCardNumber & " where NewCardReqAuto=" & pNewCardReqAuto
            ExecuteQuery(lQuery)
            Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateCardNumberForCardAccess", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' No join to Accounts is made, so the account's status is not checked here. Every
    ''' CustomerCards column comes through the shared select text.
    ''' </summary>
    Public Function GetCustomerCardDetailForEmailStatment(ByVal pAcNo As Long) As DataTable
        Try
            Dim lQuery As String
            ' Only cards with production status 100 and a null or 0 ParentApllNumber are returned.
            lQuery = dbHelper.GetSelectQuery(TableName) & " Where AcNo = " & pAcNo & " And CardProdStatus = 100 And " & GetIsNullForSQL & "(ParentApllNumber, 0) = 0 "
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCustomerCardDetailForEmailStatment", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Each row carries all CustomerCards columns under alias c, plus three computed columns.
    ''' pCardNumber is a Long here, while the other card lookups in this class take a Decimal.
    ''' </summary>
    Public Function GetCustomerCardDetailForATM(ByVal pAcNo As Long, ByVal pCardNumber As Long) As DataTable
        Try
            Dim lQuery As String
            ' A card number of 0 lists every card on the account with no Accounts join, so status
            ' 9 accounts are not filtered. Any other value looks up the card alone, ignores pAcNo,
            ' and drops rows whose account has status 9.
            If pCardNumber = 0 Then
                ' CardTypeDescr uses Max so that the subquery yields one value even if several
                ' CardType rows share a code, and null when none match. UnAuthoStatus and
                ' UnAuthoDate come from the newest pending request: among the card's
                ' CustomerCardRequest rows whose Authorised is not 1 (null counts as 0), the one
                ' with the highest auto. For example, requests with auto 5 (Authorised 1), 7
                ' (Authorised 0) and 9 (Authorised null) give the status and date of request 9.
                ' With only request 5, both columns are null.
                lQuery = "Select " & dbHelper.GetFieldNames(TableName, "c") & ",  " & _
                         "(Select Max(CardType.Descr) from CardType where Code=c.SettlementMethod) as CardTypeDescr,  " & _
                         "(Select cr.CardProdStatus from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoStatus,  " & _
                         "(Select cr.RecordDate from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoDate " & _
                         " From CustomerCards c where c.AcNo = " & pAcNo & " "
            Else
                ' This text matches GetAccountsAssociatedwithCard, so both return the same rows
                ' for a card: one per linked account whose status is not 9, with the same three
                ' computed columns.
                lQuery = "Select " & dbHelper.GetFieldNames(TableName, "c") & ",  " & _
                         "(Select Max(CardType.Descr) from CardType where Code=c.SettlementMethod) as CardTypeDescr,  " & _
                         "(Select cr.CardProdStatus from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoStatus,  " & _
                         "(Select cr.RecordDate from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoDate " & _
                         " From CustomerCards c, Accounts a where c.acno=a.acno and a.status<>9 and c.CardNumber = " & pCardNumber & " "
            End If
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCustomerCardDetailForEmailStatment", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rows come from CustomerCardRequest joined to Customer on CustNo = Code, so a request with no
    ''' Customer row is dropped. Title and Name come from Customer, while the address, city, post
    ''' code and e-mail come from the request's Other columns. pFromAc and pToAc are Doubles written
    ''' into the BETWEEN clause as text.
    ''' </summary>
    Public Function GetCustomerAddressForCreditCard(ByVal pBranchCode As Integer, ByVal pFromAc As Double, ByVal pToAc As Double, ByVal pCloseInd As Short) As DataTable
        Try
            Dim mQuery As String
            ' Null text columns come back as empty strings, and the phone and web columns are
            ' always empty. The account range is inclusive at both ends. A null request status
            ' counts as 0, so it is kept.
            mQuery = " Select A.AcNo, A.CustNo as CustNo, " & GetIsNullForSQL() & "(C.Title,'') As Title, " & GetIsNullForSQL() & "(C.Name,'') As Name, " & GetIsNullForSQL() & "(A.OtherAdr1,'') As ResAddress1,  " & GetIsNullForSQL() & "(A.OtherAdr2,'') As ResAddress2, " & GetIsNullForSQL() & "(A.OtherAdr3,'') As ResAddress3, " & GetIsNullForSQL() & "(A.OtherClientCity,'') As ResCity,  " & GetIsNullForSQL() & "(A.OtherPostCode,'') As ResPin, '' As ResPhone1, '' As ResPhone2, " & GetIsNullForSQL() & "(A.OtherEmail,'') As EmailId,  '' As Web  From CustomerCardRequest A, Customer C " & _
                        " Where A.CustNo = C.Code " & _
                        " And A.AcNo Between " & pFromAc & " And " & pToAc & " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & _
                        " Order By A.AcNo "
            Return OpenDataTable(mQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCustomerAddressListForPartyStmt", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Records first activation dates for pull SMS, mobile WAP and push SMS on the customer-level
    ''' row, but only when the customer's WapAllowed is 1.
    ''' </summary>
    Public Function UpdatePullSMSActDate(ByVal pCustNo As Integer, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Dim tDv As DataView
        Dim tTempAlertDeActDt As Object
        Try
            ' All rows with this CustNo are loaded, but only the first is edited. Any other rows
            ' for the same customer are left as loaded.
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where CustNo=" & pCustNo, "CustAlertActivationDetails")
            ' CustAlertActivationDetails holds one customer-level row per CustNo, with AcNo 0.
            ' Only the first row found is updated. On Oracle a new row takes AutoNo from the
            ' sequence; on other databases AutoNo is left unset here.
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                ' The row joins the table before its fields are set, so it stays in the Added
                ' state and UpdateDataTable receives it as a new row. A row loaded from the
                ' database is seen as modified instead.
                tDt.Rows.Add(tDr)
                tDr("CustNo") = pCustNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' On Oracle, AutoNo is filled from SEQ_CustAlertActivationDetails before the
                    ' save. The same step recurs in each load-or-create method below.
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            ' AcNo and the operator fields are written on new and loaded rows alike. Every call
            ' therefore changes LastModifyOpr and SelfModified even when no date is set, and a
            ' loaded row is kept at AcNo 0.
            tDr("AcNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            ' WapAllowed is read from the Customer row whose Code is pCustNo. It gates all three
            ' dates set below.
            tTempAlertDeActDt = ExecuteScalar("Select WapAllowed From Customer where Code=" & pCustNo, True)
            ' A missing customer row or a null WapAllowed counts as 0. The row is still saved with
            ' the operator fields even when no activation date is set.
            If IsDBNull(tTempAlertDeActDt) OrElse tTempAlertDeActDt Is Nothing Then
                tTempAlertDeActDt = 0
            End If
            If tTempAlertDeActDt = 1 Then
                ' Activation dates are written only while null, so the first activation date is
                ' kept. For example, a first call on one date sets it, and a later call with
                ' another date leaves it unchanged.
                If tDr.IsNull("PullSMSActDate") Then
                    tDr("PullSMSActDate") = pDate
                End If
                If tDr.IsNull("MobileBankWAPActDate") Then
                    tDr("MobileBankWAPActDate") = pDate
                End If

            End If
            ' Push SMS uses the same gate as the block above, so with WapAllowed 1 each of the
            ' three dates is filled on its own if it is null. For example, if PullSMSActDate is
            ' already set and MobileBankWAPActDate and PushSMSActDate are null, a call with date D
            ' fills only those two with D.
            If tTempAlertDeActDt = 1 And tDr.IsNull("PushSMSActDate") Then
                tDr("PushSMSActDate") = pDate

            End If

            ' With no Return in the Catch, any failure while reading, building or saving the row
            ' makes the function return False.
            Me.UpdateDataTable(tDt, True)
            ' True is reached only after UpdateDataTable returns. Its own result is not used here,
            ' unlike in the LastModify methods below.
            Return True
        Catch ex As Exception
        Finally
            ' The table is cleared and disposed on every path, so the row reference must not be
            ' used after the Try.
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
            If Not tDv Is Nothing Then
                tDv.Dispose()
                tDv = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Uses the same customer-level load-or-create row as UpdatePullSMSActDate but reads no
    ''' WapAllowed value, so the kiosk date is filled on the first call whatever the customer's
    ''' settings. Any error during the load, the sequence read or the save ends in the empty Catch,
    ''' so the function returns False.
    ''' </summary>
    Public Function UpdateKioskActDate(ByVal pCustNo As Integer, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where CustNo=" & pCustNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("CustNo") = pCustNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("AcNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            ' The date is written only while null. A first call with date A stores A, and later
            ' calls with date B keep A while still saving the new operator fields.
            If tDr.IsNull("KioskActDate") Then
                tDr("KioskActDate") = pDate
            End If

            Me.UpdateDataTable(tDt, True)
            Return True
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records the first net banking activation date on the account-level row for pAcNo.
    ''' </summary>
    Public Function UpdateNetBankingActDate(ByVal pAcNo As Long, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            ' Account-level rows carry CustNo 0 and customer-level rows carry AcNo 0. A pAcNo of 0
            ' therefore matches customer-level rows, and a pCustNo of 0 matches account-level
            ' rows.
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where AcNo=" & pAcNo, "CustAlertActivationDetails")
            ' With no row for the account yet, a new account-level row is created with AcNo set,
            ' and with the sequence AutoNo on Oracle, before the shared fields below are set.
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("AcNo") = pAcNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            ' CustNo is forced to 0 on new and loaded rows alike. Traced with pAcNo 0: the query
            ' loads customer-level rows, the first of them is taken, and its CustNo is set to 0
            ' here before the save.
            tDr("CustNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            ' Once NetBankingActDate is set, a later call never moves it.
            ' UpdateNetBankingActDateLastModify stamps its own Last columns on each change
            ' instead.
            If tDr.IsNull("NetBankingActDate") Then
                tDr("NetBankingActDate") = pDate
            End If

            Me.UpdateDataTable(tDt, True)
            ' Failures while loading or saving end in the empty Catch, so the function returns
            ' False instead of raising.
            Return True
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Mirrors UpdateNetBankingActDate on the same account-level row and fills EmailStmtActDate
    ''' once. Both methods can touch one row per account, and each sets only its own date column.
    ''' </summary>
    Public Function UpdateEmailStmtActDate(ByVal pAcNo As Long, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where AcNo=" & pAcNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("AcNo") = pAcNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("CustNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            ' For example, a first call on date A stores A, and a later call on date B leaves A in
            ' place.
            If tDr.IsNull("EmailStmtActDate") Then
                tDr("EmailStmtActDate") = pDate
            End If

            Me.UpdateDataTable(tDt, True)
            Return True
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works on the customer-level row like UpdatePullSMSActDate and is gated by the same
    ''' WapAllowed read, but only the e-mail alert date is set.
    ''' </summary>
    Public Function UpdateEmailActDate(ByVal pCustNo As Integer, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Dim tDv As DataView
        Dim tTempAlertDeActDt As Object
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where CustNo=" & pCustNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("CustNo") = pCustNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("AcNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            ' With WapAllowed 0 the row is still saved and EmailAlertActDate stays null. A later
            ' call made after WapAllowed becomes 1 then fills it with that later date.
            tTempAlertDeActDt = ExecuteScalar("Select WapAllowed From Customer where Code=" & pCustNo, True)
            If IsDBNull(tTempAlertDeActDt) OrElse tTempAlertDeActDt Is Nothing Then
                tTempAlertDeActDt = 0
            End If

            ' The e-mail alert date is set only when the customer's WapAllowed is 1 and no e-mail
            ' alert date is recorded yet.
            If tTempAlertDeActDt = 1 And tDr.IsNull("EmailAlertActDate") Then
                tDr("EmailAlertActDate") = pDate

            End If

            Me.UpdateDataTable(tDt, True)
            Return True
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
            If Not tDv Is Nothing Then
                tDv.Dispose()
                tDv = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Records the last activation or deactivation date when the pull SMS setting changes between
    ''' pOldVal and pNewVal.
    ''' </summary>
    Public Function UpdatePullSMSActDateLastModify(ByVal pCustNo As Integer, ByVal pOldVal As Short, ByVal pNewVal As Short, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            ' The row is found or created as in UpdatePullSMSActDate, so the Last dates land on
            ' the same customer-level row as the first-activation dates.
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where CustNo=" & pCustNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("CustNo") = pCustNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("AcNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            ' Only the 1 to 0 and 0 to 1 transitions stamp dates. An unchanged or other value
            ' still saves the operator and SelfModified fields. A pull SMS change stamps the pull
            ' SMS, push SMS and mobile WAP dates together.
            If pOldVal = 1 And pNewVal = 0 Then
                ' No WapAllowed check is made here, unlike in UpdatePullSMSActDate, and these
                ' dates are overwritten on every transition. For example, 1 to 0 on date A sets
                ' the three DeAct dates to A. Then 0 to 1 on date B sets the three Act dates to B.
                ' A later 1 to 0 on date C replaces the DeAct dates with C, while the Act dates
                ' keep B.
                tDr("LastPullSMSDeActDate") = pDate
                tDr("LastPushSMSDeActDate") = pDate
                tDr("LastMobileBankWAPDeActDate") = pDate
            ElseIf pOldVal = 0 And pNewVal = 1 Then
                tDr("LastPullSMSActDate") = pDate
                tDr("LastMobileBankWAPActDate") = pDate
                tDr("LastPushSMSActDate") = pDate
            End If

            ' The result is UpdateDataTable's result. An exception is caught and dropped, so the
            ' function then returns False instead of raising.
            UpdatePullSMSActDateLastModify = UpdateDataTable(tDt, True)
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same customer-level row and transition rule as UpdatePullSMSActDateLastModify, but
    ''' only the e-mail alert columns move. 1 to 0 sets LastEmailAlertDeActDate, 0 to 1 sets
    ''' LastEmailAlertActDate, and any other pair, such as 1 to 1 or 0 to 2, only rewrites the
    ''' operator fields.
    ''' </summary>
    Public Function UpdateEmailActDateLastModify(ByVal pCustNo As Integer, ByVal pOldVal As Short, ByVal pNewVal As Short, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where CustNo=" & pCustNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("CustNo") = pCustNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("AcNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            If pOldVal = 1 And pNewVal = 0 Then
                tDr("LastEmailAlertDeActDate") = pDate
            ElseIf pOldVal = 0 And pNewVal = 1 Then
                tDr("LastEmailAlertActDate") = pDate
            End If

            ' Whatever UpdateDataTable returns becomes the result. On an exception, the empty
            ' Catch leaves the function's default value of False.
            UpdateEmailActDateLastModify = UpdateDataTable(tDt, True)
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Kiosk counterpart of the e-mail LastModify method, writing LastKioskDeActDate or
    ''' LastKioskActDate on the customer-level row. Like UpdateKioskActDate, it reads no WapAllowed
    ''' value.
    ''' </summary>
    Public Function UpdateKioskActDateLastModify(ByVal pCustNo As Integer, ByVal pOldVal As Short, ByVal pNewVal As Short, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where CustNo=" & pCustNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("CustNo") = pCustNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("AcNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            If pOldVal = 1 And pNewVal = 0 Then
                tDr("LastKioskDeActDate") = pDate
            ElseIf pOldVal = 0 And pNewVal = 1 Then
                tDr("LastKioskActDate") = pDate
            End If

            UpdateKioskActDateLastModify = UpdateDataTable(tDt, True)
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Account-level counterpart of the LastModify methods. The row is looked up by AcNo and its
    ''' CustNo is forced to 0, as in UpdateNetBankingActDate, and only the net banking Last dates
    ''' move on a 0 or 1 transition.
    ''' </summary>
    Public Function UpdateNetBankingActDateLastModify(ByVal pAcNo As Long, ByVal pOldVal As Short, ByVal pNewVal As Short, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where AcNo=" & pAcNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("AcNo") = pAcNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("CustNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            If pOldVal = 1 And pNewVal = 0 Then
                tDr("LastNetBankingDeActDate") = pDate
            ElseIf pOldVal = 0 And pNewVal = 1 Then
                tDr("LastNetBankingActDate") = pDate
            End If

            UpdateNetBankingActDateLastModify = UpdateDataTable(tDt, True)
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same account-level pattern as UpdateNetBankingActDateLastModify, for the e-mail
    ''' statement Last dates. For example, pOldVal 0 and pNewVal 1 on date D set
    ''' LastEmailStmtActDate to D and leave LastEmailStmtDeActDate as it was.
    ''' </summary>
    Public Function UpdateEmailStmtActDateLastModify(ByVal pAcNo As Long, ByVal pOldVal As Short, ByVal pNewVal As Short, ByVal pDate As Date, ByVal pOpr As Integer, ByVal pSelfUpdate As Short) As Boolean
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            tDt = OpenDataTable("Select " & dbHelper.GetFieldNames("CustAlertActivationDetails") & " From CustAlertActivationDetails " & " where AcNo=" & pAcNo, "CustAlertActivationDetails")
            If tDt.Rows.Count = 0 Then
                tDr = tDt.NewRow
                tDt.Rows.Add(tDr)
                tDr("AcNo") = pAcNo
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tDr("AutoNo") = Me.GetNextSequenceValue("SEQ_CustAlertActivationDetails")
                End If
            Else
                tDr = tDt.Rows(0)
            End If
            tDr("CustNo") = 0
            tDr("LastModifyOpr") = pOpr
            tDr("SelfModified") = pSelfUpdate
            If pOldVal = 1 And pNewVal = 0 Then
                tDr("LastEmailStmtDeActDate") = pDate
            ElseIf pOldVal = 0 And pNewVal = 1 Then
                tDr("LastEmailStmtActDate") = pDate
            End If
            UpdateEmailStmtActDateLastModify = UpdateDataTable(tDt, True)
        Catch ex As Exception
        Finally
            If Not tDt Is Nothing Then
                tDt.Rows.Clear()
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            tDr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the NetbankingAllow flag of one account through ExecuteScalar and converts it to a
    ''' Short.
    ''' </summary>
    Public Function GetAccountNetBankStatus(ByVal pAcNo As Long) As Short
        Try
            Dim mValue As Object
            mValue = ExecuteScalar("Select  NetbankingAllow from Accounts where acno=" & pAcNo, True)
            ' A null column or a missing account becomes "" and then 0. Val reads the leading
            ' number, so "1" gives 1. A value outside the Short range raises, and the error is
            ' wrapped below.
            Return Val(mValue & "")

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAccountNetBankStatus", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Only rows with production status 100 and CardCategory 1 are returned, with every
    ''' CustomerCards column from the shared select text. No join to Accounts is made, so the
    ''' account status is not checked.
    ''' </summary>
    Public Function GetCustomerCreditCardDetail(ByVal pAcNo As Long) As DataTable
        Try
            Dim lQuery As String
            ' pAcNo is matched against the CustNo column, so callers pass a customer number. A
            ' null CardCategory counts as 0 and is excluded.
            lQuery = dbHelper.GetSelectQuery(TableName) & " Where CustNo = " & pAcNo & " And CardProdStatus = 100 And " & GetIsNullForSQL & "(CardCategory, 0) = 1 "
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCustomerCardDetailForEmailStatment", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Sets one production status on every card of an account and stamps the same Resp columns as
    ''' UpdateStatusByCardNumber. The extra CardProdStatus&lt;&gt;pStatus condition skips rows
    ''' already at pStatus, so their existing Resp stamps stay. A row with a null CardProdStatus
    ''' also fails that test and is not updated.
    ''' </summary>
    Public Function UpdateStatusByAccountNumber(ByVal pAcNo As Decimal, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pStatus As EnumClass.CardProductionStatus) As Boolean
        Dim mQuery As String
        Dim currentDatetime As Date = Now
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mQuery = "Update CustomerCards set CardProdStatus=" & pStatus & ",RespRecordDate = '" & GetDateStringForSQL(currentDatetime) & "',RespOperator=" & pSpr & ",RespEntryTime=to_Date('" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-Mon-yyyy HH24:MI:ss')," & _
                                        "RespEntryNode=" & pAuthoNode & ",RespAuthorised=1,RespSupervisor=" & pSpr & ",RespAuthorisedTime=to_Date('" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-Mon-yyyy HH24:MI:ss')," & _
                                        "RespAuthoNode=" & pAuthoNode & "  where acno=" & pAcNo & " and CardProdStatus<>" & pStatus
            Else
                mQuery = "Update CustomerCards set CardProdStatus=" & pStatus & ",RespRecordDate = '" & GetDateStringForSQL(currentDatetime) & "',RespOperator=" & pSpr & ",RespEntryTime='" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & _
                                      "RespEntryNode=" & pAuthoNode & ",RespAuthorised=1,RespSupervisor=" & pSpr & ",RespAuthorisedTime='" & GetDateStringForSQL(currentDatetime) & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & _
                                        "RespAuthoNode=" & pAuthoNode & "  where acno=" & pAcNo & " and CardProdStatus<>" & pStatus
            End If
            ' As in UpdateStatusByCardNumber, True only means ExecuteQuery did not raise. An
            ' account with no cards, or with every card already at pStatus, also returns True.
            ExecuteQuery(mQuery)
            Return True

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateStatusByAccountNumber", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Produces the same SQL as the non-zero card branch of GetCustomerCardDetailForATM, where the
    ''' computed columns are traced.
    ''' </summary>
    Public Function GetAccountsAssociatedwithCard(ByVal pCardNumber As Decimal) As DataTable
        Try
            Dim lQuery As String
            lQuery = "Select " & dbHelper.GetFieldNames(TableName, "c") & ",  " & _
                     "(Select Max(CardType.Descr) from CardType where Code=c.SettlementMethod) as CardTypeDescr,  " & _
                     "(Select cr.CardProdStatus from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoStatus,  " & _
                     "(Select cr.RecordDate from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoDate " & _
                     " From CustomerCards c,Accounts a Where c.acno=a.acno and a.status<>9 and c.CardNumber = " & pCardNumber & " "
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAccountsAssociatedwithCard", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the same columns as GetAccountsAssociatedwithCard, selected by the card's Custno
    ''' instead of its card number, and the inner join drops cards on status 9 accounts. pCustNo is
    ''' a Long here, while GetCardNoListByCustNo takes an Integer.
    ''' </summary>
    Public Function GetCardsAssociatedwithCustomer(ByVal pCustNo As Long) As DataTable
        Try
            Dim lQuery As String
            lQuery = "Select " & dbHelper.GetFieldNames(TableName, "c") & ",  " & _
                     "(Select Max(CardType.Descr) from CardType where Code=c.SettlementMethod) as CardTypeDescr,  " & _
                     "(Select cr.CardProdStatus from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoStatus,  " & _
                     "(Select cr.RecordDate from CustomerCardRequest cr where " & GetIsNullForSQL() & "(cr.Authorised,0) <> 1 and cr.cardnumber=c.cardnumber and cr.auto=(select MAX(auto) from CustomerCardRequest where cardnumber=cr.cardnumber and " & GetIsNullForSQL() & "(Authorised,0) <> 1)) as UnAuthoDate " & _
                     " From CustomerCards c,Accounts a Where c.acno=a.acno and a.status<>9 and c.Custno = " & pCustNo & " "
            Return OpenDataTable(lQuery, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCardsAssociatedwithCustomer", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists ATM-eligible accounts for a customer, each with the number of its matching card, or 0
    ''' when none matches. A pCardNumber above 0 narrows the card match to that number. A value of 0
    ''' or less matches any qualifying card on the account.
    ''' </summary>
    Public Function GetAccountsAssociatedWithCustomer(ByVal pCustNo As Long, ByVal pCardNumber As Decimal) As DataTable
        Try
            Dim lQuery As String
            ' The card conditions sit in the ON clause of the left join to CustomerCards, not in
            ' WHERE, so they never drop an account. An account whose only card has status 2, 3 or
            ' 4, or carries a number other than pCardNumber, still appears with cardnumber 0. An
            ' account with several matching cards appears once per card. The Accounttype join
            ' keeps only account types with AllowATM=1 in the account's currency.
            lQuery = ""
            ' Status and operation-mode descriptions come only from the 'EN-US' rows, and are null
            ' when no such row exists. Only processed accounts (processover=1) whose type allows
            ' ATM are listed.
            lQuery = lQuery & "Select a.acno,ast.Descr as StatusDescr, opm.Descr as OperationModeDescr," & GetIsNullForSQL() & "(cd.cardnumber,0) cardnumber,a.basetype,a.name,a.customernumber " & _
                 " From Accounttype at, Accounts a" & _
                 " Left outer join AccountStatus ast on a.status=ast.code and ast.langid='EN-US' " & _
                 " left outer join operationmode opm on a.operationmode=opm.code and opm.langid='EN-US' " & _
                 " left outer join CustomerCards cd on a.customernumber=cd.Custno and a.acno=cd.acno " & _
                 IIf(pCardNumber > 0, " and " & GetIsNullForSQL() & "(cd.cardnumber,0)=" & pCardNumber, "") & _
                 " and cd.CardProdStatus not in (2,3,4) " & _
                 " where at.code=a.actype and at.currencycode=a.currencycode and at.AllowATM=1 and " & _
                 " a.basetype in (2,3,4) and a.customernumber=" & pCustNo & " and processover=1 and a.status <> 9 Order by a.acno"
            ' dtMem holds the accounts the customer owns, matched through a.customernumber and
            ' ordered by account number.
            Dim dtMem As DataTable = Me.OpenDataTable(lQuery)
            lQuery = ""
            ' The second query finds accounts where the customer is a signatory. The grouped
            ' subquery turns the signatories rows with this custno and a status other than 9 into
            ' one row per acno. The card join still uses a.customernumber, so the card shown has
            ' the account owner's customer number as its Custno, not pCustNo.
            lQuery = lQuery & "Select a.acno,ast.Descr as StatusDescr, opm.Descr as OperationModeDescr," & GetIsNullForSQL() & "(cd.cardnumber,0) cardnumber,a.basetype,a.name,a.customernumber " & _
                 " From (select acno from signatories where custno>0 and custno=" & pCustNo & " and status<>9 group by acno) s1, Accounttype at, Accounts a" & _
                 " Left outer join AccountStatus ast on a.status=ast.code and ast.langid='EN-US' " & _
                 " left outer join operationmode opm on a.operationmode=opm.code and opm.langid='EN-US' " & _
                 " left outer join CustomerCards cd on a.customernumber=cd.Custno and a.acno=cd.acno " & _
                 IIf(pCardNumber > 0, " and " & GetIsNullForSQL() & "(cd.cardnumber,0)=" & pCardNumber, "") & _
                 " and cd.CardProdStatus not in (2,3,4) " & _
                 " where at.code=a.actype and at.currencycode=a.currencycode and at.AllowATM=1 and " & _
                 " a.basetype in (2,3) and a.acno=s1.acno and processover=1 and a.status <> 9 Order by a.customernumber,a.acno"
            ' dtAssoAc is ordered by owner customer number and then account number. It has the
            ' same select list as dtMem, so the two tables can be merged.
            Dim dtAssoAc As DataTable = Me.OpenDataTable(lQuery)
            ' The signatory accounts (base types 2 and 3 only) are added to the accounts the
            ' customer owns (base types 2, 3 and 4). The owned rows stay first.
            dtMem.Merge(dtAssoAc)
            ' DataTable.Merge matches rows by primary key when the target has one, and appends
            ' them otherwise. Without a key, an account that the customer both owns and signs for
            ' appears in both halves of the result.
            GetAccountsAssociatedWithCustomer = dtMem
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAccountsAssociatedWithCustomer", gModuleName)
        End Try
    End Function

End Class
