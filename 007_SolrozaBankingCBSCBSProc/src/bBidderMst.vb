' Loads, edits and saves bidder master records, using a data-access object (dBidderMst) created
' fresh inside each method that needs it. GetRecord or GetRecordByLicNo caches the fetched
' DataTable in rsMain, and FillProperties copies its first row into the properties.
' InsertUpdateRecord goes the other way: FillRs copies the properties back into that row, then the
' whole table goes to the data layer. Pass and Reject chain these steps: load, check that
' supervisor and operator differ, set the authorisation fields, then save as an update. Every
' failure is rethrown through LANVOVEXError, tagged with a method label and g_modName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bBidderMst
   Inherits BusinessCommon

   Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bBidderMst"

   ''' <summary>
   ''' Table from the last fetch, shared by the fill methods and InsertUpdateRecord; both fill
   ''' methods read Rows(0), so it must hold at least one row when they run.
   ''' </summary>
   Private rsMain As DataTable
   ''' <summary>
   ''' Row being read or written; set by FillProperties, FillRs and the insert branch of
   ''' InsertUpdateRecord.
   ''' </summary>
   Private dr As DataRow

   ''' <summary>
   ''' Filled by Pass and Reject, always ending in "|", when they fail without throwing.
   ''' </summary>
   Public strError As String

   Private mvarAuto As Int16
   Private mvarBidderName As String
   Private mvarLicenseNumber As String
   Private mvarPlaceOfIssue As String
   Private mvarIsBlackListed As Int16
   Private mvarRemarks As String
   Private mvarSupervisor As Int32
   Private mvarOperator As Int32
   Private mvarIsAuthorised As Byte
   Private mvarStatus As Byte

   Public ErrorStr As String

   ''' <summary>
   ''' Copies row 0 of rsMain into the properties. Null flag and user columns become 0, a null
   ''' Remarks becomes "", and null Sign or Photo becomes Nothing.
   ''' </summary>
   Private Sub FillProperties()
      Try
         dr = rsMain.Rows(0)

         Me.Auto = IIf(IsDBNull(dr.Item("Auto")), DBNull.Value, dr.Item("Auto"))
         Me.BidderName = IIf(IsDBNull(dr.Item("BidderName")), DBNull.Value, dr.Item("BidderName"))
         Me.LicenseNumber = IIf(IsDBNull(dr.Item("LicenseNumber")), DBNull.Value, dr.Item("LicenseNumber"))
         Me.PlaceOfIssue = IIf(IsDBNull(dr.Item("PlaceOfIssue")), DBNull.Value, dr.Item("PlaceOfIssue"))
         Me.IsBlackListed = IIf(IsDBNull(dr.Item("IsBlackListed")), 0, dr.Item("IsBlackListed"))
         Me.Remarks = IIf(IsDBNull(dr.Item("Remarks")), "", dr.Item("Remarks"))
         ' The "Operator" column feeds Operator1, the value Pass and Reject compare with the
         ' supervisor.
         Me.Operator1 = IIf(IsDBNull(dr.Item("Operator")), 0, dr.Item("Operator"))
         Me.Supervisor = IIf(IsDBNull(dr.Item("Supervisor")), 0, dr.Item("Supervisor"))
         ' The column name differs from the property name ("Authorised" vs IsAuthorised).
         Me.IsAuthorised = IIf(IsDBNull(dr.Item("Authorised")), 0, dr.Item("Authorised"))
         Me.Status = IIf(IsDBNull(dr.Item("Status")), 0, dr.Item("Status"))
         Me.Sign = IIf(IsDBNull(dr.Item("Sign")), Nothing, dr.Item("Sign"))
         Me.Photo = IIf(IsDBNull(dr.Item("Photo")), Nothing, dr.Item("Photo"))

      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillProperties", g_modName)
      End Try
   End Sub

   ''' <summary>
   ''' Reverse of FillProperties, writing into row 0. Empty strings and Nothing arrays are stored as
   ''' DBNull, so a Remarks of "" is saved as null and later reads back as "". Auto is not written
   ''' here.
   ''' </summary>
   Private Sub FillRs()
      Try
         dr = rsMain.Rows(0)

         dr("BidderName") = IIf(Me.BidderName = "", DBNull.Value, Me.BidderName)
         dr("LicenseNumber") = IIf(Me.LicenseNumber = "", DBNull.Value, Me.LicenseNumber)
         dr("PlaceOfIssue") = IIf(Me.PlaceOfIssue = "", DBNull.Value, Me.PlaceOfIssue)
         dr("IsBlackListed") = Me.IsBlackListed
         dr("Remarks") = IIf(Me.Remarks = "", DBNull.Value, Me.Remarks)
         dr("Operator") = Me.Operator1
         dr("Supervisor") = Me.Supervisor
         dr("Authorised") = Me.IsAuthorised
         dr("Status") = Me.Status
         dr("Sign") = IIf(IsNothing(Me.Sign), DBNull.Value, Me.Sign)
         dr("Photo") = IIf(IsNothing(Me.Photo), DBNull.Value, Me.Photo)

      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillRs", g_modName)
      End Try
   End Sub

   ''' <summary>
   ''' Replaces rsMain even when no row matches. Returns True only if a row came back; otherwise it
   ''' falls through to the Boolean default, False, and the properties keep their earlier values.
   ''' </summary>
   Public Function GetRecord(ByVal pCode As Integer) As Boolean
      Dim dAccount As dBidderMst

      Try
         dAccount = New dBidderMst

         rsMain = dAccount.GetRecord(pCode)

         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            Return True
         End If

      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetRecord", g_modName)
      Finally
         dAccount = Nothing
      End Try
   End Function

   Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
      Dim dSales As dBidderMst

      Try
         dSales = New dBidderMst

         ' Runs when nothing is cached yet or an insert is requested. GetRecord(0) supplies the
         ' DataTable whose columns NewRow copies; the appended row gets its key from GetAutoNo.
         If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
            GetRecord(0)
            dr = rsMain.NewRow
            rsMain.Rows.Add(dr)
            dr("Auto") = GetAutoNo()
         End If

         ' Properties are written into the row only after any new row has been appended.
         FillRs()

         ' The save result comes straight from the data layer and is also this method's return
         ' value.
         InsertUpdateRecord = dSales.InsertUpdateRecord(rsMain)

         If InsertUpdateRecord Then
         End If


      Catch ex As Exception
         Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
      Finally
         dSales = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Thin pass-through to the data layer's GetAutoNo; InsertUpdateRecord uses it for the key of a
   ''' new row.
   ''' </summary>
   Public Function GetAutoNo() As Integer
      Dim dAccount As dBidderMst

      Try
         dAccount = New dBidderMst

         Return dAccount.GetAutoNo()

      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
      Finally
         dAccount = Nothing
      End Try
   End Function

   Public Function GetList() As DataTable
      Dim dSales As dBidderMst

      Try
         dSales = New dBidderMst

         Return dSales.GetList

      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetList", g_modName)
      Finally
         dSales = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Convenience overload that passes 0 as the bidder number.
   ''' </summary>
   Public Function CheckLicNumber(ByVal mLicNum As String) As Boolean
      Dim retval As Boolean = False
      Try
         retval = CheckLicNumber(mLicNum, 0)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "CheckLicNumber", g_modName)
      End Try
      Return retval
   End Function

   ''' <summary>
   ''' Forwards the license number and bidder number to the data layer and returns its answer
   ''' unchanged.
   ''' </summary>
   Public Function CheckLicNumber(ByVal mLicNum As String, ByVal BidderAuto As Integer) As Boolean
      Dim retval As Boolean = False
      Dim dBid As dBidderMst

      Try
         dBid = New dBidderMst
         retval = dBid.CheckLicNumber(mLicNum, BidderAuto)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "CheckLicNumber", g_modName)
      Finally
         dBid = Nothing
      End Try

      Return retval

   End Function

   ''' <summary>
   ''' The defaults of 0 for branch and supervisor are passed through as they are.
   ''' </summary>
   Public Function GetUnAuthorisedList(Optional ByVal pBranchId As Int32 = 0, Optional ByVal pSpr As Int32 = 0) As DataTable
      Dim dAccounts As dBidderMst

      Try
         dAccounts = New dBidderMst

         Return dAccounts.GetUnAuthorisedList(pBranchId, pSpr)

      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
      Finally
         dAccounts = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Authorises a record. Example: if the loaded Operator1 is 12 and pSpr is 12, strError gets
   ''' Msg0026 and False is returned without saving. Otherwise IsAuthorised becomes 1, Status
   ''' becomes 0 and the row is saved. A failed save leaves the result False and sets Msg0038.
   ''' </summary>
   Public Function Pass(ByVal pCode As Integer, ByRef pSpr As Int16) As Boolean
      Try

         If GetRecord(pCode) = True Then
            Me.Supervisor = pSpr
            If (Me.Supervisor = Me.Operator1) Then
               Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") + "|"
               Return False
            End If
            Me.IsAuthorised = 1
            Me.Status = 0
            ' Update mode with rsMain already loaded skips the insert branch, so FillRs writes
            ' into the fetched row.
            If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
               Pass = True
            Else
               Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0038") + "|"
            End If
         Else
            ' No record was found for pCode.
            Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0039") + "|"
            Return False
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "Pass", g_modName)
      End Try

   End Function

   ''' <summary>
   ''' Same flow as Pass, but it marks the record as rejected by setting Status to 9 instead of 0.
   ''' IsAuthorised is still set to 1, and the same-user check applies.
   ''' </summary>
   Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Int16) As Boolean
      Try

         If GetRecord(pCode) = True Then
            Me.Supervisor = pSpr
            If (Me.Supervisor = Me.Operator1) Then
               Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") + "|"
               Return False
            End If
            Me.IsAuthorised = 1
            Me.Status = 9
            If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
               Reject = True
            Else
               ' Unlike the other messages, this one is a literal string, not a resource lookup.
               Me.strError = "Error While Rejecting The Record|"
            End If
         Else
            Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0039") + "|"
            Return False
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "Reject", g_modName)
      End Try

   End Function

   ''' <summary>
   ''' Same as GetRecord but keyed by license number. It returns False when no row matches, and its
   ''' errors are labelled "LicNo".
   ''' </summary>
   Public Function GetRecordByLicNo(ByVal LicNo As String) As Boolean
      Dim dsales As dBidderMst

      Try
         dsales = New dBidderMst

         rsMain = dsales.GetRecordByLicNo(LicNo)

         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            Return True
         End If

      Catch ex As Exception
         Throw LANVOVEXError(ex, "LicNo", g_modName)
      Finally
         dsales = Nothing
      End Try
   End Function


   ''' <summary>
   ''' Row key read from the "Auto" column; new rows get their key from GetAutoNo instead of this
   ''' property.
   ''' </summary>
   Public Property Auto() As Int16
      Get
         Auto = mvarAuto

      End Get
      Set(ByVal Value As Int16)
         mvarAuto = Value
      End Set
   End Property

   Public Property BidderName() As String
      Get
         BidderName = mvarBidderName
      End Get
      Set(ByVal Value As String)
         mvarBidderName = Value
      End Set
   End Property

   Public Property LicenseNumber() As String
      Get
         LicenseNumber = mvarLicenseNumber
      End Get
      Set(ByVal Value As String)
         mvarLicenseNumber = Value
      End Set
   End Property

   Public Property PlaceOfIssue() As String
      Get
         PlaceOfIssue = mvarPlaceOfIssue
      End Get
      Set(ByVal Value As String)
         mvarPlaceOfIssue = Value
      End Set
   End Property


   ''' <summary>
   ''' Saved exactly as set; a null column reads as 0.
   ''' </summary>
   Public Property IsBlackListed() As Int16
      Get
         IsBlackListed = mvarIsBlackListed
      End Get
      Set(ByVal Value As Int16)
         mvarIsBlackListed = Value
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


   ''' <summary>
   ''' Set from pSpr by Pass and Reject before the same-user check against Operator1.
   ''' </summary>
   Public Property Supervisor() As Int32
      Get
         Supervisor = mvarSupervisor
      End Get
      Set(ByVal Value As Int32)
         mvarSupervisor = Value
      End Set
   End Property

   Public Property Operator1() As Int32
      Get
         Operator1 = mvarOperator
      End Get
      Set(ByVal Value As Int32)
         mvarOperator = Value
      End Set
   End Property

   ''' <summary>
   ''' Pass and Reject both set this to 1 before saving.
   ''' </summary>
   Public Property IsAuthorised() As Byte
      Get
         IsAuthorised = mvarIsAuthorised
      End Get
      Set(ByVal Value As Byte)
         mvarIsAuthorised = Value
      End Set
   End Property

   ''' <summary>
   ''' Set to 0 by Pass and to 9 by Reject.
   ''' </summary>
   Public Property Status() As Byte
      Get
         Status = mvarStatus
      End Get
      Set(ByVal Value As Byte)
         mvarStatus = Value
      End Set
   End Property

   ''' <summary>
   ''' Signature bytes; Nothing corresponds to a null column in both fill directions.
   ''' </summary>
   Private mvarSign() As Byte
   Public Property Sign() As Byte()
      Get
         Return mvarSign
      End Get
      Set(ByVal value() As Byte)
         mvarSign = value
      End Set
   End Property

   ''' <summary>
   ''' Photo bytes, mapped to DBNull the same way as Sign.
   ''' </summary>
   Private mvarPhoto() As Byte
   Public Property Photo() As Byte()
      Get
         Return mvarPhoto
      End Get
      Set(ByVal value() As Byte)
         mvarPhoto = value
      End Set
   End Property

End Class
