' Holds the locker parameter settings as properties, loads them from the table the data layer
' returns, and saves them back with change history. GetRecord stores the table in rsMain and
' copies its first row into the properties through FillProperties. Callers then edit the
' properties and call InsertUpdateRecord. That method reloads and appends a row when needed, and
' calls RecordChanges for edits so old row values are compared with the properties before FillRs
' overwrites row 0. It then hands rsMain to the data layer. rsMain and dr are the state these
' methods share, and the order of those steps matters.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.SystemEnumClass

Public Class bLockerParameter

    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every handler.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerParameter"

    ''' <summary>
    ''' Backing fields for the properties below. Zero doubles as "no value", because FillProperties
    ''' turns DBNull into 0 and FillRs turns 0 back into DBNull.
    ''' </summary>
    Private mvarGLAccountNumber As Double 'Local Copy
    Private mvarPLAccountNumber As Double 'Local Copy
    Private mvarRentRoundOff As Short 'Local Copy
    Private mvarSwapkey As Short 'Local Copy
    Private mvarAllowedProposAmtCloAc As Short 'Local Copy
    Private mvarNominee As Short 'Local Copy
    Private mvarAllowedRentReceiveCash As Short 'Local Copy
    Private mvarAuto As Integer 'Local Copy
    Private mvarAllowAppropriation As Short 'Local Copy
    Private mvarAllowServiceTaxInput As Short 'Local Copy
    Private mvarNoOfFreeOpr As Short 'Local Copy
    ''' <summary>
    ''' CorrectedOpr and CorrectedNode are passed as operator and node to every change-history call
    ''' made by RecordChanges and InsertUpdateRecord.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Replaced by 9999 inside InsertUpdateRecord when still 0 at save time, and it keeps that
    ''' value afterwards.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Filled by RecordChanges from the running-number sequence, so after an edit-mode save it
    ''' holds the batch id shared by that save's history entries.
    ''' </summary>
    Public iBatchID As Integer
    Public LastCorrectionOpr As Integer

    ''' <summary>
    ''' Set to True by RecordChanges each time a compared field differs.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Table from the data layer. Only its first row is read into or written from the properties.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row reference used by InsertUpdateRecord for an appended row and by FillRs for row 0.
    ''' </summary>
    Dim dr As DataRow

    ''' <summary>
    ''' When this is Modify, InsertUpdateRecord records a history entry for each field that differs
    ''' before saving.
    ''' </summary>
    Public AddEdit As AcAddEditEnum

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property GLAccountNumber() As Double
        Get
            GLAccountNumber = mvarGLAccountNumber
        End Get
        Set(ByVal Value As Double)
            mvarGLAccountNumber = Value
        End Set
    End Property
    Public Property PLAccountNumber() As Double
        Get
            PLAccountNumber = mvarPLAccountNumber
        End Get
        Set(ByVal Value As Double)
            mvarPLAccountNumber = Value
        End Set
    End Property
    Public Property RentRoundOff() As Short
        Get
            RentRoundOff = mvarRentRoundOff
        End Get
        Set(ByVal Value As Short)
            mvarRentRoundOff = Value
        End Set
    End Property
    Public Property Swapkey() As Short
        Get
            Swapkey = mvarSwapkey
        End Get
        Set(ByVal Value As Short)
            mvarSwapkey = Value
        End Set
    End Property
    Public Property AllowedProposAmtCloAc() As Short
        Get
            AllowedProposAmtCloAc = mvarAllowedProposAmtCloAc
        End Get
        Set(ByVal Value As Short)
            mvarAllowedProposAmtCloAc = Value
        End Set
    End Property
    Public Property Nominee() As Short
        Get
            Nominee = mvarNominee
        End Get
        Set(ByVal Value As Short)
            mvarNominee = Value
        End Set
    End Property
    Public Property AllowedRentReceiveCash() As Short
        Get
            AllowedRentReceiveCash = mvarAllowedRentReceiveCash
        End Get
        Set(ByVal Value As Short)
            mvarAllowedRentReceiveCash = Value
        End Set
    End Property
    ''' <summary>
    ''' Read from the row like the other settings, but FillRs stores 1 in the Auto column whatever
    ''' this property holds.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property AllowAppropriation() As Short
        Get
            AllowAppropriation = mvarAllowAppropriation
        End Get
        Set(ByVal value As Short)
            mvarAllowAppropriation = value
        End Set
    End Property
    Public Property AllowServiceTaxInput() As Short
        Get
            AllowServiceTaxInput = mvarAllowServiceTaxInput
        End Get
        Set(ByVal value As Short)
            mvarAllowServiceTaxInput = value
        End Set
    End Property
    Public Property NoOfFreeOpr() As Short
        Get
            NoOfFreeOpr = mvarNoOfFreeOpr
        End Get
        Set(ByVal value As Short)
            mvarNoOfFreeOpr = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, using 0 for any DBNull column. With Option
    ''' Strict Off, the Object from IIf converts implicitly to Double or Short. A column value that
    ''' cannot convert or does not fit a Short throws here and is rethrown through LANVOVEXError.
    ''' The caller must make sure rsMain has a row, as GetRecord does.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))

                GLAccountNumber = IIf(IsDBNull(.Rows(0).Item("GLAccountNumber")), 0, .Rows(0).Item("GLAccountNumber"))
                PLAccountNumber = IIf(IsDBNull(.Rows(0).Item("PLAccountNumber")), 0, .Rows(0).Item("PLAccountNumber"))
                RentRoundOff = IIf(IsDBNull(.Rows(0).Item("RentRoundOff")), 0, .Rows(0).Item("RentRoundOff"))
                Swapkey = IIf(IsDBNull(.Rows(0).Item("Swapkey")), 0, .Rows(0).Item("Swapkey"))
                AllowedProposAmtCloAc = IIf(IsDBNull(.Rows(0).Item("AllowedProposAmtCloAc")), 0, .Rows(0).Item("AllowedProposAmtCloAc"))
                Nominee = IIf(IsDBNull(.Rows(0).Item("Nominee")), 0, .Rows(0).Item("Nominee"))
                AllowedRentReceiveCash = IIf(IsDBNull(.Rows(0).Item("AllowedRentReceiveCash")), 0, .Rows(0).Item("AllowedRentReceiveCash"))
                AllowAppropriation = IIf(IsDBNull(.Rows(0).Item("AllowAppropriation")), 0, .Rows(0).Item("AllowAppropriation"))
                AllowServiceTaxInput = IIf(IsDBNull(.Rows(0).Item("AllowServiceTaxInput")), 0, .Rows(0).Item("AllowServiceTaxInput"))
                NoOfFreeOpr = IIf(IsDBNull(.Rows(0).Item("NoOfFreeOpr")), 0, .Rows(0).Item("NoOfFreeOpr"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: each property that is 0 is stored as DBNull, and any other value
    ''' is stored as is. For example, RentRoundOff 5 is written as 5, but RentRoundOff 0 is written
    ''' as DBNull, and reading it back gives 0 again.
    ''' </summary>
    Private Sub FillRs()

        Try
            ' Writes into the first row only. rsMain must be loaded and hold at least one row,
            ' otherwise Rows(0) throws and the error comes back through LANVOVEXError.
            dr = rsMain.Rows(0)
            ' Forced to 1 on every save instead of taking the Auto property.
            dr.Item("Auto") = 1
            dr.Item("GLAccountNumber") = IIf(GLAccountNumber = 0, DBNull.Value, GLAccountNumber)
            dr.Item("PLAccountNumber") = IIf(PLAccountNumber = 0, DBNull.Value, PLAccountNumber)
            dr.Item("RentRoundOff") = IIf(RentRoundOff = 0, DBNull.Value, RentRoundOff)
            dr.Item("Swapkey") = IIf(Swapkey = 0, DBNull.Value, Swapkey)
            dr.Item("AllowedProposAmtCloAc") = IIf(AllowedProposAmtCloAc = 0, DBNull.Value, AllowedProposAmtCloAc)
            dr.Item("Nominee") = IIf(Nominee = 0, DBNull.Value, Nominee)
            dr.Item("AllowedRentReceiveCash") = IIf(AllowedRentReceiveCash = 0, DBNull.Value, AllowedRentReceiveCash)
            dr.Item("AllowAppropriation") = IIf(AllowAppropriation = 0, DBNull.Value, AllowAppropriation)
            dr.Item("AllowServiceTaxInput") = IIf(AllowServiceTaxInput = 0, DBNull.Value, AllowServiceTaxInput)
            dr.Item("NoOfFreeOpr") = IIf(NoOfFreeOpr = 0, DBNull.Value, NoOfFreeOpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the parameter table from the data layer into rsMain. Returns True and fills the
    ''' properties only when the table has at least one row. With an empty table the properties keep
    ''' their current values and False is returned.
    ''' </summary>
    Public Function GetRecord() As Boolean

        Dim rsTemp As DataTable
        Dim objData As CBSData.dLockerParameter

        Try
            objData = New CBSData.dLockerParameter
            rsTemp = objData.GetRecord()
            ' rsMain is replaced even when the table is empty, so a later InsertUpdateRecord no
            ' longer sees Nothing and skips its own reload.
            rsMain = rsTemp

            If rsTemp.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any failure while loading is reported as False instead of being rethrown through
            ' LANVOVEXError as the other methods do. rsMain keeps its earlier table only when the
            ' data call itself throws.
            Return False
        Finally
            ' Runs on both the success and failure paths and drops the data object reference.
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the parameters. Returns False when the data layer reports failure and rethrows
    ''' other errors through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        ' A fresh data-layer object is created per call and released in Finally.
        Dim objData As CBSData.dLockerParameter

        Try
            objData = New CBSData.dLockerParameter
            '************ Load the table and add the new row in case of insert ****************
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Me.GetRecord()
                ' The blank row is added to rsMain so the table passed to the data layer contains
                ' it.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            '***************** Record the changes if record is to be updated **********************
            If Me.AddEdit = AcAddEditEnum.Modify Then
                Me.RecordChanges()
            End If

            Call FillRs()
            ' A False result from the data layer becomes a False return without an exception.
            ' Change history for PLAccountNumber is written only after a successful save.
            If objData.InsertUpdateRecord(rsMain) Then
                If UpdateMode = DataUpdateEnum.Update Then
                    ' Defaults the branch code to 9999 for the history entry when the caller did
                    ' not set one.
                    If Me.CorrectedBranchCode = 0 Then Me.CorrectedBranchCode = 9999
                    ' This entry is written for every successful Update, whether or not AddEdit is
                    ' Modify, and it records only PLAccountNumber, using its current value in
                    ' several argument positions.
                    Me.ADDChangeHistory(CorrectedBranchCode, "LockerParameter", "PLAccountNumber", PLAccountNumber, "New PLAccountNumber " & PLAccountNumber, PLAccountNumber, 0, CorrectedOpr, Me.CorrectedOpr, 1, CorrectedNode, PLAccountNumber, 0, Nothing, Nothing, 0)
                End If
                InsertUpdateRecord = True
            Else
                InsertUpdateRecord = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Draws the next value of the ChangeHistoryBatchID running number. Each call consumes a
    ''' number, so RecordChanges calls it once to give all entries from one save the same batch id.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer

        Dim objRunNo As New bRunningNumbers

        Try
            GetCorrectionBatchID = objRunNo.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the stored values in row 0 with the current properties and adds one change-history
    ''' entry per differing field. All entries share the batch id, working date and transaction code
    ''' 9999. DBNull counts as 0 on the stored side. For example, stored RentRoundOff DBNull with
    ''' property 5 gives one entry, old 0 and new 5. Stored DBNull with property 0 gives no entry.
    ''' </summary>
    Private Sub RecordChanges()

        Dim intAuto As Integer
        Dim dtWorkingDate As Object
        Dim objChangeHistory As bChangeHistory
        Dim dblGLAccountNumber As Double
        Dim intAllowAppropriation As Short
        Dim intAllowedRentReceiveCash As Short
        Dim dblPLAccountNumber As Double
        Dim intRentRoundOff As Short
        Dim intSwapkey As Short
        Dim intAllowedProposAmtCloAc As Short
        Dim intNominee As Short
        ' Never assigned here, so it is passed as 0 to every AddChanges call.
        Dim iTransType As Short
        ' Used both to fetch the working date and as the transaction code on every history entry.
        Dim iTransCode As Short = 9999
        Dim iMenuAuth As Short = 1

        Try
            ' The working date is fetched before the batch id so both are ready before any
            ' comparison. Both calls happen even when no field has changed.
            dtWorkingDate = FetchWorkingDate(iTransCode)
            iBatchID = GetCorrectionBatchID()

            ' Needs rsMain loaded with at least one row. Otherwise Rows(0) throws and the error is
            ' rethrown through LANVOVEXError.
            With rsMain
                'Load the Current Values
                intAuto = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
                ' Doubles are compared exactly, so any difference between the stored account
                ' number and the property produces an entry.
                dblGLAccountNumber = IIf(IsDBNull(rsMain.Rows(0).Item("GLAccountNumber")), 0, rsMain.Rows(0).Item("GLAccountNumber"))
                dblPLAccountNumber = IIf(IsDBNull(rsMain.Rows(0).Item("PLAccountNumber")), 0, rsMain.Rows(0).Item("PLAccountNumber"))
                intRentRoundOff = IIf(IsDBNull(rsMain.Rows(0).Item("RentRoundOff")), 0, rsMain.Rows(0).Item("RentRoundOff"))
                intSwapkey = IIf(IsDBNull(rsMain.Rows(0).Item("Swapkey")), 0, rsMain.Rows(0).Item("Swapkey"))
                intAllowedProposAmtCloAc = IIf(IsDBNull(rsMain.Rows(0).Item("AllowedProposAmtCloAc")), 0, rsMain.Rows(0).Item("AllowedProposAmtCloAc"))
                intNominee = IIf(IsDBNull(rsMain.Rows(0).Item("Nominee")), 0, rsMain.Rows(0).Item("Nominee"))
                intAllowedRentReceiveCash = IIf(IsDBNull(rsMain.Rows(0).Item("AllowedRentReceiveCash")), 0, rsMain.Rows(0).Item("AllowedRentReceiveCash"))
                intAllowAppropriation = IIf(IsDBNull(rsMain.Rows(0).Item("AllowAppropriation")), 0, rsMain.Rows(0).Item("AllowAppropriation"))
                ' The last two stored values are read into locals declared inside the block and
                ' compared just below, in the same way as the others.
                Dim intAllowServiceTaxInput As Short = (IIf(IsDBNull(rsMain.Rows(0).Item("AllowServiceTaxInput")), 0, rsMain.Rows(0).Item("AllowServiceTaxInput")))
                Dim intNoOfFreeOpr As Short = IIf(IsDBNull(rsMain.Rows(0).Item("NoOfFreeOpr")), 0, rsMain.Rows(0).Item("NoOfFreeOpr"))

                ' A new history object is created on each call, and every AddChanges below goes
                ' through it.
                objChangeHistory = New bChangeHistory
                If intAuto <> Me.Auto Then
                    bDataChanged = True
                    ' Each entry carries the current PLAccountNumber property as its reference
                    ' value, whichever field changed. It also carries the old and new values as
                    ' raw values and as labelled text.
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "Auto", intAuto, "Old Auto: " & intAuto, Auto, "New Auto: " & Me.Auto, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If dblGLAccountNumber <> Me.GLAccountNumber Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "GLAccountNumber", dblGLAccountNumber, "Old GLAccountNumber : " & dblGLAccountNumber, GLAccountNumber, "New GLAccountNumber : " & Me.GLAccountNumber, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If dblPLAccountNumber <> Me.PLAccountNumber Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "PLAccountNumber", dblPLAccountNumber, "Old PLAccountNumber : " & dblPLAccountNumber, PLAccountNumber, "New PLAccountNumber : " & Me.PLAccountNumber, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intRentRoundOff <> Me.RentRoundOff Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "RentRoundOff", intRentRoundOff, "Old RentRoundOff : " & intRentRoundOff, RentRoundOff, "New RentRoundOff : " & Me.RentRoundOff, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intSwapkey <> Me.Swapkey Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "Swapkey", intSwapkey, "Old Swapkey : " & intSwapkey, Swapkey, "New Swapkey : " & Me.Swapkey, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intAllowedProposAmtCloAc <> Me.AllowedProposAmtCloAc Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "AllowedProposAmtCloAc", intAllowedProposAmtCloAc, "Old AllowedProposAmtCloAc : " & intAllowedProposAmtCloAc, AllowedProposAmtCloAc, "New AllowedProposAmtCloAc : " & Me.AllowedProposAmtCloAc, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intNominee <> Me.Nominee Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "Nominee", intNominee, "Old Nominee : " & intNominee, Nominee, "New Nominee : " & Me.Nominee, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intAllowedRentReceiveCash <> Me.AllowedRentReceiveCash Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "AllowedRentReceiveCash", intAllowedRentReceiveCash, "Old AllowedRentReceiveCash : " & intAllowedRentReceiveCash, AllowedRentReceiveCash, "New AllowedRentReceiveCash : " & Me.AllowedRentReceiveCash, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intAllowAppropriation <> Me.AllowAppropriation Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "AllowAppropriation", intAllowAppropriation, "Old AllowAppropriation : " & intAllowAppropriation, AllowAppropriation, "New AllowAppropriation : " & Me.AllowAppropriation, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intAllowServiceTaxInput <> Me.AllowServiceTaxInput Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "AllowServiceTaxInput", intAllowServiceTaxInput, "Old AllowServiceTaxInput : " & intAllowServiceTaxInput, AllowServiceTaxInput, "New AllowServiceTaxInput : " & Me.AllowServiceTaxInput, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
                If intNoOfFreeOpr <> Me.NoOfFreeOpr Then
                    bDataChanged = True
                    ' The text labels for this field use spaced wording, "No Of Free Operation",
                    ' instead of the property name used by the other entries.
                    objChangeHistory.AddChanges(iTransCode, iBatchID, "LockerParameter", "NoOfFreeOpr", intNoOfFreeOpr, "Old No Of Free Operation : " & intNoOfFreeOpr, NoOfFreeOpr, "New No Of Free Operation : " & Me.NoOfFreeOpr, PLAccountNumber, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, iTransType, 0, Val(CStr(iMenuAuth)), CorrectedNode)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
