' Holds one introducer record as properties and moves it between those properties and the data
' layer dIntroducer through the shared DataTable rsMain. GetRecord loads rsMain and copies its
' first row into the properties with FillProperties. InsertUpdateRecord either appends a new row
' or reuses the first loaded row, stamps a working date, copies the properties into that row with
' FillRs, saves the table, then reloads the properties from the first row. GetRecord should
' therefore run before an update, or the save takes the insert path. GetList and RemoveContents
' call the data layer directly, and Dispose clears and releases rsMain.
#Region " Option Statements "

Option Strict On
Option Explicit On

#End Region

#Region " Imports Statements "

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData


#End Region

Partial Public Class bIntroducer
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Set on the first Dispose call so later calls skip cleanup.
    ''' </summary>
    Private disposed As Boolean = False
    'Holds the Name of the Module
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntroducer"
    'Local Variables
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarName As String
    Private mvarIntroducedByBranchCode As Integer
    Private mvarIntroducedByAcno As Double

    ''' <summary>
    ''' Typed Object so they can hold either DBNull.Value, carried over from a null column, or the
    ''' date from FetchWorkingDate.
    ''' </summary>
    Private mvarCreatedOn As Object
    Private mvarModifiedOn As Object
    Private mvarFlag As Integer

    ''' <summary>
    ''' rsMain is the table from the last GetRecord or InsertUpdateRecord; dr is the row FillRs
    ''' writes into.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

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

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property IntroducedByBranchCode() As Integer
        Get
            IntroducedByBranchCode = mvarIntroducedByBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarIntroducedByBranchCode = Value
        End Set
    End Property

    Public Property IntroducedByAcno() As Double
        Get
            IntroducedByAcno = mvarIntroducedByAcno
        End Get
        Set(ByVal Value As Double)
            mvarIntroducedByAcno = Value
        End Set
    End Property

    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property

    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property

    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to hold at least one row, or Rows(0) throws and the error is wrapped. Null
    ''' numbers become 0, a null Name becomes "", and null dates stay DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = CType(IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode")), Integer)
            Acno = CType(IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno")), Double)
            Name = CType(IIf(IsDBNull(rsMain.Rows(0).Item("Name")), "", rsMain.Rows(0).Item("Name")), String)
            IntroducedByBranchCode = CType(IIf(IsDBNull(rsMain.Rows(0).Item("IntroducedByBranchCode")), 0, rsMain.Rows(0).Item("IntroducedByBranchCode")), Integer)
            IntroducedByAcno = CType(IIf(IsDBNull(rsMain.Rows(0).Item("IntroducedByAcno")), 0, rsMain.Rows(0).Item("IntroducedByAcno")), Double)
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0).Item("CreatedOn")), DBNull.Value, rsMain.Rows(0).Item("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0).Item("ModifiedOn")), DBNull.Value, rsMain.Rows(0).Item("ModifiedOn"))

            Flag = CType(IIf(IsDBNull(rsMain.Rows(0).Item("Flag")), 0, rsMain.Rows(0).Item("Flag")), Integer)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into dr (the new row when adding, else the first row of rsMain),
    ''' the reverse of FillProperties: zero numbers and an empty Name are stored as null.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("Name") = IIf(Name = "", DBNull.Value, Name)
            ' Unlike the other numbers, a zero here is written as 0 rather than null.
            dr.Item("IntroducedByBranchCode") = IIf(IntroducedByBranchCode = 0, 0, IntroducedByBranchCode)
            dr.Item("IntroducedByAcno") = IIf(IntroducedByAcno = 0, DBNull.Value, IntroducedByAcno)

            ' IsNothing is False for DBNull.Value, so a null date loaded by FillProperties is
            ' written back unchanged.
            dr.Item("CreatedOn") = IIf(IsNothing(CreatedOn), DBNull.Value, CreatedOn)
            dr.Item("ModifiedOn") = IIf(IsNothing(ModifiedOn), DBNull.Value, ModifiedOn)

            ' A Flag of 0 is stored as null and is read back as 0 by FillProperties.
            dr.Item("Flag") = IIf(Flag = 0, DBNull.Value, Flag)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row comes back. With no rows there is no Return, so the
    ''' result is the default False and the properties keep their old values, though rsMain is still
    ''' replaced.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double) As Boolean

        'To be used for returning a single record

        Dim dbIntroducer As dIntroducer

        Try
            dbIntroducer = New dIntroducer
            rsMain = dbIntroducer.GetRecord(AccountID, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dbIntroducer = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim dbIntroducer As dIntroducer

        Try
            dbIntroducer = New dIntroducer

            InsertUpdateRecord = False

            ' Or evaluates both sides. The insert path runs when nothing was loaded or the mode is
            ' Insert: it fetches the table by Acno, then appends a blank row to it.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = dbIntroducer.GetRecord(Acno, Nothing)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' The working date is looked up for BranchCode, so BranchCode must be set before
                ' this call.
                CreatedOn = FetchWorkingDate(BranchCode)
            Else
                dr = rsMain.Rows(0)
                ModifiedOn = FetchWorkingDate(BranchCode)
            End If

            ' Runs after the date stamp so CreatedOn or ModifiedOn goes into the row.
            FillRs()
            InsertUpdateRecord = dbIntroducer.InsertUpdateRecord(rsMain)

            ' Reloads from the first row, so values written as null, such as a zero Acno, come
            ' back as 0.
            FillProperties()
            dbIntroducer = Nothing

            If (InsertUpdateRecord) Then

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dbIntroducer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty table when no rows match, so callers must check for
    ''' Nothing. The Acno parameter shadows the Acno property.
    ''' </summary>
    Public Function GetList(ByRef Acno As Double) As DataTable
        Dim dbIntroducer As dIntroducer

        Dim dt As DataTable
        Dim rsIntroducer As DataTable
        Try
            dbIntroducer = New dIntroducer
            rsIntroducer = dbIntroducer.GetList(Acno)
            If rsIntroducer.Rows.Count = 0 Then
                dt = Nothing
                Return dt
            Else
                dt = rsIntroducer
                Return dt
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)

        Finally
            dbIntroducer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes straight to the data layer and returns its result; this object's properties are not
    ''' touched.
    ''' </summary>
    Public Function RemoveContents(ByRef AcnoID As Double) As Boolean

        Dim dt As dIntroducer

        Try
            dt = New dIntroducer
            Return dt.RemoveContents(AcnoID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)

        Finally
            dt = Nothing

        End Try

    End Function


    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing argument is not used. Rows are cleared before the table is disposed, and
    ''' rsMain is set to Nothing in either case.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

End Class
