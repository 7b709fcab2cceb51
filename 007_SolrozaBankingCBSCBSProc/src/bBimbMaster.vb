' Business object for one row of a master table holding a currency, description, denomination and
' number of notes. It keeps that row in the shared table rsMain and hands all reads, lists, saves
' and deletes to CBSData.dBimbMaster. GetRecord loads rsMain and copies row 0 into the properties
' through FillProperties. InsertUpdateRecord does the reverse through FillRs, then saves and reads
' the row back. Every exception is rethrown through LANVOVEXError, tagged with the method name and
' gModuleName.
Imports VB = Microsoft.VisualBasic
Public Class bBimbMaster
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBimbMaster"

    ''' <summary>
    ''' Only row 0 of this table is ever read or written, and GetRecord and InsertUpdateRecord
    ''' replace it.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set by GetRecord and IsValid to the message for the last failure.
    ''' </summary>
    Public ErrorStr As String

    Dim mvarAutoNo As Integer
    Dim mvarCurrencyCode As String
    Dim mvarDescription As String
    Dim mvarDenomination As Integer
    Dim mvarNoOfNotes As Integer

    Dim mvarOperatorID As Short
    Dim mvarEntryTime 'Variant

    Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property
    Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Property Denomination() As Integer
        Get
            Denomination = mvarDenomination
        End Get
        Set(ByVal Value As Integer)
            mvarDenomination = Value
        End Set
    End Property

    Property NoOfNotes() As Integer
        Get
            NoOfNotes = mvarNoOfNotes
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfNotes = Value
        End Set
    End Property
    Property OperatorID() As Short
        Get
            OperatorID = mvarOperatorID
        End Get
        Set(ByVal Value As Short)
            mvarOperatorID = Value
        End Set
    End Property

    Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into "" for text, 0 for numbers and Nothing
    ''' for EntryTime. It does nothing when rsMain is missing or empty.
    ''' </summary>
    Private Sub FillProperties()

        Try
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)

                Me.CurrencyCode = IIf(IsDBNull(.Item("Currency")) = True, "", .Item("Currency"))
                Me.Description = IIf(IsDBNull(.Item("Description")) = True, "", .Item("Description"))
                Me.Denomination = IIf(IsDBNull(.Item("Denomination")) = True, 0, .Item("Denomination"))
                Me.NoOfNotes = IIf(IsDBNull(.Item("NoOfNotes")) = True, 0, .Item("NoOfNotes"))
                Me.OperatorID = IIf(IsDBNull(.Item("Operator")) = True, 0, .Item("Operator"))
                Me.EntryTime = IIf(IsDBNull(.Item("EntryTime")) = True, Nothing, .Item("EntryTime"))

            End With
        Catch EX As Exception
            Throw LANVOVEXError(EX, "FillProperties", gModuleName)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the properties into row 0. Values of zero or less become DBNull, so a Denomination of
    ''' 0 is saved as DBNull and FillProperties later reads it back as 0.
    ''' </summary>
    Private Sub FillRs()

        Try
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Exit Sub
            Dim row = rsMain.Rows(0)
            ' Trim needs CurrencyCode and Description to be set, which IsValid checks. A Nothing
            ' value throws here, and the exception is rethrown through LANVOVEXError.
            row("Currency") = Me.CurrencyCode.Trim
            row("Description") = Me.Description.Trim
            row("Denomination") = IIf(Me.Denomination <= 0, DBNull.Value, Me.Denomination)
            row("NoOfNotes") = IIf(Me.NoOfNotes <= 0, DBNull.Value, Me.NoOfNotes)
            row("Operator") = IIf(Me.OperatorID <= 0, DBNull.Value, Me.OperatorID)
            row("EntryTime") = IIf(IsDateNull(Me.EntryTime) = True, DBNull.Value, Me.EntryTime)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False with ErrorStr set when the data layer gives no rows. Otherwise it fills the
    ''' properties and returns True.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Try
            ErrorStr = ""

            Dim ObjData As New CBSData.dBimbMaster
            rsMain = ObjData.GetRecord(AutoNo)
            ObjData = Nothing
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                ErrorStr = "Record not Found"
                Return False
            End If

        Catch EX As Exception
            Throw LANVOVEXError(EX, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim retval As Boolean = False
        Try
            Dim ObjData As New CBSData.dBimbMaster
            If IsNothing(rsMain) Then rsMain = New DataTable()
            ' For an insert, rsMain is replaced by the result for AutoNo 0 and a blank row is
            ' appended. When that result is empty, the new row is row 0, which FillRs fills.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()

            retval = ObjData.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the saved row, so trimmed text and DBNull-to-zero
            ' conversions show up in the object.
            FillProperties()
            ObjData = Nothing
        Catch EX As Exception
            Throw LANVOVEXError(EX, "InsertUpdateRecord", gModuleName)
        End Try
        Return retval
    End Function
    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        Dim rsList As DataTable = Nothing
        Try

            Dim objData As New CBSData.dBimbMaster
            rsList = objData.GetList(CurrencyCode)
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsList
    End Function
    ''' <summary>
    ''' Checks currency, then denomination, then description, stopping at the first failure and
    ''' setting its message. NoOfNotes and OperatorID are not checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If String.IsNullOrEmpty(Me.CurrencyCode) OrElse Me.CurrencyCode.Trim.Length = 0 Then
                ErrorStr = "Currency is required."
                Return False
            End If
            If Me.Denomination <= 0 Then
                ErrorStr = "Denomination is required."
                Return False
            End If
            If String.IsNullOrEmpty(Me.Description) OrElse Me.Description.Trim.Length = 0 Then
                ErrorStr = "Description is required."
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as the currency-only overload, but the lookup is also narrowed by denomination.
    ''' </summary>
    Public Function GetList(ByVal CurrencyCode As String, ByVal Denomination As Integer) As DataTable
        Dim rsList As DataTable = Nothing
        Try

            Dim objData As New CBSData.dBimbMaster
            rsList = objData.GetList(CurrencyCode, Denomination)
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsList
    End Function

    ''' <summary>
    ''' Deletes by key through the data layer and returns its result. The properties and rsMain are
    ''' left unchanged.
    ''' </summary>
    Public Function DeleteBimb(ByVal AutoNo As Integer) As Boolean

        Dim IsSucess As Boolean = False
        Try
            Dim obj As New CBSData.dBimbMaster

            IsSucess = obj.DeleteBimb(AutoNo)
            obj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBimb", gModuleName)

        End Try
        Return IsSucess
    End Function
End Class
