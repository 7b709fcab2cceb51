' Holds one record of front and back image details, export and archive state, currency amounts and
' slip booking references as private fields, and moves it between those fields and the first row
' of a DataTable from CBSData.dCTSDetails. Either lookup method fetches the table, and when it has
' a row, FillProperties copies row 0 into the fields, turning database nulls into 0, empty strings
' or Nothing. InsertUpdateRecord works the other way: FillRs writes the fields into row 0, turning
' 0 and empty strings back into nulls, the table goes to the data class to be saved, and the row
' is read back into the fields. The table in rsMain is the state all of these share, so an edit
' needs an earlier successful lookup on the same instance, while an insert builds a fresh table.
Imports Solroza.Banking.CBS.Enums.EnumClass


''' <summary>
''' Each instance carries one record at a time; a later lookup replaces both rsMain and the fields.
''' </summary>
Public Class bCTSDetails
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed, together with the method name, to LANVOVEXError in every Catch block, and the result
    ''' is thrown.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCTSDetails"
    Public ErrorStr As String
    Private mvarAuto As Integer
    Private mvarBCBCode As String
    Private mvarBankCode As Short
    Private mvarCityCode As Short
    Private mvarBrCode As Short
    Private mvarFrontImgSize As Long
    ''' <summary>
    ''' The date fields typed as Object hold Nothing when their column is null, and FillRs writes
    ''' them back only when IsDate accepts the value.
    ''' </summary>
    Private mvarFrontImgDate As Object
    Private mvarFrontImgFileName As String
    Private mvarFrontImageType As Short
    Private mvarBackImgSize As Long
    Private mvarBackImgDate As Object
    Private mvarBackImgFileName As String
    Private mvarBackImageType As Short
    Private mvarVarified As Short
    Private mvarImportedBy As String
    Private mvarExported As Short
    Private mvarExportDate As Object
    Private mvarExportBy As String
    Private mvarStatus As Short
    Private mvarArchived As Short
    Private mvarArchivedOn As Object
    Private mvarArchiveLabel As String
    ''' <summary>
    ''' Stored as Long but exposed by the PayeeAcNo property as String, so the value is converted on
    ''' every get and set.
    ''' </summary>
    Private mvarPayeeAcNo As Long
    Private mvarCurrencyAmount As Decimal
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyCode As String
    Private mvarFrontSideComputedHash As String
    Private mvarBackSideComputedHash As String
    Private mvarDrCurrencyAmount As Decimal
    Private mvarDrCurrencyCode As String
    Private mvarCrCurrencyAmount As Decimal
    Private mvarCrCurrencyCode As String
    ''' <summary>
    ''' Loaded from and saved to the column named slipBookingAuto.
    ''' </summary>
    Private mvarSlipBookigAuto As Integer
    Private mvarSlipBookingBatchAuto As Integer

    ''' <summary>
    ''' Table last returned by the data class; FillProperties and FillRs read and write only
    ''' Rows(0), so any further rows are ignored.
    ''' </summary>
    Private rsMain As DataTable
    '----------------------------------------------------------------------------

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property BCBCode() As String
        Get
            BCBCode = mvarBCBCode
        End Get
        Set(ByVal Value As String)
            mvarBCBCode = Value
        End Set
    End Property

    Public Property BankCode() As Short
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Short)
            mvarBankCode = Value
        End Set
    End Property

    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
        End Set
    End Property

    Public Property BrCode() As Short
        Get
            BrCode = mvarBrCode
        End Get
        Set(ByVal Value As Short)
            mvarBrCode = Value
        End Set
    End Property

    Public Property FrontImgSize() As Long
        Get
            FrontImgSize = mvarFrontImgSize
        End Get
        Set(ByVal Value As Long)
            mvarFrontImgSize = Value
        End Set
    End Property

    Public Property FrontImgDate() As Object
        Get
            FrontImgDate = mvarFrontImgDate
        End Get
        Set(ByVal Value As Object)
            mvarFrontImgDate = Value
        End Set
    End Property

    Public Property FrontImgFileName() As String
        Get
            FrontImgFileName = mvarFrontImgFileName
        End Get
        Set(ByVal Value As String)
            mvarFrontImgFileName = Value
        End Set
    End Property

    Public Property FrontImageType() As Short
        Get
            FrontImageType = mvarFrontImageType
        End Get
        Set(ByVal Value As Short)
            mvarFrontImageType = Value
        End Set
    End Property

    Public Property BackImgSize() As Long
        Get
            BackImgSize = mvarBackImgSize
        End Get
        Set(ByVal Value As Long)
            mvarBackImgSize = Value
        End Set
    End Property

    Public Property BackImgDate() As Object
        Get
            BackImgDate = mvarBackImgDate
        End Get
        Set(ByVal Value As Object)
            mvarBackImgDate = Value
        End Set
    End Property

    Public Property BackImgFileName() As String
        Get
            BackImgFileName = mvarBackImgFileName
        End Get
        Set(ByVal Value As String)
            mvarBackImgFileName = Value
        End Set
    End Property

    Public Property BackImageType() As Short
        Get
            BackImageType = mvarBackImageType
        End Get
        Set(ByVal Value As Short)
            mvarBackImageType = Value
        End Set
    End Property

    Public Property Varified() As Short
        Get
            Varified = mvarVarified
        End Get
        Set(ByVal Value As Short)
            mvarVarified = Value
        End Set
    End Property

    Public Property ImportedBy() As String
        Get
            ImportedBy = mvarImportedBy
        End Get
        Set(ByVal Value As String)
            mvarImportedBy = Value
        End Set
    End Property

    Public Property Exported() As Short
        Get
            Exported = mvarExported
        End Get
        Set(ByVal Value As Short)
            mvarExported = Value
        End Set
    End Property

    Public Property ExportDate() As Object
        Get
            ExportDate = mvarExportDate
        End Get
        Set(ByVal Value As Object)
            mvarExportDate = Value
        End Set
    End Property

    Public Property ExportBy() As String
        Get
            ExportBy = mvarExportBy
        End Get
        Set(ByVal Value As String)
            mvarExportBy = Value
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

    Public Property Archived() As Short
        Get
            Archived = mvarArchived
        End Get
        Set(ByVal Value As Short)
            mvarArchived = Value
        End Set
    End Property

    Public Property ArchivedOn() As Object
        Get
            ArchivedOn = mvarArchivedOn
        End Get
        Set(ByVal Value As Object)
            mvarArchivedOn = Value
        End Set
    End Property

    Public Property ArchiveLabel() As String
        Get
            ArchiveLabel = mvarArchiveLabel
        End Get
        Set(ByVal Value As String)
            mvarArchiveLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' The implicit conversions mean "1200345" is stored as 1200345 and read back as "1200345",
    ''' while "00123" reads back as "123" and a non-numeric string fails the conversion in the
    ''' setter.
    ''' </summary>
    Public Property PayeeAcNo() As String
        Get
            PayeeAcNo = mvarPayeeAcNo
        End Get
        Set(ByVal Value As String)
            mvarPayeeAcNo = Value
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

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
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

    Public Property DrCurrencyCode() As String
        Get
            DrCurrencyCode = mvarDrCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarDrCurrencyCode = Value
        End Set
    End Property

    Public Property DrCurrencyAmount() As Decimal
        Get
            DrCurrencyAmount = mvarDrCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDrCurrencyAmount = Value
        End Set
    End Property

    Public Property CrCurrencyCode() As String
        Get
            CrCurrencyCode = mvarCrCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCrCurrencyCode = Value
        End Set
    End Property

    Public Property CrCurrencyAmount() As Decimal
        Get
            CrCurrencyAmount = mvarCrCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCrCurrencyAmount = Value
        End Set
    End Property
    Public Property FrontSideComputedHash() As String
        Get
            FrontSideComputedHash = mvarFrontSideComputedHash
        End Get
        Set(ByVal Value As String)
            mvarFrontSideComputedHash = Value
        End Set
    End Property

    Public Property BackSideComputedHash() As String
        Get
            BackSideComputedHash = mvarBackSideComputedHash
        End Get
        Set(ByVal Value As String)
            mvarBackSideComputedHash = Value
        End Set
    End Property
    Public Property SlipBookigAuto() As Integer
        Get
            SlipBookigAuto = mvarSlipBookigAuto
        End Get
        Set(ByVal Value As Integer)
            mvarSlipBookigAuto = Value
        End Set
    End Property

    Public Property SlipBookingBatchAuto() As Integer
        Get
            SlipBookingBatchAuto = mvarSlipBookingBatchAuto
        End Get
        Set(ByVal Value As Integer)
            mvarSlipBookingBatchAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, so the table must hold at least one row; both
    ''' lookups check Rows.Count before calling it. Null numbers become 0, null strings become ""
    ''' and null dates become Nothing, which are exactly the values FillRs turns back into null.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches and returns Object, which is converted implicitly to
                ' the field's type; a value that does not fit, such as 40000 for a Short field,
                ' fails here and is rethrown from the Catch.
                mvarAuto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                mvarBCBCode = IIf(IsDBNull(.Rows(0)("BCBCode")), "", .Rows(0)("BCBCode"))
                mvarBankCode = IIf(IsDBNull(.Rows(0)("BankCode")), 0, .Rows(0)("BankCode"))
                mvarCityCode = IIf(IsDBNull(.Rows(0)("CityCode")), 0, .Rows(0)("CityCode"))
                mvarBrCode = IIf(IsDBNull(.Rows(0)("BrCode")), 0, .Rows(0)("BrCode"))
                mvarFrontImgSize = IIf(IsDBNull(.Rows(0)("FrontImgSize")), 0, .Rows(0)("FrontImgSize"))
                mvarFrontImgDate = IIf(IsDBNull(.Rows(0)("FrontImgDate")), Nothing, .Rows(0)("FrontImgDate"))
                mvarFrontImgFileName = IIf(IsDBNull(.Rows(0)("FrontImgFileName")), "", .Rows(0)("FrontImgFileName"))
                mvarFrontImageType = IIf(IsDBNull(.Rows(0)("FrontImageType")), 0, .Rows(0)("FrontImageType"))
                mvarBackImgSize = IIf(IsDBNull(.Rows(0)("BackImgSize")), 0, .Rows(0)("BackImgSize"))
                mvarBackImgDate = IIf(IsDBNull(.Rows(0)("BackImgDate")), Nothing, .Rows(0)("BackImgDate"))
                mvarBackImgFileName = IIf(IsDBNull(.Rows(0)("BackImgFileName")), "", .Rows(0)("BackImgFileName"))
                mvarBackImageType = IIf(IsDBNull(.Rows(0)("BackImageType")), 0, .Rows(0)("BackImageType"))
                mvarVarified = IIf(IsDBNull(.Rows(0)("Varified")), 0, .Rows(0)("Varified"))
                mvarImportedBy = IIf(IsDBNull(.Rows(0)("ImportedBy")), "", .Rows(0)("ImportedBy"))
                mvarExported = IIf(IsDBNull(.Rows(0)("Exported")), 0, .Rows(0)("Exported"))
                mvarExportDate = IIf(IsDBNull(.Rows(0)("ExportDate")), Nothing, .Rows(0)("ExportDate"))
                mvarExportBy = IIf(IsDBNull(.Rows(0)("ExportBy")), "", .Rows(0)("ExportBy"))
                mvarStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarArchived = IIf(IsDBNull(.Rows(0)("Archived")), 0, .Rows(0)("Archived"))
                mvarArchivedOn = IIf(IsDBNull(.Rows(0)("ArchivedOn")), Nothing, .Rows(0)("ArchivedOn"))
                mvarArchiveLabel = IIf(IsDBNull(.Rows(0)("ArchiveLabel")), "", .Rows(0)("ArchiveLabel"))
                mvarPayeeAcNo = IIf(IsDBNull(.Rows(0)("PayeeAcNo")), 0, .Rows(0)("PayeeAcNo"))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0)("CurrencyAmount")), 0, .Rows(0)("CurrencyAmount"))
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0)("CurrencyRate")), 0, .Rows(0)("CurrencyRate"))
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                mvarFrontSideComputedHash = IIf(IsDBNull(.Rows(0)("FrontSideComputedHash")), "", .Rows(0)("FrontSideComputedHash"))
                mvarBackSideComputedHash = IIf(IsDBNull(.Rows(0)("BackSideComputedHash")), "", .Rows(0)("BackSideComputedHash"))
                ' The debit and credit amounts follow the same null-to-zero rule as the IIf lines,
                ' written as If blocks.
                If IsDBNull(.Rows(0)("DrCurrencyAmount")) Then
                    mvarDrCurrencyAmount = 0
                Else
                    mvarDrCurrencyAmount = .Rows(0)("DrCurrencyAmount")
                End If
                mvarDrCurrencyCode = IIf(IsDBNull(.Rows(0)("DrCurrencyCode")), "", .Rows(0)("DrCurrencyCode"))
                If IsDBNull(.Rows(0)("CrCurrencyAmount")) Then
                    mvarCrCurrencyAmount = 0
                Else
                    mvarCrCurrencyAmount = .Rows(0)("CrCurrencyAmount")
                End If

                ' A DataTable column lookup falls back to a case-insensitive match when there is
                ' no exact one, so "CrCurrencyCode" and "crCurrencyCode" reach the same column.
                mvarCrCurrencyCode = IIf(IsDBNull(.Rows(0)("CrCurrencyCode")), "", .Rows(0)("crCurrencyCode"))
                mvarSlipBookigAuto = IIf(IsDBNull(.Rows(0)("slipBookingAuto")), 0, .Rows(0)("slipBookingAuto"))
                mvarSlipBookingBatchAuto = IIf(IsDBNull(.Rows(0)("SlipBookingBatchAuto")), 0, .Rows(0)("SlipBookingBatchAuto"))
            End With
        Catch ex As Exception
            ' Any failure, including a missing column or an empty table, surfaces from this point
            ' wrapped with "FillProperties".
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    '----------------------------------------------------------------------------

    Private Sub FillRs()
        ' Writes the fields into row 0 of rsMain, which must already exist. Zero numbers and empty
        ' strings are stored as null, so 0 cannot be saved as a real value: Status = 0 writes
        ' DBNull, and FillProperties later reads that null back as 0, so the round trip still
        ' gives 0.
        Try
            With rsMain
                ' An Auto of 0, as on a record not yet saved, is written as null.
                .Rows(0)("Auto") = IIf(mvarAuto = 0, System.DBNull.Value, mvarAuto)
                .Rows(0)("BCBCode") = IIf(mvarBCBCode = "", System.DBNull.Value, mvarBCBCode)
                .Rows(0)("BankCode") = IIf(mvarBankCode = 0, System.DBNull.Value, mvarBankCode)
                .Rows(0)("CityCode") = IIf(mvarCityCode = 0, System.DBNull.Value, mvarCityCode)
                .Rows(0)("BrCode") = IIf(mvarBrCode = 0, System.DBNull.Value, mvarBrCode)
                .Rows(0)("FrontImgSize") = IIf(mvarFrontImgSize = 0, System.DBNull.Value, mvarFrontImgSize)
                ' IsDate(Nothing) is False, so a date that FillProperties left as Nothing is saved
                ' as null again; any value IsDate accepts is stored as it is.
                If IsDate(mvarFrontImgDate) Then
                    .Rows(0)("FrontImgDate") = mvarFrontImgDate
                Else
                    .Rows(0)("FrontImgDate") = System.DBNull.Value
                End If
                .Rows(0)("FrontImgFileName") = IIf(mvarFrontImgFileName = "", System.DBNull.Value, mvarFrontImgFileName)
                .Rows(0)("FrontImageType") = IIf(mvarFrontImageType = 0, System.DBNull.Value, mvarFrontImageType)
                .Rows(0)("BackImgSize") = IIf(mvarBackImgSize = 0, System.DBNull.Value, mvarBackImgSize)
                If IsDate(mvarBackImgDate) Then
                    .Rows(0)("BackImgDate") = mvarBackImgDate
                Else
                    .Rows(0)("BackImgDate") = System.DBNull.Value
                End If
                .Rows(0)("BackImgFileName") = IIf(mvarBackImgFileName = "", System.DBNull.Value, mvarBackImgFileName)
                .Rows(0)("BackImageType") = IIf(mvarBackImageType = 0, System.DBNull.Value, mvarBackImageType)
                .Rows(0)("Varified") = IIf(mvarVarified = 0, System.DBNull.Value, mvarVarified)
                .Rows(0)("ImportedBy") = IIf(mvarImportedBy = "", System.DBNull.Value, mvarImportedBy)
                .Rows(0)("Exported") = IIf(mvarExported = 0, System.DBNull.Value, mvarExported)
                ' Tests through the ExportDate property, whose getter returns mvarExportDate, so
                ' the check matches the value written.
                If IsDate(ExportDate) Then
                    .Rows(0)("ExportDate") = mvarExportDate
                Else
                    .Rows(0)("ExportDate") = System.DBNull.Value
                End If
                .Rows(0)("ExportBy") = IIf(mvarExportBy = "", System.DBNull.Value, mvarExportBy)
                .Rows(0)("Status") = IIf(mvarStatus = 0, System.DBNull.Value, mvarStatus)
                ' An account number of 0 is saved as null.
                .Rows(0)("PayeeAcNo") = IIf(mvarPayeeAcNo = 0, System.DBNull.Value, mvarPayeeAcNo)
                ' The three archive columns are saved from the Archived, ArchivedOn and
                ' ArchiveLabel properties, which FillProperties loads.
                .Rows(0)("Archived") = IIf(mvarArchived = 0, System.DBNull.Value, mvarArchived)
                ' IIf evaluates mvarArchivedOn either way; only the IsDate result decides whether
                ' it or DBNull goes into the column.
                .Rows(0)("ArchivedOn") = IIf(IsDate(mvarArchivedOn), mvarArchivedOn, System.DBNull.Value)
                .Rows(0)("ArchiveLabel") = IIf(mvarArchiveLabel = "", System.DBNull.Value, mvarArchiveLabel)
                ' A zero amount or rate is saved as null, so once stored, zero and missing cannot
                ' be told apart.
                .Rows(0)("CurrencyAmount") = IIf(mvarCurrencyAmount = 0, System.DBNull.Value, mvarCurrencyAmount)
                .Rows(0)("CurrencyRate") = IIf(mvarCurrencyRate = 0, System.DBNull.Value, mvarCurrencyRate)
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
                .Rows(0)("FrontSideComputedHash") = IIf(mvarFrontSideComputedHash = "", System.DBNull.Value, mvarFrontSideComputedHash)
                .Rows(0)("BackSideComputedHash") = IIf(mvarBackSideComputedHash = "", System.DBNull.Value, mvarBackSideComputedHash)
                .Rows(0)("DrCurrencyAmount") = IIf(mvarDrCurrencyAmount = 0, System.DBNull.Value, mvarDrCurrencyAmount)
                .Rows(0)("DrCurrencyCode") = IIf(mvarDrCurrencyCode = "", System.DBNull.Value, mvarDrCurrencyCode)
                .Rows(0)("CrCurrencyAmount") = IIf(mvarCrCurrencyAmount = 0, System.DBNull.Value, mvarCrCurrencyAmount)
                .Rows(0)("CrCurrencyCode") = IIf(mvarCrCurrencyCode = "", System.DBNull.Value, mvarCrCurrencyCode)
                .Rows(0)("slipBookingAuto") = IIf(mvarSlipBookigAuto = 0, System.DBNull.Value, mvarSlipBookigAuto)
                .Rows(0)("SlipBookingBatchAuto") = IIf(mvarSlipBookingBatchAuto = 0, System.DBNull.Value, mvarSlipBookingBatchAuto)

            End With
        Catch ex As Exception
            ' Failures, such as a missing row or a value the column type rejects, are rethrown
            ' wrapped with "FillRs".
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    '----------------------------------------------------------------------------

    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        Dim clsMain As CBSData.dCTSDetails
        Try
            ' Returns True only when the data class gives back at least one row; with no rows the
            ' fields keep their earlier values.
            GetRecordByAuto = False
            clsMain = New CBSData.dCTSDetails

            ' rsMain is replaced before the row check, so a failed lookup also discards any table
            ' loaded earlier, and a later edit-mode save would find no row 0.
            rsMain = clsMain.GetRecordByAuto(pAutoNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields through the data class and, on success with a positive clearingAuto, links
    ''' the saved record by passing Auto, clearingAuto, trnDate and branchcode to UpdateCTSAuto.
    ''' UpdateMode is not reassigned here. Insert builds a new row, while any other mode updates row
    ''' 0 of the table already in rsMain, which a lookup on this instance must have loaded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, clearingAuto As Integer,
    trnDate As Object, branchcode As Integer) As Boolean
        Dim clsMain As CBSData.dCTSDetails
        Try
            'UpdateMode - 1 (add) ,2 (edit)
            clsMain = New CBSData.dCTSDetails
            ' The table is also rebuilt when nothing has been loaded yet, so edit mode on a fresh
            ' instance takes the insert path.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The lookup with -1 replaces rsMain with the data class's table for that key; the
                ' row appended next becomes Rows(0), the row FillRs writes, only when that table
                ' is empty.
                GetRecordByAuto(-1)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' Runs after the table exists and before the save, so the data class receives the
            ' current field values.
            FillRs()

            InsertUpdateRecord = clsMain.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save, so Me.Auto, passed to UpdateCTSAuto below, comes from
            ' the table as the data class left it rather than from the value set before saving.
            FillProperties()
            If InsertUpdateRecord Then
                ' A clearingAuto of 0 or less skips the link, e.g. 0 only saves the record;
                ' UpdateCTSAuto does not affect the value returned.
                If clearingAuto > 0 Then
                    Call clsMain.UpdateCTSAuto(Me.Auto, clearingAuto, trnDate, branchcode)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the record matching both the slip booking number and the batch number in the same way
    ''' as GetRecordByAuto: rsMain is replaced by the data class's result, and the fields are filled
    ''' only when it has a row. After True, an edit through InsertUpdateRecord writes back into this
    ''' loaded row.
    ''' </summary>
    Public Function GetRecordBySlipBooingAuto(ByVal slipBookigAuto As Integer,
                                              ByVal SlipBookingBatchAuto As Integer) As Boolean
        Dim clsMain As CBSData.dCTSDetails
        Try
            GetRecordBySlipBooingAuto = False
            clsMain = New CBSData.dCTSDetails

            rsMain = clsMain.GetRecordBySlipBooingAuto(slipBookigAuto, SlipBookingBatchAuto)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordBySlipBooingAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySlipBooingAuto", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function
End Class
