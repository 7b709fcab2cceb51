''' <summary>
''' Holds one account's NPA master record as typed properties and moves it between those properties
''' and a DataTable obtained from CBSData.diNPAAcMaster. GetRecord and GetCurrentNPAAcDetails load
''' the table into rsMain and copy its first row into the properties through FillProperties.
''' InsertUpdateRecord copies the properties back into that row through FillRs and hands the table
''' to the data layer to save. rsMain is the state these methods share, so an update depends on an
''' earlier load into the same instance. For most columns, zero and Date.MinValue stand for database
''' NULL in both directions, and errors are wrapped by LANVOVEXError and rethrown.
''' </summary>
Public Class biNPAAcMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError together with the method name, so a wrapped exception
    ''' records which class and method raised it.
    ''' </summary>
    Private Const g_modName As String = "biNPAAcMaster"
#Region "Property Statements for Field Members"
    ''' <summary>
    ''' Backing fields for the properties below. Their defaults, 0 and Date.MinValue, are the same
    ''' values FillRs turns into DBNull, so a property that was never set is saved as NULL, except
    ''' for the last three fields.
    ''' </summary>
    Private mvarAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarAcno As Double
    Private mvarDateofCal As Date
    Private mvarEffDate As Date
    Private mvarNPACode As Short
    Private mvarNpaReasion1 As Short
    Private mvarNpaReasion2 As Short
    Private mvarNpaReasion3 As Short
    Private mvarNpaReasion4 As Short
    Private mvarNpaReasion5 As Short
    Private mvarNpaReasion6 As Short
    Private mvarNpaReasion7 As Short
    Private mvarNpaReasion8 As Short
    Private mvarNpaReasion9 As Short
    Private mvarNpaReasion10 As Short
    Private mvarNpaReasion11 As Short
    Private mvarNormalDate As Date
    Private mvarStatus As Short
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    ''' <summary>
    ''' IsReversed, NPASubCode and IsFromMovement are written to the row unchanged, so their zero is
    ''' stored as 0 rather than NULL.
    ''' </summary>
    Private mvarIsReversed As Short
    Private mvarNPASubCode As Int32
    Private mvarIsFromMovement As Byte
    Public Property AutoNumber() As Int32
        Get
            AutoNumber = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property DateofCal() As Date
        Get
            DateofCal = mvarDateofCal
        End Get
        Set(ByVal Value As Date)
            mvarDateofCal = Value
        End Set
    End Property
    Public Property EffDate() As Date
        Get
            EffDate = mvarEffDate
        End Get
        Set(ByVal Value As Date)
            mvarEffDate = Value
        End Set
    End Property
    Public Property NPACode() As Short
        Get
            NPACode = mvarNPACode
        End Get
        Set(ByVal Value As Short)
            mvarNPACode = Value
        End Set
    End Property
    Public Property NpaReasion1() As Short
        Get
            NpaReasion1 = mvarNpaReasion1
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion1 = Value
        End Set
    End Property
    Public Property NpaReasion2() As Short
        Get
            NpaReasion2 = mvarNpaReasion2
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion2 = Value
        End Set
    End Property
    Public Property NpaReasion3() As Short
        Get
            NpaReasion3 = mvarNpaReasion3
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion3 = Value
        End Set
    End Property
    Public Property NpaReasion4() As Short
        Get
            NpaReasion4 = mvarNpaReasion4
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion4 = Value
        End Set
    End Property
    Public Property NpaReasion5() As Short
        Get
            NpaReasion5 = mvarNpaReasion5
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion5 = Value
        End Set
    End Property
    Public Property NpaReasion6() As Short
        Get
            NpaReasion6 = mvarNpaReasion6
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion6 = Value
        End Set
    End Property
    Public Property NpaReasion7() As Short
        Get
            NpaReasion7 = mvarNpaReasion7
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion7 = Value
        End Set
    End Property
    Public Property NpaReasion8() As Short
        Get
            NpaReasion8 = mvarNpaReasion8
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion8 = Value
        End Set
    End Property
    Public Property NpaReasion9() As Short
        Get
            NpaReasion9 = mvarNpaReasion9
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion9 = Value
        End Set
    End Property
    Public Property NpaReasion10() As Short
        Get
            NpaReasion10 = mvarNpaReasion10
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion10 = Value
        End Set
    End Property
    Public Property NpaReasion11() As Short
        Get
            NpaReasion11 = mvarNpaReasion11
        End Get
        Set(ByVal Value As Short)
            mvarNpaReasion11 = Value
        End Set
    End Property
    Public Property NormalDate() As Date
        Get
            NormalDate = mvarNormalDate
        End Get
        Set(ByVal Value As Date)
            mvarNormalDate = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property OperatorID() As Int32
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property IsReversed() As Short
        Get
            IsReversed = mvarIsReversed
        End Get
        Set(ByVal Value As Short)
            mvarIsReversed = Value
        End Set
    End Property
    Public Property NPASubCode() As Int32
        Get
            NPASubCode = mvarNPASubCode
        End Get
        Set(ByVal Value As Int32)
            mvarNPASubCode = Value
        End Set
    End Property
    Public Property IsFromMovement() As Byte
        Get
            IsFromMovement = mvarIsFromMovement
        End Get
        Set(ByVal Value As Byte)
            mvarIsFromMovement = Value
        End Set
    End Property
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0 for numbers and to
    ''' Date.MinValue for dates, so rsMain must hold at least one row. IIf returns Object, so each
    ''' value is converted to the property's type on assignment. A stored value outside that type's
    ''' range, such as 40000 in a Short property, raises an overflow that the calling public method
    ''' wraps.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            AutoNumber = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("Branchcode")), 0, .Rows(0).Item("Branchcode"))
            Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
            ' A NULL DateofCal becomes Date.MinValue here, and FillRs maps Date.MinValue back to
            ' DBNull, so the NULL survives a load and save.
            DateofCal = IIf(IsDBNull(.Rows(0).Item("DateofCal")), Date.MinValue, .Rows(0).Item("DateofCal"))
            EffDate = IIf(IsDBNull(.Rows(0).Item("EffDate")), Date.MinValue, .Rows(0).Item("EffDate"))
            NPACode = IIf(IsDBNull(.Rows(0).Item("NpaCode")), 0, .Rows(0).Item("NpaCode"))
            NpaReasion1 = IIf(IsDBNull(.Rows(0).Item("NpaReasion1")), 0, .Rows(0).Item("NpaReasion1"))
            NpaReasion2 = IIf(IsDBNull(.Rows(0).Item("NpaReasion2")), 0, .Rows(0).Item("NpaReasion2"))
            NpaReasion3 = IIf(IsDBNull(.Rows(0).Item("NpaReasion3")), 0, .Rows(0).Item("NpaReasion3"))
            NpaReasion4 = IIf(IsDBNull(.Rows(0).Item("NpaReasion4")), 0, .Rows(0).Item("NpaReasion4"))
            NpaReasion5 = IIf(IsDBNull(.Rows(0).Item("NpaReasion5")), 0, .Rows(0).Item("NpaReasion5"))
            NpaReasion6 = IIf(IsDBNull(.Rows(0).Item("NpaReasion6")), 0, .Rows(0).Item("NpaReasion6"))
            NpaReasion7 = IIf(IsDBNull(.Rows(0).Item("NpaReasion7")), 0, .Rows(0).Item("NpaReasion7"))
            NpaReasion8 = IIf(IsDBNull(.Rows(0).Item("NpaReasion8")), 0, .Rows(0).Item("NpaReasion8"))
            NpaReasion9 = IIf(IsDBNull(.Rows(0).Item("NpaReasion9")), 0, .Rows(0).Item("NpaReasion9"))
            NpaReasion10 = IIf(IsDBNull(.Rows(0).Item("NpaReasion10")), 0, .Rows(0).Item("NpaReasion10"))
            NpaReasion11 = IIf(IsDBNull(.Rows(0).Item("NpaReasion11")), 0, .Rows(0).Item("NpaReasion11"))
            NormalDate = IIf(IsDBNull(.Rows(0).Item("NormalDate")), Date.MinValue, .Rows(0).Item("NormalDate"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            IsReversed = IIf(IsDBNull(.Rows(0).Item("IsReversed")), 0, .Rows(0).Item("IsReversed"))
            NPASubCode = IIf(IsDBNull(.Rows(0).Item("NPASubCode")), 0, .Rows(0).Item("NPASubCode"))
            IsFromMovement = IIf(IsDBNull(.Rows(0).Item("IsFromMovement")), 0, .Rows(0).Item("IsFromMovement"))
        End With
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. The Auto column
    ''' is not written, so it keeps whatever the row already held. Every column named here must
    ''' exist in rsMain, or the assignment throws.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Branchcode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            ' An Acno of 0 is stored as NULL, so zero can never be saved as an account number
            ' value.
            .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            .Rows(0).Item("DateofCal") = IIf(DateofCal = Date.MinValue, System.DBNull.Value, DateofCal)
            .Rows(0).Item("EffDate") = IIf(EffDate = Date.MinValue, System.DBNull.Value, EffDate)
            .Rows(0).Item("NpaCode") = IIf(NPACode = 0, System.DBNull.Value, NPACode)
            .Rows(0).Item("NpaReasion1") = IIf(NpaReasion1 = 0, System.DBNull.Value, NpaReasion1)
            .Rows(0).Item("NpaReasion2") = IIf(NpaReasion2 = 0, System.DBNull.Value, NpaReasion2)
            .Rows(0).Item("NpaReasion3") = IIf(NpaReasion3 = 0, System.DBNull.Value, NpaReasion3)
            .Rows(0).Item("NpaReasion4") = IIf(NpaReasion4 = 0, System.DBNull.Value, NpaReasion4)
            .Rows(0).Item("NpaReasion5") = IIf(NpaReasion5 = 0, System.DBNull.Value, NpaReasion5)
            .Rows(0).Item("NpaReasion6") = IIf(NpaReasion6 = 0, System.DBNull.Value, NpaReasion6)
            .Rows(0).Item("NpaReasion7") = IIf(NpaReasion7 = 0, System.DBNull.Value, NpaReasion7)
            .Rows(0).Item("NpaReasion8") = IIf(NpaReasion8 = 0, System.DBNull.Value, NpaReasion8)
            .Rows(0).Item("NpaReasion9") = IIf(NpaReasion9 = 0, System.DBNull.Value, NpaReasion9)
            .Rows(0).Item("NpaReasion10") = IIf(NpaReasion10 = 0, System.DBNull.Value, NpaReasion10)
            .Rows(0).Item("NpaReasion11") = IIf(NpaReasion11 = 0, System.DBNull.Value, NpaReasion11)
            .Rows(0).Item("NormalDate") = IIf(NormalDate = Date.MinValue, System.DBNull.Value, NormalDate)
            ' Status 0 also becomes NULL, and reading it back gives 0 again, so after a round trip
            ' 0 and NULL cannot be told apart.
            .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            ' These three skip the zero-to-NULL mapping; for example, IsReversed = 0 is saved as
            ' 0.
            .Rows(0).Item("IsReversed") = mvarIsReversed
            .Rows(0).Item("NPASubCode") = mvarNPASubCode
            .Rows(0).Item("IsFromMovement") = mvarIsFromMovement
        End With
    End Sub
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' The table last loaded or saved. Every method in the class reads or replaces it, and it is
    ''' Nothing until the first load.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Loads the record whose Auto value is pAutoNo. It returns True only when the data layer
    ''' returns at least one row. With no rows it returns False and leaves the properties as they
    ''' were, although rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Int32) As Boolean
        Try
            Dim objData As New CBSData.diNPAAcMaster
            rsMain = objData.GetRecord(pAutoNo, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            ' Only drops the local reference to the data object.
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's result. Failures are wrapped by LANVOVEXError and rethrown rather than
    ''' returned as False. UpdateMode is not changed here, even though it is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objData As New CBSData.diNPAAcMaster
            ' Inserts, and any call on an instance that has never loaded, start from a fresh
            ' table. GetRecord(0) then replaces rsMain with whatever the data layer returns for
            ' key 0, and that result supplies the columns used by NewRow and FillRs.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            ' For updates, rsMain must still hold the row from an earlier GetRecord or
            ' GetCurrentNPAAcDetails call, because FillRs edits Rows(0) in place.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Add a new record
                Dim rowNew As DataRow = rsMain.NewRow()
                ' The added row is Rows(0), the one FillRs fills, when the load for key 0 came
                ' back with no rows.
                rsMain.Rows.Add(rowNew)
            End If
            ' The caller must set the properties before this call, because FillRs overwrites row 0
            ' with their current values.
            FillRs()
            ' The Boolean comes straight from the data layer's save of the whole table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            ' On success the properties are refreshed from row 0, which picks up any values the
            ' data layer set in the table during the save. On False they stay as the caller set
            ' them.
            If InsertUpdateRecord Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the current NPA record for account pAcNo using the data layer's own query, under the
    ''' same rules as GetRecord. It returns True only when rows come back, and if several rows are
    ''' returned only the first is read into the properties.
    ''' </summary>
    Public Function GetCurrentNPAAcDetails(ByVal pAcNo As Double) As Boolean
        Try
            Dim objData As New CBSData.diNPAAcMaster
            rsMain = objData.GetCurrentNPAAcDetails(pAcNo)
            ' A zero-row result leaves the properties unchanged and the function returns its
            ' default, False.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetCurrentNPAAcDetails = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentNPAAcDetails", g_modName)
        End Try
    End Function
#End Region
End Class
