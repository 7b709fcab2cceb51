' Holds one pension payment record as typed properties and moves it between those properties and
' row 0 of a DataTable from CBSData.dTrnPensionPayment. GetRecord or GetRecordByDailyAuto fill
' rsMain and copy row 0 into the properties through FillProperties. InsertUpdateRecord copies the
' properties back into row 0 through FillRs and passes the table to the data layer. An update
' therefore relies on an earlier successful load having left its row in rsMain. GetList ignores
' that state and returns the data layer's table directly.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bTrnPensionPayment : Inherits BusinessCommon : Implements IDisposable


    '*******************************************************************************
    ' TrnPensionPayment Table Business
    '*******************************************************************************
    Private disposed As Boolean = False
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError, so every rethrown error from this class
    ''' carries the same module label.
    ''' </summary>
    Const g_modName = "Solroza.Banking.CBS.CBSProc.bTrnPensionPayment"
    Private mvarAuto As Integer
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Private mvarPPONo As String
    Public Property [PPONo]() As String
        Get
            [PPONo] = mvarPPONo
        End Get
        Set(ByVal Value As String)
            mvarPPONo = Value
        End Set
    End Property
    Private mvarDailyAuto As Integer
    Public Property [DailyAuto]() As Integer
        Get
            [DailyAuto] = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property
    Private mvarBranchCode As Integer
    Public Property [BranchCode]() As Integer
        Get
            [BranchCode] = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarTrnDate As Date
    Public Property [TrnDate]() As Date
        Get
            [TrnDate] = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
    End Property
    Private mvarCreditAcNo As Double
    Public Property [CreditAcNo]() As Double
        Get
            [CreditAcNo] = mvarCreditAcNo
        End Get
        Set(ByVal Value As Double)
            mvarCreditAcNo = Value
        End Set
    End Property
    Private mvarBasic As Decimal
    Public Property [Basic]() As Decimal
        Get
            [Basic] = mvarBasic
        End Get
        Set(ByVal Value As Decimal)
            mvarBasic = Value
        End Set
    End Property
    Private mvarDA As Decimal
    Public Property [DA]() As Decimal
        Get
            [DA] = mvarDA
        End Get
        Set(ByVal Value As Decimal)
            mvarDA = Value
        End Set
    End Property
    Private mvarCommutedAmount As Decimal
    Public Property [CommutedAmount]() As Decimal
        Get
            [CommutedAmount] = mvarCommutedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCommutedAmount = Value
        End Set
    End Property
    Private mvarMedicalAllownce As Decimal
    Public Property [MedicalAllownce]() As Decimal
        Get
            [MedicalAllownce] = mvarMedicalAllownce
        End Get
        Set(ByVal Value As Decimal)
            mvarMedicalAllownce = Value
        End Set
    End Property
    Private mvarPensionType As Short
    Public Property [PensionType]() As Short
        Get
            [PensionType] = mvarPensionType
        End Get
        Set(ByVal Value As Short)
            mvarPensionType = Value
        End Set
    End Property
    Private mvarStatus As Short
    Public Property [Status]() As Short
        Get
            [Status] = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Private mvarVouchertype As Short
    Public Property [Vouchertype]() As Short
        Get
            [Vouchertype] = mvarVouchertype
        End Get
        Set(ByVal Value As Short)
            mvarVouchertype = Value
        End Set
    End Property
    Public ErrorStr As String
    ''' <summary>
    ''' Reads only Rows(0), so the caller must first have loaded a table with at least one row.
    ''' DBNull turns into 0 or "", so a missing value and a stored zero load the same way. TrnDate
    ''' is the one column converted by GetDateFromDB instead.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both branches before choosing, so rsMain.Rows(0)("Auto") is read even
            ' when it is DBNull. The CInt conversion is applied only to the chosen value.
            Me.Auto_Renamed = CInt(IIf((IsDBNull(rsMain.Rows(0)("Auto"))) = True, 0, rsMain.Rows(0)("Auto")))
            Me.PPONo = CStr(IIf((IsDBNull(rsMain.Rows(0)("PPONo"))) = True, "", rsMain.Rows(0)("PPONo")))
            Me.DailyAuto = CInt(IIf((IsDBNull(rsMain.Rows(0)("DailyAuto"))) = True, 0, rsMain.Rows(0)("DailyAuto")))
            Me.BranchCode = CInt(IIf((IsDBNull(rsMain.Rows(0)("BranchCode"))) = True, 0, rsMain.Rows(0)("BranchCode")))
            Me.TrnDate = GetDateFromDB((rsMain.Rows(0)("TrnDate")))
            Me.CreditAcNo = CDbl(IIf((IsDBNull(rsMain.Rows(0)("CreditAcNo"))) = True, 0, rsMain.Rows(0)("CreditAcNo")))
            Me.Basic = CDec(IIf((IsDBNull(rsMain.Rows(0)("Basic"))) = True, 0, rsMain.Rows(0)("Basic")))
            Me.DA = CDec(IIf((IsDBNull(rsMain.Rows(0)("DA"))) = True, 0, rsMain.Rows(0)("DA")))
            Me.CommutedAmount = CDec(IIf((IsDBNull(rsMain.Rows(0)("CommutedAmount"))) = True, 0, rsMain.Rows(0)("CommutedAmount")))
            Me.MedicalAllownce = CDec(IIf((IsDBNull(rsMain.Rows(0)("MedicalAllownce"))) = True, 0, rsMain.Rows(0)("MedicalAllownce")))
            Me.PensionType = CShort(IIf((IsDBNull(rsMain.Rows(0)("PensionType"))) = True, 0, rsMain.Rows(0)("PensionType")))
            Me.Status = CShort(IIf((IsDBNull(rsMain.Rows(0)("Status"))) = True, 0, rsMain.Rows(0)("Status")))
            Me.Vouchertype = CShort(IIf((IsDBNull(rsMain.Rows(0)("Vouchertype"))) = True, 0, rsMain.Rows(0)("Vouchertype")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties into Rows(0). Zero numbers and an empty PPONo are written as DBNull,
    ''' so DA = 0 is stored as NULL and reloads as 0 again. Auto is the exception and is written
    ''' as-is, even when it is 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = Auto_Renamed
                .Rows(0)("PPONo") = IIf(PPONo = "", DBNull.Value, PPONo)
                .Rows(0)("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("TrnDate") = GetDateForDB(TrnDate)
                .Rows(0)("CreditAcNo") = IIf(CreditAcNo = 0, DBNull.Value, CreditAcNo)
                .Rows(0)("Basic") = IIf(Basic = 0, DBNull.Value, Basic)
                .Rows(0)("DA") = IIf(DA = 0, DBNull.Value, DA)
                .Rows(0)("CommutedAmount") = IIf(CommutedAmount = 0, DBNull.Value, CommutedAmount)
                .Rows(0)("MedicalAllownce") = IIf(MedicalAllownce = 0, DBNull.Value, MedicalAllownce)
                .Rows(0)("PensionType") = IIf(PensionType = 0, DBNull.Value, PensionType)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("Vouchertype") = IIf(Vouchertype = 0, DBNull.Value, Vouchertype)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the lookup finds at least one row. Otherwise it falls through with
    ''' the default False, leaving rsMain as the empty table and the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            Dim lData As New CBSData.dTrnPensionPayment
            rsMain = lData.GetRecord(pAuto, "")
            ' On a hit, FillProperties runs before the early exit, so the properties reflect row 0
            ' by the time True is returned.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            lData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Does the same as GetRecord, but looks the row up by daily number, transaction date and
    ''' branch instead of Auto. The empty string is passed to the data layer exactly as GetRecord
    ''' passes it.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As DateTime, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim lData As New CBSData.dTrnPensionPayment
            rsMain = lData.GetRecordByDailyAuto(pDailyAuto, pTrnDate, pBranchCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByDailyAuto = True
                Exit Function
            End If
            lData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between insert and update by looking at rsMain and UpdateMode. It then writes the
    ''' properties into row 0 and returns whatever the data layer's InsertUpdateRecord reports.
    ''' UpdateMode is taken ByRef but is never assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim lData As New CBSData.dTrnPensionPayment
            ' Or evaluates both operands. With Update mode and a loaded record, the existing row
            ' is edited in place. With Insert mode or no record loaded, the table is rebuilt.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The DataTable made on the line above is replaced by whatever GetRecord(0)
                ' returns from the data layer. A new row from that table is then added, so FillRs
                ' always has a Rows(0) to write into.
                Call GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' The whole rsMain table, including any row added above, goes to the data layer in a
            ' single call.
            InsertUpdateRecord = lData.InsertUpdateRecord(rsMain)
            lData = Nothing
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list for one branch and a TrnDate range. Errors come back wrapped
    ''' by LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pFromTrnDate As Date, ByVal pToTrnDate As Date) As DataTable
        Try
            Dim lData As New CBSData.dTrnPensionPayment
            GetList = lData.GetList(pBranchCode, pFromTrnDate, pToTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Shared by the load, fill and save methods, and released by Dispose.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    ''' <summary>
    ''' Runs the cleanup once and then stops the finalizer, since nothing remains for it to do.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag turns any repeat call into a no-op. The same cleanup runs whatever value
    ''' disposing has.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If disposed Then
            Return
        End If

        disposed = True
        If rsMain IsNot Nothing Then
            ' Rows.Count is used as a Boolean here, so any nonzero count clears the rows before
            ' the table itself is disposed.
            If rsMain.Rows.Count Then
                rsMain.Rows.Clear()
            End If
            rsMain.Dispose()
        End If
        rsMain = Nothing
        dr = Nothing
    End Sub
End Class
