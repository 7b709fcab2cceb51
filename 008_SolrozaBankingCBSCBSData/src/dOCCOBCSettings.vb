#Region "Imports"

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
#End Region

'Purpose            : Class which interacts with the Database for OCC,OBC Rates & Receive
'Added on           : Aug 05 2003
Public Class dOCCOBCIntCalc
    Inherits DataCommon

#Region "SecModules"
    'Contains named constants for the functionality to which rights are checked in this class
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOCCOBCIntCalc"
    ''' <summary>
    ''' Passed as the table name to OpenDataTable by every read in this class, including the
    ''' ones that read OCC, OBC and OCCOBCIntRate.
    ''' </summary>
    Protected Const TableName As String = "OCCOBCIntCalc"

#End Region

#Region "Added For Objects"
    Private mvarFromDt As Object
    Private mvarToDt As Object
#End Region

#Region "DB Functions"
#Region "Queries Searches & Read"
   
    '***********************************************************************************************
    'Procedure Name    : GetRecForDate
    'Purpose           : Returns Nothing.
    'Inputs            : None
    'Outputs           : Nothing
    '***********************************************************************************************
    Public Function GetRecForDate() As DataTable
        Try
            Return Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecForDate", gModuleName, True)
        End Try
    End Function

    '***********************************************************************************************
    'Procedure Name    : FindIntApplInPrd
    'Purpose           : Returns 0.
    'Inputs            : pFromDate, pToDate
    'Outputs           : 0
    '***********************************************************************************************
    Public Function FindIntApplInPrd(ByVal pFromDate As Object, ByVal pToDate As Object) As Double
        Try
            Return 0
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FindIntApplInPrd", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : FindIntRateForDt
    'Purpose           : Returns the authorised Interest Rate effective on the given date
    '                  : for the given Bill type.
    'Inputs            : pForDate, pBillCtrlType
    'Outputs           : Interest Rate, 0 if none found
    '***********************************************************************************************
    Public Function FindIntRateForDt(ByVal pForDate As Object, ByVal pBillCtrlType As EnOCCOBCBaseType) As Double
        Try
            Dim rs As DataTable
            Dim SqlStr As String
            Dim mxAuto As Integer

            ' Grouping by auto gives one row per authorised rate record dated on or before
            ' pForDate. Only the auto of the first row returned is used below.
            SqlStr = " Select auto, max(EffectiveDate) from OCCOBCIntRate " & _
                  " where EffectiveDate <= '" & GetDateStringForSQL(pForDate, False) & "' " & _
                  " and Authorised = 1 " & _
                  " and BillType = " & pBillCtrlType

            SqlStr = SqlStr & " group by auto "

            rs = OpenDataTable(SqlStr, TableName, True)

            ' 0 also means that no rate exists on or before the date, so a caller cannot tell
            ' this apart from a stored rate of zero.
            If rs.Rows.Count = 0 Then
                mxAuto = 0
                Return 0
            End If

            ' A null auto is taken as 0. IIf evaluates both branches, but reading the cell
            ' does not fail on DBNull, so this line is still safe to evaluate.
            mxAuto = IIf(IsDBNull(rs.Rows(0).Item(0)), 0, rs.Rows(0).Item(0))
            If mxAuto > 0 Then
                SqlStr = " Select IntRate from OCCOBCIntRate " & _
                         " where Auto = " & mxAuto
            End If
            rs = OpenDataTable(SqlStr, TableName, True)
            If rs.Rows.Count = 0 Then
                Return 0
            End If
            ' Assigning to the function name sets the return value. A DBNull IntRate cannot
            ' convert to Double, so it throws and is rethrown through LANVOVEXError.
            FindIntRateForDt = rs.Rows(0).Item("IntRate")

        Catch myError As Exception
            Throw LANVOVEXError(myError, "FindIntRateForDt", gModuleName, True)
        End Try
    End Function

    '***********************************************************************************************
    'Procedure Name    : FindIntRateInPrd
    'Purpose           : Returns the authorised Rate records effective within the given period
    '                  : for the given Bill type.
    'Inputs            : pFromDate, pToDate, pBillsCtrlType
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function FindIntRateInPrd(ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pBillsCtrlType As EnOCCOBCBaseType) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String
            ' BETWEEN includes both ends, so rates that take effect on pFromDate or on pToDate
            ' are both returned. If nothing matches, the result is an empty table, not
            ' Nothing.
            SqlStr = " Select " & GetFieldNames("OCCOBCIntRate") & _
                     " from OCCOBCIntRate " & _
                     " where EffectiveDate between '" & GetDateStringForSQL(pFromDate, False) & "'" & _
                     " and '" & GetDateStringForSQL(pToDate, False) & "' " & _
                     " and Authorised = 1 " & _
                     " and BillType = " & pBillsCtrlType

            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "FindIntRateInPrd", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : fFindBillsInPrd
    'Purpose           : Returns the purchased OCC bills running on the From Date for the branch.
    'Inputs            : pFromDate, pToDate, PBrCode
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function fFindBillsInPrd(ByVal pFromDate As Object, ByVal pToDate As Object, ByVal PBrCode As Int32) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String

            ' Both date tests use pFromDate. A bill qualifies when pFromDate falls between its
            ' purchase date and its original due date, both ends included. For example, a bill
            ' purchased on day 1 and due on day 30 qualifies for any pFromDate from day 1 to
            ' day 30.
            SqlStr = " Select " & GetFieldNames("OCC") & _
                     " from occ" & _
                     " where purchasedate <= '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                     " and orgduedate >= '" & GetDateStringForSQL(pFromDate, False) & "'" & _
                     " and branchcode = " & PBrCode & _
                     " and InterestPrd in (1,2) "

            ' Rows with a null ispurchased fail this equality and are left out.
            SqlStr = SqlStr & " and ispurchased = 1 "
            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fFindBillsInPrd", gModuleName, True)
        End Try

    End Function


    '***********************************************************************************************
    'Procedure Name    : FindBillsForDay
    'Purpose           : Returns the OCC bills not received whose next interest application
    '                  : falls on the given date, for the branch.
    'Inputs            : pForDate, PBrCode
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function fFindBillsForDay(ByVal pForDate As Object, ByVal PBrCode As Int32) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String

            ' In SQL a null Received does not satisfy received <> 1, so bills with a null
            ' Received are left out. The date test is an exact match, so a bill whose
            ' NextIntApplDate is earlier than pForDate is not returned on a later day.
            SqlStr = " Select " & GetFieldNames("OCC") & _
                     " from OCC where received <> 1 " & _
                     " and NextIntApplDate = '" & GetDateStringForSQL(pForDate, False) & "' " & _
                     " and branchcode = " & PBrCode
            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fFindBillsForDay", gModuleName, True)
        End Try


    End Function


    '***********************************************************************************************
    'Procedure Name    : fFindBillsForBkDt
    'Purpose           : Returns the OCC bills with interest last applied on or after the
    '                  : given date, for the branch.
    'Inputs            : pForDate, PBrCode
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function fFindBillsForBkDt(ByVal pForDate As Object, ByVal PBrCode As Int32) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String

            ' No Received or purchase test is applied here, so received bills whose last
            ' application date is on or after pForDate are also returned.
            SqlStr = " Select " & GetFieldNames("OCC") & _
                     " from OCC where  " & _
                     " LastIntAppldate >= '" & GetDateStringForSQL(pForDate, False) & "' " & _
                     " and branchcode = " & PBrCode
            
            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fFindBillsForBkDt", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : fGetOCCRecToReverse
    'Purpose           : Would return the list of OCC records which needs to get their purchase flag 
    '                   reversed.
    'Inputs            : None
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function fGetOCCRecToReverse() As DataTable
        Try
            Dim SqlStr As String
            ' Received is tested for null explicitly, because a null Received alone would fail
            ' received <> 1 and drop the row.
            SqlStr = " Select " & GetFieldNames("occ") & _
                     " from occ where isReserveForNxtYear = 1 " & _
                     " and (Received is null or received <> 1) " & _
                     " and (ispurchased is not null or ispurchased = 1) "

            Return OpenDataTable(SqlStr, TableName, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fGetOCCRecToReverse", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : fGetOBCRecToReverse
    'Purpose           : Would return the list of OBC records which needs to get their purchase flag 
    '                   reversed.
    'Inputs            : None
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function fGetOBCRecToReverse() As DataTable
        Try
            Dim SqlStr As String
            ' The OBC table keeps its received flag in isReceived, not Received as OCC does.
            ' Null is again tested explicitly so that such rows are kept.
            SqlStr = " Select " & GetFieldNames("obc") & _
                     " from obc where isReserveForNxtYear = 1 " & _
                     " and (isReceived is null or isreceived <> 1) " & _
                     " and (ispurchased is not null or ispurchased = 1) "
            Return OpenDataTable(SqlStr, TableName, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fGetOBCRecToReverse", gModuleName, True)
        End Try
    End Function
#End Region

#Region "DB Set"
    '***********************************************************************************************
    'Procedure Name    : InsertUpdateRecord
    'Purpose           : Common Function to Save both new Data and update a modified Data.
    'Inputs            : Record Set
    'Outputs           : If committed returns True
    '***********************************************************************************************
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Unlike dOCCOBCIntRate, this class assigns no auto numbers before saving.
            Return UpdateDataTable(rs, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region

#End Region
End Class

'Purpose            : Class which interacts with the Database for OCC,OBC Rates & Receive
'Added on           : Aug 05 2003
Public Class dOCCOBCIntRate
    Inherits DataCommon
#Region "SecModules"
    'Contains named constants for the functionality to which rights are checked in this class
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOCCOBCIntRate"
    Protected Const TableName As String = "OCCOBCIntRate"
#End Region

#Region "DB Functions"
#Region "Queries Searches & Read"
    '***********************************************************************************************
    'Procedure Name    : GetRecord
    'Purpose           : Would return the Rate records of the latest Effective Date for the
    '                  : Bill type, up to the working date if given.
    'Inputs            : pBillType, pWrkDate, sQuery
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function GetRecord(ByRef pBillType As EnOCCOBCBaseType, _
                         Optional ByVal pWrkDate As Object = Nothing, _
                         Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs, rs1 As DataTable
        Dim SqlStr As String
        Dim pEffeDate As Object

        Try
            If IsNothing(sQuery) Then
                ' Records with status 9 are skipped. A null status is read as 0 and so passes.
                ' max() is an aggregate, so this query always returns exactly one row, which
                ' is null when no record matches.
                SqlStr = "Select max(effectivedate) " & _
                         " from OCCOBCIntRate" & _
                         " where BillType = " & pBillType & _
                         " and (" & GetIsNullForSQL() & "(status,0) <> 9 " & _
                         " or status is null ) "
                ' pWrkDate caps the effective date. CDate throws on a value it cannot convert,
                ' and the error is rethrown through LANVOVEXError.
                If Not IsNothing(pWrkDate) Then
                    SQLSTR = SQLSTR & " and EffectiveDate <= '" & _
                            GetDateStringForSQL(CDate(pWrkDate), False) & "' "
                End If
            Else
                ' A caller's query replaces the max query entirely. It must return the
                ' effective date in column 0, because only Item(0) is read below.
                SQLSTR = CStr(sQuery)
            End If
            rs = OpenDataTable(SqlStr, TableName, True)
            If rs.Rows.Count > 0 Then
                pEffeDate = rs.Rows(0).Item(0)
                If Not (IsDBNull(pEffeDate)) Then
                    SqlStr = "Select " & GetFieldNames(TableName) & " from occobcintrate" & _
                             " where effectivedate = '" & GetDateStringForSQL(pEffeDate, False) & "' "
                Else
                    ' When no effective date is found, the whole OCCOBCIntRate table is
                    ' returned, not an empty table.
                    SqlStr = "Select " & GetFieldNames(TableName) & " from occobcintrate"
                End If
            End If
            rs1 = OpenDataTable(SqlStr, TableName, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName, True)
        End Try
        Return rs1

    End Function

    '***********************************************************************************************
    'Procedure Name    : GetRecordOnAuto
    'Purpose           : Would return the Rate record for the given Auto number.
    'Inputs            : pAuto, sQuery
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function GetRecordOnAuto(ByRef pAuto As Integer, _
                                    Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim rs As DataTable
            Dim SqlStr As String
            ' When sQuery is given it replaces the whole query, and pAuto is not applied.
            If IsNothing(sQuery) Then
                SqlStr = "Select " & GetFieldNames(TableName) & " from    OCCOBCIntRate" & _
                     " where auto = " & pAuto & _
                     " and (" & GetIsNullForSQL() & "(status,0) <> 9 " & _
                     " or status is null) "
            Else
                SqlStr = sQuery
            End If
            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecordOnAuto", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : GetRecordOnDate
    'Purpose           : Would return the Rate records for the given Effective Date and Bill type.
    'Inputs            : pDate, pBillType, sQuery
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function GetRecordOnDate(ByRef pDate As Object, ByRef pBillType As Integer, _
                                    Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim rs As DataTable
            Dim SqlStr As String

            If IsNothing(sQuery) Then
                SqlStr = "Select " & GetFieldNames(TableName) & " from    OCCOBCIntRate" & _
                         " where EffectiveDate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                         " and BillType = " & pBillType & _
                         " and (" & GetIsNullForSQL() & "(status,0) <> 9 " & _
                         " or status is null) "
            Else
                SqlStr = sQuery
            End If
            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecordOnDate", gModuleName, True)
        End Try
    End Function

#End Region

#Region "DB Set"
    '***********************************************************************************************
    'Procedure Name    : InsertUpdateRecord
    'Purpose           : Common Function to Save both new Rates and update a modified Rate.
    '                  : Auto Serial Number of new Rates is Obtained.
    'Inputs            : Record Set
    'Outputs           : If committed returns True
    '***********************************************************************************************
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim lgAuto As Double
        Dim dr As DataRow
        Dim mnyExpen As Double

        Try
            ' One call supplies the first number, and added rows are numbered consecutively
            ' from it in row order. For example, if 41 is returned and there are three added
            ' rows, they get 41, 42 and 43. Modified rows keep their existing auto.
            lgAuto = GetNextAutoNo(TableName)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next

            ' The save runs only after every added row has its auto set.
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region

#End Region
End Class

'Purpose            : Class which interacts with the Database for OCC,OBC Rates & Receive
'Added on           : Aug 05 2003
Public Class dOCCOBCReceive
    Inherits DataCommon

#Region "SecModules"
    'Contains named constants for the functionality to which rights are checked in this class
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOCCOBCReceive"
    Protected Const TableName As String = "OCCOBCReceive"
    'Table for Branch Running Numbers is BranchRunningNumbers
    Const vcBatchNoBranchTable As String = "BranchRunningNumbers"
    'In the BranchRunningNumbers running no col name is RunningNoCode value is LastRunningNo 
    'Column name for tracking Batch Numbers
    Const vcRunningNoCode As String = "Batch No"
    'Status Flags Defns
    Const vcStatusEntry As Short = 0
    Const vcStatusAuthorised As Short = 1
    Const vcStatusRealized As Short = 2
    ''' <summary>
    ''' 9 is the status value that the queries in this class hard-code in their filters to
    ''' exclude records.
    ''' </summary>
    Const vcStatusCancel As Short = 9
    'For Datafile format
    Const VcFieldDelimiter = "^"
    Const VcRecordDelimiter = "|"
    'Trancation Related consts
    'Max Fileformat specified is 6 OCC no Len , this is to avoid Truncation error during Insert of Rec
    Const vcfOCCNumberLen As Byte = 6
    Const vcOccOBCRecTable As String = "OCCOBCReceive"
    Const vcBillsCtrlTable As String = "billscontrol"
    Const vcBillsCtrlBranchTable As String = "billscontrolbranch"

#End Region

#Region "DB Functions"
#Region "Queries Searches & Read"

    '***********************************************************************************************
    'Procedure Name    : GetRecord
    'Purpose           : Would Return OCC,OBC Receive record in DB
    'Inputs            : BranchCode, BatchNo, sQuery, pCheckReceivedAutho
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function GetRecord(ByVal pBranchCode As Int32, ByVal pBatchNo As Integer, _
                              Optional ByVal sQuery As Object = Nothing, _
                              Optional ByVal pCheckReceivedAutho As Boolean = False) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String

            If IsNothing(sQuery) Then
                SqlStr = "Select " & GetFieldNames("OCCOBCReceive") & _
                          " from OCCOBCReceive where BatchNo = " & pBatchNo
                SqlStr = SqlStr & " and branchcode = " & pBranchCode
                ' A null status is read as 0 and kept.
                SqlStr = SqlStr & " and " & GetIsNullForSQL() & "(status,0) <> 9 "
                ' When this is set, only rows whose receipt is not yet authorised are
                ' returned.
                If pCheckReceivedAutho Then
                    SqlStr = SqlStr & " and receiveauthorised = 0 "
                End If
            Else
                ' sQuery replaces the whole query, including the batch and branch tests.
                ' SetNextBatchNumber relies on this to read BranchRunningNumbers through this
                ' method.
                SqlStr = sQuery
            End If
            ' The result is named OCCOBCReceive even when sQuery reads another table.
            ' SetNextBatchNumber renames it afterwards.
            rs = OpenDataTable(SqlStr, "OCCOBCReceive", True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : GetList
    'Purpose           : Would Return the Receive records of a Batch for the branch
    'Inputs            : BranchCode, BatchNo
    'Outputs           : List in a DataTable, Reference is returned
    '***********************************************************************************************
    Public Function GetList(ByVal pBranchCode As Int32, Optional ByVal pBatchNo As Int32 = 0) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String

            ' The default pBatchNo of 0 returns rows stored with batch number 0. Unlike
            ' GetRecord, there is no status filter, so status 9 rows are included.
            SqlStr = " Select " & GetFieldNames("OCCOBCReceive") & _
                    " from OCCOBCReceive where batchno = " & pBatchNo & _
                    "  and branchcode =" & pBranchCode
            
            rs = OpenDataTable(SqlStr, "OCCOBCReceive", True)

            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetList", gModuleName, True)
        End Try
    End Function

#End Region

#Region "DB Set & Insert"


    '***********************************************************************************************
    'Procedure Name    : InsertUpdateRecord
    'Purpose           : Common Function to Save both new Data and update a modified Data,
    '                  : All fields are passed in the Rsultset provided,the values are transacted 
    'Inputs            : Record Set
    'Outputs           : If committed returns True
    '***********************************************************************************************
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' SetNextBatchNumber also saves BranchRunningNumbers rows through here, after
            ' renaming the table.
            Return UpdateDataTable(rs, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    '***********************************************************************************************
    'Procedure Name    : fGetBatchNumber
    'Purpose           : Returns the Next available Batch number. From the View Running Numbers.
    'Inputs            : BranchCode
    'Outputs           : Batch Number
    '***********************************************************************************************
    Public Function fGetBatchNumber(ByVal pBranchCode As Int32) As Integer
        Try
            ' The counter row is keyed by branch and the RunningNoCode "Batch No".
            Return GetNextBatchNumber(vcBatchNoBranchTable, pBranchCode, vcRunningNoCode)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fGetBatchNumber", gModuleName, True)
        End Try
    End Function

    '***********************************************************************************************
    'Procedure Name    : SetNextBatchNumber
    'Purpose           : Sets the New Running Number  in the DB.
    'Inputs            : BranchCode
    'Outputs           : New Batch Number if Running Number is Set, else 0
    '***********************************************************************************************
    Public Function SetNextBatchNumber(ByRef pBranchCode As Int32) As Integer
        Try
            Dim rs As DataTable
            Dim SqlStr As String
            Dim pNewNo As Integer
            Dim myRow As DataRow

            ' The branch code is compared as quoted text. UPPER makes the RunningNoCode match
            ' case-insensitive against vcRunningNoCode in upper case.
            SqlStr = " Select " & GetFieldNames(vcBatchNoBranchTable) & _
                     " from BranchRunningNumbers where branchcode = '" & pBranchCode & _
                     "'  and UPPER(RunningNoCode) = 'BATCH NO'"
            ' Passed as sQuery, so GetRecord runs this text as is and the batch number 0 plays
            ' no part.
            rs = GetRecord(pBranchCode, 0, SqlStr)
            ' The table is renamed so that the save below is made under BranchRunningNumbers
            ' rather than OCCOBCReceive.
            rs.TableName = vcBatchNoBranchTable
            ' The next number is taken before the counter row is changed and is then stored as
            ' the last running number.
            pNewNo = GetNextBatchNumber(vcBatchNoBranchTable, pBranchCode, vcRunningNoCode)
            If rs.Rows.Count > 0 Then
                rs.Rows(0)("lastrunningno") = pNewNo
                If InsertUpdateRecord(rs) Then
                    Return pNewNo
                Else
                    ' 0 tells the caller that the counter was not saved.
                    Return 0
                End If
            Else
                ' The branch has no counter row yet, so one is created with its last running
                ' number at 0.
                myRow = rs.NewRow()
                myRow("BranchCode") = pBranchCode
                myRow("RunningNoCode") = vcRunningNoCode
                myRow("LastRunningNo") = 0
                rs.Rows.Add(myRow)
                InsertUpdateRecord(rs)
                'Reopen Recordset'
                SqlStr = " Select  " & GetFieldNames(vcBatchNoBranchTable) & _
                          " from BranchRunningNumbers where branchcode = '" & pBranchCode & _
                          "'  and UPPER(RunningNoCode) = 'BATCH NO'"
                rs = GetRecord(pBranchCode, 0, SqlStr)
                rs.TableName = vcBatchNoBranchTable
                pNewNo = GetNextBatchNumber(vcBatchNoBranchTable, pBranchCode, vcRunningNoCode)
                ' The new counter row then takes the first number, as an existing one does above.
                rs.Rows(0)("lastrunningno") = pNewNo
                If InsertUpdateRecord(rs) Then Return pNewNo
            End If
            rs = Nothing

        Catch myError As Exception
            Throw LANVOVEXError(myError, "SetNextBatchNumber", gModuleName, True)
        End Try
    End Function

#End Region

#Region "Other Utility Functions"
    '***********************************************************************************************
    'Procedure Name    : fGetRecsForRealisation
    'Purpose           : Returns the Batch numbers and the Date for which Realisation is reqd
    '                    OCC Receive is made by branch and Batches for individual raise date not
    '                    collected, hence is the need of this func.
    '                    Batchno is Unique to certain branch,hence branch code is param
    'Inputs            : BranchCode
    'Outputs           : DataTable, Nothing if BranchCode is 0
    '***********************************************************************************************
    Public Function fGetRecsForRealisation(ByRef pBranchCode As Int32) As DataTable
        Try
            ' A branch code of 0 gives Nothing rather than an empty table, so callers must
            ' check for Nothing before reading rows.
            If pBranchCode = 0 Then
                Return Nothing
            End If
            Dim rs As DataTable
            Dim SqlStr As String

            ' Receive rows are matched to BillsControl through BillType = Code. DISTINCT
            ' removes repeats of the same date, batch, bill number, calling code and year.
            SqlStr = "select distinct ReceiveDate as 'Received Date', BatchNo,OccObcNo,B.CallingCode,receivyuear " & _
                     " from OccObcReceive A,BillsControl B " & _
                     " where ReceiveBy = 1" & _
                     " and  Realised = 0  and  a.BillType = B.Code " & _
                     " and BranchCode = " & pBranchCode

            rs = OpenDataTable(SqlStr, "OCCOBCReceive", True)

            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "fGetRecsForRealisation", gModuleName, True)
        End Try
    End Function

    '***********************************************************************************************
    'Procedure Name    : fGetIndividulaRec
    'Purpose           : Builds the query for the Records Details of the given Batch Bill Year
    'Inputs            : BranchCode, BatchNo BillNo and billyear
    'Outputs           : Empty string
    '***********************************************************************************************
    Public Function fGetIndividulaRec(ByRef pBranchCode As Int32, ByRef pBatchNo As Int32, _
                          ByRef pBillNo As Int32, ByRef pBillType As Integer, _
                          ByRef pBillYear As Short) As String

        Dim SqlStr As String
        Dim rs As DataTable

        SqlStr = " Select " & GetFieldNames("OCCOBCReceive") & _
                 " from OCCOBCReceive  where branchcode = " & pBranchCode & _
                 " and BatchNo = " & pBatchNo & _
                 " and billno = " & pBillNo & _
                 " and billtype = " & pBillType & _
                 " and billyear = " & pBillYear

        Return ""


    End Function

#End Region

#Region "Quick Utilities"
    '***********************************************************************************************
    'Procedure Name    : GetUnAuthoList
    'Purpose           : Returns the number of Records Not authorised List for a branch
    'Inputs            : Authorisation ID determines the kind of Fund authorised record
    '                  : BranchCode
    'Outputs           : Count of unauthorised batches for the branch
    '***********************************************************************************************
    Public Function GetUnAuthoList(ByVal pListFor As AuthoIDEnum, _
                                   ByVal pBranchId As Int32) As Integer
        'Purpose           : Returns the counts of records unauthorised in the table

        Try
            Dim SqlStr As String = ""
            Dim rsList As DataTable
            If pListFor = AuthoIDEnum.OCCOBCReceipt Then
                ' This counts distinct batches, not rows. For example, 5 unauthorised receipts
                ' spread over 2 batches give 2. Status 9 rows are excluded, and a null status
                ' counts as 0.
                SqlStr = " select count( distinct batchno) " & _
                             " from occobcreceive a " & _
                             " where a.receiveauthorised = 0 " & _
                             " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & _
                             " and a.branchcode= " & pBranchId
            End If
            rsList = OpenDataTable(SqlStr, "OCCOBCReceive", True)
            If rsList.Rows.Count <= 0 Then
                Return 0
            Else
                ' A count normally returns one row. A null value is still mapped to 0.
                Return IIf(IsDBNull(rsList.Rows(0)(0)), 0, rsList.Rows(0)(0))
            End If

        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetUnAuthoList", gModuleName, True)
        End Try
    End Function

#End Region

#End Region
End Class
