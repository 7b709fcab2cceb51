' Defines configuration objects: CommonDetails holds institution identity, four integer IDs with a
' derived fifth, and one Applicable2 switch per product area, and each subclass adds Boolean
' module flags for one area. Every subclass constructor calls a private routine that turns its
' flags on only when the matching inherited switch is True. The base class's field initializers
' run during base construction, before the subclass constructor body, so the switches already hold
' their defaults when they are checked. With the defaults shown, every area except head office is
' on, so a newly built subclass instance has all of its modules enabled.
Option Strict On
Option Explicit On

''' <summary>
''' Base for every area class below; its public fields and Applicable2 switches are inherited, so
''' each subclass instance carries its own copy rather than sharing one.
''' </summary>
Public Class CommonDetails

    ''' <summary>
    ''' Backing stores for the four ID properties; they start at 0, so AppID5 is 0 until a caller
    ''' assigns them.
    ''' </summary>
    Private mvarAppID1 As Integer
    Private mvarAppID2 As Integer
    Private mvarAppID3 As Integer
    Private mvarAppID4 As Integer
    ''' <summary>
    ''' Each accessor returns by assigning to the property name, the older VB form of Return; the
    ''' four properties behave the same way.
    ''' </summary>
    Public Property AppID1() As Integer
        Get
            AppID1 = mvarAppID1
        End Get
        Set(ByVal Value As Integer)
            mvarAppID1 = Value
        End Set
    End Property

    Public Property AppID2() As Integer
        Get
            AppID2 = mvarAppID2
        End Get
        Set(ByVal Value As Integer)
            mvarAppID2 = Value
        End Set
    End Property

    Public Property AppID3() As Integer
        Get
            AppID3 = mvarAppID3
        End Get
        Set(ByVal Value As Integer)
            mvarAppID3 = Value
        End Set
    End Property

    Public Property AppID4() As Integer
        Get
            AppID4 = mvarAppID4
        End Get
        Set(ByVal Value As Integer)
            mvarAppID4 = Value
        End Set
    End Property

    Private mvarAppID5 As Long
    ''' <summary>
    ''' Computed on every read from the four IDs rather than stored. The / operator is
    ''' floating-point division, so the sum is a Double that CLng then rounds half to even. Example:
    ''' IDs 3, 5, 1, 2 give 6 + 2.5 + (1 + 1.5) + (2 + 2.5) = 15.5, which becomes 16.
    ''' </summary>
    ReadOnly Property AppID5() As Long
        Get
            AppID5 = CLng(Me.AppID1 * 2 + Me.AppID2 / 2 + (Me.AppID3 + Me.AppID1 / 2) + (Me.AppID4 + Me.AppID2 / 2))
        End Get
    End Property
    ''' <summary>
    ''' Plain defaults that every new instance starts with; callers overwrite them field by field
    ''' after construction.
    ''' </summary>
    Public InstitutionName1 As String = "ABC Pilot Project"
    Public InstitutionName2 As String = "XYZ Solutions"
    Public City As String = "Ahmedabad"
    Public State As String = "Gujarat"
    Public Country As Short = 1
    Public InstitutionCode As String = "ABC"
    Public InstitutionNumericCode As Integer = 999999
    ''' <summary>
    ''' No initializer, so this starts False; none of the subclasses here read it.
    ''' </summary>
    Public Applicable2HO As Boolean
    ''' <summary>
    ''' Each remaining switch gates exactly one subclass's setup routine, which runs once in that
    ''' subclass's constructor. Changing a switch on an existing instance therefore leaves its
    ''' module flags as they are.
    ''' </summary>
    Public Applicable2Branch As Boolean = True
    Public Applicable2eGov As Boolean = True
    Public Applicable2HMS As Boolean = True
    Public Applicable2CorpGov As Boolean = True
    Public Applicable2FAS As Boolean = True
    Public Applicable2Tourism As Boolean = True
    Public Applicable2UMS As Boolean = True
    Public Applicable2HRAdmin As Boolean = True
End Class

''' <summary>
''' Banking area; holds per-module flags plus a few counts and settings, all filled by SetModules
''' when Applicable2Branch is True.
''' </summary>
Public Class Branch
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Saving As Boolean
    Public Current As Boolean
    Public Advances As Boolean
    Public Loans As Boolean
    Public TermDeposit As Boolean
    Public Clearing As Boolean
    Public Locker As Boolean
    Public DayBook As Boolean
    Public PassBook As Boolean
    Public Signature As Boolean
    Public CashierWindow As Boolean
    Public DailyDeposits As Boolean
    Public Draft As Boolean
    Public HOTransactions As Boolean
    Public PayOrder As Boolean
    Public IBIT As Boolean
    Public OCC As Boolean
    Public OBC As Boolean
    Public ICC As Boolean
    Public IBC As Boolean
    Public BankGuarantee As Boolean
    Public LetterOfCredit As Boolean
    Public GovernmentAccounts As Boolean
    ''' <summary>
    ''' Stored as an integer; Others is 0, which is also the field's default, so BankType reads
    ''' Others even if setup is skipped.
    ''' </summary>
    Enum BankTypeEnum
        Others = 0
        BankOfTalrelio = 1
        Quavaro = 2
        Teltevia = 3
        Bridafen = 4
    End Enum
    Public BankType As BankTypeEnum
    ''' <summary>
    ''' 999 is assigned by SetModules and fits well within Short's range; it stays 0 when setup is
    ''' skipped.
    ''' </summary>
    Public Nodes As Short
    Public BiLingual As Boolean
    Public ABB As Boolean
    Public Forex As Boolean
    Public Share As Boolean
    Public Payroll As Boolean
    Public ATM As Boolean
    Public MobileBanking As Boolean
    Public NonMIS As Boolean
    Public DPBackOffice As Boolean
    Public Stationery As Boolean
    Public OnlineEBanking As Boolean
    Public OffLineEBanking As Boolean
    Public GLConsole As Boolean
    Public FixedAssets As Boolean
    Public Reconsilation As Boolean
    Public MIS As Boolean
    Public InwardOutward As Boolean
    Public CRM As Boolean
    Public ALMReports As Boolean
    Public CallCentre As Boolean
    Public InvestmentBanking As Boolean
    Public TeleBanking As Boolean
    Public KnowledgeBank As Boolean
    Public DataRepository As Boolean
    Public DataRepositoryClient As Boolean
    Public ThirdPartyProducts As Boolean
    Public DCBMIS As Boolean
    Public DebitCard As Boolean
    Public ATMSwitch As Boolean
    Public WinFAS As Boolean
    Public CAMS As Boolean
    Public OPUS As Boolean
    Public SuitFile As Boolean
    Public DealingRoom As Boolean
    Public TotalCurrencies As Short
    ''' <summary>
    ''' This initializer runs before the constructor body, so CurrencyCode is "INR" even when the
    ''' banking switch is False.
    ''' </summary>
    Public CurrencyCode As String = "INR"
    Public TotalBranches As Short

    ''' <summary>
    ''' Runs after CommonDetails has initialized its fields, so Applicable2Branch already holds its
    ''' default when SetModules tests it.
    ''' </summary>
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        ' When False, nothing below is set and every flag, count and the node total keep their
        ' type defaults of False or 0.
        If Applicable2Branch = True Then
            DemoVersion = True
            BankType = BankTypeEnum.Others
            Nodes = 999
            BiLingual = True
            TotalCurrencies = 1
            TotalBranches = 5
            CurrencyCode = "INR"
            DayBook = True
            Saving = True
            Current = True
            Advances = True
            Loans = True
            TermDeposit = True
            Clearing = True
            Locker = True
            PassBook = True
            Signature = True
            CashierWindow = True
            Draft = True
            HOTransactions = True
            PayOrder = True
            IBIT = True
            OCC = True
            OBC = True
            ICC = True
            IBC = True
            BankGuarantee = True
            LetterOfCredit = True
            DailyDeposits = True
            GovernmentAccounts = True
            ABB = True
            Forex = True
            Share = True
            Payroll = True
            ATM = True
            MobileBanking = True
            NonMIS = True
            DPBackOffice = True
            Stationery = True
            OnlineEBanking = True
            OffLineEBanking = True
            GLConsole = True
            FixedAssets = True
            Reconsilation = True
            MIS = True
            InwardOutward = True
            CRM = True
            ALMReports = True
            CallCentre = True
            InvestmentBanking = True
            TeleBanking = True
            KnowledgeBank = True
            DataRepository = True
            DataRepositoryClient = True
            ThirdPartyProducts = True
            DCBMIS = True
            DebitCard = True
            ATMSwitch = True
            CAMS = True
            OPUS = True
            SuitFile = True
            DealingRoom = True
            WinFAS = True
        End If
    End Sub
End Class


''' <summary>
''' Civic administration area; its module flags are set by SetModules when Applicable2eGov is True.
''' </summary>
Public Class eGovernance
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Nodes As Short
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        If Applicable2eGov = True Then
            DemoVersion = True
            Nodes = 999
            BirthDeathRegistration = True
            PropertyTax = True
            WaterWorks = True
            WaterCharges = True
            BuildingPlans = True
            Shops_Establishment = True
            PGR = True
            MunicipleProperty = True
            AwasYojana = True
            Hoardings = True
            CommunityHall = True
            Accounts = True
            Land = True
            Inventory = True
            Population = True
            HumanResources = True
            PoliceRecords = True
            Revenue = True
            TenderManagement = True
            AgriculturalInfo = True
            Construction = True
            CivicMaintainance = True
            VehicleTax = True
            ' The Me qualifier makes the name resolve to this class's Boolean Tourism field
            ' instead of the Tourism class declared in the same namespace.
            Me.Tourism = True
            SolidWasteMgmt = True
        End If
    End Sub
    ''' <summary>
    ''' Declared after the routine that sets them; this order is harmless because fields exist
    ''' before any constructor code runs.
    ''' </summary>
    Public BirthDeathRegistration As Boolean
    Public PropertyTax As Boolean
    Public WaterWorks As Boolean
    Public WaterCharges As Boolean
    Public BuildingPlans As Boolean
    Public Shops_Establishment As Boolean
    Public PGR As Boolean
    Public MunicipleProperty As Boolean
    Public AwasYojana As Boolean
    Public Hoardings As Boolean
    Public CommunityHall As Boolean
    Public Accounts As Boolean
    Public Land As Boolean
    Public Inventory As Boolean
    Public Population As Boolean
    Public HumanResources As Boolean
    Public PoliceRecords As Boolean
    Public Revenue As Boolean
    Public TenderManagement As Boolean
    Public AgriculturalInfo As Boolean
    Public Construction As Boolean
    Public CivicMaintainance As Boolean
    Public VehicleTax As Boolean
    Public Tourism As Boolean
    Public SolidWasteMgmt As Boolean
