' Maintains one customer security credit line record and the security details, insurance masters
' and insurance slabs that belong to it. Reads go through a dCustomerSecurityLine data object into
' the DataTable dtMain. FillProperties copies the first row of dtMain into the private fields, and
' FillRs copies them back before UpdateDataTable saves it. InsertUpdateRecord is the main write
' path: it saves the line, builds a stock schedule for a new line that has a stock frequency,
' saves the details through AddSecurityDetails, and then adjusts the security nature's used amount
' by mvarDiffSecValue. GetRecordAll loads the line and its detail collection for viewing or
' editing, and each Catch rethrows through LANVOVEXError tagged with the method name and
' g_modName.
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCustomerSecurityLine
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError in each Catch, so rethrown errors identify this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustomerSecurityLine"

    Private mvarCustNo As Integer
    Private mvarBranchCode As Integer
    Private mvarSecurityCrLineNo As Integer
    Private mvarSecurityCode As Short
    Private mvarSecurityValue As Decimal
    ''' <summary>
    ''' Date fields are Object so they can hold DBNull.Value for a missing date as well as a real
    ''' Date.
    ''' </summary>
    Private mvarEffectiveDate As Object
    Private mvarRenewalDate As Object
    Private mvarMargin As Decimal
    Private mvarDrawingPower As Decimal
    Private mvarUsedAmount As Decimal
    Private mvarRemarks As String
    Private mvarStatus As Short
    ''' <summary>
    ''' Authorisation state. InsertUpdateRecord sets it to 1 for a new line and 2 for an edited one,
    ''' and GetRecordAll opens a line for update only while it is 0.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarStockFreq As Short
    Private mvarInspFreq As Short
    Private mvarInspBy As String
    Private mvarInspDate As Object
    Private mvarInspRenewalDate As Object
    Private blnPass As Boolean
    Private blnReject As Boolean

    ''' <summary>
    ''' Dummy node id that GetRecordAll passes to foundInPool and hands to the detail collection as
    ''' DummyNodeId.
    ''' </summary>
    Public NodeID As Short
    Private mvarIsChargesReg As Short
    Private mvarRegistrationDate As Object

    Private mvarReceiptRef As String
    Private mvarAuthorityNature As String
    ''' <summary>
    ''' Captured in GetRecord from SecurityValue just before FillProperties overwrites it.
    ''' InsertUpdateRecord uses it in Update mode to derive mvarDiffSecValue.
    ''' </summary>
    Private mvarOLDSecurityValue As Decimal
    ''' <summary>
    ''' Amount that UpdateSecurityUsedAmount adds to the security nature's UsedAmount: the full
    ''' SecurityValue on insert, or the old value minus the current value on update.
    ''' </summary>
    Private mvarDiffSecValue As Decimal
    Public CustomerName As String

    ''' <summary>
    ''' Set by foundInPool to the nature's Amount minus its UsedAmount when the data layer reports
    ''' no pool entry.
    ''' </summary>
    Public MaxSecurityAmtToBeAlloted As Decimal

    ''' <summary>
    ''' Detail rows for this line. GetRecordAll fills this collection for display, and
    ''' AddSecurityDetails reloads and saves it.
    ''' </summary>
    Public MySecDtlsColl As New bSecurityDetailsColl
    ''' <summary>
    ''' Holds the business message for callers when a method returns False. Several messages end
    ''' with a pipe so callers can concatenate them.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Working table shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs. The last
    ''' two read and write only Rows(0), so a row must exist before either of them runs.
    ''' </summary>
    Private dtMain As New DataTable
    ''' <summary>
    ''' Row appended to dtMain in Insert mode.
    ''' </summary>
    Private dr As DataRow

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property
    Public Property SecurityCrLineNo() As Integer
        Get
            SecurityCrLineNo = mvarSecurityCrLineNo
        End Get
        Set(ByVal Value As Integer)
            mvarSecurityCrLineNo = Value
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
    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property
    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarRenewalDate = Value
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
    Public Property InspDate() As Object
        Get
            InspDate = mvarInspDate
        End Get
        Set(ByVal Value As Object)
            mvarInspDate = Value
        End Set
    End Property
    Public Property InspRenewalDate() As Object
        Get
            InspRenewalDate = mvarInspRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarInspRenewalDate = Value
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
    Public Property DrawingPower() As Decimal
        Get
            DrawingPower = mvarDrawingPower
        End Get
        Set(ByVal Value As Decimal)
            mvarDrawingPower = Value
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
    Public Property IsChargesReg() As Short
        Get
            IsChargesReg = mvarIsChargesReg
        End Get
        Set(ByVal Value As Short)
            mvarIsChargesReg = Value
        End Set
    End Property
    Public Property RegistrationDate() As Object
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal Value As Object)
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
    ''' <summary>
    ''' Copies row 0 of dtMain into the properties. DBNull becomes 0 for numbers and an empty string
    ''' for text, while the date columns keep DBNull so a missing date stays distinct from a real
    ''' one. An empty table makes the row access fail, and the error is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With dtMain
                ' IIf evaluates both branches, so each column is read twice. The chosen value is
                ' then converted to the property's type on assignment.
                CustNo = IIf(IsDBNull(.Rows(0)("CustNo")), 0, .Rows(0)("CustNo"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                SecurityCrLineNo = IIf(IsDBNull(.Rows(0)("SecurityCrLineNo")), 0, .Rows(0)("SecurityCrLineNo"))
                SecurityCode = IIf(IsDBNull(.Rows(0)("SecurityCode")), 0, .Rows(0)("SecurityCode"))
                SecurityValue = IIf(IsDBNull(.Rows(0)("SecurityValue")), 0, .Rows(0)("SecurityValue"))
                EffectiveDate = IIf(IsDBNull(.Rows(0)("EffectiveDate")), DBNull.Value, .Rows(0)("EffectiveDate"))
                RenewalDate = IIf(IsDBNull(.Rows(0)("RenewalDate")), DBNull.Value, .Rows(0)("RenewalDate"))
                Margin = IIf(IsDBNull(.Rows(0)("Margin")), 0, .Rows(0)("Margin"))
                DrawingPower = IIf(IsDBNull(.Rows(0)("DrawingPower")), 0, .Rows(0)("DrawingPower"))
                UsedAmount = IIf(IsDBNull(.Rows(0)("UsedAmount")), 0, .Rows(0)("UsedAmount"))
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                StockFreq = IIf(IsDBNull(.Rows(0)("StockFreq")), 0, .Rows(0)("StockFreq"))
                InspFreq = IIf(IsDBNull(.Rows(0)("InspFreq")), 0, .Rows(0)("InspFreq"))
                InspBy = IIf(IsDBNull(.Rows(0)("InspBy")), "", .Rows(0)("InspBy"))
                ' InspDate, InspRenewalDate and RegistrationDate are copied without a null test,
                ' so DBNull.Value passes straight into the Object property.
                InspDate = .Rows(0)("InspDate")
                InspRenewalDate = .Rows(0)("InspRenewalDate")
                IsChargesReg = IIf(IsDBNull(.Rows(0)("IsChargesReg")), 0, .Rows(0)("IsChargesReg"))
                RegistrationDate = .Rows(0)("RegistrationDate")
                ReceiptRef = IIf(IsDBNull(.Rows(0)("ReceiptRef")), "", .Rows(0)("ReceiptRef"))
                AuthorityNature = IIf(IsDBNull(.Rows(0)("AuthorityNature")), "", .Rows(0)("AuthorityNature"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of dtMain. A 0 key or an empty
    ''' string goes back as DBNull, so the stored row holds no placeholder values. BranchCode, the
    ''' amounts, Status, Authorised and the frequencies are written as they are, even when 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With dtMain
                ' A CustNo or SecurityCode of 0 is stored as DBNull, which FillProperties reads
                ' back as 0.
                .Rows(0)("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0)("BranchCode") = BranchCode
                .Rows(0)("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
                .Rows(0)("SecurityValue") = SecurityValue
                .Rows(0)("EffectiveDate") = EffectiveDate
                .Rows(0)("RenewalDate") = RenewalDate
                .Rows(0)("Margin") = Margin
                .Rows(0)("DrawingPower") = DrawingPower
                .Rows(0)("UsedAmount") = UsedAmount
                .Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0)("Status") = Status
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("StockFreq") = StockFreq
                .Rows(0)("InspFreq") = InspFreq
                .Rows(0)("InspBy") = IIf(InspBy = "", DBNull.Value, InspBy)

                ' An inspection date left as an empty string is turned into DBNull before it is
                ' stored. A property that is Nothing skips this test and is assigned directly.
                If Not IsNothing(InspDate) Then
                    If InspDate = "" Then InspDate = System.DBNull.Value
                End If
                If Not IsNothing(InspRenewalDate) Then
                    If InspRenewalDate = "" Then InspRenewalDate = System.DBNull.Value
                End If

                .Rows(0)("InspDate") = InspDate
                .Rows(0)("InspRenewalDate") = InspRenewalDate

                .Rows(0)("IsChargesReg") = IsChargesReg
                ' RegistrationDate set to Nothing is stored as DBNull. A DBNull already in the
                ' property is stored unchanged.
                .Rows(0)("RegistrationDate") = IIf(IsNothing(RegistrationDate), DBNull.Value, RegistrationDate)

                .Rows(0)("ReceiptRef") = IIf(ReceiptRef = "", DBNull.Value, ReceiptRef)
                .Rows(0)("AuthorityNature") = IIf(AuthorityNature = "", DBNull.Value, AuthorityNature)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Gives each instance a fresh detail collection, replacing the one created by the field
    ''' initializer.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        MySecDtlsColl = New bSecurityDetailsColl
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Loads one line by customer and line number, optionally through a caller-supplied DataTable,
    ''' and fills the properties. It returns True only when a row exists and the customer passes
    ''' IsValidCustomer. When no row comes back, it sets ErrorStr and returns the default False.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustNo As Integer, ByVal lgCustSecNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dCustSecLine As New dCustomerSecurityLine
        Try

            dCustSecLine = New dCustomerSecurityLine
            dtMain = dCustSecLine.GetRecord(lgCustNo, lgCustSecNo, "", dt)
            If dtMain.Rows.Count <> 0 Then
                ' Keeps the SecurityValue held before this load, for the difference that
                ' InsertUpdateRecord computes in Update mode.
                mvarOLDSecurityValue = SecurityValue
                FillProperties()
                GetRecord = True
                ' A found row still yields False when the customer fails validation, with ErrorStr
                ' taken from bCustomer. The properties stay filled in that case.
                If IsValidCustomer(lgCustNo) = False Then
                    GetRecord = False
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0092")
            End If

            dCustSecLine = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the line and its dependants in a fixed order. First the row is prepared (a new row for
    ''' Insert, the reloaded row for Update), then FillRs, UpdateDataTable, and FillProperties to
    ''' pick up the stored values. After that come the stock schedule, the details, and last the
    ''' nature's used amount. The steps after the main save run only when UpdateDataTable reports
    ''' success.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim blnOK As Boolean
        Dim DCustSecLine As dCustomerSecurityLine
        Try
            DCustSecLine = New dCustomerSecurityLine
            DCustSecLine = New dCustomerSecurityLine

            ' Insert: mvarDiffSecValue is the whole SecurityValue, so the full amount is added to
            ' the nature's UsedAmount. Authorised is set to 1.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(mvarCustNo, mvarSecurityCrLineNo)
                mvarDiffSecValue = SecurityValue
                Authorised = 1
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
            End If
            ' Update: reloads the stored row into dtMain so FillRs overwrites it, and sets
            ' Authorised to 2.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                dtMain = DCustSecLine.GetRecord(CustNo, SecurityCrLineNo, "")
                Authorised = 2
            End If
            FillRs()
            blnOK = UpdateDataTable(dtMain, "*")

            FillProperties()
            If blnOK Then
                ' Stock schedules are built only for new lines with a positive StockFreq. Editing
                ' a line does not regenerate them.
                If StockFreq > 0 And UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    GenerateStockSchedule()
                End If

                ' True tells AddSecurityDetails that the line is new, which changes the second key
                ' it loads the details by.
                blnOK = AddSecurityDetails(IIf(UpdateMode = EnumClass.DataUpdateEnum.Insert, True, False))
                If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                    ' For example, an old value of 500 and a new SecurityValue of 800 give -300,
                    ' which UpdateSecurityUsedAmount then adds to UsedAmount.
                    mvarDiffSecValue = mvarOLDSecurityValue - SecurityValue
                End If
                blnOK = UpdateSecurityUsedAmount()
            End If

            InsertUpdateRecord = blnOK

            DCustSecLine = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function
    Public Function GetListByCustNo(ByVal lngCustNo As Integer) As DataTable
        Try
            Dim dCustSecurityLine As New dCustomerSecurityLine
            Dim dtDB As New DataTable


            dCustSecurityLine = New dCustomerSecurityLine
            dtDB = dCustSecurityLine.GetListByCustNo(lngCustNo)
            If dtDB.Rows.Count = 0 Then
                GetListByCustNo = dtDB
            Else
                GetListByCustNo = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates removal of this customer's rows for the given dummy node to the data layer and
    ''' returns its result unchanged.
    ''' </summary>
    Public Function DeleteFromDummyTables(ByVal lngCustNo As Integer, ByVal iDmyNode As Short) As Boolean
        Dim dCustSecLine As New dCustomerSecurityLine
        Try

            dCustSecLine = New dCustomerSecurityLine
            DeleteFromDummyTables = dCustSecLine.DeleteFromDummyTables(lngCustNo, iDmyNode)
            dCustSecLine = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteFromDummyTables", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True with ErrorStr set when the data layer reports the customer already present for
    ''' the dummy node. Otherwise it loads the security nature for the current SecurityCode and
    ''' stores the remaining room in MaxSecurityAmtToBeAlloted, then returns False. For example, an
    ''' Amount of 10000 and a UsedAmount of 2500 leave 7500. SecurityCode must be set before the
    ''' call for the figure to refer to the right nature.
    ''' </summary>
    Public Function foundInPool(ByVal lngCustNo As Integer, ByVal iDummyNode As Short) As Boolean
        Dim dCustSecLine As New dCustomerSecurityLine
        Dim bSecurityNature As New bSecurityNature
        Try
            dCustSecLine = New dCustomerSecurityLine
            If dCustSecLine.foundInPool(lngCustNo, iDummyNode) Then
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0093")
                Return True
            Else
                bSecurityNature = New bSecurityNature
                If bSecurityNature.GetRecord(Me.SecurityCode) Then
                    Me.MaxSecurityAmtToBeAlloted = bSecurityNature.Amount - bSecurityNature.UsedAmount
                End If
            End If
            dCustSecLine = Nothing
            bSecurityNature = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "foundInPool", g_modName)
        End Try
    End Function

    Public Function MarkSetComplete()

    End Function

    ''' <summary>
    ''' Loads the line and its details after these checks, in order: customer validity, the pool
    ''' check for NodeID when updating, existence of the line, and, when updating, that Authorised
    ''' is still 0. Each failure returns False with ErrorStr set by the failing check. After the
    ''' checks pass, the detail collection is loaded with NodeID as its dummy node id.
    ''' </summary>
    Public Function GetRecordAll(ByVal pCustNo As Integer, ByVal pSecCrLineNo As Integer, ByVal blnForUpdate As Boolean, ByVal IsDummy As Boolean, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim DCustSecLine As New dCustomerSecurityLine

        Dim blnRecAvailable As Boolean

        DCustSecLine = New dCustomerSecurityLine

        Try
            If IsValidCustomer(pCustNo) = False Then Return False
            If blnForUpdate Then
                If foundInPool(pCustNo, Me.NodeID) Then Return False
            End If

            blnRecAvailable = Me.GetRecord(pCustNo, pSecCrLineNo, dt)

            If blnRecAvailable Then
                If blnForUpdate Then
                    ' Any nonzero Authorised, such as the 1 or 2 that InsertUpdateRecord writes,
                    ' blocks opening the line for update.
                    If Not Me.Authorised = 0 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0094") & "|"
                        Return False
                    End If
                End If
            End If

            If blnRecAvailable = False Then
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0095") & "|"
                Return False
            End If

            DCustSecLine = Nothing

            ' Recreates the collection if a caller has cleared it, because GetRecords is called on
            ' it next.
            If MySecDtlsColl Is Nothing Then
                MySecDtlsColl = New bSecurityDetailsColl
            End If

            MySecDtlsColl.DummyNodeId = Me.NodeID
            MySecDtlsColl.GetRecords(pCustNo, pSecCrLineNo, blnForUpdate, IsDummy, True, Nothing)

            DCustSecLine = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAll", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the statistics entry of the insurance kind for the given security code. It returns
    ''' True only when that entry's InsuranceReqd is 1, and False when the entry is missing or holds
    ''' any other value. Inside this function the parameter shadows the SecurityCode property.
    ''' </summary>
    Private Function InsReqd(ByRef SecurityCode As Short) As Boolean
        Dim bStatstics As New bStatistics
        bStatstics = New bStatistics
        Try
            If bStatstics.GetRecord(iEnumClass.spStatictics.sInsurance, SecurityCode, Nothing, "") Then
                If bStatstics.InsuranceReqd = 1 Then
                    Return True
                End If
            End If
            bStatstics = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsReqd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves each detail of the line and, when the security code requires insurance, each detail's
    ''' insurance master and slab rows. The details are reloaded first, keyed by SecurityCode for a
    ''' new line and by SecurityCrLineNo otherwise. Each detail, master and slab gets this line's
    ''' branch, customer, security code and line number stamped on before saving, so all of them
    ''' carry the keys of the line. The first failed save returns False with ErrorStr set.
    ''' </summary>
    Private Function AddSecurityDetails(ByVal IsNewCustSecLine As Boolean) As Boolean
        Dim blnOKToContinue As Boolean
        Dim bSecurityDetails As New bSecurityDetails
        Dim bInsSlabDtls As New bInsuranceSlabDtl
        Dim iSecCount As Short
        Dim iSerialNo As Short
        Dim iInsCount As Short
        ' This local shadows the function of the same name, so the call below needs Me.
        Dim InsReqd As Boolean

        Dim bInsSlabDtlClr As bInsuranceSlablDtlColl
        Dim blnOK As Boolean

        Try
            blnOKToContinue = True
            ErrorStr = ""
            InsReqd = Me.InsReqd(Me.SecurityCode)

            With MySecDtlsColl
                .GetRecords(Me.CustNo, IIf(IsNewCustSecLine, Me.SecurityCode, Me.SecurityCrLineNo), True, True, True, IsNewCustSecLine)
                ' A line with no details is rejected.
                If .Count = 0 Then
                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0096")
                    Return False
                End If

                For iSecCount = 1 To .Count
                    .Item(iSecCount).BranchCode = Me.BranchCode
                    .Item(iSecCount).CustNo = Me.CustNo
                    .Item(iSecCount).Code = Me.SecurityCode
                    .Item(iSecCount).CustSecLineNo = Me.SecurityCrLineNo
                    ' The serial number and the item reference are kept for the insurance rows
                    ' below, which must point at the same detail.
                    iSerialNo = .Item(iSecCount).SerialNo
                    bSecurityDetails = .Item(iSecCount)
                    .Item(iSecCount).Operator_Renamed = Me.Operator_Renamed

                    ' Each detail's Status picks the save mode: Insert items get Authorised 1 and
                    ' Update items get 2. Items with any other Status are not saved but still go
                    ' through the insurance handling.
                    If .Item(iSecCount).Status = EnumClass.DataUpdateEnum.Insert Then
                        .Item(iSecCount).Authorised = 1
                        If Not .Item(iSecCount).InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, False, True, IsNewCustSecLine) Then
                            Me.ErrorStr = .Item(iSecCount).ErrorStr & "|" & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0097") & "|"
                            Return False
                        End If
                    ElseIf .Item(iSecCount).Status = EnumClass.DataUpdateEnum.Update Then
                        .Item(iSecCount).Authorised = 2
                        If Not .Item(iSecCount).InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, False, True, IsNewCustSecLine) Then
                            Me.ErrorStr = .Item(iSecCount).ErrorStr & "|" & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0098") & "|"
                            Return False
                        End If
                    End If

                    If InsReqd Then
                        With .MyInsuranceMst
                            ' Loads the insurance master for this detail's serial number, then
                            ' stamps the keys and saves it according to its Status, as for the
                            ' detail.
                            .GetRecordAll(Me.CustNo, Me.SecurityCode, iSerialNo, True, True, True, IsNewCustSecLine)
                            .CustNo = Me.CustNo
                            .BranchCode = Me.BranchCode
                            .SecurityCode = Me.SecurityCode
                            .SecuritySrNo = bSecurityDetails.SerialNo
                            .CustSecLineNo = Me.SecurityCrLineNo
                            .Operator_Renamed = Me.Operator_Renamed
                            If .Status = EnumClass.DataUpdateEnum.Insert Then
                                If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, False, True, IsNewCustSecLine, False) Then
                                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0099")
                                    Return False
                                End If
                            ElseIf .Status = EnumClass.DataUpdateEnum.Update Then
                                If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, False, True, IsNewCustSecLine, False) Then
                                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0100")
                                    Return False
                                End If
                            End If
                        End With
                        bInsSlabDtlClr = .MyInsuranceMst.MyInsSlabDtlColl
                        ' When insurance is required, a detail without slab rows is treated as an
                        ' error.
                        If bInsSlabDtlClr.Count = 0 Then
                            Me.ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0101")
                            Return False
                        End If

                        For iInsCount = 1 To bInsSlabDtlClr.Count
                            bInsSlabDtlClr.Item(iInsCount).BranchCode = Me.BranchCode
                            bInsSlabDtlClr.Item(iInsCount).CustNo = Me.CustNo
                            bInsSlabDtlClr.Item(iInsCount).SecurityCode = Me.SecurityCode
                            bInsSlabDtlClr.Item(iInsCount).SecuritySrNo = bSecurityDetails.SerialNo
                            bInsSlabDtlClr.Item(iInsCount).CustSecLineNo = Me.SecurityCrLineNo
                            ' Flag selects the save mode for a slab: an Insert flag inserts, a
                            ' Flag of 2 updates, and other values skip the slab.
                            If bInsSlabDtlClr.Item(iInsCount).Flag = EnumClass.DataUpdateEnum.Insert Then
                                blnOK = bInsSlabDtlClr.Item(iInsCount).InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, False, True, IsNewCustSecLine)
                                If Not blnOK Then
                                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0102")
                                    Return False
                                End If
                            ElseIf bInsSlabDtlClr.Item(iInsCount).Flag = 2 Then
                                blnOK = bInsSlabDtlClr.Item(iInsCount).InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, False, True, IsNewCustSecLine)
                                If Not blnOK Then
                                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0103")
                                    Return False
                                End If
                            End If
                        Next
                        bInsSlabDtlClr = Nothing
                    End If

                Next
            End With

            AddSecurityDetails = blnOKToContinue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddSecurityDetails", g_modName)
        End Try
    End Function
    Public Function GetListForModify(ByVal lngCustNo As Integer) As DataTable
        Dim dCustSecLine As New dCustomerSecurityLine
        Dim dtDB As New DataTable

        Try
            dCustSecLine = New dCustomerSecurityLine
            dtDB = dCustSecLine.GetListForModify(lngCustNo)
            If dtDB.Rows.Count = 0 Then
                GetListForModify = dtDB : Exit Function
            Else
                GetListForModify = Nothing : Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForModify", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Sends a pass or reject for the line to the data layer, with the authorisation code, branch,
    ''' iSpr and limit security number. Any other intPassReject value leaves the result False.
    ''' </summary>
    Public Function PassReject(ByVal iBranchId As Integer, ByVal iSpr As Integer, ByVal intPassReject As EnumClass.TransactionPassRejectEnum, ByVal lgCustNo As Integer, ByVal lgCustSecNo As Integer, ByVal intLmt_SecNo As Short, ByVal intAuthoCd As EnumClass.AuthoIDEnum) As Boolean
        Dim NodeID As Short
        Dim dCustSecLine As New dCustomerSecurityLine
        Try
            NodeID = Me.NodeID
            dCustSecLine = New dCustomerSecurityLine
            If intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                PassReject = dCustSecLine.Pass(intAuthoCd, iBranchId, lgCustNo, lgCustSecNo, intLmt_SecNo, iSpr)
            ElseIf intPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                PassReject = dCustSecLine.Reject(intAuthoCd, iBranchId, lgCustNo, lgCustSecNo, intLmt_SecNo, iSpr)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's available drawing power for the customer as of the given working
    ''' date.
    ''' </summary>
    Public Function GetAvailableDrawingPower(ByVal lgCustNo As Integer, ByVal vWorkingDate As Date) As Decimal
        Dim dCustomerSecurityLine As New dCustomerSecurityLine
        Try
            dCustomerSecurityLine = New dCustomerSecurityLine
            GetAvailableDrawingPower = dCustomerSecurityLine.GetAvailableDrawingPower(lgCustNo, vWorkingDate)
            dCustomerSecurityLine = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableDrawingPower", g_modName)
        End Try
    End Function

    Public Function GetDistSecurityListForChgReg(ByVal lgCustNo As Integer) As DataTable
        Dim dCustSecLine As New dCustomerSecurityLine
        Dim MyDT As New DataTable
        Try
            dCustSecLine = New dCustomerSecurityLine
            MyDT = dCustSecLine.GetDistSecurityLstForChgReg(lgCustNo)
            If MyDT.Rows.Count = 0 Then
                GetDistSecurityListForChgReg = MyDT
                Exit Function
            Else
                GetDistSecurityListForChgReg = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistSecurityListForChgReg", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Adds mvarDiffSecValue to the UsedAmount of the security nature for SecurityCode and saves
    ''' the nature. When the nature is not found, nothing changes. It returns True unless an
    ''' exception is thrown.
    ''' </summary>
    Private Function UpdateSecurityUsedAmount() As Boolean
        Dim bSecurityNature As New bSecurityNature
        Try
            UpdateSecurityUsedAmount = True

            bSecurityNature = New bSecurityNature
            If bSecurityNature.GetRecord(Me.SecurityCode) Then
                bSecurityNature.UsedAmount = bSecurityNature.UsedAmount + mvarDiffSecValue
                bSecurityNature.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSecurityUsedAmount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts up to 12 stock transactions, spaced StockFreq days apart, with the first due
    ''' StockFreq days after the branch working date. Each carries the line's drawing power, margin,
    ''' value and effective date. For example, with StockFreq 30 and the year end 75 days after the
    ''' working date, rows due on days 30 and 60 are inserted. The next due date, day 90, passes the
    ''' year end, so the loop stops with two rows.
    ''' </summary>
    Private Function GenerateStockSchedule() As Boolean
        Dim bStockTrn As New bStockTransaction
        Dim bBnkParam As New bBankParameters
        Dim i As Short
        Dim dtDueDate As Date
        Dim dtTemp As Date
        Dim YrEndDate As Date

        Try

            GenerateStockSchedule = True

            bStockTrn = New bStockTransaction
            bBnkParam = New bBankParameters
            If bBnkParam.GetRecord Then
                ' If the bank parameters are not found, YrEndDate keeps the default Date value, so
                ' the first year-end check exits after one row.
                YrEndDate = bBnkParam.YearEndDate
            End If
            dtTemp = FetchWorkingDate(Me.BranchCode)
            dtDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, Me.StockFreq, dtTemp)

            For i = 1 To 12
                With bStockTrn
                    .CustNo = Me.CustNo
                    .CustSecLineNo = Me.SecurityCrLineNo
                    .BranchCode = Me.BranchCode
                    .StockMth = Month(dtDueDate)
                    ' StockYr is the four-digit year of the due date, formatted as text and read
                    ' back with Val.
                    .StockYr = Val(VB6.Format(dtDueDate, "YYYY"))
                    .DueDate = dtDueDate
                    .AgainstCustSecLine = 1
                    .DPEffectiveDate = Me.EffectiveDate
                    .DrawingPower = Me.DrawingPower
                    .StockDate = Me.EffectiveDate
                    .StockValue = Me.SecurityValue
                    .SecurityCode = Me.SecurityCode
                    .TrnDate = dtTemp
                    .Margin = Me.Margin
                    .Operator_Renamed = Me.Operator_Renamed
                    ' The next due date is computed before the insert, so the year-end test below
                    ' checks the upcoming row rather than the one just saved. The same bStockTrn
                    ' object is reused, with every field set again before each insert.
                    dtDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, Me.StockFreq, dtDueDate)

                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    If dtDueDate > YrEndDate Then
                        Exit For
                    End If
                End With
            Next i

            bBnkParam = Nothing
            bStockTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateStockSchedule", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Asks bCustomer whether the customer is valid, passing 11 and fixed flags. On failure it
    ''' copies bCustomer's ErrorStr and returns False; on success it stores bCustomer's Name in
    ''' CustomerName. GetRecord returns True only after this succeeds, so each successful load
    ''' refreshes CustomerName.
    ''' </summary>
    Private Function IsValidCustomer(ByVal lgCustNo As Integer) As Boolean
        Dim bCustomer As New bCustomer
        Try
            IsValidCustomer = True
            bCustomer = New bCustomer
            If Not bCustomer.IsValidCustomer(lgCustNo, 11, Nothing, False, False) Then
                ErrorStr = bCustomer.ErrorStr
                Return False
            Else
                CustomerName = bCustomer.Name
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)
        End Try
    End Function

End Class
