' Holds one loan insurance policy for a customer and moves it between public properties and a
' single-row DataTable, keyed by Auto. The policy covers company, policy number, insurance and
' renewal dates, amount and status. It follows a GetRecord, FillRs, data-class save,
' FillProperties round trip. An empty policy number, an empty company name and a zero amount are
' stored as DBNull and read back as "" or 0. GetTotalInsuranceAndLimit stands apart from that
' round trip: it asks the dLoanInsurance data class for a customer's policy totals as of the
' current working date and returns the count, limit and insured amount.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bLoanInsurance
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanInsurance "
    Private mvarAuto As Integer 'local copy
    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Private mvarCustNo As Double 'local copy
    Public Property CustNo() As Long
        Get
            Return mvarCustNo
        End Get
        Set(ByVal value As Long)
            mvarCustNo = value
        End Set
    End Property

    Private mvarCompanyName As String 'local copy
    Public Property CompanyName() As String
        Get
            Return mvarCompanyName
        End Get
        Set(ByVal value As String)
            mvarCompanyName = value
        End Set
    End Property
    Private mvarPolicyNo As String 'local copy
    Public Property PolicyNo() As String
        Get
            Return mvarPolicyNo
        End Get
        Set(ByVal value As String)
            mvarPolicyNo = value
        End Set
    End Property
    Private mvarInsuranceDate As Object 'local copy
    Public Property InsuranceDate() As Object
        Get
            Return mvarInsuranceDate
        End Get
        Set(ByVal value As Object)
            mvarInsuranceDate = value
        End Set
    End Property
    Private mvarRenewalDate As Object 'local copy
    Public Property RenewalDate() As Object
        Get
            Return mvarRenewalDate
        End Get
        Set(ByVal value As Object)
            mvarRenewalDate = value
        End Set
    End Property
    Private mvarInsuranceAmount As Decimal 'local copy
    Public Property InsuranceAmount() As Decimal
        Get
            Return mvarInsuranceAmount
        End Get
        Set(ByVal value As Decimal)
            mvarInsuranceAmount = value
        End Set
    End Property
    Private mvarStatus As Decimal 'local copy
    Public Property status() As Short
        Get
            Return CShort(mvarStatus)
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property
    ' End of Property Block
    Public message As String

    Public AddEdit As AcAddEditEnum

    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; all of them work on
    ''' Rows(0).
    ''' </summary>
    Private rsMain As DataTable

    Private Sub FillProperties()
        Try
            With rsMain
                ' Auto is read from the row but never written by FillRs, so the key stays whatever
                ' the row already holds.
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                PolicyNo = IIf(IsDBNull(rsMain.Rows(0).Item("PolicyNo")), "", rsMain.Rows(0).Item("PolicyNo"))
                CompanyName = IIf(IsDBNull(rsMain.Rows(0).Item("CompanyName")), "", rsMain.Rows(0).Item("CompanyName"))
                ' Null dates stay DBNull.Value instead of becoming 0, so a missing insurance or
                ' renewal date survives a load and save.
                InsuranceDate = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceDate")), DBNull.Value, rsMain.Rows(0).Item("InsuranceDate"))
                RenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("RenewalDate")), DBNull.Value, rsMain.Rows(0).Item("RenewalDate"))
                InsuranceAmount = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceAmount")), 0, rsMain.Rows(0).Item("InsuranceAmount"))
                status = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Empty strings and a zero amount become DBNull, mirroring FillProperties: an InsuranceAmount
    ''' of 0 is saved as NULL and loaded back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("CustNo") = CustNo
                .Rows(0).Item("PolicyNo") = IIf(PolicyNo = "", DBNull.Value, PolicyNo)
                .Rows(0).Item("CompanyName") = IIf(CompanyName = "", DBNull.Value, CompanyName)
                ' GetDateForDB prepares the date property, which may hold a date or DBNull, for
                ' storage.
                .Rows(0).Item("InsuranceDate") = GetDateForDB(InsuranceDate)
                .Rows(0).Item("RenewalDate") = GetDateForDB(RenewalDate)
                .Rows(0).Item("InsuranceAmount") = IIf(InsuranceAmount = 0, DBNull.Value, InsuranceAmount)
                .Rows(0).Item("status") = status
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The parameter shadows the Auto property, so here Auto is the key being looked up;
    ''' FillProperties then sets the property from the row.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer) As Boolean
        Try
            Dim dLoanInsurance As New Solroza.Banking.CBS.CBSData.dLoanInsurance
            rsMain = dLoanInsurance.GetRecord(Auto, "")

            If Not rsMain.Rows.Count = 0 Then
                FillProperties()
                GetRecord = True
            Else
                message = "Record Not Found"
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    'common for all module in all project
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim flag As Boolean
        message = ""
        Try
            Dim dLoanInsurance As New Solroza.Banking.CBS.CBSData.dLoanInsurance
            If rsMain Is Nothing Then rsMain = New DataTable

            If UpdateMode = DataUpdateEnum.Insert Then
                ' For an insert, GetRecord(0) reloads rsMain to get a table with the record's
                ' columns, and a blank row is appended for FillRs; for an update, the row from an
                ' earlier GetRecord is edited in place.
                GetRecord(0)
                Dim aRow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(aRow)
            End If

            FillRs()
            flag = dLoanInsurance.InsertUpdateRecord(rsMain)
            ' Reading the row back keeps the properties in step with what the data layer left in
            ' the table.
            FillProperties()
            dLoanInsurance = Nothing
            Return flag
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the customer's total insured amount and fills mTotalNoOfIns and mTotalLimit through
    ''' ByRef; when the query returns no rows, it returns 0 and leaves both outputs as the caller
    ''' passed them.
    ''' </summary>
    Public Function GetTotalInsuranceAndLimit(ByVal mCustNo As Long, ByRef mTotalNoOfIns As Short, ByRef mTotalLimit As Decimal) As Decimal

        Dim rsTemp As DataTable
        Dim dLoanInsurance As Solroza.Banking.CBS.CBSData.dLoanInsurance
        Try
            ' Get Total Insurance value
            dLoanInsurance = New Solroza.Banking.CBS.CBSData.dLoanInsurance
            ' The totals are taken as of the working date from FetchWorkingDate(0), converted with
            ' CDate, so that call must yield something CDate accepts.
            rsTemp = dLoanInsurance.GetTotalInsuranceAndLimit(mCustNo, CDate(FetchWorkingDate(0)))

            If rsTemp.Rows.Count <> 0 Then
                ' Appending "" turns DBNull into an empty string, which Val reads as 0; a
                ' NoOfPolicy of 3 gives 3, and a null gives 0.
                mTotalNoOfIns = Val(rsTemp.Rows(0).Item("NoOfPolicy") & "")
                mTotalLimit = Val(rsTemp.Rows(0).Item("LimitAmount") & "")
                Return Val(rsTemp.Rows(0).Item("insuranceamount") & "")
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalInsuranceAndLimit", gModuleName)

        Finally
            ' Runs on success and failure alike and releases the reference to the data class.
            dLoanInsurance = Nothing
        End Try
    End Function

End Class
