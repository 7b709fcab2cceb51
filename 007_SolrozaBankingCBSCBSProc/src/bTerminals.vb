' Loads, validates, saves and authorises one terminal row through a dTerminals data object that
' the constructor creates. GetRecord reads the row into the shared table rsMain, and
' FillProperties copies its columns into the properties. Callers then change properties, and
' InsertUpdateRecord or DetachTeminal copy them back with FillRs before the data object writes the
' table. When an operator is set and a row is already loaded, InsertUpdateRecord first writes a
' change-history entry, under one batch number, for each tracked field that differs. Pass and
' Reject later reload the row, stamp authorisation columns and mark that batch, and Reject also
' restores the old values recorded in it.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon.CM
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon.CommonDB
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon.CBSBusinessFn
Imports System.Web

''' <summary>
''' Business object for a single terminal record. Most public properties mirror a column of rsMain
''' row 0, and Dispose clears and releases that table.
''' </summary>
Public Class bTerminals
    Inherits BusinessCommon

    Implements IDisposable

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError, which wraps every exception this class
    ''' rethrows.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTerminals"

    ''' <summary>
    ''' A nonzero value turns on change-history recording in InsertUpdateRecord, and is written as
    ''' the operator of each history entry.
    ''' </summary>
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' IsValid resets this and appends one message per failed check; most messages end in a "|"
    ''' separator.
    ''' </summary>
    Public ErrorStr As String
    Public ReturnMsg As String
    Public HDCashierSTCode As Integer

    ''' <summary>
    ''' Round-trips unchanged through FillProperties and FillRs. SetForcibleLogOut writes the column
    ''' directly and leaves this field alone.
    ''' </summary>
    Private mvarForcibleLogOut As Short
    Public Property ForcibleLogOut() As Short
        Get
            ForcibleLogOut = mvarForcibleLogOut
        End Get
        Set(ByVal Value As Short)
            mvarForcibleLogOut = Value
        End Set
    End Property

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Key of the terminal. InsertUpdateRecord loads by it, IsValid compares it with the node that
    ''' holds a cashier number, and history entries carry it through mvarCode.
    ''' </summary>
    Private mvarCode As Integer
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs saves an empty string as DBNull and FillProperties turns DBNull back into "", so an
    ''' empty address survives a save and reload unchanged. IsValid rejects a value that is blank
    ''' after trimming.
    ''' </summary>
    Private mvarNodeAddress As String
    Public Property NodeAddress() As String
        Get
            NodeAddress = mvarNodeAddress
        End Get
        Set(ByVal Value As String)
            mvarNodeAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as DBNull and loaded back as 0.
    ''' </summary>
    Private mvarUserId As Integer
    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as DBNull, like UserId.
    ''' </summary>
    Private mvarFunctionID As Short
    Public Property FunctionID() As Short
        Get
            FunctionID = mvarFunctionID
        End Get
        Set(ByVal Value As Short)
            mvarFunctionID = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds DBNull when the column is null. It is typed Object so that it can hold either a date
    ''' or DBNull, and it passes through GetDateForDB on save.
    ''' </summary>
    Private mvarLogInTime As Object
    Public Property LogInTime() As Object
        Get
            LogInTime = mvarLogInTime
        End Get
        Set(ByVal Value As Object)
            mvarLogInTime = Value
        End Set
    End Property

    Private mvarLogOutTime As Object
    Public Property LogOutTime() As Object
        Get
            LogOutTime = mvarLogOutTime
        End Get
        Set(ByVal Value As Object)
            mvarLogOutTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as is, zero included. When it is above zero, IsValid checks that no other terminal in
    ''' the same branch holds it.
    ''' </summary>
    Private mvarCashierNumber As Integer
    Public Property CashierNumber() As Integer
        Get
            CashierNumber = mvarCashierNumber
        End Get
        Set(ByVal Value As Integer)
            mvarCashierNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' A value of 1 makes IsValid check for an existing head cashier in the branch. Zero is saved
    ''' as DBNull.
    ''' </summary>
    Private mvarCashierType As Short
    Public Property CashierType() As Short
        Get
            CashierType = mvarCashierType
        End Get
        Set(ByVal Value As Short)
            mvarCashierType = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as DBNull, so DetachTeminal writes a null Attached column rather than 0.
    ''' </summary>
    Private mvarAttached As Short
    Public Property Attached() As Short
        Get
            Attached = mvarAttached
        End Get
        Set(ByVal Value As Short)
            mvarAttached = Value
        End Set
    End Property

    Private mvarAttachedBy As Integer
    Public Property AttachedBy() As Integer
        Get
            AttachedBy = mvarAttachedBy
        End Get
        Set(ByVal Value As Integer)
            mvarAttachedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as text. FillProperties stores "0" for a null column, and FillRs writes DBNull when the
    ''' value equals zero.
    ''' </summary>
    Private mvarDetachedBy As String
    Public Property DetachedBy() As String
        Get
            DetachedBy = mvarDetachedBy
        End Get
        Set(ByVal Value As String)
            mvarDetachedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes DBNull only when this is Nothing; a DBNull value loaded by FillProperties
    ''' passes through unchanged.
    ''' </summary>
    Private mvarDetachedTime As Object
    Public Property DetachedTime() As Object
        Get
            DetachedTime = mvarDetachedTime
        End Get
        Set(ByVal Value As Object)
            mvarDetachedTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Read from and written to the LevelId column.
    ''' </summary>
    Private mvarLevel As Short
    Public Property Level() As Short
        Get
            Level = mvarLevel
        End Get
        Set(ByVal Value As Short)
            mvarLevel = Value
        End Set
    End Property

    Private mvarATTACHEDTIME As Object
    Public Property ATTACHEDTIME() As Object
        Get
            ATTACHEDTIME = mvarATTACHEDTIME
        End Get
        Set(ByVal Value As Object)
            mvarATTACHEDTIME = Value
        End Set
    End Property

    Private mvarATTACHEDNODE As Integer
    Public Property ATTACHEDNODE() As Integer
        Get
            ATTACHEDNODE = mvarATTACHEDNODE
        End Get
        Set(ByVal Value As Integer)
            mvarATTACHEDNODE = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is Integer but the backing field is Byte, so setting a value outside 0 to 255
    ''' raises an OverflowException in the setter.
    ''' </summary>
    Private mvarAUTHORISED As Byte
    Public Property AUTHORISED() As Integer
        Get
            AUTHORISED = mvarAUTHORISED
        End Get
        Set(ByVal Value As Integer)
            mvarAUTHORISED = Value
        End Set
    End Property

    Private mvarSUPERVISOR As Integer
    Public Property SUPERVISOR() As Integer
        Get
            SUPERVISOR = mvarSUPERVISOR
        End Get
        Set(ByVal Value As Integer)
            mvarSUPERVISOR = Value
        End Set
    End Property

    Private mvarAUTHORISATIONTIME As Object
    Public Property AUTHORISATIONTIME() As Object
        Get
            AUTHORISATIONTIME = mvarAUTHORISATIONTIME
        End Get
        Set(ByVal Value As Object)
            mvarAUTHORISATIONTIME = Value
        End Set
    End Property

    Private mvarAUTHORISATIONNODE As Integer
    Public Property AUTHORISATIONNODE() As Integer
        Get
            AUTHORISATIONNODE = mvarAUTHORISATIONNODE
        End Get
        Set(ByVal Value As Integer)
            mvarAUTHORISATIONNODE = Value
        End Set
    End Property

    Private mvarMACAUTO As Integer
    Public Property MACAUTO() As Integer
        Get
            MACAUTO = mvarMACAUTO
        End Get
        Set(ByVal Value As Integer)
            mvarMACAUTO = Value
        End Set
    End Property
    Private mvarMACADDRESS As String
    Public Property MACADDRESS() As String
        Get
            MACADDRESS = mvarMACADDRESS
        End Get
        Set(ByVal Value As String)
            mvarMACADDRESS = Value
        End Set
    End Property
    ''' <summary>
    ''' Backing fields for the Status and ComputerName properties, which are declared further down.
    ''' </summary>
    Private mvarStatus As Byte
    Private mvarComputerName As String

    ''' <summary>
    ''' Backing fields for the ten USERCODE properties. Each one is loaded, saved as is, and
    ''' compared in RecordChanges.
    ''' </summary>
    Private mvarUSERCODE1 As Integer
    Private mvarUSERCODE2 As Integer
    Private mvarUSERCODE3 As Integer
    Private mvarUSERCODE4 As Integer
    Private mvarUSERCODE5 As Integer
    Private mvarUSERCODE6 As Integer
    Private mvarUSERCODE7 As Integer
    Private mvarUSERCODE8 As Integer
    Private mvarUSERCODE9 As Integer
    Private mvarUSERCODE10 As Integer


    ''' <summary>
    ''' The CORR values round-trip through FillProperties and FillRs. Pass and Reject set CORRSPR,
    ''' CORRAUTHOTIME and CORRAUTHONODE on row 0 directly, without going through these properties.
    ''' </summary>
    Private mvarCORROPR As Integer
    Public Property CORROPR() As Integer
        Get
            CORROPR = mvarCORROPR
        End Get
        Set(ByVal Value As Integer)
            mvarCORROPR = Value
        End Set
    End Property

    Private mvarCORRTIME As Object
    Public Property CORRTIME() As Object
        Get
            CORRTIME = mvarCORRTIME
        End Get
        Set(ByVal Value As Object)
            mvarCORRTIME = Value
        End Set
    End Property

    Private mvarCORRNODE As Integer
    Public Property CORRNODE() As Integer
        Get
            CORRNODE = mvarCORRNODE
        End Get
        Set(ByVal Value As Integer)
            mvarCORRNODE = Value
        End Set
    End Property

    Private mvarCORRSPR As Integer
    Public Property CORRSPR() As Integer
        Get
            CORRSPR = mvarCORRSPR
        End Get
        Set(ByVal Value As Integer)
            mvarCORRSPR = Value
        End Set
    End Property

    Private mvarCORRAUTHOTIME As Object
    Public Property CORRAUTHOTIME() As Object
        Get
            CORRAUTHOTIME = mvarCORRAUTHOTIME
        End Get
        Set(ByVal Value As Object)
            mvarCORRAUTHOTIME = Value
        End Set
    End Property

    Private mvarCORRAUTHONODE As Integer
    Public Property CORRAUTHONODE() As Integer
        Get
            CORRAUTHONODE = mvarCORRAUTHONODE
        End Get
        Set(ByVal Value As Integer)
            mvarCORRAUTHONODE = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the data object. NodeID and lngBranchcode are passed ByRef, so the data call can
    ''' change the caller's variables.
    ''' </summary>
    Public Function GetTerminalNo(ByRef NodeID As String, ByRef lngBranchcode As Integer, Optional ByVal intUserCode As Integer = 0, Optional ByVal blnFromPageLoad As Boolean = False, Optional ByVal intBranchcode As Integer = 0) As Short
        Try
            GetTerminalNo = objDB.GetTerminalNo(NodeID, lngBranchcode, intUserCode, blnFromPageLoad, intBranchcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTerminalNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Shared working table whose row 0 is the terminal being edited. It starts with no columns,
    ''' and InsertUpdateRecord uses that to tell that nothing has been loaded yet.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Created in New and released in Dispose. Pass, Reject and ReverseOldTerminalsValues each use
    ''' their own local data objects instead.
    ''' </summary>
    Private objDB As dTerminals

    ''' <summary>
    ''' Returns True only when the data object finds a row; otherwise the result stays at the
    ''' default False and the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal TerminalId As Integer, Optional ByVal blnForInsert As Boolean = False) As Boolean
        Try
            ' rsMain is replaced even when the result is empty, so the previously loaded row is
            ' lost either way.
            rsMain = objDB.GetRecord(TerminalId, Nothing, blnForInsert)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Expects rsMain to already hold the terminal's row, because FillRs writes into row 0 and does
    ''' not load it. No change history is written on this path.
    ''' </summary>
    Public Function DetachTeminal(ByRef TerminalId As Short, ByRef UserId As String) As Boolean

        Try
            Attached = 0
            DetachedBy = UserId
            ' Now is local machine time. FillRs passes it through unchanged because it is not
            ' Nothing.
            DetachedTime = Now
            FillRs()
            Dim TerminalDetached As Boolean
            TerminalDetached = objDB.InsertUpdateRecord(rsMain)
            ' From this point the instance holds no data object, so any further data call needs a
            ' new bTerminals.
            objDB = Nothing
            Return TerminalDetached
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DetachTerminal", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Copies the properties into row 0 of rsMain and has the data object write it. Returns that
    ''' write's result; failures from the data layer are rethrown wrapped.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim blnSucess As Boolean
        Try
            ' If there are no columns, nothing has been loaded yet, so the row for Code is fetched
            ' here. No change history is written on this path.
            If rsMain.Columns.Count <= 0 Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                rsMain = objDB.GetRecord(Code, Nothing, False)
                ' FillRs always writes to Rows(0), so a row must exist before it runs. The data
                ' object supplies the column layout for that row. An update reuses an existing row;
                ' an insert always adds a new row 0.
                If rsMain.Rows.Count = 0 Or UpdateMode = DataUpdateEnum.Insert Then
                    rsMain.Rows.InsertAt(rsMain.NewRow, 0)
                End If
            Else
                ' RecordChanges must run before FillRs, because it reads the old values from row
                ' 0, which FillRs then overwrites with the new ones.
                If Operator_Renamed <> 0 Then
                    RecordChanges()
                End If
            End If
            FillRs()
            blnSucess = objDB.InsertUpdateRecord(rsMain)
            ' Reset after every save that does not throw, whatever the write returned.
            blnUpdateCashier = False
            InsertUpdateRecord = blnSucess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the values loaded in row 0 with the current properties for BranchCode, NodeAddress,
    ''' CashierNumber, CashierType, Attached, ComputerName and USERCODE1 to USERCODE10. It adds one
    ''' history entry per difference under a single batch number. For example, a row loaded with
    ''' BranchCode 3 and a property now set to 5 gives an entry with old value 3, text "Old
    ''' BranchCode: 3", new value 5 and text "New BranchCode: 5".
    ''' </summary>
    Private Sub RecordChanges()
        Dim ChangesDone As Boolean
        Dim iBankWorkingDate As Object
        Try
            Dim objCommonHIS As New CBSData.DataCommon
            ' The bank working date is stamped on every entry of the batch.
            iBankWorkingDate = objCommonHIS.getBankWorkingDate()
            Dim lngRunSerialNumber As Integer
            Dim objRNos As New bRunningNumbers
            ' One number is drawn per call and shared by all entries, so Pass and Reject can act
            ' on the whole batch. A number is drawn even when no field differs.
            lngRunSerialNumber = objRNos.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                Dim lngOldBranchCode, lngOldCashierNumber As Integer
                Dim lngOldCashierType, lngOldAttached As Short
                Dim strOldNodeAddress, strOldComputerName As String
                Dim lngOldUSERCODE1 As Integer
                Dim lngOldUSERCODE2 As Integer
                Dim lngOldUSERCODE3 As Integer
                Dim lngOldUSERCODE4 As Integer
                Dim lngOldUSERCODE5 As Integer
                Dim lngOldUSERCODE6 As Integer
                Dim lngOldUSERCODE7 As Integer
                Dim lngOldUSERCODE8 As Integer
                Dim lngOldUSERCODE9 As Integer
                Dim lngOldUSERCODE10 As Integer

                ' Nulls map to 0 or "", the same as in FillProperties, so a null column compared
                ' with an unchanged property of 0 or "" does not count as a change.
                lngOldBranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                strOldNodeAddress = IIf(IsDBNull(.Rows(0).Item("NodeAddress")), "", .Rows(0).Item("NodeAddress"))
                lngOldCashierNumber = IIf(IsDBNull(.Rows(0).Item("CashierNumber")), 0, .Rows(0).Item("CashierNumber"))
                lngOldCashierType = IIf(IsDBNull(.Rows(0).Item("CashierType")), 0, .Rows(0).Item("CashierType"))
                lngOldAttached = IIf(IsDBNull(.Rows(0).Item("Attached")), 0, .Rows(0).Item("Attached"))
                strOldComputerName = IIf(IsDBNull(.Rows(0).Item("ComputerName")), "", .Rows(0).Item("ComputerName"))
                lngOldUSERCODE1 = IIf(IsDBNull(.Rows(0).Item("USERCODE1")), 0, .Rows(0).Item("USERCODE1"))
                lngOldUSERCODE2 = IIf(IsDBNull(.Rows(0).Item("USERCODE2")), 0, .Rows(0).Item("USERCODE2"))
                lngOldUSERCODE3 = IIf(IsDBNull(.Rows(0).Item("USERCODE3")), 0, .Rows(0).Item("USERCODE3"))
                lngOldUSERCODE4 = IIf(IsDBNull(.Rows(0).Item("USERCODE4")), 0, .Rows(0).Item("USERCODE4"))
                lngOldUSERCODE5 = IIf(IsDBNull(.Rows(0).Item("USERCODE5")), 0, .Rows(0).Item("USERCODE5"))
                lngOldUSERCODE6 = IIf(IsDBNull(.Rows(0).Item("USERCODE6")), 0, .Rows(0).Item("USERCODE6"))
                lngOldUSERCODE7 = IIf(IsDBNull(.Rows(0).Item("USERCODE7")), 0, .Rows(0).Item("USERCODE7"))
                lngOldUSERCODE8 = IIf(IsDBNull(.Rows(0).Item("USERCODE8")), 0, .Rows(0).Item("USERCODE8"))
                lngOldUSERCODE9 = IIf(IsDBNull(.Rows(0).Item("USERCODE9")), 0, .Rows(0).Item("USERCODE9"))
                lngOldUSERCODE10 = IIf(IsDBNull(.Rows(0).Item("USERCODE10")), 0, .Rows(0).Item("USERCODE10"))

                ' Each entry records the new BranchCode as its branch and the terminal Code
                ' (mvarCode) as its record key; Reject later looks the batch up by branch and
                ' terminal.
                Dim objHistory As New bChangeHistory
                If lngOldBranchCode <> BranchCode Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "BranchCode", lngOldBranchCode, "Old BranchCode: " & lngOldBranchCode, BranchCode, "New BranchCode: " & BranchCode, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If strOldNodeAddress <> NodeAddress Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "NodeAddress", strOldNodeAddress, "Old NodeAddress: " & strOldNodeAddress, NodeAddress, "New NodeAddress: " & NodeAddress, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldCashierNumber <> CashierNumber Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "CashierNumber", lngOldCashierNumber, "Old CashierNumber: " & lngOldCashierNumber, CashierNumber, "New CashierNumber: " & CashierNumber, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldCashierType <> CashierType Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "CashierType", lngOldCashierType, "Old CashierType: " & lngOldCashierType, CashierType, "New CashierType: " & CashierType, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldAttached <> Attached Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "Attached", lngOldAttached, "Old Attached: " & lngOldAttached, Attached, "New Attached: " & Attached, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                ' VB string comparison treats Nothing as "", so an unset ComputerName matches a
                ' null column and adds no entry.
                If strOldComputerName <> ComputerName Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "ComputerName", strOldComputerName, "Old Computer Name: " & strOldComputerName, ComputerName, "New Computer Name: " & ComputerName, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE1 <> USERCODE1 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE1", lngOldUSERCODE1, "Old USERCODE1: " & lngOldUSERCODE1, USERCODE1, "New USERCODE1: " & USERCODE1, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE2 <> USERCODE2 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE2", lngOldUSERCODE2, "Old USERCODE2: " & lngOldUSERCODE2, USERCODE2, "New USERCODE2: " & USERCODE2, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE3 <> USERCODE3 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE3", lngOldUSERCODE3, "Old USERCODE3: " & lngOldUSERCODE3, USERCODE3, "New USERCODE3: " & USERCODE3, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE4 <> USERCODE4 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE4", lngOldUSERCODE4, "Old USERCODE4: " & lngOldUSERCODE4, USERCODE4, "New USERCODE4: " & USERCODE4, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE5 <> USERCODE5 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE5", lngOldUSERCODE5, "Old USERCODE5: " & lngOldUSERCODE5, USERCODE5, "New USERCODE5: " & USERCODE5, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE6 <> USERCODE6 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE6", lngOldUSERCODE6, "Old USERCODE6: " & lngOldUSERCODE6, USERCODE6, "New USERCODE6: " & USERCODE6, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE7 <> USERCODE7 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE7", lngOldUSERCODE7, "Old USERCODE7: " & lngOldUSERCODE7, USERCODE7, "New USERCODE7: " & USERCODE7, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE8 <> USERCODE8 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE8", lngOldUSERCODE8, "Old USERCODE8: " & lngOldUSERCODE8, USERCODE8, "New USERCODE8: " & USERCODE8, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If

                If lngOldUSERCODE9 <> USERCODE9 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE9", lngOldUSERCODE9, "Old USERCODE9: " & lngOldUSERCODE9, USERCODE9, "New USERCODE9: " & USERCODE9, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
                If lngOldUSERCODE10 <> USERCODE10 Then
                    ChangesDone = True
                    objHistory.AddChanges(BranchCode, lngRunSerialNumber, "Terminals", "USERCODE10", lngOldUSERCODE10, "Old USERCODE10: " & lngOldUSERCODE10, USERCODE10, "New USERCODE10: " & USERCODE10, 0, 0, iBankWorkingDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarCode, 0, 0, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies row 0 into the properties and so needs at least one row. Null number columns become
    ''' 0, text columns become "", and time columns stay DBNull. IIf evaluates both branches, which
    ''' is harmless here because both only read the row.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
            NodeAddress = IIf(IsDBNull(.Rows(0).Item("NodeAddress")), "", .Rows(0).Item("NodeAddress"))
            UserId = IIf(IsDBNull(.Rows(0).Item("UserId")), 0, .Rows(0).Item("UserId"))
            FunctionID = IIf(IsDBNull(.Rows(0).Item("FunctionID")), 0, .Rows(0).Item("FunctionID"))
            LogInTime = IIf(IsDBNull(.Rows(0).Item("LogInTime")), System.DBNull.Value, .Rows(0).Item("LogInTime"))
            LogOutTime = IIf(IsDBNull(.Rows(0).Item("LogOutTime")), System.DBNull.Value, .Rows(0).Item("LogOutTime"))
            CashierNumber = IIf(IsDBNull(.Rows(0).Item("CashierNumber")), 0, .Rows(0).Item("CashierNumber"))
            CashierType = IIf(IsDBNull(.Rows(0).Item("CashierType")), 0, .Rows(0).Item("CashierType"))
            Attached = IIf(IsDBNull(.Rows(0).Item("Attached")), 0, .Rows(0).Item("Attached"))
            AttachedBy = IIf(IsDBNull(.Rows(0).Item("AttachedBy")), 0, .Rows(0).Item("AttachedBy"))
            ' A null column is stored as the text "0" because the property is a String.
            DetachedBy = IIf(IsDBNull(.Rows(0).Item("DetachedBy")), 0, .Rows(0).Item("DetachedBy"))
            DetachedTime = IIf(IsDBNull(.Rows(0).Item("DetachedTime")), System.DBNull.Value, .Rows(0).Item("DetachedTime"))
            ' The column is named LevelId, although the property is named Level.
            Level = IIf(IsDBNull(.Rows(0).Item("LevelId")), 0, .Rows(0).Item("LevelId"))
            ForcibleLogOut = IIf(IsDBNull(.Rows(0).Item("ForcibleLogOut")), 0, .Rows(0).Item("ForcibleLogOut"))
            ' The currency values are assigned to their backing fields directly, bypassing the
            ' properties.
            mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
            mvarOtherCurrencyAcAccess = IIf(IsDBNull(.Rows(0).Item("OtherCurrencyAcAccess")), 0, .Rows(0).Item("OtherCurrencyAcAccess"))
            ATTACHEDTIME = IIf(IsDBNull(.Rows(0).Item("ATTACHEDTIME")), System.DBNull.Value, .Rows(0).Item("ATTACHEDTIME"))
            ATTACHEDNODE = IIf(IsDBNull(.Rows(0).Item("ATTACHEDNODE")), 0, .Rows(0).Item("ATTACHEDNODE"))
            AUTHORISED = IIf(IsDBNull(.Rows(0).Item("AUTHORISED")), 0, .Rows(0).Item("AUTHORISED"))
            SUPERVISOR = IIf(IsDBNull(.Rows(0).Item("SUPERVISOR")), 0, .Rows(0).Item("SUPERVISOR"))
            AUTHORISATIONTIME = IIf(IsDBNull(.Rows(0).Item("AUTHORISATIONTIME")), System.DBNull.Value, .Rows(0).Item("AUTHORISATIONTIME"))
            AUTHORISATIONNODE = IIf(IsDBNull(.Rows(0).Item("AUTHORISATIONNODE")), 0, .Rows(0).Item("AUTHORISATIONNODE"))
            MACAUTO = IIf(IsDBNull(.Rows(0).Item("MACAUTO")), 0, .Rows(0).Item("MACAUTO"))
            MACADDRESS = IIf(IsDBNull(.Rows(0).Item("MACADDRESS")), "", .Rows(0).Item("MACADDRESS"))
            ComputerName = IIf(IsDBNull(.Rows(0).Item("ComputerName")), "", .Rows(0).Item("ComputerName"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            USERCODE1 = IIf(IsDBNull(.Rows(0).Item("USERCODE1")), 0, .Rows(0).Item("USERCODE1"))
            USERCODE2 = IIf(IsDBNull(.Rows(0).Item("USERCODE2")), 0, .Rows(0).Item("USERCODE2"))
            USERCODE3 = IIf(IsDBNull(.Rows(0).Item("USERCODE3")), 0, .Rows(0).Item("USERCODE3"))
            USERCODE4 = IIf(IsDBNull(.Rows(0).Item("USERCODE4")), 0, .Rows(0).Item("USERCODE4"))
            USERCODE5 = IIf(IsDBNull(.Rows(0).Item("USERCODE5")), 0, .Rows(0).Item("USERCODE5"))
            USERCODE6 = IIf(IsDBNull(.Rows(0).Item("USERCODE6")), 0, .Rows(0).Item("USERCODE6"))
            USERCODE7 = IIf(IsDBNull(.Rows(0).Item("USERCODE7")), 0, .Rows(0).Item("USERCODE7"))
            USERCODE8 = IIf(IsDBNull(.Rows(0).Item("USERCODE8")), 0, .Rows(0).Item("USERCODE8"))
            USERCODE9 = IIf(IsDBNull(.Rows(0).Item("USERCODE9")), 0, .Rows(0).Item("USERCODE9"))
            USERCODE10 = IIf(IsDBNull(.Rows(0).Item("USERCODE10")), 0, .Rows(0).Item("USERCODE10"))

            CORROPR = IIf(IsDBNull(.Rows(0).Item("CORROPR")), 0, .Rows(0).Item("CORROPR"))
            CORRTIME = IIf(IsDBNull(.Rows(0).Item("CORRTIME")), System.DBNull.Value, .Rows(0).Item("CORRTIME"))
            CORRNODE = IIf(IsDBNull(.Rows(0).Item("CORRNODE")), 0, .Rows(0).Item("CORRNODE"))
            CORRSPR = IIf(IsDBNull(.Rows(0).Item("CORRSPR")), 0, .Rows(0).Item("CORRSPR"))
            CORRAUTHOTIME = IIf(IsDBNull(.Rows(0).Item("CORRAUTHOTIME")), System.DBNull.Value, .Rows(0).Item("CORRAUTHOTIME"))
            CORRAUTHONODE = IIf(IsDBNull(.Rows(0).Item("CORRAUTHONODE")), 0, .Rows(0).Item("CORRAUTHONODE"))
        End With
    End Sub

    ''' <summary>
    ''' Writes every property into row 0, the reverse of FillProperties. The caller must make sure
    ''' row 0 exists with the data object's column layout. Only some columns turn zero or empty into
    ''' DBNull; the rest are written as they stand, zero included.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("BranchCode") = BranchCode
            .Rows(0).Item("Code") = Code
            ' For example, a NodeAddress of "" is written as DBNull and loads back as "".
            .Rows(0).Item("NodeAddress") = IIf(Me.NodeAddress = "", System.DBNull.Value, Me.NodeAddress)
            .Rows(0).Item("UserId") = IIf(UserId = 0, System.DBNull.Value, UserId)
            .Rows(0).Item("FunctionID") = IIf(FunctionID = 0, System.DBNull.Value, FunctionID)
            .Rows(0).Item("LogInTime") = GetDateForDB(LogInTime)
            .Rows(0).Item("LogOutTime") = GetDateForDB(LogOutTime)
            ' Written even when it is 0, unlike UserId or FunctionID.
            .Rows(0).Item("CashierNumber") = CashierNumber
            .Rows(0).Item("CashierType") = IIf(CashierType = 0, System.DBNull.Value, CashierType)
            .Rows(0).Item("Attached") = IIf(Attached = 0, System.DBNull.Value, Attached)
            .Rows(0).Item("AttachedBy") = IIf(AttachedBy = 0, System.DBNull.Value, AttachedBy)
            .Rows(0).Item("DetachedBy") = IIf(DetachedBy = 0, System.DBNull.Value, DetachedBy)
            ' Only Nothing becomes DBNull here. A DBNull or a date is assigned directly, without
            ' going through GetDateForDB.
            .Rows(0).Item("DetachedTime") = IIf(IsNothing(DetachedTime), System.DBNull.Value, DetachedTime)
            ' DataTable column lookup falls back to a case-insensitive match, so LevelID reaches
            ' the LevelId column that FillProperties reads.
            .Rows(0).Item("LevelID") = Level
            .Rows(0).Item("ForcibleLogOut") = Me.ForcibleLogOut
            .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
            .Rows(0).Item("OtherCurrencyAcAccess") = mvarOtherCurrencyAcAccess
            .Rows(0).Item("ATTACHEDTIME") = GetDateForDB(ATTACHEDTIME)
            .Rows(0).Item("AUTHORISATIONTIME") = GetDateForDB(AUTHORISATIONTIME)
            .Rows(0).Item("ATTACHEDNODE") = ATTACHEDNODE
            .Rows(0).Item("AUTHORISED") = AUTHORISED
            .Rows(0).Item("SUPERVISOR") = SUPERVISOR
            .Rows(0).Item("AUTHORISATIONNODE") = AUTHORISATIONNODE
            .Rows(0).Item("MACADDRESS") = MACADDRESS
            .Rows(0).Item("MACAUTO") = MACAUTO
            .Rows(0).Item("ComputerName") = ComputerName
            .Rows(0).Item("Status") = Status
            .Rows(0).Item("USERCODE1") = USERCODE1
            .Rows(0).Item("USERCODE2") = USERCODE2
            .Rows(0).Item("USERCODE3") = USERCODE3
            .Rows(0).Item("USERCODE4") = USERCODE4
            .Rows(0).Item("USERCODE5") = USERCODE5
            .Rows(0).Item("USERCODE6") = USERCODE6
            .Rows(0).Item("USERCODE7") = USERCODE7
            .Rows(0).Item("USERCODE8") = USERCODE8
            .Rows(0).Item("USERCODE9") = USERCODE9
            .Rows(0).Item("USERCODE10") = USERCODE10

            .Rows(0).Item("CORROPR") = CORROPR
            .Rows(0).Item("CORRTIME") = GetDateForDB(CORRTIME)
            .Rows(0).Item("CORRNODE") = CORRNODE
            .Rows(0).Item("CORRSPR") = CORRSPR
            .Rows(0).Item("CORRAUTHOTIME") = GetDateForDB(CORRAUTHOTIME)
            .Rows(0).Item("CORRAUTHONODE") = CORRAUTHONODE
        End With
    End Sub

    ''' <summary>
    ''' Only the two properties below call this: list type 1 for AllTerminals and 2 for
    ''' DetachedTerminals.
    ''' </summary>
    Private Function GetList(ByRef iListTp As Short, ByRef BranchID As Integer) As DataTable
        Dim rsList As New DataTable
        Try
            rsList = objDB.GetList(iListTp, BranchID)
            GetList = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Asks the data object again every time it is read; the count is not cached.
    ''' </summary>
    Public ReadOnly Property TotalTermials() As Short
        Get
            Try
                TotalTermials = objDB.CountTotalTerminals()
            Catch ex As Exception
                Throw LANVOVEXError(ex, "TotalTerminals", g_modName)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' As the default property, it lets a caller write terminals(branchId) to get list type 1 for
    ''' that branch.
    ''' </summary>
    Default Public ReadOnly Property AllTerminals(ByVal BranchID As Integer) As DataTable
        Get
            AllTerminals = GetList(1, BranchID)
        End Get
    End Property

    Public ReadOnly Property DetachedTerminals(ByVal BranchID As Integer) As DataTable
        Get
            DetachedTerminals = GetList(2, BranchID)
        End Get
    End Property
    ''' <summary>
    ''' Runs the checks in order and collects messages in ErrorStr. A branch code of 0 together with
    ''' a blank node address gives False with two messages. The head-cashier check ends the method
    ''' at once, so the cashier-number checks are skipped when it fails.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim lngOldNodeNumber As Integer

        Dim objOldTrans As bCashierTransactions
        Dim oCashier As dCashier
        Try
            objOldTrans = New bCashierTransactions
            oCashier = New dCashier
            ErrorStr = ""
            IsValid = True
            ' A zero branch fails, and checking goes on so that later problems are reported too.
            If BranchCode = 0 Then
                IsValid = False
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource2, "Msg0027") & "|"
            End If
            If Trim(Me.NodeAddress) = "" Then
                IsValid = False
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource2, "Msg0154") & "|"
            End If
            ' AndAlso ensures the head-cashier lookup runs only for cashier type 1.
            If mvarCashierType = 1 AndAlso oCashier.IsHeadCashierExists(Me.mvarBranchCode) Then
                IsValid = False
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource2, "Msg0155") & "|"
                Exit Function
            End If

            ' If cashier 4 in this branch is already held by terminal 12 and the terminal being
            ' edited is 7, the check fails and 12 is put into the message. A match on this
            ' terminal's own Code passes.
            If CashierNumber > 0 Then 'Added For Cashier Transaction
                lngOldNodeNumber = Me.GetNodeFromCashierNo(BranchCode, CashierNumber)
                If lngOldNodeNumber > 0 Then
                    If lngOldNodeNumber <> Me.Code Then
                        IsValid = False
                        ErrorStr += String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0156"), lngOldNodeNumber) & "|"
                    End If
                End If

                ' OldCashierNo comes from the caller. For example, moving from cashier 3 to
                ' cashier 5 fails when cashier 3 already has transactions in the branch.
                If OldCashierNo > 0 Then 'Added For Cashier Transaction
                    If OldCashierNo <> CashierNumber Then
                        If objOldTrans.IsTrnExistsInCashierNo(BranchCode, OldCashierNo) Then
                            IsValid = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0157"), OldCashierNo, vbCrLf)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objOldTrans = Nothing
            oCashier = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the Code of the first matching terminal, or 0 when none holds that cashier number in
    ''' the branch.
    ''' </summary>
    Private Function GetNodeFromCashierNo(ByRef BranchID As Integer, ByRef CashierNo As Integer) As Integer
        Dim rsNode As New DataTable
        Try
            GetNodeFromCashierNo = 0
            rsNode = objDB.GetNodeFromCashierNo(BranchID, CashierNo)
            If rsNode.Rows.Count > 0 Then
                GetNodeFromCashierNo = rsNode.Rows(0).Item("Code")
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetNodeFromCashierNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' When no branch is given, Nothing is passed on to the data object.
    ''' </summary>
    Public Function GetBusyTerminalsList(ByVal pOwnTermID As Short, Optional ByRef iBranchId As Object = Nothing) As DataTable
        Dim rsList As New DataTable
        Try
            If IsNothing(iBranchId) Then
                rsList = objDB.GetBusyTerminalsList(pOwnTermID, Nothing)
            Else
                rsList = objDB.GetBusyTerminalsList(pOwnTermID, iBranchId)
            End If
            GetBusyTerminalsList = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBusyTerminalsList", g_modName)
        End Try

    End Function
    Public Function GetCashierList(ByVal pBranchCode As Integer) As DataTable
        Dim rsList As New DataTable
        Try
            rsList = objDB.GetCashierList(pBranchCode)
            GetCashierList = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierList", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Works on its own freshly read table, so rsMain and the loaded properties stay as they were.
    ''' Returns False when the terminal does not exist.
    ''' </summary>
    Public Function SetForcibleLogOut(ByVal Code As Integer) As Boolean
        Dim rsTerm As New DataTable
        Try
            rsTerm = objDB.GetRecord(Code, Nothing, False)
            If rsTerm.Rows.Count > 0 Then
                rsTerm.Rows(0).Item("ForcibleLogOut") = 1
                SetForcibleLogOut = objDB.InsertUpdateRecord(rsTerm)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetForcibleLogOut", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Forwards the user, node and login flag to the data object and rethrows any failure wrapped.
    ''' </summary>
    Public Function UpdateUserForTerminal(ByVal pUserid As Integer, ByVal pNodeId As Short, ByVal pIsForLogin As Boolean) As Integer
        Try
            objDB.UpdateUserForTerminal(pUserid, pNodeId, pIsForLogin)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUserForTerminal", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Forwards to the data object. When not supplied, the MAC values go through as 0 and "".
    ''' </summary>
    Public Function UpdateBrCodeCurrinTerminal(ByVal TerminalNumber As Integer, ByVal pBranchCode As Integer, ByVal pCurrCode As String, Optional ByVal intMacAuto As Integer = 0, Optional ByVal strMACAddress As String = "") As Integer
        Try
            objDB.UpdateBrCodeCurrinTerminal(TerminalNumber, pBranchCode, pCurrCode, intMacAuto, strMACAddress)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBrCodeCurrinTerminal", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Standard dispose pattern: the real work runs in the private overload, and finalization is
    ''' suppressed afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposed As Boolean = False

    ''' <summary>
    ''' Every method that uses the objDB field depends on the data object created here.
    ''' </summary>
    Public Sub New()
        objDB = New dTerminals
    End Sub
    ''' <summary>
    ''' The disposed flag turns repeat calls into no-ops. The disposing argument is not consulted,
    ''' so both paths release the same objects.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            disposed = True
            objDB = Nothing
            If rsMain Is Nothing = False Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The caller sets this to the cashier number from before the edit. Only IsValid reads it.
    ''' </summary>
    Public Property OldCashierNo() As Integer
        Get
            Return Me.mvarOldCashierNo
        End Get
        Set(ByVal value As Integer)
            Me.mvarOldCashierNo = value
        End Set
    End Property

    Private mvarOldCashierNo As Integer
    Private mvarblnUpdateCashier As Boolean
    ''' <summary>
    ''' InsertUpdateRecord sets this back to False after each save.
    ''' </summary>
    Public Property blnUpdateCashier() As Boolean
        Get
            Return Me.mvarblnUpdateCashier
        End Get
        Set(ByVal value As Boolean)
            Me.mvarblnUpdateCashier = value
        End Set
    End Property

    ''' <summary>
    ''' An empty value is saved as DBNull, and a null column loads back as "".
    ''' </summary>
    Private mvarCurrencyCode As String
    Public Property CurrencyCode() As String
        Get
            Return Me.mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            Me.mvarCurrencyCode = value
        End Set
    End Property
    ''' <summary>
    ''' Saved as is; a null column loads as 0.
    ''' </summary>
    Private mvarOtherCurrencyAcAccess As Short
    Public Property OtherCurrencyAcAccess() As Short
        Get
            Return Me.mvarOtherCurrencyAcAccess
        End Get
        Set(ByVal value As Short)
            Me.mvarOtherCurrencyAcAccess = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the Byte field declared with ComputerName, so values stay within 0 to 255.
    ''' </summary>
    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Byte)
            Me.mvarStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Saved as is. RecordChanges compares it with the loaded column.
    ''' </summary>
    Public Property ComputerName() As String
        Get
            Return Me.mvarComputerName
        End Get
        Set(ByVal value As String)
            Me.mvarComputerName = value
        End Set
    End Property

    ''' <summary>
    ''' The ten USERCODE slots behave the same way: each is loaded with null becoming 0, saved as
    ''' is, and tracked by RecordChanges.
    ''' </summary>
    Public Property USERCODE1() As Integer
        Get
            USERCODE1 = mvarUSERCODE1
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE1 = Value
        End Set
    End Property
    Public Property USERCODE2() As Integer
        Get
            USERCODE2 = mvarUSERCODE2
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE2 = Value
        End Set
    End Property
    Public Property USERCODE3() As Integer
        Get
            USERCODE3 = mvarUSERCODE3
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE3 = Value
        End Set
    End Property
    Public Property USERCODE4() As Integer
        Get
            USERCODE4 = mvarUSERCODE4
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE4 = Value
        End Set
    End Property
    Public Property USERCODE5() As Integer
        Get
            USERCODE5 = mvarUSERCODE5
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE5 = Value
        End Set
    End Property
    Public Property USERCODE6() As Integer
        Get
            USERCODE6 = mvarUSERCODE6
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE6 = Value
        End Set
    End Property
    Public Property USERCODE7() As Integer
        Get
            USERCODE7 = mvarUSERCODE7
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE7 = Value
        End Set
    End Property
    Public Property USERCODE8() As Integer
        Get
            USERCODE8 = mvarUSERCODE8
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE8 = Value
        End Set
    End Property
    Public Property USERCODE9() As Integer
        Get
            USERCODE9 = mvarUSERCODE9
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE9 = Value
        End Set
    End Property
    Public Property USERCODE10() As Integer
        Get
            USERCODE10 = mvarUSERCODE10
        End Get
        Set(ByVal Value As Integer)
            mvarUSERCODE10 = Value
        End Set
    End Property

    ''' <summary>
    ''' Reloads the terminal into rsMain, which overwrites any unsaved property changes. It then
    ''' sets Authorised and the CORR stamps on row 0, marks the history batch, and saves. Returns
    ''' False when the terminal is not found or the write reports failure.
    ''' </summary>
    Public Function Pass(ByVal iBatchID As Integer, ByVal intTerminalNumber As Integer, ByVal AuthOption As AuthoIDEnum, ByVal iSpr As Integer, ByVal pBranchCode As Integer, ByVal iAuthoNode As Integer) As Boolean
        Dim objDB As dTerminals
        Dim objCH As dChangeHistory

        Pass = False
        Try
            ' This local dTerminals hides the objDB field, which this method never touches.
            objDB = New dTerminals
            objCH = New dChangeHistory
            If GetRecord(intTerminalNumber) Then
                ' Values are written straight into row 0, so the properties keep what GetRecord
                ' loaded and do not show these stamps.
                rsMain.Rows(0).Item("Authorised") = 1
                rsMain.Rows(0).Item("CORRSPR") = iSpr
                rsMain.Rows(0).Item("CORRAUTHOTIME") = Now
                rsMain.Rows(0).Item("CORRAUTHONODE") = iAuthoNode
                ' Passes False as the fifth argument; Reject passes True. The history is marked
                ' before the terminal row is written.
                objCH.MarkhistoryAutho(iBatchID, BranchCode, iSpr, iAuthoNode, False, Nothing, Nothing, Nothing, "")
                If objDB.InsertUpdateRecord(rsMain) Then
                    Pass = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            objDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies the same stamps as Pass, then copies the old values recorded in the batch back into
    ''' row 0, so the save writes the reverted row together with the new stamps.
    ''' </summary>
    Public Function Reject(ByVal iBatchID As Integer, ByVal intTerminalNumber As Integer, ByVal AuthOption As AuthoIDEnum, ByVal iSpr As Integer, ByVal pBranchCode As Integer, ByVal iAuthoNode As Integer) As Boolean
        Dim objDB As dTerminals
        Dim objCH As dChangeHistory

        Reject = False
        Try
            objDB = New dTerminals
            objCH = New dChangeHistory
            If GetRecord(intTerminalNumber) Then
                rsMain.Rows(0).Item("Authorised") = 1
                rsMain.Rows(0).Item("CORRSPR") = iSpr
                rsMain.Rows(0).Item("CORRAUTHOTIME") = Now
                rsMain.Rows(0).Item("CORRAUTHONODE") = iAuthoNode
                ' ReverseOldTerminalsValues either returns True or throws, so the history is
                ' always marked when this line completes.
                If ReverseOldTerminalsValues(iBatchID, BranchCode, intTerminalNumber, iSpr) Then
                    objCH.MarkhistoryAutho(iBatchID, BranchCode, iSpr, iAuthoNode, True, Nothing, Nothing, Nothing, "")
                End If
                If objDB.InsertUpdateRecord(rsMain) Then
                    Reject = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
            objDB = Nothing
            objCH = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the Terminals history rows for this batch, branch and terminal, and copies each
    ''' OldValue into the rsMain column named by that row's FieldName. Requires row 0 to be loaded
    ''' already. For example, a row with FieldName CashierNumber and OldValue 3 sets CashierNumber
    ''' back to 3.
    ''' </summary>
    Private Function ReverseOldTerminalsValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pTerminalNumber As Integer, ByVal pSpr As Integer, Optional ByVal pBatchId As String = "") As Boolean
        Dim objDB As dChangeHistory
        Dim intTableCode As Short
        Dim rsOldValues As DataTable

        Try
            ReverseOldTerminalsValues = True
            objDB = New dChangeHistory
            ' The table code is looked up by the same "Terminals" name that RecordChanges passes
            ' when it writes the entries.
            intTableCode = objDB.GetTableCode("Terminals")
            rsOldValues = objDB.GetListByBatchIdForReversal(pBatchNo, pBranchId, Nothing, Nothing, pTerminalNumber, intTableCode, pBatchId)
            With rsOldValues
                If .Rows.Count > 0 Then
                    For intCounter As Short = 0 To .Rows.Count - 1
                        ' Skips the key column whatever its case, so a reversal never changes
                        ' which terminal the row belongs to.
                        If .Rows(intCounter).Item("FieldName").ToString.ToUpper = "CODE" Then
                            Continue For
                        End If
                        If .Rows(intCounter).Item("FieldName").ToString.Length > 0 Then
                            ' Empty field names, and names that are not columns of rsMain, are
                            ' skipped rather than raising an error.
                            If rsMain.Columns.Contains(.Rows(intCounter).Item("FieldName")) Then
                                rsMain.Rows(0).Item(.Rows(intCounter).Item("FieldName")) = .Rows(intCounter).Item("OldValue")
                            End If
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldTerminalsValues", g_modName)
        Finally
            objDB = Nothing
            rsOldValues = Nothing
        End Try
    End Function

End Class
