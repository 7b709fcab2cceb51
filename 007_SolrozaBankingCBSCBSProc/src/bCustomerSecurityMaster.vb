' Keeps one customer security record in memory as properties and moves it between those properties
' and row 0 of a DataTable, which a dCustomerSecurityMaster object reads and saves. GetRecord
' loads the table and copies the row into the properties through FillProperties.
' InsertUpdateRecord and PassReject copy the properties back with FillRs and hand the whole table
' to the data layer. FillRs writes into row 0 of rsMain, so a load must come first;
' InsertUpdateRecord does this itself for inserts. IsValid checks the properties and gathers
' messages in ErrorStr, while the Authorised and Status codes carry an entry through its pass or
' reject step.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bCustomerSecurityMaster
    Inherits BusinessCommon
    '   Created             : May 21 ,2006
    '   Last Updated        : May 21 ,2006
    '----------------------------------------------------------------------------------------

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustomerSecurityMaster"
    ' Status a rejected entry gets (9, the code that marks rejected and deleted rows throughout).
    Private Const RejectMode As Short = 9


    ''' <summary>
    ''' Backing fields for the properties below, one for each column that FillProperties reads from
    ''' the record row.
    ''' </summary>
    Private mvarCustNo As Integer
    Private mvarSecurityCrLineNo As Short
    Private mvarBranchCode As Integer
    Private mvarSecurityBaseCode As Short
    Private mvarSecurityCode As Short
    Private mvarSecurityValue As Decimal
    Private mvarEffectiveDate As Date
    Private mvarRenewalDate As Date
    Private mvarMargin As Decimal
    Private mvarDrawingPower As Decimal
    Private mvarUsedAmount As Decimal
    Private mvarRemarks As String
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarEntryNode As Integer
    Private mvarAuthorisationNode As Integer
    Private mvarStockFreq As Short
    Private mvarInspFreq As Short
    Private mvarInspBy As String
    ''' <summary>
    ''' Object rather than Date, like the renewal and registration dates below, so it can hold
    ''' DBNull as well as a date; FillProperties stores DBNull here for an empty column, and FillRs
    ''' tests the value with IsDateNull.
    ''' </summary>
    Private mvarInspDate As Object
    Private mvarInspRenewalDate As Object
    Private mvarIsChargesReg As Short
    Private mvarRegistrationDate As Object
    Private mvarReceiptRef As String
    Private mvarAuthorityNature As String
    Private mvarShadowUsedAmt As Decimal

    ''' <summary>
    ''' Message text built from resource strings, each ending in "|". GetRecord and PassReject set
    ''' it, IsValid sets and then extends it, and the caller reads it after a False result.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Filled by GetRecord from gCustomerName, using the customer number of the loaded row.
    ''' </summary>
    Public CustomerName As String

    ''' <summary>
    ''' Working table whose row 0 is the record. Each GetRecord replaces it, and saves pass it whole
    ''' to the data layer, so any code that writes it needs a loaded table with at least one row.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Security data rows for the loaded line, refreshed by each successful GetRecord; IsValid
    ''' fetches its own copy instead of reading this one.
    ''' </summary>
    Public SecurityDataDisplayList As New DataTable
    ''' <summary>
    ''' Security data items, created empty by the constructor through InitSecDataCollection and
    ''' walked by AddUpdateSecurityDataCollection.
    ''' </summary>
    Public SecDataColl As bCustomerSecDataColl

