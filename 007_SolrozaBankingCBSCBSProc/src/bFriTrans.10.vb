' Two business classes sit on the data-layer objects here. The first three bFriTrans routines do
' these jobs: a foreign-exchange sales rate lookup handed straight to dFriTrans, a one-day
' interbranch charge run driven through bChargeCalc, and a loop that posts each offline
' demand-draft balance as a branch leg and a head office leg plus a remittance row.
' bFriTransMaster keeps one record in rsMain and copies it to and from its properties through
' FillProperties and FillRs. InsertUpdateRecord sequences loading, change logging, saving and
' reloading, and every insert, update and delete writes change-history entries tagged with the
' Corrected* branch, operator and node.
Option Strict Off
Option Explicit On

Imports iCBSData.CBSDAL
Imports Solroza.Banking.CBS.Enums


Partial Public Class bFriTrans
    Inherits BusinessCommon

    Public Function GetFxSalesRate(ByVal pBrancCode As Integer, _
                                    ByVal pCurrencyCode As String, _
                                    ByVal pCurrencyAmount As Double, _
                                    ByVal pTrnDate As Object, _
                                    ByRef pCurrencyRate As Double) As DataTable
        ' pCurrencyRate is passed on by reference, so any rate the data layer writes into it
        ' reaches the caller, alongside the returned table.
        Try
            Dim objDB As New Solroza.Banking.CBS.CBSData.dFriTrans

            Return objDB.GetFxSalesRate(pBrancCode, pCurrencyCode, pCurrencyAmount, pTrnDate, pCurrencyRate)

        Catch ex As Exception
            ' Errors come back wrapped with the method name and g_modName, so callers never see
            ' the raw exception here.
            Throw (LANVOVEXError(ex, "GetFxSalesRate", g_modName))
        End Try
    End Function
    ''' <summary>
    ''' Configures one charge calculator for the given account-type and branch ranges and runs it
    ''' for the working date alone, with the caller's user recorded as both operator and supervisor.
    ''' </summary>
    Public Sub CalculateInterbranchTrnChg(ByVal intStActype As Integer, ByVal intEndActype As Integer, ByVal intStBranchcode As Integer, ByVal intEndBranchcode As Integer, ByVal dtworkingDate As Date, ByVal intUserId As Integer, ByVal intTerminalId As Integer)
        Dim objChgCalc As New bChargeCalc

        Try
            objChgCalc = New bChargeCalc

            With objChgCalc
                .StartAcType = intStActype
                .EndAcType = intEndActype
                .StartBranch = intStBranchcode
                .EndBranch = intEndBranchcode
                .StartChargeNo = 9033
                ' Apply, start and end dates are all the working date, so the calculation period
                ' is exactly one day.
                .ApplyDate = dtworkingDate
                .Startdate = dtworkingDate
                .EndDate = dtworkingDate
                .IsCalForPeriodical = 1
                .Operator1 = intUserId
                .NodeID = intTerminalId
                .Supervisor = intUserId
                .SingleVoucher = True
                .CheckBalance = True
                .PartyEffect = True
                .blnChargesAtDayEndTime = True ' For Charges At Day End, Service Charge on Balance
                ' All settings must be in place before this call, since the calculation reads them
                ' from the object.
                .fCalculateChargesForPeriod(0, True, Nothing, Nothing)
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CalculateInterbranchTrnChg", g_modName))
        End Try
    End Sub
    ''' <summary>
    ''' This posts each offline demand-draft balance as a pair: the branch account against the
    ''' CodeHO account. It returns True once every row has been processed. Any failure is rethrown
    ''' through LANVOVEXError, and postings already made for earlier rows stay in place.
    ''' </summary>
    Public Function DDOFFLINETRFTOHO(ByVal CodeHO As Double) As Boolean
        Const METHOD_NAME As String = "DDOFFLINETRFTOHO"

        Try
            objFriTrans = New Solroza.Banking.CBS.CBSData.dFriTrans
            objDaily = New bDailyTransactions
            rsMain = objFriTrans.OFFLINEDDTRFTOHO()

            ' TrnType is set once before the loop and is shared by every posting in the run.
            TrnType = 3
            With rsMain
                Dim objLntranDetails As Solroza.Banking.CBS.CBSData.dLoanDetails
                Dim mStrSQL As String
                ' The head office account is looked up once; a row is posted only when it exists.
                Dim blnHOFound As Boolean = objDaily.Accounts.GetRecord(CodeHO, Nothing, 0, 0, True, True)
                For Each r As DataRow In .Rows
                    ' Batch and scroll values are cleared at the start of every row, so each row's
                    ' pair of postings begins with both at zero.
                    Me.FritransBatch = 0
                    Me.ScrollId = 0

                    Me.BranchCode = r("BranchCode")
                    Me.Acno = r("Acno")
                    ' Only the magnitude is posted; the sign of totalAmt picks the direction
                    ' instead. With totalAmt -500, Amount is 500, the branch leg uses CreditDebit
                    ' 3 and the head office leg 6. With +500 the codes swap to 6 and 3.
                    Me.Amount = Math.Abs(r("totalAmt"))

                    ' A row whose branch account or head office account is not found is skipped
                    ' entirely, with no posting on either side.
                    If blnHOFound AndAlso objDaily.Accounts.GetRecord(Acno, Nothing, 0, 0, True, True) Then

                        Me.Particulars = "Transfer to HO"
                        ' The ledger comes from the branch account record that GetRecord just
                        ' loaded.
                        Me.LedgerNumber = objDaily.Accounts.Ledger

                        Me.CreditDebit = 6
                        Me.Schdl = 0

                        If r("totalamt") < 0 Then
                            Me.CreditDebit = 3
                            Me.Schdl = 0
                        End If
                        ' Posts the branch leg from the current property values, before Acno and
                        ' Particulars are switched to the head office side.
                        Me.DailyTransaction()


                        ' Particulars is set while r("Acno") still names the branch account, and
                        ' this same text later fills the favouring column of the remittance row.
                        Me.Particulars = "Transfer from " & r("Acno")
                        Me.Acno = CodeHO
                        ' The head office account was found before the branch leg posted, so
                        ' this reloads it for the head office leg and the remittance record.
                        If objDaily.Accounts.GetRecord(Acno, Nothing, 0, 0, True, True) Then
                            Me.CreditDebit = 3
                            Me.Schdl = 0
                            Me.LedgerNumber = objDaily.Accounts.Ledger
                            If r("totalamt") < 0 Then
                                Me.CreditDebit = 6
                                Me.Schdl = 0
                            End If
                            Me.RemBranchCode = r("rembranchcode")
                            ' A fresh advice number is drawn for every row, keyed on that row's
                            ' branch.
                            Me.AdviceNo = objFriTrans.GetAdviceNumber(Me.BranchCode)
                            Me.DailyTransaction()

                            objLntranDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails

                            ' At this point Acno holds CodeHO and mVarDailyAuto holds its value
                            ' after the head office leg. TrnDate and AdviceDate both use
                            ' WorkingDate, and subtrcode is fixed to 'HO'.
                            mStrSQL = "Insert Into trnremitdetails (Auto, TrnDate, BranchCode, Acno, subtrcode, RemBranchcode,AdviceNumber,AdviceDate,favouring) values(" & Me.mVarDailyAuto & ",'" & objLntranDetails.GetDateStringForSQL(WorkingDate, False) & "'," & Me.BranchCode & "," & Me.Acno & ",'HO'," & Me.RemBranchCode & "," & Me.AdviceNo & ",'" & objLntranDetails.GetDateStringForSQL(WorkingDate, False) & "','" & Me.Particulars & "')"

                            objLntranDetails.executeQueryNew(mStrSQL, True, 180)
                        End If
                    End If

                Next
            End With
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, METHOD_NAME, g_modName))
        End Try

    End Function


End Class

''' <summary>
''' Business wrapper for one FriTransMaster record. Its properties mirror the columns of row 0 of
''' rsMain, and every change is logged to change history.
''' </summary>
Public Class bFriTransMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed with each wrapped error from this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFriTransMaster"
    Private mvarAuto As Integer
    Private mvarTransferIndicator As String
    Private mvarFromAcNo As Double
    Private mvarToAcNo As Double
    Private mvarIsReverse As Short
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges whenever any field differs, and never reset inside this class.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' These supply the branch, operator and node written into change history; a branch of 0 is
    ''' replaced with 9999 before use.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    'DataTable filed ‘ for use this Class
    Private rsMain As DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property TransferIndicator() As String
        Get
            TransferIndicator = mvarTransferIndicator
        End Get
        Set(ByVal value As String)
            mvarTransferIndicator = value
        End Set
    End Property
    Public Property FromAcNo() As Double
        Get
            FromAcNo = mvarFromAcNo
        End Get
        Set(ByVal value As Double)
            mvarFromAcNo = value
        End Set
    End Property
    Public Property ToAcNo() As Double
        Get
            ToAcNo = mvarToAcNo
        End Get
        Set(ByVal value As Double)
            mvarToAcNo = value
        End Set
    End Property
    Public Property IsReverse() As Short
        Get
            IsReverse = mvarIsReverse
        End Get
        Set(ByVal value As Short)
            mvarIsReverse = value
        End Set
    End Property

    ''' <summary>
    ''' Requires at least one row in rsMain. Null columns become 0 or an empty string, so the
    ''' properties never hold DBNull.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            TransferIndicator = IIf(IsDBNull(.Rows(0).Item("TransferIndicator")), "", .Rows(0).Item("TransferIndicator"))
            FromAcNo = IIf(IsDBNull(.Rows(0).Item("FromAcNo")), 0, .Rows(0).Item("FromAcNo"))
            ToAcNo = IIf(IsDBNull(.Rows(0).Item("ToAcNo")), 0, .Rows(0).Item("ToAcNo"))
            IsReverse = IIf(IsDBNull(.Rows(0).Item("IsReverse")), 0, .Rows(0).Item("IsReverse"))
        End With
    End Sub
    ''' <summary>
    ''' This is the reverse of FillProperties: empty strings and zero account numbers are stored as
    ''' DBNull, so a null survives a load and save round trip. IsReverse is always written as its
    ''' value.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = Auto_Renamed
            .Rows(0).Item("TransferIndicator") = IIf((TransferIndicator = ""), DBNull.Value, TransferIndicator)
            .Rows(0).Item("FromAcNo") = IIf((FromAcNo = 0), DBNull.Value, FromAcNo)
            .Rows(0).Item("ToAcNo") = IIf((ToAcNo = 0), DBNull.Value, ToAcNo)
            .Rows(0).Item("IsReverse") = IsReverse
        End With
    End Sub
    ''' <summary>
    ''' When no row is found, this returns False and leaves the properties as they were; otherwise
    ''' it loads them from row 0.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Dim objDB As Solroza.Banking.CBS.CBSData.dFriTransMaster
        Try
            objDB = New Solroza.Banking.CBS.CBSData.dFriTransMaster
            rsMain = objDB.GetRecord(AutoNo, Nothing)
            If rsMain.Rows.Count = 0 Then
                GetRecord = False
            Else
                FillProperties()
                GetRecord = True
            End If

            objDB = Nothing
        Catch ex As Exception
            GetRecord = False
            objDB = Nothing
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' On Insert, or when nothing has been loaded yet, rsMain is replaced by the data layer's
    ''' result for Auto 0, and a new serial number becomes Auto_Renamed. On Update, RecordChanges
    ''' must run before FillRs, because it compares the stored row with the properties and FillRs
    ''' overwrites that row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objDB As Solroza.Banking.CBS.CBSData.dFriTransMaster
        Try
            objDB = New Solroza.Banking.CBS.CBSData.dFriTransMaster
            ' Or evaluates both sides, and the check on rsMain guards only against a save that has
            ' no prior GetRecord.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0)
                Auto_Renamed = GetNextSrNo()
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim r As DataRow
                r = rsMain.NewRow()
                ' The new row is added to the table, but FillRs still writes to row 0.
                rsMain.Rows.Add(r)
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so they reflect whatever the data
            ' layer left in the row.
            FillProperties()

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ' An insert logs a single history entry for the new Auto value, unlike the
                ' per-field entries RecordChanges writes on update.
                Call Me.ADDChangeHistory(Me.CorrectedBranchCode, _
                                "FriTransMaster", _
                                "Auto", _
                                Me.Auto_Renamed, _
                                "New Auto " & Auto_Renamed, _
                                Auto_Renamed, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Auto_Renamed, 0, Nothing, Nothing, 0)
            End If

            objDB = Nothing
        Catch ex As Exception
            InsertUpdateRecord = False
            objDB = Nothing
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' The history entry is written before the delete call, so it is recorded even when the delete
    ''' itself fails.
    ''' </summary>
    Public Function DeleteRecord(ByVal AutoNo As Integer) As Boolean
        Try
            Dim objDB As New Solroza.Banking.CBS.CBSData.dFriTransMaster
            'Code inserted for History
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            Dim d As Date = FetchWorkingDate(CorrectedBranchCode)

            ' Each delete draws its own change-history batch ID.
            iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Dim objChanges As New bChangeHistory
            objChanges.AddChanges(CorrectedBranchCode, iBatchID, "FriTransMaster", "Auto", AutoNo, "Deleted Record : " & AutoNo, 0, "Deleted Record " & AutoNo, AutoNo, 0, d, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoNo, 0, Nothing, Nothing)
            DeleteRecord = objDB.DeleteRecord(AutoNo)

            objDB = Nothing
        Catch ex As Exception
            DeleteRecord = False
            Throw (LANVOVEXError(ex, "DeleteRecord", gModuleName))
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim objDB As Solroza.Banking.CBS.CBSData.dFriTransMaster
        Try
            GetList = New DataTable
            objDB = New Solroza.Banking.CBS.CBSData.dFriTransMaster
            GetList = objDB.GetList
            objDB = Nothing
        Catch ex As Exception
            objDB = Nothing
            GetList = Nothing
            Throw (LANVOVEXError(ex, "GetList", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' The -1 assignment is followed by a rethrow, so callers receive the exception rather than -1.
    ''' </summary>
    Public Function GetNextSrNo() As Integer
        Dim objDB As Solroza.Banking.CBS.CBSData.dFriTransMaster
        Try
            objDB = New Solroza.Banking.CBS.CBSData.dFriTransMaster
            GetNextSrNo = objDB.GetNextSrNo()
            objDB = Nothing
        Catch ex As Exception
            GetNextSrNo = -1
            objDB = Nothing
            Throw (LANVOVEXError(ex, "GetNextAutoNo", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' Compares each column of row 0, which still holds the stored values, with the matching
    ''' property. Each field that differs adds one history entry, and all entries from one call
    ''' share a batch ID.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            'Code Inserted for History
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            Dim d As Object = FetchWorkingDate(CorrectedBranchCode)
            ' The batch ID is drawn even when no field turns out to differ.
            iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                Dim objChanges As New bChangeHistory

                If GetIntegerValue(.Rows(0).Item("Auto")) <> Auto_Renamed Then
                    bDataChanged = True
                    objChanges.AddChanges(CorrectedBranchCode, iBatchID, "FriTransMaster", "Auto", GetIntegerValue(.Rows(0).Item("Auto")), "Old Auto : " & GetIntegerValue(.Rows(0).Item("Auto")), Auto_Renamed, "New Auto: " & Auto_Renamed, Auto_Renamed, 0, d, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
                End If

                ' Both sides are trimmed, and Nothing is joined with "" to make an empty string. A
                ' stored " T " against a property "T" therefore counts as unchanged and logs
                ' nothing.
                If .Rows(0).Item("TransferIndicator").ToString.Trim <> CType(Me.TransferIndicator & "", String).Trim Then
                    bDataChanged = True
                    objChanges.AddChanges(CorrectedBranchCode, iBatchID, "FriTransMaster", "TransferIndicator", .Rows(0).Item("TransferIndicator").ToString.Trim, "Old TransferIndicator : " & .Rows(0).Item("TransferIndicator").ToString.Trim, CType(Me.TransferIndicator & "", String).Trim, "New TransferIndicator: " & CType(Me.TransferIndicator & "", String).Trim, Auto_Renamed, 0, d, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(.Rows(0).Item("FromAcNo")) <> FromAcNo Then
                    bDataChanged = True
                    objChanges.AddChanges(CorrectedBranchCode, iBatchID, "FriTransMaster", "FromAcNo", GetDoubleValue(.Rows(0).Item("FromAcNo")), "Old FromAcNo : " & GetDoubleValue(.Rows(0).Item("FromAcNo")), FromAcNo, "New FromAcNo: " & FromAcNo, Auto_Renamed, 0, d, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(.Rows(0).Item("ToAcNo")) <> ToAcNo Then
                    bDataChanged = True
                    objChanges.AddChanges(CorrectedBranchCode, iBatchID, "FriTransMaster", "ToAcNo", GetDoubleValue(.Rows(0).Item("ToAcNo")), "Old ToAcNo : " & GetDoubleValue(.Rows(0).Item("ToAcNo")), ToAcNo, "New ToAcNo: " & ToAcNo, Auto_Renamed, 0, d, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
                End If
                ' The comparison uses GetShortValue, while the logged old value is read through
                ' GetDoubleValue.
                If GetShortValue(.Rows(0).Item("IsReverse")) <> IsReverse Then
                    bDataChanged = True
                    objChanges.AddChanges(CorrectedBranchCode, iBatchID, "FriTransMaster", "IsReverse", GetDoubleValue(.Rows(0).Item("IsReverse")), "Old IsReverse : " & GetDoubleValue(.Rows(0).Item("IsReverse")), IsReverse, "New IsReverse: " & IsReverse, Auto_Renamed, 0, d, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RecordChanges", gModuleName))
        End Try
    End Sub

End Class
