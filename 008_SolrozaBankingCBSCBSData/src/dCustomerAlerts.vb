' Builds customer SMS and email alerts for loan instalments that are coming due and for deposits
' that are nearing maturity, and writes them through dAlerts. Each generator loads the
' account-type parameters for its alert code and fills a temporary window table with a unique
' name. It then runs one query that joins accounts, customers, that window and any account-level
' override. The loop filters each row by channel, builds the message, and moves the account-type
' LastExecutedUpto forward so the same dates are not alerted again. The blnIsFromSnapshot flag
' chooses whether writes use the shared connection and transaction in cnSP and BeginTrnObject or
' the default connection.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports System.Configuration
#End Region

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' Working date, read once in the constructor. Every alert row this instance creates is stamped
    ''' with it as EntryDate.
    ''' </summary>
    Private dWorkingDate As Date
    Private dPrvWorkingDate As Date
    Private rsCal As DataTable
    Private g_modName As String = "dCustomerAlerts"
    Private dtStatus As DataTable
    Private drStatus() As DataRow
    ''' <summary>
    ''' Bank nature, read at construction. When it equals 19, the generators switch email on for
    ''' every live row before the address check runs, so a blank address still turns email off.
    ''' </summary>
    Private mBankNature As Integer
    Private dtAlertDescr As DataTable
    Private drAlertDescr() As DataRow
    ''' <summary>
    ''' Bank name added to the end of email subjects. AlertBankShortName is used when it is set and
    ''' non-empty; otherwise BankShortName is used.
    ''' </summary>
    Private mvarBankShortName As String = String.Empty
    ''' <summary>
    ''' When True, both the alert inserts and the parameter update run on cnSP inside
    ''' BeginTrnObject. The caller must set those two fields first and handles commit or rollback.
    ''' </summary>
    Public blnIsFromSnapshot As Boolean = False
    Public cnSP As Common.DbConnection
    Public BeginTrnObject As Common.DbTransaction

    ''' <summary>
    ''' Settings are read only here, so an instance keeps the same working date, bank nature and
    ''' short name for as long as it lives.
    ''' </summary>
    Sub New()
        dWorkingDate = GetWorkingDate(9999)
        mBankNature = getBankNature()
        ' The length test means an AlertBankShortName key that exists but is empty falls back to
        ' BankShortName.
        If Not IsNothing(ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
            mvarBankShortName = ConfigurationManager.AppSettings("AlertBankShortName")
        Else
            mvarBankShortName = ConfigurationManager.AppSettings("BankShortName")
        End If
    End Sub

    ''' <summary>
    ''' Creates alerts for loans whose next instalment date falls inside the window configured for
    ''' each account type and currency. It exits without writing anything when no account type has
    ''' parameters for this alert or when no loans match. pNode and pOpr are stored on each alert
    ''' and also make the temporary table name unique.
    ''' </summary>
    Public Sub GenerateLoanInstDueAlerts(ByVal MarginDays As Integer, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim rsAlert As DataTable
        Dim sSQL As New StringBuilder
        Dim dToDueDate As Date
        Dim dtAcTypeParam As DataTable
        Dim drAlerts() As DataRow, dr As DataRow
        Dim dt As DataTable, dtAlerts As DataTable
        Dim dalerts As dAlerts
        Dim tmpTblName As String = ""
        Dim NVC As System.Collections.Specialized.NameValueCollection
        Dim i As Integer
        Try
            ' These rows are edited in the loop and saved back by UpdateDataTable at the end. An
            ' empty result means the alert is not configured for any account type.
            dtAcTypeParam = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.Loan_Due_Instalment_Alert, "AcTypeAlertParameters", True)

            If dtAcTypeParam.Rows.Count = 0 Then Exit Sub
            ' On SQL Server the # prefix makes the table local to the session; other databases get
            ' a plain name that is dropped in Finally. The suffix is the time down to hundredths
            ' of a second followed by node and operator, so node 3 and operator 7 give a name
            ' ending in 37.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                tmpTblName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tmpTblName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            ' This must run before the query, which joins the table as ap and reads AcType,
            ' CurrencyCode, AlertCode, FromDueDate and ToDueDate from it.
            CreateTemporaryTable(tmpTblName, AlertType.Loan_Due_Instalment_Alert)
            sSQL.Append("SELECT a.CustomerNumber, A.Acno, L.NextInstDate, L.DueInstalment, L.InstalmentAmount, A.CurrencyCode, ")
            ' Two matching subqueries pick one registered mobile number and its provider for the
            ' customer. On SQL Server both use the same ordering, so the pair comes from the same
            ' row. A customer with no usable number gets null here, and the loop reads that as 0.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                    "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sSQL.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' aap is the optional account-level override and apOrg is the account-type default.
            ' The LastExecutedUpto test skips instalments already covered by an earlier run, and
            ' the between test keeps only dates inside the current window.
            sSQL.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                " FROM LoanDetails L,Customer cu, Accounts A" & _
                " Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.Loan_Due_Instalment_Alert & "," & tmpTblName & " ap,AcTypeAlertParameters apOrg " & _
                " Where a.customernumber=cu.code and L.Acno = A.Acno And " & _
                GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                " And " & GetIsNullForSQL() & "(L.InstalmentAmount,0) > 0 " & _
                " and (apOrg.LastExecutedUpto is null or L.NextInstDate > apOrg.LastExecutedUpto) " & _
                " and L.NextInstDate between ap.FromDueDate and ap.ToDueDate ")

            ' When no loans match, the method ends here and LastExecutedUpto is left unchanged.
            dt = OpenDataTable(sSQL.ToString, "", True)
            If dt.Rows.Count = 0 Then
                Exit Sub
            End If
            ' dtAlerts supplies the column layout for the new alert rows. Rows are added in the
            ' loop and inserted together after it.
            dalerts = New dAlerts(New dBankParameters().IsMobileServerEnable())
            dtAlerts = dalerts.GetRecord(-1, Nothing, Nothing)
            For i = 0 To dt.Rows.Count - 1
                ' A null AcNo1 means the outer join found no account-level override, so the
                ' account-type IsLive and EmailAlert values are used instead. When an override row
                ' exists it always wins, even if it switches the alert off.
                If dt.Rows(i).IsNull("AcNo1") Then
                    dt.Rows(i).Item("IsLive1") = dt.Rows(i).Item("IsLive2")
                End If
                If dt.Rows(i).IsNull("AcNo1") Then
                    dt.Rows(i).Item("EmailAlert1") = dt.Rows(i).Item("EmailAlert2")
                End If
                ' Val turns null or blank into 0, so an unset IsLive counts as off and the row is
                ' skipped.
                If Val(dt.Rows(i).Item("isLive1").ToString) = 0 Then
                    Continue For
                End If
                If mBankNature = 19 Then
                    dt.Rows(i).Item("EmailAllowed") = 1
                    dt.Rows(i).Item("EmailAlert1") = 1
                End If
                ' Email is dropped when the customer disallows it or the address is blank or only
                ' "@". For example, EmailAllowed 1 with EmailID " @ " trims to "@", so EmailAlert1
                ' is still set to 0.
                If Val(dt.Rows(i).Item("EmailAllowed").ToString) = 0 Or (dt.Rows(i).Item("EmailID").ToString.Trim.Length = 0 Or dt.Rows(i).Item("EmailID").ToString.Trim = "@") Then
                    dt.Rows(i).Item("EmailAlert1") = 0
                End If
                ' A missing phone number or provider switches off the mobile channel. Only the
                ' in-memory row is changed.
                If Val(dt.Rows(i).Item("CellNo").ToString) = 0 OrElse Val(dt.Rows(i).Item("ProviderId").ToString) = 0 Then
                    dt.Rows(i).Item("wapallowed") = 0
                End If

                ' A row goes on only if at least one channel equals exactly 1. With wapallowed 0
                ' and EmailAlert1 0, nothing is produced for this instalment.
                If Val(dt.Rows(i).Item("wapallowed").ToString) <> 1 And Val(dt.Rows(i).Item("EmailAlert1").ToString) <> 1 Then
                    Continue For
                End If
                dr = dtAlerts.NewRow
                dr.Item("CustomerNumber") = dt.Rows(i).Item("CustomerNumber")
                dr.Item("AcNo") = dt.Rows(i).Item("AcNo")
                dr.Item("MobileNumber") = dt.Rows(i).Item("CellNo")

                ' These name/value pairs fill the placeholders of the template for the customer's
                ' language. Amounts are formatted to two decimals, so 1500.5 becomes 1500.50 and a
                ' null amount becomes 0.00. ShortAcNo keeps the last six characters, so
                ' 001234567890 gives 567890.
                NVC = New System.Collections.Specialized.NameValueCollection
                NVC.Add("CurrencyCode", dt.Rows(i).Item("CurrencyCode").ToString)
                NVC.Add("InstalmentAmount", Val(dt.Rows(i).Item("InstalmentAmount") & "").ToString("0.00"))
                NVC.Add("AcNo", dt.Rows(i).Item("Acno").ToString)
                NVC.Add("ShortAcNo", Microsoft.VisualBasic.Right(dt.Rows(i).Item("Acno").ToString, 6))
                NVC.Add("NextInstDate", CDate(dt.Rows(i).Item("NextInstDate")).ToString("dd/MMM/yyyy", usCulture))
                dr.Item("Message") = GetPushSMSString(AlertType.Loan_Due_Instalment_Alert, NVC, Val(dt.Rows(i).Item("LangCode").ToString)) & ""
                NVC.Clear()
                NVC = Nothing
                ' If no template text comes back, a fixed English message is built from the same
                ' values.
                If dr.Item("Message").ToString.Trim = "" Then
                    dr.Item("Message") = "Loan Installment of " & dt.Rows(i).Item("CurrencyCode") & " " & Val(dt.Rows(i).Item("InstalmentAmount") & "").ToString("0.00") & " for A/c " & dt.Rows(i).Item("Acno") & " is due on " & CDate(dt.Rows(i).Item("NextInstDate")).ToString("dd/MMM/yyyy", usCulture)
                End If
                ' The mobile flag follows wapallowed after the phone check above, so a customer
                ' with no usable number gets an email-only alert.
                If Val(dt.Rows(i).Item("wapallowed").ToString) = 1 Then
                    dr.Item("MobileAlert") = 1
                Else
                    dr.Item("MobileAlert") = 0
                End If
                dr.Item("Priority") = 1
                dr.Item("ProviderID") = dt.Rows(i).Item("ProviderId")
                dr.Item("EntryDate") = dWorkingDate
                dr.Item("NodeID") = pNode
                dr.Item("UserID") = pOpr
                dr.Item("AlertType") = AlertType.Loan_Due_Instalment_Alert
                ' Email address and subject are filled only for email alerts. For the rest, those
                ' columns stay as NewRow created them.
                If Val(dt.Rows(i).Item("EmailAlert1").ToString) = 1 Then
                    dr.Item("Email") = dt.Rows(i).Item("EmailID")
                    dr.Item("EmailAlert") = 1
                    dr.Item("EmailSubject") = "Loan Installment Due " & dt.Rows(i).Item("AcNo") & " " & mvarBankShortName
                Else
                    dr.Item("EmailAlert") = 0
                End If
                dtAlerts.Rows.Add(dr)

                ' Finds the in-memory parameter row for this account's type and currency and sets
                ' its LastExecutedUpto to the window end, so later runs skip dates up to that day.
                ' The change is saved only if at least one alert row was produced.
                drAlerts = dtAcTypeParam.Select("AcType=" & gAccountType(dt.Rows(i).Item("AcNo")) & " and CurrencyCode='" & dt.Rows(i).Item("CurrencyCode") & "' ")
                drAlerts(0).Item("LastExecutedUpto") = dt.Rows(i).Item("ToDueDate")
            Next

            ' Alerts and the parameter update are written together. When blnIsFromSnapshot is
            ' True, both use the caller's connection and transaction.
            If dtAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    dalerts.InsertUpdateRecordBYSS(dtAlerts, cnSP, BeginTrnObject)
                    UpdateDataTable(dtAcTypeParam, True, cnSP, BeginTrnObject)
                Else
                    dalerts.InsertUpdateRecord(dtAlerts)
                    UpdateDataTable(dtAcTypeParam, True)
                End If
            End If
        Catch ex As Exception
            Throw
        Finally

            ' On SQL Server the connection is closed instead of dropping the # table. Other
            ' databases drop the temporary table by name.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                DropTableExist(tmpTblName, True)
            End If
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dtAlerts Is Nothing Then
                dtAlerts.Rows.Clear()
                dtAlerts.Clear()
                dtAlerts.Dispose()
                dtAlerts = Nothing
            End If
            dalerts = Nothing
            dr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Creates alerts for deposits whose maturity date falls inside the configured window. It
    ''' follows the same steps and channel rules as the loan method but reads DepositMaster and
    ''' passes deposit number, receipt number and both amounts to the template.
    ''' </summary>
    Public Sub GenerateDepositMarurityAlerts(ByVal MarginDays As Integer, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim rsAlert As DataTable
        Dim sSQL As New StringBuilder
        Dim dToDueDate As Date
        Dim dtAcTypeParam As DataTable
        Dim drAlerts() As DataRow, dr As DataRow
        Dim dt As DataTable
        Dim dtAlerts As DataTable
        Dim dalerts As dAlerts
        Dim tmpTblName As String = ""
        Dim NVC As System.Collections.Specialized.NameValueCollection
        Dim i As Integer
        Try
            dtAcTypeParam = OpenDataTable("Select * from AcTypeAlertParameters where AlertCode=" & AlertType.Deposit_Maturity_Date_Due_Alert, "AcTypeAlertParameters", True)

            If dtAcTypeParam.Rows.Count = 0 Then Exit Sub
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The temporary table is named the same way as in the loan method, so node,
                ' operator and time keep concurrent runs apart.
                tmpTblName = "#tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            Else
                tmpTblName = "tmpAP" & Now.ToString("ddMMyyHHmmssff") & pNode & pOpr
            End If
            CreateTemporaryTable(tmpTblName, AlertType.Deposit_Maturity_Date_Due_Alert)
            sSQL.Append("SELECT A.CustomerNumber,A.Acno,d.DepositNumber,d.DepositAmount,d.MaturityDate,d.MaturityAmount,d.ReceiptNumber, A.CurrencyCode, ")
            ' Unlike the loan query, both phone subqueries are wrapped so a customer without a
            ' usable number gets 0 instead of null.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSQL.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and nvl(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, " & _
                    "nvl((Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and nvl(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ),0) as ProviderId ")
            Else
                sSQL.Append(" CellNo =isnull((Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),0), " & _
                " ProviderId =isnull((Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),0) ")
            End If
            ' Besides the account filters, deposits with Status 9 are excluded and only deposits
            ' with a positive amount are considered. Dates already covered by LastExecutedUpto are
            ' skipped.
            sSQL.Append(",ap.ToDueDate,cu.EmailID,cu.wapallowed,cu.EmailAllowed,(Select MAX(LangCode) from CustomerAlertParameters where CustId=a.customernumber) LangCode, " & _
                " aap.AcNo AcNo1,aap.IsLive IsLive1,aap.EmailAlert EmailAlert1,apOrg.IsLive IsLive2,apOrg.EmailAlert EmailAlert2 " & _
                " FROM DepositMaster D,Customer cu, Accounts A" & _
                " Left Outer Join accountalertparameters aap on a.acno=aap.acno and aap.AlertCode=" & AlertType.Deposit_Maturity_Date_Due_Alert & "," & tmpTblName & " ap,AcTypeAlertParameters apOrg " & _
                " Where a.customernumber=cu.code and D.Acno = A.Acno And " & _
                GetIsNullForSQL() & "(A.Status,0) <> 9 and A.Authorised=0 " & _
                "" & _
                " and A.AcType=ap.AcType and a.CurrencyCode=ap.CurrencyCode and ap.AcType=apOrg.AcType and ap.CurrencyCode=apOrg.CurrencyCode and ap.AlertCode=apOrg.AlertCode " & _
                " And " & GetIsNullForSQL() & "(D.Status,0) <> 9 And " & GetIsNullForSQL() & "(D.DepositAmount,0) > 0 " & _
                " and (apOrg.LastExecutedUpto is null or D.MaturityDate > apOrg.LastExecutedUpto) " & _
                " and D.MaturityDate between ap.FromDueDate and ap.ToDueDate ")

            dt = OpenDataTable(sSQL.ToString, "", True)
            ' When no deposit matches, nothing is written and the window stays where it was.
            If dt.Rows.Count = 0 Then
                Exit Sub
            End If
            dalerts = New dAlerts(New dBankParameters().IsMobileServerEnable())
            dtAlerts = dalerts.GetRecord(-1, Nothing, Nothing)
            For i = 0 To dt.Rows.Count - 1
                ' When there is no account-level override, the account-type settings are used, as
                ' in the loan method.
                If dt.Rows(i).IsNull("AcNo1") Then
                    dt.Rows(i).Item("IsLive1") = dt.Rows(i).Item("IsLive2")
                End If
                If dt.Rows(i).IsNull("AcNo1") Then
                    dt.Rows(i).Item("EmailAlert1") = dt.Rows(i).Item("EmailAlert2")
                End If
                If Val(dt.Rows(i).Item("isLive1").ToString) = 0 Then
                    Continue For
                End If
                If mBankNature = 19 Then
                    dt.Rows(i).Item("EmailAllowed") = 1
                    dt.Rows(i).Item("EmailAlert1") = 1
                End If
                ' The email rules match the loan method: it needs permission and a real address,
                ' and bank nature 19 forces email on before this check.
                If Val(dt.Rows(i).Item("EmailAllowed").ToString) = 0 Or (dt.Rows(i).Item("EmailID").ToString.Trim.Length = 0 Or dt.Rows(i).Item("EmailID").ToString.Trim = "@") Then
                    dt.Rows(i).Item("EmailAlert1") = 0
                End If
                If Val(dt.Rows(i).Item("CellNo").ToString) = 0 OrElse Val(dt.Rows(i).Item("ProviderId").ToString) = 0 Then
                    dt.Rows(i).Item("wapallowed") = 0
                End If


                ' Rows with neither channel equal to 1 are dropped before any message is built.
                If Val(dt.Rows(i).Item("wapallowed").ToString) <> 1 And Val(dt.Rows(i).Item("EmailAlert1").ToString) <> 1 Then
                    Continue For
                End If

                dr = dtAlerts.NewRow
                dr.Item("CustomerNumber") = dt.Rows(i).Item("CustomerNumber")
                dr.Item("AcNo") = dt.Rows(i).Item("AcNo")
                dr.Item("MobileNumber") = dt.Rows(i).Item("CellNo")

                ' The template can use DepositAmount and MaturityAmount, both formatted to two
                ' decimals, plus DepositNumber, ReceiptNumber and the maturity date in dd/MMM/yyyy
                ' form.
                NVC = New System.Collections.Specialized.NameValueCollection
                NVC.Add("CurrencyCode", dt.Rows(i).Item("CurrencyCode").ToString)
                NVC.Add("DepositAmount", Val(dt.Rows(i).Item("DepositAmount") & "").ToString("0.00"))
                NVC.Add("AcNo", dt.Rows(i).Item("Acno").ToString)
                NVC.Add("ShortAcNo", Microsoft.VisualBasic.Right(dt.Rows(i).Item("Acno").ToString, 6))
                NVC.Add("DepositNumber", dt.Rows(i).Item("DepositNumber").ToString)
                NVC.Add("MaturityDate", CDate(dt.Rows(i).Item("MaturityDate")).ToString("dd/MMM/yyyy", usCulture))
                NVC.Add("ReceiptNumber", dt.Rows(i).Item("ReceiptNumber").ToString)
                NVC.Add("MaturityAmount", Val(dt.Rows(i).Item("MaturityAmount") & "").ToString("0.00"))
                dr.Item("Message") = GetPushSMSString(AlertType.Deposit_Maturity_Date_Due_Alert, NVC, Val(dt.Rows(i).Item("LangCode").ToString)) & ""
                NVC.Clear()
                NVC = Nothing
                ' A blank template result falls back to a fixed English sentence with the deposit
                ' number and maturity date.
                If dr.Item("Message").ToString.Trim = "" Then
                    dr.Item("Message") = "Deposit of " & dt.Rows(i).Item("CurrencyCode") & " " & Val(dt.Rows(i).Item("DepositAmount") & "").ToString("0.00") & " for A/c " & dt.Rows(i).Item("Acno") & " Dep No. " & dt.Rows(i).Item("DepositNumber") & " Will be Matured on " & CDate(dt.Rows(i).Item("MaturityDate")).ToString("dd/MMM/yyyy", usCulture)
                End If

                If Val(dt.Rows(i).Item("wapallowed").ToString) = 1 Then
                    dr.Item("MobileAlert") = 1
                Else
                    dr.Item("MobileAlert") = 0
                End If
                dr.Item("Priority") = 1
                ' Val turns a missing provider into 0 here, whereas the loan method copies the
                ' column as it was read.
                dr.Item("ProviderID") = Val(dt.Rows(i).Item("ProviderId") & "")
                dr.Item("EntryDate") = dWorkingDate
                dr.Item("NodeID") = pNode
                dr.Item("UserID") = pOpr
                dr.Item("AlertType") = AlertType.Deposit_Maturity_Date_Due_Alert
                If Val(dt.Rows(i).Item("EmailAlert1").ToString) = 1 Then
                    dr.Item("Email") = dt.Rows(i).Item("EmailID")
                    dr.Item("EmailAlert") = 1
                    dr.Item("EmailSubject") = "Deposit Maturity Due " & dt.Rows(i).Item("AcNo") & " " & mvarBankShortName
                Else
                    dr.Item("EmailAlert") = 0
                End If
                dtAlerts.Rows.Add(dr)

                ' Moves the matching account-type row's LastExecutedUpto to this window's end, so
                ' deposits maturing up to that date are not alerted again.
                drAlerts = dtAcTypeParam.Select("AcType=" & gAccountType(dt.Rows(i).Item("AcNo")) & " and CurrencyCode='" & dt.Rows(i).Item("CurrencyCode") & "' ")
                drAlerts(0).Item("LastExecutedUpto") = dt.Rows(i).Item("ToDueDate")
            Next

            ' Alerts and the parameter update are written together, on the caller's transaction
            ' when blnIsFromSnapshot is True.
            If dtAlerts.Rows.Count > 0 Then
                If blnIsFromSnapshot Then
                    dalerts.InsertUpdateRecordBYSS(dtAlerts, cnSP, BeginTrnObject)
                    UpdateDataTable(dtAcTypeParam, True, cnSP, BeginTrnObject)
                Else
                    dalerts.InsertUpdateRecord(dtAlerts)
                    UpdateDataTable(dtAcTypeParam, True)
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Cleanup matches the loan method: the connection is closed on SQL Server, and other
            ' databases drop the named table.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                DropTableExist(tmpTblName, True)
            End If
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dtAlerts Is Nothing Then
                dtAlerts.Rows.Clear()
                dtAlerts.Clear()
                dtAlerts.Dispose()
                dtAlerts = Nothing
            End If
            dalerts = Nothing
            dr = Nothing
        End Try
    End Sub
End Class
