' Authorises or rejects pending edits to a user record, checks whether a user may log in or change
' a password, and checks whether a user and terminal may run a given option. It also finds and
' lists users. Pass and Reject share one flow. GetRecord(code) reloads the stored row, the pending
' correction batch is found through dChangeHistory and marked, the row is saved with
' InsertUpdateRecord, and the matching CashierAccounts row is then updated. Find, IsFunctionValid
' and CheckLevels call GetRecord and so replace the loaded record, which later calls then work on.
' The validation methods report their reasons through ErrorStr, and every failure is rethrown
' through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports iCBSData = Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient

Partial Public Class bUsers
    Inherits BusinessCommon
    Implements IDisposable

#Region "AutoCode declarations"

    ''' <summary>
    ''' Authorises the pending edit and returns True once the user row is saved, whether or not a
    ''' cashier row exists. It returns False when GetRecord finds no record or the save fails. In
    ''' those cases CashierAccounts and the new ChangeHistory rows are left untouched.
    ''' </summary>
    Public Function Pass(ByVal BranchID As Integer, Optional ByVal AuthOption As EnumClass.AuthoIDEnum = 0) As Boolean

        Dim History As New Solroza.Banking.CBS.CBSData.dChangeHistory
        Dim AuthorisedByOld As Integer
        Try
            Pass = False
            ' GetRecord reloads every field from the stored row, which would overwrite the
            ' supervisor the caller set. So it is kept here and written back after the reload.
            AuthorisedByOld = AuthorisedBy

            blnPass = False
            blnReject = False

            If GetRecord(code) Then
                blnPass = True

                'Pass actual record
                AuthorisedBy = AuthorisedByOld
                Authorised = 1
                EditWhileLogOut = True
                ' A fresh batch number from the running numbers is the BatchId of the
                ' ChangeHistory rows inserted below, so the old teller account entries are grouped
                ' apart from the correction batch being authorised.
                lBatchID = GetCorrectionBatchID()
                Dim rstTemp As DataTable
                Dim obj As New Solroza.Banking.CBS.CBSData.dChangeHistory()
                ' The first row's BatchId is the pending correction batch for this user and
                ' branch. When no row comes back, nothing is marked and the save still goes ahead.
                rstTemp = obj.GetListForUserCorrection(CType(code, Short), BranchCode)
                Dim lngCorrBatchId As Long = 0
                If Not rstTemp Is Nothing Then
                    If rstTemp.Rows.Count > 0 Then
                        lngCorrBatchId = rstTemp.Rows(0)("BatchId")
                        ' The fifth argument is False here and True in Reject, so the same call
                        ' marks the batch for both outcomes.
                        History.MarkhistoryAutho(lngCorrBatchId, BranchCode, AuthorisedByOld, CorrectedAuthoNode, False, code, Nothing, Nothing, "")
                    End If
                End If
                rstTemp = Nothing
                ' The update writes the reloaded values with Authorised = 1 and the restored
                ' AuthorisedBy, so only the authorisation fields differ from the stored row.
                If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then

                    ''Marking the Cashier Account Entry inactive
                    Dim rsGen As New DataTable
                    Dim dbCashier As New Solroza.Banking.CBS.CBSData.dCashierAccounts
                    ' The cashier row is keyed by the user's own code, so CashierID equals code.
                    rsGen = CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).OpenDataTable("Select * From CashierAccounts where CashierID = " & code & " ", rsGen, "", True)

                    If rsGen.Rows.Count >= 1 Then

                        ' A cashier row whose branch differs from the user's current BranchCode
                        ' means the user now belongs to another branch. That row's teller account
                        ' is always cleared.
                        If BranchCode <> rsGen.Rows(0)("BranchCode") Then
                            ' The old teller account is written to ChangeHistory only when
                            ' ModificationDate holds a date. Otherwise only the status update
                            ' runs.
                            If IsDate(ModificationDate) Then
                                ' Oracle joins strings with ||, while the other branch uses +, so
                                ' the same history row needs two texts.
                                If CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                    ' Copies the cashier's current tellerglacno as the old value
                                    ' into ChangeHistory under batch lBatchID, with
                                    ' AuthorisedByOld as supervisor. This must run before the
                                    ' update below clears the account, or NULL would be recorded.
                                    dbCashier.ExecuteQueryData("insert into ChangeHistory " & _
                                             "(BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, " & _
                                             "newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, " & _
                                             "Supervisor, Authorised, FirstCode, SecondCode, Node) " & _
                                              "Select BranchCode, " & lBatchID & ", 1234 , 4 , tellerglacno, " & _
                                             "'User Old A/c No : ' || cast(tellerglacno as varchar(20)), NULL , 'New Value : ' , " & _
                                             "0, 0, '" & CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).GetDateStringForSQL(CDate(ModificationDate), False) & "', EntryOpr as Operator, " & _
                                               AuthorisedByOld & " as Supervisor, 1 as Authorised, Auto as FirstCode, cashierid as SecondCode, Entrynode from cashieraccounts where Cashierid=" & code & "" & _
                                                           "")
                                Else
                                    dbCashier.ExecuteQueryData("insert into ChangeHistory " & _
                                     "(BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, " & _
                                     "newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, " & _
                                     "Supervisor, Authorised, FirstCode, SecondCode, Node) " & _
                                     "Select BranchCode, " & lBatchID & ", 1234 , 4 , tellerglacno, " & _
                                     "'User Old A/c No : ' + cast(tellerglacno as varchar(20)), NULL , 'New Value : ' , " & _
                                         "0, 0, '" & CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).GetDateStringForSQL(CDate(ModificationDate), False) & "', EntryOpr as Operator, " & _
                                           AuthorisedByOld & " as Supervisor, 1 as Authorised, Auto as FirstCode, cashierid as SecondCode, Entrynode from cashieraccounts where Cashierid=" & code & "" & _
                                                       "")
                                End If
                            End If

                            ' A cashier row from another branch gets status 2 and its teller
                            ' account removed in one statement.
                            dbCashier.ExecuteQueryData("Update CashierAccounts set Status = 2 , TellerGLAcno = NULL where CashierID = " & code & "")
                        Else
                            If IsDate(ModificationDate) Then
                                If CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                    dbCashier.ExecuteQueryData("insert into ChangeHistory " & _
                                             "(BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, " & _
                                             "newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, " & _
                                             "Supervisor, Authorised, FirstCode, SecondCode, Node) " & _
                                              "Select BranchCode, " & lBatchID & ", 1234 , 4 , tellerglacno, " & _
                                             "'User Old A/c No : ' || cast(tellerglacno as varchar(20)), NULL , 'New Value : ' , " & _
                                             "0, 0, '" & CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).GetDateStringForSQL(CDate(ModificationDate), False) & "', EntryOpr as Operator, " & _
                                               AuthorisedByOld & " as Supervisor, 1 as Authorised, Auto as FirstCode, cashierid as SecondCode, Entrynode from cashieraccounts where Cashierid=" & code & "" & _
                                                           "")
                                Else
                                    dbCashier.ExecuteQueryData("insert into ChangeHistory " & _
                                            "(BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, " & _
                                            "newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, " & _
                                            "Supervisor, Authorised, FirstCode, SecondCode, Node) " & _
                                            "Select BranchCode, " & lBatchID & ", 1234 , 4 , tellerglacno, " & _
                                            "'User Old A/c No : ' + cast(tellerglacno as varchar(20)), NULL , 'New Value : ' , " & _
                                            "0, 0, '" & CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).GetDateStringForSQL(CDate(ModificationDate), False) & "', EntryOpr as Operator, " & _
                                              AuthorisedByOld & " as Supervisor, 1 as Authorised, Auto as FirstCode, cashierid as SecondCode, Entrynode from cashieraccounts where Cashierid=" & code & "" & _
                                                          "")
                                End If
                            End If
                            ' A cashier row in the same branch always gets status 2, but keeps its
                            ' teller account unless CashierType is 0.
                            dbCashier.ExecuteQueryData("Update CashierAccounts set Status = 2 where CashierID = " & code & "")
                            If CashierType = 0 Then
                                dbCashier.ExecuteQueryData("Update CashierAccounts set Tellerglacno = NULL where CashierID = " & code & "")
                            End If
                        End If
                    End If
                    Pass = True
                Else
                    Exit Function
                End If
            End If
            Exit Function

        Catch ex As Exception
            ' Every exception is wrapped with the method name and module name before it goes to
            ' the caller.
            Throw basGen.LANVOVEXError(ex, "Pass", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Rejects the pending edit. It restores the old field values from the correction batch,
    ''' reloads them, marks the user with Indicator 9 unless this is a delete authorisation, saves
    ''' the row as authorised, and sets the cashier row to status 9. It returns False when no record
    ''' is found or the save fails.
    ''' </summary>
    Public Function Reject(ByVal BranchID As Integer, Optional ByVal AuthOption As EnumClass.AuthoIDEnum = 0) As Boolean
        Dim History As New Solroza.Banking.CBS.CBSData.dChangeHistory
        Dim AuthorisedByOld As Integer
        Try
            Reject = False
            AuthorisedByOld = AuthorisedBy
            blnPass = False
            blnReject = False
            If GetRecord(code) Then
                Dim rstTemp As DataTable
                Dim obj As New Solroza.Banking.CBS.CBSData.dChangeHistory()
                rstTemp = obj.GetListForUserCorrection(CType(code, Short), BranchCode)
                Dim lngCorrBatchId As Long = 0
                If Not rstTemp Is Nothing Then
                    If rstTemp.Rows.Count > 0 Then
                        lngCorrBatchId = rstTemp.Rows(0)("BatchId")
                        ' The batch is marked rejected only when writing back the old values
                        ' succeeded. If that save fails, the history stays unmarked but the rest
                        ' of Reject still runs.
                        If ReverseOldUserValues(lngCorrBatchId, BranchCode, code, AuthorisedByOld) Then
                            History.MarkhistoryAutho(lngCorrBatchId, BranchCode, AuthorisedByOld, CorrectedAuthoNode, True, code, Nothing, Nothing, "")
                        End If
                    End If
                End If
                rstTemp = Nothing

                ' Reloading picks up the values ReverseOldUserValues just stored, so the save
                ' below keeps them rather than the rejected edit.
                GetRecord(code)
                ' Indicator 9 makes IsValidUser refuse the user. For a delete authorisation the
                ' reloaded Indicator is kept as it stands.
                If AuthOption <> EnumClass.AuthoIDEnum.DeleteAuthorisation Then
                    Indicator = 9
                End If

                blnReject = True
                AuthorisedBy = AuthorisedByOld
                Authorised = 1
                If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then

                    ''Marking the Cashier Account Entry inactive
                    Dim rsGen As New DataTable
                    Dim dbCashier As New Solroza.Banking.CBS.CBSData.dCashierAccounts
                    rsGen = CType(dbCashier, Solroza.Banking.CBS.CBSData.DataCommon).OpenDataTable("Select * From CashierAccounts where CashierID = " & code & " ", rsGen, "", True)

                    ' Exactly one cashier row is needed here, while Pass acts on one or more, so
                    ' duplicate cashier rows leave the status unchanged on reject.
                    If rsGen.Rows.Count = 1 Then
                        dbCashier.ExecuteQueryData("Update CashierAccounts set Status = 9 where CashierID = " & code & "")
                    End If

                    ' Unlike Pass, EditWhileLogOut is set only after a successful save.
                    EditWhileLogOut = True
                    Reject = True
                Else
                    Exit Function
                End If
            End If
            Exit Function

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Reject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the trimmed branch name, or an empty string when no branch has that id.
    ''' </summary>
    Public Function GetBranchName(ByVal iBranchId As Integer) As String

        Dim strBranchName As String
        Dim oBank As New bBranchMaster

        Try
            strBranchName = ""
            If (oBank.GetRecord(iBranchId)) = True Then
                strBranchName = Trim(oBank.Name)
            End If

            GetBranchName = strBranchName
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBranchName", g_modName)
        Finally
            oBank = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The due date is ChangeFrequency days after CreationDate when updating, or after the working
    ''' date of LogInBranch otherwise. For example, with CreationDate 1 January, a frequency of 30
    ''' and a working date of 5 February, the due date is 31 January. That is before 5 February, so
    ''' Msg0032 is appended and False is returned.
    ''' </summary>
    Private Function IsValidPwdDueDate(ByRef UpdateMode As Boolean) As Boolean

        Dim DueDate As Date
        Dim CheckFrom As Date
        IsValidPwdDueDate = True

        ' The working date of the login branch, not the system clock, is the reference for both
        ' cases.
        CheckFrom = FetchWorkingDate(LogInBranch)
        If UpdateMode = True Then
            DueDate = DateAdd(DateInterval.Day, ChangeFrequency, CreationDate)
        Else
            DueDate = DateAdd(DateInterval.Day, ChangeFrequency, CheckFrom)
        End If

        If DueDate < CheckFrom Then
            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0032") & "|"
            IsValidPwdDueDate = False
        End If

    End Function

