' Holds one PM transaction row in memory and moves it between typed properties and a DataTable
' supplied by CBSData.dPMTransaction. GetRecord and GetRecordByAuto load rsMain and, when it has
' rows, copy row 0 into the backing fields through FillProperties. InsertUpdateRecord goes the
' other way: FillRs writes the properties into row 0, the data layer saves the table, and
' FillProperties reads row 0 back. rsMain is the state shared by these steps, so an update depends
' on an earlier successful load, while an insert loads with PMID 0 and appends a row first. Zero
' numbers and database nulls are treated as the same value in both directions.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bPMTransaction
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each method name to LANVOVEXError so that every rethrown error carries the place
    ''' it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPMTransaction"

#Region " Class Member Declarations "
    ''' <summary>
    ''' Table last returned by the data layer. FillProperties and FillRs read and write only its
    ''' first row, and it stays set between calls, so a save reuses the table from the most recent
    ''' load.
    ''' </summary>
    Private rsMain As DataTable
#End Region

    ''' <summary>
    ''' Backing fields for the public properties. The date fields are Object so they can hold
    ''' DBNull.Value when the column is null.
    ''' </summary>
    Private mvarSrNo As Integer 'local copy
    Private mvarTransAuto As Integer 'local copy
    Private mvarTrnDate As Object 'local copy
    Private mvarPMID As Long 'local copy
    Private mvarType As Integer 'local copy
    Private mvarSubType As Integer 'local copy
    Private mvarSuggested As Decimal 'local copy
    Private mvarApproved As Decimal 'local copy
    Private mvarEntryOpr As Short 'local copy
    Private mvarEntrySpr As Short 'local copy
    Private mvarEntryDate As Object 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarExecuted As Short 'local copy
    Private mvarLastUpdatedDate As Object 'local copy
    Private mvarExecutionDate As Object 'local copy
    Private mvarSell As Decimal 'local copy
    Private mvarMinPrice As Decimal 'local copy
    Private mvarMaxPrice As Decimal 'local copy
    Private mvarExecutionAmt As Decimal 'local copy
    Private mvarPurAuto As Long 'local copy
    Private mvarNooFUnits As Double 'local copy

    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(value As Integer)
            mvarSrNo = value
        End Set
    End Property


    Public Property TransAuto() As Integer
        Get
            TransAuto = mvarTransAuto
        End Get
        Set(value As Integer)
            mvarTransAuto = value
        End Set
    End Property


    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(value As Object)
            mvarTrnDate = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as String over a Long field, so each set goes through a numeric conversion and a
    ''' non-numeric string fails there. FillProperties assigns it 0 on null, and FillRs compares it
    ''' with 0 as a number.
    ''' </summary>
    Public Property PMID() As String
        Get
            PMID = mvarPMID
        End Get
        Set(value As String)
            mvarPMID = value
        End Set
    End Property
    Public Property Type() As Integer
        Get
            Type = mvarType
        End Get
        Set(value As Integer)
            mvarType = value
        End Set
    End Property


    Public Property SubType() As Integer
        Get
            SubType = mvarSubType
        End Get
        Set(value As Integer)
            mvarSubType = value
        End Set
    End Property


    Public Property Suggested() As Decimal
        Get
            Suggested = mvarSuggested
        End Get
        Set(value As Decimal)
            mvarSuggested = value
        End Set
    End Property


    Public Property Approved() As Decimal
        Get
            Approved = mvarApproved
        End Get
        Set(value As Decimal)
            mvarApproved = value
        End Set
    End Property


    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(value As Short)
            mvarEntryOpr = value
        End Set
    End Property


    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(value As Short)
            mvarEntrySpr = value
        End Set
    End Property

    Public Property AUTHORISED() As Short
        Get
            AUTHORISED = mvarAuthorised
        End Get
        Set(value As Short)
            mvarAuthorised = value
        End Set
    End Property
    Public Property Executed() As Short
        Get
            Executed = mvarExecuted
        End Get
        Set(value As Short)
            mvarExecuted = value
        End Set
    End Property


    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(value As Object)
            mvarEntryDate = value
        End Set
    End Property


    Public Property LastUpdatedDate() As Object
        Get
            LastUpdatedDate = mvarLastUpdatedDate
        End Get
        Set(value As Object)
            mvarLastUpdatedDate = value
        End Set
    End Property

    Public Property ExecutionDate() As Object
        Get
            ExecutionDate = mvarExecutionDate
        End Get
        Set(value As Object)
            mvarExecutionDate = value
        End Set
    End Property


    Public Property Sell() As Decimal
        Get
            Sell = mvarSell
        End Get
        Set(value As Decimal)
            mvarSell = value
        End Set
    End Property


    Public Property MinPrice() As Decimal
        Get
            MinPrice = mvarMinPrice
        End Get
        Set(value As Decimal)
            mvarMinPrice = value
        End Set
    End Property


    Public Property MaxPrice() As Decimal
        Get
            MaxPrice = mvarMaxPrice
        End Get
        Set(value As Decimal)
            mvarMaxPrice = value
        End Set
    End Property


    Public Property ExecutionAmount() As Decimal
        Get
            ExecutionAmount = mvarExecutionAmt
        End Get
        Set(value As Decimal)
            mvarExecutionAmt = value
        End Set
    End Property


    Public Property PurchaseAuto() As Long
        Get
            PurchaseAuto = mvarPurAuto
        End Get
        Set(value As Long)
            mvarPurAuto = value
        End Set
    End Property


    ''' <summary>
    ''' Exposed as Decimal but stored in a Double field, so every get and set converts between the
    ''' two types.
    ''' </summary>
    Public Property NoofUnits() As Decimal
        Get
            NoofUnits = mvarNooFUnits
        End Get
        Set(value As Decimal)
            mvarNooFUnits = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning a null numeric column into 0 and a null
    ''' date column into DBNull.Value. Callers run it only after checking that the table has rows.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                ' IIf evaluates both branches and returns Object, so each value passes through a
                ' runtime conversion into the property's type. A column missing from the table
                ' raises an error here, which the Catch below rethrows.
                SrNo = IIf(IsDBNull(.Rows(0).Item("SrNo")), 0, .Rows(0).Item("SrNo"))
                TransAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                PMID = IIf(IsDBNull(.Rows(0).Item("PMID")), 0, .Rows(0).Item("PMID"))
                Type = IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
                SubType = IIf(IsDBNull(.Rows(0).Item("SubType")), 0, .Rows(0).Item("SubType"))
                Suggested = IIf(IsDBNull(.Rows(0).Item("Suggested")), 0, .Rows(0).Item("Suggested"))
                Approved = IIf(IsDBNull(.Rows(0).Item("Approved")), 0, .Rows(0).Item("Approved"))
                EntryOpr = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                EntrySpr = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                AUTHORISED = IIf(IsDBNull(.Rows(0).Item("AUTHORISED")), 0, .Rows(0).Item("AUTHORISED"))
                Executed = IIf(IsDBNull(.Rows(0).Item("Executed")), 0, .Rows(0).Item("Executed"))
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
                LastUpdatedDate = IIf(IsDBNull(.Rows(0).Item("LastUpdatedDate")), DBNull.Value, .Rows(0).Item("LastUpdatedDate"))
                ExecutionDate = IIf(IsDBNull(.Rows(0).Item("ExecutionDate")), DBNull.Value, .Rows(0).Item("ExecutionDate"))
                Sell = IIf(IsDBNull(.Rows(0).Item("Sell")), 0, .Rows(0).Item("Sell"))
                MinPrice = IIf(IsDBNull(.Rows(0).Item("MinPrice")), 0, .Rows(0).Item("MinPrice"))
                MaxPrice = IIf(IsDBNull(.Rows(0).Item("MaxPrice")), 0, .Rows(0).Item("MaxPrice"))
                ExecutionAmount = IIf(IsDBNull(.Rows(0).Item("ExecutionAmount")), 0, .Rows(0).Item("ExecutionAmount"))
                PurchaseAuto = IIf(IsDBNull(.Rows(0).Item("PurchaseAuto")), 0, .Rows(0).Item("PurchaseAuto"))
                NoofUnits = IIf(IsDBNull(.Rows(0).Item("NoofUnits")), 0, .Rows(0).Item("NoofUnits"))
            End With
        Catch ex As Exception
            ' Every failure, including an empty table, is rethrown through LANVOVEXError with the
            ' method name and gModuleName.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 as the inverse of FillProperties. A numeric property
    ''' of 0 is stored as DBNull, so 0 and null cannot be told apart once saved. For example,
    ''' Approved = 0 writes DBNull, and a later FillProperties reads that back as 0.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0).Item("SrNo") = IIf(SrNo = 0, DBNull.Value, SrNo)
                .Rows(0).Item("Auto") = IIf(TransAuto = 0, DBNull.Value, TransAuto)
                ' TrnDate and EntryDate are written as they stand, with no Nothing check, whereas
                ' LastUpdatedDate and ExecutionDate below turn Nothing into DBNull.Value first.
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("PMID") = IIf(PMID = 0, DBNull.Value, PMID)
                .Rows(0).Item("Type") = IIf(Type = 0, DBNull.Value, Type)
                .Rows(0).Item("SubType") = IIf(SubType = 0, DBNull.Value, SubType)
                .Rows(0).Item("Suggested") = IIf(Suggested = 0, DBNull.Value, Suggested)
                .Rows(0).Item("Approved") = IIf(Approved = 0, DBNull.Value, Approved)
                .Rows(0).Item("Operator") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
                .Rows(0).Item("Supervisor") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
                .Rows(0).Item("AUTHORISED") = IIf(AUTHORISED = 0, DBNull.Value, AUTHORISED)
                .Rows(0).Item("Executed") = IIf(Executed = 0, DBNull.Value, Executed)
                .Rows(0).Item("EntryDate") = EntryDate
                .Rows(0).Item("LastUpdatedDate") = IIf(IsNothing(LastUpdatedDate), DBNull.Value, LastUpdatedDate)
                .Rows(0).Item("ExecutionDate") = IIf(IsNothing(ExecutionDate), DBNull.Value, ExecutionDate)
                .Rows(0).Item("Sell") = IIf(Sell = 0, DBNull.Value, Sell)
                .Rows(0).Item("MinPrice") = IIf(MinPrice = 0, DBNull.Value, MinPrice)
                .Rows(0).Item("MaxPrice") = IIf(MaxPrice = 0, DBNull.Value, MaxPrice)
                .Rows(0).Item("ExecutionAmount") = IIf(ExecutionAmount = 0, DBNull.Value, ExecutionAmount)
                .Rows(0).Item("PurchaseAuto") = IIf(PurchaseAuto = 0, DBNull.Value, PurchaseAuto)
                .Rows(0).Item("NoofUnits") = IIf(NoofUnits = 0, DBNull.Value, NoofUnits)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads rows by PMID and transaction date into rsMain. It returns True only when at least one
    ''' row came back, after filling the properties from row 0. On False the properties keep their
    ''' earlier values, but rsMain is still replaced by the returned result.
    ''' </summary>
    Public Function GetRecord(ByVal pPMID As Integer, ByVal mTrnDate As Object, Optional dt As DataTable = Nothing) As Boolean

        Try
            Dim objData As New CBSData.dPMTransaction
            rsMain = objData.GetRecord(pPMID, mTrnDate, "")
            GetRecord = False
            ' Nothing and an empty table are both treated as not found. AndAlso keeps Rows.Count
            ' from being read on Nothing.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Works like GetRecord but is keyed on the Auto column value instead of PMID. It also replaces
    ''' rsMain even when no row is found.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal Auto As Integer, ByVal mTrnDate As Object, Optional dt As DataTable = Nothing) As Boolean

        Try
            Dim objData As New CBSData.dPMTransaction
            rsMain = objData.GetRecordByAuto(Auto, mTrnDate, "")
            GetRecordByAuto = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns the data layer's result. For
    ''' an update, rsMain must already hold the row from GetRecord or GetRecordByAuto, because
    ''' FillRs writes into row 0 of that table. Any failure is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As New CBSData.dPMTransaction
        Try
            objData = New CBSData.dPMTransaction
            If UpdateMode = DataUpdateEnum.Insert And rsMain Is Nothing Then rsMain = New DataTable
            ' An insert first loads the table for PMID 0 and the current TrnDate, then appends a
            ' new row. FillRs writes row 0, which is the new row when that load returned no rows.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, mvarTrnDate)
                Dim drRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drRow)
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reading row 0 back after the save copies any values the data layer changed in the
            ' table into the properties.
            FillProperties()
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

End Class
