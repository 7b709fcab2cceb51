' Declares the instance state of the partial class bNpaCal, which inherits BusinessCommon: session
' values, a data table and row, two helper objects, Boolean flags with matching Integer periods,
' Decimal provision amounts, rates, a code, a date, an error string and a public event.
Imports NPGSCompCode.clsFxFunctions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSEnums.AccountProperty

Partial Public Class bNpaCal
    Inherits BusinessCommon

    ''' <summary>
    ''' Int16 limits these values to -32768 through 32767.
    ''' </summary>
    Private intDocumntRenualDate As Int16
    Private intLimitRenewal As Int16
    Private intOverdueInstallment As Int16
    Private intOverudeinterest As Int16
    Private intExcessDrowingPower As Int16
    Private i As Int16

    Private UserId As String
    Private TerminalID As Int16
    Private WDate As DateTime
    Private Branch As Integer

    Private rsMain As DataTable
    Private drMain As DataRow
    Private objNAc As bNpaAcMaster
    Private objAc As dNpaCal

    Private blnDocRenewalDate As Boolean
    Private blnLmtRenewalDate As Boolean
    Private blnOverDueInstallment As Boolean
    Private blnOverDueInterest As Boolean
    Private blnExcessDP As Boolean
    Private blnStockRenDate As Boolean
    Private blnNPADATE As Boolean
    Private blnCreditTrn As Boolean
    Private blnDueInterestChgRec As Boolean

    Private intDocRenewalPrd As Integer
    Private intLmtRenewalPrd As Integer
    Private intOverDueInstallmentPrd As Integer
    Private intOverDueInterestPrd As Integer
    Private intExcessDPPrd As Integer
    Private intStockRenPrd As Integer
    Private intDueInterestChgRecPrd As Integer
    Private intNoofOverdueInstalment As Integer

    ''' <summary>
    ''' Decimal holds these amounts in exact base-10 form, unlike the Double rates below.
    ''' </summary>
    Private NpaInterestProvisionCr As Decimal
    Private NpaInterestProvisionDr As Decimal
    Private NpaPrincipalProvisionCr As Decimal
    Private NpaPrincipalProvisionDr As Decimal
    Private TurnNpaInterestProvisionCr As Decimal
    Private TurnNpaInterestProvisionDr As Decimal

    Public Event RecordProcess As RecordProcessEventHandler
    Private dblIPRate As Double
    Private dblAPRate As Double
    ''' <summary>
    ''' Short is the Visual Basic alias for Int16, and Date on the next line aliases DateTime, the
    ''' same type as WDate.
    ''' </summary>
    Private NPACD As Short
    Private NpaDate As Date
    ''' <summary>
    ''' As a public field, any caller can read or overwrite this string directly.
    ''' </summary>
    Public NpaError As String

End Class
