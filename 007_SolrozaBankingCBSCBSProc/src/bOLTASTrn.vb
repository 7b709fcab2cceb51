' Holds one record, with payer, address, tax amount and challan fields, as properties, and moves
' it to and from a one-row DataTable that the dOLTASTrn data class reads and saves. A load
' (GetRecord or GetRecordByDailyAuto) puts the fetched table in rsMain and copies row 0 into the
' properties through FillProperties. A save (InsertUpdateRecord) copies the properties back into
' row 0 through FillRs, hands the table to dOLTASTrn, then reloads the properties from that same
' row. Zero numbers and empty strings go out as database nulls and nulls come back as zero or
' empty, so a stored zero cannot be told apart from an unset value. GetOLTASBrScrlNo separately
' advances and formats a running scroll number kept on a government sub-head record.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData


Public Class bOLTASTrn
    Inherits BusinessCommon

    ''' <summary>
    ''' Backing field for Auto_Renamed, filled on load from column Auto; FillRs never writes it back
    ''' to the row.
    ''' </summary>
    Private mvarAuto As Int32
    Private mvarDailyAuto As Int32
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value, which FillProperties keeps for a null date
    ''' instead of mapping it to a default.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarTrnAmount As Decimal
    Private mvarVoucherNo As Int32
    Private mvarGovtHead As Int16
    Private mvarGovtSubHead As Int16
    Private mvarPAN As String
    Private mvarTAN As String
    Private mvarAssessesName As String
    ''' <summary>
    ''' Int16, unlike the Int32 GovtChallanNo, so both the property and the column value read into
    ''' it are limited to the Int16 range.
    ''' </summary>
    Private mvarChallanNo As Int16
    Private mvarAssYear As String
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarAdd3 As String
    Private mvarAdd4 As String
    Private mvarAdd5 As String
    Private mvarState As Int16
    Private mvarPinCode As Int32
    Private mvarMinorHead As Int16
    Private mvarPaymentNature As Int16
    Private mvarBaseTax As Decimal
    Private mvarSurcharge As Decimal
    Private mvarPayCode1 As String
    Private mvarAmount1 As Decimal
    Private mvarPayCode2 As String
    Private mvarAmount2 As Decimal
    Private mvarPayCode3 As String
    Private mvarAmount3 As Decimal
    Private mvarBranchScrollNo As String
    Private mvarCorrectionStatus As Int16
    Private mvarGovtChallanNo As Int32
    Private mvarEducationalCess As Decimal
    Private mvarReserveAmount1 As Decimal
    Private mvarReserveAmount2 As Decimal
    ''' <summary>
    ''' Double rather than an integer type; FillRs compares it with 0 to decide whether the column
    ''' gets a null.
    ''' </summary>
    Private mvarRefAcNo As Double
    ''' <summary>
    ''' The single table shared by every load and save: the loaders replace it, FillProperties reads
    ''' its row 0, FillRs writes its row 0, and InsertUpdateRecord passes it to the data layer.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Module name passed with every exception rethrown through LANVOVEXError, alongside the name
    ''' of the failing method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMinorHead"

    ''' <summary>
    ''' Set from column Auto on each load, but FillRs skips that column, so assigning this property
    ''' does not change the row a save writes; the row keeps whatever Auto it already had.
    ''' </summary>
    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property DailyAuto() As Int32
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Int32)
            mvarDailyAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes this value to column TrnDate unchanged, with no zero-to-null mapping like the
    ''' other fields, so whatever the caller stores here goes straight into the row.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property TrnAmount() As Decimal
        Get
            TrnAmount = mvarTrnAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnAmount = Value
        End Set
    End Property

    Public Property VoucherNo() As Int32
        Get
            VoucherNo = mvarVoucherNo
        End Get
        Set(ByVal Value As Int32)
            mvarVoucherNo = Value
        End Set
    End Property

    Public Property GovtHead() As Int16
        Get
            GovtHead = mvarGovtHead
        End Get
        Set(ByVal Value As Int16)
            mvarGovtHead = Value
        End Set
    End Property

    Public Property GovtSubHead() As Int16
        Get
            GovtSubHead = mvarGovtSubHead
        End Get
        Set(ByVal Value As Int16)
            mvarGovtSubHead = Value
        End Set
    End Property

    Public Property PAN() As String
        Get
            PAN = mvarPAN
        End Get
        Set(ByVal Value As String)
            mvarPAN = Value
        End Set
    End Property

    Public Property TAN() As String
        Get
            TAN = mvarTAN
        End Get
        Set(ByVal Value As String)
            mvarTAN = Value
        End Set
    End Property

    Public Property AssessesName() As String
        Get
            AssessesName = mvarAssessesName
        End Get
        Set(ByVal Value As String)
            mvarAssessesName = Value
        End Set
    End Property

    Public Property ChallanNo() As Int16
        Get
            ChallanNo = mvarChallanNo
        End Get
        Set(ByVal Value As Int16)
            mvarChallanNo = Value
        End Set
    End Property

    Public Property AssYear() As String
        Get
            AssYear = mvarAssYear
        End Get
        Set(ByVal Value As String)
            mvarAssYear = Value
        End Set
    End Property

    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal Value As String)
            mvarAdd1 = Value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal Value As String)
            mvarAdd2 = Value
        End Set
    End Property

    Public Property Add3() As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal Value As String)
            mvarAdd3 = Value
        End Set
    End Property

    Public Property Add4() As String
        Get
            Add4 = mvarAdd4
        End Get
        Set(ByVal Value As String)
            mvarAdd4 = Value
        End Set
    End Property

    Public Property Add5() As String
        Get
            Add5 = mvarAdd5
        End Get
        Set(ByVal Value As String)
            mvarAdd5 = Value
        End Set
    End Property

    Public Property State() As Int16
        Get
            State = mvarState
        End Get
        Set(ByVal Value As Int16)
            mvarState = Value
        End Set
    End Property

    Public Property PinCode() As Int32
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal Value As Int32)
            mvarPinCode = Value
        End Set
    End Property

    Public Property MinorHead() As Int16
        Get
            MinorHead = mvarMinorHead
        End Get
        Set(ByVal Value As Int16)
            mvarMinorHead = Value
        End Set
    End Property

    Public Property PaymentNature() As Int16
        Get
            PaymentNature = mvarPaymentNature
        End Get
        Set(ByVal Value As Int16)
            mvarPaymentNature = Value
        End Set
    End Property

    Public Property BaseTax() As Decimal
        Get
            BaseTax = mvarBaseTax
        End Get
        Set(ByVal Value As Decimal)
            mvarBaseTax = Value
        End Set
    End Property

    Public Property Surcharge() As Decimal
        Get
            Surcharge = mvarSurcharge
        End Get
        Set(ByVal Value As Decimal)
            mvarSurcharge = Value
        End Set
    End Property

    Public Property PayCode1() As String
        Get
            PayCode1 = mvarPayCode1
        End Get
        Set(ByVal Value As String)
            mvarPayCode1 = Value
        End Set
    End Property

    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property

    Public Property PayCode2() As String
        Get
            PayCode2 = mvarPayCode2
        End Get
        Set(ByVal Value As String)
            mvarPayCode2 = Value
        End Set
    End Property

    Public Property Amount2() As Decimal
        Get
            Amount2 = mvarAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount2 = Value
        End Set
    End Property

    Public Property PayCode3() As String
        Get
            PayCode3 = mvarPayCode3
        End Get
        Set(ByVal Value As String)
            mvarPayCode3 = Value
        End Set
    End Property

    Public Property Amount3() As Decimal
        Get
            Amount3 = mvarAmount3
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount3 = Value
        End Set
    End Property

    Public Property BranchScrollNo() As String
        Get
            BranchScrollNo = mvarBranchScrollNo
        End Get
        Set(ByVal Value As String)
            mvarBranchScrollNo = Value
        End Set
    End Property

    Public Property CorrectionStatus() As Int16
        Get
            CorrectionStatus = mvarCorrectionStatus
        End Get
        Set(ByVal Value As Int16)
            mvarCorrectionStatus = Value
        End Set
    End Property

    Public Property GovtChallanNo() As Int32
        Get
            GovtChallanNo = mvarGovtChallanNo
        End Get
        Set(ByVal Value As Int32)
            mvarGovtChallanNo = Value
        End Set
    End Property
    Public Property EducationalCess() As Decimal
        Get
            EducationalCess = mvarEducationalCess
        End Get
        Set(ByVal Value As Decimal)
            mvarEducationalCess = Value
        End Set
    End Property
    Public Property ReserveAmount1() As Decimal
        Get
            ReserveAmount1 = mvarReserveAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarReserveAmount1 = Value
        End Set
    End Property
    Public Property ReserveAmount2() As Decimal
        Get
            ReserveAmount2 = mvarReserveAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarReserveAmount2 = Value
        End Set
    End Property
    Public Property RefAcNo() As Double
        Get
            RefAcNo = mvarRefAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRefAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping each null to 0 or "", except
    ''' TrnDate, which keeps DBNull.Value. The table must have at least one row or Rows(0)
    ''' throws. Values are converted implicitly to the property types, so a stored value outside
    ''' the Int16 range, such as in ChallanNo, throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable

        Try
            ' rsTemp refers to the same table as rsMain, so the reads below see the rows the last
            ' load or save left there.
            rsTemp = rsMain
            Auto_Renamed = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
            DailyAuto = IIf(IsDBNull(rsTemp.Rows(0).Item("DailyAuto")), 0, rsTemp.Rows(0).Item("DailyAuto"))
            TrnDate = IIf(IsDBNull(rsTemp.Rows(0).Item("TrnDate")), DBNull.Value, rsTemp.Rows(0).Item("TrnDate"))
            TrnAmount = IIf(IsDBNull(rsTemp.Rows(0).Item("TrnAmount")), 0, rsTemp.Rows(0).Item("TrnAmount"))
            VoucherNo = IIf(IsDBNull(rsTemp.Rows(0).Item("VoucherNo")), 0, rsTemp.Rows(0).Item("VoucherNo"))
            GovtHead = IIf(IsDBNull(rsTemp.Rows(0).Item("GovtHead")), 0, rsTemp.Rows(0).Item("GovtHead"))
            GovtSubHead = IIf(IsDBNull(rsTemp.Rows(0).Item("GovtSubHead")), 0, rsTemp.Rows(0).Item("GovtSubHead"))
            PAN = IIf(IsDBNull(rsTemp.Rows(0).Item("PAN")), "", rsTemp.Rows(0).Item("PAN"))
            TAN = IIf(IsDBNull(rsTemp.Rows(0).Item("TAN")), "", rsTemp.Rows(0).Item("TAN"))
            AssessesName = IIf(IsDBNull(rsTemp.Rows(0).Item("AssessesName")), "", rsTemp.Rows(0).Item("AssessesName"))
            ChallanNo = IIf(IsDBNull(rsTemp.Rows(0).Item("ChallanNo")), 0, rsTemp.Rows(0).Item("ChallanNo"))
            AssYear = IIf(IsDBNull(rsTemp.Rows(0).Item("AssYear")), "", rsTemp.Rows(0).Item("AssYear"))
            Add1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add1")), "", rsTemp.Rows(0).Item("Add1"))
            Add2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add2")), "", rsTemp.Rows(0).Item("Add2"))
            Add3 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add3")), "", rsTemp.Rows(0).Item("Add3"))
            Add4 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add4")), "", rsTemp.Rows(0).Item("Add4"))
            Add5 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add5")), "", rsTemp.Rows(0).Item("Add5"))
            State = IIf(IsDBNull(rsTemp.Rows(0).Item("State")), 0, rsTemp.Rows(0).Item("State"))
            PinCode = IIf(IsDBNull(rsTemp.Rows(0).Item("PinCode")), 0, rsTemp.Rows(0).Item("PinCode"))
            MinorHead = IIf(IsDBNull(rsTemp.Rows(0).Item("MinorHead")), 0, rsTemp.Rows(0).Item("MinorHead"))
            PaymentNature = IIf(IsDBNull(rsTemp.Rows(0).Item("PaymentNature")), 0, rsTemp.Rows(0).Item("PaymentNature"))
            BaseTax = IIf(IsDBNull(rsTemp.Rows(0).Item("BaseTax")), 0, rsTemp.Rows(0).Item("BaseTax"))
            Surcharge = IIf(IsDBNull(rsTemp.Rows(0).Item("Surcharge")), 0, rsTemp.Rows(0).Item("Surcharge"))
            PayCode1 = IIf(IsDBNull(rsTemp.Rows(0).Item("PayCode1")), "", rsTemp.Rows(0).Item("PayCode1"))
            Amount1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Amount1")), 0, rsTemp.Rows(0).Item("Amount1"))
            PayCode2 = IIf(IsDBNull(rsTemp.Rows(0).Item("PayCode2")), "", rsTemp.Rows(0).Item("PayCode2"))
            Amount2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Amount2")), 0, rsTemp.Rows(0).Item("Amount2"))
            PayCode3 = IIf(IsDBNull(rsTemp.Rows(0).Item("PayCode3")), "", rsTemp.Rows(0).Item("PayCode3"))
            Amount3 = IIf(IsDBNull(rsTemp.Rows(0).Item("Amount3")), 0, rsTemp.Rows(0).Item("Amount3"))
            BranchScrollNo = IIf(IsDBNull(rsTemp.Rows(0).Item("BranchScrollNo")), "", rsTemp.Rows(0).Item("BranchScrollNo"))
            CorrectionStatus = IIf(IsDBNull(rsTemp.Rows(0).Item("CorrectionStatus")), 0, rsTemp.Rows(0).Item("CorrectionStatus"))
            GovtChallanNo = IIf(IsDBNull(rsTemp.Rows(0).Item("GovtChallanNo")), 0, rsTemp.Rows(0).Item("GovtChallanNo"))
            EducationalCess = IIf(IsDBNull(rsTemp.Rows(0).Item("EducationalCess")), 0, rsTemp.Rows(0).Item("EducationalCess"))
            ReserveAmount1 = IIf(IsDBNull(rsTemp.Rows(0).Item("ReserveAmount1")), 0, rsTemp.Rows(0).Item("ReserveAmount1"))
            ReserveAmount2 = IIf(IsDBNull(rsTemp.Rows(0).Item("ReserveAmount2")), 0, rsTemp.Rows(0).Item("ReserveAmount2"))
            ' The column is spelled RefAcno here and in FillRs; DataTable column lookup falls back
            ' to a case-insensitive match, so this reaches the same column either way.
            RefAcNo = IIf(IsDBNull(rsTemp.Rows(0).Item("RefAcno")), 0, rsTemp.Rows(0).Item("RefAcno"))
            rsTemp = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes each property into row 0 of rsMain, turning 0 and "" into
    ''' DBNull.Value. Row 0 must already exist, which InsertUpdateRecord ensures for an insert and a
    ''' prior load ensures for an update; otherwise Rows(0) throws and the error is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain

            ' Writing starts at DailyAuto; column Auto is left as it is in the row, so an update
            ' keeps the loaded key and an insert keeps the new row's default.
            rsTemp.Rows(0).Item("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
            ' Unlike the other columns, there is no test here: DBNull.Value read by FillProperties
            ' goes back as DBNull.Value, and a date goes back as a date.
            rsTemp.Rows(0).Item("TrnDate") = TrnDate
            ' Example: a TrnAmount of 0 is stored as NULL, and the next FillProperties turns that
            ' NULL back into 0, so the round trip is stable but the table never holds a literal 0.
            rsTemp.Rows(0).Item("TrnAmount") = IIf(TrnAmount = 0, DBNull.Value, TrnAmount)
            rsTemp.Rows(0).Item("VoucherNo") = IIf(VoucherNo = 0, DBNull.Value, VoucherNo)
            rsTemp.Rows(0).Item("GovtHead") = IIf(GovtHead = 0, DBNull.Value, GovtHead)
            rsTemp.Rows(0).Item("GovtSubHead") = IIf(GovtSubHead = 0, DBNull.Value, GovtSubHead)
            ' Empty-string test for text columns: a PAN of "" becomes NULL, while a PAN of " " is
            ' not equal to "" and is stored as a single space.
            rsTemp.Rows(0).Item("PAN") = IIf(PAN = "", DBNull.Value, PAN)
            rsTemp.Rows(0).Item("TAN") = IIf(TAN = "", DBNull.Value, TAN)
            rsTemp.Rows(0).Item("AssessesName") = IIf(AssessesName = "", DBNull.Value, AssessesName)
            rsTemp.Rows(0).Item("ChallanNo") = IIf(ChallanNo = 0, DBNull.Value, ChallanNo)
            rsTemp.Rows(0).Item("AssYear") = IIf(AssYear = "", DBNull.Value, AssYear)
            rsTemp.Rows(0).Item("Add1") = IIf(Add1 = "", DBNull.Value, Add1)
            rsTemp.Rows(0).Item("Add2") = IIf(Add2 = "", DBNull.Value, Add2)
            rsTemp.Rows(0).Item("Add3") = IIf(Add3 = "", DBNull.Value, Add3)
            rsTemp.Rows(0).Item("Add4") = IIf(Add4 = "", DBNull.Value, Add4)
            rsTemp.Rows(0).Item("Add5") = IIf(Add5 = "", DBNull.Value, Add5)
            rsTemp.Rows(0).Item("State") = IIf(State = 0, DBNull.Value, State)
            rsTemp.Rows(0).Item("PinCode") = IIf(PinCode = 0, DBNull.Value, PinCode)
            rsTemp.Rows(0).Item("MinorHead") = IIf(MinorHead = 0, DBNull.Value, MinorHead)
            rsTemp.Rows(0).Item("PaymentNature") = IIf(PaymentNature = 0, DBNull.Value, PaymentNature)
            ' Decimal comparison with 0 means 0.00 also counts as zero, so a BaseTax of 0.00 is
            ' stored as NULL.
            rsTemp.Rows(0).Item("BaseTax") = IIf(BaseTax = 0, DBNull.Value, BaseTax)
            rsTemp.Rows(0).Item("Surcharge") = IIf(Surcharge = 0, DBNull.Value, Surcharge)
            rsTemp.Rows(0).Item("PayCode1") = IIf(PayCode1 = "", DBNull.Value, PayCode1)
            rsTemp.Rows(0).Item("Amount1") = IIf(Amount1 = 0, DBNull.Value, Amount1)
            rsTemp.Rows(0).Item("PayCode2") = IIf(PayCode2 = "", DBNull.Value, PayCode2)
            rsTemp.Rows(0).Item("Amount2") = IIf(Amount2 = 0, DBNull.Value, Amount2)
            rsTemp.Rows(0).Item("PayCode3") = IIf(PayCode3 = "", DBNull.Value, PayCode3)
            rsTemp.Rows(0).Item("Amount3") = IIf(Amount3 = 0, DBNull.Value, Amount3)
            rsTemp.Rows(0).Item("BranchScrollNo") = IIf(BranchScrollNo = "", DBNull.Value, BranchScrollNo)
            rsTemp.Rows(0).Item("CorrectionStatus") = IIf(CorrectionStatus = 0, DBNull.Value, CorrectionStatus)
            rsTemp.Rows(0).Item("GovtChallanNo") = IIf(GovtChallanNo = 0, DBNull.Value, GovtChallanNo)
            rsTemp.Rows(0).Item("EducationalCess") = IIf(EducationalCess = 0, DBNull.Value, EducationalCess)
            rsTemp.Rows(0).Item("ReserveAmount1") = IIf(ReserveAmount1 = 0, DBNull.Value, ReserveAmount1)
            rsTemp.Rows(0).Item("ReserveAmount2") = IIf(ReserveAmount2 = 0, DBNull.Value, ReserveAmount2)
            ' Compared as a Double, so only an exact 0 becomes NULL; any other value, however
            ' small, is written as is.
            rsTemp.Rows(0).Item("RefAcno") = IIf(RefAcNo = 0, DBNull.Value, RefAcNo)
            rsTemp = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", g_modName)

        End Try

    End Sub

    ''' <summary>
    ''' Loads the record whose key is pAuto into rsMain and the properties. It returns True only
    ''' when at least one row comes back. With no rows it falls out of the Try and returns the
    ''' Boolean default, False, and the properties keep their earlier values. The dt argument is not
    ''' read.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim db As New dOLTASTrn

        Try
            db = New dOLTASTrn
            rsMain = db.GetRecord(pAuto, "")

            ' Guards FillProperties, which reads Rows(0) and would throw on an empty table.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            db = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)

        End Try

    End Function


    ''' <summary>
    ''' Saves the properties through dOLTASTrn. For Insert it replaces rsMain's rows with one new
    ''' row; for any other mode it overwrites row 0 of whatever rsMain already holds. It returns
    ''' True only when the data layer reports success, and in that case it reloads the properties
    ''' from the saved row. It returns False (the Boolean default) otherwise. UpdateMode is passed
    ''' ByRef but is never assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsRow As DataRow
        Dim db As New dOLTASTrn

        Try
            db = New dOLTASTrn

            ' When nothing has been loaded yet, GetRecord(0) replaces rsMain with the table
            ' dOLTASTrn returns for key 0. The New DataTable on the line before is overwritten by
            ' that call. If a row with key 0 exists, GetRecord also loads it into the properties
            ' and overwrites the caller's values before FillRs runs.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            ' Clearing first means an insert always writes a single fresh row, even if rsMain
            ' still holds a previously loaded record. The new row takes the columns of whatever
            ' table is in rsMain.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                'add a new row
                rsMain.Rows.Clear()
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
            End If

            ' Properties are copied into row 0 only after the insert row exists; for an update
            ' with an empty rsMain, Rows(0) in FillRs throws.
            FillRs()
            ' After a successful save, FillProperties rereads row 0, so the properties now show
            ' the row as stored, with every null turned back into 0 or "", and Auto set to
            ' whatever value the row holds.
            If db.InsertUpdateRecord(rsMain) Then
                FillProperties()
                Return True
            End If
            db = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        End Try

    End Function
    ''' <summary>
    ''' Builds the next scroll number for the given government sub-head. It loads the sub-head, adds
    ''' one to its RunningScrollNo, saves it, then returns the trimmed PrefixCode followed by the
    ''' new number padded or cut to four digits. It returns "" when the sub-head is not found or the
    ''' save does not succeed.
    ''' </summary>
    Public Function GetOLTASBrScrlNo(ByVal pSubHead As Int16) As String
        Dim balgovsubHead As bGovernmentSubHead
        GetOLTASBrScrlNo = ""
        Try

            balgovsubHead = New bGovernmentSubHead
            ' A missing sub-head skips the whole increment, leaving the function's result at "".
            If balgovsubHead.GetRecord(pSubHead) Then
                ' The increment is saved before the string is built, so each successful call uses
                ' up one number even if the caller never stores the result.
                balgovsubHead.RunningScrollNo = balgovsubHead.RunningScrollNo + 1
                ' Only when the update reports success is a result produced; a failed save still
                ' leaves "" as the return value.
                If balgovsubHead.InsertUpdateRecord(ENUMS.EnumClass.DataUpdateEnum.Update) Then
                    ' Example: PrefixCode "AB " and RunningScrollNo 7 give "AB" & Right("00007",
                    ' 4) = "AB0007". A number past 9999, such as 12345, gives "AB2345", because
                    ' Right keeps only the last four characters.
                    GetOLTASBrScrlNo = Trim(balgovsubHead.PrefixCode) & Microsoft.VisualBasic.Right("0000" & Trim(balgovsubHead.RunningScrollNo), 4)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOLTASBrScrlNo ", g_modName)
        Finally
            ' Runs on success and on error alike, dropping the reference to the sub-head object
            ' before the function returns or the wrapped exception propagates.
            balgovsubHead = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Same pattern as GetRecord, but the row is looked up by DailyAuto instead of Auto. It returns
    ''' True and fills the properties when a row is found; otherwise it returns False and leaves the
    ''' properties unchanged.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Int32) As Boolean
        Dim db As New dOLTASTrn

        Try
            db = New dOLTASTrn
            ' Replaces rsMain even when no row is found, so a later InsertUpdateRecord in update
            ' mode would work on this empty table and throw in FillRs.
            rsMain = db.GetRecordByDailyAuto(pDailyAuto, "")

            ' When several rows come back, only row 0 reaches the properties and is later written
            ' by FillRs.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            db = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)

        End Try

    End Function

End Class
