' Builds a one-line report header from bank and branch details and sets up a SQL parser whose
' RDBMS type follows the base class's DBaseName. The constructors without branch arguments read
' all four header parts from a NewHeader built with 1 and the application base directory. The
' others take branch name, city and state from the caller and read only the bank name there.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReportHO
    Inherits clsCommon

    Public gOuterJoin As String
    Public SqP As clsSqlParser
    Public g_modName As String = "ClsReportHO.vb"
    Private strViewerDetail As String
    Private strError As String = ""
    Private gStrRepHeader As String

    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim clsNewHeader As Solroza.General.NewHeader
        clsNewHeader = New Solroza.General.NewHeader(1, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = clsNewHeader.ClientName1
        gBranchState = clsNewHeader.State
        gBranchCity = clsNewHeader.City
        gBranchName = clsNewHeader.ClientName2
        ' The header is joined once here with ", " in the order bank, branch, city, state, so "B",
        ' "X", "Y", "Z" gives "B, X, Y, Z"; later property sets do not rebuild it.
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        clsNewHeader = Nothing
    End Sub

    Public Sub New()
        ' Defaults to not using the reporting server.
        Call Me.New(False)
    End Sub

    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim clsNewHeader As Solroza.General.NewHeader
        clsNewHeader = New Solroza.General.NewHeader(1, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = clsNewHeader.ClientName1
        ' The caller's values replace the header's branch details, while the bank name still comes
        ' from NewHeader.
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        clsNewHeader = Nothing
    End Sub
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        Call Me.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub
    ''' <summary>
    ''' Each property passes its value straight through to its gbl-named counterpart, with no
    ''' checks.
    ''' </summary>
    Public Property gBranchCity() As String
        Get
            Return gblBranchCity
        End Get
        Set(ByVal Value As String)
            gblBranchCity = Value
        End Set
    End Property
    Public Property gBankName() As String
        Get
            Return gblBankName
        End Get
        Set(ByVal Value As String)
            gblBankName = Value
        End Set
    End Property
    Public Property gBranchState() As String
        Get
            Return gblBranchState
        End Get
        Set(ByVal Value As String)
            gblBranchState = Value
        End Set
    End Property
    Public Property gBranchName() As String
        Get
            Return gblBranchName
        End Get
        Set(ByVal Value As String)
            gblBranchName = Value
        End Set
    End Property
End Class
