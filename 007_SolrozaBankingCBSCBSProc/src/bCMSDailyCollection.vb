' Holds one daily collection batch as properties and moves it between those properties and a
' one-row DataTable (rsMain) supplied by the data-layer class dCMSDailyCollection. GetRecord loads
' rsMain and copies its first row into the properties through FillProperties. InsertUpdateRecord
' copies the properties back through FillRs, hands rsMain to the data layer, and reloads the
' properties on success. IsValid checks the properties before saving, and Pass and Reject load a
' batch, stamp its authorisation fields and save it in Update mode. rsMain and ErrorStr are shared
' state, so an update needs a prior GetRecord on the same instance.
Imports System.Transactions
Imports System

Public Class bCMSDailyCollection
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block, and the wrapped result is
    ''' what callers receive instead of the raw exception.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCMSDailyCollection"

    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only
    ''' Rows(0) is ever read or written, so the instance represents a single batch at a time.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Reset to empty at the start of IsValid, Pass and Reject; GetRecord sets it only when no row
    ''' is found, so it can keep text from an earlier call.
    ''' </summary>
    Public ErrorStr As String

    Private mvarBatchID As Integer
    Private mvarBranchCode As Integer
    Private mvarCurrencyCode As String
    Private mvarCollAgentCode As Integer
    ''' <summary>
    ''' Declared Object so it can hold Nothing when the column is null; otherwise FillProperties
    ''' stores a Date produced by CDate.
    ''' </summary>
    Private mvarCollDate As Object
    Private mvarCashVouchers As Integer
    Private mvarCashAmount As Decimal
    ''' <summary>
    ''' Status fields are Short; FillRs writes any value of 0 or below as a database null, and
    ''' FillProperties reads a null back as 0.
    ''' </summary>
    Private mvarCashStatus As Short
    Private mvarClgVouchers As Integer
    Private mvarClgAmount As Decimal
    Private mvarClgStatus As Short
    Private mvarTrfVouchers As Integer
    Private mvarTrfAmount As Decimal
    Private mvarTrfStatus As Short
    Private mvarOCCVouchers As Integer
    Private mvarOCCAmount As Decimal
    Private mvarOCCStatus As Short
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' Entry and authorisation stamps are Short, so Integer values assigned from outside must fit
    ''' in the Short range or the assignment overflows.
    ''' </summary>
    Private mvarEntryOpr As Short
    Private mvarEntrySpr As Short
    Private mvarEntryNode As Short
    Private mvarEntryDate As Object
    Private mvarEntryAuthoNode As Short
    Private mvarEntryAuthoDate As Object


    Public Property BatchID() As Integer
        Get
            BatchID = mvarBatchID
        End Get
        Set(ByVal Value As Integer)
            mvarBatchID = Value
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

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property


    Public Property CollAgentCode() As Integer
        Get
            CollAgentCode = mvarCollAgentCode
        End Get
        Set(ByVal Value As Integer)
            mvarCollAgentCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns whatever was stored, which after FillProperties is either Nothing or a Date;
    ''' GetDateForDB converts it on the way back into the row.
    ''' </summary>
    Public Property CollDate() As Object
        Get
            CollDate = mvarCollDate
        End Get
        Set(ByVal Value As Object)
            mvarCollDate = Value
        End Set
    End Property


    Public Property CashVouchers() As Integer
        Get
            CashVouchers = mvarCashVouchers
        End Get
        Set(ByVal Value As Integer)
            mvarCashVouchers = Value
        End Set
    End Property


    Public Property CashAmount() As Decimal
        Get
            CashAmount = mvarCashAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCashAmount = Value
        End Set
    End Property


    Public Property CashStatus() As Short
        Get
            CashStatus = mvarCashStatus
        End Get
        Set(ByVal Value As Short)
            mvarCashStatus = Value
        End Set
    End Property


    Public Property ClgVouchers() As Integer
        Get
            ClgVouchers = mvarClgVouchers
        End Get
        Set(ByVal Value As Integer)
            mvarClgVouchers = Value
        End Set
    End Property


    Public Property ClgAmount() As Decimal
        Get
            ClgAmount = mvarClgAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarClgAmount = Value
        End Set
    End Property


    Public Property ClgStatus() As Short
        Get
            ClgStatus = mvarClgStatus
        End Get
        Set(ByVal Value As Short)
            mvarClgStatus = Value
        End Set
    End Property


    Public Property TrfVouchers() As Integer
        Get
            TrfVouchers = mvarTrfVouchers
        End Get
        Set(ByVal Value As Integer)
            mvarTrfVouchers = Value
        End Set
    End Property


    Public Property TrfAmount() As Decimal
        Get
            TrfAmount = mvarTrfAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTrfAmount = Value
        End Set
    End Property


    Public Property TrfStatus() As Short
        Get
            TrfStatus = mvarTrfStatus
        End Get
        Set(ByVal Value As Short)
            mvarTrfStatus = Value
        End Set
    End Property


    Public Property OCCVouchers() As Integer
        Get
            OCCVouchers = mvarOCCVouchers
        End Get
        Set(ByVal Value As Integer)
            mvarOCCVouchers = Value
        End Set
    End Property


    Public Property OCCAmount() As Decimal
        Get
            OCCAmount = mvarOCCAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarOCCAmount = Value
        End Set
    End Property


    Public Property OCCStatus() As Short
        Get
            OCCStatus = mvarOCCStatus
        End Get
        Set(ByVal Value As Short)
            mvarOCCStatus = Value
        End Set
    End Property


    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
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


    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Short)
            mvarEntryOpr = Value
        End Set
    End Property


    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal Value As Short)
            mvarEntrySpr = Value
        End Set
    End Property


    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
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


    Public Property EntryAuthoNode() As Short
        Get
            EntryAuthoNode = mvarEntryAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryAuthoNode = Value
        End Set
    End Property


    Public Property EntryAuthoDate() As Object
        Get
            EntryAuthoDate = mvarEntryAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryAuthoDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other codes, this value is written to the row unchanged even when it is 0, and
    ''' IsValid rejects 0 or below.
    ''' </summary>
    Private Mvarpickuppointcode As Integer
    Public Property PickupPointCode() As Integer
        Get
            Return Mvarpickuppointcode
        End Get
        Set(ByVal value As Integer)
            Mvarpickuppointcode = value
        End Set
    End Property


    ''' <summary>
    ''' Does nothing when rsMain is missing or empty, so the properties keep their previous values
    ''' in that case.
    ''' </summary>
    Private Sub FillProperties()
        Try

            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillProperties(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' BatchID, BranchCode, CollAgentCode and CurrencyCode are read without null checks; a null in
    ''' any of them fails the conversion and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try

            If IsNothing(dr) Then Exit Sub

            BatchID = dr("BatchID")
            BranchCode = dr("BranchCode")
            CollAgentCode = dr("CollAgentCode")
            ' Trimmed and upper-cased on read and again on write, so a stored " inr " round-trips
            ' as "INR".
            CurrencyCode = CStr(dr("CurrencyCode")).Trim.ToUpper
            ' Nullable date columns become Nothing rather than a default date, which GetDateForDB
            ' later receives unchanged.
            If dr.IsNull("CollDate") Then CollDate = Nothing Else CollDate = CDate(dr("CollDate"))
            If dr.IsNull("CashVouchers") Then CashVouchers = 0 Else CashVouchers = dr("CashVouchers")
            ' An amount is kept only when its voucher count is non-zero: CashVouchers 0 with a
            ' stored CashAmount of 500 loads as 0, matching FillRs, which writes a null amount
            ' whenever the count is 0 or below.
            If CashVouchers = 0 Then CashAmount = 0.0 Else If dr.IsNull("CashAmount") Then CashAmount = 0.0 Else CashAmount = dr("CashAmount")
            If dr.IsNull("CashStatus") Then CashStatus = 0 Else CashStatus = dr("CashStatus")
            If dr.IsNull("ClgVouchers") Then ClgVouchers = 0 Else ClgVouchers = dr("ClgVouchers")
            If ClgVouchers = 0 Then ClgAmount = 0.0 Else If dr.IsNull("ClgAmount") Then ClgAmount = 0.0 Else ClgAmount = dr("ClgAmount")
            If dr.IsNull("ClgStatus") Then ClgStatus = 0 Else ClgStatus = dr("ClgStatus")
            If dr.IsNull("TrfVouchers") Then TrfVouchers = 0 Else TrfVouchers = dr("TrfVouchers")
            If TrfVouchers = 0 Then TrfAmount = 0.0 Else If dr.IsNull("TrfAmount") Then TrfAmount = 0.0 Else TrfAmount = dr("TrfAmount")
            If dr.IsNull("TrfStatus") Then TrfStatus = 0 Else TrfStatus = dr("TrfStatus")
            If dr.IsNull("OCCVouchers") Then OCCVouchers = 0 Else OCCVouchers = dr("OCCVouchers")
            If OCCVouchers = 0 Then OCCAmount = 0.0 Else If dr.IsNull("OCCAmount") Then OCCAmount = 0.0 Else OCCAmount = dr("OCCAmount")
            If dr.IsNull("OCCStatus") Then OCCStatus = 0 Else OCCStatus = dr("OCCStatus")

            If dr.IsNull("Authorised") Then Authorised = 0 Else Authorised = dr("Authorised")
            If dr.IsNull("Status") Then Status = 0 Else Status = dr("Status")
            ' CInt yields an Integer that is then narrowed into a Short property, so a stored
            ' value above 32767 raises an overflow here.
            If dr.IsNull("EntryOpr") Then EntryOpr = 0 Else EntryOpr = CInt(dr("EntryOpr"))
            If dr.IsNull("EntrySpr") Then EntrySpr = 0 Else EntrySpr = CInt(dr("EntrySpr"))
            If dr.IsNull("EntryNode") Then EntryNode = 0 Else EntryNode = CInt(dr("EntryNode"))
            If dr.IsNull("EntryDate") Then EntryDate = Nothing Else EntryDate = CDate(dr("EntryDate"))
            If dr.IsNull("EntryAuthoNode") Then EntryAuthoNode = 0 Else EntryAuthoNode = CInt(dr("EntryAuthoNode"))
            If dr.IsNull("EntryAuthoDate") Then EntryAuthoDate = Nothing Else EntryAuthoDate = CDate(dr("EntryAuthoDate"))
            If dr.IsNull("PickupPointCode") Then PickupPointCode = 0 Else PickupPointCode = dr("PickupPointCode")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Like FillProperties, it silently skips when rsMain has no rows, leaving nothing to save.
    ''' </summary>
    Private Sub FillRs()
        Try


            If IsNothing(rsMain) Then Exit Sub

            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Maps every property except BatchID into the row, so the row keeps the batch ID it was loaded
    ''' or created with.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try

            If IsNothing(dr) Then Exit Sub

            dr("BranchCode") = BranchCode
            dr("CollAgentCode") = CollAgentCode
            dr("CollDate") = GetDateForDB(CollDate)
            dr("CurrencyCode") = CurrencyCode.Trim.ToUpper

            ' Zero or negative counts, codes and statuses are stored as nulls: CashVouchers -2
            ' writes null to both CashVouchers and CashAmount, even if CashAmount holds 300.
            If CashVouchers <= 0 Then dr("CashVouchers") = System.DBNull.Value Else dr("CashVouchers") = CashVouchers
            If CashVouchers <= 0 Then dr("CashAmount") = System.DBNull.Value Else dr("CashAmount") = CashAmount
            If CashStatus <= 0 Then dr("CashStatus") = System.DBNull.Value Else dr("CashStatus") = CashStatus
            If ClgVouchers <= 0 Then dr("ClgVouchers") = System.DBNull.Value Else dr("ClgVouchers") = ClgVouchers
            If ClgVouchers <= 0 Then dr("ClgAmount") = System.DBNull.Value Else dr("ClgAmount") = ClgAmount
            If ClgStatus <= 0 Then dr("ClgStatus") = System.DBNull.Value Else dr("ClgStatus") = ClgStatus
            If TrfVouchers <= 0 Then dr("TrfVouchers") = System.DBNull.Value Else dr("TrfVouchers") = TrfVouchers
            If TrfVouchers <= 0 Then dr("TrfAmount") = System.DBNull.Value Else dr("TrfAmount") = TrfAmount
            If TrfStatus <= 0 Then dr("TrfStatus") = System.DBNull.Value Else dr("TrfStatus") = TrfStatus
            If OCCVouchers <= 0 Then dr("OCCVouchers") = System.DBNull.Value Else dr("OCCVouchers") = OCCVouchers
            If OCCVouchers <= 0 Then dr("OCCAmount") = System.DBNull.Value Else dr("OCCAmount") = OCCAmount
            If OCCStatus <= 0 Then dr("OCCStatus") = System.DBNull.Value Else dr("OCCStatus") = OCCStatus
            If Authorised <= 0 Then dr("Authorised") = System.DBNull.Value Else dr("Authorised") = Authorised
            If Status <= 0 Then dr("Status") = System.DBNull.Value Else dr("Status") = Status
            If EntryOpr <= 0 Then dr("EntryOpr") = System.DBNull.Value Else dr("EntryOpr") = EntryOpr
            If EntrySpr <= 0 Then dr("EntrySpr") = System.DBNull.Value Else dr("EntrySpr") = EntrySpr
            If EntryNode <= 0 Then dr("EntryNode") = System.DBNull.Value Else dr("EntryNode") = EntryNode
            ' All three date columns go through GetDateForDB instead of being assigned directly,
            ' so Nothing dates are passed to that helper as well.
            dr("EntryDate") = GetDateForDB(EntryDate)
            If EntryAuthoNode <= 0 Then dr("EntryAuthoNode") = System.DBNull.Value Else dr("EntryAuthoNode") = EntryAuthoNode
            dr("EntryAuthoDate") = GetDateForDB(EntryAuthoDate)
            dr("PickupPointCode") = PickupPointCode

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces rsMain with the data layer's result for the given ID before checking it, so even a
    ''' failed lookup leaves rsMain holding whatever table came back.
    ''' </summary>
    Public Function GetRecord(ByVal BatchID As Integer) As Boolean
        Dim ds As Solroza.Banking.CBS.CBSData.dCMSDailyCollection
        Try

            ds = New Solroza.Banking.CBS.CBSData.dCMSDailyCollection

            rsMain = ds.GetRecord(BatchID)
            ' A missing table and an empty table are treated alike: the message keyed Trn0551 is
            ' placed in ErrorStr and the properties are not touched.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If

            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In Update mode it relies on rsMain already holding the row loaded by GetRecord; with an
    ''' empty rsMain FillRs writes nothing and the empty table is still passed to the data layer.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim ds As Solroza.Banking.CBS.CBSData.dCMSDailyCollection

        Try
            ds = New Solroza.Banking.CBS.CBSData.dCMSDailyCollection()

            If IsNothing(rsMain) Then rsMain = New DataTable
            ' Insert mode calls GetRecord(0) only to obtain a table from the data layer, ignores
            ' its result, appends a new row and forces Authorised and Status to 0; FillRs then
            ' writes to Rows(0), which is the new row when the lookup returned no rows.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then GetRecord(0) : rsMain.Rows.Add(rsMain.NewRow) : Authorised = 0 : Status = 0
            Call FillRs()

            ' The data layer's Boolean becomes this method's result directly; exceptions from it
            ' are wrapped like any other.
            InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)

            ' Reloads the properties from rsMain after a successful save so they reflect what the
            ' data layer left in the row.
            If InsertUpdateRecord Then Call FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Straight pass-through to the data layer for the given branch; it neither reads nor changes
    ''' rsMain or the properties.
    ''' </summary>
    Public Function GetUnAuthoEntryList(ByVal pBranchCode As Integer) As DataTable
        Dim ds As Solroza.Banking.CBS.CBSData.dCMSDailyCollection
        Try
            ds = New Solroza.Banking.CBS.CBSData.dCMSDailyCollection()
            Return ds.GetUnAuthoEntryList(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoEntryList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Collects every failing rule instead of stopping at the first one; the result stays False
    ''' unless ErrorStr is still empty at the end.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""

            ' Each message is appended with a trailing "|" so the caller can split the
            ' list.
            If BranchCode <= 0 Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0578") & "|"
            If IsNothing(CurrencyCode) OrElse CurrencyCode.Trim.Length = 0 Then ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0579") & "|"
            If CollAgentCode <= 0 Then
                ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0580") & "|"
            Else
                ' Existence of the collection agent is checked by loading it through its master
                ' class; a failed load adds the Trn0587 message, and the agent object is discarded
                ' afterwards.
                Dim oMst As New bCMSCollAgentMast
                If Not oMst.GetRecord(CollAgentCode, Nothing) Then
                    ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0587") & "|"
                End If
                oMst = Nothing
            End If
            If PickupPointCode <= 0 Then
                ' These two pickup point messages are literal text rather than resource lookups,
                ' but follow the same trailing "|" convention.
                ErrorStr += "Pickup point is required|"
            Else
                Dim oMst As New bCMSPickupPointMst
                If Not oMst.GetRecord(PickupPointCode, Nothing) Then
                    ErrorStr += "Pickup point code not found |"
                End If
                oMst = Nothing

            End If
            ' At least one of the four voucher counts must be positive; all four at 0 adds a
            ' single Trn0581 message.
            If CashVouchers <= 0 AndAlso ClgVouchers <= 0 AndAlso TrfVouchers <= 0 AndAlso OCCVouchers <= 0 Then ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0581") & "|"
            ' Each positive count needs a positive amount: ClgVouchers 3 with ClgAmount 0 adds
            ' Trn0583, while ClgVouchers 0 with any amount adds nothing.
            If CashVouchers > 0 AndAlso CashAmount <= 0 Then ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0582") & "|"
            If ClgVouchers > 0 AndAlso ClgAmount <= 0 Then ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0583") & "|"
            If TrfVouchers > 0 AndAlso TrfAmount <= 0 Then ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0584") & "|"
            If OCCVouchers > 0 AndAlso OCCAmount <= 0 Then ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0585") & "|"

            ' Example: BranchCode 0 and no vouchers leaves two "|"-terminated messages, so the
            ' function returns its default False.
            If ErrorStr.Trim.Length = 0 Then IsValid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the batch into rsMain, rejects it if already authorised or if pSpr equals the stored
    ''' EntryOpr, then stamps it and saves in Update mode.
    ''' </summary>
    Public Function Pass(ByVal pBatchID As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Try
            ErrorStr = ""

            ' Any lookup failure is reported with Trn0218, overwriting the Trn0551 text that
            ' GetRecord placed in ErrorStr.
            If Not GetRecord(pBatchID) Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0218") : Return False
            If Authorised = 1 Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0238") : Return False
            ' The supervisor number must differ from the operator who entered the batch; equal
            ' values stop here without saving.
            If EntryOpr = pSpr Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0586") : Return False

            ' Passing leaves Status 0, which FillRs stores as null, and sets Authorised to 1 so a
            ' later Pass or Reject stops at the Authorised check.
            Status = 0
            Authorised = 1
            ' pSpr and pAuthoNode are Integer while the properties are Short, so values above
            ' 32767 raise an overflow that is rethrown through LANVOVEXError.
            EntrySpr = pSpr
            EntryAuthoNode = pAuthoNode
            ' The local clock is used for the authorisation date; GetDateForDB handles it on the
            ' way into the row.
            EntryAuthoDate = Date.Now
            ' Update mode skips the insert branch, so the save writes into the row that GetRecord
            ' just loaded into rsMain.
            Pass = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same load, check, stamp and save sequence as Pass, but without comparing pSpr to
    ''' EntryOpr.
    ''' </summary>
    Public Function Reject(ByVal pBatchID As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Try
            ErrorStr = ""

            If Not GetRecord(pBatchID) Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0218") : Return False
            If Authorised = 1 Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0238") : Return False

            ' Status 9 is what separates a rejected batch from a passed one, since both end with
            ' Authorised set to 1.
            Status = 9
            Authorised = 1
            EntrySpr = pSpr
            EntryAuthoNode = pAuthoNode
            EntryAuthoDate = Date.Now
            Reject = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

End Class
