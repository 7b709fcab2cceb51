' Holds one client query record as properties and moves it to and from a single-row DataTable from
' the CBSData.dClientQueryMst data layer. GetRecord fills rsMain and copies row 0 into the
' properties. InsertUpdateRecord writes the properties into row 0, saves the table and reloads
' from it on success. rsMain is the shared state, so an update acts on the row left by the last
' load or insert. The zero-to-null rule covers only some columns, so some values change on a
' load-and-save round trip. A second GetList passes an account number and a customer number to the
' data layer.
Option Explicit On

Public Class bClientQueryMst
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClientQueryMst"
    ''' <summary>
    ''' Table from the last GetRecord or insert; only row 0 is used, and it persists between calls.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to the Trn0551 business message when GetRecord finds no row; it is never cleared on
    ''' success.
    ''' </summary>
    Public strError As String

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarCustomerNo As Integer
    Private mvarRemarks As String
    ''' <summary>
    ''' This and the other two date fields below are Object, not Date, and hold whatever
    ''' GetDateForDB returns for their column; DeleteDate alone is a Date and so can never hold
    ''' DBNull.
    ''' </summary>
    Private mvarEntryDateTime As Object
    Private mvarEntryNode As Integer
    Private mvarQueryDate As Object
    Private mvarSolveDate As Object
    Private mvarOpr As Integer
    Private mvarSolveBy As String
    Private mvarOptionID As Integer
    Private mvarBankOfficer As Integer
    Private mvarBankManager As Integer
    Private mvarBankCompliance As String
    Private mvarStatus As Short
    Private mvarDeleteBy As Integer
    Private mvarDeleteDate As Date
    Private mvarInspAuto As Integer
    Private mvarAuditType As Short
    Private _ObjData As New CBSData.dClientQueryMst
    Public Property Auto() As Int32
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Int32
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property CustomerNo() As Int32
        Get
            Return mvarCustomerNo
        End Get
        Set(ByVal Value As Int32)
            mvarCustomerNo = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Public Property EntryDateTime() As Object
        Get
            Return mvarEntryDateTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryDateTime = Value
        End Set
    End Property
    Public Property EntryNode() As Int32
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal Value As Int32)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property QueryDate() As Object
        Get
            Return mvarQueryDate
        End Get
        Set(ByVal Value As Object)
            mvarQueryDate = Value
        End Set
    End Property
    Public Property SolveDate() As Object
        Get
            Return mvarSolveDate
        End Get
        Set(ByVal Value As Object)
            mvarSolveDate = Value
        End Set
    End Property
    Public Property Opr() As Int32
        Get
            Return mvarOpr
        End Get
        Set(ByVal Value As Int32)
            mvarOpr = Value
        End Set
    End Property
    Public Property SolveBy() As String
        Get
            Return mvarSolveBy
        End Get
        Set(ByVal Value As String)
            mvarSolveBy = Value
        End Set
    End Property
    Public Property OptionID() As Int32
        Get
            Return mvarOptionID
        End Get
        Set(ByVal Value As Int32)
            mvarOptionID = Value
        End Set
    End Property
    Public Property BankOfficer() As Int32
        Get
            Return mvarBankOfficer
        End Get
        Set(ByVal Value As Int32)
            mvarBankOfficer = Value
        End Set
    End Property
    Public Property BankManager() As Int32
        Get
            Return mvarBankManager
        End Get
        Set(ByVal Value As Int32)
            mvarBankManager = Value
        End Set
    End Property
    Private ReadOnly Property ObjData() As CBSData.dClientQueryMst
        Get
            Return _ObjData
        End Get
    End Property
    Public Property BankCompliance() As String
        Get
            Return mvarBankCompliance
        End Get
        Set(ByVal Value As String)
            mvarBankCompliance = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property DeleteBy() As Int32
        Get
            Return mvarDeleteBy
        End Get
        Set(ByVal Value As Int32)
            mvarDeleteBy = Value
        End Set
    End Property
    Public Property DeleteDate() As Date
        Get
            Return mvarDeleteDate
        End Get
        Set(ByVal Value As Date)
            mvarDeleteDate = Value
        End Set
    End Property
    Public Property InspAuto() As Int32
        Get
            Return mvarInspAuto
        End Get
        Set(ByVal Value As Int32)
            mvarInspAuto = Value
        End Set
    End Property
    Public Property AuditType() As Short
        Get
            Return mvarAuditType
        End Get
        Set(ByVal Value As Short)
            mvarAuditType = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 into the properties; DBNull becomes 0 for numbers and an empty string for text.
    ''' The Object that IIf returns is converted implicitly to each property's type, for example to
    ''' Short for Status and AuditType.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                    AcNo = IIf(IsDBNull(.Item("AcNo")), 0, .Item("AcNo"))
                    CustomerNo = IIf(IsDBNull(.Item("CustomerNo")), 0, .Item("CustomerNo"))
                    Remarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                    EntryDateTime = GetDateForDB(.Item("EntryDateTime"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    QueryDate = GetDateForDB(.Item("QueryDate"))
                    SolveDate = GetDateForDB(.Item("SolveDate"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    SolveBy = IIf(IsDBNull(.Item("SolveBy")), "", .Item("SolveBy"))
                    OptionID = IIf(IsDBNull(.Item("OptionID")), 0, .Item("OptionID"))
                    BankOfficer = IIf(IsDBNull(.Item("BankOfficer")), 0, .Item("BankOfficer"))
                    BankManager = IIf(IsDBNull(.Item("BankManager")), 0, .Item("BankManager"))
                    BankCompliance = IIf(IsDBNull(.Item("BankCompliance")), "", .Item("BankCompliance"))
                    Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                    DeleteBy = IIf(IsDBNull(.Item("DeleteBy")), 0, .Item("DeleteBy"))
                    ' The only column read through GetDateFromDB rather than GetDateForDB; its
                    ' result has to fit the non-nullable Date property.
                    DeleteDate = GetDateFromDB(.Item("DeleteDate"))
                    InspAuto = IIf(IsDBNull(.Item("InspAuto")), 0, .Item("InspAuto"))
                    AuditType = IIf(IsDBNull(.Item("AuditType")), 0, .Item("AuditType"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0, which must already exist. Numeric columns from Auto
    ''' through OptionID turn 0 into DBNull, but the block from BankOfficer on is written without
    ''' that check.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Item("CustomerNo") = IIf(CustomerNo = 0, DBNull.Value, CustomerNo)
                ' Remarks and SolveBy keep an empty string, so a column that was DBNull comes back
                ' as an empty string after a load and save: null is read as "", and "" is written.
                .Item("Remarks") = IIf(Remarks = "", "", Remarks)
                .Item("EntryDateTime") = GetDateForDB(EntryDateTime)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("QueryDate") = GetDateForDB(QueryDate)
                .Item("SolveDate") = GetDateForDB(SolveDate)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("SolveBy") = IIf(SolveBy = "", "", SolveBy)
                .Item("OptionID") = IIf(OptionID = 0, DBNull.Value, OptionID)
                ' Written without the zero check: a DBNull column loads as 0 and is saved back as
                ' 0, not null. The same holds for BankManager, Status, DeleteBy, InspAuto and
                ' AuditType.
                .Item("BankOfficer") = BankOfficer
                .Item("BankManager") = BankManager
                ' Unlike Remarks, an empty BankCompliance is written as DBNull, so null loads as
                ' "" and is saved as null again.
                .Item("BankCompliance") = IIf(BankCompliance = "", DBNull.Value, BankCompliance)
                .Item("Status") = Status
                .Item("DeleteBy") = DeleteBy
                ' The Date property goes back through GetDateForDB, the same helper used for the
                ' Object date fields.
                .Item("DeleteDate") = GetDateForDB(DeleteDate)
                .Item("InspAuto") = InspAuto
                .Item("AuditType") = AuditType
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = ObjData.GetRecord(pAuto, Nothing)
            ' No table or no row: strError gets Trn0551 and False is returned, leaving the
            ' previous properties in place while rsMain holds what was just returned.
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
    Public Function InsertUpdateRecord(ByVal UpDateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            ' A new table has no row 0, so update mode depends on an earlier GetRecord having
            ' loaded one.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpDateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The result is ignored and strError may be set here; the call replaces rsMain
                ' with the data layer's table for key 0, and a new empty row is added to it for
                ' FillRs to fill.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' Data layer errors are rethrown wrapped by LANVOVEXError with this method's name. A False
            ' result leaves the properties untouched.
            InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)
            ' Reload from the saved row so the properties reflect whatever the data layer left
            ' there.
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
            GetList = ObjData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Both numbers are passed unchanged to the data layer's two-argument GetList. They are Long
    ''' here, whereas the AcNo property is Double and CustomerNo is Int32.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Long, ByVal pCustNo As Long) As DataTable
        GetList = Nothing
        Try
            GetList = ObjData.GetList(pAcNo, pCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
