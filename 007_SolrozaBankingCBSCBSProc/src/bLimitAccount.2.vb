' Copies the first row of the loaded table rsMain into this limit account's properties and a few
' private fields, replacing database nulls with defaults. Numeric and flag columns fall back to 0,
' text columns to empty text, and most dates to DBNull.Value, while three letter and resolution
' dates go through GetDateFromDB instead. Because every line reads rsMain.Rows(0), the table must
' already hold at least one row before FillProperties runs. Option Strict Off lets the Object
' results of IIf be assigned to the typed members by late conversion.
Option Strict Off
Option Explicit On

Imports iCBSData.clsMain.enmReadType
Imports System.Transactions

Partial Public Class bLimitAccount
    Inherits BusinessCommon

    ''' <summary>
    ''' Loads every column of the current record into the object in one pass. Only the first row is
    ''' used, so extra rows in rsMain are ignored. An empty table or a missing column makes the row
    ''' access throw, and that lands in the Catch below.
    ''' </summary>
    Private Sub FillProperties()
        Try
            'To attached property according to field

            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("Branchcode")) = True, 0, rsMain.Rows(0).Item("Branchcode"))
            ' IIf evaluates both of its arguments, so each column is read twice whether or not it
            ' is null. A null therefore never short-circuits the lookup, and a misspelled column
            ' name still throws here.
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("AcNo")) = True, 0, rsMain.Rows(0).Item("AcNo"))
            LimitNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNumber")) = True, 0, rsMain.Rows(0).Item("LimitNumber"))
            SecurityBaseCode = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityBaseCode")) = True, 0, rsMain.Rows(0).Item("SecurityBaseCode"))
            LimitNature = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNature")) = True, 0, rsMain.Rows(0).Item("LimitNature"))
            SecurityCode = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCode")) = True, 0, rsMain.Rows(0).Item("SecurityCode"))
            CustCreditLineNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustCrLineNo")) = True, 0, rsMain.Rows(0).Item("CustCrLineNo"))
            PurposeId = IIf(IsDBNull(rsMain.Rows(0).Item("PurposeId")) = True, 0, rsMain.Rows(0).Item("PurposeId"))
            SchemeID = IIf(IsDBNull(rsMain.Rows(0).Item("SchemeId")) = True, 0, rsMain.Rows(0).Item("SchemeId"))
            IndustryID = IIf(IsDBNull(rsMain.Rows(0).Item("IndustryId")) = True, 0, rsMain.Rows(0).Item("IndustryId"))
            ' A null Amount becomes 0, so a caller cannot tell an unset amount from a real zero
            ' amount.
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")) = True, 0, rsMain.Rows(0).Item("Amount"))
            ' Dates keep a null as DBNull.Value rather than a default date. For example, a row
            ' with Amount and SanctionDate both null leaves Amount at 0 and SanctionDate at
            ' DBNull.Value, so code reading the dates must check for DBNull before using them as
            ' dates.
            SanctionDate = IIf(IsDBNull(rsMain.Rows(0).Item("SanctionDate")) = True, DBNull.Value, rsMain.Rows(0).Item("SanctionDate"))
            EffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveDate")) = True, DBNull.Value, rsMain.Rows(0).Item("EffectiveDate"))
            RenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("RenewalDate")) = True, DBNull.Value, rsMain.Rows(0).Item("RenewalDate"))
            MarginPercentage = IIf(IsDBNull(rsMain.Rows(0).Item("Margin")) = True, 0, rsMain.Rows(0).Item("Margin"))
            DrawingPower = IIf(IsDBNull(rsMain.Rows(0).Item("DrawingPower")) = True, 0, rsMain.Rows(0).Item("DrawingPower"))
            DPEffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("DPEffectiveDate")) = True, DBNull.Value, rsMain.Rows(0).Item("DPEffectiveDate"))
            StockValue = IIf(IsDBNull(rsMain.Rows(0).Item("StockValue")) = True, 0, rsMain.Rows(0).Item("StockValue"))
            FileCode = IIf(IsDBNull(rsMain.Rows(0).Item("FileCode")) = True, 0, rsMain.Rows(0).Item("FileCode"))
            DocumentType = IIf(IsDBNull(rsMain.Rows(0).Item("DocumentType")) = True, 0, rsMain.Rows(0).Item("DocumentType"))
            DocumentValue = IIf(IsDBNull(rsMain.Rows(0).Item("DocumentValue")) = True, 0, rsMain.Rows(0).Item("DocumentValue"))
            DocumentDate = IIf(IsDBNull(rsMain.Rows(0).Item("DocumentDate")) = True, DBNull.Value, rsMain.Rows(0).Item("DocumentDate"))
            DocEffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("DocEffectiveDate")) = True, DBNull.Value, rsMain.Rows(0).Item("DocEffectiveDate"))
            DocRenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("DocRenewalDate")) = True, DBNull.Value, rsMain.Rows(0).Item("DocRenewalDate"))
            StampAmount = IIf(IsDBNull(rsMain.Rows(0).Item("StampAmount")) = True, 0, rsMain.Rows(0).Item("StampAmount"))
            ' Text columns such as DocDetails, InspBy, ReceiptRef and AuthorityNature fall back to
            ' empty text, not to 0 as the numeric columns do.
            DocDetails = IIf(IsDBNull(rsMain.Rows(0).Item("DocDetails")) = True, "", rsMain.Rows(0).Item("DocDetails"))
            StockFreq = IIf(IsDBNull(rsMain.Rows(0).Item("StockFreq")) = True, 0, rsMain.Rows(0).Item("StockFreq"))
            StockEffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("StockEffectiveDate")) = True, DBNull.Value, rsMain.Rows(0).Item("StockEffectiveDate"))
            StockRenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("StockRenewalDate")) = True, DBNull.Value, rsMain.Rows(0).Item("StockRenewalDate"))
            InspFreq = IIf(IsDBNull(rsMain.Rows(0).Item("InspFreq")) = True, 0, rsMain.Rows(0).Item("InspFreq"))
            InspBy = IIf(IsDBNull(rsMain.Rows(0).Item("InspBy")) = True, "", rsMain.Rows(0).Item("InspBy"))
            InspDate = IIf(IsDBNull(rsMain.Rows(0).Item("InspDate")) = True, DBNull.Value, rsMain.Rows(0).Item("InspDate"))
            InspRenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("InspRenewalDate")) = True, DBNull.Value, rsMain.Rows(0).Item("InspRenewalDate"))
            ' IsChargesReg follows the numeric pattern, so a null registration flag reads as 0.
            IsChargesReg = IIf(IsDBNull(rsMain.Rows(0).Item("IsChargesReg")) = True, 0, rsMain.Rows(0).Item("IsChargesReg"))
            RegistrationDate = IIf(IsDBNull(rsMain.Rows(0).Item("RegistrationDate")) = True, DBNull.Value, rsMain.Rows(0).Item("RegistrationDate"))
            ReceiptRef = IIf(IsDBNull(rsMain.Rows(0).Item("ReceiptRef")) = True, "", rsMain.Rows(0).Item("ReceiptRef"))
            AuthorityNature = IIf(IsDBNull(rsMain.Rows(0).Item("AuthorityNature")) = True, "", rsMain.Rows(0).Item("AuthorityNature"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")) = True, 0, rsMain.Rows(0).Item("Status"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")) = True, 0, rsMain.Rows(0).Item("Authorised"))
            ' The column is named Operator, but it is stored in Operator_Renamed because Operator
            ' is a reserved word in Visual Basic.
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")) = True, 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")) = True, 0, rsMain.Rows(0).Item("Supervisor"))
            CorrOpr = IIf(IsDBNull(rsMain.Rows(0).Item("CorrOpr")) = True, 0, rsMain.Rows(0).Item("CorrOpr"))
            CorrSpr = IIf(IsDBNull(rsMain.Rows(0).Item("CorrSpr")) = True, 0, rsMain.Rows(0).Item("CorrSpr"))
            EntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")) = True, 0, rsMain.Rows(0).Item("EntryNode"))
            AuthorisationNode = IIf(IsDBNull(rsMain.Rows(0).Item("AuthorisationNode")) = True, 0, rsMain.Rows(0).Item("AuthorisationNode"))
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0).Item("CreatedOn")) = True, DBNull.Value, rsMain.Rows(0).Item("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0).Item("ModifiedOn")) = True, DBNull.Value, rsMain.Rows(0).Item("ModifiedOn"))
            Flag = IIf(IsDBNull(rsMain.Rows(0).Item("Flag")) = True, 0, rsMain.Rows(0).Item("Flag"))
            ' From here the code assigns the mvar fields directly instead of going through a
            ' property, so nothing a property setter might do runs for these values.
            mvarTodAtInt = IIf(IsDBNull(rsMain.Rows(0).Item("TodAtInt")) = True, 0, rsMain.Rows(0).Item("TodAtInt"))
            mvarResolutionNo = IIf(IsDBNull(rsMain.Rows(0).Item("ResolutionNo")) = True, "", rsMain.Rows(0).Item("ResolutionNo"))
            ' These three dates are converted by GetDateFromDB instead of the inline IIf pattern,
            ' so null handling for them follows that helper and not the DBNull.Value default used
            ' for the other dates.
            mvarResolutionDate = GetDateFromDB(rsMain.Rows(0).Item("ResolutionDate"))
            mvarApexBankToCFALetterNo = IIf(IsDBNull(rsMain.Rows(0).Item("ApexBankToCFALetterNo")) = True, "", rsMain.Rows(0).Item("ApexBankToCFALetterNo"))
            mvarApexBankToCFALetterDate = GetDateFromDB(rsMain.Rows(0).Item("ApexBankToCFALetterDate"))
            mvarCFAToNabardLetterNo = IIf(IsDBNull(rsMain.Rows(0).Item("CFAToNabardLetterNo")) = True, "", rsMain.Rows(0).Item("CFAToNabardLetterNo"))
            mvarCFAToNabardLetterDate = GetDateFromDB(rsMain.Rows(0).Item("CFAToNabardLetterDate"))
            ReviewFreq = IIf(IsDBNull(rsMain.Rows(0).Item("ReviewFreq")) = True, 0, rsMain.Rows(0).Item("ReviewFreq"))
            ReviewDate = IIf(IsDBNull(rsMain.Rows(0).Item("ReviewDate")) = True, DBNull.Value, rsMain.Rows(0).Item("ReviewDate"))
            NextReviewDate = IIf(IsDBNull(rsMain.Rows(0).Item("NextReviewDate")) = True, DBNull.Value, rsMain.Rows(0).Item("NextReviewDate"))
            CorrectionID = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionID")) = True, 0, rsMain.Rows(0).Item("CorrectionID"))
            ' The column name is written in lower case. DataRow lookup by name is case-insensitive
            ' when no exact match exists, so this still finds a CountryCode column.
            CountryCode = IIf(IsDBNull(rsMain.Rows(0).Item("countrycode")) = True, 0, rsMain.Rows(0).Item("countrycode"))

            ' The processing charge percentage, amount and account number each default to 0 when
            ' null, like the other numeric columns.
            ProcessingChgPer = IIf(IsDBNull(rsMain.Rows(0).Item("ProcessingChgPer")) = True, 0, rsMain.Rows(0).Item("ProcessingChgPer"))
            ProcessingChgAmt = IIf(IsDBNull(rsMain.Rows(0).Item("ProcessingChgAmt")) = True, 0, rsMain.Rows(0).Item("ProcessingChgAmt"))
            ProcessingChgAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("ProcessingChgAcNo")) = True, 0, rsMain.Rows(0).Item("ProcessingChgAcNo"))

        Catch ex As Exception
            ' The caught exception, the method name and g_modName are passed to LANVOVEXError, and
            ' its result is what gets thrown. Callers therefore receive that error and not the raw
            ' data-access exception.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


End Class
