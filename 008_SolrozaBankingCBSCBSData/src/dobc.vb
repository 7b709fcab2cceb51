' Reads and updates bills rows in the OBC table, with side lookups in BillsControl, occ,
' DueDateHistory and NextYearBillInt, using the OpenDataTable, UpdateDataTable and ExecuteQuery
' helpers inherited from DataCommon. Each method builds its SQL by joining parameter values
' straight into the query text and returns a DataTable, a count or a flag. A bill is keyed by
' type, number, year and branch, and most queries leave out status 9 (and some status 8), treating
' a null status as 0. Due-date history is handled in three steps: InsRecInHistory copies a bill's
' due-date columns into DueDateHistory, RestoreFromHist reports whether such a copy exists, and
' GetHistRec fetches the newest one. The class keeps no state between calls beyond its constants,
' and every error is wrapped by LANVOVEXError and rethrown.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Data access for bills, built on DataCommon, which supplies DBType, GetNextAutoNo,
''' GetDateStringForSQL, GetIsNullForSQL and the query helpers used below.
''' </summary>
Public Class dobc
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block so a wrapped error names this class as its
    ''' source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dobc"
    ''' <summary>
    ''' Used as the DataTable name for every OpenDataTable call, even when the query reads another
    ''' table such as DueDateHistory or occ.
    ''' </summary>
    Protected Const TableName As String = "obc"
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
    Private Const vcfOCCNumberLen As Byte = 6
    ''' <summary>
    ''' Value that the flag columns (entryauthorised, ispurchased, isdiscounted, isdespatched,
    ''' isreceived, isrealised and the others) hold when set; GetList compares them against it.
    ''' </summary>
    Private Const vcYesFlag As Short = 1

    ''' <summary>
    ''' Numeric workflow codes stored in the status column; GetList builds its filters from these
    ''' names, while other methods write the same numbers as literals.
    ''' </summary>
    Private Const vcStatusEntry As Short = 0
    Private Const vcSTATUSENTRYAUTHORISE As Short = 1
    Private Const vcSTATUSPURCHASE As Short = 2
    Private Const vcSTATUSPURCHASEAUTHORISE As Short = 3
    Private Const vcSTATUSDISCOUNT As Short = 4
    Private Const vcSTATUSDISCOUNTAUTHORISE As Short = 5
    Private Const vcSTATUSRECIEVED As Short = 6
    Private Const vcSTATUSRECEIVEAUTHORISE As Short = 7
    Private Const vcStatusRealized As Short = 8
    Private Const vcSTATUSREALISEAUTHORISE As Short = 9
    Private Const vcSTATUSDISPATCH As Short = 10
    Private Const vcSTATUSRETURN As Short = 11

    ''' <summary>
    ''' Both names equal 9, the same value as vcSTATUSREALISEAUTHORISE, so GetList's paired "status
    ''' &lt;&gt;" tests for cancel and reject check the same number twice.
    ''' </summary>
    Private Const vcStatusCancel As Short = 9
    Private Const vcSTATUSREJECT As Short = 9

    ''' <summary>
    ''' Table names used to build SELECT lists through dbHelper.GetFieldNames and in the FROM
    ''' clause.
    ''' </summary>
    Private Const vcObcTable As String = "OBC"
    Private Const vcBillsCtrlTable As String = "billscontrol"
    Private Const vcBillsCtrlBranchTable As String = "billscontrolbranch"

    Public Sub New()
    End Sub

#Region " GetRecord "
    'Purpose : Retrieves record for secified Code

    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OBCNumber As Integer, ByVal pYear As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        ' Fetches one bill by its four-part key; for example type 2, number 15 and branch 101 give
        ' "where type = 2 And ObcNo = 15 And Year = ... And BranchCode = 101". A non-Nothing
        ' sQuery replaces the built query entirely, and the key arguments are then ignored.
        Dim rstRecSet As DataTable
        Dim sSelQuery As String
        Dim oErr As System.Exception
        Try
            If IsNothing(sQuery) Then
                sSelQuery = "Select " & dbHelper.GetFieldNames(vcObcTable) & " from " & vcObcTable & " where type = " & pBillsType & " And ObcNo = " & OBCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode
            Else
                ' sQuery is typed Object and converted to String here, so the caller must pass
                ' query text.
                sSelQuery = sQuery
            End If

            rstRecSet = OpenDataTable(sSelQuery, TableName, True)

            GetRecord = rstRecSet

        Catch oErr
            Throw LANVOVEXError(oErr, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Hands the caller's edited table, usually one obtained from GetRecord, to UpdateDataTable and
    ''' returns its Boolean result unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch oErr As Exception
            Throw LANVOVEXError(oErr, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns only ObcNo and year for a branch, narrowed by year, bill type and a workflow filter
    ''' chosen by pForOperation.
    ''' </summary>
    Public Function GetList(ByRef pBranchCode As Short, ByRef pBillType As Integer, Optional ByRef pYear As Integer = 0, Optional ByRef pForOperation As EnOBCOperationType = EnOBCOperationType.AllList) As DataTable
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Dim oErr As System.Exception
        Try

            sSelQuery = " Select ObcNo,year from OBC "
            sSelQuery = sSelQuery & " where BranchCode = " & pBranchCode
            'conditions are written in this way to incorporate for all else no check req
            If IsNothing(pYear) Or pYear = 0 Then
            Else
                sSelQuery = sSelQuery & " and Year = " & pYear
            End If

            If IsNothing(pBillType) Or pBillType = 0 Then
            Else
                sSelQuery = sSelQuery & " and Type = " & pBillType & ""
            End If
            ' Every Select Case branch must append a complete condition after this trailing " and
            ' "; the Case Else adds "1 = 1" so the WHERE clause stays valid.
            sSelQuery = sSelQuery & " and "

            ' Any operation not listed, including AllList, adds no further filter after the
            ' trailing " and ".
            Select Case pForOperation
                Case EnOBCOperationType.AuthorisePurchase, EnOBCOperationType.AuthoriseDiscounting, EnOBCOperationType.AuthorisedReceive
                    ' Bills whose entry is not yet authorised. For example branch 3, type 2 and
                    ' year 0 give "where BranchCode = 3 and Type = 2 and entryauthorised <> 1 and
                    ' status <> 9 and status <> 9".
                    sSelQuery = sSelQuery & " entryauthorised <> " & vcYesFlag & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT
                Case EnOBCOperationType.DiscountedList
                    sSelQuery = sSelQuery & " entryauthorised = " & vcYesFlag & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT
                Case EnOBCOperationType.MarkDiscountList
                    ' Authorised entries not at discount status 4 and flagged neither discounted
                    ' nor purchased, so one bill cannot be both purchased and discounted.
                    sSelQuery = sSelQuery & " entryauthorised = " & vcYesFlag & " and status <> " & vcSTATUSDISCOUNT & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT & " and isdiscounted <> " & vcYesFlag & " and entryauthorised = " & vcYesFlag & " and ispurchased <> " & vcYesFlag
                Case EnOBCOperationType.MarkReturnedList
                    ' Discounted bills whose status is exactly 4; once status is fixed at 4, the
                    ' two "<> 9" tests add nothing.
                    sSelQuery = sSelQuery & " isdiscounted = " & vcYesFlag & " and status = " & vcSTATUSDISCOUNT & " and status <> " & vcSTATUSREJECT & " and status <> " & vcSTATUSREJECT
                Case EnOBCOperationType.AuhPurchaseList
                    sSelQuery = sSelQuery & " ispurchased <> " & vcYesFlag & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT & " and isdiscounted <> " & vcYesFlag & " and entryauthorised = " & vcYesFlag
                Case EnOBCOperationType.AuthoriseDiscountlist
                    sSelQuery = sSelQuery & " ispurchased = " & vcYesFlag & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT
                Case EnOBCOperationType.AuthoriseReceiveList
                    ' Despatched bills not yet marked received.
                    sSelQuery = sSelQuery & " isdespatched = " & vcYesFlag & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT & " and isreceived <> " & vcYesFlag
                Case EnOBCOperationType.AuthoriseRealiseList
                    ' Received bills whose receipt is not yet authorised, checked both by status
                    ' not 7 and by the receiveauthorised flag.
                    sSelQuery = sSelQuery & " isreceived = " & vcYesFlag & " and status <> " & vcSTATUSRECEIVEAUTHORISE & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT & " and receiveauthorised <> " & vcYesFlag
                Case EnOBCOperationType.AuthoriseDespatchList
                    ' Bills whose status is exactly 7 (receive authorised) and which are not yet
                    ' realised.
                    sSelQuery = sSelQuery & " isrealised <> " & vcYesFlag & " and status = " & vcSTATUSRECEIVEAUTHORISE & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT
                Case EnOBCOperationType.AuthoriseSettlementList
                    ' Realised bills at status 6 whose realisation is not yet authorised.
                    sSelQuery = sSelQuery & " isrealised = " & vcYesFlag & " and status = " & vcSTATUSRECIEVED & " and status <> " & vcStatusCancel & " and status <> " & vcSTATUSREJECT & " and realiseauthorised <> " & vcYesFlag
                Case Else
                    sSelQuery = sSelQuery & " 1 = 1 "
            End Select

            rstRecSet = OpenDataTable(sSelQuery, TableName, True)
            GetList = rstRecSet
        Catch oErr
            Throw LANVOVEXError(oErr, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a per-account bill statement between two dates, leaving out status 8, in Oracle or
    ''' SQL Server syntax depending on DBType. Both branches map status codes to the same labels,
    ''' with '***' for any unlisted code, and sort by bill type.
    ''' </summary>
    Public Function fFetchQueryDetails(ByVal pAcno As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Dim oErr As System.Exception
        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSelQuery = "select c.CallingCode as Type,a.Year,a.ObcNo,"
                ' decode pairs each status code with its label in order; the last argument, '***',
                ' is used when nothing matches.
                sSelQuery = sSelQuery & " to_char(a.Billdate,'dd/mm/yy' ) as ""Date"", decode(a.Status,1 ,'Booking',2,'Despatched', 3 ,'Discounted',4 ,'Despatched' ,5 ,'Received' ,6 ,'Realised' ,7 , 'Returned',9,'Cancle','***') Bills_Status,a.SendBankName,"
                sSelQuery = sSelQuery & "a.SendBranchName,a.SendCity,a.Chqddno as Cheque_No,a.BillAmount,"
                sSelQuery = sSelQuery & "a.DiscountAmount as Discount,MarginAmount,a.PurchaseAmount as Purchase,"
                sSelQuery = sSelQuery & "To_Char(a.returndate,'dd/mm/yy') as ReturnDate "
                sSelQuery = sSelQuery & " ,To_Char(a.realisedate,'dd/mm/yy') as RealiseDate,"
                sSelQuery = sSelQuery & GetIsNullForSQL & "(realiseamount,0) as  RealiseAmount "
                ' The Oracle "(+)" marks BillsControl as the optional side, so bills with no
                ' matching control code are still listed, with a null Type.
                sSelQuery = sSelQuery & "from obc a ,BillsControl c where a.Type=c.Code (+) and a.acno=" & pAcno
                ' Both range ends are formatted by GetDateStringForSQL and quoted; BETWEEN
                ' includes both end dates.
                sSelQuery = sSelQuery & " and a.billdate BETWEEN '" & GetDateStringForSQL(pStartDate, False) & "' and " & "'" & GetDateStringForSQL(pEndDate, False) & "'"
                ' The null-substitution function from GetIsNullForSQL turns a null status into 0,
                ' so rows with no status stay in the statement.
                sSelQuery = sSelQuery + " and " & GetIsNullForSQL & "(a.status,0) <> 8 "
                sSelQuery = sSelQuery + " Order by a.Type"
            Else
                sSelQuery = "select c.CallingCode as Type,a.Year,a.ObcNo,"
                ' Style 103 gives dd/mm/yyyy, while the Oracle branch uses a two-digit year.
                sSelQuery = sSelQuery & "convert(char(11),a.Billdate,103) as Date,"
                sSelQuery = sSelQuery & "Bills_Status=case when a.Status=1 then 'Booking' when a.Status=2 then 'Despatched' when a.Status=3 then 'Discounted' when a.Status=4 then 'Despatched' when a.Status=5 then 'Received' when a.status=6 then 'Realised' when a.status=7 then 'Returned' when a.Status=9 then 'Cancle' else '***' end,"
                sSelQuery = sSelQuery & "a.SendBankName,a.SendBranchName,a.SendCity,a.Chqddno as Cheque_No,"
                sSelQuery = sSelQuery & "a.BillAmount,a.DiscountAmount as Discount,"
                sSelQuery = sSelQuery & "MarginAmount,a.PurchaseAmount as Purchase,"
                sSelQuery = sSelQuery & "convert(varchar,a.returndate,103) as ReturnDate "
                sSelQuery = sSelQuery & " ,convert(varchar,a.realisedate,103) as RealiseDate,"
                sSelQuery = sSelQuery & GetIsNullForSQL() & "(realiseamount,0) as  RealiseAmount "
                sSelQuery = sSelQuery & "from obc a "
                sSelQuery = sSelQuery & " left outer join BillsControl c on a.Type=c.Code "
                sSelQuery = sSelQuery & "where a.acno=" & pAcno
                sSelQuery = sSelQuery & " and a.billdate BETWEEN '" & GetDateStringForSQL(pStartDate, False) & "' and " & "'" & GetDateStringForSQL(pEndDate, False) & "'"
                sSelQuery = sSelQuery + " and " & GetIsNullForSQL() & "(a.status,0) <> 8"
                sSelQuery = sSelQuery + " Order by a.Type"
            End If

            rstRecSet = OpenDataTable(sSelQuery, TableName, True)

            fFetchQueryDetails = rstRecSet

        Catch oErr
            Throw LANVOVEXError(oErr, "fFetchQueryDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts a branch's bills waiting for one kind of authorisation: entry, purchase or discount.
    ''' In each case cancelled (status 9) bills are left out.
    ''' </summary>
    Function GetUnAuthoList(ByVal pListFor As AuthoIDEnum, ByVal pBranchId As Integer) As Integer
        Dim sSelQuery As String
        Dim rstRecSet As DataTable

        Try
            sSelQuery = ""
            If pListFor = AuthoIDEnum.OBCEntryAuthorise Then
                sSelQuery = " Select Count(*) from obc a  where a.entryauthorised = 0  and " & GetIsNullForSQL() & "(a.status,0) <> 9" & " and a.branchcode= " & pBranchId
            ElseIf pListFor = AuthoIDEnum.OBCPurchase Then
                ' Purchase authorisation counts authorised entries that are purchased, not
                ' discounted, and not yet purchase-authorised; the discount case below mirrors it
                ' with the two flags swapped.
                sSelQuery = " select count(*) from obc a where a.entryauthorised = 1 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.isdiscounted = 0 and a.ispurchased = 1 and a.purchaseauthorised = 0" & " and a.branchcode= " & pBranchId
            ElseIf pListFor = AuthoIDEnum.OBCDiscountAuthorise Then
                sSelQuery = " select count(*) from obc a where a.entryauthorised = 1 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.ispurchased = 0 and a.isdiscounted = 1 and a.discountauthorised = 0" & " and a.branchcode= " & pBranchId
            End If

            rstRecSet = OpenDataTable(sSelQuery, TableName, True)
            If rstRecSet.Rows.Count <= 0 Then
                GetUnAuthoList = 0
            Else
                ' Count(*) returns a single row. A DBNull value becomes 0, and the result is
                ' converted to the Integer return type.
                GetUnAuthoList = IIf(IsDBNull(rstRecSet.Rows(0).Item(0)), 0, rstRecSet.Rows(0).Item(0))
            End If

        Catch oErr As Exception
            Throw LANVOVEXError(oErr, "GetUnAuthoList", gModuleName, True)
        Finally
            rstRecSet = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Selects bills for despatch by inclusive ranges of number, amount, date, year and type, plus
    ''' sender, purchase and despatch filters. Unless pForPreview is set, it first stamps them as
    ''' despatched, then reads the affected rows back with the same criteria.
    ''' </summary>
    Public Function MarkDespatch(ByVal pBranchCode As Integer, ByVal pOperator As Integer, ByVal pDespatchSchDate As Object, ByVal pReDespatch As Boolean, ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, ByVal PFromYear As Short, ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, ByVal pBillDateFrom As Date, ByVal pBillDateTo As Date, ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, ByVal pFromSendBranch As Integer, ByVal pToSendBranch As Integer, ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pForPreview As Boolean, ByRef pRecCnt As Integer, ByVal pOwnBr As Short, Optional ByVal pIsOrderbyNum As Boolean = True, Optional ByVal pFromOtherBankName As String = "", Optional ByVal pToOtherBankName As String = "") As DataTable
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Dim RecsAffected As Integer
        Dim sSortOrder As String
        Dim sCriteria As String
        Dim oErr As System.Exception
        'pOwnBr = 1 own bank, 2 = Other bank, 3 = bank code 999999, -1 Both
        Try
            ' This criteria string is shared by the UPDATE and the final SELECT, so both always
            ' work on the same set of rows. "status > 0" excludes entry status 0.
            sCriteria = " where branchcode = " & pBranchCode _
            & " and ObcNo between " & pFromNo & " and " & pToNo _
            & " and BillAmount between " & pFromAmt & " and " & pToAmt _
            & " and ObcDate between '" & GetDateStringForSQL(pBillDateFrom, False) & "' and '" & GetDateStringForSQL(pBillDateTo, False) _
            & "' and year between " & PFromYear & " and " & pToYear _
            & " and type between " & pSchTypeFrom & " and " & pSchTypeTo _
            & " and " & GetIsNullForSQL() & "(status,0) <> 9 and (status > 0 ) "

            ' pOwnBr of -1, or any value other than 1, 2 or 3, adds no sender filter.
            If pOwnBr = 1 Then
                sCriteria = sCriteria & " and SendBranchCode between " & pFromSendBranch & " and " & pToSendBranch & " and sendtoselfbranch = 1 "
            ElseIf pOwnBr = 2 Then
                ' An empty upper bank name means an exact match on the lower name; otherwise the
                ' two names form an inclusive text range. Doubling single quotes keeps names
                ' containing apostrophes valid inside the literal.
                If pToOtherBankName = "" Then
                    sCriteria = sCriteria & " and SendBankName = '" & Replace(pFromOtherBankName, "'", "''") & "'  and (sendtoselfbranch is null or  sendtoselfbranch <> 1) "
                Else
                    sCriteria = sCriteria & " and SendBankName between '" & Replace(pFromOtherBankName, "'", "''") & "' and '" & Replace(pToOtherBankName, "'", "''") & "'  and (sendtoselfbranch is null or  sendtoselfbranch <> 1) "
                End If
            ElseIf pOwnBr = 3 Then
                sCriteria = sCriteria & " and SendBankCode = 999999 "
            End If

            ' Setting both purchase flags, or neither, adds no isPurchased filter.
            If pPurchase And Not pNonPurchase Then
                sCriteria = sCriteria & " and isPurchased = 1 "
            ElseIf pPurchase And pNonPurchase Then
            ElseIf (pNonPurchase And Not pPurchase) Then
                sCriteria = sCriteria & " and isPurchased <> 1 "

            End If

            If pReDespatch Then
                'in the case of marking re-despatch,no additional criterion on isDespatch is necessary
            Else
                ' Ordinary despatch skips bills already despatched. The exact text of this
                ' fragment is matched by the Replace call further down.
                sCriteria = sCriteria & " and isdespatched <> 1 "
            End If

            If Not pForPreview Then
                sSelQuery = " Update OBC set isDespatched = 1,DespatchDate = '" & GetDateStringForSQL(pDespatchSchDate, False) & "', DespatchOperator = " & pOperator
                sSelQuery = sSelQuery & sCriteria
                ' The row count from ExecuteQuery is returned through pRecCnt; in preview mode
                ' pRecCnt is left unchanged.
                RecsAffected = ExecuteQuery(sSelQuery, True, 180)
                pRecCnt = RecsAffected
                If Not pReDespatch Then
                    ' After the update the marked rows no longer pass "isdespatched <> 1", so the
                    ' filter is rewritten to select rows despatched on this scheduled date. The
                    ' rewrite only works if the text matches the fragment added above exactly.
                    sCriteria = Replace(sCriteria, " and isdespatched <> 1 ", " and isdespatched = 1 and DespatchDate = '" & GetDateStringForSQL(pDespatchSchDate, False) & "' ")
                End If
            Else
                ' Only preview mode sets an ORDER BY; after a real update sSortOrder is Nothing,
                ' which concatenates as empty text.
                If (pIsOrderbyNum = True) Then
                    sSortOrder = " order by ObcNo "
                Else
                    If pOwnBr = -1 Then
                        sSortOrder = " order by sendBranchCode "
                    Else
                        sSortOrder = " order by SendBankName "
                    End If

                End If
            End If

            sSelQuery = " Select " & dbHelper.GetFieldNames(vcObcTable) & " from OBC "
            sSelQuery = sSelQuery & sCriteria
            sSelQuery = sSelQuery & sSortOrder

            rstRecSet = OpenDataTable(sSelQuery, TableName, True)
            ' An empty result returns Nothing rather than an empty table, so callers must test for
            ' Nothing.
            If rstRecSet.Rows.Count <= 0 Then
                MarkDespatch = Nothing
            Else
                MarkDespatch = rstRecSet
            End If

        Catch oErr
            Throw LANVOVEXError(oErr, "MarkDespatch", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Copies the due-date columns of one bill from OBC into DueDateHistory, with ObcNo stored in
    ''' the HistoryNo column. It returns True once the statement runs, even if nothing was copied.
    ''' </summary>
    Function InsRecInHistory(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OBCNumber As Integer, ByVal pYear As Integer) As Boolean
        Dim sSelQuery As String
        Dim lHistNo As Integer
        Dim oErr As System.Exception
        Try


            lHistNo = GetNextAutoNo("DueDateHistory")

            sSelQuery = " Insert into DueDateHistory (BranchCode,HistoryNo,Year,Type, OrgDueDate,"
            sSelQuery = sSelQuery & "ExtendedDays,DueDtOperator, IsDueDtAuthorised,DueDtSupervisor,DueDtChangeDt,"
            sSelQuery = sSelQuery & "DueDtChangeNode,DueDtAuthoNode ) "
            sSelQuery = sSelQuery & "Select BranchCode,ObcNo,Year,Type, OrgDueDate,ExtendedDays,DueDtOperator, "
            sSelQuery = sSelQuery & "IsDueDtAuthorised,DueDtSupervisor,DueDtChangeDt, "
            ' The status filter means a cancelled (status 9) bill copies no row, yet the method
            ' still returns True.
            sSelQuery = sSelQuery & "DueDtChangeNode,DueDtAuthoNode from OBC where type = " & pBillsType & " And ObcNo = " & OBCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode & " And " & GetIsNullForSQL() & "(status,0) <> 9 "

            ExecuteQuery(sSelQuery, True, 180)

            InsRecInHistory = True
        Catch oErr
            Throw LANVOVEXError(oErr, "InsRecInHistory", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reports whether DueDateHistory holds any row for the bill key, matching HistoryNo to the
    ''' bill number as InsRecInHistory stores it; nothing is written.
    ''' </summary>
    Function RestoreFromHist(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OBCNumber As Integer, ByVal pYear As Integer) As Boolean
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Dim oErr As System.Exception
        Try

            sSelQuery = " Select max(Auto) from DueDateHistory where type = " & pBillsType & " And HistoryNo = " & OBCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode
            rstRecSet = OpenDataTable(sSelQuery, TableName, True)

            ' An aggregate query always returns one row; a null max means no history exists.
            If rstRecSet.Rows.Count > 0 AndAlso Not IsDBNull(rstRecSet.Rows(0).Item(0)) Then
                RestoreFromHist = True

            Else
                RestoreFromHist = False
            End If
        Catch oErr
            Throw LANVOVEXError(oErr, "RestoreFromHist", gModuleName, True)
        Finally
            ' The lookup table is cleared and disposed whether or not the query succeeded.
            If Not rstRecSet Is Nothing Then
                rstRecSet.Clear()
                rstRecSet.Dispose()
                rstRecSet = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the newest DueDateHistory row for a bill, taken as the one with the highest Auto
    ''' value, in two steps: find the maximum Auto, then select that row with all its fields.
    ''' </summary>
    Function GetHistRec(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OBCNumber As Integer, ByVal pYear As Integer) As DataTable
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Dim lAutoNO As Integer
        Dim oErr As System.Exception
        Try

            sSelQuery = " Select max(Auto) from DueDateHistory where type = " & pBillsType & " And HistoryNo = " & OBCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode
            rstRecSet = OpenDataTable(sSelQuery, TableName, True)

            If rstRecSet.Rows.Count <= 0 Then
                GetHistRec = Nothing
                Exit Function
            Else
                ' When no history exists the maximum is DBNull, so lAutoNO becomes 0 and the
                ' second query looks for auto = 0.
                lAutoNO = IIf(IsDBNull(rstRecSet.Rows(0).Item(0)), 0, rstRecSet.Rows(0).Item(0))
            End If
            sSelQuery = " Select " & dbHelper.GetFieldNames("DueDateHistory") & " from DueDateHistory where auto = " & lAutoNO

            GetHistRec = OpenDataTable(sSelQuery, TableName, True)
        Catch oErr
            Throw LANVOVEXError(oErr, "GetHistRec", gModuleName, True)
        Finally
            ' Only the lookup table from the first query is disposed; the table returned to the
            ' caller comes from a separate OpenDataTable call.
            If Not rstRecSet Is Nothing Then
                rstRecSet.Clear()
                rstRecSet.Dispose()
                rstRecSet = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Finds a branch's bills by the cheque number held in billnumber, compared as quoted text,
    ''' leaving out statuses 8 and 9. A non-Nothing sQuery replaces the built query.
    ''' </summary>
    Function GetRecOnBrChqNo(ByVal pBranchCode As Integer, ByVal pChqNo As Object, Optional ByVal sQuery As Object = Nothing) As DataTable
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Dim oErr As System.Exception
        Try

            'billnumber stores the cheque no entered at the time of entry of a bill
            If IsNothing(sQuery) Then
                ' The plain "status <> 8" test is not true when status is null, so rows with a
                ' null status drop out here even though the wrapped test treats them as 0.
                sSelQuery = "Select " & dbHelper.GetFieldNames(vcObcTable) & " from " & vcObcTable & " where billnumber = '" & Replace(Convert.ToString(pChqNo), "'", "''") & "' And BranchCode = " & pBranchCode & " And (" & GetIsNullForSQL() & "(status,0) <> 9 and status <> 8) "
            Else
                sSelQuery = sQuery
            End If
            rstRecSet = OpenDataTable(sSelQuery, TableName, True)

            GetRecOnBrChqNo = rstRecSet

        Catch oErr
            Throw LANVOVEXError(oErr, "GetRecOnBrChqNo", gModuleName, True)
        End Try
    End Function
    Public Function getNxtYrIntData() As DataTable
        Dim oErr As Exception
        Try
            Dim lAutoNo As Integer
            lAutoNo = GetNextAutoNo("NextYearBillInt")

            ' "where 1 = 2" matches no rows, so the result is an empty table that has
            ' NextYearBillInt's columns, ready for a caller to add a row and pass it to
            ' InsertUpdateNxtYrInt.
            Dim sSelQuery As String = " Select " & dbHelper.GetFieldNames("NextYearBillInt") & " from NextYearBillInt where 1 = 2"
            Dim rstRecSet As DataTable = OpenDataTable(sSelQuery, TableName, True)

            getNxtYrIntData = rstRecSet
        Catch oErr
            Throw LANVOVEXError(oErr, "getNxtYrIntData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Takes a new number from GetNextAutoNo and puts it in the auto column of the first row only,
    ''' then saves through UpdateDataTable. An empty table fails on Rows(0), and that error is
    ''' wrapped and rethrown.
    ''' </summary>
    Public Function InsertUpdateNxtYrInt(ByRef rs As DataTable) As Boolean
        Try
            Dim lAutoNo As Integer
            lAutoNo = GetNextAutoNo("NextYearBillInt")
            rs.Rows(0).Item("auto") = lAutoNo
            InsertUpdateNxtYrInt = UpdateDataTable(rs)


        Catch oErr As Exception
            Throw LANVOVEXError(oErr, "InsertUpdateNxtYrInt", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Searches occ (type 1) or obc (type 2) bills in either SQL dialect, leaving out status 8 and
    ''' adding a filter for each positive argument. For example type 2, branchCode 9999, billType 3,
    ''' billNo 0 and billAmount 500 give "where isnull(a.status,0) &lt;&gt; 8 and a.type =3 and
    ''' a.BillAmount =500 Order by a.Type" on SQL Server.
    ''' </summary>
    Function GetBillsDetails(ByVal branchCode As Integer, ByVal type As Short, ByVal billType As Short, ByVal billNo As Double, ByVal billAmount As Decimal, Optional ByVal chqNo As Integer = 0) As DataTable
        Dim sSelQuery As String
        Dim rstRecSet As DataTable
        Try
            Select Case type
                Case 1 'OCC Details
                    If (DBType = DataBaseTypeEnum.ORACLE) Then
                        sSelQuery = "select c.CallingCode as Type,a.Year,a.OccNo,"
                        ' The occ status labels have no entry for 3, so that code shows as '***'
                        ' here, while the obc branch labels it Discounted.
                        sSelQuery = sSelQuery & " To_Char(a.Occdate,'dd/mm/yy') as ""Date"", decode (a.status,1,'Booking',2,'Despatched',  4,'Despatched',5,'Received',6 ,'Realised' ,7 ,'Returned' ,  9 ,'Cancle' ,'***' ) as Cheque_Status, a.SendBankName,a.SendBranchName,"
                        sSelQuery = sSelQuery & "a.SendCity, a.Chqddno as Cheque_No,a.OCCAmount,a.PurchaseAmount as Purchase,"
                        sSelQuery = sSelQuery & "To_Char(a.returndate,'dd/mm/yy') as ReturnDate,"
                        sSelQuery = sSelQuery & "To_Char(a.realisedate,'dd/mm/yy') as RealiseDate,nvl(realiseamount,0) as  RealiseAmount,a.BranchCode "
                        sSelQuery = sSelQuery & " from occ a left outer join BillsControl c on a.Type=c.Code"
                        sSelQuery = sSelQuery & " where nvl(a.status,0) <> 8  "
                    Else
                        sSelQuery = "select c.CallingCode as Type,a.Year,a.OccNo,"
                        sSelQuery = sSelQuery & "convert(char(11),a.Occdate,103) as Date,"
                        sSelQuery = sSelQuery & "Cheque_Status=case when a.Status=1 then 'Booking' when a.Status=2 then 'Despatched' when a.Status=4 then 'Despatched' when a.Status=5 then 'Received' when a.Status=6 then 'Realised' when a.status=7 then 'Returned' when a.Status=9 then 'Cancle' else '***' end,a.SendBankName,a.SendBranchName,"
                        sSelQuery = sSelQuery & "a.SendCity,a.Chqddno as Cheque_No,a.OCCAmount,a.PurchaseAmount as Purchase, "
                        sSelQuery = sSelQuery & "convert(varchar,a.returndate,103) as ReturnDate,"
                        sSelQuery = sSelQuery & "convert(varchar,a.realisedate,103) as RealiseDate,isnull(realiseamount,0) as  RealiseAmount,a.BranchCode from occ a "
                        sSelQuery = sSelQuery & " left outer join BillsControl c on a.Type=c.Code"
                        sSelQuery = sSelQuery & " where isnull(a.status,0) <> 8  "
                    End If

                    ' A branch code of 0 or less, or exactly 9999, searches every branch.
                    If (branchCode > 0 AndAlso branchCode <> 9999) Then
                        sSelQuery = sSelQuery + " and a.branchCode =" & branchCode
                    End If

                    If (billType > 0) Then
                        sSelQuery = sSelQuery + " and a.type =" & billType
                    End If

                    If (billNo > 0) Then
                        ' billNo is a Double and is concatenated as its text form, so whole
                        ' numbers produce a plain integer literal.
                        sSelQuery = sSelQuery + " and a.OccNo =" & billNo
                    End If

                    If (billAmount > 0) Then
                        sSelQuery = sSelQuery + " and a.OCCAmount =" & billAmount
                    End If

                    ' chqNo defaults to 0, which adds no cheque filter; Chqddno is compared as a
                    ' number here, while GetRecOnBrChqNo matches billnumber as text.
                    If (chqNo > 0) Then
                        sSelQuery = sSelQuery + " and a.Chqddno =" & chqNo
                    End If

                    sSelQuery = sSelQuery + "  Order by a.Type  "

                Case 2 ' OBC Details

                    If (DBType = DataBaseTypeEnum.ORACLE) Then
                        sSelQuery = "select c.CallingCode as Type,a.Year,a.ObcNo,"
                        sSelQuery = sSelQuery & " to_char(a.Billdate,'dd/mm/yy' ) as ""Date"", decode(a.Status,1 ,'Booking',2,'Despatched', 3 ,'Discounted',4 ,'Despatched' ,5 ,'Received' ,6 ,'Realised' ,7 , 'Returned',9,'Cancle','***') Bills_Status,a.SendBankName,"
                        sSelQuery = sSelQuery & "a.SendBranchName,a.SendCity,a.Chqddno as Cheque_No,a.BillAmount,"
                        sSelQuery = sSelQuery & "a.DiscountAmount as Discount,MarginAmount,a.PurchaseAmount as Purchase,"
                        sSelQuery = sSelQuery & "To_Char(a.returndate,'dd/mm/yy') as ReturnDate "
                        sSelQuery = sSelQuery & " ,To_Char(a.realisedate,'dd/mm/yy') as RealiseDate,nvl(realiseamount,0) as  RealiseAmount,a.BranchCode "
                        sSelQuery = sSelQuery & " from obc a left outer join BillsControl c on a.Type=c.Code"
                        sSelQuery = sSelQuery & " where nvl(a.status,0) <> 8 "
                    Else
                        sSelQuery = "select c.CallingCode as Type,a.Year,a.ObcNo,"
                        sSelQuery = sSelQuery & "convert(char(11),a.Billdate,103) as Date,"
                        sSelQuery = sSelQuery & "Bills_Status=case when a.Status=1 then 'Booking' when a.Status=2 then 'Despatched' when a.Status=3 then 'Discounted' when a.Status=4 then 'Despatched' when a.Status=5 then 'Received' when a.status=6 then 'Realised' when a.status=7 then 'Returned' when a.Status=9 then 'Cancle' else '***' end,"
                        sSelQuery = sSelQuery & "a.SendBankName,a.SendBranchName,a.SendCity,a.Chqddno as Cheque_No,"
                        sSelQuery = sSelQuery & "a.BillAmount,a.DiscountAmount as Discount,"
                        sSelQuery = sSelQuery & "MarginAmount,a.PurchaseAmount as Purchase,"
                        sSelQuery = sSelQuery & "convert(varchar,a.returndate,103) as ReturnDate "
                        sSelQuery = sSelQuery & " ,convert(varchar,a.realisedate,103) as RealiseDate,"
                        sSelQuery = sSelQuery & "isnull(realiseamount,0) as  RealiseAmount,a.BranchCode from obc a "
                        sSelQuery = sSelQuery & " left outer join BillsControl c on a.Type=c.Code"
                        sSelQuery = sSelQuery & " where isnull(a.status,0) <> 8 "
                    End If

                    ' The obc filters follow the same rules as the occ ones above but use ObcNo
                    ' and BillAmount.
                    If (branchCode > 0 AndAlso branchCode <> 9999) Then
                        sSelQuery = sSelQuery + " and a.branchCode =" & branchCode
                    End If

                    If (billType > 0) Then
                        sSelQuery = sSelQuery + " and a.type =" & billType
                    End If

                    If (billNo > 0) Then
                        sSelQuery = sSelQuery + " and a.ObcNo =" & billNo
                    End If

                    If (billAmount > 0) Then
                        sSelQuery = sSelQuery + " and a.BillAmount =" & billAmount
                    End If

                    If (chqNo > 0) Then
                        sSelQuery = sSelQuery + " and a.Chqddno =" & chqNo
                    End If

                    sSelQuery = sSelQuery + "  Order by a.Type  "
            End Select
            rstRecSet = OpenDataTable(sSelQuery, TableName, True)

            GetBillsDetails = rstRecSet
        Catch oErr As Exception
            Throw LANVOVEXError(oErr, "GetBillsDetails", gModuleName, True)
        End Try
    End Function

#End Region

End Class