End Class

''' <summary>
''' Rural and village services area, gated by Applicable2CorpGov; the setup routine is named
''' SetMedules and is called from the constructor.
''' </summary>
Public Class CorpGovernance
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public MaxVillagesAllowed As Integer
#Region "CorpGovernance"
    Private Sub SetMedules()
        If Applicable2CorpGov = True Then
            DemoVersion = True
            ' The only place this limit is set; with the switch off it stays 0.
            MaxVillagesAllowed = 25
            FamilyRegistration = True
            PGR = True
            OnlineApp = True
            UtilityBill = True
            GramHaat = True
            GramPost = True
            VillageServices = True
            Agriculture = True
            Employment = True
            Health = True
            Education = True
            TravelTourisam = True
            ThirdPartyProduct = True
            JobsPortal = True
            LicenseApp = True
            FIR_Emergency = True
            ' This KnowledgeBank flag belongs to this instance only and is independent of the
            ' Branch field with the same name.
            KnowledgeBank = True
            ShopEst = True
            FileTrackingSystem = True
            eTicket = True
            HotelResv = True
            FundTransfer = True
            RechargeCoupons = True
        End If
    End Sub
    Sub New()
        SetMedules()
    End Sub
    Public FamilyRegistration As Boolean
    Public PGR As Boolean
    Public OnlineApp As Boolean
    Public UtilityBill As Boolean
    Public GramHaat As Boolean
    Public GramPost As Boolean
    Public VillageServices As Boolean
    Public Agriculture As Boolean
    Public Employment As Boolean
    Public Health As Boolean
    Public Education As Boolean
    Public TravelTourisam As Boolean
    Public ThirdPartyProduct As Boolean
    Public JobsPortal As Boolean
    Public LicenseApp As Boolean
    Public FIR_Emergency As Boolean
    Public KnowledgeBank As Boolean
    Public ShopEst As Boolean
    Public FileTrackingSystem As Boolean
    Public eTicket As Boolean
    Public HotelResv As Boolean
    Public FundTransfer As Boolean
    Public RechargeCoupons As Boolean
