' Builds SQL text for the OCC table and its companion tables BillsControl, DueDateHistory and
' NextYearBillInt, runs it through the inherited OpenDataTable, ExecuteQuery, ExecuteScalar and
' UpdateDataTable helpers, and returns DataTables, counts or flags. The despatch queries
' (DistinctBrForDispatch, GetBatchForBr and MarkDespatch) repeat the same range filter on branch,
' number, amount, date, year and type, so a row is selected the same way by each. The due-date
' history methods link through DueDateHistory.HistoryNo, which holds the OCC number. Schedule
' numbers are computed per year by GetNewScheduleNo and saved through UpdateOccSchdNo. Each public
' method catches any exception and rethrows the result of LANVOVEXError with a method label and
' gModuleName.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Data access for the OCC table: lookups, lists, despatch marking, due-date history, schedule
''' numbers and instrument checks. Every failure is rewrapped by LANVOVEXError with the method name.
''' </summary>
Public Class docc
    Inherits DataCommon
    ''' <summary>
    ''' Passed as the module argument to LANVOVEXError in every catch block, so rewrapped errors
    ''' carry this class path.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.docc"
    '********************************************************************************
    '*      Class Name              : docc
    '*
    '*      File Name               : docc.cls
    '*
    '*      Function                : Class File for  OCC Table
    '*
    '*      Created On              : 28-Dec-2001
    '*
    '********************************************************************************
    ' constants and variables
    '
    Private Const vcOccTable As String = "OCC"
    Private Const vcBillsCtrlTable As String = "billscontrol"
    Private Const vcBillsCtrlBranchTable As String = "billscontrolbranch"
    Private Const vcFieldDelimiter As String = "^"
    Private Const vcRecordDelimiter As String = "|"
    Private Const vcfOCCNumberLen As Byte = 6
    'Constants and variables
    Protected Const TableName As String = "occ"

    ' 08.11.01 constants for status field
    Private Const vcYesFlag As Short = 1
    ''' <summary>
    ''' Status codes are written into SQL text as plain numbers. GetList uses vcStatusCancel (9),
    ''' while the other methods write the literals 9 and 8 directly instead of these names.
    ''' </summary>
    Private Const vcStatusEntry As Short = 0
    Private Const vcSTATUSENTRYAUTHORISE As Short = 1
    Private Const vcSTATUSPURCHASE As Short = 2
    Private Const vcSTATUSPURCHASEAUTHORISE As Short = 3
    Private Const vcSTATUSRECIEVED As Short = 4
    Private Const vcSTATUSRECEIVEAUTHORISE As Short = 5
    Private Const vcStatusRealized As Short = 6
    Private Const vcSTATUSREALISEAUTHORISE As Short = 7
    Private Const vcSTATUSDISPATCH As Short = 8
    Private Const vcSTATUSRETURN As Short = 10
    Private Const vcStatusCancel As Short = 9
    Private Const vcSTATUSREJECT As Short = 9

    ''' <summary>
    ''' Fetches one OCC row by its four-part key of type, OccNo, Year and BranchCode, with every
    ''' column returned by dbHelper.GetFieldNames.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OCCNumber As Integer, ByVal pYear As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSqlStr As String
            ' A non-empty sQuery is run as given and the four key parameters are then ignored.
            If IsNothing(sQuery) = True Then
                sSqlStr = "Select " & dbHelper.GetFieldNames(vcOccTable) & " from OCC where type = " & pBillsType & " And OccNo = " & OCCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode
            Else
                sSqlStr = sQuery
            End If

            Return OpenDataTable(sSqlStr, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns OccNo and year pairs. A zero year, bill type or send branch skips that filter, and
    ''' pForOperation picks the workflow stage the rows must be in.
    ''' </summary>
    Public Function GetList(ByRef pBranchCode As Short, ByRef pBillType As Integer, Optional ByRef pYear As Integer = Nothing, Optional ByRef pForOperation As Enums.EnumClass.EnOCCOperationType = Nothing, Optional ByRef pSendBranchCode As Integer = Nothing) As DataTable
        Try

            Dim sSqlStr As String
            ' Every later clause begins with "and", so each one attaches to the where clause
            ' opened in the base statement.
            sSqlStr = " Select OccNo,year from OCC where 1 = 1 "
            ' The Optional default Nothing for an Integer is 0, so an omitted pYear adds no year
            ' filter.
            If pYear > 0 Then
                sSqlStr = sSqlStr & " and Year = " & pYear
            End If

            If pBillType > 0 Then
                sSqlStr = sSqlStr & " and Type = " & pBillType & ""
            End If

            If pSendBranchCode > 0 Then
                sSqlStr = sSqlStr & " and SendBranchCode = " & pSendBranchCode & "  "
            End If
            ' The trailing " and " must be closed by every Select Case branch. Case Else closes it
            ' with "1 = 1" so the statement stays valid.
            sSqlStr = sSqlStr & " and "

            Select Case pForOperation
                ' Entry-authorise and delete operations list rows not yet entry-authorised and not
                ' cancelled.
                Case Enums.EnumClass.EnOCCOperationType.EntryAuthoris, Enums.EnumClass.EnOCCOperationType.AuthoriseDelete, Enums.EnumClass.EnOCCOperationType.ReceiveAuthorisDelete
                    sSqlStr = sSqlStr & " entryauthorised <> " & vcSTATUSENTRYAUTHORISE & " and status <> " & vcStatusCancel & " and status <> " & vcStatusCancel

                Case Enums.EnumClass.EnOCCOperationType.PurShaserAuthoris

                    ' Purchase authorisation needs rows that are entry-authorised and not
                    ' despatched, with a BaseType of Outward or Purchased.
                    sSqlStr = sSqlStr & " entryauthorised = " & vcSTATUSENTRYAUTHORISE & " and despatched <> " & vcYesFlag & _
                         " and(" & " BaseType = " & BaseBillType.Outward & " or BaseType = " & BaseBillType.Purchased & " )" & _
                         " and status <> " & vcStatusCancel & " and status <> " & vcStatusCancel

                Case Enums.EnumClass.EnOCCOperationType.Despatch

                    ' Despatch lists Outward or Purchased rows that are already despatched but not
                    ' yet received.
                    sSqlStr = sSqlStr & " despatched = " & vcYesFlag & _
                        " and(" & " BaseType = " & BaseBillType.Outward & " or BaseType = " & BaseBillType.Purchased & " )" & _
                        " and status <> " & vcStatusCancel & " and status <> " & vcStatusCancel & " and received <> " & vcyesFlag

                Case Enums.EnumClass.EnOCCOperationType.Receiving

                    ' Receiving lists rows marked received but not yet receive-authorised.
                    sSqlStr = sSqlStr & " received = " & vcYesFlag & _
                        " and(" & " BaseType = " & BaseBillType.Outward & " or BaseType = " & BaseBillType.Purchased & " )" & _
                        " and status <> " & vcStatusCancel & " and status <> " & vcStatusCancel & " and receiveauthorise <> " & vcyesFlag

                Case Enums.EnumClass.EnOCCOperationType.ReceiveAuthoris

                    ' Receive authorisation lists receive-authorised rows that are not yet
                    ' realised.
                    sSqlStr = sSqlStr & " realised <> " & vcYesFlag & " and receiveauthorise = " & vcyesFlag & " and status <> " & vcStatusCancel & " and status <> " & vcStatusCancel

                Case Enums.EnumClass.EnOCCOperationType.Realisation

                    ' Realisation needs realised = 1 together with status 4, which is the value of
                    ' vcSTATUSRECIEVED, and realise authorisation not yet set.
                    sSqlStr = sSqlStr & " realised = " & vcYesFlag & " and status = " & vcSTATUSRECIEVED & " and status <> " & vcStatusCancel & " and status <> " & vcStatusCancel & " and realiseauthorise <> " & vcyesFlag

                ' Any operation value not named above adds no stage filter, so every row passing
                ' the year, type and branch filters is returned.
                Case Else
                    sSqlStr = sSqlStr & " 1 = 1 "
            End Select
            Return OpenDataTable(sSqlStr, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Hands the caller's edited OCC table straight to UpdateDataTable and returns its result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Return UpdateDataTable(rs, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists an account's OCC rows whose occdate falls between the two dates. Each row carries the
    ''' BillsControl CallingCode as Type, a text label for the status and formatted dates, and rows
    ''' come back ordered by type.
    ''' </summary>
    Public Function fFetchQueryDetails(ByVal pAcno As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Dim sSqlStr As String
        Try

            ' Oracle gets decode, To_Char and the (+) outer-join syntax. Every other DBType gets
            ' CASE, CONVERT style 103 and a LEFT OUTER JOIN. Both map statuses 1, 2, 4, 5, 6, 7
            ' and 9 to labels and anything else to '***'.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sSqlStr = "select c.CallingCode as Type,a.Year,a.OccNo, To_Char(a.Occdate,'dd/mm/yy') as ""Date"", " & _
                            "decode (a.status,1,'Booking',2,'Despatched',  4,'Despatched',5,'Received',6 ,'Realised' ," & _
                            "7 ,'Returned' , " & _
                            " 9 ,'Cancle' ,'***' ) as Cheque_Status, a.SendBankName,a.SendBranchName,a.SendCity," & _
                            " a.Chqddno as Cheque_No,a.OCCAmount,a.PurchaseAmount as Purchase,"

                ' GetIsNullForSQL supplies the dialect's null-replacement function name, so a null
                ' realiseamount is shown as 0.
                sSqlStr = sSqlStr & "To_Char(a.returndate,'dd/mm/yy') as ReturnDate,To_Char(a.realisedate,'dd/mm/yy') as RealiseDate," & _
                                    GetIsNullForSQL() & "(realiseamount,0) as  RealiseAmount"

                ' pStartDate and pEndDate must convert with CDate; otherwise the exception is
                ' rewrapped by LANVOVEXError.
                sSqlStr = sSqlStr & " from occ a , BillsControl c where a.Type = c.Code (+)  and a.acno=" & pAcno & " and a.occdate BETWEEN '" & _
                        GetDateStringForSQL(CDate(pStartDate), False) & "' and '" & GetDateStringForSQL(CDate(pEndDate), False) & "' and " & GetIsNullForSQL() & "(a.status,0) <> 8  Order by a.Type"

            Else
                sSqlStr = "select c.CallingCode as Type,a.Year,a.OccNo," & _
                            "convert(char(11),a.Occdate,103) as Date," & _
                            "Cheque_Status=case when a.Status=1 then 'Booking' " & _
                            "when a.Status=2 then 'Despatched' " & _
                            "when a.Status=4 then 'Despatched' " & _
                            "when a.Status=5 then 'Received' " & _
                            "when a.Status=6 then 'Realised' " & _
                            "when a.status=7 then 'Returned' " & _
                            "when a.Status=9 then 'Cancle' " & _
                            "else '***' end," & _
                             "a.SendBankName,a.SendBranchName,a.SendCity," & _
                            "a.Chqddno as Cheque_No,a.OCCAmount,a.PurchaseAmount as Purchase, "

                sSqlStr = sSqlStr & "convert(varchar,a.returndate,103) as ReturnDate," & _
                                    "convert(varchar,a.realisedate,103) as RealiseDate," & _
                                     GetIsNullForSQL() & "(realiseamount,0) as  RealiseAmount from occ a "

                ' A null status counts as 0 under this filter, so such rows are kept. Only status
                ' 8 is dropped. The outer join keeps OCC rows that have no BillsControl match, and
                ' their Type is then null.
                sSqlStr = sSqlStr & " left outer join BillsControl c on a.Type=c.Code where a.acno=" & pAcno & " and a.occdate BETWEEN '" & _
                        GetDateStringForSQL(CDate(pStartDate), False) & "' and '" & GetDateStringForSQL(CDate(pEndDate), False) & "' and " & GetIsNullForSQL() & "(a.status,0) <> 8  " & _
                        "Order by a.Type"

            End If
            Return OpenDataTable(sSqlStr, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "fFetchQueryDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts the rows awaiting authorisation in one branch, either booking (entry) authorisation
    ''' or purchase authorisation, depending on pListFor.
    ''' </summary>
    Public Function GetUnAuthoList(ByVal pListFor As Enums.EnumClass.AuthoIDEnum, ByVal pBranchId As Integer) As Integer
        Dim dt As DataTable
        Try
            Dim sSqlStr As String
            sSqlStr = ""
            If pListFor = Enums.EnumClass.AuthoIDEnum.OCCBooking Then
                ' Booking count: rows not entry-authorised whose status, with null read as 0, is
                ' neither 9 nor 8.
                sSqlStr = " Select Count(*) from occ a where entryauthorised = 0 and " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(status,0) <> 8 and a.branchcode= " & pBranchId
            ElseIf pListFor = Enums.EnumClass.AuthoIDEnum.OCCPurchase Then
                ' Purchase count: rows flagged as purchased but not purchase-authorised and not
                ' status 9.
                sSqlStr = " Select Count(*) from occ a where " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.ispurchased = 1 and a.purchaseauthorised = 0 and a.branchcode= " & pBranchId
            End If
            dt = OpenDataTable(sSqlStr, TableName, True)
            If dt.Rows.Count > 0 Then
                ' A null scalar is turned into 0 before CInt. With no rows at all the method also
                ' returns 0.
                Return CInt(IIf(IsDBNull(dt.Rows(0).Item(0)), 0, dt.Rows(0).Item(0)))
            Else
                Return 0
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetUnAuthoList", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Selects OCC rows by ranges of number, amount, bill date, year and type, plus a destination
    ''' kind. Unless pForPreview is set, it first marks those rows despatched with the schedule
    ''' date, operator and terminal, and pRecCnt receives the update's row count. It then returns
    ''' the matching rows with every column.
    ''' </summary>
    Public Function MarkDespatch(ByVal pBranchCode As Integer, ByVal pOperator As Integer, ByVal pDespatchSchDate As Object, _
                                 ByVal pReDespatch As Boolean, ByVal pSchTypeFrom As Short, _
                                 ByVal pSchTypeTo As Short, ByVal PFromYear As Short, _
                                 ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, _
                                 ByVal pBillDateFrom As Object, ByVal pBillDateTo As Object, _
                                 ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, _
                                 ByVal pFromSendBranch As Integer, ByVal pToSendBranch As Integer, _
                                 ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pForPreview As Boolean, _
                                 ByRef pRecCnt As Integer, ByVal pOwnBr As Short, _
                                 Optional ByVal pIsOrderbyNum As Boolean = True, Optional ByVal pFromOtherBankName As String = "", Optional ByVal pToOtherBankName As String = "", Optional ByRef pTerminalNumber As Short = Nothing, Optional ByVal sTypeList As String = "") As DataTable
        Try
            Dim sSqlStr As String
            Dim sUpdateSqlStr As String
            Dim sWhereStr As String
            Dim sOrderByStr As String
            sOrderByStr = ""
            ' Besides the ranges, rows must have a non-null status above 0 that is neither 9 nor
            ' 8, so entry-stage rows with status 0 never reach despatch.
            sWhereStr = " where branchcode = " & pBranchCode & " and OccNo between " & pFromNo & " and " & pToNo & " and OCCAmount between " & _
                    pFromAmt & " and " & pToAmt & " and OCCDate between '" & _
                    GetDateStringForSQL(CDate(pBillDateFrom), False) & "' and '" & _
                    GetDateStringForSQL(CDate(pBillDateTo), False) & _
                    "'  and year between " & PFromYear & " and " & pToYear & _
                    " and type between " & pSchTypeFrom & " and " & pSchTypeTo & " and (" & GetIsNullForSQL() & "(status,0) <> 9 and status <> 8) and (status > 0 ) "
            ' A list made only of commas and spaces, such as " , ", trims to empty and adds no
            ' type filter.
            If sTypeList.Trim(","c).Trim <> "" Then
                Dim sTypeInList As String = BuildTypeInList(sTypeList)
                If sTypeInList <> "" Then
                    sWhereStr &= " and type in (" & sTypeInList & ")"
                End If
            End If
            ' pOwnBr chooses how the send bank code and sendtoselfbranch columns must look. The
            ' send-branch range is applied only for OwnBranch, and it is checked against
            ' SendBankCode for AgentBranch. Any other pOwnBr value adds no destination filter.
            If pOwnBr = BillKind.OwnBranch Then
                sWhereStr &= " and SendBranchCode between " & pFromSendBranch & " and " & pToSendBranch & " and sendtoselfbranch = 1 and SendBankCode=999998 "
            ElseIf pOwnBr = BillKind.OtherBranch Then
                sWhereStr &= " and (SendBankcode is Null or (SendBankCode <> 999998 and SendBankCode <> 999999)) and (sendtoselfbranch is null or  sendtoselfbranch <> 1) "
            ElseIf pOwnBr = BillKind.OtherInstitute Then
                sWhereStr &= " and SendBankCode = 999999 "
            ElseIf pOwnBr = BillKind.AgentBranch Then
                sWhereStr &= " and SendBankCode between " & pFromSendBranch & " and " & pToSendBranch
            End If

            ' Purchase filter: only pPurchase gives purchased rows and only pNonPurchase gives the
            ' rest. Both true, or both false, add no condition.
            If pPurchase = True And pNonPurchase = False Then
                sWhereStr = sWhereStr & " and isPurchased = " & vcyesFlag & " "
            ElseIf pPurchase = True And pNonPurchase = True Then

            ElseIf pNonPurchase = True And pPurchase = False Then
                sWhereStr = sWhereStr & " and isPurchased <> " & vcyesFlag & " "
            End If
            ' Re-despatch leaves already-despatched rows in the selection. A normal despatch takes
            ' only rows not yet despatched.
            If pReDespatch = True Then
            Else
                sWhereStr = sWhereStr & " and despatched <> " & vcyesFlag & " "
            End If
            If pForPreview = False Then
                sUpdateSqlStr = " Update OCC set Despatched = " & vcyesFlag & ","
                ' An omitted pTerminalNumber is the Short default 0, so DespatchNode is written as
                ' 0.
                sUpdateSqlStr = sUpdateSqlStr & "despatchdate= '" & GetDateStringForSQL(CDate(pDespatchSchDate), False) & "', DespatchOperator = " & pOperator & " ,DespatchNode = " & pTerminalNumber
                sUpdateSqlStr = sUpdateSqlStr & sWhereStr

                pRecCnt = ExecuteQuery(sUpdateSqlStr, True, 180)
                ' Once the update has run, the "despatched <> 1" test would match none of the rows
                ' just marked. It is swapped for despatched = 1 and the despatch date so the
                ' select returns them. The Replace needs the exact text appended above.
                If pReDespatch = False Then
                    sWhereStr = Replace(sWhereStr, " and despatched <> " & vcyesFlag & " ", " and despatched = " & vcyesFlag & " and despatchdate = '" & GetDateStringForSQL(CDate(pDespatchSchDate), False) & "' ")
                End If

            ElseIf pReDespatch = True Then

                ' This string begins with " and" because it is appended right after the where
                ' clause. It limits the preview to rows that already carry a schedule number, in
                ' schedule order.
                sOrderByStr = " and " & GetIsNullForSQL() & "(schedulenumber,0) <> 0 order by schedulenumber "
            ElseIf pIsOrderbyNum Then
                sOrderByStr = " order by OccNo "
            Else
                ' Without OccNo ordering, rows are grouped by the destination column for their
                ' kind. In the update path sOrderByStr stays empty and no order is given.
                If pOwnBr = BillKind.OwnBranch Then
                    sOrderByStr = " order by sendBranchCode "
                Else
                    sOrderByStr = " order by sendBankcode  "
                End If
            End If
            sSqlStr = " Select " & dbHelper.GetFieldNames(vcOccTable) & " from OCC "
            sSqlStr = sSqlStr & sWhereStr & sOrderByStr

            Return OpenDataTable(sSqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDespatch", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Turns a comma list into a clean integer list for an IN clause, for example "3, 5,,7" becomes
    ''' "3,5,7". Blank items are skipped. A non-numeric item makes Integer.Parse throw, and
    ''' MarkDespatch's catch block rewraps that exception.
    ''' </summary>
    Private Function BuildTypeInList(ByVal pTypeList As String) As String
        Dim sTypes As New System.Collections.Generic.List(Of String)
        For Each sItem As String In pTypeList.Split(","c)
            If sItem.Trim <> "" Then
                sTypes.Add(Integer.Parse(sItem.Trim, System.Globalization.NumberStyles.Integer, _
                           System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", sTypes.ToArray())
    End Function
    ''' <summary>
    ''' Returns the key columns of rows bound for one destination, using the same range, purchase
    ''' and re-despatch filters as MarkDespatch but without the status &gt; 0, status 8 and
    ''' type-list checks.
    ''' </summary>
    Public Function GetBatchForBr(ByVal pBranchCode As Integer, ByVal pReDespatch As Boolean, _
                                  ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, _
                                  ByVal PFromYear As Short, ByVal pToYear As Short, _
                                  ByVal pFromNo As Integer, ByVal pToNo As Integer, _
                                  ByVal pBillDateFrom As Object, ByVal pBillDateTo As Object, _
                                  ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, _
                                  ByVal pFromAmt As Double, ByVal pToAmt As Double, _
                                  ByVal pOwnBr As Boolean, ByRef pRecCnt As Integer, _
                                  Optional ByRef pBrCode As Integer = Nothing, _
                                  Optional ByRef pBankName As String = "") As DataTable
        Try
            Dim sSqlStr As String
            Dim sWhereStr As String
            sWhereStr = " where branchcode = " & pBranchCode & " and OccNo between " & pFromNo & " and " & pToNo & " and OCCAmount between " & _
                        pFromAmt & " and " & pToAmt & " and OCCDate between '" & _
                        GetDateStringForSQL(CDate(pBillDateFrom), False) & "' and '" & _
                        GetDateStringForSQL(CDate(pBillDateTo), False) & _
                        "' and year between " & PFromYear & " and " & pToYear & _
                        " and type between " & pSchTypeFrom & " and " & pSchTypeTo & " and " & GetIsNullForSQL() & "(status,0) <> 9 "

            If pOwnBr = True Then
                sWhereStr = sWhereStr & " and sendbranchcode = " & pBrCode
            Else
                ' The bank name is upper-cased and its quotes doubled, so "O'Neil" is compared as
                ' 'O''NEIL' against UPPER(sendbankname). This matches the upper-cased names
                ' returned by DistinctBrForDispatch.
                sWhereStr = sWhereStr & " and UPPER(sendbankname) ='" & _
                                    pBankName.ToUpper.Replace("'", "''") & "'"
            End If


            If pPurchase = True And pNonPurchase = False Then
                sWhereStr = sWhereStr & " and isPurchased = " & vcyesFlag & " "
            ElseIf pPurchase = True And pNonPurchase = True Then
            ElseIf pNonPurchase = True And pPurchase = False Then
                sWhereStr = sWhereStr & " and isPurchased <> " & vcyesFlag & " "
            End If
            If pReDespatch = True Then
            Else
                sWhereStr = sWhereStr & " and despatched <> " & vcyesFlag & " "
            End If
            sSqlStr = " Select OccNo,year,type,basetype from OCC "
            sSqlStr = sSqlStr & sWhereStr

            Return OpenDataTable(sSqlStr, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetBatchForBr", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the distinct destinations, with type and basetype, among rows passing the shared
    ''' despatch filters. Each row can be fed back to GetBatchForBr as pBrCode or pBankName.
    ''' </summary>
    Public Function DistinctBrForDispatch(ByVal pBranchCode As Integer, ByVal pOperator As Integer, ByVal pDespatchSchDate As Object, ByVal pReDespatch As Boolean, _
                                         ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, ByVal PFromYear As Short, _
                                         ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, _
                                         ByVal pBillDateFrom As Object, ByVal pBillDateTo As Object, _
                                         ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, _
                                         ByVal pFromSendBranch As Integer, ByVal pToSendBranch As Integer, _
                                         ByVal pFromAmt As Double, ByVal pToAmt As Double, _
                                         ByVal pOwnBr As Boolean, ByRef pRecCnt As Integer) As DataTable
        Try

            Dim sSqlStr As String
            Dim sWhereStr As String
            ' Unlike GetBatchForBr, the send-branch range applies here in both modes, including
            ' when grouping by bank name.
            sWhereStr = " where branchcode = " & pBranchCode & " and OccNo between " & pFromNo & " and " & pToNo & _
                    " and SendBranchCode between " & pFromSendBranch & " and " & pToSendBranch & " and OCCAmount between " & _
                    pFromAmt & " and " & pToAmt & " and OCCDate between '" & _
                    GetDateStringForSQL(CDate(pBillDateFrom), False) & "' and '" & _
                    GetDateStringForSQL(CDate(pBillDateTo), False) & _
                    "' and year between " & PFromYear & " and " & pToYear & _
                    " and type between " & pSchTypeFrom & " and " & pSchTypeTo & " and " & GetIsNullForSQL() & "(status,0) <> 9 "

            If pPurchase = True And pNonPurchase = False Then
                sWhereStr = sWhereStr & " and isPurchased = " & vcyesFlag & " "
            ElseIf pPurchase = True And pNonPurchase = True Then
            ElseIf pNonPurchase = True And pPurchase = False Then
                sWhereStr = sWhereStr & " and isPurchased <> " & vcyesFlag & " "
            End If
            If pReDespatch = True Then
            Else
                sWhereStr = sWhereStr & " and despatched <> " & vcyesFlag & " "
            End If


            ' pOwnBr picks the grouping key. Bank names are upper-cased so spelling differences in
            ' case collapse into one destination.
            If pOwnBr = True Then
                sSqlStr = " Select distinct SendBranchCode, Type,basetype from OCC "
            Else
                sSqlStr = " Select distinct UPPER(SendBankName) SendBankName, Type,basetype from OCC "
            End If
            sSqlStr = sSqlStr & sWhereStr

            Return OpenDataTable(sSqlStr, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "DistinctBrForDispatch", gModuleName, True)
        End Try
    End Function

    ' 08.11.2001 inserat rec in duedate history after approval
    Public Function InsRecInHistory(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OCCNumber As Integer, ByVal pYear As Integer) As Boolean
        Try
            Dim sSqlStr As String
            Dim Autono As Integer
            Autono = GetNextAutoNo("DueDateHistory")
            sSqlStr = " Insert into DueDateHistory (BranchCode,HistoryNo,Year,Type, OrgDueDate,ExtendedDays,DueDtOperator," & _
                      " IsDueDtAuthorised,DueDtSupervisor,DueDtChangeDt, DueDtChangeNode,DueDtAuthoNode ) " & _
                      "Select BranchCode,OccNo,Year,Type, OrgDueDate,ExtendedDays,DueDtOperator, " & _
                      "IsDueDtAuthorised,DueDtSupervisor,DueDtChangeDt, DueDtChangeNode,DueDtAuthoNode from OCC" & _
                      " where type = " & pBillsType & " And OccNo = " & OCCNumber & " And Year = " & _
                      pYear & " And BranchCode = " & pBranchCode & " And " & GetIsNullForSQL() & "(status,0) <> 9 "

            ExecuteQuery(sSqlStr, True, 180)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsRecInHistory", gModuleName, True)
        End Try
    End Function
    'checks presense of rec in DueDate History
    Public Function RestoreFromHist(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OCCNumber As Integer, ByVal pYear As Integer) As Boolean
        Dim dt As DataTable = Nothing
        Try
            Dim sSqlStr As String
            sSqlStr = " Select max(Auto) from DueDateHistory where type = " & pBillsType & " And HistoryNo = " & OCCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode
            dt = OpenDataTable(sSqlStr, TableName, True)
            ' MAX over no rows still gives one row holding null, so the IsDBNull test, and not the
            ' row count, decides the result.
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0).Item(0)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "RestoreFromHist", gModuleName, True)
        Finally
            If dt IsNot Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    'retrieves the latest due date history record
    Public Function GetHistRec(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal OCCNumber As Integer, ByVal pYear As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim AutoNo As Integer
            Dim sSqlStr As String
            sSqlStr = " Select max(Auto) from DueDateHistory where type = " & pBillsType & " And HistoryNo = " & OCCNumber & " And Year = " & pYear & " And BranchCode = " & pBranchCode
            dt = OpenDataTable(sSqlStr, TableName, True)
            If dt.Rows.Count > 0 Then
                ' With no history the MAX is null, so AutoNo becomes 0 and the second query looks
                ' for auto = 0.
                AutoNo = IIf(IsDBNull(dt.Rows(0).Item(0)), 0, dt.Rows(0).Item(0))
                sSqlStr = " Select " & dbHelper.GetFieldNames("DueDateHistory") & " from DueDateHistory where auto = " & AutoNo
                Return OpenDataTable(sSqlStr, TableName, True)
            Else
                Return Nothing
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetHistRec", gModuleName, True)
        Finally
            ' Only the MAX lookup table is disposed here. The table returned to the caller is a
            ' separate object from the second OpenDataTable call.
            If dt IsNot Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Finds rows in a branch by cheque or DD number, excluding statuses 9 and 8. As in GetRecord,
    ''' a supplied sQuery replaces the built text.
    ''' </summary>
    Public Function GetRecOnBrChqNo(ByVal pBranchCode As Integer, ByVal pChqNo As Object, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSqlStr As String
            'Return rec on condition of branchcode and Ddnumber
            If IsNothing(sQuery) = True Then
                ' Appending "" turns a Nothing pChqNo into an empty string, and single quotes are
                ' doubled before the value is quoted.
                sSqlStr = "Select " & dbHelper.GetFieldNames(vcOccTable) & " from " & vcOccTable & " where ChqDDNo = '" & Replace(pChqNo & "", "'", "''") & "' And BranchCode = " & pBranchCode & " And (" & GetIsNullForSQL() & "(status,0) <> 9 and status <> 8) "
            Else
                sSqlStr = sQuery
            End If
            Return OpenDataTable(sSqlStr, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecOnBrChqNo", gModuleName, True)
        End Try
    End Function
    ' gets blank rec set of Next YearBillInt table
    Public Function getNxtYrIntData() As DataTable
        Try
            Dim AutoNo As Integer
            Dim sSqlStr As String
            AutoNo = GetNextAutoNo("NextYearBillInt")
            sSqlStr = " Select " & dbHelper.GetFieldNames("NextYearBillInt") & " from NextYearBillInt where 1 = 2"
            Return OpenDataTable(sSqlStr, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "getNxtYrIntData", gModuleName, True)
        End Try
    End Function
    'insert update into table NextYeatInt
    Public Function InsertUpdateNxtYrInt(ByRef rs As DataTable) As Boolean
        Try
            Dim AutoNo As Integer
            AutoNo = GetNextAutoNo("NextYearBillInt")
            rs.Rows(0).Item("auto") = AutoNo
            Return UpdateDataTable(rs, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateNxtYrInt", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the highest schedule number used in the given year: a maximum of 41
    ''' gives 42, and a year with no rows gives 1.
    ''' </summary>
    Public Function GetNewScheduleNo(ByVal Year As Integer) As Integer
        Dim Dt As New DataTable
        Dim sSqlStr As String
        Try
            ' The column is converted to a number before MAX, so '10' ranks above '9' instead of
            ' being compared as text.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sSqlStr = " select max(to_number(nvl(schedulenumber,0))) as AutoNo from occ where year = " & Year
            Else
                sSqlStr = " select max(Convert(int,isnull(schedulenumber,0))) as AutoNo from occ where year = " & Year
            End If
            Dt = OpenDataTable(sSqlStr, "", True)
            Return CInt(IIf(IsDBNull(Dt.Rows(0).Item("AutoNo")), 0, Dt.Rows(0).Item("AutoNo"))) + 1
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetNewScheduleNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves an OCC table whose schedule numbers the caller has filled in, passing it straight to
    ''' UpdateDataTable.
    ''' </summary>
    Public Function UpdateOccSchdNo(ByVal Dt As DataTable) As Boolean
        Try

            Return UpdateDataTable(Dt, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "UpdateOccSchdNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the branch's rows dated on the schedule date that are not yet despatched, with null
    ''' read as 0, and not status 9 or 8. A Nothing scalar becomes 0.
    ''' </summary>
    Public Function OCCDespatchPending(ByVal pBranchCode As Integer, ByVal pDespatchSchDate As Object) As Integer
        Try
            Dim Temp As Object
            Dim sSqlStr As String

            sSqlStr = " Select count(*) from OCC where " & GetIsNullForSQL() & "(despatched,0) <> 1  and occdate ='" & GetDateStringForSQL(CDate(pDespatchSchDate), False) & "' and " & GetIsNullForSQL() & "(status,0) <> 9 and  " & GetIsNullForSQL() & "(status,0) <> 8 and  branchcode = " & pBranchCode
            Temp = ExecuteScalar(sSqlStr, True)
            If IsNothing(Temp) Then
                OCCDespatchPending = 0
            Else
                OCCDespatchPending = Temp
            End If
        Catch ex As Exception

            ' The label passed here is "DespatchPending", not the method's own name.
            Throw LANVOVEXError(ex, "DespatchPending", gModuleName, True)
        End Try
    End Function
    'AE108 (Check for the occ instrument no entry)
    Public Function IsValidInstrumentNo(ByVal acno As Long, ByVal instrumentno As Long) As Boolean
        Dim ChqDDValue As Object
        Try
            ChqDDValue = ExecuteScalar("select count(*) from OCC where acno= " & acno & " and chqddno=" & instrumentno & " and status=0", True)
            ' With Option Strict Off the Object count is compared with 0 through late binding.
            ' OrElse stops a Nothing result from reaching that comparison.
            If IsNothing(ChqDDValue) OrElse ChqDDValue = 0 Then
                IsValidInstrumentNo = True
            Else
                IsValidInstrumentNo = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidInstrumentNo", gModuleName, True)
        End Try
    End Function
End Class
