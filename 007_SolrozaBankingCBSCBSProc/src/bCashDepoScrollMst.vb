' Keeps one row of a cash deposit scroll table, keyed by scroll number, branch code and
' transaction date, in the DataTable rsMain and mirrors its columns in properties. GetRecord loads
' the row through a new dCashDepoScrollMst and calls FillProperties. InsertUpdateRecord calls
' FillRs, saves rsMain through another data object and then calls FillProperties again. Both fill
' methods use row 0 without checking that it exists, so they run only after GetRecord has found a
' row or InsertUpdateRecord has added one. GetListForCashierEntry and MarkAsPaid pass their
' arguments straight to the data object and touch neither rsMain nor the properties.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.Common
Imports Solroza.Banking.CBS.Enums

Public Class bCashDepoScrollMst
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in each catch block, so a rethrown error names
    ''' this class and method.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCashDepoScrollMst"

    Private mvarAuto As Integer 'local copy
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Private mvarScrollNo As Integer 'local copy
    Public Property ScrollNo() As Integer
        Get
            ScrollNo = mvarScrollNo
        End Get
        Set(ByVal Value As Integer)
            mvarScrollNo = Value
        End Set
    End Property

    Private mvarBranchCode As Integer 'local copy
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Private mvarTrnDate As Date 'local copy
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
    End Property

    Private mvarDailyAuto As Integer 'local copy
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    Private mvarCashierAuto As Integer 'local copy
    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
        End Set
    End Property

    Private mvarAcNo As Long 'local copy
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Private mvarCurrencyCode As String 'local copy
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Private mvarAmount As Decimal 'local copy
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Private mvarEntryOpr As Integer 'local copy
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Private mvarEntryNode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Private mvarEntryTime As Date 'local copy
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    Private mvarStatus As Short 'local copy
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Typed as the CashDepoScrollIndicator enum; FillProperties casts the stored number into it,
    ''' and FillRs writes the enum value back.
    ''' </summary>
    Private mvarIndicator As Enums.EnumClass.CashDepoScrollIndicator 'local copy
    Public Property Indicator() As Enums.EnumClass.CashDepoScrollIndicator
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Enums.EnumClass.CashDepoScrollIndicator)
            mvarIndicator = Value
        End Set
    End Property

    Private mvarCommission As Decimal 'local copy
    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal Value As Decimal)
            mvarCommission = Value
        End Set
    End Property

    Private mvarExchange As Decimal 'local copy
    Public Property Exchange() As Decimal
        Get
            Exchange = mvarExchange
        End Get
        Set(ByVal Value As Decimal)
            mvarExchange = Value
        End Set
    End Property

    Private mvarParticulars As String 'local copy
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the table from the last GetRecord, or the one built for an insert; row 0 is the record
    ''' the properties mirror, kept between calls so a later update can rewrite it.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Fills member variables with values from rsMain recordset.
    ''' </summary>
    Private Sub FillProperties()

        Try
            ' Every column except the two dates maps DBNull to 0 or an empty string, so a null and
            ' a stored zero read the same. Row 0 is read without a row check, so callers must make
            ' sure it exists.
            With rsMain
                Me.Auto = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto")))
                Me.ScrollNo = CInt(IIf(IsDBNull(.Rows(0).Item("ScrollNo")), 0, .Rows(0).Item("ScrollNo")))
                Me.BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
                Me.TrnDate = GetDateFromDB(.Rows(0).Item("TrnDate"))
                Me.DailyAuto = CInt(IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto")))
                Me.CashierAuto = CInt(IIf(IsDBNull(.Rows(0).Item("CashierAuto")), 0, .Rows(0).Item("CashierAuto")))
                ' AcNo is a Long, so the account number is converted with CLng rather than CInt.
                Me.AcNo = CLng(IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo")))
                ' A null currency code becomes an empty string.
                Me.CurrencyCode = CStr(IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode")))
                Me.Amount = CDec(IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount")))
                Me.EntryOpr = CInt(IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr")))
                Me.EntryNode = CInt(IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode")))
                Me.EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
                Me.Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))
                ' A null indicator becomes the enum value 0, whether or not the enum names a
                ' member with that value.
                Me.Indicator = CType(IIf(IsDBNull(.Rows(0).Item("Indicator")), 0, .Rows(0).Item("Indicator")), Enums.EnumClass.CashDepoScrollIndicator)
                Me.Commission = CDec(IIf(IsDBNull(.Rows(0).Item("Commission")), 0, .Rows(0).Item("Commission")))
                Me.Exchange = CDec(IIf(IsDBNull(.Rows(0).Item("Exchange")), 0, .Rows(0).Item("Exchange")))
                Me.Particulars = CStr(IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars")))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub
    ''' <summary>
    ''' Fills recordset with the data from the member variables.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Unlike the card header file class, no value is turned back into DBNull. Zeros
                ' and strings are saved as they are, so a null read by FillProperties is saved as
                ' 0 or an empty string. Row 0 must exist.
                .Rows(0).Item("Auto") = Me.Auto
                .Rows(0).Item("ScrollNo") = Me.ScrollNo
                .Rows(0).Item("BranchCode") = Me.BranchCode
                ' The two dates are the only values converted on the way out, through
                ' GetDateForDB.
                .Rows(0).Item("TrnDate") = GetDateForDB(Me.TrnDate)
                .Rows(0).Item("DailyAuto") = Me.DailyAuto
                .Rows(0).Item("CashierAuto") = Me.CashierAuto
                .Rows(0).Item("AcNo") = Me.AcNo
                .Rows(0).Item("CurrencyCode") = Me.CurrencyCode
                .Rows(0).Item("Amount") = Me.Amount
                .Rows(0).Item("EntryOpr") = Me.EntryOpr
                .Rows(0).Item("EntryNode") = Me.EntryNode
                .Rows(0).Item("EntryTime") = GetDateForDB(Me.EntryTime)
                .Rows(0).Item("Status") = Me.Status
                .Rows(0).Item("Indicator") = Me.Indicator
                .Rows(0).Item("Commission") = Me.Commission
                .Rows(0).Item("Exchange") = Me.Exchange
                .Rows(0).Item("Particulars") = Me.Particulars
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub
    ''' <summary>
    ''' Retrieves record from database and fills member variables with those values
    ''' </summary>
    ''' <param name="pScrollNo">Parameter used in retrieving the record</param>
    ''' <param name="pBranchCode">Parameter used in retrieving the record</param>
    ''' <param name="pTrnDate">Parameter used in retrieving the record</param>
    ''' <returns>Boolean</returns>
    Public Function GetRecord(ByVal pScrollNo As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date) As Boolean
        Try
            ' Each call makes its own data object; setting it to Nothing afterwards only drops
            ' this local reference.
            Dim objDB As New dCashDepoScrollMst
            rsMain = objDB.GetRecord(pScrollNo, pBranchCode, pTrnDate)
            ' Stays False when the result is Nothing or has no rows; the properties are then
            ' unchanged, but rsMain has been replaced.
            GetRecord = False
            If IsNothing(rsMain) = False AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            objDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's table directly without reading or changing rsMain or the
    ''' properties, so a caller can list scrolls without disturbing the loaded record.
    ''' </summary>
    Public Function GetListForCashierEntry(ByVal pBranchCode As Integer, _
                                                     ByVal pTrnDate As Date, _
                                                     ByVal pCurrency As String _
                                                     ) As DataTable
        Try
            Dim objDB As New dCashDepoScrollMst
            GetListForCashierEntry = objDB.GetListForCashierEntry(pBranchCode, pTrnDate, pCurrency)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCashierEntry", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through a new data object and returns its result. UpdateMode is passed
    ''' ByRef but is not assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dr As DataRow

        Try
            Dim objDB As New dCashDepoScrollMst

            ' An update requested before any GetRecord also takes the insert path, because with
            ' rsMain Nothing there would be no row for FillRs to write.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Nothing passed as a Date becomes that type's default value. GetRecord then
                ' replaces the fresh table with whatever the data layer returns for these zero
                ' keys, and the new row is built from that table's columns.
                GetRecord(0, 0, Nothing)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' In update mode this overwrites row 0 of the table loaded by the last GetRecord, so
            ' the save applies to that record.
            FillRs()
            InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
            ' Runs whether the save returned True or False, copying row 0 back into the properties
            ' so any values the data layer left in the row show up.
            FillProperties()
            objDB = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Passes straight to the data object and returns its result. Note that TrnDate comes before
    ''' BranchCode here, the reverse of GetRecord. The loaded row and properties are not refreshed,
    ''' so call GetRecord again to see any change it made.
    ''' </summary>
    Public Function MarkAsPaid(ByVal pScrollNo As Integer, _
                                              ByVal pTrnDate As Date, _
                                              ByVal pBranchCode As Integer, _
                                              ByVal pDailyAuto As Integer, _
                                              ByVal pCashierAuto As Integer, _
                                              ByVal pGLAcNo As Long _
                                             ) As Boolean
        Try
            Dim objDB As New dCashDepoScrollMst
            MarkAsPaid = objDB.MarkAsPaid(pScrollNo, pTrnDate, pBranchCode, pDailyAuto, pCashierAuto, pGLAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsPaid", gModuleName)

        End Try
    End Function
End Class
