' Queues birthday (alert 33) and marriage-anniversary (alert 34) greetings as SMS and/or e-mail
' rows, one customer-type window at a time. Each method follows the same path. It reads the
' CustTypeAlertParameters rows for its alert code and builds a temporary window table with
' CreateCustTemporaryTable. It then selects the customers whose date falls inside that table's
' FromDueDate–ToDueDate window and resolves each customer's channels, falling back to the
' customer-type settings. Finally it saves the alert rows through dAlerts and advances
' LastExecutedUpto. The temporary table must be created before the customer query runs, and
' LastExecutedUpto is written back only after the alert rows have been inserted.
Imports System.Text
Imports Solroza.Banking.CBS.Enums

Partial Public Class dCustomerAlerts
    Inherits DataCommon

#Region "Birthday Message Processing"

    ''' <summary>
    ''' Builds birthday greetings for every eligible customer whose birthday falls in the current
    ''' due window. pNode and pOpr are stamped on each alert and also go into the temporary table
    ''' name.
    ''' </summary>
    Public Sub GenerateBirthdayMessages(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtCustType As DataTable
        Dim drCustType() As DataRow
        Dim Qry As StringBuilder = New StringBuilder
        Dim dtSal As DataTable
        Dim drSave As DataRow
        Dim objAAccount As dAlerts
        Dim dt As DataTable
        Dim TmpTableLimitDaysId As String = ""

        Try
            ' Holds every customer-type parameter row for alert 33 for the whole run; the loop
            ' edits LastExecutedUpto on these rows and they are saved at the end. No rows means no
            ' customer type is configured, so the method returns before creating any table.
            dtCustType = OpenDataTable("Select * from CustTypeAlertParameters where AlertCode=33", "CustTypeAlertParameters", True)

            If dtCustType.Rows.Count = 0 Then
                Return
            End If

            ' A "#" prefix makes SQL Server treat the table as session-local, so the Finally block
            ' only closes the connection there. Other databases get a plain table that the Finally
            ' block drops by name. A timestamp down to hundredths of a second plus node and
            ' operator keeps parallel runs from colliding.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                TmpTableLimitDaysId = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                TmpTableLimitDaysId = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If

            ' Must run before the query below, whose FROM clause reads this table as cp for
            ' CustomerBaseType, CustomerType, AlertCode, FromDueDate and ToDueDate.
            CreateCustTemporaryTable(TmpTableLimitDaysId, 33)

            Qry.Append("SELECT cu.Code,cu.BaseType,cu.Customertype, cu.BirthDate, cu.Title, cu.Name, ")

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Picks one mobile number and provider per customer, limited by rownum to a single
                ' row. It skips numbers that are null or '0' and providers that are not positive
                ' or not in CellProviderMaster. Both columns come back null when no such row
                ' exists.
                Qry.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                           "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
                ' Finds the birthday occurrence inside the window. First it tries the birth
                ' day-month in FromDueDate's year, keeping it if the date is valid and inside the
                ' window; otherwise it uses ToDueDate's year. For example, with a window from late
                ' December of year Y to early January of Y+1, a birthday in early January fails
                ' the window in year Y and becomes early January of Y+1. A 29 February birth date
                ' that is invalid in FromDueDate's year also falls through to ToDueDate's year.
                Qry.Append(",case " & _
                           " when isdate(to_char(cu.BirthDate,'dd-MON-') || to_char(cp.FromDueDate,'yyyy')) = 0 " & _
                           " then cast(to_char(cu.BirthDate,'dd-MON-') || to_char(cp.ToDueDate,'yyyy') as date) " & _
                           " when cast(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy') as date) between cp.FromDueDate and cp.ToDueDate " & _
                           " then cast(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy') as date) " & _
                           " else cast(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.ToDueDate,'yyyy') as date) end as NewBirthDate ")
            Else
                ' SQL Server version of the number lookup. Both subqueries use TOP 1 with the same
                ' ORDER BY, so CellNo and ProviderId are taken from the same ordering.
                Qry.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                           " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
                Qry.Append(",case " & _
                           " when isdate(convert(varchar(6),cu.BirthDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar)) = 0 " & _
                           " then cast(convert(varchar(6),cu.BirthDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar) as datetime) " & _
                           " when cast(convert(varchar(6),cu.BirthDate,106) " & _
                           " + cast(year(cp.FromDueDate) as varchar) as datetime) between cp.FromDueDate and cp.ToDueDate " & _
                           " then cast(convert(varchar(6),cu.BirthDate,106) " & _
                           " + cast(year(cp.FromDueDate) as varchar) as datetime) " & _
                           " else cast(convert(varchar(6),cu.BirthDate,106) " & _
                           " + cast(year(cp.ToDueDate) as varchar) as datetime) end as NewBirthDate ")
            End If

            ' The left join keeps customers with no per-customer alert 33 setup; for them Code1
            ' comes back null. cpOrg is the stored customer-type row matched by type and alert
            ' code. The last condition drops whole customer types whose window end is not past
            ' their LastExecutedUpto, so a window already processed is not repeated.
            Qry.Append(",cp.ToDueDate,cpOrg.LastExecutedUpto,cu.EmailID,cu.wapallowed,cu.EmailAllowed,cuap.LangCode, " & _
                       " cuap.CustId Code1,cuap.IsLive IsLive1,cuap.EmailAlert EmailAlert1,cpOrg.IsLive IsLive2,cpOrg.EmailAlert EmailAlert2 " & _
                       " FROM Customer cu Left Outer Join customeralertparameters cuap on cu.code=cuap.custid and cuap.AlertCode=" & 33 & ", " & TmpTableLimitDaysId & " cp,CustTypeAlertParameters cpOrg " & _
                       " Where cu.basetype in (1,2,5) And " & GetIsNullForSQL() & "(cu.Status,0) <> 9 and cu.Authorised=0 " & _
                       " and " & GetIsNullForSQL() & "(cu.Death,0)=0 " & _
                       " and cu.basetype=cp.CustomerBaseType and cu.Customertype=cp.CustomerType" & _
                       " and cp.CustomerBaseType=cpOrg.CustomerBaseType and cp.Customertype=cpOrg.Customertype and cp.AlertCode=cpOrg.AlertCode " & _
                       " and (cpOrg.LastExecutedUpto is null or cp.ToDueDate > cpOrg.LastExecutedUpto) ")

            Qry.Append(" and cu.BirthDate is not null ")

            ' Restricts the rows to customers whose birthday falls within FromDueDate–ToDueDate.
            ' It tests FromDueDate's year first and then ToDueDate's year, so a window spanning a
            ' year end matches either side.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                Qry.Append(" and case when isdate(convert(varchar(6),cu.BirthDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar)) = 1 ")
                Qry.Append("     then cast(convert(varchar(6),cu.BirthDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar) as datetime) " & _
                           "     when isdate(convert(varchar(6),cu.BirthDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar)) = 1 " & _
                           "     then cast(convert(varchar(6),cu.BirthDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar) as datetime) " & _
                           " end between cp.FromDueDate and cp.ToDueDate ")
            Else
                Qry.Append(" and case when isdate(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy')) = 1 ")
                Qry.Append("     then cast(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy') as date) " & _
                           "     when isdate(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.ToDueDate,'yyyy')) = 1 " & _
                           "     then cast(to_char(cu.BirthDate,'dd-MON-') " & _
                           " || to_char(cp.ToDueDate,'yyyy') as date) " & _
                           " end between cp.FromDueDate and cp.ToDueDate ")
            End If


            ' Each returned row is one customer of a type whose window has not yet been executed.
            ' An empty result ends the method with nothing saved.
            dt = OpenDataTable(Qry.ToString, "", True)

            If dt.Rows.Count = 0 Then Return

            Dim objBankParams As New dBankParameters
            ' dAlerts is built with the mobile-server flag from the bank parameters. dtSal comes
            ' from GetRecord and is used only as the template whose NewRow supplies the alert
            ' columns.
            objAAccount = New dAlerts(objBankParams.IsMobileServerEnable())
            dtSal = objAAccount.GetRecord(-1, Nothing, Nothing)
            'Execute the alert code here
            For T As Integer = 0 To dt.Rows.Count - 1
                ' Drops customers whose occurrence is on or before the type's last executed point,
                ' so a greeting already covered by an earlier run is not queued again.
                If Not dt.Rows(T).IsNull("LastExecutedUpto") AndAlso CDate(dt.Rows(T)("NewBirthDate")) <= CDate(dt.Rows(T)("LastExecutedUpto")) Then Continue For
                ' A null Code1 means the customer has no own alert row, so the live and e-mail
                ' switches are inherited from the customer-type row.
                If dt.Rows(T).IsNull("Code1") Then dt.Rows(T)("IsLive1") = dt.Rows(T)("IsLive2")
                If dt.Rows(T).IsNull("Code1") Then dt.Rows(T)("EmailAlert1") = dt.Rows(T)("EmailAlert2")

                'Consider the SMS/Mail alert only if Entity is Active and SMS/Mail lert is active
                If Val(dt.Rows(T)("isLive1").ToString) = 0 Then Continue For
                ' For this bank nature, e-mail is switched on regardless of the customer's
                ' settings. The address check below can still turn it off.
                If mBankNature = 19 Then
                    dt.Rows(T)("EmailAllowed") = 1
                    dt.Rows(T)("EmailAlert1") = 1
                End If

                ' E-mail is cancelled when the customer disallows it, or when the address is blank
                ' or only "@" after trimming.
                If Val(dt.Rows(T)("EmailAllowed").ToString) = 0 Or (dt.Rows(T)("EmailID").ToString.Trim.Length = 0 Or dt.Rows(T)("EmailID").ToString.Trim = "@") Then
                    dt.Rows(T)("EmailAlert1") = 0
                End If

                ' Without a usable mobile number or provider, SMS is turned off for this row even
                ' if the customer allows it.
                If Val(dt.Rows(T)("CellNo").ToString) = 0 OrElse Val(dt.Rows(T)("ProviderId").ToString) = 0 Then
                    dt.Rows(T)("wapallowed") = 0
                End If

                ' A customer with neither SMS nor e-mail left gets no alert row, and its type's
                ' LastExecutedUpto is not advanced by this customer.
                If Val(dt.Rows(T)("wapallowed").ToString) <> 1 And Val(dt.Rows(T)("EmailAlert1").ToString) <> 1 Then Continue For

                drSave = dtSal.NewRow
                drSave("CustomerNumber") = dt.Rows(T)("Code")
                drSave("AcNo") = 0

                drSave("MobileNumber") = dt.Rows(T)("CellNo")
                Dim DataDictionaryForName As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection
                DataDictionaryForName.Add("Title", dt.Rows(T)("Title").ToString.Trim)
                DataDictionaryForName.Add("Name", dt.Rows(T)("Name").ToString.Trim)
                ' Formats the alert 33 template in the customer's language with Title and Name.
                ' String.Concat with "" turns a Nothing result into an empty string, so the Trim
                ' check below cannot fail on null.
                drSave("Message") = String.Concat(GetPushSMSString(33, DataDictionaryForName, CShort(Val(dt.Rows(T)("LangCode").ToString))), "")
                DataDictionaryForName.Clear()
                DataDictionaryForName = Nothing
                ' Built-in wording used when no template text is returned.
                If drSave("Message").ToString.Trim = "" Then drSave("Message") = "Dear " & (dt.Rows(T)("Title") & " " & dt.Rows(T)("Name")).ToString.Trim & ", Happy Birth Day."
                If Val(dt.Rows(T)("wapallowed").ToString) = 1 Then
                    drSave("MobileAlert") = 1
                Else
                    drSave("MobileAlert") = 0
                End If
                drSave("Priority") = 1
                drSave("ProviderID") = dt.Rows(T)("ProviderId")

                Dim dtdeldate As Date = CDate(dt.Rows(T)("NewBirthDate")) 'birthday date can go beyond from due date and by adding one more year
                ' Schedules delivery at 09:00 on the computed occurrence: year and day come from
                ' NewBirthDate and the month from the stored birth date.
                drSave("EntryDate") = New Date(dtdeldate.Year, CDate(dt.Rows(T)("BirthDate")).Month, dtdeldate.Day, 9, 0, 0)
                drSave("NodeID") = pNode
                drSave("UserID") = pOpr
                drSave("AlertType") = 33
                If Val(dt.Rows(T)("EmailAlert1").ToString) = 1 Then
                    drSave("Email") = dt.Rows(T)("EmailID")
                    drSave("EmailAlert") = 1
                    ' The subject carries the customer code and the bank short name.
                    drSave("EmailSubject") = "Birth Day Wish " & dt.Rows(T)("Code") & " " & mvarBankShortName
                Else
                    drSave("EmailAlert") = 0
                End If
                dtSal.Rows.Add(drSave)
                ' Looks up the customer type's parameter row in dtCustType. Because the query only
                ' returns customers joined to a stored CustTypeAlertParameters row with this alert
                ' code, index 0 exists. Only types that produced at least one alert get their
                ' LastExecutedUpto moved to the window end.
                drCustType = dtCustType.Select("CustomerBaseType=" & dt.Rows(T)("BaseType") & " and CustomerType=" & dt.Rows(T)("Customertype") & " ")
                drCustType(0)("LastExecutedUpto") = dt.Rows(T)("ToDueDate")

            Next

            ' The alerts are inserted before the parameter rows are saved. If the insert throws,
            ' LastExecutedUpto stays unchanged and the window is tried again on the next run.
            If dtSal.Rows.Count > 0 Then
                objAAccount.InsertUpdateRecord(dtSal)
                UpdateDataTable(dtCustType, True)

            End If
        Catch ex As Exception
            ' Rethrows unchanged so the caller sees the original error after the Finally cleanup
            ' runs.
            Throw
        Finally
            ' Closing the connection ends the session, which removes the "#" temporary table on
            ' SQL Server. Elsewhere the table is dropped explicitly.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                cnClose()
            Else
                DropTableExist(TmpTableLimitDaysId, True)
            End If
            ' Releases the result and alert tables even when the method exits early or through an
            ' exception.
            If Not (dt Is Nothing) Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If


            If Not (dtSal Is Nothing) Then
                dtSal.Rows.Clear()
                dtSal.Clear()
                dtSal.Dispose()
                dtSal = Nothing
            End If
            objAAccount = Nothing
            drSave = Nothing

        End Try
    End Sub

#End Region
#Region "Anniversary Message Processing"

    ''' <summary>
    ''' Anniversary counterpart of the birthday method, with the same flow under alert 34. It reads
    ''' AnniversaryDate, sends only to customers with Marital=1, and uses its own fallback text and
    ''' e-mail subject.
    ''' </summary>
    Public Sub GenerateAnniversaryMessages(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtCustType As DataTable
        Dim drCustType() As DataRow
        Dim Qry As StringBuilder = New StringBuilder
        Dim dtSal As DataTable
        Dim drSave As DataRow
        Dim objAAccount As dAlerts
        Dim dt As DataTable
        Dim TmpTableLimitDaysId As String = ""

        Try
            ' Customer-type parameters for alert 34. The run stops here when none are configured.
            dtCustType = OpenDataTable("Select * from CustTypeAlertParameters where AlertCode=34", "CustTypeAlertParameters", True)

            If dtCustType.Rows.Count = 0 Then
                Return
            End If

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                TmpTableLimitDaysId = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                TmpTableLimitDaysId = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If

            ' Fills the same kind of window table as the birthday run, here for alert 34. It must
            ' exist before the query that reads it as cp.
            CreateCustTemporaryTable(TmpTableLimitDaysId, 34)

            Qry.Append("SELECT cu.Code,cu.BaseType,cu.Customertype, cu.AnniversaryDate, cu.Title, cu.Name, ")

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Qry.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                           "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
                ' Computes NewAnniversaryDate the same way NewBirthDate is computed: FromDueDate's
                ' year when that date is valid and inside the window, otherwise ToDueDate's year.
                Qry.Append(",case " & _
                           " when isdate(to_char(cu.AnniversaryDate,'dd-MON-') || to_char(cp.FromDueDate,'yyyy')) = 0 " & _
                           " then cast(to_char(cu.AnniversaryDate,'dd-MON-') || to_char(cp.ToDueDate,'yyyy') as date) " & _
                           " when cast(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy') as date) between cp.FromDueDate and cp.ToDueDate " & _
                           " then cast(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy') as date) " & _
                           " else cast(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.ToDueDate,'yyyy') as date) end as NewAnniversaryDate ")
            Else
                Qry.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                           " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
                Qry.Append(",case " & _
                           " when isdate(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar)) = 0 " & _
                           " then cast(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar) as datetime) " & _
                           " when cast(convert(varchar(6),cu.AnniversaryDate,106) " & _
                           " + cast(year(cp.FromDueDate) as varchar) as datetime) between cp.FromDueDate and cp.ToDueDate " & _
                           " then cast(convert(varchar(6),cu.AnniversaryDate,106) " & _
                           " + cast(year(cp.FromDueDate) as varchar) as datetime) " & _
                           " else cast(convert(varchar(6),cu.AnniversaryDate,106) " & _
                           " + cast(year(cp.ToDueDate) as varchar) as datetime) end as NewAnniversaryDate ")
            End If

            ' Same joins and repeat guard as the birthday query, with an extra Marital=1 filter.
            ' The left join to per-customer parameters uses alert code 34.
            Qry.Append(",cp.ToDueDate,cpOrg.LastExecutedUpto,cu.EmailID,cu.wapallowed,cu.EmailAllowed,cuap.LangCode, " & _
                       " cuap.CustId Code1,cuap.IsLive IsLive1,cuap.EmailAlert EmailAlert1,cpOrg.IsLive IsLive2,cpOrg.EmailAlert EmailAlert2 " & _
                       " FROM Customer cu Left Outer Join customeralertparameters cuap on cu.code=cuap.custid and cuap.AlertCode=" & 34 & "," & TmpTableLimitDaysId & " cp,CustTypeAlertParameters cpOrg " & _
                       " Where cu.basetype in (1,2,5) And " & GetIsNullForSQL() & "(cu.Status,0) <> 9 and cu.Authorised=0 " & _
                       " and " & GetIsNullForSQL() & "(cu.Death,0)=0 and cu.Marital=1 " & _
                       " and cu.basetype=cp.CustomerBaseType and cu.Customertype=cp.CustomerType" & _
                       " and cp.CustomerBaseType=cpOrg.CustomerBaseType and cp.Customertype=cpOrg.Customertype and cp.AlertCode=cpOrg.AlertCode " & _
                       " and (cpOrg.LastExecutedUpto is null or cp.ToDueDate > cpOrg.LastExecutedUpto) ")

            Qry.Append(" and cu.AnniversaryDate is not null ")

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' Keeps only anniversaries falling within the window, trying FromDueDate's year
                ' and then ToDueDate's year.
                Qry.Append(" and case when isdate(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar)) = 1 ")
                Qry.Append("     then cast(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.FromDueDate) as varchar) as datetime) " & _
                           "     when isdate(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar)) = 1 " & _
                           "     then cast(convert(varchar(6),cu.AnniversaryDate,106) + ' ' + cast(year(cp.ToDueDate) as varchar) as datetime) " & _
                           " end between cp.FromDueDate and cp.ToDueDate ")
            Else
                Qry.Append(" and case when isdate(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy')) = 1 ")
                Qry.Append("     then cast(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.FromDueDate,'yyyy') as date) " & _
                           "     when isdate(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.ToDueDate,'yyyy')) = 1 " & _
                           "     then cast(to_char(cu.AnniversaryDate,'dd-MON-') " & _
                           " || to_char(cp.ToDueDate,'yyyy') as date) " & _
                           " end between cp.FromDueDate and cp.ToDueDate ")
            End If


            dt = OpenDataTable(Qry.ToString, "", True)

            If dt.Rows.Count = 0 Then Return

            Dim objBankParams As New dBankParameters
            ' The template row source and the mobile-server flag are obtained exactly as in the
            ' birthday run.
            objAAccount = New dAlerts(objBankParams.IsMobileServerEnable())
            dtSal = objAAccount.GetRecord(-1, Nothing, Nothing)
            'Execute the alert code here
            For T As Integer = 0 To dt.Rows.Count - 1
                ' Skips anniversaries already covered by the type's LastExecutedUpto. Missing
                ' per-customer settings then fall back to the type's IsLive and EmailAlert.
                If Not dt.Rows(T).IsNull("LastExecutedUpto") AndAlso CDate(dt.Rows(T)("NewAnniversaryDate")) <= CDate(dt.Rows(T)("LastExecutedUpto")) Then Continue For
                If dt.Rows(T).IsNull("Code1") Then dt.Rows(T)("IsLive1") = dt.Rows(T)("IsLive2")
                If dt.Rows(T).IsNull("Code1") Then dt.Rows(T)("EmailAlert1") = dt.Rows(T)("EmailAlert2")

                'Consider the SMS/Mail alert only if Entity is Active and SMS/Mail lert is active
                If Val(dt.Rows(T)("isLive1").ToString) = 0 Then Continue For
                If mBankNature = 19 Then
                    dt.Rows(T)("EmailAllowed") = 1
                    dt.Rows(T)("EmailAlert1") = 1
                End If

                ' The e-mail and mobile checks repeat the birthday rules: no usable address
                ' cancels e-mail, and no usable number or provider cancels SMS.
                If Val(dt.Rows(T)("EmailAllowed").ToString) = 0 Or (dt.Rows(T)("EmailID").ToString.Trim.Length = 0 Or dt.Rows(T)("EmailID").ToString.Trim = "@") Then
                    dt.Rows(T)("EmailAlert1") = 0
                End If

                If Val(dt.Rows(T)("CellNo").ToString) = 0 OrElse Val(dt.Rows(T)("ProviderId").ToString) = 0 Then
                    dt.Rows(T)("wapallowed") = 0
                End If

                If Val(dt.Rows(T)("wapallowed").ToString) <> 1 And Val(dt.Rows(T)("EmailAlert1").ToString) <> 1 Then Continue For

                drSave = dtSal.NewRow
                drSave("CustomerNumber") = dt.Rows(T)("Code")
                drSave("AcNo") = 0

                drSave("MobileNumber") = dt.Rows(T)("CellNo")
                Dim DataDictionaryForName As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection
                DataDictionaryForName.Add("Title", dt.Rows(T)("Title").ToString.Trim)
                DataDictionaryForName.Add("Name", dt.Rows(T)("Name").ToString.Trim)
                ' Alert 34 template in the customer's language, with fixed anniversary wording
                ' used when the template yields nothing.
                drSave("Message") = String.Concat(GetPushSMSString(34, DataDictionaryForName, CShort(Val(dt.Rows(T)("LangCode").ToString))), "")
                DataDictionaryForName.Clear()
                DataDictionaryForName = Nothing
                If drSave("Message").ToString.Trim = "" Then drSave("Message") = "Dear " & (dt.Rows(T)("Title") & " " & dt.Rows(T)("Name")).ToString.Trim & ", Happy Marriage Anniversary."
                If Val(dt.Rows(T)("wapallowed").ToString) = 1 Then
                    drSave("MobileAlert") = 1
                Else
                    drSave("MobileAlert") = 0
                End If
                drSave("Priority") = 1
                drSave("ProviderID") = dt.Rows(T)("ProviderId")

                Dim dtdeldate As Date = CDate(dt.Rows(T)("NewAnniversaryDate")) 'anniversary date can go beyond from due date and by adding one more year
                ' Delivery at 09:00 on the computed anniversary occurrence, taking the month from
                ' the stored anniversary date.
                drSave("EntryDate") = New Date(dtdeldate.Year, CDate(dt.Rows(T)("AnniversaryDate")).Month, dtdeldate.Day, 9, 0, 0)
                drSave("NodeID") = pNode
                drSave("UserID") = pOpr
                drSave("AlertType") = 34

                If Val(dt.Rows(T)("EmailAlert1").ToString) = 1 Then
                    drSave("Email") = dt.Rows(T)("EmailID")
                    drSave("EmailAlert") = 1
                    drSave("EmailSubject") = "Marriage Anniversary Wish " & dt.Rows(T)("Code") & " " & mvarBankShortName
                Else
                    drSave("EmailAlert") = 0
                End If

                dtSal.Rows.Add(drSave)
                ' Advances LastExecutedUpto for the customer's type to this window's end. The row
                ' is guaranteed to exist by the query's join to CustTypeAlertParameters.
                drCustType = dtCustType.Select("CustomerBaseType=" & dt.Rows(T)("BaseType") & " and CustomerType=" & dt.Rows(T)("Customertype") & " ")
                drCustType(0)("LastExecutedUpto") = dt.Rows(T)("ToDueDate")

            Next

            ' Inserts the alerts first and saves the advanced LastExecutedUpto values only when at
            ' least one alert was built.
            If dtSal.Rows.Count > 0 Then
                objAAccount.InsertUpdateRecord(dtSal)
                UpdateDataTable(dtCustType, True)

            End If
        Catch ex As Exception
            Throw
        Finally
            ' Same cleanup as the birthday run: close the session on SQL Server, otherwise drop
            ' the named table, then release the tables.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                cnClose()
            Else
                DropTableExist(TmpTableLimitDaysId, True)
            End If
            If Not (dt Is Nothing) Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If


            If Not (dtSal Is Nothing) Then
                dtSal.Rows.Clear()
                dtSal.Clear()
                dtSal.Dispose()
                dtSal = Nothing
            End If
            objAAccount = Nothing
            drSave = Nothing

        End Try
    End Sub

#End Region


End Class
