' Holds one cheque-book indent transaction and saves it through the dChequeBookIndentTrn data
' object. It also raises a new indent when a branch's available stock of a given book kind is at
' or below its minimum. GetRecordByAuto loads a table into rsMain and copies its first row into
' the property fields. InsertUpdateRecord writes the fields back with FillRs, saves, and reloads
' them with FillProperties. CreateNewStockIndent sets the properties from stock figures and calls
' InsertUpdateRecord in Insert mode, so it replaces whatever record the instance held in rsMain.
' Failures are rethrown through LANVOVEXError with the method name and gModuleName.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bChequeBookIndentTrn
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookIndentTrn"

    Public ErrorStr As String

#Region "Property Variables"
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarPages As Short
    Private mvarChequeType As Short
    Private mvarMinStock As Integer
    Private mvarExistingStock As Integer
    Private mvarIndentedStock As Integer
    Private mvarIndentDate As Date
    Private mvarEntryTime As Date
    Private mvarFlagReceived As Short
    Private mvarReceiveDate As Date
    Private mvarReceiveTime As Date
    Private mvarStationaryType As Short
    Private mvarSchemeAlpha As String
    Private mvarSeries As String
    Private mvarIsManualEntry As Short
    Private mvarEntryOpr As Integer
    Private mvarEntryReason As String
#End Region

#Region "Properties"
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property

    Public Property ChequeType() As Short
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal Value As Short)
            mvarChequeType = Value
        End Set
    End Property

    Public Property MinStock() As Integer
        Get
            MinStock = mvarMinStock
        End Get
        Set(ByVal Value As Integer)
            mvarMinStock = Value
        End Set
    End Property

    Public Property ExistingStock() As Integer
        Get
            ExistingStock = mvarExistingStock
        End Get
        Set(ByVal Value As Integer)
            mvarExistingStock = Value
        End Set
    End Property

    Public Property IndentedStock() As Integer
        Get
            IndentedStock = mvarIndentedStock
        End Get
        Set(ByVal Value As Integer)
            mvarIndentedStock = Value
        End Set
    End Property

    Public Property IndentDate() As Date
        Get
            IndentDate = mvarIndentDate
        End Get
        Set(ByVal Value As Date)
            mvarIndentDate = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property FlagReceived() As Short
        Get
            FlagReceived = mvarFlagReceived
        End Get
        Set(ByVal Value As Short)
            mvarFlagReceived = Value
        End Set
    End Property

    Public Property ReceiveDate() As Date
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Date)
            mvarReceiveDate = Value
        End Set
    End Property

    Public Property ReceiveTime() As Date
        Get
            ReceiveTime = mvarReceiveTime
        End Get
        Set(ByVal Value As Date)
            mvarReceiveTime = Value
        End Set
    End Property

    Public Property StationaryType() As Short
        Get
            StationaryType = mvarStationaryType
        End Get
        Set(ByVal Value As Short)
            mvarStationaryType = Value
        End Set
    End Property

    Public Property SchemeAlpha() As String
        Get
            SchemeAlpha = mvarSchemeAlpha
        End Get
        Set(ByVal Value As String)
            mvarSchemeAlpha = Value
        End Set
    End Property

    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property IsManualEntry() As Short
        Get
            IsManualEntry = mvarIsManualEntry
        End Get
        Set(ByVal Value As Short)
            mvarIsManualEntry = Value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntryReason() As String
        Get
            EntryReason = mvarEntryReason
        End Get
        Set(ByVal Value As String)
            mvarEntryReason = Value
        End Set
    End Property

#End Region

