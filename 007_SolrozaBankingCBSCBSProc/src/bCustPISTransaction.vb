' Holds one customer share purchase or sale transaction as properties, loads it from the
' dCustPISTransaction data layer and saves it back, and applies authorisation. GetRecord fills
' rsMain and copies its first row into the properties with FillProperties. InsertUpdateRecord
' copies the properties back with FillRs and hands the table to the data layer, so an update needs
' a prior load. Pass marks a loaded record authorised and saves it. It then either books a new
' holding lot for a purchase or draws a sale down from the customer's existing lots, writing
' capital-gain rows. Reject saves the record as authorised with status 9 and changes no holdings.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bCustPISTransaction
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in each catch block, so wrapped exceptions
    ''' carry where they were raised.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustPISTransaction"
#Region " Declarations "
    ''' <summary>
    ''' Table last returned by the data layer. FillProperties reads and FillRs writes only its first
    ''' row, and InsertUpdateRecord sends the whole table back, so it must hold the loaded record
    ''' before an update.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Reason for the last False result from a lookup or authorisation, or the joined failure
    ''' messages from IsValid. Only IsValid clears it, so read it right after the call that failed.
    ''' </summary>
    Public ErrorStr As String
#End Region

#Region " Properties "
    Private mvarAutoNo As Integer
    Private mvarDailyAuto As Integer
    ''' <summary>
    ''' Object-typed so it can hold Nothing. FillProperties stores a Date here, and the lookup and
    ''' authorisation methods test dates with IsDateNull.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Backs SelPurc. Pass treats 1 as a sale and any other value as a purchase, and IsValid
    ''' accepts only 1 or 2.
    ''' </summary>
    Private mvarCrDr As Short
    Private mvarScriptCode As String
    Private mvarLECNo As String
    Private mvarLECDate As Object
    Private mvarQty As Integer
    Private mvarRate As Decimal
    ''' <summary>
    ''' Never set directly: the Qty and Rate setters recompute it as Rate times Qty, and FillRs
    ''' saves this value to the Amount column.
    ''' </summary>
    Private mvarAmount As Decimal
    Private mvarTransactionCode As Short
    Private mvarOpr As Short
    Private mvarEntryTime As Object
    Private mvarNode As Short
    Private mvarSpr As Short
    Private mvarAuthoTime As Object
    Private mvarAuthoNode As Short
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarCustomerCode As Integer
    Private mvarRefrenceNo As String
    Private mvarRemarks As String
#End Region

#Region " Properties "
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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
    Public Property SelPurc() As Short
        Get
            SelPurc = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property
    Public Property ScriptCode() As String
        Get
            ScriptCode = mvarScriptCode
        End Get
        Set(ByVal Value As String)
            mvarScriptCode = Value
        End Set
    End Property
    Public Property LECNo() As String
        Get
            LECNo = mvarLECNo
        End Get
        Set(ByVal Value As String)
            mvarLECNo = Value
        End Set
    End Property
    Public Property LECDate() As Object
        Get
            LECDate = mvarLECDate
        End Get
        Set(ByVal Value As Object)
            mvarLECDate = Value
        End Set
    End Property
    Public Property Qty() As Integer
        Get
            Qty = mvarQty
        End Get
        Set(ByVal Value As Integer)
            mvarQty = Value
            ' Recomputed on each change so Amount follows the quantity; e.g. Qty 100 with Rate
            ' 12.50 gives 1250.
            mvarAmount = mvarRate * mvarQty
        End Set
    End Property
    Public Property Rate() As Decimal
        Get
            Rate = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
            ' Same product as in the Qty setter, so the order in which the two are set does not
            ' change the final Amount. While only one of them is set the other is still 0, giving
            ' Amount 0.
            mvarAmount = mvarRate * mvarQty
        End Set
    End Property
    Public ReadOnly Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
    End Property
    Public Property TransactionCode() As Short
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal Value As Short)
            mvarTransactionCode = Value
        End Set
    End Property
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property Node() As Short
        Get
            Node = mvarNode
        End Get
        Set(ByVal Value As Short)
            mvarNode = Value
        End Set
    End Property
    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
        End Set
    End Property
    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthoTime = Value
        End Set
    End Property
    Public Property AuthoNode() As Short
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthoNode = Value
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
    Public Property CustomerCode() As Integer
        Get
            CustomerCode = mvarCustomerCode
        End Get
        Set(ByVal Value As Integer)
            mvarCustomerCode = Value
        End Set
    End Property
    Public Property RefrenceNo() As String
        Get
            RefrenceNo = mvarRefrenceNo
        End Get
        Set(ByVal Value As String)
            mvarRefrenceNo = Value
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


    Private mvarShareScriptMst As bShareScriptMaster
    ''' <summary>
    ''' Created on first read and kept, so repeated reads share one instance. FillOtherProperties
    ''' loads it and Dispose releases it.
    ''' </summary>
    Public ReadOnly Property ShareScriptMst() As bShareScriptMaster
        Get
            If IsNothing(mvarShareScriptMst) Then
                mvarShareScriptMst = New bShareScriptMaster
            End If
            ShareScriptMst = mvarShareScriptMst
        End Get
    End Property

    Private mvarCustPISDetails As bCustomerPISDetails
    ''' <summary>
    ''' Created lazily like ShareScriptMst. FillOtherProperties loads it with the customer's details
    ''' by CustomerCode.
    ''' </summary>
    Public ReadOnly Property CustPISDetails() As bCustomerPISDetails
        Get
            If IsNothing(mvarCustPISDetails) Then
                mvarCustPISDetails = New bCustomerPISDetails()
            End If
            CustPISDetails = mvarCustPISDetails
        End Get
    End Property

