' Business object for one commission charge slab. It keeps the slab's columns in properties and
' moves them to and from row 0 of the shared table rsMain, while each data-access method creates
' its own dCommission for the call. Most lookups first turn a ChargesPatternIdEnum into a charge
' type code and a category id through GetChargesType_ID and pass both to the data layer. Most
' public methods replace rsMain, so a load (GetRecord, GetRecordByAuto, CheckDuplicateRecord)
' fills the properties through FillProperties, and a save writes them back through FillRs or, for
' a whole slab list, row by row. Each catch block rethrows through LANVOVEXError, tagged with the
' method name and gModuleName.
Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports CBEnums = Solroza.Banking.CBS.Enums.EnumClass
Public Class bCommission
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Module tag passed to LANVOVEXError with every rethrown exception, so errors name this class
    ''' as their source.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommission"

    '--Begin: Countoeur Properties declarations---
    Private mvarAuto As Integer
    ''' <summary>
    ''' Backing fields for the properties below. FillProperties fills them from row 0 of rsMain, and
    ''' FillRs or the slab-list save copies them back out.
    ''' </summary>
    Private mvarChargesID As Short
    Private mvarChgType As String
    Private mvarPaternCode As Short
    Private mvarPaternName As String
    Private mvarSlab As Short
    Private mvarFromRS As Decimal
    Private mvarToRS As Decimal
    Private mvarFlat As Decimal
    Private mvarBase As Decimal
    Private mvarMinimum As Decimal
    Private mvarPartOf As Decimal
    Private mvarCharge As Decimal
    Private mvarPercentage As Decimal
    Private mvarRound As Decimal
    Private mvarMaximum As Decimal

    ''' <summary>
    ''' Table shared by all methods. Most data calls overwrite it, so its contents are those of the
    ''' last lookup or save, and FillProperties and FillRs always work on its first row.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' AutoID is neither read from nor written to the row by FillProperties or FillRs. A caller
    ''' must set it before an Update-mode InsertUpdateRecord, which uses it to reload the row.
    ''' </summary>
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal pVal As Integer)
            mvarAuto = pVal
        End Set
    End Property
    Public Property ChargesID() As Short
        Get
            ChargesID = mvarChargesID
        End Get
        Set(ByVal pVal As Short)
            mvarChargesID = pVal
        End Set
    End Property
    Public Property ChgType() As String
        Get
            ChgType = mvarChgType
        End Get
        Set(ByVal pVal As String)
            mvarChgType = pVal
        End Set
    End Property
    Public Property PaternCode() As Short
        Get
            PaternCode = mvarPaternCode
        End Get
        Set(ByVal pVal As Short)
            mvarPaternCode = pVal
        End Set
    End Property
    Public Property PaternName() As String
        Get
            PaternName = mvarPaternName
        End Get
        Set(ByVal pVal As String)
            mvarPaternName = pVal
        End Set
    End Property
    Public Property Slab() As Short
        Get
            Slab = mvarSlab
        End Get
        Set(ByVal pVal As Short)
            mvarSlab = pVal
        End Set
    End Property
    Public Property FromRS() As Decimal
        Get
            FromRS = mvarFromRS
        End Get
        Set(ByVal pVal As Decimal)
            mvarFromRS = pVal
        End Set
    End Property
    Public Property ToRS() As Decimal
        Get
            ToRS = mvarToRS
        End Get
        Set(ByVal pVal As Decimal)
            mvarToRS = pVal
        End Set
    End Property
    Public Property Flat() As Decimal
        Get
            Flat = mvarFlat
        End Get
        Set(ByVal pVal As Decimal)
            mvarFlat = pVal
        End Set
    End Property
    Public Property Base() As Decimal
        Get
            Base = mvarBase
        End Get
        Set(ByVal pVal As Decimal)
            mvarBase = pVal
        End Set
    End Property
    Public Property Minimum() As Decimal
        Get
            Minimum = mvarMinimum
        End Get
        Set(ByVal pVal As Decimal)
            mvarMinimum = pVal
        End Set
    End Property
    Public Property PartOf() As Decimal
        Get
            PartOf = mvarPartOf
        End Get
        Set(ByVal pVal As Decimal)
            mvarPartOf = pVal
        End Set
    End Property
    Public Property Charge() As Decimal
        Get
            Charge = mvarCharge
        End Get
        Set(ByVal pVal As Decimal)
            mvarCharge = pVal
        End Set
    End Property
    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal pVal As Decimal)
            mvarPercentage = pVal
        End Set
    End Property
    Public Property Round() As Decimal
        Get
            Round = mvarRound
        End Get
        Set(ByVal pVal As Decimal)
            mvarRound = pVal
        End Set
    End Property
    Public Property Maximum() As Decimal
        Get
            Maximum = mvarMaximum
        End Get
        Set(ByVal pVal As Decimal)
            mvarMaximum = pVal
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numeric columns and ""
    ''' for text. It needs at least one row; every caller checks Rows.Count first. IIf evaluates
    ''' both branches, which is harmless here because each branch only reads the same cell.
    ''' </summary>
    Private Sub FillProperties()
        Dim iCnt As Integer
        Try

            With rsMain

                ChargesID = CType(IIf(IsDBNull(.Rows(0).Item("ChargesID")), 0, .Rows(0).Item("ChargesID")), Short)
                ChgType = CType(IIf(IsDBNull(.Rows(0).Item("ChgType")), "", .Rows(0).Item("ChgType")), String)
                PaternCode = CType(IIf(IsDBNull(.Rows(0).Item("PaternCode")), 0, .Rows(0).Item("PaternCode")), Short)
                PaternName = CType(IIf(IsDBNull(.Rows(0).Item("PaternName")), "", .Rows(0).Item("PaternName")), String)
                Slab = CType(IIf(IsDBNull(.Rows(0).Item("Slab")), 0, .Rows(0).Item("Slab")), Short)
                FromRS = CType(IIf(IsDBNull(.Rows(0).Item("FromRS")), 0, .Rows(0).Item("FromRS")), Decimal)
                ToRS = CType(IIf(IsDBNull(.Rows(0).Item("ToRS")), 0, .Rows(0).Item("ToRS")), Decimal)
                Flat = CType(IIf(IsDBNull(.Rows(0).Item("Flat")), 0, .Rows(0).Item("Flat")), Decimal)
                [Base] = CType(IIf(IsDBNull(.Rows(0).Item("Base")), 0, .Rows(0).Item("Base")), Decimal)

                Minimum = CType(IIf(IsDBNull(.Rows(0).Item("Minimum")), 0, .Rows(0).Item("Minimum")), Decimal)
                PartOf = CType(IIf(IsDBNull(.Rows(0).Item("PartOf")), 0, .Rows(0).Item("PartOf")), Decimal)
                Charge = CType(IIf(IsDBNull(.Rows(0).Item("Charge")), 0, .Rows(0).Item("Charge")), Decimal)
                Percentage = CType(IIf(IsDBNull(.Rows(0).Item("Percentage")), 0, .Rows(0).Item("Percentage")), Decimal)
                Round = CType(IIf(IsDBNull(.Rows(0).Item("Round")), 0, .Rows(0).Item("Round")), Decimal)
                Maximum = CType(IIf(IsDBNull(.Rows(0).Item("Maximum")), 0, .Rows(0).Item("Maximum")), Decimal)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, so a row must already exist. ChargesID 0 and an
    ''' empty ChgType or PaternName become DBNull. Every other zero is written as 0, because IIf(x =
    ''' 0, 0, x) yields x or 0 and never null; for example Slab = 0 stores 0.
    ''' </summary>
    Private Sub FillRs()
        Dim iCnt As Integer
        Try
            With rsMain
                .Rows(0).Item("ChargesID") = IIf(ChargesID = 0, DBNull.Value, ChargesID)
                .Rows(0).Item("ChgType") = IIf(ChgType = "", DBNull.Value, ChgType)
                .Rows(0).Item("PaternCode") = IIf(PaternCode = 0, 0, PaternCode)
                .Rows(0).Item("PaternName") = IIf(PaternName = "", DBNull.Value, PaternName)
                .Rows(0).Item("Slab") = IIf(Slab = 0, 0, Slab)
                .Rows(0).Item("FromRS") = IIf(FromRS = 0, 0, FromRS)
                .Rows(0).Item("ToRS") = IIf(ToRS = 0, 0, ToRS)
                .Rows(0).Item("Flat") = IIf(Flat = 0, 0, Flat)
                .Rows(0).Item("Base") = IIf([Base] = 0, 0, [Base])
                .Rows(0).Item("Minimum") = IIf(Minimum = 0, 0, Minimum)
                .Rows(0).Item("PartOf") = IIf(PartOf = 0, 0, PartOf)
                .Rows(0).Item("Charge") = IIf(Charge = 0, 0, Charge)
                .Rows(0).Item("Percentage") = IIf(Percentage = 0, 0, Percentage)
                .Rows(0).Item("Round") = IIf(Round = 0, 0, Round)
                .Rows(0).Item("Maximum") = IIf(Maximum = 0, 0, Maximum)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    Public Function SaveAll() As Boolean

        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the first cell of the data layer's result as an Integer. An unmapped chType or an
    ''' empty result gives 0, a DBNull cell gives 1, and a cell holding 7 gives 7. It also leaves
    ''' that result in rsMain.
    ''' </summary>
    Public Function GetMaxPatternCode(ByVal chType As CBEnums.ChargesPatternIdEnum) As Integer
        Dim rsTemp As DataTable
        Dim iCnt As Integer
        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        Try
            ' Exit Function here returns the Integer default 0, the same value set on the next
            ' line for an empty result.
            If GetChargesType_ID(chType, strChargesTP, shoChargesID) = False Then Exit Function

            clsMain = New dCommission()
            rsMain = clsMain.GetMaxPatternCode(strChargesTP, shoChargesID)
            GetMaxPatternCode = 0
            If rsMain.Rows.Count = 0 Then Exit Function

            ' A DBNull cell, as from a MAX over no rows, is reported as 1 rather than 0.
            If IsDBNull(rsMain.Rows(0).Item(0)) = True Then
                GetMaxPatternCode = 1
            Else
                GetMaxPatternCode = CType(rsMain.Rows(0).Item(0), Integer)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxPatternCode", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads one slab into the properties and returns True, or returns the default False when
    ''' nothing matches. PatternName and SlabNo are handed ByRef to the data layer.
    ''' </summary>
    Public Function GetRecord(ByVal chType As CBEnums.ChargesPatternIdEnum, ByRef PatternName As String, ByRef SlabNo As Short) As Boolean

        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        Try
            clsMain = New dCommission()
            ' The mapping result is ignored. An unmapped chType sends "" and 0 as the type code
            ' and id.
            Call GetChargesType_ID(chType, strChargesTP, shoChargesID)
            rsMain = clsMain.GetRecord(strChargesTP, shoChargesID, PatternName, SlabNo, "")
            If rsMain.Rows.Count = 0 Then Exit Function
            Call FillProperties()

            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes through the data layer's AutoNo with no charge-type mapping and without touching
    ''' rsMain.
    ''' </summary>
    Public Function AutoNo() As Integer

        Dim clsMain As dCommission
        Try
            clsMain = New dCommission()
            AutoNo = clsMain.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every row the data layer finds for the mapped charge type, id and pattern name, and
    ''' leaves it in rsMain. It returns Nothing when chType maps to no category, so callers must
    ''' check before using the rows.
    ''' </summary>
    Public Function GetList(ByVal chType As CBEnums.ChargesPatternIdEnum, ByVal PatternName As String) As DataTable

        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        Try
            clsMain = New dCommission()
            If GetChargesType_ID(chType, strChargesTP, shoChargesID) = True Then
                rsMain = clsMain.GetList(strChargesTP, shoChargesID, PatternName)
                GetList = rsMain
            Else
                GetList = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the data layer's empty table as it is, with no mapping, and leaves rsMain unchanged.
    ''' </summary>
    Public Function GetEmptyList() As DataTable

        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        Try
            clsMain = New dCommission()
            GetEmptyList = clsMain.GetEmptyList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the slab with the given auto number into the properties. It returns False when no row
    ''' exists, and AutoID is not set from the row.
    ''' </summary>
    Public Function GetRecordByAuto(ByRef AutoNo As Integer) As Boolean
        Dim rsTemp As DataTable
        Dim strBookCode As String
        Dim iCnt As Integer
        Dim clsMain As dCommission
        GetRecordByAuto = False
        Try
            clsMain = New dCommission()
            rsMain = clsMain.GetRecordByAuto(AutoNo, "")
            If rsMain.Rows.Count = 0 Then Exit Function
            Call FillProperties()
            GetRecordByAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the pattern list for the mapped charge type, or Nothing when chType maps to no
    ''' category. The result also replaces rsMain.
    ''' </summary>
    Public Function GetPatternList(ByVal chType As CBEnums.ChargesPatternIdEnum) As DataTable

        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        Try

            If GetChargesType_ID(chType, strChargesTP, shoChargesID) = True Then
                clsMain = New dCommission()
                rsMain = clsMain.GetPatternList(strChargesTP, shoChargesID, "")
                GetPatternList = rsMain
            Else
                GetPatternList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatternList", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns True when the data layer finds a row for this charge type and pattern name. As a
    ''' side effect, that row's values overwrite every property except AutoID, so unsaved edits are
    ''' lost when a duplicate is found. An unmapped chType returns False without any query.
    ''' </summary>
    Public Function CheckDuplicateRecord(ByRef chType As CBEnums.ChargesPatternIdEnum, ByRef PatternName As String) As Boolean

        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        CheckDuplicateRecord = False
        Try

            If GetChargesType_ID(chType, strChargesTP, shoChargesID) = True Then
                clsMain = New dCommission()
                rsMain = clsMain.CheckDuplicateRecord(strChargesTP, shoChargesID, PatternName, "")
                If rsMain.Rows.Count = 0 Then Exit Function
                Call FillProperties()
                CheckDuplicateRecord = True
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateRecord", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Saves the current properties as one row. ChargesID must hold a ChargesPatternIdEnum value on
    ''' entry, because it is cast to that enum and then replaced by the category id. For example,
    ''' ChargesPatternIdEnum.IR leaves ChargesID = 4 and ChgType = "IR"; an unmapped value leaves 0
    ''' and "", which FillRs writes as DBNull.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As CBEnums.DataUpdateEnum) As Boolean

        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission
        Try
            clsMain = New dCommission()

            Dim rsTemp As DataRow

            If UpdateMode = CBEnums.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
                ' rsMain is replaced with a copy of the data layer's table that holds its
                ' columns but no rows, so NewRow creates a row with that table's columns
                ' rather than with those of the empty table created above, and FillRs writes
                ' into that new row. This object's properties are left as they are.
                rsMain = clsMain.GetRecord(strChargesTP, shoChargesID, PaternName, Slab, "").Clone()
                rsTemp = rsMain.NewRow()
                rsMain.Rows.Add(rsTemp)
            End If
            ' This mapping runs before FillRs in both modes, so the row receives the category id
            ' and type code rather than the enum value.
            Call GetChargesType_ID(CType(ChargesID, CBEnums.ChargesPatternIdEnum), strChargesTP, shoChargesID)
            ChargesID = shoChargesID
            ChgType = strChargesTP
            ' In Update mode the existing row is reloaded by AutoID and overwritten by FillRs, so
            ' no row for that AutoID makes FillRs fail on Rows(0). Any other mode writes into
            ' rsMain as it stands.
            If UpdateMode = CBEnums.DataUpdateEnum.Update Then
                rsMain = clsMain.GetRecordByAuto(AutoID, "")
            End If
            Call FillRs()
            ' The data layer's return value becomes the result, so a False there is passed on to
            ' the caller unchanged.
            InsertUpdateRecord = clsMain.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Replaces the whole slab list of one pattern. Existing rows are deleted and saved, then one
    ''' new row per row of dt is added. Only dt's row count is used: each new row takes its amounts
    ''' from the current properties. For example, a dt of 3 rows gives slabs 1, 2 and 3 with
    ''' identical amounts.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal pChargesPatternId As Integer, ByVal pPatternName As String, ByRef dt As DataTable) As Boolean
        Dim rsRss As DataTable
        Dim iCnt As Integer

        Dim rsTemp As DataRow
        Dim RowCount As Integer
        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Dim clsMain As dCommission

        InsertUpdateRecord = False
        Try
            clsMain = New dCommission()
            If rsMain Is Nothing Then rsMain = New DataTable
            ' If the pattern ID maps to no charge category, GetList returns Nothing and the
            ' loop below fails; the error surfaces through LANVOVEXError.
            rsMain = Me.GetList(CType(pChargesPatternId, CBEnums.ChargesPatternIdEnum), pPatternName)

            ' For rows loaded from storage, Delete only marks the row Deleted and leaves it in the
            ' collection, which lets the For Each keep enumerating. This first save sends those
            ' deletions before any new slab exists.
            For Each r1 As DataRow In rsMain.Rows
                r1.Delete()
            Next
            clsMain.InsertUpdateRecord(rsMain)

            ' GetRecord replaces rsMain with whatever the data layer returns for this lookup. The
            ' new slab rows are then added to that table, and if it returned a row, that row's
            ' values become the amounts copied into every slab.
            Call GetRecord(CType(0, CBEnums.ChargesPatternIdEnum), PaternName, Slab)

            ' The loop runs dt.Rows.Count times, so an empty dt saves only the deletions and no
            ' new slabs.
            For iCnt = 0 To CInt(dt.Rows.Count) - 1

                rsTemp = rsMain.NewRow()
                rsMain.Rows.Add(rsTemp)

                ' The mapping is repeated on each pass, so every slab gets the same category id
                ' and type code from pChargesPatternId.
                Call GetChargesType_ID(CType(pChargesPatternId, CBEnums.ChargesPatternIdEnum), strChargesTP, shoChargesID)
                ChargesID = shoChargesID
                ChgType = strChargesTP
                ' Slabs are numbered from 1 in dt's row order, and the pattern name is forced to
                ' pPatternName for each of them.
                Slab = CType(iCnt + 1, Short)
                PaternName = pPatternName

                ' These assignments repeat FillRs's null rules on the new row instead of row 0:
                ' ChargesID 0 and empty text become DBNull, and other zeros are stored as 0.
                rsTemp("ChargesID") = IIf(ChargesID = 0, DBNull.Value, ChargesID)
                rsTemp("ChgType") = IIf(ChgType = "", DBNull.Value, ChgType)
                rsTemp("PaternCode") = IIf(PaternCode = 0, 0, PaternCode)
                rsTemp("PaternName") = IIf(PaternName = "", DBNull.Value, PaternName)
                rsTemp("Slab") = IIf(Slab = 0, 0, Slab)
                rsTemp("FromRS") = IIf(FromRS = 0, 0, FromRS)
                rsTemp("ToRS") = IIf(ToRS = 0, 0, ToRS)
                rsTemp("Flat") = IIf(Flat = 0, 0, Flat)
                rsTemp("Base") = IIf([Base] = 0, 0, [Base])
                rsTemp("Minimum") = IIf(Minimum = 0, 0, Minimum)
                rsTemp("PartOf") = IIf(PartOf = 0, 0, PartOf)
                rsTemp("Charge") = IIf(Charge = 0, 0, Charge)
                rsTemp("Percentage") = IIf(Percentage = 0, 0, Percentage)
                rsTemp("Round") = IIf(Round = 0, 0, Round)
                rsTemp("Maximum") = IIf(Maximum = 0, 0, Maximum)

            Next

            ' One save commits all the rows added in the loop, and its Boolean result is returned.
            InsertUpdateRecord = clsMain.InsertUpdateRecord(rsMain)
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            clsMain = Nothing
        End Try
    End Function

    Public Function MarkSetCompleteAfterInsert() As Boolean
    End Function
    '--End: Insert Update functions

    Public Function GetChargesType_ID(ByRef chType As CBEnums.ChargesPatternIdEnum, ByRef ChargesTP As String, ByRef ChargesID As Short) As Boolean

        ' Maps a pattern enum to a type code and a category id from 1 to 6. Outputs are reset to
        ' "" and 0 first, so on False the caller holds those. Every member named in the first
        ' Select also appears in the second, so False comes only from a value in neither list.
        GetChargesType_ID = False
        ChargesTP = ""
        ChargesID = 0
        Dim lngChargesID As Short
        Dim strChargesTP As String
        Try
            ' The category id groups patterns across type codes. For example, OCC_AOLD, OCC_AORR
            ' and OCCR all map to "OCC" but get ids 1, 2 and 3, so the code alone does not
            ' identify a pattern.
            Select Case chType
                Case CBEnums.ChargesPatternIdEnum.OCC_AOLD, CBEnums.ChargesPatternIdEnum.OBC_AOLD, CBEnums.ChargesPatternIdEnum.DD_AOLD, CBEnums.ChargesPatternIdEnum.CBwithdraw, CBEnums.ChargesPatternIdEnum.ICOLD_SelfBranch, CBEnums.ChargesPatternIdEnum.SI_DVD, CBEnums.ChargesPatternIdEnum.DAG, CBEnums.ChargesPatternIdEnum.DormancyCharge, CBEnums.ChargesPatternIdEnum.MTTTC
                    lngChargesID = 1
                Case CBEnums.ChargesPatternIdEnum.OCC_AORR, CBEnums.ChargesPatternIdEnum.OBC_AORR, CBEnums.ChargesPatternIdEnum.ICRR_SelfBranch, CBEnums.ChargesPatternIdEnum.SI_DD, CBEnums.ChargesPatternIdEnum.SI_PCD
                    lngChargesID = 2
                Case CBEnums.ChargesPatternIdEnum.DD_AORR, CBEnums.ChargesPatternIdEnum.OCCR, CBEnums.ChargesPatternIdEnum.OBCR, CBEnums.ChargesPatternIdEnum.IBDD, CBEnums.ChargesPatternIdEnum.IRR, CBEnums.ChargesPatternIdEnum.MTTTCO
                    lngChargesID = 3
                Case CBEnums.ChargesPatternIdEnum.IR, CBEnums.ChargesPatternIdEnum.OCCR_SBank, CBEnums.ChargesPatternIdEnum.OCC_PO_DD, CBEnums.ChargesPatternIdEnum.OBCR_PO
                    lngChargesID = 4
                Case CBEnums.ChargesPatternIdEnum.SlabPenal, CBEnums.ChargesPatternIdEnum.AccountClosing, CBEnums.ChargesPatternIdEnum.ColorCharge, CBEnums.ChargesPatternIdEnum.OCC_Other, CBEnums.ChargesPatternIdEnum.OBC_Other
                    lngChargesID = 5
                Case CBEnums.ChargesPatternIdEnum.RDP_SI_RINT
                    lngChargesID = 6
                Case Else
                    lngChargesID = 0
            End Select

            ' The type code is chosen independently of the id. For example, DormancyCharge gives
            ' ("DAG", 1) and RDP_SI_RINT gives ("RDP", 6).
            Select Case chType
                Case CBEnums.ChargesPatternIdEnum.OCC_AOLD, CBEnums.ChargesPatternIdEnum.OCC_AORR, CBEnums.ChargesPatternIdEnum.OCCR
                    strChargesTP = "OCC"
                Case CBEnums.ChargesPatternIdEnum.OBC_AOLD, CBEnums.ChargesPatternIdEnum.OBC_AORR, CBEnums.ChargesPatternIdEnum.OBCR
                    strChargesTP = "OBC"
                Case CBEnums.ChargesPatternIdEnum.DD_AOLD, CBEnums.ChargesPatternIdEnum.DD_AORR
                    strChargesTP = "DD"
                Case CBEnums.ChargesPatternIdEnum.MTTTC, CBEnums.ChargesPatternIdEnum.MTTTCO
                    strChargesTP = "MTTT"
                Case CBEnums.ChargesPatternIdEnum.CBwithdraw
                    strChargesTP = "BC"
                Case CBEnums.ChargesPatternIdEnum.SI_DVD, CBEnums.ChargesPatternIdEnum.SI_DD, CBEnums.ChargesPatternIdEnum.IRR
                    strChargesTP = "IBC"
                Case CBEnums.ChargesPatternIdEnum.ICOLD_SelfBranch, CBEnums.ChargesPatternIdEnum.ICRR_SelfBranch, CBEnums.ChargesPatternIdEnum.IBDD
                    strChargesTP = "ICC"
                Case CBEnums.ChargesPatternIdEnum.IR
                    strChargesTP = "IR"
                Case CBEnums.ChargesPatternIdEnum.OCCR_SBank
                    strChargesTP = "OR"
                Case CBEnums.ChargesPatternIdEnum.DAG, CBEnums.ChargesPatternIdEnum.SI_PCD
                    strChargesTP = "SI"
                Case CBEnums.ChargesPatternIdEnum.DormancyCharge
                    strChargesTP = "DAG"
                Case CBEnums.ChargesPatternIdEnum.SlabPenal
                    strChargesTP = "SP"
                Case CBEnums.ChargesPatternIdEnum.AccountClosing
                    strChargesTP = "ST"
                Case CBEnums.ChargesPatternIdEnum.ColorCharge
                    strChargesTP = "AC"
                Case CBEnums.ChargesPatternIdEnum.OCC_Other   ' For Cheque Collection  OCC Charges .. for other bank cheques.
                    strChargesTP = "IC"
                Case CBEnums.ChargesPatternIdEnum.OBC_Other
                    strChargesTP = "CB"
                Case CBEnums.ChargesPatternIdEnum.OCC_PO_DD
                    strChargesTP = "OCCR"
                Case CBEnums.ChargesPatternIdEnum.OBCR_PO
                    strChargesTP = "OBCR"
                Case CBEnums.ChargesPatternIdEnum.RDP_SI_RINT
                    strChargesTP = "RDP"
                Case Else
                    strChargesTP = ""
            End Select
            ' Both parts must be present before the outputs are set. And evaluates both operands,
            ' which is harmless here since neither has side effects.
            If strChargesTP <> "" And lngChargesID > 0 Then
                GetChargesType_ID = True
                ChargesTP = strChargesTP
                ChargesID = lngChargesID
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesType_ID", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Looks up a pattern name by code within the mapped charge type. It does not change rsMain or
    ''' the properties.
    ''' </summary>
    Public Function GetPatternName(ByVal iPatCode As Short, ByRef chType As CBEnums.ChargesPatternIdEnum) As String
        GetPatternName = ""
        Dim rsTemp As DataTable
        Dim strChargesTP As String = ""
        Dim shoChargesID As Short
        Try
            Dim clsMain As New dCommission()
            ' The mapping result is ignored, so an unmapped chType queries with "" and 0.
            Call GetChargesType_ID(chType, strChargesTP, shoChargesID)
            GetPatternName = clsMain.GetPatternName(strChargesTP, shoChargesID, iPatCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatternName", gModuleName)
        End Try
    End Function

End Class
