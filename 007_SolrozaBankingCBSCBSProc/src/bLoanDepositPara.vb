' Holds one loan-deposit parameter record as typed properties and moves it between those
' properties and a single-row DataTable taken from the dLoanDepositPara data class. A lookup by
' Auto or by the three account-type codes loads rsMain and copies row 0 into the properties.
' Saving copies the properties back into row 0 and hands the table to the data class. rsMain is
' the shared state, so a save in update mode needs a successful lookup first. Every method wraps
' failures through LANVOVEXError, tagging them with the method name.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bLoanDepositPara
    Inherits BusinessCommon
    ''' <summary>
    ''' Module identifier passed to LANVOVEXError, so that wrapped exceptions name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanDepositPara"
    '''Business Common Declarations
    '''Public Data Structure
    Private rsMain As DataTable
    ''' <summary>
    ''' Cleared at the start of each lookup and set to "Record not Found" when it returns no row.
    ''' </summary>
    Public ErrorStr As String           'Error String

    '''Field Variable Declarations
    Private mvarAuto As Short
    Private mvarDeductionType As Short
    Private mvarLoanAcType As Short
    Private mvarDepositAcType As Short
    Private mvarRate As Decimal
    Private mvarRatePattern As Short

    '''Define Properties Get Set Value
    'Auto
    Public Property Auto() As Short
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Short)
            mvarAuto = Value
        End Set
    End Property

    'DeductionType
    Public Property DeductionType() As Short
        Get
            DeductionType = mvarDeductionType
        End Get
        Set(ByVal Value As Short)
            mvarDeductionType = Value
        End Set
    End Property

    'LoanAcType
    Public Property LoanAcType() As Short
        Get
            LoanAcType = mvarLoanAcType
        End Get
        Set(ByVal Value As Short)
            mvarLoanAcType = Value
        End Set
    End Property

    'DepositAcType
    Public Property DepositAcType() As Short
        Get
            DepositAcType = mvarDepositAcType
        End Get
        Set(ByVal Value As Short)
            mvarDepositAcType = Value
        End Set
    End Property

    'Rate
    Public Property Rate() As Decimal
        Get
            Rate = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property

    'RatePattern
    Public Property RatePattern() As Short
        Get
            RatePattern = mvarRatePattern
        End Get
        Set(ByVal Value As Short)
            mvarRatePattern = Value
        End Set
    End Property


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Private sub for properties Fill
    Private Sub FillProperties()
        ' A DBNull column becomes 0, so null and zero look the same to callers; FillRs reverses
        ' this mapping.
        Try
            With rsMain
                ' Both guards leave the properties unchanged when there is no table or no row.
                If IsNothing(rsMain) = True Then Exit Sub
                If .Rows.Count = 0 Then Exit Sub
                'Auto
                Me.Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))


                'DeductionType
                Me.DeductionType = IIf(IsDBNull(.Rows(0).Item("DeductionType")), 0, .Rows(0).Item("DeductionType"))

                'LoanAcType
                Me.LoanAcType = IIf(IsDBNull(.Rows(0).Item("LoanAcType")), 0, .Rows(0).Item("LoanAcType"))

                'DepositAcType
                Me.DepositAcType = IIf(IsDBNull(.Rows(0).Item("DepositAcType")), 0, .Rows(0).Item("DepositAcType"))

                'Rate
                Me.Rate = IIf(IsDBNull(.Rows(0).Item("Rate")), 0, .Rows(0).Item("Rate"))

                'RatePattern
                Me.RatePattern = IIf(IsDBNull(.Rows(0).Item("RatePattern")), 0, .Rows(0).Item("RatePattern"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Private Sub For RS Fill
    Private Sub FillRs()
        ' This is the inverse of FillProperties: a zero property is stored as DBNull, so a value
        ' of 0 can never be written. For example, a DeductionType of 0 saves as null and reads
        ' back as 0.
        Try
            With rsMain
                If IsNothing(rsMain) = True Then Exit Sub
                If .Rows.Count = 0 Then Exit Sub

                'Auto
                .Rows(0).Item("Auto") = IIf(Me.Auto = 0, DBNull.Value, Me.Auto)

                'DeductionType
                .Rows(0).Item("DeductionType") = IIf(Me.DeductionType = 0, DBNull.Value, Me.DeductionType)

                'LoanAcType
                .Rows(0).Item("LoanAcType") = IIf(Me.LoanAcType = 0, DBNull.Value, Me.LoanAcType)

                'DepositAcType
                .Rows(0).Item("DepositAcType") = IIf(Me.DepositAcType = 0, DBNull.Value, Me.DepositAcType)

                'Rate
                .Rows(0).Item("Rate") = IIf(Me.Rate = Nothing, DBNull.Value, Me.Rate)

                'RatePattern
                .Rows(0).Item("RatePattern") = IIf(Me.RatePattern = 0, DBNull.Value, Me.RatePattern)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and fills the properties only if the data call yields at least one row; extra
    ''' rows are ignored. On a miss the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Integer) As Boolean
        Try
            Me.ErrorStr = ""
            With New dLoanDepositPara
                rsMain = .GetRecordbyAuto(pAuto)
            End With
            If Not IsNothing(rsMain) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordByAuto = True
                    Exit Function
                End If
            End If
            Me.ErrorStr = "Record not Found"
            GetRecordByAuto = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecordByAuto, but the row is matched on the deduction type, loan account
    ''' type and deposit account type together.
    ''' </summary>
    Public Function GetRecordbyAcType(ByVal pDedtype As Short, ByVal pLoanActype As Short, ByVal pDepActype As Short) As Boolean
        Try
            Me.ErrorStr = ""
            With New dLoanDepositPara
                rsMain = .GetRecordbyAcType(pDedtype, pLoanActype, pDepActype)
            End With
            If Not IsNothing(rsMain) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordbyAcType = True
                    Exit Function
                End If
            End If
            Me.ErrorStr = "Record not Found"
            GetRecordbyAcType = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordbyAcType", gModuleName)
        End Try
    End Function

    'Insert Record
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        InsertUpdateRecord = False
        Try
            With New dLoanDepositPara
                ' If nothing was loaded, an empty table is created. In update mode FillRs then
                ' finds no row and writes nothing.
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
                If UpdateMode = DataUpdateEnum.Insert Then
                    ' Reloads rsMain with the lookup for Auto 0 before the new row is added.
                    GetRecordByAuto(0)
                    ' The new key is set before FillRs, so it is copied into the row being saved.
                    Me.Auto = .GetNextAutoNo("LoanDepositPara")
                    rsMain.Rows.Add(rsMain.NewRow)
                End If
                ' In insert mode the table normally holds only the row added just above, so row 0
                ' is that new row.
                FillRs()
                InsertUpdateRecord = .InsertUpdateRecord(rsMain)
                ' Re-reads row 0 after the save so the properties match what was stored, with
                ' zeros and nulls normalised. The return value is whatever the data class reports.
                FillProperties()
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    'Code ends here 

End Class
