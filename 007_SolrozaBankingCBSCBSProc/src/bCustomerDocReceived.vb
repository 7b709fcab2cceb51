' Business object for a single customer document record: it keeps each column of the record in a
' private field exposed by a property, and moves those values between the fields and a one-row
' DataTable shared with the data-layer class dCustomerDocReceived. Reading runs GetRecord, which
' fills rsMain, then FillProperties, which copies row 0 into the fields. Saving runs
' InsertUpdateRecord, which for an insert first obtains an empty table and adds a row, then FillRs
' copies the fields into row 0, the data layer saves the table and FillProperties reloads the
' fields. An update therefore needs a successful GetRecord first, and every method rethrows
' failures through LANVOVEXError with its name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class bCustomerDocReceived
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDocReceived"
    ''' <summary>
    ''' Holds the table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. It
    ''' starts as a table with no columns and no rows, so FillProperties or FillRs before GetRecord
    ''' finds a row, or before an insert adds one, fails at Rows(0).
    ''' </summary>
    Private rsMain As New DataTable
    Private mvarCustId As Integer
    Private mvarCode As Integer
    Private mvarDocumentName As String
    ''' <summary>
    ''' The field is a String but ReceivedInd exposes it as an Integer, and Option Strict Off
    ''' converts on each get and set: setting 1 stores "1" and reading it back returns 1, while a
    ''' null column is loaded as 0 and stored as "0".
    ''' </summary>
    Private mvarReceivedInd As String
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value. FillProperties keeps DBNull for a null
    ''' column and FillRs writes the field back unchanged, so a missing received date stays null in
    ''' the database.
    ''' </summary>
    Private mvarReceivedDate As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarCountry As Integer
    Private mvarRemarks As String
    Private mvarEntryDate As Date
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarEntryTime As Date
    Private mvarEntryNode As Integer
    Private mvarAuthoTime As Date
    Private mvarAuthoNode As Integer
    Private mvarDocumentNumber As String
    Private mvarDocumentIssueAuthority As String
    Private mvarDocumentIssuePlace As String
    Private mvarDocumentIssueDate As Date
    Private mvarDocumentExpiryDate As Date
    Private mvarSigntoriesName As String
    ''' <summary>
    ''' Holds the scanned image as a Byte array loaded from the row, or Nothing when the column is
    ''' null.
    ''' </summary>
    Private mvarScanDoc As Object
    Private mvarOldScanDoc As Object


    Public Property TrnCode() As Integer
        Get
            TrnCode = mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property

    Public Property CustId() As Integer
        Get
            CustId = mvarCustId
        End Get
        Set(ByVal value As Integer)
            mvarCustId = value
        End Set
    End Property

    Public Property DocumentName() As String
        Get
            DocumentName = mvarDocumentName
        End Get
        Set(ByVal value As String)
            mvarDocumentName = value
        End Set
    End Property

    Public Property ReceivedInd() As Integer
        Get
            ReceivedInd = mvarReceivedInd
        End Get
        Set(ByVal value As Integer)
            mvarReceivedInd = value
        End Set
    End Property

    Public Property ReceivedDate() As Object
        Get
            ReceivedDate = mvarReceivedDate
        End Get
        Set(ByVal value As Object)
            mvarReceivedDate = value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property Country() As Integer
        Get
            Country = mvarCountry
        End Get
        Set(ByVal value As Integer)
            mvarCountry = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Date)
            mvarEntryDate = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value As Date)
            mvarEntryTime = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property AuthoTime() As Date
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal value As Date)
            mvarAuthoTime = value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal value As Integer)
            mvarAuthoNode = value
        End Set
    End Property

    Public Property DocumentNumber() As String
        Get
            DocumentNumber = mvarDocumentNumber
        End Get
        Set(ByVal value As String)
            mvarDocumentNumber = value
        End Set
    End Property

    Public Property DocumentIssueAuthority() As String
        Get
            DocumentIssueAuthority = mvarDocumentIssueAuthority
        End Get
        Set(ByVal value As String)
            mvarDocumentIssueAuthority = value
        End Set
    End Property

    Public Property DocumentIssuePlace() As String
        Get
            DocumentIssuePlace = mvarDocumentIssuePlace
        End Get
        Set(ByVal value As String)
            mvarDocumentIssuePlace = value
        End Set
    End Property

    Public Property DocumentIssueDate() As Date
        Get
            DocumentIssueDate = mvarDocumentIssueDate
        End Get
        Set(ByVal value As Date)
            mvarDocumentIssueDate = value
        End Set
    End Property

    Public Property DocumentExpiryDate() As Date
        Get
            DocumentExpiryDate = mvarDocumentExpiryDate
        End Get
        Set(ByVal value As Date)
            mvarDocumentExpiryDate = value
        End Set
    End Property

    Public Property SigntoriesName() As String
        Get
            SigntoriesName = mvarSigntoriesName
        End Get
        Set(ByVal value As String)
            mvarSigntoriesName = value
        End Set
    End Property

    Public Property ScanDoc() As Object
        Get
            ScanDoc = mvarScanDoc
        End Get
        Set(ByVal value As Object)
            mvarScanDoc = value
        End Set
    End Property
    Public Property OldScanDoc() As Object
        Get
            OldScanDoc = mvarOldScanDoc
        End Get
        Set(ByVal value As Object)
            mvarOldScanDoc = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields and reads only that row, even if the table holds
    ''' more. A null number becomes 0, a null string becomes "" and ReceivedDate stays DBNull. An
    ''' empty or Nothing rsMain makes the Rows(0) access fail, and that error is rethrown wrapped.
    ''' </summary>
    Public Sub FillProperties()
        Try
            With rsMain.Rows(0)
                ' IIf returns Object, so the value is converted to the field's type on assignment
                ' under Option Strict Off. A stored value that cannot convert to the field's type
                ' raises an error here.
                mvarCode = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
                mvarCustId = IIf(IsDBNull(.Item("CustId")), 0, .Item("CustId"))
                mvarDocumentName = IIf(IsDBNull(.Item("DocumentName")), "", .Item("DocumentName"))
                mvarReceivedInd = IIf(IsDBNull(.Item("ReceivedInd")), 0, .Item("ReceivedInd"))
                mvarReceivedDate = IIf(IsDBNull(.Item("ReceivedDate")), DBNull.Value, .Item("ReceivedDate"))
                mvarCountry = IIf(IsDBNull(.Item("Country")), 0, .Item("Country"))
                mvarOperator = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
                mvarSupervisor = IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor"))
                mvarRemarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                ' The date columns are read through GetDateFromDB instead of IIf, matching
                ' GetDateForDB in FillRs, so null handling for dates lives in that pair.
                mvarEntryDate = GetDateFromDB(.Item("EntryDate"))
                mvarStatus = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                mvarAuthorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                mvarEntryTime = GetDateFromDB(.Item("EntryTime"))
                mvarEntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                mvarAuthoTime = GetDateFromDB(.Item("AuthoTime"))
                mvarAuthoNode = IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode"))
                mvarDocumentNumber = IIf(IsDBNull(.Item("DocumentNumber")), "", .Item("DocumentNumber"))
                mvarDocumentIssueAuthority = IIf(IsDBNull(.Item("DocumentIssueAuthority")), "", .Item("DocumentIssueAuthority"))
                mvarDocumentIssuePlace = IIf(IsDBNull(.Item("DocumentIssuePlace")), "", .Item("DocumentIssuePlace"))
                mvarDocumentIssueDate = GetDateFromDB(.Item("DocumentIssueDate"))
                mvarDocumentExpiryDate = GetDateFromDB(.Item("DocumentExpiryDate"))
                mvarSigntoriesName = IIf(IsDBNull(.Item("SigntoriesName")), "", .Item("SigntoriesName"))
                ' When ScanDoc or OldScanDoc is null the field is cleared, so no image from an
                ' earlier load is kept. The IsNothing test never fires for a missing column, because
                ' DataRow.Item throws for an unknown name instead of returning Nothing.
                If Not IsNothing(.Item("scandoc")) AndAlso Not IsDBNull(.Item("ScanDoc")) Then
                    mvarScanDoc = CType(.Item("ScanDoc"), Byte())
                Else
                    mvarScanDoc = Nothing
                End If
                If Not IsNothing(.Item("OldScanDoc")) AndAlso Not IsDBNull(.Item("OldScanDoc")) Then
                    mvarOldScanDoc = CType(.Item("OldScanDoc"), Byte())
                Else
                    mvarOldScanDoc = Nothing
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields into row 0 of rsMain, the reverse of FillProperties, so that row must
    ''' already exist. Not every column is treated alike: Code, CustId, Country, Operator,
    ''' Supervisor and Remarks are written as they stand, so a 0 or "" stays a real value and does
    ''' not become null.
    ''' </summary>
    Private Sub FillRs(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Try
            With rsMain.Rows(0)
                .Item("Code") = mvarCode
                .Item("CustId") = mvarCustId
                .Item("DocumentName") = DocumentName
                .Item("ReceivedInd") = mvarReceivedInd
                .Item("ReceivedDate") = mvarReceivedDate
                .Item("Country") = mvarCountry
                .Item("Operator") = mvarOperator
                .Item("Supervisor") = mvarSupervisor
                .Item("Remarks") = mvarRemarks
                .Item("EntryDate") = GetDateForDB(mvarEntryDate)
                ' A zero Status, Authorised, EntryNode or AuthoNode is stored as null. For
                ' example, Status 0 is written as DBNull, and the FillProperties call after saving
                ' reads it back as 0, so the value in memory does not change.
                .Item("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
                .Item("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
                .Item("EntryTime") = GetDateForDB(mvarEntryTime)
                .Item("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
                .Item("AuthoTime") = GetDateForDB(mvarAuthoTime)
                .Item("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                ' An empty DocumentNumber, DocumentIssueAuthority, DocumentIssuePlace or
                ' SigntoriesName is stored as null rather than as an empty string.
                .Item("DocumentNumber") = IIf(mvarDocumentNumber = "", DBNull.Value, mvarDocumentNumber)
                .Item("DocumentIssueAuthority") = IIf(mvarDocumentIssueAuthority = "", DBNull.Value, mvarDocumentIssueAuthority)
                .Item("DocumentIssuePlace") = IIf(mvarDocumentIssuePlace = "", DBNull.Value, mvarDocumentIssuePlace)
                .Item("DocumentIssueDate") = GetDateForDB(mvarDocumentIssueDate)
                .Item("DocumentExpiryDate") = GetDateForDB(mvarDocumentExpiryDate)
                .Item("SigntoriesName") = IIf(mvarSigntoriesName = "", DBNull.Value, mvarSigntoriesName)
                ' The image fields are assigned as they are, with no conversion to DBNull.
                .Item("ScanDoc") = mvarScanDoc
                .Item("OldScanDoc") = mvarOldScanDoc
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FilleRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns, even when it has no rows, and returns
    ''' True only when there is at least one row. When it returns False the fields keep their
    ''' earlier values, but rsMain no longer holds the row they came from.
    ''' </summary>
    Public Function GetRecord(ByVal pTrnCode As Short, ByVal pCustId As Integer) As Boolean
        Try
            Dim DCustomerDocReceived As CBSData.dCustomerDocReceived = New CBSData.dCustomerDocReceived()
            DCustomerDocReceived = New CBSData.dCustomerDocReceived()
            rsMain = DCustomerDocReceived.GetRecord(pTrnCode, pCustId)
            GetRecord = False
            ' AndAlso prevents Rows.Count from being read when the data layer returns Nothing.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            DCustomerDocReceived = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields through the data layer. For an insert, or when rsMain is Nothing, a fresh
    ''' table with one new row is built first. Otherwise the row already loaded by GetRecord is
    ''' overwritten, so an update needs a prior GetRecord that returned True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim DCustomerDocReceived As New CBSData.dCustomerDocReceived
        Try
            Dim newRow As DataRow
            DCustomerDocReceived = New CBSData.dCustomerDocReceived
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Used here only for its table. FillRs writes to Rows(0), so the added row lands
                ' at index 0 only if this call returns no rows. If a row were found,
                ' FillProperties would also overwrite the caller's fields before FillRs reads
                ' them.
                GetRecord(-1, -1)
                newRow = rsMain.NewRow
                rsMain.Rows.Add(newRow)
            End If
            ' Tracing an update after GetRecord(5, 100) found a row: FillRs overwrites that row
            ' with the current field values, and the data layer receives the same table object
            ' that holds it.
            FillRs(UpdateMode)
            ' The method's result is whatever the data layer reports for saving rsMain. A failure
            ' that throws is wrapped and rethrown, so it is never returned as False.
            InsertUpdateRecord = DCustomerDocReceived.InsertUpdateRecord(rsMain)
            ' This reloads the fields from the saved row. Zero or empty values that FillRs wrote
            ' as null come back as 0 or "", and ScanDoc is cleared when the row holds null.
            FillProperties()
            DCustomerDocReceived = Nothing
            If InsertUpdateRecord = True Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the four arguments straight to the data layer and returns its table. It does not read
    ''' or change rsMain or any field, so it can be called at any point.
    ''' </summary>
    Public Function GetPendingDocumentDetails(ByVal pCustNo As Integer, ByVal pCustBaseType As Short, ByVal pCustCountry As Short, ByVal blnCategoryWise As Boolean) As DataTable
        Try
            Dim dCustomerDocReceived As New CBSData.dCustomerDocReceived()
            Return dCustomerDocReceived.GetPendingDocumentDetails(pCustNo, pCustBaseType, pCustCountry, blnCategoryWise)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingDocumentDetails", gModuleName)
        End Try
    End Function
End Class
