' Provides branch-level business operations that mostly hand off to the dBranchMaster data layer.
' Each method catches any exception and rethrows it through LANVOVEXError, tagged with its own
' name and g_modName. The main work is GenerateBCCTTVoucherForNodal. It loads the branch with
' GetRecord and reads BCCTT amounts from the data layer. For each amount row it posts a debit and
' credit voucher pair through bDailyTransactions. It then calls updateBCCTTrnDayendvchGen with the
' same True or False flag it used to read those rows.
Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.CBS.CBSData

Partial Public Class bBranchMaster

    '********************** Class Declaration ******************************

    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Module name passed with the calling method's name to every LANVOVEXError call in this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bBranchMaster"


    ''' <summary>
    ''' Takes the next value from the ChangeHistoryBatchID running-number sequence to use as a
    ''' correction batch ID.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer

        Dim functionReturnValue As Integer
        Dim moRunningNumbers As bRunningNumbers = New bRunningNumbers
        Try
            ' CInt throws if the next running number exceeds the Integer range, and LANVOVEXError
            ' wraps that failure with this method name.
            functionReturnValue = CInt(moRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", g_modName)
        End Try
        Return functionReturnValue

    End Function

    ''' <summary>
    ''' Returns Nothing instead of an empty table when the data layer finds no rows, so callers must
    ''' test for Nothing.
    ''' </summary>
    Public Function GetListByBrType(ByVal mBrType As Integer, ByVal mCitycode As Integer) As DataTable
        Dim moBranch As dBranchMaster
        Dim moDataTable As DataTable
        Try
            moBranch = New dBranchMaster
            moDataTable = New DataTable
            moDataTable = moBranch.GetListByBrType(mBrType, mCitycode)
            If moDataTable.Rows.Count > 0 Then
                Return moDataTable
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBrType", g_modName)
        End Try
    End Function

    Public Function GenerateBCCTTVoucherForNodal(ByVal intBranchcode As Integer, ByVal intOprId As Integer) As Object
        Dim moBanch As dBranchMaster
        Dim mobctt_rpt As DataTable

        Dim objDly As bDailyTransactions

        Dim dblNodalBCttGl As Double
        Dim drow As DataRow
        Dim ctParams As bBCTTParameters = New bBCTTParameters

        Try

            ' Nothing is posted or flagged unless GetRecord finds the branch; NodalBrParentcode
            ' and NodalBrType are read only after it succeeds.
            If GetRecord(intBranchcode) Then
                ' First pass: reads the rows fetched with the False flag and debits each one's
                ' BCTT payable account.
                If NodalBrParentcode > 0 Then
                    moBanch = New dBranchMaster
                    mobctt_rpt = moBanch.GetRecordforBCCT(intBranchcode, False)
                    dblNodalBCttGl = moBanch.GETBCTTGLACNO(NodalBrParentcode)

                    For Each drow In mobctt_rpt.Rows
                        objDly = New bDailyTransactions

                        ' A row is posted only when BCTT parameters exist for this branch, account
                        ' type and base type.
                        If ctParams.GetRecordNew(CShort(intBranchcode), CShort(drow("Actype")), CShort(drow("basetype"))) AndAlso dblNodalBCttGl > 0 Then
                            With objDly
                                .CurrencyCode = CStr(drow("Currencycode"))
                                .AcNo = ctParams.PayableAcno
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = CShort(TransactionCodeEnum.Cash)
                                .Amount = CDec(drow("Amount"))
                                .Particulars = "BCCTT Transfer to Nodal"
                                .VoucherType = VoucherTypesEnum.BCCTT
                                .BranchCode = intBranchcode
                                ' BranchCode was set on the line above, so TransactionCode also
                                ' ends up as intBranchcode.
                                .TransactionCode = objDly.BranchCode
                                .VoucherTakenFrom = ModuleTypesEnum.Transfer
                                .ScrollID = 0
                                .TDBatchNumber = 0
                                .OperatorID = intOprId
                                .AuthorisationNode = 1
                                .EntryNode = 1
                                .Supervisor = intOprId
                                .SystemGenerated = 1
                                .Authorised = 1
                                .TrnProcessType = TransProcessEnum.BCCTT_Transfer
                                ' The credit leg is written only if the debit insert reports
                                ' success. It reuses the same objDly, so currency, amount,
                                ' particulars, voucher type and operator carry over. Only the
                                ' account and direction change. For example, a row amount of 500
                                ' posts a 500 debit to PayableAcno and a 500 credit to the nodal
                                ' GL account.
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    .AcNo = dblNodalBCttGl
                                    .CrDr = TransactionNatureEnum.Credit
                                    .BranchCode = intBranchcode
                                    .TransactionCode = intBranchcode
                                    .Authorised = 1
                                    .TrnProcessType = TransProcessEnum.BCCTT_Transfer
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                                End If
                            End With
                        End If
                    Next

                    moBanch.updateBCCTTrnDayendvchGen(intBranchcode, False)
                End If


                ' Second pass, only for nodal branch type 1. It reads the True-flag rows and
                ' debits the parameter GLAcno instead of PayableAcno.
                If NodalBrParentcode > 0 And NodalBrType = 1 Then
                    moBanch = New dBranchMaster
                    mobctt_rpt = moBanch.GetRecordforBCCT(intBranchcode, True)
                    dblNodalBCttGl = moBanch.GETBCTTGLACNO(NodalBrParentcode)

                    For Each drow In mobctt_rpt.Rows
                        objDly = New bDailyTransactions

                        If ctParams.GetRecordNew(CShort(intBranchcode), CShort(drow("Actype")), CShort(drow("basetype"))) AndAlso dblNodalBCttGl > 0 Then
                            With objDly
                                .CurrencyCode = CStr(drow("Currencycode"))
                                .AcNo = ctParams.GLAcno
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = CShort(TransactionCodeEnum.Cash)
                                .Amount = CDec(drow("Amount"))
                                .Particulars = "BCCTT Transfer to Nodal"
                                .VoucherType = VoucherTypesEnum.BCCTT
                                .BranchCode = intBranchcode
                                .TransactionCode = objDly.BranchCode
                                .VoucherTakenFrom = ModuleTypesEnum.Transfer
                                .ScrollID = 0
                                .TDBatchNumber = 0
                                .OperatorID = intOprId
                                .AuthorisationNode = 1
                                .EntryNode = 1
                                .Supervisor = intOprId
                                .SystemGenerated = 1
                                .Authorised = 1
                                .TrnProcessType = TransProcessEnum.BCCTT_Transfer
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    .AcNo = dblNodalBCttGl
                                    .CrDr = TransactionNatureEnum.Credit
                                    .BranchCode = intBranchcode
                                    .TransactionCode = intBranchcode
                                    .Authorised = 1
                                    .TrnProcessType = TransProcessEnum.BCCTT_Transfer
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                                End If
                            End With
                        End If
                    Next

                    moBanch.updateBCCTTrnDayendvchGen(intBranchcode, True)
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateBCCTTVoucherForNodal", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the data layer's table through as is. Unlike GetListByBrType, it does not turn an
    ''' empty result into Nothing.
    ''' </summary>
    Public Function GetFPListerData(ByVal listerId As Int16) As DataTable
        Dim moDataTable As DataTable
        Dim moBranch As dBranchMaster = New dBranchMaster
        Try
            moDataTable = moBranch.GetFPListerData(listerId)

            Return moDataTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFPListerData", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the working date through as an Object and returns the data layer's integer result
    ''' unchanged.
    ''' </summary>
    Public Function GenDataForBranchDayend(ByVal BranchID As Integer, ByVal UserId As Integer, ByVal mWorkingDate As Object) As Integer
        Dim objDataLayer As dBranchMaster = New dBranchMaster
        Try
            Return objDataLayer.GenDataForBranchDayend(BranchID, UserId, mWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenDataForBranchDayend", g_modName)
        End Try
    End Function

End Class
