' Holds a customer's favourite entries, each tied to a function, a credit account and a receiving
' bank code. GetRecord loads rsMain from the data layer, and FillProperties maps its first row to
' the properties. InsertUpdateRecord maps them back with FillRs, saves, and refreshes Code.
' IsValid checks the required fields and asks the data layer whether an equal favourite already
' exists. InsertUpdateRecord does not call IsValid, so the caller must run it before saving.
Option Explicit On
Option Strict Off
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bGPRSFavourites
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    'Property Variables
    Private mvarCode As Integer
    Private mvarCustId As Integer
    ''' <summary>
    ''' IsValid rejects NONE, and FUNDSTRANSFER is the only value that adds fields to the duplicate
    ''' check.
    ''' </summary>
    Private mvarFunctionId As EnumClass.GPRSFunctionId
    Private mvarEntryTime As Date
    Private mvarCreditAcNo As Long
    Private mvarParticulars As String
    Private mvarRecBankCode As String

    Public ErrorStr As String
    'Variables
    Private rsMain As DataTable
    'Used For Error Handling.
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bGPRSFavourites" '<-----Module Name

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property CustId() As Integer
        Get
            CustId = mvarCustId
        End Get
        Set(ByVal Value As Integer)
            mvarCustId = Value
        End Set
    End Property

    Public Property FunctionId() As EnumClass.GPRSFunctionId
        Get
            FunctionId = mvarFunctionId
        End Get
        Set(ByVal Value As EnumClass.GPRSFunctionId)
            mvarFunctionId = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property CreditAcNo() As Long
        Get
            CreditAcNo = mvarCreditAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCreditAcNo = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property RecBankCode() As String
        Get
            RecBankCode = mvarRecBankCode
        End Get
        Set(ByVal Value As String)
            mvarRecBankCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 only, so the caller must know the table has a row. DBNull numbers and FunctionId
    ''' become 0, and DBNull strings become empty.
    ''' </summary>
    Private Sub FillProperties()
        'Purpose Mapping The Database Recordset To Properties.
        Dim rsTemp As DataTable 'Shortcut To Access
        rsTemp = rsMain
		Code = iif(IsDBNull(rsTemp.Rows(0)("Code")),0,rsTemp.Rows(0)("Code"))
		CustId = iif(IsDBNull(rsTemp.Rows(0)("CustId")),0,rsTemp.Rows(0)("CustId"))
		FunctionId = iif(IsDBNull(rsTemp.Rows(0)("FunctionId")),0,rsTemp.Rows(0)("FunctionId"))
		EntryTime = GetDateFromDB(rsTemp.Rows(0)("EntryTime"))
		CreditAcNo = iif(IsDBNull(rsTemp.Rows(0)("CreditAcNo")),0,rsTemp.Rows(0)("CreditAcNo"))
		Particulars = iif(IsDBNull(rsTemp.Rows(0)("Particulars")),"",rsTemp.Rows(0)("Particulars"))
        RecBankCode = iif(IsDBNull(rsTemp.Rows(0)("RecBankCode")), "", rsTemp.Rows(0)("RecBankCode"))
        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Code is written too, so a Code of 0, as on a fresh insert, is stored as DBNull. Every 0 or
    ''' empty value becomes DBNull, the reverse of FillProperties.
    ''' </summary>
    Private Sub FillRs()
        'Purpose Mapping The Properties To Database Recordset
        Dim rsTemp As DataTable 'Shortcut To Access
        rsTemp = rsMain
		rsTemp.Rows(0)("Code") = IIf(Code = 0, DBNull.Value, Code)
		rsTemp.Rows(0)("CustId") = IIf(CustId = 0, DBNull.Value, CustId)
        rsTemp.Rows(0)("FunctionId") = IIf(FunctionId = 0, DBNull.Value, FunctionId)
        rsTemp.Rows(0)("EntryTime") = GetDateForDB(EntryTime)
        rsTemp.Rows(0)("CreditAcNo") = IIf(CreditAcNo = 0, DBNull.Value, CreditAcNo)
        rsTemp.Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
        rsTemp.Rows(0)("RecBankCode") = IIf(RecBankCode = "", DBNull.Value, RecBankCode)
        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' pCode is Decimal while Code is Integer. If no row is found the result is False and the
    ''' properties are left as they were.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Decimal) As Boolean
        'Purpose Retrieving A Transaction From Database.
        Try
            Dim dtTrn As New dGPRSFavourites
            rsMain = dtTrn.GetRecord(pCode)
            dtTrn = Nothing
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        'Purpose Saving A Transaction To Database.
        Dim dtTrn As dGPRSFavourites
        Try
            dtTrn = New dGPRSFavourites
            Dim rswork As DataRow
            ' Or evaluates both sides. For Insert, or when nothing was loaded, rsMain is reloaded
            ' through GetRecord(0) so the new row gets the table's columns.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Call GetRecord(0)
            End If
            ' Insert appends a row, but FillRs always writes row 0.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rswork = rsMain.NewRow
                rsMain.Rows.Add(rswork)
            Else
                rswork = rsMain.Rows(0)
            End If
            FillRs()
            ' Saves without calling IsValid, so required fields and duplicates are checked only if
            ' the caller ran IsValid first.
            InsertUpdateRecord = dtTrn.InsertUpdateRecord(rsMain)
            ' CInt throws if Code is still DBNull after the save, and the Catch rethrows it
            ' through LANVOVEXError.
            Code = CInt(rsMain.Rows(0)("Code"))
            dtTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetCustomerFavouriteList(ByVal pCustId As Integer, ByVal pFunction As EnumClass.GPRSFunctionId) As DataTable
        Try
            Dim dtTrn As New dGPRSFavourites
            GetCustomerFavouriteList = dtTrn.GetCustomerFavouriteList(pCustId, pFunction)
            dtTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserFavouriteList", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Checks run in this order and stop at the first failure, leaving its message in ErrorStr:
    ''' CustId, FunctionId, CreditAcNo, RecBankCode, then the duplicate lookup.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim Items As New ArrayList
        Try
            If CustId = 0 Then
                ErrorStr = "Customer Id Can not be Blank"
                IsValid = False : Exit Function
            End If
            If FunctionId = EnumClass.GPRSFunctionId.NONE Then
                ErrorStr = "Function ID is Invalid"
                IsValid = False : Exit Function
            End If
            If CreditAcNo = 0 Then
                ErrorStr = "Credit Accoun Number can not be Blank"
                IsValid = False : Exit Function
            End If
            If RecBankCode = "" Then
                ErrorStr = "Recevive Bank Code can not be Blank"
                IsValid = False : Exit Function
            End If
            ' Example for funds transfer with CreditAcNo 4501 and RecBankCode X1: Items holds
            ' three pairs. These are FunctionId with the enum's integer as text, CreditAcNo 4501,
            ' and RecBankCode X1, and ExistsInFavourites searches this customer's favourites with
            ' them. Under Option Strict Off the numbers are converted to strings. For any other
            ' function, Items stays empty.
            Dim objFav As New dGPRSFavourites
            If FunctionId = EnumClass.GPRSFunctionId.FUNDSTRANSFER Then
                Items.Add(New String() {"FunctionId", CInt(FunctionId)})
                Items.Add(New String() {"CreditAcNo", CreditAcNo})
                Items.Add(New String() {"RecBankCode", RecBankCode})
            End If
            If objFav.ExistsInFavourites(CustId, Items) = True Then
                ErrorStr = "Already Exists in Favourite List"
                IsValid = False : Exit Function
            Else
                IsValid = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
End Class
