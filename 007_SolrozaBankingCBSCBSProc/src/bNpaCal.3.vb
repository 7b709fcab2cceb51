' Builds a bNpaCal by assigning fixed codes 1 to 5 to five code fields and setting every provision
' total to zero.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports WCurrency = System.Decimal
Imports WDouble = System.Double

Partial Public Class bNpaCal
    Inherits BusinessCommon


#Region "Members"

    Private Const g_modName As String = "bNPACal"

#End Region

#Region "Enums"

#End Region

#Region "Constructor / Destructor"

    Public Sub New()
        MyBase.New()

        Try

            ' Each of the five fields gets a different code, 1 through 5.
            intDocumntRenualDate = 1
            intLimitRenewal = 2

            intOverdueInstallment = 3
            intOverudeinterest = 4
            intExcessDrowingPower = 5
            ' Provision debit and credit totals, including the Turn totals, start at zero in each
            ' new instance.
            NpaInterestProvisionCr = 0
            NpaInterestProvisionDr = 0
            NpaPrincipalProvisionCr = 0
            NpaPrincipalProvisionDr = 0

            TurnNpaInterestProvisionCr = 0
            TurnNpaInterestProvisionDr = 0

        Catch exp As Exception
            ' Error details are appended to NpaError, ending with a caret, before the wrapped
            ' exception is thrown.
            NpaError = NpaError & Err.Number & Err.Description & Err.LastDllError & "^"
            Throw LANVOVEXError(exp, "New", g_modName)
        End Try
    End Sub

#End Region

End Class
