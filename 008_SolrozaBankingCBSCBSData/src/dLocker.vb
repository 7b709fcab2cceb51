' Reads and writes rows of the Locker table by building SQL strings, picking SQL Server or Oracle
' syntax from DBType, and passing them to the inherited DataCommon helpers. Lookups return
' DataTables or Booleans; most turn any error into Nothing or False, while GetRecord and
' GetUnAuthorisedList rethrow through LANVOVEXError. A locker can have several rows, and the
' latest one (highest Auto) carries its current Status. TransferForLockerSummary counts Status 0,
' 1, 2, 7 and 9 into the LockerHistory columns Vacant, Allotment, Surrenderd, Freezed and Removed.
' GenerateAlertForRentDue saves alert rows through dAlerts before it stamps LastAlertDate on the
' lockers it covered.
Imports System.Transactions
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dLocker
    Inherits DataCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError when GetRecord or GetUnAuthorisedList rethrows.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLocker"
    ''' <summary>
    ''' Used both as the table in the SQL and as the name of the DataTable that OpenDataTable
    ''' returns, though several queries below write Locker directly.
    ''' </summary>
    Protected Const TableName As String = "Locker"


    ''' <summary>
    ''' When sQuery is given, it is run as is and the other arguments are ignored. Errors are
    ''' wrapped by LANVOVEXError and rethrown, not swallowed.
    ''' </summary>
    Public Function GetRecord(ByRef BranchID As Integer, ByRef sLockerType As String, ByRef iLockerNo As Integer, ByVal pStatus As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim pExist As DataTable
        Dim sSQL As String
        Try
            If IsNothing(sQuery) Then
                ' Single quotes in the locker type are doubled, so a type A'1 is sent as 'A''1';
                ' the branch, number and status are numeric and are inserted as they are.
                sSQL = "select " & GetFieldNames(TableName) & " from " & TableName & " where branchcode=" & BranchID & " and lockertype='" & Replace(sLockerType, "'", "''") & "' and lockernumber=" & iLockerNo & " and Status = " & pStatus
            Else
                sSQL = sQuery
            End If

            pExist = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return pExist
    End Function


    ''' <summary>
    ''' On Oracle a new first row gets its Auto key from SEQ_Locker before the save; only Rows(0) is
    ''' checked, so other rows must already carry a key. Any exception gives False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' CBool of the row count is True for any nonzero count, so an empty table goes
            ' straight to UpdateDataTable.
            If CBool(rs.Rows.Count) Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' A deleted row is skipped because reading its current Item values raises an
                    ' exception in ADO.NET.
                    If rs.Rows(0).RowState <> DataRowState.Deleted Then
                        If IsDBNull(rs.Rows(0).Item("Auto")) Then
                            rs.Rows(0).Item("Auto") = GetNextSequenceValue("SEQ_Locker")
                        End If
                    End If
                End If
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            InsertUpdateRecord = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a Status 0 row exists for the same branch, type and number. When no
    ''' row matches, nothing is assigned, so the function's default value False is returned.
    ''' </summary>
    Public Function CheckDuplicateLocker(ByVal iBranchId As Integer, ByVal sLockerType As String, ByVal iLockerNo As Integer) As Boolean
        Dim pExist As DataTable
        Dim sSQL As String
        Try
            ' Rows for the same number with any other status do not count as duplicates.
            sSQL = "select lockertype from " & TableName & " where status = 0 and branchcode=" & iBranchId & " and lockertype='" & Replace(sLockerType, "'", "''") & "' and lockernumber=" & iLockerNo
            pExist = OpenDataTable(sSQL, TableName, True)
            If pExist.Rows.Count > 0 Then
                CheckDuplicateLocker = True
            Else
                pExist = Nothing
            End If
        Catch ex As Exception
            CheckDuplicateLocker = False
        End Try
    End Function


    ''' <summary>
    ''' Returns "Type-Number" labels for Status 0 lockers of one branch, sorted by type and number.
    ''' It returns Nothing both when there are none and on error, so callers must test for Nothing
    ''' rather than for an empty table.
    ''' </summary>
    Public Function GetAvailableLockers(ByRef pBranchCode As Integer) As DataTable
        Dim sSQL As String
        Try
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' STR right-justifies the number in a padded field and LTRIM removes the padding,
                ' so type A with number 12 gives A-12; Oracle's to_char gives the same label.
                sSQL = "SELECT LockerType + '-' + LTRIM(STR(LockerNumber)) AS LockerNo From Locker where Status = 0 and BranchCode = " & pBranchCode & " Order By LockerType,LockerNumber"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sSQL = "SELECT LockerType || '-' || LTRIM(to_char(LockerNumber)) AS LockerNo From Locker where Status = 0 and BranchCode = " & pBranchCode & " Order By LockerType,LockerNumber"
            End If

            Dim LockerListDT As DataTable = OpenDataTable(sSQL, TableName, True)
            If LockerListDT.Rows.Count > 0 Then
                GetAvailableLockers = LockerListDT
            Else
                GetAvailableLockers = Nothing
            End If
        Catch ex As Exception
            GetAvailableLockers = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Same output as GetAvailableLockers, but it covers every status except 9, and a NULL status
    ''' is read as 0 and so included.
    ''' </summary>
    Public Function GetAllotedLockers(ByRef pBranchCode As Integer) As DataTable
        Dim sSQL As String
        Try
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sSQL = "SELECT LockerType + '-' + LTRIM(STR(LockerNumber)) AS LockerNo From Locker where  IsNull(Status,0) <> 9 and BranchCode = " & pBranchCode & " Order By LockerType,LockerNumber"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sSQL = "SELECT LockerType || '-' || LTRIM(To_Char(LockerNumber)) AS LockerNo From Locker where   nvl(Status,0) <> 9 and BranchCode = " & pBranchCode & " Order By LockerType,LockerNumber"
            End If

            Dim LockerListDT As DataTable = OpenDataTable(sSQL, TableName, True)
            If LockerListDT.Rows.Count > 0 Then
                GetAllotedLockers = LockerListDT
            Else
                GetAllotedLockers = Nothing
            End If
        Catch ex As Exception
            GetAllotedLockers = Nothing
        End Try
    End Function


    ''' <summary>
    ''' pAuthoType chooses the pending queue, and each query joins users on the operator column that
    ''' made the pending change, so that user's Alphacode is returned as Opr. pSpr is the user whose
    ''' department may narrow the list.
    ''' </summary>
    Public Function GetUnAuthorisedList(pBranchCode As Integer, pAuthoType As Int16, Optional pSpr As Integer = 0) As DataTable
        Dim LockerList As String = ""
        Dim pDT As New DataTable
        Dim CL As New dBranchMaster
        Dim pUserDeptCode As Integer
        Dim UserdeptAdd As String = ""

        Try
            ' Needs a branch master row: with none, Rows(0) throws and the Catch rethrows the
            ' error.
            pDT = CL.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(pDT.Rows(0)("UserDeptWiseAutho")) Then
                ' With department-wise authorisation set to 1, only entries whose operator is in
                ' pSpr's department are listed. If pSpr has no department, the null coalesces to 0
                ' and an empty table is returned without querying Locker.
                If pDT.Rows(0)("UserDeptWiseAutho") = 1 Then
                    pUserDeptCode = ExecuteScalar("select  " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If pUserDeptCode > 0 Then
                        ' The filter uses alias u, which each case joins to its own operator
                        ' column, so it tests the department of whoever made the pending change.
                        UserdeptAdd = " and u.userdeptcode=" & pUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            Select Case pAuthoType
                ' Case 1: rows never authorised (Authorised null or 0) whose status is not 9,
                ' joined on operator.
                Case 1
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        LockerList = "SELECT l.LockerType + '-' + LTRIM(STR(l.LockerNumber)) AS LockerNo, l.Description,u.Alphacode as Opr From Locker l,users u where IsNull(l.Status,0) <> 9 and isnull(l.Authorised,0) = 0 And l.BranchCode = " & pBranchCode & " and u.code = l.operator"

                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        LockerList = "SELECT l.LockerType || '-' || LTRIM(To_Char(l.LockerNumber)) AS LockerNo, l.Description,u.Alphacode as Opr From Locker l,users u where nvl(l.Status,0) <> 9 and nvl(l.Authorised,0) = 0 And l.BranchCode = " & pBranchCode & " and u.code = l.operator"
                    End If
                ' Case 2: authorised rows with Status 1 whose AllotAuthorised is 0, joined on
                ' allotoperator; Acno is returned as well.
                Case 2
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        LockerList = "SELECT l.LockerType + '-' + LTRIM(STR(l.LockerNumber)) AS LockerNo, l.Description, l.Acno ,u.Alphacode as Opr From Locker l ,users u where isnull(l.Authorised,0) = 1 and l.Status = 1 and l.AllotAuthorised = 0 And l.BranchCode = " & pBranchCode & " and u.code = l.allotoperator "

                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        LockerList = "SELECT l.LockerType || '-' || LTRIM(To_Char(l.LockerNumber)) AS LockerNo, l.Description, l.Acno ,u.Alphacode as Opr From Locker l ,users u where nvl(l.Authorised,0) = 1 and l.Status = 1 and l.AllotAuthorised = 0 And l.BranchCode = " & pBranchCode & " and u.code = l.allotoperator "
                    End If
                ' Case 3: authorised rows with Status 2 whose SurrAuthorised is 0, joined on
                ' surroperator.
                Case 3
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        LockerList = "SELECT l.LockerType + '-' + LTRIM(STR(l.LockerNumber)) AS LockerNo, l.Description, l.Acno ,u.Alphacode as Opr From Locker l ,users u where isnull(l.Authorised,0) = 1 " & _
                                     "and l.Status = 2 and l.SurrAuthorised = 0 And l.BranchCode = " & pBranchCode & " " & _
                                     "and u.code = l.surroperator"
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        LockerList = "SELECT l.LockerType || '-' || LTRIM(To_Char(l.LockerNumber)) AS LockerNo, l.Description, l.Acno ,u.Alphacode as Opr From Locker l ,users u where nvl(l.Authorised,0) = 1 " & _
                                     "and l.Status = 2 and l.SurrAuthorised = 0 And l.BranchCode = " & pBranchCode & " " & _
                                     "and u.code = l.surroperator"
                    End If
                ' Case 4: rows with Authorised equal to 2 whose status is not 9, joined on
                ' operator.
                Case 4
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        LockerList = "SELECT l.LockerType + '-' + LTRIM(STR(l.LockerNumber)) AS LockerNo, l.Description ,u.Alphacode as Opr From Locker  l ,users u where IsNull(l.Status,0) <> 9 and l.Authorised = 2 And l.BranchCode = " & pBranchCode & " and u.code = l.operator"

                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        LockerList = "SELECT l.LockerType || '-' || LTRIM(To_Char(l.LockerNumber)) AS LockerNo, l.Description ,u.Alphacode as Opr From Locker  l ,users u where nvl(l.Status,0) <> 9 and l.Authorised = 2 And l.BranchCode = " & pBranchCode & " and u.code = l.operator"
                    End If
                ' Case 5: rows with Status 9 and Authorised 0, joined on operator.
                Case 5
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        LockerList = "SELECT l.LockerType + '-' + LTRIM(STR(l.LockerNumber)) AS LockerNo, l.Description ,u.Alphacode as Opr From Locker l ,users u where l.Status = 9 and l.Authorised = 0 And l.BranchCode = " & pBranchCode & " and u.code = l.operator"

                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        LockerList = "SELECT l.LockerType || '-' || LTRIM(To_Char(l.LockerNumber)) AS LockerNo, l.Description ,u.Alphacode as Opr From Locker l ,users u where l.Status = 9 and l.Authorised = 0 And l.BranchCode = " & pBranchCode & " and u.code = l.operator"
                    End If

            End Select

            ' Every case's query ends inside its WHERE clause, so the appended " and
            ' u.userdeptcode=..." adds one more condition.
            LockerList = LockerList & UserdeptAdd

            pDT = OpenDataTable(LockerList, TableName, True)
            GetUnAuthorisedList = pDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists lockers with Status 1 and Authorised 1 for a customer: pAcno is compared with
    ''' Accounts.customernumber, not with acno. It returns Nothing when there are no rows or on
    ''' error.
    ''' </summary>
    Public Function GetList(ByVal pAcno As Double) As DataTable
        Dim LockerList As String
        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                LockerList = "Select l.Acno, rtrim(LockerType) + '-' + rtrim(LockerNumber) as LockerNo, Rent, RentPaid, RentPaidDate, RentDueDate, LastOperationDate, Period, LockerType, LockerNumber, AllotedDate  from Locker L, Accounts A Where a.acno = l.acno and l.Authorised = 1 and l.Status = 1 and customernumber = " & pAcno

            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                LockerList = "Select l.Acno, rtrim(LockerType) || '-' || rtrim(LockerNumber) as LockerNo, Rent, RentPaid, RentPaidDate, RentDueDate, LastOperationDate, Period, LockerType, LockerNumber, AllotedDate  from Locker L, Accounts A Where a.acno = l.acno and l.Authorised = 1 and l.Status = 1 and customernumber = " & pAcno
            End If

            LockerList = ReplaceIsNull(LockerList)

            Dim LockerListDT As DataTable = OpenDataTable(LockerList, TableName, True)
            If LockerListDT.Rows.Count > 0 Then
                GetList = LockerListDT
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            GetList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any row in the branch with this BankKey counts, whatever its status. An error also returns
    ''' False, which callers cannot tell apart from "no duplicate".
    ''' </summary>
    Public Function CheckDuplicateBankKey(ByVal pBranchId As Integer, ByVal pBankKey As Int16) As Boolean
        Try
            Dim pExist As DataTable
            Dim sSQL As String
            sSQL = "select bankkey from " & TableName & " where  branchcode=" & pBranchId & " and BankKey=" & CInt(pBankKey)
            pExist = OpenDataTable(sSQL, TableName, True)
            If pExist.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Only rows whose Status is 0 or NULL count. The locker type is added to the filter only when
    ''' it is non-blank and getBankNature() returns 11, and then the type is compared
    ''' case-insensitively by upper-casing both sides.
    ''' </summary>
    Public Function CheckDuplicatePartyKey(ByVal pBranchId As Integer, ByVal pPartyKey As Integer, pLockerType As String) As Boolean
        Try
            Dim pExist As DataTable
            Dim sSQL As String
            sSQL = "Select PartyKey From " & TableName & " where  branchcode=" & pBranchId & " And PartyKey=" & pPartyKey & " And " & GetIsNullForSQL() & "(Status,0) = 0 "

            ' String.Concat treats Nothing as empty, so a null pLockerType becomes "" and Trim
            ' does not throw.
            If (String.Concat(pLockerType, "").Trim <> "" AndAlso getBankNature() = 11) Then

                sSQL &= " and UPPER(Lockertype)='" & Replace(String.Concat(pLockerType, "").Trim.ToUpper, "'", "''") & "' "

            End If
            pExist = OpenDataTable(sSQL, TableName, True)

            If pExist.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Return False
        End Try
    End Function




    ''' <summary>
    ''' Returns True when the branch has any row of that type, whatever the status. Otherwise no
    ''' value is assigned, and the default False is returned.
    ''' </summary>
    Public Function checkLockerTypeExists(ByVal pBranchId As Integer, ByVal pLockerType As String) As Boolean
        Try
            Dim pExist As DataTable
            Dim sSQL As String
            sSQL = "select count(*) from " & TableName & " where branchcode=" & pBranchId & " and lockertype='" & Replace(pLockerType, "'", "''") & "'"
            pExist = OpenDataTable(sSQL, TableName, True)
            ' count(*) always yields one row; the value is compared late-bound as an Object, so it
            ' relies on Option Strict being off.
            If pExist.Rows.Count > 0 AndAlso Not IsDBNull(pExist.Rows(0)(0)) AndAlso pExist.Rows(0)(0) > 0 Then
                Return True
            Else
                pExist = Nothing
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists Status 0 rows with Authorised 1, together with their party and bank keys. An
    ''' intBranchId of 0 or less leaves out the branch filter and covers every branch.
    ''' </summary>
    Public Function GetLockerSurrender(Optional intBranchId As Integer = 0) As DataTable
        Dim pExist As DataTable
        Dim sSQL As String
        Try
            sSQL = "select  lockertype ,Lockernumber ,Description,partykey ,Bankkey from locker  where status = 0 and Authorised =1 "
            If intBranchId > 0 Then
                sSQL = sSQL & " and  branchcode= " & intBranchId
            End If
            pExist = OpenDataTable(sSQL, TableName, True)

            Return pExist

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Selects rents due from pDate to pWorkingDate inclusive. With working date the 10th and
    ''' pDueDays 5, pDate is the 5th, so dues from the 5th to the 10th are picked up; a pDueDays of
    ''' 0 or less narrows the window to the working date alone.
    ''' </summary>
    Public Function GenerateAlertForRentDue(pWorkingDate As DateTime, pDueDays As Int16, ByVal mAuthoNode As Long, ByVal mSupervisor As Long) As Boolean
        Dim ST As DataTable
        Dim AlertDT As DataTable
        Dim Alertrs As DataRow
        Dim i As Int16
        Dim sMessage As String
        Dim AlertGenerated As Boolean
        Dim dAlert As dAlerts
        Dim dBPara As dBankParameters
        Dim sSQL As String
        Dim sLockerAutos As String = ""
        Dim pDate As Date

        Try
            If pDueDays > 0 Then
                pDate = pWorkingDate.AddDays(pDueDays * -1)
            Else
                pDate = pWorkingDate
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                ' Each correlated subquery picks one non-blank cell number, and one provider id
                ' greater than 0, for the account's customer. Only Status 1 authorised lockers
                ' whose account is not status 9 qualify.
                sSQL = "select l.acno, l.lockertype , l.Lockernumber, l.Rentduedate, a.customernumber, l.auto, " &
                "(Select C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and TRIM(C.CellNo) is not null and C.ProviderID>0 and rownum <=1 ) as CellNo, " &
                "(Select C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and TRIM(C.CellNo) is not null and C.ProviderID>0 and rownum <=1 ) as ProviderId " &
                "from accounts a, Locker l  where a.acno=l.acno and a.status<>9 and NVL(a.Authorised,0)=0 and NVL(l.status,0)=1 and NVL(l.Authorised,0)=1  and " &
                "Rentduedate between '" & GetDateStringForSQL(pDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' " &
                " and (LastAlertDate is null or LastAlertDate < '" & GetDateStringForSQL(pDate, False) & "') "
            Else
                sSQL = "select l.acno, l.lockertype , l.Lockernumber, l.Rentduedate, a.customernumber, l.auto, " &
                "CellNo =(Select Top 1 C.CellNo from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 ), " &
                " ProviderId =(Select Top 1 C.ProviderID from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = a.customernumber and isnull(C.CellNo,'')<>'' and C.ProviderID > 0 ) " &
                " from accounts a, Locker l  where a.acno=l.acno and a.status<>9 and IsNull(a.Authorised,0)=0 and IsNull(l.status,0)=1 and IsNull(l.Authorised,0)=1  and " &
                "Rentduedate between '" & GetDateStringForSQL(pDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' " &
                " and (LastAlertDate is null or LastAlertDate < '" & GetDateStringForSQL(pDate, False) & "') "

            End If


            ST = OpenDataTable(sSQL, "", True)

            ' No due lockers, or none with a customer, counts as success, and nothing is written.
            If ST Is Nothing OrElse ST.Rows.Count = 0 Then
                Return True
            End If

            If ST.Select("customernumber is not null and customernumber <> 0").Length = 0 Then
                Return True
            End If

            dBPara = New dBankParameters
            ' The table from dAlerts.GetRecord is used as the schema for new alert rows, which are
            ' saved in one batch later.
            dAlert = New dAlerts(dBPara.IsMobileServerEnable)
            AlertDT = dAlert.GetRecord(0, Nothing, Nothing)
            For i = 0 To ST.Rows.Count - 1
                ' Val gives 0 for blank or non-numeric text. A row without a usable cell number or
                ' provider is therefore skipped, is not stamped, and qualifies again on the next
                ' run.
                If Val(ST.Rows(i)("CellNo").ToString) <> 0 AndAlso Val(ST.Rows(i)("ProviderId").ToString) <> 0 Then

                    AlertGenerated = True
                    ' The message reads like "Locker Rent Due On <dd.MM.yy> For Account 1001
                    ' (A-12) ", with a two-digit day, month and year separated by dots.
                    sMessage = "Locker Rent Due On " & CDate(ST.Rows(i)("Rentduedate")).ToString("dd.MM.yy") & " "
                    sMessage = sMessage & "For Account " & ST.Rows(i)("acno") & " "
                    sMessage &= "(" & ST.Rows(i)("lockertype").ToString.Trim & "-" & ST.Rows(i)("Lockernumber").ToString.Trim & ") "

                    Alertrs = AlertDT.NewRow
                    Alertrs.Item("CustomerNumber") = ST.Rows(i)("customernumber")
                    Alertrs.Item("acno") = ST.Rows(i)("acno")
                    Alertrs.Item("MobileNumber") = ST.Rows(i)("CellNo")
                    Alertrs.Item("Message") = sMessage
                    Alertrs.Item("MobileAlert") = 1
                    Alertrs.Item("Priority") = 1
                    Alertrs.Item("ProviderID") = ST.Rows(i)("ProviderId")
                    Alertrs.Item("EntryDate") = pWorkingDate
                    Alertrs.Item("NodeID") = mAuthoNode
                    Alertrs.Item("UserID") = mSupervisor
                    AlertDT.Rows.Add(Alertrs)
                    ' Builds the comma list of Auto keys for the update's IN clause, for example
                    ' 5,9,14.
                    If sLockerAutos = "" Then
                        sLockerAutos = CStr(ST.Rows(i)("Auto"))
                    Else
                        sLockerAutos = sLockerAutos & "," & ST.Rows(i)("Auto")
                    End If

                End If
            Next

            If AlertGenerated = True Then
                ' Alerts are saved before the lockers are stamped, so if the save fails the method
                ' returns False, LastAlertDate stays as it was, and a later run retries.
                If Not dAlert.InsertUpdateRecord(AlertDT) Then Return False

                ExecuteQuery("Update Locker set LastAlertDate='" & GetDateStringForSQL(pWorkingDate, False) & "' where auto in (" & sLockerAutos & ")", True, 180)

            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Runs on every exit, including the early Return True paths, and clears and disposes
            ' both tables.
            If Not ST Is Nothing Then
                ST.Rows.Clear()
                ST.Dispose()
                ST = Nothing
            End If
            dBPara = Nothing
            dAlert = Nothing
            If Not AlertDT Is Nothing Then
                AlertDT.Rows.Clear()
                AlertDT.Dispose()
                AlertDT = Nothing
            End If
        End Try

    End Function


    ''' <summary>
    ''' True when any row matches the account and locker number with allotAuthorised 1; locker type
    ''' and branch are not part of the match. A nonzero Rows.Count converts to True.
    ''' </summary>
    Public Function CheckLockerAllotMentAuthorised(LockerNo As Long, AcNo As Long) As Boolean
        Dim tmpDT As DataTable
        Try
            tmpDT = OpenDataTable("Select * From Locker where ACNO = " & AcNo & " and LOCKERNUMBER = " & LockerNo & " and " & GetIsNullForSQL() & "(allotAuthorised,0) = 1 ", "", True)
            If tmpDT.Rows.Count Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the LockerHistory rows for one date, with one row per branch and locker type
    ''' counting lockers by status. The existing rows for that date are deleted first, so running it
    ''' again for the same date replaces the figures rather than adding to them.
    ''' </summary>
    Public Function TransferForLockerSummary(ByVal mtrndate As Date) As Boolean
        Dim sSql As New StringBuilder
        Dim iRes As Integer
        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ExecuteQuery("delete from LockerHistory  where trndate = '" & GetDateStringForSQL(mtrndate, False) & "'", True, 180)
                ' Values go in by position, so the five counts fill Vacant, Allotment, Surrenderd,
                ' Freezed and Removed in that order whatever their aliases say.
                sSql.Append(" insert into LockerHistory (trndate,branchcode,Lockertype,Vacant,Allotment,Surrenderd,Freezed,Removed) ")
                sSql.Append(" Select '" & GetDateStringForSQL(mtrndate, False) & "',a.BranchCode,a.LockerType, ")
                ' Each count looks only at a locker's latest row, the maximum Auto for its type,
                ' number and branch, ignoring Status 11 rows. A locker with an older Status 2 row
                ' and a newer Status 0 row is therefore counted once, as Vacant.
                sSql.Append(" ISNULL((SElect count(*) from Locker l1 where ISNULL(l1.status,0) = 0 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Vacant, ")
                sSql.Append(" ISNULL((SElect count(*) from Locker l1 where ISNULL(l1.status,0) = 1 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Allotement,")
                sSql.Append(" ISNULL((SElect count(*) from Locker l1 where ISNULL(l1.status,0) = 2 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Surrunderd, ")
                sSql.Append(" ISNULL((SElect count(*) from Locker l1 where ISNULL(l1.status,0) = 7 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Freezed, ")
                sSql.Append(" ISNULL((SElect count(*) from Locker l1 where ISNULL(l1.status,0) = 9 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Removed ")
                sSql.Append(" From Locker a group by a.LockerType,a.BranchCode Order by a.LockerType")

            Else

                ExecuteQuery("delete from LockerHistory  where trndate = '" & GetDateStringForSQL(mtrndate, False) & "'", True, 180)
                sSql.Append(" insert into LockerHistory (auto,trndate,branchcode,Lockertype,Vacant,Allotment,Surrenderd,Freezed,Removed) ")
                ' Oracle does not allow a sequence's nextval in a query that has GROUP BY or ORDER
                ' BY, so the grouped select is wrapped in an inline view and nextval is taken
                ' outside it.
                sSql.Append(" select LockerHistory_SEQUENCE.nextval,a.* from ( ")
                sSql.Append(" Select '" & GetDateStringForSQL(mtrndate, False) & "',a.BranchCode,a.LockerType, ")
                sSql.Append(" NVL((SElect count(*) from Locker l1 where NVL(l1.status,0) = 0 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Vacant, ")
                sSql.Append(" NVL((SElect count(*) from Locker l1 where NVL(l1.status,0) = 1 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Allotement,")
                sSql.Append(" NVL((SElect count(*) from Locker l1 where NVL(l1.status,0) = 2 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Surrunderd, ")
                sSql.Append(" NVL((SElect count(*) from Locker l1 where NVL(l1.status,0) = 7 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Freezed, ")
                sSql.Append(" NVL((SElect count(*) from Locker l1 where NVL(l1.status,0) = 9 and l1.LockerType = a.LockerType and l1.BranchCode = a.BranchCode and Auto=(select Max(Auto) from Locker where Lockertype=l1.Lockertype and LockerNumber=l1.LockerNumber and BranchCode=l1.BranchCode and Status<>11) ),0) as Removed ")
                sSql.Append(" From Locker a group by a.LockerType,a.BranchCode Order by a.LockerType ) a")

            End If
            ' Returns True only when ExecuteQuery reports exactly 1 for the insert.
            iRes = ExecuteQuery(sSql.ToString, True, 180)
            If iRes = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives one row per locker number of the given type: the row with the highest Auto for that
    ''' type, number and branch, ordered by number. Without a branch, the same number in two
    ''' branches appears twice.
    ''' </summary>
    Public Function GetLockerStatusView(iLockerType As String, Optional branchCode As Integer = 0) As DataTable
        Try
            Dim sSql As String = " Select A.LockerNumber, A.Status, Auto From Locker A Where A.LockerType = '" & Replace(iLockerType, "'", "''") & "' And Auto = (Select Max(Auto) From Locker B Where A.LockerType = B.LockerType And A.LockerNumber = B.LockerNumber and a.branchcode=b.BranchCode) "

            If branchCode > 0 Then
                ' The unqualified branchcode resolves to alias A, because B exists only inside the
                ' subquery.
                sSql &= " and branchcode = " & branchCode
            End If

            sSql &= "  Order By A.LockerNumber "

            Dim ST As DataTable = OpenDataTable(sSql, TableName, True)
            Return ST

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
