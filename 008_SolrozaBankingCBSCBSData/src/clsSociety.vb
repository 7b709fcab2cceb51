' Supplies society-member and account data as DataTables for the banking system, along with a
' report header and a query log. Each constructor creates the SQL parser, fills the bank, branch,
' city and state properties and joins them into the report header. The header values come either
' from the NewHeader settings or from the caller. The two query methods run their SQL through
' OpenDataTable. AddToLog appends entries to a log file.
Option Strict Off
Option Explicit On

Imports iCBSEnums.ServerDate
Imports iCBSEnums.ServerDateFunction
Imports System.Web
Imports System.Configuration
Imports System.IO
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsSociety
	Inherits clsCommon
	
    Public gOuterJoin As String
	
	''' <summary>
	''' Created in every constructor, with RDBMSType set from DBaseName.
	''' </summary>
	Public SqP As clsSqlParser
	Public g_modName As String
	
	Dim strViewerDetail As String
	Dim strError As String = ""
	
	Const CURRENCYCONVERSION As Integer = 0
	Const POINTERREP As Integer = 9014
	Const POINTERREPSUM As Integer = 9016

    Dim gStrRepHeader As String
    Dim intSelect As Integer
    Dim intbasetype As Integer

    ''' <summary>
    ''' Reads and writes gblBranchName directly, so anything else that uses that field sees the same
    ''' value; the other three properties work the same way.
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
''' Appends a dashed separator, the current time, the function name and the query to ClsSociety.log.
''' The file sits in the folder that the QueryType app setting maps to, and the folder is created if
''' it is missing. It needs HttpContext.Current, so it only works inside a web request.
''' </summary>
Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)

        Dim FFile As Short
        ' FreeFile returns an unused file number for the FileOpen, PrintLine and FileClose calls
        ' below.
        FFile = FreeFile()

        Dim pATH As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
        If Directory.Exists(pATH) = False Then
            Directory.CreateDirectory(pATH)
        End If
        FileOpen(FFile, pATH & "\" & "ClsSociety.log", OpenMode.Append)
        PrintLine(FFile, "--------" & vbCrLf & Now & vbCrLf & pFunctionName & vbCrLf & pQuery)
        FileClose(FFile)
    End Sub
	
	''' <summary>
	''' Takes all four header parts from the NewHeader settings, which are read from the
	''' application's base directory.
	''' </summary>
	Public Sub New(ByVal pUseReportingServer As Boolean)
		Call MyBase.New(pUseReportingServer)

        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewHeader.ClientName1
        gBranchState = objNewHeader.State
        gBranchCity = objNewHeader.City
        gBranchName = objNewHeader.ClientName2
        ' The order is bank, branch, city, state; for example "Bank, Branch, City, State".
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewHeader = Nothing
	End Sub
	
	Public Sub New()
		' Defaults to not using the reporting server.
		Call Me.New(False)
	End Sub
	
	''' <summary>
	''' Branch, city and state come from the caller, but the bank name is still read from NewHeader.
	''' </summary>
	Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        Call MyBase.New(pUseReportingServer)

        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName
        Dim objNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objNewHeader.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewHeader = Nothing
    End Sub

    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        Call Me.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub


    Public Function GetSocietyList(ByVal mStr As String) As DataTable
        Dim mSql As String
        ' In VB a Nothing string equals "", so a Nothing argument also gets the default query; any
        ' other value is run exactly as given.
        If mStr = "" Then
            mSql = "select distinct name,customernumber from accounts where societymember = 1 order by name"
        Else
            mSql = mStr
        End If
        GetSocietyList = OpenDataTable(mSql, "", True)
    End Function
    Public Function GetSocietyAccountList(ByVal mCustNo As Int64) As DataTable
        ' The UI culture name (for example "en-US") is passed to GetSubQueryForLang, and its
        ' result is joined under the alias Purpose to supply the description text.
        Dim ci As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Dim mSql As String
        Dim StrLang As String = ci.TextInfo.CultureName
        ' Only the string concatenation operator differs between the two databases: + for SQL
        ' Server and || for Oracle.
        If DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
            ' Descr is the purpose description followed by the account number in parentheses; for
            ' example, purpose "Savings" and acno 1001 give "Savings (1001 )".
            mSql = "Select m.acno, rtrim(Purpose.descr) + ' (' + cast(m.acno as varchar(13)) + ' )'  as Descr " & _
                    " from Accounts M, AccountType T, Accountcodes ac LEFT OUTER JOIN " & GetSubQueryForLang("Purpose", StrLang) & " ON ac.purpose = Purpose.code " & _
                          " where (M.AcType = T.Code And m.acno = ac.acno) and M.CustomerNUmber = " & mCustNo
        ElseIf DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
            mSql = "Select m.acno, rtrim(Purpose.descr) || ' (' || cast(m.acno as varchar(13)) || ' )'  as Descr " & _
                    " from Accounts M, AccountType T, Accountcodes ac LEFT OUTER JOIN " & GetSubQueryForLang("Purpose", StrLang) & " ON ac.purpose = Purpose.code " & _
                          " where (M.AcType = T.Code And m.acno = ac.acno) and M.CustomerNUmber = " & mCustNo
        End If
        GetSocietyAccountList = OpenDataTable(mSql, "", True)
    End Function

End Class
