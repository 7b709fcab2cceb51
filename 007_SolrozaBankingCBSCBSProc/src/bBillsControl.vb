' Holds one bills control record in memory as account numbers and settings, loads and saves it
' through dBillsControl, checks it, and logs edits as change history. A read goes through
' GetRecord or GetRecForBaseAndCallingCode. These fill rsMain and copy its row 0 into the
' properties through FillProperties. A save goes through InsertUpdateRecord. It reloads or creates
' row 0, logs differences with RecordChanges before FillRs overwrites that row, and passes the
' table to dBillsControl. BaseType 7 and 8 pick a different set of accounts when saving,
' validating and checking completeness, and the other public functions pass list and lookup
' requests to dBillsControl.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one bills control row. The mvar fields back the public properties, and
''' rsMain holds the table read or built most recently. Errors caught in the Try blocks are rethrown
''' wrapped by LANVOVEXError with gModuleName and the method's name.
''' </summary>
Public Class bBillsControl
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so errors raised here can be traced to
    ''' this class and method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBillsControl"

    ''' <summary>
    ''' Kept only in memory: FillProperties, FillRs and RecordChanges do not touch it, so it is
    ''' neither loaded, stored nor logged.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarCode As Short
    Private mvarDescription As String
    Private mvarcallingCode As String
    ''' <summary>
    ''' BaseType 7 and 8 switch FillRs, IsValid and fIsControlSetForType to the issue and advice
    ''' accounts. Types 1 to 6 share one list of thirteen required accounts in fIsControlSetForType.
    ''' </summary>
    Private mvarBaseType As Short
    ''' <summary>
    ''' The Double fields from here on mostly hold values that IsValid passes to
    ''' bAccounts.GetRecord. 0 stands for unset, because FillProperties reads NULL as 0 and FillRs
    ''' writes 0 back as NULL.
    ''' </summary>
    Private mvarcommincomeplac As Double
    Private mvarcommpaidplac As Double
    Private mvarpostageincomeplac As Double
    Private mvarpostagepaidplac As Double
    Private mvarmiscincomeplac As Double
    Private mvarmiscpaidplac As Double
    Private mvarinterestrecplac As Double
    Private mvarodintrecvplac As Double
    Private mvarmarginglac As Double
    Private mvarrebateexpplac As Double
    Private mvardiscountglac As Double
    Private mvarpurchaseglac As Double
    Private mvarnegochgplac As Double
    Private mvarobcadvglac As Double
    Private mvarStatus As Short
    Private mvarchqreturnchrgplac As Double
    ''' <summary>
    ''' Byte range 0 to 255. FillRs writes it to the row only when BaseType is 7 or 8.
    ''' </summary>
    Private mvarRefundInterest As Byte
    Private mvarMaxExtDays As Short
    ''' <summary>
    ''' FillRs writes it for every BaseType, and IsValid checks it for every BaseType. Types 7 and 8
    ''' report a failure with Msg0069, other types with literal text.
    ''' </summary>
    Private mvarGLNo As Double
    Private mvarBCPOIssueGLAc As Double
    Private mvarOthBankDDIssueGLAc As Double
    Private mvarSelfBrAdvGLAc As Double
    Private mvarSelfBrDDIssueGLAc As Double
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property callingCode() As String
        Get
            callingCode = mvarcallingCode
        End Get
        Set(ByVal Value As String)
            mvarcallingCode = Value
        End Set
    End Property

    Public Property BaseType() As Short
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal Value As Short)
            mvarBaseType = Value
        End Set
    End Property

    ''' <summary>
    ''' IsValid checks it for every BaseType, and fIsControlSetForType requires it above 0 for each
    ''' BaseType from 1 to 8.
    ''' </summary>
    Public Property commincomeplac() As Double
        Get
            commincomeplac = mvarcommincomeplac
        End Get
        Set(ByVal Value As Double)
            mvarcommincomeplac = Value
        End Set
    End Property

    Public Property commpaidplac() As Double
        Get
            commpaidplac = mvarcommpaidplac
        End Get
        Set(ByVal Value As Double)
            mvarcommpaidplac = Value
        End Set
    End Property

    ''' <summary>
    ''' Like commincomeplac, it is checked in IsValid for every type and required above 0 for types
    ''' 1 to 8 in fIsControlSetForType.
    ''' </summary>
    Public Property postageincomeplac() As Double
        Get
            postageincomeplac = mvarpostageincomeplac
        End Get
        Set(ByVal Value As Double)
            mvarpostageincomeplac = Value
        End Set
    End Property

    Public Property postagepaidplac() As Double
        Get
            postagepaidplac = mvarpostagepaidplac
        End Get
        Set(ByVal Value As Double)
            mvarpostagepaidplac = Value
        End Set
    End Property

    Public Property miscincomeplac() As Double
        Get
            miscincomeplac = mvarmiscincomeplac
        End Get
        Set(ByVal Value As Double)
            mvarmiscincomeplac = Value
        End Set
    End Property

    Public Property miscpaidplac() As Double
        Get
            miscpaidplac = mvarmiscpaidplac
        End Get
        Set(ByVal Value As Double)
            mvarmiscpaidplac = Value
        End Set
    End Property

    Public Property interestrecplac() As Double
        Get
            interestrecplac = mvarinterestrecplac
        End Get
        Set(ByVal Value As Double)
            mvarinterestrecplac = Value
        End Set
    End Property

    Public Property odintrecvplac() As Double
        Get
            odintrecvplac = mvarodintrecvplac
        End Get
        Set(ByVal Value As Double)
            mvarodintrecvplac = Value
        End Set
    End Property

    Public Property marginglac() As Double
        Get
            marginglac = mvarmarginglac
        End Get
        Set(ByVal Value As Double)
            mvarmarginglac = Value
        End Set
    End Property

    Public Property rebateexpplac() As Double
        Get
            rebateexpplac = mvarrebateexpplac
        End Get
        Set(ByVal Value As Double)
            mvarrebateexpplac = Value
        End Set
    End Property

    Public Property discountglac() As Double
        Get
            discountglac = mvardiscountglac
        End Get
        Set(ByVal Value As Double)
            mvardiscountglac = Value
        End Set
    End Property

    Public Property purchaseglac() As Double
        Get
            purchaseglac = mvarpurchaseglac
        End Get
        Set(ByVal Value As Double)
            mvarpurchaseglac = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes it for every type and fIsControlSetForType requires it for types 1 to 8.
    ''' IsValid looks it up only for types other than 7 and 8.
    ''' </summary>
    Public Property negochgplac() As Double
        Get
            negochgplac = mvarnegochgplac
        End Get
        Set(ByVal Value As Double)
            mvarnegochgplac = Value
        End Set
    End Property

    Public Property obcadvglac() As Double
        Get
            obcadvglac = mvarobcadvglac
        End Get
        Set(ByVal Value As Double)
            mvarobcadvglac = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs stores 0 as NULL and FillProperties reads NULL back as 0, so 0 and NULL mean the same
    ''' status here.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property chqreturnchrgplac() As Double
        Get
            chqreturnchrgplac = mvarchqreturnchrgplac
        End Get
        Set(ByVal Value As Double)
            mvarchqreturnchrgplac = Value
        End Set
    End Property

    Public Property GlNo() As Double
        Get
            GlNo = mvarGLNo
        End Get
        Set(ByVal Value As Double)
            mvarGLNo = Value
        End Set
    End Property
    Public Property BCPOIssueGLAc() As Double
        Get
            BCPOIssueGLAc = mvarBCPOIssueGLAc
        End Get
        Set(ByVal Value As Double)
            mvarBCPOIssueGLAc = Value
        End Set
    End Property

    Public Property OthBankDDIssueGLAc() As Double
        Get
            OthBankDDIssueGLAc = mvarOthBankDDIssueGLAc
        End Get
        Set(ByVal Value As Double)
            mvarOthBankDDIssueGLAc = Value
        End Set
    End Property

    Public Property SelfBrAdvGLAc() As Double
        Get
            SelfBrAdvGLAc = mvarSelfBrAdvGLAc
        End Get
        Set(ByVal Value As Double)
            mvarSelfBrAdvGLAc = Value
        End Set
    End Property

    Public Property SelfBrDDIssueGLAc() As Double
        Get
            SelfBrDDIssueGLAc = mvarSelfBrDDIssueGLAc
        End Get
        Set(ByVal Value As Double)
            mvarSelfBrDDIssueGLAc = Value
        End Set
    End Property
    ''' <summary>
    ''' FillProperties does not read it and FillRs puts it in no column. A value the caller sets
    ''' therefore survives GetRecord, and RecordChanges takes its current value as the old one.
    ''' </summary>
    Private mvarHOGLAc As Double
    Public Property HOGLAc() As Double
        Get
            HOGLAc = mvarHOGLAc
        End Get
        Set(ByVal Value As Double)
            mvarHOGLAc = Value
        End Set
    End Property
    ''' <summary>
    ''' Written to the row only for BaseType 7 and 8. A stored value outside the Short range makes
    ''' FillProperties fail.
    ''' </summary>
    Public Property MaxExtDays() As Short
        Get
            MaxExtDays = mvarMaxExtDays
        End Get
        Set(ByVal Value As Short)
            mvarMaxExtDays = Value
        End Set
    End Property
    Public Property RefundInterest() As Byte
        Get
            RefundInterest = mvarRefundInterest
        End Get
        Set(ByVal Value As Byte)
            mvarRefundInterest = Value
        End Set
    End Property
    ''' <summary>
    ''' Backs InterestPeriod, which maps to the InterestPeriod column. RecordChanges logs it under
    ''' the field name InterestPrd.
    ''' </summary>
    Private mvarInterestPrd As Byte
    Public Property InterestPeriod() As Byte
        Get
            InterestPeriod = mvarInterestPrd
        End Get
        Set(ByVal Value As Byte)
            mvarInterestPrd = Value
        End Set
    End Property
    Private mvarIntReceivable As Double
    Public Property IntReceivable() As Double
        Get
            IntReceivable = mvarIntReceivable
        End Get
        Set(ByVal Value As Double)
            mvarIntReceivable = Value
        End Set
    End Property
    Private mvarControltype As Short
    Public Property Controltype() As Short
        Get
            Controltype = mvarControltype
        End Get
        Set(ByVal Value As Short)
            mvarControltype = Value
        End Set
    End Property
    Private mvarCashGLAccount As System.Double
    ''' <summary>
    ''' CashGLAccount
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    Public Property CashGLAccount() As Double
        Get
            Return Me.mvarCashGLAccount
        End Get
        Set(ByVal Value As Double)
            Me.mvarCashGLAccount = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row. NULL
    ''' columns become 0 or "". IIf returns Object, so each value is converted to the property's
    ''' type on assignment. A stored value outside that type's range fails, for example anything
    ''' over 255 for a Byte property, and the error is rethrown through LANVOVEXError. HOGLAc is not
    ''' read here and keeps its current value.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                ' IIf evaluates both branches, so each column is read even when it is NULL. A
                ' column name missing from rsMain throws at that line and leaves the properties
                ' filled before it already changed.
                Code = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                Description = IIf(IsDBNull(.Rows(0)("description")), "", .Rows(0)("description"))
                callingCode = IIf(IsDBNull(.Rows(0)("callingCode")), "", .Rows(0)("callingCode"))
                BaseType = IIf(IsDBNull(.Rows(0)("basetype")), 0, .Rows(0)("basetype"))
                commincomeplac = IIf(IsDBNull(.Rows(0)("commincomeplac")), 0, .Rows(0)("commincomeplac"))
                commpaidplac = IIf(IsDBNull(.Rows(0)("commpaidplac")), 0, .Rows(0)("commpaidplac"))
                postageincomeplac = IIf(IsDBNull(.Rows(0)("postageincomeplac")), 0, .Rows(0)("postageincomeplac"))
                postagepaidplac = IIf(IsDBNull(.Rows(0)("postagepaidplac")), 0, .Rows(0)("postagepaidplac"))
                miscincomeplac = IIf(IsDBNull(.Rows(0)("miscincomeplac")), 0, .Rows(0)("miscincomeplac"))
                miscpaidplac = IIf(IsDBNull(.Rows(0)("miscpaidplac")), 0, .Rows(0)("miscpaidplac"))
                interestrecplac = IIf(IsDBNull(.Rows(0)("interestrecplac")), 0, .Rows(0)("interestrecplac"))
                odintrecvplac = IIf(IsDBNull(.Rows(0)("odintrecvplac")), 0, .Rows(0)("odintrecvplac"))
                marginglac = IIf(IsDBNull(.Rows(0)("marginglac")), 0, .Rows(0)("marginglac"))
                rebateexpplac = IIf(IsDBNull(.Rows(0)("rebateexpplac")), 0, .Rows(0)("rebateexpplac"))
                discountglac = IIf(IsDBNull(.Rows(0)("discountglac")), 0, .Rows(0)("discountglac"))
                purchaseglac = IIf(IsDBNull(.Rows(0)("purchaseglac")), 0, .Rows(0)("purchaseglac"))
                negochgplac = IIf(IsDBNull(.Rows(0)("negochgplac")), 0, .Rows(0)("negochgplac"))
                obcadvglac = IIf(IsDBNull(.Rows(0)("obcadvglac")), 0, .Rows(0)("obcadvglac"))
                Status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                chqreturnchrgplac = IIf(IsDBNull(.Rows(0)("chqreturnchrgplac")), 0, .Rows(0)("chqreturnchrgplac"))
                GlNo = IIf(IsDBNull(.Rows(0)("GlNo")), 0, .Rows(0)("GlNo"))
                BCPOIssueGLAc = IIf(IsDBNull(.Rows(0)("BCPOIssueGLAc")), 0, .Rows(0)("BCPOIssueGLAc"))
                OthBankDDIssueGLAc = IIf(IsDBNull(.Rows(0)("OthBankDDIssueGLAc")), 0, .Rows(0)("OthBankDDIssueGLAc"))
                SelfBrAdvGLAc = IIf(IsDBNull(.Rows(0)("SelfBrAdvGLAc")), 0, .Rows(0)("SelfBrAdvGLAc"))
                SelfBrDDIssueGLAc = IIf(IsDBNull(.Rows(0)("SelfBrDDIssueGLAc")), 0, .Rows(0)("SelfBrDDIssueGLAc"))
                MaxExtDays = IIf(IsDBNull(.Rows(0)("MaxExtDays")), 0, .Rows(0)("MaxExtDays"))
                RefundInterest = IIf(IsDBNull(.Rows(0)("RefundInterest")), 0, .Rows(0)("RefundInterest"))
                InterestPeriod = IIf(IsDBNull(.Rows(0)("InterestPeriod")), 0, .Rows(0)("InterestPeriod"))
                IntReceivable = IIf(IsDBNull(.Rows(0)("IntReceivable")), 0, .Rows(0)("IntReceivable"))
                Controltype = IIf(IsDBNull(.Rows(0)("Controltype")), 0, .Rows(0)("Controltype"))
                CashGLAccount = IIf(IsDBNull(.Rows(0)("CashGLAccount")), 0, .Rows(0)("CashGLAccount"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties by copying the properties into row 0 of rsMain, with 0 or "" becoming
    ''' NULL so a round trip keeps NULL as NULL. The columns written depend on BaseType. Skipped
    ''' columns keep what row 0 already holds, which is the stored value on an update or the NewRow
    ''' default on an insert. The code column and HOGLAc are never written.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("description") = IIf(Description = "", DBNull.Value, Description)
                .Rows(0).Item("callingCode") = IIf(callingCode = "", DBNull.Value, callingCode)
                .Rows(0).Item("basetype") = IIf(BaseType = 0, DBNull.Value, BaseType)
                .Rows(0).Item("commincomeplac") = IIf(commincomeplac = 0, DBNull.Value, commincomeplac)
                .Rows(0).Item("postageincomeplac") = IIf(postageincomeplac = 0, DBNull.Value, postageincomeplac)
                .Rows(0).Item("miscincomeplac") = IIf(miscincomeplac = 0, DBNull.Value, miscincomeplac)
                .Rows(0).Item("negochgplac") = IIf(negochgplac = 0, DBNull.Value, negochgplac)
                ' For BaseType 7 or 8 only the extension settings are written here. The paid,
                ' interest, margin, rebate, discount, purchase, advance and cheque return columns
                ' are left as row 0 holds them. Example: on a type 8 record a changed discountglac
                ' stays in the property only and the column keeps its earlier value.
                If BaseType = 8 Or BaseType = 7 Then
                    .Rows(0).Item("MaxExtDays") = IIf(MaxExtDays = 0, DBNull.Value, MaxExtDays)
                    .Rows(0).Item("RefundInterest") = IIf(RefundInterest = 0, DBNull.Value, RefundInterest)
                Else
                    .Rows(0).Item("commpaidplac") = IIf(commpaidplac = 0, DBNull.Value, commpaidplac)
                    .Rows(0).Item("postagepaidplac") = IIf(postagepaidplac = 0, DBNull.Value, postagepaidplac)
                    .Rows(0).Item("miscpaidplac") = IIf(miscpaidplac = 0, DBNull.Value, miscpaidplac)
                    .Rows(0).Item("interestrecplac") = IIf(interestrecplac = 0, DBNull.Value, interestrecplac)
                    .Rows(0).Item("odintrecvplac") = IIf(odintrecvplac = 0, DBNull.Value, odintrecvplac)
                    .Rows(0).Item("marginglac") = IIf(marginglac = 0, DBNull.Value, marginglac)
                    .Rows(0).Item("rebateexpplac") = IIf(rebateexpplac = 0, DBNull.Value, rebateexpplac)
                    .Rows(0).Item("discountglac") = IIf(discountglac = 0, DBNull.Value, discountglac)
                    .Rows(0).Item("purchaseglac") = IIf(purchaseglac = 0, DBNull.Value, purchaseglac)
                    .Rows(0).Item("obcadvglac") = IIf(obcadvglac = 0, DBNull.Value, obcadvglac)
                    .Rows(0).Item("chqreturnchrgplac") = IIf(chqreturnchrgplac = 0, DBNull.Value, chqreturnchrgplac)
                    .Rows(0).Item("GLNo") = IIf(GlNo = 0, DBNull.Value, GlNo)
                End If
                .Rows(0).Item("status") = IIf(Status = 0, DBNull.Value, Status)
                ' With the Else branch above, GLNo is written for every BaseType. Types 7 and 8
                ' also write the four issue and advice accounts, which other types leave as they
                ' are.
                If BaseType = 8 Or BaseType = 7 Then
                    .Rows(0).Item("GLNo") = IIf(GlNo = 0, DBNull.Value, GlNo)
                    .Rows(0).Item("BCPOIssueGLAc") = IIf(BCPOIssueGLAc = 0, DBNull.Value, BCPOIssueGLAc)
                    .Rows(0).Item("OthBankDDIssueGLAc") = IIf(OthBankDDIssueGLAc = 0, DBNull.Value, OthBankDDIssueGLAc)
                    .Rows(0).Item("SelfBrAdvGLAc") = IIf(SelfBrAdvGLAc = 0, DBNull.Value, SelfBrAdvGLAc)
                    .Rows(0).Item("SelfBrDDIssueGLAc") = IIf(SelfBrDDIssueGLAc = 0, DBNull.Value, SelfBrDDIssueGLAc)
                End If
                ' These four columns are written for every BaseType, each with 0 turned into NULL.
                .Rows(0).Item("InterestPeriod") = IIf(InterestPeriod = 0, DBNull.Value, InterestPeriod)
                .Rows(0).Item("IntReceivable") = IIf(IntReceivable = 0, DBNull.Value, IntReceivable)
                .Rows(0).Item("Controltype") = IIf(Controltype = 0, DBNull.Value, Controltype)
                .Rows(0).Item("CashGLAccount") = IIf(CashGLAccount = 0, DBNull.Value, CashGLAccount)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Private dBillsControl As New dBillsControl
    ''' <summary>
    ''' RecordChanges sets it to True when any field differs. Nothing in this class sets it back to
    ''' False.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Holds messages from IsValid and fIsControlSetForType, each followed by "|", and both methods
    ''' clear it first. Example: two failing accounts give "first message|second message|".
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' RecordChanges overwrites it with a fresh ChangeHistoryBatchID on each run, so all entries
    ''' logged in one save share one batch.
    ''' </summary>
    Public iBatchID As Integer
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' Passed in both operator positions of every AddChanges call and of the ADDChangeHistory call.
    ''' </summary>
    Public CorrectedOpr As Integer
    ''' <summary>
    ''' Passed as the node in history entries; AddChanges receives it twice per call.
    ''' </summary>
    Public CorrectedNode As Integer
    ''' <summary>
    ''' A value of 0 counts as unset. An insert replaces it with 9999 before logging, and the field
    ''' keeps 9999 afterwards.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    Public AddEdit As EnumClass.AcAddEditEnum
    ''' <summary>
    ''' FillProperties, FillRs and RecordChanges all work on Rows(0) of this table only. Every
    ''' GetRecord, GetRecForBaseAndCallingCode and InsertUpdateRecord call replaces it.
    ''' </summary>
    Private rsMain As DataTable

    Public Function SaveAll() As Boolean

    End Function

    ''' <summary>
    ''' Loads the record for pBillCtrlType into rsMain and then into the properties. Returns True
    ''' when at least one row comes back, and only row 0 is copied. With no rows it returns the
    ''' default False, the properties keep their earlier values, and rsMain holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBillCtrlType As Short) As Boolean
        Try
            Dim dBillsControl As New dBillsControl
            ' The second argument is always an empty string here. The local dBillsControl is a
            ' separate object from the class field of the same name.
            rsMain = dBillsControl.GetRecord(pBillCtrlType, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True

                Exit Function
            End If
            dBillsControl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetRecord, but the row is chosen by base type and calling code. Both ByRef
    ''' arguments are only read and come back unchanged.
    ''' </summary>
    Public Function GetRecForBaseAndCallingCode(ByRef pBaseType As Short, ByRef pCallingCode As String) As Boolean
        Try
            Dim dBillsControl As New dBillsControl
            rsMain = dBillsControl.GetRecForBaseAndCallingCode(pBaseType, pCallingCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecForBaseAndCallingCode = True

                Exit Function
            End If
            dBillsControl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForBaseAndCallingCode", gModuleName)
        End Try


    End Function
    ''' <summary>
    ''' Builds row 0 of rsMain from the properties and returns the result of
    ''' dBillsControl.InsertUpdateRecord. In Update mode the stored row is found by BaseType and
    ''' callingCode, so those two properties choose which record is overwritten. Every other mode
    ''' builds a new row. RecordChanges runs only when an existing row is found, and the "New Code"
    ''' history entry is written only in Insert mode.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim dBillsControl As New dBillsControl
            Dim drNEW As DataRow
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                rsMain = dBillsControl.GetRecForBaseAndCallingCode(BaseType, callingCode, "")
                If rsMain.Rows.Count = 0 Then
                    ' The table fetched for code "99" supplies the columns for a new row. FillRs
                    ' and the history call below only touch Rows(0), so the new row is inserted at
                    ' index 0. An Edit that reaches this path gets
                    ' no "New Code" history entry, because that entry is written only in Add mode.
                    rsMain = dBillsControl.GetRecord("99", "")
                    drNEW = rsMain.NewRow
                    rsMain.Rows.InsertAt(drNEW, 0)
                Else
                    ' Must run before FillRs, because it reads row 0 as the old values and FillRs
                    ' then overwrites that row with the properties. Swapping the two calls would
                    ' make every old value equal its new one, so nothing would be logged. It also
                    ' sets Code to the stored code.
                    RecordChanges()
                End If
            Else

                ' Same blank-row construction as the no-match case above, with the new row placed
                ' at index 0 ahead of any rows the fetch returned.
                rsMain = dBillsControl.GetRecord("99", "")
                drNEW = rsMain.NewRow
                rsMain.Rows.InsertAt(drNEW, 0)
            End If
            Call FillRs()
            ' The method returns whatever dBillsControl reports. The history entry below is
            ' written after this call without looking at that result.
            InsertUpdateRecord = dBillsControl.InsertUpdateRecord(rsMain)
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' 0 is swapped for 9999 in the public field itself, so later inserts through the
                ' same object also use 9999 unless the caller resets it.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ' Each Val(x & "") reads the code back from row 0 after the save call. Appending
                ' "" turns a NULL into "", which Val reads as 0, so a code that is still NULL is
                ' logged as 0 rather than throwing. Example: a code of 12 gives the text "New Code
                ' 12" and 12 in each numeric position.
                ADDChangeHistory(CorrectedBranchCode, "BillsControl", "Code", Val(rsMain.Rows(0).Item("Code") & ""), "New Code " & Val(rsMain.Rows(0).Item("Code") & ""), Val(rsMain.Rows(0).Item("Code") & ""), 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Val(rsMain.Rows(0).Item("Code") & ""), 0, Nothing, Nothing, 0)
            End If
            dBillsControl = Nothing
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Looks up each account the BaseType uses through bAccounts.GetRecord and adds a message for
    ''' every one not found, without stopping at the first failure. Returns False if any lookup
    ''' failed. The three income accounts are checked for every type. Types 7 and 8 add GlNo and
    ''' four issue and advice accounts, and other types add thirteen more. MaxExtDays,
    ''' RefundInterest, rebateexpplac, HOGLAc, Controltype and CashGLAccount are not checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        ErrorStr = ""
        IsValid = True
        Try
            Dim objAccount As bAccounts
            ' One bAccounts object serves every lookup below, and the arguments after the account
            ' number are the same in each call.
            objAccount = New bAccounts
            If Not objAccount.GetRecord(commincomeplac, Nothing, 0, 0, True, True) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0054") & "|"
                IsValid = False
            End If
            If Not objAccount.GetRecord(postageincomeplac, Nothing, 0, 0, True, True) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0055") & "|"
                IsValid = False
            End If
            If Not objAccount.GetRecord(miscincomeplac, Nothing, 0, 0, True, True) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0056") & "|"
                IsValid = False
            End If
            ' The empty Then branch sends types 7 and 8 past this block. Their own accounts are
            ' checked in the separate block further down.
            If BaseType = 8 Or BaseType = 7 Then
            Else
                If Not objAccount.GetRecord(purchaseglac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0057") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(discountglac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0058") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(marginglac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0059") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(obcadvglac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0060") & "|"
                    IsValid = False
                End If
                ' This failure adds literal text instead of a resource message. The same account
                ' on types 7 and 8 reports Msg0069 below.
                If Not objAccount.GetRecord(GlNo, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & "GL A/C is invalid - NOT FOUND" & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(interestrecplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0061") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(negochgplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0062") & "|"
                    IsValid = False
                End If
                'check it is a P & L Account
                If Not objAccount.GetRecord(odintrecvplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0063") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(chqreturnchrgplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0064") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(commpaidplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0065") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(postagepaidplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0066") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(miscpaidplac, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0067") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(IntReceivable, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0068") & "|"
                    IsValid = False
                End If
            End If
            ' Runs only for 7 and 8, so no account is looked up twice in one call even though GlNo
            ' appears in both blocks.
            If BaseType = 8 Or BaseType = 7 Then
                If Not objAccount.GetRecord(GlNo, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0069") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(BCPOIssueGLAc, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0070") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(SelfBrAdvGLAc, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0071") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(SelfBrDDIssueGLAc, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0072") & "|"
                    IsValid = False
                End If
                If Not objAccount.GetRecord(OthBankDDIssueGLAc, Nothing, 0, 0, True, True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0073") & "|"
                    IsValid = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Both branches make the same call with 0 as the first argument, so the result depends only on
    ''' the two parameters. An omitted pBillsType arrives as Nothing, which for an enum is its zero
    ''' value.
    ''' </summary>
    Public Function fGetBaseTypeList(Optional ByVal pBillsType As EnumClass.EnBillsModule = Nothing, Optional ByVal pControlType As Short = 0) As DataTable
        Try
            Dim dBillsControl As New dBillsControl
            If IsNothing(pBillsType) Then
                fGetBaseTypeList = dBillsControl.fGetBaseTypeList(0, pBillsType, pControlType)
            Else
                fGetBaseTypeList = dBillsControl.fGetBaseTypeList(0, pBillsType, pControlType)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseTypeList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Joins the ParamArray values into one comma-separated string and passes it with intListOpt to
    ''' dBillsControl. Example: the values 3, 5 and 7 give "3, 5, 7". With no values UBound returns
    ''' -1, the loop does not run, and an empty string is passed.
    ''' </summary>
    Public Function fGetBaseTypeListForMultipleBT(ByRef intListOpt As EnumClass.myListOptions, ByVal ParamArray pBillModuleType() As Object) As DataTable
        Dim pBillModule As String = ""
        Dim intCount As Integer
        Try
            For intCount = 0 To UBound(pBillModuleType)
                If intCount = 0 Then
                    pBillModule = pBillModuleType(intCount)
                Else
                    pBillModule = pBillModule & ", " & pBillModuleType(intCount)
                End If
            Next

            Dim dBillsControl As New dBillsControl
            fGetBaseTypeListForMultipleBT = dBillsControl.fGetBaseTypeListForMultipleBT(intListOpt, pBillModule)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseTypeListForMultipleBT", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' True returns the OCC/OBC base list and False the ICC/IBC list, each taken as is from
    ''' dBillsControl.
    ''' </summary>
    Public Function fGetBaseList(ByVal IsListForOCC As Boolean) As DataTable
        Try
            Dim dBillsControl As New dBillsControl
            If IsListForOCC Then
                fGetBaseList = dBillsControl.fGetOCCOBCBaseList()
            Else
                fGetBaseList = dBillsControl.fGetICCIBCBaseList()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseList", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Reads the value stored in pFieldName for record pCode and returns it only when
    ''' bAccounts.GetRecord finds that account. Example: a stored 1234 whose account exists returns
    ''' 1234. If that account is not found, it returns 0. A stored 0 skips the lookup and returns 0
    ''' straight away.
    ''' </summary>
    Public Function fCheckFieldValues(ByRef pFieldName As EnumClass.BillsControlFields, ByVal pCode As Integer) As Double
        Try
            Dim dBillsControl As New dBillsControl
            Dim bAccount As New bAccounts
            Dim retValue As Double
            retValue = dBillsControl.fCheckFieldValues(pFieldName, pCode)
            If retValue <> 0 Then
                If bAccount.GetRecord(retValue) Then
                    fCheckFieldValues = retValue
                    Exit Function
                Else
                    Return (0)
                End If
            Else
                fCheckFieldValues = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCheckFieldValues", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to dBillsControl; the table comes back unchanged.
    ''' </summary>
    Public Function fGetBillTypeForBillsReceive() As DataTable
        Try
            Dim dBillsControl As New dBillsControl
            Return dBillsControl.fGetBillTypeForBillsReceive()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBillTypeForBillsReceive", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Calls GetRecord, which replaces rsMain and the properties, then checks that every account
    ''' the BaseType needs is above 0. Types 1 to 6 need the same thirteen accounts and types 7 and
    ''' 8 the same seven. One Msg0074 entry is added however many are missing. A BaseType outside 1
    ''' to 8 passes with True, and a missing record returns False with ErrorStr left empty.
    ''' </summary>
    Public Function fIsControlSetForType(ByRef pBillType As Short) As Boolean
        ErrorStr = ""
        Try
            fIsControlSetForType = True
            If GetRecord(pBillType) Then
                Select Case BaseType
                    Case 1
                        ' Or evaluates every operand, so all thirteen fEmptyNull calls run even
                        ' after one returns True. Example: interestrecplac at 0 alone is enough to
                        ' add Msg0074 and return False.
                        If fEmptyNull(commincomeplac) Or fEmptyNull(commpaidplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(postagepaidplac) Or fEmptyNull(miscincomeplac) Or fEmptyNull(miscpaidplac) Or fEmptyNull(interestrecplac) Or fEmptyNull(odintrecvplac) Or fEmptyNull(negochgplac) Or fEmptyNull(chqreturnchrgplac) Or fEmptyNull(purchaseglac) Or fEmptyNull(marginglac) Or fEmptyNull(discountglac) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 2
                        If fEmptyNull(commincomeplac) Or fEmptyNull(commpaidplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(postagepaidplac) Or fEmptyNull(miscincomeplac) Or fEmptyNull(miscpaidplac) Or fEmptyNull(interestrecplac) Or fEmptyNull(odintrecvplac) Or fEmptyNull(negochgplac) Or fEmptyNull(chqreturnchrgplac) Or fEmptyNull(purchaseglac) Or fEmptyNull(marginglac) Or fEmptyNull(discountglac) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 3
                        If fEmptyNull(commincomeplac) Or fEmptyNull(commpaidplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(postagepaidplac) Or fEmptyNull(miscincomeplac) Or fEmptyNull(miscpaidplac) Or fEmptyNull(interestrecplac) Or fEmptyNull(odintrecvplac) Or fEmptyNull(negochgplac) Or fEmptyNull(chqreturnchrgplac) Or fEmptyNull(purchaseglac) Or fEmptyNull(marginglac) Or fEmptyNull(discountglac) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 4
                        If fEmptyNull(commincomeplac) Or fEmptyNull(commpaidplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(postagepaidplac) Or fEmptyNull(miscincomeplac) Or fEmptyNull(miscpaidplac) Or fEmptyNull(interestrecplac) Or fEmptyNull(odintrecvplac) Or fEmptyNull(negochgplac) Or fEmptyNull(chqreturnchrgplac) Or fEmptyNull(purchaseglac) Or fEmptyNull(marginglac) Or fEmptyNull(discountglac) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 5
                        If fEmptyNull(commincomeplac) Or fEmptyNull(commpaidplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(postagepaidplac) Or fEmptyNull(miscincomeplac) Or fEmptyNull(miscpaidplac) Or fEmptyNull(interestrecplac) Or fEmptyNull(odintrecvplac) Or fEmptyNull(negochgplac) Or fEmptyNull(chqreturnchrgplac) Or fEmptyNull(purchaseglac) Or fEmptyNull(marginglac) Or fEmptyNull(discountglac) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 6
                        If fEmptyNull(commincomeplac) Or fEmptyNull(commpaidplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(postagepaidplac) Or fEmptyNull(miscincomeplac) Or fEmptyNull(miscpaidplac) Or fEmptyNull(interestrecplac) Or fEmptyNull(odintrecvplac) Or fEmptyNull(negochgplac) Or fEmptyNull(chqreturnchrgplac) Or fEmptyNull(purchaseglac) Or fEmptyNull(marginglac) Or fEmptyNull(discountglac) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 7
                        ' Types 7 and 8 need the three issue accounts, the advice account and
                        ' three income or charge accounts. Example: negochgplac at 0 on a type 8
                        ' record adds Msg0074 and returns False.
                        If fEmptyNull(SelfBrDDIssueGLAc) Or fEmptyNull(OthBankDDIssueGLAc) Or fEmptyNull(SelfBrAdvGLAc) Or fEmptyNull(commincomeplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(negochgplac) Or fEmptyNull(BCPOIssueGLAc) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                    Case 8
                        If fEmptyNull(SelfBrDDIssueGLAc) Or fEmptyNull(OthBankDDIssueGLAc) Or fEmptyNull(SelfBrAdvGLAc) Or fEmptyNull(commincomeplac) Or fEmptyNull(postageincomeplac) Or fEmptyNull(negochgplac) Or fEmptyNull(BCPOIssueGLAc) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0074") & "|"
                            fIsControlSetForType = False
                        End If
                End Select
            Else
                fIsControlSetForType = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsControlSetForType", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Treats any value at or below 0 as unset, so a negative number counts as missing, as does the
    ''' 0 that FillProperties gives a NULL column. Example: -5 and 0 give True, 1001 gives False.
    ''' pVal is ByRef but is only read.
    ''' </summary>
    Private Function fEmptyNull(ByRef pVal As Double) As Boolean
        Try
            If pVal <= 0 Then
                fEmptyNull = True
            Else
                fEmptyNull = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fEmptyNull", gModuleName)
        End Try
    End Function
    '19 Oct 2007

    Public Function fGetHOAdvGLAc() As Double
        ' Returns dBillsControl's value as is, without setting the HOGLAc property.
        Try
            Dim objdBills As New dBillsControl
            With objdBills
                fGetHOAdvGLAc = .fGetHOAdvGLAc()
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetHOAdvGLAc", gModuleName)
        End Try
    End Function
    Public Function GetCodeList() As DataTable
        Try
            ' Pass-through; the returned table comes straight from dBillsControl.GetCodeList.
            Dim objdBills As New dBillsControl
            GetCodeList = objdBills.GetCodeList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCodeList", gModuleName)
        End Try
    End Function

#Region "Correction Correction"
    ''' <summary>
    ''' Compares the stored values still in row 0 of rsMain with the current properties. It adds one
    ''' change history entry for each field that differs, all under one batch ID and the working
    ''' date of module 9999. It is called only from the update path of InsertUpdateRecord, before
    ''' FillRs rewrites row 0.
    ''' </summary>
    Private Sub RecordChanges()
        ' Never changed, so every AddChanges call passes 0 in this position.
        Dim lngOldBaseType As Short = 0
        Dim CorrectionDate
        Dim oldCode As Short
        Dim oldnewCode As String
        Dim oldnewcallingCode As String
        Dim oldBaseType As Short
        Dim oldcommincomeplac As Double
        Dim oldcommpaidplac As Double
        Dim oldpostageincomeplac As Double
        Dim oldpostagepaidplac As Double
        Dim oldmiscincomeplac As Double
        Dim oldmiscpaidplac As Double
        Dim oldinterestrecplac As Double
        Dim oldodintrecvplac As Double
        Dim oldmarginglac As Double
        Dim oldrebateexpplac As Double
        Dim olddiscountglac As Double
        Dim oldpurchaseglac As Double
        Dim oldnegochgplac As Double
        Dim oldobcadvglac As Double
        Dim oldStatus As Short
        Dim oldchqreturnchrgplac As Double
        Dim oldGLNo As Double
        Dim oldBCPOIssueGLAc As Double
        Dim oldOthBankDDIssueGLAc As Double
        Dim oldSelfBrAdvGLAc As Double
        Dim oldSelfBrDDIssueGLAc As Double
        Dim oldRefundInterest As Byte
        Dim oldInterestPrd As Byte
        Dim oldIntReceivable As Double

        Dim oldMaxExtDays As Short
        Dim oldControltype As Short
        Dim oldHOGLAc As Double
        Dim oldCashGLAccount As Double

        Dim objChangeHistory As bChangeHistory

        ' 9999 is used both to fetch the working date and as the module ID of each entry.
        ' intRecordId1 is passed through Val as 1.
        Dim intModuleId As Short = 9999
        Dim intRecordId1 As Short = 1


        Try

            ' The date and the batch ID are taken before any comparison, so a batch number is used
            ' up even when no field differs.
            CorrectionDate = FetchWorkingDate(intModuleId)
            iBatchID = GetCorrectionBatchID()


            With rsMain
                'OPEN OLD VALUES
                oldCode = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                ' Holds the stored description, which is compared with Description below.
                oldnewCode = IIf(IsDBNull(.Rows(0)("description")), "", .Rows(0)("description"))
                oldnewcallingCode = IIf(IsDBNull(.Rows(0)("callingCode")), "", .Rows(0)("callingCode"))
                oldBaseType = IIf(IsDBNull(.Rows(0)("basetype")), 0, .Rows(0)("basetype"))
                oldcommincomeplac = IIf(IsDBNull(.Rows(0)("commincomeplac")), 0, .Rows(0)("commincomeplac"))
                oldcommpaidplac = IIf(IsDBNull(.Rows(0)("commpaidplac")), 0, .Rows(0)("commpaidplac"))
                oldpostageincomeplac = IIf(IsDBNull(.Rows(0)("postageincomeplac")), 0, .Rows(0)("postageincomeplac"))
                oldpostagepaidplac = IIf(IsDBNull(.Rows(0)("postagepaidplac")), 0, .Rows(0)("postagepaidplac"))
                oldmiscincomeplac = IIf(IsDBNull(.Rows(0)("miscincomeplac")), 0, .Rows(0)("miscincomeplac"))
                oldmiscpaidplac = IIf(IsDBNull(.Rows(0)("miscpaidplac")), 0, .Rows(0)("miscpaidplac"))
                oldinterestrecplac = IIf(IsDBNull(.Rows(0)("interestrecplac")), 0, .Rows(0)("interestrecplac"))
                oldodintrecvplac = IIf(IsDBNull(.Rows(0)("odintrecvplac")), 0, .Rows(0)("odintrecvplac"))
                oldmarginglac = IIf(IsDBNull(.Rows(0)("marginglac")), 0, .Rows(0)("marginglac"))
                oldrebateexpplac = IIf(IsDBNull(.Rows(0)("rebateexpplac")), 0, .Rows(0)("rebateexpplac"))
                olddiscountglac = IIf(IsDBNull(.Rows(0)("discountglac")), 0, .Rows(0)("discountglac"))
                oldpurchaseglac = IIf(IsDBNull(.Rows(0)("purchaseglac")), 0, .Rows(0)("purchaseglac"))
                oldnegochgplac = IIf(IsDBNull(.Rows(0)("negochgplac")), 0, .Rows(0)("negochgplac"))
                oldobcadvglac = IIf(IsDBNull(.Rows(0)("obcadvglac")), 0, .Rows(0)("obcadvglac"))
                oldStatus = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                oldchqreturnchrgplac = IIf(IsDBNull(.Rows(0)("chqreturnchrgplac")), 0, .Rows(0)("chqreturnchrgplac"))
                oldGLNo = IIf(IsDBNull(.Rows(0)("GlNo")), 0, .Rows(0)("GlNo"))
                oldBCPOIssueGLAc = IIf(IsDBNull(.Rows(0)("BCPOIssueGLAc")), 0, .Rows(0)("BCPOIssueGLAc"))
                oldOthBankDDIssueGLAc = IIf(IsDBNull(.Rows(0)("OthBankDDIssueGLAc")), 0, .Rows(0)("OthBankDDIssueGLAc"))
                oldSelfBrAdvGLAc = IIf(IsDBNull(.Rows(0)("SelfBrAdvGLAc")), 0, .Rows(0)("SelfBrAdvGLAc"))
                oldSelfBrDDIssueGLAc = IIf(IsDBNull(.Rows(0)("SelfBrDDIssueGLAc")), 0, .Rows(0)("SelfBrDDIssueGLAc"))
                oldMaxExtDays = IIf(IsDBNull(.Rows(0)("MaxExtDays")), 0, .Rows(0)("MaxExtDays"))
                ' Assigned to a Byte, so a stored value above 255 throws and is rethrown through
                ' LANVOVEXError.
                oldRefundInterest = IIf(IsDBNull(.Rows(0)("RefundInterest")), 0, .Rows(0)("RefundInterest"))


                oldInterestPrd = IIf(IsDBNull(.Rows(0)("InterestPeriod")), 0, .Rows(0)("InterestPeriod"))
                oldIntReceivable = IIf(IsDBNull(.Rows(0)("IntReceivable")), 0, .Rows(0)("IntReceivable"))


                oldControltype = IIf(IsDBNull(.Rows(0)("Controltype")), 0, .Rows(0)("Controltype"))

                oldCashGLAccount = IIf(IsDBNull(.Rows(0)("CashGLAccount")), 0, .Rows(0)("CashGLAccount"))
                ' HOGLAc is not stored in the row, so its old value is the current one.
                oldHOGLAc = HOGLAc

                objChangeHistory = New bChangeHistory
                ' Code takes the stored code, so every entry below is keyed by the record's own
                ' code and not by the caller's value. The property keeps this code after the save.
                ' Example: Code set to 5 against a stored 12 logs entries under 12 and leaves Code
                ' at 12.
                Code = oldCode

                'DETECT CHANGES
                With objChangeHistory
                    ' Each test below sets bDataChanged when old and new differ. It passes the
                    ' field name, the old value and text, the new value and text, and Code to
                    ' AddChanges. Example: a stored commincomeplac of 1001 against 1002 logs "Old
                    ' commincomeplac : 1001" and "New commincomeplac : 1002".
                    If oldnewCode <> Description Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "Description", oldnewCode, "Old Description : " & oldnewCode, Description, "New Description : " & Description, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If



                    If callingCode <> oldnewcallingCode Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "callingCode", oldnewcallingCode, "Old callingCode : " & oldnewcallingCode, callingCode, "New callingCode : " & callingCode, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldBaseType <> BaseType Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "BaseType", oldBaseType, "Old BaseType : " & oldBaseType, BaseType, "New BaseType : " & BaseType, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldcommincomeplac <> commincomeplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "commincomeplac", oldcommincomeplac, "Old commincomeplac : " & oldcommincomeplac, commincomeplac, "New commincomeplac : " & commincomeplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldcommpaidplac <> commpaidplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "commpaidplac", oldcommpaidplac, "Old commpaidplac : " & oldcommpaidplac, commpaidplac, "New commpaidplac : " & commpaidplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldpostageincomeplac <> postageincomeplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "postageincomeplac", oldpostageincomeplac, "Old postageincomeplac : " & oldpostageincomeplac, postageincomeplac, "New postageincomeplac : " & postageincomeplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldpostagepaidplac <> postagepaidplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "postagepaidplac", oldpostagepaidplac, "Old postagepaidplac : " & oldpostagepaidplac, postagepaidplac, "New postagepaidplac : " & postagepaidplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldmiscincomeplac <> miscincomeplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "miscincomeplac", oldmiscincomeplac, "Old miscincomeplac : " & oldmiscincomeplac, miscincomeplac, "New miscincomeplac : " & miscincomeplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldmiscpaidplac <> miscpaidplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "miscpaidplac", oldmiscpaidplac, "Old miscpaidplac : " & oldmiscpaidplac, miscpaidplac, "New miscpaidplac : " & miscpaidplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldinterestrecplac <> interestrecplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "interestrecplac", oldinterestrecplac, "Old interestrecplac : " & oldinterestrecplac, interestrecplac, "New interestrecplac : " & interestrecplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldodintrecvplac <> odintrecvplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "odintrecvplac", oldodintrecvplac, "Old odintrecvplac : " & oldodintrecvplac, odintrecvplac, "New odintrecvplac : " & odintrecvplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldmarginglac <> marginglac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "marginglac", oldmarginglac, "Old marginglac : " & oldmarginglac, marginglac, "New marginglac : " & marginglac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldrebateexpplac <> rebateexpplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "rebateexpplac", oldrebateexpplac, "Old rebateexpplac : " & oldrebateexpplac, rebateexpplac, "New rebateexpplac : " & rebateexpplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If olddiscountglac <> discountglac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "discountglac", olddiscountglac, "Old discountglac : " & olddiscountglac, discountglac, "New discountglac : " & discountglac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldpurchaseglac <> purchaseglac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "purchaseglac", oldpurchaseglac, "Old purchaseglac : " & oldpurchaseglac, purchaseglac, "New purchaseglac : " & purchaseglac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldnegochgplac <> negochgplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "negochgplac", oldnegochgplac, "Old negochgplac : " & oldnegochgplac, negochgplac, "New negochgplac : " & negochgplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldobcadvglac <> obcadvglac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "obcadvglac", oldobcadvglac, "Old obcadvglac : " & oldobcadvglac, obcadvglac, "New obcadvglac : " & obcadvglac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldStatus <> Status Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "Status", oldStatus, "Old Status : " & oldStatus, Status, "New Status : " & Status, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldchqreturnchrgplac <> chqreturnchrgplac Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "chqreturnchrgplac", oldchqreturnchrgplac, "Old chqreturnchrgplac : " & oldchqreturnchrgplac, chqreturnchrgplac, "New chqreturnchrgplac : " & chqreturnchrgplac, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldRefundInterest <> RefundInterest Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "RefundInterest", oldRefundInterest, "Old RefundInterest : " & oldRefundInterest, RefundInterest, "New RefundInterest : " & RefundInterest, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldMaxExtDays <> MaxExtDays Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "MaxExtDays", oldMaxExtDays, "Old MaxExtDays : " & oldMaxExtDays, MaxExtDays, "New MaxExtDays : " & MaxExtDays, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldGLNo <> GlNo Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "GLNo", oldGLNo, "Old GLNo : " & oldGLNo, GlNo, "New GLNo : " & GlNo, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldBCPOIssueGLAc <> BCPOIssueGLAc Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "BCPOIssueGLAc", oldBCPOIssueGLAc, "Old BCPOIssueGLAc : " & oldBCPOIssueGLAc, BCPOIssueGLAc, "New BCPOIssueGLAc : " & BCPOIssueGLAc, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldOthBankDDIssueGLAc <> OthBankDDIssueGLAc Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "OthBankDDIssueGLAc", oldOthBankDDIssueGLAc, "Old OthBankDDIssueGLAc : " & oldOthBankDDIssueGLAc, OthBankDDIssueGLAc, "New OthBankDDIssueGLAc : " & OthBankDDIssueGLAc, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldSelfBrAdvGLAc <> SelfBrAdvGLAc Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "SelfBrAdvGLAc", oldSelfBrAdvGLAc, "Old SelfBrAdvGLAc : " & oldSelfBrAdvGLAc, SelfBrAdvGLAc, "New SelfBrAdvGLAc : " & SelfBrAdvGLAc, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldSelfBrDDIssueGLAc <> SelfBrDDIssueGLAc Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "SelfBrDDIssueGLAc", oldSelfBrDDIssueGLAc, "Old SelfBrDDIssueGLAc : " & oldSelfBrDDIssueGLAc, SelfBrDDIssueGLAc, "New SelfBrDDIssueGLAc : " & SelfBrDDIssueGLAc, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldHOGLAc <> HOGLAc Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "HOGLAc", oldHOGLAc, "Old HOGLAc : " & oldHOGLAc, HOGLAc, "New HOGLAc : " & HOGLAc, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldInterestPrd <> InterestPeriod Then
                        bDataChanged = True
                        ' Logged under the field name InterestPrd, while the row column is
                        ' InterestPeriod.
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "InterestPrd", oldInterestPrd, "Old InterestPrd : " & oldInterestPrd, InterestPeriod, "New InterestPrd : " & InterestPeriod, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If
                    If oldIntReceivable <> IntReceivable Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "IntReceivable", oldIntReceivable, "Old IntReceivable : " & oldIntReceivable, IntReceivable, "New IntReceivable : " & IntReceivable, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldControltype <> Controltype Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "Controltype", oldControltype, "Old Controltype : " & oldControltype, Controltype, "New Controltype : " & Controltype, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                    If oldCashGLAccount <> CashGLAccount Then
                        bDataChanged = True
                        Call .AddChanges(intModuleId, iBatchID, "BillsControl", "CashGLAccount", oldCashGLAccount, "Old CashGLAccount : " & oldCashGLAccount, CashGLAccount, "New CashGLAccount : " & CashGLAccount, Code, 0, CorrectionDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, lngOldBaseType, 0, Val(intRecordId1), CorrectedNode)
                    End If

                End With

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Draws the next ChangeHistoryBatchID from bRunningNumbers. Each call uses up one number,
    ''' which RecordChanges stores in iBatchID.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim objRunningNumbers As New bRunningNumbers
        Try
            GetCorrectionBatchID = objRunningNumbers.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
#End Region
    Public Function fGetBaseTypeListForMAS_AIMAS(ByVal pControlType As Short) As DataTable
        Try
            ' Pass-through; pControlType goes to dBillsControl unchanged and its table is returned
            ' as is.
            Dim objDBills As New dBillsControl
            fGetBaseTypeListForMAS_AIMAS = objDBills.fGetBaseTypeListForMAS_AIMAS(pControlType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseTypeListForMAS_AIMAS", gModuleName)
        End Try
    End Function
End Class
