' Wraps one loan repayment schedule row (a single instalment of an account) for the business
' layer. The row is held in the single-row DataTable rsMain and mirrored in typed properties.
' GetRecord loads the table through dLoanRepaymentsSchedule and copies row 0 into the properties
' with FillProperties. InsertUpdateRecord copies the properties back with FillRs, saves the table
' and reloads the properties. The other methods either hand straight through to the data class or
' walk a list of instalments, spreading a transaction amount across them by credited amount and
' paid date, or taking it back off. Errors in the data-facing methods are rethrown through
' LANVOVEXError, tagged with the procedure name and g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bLoanRepaymentsSchedule
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Set on the first Dispose call so that later calls skip the cleanup.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Passed to LANVOVEXError in each catch block to identify this module as the source of the
    ''' error.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanRepaymentsSchedule"
    Public Event NotifyMessage(ByVal pMsg As String)

#Region " Class Properties "
    Private mvarBranchCode As Int32
    Private mvarAcno As Double
    Private mvarSerialNo As Int32
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value when the column is null, which a Date property
    ''' could not.
    ''' </summary>
    Private mvarInstalmentDate As Object
    Private mvarAmount As Decimal
    Private mvarBalancePrincipal As Decimal
    Private mvarOverdueOnDueDate As Decimal
    ''' <summary>
    ''' Object for the same reason as InstalmentDate; FillRs turns Nothing into DBNull.Value for
    ''' this column only.
    ''' </summary>
    Private mvarPaymentDate As Object
    Private mvarInstalmentType As Int16
    Private mvarActiveIndicator As Int16
    Private mvarNumberOfInst As Int16
    Private mvarInstFreq As Int16
    Private mvarStatus As Int16
    Private mvarOperator As Integer
    Private mvarinterest As Decimal
    Private mvarCreditAmount As Decimal
    Private mvarRepaySchdNo As Int16
    Private mvarPrincipleBreakUp As Decimal
    ''' <summary>
    ''' Neither FillProperties nor FillRs maps this public field, so setting it has no effect on the
    ''' saved row.
    ''' </summary>
    Public DebitIntRateAppl As Decimal
    Private mvarIntAppAmt As Decimal

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Int32)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property SerialNo() As Int32
        Get
            SerialNo = mvarSerialNo
        End Get
        Set(ByVal value As Int32)
            mvarSerialNo = value
        End Set
    End Property

    Public Property InstalmentDate() As Object
        Get
            InstalmentDate = mvarInstalmentDate
        End Get
        Set(ByVal value As Object)
            mvarInstalmentDate = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property BalancePrincipal() As Decimal
        Get
            BalancePrincipal = mvarBalancePrincipal
        End Get
        Set(ByVal value As Decimal)
            mvarBalancePrincipal = value
        End Set
    End Property

    Public Property OverdueOnDueDate() As Decimal
        Get
            OverdueOnDueDate = mvarOverdueOnDueDate
        End Get
        Set(ByVal value As Decimal)
            mvarOverdueOnDueDate = value
        End Set
    End Property

    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal value As Object)
            mvarPaymentDate = value
        End Set
    End Property

    Public Property InstalmentType() As Int16
        Get
            InstalmentType = mvarInstalmentType
        End Get
        Set(ByVal value As Int16)
            mvarInstalmentType = value
        End Set
    End Property

    Public Property ActiveIndicator() As Int16
        Get
            ActiveIndicator = mvarActiveIndicator
        End Get
        Set(ByVal value As Int16)
            mvarActiveIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column in both FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property
    Public Property interest() As Decimal
        Get
            interest = mvarinterest
        End Get
        Set(ByVal value As Decimal)
            mvarinterest = value
        End Set
    End Property
    Public Property CreditAmount() As Decimal
        Get
            CreditAmount = mvarCreditAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCreditAmount = value
        End Set
    End Property
    Public Property NumberOfInst() As Int16
        Get
            NumberOfInst = mvarNumberOfInst
        End Get
        Set(ByVal value As Int16)
            mvarNumberOfInst = value
        End Set
    End Property

    Public Property InstFreq() As Int16
        Get
            InstFreq = mvarInstFreq
        End Get
        Set(ByVal value As Int16)
            mvarInstFreq = value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Int16)
            mvarStatus = value
        End Set
    End Property

    Public Property RepaySchdNo() As Int16
        Get
            RepaySchdNo = mvarRepaySchdNo
        End Get
        Set(ByVal value As Int16)
            mvarRepaySchdNo = value
        End Set
    End Property

    Public Property PrincipleBreakUp() As Decimal
        Get
            PrincipleBreakUp = mvarPrincipleBreakUp
        End Get
        Set(ByVal value As Decimal)
            mvarPrincipleBreakUp = value
        End Set
    End Property

    Public Property IntAppAmt() As Decimal
        Get
            IntAppAmt = mvarIntAppAmt
        End Get
        Set(ByVal value As Decimal)
            mvarIntAppAmt = value
        End Set
    End Property

#End Region

#Region " Class Methods "
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numeric columns become 0, while null date
    ''' columns stay DBNull.Value. The table must hold at least one row, so GetRecord calls this
    ''' only after checking the row count. IIf reads both branches, and the Object result is
    ''' converted implicitly to each property's type.
    ''' </summary>
    Private Sub FillProperties()
        Dim iProcName As String = "FillProperties"

        Try
            With Me
                .BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
                .Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
                .SerialNo = IIf(IsDBNull(rsMain.Rows(0)("SerialNo")), 0, rsMain.Rows(0)("SerialNo"))
                .InstalmentDate = IIf(IsDBNull(rsMain.Rows(0)("InstalmentDate")), DBNull.Value, rsMain.Rows(0)("InstalmentDate"))
                .Amount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))
                .BalancePrincipal = IIf(IsDBNull(rsMain.Rows(0)("BalancePrincipal")), 0, rsMain.Rows(0)("BalancePrincipal"))
                .OverdueOnDueDate = IIf(IsDBNull(rsMain.Rows(0)("OverdueOnDueDate")), 0, rsMain.Rows(0)("OverdueOnDueDate"))
                .PaymentDate = IIf(IsDBNull(rsMain.Rows(0)("PaymentDate")), DBNull.Value, rsMain.Rows(0)("PaymentDate"))
                .InstalmentType = IIf(IsDBNull(rsMain.Rows(0)("InstalmentType")), 0, rsMain.Rows(0)("InstalmentType"))
                .ActiveIndicator = IIf(IsDBNull(rsMain.Rows(0)("ActiveIndicator")), 0, rsMain.Rows(0)("ActiveIndicator"))
                .Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
                .Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
                ' From here on the backing fields are assigned directly, which has the same effect
                ' as using the properties since their setters only store the value.
                mvarinterest = IIf(IsDBNull(rsMain.Rows(0)("Interest")), 0, rsMain.Rows(0)("Interest"))
                mvarCreditAmount = IIf(IsDBNull(rsMain.Rows(0)("CreditAmount")), 0, rsMain.Rows(0)("CreditAmount"))
                mvarRepaySchdNo = IIf(IsDBNull(rsMain.Rows(0)("RepaySchdNo")), 0, rsMain.Rows(0)("RepaySchdNo"))
                mvarPrincipleBreakUp = IIf(IsDBNull(rsMain.Rows(0)("PrincipleBreakUp")), 0, rsMain.Rows(0)("PrincipleBreakUp"))
                mvarIntAppAmt = IIf(IsDBNull(rsMain.Rows(0)("IntAppAmt")), 0, rsMain.Rows(0)("IntAppAmt"))
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every mapped property into row 0 of rsMain and keeps that row in the class-level dr.
    ''' It is the reverse of FillProperties and must be kept column-for-column in step with it.
    ''' </summary>
    Private Sub FillRs()
        Dim iProcName As String = "FillRs"
        Try
            dr = rsMain.Rows(0)
            With Me
                dr("BranchCode") = BranchCode
                dr("Acno") = Acno
                dr("SerialNo") = SerialNo
                dr("InstalmentDate") = InstalmentDate
                dr("Amount") = Amount
                dr("BalancePrincipal") = BalancePrincipal
                ' A zero overdue amount is stored as null, so a null read back as 0 by
                ' FillProperties and saved again stays null.
                dr("OverdueOnDueDate") = IIf(OverdueOnDueDate = 0, DBNull.Value, OverdueOnDueDate)
                ' Only Nothing is converted; a DBNull.Value loaded by FillProperties passes
                ' through as is. InstalmentDate gets no such conversion.
                dr("PaymentDate") = IIf(IsNothing(PaymentDate), DBNull.Value, PaymentDate)
                dr("InstalmentType") = InstalmentType
                dr("ActiveIndicator") = ActiveIndicator
                dr("Operator") = Operator_Renamed
                dr("Status") = Status
                dr("Interest") = mvarinterest
                dr("CreditAmount") = mvarCreditAmount
                dr("RepaySchdNo") = RepaySchdNo
                dr("PrincipleBreakUp") = PrincipleBreakUp
                dr("IntAppAmt") = IntAppAmt
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for the account and instalment number. It
    ''' returns True and refreshes the properties when a row exists. On an empty result it returns
    ''' False, rsMain becomes the empty table and the properties keep their earlier values. The
    ''' lookup is always called with Nothing as its third argument.
    ''' </summary>
    Public Function GetRecord(ByRef pAcNo As Double, ByRef pInstalmentNo As Int16, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "GetRecord"
        Try
            objData = New dLoanRepaymentsSchedule
            rsMain = objData.GetRecord(pAcNo, pInstalmentNo, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new row when no table is loaded yet or when the mode is Insert. Otherwise it
    ''' updates row 0 of the table last loaded by GetRecord. After the save, FillProperties reloads
    ''' from row 0, so the properties match the table as it stands after the data call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "InsertUpdateRecord"

        Try
            objData = New dLoanRepaymentsSchedule
            ' GetRecord(0, 0) reloads rsMain to get the table structure and a new row is added to
            ' it. FillRs writes to Rows(0), which is that new row only when the lookup returned no
            ' rows. Insert mode discards any record loaded earlier.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            FillProperties()
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the account unchanged; rsMain and the properties are not
    ''' touched.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double) As DataTable
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "GetList"

        Try
            objData = New dLoanRepaymentsSchedule
            GetList = objData.GetList(pAcNo)
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the instalment, marks its row deleted and saves the table, so the delete goes through
    ''' the same InsertUpdateRecord call used for saves. It returns False when the instalment is not
    ''' found or the save reports failure. Afterwards rsMain holds the deleted row.
    ''' </summary>
    Public Function DeleteInstallmentNo(ByVal Acno As Double, ByVal iSrNo As Short) As Boolean
        Dim iProcName As String = "DeleteInstallmentNo"
        Dim objData As dLoanRepaymentsSchedule
        Try
            objData = New dLoanRepaymentsSchedule
            If GetRecord(Acno, iSrNo) Then
                rsMain.Rows(0).Delete()
                If objData.InsertUpdateRecord(rsMain) Then DeleteInstallmentNo = True
            End If
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies pTrnAmount to the listed instalments in row order, where each instalment's
    ''' outstanding part is Amount minus CreditAmount. Example: for 1500 over rows (Amount 1000,
    ''' Credit 200) then (1000, 0), the first row is credited to 1000 and marked fully paid with 700
    ''' left. The second row is credited 700, is not fully paid, and the function returns True.
    ''' </summary>
    Public Function MarkPaidDateByTrn(ByVal pAcNo As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal, ByVal pMarkPaidDate As Object, Optional ByVal pTrnAuto As Int32 = 0, Optional pMarkCFARepay As Boolean = False) As Boolean
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "MarkPaidDateByTrn"
        Dim rsRepay As DataTable
        Dim lAmount As Decimal = 0
        Dim lCreditAmount As Decimal = 0
        Dim lDifferenceAmount As Decimal = 0
        Dim lTotalTrnAmount As Decimal = 0
        Dim dr As DataRow
        Dim flgmarkpaid As Boolean = False
        Try
            objData = New dLoanRepaymentsSchedule
            ' The CFA flag only switches which list query is used and adds the extra per-row
            ' update below.
            If pMarkCFARepay = True Then
                rsRepay = objData.GetListToMarkPaidDateByTrnForCFA(pAcNo, pTrnAmount, pInstlAmt)
            Else
                rsRepay = objData.GetListToMarkPaidDateByTrn(pAcNo, pTrnAmount, pInstlAmt)
            End If

            If rsRepay.Rows.Count > 0 Then
                lTotalTrnAmount = pTrnAmount
                For Each dr In rsRepay.Rows
                    lAmount = IIf(IsDBNull(dr("Amount")), 0, dr("Amount"))
                    lCreditAmount = IIf(IsDBNull(dr("CreditAmount")), 0, dr("CreditAmount"))
                    lDifferenceAmount = lAmount - lCreditAmount

                    ' Outstanding exceeds what is left, so the remainder is credited as a partial
                    ' payment and used up.
                    If lDifferenceAmount > lTotalTrnAmount Then
                        lCreditAmount = lCreditAmount + lTotalTrnAmount 'Update this amount which we are subtracting from difference amount
                        lTotalTrnAmount = 0
                    Else
                        ' The whole outstanding part fits, so the instalment is credited to its
                        ' full Amount and the remainder is reduced by the outstanding part.
                        lCreditAmount = lAmount
                        lTotalTrnAmount = lTotalTrnAmount - lDifferenceAmount
                    End If
                    'Update LoanRepaymentSchedule Table again Mark the paid date
                    flgmarkpaid = objData.UpdateLoanSchdDetails(pAcNo, dr("SerialNo"), lCreditAmount, pMarkPaidDate, IIf(lCreditAmount = lAmount, True, False))

                    ' Called for each instalment touched, with the full pTrnAmount rather than the
                    ' part applied to that row; its result is not checked.
                    If pMarkCFARepay = True Then
                        objData.UPDATECFARepayTRN(pAcNo, dr("SerialNo"), pTrnAmount, pMarkPaidDate, pTrnAuto)
                    End If

                    ' Stops at the first failed update. Rows updated before it keep their changes,
                    ' because each is a separate data call.
                    If flgmarkpaid = False Then
                        MarkPaidDateByTrn = False
                        Exit Function
                    End If
                    ' Ends as soon as the amount is used up, so later instalments in the list are
                    ' not touched.
                    If lTotalTrnAmount <= 0 Then
                        MarkPaidDateByTrn = True
                        Exit Function
                    End If
                Next
            End If
            objData = Nothing
            ' Reached when the list is empty (False) or the amount outlasts the list, in which
            ' case the result is that of the last row's update.
            MarkPaidDateByTrn = flgmarkpaid
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            rsRepay = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes pTrnAmount back off the listed instalments in row order and clears PaymentDate on
    ''' every row it touches, including rows that are only partly reduced. All changes are saved
    ''' with one InsertUpdateRecord call on the whole list. Example: 500 over credits 300 then 400
    ''' leaves 0 then 200. An empty list returns False without saving.
    ''' </summary>
    Public Function UnMarkPaidDateByTrn(ByVal pAcNo As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal) As Boolean
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "UnMarkPaidDateByTrn"
        Dim rsRepay As DataTable
        Dim lCreditAmount As Decimal
        Dim dr As DataRow
        Try
            objData = New dLoanRepaymentsSchedule
            rsRepay = objData.GetListToUnMarkPaidDateByTrn(pAcNo, pTrnAmount, pInstlAmt)
            If rsRepay.Rows.Count > 0 Then
                For Each dr In rsRepay.Rows
                    ' Rows after the amount is exhausted are left unchanged; pTrnAmount is ByVal,
                    ' so reducing it here does not affect the caller.
                    If pTrnAmount <= 0 Then Exit For
                    lCreditAmount = IIf(IsDBNull(dr("CreditAmount")), 0, dr("CreditAmount"))
                    If lCreditAmount > pTrnAmount Then
                        dr("CreditAmount") = lCreditAmount - pTrnAmount
                        dr("PaymentDate") = DBNull.Value
                        pTrnAmount = 0
                    Else
                        dr("CreditAmount") = 0
                        dr("PaymentDate") = DBNull.Value
                        pTrnAmount = pTrnAmount - lCreditAmount
                    End If
                Next
                UnMarkPaidDateByTrn = objData.InsertUpdateRecord(rsRepay)
            End If
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            rsRepay = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Hands straight through to the data layer with the account and the instalment number to start
    ''' from.
    ''' </summary>
    Public Function DeleteExistingSchd(ByVal pAcno As Double, ByVal pFromInstNo As Long) As Boolean
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "DeleteExistingSchd"

        Try
            objData = New dLoanRepaymentsSchedule
            DeleteExistingSchd = objData.DeleteExistingSchd(pAcno, pFromInstNo)
            objData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        End Try
    End Function

    ' notice the use of the overloads keyword here to overload a existing
    ' procedure instead of using the shadows keyword to shadow the method
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Runs the shared cleanup before telling the GC to skip finalization.
        Dispose(True)

        ' tell the GC that the Finalize process no longer needs
        ' to be run for this object.

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears and disposes rsMain once, then drops the table and row references. The disposing
    ''' argument does not change what is done.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True

            ' shared cleanup logic here any unmanaged resources 
            If rsMain IsNot Nothing Then
                ' The row count is used as a Boolean, so any nonzero count clears the rows.
                If Me.rsMain.Rows.Count Then Me.rsMain.Rows.Clear()
                Me.rsMain.Dispose()
            End If
            Me.rsMain = Nothing
            Me.dr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The current instalment table is shared by GetRecord, FillProperties, FillRs,
    ''' InsertUpdateRecord, DeleteInstallmentNo and Dispose; dr is the row FillRs fills. The loops
    ''' in MarkPaidDateByTrn and UnMarkPaidDateByTrn use their own local dr instead.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    ''' <summary>
    ''' Hands straight through to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetListToGenerateDirectCFATrans(ByVal pActype As Integer, ByVal pWorkingdate As Object, ByVal pIsBorrowing As Boolean, Optional ByVal ForVoucher As Boolean = False, Optional ByVal mIsCustomerWise As Boolean = False, Optional ByVal pCustNo As Integer = 0) As DataTable
        Dim objData As dLoanRepaymentsSchedule
        Dim iProcName As String = "GetListToGenerateDirectCFATrans"

        Try
            objData = New dLoanRepaymentsSchedule
            GetListToGenerateDirectCFATrans = objData.GetListToGenerateDirectCFATrans(pActype, pWorkingdate, pIsBorrowing, ForVoucher, mIsCustomerWise, pCustNo)
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates the data object inside the Try, so a failure while creating it is also wrapped, and
    ''' returns the data layer's result directly.
    ''' </summary>
    Public Function UpdateCFARePayment(ByVal trnAuto As Long, ByVal branchCode As Short, ByVal acNo As Long, ByVal trnDate As Date, ByVal amount As Decimal, ByVal balanceInstAmt As Decimal, ByVal opr As Short, ByVal iTrnDate As Date) As Boolean
        Dim iProcName As String = "UpdateCFARePayment"
        Try
            Dim objData As New dLoanRepaymentsSchedule
            Return objData.UpdateCFARePayment(trnAuto, branchCode, acNo, trnDate, amount, balanceInstAmt, opr, iTrnDate)
        Catch myError As Exception
            Throw LANVOVEXError(myError, iProcName, g_modName)
        End Try
    End Function
#End Region
End Class