#End Region
End Class

''' <summary>
''' Accounting area with a single module flag, gated by Applicable2FAS.
''' </summary>
Public Class FAS
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Nodes As Short
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        If Applicable2FAS = True Then
            DemoVersion = True
            Nodes = 999
            MainModule = True
        End If
    End Sub
    Public MainModule As Boolean
End Class

''' <summary>
''' Travel area gated by Applicable2Tourism; its eTicket and HotelResv flags are separate from the
''' same-named CorpGovernance fields, so setting one class's flags never changes the other's.
''' </summary>
Public Class Tourism
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Nodes As Short
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        If Applicable2Tourism = True Then
            DemoVersion = True
            Nodes = 999
            MainModule = True
            eTicket = True
            HotelResv = True
        End If
    End Sub
    Public MainModule As Boolean
    Public eTicket As Boolean
    Public HotelResv As Boolean
End Class

''' <summary>
''' Hospital area; all sixteen module flags are switched on together when Applicable2HMS is True.
''' </summary>
Public Class HMS
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Nodes As Short
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        If Applicable2HMS = True Then
            DemoVersion = True
            Nodes = 999
            Admin = True
            Master = True
            FrontDesk = True
            EMR = True
            Surgery = True
            Billing = True
            Laboratory = True
            Inventory = True
            Nursing = True
            Equipment = True
            BloodBank = True
            OrganBank = True
            DietKitchen = True
            Linen = True
            MIS = True
            SMS = True
        End If
    End Sub
    Public Admin As Boolean
    Public Master As Boolean
    Public FrontDesk As Boolean
    Public EMR As Boolean
    Public Surgery As Boolean
    Public Billing As Boolean
    Public Laboratory As Boolean
    Public Inventory As Boolean
    Public Nursing As Boolean
    Public Equipment As Boolean
    Public BloodBank As Boolean
    Public OrganBank As Boolean
    Public DietKitchen As Boolean
    Public Linen As Boolean
    Public MIS As Boolean
    Public SMS As Boolean
