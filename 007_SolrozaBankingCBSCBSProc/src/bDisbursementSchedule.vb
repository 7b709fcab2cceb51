' Holds one row of a loan account's disbursement schedule, loaded into private fields by GetRecord
' through FillProperties and written back through FillRs and the data-layer InsertUpdateRecord.
' The validation methods sum the scheduled amounts held in a bDisbursementColl and compare them
' with the account's limit or drawing power, putting messages in ErrorStr. Other methods walk
' schedule rows returned by the data layer, spread an amount over them as used amount, or take
' used or actual amounts back off them, then save the whole table. GenerateDisbVoucher builds and
' passes the daily-transaction vouchers for a disbursement. rsMain is the shared state: GetRecord
' replaces it, and InsertUpdateRecord and ReverseDisbSchdCorrDetails edit its first row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDisbursementSchedule
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so every wrapped exception names this class
    ''' and the failing method.
    ''' </summary>
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bDisbursementSchedule"
    Private mvarAcno As Double
    Private mvarDisbNo As Short
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value, which FillProperties stores when the column is
    ''' null. DisbDate and ActualDate are the only fields that keep null; the other fields turn null
    ''' into 0.
    ''' </summary>
    Private mvarDisbDate As Object
    Private mvarDisbAmount As Decimal
    Private mvarActualDate As Object
    Private mvarActualAmount As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarBranchCode As Integer
    Private mvarStatus As Short
    ''' <summary>
    ''' UpdateUsedAmountInSchd raises the column of this name row by row up to ActualAmount.
    ''' ReverseUsedAmtInSchd lowers it row by row down to zero.
    ''' </summary>
    Private mvarUsedAmount As Decimal
    Private mvarNoFurtherDisb As Short
    ''' <summary>
    ''' Filled by GetRecord. FillProperties and FillRs only touch Rows(0), so it must hold at least
    ''' one row before they run. With no rows, Rows(0) throws and the error is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private rsMain As New DataTable
    '--------------- Used in Browse Disbursement
    Public Disbursement As New bDisbursementColl 'Disbursement Schedule for the Acno
    'Below properties Used in Browse Disbursement.
    Public Name As String 'acc name
    Public CurrencyCode, AlphaCode As String
    Public Principle As Decimal                           'Loan Amount
    Public LimitAmt As Decimal
    ''' <summary>
    ''' Set only by IsValidNewDisbMain from the account master. IsValidNewDisbursement checks the
    ''' running total against it, so if that call was skipped it stays 0 and any positive total
    ''' fails.
    ''' </summary>
    Public DrawingPower As Decimal
    '----------------------------------------------------------
    Public ErrorStr As String
    '******************************************************************************
    'Properties exposed by this class
    '******************************************************************************
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DisbNo() As Short
        Get
            DisbNo = mvarDisbNo
        End Get
        Set(ByVal Value As Short)
            mvarDisbNo = Value
        End Set
    End Property

    Public Property DisbDate() As Object
        Get
            DisbDate = mvarDisbDate
        End Get
        Set(ByVal Value As Object)
            mvarDisbDate = Value
        End Set
    End Property

    Public Property DisbAmount() As Decimal
        Get
            DisbAmount = mvarDisbAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDisbAmount = Value
        End Set
    End Property

    Public Property ActualDate() As Object
        Get
            ActualDate = mvarActualDate
        End Get
        Set(ByVal Value As Object)
            mvarActualDate = Value
        End Set
    End Property

    Public Property ActualAmount() As Decimal
        Get
            ActualAmount = mvarActualAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarActualAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column. FillRs writes 0 as DBNull and FillProperties reads DBNull
    ''' back as 0, so 0 means no operator both ways.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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

    Public Property UsedAmount() As Decimal
        Get
            UsedAmount = mvarUsedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedAmount = Value
        End Set
    End Property

    Public Property NoFurtherDisb() As Short
        Get
            NoFurtherDisb = mvarNoFurtherDisb
        End Get
        Set(ByVal Value As Short)
            mvarNoFurtherDisb = Value
        End Set
    End Property

    '******************************************************************************
    'Other Private Functions
    '******************************************************************************
    Private Sub FillProperties()
        Try
            With rsMain

                ' Each column falls back to 0, or to DBNull for the two dates. IIf evaluates both
                ' branches, so every named column must exist in the row even when it is null. With
                ' Option Strict Off, the Object result is converted implicitly to each property's
                ' type.
                Me.BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Me.Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                Me.DisbNo = IIf(IsDBNull(.Rows(0)("DisbNo")), 0, .Rows(0)("DisbNo"))
                Me.DisbDate = IIf(IsDBNull(.Rows(0)("DisbDate")), System.DBNull.Value, .Rows(0)("DisbDate"))
                Me.DisbAmount = IIf(IsDBNull(.Rows(0)("DisbAmount")), 0, .Rows(0)("DisbAmount"))
                Me.ActualDate = IIf(IsDBNull(.Rows(0)("ActualDate")), System.DBNull.Value, .Rows(0)("ActualDate"))
                Me.ActualAmount = IIf(IsDBNull(.Rows(0)("ActualAmount")), 0, .Rows(0)("ActualAmount"))
                Me.Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Me.Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Me.UsedAmount = IIf(IsDBNull(.Rows(0)("UsedAmount")), 0, .Rows(0)("UsedAmount"))
                Me.NoFurtherDisb = IIf(IsDBNull(.Rows(0)("NoFurtherDisb")), 0, .Rows(0)("NoFurtherDisb"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain

                ' The reverse of FillProperties. Acno, Operator and Supervisor turn 0 into DBNull.
                ' DisbNo is not written, so the row keeps the DisbNo it already had, or the new
                ' row's default.
                .Rows(0)("BranchCode") = Me.BranchCode
                .Rows(0)("Acno") = IIf(Me.Acno = 0, System.DBNull.Value, Me.Acno)
                .Rows(0)("DisbDate") = FormatDateForDB(Me.DisbDate)
                .Rows(0)("DisbAmount") = Me.DisbAmount
                .Rows(0)("ActualDate") = FormatDateForDB(Me.ActualDate)
                .Rows(0)("ActualAmount") = Me.ActualAmount
                .Rows(0)("Operator") = IIf(Me.Operator_Renamed = 0, System.DBNull.Value, Me.Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Me.Supervisor = 0, System.DBNull.Value, Me.Supervisor)
                .Rows(0)("Authorised") = Me.Authorised
                .Rows(0)("Status") = Me.Status
                ' Writes the backing field directly; it holds the same value as the UsedAmount
                ' property.
                .Rows(0)("UsedAmount") = Me.mvarUsedAmount
                .Rows(0)("NoFurtherDisb") = Me.NoFurtherDisb
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub


    '******************************************************************************
    'Methods exposed by this class
    '******************************************************************************
    Private Sub Class_Initialize_Renamed()
        Try
            ' Runs from the constructor after the base class is built, so each instance starts
            ' with its own empty collection.
            Disbursement = New bDisbursementColl            'Initialize object reference
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub
    '''Without using Shared Contructor, VB.NET making default contructor to Nothing(Blank)
    '''So need explixit Const. 
    Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Returns True and fills the properties only when the data layer returns at least one row.
    ''' Otherwise it returns False and leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByRef dblAcNo As Double, ByRef iDisbursementNo As Short, Optional ByVal dt As System.Data.DataTable = Nothing) As Boolean
        Dim MyRs As New dDisbursementSchedule
        Try
            MyRs = New dDisbursementSchedule
            ' rsMain is replaced even by an empty table, so a miss leaves InsertUpdateRecord in
            ' update mode with no row to fill.
            rsMain = MyRs.GetRecord(dblAcNo, iDisbursementNo, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            MyRs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim dr As DataRow
        Dim MyData As New dDisbursementSchedule

        Try
            MyData = New dDisbursementSchedule

            ' The plain Or evaluates both sides. A fresh row is built when no table is loaded or
            ' when inserting; in update mode the row from the last GetRecord is reused.
            If rsMain Is Nothing Or _
                UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Both keys are passed as 0. The table this returns becomes rsMain and supplies
                ' the columns for NewRow. The added row then gives FillRs its Rows(0).
                GetRecord(Nothing, Nothing)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            '--- Rowcount must be one
            FillRs()

            ' Returns the data layer's result. The properties are refreshed only on success, so a
            ' failed save leaves them as the caller set them.
            InsertUpdateRecord = MyData.InsertUpdateRecord(rsMain)
            MyData = Nothing

            If InsertUpdateRecord Then
                FillProperties() 'Fills back. (to get new documentno)
            End If
            Return InsertUpdateRecord

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function IsValid() As Boolean
        Dim DbAccounts As New bAccounts
        Dim DBDisbSumAmt As Decimal
        Dim lnIDisbNo As Short
        Dim DbAccountsMaster As New bAccountMaster

        Try

            DbAccounts = New bAccounts
            DbAccountsMaster = New bAccountMaster
            ' A missing account, a non-loan account and a total over the limit each set their own
            ' message. Each then jumps to NoUpdate, skipping IsValid = True, so the function
            ' returns False.
            If DbAccounts.GetRecord(mvarAcno, 0, 0, 0, True, True) Then

                'Check if the A/c is a loan account
                If DbAccounts.BaseType = 5 Then
                    'Now check Sum of all the disbursement amounts are not greater than the drawing power
                    For lnIDisbNo = 1 To Disbursement.Count
                        ' The collection is 1-based. Example: entries of 40,000 and 70,000 total
                        ' 110,000; against a Limit of 100,000 the check below fails with Msg0581.
                        DBDisbSumAmt = DBDisbSumAmt + Disbursement.Item(lnIDisbNo).DisbAmount
                    Next
                    DbAccountsMaster.GetRecord(mvarAcno, True)
                    ' Compares the total with the account master's Limit; IsValidNewDisbursement
                    ' compares its total with DrawingPower instead.
                    If DBDisbSumAmt > DbAccountsMaster.Limit Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0581")
                        GoTo NoUpdate
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0582")
                    GoTo NoUpdate
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0583")
                GoTo NoUpdate
            End If
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try

' Reached only on failure, so the function's default False is returned.
NoUpdate:
    End Function
    ''' <summary>
    ''' Passes the account number straight to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetList(ByVal Acno As Double) As DataTable
        Dim mrs As New dDisbursementSchedule
        Try
            mrs = New dDisbursementSchedule
            GetList = mrs.GetList(Acno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the account number straight to the data layer and returns its result.
    ''' </summary>
    Public Function RemoveContents(ByVal AcnoID As Double) As Boolean
        Dim src As New dDisbursementSchedule
        Try
            src = New dDisbursementSchedule
            RemoveContents = src.RemoveContents(AcnoID)

            src = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Function
    Public Function IsValidNewDisbursement() As Boolean


        Dim LounNum As Short
        Dim SumAmount As Decimal
        Dim dr As DataRow
        Dim DateDisbursementAmount As Date
        ' A Date literal with no date part, so the date is the earliest Date value. With no stored
        ' entries, any real DisbDate passes the date check at the end.
        Dim DateDisbursementDate As Date = #12:00:00 AM#
        Dim Flag As Boolean
        Dim ErrorStr As String

        ' Starts True. Each failed check sets it False and appends a message ending in "|" to
        ' Me.ErrorStr, so one call reports every failure. Me.ErrorStr is appended to, not cleared,
        ' so earlier text stays in front.
        IsValidNewDisbursement = True
        Try
            Disbursement = New bDisbursementColl
            ' Reloads the stored schedule for Me.Acno, replacing whatever the collection held.
            Disbursement.GetRecords((Me.Acno))


            If Disbursement.Count > 0 Then  ' if record is present
                For LounNum = 1 To Me.Disbursement.Count
                    If LounNum > 1 Then
                        ' Stored dates must strictly increase. Example: entries 1 and 2 both dated
                        ' 1 March flag entry 2, and its number is formatted into Msg0584.
                        If CDate(Disbursement.Item(LounNum).DisbDate) <= CDate(Disbursement.Item(LounNum - 1).DisbDate) Then
                            IsValidNewDisbursement = False
                            Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0584"), LounNum) & "|"
                        End If
                    End If
                    SumAmount = SumAmount + Disbursement.Item(LounNum).DisbAmount

                    If LounNum = Me.Disbursement.Count Then
                        ' Keeps the date of the last entry in collection order. The new DisbDate
                        ' must come after it.
                        DateDisbursementDate = Disbursement.Item(LounNum).DisbDate
                    End If
                Next
            End If
            ' The new amount counts toward the total. Example: stored 60,000 + 30,000, new 20,000
            ' gives 110,000; with DrawingPower 100,000 this fails with Msg0585.
            SumAmount = SumAmount + Me.DisbAmount
            If SumAmount > Me.DrawingPower Then
                IsValidNewDisbursement = False
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0585") & "|"
            End If
            'Check for privious disbursement date
            If CDate(Me.DisbDate) <= DateDisbursementDate Then
                IsValidNewDisbursement = False
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0586") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidNewDisbursement", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Meant to run before IsValidNewDisbursement. It fills Name, CurrencyCode and AlphaCode, and
    ''' on the success path Principle, LimitAmt and DrawingPower. Unlike that method, it replaces
    ''' ErrorStr rather than appending.
    ''' </summary>
    Public Function IsValidNewDisbMain(ByVal pAcNo As Long, ByVal pBranchId As Integer) As Boolean
        Dim Accounts As New bAccounts
        Dim DBDisbSumAmt As Decimal
        Dim lnCount As Short

        Try
            IsValidNewDisbMain = True
            Accounts = New bAccounts

            If Accounts.GetRecord(pAcNo, Nothing, 0, 0, True, True) Then
                Me.Name = Accounts.Name
                Me.CurrencyCode = Accounts.CurrencyCode
                Me.AlphaCode = Accounts.AccountType.AlphaCode
                If Accounts.BaseType <> BaseAccountTypeEnum.Loan Then
                    IsValidNewDisbMain = False
                    Me.ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0587") & "|"
                Else
                    ' The account's branch, as given by gBranchCode, must equal pBranchId before
                    ' the account's own validity is checked.
                    If gBranchCode(pAcNo) <> pBranchId Then
                        IsValidNewDisbMain = False
                        Me.ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0588") & "|"
                    ElseIf Not Accounts.IsValidAccount Then
                        IsValidNewDisbMain = False
                        Me.ErrorStr = Accounts.ErrorStr
                    Else
                        Me.Principle = Accounts.LoanDetails.Principle
                        Me.LimitAmt = Accounts.AccountMaster.Limit
                        Me.DrawingPower = Accounts.AccountMaster.DrawingPower
                        Disbursement = New bDisbursementColl
                        Disbursement.GetRecords(pAcNo)

                        If Disbursement.Count > 0 Then
                            For lnCount = 1 To Disbursement.Count
                                DBDisbSumAmt = DBDisbSumAmt + Disbursement.Item(lnCount).DisbAmount
                            Next
                            ' Blocks new entries once the stored total reaches the drawing power,
                            ' equality included. Example: DrawingPower 100,000 with entries
                            ' totalling 100,000 fails, and the message shows both figures.
                            If Me.DrawingPower <= DBDisbSumAmt Then
                                IsValidNewDisbMain = False
                                Me.ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0589") & DBDisbSumAmt & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0590") & Me.DrawingPower & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0591") & "|"
                            End If
                        End If
                    End If
                End If
            Else
                IsValidNewDisbMain = False
                Me.ErrorStr = "Loan A/c not found|"
            End If
            Accounts = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidNewDisbMain", g_modName)
        End Try
    End Function

    Public Function UpdateUsedAmountInSchd(ByVal dblAcNo As Long, ByVal vrWorkingDate As Date, ByVal crUpdateAmount As Decimal) As Boolean
        Dim udAmount, UsedAmount As Decimal
        Dim rsDisbSchd As New DataTable
        Dim myDisbSchedule As New dDisbursementSchedule
        Dim dr As DataRow

        Try
            UpdateUsedAmountInSchd = True
            myDisbSchedule = New dDisbursementSchedule
            ' The rows come back in the order the data layer gives them, and the amount is spread
            ' over them in that order.
            rsDisbSchd = myDisbSchedule.GetRecordsForUsedAmtUpdation(dblAcNo, vrWorkingDate, Nothing, Nothing)
            If rsDisbSchd.Rows.Count <> 0 Then
                ' Fills each row's free room (ActualAmount minus UsedAmount) in turn. Example:
                ' rows (50,000 actual, 45,000 used) and (30,000, 0) with 12,000 to apply give row
                ' 1 5,000 to reach 50,000, then row 2 the remaining 7,000, then stop. Any amount
                ' beyond the total free room is dropped.
                UsedAmount = crUpdateAmount
                For Each dr In rsDisbSchd.Rows
                    ' A null UsedAmount is set to 0 first, so the subtraction and addition below
                    ' work on numbers.
                    If IsDBNull(dr("UsedAmount")) Then
                        dr("UsedAmount") = 0
                    End If

                    If UsedAmount = 0 Then
                        Exit For
                    ElseIf UsedAmount <= (dr("ActualAmount") - dr("UsedAmount")) Then
                        dr("UsedAmount") = dr("UsedAmount") + UsedAmount
                        Exit For
                    Else
                        UsedAmount = UsedAmount - (dr("ActualAmount") - dr("UsedAmount"))
                        dr("UsedAmount") = dr("ActualAmount")
                    End If
                Next
                ' Saves the whole table, rows left unchanged included, and returns the data
                ' layer's result. With no matching rows the function returns True and nothing is
                ' saved.
                UpdateUsedAmountInSchd = myDisbSchedule.InsertUpdateRecord(rsDisbSchd)
            Else
                myDisbSchedule = Nothing
                rsDisbSchd = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUsedAmountInSchd", g_modName)
        End Try
    End Function

    Public Function ReverseUsedAmtInSchd(ByVal dblAcNo As Long, ByVal vrWorkingDate As Date, ByVal crReverseAmount As Decimal) As Boolean
        Dim rvAmount, UsedAmount As Decimal
        Dim rsDisbSchd As New DataTable
        Dim myDisbSchedule As New dDisbursementSchedule
        Dim dr As DataRow

        Try
            ReverseUsedAmtInSchd = True
            myDisbSchedule = New dDisbursementSchedule
            ' Same fetch as UpdateUsedAmountInSchd, but with True as the third argument.
            rsDisbSchd = myDisbSchedule.GetRecordsForUsedAmtUpdation(dblAcNo, vrWorkingDate, True, Nothing)
            If rsDisbSchd.Rows.Count <> 0 Then
                ' Takes the amount off UsedAmount row by row, never below zero. Example: rows used
                ' 5,000 and 20,000, reversing 8,000, give row 1 0 with 3,000 left, then row 2
                ' 17,000.
                UsedAmount = crReverseAmount
                For Each dr In rsDisbSchd.Rows
                    If UsedAmount = 0 Then
                        Exit For
                    ElseIf UsedAmount <= dr("UsedAmount") Then
                        dr("UsedAmount") = dr("UsedAmount") - UsedAmount
                        Exit For
                    Else
                        UsedAmount = UsedAmount - dr("UsedAmount")
                        dr("UsedAmount") = 0
                    End If
                Next
                ReverseUsedAmtInSchd = myDisbSchedule.InsertUpdateRecord(rsDisbSchd)
            Else
                myDisbSchedule = Nothing
                rsDisbSchd = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseUsedAmtInSchd", g_modName)
        End Try
    End Function

    Public Function ReverseDisbAmountInSchd(ByVal dblAcNo As Double, ByVal crRevAmt As Decimal) As Boolean
        Dim rvAmount, UsedAmount As Decimal
        Dim myDisbSchedule As New dDisbursementSchedule
        Dim dr As DataRow
        Dim rsDisbSchd As New DataTable

        Try
            ReverseDisbAmountInSchd = True
            myDisbSchedule = New dDisbursementSchedule
            rsDisbSchd = myDisbSchedule.GetRecForDisbReversalEffects(dblAcNo, Nothing)
            If rsDisbSchd.Rows.Count <> 0 Then
                ' Reduces ActualAmount row by row. A row whose whole ActualAmount is taken,
                ' equality included, is set to 0 with a null ActualDate. Example: actuals 30,000
                ' and 50,000, reversing 40,000, give row 1 0 with no date and row 2 40,000.
                UsedAmount = crRevAmt
                For Each dr In rsDisbSchd.Rows
                    If UsedAmount = 0 Then
                        Exit For
                    ElseIf UsedAmount >= dr("ActualAmount") Then
                        UsedAmount = UsedAmount - dr("ActualAmount")
                        dr("ActualAmount") = 0
                        dr("ActualDate") = System.DBNull.Value
                    Else
                        dr("ActualAmount") = dr("ActualAmount") - UsedAmount
                        Exit For
                    End If
                Next
                ' The save result is not checked, so the function returns True unless an exception
                ' is thrown.
                myDisbSchedule.InsertUpdateRecord(rsDisbSchd)
            End If
            myDisbSchedule = Nothing
            rsDisbSchd = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseDisbAmountInSchd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Each history row gives Acno, FirstCode (used as the disbursement number), FieldCode (a
    ''' column ordinal in rsMain) and OldValue. Every matching row is restored and saved on its own.
    ''' Returns True, including when the history is empty.
    ''' </summary>
    Public Function ReverseDisbSchdCorrDetails(ByRef rsHist As DataTable) As Boolean
        Dim iCount As Short
        Dim mySchdRS As dDisbursementSchedule
        Dim mrsdr As DataRow
        Try
            mySchdRS = New dDisbursementSchedule
            ReverseDisbSchdCorrDetails = True
            If rsHist.Rows.Count <> 0 Then
                mySchdRS = New dDisbursementSchedule
                For Each mrsdr In rsHist.Rows

                    ' A schedule row that is not found is skipped. When found, rsMain holds it and
                    ' the loop below finds the column whose ordinal equals FieldCode. A FieldCode
                    ' past the last column changes nothing.
                    If Me.GetRecord(mrsdr("Acno"), mrsdr("FirstCode"), Nothing) Then
                        For iCount = 0 To rsMain.Columns.Count - 1
                            If mrsdr("FieldCode") = iCount Then
                                ' Appending "" turns a null OldValue into an empty string before
                                ' the case-insensitive test. "NEW RECORD" marks a row that the
                                ' change created, so the row is deleted instead of restored.
                                If UCase(mrsdr("OldValue") & "") = "NEW RECORD" Then
                                    rsMain.Rows(0).Delete()
                                Else
                                    rsMain.Rows(0).Item(iCount) = mrsdr("OldValue")
                                End If
                                mySchdRS.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next
                    End If
                Next
                ReverseDisbSchdCorrDetails = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseDisbSchdCorrDetails", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' The amount comes from GetMaxLoanDisbAmtForAllotment, and zero or less returns True with
    ''' no voucher. pDisbMode 1 posts one debit on the loan account, passed in one step. Any
    ''' other mode posts a transfer debit on the loan account, passed in two steps, then the
    ''' contra credit on pTrfAcNo. The passed loan debit is recorded on the schedule
    ''' (ActualAmount/ActualDate), so the amount is not paid out again. True once the vouchers
    ''' are saved; False when a PassTrn call fails.
    ''' </summary>
    Public Function GenerateDisbVoucher(ByVal pWorkingdate As Date, ByVal pLoanAcNo As Long, ByVal pTrfAcNo As Long, ByVal pDisbMode As Short, _
                       ByVal pOprId As Integer, ByVal pSprId As Integer, ByVal pTerminalId As Integer, ByVal pBranchId As Integer, ByVal PattArrApprChg1 As String, ByVal PattArrApprChg2 As String, ByVal cApprChg As Decimal, ByVal PattArrRiskFundAmt1 As String, ByVal PattArrRiskFundAmt2 As String, ByVal cRiskFundAmt As Decimal, ByVal ServiceTaxInfo As String) As Boolean
        Dim iBatchNumber, IScrollNo As Integer
        Dim myDailyTrn As bDailyTransactions
        Dim vrCurrentDate As Date
        Dim DbTrnObj As uDailyTransactions
        Dim dblDisbAmount As Decimal
        Try
            ' Only a positive amount leads to a voucher; zero or less returns True before any
            ' transaction object is made.
            dblDisbAmount = (New dDailytransactions).GetMaxLoanDisbAmtForAllotment(pLoanAcNo, pWorkingdate)
            If dblDisbAmount <= 0 Then
                GenerateDisbVoucher = True
                Exit Function
            End If
            myDailyTrn = New bDailyTransactions       'Instantiate the trn object
            If pDisbMode = 1 Then
                myDailyTrn.TrnDate = pWorkingdate
                myDailyTrn.CrDr = TransactionNatureEnum.Debit
                myDailyTrn.TrnType = 1
                myDailyTrn.AcType = Me(pLoanAcNo)
                myDailyTrn.AcNo = pLoanAcNo
                myDailyTrn.ChequeNumber = 0
                myDailyTrn.Amount = dblDisbAmount
                myDailyTrn.BranchCode = pBranchId
                myDailyTrn.OperatorID = pOprId
                myDailyTrn.EntryNode = pTerminalId
                myDailyTrn.Particulars = "Loan Disbursement For A/c : " & pLoanAcNo
                myDailyTrn.Authorised = 0
                myDailyTrn.AuthorisationNode = pTerminalId
                myDailyTrn.AuthorisationTime = Now
                myDailyTrn.VoucherTakenFrom = ModuleTypesEnum.LoanModule
                myDailyTrn.VoucherType = VoucherTypesEnum.Auto
                myDailyTrn.TrnProcessType = TransProcessEnum.Normal
                myDailyTrn.DepositNumber = 0
                myDailyTrn.SystemGenerated = 1
                ' Still 0 here in mode 1. In the transfer branch they are read back after the
                ' debit is saved, so the credit carries the same batch and scroll.
                myDailyTrn.TDBatchNumber = iBatchNumber
                myDailyTrn.ScrollID = IScrollNo
                myDailyTrn.ServiceTaxVoucherInfo = ServiceTaxInfo
                ' Built only when the transaction has no special object yet. The six values are
                ' joined with "|", for example "A|B|150|C|D|75". String.Concat with "" turns
                ' Nothing into "" so Trim does not fail.
                If myDailyTrn.MySplTrnObj Is Nothing Then
                    myDailyTrn.MySplTrnObj = New bTrnSpl
                    myDailyTrn.MySplTrnObj.Particulars = String.Concat(PattArrApprChg1, "").Trim & "|" & String.Concat(PattArrApprChg2, "").Trim & "|" & cApprChg & "|" & String.Concat(PattArrRiskFundAmt1, "").Trim & "|" & String.Concat(PattArrRiskFundAmt2, "").Trim & "|" & cRiskFundAmt
                End If
                ' If the insert fails, nothing is passed and the function returns its default
                ' False.
                If myDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    DbTrnObj = New uDailyTransactions
                    DbTrnObj.Accounts = New bAccounts
                    With DbTrnObj
                        .Supervisor = pSprId
                        .AuthorisationNode = pTerminalId
                        .AuthorisationTime = Now.TimeOfDay
                        .ModuleCode = 0
                        ' A failed pass exits with False before the schedule is updated.
                        If Not .PassTrn(pBranchId, myDailyTrn.TrnAuto, AuthoIDEnum.OneStep, False) Then
                            Exit Function
                        End If
                        myDailyTrn.UpdateDisbursementSchedule()
                        DbTrnObj = Nothing
                    End With
                    GenerateDisbVoucher = True
                End If
            Else
                myDailyTrn.TrnDate = pWorkingdate
                myDailyTrn.CrDr = TransactionNatureEnum.TransferDebit
                myDailyTrn.TrnType = 3                               '-Transfer
                myDailyTrn.AcType = Me(pLoanAcNo)
                myDailyTrn.AcNo = pLoanAcNo
                myDailyTrn.ChequeNumber = 0
                myDailyTrn.Amount = dblDisbAmount
                myDailyTrn.BranchCode = pBranchId
                myDailyTrn.OperatorID = pOprId
                myDailyTrn.EntryNode = pTerminalId
                myDailyTrn.Particulars = "Loan Disbursement to A/c : " & pTrfAcNo
                ' The voucher is in the branch's base currency; IsValid looks up the operator's
                ' passing level by it.
                myDailyTrn.CurrencyCode = gBranchBaseCurrency(pBranchId)
                myDailyTrn.Authorised = 0
                myDailyTrn.AuthorisationNode = pTerminalId
                myDailyTrn.AuthorisationTime = Now
                myDailyTrn.VoucherTakenFrom = ModuleTypesEnum.Advances
                myDailyTrn.VoucherType = VoucherTypesEnum.Auto
                myDailyTrn.TrnProcessType = TransProcessEnum.Normal
                myDailyTrn.DepositNumber = 0
                myDailyTrn.SystemGenerated = 1
                myDailyTrn.TDBatchNumber = iBatchNumber
                myDailyTrn.ScrollID = IScrollNo
                myDailyTrn.ServiceTaxVoucherInfo = ServiceTaxInfo
                If myDailyTrn.MySplTrnObj Is Nothing Then
                    myDailyTrn.MySplTrnObj = New bTrnSpl
                    myDailyTrn.MySplTrnObj.Particulars = String.Concat(PattArrApprChg1, "").Trim & "|" & String.Concat(PattArrApprChg2, "").Trim & "|" & cApprChg & "|" & String.Concat(PattArrRiskFundAmt1, "").Trim & "|" & String.Concat(PattArrRiskFundAmt2, "").Trim & "|" & cRiskFundAmt
                End If

                ' A debit that fails validation copies its message into ErrorStr and returns
                ' False; nothing is saved.
                If Not myDailyTrn.IsValid Then
                    Me.ErrorStr = myDailyTrn.ErrorStr
                    myDailyTrn = Nothing
                    GenerateDisbVoucher = False
                    Exit Function
                Else
                    '--Voucher Part
                    Dim mangerPrivilege As Boolean = True
                    If mangerPrivilege Then
                        If myDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ' Taken from the saved debit so that the contra credit below is posted
                            ' under the same batch and scroll.
                            iBatchNumber = myDailyTrn.TDBatchNumber
                            IScrollNo = myDailyTrn.ScrollID
                            DbTrnObj = New uDailyTransactions
                            DbTrnObj.Accounts = New bAccounts
                            With DbTrnObj
                                .Supervisor = pSprId
                                .AuthorisationNode = pTerminalId
                                .AuthorisationTime = Now.TimeOfDay
                                .ModuleCode = 0
                                If Not .PassTrn(pBranchId, myDailyTrn.TrnAuto, AuthoIDEnum.TwoStep, False) Then
                                    Exit Function
                                End If
                                myDailyTrn.UpdateDisbursementSchedule()
                                DbTrnObj = Nothing
                            End With
                        End If
                    End If
                End If
                ' The same transaction object is reused for the contra credit. Every posting field
                ' is set again, and the credit is marked authorised with the supervisor filled in.
                myDailyTrn.TrnDate = pWorkingdate
                myDailyTrn.CrDr = TransactionNatureEnum.Credit
                myDailyTrn.TrnType = 3
                myDailyTrn.AcType = Me(pTrfAcNo)
                myDailyTrn.AcNo = pTrfAcNo
                myDailyTrn.ChequeNumber = 0
                myDailyTrn.Amount = dblDisbAmount
                myDailyTrn.LedgerNumber = myDailyTrn.Accounts.Ledger
                myDailyTrn.BranchCode = pBranchId
                myDailyTrn.OperatorID = pOprId
                myDailyTrn.Supervisor = pSprId
                myDailyTrn.EntryNode = pTerminalId
                myDailyTrn.Particulars = "Loan Disbursement For A/c : " & pLoanAcNo
                myDailyTrn.Authorised = 1
                myDailyTrn.AuthorisationNode = pTerminalId
                myDailyTrn.AuthorisationTime = Now
                myDailyTrn.VoucherTakenFrom = ModuleTypesEnum.Advances
                myDailyTrn.VoucherType = VoucherTypesEnum.ContraVoucher
                myDailyTrn.TrnProcessType = TransProcessEnum.TransferVoucher
                myDailyTrn.DepositNumber = 0
                myDailyTrn.SystemGenerated = 1
                myDailyTrn.TDBatchNumber = iBatchNumber
                myDailyTrn.ScrollID = IScrollNo
                ' Cleared so that the credit does not carry the debit's service-tax information or
                ' charge particulars.
                myDailyTrn.ServiceTaxVoucherInfo = ""
                myDailyTrn.MySplTrnObj = Nothing
                '-- passing transaction
                GenerateDisbVoucher = myDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDisbVoucher", g_modName)
        Finally
            ' Runs on every exit, early Exit Function included. The IsValid failure path has
            ' already set the object to Nothing, so it is not disposed twice.
            If myDailyTrn IsNot Nothing Then
                myDailyTrn.Dispose()
                myDailyTrn = Nothing
            End If
        End Try
    End Function
End Class
