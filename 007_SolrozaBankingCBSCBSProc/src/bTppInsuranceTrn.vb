' Holds one insurance transaction as public fields and moves it between those fields and a
' DataTable returned by dTppInsuranceTrn. A GetRecordBy method loads rsMain and, when a row comes
' back, FillProperties copies its columns into the fields. InsertUpdateRecord does the reverse
' through FillRs before handing rsMain to the data layer. Both copy routines touch Rows(0) only,
' so rsMain must hold a row before either runs; an update therefore relies on a prior successful
' lookup on the same instance, while an insert builds its own row.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTppInsuranceTrn
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTppInsuranceTrn"

    ''' <summary>
    ''' TrnDate, InsuranceDate and InsuRenewalDate are declared without a type, so they are Object
    ''' and can hold DBNull.Value as well as a date.
    ''' </summary>
    Public TrnDate
    Public AcNo As Double
    Public DailyAuto As Integer
    Public TPPAuto As Integer
    Public IsCustomer As Boolean
    Public CustNo As Integer
    Public AgentCode As Integer
    Public InsuCompany As Integer
    Public InsuranceType As Integer
    Public InsurancePeriod As Integer
    Public InsuranceDate
    Public InsuranceAmount As Decimal
    Public InsuRenewalDate
    Public InsuMaturityAmt As Decimal
    Public PremiumFreq As Integer
    Public PremiumAmount As Decimal
    Public Opr As Integer
    Public Spr As Integer
    Public Status As Byte
    Public Authorised As Byte

    ''' <summary>
    ''' rsMain is the table from the last lookup and is reused by InsertUpdateRecord, so the loaded
    ''' row stays tied to this instance between calls.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    'Routine to fill all property values to memvars
    Private Sub FillProperties()
        Try
            ' Each column maps DBNull to a default: 0 for numbers, False for IsCustomer and
            ' DBNull.Value for TrnDate and InsuranceDate, so a null AcNo becomes 0.
            ' InsuRenewalDate gets 0 instead, which FillRs later writes back as DBNull because 0
            ' does not pass IsDate.
            With rsMain
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), System.DBNull.Value, .Rows(0)("TrnDate"))
                AcNo = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                DailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")), 0, .Rows(0)("DailyAuto"))
                TPPAuto = IIf(IsDBNull(.Rows(0)("TPPAuto")), 0, .Rows(0)("TPPAuto"))
                IsCustomer = IIf(IsDBNull(.Rows(0)("IsCustomer")), False, .Rows(0)("IsCustomer"))
                CustNo = IIf(IsDBNull(.Rows(0)("CustNo")), 0, .Rows(0)("CustNo"))
                AgentCode = IIf(IsDBNull(.Rows(0)("AgentCode")), 0, .Rows(0)("AgentCode"))
                InsuCompany = IIf(IsDBNull(.Rows(0)("InsuCompany")), 0, .Rows(0)("InsuCompany"))
                InsuranceType = IIf(IsDBNull(.Rows(0)("InsuranceType")), 0, .Rows(0)("InsuranceType"))
                InsurancePeriod = IIf(IsDBNull(.Rows(0)("InsurancePeriod")), 0, .Rows(0)("InsurancePeriod"))
                InsuranceDate = IIf(IsDBNull(.Rows(0)("InsuranceDate")), System.DBNull.Value, .Rows(0)("InsuranceDate"))
                InsuranceAmount = IIf(IsDBNull(.Rows(0)("InsuranceAmount")), 0, .Rows(0)("InsuranceAmount"))
                InsuRenewalDate = IIf(IsDBNull(.Rows(0)("InsuRenewalDate")), 0, .Rows(0)("InsuRenewalDate"))
                InsuMaturityAmt = IIf(IsDBNull(.Rows(0)("InsuMaturityAmt")), 0, .Rows(0)("InsuMaturityAmt"))
                PremiumFreq = IIf(IsDBNull(.Rows(0)("PremiumFreq")), 0, .Rows(0)("PremiumFreq"))
                PremiumAmount = IIf(IsDBNull(.Rows(0)("PremiumAmount")), 0, .Rows(0)("PremiumAmount"))
                Opr = IIf(IsDBNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr"))
                Spr = IIf(IsDBNull(.Rows(0)("Spr")), 0, .Rows(0)("Spr"))
                ' Status and Authorised are Byte, so a stored value above 255 fails the conversion
                ' and is rethrown through LANVOVEXError.
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


    'Routine to read values from memvars and fill to recordset
    Private Sub FillRs()
        Try
            With rsMain
                ' A date field that is Nothing, DBNull or not a date is stored as DBNull; for
                ' example an empty string in TrnDate is written as a null column.
                .Rows(0)("TrnDate") = IIf(IsNothing(TrnDate) OrElse IsDBNull(TrnDate) OrElse Not (IsDate(TrnDate)), System.DBNull.Value, TrnDate)
                .Rows(0)("Acno") = AcNo
                .Rows(0)("DailyAuto") = DailyAuto
                .Rows(0)("TPPAuto") = TPPAuto
                .Rows(0)("IsCustomer") = IsCustomer
                .Rows(0)("CustNo") = CustNo
                .Rows(0)("AgentCode") = AgentCode
                .Rows(0)("InsuCompany") = InsuCompany
                .Rows(0)("InsuranceType") = InsuranceType
                .Rows(0)("InsurancePeriod") = InsurancePeriod
                .Rows(0)("InsuranceDate") = IIf(IsNothing(InsuranceDate) OrElse IsDBNull(InsuranceDate) OrElse Not (IsDate(InsuranceDate)), System.DBNull.Value, InsuranceDate)
                .Rows(0)("InsuranceAmount") = InsuranceAmount
                .Rows(0)("InsuRenewalDate") = IIf(IsNothing(InsuRenewalDate) OrElse IsDBNull(InsuRenewalDate) OrElse Not (IsDate(InsuRenewalDate)), System.DBNull.Value, InsuRenewalDate)
                .Rows(0)("InsuMaturityAmt") = InsuMaturityAmt
                .Rows(0)("PremiumFreq") = PremiumFreq
                .Rows(0)("PremiumAmount") = PremiumAmount
                .Rows(0)("Opr") = Opr
                .Rows(0)("Spr") = Spr
                .Rows(0)("Status") = Status
                .Rows(0)("Authorised") = Authorised
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    'Routine to get data on the basis of primary key
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim d As dTppInsuranceTrn
        Try
            d = New dTppInsuranceTrn

            rsMain = d.GetRecordByDailyAuto(pDailyAuto, pTrnDate, sQuery)
            ' When no row is found the method skips FillProperties and falls through, returning
            ' the Boolean default False, and the public fields keep their previous values.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    'Routine to get data on the basis of primary key
    Public Function GetRecordByTPPAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim d As dTppInsuranceTrn
        Try
            d = New dTppInsuranceTrn

            ' Same flow as GetRecordByDailyAuto, but the lookup goes through the data layer's
            ' GetRecordByTPPAuto with the value passed in pDailyAuto.
            rsMain = d.GetRecordByTPPAuto(pDailyAuto, pTrnDate, sQuery)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTPPAuto", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    'Routine to insert or update record
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim d As dTppInsuranceTrn
        Dim bln As Boolean
        Try
            d = New dTppInsuranceTrn

            ' For an insert, or when nothing has been loaded yet, a lookup with 0 and Nothing
            ' gives rsMain its columns and a new row is appended so FillRs has a Rows(0) to write
            ' into when that lookup finds nothing; the caller's field values survive because
            ' FillProperties runs only when a row is found.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecordByDailyAuto(Nothing, Nothing)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            bln = d.InsertUpdateRecord(rsMain)
            d = Nothing
            ' After a successful save the fields are reread from rsMain, so they match what was
            ' written into the table.
            If bln Then
                FillProperties()
            End If
            Return bln
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    'Rotuine to get complete list
    Public Function GetList() As DataTable
        ' Returns the data layer's full list directly, without touching rsMain or the public
        ' fields.
        Dim d As dTppInsuranceTrn
        Try
            d = New dTppInsuranceTrn
            Return d.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            d = Nothing
        End Try
    End Function


End Class
