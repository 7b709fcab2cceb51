' Loads, edits and saves the slab rows of a charge pattern and sub-pattern. A new
' dChargesSubPatternSlab object is created for each database read and write, and the working rows
' are kept in the shared rsMain table. GetRecord fills rsMain and copies its first row into the
' properties. PassReject then stamps authorisation values into every loaded row and saves them
' through InsertUpdateRecord, which in update mode depends on rsMain already holding those rows.
' InsertUpdateSlabs matches an edited slab table against the stored rows by their Auto key, and
' GetAppliedSlabs turns the chosen slabs into a delimited string and a two-dimensional array.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bChargesSubPatternSlab : Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block, so each rethrown error carries this class's
    ''' name together with the method name.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesSubPatternSlab"

    ''' <summary>
    ''' Backing fields for the properties below. FillProperties sets them from the first row of
    ''' rsMain, and FillRs and FillAuthorisation copy them back into rows.
    ''' </summary>
    Private mvarAuto As Short 'local copy
    Private mvarPatternNo As String 'local copy
    Private mvarSubPatternNo As String 'local copy
    ''' <summary>
    ''' Typed Object so they can hold DBNull.Value for a null date, which FillProperties stores and
    ''' FillRs writes back unchanged.
    ''' </summary>
    Private mvarEffFrom As Object 'local copy
    Private mvarEffTo As Object 'local copy
    Private mvarSlabNo As Short 'local copy
    Private mvarSlabFrom As String 'local copy
    Private mvarSlabTo As String 'local copy
    Private mvarFixed As Decimal 'local copy
    Private mvarFlat As Decimal 'local copy
    Private mvarFree As Short 'local copy
    Private mvarPerUnitCharge As Decimal 'local copy
    Private mvarBlockNo As Short 'local copy
    Private mvarBlockCharge As Decimal 'local copy
    Private mvarCharge As Decimal 'local copy
    Private mvarPercentage As Decimal 'local copy
    Private mvarMin As Decimal 'local copy
    Private mvarMaximum As Decimal 'local copy
    Private mvarSupervisor As Int32 'local copy
    Private mvarOperator As Int32 'local copy
    Private mvarIsAuthorised As Byte 'local copy
    ''' <summary>
    ''' Object because it holds either the integer 0 that FillProperties stores for a null column or
    ''' the working date that PassReject assigns.
    ''' </summary>
    Private mvarAuthorisationDate As Object 'local copy
    Private mvarStatus As Byte 'local copy

    ''' <summary>
    ''' Filled by LetAppliedSlabs and by GetAppliedSlabs.
    ''' </summary>
    Dim mvarAppliedSlabs(,) As Object

    ' defing a record delimete (to spearate each records)
    Const vcRECORDDELIMITER As String = "|"
    ' defing a field delimete (to spearate each fields of records)
    Const vcFIELDDELIMITER As String = "^"

    ''' <summary>
    ''' Shared working table for GetRecord, FillProperties, FillAuthorisation, InsertUpdateRecord
    ''' and InsertUpdateSlabs. Its contents depend on which of them ran last, and InsertUpdateSlabs
    ''' leaves it as Nothing.
    ''' </summary>
    Dim rsMain As DataTable
    Public ErrorStr As String

    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property

    Public Property SubPatternNo() As String
        Get
            SubPatternNo = mvarSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSubPatternNo = Value
        End Set
    End Property
    Public Property EffFrom() As Object
        Get
            EffFrom = mvarEffFrom
        End Get
        Set(ByVal Value As Object)
            mvarEffFrom = Value
        End Set
    End Property

    Public Property EffTo() As Object
        Get
            EffTo = mvarEffTo
        End Get
        Set(ByVal Value As Object)
            mvarEffTo = Value
        End Set
    End Property

    Public Property SlabNo() As Short
        Get
            SlabNo = mvarSlabNo
        End Get
        Set(ByVal Value As Short)
            mvarSlabNo = Value
        End Set
    End Property

    Public Property SlabFrom() As String
        Get
            SlabFrom = mvarSlabFrom
        End Get
        Set(ByVal Value As String)
            mvarSlabFrom = Value
        End Set
    End Property

    Public Property SlabTo() As String
        Get
            SlabTo = mvarSlabTo
        End Get
        Set(ByVal Value As String)
            mvarSlabTo = Value
        End Set
    End Property


    Public Property Fixed() As Decimal
        Get
            Fixed = mvarFixed
        End Get
        Set(ByVal Value As Decimal)
            mvarFixed = Value
        End Set
    End Property

    Public Property Flat() As Decimal
        Get
            Flat = mvarFlat
        End Get
        Set(ByVal Value As Decimal)
            mvarFlat = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is Integer but the field is Short, so assigning a value outside −32768 to 32767
    ''' raises an overflow error.
    ''' </summary>
    Public Property Free() As Integer
        Get
            Free = mvarFree
        End Get
        Set(ByVal Value As Integer)
            mvarFree = Value
        End Set
    End Property

    Public Property PerUnitCharge() As Decimal
        Get
            PerUnitCharge = mvarPerUnitCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarPerUnitCharge = Value
        End Set
    End Property

    Public Property BlockNo() As Short
        Get
            BlockNo = mvarBlockNo
        End Get
        Set(ByVal Value As Short)
            mvarBlockNo = Value
        End Set
    End Property


    Public Property BlockCharge() As Decimal
        Get
            BlockCharge = mvarBlockCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarBlockCharge = Value
        End Set
    End Property

    Public Property Charge() As Decimal
        Get
            Charge = mvarCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarCharge = Value
        End Set
    End Property

    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property

    Public Property Minimum() As Decimal
        Get
            Minimum = mvarMin
        End Get
        Set(ByVal Value As Decimal)
            mvarMin = Value
        End Set
    End Property

    Public Property Maximum() As Decimal
        Get
            Maximum = mvarMaximum
        End Get
        Set(ByVal Value As Decimal)
            mvarMaximum = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the table's "auto" key column; FillRs writes null for it when it is 0.
    ''' </summary>
    Public Property AutoID() As Short
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Short)
            mvarAuto = Value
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

    Public Property OperatorID() As Int32
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthorised = Value
        End Set
    End Property

    Public Property AuthorisationDate() As Object
        Get
            AuthorisationDate = mvarAuthorisationDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationDate = Value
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

    'Table Columns Auto int ,PatternNo varchar2 ,SubPatternNo varchar2 ,EffFrom date ,EffTo date ,SlabNo int ,SlabFrom varchar2 ,SlabTo varchar2 ,Fixed number ,Flat number ,Free number ,PerUnitCharge number ,BlockNo int ,BlockCharge number ,Charge number ,Percentage number ,Minimum number ,Maximum number ,Supervisor int ,Operator int ,IsAuthorised Number,AuthorisationDate Date ,Status Number 
    Private Sub FillProperties()
        ' Reads only row 0 of rsMain, so the table must have at least one row; GetRecord checks
        ' this before calling. Null text columns become "", null numeric columns become 0 and null
        ' dates stay DBNull. IIf evaluates both branches, so every column is read, and any value
        ' that cannot convert to the property's type throws and is rethrown through LANVOVEXError.
        Try
            With rsMain
                PatternNo = IIf(IsDBNull(.Rows(0)("PatternNo")), "", .Rows(0)("PatternNo"))
                SubPatternNo = IIf(IsDBNull(.Rows(0)("SubPatternNo")), "", .Rows(0)("SubPatternNo"))
                EffFrom = IIf(IsDBNull(.Rows(0)("EffFrom")), System.DBNull.Value, .Rows(0)("EffFrom"))
                EffTo = IIf(IsDBNull(.Rows(0)("EffTo")), System.DBNull.Value, .Rows(0)("EffTo"))
                SlabNo = IIf(IsDBNull(.Rows(0)("SlabNo")), 0, .Rows(0)("SlabNo"))
                SlabFrom = IIf(IsDBNull(.Rows(0)("SlabFrom")), "", .Rows(0)("SlabFrom"))
                SlabTo = IIf(IsDBNull(.Rows(0)("SlabTo")), "", .Rows(0)("SlabTo"))
                Fixed = IIf(IsDBNull(.Rows(0)("Fixed")), 0, .Rows(0)("Fixed"))
                Flat = IIf(IsDBNull(.Rows(0)("Flat")), 0, .Rows(0)("Flat"))
                Free = IIf(IsDBNull(.Rows(0)("Free")), 0, .Rows(0)("Free"))
                PerUnitCharge = IIf(IsDBNull(.Rows(0)("PerUnitCharge")), 0, .Rows(0)("PerUnitCharge"))
                BlockNo = IIf(IsDBNull(.Rows(0)("BlockNo")), 0, .Rows(0)("BlockNo"))
                BlockCharge = IIf(IsDBNull(.Rows(0)("BlockCharge")), 0, .Rows(0)("BlockCharge"))
                Charge = IIf(IsDBNull(.Rows(0)("Charge")), 0, .Rows(0)("Charge"))
                Percentage = IIf(IsDBNull(.Rows(0)("Percentage")), 0, .Rows(0)("Percentage"))
                Minimum = IIf(IsDBNull(.Rows(0)("Minimum")), 0, .Rows(0)("Minimum"))
                Maximum = IIf(IsDBNull(.Rows(0)("Maximum")), 0, .Rows(0)("Maximum"))
                AutoID = IIf(IsDBNull(.Rows(0)("auto")), 0, .Rows(0)("auto"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                IsAuthorised = IIf(IsDBNull(.Rows(0)("IsAuthorised")), 0, .Rows(0)("IsAuthorised"))
                ' Unlike EffFrom and EffTo, a null authorisation date becomes 0 rather than
                ' DBNull; FillRs turns 0 back into null.
                AuthorisationDate = IIf(IsDBNull(.Rows(0)("AuthorisationDate")), 0, .Rows(0)("AuthorisationDate"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        ' Works as the inverse of FillProperties on row 0: empty strings and zeros are written as
        ' DBNull. A real zero amount is therefore stored as null, so Fixed = 0 is saved as null
        ' and reads back as 0.
        Try
            With rsMain
                .Rows(0)("PatternNo") = IIf(PatternNo = "", System.DBNull.Value, PatternNo)
                .Rows(0)("SubPatternNo") = IIf(SubPatternNo = "", System.DBNull.Value, SubPatternNo)
                ' Written as they stand, because the properties already hold DBNull.Value when the
                ' date was null.
                .Rows(0)("EffFrom") = EffFrom
                .Rows(0)("EffTo") = EffTo
                .Rows(0)("SlabNo") = IIf(SlabNo = 0, System.DBNull.Value, SlabNo)
                .Rows(0)("SlabFrom") = IIf(SlabFrom = "", System.DBNull.Value, SlabFrom)
                .Rows(0)("SlabTo") = IIf(SlabTo = "", System.DBNull.Value, SlabTo)
                .Rows(0)("Fixed") = IIf(Fixed = 0, System.DBNull.Value, Fixed)
                .Rows(0)("Flat") = IIf(Flat = 0, System.DBNull.Value, Flat)
                .Rows(0)("Free") = IIf(Free = 0, System.DBNull.Value, Free)
                .Rows(0)("PerUnitCharge") = IIf(PerUnitCharge = 0, System.DBNull.Value, PerUnitCharge)
                .Rows(0)("BlockNo") = IIf(BlockNo = 0, System.DBNull.Value, BlockNo)
                .Rows(0)("BlockCharge") = IIf(BlockCharge = 0, System.DBNull.Value, BlockCharge)
                .Rows(0)("Charge") = IIf(Charge = 0, System.DBNull.Value, Charge)
                .Rows(0)("Percentage") = IIf(Percentage = 0, System.DBNull.Value, Percentage)
                .Rows(0)("Minimum") = IIf(Minimum = 0, System.DBNull.Value, Minimum)
                .Rows(0)("Maximum") = IIf(Maximum = 0, System.DBNull.Value, Maximum)
                .Rows(0)("auto") = IIf(AutoID = 0, System.DBNull.Value, AutoID)
                .Rows(0)("supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Rows(0)("operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)
                .Rows(0)("IsAuthorised") = IIf(IsAuthorised = 0, System.DBNull.Value, IsAuthorised)
                .Rows(0)("AuthorisationDate") = IIf(AuthorisationDate = 0, System.DBNull.Value, AuthorisationDate)
                .Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the authorisation properties into every slab row that GetRecord loaded.
    ''' </summary>
    Private Sub FillAuthorisation()
        ' Unlike FillRs, this touches every row in rsMain, so all slabs of the sub-pattern get the
        ' same authorisation state. It has no Try block of its own; PassReject's handler wraps any
        ' error, including the one raised when rsMain is Nothing.
        For Each dr As DataRow In rsMain.Rows
            dr("IsAuthorised") = IsAuthorised
            dr("Supervisor") = Supervisor
            dr("AuthorisationDate") = AuthorisationDate
            dr("Status") = Status
        Next
    End Sub

#Region "Add/Update Data"

    ''' <summary>
    ''' Returns True only when at least one row exists. Otherwise the function falls through and
    ''' returns the default False, leaving the properties as they were but rsMain replaced by the
    ''' empty result.
    ''' </summary>
    Public Function GetRecord(ByRef pPatternNo As String, ByRef pSubPatternNo As String, Optional ByRef sQuery As Object = Nothing) As Boolean

        Dim objData As dChargesSubPatternSlab
        Try
            objData = New dChargesSubPatternSlab()
            ' Loads every slab row of the pattern and sub-pattern into rsMain, replacing whatever
            ' it held before.
            rsMain = objData.GetRecord(pPatternNo, pSubPatternNo, "")
            ' Rows.Count is used as a Boolean, so any nonzero count counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table directly and leaves rsMain untouched.
    ''' </summary>
    Public Function GetEmptySlab() As DataTable
        Dim objData As dChargesSubPatternSlab
        Try
            objData = New dChargesSubPatternSlab()
            Return objData.GetEmptySlab()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' InsertUpdateRecord uses this value itself as the first new Auto, while InsertUpdateSlabs
    ''' starts from this value plus one.
    ''' </summary>
    Public Function AutoNo() As Int32
        Dim objData As dChargesSubPatternSlab
        Try
            objData = New dChargesSubPatternSlab()
            Return objData.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In Insert mode rsMain is reloaded from the "999"/"999" pattern key and the new rows are
    ''' appended to that result. In any other mode rsMain must already hold the rows from GetRecord,
    ''' and the new rows go after them. The whole of rsMain is then saved in one call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, ByRef dtDetail As DataTable) As Boolean
        Dim objData As dChargesSubPatternSlab
        Try
            objData = New dChargesSubPatternSlab()
            ' Fetched even when dtDetail has no rows, as happens in PassReject.
            Dim nextAutoNo As Int32 = AutoNo()
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable()
                rsMain = objData.GetRecord("999", "999", "")
            End If

            Dim loopCount
            For loopCount = 0 To dtDetail.Rows.Count - 1
                Dim row As DataRow = rsMain.NewRow()
                With rsMain
                    ' Auto and SlabNo come from position, not from dtDetail. If AutoNo returns 50,
                    ' three detail rows get Auto 50, 51, 52 and SlabNo 1, 2, 3.
                    row("auto") = nextAutoNo + loopCount
                    row("PatternNo") = dtDetail.Rows(loopCount)("PatternNo")
                    row("SubPatternNo") = dtDetail.Rows(loopCount)("SubPatternNo")
                    row("EffFrom") = dtDetail.Rows(loopCount)("EffFrom")
                    row("EffTo") = dtDetail.Rows(loopCount)("EffTo")
                    row("SlabNo") = loopCount + 1
                    row("SlabFrom") = dtDetail.Rows(loopCount)("SlabFrom")
                    row("SlabTo") = dtDetail.Rows(loopCount)("SlabTo")
                    row("Fixed") = dtDetail.Rows(loopCount)("Fixed")
                    row("Flat") = dtDetail.Rows(loopCount)("Flat")
                    row("Free") = dtDetail.Rows(loopCount)("Free")
                    row("PerUnitCharge") = dtDetail.Rows(loopCount)("PerUnitCharge")
                    row("BlockNo") = dtDetail.Rows(loopCount)("BlockNo")
                    row("BlockCharge") = dtDetail.Rows(loopCount)("BlockCharge")
                    ' Charge and Operator are not copied from dtDetail; the Supervisor property is
                    ' the only value taken from this object.
                    row("Percentage") = dtDetail.Rows(loopCount)("Percentage")
                    row("Minimum") = dtDetail.Rows(loopCount)("Minimum")
                    row("Maximum") = dtDetail.Rows(loopCount)("Maximum")
                    row("Supervisor") = Supervisor
                    .Rows.Add(row)
                End With
            Next

            ' Saves every row in rsMain, both the pre-existing rows and those just added.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

#End Region

#Region "Supervisory Function"
    ''' <summary>
    ''' Returns True only when the record is found and saved; False when no record is found, the
    ''' save fails, or pntPassReject is neither Passed nor Rejected.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Int32, ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        ' Left without rows so that InsertUpdateRecord appends nothing and saves rsMain only with
        ' the authorisation values.
        Dim dtUpdateAuthParam As New DataTable
        Dim datWorkingDate As Object
        Try

            ' Fetched before the lookup, so it is read even when no record is found.
            datWorkingDate = gWorkingDateOfHO()
            PassReject = False
            With Me
                If .GetRecord(pPatternNo, pSubPatternNo) = True Then
                    ' IsAuthorised is set to Yes for both outcomes; only Status tells a pass from
                    ' a rejection.
                    .IsAuthorised = EnumEntity.Yes
                    .Supervisor = pnSpr
                    .AuthorisationDate = datWorkingDate

                    ' Any value other than Pass or Reject skips both branches and reaches Return
                    ' False without saving.
                    If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                        .Status = EnumClass.ModuleStatusEnum.Authorised
                        .FillAuthorisation()
                        ' dtUpdateAuthParam has no rows, so this save adds no rows and passes
                        ' rsMain as GetRecord loaded it. FillAuthorisation copies the properties
                        ' set above into every slab row of rsMain.
                        If .InsertUpdateRecord(DataUpdateEnum.Update, dtUpdateAuthParam) = True Then
                            Return True
                        End If
                    ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                        ' Follows the same save path as a pass, differing only in the Rejected
                        ' status written to every row.
                        .Status = EnumClass.ModuleStatusEnum.Rejected
                        .FillAuthorisation()
                        If .InsertUpdateRecord(DataUpdateEnum.Update, dtUpdateAuthParam) = True Then
                            Return True
                        End If
                    End If
                End If
                ' Reached when GetRecord finds no rows or the save returns anything other than
                ' True.
                Return False
            End With


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try

    End Function
#End Region

#Region "Slab"
    Public Function LetAppliedSlabs(ByVal pAppliedSlabs As Object) As Boolean
        Try
            ' UBound throws if pAppliedSlabs is not an array, and that error is rethrown through
            ' LANVOVEXError.
            If UBound(pAppliedSlabs) = 0 Then
                ReDim Me.mvarAppliedSlabs(UBound(pAppliedSlabs), 0)
            End If
            ReDim Me.mvarAppliedSlabs(UBound(pAppliedSlabs), 0)
            ' The field ends up referring to the passed array itself, so the argument must be a
            ' two-dimensional Object array or the assignment fails.
            Me.mvarAppliedSlabs = pAppliedSlabs
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LetAppliedSlabs", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fills pRetStr with the chosen slabs as text, fields separated by "^" and records by "|", and
    ''' parses that text into mvarAppliedSlabs.
    ''' </summary>
    Public Function GetAppliedSlabs(ByVal pPatternNo As Object, ByVal pSubPatternNo As Object, ByVal pReturStrList As Boolean, ByRef pRetStr As String) As Boolean
        Dim objData As dChargesSubPatternSlab
        Dim dtSlabs As DataTable
        Dim varStr
        Dim keyCounter As Object
        Dim varStr2
        Dim fieldCounter As Object
        Try

            objData = New dChargesSubPatternSlab()
            dtSlabs = objData.getChosenSlabForPatSubPat(pPatternNo, pSubPatternNo)
            ' With no rows, pRetStr keeps whatever the caller passed in, and the parsing below
            ' works on that value.
            If dtSlabs.Rows.Count > 0 Then
                pRetStr = GetStrings(dtSlabs, vcFIELDDELIMITER, vcRECORDDELIMITER)
            End If

            ' An empty result returns True without changing mvarAppliedSlabs.
            If pRetStr = "" Then
                Return True
            End If

            ' The last piece after the final "|" is skipped. For "A^B^|C^D^|", Split gives three
            ' pieces, UBound is 2, and the array gets rows 0 and 1.
            varStr = Split(pRetStr, vcRECORDDELIMITER)
            ReDim Me.mvarAppliedSlabs(UBound(varStr) - 1, 4)

            For keyCounter = 0 To UBound(varStr) - 1
                varStr2 = Split(varStr(keyCounter), vcFIELDDELIMITER)
                ' The last field piece is skipped and the index is capped at 4, so at most five
                ' fields are kept per record. "A^B^" splits into "A", "B", "", which fills columns
                ' 0 and 1.
                For fieldCounter = 0 To Math.Min(UBound(varStr2) - 1, 4)
                    Me.mvarAppliedSlabs(keyCounter, fieldCounter) = varStr2(fieldCounter)
                Next
            Next

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAppliedSlabs", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Saves the slabs in dtSlabs against the existing rows of the pattern and sub-pattern. Added
    ''' rows become new rows; deleted rows delete the row with the same Auto; all other rows
    ''' overwrite the row with the same Auto.
    ''' </summary>
    Public Function InsertUpdateSlabs(ByVal PatternID As String, ByVal SubPatternID As String, ByVal OperatorID As Int32, ByVal dtSlabs As DataTable) As Boolean
        ' The OperatorID parameter hides the property of the same name, so each written row gets
        ' the value passed in here.
        Dim objDPattern As dChargesSubPatternSlab
        Dim dr As DataRow
        Dim newAutoNo As Int32
        Dim maxSlabNo As Integer
        Dim ObjMaxSlabNo As Object
        Try
            objDPattern = New dChargesSubPatternSlab
            rsMain = objDPattern.GetRecord(PatternID, SubPatternID, "")
            ' Makes Auto the key so that Rows.Find can locate rows below; setting it throws if two
            ' loaded rows share an Auto value.
            rsMain.PrimaryKey = New DataColumn() {rsMain.Columns("Auto")}

            If rsMain.Rows.Count > 0 Then
                ' New slabs are numbered after the highest stored SlabNo. With no stored rows, or
                ' an all-null column, maxSlabNo stays 0 and the first new slab gets 1.
                ObjMaxSlabNo = rsMain.Compute("MAX(SlabNo)", Nothing)
                If Not IsDBNull(ObjMaxSlabNo) Then
                    maxSlabNo = CInt(ObjMaxSlabNo)
                End If
            End If
            For Each Row As DataRow In dtSlabs.Rows
                If Row.RowState = DataRowState.Added Then
                    dr = rsMain.NewRow
                    ' Zero marks that no Auto has been issued yet in this call. With AutoNo
                    ' returning 120 and a highest SlabNo of 3, two added rows get Auto 121, 122
                    ' and SlabNo 4, 5.
                    If newAutoNo = 0 Then
                        newAutoNo = AutoNo() + 1
                    Else
                        newAutoNo = newAutoNo + 1
                    End If
                    dr("auto") = newAutoNo
                    maxSlabNo = maxSlabNo + 1
                    dr("SlabNo") = maxSlabNo
                ElseIf Row.RowState = DataRowState.Deleted Then
                    ' A deleted row's values can only be read through its Original version, so the
                    ' stored row is found by its original Auto; a missing match is ignored.
                    dr = rsMain.Rows.Find(Row("Auto", DataRowVersion.Original))
                    If Not IsNothing(dr) Then dr.Delete()
                    Continue For
                Else
                    ' Modified and unchanged rows overwrite the stored row with the same Auto. A
                    ' row whose Auto is not stored is skipped by the check below.
                    dr = rsMain.Rows.Find(Row("Auto"))
                End If
                If IsNothing(dr) Then Continue For
                dr("PatternNo") = Row("PatternNo")
                dr("SubPatternNo") = Row("SubPatternNo")
                dr("EffFrom") = Row("EffFrom")
                dr("EffTo") = Row("EffTo")
                dr("SlabFrom") = Row("SlabFrom")
                dr("SlabTo") = Row("SlabTo")
                dr("Fixed") = Row("Fixed")
                dr("Flat") = Row("Flat")
                dr("Free") = Row("Free")
                dr("PerUnitCharge") = Row("PerUnitCharge")
                dr("BlockNo") = Row("BlockNo")
                dr("BlockCharge") = Row("BlockCharge")
                dr("Percentage") = Row("Percentage")
                dr("Minimum") = Row("Minimum")
                dr("Maximum") = Row("Maximum")
                dr("Operator") = OperatorID
                ' Only new rows need adding; rows found by Find already belong to rsMain.
                If Row.RowState = DataRowState.Added Then
                    rsMain.Rows.Add(dr)
                End If
            Next

            'Add Row of slab in database and under cursor
            InsertUpdateSlabs = objDPattern.InsertUpdateRecord(rsMain)
            ' rsMain is Nothing after this point, so FillAuthorisation, or an update-mode
            ' InsertUpdateRecord, needs GetRecord to run again first.
            rsMain.Dispose()
            rsMain = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateSlabs", gModuleName)
        End Try
    End Function
#End Region


End Class
