' Builds SQL text for print reports and runs it through the inherited OpenDataTable, which returns
' a DataTable named after TableName. GetPrtRecord runs a caller-supplied query unchanged, while
' UtilityPRTRs builds a utility-payment query for one branch and date. Both catch any failure and
' rethrow it through basGen.LANVOVEXError, tagged with the method name and gModuleName. The field
' strLang is placed into every UtilityPRTRs query as a language filter.
#Region "Imports"
Imports iCBSData.basGeneral
Imports iCBSFunc.clsCommon
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
#End Region
Partial Public Class dPRTProcess
    Inherits clsCommon
    ''' <summary>
    ''' Passed to the error wrapper along with the method name, so a rethrown error names its
    ''' source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPRTProcess"
    Protected Const TableName As String = "PRTProcess"

    Private Const NMSTOPISUE As Short = 27
    Private Const DDMONYYYY As String = "dd-MMM-YYYY"
    Private mvarblnIncludeCloseAc As Boolean

    ''' <summary>
    ''' Uppercased and inserted into the SQL as it stands, with no quotes added, so it must already
    ''' hold a valid SQL literal.
    ''' </summary>
    Private strLang As String

#Region "Constructor"
    ''' <summary>
    ''' The reporting-server flag goes straight to the clsCommon base.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
    End Sub
#End Region


#Region "Print Passbook Pending"
    ''' <summary>
    ''' The query runs exactly as given and this method does not change strSql.
    ''' </summary>
    Public Function GetPrtRecord(ByRef strSql As String) As DataTable
        Try
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetPrtRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "Utility Print Records"

    ''' <summary>
    ''' Ind 0 returns detail rows for service type vSType, Ind 1 returns amount totals per service
    ''' description across all types, and any other value returns per-party rows split into cash,
    ''' clearing and transfer columns.
    ''' </summary>
    Public Function UtilityPRTRs(ByVal Ind As Short, ByVal VDate As Object, ByVal vWorkingdate As Object, ByVal vBranchID As Integer, Optional ByRef vSType As Short = 0) As DataTable
        Dim StrSql As String, strtblname As String
        Try
            ' If VDate equals the working date, the query reads Dailytransactions, and for any
            ' other date it reads Monthlytransactions. Both values must convert with CDate, or the
            ' error is wrapped below.
            If CDate(VDate) = CDate(vWorkingdate) Then
                strtblname = "Dailytransactions"
            Else
                strtblname = "Monthlytransactions"
            End If
            ' All three queries keep only authorised rows with a null or zero status and type
            ' below 26, joined to TrnUtility on Auto, branch and date.
            If Ind = 0 Then
                StrSql = "select a.trndate,a.acno,a.amount,a.crdr,a.type,a.chequenumber, a.chequedate,a.vouchernumber,a.scrollid,a.entrytime,a.authorised, " _
                & " d.repname,d.particulars,b.*,c.*,b.descr as ServiceTypeDescr,d.descr as UtilyMstDescr from " & strtblname _
                & " a,utilserviceType b,TrnUtility c, utilityMaster d Where c.valid=1 And b.Code = d.ServiceType " _
                & "And a.Auto = c.Auto and a.branchcode=c.branchcode and a.trndate=c.trndate and " & GetIsNullForSQL() & "(a.status,0)=0 and a.authorised=1 and a.type<26 and a.trndate='" & GetDateStringForSQL(CDate(VDate), False) _
                & "' and b.code=" & vSType & " and a.branchcode=" & vBranchID & " and UPPER(b.langid) = " & strLang.ToUpper() & " order by a.acno "
            ElseIf Ind = 1 Then
                ' This summary ignores vSType.
                StrSql = "select sum(a.amount) as Amount,b.descr from " & strtblname & " a,utilserviceType" _
                & " b,TrnUtility c, utilityMaster d Where C.Valid=1 And b.Code = d.ServiceType " _
                & "And a.Auto = c.Auto and a.branchcode=c.branchcode and a.trndate=c.trndate and " & GetIsNullForSQL() & "(a.status,0)=0 and a.authorised=1 and a.type<26 and a.trndate='" _
                & GetDateStringForSQL(CDate(VDate), False) & "' and a.branchcode=" & vBranchID & " and UPPER(b.langid) = " & strLang.ToUpper() & " group by b.descr"
            Else
                ' For example, a row with TYPE=2 and amount 500 gives CASH 0, CLR 500 and TRF 0.
                StrSql = "SELECT a.partyname,c.descr,b.particulars, " _
                   & "CASE WHEN b.TYPE=1 THEN b.AMOUNT ELSE 0 END as CASH," _
                   & "CASE WHEN b.TYPE=2 THEN b.AMOUNT ELSE 0 END as  CLR," _
                   & "CASE WHEN b.TYPE=3 THEN b.AMOUNT ELSE 0 END as TRF from trnutility a," & strtblname & " b,utilservicetype c,utilityMaster d Where a.Auto = b.Auto and a.branchcode=b.branchcode and a.trndate=b.trndate And A.Valid=1 And c.Code = d.ServiceType and " & GetIsNullForSQL() & "(b.status,0)=0 and b.authorised=1 and b.type<26 and " _
                   & "b.trndate='" & GetDateStringForSQL(CDate(VDate), False) & "' and c.code=" & vSType & " and b.branchcode=" & vBranchID & " and UPPER(c.langid) = " & strLang.ToUpper() & " order by b.acno"
            End If

            Return OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UtilityPRTRs", gModuleName, True)
        End Try
    End Function

#End Region

End Class
