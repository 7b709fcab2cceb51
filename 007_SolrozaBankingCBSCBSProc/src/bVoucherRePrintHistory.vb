' Holds one voucher reprint history record as properties and reads and writes it through the
' dVoucherRePrintHistory data layer. GetRecord loads a table into rsMain by its Auto value and
' copies row 0 into the properties. InsertUpdateRecord copies the properties into row 0 with
' FillRs and passes the table to the data layer. On Insert a blank row is added first, so both
' modes write through row 0 of rsMain.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bVoucherRePrintHistory
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVoucherRePrintHistory"
    ''' <summary>
    ''' Table from the last GetRecord. Its row 0 is read by FillProperties and written by FillRs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to the Trn0551 business message when GetRecord finds no row.
    ''' </summary>
    Public strError As String
    Private m_objData As New dVoucherRePrintHistory
    Private mvarAuto As Integer 'local copy
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Private mvarAcno As Double 'local copy
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Private mvarType As Integer 'local copy
    Public Property Type() As Integer
        Get
            Type = mvarType
        End Get
        Set(ByVal Value As Integer)
            mvarType = Value
        End Set
    End Property
    Private mvarOpr As Integer 'local copy
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Private mvarEntryNode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Private mvarEntryTime As Object 'local copy
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Private ReadOnly Property objData() As dVoucherRePrintHistory
        Get
            objData = m_objData
        End Get
    End Property
    ''' <summary>
    ''' DBNull becomes 0 for each numeric field. EntryTime passes through GetDateForDB here just as
    ''' it does in FillRs.
    ''' </summary>
    Private Sub FillProperties()
        If rsMain Is Nothing = False Then
            With rsMain.Rows(0)
                Try
                    Auto = IIf(IsDBNull(.Item("Auto")) = True, 0, .Item("Auto"))
                    Acno = IIf(IsDBNull(.Item("Acno")) = True, 0, .Item("Acno"))
                    Type = IIf(IsDBNull(.Item("Type")) = True, 0, .Item("Type"))
                    Opr = IIf(IsDBNull(.Item("Opr")) = True, 0, .Item("Opr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")) = True, 0, .Item("EntryNode"))
                    EntryTime = GetDateForDB(.Item("EntryTime"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes row 0 without checking rsMain, so a row must already exist. Every numeric property
    ''' equal to 0, Auto included, is stored as DBNull. For example, a new record with Auto 0 sends
    ''' a null Auto to the data layer.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows.Item(0)
                .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Item("Type") = IIf(Type = 0, DBNull.Value, Type)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("EntryTime") = GetDateForDB(EntryTime)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False with strError set when the data layer gives Nothing or no rows; otherwise row
    ''' 0 fills the properties.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pAuto)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            ' Insert relies on GetRecord(0) leaving the table with its columns and no rows, so
            ' that the blank row added next is row 0, the one FillRs fills.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' On success the properties are reread from row 0, so they reflect the table as the
            ' data layer left it.
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