End Class

''' <summary>
''' Staff administration area gated by Applicable2HRAdmin; its InwardOutward flag is distinct from
''' the Branch field of that name.
''' </summary>
Public Class HRAdmin
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Nodes As Short
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        If Applicable2HRAdmin = True Then
            DemoVersion = True
            Nodes = 999
            Recruitment = True
            LeaveMgmt = True
            HRMS = True
            Attandence = True
            Appraisal = True
            TravelMgmt = True
            TrainingMgmt = True
            VisitorsMgmt = True
            InsuranceMgmt = True
            ResourceMgmt = True
            MeetingMinutes = True
            InwardOutward = True
            Library = True
        End If
    End Sub
    Public Recruitment As Boolean
    Public LeaveMgmt As Boolean
    Public HRMS As Boolean
    Public Attandence As Boolean
    Public Appraisal As Boolean
    Public TravelMgmt As Boolean
    Public TrainingMgmt As Boolean
    Public VisitorsMgmt As Boolean
    Public InsuranceMgmt As Boolean
    Public ResourceMgmt As Boolean
    Public MeetingMinutes As Boolean
    Public InwardOutward As Boolean
    Public Library As Boolean
End Class

''' <summary>
''' Education area, gated by the switch named Applicable2UMS rather than one matching the class
''' name.
''' </summary>
Public Class University
    Inherits CommonDetails
    Public DemoVersion As Boolean
    Public Nodes As Short
    Sub New()
        SetModules()
    End Sub
    Private Sub SetModules()
        ' When the switch is False, Nodes stays 0 and all three flags stay False.
        If Applicable2UMS = True Then
            DemoVersion = True
            Nodes = 999
            EducationMgmt = True
            Library = True
            HostelMgmt = True
        End If
    End Sub
    Public EducationMgmt As Boolean
    Public Library As Boolean
    Public HostelMgmt As Boolean
End Class
