' Reads and writes rows of the MobileLog table and its MobileLogDetails child table through the
' DataCommon helpers, which build field lists, open DataTables and save changes. The two save
' methods give each newly added row the next auto number before UpdateDataTable saves the table,
' so callers add rows to a table they got from a reader and pass it back. The pending readers
' select rows with no SmsSend value and no real EndDate, optionally narrowed by provider and by
' start time depending on configuration. The constructor flag is returned through the overridden
' UseMobileServer property for the base class to consult.
Imports System.Configuration

Public Class dMobileLog
	Inherits DataCommon

	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMobileLog"
	Protected Const TableName As String = "MobileLog"

       Private mvarUseMobileServer As Boolean
       ''' <summary>
       ''' Returns the flag fixed at construction; the parameterless constructor passes False.
       ''' </summary>
       Protected Overrides ReadOnly Property UseMobileServer() As Boolean
           Get
               Return mvarUseMobileServer
           End Get
       End Property
       Public Sub New(ByVal pUseMobileServer As Boolean)
           mvarUseMobileServer = pUseMobileServer
       End Sub
       Public Sub New()
           Me.New(False)
       End Sub

       ''' <summary>
       ''' A supplied sQuery replaces the built query entirely and pAuto is then ignored; otherwise
       ''' the single row with that Auto key is selected.
       ''' </summary>
       Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
           Try
               Dim sSQL As String
               If IsNothing(sQuery) Then
                   sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from MobileLog where Auto=" & pAuto
               Else
                   sSQL = sQuery
               End If

               Return OpenDataTable(sSQL, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
           End Try
       End Function

       Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
           Try
               ' The next number is fetched once, then added rows take consecutive values: if it
               ' returns 41 and three rows are new, they get 41, 42 and 43. Rows already stored
               ' keep their Auto, so their edits are saved as updates.
               Dim nAuto As Double = GetNextAutoNo(TableName)
               Dim rw As DataRow
               For Each rw In rs.Rows
                   If rw.RowState = DataRowState.Added Then
                       rw("auto") = nAuto
                       nAuto += 1
                   End If
               Next

               Return UpdateDataTable(rs, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
           End Try
       End Function
       ''' <summary>
       ''' Derives the latest used Auto from the next free one, e.g. a next value of 42 gives 41; a
       ''' result of 0 is returned unchanged instead of becoming -1.
       ''' </summary>
       Public Function GetLastAuto() As Integer
           Dim nAuto As Integer
           nAuto = GetNextAutoNo(TableName)
           If nAuto > 0 Then nAuto -= 1
           Return nAuto
       End Function

       Public Function GetPendingList() As DataTable
           Try
               Dim sSQL As String

               ' A row counts as pending while SmsSend is null or empty and EndDate is null or
               ' earlier than the cutoff literal, so rows closed with a real end date drop out.
               sSQL = "select " & dbHelper.GetFieldNames(TableName) & "  from MobileLog where (smssend is null or smssend='') and (enddate is null or enddate < '01-jan-1900')"
               Return OpenDataTable(sSQL, TableName, True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetPendingList", gModuleName, True)
           End Try
       End Function

       Public Function GetPendingListForProvider(ByVal pProviderID As Integer) As DataTable
           Try
               Dim sSQL As String
               sSQL = "select " & dbHelper.GetFieldNames("mobilelog") & " from mobilelog where (smssend is null or smssend='') and (enddate is null or enddate < '01-jan-1900') "
               ' Provider ID 99 skips the provider filter, so pending rows of every provider are
               ' returned.
               If pProviderID <> 99 Then
                   sSQL = sSQL & " and ProviderID = " & pProviderID
               End If
               ' A missing or non-numeric OldAlerts setting makes Val return 0, so only alerts
               ' whose Startdate is after the current time are kept; any nonzero value keeps older
               ' alerts as well.
               If Val(ConfigurationManager.AppSettings("OldAlerts") & "") = 0 Then
                   sSQL = sSQL & " and Startdate > '" & GetDateStringForSQL(Now, False) & "' "
               End If
               Return OpenDataTable(sSQL, TableName, True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetPendingListForProvider", gModuleName, True)
           End Try
       End Function

       Public Function GetReportRS(ByVal CustOrAcWise As Integer, ByVal StCustno As Double, ByVal endCustNo As Double, Optional ByVal StDate As Object = Nothing, Optional ByVal EndDate As Object = Nothing) As DataTable
           Dim rsReport As DataTable
           Try
               Dim ssql As String
               ssql = "select mb.*, Ac.AcNo as AcNo1, AC.Name as AcName, AC.CurrencyCode as AcCurrency, AT.AlphaCode, AC.CustomerNumber from mobilelog mb, Accounts AC, AccountType AT  where mb.acno = Ac.CustomerNumber and ac.AcType = AT.Code and ac.currencycode=at.currencycode  "
               ' CustOrAcWise 1 ranges on customer number, 2 on account number, and any other
               ' value applies no range; a bound of 0 leaves that side open, so 100 and 0 select
               ' customer numbers from 100 upward.
               If CustOrAcWise = 1 Then
                   If Val(StCustno) <> 0 Then ssql = ssql & " And AC.CustomerNumber >= " & StCustno
                   If Val(endCustNo) <> 0 Then ssql = ssql & " And AC.CustomerNumber <= " & endCustNo
               End If
               If CustOrAcWise = 2 Then
                   If Val(StCustno) <> 0 Then ssql = ssql & " And AC.AcNo >= " & StCustno
                   If Val(endCustNo) <> 0 Then ssql = ssql & " And AC.AcNo <= " & endCustNo
               End If
               ' Omitted dates arrive as Nothing or DBNull and fail these checks, so no date
               ' filter is added; given dates are formatted with SQLDATEFORMAT before being
               ' quoted.
               If Not IsDBNull(StDate) AndAlso IsDate(StDate) Then ssql = ssql & " And mb.StartDate >= '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' "
               If Not IsDBNull(EndDate) AndAlso IsDate(EndDate) Then ssql = ssql & " And mb.EndDate <= '" & CDate(EndDate).ToString(SQLDATEFORMAT(False)) & "' "

               ssql += " Order By AC.CustomerNumber, AC.AcNo, mb.StartDate "
               rsReport = OpenDataTable(ssql, TableName, True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetReportRS", gModuleName, True)
           End Try
           Return rsReport
       End Function

       Public Function GetRecordMobileLogDetails(ByVal pAuto As Integer) As DataTable
           Try
               Dim vSQL As String
               vSQL = "Select " & dbHelper.GetFieldNames("MobileLogDetails") & " from MobileLogDetails where AutoNo=" & pAuto
               Return OpenDataTable(vSQL, "MobileLogDetails", True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRecordMobileLogDetails", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Uses the same numbering as InsertUpdateRecord, but over MobileLogDetails, whose key
       ''' column is AutoNo rather than Auto.
       ''' </summary>
       Public Function InsertUpdateMobileLogDetails(ByRef rs As DataTable) As Boolean
           Try
               Dim nAuto As Double = GetNextAutoNo("MobileLogDetails", "AutoNo")

               Dim rw As DataRow
               For Each rw In rs.Rows
                   If rw.RowState = DataRowState.Added Then
                       rw("AutoNo") = nAuto
                       nAuto += 1
                   End If
               Next
               Return UpdateDataTable(rs, True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "InsertUpdateMobileLogDetails", gModuleName, True)
           End Try
       End Function


   End Class
