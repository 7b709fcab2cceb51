' Holds one payment record in properties, loads it from and writes it to a one-row DataTable
' through dTrnOthPayment, and posts the account entries for a government tax payment through
' bDailyTransactions and dTDSMaster. GetRecord fills rsMain and copies row 0 into the properties;
' InsertUpdateRecord copies the properties back into row 0 and hands the table to the data layer,
' so callers set properties between those two calls. InsUpdPayToGov first posts entries through
' PostAcEntryforTDSGovPay and only then records the payment, passing on the DailyAuto that the
' posting may have set. rsMain and DailyTrans are shared state that Dispose releases.
Imports System.text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlTypes
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData

Imports Solroza.Banking.CBS.CBSProc.DLTbMain

Public Class bTrnOthPayment : Inherits BusinessCommon : Implements IDisposable
   ''' <summary>
   ''' Public so a caller can supply a prepared instance before InsUpdPayToGov.
   ''' PostAcEntryforTDSGovPay reuses it for both of its postings and never assigns Amount, so the
   ''' adjust entry carries whatever Amount this instance already holds.
   ''' </summary>
   Public DailyTrans As bDailyTransactions
   ''' <summary>
   ''' Passed to LANVOVEXError so that errors name this class.
   ''' </summary>
   Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnOthPayment"
   ''' <summary>
   ''' Set by the first Dispose call so that later calls skip all cleanup.
   ''' </summary>
   Private disposed As Boolean = False
   Private mvarBranchCode As Integer         'Local copy
   Private mvarDailyTrnNo As Integer         'Local copy
   ''' <summary>
   ''' Typed Object so it can hold DBNull.Value, which FillProperties stores when the column is NULL
   ''' and FillRs writes back as is.
   ''' </summary>
   Private mvarTrnDate As Object             'Local copy
   Private mvarPaymentAmount As Decimal          'Local copy
   Private mvarPartyName As String           'Local copy
   Private mvarPanNo As String           'Local copy
   Private mvarSectionNo As String           'Local copy
   Private mvarParticulars As String         'Local copy
   ''' <summary>
   ''' Typed Object so a NULL column survives as DBNull.Value; it also becomes both TrnDate and
   ''' ValueDate of the adjust entry posted in PostAcEntryforTDSGovPay.
   ''' </summary>
   Private mvarPaymentDate As Object         'Local copy
   Private mvarPaymentBank As String         'Local copy
   Private mvarPaymentBranch As String       'Local copy
   Private mvarPaymentOpr As Integer         'Local copy
   Private mvarPaymentSup As Integer         'Local copy
   Private mvarPaymentRemarks As String      'Local copy
   Private mvarStatus As Integer         'Local copy
   Private mvarTDSAmount As Decimal          'Local copy
   Private ErrorStr As String
   Private mvarDailyAuto As Integer
   Private mvarGovPayNode As Short
   Private mvarPaymentMode As Short
   Private mvarTDSTaxPatternNo As Short
   Private mvarSTaxPatternNo As Short
   Private mvarSTaxAmount As Decimal
   Private mvarVendorCode As Integer         'Local copy
   ''' <summary>
   ''' The table from dTrnOthPayment. FillProperties and FillRs touch only Rows(0), so it must hold
   ''' at least one row before either runs.
   ''' </summary>
   Private rsMain As DataTable

   Public Property TDSTaxPatternNo() As Short
      Get
         TDSTaxPatternNo = mvarTDSTaxPatternNo
      End Get
      Set(ByVal vData As Short)
         mvarTDSTaxPatternNo = vData
      End Set
   End Property

   Public Property DailyAuto() As Integer
      Get
         DailyAuto = mvarDailyAuto
      End Get
      Set(ByVal vData As Integer)
         mvarDailyAuto = vData
      End Set
   End Property

   Public Property PaymentMode() As Short
      Get
         PaymentMode = mvarPaymentMode
      End Get
      Set(ByVal vData As Short)
         mvarPaymentMode = vData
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

   Public Property TDSAmount() As Decimal
      Get
         TDSAmount = mvarTDSAmount
      End Get
      Set(ByVal Value As Decimal)
         mvarTDSAmount = Value
      End Set
   End Property

   Public Property DailyTrnNo() As Integer
      Get
         DailyTrnNo = mvarDailyTrnNo
      End Get
      Set(ByVal Value As Integer)
         mvarDailyTrnNo = Value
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

   Public Property PaymentAmount() As Decimal
      Get
         PaymentAmount = mvarPaymentAmount
      End Get
      Set(ByVal Value As Decimal)
         mvarPaymentAmount = Value
      End Set
   End Property

   Public Property PartyName() As String
      Get
         PartyName = mvarPartyName
      End Get
      Set(ByVal Value As String)
         mvarPartyName = Value
      End Set
   End Property

   Public Property PanNo() As String
      Get
         PanNo = mvarPanNo
      End Get
      Set(ByVal Value As String)
         mvarPanNo = Value
      End Set
   End Property

   Public Property SectionNo() As String
      Get
         SectionNo = mvarSectionNo
      End Get
      Set(ByVal Value As String)
         mvarSectionNo = Value
      End Set
   End Property

   Public Property Particulars() As String
      Get
         Particulars = mvarParticulars
      End Get
      Set(ByVal Value As String)
         mvarParticulars = Value
      End Set
   End Property

   Public Property PaymentDate() As Object
      Get
         PaymentDate = mvarPaymentDate
      End Get
      Set(ByVal Value As Object)
         mvarPaymentDate = Value
      End Set
   End Property

   Public Property PaymentBank() As String
      Get
         PaymentBank = mvarPaymentBank
      End Get
      Set(ByVal Value As String)
         mvarPaymentBank = Value
      End Set
   End Property

   Public Property PaymentBranch() As String
      Get
         PaymentBranch = mvarPaymentBranch
      End Get
      Set(ByVal Value As String)
         mvarPaymentBranch = Value
      End Set
   End Property

   Public Property PaymentOpr() As Integer
      Get
         PaymentOpr = mvarPaymentOpr
      End Get
      Set(ByVal Value As Integer)
         mvarPaymentOpr = Value
      End Set
   End Property

   Public Property PaymentSup() As Integer
      Get
         PaymentSup = mvarPaymentSup
      End Get
      Set(ByVal Value As Integer)
         mvarPaymentSup = Value
      End Set
   End Property

   Public Property PaymentRemarks() As String
      Get
         PaymentRemarks = mvarPaymentRemarks
      End Get
      Set(ByVal Value As String)
         mvarPaymentRemarks = Value
      End Set
   End Property

   Public Property Status() As Integer
      Get
         Status = mvarStatus
      End Get
      Set(ByVal Value As Integer)
         mvarStatus = Value
      End Set
   End Property

   Public Property STAXAmount() As Decimal
      Get
         STAXAmount = mvarSTaxAmount
      End Get
      Set(ByVal Value As Decimal)
         mvarSTaxAmount = Value
      End Set
   End Property

   Public Property STaxPatternNo() As Short
      Get
         STaxPatternNo = mvarSTaxPatternNo
      End Get
      Set(ByVal Value As Short)
         mvarSTaxPatternNo = Value
      End Set
   End Property

   Public Property VendorCode() As Integer
      Get
         VendorCode = mvarVendorCode
      End Get
      Set(ByVal Value As Integer)
         mvarVendorCode = Value
      End Set
   End Property

   ''' <summary>
   ''' Copies row 0 into the properties, turning NULL into 0 for numbers, "" for text and
   ''' DBNull.Value for the two dates. IIf evaluates both branches, which is harmless here because
   ''' reading a NULL item returns DBNull without error. Example: a NULL PaymentMode becomes 0 and a
   ''' NULL PartyName becomes "". With no rows the index access fails and the error is rethrown
   ''' wrapped with this method's name.
   ''' </summary>
   Private Sub FillProperties()
      Try
         With rsMain
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            DailyTrnNo = IIf(IsDBNull(.Rows(0).Item("DailyTrnNo")), 0, .Rows(0).Item("DailyTrnNo"))
            TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
            PaymentAmount = IIf(IsDBNull(.Rows(0).Item("PaymentAmount")), 0, .Rows(0).Item("PaymentAmount"))
            PartyName = IIf(IsDBNull(.Rows(0).Item("PartyName")), "", .Rows(0).Item("PartyName"))
            PanNo = IIf(IsDBNull(.Rows(0).Item("PanNo")), "", .Rows(0).Item("PanNo"))
            SectionNo = IIf(IsDBNull(.Rows(0).Item("SectionNo")), "", .Rows(0).Item("SectionNo"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            PaymentDate = IIf(IsDBNull(.Rows(0).Item("PaymentDate")), DBNull.Value, .Rows(0).Item("PaymentDate"))
            PaymentBank = IIf(IsDBNull(.Rows(0).Item("PaymentBank")), "", .Rows(0).Item("PaymentBank"))
            PaymentBranch = IIf(IsDBNull(.Rows(0).Item("PaymentBranch")), "", .Rows(0).Item("PaymentBranch"))
            PaymentOpr = IIf(IsDBNull(.Rows(0).Item("PaymentOpr")), 0, .Rows(0).Item("PaymentOpr"))
            PaymentSup = IIf(IsDBNull(.Rows(0).Item("PaymentSup")), 0, .Rows(0).Item("PaymentSup"))
            PaymentRemarks = IIf(IsDBNull(.Rows(0).Item("PaymentRemarks")), "", .Rows(0).Item("PaymentRemarks"))
            TDSAmount = IIf(IsDBNull(.Rows(0).Item("TDSAmount")), 0, .Rows(0).Item("TDSAmount"))
            PaymentMode = IIf(IsDBNull(.Rows(0).Item("PaymentMode")), 0, .Rows(0).Item("PaymentMode"))
            DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
            TDSTaxPatternNo = IIf(IsDBNull(.Rows(0).Item("TDSTaxPatternNo")), 0, .Rows(0).Item("TDSTaxPatternNo"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            STaxPatternNo = IIf(IsDBNull(.Rows(0).Item("STaxPatternNo")), 0, .Rows(0).Item("STaxPatternNo"))
            STAXAmount = IIf(IsDBNull(.Rows(0).Item("STAXAmount")), 0, .Rows(0).Item("STAXAmount"))
            VendorCode = IIf(IsDBNull(.Rows(0).Item("VendorCode")), 0, .Rows(0).Item("VendorCode"))
         End With
      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillProperties", gModuleName)
      End Try
   End Sub

   ''' <summary>
   ''' The inverse of FillProperties: 0 and "" are written as NULL, so a NULL read in comes back out
   ''' as NULL, and a real zero is stored as NULL too. Example: TDSAmount 0 writes NULL while 150.5
   ''' writes 150.5. In VB a Nothing string compares equal to "", so an unset PartyName also becomes
   ''' NULL.
   ''' </summary>
   Private Sub FillRs()
      Try
         With rsMain
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0).Item("DailyTrnNo") = IIf(DailyTrnNo = 0, DBNull.Value, DailyTrnNo)
            ' No zero test here: TrnDate is written unchanged, so a DBNull loaded by
            ' FillProperties is written back as DBNull.
            .Rows(0).Item("TrnDate") = TrnDate
            .Rows(0).Item("PaymentAmount") = IIf(PaymentAmount = 0, DBNull.Value, PaymentAmount)
            .Rows(0).Item("PartyName") = IIf(PartyName = "", DBNull.Value, PartyName)
            .Rows(0).Item("PanNo") = IIf(PanNo = "", DBNull.Value, PanNo)
            .Rows(0).Item("SectionNo") = IIf(SectionNo = "", DBNull.Value, SectionNo)
            .Rows(0).Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            ' PaymentDate passes through GetDateForDB, unlike TrnDate above.
            .Rows(0).Item("PaymentDate") = GetDateForDB(PaymentDate)
            .Rows(0).Item("PaymentBank") = IIf(PaymentBank = "", DBNull.Value, PaymentBank)
            .Rows(0).Item("PaymentBranch") = IIf(PaymentBranch = "", DBNull.Value, PaymentBranch)
            .Rows(0).Item("PaymentOpr") = IIf(PaymentOpr = 0, DBNull.Value, PaymentOpr)
            .Rows(0).Item("PaymentSup") = IIf(PaymentSup = 0, DBNull.Value, PaymentSup)
            .Rows(0).Item("PaymentRemarks") = IIf(PaymentRemarks = "", DBNull.Value, PaymentRemarks)
            .Rows(0).Item("TDSAmount") = IIf(TDSAmount = 0, DBNull.Value, TDSAmount)
            .Rows(0).Item("PaymentMode") = IIf(PaymentMode = 0, DBNull.Value, PaymentMode)
            .Rows(0).Item("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
            .Rows(0).Item("TDSTaxPatternNo") = IIf(TDSTaxPatternNo = 0, DBNull.Value, TDSTaxPatternNo)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("STaxPatternNo") = IIf(STaxPatternNo = 0, DBNull.Value, STaxPatternNo)
            .Rows(0).Item("STAXAmount") = IIf(STAXAmount = 0, DBNull.Value, STAXAmount)
            .Rows(0).Item("VendorCode") = IIf(VendorCode = 0, DBNull.Value, VendorCode)
         End With
      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillRs", gModuleName)
      End Try
   End Sub

   Private Sub SaveAll()
      Try
      Catch ex As Exception
         Throw LANVOVEXError(ex, "SaveAll", gModuleName)
      End Try
   End Sub

   ''' <summary>
   ''' Replaces rsMain with the data layer's table even when that table is empty, then fills the
   ''' properties only if a row came back. The empty last argument is passed through as it stands.
   ''' </summary>
   Public Function GetRecord(ByVal pDailyTrnNo As Integer, ByVal pDailyTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
      Dim Dl As dTrnOthPayment
      Try
         Dl = New dTrnOthPayment()
         rsMain = Dl.GetRecord(pDailyTrnNo, pDailyTrnDate, pBranchCode, "")
         ' When no row matches, the function's default result False is returned and the properties
         ' keep their previous values.
         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            GetRecord = True
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetRecord", gModuleName)
      Finally
         Dl = Nothing
      End Try
   End Function

   ''' <summary>
   ''' On Insert, rsMain is rebuilt from a lookup with number 0 and a blank row is appended; FillRs
   ''' then writes Rows(0), which is that blank row only when the lookup returned no rows. On
   ''' Update, rsMain must already hold the row from an earlier GetRecord. UpdateMode is passed
   ''' ByRef but is not changed here.
   ''' </summary>
   Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
      Dim Dl As dTrnOthPayment
      Dim objDailyTrnConfirm As bDailyTransactions
      Dim objTrnDCContra As bTrnDCContra

      Try
         Dl = New dTrnOthPayment()
         If UpdateMode = DataUpdateEnum.Insert Then
            rsMain = New DataTable
            GetRecord(0, TrnDate, BranchCode)
            rsMain.Rows.Add(rsMain.NewRow)
         End If

         FillRs()
         ' The data layer's result becomes this method's result; the table is passed as is after
         ' FillRs.
         InsertUpdateRecord = Dl.InsertUpdateRecord(rsMain) 'ref rs 
         If InsertUpdateRecord = True Then
            If GetAcMasAuto(gDayBookAc) > 0 Then
               objDailyTrnConfirm = New bDailyTransactions
               objTrnDCContra = New bTrnDCContra()
            End If
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
      Finally
         Dl = Nothing
         objDailyTrnConfirm = Nothing
         objTrnDCContra = Nothing
      End Try
   End Function
   ''' <summary>
   ''' Passes straight through to dTrnOthPayment and neither reads nor changes rsMain or the
   ''' properties; GetList below behaves the same way.
   ''' </summary>
   Public Function GetListForDatenBranch(ByVal PDate As Object, ByVal pBranchCode As Integer) As DataTable
      Dim Dl As dTrnOthPayment
      Try
         Dl = New dTrnOthPayment()
         GetListForDatenBranch = Dl.GetListForDatenBranch(PDate, pBranchCode)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetListForDatenBranch", gModuleName)
      Finally
         Dl = Nothing
      End Try
   End Function
   Public Function GetList() As DataTable
      Dim Dl As dTrnOthPayment
      Try
         Dl = New dTrnOthPayment()
         GetList = Dl.GetList()
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetList", gModuleName)
      Finally
         Dl = Nothing
      End Try
   End Function
   ''' <summary>
   ''' Posts up to two entries on the shared DailyTrans. Trace with pIsPayByBCPO True: a Credit
   ''' voucher with ScrollID 0 is inserted, its TrnAuto goes to DailyAuto, then a Radjust entry with
   ''' TrnType 3 reuses that voucher's ScrollID. With False: only a Padjust entry with TrnType 1 is
   ''' posted, and mTrnScrollID keeps its default 0.
   ''' </summary>
   Private Function PostAcEntryforTDSGovPay(ByVal pIsPayByBCPO As Boolean) As Boolean
      Dim ObjTDSPay As dTDSMaster
      Dim oDt As DataTable
      Dim mTrnScrollID As Integer
      Dim ObjAType As bAccountType

      Try
         ObjTDSPay = New dTDSMaster
         ObjAType = New bAccountType
         If pIsPayByBCPO = True Then
            ' Created only when absent, so fields set by a caller or by this first posting carry
            ' into the adjust entry unless they are overwritten below.
            If DailyTrans Is Nothing Then DailyTrans = New bDailyTransactions
            With DailyTrans
               .VoucherTakenFrom = ModuleTypesEnum.frmCustomerTran
               .VoucherType = VoucherTypesEnum.MiscVoucher
               .ScrollID = 0
               If pIsPayByBCPO = True Then
                  .CrDr = TransactionNatureEnum.Credit
               Else
                  .CrDr = TransactionNatureEnum.Debit
               End If
               ' When IsValid is False nothing is posted here and the function returns False
               ' before the adjust entry.
               If .IsValid AndAlso .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                  ' This is the DailyAuto that InsUpdPayToGov passes on to InsUpdForGov.
                  Me.DailyAuto = .TrnAuto
                  mTrnScrollID = .ScrollID
               Else
                  Return False
               End If
            End With
         End If
         ' With no TDS account rows the method returns False; on the BCPO path the credit voucher
         ' has already been inserted by then.
         oDt = ObjTDSPay.GetTDSAcList(False)
         If oDt.Rows.Count = 0 Then
            Return False
         End If

         If DailyTrans Is Nothing Then DailyTrans = New bDailyTransactions

         With DailyTrans
            ' The account number comes from the first column of the first row; its account type is
            ' then looked up from that number.
            .AcNo = oDt.Rows(0)(0)
            .AcType = ObjAType.GetAcTypeForAcNo(.AcNo)
            ObjAType.GetRecord(.AcType, gAcCurrency(.AcNo))

            .Amount = DailyTrans.Amount

            ' The adjust nature mirrors the path: Radjust after a BCPO voucher, Padjust otherwise.
            If pIsPayByBCPO = True Then
               .CrDr = TransactionNatureEnum.Radjust
            Else
               .CrDr = TransactionNatureEnum.Padjust
            End If
            .ScrollID = mTrnScrollID
            .VoucherType = VoucherTypesEnum.MiscVoucher
            .VoucherTakenFrom = ModuleTypesEnum.frmCustomerTrnConfirm
            .EntryTime = Now
            .OperatorID = PaymentOpr
            ' The particulars text is the resource entry Msg0062 in CommonResource2, not the
            ' record's own Particulars.
            .Particulars = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0062")
            ' Both dates take PaymentDate, so the entry is dated on the payment, not on TrnDate.
            .TrnDate = PaymentDate
            .ValueDate = PaymentDate
            If pIsPayByBCPO = True Then
               .TrnType = 3
            Else
               .TrnType = 1
            End If
            ' Only the result of this insert is returned; a successful first posting does not
            ' affect it.
            PostAcEntryforTDSGovPay = .InsertUpdateRecord(DataUpdateEnum.Insert)
         End With

      Catch ex As Exception
         Throw LANVOVEXError(ex, "PostAcEntryforTDSGovPay", gModuleName)
      Finally
         ObjTDSPay = Nothing
         ObjAType = Nothing
      End Try
   End Function
   ''' <summary>
   ''' PaymentMode 2 takes the BCPO path. Posting runs before InsUpdForGov because the BCPO posting
   ''' sets DailyAuto, which is then passed to InsUpdForGov. On the other path DailyAuto keeps
   ''' whatever value it already had. InsUpdForGov runs only when the posting succeeded.
   ''' </summary>
   Public Function InsUpdPayToGov(ByVal pStartDate As Object, ByVal pEndDate As Object) As Boolean
      Dim ObjTDSPay As dTDSMaster
      Try
         ObjTDSPay = New dTDSMaster
         If Not PostAcEntryforTDSGovPay(Me.PaymentMode = 2) Then Return False
         ' pStartDate and pEndDate reach only InsUpdForGov; the posting above does not use them.
         InsUpdPayToGov = ObjTDSPay.InsUpdForGov(pStartDate, pEndDate, PaymentDate, PaymentBank, PaymentBranch, PaymentRemarks, PaymentOpr, Me.DailyAuto, 0, Me.PaymentMode, 0)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "InsUpdPayToGov", gModuleName)
      Finally
         ObjTDSPay = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Runs the full cleanup, including DailyTrans.Dispose; a second call does nothing because of
   ''' the disposed flag.
   ''' </summary>
   Public Overloads Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub
   ''' <summary>
   ''' DailyTrans is disposed only when disposing is True, but both references are cleared, and
   ''' rsMain is cleared and disposed, on either path.
   ''' </summary>
   Private Overloads Sub Dispose(ByVal disposing As Boolean)
      If Not Me.disposed Then
         If disposing Then
            If DailyTrans Is Nothing = False Then DailyTrans.Dispose()
         End If
         Me.disposed = True
         DailyTrans = Nothing
         If rsMain Is Nothing = False Then
            ' The Integer count converts to Boolean, so any nonzero count clears the rows before
            ' the table is disposed.
            If rsMain.Rows.Count Then rsMain.Rows.Clear()
            rsMain.Dispose()
         End If
         rsMain = Nothing
      End If
   End Sub


   ' No day book account is configured (0).
   Private Const gDayBookAc As Double = 0

   ''' <summary>
   ''' Returns 1 when pAcNo has an AccountMaster row and 0 when it has none (or pAcNo is 0).
   ''' </summary>
   ' Its one caller, InsertUpdateRecord, only tests the result for > 0.
   Private Function GetAcMasAuto(ByVal pAcNo As Double) As Integer
      Try
         ' An account number of 0 returns 0 at once without reaching the database.
         If pAcNo = 0 Then Return 0
         ' CLng rounds the Double to the nearest whole number, with halves going to the even
         ' neighbour, so 12.5 looks up account 12.
         Dim dt As DataTable = New dAccountMaster().GetRecord(CLng(pAcNo))
         If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return 1
         Return 0
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetAcMasAuto", gModuleName)
      End Try
   End Function
End Class
