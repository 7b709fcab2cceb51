' Queues customer alerts for loans whose overdue amount grew and for loans nearing maturity, and
' lists security valuation entries due on a given date. Both alert methods follow the same path.
' They read the account-type alert settings for their alert code and stop if there are none. Next
' they run one joined query that returns each loan with its customer's contact details and its
' account-level and type-level alert flags, and turn each eligible row into an alert row with a
' templated or fallback message. They then stamp LastExecutedUpto on the matching type setting and
' save the alerts and the settings, through cnSP and BeginTrnObject when blnIsFromSnapshot is set.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Collections.Specialized
Imports enumAlertType = Solroza.Banking.CBS.Enums.EnumClass.AlertType

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' Raises an overdue alert only when a loan's current Overdue5 amount is above the overdue
    ''' amount on its latest overduehistory entry before dWorkingDate. For example, history 500 and
    ''' current 650 queues an alert, and 500 against 500 does not. A loan with no earlier history
    ''' row gets a null comparison and is excluded.
    ''' </summary>
    Public Sub GenerateLoanOverdueAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim sAlert As New StringBuilder
        Dim dtLoanMaturity As DataTable
        Dim dt As DataTable = Nothing
        Dim dtParam As DataTable = Nothing
        Dim AR() As DataRow
        Dim j As Integer
        Dim dAlert As dAlerts
        Dim dr As DataRow
        Dim nvc As NameValueCollection
        Try
            ' These setting rows are kept in memory so LastExecutedUpto can be set on them and
            ' written back at the end. With no rows, no account type has this alert configured.
            dtLoanMaturity = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & enumAlertType.LoanOverdue, "AcTypeAlertParameters", True)
            If dtLoanMaturity.Rows.Count = 0 Then Exit Sub

            ' currentbd carries the Overdue5 amount that is later placed in the message.
            sAlert.Append("  SELECT a.CustomerNumber, A.Acno, l.Overdue5  as currentbd, A.CurrencyCode, ")
            ' Oracle has no TOP, so rownum <= 1 keeps each contact subquery to a single row. Its
            ' null check compares against '0', while the SQL Server branch compares against an
            ' empty string.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sAlert.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                ' Both subqueries use the same filter and ORDER BY, so CellNo and ProviderId come
                ' from the same CustCellDetails row.
                sAlert.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The left join on accountalertparameters gives account-level settings, with AcNo1
            ' null when the account has none. apOrg gives the type and currency defaults. The day
            ' table master plus dWorkingDate as yyyyMMdd must hold the account. The date test
            ' against apOrg.LastExecutedUpto keeps a type from alerting twice for the same working
            ' date. LangCode is the highest code among the customer's alert parameter rows.
            sAlert.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                          " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1," & _
                          "apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                          " FROM master" & dWorkingDate.ToString("yyyyMMdd") & " oldAM, AccountMaster AM, Customer cu,loandetails l " & _
                          ", Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & CInt(enumAlertType.LoanOverdue) & "" & _
                          ",AcTypeAlertParameters apOrg " & _
                          " WHERE a.customernumber=cu.code and AM.AcNo=oldAM.AcNo and a.acno =l.acno and A.BaseType=5 and l.overdue5 > 0  and l.overdue5 >" & _
                          " (select overdue from overduehistory where acno =l.acno and trndate  = (select max(trndate) from overduehistory where trndate <'" & GetDateStringForSQL(dWorkingDate, False) & "' and acno =l.acno))  and AM.AcNo = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                          " and A.AcType=apOrg.AcType and a.CurrencyCode=apOrg.CurrencyCode and apOrg.AlertCode=" & CInt(enumAlertType.LoanOverdue) & "" & _
                          " and (apOrg.LastExecutedUpto is null or '" & GetDateStringForSQL(dWorkingDate, False) & "' > apOrg.LastExecutedUpto) ")

            dt = OpenDataTable(sAlert.ToString, "", True)
            If dt.Rows.Count = 0 Then Exit Sub
            ' dtParam comes from dAlerts and supplies the schema for every queued alert row added
            ' below.
            dAlert = New dAlerts(New dBankParameters().IsMobileServerEnable())
            dtParam = dAlert.GetRecord(-1, Nothing, Nothing)
            For j = 0 To dt.Rows.Count - 1
                ' Account-level settings win. When the account has no row of its own, the
                ' type-level IsLive and EmailAlert values are copied into the ...1 columns so
                ' later checks read only those.
                If dt.Rows(j).IsNull("AcNo1") Then dt.Rows(j)("IsLive1") = dt.Rows(j)("IsLive2")
                If dt.Rows(j).IsNull("AcNo1") Then dt.Rows(j)("EmailAlert1") = dt.Rows(j)("EmailAlert2")

                ' Val of an empty string is 0, so a null IsLive counts as switched off.
                If Val(dt.Rows(j)("isLive1").ToString) <> 0 Then

                    ' Email is forced on here, but the next check still clears it when the address
                    ' is blank or only "@".
                    If mBankNature = BankNatureEnum.JuspayPayGate Then
                        dt.Rows(j)("EmailAllowed") = 1
                        dt.Rows(j)("EmailAlert1") = 1
                    End If
                    If Val(dt.Rows(j)("EmailAllowed").ToString) = 0 Or _
                            dt.Rows(j)("EmailID").ToString.Trim.Length = 0 Or dt.Rows(j)("EmailID").ToString.Trim = "@" Then
                        dt.Rows(j)("EmailAlert1") = 0
                    End If
                    ' SMS needs both a numeric cell number and a provider. A null or non-numeric
                    ' value reads as 0 and turns the mobile channel off.
                    If Val(dt.Rows(j)("CellNo").ToString) = 0 OrElse Val(dt.Rows(j)("ProviderId").ToString) = 0 Then
                        dt.Rows(j)("wapallowed") = 0
                    End If
                    ' A row is queued only when at least one channel, SMS or email, is still
                    ' enabled.
                    If Val(dt.Rows(j)("wapallowed").ToString) = 1 Or Val(dt.Rows(j)("EmailAlert1").ToString) = 1 Then
                        dr = dtParam.NewRow
                        dr("CustomerNumber") = dt.Rows(j)("CustomerNumber")
                        dr("AcNo") = dt.Rows(j)("AcNo")

                        dr("MobileNumber") = dt.Rows(j)("CellNo")
                        nvc = New NameValueCollection
                        nvc.Add("AcNo", dt.Rows(j)("Acno").ToString)
                        ' ShortAcNo is the last six characters of the account number, for example
                        ' "1234567890" gives "567890".
                        nvc.Add("ShortAcNo", Right(dt.Rows(j)("Acno").ToString, 6))
                        nvc.Add("CurrencyCode", dt.Rows(j)("CurrencyCode").ToString)
                        ' Appending "" turns DBNull into an empty string, which Val reads as 0.
                        ' The amount is written with two decimals, for example 1500 becomes
                        ' "1500.00".
                        nvc.Add("currentbd", Val(dt.Rows(j)("currentbd") & "").ToString("0.00"))
                        ' The template is picked by alert type and the customer's LangCode.
                        ' Appending "" keeps a Nothing result from failing the trim check below.
                        dr("Message") = GetPushSMSString(enumAlertType.LoanOverdue, nvc, CShort(Val(dt.Rows(j)("LangCode").ToString))) & ""
                        nvc.Clear()
                        nvc = Nothing
                        ' This fallback English text is used only when no template text came back,
                        ' and it shows the absolute overdue amount.
                        If dr("Message").ToString.Trim = "" Then
                            dr("Message") = "Balance in a/c " & dt.Rows(j)("Acno") & " is Over due by " & dt.Rows(j)("CurrencyCode") & " " & Math.Abs(Val(dt.Rows(j)("currentbd") & "")).ToString("0.00")
                        End If

                        If Val(dt.Rows(j)("wapallowed").ToString) = 1 Then
                            dr("MobileAlert") = 1
                        Else
                            dr("MobileAlert") = 0
                        End If

                        dr("Priority") = 1
                        dr("ProviderID") = dt.Rows(j)("ProviderId")
                        dr("EntryDate") = dWorkingDate
                        dr("NodeID") = pNode
                        dr("UserID") = pOpr
                        dr("AlertType") = enumAlertType.LoanOverdue
                        If Val(dt.Rows(j)("EmailAlert1").ToString) = 1 Then
                            dr("Email") = dt.Rows(j)("EmailID")
                            dr("EmailAlert") = 1
                            dr("EmailSubject") = "Balance Over Due " & dt.Rows(j)("AcNo") & " " & mvarBankShortName
                        Else
                            dr("EmailAlert") = 0
                        End If
                        dtParam.Rows.Add(dr)
                        ' Finds the setting row for the account's type (from gAccountType) and
                        ' currency, and marks it as run up to dWorkingDate. Only types that
                        ' produced at least one alert get stamped.
                        AR = dtLoanMaturity.Select("AcType=" & gAccountType(CDbl(dt.Rows(j)("AcNo"))) & " and CurrencyCode='" & dt.Rows(j)("CurrencyCode") & "' ")
                        AR(0)("LastExecutedUpto") = dWorkingDate
                    End If
                End If
            Next
            ' Settings are written back only when alerts were queued. On the snapshot path, both
            ' writes go through cnSP and BeginTrnObject.
            If dtParam.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    Call dAlert.InsertUpdateRecordBYSS(dtParam, cnSP, BeginTrnObject)
                    UpdateDataTable(dtLoanMaturity, True, cnSP, BeginTrnObject)
                Else
                    Call dAlert.InsertUpdateRecord(dtParam)
                    UpdateDataTable(dtLoanMaturity, True)
                End If

            End If
        Catch ex As Exception
            ' Rethrowing keeps the original exception and stack for the caller, while Finally
            ' still releases the tables.
            Throw
        Finally
            ' The tables are cleared and disposed whether the method ends normally, exits early or
            ' throws.
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dtParam Is Nothing Then
                dtParam.Rows.Clear()
                dtParam.Clear()
                dtParam.Dispose()
                dtParam = Nothing
            End If
            dAlert = Nothing
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Queues maturity alerts for loans maturing after two months past the previous working date
    ''' (the day before wokingDate when there is none), up to two months past wokingDate, so dates
    ''' after holidays or a shorter month are not skipped. AddMonths keeps the day of month and
    ''' clamps it to the last day of a shorter target month, so the window can span several dates
    ''' or none; the LastExecutedUpto filter keeps a date from queuing the alert twice.
    ''' </summary>
    Public Sub GenerateLoanMaturityAlerts(ByVal wokingDate As Date, ByVal pNode As Integer, ByVal pOpr As Integer)
        ' Same flow as the overdue method, except that matching loans come from a maturity date
        ' window and the run mark comes from ToDueDate.
        Dim sAlert As New StringBuilder
        Dim dtLoanMaturity As DataTable
        Dim dt As DataTable = Nothing
        Dim dtParam As DataTable = Nothing
        Dim AR() As DataRow
        Dim j As Integer
        Dim dAlert As dAlerts
        Dim dr As DataRow
        Dim nvc As NameValueCollection
        Dim tempAPDueDate As String = ""
        Try
            dtLoanMaturity = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & enumAlertType.LoanMaturity, "AcTypeAlertParameters", True)
            If dtLoanMaturity.Rows.Count = 0 Then Exit Sub

            ' The name joins the current time down to hundredths of a second with the node and
            ' operator, so runs at the same moment from different nodes or operators get separate
            ' tables. The "#" prefix makes it a SQL Server session temporary table, which is why
            ' Finally closes the connection there and drops the table on other databases.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                tempAPDueDate = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tempAPDueDate = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            ' The query joins this table as ap on AcType, CurrencyCode and AlertCode and reads
            ' ToDueDate from it.
            CreateTemporaryTable(tempAPDueDate, enumAlertType.LoanMaturity)


            sAlert.Append("SELECT a.CustomerNumber, A.Acno, L.loanmaturitydate, A.CurrencyCode, ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sAlert.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sAlert.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' A loan qualifies only if its maturity date falls inside the two-month window
            ' described above and is later than its type's LastExecutedUpto, so an already covered
            ' maturity date is not alerted again.
            sAlert.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                              "aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1," & _
                              "apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                              " FROM LoanDetails L,Customer cu, Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & CInt(enumAlertType.LoanMaturity) & "" & _
                              "," & tempAPDueDate & " ap,AcTypeAlertParameters apOrg " & _
                              " Where a.customernumber=cu.code and L.Acno = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0  and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode" & _
                              " and ap.AlertCode=apOrg.AlertCode " & _
                              " and (apOrg.LastExecutedUpto is null or L.loanmaturitydate > apOrg.LastExecutedUpto) " & _
                              " and L.loanmaturitydate >'" & GetDateStringForSQL(If(dPrvWorkingDate < wokingDate, dPrvWorkingDate, wokingDate.AddDays(-1)).AddMonths(2), False) & "'" & _
                              " and L.loanmaturitydate <='" & GetDateStringForSQL(wokingDate.AddMonths(2), False) & "'")
            dt = OpenDataTable(sAlert.ToString, "", True)
            If dt.Rows.Count = 0 Then Exit Sub
            dAlert = New dAlerts(New dBankParameters().IsMobileServerEnable())
            dtParam = dAlert.GetRecord(-1, Nothing, Nothing)
            For j = 0 To dt.Rows.Count - 1
                ' Same fallback from type-level to account-level flags as in the overdue method.
                If dt.Rows(j).IsNull("AcNo1") Then dt.Rows(j)("IsLive1") = dt.Rows(j)("IsLive2")
                If dt.Rows(j).IsNull("AcNo1") Then dt.Rows(j)("EmailAlert1") = dt.Rows(j)("EmailAlert2")

                If Val(dt.Rows(j)("isLive1").ToString) <> 0 Then
                    If mBankNature = BankNatureEnum.JuspayPayGate Then
                        dt.Rows(j)("EmailAllowed") = 1
                        dt.Rows(j)("EmailAlert1") = 1
                    End If
                    If Val(dt.Rows(j)("EmailAllowed").ToString) = 0 Or _
                            dt.Rows(j)("EmailID").ToString.Trim.Length = 0 Or dt.Rows(j)("EmailID").ToString.Trim = "@" Then
                        dt.Rows(j)("EmailAlert1") = 0
                    End If
                    If Val(dt.Rows(j)("CellNo").ToString) = 0 OrElse Val(dt.Rows(j)("ProviderId").ToString) = 0 Then
                        dt.Rows(j)("wapallowed") = 0
                    End If
                    If Val(dt.Rows(j)("wapallowed").ToString) = 1 Or Val(dt.Rows(j)("EmailAlert1").ToString) = 1 Then
                        dr = dtParam.NewRow
                        dr("CustomerNumber") = dt.Rows(j)("CustomerNumber")
                        dr("AcNo") = dt.Rows(j)("AcNo")

                        dr("MobileNumber") = dt.Rows(j)("CellNo")
                        nvc = New NameValueCollection
                        nvc.Add("CurrencyCode", dt.Rows(j)("CurrencyCode").ToString)
                        nvc.Add("AcNo", dt.Rows(j)("Acno").ToString)
                        ' Formatting with usCulture keeps the month abbreviation from following
                        ' the current thread's culture. The fallback message below uses the same
                        ' format.
                        nvc.Add("loanmaturitydate", CDate(dt.Rows(j)("loanmaturitydate")).ToString("dd/MMM/yyyy", usCulture))
                        dr("Message") = GetPushSMSString(enumAlertType.LoanMaturity, nvc, CShort(Val(dt.Rows(j)("LangCode").ToString))) & ""
                        nvc.Clear()
                        nvc = Nothing
                        If dr("Message").ToString.Trim = "" Then
                            dr("Message") = "Loan for A/c " & dt.Rows(j)("Acno") & " will be Matured on " & CDate(dt.Rows(j)("loanmaturitydate")).ToString("dd/MMM/yyyy", usCulture)
                        End If
                        If Val(dt.Rows(j)("wapallowed").ToString) = 1 Then
                            dr("MobileAlert") = 1
                        Else
                            dr("MobileAlert") = 0
                        End If

                        dr("Priority") = 1
                        dr("ProviderID") = dt.Rows(j)("ProviderId")
                        dr("EntryDate") = dWorkingDate
                        dr("NodeID") = pNode
                        dr("UserID") = pOpr
                        dr("AlertType") = enumAlertType.LoanMaturity
                        If Val(dt.Rows(j)("EmailAlert1").ToString) = 1 Then
                            dr("Email") = dt.Rows(j)("EmailID")
                            dr("EmailAlert") = 1
                            dr("EmailSubject") = "Loan Maturity Of " & dt.Rows(j)("AcNo") & " " & mvarBankShortName
                        Else
                            dr("EmailAlert") = 0
                        End If
                        dtParam.Rows.Add(dr)

                        ' The setting row is stamped with the temporary table's ToDueDate, not the
                        ' working date. The LastExecutedUpto filter in the query then skips
                        ' maturity dates up to that point on later runs.
                        AR = dtLoanMaturity.Select("AcType=" & gAccountType(CDbl(dt.Rows(j)("AcNo"))) & " and CurrencyCode='" & dt.Rows(j)("CurrencyCode") & "' ")
                        AR(0)("LastExecutedUpto") = dt.Rows(j)("ToDueDate")
                    End If
                End If
            Next
            If dtParam.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    Call dAlert.InsertUpdateRecordBYSS(dtParam, cnSP, BeginTrnObject)
                    UpdateDataTable(dtLoanMaturity, True, cnSP, BeginTrnObject)
                Else
                    Call dAlert.InsertUpdateRecord(dtParam)
                    UpdateDataTable(dtLoanMaturity, True)
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            ' On SQL Server, closing the connection ends the session that owns the "#" table.
            ' Elsewhere the table is a regular one and must be dropped by name.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                DropTableExist(tempAPDueDate, True)
            End If
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dtParam Is Nothing Then
                dtParam.Rows.Clear()
                dtParam.Clear()
                dtParam.Dispose()
                dtParam = Nothing
            End If
            dAlert = Nothing
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns value, customer number and name for security data rows with fieldnumber 97 whose
    ''' value equals the working date in SQL date form, with security status 1 and account status
    ''' other than 9. Any exception is swallowed and dt is returned, which is Nothing if
    ''' OpenDataTable failed.
    ''' </summary>
    Public Function GetValuationDueDateDataforSRM(ByVal workingDate As Date) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSQL As String = ""
        Try
            ' The working date is compared as text against the valued column, so only rows stored
            ' in the same format that GetDateStringForSQL produces will match.
            sSQL = " select valued,a.customernumber,a.name from securitydata s inner join accounts a on s.acno = a.acno " & _
                   " where fieldnumber=97 and valued ='" & GetDateStringForSQL(workingDate, False) & "' and s.status=1 and a.status <> 9 "

            dt = OpenDataTable(sSQL, "", True)
        Catch ex As Exception
        End Try
        Return dt
    End Function

End Class