#End Region


#Region " Private Functions "
    ''' <summary>
    ''' Copies the first row of rsMain into the properties. It does nothing when no table or no row
    ''' was loaded, and the earlier property values then remain.
    ''' </summary>
    Private Sub FillProperties()

        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Maps one stored row onto the properties. Nullable columns become 0, an empty string or
    ''' Nothing, which FillRs turns back into DBNull, so a load-then-save round trip keeps nulls as
    ''' nulls.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If (IsNothing(dr)) Then Exit Sub

            AutoNo = dr.Item("Auto")
            DailyAuto = dr.Item("DailyAuto")
            TrnDate = CDate(dr.Item("TrnDate"))
            BranchCode = dr.Item("BranchCode")
            SelPurc = dr.Item("SelPurc")
            ScriptCode = CStr(dr.Item("ScriptCode")).Trim

            CustomerCode = dr.Item("CustomerCode")
            If IsDBNull(dr.Item("LECNo")) Then
                Me.LECNo = ""
            Else
                Me.LECNo = CStr(dr.Item("LECNo")).Trim()
            End If
            If IsDBNull(dr.Item("LECDate")) Then
                Me.LECDate = Nothing
            Else
                Me.LECDate = CDate(dr.Item("LECDate"))
            End If
            If IsDBNull(dr.Item("RefrenceNo")) Then
                Me.RefrenceNo = ""
            Else
                Me.RefrenceNo = CStr(dr.Item("RefrenceNo")).Trim()
            End If
            If IsDBNull(dr.Item("Remarks")) Then
                Me.Remarks = ""
            Else
                Me.Remarks = CStr(dr.Item("Remarks")).Trim()
            End If
            ' Amount is not read from the row. Once both setters run, it equals the stored Qty
            ' times Rate rather than the stored Amount column.
            Qty = dr.Item("Qty")
            Rate = dr.Item("Rate")

            TransactionCode = CInt(dr.Item("TransactionCode"))
            If IsDBNull(dr.Item("Opr")) Then
                Opr = 0
            Else
                Opr = CDec(dr.Item("Opr"))
            End If
            If IsDBNull(dr.Item("EntryTime")) Then
                EntryTime = Nothing
            Else
                EntryTime = CDate(dr.Item("EntryTime"))
            End If
            If IsDBNull(dr.Item("Node")) Then
                Node = 0
            Else
                Node = CDec(dr.Item("Node"))
            End If
            If IsDBNull(dr.Item("Spr")) Then
                Spr = 0
            Else
                Spr = dr.Item("Spr")
            End If
            If IsDBNull(dr.Item("AuthoTime")) Then
                AuthoTime = Nothing
            Else
                AuthoTime = CDate(dr.Item("AuthoTime"))
            End If
            If IsDBNull(dr.Item("AuthoNode")) Then
                AuthoNode = 0
            Else
                AuthoNode = dr.Item("AuthoNode")
            End If
            If IsDBNull(dr.Item("Authorised")) Then
                Authorised = 0
            Else
                Authorised = dr.Item("Authorised")
            End If
            If IsDBNull(dr.Item("Status")) Then
                Status = 0
            Else
                Status = dr.Item("Status")
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain. With no table or no row nothing is
    ''' written, and InsertUpdateRecord then sends the table unchanged.
    ''' </summary>
    Private Sub FillRs()

        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' The Auto column is not written, so the row keeps whatever key it was loaded or created with.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)

        Try

            If IsNothing(dr) Then Exit Sub

            dr.Item("DailyAuto") = DailyAuto
            dr.Item("TrnDate") = CDate(TrnDate)
            dr.Item("BranchCode") = BranchCode
            dr.Item("SelPurc") = SelPurc
            dr.Item("ScriptCode") = ScriptCode.Trim

            dr.Item("CustomerCode") = CustomerCode
            ' Blank or whitespace-only strings are stored as DBNull rather than as an empty
            ' string. FillProperties reads DBNull back as an empty string.
            If String.IsNullOrEmpty(LECNo) OrElse LECNo.Trim = "" Then
                dr.Item("LECNo") = DBNull.Value
            Else
                dr.Item("LECNo") = Me.LECNo.Trim()
            End If
            ' GetDateForDB converts the Object-typed dates LECDate, EntryTime and AuthoTime for
            ' their columns.
            dr.Item("LECDate") = GetDateForDB(LECDate)
            If String.IsNullOrEmpty(RefrenceNo) OrElse RefrenceNo.Trim = "" Then
                dr.Item("RefrenceNo") = DBNull.Value
            Else
                dr.Item("RefrenceNo") = Me.RefrenceNo.Trim()
            End If
            If String.IsNullOrEmpty(Remarks) OrElse Remarks.Trim = "" Then
                dr.Item("Remarks") = DBNull.Value
            Else
                dr.Item("Remarks") = Me.Remarks.Trim()
            End If
            dr.Item("Qty") = Qty
            dr.Item("Rate") = Rate
            dr.Item("Amount") = Amount

            dr.Item("TransactionCode") = TransactionCode
            ' Codes of 0 or below are stored as DBNull, and FillProperties maps DBNull back to 0.
            ' So 0 means not set for Opr, Node, Spr, AuthoNode, Authorised and Status.
            If Opr <= 0 Then
                dr.Item("Opr") = DBNull.Value
            Else
                dr.Item("Opr") = Opr
            End If
            dr.Item("EntryTime") = GetDateForDB(EntryTime)
            If Node <= 0 Then
                dr.Item("Node") = DBNull.Value
            Else
                dr.Item("Node") = Node
            End If
            If Spr <= 0 Then
                dr.Item("Spr") = DBNull.Value
            Else
                dr.Item("Spr") = Spr
            End If
            dr.Item("AuthoTime") = GetDateForDB(AuthoTime)
            If AuthoNode <= 0 Then
                dr.Item("AuthoNode") = DBNull.Value
            Else
                dr.Item("AuthoNode") = AuthoNode
            End If
            If Authorised <= 0 Then
                dr.Item("Authorised") = DBNull.Value
            Else
                dr.Item("Authorised") = Authorised
            End If
            If Status <= 0 Then
                dr.Item("Status") = DBNull.Value
            Else
                dr.Item("Status") = Status
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

