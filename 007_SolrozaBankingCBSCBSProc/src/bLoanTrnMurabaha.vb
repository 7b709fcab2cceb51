Option Strict Off
Option Explicit On
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

#End Region
''' <summary>
''' Business object for one murabaha loan record. All state lives in the properties and in row 0
''' of rsMain. GetRecord fills both, and InsertUpdateRecord copies the properties back into the
''' row before saving and then reloads them.
''' </summary>
Public Class bLoanTrnMurabaha
       Inherits BusinessCommon
#Region "Fields"
       ''' <summary>
       ''' Module name passed to LANVOVEXError so wrapped errors name this class.
       ''' </summary>
       Private Const gmodulename As String = "Solroza.Banking.CBS.CBSProc.bLoanTrnMurabaha"
       Private mvarBranchCode As Integer 'local copy
       Private mvarAcNo As Double 'local copy
       ''' <summary>
       ''' Object rather than Date so it can hold DBNull.Value when the column is null.
       ''' </summary>
       Private mvarTrnDate As Object 'local copy
       Private mvarAdvPayGLAc As Double 'local copy
       Private mvarInsuranceGLAc As Double 'local copy
       Private mvarPayorderGL As Double 'local copy
       Private mvarAdvancePaymentAmt As Decimal 'local copy
       Private mvarInsuranceAmt As Decimal 'local copy
       Private mvarAdvParticulars As String 'local copy
       Private mvarAdvOpr As Integer 'local copy
       Private mvarAdvEntryNode As Short 'local copy
       Private mvarAdvSpr As Integer 'local copy
       Private mvarAdvAuthorised As Short 'local copy
       Private mvarAdvAuthoNode As Short 'local copy
       Private mvarPurchaseAc As Double 'local copy
       Private mvarPurchaseAmt As Decimal 'local copy
       Private mvarPurchaseDate As Object 'local copy
       Private mvarpParticulars As String 'local copy
       Private mvarpOpr As Integer 'local copy
       Private mvarpEntryNode As Short 'local copy
       Private mvarpSpr As Integer 'local copy
       Private mvarpAuthoNode As Short 'local copy
       Private mvarpAuthorised As Short 'local copy
       Private mvarCotractDate As Object 'local copy
       Private mvarProfitRecvAc As Double 'local copy
       Private mvarSalesAc As Double 'local copy
       Private mvarSalesAmt As Decimal 'local copy
       Private mvarProfitAmt As Decimal 'local copy
       Private mvarcParticulars As String 'local copy
       Private mvarcOpr As Integer 'local copy
       Private mvarcEntryNode As Short 'local copy
       Private mvarcSpr As Integer 'local copy
       Private mvarcAuthoNode As Short 'local copy
       Private mvarcAuthorised As Short 'local copy
       Private mvarCurrencyCode As String 'local copy
       Private mvarStatus As Short 'local copy
       Private mVarfParticulars As String 'local copy
       Private mVarfOpr As Integer 'local copy
       Private mVarfEntryNode As Short 'local copy
       Private mVarfSpr As Integer 'local copy
       Private mVarfAuthoNode As Short 'local copy
       Private mVarfAuthorised As Short 'local copy
       Private mvarProfitPLAcno As Double 'local copy
       Private message As String
       ''' <summary>
       ''' Byte, so only 0 to 255 can be loaded into it without an overflow.
       ''' </summary>
       Private mvarpaymentmode As Byte 'local copy
       Private mvarvendorcode As Integer 'local copy
       Private mvartrfAccount As Double 'local copy
       ''' <summary>
       ''' Holds the table last returned by the data layer, or the table with the new row in add
       ''' mode. Every read and write uses Rows(0) only.
       ''' </summary>
       Private rsMain As DataTable
