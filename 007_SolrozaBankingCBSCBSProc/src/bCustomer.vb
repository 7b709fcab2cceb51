' Holds one customer record for the business layer. GetRecord pulls the customer's rows through
' CBSData.dCustomer into the DataTable rsMain, and FillProperties copies the first row into the
' public properties and mvar fields. InsertUpdateRecord saves through that same rsMain, so the
' working order is GetRecord, then change properties, then InsertUpdateRecord. The insolvency,
' death and black-list methods follow exactly that order internally, while Pass edits two columns
' of the loaded row directly. Most public methods rethrow failures through LANVOVEXError with
' their own name and gModuleName, and Dispose drops rsMain so that the next save loads the row
' again by Code.
Imports System.Transactions
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DataConnect
Imports Functions

Partial Public Class bCustomer
    Inherits BusinessCommon

#Region "Fields and properties"
    ''' <summary>
    ''' Passed together with each method's own name to LANVOVEXError in the Catch blocks of this
    ''' class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomer"
    ''' <summary>
    ''' The customer table currently loaded, shared by GetRecord, FillProperties,
    ''' InsertUpdateRecord, Pass and Dispose. GetRecord replaces it on every call, even when the
    ''' result is empty. It is Nothing before the first load and again after Dispose, and in both
    ''' cases InsertUpdateRecord fetches it by Code.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Collects validation messages. IsValidCustomer appends one entry ending in "|" for each
    ''' failed number and does not clear the earlier text. Messages from repeated calls therefore
    ''' pile up until the caller resets it.
    ''' </summary>
    Public ErrorStr As String = ""
    ''' <summary>
    ''' Loaded from the Authorised column. Pass sets that column in rsMain without reloading, so
    ''' after Pass this property still holds the value GetRecord read.
    ''' </summary>
    Public Property Authorised As Short
    Public Property Status As Short
    Public Property Web As String
    ''' <summary>Set by a credit-line caller before IsValidCustomer, which then also checks the customer's credit line.</summary>
    Public ToCheckForNewCreditLine As Boolean
    ''' <summary>
    ''' FillProperties fills the mvar fields from here down straight from row columns, without going
    ''' through any property. Where a property further down wraps one of them (CellNo1, IsBlackList,
    ''' RiskScore, SeniorCitizen and others), the property and the load share the field. Whichever
    ''' writes last wins.
    ''' </summary>
    Private mvarAnnualIncome As Decimal
    Private mvarBussinessRegNo As String
    Private mvarBussinessRegType As Short
    Private mvarCAMSCustNo As Integer
    Private mvarCellNo1 As Decimal
    Private mvarCellNo2 As Decimal
    Private mvarChairmanAdd1 As String
    Private mvarChairmanAdd2 As String
    Private mvarChairmanAdd3 As String
    Private mvarChairmanCity As String
    ''' <summary>
    ''' The date fields declared As Object hold either the row's value or DBNull.Value when the
    ''' column is null. They are never given a default date, so a caller must test for DBNull before
    ''' treating one as a Date.
    ''' </summary>
    Private mvarChairmanFromDate As Object
    Private mvarChairmanName As String
    Private mvarChairmanPin As Short
    Private mvarChairmanToDate As Object
    Private mvarChealth As Short
    Private mvarCitizenId As String
    Private mvarCOPMode As Short
    Private mvarCustAge As Short
    Private mvarCustomerNameType As Short
    Private mvarCustStatus As Short
    Private mvarDateOfRegistration As Object
    Private mvarElectroCard As String
    Private mvarEmpStaffCategory As Short
    Private mvarExciseTaxRegistration As String
    Private mvarExpImpCode As String
    Private mvarExRBICode As String
    Private mvarFatherName As String
    Private mvarFirmBranch As String
    Private mvarGrandFather As String
    Private mvarHighNetWrt As Short
    Private mvarImRBICode As String
    Private mvarInOperativeDate As Object
    ''' <summary>
    ''' Written by FillProperties from the IsBlackListed column and by MarkBlackListed directly.
    ''' MarkBlackListed therefore has to assign it only after its own GetRecord call.
    ''' </summary>
    Private mvarIsBlackList As Short
    Private mvarIsInoperative As Short
    Private mvarLastAcCloseDate As Object
    Private mvarLegalStatus As Short
    Private mvarMajharaCode As Integer
    Private mvarManageBy As Short
    Private mvarMarital As Integer
    Private mvarMemorandumArticles As Integer
    Private mvarMotherMaidenName As String
    Private mvarNature As Short
    Private mvarNPAProjectedCode As Short
    Private mvarNRIType As Short
    Private mvarPeriod As Short
    Private mvarPlaceIncorporated As String
    Private mvarPlaceRegistration As String
    Private mvarPrefIBUserID As String
    Private mvarProvider1 As Short
    Private mvarProvider2 As Short
    Private mvarPurpose As Short
    Private mvarRelationMinor As Integer
    Private mvarRiskScore As Short
    Private mVarSBTaxRatePattern As Integer
    Private mvarSecretaryAdd1 As String
    Private mvarSecretaryAdd2 As String
    Private mvarSecretaryAdd3 As String
    Private mvarSecretaryCity As String
    Private mvarSecretaryFromDate As Object
    Private mvarSecretaryName As String
    Private mvarSecretaryPin As Short
    Private mvarSecretaryToDate As Object
    Private mvarSector As Short
    Private mvarSeniorCitizen As Short
    Private mvarSeniorCitizenMarkDate As Object
    Private mvarSTaxRegistration As String
    Private mvarTerm As Short
    Private mvarTransEmailID As String
    Private mvarVisaCountry As String
    Private mvarVisaExpiryDate As Object
    Private mvarVisaIsuueDate As Object
    Private mvarVisaNo As String
    Private mvarVisaType As String
    Private mvarNRI As Short
    Public Property AadharNumber As Short
    Public Property AnniversaryDate As Object
    Public Property AnnualIncomeCurrency As String
    Public Property ATMAllowed As Short
    Public Property ATMPassword As String
    Public Property AuthorityToOperate As Short
    Public Property BirthDate As Object
    Public Property BranchCode As Short
    Public Property BSRCode As String
    Public Property BussinessRegNo() As String
        Get
            Return mvarBussinessRegNo
        End Get
        Set(ByVal value As String)
            mvarBussinessRegNo = value
        End Set
    End Property
    Public Property BussinessRegType() As Short
        Get
            Return mvarBussinessRegType
        End Get
        Set(ByVal value As Short)
            mvarBussinessRegType = value
        End Set
    End Property
    Public Property CapAdqCode As Short
    Public Property Caste As Short
    Public Property Category As Short
    Public Property CellNo1() As Decimal
        Get
            Return mvarCellNo1
        End Get
        Set(ByVal value As Decimal)
            mvarCellNo1 = value
        End Set
    End Property
    Public Property CellPhone As String
    Public Property CellProvider1() As Short
        Get
            Return mvarProvider1
        End Get
        Set(ByVal value As Short)
            mvarProvider1 = value
        End Set
    End Property
    Public Property Classification As Short
    ''' <summary>
    ''' Customer number, loaded from the Code column. InsertUpdateRecord uses it only when rsMain is
    ''' Nothing. Once a table is loaded, changing Code does not change which row gets saved.
    ''' </summary>
    Public Property Code As Integer
    Public Property CommunicationLanguage As Short
    Public Property Constitution As Short
    Public Property ContactAddress1 As String
    Public Property ContactAddress2 As String
    Public Property ContactAddress3 As String
    Public Property ContactCity As String
    Public Property ContactPerson As String
    Public Property ContactPhoneNo As String
    Public Property ContactPin As String
    Public Property CorrCityCode As Short
    Public Property CorrectionOpr As Integer
    Public Property CorrectionSpr As Integer
    Public Property CorrEmail As String
    Public Property Country As Short
    Public Property CreditCardAllowed As Short
    Public Property CreditCardExpiryDate As Object
    Public Property CreditCardIssueBy As String
    Public Property CreditCardType As Short
    Public Property CreditGrade As Short
    ''' <summary>
    ''' The property takes an Integer but stores it in the Short field mvarCustAge. An age outside
    ''' -32768 to 32767 throws an OverflowException on set, and a stored CustAge column value out of
    ''' that range throws during the load.
    ''' </summary>
    Public Property CustAge() As Integer
        Get
            Return mvarCustAge
        End Get
        Set(ByVal value As Integer)
            mvarCustAge = value
        End Set
    End Property
    Public Property CustExpireDate As Object
    Public Property CustIssueDate As Object
    Public Property CustIssuePlace As String
    Public Property CustomerBaseType As Short
    Public Property CustomerRemarks As String
    Public Property CustomerType As Short
    Public Property Death As Short
    Public Property DeathCertRcd As Short
    ''' <summary>
    ''' Also an input to MarkUnMarkDeath. The caller sets it before the call, and the method
    ''' captures it before its own load replaces it.
    ''' </summary>
    Public Property DeathDate As Object
    Public Property DeathInstrOpr As Short
    Public Property DeathRemarks As String
    Public Property Designation As String
    Public Property EBankAllowed As Short
    Public Property EBankPassword As String
    Public Property EmailAllowed As Short
    Public Property EmailID As String
    Public Property EmpID As String
    Public Property EmpStaffCategory() As Short
        Get
            Return mvarEmpStaffCategory
        End Get
        Set(ByVal value As Short)
            mvarEmpStaffCategory = value
        End Set
    End Property
    Public Property EnqTerminalAllowed As Short
    Public Property EnqTerminalPassword As String
    Public Property FundedCapital As Decimal
    Public Property GroupNo As Integer
    Public Property GuardianCustNo As Integer
    Public Property GuardianName As String
    Public Property IdentityNo As String
    ''' <summary>
    ''' Set to 1 or 0 by MarkUnMarkInsolvent and loaded from the column named Insolvent.
    ''' </summary>
    Public Property InSolvent As Short
    ''' <summary>
    ''' Set by the caller before MarkUnMarkInsolvent with pMarkInd 1. That method reads it before
    ''' GetRecord, because the load overwrites it with the stored date or DBNull.Value.
    ''' </summary>
    Public Property InsolventDate As Object
    Public Property InsolventInstrOpr As Short
    Public Property IntGracePrd As Short
    ''' <summary>
    ''' Shares mvarIsBlackList with FillProperties and MarkBlackListed. A value set here before
    ''' GetRecord is lost when the IsBlackListed column is loaded.
    ''' </summary>
    Public Property IsBlackList() As Short
        Get
            Return mvarIsBlackList
        End Get
        Set(ByVal value As Short)
            mvarIsBlackList = value
        End Set
    End Property
    Public Property IsInoperative() As Short
        Get
            Return mvarIsInoperative
        End Get
        Set(ByVal value As Short)
            mvarIsInoperative = value
        End Set
    End Property
    Public Property IsMember As Short
    Public Property IsMemberNominal As Short
    Public Property IsNPA As Short
    Public Property IsSuspicious As Short
    Public Property ITCode As Short
    Public Property Joint As Short
    Public Property Landmark As String
    Public Property LicenceNo As String
    Public Property lifestyle As Short
    Public Property Limit As Short
    Public Property Location As Short
    Public Property MemberNo As String
    Public Property Membertype As String
    Public Property Minor As Short
    Public Property ModifyDate As Object
    Public Property Name As String
    Public Property NonFundedCapital As Decimal
    Public Property NoofShares As Short
    Public Property NPACode As Integer
    Public Property NpaDate As Object
    Public Property NPAProjectedCode() As Short
        Get
            Return mvarNPAProjectedCode
        End Get
        Set(ByVal value As Short)
            mvarNPAProjectedCode = value
        End Set
    End Property
    Public Property NPARevDate As Object
    Public Property NRI() As Short
        Get
            Return mvarNRI
        End Get
        Set(ByVal value As Short)
            mvarNRI = value
        End Set
    End Property
    Public Property NRIType() As Short
        Get
            Return mvarNRIType
        End Get
        Set(ByVal value As Short)
            mvarNRIType = value
        End Set
    End Property
    Public Property Occupation As Short
    Public Property OffCity As String
    Public Property OffFax As String
    Public Property Office As String
    Public Property OfficeAddress1 As String
    Public Property OfficeAddress2 As String
    Public Property OfficeAddress3 As String
    Public Property OfficeLandmark As String
    Public Property OffPhone1 As String
    Public Property OffPhone2 As String
    Public Property OffPin As String
    Public Property OpenDate As Object
    Public Property OperatorID As Integer
    Public Property PAN As String
    Public Property PassportExpiryDate As Object
    Public Property PassportIssueDate As Object
    Public Property PassportIssuePlace As String
    Public Property PassportNumber As String
    Public Property PEP As Integer
    Public Property PerLandmark As String
    Public Property PrefIBUserID() As String
        Get
            Return mvarPrefIBUserID
        End Get
        Set(ByVal value As String)
            mvarPrefIBUserID = value
        End Set
    End Property
    Public Property RATAllowed As Short
    Public Property RATPassword As String
    Public Property ReferenceBy As Short
    Public Property RegistrationAuthority As String
    Public Property RegistrationDate As Object
    Public Property RegistrationNo As String
    Public Property Religion As Short
    Public Property ReqdCapital As Decimal
    Public Property ResAddress1 As String
    Public Property ResAddress2 As String
    Public Property ResAddress3 As String
    Public Property ResCity As String
    Public Property ResCityCode As Short
    Public Property ResFax As String
    Public Property ResPhone1 As String
    Public Property ResPhone2 As String
    Public Property ResPin As String
    Public Property RiskCategory As Short
    Public Property RiskScore() As Short
        Get
            Return mvarRiskScore
        End Get
        Set(ByVal value As Short)
            mvarRiskScore = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mvarSeniorCitizen, the same field FillProperties fills from the
    ''' IsSeniorCitizen column. After a load this property therefore returns the IsSeniorCitizen
    ''' value, not the SeniorCitizen column's value.
    ''' </summary>
    Public Property SeniorCitizen() As Short
        Get
            Return mvarSeniorCitizen
        End Get
        Set(ByVal value As Short)
            mvarSeniorCitizen = value
        End Set
    End Property
    Public Property Sex As String
    Public Property ShareCapitalPattern As Short
    Public Property ShortName As String
    Public Property Staff As Short
    Public Property StatementFrq As Short
    Public Property StatementInd As Short
    ''' <summary>
    ''' Loaded from the Supervisor column. Pass writes pSupervisor into the row, not into this
    ''' property, so the property keeps the loaded value after Pass.
    ''' </summary>
    Public Property Supervisor As Integer
    Public Property TDS As Short
    Public Property TDSGroup As Short
    Public Property TDSReason As String
    Public Property TeleBankingAllowed As Short
    Public Property TeleBankingPassword As String
    Public Property TITLE As String
    Public Property TotalValueOfShares As Decimal
    Public Property TransEmailID() As String
        Get
            Return mvarTransEmailID
        End Get
        Set(ByVal value As String)
            mvarTransEmailID = value
        End Set
    End Property
    Public Property TurnOver As Decimal
    Public Property TurnOverCurrency As String
    Public Property TurnOverFreq As Short
    Public Property VIP As Short
    ''' <summary>
    ''' Shares mvarVisaExpiryDate with FillProperties, so after GetRecord it holds the stored date
    ''' or DBNull.Value.
    ''' </summary>
    Public Property VisaExpiryDate() As Object
        Get
            Return mvarVisaExpiryDate
        End Get
        Set(ByVal value As Object)
            mvarVisaExpiryDate = value
        End Set
    End Property
    Public Property VisaIsuueDate() As Object
        Get
            Return mvarVisaIsuueDate
        End Get
        Set(ByVal value As Object)
            mvarVisaIsuueDate = value
        End Set
    End Property
    Public Property WAPAllowed As Short
    Public Property WAPPassword As String
