' Holds one inward-return record for callers. GetRecord loads a table through dInwardReturn, and
' FillProperties copies its first row into the private fields. Callers change those fields through
' the properties, then InsertUpdateRecord has FillRs copy them back into that row, hands the table
' to dInwardReturn to save, and reloads the properties from the row. Update mode relies on an
' earlier GetRecord having left rsMain with a row, because only insert mode fetches a table of its
' own. The list, count and display methods pass through to dInwardReturn and never touch rsMain,
' and every method rethrows failures wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bInwardReturn
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Passed with each method's own name to LANVOVEXError, so a wrapped error names both this
    ''' class and the failing method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInwardReturn"

    ''' <summary>
    ''' Set by the first Dispose call, so any later call skips the cleanup.
    ''' </summary>
    Private disposed As Boolean = False

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Typed Object, like the other date fields, so it can hold DBNull.Value when the stored date
    ''' is null.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarAcno As Double
    Private mvarDailyAuto As Integer
    Private mvarChequeDate As Object
    Private mvarChequeNo As Integer
    Private mvarBankCode As Integer
    Private mvarClgBranchCode As Integer
    Private mvarReason1 As Short
    Private mvarReason2 As Short
    Private mvarReason3 As Short
    Private mvarReason4 As Short
    Private mvarReason5 As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAmount As Decimal
    Private mvarReturnPattern As String
    Private mvarReturnSubPattern As String
    Private mvarReturnCharges As Decimal
    ''' <summary>
    ''' Neither FillProperties nor FillRs maps this field, so it changes only through its property
    ''' and never reaches the table.
    ''' </summary>
    Private mvarSysCalReturnCharges As Decimal
    Private mvarClgDate As Object
    Private mvarStatus As Short
    Private mvarAuthorised As Short

    ''' <summary>
    ''' Not filled from the row and not written back by FillRs, so these keep whatever a caller puts
    ''' in them.
    ''' </summary>
    Public ClgBankName As String
    Public ClgBranchName As String

    ''' <summary>
    ''' FillProperties writes the currency fields and mvarECS directly rather than through their
    ''' properties.
    ''' </summary>
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private mvarClearBalance As Decimal
    Private mvarECS As Byte

    ''' <summary>
    ''' Table from the last GetRecord, shared by FillProperties, FillRs, InsertUpdateRecord and
    ''' Dispose. Only row 0 is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into. The insert path of InsertUpdateRecord also sets it to the newly
    ''' added row.
    ''' </summary>
    Private dr As DataRow


    ''' <summary>
    ''' Returns False when the lookup finds no row. In that case the properties keep their old
    ''' values, but rsMain is still replaced by the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, ByVal vrTrnDate As Object, ByVal lgBranchCode As Integer) As Boolean
        Const cSubName As String = "GetRecord"
        Dim obj As dInwardReturn

        Try

            obj = New dInwardReturn
            obj = New Solroza.Banking.CBS.CBSData.dInwardReturn
            rsMain = obj.GetRecord(lgAuto, vrTrnDate, lgBranchCode, Nothing)

            ' Stops here so FillProperties never runs on an empty table, where Rows(0) would
            ' throw.
            If rsMain.Rows.Count = 0 Then
                GetRecord = False
                Exit Function
            End If
            Call FillProperties()

            GetRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, cSubName, g_modName)

        End Try
    End Function

    ''' <summary>
    ''' In update mode this needs rsMain to hold a row from an earlier GetRecord, because the row is
    ''' reused as it stands. In insert mode a fresh table is fetched and a new row added.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cSubName As String = "InsertUpdateRecord"
        Dim obj As dInwardReturn
        Dim blnReturn As Boolean

        Try
            obj = New dInwardReturn
            ' Or evaluates both operands, which is harmless here because neither has side effects.
            ' A missing table is handled like an insert.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Fetches with Auto 0 for the current TrnDate and BranchCode so rsMain gets a
                ' table with this record's columns, to which the new row is added.
                Call GetRecord(0, TrnDate, BranchCode)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' Copies the property values into row 0 before the save. Auto is never written, so
            ' whatever the row holds for it is kept.
            Call FillRs()
            blnReturn = obj.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so any value the data layer puts
            ' into the row, such as a new Auto, appears in them.
            Call FillProperties()
            InsertUpdateRecord = blnReturn

        Catch ex As Exception
            Throw LANVOVEXError(ex, cSubName, g_modName)

        Finally
            obj = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data layer. The table is returned to the caller and not kept in rsMain.
    ''' </summary>
    Public Function GetListToMergeInToOwdClg(ByVal vrClgDate As Object, ByVal lgBranchCode As Integer) As DataTable
        Const cSubName As String = "GetListToMergeIntoOwdClg"

        Dim obj As dInwardReturn
        Dim rsTemp As DataTable

        Try
            obj = New dInwardReturn
            rsTemp = obj.GetListToMergeInToOwdClg(vrClgDate, lgBranchCode)
            GetListToMergeInToOwdClg = rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, cSubName, g_modName)

        Finally
            obj = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's count for this cheque number and account as a Short.
    ''' </summary>
    Public Function NoofTimesChequeReturned(ByVal lgChqNo As Integer, ByVal dblAcNo As Double) As Short
        Const cSubName As String = "NoofTimesChequeReturned"

        Dim obj As dInwardReturn

        Try
            obj = New dInwardReturn
            NoofTimesChequeReturned = obj.NoofTimesChequeReturned(lgChqNo, dblAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, cSubName, g_modName)

        Finally
            obj = Nothing

        End Try
    End Function


    ''' <summary>
    ''' Pass-through query. The service-branch flag defaults to False when the caller omits it.
    ''' </summary>
    Public Function GetListForView(ByVal pInwardOrOutward As Integer, ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pFromTrnDate As Object, ByVal pToTrnDate As Object, Optional ByVal blnIsClearintThroughServiceBranch As Boolean = False) As DataTable
        Try
            Dim objData As New dInwardReturn()
            Return objData.GetListForView(pInwardOrOutward, pBranchCode, pAcNo, pFromTrnDate, pToTrnDate, blnIsClearintThroughServiceBranch)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForView", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Pass-through lookup of one record for display. It does not load the properties or change
    ''' rsMain.
    ''' </summary>
    Public Function GetRecordForDisplay(ByVal pInwardOrOutward As Integer, ByVal pBranchCode As Integer, ByVal pAuto As Long, ByVal pTrnDate As Object) As DataTable
        Try
            Dim objData As New dInwardReturn()
            Return objData.GetRecordForDisplay(pInwardOrOutward, pBranchCode, pAuto, pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDisplay", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Null columns map to 0 for numbers, "" for strings and DBNull.Value for the Object-typed
    ''' dates. FillRs maps the same defaults back to DBNull, so a null column survives a load and
    ''' save unchanged.
    ''' </summary>
    Private Sub FillProperties()

        Const cSubName As String = "FillProperties"
        Try

            ' Reads only row 0, so the table must hold at least one row. An empty table makes
            ' Rows(0) throw, and the error is rethrown through LANVOVEXError. Under Option Strict Off,
            ' IIf's Object result is converted to each property's type. A stored value outside
            ' that type's range, for example above 32767 for a Short reason, throws.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")) = True, 0, rsMain.Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")) = True, 0, rsMain.Rows(0)("BranchCode"))
            ' A null date keeps DBNull.Value rather than a default, so TrnDate can be handed back
            ' to the row or to GetRecord as it is.
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")) = True, DBNull.Value, rsMain.Rows(0)("TrnDate"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")) = True, 0, rsMain.Rows(0)("Acno"))
            DailyAuto = IIf(IsDBNull(rsMain.Rows(0)("DailyAuto")) = True, 0, rsMain.Rows(0)("DailyAuto"))
            ChequeDate = IIf(IsDBNull(rsMain.Rows(0)("ChequeDate")) = True, DBNull.Value, rsMain.Rows(0)("ChequeDate"))
            ChequeNo = IIf(IsDBNull(rsMain.Rows(0)("ChequeNo")) = True, 0, rsMain.Rows(0)("ChequeNo"))
            BankCode = IIf(IsDBNull(rsMain.Rows(0)("BankCode")) = True, 0, rsMain.Rows(0)("BankCode"))
            ' Copied without a null check, which works because ClgDate is an Object and can hold
            ' DBNull.Value as it is.
            ClgDate = rsMain.Rows(0)("ClearingDate")
            ClgBranchCode = IIf(IsDBNull(rsMain.Rows(0)("ClgBranchCode")) = True, 0, rsMain.Rows(0)("ClgBranchCode"))
            Reason1 = IIf(IsDBNull(rsMain.Rows(0)("Reason1")) = True, 0, rsMain.Rows(0)("Reason1"))
            Reason2 = IIf(IsDBNull(rsMain.Rows(0)("Reason2")) = True, 0, rsMain.Rows(0)("Reason2"))
            Reason3 = IIf(IsDBNull(rsMain.Rows(0)("Reason3")) = True, 0, rsMain.Rows(0)("Reason3"))
            Reason4 = IIf(IsDBNull(rsMain.Rows(0)("Reason4")) = True, 0, rsMain.Rows(0)("Reason4"))
            Reason5 = IIf(IsDBNull(rsMain.Rows(0)("Reason5")) = True, 0, rsMain.Rows(0)("Reason5"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")) = True, 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")) = True, 0, rsMain.Rows(0)("Supervisor"))
            Amount = IIf(IsDBNull(rsMain.Rows(0)("Amount")) = True, 0, rsMain.Rows(0)("Amount"))
            ReturnPattern = IIf(IsDBNull(rsMain.Rows(0)("ReturnPattern")) = True, "", rsMain.Rows(0)("ReturnPattern"))
            ReturnSubPattern = IIf(IsDBNull(rsMain.Rows(0)("ReturnSubPattern")) = True, "", rsMain.Rows(0)("ReturnSubPattern"))
            ReturnCharges = IIf(IsDBNull(rsMain.Rows(0)("ReturnCharges")) = True, 0, rsMain.Rows(0)("ReturnCharges"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")) = True, 0, rsMain.Rows(0)("Status"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")) = True, 0, rsMain.Rows(0)("Authorised"))

            ' The currency columns and ECS are written into the fields directly, and the same null
            ' defaults apply.
            mvarCurrencyCode = IIf(IsDBNull(rsMain.Rows(0)("CurrencyCode")) = True, "", rsMain.Rows(0)("CurrencyCode"))
            mvarCurrencyRate = IIf(IsDBNull(rsMain.Rows(0)("CurrencyRate")) = True, 0, rsMain.Rows(0)("CurrencyRate"))
            mvarCurrencyAmount = IIf(IsDBNull(rsMain.Rows(0)("CurrencyAmount")) = True, 0, rsMain.Rows(0)("CurrencyAmount"))
            ' ECS is a Byte, so a stored value below 0 or above 255 makes the conversion throw.
            mvarECS = IIf(IsDBNull(rsMain.Rows(0)("ECS")) = True, 0, rsMain.Rows(0)("ECS"))

            ClearBalance = IIf(IsDBNull(rsMain.Rows(0)("ClearBalance")) = True, 0, rsMain.Rows(0)("ClearBalance"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, cSubName, g_modName)

        End Try
    End Sub

    ''' <summary>
    ''' Writes every mapped property into row 0 except Auto. Zero and "" become DBNull.Value, so,
    ''' for example, ChequeNo 0 is stored as null and FillProperties reads it back as 0.
    ''' </summary>
    Private Sub FillRs()

        Const cSubName As String = "FillRs"

        Try

            ' Row 0 is the row just added when the insert path started from an empty table.
            ' Otherwise it is the row GetRecord loaded.
            dr = rsMain.Rows(0)

            ' IIf evaluates both branches before choosing, which does no harm here because each
            ' branch is a plain value.
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' Dates are written as they are, so a DBNull.Value loaded by FillProperties goes back
            ' unchanged.
            dr("TrnDate") = TrnDate
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
            dr("ChequeDate") = ChequeDate
            dr("ChequeNo") = IIf(ChequeNo = 0, DBNull.Value, ChequeNo)
            dr("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
            ' A DBNull.Value in ClgDate is not Nothing, so it reaches the row unchanged. Only an
            ' unset ClgDate is turned into DBNull.Value.
            dr("ClearingDate") = IIf(IsNothing(ClgDate) = True, DBNull.Value, ClgDate)
            dr("ClgBranchCode") = IIf(ClgBranchCode = 0, DBNull.Value, ClgBranchCode)
            dr("Reason1") = IIf(Reason1 = 0, DBNull.Value, Reason1)
            dr("Reason2") = IIf(Reason2 = 0, DBNull.Value, Reason2)
            dr("Reason3") = IIf(Reason3 = 0, DBNull.Value, Reason3)
            dr("Reason4") = IIf(Reason4 = 0, DBNull.Value, Reason4)
            dr("Reason5") = IIf(Reason5 = 0, DBNull.Value, Reason5)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ' Amount, the charges, Status, Authorised, the currency values, ECS and ClearBalance
            ' are written even when zero, so those columns get 0 rather than null.
            dr("Amount") = Amount
            dr("ReturnPattern") = IIf(ReturnPattern = "", DBNull.Value, ReturnPattern)
            dr("ReturnSubPattern") = IIf(ReturnSubPattern = "", DBNull.Value, ReturnSubPattern)
            dr("ReturnCharges") = ReturnCharges
            dr("Status") = Status
            dr("Authorised") = Authorised

            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
            dr("ECS") = mvarECS
            dr("ClearBalance") = ClearBalance

        Catch ex As Exception
            Throw LANVOVEXError(ex, cSubName, g_modName)

        End Try
    End Sub


#Region " Dispose Logic "

    ''' <summary>
    ''' The public entry point runs the cleanup once and tells the garbage collector not to finalize
    ''' this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            ' Set before the cleanup, so a repeated call does nothing even if the cleanup below
            ' throws.
            disposed = True
            If Not rsMain Is Nothing Then
                ' Removes any rows before the table itself is disposed.
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            ' Drops both references, so a later InsertUpdateRecord sees rsMain as Nothing and
            ' takes the insert path.
            rsMain = Nothing
            dr = Nothing
        End If
    End Sub

#End Region


#Region " Properties "

    ''' <summary>
    ''' Read back from the row by FillProperties but never written by FillRs, so setting it has no
    ''' effect on what is saved.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    ''' <summary>
    ''' Used as the date key when InsertUpdateRecord fetches a table for an insert, so it should be
    ''' set before that call.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 is saved as a null account number.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property

    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNo = Value
        End Set
    End Property

    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    Public Property ClgBranchCode() As Integer
        Get
            ClgBranchCode = mvarClgBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarClgBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Each reason is saved as null when 0. The five reasons are handled independently, with no
    ''' ordering between them.
    ''' </summary>
    Public Property Reason1() As Short
        Get
            Reason1 = mvarReason1
        End Get
        Set(ByVal Value As Short)
            mvarReason1 = Value
        End Set
    End Property

    Public Property Reason2() As Short
        Get
            Reason2 = mvarReason2
        End Get
        Set(ByVal Value As Short)
            mvarReason2 = Value
        End Set
    End Property

    Public Property Reason3() As Short
        Get
            Reason3 = mvarReason3
        End Get
        Set(ByVal Value As Short)
            mvarReason3 = Value
        End Set
    End Property

    Public Property Reason4() As Short
        Get
            Reason4 = mvarReason4
        End Get
        Set(ByVal Value As Short)
            mvarReason4 = Value
        End Set
    End Property

    Public Property Reason5() As Short
        Get
            Reason5 = mvarReason5
        End Get
        Set(ByVal Value As Short)
            mvarReason5 = Value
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

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties assigns this from the ClearingDate column, and FillRs writes it back to that
    ''' same column.
    ''' </summary>
    Public Property ClgDate() As Object
        Get
            ClgDate = mvarClgDate
        End Get
        Set(ByVal Value As Object)
            mvarClgDate = Value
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
    ''' <summary>
    ''' Saved as 0 when 0 rather than as null, unlike the code fields above.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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

    ''' <summary>
    ''' An empty string is saved as null, and a null column loads back as "".
    ''' </summary>
    Public Property ReturnPattern() As String
        Get
            ReturnPattern = mvarReturnPattern
        End Get
        Set(ByVal Value As String)
            mvarReturnPattern = Value
        End Set
    End Property

    Public Property ReturnSubPattern() As String
        Get
            ReturnSubPattern = mvarReturnSubPattern
        End Get
        Set(ByVal Value As String)
            mvarReturnSubPattern = Value
        End Set
    End Property

    Public Property ReturnCharges() As Decimal
        Get
            ReturnCharges = mvarReturnCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarReturnCharges = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no column mapping, so its value is never loaded from or saved to the record.
    ''' </summary>
    Public Property SysCalReturnCharges() As Decimal
        Get
            SysCalReturnCharges = mvarSysCalReturnCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarSysCalReturnCharges = Value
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

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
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

    ''' <summary>
    ''' Byte-typed, so a caller can only assign values from 0 to 255.
    ''' </summary>
    Public Property ECS() As Byte
        Get
            ECS = mvarECS
        End Get
        Set(ByVal Value As Byte)
            mvarECS = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from and saved to the ClearBalance column, and saved as 0 rather than null when zero.
    ''' </summary>
    Public Property ClearBalance() As Decimal
        Get
            ClearBalance = mvarClearBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarClearBalance = Value
        End Set
    End Property


#End Region

End Class
