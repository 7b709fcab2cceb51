' Holds one row from dRecoveryAllotment as typed properties and copies it between those properties
' and a DataTable. GetRecord fetches the row by its Auto key into rsMain and copies row 0 into the
' properties. InsertUpdateRecord copies the properties back into row 0 of that same table, passes
' the whole table to the data object, and refreshes the properties if the save succeeds. Both
' directions work on rsMain.Rows(0), so an update needs a successful GetRecord first, while an
' insert appends its own blank row. Errors are rewrapped through LANVOVEXError with the method
' name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bRecoveryAllotment
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRecoveryAllotment"

    ''' <summary>
    ''' Table from the last GetRecord call. FillProperties and FillRs touch only its first row, and
    ''' InsertUpdateRecord hands the whole table to the data object.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Set to a business message when GetRecord finds no row. It is never cleared on success, so it
    ''' is meaningful only after a False result.
    ''' </summary>
    Public strError As String

    ''' <summary>
    ''' Key of the loaded row. FillRs never writes it, so on update the Auto column keeps the value
    ''' GetRecord loaded.
    ''' </summary>
    Private mvarAuto As Integer
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Private mvarBranchcode As Integer
    Public Property Branchcode() As Integer
        Get
            Branchcode = mvarBranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchcode = Value
        End Set
    End Property

    Private mvarEmpCode As Integer
    Public Property EmpCode() As Integer
        Get
            EmpCode = mvarEmpCode
        End Get
        Set(ByVal Value As Integer)
            mvarEmpCode = Value
        End Set
    End Property

    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Private mvarbalance As Decimal
    Public Property balance() As Decimal
        Get
            balance = mvarbalance
        End Get
        Set(ByVal Value As Decimal)
            mvarbalance = Value
        End Set
    End Property

    Private mvarRecMonth As Short
    Public Property RecMonth() As Short
        Get
            RecMonth = mvarRecMonth
        End Get
        Set(ByVal Value As Short)
            mvarRecMonth = Value
        End Set
    End Property

    Private mvarRecyear As Short
    Public Property Recyear() As Short
        Get
            Recyear = mvarRecyear
        End Get
        Set(ByVal Value As Short)
            mvarRecyear = Value
        End Set
    End Property

    Private mvarRecoveryTarget As Decimal
    Public Property RecoveryTarget() As Decimal
        Get
            RecoveryTarget = mvarRecoveryTarget
        End Get
        Set(ByVal Value As Decimal)
            mvarRecoveryTarget = Value
        End Set
    End Property

    Private mvarOpr As Short
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property

    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Data object created with this instance and reused by every call. The ReadOnly property below
    ''' only hands it out.
    ''' </summary>
    Private _ObjData As New dRecoveryAllotment()
    Private ReadOnly Property ObjData() As dRecoveryAllotment
        Get
            ObjData = _ObjData
        End Get
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into 0. It does nothing when
    ''' rsMain is Nothing. An empty table would throw on Rows(0), which is why GetRecord checks the
    ''' row count first.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    ' IIf evaluates both arguments and returns Object, and the assignment converts
                    ' that to the property type at run time. A column value out of range, such as
                    ' 40000 for the Short RecMonth, throws here and is rethrown through LANVOVEXError.
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    Branchcode = IIf(IsDBNull(.Item("Branchcode")), 0, .Item("Branchcode"))
                    EmpCode = IIf(IsDBNull(.Item("EmpCode")), 0, .Item("EmpCode"))
                    Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                    balance = IIf(IsDBNull(.Item("balance")), 0, .Item("balance"))
                    RecMonth = IIf(IsDBNull(.Item("RecMonth")), 0, .Item("RecMonth"))
                    Recyear = IIf(IsDBNull(.Item("Recyear")), 0, .Item("Recyear"))
                    RecoveryTarget = IIf(IsDBNull(.Item("RecoveryTarget")), 0, .Item("RecoveryTarget"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: every zero property is stored as DBNull. FillProperties reads
    ''' DBNull back as 0, so a round trip keeps the value. For example, RecMonth 0 becomes NULL in
    ''' the row and returns as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("Branchcode") = IIf(Branchcode = 0, DBNull.Value, Branchcode)
                .Item("EmpCode") = IIf(EmpCode = 0, DBNull.Value, EmpCode)
                .Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Item("balance") = IIf(balance = 0, DBNull.Value, balance)
                .Item("RecMonth") = IIf(RecMonth = 0, DBNull.Value, RecMonth)
                .Item("Recyear") = IIf(Recyear = 0, DBNull.Value, Recyear)
                .Item("RecoveryTarget") = IIf(RecoveryTarget = 0, DBNull.Value, RecoveryTarget)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with strError set when the data object gives back Nothing or an empty table.
    ''' Returns True only after the properties are filled from the first row.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = ObjData.GetRecord(pAuto, Nothing)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For Update this reuses the table GetRecord left in rsMain. For Insert it builds a table with
    ''' a fresh row. A False result from the data object is returned as is, with the properties left
    ''' unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpDateMode As DataUpdateEnum) As Boolean
        Dim blnFlag As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable()
            End If
            If UpDateMode = DataUpdateEnum.Insert Then
                ' The Boolean result and any strError are ignored. The call only serves to leave
                ' the table for key 0 in rsMain. FillRs writes Rows(0), so the appended row is the
                ' one filled only when that table holds no rows.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            blnFlag = ObjData.InsertUpdateRecord(rsMain)

            If blnFlag Then
                ' Re-reads row 0 after saving so the properties match the row as the data object
                ' left it.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

        Return blnFlag
    End Function
End Class
