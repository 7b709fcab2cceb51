' Reads one transaction row through dTrnIncomeLekage, keyed by branch, transaction date and daily
' auto number, and exposes its columns as properties. It can then write those properties back and
' save the row through the same data class. GetRecord keeps the fetched DataTable in rsMain and
' copies row 0 into the properties. InsertUpdateRecord either reuses that table for an update or
' fetches a table with placeholder keys and appends a new row for an insert. FillProperties and
' FillRs translate between database NULLs and property defaults in opposite directions, so most
' zero or empty values round-trip as NULL.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bTrnIncomeLekage
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError along with each method name, so a wrapped error records
    ''' where it was raised.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnIncomeLekage"
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Typed Object rather than Date so it can hold DBNull.Value when the column is NULL, and
    ''' FillRs writes it back unchanged, so a NULL date stays NULL.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarDailyAuto As Integer
    ''' <summary>
    ''' Account numbers are held as Double, and FillRs stores 0 as NULL, so a NULL account read in
    ''' as 0 is saved as NULL again.
    ''' </summary>
    Private mvarDrAcNo As Double
    Private mvarPLAcNo As Double
    Private mvarCrDr As Short
    Private mvarParticulars As String
    Private mvarCommPatternNo As String
    Private mvarCommSubPatternNo As String
    Private mvarCommChargesNo As Short
    Private mvarOrgCommCharges As Decimal
    Private mvarModifiedCommCharges As Decimal
    Private mvarExchPatternNo As String
    Private mvarExchSubPatternNo As String
    Private mvarExchChargesNo As Short
    Private mvarOrgExchCharges As Decimal
    Private mvarModifiedExchCharges As Decimal
    Private mvarPostPatternNo As String
    Private mvarPostSubPatternNo As String
    Private mvarPostChargesNo As Short
    Private mvarOrgPostCharges As Decimal
    Private mvarModifiedPostCharges As Decimal
    ''' <summary>
    ''' Unlike most numeric fields, this flag is written back as it is by FillRs, so 0 is saved as 0
    ''' and not as NULL.
    ''' </summary>
    Private mvarIsIncomeLekage As Short
    Private mvarErrorStr As String
    Private mvarTrnAmount As Decimal

    ''' <summary>
    ''' Table returned by the last dTrnIncomeLekage.GetRecord call. FillProperties reads its row 0,
    ''' FillRs writes row 0, and InsertUpdateRecord passes the whole table back for saving. It stays
    ''' Nothing until the first GetRecord, and while it is Nothing InsertUpdateRecord takes its
    ''' insert path.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being written. InsertUpdateRecord points it at a newly added row, and FillRs then resets
    ''' it to row 0 before writing.
    ''' </summary>
    Private dr As DataRow

    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal value As String)
            mvarErrorStr = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property

    Public Property isIncomeLekage() As Short
        Get
            isIncomeLekage = mvarIsIncomeLekage
        End Get
        Set(ByVal value As Short)
            mvarIsIncomeLekage = value
        End Set
    End Property

    Public Property DrAcNo() As Double
        Get
            DrAcNo = mvarDrAcNo
        End Get
        Set(ByVal value As Double)
            mvarDrAcNo = value
        End Set
    End Property

    Public Property PLAcNo() As Double
        Get
            PLAcNo = mvarPLAcNo
        End Get
        Set(ByVal value As Double)
            mvarPLAcNo = value
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal value As Short)
            mvarCrDr = value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
        End Set
    End Property

    Public Property CommPatternNo() As String
        Get
            CommPatternNo = mvarCommPatternNo
        End Get
        Set(ByVal value As String)
            mvarCommPatternNo = value
        End Set
    End Property

    Public Property CommSubPatternNo() As String
        Get
            CommSubPatternNo = mvarCommSubPatternNo
        End Get
        Set(ByVal value As String)
            mvarCommSubPatternNo = value
        End Set
    End Property

    Public Property CommChargesNo() As Short
        Get
            CommChargesNo = mvarCommChargesNo
        End Get
        Set(ByVal value As Short)
            mvarCommChargesNo = value
        End Set
    End Property

    Public Property OrgCommCharges() As Decimal
        Get
            OrgCommCharges = mvarOrgCommCharges
        End Get
        Set(ByVal value As Decimal)
            mvarOrgCommCharges = value
        End Set
    End Property

    Public Property ModifiedCommCharges() As Decimal
        Get
            ModifiedCommCharges = mvarModifiedCommCharges
        End Get
        Set(ByVal value As Decimal)
            mvarModifiedCommCharges = value
        End Set
    End Property

    Public Property ExchPatternNo() As String
        Get
            ExchPatternNo = mvarExchPatternNo
        End Get
        Set(ByVal value As String)
            mvarExchPatternNo = value
        End Set
    End Property

    Public Property ExchSubPatternNo() As String
        Get
            ExchSubPatternNo = mvarExchSubPatternNo
        End Get
        Set(ByVal value As String)
            mvarExchSubPatternNo = value
        End Set
    End Property

    Public Property ExchChargesNo() As Short
        Get
            ExchChargesNo = mvarExchChargesNo
        End Get
        Set(ByVal value As Short)
            mvarExchChargesNo = value
        End Set
    End Property

    Public Property OrgExchCharges() As Decimal
        Get
            OrgExchCharges = mvarOrgExchCharges
        End Get
        Set(ByVal value As Decimal)
            mvarOrgExchCharges = value
        End Set
    End Property

    Public Property ModifiedExchCharges() As Decimal
        Get
            ModifiedExchCharges = mvarModifiedExchCharges
        End Get
        Set(ByVal value As Decimal)
            mvarModifiedExchCharges = value
        End Set
    End Property

    Public Property PostPatternNo() As String
        Get
            PostPatternNo = mvarPostPatternNo
        End Get
        Set(ByVal value As String)
            mvarPostPatternNo = value
        End Set
    End Property

    Public Property PostSubPatternNo() As String
        Get
            PostSubPatternNo = mvarPostSubPatternNo
        End Get
        Set(ByVal value As String)
            mvarPostSubPatternNo = value
        End Set
    End Property

    Public Property PostChargesNo() As Short
        Get
            PostChargesNo = mvarPostChargesNo
        End Get
        Set(ByVal value As Short)
            mvarPostChargesNo = value
        End Set
    End Property

    Public Property OrgPostCharges() As Decimal
        Get
            OrgPostCharges = mvarOrgPostCharges
        End Get
        Set(ByVal value As Decimal)
            mvarOrgPostCharges = value
        End Set
    End Property

    Public Property ModifiedPostCharges() As Decimal
        Get
            ModifiedPostCharges = mvarModifiedPostCharges
        End Get
        Set(ByVal value As Decimal)
            mvarModifiedPostCharges = value
        End Set
    End Property

    Public Property TrnAmount() As Decimal
        Get
            TrnAmount = mvarTrnAmount
        End Get
        Set(ByVal value As Decimal)
            mvarTrnAmount = value
        End Set
    End Property
    ''' <summary>
    ''' Copies the first row of rsMain into the properties. A NULL number becomes 0 and a NULL
    ''' string becomes "". TrnDate is the exception: it stays DBNull, which is why it is typed
    ''' Object. Values are narrowed implicitly, so a column value that cannot convert to the
    ''' property type throws, and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), DBNull.Value, rsMain.Rows(0)("TrnDate"))
            DailyAuto = IIf(IsDBNull(rsMain.Rows(0)("DailyAuto")), 0, rsMain.Rows(0)("DailyAuto"))
            DrAcNo = IIf(IsDBNull(rsMain.Rows(0)("DrAcNo")), 0, rsMain.Rows(0)("DrAcNo"))
            PLAcNo = IIf(IsDBNull(rsMain.Rows(0)("PLAcNo")), 0, rsMain.Rows(0)("PLAcNo"))
            CrDr = IIf(IsDBNull(rsMain.Rows(0)("CrDr")), 0, rsMain.Rows(0)("CrDr"))
            Particulars = IIf(IsDBNull(rsMain.Rows(0)("Particulars")), "", rsMain.Rows(0)("Particulars"))
            CommPatternNo = IIf(IsDBNull(rsMain.Rows(0)("CommPatternNo")), "", rsMain.Rows(0)("CommPatternNo"))
            CommSubPatternNo = IIf(IsDBNull(rsMain.Rows(0)("CommSubPatternNo")), "", rsMain.Rows(0)("CommSubPatternNo"))
            CommChargesNo = IIf(IsDBNull(rsMain.Rows(0)("CommChargesNo")), 0, rsMain.Rows(0)("CommChargesNo"))
            OrgCommCharges = IIf(IsDBNull(rsMain.Rows(0)("OrgCommCharges")), 0, rsMain.Rows(0)("OrgCommCharges"))
            ModifiedCommCharges = IIf(IsDBNull(rsMain.Rows(0)("ModifiedCommCharges")), 0, rsMain.Rows(0)("ModifiedCommCharges"))
            ExchPatternNo = IIf(IsDBNull(rsMain.Rows(0)("ExchPatternNo")), "", rsMain.Rows(0)("ExchPatternNo"))
            ExchSubPatternNo = IIf(IsDBNull(rsMain.Rows(0)("ExchSubPatternNo")), "", rsMain.Rows(0)("ExchSubPatternNo"))
            ExchChargesNo = IIf(IsDBNull(rsMain.Rows(0)("ExchChargesNo")), 0, rsMain.Rows(0)("ExchChargesNo"))
            OrgExchCharges = IIf(IsDBNull(rsMain.Rows(0)("OrgExchCharges")), 0, rsMain.Rows(0)("OrgExchCharges"))
            ModifiedExchCharges = IIf(IsDBNull(rsMain.Rows(0)("ModifiedExchCharges")), 0, rsMain.Rows(0)("ModifiedExchCharges"))
            PostPatternNo = IIf(IsDBNull(rsMain.Rows(0)("PostPatternNo")), "", rsMain.Rows(0)("PostPatternNo"))
            PostSubPatternNo = IIf(IsDBNull(rsMain.Rows(0)("PostSubPatternNo")), "", rsMain.Rows(0)("PostSubPatternNo"))
            PostChargesNo = IIf(IsDBNull(rsMain.Rows(0)("PostChargesNo")), 0, rsMain.Rows(0)("PostChargesNo"))
            OrgPostCharges = IIf(IsDBNull(rsMain.Rows(0)("OrgPostCharges")), 0, rsMain.Rows(0)("OrgPostCharges"))
            ModifiedPostCharges = IIf(IsDBNull(rsMain.Rows(0)("ModifiedPostCharges")), 0, rsMain.Rows(0)("ModifiedPostCharges"))
            isIncomeLekage = IIf(IsDBNull(rsMain.Rows(0)("isInComeLekage")), 0, rsMain.Rows(0)("isInComeLekage"))
            TrnAmount = IIf(IsDBNull(rsMain.Rows(0)("TrnAmount")), 0, rsMain.Rows(0)("TrnAmount"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: copies the properties into row 0 of rsMain and turns 0 and ""
    ''' back into DBNull for most columns. For example, a DrAcNo that was NULL is loaded as 0 and is
    ''' saved as NULL again. The three charge-number columns, isInComeLekage and TrnAmount are
    ''' written as their values, so 0 is stored as 0. rsMain must already hold a row, or the Rows(0)
    ''' access throws and is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' A new row goes to the end of the table, so on the insert path the row written here
            ' is the one InsertUpdateRecord just added only when the placeholder fetch returned no
            ' rows.
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' No conversion here: TrnDate may hold a date or DBNull.Value, and either one is
            ' stored directly.
            dr("TrnDate") = TrnDate
            dr("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
            dr("DrAcNo") = IIf(DrAcNo = 0, DBNull.Value, DrAcNo)
            dr("PLAcNo") = IIf(PLAcNo = 0, DBNull.Value, PLAcNo)
            dr("CrDr") = IIf(CrDr = 0, DBNull.Value, CrDr)
            dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            dr("CommPatternNo") = IIf(CommPatternNo = "", DBNull.Value, CommPatternNo)
            dr("CommSubPatternNo") = IIf(CommSubPatternNo = "", DBNull.Value, CommSubPatternNo)
            ' Written without the zero-to-NULL rule, so a charge number of 0 is stored as 0;
            ' ExchChargesNo and PostChargesNo below are handled the same way.
            dr("CommChargesNo") = CommChargesNo
            dr("OrgCommCharges") = IIf(OrgCommCharges = 0, DBNull.Value, OrgCommCharges)
            dr("ModifiedCommCharges") = IIf(ModifiedCommCharges = 0, DBNull.Value, ModifiedCommCharges)
            dr("ExchPatternNo") = IIf(ExchPatternNo = "", DBNull.Value, ExchPatternNo)
            dr("ExchSubPatternNo") = IIf(ExchSubPatternNo = "", DBNull.Value, ExchSubPatternNo)
            dr("ExchChargesNo") = ExchChargesNo
            dr("OrgExchCharges") = IIf(OrgExchCharges = 0, DBNull.Value, OrgExchCharges)
            dr("ModifiedExchCharges") = IIf(ModifiedExchCharges = 0, DBNull.Value, ModifiedExchCharges)
            dr("PostPatternNo") = IIf(PostPatternNo = "", DBNull.Value, PostPatternNo)
            dr("PostSubPatternNo") = IIf(PostSubPatternNo = "", DBNull.Value, PostSubPatternNo)
            dr("PostChargesNo") = PostChargesNo
            dr("OrgPostCharges") = IIf(OrgPostCharges = 0, DBNull.Value, OrgPostCharges)
            dr("ModifiedPostCharges") = IIf(ModifiedPostCharges = 0, DBNull.Value, ModifiedPostCharges)
            dr("isInComeLekage") = isIncomeLekage
            ' An amount of 0 is saved as 0 rather than NULL, unlike the Org and Modified charge
            ' amounts above.
            dr("TrnAmount") = TrnAmount

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub
    ''' <summary>
    ''' Fetches the record for the given branch, date and auto number into rsMain. When at least one
    ''' row comes back, it copies row 0 into the properties and returns True. With no rows it
    ''' returns False and leaves every property at its previous value, while rsMain still holds the
    ''' empty table.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TDate As Date, ByVal AutoID As Integer) As Boolean
        Dim rsTrnIncomeLekage As dTrnIncomeLekage
        Try
            rsTrnIncomeLekage = New dTrnIncomeLekage
            ' rsMain is replaced on every call, even when nothing matches, so any row loaded by an
            ' earlier call is discarded.
            rsMain = rsTrnIncomeLekage.GetRecord(BranchID, TDate, AutoID, "")
            ' Rows.Count converts to Boolean and any count above zero is True: 1 row fills the
            ' properties, and 0 rows skips them and leaves the default False result.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Drops the local data-class reference whether the fetch succeeded or threw.
            rsTrnIncomeLekage = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties through dTrnIncomeLekage and returns its result. For an update it
    ''' writes into the table loaded by an earlier GetRecord, so that call must come first. With
    ''' Insert, or when nothing has been loaded yet, it builds a new row instead. UpdateMode is
    ''' passed ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim rsTrnIncomeLekage As dTrnIncomeLekage
        Try
            rsTrnIncomeLekage = New dTrnIncomeLekage
            ' Or evaluates both sides. Either a missing table or Insert mode takes the insert
            ' path, so an Update request made before any GetRecord also adds a new row.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Placeholder keys (branch 0, auto number 0 and a date string converted to Date)
                ' load a table with the record's columns into rsMain, so a row can be built from
                ' its schema.
                GetRecord(0, "01-01-2000", 0)
                ' NewRow takes the table's columns, and Rows.Add appends the row with the Added
                ' row state so FillRs can fill it before the save.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' Copies every property into row 0 just before saving, so the stored values are the
            ' properties as they stand at this call, including changes made after GetRecord.
            FillRs()
            ' The whole table goes to the data class, and its Boolean result is returned
            ' unchanged.
            InsertUpdateRecord = rsTrnIncomeLekage.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ' The local data-class reference is released on success and on failure alike.
            rsTrnIncomeLekage = Nothing
        End Try
    End Function
End Class
