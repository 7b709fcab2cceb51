' Records internet banking payments of several kinds and lists the master records they refer to. A
' caller fills the public fields of one instance with a payment's details, then calls the Add
' method for that kind and passes its own open connection and transaction. Each Add method builds
' one row from those fields and saves it through that transaction, leaving commit or rollback to
' the caller. The list methods join a master table to Accounts on its GL account number and return
' the account and its currency. The public fields are the only state shared between calls, so
' values set for one payment stay until they are overwritten.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Public Class dTrnIBPayments
    Inherits DataCommon
    ''' <summary>
    ''' Numbers the payment kinds from 1 to 6, with names that line up with the six Add methods. It
    ''' is the type of the PaymentType field.
    ''' </summary>
    Enum IBPaymentType
        BillPresentment = 1
        StudentFees = 2
        TemplePayment = 3
        PremiumPayment = 4
        DTHRecharge = 5
        CreditCardPayment = 6
    End Enum

    ''' <summary>
    ''' Every Add method except AddCreditCardPayment writes DailiyAuto, TrnDate and BranchCode;
    ''' AddCreditCardPayment uses only TrnDate of the three. TDBatchNumber is stored as
    ''' TDBatchNumber for recharges and as Scrollid for card payments.
    ''' </summary>
    Public DailiyAuto As Int32, TrnDate As Date, BranchCode As Integer, TDBatchNumber As Integer
    Public PaymentType As IBPaymentType
    ''' <summary>
    ''' Each group of fields below feeds one Add method: company and bill for bill presentment,
    ''' institution and student for fees, pilgrim and donor for donations, and insurer and policy
    ''' for premiums.
    ''' </summary>
    Public CompanyCode As Integer, ServiceNumber As String, BillNumber As String, InstitutionCode As Integer
    Public StudentRegNo As String, StudentBirthDate As Date, PilgrimCode As Integer, NameoftheDonor As String, AddressOfDonor As String
    Public TelephoneNo As String, EmailId As String, TypeofDonation As String
    Public InsuCompanyCode As Integer, PolicyNo As String
    ''' <summary>
    ''' Recharge and card payments both use DebitAcNo, Amount and Particulars. CreditAcNo is used
    ''' only by the recharge.
    ''' </summary>
    Public DebitAcNo As Long, CreditAcNo As Long, Amount As Decimal, Particulars As String
    ''' <summary>
    ''' These are stored as RefNo, ProviderId and ProviderName in TrnDTHRecharge.
    ''' </summary>
    Public RechargeRefNo As String, RechargeProviderId As Integer, RechargeProviderName As String
    Public CardNumber As Decimal

    Private Const TableName As String = "TaxLocation"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnIBPayments"
    Public Function GetBillPaymentCompanyList() As DataTable
        Try
            Dim nSQlString As String
            ' The inner join leaves out any master whose GLAccountNo has no matching Accounts row.
            nSQlString = "select t.Code,t.CompanyName,a.AcNo,A.CurrencyCode from IBBillPayCompanyMaster t, Accounts a " & _
            " where t.GLAccountNo=a.Acno  "
            GetBillPaymentCompanyList = OpenDataTable(nSQlString, "", True)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetBillPaymentCompanyList", gModuleName, True)
        End Try
    End Function

    Public Function AddBillPresentmentPayment(ByVal pConnObj As Data.Common.DbConnection, ByVal pTransObj As Data.Common.DbTransaction) As Boolean
        Try
            Dim nSQLString As String
            Dim rsCommon As DataTable
            Dim nDataRow As DataRow
            nSQLString = "select DailiyAuto,TrnDate,BranchCode,CompanyCode,ServiceNumber,BillNumber " & _
            " From trnIBBillPresentmentPay where DailiyAuto=-1"

            ' The select with DailiyAuto=-1 supplies the column layout of trnIBBillPresentmentPay.
            ' The row added next is then passed to UpdateDataTable together with the caller's
            ' connection and transaction.
            rsCommon = OpenDataTable(nSQLString, pConnObj, pTransObj, "trnIBBillPresentmentPay")
            nDataRow = rsCommon.NewRow()
            nDataRow("DailiyAuto") = DailiyAuto
            nDataRow("TrnDate") = TrnDate
            nDataRow("BranchCode") = BranchCode
            nDataRow("CompanyCode") = CompanyCode
            nDataRow("ServiceNumber") = ServiceNumber
            nDataRow("BillNumber") = BillNumber
            rsCommon.Rows.Add(nDataRow)
            AddBillPresentmentPayment = UpdateDataTable(rsCommon, True, pConnObj, pTransObj)
        Catch e As Exception
            Throw LANVOVEXError(e, "AddBillPresentmentPayment", gModuleName, True)
        End Try
    End Function

    Public Function GetFeesPaymentInstituteList() As DataTable
        Try
            Dim nSQlString As String
            nSQlString = "select t.Code,t.InstitutionName,a.AcNo,A.CurrencyCode from IBFeesPayInstituteMaster t, Accounts a " & _
            " where t.GLAccountNo=a.Acno  "
            ' Uses the same join as the company list, over the fee institution master, and returns
            ' the code, institution name, GL account and its currency.
            GetFeesPaymentInstituteList = OpenDataTable(nSQlString, "", True)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetFeesPaymentInstituteList", gModuleName, True)
        End Try
    End Function

    Public Function AddStudentFeesPayment(ByVal pConnObj As Data.Common.DbConnection, ByVal pTransObj As Data.Common.DbTransaction) As Boolean
        Try
            Dim nSQLString As String
            Dim rsCommon As DataTable
            Dim nDataRow As DataRow
            nSQLString = "select DailiyAuto,TrnDate,BranchCode,InstitutionCode,StudentRegNo,StudentDOB " & _
            " From trnIBStudentFeesPay where DailiyAuto=-1"

            ' Follows the same steps as the bill presentment insert, this time into
            ' trnIBStudentFeesPay.
            rsCommon = OpenDataTable(nSQLString, pConnObj, pTransObj, "trnIBStudentFeesPay")
            nDataRow = rsCommon.NewRow()
            nDataRow("DailiyAuto") = DailiyAuto
            nDataRow("TrnDate") = TrnDate
            nDataRow("BranchCode") = BranchCode
            nDataRow("InstitutionCode") = InstitutionCode
            nDataRow("StudentRegNo") = StudentRegNo
            ' The birth date passes through GetDateForDB, while TrnDate is assigned as it is.
            nDataRow("StudentDOB") = GetDateForDB(StudentBirthDate)
            rsCommon.Rows.Add(nDataRow)
            AddStudentFeesPayment = UpdateDataTable(rsCommon, True, pConnObj, pTransObj)

        Catch e As Exception
            Throw LANVOVEXError(e, "AddBillPresentmentPayment", gModuleName, True)
        End Try
    End Function


    Public Function GetPilgrimNameList() As DataTable
        Try
            Dim nSQlString As String
            nSQlString = "select t.Code,t.PilgrimName,a.AcNo,A.CurrencyCode from IBPilgrimMaster t, Accounts a " & _
            " where t.GLAccountNo=a.Acno  "
            ' Only pilgrim master rows whose GL account exists in Accounts are returned.
            GetPilgrimNameList = OpenDataTable(nSQlString, "", True)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetFeesPaymentInstituteList", gModuleName, True)
        End Try
    End Function


    Public Function AddTempleDonation(ByVal pConnObj As Data.Common.DbConnection, ByVal pTransObj As Data.Common.DbTransaction) As Boolean
        Try
            Dim nSQLString As String
            Dim rsCommon As DataTable
            Dim nDataRow As DataRow
            nSQLString = "select DailiyAuto,TrnDate,BranchCode,PilgrimCode,NameoftheDonor,AddressOfDonor, " & _
            " TelephoneNo, EmailId, TypeofDonation " & _
            " From trnIBPilgrimDonation where DailiyAuto=-1"

            ' All nine columns come straight from the fields, so the donor details must be set
            ' before the call.
            rsCommon = OpenDataTable(nSQLString, pConnObj, pTransObj, "trnIBPilgrimDonation")
            nDataRow = rsCommon.NewRow()
            nDataRow("DailiyAuto") = DailiyAuto
            nDataRow("TrnDate") = TrnDate
            nDataRow("BranchCode") = BranchCode
            nDataRow("PilgrimCode") = PilgrimCode
            nDataRow("NameoftheDonor") = NameoftheDonor
            nDataRow("AddressOfDonor") = AddressOfDonor
            nDataRow("TelephoneNo") = TelephoneNo
            nDataRow("EmailId") = EmailId
            nDataRow("TypeofDonation") = TypeofDonation
            rsCommon.Rows.Add(nDataRow)
            AddTempleDonation = UpdateDataTable(rsCommon, True, pConnObj, pTransObj)
        Catch e As Exception
            Throw LANVOVEXError(e, "AddTempleDonation", gModuleName, True)
        End Try
    End Function

    Public Function GetIBInsuranceCompanyList() As DataTable
        Try
            Dim nSQlString As String
            nSQlString = "select t.Code,t.CompanyName,a.AcNo,A.CurrencyCode from IBInsuranceCompanyMaster t, Accounts a " & _
            " where t.GLAccountNo=a.Acno  "
            ' Only insurers whose GL account exists in Accounts are returned, each with its
            ' account's currency.
            GetIBInsuranceCompanyList = OpenDataTable(nSQlString, "", True)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetIBInsuranceCompanyList", gModuleName, True)

        End Try

    End Function


    Public Function AddInsurancePremiumPayment(ByVal pConnObj As Data.Common.DbConnection, ByVal pTransObj As Data.Common.DbTransaction) As Boolean
        Try
            Dim nSQLString As String
            Dim rsCommon As DataTable
            Dim nDataRow As DataRow
            nSQLString = "select DailiyAuto,TrnDate,BranchCode,InsuCompanyCode,PolicyNo " & _
            " From trnIBInsuPremiumPayment where DailiyAuto=-1"

            ' Only the insurer code and policy number are added to the three common fields.
            rsCommon = OpenDataTable(nSQLString, pConnObj, pTransObj, "trnIBInsuPremiumPayment")
            nDataRow = rsCommon.NewRow()
            nDataRow("DailiyAuto") = DailiyAuto
            nDataRow("TrnDate") = TrnDate
            nDataRow("BranchCode") = BranchCode
            nDataRow("InsuCompanyCode") = InsuCompanyCode
            nDataRow("PolicyNo") = PolicyNo
            rsCommon.Rows.Add(nDataRow)
            AddInsurancePremiumPayment = UpdateDataTable(rsCommon, True, pConnObj, pTransObj)
        Catch e As Exception
            Throw LANVOVEXError(e, "AddInsurancePremiumPayment", gModuleName, True)
        End Try
    End Function


    Public Function AddDTHRechargePayment(ByVal pConnObj As Data.Common.DbConnection, ByVal pTransObj As Data.Common.DbTransaction) As Boolean
        Try
            Dim nSQLString As String
            Dim rsCommon As DataTable
            Dim nDataRow As DataRow
            nSQLString = "select DailiyAuto,TrnDate,BranchCode,TDBatchNumber,DebitAcNo,CreditAcno, " & _
            " Amount,Particulars,RefNo,ProviderId,ProviderName,entrytime " & _
            " From TrnDTHRecharge where DailiyAuto=-1"

            ' TrnDTHRecharge names the reference and provider columns differently from the fields,
            ' and they are mapped below.
            rsCommon = OpenDataTable(nSQLString, pConnObj, pTransObj, "TrnDTHRecharge")
            nDataRow = rsCommon.NewRow()
            nDataRow("DailiyAuto") = DailiyAuto
            nDataRow("TrnDate") = TrnDate
            nDataRow("BranchCode") = BranchCode
            nDataRow("TDBatchNumber") = TDBatchNumber
            nDataRow("DebitAcNo") = DebitAcNo
            nDataRow("CreditAcno") = CreditAcNo
            nDataRow("Amount") = Amount
            nDataRow("Particulars") = Particulars
            nDataRow("RefNo") = RechargeRefNo
            nDataRow("ProviderId") = RechargeProviderId
            nDataRow("ProviderName") = RechargeProviderName
            ' entrytime takes the clock of the machine running this code at the moment of the
            ' call, independent of TrnDate.
            nDataRow("entrytime") = Now()
            rsCommon.Rows.Add(nDataRow)
            AddDTHRechargePayment = UpdateDataTable(rsCommon, True, pConnObj, pTransObj)
        Catch e As Exception
            Throw LANVOVEXError(e, "AddDTHRechargePayment", gModuleName, True)
        End Try
    End Function


    Public Function AddCreditCardPayment(ByVal pConnObj As Data.Common.DbConnection, ByVal pTransObj As Data.Common.DbTransaction) As Boolean
        Try
            Dim nSQLString As String
            Dim rsCommon As DataTable
            Dim nDataRow As DataRow
            ' lMaxAuto is untyped and receives whatever ExecuteScalar returns, which is a database
            ' null when the table has no rows.
            Dim lMaxAuto
            nSQLString = "select Auto,CardNumber,TrnDate,Amount,Particulars,POSNO,Billed,CrDr,DebitAcNo,Scrollid " & _
            " From GPRSCreditCardTrn where Auto=-1"

            rsCommon = OpenDataTable(nSQLString, pConnObj, pTransObj, "GPRSCreditCardTrn")
            ' The maximum is read through the caller's transaction; on SQL Server the hints hold the
            ' table's range lock until commit or rollback. The new key is this value plus one.
            lMaxAuto = ExecuteScalar("select Max(Auto) from GPRSCreditCardTrn" & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLSERVER, " with (updlock, holdlock)", ""), pConnObj, pTransObj)

            nDataRow = rsCommon.NewRow()
            ' Joining an empty string turns a null maximum into an empty string, which Val reads
            ' as 0. An empty table gives Auto 1, and a maximum of 57 gives 58.
            nDataRow("Auto") = Val(lMaxAuto & "") + 1
            nDataRow("CardNumber") = CardNumber
            nDataRow("TrnDate") = TrnDate
            nDataRow("Amount") = Amount
            ' Particulars is cut to its first 1000 characters.
            nDataRow("Particulars") = Left(Particulars, 1000)
            ' POSNO, Billed and CrDr are fixed at 0, 1 and 1 for every row written here.
            nDataRow("POSNO") = 0
            nDataRow("Billed") = 1
            nDataRow("CrDr") = 1
            nDataRow("DebitAcNo") = DebitAcNo
            nDataRow("Scrollid") = TDBatchNumber
            rsCommon.Rows.Add(nDataRow)
            AddCreditCardPayment = UpdateDataTable(rsCommon, False, pConnObj, pTransObj)

        Catch e As Exception
            Throw LANVOVEXError(e, "AddCreditCardPayment", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' This overload lists every TPP company with its code and name. The overload that takes a
    ''' company code lists that company's products instead.
    ''' </summary>
    Public Function GetIBTPPSchemeList() As DataTable
        Try
            Dim nSQlString As String
            nSQlString = "select Code,CompanyName from IBTPPCompanyMaster"
            GetIBTPPSchemeList = OpenDataTable(nSQlString, "", True)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetIBTPPSchemeList", gModuleName, True)
        End Try
    End Function

    Public Function GetIBTPPSchemeList(ByVal pCompanyCode As Int16) As DataTable
        Try
            Dim nSQlString As String
            nSQlString = "select ProductCode,ProductName,ProductType,UnitAmount,UnitCurrency,PeriodMonths " & _
                        " from IBTPPScheme where CompanyCode=" & pCompanyCode
            GetIBTPPSchemeList = OpenDataTable(nSQlString, "", True)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetIBTPPSchemeList", gModuleName, True)
        End Try
    End Function


End Class
