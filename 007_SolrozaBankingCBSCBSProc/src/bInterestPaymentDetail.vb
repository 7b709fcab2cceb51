' Keeps one interest-payment distribution row for a deposit account in memory and moves it between
' the data class dInterestPaymentDetail and public properties. GetRecord, GetRecordByAuto and
' GetRecordByPrimaryKeys load the shared table rsMain, and FillProperties copies its first row
' into the properties. InsertUpdateRecord may log differences through RecordChanges, and then
' FillRs writes the properties back before the table is saved. A second path handles whole
' distributions as text: the fetch methods fill TDIntDistributionStr and TDMatDistributionStr, and
' UpdateIntMatAcNosInBatch parses them to replace stored rows, so those strings must be set first.
' Every Sub and Function rethrows failures through LANVOVEXError with the module name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bInterestPaymentDetail
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError by every Sub and Function here, so a rethrown error
    ''' shows which class it came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInterestPaymentDetail"

    ''' <summary>
    ''' Backs Auto_Renamed, which maps to the Auto column. FillRs never writes it back, so it is
    ''' only read from loaded rows.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    ''' <summary>
    ''' Short, so a DepositNumber column value above 32767 makes FillProperties fail on conversion.
    ''' </summary>
    Private mvarDepositNumber As Short
    Private mvarPayToAcno As Double
    Private mvarPayToName As String
    Private mvarSubBank As Short
    Private mvarRemitBranchCode As String
    Private mvarSubTrnCode As String
    Private mvarScheduleType As String
    Private mvarCommissionType As Short
    Private mvarExchangeType As Short
    Private mvarAuthoSign1 As String
    Private mvarAuthoSign2 As String
    ''' <summary>
    ''' RecordChanges maps 1 to history record type 16 and 2 to type 15. The batch inserts in
    ''' UpdateIntMatAcNosInBatch always store 1.
    ''' </summary>
    Private mvarCrDrInd As Short
    Private mvarPercentage As Decimal
    ''' <summary>
    ''' Rows with IntMat 0 form the interest split and rows with 1 the maturity split, as the two
    ''' queries in UpdateIntMatAcNosInBatch select them.
    ''' </summary>
    Private mvarIntMat As Short

    Private mvarStatus As Short
    ''' <summary>
    ''' Only AcAddEditEnum.Modify makes InsertUpdateRecord write change history; any other value
    ''' saves without history.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Zero means no batch yet, and RecordChanges then takes the next ChangeHistoryBatchID.
    ''' RecordChanges resets it to zero when it ends, so a batch number is shared only if the caller
    ''' sets it again before each save.
    ''' </summary>
    Public pBatchID As Integer
    ''' <summary>
    ''' Passed unchanged to every bChangeHistory.AddChanges call as the operator value for the
    ''' history entries.
    ''' </summary>
    Public pCorrOpr As Integer
    ''' <summary>
    ''' Interest and maturity distributions as text, set by the fetch methods or by callers and
    ''' consumed by UpdateIntMatAcNosInBatch.
    ''' </summary>
    Private mvarTDIntDistributionStr As String
    Private mvarTDMatDistributionStr As String

    ''' <summary>
    ''' Shared working table. Every loader replaces it, FillProperties and FillRs use only Rows(0),
    ''' and RecordChanges compares that row's old values against the properties.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set by FillRs to rsMain.Rows(0). InsertUpdateRecord reuses it briefly for the appended blank
    ''' row.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' UpdateIntMatAcNosInBatch reads this as pieces separated by "|". Each piece is split at "^"
    ''' into a pay-to account number and a percentage.
    ''' </summary>
    Public Property TDIntDistributionStr() As String
        Get
            TDIntDistributionStr = mvarTDIntDistributionStr
        End Get
        Set(ByVal vData As String)
            mvarTDIntDistributionStr = vData
        End Set
    End Property


    Public Property TDMatDistributionStr() As String
        Get
            TDMatDistributionStr = mvarTDMatDistributionStr
        End Get
        Set(ByVal vData As String)
            mvarTDMatDistributionStr = vData
        End Set
    End Property


    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarBranchCode = vData
        End Set
    End Property


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal vData As Double)
            mvarAcno = vData
        End Set
    End Property


    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal vData As Short)
            mvarDepositNumber = vData
        End Set
    End Property


    Public Property PayToAcno() As Double
        Get
            PayToAcno = mvarPayToAcno
        End Get
        Set(ByVal vData As Double)
            mvarPayToAcno = vData
        End Set
    End Property


    Public Property PayToName() As String
        Get
            PayToName = mvarPayToName
        End Get
        Set(ByVal vData As String)
            mvarPayToName = vData
        End Set
    End Property


    Public Property SubBank() As Short
        Get
            SubBank = mvarSubBank
        End Get
        Set(ByVal vData As Short)
            mvarSubBank = vData
        End Set
    End Property


    Public Property RemitBranchCode() As String
        Get
            RemitBranchCode = mvarRemitBranchCode
        End Get
        Set(ByVal vData As String)
            mvarRemitBranchCode = vData
        End Set
    End Property


    Public Property SubTrnCode() As String
        Get
            SubTrnCode = mvarSubTrnCode
        End Get
        Set(ByVal vData As String)
            mvarSubTrnCode = vData
        End Set
    End Property


    Public Property ScheduleType() As String
        Get
            ScheduleType = mvarScheduleType
        End Get
        Set(ByVal vData As String)
            mvarScheduleType = vData
        End Set
    End Property


    Public Property CommissionType() As Short
        Get
            CommissionType = mvarCommissionType
        End Get
        Set(ByVal vData As Short)
            mvarCommissionType = vData
        End Set
    End Property


    Public Property ExchangeType() As Short
        Get
            ExchangeType = mvarExchangeType
        End Get
        Set(ByVal vData As Short)
            mvarExchangeType = vData
        End Set
    End Property


    Public Property AuthoSign1() As String
        Get
            AuthoSign1 = mvarAuthoSign1
        End Get
        Set(ByVal vData As String)
            mvarAuthoSign1 = vData
        End Set
    End Property


    Public Property AuthoSign2() As String
        Get
            AuthoSign2 = mvarAuthoSign2
        End Get
        Set(ByVal vData As String)
            mvarAuthoSign2 = vData
        End Set
    End Property


    Public Property CrDrInd() As Short
        Get
            CrDrInd = mvarCrDrInd
        End Get
        Set(ByVal vData As Short)
            mvarCrDrInd = vData
        End Set
    End Property


    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal vData As Decimal)
            mvarPercentage = vData
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Auto column. GetRecordByAuto and ReverseIntPayDetails locate rows by this value.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal vData As Integer)
            mvarAuto = vData
        End Set
    End Property


    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property


    Public Property IntMat() As Short
        Get
            IntMat = mvarIntMat
        End Get
        Set(ByVal vData As Short)
            mvarIntMat = vData
        End Set
    End Property
    ''' <summary>
    ''' Turns DBNull into 0 or an empty string, the reverse of FillRs, so nullable columns survive a
    ''' load and save. For example, a DBNull SubBank loads as 0 and FillRs stores DBNull again.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both arguments, and with Option Strict Off the chosen value is
            ' converted to the property type at run time. A value out of range for Short raises an
            ' error, which is rethrown through LANVOVEXError.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)!Auto), 0, rsMain.Rows(0)!Auto)
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)!BranchCode), 0, rsMain.Rows(0)!BranchCode)
            Acno = IIf(IsDBNull(rsMain.Rows(0)!Acno), 0, rsMain.Rows(0)!Acno)
            DepositNumber = IIf(IsDBNull(rsMain.Rows(0)!DepositNumber), 0, rsMain.Rows(0)!DepositNumber)
            PayToAcno = IIf(IsDBNull(rsMain.Rows(0)!PayToAcno), 0, rsMain.Rows(0)!PayToAcno)
            PayToName = IIf(IsDBNull(rsMain.Rows(0)!PayToName), "", rsMain.Rows(0)!PayToName)
            SubBank = IIf(IsDBNull(rsMain.Rows(0)!SubBank), 0, rsMain.Rows(0)!SubBank)
            RemitBranchCode = IIf(IsDBNull(rsMain.Rows(0)!RemitBranchCode), "", rsMain.Rows(0)!RemitBranchCode)
            SubTrnCode = IIf(IsDBNull(rsMain.Rows(0)!SubTrnCode), "", rsMain.Rows(0)!SubTrnCode)
            ScheduleType = IIf(IsDBNull(rsMain.Rows(0)!ScheduleType), "", rsMain.Rows(0)!ScheduleType)
            CommissionType = IIf(IsDBNull(rsMain.Rows(0)!CommissionType), 0, rsMain.Rows(0)!CommissionType)
            ExchangeType = IIf(IsDBNull(rsMain.Rows(0)!ExchangeType), 0, rsMain.Rows(0)!ExchangeType)
            AuthoSign1 = IIf(IsDBNull(rsMain.Rows(0)!AuthoSign1), "", rsMain.Rows(0)!AuthoSign1)
            AuthoSign2 = IIf(IsDBNull(rsMain.Rows(0)!AuthoSign2), "", rsMain.Rows(0)!AuthoSign2)
            CrDrInd = IIf(IsDBNull(rsMain.Rows(0)!CrDrInd), 0, rsMain.Rows(0)!CrDrInd)
            Percentage = IIf(IsDBNull(rsMain.Rows(0)!Percentage), 0, rsMain.Rows(0)!Percentage)
            Status = IIf(IsDBNull(rsMain.Rows(0)!Status), 0, rsMain.Rows(0)!Status)
            IntMat = IIf(IsDBNull(rsMain.Rows(0)!IntMat), 0, rsMain.Rows(0)!IntMat)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the properties into the first row of rsMain. Zero or empty values of the optional
    ''' columns become DBNull, while key and amount columns are stored as they are, so a zero
    ''' Percentage is saved as 0. It must run after RecordChanges, because that method reads the old
    ''' values still held in this row.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Writing to Rows(0) assumes rsMain is already loaded. On a fresh insert,
            ' InsertUpdateRecord appends the blank row first.
            dr = rsMain.Rows(0)

            dr("BranchCode") = BranchCode
            dr("Acno") = Acno
            dr("DepositNumber") = DepositNumber
            dr("PayToAcno") = PayToAcno
            dr("PayToName") = IIf(PayToName = "", DBNull.Value, PayToName)
            dr("SubBank") = IIf(SubBank = 0, DBNull.Value, SubBank)
            dr("RemitBranchCode") = IIf(RemitBranchCode = "", DBNull.Value, RemitBranchCode)
            dr("SubTrnCode") = IIf(SubTrnCode = "", DBNull.Value, SubTrnCode)
            dr("ScheduleType") = IIf(ScheduleType = "", DBNull.Value, ScheduleType)
            dr("CommissionType") = IIf(CommissionType = 0, DBNull.Value, CommissionType)
            dr("ExchangeType") = IIf(ExchangeType = 0, DBNull.Value, ExchangeType)
            dr("AuthoSign1") = IIf(AuthoSign1 = "", DBNull.Value, AuthoSign1)
            dr("AuthoSign2") = IIf(AuthoSign2 = "", DBNull.Value, AuthoSign2)
            dr("CrDrInd") = CrDrInd
            dr("Percentage") = Percentage
            dr("Status") = Status
            dr("IntMat") = IntMat

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads rows through dInterestPaymentDetail.GetRecord and fills the properties from the first
    ''' row. It returns False and leaves the properties untouched when nothing matches.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double, ByVal SerialNumber As Short, Optional ByVal pCheckIntMaturity As Boolean = False, Optional ByVal pIsForMat As Boolean = False) As Boolean
        Dim dPayment As dInterestPaymentDetail
        Try
            dPayment = New dInterestPaymentDetail

            ' The last two arguments choose the lookup: without the maturity check they are False
            ' and 0. With the check they are True plus 1 for maturity or 0 for interest.
            If pCheckIntMaturity = False Then
                ' Nothing is passed as the third argument here, while UpdateIntMatAcNosInBatch
                ' passes explicit select text in that place.
                rsMain = dPayment.GetRecord(AccountID, SerialNumber, Nothing, False, 0)
            Else
                If pIsForMat = True Then
                    rsMain = dPayment.GetRecord(AccountID, SerialNumber, Nothing, True, 1)
                Else
                    rsMain = dPayment.GetRecord(AccountID, SerialNumber, Nothing, True, 0)
                End If
            End If
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dPayment = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties as one row. A fresh table is built when nothing is loaded or an
    ''' insert is asked for, history is recorded for modifications, and the table then goes to the
    ''' data layer.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lpayment As dInterestPaymentDetail
        Try
            lpayment = New dInterestPaymentDetail

            ' Or evaluates both sides, so a Nothing rsMain forces a new table even in update mode.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Reloads rsMain with account 0 and serial 0 before appending the new row. FillRs
                ' writes to Rows(0), so the appended row gets the properties only when this lookup
                ' returns no rows. If it returns a row, FillProperties also overwrites the
                ' properties first.
                GetRecord(0, 0, False, False)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            If AddEdit = AcAddEditEnum.Modify Then
                ' Has to come before FillRs so that the old column values in Rows(0) can still be
                ' compared with the new properties.
                RecordChanges(UpdateMode)
            End If

            FillRs()
            InsertUpdateRecord = lpayment.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            lpayment = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads the row whose Auto column matches. When no row exists, the result stays at the
    ''' Function default of False and rsMain holds the empty table.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal lngAuto As Integer) As Boolean
        Dim lpayment As dInterestPaymentDetail
        Dim rs As DataTable
        Try
            lpayment = New dInterestPaymentDetail
            rsMain = lpayment.GetRecordByAuto(lngAuto)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", g_modName)
        Finally
            rs = Nothing
            lpayment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer and returns its table. rsMain and the properties
    ''' are not touched.
    ''' </summary>
    Public Function GetList(ByVal dblAcNo As Double, ByVal intCrDr As InterestRateTypeEnum) As DataTable
        Dim rs As dInterestPaymentDetail
        Try
            rs = New dInterestPaymentDetail
            GetList = rs.GetList(dblAcNo, intCrDr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only rsMain is replaced here. FillProperties is not called, so the properties keep their
    ''' earlier values, and the result is set to False.
    ''' </summary>
    Public Function GetRecordByPrimaryKeys(ByVal dblAcNo As Double, ByVal intDepositNo As Short, ByVal dblPayToAcno As Double, ByVal intCrDrInd As InterestRateTypeEnum) As Boolean
        Dim rs As dInterestPaymentDetail
        Try
            rs = New dInterestPaymentDetail
            rsMain = rs.GetRecordByPrimaryKeys(dblAcNo, intDepositNo, dblPayToAcno, intCrDrInd)
            GetRecordByPrimaryKeys = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPrimaryKeys", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes history entries for an insert or for changed fields, all sharing one batch number and
    ''' the branch working date.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim tmpHistTable As String
        Dim CBhist As bChangeHistory
        Dim lRun As bRunningNumbers
        Dim date_VB As Object
        Dim lTRAN_RECTYPE As Short

        Try
            tmpHistTable = "InterestPaymentDetail"
            CBhist = New bChangeHistory

            ' Any CrDrInd other than 1 or 2 leaves the record type at 0 in the history entries.
            If CrDrInd = 1 Then
                lTRAN_RECTYPE = 16
            ElseIf CrDrInd = 2 Then
                lTRAN_RECTYPE = 15
            End If

            ' For an Integer, comparing with Nothing is the same as comparing with 0.
            If pBatchID = Nothing Then
                lRun = New bRunningNumbers
                pBatchID = lRun.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            ' The working date of the branch is used, so all entries in one call carry the same
            ' date.
            date_VB = FetchWorkingDate(BranchCode)
            If UpdateMode = DataUpdateEnum.Insert Then
                ' An insert gets one "New Record" entry and skips the field comparisons.
                ' ReverseIntPayDetails recognises this text later.
                CBhist.AddChanges(BranchCode, pBatchID, tmpHistTable, "Auto", "New Record", "New Record", "New Record", "New Record", Acno, DepositNumber, date_VB, pCorrOpr, 0, 0, 0, System.DBNull.Value, Auto_Renamed, CrDrInd, lTRAN_RECTYPE, Nothing)
                Exit Function
            End If

            ' Only PayToAcno, PayToName and Percentage are compared, so changes to any other
            ' column leave no history.
            If rsMain.Rows(0)!PayToAcno <> PayToAcno Then
                CBhist.AddChanges(BranchCode, pBatchID, tmpHistTable, "PayToAcno", rsMain.Rows(0)!PayToAcno, "Old Payable A/c:" & rsMain.Rows(0)!PayToAcno, PayToAcno, "New Payable A/c:" & PayToAcno, Acno, DepositNumber, date_VB, pCorrOpr, 0, 0, 0, System.DBNull.Value, Auto_Renamed, CrDrInd, lTRAN_RECTYPE, Nothing)
            End If

            If rsMain.Rows(0)!PayToName <> PayToName Then
                CBhist.AddChanges(BranchCode, pBatchID, tmpHistTable, "PayToName", rsMain.Rows(0)!PayToName, "Old Payable A/c Name:" & rsMain.Rows(0)!PayToName, PayToName, "New Payable A/c Name:" & PayToName, Acno, DepositNumber, date_VB, pCorrOpr, 0, 0, 0, System.DBNull.Value, Auto_Renamed, CrDrInd, lTRAN_RECTYPE, Nothing)
            End If

            If rsMain.Rows(0)!Percentage <> Percentage Then
                CBhist.AddChanges(BranchCode, pBatchID, tmpHistTable, "Percentage", rsMain.Rows(0)!Percentage, "Old Percentage Value:" & rsMain.Rows(0)!Percentage, Percentage, "New Percentage Value:" & Percentage, Acno, DepositNumber, date_VB, pCorrOpr, 0, 0, 0, System.DBNull.Value, Auto_Renamed, CrDrInd, lTRAN_RECTYPE, Nothing)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            CBhist = Nothing
            lRun = Nothing
            ' Clears the batch number even after a failure, so the next save starts a new batch
            ' unless the caller sets one.
            pBatchID = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Walks history rows and, for each one whose FirstCode matches an Auto value, handles the
    ''' field named by FieldCode. It returns True once all rows are processed.
    ''' </summary>
    Public Function ReverseIntPayDetails(ByRef rsHist As DataTable) As Boolean
        Dim lpayment As dInterestPaymentDetail
        Dim drHist As DataRow
        Dim i As Short
        Try
            lpayment = New dInterestPaymentDetail
            For Each drHist In rsHist.Rows
                ' GetRecordByAuto replaces rsMain and the properties for each history row, so each
                ' save below works on that row's record.
                If GetRecordByAuto(drHist.Item("FirstCode")) Then

                    ' FieldCode is matched as a column position. A code outside 0 to Columns.Count
                    ' - 1 matches nothing, and that history row causes no save.
                    For i = 0 To rsMain.Columns.Count - 1
                        If drHist.Item("FieldCode") = i Then
                            ' Appending "" turns a DBNull OldValue into an empty string, so Trim
                            ' and UCase do not fail. The "New Record" text from RecordChanges then
                            ' matches after upper-casing.
                            If UCase(Trim(drHist.Item("OldValue") & "")) = "NEW RECORD" Then
                                ' Sets Status to 9 on the history row itself, not on rsMain.
                                drHist.Item("Status") = 9
                            Else
                                drHist(i) = drHist.Item("OldValue")
                            End If
                            ' Saves rsMain once for the matched column, then leaves the column
                            ' loop.
                            lpayment.InsertUpdateRecord(rsMain)
                            Exit For
                        End If
                    Next
                End If
            Next
            ReverseIntPayDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseIntPayDetails", g_modName)
        Finally
            lpayment = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Hands the whole copy to the data layer. The two flags pass through unchanged, and the data
    ''' layer's result is returned.
    ''' </summary>
    Public Function CopyDistributionDetails(ByVal pFromAcNo As Double, ByVal pFromDepositNo As Short, ByVal pToAcNo As Double, ByVal pToDepositNo As Short, ByVal pblnForInterest As Boolean, ByVal pblnForMaturity As Boolean) As Boolean
        Dim rs As dInterestPaymentDetail
        Try
            rs = New dInterestPaymentDetail
            CopyDistributionDetails = rs.CopyDistributionDetails(pFromAcNo, pFromDepositNo, pToAcNo, pToDepositNo, pblnForInterest, pblnForMaturity)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CopyDistributionDetails", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds both distribution strings from the data layer and returns them joined with no
    ''' separator between them. A flag set to False leaves its string empty, and so does an empty or
    ''' Nothing result.
    ''' </summary>
    Public Function FetchIntMatPayAcNoPct(ByVal pdblAcNo As Double, ByRef plngDepositNo As Integer, ByVal pGetIntDetails As Boolean, ByVal pGetMatDetails As Boolean) As String
        Dim rs As dInterestPaymentDetail
        Dim rsGet As DataTable

        Try
            rs = New dInterestPaymentDetail
            TDIntDistributionStr = ""
            TDMatDistributionStr = ""
            If pGetIntDetails = True Then
                ' The two trailing flags ask for interest rows only. The maturity call below asks
                ' for the opposite pair.
                rsGet = rs.FetchIntMatPayAcNoPct(pdblAcNo, plngDepositNo, True, False)

                If Not rsGet Is Nothing Then
                    If rsGet.Rows.Count > 0 Then
                        ' Each row becomes fields joined by "^", and rows are joined by "|". This
                        ' is the format UpdateIntMatAcNosInBatch splits apart.
                        TDIntDistributionStr = GetStrings(rsGet, "^", "|")
                    End If
                End If
            End If

            If pGetMatDetails = True Then
                rsGet = rs.FetchIntMatPayAcNoPct(pdblAcNo, plngDepositNo, False, True)

                If Not rsGet Is Nothing Then
                    If rsGet.Rows.Count > 0 Then
                        TDMatDistributionStr = GetStrings(rsGet, "^", "|")
                    End If
                End If
            End If
            FetchIntMatPayAcNoPct = TDIntDistributionStr + TDMatDistributionStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchIntMatPayAcNoPct", g_modName)
        Finally
            rsGet = Nothing
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored interest and maturity distributions of one deposit with the pieces held
    ''' in TDIntDistributionStr and TDMatDistributionStr. Existing rows are deleted and saved first,
    ''' then new rows are built on an empty table and saved.
    ''' </summary>
    Public Function UpdateIntMatAcNosInBatch(ByVal pAcNo As Double,
                                         ByVal pDepositNumber As Short,
                                         Optional ByVal pUpdateIntDetails As Boolean = True,
                                         Optional ByVal pUpdateMatDetails As Boolean = True) As Boolean
        Dim rsInt As DataTable
        Dim drInt As DataRow
        Dim drMat As DataRow
        Dim lRs As dInterestPaymentDetail
        Dim i As Short
        Dim iCnt As Short
        Dim CopyFromDepositNo As Integer
        Dim RSDistributionStr As String
        Dim RSIntMat1 As Object
        Dim bCheck As Boolean
        Dim DistributeValue As Object

        Try
            lRs = New dInterestPaymentDetail

            ' Integer copy of the deposit number used both in the select text and as the lookup
            ' key.
            CopyFromDepositNo = pDepositNumber

            If pUpdateIntDetails = True Then
                ' Select text built by concatenation picks the deposit's interest rows (IntMat 0).
                ' The maturity step uses IntMat 1.
                rsInt = lRs.GetRecord(pAcNo, CopyFromDepositNo, dbHelper.GetSelectQuery("interestpaymentdetail") & " where acno=" & pAcNo & " and depositnumber=" & CopyFromDepositNo & " and IntMat = 0 ", False, 0)
                RSDistributionStr = TDIntDistributionStr
                RSIntMat1 = Split(RSDistributionStr, "|")
                i = 0
                ' UBound of the Split result is one less than the piece count. For
                ' "1001^60|1002^40|" the pieces are "1001^60", "1002^40" and "", so iCnt is 2.
                iCnt = UBound(RSIntMat1, 1)

                ' Rows are marked deleted and sent to the data layer before the new set is built,
                ' so the old split is gone even if no new rows are added.
                If rsInt.Rows.Count > 0 Then
                    For Each drInt In rsInt.Rows
                        drInt.Delete()
                    Next
                    lRs.InsertUpdateRecord(rsInt)
                End If
                rsInt = Nothing

                ' Account 0 and serial 0 give the table shape used for the new rows.
                rsInt = lRs.GetRecord(0, 0, Nothing, False, 0)
                ' When the interest string starts with "2^", nothing is inserted, although the
                ' existing interest rows have already been deleted above.
                If Left(TDIntDistributionStr, 2) <> "2^" Then
                    ' The loop stops at iCnt - 1, so the last piece is never read. In the example
                    ' above it reads "1001^60" and "1002^40" and skips the empty tail.
                    For i = 0 To iCnt - 1
                        DistributeValue = Split(RSIntMat1(i), "^")
                        If Val(DistributeValue(0)) <> 0 Then
                            ' Val of the percentage is used as a condition, so any non-zero value
                            ' counts as true. A piece without "^" fails at this index and the
                            ' error is rethrown.
                            If Val(DistributeValue(1)) Then
                                drInt = rsInt.NewRow
                                bCheck = True
                                ' The branch is looked up from the owning account, not from the
                                ' BranchCode property.
                                drInt!BranchCode = gBranchCode(pAcNo)
                                drInt!Acno = pAcNo
                                drInt!DepositNumber = pDepositNumber

                                drInt!PayToAcno = Val(DistributeValue(0))
                                ' A non-empty PayToName property is used for every row. Otherwise
                                ' each row's account name is looked up by its pay-to number.
                                If PayToName <> "" Then
                                    drInt!PayToName = PayToName
                                Else
                                    drInt!PayToName = gAccountName(Val(DistributeValue(0)))
                                End If
                                drInt!IntMat = IntMatDistributionEnum.Interest
                                drInt!CrDrInd = 1
                                ' For "1001^60" this stores PayToAcno 1001 and Percentage 60.
                                drInt!Percentage = Val(DistributeValue(1))
                                drInt!Status = 1
                                rsInt.Rows.Add(drInt)
                            End If
                        End If
                    Next
                    If lRs.InsertUpdateRecord(rsInt) Then

                    Else
                        ' Returns at once, so the maturity rows are not replaced when the interest
                        ' save reports failure.
                        UpdateIntMatAcNosInBatch = False
                        Exit Function
                    End If
                End If
            Else
                ' Setting the flag here makes the next block run when interest updating was turned
                ' off.
                pUpdateIntDetails = True
            End If

            ' The flag tested is pUpdateIntDetails, which is always True at this point, so the
            ' maturity rows are replaced on every call that gets this far. pUpdateMatDetails is
            ' not read.
            If pUpdateIntDetails = True Then

                rsInt = Nothing
                rsInt = lRs.GetRecord(pAcNo, CopyFromDepositNo, dbHelper.GetSelectQuery("interestpaymentdetail") & " where acno=" & pAcNo & " and depositnumber=" & CopyFromDepositNo & " and IntMat = 1 ", False, 0)

                RSDistributionStr = TDMatDistributionStr
                RSIntMat1 = Split(RSDistributionStr, "|")
                i = 0
                iCnt = UBound(RSIntMat1, 1)

                If rsInt.Rows.Count > 0 Then
                    For Each drMat In rsInt.Rows
                        drMat.Delete()
                    Next
                    lRs.InsertUpdateRecord(rsInt)
                End If
                rsInt = Nothing

                rsInt = lRs.GetRecord(0, 0, Nothing, False, 0)

                bCheck = False

                For i = 0 To iCnt - 1

                    DistributeValue = Split(RSIntMat1(i), "^")

                    ' A piece with a zero account or a zero percentage is skipped, for example
                    ' "1003^0". Or evaluates both sides, so a piece lacking "^" raises an index
                    ' error.
                    If Val(DistributeValue(0)) = 0 Or Val(DistributeValue(1)) = 0 Then
                    Else
                        drMat = rsInt.NewRow
                        bCheck = True
                        drMat!BranchCode = gBranchCode(pAcNo)
                        drMat!Acno = pAcNo
                        drMat!DepositNumber = pDepositNumber

                        ' The raw text pieces are assigned, and the DataRow converts them to the
                        ' column types. PayToName is not set for maturity rows.
                        drMat!PayToAcno = DistributeValue(0)
                        drMat!IntMat = IntMatDistributionEnum.Maturity
                        drMat!CrDrInd = 1
                        drMat!Percentage = DistributeValue(1)
                        drMat!Status = 1
                        rsInt.Rows.Add(drMat)
                    End If
                Next i

                If lRs.InsertUpdateRecord(rsInt) Then

                Else
                    ' Returns False when the maturity save reports failure.
                    UpdateIntMatAcNosInBatch = False
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateIntMatAcNosInBatch", g_modName)
        Finally
            rsInt = Nothing
            lRs = Nothing
            drInt = Nothing
            drMat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lien variant: one data call fills only the interest string, so the returned text equals
    ''' TDIntDistributionStr. pIsValidForLien is True only when at least one row comes back.
    ''' </summary>
    Public Function FetchIntMatPayAcNoPctForLienAc(ByVal pdblAcNo As Double, ByRef plngDepositNo As Integer, ByRef pIsValidForLien As Boolean) As String
        Dim rs As dInterestPaymentDetail
        Dim rsGet As DataTable
        Try
            rs = New dInterestPaymentDetail
            TDIntDistributionStr = ""
            TDMatDistributionStr = ""
            rsGet = rs.FetchIntMatPayAcNoPctForLienAc(pdblAcNo, plngDepositNo)
            If rsGet Is Nothing Then
                pIsValidForLien = False
            Else
                If rsGet.Rows.Count <= 0 Then
                    pIsValidForLien = False

                Else
                    TDIntDistributionStr = GetStrings(rsGet, "^", "|")
                    pIsValidForLien = True

                End If
            End If
            FetchIntMatPayAcNoPctForLienAc = TDIntDistributionStr + TDMatDistributionStr

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchIntMatPayAcNoPctForLienAc", g_modName)
        Finally
            rsGet = Nothing
            rs = Nothing
        End Try
    End Function
End Class
