Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Holds one subsidy record per account number as properties, mirrored to and from the first
''' row of rsMain. Failures surface either as exceptions wrapped by LANVOVEXError or as a False
''' result with a message in strError.
''' </summary>
Public Class bSubsidyDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name to identify where an error was raised.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bsubsidyDetails"

    'local variable(s) to hold property value(s)
    Private mvarAcNo As Double 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarSubsidyScheme As Short 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarAmountCrInd As Short 'local copy
    ''' <summary>
    ''' Date fields are Object so they can hold DBNull.Value for a missing date.
    ''' </summary>
    Private mvarSubsidyAdjDate As Object 'local copy
    Private mvarRefDepositNo As String 'local copy
    Private mvarInterestRate As Decimal 'local copy
    Private mvarInterestType As Short 'local copy
    Private mvarStartDate As Object 'local copy
    Private mvarDueDate As Object 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarReceiveAmount As Decimal 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarEntryDate As Object 'local copy
    Private mvarCorrOpr As Integer 'local copy
    Private mvarCorrSpr As Integer 'local copy
    Private mvarCorrNode As Integer 'local copy
    Private mvarCorrDate As Object 'local copy
    Private mvarForFeightAmount As Decimal 'local copy
    Private mvarForfeightDate As Object 'local copy
    Private mvarForfeightRemarks As String 'local copy
    Private mvarFFAuthorised As Short 'local copy
    Private mvarFFOperator As Integer 'local copy
    Private mvarFFSupervisor As Integer 'local copy
    Private mvarFFAuthoNode As Integer 'local copy
    Private mvarFFEntryDate As Object 'local copy
    Private mvarInspectionDate As Object 'local copy
    Private mvarInspectionBy As String 'local copy
    Private mvarInspectionRemarks As String 'local copy
    Private mvarInspAuthorised As Short 'local copy
    Private mvarInspOpr As Integer 'local copy
    Private mvarInspSpr As Integer 'local copy
    Private mvarInspNode As Integer 'local copy
    Private mvarInspDate As Object 'local copy
    Private mvarNonTDRefAcNo As Double


    Public Property AcNo() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarAcNo = value
        End Set
    End Property


    Public Property BranchCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarBranchCode = value
        End Set
    End Property


    Public Property SubsidyScheme() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            SubsidyScheme = mvarSubsidyScheme
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarSubsidyScheme = value
        End Set
    End Property


    Public Property Amount() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarAmount = value
        End Set
    End Property


    Public Property AmountCrInd() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            AmountCrInd = mvarAmountCrInd
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarAmountCrInd = value
        End Set
    End Property


    Public Property SubsidyAdjDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            SubsidyAdjDate = mvarSubsidyAdjDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarSubsidyAdjDate = value
        End Set
    End Property


    Public Property RefDepositNo() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            RefDepositNo = mvarRefDepositNo
        End Get
        Set(ByVal value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarRefDepositNo = value
        End Set
    End Property


    Public Property InterestRate() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InterestRate = mvarInterestRate
        End Get
        Set(ByVal value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInterestRate = value
        End Set
    End Property


    Public Property InterestType() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InterestType = mvarInterestType
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInterestType = value
        End Set
    End Property


    Public Property StartDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            StartDate = mvarStartDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarStartDate = value
        End Set
    End Property


    Public Property DueDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            DueDate = mvarDueDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarDueDate = value
        End Set
    End Property


    Public Property Remarks() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarRemarks = value
        End Set
    End Property


    Public Property Status() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarStatus = value
        End Set
    End Property


    Public Property ReceiveAmount() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            ReceiveAmount = mvarReceiveAmount
        End Get
        Set(ByVal value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarReceiveAmount = value
        End Set
    End Property


    Public Property Authorised() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarAuthorised = value
        End Set
    End Property


    ''' <summary>
    ''' Operator is a reserved word in Visual Basic, so the property carries this name. It maps
    ''' to the Operator column.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarOperator = value
        End Set
    End Property


    Public Property Supervisor() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarSupervisor = value
        End Set
    End Property


    Public Property EntryNode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarEntryNode = value
        End Set
    End Property


    Public Property EntryDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarEntryDate = value
        End Set
    End Property


    Public Property CorrOpr() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarCorrOpr = value
        End Set
    End Property


    Public Property CorrSpr() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            CorrSpr = mvarCorrSpr
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarCorrSpr = value
        End Set
    End Property


    Public Property CorrNode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            CorrNode = mvarCorrNode
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarCorrNode = value
        End Set
    End Property


    Public Property CorrDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            CorrDate = mvarCorrDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarCorrDate = value
        End Set
    End Property


    Public Property ForFeightAmount() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            ForFeightAmount = mvarForFeightAmount
        End Get
        Set(ByVal value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarForFeightAmount = value
        End Set
    End Property


    Public Property ForfeightDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            ForfeightDate = mvarForfeightDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarForfeightDate = value
        End Set
    End Property


    Public Property ForfeightRemarks() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            ForfeightRemarks = mvarForfeightRemarks
        End Get
        Set(ByVal value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarForfeightRemarks = value
        End Set
    End Property


    Public Property FFAuthorised() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            FFAuthorised = mvarFFAuthorised
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarFFAuthorised = value
        End Set
    End Property


    Public Property FFOperator() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            FFOperator = mvarFFOperator
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarFFOperator = value
        End Set
    End Property


    Public Property FFSupervisor() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            FFSupervisor = mvarFFSupervisor
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarFFSupervisor = value
        End Set
    End Property


    Public Property FFAuthoNode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            FFAuthoNode = mvarFFAuthoNode
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarFFAuthoNode = value
        End Set
    End Property


    Public Property FFEntryDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            FFEntryDate = mvarFFEntryDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarFFEntryDate = value
        End Set
    End Property


    Public Property InspectionDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspectionDate = mvarInspectionDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspectionDate = value
        End Set
    End Property


    Public Property InspectionBy() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspectionBy = mvarInspectionBy
        End Get
        Set(ByVal value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspectionBy = value
        End Set
    End Property


    Public Property InspectionRemarks() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspectionRemarks = mvarInspectionRemarks
        End Get
        Set(ByVal value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspectionRemarks = value
        End Set
    End Property


    Public Property InspAuthorised() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspAuthorised = mvarInspAuthorised
        End Get
        Set(ByVal value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspAuthorised = value
        End Set
    End Property


    Public Property InspOpr() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspOpr = mvarInspOpr
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspOpr = value
        End Set
    End Property


    Public Property InspSpr() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspSpr = mvarInspSpr
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspSpr = value
        End Set
    End Property


    Public Property InspNode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspNode = mvarInspNode
        End Get
        Set(ByVal value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspNode = value
        End Set
    End Property


    Public Property InspDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            InspDate = mvarInspDate
        End Get
        Set(ByVal value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarInspDate = value
        End Set
    End Property

    Public Property NonTDRefAcNo() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.

            NonTDRefAcNo = mvarNonTDRefAcNo
        End Get
        Set(ByVal value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarNonTDRefAcNo = value
        End Set
    End Property


    ''' <summary>
    ''' strError is set on validation and approval failures, but nothing in this class clears
    ''' it, so it can still hold a message from an earlier call. Read it only when a method
    ''' returns False.
    ''' </summary>
    Public strError As String
    Private rsMain As DataTable

    Private Sub FillProperties()

        Dim ds As DataTable
        Try

            ds = Me.rsMain

            ' Only the first row is read, and GetRecord calls this only after checking that
            ' rows exist. Missing dates stay DBNull.Value, text becomes "" and numbers become
            ' 0. IIf returns Object, so each value is converted to the property type at run
            ' time, and a value that cannot convert throws and is wrapped below.
            AcNo = IIf(IsDBNull(ds.Rows(0).Item("AcNo")), 0, ds.Rows(0).Item("AcNo"))
            BranchCode = IIf(IsDBNull(ds.Rows(0).Item("BranchCode")), 0, ds.Rows(0).Item("BranchCode"))
            SubsidyScheme = IIf(IsDBNull(ds.Rows(0).Item("SubsidyScheme")), 0, ds.Rows(0).Item("SubsidyScheme"))
            Amount = IIf(IsDBNull(ds.Rows(0).Item("Amount")), 0, ds.Rows(0).Item("Amount"))
            AmountCrInd = IIf(IsDBNull(ds.Rows(0).Item("AmountCrInd")), 0, ds.Rows(0).Item("AmountCrInd"))
            SubsidyAdjDate = IIf(IsDBNull(ds.Rows(0).Item("SubsidyAdjDate")), System.DBNull.Value, ds.Rows(0).Item("SubsidyAdjDate"))
            RefDepositNo = IIf(IsDBNull(ds.Rows(0).Item("RefDepositNo")), "", ds.Rows(0).Item("RefDepositNo"))
            InterestRate = IIf(IsDBNull(ds.Rows(0).Item("InterestRate")), 0, ds.Rows(0).Item("InterestRate"))
            InterestType = IIf(IsDBNull(ds.Rows(0).Item("InterestType")), 0, ds.Rows(0).Item("InterestType"))
            StartDate = IIf(IsDBNull(ds.Rows(0).Item("StartDate")), System.DBNull.Value, ds.Rows(0).Item("StartDate"))
            DueDate = IIf(IsDBNull(ds.Rows(0).Item("DueDate")), System.DBNull.Value, ds.Rows(0).Item("DueDate"))
            Remarks = IIf(IsDBNull(ds.Rows(0).Item("Remarks")), "", ds.Rows(0).Item("Remarks"))
            Status = IIf(IsDBNull(ds.Rows(0).Item("Status")), 0, ds.Rows(0).Item("Status"))
            ReceiveAmount = IIf(IsDBNull(ds.Rows(0).Item("ReceiveAmount")), 0, ds.Rows(0).Item("ReceiveAmount"))
            Authorised = IIf(IsDBNull(ds.Rows(0).Item("Authorised")), 0, ds.Rows(0).Item("Authorised"))
            Operator_Renamed = IIf(IsDBNull(ds.Rows(0).Item("Operator")), 0, ds.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(ds.Rows(0).Item("Supervisor")), 0, ds.Rows(0).Item("Supervisor"))
            EntryNode = IIf(IsDBNull(ds.Rows(0).Item("EntryNode")), 0, ds.Rows(0).Item("EntryNode"))
            EntryDate = IIf(IsDBNull(ds.Rows(0).Item("EntryDate")), System.DBNull.Value, ds.Rows(0).Item("EntryDate"))
            CorrOpr = IIf(IsDBNull(ds.Rows(0).Item("CorrOpr")), 0, ds.Rows(0).Item("CorrOpr"))
            CorrSpr = IIf(IsDBNull(ds.Rows(0).Item("CorrSpr")), 0, ds.Rows(0).Item("CorrSpr"))
            CorrNode = IIf(IsDBNull(ds.Rows(0).Item("CorrNode")), 0, ds.Rows(0).Item("CorrNode"))
            CorrDate = IIf(IsDBNull(ds.Rows(0).Item("CorrDate")), System.DBNull.Value, ds.Rows(0).Item("CorrDate"))
            ForFeightAmount = IIf(IsDBNull(ds.Rows(0).Item("ForFeightAmount")), 0, ds.Rows(0).Item("ForFeightAmount"))
            ForfeightDate = IIf(IsDBNull(ds.Rows(0).Item("ForfeightDate")), System.DBNull.Value, ds.Rows(0).Item("ForfeightDate"))
            ForfeightRemarks = IIf(IsDBNull(ds.Rows(0).Item("ForfeightRemarks")), "", ds.Rows(0).Item("ForfeightRemarks"))
            FFAuthorised = IIf(IsDBNull(ds.Rows(0).Item("FFAuthorised")), 0, ds.Rows(0).Item("FFAuthorised"))
            FFOperator = IIf(IsDBNull(ds.Rows(0).Item("FFOperator")), 0, ds.Rows(0).Item("FFOperator"))
            FFSupervisor = IIf(IsDBNull(ds.Rows(0).Item("FFSupervisor")), 0, ds.Rows(0).Item("FFSupervisor"))
            FFAuthoNode = IIf(IsDBNull(ds.Rows(0).Item("FFAuthoNode")), 0, ds.Rows(0).Item("FFAuthoNode"))
            FFEntryDate = IIf(IsDBNull(ds.Rows(0).Item("FFEntryDate")), System.DBNull.Value, ds.Rows(0).Item("FFEntryDate"))
            InspectionDate = IIf(IsDBNull(ds.Rows(0).Item("InspectionDate")), System.DBNull.Value, ds.Rows(0).Item("InspectionDate"))
            InspectionBy = IIf(IsDBNull(ds.Rows(0).Item("InspectionBy")), "", ds.Rows(0).Item("InspectionBy"))
            InspectionRemarks = IIf(IsDBNull(ds.Rows(0).Item("InspectionRemarks")), "", ds.Rows(0).Item("InspectionRemarks"))
            InspAuthorised = IIf(IsDBNull(ds.Rows(0).Item("InspAuthorised")), 0, ds.Rows(0).Item("InspAuthorised"))
            InspOpr = IIf(IsDBNull(ds.Rows(0).Item("InspOpr")), 0, ds.Rows(0).Item("InspOpr"))
            InspSpr = IIf(IsDBNull(ds.Rows(0).Item("InspSpr")), 0, ds.Rows(0).Item("InspSpr"))
            InspNode = IIf(IsDBNull(ds.Rows(0).Item("InspNode")), 0, ds.Rows(0).Item("InspNode"))
            InspDate = IIf(IsDBNull(ds.Rows(0).Item("InspDate")), System.DBNull.Value, ds.Rows(0).Item("InspDate"))
            NonTDRefAcNo = IIf(IsDBNull(ds.Rows(0).Item("NonTDRefAcNo")), 0, ds.Rows(0).Item("NonTDRefAcNo"))

            ' Clears only the local reference. rsMain still holds the table.
            ds = Nothing


        Catch ex As Exception
            ' Every failure here is rethrown wrapped, never swallowed, so callers see an
            ' exception rather than False.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            Dim ds As DataTable

            ds = Me.rsMain
            ' Zero and empty values are written as DBNull, and FillProperties maps DBNull back
            ' to 0 or "", so a stored null and a stored zero read back the same. AcNo,
            ' BranchCode, SubsidyScheme, AmountCrInd and InterestType are written as they
            ' stand, zero included.
            ds.Rows(0).Item("AcNo") = Me.AcNo
            ds.Rows(0).Item("BranchCode") = Me.BranchCode
            ds.Rows(0).Item("SubsidyScheme") = Me.SubsidyScheme
            ds.Rows(0).Item("Amount") = IIf(Me.Amount = 0, DBNull.Value, Me.Amount)
            ds.Rows(0).Item("AmountCrInd") = Me.AmountCrInd
            ' A date is written only when IsDate accepts it. DBNull or any non-date object is
            ' stored as DBNull.
            ds.Rows(0).Item("SubsidyAdjDate") = IIf(IsDate(Me.SubsidyAdjDate), Me.SubsidyAdjDate, System.DBNull.Value)
            ds.Rows(0).Item("RefDepositNo") = IIf(Me.RefDepositNo = "", DBNull.Value, Me.RefDepositNo)
            ds.Rows(0).Item("InterestRate") = IIf(Me.InterestRate = 0, DBNull.Value, Me.InterestRate)
            ds.Rows(0).Item("InterestType") = Me.InterestType
            ds.Rows(0).Item("StartDate") = IIf(IsDate(Me.StartDate), Me.StartDate, System.DBNull.Value)
            ds.Rows(0).Item("DueDate") = IIf(IsDate(Me.DueDate), Me.DueDate, System.DBNull.Value)
            ds.Rows(0).Item("Remarks") = IIf(Me.Remarks = "", DBNull.Value, Me.Remarks)
            ds.Rows(0).Item("Status") = IIf(Me.Status = 0, DBNull.Value, Me.Status)
            ds.Rows(0).Item("ReceiveAmount") = IIf(Me.ReceiveAmount = 0, DBNull.Value, Me.ReceiveAmount)
            ds.Rows(0).Item("Authorised") = IIf(Me.Authorised = 0, DBNull.Value, Me.Authorised)
            ds.Rows(0).Item("Operator") = IIf(Me.Operator_Renamed = 0, DBNull.Value, Me.Operator_Renamed)
            ds.Rows(0).Item("Supervisor") = IIf(Me.Supervisor = 0, DBNull.Value, Me.Supervisor)
            ds.Rows(0).Item("EntryNode") = IIf(Me.EntryNode = 0, DBNull.Value, Me.EntryNode)
            ds.Rows(0).Item("EntryDate") = IIf(IsDate(Me.EntryDate), Me.EntryDate, System.DBNull.Value)
            ds.Rows(0).Item("CorrOpr") = IIf(Me.CorrOpr = 0, DBNull.Value, Me.CorrOpr)
            ds.Rows(0).Item("CorrSpr") = IIf(Me.CorrSpr = 0, DBNull.Value, Me.CorrSpr)
            ds.Rows(0).Item("CorrNode") = IIf(Me.CorrNode = 0, DBNull.Value, Me.CorrNode)
            ds.Rows(0).Item("CorrDate") = IIf(IsDate(Me.CorrDate), Me.CorrDate, System.DBNull.Value)
            ds.Rows(0).Item("ForFeightAmount") = IIf(Me.ForFeightAmount = 0, DBNull.Value, Me.ForFeightAmount)
            ds.Rows(0).Item("ForfeightDate") = IIf(IsDate(Me.ForfeightDate), Me.ForfeightDate, System.DBNull.Value)
            ds.Rows(0).Item("ForfeightRemarks") = IIf(Me.ForfeightRemarks = "", DBNull.Value, Me.ForfeightRemarks)
            ds.Rows(0).Item("FFAuthorised") = IIf(Me.FFAuthorised = 0, DBNull.Value, Me.FFAuthorised)
            ds.Rows(0).Item("FFOperator") = IIf(Me.FFOperator = 0, DBNull.Value, Me.FFOperator)
            ds.Rows(0).Item("FFSupervisor") = IIf(Me.FFSupervisor = 0, DBNull.Value, Me.FFSupervisor)
            ds.Rows(0).Item("FFAuthoNode") = IIf(Me.FFAuthoNode = 0, DBNull.Value, Me.FFAuthoNode)
            ds.Rows(0).Item("FFEntryDate") = IIf(IsDate(Me.FFEntryDate), Me.FFEntryDate, System.DBNull.Value)
            ds.Rows(0).Item("InspectionDate") = IIf(IsDate(Me.InspectionDate), Me.InspectionDate, System.DBNull.Value)
            ds.Rows(0).Item("InspectionBy") = IIf(Me.InspectionBy = "", DBNull.Value, Me.InspectionBy)
            ds.Rows(0).Item("InspectionRemarks") = IIf(Me.InspectionRemarks = "", DBNull.Value, Me.InspectionRemarks)
            ds.Rows(0).Item("InspAuthorised") = IIf(Me.InspAuthorised = 0, DBNull.Value, Me.InspAuthorised)
            ds.Rows(0).Item("InspOpr") = IIf(Me.InspOpr = 0, DBNull.Value, Me.InspOpr)
            ds.Rows(0).Item("InspSpr") = IIf(Me.InspSpr = 0, DBNull.Value, Me.InspSpr)
            ds.Rows(0).Item("InspNode") = IIf(Me.InspNode = 0, DBNull.Value, Me.InspNode)
            ds.Rows(0).Item("InspDate") = IIf(IsDate(Me.InspDate), Me.InspDate, System.DBNull.Value)
            ds.Rows(0).Item("NonTDRefAcNo") = IIf(Me.NonTDRefAcNo = 0, DBNull.Value, Me.NonTDRefAcNo)

            ds = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' pWithoutStatus is passed to the data layer as given. Returns True only when at least one
    ''' row was loaded into the properties.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, Optional ByVal dt As DataTable = Nothing, Optional ByVal pWithoutStatus As Boolean = False) As Boolean
        Try
            Dim daSubsidyDetails As New dSubsidyDetails
            daSubsidyDetails = New dSubsidyDetails
            Me.rsMain = daSubsidyDetails.GetRecord(pAcNo, pWithoutStatus)
            GetRecord = False
            ' When nothing is found, rsMain is left as returned, either Nothing or an empty
            ' table, and the properties keep the values of the previously loaded record. Check
            ' the return value before reading them.
            If Not Me.rsMain Is Nothing Then
                If Me.rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            daSubsidyDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' NewMode appends a new row before saving. Every other mode updates the row already
    ''' loaded. The data layer's result is returned unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim daSubsidyDetails As New dSubsidyDetails
        Dim ds As DataRow
        Dim result As Boolean

        Try

            daSubsidyDetails = New dSubsidyDetails

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If Me.rsMain Is Nothing Then
                    Me.rsMain = New DataTable
                End If
            End If
            ' GetRecord(0) replaces rsMain with the table the data layer returns for account
            ' 0. The table created just above is therefore discarded, and the new row takes
            ' that table's columns, which FillRs then fills. If rsMain is left as Nothing
            ' here, NewRow throws.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                ds = Me.rsMain.NewRow
                Me.rsMain.Rows.Add(ds)
            End If

            ' In ModifyMode no row is added. FillRs writes into row 0 of the table loaded by
            ' an earlier GetRecord, so a successful GetRecord on this instance must come
            ' first.
            FillRs()

            result = daSubsidyDetails.InsertUpdateRecord(Me.rsMain)

            ' Properties are reloaded from row 0 after the save, so zero and empty values come
            ' back through the DBNull mapping. For example, Remarks "" is stored as DBNull and
            ' read back as "".
            FillProperties()
            daSubsidyDetails = Nothing

            InsertUpdateRecord = result

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim ds As New DataTable
        Dim daSubsidyDetails As dSubsidyDetails
        Try
            daSubsidyDetails = New dSubsidyDetails
            ds = daSubsidyDetails.GetList
            ' The function's return value already holds the table, so clearing the local
            ' variable in Finally does not affect what the caller receives.
            GetList = ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            ds = Nothing
            daSubsidyDetails = Nothing
        End Try
    End Function

    Public Function GetRecordForReceive(ByVal pAcno As Double) As DataTable
        Dim ds As DataTable = Nothing
        Dim daSubsidyDetails As dSubsidyDetails

        Try
            daSubsidyDetails = New dSubsidyDetails
            ds = daSubsidyDetails.GetRecordForReceive(pAcno)

            GetRecordForReceive = ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForReceive", g_modName)
        End Try
    End Function


    Public Function GetSubsidyDetails(ByVal pAcno As Double) As DataTable
        Dim ds As DataTable = Nothing
        Dim daSubsidyDetails As dSubsidyDetails

        Try
            daSubsidyDetails = New dSubsidyDetails
            ds = daSubsidyDetails.GetSubsidyDetails(pAcno)

            GetSubsidyDetails = ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubsidyDetails", g_modName)
        End Try
    End Function

    Public Function GetListInspectionAuthorised() As DataTable
        Dim ds As New DataTable
        Dim daSubsidyDetails As dSubsidyDetails
        Try
            daSubsidyDetails = New dSubsidyDetails
            ds = daSubsidyDetails.GetListInspectionAuthorised
            GetListInspectionAuthorised = ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListInspectionAuthorised", g_modName)
        Finally
            ds = Nothing
            daSubsidyDetails = Nothing
        End Try
    End Function
    Public Function GetListForFeightAuthorised() As DataTable
        Dim ds As New DataTable
        Dim daSubsidyDetails As dSubsidyDetails
        Try
            daSubsidyDetails = New dSubsidyDetails
            ds = daSubsidyDetails.GetListForFeightAuthorised
            GetListForFeightAuthorised = ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForFeightAuthorised", g_modName)
        Finally
            ds = Nothing
            daSubsidyDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes or rejects the inspection entered for an account. The record is loaded first, and
    ''' a missing record gives False with "No Record Found". Any other pntPassReject value
    ''' returns False without setting strError.
    ''' </summary>
    Public Function PassRejectInspection(ByVal pAcno As Double, _
                           ByVal pSup As Integer, _
                           ByVal pntPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        Dim Result As Boolean
        Try
            Result = False
            If Me.GetRecord(pAcno) Then
                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Me.InspSpr = pSup
                    ' InspSpr is set before the check so that the comparison uses the incoming
                    ' authoriser. When the two match, nothing is saved and Result stays False.
                    If Me.InspOpr = Me.InspSpr Then
                        Me.strError = "Entry Operator and Authoriser can not be same|"
                    Else
                        Me.InspAuthorised = 1

                        If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                            Result = True
                        End If

                    End If
                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    ' A rejection is not compared with the entry operator. The code stores 9
                    ' for a rejected inspection and 1 for a passed one.
                    Me.InspSpr = pSup
                    Me.InspAuthorised = 9

                    If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        Result = True
                    End If
                End If
            Else
                Me.strError = "No Record Found"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectInspection", g_modName)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Passes or rejects the forfeiture entered for an account. pAuthonode is stored as
    ''' FFAuthoNode on both pass and reject. Any other pntPassReject value returns False without
    ''' setting strError.
    ''' </summary>
    Public Function PassRejectForFeight(ByVal pAcno As Double, _
                            ByVal pSup As Integer, _
                            ByVal pAuthonode As Integer, _
                            ByVal pntPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        Dim Result As Boolean
        ' Used only on a passed forfeiture to reduce the loan's subsidy amount.
        Dim PBR As New bLoanDetails
        Try
            Result = False
            If Me.GetRecord(pAcno) Then
                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Me.FFSupervisor = pSup
                    ' FFSupervisor is set before the check so that the comparison uses the
                    ' incoming authoriser. When the two match, nothing is saved, Result stays
                    ' False and only strError reports why.
                    If Me.FFOperator = Me.FFSupervisor Then
                        Me.strError = "Entry Operator and Authoriser can not be same|"
                    Else
                        Me.FFAuthorised = 1
                        Me.FFAuthoNode = pAuthonode
                        ' Status 9 is set only on a passed forfeiture. A rejection leaves
                        ' Status unchanged.
                        Me.Status = 9
                        ' The forfeiture reduces the received amount but never below zero.
                        ' Example: ReceiveAmount 5000 with ForFeightAmount 2000 leaves 3000.
                        ' With ForFeightAmount 7000 it becomes 0, not -2000.
                        If Me.ReceiveAmount < Me.ForFeightAmount Then
                            Me.ReceiveAmount = 0
                        Else
                            Me.ReceiveAmount = Me.ReceiveAmount - Me.ForFeightAmount
                        End If
                        ' The loan subsidy is reduced the same way, floored at zero, and is
                        ' saved before this subsidy record. The loan save's return value is
                        ' not checked, and Result depends only on the subsidy save below. When
                        ' no loan record is found for the account, the subsidy record is still
                        ' saved.
                        If PBR.GetRecord(pAcno) Then
                            If PBR.SubsidyAmount < Me.ForFeightAmount Then
                                PBR.SubsidyAmount = 0
                            Else
                                PBR.SubsidyAmount = PBR.SubsidyAmount - Me.ForFeightAmount
                            End If
                            PBR.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If

                        If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                            Result = True
                        End If

                    End If
                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    ' As with a pass, the authorising node is stored on a rejection. The
                    ' amounts and Status are left untouched.
                    Me.FFSupervisor = pSup
                    Me.FFAuthorised = 9
                    Me.FFAuthoNode = pAuthonode

                    If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        Result = True
                    End If
                End If
            Else
                Me.strError = "No Record Found"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForFeight", g_modName)
        Finally
            PBR = Nothing
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Checks whether an account can take a new inspection (pTrnType 1) or forfeiture (pTrnType
    ''' 2). It returns False with strError set when it cannot.
    ''' </summary>
    Public Function ValidateAcno(ByVal pAcno As Double, ByVal pTrnType As Integer) As Boolean
        Try

            ValidateAcno = True
            ' Account numbers below 13, including 0 and negative values, are rejected without
            ' a lookup.
            If pAcno < 13 Then

                Me.strError = "A/c No not set properly"
                ValidateAcno = False
                Exit Function
            Else

                ' On success the record stays loaded in the properties, so the caller can use
                ' them without another GetRecord.
                If Not Me.GetRecord(pAcno) Then

                    Me.strError = "Record with specified A/c No# " & pAcno & " not found"
                    ValidateAcno = False
                    Exit Function

                Else
                    Select Case pTrnType
                        Case 1 'Inspection
                            ' A second inspection is blocked when one is already authorised
                            ' (1) or entered and pending (0 with an operator set). A rejected
                            ' entry (9), or one never entered, passes, so an inspection can be
                            ' entered again after a rejection.
                            If Me.InspAuthorised = 1 Then
                                strError = "Entries already generated and authorised for specified A/c No# " & pAcno
                                ValidateAcno = False
                                Exit Function
                            ElseIf (Me.InspAuthorised = 0 And Me.InspOpr <> 0) Then
                                strError = "Entries already generated and Not authorised for specified A/c No# " & pAcno
                                ValidateAcno = False
                                Exit Function
                            End If
                        Case 2 'ForFeight
                            ' The same rule applies to forfeiture through FFAuthorised and
                            ' FFOperator. A rejected forfeiture (9) can be entered again.
                            If Me.FFAuthorised = 1 Then
                                Me.strError = "Entries already generated and authorised for specified A/c No# " & pAcno
                                ValidateAcno = False
                                Exit Function
                            ElseIf (Me.FFAuthorised = 0 And Me.FFOperator <> 0) Then
                                Me.strError = "Entries already generated and Not authorised for specified A/c No# " & pAcno
                                ValidateAcno = False
                                Exit Function
                            End If
                        ' Any other transaction type only requires that the record exists.
                        Case Else
                    End Select
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateAcno", g_modName)
        End Try
    End Function

End Class
