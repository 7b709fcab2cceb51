' Loads, edits and saves one transfer row through the data-layer class dWesternUnionTrn, keeping
' the row in the shared DataTable rsMain between calls. GetRecord and GetRecordByDailyAutoNo fill
' rsMain and copy its first row into the properties. Callers then change properties, and
' InsertUpdateRecord copies them back into that row before handing the table to the data layer.
' Pass and Reject chain these steps: look up by daily number, set the authorisation fields and
' save. They report a missing record or a failed save through strError instead of throwing.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Business object for one transfer row. GetRecord or GetRecordByDailyAutoNo loads the row into the
''' properties, and InsertUpdateRecord writes them back, adding a new numbered row when needed.
''' Every failure is rethrown wrapped by LANVOVEXError with the method and module names.
''' </summary>
Public Class bWesternUnionTrn
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bWesternUnionTrn"

    ''' <summary>
    ''' Table last returned by the data layer; FillProperties reads it and FillRs writes it, always
    ''' at Rows(0), so a lookup must run before a save that edits an existing row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord points it at a freshly added row before
    ''' FillRs reassigns it to Rows(0).
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Set only by Pass and Reject when they return False, with a trailing "|" on each message.
    ''' </summary>
    Public strError As String

    Private mvarAuto As Integer
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value when the stored date is null.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarCrDr As Integer
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarRefCashierAuto As Integer
    Private mvarRefDailyAuto As Integer

    Private mvarIWNO As String
    Private mvarOWNO As String
    Private mvarMCTNNO As String
    Private mvarRemmiterName As String
    Private mvarBenfName As String

    Private mvarOpr As Integer
    ''' <summary>
    ''' Backs the Spr property.
    ''' </summary>
    Private mvarSup As Integer
    Private mvarAuthorised As Integer
    Private mvarStatus As Integer
    Private mvarVoucherBrCode As Integer
    Private mvarIDDocType As String
    Private mvarIDRefNo As String
    ''' <summary>
    ''' Held as Object and copied to and from the row unchanged, so it may carry DBNull.Value.
    ''' </summary>
    Private mvarIDProof As Object
    Private mvarBenfCode As Integer

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Val As Integer)
            mvarAuto = Val
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Val As Object)
            mvarTrnDate = Val
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Val As Integer)
            mvarBranchCode = Val
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Val As Double)
            mvarAcNo = Val
        End Set
    End Property

    Public Property CrDr() As Integer
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Val As Integer)
            mvarCrDr = Val
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Val As Decimal)
            mvarAmount = Val
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Val As String)
            mvarParticulars = Val
        End Set
    End Property

    Public Property RefDailyAuto() As Integer
        Get
            RefDailyAuto = mvarRefDailyAuto
        End Get
        Set(ByVal Val As Integer)
            mvarRefDailyAuto = Val
        End Set
    End Property

    Public Property RefCashierAuto() As Integer
        Get
            RefCashierAuto = mvarRefCashierAuto
        End Get
        Set(ByVal Val As Integer)
            mvarRefCashierAuto = Val
        End Set
    End Property

    Public Property IWNO() As String
        Get
            IWNO = mvarIWNO
        End Get
        Set(ByVal Val As String)
            mvarIWNO = Val
        End Set
    End Property

    Public Property OWNO() As String
        Get
            OWNO = mvarOWNO
        End Get
        Set(ByVal Val As String)
            mvarOWNO = Val
        End Set
    End Property

    Public Property MCTNNO() As String
        Get
            MCTNNO = mvarMCTNNO
        End Get
        Set(ByVal Val As String)
            mvarMCTNNO = Val
        End Set
    End Property

    Public Property RemmiterName() As String
        Get
            RemmiterName = mvarRemmiterName
        End Get
        Set(ByVal Val As String)
            mvarRemmiterName = Val
        End Set
    End Property

    Public Property BenfName() As String
        Get
            BenfName = mvarBenfName
        End Get
        Set(ByVal Val As String)
            mvarBenfName = Val
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Val As Integer)
            mvarOpr = Val
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarSup; the matching column is "Spr".
    ''' </summary>
    Public Property Spr() As Integer
        Get
            Spr = mvarSup
        End Get
        Set(ByVal Val As Integer)
            mvarSup = Val
        End Set
    End Property

    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Val As Integer)
            mvarAuthorised = Val
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Val As Integer)
            mvarStatus = Val
        End Set
    End Property

    Public Property VoucherBrCode() As Integer
        Get
            VoucherBrCode = mvarVoucherBrCode
        End Get
        Set(ByVal Val As Integer)
            mvarVoucherBrCode = Val
        End Set
    End Property

    Public Property IDDocType() As String
        Get
            IDDocType = mvarIDDocType
        End Get
        Set(ByVal Val As String)
            mvarIDDocType = Val
        End Set
    End Property

    Public Property IDRefNo() As String
        Get
            IDRefNo = mvarIDRefNo
        End Get
        Set(ByVal Val As String)
            mvarIDRefNo = Val
        End Set
    End Property

    Public Property IDProof() As Object
        Get
            IDProof = mvarIDProof
        End Get
        Set(ByVal Val As Object)
            mvarIDProof = Val
        End Set
    End Property

    Public Property BenfCode() As Integer
        Get
            BenfCode = mvarBenfCode
        End Get
        Set(ByVal Val As Integer)
            mvarBenfCode = Val
        End Set
    End Property
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties, so rsMain must hold at least one row. Null
    ''' text columns become "" and null numeric columns become 0. For example, a row with Amount
    ''' null and Particulars null yields Amount = 0 and Particulars = "". IIf evaluates both arms,
    ''' so each column is read even when it is null.
    ''' </summary>
    Private Sub FillProperties()
        Const ProcName As String = "FillProperties"
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), DBNull.Value, .Rows(0).Item("Auto"))
                ' Unlike the other columns, a null date is kept as DBNull.Value rather than
                ' replaced with a default.
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                RefDailyAuto = IIf(IsDBNull(.Rows(0).Item("RefDailyAuto")), 0, .Rows(0).Item("RefDailyAuto"))
                RefCashierAuto = IIf(IsDBNull(.Rows(0).Item("RefCashierAuto")), 0, .Rows(0).Item("RefCashierAuto"))

                IWNO = IIf(IsDBNull(.Rows(0).Item("IWNO")), "", .Rows(0).Item("IWNO"))
                OWNO = IIf(IsDBNull(.Rows(0).Item("OWNO")), "", .Rows(0).Item("OWNO"))
                MCTNNO = IIf(IsDBNull(.Rows(0).Item("MCTNNO")), "", .Rows(0).Item("MCTNNO"))
                RemmiterName = IIf(IsDBNull(.Rows(0).Item("RemmiterName")), "", .Rows(0).Item("RemmiterName"))
                BenfName = IIf(IsDBNull(.Rows(0).Item("BenfName")), "", .Rows(0).Item("BenfName"))

                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                VoucherBrCode = IIf(IsDBNull(.Rows(0).Item("VoucherBrCode")), 0, .Rows(0).Item("VoucherBrCode"))

                IDDocType = IIf(IsDBNull(.Rows(0).Item("IDDocType")), "", .Rows(0).Item("IDDocType"))
                IDRefNo = IIf(IsDBNull(.Rows(0).Item("IDRefNo")), "", .Rows(0).Item("IDRefNo"))
                ' Copied without a null check, so a null column leaves DBNull.Value in the
                ' property.
                IDProof = .Rows(0).Item("IDProof")
                BenfCode = IIf(IsDBNull(.Rows(0).Item("BenfCode")), 0, .Rows(0).Item("BenfCode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into Rows(0) of rsMain; Auto is never written here, so the row
    ''' keeps the key it was loaded or created with. Empty strings go back as DBNull, and numbers
    ''' are stored as they are. After a round trip, a null Particulars therefore stays null, but a
    ''' null Amount becomes 0.
    ''' </summary>
    Private Sub FillRs()
        Const ProcName As String = "FillRs"

        Try
            With rsMain
                dr = rsMain.Rows(0)
                ' The date goes through GetDateForDB rather than being stored directly.
                dr.Item("TrnDate") = GetDateForDB(TrnDate)
                dr.Item("BranchCode") = BranchCode
                dr.Item("AcNo") = AcNo
                dr.Item("CrDr") = CrDr
                dr.Item("Amount") = Amount
                dr.Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                dr.Item("RefDailyAuto") = RefDailyAuto
                dr.Item("RefCashierAuto") = RefCashierAuto

                dr.Item("IWNO") = IIf(IWNO = "", DBNull.Value, IWNO)
                dr.Item("OWNO") = IIf(OWNO = "", DBNull.Value, OWNO)
                dr.Item("MCTNNO") = IIf(MCTNNO = "", DBNull.Value, MCTNNO)
                dr.Item("RemmiterName") = IIf(RemmiterName = "", DBNull.Value, RemmiterName)
                dr.Item("BenfName") = IIf(BenfName = "", DBNull.Value, BenfName)

                dr.Item("Opr") = Opr
                dr.Item("Spr") = Spr
                dr.Item("Authorised") = Authorised
                dr.Item("Status") = Status
                dr.Item("VoucherBrCode") = VoucherBrCode

                dr.Item("IDDocType") = IIf(IDDocType = "", DBNull.Value, IDDocType)
                dr.Item("IDRefNo") = IIf(IDRefNo = "", DBNull.Value, IDRefNo)
                dr.Item("IDProof") = IDProof
                dr.Item("BenfCode") = BenfCode
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the row keyed by pCode into rsMain and fills the properties only when a row came back.
    ''' rsMain is replaced even when the table is empty, and the properties then keep their old
    ''' values. The return value is True only when a row was found.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Const ProcName As String = "GetRecord"

        Dim obj As New dWesternUnionTrn
        Try
            rsMain = obj.GetRecord(pCode)

            ' A nonzero row count converts to True, so any returned row counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            obj = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Saves the properties through the data layer and returns its result. When no table is loaded
    ''' yet, or UpdateMode is Complete, a new row is added, numbered with GetAutoNo, and then
    ''' written. Otherwise the existing Rows(0) is overwritten. Because FillRs always writes
    ''' Rows(0), the added row receives the values only when the table held no rows before it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Const ProcName As String = "InsertUpdateRecord"
        Dim obj As New dWesternUnionTrn
        Dim Result As Boolean
        Try
            If rsMain Is Nothing Or (UpdateMode = Enums.EnumClass.DataUpdateEnum.Complete) Then
                ' Called with key 0 to obtain a table with the right columns. Its True/False
                ' result is ignored.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' The key comes from the data layer's numbering at save time, before the other
                ' columns are filled.
                dr.Item("Auto") = GetAutoNo()
            End If
            FillRs()

            ' The whole table is handed over, so any other rows left in rsMain go with it.
            Result = obj.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = Result

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            obj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Asks the data layer for the next key; InsertUpdateRecord uses it for every new row.
    ''' </summary>
    Public Function GetAutoNo() As Integer

        Const ProcName As String = "GetAutoNo"
        Dim obj As New dWesternUnionTrn

        Try
            GetAutoNo = obj.GetAutoNo()

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            obj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Two-step lookup: the data layer maps the daily number, optionally narrowed by date and
    ''' branch, to a row key, and GetRecord loads that key. An omitted pTrndate arrives as Date's
    ''' default value and is passed on unchanged. It returns True only when both steps succeed.
    ''' </summary>
    Public Function GetRecordByDailyAutoNo(ByVal DailyAutoNo As Integer, Optional ByVal pTrndate As Date = Nothing, Optional ByVal pBranchcode As Integer = 0) As Boolean
        Const ProcName As String = "GetRecordByDailyAutoNo"

        Dim Auto As Integer
        Dim obj As New dWesternUnionTrn

        Try
            Auto = obj.GetRecordByDailyAutoNo(DailyAutoNo, pTrndate, pBranchcode)
            ' A key of zero or less means no match, so GetRecord is not called and the result
            ' stays False.
            If Auto > 0 Then
                If GetRecord(Auto) Then
                    GetRecordByDailyAutoNo = True
                    Exit Function
                End If
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises the record found by daily number pCode with supervisor pSpr. It sets Authorised
    ''' to 1 and Status to 0, then saves with mode 2. A missing record and a failed save each set a
    ''' different strError and return False. Only exceptions leave through the error wrapper.
    ''' </summary>
    Public Function Pass(ByVal pCode As Integer, ByRef pSpr As Integer, Optional ByVal pTrnDate As Date = Nothing, Optional ByVal pBranchCode As Integer = 0) As Boolean
        Const ProcName As String = "Pass"

        Try
            If GetRecordByDailyAutoNo(pCode, pTrnDate, pBranchCode) Then
                Authorised = 1
                Status = 0
                Spr = pSpr
                ' Mode 2 is passed as given. If it is not Complete, the row just loaded by
                ' GetRecordByDailyAutoNo is the one overwritten.
                If Me.InsertUpdateRecord(2) Then
                    Pass = True
                    Exit Function
                Else
                    strError = "Error While Passing The Record|"
                    Exit Function
                End If

            Else
                strError = "Record Not Found|"
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as Pass, except Status becomes BusinessEnums.RecordStatus.Rejected, not 0.
    ''' Authorised is still set to 1, and the error texts come from the common message resource.
    ''' </summary>
    Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Integer, Optional ByVal pTrnDate As Date = Nothing, Optional ByVal pBranchCode As Integer = 0) As Boolean

        Const ProcName As String = "Reject"

        Try
            If GetRecordByDailyAutoNo(pCode, pTrnDate, pBranchCode) Then
                Authorised = 1
                Status = BusinessEnums.RecordStatus.Rejected
                Spr = pSpr
                If Me.InsertUpdateRecord(2) Then
                    Reject = True
                    Exit Function
                Else
                    ' Message Msg0027 covers a failed save, and Msg0028 below covers a record that
                    ' was not found. Both get the same "|" suffix that Pass uses.
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") + "|"
                    Exit Function
                End If

            Else
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") + "|"
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

End Class