#Region "Data Control"
    ''' <summary>
    ''' Working table shared by the load, save and fill methods; only Rows(0) is used, and in Update
    ''' mode it must still hold the row loaded by GetRecordByAuto.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Unlike the parameter class, every column here is checked for DBNull first: null numbers read
    ''' as 0, null text as "", and the four date columns go through GetDateFromDB. Only Rows(0) is
    ''' read, so the table must hold at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                mvarAuto = IIf(IsDBNull(.Rows(0)("Auto")), Nothing, .Rows(0)("Auto"))
                mvarBranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), Nothing, .Rows(0)("BranchCode"))
                mvarPages = IIf(IsDBNull(.Rows(0)("Pages")), Nothing, .Rows(0)("Pages"))
                mvarChequeType = IIf(IsDBNull(.Rows(0)("ChequeType")), Nothing, .Rows(0)("ChequeType"))
                mvarMinStock = IIf(IsDBNull(.Rows(0)("MinStock")), Nothing, .Rows(0)("MinStock"))
                mvarExistingStock = IIf(IsDBNull(.Rows(0)("ExistingStock")), Nothing, .Rows(0)("ExistingStock"))
                mvarIndentedStock = IIf(IsDBNull(.Rows(0)("IndentedStock")), Nothing, .Rows(0)("IndentedStock"))
                mvarIndentDate = GetDateFromDB(.Rows(0)("IndentDate"))
                mvarEntryTime = GetDateFromDB(.Rows(0)("EntryTime"))
                mvarFlagReceived = IIf(IsDBNull(.Rows(0)("FlagReceived")), Nothing, .Rows(0)("FlagReceived"))
                mvarReceiveDate = GetDateFromDB(.Rows(0)("ReceiveDate"))
                mvarReceiveTime = GetDateFromDB(.Rows(0)("ReceiveTime"))
                mvarStationaryType = IIf(IsDBNull(.Rows(0)("StationaryType")), Nothing, .Rows(0)("StationaryType"))
                mvarSchemeAlpha = IIf(IsDBNull(.Rows(0)("schemeAlpha")), "", .Rows(0)("schemeAlpha"))
                mvarSeries = IIf(IsDBNull(.Rows(0)("Series")), "", .Rows(0)("Series"))
                mvarIsManualEntry = IIf(IsDBNull(.Rows(0)("IsManualEntry")), Nothing, .Rows(0)("IsManualEntry"))
                mvarEntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), Nothing, .Rows(0)("EntryOpr"))
                mvarEntryReason = IIf(IsDBNull(.Rows(0)("EntryReason")), "", .Rows(0)("EntryReason"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields into Rows(0). Auto, BranchCode, Pages and StationaryType go in unchanged.
    ''' The other numeric fields store DBNull when 0, because an Integer or Short equals Nothing
    ''' only at 0. For example, FlagReceived = 0, as set by CreateNewStockIndent, is saved as DBNull
    ''' and read back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = mvarAuto
                .Rows(0)("BranchCode") = mvarBranchCode
                .Rows(0)("Pages") = mvarPages
                .Rows(0)("ChequeType") = IIf(mvarChequeType = Nothing, DBNull.Value, mvarChequeType)
                .Rows(0)("MinStock") = IIf(mvarMinStock = Nothing, DBNull.Value, mvarMinStock)
                .Rows(0)("ExistingStock") = IIf(mvarExistingStock = Nothing, DBNull.Value, mvarExistingStock)
                .Rows(0)("IndentedStock") = IIf(mvarIndentedStock = Nothing, DBNull.Value, mvarIndentedStock)
                ' All four dates go through GetDateForDB, the counterpart of GetDateFromDB in
                ' FillProperties. This includes ReceiveDate and ReceiveTime, which
                ' CreateNewStockIndent leaves as Nothing, that is Date.MinValue.
                .Rows(0)("IndentDate") = GetDateForDB(mvarIndentDate)
                .Rows(0)("EntryTime") = GetDateForDB(mvarEntryTime)
                .Rows(0)("FlagReceived") = IIf(mvarFlagReceived = Nothing, DBNull.Value, mvarFlagReceived)
                .Rows(0)("ReceiveDate") = GetDateForDB(mvarReceiveDate)
                .Rows(0)("ReceiveTime") = GetDateForDB(mvarReceiveTime)
                .Rows(0)("StationaryType") = mvarStationaryType
                ' A Nothing string compares equal to "" in VB, so an empty or unset SchemeAlpha,
                ' Series or EntryReason is stored as DBNull; unlike the parameter class, text is
                ' not trimmed here.
                .Rows(0)("schemeAlpha") = IIf(mvarSchemeAlpha = "", DBNull.Value, mvarSchemeAlpha)
                .Rows(0)("Series") = IIf(mvarSeries = "", DBNull.Value, mvarSeries)
                .Rows(0)("IsManualEntry") = IIf(mvarIsManualEntry = Nothing, DBNull.Value, mvarIsManualEntry)
                .Rows(0)("EntryOpr") = IIf(mvarEntryOpr = Nothing, DBNull.Value, mvarEntryOpr)
                .Rows(0)("EntryReason") = IIf(mvarEntryReason = "", DBNull.Value, mvarEntryReason)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region "DB Operations"
    ''' <summary>
    ''' Returns True only when at least one row comes back, filling the properties from the first.
    ''' On no match rsMain is left as the empty result while the properties keep their old values.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        Dim objData As dChequeBookIndentTrn

        Try
            Dim blnReturnValue As Boolean = False

            objData = New dChequeBookIndentTrn()
            rsMain = objData.GetRecordByAuto(pAutoNo)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                blnReturnValue = True
            End If

            Return blnReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As dChequeBookIndentTrn
        Dim blnReturnValue As Boolean

        Try
            objData = New dChequeBookIndentTrn()
            ' Insert mode, or no earlier load, rebuilds rsMain: GetRecordByAuto(-1) swaps in the
            ' data layer's table so NewRow carries its columns, then a blank row is added for the
            ' property values. In Update mode the row from the last GetRecordByAuto is overwritten
            ' in place.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable()
                GetRecordByAuto(-1)
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FillRs()

            blnReturnValue = objData.InsertUpdateRecord(rsMain)

            ' Refreshes the properties from the row after the save, so any value the data layer
            ' wrote back into rsMain shows in them.
            FillProperties()

            Return blnReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

#End Region

#Region "Business Operations"
    ''' <summary>
    ''' Returns True on every path that does not throw: an indent already exists, no stock data
    ''' comes back, stock is above minimum, or a record was inserted. So True does not mean a record
    ''' was created, and the InsertUpdateRecord result is not checked. pReceiptNo is used only in
    ''' the stock query.
    ''' </summary>
    Public Function CreateNewStockIndent(ByVal pBranchCode As Integer, ByVal pPages As Short, ByVal pChequeType As Short, ByVal pWorkingDate As Date, ByVal pStationaryType As enChqStationaryType, ByVal pSchemeAlpha As String, ByVal pSeries As String, ByVal pReceiptNo As Long, ByVal pOpr As Integer, ByVal pReason As String) As Boolean
        Try
            Dim objData As New dChequeBookIndentTrn()
            Dim rsTemp As DataTable

            ' An indent already on file for the same branch, pages, cheque type, stationery type,
            ' scheme alpha and series ends the call here, so repeated calls add no second indent
            ' for that combination.
            If objData.IsIndentAlreadyExists(pBranchCode, pPages, pChequeType, pStationaryType, pSchemeAlpha, pSeries) = True Then Return True

            ' Get stock data
            rsTemp = objData.GetDataToCreateIndent(pBranchCode, pPages, pChequeType, pStationaryType, pSchemeAlpha, pSeries, pReceiptNo)

            If Not rsTemp Is Nothing Then
                If rsTemp.Rows.Count > 0 Then
                    ' Val turns each figure into a number, and a missing one reads as 0. An indent
                    ' is raised only when Available is at or below MinStock. Available 12 with
                    ' MinStock 20 inserts a record with ExistingStock 12, MinStock 20 and
                    ' IndentedStock taken from IndentSize. Available 25 with MinStock 20 inserts
                    ' nothing.
                    If Val(rsTemp.Rows(0)("Available").ToString) <= Val(rsTemp.Rows(0)("MinStock").ToString) Then
                        Me.BranchCode = pBranchCode
                        Me.Pages = pPages
                        Me.ChequeType = pChequeType
                        Me.MinStock = Val(rsTemp.Rows(0)("MinStock").ToString)
                        Me.ExistingStock = Val(rsTemp.Rows(0)("Available").ToString)
                        Me.IndentedStock = Val(rsTemp.Rows(0)("IndentSize").ToString)
                        Me.IndentDate = pWorkingDate
                        Me.EntryTime = Now
                        Me.FlagReceived = 0
                        Me.ReceiveDate = Nothing
                        Me.ReceiveTime = Nothing
                        ' StationaryType, SchemeAlpha and Series come from the stock row, not from
                        ' the matching parameters. Auto and IsManualEntry are not set here, so
                        ' FillRs writes whatever this instance already held.
                        Me.StationaryType = Val(rsTemp.Rows(0)("StationaryType").ToString)
                        Me.SchemeAlpha = rsTemp.Rows(0)("SchemeAlpha").ToString
                        Me.Series = rsTemp.Rows(0)("Series").ToString
                        Me.EntryOpr = pOpr
                        Me.EntryReason = pReason

                        ' Insert mode makes InsertUpdateRecord rebuild rsMain, so a record loaded
                        ' earlier into this instance is not changed.
                        Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateNewStockIndent", gModuleName)
        End Try
    End Function

#End Region

End Class
