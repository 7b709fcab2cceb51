' Data access for statement-by-email settings: reads and writes StatementByEmail rows and their
' two history tables, updates a customer's email address, lists accounts for mapping or circular
' mailing, and keeps the SMTP and URL SMS parameter tables. Every method builds SQL text and runs
' it through the inherited helpers OpenDataTable, ExecuteQuery, ExecuteScalar or UpdateDataTable,
' and any exception is rethrown wrapped by LANVOVEXError with the method name and gModuleName.
' SMTP settings use a two-step flow. SetSMTPDetails retires the current row with Status 9 and adds
' a new row. PassRejectSMTPDetails then either stamps the pending rows as authorised or deletes
' the new row and restores the retired one. Status 9 also marks deleted statement rows, which the
' list queries filter out.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Public Class dStatementByEmail
    Inherits DataCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call so a wrapped exception names this module as its source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStatementByEmail"
    ''' <summary>
    ''' Used both to build the default field list through dbHelper and as the name of the DataTable
    ''' returned by GetRecord and GetList.
    ''' </summary>
    Const tablename As String = "StatementByEmail"
    ''' <summary>
    ''' Set only by SetSMTPDetails and PassRejectSMTPDetails just before they return False, so
    ''' callers read it after a False result to get the reason.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Loads the StatementByEmail rows for one account, or runs the caller's own query instead when
    ''' sQuery is given; sQuery is only read, even though it is passed ByRef.
    ''' </summary>
    Function GetRecord(ByVal pAcno As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lQuery As String
            If IsNothing(sQuery) Then
                lQuery = "select " & _
                        dbHelper.GetFieldNames(tablename) & _
                        " from StatementByEmail where " & _
                            " Acno = " & pAcno
            Else
                ' A non-string sQuery fails in CType and surfaces as a wrapped exception.
                lQuery = CType(sQuery, String)
            End If
            GetRecord = OpenDataTable(lQuery, tablename, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Hands the caller's edited table straight to UpdateDataTable and returns its result, so the
    ''' rows the caller added, changed or deleted decide what is written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True))
        End Try
    End Function
    ''' <summary>
    ''' pMOF chooses ReportType 0 or 1. Both queries join Accounts, skip accounts with status 9, and
    ''' keep only statement rows whose status and Authorised are 0, with nulls counted as 0. Any
    ''' other pMOF leaves lQuery as Nothing, and that is what OpenDataTable receives.
    ''' </summary>
    Function GetList(Optional ByVal pMOF As Short = 0) As DataTable
        Try
            Dim lQuery As String
            If pMOF = 0 Then
                ' GetIsNullForSQL supplies the database's null-replacement function name, so the
                ' text becomes a call such as Fn(s.status,0) that treats a null column as 0.
                lQuery = "select " & dbHelper.GetFieldNames(tablename, "s") & _
                            " from StatementByEmail s, Accounts a where s.acno=a.acno and " & _
                            GetIsNullForSQL() & "(s.status,0) = 0 and " & _
                            GetIsNullForSQL() & "(a.status,0) <> 9 and " & _
                            GetIsNullForSQL() & "(s.ReportType,0)=0 and " & _
                            GetIsNullForSQL() & "(s.Authorised,0)=0 "
            ElseIf pMOF = 1 Then
                lQuery = "select " & dbHelper.GetFieldNames(tablename, "s") & _
                            " from StatementByEmail s, Accounts a where s.acno=a.acno and " & _
                            GetIsNullForSQL() & "(s.status,0) = 0 and " & _
                            GetIsNullForSQL() & "(a.status,0) <> 9 and " & _
                            GetIsNullForSQL() & "(s.ReportType,0)=1 and " & _
                            GetIsNullForSQL() & "(s.Authorised,0)=0 "
            End If
            GetList = OpenDataTable(lQuery, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Soft delete: sets status 9 on every StatementByEmail row of the account instead of removing
    ''' them, and returns True whenever the update raises no error, even if no row matched.
    ''' </summary>
    Function DeleteRecord(ByVal pAcno As Double) As Boolean
        Try
            Dim lQuery As String
            lQuery = "update StatementByEmail set " & _
                            "status = 9 " & _
                            "where Acno = " & pAcno & " "
            ExecuteQuery(lQuery, True, 180)
            DeleteRecord = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The left outer join keeps every live account of the customer. StmtAcNo is null for accounts
    ''' that have no StatementByEmail row, which lets the caller tell mapped accounts from unmapped
    ''' ones.
    ''' </summary>
    Function GetAcListForMappingByCustId(ByVal pCustNo As Long, ByVal pBranchCode As Integer) As DataTable
        Dim lStr As String = ""
        Try
            lStr = "Select A.AcNo, S.AcNo as StmtAcNo,A.BranchCode,A.CurrencyCode,A.AcType,AT.AlphaCode, " & _
                "S.StatementDate,S.Frequency,S.EmailSendDate,S.Status  " & _
                "From AccountType AT, Accounts A Left Outer Join StatementByEmail S on A.AcNo=S.AcNo Where A.Status <> 9 and A.Authorised=0  " & _
                " And A.AcType=AT.Code and A.CurrencyCode=AT.CurrencyCode   And A.CustomerNumber=" & pCustNo
            ' The branch filter is applied only for a positive code other than 9999. A value of 0,
            ' a negative value or 9999 lists the customer's accounts in all branches.
            If pBranchCode > 0 And pBranchCode <> 9999 Then
                lStr = lStr & " and A.BranchCode=" & pBranchCode
            End If
            lStr = lStr & " order by A.AcNo"
            GetAcListForMappingByCustId = OpenDataTable(lStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the customer's current address through pCustEMailold, and writes the new one only
    ''' when the two differ after trimming and upper-casing.
    ''' </summary>
    Public Function UpdateCustomerEmail(ByVal pCustomerNo As Integer, ByVal pCustEMail As String, ByRef pCustEMailold As String) As Boolean
        Try
            ' Appending an empty string turns a null or Nothing result into an empty string, so
            ' the Trim and ToUpper calls below cannot fail on a missing email.
            pCustEMailold = ExecuteScalar("select  emailid from customer where  code=" & pCustomerNo, True) & ""
            If pCustEMailold.Trim.ToUpper <> pCustEMail.Trim.ToUpper Then
                Dim lStr As String
                ' Single quotes in the address are doubled so the value stays inside the SQL
                ' string literal.
                lStr = "update customer set EMailId='" & pCustEMail.Replace("'", "''") & "' where code=" & pCustomerNo
                ExecuteQuery(lStr, True, 180)
            End If
            UpdateCustomerEmail = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerEmail", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Appends one row to StatementByEmailHistory. It returns False without writing anything when
    ''' the account number is 0 or the statement date is null.
    ''' </summary>
    Function AddToStatementByEmailHistory(ByVal pAcno As Long, ByVal pStatementDate As Object, _
                                        ByVal pFrequency As Int16, ByVal pEmailSendDate As Object, _
                                        ByVal pOprator As Integer, ByVal pEntryNode As Integer, ByVal pEntryDate As Object, ByVal pStatus As Int16, _
                                        ByVal pRemarks As String, ByVal pPDFCreated As Int16, _
                                        ByVal pWorkingdate As Date) As Boolean
        Try
            If pAcno = 0 OrElse IsDateNull(pStatementDate) Then
                Return False
            End If
            Dim rs As DataTable
            Dim rsr As DataRow
            Dim lQuery As String
            ' The condition 1=2 matches no rows, so the call only loads an empty table with the
            ' history columns, ready for one new row.
            lQuery = "Select Auto,AcNo,StatementDate,Frequency,EmailSendDate,Oprator,EntryNode,EntryDate,Status,Remarks,PDFCreated,Workingdate  " & _
                "From StatementByEmailHistory Where 1=2"
            rs = OpenDataTable(lQuery, "StatementByEmailHistory", True)

            rsr = rs.NewRow
            rs.Rows.Add(rsr)
            rsr("AcNo") = pAcno
            ' The null check here always takes the value branch, because a null statement date has
            ' already returned above. The other date parameters can still become DBNull.
            rsr("StatementDate") = IIf(IsDateNull(pStatementDate), System.DBNull.Value, pStatementDate)
            rsr("Frequency") = pFrequency
            rsr("EmailSendDate") = IIf(IsDateNull(pEmailSendDate), System.DBNull.Value, pEmailSendDate)
            rsr("Oprator") = pOprator
            rsr("EntryNode") = pEntryNode
            rsr("EntryDate") = IIf(IsDateNull(pEntryDate), System.DBNull.Value, pEntryDate)
            rsr("Status") = pStatus
            ' Remarks are trimmed, and blank or Nothing remarks are stored as DBNull rather than
            ' an empty string.
            rsr("Remarks") = IIf(("" & pRemarks).Trim = "", System.DBNull.Value, ("" & pRemarks).Trim)
            rsr("PDFCreated") = pPDFCreated
            rsr("Workingdate") = pWorkingdate
            ' On Oracle, Auto is filled from a sequence. On other databases it is left unset on
            ' the new row.
            If DBType = DataBaseTypeEnum.Oracle Then
                rsr("Auto") = GetNextSequenceValue("SEQ_StatementByEmailHistory")
            End If

            AddToStatementByEmailHistory = UpdateDataTable(rs, lQuery, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddToStatementByEmailHistory", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the SMTPDetails rows that are not deleted, newest Auto first, so row 0 is the latest
    ''' configuration.
    ''' </summary>
    Function GetSMTPDetails() As DataTable
        Try
            Dim lQuery As String
            lQuery = "Select Auto,WorkingDate,ServerName,UserID,Password,PortNumber,EntryOpr,EntryNode,EntryDate,Status, " & _
                " Authorised,Supervisor,AuthoNode,AuthoDate  " & _
                "From SMTPDetails Where " & GetIsNullForSQL() & "(Status,0) <> 9 order by auto desc"
            GetSMTPDetails = OpenDataTable(lQuery, "SMTPDetails", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSMTPDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Records new SMTP settings by retiring the latest live row and adding a new one.
    ''' blnForChangePwd selects the password-change path, which is authorised at once. The other
    ''' path creates a pending row for PassRejectSMTPDetails.
    ''' </summary>
    Function SetSMTPDetails(ByVal pWorkingDate As Date, _
                            ByVal pServerName As String, ByVal pUserID As String, _
                            ByVal pOldPassword As String, ByVal pNewPassword As String, _
                            ByVal pPortNumber As Integer, ByVal pEntryOpr As Integer, _
                            ByVal pEntryNode As Integer, ByVal pEntryDate As Date, ByVal blnForChangePwd As Boolean) As Boolean
        Dim lAuto As Long = 0
        Dim rsr As DataRow
        Dim rs As DataTable
        Dim lQuery, OldPassword, NewPassword As String
        Dim ofunc As Solroza.General.clsFunctions
        Dim lTrnId As Integer
        Dim lHstRec As New StringBuilder
        Try
            lQuery = "Select Auto,WorkingDate,ServerName,UserID,Password,PortNumber,EntryOpr,EntryNode,EntryDate,Status, " & _
                " Authorised,Supervisor,AuthoNode,AuthoDate  " & _
                "From SMTPDetails Where " & GetIsNullForSQL() & "(Status,0) <> 9 order by auto desc"
            rs = OpenDataTable(lQuery, "SMTPDetails", True)
            If rs.Rows.Count > 0 Then
                ' The latest live row must be authorised. If a change is still waiting for
                ' approval, no further change is accepted.
                If rs.Rows(0).IsNull("Authorised") OrElse rs.Rows(0)("Authorised") = 0 Then
                    ErrorStr = "SMTP Details are Un-athorised"
                    Return False
                End If
            End If
            If blnForChangePwd Then
                ofunc = New Solroza.General.clsFunctions
                ' The old password is encrypted with Encrypt3Des and compared with the stored
                ' value, so stored passwords are compared in that encrypted form, never as plain
                ' text.
                OldPassword = ofunc.Encrypt3Des(Trim(pOldPassword), Solroza.General.clsFunctions.eSoftware.swCBS)
                ' When no SMTP row exists yet, the old-password check is skipped and only a
                ' non-blank new password is required.
                If rs.Rows.Count > 0 Then
                    If ("" & rs.Rows(0)("Password")) <> OldPassword Then
                        ErrorStr = "Old Password is Wrong"
                        Return False
                    Else
                        ' The retired row keeps Authorised 1 and the new row is also marked
                        ' authorised, with the entry operator as supervisor. A password change
                        ' therefore does not wait for PassRejectSMTPDetails.
                        rs.Rows(0)("Status") = 9
                        rs.Rows(0)("Authorised") = 1
                    End If
                End If
                If pNewPassword = "" Then
                    ErrorStr = "Password can not be Blank"
                    Return False
                End If
                NewPassword = ofunc.Encrypt3Des(Trim(pNewPassword), Solroza.General.clsFunctions.eSoftware.swCBS)
                rsr = rs.NewRow
                rs.Rows.Add(rsr)
                If (DBType = DataBaseTypeEnum.Oracle) Then
                    lAuto = GetNextSequenceValue("SEQ_SMtpDetails")
                    rsr("Auto") = lAuto
                End If
                rsr("Supervisor") = pEntryOpr
                rsr("AuthoNode") = pEntryNode
                rsr("AuthoDate") = pEntryDate
                rsr("Authorised") = 1
            Else
                ' Non-password path: the retired row is marked unauthorised so
                ' PassRejectSMTPDetails can find it again. Its stored encrypted password is
                ' carried over, so only the server, user and port change.
                If rs.Rows.Count > 0 Then
                    rs.Rows(0)("Status") = 9
                    rs.Rows(0)("Authorised") = 0
                    NewPassword = rs.Rows(0)("Password") & ""

                Else
                    ' With no previous row there is no password to carry over, so a new one must
                    ' be supplied and encrypted.
                    If pNewPassword = "" Then
                        ErrorStr = "New Password can not be Blank"
                        Return False
                    End If
                    ofunc = New Solroza.General.clsFunctions
                    NewPassword = ofunc.Encrypt3Des(Trim(pNewPassword), Solroza.General.clsFunctions.eSoftware.swCBS)
                End If
                rsr = rs.NewRow
                rs.Rows.Add(rsr)
                If (DBType = DataBaseTypeEnum.Oracle) Then
                    lAuto = GetNextSequenceValue("SEQ_SMtpDetails")
                    rsr("Auto") = lAuto
                End If
                ' The new row stays unauthorised until PassRejectSMTPDetails approves or rejects
                ' it.
                rsr("Authorised") = 0
            End If
            ' Password changes are logged at once in ChangeHistory under a batch number from
            ' dRunningNumbers. Old and new values come from rs.Rows(0) and NewPassword, and
            ' FirstCode holds the Auto of rs.Rows(0).
            If blnForChangePwd Then
                Dim ord As New dRunningNumbers
                lTrnId = ord.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                lHstRec.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, " & _
                               "FirstCode,  SecondCode, " & _
                               "Node) " & _
                               " Values (9999, " & lTrnId & ", " & 524 & ", " & _
                               "4, '" & SqlText(rs.Rows(0)("Password")) & "', 'Old Password : " & SqlText(rs.Rows(0)("Password")) & "', " & _
                               "'" & SqlText(NewPassword) & "' , 'New Password : " & SqlText(NewPassword) & "' , 0, 0, " & _
                               "'" & GetDateStringForSQL(pWorkingDate, False) & "', " & pEntryOpr & ", " & pEntryOpr & ", 1, " & rs.Rows(0)("Auto") & ",0 , " & pEntryNode & ")")
                ExecuteQuery(lHstRec.ToString, True, 180)
            End If
            ' The fields below are shared by both paths. Status 0 makes the new row the live one
            ' that GetSMTPDetails returns first.
            rsr("Password") = NewPassword

            rsr("ServerName") = pServerName
            rsr("UserID") = pUserID
            rsr("PortNumber") = pPortNumber
            rsr("WorkingDate") = pWorkingDate
            rsr("EntryOpr") = pEntryOpr
            rsr("EntryNode") = pEntryNode
            rsr("EntryDate") = pEntryDate
            rsr("Status") = 0
            ' A single UpdateDataTable call writes both the retired row's changes and the new row.
            SetSMTPDetails = UpdateDataTable(rs, lQuery, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetSMTPDetails", gModuleName, True)
        Finally
            ofunc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves or rejects the pending SMTP change. Pending rows are those with Authorised 0: the
    ''' new row from SetSMTPDetails and, when one existed, the row it retired.
    ''' </summary>
    Public Function PassRejectSMTPDetails(ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pAuthoEnum As TransactionPassRejectEnum) As Boolean
        Dim rs As DataTable
        Dim lQuery As String
        Dim lHstRec As New StringBuilder
        ' The working date is read before the Try block, so a failure there reaches the caller
        ' without the LANVOVEXError wrapping.
        Dim lWkdt As Date = getBankWorkingDate()
        Dim lTrnId As Integer
        Try
            ' Newest Auto first, so row 0 is the new pending row and row 1 the retired one. For
            ' example, with a new row Auto 12 at Status 0 and a retired row Auto 11 at Status 9,
            ' row 0 is 12 and row 1 is 11.
            lQuery = "Select Auto,WorkingDate,ServerName,UserID,Password,PortNumber,EntryOpr,EntryNode,EntryDate,Status, " & _
                " Authorised,Supervisor,AuthoNode,AuthoDate  " & _
                "From SMTPDetails Where " & GetIsNullForSQL() & "(Authorised,0) = 0 order by auto desc"
            rs = OpenDataTable(lQuery, "SMTPDetails", True)
            If rs.Rows.Count = 0 Then
                ErrorStr = "Data not found for authorisation"
                Return False
            End If
            If pAuthoEnum = TransactionPassRejectEnum.Pass Then
                ' The operator who entered the change cannot approve it. A null EntryOpr skips
                ' this check.
                If Not rs.Rows(0).IsNull("EntryOpr") AndAlso rs.Rows(0)("EntryOpr") = pSpr Then
                    ErrorStr = "Entry and authorisation operator can not be same"
                    Return False
                Else
                    Dim ord As New dRunningNumbers
                    lTrnId = ord.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                    For i As Integer = 0 To rs.Rows.Count - 1
                        ' History is written only when a retired row exists. Old values come from
                        ' row 1 and new values from row 0 for field codes 2, 3 and 5, all in one
                        ' batch with FirstCode set to row 0's Auto (12 in the example above).
                        If i = 1 Then
                            lHstRec.Length = 0
                            lHstRec.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, " & _
                             " FirstCode, SecondCode, " & _
                             "Node) " & _
                             " Values (9999, " & lTrnId & ", " & 524 & ", " & _
                             "2, '" & SqlText(rs.Rows(i)("ServerName")) & "', 'Old ServerName : " & SqlText(rs.Rows(i)("ServerName")) & "', " & _
                              "'" & SqlText(rs.Rows(0)("ServerName")) & "' , 'New ServerName : " & SqlText(rs.Rows(0)("ServerName")) & "' , 0, 0, " & _
                              "'" & GetDateStringForSQL(lWkdt, False) & "', " & rs.Rows(0)("EntryOpr") & ", " & pSpr & ", 1, " & rs.Rows(0)("Auto") & ",0 , " & rs.Rows(i)("EntryNode") & ")")
                            ExecuteQuery(lHstRec.ToString, True, 180)
                            lHstRec.Length = 0
                            lHstRec.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, " & _
                             " FirstCode, SecondCode, " & _
                             "Node) " & _
                             " Values (9999, " & lTrnId & ", " & 524 & ", " & _
                             "3, '" & SqlText(rs.Rows(i)("UserID")) & "', 'Old UserID : " & SqlText(rs.Rows(i)("UserID")) & "', " & _
                              "'" & SqlText(rs.Rows(0)("UserID")) & "' , 'New UserID : " & SqlText(rs.Rows(0)("UserID")) & "' , 0, 0, " & _
                              "'" & GetDateStringForSQL(lWkdt, False) & "', " & rs.Rows(0)("EntryOpr") & ", " & pSpr & ", 1, " & rs.Rows(0)("Auto") & ",0 , " & rs.Rows(i)("EntryNode") & ")")
                            ExecuteQuery(lHstRec.ToString, True, 180)
                            lHstRec.Length = 0
                            lHstRec.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, " & _
                             " FirstCode, SecondCode, " & _
                             "Node) " & _
                             " Values (9999, " & lTrnId & ", " & 524 & ", " & _
                             "5, '" & SqlText(rs.Rows(i)("PortNumber")) & "', 'Old PortNumber : " & SqlText(rs.Rows(i)("PortNumber")) & "', " & _
                              "'" & SqlText(rs.Rows(0)("PortNumber")) & "' , 'New PortNumber : " & SqlText(rs.Rows(0)("PortNumber")) & "' , 0, 0, " & _
                              "'" & GetDateStringForSQL(lWkdt, False) & "', " & rs.Rows(0)("EntryOpr") & ", " & pSpr & ", 1, " & rs.Rows(0)("Auto") & ",0 , " & rs.Rows(i)("EntryNode") & ")")
                            ExecuteQuery(lHstRec.ToString, True, 180)

                        End If
                        ' Every pending row gets the supervisor stamp and Authorised 1. The
                        ' retired row keeps Status 9, so it stays out of GetSMTPDetails.
                        rs.Rows(i)("Supervisor") = pSpr
                        rs.Rows(i)("AuthoNode") = pAuthoNode
                        rs.Rows(i)("AuthoDate") = Now()
                        rs.Rows(i)("Authorised") = 1
                    Next
                End If
            ElseIf pAuthoEnum = TransactionPassRejectEnum.Reject Then
                ' Reject path: new rows (Status 0 or null) are deleted, and each retired row
                ' (Status 9) becomes live and authorised again. In the example, Auto 12 is removed
                ' and Auto 11 is restored.
                For i As Integer = 0 To rs.Rows.Count - 1
                    If rs.Rows(i).IsNull("Status") OrElse rs.Rows(i)("Status") = 0 Then
                        ' The rows were loaded from the database, so Delete only marks them
                        ' deleted and the Rows count does not change during the loop.
                        ' UpdateDataTable then removes them.
                        rs.Rows(i).Delete()
                    ElseIf rs.Rows(i)("Status") = 9 Then
                        rs.Rows(i)("Authorised") = 1
                        rs.Rows(i)("Status") = 0
                    End If
                Next
            End If

            ' For any pAuthoEnum other than Pass or Reject, no row is changed before this call.
            PassRejectSMTPDetails = UpdateDataTable(rs, lQuery, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectSMTPDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string, and quotes are doubled so
    ''' the value can sit inside a SQL string literal.
    ''' </summary>
    Private Shared Function SqlText(ByVal pValue As Object) As String
        Return Convert.ToString(pValue).Replace("'", "''")
    End Function
    ''' <summary>
    ''' Returns the latest EmailSendDate across all statement rows. When there are no rows or the
    ''' maximum is null, it returns Nothing, which a DateTime receives as its default value.
    ''' </summary>
    Function GetLastEmailSentDate() As DateTime
        Try
            Dim lStr As String, ldate As Object
            lStr = "Select max(EmailSendDate) FROM StatementByEmail"
            ldate = ExecuteScalar(lStr, True)
            If IsDBNull(ldate) OrElse IsDateNull(ldate) Then
                Return Nothing
            Else
                Return ldate
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastEmailSentDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists live accounts with Authorised 0 whose customer belongs to pBranchCode, with account
    ''' types from pFromAcType to pToAcType inclusive (BETWEEN). Each row carries the branch name
    ''' and email and the customer's email.
    ''' </summary>
    Function GetListToSendCircular(ByVal pBranchCode As Integer, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pBaseType As Int16) As DataTable
        Dim lStr As String = ""
        Try
            ' The base-type filter is added only for a positive pBaseType. A value of 0 includes
            ' every base type.
            If pBaseType > 0 Then
                lStr = " and a.basetype=" & pBaseType
            End If
            Dim lQuery As String = "select a.branchcode,b.name as branchname,b.email as branchemail, a.acno,c.code as CustCode,c.emailid as CustEmail,a.Name AcName  " & _
                                "from accounts a, Customer c, branchmaster b  " & _
                                "where c.branchcode=" & pBranchCode & " and a.status<>9 and a.authorised=0  " & _
                                "and a.actype between " & pFromAcType & " and " & pToAcType & " and  a.customernumber=c.code and c.branchcode=b.code  " & _
                                lStr & " order by a.acno"
            GetListToSendCircular = OpenDataTable(lQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSendCircular", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' URLSMSParameters is read as a single row with Auto 1. An empty table means no parameters
    ''' have been saved.
    ''' </summary>
    Function GetURLSMSParameters() As DataTable
        Try
            Dim lQuery As String
            lQuery = "select Auto,OwnerName,APIUserID,APIPassword,OwnerNamePromo,APIUserIDPromo,APIPasswordPromo,EntryOpr,EntryDate,EntryNode,LastCorrOpr,LastCorrDate,LastCorrNode,UserID,UPassword " & _
                        " from URLSMSParameters Where Auto=1"
            GetURLSMSParameters = OpenDataTable(lQuery, "URLSMSParameters", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetURLSMSParameters", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves the caller's table against the same Auto=1 query used by GetURLSMSParameters.
    ''' </summary>
    Function SetURLSMSParameters(ByRef dt As DataTable) As Boolean
        Try
            Dim lQuery As String
            lQuery = "select Auto,OwnerName,APIUserID,APIPassword,OwnerNamePromo,APIUserIDPromo,APIPasswordPromo,EntryOpr,EntryDate,EntryNode,LastCorrOpr,LastCorrDate,LastCorrNode,UserID,UPassword " & _
                        " from URLSMSParameters Where Auto=1"
            SetURLSMSParameters = UpdateDataTable(dt, lQuery, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetURLSMSParameters", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Inserts a HistoryofStatementByEmail row with status 1, storing pStatus in the Disabled
    ''' column. It then returns the row's Auto through pAuto, and returns False for account 0
    ''' without writing.
    ''' </summary>
    Function CreateHistoryForCorrection(ByVal pAcno As Long, ByVal pTrnDate As Object, ByVal pFrequency As Int16, _
                                        ByVal pEmailid As String, ByVal pCustNo As Integer, _
                                        ByVal pPayDueDateDate As Object, ByVal pStatus As Int16, ByRef pAuto As Integer, _
                                        ByVal pAdditionalEmailId As String) As Boolean
        Try
            Try
                If pAcno = 0 Then
                    Return False
                End If
                Dim rs As DataTable
                Dim rsr As DataRow
                Dim lQuery As String
                Dim lRet As Object
                lQuery = "Select Auto,trnDate,ACNo,CustNo,emailid,Frequency,PaymentDuedate,Disabled,status,AdditionalEmailId  " & _
                    "From HistoryofStatementByEmail Where 1=2"
                ' The condition 1=2 loads only the column layout, so the table holds just the row
                ' added below.
                rs = OpenDataTable(lQuery, "HistoryofStatementByEmail", True)

                rsr = rs.NewRow
                rs.Rows.Add(rsr)
                rsr("trnDate") = pTrnDate
                rsr("ACNo") = pAcno
                rsr("CustNo") = pCustNo
                rsr("emailid") = pEmailid
                rsr("AdditionalEmailId") = pAdditionalEmailId
                rsr("Frequency") = pFrequency
                rsr("PaymentDuedate") = pPayDueDateDate
                rsr("Disabled") = pStatus
                rsr("status") = 1
                If DBType = DataBaseTypeEnum.Oracle Then
                    rsr("Auto") = GetNextSequenceValue("SEQ_StmtByEmailAlert")
                End If
                ' On databases other than Oracle, Auto is not set on the row, so the value is read
                ' back by the query below instead of from rsr.
                UpdateDataTable(rs, lQuery, False)
                ' The null-replacement around max(Auto) gives 0 when no row matches the account,
                ' customer, status 1 and transaction date. When several rows match, the highest
                ' Auto is returned.
                lQuery = " select " & GetIsNullForSQL() & "(max(Auto),0) as Auto from HistoryofStatementByEmail where " & _
                                    "Acno=" & pAcno & " and Custno=" & pCustNo & " and status=1 and trndate = '" & GetDateStringForSQL(pTrnDate, False) & "'"
                lRet = ExecuteScalar(lQuery, True)
                ' pAuto also falls back to 0 when ExecuteScalar returns Nothing. Any other result
                ' is converted implicitly to Integer.
                If IsNothing(lRet) Then
                    pAuto = 0
                Else
                    pAuto = lRet
                End If
                Return True
            Catch ex As Exception
                Throw LANVOVEXError(ex, "CreateHistoryForCorrection", gModuleName, True)
            End Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateHistoryForCorrection", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status 1 on history row pRefAuto. When pIsUpdation is True, it copies that history
    ''' row's frequency, disabled flag, due date and email addresses back into the StatementByEmail
    ''' row with the same Auto and account.
    ''' </summary>
    Function UpdateHistoryForRejection(ByVal pRefAuto As Integer, ByVal pIsUpdation As Boolean) As Boolean
        Try
            Try
                Dim lQuery As String
                lQuery = "update HistoryofStatementByEmail set Status = 1 where auto = " & pRefAuto
                ExecuteQuery(lQuery, True, 180)
                If pIsUpdation Then
                    ' Oracle gets a correlated-subquery UPDATE, and other databases get the UPDATE
                    ' ... FROM join form. Both forms touch only the row whose Auto equals
                    ' pRefAuto.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        lQuery = "update StatementByEmail  s set (s.frequency,s.status,s.paymentduedate,s.emailid,s.AdditionalEmailId) =  " & _
                                    "(select h.frequency,h.disabled,h.paymentduedate,h.emailid,h.AdditionalEmailId " & _
                                    "from HistoryofStatementByEmail h where s.acno = h.acno and s.auto = h.auto and s.auto = " & pRefAuto & " )  "
                    Else
                        lQuery = "update s set frequency = h.frequency,status = h.disabled,paymentduedate=h.paymentduedate," & _
                                    "emailid = h.emailid,AdditionalEmailId = h.AdditionalEmailId  " & _
                                " from StatementByEmail s,HistoryofStatementByEmail h " & _
                                " where s.auto = h.auto and s.acno=h.acno and s.auto = " & pRefAuto
                    End If
                    ExecuteQuery(lQuery, True, 180)
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "UpdateHistoryForRejection", gModuleName, True)
            End Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateHistoryForRejection", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of the single history row with the given Auto, or an empty table when
    ''' none exists.
    ''' </summary>
    Public Function GetRecordHistoryStatementByEmail(ByVal pStmtRefAuto As Integer) As DataTable
        Try
            Dim lQuery As String = "Select * from HistoryofStatementByEmail where Auto=" & pStmtRefAuto
            Dim rs As DataTable
            rs = OpenDataTable(lQuery, "", True)
            GetRecordHistoryStatementByEmail = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordHistoryStatementByEmail", gModuleName, True)

        End Try
    End Function
End Class