#Region "Properties"

    Public Property CustNo() As Integer

        Get
            CustNo = mvarCustNo
        End Get

        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property


    Public Property SecurityCrLineNo() As Short

        Get
            SecurityCrLineNo = mvarSecurityCrLineNo
        End Get

        Set(ByVal Value As Short)
            mvarSecurityCrLineNo = Value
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

    Public Property SecurityBaseCode() As Short

        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get

        Set(ByVal Value As Short)
            mvarSecurityBaseCode = Value
        End Set
    End Property


    Public Property SecurityCode() As Short

        Get
            SecurityCode = mvarSecurityCode
        End Get

        Set(ByVal Value As Short)
            mvarSecurityCode = Value
        End Set
    End Property


    Public Property SecurityValue() As Decimal

        Get
            SecurityValue = mvarSecurityValue
        End Get

        Set(ByVal Value As Decimal)
            mvarSecurityValue = Value
        End Set
    End Property


    ''' <summary>
    ''' Untyped so it can take any value. The setter converts it with CDate, treating DBNull as an
    ''' empty date, so otherwise it accepts only values CDate can read as a date.
    ''' </summary>
    Public Property EffectiveDate()

        Get
            EffectiveDate = mvarEffectiveDate
        End Get

        Set(ByVal Value)
            mvarEffectiveDate = CDate(IIf(IsDBNull(Value), Nothing, Value))
        End Set
    End Property

    Public Property RenewalDate()

        Get
            RenewalDate = mvarRenewalDate
        End Get

        Set(ByVal Value)
            mvarRenewalDate = CDate(IIf(IsDBNull(Value), Nothing, Value))
        End Set
    End Property

    Public Property Margin() As Decimal

        Get
            Margin = mvarMargin
        End Get

        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property


    Public Property DrawingPower() As Decimal

        Get
            DrawingPower = mvarDrawingPower
        End Get

        Set(ByVal Value As Decimal)
            mvarDrawingPower = Value
        End Set
    End Property


    Public Property UsedAmount() As Decimal

        Get
            UsedAmount = mvarUsedAmount
        End Get

        Set(ByVal Value As Decimal)
            mvarUsedAmount = Value
        End Set
    End Property


    Public Property Remarks() As String

        Get
            Remarks = mvarRemarks
        End Get

        Set(ByVal Value As String)
            mvarRemarks = Value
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


    Public Property Authorised() As Short

        Get
            Authorised = mvarAuthorised
        End Get

        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Carries the value of the Operator column: FillProperties reads it from that column and
    ''' FillRs writes it back there.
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


    Public Property EntryNode() As Integer

        Get
            EntryNode = mvarEntryNode
        End Get

        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property


    Public Property AuthorisationNode() As Integer

        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get

        Set(ByVal Value As Integer)
            mvarAuthorisationNode = Value
        End Set
    End Property


    Public Property StockFreq() As Short

        Get
            StockFreq = mvarStockFreq
        End Get

        Set(ByVal Value As Short)
            mvarStockFreq = Value
        End Set
    End Property


    Public Property InspFreq() As Short

        Get
            InspFreq = mvarInspFreq
        End Get

        Set(ByVal Value As Short)
            mvarInspFreq = Value
        End Set
    End Property


    Public Property InspBy() As String

        Get
            InspBy = mvarInspBy
        End Get

        Set(ByVal Value As String)
            mvarInspBy = Value
        End Set
    End Property


    ''' <summary>
    ''' Stores whatever it is given without conversion, so it may hold a date, DBNull or any other
    ''' object the caller passes.
    ''' </summary>
    Public Property InspDate()

        Get
            InspDate = mvarInspDate
        End Get

        Set(ByVal Value)
            mvarInspDate = Value
        End Set
    End Property


    Public Property InspRenewalDate()

        Get
            InspRenewalDate = mvarInspRenewalDate
        End Get

        Set(ByVal Value)
            mvarInspRenewalDate = Value
        End Set
    End Property


    Public Property IsChargesReg() As Short

        Get
            IsChargesReg = mvarIsChargesReg
        End Get

        Set(ByVal Value As Short)
            mvarIsChargesReg = Value
        End Set
    End Property


    Public Property RegistrationDate()

        Get
            RegistrationDate = mvarRegistrationDate
        End Get

        Set(ByVal Value)
            mvarRegistrationDate = Value
        End Set
    End Property


    Public Property ReceiptRef() As String

        Get
            ReceiptRef = mvarReceiptRef
        End Get

        Set(ByVal Value As String)
            mvarReceiptRef = Value
        End Set
    End Property


    Public Property AuthorityNature() As String

        Get
            AuthorityNature = mvarAuthorityNature
        End Get

        Set(ByVal Value As String)
            mvarAuthorityNature = Value
        End Set
    End Property

    Public Property ShadowUsedAmt() As Decimal

        Get
            ShadowUsedAmt = mvarShadowUsedAmt
        End Get

        Set(ByVal value As Decimal)
            mvarShadowUsedAmt = value
        End Set
    End Property

#End Region


#Region "Private functions"

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull becomes 0 for numbers and "" for strings,
    ''' the empty date for EffectiveDate and RenewalDate through their setters, and DBNull itself
    ''' for the three Object date properties. Under Option Strict Off each value is converted
    ''' implicitly to the property's type, so a column value out of range for a Short property
    ''' throws. Without a row, the lookup throws and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                SecurityCrLineNo = IIf(IsDBNull(.Rows(0).Item("SecurityCrLineNo")), 0, .Rows(0).Item("SecurityCrLineNo"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                SecurityBaseCode = IIf(IsDBNull(.Rows(0).Item("SecurityBaseCode")), 0, .Rows(0).Item("SecurityBaseCode"))
                SecurityCode = IIf(IsDBNull(.Rows(0).Item("SecurityCode")), 0, .Rows(0).Item("SecurityCode"))
                SecurityValue = IIf(IsDBNull(.Rows(0).Item("SecurityValue")), 0, .Rows(0).Item("SecurityValue"))
                ' The DBNull passed here reaches the setter, which stores the empty date, so
                ' afterwards an empty column and the default date look the same.
                EffectiveDate = IIf(IsDBNull(.Rows(0).Item("EffectiveDate")), DBNull.Value, .Rows(0).Item("EffectiveDate"))
                RenewalDate = IIf(IsDBNull(.Rows(0).Item("RenewalDate")), DBNull.Value, .Rows(0).Item("RenewalDate"))
                Margin = IIf(IsDBNull(.Rows(0).Item("Margin")), 0, .Rows(0).Item("Margin"))
                DrawingPower = IIf(IsDBNull(.Rows(0).Item("DrawingPower")), 0, .Rows(0).Item("DrawingPower"))
                UsedAmount = IIf(IsDBNull(.Rows(0).Item("UsedAmount")), 0, .Rows(0).Item("UsedAmount"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthorisationNode = IIf(IsDBNull(.Rows(0).Item("AuthorisationNode")), 0, .Rows(0).Item("AuthorisationNode"))
                StockFreq = IIf(IsDBNull(.Rows(0).Item("StockFreq")), 0, .Rows(0).Item("StockFreq"))
                InspFreq = IIf(IsDBNull(.Rows(0).Item("InspFreq")), 0, .Rows(0).Item("InspFreq"))
                InspBy = IIf(IsDBNull(.Rows(0).Item("InspBy")), "", .Rows(0).Item("InspBy"))
                InspDate = IIf(IsDBNull(.Rows(0).Item("InspDate")), DBNull.Value, .Rows(0).Item("InspDate"))
                InspRenewalDate = IIf(IsDBNull(.Rows(0).Item("InspRenewalDate")), DBNull.Value, .Rows(0).Item("InspRenewalDate"))
                IsChargesReg = IIf(IsDBNull(.Rows(0).Item("IsChargesReg")), 0, .Rows(0).Item("IsChargesReg"))
                RegistrationDate = IIf(IsDBNull(.Rows(0).Item("RegistrationDate")), DBNull.Value, .Rows(0).Item("RegistrationDate"))
                ReceiptRef = IIf(IsDBNull(.Rows(0).Item("ReceiptRef")), "", .Rows(0).Item("ReceiptRef"))
                AuthorityNature = IIf(IsDBNull(.Rows(0).Item("AuthorityNature")), "", .Rows(0).Item("AuthorityNature"))
                ShadowUsedAmt = IIf(IsDBNull(.Rows(0).Item("ShadowUsedAmt")), 0, .Rows(0).Item("ShadowUsedAmt"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the properties back into row 0 of rsMain, the reverse of FillProperties. A zero
    ''' number, an empty string, or a date that IsDateNull reports as empty is written as DBNull, so
    ''' a real 0 cannot be stored in those columns: Margin 0 becomes a null Margin column and reads
    ''' back as 0. SecurityCrLineNo is not written, so the row keeps whatever line number it already
    ''' holds.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' Written from the field as it stands, so a base code of 0 is stored as 0 rather
                ' than null, unlike the codes around it.
                .Rows(0).Item("SecurityBaseCode") = mvarSecurityBaseCode
                .Rows(0).Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
                .Rows(0).Item("SecurityValue") = IIf(SecurityValue = 0, DBNull.Value, SecurityValue)
                .Rows(0).Item("EffectiveDate") = IIf(IsDateNull(EffectiveDate), DBNull.Value, EffectiveDate)
                .Rows(0).Item("RenewalDate") = IIf(IsDateNull(RenewalDate), DBNull.Value, RenewalDate)
                .Rows(0).Item("Margin") = IIf(Margin = 0, DBNull.Value, Margin)
                .Rows(0).Item("DrawingPower") = IIf(DrawingPower = 0, DBNull.Value, DrawingPower)
                .Rows(0).Item("UsedAmount") = IIf(UsedAmount = 0, DBNull.Value, UsedAmount)
                .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                ' Status and Authorised are written as they stand, so their 0 values survive;
                ' PassReject relies on this to store Authorised 0.
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0).Item("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
                .Rows(0).Item("StockFreq") = IIf(StockFreq = 0, DBNull.Value, StockFreq)
                .Rows(0).Item("InspFreq") = IIf(InspFreq = 0, DBNull.Value, InspFreq)
                .Rows(0).Item("InspBy") = IIf(InspBy = "", DBNull.Value, InspBy)
                .Rows(0).Item("InspDate") = IIf(IsDateNull(InspDate), DBNull.Value, InspDate)
                .Rows(0).Item("InspRenewalDate") = IIf(IsDateNull(InspRenewalDate), DBNull.Value, InspRenewalDate)
                .Rows(0).Item("IsChargesReg") = IIf(IsChargesReg = 0, DBNull.Value, IsChargesReg)
                .Rows(0).Item("RegistrationDate") = IIf(IsDateNull(RegistrationDate), DBNull.Value, RegistrationDate)
                .Rows(0).Item("ReceiptRef") = IIf(ReceiptRef = "", DBNull.Value, ReceiptRef)
                .Rows(0).Item("AuthorityNature") = IIf(AuthorityNature = "", DBNull.Value, AuthorityNature)
                .Rows(0).Item("ShadowUsedAmt") = IIf(ShadowUsedAmt = 0, DBNull.Value, ShadowUsedAmt)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub
#End Region


    Private Sub Class_Initialize_Renamed()
        '-------------------------------------------------------------------------------------
        ' Routine Initialises the class module when it is created
        '-------------------------------------------------------------------------------------
        InitSecDataCollection()

    End Sub


    ''' <summary>
    ''' Builds the base object first, then creates the empty security data collection, so
    ''' SecDataColl is set before any other member runs.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        Class_Initialize_Renamed()
    End Sub


    ''' <summary>
    ''' Loads the record for the customer and security line into rsMain through the data layer and
    ''' returns True when a row came back. On success it also fills the properties and refreshes
    ''' SecurityDataDisplayList and CustomerName. On a miss rsMain is still replaced, but the
    ''' properties stay as they were and ErrorStr is set to the not-found message.
    ''' </summary>
    Public Function GetRecord(ByVal pCustNo As Integer, ByVal pSecLineNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objSecurityMaster As New dCustomerSecurityMaster
        Try

            With objSecurityMaster
                rsMain = .GetRecord(pCustNo, pSecLineNo, "")
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    SecurityDataDisplayList = GetSecurityDataDispList(pCustNo, pSecLineNo)
                    GetRecord = True
                    ' Uses the field FillProperties just filled, so the name comes from the
                    ' customer number in the loaded row, with a null column read as 0.
                    CustomerName = gCustomerName(mvarCustNo)
                Else
                    GetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0104") & "|"
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Saves the record. For an insert it loads the table itself and marks Authorised 1; for an
    ''' update it marks Authorised 2, which leaves the entry waiting for PassReject. It then
    ''' recomputes DrawingPower, copies the properties into row 0 and lets the data layer save
    ''' rsMain. No checks run here, so call IsValid first when they are wanted. An update needs a
    ''' prior GetRecord, since rsMain starts as an empty table and FillRs needs row 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objSecurityMaster As New dCustomerSecurityMaster
        Dim bInsuranceReqd As Boolean
        Dim bIsCleanSecurity As Boolean
        Dim dr As DataRow
        Dim blInsertUpdateRecord As Boolean
        Try
            blInsertUpdateRecord = True

            With objSecurityMaster
                Dim WorkingDate As Date
                WorkingDate = CDate(FetchWorkingDate(BranchCode))

                If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                    GetRecord(CustNo, 0)
                End If
                If UpdateMode = DataUpdateEnum.Insert Then
                    Authorised = 1
                    dr = rsMain.NewRow()
                    rsMain.Rows.Add(dr)
                    ' Looks up whether the chosen security code maps to base code 0 and whether it
                    ' needs insurance; see IsCleanSecurity for how both results are reached.
                    If IsCleanSecurity(SecurityCode, bInsuranceReqd) = True Then
                        bIsCleanSecurity = True
                    End If
                ElseIf UpdateMode = DataUpdateEnum.Update Then
                    Authorised = 2
                End If

                ' Drawing power is the value less the margin percentage. A value of 100000 with
                ' Margin 25 gives 100000 - 25000 = 75000, Margin 0 gives the full value, and a
                ' Margin above 100 gives a negative result.
                DrawingPower = SecurityValue - (SecurityValue * (Margin) / 100)
                FillRs()
                ' The data layer saves rsMain and reports success; on True the row is read back so
                ' the properties match it after the save, and on False they stay as set before.
                blInsertUpdateRecord = .InsertUpdateRecord(rsMain)
                If blInsertUpdateRecord = True Then
                    FillProperties()
                End If
                InsertUpdateRecord = blInsertUpdateRecord
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' For each item in SecDataColl, stamps the master's customer, branch and line number, sets
    ''' Status 0 for an insert or 2 otherwise, and saves the item through its own
    ''' InsertUpdateRecord. Items are taken by index from 1 to Count, so the collection is read as
    ''' 1-based. Each item's save result is not checked: the function returns True whenever no
    ''' exception occurs, and at once for an empty collection.
    ''' </summary>
    Private Function AddUpdateSecurityDataCollection(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim l_ActiveLoop As Short
        Dim objSecurityData As New bCustomerSecurityData
        Try
            objSecurityData = New bCustomerSecurityData

            With objSecurityData
                If SecDataColl.Count = 0 Then
                    AddUpdateSecurityDataCollection = True
                Else
                    With SecDataColl
                        For l_ActiveLoop = 1 To SecDataColl.Count
                            objSecurityData = .Item(l_ActiveLoop)
                            objSecurityData.CustNo = CustNo
                            objSecurityData.BranchCode = BranchCode
                            objSecurityData.SecurityCrLineNo = SecurityCrLineNo
                            If UpdateMode = DataUpdateEnum.Insert Then
                                objSecurityData.Status = 0
                            Else

                                objSecurityData.Status = 2
                            End If

                            objSecurityData.InsertUpdateRecord(UpdateMode)
                        Next l_ActiveLoop
                        AddUpdateSecurityDataCollection = True
                    End With
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddUpdateSecurityDataCollection", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Replaces SecDataColl with a new empty collection, dropping any items added earlier, and
    ''' returns Nothing.
    ''' </summary>
    Public Function InitSecDataCollection()
        '**********************************************************************************
        '   TypeName                :InitSecDataCollection
        '   Purpose                 :To initialise the Cust sec Data
        '   Arguments               :None
        '   Return value            :None
        '   Created                 :May 21,2006
        '**********************************************************************************
        SecDataColl = New bCustomerSecDataColl
        InitSecDataCollection = Nothing
    End Function

    ''' <summary>
    ''' Gets the security data rows of one customer line from a new bCustomerSecurityData; GetRecord
    ''' uses them for display and IsValid for the amount check.
    ''' </summary>
    Private Function GetSecurityDataDispList(ByVal pCustNo As Integer, ByVal pSecLineNo As Short) As DataTable
        Dim objSecData As New bCustomerSecurityData
        Try
            objSecData = New bCustomerSecurityData
            With objSecData
                GetSecurityDataDispList = .GetSecurityDataListForDisplay(pCustNo, pSecLineNo)
            End With
            objSecData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataDispList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the statistics record that maps the security code pSecCode to its base code.
    ''' Returns True only when that record exists and its BaseCode is 0; in every other case the
    ''' function keeps its default False. bInsuranceReqd is set from InsuranceReqd = 1 only when the
    ''' record is found, and otherwise keeps the caller's value.
    ''' </summary>
    Private Function IsCleanSecurity(ByVal pSecCode As Short, ByRef bInsuranceReqd As Boolean) As Boolean

        Dim objStatistics As New bStatistics

        Try
            objStatistics = New bStatistics
            With objStatistics
                If .GetRecord(iEnumClass.spStatictics.iSecodeToSecuritybasecode, pSecCode) Then
                    If .InsuranceReqd = 1 Then
                        bInsuranceReqd = True
                    Else
                        bInsuranceReqd = False
                    End If
                    If .BaseCode = 0 Then
                        IsCleanSecurity = True
                    End If
                End If
            End With
            objStatistics = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCleanSecurity", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the customer number to the data layer and returns its next security line number
    ''' unchanged.
    ''' </summary>
    Public Function GetNextSecCrLineNo(ByVal lgCustNo As Integer) As Short
        Dim objSecMst As New dCustomerSecurityMaster
        Try
            objSecMst = New dCustomerSecurityMaster
            With objSecMst
                GetNextSecCrLineNo = .GetNextSecCrLineNo(lgCustNo)
            End With
            objSecMst = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSecCrLineNo", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Reloads the record, then refuses a pass when the supervisor is also the entry's operator,
    ''' and refuses any entry whose Authorised is already 0. Otherwise it clears Authorised to 0,
    ''' records the supervisor and node, sets Status to RejectMode on a reject, and saves. A reject
    ''' by the entry's own operator goes through. Each refusing branch returns False with ErrorStr
    ''' set, and the reloaded values stay in the properties.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As TransactionPassRejectEnum, ByVal pCustNo As Integer, ByVal pSecLineNo As Short, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        '*******************************************************************************
        '   TypeName                :PassReject
        '   Purpose                 :To change the status in case of Pass/Reject
        '   Arguments               :intpassrej,class Level Properties
        '   Created                 :May 21,2006
        '*******************************************************************************
        Dim objSecMaster As New dCustomerSecurityMaster
        Try
            With objSecMaster
                If GetRecord(pCustNo, pSecLineNo) Then
                    If Operator_Renamed = pSpr And intPassRej = PassRejectEnum.PassEnum Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0105") & "|"
                    ElseIf Authorised = False Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0106") & "|"
                    Else
                        Authorised = 0
                        Supervisor = pSpr
                        AuthorisationNode = pAuthoNode
                        If intPassRej = PassRejectEnum.RejectEnum Then
                            Status = RejectMode
                        End If
                        FillRs()
                        ' FillRs writes the reloaded values, with the changes above, back into the
                        ' row GetRecord just loaded, and the data layer's result becomes the
                        ' return value.
                        PassReject = .InsertUpdateRecord(rsMain)
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0107") & "|"
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Checks the properties and returns False, with ErrorStr holding one "|"-ended message for
    ''' each failed check. The SecurityValue check assigns ErrorStr and the later checks append to
    ''' it. It checks the value and both dates first, then the total of the security data amounts.
    ''' </summary>
    Public Function IsValid(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim dtSecurityDispList As New DataTable
        Dim dr As DataRow
        Dim curSecRemainingAmt As Decimal
        Dim dtWorkingDate As Date
        IsValid = True
        Try
            dtWorkingDate = CDate(FetchWorkingDate(BranchCode))

            If SecurityValue = 0 Then
                IsValid = False
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0108") & "|"
            End If
            If IsDateNull(EffectiveDate) = True Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0109") & "|"
            End If

            If IsDateNull(RenewalDate) = True Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0110") & "|"
            Else
                If IsDateNull(EffectiveDate) = False Then
                    ' The CDate calls turn the untyped property values into dates for the
                    ' comparison; a renewal date equal to the effective date passes, and only an
                    ' earlier one fails.
                    If CDate(RenewalDate) < CDate(EffectiveDate) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0111") & "|"
                    End If
                End If
            End If


            'Get the Security Data in the list
            dtSecurityDispList = GetSecurityDataDispList(CustNo, SecurityCrLineNo)
            ' The amounts in column 1 of the display list must add up to SecurityValue: items of
            ' 40000 and 60000 sum to 100000 and pass when SecurityValue is 100000. A total of 0,
            ' an empty list or Nothing skips the check, and a null amount makes CDec throw, which
            ' is rethrown through LANVOVEXError.
            If Not dtSecurityDispList Is Nothing Then
                If dtSecurityDispList.Rows.Count > 0 Then
                    curSecRemainingAmt = 0
                    For Each dr In dtSecurityDispList.Rows
                        ' Column 1 of the display list is summed after CDec, so each amount
                        ' keeps its fractional part.
                        curSecRemainingAmt = curSecRemainingAmt + CDec(dr.Item(1))
                    Next

                    If curSecRemainingAmt > 0 Then
                        If curSecRemainingAmt <> SecurityValue Then
                            IsValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0112") & "|"
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Hands the calculation to the data layer for the customer at the given working date.
    ''' pMaxRenesalDate is passed ByRef and defaults to the empty date, so any value the data layer
    ''' assigns to it reaches the caller.
    ''' </summary>
    Public Function GetAvailableDrawingPower(ByVal lgCustNo As Integer, ByVal vWorkingDate As Date, Optional ByRef pMaxRenesalDate As Date = #12:00:00 AM#) As Decimal
        '*******************************************************************************
        '   TypeName                :GetAvailableDrawingPower
        '   Purpose                 :This function returns the customer available limit based on his securities and current used amount
        '   Return value            :Available drawing power (Decimal)
        '   Created                 :October 2006
        '*******************************************************************************

        Dim objSecM As New dCustomerSecurityMaster
        Try
            With objSecM

                GetAvailableDrawingPower = .GetAvailableDrawingPower(lgCustNo, vWorkingDate, pMaxRenesalDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableDrawingPower", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table only when it has rows. An empty table makes the function end
    ''' without a return value, so the caller receives Nothing and must test for it.
    ''' </summary>
    Public Function GetDistSecurityListForChgReg(ByVal lgCustNo As Integer) As DataTable
        Dim dteSecurity As New DataTable
        Try
            Dim objSecurity As New dCustomerSecurityMaster
            dteSecurity = objSecurity.GetDistSecurityLstForChgReg(lgCustNo)
            If dteSecurity.Rows.Count <> 0 Then
                Return dteSecurity
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistSecurityListForChgReg", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The early Return and the fall-through yield the same value, so the caller gets the data
    ''' layer's table for the customer whether or not it has rows.
    ''' </summary>
    Public Function GetListByCustNo(ByVal lngCustNo As Integer) As DataTable
        Dim objSec As New dCustomerSecurityMaster
        GetListByCustNo = New DataTable
        Try
            objSec = New dCustomerSecurityMaster
            GetListByCustNo = objSec.GetListByCustNo(lngCustNo)
            If GetListByCustNo.Rows.Count = 0 Then Return GetListByCustNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetListByCustNo, over the data layer's modify list: the caller gets the table
    ''' as returned, empty or not.
    ''' </summary>
    Public Function GetListForModify(ByVal lngCustNo As Integer) As DataTable
        Dim objSec As New dCustomerSecurityMaster
        GetListForModify = New DataTable
        Try
            objSec = New dCustomerSecurityMaster
            GetListForModify = objSec.GetListForModify(lngCustNo)
            If GetListForModify.Rows.Count = 0 Then Return GetListForModify

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForModify", g_modName)
        End Try
    End Function

End Class
