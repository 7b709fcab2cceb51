' Queues customer alerts when a customer's photo/signature or address changes. Each method reads
' the customer, the first usable mobile number and provider, the customer's own alert settings for
' the alert code, and the settings for the customer's base type and type. It then decides whether
' a mobile alert, an email alert, or both apply. Each qualifying row is added to a table obtained
' from dAlerts and passed to its InsertUpdateRecord. Both methods share the same query shape,
' fallback rules and cleanup, and differ in alert code, message fields and email subject.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class dCustomerAlerts
    Inherits DataCommon

    ''' <summary>
    ''' The account-signatory alert code is used only when pPhotoSignType = 2, pAcNo &gt; 0 and
    ''' pSignatoryNo &gt; 0; any other combination, for example type 2 with pAcNo = 0, falls back to
    ''' the customer photo/signature alert code. The same test appears in the SQL, the message
    ''' branch and the AlertType assignment, so they stay consistent.
    ''' </summary>
    Public Sub GeneratePhotoSignatureChangeAlerts(ByVal pPhotoSignType As Short, ByVal pCustNo As Integer, ByVal pAcNo As Long, ByVal pSignatoryNo As Integer, ByVal pSignatoryName As String, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dr As DataRow
        Dim dtAlerts As DataTable = Nothing, dtCustomer As DataTable = Nothing
        Dim objAlerts As dAlerts
        Dim sqlStr As New Text.StringBuilder()

        Try
            sqlStr.Append("SELECT cu.Code,cu.BaseType,cu.Customertype, cu.Title, cu.Name, ")
            ' Both branches pick one cell number and provider, limited to providers that exist in
            ' CellProviderMaster with ProviderID > 0. The Oracle form maps a null number to '0'
            ' and excludes '0', takes rownum <= 1 and has no ordering. The other form excludes
            ' empty numbers and takes the first row ordered by CellNo, ProviderID.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sqlStr.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The left outer join keeps the customer even without a per-customer parameter row,
            ' leaving Code1 null and triggering the fallback below. CustTypeAlertParameters is
            ' joined through WHERE conditions, so a customer whose base type and type have no row
            ' for this alert code returns nothing. Rows with Status 9, a non-zero Authorised value
            ' or a non-zero Death flag are excluded.
            sqlStr.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,cuap.LangCode, " & _
             " cuap.CustId Code1,cuap.IsLive IsLive1,cuap.EmailAlert EmailAlert1,cpOrg.IsLive IsLive2,cpOrg.EmailAlert EmailAlert2 " & _
             " FROM Customer cu Left Outer Join customeralertparameters cuap on cu.code=cuap.custid and cuap.AlertCode=" & IIf(pPhotoSignType = 2 And pAcNo > 0 And pSignatoryNo > 0, EnumClass.AlertType.Account_Signatory_photo_signature_is_changed, EnumClass.AlertType.Changes_in_Customer_Photo_Signature) & ",CustTypeAlertParameters cpOrg " & _
             " WHERE " & GetIsNullForSQL() & "(cu.Status,0) <> 9 and cu.Authorised=0 " & " and " & GetIsNullForSQL() & "(cu.Death,0)=0 " & " and cu.basetype=cpOrg.CustomerBaseType and cu.Customertype=cpOrg.CustomerType and cpOrg.AlertCode=" & IIf(pPhotoSignType = 2 And pAcNo > 0 And pSignatoryNo > 0, EnumClass.AlertType.Account_Signatory_photo_signature_is_changed, EnumClass.AlertType.Changes_in_Customer_Photo_Signature))
            sqlStr.Append(" and cu.Code=" & pCustNo)
            dtCustomer = OpenDataTable(sqlStr.ToString, "", True)
            ' Returning here skips creating dAlerts, but the Finally block still releases
            ' dtCustomer.
            If dtCustomer.Rows.Count = 0 Then Exit Sub
            Dim objBankParams As New dBankParameters
            ' The mobile-server flag from bank parameters is passed straight into the dAlerts
            ' constructor.
            objAlerts = New dAlerts(objBankParams.IsMobileServerEnable)

            ' New alert rows are built from this table's schema and added to it, and the same
            ' table is later handed to InsertUpdateRecord.
            dtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            Dim objName As Collections.Specialized.NameValueCollection
            For dc As Integer = 0 To dtCustomer.Rows.Count - 1
                ' With no per-customer row, both IsLive and EmailAlert come from the customer-type
                ' settings. Example: no cuap row, cpOrg IsLive 1 and EmailAlert 0 gives live,
                ' email off.
                If dtCustomer.Rows(dc).IsNull("Code1") Then dtCustomer.Rows(dc).Item("IsLive1") = dtCustomer.Rows(dc).Item("IsLive2")
                If dtCustomer.Rows(dc).IsNull("Code1") Then dtCustomer.Rows(dc).Item("EmailAlert1") = dtCustomer.Rows(dc).Item("EmailAlert2")
                ' A customer whose effective IsLive is 0 (or null, since Val("") is 0) gets no
                ' alert on any channel.
                If Val(dtCustomer.Rows(dc).Item("isLive1").ToString) = 0 Then GoTo NextRec
                ' For this bank nature email is forced on, but the next check can still turn it
                ' off when the address is unusable.
                If mBankNature = EnumClass.BankNatureEnum.ImpericialBank Then
                    dtCustomer.Rows(dc).Item("EmailAllowed") = 1
                    dtCustomer.Rows(dc).Item("EmailAlert1") = 1
                End If
                ' Email is disabled when the customer disallows email, the address is blank, or
                ' the address is only "@".
                If Val(dtCustomer.Rows(dc).Item("EmailAllowed").ToString) = 0 Or dtCustomer.Rows(dc).Item("EmailID").ToString.Trim.Length = 0 Or dtCustomer.Rows(dc).Item("EmailID").ToString.Trim = "@" Then dtCustomer.Rows(dc).Item("EmailAlert1") = 0
                ' A null CellNo or ProviderId becomes "" and Val gives 0, so mobile delivery is
                ' switched off.
                If Val(dtCustomer.Rows(dc).Item("CellNo").ToString) = 0 OrElse Val(dtCustomer.Rows(dc).Item("ProviderId").ToString) = 0 Then
                    dtCustomer.Rows(dc).Item("wapallowed") = 0
                End If
                ' When neither channel remains enabled, no alert row is created.
                If Val(dtCustomer.Rows(dc).Item("wapallowed").ToString) <> 1 And Val(dtCustomer.Rows(dc).Item("EmailAlert1").ToString) <> 1 Then GoTo NextRec
                dr = dtAlerts.NewRow
                dr("CustomerNumber") = dtCustomer.Rows(dc).Item("Code")
                ' The account number is stored even for the customer-level alert, where it may be
                ' 0.
                dr("AcNo") = pAcNo
                dr("MobileNumber") = dtCustomer.Rows(dc).Item("CellNo")
                objName = New Collections.Specialized.NameValueCollection
                If pPhotoSignType = 2 And pAcNo > 0 And pSignatoryNo > 0 Then
                    objName.Add("AcNo", pAcNo)
                    ' Right keeps the last six characters, so 1234567890 gives "567890"; a shorter
                    ' number is kept whole.
                    objName.Add("ShortAcNo", Right(pAcNo.ToString, 6))
                    objName.Add("SignatoryNo", pSignatoryNo)
                    objName.Add("SignatoryName", pSignatoryName)
                    ' LangCode is null when there is no per-customer row, and Val then yields 0.
                    ' Appending "" makes a Nothing result safe for the Trim test below.
                    dr("Message") = GetPushSMSString(EnumClass.AlertType.Account_Signatory_photo_signature_is_changed, objName, Val(dtCustomer.Rows(dc).Item("LangCode").ToString)) & ""

                    ' This fallback text is used when the template gives an empty or blank
                    ' message.
                    If dr("Message").ToString.Trim = "" Then
                        dr("Message") = "Photo/Signature is changed"
                        dr("Message") &= " For Account " & pAcNo & " Signatory " & pSignatoryNo & "-" & pSignatoryName
                    End If
                Else
                    objName.Add("Code", dtCustomer.Rows(dc).Item("Code"))
                    objName.Add("Title", dtCustomer.Rows(dc).Item("Title").ToString.Trim)
                    objName.Add("Name", dtCustomer.Rows(dc).Item("Name").ToString.Trim)
                    dr("Message") = GetPushSMSString(EnumClass.AlertType.Changes_in_Customer_Photo_Signature, objName, Val(dtCustomer.Rows(dc).Item("LangCode").ToString)) & ""

                    If dr("Message").ToString.Trim = "" Then
                        dr("Message") = "Photo/Signature is changed"
                        dr("Message") &= " For Customer Code " & dtCustomer.Rows(dc).Item("Code") & "-" & (dtCustomer.Rows(dc).Item("Title") & " " & dtCustomer.Rows(dc).Item("Name")).ToString.Trim
                    End If
                End If
                objName.Clear()
                objName = Nothing
                ' MobileAlert reflects wapallowed after it may have been zeroed for a missing
                ' number or provider.
                If Val(dtCustomer.Rows(dc).Item("wapallowed").ToString) = 1 Then
                    dr("MobileAlert") = 1
                Else
                    dr("MobileAlert") = 0
                End If

                dr("Priority") = 1
                dr("ProviderID") = dtCustomer.Rows(dc).Item("ProviderId")
                dr("EntryDate") = dWorkingDate
                dr("NodeID") = pNode
                dr("UserID") = pOpr
                If pPhotoSignType = 2 And pAcNo > 0 And pSignatoryNo > 0 Then
                    dr("AlertType") = EnumClass.AlertType.Account_Signatory_photo_signature_is_changed
                Else
                    dr("AlertType") = EnumClass.AlertType.Changes_in_Customer_Photo_Signature
                End If
                ' The row is added before the email fields are set. Because dr is the same DataRow
                ' object, those values are present when InsertUpdateRecord runs.
                dtAlerts.Rows.Add(dr)
                If Val(dtCustomer.Rows(dc).Item("EmailAlert1").ToString) = 1 Then
                    dr("Email") = dtCustomer.Rows(dc).Item("EmailID")
                    dr("EmailAlert") = 1
                    dr("EmailSubject") = "Photo/Signature changed " & dtCustomer.Rows(dc).Item("Code") & " " & mvarBankShortName
                Else
                    dr("EmailAlert") = 0
                End If
                ' This is called once per qualifying customer row with the table as built so far.
                objAlerts.InsertUpdateRecord(dtAlerts)
