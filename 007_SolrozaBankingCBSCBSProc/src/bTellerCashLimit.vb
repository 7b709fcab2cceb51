' Loads, saves and audits one teller's cash limits (minimum, maximum, extra-approval limit and
' status), keyed by user code, by passing DataTables to and from the dTellerCashLimit data class.
' GetRecord fills rsMain and copies its first row into the properties. Callers then change the
' properties and call InsertUpdateRecord, which writes them back into row 0 and hands the table to
' the data layer. RecordChanges compares row 0 of rsMain with the current properties to log
' history, so it must run after GetRecord and before InsertUpdateRecord overwrites that row.
' Failures inside each method's Try block are rethrown through LANVOVEXError with the method name
' and gModuleName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTellerCashLimit
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTellerCashLimit"
    ''' <summary>
    ''' Working table from the data layer. Row 0 is the record that FillProperties reads, FillRs
    ''' writes and RecordChanges treats as the stored (old) values. It stays Nothing until GetRecord
    ''' or an insert assigns it.
    ''' </summary>
    Dim rsMain As DataTable
    Private mvarUserCode As Integer
    Private mvarMinTellerLimit As Decimal
    Private mvarMaxTellerLimit As Decimal
    Private mvarExtraApproveLimit As Decimal

    ''' <summary>
    ''' Held as Decimal while the Status property takes and returns Integer, so every get and set
    ''' converts implicitly.
    ''' </summary>
    Private mvarStatus As Decimal
    'local copy
    Private mvarWorkingDate As Object
    'local copy
    Private mvarOpr As Int32
    'local copy

    Public Property UserCode() As Integer
        Get
            UserCode = mvarUserCode
        End Get
        Set(ByVal Value As Integer)
            mvarUserCode = Value
        End Set
    End Property
    Public Property MinTellerLimit() As Decimal
        Get
            MinTellerLimit = mvarMinTellerLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMinTellerLimit = Value
        End Set
    End Property
    Public Property MaxTellerLimit() As Decimal
        Get
            MaxTellerLimit = mvarMaxTellerLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxTellerLimit = Value
        End Set
    End Property
    Public Property ExtraApproveLimit() As Decimal
        Get
            ExtraApproveLimit = mvarExtraApproveLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarExtraApproveLimit = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property WorkingDate() As Object
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Object)
            mvarWorkingDate = Value
        End Set
    End Property
    Public Property Opr() As Int32
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Int32)
            mvarOpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0. WorkingDate and Opr are not
    ''' touched. rsMain must hold at least one row, or the row indexer throws and the error is
    ''' rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                UserCode = IIf(IsDBNull(.Rows(0).Item("UserCode")), 0, .Rows(0).Item("UserCode"))
                MinTellerLimit = IIf(IsDBNull(.Rows(0).Item("MinTellerLimit")), 0, .Rows(0).Item("MinTellerLimit"))
                MaxTellerLimit = IIf(IsDBNull(.Rows(0).Item("MaxTellerLimit")), 0, .Rows(0).Item("MaxTellerLimit"))
                ExtraApproveLimit = IIf(IsDBNull(.Rows(0).Item("ExtraApproveLimit")), 0, .Rows(0).Item("ExtraApproveLimit"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    'Fill in the recordset
    Private Sub FillRs()
        Try

            With rsMain
                ' IIf(x = 0, 0, x) yields x either way, so each column gets the property value,
                ' and a zero property is written as 0 rather than DBNull.
                .Rows(0).Item("UserCode") = IIf(UserCode = 0, 0, UserCode)
                .Rows(0).Item("MinTellerLimit") = IIf(MinTellerLimit = 0, 0, MinTellerLimit)
                .Rows(0).Item("MaxTellerLimit") = IIf(MaxTellerLimit = 0, 0, MaxTellerLimit)
                .Rows(0).Item("ExtraApproveLimit") = IIf(ExtraApproveLimit = 0, 0, ExtraApproveLimit)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer gives back a non-empty table. rsMain is replaced by
    ''' whatever comes back even when the result is False, while the properties keep their previous
    ''' values. The dt argument is not read.
    ''' </summary>
    Public Function GetRecord(ByVal pUser As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim datDetails As New dTellerCashLimit

            datDetails = New dTellerCashLimit


            rsMain = datDetails.GetRecord(pUser)

            'if no record is found then return False
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    Call FillProperties()
                    GetRecord = True
                End If
            End If
            datDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim datDetails As New dTellerCashLimit
        Try
            datDetails = New dTellerCashLimit
            If UpdateMode = DataUpdateEnum.Insert And rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Replaces rsMain with the data layer's result for user 0 to obtain the table's
                ' columns. The row appended next is row 0, the one FillRs fills, only when that
                ' result has no rows. A Nothing result makes NewRow throw.
                Call GetRecord(0)
                Dim dRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dRow)
            End If

            ' For an update, rsMain must already hold the row from an earlier GetRecord. Otherwise
            ' FillRs fails and the error is rethrown through LANVOVEXError.
            Call FillRs()

            InsertUpdateRecord = datDetails.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so they show whatever the data
            ' layer left in rsMain.
            Call FillProperties()
            datDetails = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim dt As New DataTable
        Dim daTell As dTellerCashLimit
        Try
            daTell = New dTellerCashLimit()
            dt = daTell.GetList()
            ' Return captures the table reference before Finally runs, so clearing dt there does
            ' not take the table away from the caller.
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            daTell = Nothing
        End Try
    End Function
    Public Function GetAuthorisedList() As DataTable
        Dim dt As New DataTable
        Dim daTell As dTellerCashLimit
        Try
            daTell = New dTellerCashLimit()
            dt = daTell.GetAuthorisedList()
            ' As in GetList, the returned reference is fixed before Finally sets dt to Nothing.
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            daTell = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pWorkingDate and pOpr are passed to every history entry; the WorkingDate and Opr properties
    ''' are not used here.
    ''' </summary>
    Public Function RecordChanges(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum, ByVal pWorkingDate As Object,
     ByVal pOpr As Int32) As Boolean
        Dim oldDate As Object
        Dim nextNumber As Integer
        Dim changeHist As New bChangeHistory
        Dim bRN As bRunningNumbers
        Dim usrRcd As New bUsers
        Try
            RecordChanges = False

            ' A new record has no prior values, so nothing is logged and the call reports success.
            If UpdateMode = DataUpdateEnum.Insert Then
                RecordChanges = True
                Exit Function
            End If

            Call usrRcd.GetRecord(UserCode)

            oldDate = pWorkingDate


            If changeHist Is Nothing Then
                changeHist = New bChangeHistory
            End If

            bRN = New bRunningNumbers()
            ' One batch number is drawn and shared by all four AddChanges calls below, so the
            ' field changes of this save are grouped together.
            nextNumber = bRN.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                ' Each entry pairs the stored value from row 0, with DBNull shown as an empty
                ' string, against the current property value. Status is not logged.
                changeHist.AddChanges(0, nextNumber, "TellerCashLimit", "UserCode", IIf(IsDBNull(.Rows(0).Item("UserCode")), "", .Rows(0).Item("UserCode")),
                    "Old Residence UserCode:" & IIf(IsDBNull(.Rows(0).Item("UserCode")), "", .Rows(0).Item("UserCode")),
                    CStr(UserCode), "New UserCode:" & UserCode, UserCode, 0, oldDate, pOpr, pOpr, 0, 0,
                    DBNull.Value, UserCode, 0, 0, Nothing)

                ' For example, if row 0 holds MinTellerLimit 500 and the property holds 1000, the
                ' old value is "500", the description is "Old Residence MinTellerLimit:500", the
                ' new text is "1000", and the numeric value is 1000.
                changeHist.AddChanges(0, nextNumber, "TellerCashLimit", "MinTellerLimit", IIf(IsDBNull(.Rows(0).Item("MinTellerLimit")), "", .Rows(0).Item("MinTellerLimit")),
                   "Old Residence MinTellerLimit:" & IIf(IsDBNull(.Rows(0).Item("MinTellerLimit")), "", .Rows(0).Item("MinTellerLimit")),
                   CStr(MinTellerLimit), "New MinTellerLimit:" & MinTellerLimit, UserCode, 0, oldDate, pOpr, pOpr, 0, 0,
                   DBNull.Value, CDbl(MinTellerLimit), 0, Nothing, Nothing)

                changeHist.AddChanges(0, nextNumber, "TellerCashLimit", "MaxTellerLimit", IIf(IsDBNull(.Rows(0).Item("MaxTellerLimit")), "", .Rows(0).Item("MaxTellerLimit")),
                   "Old Residence MaxTellerLimit:" & IIf(IsDBNull(.Rows(0).Item("MaxTellerLimit")), "", .Rows(0).Item("MaxTellerLimit")),
                   CStr(MaxTellerLimit), "New MaxTellerLimit:" & MaxTellerLimit, UserCode, 0, oldDate, pOpr, pOpr, 0, 0,
                   DBNull.Value, CDbl(MaxTellerLimit), 0, Nothing, Nothing)

                changeHist.AddChanges(0, nextNumber, "TellerCashLimit", "ExtraApproveLimit", IIf(IsDBNull(.Rows(0).Item("ExtraApproveLimit")), "", .Rows(0).Item("ExtraApproveLimit")),
                   "Old Residence ExtraApproveLimit:" & IIf(IsDBNull(.Rows(0).Item("ExtraApproveLimit")), "", .Rows(0).Item("ExtraApproveLimit")),
                   CStr(ExtraApproveLimit), "New ExtraApproveLimit:" & ExtraApproveLimit, UserCode, 0, oldDate, pOpr, pOpr, 0, 0,
                   DBNull.Value, CDbl(ExtraApproveLimit), 0, Nothing, Nothing)

            End With
            RecordChanges = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            bRN = Nothing
            changeHist = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Passes straight through to the data layer's UpdateRecord for pUser and returns its table
    ''' unchanged. This class's properties and rsMain are not touched.
    ''' </summary>
    Public Function UpdateRecord(ByVal pUser As Integer) As DataTable
        Dim dt As New DataTable
        Dim daDAct As dTellerCashLimit
        Try
            daDAct = New dTellerCashLimit
            dt = daDAct.UpdateRecord(pUser)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            daDAct = Nothing
        End Try
    End Function

End Class
