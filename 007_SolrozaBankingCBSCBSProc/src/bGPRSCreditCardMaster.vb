' Holds one credit card master record as properties and moves it between those properties and a
' DataTable that the data class dGPRSCreditCardMaster reads and saves. GetRecord and
' GetRecordByCardNo put the fetched table in rsMain and copy its first row into the properties.
' InsertUpdateRecord copies the properties back into that first row, passes the whole table to the
' data class, and then reads Auto back. rsMain is the state shared by the load and save paths.
' Every public method wraps any exception through basGen.LANVOVEXError, passing the method name
' and gModuleName.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.Functions
Imports Solroza.Banking.CBS.CBSData
Public Class bGPRSCreditCardMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed as the module argument to basGen.LANVOVEXError in every catch block, so raised errors
    ''' name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bGPRSCreditCardMaster"

    'Properties declairation
    Private mvarAuto As Long
    ''' <summary>
    ''' FillRs never writes Auto into the table. It is filled only by FillProperties and refreshed
    ''' from the table's first row after InsertUpdateRecord.
    ''' </summary>
    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Private mvarCustNo As Integer
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Private mvarCardType As Short
    Public Property CardType() As Short
        Get
            CardType = mvarCardType
        End Get
        Set(ByVal Value As Short)
            mvarCardType = Value
        End Set
    End Property

    Private mvarActivationDate As DateTime
    Public Property ActivationDate() As DateTime
        Get
            ActivationDate = mvarActivationDate
        End Get
        Set(ByVal Value As DateTime)
            mvarActivationDate = Value
        End Set
    End Property

    Private mvarEmbossLine1 As String
    Public Property EmbossLine1() As String
        Get
            EmbossLine1 = mvarEmbossLine1
        End Get
        Set(ByVal Value As String)
            mvarEmbossLine1 = Value
        End Set
    End Property

    Private mvarBirthPlace As String
    Public Property BirthPlace() As String
        Get
            BirthPlace = mvarBirthPlace
        End Get
        Set(ByVal Value As String)
            mvarBirthPlace = Value
        End Set
    End Property

    Private mvarCreditLimit As Decimal
    Public Property CreditLimit() As Decimal
        Get
            CreditLimit = mvarCreditLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditLimit = Value
        End Set
    End Property

    Private mvarAvailableCreditLimit As Decimal
    Public Property AvailableCreditLimit() As Decimal
        Get
            AvailableCreditLimit = mvarAvailableCreditLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarAvailableCreditLimit = Value
        End Set
    End Property

    Private mvarCashLimit As Decimal
    Public Property CashLimit() As Decimal
        Get
            CashLimit = mvarCashLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarCashLimit = Value
        End Set
    End Property

    Private mvarAvailableCashLimit As Decimal
    Public Property AvailableCashLimit() As Decimal
        Get
            AvailableCashLimit = mvarAvailableCashLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarAvailableCashLimit = Value
        End Set
    End Property

    Private mvarBilledAmount As Decimal
    Public Property BilledAmount() As Decimal
        Get
            BilledAmount = mvarBilledAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarBilledAmount = Value
        End Set
    End Property

    Private mvarCurrency As String
    Public Property Currency() As String
        Get
            Currency = mvarCurrency
        End Get
        Set(ByVal Value As String)
            mvarCurrency = Value
        End Set
    End Property

    Private mvarCardNumber As Decimal
    ''' <summary>
    ''' Stored as Decimal. FillRs treats 0 as "no card number" and stores DBNull.
    ''' </summary>
    Public Property CardNumber() As Decimal
        Get
            CardNumber = mvarCardNumber
        End Get
        Set(ByVal Value As Decimal)
            mvarCardNumber = Value
        End Set
    End Property

    Private mvarExpiryDate As DateTime
    Public Property ExpiryDate() As DateTime
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As DateTime)
            mvarExpiryDate = Value
        End Set
    End Property

    Private mvarPaymentDueDate As DateTime
    Public Property PaymentDueDate() As DateTime
        Get
            PaymentDueDate = mvarPaymentDueDate
        End Get
        Set(ByVal Value As DateTime)
            mvarPaymentDueDate = Value
        End Set
    End Property

    Private mvarMinimumAmountDue As Decimal
    Public Property MinimumAmountDue() As Decimal
        Get
            MinimumAmountDue = mvarMinimumAmountDue
        End Get
        Set(ByVal Value As Decimal)
            mvarMinimumAmountDue = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only row 0 of rsMain, so rsMain must hold at least one row; both callers check
    ''' Rows.Count first. A DBNull column becomes 0 or "". IIf evaluates both branches, which is
    ''' harmless here because reading a DBNull item does not throw. Dates go through GetDateFromDB,
    ''' and with Option Strict Off each Object result is converted implicitly to the property's
    ''' type.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
            CardType = IIf(IsDBNull(.Rows(0).Item("CardType")), 0, .Rows(0).Item("CardType"))
            ActivationDate = GetDateFromDB(.Rows(0).Item("ActivationDate"))
            EmbossLine1 = IIf(IsDBNull(.Rows(0).Item("EmbossLine1")), "", .Rows(0).Item("EmbossLine1"))
            BirthPlace = IIf(IsDBNull(.Rows(0).Item("BirthPlace")), "", .Rows(0).Item("BirthPlace"))
            CreditLimit = IIf(IsDBNull(.Rows(0).Item("CreditLimit")), 0, .Rows(0).Item("CreditLimit"))
            AvailableCreditLimit = IIf(IsDBNull(.Rows(0).Item("AvailableCreditLimit")), 0, .Rows(0).Item("AvailableCreditLimit"))
            CashLimit = IIf(IsDBNull(.Rows(0).Item("CashLimit")), 0, .Rows(0).Item("CashLimit"))
            AvailableCashLimit = IIf(IsDBNull(.Rows(0).Item("AvailableCashLimit")), 0, .Rows(0).Item("AvailableCashLimit"))
            BilledAmount = IIf(IsDBNull(.Rows(0).Item("BilledAmount")), 0, .Rows(0).Item("BilledAmount"))
            Currency = IIf(IsDBNull(.Rows(0).Item("Currency")), "", .Rows(0).Item("Currency"))
            CardNumber = IIf(IsDBNull(.Rows(0).Item("CardNumber")), 0, .Rows(0).Item("CardNumber"))
            ExpiryDate = GetDateFromDB(.Rows(0).Item("ExpiryDate"))
            PaymentDueDate = GetDateFromDB(.Rows(0).Item("PaymentDueDate"))
            MinimumAmountDue = IIf(IsDBNull(.Rows(0).Item("MinimumAmountDue")), 0, .Rows(0).Item("MinimumAmountDue"))
        End With
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties in reverse, writing into row 0. A zero number or empty string is
    ''' stored as DBNull. For example, CreditLimit = 0 is saved as NULL and reloads as 0, so a real
    ''' zero and a missing value cannot be told apart. Auto is deliberately left out.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            .Rows(0).Item("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)
            .Rows(0).Item("CardType") = IIf(CardType = 0, System.DBNull.Value, CardType)
            .Rows(0).Item("ActivationDate") = GetDateForDB(ActivationDate)
            .Rows(0).Item("EmbossLine1") = IIf(EmbossLine1 = "", System.DBNull.Value, EmbossLine1)
            .Rows(0).Item("BirthPlace") = IIf(BirthPlace = "", System.DBNull.Value, BirthPlace)
            .Rows(0).Item("CreditLimit") = IIf(CreditLimit = 0, System.DBNull.Value, CreditLimit)
            .Rows(0).Item("AvailableCreditLimit") = IIf(AvailableCreditLimit = 0, System.DBNull.Value, AvailableCreditLimit)
            .Rows(0).Item("CashLimit") = IIf(CashLimit = 0, System.DBNull.Value, CashLimit)
            .Rows(0).Item("AvailableCashLimit") = IIf(AvailableCashLimit = 0, System.DBNull.Value, AvailableCashLimit)
            .Rows(0).Item("BilledAmount") = IIf(BilledAmount = 0, System.DBNull.Value, BilledAmount)
            .Rows(0).Item("Currency") = IIf(Currency = "", System.DBNull.Value, Currency)
            .Rows(0).Item("CardNumber") = IIf(CardNumber = 0, System.DBNull.Value, CardNumber)
            .Rows(0).Item("ExpiryDate") = GetDateForDB(ExpiryDate)
            .Rows(0).Item("PaymentDueDate") = GetDateForDB(PaymentDueDate)
            .Rows(0).Item("MinimumAmountDue") = IIf(MinimumAmountDue = 0, System.DBNull.Value, MinimumAmountDue)
        End With
    End Sub

    ''' <summary>
    ''' Set by the last GetRecord or GetRecordByCardNo call and reused by InsertUpdateRecord. An
    ''' update therefore writes to whatever row was loaded last.
    ''' </summary>
    Private rsMain As DataTable

    Public ErrorStr As String

    ''' <summary>
    ''' Returns True only when the data class returns at least one row. Otherwise the function falls
    ''' through and returns the default False. rsMain is replaced even when empty, but the
    ''' properties keep their previous values in that case.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean
        Try
            Dim lobjDGPRSMaster As dGPRSCreditCardMaster
            lobjDGPRSMaster = New dGPRSCreditCardMaster
            rsMain = lobjDGPRSMaster.GetRecord(pAutoNo)
            ' Only drops the local reference. The returned table stays in rsMain.
            lobjDGPRSMaster = Nothing
            ' An empty result skips FillProperties, so callers must check the Boolean result
            ' rather than the property values.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord, but the data class looks the record up by card number. A match loads
    ''' row 0 into the properties.
    ''' </summary>
    Public Function GetRecordByCardNo(ByVal pCardNumber As Decimal) As Boolean
        Try
            Dim lobjDGPRSMaster As dGPRSCreditCardMaster
            lobjDGPRSMaster = New dGPRSCreditCardMaster
            rsMain = lobjDGPRSMaster.GetRecordByCardNumber(pCardNumber)
            lobjDGPRSMaster = Nothing
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByCardNo = True
                Exit Function
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByCardNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fills rsMain's first row from the properties and saves it through the data class. Returns
    ''' the data class's Boolean result. UpdateMode is not changed by the code shown, despite being
    ''' ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lblnResult As Boolean
        Dim lRow As DataRow
        Try
            Dim lobjGPRSMaster As dGPRSCreditCardMaster
            lobjGPRSMaster = New dGPRSCreditCardMaster
            ' Or evaluates both sides, which is harmless here. When there is no table yet, or for
            ' every insert, GetRecord(0) reloads rsMain to get a table with the right columns.
            ' This also replaces any previously loaded record.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(0)
            End If
            ' An insert appends a new row, but FillRs always writes Rows(0). The new row is the
            ' one filled only when GetRecord(0) returned no rows.
            If UpdateMode = DataUpdateEnum.Insert Then
                lRow = rsMain.NewRow
                rsMain.Rows.Add(lRow)
            Else
                ' In update mode rsMain must already hold a row. If GetRecord(0) ran because
                ' rsMain was Nothing and found no row, Rows(0) throws, and the exception is
                ' wrapped.
                lRow = rsMain.Rows(0)
            End If
            ' Must run after the row exists, because FillRs indexes Rows(0).
            FillRs()
            lblnResult = lobjGPRSMaster.InsertUpdateRecord(rsMain)
            ' Picks up the record key from the table after saving. A new record's key shows here
            ' only if the data class writes it back into rsMain. A DBNull here would fail the
            ' implicit conversion to Long and surface as a wrapped exception.
            Auto = rsMain.Rows(0).Item("Auto")
            lobjGPRSMaster = Nothing
            InsertUpdateRecord = lblnResult
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's table for the given customer number unchanged. It does not touch
    ''' rsMain or the properties.
    ''' </summary>
    Public Function GetCardNoList(ByVal pCustNo As Integer) As DataTable
        Try
            Dim lobjCardNo As dGPRSCreditCardMaster
            lobjCardNo = New dGPRSCreditCardMaster
            GetCardNoList = lobjCardNo.GetCardNoList(pCustNo)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCardNoListBy", gModuleName)
        End Try
    End Function

End Class
