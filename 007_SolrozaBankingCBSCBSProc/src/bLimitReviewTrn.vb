' Loads and saves one limit-review row through the data-layer class dLimitReviewTrn, keeping it in
' the DataTable rsMain. GetRecord fetches the table for a key and, when a row comes back,
' FillProperties copies row 0 into the property fields, turning database nulls into 0 or empty
' strings. InsertUpdateRecord does the reverse: it makes sure rsMain holds a row, FillRs copies
' the properties into row 0 with zeros and empty strings turned back into nulls, and the whole
' table goes to the data layer. Both directions read or write only row 0.
Imports System.Data.SqlClient

Public Class bLimitReviewTrn
   Inherits BusinessCommon

   ''' <summary>
   ''' Module label passed with the method name to LANVOVEXError in each Catch block, so wrapped
   ''' exceptions carry where they came from.
   ''' </summary>
   Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInspectionTransaction"

   Private mvarAuto As Integer
   Private mvarAcNo As Double
   Private mvarBranchCode As Integer
   Private mvarLimitNo As Short 
   ''' <summary>
   ''' The date fields are Object so they can hold DBNull.Value as well as a date.
   ''' </summary>
   Private mvarReveiewDate As Object
   Private mvarDueDate As Object
   Private mvarReveiewBy As String
   Private mvarRemarks As String
   Private mvarOperator As Integer
   Private mvarSupervisor As Integer
   Private mvarStatus As Short
   Private mvarEntryDate As Object
   Private mvarDocumentDetails As String
   Private mvarScrutinyReq As Short
   Private mvarScrutinyDetails As String
   Private blnPass As Boolean
   Private blnReject As Boolean

   ''' <summary>
   ''' Table last returned by the data layer, kept between calls; InsertUpdateRecord treats Nothing
   ''' here as "nothing loaded yet, add a new row".
   ''' </summary>
   Private rsMain As System.Data.DataTable
   Private dr As System.Data.DataRow

   Public Property Auto_Renamed() As Integer
       Get
           Auto_Renamed = mvarAuto
       End Get
       Set(ByVal Value As Integer)
           mvarAuto = Value
       End Set
   End Property

   Public Property Acno() As Double
       Get
           Acno = mvarAcNo
       End Get
       Set(ByVal Value As Double)
           mvarAcNo = Value
       End Set
   End Property

   Public Property BranchCode() As Integer
       Get
           BranchCode = mvarBranchCode
       End Get
       Set(ByVal Value As Integer)
           mvarBranchCode = Value
       End Set
   End Property

   Public Property LimitNo() As Short
       Get
           LimitNo = mvarLimitNo
       End Get
       Set(ByVal Value As Short)
           mvarLimitNo = Value
       End Set
   End Property

   Public Property ReveiewDate() As Object
       Get
           ReveiewDate = mvarReveiewDate
       End Get
       Set(ByVal Value As Object)
           mvarReveiewDate = Value
       End Set
   End Property

   Public Property DueDate() As Object
       Get
           DueDate = mvarDueDate
       End Get
       Set(ByVal Value As Object)
           mvarDueDate = Value
       End Set
   End Property

   Public Property ReveiewBy() As String
       Get
           ReveiewBy = mvarReveiewBy
       End Get
       Set(ByVal Value As String)
           mvarReveiewBy = Value
       End Set
   End Property

   Public Property Remarks() As String
       Get
           Remarks = mvarRemarks
       End Get
       Set(ByVal Value As String)
           mvarRemarks = Value
       End Set
   End Property

   Public Property Operator_Renamed() As Integer
       Get
           Operator_Renamed = mvarOperator
       End Get
       Set(ByVal Value As Integer)
           mvarOperator = Value
       End Set
   End Property

   Public Property Supervisor() As Integer
       Get
           Supervisor = mvarSupervisor
       End Get
       Set(ByVal Value As Integer)
           mvarSupervisor = Value
       End Set
   End Property

   Public Property Status() As Short
       Get
           Status = mvarStatus
       End Get
       Set(ByVal Value As Short)
           mvarStatus = Value
       End Set
   End Property

   Public Property EntryDate() As Object
       Get
           EntryDate = mvarEntryDate
       End Get
       Set(ByVal Value As Object)
           mvarEntryDate = Value
       End Set
   End Property

   Public Property DocumentDetails() As String
       Get
           DocumentDetails = mvarDocumentDetails
       End Get
       Set(ByVal Value As String)
           mvarDocumentDetails = Value
       End Set
   End Property

   Public Property ScrutinyReq() As Short
       Get
           ScrutinyReq = mvarScrutinyReq
       End Get
       Set(ByVal Value As Short)
           mvarScrutinyReq = Value
       End Set
   End Property

   Public Property ScrutinyDetails() As String
       Get
           ScrutinyDetails = mvarScrutinyDetails
       End Get
       Set(ByVal Value As String)
           mvarScrutinyDetails = Value
       End Set
   End Property

   ''' <summary>
   ''' Called only after GetRecord has seen at least one row. Auto is read here but FillRs never
   ''' writes it back. A null Status, for example, reads back as 0.
   ''' </summary>
   Private Sub FillProperties()
       Try
           Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
           Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
           BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
           LimitNo = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNo")), 0, rsMain.Rows(0).Item("LimitNo"))
           ' Unlike the other columns, ReveiewDate is copied raw, so a null arrives as
           ' DBNull.Value rather than a default.
           ReveiewDate = rsMain.Rows(0).Item("ReveiewDate")
           DueDate = IIf(IsDBNull(rsMain.Rows(0).Item("DueDate")), DBNull.Value, rsMain.Rows(0).Item("DueDate"))
           ReveiewBy = IIf(IsDBNull(rsMain.Rows(0).Item("ReveiewBy")), "", rsMain.Rows(0).Item("ReveiewBy"))
           Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
           Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
           Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
           Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
           EntryDate = IIf(IsDBNull(rsMain.Rows(0).Item("EntryDate")), DBNull.Value, rsMain.Rows(0).Item("EntryDate"))
           DocumentDetails = IIf(IsDBNull(rsMain.Rows(0).Item("DocumentDetails")), "", rsMain.Rows(0).Item("DocumentDetails"))
           ScrutinyReq = IIf(IsDBNull(rsMain.Rows(0).Item("ScrutinyReq")), 0, rsMain.Rows(0).Item("ScrutinyReq"))
           ScrutinyDetails = IIf(IsDBNull(rsMain.Rows(0).Item("ScrutinyDetails")), "", rsMain.Rows(0).Item("ScrutinyDetails"))
       Catch ex As Exception
           Throw LANVOVEXError(ex, "FillProperties", g_modName)
       End Try
   End Sub

   ''' <summary>
   ''' Zero numbers and empty strings are saved as nulls: Acno 0 becomes DBNull and Remarks ""
   ''' becomes DBNull, and FillProperties turns them back into 0 and "" on the next load.
   ''' </summary>
   Private Sub FillRs()
       Try
           dr = rsMain.Rows(0)
           dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
           dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
           ' LimitNo has no zero check, so 0 is stored as 0, not as null.
           dr("LimitNo") = LimitNo
           ' IsNothing is false for DBNull.Value, so a date loaded as DBNull is written back as
           ' DBNull unchanged.
           dr("ReveiewDate") = IIf(IsNothing(ReveiewDate), DBNull.Value, ReveiewDate)
           dr("DueDate") = IIf(IsNothing(DueDate), DBNull.Value, DueDate)
           dr("ReveiewBy") = IIf(ReveiewBy = "", DBNull.Value, ReveiewBy)
           dr("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
           dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
           dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
           dr("Status") = IIf(Status = 0, DBNull.Value, Status)
           dr("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
           dr("DocumentDetails") = IIf(mvarDocumentDetails = "", DBNull.Value, mvarDocumentDetails)
           dr("ScrutinyReq") = IIf(mvarScrutinyReq = 0, DBNull.Value, mvarScrutinyReq)
           dr("ScrutinyDetails") = IIf(mvarScrutinyDetails = "", DBNull.Value, mvarScrutinyDetails)
       Catch ex As Exception
           Throw LANVOVEXError(ex, "FillRs", g_modName)
       End Try
   End Sub

   ''' <summary>
   ''' Replaces rsMain with whatever the data layer returns, even an empty table; with no rows the
   ''' properties keep their old values and the function returns its default False.
   ''' </summary>
   Public Function GetRecord(ByVal lngAuto As Integer) As Boolean
       Dim goData As Solroza.Banking.CBS.CBSData.dLimitReviewTrn
       Try
           goData = New Solroza.Banking.CBS.CBSData.dLimitReviewTrn
           rsMain = goData.GetRecord(lngAuto)
           If rsMain.Rows.Count > 0 Then
               FillProperties()
               GetRecord = True
           End If
       Catch ex As Exception
           Throw LANVOVEXError(ex, "GetRecord", g_modName)
       Finally
           goData = Nothing
       End Try
   End Function
    
   ''' <summary>
   ''' UpdateMode is taken ByRef but only read.
   ''' </summary>
   Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean

       'Creates/saves record using provided values to properties in database
       Dim goData As Solroza.Banking.CBS.CBSData.dLimitReviewTrn

       Try
           goData = New Solroza.Banking.CBS.CBSData.dLimitReviewTrn

		Dim lngCurrentWorkingDate As Object
           ' The branch working date is fetched on every call but used only as EntryDate of a
           ' newly added row; an existing row keeps the EntryDate it was loaded with.
           lngCurrentWorkingDate = FetchWorkingDate(BranchCode)
           ' A new row is added when nothing has been loaded yet, or in delayed-posting mode even
           ' if a record was loaded before; otherwise the loaded row 0 is updated in place.
           If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.INSERTUPDATE_DELAYEDPOSTING Then
               ' Loading key 0 refreshes rsMain with the table's columns; since FillRs writes into
               ' Rows(0), the row added below is the one filled only when this lookup returns no
               ' rows.
               GetRecord(0)
               ' Set after GetRecord(0), because a returned row would make FillProperties
               ' overwrite the properties, EntryDate included.
               EntryDate = lngCurrentWorkingDate
               dr = rsMain.NewRow()
               rsMain.Rows.Add(dr)
           End If
           FillRs()

           ' The data layer receives the whole table, and its Boolean result becomes this
           ' function's result.
           InsertUpdateRecord = goData.InsertUpdateRecord(rsMain)

       Catch ex As Exception
           Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
       Finally
           goData = Nothing
       End Try
   End Function

End Class
