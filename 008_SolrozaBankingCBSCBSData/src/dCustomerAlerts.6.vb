' Sends due-date reminders for standing instructions and for locker rent, one method per alert
' type, with the same flow in both. Each method loads the account-type alert settings for its
' alert code and fills a temporary due-window table. It then runs one query that joins accounts,
' customers, per-account overrides, type defaults and that window. Surviving rows are checked for
' a live alert and a usable SMS or email channel, given a templated or fallback message, and
' collected in a dAlerts table. The matching settings rows get LastExecutedUpto moved forward, and
' both tables are saved together, on the snapshot connection and transaction when
' blnIsFromSnapshot is set.
Imports System.Text, System.IO
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' Queues a reminder for each standing instruction whose next maturity date falls inside the
    ''' due-date window for its account type and currency and after the last recorded run. Then it
    ''' moves LastExecutedUpto forward so the same instructions are not picked up again. Any
    ''' exception is passed back to the caller once the cleanup has run.
    ''' </summary>
    Public Sub GenerateNextSIDueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim sbAlertsQuery As New Text.StringBuilder
        Dim drNew As DataRow
        Dim dtAlertMaster As DataTable = Nothing
        Dim dtAlerts As DataTable = Nothing
        Dim arrDR() As DataRow
        Dim objAlerts As dAlerts
        Dim TmpAlertsTable As String = ""
        Try
            ' Returning here when no account type has this alert set up still runs the Finally
            ' block.
            Dim dtAlertParameters As DataTable = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.NextSIDue, "AcTypeAlertParameters", True)
            If dtAlertParameters.Rows.Count = 0 Then
                Exit Sub
            End If
            If DBType = 1 Then
                ' The name joins a timestamp to hundredths of a second, the node and the operator,
                ' so runs from different nodes or operators at the same moment get different
                ' tables. The '#' form is not dropped in Finally; closing the connection is relied
                ' on instead.
                TmpAlertsTable = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                TmpAlertsTable = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If

            ' The query reads AcType, CurrencyCode, AlertCode, FromDueDate and ToDueDate from this
            ' table as alias ap, so it must exist and be filled before the query text is executed.
            CreateTemporaryTable(TmpAlertsTable, 35)

            sbAlertsQuery.Append("SELECT a.CustomerNumber, A.Acno, S.Code, S.Amount, s.NextMaturityDate, A.CurrencyCode, ")
            If DBType = 2 Then
                ' Each correlated subquery returns one registered mobile number with a positive
                ' provider id, or null when the customer has none, which later turns SMS off for
                ' that row.
                sbAlertsQuery.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                                    "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                ' Both subqueries use the same ORDER BY, so the Top 1 number and the Top 1
                ' provider id are taken from the same first row.
                sbAlertsQuery.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                                     " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The left joins to the credit account and deposit let instructions with no credit
            ' target through, since a null status becomes 0, while excluding those whose credit
            ' side has status 9. The aap columns are null when the account has no override of its
            ' own, and apOrg carries the type-level defaults. MAX(LangCode) reduces several
            ' language rows to one.
            sbAlertsQuery.Append(",ap.ToDueDate," & _
                                 "cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                                 " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                                 " FROM StandingInstruction S left outer join Accounts CrAc on s.CreditAcno=crac.acno " & _
                                  " left outer join Depositmaster CrDep on s.CreditAcno=CrDep.acno and s.DepositNumber=CrDep.Depositnumber " & _
                                  " ,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.NextSIDue & "," & TmpAlertsTable & " ap,AcTypeAlertParameters apOrg " & _
                                  " WHERE a.customernumber=cu.code and S.DebitAcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                                  " and " & GetIsNullForSQL() & "(CrAc.Status,0)<>9 and " & GetIsNullForSQL() & "(CrDep.Status,0)<>9 " & _
                                  " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                                  " and " & GetIsNullForSQL() & "(S.Indicator,0) <> 9 And " & GetIsNullForSQL() & "(S.Amount,0) > 0 " & _
                                  " and (apOrg.LastExecutedUpto is null or s.NextMaturityDate > apOrg.LastExecutedUpto) " & _
                                  " and s.NextMaturityDate between ap.FromDueDate and ap.ToDueDate ")

            dtAlertMaster = OpenDataTable(sbAlertsQuery.ToString, "", True)
            If dtAlertMaster.Rows.Count = 0 Then
                Exit Sub
            End If

            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            dtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            Dim j As Integer, nvcParameters As Specialized.NameValueCollection
            For j = 0 To dtAlertMaster.Rows.Count - 1
                ' Without an account-level override row, the type defaults decide. For example,
                ' with no aap row and apOrg IsLive 1, EmailAlert 0, the row becomes IsLive1 1 and
                ' EmailAlert1 0.
                If dtAlertMaster.Rows(j).IsNull("AcNo1") Then dtAlertMaster.Rows(j).Item("IsLive1") = dtAlertMaster.Rows(j).Item("IsLive2")
                If dtAlertMaster.Rows(j).IsNull("AcNo1") Then dtAlertMaster.Rows(j).Item("EmailAlert1") = dtAlertMaster.Rows(j).Item("EmailAlert2")
                ' Val of an empty or null value is 0, so a row with no live flag at either level
                ' is skipped.
                If Val(dtAlertMaster.Rows(j)("isLive1").ToString) = 0 Then Continue For
                ' When mBankNature is 19, email is switched on for every row, but the next check
                ' can still switch it off for a blank address.
                If mBankNature = 19 Then
                    dtAlertMaster.Rows(j)("EmailAllowed") = 1
                    dtAlertMaster.Rows(j)("EmailAlert1") = 1
                End If
                ' An address that is empty or only "@" counts as missing, whatever the flags say.
                If Val(dtAlertMaster.Rows(j)("EmailAllowed").ToString) = 0 Or (dtAlertMaster.Rows(j)("EmailID").ToString.Trim.Length = 0 Or dtAlertMaster.Rows(j)("EmailID").ToString.Trim = "@") Then dtAlertMaster.Rows(j)("EmailAlert1") = 0
                ' SMS needs both a number and a provider. A null CellNo becomes "" and Val gives
                ' 0, which clears wapallowed.
                If Val(dtAlertMaster.Rows(j)("CellNo").ToString) = 0 OrElse Val(dtAlertMaster.Rows(j)("ProviderId").ToString) = 0 Then dtAlertMaster.Rows(j)("wapallowed") = 0

                ' A row goes on only if at least one channel, SMS or email, is still enabled.
                If Val(dtAlertMaster.Rows(j)("wapallowed").ToString) <> 1 And Val(dtAlertMaster.Rows(j)("EmailAlert1").ToString) <> 1 Then Continue For

                drNew = dtAlerts.NewRow
                drNew("CustomerNumber") = dtAlertMaster.Rows(j)("CustomerNumber")
                drNew("AcNo") = dtAlertMaster.Rows(j)("AcNo")
                drNew("MobileNumber") = dtAlertMaster.Rows(j)("CellNo")

                nvcParameters = New Specialized.NameValueCollection
                nvcParameters.Add("CurrencyCode", dtAlertMaster.Rows(j)("CurrencyCode").ToString)
                ' Amounts are always written with two decimals. For example, 1500 becomes
                ' "1500.00".
                nvcParameters.Add("Amount", Val(dtAlertMaster.Rows(j)("Amount") & "").ToString("0.00"))
                nvcParameters.Add("Code", dtAlertMaster.Rows(j)("Code").ToString)
                nvcParameters.Add("AcNo", dtAlertMaster.Rows(j)("Acno").ToString)
                ' Right keeps the last six characters, so "001234567890" gives "567890". A shorter
                ' number is kept whole.
                nvcParameters.Add("ShortAcNo", Right(dtAlertMaster.Rows(j)("Acno").ToString, 6))
                ' The month abbreviation comes from usCulture, so the text does not change with
                ' the thread culture.
                nvcParameters.Add("NextMaturityDate", CDate(dtAlertMaster.Rows(j)("NextMaturityDate")).ToString("dd/MMM/yyyy", usCulture))
                ' A null LangCode becomes language 0. Appending "" turns a Nothing result into an
                ' empty string, so the Trim test below cannot fail on it.
                drNew("Message") = GetPushSMSString(AlertType.NextSIDue, nvcParameters, CShort(Val(dtAlertMaster.Rows(j)("LangCode").ToString))) + ""
                nvcParameters.Clear()
                nvcParameters = Nothing
                If drNew("Message").ToString.Trim = "" Then
                    ' This English fallback is used whenever no template yields text for this
                    ' alert type and language.
                    drNew("Message") = "SI Execution of " & dtAlertMaster.Rows(j)("CurrencyCode") & " " & Val(dtAlertMaster.Rows(j)("Amount") & "").ToString("0.00") & " SI No " & dtAlertMaster.Rows(j)("Code") & " for A/c " & dtAlertMaster.Rows(j)("Acno") & " will be due on " & CDate(dtAlertMaster.Rows(j)("NextMaturityDate")).ToString("dd/MMM/yyyy", usCulture)
                End If
                If Val(dtAlertMaster.Rows(j)("wapallowed").ToString) = 1 Then drNew("MobileAlert") = 1 Else drNew("MobileAlert") = 0
                drNew("Priority") = 1
                drNew("ProviderID") = dtAlertMaster.Rows(j)("ProviderId")
                ' EntryDate is the bank working date, not the system clock.
                drNew("EntryDate") = Me.dWorkingDate
                drNew("NodeID") = pNode
                drNew("UserID") = pOpr
                drNew("AlertType") = AlertType.NextSIDue
                If Val(dtAlertMaster.Rows(j)("EmailAlert1").ToString) = 1 Then
                    drNew("Email") = dtAlertMaster.Rows(j)("EmailID")
                    drNew("EmailAlert") = 1
                    drNew("EmailSubject") = "Standing Instruction Due " & dtAlertMaster.Rows(j)("AcNo") & " " & mvarBankShortName
                Else
                    drNew("EmailAlert") = 0
                End If

                dtAlerts.Rows.Add(drNew)
                'update process
                arrDR = dtAlertParameters.Select("AcType=" & Me.gAccountType(CDbl(dtAlertMaster.Rows(j)("AcNo"))) & " and CurrencyCode='" & dtAlertMaster.Rows(j)("CurrencyCode") & "' ")
                ' These changes stay in memory until the save below. Rows that produced no alert
                ' leave LastExecutedUpto where it was.
                arrDR(0).Item("LastExecutedUpto") = dtAlertMaster.Rows(j)("ToDueDate")

            Next
            ' When no alert was built, neither table is saved, so LastExecutedUpto does not move
            ' on that run.
            If dtAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    ' Passing cnSP and BeginTrnObject makes the alert insert and the settings
                    ' update part of the caller's snapshot transaction.
                    objAlerts.InsertUpdateRecordBYSS(dtAlerts, Me.cnSP, Me.BeginTrnObject)
                    Me.UpdateDataTable(dtAlertParameters, True, Me.cnSP, Me.BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(dtAlerts)
                    Me.UpdateDataTable(dtAlertParameters, True)
                End If
            End If

        Catch ex As Exception
            ' A bare Throw passes the original exception and stack trace to the caller after
            ' Finally has run.
            Throw
        Finally
            ' Mirrors the naming choice: the '#' table goes away with the closed connection, and
            ' the plain table is dropped by name.
            If DBType = 1 Then
                Me.cnClose()
            Else
                DropTableExist(TmpAlertsTable, True)
            End If
            ' Both tables are emptied and disposed here on every path, including the early
            ' returns.
            If dtAlertMaster IsNot Nothing Then dtAlertMaster.Rows.Clear() : dtAlertMaster.Clear() : dtAlertMaster.Dispose() : dtAlertMaster = Nothing
            If dtAlerts IsNot Nothing Then dtAlerts.Rows.Clear() : dtAlerts.Clear() : dtAlerts.Dispose() : dtAlerts = Nothing
            objAlerts = Nothing
            drNew = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Queues rent-due reminders for active lockers whose due date falls in the type and currency
    ''' window and after LastExecutedUpto, following the same flow as the standing-instruction
    ''' method. Exceptions are rethrown after cleanup.
    ''' </summary>
    Public Sub GenerateLockerRentDueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim sbAlertsQuery As New Text.StringBuilder
        Dim drNew As DataRow
        Dim dtAlertMaster As DataTable = Nothing
        Dim dtAlerts As DataTable = Nothing
        Dim arrDR() As DataRow
        Dim objAlerts As dAlerts
        Dim TmpAlertsTable As String = ""
        Try
            Dim dtAlertParameters As DataTable = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.LockerRentDue, "AcTypeAlertParameters", True)
            If dtAlertParameters.Rows.Count = 0 Then
                Exit Sub
            End If
            If DBType = 1 Then
                ' Timestamp, node and operator keep parallel runs from sharing one temporary table
                ' name.
                TmpAlertsTable = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                TmpAlertsTable = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If

            ' The query below joins this table as ap for its due-date window.
            CreateTemporaryTable(TmpAlertsTable, 17)

            sbAlertsQuery.Append("SELECT a.CustomerNumber, A.Acno, L.LockerRent, L.LockerType, L.LockerNumber, L.DueDate, A.CurrencyCode, ")
            If DBType = 2 Then
                ' Picks one mobile number and provider per customer. A customer without either
                ' gets null values and no SMS.
                sbAlertsQuery.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                                    "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sbAlertsQuery.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                                     " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' Only lockers with Status 1 and a positive rent are considered, and the account
            ' itself must not have status 9. There is no credit-account join here, unlike the
            ' standing-instruction query.
            sbAlertsQuery.Append(",ap.ToDueDate," & _
                                 "cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode,  " & _
                                 " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                                 " FROM LockerAccount L,Customer cu, Accounts A " & _
                                  " Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.LockerRentDue & "," & TmpAlertsTable & " ap,AcTypeAlertParameters apOrg " & _
                                  " WHERE a.customernumber=cu.code and L.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                                  " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                                  " and L.Status=1 And " & GetIsNullForSQL() & "(L.LockerRent,0) > 0 " & _
                                  " and (apOrg.LastExecutedUpto is null or L.DueDate > apOrg.LastExecutedUpto) " & _
                                  " and L.DueDate between ap.FromDueDate and ap.ToDueDate ")

            dtAlertMaster = OpenDataTable(sbAlertsQuery.ToString, "", True)
            If dtAlertMaster.Rows.Count = 0 Then
                Exit Sub
            End If

            objAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable)
            dtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            Dim j As Integer, nvcParameters As Specialized.NameValueCollection

            For j = 0 To dtAlertMaster.Rows.Count - 1
                ' Per-account settings override the type defaults only when an aap row exists for
                ' the account.
                If dtAlertMaster.Rows(j).IsNull("AcNo1") Then dtAlertMaster.Rows(j).Item("IsLive1") = dtAlertMaster.Rows(j).Item("IsLive2")
                If dtAlertMaster.Rows(j).IsNull("AcNo1") Then dtAlertMaster.Rows(j).Item("EmailAlert1") = dtAlertMaster.Rows(j).Item("EmailAlert2")
                If Val(dtAlertMaster.Rows(j)("isLive1").ToString) = 0 Then Continue For
                If mBankNature = 19 Then
                    dtAlertMaster.Rows(j)("EmailAllowed") = 1
                    dtAlertMaster.Rows(j)("EmailAlert1") = 1
                End If
                ' Email is dropped when not allowed or when the address is blank or just "@".
                If Val(dtAlertMaster.Rows(j)("EmailAllowed").ToString) = 0 Or (dtAlertMaster.Rows(j)("EmailID").ToString.Trim.Length = 0 Or dtAlertMaster.Rows(j)("EmailID").ToString.Trim = "@") Then dtAlertMaster.Rows(j)("EmailAlert1") = 0
                ' SMS is dropped when the number or provider id evaluates to 0.
                If Val(dtAlertMaster.Rows(j)("CellNo").ToString) = 0 OrElse Val(dtAlertMaster.Rows(j)("ProviderId").ToString) = 0 Then dtAlertMaster.Rows(j)("wapallowed") = 0

                ' Rows with neither channel left produce no alert.
                If Val(dtAlertMaster.Rows(j)("wapallowed").ToString) <> 1 And Val(dtAlertMaster.Rows(j)("EmailAlert1").ToString) <> 1 Then Continue For

                drNew = dtAlerts.NewRow
                drNew("CustomerNumber") = dtAlertMaster.Rows(j)("CustomerNumber")
                drNew("AcNo") = dtAlertMaster.Rows(j)("AcNo")
                drNew("MobileNumber") = dtAlertMaster.Rows(j)("CellNo")

                nvcParameters = New Specialized.NameValueCollection
                nvcParameters.Add("CurrencyCode", dtAlertMaster.Rows(j)("CurrencyCode").ToString)
                ' The rent is formatted to two decimals. Null becomes "0.00", though the query
                ' already excludes non-positive rent.
                nvcParameters.Add("LockerRent", Val(dtAlertMaster.Rows(j)("LockerRent") & "").ToString("0.00"))
                nvcParameters.Add("AcNo", dtAlertMaster.Rows(j)("Acno").ToString)
                nvcParameters.Add("ShortAcNo", Right(dtAlertMaster.Rows(j)("Acno").ToString, 6))
                nvcParameters.Add("LockerType", dtAlertMaster.Rows(j)("LockerType").ToString)
                nvcParameters.Add("LockerNumber", dtAlertMaster.Rows(j)("LockerNumber").ToString)
                nvcParameters.Add("DueDate", CDate(dtAlertMaster.Rows(j)("DueDate")).ToString("dd/MMM/yyyy", usCulture))
                ' The template gets LockerType, LockerNumber and DueDate in addition to the
                ' currency and account values.
                drNew("Message") = GetPushSMSString(AlertType.LockerRentDue, nvcParameters, CShort(Val(dtAlertMaster.Rows(j)("LangCode").ToString))) + ""
                nvcParameters.Clear()
                nvcParameters = Nothing

                If drNew("Message").ToString.Trim = "" Then
                    ' The fallback text shows the locker as type/number, for example "(Locker no
                    ' 2/45)".
                    drNew("Message") = "Locker Rent of " & dtAlertMaster.Rows(j)("CurrencyCode") & " " & Val(dtAlertMaster.Rows(j)("LockerRent") & "").ToString("0.00") & " for A/c " & dtAlertMaster.Rows(j)("Acno") & " (Locker no " & dtAlertMaster.Rows(j)("LockerType") & "/" & dtAlertMaster.Rows(j)("LockerNumber") & ")" & " will be due on " & CDate(dtAlertMaster.Rows(j)("DueDate")).ToString("dd/MMM/yyyy", usCulture)
                End If
                If Val(dtAlertMaster.Rows(j)("wapallowed").ToString) = 1 Then drNew("MobileAlert") = 1 Else drNew("MobileAlert") = 0
                drNew("Priority") = 1
                drNew("ProviderID") = dtAlertMaster.Rows(j)("ProviderId")
                drNew("EntryDate") = Me.dWorkingDate
                drNew("NodeID") = pNode
                drNew("UserID") = pOpr
                drNew("AlertType") = AlertType.LockerRentDue
                If Val(dtAlertMaster.Rows(j)("EmailAlert1").ToString) = 1 Then
                    drNew("Email") = dtAlertMaster.Rows(j)("EmailID")
                    drNew("EmailAlert") = 1
                    drNew("EmailSubject") = "Locker Rent Due " & dtAlertMaster.Rows(j)("AcNo") & " " & mvarBankShortName
                Else
                    drNew("EmailAlert") = 0
                End If

                dtAlerts.Rows.Add(drNew)
                'update process
                arrDR = dtAlertParameters.Select("AcType=" & Me.gAccountType(CDbl(dtAlertMaster.Rows(j)("AcNo"))) & " and CurrencyCode='" & dtAlertMaster.Rows(j)("CurrencyCode") & "' ")
                ' The settings row for the account's type and currency gets this window's
                ' ToDueDate, so the next run skips dates already covered.
                arrDR(0).Item("LastExecutedUpto") = dtAlertMaster.Rows(j)("ToDueDate")

            Next

            ' Nothing is saved when every row was filtered out.
            If dtAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    ' Alerts are written before the settings, both on the snapshot connection and
                    ' transaction.
                    objAlerts.InsertUpdateRecordBYSS(dtAlerts, Me.cnSP, Me.BeginTrnObject)
                    Me.UpdateDataTable(dtAlertParameters, True, Me.cnSP, Me.BeginTrnObject)
                Else
                    objAlerts.InsertUpdateRecord(dtAlerts)
                    Me.UpdateDataTable(dtAlertParameters, True)
                End If
            End If

        Catch ex As Exception
            Throw
        Finally
            ' The '#' table is cleared by closing the connection, and the other form is dropped
            ' explicitly.
            If DBType = 1 Then
                Me.cnClose()
            Else
                DropTableExist(TmpAlertsTable, True)
            End If
            ' The result tables are released whether the method finished, returned early or threw.
            If dtAlertMaster IsNot Nothing Then dtAlertMaster.Rows.Clear() : dtAlertMaster.Clear() : dtAlertMaster.Dispose() : dtAlertMaster = Nothing
            If dtAlerts IsNot Nothing Then dtAlerts.Rows.Clear() : dtAlerts.Clear() : dtAlerts.Dispose() : dtAlerts = Nothing
            objAlerts = Nothing
            drNew = Nothing
        End Try
    End Sub
End Class
