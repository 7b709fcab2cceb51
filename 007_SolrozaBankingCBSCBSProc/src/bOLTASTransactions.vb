' Holds one row of a transaction table as typed properties and moves it between those properties
' and the database through the dOLTASTransactions data class. GetRecord fetches the row by its
' Auto key into the shared table rsMain and copies each column into the backing fields via
' FillProperties, turning nulls into 0, an empty string or DBNull. InsertUpdateRecord goes the
' other way: it copies the fields into Rows(0) of rsMain via FillRs and hands the whole table to
' the data class to save. An edit therefore needs GetRecord called first on the same instance,
' while an insert builds its own row.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bOLTASTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed with each method name to LANVOVEXError so that wrapped errors show where
    ''' they were raised.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOLTASTransactions"

    Dim mvarAuto As Integer
    Dim mvarBranchCode As Integer
    Dim mvarTransNo As Integer
    ''' <summary>
    ''' Declared with no type, so it is an Object and can hold either a date or DBNull.Value;
    ''' FillProperties stores DBNull here when the column is null.
    ''' </summary>
    Dim mvarTransDate
    Dim mvarBenfAcno As Double
    Dim mvarPartyName As String
    Dim mvarAssessmentYear As Integer
    Dim mvarAddress1 As String
    Dim mvarAddress2 As String
    Dim mvarAddress3 As String
    Dim mvarAddress4 As String
    Dim mvarAddress5 As String
    Dim mvarState As Short
    Dim mvarPinCode As Integer
    Dim mvarMinorHead As Short
    Dim mvarPayNature As String
    Dim mvarBaseTax As Decimal
    Dim mvarSurCharge As Decimal
    Dim mvarPayCode1 As String
    Dim mvarPayCode2 As String
    Dim mvarPayCode3 As String
    Dim mvarAmount1 As Decimal
    Dim mvarAmount2 As Decimal
    Dim mvarAmount3 As Decimal
    Dim mvarBranchScrollId As String
    Dim mvarAuthorised As Short
    Dim mvarStatus As Short
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer
    Dim mvarEntryNode As Short
    Dim mvarAuthorisationNode As Short

    ''' <summary>
    ''' Working table shared by all methods: filled by GetRecord, extended with a new row on insert,
    ''' and written back whole by InsertUpdateRecord. Only Rows(0) is ever read or written.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; set to the new row during an insert and to Rows(0) inside
    ''' FillRs.
    ''' </summary>
    Dim dr As DataRow

    ''' <summary>
    ''' Each property only gets or sets its backing field with no checks; values reach the database
    ''' only when FillRs copies them into the row. Auto_Renamed maps to the column Auto, which is
    ''' read from the row but never written back.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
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
    Public Property TransNo() As Integer
        Get
            TransNo = mvarTransNo
        End Get
        Set(ByVal Value As Integer)
            mvarTransNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Untyped like its field, so after loading a null date the getter returns DBNull.Value, and
    ''' FillRs writes it to the row unchanged.
    ''' </summary>
    Public Property TransDate()
        Get
            TransDate = mvarTransDate
        End Get
        Set(ByVal Value)
            mvarTransDate = Value
        End Set
    End Property
    Public Property BenfAcno() As Double
        Get
            BenfAcno = mvarBenfAcno
        End Get
        Set(ByVal Value As Double)
            mvarBenfAcno = Value
        End Set
    End Property
    Public Property PartyName() As String
        Get
            PartyName = mvarPartyName
        End Get
        Set(ByVal Value As String)
            mvarPartyName = Value
        End Set
    End Property
    Public Property AssessmentYear() As Integer
        Get
            AssessmentYear = mvarAssessmentYear
        End Get
        Set(ByVal Value As Integer)
            mvarAssessmentYear = Value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property
    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property
    Public Property Address4() As String
        Get
            Address4 = mvarAddress4
        End Get
        Set(ByVal Value As String)
            mvarAddress4 = Value
        End Set
    End Property
    Public Property Address5() As String
        Get
            Address5 = mvarAddress5
        End Get
        Set(ByVal Value As String)
            mvarAddress5 = Value
        End Set
    End Property
    Public Property State() As Short
        Get
            State = mvarState
        End Get
        Set(ByVal Value As Short)
            mvarState = Value
        End Set
    End Property
    Public Property PinCode() As Integer
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal Value As Integer)
            mvarPinCode = Value
        End Set
    End Property
    Public Property MinorHead() As Short
        Get
            MinorHead = mvarMinorHead
        End Get
        Set(ByVal Value As Short)
            mvarMinorHead = Value
        End Set
    End Property
    Public Property PayNature() As String
        Get
            PayNature = mvarPayNature
        End Get
        Set(ByVal Value As String)
            mvarPayNature = Value
        End Set
    End Property
    Public Property BaseTax() As Decimal
        Get
            BaseTax = mvarBaseTax
        End Get
        Set(ByVal Value As Decimal)
            mvarBaseTax = Value
        End Set
    End Property
    Public Property SurCharge() As Decimal
        Get
            SurCharge = mvarSurCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarSurCharge = Value
        End Set
    End Property
    Public Property PayCode1() As String
        Get
            PayCode1 = mvarPayCode1
        End Get
        Set(ByVal Value As String)
            mvarPayCode1 = Value
        End Set
    End Property
    Public Property PayCode2() As String
        Get
            PayCode2 = mvarPayCode2
        End Get
        Set(ByVal Value As String)
            mvarPayCode2 = Value
        End Set
    End Property
    Public Property PayCode3() As String
        Get
            PayCode3 = mvarPayCode3
        End Get
        Set(ByVal Value As String)
            mvarPayCode3 = Value
        End Set
    End Property
    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property
    Public Property Amount2() As Decimal
        Get
            Amount2 = mvarAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount2 = Value
        End Set
    End Property
    Public Property Amount3() As Decimal
        Get
            Amount3 = mvarAmount3
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount3 = Value
        End Set
    End Property
    Public Property BranchScrollId() As String
        Get
            BranchScrollId = mvarBranchScrollId
        End Get
        Set(ByVal Value As String)
            mvarBranchScrollId = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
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
    ''' <summary>
    ''' Backs the Operator column; FillProperties and FillRs both use that column name.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property AuthorisationNode() As Short
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthorisationNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies every column of Rows(0) into the properties. Each IIf tests for DBNull and
    ''' substitutes 0 or "" so the typed fields never receive DBNull; the chosen Object is then
    ''' converted to the property's type by late binding. Called only by GetRecord after it has
    ''' checked that the table has a row.
    ''' </summary>
    Private Sub FillProperties()
        Dim Ex As Exception

        Try

            ' IIf evaluates both arguments before choosing, so the column is read twice; the
            ' DBNull test only decides which value is kept.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            TransNo = IIf(IsDBNull(rsMain.Rows(0).Item("TransNo")), 0, rsMain.Rows(0).Item("TransNo"))
            ' TransDate is the one column whose null stays null rather than becoming a default,
            ' because its property is untyped.
            TransDate = IIf(IsDBNull(rsMain.Rows(0).Item("TransDate")), DBNull.Value, rsMain.Rows(0).Item("TransDate"))
            BenfAcno = IIf(IsDBNull(rsMain.Rows(0).Item("BenfAcno")), 0, rsMain.Rows(0).Item("BenfAcno"))
            PartyName = IIf(IsDBNull(rsMain.Rows(0).Item("PartyName")), "", rsMain.Rows(0).Item("PartyName"))
            AssessmentYear = IIf(IsDBNull(rsMain.Rows(0).Item("AssessmentYear")), 0, rsMain.Rows(0).Item("AssessmentYear"))
            Address1 = IIf(IsDBNull(rsMain.Rows(0).Item("Address1")), "", rsMain.Rows(0).Item("Address1"))
            Address2 = IIf(IsDBNull(rsMain.Rows(0).Item("Address2")), "", rsMain.Rows(0).Item("Address2"))
            Address3 = IIf(IsDBNull(rsMain.Rows(0).Item("Address3")), "", rsMain.Rows(0).Item("Address3"))
            Address4 = IIf(IsDBNull(rsMain.Rows(0).Item("Address4")), "", rsMain.Rows(0).Item("Address4"))
            Address5 = IIf(IsDBNull(rsMain.Rows(0).Item("Address5")), "", rsMain.Rows(0).Item("Address5"))
            State = IIf(IsDBNull(rsMain.Rows(0).Item("State")), 0, rsMain.Rows(0).Item("State"))
            PinCode = IIf(IsDBNull(rsMain.Rows(0).Item("PinCode")), 0, rsMain.Rows(0).Item("PinCode"))
            MinorHead = IIf(IsDBNull(rsMain.Rows(0).Item("MinorHead")), 0, rsMain.Rows(0).Item("MinorHead"))
            PayNature = IIf(IsDBNull(rsMain.Rows(0).Item("PayNature")), "", rsMain.Rows(0).Item("PayNature"))
            ' A null BaseTax is read as 0, and FillRs writes 0 back rather than null, so saving a
            ' loaded record turns a null here, and in SurCharge, the three amounts, Authorised and
            ' Status, into 0.
            BaseTax = IIf(IsDBNull(rsMain.Rows(0).Item("BaseTax")), 0, rsMain.Rows(0).Item("BaseTax"))
            SurCharge = IIf(IsDBNull(rsMain.Rows(0).Item("SurCharge")), 0, rsMain.Rows(0).Item("SurCharge"))
            PayCode1 = IIf(IsDBNull(rsMain.Rows(0).Item("PayCode1")), "", rsMain.Rows(0).Item("PayCode1"))
            PayCode2 = IIf(IsDBNull(rsMain.Rows(0).Item("PayCode2")), "", rsMain.Rows(0).Item("PayCode2"))
            PayCode3 = IIf(IsDBNull(rsMain.Rows(0).Item("PayCode3")), "", rsMain.Rows(0).Item("PayCode3"))
            Amount1 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount1")), 0, rsMain.Rows(0).Item("Amount1"))
            Amount2 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount2")), 0, rsMain.Rows(0).Item("Amount2"))
            Amount3 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount3")), 0, rsMain.Rows(0).Item("Amount3"))
            BranchScrollId = IIf(IsDBNull(rsMain.Rows(0).Item("BranchScrollId")), "", rsMain.Rows(0).Item("BranchScrollId"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            EntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")), 0, rsMain.Rows(0).Item("EntryNode"))
            AuthorisationNode = IIf(IsDBNull(rsMain.Rows(0).Item("AuthorisationNode")), 0, rsMain.Rows(0).Item("AuthorisationNode"))
        Catch Ex
            ' Any read or conversion failure is passed to LANVOVEXError with this method's name
            ' and the module name, and the exception it returns is thrown.
            Throw LANVOVEXError(Ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into Rows(0) of rsMain, the reverse of FillProperties. Zero or empty
    ''' values in most columns are stored as DBNull, so a null read in as 0 or "" goes back out as
    ''' null; for example a null PinCode loads as 0 and is saved as DBNull. Auto is not assigned, so
    ''' the row keeps whatever Auto it already has.
    ''' </summary>
    Private Sub FillRs()
        Dim Ex As Exception
        Try
            ' On insert this is the row just appended by InsertUpdateRecord, as long as the table
            ' held no row before it.
            dr = rsMain.Rows(0)

            ' BranchCode and TransNo are written as they are, so 0 is stored as 0, not null.
            dr.Item("BranchCode") = BranchCode
            dr.Item("TransNo") = TransNo
            dr.Item("TransDate") = TransDate
            ' BenfAcno is a Double, so only an exact 0 maps to DBNull; any other value, including
            ' a fractional one, is stored.
            dr.Item("BenfAcno") = IIf(BenfAcno = 0, DBNull.Value, BenfAcno)
            dr.Item("PartyName") = IIf(PartyName = "", DBNull.Value, PartyName)
            dr.Item("AssessmentYear") = IIf(AssessmentYear = 0, DBNull.Value, AssessmentYear)
            dr.Item("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
            dr.Item("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
            dr.Item("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
            dr.Item("Address4") = IIf(Address4 = "", DBNull.Value, Address4)
            dr.Item("Address5") = IIf(Address5 = "", DBNull.Value, Address5)
            dr.Item("State") = IIf(State = 0, DBNull.Value, State)
            dr.Item("PinCode") = IIf(PinCode = 0, DBNull.Value, PinCode)
            dr.Item("MinorHead") = IIf(MinorHead = 0, DBNull.Value, MinorHead)
            dr.Item("PayNature") = IIf(PayNature = "", DBNull.Value, PayNature)
            ' These amount columns, and Authorised and Status below, are always written as values,
            ' never as null.
            dr.Item("BaseTax") = BaseTax
            dr.Item("SurCharge") = SurCharge
            dr.Item("PayCode1") = IIf(PayCode1 = "", DBNull.Value, PayCode1)
            dr.Item("PayCode2") = IIf(PayCode2 = "", DBNull.Value, PayCode2)
            dr.Item("PayCode3") = IIf(PayCode3 = "", DBNull.Value, PayCode3)
            dr.Item("Amount1") = Amount1
            dr.Item("Amount2") = Amount2
            dr.Item("Amount3") = Amount3
            dr.Item("BranchScrollId") = IIf(BranchScrollId = "", DBNull.Value, BranchScrollId)
            dr.Item("Authorised") = Authorised
            dr.Item("Status") = Status
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr.Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            dr.Item("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
        Catch Ex
            Throw LANVOVEXError(Ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the row whose key is pAuto and returns True only when one was found; with no row the
    ''' function falls through and returns the Boolean default False, leaving the properties as they
    ''' were but rsMain replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Const lModule As String = g_modName & "GetRecord"

        Dim db As dOLTASTransactions

        Try
            db = New dOLTASTransactions
            ' The returned table replaces any earlier rsMain, so a later InsertUpdateRecord on
            ' this instance works on this result.
            rsMain = db.GetRecord(pAuto, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            Exit Function
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", g_modName)
        Finally
            ' Drops the local data object reference whether the load succeeded or threw.
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties and returns the data class's result. On insert, or when nothing
    ''' has been loaded yet, it first obtains a table for key 0 and appends a new row; otherwise it
    ''' reuses the row from the last GetRecord. UpdateMode is only read, not changed, although it is
    ''' passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const lModule As String = g_modName & "InsertUpdateRecord"

        Dim db As dOLTASTransactions

        Try
            db = New dOLTASTransactions
            ' Or evaluates both sides; neither side has side effects, so an insert still takes
            ' this branch when rsMain is already loaded.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' The lookup for key 0 is used to obtain a table with the column layout; the
                ' appended row becomes Rows(0), the row FillRs writes, when that lookup finds
                ' nothing.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' In edit mode rsMain must already hold the row loaded by GetRecord. If the table is
            ' empty, Rows(0) throws and the error is wrapped by LANVOVEXError.
            FillRs()

            ' The whole table is passed, not just the row, and its Boolean result is returned
            ' unchanged.
            InsertUpdateRecord = db.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then 'Update was succesfull
            End If

            Exit Function
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only calls the base constructor; rsMain stays Nothing until GetRecord or InsertUpdateRecord
    ''' sets it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class