#End Region

#Region "Record functions"
    ''' <summary>
    ''' Loads customer pCustNo into the properties. False when no row is found.
    ''' </summary>
    Public Function GetRecord(ByVal pCustNo As Integer) As Boolean
        ' A new data object is used for each call, and the Finally block drops the local reference
        ' on both the success and the failure path.
        Dim objData As New CBSData.dCustomer
        Try
            ' The table replaces rsMain even when it has no rows. A failed lookup leaves rsMain
            ' empty while the properties still hold the previous customer's values, because
            ' FillProperties is not called.
            rsMain = objData.GetRecord(pCustNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' When there is no row this is never assigned, so the function returns its
                ' default, False.
                GetRecord = True
            End If
        Catch ex As Exception
            ' Any failure, including a missing column or a failed conversion inside
            ' FillProperties, goes to LANVOVEXError with "GetRecord" and gModuleName, and the
            ' result is thrown. Properties set before the failing line stay changed.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the properties back to the customer row loaded by GetRecord (Insert adds the row
    ''' when none is loaded) and saves it through the data layer.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        ' A fresh data object is used for each save, and the local reference is released in the
        ' Finally block.
        Dim objData As New CBSData.dCustomer
        Try
            ' The table is loaded by Code only when none is held. After GetRecord the loaded table
            ' is reused, so the row saved is the one GetRecord read, whatever Code holds now.
            If rsMain Is Nothing Then rsMain = objData.GetRecord(Code)
            ' Insert on an empty table adds exactly one new row. Insert with a row already loaded
            ' writes over that row instead of adding another. Update on an empty table adds
            ' nothing.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert AndAlso rsMain.Rows.Count = 0 Then rsMain.Rows.Add(rsMain.NewRow())
            ' Runs after the row decision, so on a fresh Insert the new row already exists when
            ' the property values are written into rsMain.
            FillRs()
            ' The Boolean result is whatever the data layer's InsertUpdateRecord returns for the
            ' whole table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A customer number is valid when the customer exists; the message goes to ErrorStr.
    ''' </summary>
    Public Function IsValidCustomer(ByVal pCustNo As Integer, ByVal pOption As Integer, ByVal pReserved As Object, ByVal pFlag1 As Boolean, ByVal pFlag2 As Boolean) As Boolean
        Try
            ' Validity is just GetRecord's result. A successful check therefore also loads this
            ' customer into rsMain and every property as a side effect.
            IsValidCustomer = GetRecord(pCustNo)
            ' Example: customer 1234 is not found, so ErrorStr goes from "" to "Invalid Customer
            ' Number : 1234|". A later failure for 99 makes it "Invalid Customer Number :
            ' 1234|Invalid Customer Number : 99|".
            If Not IsValidCustomer Then ErrorStr = ErrorStr & "Invalid Customer Number : " & pCustNo & "|"
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises customer pCustNo: Authorised 0 (authorised, as dCustomer.IsCustomerAuthorised and the
    ''' data layer's queries read it) and Supervisor are written to its row. False when the customer is not found.
    ''' </summary>
    Public Function Pass(ByVal pCustNo As Integer, ByVal AuthOption As AuthoIDEnum, ByVal pSupervisor As Integer, ByVal pAuthoNode As Integer, ByVal pDate As Object) As Boolean
        Try
            ' GetRecord reloads rsMain and the properties first, so property edits made before
            ' calling Pass are discarded. When the customer is not found nothing is written and
            ' the function returns False.
            If GetRecord(pCustNo) Then
                ' Only these two columns differ from the stored row. The row is edited in place,
                ' and FillRs is not called, so no property values are copied in.
                rsMain.Rows(0).Item("Authorised") = 0
                rsMain.Rows(0).Item("Supervisor") = pSupervisor
                ' A new dCustomer instance saves the edited table, and its result becomes the
                ' return value. FillProperties is not run again, so Authorised and Supervisor on
                ' this object still show their loaded values.
                Pass = New CBSData.dCustomer().InsertUpdateRecord(rsMain)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pMarkInd 1 marks the customer insolvent with the InsolventDate set before the call;
    ''' 2 clears the mark and the date.
    ''' </summary>
    Public Function MarkUnMarkInsolvent(ByVal pCustNo As Integer, ByVal pMarkInd As Short) As Boolean
        ' The caller's InsolventDate is captured before GetRecord, because FillProperties replaces
        ' InsolventDate with the stored value or DBNull.Value during the load. Without this copy
        ' the mark would save the old date.
        Dim vDate As Object = InsolventDate
        Try
            If Not GetRecord(pCustNo) Then Return False
            ' Any value other than 1 takes the clearing branch, not only 2. For example, 0 or 3
            ' also sets InSolvent to 0 and the date to DBNull.Value.
            If pMarkInd = 1 Then
                InSolvent = 1
                ' Restores the date captured before the load. If the caller set no date, this is
                ' whatever InsolventDate held before the call.
                InsolventDate = vDate
            Else
                InSolvent = 0
                InsolventDate = DBNull.Value
            End If
            ' Update mode reuses the rsMain that GetRecord just filled, so the freshly loaded
            ' properties, plus the two changed ones, are written back to this customer's row.
            MarkUnMarkInsolvent = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkUnMarkInsolvent", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pMarkInd 1 marks the customer dead with the DeathDate set before the call; 2 clears the
    ''' mark and the date.
    ''' </summary>
    Public Function MarkUnMarkDeath(ByVal pCustNo As Integer, ByVal pMarkInd As Short) As Boolean
        ' Captured for the same reason as in MarkUnMarkInsolvent: the GetRecord below would
        ' replace DeathDate with the stored value.
        Dim vDate As Object = DeathDate
        Try
            If Not GetRecord(pCustNo) Then Return False
            ' Example: pMarkInd 1 with DeathDate set beforehand stores Death 1 and that date.
            ' pMarkInd 2, 0 or any other value stores Death 0 and a null DeathDate.
            If pMarkInd = 1 Then
                Death = 1
                DeathDate = vDate
            Else
                Death = 0
                DeathDate = DBNull.Value
            End If
            ' Saves through the rsMain loaded above, so the other columns keep the values just
            ' read.
            MarkUnMarkDeath = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkUnMarkDeath", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Stores pIsBlackListed (EnumClass.IsBlackListed) as the customer's black-list mark.
    ''' </summary>
    Public Function MarkBlackListed(ByVal pCustNo As Integer, ByVal pIsBlackListed As Short) As Boolean
        Try
            If Not GetRecord(pCustNo) Then Return False
            ' Assigned after GetRecord, because the load sets this field from the IsBlackListed
            ' column and an earlier assignment would be overwritten. The value is stored exactly
            ' as passed, with no check against EnumClass.IsBlackListed.
            mvarIsBlackList = pIsBlackListed
            MarkBlackListed = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkBlackListed", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up by account number, not customer number. The customer number and base type come back
    ''' through the ByRef arguments. Neither rsMain nor any property is touched, and unlike the
    ''' other methods here, any exception passes through without LANVOVEXError.
    ''' </summary>
    Public Function GetCustNoAndBaseType(ByVal pAcNo As Int64, ByRef pCustNo As Int64, ByRef pCustBaseType As Short) As Boolean
        Return New CBSData.dCustomer().GetCustNoAndBaseType(pAcNo, pCustNo, pCustBaseType)
    End Function

    ''' <summary>
    ''' Only the loaded table is dropped, and the properties keep their values. A later
    ''' InsertUpdateRecord therefore reloads the row by Code before writing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        rsMain = Nothing
    End Sub
