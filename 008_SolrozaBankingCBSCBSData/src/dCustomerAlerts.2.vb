' Builds alert due-date windows in a scratch table and uses them to queue insurance renewal
' alerts. The two table builders copy one alert code's rows from the account-type or customer-type
' parameter table into a named table. Each row gets a FromDueDate/ToDueDate window, and ToDueDate
' is pushed past holidays in the calendar held in rsCal. GenerateInsuranceRenewalAlerts builds
' that table first, joins insurance renewals falling inside each window, and turns every
' qualifying account into a mobile and/or email alert row. It then advances LastExecutedUpto so
' the next run starts after this window. The fields rsCal, dWorkingDate and dPrvWorkingDate are
' shared across calls, and the first two are filled lazily.
Option Strict Off
Option Explicit On
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.Common
Partial Public Class dCustomerAlerts
    Inherits DataCommon
    ''' <summary>
    ''' Each row's window runs from the day after its LastExecutedUpto, or the day after the
    ''' previous working date if it has never run, to the working date plus MarginDays. For example,
    ''' working date the 10th with MarginDays 5 gives the 15th; if the leading calendar rows are the
    ''' 15th and 16th, ToDueDate becomes the 17th.
    ''' </summary>
    Private Sub CreateTemporaryTable(ByVal sTblName As String, ByVal pAlertCode As Short)
        Dim rsTmp As DataTable
        Dim dNewDueDate As Date
        Dim vHoliday As Object
        Dim drRec As DataRow
        Dim drCal As DataRow
        Try
            ' Any leftover table with this name is removed first so the create below does not
            ' fail.
            DropTableExist(sTblName, True)
            ' The calendar is loaded once per instance and reused by later calls.
            If rsCal Is Nothing Then
                Dim oCal As New dDayBegin
                rsCal = oCal.GetDatesForDayBeginFromCalender(dWorkingDate)
            End If

            ' With no previous working date set, the lasttrndate of branchmaster row 9999 is used,
            ' falling back to the working date itself.
            If IsDateNull(dPrvWorkingDate) Then
                vHoliday = ExecuteScalar("select lasttrndate from branchmaster where Code=9999", True)
                If Not IsDateNull(vHoliday) Then dPrvWorkingDate = CDate(vHoliday) Else dPrvWorkingDate = dWorkingDate
            End If

            ' Both branches copy LastExecutedUpto into both date columns only as placeholders; the
            ' loop below overwrites them. The key on actype, currencycode and alertcode gives each
            ' copied row a unique identity for the write-back.
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery("Create table " & sTblName & " as Select AcType,CurrencyCode,MarginDays,AlertCode,LastExecutedUpto as FromDueDate,LastExecutedUpto as ToDueDate From AcTypeAlertParameters where AlertCode=" & pAlertCode, True, 180)
                ExecuteQuery("alter table " & sTblName & " Add Constraint PK_" & sTblName & " Primary key(actype,currencycode,alertcode)", True, 180)
                rsTmp = OpenDataTable(" Select * From " & sTblName, sTblName, True)
            Else
                ExecuteQuery("Select AcType,CurrencyCode,MarginDays,AlertCode,LastExecutedUpto as FromDueDate,LastExecutedUpto as ToDueDate into " & sTblName & " from AcTypeAlertParameters where AlertCode=" & pAlertCode, False, 180)
                ExecuteQuery("alter table " & sTblName & " Add Constraint PK_" & sTblName & " Primary key(actype,currencycode,alertcode)", False, 180)
                rsTmp = OpenDataTable(" Select * From " & sTblName, sTblName, False)
            End If

            For Each drRec In rsTmp.Rows
                ' Appending "" before Val turns a null MarginDays into 0, so the due date is then
                ' the working date.
                dNewDueDate = dWorkingDate.AddDays(Val(drRec("MarginDays") & ""))
                If IsDateNull(drRec("FromDueDate")) Then
                    drRec("FromDueDate") = dPrvWorkingDate.AddDays(1)
                Else
                    drRec("FromDueDate") = CDate(drRec("FromDueDate")).AddDays(1)
                End If

                ' Calendar rows are walked in order and the date moves forward one day for each
                ' row whose HolidayDate equals it. The walk stops at the first row that differs,
                ' so only a run of holidays matching the leading rows shifts the date.
                For Each drCal In rsCal.Rows
                    If dNewDueDate <> CDate(drCal("HolidayDate")) Then Exit For
                    dNewDueDate = dNewDueDate.AddDays(1)
                Next
                drRec("ToDueDate") = dNewDueDate
            Next

            ' On SQL Server the write-back uses the still-open connection, because a local
            ' temporary table is visible only to the session that created it.
            If DBType = DataBaseTypeEnum.SQLServer Then
                UpdateDataTableOpenConn(rsTmp)
            Else
                UpdateDataTable(rsTmp)
            End If

        Catch exp As Exception
            ' The connection is closed before rethrowing so a failed build does not leave it open.
            cnClose()
            Throw
        Finally
            If rsTmp IsNot Nothing Then
                rsTmp.Rows.Clear()
                rsTmp.Clear()
                rsTmp.Dispose()
                rsTmp = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same window calculation as CreateTemporaryTable, but it reads CustTypeAlertParameters and is
    ''' keyed on CustomerBaseType and CustomerType instead of account type and currency.
    ''' </summary>
    Private Sub CreateCustTemporaryTable(ByVal sTblName As String, ByVal pAlertCode As Short)
        Dim rsTmp As DataTable
        Dim dNewDueDate As Date
        Dim vHoliday As Object
        Dim drRec As DataRow
        Dim drCal As DataRow
        Try
            DropTableExist(sTblName, True)
            If rsCal Is Nothing Then
                Dim oCal As New dDayBegin
                rsCal = oCal.GetDatesForDayBeginFromCalender(dWorkingDate)
            End If

            If IsDateNull(dPrvWorkingDate) Then
                vHoliday = ExecuteScalar("select lasttrndate from branchmaster where Code=9999", True)
                If Not IsDateNull(vHoliday) Then dPrvWorkingDate = CDate(vHoliday) Else dPrvWorkingDate = dWorkingDate
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery("Create table " & sTblName & " as Select CustomerBaseType,CustomerType,MarginDays,AlertCode,LastExecutedUpto as FromDueDate,LastExecutedUpto as ToDueDate From CustTypeAlertParameters where AlertCode=" & pAlertCode, True, 180)
                ExecuteQuery("alter table " & sTblName & " Add Constraint PK_" & sTblName & " Primary key(CustomerBaseType,CustomerType,alertcode)", True, 180)
                rsTmp = OpenDataTable(" Select * From " & sTblName, sTblName, True)
            Else
                ExecuteQuery("Select CustomerBaseType,CustomerType,MarginDays,AlertCode,LastExecutedUpto as FromDueDate,LastExecutedUpto as ToDueDate into " & sTblName & " from CustTypeAlertParameters where AlertCode=" & pAlertCode, False, 180)
                ExecuteQuery("alter table " & sTblName & " Add Constraint PK_" & sTblName & " Primary key(CustomerBaseType,CustomerType,alertcode)", False, 180)
                rsTmp = OpenDataTable(" Select * From " & sTblName, sTblName, False)
            End If

            For Each drRec In rsTmp.Rows
                dNewDueDate = dWorkingDate.AddDays(Val(drRec("MarginDays") & ""))
                If IsDateNull(drRec("FromDueDate")) Then
                    drRec("FromDueDate") = dPrvWorkingDate.AddDays(1)
                Else
                    drRec("FromDueDate") = CDate(drRec("FromDueDate")).AddDays(1)
                End If

                For Each drCal In rsCal.Rows
                    If dNewDueDate <> CDate(drCal("HolidayDate")) Then Exit For
                    dNewDueDate = dNewDueDate.AddDays(1)
                Next
                drRec("ToDueDate") = dNewDueDate
            Next

            If DBType = DataBaseTypeEnum.SQLServer Then
                UpdateDataTableOpenConn(rsTmp)
            Else
                UpdateDataTable(rsTmp)
            End If
        Catch exp As Exception
            cnClose()
            Throw
        Finally
            If rsTmp IsNot Nothing Then
                rsTmp.Rows.Clear()
                rsTmp.Clear()
                rsTmp.Dispose()
                rsTmp = Nothing
            End If
        End Try
    End Sub

    Public Sub GenerateInsuranceRenewalAlerts(ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dr As DataRow
        Dim sFoundRows() As DataRow
        Dim rsAlert As DataTable
        Dim sSQL As New StringBuilder
        Dim rsTmp, rsDet As DataTable
        Dim DBTmpCust As String = ""
        Dim oDetAlerts As dAlerts
        Dim dict As System.Collections.Specialized.NameValueCollection
        Try
            ' Nothing is done when no account type has alert code 4. rsTmp is kept so that matched
            ' rows can have LastExecutedUpto advanced at the end.
            rsTmp = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & 4, "AcTypeAlertParameters", True)
            If rsTmp.Rows.Count = 0 Then Exit Sub

            ' The timestamp, node and operator make the name distinct per run. The # prefix makes
            ' it a SQL Server local temporary table.
            If DBType = DataBaseTypeEnum.SQLServer Then
                DBTmpCust = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                DBTmpCust = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            CreateTemporaryTable(DBTmpCust, AlertType.InsuranceRenewal)

            ' The query selects one row per insurance record with its account, customer contact
            ' details, language and alert settings.
            sSQL.Append("SELECT a.CustomerNumber, A.Acno,L.RenewalDate, L.LimitNumber as LimitNo, L.SecuritySrNo, L.PolicyNo,A.CurrencyCode, ")
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Each subquery picks a single registered mobile number and provider. Oracle
                ' limits with rownum and treats a null number as '0'. SQL Server takes the first
                ' by CellNo and ProviderID and excludes empty numbers.
                sSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' aap is the optional per-account override and apOrg the account-type default. Only
            ' renewals after the last executed date and inside the scratch-table window qualify,
            ' on authorised accounts whose status is not 9.
            sSQL.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                        " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                        " FROM insurancedetails L,Customer cu , Accounts A Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.InsuranceRenewal & "," & DBTmpCust & " ap,AcTypeAlertParameters apOrg " & _
                        " Where a.customernumber=cu.code and L.Acno = A.Acno And " & GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                        " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                        " and (apOrg.LastExecutedUpto is null or L.RenewalDate > apOrg.LastExecutedUpto) " & _
                        " and L.RenewalDate between ap.FromDueDate and ap.ToDueDate ")
            rsDet = OpenDataTable(sSQL.ToString, "", True)
            ' The early exit still runs Finally, so the scratch table is cleaned up.
            If rsDet.Rows.Count = 0 Then Exit Sub

            oDetAlerts = New dAlerts(New dBankParameters().IsMobileServerEnable())
            rsAlert = oDetAlerts.GetRecord(-1, Nothing, Nothing)

            For lCtr As Integer = 0 To rsDet.Rows.Count - 1
                ' Without an account-level override row, the account-type IsLive and EmailAlert
                ' values apply.
                If rsDet.Rows(lCtr).IsNull("AcNo1") Then rsDet.Rows(lCtr)("IsLive1") = rsDet.Rows(lCtr)("IsLive2")
                If rsDet.Rows(lCtr).IsNull("AcNo1") Then rsDet.Rows(lCtr)("EmailAlert1") = rsDet.Rows(lCtr)("EmailAlert2")
                If Val(rsDet.Rows(lCtr)("isLive1").ToString) = 0 Then Continue For
                ' For this bank nature, email is forced on before the address checks below, so a
                ' blank address can still switch it off.
                If mBankNature = BankNatureEnum.Handicrafts Then
                    rsDet.Rows(lCtr)("EmailAllowed") = 1
                    rsDet.Rows(lCtr)("EmailAlert1") = 1
                End If
                ' Email is switched off when the customer disallows it or the address is empty or
                ' just "@".
                If Val(rsDet.Rows(lCtr)("EmailAllowed").ToString) = 0 Or (rsDet.Rows(lCtr)("EmailID").ToString.Trim.Length = 0 Or rsDet.Rows(lCtr)("EmailID").ToString.Trim = "@") Then
                    rsDet.Rows(lCtr)("EmailAlert1") = 0
                End If
                ' Val gives 0 for a missing or non-numeric number or provider, which disables
                ' mobile delivery.
                If Val(rsDet.Rows(lCtr)("CellNo").ToString) = 0 OrElse Val(rsDet.Rows(lCtr)("ProviderId").ToString) = 0 Then rsDet.Rows(lCtr)("wapallowed") = 0
                ' A row with neither channel enabled produces no alert.
                If Val(rsDet.Rows(lCtr)("wapallowed").ToString) <> 1 And Val(rsDet.Rows(lCtr)("EmailAlert1").ToString) <> 1 Then Continue For

                dr = rsAlert.NewRow
                dr("CustomerNumber") = rsDet.Rows(lCtr)("CustomerNumber")
                dr("AcNo") = rsDet.Rows(lCtr)("AcNo")
                dr("MobileNumber") = rsDet.Rows(lCtr)("CellNo")
                dict = New System.Collections.Specialized.NameValueCollection
                dict.Add("SecuritySrNo", rsDet.Rows(lCtr)("SecuritySrNo").ToString)
                dict.Add("PolicyNo", rsDet.Rows(lCtr)("PolicyNo").ToString)
                dict.Add("AcNo", rsDet.Rows(lCtr)("Acno").ToString)
                ' The short form is the last six characters, e.g. "0012345678901" gives "678901".
                dict.Add("ShortAcNo", Right(rsDet.Rows(lCtr)("Acno").ToString, 6))
                dict.Add("RenewalDate", CDate(rsDet.Rows(lCtr)("RenewalDate")).ToString("dd/MMM/yyyy", usCulture))
                ' The template is chosen by alert type and the customer's highest language code.
                ' Appending "" turns a missing template into an empty string so the check below
                ' works.
                dr("Message") = GetPushSMSString(AlertType.InsuranceRenewal, dict, CShort(Val(rsDet.Rows(lCtr)("LangCode").ToString))) & ""
                dict.Clear()
                dict = Nothing
                If dr("Message").ToString.Trim = "" Then
                    ' The built-in English text is used when no template produced a message.
                    dr("Message") = "Insurance/Mortgage Policy for Stock/secrity (" & rsDet.Rows(lCtr)("SecuritySrNo") & "/" & rsDet.Rows(lCtr)("PolicyNo") & ") in a/c " & rsDet.Rows(lCtr)("Acno") & " will expire on " & CDate(rsDet.Rows(lCtr)("RenewalDate")).ToString("dd/MMM/yyyy", usCulture) & ". Please contact your branch to renew the same"
                End If

                If Val(rsDet.Rows(lCtr)("wapallowed").ToString) = 1 Then
                    dr("MobileAlert") = 1
                Else
                    dr("MobileAlert") = 0
                End If
                dr("Priority") = 1
                dr("ProviderID") = rsDet.Rows(lCtr)("ProviderId")
                dr("EntryDate") = dWorkingDate
                dr("NodeID") = pNode
                dr("UserID") = pOpr
                dr("AlertType") = AlertType.InsuranceRenewal
                If Val(rsDet.Rows(lCtr)("EmailAlert1").ToString) = 1 Then
                    dr("Email") = rsDet.Rows(lCtr)("EmailID")
                    dr("EmailAlert") = 1
                    dr("EmailSubject") = "Insurance/Mortgage Renewal Due " & rsDet.Rows(lCtr)("AcNo") & " " & mvarBankShortName
                Else
                    dr("EmailAlert") = 0
                End If
                rsAlert.Rows.Add(dr)
                ' The parameter row for this account's type and currency is found and its
                ' LastExecutedUpto is set to the window end. Several accounts of one type write
                ' the same value.
                sFoundRows = rsTmp.Select("AcType=" & gAccountType(rsDet.Rows(lCtr)("AcNo")) & " and CurrencyCode='" & rsDet.Rows(lCtr)("CurrencyCode") & "' ")

                sFoundRows(0)("LastExecutedUpto") = rsDet.Rows(lCtr)("ToDueDate")
            Next

            ' Alerts and advanced dates are saved only when at least one alert was built. The
            ' snapshot path writes through cnSP inside the current transaction.
            If rsAlert.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    oDetAlerts.InsertUpdateRecordBYSS(rsAlert, cnSP, BeginTrnObject)
                    UpdateDataTable(rsTmp, True, cnSP, BeginTrnObject)
                Else
                    oDetAlerts.InsertUpdateRecord(rsAlert)
                    UpdateDataTable(rsTmp, True)
                End If
            End If

        Catch exp As Exception
            Throw
        Finally
            ' On SQL Server, closing the connection ends the session that owns the local temporary
            ' table; other databases drop the table explicitly.
            If DBType = DataBaseTypeEnum.SQLServer Then
                cnClose()
            Else
                DropTableExist(DBTmpCust, True)
            End If
            If rsDet IsNot Nothing Then
                rsDet.Rows.Clear()
                rsDet.Clear()
                rsDet.Dispose()
                rsDet = Nothing
            End If
            If rsAlert IsNot Nothing Then
                rsAlert.Rows.Clear()
                rsAlert.Clear()
                rsAlert.Dispose()
                rsAlert = Nothing
            End If

            oDetAlerts = Nothing
            dr = Nothing
        End Try
    End Sub

End Class
