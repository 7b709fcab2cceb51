' Maps one NPA account master record between a DataTable and flat properties, and leaves every
' database access to dNpaAcMaster. GetRecord loads the table into rsMain and copies its first row
' into the properties through FillProperties. On that path, database nulls become 0 for numbers,
' while dates keep DBNull. InsertUpdateRecord runs the other way: FillRs writes the properties
' into row 0 of the same rsMain, appending a blank row first when none is loaded, and the table
' goes back to the data layer. To update an existing record, a caller calls GetRecord, changes
' properties, then calls InsertUpdateRecord on the same instance.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bNpaAcMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class along with the method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bNpaAcMaster"

    ''' <summary>
    ''' Backs the "Auto" column of the record, exposed through Auto_Renamed.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    ''' <summary>
    ''' The date fields are Object so they can carry DBNull.Value taken from the row, which a Date
    ''' field could not hold.
    ''' </summary>
    Private mvarDateofCal As Object
    Private mvarEffDate As Object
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
    Private mvarNormalDate As Object
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Table from the latest GetRecord call, kept so that InsertUpdateRecord writes back into the
    ''' row it loaded; it is Nothing until the first load or save.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs fills, which is always row 0 of rsMain.
    ''' </summary>
    Private dr As DataRow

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
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property DateofCal() As Object
        Get
            DateofCal = mvarDateofCal
        End Get
        Set(ByVal Value As Object)
            mvarDateofCal = Value
        End Set
    End Property
    Public Property EffDate() As Object
        Get
            EffDate = mvarEffDate
        End Get
        Set(ByVal Value As Object)
            mvarEffDate = Value
        End Set
    End Property
    ''' <summary>
    ''' An NPACode of 0 is stored as 1 by FillRs, so an unset code never reaches the table as 0.
    ''' </summary>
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
    ''' <summary>
    ''' NormalDate is the only date that is changed from Nothing to DBNull when saving; DateofCal
    ''' and EffDate are written exactly as held.
    ''' </summary>
    Public Property NormalDate() As Object
        Get
            NormalDate = mvarNormalDate
        End Get
        Set(ByVal Value As Object)
            mvarNormalDate = Value
        End Set
    End Property
    ''' <summary>
    ''' A Status of 0 is saved as 1, the same rule that applies to NPACode.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Backs the "Operator" column; FillRs writes 0 as a database null.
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
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so the table must already have a row, which
    ''' GetRecord checks first. Null dates stay DBNull.Value, so a later FillRs sends them back as
    ''' nulls instead of a default date.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("Branchcode")), 0, rsMain.Rows(0).Item("Branchcode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            DateofCal = IIf(IsDBNull(rsMain.Rows(0).Item("DateofCal")), DBNull.Value, rsMain.Rows(0).Item("DateofCal"))
            EffDate = IIf(IsDBNull(rsMain.Rows(0).Item("EffDate")), DBNull.Value, rsMain.Rows(0).Item("EffDate"))
            ' Values are converted implicitly to the property type, so a stored number outside the
            ' Short range of NpaCode, the reasons or Status raises an overflow that the Catch
            ' below wraps.
            NPACode = IIf(IsDBNull(rsMain.Rows(0).Item("NpaCode")), 0, rsMain.Rows(0).Item("NpaCode"))
            NpaReasion1 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion1")), 0, rsMain.Rows(0).Item("NpaReasion1"))
            NpaReasion2 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion2")), 0, rsMain.Rows(0).Item("NpaReasion2"))
            NpaReasion3 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion3")), 0, rsMain.Rows(0).Item("NpaReasion3"))
            NpaReasion4 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion4")), 0, rsMain.Rows(0).Item("NpaReasion4"))
            NpaReasion5 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion5")), 0, rsMain.Rows(0).Item("NpaReasion5"))
            NpaReasion6 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion6")), 0, rsMain.Rows(0).Item("NpaReasion6"))
            NpaReasion7 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion7")), 0, rsMain.Rows(0).Item("NpaReasion7"))
            NpaReasion8 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion8")), 0, rsMain.Rows(0).Item("NpaReasion8"))
            NpaReasion9 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion9")), 0, rsMain.Rows(0).Item("NpaReasion9"))
            NpaReasion10 = IIf(IsDBNull(rsMain.Rows(0).Item("NpaReasion10")), 0, rsMain.Rows(0).Item("NpaReasion10"))
            NormalDate = IIf(IsDBNull(rsMain.Rows(0).Item("NormalDate")), DBNull.Value, rsMain.Rows(0).Item("NormalDate"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
        Catch exc As Exception
            ' Wraps any failure with the method and class name; a table without rows fails at its
            ' first Rows(0) read.
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, which must already exist; InsertUpdateRecord
    ''' makes sure of this. Most numeric columns pass through unchanged, since IIf(x = 0, 0, x)
    ''' gives x either way, but a few zeros are mapped to other values.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)
            dr("Branchcode") = IIf(BranchCode = 0, 0, BranchCode)
            dr("Acno") = IIf(Acno = 0, 0, Acno)
            dr("DateofCal") = DateofCal
            dr("EffDate") = EffDate
            ' An unset code goes in as 1: NPACode 0 is stored as 1, while NPACode 3 stays 3.
            dr("NpaCode") = IIf(NPACode = 0, 1, NPACode)
            dr("NpaReasion1") = IIf(NpaReasion1 = 0, 0, NpaReasion1)
            dr("NpaReasion2") = IIf(NpaReasion2 = 0, 0, NpaReasion2)
            dr("NpaReasion3") = IIf(NpaReasion3 = 0, 0, NpaReasion3)
            dr("NpaReasion4") = IIf(NpaReasion4 = 0, 0, NpaReasion4)
            dr("NpaReasion5") = IIf(NpaReasion5 = 0, 0, NpaReasion5)
            dr("NpaReasion6") = IIf(NpaReasion6 = 0, 0, NpaReasion6)
            dr("NpaReasion7") = IIf(NpaReasion7 = 0, 0, NpaReasion7)
            dr("NpaReasion8") = IIf(NpaReasion8 = 0, 0, NpaReasion8)
            dr("NpaReasion9") = IIf(NpaReasion9 = 0, 0, NpaReasion9)
            dr("NpaReasion10") = IIf(NpaReasion10 = 0, 0, NpaReasion10)
            ' A DBNull loaded by FillProperties passes through unchanged here; only Nothing is
            ' turned into DBNull.
            dr("NormalDate") = IIf(IsNothing(NormalDate), DBNull.Value, NormalDate)
            dr("Status") = IIf(Status = 0, 1, Status)
            ' Zero means no user, so Operator and Supervisor are stored as database null rather
            ' than 0.
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the record for PrimKey and fills the properties only when a row comes back. On False,
    ''' the properties keep their earlier values, but rsMain is now the empty table, so a following
    ''' InsertUpdateRecord appends a new row instead of updating one.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Integer) As Boolean
        Dim d As dNpaAcMaster
        Try
            d = New dNpaAcMaster
            ' Replaces any table loaded before, so only the row from the latest lookup is written
            ' back.
            rsMain = d.GetRecord(PrimKey, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        Finally
            ' Drops the reference to the data object whether the call returned or threw.
            d = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the number the data layer reports as the next Auto value; for example,
    ''' 41 yields 42. CInt converts the sum and throws if it does not fit an Integer.
    ''' </summary>
    Public Function getNextAuto() As Integer
        Dim d As dNpaAcMaster
        Try
            d = New dNpaAcMaster
            Return CInt(d.getNextAuto + 1)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "getNextAuto", g_modName)
        Finally
            d = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the date and account number straight to the data layer and returns its answer
    ''' unchanged, without reading or changing this instance's state.
    ''' </summary>
    Public Function GetAutoNo(ByRef NpaDate As Date, ByRef Acno As Double) As Integer
        Dim d As dNpaAcMaster
        Try
            d = New dNpaAcMaster
            Return d.GetAutoNo(NpaDate, Acno)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetAutoNo", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns its success flag. Any
    ''' property not set since the last GetRecord is written back with the value that was loaded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim d As dNpaAcMaster
        Try
            d = New dNpaAcMaster
            ' When no table is loaded yet, the data layer is asked with NPACode as its key for a
            ' table, only its structure is kept, and then a new row is appended. The same row is
            ' appended when GetRecord found no row (as MarkNPA calls it with AutoNo 0 before an
            ' insert). That row is row 0, so FillRs writes the appended row.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                If rsMain Is Nothing Then rsMain = d.GetRecord(NPACode, Nothing).Clone()
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Runs after the append, so the new row receives the property values rather than
            ' blanks.
            FillRs()
            Dim s As Boolean
            s = d.InsertUpdateRecord(rsMain)
            Return s
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        Finally
            d = Nothing
        End Try

    End Function

End Class
