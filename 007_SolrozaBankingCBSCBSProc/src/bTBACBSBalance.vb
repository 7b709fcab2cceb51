' Holds one record that pairs an account's own balance, interest and tax figures with the matching
' CBS-side figures, and moves it between properties and a single-row DataTable. GetRecord and
' InsertUpdateRecord load and save through dTBACBSBalance, with FillProperties and FillRs copying
' row 0 to and from the properties. GetCBSAcNo and GetOldNewAcNo resolve an account's CBS number
' and set the base type, then call FillOtherProperties. That method reads the CBS-side figures
' from a bBranchGLPL, bDepositMaster or bAccountMaster record chosen by the base type. The
' properties and rsMain are shared state, so BranchCode and DepositNumber must be set before a
' lookup that needs them.
Imports Solroza.Banking.CBS.CBSData

Public Class bTBACBSBalance
    Inherits BusinessCommon
    Private mvarBranchCode As Double
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value, which FillProperties stores when the
    ''' column is null and FillRs writes back unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarAcNo As String
    ''' <summary>
    ''' Declared String, yet the lookups with a supplied CBS number assign the number 0 (stored as
    ''' "0"), and GetCBSAcNo otherwise stores the Nty prefix as text.
    ''' </summary>
    Private mvarAcType As String
    Private mvarStatus As Short
    Private mvarScheme As Short
    Private mvarDepositNumber As Short
    Private mvarAcName As String
    Private mvarBalance As Decimal
    Private mvarDueInterest As Decimal
    Private mvarPaidInterest As Decimal
    Private mvarTaxAmount As Decimal
    Private mvarInd7Interest As Double
    ''' <summary>
    ''' Held as a Double because GetCBSAcNo builds it numerically from concatenated digits, e.g. the
    ''' 13-digit 9999005000045.
    ''' </summary>
    Private mvarCBSACNo As Double
    Private mvarCBSBalance As Decimal
    Private mvarCBSAcName As String
    Private mvarCBSDueInterest As Decimal
    Private mvarCBSPaidInterest As Decimal
    Private mvarCBSTaxAmount As Decimal
    Private mvarCBSInd7Interest As Decimal
    ''' <summary>
    ''' Selects the source FillOtherProperties reads: 1 for bBranchGLPL, 6 for bDepositMaster, any
    ''' other value for bAccountMaster.
    ''' </summary>
    Private mvarBaseType As Short
    Private mvarMessage As String
    Private mvarCBSActype As Integer
    Private mvarCurrencyCode As String

    ''' <summary>
    ''' Working table whose row 0 is the only row the fill methods read or write; each GetRecord
    ''' call replaces it with the data layer's result.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError so rethrown exceptions identify where they
    ''' arose.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTBACBSBalance"

#Region " Properties "
    Public Property BranchCode() As Double
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Double)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property AcNo() As String
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As String)
            mvarAcNo = Value
        End Set
    End Property

    Public Property AcType() As String
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As String)
            mvarAcType = Value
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

    Public Property Scheme() As Short
        Get
            Scheme = mvarScheme
        End Get
        Set(ByVal Value As Short)
            mvarScheme = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
        Set(ByVal Value As String)
            mvarAcName = Value
        End Set
    End Property

    Public Property Balance() As Decimal
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarBalance = Value
        End Set
    End Property

    Public Property DueInterest() As Decimal
        Get
            DueInterest = mvarDueInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDueInterest = Value
        End Set
    End Property

    Public Property PaidInterest() As Decimal
        Get
            PaidInterest = mvarPaidInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarPaidInterest = Value
        End Set
    End Property

    Public Property TaxAmount() As Decimal
        Get
            TaxAmount = mvarTaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxAmount = Value
        End Set
    End Property

    Public Property Ind7Interest() As Double
        Get
            Ind7Interest = mvarInd7Interest
        End Get
        Set(ByVal Value As Double)
            mvarInd7Interest = Value
        End Set
    End Property

    Public Property CBSACNo() As Double
        Get
            CBSACNo = mvarCBSACNo
        End Get
        Set(ByVal Value As Double)
            mvarCBSACNo = Value
        End Set
    End Property

    Public Property CBSBalance() As Decimal
        Get
            CBSBalance = mvarCBSBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarCBSBalance = Value
        End Set
    End Property

    Public Property CBSAcName() As String
        Get
            CBSAcName = mvarCBSAcName
        End Get
        Set(ByVal Value As String)
            mvarCBSAcName = Value
        End Set
    End Property

    Public Property CBSDueInterest() As Decimal
        Get
            CBSDueInterest = mvarCBSDueInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarCBSDueInterest = Value
        End Set
    End Property

    Public Property CBSPaidInterest() As Decimal
        Get
            CBSPaidInterest = mvarCBSPaidInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarCBSPaidInterest = Value
        End Set
    End Property

    Public Property CBSTaxAmount() As Decimal
        Get
            CBSTaxAmount = mvarCBSTaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCBSTaxAmount = Value
        End Set
    End Property

    Public Property CBSInd7Interest() As Decimal
        Get
            CBSInd7Interest = mvarCBSInd7Interest
        End Get
        Set(ByVal Value As Decimal)
            mvarCBSInd7Interest = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Message = mvarMessage
        End Get
        Set(ByVal Value As String)
            mvarMessage = Value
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

    Public Property CBSActype() As Integer
        Get
            CBSActype = mvarCBSActype
        End Get
        Set(ByVal Value As Integer)
            mvarCBSActype = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property


#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Copies row 0 into the properties, substituting 0 or an empty string for nulls while TrnDate
    ''' keeps DBNull; rsMain must hold at least one row, and each IIf result is an Object converted
    ''' implicitly to the property's type.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
            TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
            AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), "", .Rows(0)("AcNo"))
            AcType = IIf(IsDBNull(.Rows(0)("AcType")), "", .Rows(0)("AcType"))
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            Scheme = IIf(IsDBNull(.Rows(0)("Scheme")), 0, .Rows(0)("Scheme"))
            DepositNumber = IIf(IsDBNull(.Rows(0)("DepositNumber")), 0, .Rows(0)("DepositNumber"))
            AcName = IIf(IsDBNull(.Rows(0)("AcName")), "", .Rows(0)("AcName"))
            Balance = IIf(IsDBNull(.Rows(0)("Balance")), 0, .Rows(0)("Balance"))
            DueInterest = IIf(IsDBNull(.Rows(0)("DueInterest")), 0, .Rows(0)("DueInterest"))
            PaidInterest = IIf(IsDBNull(.Rows(0)("PaidInterest")), 0, .Rows(0)("PaidInterest"))
            TaxAmount = IIf(IsDBNull(.Rows(0)("TaxAmount")), 0, .Rows(0)("TaxAmount"))
            Ind7Interest = IIf(IsDBNull(.Rows(0)("Ind7Interest")), 0, .Rows(0)("Ind7Interest"))
            CBSACNo = IIf(IsDBNull(.Rows(0)("CBSACNo")), 0, .Rows(0)("CBSACNo"))
            CBSBalance = IIf(IsDBNull(.Rows(0)("CBSBalance")), 0, .Rows(0)("CBSBalance"))
            CBSAcName = IIf(IsDBNull(.Rows(0)("CBSAcName")), "", .Rows(0)("CBSAcName"))
            CBSDueInterest = IIf(IsDBNull(.Rows(0)("CBSDueInterest")), 0, .Rows(0)("CBSDueInterest"))
            CBSPaidInterest = IIf(IsDBNull(.Rows(0)("CBSPaidInterest")), 0, .Rows(0)("CBSPaidInterest"))
            CBSTaxAmount = IIf(IsDBNull(.Rows(0)("CBSTaxAmount")), 0, .Rows(0)("CBSTaxAmount"))
            CBSInd7Interest = IIf(IsDBNull(.Rows(0)("CBSInd7Interest")), 0, .Rows(0)("CBSInd7Interest"))
            BaseType = IIf(IsDBNull(.Rows(0)("BaseType")), 0, .Rows(0)("BaseType"))
            CBSActype = IIf(IsDBNull(.Rows(0)("CBSActype")), 0, .Rows(0)("CBSActype"))
            CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
        End With
    End Sub

    ''' <summary>
    ''' Writes every property back into row 0 of rsMain, the row the data layer saves; the named
    ''' columns must already exist in the table.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            ' A zero BranchCode is saved as null, the reverse of FillProperties turning a null
            ' into 0, so a round trip keeps an absent branch absent.
            .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0)("TrnDate") = TrnDate
            .Rows(0)("AcNo") = AcNo
            .Rows(0)("AcType") = AcType
            .Rows(0)("Status") = Status
            .Rows(0)("Scheme") = Scheme
            .Rows(0)("DepositNumber") = DepositNumber
            .Rows(0)("AcName") = AcName
            .Rows(0)("Balance") = Balance
            .Rows(0)("DueInterest") = DueInterest
            .Rows(0)("PaidInterest") = PaidInterest
            .Rows(0)("TaxAmount") = TaxAmount
            .Rows(0)("Ind7Interest") = Ind7Interest
            .Rows(0)("CBSACNo") = CBSACNo
            .Rows(0)("CBSBalance") = CBSBalance
            .Rows(0)("CBSAcName") = CBSAcName
            .Rows(0)("CBSDueInterest") = CBSDueInterest
            .Rows(0)("CBSPaidInterest") = CBSPaidInterest
            .Rows(0)("CBSTaxAmount") = CBSTaxAmount
            .Rows(0)("CBSInd7Interest") = CBSInd7Interest
            .Rows(0)("BaseType") = BaseType
            .Rows(0)("CBSActype") = CBSActype
            .Rows(0)("CurrencyCode") = CurrencyCode
        End With
    End Sub

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Rows.Count is tested as a Boolean, so any nonzero count fills the properties from row 0 and
    ''' returns True, while zero rows returns False and leaves the properties unchanged; exceptions
    ''' are rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByRef BankCode As Integer) As Boolean
        Try
            Dim mP As New dTBACBSBalance
            rsMain = mP.GetRecord(BankCode, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through the data layer and returns its result; in update mode rsMain
    ''' must already hold a row, normally from an earlier GetRecord, because FillRs writes into row
    ''' 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Message = ""

        Try
            Dim mP As New dTBACBSBalance
            ' Guarantees a table object before any row access; a freshly created table here still
            ' has no row for FillRs to write.
            If rsMain Is Nothing Then rsMain = New DataTable

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim DR As DataRow

                ' For an insert, GetRecord(0) replaces rsMain with the data layer's table for code
                ' 0 before a new row is added to it; FillRs then fills row 0 of that table, which
                ' is the new row when the lookup returned no rows.
                GetRecord(0)
                DR = rsMain.NewRow
                rsMain.Rows.Add(DR)
            End If
            FillRs()
            InsertUpdateRecord = mP.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after saving so they match what the table holds
            ' after the data layer's call.
            FillProperties()
            mP = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and transaction date straight to the data layer; rsMain and the properties
    ''' are not touched.
    ''' </summary>
    Public Sub DeleteExistingData(ByVal pBranchcode As Integer, ByVal pTrndate As Date)
        Try
            Dim mP As New dTBACBSBalance
            mP.DeleteExistingData(pBranchcode, pTrndate)
            mP = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteExistingData", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the data layer's table for the branch directly, without touching rsMain or the
    ''' properties.
    ''' </summary>
    Public Function GetOtherAccounts(ByVal pBranchcode As Integer) As DataTable
        Try
            Dim mP As New dTBACBSBalance
            GetOtherAccounts = mP.GetOtherAccounts(pBranchcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOtherAccounts", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the CBS account number for an account, loads its CBS-side figures via
    ''' FillOtherProperties and returns the number, or 0 when the lookup finds nothing.
    ''' FillOtherProperties reads mvarBranchCode and mvarDepositNumber, which this method does not
    ''' set, so callers set BranchCode and DepositNumber first.
    ''' </summary>
    Public Function GetCBSAcNo(ByVal pBranchcode As Integer, ByVal pAcNo As Double, ByVal pScheme As Short, Optional ByVal pCBSAcNo As Double = 0) As Double
        Try
            Dim mP As New dTBACBSBalance
            Dim lCBSAcNo As Double, tmpRS As DataTable
            Dim mvarCurrency As String
            Dim mB As bAccounts

            ' With a CBS number supplied, the base type comes from its currency and from the three
            ' characters at positions 5–7 of its text, and no dTBACBSBalance lookup is made.
            If pCBSAcNo <> 0 Then
                mB = New bAccounts
                mvarCurrency = mB.gAcCurrency(pCBSAcNo)
                mvarBaseType = mB.gBaseTypeByAcType(Val(Mid(pCBSAcNo, 5, 3)), mvarCurrency)
                mvarCBSACNo = pCBSAcNo
                mvarAcType = 0
                FillOtherProperties()
                mB = Nothing
                Return mvarCBSACNo
            Else
                ' Otherwise the data layer supplies the account's base type and account type for
                ' the branch, account and scheme.
                tmpRS = mP.GetCBSAcNo(pBranchcode, pAcNo, pScheme)
                If tmpRS.Rows.Count <> 0 Then
                    ' Non-numeric text gives 0 from Val, which FillOtherProperties treats like any
                    ' base type other than 1 or 6.
                    mvarBaseType = Val(tmpRS.Rows(0)("BaseType"))
                    ' Layout is a 4-character prefix, the account type as 3 digits, then the Acc
                    ' part as 6 digits. For pAcNo 120000045 with actype 5, Acc gives 45, so base
                    ' type 1 yields 9999005000045, while branch 1234 with another base type yields
                    ' 1234005000045.
                    If mvarBaseType = 1 Then
                        lCBSAcNo = Val("9999" & Format(tmpRS.Rows(0)("actype"), "000").ToString & Format(Acc(pAcNo), "000000").ToString)
                    Else
                        lCBSAcNo = Val(pBranchcode.ToString() & Format(tmpRS.Rows(0)("actype"), "000").ToString & Format(Acc(pAcNo), "000000").ToString)
                    End If
                    mvarCBSACNo = lCBSAcNo
                    ' AcType records the prefix above the 10,000,000 place, e.g. "12" for
                    ' 120000045.
                    If IsNumeric(pAcNo) Then mvarAcType = CStr(Nty(pAcNo))
                    FillOtherProperties()
                    Return lCBSAcNo
                Else
                    Return 0
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the part of the account number below 10,000,000: 120000045 − 12 × 10,000,000 = 45.
    ''' </summary>
    Function Acc(ByVal lngAcNo As Double) As Double
        Return lngAcNo - Nty(lngAcNo) * 10000000.0
    End Function

    ''' <summary>
    ''' Truncates the quotient to get the prefix, e.g. 120000045 / 10,000,000 = 12.0000045, giving
    ''' 12.
    ''' </summary>
    Function Nty(ByVal lngAcNo As Double) As Integer
        Return Int(lngAcNo / 10000000)
    End Function

    ''' <summary>
    ''' Fills the CBS-side properties for mvarCBSACNo from the source picked by mvarBaseType; when
    ''' the chosen GetRecord returns False nothing changes, so values from an earlier lookup stay in
    ''' place.
    ''' </summary>
    Public Sub FillOtherProperties()
        Try
            ' Base type 1 is looked up with the branch code and CBS number, so BranchCode must be
            ' set; only balance, name and type are updated, and the interest and tax fields keep
            ' their previous values.
            If mvarBaseType = 1 Then
                Dim mP As New bBranchGLPL
                If mP.GetRecord(mvarBranchCode, mvarCBSACNo) = True Then
                    CBSBalance = mP.ClosingBalance
                    CBSAcName = GetAcNameForAcNo(mvarCBSACNo)
                    ' Mid converts the number to text and takes the three characters after the
                    ' first four, the account-type digits in the layout GetCBSAcNo builds.
                    CBSActype = Val(Mid(mvarCBSACNo, 5, 3))
                End If
            ElseIf mvarBaseType = 6 Then
                ' Base type 6 needs DepositNumber to select the deposit under the CBS number;
                ' balance, interest due and paid, and tax come from that deposit record, and the
                ' Ind7 figure is zeroed.
                Dim mP As New bDepositMaster
                If mP.GetRecord(mvarCBSACNo, mvarDepositNumber, Enums.EnumClass.TrnFDOptionEnum.NoOption) = True Then
                    CBSAcName = mP.AcName
                    CBSActype = Val(Mid(mvarCBSACNo, 5, 3))
                    CBSBalance = mP.DepositAmount
                    CBSDueInterest = mP.InterestAmount
                    CBSPaidInterest = mP.InterestPaid
                    CBSTaxAmount = mP.TaxAmount
                    CBSInd7Interest = 0
                End If
            Else
                ' Any other base type reads the account master, resetting the account's own
                ' DueInterest and PaidInterest to 0 along with the CBS interest and tax fields;
                ' only the balance and Ind7 interest carry values.
                Dim mP As New bAccountMaster
                If mP.GetRecord(mvarCBSACNo, True) = True Then
                    CBSAcName = GetAcNameForAcNo(mvarCBSACNo)
                    CBSActype = Val(Mid(mvarCBSACNo, 5, 3))
                    DueInterest = 0
                    PaidInterest = 0
                    CBSBalance = mP.ClearBalance
                    CBSDueInterest = 0
                    CBSPaidInterest = 0
                    CBSTaxAmount = 0
                    CBSInd7Interest = mP.InterestInd7
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillOtherProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Works like GetCBSAcNo, but without a supplied CBS number it asks the data layer to map the
    ''' account number text to its CBS number. It takes that number as stored in the Acno column
    ''' instead of building it, and in that path it leaves AcType unchanged.
    ''' </summary>
    Public Function GetOldNewAcNo(ByVal pBranchcode As Integer, ByVal pAcNo As String, Optional ByVal pCBSAcNo As Double = 0) As Double
        Try
            Dim mP As New dTBACBSBalance
            Dim lCBSAcNo As Double, tmpRS As DataTable
            Dim mvarCurrency As String
            Dim mB As bAccounts

            If pCBSAcNo <> 0 Then
                mB = New bAccounts
                mvarCurrency = mB.gAcCurrency(pCBSAcNo)
                mvarBaseType = mB.gBaseTypeByAcType(Val(Mid(pCBSAcNo, 5, 3)), mvarCurrency)
                mvarCBSACNo = pCBSAcNo
                mvarAcType = 0
                FillOtherProperties()
                mB = Nothing
                Return mvarCBSACNo
            Else
                tmpRS = mP.GetOldNewAcNo(pBranchcode, pAcNo)
                If tmpRS.Rows.Count <> 0 Then
                    mvarBaseType = Val(tmpRS.Rows(0)("BaseType"))
                    ' The Acno value is converted implicitly to Double, so a null there fails the
                    ' conversion and is rethrown through LANVOVEXError.
                    lCBSAcNo = tmpRS.Rows(0)("Acno")
                    mvarCBSACNo = lCBSAcNo
                    FillOtherProperties()
                    Return lCBSAcNo
                Else
                    Return 0
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSAcNo", gModuleName)
        End Try
    End Function
#End Region

End Class
