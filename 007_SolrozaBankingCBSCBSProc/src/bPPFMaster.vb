' Holds one PPF master record as properties and moves it between those properties and a DataTable
' from the dPPFMaster data layer. GetRecord loads the table into the shared rsMain field and
' copies its first row into the properties through FillProperties. InsertUpdateRecord copies the
' properties back through FillRs and hands the whole table to the data layer to save.
' SetBalanceForYearEndProcess works on its own table of year-end rows, moving each account's
' deposit for the year into the first free numbered balance slot, and every method wraps errors
' with LANVOVEXError and rethrows them.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Public Class bPPFMaster
    Inherits BusinessCommon
    Implements System.IDisposable
    ''' <summary>
    ''' Set on the first Dispose call so that later calls skip the cleanup.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name, so a wrapped error shows where it
    ''' was raised.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPPFMaster"

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Double, and FillRs writes 0 as DBNull, so an account number of 0 means not set.
    ''' </summary>
    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Private mvarLoanAmount As Decimal
    Public Property LoanAmount() As Decimal
        Get
            LoanAmount = mvarLoanAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanAmount = Value
        End Set
    End Property
    Private mvarLoanInterest As Decimal
    Public Property LoanInterest() As Decimal
        Get
            LoanInterest = mvarLoanInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanInterest = Value
        End Set
    End Property
    Private mvarLoanReceivedAmount As Decimal
    Public Property LoanReceivedAmount() As Decimal
        Get
            LoanReceivedAmount = mvarLoanReceivedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanReceivedAmount = Value
        End Set
    End Property
    Private mvarLoanReceivedInterest As Decimal
    Public Property LoanReceivedInterest() As Decimal
        Get
            LoanReceivedInterest = mvarLoanReceivedInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanReceivedInterest = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value for a null column; MaturityDate and
    ''' ExtdMaturityDate work the same way.
    ''' </summary>
    Private mvarLoanTakenDate As Object
    Public Property LoanTakenDate() As Object
        Get
            LoanTakenDate = mvarLoanTakenDate
        End Get
        Set(ByVal Value As Object)
            mvarLoanTakenDate = Value
        End Set
    End Property

    Private mvarLoanNumberOfInstallment As Short
    Public Property LoanNumberOfInstallment() As Short
        Get
            LoanNumberOfInstallment = mvarLoanNumberOfInstallment
        End Get
        Set(ByVal Value As Short)
            mvarLoanNumberOfInstallment = Value
        End Set
    End Property

    Private mvarLoanReceivedInstallment As Short
    Public Property LoanReceivedInstallment() As Short
        Get
            LoanReceivedInstallment = mvarLoanReceivedInstallment
        End Get
        Set(ByVal Value As Short)
            mvarLoanReceivedInstallment = Value
        End Set
    End Property

    Private mvarMaturityDate As Object
    Public Property MaturityDate() As Object
        Get
            MaturityDate = mvarMaturityDate
        End Get
        Set(ByVal Value As Object)
            mvarMaturityDate = Value
        End Set
    End Property

    Private mvarExtdMaturityDate As Object
    Public Property ExtdMaturityDate() As Object
        Get
            ExtdMaturityDate = mvarExtdMaturityDate
        End Get
        Set(ByVal Value As Object)
            mvarExtdMaturityDate = Value
        End Set
    End Property

    Private mvarCurrentYearDeposit As Decimal
    Public Property CurrentYearDeposit() As Decimal
        Get
            CurrentYearDeposit = mvarCurrentYearDeposit
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrentYearDeposit = Value
        End Set
    End Property

    Private mvarCurrentYearNoOfDeposit As Short
    Public Property CurrentYearNoOfDeposit() As Short
        Get
            CurrentYearNoOfDeposit = mvarCurrentYearNoOfDeposit
        End Get
        Set(ByVal Value As Short)
            mvarCurrentYearNoOfDeposit = Value
        End Set
    End Property

    Private mvarCurrentYearWithdrawal As Decimal
    Public Property CurrentYearWithdrawal() As Decimal
        Get
            CurrentYearWithdrawal = mvarCurrentYearWithdrawal
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrentYearWithdrawal = Value
        End Set
    End Property

    Private mvarAvailableDeposit As Decimal
    Public Property AvailableDeposit() As Decimal
        Get
            AvailableDeposit = mvarAvailableDeposit
        End Get
        Set(ByVal Value As Decimal)
            mvarAvailableDeposit = Value
        End Set
    End Property

    Private mvarAvailableWithdrawal As Decimal
    Public Property AvailableWithdrawal() As Decimal
        Get
            AvailableWithdrawal = mvarAvailableWithdrawal
        End Get
        Set(ByVal Value As Decimal)
            mvarAvailableWithdrawal = Value
        End Set
    End Property

    Private mvarAvailableDepositInstallment As Short
    Public Property AvailableDepositInstallment() As Short
        Get
            AvailableDepositInstallment = mvarAvailableDepositInstallment
        End Get
        Set(ByVal Value As Short)
            mvarAvailableDepositInstallment = Value
        End Set
    End Property

    Private mvarAvailableLoanAmount As Decimal
    Public Property AvailableLoanAmount() As Decimal
        Get
            AvailableLoanAmount = mvarAvailableLoanAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAvailableLoanAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Table last loaded by GetRecord; FillProperties reads its first row, FillRs writes its first
    ''' row, InsertUpdateRecord saves it and Dispose releases it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord also points it at the new row it appends.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Needs rsMain to hold at least one row, which GetRecord checks before calling it. Null
    ''' numeric columns become 0 and null date columns stay DBNull.Value, and each value is
    ''' converted implicitly to its property's type.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            LoanAmount = IIf(IsDBNull(rsMain.Rows(0).Item("LoanAmount")), 0, rsMain.Rows(0).Item("LoanAmount"))
            LoanInterest = IIf(IsDBNull(rsMain.Rows(0).Item("LoanInterest")), 0, rsMain.Rows(0).Item("LoanInterest"))
            LoanReceivedAmount = IIf(IsDBNull(rsMain.Rows(0).Item("LoanReceivedAmount")), 0, rsMain.Rows(0).Item("LoanReceivedAmount"))
            LoanReceivedInterest = IIf(IsDBNull(rsMain.Rows(0).Item("LoanReceivedInterest")), 0, rsMain.Rows(0).Item("LoanReceivedInterest"))
            LoanTakenDate = IIf(IsDBNull(rsMain.Rows(0).Item("LoanTakenDate")), DBNull.Value, rsMain.Rows(0).Item("LoanTakenDate"))
            LoanNumberOfInstallment = IIf(IsDBNull(rsMain.Rows(0).Item("LoanNumberOfInstallment")), 0, rsMain.Rows(0).Item("LoanNumberOfInstallment"))
            LoanReceivedInstallment = IIf(IsDBNull(rsMain.Rows(0).Item("LoanReceivedInstallment")), 0, rsMain.Rows(0).Item("LoanReceivedInstallment"))
            MaturityDate = IIf(IsDBNull(rsMain.Rows(0).Item("MaturityDate")), DBNull.Value, rsMain.Rows(0).Item("MaturityDate"))
            ExtdMaturityDate = IIf(IsDBNull(rsMain.Rows(0).Item("ExtdMaturityDate")), DBNull.Value, rsMain.Rows(0).Item("ExtdMaturityDate"))
            CurrentYearDeposit = IIf(IsDBNull(rsMain.Rows(0).Item("CurrentYearDeposit")), 0, rsMain.Rows(0).Item("CurrentYearDeposit"))
            CurrentYearNoOfDeposit = IIf(IsDBNull(rsMain.Rows(0).Item("CurrentYearNoOfDeposit")), 0, rsMain.Rows(0).Item("CurrentYearNoOfDeposit"))
            CurrentYearWithdrawal = IIf(IsDBNull(rsMain.Rows(0).Item("CurrentYearWithdrawal")), 0, rsMain.Rows(0).Item("CurrentYearWithdrawal"))
            AvailableDeposit = IIf(IsDBNull(rsMain.Rows(0).Item("AvailableDeposit")), 0, rsMain.Rows(0).Item("AvailableDeposit"))
            AvailableWithdrawal = IIf(IsDBNull(rsMain.Rows(0).Item("AvailableWithdrawal")), 0, rsMain.Rows(0).Item("AvailableWithdrawal"))
            AvailableDepositInstallment = IIf(IsDBNull(rsMain.Rows(0).Item("AvailableDepositInstallment")), 0, rsMain.Rows(0).Item("AvailableDepositInstallment"))
            AvailableLoanAmount = IIf(IsDBNull(rsMain.Rows(0).Item("AvailableLoanAmount")), 0, rsMain.Rows(0).Item("AvailableLoanAmount"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: it writes every property into rsMain's first row, which must
    ''' exist. A BranchCode or Acno of 0 and any date that IsDateNull reports as empty are written
    ''' as DBNull. Amounts and counts are written as they are, so a zero stays 0 and not null.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("LoanAmount") = LoanAmount
            dr("LoanInterest") = LoanInterest
            dr("LoanReceivedAmount") = LoanReceivedAmount
            dr("LoanReceivedInterest") = LoanReceivedInterest
            dr("LoanTakenDate") = IIf(IsDateNull(LoanTakenDate), DBNull.Value, LoanTakenDate)
            dr("LoanNumberOfInstallment") = LoanNumberOfInstallment
            dr("LoanReceivedInstallment") = LoanReceivedInstallment
            dr("MaturityDate") = IIf(IsDateNull(MaturityDate), DBNull.Value, MaturityDate)
            dr("ExtdMaturityDate") = IIf(IsDateNull(ExtdMaturityDate), DBNull.Value, ExtdMaturityDate)
            dr("CurrentYearDeposit") = CurrentYearDeposit
            dr("CurrentYearNoOfDeposit") = CurrentYearNoOfDeposit
            dr("CurrentYearWithdrawal") = CurrentYearWithdrawal
            dr("AvailableDeposit") = AvailableDeposit
            dr("AvailableWithdrawal") = AvailableWithdrawal
            dr("AvailableDepositInstallment") = AvailableDepositInstallment
            dr("AvailableLoanAmount") = AvailableLoanAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and fills the properties when the data layer returns at least one row;
    ''' otherwise it leaves through Exit Function with the default False and the properties
    ''' unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef pAcNo As Double) As Boolean
        Dim objData As dPPFMaster
        Try
            objData = New dPPFMaster
            ' rsMain is replaced even when no row is found, so a later InsertUpdateRecord in
            ' update mode saves this table.
            rsMain = objData.GetRecord(pAcNo, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In Write mode, or when nothing has been loaded yet, a fresh table is fetched and a new row
    ''' appended before the properties are copied in. Otherwise the properties overwrite the row
    ''' already loaded by GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dPPFMaster
        Try
            objData = New dPPFMaster
            ' Or is not short-circuit, so both sides are evaluated, which is harmless because
            ' neither has side effects.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Write Then
                ' Reloads rsMain with the table the data layer returns for account 0, giving a
                ' table with the expected columns to which a new row can be added.
                GetRecord(0)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' Copies the properties into rsMain's first row before the whole table is handed to
            ' the data layer, whose result is returned.
            FillRs()
            Return objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every row changes in memory and the table is saved once after the loop, so an error in any
    ''' row rethrows before anything is written. Returns True at once when there are no year-end
    ''' rows.
    ''' </summary>
    Public Function SetBalanceForYearEndProcess(ByVal CurrentYear As Int32) As Boolean
        Try
            Dim objData As New dPPFMaster
            ' Local table that hides the rsMain field, so this method does not touch the record
            ' loaded by GetRecord.
            Dim rsMain As DataTable
            Dim YearlyDeposit As Decimal
            Dim MaxDepositAmount As Decimal

            rsMain = objData.GetRecordsForYearEndProcess
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Return True

            ' Reads the control record with an empty key; when it is not found, the maximum falls
            ' back to 0 and every row's AvailableDeposit is set to 0.
            Dim objControl As New bPPFControl
            If objControl.GetRecord("") = True Then
                MaxDepositAmount = objControl.MaxDepositAmt
            Else
                MaxDepositAmount = 0
            End If
            objControl = Nothing

            'Max Deposit Amount will be picked from Parameter
            Dim YearInDB As Integer
            Dim BalInDB As Decimal
            ' Loops over each account row; a null CurrentYearDeposit counts as 0.
            For Each dr As DataRow In rsMain.Rows
                If IsDBNull(dr("CurrentYearDeposit")) Then
                    YearlyDeposit = 0
                Else
                    YearlyDeposit = CDec(dr("CurrentYearDeposit"))
                End If
                Dim SlotFound As Boolean = False
                ' Looks through the pairs Balance1/Year1 to Balance20/Year20 for the first pair
                ' whose balance and year are both 0 or null. For example, with pairs 1 and 2
                ' filled and pair 3 null, a deposit of 1200 goes to Balance3 and CurrentYear to
                ' Year3. A pair with balance 0 but a nonzero year is taken as used and skipped.
                For i As Integer = 1 To 20
                    If IsDBNull(dr("Balance" & i)) Then
                        BalInDB = 0
                    Else
                        BalInDB = CDec(dr("Balance" & i))
                    End If
                    If IsDBNull(dr("Year" & i)) Then
                        YearInDB = 0
                    Else
                        YearInDB = CInt(dr("Year" & i))
                    End If
                    If BalInDB = 0 AndAlso YearInDB = 0 Then
                        dr("Balance" & i) = YearlyDeposit
                        dr("Year" & i) = CurrentYear
                        SlotFound = True
                        Exit For
                    End If
                Next i
                ' The reset runs after the slot search, so the value copied into the slot is
                ' the amount from before the reset. With no free slot the amount is kept.
                If SlotFound Then dr("CurrentYearDeposit") = 0
                ' Set for each row, whether or not a free slot was found.
                dr("AvailableDeposit") = MaxDepositAmount
            Next
            ' Return value is whatever the data layer's save reports for the whole table.
            SetBalanceForYearEndProcess = objData.InsertUpdateRecord(rsMain)
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetBalanceForYearEndProcess", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The disposing argument does not change what runs; the cleanup clears the table's rows,
    ''' disposes it and drops the reference.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs the cleanup once and tells the garbage collector not to run a finalizer for this
    ''' object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
