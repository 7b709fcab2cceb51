' Loads, saves and audits one bullion stock record, keyed by bullion type and value date, that
' holds a weight, rate, CuRate and amount for both the P and the C side. GetRecord and
' GetRecordForDayBegin fill rsMain through the dBullionStocks data object and copy its row 0 into
' the private fields behind the public properties. InsertUpdateRecord copies the fields back into
' row 0, passes the table to the data object, and then refreshes the fields from the saved row.
' RecordChanges logs each field that differs between row 0 and the current properties, all under
' one change-history batch. An update therefore needs a Get call first, so that rsMain holds the
' row as it was before the edit; every failure is rethrown through LANVOVEXError with this
' module's name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class bBullionStocks
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed as the module argument to every LANVOVEXError call, so a rethrown error names this
    ''' class as well as the failing method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBullionStocks"
    ''' <summary>
    ''' Row 0 plays three roles: it is the source for FillProperties, the target for FillRs, and the
    ''' before-edit snapshot that RecordChanges compares with. Refilling it from the properties
    ''' before RecordChanges runs would hide every change.
    ''' </summary>
    Private rsMain As DataTable
    'User defined error string to return
    Public ErrorStr As String
    ''' <summary>
    ''' Created once in the constructor and reached only through objData, so every call on an
    ''' instance shares the same data object.
    ''' </summary>
    Private __objData As CBSData.dBullionStocks

    Private mvarBullionType As Short
    ''' <summary>
    ''' Declared as Object rather than Date so that it can hold Nothing or DBNull.Value as well as a
    ''' date. RecordChanges relies on this when it turns a null date into DBNull.Value.
    ''' </summary>
    Private mvarValueDate As Object
    Private mvarPWeight As Decimal
    Private mvarPRate As Decimal
    Private mvarPCuRate As Decimal
    Private mvarPAmount As Decimal
    Private mvarCWeight As Decimal
    Private mvarCRate As Decimal
    Private mvarCCuRate As Decimal
    Private mvarCAmount As Decimal
    ''' <summary>
    ''' RecordChanges draws a fresh value on each call, so all field changes logged in one call
    ''' share one batch ID.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges on each field difference it logs. Nothing in this class sets it
    ''' back to False.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' These are set by the caller before saving and are passed to the change-history calls. A
    ''' CorrectedBranchCode of 0 is replaced with 9999 before it is used.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    Public Property BullionType() As Short
        Get
            BullionType = mvarBullionType
        End Get
        Set(ByVal Value As Short)
            mvarBullionType = Value
        End Set
    End Property

    Public Property ValueDate() As Object
        Get
            ValueDate = mvarValueDate
        End Get
        Set(ByVal Value As Object)
            mvarValueDate = Value
        End Set
    End Property

    Public Property PWeight() As Decimal
        Get
            PWeight = mvarPWeight
        End Get
        Set(ByVal Value As Decimal)
            mvarPWeight = Value
        End Set
    End Property

    Public Property PRate() As Decimal
        Get
            PRate = mvarPRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPRate = Value
        End Set
    End Property

    Public Property PCuRate() As Decimal
        Get
            PCuRate = mvarPCuRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPCuRate = Value
        End Set
    End Property

    Public Property PAmount() As Decimal
        Get
            PAmount = mvarPAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPAmount = Value
        End Set
    End Property

    Public Property CWeight() As Decimal
        Get
            CWeight = mvarCWeight
        End Get
        Set(ByVal Value As Decimal)
            mvarCWeight = Value
        End Set
    End Property

    Public Property CRate() As Decimal
        Get
            CRate = mvarCRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCRate = Value
        End Set
    End Property

    Public Property CCuRate() As Decimal
        Get
            CCuRate = mvarCCuRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCCuRate = Value
        End Set
    End Property

    Public Property CAmount() As Decimal
        Get
            Return mvarCAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' The read-only wrapper keeps the data object from being swapped after construction.
    ''' </summary>
    Private ReadOnly Property objData() As CBSData.dBullionStocks
        Get
            Return __objData
        End Get
    End Property

    ''' <summary>
    ''' Initializes the class
    ''' </summary>

    Public Sub New()
        MyBase.New()
        __objData = New CBSData.dBullionStocks
    End Sub

    ''' <summary>
    ''' Fill the properties using the first row of rsMain
    ''' </summary>

    Private Sub FillProperties()
        Try
            ' With no table or no rows this returns quietly, so the properties keep whatever
            ' values they held before.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Fill the properties using the parameter passed
    ''' </summary>
    ''' <param name="dr">DataRow object to fill the data from</param>

    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            ' Option Strict Off converts these implicitly. A DBNull in a numeric column raises
            ' InvalidCastException, which is rethrown through LANVOVEXError.
            mvarBullionType = dr("BullionType")
            ' The date column goes through GetDateFromDB, while the numeric columns are assigned
            ' directly and converted implicitly.
            mvarValueDate = GetDateFromDB(dr("ValueDate"))
            mvarPWeight = dr("PWeight")
            mvarPRate = dr("PRate")
            mvarPCuRate = dr("PCuRate")
            mvarPAmount = dr("PAmount")
            mvarCWeight = dr("CWeight")
            mvarCRate = dr("CRate")
            mvarCCuRate = dr("CCuRate")
            mvarCAmount = dr("CAmount")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Fill the rs using the first row of rsMain
    ''' </summary>

    Private Sub FillRs()
        Try
            ' An empty table writes nothing, and InsertUpdateRecord then passes the table to the
            ' data object unchanged.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the datarow using the value in the object variables
    ''' </summary>
    ''' <param name="dr">DataRow to fill the data in</param>

    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            ' The columns written here match the ones FillProperties reads, so a new column must
            ' be added in both places.
            dr("BullionType") = mvarBullionType
            dr("ValueDate") = GetDateForDB(mvarValueDate)
            dr("PWeight") = mvarPWeight
            dr("PRate") = mvarPRate
            dr("PCuRate") = mvarPCuRate
            dr("PAmount") = mvarPAmount
            dr("CWeight") = mvarCWeight
            dr("CRate") = mvarCRate
            dr("CCuRate") = mvarCCuRate
            dr("CAmount") = mvarCAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the record from the database and fills the object properties
    ''' </summary>
    ''' <param name="pBullionType">Primary key of the object</param>
    ''' <returns>Boolean value in the name of the function</returns>

    Public Function GetRecord(ByVal pBullionType As Short, ByVal pValueDate As Date) As Boolean
        ' Returns False and sets ErrorStr to Trn0551 when no row matches. The properties are then
        ' left as they were, and exceptions are rethrown through LANVOVEXError.
        GetRecord = False
        Try
            ' rsMain is replaced even when the lookup finds nothing, so after a failed lookup it
            ' holds the empty table or Nothing. A following Update would then fail in
            ' RecordChanges on Rows(0).
            rsMain = objData.GetRecord(pBullionType, pValueDate)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetRecord but passes only the bullion type to the data object's day-begin lookup.
    ''' It gives the same Trn0551 message and False result when no row comes back.
    ''' </summary>
    Public Function GetRecordForDayBegin(ByVal pBullionType As Short) As Boolean
        GetRecordForDayBegin = False
        Try
            rsMain = objData.GetRecordForDayBegin(pBullionType)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            GetRecordForDayBegin = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDayBegin", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Boolean from the data object's save. On Insert, a single history entry is added
    ''' afterwards; on Update, the per-field changes are logged before the row is overwritten.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            ' A new DataTable has no columns. On Insert, the GetRecord call below replaces it. On
            ' Update, RecordChanges would throw when it reads Rows(0).
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Nothing passed as a Date becomes the default date value. The lookup is relied on
                ' to give rsMain the table columns that FillRs writes; when no row matches, the
                ' properties stay as the caller set them and the Trn0551 left in ErrorStr is
                ' ignored here.
                GetRecord(0, Nothing)
                ' FillRs writes into row 0, and that is this new row whenever the lookup above
                ' returned no rows.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' This order matters because RecordChanges must read row 0 before FillRs overwrites
            ' it. Run afterwards, the stored and current values would be equal and nothing would
            ' be logged.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then RecordChanges()
            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reloading from row 0 after the save makes any values the data object wrote back into
            ' the row visible through the properties.
            FillProperties()

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' A branch code of 0 becomes 9999 here, just as it does in RecordChanges.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ' An insert is recorded as one entry rather than one per field. For BullionType 3,
                ' the description reads "New BullionType From Date3-" followed by the value date,
                ' because there is no space before the type.
                ADDChangeHistory(CorrectedBranchCode, "BullionStocks", "BullionType", CStr(BullionType), "New BullionType From Date" & CStr(BullionType) & "-" & ValueDate, BullionType, 0, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), BullionType, 0, ValueDate, Nothing, 0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    '''   Checks whether the record exists or not. Only passes the values of primary key
    '''   to dData.IsBullionStockExists
    ''' </summary>
    ''' <returns>Boolean</returns>

    Public Function IsBullionStockExists(ByVal pBullionType As Short) As Boolean
        IsBullionStockExists = False
        Try
            ' Only the bullion type is passed, so existence is checked without the value date; the
            ' result comes straight from the data object.
            IsBullionStockExists = objData.IsBullionStockExists(pBullionType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBullionStockExists", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This expects rsMain row 0 to still hold the stored values from a Get call, with the
    ''' properties already edited. Each differing field adds one AddChanges entry carrying the old
    ''' and new text, the branch working date and the shared batch ID.
    ''' </summary>
    Public Sub RecordChanges()
        Try
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            ' The branch's working date is fetched once per call and stored on every change entry
            ' logged in this call.
            Dim vTranDate As Object = FetchWorkingDate(CorrectedBranchCode)
            ' A batch number is taken before any comparison, so a call that finds no differences
            ' still uses one up.
            iBatchID = CInt(New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
            Dim oChange As New bChangeHistory
            ' Each test compares the value stored in row 0 before the edit with the current
            ' property. A table with no rows makes Rows(0) throw, and that error is rethrown
            ' through LANVOVEXError.
            If GetIntegerValue(rsMain.Rows(0).Item("BullionType")) <> BullionType Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "BullionType", CStr(GetIntegerValue(rsMain.Rows(0).Item("BullionType"))) _
                                    , "Old BullionType : " & CStr(GetIntegerValue(rsMain.Rows(0).Item("BullionType"))) _
                                    , CStr(BullionType) _
                                    , "New BullionType: " & CStr(BullionType) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If

            ' When both dates are present they are compared as dates. Otherwise the Else branch
            ' compares the raw values, so a change to or from null is still detected.
            If Not IsDateNull(rsMain.Rows(0).Item("ValueDate")) AndAlso Not IsDateNull(ValueDate) Then
                If CDate(rsMain.Rows(0).Item("ValueDate")) <> CDate(ValueDate) Then
                    bDataChanged = True
                    oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "ValueDate", CStr(rsMain.Rows(0).Item("ValueDate")) _
                                        , "Old ValueDate : " & rsMain.Rows(0).Item("ValueDate") _
                                        , CStr(ValueDate) _
                                        , "New ValueDate : " & ValueDate _
                                        , BullionType _
                                        , 0 _
                                        , vTranDate _
                                        , CorrectedOpr _
                                        , CorrectedOpr _
                                        , 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
                End If
            Else
                ' This normalising step changes the property itself. For example, with DBNull
                ' stored and ValueDate set to Nothing, ValueDate becomes DBNull.Value, Equals
                ' returns True and nothing is logged. With a date stored and ValueDate null,
                ' Equals returns False and the entry is logged with an empty new value.
                If IsDateNull(ValueDate) Then ValueDate = System.DBNull.Value
                If Not rsMain.Rows(0).Item("ValueDate").Equals(ValueDate) Then
                    bDataChanged = True
                    oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "ValueDate", If(IsDBNull(rsMain.Rows(0).Item("ValueDate")), String.Empty, CStr(rsMain.Rows(0).Item("ValueDate"))) _
                                        , "Old ValueDate : " & rsMain.Rows(0).Item("ValueDate") _
                                        , If(IsDBNull(ValueDate), String.Empty, CStr(ValueDate)) _
                                        , "New ValueDate : " & ValueDate _
                                        , BullionType _
                                        , 0 _
                                        , vTranDate _
                                        , CorrectedOpr _
                                        , CorrectedOpr _
                                        , 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
                End If
            End If
            ' Decimal equality ignores trailing zeros, so a stored 10.500 and a PWeight of 10.5
            ' count as equal and produce no entry. The same holds for each decimal field below.
            If GetDecimalValue(rsMain.Rows(0).Item("PWeight")) <> PWeight Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "PWeight", CStr(GetDecimalValue(rsMain.Rows(0).Item("PWeight"))) _
                                    , "Old PWeight : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("PWeight"))) _
                                    , CStr(PWeight) _
                                    , "New PWeight: " & CStr(PWeight) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("PRate")) <> PRate Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "PRate", CStr(GetDecimalValue(rsMain.Rows(0).Item("PRate"))) _
                                    , "Old PRate : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("PRate"))) _
                                    , CStr(PRate) _
                                    , "New PRate: " & CStr(PRate) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("PCuRate")) <> PCuRate Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "PCuRate", CStr(GetDecimalValue(rsMain.Rows(0).Item("PCuRate"))) _
                                    , "Old PCuRate : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("PCuRate"))) _
                                    , CStr(PCuRate) _
                                    , "New PCuRate: " & CStr(PCuRate) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("PAmount")) <> PAmount Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "PAmount", CStr(GetDecimalValue(rsMain.Rows(0).Item("PAmount"))) _
                                    , "Old PAmount : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("PAmount"))) _
                                    , CStr(PAmount) _
                                    , "New PAmount: " & CStr(PAmount) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("CWeight")) <> CWeight Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "CWeight", CStr(GetDecimalValue(rsMain.Rows(0).Item("CWeight"))) _
                                    , "Old CWeight : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("CWeight"))) _
                                    , CStr(CWeight) _
                                    , "New CWeight: " & CStr(CWeight) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("CRate")) <> CRate Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "CRate", CStr(GetDecimalValue(rsMain.Rows(0).Item("CRate"))) _
                                    , "Old CRate : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("CRate"))) _
                                    , CStr(CRate) _
                                    , "New CRate: " & CStr(CRate) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("CCuRate")) <> CCuRate Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "CCuRate", CStr(GetDecimalValue(rsMain.Rows(0).Item("CCuRate"))) _
                                    , "Old CCuRate : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("CCuRate"))) _
                                    , CStr(CCuRate) _
                                    , "New CCuRate: " & CStr(CCuRate) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr _
                                    , 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("CAmount")) <> CAmount Then
                bDataChanged = True
                oChange.AddChanges(CorrectedBranchCode, iBatchID, "BullionStocks", "CAmount", CStr(GetDecimalValue(rsMain.Rows(0).Item("CAmount"))) _
                                    , "Old CAmount : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("CAmount"))) _
                                    , CStr(CAmount) _
                                    , "New CAmount: " & CStr(CAmount) _
                                    , BullionType _
                                    , 0 _
                                    , vTranDate _
                                    , CorrectedOpr _
                                    , CorrectedOpr, 1, CShort(CorrectedNode), ValueDate, BullionType, 0, Nothing, Nothing)
            End If
        Catch ex As Exception
            ' An error in any comparison stops the rest. Entries already passed to oChange by that
            ' point are not undone here.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
