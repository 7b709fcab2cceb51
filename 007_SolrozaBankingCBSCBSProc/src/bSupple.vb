' Posts end-of-day supplementary vouchers and runs the related trial-balance and cash checks, with
' dSupple supplying the data. SuppleVouchers walks rows of per-GL-account totals, looks each
' account up through bDailyTransactions.Accounts, and posts one entry for each of the row's drtotl
' and crtotl totals. It does this by setting module-level fields and then calling
' DailyTransaction, which fills objDaily and inserts one transaction. SaveAll follows once the
' loop ends. The other functions return dSupple query results with little or no processing.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bSupple
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOfflineLimits"

    Private rsMain As DataTable
    Private dr As DataRow
    Private objSupple As dSupple
    Private objDaily As bDailyTransactions
    Public Assets, Liability, Net As Double
    ''' <summary>
    ''' Last GL account looked up. It persists across rows and across calls, so an account is
    ''' fetched again only when the row's GLAccountNumber differs from it. DailyTransaction refers
    ''' to it as AcNo, which is the same field because Visual Basic names ignore case.
    ''' </summary>
    Private Acno As Double
    Private CreditDebit As Short
    Private TrnType As Short
    Private Amount As Decimal
    Private Particulars As String
    Private BranchCode As Integer
    Private LedgerNumber As Short
    Private NodeID As Short
    Private UserId As Short
    Private WorkingDate As DateTime
    ''' <summary>
    ''' Scroll ID shared by the entries of one row: it is reset to 0 for each row and set from
    ''' objDaily.ScrollID after each insert.
    ''' </summary>
    Private FritransBatch As Integer
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetAccountTypeTotal() As DataTable
        Try
            objSupple = New dSupple
            rsMain = objSupple.GetAccountTypeTotal
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountTypeTotal", g_modName)
        Finally
            rsMain = Nothing
            objSupple = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the second column of the first row, converted to Decimal; an empty result makes
    ''' Rows(0) throw, and the error goes through LANVOVEXError.
    ''' </summary>
    Public Function GetGLCashOpBalance() As Decimal
        Try
            objSupple = New dSupple
            rsMain = objSupple.GetGLCashOpBalance
            Return rsMain.Rows(0).Item(1)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLCashAccount", g_modName)
        Finally
            objSupple = Nothing
            rsMain = Nothing
        End Try
    End Function
    Public Function GetAllCashierBalance() As Decimal
        Try
            objSupple = New dSupple
            rsMain = objSupple.GetAllCashierBalance()
            ' A null first cell gives 0, but the row itself must still exist.
            Return IIf(IsDBNull(rsMain.Rows(0).Item(0)), 0, rsMain.Rows(0).Item(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllCashierBalance", g_modName)
        Finally
            objSupple = Nothing
            rsMain = Nothing
        End Try
    End Function
    Public Function DeleteSuppleVouchers() As Boolean
        Try
            objSupple = New dSupple
            Return objSupple.DeleteSuppleVouchers()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteSuppleVouchers", g_modName)
        Finally
            objSupple = Nothing
        End Try
    End Function
    Public Function CheckTBtally() As DataTable
        Try
            objSupple = New dSupple
            Return objSupple.CheckTBtally
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTBtally", g_modName)
        Finally
            objSupple = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns True at once when dSupple gives no table. If the bank parameters cannot be read,
    ''' tellerGLEntryReqd stays 0 and tellerEntryFnd stays False, so rows with AcType 1 are posted.
    ''' </summary>
    Public Function SuppleVouchers(ByVal Node As Short, ByVal User As Short, ByVal TodayDate As Date) As Boolean
        Try
            Dim tellerGLEntryReqd As Short
            Dim tellerEntryFnd As Boolean
            Dim objparammst As bBankParameters
            objSupple = New dSupple
            objDaily = New bDailyTransactions
            rsMain = objSupple.SuppleVouchers
            NodeID = Node
            UserId = User
            WorkingDate = TodayDate
            If rsMain Is Nothing Then Return True
            tellerEntryFnd = False
            objparammst = New bBankParameters
            If objparammst.GetRecord Then
                tellerGLEntryReqd = objparammst.TellerGLAcEntryReqd
            End If
            objparammst = Nothing
            If tellerGLEntryReqd = 1 Then
                tellerEntryFnd = objDaily.CheckAnyTellerGLEntryFnd(9999, WorkingDate)
            End If

            With rsMain
                For Each dr In rsMain.Rows
                    FritransBatch = 0
                    BranchCode = dr.Item("BranchCode")
                    TrnType = 0
                    ' When the lookup fails, the row is skipped after a message box and Acno keeps
                    ' the earlier account, so a following row with the same number is looked up
                    ' again.
                    If Acno <> dr.Item("GLAccountNumber") Then
                        If Not objDaily.Accounts.GetRecord(dr.Item("GLAccountNumber"), Nothing, 0, 0.0F, True, True) Then
                            MsgBox(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0536"), dr.Item("GLAccountNumber")), MsgBoxStyle.OkOnly)
                            Continue For
                        End If
                    End If
                    Acno = dr.Item("GLAccountNumber")
                    LedgerNumber = objDaily.Accounts.Ledger
                    If dr.Item("AcType") = 1 Then
                        ' When a teller GL entry already exists for the working date, AcType 1
                        ' rows post nothing.
                        If Not tellerEntryFnd Then
                            Particulars = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0212")
                            ' Worked example: drtotl 500 and crtotl 0 post one entry with CrDr 1
                            ' and amount 500; the CrDr 4 call stops in DailyTransaction because
                            ' its amount is 0.
                            CreditDebit = 1
                            Amount = dr.Item("drtotl")
                            Call DailyTransaction()
                            CreditDebit = 4
                            Amount = dr.Item("crtotl")
                            Call DailyTransaction()
                        End If
                    Else
                        ' Other account types post crtotl first with CrDr 3 and then drtotl with
                        ' CrDr 6, each with the row's AlphaCode placed before the message text.
                        Particulars = dr.Item("AlphaCode") & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0213")
                        CreditDebit = 3
                        Amount = dr.Item("crtotl")
                        Call DailyTransaction()
                        CreditDebit = 6
                        Amount = dr.Item("drtotl")
                        Call DailyTransaction()
                    End If
                Next
            End With


            'Authorise + Complete
            objDaily.SaveAll()

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SuppleVouchers", g_modName)
        Finally
            rsMain = Nothing
            objDaily = Nothing
            objSupple = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Inserts one authorised, system-generated entry built from the module fields. An Amount of 0
    ''' exits at once and returns False without inserting; the return value is not checked by
    ''' SuppleVouchers.
    ''' </summary>
    Private Function DailyTransaction() As Boolean
        Try
            If Amount = 0 Then Exit Function
            'Insert 
            With objDaily
                .InitTrn()
                .FriTransIndicator = FriTransIndicatorEnum.FriTransIndicator_SuppVchr
                .AcNo = AcNo
                .AcType = Me(AcNo)
                .BranchCode = BranchCode
                .TrnDate = WorkingDate
                .ValueDate = .TrnDate
                .CrDr = CreditDebit
                .TrnType = TrnType
                .Amount = Amount
                .Particulars = Particulars
                .LedgerNumber = LedgerNumber
                .ScrollID = FritransBatch
                .TDBatchNumber = FritransBatch
                .EntryNode = NodeID
                .EntryTime = Now()
                .OperatorID = UserId
                .Authorised = AuthorisedEnum.Authorised
                .AuthorisationNode = NodeID
                .AuthorisationTime = Now()
                .Supervisor = UserId
                .SystemGenerated = 1
                .VoucherTakenFrom = ModuleTypesEnum.TellerVoucher
                .VoucherType = VoucherTypesEnum.DebitVoucher
                .TrnProcessType = TransProcessEnum.OtherTransactions
                .TransactionCode = BranchCode
                .InsertUpdateRecord(DataUpdateEnum.Insert)

                ' For the first entry of a row FritransBatch is 0; reading ScrollID back after the
                ' insert gives the row's second entry the value objDaily holds after the first
                ' insert.
                FritransBatch = .ScrollID

            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyTransaction", g_modName)
        Finally
        End Try
    End Function
    Public Function GetCurrencyWiseTBTallyTotals() As DataTable
        Try
            ' This local dSupple shadows the objSupple field, so the field is left untouched.
            Dim objSupple As New dSupple

            Return objSupple.CheckCurrencyWiseTBTally()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyWiseTBTallyTotals", g_modName)
        Finally
        End Try
    End Function
    Public Function CheckTellerGLAcClosingBalance() As DataTable
        Dim objSupple As dSupple
        Try
            objSupple = New dSupple
            Return objSupple.CheckTellerGLAcClosingBalance()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTellerGLAcClosingBalance", g_modName)
        Finally
            objSupple = Nothing
        End Try
    End Function
    Public Function CheckCashInTransitAcClBalToZero(ByVal pBranchCode As Int64) As DataTable
        Dim objSupple As New dSupple
        Try
            Return objSupple.CheckCashInTransitAcClBalToZero(pBranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCashInTransitAcClBalToZero", g_modName)
        Finally
            objSupple = Nothing
        End Try
    End Function

End Class
