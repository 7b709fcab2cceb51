' Builds a report header line from the bank name and branch details, and gives a lookup list of
' authorities with a label for each. Both constructors load the bank name from a CBS header object
' and set the branch name, city and state, either from that object or from arguments. Both then
' join the four values into gStrRepHeader. The four g-properties keep no values of their own; they
' read and write the gbl values directly. AddToLog appends function names and queries to a log
' file.
Option Strict Off
Option Explicit On


Imports System.Configuration
Imports System.Data
Imports System.Data.OracleClient
Imports System.IO
Imports System.Web
Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic


Partial Public Class clsVELTAZOReport
    Inherits clsCommon
    Public gOuterJoin As String
    Public SqP As New clsSqlParser
    Public g_modName As String
    Private strViewerDetail As String
    Private strError As String = ""
    Private Const CURRENCYCONVERSION As Integer = 0
    Private Const POINTERREP As Integer = 9014
    Private Const POINTERREPSUM As Integer = 9016
    Private gStrRepHeader As String

    ''' <summary>
    ''' Setting this changes gblBranchName itself, so anything else reading that value sees the new
    ''' name.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            Return gblBranchName
        End Get
        Set(ByVal value As String)
            gblBranchName = value
        End Set
    End Property

    Public Property gBranchCity() As String
        Get
            Return gblBranchCity
        End Get
        Set(ByVal value As String)
            gblBranchCity = value
        End Set
    End Property

    Public Property gBankName() As String
        Get
            Return gblBankName
        End Get
        Set(ByVal value As String)
            gblBankName = value
        End Set
    End Property

    Public Property gBranchState() As String
        Get
            Return gblBranchState
        End Get
        Set(ByVal value As String)
            gblBranchState = value
        End Set
    End Property

    ''' <summary>
    ''' Makes the folder mapped from the QueryType app setting if it is missing, then appends
    ''' dashes, the current time, the function name and the query to ClsSociety.log. It needs a live
    ''' HttpContext.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)

        Dim FileNo As Short = CShort(FreeFile())
        Dim strDir As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
        If Directory.Exists(strDir) = True Then
        Else
            Directory.CreateDirectory(strDir)
        End If

        FileOpen(FileNo, strDir & "\ClsSociety.log", OpenMode.Append)
        PrintLine(FileNo, New Object() {"--------" & vbNewLine & CStr(Now) & vbNewLine & pFunctionName & vbNewLine & pQuery})
        FileClose(FileNo)


    End Sub

    Public Sub New()
        ' Tells the SQL parser which database type to write for before any query is built.
        SqP.RDBMSType = CShort(DBaseName())
        Dim objHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHeader.ClientName1
        gBranchState = objHeader.State
        gBranchCity = objHeader.City
        gBranchName = objHeader.ClientName2
        ' Must follow the four assignments; bank A, branch B, city C, state D gives "A, B, C, D".
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objHeader = Nothing
    End Sub

    Public Function GetAuthorityList() As DataTable
        Try
            Dim dtList As DataTable
            Dim strQ As String
            ' Oracle joins strings with || and other database types with +. For example, descr
            ' "Audit  " with code 12 becomes "Audit - (12)".
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strQ = "select code,rtrim(descr) || ' - (' || cast(code as varchar(5)) || ')' as Descr  from Authority"
            Else
                strQ = "select code,rtrim(descr) + ' - (' + cast(code as varchar(5)) + ')' as Descr  from Authority"
            End If
            dtList = OpenDataTable(strQ, "", True)
            Return dtList

        Catch ex As Exception
            ' Any failure is wrapped with the method and module name and thrown again.
            Throw LANVOVEXError(ex, "GetAuthorityList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same as the constructor with no arguments, except that the branch name, city and state come
    ''' from the caller. The bank name still comes from the header.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        SqP.RDBMSType = CShort(DBaseName())
        Dim objHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHeader.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objHeader = Nothing
    End Sub

End Class
