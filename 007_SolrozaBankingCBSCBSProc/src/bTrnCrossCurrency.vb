' Holds one cross-currency transaction row as properties, loads it through dTrnCrossCurrency,
' checks it and writes it back. GetRecord fetches a table into rsMain and copies its first row
' into the properties. The caller then edits the properties, and IsValid collects every failed
' check into ErrorStr. InsertUpdateRecord copies the properties back into the first row of rsMain
' and hands the table to the data layer, so an update relies on an earlier GetRecord having loaded
' rsMain. Every method rethrows failures wrapped by LANVOVEXError, tagged with its own name and
' gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions.Conversion

Partial Public Class bTrnCrossCurrency
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block, so wrapped errors identify this class as well
    ''' as the method name.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnCrossCurrency"
    ''' <summary>
    ''' GetRecord sets this to "Record not found" on a miss, and IsValid sets it to pipe-terminated
    ''' messages. No other method clears it, so it can hold a stale message.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Table shared by GetRecord, both FillProperties overloads, both FillRs overloads and
    ''' InsertUpdateRecord. Only the first row is ever read or written.
    ''' </summary>
    Dim rsMain As DataTable
    Dim mvarDailyAuto As Integer 'local copy
    ''' <summary>
    ''' Typed Object rather than Date so it can hold Nothing. GetRecord, IsValid and RejectEntry
    ''' test it with IsDateNull before converting it with CDate.
    ''' </summary>
    Dim mvarTrnDate As Object 'local copy
    Dim mvarBranchCode As Integer 'local copy
    Dim mvarTransactionCode As Integer 'local copy
    Dim mvarTDBatchNumber As Integer 'local copy
    Dim mvarScrollID As Integer 'local copy
    ''' <summary>
    ''' IsValid accepts only values from 1 through 6 inclusive.
    ''' </summary>
    Dim mvarCrDr As Short 'local copy
    Dim mvarAmount As Decimal 'local copy
    Dim mvarBuyingRate As Decimal 'local copy
    Dim mvarSellingRate As Decimal 'local copy
    Dim mvarCurrencyAmount As Decimal 'local copy
    Dim mvarCurrencyCode As String 'local copy
    Dim mvarAcNo As Long 'local copy
    Dim mvarAcNoCurrencyCode As String 'local copy
    ''' <summary>
    ''' The AdjRate, AdjInd, AdjAmount and AdjSelPurInd columns are optional. A database null loads
    ''' as 0, and FillRs stores a non-positive AdjRate as DBNull and the other three as 0.
    ''' </summary>
    Dim mvarAdjRate As Decimal 'local copy
    Dim mvarAdjInd As Short 'local copy
    Dim mvarAdjAmount As Decimal 'local copy
    Dim mvarAdjSelPurInd As Short 'local copy
    Dim mvarStatus As Short 'local copy
    Dim mvarParticulars As String
    ''' <summary>
    ''' The Orig fields load a database null as 0 and are written back unchanged, including 0.
    ''' IsValid does not check them.
    ''' </summary>
    Dim mvarOrigBuyingRate As Decimal 'local copy
    Dim mvarOrigSellingRate As Decimal 'local copy
    Dim mvarOrigAmount As Decimal 'local copy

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

    Public Property TransactionCode() As Integer
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionCode = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property BuyingRate() As Decimal
        Get
            BuyingRate = mvarBuyingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarBuyingRate = Value
        End Set
    End Property

    Public Property SellingRate() As Decimal
        Get
            SellingRate = mvarSellingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarSellingRate = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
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

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property AcNoCurrencyCode() As String
        Get
            AcNoCurrencyCode = mvarAcNoCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarAcNoCurrencyCode = Value
        End Set
    End Property

    Public Property AdjRate() As Decimal
        Get
            AdjRate = mvarAdjRate
        End Get
        Set(ByVal Value As Decimal)
            mvarAdjRate = Value
        End Set
    End Property

    Public Property AdjInd() As Short
        Get
            AdjInd = mvarAdjInd
        End Get
        Set(ByVal Value As Short)
            mvarAdjInd = Value
        End Set
    End Property

    Public Property AdjAmount() As Decimal
        Get
            AdjAmount = mvarAdjAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAdjAmount = Value
        End Set
    End Property

    Public Property AdjSelPurInd() As Short
        Get
            AdjSelPurInd = mvarAdjSelPurInd
        End Get
        Set(ByVal Value As Short)
            mvarAdjSelPurInd = Value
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

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property OrigBuyingRate() As Decimal
        Get
            OrigBuyingRate = mvarOrigBuyingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarOrigBuyingRate = Value
        End Set
    End Property

    Public Property OrigSellingRate() As Decimal
        Get
            OrigSellingRate = mvarOrigSellingRate
        End Get
        Set(ByVal Value As Decimal)
            mvarOrigSellingRate = Value
        End Set
    End Property

    Public Property OrigAmount() As Decimal
        Get
            OrigAmount = mvarOrigAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarOrigAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when no table has been loaded or the table is empty, so the properties keep
    ''' their previous values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            Call FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reads columns by name, so a table without one of these columns raises an error that is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            ' Columns before AdjRate are read without DBNull checks. A null in any of them fails
            ' the conversion and is rethrown through LANVOVEXError.
            DailyAuto = dr.Item("DailyAuto")
            ' CDate stores a Date boxed in the Object property. A DBNull here fails the
            ' conversion, like the unchecked columns around it.
            TrnDate = CDate(dr.Item("TrnDate"))
            BranchCode = dr.Item("BranchCode")
            TransactionCode = dr.Item("TransactionCode")
            TDBatchNumber = dr.Item("TDBatchNumber")
            ScrollID = dr.Item("ScrollID")
            CrDr = dr.Item("CrDr")
            Amount = dr.Item("Amount")
            BuyingRate = dr.Item("BuyingRate")
            SellingRate = dr.Item("SellingRate")
            CurrencyAmount = dr.Item("CurrencyAmount")
            CurrencyCode = dr.Item("CurrencyCode")
            AcNo = dr.Item("AcNo")
            AcNoCurrencyCode = dr.Item("AcNoCurrencyCode")
            ' From here on, each nullable numeric column maps DBNull to 0, so callers never see a
            ' null. For example, an AdjRate column holding DBNull gives AdjRate = 0.
            If IsDBNull(dr.Item("AdjRate")) Then
                AdjRate = 0
            Else
                AdjRate = dr.Item("AdjRate")
            End If
            If IsDBNull(dr.Item("AdjInd")) Then
                AdjInd = 0
            Else
                AdjInd = dr.Item("AdjInd")
            End If
            If IsDBNull(dr.Item("AdjAmount")) Then
                AdjAmount = 0
            Else
                AdjAmount = dr.Item("AdjAmount")
            End If
            If IsDBNull(dr.Item("AdjSelPurInd")) Then
                AdjSelPurInd = 0
            Else
                AdjSelPurInd = dr.Item("AdjSelPurInd")
            End If
            If IsDBNull(dr.Item("Status")) Then
                Status = 0
            Else
                Status = dr.Item("Status")
            End If
            ' ToString turns DBNull into an empty string, so Particulars is never Nothing after
            ' loading.
            Particulars = dr.Item("Particulars").ToString()
            If IsDBNull(dr.Item("OrigBuyingRate")) Then
                OrigBuyingRate = 0
            Else
                OrigBuyingRate = dr.Item("OrigBuyingRate")
            End If
            If IsDBNull(dr.Item("OrigSellingRate")) Then
                OrigSellingRate = 0
            Else
                OrigSellingRate = dr.Item("OrigSellingRate")
            End If
            If IsDBNull(dr.Item("OrigAmount")) Then
                OrigAmount = 0
            Else
                OrigAmount = dr.Item("OrigAmount")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only into an existing first row. When rsMain is Nothing or has no rows it silently
    ''' does nothing, which is why InsertUpdateRecord appends a row first for inserts.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            Call FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties(dr) column by column. Under Option Strict Off, the Integer, Short,
    ''' Decimal and Long properties are boxed into the row without explicit conversion.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            dr.Item("DailyAuto") = DailyAuto
            dr.Item("TrnDate") = CDate(TrnDate)
            dr.Item("BranchCode") = BranchCode
            dr.Item("TransactionCode") = TransactionCode
            dr.Item("TDBatchNumber") = TDBatchNumber
            dr.Item("ScrollID") = ScrollID
            dr.Item("CrDr") = CrDr
            dr.Item("Amount") = Amount
            dr.Item("BuyingRate") = BuyingRate
            dr.Item("SellingRate") = SellingRate
            dr.Item("CurrencyAmount") = CurrencyAmount
            dr.Item("CurrencyCode") = CurrencyCode
            dr.Item("AcNo") = AcNo
            dr.Item("AcNoCurrencyCode") = AcNoCurrencyCode
            ' A zero or negative AdjRate is stored as DBNull, and FillProperties reads it back as
            ' 0. So 0 round-trips as 0 → DBNull → 0, while AdjInd, AdjAmount, AdjSelPurInd and
            ' Status store a literal 0.
            If AdjRate <= 0 Then
                dr.Item("AdjRate") = DBNull.Value
            Else
                dr.Item("AdjRate") = AdjRate
            End If
            If AdjInd <= 0 Then
                dr.Item("AdjInd") = 0
            Else
                dr.Item("AdjInd") = AdjInd
            End If
            If AdjAmount <= 0 Then
                dr.Item("AdjAmount") = 0
            Else
                dr.Item("AdjAmount") = AdjAmount
            End If
            If AdjSelPurInd <= 0 Then
                dr.Item("AdjSelPurInd") = 0
            Else
                dr.Item("AdjSelPurInd") = AdjSelPurInd
            End If
            If Status <= 0 Then
                dr.Item("Status") = 0
            Else
                dr.Item("Status") = Status
            End If
            ' Blank or whitespace-only text is stored as DBNull, and other text is trimmed. For
            ' example, "  fee " is stored as "fee", and a stored DBNull reloads as "".
            If IsNothing(Particulars) OrElse Particulars.Trim.Length = 0 Then
                dr.Item("Particulars") = DBNull.Value
            Else
                dr.Item("Particulars") = Particulars.Trim
            End If
            ' Written without any range check, so zeros produced by FillProperties from nulls are
            ' saved back as 0 rather than DBNull.
            dr.Item("OrigBuyingRate") = OrigBuyingRate
            dr.Item("OrigSellingRate") = OrigSellingRate
            dr.Item("OrigAmount") = OrigAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' A null TrnDate is passed to the data layer as Nothing; otherwise it is converted with CDate.
    ''' rsMain is replaced by whatever comes back, even an empty table. On a miss, the properties
    ''' keep their earlier values and the method returns False.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Object, ByVal AutoNo As Integer) As Boolean
        Try
            With New dTrnCrossCurrency
                If IsDateNull(TrnDate) Then
                    rsMain = .GetRecord(BranchID, Nothing, AutoNo)
                Else
                    rsMain = .GetRecord(BranchID, CDate(TrnDate), AutoNo)
                End If

                If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                    ErrorStr = "Record not found"
                    Return False
                Else
                    Call FillProperties()

                    Return True
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Runs every check instead of stopping at the first failure, appending one pipe-terminated
    ''' message per failure. For example, BranchCode = 0 and Amount = 0 give "BranchCode is
    ''' required|Amount is required|". Adjustment, Status, Particulars and Orig fields are not
    ''' checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim blnResult As Boolean = False

        Try
            ErrorStr = ""

            ' Plain assignment is enough here because ErrorStr was just reset. Every later check
            ' appends with +=.
            If DailyAuto <= 0 Then
                ErrorStr = "DailyAuto is required|"
            End If
            If BranchCode <= 0 Then
                ErrorStr += "BranchCode is required|"
            End If
            If IsDateNull(TrnDate) Then
                ErrorStr += "TrnDate is required|"
            End If
            If TransactionCode <= 0 Then
                ErrorStr += "TransactionCode is required|"
            End If
            If TDBatchNumber <= 0 Then
                ErrorStr += "TDBatchNumber is required|"
            End If
            If ScrollID <= 0 Then
                ErrorStr += "ScrollID is required|"
            End If
            ' Values outside 1..6 fail the check, and so does the default of 0 on a fresh object.
            If CrDr < 1 OrElse CrDr > 6 Then
                ErrorStr += "CrDr muse be between 1 to 6|"
            End If
            If Amount <= 0 Then
                ErrorStr += "Amount is required|"
            End If
            If BuyingRate <= 0 Then
                ErrorStr += "BuyingRate is required|"
            End If
            If SellingRate <= 0 Then
                ErrorStr += "SellingRate is required|"
            End If
            If CurrencyAmount <= 0 Then
                ErrorStr += "CurrencyAmount is required|"
            End If
            If String.IsNullOrEmpty(CurrencyCode) OrElse CurrencyCode.Trim.Length = 0 Then
                ErrorStr += "CurrencyCode is required|"
            End If
            If AcNo <= 0 Then
                ErrorStr += "A/c No is required|"
            End If
            If String.IsNullOrEmpty(AcNoCurrencyCode) OrElse AcNoCurrencyCode.Trim.Length = 0 Then
                ErrorStr += "A/c CurrencyCode is required|"
            End If

            ' The result depends only on whether any message was added.
            If ErrorStr.Trim.Length = 0 Then
                blnResult = True
            Else
                blnResult = False
            End If

            Return blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For Insert, a table is fetched from the data layer and a new row is appended before the
    ''' properties are copied into the first row. For any other mode, the first row of the table
    ''' already in rsMain is overwritten. Either way, the whole rsMain table is passed to
    ''' dTrnCrossCurrency.InsertUpdateRecord, whose result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            With New dTrnCrossCurrency
                ' Without this, the Rows access in FillRs would fail on Nothing. In non-insert
                ' mode this empty table has no rows, so FillRs writes nothing and the empty table
                ' is passed on.
                If IsNothing(rsMain) Then
                    rsMain = New DataTable
                End If

                If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                    ' Replaces rsMain with the table returned for branch 0, no date and auto
                    ' number 0. If that table has rows, GetRecord also runs FillProperties and
                    ' overwrites the current properties. If it has none, ErrorStr is set to
                    ' "Record not found" although the insert continues.
                    Call GetRecord(0, Nothing, Nothing)
                    rsMain.Rows.Add(rsMain.NewRow)
                End If

                ' Copies the properties into the first row of rsMain, which for an insert is the
                ' appended row only when the fetch above returned no rows.
                Call FillRs()

                Return .InsertUpdateRecord(rsMain)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A null date short-circuits to True without calling the data layer. Otherwise the key is
    ''' passed on with TrnDate converted by CDate, and the data layer's result is returned.
    ''' </summary>
    Public Function RejectEntry(ByVal BranchID As Integer, ByVal TrnDate As Object, ByVal AutoNo As Integer) As Boolean
        Dim blnResult As Boolean = False

        Try
            If IsDateNull(TrnDate) Then
                blnResult = True
            Else
                blnResult = (New dTrnCrossCurrency).RejectEntry(BranchID, CDate(TrnDate), AutoNo)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectEntry", gModuleName)
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' TrnDate is typed Date here rather than Object, so no CDate conversion is needed. The same
    ''' IsDateNull short-circuit returns True without calling the data layer.
    ''' </summary>
    Public Function RejectTransferBatch(ByVal TrnDate As Date, ByVal ScrollID As Integer) As Boolean
        Dim blnResult As Boolean = False

        Try
            If IsDateNull(TrnDate) Then
                blnResult = True
            Else
                blnResult = (New dTrnCrossCurrency).RejectTransferBatch(TrnDate, ScrollID)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectTransferBatch", gModuleName)
        End Try

        Return blnResult
    End Function
End Class
