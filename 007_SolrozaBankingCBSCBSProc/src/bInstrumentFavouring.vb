' Maintains a favouring entry through the CBSData dInstrumentFavouring data class: a text label
' tied to a branch and an instrument type, with a status, an operator and a transaction date.
' GetRecord fetches a row by its auto number into rsMain and copies it into the properties.
' InsertUpdateRecord validates the properties, writes them into the first row of rsMain and hands
' the table to the data class to store. IsValid gathers failure messages in ErrorStr, which
' callers read after a save that returns False. GetList returns the entries for one branch.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInstrumentFavouring
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInstrumentFavouring"

    Private mAutoNumber As Integer
    Private mFavouring As String
    Private mInstrumentType As Integer
    Private mBranchCode As Integer
    Private mOperatorID As Integer
    Private mStatus As Integer
    ''' <summary>
    ''' Held as Object so it can carry either a date or a database null.
    ''' </summary>
    Private mTrnDate As Object
    Private rsMain As DataTable
    ''' <summary>
    ''' Filled by IsValid. After InsertUpdateRecord returns False for a record not marked deleted,
    ''' it holds the reasons.
    ''' </summary>
    Public ErrorStr As String = String.Empty

    Public Property AutoNumber() As Integer
        Get
            AutoNumber = mAutoNumber
        End Get
        Set(ByVal Value As Integer)
            mAutoNumber = Value
        End Set
    End Property

    Public Property Favouring() As String
        Get
            Favouring = mFavouring
        End Get
        Set(ByVal Value As String)
            mFavouring = Value
        End Set
    End Property

    Public Property InstrumentType() As Integer
        Get
            InstrumentType = mInstrumentType
        End Get
        Set(ByVal Value As Integer)
            mInstrumentType = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mBranchCode
        End Get
        Set(ByVal Value As Integer)
            mBranchCode = Value
        End Set
    End Property
    Public Property OperatorID() As Integer
        Get
            OperatorID = mOperatorID
        End Get
        Set(ByVal Value As Integer)
            mOperatorID = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mStatus
        End Get
        Set(ByVal Value As Integer)
            mStatus = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mTrnDate
        End Get
        Set(ByVal Value As Object)
            mTrnDate = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' Without a table or a row, the properties are left untouched.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                AutoNumber = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                ' Favouring uses ToString, so a null column gives an empty string rather than 0.
                Favouring = .Item("Favouring").ToString
                InstrumentType = IIf(IsDBNull(.Item("InstrumentType")), 0, .Item("InstrumentType"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                ' TrnDate is copied as it stands, so it may hold DBNull.
                TrnDate = .Item("TrnDate")
                OperatorID = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' Properties are written over Rows(0) as they are, with a null mapping only for
                ' TrnDate.
                .Item("Auto") = AutoNumber
                .Item("BranchCode") = BranchCode
                .Item("Favouring") = Favouring
                .Item("InstrumentType") = InstrumentType
                .Item("Status") = Status
                .Item("TrnDate") = IIf(IsDateNull(TrnDate), DBNull.Value, TrnDate)
                .Item("Operator") = OperatorID
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal intAuto As Integer) As Boolean
        Dim dIF As New Solroza.Banking.CBS.CBSData.dInstrumentFavouring
        GetRecord = False
        Try

            rsMain = dIF.GetRecord(intAuto)
            ' rsMain is replaced even when nothing is found. With no rows, a later FillRs exits
            ' without writing anything.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dIF = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dIF As New Solroza.Banking.CBS.CBSData.dInstrumentFavouring
        InsertUpdateRecord = False
        Try

            ' A record marked deleted skips validation and keeps its status. Any other record must
            ' pass IsValid and is then saved with the good status, whatever status the caller set.
            If Status <> enumStatus.statusDeleted Then
                ' A failed check returns False without calling the data class.
                If Not IsValid() Then Exit Function
                Status = enumStatus.statusGood
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Insert loads the table for auto number 0 to get its columns and appends a blank
                ' row. FillRs then fills Rows(0), which is that new row only when no record has
                ' number 0.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()
            ' The result is whatever the data class reports for the save.
            InsertUpdateRecord = dIF.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dIF = Nothing
        End Try
    End Function

    Public Function GetList(ByVal BranchCode As Integer) As DataTable
        Dim dIF As New Solroza.Banking.CBS.CBSData.dInstrumentFavouring
        GetList = Nothing
        Try
            GetList = dIF.GetList(BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dIF = Nothing
        End Try
    End Function

    ''' <summary>
    ''' ErrorStr is cleared, then every failed check is appended with each message ended by "|", so
    ''' callers can split the list. For example, a blank Favouring with BranchCode 0 gives two
    ''' messages and a trailing "|". A Favouring of Nothing raises on Trim and comes back wrapped by
    ''' LANVOVEXError.
    ''' </summary>
    Public Function IsValid() As Boolean
        IsValid = False
        Try
            ErrorStr = ""
            If Favouring.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0928") & "|"
            End If
            If BranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0929") & "|"
            End If
            If InstrumentType = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0930") & "|"
            End If
            ' Every check runs before this test, so one call reports all failures at once.
            If ErrorStr.Length > 0 Then
                IsValid = False
                Exit Function
            End If
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

End Class
