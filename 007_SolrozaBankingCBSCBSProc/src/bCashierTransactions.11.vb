' Adds a cashier sub-option enumeration and two helpers to the cashier transaction class.
' DenominationReverse undoes a payment on the cashier record that matches this transaction's
' branch, currency and cashier. TellerToTellerAckReq reads a bank parameter that decides whether
' teller-to-teller transfers need acknowledgement.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.Enums

Partial Public Class bCashierTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Values run from 1 to 7 in declaration order, because only the first one is set explicitly.
    ''' </summary>
    Public Enum CashierTrnSubOptionEnum
        cshCrGeneral = 1
        cshCrGovt
        cshCrUtility
        cshCrDrafts
        cshCrPayOrder
        cshCrRDInst
        cshLooseChq
    End Enum


    Private Sub DenominationReverse()
        Dim mCashier As bCashier
        Try
            mCashier = New bCashier
            With mCashier
                ' Nothing changes when no cashier record matches. Otherwise each counter gets this
                ' transaction's count added back.
                If .GetRecordByCurrCode(BranchCode, CurrencyCode, CashierID) Then
                    .C1 += C1
                    .C10 += C10
                    .C100 += C100
                    .C1000 += C1000
                    .C10000 += C10000
                    .C2 += C2
                    .C20 += C20
                    .C25 += C25
                    .C200 += C200
                    .C2000 += C2000
                    .C5 += C5
                    .C50 += C50
                    .C500 += C500
                    .C5000 += C5000
                    .Coins += Coins
                    .C250 += C250
                    .Coin1 += Coin1
                    .Coin2 += Coin2
                    .Coin5 += Coin5
                    .Coin10 += Coin10
                    ' Debit drops by Amount and the payment count by one, then the closing balance
                    ' is recomputed. For example, opening 1000 and credit 500 with a debit of 300
                    ' after the reversal gives 1200.
                    .Debit -= Amount
                    .Payment = .Payment - 1
                    .ClosingBalance = .OpeningBalance + .Credit - .Debit
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DenominationReverse", gModuleName)
        Finally
            mCashier = Nothing
        End Try

    End Sub

    Public Function TellerToTellerAckReq() As Boolean
        Dim mdBankParameters As New Solroza.Banking.CBS.CBSData.dBankParameters

        Try
            ' Only a parameter value of exactly 1 means acknowledgement is required; any other
            ' value returns False.
            If mdBankParameters.AcknowledgeReqForTellerToTeller() = 1 Then
                TellerToTellerAckReq = True
            Else
                TellerToTellerAckReq = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TellerToTellerAckReq", gModuleName)
        Finally
            mdBankParameters = Nothing
        End Try
    End Function

End Class
