' Queues welcome and activation alerts for a single customer by reading customer, contact and
' alert-parameter rows, then adding one alert row per qualifying customer row through
' dAlerts.InsertUpdateRecord. The mobile and ATM welcome methods settle whether the alert is live
' and which channels apply: a customer-level parameter row overrides the customer-type default,
' co-operative banks force email on, and missing contact data turns a channel off. Message text
' comes from GetPushSMSString, which fills ~Key~ placeholders in a template read from
' AlertParametersNew and cached in dtAlertDescr on first use. The email activation method instead
' reads an HTML template file from the web session path when one is available. All three Generate
' methods discard errors and queue nothing when a step fails.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Entities
Imports System.Net.Mail
Imports System.Web
Imports Solroza.General

Partial Public Class dCustomerAlerts : Inherits DataCommon

    ''' <summary>
    ''' Queues a Welcome_Message alert for the cell number and provider the caller passes. It
    ''' returns without queuing when no cell row matches, when the alert is not live, or when
    ''' neither the mobile nor the email channel survives the checks below.
    ''' </summary>
    Public Sub GenerateWelcomeMessage(ByVal pCustNo As Integer, ByVal pCellNo As String, _
                                                ByVal pProviderId As Integer, ByVal pEntryDate As Date, _
                                                ByVal pEntryNode As Integer, ByVal pOpr As Integer)
        Dim dtMst As DataTable
        Dim dtCustMst As DataTable
        Dim drMst As DataRow
        Dim Al As dAlerts
        Dim sqlst As New StringBuilder
        Dim Rs As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.core, System.AppDomain.CurrentDomain.BaseDirectory)
        Try
            ' Joins the customer's cell rows to Customer and left-joins both the customer-level
            ' and the customer-type Welcome_Message parameters, so a customer with neither
            ' parameter row still returns a row with nulls. The cell number is matched as a
            ' substring with LIKE after its single quotes are doubled.
            sqlst.Append("SELECT " & _
                    "cd.CustId,cd.CellNo,cd.ProviderId,c.Title, " & _
                    "c.Name,c.wapallowed,c.EmailAllowed,cuap.LangCode,c.EmailID," & _
                    "cuap.CustId as CustId1,cuap.IsLive as IsLive1,cap.IsLive as IsLive2," & _
                    "cuap.EmailAlert as EmailAlert1,cap.EmailAlert as EmailAlert2 " & _
                "FROM CustCellDetails cd, Customer C " & _
                " left outer join CustomerAlertParameters cuap on c.Code=cuap.CustId and cuap.AlertCode=" & _
                    Enums.EnumClass.AlertType.Welcome_Message & _
                " left outer join CustTypeAlertParameters cap on c.BaseType=cap.CustomerBaseType " & _
                    "and c.CustomerType=cap.CustomerType and cap.AlertCode=" & _
                    Enums.EnumClass.AlertType.Welcome_Message & _
                " WHERE cd.CustId=C.Code" & _
                    " And c.CODE = " & pCustNo & _
                    " and cd.CellNo like '%" & CStr(pCellNo & "").Trim.Replace("'", "''") & "%'" & _
                    " and cd.Providerid=" & pProviderId)

            ' Only the first returned row is used from here on, even if the LIKE match returns
            ' several cell rows.
            dtCustMst = OpenDataTable(sqlst.ToString, "CustCell", True)
            If dtCustMst.Rows.Count = 0 Then Exit Sub
            Dim BP As New dBankParameters
            Al = New dAlerts(BP.IsMobileServerEnable())
            dtMst = Al.GetRecord(-1, Nothing, Nothing)
            ' A null CustId1 means the customer has no own parameter row, so the type-level IsLive
            ' and EmailAlert are copied in. When a customer row exists, its values win even if
            ' they are 0.
            If dtCustMst.Rows(0).IsNull("CustId1") = True Then dtCustMst.Rows(0).Item("isLive1") = dtCustMst.Rows(0).Item("isLive2")
            If dtCustMst.Rows(0).IsNull("CustId1") = True Then dtCustMst.Rows(0).Item("EmailAlert1") = dtCustMst.Rows(0).Item("EmailAlert2")
            ' Val of an empty or DBNull text gives 0, so the method stops here when neither
            ' parameter level supplies IsLive.
            If Val(dtCustMst.Rows(0).Item("isLive1").ToString) = 0 Then Exit Sub
            ' Co-operative banks have email forced on here, but the check on the next step can
            ' still switch it off when the address is unusable.
            If mBankNature = Enums.EnumClass.BankNatureEnum.CoOperativeBank Then
                dtCustMst.Rows(0).Item("EmailAllowed") = 1
                dtCustMst.Rows(0).Item("EmailAlert1") = 1
            End If

            ' Email is dropped when EmailAllowed is 0, the address is blank, or the address is
            ' only "@".
            If Val(dtCustMst.Rows(0).Item("EmailAllowed").ToString) = 0 Or dtCustMst.Rows(0).Item("EmailID").ToString.Trim.Length = 0 Or dtCustMst.Rows(0).Item("EmailID").ToString.Trim = "@" Then dtCustMst.Rows(0).Item("EmailAlert1") = 0
            ' The mobile channel needs a cell number whose Val is non-zero and a non-zero
            ' provider. For example, a CellNo of "abc" gives Val 0 and clears wapallowed.
            If Val(dtCustMst.Rows(0).Item("CellNo").ToString) = 0 OrElse Val(dtCustMst.Rows(0).Item("ProviderId").ToString) = 0 Then dtCustMst.Rows(0).Item("wapallowed") = 0
            ' With both channels now off there is nothing to send, so no alert row is created.
            If (Val(dtCustMst.Rows(0).Item("wapallowed").ToString) <> 1 And Val(dtCustMst.Rows(0).Item("EmailAlert1").ToString) <> 1) Then Exit Sub

            ' The table from GetRecord(-1, ...) supplies the column layout for the new alert row.
            ' AcNo is 0 because a welcome message is not tied to an account.
            drMst = dtMst.NewRow
            drMst.Item("CustomerNumber") = dtCustMst.Rows(0).Item("CustId")
            drMst.Item("AcNo") = 0
            drMst.Item("MobileNumber") = dtCustMst.Rows(0).Item("CellNo")

            ' The keys match ~InstitutionName~ and ~CustNo~ placeholders in the template, and
            ' GetPushSMSString substitutes each key in turn.
            Dim mval As New Collections.Specialized.NameValueCollection
            mval.Add("InstitutionName", Rs.ClientName1)
            mval.Add("CustNo", dtCustMst.Rows(0).Item("CustId").ToString)
            drMst.Item("Message") = GetPushSMSString(Enums.EnumClass.AlertType.Welcome_Message, mval, Val(dtCustMst.Rows(0).Item("LangCode").ToString)) & ""
            mval.Clear()
            mval = Nothing
            ' A built-in text is used when no template exists for this alert type and language, or
            ' when filling the template failed.
            If drMst.Item("Message").ToString.Trim = "" Then drMst.Item("Message") = Rs.ClientName1 & " WELCOMES You to enjoy our Mobile Banking Services"


            ' MobileAlert reflects wapallowed after the cell and provider checks above, so a
            ' missing number never yields a mobile alert.
            If Val(dtCustMst.Rows(0).Item("wapallowed").ToString) = 1 Then drMst.Item("MobileAlert") = 1 Else drMst.Item("MobileAlert") = 0
            drMst.Item("Priority") = 1
            drMst.Item("ProviderId") = dtCustMst.Rows(0).Item("ProviderId")
            drMst.Item("EntryDate") = pEntryDate
            drMst.Item("NodeID") = pEntryNode
            drMst.Item("UserId") = pOpr
            drMst.Item("AlertType") = Enums.EnumClass.AlertType.Welcome_Message
            If Val(dtCustMst.Rows(0).Item("EmailAlert1").ToString) = 1 Then
                drMst.Item("Email") = dtCustMst.Rows(0).Item("EmailID")
                drMst.Item("EmailAlert") = 1
                drMst.Item("EmailSubject") = "Welcome Message " & mvarBankShortName
            Else
                drMst.Item("EmailAlert") = 0
            End If

            ' The row is added to the table, and InsertUpdateRecord then receives the whole table
            ' to store.
            dtMst.Rows.Add(drMst)
            Al.InsertUpdateRecord(dtMst)

        Catch ex As Exception
        Finally
            ' This cleanup runs on every path out of the Try block, including the early Exit Sub
            ' returns and the empty Catch. As a result the caller gets no error signal when the
            ' query or the insert fails.
            If dtCustMst IsNot Nothing Then
                dtCustMst.Rows.Clear()
                dtCustMst.Clear()
                dtCustMst.Dispose()
                dtCustMst = Nothing
            End If
            If dtMst IsNot Nothing Then
                dtMst.Rows.Clear()
                dtMst.Clear()
                dtMst.Dispose()
                dtMst = Nothing
            End If

            Al = Nothing
            drMst = Nothing
            Rs = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Queues an ATM_Welcome_Message alert for a customer after a card is issued. The account
    ''' number and the last digits of the card go into the message, and each returned customer row
    ''' passes the same live and channel checks as the mobile welcome message.
    ''' </summary>
    Public Sub GenerateATMWelcomeMessage(ByVal pCustNo As Integer, _
                                               ByVal pCardNo As Decimal, ByVal pNode As Integer, ByVal pOpr As Integer, _
                                               ByVal pAcNo As Int64)
        Dim dtMst As DataTable
        Dim dtCustMst As DataTable
        Dim drMst As DataRow
        Dim Al As dAlerts
        Dim sqlst As New StringBuilder
        Dim Rs As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.core, System.AppDomain.CurrentDomain.BaseDirectory)
        Try
            sqlst.Append("SELECT " & _
                         "cu.Code,cu.BaseType,cu.Customertype, " & _
                         "cu.Title, cu.Name, ")
            ' Both branches pick one cell number and one provider through scalar subqueries. They
            ' keep only entries with a non-empty number, a positive provider and a matching
            ' CellProviderMaster row. The non-Oracle branch orders both subqueries by CellNo and
            ' ProviderID, so they read the same first row.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlst.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P " & _
                                           "where C.ProviderId = P.Code and C.CustId = cu.code " & _
                                           "and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo," & _
                            " (Select C.ProviderID from CustCellDetails C, CellProviderMaster P " & _
                                           "where C.ProviderId = P.Code and C.CustId = cu.code " & _
                                           "and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sqlst.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P " & _
                                           "where C.ProviderId = P.Code and C.CustId = cu.code " & _
                                           "and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ), " & _
                            " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P " & _
                                           "where C.ProviderId = P.Code and C.CustId = cu.code " & _
                                           "and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If

            ' The type-level parameters are inner-joined through the WHERE clause. A customer
            ' whose base type and customer type have no ATM_Welcome_Message row therefore returns
            ' nothing. The customer must also be not deleted, have Authorised=0 and have no death
            ' flag.
            sqlst.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,cuap.LangCode, " & _
                          " cuap.CustId Code1,cuap.IsLive IsLive1,cuap.EmailAlert EmailAlert1," &
                            "cpOrg.IsLive IsLive2,cpOrg.EmailAlert EmailAlert2  " &
                          "From Customer Cu " & _
                          "Left Outer Join customeralertparameters cuap " & _
                            "on cu.code=cuap.custid and cuap.AlertCode=" & Enums.EnumClass.AlertType.ATM_Welcome_Message & ", " & _
                            "CustTypeAlertParameters cpOrg  " & _
                          "WHERE " & _
                               GetIsNullForSQL() & "(Cu.Status,0) <> " & IsCustActive.Deleted & " and Cu.Authorised=0  and " & GetIsNullForSQL() & "(cu.Death,0)=0 " & _
                           " and Cu.Code=" & pCustNo & _
                           " and cu.basetype=cpOrg.CustomerBaseType" &
                            " and cu.Customertype=cpOrg.CustomerType" &
                            " and cpOrg.AlertCode=" & Enums.EnumClass.AlertType.ATM_Welcome_Message)

            dtCustMst = OpenDataTable(sqlst.ToString, "", True)
            If dtCustMst.Rows.Count = 0 Then Exit Sub
            Dim BP As New dBankParameters
            Al = New dAlerts(BP.IsMobileServerEnable())
            dtMst = Al.GetRecord(-1, Nothing, Nothing)
            For i As Integer = 0 To dtCustMst.Rows.Count - 1
                ' Same fallback as the mobile welcome message: type-level IsLive and EmailAlert
                ' apply only when the customer has no parameter row of its own.
                If dtCustMst.Rows(i).IsNull("Code1") = True Then dtCustMst.Rows(i).Item("IsLive1") = dtCustMst.Rows(i).Item("IsLive2")
                If dtCustMst.Rows(i).IsNull("Code1") = True Then dtCustMst.Rows(i).Item("EmailAlert1") = dtCustMst.Rows(i).Item("EmailAlert2")

                ' Continue For skips only this row, so any later rows are still processed.
                If Val(dtCustMst.Rows(i).Item("isLive1").ToString) = 0 Then Continue For
                If mBankNature = Enums.EnumClass.BankNatureEnum.CoOperativeBank Then
                    dtCustMst.Rows(i).Item("EmailAllowed") = 1
                    dtCustMst.Rows(i).Item("EmailAlert1") = 1
                End If


                If Val(dtCustMst.Rows(i).Item("EmailAllowed").ToString) = 0 Or dtCustMst.Rows(i).Item("EmailID").ToString.Trim.Length = 0 Or dtCustMst.Rows(i).Item("EmailID").ToString.Trim = "@" Then dtCustMst.Rows(i).Item("EmailAlert1") = 0
                If Val(dtCustMst.Rows(i).Item("CellNo").ToString) = 0 OrElse Val(dtCustMst.Rows(i).Item("ProviderId").ToString) = 0 Then dtCustMst.Rows(i).Item("wapallowed") = 0
                If (Val(dtCustMst.Rows(i).Item("wapallowed").ToString) <> 1 And Val(dtCustMst.Rows(i).Item("EmailAlert1").ToString) <> 1) Then Continue For

                drMst = dtMst.NewRow
                drMst.Item("CustomerNumber") = dtCustMst.Rows(i).Item("Code")
                drMst.Item("AcNo") = pAcNo
                drMst.Item("MobileNumber") = dtCustMst.Rows(0).Item("CellNo")
                ' CardNo keeps the last four characters of the card number and ShortAcNo the last
                ' six of the account. For example, account 1234567890 gives "567890", and Right
                ' returns the whole text when it is shorter.
                Dim mval As New Collections.Specialized.NameValueCollection
                mval.Add("Title", dtCustMst.Rows(i).Item("Title").ToString.Trim)
                mval.Add("Name", dtCustMst.Rows(i).Item("Name").ToString.Trim)
                mval.Add("InstitutionName", Rs.ClientName1)
                mval.Add("CardNo", Right(pCardNo.ToString, 4))
                mval.Add("CustNo", CStr(pCustNo))
                mval.Add("AcNo", CStr(pAcNo))
                mval.Add("ShortAcNo", Right(pAcNo.ToString, 6))
                drMst.Item("Message") = GetPushSMSString(Enums.EnumClass.AlertType.ATM_Welcome_Message, mval, Val(dtCustMst.Rows(i).Item("LangCode").ToString)) & ""
                mval.Clear()
                mval = Nothing
                ' The fallback text masks the card as XXXX followed by the same last four digits
                ' used for the CardNo placeholder.
                If drMst.Item("Message").ToString.Trim = "" Then drMst.Item("Message") = "Dear " & (dtCustMst.Rows(i).Item("Title") & " " & dtCustMst.Rows(i).Item("Name")).ToString.Trim & ", " & Rs.ClientName1 & " Welcomes You to enjoy our ATM Services. Your Card Number is XXXX" & Right(pCardNo.ToString, 4)

                If Val(dtCustMst.Rows(i).Item("wapallowed").ToString) = 1 Then drMst.Item("MobileAlert") = 1 Else drMst.Item("MobileAlert") = 0
                drMst.Item("Priority") = 1
                drMst.Item("ProviderID") = dtCustMst.Rows(0).Item("ProviderId")
                ' The entry date is the current working date rather than a value the caller
                ' passes.
                drMst.Item("EntryDate") = dWorkingDate
                drMst.Item("NodeID") = pNode
                drMst.Item("UserID") = pOpr
                drMst.Item("AlertType") = Enums.EnumClass.AlertType.ATM_Welcome_Message
                If Val(dtCustMst.Rows(i).Item("EmailAlert1").ToString) = 1 Then
                    drMst.Item("Email") = dtCustMst.Rows(i).Item("EmailID")
                    drMst.Item("EmailAlert") = 1
                    drMst.Item("EmailSubject") = "ATM Service Started " & mvarBankShortName
                Else
                    drMst.Item("EmailAlert") = 0
                End If

                dtMst.Rows.Add(drMst)
                ' InsertUpdateRecord is called after each row is added, and each call receives the
                ' whole table built so far.
                Al.InsertUpdateRecord(dtMst)

            Next

        Catch ex As Exception
        Finally
            If dtCustMst IsNot Nothing Then
                dtCustMst.Rows.Clear()
                dtCustMst.Clear()
                dtCustMst.Dispose()
                dtCustMst = Nothing
            End If
            If dtMst IsNot Nothing Then
                dtMst.Rows.Clear()
                dtMst.Clear()
                dtMst.Dispose()
                dtMst = Nothing
            End If

            Al = Nothing
            drMst = Nothing

        End Try
    End Sub


    ''' <summary>
    ''' Queues an email-only notice that email alerts are active. No alert parameters or channel
    ''' flags are checked, so the customer only needs to pass the status filters and have a usable
    ''' email address.
    ''' </summary>
    Public Sub GenerateEmailWelcomeMessage(ByVal pCustNo As Integer, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dtMst As DataTable
        Dim dtCustMst As DataTable
        Dim drMst As DataRow
        Dim Al As dAlerts
        Dim sqlst As New StringBuilder
        Dim mvarTemplate As String = ""

        Try
            ' Applies the same status, authorisation and death filters as the ATM welcome query,
            ' but reads only the identity and email columns.
            sqlst.Append("SELECT " & _
                         "cu.Code,cu.BaseType,cu.Customertype, " & _
                         "cu.Title, cu.Name,cu.EmailID  " & _
                          "From Customer Cu " & _
                          "WHERE " & _
                               GetIsNullForSQL() & "(Cu.Status,0) <> " & IsCustActive.Deleted & " and Cu.Authorised=0  and " & GetIsNullForSQL() & "(cu.Death,0)=0 " & _
                           " and Cu.Code=" & pCustNo)

            dtCustMst = OpenDataTable(sqlst.ToString, "", True)
            If dtCustMst.Rows.Count = 0 Then Exit Sub

            Dim BP As New dBankParameters
            Al = New dAlerts(BP.IsMobileServerEnable())
            dtMst = Al.GetRecord(-1, Nothing, Nothing)
            ' A blank address or a lone "@" ends the method before any row is built.
            If dtCustMst.Rows(0).Item("EmailID").ToString.Trim.Length = 0 Or dtCustMst.Rows(0).Item("EmailID").ToString.Trim = "@" Then Exit Sub

            drMst = dtMst.NewRow
            drMst.Item("CustomerNumber") = dtCustMst.Rows(0).Item("Code")
            drMst.Item("AcNo") = 0
            ' The HTML template is read only inside a web request with a session, from the folder
            ' held in the session's PRTPath. Outside a web request the plain-text message below is
            ' always used.
            If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then
                If IO.File.Exists(HttpContext.Current.Session("PRTPath") & "\EmailAlertActivation.html") Then mvarTemplate = IO.File.ReadAllText(HttpContext.Current.Session("PRTPath") & "\EmailAlertActivation.html")
            End If

            ' The plain-text fallback formats the working date as dd/MM/yyyy with usCulture, the
            ' same format the template branch uses.
            If (mvarTemplate & "").Trim = "" Then
                drMst.Item("Message") = "Dear " & (dtCustMst.Rows(0).Item("Title") & " " & dtCustMst.Rows(0).Item("Name")).ToString.Trim & ", " &
                    " Email Alert Service is activated on " & dWorkingDate.ToString("dd/MM/yyyy", usCulture) & ". " &
                    " Now onwords you will receive Email alerts sent by Bank."
            Else
                ' These are literal, case-sensitive String.Replace calls on $-tokens, unlike the
                ' case-insensitive ~Key~ regex matching in GetPushSMSString.
                mvarTemplate = mvarTemplate.Replace("$CUSTTITLE", dtCustMst.Rows(0).Item("Title").ToString.Trim)
                mvarTemplate = mvarTemplate.Replace("$CUSTNAME", dtCustMst.Rows(0).Item("Name").ToString.Trim)
                mvarTemplate = mvarTemplate.Replace("$ACTIVATIONDATE", dWorkingDate.ToString("dd/MM/yyyy", usCulture))
                mvarTemplate = mvarTemplate.Replace("$BANK", New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.core, System.AppDomain.CurrentDomain.BaseDirectory).ClientName1 & "")
                ' The filled HTML is cut to its first 4000 characters before it is stored as the
                ' message.
                drMst.Item("Message") = Left(mvarTemplate, 4000)
            End If


            ' ProviderID 0 and MobileAlert 0 keep this alert on the email channel only.
            drMst.Item("MobileAlert") = 0
            drMst.Item("Priority") = 1
            drMst.Item("ProviderID") = 0
            drMst.Item("EntryDate") = dWorkingDate
            drMst.Item("NodeID") = pNode
            drMst.Item("UserID") = pOpr
            drMst.Item("AlertType") = Enums.EnumClass.AlertType.Email_Alert_Activation
            drMst.Item("Email") = dtCustMst.Rows(0).Item("EmailID")
            drMst.Item("EmailAlert") = 1
            drMst.Item("EmailSubject") = "Email Alert Activation " & mvarBankShortName
            dtMst.Rows.Add(drMst)
            Al.InsertUpdateRecord(dtMst)

        Catch ex As Exception
        Finally
            If dtCustMst IsNot Nothing Then
                dtCustMst.Rows.Clear()
                dtCustMst.Clear()
                dtCustMst.Dispose()
                dtCustMst = Nothing
            End If
            If dtMst IsNot Nothing Then
                dtMst.Rows.Clear()
                dtMst.Clear()
                dtMst.Dispose()
                dtMst = Nothing
            End If


            Al = Nothing
            drMst = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Builds alert text from the AlertParametersNew template for an alert type and language by
    ''' replacing each ~Key~ with its value from pValue. It returns "" when no template row matches,
    ''' when the template is blank, or on any exception, and callers use that to switch to their own
    ''' default text.
    ''' </summary>
    Public Function GetPushSMSString(ByVal pAlertCode As Short, ByVal pValue As Collections.Specialized.NameValueCollection, ByVal pLangCode As Short) As String
        Dim vRet As String
        Dim bMessage As String
        Dim i As Integer
        Try
            ' The template table is loaded once and then reused by every later call, so changes to
            ' AlertParametersNew are not seen while dtAlertDescr stays set.
            If dtAlertDescr Is Nothing Then
                dtAlertDescr = OpenDataTable("select * From AlertParametersNew", "", True)
            End If

            ' A language-specific row is tried first, then a row with a null or 0 LangCode. The
            ' first matching row supplies the template.
            drAlertDescr = dtAlertDescr.Select("AlertType=" & pAlertCode & " and LangCode=" & pLangCode)
            If drAlertDescr.Length = 0 Then
                drAlertDescr = dtAlertDescr.Select("AlertType=" & pAlertCode & " and (LangCode is null or LangCode=0)")
                If drAlertDescr.Length = 0 Then Return ""
            End If


            ' CR-LF pairs become spaces, so a template written over several lines yields
            ' single-line text.
            bMessage = drAlertDescr(0).Item("AlertDescr").ToString.Replace(Chr(13) & Chr(10), " ").Trim()
            If bMessage = "" Then Return ""
            ' Each key is matched as ~Key~ ignoring case. Ordinary values are cut to 20
            ' characters, so "ABCDEFGHIJKLMNOPQRSTUVWXYZ" becomes "ABCDEFGHIJKLMNOPQRST".
            For i = 0 To pValue.Count - 1
                ' A Reason of "-Balance Short In Account" is inserted unshortened for commercial
                ' banks. For every other bank nature it is replaced by "Fund Insufficient.".
                If mBankNature = BankNatureEnum.CommercialBank AndAlso pValue.GetKey(i).ToUpper = "Reason".ToUpper AndAlso (CStr(pValue.Get(i) & "").Trim.ToUpper = "-Balance Short In Account".ToUpper) Then
                    bMessage = System.Text.RegularExpressions.Regex.Replace(bMessage, "~" & pValue.GetKey(i) & "~", pValue.Get(i).Trim, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline).Trim
                ElseIf pValue.GetKey(i).ToUpper = "Reason".ToUpper AndAlso (CStr(pValue.Get(i) & "").Trim.ToUpper = "-Balance Short In Account".ToUpper) Then
                    bMessage = System.Text.RegularExpressions.Regex.Replace(bMessage, "~" & pValue.GetKey(i) & "~", "Fund Insufficient.", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline).Trim
                Else
                    bMessage = System.Text.RegularExpressions.Regex.Replace(bMessage, "~" & pValue.GetKey(i) & "~", Left(pValue.Get(i), 20).Trim, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline).Trim
                End If
            Next

            ' Any ~token~ left without a supplied key is replaced by "*". For example, "Bal ~Amt~"
            ' with no Amt key becomes "Bal *".
            bMessage = System.Text.RegularExpressions.Regex.Replace(bMessage, "[~][0-9a-zA-Z]+[~]", "*", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline).Trim

            vRet = bMessage

        Catch ex As Exception
            Return ""
        End Try
        Return vRet
    End Function

End Class