NextRec:
            Next dc
        Catch ex As Exception
        Finally
            ' The Finally block runs after the early Exit Sub, after normal completion and after a
            ' caught exception, clearing and disposing whichever tables were created.
            If dtCustomer IsNot Nothing Then
                dtCustomer.Rows.Clear()
                dtCustomer.Clear()
                dtCustomer.Dispose()
                dtCustomer = Nothing
            End If
            If dtAlerts IsNot Nothing Then
                dtAlerts.Rows.Clear()
                dtAlerts.Clear()
                dtAlerts.Dispose()
                dtAlerts = Nothing
            End If
            objAlerts = Nothing
            dr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as the photo/signature method, with the alert code fixed to
    ''' Address_Changes_in_Customer and the account number stored as 0.
    ''' </summary>
    Public Sub GenerateCustomerAddressChangeAlerts(ByVal pCustNo As Integer, ByVal pNode As Integer, ByVal pOpr As Integer)
        Dim dr As DataRow
        Dim dtAlerts As DataTable = Nothing, dtCustomer As DataTable = Nothing
        Dim objAlerts As dAlerts
        Dim sqlStr As New Text.StringBuilder()

        Try
            sqlStr.Append("SELECT cu.Code,cu.BaseType,cu.Customertype, cu.Title, cu.Name, ")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr.Append(" (Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as CellNo, (Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0' and C.ProviderID>0 and rownum <=1 ) as ProviderId ")
            Else
                sqlStr.Append(" CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ),  ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = cu.code and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 order by C.CellNo, C.ProviderID ) ")
            End If
            ' The customer-number filter and the customer-type join use the same address alert
            ' code as the per-customer join, so the fallback in the loop compares settings for one
            ' alert only.
            sqlStr.Append(",cu.EmailID,cu.wapallowed,cu.EmailAllowed,cuap.LangCode, " & _
             " cuap.CustId Code1,cuap.IsLive IsLive1,cuap.EmailAlert EmailAlert1,cpOrg.IsLive IsLive2,cpOrg.EmailAlert EmailAlert2 " & _
             " From Customer Cu Left Outer Join customeralertparameters cuap on cu.code=cuap.custid and cuap.AlertCode=" & EnumClass.AlertType.Address_Changes_in_Customer & ", CustTypeAlertParameters cpOrg " & _
             " WHERE " & GetIsNullForSQL() & "(Cu.Status,0) <> 9 and Cu.Authorised=0  and " & GetIsNullForSQL() & "(cu.Death,0)=0 " & _
             " and Cu.Code=" & pCustNo & " and cu.basetype=cpOrg.CustomerBaseType and cu.Customertype=cpOrg.CustomerType and cpOrg.AlertCode=" & EnumClass.AlertType.Address_Changes_in_Customer)
            dtCustomer = OpenDataTable(sqlStr.ToString, "", True)
            ' With no matching customer, no dAlerts object or alert table is created.
            If dtCustomer.Rows.Count = 0 Then Exit Sub

            Dim objBankParams As New dBankParameters
            objAlerts = New dAlerts(objBankParams.IsMobileServerEnable)
            dtAlerts = objAlerts.GetRecord(-1, Nothing, Nothing)
            Dim objName As Collections.Specialized.NameValueCollection
            For dc As Integer = 0 To dtCustomer.Rows.Count - 1
                ' As in the photo/signature method, a missing per-customer row makes the
                ' customer-type IsLive and EmailAlert values apply.
                If dtCustomer.Rows(dc).IsNull("Code1") Then dtCustomer.Rows(dc).Item("IsLive1") = dtCustomer.Rows(dc).Item("IsLive2")
                If dtCustomer.Rows(dc).IsNull("Code1") Then dtCustomer.Rows(dc).Item("EmailAlert1") = dtCustomer.Rows(dc).Item("EmailAlert2")
                If Val(dtCustomer.Rows(dc).Item("isLive1").ToString) = 0 Then GoTo NextRec
                If mBankNature = EnumClass.BankNatureEnum.ImpericialBank Then
                    dtCustomer.Rows(dc).Item("EmailAllowed") = 1
                    dtCustomer.Rows(dc).Item("EmailAlert1") = 1
                End If
                ' Email is cleared after the bank-nature override, so a forced-on email still
                ' needs a non-blank address other than "@".
                If Val(dtCustomer.Rows(dc).Item("EmailAllowed").ToString) = 0 Or dtCustomer.Rows(dc).Item("EmailID").ToString.Trim.Length = 0 Or dtCustomer.Rows(dc).Item("EmailID").ToString.Trim = "@" Then dtCustomer.Rows(dc).Item("EmailAlert1") = 0

                If Val(dtCustomer.Rows(dc).Item("CellNo").ToString) = 0 OrElse Val(dtCustomer.Rows(dc).Item("ProviderId").ToString) = 0 Then
                    dtCustomer.Rows(dc).Item("wapallowed") = 0
                End If
                If Val(dtCustomer.Rows(dc).Item("wapallowed").ToString) <> 1 And Val(dtCustomer.Rows(dc).Item("EmailAlert1").ToString) <> 1 Then GoTo NextRec
                dr = dtAlerts.NewRow
                dr("CustomerNumber") = dtCustomer.Rows(dc).Item("Code")
                dr("AcNo") = 0
                ' The mobile number here and the provider below are read from the first result
                ' row.
                dr("MobileNumber") = dtCustomer.Rows(0).Item("CellNo")
                objName = New Collections.Specialized.NameValueCollection
                ' Code, Title and Name are the values made available to the address alert
                ' template.
                objName.Add("Code", dtCustomer.Rows(dc).Item("Code").ToString)

                objName.Add("Title", dtCustomer.Rows(dc).Item("Title").ToString.Trim)
                objName.Add("Name", dtCustomer.Rows(dc).Item("Name").ToString.Trim)
                dr("Message") = GetPushSMSString(EnumClass.AlertType.Address_Changes_in_Customer, objName, Val(dtCustomer.Rows(dc).Item("LangCode").ToString)) & ""
                ' The collection is released once the template has been applied, since the
                ' fallback below reads from the customer row directly.
                objName.Clear()
                objName = Nothing
                ' The fallback message combines the code with the trimmed title and name. For
                ' example, code 15, title "Mr" and name "X" give "15-Mr X".
                If dr("Message").ToString.Trim = "" Then
                    dr("Message") = "Address is chnaged for Customer " & dtCustomer.Rows(dc).Item("Code") & "-" & (dtCustomer.Rows(dc).Item("Title") & " " & dtCustomer.Rows(dc).Item("Name")).ToString.Trim
                End If
                If Val(dtCustomer.Rows(dc).Item("wapallowed").ToString) = 1 Then
                    dr("MobileAlert") = 1
                Else
                    dr("MobileAlert") = 0
                End If

                dr("Priority") = 1
                dr("ProviderID") = dtCustomer.Rows(0).Item("ProviderId")
                dr("EntryDate") = dWorkingDate
                dr("NodeID") = pNode
                dr("UserID") = pOpr
                dr("AlertType") = EnumClass.AlertType.Address_Changes_in_Customer
                If Val(dtCustomer.Rows(dc).Item("EmailAlert1").ToString) = 1 Then
                    dr("Email") = dtCustomer.Rows(dc).Item("EmailID")
                    dr("EmailAlert") = 1
                    dr("EmailSubject") = "Address Changed " & dtCustomer.Rows(dc).Item("Code") & " " & mvarBankShortName
                Else
                    dr("EmailAlert") = 0
                End If
                ' In this method the row is added only after every field, including the email
                ' fields, has been set.
                dtAlerts.Rows.Add(dr)
                objAlerts.InsertUpdateRecord(dtAlerts)
NextRec:
            Next dc
        Catch ex As Exception
        Finally
            ' Cleanup matches the photo/signature method and also runs when the method exits early
            ' because no customer row was found.
            If dtCustomer IsNot Nothing Then
                dtCustomer.Rows.Clear()
                dtCustomer.Clear()
                dtCustomer.Dispose()
                dtCustomer = Nothing
            End If
            If dtAlerts IsNot Nothing Then
                dtAlerts.Rows.Clear()
                dtAlerts.Clear()
                dtAlerts.Dispose()
                dtAlerts = Nothing
            End If
            objAlerts = Nothing
            dr = Nothing
        End Try

    End Sub
End Class
