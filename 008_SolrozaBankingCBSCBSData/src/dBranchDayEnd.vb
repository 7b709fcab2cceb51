Option Strict On
Option Explicit On

Imports iCBSEnums.CBSEnums
Imports Solroza.Banking.CBS.Functions.UserSessionManager
Imports Solroza.Banking.CBS.Functions.CBSCommonFunctions
Imports Solroza.Banking.CBS.Functions.LoggingExceptions

Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
''' <summary>
''' Concrete class for BranchDayEnd table.
''' </summary>
Partial Public Class dBranchDayEnd
    Inherits DataCommon
    Private Const TableName As String = "BranchDayEnd"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchDayEnd"

    ''' <summary>
    ''' Raised to pass progress messages back to the caller; nothing is raised unless a handler is
    ''' attached.
    ''' </summary>
    Public Event NotifyMessage As NotifyMessageEventHandler

#Region "Constructors & Destructors"
    ''' <summary>
    ''' Create a new dBranchDayEnd object
    ''' </summary>
    ''' <param name="pUseReportingServer">Use the reporting (read only)
    ''' data server</param>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
    End Sub

    ''' <summary>
    ''' Defaults to the main database rather than the read-only reporting server, so this instance
    ''' can write.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub
#End Region

End Class