#End Region

#Region " Public Functions "
    ''' <summary>
    ''' Loads by branch, date and daily number, and fills the properties on success. A date that
    ''' IsDateNull rejects is sent as Date.MinValue. On no match it returns False with ErrorStr set
    ''' and leaves the properties as they were, though rsMain now holds the data layer's result.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Object, ByVal DailyAutoNo As Integer) As Boolean

        Dim mocPISTransaction As dCustPISTransaction

        Try
            mocPISTransaction = New dCustPISTransaction()

            If IsDateNull(TrnDate) Then
                rsMain = mocPISTransaction.GetRecord(BranchID, Date.MinValue, DailyAutoNo)
            Else
                rsMain = mocPISTransaction.GetRecord(BranchID, CDate(TrnDate), DailyAutoNo)
            End If

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If

            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            mocPISTransaction = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same flow as the other overload but keyed by AutoNo alone. InsertUpdateRecord calls it with
    ''' 0 to obtain the table a new row is added to.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Dim mocPISTransaction As dCustPISTransaction
        Try
            mocPISTransaction = New dCustPISTransaction()
            rsMain = mocPISTransaction.GetRecord(AutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            mocPISTransaction = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties and returns the data layer's result as is. For an update,
    ''' rsMain must already hold the record from GetRecord, and its row 0 is overwritten. For an
    ''' insert it first calls GetRecord(0), which on no match leaves the properties untouched. It
    ''' then appends a new row, which FillRs fills when that row is row 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Dim mocPISTransaction As dCustPISTransaction
        Try
            mocPISTransaction = New dCustPISTransaction()

            ' An update on an object that was never loaded gets this empty table, so FillRs writes
            ' nothing into it.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FillRs()
            Return mocPISTransaction.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            mocPISTransaction = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs every check and appends each failure message to ErrorStr, returning True only when none
    ''' failed. Qty and Rate must both be above zero, so Amount is above zero for a valid record.
    ''' </summary>
    Public Function IsValid() As Boolean

        Try
            ErrorStr = ""
            If DailyAuto <= 0 Then ErrorStr = "DailyAuto is required"
            If IsDateNull(TrnDate) Then ErrorStr += "TrnDate is required|"
            If BranchCode <= 0 Then ErrorStr += "BranchCode is required|"
            ' Only 1 and 2 pass; Pass routes 1 to the sale path and 2 to the purchase path.
            If SelPurc <> 1 AndAlso SelPurc <> 2 Then ErrorStr += "SelPurc muse be 1 or 2|"
            If String.IsNullOrEmpty(ScriptCode) OrElse ScriptCode.Trim.Length = 0 Then ErrorStr += "ScriptCode is required|"

            If Qty <= 0 Then ErrorStr += "Quantity is required|"
            If Rate <= 0 Then ErrorStr += "Rate is required|"
            If TransactionCode <= 0 Then ErrorStr += "TransactionCode is required|"

            If ErrorStr.Trim.Length = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Declines the record. It loads the record, refuses if Authorised is already 1, then saves it
    ''' with Authorised 1, Status 9 and the given Spr, AuthoNode and AuthoTime, leaving holdings
    ''' untouched. Pass also sets Authorised to 1, so a record handled by either method is refused
    ''' by both afterwards.
    ''' </summary>
    Public Function Reject(ByVal pBranchID As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer _
    , ByVal pSpr As Short, ByVal pAuthoNode As Short, ByVal pAuthoTime As Object) As Boolean

        Dim IsNewTrn As Boolean = False
        Try

            Reject = False
            If IsDateNull(TrnDate) Then
                IsNewTrn = True
            End If
            ' Loading by the parameters replaces every property with the stored values before the
            ' checks run.
            If GetRecord(pBranchID, pTrnDate, pAutoNo) = False Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If
            If Authorised = 1 Then
                ErrorStr = "Record is already authorised"
                Return False
            End If
            Authorised = 1
            Status = 9
            Spr = pSpr
            AuthoNode = pAuthoNode
            AuthoTime = pAuthoTime
            Reject = InsertUpdateRecord(DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Loads the record and refuses if Authorised is already 1. It then saves it as authorised with
    ''' the given Spr, AuthoNode and AuthoTime, and only if that save succeeds does it update
    ''' holdings.
    ''' </summary>
    Public Function Pass(ByVal pBranchID As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer _
    , ByVal pSpr As Short, ByVal pAuthoNode As Short, ByVal pAuthoTime As Object) As Boolean

        Dim IsNewTrn As Boolean = False
        Try

            Pass = False
            If IsDateNull(pTrnDate) Then
                IsNewTrn = True
            End If
            If GetRecord(pBranchID, pTrnDate, pAutoNo) = False Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If
            If Authorised = 1 Then
                ErrorStr = "Record is already authorised"
                Return False
            End If
            Authorised = 1
            Spr = pSpr
            AuthoNode = pAuthoNode
            AuthoTime = pAuthoTime
            Pass = InsertUpdateRecord(DataUpdateEnum.Update)

            ' The record is already saved as authorised here, so if the holdings step returns
            ' False, Pass returns False while the authorisation stays written.
            If Pass Then
                If SelPurc = 1 Then
                    Pass = UpdateCustScriptBalForSell()
                Else
                    Pass = UpdateCustScriptBalForPurchase()
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try

    End Function


    ''' <summary>
    ''' Records a purchase as a new holding lot for the customer and script, linked to this
    ''' transaction by PISAuto. Balance starts at the full quantity: buying 100 at 12.50 gives a lot
    ''' with Qty 100, Balance 100 and PurchaseRate 12.50, which later sales draw down.
    ''' </summary>
    Private Function UpdateCustScriptBalForPurchase() As Boolean
        UpdateCustScriptBalForPurchase = False
        Dim mocScriptBalMst As bCustScriptBalanceMst
        Try
            mocScriptBalMst = New bCustScriptBalanceMst()

            mocScriptBalMst.PISAuto = AutoNo
            mocScriptBalMst.CustomerCode = CustomerCode
            mocScriptBalMst.TrnDate = CDate(TrnDate)
            mocScriptBalMst.ScriptCode = ScriptCode
            mocScriptBalMst.PurchaseRate = Rate
            mocScriptBalMst.Qty = Qty
            mocScriptBalMst.Balance = Qty

            Return mocScriptBalMst.InsertUpdateRecord(DataUpdateEnum.Insert)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustScriptBalForPurchase", gModuleName)
        Finally
            mocScriptBalMst = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Draws the sold quantity down from the customer's lots for this script, in the order
    ''' GetListForScript returns them, and writes one capital-gain row per lot touched. With no lots
    ''' it returns True and changes nothing. Lot balances are saved first, and the capital-gain rows
    ''' only if that save succeeds.
    ''' </summary>
    Private Function UpdateCustScriptBalForSell() As Boolean
        UpdateCustScriptBalForSell = False

        Dim mocScriptBalMst As dCustScriptBalanceMst
        Dim mocCustCapitalGain As dCustCapitalGain

        Dim rsCustScriptBal, rsCustomerCapGain As DataTable
        Dim drCustScriptBal, drCustomerCapGain As DataRow
        Dim SellQty As Integer
        Dim ScriptStock As Integer
        Try

            mocScriptBalMst = New dCustScriptBalanceMst()
            SellQty = Qty

            rsCustScriptBal = mocScriptBalMst.GetListForScript(CustomerCode, ScriptCode.Trim())

            If IsNothing(rsCustScriptBal) OrElse rsCustScriptBal.Rows.Count = 0 Then Return True

            mocCustCapitalGain = New dCustCapitalGain
            ' The table returned for key 0 receives the new capital-gain rows through NewRow.
            rsCustomerCapGain = mocCustCapitalGain.GetRecord(0)

            ' If the lots together hold less than the sale quantity, the loop ends with every lot
            ' at 0 and SellQty still above zero, and no error is raised for the remainder.
            For Each drCustScriptBal In rsCustScriptBal.Rows
                ' Stops once the sale is fully covered, so later lots are left unchanged.
                If SellQty <= 0 Then Exit For
                ScriptStock = drCustScriptBal.Item("Balance")

                drCustomerCapGain = rsCustomerCapGain.NewRow()

                drCustomerCapGain.Item("PISAuto") = drCustScriptBal.Item("PISAuto")
                drCustomerCapGain.Item("CustomerCode") = CustomerCode
                drCustomerCapGain.Item("ScriptCode") = ScriptCode
                drCustomerCapGain.Item("PurchaseDate") = drCustScriptBal.Item("TrnDate")
                drCustomerCapGain.Item("SellingDate") = TrnDate
                ' Whole days between the lot's purchase date and this sale's date; a lot bought 10
                ' days before the sale gives 10.
                drCustomerCapGain.Item("HoldDays") = DateDiff(DateInterval.Day, CDate(drCustomerCapGain.Item("PurchaseDate")), CDate(TrnDate))
                drCustomerCapGain.Item("PurchaseRate") = drCustScriptBal.Item("PurchaseRate")
                drCustomerCapGain.Item("SellingRate") = Rate

                ' A lot that covers the rest of the sale gives up only what is needed. Otherwise
                ' the lot is emptied and the remainder carries to the next lot. Selling 150
                ' against lots of 100 and 80 takes the first to 0 with a gain row of 100, and the
                ' second to 30 with a gain row of 50.
                If ScriptStock >= SellQty Then
                    drCustScriptBal.Item("Balance") = ScriptStock - SellQty
                    drCustomerCapGain.Item("Qty") = SellQty
                    SellQty = 0
                Else
                    drCustomerCapGain.Item("Qty") = ScriptStock
                    SellQty = SellQty - ScriptStock
                    drCustScriptBal.Item("Balance") = 0
                End If

                ' Gain or loss on the quantity taken from this lot, (SellingRate minus
                ' PurchaseRate) times Qty. For example, (20 minus 15) times 100 gives 500, and a
                ' loss gives a negative value.
                drCustomerCapGain.Item("ProfitLoss") = (CDec(drCustomerCapGain.Item("SellingRate")) * CInt(drCustomerCapGain.Item("Qty"))) - (CDec(drCustomerCapGain.Item("PurchaseRate")) * CInt(drCustomerCapGain.Item("Qty")))
                rsCustomerCapGain.Rows.Add(drCustomerCapGain)
            Next
            UpdateCustScriptBalForSell = mocScriptBalMst.InsertUpdateRecord(rsCustScriptBal)

            If UpdateCustScriptBalForSell Then
                UpdateCustScriptBalForSell = mocCustCapitalGain.InsertUpdateRecord(rsCustomerCapGain)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustScriptBalForSell", gModuleName)
        Finally
            mocScriptBalMst = Nothing
            mocCustCapitalGain = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's unauthorised list for the branch and date. When IsDateNull rejects
    ''' the date it returns Nothing without querying.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal BranchID As Integer, ByVal TrnDate As Object) As DataTable

        GetUnAuthorisedList = Nothing
        Try

            If Not IsDateNull(TrnDate) Then
                GetUnAuthorisedList = (New dCustPISTransaction).GetUnAuthorisedList(BranchID, CDate(TrnDate))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Loads the script master by the trimmed, upper-cased ScriptCode and the customer details by
    ''' CustomerCode. Each lookup is skipped when its key is blank or not positive. The lookups' own
    ''' results are ignored, so it returns True unless an exception is raised.
    ''' </summary>
    Public Function FillOtherProperties() As Boolean
        Try
            If IsNothing(mvarShareScriptMst) Then
                mvarShareScriptMst = New bShareScriptMaster
            End If
            If IsNothing(mvarCustPISDetails) Then
                mvarCustPISDetails = New bCustomerPISDetails
            End If

            If ScriptCode IsNot Nothing AndAlso ScriptCode.Trim.Length > 0 Then
                mvarShareScriptMst.GetRecordByScriptCode(ScriptCode.Trim.ToUpper, Nothing)
            End If

            If CustomerCode > 0 Then
                mvarCustPISDetails.GetRecord(CustomerCode)
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillOtherProperties", gModuleName)
        End Try
    End Function

#End Region

#Region "IDisposable Support"
    Private disposed As Boolean = False    ' To detect redundant calls

    ''' <summary>
    ''' Releases the related objects and the loaded table on the first call. The disposed flag makes
    ''' later calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The related objects are disposed only when disposing is True. The table is cleared and
    ''' disposed, and all three references are dropped, in either case.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If Not mvarShareScriptMst Is Nothing Then
                    mvarShareScriptMst.Dispose()
                End If
                If Not mvarCustPISDetails Is Nothing Then
                    mvarCustPISDetails.Dispose()
                End If
            End If
            disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            mvarShareScriptMst = Nothing
            mvarCustPISDetails = Nothing
            rsMain = Nothing
        End If
    End Sub
#End Region

End Class
