' Keeps one NPA provision master record as typed properties and moves it to and from the
' dNPAProvisionMaster data layer. GetRecord fetches a DataTable into rsMain, and FillProperties
' copies its first row into the backing fields. Callers then set properties, and
' InsertUpdateRecord makes sure rsMain is loaded. FillRs then writes the properties into a row,
' which is either the existing first row or a newly added one, and the whole table goes to the
' data layer. The lookup functions each create a fresh data object and return its result, and
' every failure is rethrown through LANVOVEXError. Option Strict Off lets the Object results of
' IIf be assigned to typed properties by late conversion.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bNpaProvisionMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call so a wrapped error names this class along with the method.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bNpaProvisionMaster"

    Dim mvarAuto As Integer
    Dim mvarAcno As Double
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value when the column is null.
    ''' </summary>
    Dim mvarDateofCalculation As Object
    Dim mvarNPACode As Short
    Dim mvarNpaNature As Short
    Dim mvarBaseAmount As Decimal
    Dim mvarProvisionRate As Decimal
    Dim mvarProvision As Decimal
    Dim mvarGlPlAcRef As Double
    Dim mvarStatus As Short
    Dim mvarReversAmount As Decimal
    ''' <summary>
    ''' Object for the same reason as mvarDateofCalculation: FillProperties stores DBNull.Value here
    ''' when the column is null.
    ''' </summary>
    Dim mvarLastDateofRevers As Object
    Dim mvarNetAmount As Decimal
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer

    ''' <summary>
    ''' Table last returned by GetRecord. FillProperties reads it, FillRs writes into it and
    ''' InsertUpdateRecord hands it to the data layer, so all three depend on GetRecord having run
    ''' first.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs is filling. It is either the table's first row or a new detached row.
    ''' </summary>
    Dim dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto

        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value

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

    Public Property DateofCalculation() As Object
        Get
            DateofCalculation = mvarDateofCalculation

        End Get
        Set(ByVal Value As Object)
            mvarDateofCalculation = Value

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

    Public Property NpaNature() As Short
        Get
            NpaNature = mvarNpaNature

        End Get
        Set(ByVal Value As Short)
            mvarNpaNature = Value

        End Set
    End Property

    Public Property BaseAmount() As Decimal
        Get
            BaseAmount = mvarBaseAmount

        End Get
        Set(ByVal Value As Decimal)
            mvarBaseAmount = Value

        End Set
    End Property

    Public Property ProvisionRate() As Decimal
        Get
            ProvisionRate = mvarProvisionRate

        End Get
        Set(ByVal Value As Decimal)
            mvarProvisionRate = Value

        End Set
    End Property

    Public Property Provision() As Decimal
        Get
            Provision = mvarProvision

        End Get
        Set(ByVal Value As Decimal)
            mvarProvision = Value

        End Set
    End Property

    Public Property GlPlAcRef() As Double
        Get
            GlPlAcRef = mvarGlPlAcRef

        End Get
        Set(ByVal Value As Double)
            mvarGlPlAcRef = Value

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

    Public Property ReversAmount() As Decimal
        Get
            ReversAmount = mvarReversAmount

        End Get
        Set(ByVal Value As Decimal)
            mvarReversAmount = Value

        End Set
    End Property

    Public Property LastDateofRevers() As Object
        Get
            LastDateofRevers = mvarLastDateofRevers

        End Get
        Set(ByVal Value As Object)
            mvarLastDateofRevers = Value

        End Set
    End Property

    Public Property NetAmount() As Decimal
        Get
            NetAmount = mvarNetAmount

        End Get
        Set(ByVal Value As Decimal)
            mvarNetAmount = Value

        End Set
    End Property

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
    ''' Reads only row 0, so rsMain must hold at least one row; GetRecord checks this before
    ''' calling. Numeric columns that are null become 0 and the two date columns become
    ''' DBNull.Value. For example, a null NpaCode leaves NPACode at 0.
    ''' </summary>
    Private Sub FillProperties()

        Try

            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            DateofCalculation = IIf(IsDBNull(rsMain.Rows(0)("DateofCalculation")), System.DBNull.Value, rsMain.Rows(0)("DateofCalculation"))
            NPACode = IIf(IsDBNull(rsMain.Rows(0)("NpaCode")), 0, rsMain.Rows(0)("NpaCode"))
            NpaNature = IIf(IsDBNull(rsMain.Rows(0)("NpaNature")), 0, rsMain.Rows(0)("NpaNature"))
            BaseAmount = IIf(IsDBNull(rsMain.Rows(0)("BaseAmount")), 0, rsMain.Rows(0)("BaseAmount"))
            ProvisionRate = IIf(IsDBNull(rsMain.Rows(0)("ProvisionRate")), 0, rsMain.Rows(0)("ProvisionRate"))
            Provision = IIf(IsDBNull(rsMain.Rows(0)("Provision")), 0, rsMain.Rows(0)("Provision"))
            GlPlAcRef = IIf(IsDBNull(rsMain.Rows(0)("GlPlAcRef")), 0, rsMain.Rows(0)("GlPlAcRef"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            ReversAmount = IIf(IsDBNull(rsMain.Rows(0)("ReversAmount")), 0, rsMain.Rows(0)("ReversAmount"))
            LastDateofRevers = IIf(IsDBNull(rsMain.Rows(0)("LastDateofRevers")), System.DBNull.Value, rsMain.Rows(0)("LastDateofRevers"))
            NetAmount = IIf(IsDBNull(rsMain.Rows(0)("NetAmount")), 0, rsMain.Rows(0)("NetAmount"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Has no Try block of its own, so a bad column name or conversion fails inside
    ''' InsertUpdateRecord and is wrapped there.
    ''' </summary>
    Private Sub FillRs()

        ' An empty table gets a new detached row, and otherwise the existing first row is
        ' overwritten in place, so at most one row is ever written.
        If rsMain.Rows.Count = 0 Then dr = rsMain.NewRow() Else dr = rsMain.Rows(0)

        With rsMain
            dr("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)

            dr("Acno") = IIf(Acno = 0, 0, Acno)

            dr("DateofCalculation") = DateofCalculation

            ' A zero code is stored as 1, so an NPACode of 0 reloads as 1 after a save. NpaNature
            ' and Status follow the same rule.
            dr("NpaCode") = IIf(NPACode = 0, 1, NPACode)

            dr("NpaNature") = IIf(NpaNature = 0, 1, NpaNature)

            dr("BaseAmount") = IIf(BaseAmount = 0, 0, BaseAmount)

            dr("ProvisionRate") = IIf(ProvisionRate = 0, 0, ProvisionRate)

            dr("Provision") = IIf(Provision = 0, 0, Provision)

            dr("GlPlAcRef") = IIf(GlPlAcRef = 0, 0, GlPlAcRef)

            dr("Status") = IIf(Status = 0, 1, Status)

            dr("ReversAmount") = IIf(ReversAmount = 0, 0, ReversAmount)

            ' Nothing becomes DBNull.Value, and a DBNull already loaded by FillProperties passes
            ' through unchanged.
            dr("LastDateofRevers") = IIf(IsNothing(LastDateofRevers), System.DBNull.Value, LastDateofRevers)

            dr("NetAmount") = IIf(NetAmount = 0, 0, NetAmount)

            ' A zero operator or supervisor is saved as DBNull, which FillProperties turns back
            ' into 0 on the next load.
            dr("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)

            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)

        End With

        ' Only a newly created row needs adding; a row taken from Rows(0) already belongs to the
        ' table.
        If dr.RowState = DataRowState.Detached Then rsMain.Rows.Add(dr)

    End Sub

    ''' <summary>
    ''' Passes the working date, account number and provision nature straight to the data layer and
    ''' returns its number unchanged.
    ''' </summary>
    Public Function GetAutoNo(ByRef WorkingDate As Date, ByRef Acno As Double, ByRef ProNature As Short) As Integer

        Dim objData As dNPAProvisionMaster

        Try

            objData = New dNPAProvisionMaster

            GetAutoNo = objData.GetAutoNo(WorkingDate, Acno, ProNature)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Forwards the account number and NPA nature to the data layer and returns whatever number it
    ''' reports.
    ''' </summary>
    Public Function getPrevProvisionAuto(ByRef Acno As Double, ByRef NpaNature As Short) As Integer

        Dim objData As dNPAProvisionMaster

        Try

            objData = New dNPAProvisionMaster

            getPrevProvisionAuto = objData.getPrevProvisionAuto(Acno, NpaNature)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getPrevProvisionAuto", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' On True, the properties reflect the fetched row. On False, the properties keep their old
    ''' values but rsMain now holds the empty result, which lets FillRs add a new row.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Integer) As Boolean

        Dim objData As dNPAProvisionMaster

        Try

            objData = New dNPAProvisionMaster

            ' The second argument is passed as Nothing.
            rsMain = objData.GetRecord(PrimKey, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's next number as is; this class does not assign it to Auto_Renamed.
    ''' </summary>
    Public Function getNextAuto() As Integer

        Dim objData As dNPAProvisionMaster

        Try

            objData = New dNPAProvisionMaster

            getNextAuto = objData.getNextAuto

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's success flag. Exceptions are wrapped rather than turned into False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objData As dNPAProvisionMaster

        Try

            objData = New dNPAProvisionMaster

            ' Fetching by Auto_Renamed gives rsMain the table's columns before FillRs runs. If a
            ' row with that key exists, GetRecord also reloads every property from it, so values
            ' set earlier by the caller are replaced. If no row exists, the table is empty and
            ' FillRs adds one.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(Auto_Renamed)
            End If

            FillRs()

            Dim blnSuccess As Boolean

            ' The full table, including the filled row, goes to the data layer in one call.
            blnSuccess = objData.InsertUpdateRecord(rsMain)

            InsertUpdateRecord = blnSuccess

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

End Class
