' Holds one employee row of a salary bag, loads it through three lookups into rsMain, checks it
' against the parent bag's employee and amount limits, and writes it back through the data class.
' The read methods fill the properties from row 0 of rsMain with FillProperties.
' InsertUpdateRecord runs IsValid, prepares rsMain, copies the properties into it with FillRs and
' saves. PostPayOrdersForSalaryBag posts pending rows in groups that share a debit account and
' branch. For each group it validates a debit voucher for the group total, then posts one pay
' order credit per employee and marks that row posted. After the group's last row it inserts the
' debit voucher for the amount actually credited. The private fields carry scroll, batch, running
' total and payer name from one call to the next during that loop.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Microsoft.VisualBasic
Imports System
Public Class bSalaryBagEmpTransactions : Inherits BusinessCommon
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarOrgCode As Short
    Private mvarDeptCode As Integer
    Private mvarBagRefNo As String
    Private mvarEmpCode As String
    Private mvarEmpName As String
    Private mvarSalaryAmt As Decimal
    Private mvarPayMode As Short
    Private mvarPaidBy As Integer
    Private mvarPaymentDate As Date
    Private mvarDailyAuto As Integer
    Private mvarParticulars As String
    Private mvarEntryDate As Date
    Private mvarEntryNode As Integer
    Private mvarStatus As Short
    ''' <summary>
    ''' Running total of pay orders inserted for the current debit group. PostPayorders adds to it,
    ''' and the closing PostDebitVoucher call uses it as the debit amount. It is reset whenever a
    ''' new group starts and after that closing voucher.
    ''' </summary>
    Private dblTotAmount As Double
    ''' <summary>
    ''' Scroll and batch identifiers returned by the first inserted voucher of a group. They are fed
    ''' into each later pay order and into the closing debit, so the whole group shares them. Both
    ''' are cleared once the group is closed.
    ''' </summary>
    Private intScrollID As Integer
    Private intTDBatchNumber As Integer
    ''' <summary>
    ''' Transaction id of the pay order just inserted, passed to UpdateStatusPosted. It is zeroed
    ''' before each pay order, so a row whose pay order is not inserted passes 0.
    ''' </summary>
    Private intDailyAuto As Integer
    ''' <summary>
    ''' Name of the current group's debit account, used as the remitter name on every pay order in
    ''' that group.
    ''' </summary>
    Private strDebitAcName As String

    ''' <summary>
    ''' Table whose row 0 backs the properties. The Get methods replace it, FillProperties reads it,
    ''' and FillRs writes into it before saving.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set only by IsValid when a check fails, so callers can show why InsertUpdateRecord returned
    ''' False.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError in every Catch block.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSalaryBagDetails"

    Public Property AutoId() As Integer
        Get
            AutoId = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property OrgCode() As Short
        Get
            OrgCode = mvarOrgCode
        End Get
        Set(ByVal Value As Short)
            mvarOrgCode = Value
        End Set
    End Property

    Public Property DeptCode() As Integer
        Get
            DeptCode = mvarDeptCode
        End Get
        Set(ByVal Value As Integer)
            mvarDeptCode = Value
        End Set
    End Property

    Public Property BagRefNo() As String
        Get
            BagRefNo = mvarBagRefNo
        End Get
        Set(ByVal Value As String)
            mvarBagRefNo = Value
        End Set
    End Property

    Public Property EmpCode() As String
        Get
            EmpCode = mvarEmpCode
        End Get
        Set(ByVal Value As String)
            mvarEmpCode = Value
        End Set
    End Property

    Public Property EmpName() As String
        Get
            EmpName = mvarEmpName
        End Get
        Set(ByVal Value As String)
            mvarEmpName = Value
        End Set
    End Property

    Public Property SalaryAmt() As Decimal
        Get
            SalaryAmt = mvarSalaryAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarSalaryAmt = Value
        End Set
    End Property

    Public Property PayMode() As Short
        Get
            PayMode = mvarPayMode
        End Get
        Set(ByVal Value As Short)
            mvarPayMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Also used as both operator and supervisor on every voucher that the posting methods create.
    ''' </summary>
    Public Property PaidBy() As Integer
        Get
            PaidBy = mvarPaidBy
        End Get
        Set(ByVal Value As Integer)
            mvarPaidBy = Value
        End Set
    End Property

    Public Property PaymentDate() As Date
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal Value As Date)
            mvarPaymentDate = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Also used as both entry and authorisation node on the posted vouchers.
    ''' </summary>
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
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

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so callers must first make sure the table has a
    ''' row. A DBNull becomes 0 or an empty string. The dates go through GetDateFromDB instead. With
    ''' Option Strict Off, the Object from IIf is converted to each property's type when it is
    ''' assigned.
    ''' </summary>
    Private Sub FillProperties()

        With rsMain
            AutoId = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            OrgCode = IIf(IsDBNull(.Rows(0).Item("OrgCode")), 0, .Rows(0).Item("OrgCode"))
            DeptCode = IIf(IsDBNull(.Rows(0).Item("DeptCode")), 0, .Rows(0).Item("DeptCode"))
            BagRefNo = IIf(IsDBNull(.Rows(0).Item("BagRefNo")), "", .Rows(0).Item("BagRefNo"))
            EmpCode = IIf(IsDBNull(.Rows(0).Item("EmpCode")), "", .Rows(0).Item("EmpCode"))
            EmpName = IIf(IsDBNull(.Rows(0).Item("EmpName")), "", .Rows(0).Item("EmpName"))
            SalaryAmt = IIf(IsDBNull(.Rows(0).Item("SalaryAmt")), 0, .Rows(0).Item("SalaryAmt"))
            PayMode = IIf(IsDBNull(.Rows(0).Item("PayMode")), 0, .Rows(0).Item("PayMode"))
            PaidBy = IIf(IsDBNull(.Rows(0).Item("PaidBy")), 0, .Rows(0).Item("PaidBy"))
            PaymentDate = GetDateFromDB(.Rows(0).Item("PaymentDate"))
            DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            EntryDate = GetDateFromDB(.Rows(0).Item("EntryDate"))
            EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
        End With
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties, turning 0 and empty strings into DBNull. For example, a
    ''' SalaryAmt of 0 is stored as NULL and reads back as 0. It writes only row 0, so rsMain must
    ''' already contain a row.
    ''' </summary>
    Private Sub FillRs()

        With rsMain
            .Rows(0).Item("Auto") = IIf(AutoId = 0, System.DBNull.Value, AutoId)
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            .Rows(0).Item("OrgCode") = IIf(OrgCode = 0, System.DBNull.Value, OrgCode)
            .Rows(0).Item("DeptCode") = IIf(DeptCode = 0, System.DBNull.Value, DeptCode)
            .Rows(0).Item("BagRefNo") = IIf(BagRefNo = "", System.DBNull.Value, BagRefNo)
            .Rows(0).Item("EmpCode") = IIf(EmpCode = "", System.DBNull.Value, EmpCode)
            .Rows(0).Item("EmpName") = IIf(EmpName = "", System.DBNull.Value, EmpName)
            .Rows(0).Item("SalaryAmt") = IIf(SalaryAmt = 0, System.DBNull.Value, SalaryAmt)
            .Rows(0).Item("PayMode") = IIf(PayMode = 0, System.DBNull.Value, PayMode)
            .Rows(0).Item("PaidBy") = IIf(PaidBy = 0, System.DBNull.Value, PaidBy)
            .Rows(0).Item("PaymentDate") = GetDateForDB(PaymentDate)
            .Rows(0).Item("DailyAuto") = IIf(DailyAuto = 0, System.DBNull.Value, DailyAuto)
            .Rows(0).Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
            .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
            .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
        End With
    End Sub

    ''' <summary>
    ''' Loads by Auto id through the data class. When a row is found it fills the properties and
    ''' returns True. An empty result returns False and leaves the properties unchanged, but rsMain
    ''' is still replaced.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Integer) As Boolean

        Dim clsData As dSalaryBagEmpTransactions
        Try
            clsData = New dSalaryBagEmpTransactions
            rsMain = clsData.GetRecordByAuto(pAuto)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            Return False

        Catch ex As Exception
            ' Any failure, including a Nothing table, is rethrown as the exception that
            ' LANVOVEXError builds from it.
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetRecordByAuto, but the row is looked up by daily transaction id, branch
    ''' and payment date.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pPaymentDate As Date) As Boolean

        Dim clsData As dSalaryBagEmpTransactions
        Try
            clsData = New dSalaryBagEmpTransactions
            rsMain = clsData.GetRecordByDailyAuto(pDailyAuto, pBranchCode, pPaymentDate)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, looking the row up by organisation, department, bag reference and employee
    ''' code.
    ''' </summary>
    Public Function GetRecord(ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String, ByVal pEmpCode As String) As Boolean

        Dim clsData As dSalaryBagEmpTransactions
        Try
            clsData = New dSalaryBagEmpTransactions
            rsMain = clsData.GetRecord(pOrgCode, pDeptCode, pRefNo, pEmpCode)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks that the current row fits inside its parent salary bag. It fails when the bag is
    ''' missing, when an insert would exceed the bag's TotalEmp, or when the summed SalaryAmt would
    ''' exceed the bag's Amount. On failure it sets ErrorStr and returns False.
    ''' </summary>
    Public Function IsValid(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Try

            Dim clsSalaryBagDetails As New bSalaryBagDetails
            Dim dtEmpDetails As DataTable
            Dim decEmpTotal As Object, decEmpAmt As Object

            If clsSalaryBagDetails.GetRecord(OrgCode, DeptCode, BagRefNo) Then

                ' Rows already recorded for this bag. The bag is looked up without a branch, but
                ' this list is filtered by BranchCode as well.
                dtEmpDetails = GetList(BranchCode, OrgCode, DeptCode, BagRefNo)
                decEmpTotal = dtEmpDetails.Compute("sum(SalaryAmt)", Nothing)

                ' Compute returns DBNull when the bag has no rows yet, so the total starts from
                ' zero.
                If IsDBNull(decEmpTotal) Then decEmpTotal = 0

                If UpdateMode = DataUpdateEnum.Insert Then

                    ' Example: with TotalEmp 5 and 4 existing rows, 4 + 1 = 5 passes, while a
                    ' fifth existing row would make 6 and fail.
                    If dtEmpDetails.Rows.Count + 1 > clsSalaryBagDetails.TotalEmp Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0548"), clsSalaryBagDetails.TotalEmp)
                        Return False
                    End If

                    ' Example: with Amount 10000 and existing rows totalling 8000, a new SalaryAmt
                    ' of 2500 gives 10500 and is rejected.
                    If decEmpTotal + SalaryAmt > clsSalaryBagDetails.Amount Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0549"), clsSalaryBagDetails.Amount.ToString("0.00"))
                        Return False
                    End If
                Else

                    ' On update the employee's stored amount is removed before the new one is
                    ' added. Single quotes are doubled so that the code cannot break the filter
                    ' expression.
                    decEmpAmt = dtEmpDetails.Compute("sum(SalaryAmt)", "EmpCode='" & Replace(EmpCode, "'", "''") & "' ")
                    If IsDBNull(decEmpAmt) Then decEmpAmt = 0

                    ' Example: with a total of 8000, including 1500 stored for this employee,
                    ' changing it to 3000 gives 8000 - 1500 + 3000 = 9500, which is within 10000.
                    If decEmpTotal - decEmpAmt + SalaryAmt > clsSalaryBagDetails.Amount Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0549"), clsSalaryBagDetails.Amount.ToString("0.00"))
                        Return False
                    End If

                End If

            Else
                ErrorStr = "Salary Bag Details Not Found"
                Return False
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties after IsValid passes, returning the data class's result or
    ''' False when validation fails. Update mode relies on an earlier Get call having left the row
    ''' in rsMain. Otherwise FillRs finds no row 0 and throws.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim clsData As dSalaryBagEmpTransactions
        Try

            If Not IsValid(UpdateMode) Then Return False

            clsData = New dSalaryBagEmpTransactions

            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            ' For an insert, rsMain is reloaded through GetRecordByAuto(0) so the new row takes
            ' that table's columns. A blank row is then appended for FillRs to fill.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecordByAuto(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            Return clsData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns all employee rows of one bag through the data class. IsValid uses it for its count
    ''' and sum checks.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable

        Dim clsData1 As dSalaryBagEmpTransactions
        Try
            clsData1 = New dSalaryBagEmpTransactions
            Return clsData1.GetList(pBranchCode, pOrgCode, pDeptCode, pRefNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        Finally
            clsData1 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the bag's rows in the form supplied by the data class's upload query, without
    ''' changing state.
    ''' </summary>
    Public Function GetListForUpload(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable

        Dim clsData As dSalaryBagEmpTransactions
        Try
            clsData = New dSalaryBagEmpTransactions
            Return clsData.GetListForUpload(pBranchCode, pOrgCode, pDeptCode, pRefNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUpload", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the bag's rows in the form supplied by the data class's payment query, without
    ''' changing state.
    ''' </summary>
    Public Function GetListForPayment(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable

        Dim clsData As dSalaryBagEmpTransactions
        Try
            clsData = New dSalaryBagEmpTransactions
            Return clsData.GetListForPayment(pBranchCode, pOrgCode, pDeptCode, pRefNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Batch posting of pending salary-bag rows, driven by the shared fields. Before it runs,
    ''' PaidBy and EntryNode must be set, since they go onto every voucher.
    ''' </summary>
    Public Sub PostPayOrdersForSalaryBag()

        Dim clsData As dSalaryBagEmpTransactions
        Try

            clsData = New dSalaryBagEmpTransactions
            Dim dtPayOrders As DataTable
            Dim intIndex As Integer
            Dim dblDebitAc As Double, intBranchCode As Integer
            Dim decCheckDebitAmt As Decimal, blnResult As Boolean
            Dim arDebitRow() As DataRow, intDebitRowCount As Integer
            Dim intCount As Integer


            dtPayOrders = clsData.GetListForPayOrder()

            ' Grouping relies on GetListForPayOrder returning rows of one DebitAcNo and BranchCode
            ' pair next to each other. A pair that reappears later would restart its totals.
            For Each dr As DataRow In dtPayOrders.Rows

                intIndex = intIndex + 1

                ' The trackers start at 0, so the first row opens a group unless it has account 0
                ' and branch 0.
                If dblDebitAc = dr.Item("DebitAcNo") And intBranchCode = dr.Item("BranchCode") Then
                    'Do Nothing
                Else
                    Me.dblTotAmount = 0

                    dblDebitAc = dr.Item("DebitAcNo")
                    intBranchCode = dr.Item("BranchCode")

                    ' Expected debit for the whole group, used only to validate the debit voucher
                    ' before any pay order is posted.
                    decCheckDebitAmt = dtPayOrders.Compute("SUM(SalaryAmt)", "DebitAcNo=" & dr.Item("DebitAcNo") & " and BranchCode=" & dr.Item("BranchCode"))

                    arDebitRow = dtPayOrders.Select("DebitAcNo=" & dr.Item("DebitAcNo") & " and BranchCode=" & dr.Item("BranchCode"))

                    ' The group's row count tells the loop when the group's last row has been
                    ' handled.
                    intDebitRowCount = arDebitRow.Length()

                    intCount = 0
                    strDebitAcName = gAccountName(CDbl(dr.Item("DebitAcNo"))).Trim

                    ' This call only validates and does not insert. Its result stays in blnResult
                    ' for every row of the group.
                    blnResult = PostDebitVoucher(dr, False, decCheckDebitAmt)
                End If

                ' When the debit voucher is not valid, every row in the group is skipped. intCount
                ' then never reaches the row count, so no debit is inserted for that group.
                If blnResult = False Then
                    Continue For
                End If
                Me.intDailyAuto = 0
                PostPayorders(dr)

                ' Marks the row posted with the new pay order's transaction id. The call happens
                ' even when PostPayorders inserted nothing, in which case intDailyAuto is 0.
                clsData.UpdateStatusPosted(dr.Item("OrgCode"), dr.Item("DeptCode"), _
                dr.Item("BagRefNo"), dr.Item("EmpCode"), Me.PaidBy, dr.Item("workingdate"), Me.intDailyAuto, _
                Me.EntryNode, dr.Item("Particulars") & "", dr.Item("BranchCode"))

                intCount = intCount + 1

                ' Example: for a group of rows of 1000, 2000 and 500, after the third row a debit
                ' voucher for the 3500 actually credited is inserted. The group fields are then
                ' cleared.
                If intCount = intDebitRowCount Then

                    PostDebitVoucher(dr, True, Me.dblTotAmount)
                    Me.dblTotAmount = 0
                    Me.intScrollID = 0
                    Me.intTDBatchNumber = 0

                End If

            Next

            ' Runs once after all rows, whether or not any group posted.
            clsData.UpdateStatusOfSalaryBagDetails()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostPayOrdersForSalaryBag", gModuleName)

        Finally
            clsData = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a system-generated, already-authorised credit-transfer voucher to the row's POAccount
    ''' for the employee's SalaryAmt, with pay order and remittance details. The amount is added to
    ''' dblTotAmount only when the voucher validates and inserts.
    ''' </summary>
    Private Sub PostPayorders(ByVal dr As DataRow)

        Dim mPayOrder As bDailyTransactions

        Try

            mPayOrder = New bDailyTransactions
            mPayOrder.TrnDate = dr.Item("Workingdate")
            mPayOrder.BranchCode = dr.Item("BranchCode")
            mPayOrder.Amount = dr.Item("SalaryAmt")
            mPayOrder.AcNo = dr.Item("POAccount")
            mPayOrder.ChequeDate = dr.Item("Workingdate")
            mPayOrder.TrnType = TransactionTypeEnum.Credittransfer
            ' Narration combines bag reference, employee code, name and particulars, and is cut to
            ' 100 characters by Left.
            mPayOrder.Particulars = Left("BagRef:" & dr.Item("BagRefNo") & "/" & dr.Item("EmpCode") & "-" & dr.Item("EmpName") & dr.Item("Particulars"), 100)
            mPayOrder.VoucherType = VoucherTypesEnum.Rec_Pay_ContraVch
            mPayOrder.VoucherTakenFrom = ModuleTypesEnum.SALARY
            mPayOrder.CrDr = TransactionNatureEnum.Credit
            mPayOrder.TrnProcessType = TransProcessEnum.internalTransfer
            mPayOrder.OperatorID = Me.PaidBy
            mPayOrder.EntryNode = Me.EntryNode
            mPayOrder.EntryTime = Now
            mPayOrder.Authorised = AuthorisedEnum.Authorised
            mPayOrder.Supervisor = Me.PaidBy
            mPayOrder.AuthorisationNode = Me.EntryNode
            mPayOrder.AuthorisationTime = Now
            mPayOrder.SystemGenerated = YesNoEnum.yes

            'Payorder detail
            With mPayOrder.PayOrderDetails
                .Acno = dr.Item("POAccount")
                .TrnDate = dr.Item("Workingdate")
                .BranchCode = dr.Item("BranchCode")
                .Favouring = dr.Item("EmpName")
                .AccountParticular = "BagRef:" & dr.Item("BagRefNo") & "/" & dr.Item("EmpCode") & "-" & dr.Item("EmpName")
                .Amount = dr.Item("SalaryAmt")
                .RemmitterName = strDebitAcName
                .InstrumentFrom = dr.Item("DebitAcNo")
            End With

            With mPayOrder.RemitDetails
                .SUBTRCODE = "BC"
                .Favouring = dr.Item("EmpName")
                .RemmiterName = strDebitAcName
                .BCRemarks = "BagRef:" & dr.Item("BagRefNo") & "/" & dr.Item("EmpCode") & "-" & dr.Item("EmpName")
                .InstrumentFrom = dr.Item("DebitAcNo")
            End With

            ' The first pay order of a group passes 0 for both values. Whatever the insert returns
            ' is kept for the rest of the group.
            mPayOrder.ScrollID = intScrollID
            mPayOrder.TDBatchNumber = intTDBatchNumber

            If mPayOrder.IsValid Then
                If mPayOrder.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    intScrollID = mPayOrder.ScrollID
                    intTDBatchNumber = mPayOrder.TDBatchNumber

                    dblTotAmount = dblTotAmount + CDbl(mPayOrder.Amount)
                    intDailyAuto = mPayOrder.TrnAuto

                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostPayorders", gModuleName)
        Finally
            mPayOrder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds the group's debit voucher against DebitAcNo. When blnUpdate is False it only
    ''' validates, using the expected group total. When blnUpdate is True it uses dblTotAmount and
    ''' inserts. It returns the IsValid result, so True does not show whether an insert succeeded.
    ''' </summary>
    Private Function PostDebitVoucher(ByVal dr As DataRow, ByVal blnUpdate As Boolean, ByVal dblCheckDebitAmt As Decimal) As Boolean

        Dim mDebitVoucher As New bDailyTransactions

        Try

            mDebitVoucher = New bDailyTransactions
            mDebitVoucher.TrnDate = dr.Item("Workingdate")
            mDebitVoucher.BranchCode = dr.Item("BranchCode")
            If blnUpdate = False Then
                mDebitVoucher.Amount = dblCheckDebitAmt
            Else
                mDebitVoucher.Amount = Me.dblTotAmount
            End If
            mDebitVoucher.AcNo = dr.Item("DebitAcNo")
            mDebitVoucher.ChequeDate = dr.Item("Workingdate")
            mDebitVoucher.TrnType = TransactionTypeEnum.Credittransfer
            mDebitVoucher.Particulars = Left("BagRef:" & dr.Item("BagRefNo") & " " & dr.Item("Particulars"), 100)
            mDebitVoucher.VoucherType = VoucherTypesEnum.Rec_Pay_DebitVoucher
            mDebitVoucher.VoucherTakenFrom = ModuleTypesEnum.SALARY
            mDebitVoucher.CrDr = TransactionNatureEnum.Debit
            mDebitVoucher.TrnProcessType = TransProcessEnum.internalTransfer
            mDebitVoucher.OperatorID = Me.PaidBy
            mDebitVoucher.EntryNode = Me.EntryNode
            mDebitVoucher.EntryTime = Now
            mDebitVoucher.Authorised = AuthorisedEnum.Authorised
            mDebitVoucher.Supervisor = Me.PaidBy
            mDebitVoucher.AuthorisationNode = Me.EntryNode
            mDebitVoucher.AuthorisationTime = Now
            mDebitVoucher.SystemGenerated = YesNoEnum.yes
            ' Carries the scroll and batch values set by the group's pay orders, so the closing
            ' debit joins them. At validation time both are still 0.
            mDebitVoucher.ScrollID = Me.intScrollID
            mDebitVoucher.TDBatchNumber = Me.intTDBatchNumber

            If mDebitVoucher.IsValid Then
                If blnUpdate = True Then

                    mDebitVoucher.InsertUpdateRecord(DataUpdateEnum.Insert)
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostDebitVoucher", gModuleName)
        Finally

            mDebitVoucher = Nothing
        End Try
    End Function

End Class