#End Region

#Region "Corrections Procuders/functions Above"

    ''' <summary>
    ''' Checks the loaded record and gathers every failed rule, so the result is False if any check
    ''' fails. Msg0033 and Msg0015 replace ErrorStr instead of appending, so a disabled user reports
    ''' only Msg0015, without the trailing "|".
    ''' </summary>
    Public Function IsValidUser(Optional ByRef lgCurrentBr As Object = Nothing) As Boolean

        Dim blnResult As Boolean

        blnResult = True
        If Me.Indicator = 9 Then
            blnResult = False
            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0033") & "|"
        End If

        If Me.Authorised = 0 Then
            blnResult = False
            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0012") & "|" 'The selected record is unauthorised
        End If
        If Me.Disabled <> 0 Then
            blnResult = False
            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0015") '"User disabled"
        End If

        'Don't allow any other branch user to login into the present Bank
        If IsNothing(lgCurrentBr) = False Then
            ' Val reads the leading number of the branch argument, so "12" matches branch 12. A
            ' text with no leading digits gives 0 and matches only branch 0.
            If Me.mvarBranchCode <> Val(lgCurrentBr) Then
                blnResult = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0034") & "|"
            End If
        End If

        IsValidUser = blnResult

    End Function
#End Region

    ''This function is used for validating record in Password Change Transaction
    Public Function IsValidUserTr() As Boolean

        ' Used for password changes. It needs an authorised record (Authorised exactly 1), a
        ' LogOut value that is not Nothing, and Indicator 0. Each failure appends its own fixed
        ' text to ErrorStr.
        Dim blnResult As Boolean

        blnResult = True

        If Me.Authorised <> 1 Then
            blnResult = False
            ErrorStr = ErrorStr & "User is un-authorised" & "|" 'The selected record is unauthorised
        End If

        If IsNothing(Me.LogOut) = True Then
            blnResult = False
            ErrorStr = ErrorStr & "Log Out is Not Null" & "|"
        End If

        If Me.Indicator <> 0 Then
            blnResult = False
            ErrorStr = ErrorStr & "indicator is Not 0" & "|"
        End If

        Return blnResult

    End Function

#Region "Find Function"
    'Find a User by alpha
    '============================================================================================
    Public Function Find(ByVal UserAlpha As String) As Boolean
        ' The data layer fills lCode through its ByRef argument. The record for that code is then
        ' loaded, and the result of GetRecord is not checked, so Find returns True once the alpha
        ' code is known.
        Dim db As New Solroza.Banking.CBS.CBSData.dUsers
        Dim lCode As Integer
        Try
            If db.Find(UserAlpha, lCode) = True Then
                Find = True
                GetRecord(lCode)
            Else
                Find = False
            End If
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "Find", g_modName)
        End Try
    End Function

#End Region

#Region "Get List Function"

    ' List of User in the Particular Branch
    '============================================================================================
    Public Function GetList(ByVal LstOrder As EnumClass.spOrder, ByVal blnInclDeletedUsers As Boolean, ByVal blnInclDisabledUsers As Boolean, Optional ByRef lgBranchId As Object = Nothing, Optional ByVal iCond As String = "") As DataTable

        ' With no branch given, Nothing is passed, and iCond goes through unchanged as an extra
        ' condition.
        Dim db As New Solroza.Banking.CBS.CBSData.dUsers
        Dim rsGen As New DataTable
        Try
            If IsNothing(lgBranchId) = True Then
                rsGen = db.GetList(LstOrder, blnInclDeletedUsers, blnInclDisabledUsers, Nothing, iCond)
            Else
                rsGen = db.GetList(LstOrder, blnInclDeletedUsers, blnInclDisabledUsers, lgBranchId, iCond)
            End If
            Return rsGen
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetList", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

#End Region
    Public Function GetListOfAllFields() As DataTable
        Try
            Dim db As New Solroza.Banking.CBS.CBSData.dUsers
            ' An empty condition string is passed, so no extra filter is added.
            Return db.GetListOfAllFields("")
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetListOfAllFields", g_modName)
        End Try
    End Function
#Region "Function AllowRun..."
    'Checks whether the current User and Terminal have right to run the module
    '============================================================================================
    ' Checks if the command button triggering the function can be seen by the User
    ' pOptionId is the CBS Option Serial No.
    '============================================================================================
    Public Function AllowRun(ByVal pOptionId As Integer, ByVal pUserLevel As Short, ByVal pTermLevel As Short, ByRef outModuleCode As Integer) As Boolean
        Try
            Dim rights As Short
            Dim oOptionList As New bOptionList
            ' The option is looked up by its program id. Every later check reads the rights
            ' strings and flags of that option record.
            Dim blnDataExist As Boolean = oOptionList.GetRecordByProgID(pOptionId)
            If blnDataExist = False Then
                'Can't find Module record
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0035") & "|"
                AllowRun = False
                Exit Function
            Else
                ' The module code is set as soon as the option is found, so the caller receives it
                ' even when the run is refused below.
                outModuleCode = oOptionList.Code
                ' The checks run in a fixed order: bank permission, user level, then terminal
                ' level. ErrorStr holds only the message of the first check that fails, because
                ' each message replaces it.
                If oOptionList.AllowedByBank = 0 Then
                    'Option disabled by Admin
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0036") & "|"
                    AllowRun = False
                Else
                    'Check if user level has rights
                    If pUserLevel = 0 Then
                        'User hasn't logged in
                        ErrorStr = "Given user is not authorised to run this option"
                        AllowRun = False
                        Exit Function
                    Else
                        ' The rights string holds one digit per level, and the level is its
                        ' 1-based position. For example, with UserRights "1010", level 2 reads
                        ' "0" and is refused, while level 3 reads "1" and is allowed. A level
                        ' past the end gives "" and Val gives 0, so it is refused. A negative
                        ' level makes Mid throw, and the error is rethrown through LANVOVEXError.
                        rights = Val(Mid(oOptionList.UserRights, pUserLevel, 1))
                        If rights = 0 Then
                            'User level disallows
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0037") & "|"
                            AllowRun = False
                        Else
                            'Check if terminal level has rights
                            If pTermLevel = 0 Then
                                'Terminal disallows
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0038") & "|"
                                AllowRun = False
                                Exit Function
                            Else
                                ' TermRights are read by terminal level in the same
                                ' one-digit-per-level way as UserRights.
                                rights = Val(Mid(oOptionList.TermRights, pTermLevel, 1))
                                If rights = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0038") & "|"
                                    AllowRun = False
                                Else
                                    AllowRun = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AllowRun", g_modName)
        End Try
    End Function

    'Checks whether the specified User and Terminal have right to run the module
    'Includes check for 9999 AcNo
    '============================================================================================
    Public Function IsFunctionValid(ByVal iModule As Integer, ByVal iUser As Integer, _
                            ByVal iTerminal As Short, ByVal iBranchCode As Integer, _
                            ByRef iAcno As Double) As Boolean

        ' Does the same rights checks as AllowRun, but finds the option by module code and the
        ' user and terminal by their codes. It then checks that the account's branch may be worked
        ' from iBranchCode.
        Dim bnk As bBranchMaster
        Dim Mdl As bOptionList
        Dim Trml As bTerminals
        Dim rights As Short
        Dim ret As Boolean
        Dim UserLevel As Short
        Dim TermLevel As Short

        Try
            Trml = New bTerminals
            Mdl = New bOptionList
            bnk = New bBranchMaster

            ' ErrorStr is cleared first, so after a refusal it holds only the reason for that
            ' refusal.
            ErrorStr = ""

            ' Any zero among module, terminal, user or branch code ends the check at once, before
            ' anything is loaded.
            If iModule = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0039") & "|"
                Return False
            End If

            If iTerminal = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0040") & "|"
                Return False
            End If

            If iUser = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0041") & "|"
                Return False
            End If

            If iBranchCode = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0042") & "|"
                Return False
            End If
            ret = Trml.GetRecord(iTerminal, False)
            If Not ret Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0043") & "|"
                Return False
            Else
                TermLevel = Trml.Level
                Trml = Nothing
            End If

            ' Loading the user replaces the record held by this object. After the call, the fields
            ' describe iUser.
            ret = GetRecord(iUser)
            If Not ret Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0044") & "|"
                Return False
            Else
                UserLevel = mvarPassingLevel
            End If

            ret = Mdl.GetRecord(iModule)
            If Not ret Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0035") & "|"
                Return False
            Else
                If Mdl.AllowedByBank = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0036") & "|"
                    Return False
                Else
                    If UserLevel = 0 Then
                        ErrorStr = "Given user is not authorised to run this option"
                        Return False
                    End If

                    rights = Val(Mid(Mdl.UserRights, UserLevel, 1))
                    If rights = 0 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0037") & "|"
                        Return False
                    Else
                        If TermLevel = 0 Then
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0038") & "|"
                            Return False
                        Else
                            rights = Val(Mid(Mdl.TermRights, TermLevel, 1))
                            If rights = 0 Then
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0038") & "|"
                                Return False
                            Else

                                ' The account branch comes from gBranchCode(iAcno). An account
                                ' whose branch is 9999 passes here just as an account of the same
                                ' branch does.
                                If gBranchCode(iAcno) = iBranchCode Or gBranchCode(iAcno) = 9999 Then
                                    ' OK, iTerminal & UserId have right to operate in the BranchCode of Account = iBranchCode
                                    Return True
                                ElseIf Mdl.AllowOtherBranchDefault = 0 Or Mdl.AllowOtherBranch = 0 Then
                                    ' Normal CBS practice, iBranchCode has no right to operate on account FromAcno
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0045") & "|"
                                    Return False
                                Else
                                    ' Non-normal CBS practice, iBranchCode has right to operate on account FromAcno
                                    ret = bnk.GetRecord(gBranchCode(iAcno))
                                    If Not ret Then
                                        ' Critical coding error
                                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0046") & "|"
                                        Return False
                                    End If
                                    If bnk.HODesignatedStatus = EnumClass.BranchStatusEnum.OfflineRemote Then
                                        ' For an OfflineRemote branch, both offline flags of the
                                        ' option must be non-zero as well.
                                        If Mdl.AllowOfflineDefault = 0 Or Mdl.AllowOffiline = 0 Then
                                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0047") & "|"
                                            Return False
                                        Else
                                            Return True
                                        End If
                                    Else
                                        Return True
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsFunctionValid", g_modName)
        Finally
            ' The helper objects are released on every path, including the early returns.
            Trml = Nothing
            Mdl = Nothing
            bnk = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Each call takes the next ChangeHistory batch number, so a number is used up even if the
    ''' later save fails.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim bRunNos As New bRunningNumbers
        Try
            GetCorrectionBatchID = bRunNos.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCorrectionBatchID", g_modName)
        End Try
    End Function

    ' Writes the OldValue of each field of the correction batch back to the stored user row
    ' (Reject reloads the record after this, so the reverted values are saved here).
    Private Function ReverseOldUserValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pUserCode As Integer, ByVal pSpr As Integer) As Boolean
        Dim objDB As New Solroza.Banking.CBS.CBSData.dChangeHistory
        Dim rsData As New Solroza.Banking.CBS.CBSData.dUsers
        Dim rsOldValues As DataTable
        Try
            ' Only the history rows for this batch, branch and user under the Users table code are
            ' read back.
            rsOldValues = objDB.GetListByBatchIdForReversal(pBatchNo, pBranchId, Nothing, Nothing, pUserCode, objDB.GetTableCode("Users"))
            For Each dr As DataRow In rsOldValues.Rows
                ' The CODE field is skipped so the key of the row is never changed. Field names
                ' with no matching column in rsMain are ignored. Only the first row of rsMain, as
                ' loaded by GetRecord, is changed.
                If dr("FieldName").ToString.ToUpper <> "CODE" AndAlso rsMain.Columns.Contains(dr("FieldName").ToString) Then
                    rsMain.Rows(0).Item(dr("FieldName").ToString) = dr("OldValue")
                End If
            Next
            ' The result is the outcome of the data layer save of rsMain. Reject marks the batch
            ' only when this is True.
            ReverseOldUserValues = rsData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ReverseOldUserValues", g_modName)
        End Try
    End Function

    ' Gives the passing levels of the operator and the supervisor (found by code, or by alpha
    ' code when the code is 0). False when either user is not found.
    Public Function CheckLevels(ByRef pOprLevel As Short, ByRef pSprLevel As Short, ByVal pOprCode As Integer, ByVal pOprAlpha As String, ByVal pSprCode As Integer, ByVal pSprAlpha As String) As Boolean
        Try
            ' Only the chosen lookup runs, by alpha code when the code is 0, otherwise by code.
            ' After success, the loaded record is the supervisor's, not this object's earlier
            ' record.
            If Not If(pOprCode = 0, Find(pOprAlpha), GetRecord(pOprCode)) Then Return False
            pOprLevel = mvarPassingLevel
            If Not If(pSprCode = 0, Find(pSprAlpha), GetRecord(pSprCode)) Then Return False
            ' The operator's level is taken before the supervisor lookup, which replaces
            ' mvarPassingLevel.
            pSprLevel = mvarPassingLevel
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckLevels", g_modName)
        End Try
    End Function

End Class