#End Region


#Region "Custome Functions"
    ''' <summary>
    ''' Loads the customer from the first row of rsMain only, and any further rows are ignored.
    ''' With no rows nothing is assigned, and every field keeps whatever value it held before
    ''' the call.
    ''' </summary>
    Private Sub FillProperties()
        If rsMain.Rows.Count > 0 Then
            ' Every read below indexes Rows(0) directly, and the count test above reads
            ' rsMain.Rows. rsMain must therefore be set, normally by GetRecord, before this runs,
            ' or the test throws a NullReferenceException.
            With rsMain
                ' IIf is a function, so both branches run before the null test. .Item("Code")
                ' is read even when it is null, and a column missing from the result set
                ' throws here instead of falling back to 0. Every column named in this block
                ' must be in the query that fills rsMain.
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                ' IIf returns Object, so each value is converted to the target's type on
                ' assignment. A stored value that will not convert throws at its line. Fields
                ' above that line are then already set, and fields below it keep their earlier
                ' values.
                CustomerBaseType = IIf(IsDBNull(.Rows(0).Item("BaseType")), 0, .Rows(0).Item("BaseType"))
                CustomerType = IIf(IsDBNull(.Rows(0).Item("CustomerType")), 0, .Rows(0).Item("CustomerType"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' Text columns fall back to "". After a load, a stored empty string and a null
                ' cannot be told apart, and saving back writes "" where the column was null.
                TITLE = IIf(IsDBNull(.Rows(0).Item("Title")), "", .Rows(0).Item("Title"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                ShortName = IIf(IsDBNull(.Rows(0).Item("ShortName")), "", .Rows(0).Item("ShortName"))
                ' A null date stays DBNull.Value instead of a default date, so the target must
                ' accept DBNull, and callers have to check for it before using the value as a
                ' Date.
                BirthDate = IIf(IsDBNull(.Rows(0).Item("BirthDate")), DBNull.Value, .Rows(0).Item("BirthDate"))
                AnniversaryDate = IIf(IsDBNull(.Rows(0).Item("AnniversaryDate")), DBNull.Value, .Rows(0).Item("AnniversaryDate"))
                Sex = IIf(IsDBNull(.Rows(0).Item("Sex")), "", .Rows(0).Item("Sex"))
                ResAddress1 = IIf(IsDBNull(.Rows(0).Item("ResAddress1")), "", .Rows(0).Item("ResAddress1"))
                ResAddress2 = IIf(IsDBNull(.Rows(0).Item("ResAddress2")), "", .Rows(0).Item("ResAddress2"))
                ResAddress3 = IIf(IsDBNull(.Rows(0).Item("ResAddress3")), "", .Rows(0).Item("ResAddress3"))
                ResCity = IIf(IsDBNull(.Rows(0).Item("ResCity")), "", .Rows(0).Item("ResCity"))
                ResPin = IIf(IsDBNull(.Rows(0).Item("ResPin")), "", .Rows(0).Item("ResPin"))
                ResPhone1 = IIf(IsDBNull(.Rows(0).Item("ResPhone1")), "", .Rows(0).Item("ResPhone1"))
                ResPhone2 = IIf(IsDBNull(.Rows(0).Item("ResPhone2")), "", .Rows(0).Item("ResPhone2"))
                ResFax = IIf(IsDBNull(.Rows(0).Item("ResFax")), "", .Rows(0).Item("ResFax"))
                Office = IIf(IsDBNull(.Rows(0).Item("Office")), "", .Rows(0).Item("Office"))
                Designation = IIf(IsDBNull(.Rows(0).Item("Designation")), "", .Rows(0).Item("Designation"))
                OfficeAddress1 = IIf(IsDBNull(.Rows(0).Item("OfficeAddress1")), "", .Rows(0).Item("OfficeAddress1"))
                OfficeAddress2 = IIf(IsDBNull(.Rows(0).Item("OfficeAddress2")), "", .Rows(0).Item("OfficeAddress2"))
                OfficeAddress3 = IIf(IsDBNull(.Rows(0).Item("OfficeAddress3")), "", .Rows(0).Item("OfficeAddress3"))
                OffCity = IIf(IsDBNull(.Rows(0).Item("OffCity")), "", .Rows(0).Item("OffCity"))
                OffPin = IIf(IsDBNull(.Rows(0).Item("OffPin")), "", .Rows(0).Item("OffPin"))
                OffPhone1 = IIf(IsDBNull(.Rows(0).Item("OffPhone1")), "", .Rows(0).Item("OffPhone1"))
                OffPhone2 = IIf(IsDBNull(.Rows(0).Item("OffPhone2")), "", .Rows(0).Item("OffPhone2"))
                OffFax = IIf(IsDBNull(.Rows(0).Item("OffFax")), "", .Rows(0).Item("OffFax"))
                EmailID = IIf(IsDBNull(.Rows(0).Item("EmailID")), "", .Rows(0).Item("EmailID"))
                Web = IIf(IsDBNull(.Rows(0).Item("Web")), "", .Rows(0).Item("Web"))
                CellPhone = IIf(IsDBNull(.Rows(0).Item("CellPhone")), "", .Rows(0).Item("CellPhone"))
                Membertype = IIf(IsDBNull(.Rows(0).Item("Membertype")), "", .Rows(0).Item("Membertype"))
                GroupNo = IIf(IsDBNull(.Rows(0).Item("GroupNo")), 0, .Rows(0).Item("GroupNo"))
                PAN = IIf(IsDBNull(.Rows(0).Item("PAN")), "", .Rows(0).Item("PAN"))
                BSRCode = IIf(IsDBNull(.Rows(0).Item("BSRCode")), "", .Rows(0).Item("BSRCode"))
                ' A null Limit becomes 0, so after loading a stored zero and a missing value
                ' cannot be told apart. The same holds for every numeric and flag field in
                ' this block.
                Limit = IIf(IsDBNull(.Rows(0).Item("Limit")), 0, .Rows(0).Item("Limit"))
                Category = IIf(IsDBNull(.Rows(0).Item("Category")), 0, .Rows(0).Item("Category"))
                Country = IIf(IsDBNull(.Rows(0).Item("Country")), 0, .Rows(0).Item("Country"))
                Constitution = IIf(IsDBNull(.Rows(0).Item("Constitution")), 0, .Rows(0).Item("Constitution"))
                ' Goes through the NRI property into mvarNRI. NRIType is loaded separately further
                ' down from the column spelled NRITYPE.
                NRI = IIf(IsDBNull(.Rows(0).Item("NRI")), 0, .Rows(0).Item("NRI"))
                Classification = IIf(IsDBNull(.Rows(0).Item("Classification")), 0, .Rows(0).Item("Classification"))
                Occupation = IIf(IsDBNull(.Rows(0).Item("Occupation")), 0, .Rows(0).Item("Occupation"))
                lifestyle = IIf(IsDBNull(.Rows(0).Item("lifestyle")), 0, .Rows(0).Item("lifestyle"))
                Location = IIf(IsDBNull(.Rows(0).Item("Location")), 0, .Rows(0).Item("Location"))
                Minor = IIf(IsDBNull(.Rows(0).Item("Minor")), 0, .Rows(0).Item("Minor"))
                Staff = IIf(IsDBNull(.Rows(0).Item("Staff")), 0, .Rows(0).Item("Staff"))
                ITCode = IIf(IsDBNull(.Rows(0).Item("ITCode")), 0, .Rows(0).Item("ITCode"))
                Joint = IIf(IsDBNull(.Rows(0).Item("Joint")), 0, .Rows(0).Item("Joint"))
                PassportNumber = IIf(IsDBNull(.Rows(0).Item("PassportNumber")), "", .Rows(0).Item("PassportNumber"))
                PassportIssueDate = IIf(IsDBNull(.Rows(0).Item("PassportIssueDate")), DBNull.Value, .Rows(0).Item("PassportIssueDate"))
                PassportExpiryDate = IIf(IsDBNull(.Rows(0).Item("PassportExpiryDate")), DBNull.Value, .Rows(0).Item("PassportExpiryDate"))
                PassportIssuePlace = IIf(IsDBNull(.Rows(0).Item("PassportIssuePlace")), "", .Rows(0).Item("PassportIssuePlace"))
                ContactPerson = IIf(IsDBNull(.Rows(0).Item("ContactPerson")), "", .Rows(0).Item("ContactPerson"))
                ContactAddress1 = IIf(IsDBNull(.Rows(0).Item("ContactAddress1")), "", .Rows(0).Item("ContactAddress1"))
                ContactAddress2 = IIf(IsDBNull(.Rows(0).Item("ContactAddress2")), "", .Rows(0).Item("ContactAddress2"))
                ContactAddress3 = IIf(IsDBNull(.Rows(0).Item("ContactAddress3")), "", .Rows(0).Item("ContactAddress3"))
                ContactCity = IIf(IsDBNull(.Rows(0).Item("ContactCity")), "", .Rows(0).Item("ContactCity"))
                ContactPin = IIf(IsDBNull(.Rows(0).Item("ContactPin")), "", .Rows(0).Item("ContactPin"))
                ContactPhoneNo = IIf(IsDBNull(.Rows(0).Item("ContactPhoneNo")), "", .Rows(0).Item("ContactPhoneNo"))
                VIP = IIf(IsDBNull(.Rows(0).Item("VIP")), 0, .Rows(0).Item("VIP"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                EnqTerminalAllowed = IIf(IsDBNull(.Rows(0).Item("EnqTerminalAllowed")), 0, .Rows(0).Item("EnqTerminalAllowed"))
                EnqTerminalPassword = IIf(IsDBNull(.Rows(0).Item("EnqTerminalPassword")), "", .Rows(0).Item("EnqTerminalPassword"))
                TeleBankingAllowed = IIf(IsDBNull(.Rows(0).Item("TeleBankingAllowed")), 0, .Rows(0).Item("TeleBankingAllowed"))
                TeleBankingPassword = IIf(IsDBNull(.Rows(0).Item("TeleBankingPassword")), "", .Rows(0).Item("TeleBankingPassword"))
                EBankAllowed = IIf(IsDBNull(.Rows(0).Item("EBankAllowed")), 0, .Rows(0).Item("EBankAllowed"))
                EBankPassword = IIf(IsDBNull(.Rows(0).Item("EBankPassword")), "", .Rows(0).Item("EBankPassword"))
                ATMAllowed = IIf(IsDBNull(.Rows(0).Item("ATMAllowed")), 0, .Rows(0).Item("ATMAllowed"))
                ATMPassword = IIf(IsDBNull(.Rows(0).Item("ATMPassword")), "", .Rows(0).Item("ATMPassword"))
                WAPAllowed = IIf(IsDBNull(.Rows(0).Item("WAPAllowed")), 0, .Rows(0).Item("WAPAllowed"))
                WAPPassword = IIf(IsDBNull(.Rows(0).Item("WAPPassword")), "", .Rows(0).Item("WAPPassword"))
                EmailAllowed = IIf(IsDBNull(.Rows(0).Item("EmailAllowed")), 0, .Rows(0).Item("EmailAllowed"))
                RATAllowed = IIf(IsDBNull(.Rows(0).Item("RATAllowed")), 0, .Rows(0).Item("RATAllowed"))
                RATPassword = IIf(IsDBNull(.Rows(0).Item("RATPassword")), "", .Rows(0).Item("RATPassword"))
                CreditCardAllowed = IIf(IsDBNull(.Rows(0).Item("CreditCardAllowed")), 0, .Rows(0).Item("CreditCardAllowed"))
                CreditCardType = IIf(IsDBNull(.Rows(0).Item("CreditCardType")), 0, .Rows(0).Item("CreditCardType"))
                CreditCardIssueBy = IIf(IsDBNull(.Rows(0).Item("CreditCardIssueBy")), "", .Rows(0).Item("CreditCardIssueBy"))
                CreditCardExpiryDate = IIf(IsDBNull(.Rows(0).Item("CreditCardExpiryDate")), DBNull.Value, .Rows(0).Item("CreditCardExpiryDate"))
                TDSGroup = IIf(IsDBNull(.Rows(0).Item("TDSGroup")), 0, .Rows(0).Item("TDSGroup"))
                ModifyDate = IIf(IsDBNull(.Rows(0).Item("ModifyDate")), DBNull.Value, .Rows(0).Item("ModifyDate"))
                ' The column is "Operator", while the property is OperatorID.
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                ' Holds the value as stored. After Pass it reflects the new 0 only once GetRecord
                ' runs again.
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                IntGracePrd = IIf(IsDBNull(.Rows(0).Item("IntGracePrd")), 0, .Rows(0).Item("IntGracePrd"))
                EmpID = IIf(IsDBNull(.Rows(0).Item("EmpID")), "", .Rows(0).Item("EmpID"))
                RegistrationNo = IIf(IsDBNull(.Rows(0).Item("RegistrationNo")), "", .Rows(0).Item("RegistrationNo"))
                ' Null handling for this date rests on GetDateForDB rather than the IIf test
                ' used for most other dates, so a null here need not come out as DBNull.Value.
                RegistrationDate = GetDateForDB(.Rows(0).Item("RegistrationDate"))
                CreditGrade = IIf(IsDBNull(.Rows(0).Item("CreditGrade")), 0, .Rows(0).Item("CreditGrade"))
                CapAdqCode = IIf(IsDBNull(.Rows(0).Item("CapAdqCode")), 0, .Rows(0).Item("CapAdqCode"))
                GuardianCustNo = IIf(IsDBNull(.Rows(0).Item("GuardianCustNo")), 0, .Rows(0).Item("GuardianCustNo"))
                GuardianName = IIf(IsDBNull(.Rows(0).Item("GuardianName")), "", .Rows(0).Item("GuardianName"))
                IsMember = IIf(IsDBNull(.Rows(0).Item("IsMember")), 0, .Rows(0).Item("IsMember"))
                IsMemberNominal = IIf(IsDBNull(.Rows(0).Item("IsMemberNominal")), 0, .Rows(0).Item("IsMemberNominal"))
                MemberNo = IIf(IsDBNull(.Rows(0).Item("MemberNo")), "", .Rows(0).Item("MemberNo"))
                NoofShares = IIf(IsDBNull(.Rows(0).Item("NoofShares")), 0, .Rows(0).Item("NoofShares"))
                ' These are the columns MarkUnMarkDeath changes. Because the load sets DeathDate
                ' here, that method copies the caller's date before calling GetRecord.
                Death = IIf(IsDBNull(.Rows(0).Item("Death")), 0, .Rows(0).Item("Death"))
                DeathDate = IIf(IsDBNull(.Rows(0).Item("DeathDate")), DBNull.Value, .Rows(0).Item("DeathDate"))
                DeathCertRcd = IIf(IsDBNull(.Rows(0).Item("DeathCertRcd")), 0, .Rows(0).Item("DeathCertRcd"))
                DeathRemarks = IIf(IsDBNull(.Rows(0).Item("DeathRemarks")), "", .Rows(0).Item("DeathRemarks"))
                DeathInstrOpr = IIf(IsDBNull(.Rows(0).Item("DeathInstrOpr")), 0, .Rows(0).Item("DeathInstrOpr"))
                ' The column "Insolvent" feeds the property InSolvent.
                InSolvent = IIf(IsDBNull(.Rows(0).Item("Insolvent")), 0, .Rows(0).Item("Insolvent"))
                InsolventDate = IIf(IsDBNull(.Rows(0).Item("InsolventDate")), DBNull.Value, .Rows(0).Item("InsolventDate"))
                InsolventInstrOpr = IIf(IsDBNull(.Rows(0).Item("InsolventInstrOpr")), 0, .Rows(0).Item("InsolventInstrOpr"))
                IsNPA = IIf(IsDBNull(.Rows(0).Item("IsNPA")), 0, .Rows(0).Item("IsNPA"))
                NpaDate = IIf(IsDBNull(.Rows(0).Item("NPADate")), DBNull.Value, .Rows(0).Item("NPADate"))
                NPARevDate = IIf(IsDBNull(.Rows(0).Item("NPARevDate")), DBNull.Value, .Rows(0).Item("NPARevDate"))
                LicenceNo = IIf(IsDBNull(.Rows(0).Item("LicenceNo")), "", .Rows(0).Item("LicenceNo"))
                IdentityNo = IIf(IsDBNull(.Rows(0).Item("IdentityNo")), "", .Rows(0).Item("IdentityNo"))
                TDS = IIf(IsDBNull(.Rows(0).Item("TDS")), 0, .Rows(0).Item("TDS"))
                TDSReason = IIf(IsDBNull(.Rows(0).Item("TDSReason")), "", .Rows(0).Item("TDSReason"))
                StatementInd = IIf(IsDBNull(.Rows(0).Item("StatementInd")), 0, .Rows(0).Item("StatementInd"))
                StatementFrq = IIf(IsDBNull(.Rows(0).Item("StatementFrq")), 0, .Rows(0).Item("StatementFrq"))
                CorrEmail = IIf(IsDBNull(.Rows(0).Item("CorrEmail")), "", .Rows(0).Item("CorrEmail"))
                AuthorityToOperate = IIf(IsDBNull(.Rows(0).Item("AuthorityToOperate")), 0, .Rows(0).Item("AuthorityToOperate"))
                ReqdCapital = IIf(IsDBNull(.Rows(0).Item("ReqdCapital")), 0, .Rows(0).Item("ReqdCapital"))
                TotalValueOfShares = IIf(IsDBNull(.Rows(0).Item("TotalValueOfShares")), 0, .Rows(0).Item("TotalValueOfShares"))
                ShareCapitalPattern = IIf(IsDBNull(.Rows(0).Item("ShareCapitalPattern")), 0, .Rows(0).Item("ShareCapitalPattern"))
                FundedCapital = IIf(IsDBNull(.Rows(0).Item("FundedCapital")), 0, .Rows(0).Item("FundedCapital"))
                NonFundedCapital = IIf(IsDBNull(.Rows(0).Item("NonFundedCapital")), 0, .Rows(0).Item("NonFundedCapital"))
                OpenDate = GetDateForDB(.Rows(0).Item("OpenDate"))
                CustomerRemarks = IIf(IsDBNull(.Rows(0).Item("CustomerRemarks")), "", .Rows(0).Item("CustomerRemarks"))
                CorrectionOpr = IIf(IsDBNull(.Rows(0).Item("CorrectionOpr")), 0, .Rows(0).Item("CorrectionOpr"))
                CorrectionSpr = IIf(IsDBNull(.Rows(0).Item("CorrectionSpr")), 0, .Rows(0).Item("CorrectionSpr"))
                Religion = IIf(IsDBNull(.Rows(0).Item("Religion")), 0, .Rows(0).Item("Religion"))
                Caste = IIf(IsDBNull(.Rows(0).Item("Caste")), 0, .Rows(0).Item("Caste"))
                ResCityCode = IIf(IsDBNull(.Rows(0).Item("ResCityCode")), 0, .Rows(0).Item("ResCityCode"))
                CorrCityCode = IIf(IsDBNull(.Rows(0).Item("CorrCityCode")), 0, .Rows(0).Item("CorrCityCode"))
                ' Goes through the SeniorCitizen property into mvarSeniorCitizen. The
                ' IsSeniorCitizen read further down writes the same field, so the value set here
                ' does not survive the load.
                SeniorCitizen = IIf(IsDBNull(.Rows(0).Item("SeniorCitizen")), 0, .Rows(0).Item("SeniorCitizen"))
                ' From here most values go straight into mvar fields instead of through
                ' properties, so any logic in matching property setters does not run during
                ' the load.
                mvarExRBICode = IIf(IsDBNull(.Rows(0).Item("ExRBICode")), "", .Rows(0).Item("ExRBICode"))
                mvarImRBICode = IIf(IsDBNull(.Rows(0).Item("ImRBICode")), "", .Rows(0).Item("ImRBICode"))
                mvarExpImpCode = IIf(IsDBNull(.Rows(0).Item("ExpImpCode")), "", .Rows(0).Item("ExpImpCode"))
                mvarPrefIBUserID = IIf(IsDBNull(.Rows(0).Item("PrefIBUserID")), "", .Rows(0).Item("PrefIBUserID"))
                mvarHighNetWrt = IIf(IsDBNull(.Rows(0).Item("HighNetWrt")), 0, .Rows(0).Item("HighNetWrt"))
                mvarProvider1 = IIf(IsDBNull(.Rows(0).Item("CellProvider1")), 0, .Rows(0).Item("CellProvider1"))
                mvarProvider2 = IIf(IsDBNull(.Rows(0).Item("CellProvider2")), 0, .Rows(0).Item("CellProvider2"))
                ' The cell numbers default to 0, while CellPhone defaults to empty text. They
                ' come from separate columns and are not kept in step here.
                mvarCellNo1 = IIf(IsDBNull(.Rows(0).Item("CellNo1")), 0, .Rows(0).Item("CellNo1"))
                mvarCellNo2 = IIf(IsDBNull(.Rows(0).Item("CellNo2")), 0, .Rows(0).Item("CellNo2"))
                mvarTransEmailID = IIf(IsDBNull(.Rows(0).Item("TransEmailID")), "", .Rows(0).Item("TransEmailID"))
                mvarTerm = IIf(IsDBNull(.Rows(0).Item("Term")), 0, .Rows(0).Item("Term"))
                ' The column names custnametype and IsBlackListed differ from their fields
                ' mvarCustomerNameType and mvarIsBlackList. Searching by field name will not
                ' find the columns.
                mvarCustomerNameType = IIf(IsDBNull(.Rows(0).Item("custnametype")), 0, .Rows(0).Item("custnametype"))
                mvarIsBlackList = IIf(IsDBNull(.Rows(0).Item("IsBlackListed")), 0, .Rows(0).Item("IsBlackListed"))
                mvarMarital = IIf(IsDBNull(.Rows(0).Item("Marital")), 0, .Rows(0).Item("Marital"))
                mvarRelationMinor = IIf(IsDBNull(.Rows(0).Item("RelationMinor")), 0, .Rows(0).Item("RelationMinor"))
                ' A Decimal target keeps fractional amounts as stored. A fractional value loaded
                ' into one of the Short or Integer targets around it is rounded by the conversion
                ' instead.
                mvarAnnualIncome = IIf(IsDBNull(.Rows(0).Item("AnnualIncome")), 0, .Rows(0).Item("AnnualIncome"))
                mvarElectroCard = IIf(IsDBNull(.Rows(0).Item("ElectroCard")), "", .Rows(0).Item("ElectroCard"))
                mvarCitizenId = IIf(IsDBNull(.Rows(0).Item("CitizenId")), "", .Rows(0).Item("CitizenId"))
                mvarFirmBranch = IIf(IsDBNull(.Rows(0).Item("FirmBranch")), "", .Rows(0).Item("FirmBranch"))
                mvarPlaceIncorporated = IIf(IsDBNull(.Rows(0).Item("PlaceIncorporated")), "", .Rows(0).Item("PlaceIncorporated"))
                mvarPlaceRegistration = IIf(IsDBNull(.Rows(0).Item("PlaceRegistration")), "", .Rows(0).Item("PlaceRegistration"))
                mvarMemorandumArticles = IIf(IsDBNull(.Rows(0).Item("MemorandumArticles")), 0, .Rows(0).Item("MemorandumArticles"))
                mvarSTaxRegistration = IIf(IsDBNull(.Rows(0).Item("STaxRegistration")), "", .Rows(0).Item("STaxRegistration"))
                mvarExciseTaxRegistration = IIf(IsDBNull(.Rows(0).Item("ExciseTaxRegistration")), "", .Rows(0).Item("ExciseTaxRegistration"))
                mvarDateOfRegistration = GetDateForDB(.Rows(0).Item("DateOfRegistration"))
                mvarManageBy = IIf(IsDBNull(.Rows(0).Item("ManageBy")), 0, .Rows(0).Item("ManageBy"))
                ' Reads IsSeniorCitizen into mvarSeniorCitizen. This is a different column
                ' from SeniorCitizen, which was read into the SeniorCitizen property above,
                ' and the two are loaded independently.
                mvarSeniorCitizen = IIf(IsDBNull(.Rows(0).Item("IsSeniorCitizen")), 0, .Rows(0).Item("IsSeniorCitizen"))
                ' Goes through GetDateFromDB, not GetDateForDB as used for RegistrationDate,
                ' OpenDate and DateOfRegistration. What a null becomes depends on that helper.
                mvarSeniorCitizenMarkDate = GetDateFromDB(.Rows(0).Item("SeniorCitizenMarkDate"))
                mvarFatherName = IIf(IsDBNull(.Rows(0).Item("FatherName")), "", .Rows(0).Item("FatherName"))
                mvarGrandFather = IIf(IsDBNull(.Rows(0).Item("GrandFather")), "", .Rows(0).Item("GrandFather"))
                mvarMotherMaidenName = IIf(IsDBNull(.Rows(0).Item("MotherMaidenName")), "", .Rows(0).Item("MotherMaidenName"))
                mvarCAMSCustNo = IIf(IsDBNull(.Rows(0).Item("CAMSCustNo")), 0, .Rows(0).Item("CAMSCustNo"))
                mvarMajharaCode = IIf(IsDBNull(.Rows(0).Item("MajharaCode")), 0, .Rows(0).Item("MajharaCode"))
                mVarSBTaxRatePattern = IIf(IsDBNull(.Rows(0).Item("SBTaxRatePattern")), 0, .Rows(0).Item("SBTaxRatePattern"))
                NPACode = IIf(IsDBNull(.Rows(0).Item("NPACode")), 0, .Rows(0).Item("NPACode"))
                ' The null test uses "COPMode" and the read uses "COPMOde". DataRow column
                ' lookup ignores case when only one column matches, so both reach the same
                ' column.
                mvarCOPMode = IIf(IsDBNull(.Rows(0).Item("COPMode")), 0, .Rows(0).Item("COPMOde"))
                mvarSector = IIf(IsDBNull(.Rows(0).Item("Sector")), 0, .Rows(0).Item("Sector"))
                mvarCustStatus = IIf(IsDBNull(.Rows(0).Item("CustStatus")), 0, .Rows(0).Item("CustStatus"))
                mvarLegalStatus = IIf(IsDBNull(.Rows(0).Item("LegalStatus")), 0, .Rows(0).Item("LegalStatus"))
                mvarPurpose = IIf(IsDBNull(.Rows(0).Item("Purpose")), 0, .Rows(0).Item("Purpose"))
                mvarChealth = IIf(IsDBNull(.Rows(0).Item("CHealth")), 0, .Rows(0).Item("CHealth"))
                mvarNature = IIf(IsDBNull(.Rows(0).Item("Nature")), 0, .Rows(0).Item("Nature"))
                mvarPeriod = IIf(IsDBNull(.Rows(0).Item("Period")), 0, .Rows(0).Item("Period"))
                ' As with COPMode, "ChmName" and "CHMName" resolve to one column through
                ' case-insensitive lookup.
                mvarChairmanName = IIf(IsDBNull(.Rows(0).Item("ChmName")), "", .Rows(0).Item("CHMName"))
                mvarChairmanAdd1 = IIf(IsDBNull(.Rows(0).Item("ChmAdd1")), "", .Rows(0).Item("ChmAdd1"))
                mvarChairmanAdd2 = IIf(IsDBNull(.Rows(0).Item("ChmAdd2")), "", .Rows(0).Item("ChmAdd2"))
                mvarChairmanAdd3 = IIf(IsDBNull(.Rows(0).Item("ChmAdd3")), "", .Rows(0).Item("ChmAdd3"))
                mvarChairmanCity = IIf(IsDBNull(.Rows(0).Item("ChmCity")), "", .Rows(0).Item("ChmCity"))
                ' The officer pin codes default to 0, unlike ResPin, OffPin and ContactPin,
                ' which default to empty text.
                mvarChairmanPin = IIf(IsDBNull(.Rows(0).Item("ChmPin")), 0, .Rows(0).Item("ChmPin"))
                mvarChairmanFromDate = IIf(IsDBNull(.Rows(0).Item("ChmFromDate")), DBNull.Value, .Rows(0).Item("ChmFromDate"))
                mvarChairmanToDate = IIf(IsDBNull(.Rows(0).Item("ChmToDate")), DBNull.Value, .Rows(0).Item("ChmToDate"))
                ' Secretary columns use a lower-case sec prefix and chairman columns use Chm.
                ' DataRow lookup is case-insensitive when only one column matches, so the query
                ' may return either case.
                mvarSecretaryName = IIf(IsDBNull(.Rows(0).Item("secName")), "", .Rows(0).Item("secName"))
                mvarSecretaryAdd1 = IIf(IsDBNull(.Rows(0).Item("secAdd1")), "", .Rows(0).Item("secAdd1"))
                mvarSecretaryAdd2 = IIf(IsDBNull(.Rows(0).Item("secAdd2")), "", .Rows(0).Item("secAdd2"))
                mvarSecretaryAdd3 = IIf(IsDBNull(.Rows(0).Item("secAdd3")), "", .Rows(0).Item("secAdd3"))
                mvarSecretaryCity = IIf(IsDBNull(.Rows(0).Item("secCity")), "", .Rows(0).Item("secCity"))
                mvarSecretaryPin = IIf(IsDBNull(.Rows(0).Item("secPin")), 0, .Rows(0).Item("secPin"))
                mvarSecretaryFromDate = IIf(IsDBNull(.Rows(0).Item("secFromDate")), DBNull.Value, .Rows(0).Item("secFromDate"))
                mvarSecretaryToDate = IIf(IsDBNull(.Rows(0).Item("secToDate")), DBNull.Value, .Rows(0).Item("secToDate"))
                mvarVisaNo = IIf(IsDBNull(.Rows(0).Item("VisaNo")), "", .Rows(0).Item("VisaNo"))
                mvarVisaCountry = IIf(IsDBNull(.Rows(0).Item("VisaCountry")), "", .Rows(0).Item("VisaCountry"))
                ' The column is looked up as "VisaIsuueDate", spelled exactly as it stands
                ' here. Renaming it on either the query side or this side alone makes this
                ' line throw.
                mvarVisaIsuueDate = IIf(IsDBNull(.Rows(0).Item("VisaIsuueDate")), DBNull.Value, .Rows(0).Item("VisaIsuueDate"))
                mvarVisaExpiryDate = IIf(IsDBNull(.Rows(0).Item("VisaExpiryDate")), DBNull.Value, .Rows(0).Item("VisaExpiryDate"))
                mvarVisaType = IIf(IsDBNull(.Rows(0).Item("VisaType")), "", .Rows(0).Item("VisaType"))
                mvarIsInoperative = IIf(IsDBNull(.Rows(0).Item("IsInoperative")), 0, .Rows(0).Item("IsInoperative"))
                mvarInOperativeDate = GetDateFromDB(.Rows(0).Item("InOperativeDate"))
                mvarLastAcCloseDate = GetDateFromDB(.Rows(0).Item("LastAcCloseDate"))
                ' Goes straight into the Short field. A stored age above 32767 throws here rather
                ' than in the CustAge setter.
                mvarCustAge = IIf(IsDBNull(.Rows(0).Item("CustAge")), 0, .Rows(0).Item("CustAge"))
                mvarBussinessRegType = IIf(IsDBNull(.Rows(0).Item("BussinessRegType")), 0, .Rows(0).Item("BussinessRegType"))
                mvarBussinessRegNo = IIf(IsDBNull(.Rows(0).Item("BussinessRegNo")), "", .Rows(0).Item("BussinessRegNo"))
                mvarEmpStaffCategory = IIf(IsDBNull(.Rows(0).Item("EmpStaffCategory")), 0, .Rows(0).Item("EmpStaffCategory"))
                mvarNPAProjectedCode = IIf(IsDBNull(.Rows(0).Item("NPAProjectedCode")), 0, .Rows(0).Item("NPAProjectedCode"))
                ' Looked up as NRITYPE. Case-insensitive lookup also finds a column named NRIType,
                ' as long as no second column differs only by case.
                mvarNRIType = IIf(IsDBNull(.Rows(0).Item("NRITYPE")), 0, .Rows(0).Item("NRITYPE"))
                ' CustExpireDate and CustIssueDate are read from the CitizenIdIssue columns,
                ' not from columns named after these properties.
                CustExpireDate = GetDateFromDB(.Rows(0).Item("CitizenIdIssueExpireDate"))
                CustIssueDate = GetDateFromDB(.Rows(0).Item("CitizenIdIssueDate"))
                CustIssuePlace = IIf(IsDBNull(.Rows(0).Item("CitizenIdIssuePlace")), "", .Rows(0).Item("CitizenIdIssuePlace"))
                RegistrationAuthority = IIf(IsDBNull(.Rows(0).Item("RegistrationAuthority")), "", .Rows(0).Item("RegistrationAuthority"))
                TurnOver = IIf(IsDBNull(.Rows(0).Item("TurnOver")), 0, .Rows(0).Item("TurnOver"))
                Landmark = IIf(IsDBNull(.Rows(0).Item("Landmark")), "", .Rows(0).Item("Landmark"))
                PerLandmark = IIf(IsDBNull(.Rows(0).Item("PerLandmark")), "", .Rows(0).Item("PerLandmark"))
                OfficeLandmark = IIf(IsDBNull(.Rows(0).Item("OfficeLandmark")), "", .Rows(0).Item("OfficeLandmark"))
                PEP = IIf(IsDBNull(.Rows(0).Item("PEP")), 0, .Rows(0).Item("PEP"))
                AnnualIncomeCurrency = IIf(IsDBNull(.Rows(0).Item("AnnualIncomeCurrency")), "", .Rows(0).Item("AnnualIncomeCurrency"))
                TurnOverCurrency = IIf(IsDBNull(.Rows(0).Item("TurnOverCurrency")), "", .Rows(0).Item("TurnOverCurrency"))
                TurnOverFreq = IIf(IsDBNull(.Rows(0).Item("TurnOverFreq")), 0, .Rows(0).Item("TurnOverFreq"))
                ReferenceBy = IIf(IsDBNull(.Rows(0).Item("ReferenceBy")), 0, .Rows(0).Item("ReferenceBy"))
                RiskCategory = IIf(IsDBNull(.Rows(0).Item("RiskCategory")), 0, .Rows(0).Item("RiskCategory"))
                ' Goes through the RiskScore property into mvarRiskScore. The load and the
                ' property share one field, so whatever the setter stores is what FillProperties
                ' leaves.
                RiskScore = IIf(IsDBNull(.Rows(0).Item("RiskScore")), 0, .Rows(0).Item("RiskScore"))
                IsSuspicious = IIf(IsDBNull(.Rows(0).Item("IsSuspicious")), 0, .Rows(0).Item("IsSuspicious"))
                CommunicationLanguage = IIf(IsDBNull(.Rows(0).Item("CommunicationLanguage")), 0, .Rows(0).Item("CommunicationLanguage"))
                ' AadharNumber defaults to 0 like a numeric field, while the other identity
                ' numbers here (PAN, PassportNumber, IdentityNo, CitizenId) default to empty
                ' text.
                AadharNumber = IIf(IsDBNull(.Rows(0).Item("AadharNumber")), 0, .Rows(0).Item("AadharNumber"))
            End With
        End If
    End Sub
#End Region

End Class
