' Holds one budget appropriation record in memory: two ids, amounts for two halves, four quarters
' and twelve months, four Short codes and an entry date, loaded from and saved through the
' dBudgetAppropriation data class. GetRecord or GetRecordForBudget fetches a DataTable into rsMain
' and copies its first row into the properties. Callers then change properties and call
' InsertUpdateRecord, which copies them back into row 0 and hands the whole table to the data
' layer. rsMain ties these steps together, so an update writes over whatever row the last fetch
' left at index 0. Database NULLs become 0 on load, and zero ids and codes become NULL on save.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bBudgetAppropriation
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name that each Catch in this class passes to LANVOVEXError, so wrapped exceptions
    ''' carry a source label; the text is used as it stands.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudgetPraposal"

    ''' <summary>
    ''' Backing fields for the public properties; FillProperties and FillRs move them to and from
    ''' row 0 of rsMain.
    ''' </summary>
    Private mvarAppropriationId As Integer
    Private mvarBudgetDetailId As Integer
    Private mvarFirstHalf As Double
    Private mvarSecondHalf As Double
    Private mvarFirstQuarter As Double
    Private mvarSecondQuarter As Double
    Private mvarThirdQuarter As Double
    Private mvarFourthQuarter As Double
    Private mvarFirstMonth As Double
    Private mvarSecondMonth As Double
    Private mvarThirdMonth As Double
    Private mvarForthMonth As Double
    Private mvarFifthMonth As Double
    Private mvarSixthMonth As Double
    Private mvarSeventhMonth As Double
    Private mvarEighthMonth As Double
    Private mvarNinthMonth As Double
    Private mvarTenthMonth As Double
    Private mvarEleventhMonth As Double
    Private mvarTwelfthMonth As Double
    Private mvarOpr As Short
    Private mvarSpr As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value as well as a date, letting a missing
    ''' date survive a load and save unchanged.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarBudgetName As String

    ''' <summary>
    ''' Table returned by the last fetch; FillProperties reads and FillRs writes only its first row,
    ''' while InsertUpdateRecord passes the whole table to the data layer.
    ''' </summary>
    Private rsMain As DataTable


    Public Property AppropriationId() As Integer
        Get
            AppropriationId = mvarAppropriationId
        End Get
        Set(ByVal Value As Integer)
            mvarAppropriationId = Value
        End Set
    End Property
    Public Property BudgetDetailId() As Integer
        Get
            BudgetDetailId = mvarBudgetDetailId
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetDetailId = Value
        End Set
    End Property
    Public Property FirstHalf() As Double
        Get
            FirstHalf = mvarFirstHalf
        End Get
        Set(ByVal Value As Double)
            mvarFirstHalf = Value
        End Set
    End Property
    Public Property SecondHalf() As Double
        Get
            SecondHalf = mvarSecondHalf
        End Get
        Set(ByVal Value As Double)
            mvarSecondHalf = Value
        End Set
    End Property
    Public Property FirstQuarter() As Double
        Get
            FirstQuarter = mvarFirstQuarter
        End Get
        Set(ByVal Value As Double)
            mvarFirstQuarter = Value
        End Set
    End Property
    Public Property SecondQuarter() As Double
        Get
            SecondQuarter = mvarSecondQuarter
        End Get
        Set(ByVal Value As Double)
            mvarSecondQuarter = Value
        End Set
    End Property
    Public Property ThirdQuarter() As Double
        Get
            ThirdQuarter = mvarThirdQuarter
        End Get
        Set(ByVal Value As Double)
            mvarThirdQuarter = Value
        End Set
    End Property
    Public Property FourthQuarter() As Double
        Get
            FourthQuarter = mvarFourthQuarter
        End Get
        Set(ByVal Value As Double)
            mvarFourthQuarter = Value
        End Set
    End Property
    Public Property FirstMonth() As Double
        Get
            FirstMonth = mvarFirstMonth
        End Get
        Set(ByVal Value As Double)
            mvarFirstMonth = Value
        End Set
    End Property
    Public Property SecondMonth() As Double
        Get
            SecondMonth = mvarSecondMonth
        End Get
        Set(ByVal Value As Double)
            mvarSecondMonth = Value
        End Set
    End Property
    Public Property ThirdMonth() As Double
        Get
            ThirdMonth = mvarThirdMonth
        End Get
        Set(ByVal Value As Double)
            mvarThirdMonth = Value
        End Set
    End Property
    Public Property ForthMonth() As Double
        Get
            ForthMonth = mvarForthMonth
        End Get
        Set(ByVal Value As Double)
            mvarForthMonth = Value
        End Set
    End Property
    Public Property FifthMonth() As Double
        Get
            FifthMonth = mvarFifthMonth
        End Get
        Set(ByVal Value As Double)
            mvarFifthMonth = Value
        End Set
    End Property
    Public Property SixthMonth() As Double
        Get
            SixthMonth = mvarSixthMonth
        End Get
        Set(ByVal Value As Double)
            mvarSixthMonth = Value
        End Set
    End Property
    Public Property SeventhMonth() As Double
        Get
            SeventhMonth = mvarSeventhMonth
        End Get
        Set(ByVal Value As Double)
            mvarSeventhMonth = Value
        End Set
    End Property
    Public Property EighthMonth() As Double
        Get
            EighthMonth = mvarEighthMonth
        End Get
        Set(ByVal Value As Double)
            mvarEighthMonth = Value
        End Set
    End Property
    Public Property NinthMonth() As Double
        Get
            NinthMonth = mvarNinthMonth
        End Get
        Set(ByVal Value As Double)
            mvarNinthMonth = Value
        End Set
    End Property
    Public Property TwelfthMonth() As Double
        Get
            TwelfthMonth = mvarTwelfthMonth
        End Get
        Set(ByVal Value As Double)
            mvarTwelfthMonth = Value
        End Set
    End Property
    Public Property EleventhMonth() As Double
        Get
            EleventhMonth = mvarEleventhMonth
        End Get
        Set(ByVal Value As Double)
            mvarEleventhMonth = Value
        End Set
    End Property
    Public Property TenthMonth() As Double
        Get
            TenthMonth = mvarTenthMonth
        End Get
        Set(ByVal Value As Double)
            mvarTenthMonth = Value
        End Set
    End Property
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property
    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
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
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping each DBNull to 0 before conversion so
    ''' CInt, CDbl and CShort never receive DBNull; EntryDate alone keeps DBNull. Both fetch methods
    ''' call it only after checking that Rows.Count is not zero, because Rows(0) on an empty table
    ''' throws. Example: a Status column holding NULL loads as 0, and FillRs writes it back as NULL.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both arguments, which does no harm here because reading the column
                ' and the literal 0 have no side effects; IIf returns Object, hence the explicit
                ' conversion.
                AppropriationId = CInt(IIf(IsDBNull(.Rows(0).Item("AppropriationId")), 0, .Rows(0).Item("AppropriationId")))
                BudgetDetailId = CInt(IIf(IsDBNull(.Rows(0).Item("BudgetDetailId")), 0, .Rows(0).Item("BudgetDetailId")))
                FirstHalf = CDbl(IIf(IsDBNull(.Rows(0).Item("FirstHalf")), 0, .Rows(0).Item("FirstHalf")))
                SecondHalf = CDbl(IIf(IsDBNull(.Rows(0).Item("SecondHalf")), 0, .Rows(0).Item("SecondHalf")))
                SecondQuarter = CDbl(IIf(IsDBNull(.Rows(0).Item("SecondQuarter")), 0, .Rows(0).Item("SecondQuarter")))
                FirstQuarter = CDbl(IIf(IsDBNull(.Rows(0).Item("FirstQuarter")), 0, .Rows(0).Item("FirstQuarter")))
                ThirdQuarter = CDbl(IIf(IsDBNull(.Rows(0).Item("ThirdQuarter")), 0, .Rows(0).Item("ThirdQuarter")))
                FourthQuarter = CDbl(IIf(IsDBNull(.Rows(0).Item("FourthQuarter")), 0, .Rows(0).Item("FourthQuarter")))
                FirstMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("FirstMonth")), 0, .Rows(0).Item("FirstMonth")))
                SecondMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("SecondMonth")), 0, .Rows(0).Item("SecondMonth")))
                ThirdMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("ThirdMonth")), 0, .Rows(0).Item("ThirdMonth")))
                ForthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("ForthMonth")), 0, .Rows(0).Item("ForthMonth")))
                FifthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("FifthMonth")), 0, .Rows(0).Item("FifthMonth")))
                SixthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("SixthMonth")), 0, .Rows(0).Item("SixthMonth")))
                SeventhMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("SeventhMonth")), 0, .Rows(0).Item("SeventhMonth")))
                EighthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("EighthMonth")), 0, .Rows(0).Item("EighthMonth")))
                NinthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("NinthMonth")), 0, .Rows(0).Item("NinthMonth")))
                TenthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("TenthMonth")), 0, .Rows(0).Item("TenthMonth")))
                EleventhMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("EleventhMonth")), 0, .Rows(0).Item("EleventhMonth")))
                TwelfthMonth = CDbl(IIf(IsDBNull(.Rows(0).Item("TwelfthMonth")), 0, .Rows(0).Item("TwelfthMonth")))
                Opr = CShort(IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr")))
                Spr = CShort(IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr")))
                Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))
                Authorised = CShort(IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised")))
                ' Returns DBNull.Value when the column is DBNull and the column value otherwise,
                ' so the net effect is a direct copy.
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
            End With
        Catch ex As Exception
            ' Any failure, such as an unknown column name or an empty table, is rethrown wrapped
            ' with this method's name and the module name.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. The two ids and
    ''' the four Short codes treat 0 as no value and store DBNull. The half, quarter and month
    ''' amounts are stored as they are, so a zero amount stays 0 in the row. Row 0 must exist, and
    ''' for inserts InsertUpdateRecord places the new row there.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("AppropriationId") = IIf(AppropriationId = 0, DBNull.Value, AppropriationId)
                .Rows(0).Item("BudgetDetailId") = IIf(BudgetDetailId = 0, DBNull.Value, BudgetDetailId)
                .Rows(0).Item("FirstHalf") = FirstHalf
                .Rows(0).Item("SecondHalf") = SecondHalf
                .Rows(0).Item("FirstQuarter") = FirstQuarter
                .Rows(0).Item("SecondQuarter") = SecondQuarter
                .Rows(0).Item("ThirdQuarter") = ThirdQuarter
                .Rows(0).Item("FourthQuarter") = FourthQuarter
                .Rows(0).Item("FirstMonth") = FirstMonth
                .Rows(0).Item("SecondMonth") = SecondMonth
                .Rows(0).Item("ThirdMonth") = ThirdMonth
                .Rows(0).Item("ForthMonth") = ForthMonth
                .Rows(0).Item("FifthMonth") = FifthMonth
                .Rows(0).Item("SixthMonth") = SixthMonth
                .Rows(0).Item("SeventhMonth") = SeventhMonth
                .Rows(0).Item("EighthMonth") = EighthMonth
                .Rows(0).Item("NinthMonth") = NinthMonth
                .Rows(0).Item("TenthMonth") = TenthMonth
                .Rows(0).Item("EleventhMonth") = EleventhMonth
                .Rows(0).Item("TwelfthMonth") = TwelfthMonth
                .Rows(0).Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Rows(0).Item("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                ' Only a Nothing EntryDate is converted here; a DBNull.Value loaded by
                ' FillProperties passes through unchanged.
                .Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches by id through dBudgetAppropriation. When at least one row comes back, it loads row 0
    ''' into the properties and returns True. With no rows it reaches the end of the function and
    ''' returns the default False, leaving the properties as they were while rsMain holds the empty
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByVal mAppropriationId As Long) As Boolean
        Try
            Dim mdAppropriation As New dBudgetAppropriation

            rsMain = mdAppropriation.GetRecord(mAppropriationId, "")
            If Not rsMain.Rows.Count = 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Follows the GetRecord pattern but looks up by year, branch and budget id. On a match, rsMain
    ''' and the properties describe the first row returned; with no match it returns False.
    ''' </summary>
    Public Function GetRecordForBudget(ByVal BudgetYear As Integer, ByVal BranchCode As Integer, _
                                       ByVal BudgetId As Integer) As Boolean
        Try
            Dim mdAppropriation As New dBudgetAppropriation

            rsMain = mdAppropriation.GetRecordForBudget(BudgetYear, BranchCode, BudgetId, "")
            If Not rsMain.Rows.Count = 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Saves the current property values. If nothing has been fetched yet, it fetches by the
    ''' current AppropriationId so rsMain holds the table the data layer returns. For Insert it puts
    ''' a fresh row at index 0; for Update it writes over the fetched row 0, so an update needs a
    ''' prior fetch that returned a row. It returns the Boolean from
    ''' dBudgetAppropriation.InsertUpdateRecord. UpdateMode is ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim mdAppropriation As New dBudgetAppropriation
            Dim rSave As Boolean

            If rsMain Is Nothing Then
                ' GetRecord on the next line replaces this empty table with whatever the data
                ' layer returns.
                rsMain = New DataTable
                GetRecord(AppropriationId)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dr As DataRow = rsMain.NewRow
                ' InsertAt with index 0, not Add, is needed because FillRs always targets Rows(0).
                ' An appended row would stay empty, and the fetched row would be overwritten
                ' instead.
                rsMain.Rows.InsertAt(dr, 0)
            End If
            FillRs()

            rSave = mdAppropriation.InsertUpdateRecord(rsMain)
            If rSave Then

            End If
            Return rSave
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally

        End Try
    End Function

End Class
