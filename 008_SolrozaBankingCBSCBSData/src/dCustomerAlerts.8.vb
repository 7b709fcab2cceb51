' Queues customer alerts for two banking events and records in the alert-type parameters how far
' each alert has run. Each method follows the same path: load the account-type alert settings,
' query eligible accounts with their contact details, and apply account-level overrides over the
' type defaults. It then drops rows with no live alert and no usable channel, and builds one alert
' row per remaining record. The alert rows and the updated LastExecutedUpto values are saved
' together, on the snapshot connection and transaction when blnIsFromSnapshot is set, otherwise
' through the default path.
Imports System.Text
Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' Builds at most one alert for account pAcNo when standing instruction pSICode was not
    ''' executed, putting pReason in the text. It returns silently when no settings exist, the
    ''' account does not qualify, the alert is off, or neither SMS nor e-mail can be sent. Any
    ''' exception is caught inside and not rethrown.
    ''' </summary>
    Public Sub GenerateSINotExecuteAlerts(ByVal pAcNo As Long, ByVal pSICode As Integer, ByVal pReason As String, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim sqlCmd As New StringBuilder
        Dim aRow As DataRow
        Dim adtSIAlerts As DataTable
        Dim tblAlerts As DataTable = Nothing
        Dim TmpDT As DataTable = Nothing
        Dim dAlerts As dAlerts = Nothing
        Dim drActions() As DataRow
        Try
            ' These are all account-type rows for this alert code. They are loaded as an updatable
            ' table so that LastExecutedUpto can be written back after the alert is queued.
            adtSIAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.ScheduleInstructionnotExecuted, "AcTypeAlertParameters", True)
            If adtSIAlerts.Rows.Count = 0 Then Exit Sub

            ' The query returns the customer, account and currency, and one cell number with its
            ' provider. It also returns the e-mail flags and the highest LangCode on the
            ' customer's alert parameters. It returns the account-level override (aap, null when
            ' absent) beside the account-type default (apOrg).
            sqlCmd.Append("SELECT a.CustomerNumber, A.Acno, A.CurrencyCode, ")
            ' Oracle has no TOP, so each subquery takes the first matching row with rownum <= 1.
            ' SQL Server uses TOP 1 ordered by CellNo and ProviderID, so the lowest cell number is
            ' chosen when a customer has several.
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlCmd.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sqlCmd.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                                          " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The left join keeps the account when it has no account-level row for this alert,
            ' leaving AcNo1, IsLive1 and EmailAlert1 null. Status 9 is excluded and only accounts
            ' with Authorised = 0 qualify.
            sqlCmd.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode,  aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                                 " FROM Customer cu,Accounts A  Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.ScheduleInstructionnotExecuted & ",AcTypeAlertParameters apOrg " & _
                                 " WHERE a.customernumber=cu.code and " & GetIsNullForSQL() & _
                                 "(A.Status,0) <> 9 and A.Authorised=0 " & _
                                 " and A.AcNo=" & pAcNo &
                                 "  and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & AlertType.ScheduleInstructionnotExecuted)

            ' pAcNo identifies a single account, so only the first row is used below.
            TmpDT = OpenDataTable(sqlCmd.ToString, "", True)
            If TmpDT.Rows.Count = 0 Then
                Exit Sub
            End If

            ' This creates the blank alert table with the alert store's schema, so new rows match
            ' what InsertUpdateRecord expects.
            dAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            tblAlerts = dAlerts.GetRecord(-1, Nothing, Nothing)
            ' With no account-level row, the account-type defaults take over. For example, a null
            ' AcNo1 with IsLive2 = 1 makes the alert live.
            If TmpDT.Rows(0).IsNull("AcNo1") Then
                TmpDT.Rows(0)("IsLive1") = TmpDT.Rows(0)("IsLive2")
            End If

            If TmpDT.Rows(0).IsNull("AcNo1") Then
                TmpDT.Rows(0)("EmailAlert1") = TmpDT.Rows(0)("EmailAlert2")
            End If
            ' A non-live alert ends here before anything is written, so LastExecutedUpto is left
            ' unchanged.
            If Val(TmpDT.Rows(0)("isLive1").ToString) = 0 Then
                Exit Sub
            End If
            If mBankNature = 19 Then 'Bank specific code to provide alerts by default
                TmpDT.Rows(0)("EmailAllowed") = 1
                TmpDT.Rows(0)("EmailAlert1") = 1
            End If
            ' E-mail is turned off when the customer forbids it or the address is blank or just
            ' "@".
            If Val(TmpDT.Rows(0)("EmailAllowed").ToString) = 0 Or ((TmpDT.Rows(0)("EmailID").ToString.Trim.Length = 0) Or TmpDT.Rows(0)("EmailID").ToString.Trim = "@") Then
                TmpDT.Rows(0)("EmailAlert1") = 0
            End If

            ' Val yields 0 for a blank or non-numeric cell number, so SMS is turned off unless
            ' both a number and a provider exist.
            If Val(TmpDT.Rows(0)("CellNo").ToString) = 0 OrElse Val(TmpDT.Rows(0)("ProviderId").ToString) = 0 Then
                TmpDT.Rows(0)("wapallowed") = 0
            End If

            ' Unless at least one channel survived the checks above, the method exits.
            If ((Val(TmpDT.Rows(0)("wapallowed").ToString)) <> 1) And ((Val(TmpDT.Rows(0)("EmailAlert1").ToString)) <> YesNoEnum.Yes) Then
                Exit Sub
            End If

            aRow = tblAlerts.NewRow()
            aRow("CustomerNumber") = TmpDT.Rows(0)("CustomerNumber")
            aRow("AcNo") = TmpDT.Rows(0)("AcNo")
            aRow("MobileNumber") = TmpDT.Rows(0)("CellNo")

            ' Template placeholders are filled from these pairs. ShortAcNo is the last six
            ' characters, so account 1002003004005 becomes "004005".
            Dim m_nvcReplaceStrings As New Specialized.NameValueCollection
            m_nvcReplaceStrings.Add("AcNo", TmpDT.Rows(0)("Acno").ToString)
            m_nvcReplaceStrings.Add("ShortAcNo", Right(TmpDT.Rows(0)("Acno").ToString, 6))
            m_nvcReplaceStrings.Add("SICode", pSICode)
            m_nvcReplaceStrings.Add("Reason", pReason)
            ' The trailing & "" turns a Nothing result into an empty string, so the blank check
            ' below can fall back to a fixed English message.
            aRow("Message") = GetPushSMSString(AlertType.ScheduleInstructionnotExecuted, m_nvcReplaceStrings, CShort(Val(TmpDT.Rows(0)("LangCode").ToString))) & ""
            m_nvcReplaceStrings.Clear()
            m_nvcReplaceStrings = Nothing
            If aRow("Message").ToString.Trim = "" Then
                aRow("Message") = "SI Not Executed For A/c " & TmpDT.Rows(0)("Acno") & " SI Code " & pSICode & " Reason " & pReason
            End If

            ' MobileAlert follows wapallowed, which was already forced to 0 when no cell number or
            ' provider exists.
            If Val(TmpDT.Rows(0)("wapallowed").ToString) = 1 Then
                aRow("MobileAlert") = YesNoEnum.Yes
            Else
                aRow("MobileAlert") = YesNoEnum.No
            End If
            aRow("Priority") = 1
            aRow("ProviderID") = TmpDT.Rows(0)("ProviderId")
            aRow("EntryDate") = dWorkingDate
            aRow("NodeID") = pNode
            aRow("UserID") = pOpr
            aRow("AlertType") = AlertType.ScheduleInstructionnotExecuted

            ' EmailSubject is set only when e-mail stays enabled; otherwise only the No flag is
            ' stored.
            If Val(TmpDT.Rows(0)("EmailAlert1").ToString) = 1 Then
                aRow("Email") = TmpDT.Rows(0)("EmailID")
                aRow("EmailAlert") = YesNoEnum.Yes
                aRow("EmailSubject") = "SI Not Executed " & TmpDT.Rows(0)("AcNo") & " " & mvarBankShortName
            Else
                aRow("EmailAlert") = YesNoEnum.No
            End If
            tblAlerts.Rows.Add(aRow)

            ' The parameters row for this account's type and currency gets LastExecutedUpto set to
            ' the working date.
            drActions = adtSIAlerts.Select("AcType=" & gAccountType(TmpDT.Rows(0)("AcNo")) & " and CurrencyCode='" & TmpDT.Rows(0)("CurrencyCode") & "' ")
            drActions(0)("LastExecutedUpto") = dWorkingDate
            ' The alert rows and the parameter update are saved with the same connection choice,
            ' so in snapshot mode both share one transaction object.
            If tblAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    dAlerts.InsertUpdateRecordBYSS(tblAlerts, cnSP, BeginTrnObject)
                    UpdateDataTable(adtSIAlerts, True, cnSP, BeginTrnObject)
                Else
                    dAlerts.InsertUpdateRecord(tblAlerts)
                    UpdateDataTable(adtSIAlerts, True)
                End If
            End If
        Catch ex As Exception

        Finally
            ' The tables are emptied and released whether the method finished, exited early or
            ' caught an error.
            If Not TmpDT Is Nothing Then
                TmpDT.Rows.Clear()
                TmpDT.Clear()
                TmpDT.Dispose()
                TmpDT = Nothing
            End If

            If Not tblAlerts Is Nothing Then
                tblAlerts.Rows.Clear()
                tblAlerts.Clear()
                tblAlerts.Dispose()
                tblAlerts = Nothing
            End If
            dAlerts = Nothing
            aRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Queues one alert per letter of credit whose expiry date falls inside the configured due
    ''' window and after the last run. It then advances LastExecutedUpto to the window end, so the
    ''' same letters are not alerted again. Unlike the method above, errors are rethrown after
    ''' cleanup.
    ''' </summary>
    Public Sub GenerateLCExpiryAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim sqlCmd As New StringBuilder
        Dim aRow As DataRow
        Dim adtLCAlerts As DataTable
        Dim tblAlerts As DataTable = Nothing
        Dim TmpDT As DataTable = Nothing
        Dim dAlerts As dAlerts = Nothing
        Dim drActions() As DataRow
        Dim tmpTable As String = ""
        Dim I As Integer
        Try
            ' A result with no rows means no account type has this alert configured, so nothing is
            ' done.
            adtLCAlerts = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.LetterofCreditexpirydate, "AcTypeAlertParameters", True)
            If adtLCAlerts.Rows.Count = 0 Then Exit Sub

            ' The work table name adds a timestamp to hundredths of a second, then the node and
            ' operator. For example, node 3 and operator 15 append "315". On SQL Server the "#"
            ' prefix makes it a session-local temporary table.
            If DBType = DataBaseTypeEnum.SQLServer Then
                tmpTable = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tmpTable = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            ' The query below joins this table as ap and reads AcType, CurrencyCode, AlertCode,
            ' FromDueDate and ToDueDate from it.
            CreateTemporaryTable(tmpTable, AlertType.LetterofCreditexpirydate)

            ' Each result row pairs a letter of credit with its account, contact details, the
            ' account-level override, the type default, and the due window from the work table.
            sqlCmd.Append("SELECT a.CustomerNumber, A.Acno, L.LCExpiryDate, L.LCNo, L.Amount, A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlCmd.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sqlCmd.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                                          " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' Letters of credit must be authorised, not status 9, not retire-authorised and have a
            ' positive amount. The expiry must lie after apOrg.LastExecutedUpto, or there must be
            ' no earlier run, and within FromDueDate to ToDueDate inclusive.
            sqlCmd.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                          " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                          " FROM LCMaster L,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & _
                          AlertType.LetterofCreditexpirydate & "," & tmpTable & " ap,AcTypeAlertParameters apOrg " & _
                          " WHERE a.customernumber=cu.code and L.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                          " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode" & _
                          " and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                          " and L.Authorised=1 and " & GetIsNullForSQL() & "(L.Status,0)<>9 And " & GetIsNullForSQL() & "(RetireAuthorised,0)=0 And " & GetIsNullForSQL() & "(L.Amount,0) > 0 " & _
                          " and (apOrg.LastExecutedUpto is null or L.LCExpiryDate > apOrg.LastExecutedUpto) " & _
                          " and L.LCExpiryDate between ap.FromDueDate and ap.ToDueDate ")

            TmpDT = OpenDataTable(sqlCmd.ToString, "", True)
            If TmpDT.Rows.Count = 0 Then
                Exit Sub
            End If
            ' The alert table is built only once at least one letter of credit matched.
            dAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            tblAlerts = dAlerts.GetRecord(-1, Nothing, Nothing)

            ' Each row repeats the single-account checks, with Continue For instead of Exit Sub,
            ' so one ineligible letter does not stop the others.
            For I = 0 To TmpDT.Rows.Count - 1
                If TmpDT.Rows(I).IsNull("AcNo1") Then
                    TmpDT.Rows(I)("IsLive1") = TmpDT.Rows(I)("IsLive2")
                End If

                If TmpDT.Rows(I).IsNull("AcNo1") Then
                    TmpDT.Rows(I)("EmailAlert1") = TmpDT.Rows(I)("EmailAlert2")
                End If
                If Val(TmpDT.Rows(I)("isLive1").ToString) = 0 Then
                    Continue For
                End If
                If mBankNature = 19 Then 'Bank specific code to provide alerts by default
                    TmpDT.Rows(I)("EmailAllowed") = 1
                    TmpDT.Rows(I)("EmailAlert1") = 1
                End If
                If Val(TmpDT.Rows(I)("EmailAllowed").ToString) = 0 Or ((TmpDT.Rows(I)("EmailID").ToString.Trim.Length = 0) Or TmpDT.Rows(I)("EmailID").ToString.Trim = "@") Then
                    TmpDT.Rows(I)("EmailAlert1") = 0
                End If

                If Val(TmpDT.Rows(I)("CellNo").ToString) = 0 OrElse Val(TmpDT.Rows(I)("ProviderId").ToString) = 0 Then
                    TmpDT.Rows(I)("wapallowed") = 0
                End If

                If ((Val(TmpDT.Rows(I)("wapallowed").ToString)) <> 1) And ((Val(TmpDT.Rows(I)("EmailAlert1").ToString)) <> YesNoEnum.Yes) Then
                    Continue For
                End If

                aRow = tblAlerts.NewRow()
                aRow("CustomerNumber") = TmpDT.Rows(I)("CustomerNumber")
                aRow("AcNo") = TmpDT.Rows(I)("AcNo")
                aRow("MobileNumber") = TmpDT.Rows(I)("CellNo")

                Dim m_nvcReplaceStrings As New Specialized.NameValueCollection
                m_nvcReplaceStrings.Add("CurrencyCode", TmpDT.Rows(I)("CurrencyCode").ToString)
                ' The amount is formatted to two decimals, for example 1500.5 becomes "1500.50".
                ' Val of a null amount with "" appended gives "0.00".
                m_nvcReplaceStrings.Add("Amount", Val(TmpDT.Rows(I)("Amount") & "").ToString("0.00"))
                m_nvcReplaceStrings.Add("AcNo", TmpDT.Rows(I)("Acno").ToString)
                m_nvcReplaceStrings.Add("ShortAcNo", Right(TmpDT.Rows(I)("Acno").ToString, 6))
                m_nvcReplaceStrings.Add("LCNo", TmpDT.Rows(I)("LCNo").ToString)
                ' The expiry date uses usCulture, so month abbreviations come out in English
                ' whatever the server locale.
                m_nvcReplaceStrings.Add("LCExpiryDate", CDate(TmpDT.Rows(I)("LCExpiryDate")).ToString("dd/MMM/yyyy", usCulture))
                aRow("Message") = GetPushSMSString(AlertType.LetterofCreditexpirydate, m_nvcReplaceStrings, CShort(Val(TmpDT.Rows(I)("LangCode").ToString))) & ""
                m_nvcReplaceStrings.Clear()
                m_nvcReplaceStrings = Nothing
                ' When no template text is returned for the language, a fixed English message with
                ' the same values is used.
                If aRow("Message").ToString.Trim = "" Then
                    aRow("Message") = "Your Letter Of Credit of " & TmpDT.Rows(I)("CurrencyCode") & _
                                      " " & Val(TmpDT.Rows(I)("Amount") & "").ToString("0.00") & " for A/c " & _
                                      TmpDT.Rows(I)("Acno") & " (LC No " & TmpDT.Rows(I)("LCNo") & ")" & _
                                      " will expire on " & CDate(TmpDT.Rows(I)("LCExpiryDate")).ToString("dd/MMM/yyyy", usCulture)
                End If

                If Val(TmpDT.Rows(I)("wapallowed").ToString) = 1 Then
                    aRow("MobileAlert") = YesNoEnum.Yes
                Else
                    aRow("MobileAlert") = YesNoEnum.No
                End If
                aRow("Priority") = 1
                aRow("ProviderID") = TmpDT.Rows(I)("ProviderId")
                aRow("EntryDate") = dWorkingDate
                aRow("NodeID") = pNode
                aRow("UserID") = pOpr
                aRow("AlertType") = AlertType.LetterofCreditexpirydate

                If Val(TmpDT.Rows(I)("EmailAlert1").ToString) = 1 Then
                    aRow("Email") = TmpDT.Rows(I)("EmailID")
                    aRow("EmailAlert") = YesNoEnum.Yes
                    aRow("EmailSubject") = "Letter Of Credit Expiry Due " & TmpDT.Rows(I)("AcNo") & " " & mvarBankShortName
                Else
                    aRow("EmailAlert") = YesNoEnum.No
                End If
                tblAlerts.Rows.Add(aRow)

                ' LastExecutedUpto becomes this row's ToDueDate, not the working date. On the next
                ' run, only letters expiring after that window end qualify. Letters of the same
                ' type and currency write to the same parameters row.
                drActions = adtLCAlerts.Select("AcType=" & gAccountType(TmpDT.Rows(I)("AcNo")) & " and CurrencyCode='" & TmpDT.Rows(I)("CurrencyCode") & "' ")
                drActions(0)("LastExecutedUpto") = TmpDT.Rows(I)("ToDueDate")
            Next
            ' Nothing is saved when every row was skipped, so LastExecutedUpto stays as it was.
            If tblAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    dAlerts.InsertUpdateRecordBYSS(tblAlerts, cnSP, BeginTrnObject)
                    UpdateDataTable(adtLCAlerts, True, cnSP, BeginTrnObject)
                Else
                    dAlerts.InsertUpdateRecord(tblAlerts)
                    UpdateDataTable(adtLCAlerts, True)
                End If
            End If
        Catch ex As Exception
            ' Rethrowing still runs the Finally block, so the work table is cleaned up before the
            ' caller sees the error.
            Throw

        Finally
            ' On SQL Server the "#" table belongs to the session, so the connection is closed
            ' instead of dropping the table by name. On other databases the table is dropped
            ' explicitly.
            If DBType = DataBaseTypeEnum.SQLServer Then
                cnClose()
            Else
                DropTableExist(tmpTable, True)
            End If
            If Not TmpDT Is Nothing Then
                TmpDT.Rows.Clear()
                TmpDT.Clear()
                TmpDT.Dispose()
                TmpDT = Nothing
            End If

            If Not tblAlerts Is Nothing Then
                tblAlerts.Rows.Clear()
                tblAlerts.Clear()
                tblAlerts.Dispose()
                tblAlerts = Nothing
            End If
            dAlerts = Nothing
            aRow = Nothing
        End Try
    End Sub
End Class
