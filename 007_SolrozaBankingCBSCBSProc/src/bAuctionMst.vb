' Keeps one auction master record in memory as properties, loads it from and saves it through the
' dAuctionMst data class, and runs the authorisation steps on it. GetRecord fills rsMain and
' copies its first row into the properties through FillProperties. InsertUpdateRecord copies the
' properties back through FillRs and hands the table to the data class, so a record must be
' loaded, or an insert requested, before it is saved. Pass and Reject handle general
' authorisation, with a separate correction path when IsAuthorised is 2, while PassForBidSelection
' and RejectForBidSelection handle the bid-selection step. Failures come back either as False with
' a "|"-terminated message in strError or as an exception rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bAuctionMst
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed, together with the method name, to LANVOVEXError whenever an exception is
    ''' rethrown.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bAuctionMst"
    ''' <summary>
    ''' Table returned by the data class. Only its first row is read by FillProperties and written
    ''' by FillRs, and it stays Nothing until GetRecord or InsertUpdateRecord loads it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; on insert, InsertUpdateRecord first points it at the row it
    ''' adds.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Set by Pass, Reject and the bid-selection methods when they return False without an
    ''' exception; each message ends with "|".
    ''' </summary>
    Public strError As String
    ''' <summary>
    ''' FillProperties loads the correction fields straight into these backing fields. Pass and
    ''' Reject set CorrSpr, and Pass compares it with CorrOpr.
    ''' </summary>
    Private mvarCorrDate As Object
    Private mvarCorrOpr As Integer
    Private mvarCorrSpr As Integer
    Private mvarCorrNode As Integer
    Private mvarAuctionNumber As Integer
    Private mvarAuctionDate As Object
    Private mvarEntryDate As Object
    Private mvarAuctionAmount As Double
    Private mvarCurrencyFrom As String
    Private mvarCurrencyTo As String
    Private mvarAuctionType As Short
    Private mvarSettlementDate As Object
    Private mvarCutOffRate As Double
    Private mvarRemarks As String
    Private mvarSupervisor As Integer
    Private mvarOperator As Integer
    Private mvarIsAuthorised As Byte
    Private mvarStatus As Byte

    Private mvarBranchCode As Integer
    ''' <summary>
    ''' PassForBidSelection compares these two and stops when they match; FillRs stores values of
    ''' zero or less as DBNull.
    ''' </summary>
    Private mvarBidSelectionOpr As Integer
    Private mvarBidSelectionSpr As Integer
    Public ErrorStr As String
    ''' <summary>
    ''' The Old fields hold the stored values from before a correction. InsertUpdateRecord fills
    ''' them when IsAuthorised is 2, Reject copies them back into the live fields, and both Pass and
    ''' Reject clear them.
    ''' </summary>
    Private mvarOldAuctionDate As Object
    Private mvarOldAuctionAmount As Double
    Private mvarOldCurrencyFrom As String
    Private mvarOldCurrencyTo As String
    Private mvarOldAuctionType As Short
    Private mvarOldRemarks As String

    Public Property AuctionNumber() As Integer
        Get
            AuctionNumber = mvarAuctionNumber
        End Get
        Set(ByVal Value As Integer)
            mvarAuctionNumber = Value
        End Set
    End Property

    Public Property AuctionDate() As Object
        Get
            AuctionDate = mvarAuctionDate
        End Get
        Set(ByVal Value As Object)
            mvarAuctionDate = Value
        End Set
    End Property
    Public Property OldAuctionDate() As Object
        Get
            OldAuctionDate = mvarOldAuctionDate
        End Get
        Set(ByVal Value As Object)
            mvarOldAuctionDate = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property AuctionAmount() As Double
        Get
            AuctionAmount = mvarAuctionAmount
        End Get
        Set(ByVal Value As Double)
            mvarAuctionAmount = Value
        End Set
    End Property
    Public Property OldAuctionAmount() As Double
        Get
            OldAuctionAmount = mvarOldAuctionAmount
        End Get
        Set(ByVal Value As Double)
            mvarOldAuctionAmount = Value
        End Set
    End Property
    Public Property CurrencyFrom() As String
        Get
            CurrencyFrom = mvarCurrencyFrom
        End Get
        Set(ByVal Value As String)
            mvarCurrencyFrom = Value
        End Set
    End Property

    Public Property OldCurrencyFrom() As String
        Get
            OldCurrencyFrom = mvarOldCurrencyFrom
        End Get
        Set(ByVal Value As String)
            mvarOldCurrencyFrom = Value
        End Set
    End Property
    Public Property CurrencyTo() As String
        Get
            CurrencyTo = mvarCurrencyTo
        End Get
        Set(ByVal Value As String)
            mvarCurrencyTo = Value
        End Set
    End Property

    Public Property OldCurrencyTo() As String
        Get
            OldCurrencyTo = mvarOldCurrencyTo
        End Get
        Set(ByVal Value As String)
            mvarOldCurrencyTo = Value
        End Set
    End Property
    Public Property AuctionType() As Short
        Get
            AuctionType = mvarAuctionType
        End Get
        Set(ByVal Value As Short)
            mvarAuctionType = Value
        End Set
    End Property

    Public Property OldAuctionType() As Short
        Get
            OldAuctionType = mvarOldAuctionType
        End Get
        Set(ByVal Value As Short)
            mvarOldAuctionType = Value
        End Set
    End Property
    Public Property SettlementDate() As Object
        Get
            SettlementDate = mvarSettlementDate
        End Get
        Set(ByVal Value As Object)
            mvarSettlementDate = Value
        End Set
    End Property

    Public Property CutOffRate() As Double
        Get
            CutOffRate = mvarCutOffRate
        End Get
        Set(ByVal Value As Double)
            mvarCutOffRate = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property OldRemarks() As String
        Get
            OldRemarks = mvarOldRemarks
        End Get
        Set(ByVal Value As String)
            mvarOldRemarks = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarOperator and mapped to the "Operator" column; Pass compares it with the
    ''' authorising supervisor.
    ''' </summary>
    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Mapped to the "Authorised" column; the value 2 selects the correction branches in
    ''' InsertUpdateRecord, Pass and Reject, and every approval or rejection sets it to 1.
    ''' </summary>
    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthorised = Value
        End Set
    End Property

    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property BidSelectionOpr() As Integer
        Get
            BidSelectionOpr = mvarBidSelectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarBidSelectionOpr = Value
        End Set
    End Property

    Public Property BidSelectionSpr() As Integer
        Get
            BidSelectionSpr = mvarBidSelectionSpr
        End Get
        Set(ByVal Value As Integer)
            mvarBidSelectionSpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded through GetDateFromDB and saved through GetDateForDB, unlike the other dates, which
    ''' load through IIf.
    ''' </summary>
    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal Value As Object)
            mvarCorrDate = Value
        End Set
    End Property

    Public Property CorrOpr() As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrOpr = Value
        End Set
    End Property

    Public Property CorrSpr() As Integer
        Get
            CorrSpr = mvarCorrSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrSpr = Value
        End Set
    End Property

    Public Property CorrNode() As Integer
        Get
            CorrNode = mvarCorrNode
        End Get
        Set(ByVal Value As Integer)
            mvarCorrNode = Value
        End Set
    End Property

    'Private turns the record into properties of the class
    Private Sub FillProperties()
        ' Copies the first row of rsMain into the properties, so the table must have rows, which
        ' GetRecord checks first. Null columns become 0 for numbers and "" for strings, while
        ' AuctionDate, EntryDate, SettlementDate and OldAuctionDate keep DBNull.Value. IIf
        ' evaluates both branches, and with Option Strict Off each result is converted to the
        ' property's type on assignment.
        With rsMain
            Me.AuctionNumber = IIf(IsDBNull(.Rows(0).Item("AuctionNumber")), DBNull.Value, .Rows(0).Item("AuctionNumber"))
            Me.AuctionDate = IIf(IsDBNull(.Rows(0).Item("AuctionDate")), DBNull.Value, .Rows(0).Item("AuctionDate"))
            Me.EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
            Me.AuctionAmount = IIf(IsDBNull(.Rows(0).Item("AuctionAmount")), 0, .Rows(0).Item("AuctionAmount"))
            Me.CurrencyFrom = IIf(IsDBNull(.Rows(0).Item("CurrencyFrom")), "", .Rows(0).Item("CurrencyFrom"))
            Me.CurrencyTo = IIf(IsDBNull(.Rows(0).Item("CurrencyTo")), "", .Rows(0).Item("CurrencyTo"))
            Me.AuctionType = IIf(IsDBNull(.Rows(0).Item("AuctionType")), 0, .Rows(0).Item("AuctionType"))
            Me.SettlementDate = IIf(IsDBNull(.Rows(0).Item("SettlementDate")), DBNull.Value, .Rows(0).Item("SettlementDate"))
            Me.CutOffRate = IIf(IsDBNull(.Rows(0).Item("CutOffRate")), 0, .Rows(0).Item("CutOffRate"))
            Me.Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
            Me.Operator1 = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Me.Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            Me.IsAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            Me.BidSelectionOpr = IIf(IsDBNull(.Rows(0).Item("BidSelectionOpr")), 0, .Rows(0).Item("BidSelectionOpr"))
            Me.BidSelectionSpr = IIf(IsDBNull(.Rows(0).Item("BidSelectionSpr")), 0, .Rows(0).Item("BidSelectionSpr"))

            ' CorrDate goes through GetDateFromDB, and the three correction numbers are written to
            ' their backing fields, bypassing the property setters.
            mvarCorrDate = GetDateFromDB(.Rows(0).Item("CorrDate"))
            mvarCorrOpr = IIf(IsDBNull(.Rows(0).Item("CorrOpr")), 0, .Rows(0).Item("CorrOpr"))
            mvarCorrSpr = IIf(IsDBNull(.Rows(0).Item("CorrSpr")), 0, .Rows(0).Item("CorrSpr"))
            mvarCorrNode = IIf(IsDBNull(.Rows(0).Item("CorrNode")), 0, .Rows(0).Item("CorrNode"))
            ' The Old columns load into the Old properties, so a later Reject of a correction can
            ' restore them.
            Me.OldAuctionDate = IIf(IsDBNull(.Rows(0).Item("OldAuctionDate")), DBNull.Value, .Rows(0).Item("OldAuctionDate"))
            Me.OldAuctionAmount = IIf(IsDBNull(.Rows(0).Item("OldAuctionAmount")), 0, .Rows(0).Item("OldAuctionAmount"))
            Me.OldCurrencyFrom = IIf(IsDBNull(.Rows(0).Item("OldCurrencyFrom")), "", .Rows(0).Item("OldCurrencyFrom"))
            Me.OldCurrencyTo = IIf(IsDBNull(.Rows(0).Item("OldCurrencyTo")), "", .Rows(0).Item("OldCurrencyTo"))
            Me.OldAuctionType = IIf(IsDBNull(.Rows(0).Item("OldAuctionType")), 0, .Rows(0).Item("OldAuctionType"))
            Me.OldRemarks = IIf(IsDBNull(.Rows(0).Item("OldRemarks")), "", .Rows(0).Item("OldRemarks"))
        End With
    End Sub

    'Private fills the record from the class properties
    Private Sub FillRs()
        ' Writes the properties into the first row of rsMain, the reverse of FillProperties.
        ' AuctionNumber is not written here, so it keeps the loaded value or the one
        ' InsertUpdateRecord set on insert. Empty strings and user numbers of zero or less are
        ' stored as DBNull; for example, an Operator1 of 0 writes DBNull while 15 writes 15.
        Try
            dr = rsMain.Rows(0)
            ' Dates go through GetDateForDB rather than being assigned as they stand.
            dr.Item("AuctionDate") = GetDateForDB(mvarAuctionDate)
            dr.Item("EntryDate") = GetDateForDB(mvarEntryDate)
            ' AuctionAmount and CutOffRate are written even when 0, unlike OldAuctionAmount below,
            ' which becomes DBNull at zero or less.
            dr.Item("AuctionAmount") = mvarAuctionAmount
            dr.Item("CurrencyFrom") = IIf(mvarCurrencyFrom = "", DBNull.Value, mvarCurrencyFrom)
            dr.Item("CurrencyTo") = IIf(mvarCurrencyTo = "", DBNull.Value, mvarCurrencyTo)
            dr.Item("AuctionType") = mvarAuctionType
            dr.Item("SettlementDate") = GetDateForDB(mvarSettlementDate)
            dr.Item("CutOffRate") = mvarCutOffRate
            dr.Item("Remarks") = IIf(mvarRemarks = "", DBNull.Value, mvarRemarks)
            dr.Item("Operator") = IIf(mvarOperator <= 0, DBNull.Value, mvarOperator)
            dr.Item("Supervisor") = IIf(mvarSupervisor <= 0, DBNull.Value, mvarSupervisor)
            dr.Item("Authorised") = mvarIsAuthorised
            dr.Item("Status") = mvarStatus
            dr.Item("BranchCode") = Me.BranchCode
            dr.Item("BidSelectionOpr") = IIf(mvarBidSelectionOpr <= 0, DBNull.Value, mvarBidSelectionOpr)
            dr.Item("BidSelectionSpr") = IIf(mvarBidSelectionSpr <= 0, DBNull.Value, mvarBidSelectionSpr)

            dr.Item("CorrDate") = GetDateForDB(mvarCorrDate)
            dr.Item("CorrOpr") = IIf(mvarCorrOpr <= 0, DBNull.Value, mvarCorrOpr)
            dr.Item("CorrSpr") = IIf(mvarCorrSpr <= 0, DBNull.Value, mvarCorrSpr)
            dr.Item("CorrNode") = IIf(mvarCorrNode <= 0, DBNull.Value, mvarCorrNode)
            dr.Item("OldAuctionDate") = GetDateForDB(mvarOldAuctionDate)
            dr.Item("OldAuctionAmount") = IIf(mvarOldAuctionAmount <= 0, DBNull.Value, mvarOldAuctionAmount)
            ' Appending "" turns a Nothing string into "" before Trim, and the trim means a value
            ' of only spaces, such as "  ", is also stored as DBNull.
            dr.Item("OldCurrencyFrom") = IIf((mvarOldCurrencyFrom & "").Trim = "", DBNull.Value, mvarOldCurrencyFrom)
            dr.Item("OldCurrencyTo") = IIf((mvarOldCurrencyTo & "").Trim = "", DBNull.Value, mvarOldCurrencyTo)
            ' Pass and Reject set OldAuctionType and OldAuctionAmount to Nothing, which becomes 0
            ' in these numeric fields, so these checks clear the stored columns to DBNull.
            dr.Item("OldAuctionType") = IIf(mvarOldAuctionType <= 0, DBNull.Value, mvarOldAuctionType)
            dr.Item("OldRemarks") = IIf((mvarOldRemarks & "").Trim = "", DBNull.Value, mvarOldRemarks)
        Catch ex As Exception
            ' Any failure while writing the row is rethrown through LANVOVEXError, tagged with
            ' this method's name.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one auction by number and branch through the data class. Returns True only when at
    ''' least one row came back; otherwise the result stays False and the properties keep whatever
    ''' values they had.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            rsMain = lAuctionMst.GetRecord(pCode, pBranchCode)
            lAuctionMst = Nothing
            ' Under Option Strict Off the row count converts to Boolean, so any nonzero count runs
            ' FillProperties.
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data class and returns its success flag. A new row
    ''' is added when nothing has been loaded yet or an insert is requested. UpdateMode is ByRef but
    ''' is only read.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Dim success As Boolean
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst

            ' Or evaluates both sides. An Update request on an instance that never loaded a record
            ' still takes the insert path.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain with code 0 and branch 0 to get a table to add the new row to.
                ' When that lookup returns no rows, FillProperties does not run, so the values the
                ' caller set survive for FillRs.
                GetRecord(0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' Only the insert path assigns AuctionNumber, taking the next number from
                ' GetAutoNo.
                dr.Item("AuctionNumber") = GetAutoNo()
            End If
            ' For a correction, the stored record is read into a separate instance so this
            ' instance's rsMain and properties stay untouched, and the stored live values become
            ' the Old values. Pass and Reject set IsAuthorised to 1 before calling here, so they
            ' skip this snapshot and keep the Old values they have set.
            If Me.IsAuthorised = 2 Then
                Dim tauct As New bAuctionMst
                tauct = New bAuctionMst
                If tauct.GetRecord(Me.AuctionNumber, Me.BranchCode) Then
                    Me.OldAuctionAmount = tauct.AuctionAmount
                    Me.OldAuctionDate = tauct.AuctionDate
                    Me.OldAuctionType = tauct.AuctionType
                    Me.OldCurrencyFrom = tauct.CurrencyFrom
                    Me.OldCurrencyTo = tauct.CurrencyTo
                    Me.OldRemarks = tauct.Remarks
                End If
                tauct = Nothing
            End If
            ' FillRs must run after the snapshot above so the Old values reach the row handed to
            ' the data class.
            FillRs()
            success = lAuctionMst.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = success
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks the data class for the next auction number; InsertUpdateRecord calls it when adding a
    ''' row.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim rsCustRel As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            rsCustRel = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetAutoNo = rsCustRel.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
        Finally
            rsCustRel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch to the data class and returns its table unchanged. The listing methods
    ''' below follow the same pattern, each rethrowing exceptions through LANVOVEXError under its
    ''' own name.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer) As DataTable
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetList = lAuctionMst.GetList(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This overload filters by branch only; the next one also passes an auction date.
    ''' </summary>
    Public Function GetListForBidEntry(ByVal pBranchCode As Integer) As DataTable
        GetListForBidEntry = Nothing
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetListForBidEntry = lAuctionMst.GetListForBidEntry(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBidEntry", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above, with the auction date also passed to the data class.
    ''' </summary>
    Public Function GetListForBidEntry(ByVal pBranchCode As Integer, ByVal AuctionDate As DateTime) As DataTable
        GetListForBidEntry = Nothing
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetListForBidEntry = lAuctionMst.GetListForBidEntry(pBranchCode, AuctionDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBidEntry", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pSpr defaults to 0 and is passed to the data class unchanged.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetUnAuthorisedList = lAuctionMst.GetUnAuthorisedList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetUnAuthorisedList, but calls the data class's bid-selection listing
    ''' instead.
    ''' </summary>
    Public Function GetUnAuthorisedListOfBidderSelection(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetUnAuthorisedListOfBidderSelection = lAuctionMst.GetUnAuthorisedListOfBidderSelection(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListOfBidderSelection", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises an auction as supervisor pSpr and returns True only when the save succeeds. A
    ''' missing record or a same-user conflict returns False with a message in strError. pSpr is
    ''' ByRef but is not changed.
    ''' </summary>
    Public Function Pass(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pBranchCode As Integer) As Boolean
        Try

            If Me.GetRecord(pCode, pBranchCode) Then
                ' A record with IsAuthorised 2 is checked against CorrOpr and has its Old values
                ' cleared; otherwise pSpr is checked against the entry operator. For example,
                ' CorrOpr 12 with pSpr 12 stops with an error before anything is saved, while pSpr
                ' 14 goes on.
                If Me.IsAuthorised = 2 Then
                    Me.CorrSpr = pSpr
                    If Me.CorrSpr = Me.CorrOpr Then
                        strError = "Correction Operator and Supervisor can not be same|"
                        Exit Function
                    End If
                    ' Nothing becomes 0 in the numeric Old fields, and FillRs then writes those
                    ' zeros and the empty strings as DBNull, clearing the stored snapshot.
                    Me.OldAuctionAmount = Nothing
                    Me.OldAuctionDate = Nothing
                    Me.OldAuctionType = Nothing
                    Me.OldCurrencyFrom = ""
                    Me.OldCurrencyTo = ""
                    Me.OldRemarks = ""
                Else
                    Me.Supervisor = pSpr
                    If Me.Supervisor = Me.Operator1 Then
                        strError = "Entry Operator and Authoriser can not be same|"
                        Exit Function
                    End If
                End If
                ' Setting IsAuthorised to 1 before the save also keeps InsertUpdateRecord from
                ' taking a fresh snapshot into the Old fields.
                Me.IsAuthorised = 1
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                    Pass = True
                Else
                    strError = "Error While Passing The Record|"
                End If

            Else
                strError = "Record Not Found|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Rejects an auction as supervisor pSpr; its failure messages come from the business resource
    ''' texts rather than literals.
    ''' </summary>
    Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pBranchCode As Integer) As Boolean
        Try
            If Me.GetRecord(pCode, pBranchCode) Then
                ' A correction is undone by copying the Old values back into the live fields and
                ' then clearing the Old values, so the saved row returns to its earlier values.
                ' Any other record is given Status 9, with pSpr recorded as Supervisor.
                If Me.IsAuthorised = 2 Then
                    Me.CorrSpr = pSpr
                    Me.AuctionAmount = Me.OldAuctionAmount
                    Me.AuctionDate = Me.OldAuctionDate
                    Me.AuctionType = Me.OldAuctionType
                    Me.CurrencyFrom = Me.OldCurrencyFrom
                    Me.CurrencyTo = Me.OldCurrencyTo
                    Me.Remarks = Me.OldRemarks

                    Me.OldAuctionAmount = Nothing
                    Me.OldAuctionDate = Nothing
                    Me.OldAuctionType = Nothing
                    Me.OldCurrencyFrom = ""
                    Me.OldCurrencyTo = ""
                    Me.OldRemarks = ""
                Else
                    Me.Supervisor = pSpr
                    Me.Status = 9
                End If
                ' As in Pass, IsAuthorised is set to 1 before the save so InsertUpdateRecord does
                ' not refill the Old fields from the stored corrected row.
                Me.IsAuthorised = 1
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                    Reject = True
                Else
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") & "|"
                End If
            Else
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Approves the bid selection of an auction. After the same-user check it sets IsAuthorised and
    ''' Status to 1, saves, and returns the result of InsertIntoTrnSelectedBids for this auction
    ''' number. A failed save returns False with a message.
    ''' </summary>
    Public Function PassForBidSelection(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pBranchCode As Integer) As Boolean
        Try
            If Me.GetRecord(pCode, pBranchCode) Then
                Me.BidSelectionSpr = pSpr
                ' Both numbers load as 0 when their columns are null, so a pSpr of 0 against a
                ' null BidSelectionOpr also counts as the same user.
                If Me.BidSelectionSpr = Me.BidSelectionOpr Then
                    strError = "Entry Operator and Authoriser can not be same|"
                    Exit Function
                End If
                Me.IsAuthorised = 1
                Me.Status = 1
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                    Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
                    lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst

                    ' InsertIntoTrnSelectedBids is called only after the record update has
                    ' succeeded.
                    PassForBidSelection = lAuctionMst.InsertIntoTrnSelectedBids(Me.AuctionNumber)
                    lAuctionMst = Nothing
                Else
                    strError = "Error While Passing The Record|"
                End If

            Else
                strError = "Record Not Found|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassForBidSelection", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Sends the bid selection back. It records pSpr, sets IsAuthorised to 1 and Status to 0,
    ''' clears SettlementDate and CutOffRate, saves, and then calls RejectSelectedBids.
    ''' </summary>
    Public Function RejectForBidSelection(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pBranchCode As Integer) As Boolean
        Try
            If Me.GetRecord(pCode, pBranchCode) Then
                Me.BidSelectionSpr = pSpr
                Me.IsAuthorised = 1
                Me.Status = 0
                ' SettlementDate becomes Nothing, which FillRs passes to GetDateForDB, and
                ' CutOffRate becomes 0 because Nothing converts to zero in a Double.
                Me.SettlementDate = Nothing
                Me.CutOffRate = Nothing
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                    Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
                    lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst

                    lAuctionMst.RejectSelectedBids(Me.AuctionNumber)
                    lAuctionMst = Nothing
                    ' The result is True once the save succeeds; no result from RejectSelectedBids
                    ' is checked here.
                    RejectForBidSelection = True
                Else
                    strError = "Error While Rejecting The Record|"
                End If

            Else
                strError = "Record Not Found|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectForBidSelection", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data class's edit-list table for the branch, with pSpr defaulting to 0 and
    ''' passed through.
    ''' </summary>
    Public Function GetListForEdit(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lAuctionMst As Solroza.Banking.CBS.CBSData.dAuctionMst
        Try
            lAuctionMst = New Solroza.Banking.CBS.CBSData.dAuctionMst
            GetListForEdit = lAuctionMst.GetListForEdit(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForEdit", g_modName)
        Finally
            lAuctionMst = Nothing
        End Try
    End Function

End Class