#End Region
#Region "Properties"
       ''' <summary>
       ''' Saved as given, including 0, unlike most properties, where 0 is saved as null.
       ''' </summary>
       Public Property vendorcode() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.vendorcode
               vendorcode = mvarvendorcode
           End Get
           Set(ByVal value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.vendorcode = 5
               mvarvendorcode = value
           End Set
       End Property
       ''' <summary>
       ''' Saved as given, including 0, unlike most properties, where 0 is saved as null.
       ''' </summary>
       Public Property paymentmode() As Byte
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.paymentmode
               paymentmode = mvarpaymentmode
           End Get
           Set(ByVal value As Byte)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.paymentmode = 5
               mvarpaymentmode = value
           End Set
       End Property
       Public Property BranchCode() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.BranchCode
               BranchCode = mvarBranchCode
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.BranchCode = 5
               mvarBranchCode = Value
           End Set
       End Property
       ''' <summary>
       ''' Compared with 0 when saving, so an AcNo of 0 is stored as null.
       ''' </summary>
       Public Property AcNo() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AcNo
               AcNo = mvarAcNo
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AcNo = 5
               mvarAcNo = Value
           End Set
       End Property
       ''' <summary>
       ''' Holds DBNull.Value after loading a record with no transaction date. FillRs writes it
       ''' back as it stands.
       ''' </summary>
       Public Property TrnDate() As Object
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.TrnDate
               TrnDate = mvarTrnDate
           End Get
           Set(ByVal Value As Object)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.TrnDate = 5
               mvarTrnDate = Value
           End Set
       End Property
       Public Property AdvPayGLAc() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvPayGLAc
               AdvPayGLAc = mvarAdvPayGLAc
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvPayGLAc = 5
               mvarAdvPayGLAc = Value
           End Set
       End Property
       Public Property InsuranceGLAc() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.InsuranceGLAc
               InsuranceGLAc = mvarInsuranceGLAc
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.InsuranceGLAc = 5
               mvarInsuranceGLAc = Value
           End Set
       End Property
       Public Property PayorderGL() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.PayorderGL
               PayorderGL = mvarPayorderGL
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.PayorderGL = 5
               mvarPayorderGL = Value
           End Set
       End Property
       Public Property AdvancePaymentAmt() As Decimal
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvancePaymentAmt
               AdvancePaymentAmt = mvarAdvancePaymentAmt
           End Get
           Set(ByVal Value As Decimal)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvancePaymentAmt = 5
               mvarAdvancePaymentAmt = Value
           End Set
       End Property
       Public Property InsuranceAmt() As Decimal
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.InsuranceAmt
               InsuranceAmt = mvarInsuranceAmt
           End Get
           Set(ByVal Value As Decimal)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.InsuranceAmt = 5
               mvarInsuranceAmt = Value
           End Set
       End Property
       Public Property AdvParticulars() As String
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvParticulars
               AdvParticulars = mvarAdvParticulars
           End Get
           Set(ByVal Value As String)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvParticulars = 5
               mvarAdvParticulars = Value
           End Set
       End Property
       Public Property AdvOpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvOpr
               AdvOpr = mvarAdvOpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvOpr = 5
               mvarAdvOpr = Value
           End Set
       End Property
       Public Property AdvEntryNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvEntryNode
               AdvEntryNode = mvarAdvEntryNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvEntryNode = 5
               mvarAdvEntryNode = Value
           End Set
       End Property
       Public Property AdvSpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvSpr
               AdvSpr = mvarAdvSpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvSpr = 5
               mvarAdvSpr = Value
           End Set
       End Property
       Public Property AdvAuthorised() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvAuthorised
               AdvAuthorised = mvarAdvAuthorised
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvAuthorised = 5
               mvarAdvAuthorised = Value
           End Set
       End Property
       Public Property AdvAuthoNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.AdvAuthoNode
               AdvAuthoNode = mvarAdvAuthoNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.AdvAuthoNode = 5
               mvarAdvAuthoNode = Value
           End Set
       End Property
       Public Property PurchaseAc() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.PurchaseAc
               PurchaseAc = mvarPurchaseAc
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.PurchaseAc = 5
               mvarPurchaseAc = Value
           End Set
       End Property
       Public Property PurchaseAmt() As Decimal
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.PurchaseAmt
               PurchaseAmt = mvarPurchaseAmt
           End Get
           Set(ByVal Value As Decimal)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.PurchaseAmt = 5
               mvarPurchaseAmt = Value
           End Set
       End Property
       ''' <summary>
       ''' Holds DBNull.Value after loading a record with no purchase date. Only Nothing is turned
       ''' into DBNull when saving.
       ''' </summary>
       Public Property PurchaseDate() As Object
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.PurchaseDate
               PurchaseDate = mvarPurchaseDate
           End Get
           Set(ByVal Value As Object)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.PurchaseDate = 5
               mvarPurchaseDate = Value
           End Set
       End Property
       Public Property pParticulars() As String
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.pParticulars
               pParticulars = mvarpParticulars
           End Get
           Set(ByVal Value As String)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.pParticulars = 5
               mvarpParticulars = Value
           End Set
       End Property
       Public Property pOpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.pOpr
               pOpr = mvarpOpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.pOpr = 5
               mvarpOpr = Value
           End Set
       End Property
       Public Property pEntryNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.pEntryNode
               pEntryNode = mvarpEntryNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.pEntryNode = 5
               mvarpEntryNode = Value
           End Set
       End Property
       Public Property pSpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.pSpr
               pSpr = mvarpSpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.pSpr = 5
               mvarpSpr = Value
           End Set
       End Property
       Public Property pAuthoNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.pAuthoNode
               pAuthoNode = mvarpAuthoNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.pAuthoNode = 5
               mvarpAuthoNode = Value
           End Set
       End Property
       Public Property pAuthorised() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.pAuthorised
               pAuthorised = mvarpAuthorised
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.pAuthorised = 5
               mvarpAuthorised = Value
           End Set
       End Property
       ''' <summary>
       ''' Holds DBNull.Value after loading a record with no contract date. Only Nothing is turned
       ''' into DBNull when saving.
       ''' </summary>
       Public Property CotractDate() As Object
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.CotractDate
               CotractDate = mvarCotractDate
           End Get
           Set(ByVal Value As Object)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.CotractDate = 5
               mvarCotractDate = Value
           End Set
       End Property
       Public Property ProfitRecvAc() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.ProfitRecvAc
               ProfitRecvAc = mvarProfitRecvAc
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.ProfitRecvAc = 5
               mvarProfitRecvAc = Value
           End Set
       End Property
       Public Property SalesAc() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.SalesAc
               SalesAc = mvarSalesAc
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.SalesAc = 5
               mvarSalesAc = Value
           End Set
       End Property
       Public Property SalesAmt() As Decimal
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.SalesAmt
               SalesAmt = mvarSalesAmt
           End Get
           Set(ByVal Value As Decimal)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.SalesAmt = 5
               mvarSalesAmt = Value
           End Set
       End Property
       Public Property ProfitAmt() As Decimal
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.ProfitAmt
               ProfitAmt = mvarProfitAmt
           End Get
           Set(ByVal Value As Decimal)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.ProfitAmt = 5
               mvarProfitAmt = Value
           End Set
       End Property
       Public Property cParticulars() As String
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.cParticulars
               cParticulars = mvarcParticulars
           End Get
           Set(ByVal Value As String)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.cParticulars = 5
               mvarcParticulars = Value
           End Set
       End Property
       Public Property cOpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.cOpr
               cOpr = mvarcOpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.cOpr = 5
               mvarcOpr = Value
           End Set
       End Property
       Public Property cEntryNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.cEntryNode
               cEntryNode = mvarcEntryNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.cEntryNode = 5
               mvarcEntryNode = Value
           End Set
       End Property
       Public Property cSpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.cSpr
               cSpr = mvarcSpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.cSpr = 5
               mvarcSpr = Value
           End Set
       End Property
       Public Property cAuthoNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.cAuthoNode
               cAuthoNode = mvarcAuthoNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.cAuthoNode = 5
               mvarcAuthoNode = Value
           End Set
       End Property
       Public Property cAuthorised() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.cAuthorised
               cAuthorised = mvarcAuthorised
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.cAuthorised = 5
               mvarcAuthorised = Value
           End Set
       End Property
       Public Property CurrencyCode() As String
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.CurrencyCode
               CurrencyCode = mvarCurrencyCode
           End Get
           Set(ByVal Value As String)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.CurrencyCode = 5
               mvarCurrencyCode = Value
           End Set
       End Property
       ''' <summary>
       ''' A Status of 0 is saved as null and reads back as 0, so 0 and null cannot be told apart.
       ''' </summary>
       Public Property Status() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.Status
               Status = mvarStatus
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.Status = 5
               mvarStatus = Value
           End Set
       End Property
       Public Property fParticulars() As String
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.fParticulars
               fParticulars = mVarfParticulars
           End Get
           Set(ByVal Value As String)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.fParticulars = 5
               mVarfParticulars = Value
           End Set
       End Property
       Public Property fOpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.fOpr
               fOpr = mVarfOpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.fOpr = 5
               mVarfOpr = Value
           End Set
       End Property
       Public Property fEntryNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.fEntryNode
               fEntryNode = mVarfEntryNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.fEntryNode = 5
               mVarfEntryNode = Value
           End Set
       End Property
       Public Property fSpr() As Integer
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.fSpr
               fSpr = mVarfSpr
           End Get
           Set(ByVal Value As Integer)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.fSpr = 5
               mVarfSpr = Value
           End Set
       End Property
       Public Property fAuthoNode() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.fAuthoNode
               fAuthoNode = mVarfAuthoNode
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.fAuthoNode = 5
               mVarfAuthoNode = Value
           End Set
       End Property
       Public Property fAuthorised() As Short
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.fAuthorised
               fAuthorised = mVarfAuthorised
           End Get
           Set(ByVal Value As Short)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.fAuthorised = 5
               mVarfAuthorised = Value
           End Set
       End Property
       Public Property ProfitPLAcno() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.ProfitPLAcno
               ProfitPLAcno = mvarProfitPLAcno
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.ProfitPLAcno = 5
               mvarProfitPLAcno = Value
           End Set
       End Property

       ''' <summary>
       ''' Saved as given, including 0, unlike the other account numbers, where 0 is saved as null.
       ''' </summary>
       Public Property trfAccount() As Double
           Get
               'used when retrieving value of a property, on the right side of an assignment.
               'Syntax: Debug.Print X.trfAccount
               trfAccount = mvartrfAccount
           End Get
           Set(ByVal Value As Double)
               'used when assigning a value to the property, on the left side of an assignment.
               'Syntax: X.trfAccount = 5
               mvartrfAccount = Value
           End Set
       End Property

#End Region
#Region "Functions"
       ''' <summary>
       ''' Copies row 0 of rsMain into the properties. DBNull becomes 0 for numbers, "" for text
       ''' and DBNull.Value for the three dates. rsMain must hold at least one row with every
       ''' column named here. A missing row or column fails and is rethrown through LANVOVEXError.
       ''' </summary>
       Private Sub FillProperties()
           Try
               With rsMain
                   ' IIf evaluates both branches, and reading an item that holds DBNull does not
                   ' throw, so only the conversion matters. Under Option Strict Off the Object
                   ' result is converted to the property type at assignment. A stored value
                   ' outside that type's range, for example above 255 for the Byte paymentmode,
                   ' raises an overflow here.
                   BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                   AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                   ' Dates keep DBNull.Value rather than falling back to 0, which is why TrnDate,
                   ' PurchaseDate and CotractDate are typed Object.
                   TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                   AdvPayGLAc = IIf(IsDBNull(.Rows(0).Item("AdvPayGLAc")), 0, .Rows(0).Item("AdvPayGLAc"))
                   InsuranceGLAc = IIf(IsDBNull(.Rows(0).Item("InsuranceGLAc")), 0, .Rows(0).Item("InsuranceGLAc"))
                   PayorderGL = IIf(IsDBNull(.Rows(0).Item("PayorderGL")), 0, .Rows(0).Item("PayorderGL"))
                   AdvancePaymentAmt = IIf(IsDBNull(.Rows(0).Item("AdvancePaymentAmt")), 0, .Rows(0).Item("AdvancePaymentAmt"))
                   InsuranceAmt = IIf(IsDBNull(.Rows(0).Item("InsuranceAmt")), 0, .Rows(0).Item("InsuranceAmt"))
                   AdvParticulars = IIf(IsDBNull(.Rows(0).Item("AdvParticulars")), "", .Rows(0).Item("AdvParticulars"))
                   AdvOpr = IIf(IsDBNull(.Rows(0).Item("AdvOpr")), 0, .Rows(0).Item("AdvOpr"))
                   AdvEntryNode = IIf(IsDBNull(.Rows(0).Item("AdvEntryNode")), 0, .Rows(0).Item("AdvEntryNode"))
                   AdvSpr = IIf(IsDBNull(.Rows(0).Item("AdvSpr")), 0, .Rows(0).Item("AdvSpr"))
                   AdvAuthorised = IIf(IsDBNull(.Rows(0).Item("AdvAuthorised")), 0, .Rows(0).Item("AdvAuthorised"))
                   AdvAuthoNode = IIf(IsDBNull(.Rows(0).Item("AdvAuthoNode")), 0, .Rows(0).Item("AdvAuthoNode"))
                   PurchaseAc = IIf(IsDBNull(.Rows(0).Item("PurchaseAc")), 0, .Rows(0).Item("PurchaseAc"))
                   PurchaseAmt = IIf(IsDBNull(.Rows(0).Item("PurchaseAmt")), 0, .Rows(0).Item("PurchaseAmt"))
                   PurchaseDate = IIf(IsDBNull(.Rows(0).Item("PurchaseDate")), DBNull.Value, .Rows(0).Item("PurchaseDate"))
                   pParticulars = IIf(IsDBNull(.Rows(0).Item("pParticulars")), "", .Rows(0).Item("pParticulars"))
                   pOpr = IIf(IsDBNull(.Rows(0).Item("pOpr")), 0, .Rows(0).Item("pOpr"))
                   pEntryNode = IIf(IsDBNull(.Rows(0).Item("pEntryNode")), 0, .Rows(0).Item("pEntryNode"))
                   pSpr = IIf(IsDBNull(.Rows(0).Item("pSpr")), 0, .Rows(0).Item("pSpr"))
                   pAuthoNode = IIf(IsDBNull(.Rows(0).Item("pAuthoNode")), 0, .Rows(0).Item("pAuthoNode"))
                   pAuthorised = IIf(IsDBNull(.Rows(0).Item("pAuthorised")), 0, .Rows(0).Item("pAuthorised"))
                   CotractDate = IIf(IsDBNull(.Rows(0).Item("CotractDate")), DBNull.Value, .Rows(0).Item("CotractDate"))
                   ProfitRecvAc = IIf(IsDBNull(.Rows(0).Item("ProfitRecvAc")), 0, .Rows(0).Item("ProfitRecvAc"))
                   SalesAc = IIf(IsDBNull(.Rows(0).Item("SalesAc")), 0, .Rows(0).Item("SalesAc"))
                   SalesAmt = IIf(IsDBNull(.Rows(0).Item("SalesAmt")), 0, .Rows(0).Item("SalesAmt"))
                   ProfitAmt = IIf(IsDBNull(.Rows(0).Item("ProfitAmt")), 0, .Rows(0).Item("ProfitAmt"))
                   cParticulars = IIf(IsDBNull(.Rows(0).Item("cParticulars")), "", .Rows(0).Item("cParticulars"))
                   cOpr = IIf(IsDBNull(.Rows(0).Item("cOpr")), 0, .Rows(0).Item("cOpr"))
                   cEntryNode = IIf(IsDBNull(.Rows(0).Item("cEntryNode")), 0, .Rows(0).Item("cEntryNode"))
                   cSpr = IIf(IsDBNull(.Rows(0).Item("cSpr")), 0, .Rows(0).Item("cSpr"))
                   cAuthoNode = IIf(IsDBNull(.Rows(0).Item("cAuthoNode")), 0, .Rows(0).Item("cAuthoNode"))
                   cAuthorised = IIf(IsDBNull(.Rows(0).Item("cAuthorised")), 0, .Rows(0).Item("cAuthorised"))
                   CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                   Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                   fParticulars = IIf(IsDBNull(.Rows(0).Item("fParticulars")), "", .Rows(0).Item("fParticulars"))
                   fOpr = IIf(IsDBNull(.Rows(0).Item("fOpr")), 0, .Rows(0).Item("fOpr"))
                   fEntryNode = IIf(IsDBNull(.Rows(0).Item("fEntryNode")), 0, .Rows(0).Item("fEntryNode"))
                   fSpr = IIf(IsDBNull(.Rows(0).Item("fSpr")), 0, .Rows(0).Item("fSpr"))
                   fAuthoNode = IIf(IsDBNull(.Rows(0).Item("fAuthoNode")), 0, .Rows(0).Item("fAuthoNode"))
                   fAuthorised = IIf(IsDBNull(.Rows(0).Item("fAuthorised")), 0, .Rows(0).Item("fAuthorised"))
                   ProfitPLAcno = IIf(IsDBNull(.Rows(0).Item("ProfitPLAcno")), 0, .Rows(0).Item("ProfitPLAcno"))
                   paymentmode = IIf(IsDBNull(.Rows(0).Item("paymentmode")), 0, .Rows(0).Item("paymentmode"))
                   vendorcode = IIf(IsDBNull(.Rows(0).Item("vendorcode")), 0, .Rows(0).Item("vendorcode"))
                   trfAccount = IIf(IsDBNull(.Rows(0).Item("trfAccount")), 0, .Rows(0).Item("trfAccount"))
               End With
           Catch ex As Exception
               ' Any failure here, including a missing row or column or a failed conversion, is
               ' rethrown wrapped, never swallowed.
               Throw LANVOVEXError(ex, "FillProperties", gmodulename)
           End Try
       End Sub
       ''' <summary>
       ''' Copies every property into row 0 of rsMain ready for the data layer to save. rsMain must
       ''' already hold at least one row with all the columns named here.
       ''' </summary>
       Private Sub FillRs()
           Try
               With rsMain
                   ' Zero or an empty string counts as not set and is written as DBNull, so a
                   ' genuine zero, such as a Status or an AdvAuthorised of 0, is never stored.
                   ' FillProperties maps DBNull back to 0 or "", so a value survives a save and
                   ' reload only if it is non-zero or non-empty.
                   .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                   .Rows(0).Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                   ' A TrnDate that was never set is written as DBNull. FillProperties
                   ' keeps a null TrnDate as DBNull.Value, so a loaded null goes back as null.
                   .Rows(0).Item("TrnDate") = IIf(IsNothing(TrnDate), DBNull.Value, TrnDate)
                   .Rows(0).Item("AdvPayGLAc") = IIf(AdvPayGLAc = 0, DBNull.Value, AdvPayGLAc)
                   .Rows(0).Item("InsuranceGLAc") = IIf(InsuranceGLAc = 0, DBNull.Value, InsuranceGLAc)
                   .Rows(0).Item("PayorderGL") = IIf(PayorderGL = 0, DBNull.Value, PayorderGL)
                   .Rows(0).Item("AdvancePaymentAmt") = IIf(AdvancePaymentAmt = 0, DBNull.Value, AdvancePaymentAmt)
                   .Rows(0).Item("InsuranceAmt") = IIf(InsuranceAmt = 0, DBNull.Value, InsuranceAmt)
                   .Rows(0).Item("AdvParticulars") = IIf(AdvParticulars = "", DBNull.Value, AdvParticulars)
                   .Rows(0).Item("AdvOpr") = IIf(AdvOpr = 0, DBNull.Value, AdvOpr)
                   .Rows(0).Item("AdvEntryNode") = IIf(AdvEntryNode = 0, DBNull.Value, AdvEntryNode)
                   .Rows(0).Item("AdvSpr") = IIf(AdvSpr = 0, DBNull.Value, AdvSpr)
                   .Rows(0).Item("AdvAuthorised") = IIf(AdvAuthorised = 0, DBNull.Value, AdvAuthorised)
                   .Rows(0).Item("AdvAuthoNode") = IIf(AdvAuthoNode = 0, DBNull.Value, AdvAuthoNode)
                   .Rows(0).Item("PurchaseAc") = IIf(PurchaseAc = 0, DBNull.Value, PurchaseAc)
                   .Rows(0).Item("PurchaseAmt") = IIf(PurchaseAmt = 0, DBNull.Value, PurchaseAmt)
                   ' A date loaded as null holds DBNull.Value, not Nothing, and is written back
                   ' as it is. IsNothing only catches a date that was never set.
                   .Rows(0).Item("PurchaseDate") = IIf(IsNothing(PurchaseDate), DBNull.Value, PurchaseDate)
                   .Rows(0).Item("pParticulars") = IIf(pParticulars = "", DBNull.Value, pParticulars)
                   .Rows(0).Item("pOpr") = IIf(pOpr = 0, DBNull.Value, pOpr)
                   .Rows(0).Item("pEntryNode") = IIf(pEntryNode = 0, DBNull.Value, pEntryNode)
                   .Rows(0).Item("pSpr") = IIf(pSpr = 0, DBNull.Value, pSpr)
                   .Rows(0).Item("pAuthoNode") = IIf(pAuthoNode = 0, DBNull.Value, pAuthoNode)
                   .Rows(0).Item("pAuthorised") = IIf(pAuthorised = 0, DBNull.Value, pAuthorised)
                   .Rows(0).Item("CotractDate") = IIf(IsNothing(CotractDate), DBNull.Value, CotractDate)
                   .Rows(0).Item("ProfitRecvAc") = IIf(ProfitRecvAc = 0, DBNull.Value, ProfitRecvAc)
                   .Rows(0).Item("SalesAc") = IIf(SalesAc = 0, DBNull.Value, SalesAc)
                   .Rows(0).Item("SalesAmt") = IIf(SalesAmt = 0, DBNull.Value, SalesAmt)
                   .Rows(0).Item("ProfitAmt") = IIf(ProfitAmt = 0, DBNull.Value, ProfitAmt)
                   .Rows(0).Item("cParticulars") = IIf(cParticulars = "", DBNull.Value, cParticulars)
                   .Rows(0).Item("cOpr") = IIf(cOpr = 0, DBNull.Value, cOpr)
                   .Rows(0).Item("cEntryNode") = IIf(cEntryNode = 0, DBNull.Value, cEntryNode)
                   .Rows(0).Item("cSpr") = IIf(cSpr = 0, DBNull.Value, cSpr)
                   .Rows(0).Item("cAuthoNode") = IIf(cAuthoNode = 0, DBNull.Value, cAuthoNode)
                   .Rows(0).Item("cAuthorised") = IIf(cAuthorised = 0, DBNull.Value, cAuthorised)
                   .Rows(0).Item("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
                   .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                   .Rows(0).Item("fParticulars") = IIf(fParticulars = "", DBNull.Value, fParticulars)
                   .Rows(0).Item("fOpr") = IIf(fOpr = 0, DBNull.Value, fOpr)
                   .Rows(0).Item("fEntryNode") = IIf(fEntryNode = 0, DBNull.Value, fEntryNode)
                   .Rows(0).Item("fSpr") = IIf(fSpr = 0, DBNull.Value, fSpr)
                   .Rows(0).Item("fAuthoNode") = IIf(fAuthoNode = 0, DBNull.Value, fAuthoNode)
                   .Rows(0).Item("fAuthorised") = IIf(fAuthorised = 0, DBNull.Value, fAuthorised)
                   .Rows(0).Item("ProfitPLAcno") = IIf(ProfitPLAcno = 0, DBNull.Value, ProfitPLAcno)
                   ' These three columns are written as they stand, so a 0 is stored as 0 rather
                   ' than being turned into DBNull like the fields above.
                   .Rows(0).Item("paymentmode") = paymentmode
                   .Rows(0).Item("vendorcode") = vendorcode
                   .Rows(0).Item("trfAccount") = trfAccount
               End With
           Catch ex As Exception
               Throw LANVOVEXError(ex, "FillRs", gmodulename)
           End Try
       End Sub
       ''' <summary>
       ''' Loads the record for mAcNo into rsMain and the properties. When the data layer returns
       ''' no rows it returns False and the properties keep their earlier values. rsMain is still
       ''' replaced by the empty result, though, so an update-mode save after that finds no
       ''' Rows(0).
       ''' </summary>
       Public Function GetRecord(ByRef mAcNo As Double) As Boolean
           Try
               message = ""
               Dim rsTrnObj As New dLoanTrnMurabaha
               rsMain = rsTrnObj.GetRecord(mAcNo, "")
               ' Rows.Count is an Integer used as a condition, so any non-zero count is True.
               ' Only Rows(0) is read, and any further rows are ignored.
               If rsMain.Rows.Count Then
                   FillProperties()
                   Return True
               Else
                   Return False
               End If
           Catch ex As Exception
               ' Errors from the data layer are wrapped and rethrown, so False means only that no
               ' row was found.
               Throw LANVOVEXError(ex, "GetRecord", gmodulename)
           End Try
       End Function
       ''' <summary>
       ''' Saves the properties through the data layer. In add mode a new row is built from the
       ''' table layout. In any other mode row 0 from the last GetRecord is updated.
       ''' </summary>
       Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
           message = ""
           Try
               Dim rsTrnObj As New dLoanTrnMurabaha
               Dim mrow As DataRow
               ' This only matters in update mode. In add mode GetRecord replaces rsMain straight
               ' after. In update mode a new empty table leaves FillRs with no Rows(0) to write.
               If rsMain Is Nothing Then rsMain = New DataTable
               If UpdateMode = DataUpdateEnum.Insert Then
                   ' Loading account 0 gives rsMain the column layout that NewRow needs, so
                   ' FillRs can write every column by name. This relies on account 0 returning no
                   ' rows. If it returned one, GetRecord would run FillProperties and overwrite
                   ' the values the caller set before FillRs copies them, and FillRs would write
                   ' into that existing row instead of the new one.
                   GetRecord(0)
                   ' With the table empty, the added row becomes Rows(0), the only row FillRs and
                   ' FillProperties ever touch.
                   mrow = rsMain.NewRow
                   rsMain.Rows.Add(mrow)
               End If
               ' In update mode this writes into the row kept from the last GetRecord that found
               ' a record, so that call must come first. With no loaded row, Rows(0) does not
               ' exist and the failure comes back wrapped by LANVOVEXError.
               FillRs()
               ' The data layer's result is returned unchanged. FillProperties still runs before
               ' returning, whether the result is True or False.
               Dim mresult As Boolean = rsTrnObj.InsertUpdateRecord(rsMain)
               ' Reloading from the row after the save makes the properties show what the data
               ' layer left in row 0. It also turns every field saved as DBNull back into 0 or an
               ' empty string. For example, an InsuranceAmt of 0 is saved as null and reads back
               ' as 0.
               FillProperties()
               rsTrnObj = Nothing
               Return mresult
           Catch ex As Exception
               ' A failure inside FillRs is already wrapped there and is wrapped a second time
               ' here.
               Throw LANVOVEXError(ex, "InsertUpdateRecord", gmodulename)
           End Try
       End Function
       ''' <summary>
       ''' Passes the statement unchanged to the data layer and returns its Integer result. It
       ''' neither reads nor changes rsMain or the properties, so they do not reflect rows the
       ''' statement changes until GetRecord is called again.
       ''' </summary>
       Public Function ExecuteSQL(ByVal mstrSql As String) As Integer
           Try
               Dim rsTrnObj As New dLoanTrnMurabaha
               ExecuteSQL = rsTrnObj.ExecuteSQl(mstrSql)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "ExecuteSQL", gmodulename)
           End Try

       End Function
#End Region

   End Class
