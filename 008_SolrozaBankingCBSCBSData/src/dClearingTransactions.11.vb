' Builds and runs SQL text against the clearing transaction tables. It selects credit clearing
' rows for a return ASCII file, deletes and reads slip-booking rows, and finds posted cheques for
' CTS return marking. It also queues credit-clearing alerts. Numeric lists pass through
' GetNumericInList, which keeps only parsed integers, and dates pass through GetDateStringForSQL
' before being concatenated into the text. Most methods rethrow failures wrapped by LANVOVEXError.
' MarkEntryInAlertPoolForCreditClg instead catches everything and returns False. It reads posted
' rows, keeps a running balance per account, fills rows of the pool table taken from dAlerts, and
' saves them with a single InsertUpdateRecord call on that same instance.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlTypes
Imports System.Transactions
Imports System.Configuration

Partial Public Class dClearingTransactions
    Inherits DataCommon

    '----------------------------------------------------------------------------------------------------------
    '   Procedure Name      :   BuildRecordSetForReturnAscii
    '   Parameters          :
    '
    '   Returns             :   DataTable
    '   Description         :
    '----------------------------------------------------------------------------------------------------------

    Public Function BuildRecordSetForReturnAscii(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As String, Optional ByVal strLots As String = "") As DataTable

        ' Result rows are credit entries (crdr=2) that have a null or zero status, are authorised,
        ' lotted and unlocked, have type below 26 or equal to 30, and have a return indicator of 1
        ' or null. Each row carries its branch columns and the account's BaseType.
        Dim sSQL As String
        Dim i As Integer
        Dim strCondition As String
        Dim strClgTypeLotCondn As Object
        Dim iLotNo As String
        Dim iLoopCount As Integer
        Dim arrLotNos() As String

        Try
            ' When strLots is empty, arrLotNos stays unassigned, so every later use of it sits
            ' behind this same test.
            If strLots <> "" Then
                arrLotNos = strLots.Split(",")
            End If

            ' GetIsNullForSQL supplies the null-substitution function name, so a null status
            ' compares as 0 and the row is kept.
            sSQL = "select a.BaseType, c.* , b.* " & _
                    " from clearingtransactions c ,BranchMaster b,Accounts a " & _
                        " where  c.BranchCode = b.Code and  c.acno = a.acno  and  " _
                                & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and  c.crdr=2 and c.lotno>0 and (c.type<26 or c.type=30) and c.locktrn=0 and  (c.returnindicator=1 or c.returnindicator is null) "

            ' A non-numeric branch entry makes GetNumericInList throw, and the catch wraps that
            ' error. " 1, 5" becomes "1,5".
            sSQL = sSQL & " and c.branchcode in (" & GetNumericInList(pBranchList) & ")"
            strCondition = " and ("
            ' Each entry is "date^clgtype". The list is expected to end with "|", so UBound equals
            ' the entry count. For example, "d1^6|d2^6|" gives UBound 2 and loops over i=0 and 1.
            ' The bracket is closed after the loop.
            Dim vrBkDateClgTpLstArr As Object = Split(vrBkDateClgTpLst, "|")

            ' A list with no "|" gives UBound 0, so the single entry still gets one pass; "d1^6"
            ' alone yields one date condition.
            If UBound(vrBkDateClgTpLstArr) = 0 Then
                iLoopCount = 1
            Else
                iLoopCount = UBound(vrBkDateClgTpLstArr)
            End If

            For i = 0 To iLoopCount - 1
                ' The lot at the same position as the entry narrows that entry. Entries beyond
                ' the last lot get no lot condition of their own.
                iLotNo = ""
                If strLots <> "" Then
                    If arrLotNos.Length > i Then
                        iLotNo = " and  c.lotno = " & GetNumericInList(arrLotNos(i))
                    End If
                End If

                ' Only entries whose clearing type is 6 add a condition; any other type is
                ' skipped. With Option Strict Off, the text "6" is compared as a number.
                strClgTypeLotCondn = Split(vrBkDateClgTpLstArr(i), "^")
                If strClgTypeLotCondn(1) = 6 Then

                    ' Successive conditions are joined with "or", so any listed date matches.
                    ' "d1^6|d2^6|" gives " and ((c.trndate='d1' and c.clgtype=6) or
                    ' (c.trndate='d2' and c.clgtype=6))".
                    If strCondition <> " and (" Then
                        strCondition = strCondition & " or "
                    End If
                    strCondition = strCondition & "(c.trndate='" & GetDateStringForSQL(strClgTypeLotCondn(0)) & "'" & " and c.clgtype=" & strClgTypeLotCondn(1) & iLotNo & ") "
                End If

            Next
            ' If no entry had type 6, "1=0" keeps the bracket valid SQL and makes the query return
            ' no rows instead of every row.
            If strCondition = " and (" Then
                strCondition = strCondition & "1=0"
            End If
            strCondition = strCondition & ")"

            If strLots <> "" Then
                ' The whole lot list also filters at the top level, so entries past the last lot
                ' are still limited to the listed lots.
                sSQL = sSQL & " and c.lotno in (" & GetNumericInList(strLots) & ")"
            End If
            sSQL = sSQL & strCondition

            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BuildRecordSetForReturnAscii", gModuleName)
        End Try


    End Function

    '----------------------------------------------------------------------------------------------------------
    '   Procedure Name      :   DeleteSlipBookingBatch
    '   Parameters          :   pBatchAuto - Int
    '
    '   Returns             :   Boolean
    '   Description         :
    '----------------------------------------------------------------------------------------------------------
    Public Function DeleteSlipBookingBatch(ByVal pBatchAuto As Int32) As Boolean
        ' A failed delete throws rather than returning, so a caller only ever receives True.
        DeleteSlipBookingBatch = False
        Try
            Dim strSQL As String
            ' A batch number with no matching rows is not an error, and the method still returns
            ' True.
            strSQL = "DELETE ClearingSlipBooking WHERE BatchAuto = " & pBatchAuto
            ExecuteQuery(strSQL)
            DeleteSlipBookingBatch = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteSlipBookingBatch", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Queues CreditClg alerts for posted (status 2), authorised, lotted, unlocked rows of one
    ''' branch and date, optionally narrowed by clearing type and Auto numbers. It returns True when
    ''' nothing needs queueing and the InsertUpdateRecord result when rows were added. It returns
    ''' False on any exception because the catch does not rethrow.
    ''' </summary>
    Public Function MarkEntryInAlertPoolForCreditClg(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As Boolean
        Dim dtPostedClgTrns As DataTable
        Dim drInsert As DataRow
        Dim drFind() As DataRow
        Dim drNew As DataRow
        Dim dtBalance As DataTable
        Dim dtPoolRecord As DataTable
        Dim strSQL As String
        Dim strClgType As String
        Dim blnMarkForAlert As Boolean
        Dim iBankNature As Int16
        Dim strMessage As String
        Dim strModuleMessage As String
        ' This runs before the Try, so an error reading the bank nature propagates instead of
        ' returning False.
        iBankNature = getBankNature()

        Try
            Dim dAlerts As dAlerts
            Dim dBankParam As dBankParameters
            Dim strBankName As String
            ' When the stopalert setting is 1, no alerts are built. Matching rows are only set to
            ' Marking=2, and the method returns True. A missing setting reads as 0 through Val.
            If Microsoft.VisualBasic.Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                strSQL = "Update ClearingTransactions set Marking=2 " _
                           & " where Status=2 And Authorised=1 And LotNo>0 And (LockTrn=0 Or LockTrn Is Null) and BranchCode=" & BranchID _
                           & " And TrnDate='" & GetDateStringForSQL(vrClgDate) & "'"

                If Not IsNothing(iClgType) Then
                    ' Val turns iClgType into one number, so only a single type reaches the IN
                    ' list; Val("6,7") gives 6.
                    If Trim(iClgType & "") <> "" Then
                        strClgType = " And ClgType In (" & Val(iClgType) & ")"
                    End If
                End If

                If Not IsNothing(vrAutoNos) Then
                    ' vrAutoNos may be a comma list; GetNumericInList rejects any item that is not
                    ' an integer.
                    If Trim(vrAutoNos & "") <> "" Then
                        strClgType = strClgType & " And Auto In (" & GetNumericInList(Trim(vrAutoNos & "")) & ")"
                    End If
                End If

                strSQL = strSQL & strClgType

                ExecuteQuery(strSQL)

                MarkEntryInAlertPoolForCreditClg = True
                Exit Function
            End If

            strSQL = "select am.acno,c.Supervisor,c.amount,c.trndate,c.AuthorisationNode," & GetIsNullForSQL() & "(am.clearbalance,0) as clearbalance,a.customernumber,a.currencycode,cu.EmailID,cu.wapallowed,cu.EmailAllowed," _
            & "aap.AcNo AcNo1,alp.AcType AcType2,  aap.IsLive IsLive1,aap.TrnAmount TrnAmount1,aap.MinBalance MinBalance1," _
            & "aap.EmailAlert EmailAlert1,  alp.IsLive IsLive2,alp.TrnAmount TrnAmount2,alp.MinBalance MinBalance2,alp.EmailAlert EmailAlert2, "
            ' Both branches pick one mobile entry with a non-'0' cell number and a positive
            ' provider: Oracle limits the subquery with rownum, other databases use Top 1.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = strSQL & "(Select CC.CellNo from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 and rownum <= 1) CellNo, " &
            "(Select CC.ProviderId from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 and rownum <= 1) ProviderId "


            Else
                strSQL = strSQL & "(Select Top 1 CC.CellNo from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0 ) CellNo, " &
            "(Select Top 1 CC.ProviderId from CustCellDetails CC, CellProviderMaster P where CC.ProviderId = P.Code and CC.CustId = a.CustomerNumber and " & GetIsNullForSQL() & "(CC.CellNo,'0')<>'0' and CC.ProviderID>0) ProviderId "

            End If

            ' Account-level (aap, suffix 1) and type-plus-currency (alp, suffix 2) parameters are
            ' left-joined for the CreditClg code, so either may be missing. Accounts with base
            ' type 1 or customer number 0 are excluded. LangCode is the highest code among the
            ' customer's alert parameter rows.
            strSQL = strSQL & ",(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode,c.chequenumber,c.ScrollID,c.ValueDate,c.ValueAuto from accounts a " _
            & "left outer join AccountAlertParameters aap on a.acno=aap.acno and aap.alertcode=" & EnumClass.AlertType.CreditClg & " " _
            & "left outer join AcTypeAlertParameters alp on a.actype=alp.actype and a.currencycode=alp.currencycode and alp.AlertCode = " & EnumClass.AlertType.CreditClg & "," _
            & "accountmaster am,ClearingTransactions C,Customer Cu" _
            & " where a.customernumber=cu.code and a.acno=c.acno and a.acno=am.acno and a.basetype<>1 and a.customernumber>0 " _
            & " and c.Status=2 And c.Authorised=1 And c.LotNo>0 And (c.LockTrn=0 Or c.LockTrn Is Null) and c.BranchCode=" & BranchID _
            & " And c.TrnDate='" & GetDateStringForSQL(vrClgDate) & "'"


            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    strClgType = " And c.ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    strClgType = strClgType & " And c.Auto In (" & GetNumericInList(Trim(vrAutoNos & "")) & ")"
                End If
            End If

            strSQL = strSQL & strClgType

            dtPostedClgTrns = OpenDataTable(strSQL)

            If dtPostedClgTrns Is Nothing OrElse dtPostedClgTrns.Rows.Count = 0 Then
                MarkEntryInAlertPoolForCreditClg = True
                Exit Function
            End If

            dBankParam = New dBankParameters
            ' blnUseMobileServer is not declared in this method; it is set from bank parameters on
            ' each call and passed to the dAlerts constructor.
            blnUseMobileServer = dBankParam.IsMobileServerEnable
            dAlerts = New dAlerts(blnUseMobileServer)
            ' The pool table comes from dAlerts.GetRecord, so new rows take its schema, and the
            ' same dAlerts instance saves them at the end.
            dtPoolRecord = dAlerts.GetRecord

            ' The running balance per account lets repeated credits each report a cumulative
            ' figure. With a clear balance of 1000 and credits of 200 then 300, the rows show 1200
            ' and then 1500.
            dtBalance = New DataTable

            dtBalance.Columns.Add(New DataColumn("AcNo", GetType(Decimal)))
            dtBalance.Columns.Add(New DataColumn("Balance", GetType(Decimal)))

            Dim i As Int16


            For i = 0 To dtPostedClgTrns.Rows.Count - 1

                drFind = dtBalance.Select("AcNo=" & dtPostedClgTrns.Rows(i)("AcNo"))

                If drFind.Length = 0 Then
                    drNew = dtBalance.NewRow
                    drNew("AcNo") = dtPostedClgTrns.Rows(i)("AcNo")

                    drNew("Balance") = Val(dtPostedClgTrns.Rows(i)("ClearBalance") & "") + Val(dtPostedClgTrns.Rows(i)("Amount") & "")
                    dtBalance.Rows.Add(drNew)

                Else
                    drNew = drFind(0)
                    ' Both branches leave drNew on this account's balance row, which the threshold
                    ' check and the message use below.
                    drNew("Balance") = drNew("Balance") + Val(dtPostedClgTrns.Rows(i)("Amount") & "")
                End If
                dtBalance.AcceptChanges()

                ' With no account-level parameter row (AcNo1 null), the type-level live flag and
                ' email flag are used instead.
                If dtPostedClgTrns.Rows(i).IsNull("AcNo1") Then
                    dtPostedClgTrns.Rows(i)("isLive1") = dtPostedClgTrns.Rows(i)("isLive2")
                End If

                If dtPostedClgTrns.Rows(i).IsNull("AcNo1") Then
                    dtPostedClgTrns.Rows(i)("EmailAlert1") = dtPostedClgTrns.Rows(i)("EmailAlert2")
                End If

                ' A null flag reads as 0 through Val, so the row is skipped as well.
                If Val(dtPostedClgTrns.Rows(i)("isLive1").ToString()) = 0 Then   'Alert is not applicable for corresponding Account / AcType-Curno Combination
                    Continue For
                End If

                ' With no account row, the type thresholds apply. With both rows, the larger value
                ' wins: TrnAmount1 500 and TrnAmount2 1000 give 1000. An account row with no type
                ' row keeps its own values.
                If dtPostedClgTrns.Rows(i).IsNull("AcNo1") Then
                    dtPostedClgTrns.Rows(i)("TrnAmount1") = Val(dtPostedClgTrns.Rows(i)("TrnAmount2").ToString())
                ElseIf Not dtPostedClgTrns.Rows(i).IsNull("AcType2") Then
                    dtPostedClgTrns.Rows(i)("TrnAmount1") = Math.Max(Val(dtPostedClgTrns.Rows(i)("TrnAmount1").ToString()), Val(dtPostedClgTrns.Rows(i)("TrnAmount2").ToString()))
                End If


                If dtPostedClgTrns.Rows(i).IsNull("AcNo1") Then
                    dtPostedClgTrns.Rows(i)("MinBalance1") = dtPostedClgTrns.Rows(i)("MinBalance2")
                ElseIf Not dtPostedClgTrns.Rows(i).IsNull("AcType2") Then
                    dtPostedClgTrns.Rows(i)("MinBalance1") = Math.Max(Val(dtPostedClgTrns.Rows(i)("MinBalance1").ToString()), Val(dtPostedClgTrns.Rows(i)("MinBalance2").ToString()))
                End If

                ' Microfinance banks force email on, but the test below still clears EmailAlert1
                ' when the email id is blank or just "@".
                If iBankNature = BankNatureEnum.MicroFinance Then
                    dtPostedClgTrns.Rows(i)("EmailAllowed") = 1
                    dtPostedClgTrns.Rows(i)("EmailAlert1") = 1
                End If
                If Val(dtPostedClgTrns.Rows(i)("EmailAllowed").ToString) = 0 Or _
                dtPostedClgTrns.Rows(i)("EmailID").ToString.Trim.Length = 0 Or dtPostedClgTrns.Rows(i)("EmailID").ToString.Trim = "@" Then
                    dtPostedClgTrns.Rows(i)("EmailAlert1") = 0
                End If

                ' A mobile alert needs both a nonzero cell number and a nonzero provider;
                ' otherwise wapallowed is cleared.
                If Val(dtPostedClgTrns.Rows(i)("CellNo").ToString) = 0 OrElse Val(dtPostedClgTrns.Rows(i)("ProviderId").ToString) = 0 Then
                    dtPostedClgTrns.Rows(i)("wapallowed") = 0
                End If
                ' Rows left with neither a mobile channel nor an email channel produce no alert.
                If Not (Val(dtPostedClgTrns.Rows(i)("wapallowed").ToString) = 1 Or Val(dtPostedClgTrns.Rows(i)("EmailAlert1").ToString) = 1) Then
                    Continue For
                End If

                ' An alert is raised only when the credit is at least the amount threshold and the
                ' running balance is at least the minimum balance.
                If dtPostedClgTrns.Rows(i)("TrnAmount1") <= dtPostedClgTrns.Rows(i)("Amount") Then
                    If drNew("Balance") >= Val(dtPostedClgTrns.Rows(i)("MinBalance1").ToString) Then
                        ' This flag records that at least one pool row was added; without it,
                        ' InsertUpdateRecord is not called.
                        blnMarkForAlert = True
                        strMessage = ""

                        ' This built text is used only when the template lookup below returns an
                        ' empty string. The layout is "Credited <currency> 200.00 In Ac No. <acno>
                        ' On <date>(<time>) Balance <currency> <balance>".
                        strMessage = "Credited "
                        strMessage = strMessage & dtPostedClgTrns.Rows(i)("currencycode") & " " & CDec(dtPostedClgTrns.Rows(i)("Amount")).ToString("0.00") & " "
                        strMessage = strMessage & "In Ac No. " & dtPostedClgTrns.Rows(i)("AcNo") & " "
                        strMessage = strMessage & IIf(Val(dtPostedClgTrns.Rows(i)("chequenumber").ToString) > 0, " Chq No. " & dtPostedClgTrns.Rows(i)("chequenumber") & " ", " ")
                        strMessage = strMessage & "On " & Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ") "
                        strMessage = strMessage & "Balance " & dtPostedClgTrns.Rows(i)("currencycode") & " " & CDec(drNew("Balance")).ToString("0.00")

                        drInsert = dtPoolRecord.NewRow
                        drInsert("AcNo") = dtPostedClgTrns.Rows(i)("AcNo")
                        drInsert("CustomerNumber") = dtPostedClgTrns.Rows(i)("customernumber")
                        drInsert("MobileNumber") = dtPostedClgTrns.Rows(i)("CellNo")


                        ' These named values fill the push-SMS template. ShortAcNo is the last six
                        ' characters of the account number, so 1234567890 gives 567890. The cheque
                        ' number is added under two keys.
                        Dim pOptions As New Collections.Specialized.NameValueCollection

                        pOptions.Add("CurrencyCode", dtPostedClgTrns.Rows(i)("CurrencyCode").ToString)
                        pOptions.Add("Amount", CDec(dtPostedClgTrns.Rows(i)("Amount")).ToString("0.00"))
                        pOptions.Add("AcNo", dtPostedClgTrns.Rows(i)("Acno").ToString)
                        pOptions.Add("ShortAcNo", Microsoft.VisualBasic.Right(dtPostedClgTrns.Rows(i)("Acno").ToString, 6))
                        pOptions.Add("ChqNo", dtPostedClgTrns.Rows(i)("chequenumber").ToString)
                        pOptions.Add("chequenumber", dtPostedClgTrns.Rows(i)("chequenumber").ToString)
                        pOptions.Add("NowDateTime", Now.ToString("dd.MM.yy") & "(" & Now.ToString("HH:mm:ss") & ")")
                        pOptions.Add("Balance", CDec(drNew("Balance")).ToString("0.00"))

                        ' A null LangCode reads as 0 through Val.
                        drInsert("Message") = New dCustomerAlerts().GetPushSMSString(EnumClass.AlertType.CreditClg, pOptions, Val(dtPostedClgTrns.Rows(i)("LangCode").ToString)) & ""
                        pOptions.Clear()

                        pOptions = Nothing


                        If drInsert("Message").ToString.Trim = "" Then
                            drInsert("Message") = strMessage
                        End If

                        If Val(dtPostedClgTrns.Rows(i)("wapallowed").ToString) = 1 Then
                            drInsert("MobileAlert") = 1
                        Else
                            drInsert("MobileAlert") = 0
                        End If
                        ' EntryDate starts as the transaction date and is replaced by the value
                        ' date when one is present.
                        drInsert("Priority") = 1
                        drInsert("ProviderID") = dtPostedClgTrns.Rows(i)("ProviderId")
                        drInsert("EntryDate") = dtPostedClgTrns.Rows(i)("trndate")
                        drInsert("NodeID") = dtPostedClgTrns.Rows(i)("AuthorisationNode")
                        drInsert("UserID") = dtPostedClgTrns.Rows(i)("Supervisor")
                        drInsert("AlertType") = EnumClass.AlertType.CreditClg
                        drInsert("DailyAuto") = dtPostedClgTrns.Rows(i)("ValueAuto")
                        If Not IsDateNull(dtPostedClgTrns.Rows(i)("ValueDate")) Then drInsert("EntryDate") = dtPostedClgTrns.Rows(i)("ValueDate")
                        If Val(dtPostedClgTrns.Rows(i)("EmailAlert1").ToString) = 1 Then
                            drInsert("Email") = dtPostedClgTrns.Rows(i)("EmailID").ToString.Trim
                            drInsert("EmailAlert") = 1
                            ' The subject uses AlertBankShortName when it is set and non-empty,
                            ' and BankShortName otherwise.
                            If ConfigurationManager.AppSettings("AlertBankShortName") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
                                strBankName = ConfigurationManager.AppSettings("AlertBankShortName")
                            Else
                                strBankName = ConfigurationManager.AppSettings("BankShortName")
                            End If
                            drInsert("EmailSubject") = "Transaction Alert " & dtPostedClgTrns.Rows(i)("AcNo") & " " & strBankName
                        Else
                            drInsert("EmailAlert") = 0
                        End If

                        dtPoolRecord.Rows.Add(drInsert)
                    End If
                End If
            Next
            If blnMarkForAlert Then
                MarkEntryInAlertPoolForCreditClg = dAlerts.InsertUpdateRecord(dtPoolRecord)
            Else
                MarkEntryInAlertPoolForCreditClg = True
            End If
        Catch ex As Exception
            strModuleMessage = strModuleMessage & Err.Description
            ' Unlike the other methods in this class, the exception is not rethrown; the caller
            ' only sees False.
            MarkEntryInAlertPoolForCreditClg = False
        Finally
            ' The finally block drops the references to the three tables whether the method
            ' succeeded or failed.
            If Not dtBalance Is Nothing Then
                dtBalance = Nothing
            End If
            If Not dtPoolRecord Is Nothing Then
                dtPoolRecord = Nothing
            End If
            If Not dtPostedClgTrns Is Nothing Then
                dtPostedClgTrns = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas, parses each trimmed item as a Long allowing only a leading sign, and
    ''' rejoins with the invariant culture. " 12, -3" becomes "12,-3". An empty string, an empty
    ''' item as in "1,,2", or "1.5" throws FormatException.
    ''' </summary>
    Private Shared Function GetNumericInList(ByVal pList As String) As String
        Dim arrItems() As String = pList.Split(","c)
        For j As Integer = 0 To arrItems.Length - 1
            arrItems(j) = Long.Parse(arrItems(j).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", arrItems)
    End Function

    ''' <summary>
    ''' Returns the slip-booking rows of one clearing Auto for the given branch and date. The column
    ''' list comes from dbHelper.GetSelectQuery.
    ''' </summary>
    Public Function GetSlipBookingRecordsForClgAuto(ByVal ClgAuto As Long, ByVal BranchCode As Integer, ByVal TrnDate As Date) As DataTable
        Dim sSQL As String
        GetSlipBookingRecordsForClgAuto = Nothing
        Try
            sSQL = dbHelper.GetSelectQuery("ClearingSlipBooking") & " WHERE ClgAuto=" & ClgAuto & " AND BranchCode=" & BranchCode & " AND TrnDate = '" & GetDateStringForSQL(TrnDate) & "'"
            GetSlipBookingRecordsForClgAuto = OpenDataTable(sSQL, "ClearingSlipBooking")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookingRecordsForClgAuto", gModuleName)
        End Try
    End Function

   ''' <summary>
   ''' Finds posted (status 2), authorised, unlocked, lotted rows with return indicator 0 that match
   ''' the date, cheque number, bank and clearing branch.
   ''' </summary>
   Public Function GetRecordForCTSMarkReturn(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAcNo As Long, ByVal pChqNo As Int32, ByVal pClgBank As Integer, ByVal pClgBranch As Integer, ByVal blnIsServiceBranch As Boolean, pBrCity As Integer) As DataTable

        Dim sSQL As String
        Try

            sSQL = dbHelper.GetSelectQuery("clearingtransactions", "ct") & ", clearingbranches cbr" & _
                    " where ct.trndate='" & GetDateStringForSQL(pTrnDate) & "'" & _
                    " and ct.chequenumber=" & pChqNo & _
                    " and ct.bankcode=" & pClgBank & _
                    " and ct.clgbranch=" & pClgBranch
            ' A zero or negative pAcNo leaves the account unfiltered.
            If pAcNo > 0 Then
                sSQL = sSQL & " and ct.AcNo=" & pAcNo
            End If
            sSQL = sSQL & " and " & GetIsNullForSQL() & "(ct.status,0)=2" & _
                    " and ct.authorised=1" & _
                    " and ct.locktrn=0" & _
                    " and ct.returnindicator=0 " & _
                    " and ct.lotno>0"
            ' A service branch searches every branch code; any other branch sees only its own
            ' rows.
            If Not blnIsServiceBranch Then
                sSQL = sSQL & " and ct.branchcode=" & pBranchCode
            End If

            ' The join to clearingbranches keeps only clearing branches of this bank that lie in
            ' city pBrCity.
            sSQL = sSQL _
                  & " and cbr.code=ct.clgbranch and cbr.bankcode=ct.bankcode and cbr.citycode=" & pBrCity

            ' Ordering by Auto returns the earliest-entered matching row first.
            sSQL = sSQL & " order by ct.auto"

            GetRecordForCTSMarkReturn = OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForCTSMarkReturn", gModuleName)
        End Try

    End Function


End Class
