' Builds lookup lists of codes and descriptions by running fixed SELECT statements through
' CBSData.dControlPara.GetParaList, which returns each result as a DataTable. Several methods
' choose between Oracle and SQL Server syntax from the data object's DBType, because outer joins
' and value mapping are written differently in the two. Each method creates its own data object
' and keeps no state between calls. The strErr property is the only state, and nothing in this
' class sets it. Failures are rethrown through LANVOVEXError with a method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bControlPara
	Inherits BusinessCommon
	
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bControlPara"
	
	Private strError As String

    Public Property strErr() As String
        Get
            Return strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes the caller's SQL to the data layer unchanged, so the caller owns the statement text
    ''' and the shape of the returned table.
    ''' </summary>
    Public Function GetParaList(ByVal strSQL As String) As DataTable
        Dim obj As CBSData.dControlPara
        Try
            obj = New CBSData.dControlPara
            GetParaList = obj.GetParaList(strSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetParaList", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function GetBranchList() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim rsTemp As New DataTable
            Dim lSQL As String = ""
            ' Oracle marks the outer join with (+) on B.Code, and SQL Server gets the same result
            ' with LEFT OUTER JOIN. Either way, a user whose BranchCode has no BranchMaster row
            ' still appears, with a null Name.
            If obj.DBType = DataBaseTypeEnum.ORACLE Then
                ' DISTINCT collapses the many users of one branch into a single row per branch
                ' code.
                lSQL = "select Distinct BranchCode as code ,B.Name from users A,BranchMaster B Where A.BranchCode=B.Code(+) Order By A.BranchCode"
            ElseIf obj.DBType = DataBaseTypeEnum.SQLSERVER Then
                lSQL = "select Distinct BranchCode as code,B.Name from users A left outer join BranchMaster B on A.BranchCode=B.Code Order By A.BranchCode"
            End If

            rsTemp = obj.GetParaList(lSQL)
            GetBranchList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchList", gModuleName)
        End Try
    End Function



    Public Function GetHolSetUpList() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim lSQL As String = ""
            If obj.DBType = DataBaseTypeEnum.ORACLE Then
                ' Lists only branches that have rows in Calender, one row per code. Both dialects
                ' use an ANSI left join here, so the two strings differ only in spacing.
                lSQL = "select Distinct BranchCode as code,B.Name from Calender A left Outer Join  BranchMaster B on (A.BranchCode=B.Code) Order By A.BranchCode"
            ElseIf obj.DBType = DataBaseTypeEnum.SQLSERVER Then
                lSQL = "select Distinct BranchCode as code ,B.Name from Calender A left outer join BranchMaster B on A.BranchCode=B.Code Order By A.BranchCode"
            End If

            Dim rsTemp As DataTable = obj.GetParaList(lSQL)
            GetHolSetUpList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolSetUpList", gModuleName)
        End Try
    End Function

    Public Function GetPLRRate() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim lSQL As String = ""

            ' The statement uses only ANSI join syntax, so it runs unchanged on every database
            ' type. A PLR number with no PatternMaster row comes back with a null Description.
            lSQL = "select Distinct B.Description,A.PLRNo as code from PLRRate A left Outer Join PatternMaster B on (A.plrno=B.Code) order by A.PLRNo"


            Dim rsTemp As DataTable = obj.GetParaList(lSQL)
            GetPLRRate = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolSetUpList", gModuleName)
        End Try
    End Function

    Public Function GetFLDSIQ() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim lSQL As String = ""

            ' Maps FLDSIQType 1 to 5 to fixed labels padded to ten characters, and any other type
            ' to ten spaces. Oracle does this with decode, and SQL Server with CASE and space(10).
            ' Both return the same Description, so type 2 gives 'Doc. Rate '.
            If obj.DBType = DataBaseTypeEnum.ORACLE Then
                lSQL = "select Distinct FLDSIQType as code,  decode(FLDSIQType,1,'Limit Rate',2, 'Doc. Rate ',3,'Secu. Rate',4,'Insu. Rate',5,'QIS Rate  ','          ') as Description from FLDSIQRatePattern order by FLDSIQType"
            ElseIf obj.DBType = DataBaseTypeEnum.SQLSERVER Then
                lSQL = "select Distinct FLDSIQType as code , Case When FLDSIQType=1 Then 'Limit Rate' When FLDSIQType=2 then 'Doc. Rate ' When FLDSIQType=3 Then 'Secu. Rate' When FLDSIQType=4 Then 'Insu. Rate' When FLDSIQType=5 Then 'QIS Rate  ' else space(10) End as Description from FLDSIQRatePattern order by FLDSIQType"
            End If

            Dim rsTemp As DataTable = obj.GetParaList(lSQL)
            GetFLDSIQ = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolSetUpList", gModuleName)
        End Try
    End Function

    Public Function GetITRate() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim lSQL As String = ""

            ' Reads codes and descriptions straight from one table with no join, so no DBType
            ' branch is needed.
            lSQL = "select Distinct ITAXNo as code , Description from ITaxRatePattern order by ITAXNo"

            Dim rsTemp As DataTable = obj.GetParaList(lSQL)
            GetITRate = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolSetUpList", gModuleName)
        End Try
    End Function

    Public Function GetTDRate() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim lSQL As String = ""

            ' This is an inner join, so a pattern number in FDInterestRate with no matching
            ' FDRatePattern code is left out. DISTINCT reduces the many rate rows per pattern to
            ' one.
            lSQL = "select Distinct A.PatternNumber as code,B.Descr as description from FDInterestRate A,FDRatePattern B Where A.PatternNumber=B.Code Order by A.PatternNumber"

            Dim rsTemp As DataTable = obj.GetParaList(lSQL)
            GetTDRate = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolSetUpList", gModuleName)
        End Try
    End Function

    Public Function GetCreditRate() As DataTable
        Dim obj As New CBSData.dControlPara
        Try
            Dim lSQL As String = ""
            lSQL = "select Distinct Code,Description from creditratepattern order by Code"

            Dim rsTemp As DataTable = obj.GetParaList(lSQL)
            GetCreditRate = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolSetUpList", gModuleName)
        End Try
    End Function


End Class
