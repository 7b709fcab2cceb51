' Maps one mobile-banking registration between a DataTable row and typed properties, and persists
' it through dMobile. GetRecord fetches rows for a mobile number into rsMain and copies the first
' row into the properties with FillProperties. InsertUpdateRecord copies the properties back into
' the first row with FillRs and hands the whole table to dMobile. rsMain and dr are shared by
' these methods, so an update relies on an earlier GetRecord having loaded a row. Option Strict
' Off lets the Object results of IIf be assigned to the typed properties by implicit conversion.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bMobile
    Inherits BusinessCommon
    ''' <summary>
    ''' Holds one mobile-banking registration and the DataTable it was loaded into. The module name
    ''' is passed to LANVOVEXError so wrapped errors name this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMobile"

    ''' <summary>
    ''' Each mvar field backs the property of the same name; nothing but the property and the fill
    ''' routines touches them.
    ''' </summary>
    Private mvarMobileNo As String
    Private mvarActivationDate As Object
    ''' <summary>
    ''' Account numbers use 0 for "no account". FillProperties turns NULL into 0, and FillRs turns 0
    ''' back into NULL, so a real account number of 0 cannot be stored.
    ''' </summary>
    Private mvarPrimaryAcno As Double
    Private mvarSecondaryAcno1 As Double
    Private mvarSecondaryAcno2 As Double
    Private mvarSecondaryAcno3 As Double
    Private mvarSecondaryAcno4 As Double
    Private mvarSecondaryAcno5 As Double
    Private mvarActivationRemarks As String
    Private mvarStatus As String
    Private mvarDeActivationDate As Object
    Private mvarDeActivationRemarks As String
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value as FillProperties loads it, or Nothing before any
    ''' load; FillRs sends either to the column as DBNull.
    ''' </summary>
    Private mvarEntryTime As Object
    Private mvarEntryNode As Short
    Private mvarAuthorisationTime As Object
    Private mvarAuthorisationNode As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short

    Public Property MobileNo() As String
        Get
            MobileNo = mvarMobileNo
        End Get
        Set(ByVal Value As String)
            mvarMobileNo = Value
        End Set
    End Property


    Public Property ActivationDate() As Object
        Get
            ActivationDate = mvarActivationDate
        End Get
        Set(ByVal Value As Object)
            mvarActivationDate = Value
        End Set
    End Property


    Public Property PrimaryAcno() As Double
        Get
            PrimaryAcno = mvarPrimaryAcno
        End Get
        Set(ByVal Value As Double)
            mvarPrimaryAcno = Value
        End Set
    End Property


    Public Property SecondaryAcno1() As Double
        Get
            SecondaryAcno1 = mvarSecondaryAcno1
        End Get
        Set(ByVal Value As Double)
            mvarSecondaryAcno1 = Value
        End Set
    End Property


    Public Property SecondaryAcno2() As Double
        Get
            SecondaryAcno2 = mvarSecondaryAcno2
        End Get
        Set(ByVal Value As Double)
            mvarSecondaryAcno2 = Value
        End Set
    End Property


    Public Property SecondaryAcno3() As Double
        Get
            SecondaryAcno3 = mvarSecondaryAcno3
        End Get
        Set(ByVal Value As Double)
            mvarSecondaryAcno3 = Value
        End Set
    End Property


    Public Property SecondaryAcno4() As Double
        Get
            SecondaryAcno4 = mvarSecondaryAcno4
        End Get
        Set(ByVal Value As Double)
            mvarSecondaryAcno4 = Value
        End Set
    End Property


    Public Property SecondaryAcno5() As Double
        Get
            SecondaryAcno5 = mvarSecondaryAcno5
        End Get
        Set(ByVal Value As Double)
            mvarSecondaryAcno5 = Value
        End Set
    End Property


    Public Property ActivationRemarks() As String
        Get
            ActivationRemarks = mvarActivationRemarks
        End Get
        Set(ByVal Value As String)
            mvarActivationRemarks = Value
        End Set
    End Property


    Public Property Status() As String
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As String)
            mvarStatus = Value
        End Set
    End Property


    Public Property DeActivationDate() As Object
        Get
            DeActivationDate = mvarDeActivationDate
        End Get
        Set(ByVal Value As Object)
            mvarDeActivationDate = Value
        End Set
    End Property


    Public Property DeActivationRemarks() As String
        Get
            DeActivationRemarks = mvarDeActivationRemarks
        End Get
        Set(ByVal Value As String)
            mvarDeActivationRemarks = Value
        End Set
    End Property


    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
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


    Public Property AuthorisationTime() As Object
        Get
            AuthorisationTime = mvarAuthorisationTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationTime = Value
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
    ''' Backs the column named "Operator"; that word is a Visual Basic keyword, so the property
    ''' carries a different name.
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


    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property


    ''' <summary>
    ''' Table from the last GetRecord call; FillRs and InsertUpdateRecord write into it, and it is
    ''' what gets handed to dMobile for saving.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being written; InsertUpdateRecord points it at a newly added row, but FillRs always
    ''' resets it to Rows(0).
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Reads only the first row, so the caller must have checked that rsMain has rows. Every column
    ''' named here must exist in the table, or the lookup throws and the error is wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With Me
                ' IIf evaluates both branches, so each column is read even when it is NULL. NULL
                ' text becomes "" and NULL numbers become 0; for example, a NULL PrimaryAcno loads
                ' as 0.
                .MobileNo = IIf(IsDBNull(rsMain.Rows(0)("MobileNo")), "", rsMain.Rows(0)("MobileNo"))
                .ActivationDate = GetDateForDB(rsMain.Rows(0)("ActivationDate"))
                .PrimaryAcno = IIf(IsDBNull(rsMain.Rows(0)("PrimaryAcno")), 0, rsMain.Rows(0)("PrimaryAcno"))
                .SecondaryAcno1 = IIf(IsDBNull(rsMain.Rows(0)("SecondaryAcno1")), 0, rsMain.Rows(0)("SecondaryAcno1"))
                .SecondaryAcno2 = IIf(IsDBNull(rsMain.Rows(0)("SecondaryAcno2")), 0, rsMain.Rows(0)("SecondaryAcno2"))
                .SecondaryAcno3 = IIf(IsDBNull(rsMain.Rows(0)("SecondaryAcno3")), 0, rsMain.Rows(0)("SecondaryAcno3"))
                .SecondaryAcno4 = IIf(IsDBNull(rsMain.Rows(0)("SecondaryAcno4")), 0, rsMain.Rows(0)("SecondaryAcno4"))
                .SecondaryAcno5 = IIf(IsDBNull(rsMain.Rows(0)("SecondaryAcno5")), 0, rsMain.Rows(0)("SecondaryAcno5"))
                .ActivationRemarks = IIf(IsDBNull(rsMain.Rows(0)("ActivationRemarks")), "", rsMain.Rows(0)("ActivationRemarks"))
                .Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), "", rsMain.Rows(0)("Status"))
                .DeActivationDate = GetDateForDB(rsMain.Rows(0)("DeActivationDate"))
                .DeActivationRemarks = IIf(IsDBNull(rsMain.Rows(0)("DeActivationRemarks")), "", rsMain.Rows(0)("DeActivationRemarks"))
                ' The time columns keep DBNull instead of a default, so a NULL time survives a
                ' load and save unchanged.
                .EntryTime = IIf(IsDBNull(rsMain.Rows(0)("EntryTime")), System.DBNull.Value, rsMain.Rows(0)("EntryTime"))
                .EntryNode = IIf(IsDBNull(rsMain.Rows(0)("EntryNode")), 0, rsMain.Rows(0)("EntryNode"))
                .AuthorisationTime = IIf(IsDBNull(rsMain.Rows(0)("AuthorisationTime")), System.DBNull.Value, rsMain.Rows(0)("AuthorisationTime"))
                .AuthorisationNode = IIf(IsDBNull(rsMain.Rows(0)("AuthorisationNode")), 0, rsMain.Rows(0)("AuthorisationNode"))
                .Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
                .Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
                .Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
            End With
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and g_modName, so callers see
            ' which step failed.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: "" and 0 are written as DBNull. A SecondaryAcno3 of 0 ends up
    ''' NULL in the row, not 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Always targets the first row, whatever dr pointed to before. On the insert path this
            ' is the row just added only when the table held no rows beforehand.
            dr = rsMain.Rows(0)
            dr("MobileNo") = IIf(MobileNo = "", System.DBNull.Value, MobileNo)
            dr("ActivationDate") = GetDateForDB(ActivationDate)
            dr("PrimaryAcno") = IIf(PrimaryAcno = 0, System.DBNull.Value, PrimaryAcno)
            dr("SecondaryAcno1") = IIf(SecondaryAcno1 = 0, System.DBNull.Value, SecondaryAcno1)
            dr("SecondaryAcno2") = IIf(SecondaryAcno2 = 0, System.DBNull.Value, SecondaryAcno2)
            dr("SecondaryAcno3") = IIf(SecondaryAcno3 = 0, System.DBNull.Value, SecondaryAcno3)
            dr("SecondaryAcno4") = IIf(SecondaryAcno4 = 0, System.DBNull.Value, SecondaryAcno4)
            dr("SecondaryAcno5") = IIf(SecondaryAcno5 = 0, System.DBNull.Value, SecondaryAcno5)
            dr("ActivationRemarks") = IIf(ActivationRemarks = "", System.DBNull.Value, ActivationRemarks)
            dr("Status") = IIf(Status = "", System.DBNull.Value, Status)
            dr("DeActivationDate") = GetDateForDB(DeActivationDate)
            dr("DeActivationRemarks") = IIf(DeActivationRemarks = "", System.DBNull.Value, DeActivationRemarks)
            ' DBNull is not Nothing, so a loaded DBNull takes the else branch; it is written
            ' unchanged, which still stores NULL.
            dr("EntryTime") = IIf(IsNothing(EntryTime), System.DBNull.Value, EntryTime)
            dr("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            dr("AuthorisationTime") = IIf(IsNothing(AuthorisationTime), System.DBNull.Value, AuthorisationTime)
            dr("AuthorisationNode") = IIf(AuthorisationNode = 0, System.DBNull.Value, AuthorisationNode)
            dr("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            dr("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row comes back. With zero rows it returns False and
    ''' leaves the properties as they were, though rsMain is still replaced.
    ''' </summary>
    Public Function GetRecord(ByVal strMobileNo As String) As Boolean

        Dim dMobile As dMobile
        Try
            dMobile = New dMobile
            rsMain = dMobile.GetRecord(strMobileNo, Nothing)
            ' A nonzero row count converts to True under Option Strict Off; zero skips the copy.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Releases the data-access object whether or not the lookup threw.
            dMobile = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the result of dMobile.InsertUpdateRecord for the whole table. Errors are wrapped by
    ''' LANVOVEXError and rethrown.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim dMobile As dMobile
        Try
            dMobile = New dMobile
            ' Insert mode, or no table loaded yet, takes the new-row path; otherwise the loaded
            ' Rows(0) is overwritten in place. Or evaluates both operands, which is harmless here.
            If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain with the lookup for mobile number "0" to get a table with the
                ' right columns. When no rows match, the properties set by the caller are left
                ' alone, because FillProperties is skipped.
                GetRecord(0)
                ' Only the new-row path stamps EntryTime with the local clock; an update keeps the
                ' time loaded from the record.
                EntryTime = Now
                dr = rsMain.NewRow()
                ' The new row must be in the table before FillRs runs, since FillRs writes through
                ' Rows(0).
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The whole table is passed, and its result is returned as is with no retry.
            Dim bRet As Boolean = dMobile.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = bRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dMobile = Nothing
        End Try

    End Function

End Class
