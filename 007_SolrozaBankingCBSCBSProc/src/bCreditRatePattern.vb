' Holds one credit rate pattern record in memory: a description, start and end dates, ten amount
' and rate pairs and several flag columns. It moves that record between its properties and a
' one-row DataTable from dCreditRatePattern. GetRecord or GetRecordByConditional loads rsMain and
' copies row 0 into the properties through FillProperties, and InsertUpdateRecord copies them back
' with FillRs and hands the table to the data layer. On an update, RecordChanges must run before
' FillRs: it compares the still-unchanged row with the edited properties and queues one change
' history entry per differing column under a shared batch number. UpdateDateAndRateChange starts a
' new version of a pattern by closing the record in force on a date and inserting the current
' properties as a new open-ended record, while the list and lookup functions pass straight through
' to dCreditRatePattern.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utilities
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' The loaded table, the batch number and the date-change flag stay on the instance between calls,
''' so later calls see what earlier ones left behind.
''' </summary>
Public Class bCreditRatePattern
	Inherits BusinessCommon

	''' <summary>
	''' Every Catch passes this name with the method name to LANVOVEXError, so a wrapped error shows
	''' which class raised it.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCreditRatePattern"
	''' <summary>
	''' End date given to each newly inserted record. The text is stored in the Object-typed
	''' EndingDate and only converts to the column's type when FillRs assigns it to the DataRow.
	''' </summary>
	Private Const CONSTCRENDDATE As String = "31-Dec-9999"

    ''' <summary>
    ''' Only the Update value is tested here: it makes InsertUpdateRecord run RecordChanges before
    ''' saving. It is separate from InsertUpdateRecord's UpdateMode argument, which decides whether
    ''' a fresh row is created.
    ''' </summary>
    Public AddEdit As EnumClass.DataUpdateEnum
	''' <summary>
	''' Change history batch number shared by the history entries of a save. When it is zero,
	''' RecordChanges and UpdateDateAndRateChange take the next ChangeHistoryBatchID running number
	''' and keep it here, so later saves on the same instance reuse it.
	''' </summary>
	Public iBatchID As Integer
	''' <summary>
	''' Passed as both user arguments of each change history entry this class writes.
	''' </summary>
	Public lngUserID As Integer
	''' <summary>
	''' Set to True whenever a difference is found and a history entry is queued; this class never
	''' sets it back to False.
	''' </summary>
	Public bDataChanged As Boolean
	''' <summary>
	''' History writer: RecordChanges creates it when it is missing and releases it in its Finally
	''' block, while UpdateDateAndRateChange always creates a fresh one.
	''' </summary>
	Public objHist As bChangeHistory

    ''' <summary>
    ''' Branch given to FetchWorkingDate and to each entry in RecordChanges; UpdateDateAndRateChange
    ''' and the insert history entry pass 9999 instead.
    ''' </summary>
    Public BranchCode As Integer
    ''' <summary>
    ''' Backing fields for the properties below. FillProperties fills them from row 0 and FillRs
    ''' writes them back, converting between DBNull and zero or an empty string on the way.
    ''' </summary>
    Private mvarCode As Short
    Private mvarDescription As String
    ''' <summary>
    ''' The two dates are Object so they can hold DBNull, a date or the CONSTCRENDDATE text.
    ''' </summary>
    Private mvarStartingDate As Object
    Private mvarEndingDate As Object
    Private mvarAmount1 As Decimal
    Private mvarRate1 As Decimal
    Private mvarAmount2 As Decimal
    Private mvarRate2 As Decimal
    Private mvarAmount3 As Decimal
    Private mvarRate3 As Decimal
    Private mvarAmount4 As Decimal
    Private mvarRate4 As Decimal
    Private mvarAmount5 As Decimal
    Private mvarRate5 As Decimal
    Private mvarAmount6 As Decimal
    Private mvarRate6 As Decimal
    Private mvarAmount7 As Decimal
    Private mvarRate7 As Decimal
    Private mvarAmount8 As Decimal
    Private mvarRate8 As Decimal
    Private mvarAmount9 As Decimal
    Private mvarRate9 As Decimal
    Private mvarAmount10 As Decimal
    Private mvarRate10 As Decimal
    ''' <summary>
    ''' These flag fields are Public as well as backing their properties, so callers can set them
    ''' either way; FillRs never writes DBNull for them.
    ''' </summary>
    Public mvarSaving As Integer
    Public mvarcurrentt As Integer
    Public mvarStaff As Short
    Public mvarSeniorCitizen As Short
    Public mvarIslamicBanking As Short
    ''' <summary>
    ''' Passed through to each change history entry this class writes.
    ''' </summary>
    Public CorrectedNode As Integer

    ''' <summary>
    ''' Working table for the current record. GetRecord, GetRecordByConditional and
    ''' InsertUpdateRecord replace it, and FillProperties, FillRs and RecordChanges read or write
    ''' its row 0.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row that InsertUpdateRecord appends to rsMain when it prepares an insert.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Set by UpdateDateAndRateChange so that the InsertUpdateRecord it calls skips RecordChanges;
    ''' this class never clears it.
    ''' </summary>
    Private blnDateChange As Boolean

    ''' <summary>
    ''' Pattern number. FillRs writes 0 as DBNull and FillProperties reads DBNull back as 0.
    ''' </summary>
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' FillRs saves an empty description as DBNull, and FillProperties reads DBNull back as an
    ''' empty string.
    ''' </summary>
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds DBNull when the stored column is null, and otherwise whatever was loaded or assigned;
    ''' FillRs writes it to the row unchanged.
    ''' </summary>
    Public Property StartingDate() As Object
        Get
            StartingDate = mvarStartingDate
        End Get
        Set(ByVal Value As Object)
            mvarStartingDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Set to CONSTCRENDDATE for each insert; UpdateDateAndRateChange sets the day before a new
    ''' effective date on the record it closes.
    ''' </summary>
    Public Property EndingDate() As Object
        Get
            EndingDate = mvarEndingDate
        End Get
        Set(ByVal Value As Object)
            mvarEndingDate = Value
        End Set
    End Property
    ''' <summary>
    ''' First of ten amount and rate pairs that share one rule: zero is saved as DBNull and DBNull
    ''' loads as zero. For example, Amount1 = 0 is written as null and read back as 0, so a stored
    ''' zero and a stored null look the same through these properties.
    ''' </summary>
    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property
    Public Property Rate1() As Decimal
        Get
            Rate1 = mvarRate1
        End Get
        Set(ByVal Value As Decimal)
            mvarRate1 = Value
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
    Public Property Rate2() As Decimal
        Get
            Rate2 = mvarRate2
        End Get
        Set(ByVal Value As Decimal)
            mvarRate2 = Value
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
    Public Property Rate3() As Decimal
        Get
            Rate3 = mvarRate3
        End Get
        Set(ByVal Value As Decimal)
            mvarRate3 = Value
        End Set
    End Property
    Public Property Amount4() As Decimal
        Get
            Amount4 = mvarAmount4
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount4 = Value
        End Set
    End Property
    Public Property Rate4() As Decimal
        Get
            Rate4 = mvarRate4
        End Get
        Set(ByVal Value As Decimal)
            mvarRate4 = Value
        End Set
    End Property
    Public Property Amount5() As Decimal
        Get
            Amount5 = mvarAmount5
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount5 = Value
        End Set
    End Property
    Public Property Rate5() As Decimal
        Get
            Rate5 = mvarRate5
        End Get
        Set(ByVal Value As Decimal)
            mvarRate5 = Value
        End Set
    End Property
    Public Property Amount6() As Decimal
        Get
            Amount6 = mvarAmount6
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount6 = Value
        End Set
    End Property
    Public Property Rate6() As Decimal
        Get
            Rate6 = mvarRate6
        End Get
        Set(ByVal Value As Decimal)
            mvarRate6 = Value
        End Set
    End Property
    Public Property Amount7() As Decimal
        Get
            Amount7 = mvarAmount7
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount7 = Value
        End Set
    End Property
    Public Property Rate7() As Decimal
        Get
            Rate7 = mvarRate7
        End Get
        Set(ByVal Value As Decimal)
            mvarRate7 = Value
        End Set
    End Property
    Public Property Amount8() As Decimal
        Get
            Amount8 = mvarAmount8
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount8 = Value
        End Set
    End Property
    Public Property Rate8() As Decimal
        Get
            Rate8 = mvarRate8
        End Get
        Set(ByVal Value As Decimal)
            mvarRate8 = Value
        End Set
    End Property
    Public Property Amount9() As Decimal
        Get
            Amount9 = mvarAmount9
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount9 = Value
        End Set
    End Property
    Public Property Rate9() As Decimal
        Get
            Rate9 = mvarRate9
        End Get
        Set(ByVal Value As Decimal)
            mvarRate9 = Value
        End Set
    End Property
    Public Property Amount10() As Decimal
        Get
            Amount10 = mvarAmount10
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount10 = Value
        End Set
    End Property
    Public Property Rate10() As Decimal
        Get
            Rate10 = mvarRate10
        End Get
        Set(ByVal Value As Decimal)
            mvarRate10 = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the amounts and rates, this flag and the ones after it are written back as plain
    ''' numbers, so a zero stays 0 in the row.
    ''' </summary>
    Public Property Saving() As Integer
        Get
            Saving = mvarSaving
        End Get
        Set(ByVal Value As Integer)
            mvarSaving = Value
        End Set
    End Property
    Public Property currentt() As Integer
        Get
            currentt = mvarcurrentt
        End Get
        Set(ByVal Value As Integer)
            mvarcurrentt = Value
        End Set
    End Property
    Public Property Staff() As Short
        Get
            Staff = mvarStaff
        End Get
        Set(ByVal Value As Short)
            mvarStaff = Value
        End Set
    End Property
    Public Property SeniorCitizen() As Short
        Get
            SeniorCitizen = mvarSeniorCitizen
        End Get
        Set(ByVal Value As Short)
            mvarSeniorCitizen = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes this value straight to the row, without the Nothing check the other flags pass
    ''' through.
    ''' </summary>
    Public Property IslamicBanking() As Short
        Get
            IslamicBanking = mvarIslamicBanking
        End Get
        Set(ByVal Value As Short)
            mvarIslamicBanking = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0, an empty string or, for
    ''' the two dates, DBNull. rsMain must hold at least one row, and GetRecord and
    ''' GetRecordByConditional check the count before calling it.
    ''' </summary>
    Private Sub FillProperties()
        Dim objRS As DataTable

        Try
            objRS = rsMain

            ' Under Option Strict Off, IIf returns Object and the value is converted late. A
            ' stored value outside the property's type range, such as a code too large for Short,
            ' throws here and is wrapped by LANVOVEXError.
            Me.Code = IIf(IsDBNull(objRS.Rows(0)("Code")), 0, objRS.Rows(0)("Code"))
            Me.Description = IIf(IsDBNull(objRS.Rows(0)("Description")), "", objRS.Rows(0)("Description"))
            ' The dates keep DBNull instead of a default value, so FillRs can write a null back
            ' unchanged.
            Me.StartingDate = IIf(IsDBNull(objRS.Rows(0)("StartingDate")), DBNull.Value, objRS.Rows(0)("StartingDate"))
            Me.EndingDate = IIf(IsDBNull(objRS.Rows(0)("EndingDate")), DBNull.Value, objRS.Rows(0)("EndingDate"))
            ' Each amount and rate maps DBNull to 0. For example, a null Amount1 next to a stored
            ' Rate1 of 2.5 gives Amount1 = 0 and Rate1 = 2.5.
            Me.Amount1 = IIf(IsDBNull(objRS.Rows(0)("Amount1")), 0, objRS.Rows(0)("Amount1"))
            Me.Rate1 = IIf(IsDBNull(objRS.Rows(0)("Rate1")), 0, objRS.Rows(0)("Rate1"))
            Me.Amount2 = IIf(IsDBNull(objRS.Rows(0)("Amount2")), 0, objRS.Rows(0)("Amount2"))
            Me.Rate2 = IIf(IsDBNull(objRS.Rows(0)("Rate2")), 0, objRS.Rows(0)("Rate2"))
            Me.Amount3 = IIf(IsDBNull(objRS.Rows(0)("Amount3")), 0, objRS.Rows(0)("Amount3"))
            Me.Rate3 = IIf(IsDBNull(objRS.Rows(0)("Rate3")), 0, objRS.Rows(0)("Rate3"))
            Me.Amount4 = IIf(IsDBNull(objRS.Rows(0)("Amount4")), 0, objRS.Rows(0)("Amount4"))
            Me.Rate4 = IIf(IsDBNull(objRS.Rows(0)("Rate4")), 0, objRS.Rows(0)("Rate4"))
            Me.Amount5 = IIf(IsDBNull(objRS.Rows(0)("Amount5")), 0, objRS.Rows(0)("Amount5"))
            Me.Rate5 = IIf(IsDBNull(objRS.Rows(0)("Rate5")), 0, objRS.Rows(0)("Rate5"))
            Me.Amount6 = IIf(IsDBNull(objRS.Rows(0)("Amount6")), 0, objRS.Rows(0)("Amount6"))
            Me.Rate6 = IIf(IsDBNull(objRS.Rows(0)("Rate6")), 0, objRS.Rows(0)("Rate6"))
            Me.Amount7 = IIf(IsDBNull(objRS.Rows(0)("Amount7")), 0, objRS.Rows(0)("Amount7"))
            Me.Rate7 = IIf(IsDBNull(objRS.Rows(0)("Rate7")), 0, objRS.Rows(0)("Rate7"))
            Me.Amount8 = IIf(IsDBNull(objRS.Rows(0)("Amount8")), 0, objRS.Rows(0)("Amount8"))
            Me.Rate8 = IIf(IsDBNull(objRS.Rows(0)("Rate8")), 0, objRS.Rows(0)("Rate8"))
            Me.Amount9 = IIf(IsDBNull(objRS.Rows(0)("Amount9")), 0, objRS.Rows(0)("Amount9"))
            Me.Rate9 = IIf(IsDBNull(objRS.Rows(0)("Rate9")), 0, objRS.Rows(0)("Rate9"))
            Me.Amount10 = IIf(IsDBNull(objRS.Rows(0)("Amount10")), 0, objRS.Rows(0)("Amount10"))
            Me.Rate10 = IIf(IsDBNull(objRS.Rows(0)("Rate10")), 0, objRS.Rows(0)("Rate10"))
            Me.Rate10 = IIf(IsDBNull(objRS.Rows(0)("Rate10")), 0, objRS.Rows(0)("Rate10"))

            ' The flag columns also map DBNull to 0.
            Me.Saving = IIf(IsDBNull(objRS.Rows(0)("Saving")), 0, objRS.Rows(0)("Saving"))
            Me.currentt = IIf(IsDBNull(objRS.Rows(0)("currentt")), 0, objRS.Rows(0)("currentt"))
            Me.Staff = IIf(IsDBNull(objRS.Rows(0)("Staff")), 0, objRS.Rows(0)("Staff"))
            Me.SeniorCitizen = IIf(IsDBNull(objRS.Rows(0)("SeniorCitizen")), 0, objRS.Rows(0)("SeniorCitizen"))
            Me.IslamicBanking = IIf(IsDBNull(objRS.Rows(0)("IslamicBanking")), 0, objRS.Rows(0)("IslamicBanking"))


            objRS = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties, and does nothing
    ''' when the table is missing or empty. A zero code, amount or rate and an empty description
    ''' become DBNull, so Amount2 = 0 with Rate2 = 4.5 gives DBNull and 4.5 in the row.
    ''' </summary>
    Private Sub FillRs()
        Dim objRsRow As DataRow
        Try
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                Exit Sub
            End If

            objRsRow = rsMain.Rows(0)


            ' IIf evaluates both branches, but neither has side effects here, so only the chosen
            ' value matters.
            objRsRow("Code") = IIf(Me.Code = 0, DBNull.Value, Me.Code)
            objRsRow("Description") = IIf(Me.Description = "", DBNull.Value, Me.Description)
            ' Dates go across as they are, including DBNull or the CONSTCRENDDATE text.
            objRsRow("StartingDate") = Me.StartingDate
            objRsRow("EndingDate") = Me.EndingDate
            objRsRow("Amount1") = IIf(Me.Amount1 = 0, DBNull.Value, Me.Amount1)
            objRsRow("Rate1") = IIf(Me.Rate1 = 0, DBNull.Value, Me.Rate1)
            objRsRow("Amount2") = IIf(Me.Amount2 = 0, DBNull.Value, Me.Amount2)
            objRsRow("Rate2") = IIf(Me.Rate2 = 0, DBNull.Value, Me.Rate2)
            objRsRow("Amount3") = IIf(Me.Amount3 = 0, DBNull.Value, Me.Amount3)
            objRsRow("Rate3") = IIf(Me.Rate3 = 0, DBNull.Value, Me.Rate3)
            objRsRow("Amount4") = IIf(Me.Amount4 = 0, DBNull.Value, Me.Amount4)
            objRsRow("Rate4") = IIf(Me.Rate4 = 0, DBNull.Value, Me.Rate4)
            objRsRow("Amount5") = IIf(Me.Amount5 = 0, DBNull.Value, Me.Amount5)
            objRsRow("Rate5") = IIf(Me.Rate5 = 0, DBNull.Value, Me.Rate5)
            objRsRow("Amount6") = IIf(Me.Amount6 = 0, DBNull.Value, Me.Amount6)
            objRsRow("Rate6") = IIf(Me.Rate6 = 0, DBNull.Value, Me.Rate6)
            objRsRow("Amount7") = IIf(Me.Amount7 = 0, DBNull.Value, Me.Amount7)
            objRsRow("Rate7") = IIf(Me.Rate7 = 0, DBNull.Value, Me.Rate7)
            objRsRow("Amount8") = IIf(Me.Amount8 = 0, DBNull.Value, Me.Amount8)
            objRsRow("Rate8") = IIf(Me.Rate8 = 0, DBNull.Value, Me.Rate8)
            objRsRow("Amount9") = IIf(Me.Amount9 = 0, DBNull.Value, Me.Amount9)
            objRsRow("Rate9") = IIf(Me.Rate9 = 0, DBNull.Value, Me.Rate9)
            objRsRow("Amount10") = IIf(Me.Amount10 = 0, DBNull.Value, Me.Amount10)
            objRsRow("Rate10") = IIf(Me.Rate10 = 0, DBNull.Value, Me.Rate10)
            ' Comparing an Integer or Short with Nothing is the same as comparing it with 0, so
            ' each branch gives the same number and these flags are stored as their plain values.
            objRsRow("Saving") = IIf(Me.Saving = Nothing, 0, Me.Saving)
            objRsRow("currentt") = IIf(Me.currentt = Nothing, 0, Me.currentt)
            objRsRow("Staff") = IIf(Me.Staff = Nothing, 0, Me.Staff)
            objRsRow("SeniorCitizen") = IIf(Me.SeniorCitizen = Nothing, 0, Me.SeniorCitizen)
            objRsRow("IslamicBanking") = Me.IslamicBanking
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the pattern with this code and start date into rsMain. It returns True and fills the
    ''' properties only when a row comes back; otherwise it returns False and leaves the properties
    ''' as they were. rsMain is replaced in both cases, so a later save works on the newly returned
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByVal intPatternCd As Short, ByVal vStartDate As Date) As Boolean
        Dim objData As dCreditRatePattern
        Try
            objData = New dCreditRatePattern
            rsMain = objData.GetRecord(intPatternCd, vStartDate, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the data layer's table for this pattern code without touching rsMain or the
    ''' properties.
    ''' </summary>
    Public Function GetAllRecordForPatternNo(ByVal intPatternCd As Short) As DataTable
        Dim objData As dCreditRatePattern
        Try
            objData = New dCreditRatePattern
            GetAllRecordForPatternNo = objData.GetAllRecordForPatternNo(intPatternCd, "")

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAllRecordForPatternNo", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Saves the current properties through the data layer and returns its Boolean result. For an
    ''' insert, or when nothing has been loaded, it first reloads rsMain and appends a new row. When
    ''' AddEdit is Update it records field-level history before the row is overwritten, and an
    ''' insert also adds one creation history entry.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dCreditRatePattern
        Dim rsTemp As DataTable
        Dim tmpStartDate As Object
        Dim tmpCode As Integer

        Try
            objData = New dCreditRatePattern

            ' GetRecord(0, Nothing) replaces the empty table just created with whatever the data
            ' layer returns for code 0 and the default Date value, so the appended row takes that
            ' table's columns. If that lookup returns a row, FillProperties also overwrites the
            ' current properties.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, Nothing)
                ' Set after the reload so the new record is open-ended, whatever the reload left
                ' in EndingDate.
                Me.EndingDate = CONSTCRENDDATE
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                rsTemp = GetList()
                With rsTemp.DefaultView
                    .Sort = "StartingDate"
                    If .Count > 0 Then
                        tmpCode = .Item(.Count - 1).Item("Code")
                        tmpStartDate = .Item(.Count - 1).Item("StartingDate")
                    End If
                    .Dispose()
                End With
                rsTemp.Dispose()
                rsTemp = Nothing
            End If

            ' RecordChanges must come before FillRs because it compares the row as loaded with the
            ' edited properties, and after FillRs there is nothing left to compare.
            ' UpdateDateAndRateChange sets blnDateChange to skip this step, since that path writes
            ' its own history entries.
            If Me.AddEdit = EnumClass.DataUpdateEnum.Update Then
                If Not blnDateChange Then RecordChanges()
            End If

            FillRs()
            ' The data layer saves whatever rsMain holds, and its result becomes the return value.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    Dim obj As New bCreditRatePattern
                    obj = Nothing
                End If
            End If

            ' The creation entry uses branch 9999 and the pattern code both as key and in its
            ' text. It is written for any insert that reaches this step, whatever the save
            ' returned.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Call ADDChangeHistory(9999, "CreditRatePattern", "Code", Me.Code, "New Credit Rate Patterh " & Me.Code, Me.Code, 0, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.Code, 0, Me.StartingDate, Nothing, 0)
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            objData = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Same loading rule as GetRecord, but it passes an effective date instead of an exact start
    ''' date. UpdateDateAndRateChange uses the same data layer call to find the record to close.
    ''' </summary>
    Public Function GetRecordByConditional(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Date) As Boolean
        Dim objData As dCreditRatePattern

        Try

            objData = New dCreditRatePattern
            rsMain = objData.GetRecordByConditional(intPatternCd, vEffectiveFrom)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByConditional = True
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByConditional", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function

    Public Function MarkSetComplete() As Boolean

    End Function

    ''' <summary>
    ''' Passes custId, which is 0 by default, to the data layer and returns its table;
    ''' InsertUpdateRecord calls this and sorts the result by StartingDate.
    ''' </summary>
    Public Function GetList(Optional ByVal custId As Long = 0) As DataTable
        Dim objData As dCreditRatePattern
        Try
            objData = New dCreditRatePattern
            GetList = objData.GetList(custId)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's Short result unchanged.
    ''' </summary>
    Public Function GetCreditPatternCompWithCust() As Short
        Dim objData As New dCreditRatePattern
        Try
            GetCreditPatternCompWithCust = objData.GetCreditPatternCompWithCust()

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCreditPatternCompWithCust", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Returns the data layer's table for this category unchanged.
    ''' </summary>
    Public Function GetListForCreditPattern(ByVal category As Short) As DataTable
        Dim objData As New dCreditRatePattern
        Try
            GetListForCreditPattern = objData.GetListForCreditPattern(category)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForCreditPattern", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Starts a new version of pattern intPatternCd from vEffectiveFrom. It finds the record in
    ''' force on that date, sets its EndingDate to the day before and saves it, then inserts the
    ''' current properties as a record running from vEffectiveFrom to CONSTCRENDDATE. For example,
    ''' an effective date of 15 March closes the old record on 14 March. It returns True only when
    ''' both saves succeed, and False when no record is found.
    ''' </summary>
    Public Function UpdateDateAndRateChange(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As dCreditRatePattern
        Dim rsTemp As DataTable
        Dim blnDone As Boolean
        Dim vDateTime As Object
        Dim objRun As bRunningNumbers
        Try
            objData = New dCreditRatePattern

            rsTemp = objData.GetRecordByConditional(intPatternCd, vEffectiveFrom)
            If rsTemp.Rows.Count > 0 Then
                ' History is written only when the ending date differs. Both sides are compared as
                ' text, so the stored value and the computed day-before count as equal only when
                ' they format identically.
                If rsTemp.Rows(0).Item("EndingDate") & "" <> DateAdd(DateInterval.Day, -1, CDate(vEffectiveFrom)) & "" Then
                    bDataChanged = True
                    ' Takes a new batch number only when the instance has none, so entries from a
                    ' following save can share it.
                    If iBatchID = 0 Then
                        objRun = New bRunningNumbers
                        Me.iBatchID = objRun.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
                        objRun = Nothing
                    End If

                    ' The working date and the history entry use branch 9999 here, not BranchCode.
                    vDateTime = Me.FetchWorkingDate(9999)
                    objHist = New bChangeHistory
                    Call objHist.AddChanges(9999, iBatchID, "CreditRatePattern", "EndingDate", rsTemp.Rows(0).Item("EndingDate") & "", "Old Ending Date : " & rsTemp.Rows(0).Item("EndingDate") & "", DateAdd(DateInterval.Day, -1, CDate(vEffectiveFrom)) & "", "New Ending Date : " & DateAdd(DateInterval.Day, -1, CDate(vEffectiveFrom)) & "", rsTemp.Rows(0).Item("Code"), 0, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, System.DBNull.Value, rsTemp.Rows(0).Item("Code"), 0, Nothing, Nothing)
                End If
                ' The old record gets the new ending date and is saved whether or not a history
                ' entry was written.
                rsTemp.Rows(0).Item("EndingDate") = DateAdd(DateInterval.Day, -1, CDate(vEffectiveFrom))
                UpdateDateAndRateChange = objData.InsertUpdateRecord(rsTemp)
                If UpdateDateAndRateChange Then
                    ' The instance's current properties become the new version; blnDateChange
                    ' stops InsertUpdateRecord from comparing them against the reloaded table.
                    Me.StartingDate = vEffectiveFrom
                    Me.EndingDate = CONSTCRENDDATE
                    blnDateChange = True
                    UpdateDateAndRateChange = Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    If UpdateDateAndRateChange Then
                        blnDone = True
                    End If
                End If

            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateDateAndRateChange", gModuleName)
        End Try
        ' blnDone decides the result, so a missing record or a failed save returns False. Errors
        ' never reach this point because the Catch rethrows them.
        UpdateDateAndRateChange = blnDone
    End Function

    ''' <summary>
    ''' Passes the working date to the data layer unchanged and returns its list.
    ''' </summary>
    Public Function GetValidPatternList(ByVal vrWorkingDate As Object) As DataTable
        Dim objData As dCreditRatePattern
        Try
            objData = New dCreditRatePattern
            GetValidPatternList = objData.GetValidPatternList(vrWorkingDate)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetValidPatternList", gModuleName)

        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetValidPatternList, but it also passes pSavCur, custId and the IslamicBanking flag;
    ''' the last two default to 0.
    ''' </summary>
    Public Function GetValidPatternListSavCurr(ByVal vrWorkingDate As Object, ByVal pSavCur As Integer, Optional ByVal custId As Long = 0, Optional ByVal IslamicBanking As Long = 0) As DataTable
        Dim objData As dCreditRatePattern
        Try
            objData = New dCreditRatePattern
            GetValidPatternListSavCurr = objData.GetValidPatternListSavCurr(vrWorkingDate, pSavCur, custId, IslamicBanking)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetValidPatternList", gModuleName)

        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the table is Nothing, empty, or has a DBNull description. CShort throws for
    ''' text that is not a number or is outside the Short range, and that error is wrapped by
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetDescForPatternNo(ByVal pPatternId As String) As String

        Dim objData As dCreditRatePattern
        Dim objRS As DataTable
        Try
            objData = New dCreditRatePattern
            objRS = objData.GetDescForPatternNo(CShort(pPatternId), "")
            GetDescForPatternNo = ""
            If objRS Is Nothing Then Exit Function
            If objRS.Rows.Count <> 0 Then
                GetDescForPatternNo = IIf(IsDBNull(objRS.Rows(0)("Description")), "", objRS.Rows(0)("Description"))
            End If


        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetValidPatternList", gModuleName)

        Finally
            objRS = Nothing
            objData = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Compares row 0 of rsMain, which still holds the stored values, with the current properties.
    ''' It queues one change history entry per differing column, all under iBatchID and the working
    ''' date of BranchCode. Each entry carries the old and new values as text and as labelled
    ''' descriptions, and any difference sets bDataChanged. rsMain must have a row, and this must
    ''' run before FillRs overwrites it.
    ''' </summary>
    Private Sub RecordChanges()
        Dim vDateTime As Object
        Dim vParentCode As Short
        Dim vDescription As String
        Dim vEffectiveFrom As Object
        Dim vEffectiveTo As Object
        Dim dAmount1 As Decimal
        Dim drate1 As Decimal
        Dim drate2 As Decimal
        Dim drate3 As Decimal
        Dim drate4 As Decimal
        Dim drate5 As Decimal
        Dim drate6 As Decimal
        Dim drate7 As Decimal
        Dim drate8 As Decimal
        Dim drate9 As Decimal
        Dim drate10 As Decimal
        Dim dAmount2 As Decimal
        Dim dAmount3 As Decimal
        Dim dAmount4 As Decimal
        Dim dAmount5 As Decimal
        Dim dAmount6 As Decimal
        Dim dAmount7 As Decimal
        Dim dAmount8 As Decimal
        Dim dAmount9 As Decimal
        Dim dAmount10 As Decimal
        Dim InSaving As Integer
        Dim Incurrentt As Integer
        Dim InStaff1 As Short
        Dim InSeniorCitizen As Short
        Dim InIslamicBanking As Short
        Dim objRun As bRunningNumbers

        Try
            ' The batch number is fetched once and kept on the instance, so every entry of this
            ' run shares it.
            If Me.iBatchID = 0 Then
                objRun = New bRunningNumbers
                Me.iBatchID = objRun.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            ' Reuses a writer left from earlier; the Finally block releases it after each run.
            If objHist Is Nothing Then objHist = New bChangeHistory
            vDateTime = Me.FetchWorkingDate(Me.BranchCode)

            With rsMain
                ' DBNull maps to the same defaults FillProperties uses, so a null column that was
                ' never edited compares equal to its property; only the two dates map to an empty
                ' string instead.
                vParentCode = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
                vDescription = IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
                vEffectiveFrom = IIf(IsDBNull(.Rows(0)("StartingDate")), "", .Rows(0)("StartingDate"))
                vEffectiveTo = IIf(IsDBNull(.Rows(0)("EndingDate")), "", .Rows(0)("EndingDate"))
                drate1 = IIf(IsDBNull(.Rows(0)("Rate1")), 0, .Rows(0)("Rate1"))
                drate2 = IIf(IsDBNull(.Rows(0)("Rate2")), 0, .Rows(0)("Rate2"))
                drate3 = IIf(IsDBNull(.Rows(0)("Rate3")), 0, .Rows(0)("Rate3"))
                drate4 = IIf(IsDBNull(.Rows(0)("Rate4")), 0, .Rows(0)("Rate4"))
                drate5 = IIf(IsDBNull(.Rows(0)("Rate5")), 0, .Rows(0)("Rate5"))
                drate6 = IIf(IsDBNull(.Rows(0)("Rate6")), 0, .Rows(0)("Rate6"))
                drate7 = IIf(IsDBNull(.Rows(0)("Rate7")), 0, .Rows(0)("Rate7"))
                drate8 = IIf(IsDBNull(.Rows(0)("Rate8")), 0, .Rows(0)("Rate8"))
                drate9 = IIf(IsDBNull(.Rows(0)("Rate9")), 0, .Rows(0)("Rate9"))
                drate10 = IIf(IsDBNull(.Rows(0)("Rate10")), 0, .Rows(0)("Rate10"))
                dAmount1 = IIf(IsDBNull(.Rows(0)("amount1")), 0, .Rows(0)("amount1"))
                dAmount2 = IIf(IsDBNull(.Rows(0)("amount2")), 0, .Rows(0)("amount2"))
                dAmount3 = IIf(IsDBNull(.Rows(0)("amount3")), 0, .Rows(0)("amount3"))
                dAmount4 = IIf(IsDBNull(.Rows(0)("amount4")), 0, .Rows(0)("amount4"))
                dAmount5 = IIf(IsDBNull(.Rows(0)("amount5")), 0, .Rows(0)("amount5"))
                dAmount6 = IIf(IsDBNull(.Rows(0)("amount6")), 0, .Rows(0)("amount6"))
                dAmount7 = IIf(IsDBNull(.Rows(0)("amount7")), 0, .Rows(0)("amount7"))
                dAmount8 = IIf(IsDBNull(.Rows(0)("amount8")), 0, .Rows(0)("amount8"))
                dAmount9 = IIf(IsDBNull(.Rows(0)("amount9")), 0, .Rows(0)("amount9"))
                dAmount10 = IIf(IsDBNull(.Rows(0)("amount10")), 0, .Rows(0)("amount10"))
                InSaving = IIf(IsDBNull(.Rows(0)("Saving")), 0, .Rows(0)("Saving"))
                Incurrentt = IIf(IsDBNull(.Rows(0)("currentt")), 0, .Rows(0)("currentt"))
                InStaff1 = IIf(IsDBNull(.Rows(0)("Staff")), 0, .Rows(0)("Staff"))
                InSeniorCitizen = IIf(IsDBNull(.Rows(0)("SeniorCitizen")), 0, .Rows(0)("SeniorCitizen"))
                InIslamicBanking = IIf(IsDBNull(.Rows(0)("IslamicBanking")), 0, .Rows(0)("IslamicBanking"))

                ' Old and new values are turned into text with & "", and each entry is keyed on
                ' the new code and StartingDate.
                If vParentCode <> Me.Code Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "code", vParentCode & "", "Old code: " & vParentCode, Me.Code & "", "New code : " & Me.Code, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If vDescription <> Me.Description Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Description", vDescription, "Old Description : " & vDescription, Me.Description, "New Description : " & Me.Description, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                ' Both sides are Object, so under Option Strict Off this comparison is resolved at
                ' run time.
                If vEffectiveFrom <> Me.StartingDate Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "StartingDate", vEffectiveFrom, "Old Starting Date: " & vEffectiveFrom, Me.StartingDate, "New Starting Date : " & Me.StartingDate, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If vEffectiveTo <> Me.EndingDate Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "EndingDate", vEffectiveTo, "Old Previous Rate Ending Date: " & vEffectiveTo, Me.EndingDate, "New Previous Rate Ending Date : " & Me.EndingDate, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                ' For example, a stored Rate1 of 3.5 edited to 4 adds one entry whose old text is
                ' 3.5 and new text is 4; unchanged rates add nothing.
                If drate1 <> Me.Rate1 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate1", drate1 & "", "Old Rate 1 : " & drate1, Me.Rate1 & "", "New Rate 1 : " & Me.Rate1, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate2 <> Me.Rate2 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate2", drate2 & "", "Old Rate 2 : " & drate2, Me.Rate2 & "", "New Rate 2 : " & Me.Rate2, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate3 <> Me.Rate3 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate3", drate3 & "", "Old Rate 3 : " & drate3, Me.Rate3 & "", "New Rate 3 : " & Me.Rate3, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate4 <> Me.Rate4 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate4", drate4 & "", "Old Rate 4 : " & drate4, Me.Rate4 & "", "New Rate 4 : " & Me.Rate4, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate5 <> Me.Rate5 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate5", drate5 & "", "Old Rate 5 : " & drate5, Me.Rate5 & "", "New Rate 5 : " & Me.Rate5, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate6 <> Me.Rate6 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate6", drate6 & "", "Old Rate 6 : " & drate6, Me.Rate6 & "", "New Rate 6 : " & Me.Rate6, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate7 <> Me.Rate7 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate7", drate7 & "", "Old Rate 7 : " & drate7, Me.Rate7 & "", "New Rate 7 : " & Me.Rate7, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate8 <> Me.Rate8 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate8", drate8 & "", "Old Rate 8 : " & drate8, Me.Rate8 & "", "New Rate 8 : " & Me.Rate8, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate9 <> Me.Rate9 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate9", drate9 & "", "Old Rate 9 : " & drate9, Me.Rate9 & "", "New Rate 9 : " & Me.Rate9, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If drate10 <> Me.Rate10 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Rate10", drate10 & "", "Old Rate 10 : " & drate10, Me.Rate10 & "", "New Rate 10 : " & Me.Rate10, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount1 <> Me.Amount1 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount1", dAmount1 & "", "Old Amount 1 : " & dAmount1, Me.Amount1 & "", "New Amount 1 : " & Me.Amount1, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount2 <> Me.Amount2 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount2", dAmount2 & "", "Old Amount 2 : " & dAmount2, Me.Amount2 & "", "New Amount 2 : " & Me.Amount2, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount3 <> Me.Amount3 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount3", dAmount3 & "", "Old Amount 3 : " & dAmount3, Me.Amount3 & "", "New Amount 3 : " & Me.Amount3, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount4 <> Me.Amount4 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount4", dAmount4 & "", "Old Amount 4 : " & dAmount4, Me.Amount4 & "", "New Amount 4 : " & Me.Amount4, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount5 <> Me.Amount5 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount5", dAmount5 & "", "Old Amount 5 : " & dAmount5, Me.Amount5 & "", "New Amount 5 : " & Me.Amount5, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount6 <> Me.Amount6 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount6", dAmount6 & "", "Old Amount 6 : " & dAmount6, Me.Amount6 & "", "New Amount 6 : " & Me.Amount6, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount7 <> Me.Amount7 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount7", dAmount7 & "", "Old Amount 7 : " & dAmount7, Me.Amount7 & "", "New Amount 7 : " & Me.Amount7, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount8 <> Me.Amount8 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount8", dAmount8 & "", "Old Amount 8 : " & dAmount8, Me.Amount8 & "", "New Amount 8 : " & Me.Amount8, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount9 <> Me.Amount9 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount9", dAmount9 & "", "Old Amount 9 : " & dAmount9, Me.Amount9 & "", "New Amount 9 : " & Me.Amount9, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If dAmount10 <> Me.Amount10 Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Amount10", dAmount10 & "", "Old Amount 10 : " & dAmount10, Me.Amount10 & "", "New Amount 10 : " & Me.Amount10, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                ' The flag columns follow the same pattern with their Integer or Short locals.
                If InSaving <> Me.Saving Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Saving", InSaving & "", "Old Saving : " & InSaving, Me.Saving & "", "New Saving : " & Me.Saving, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If Incurrentt <> Me.currentt Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "currentt", Incurrentt & "", "Old currentt : " & Incurrentt, Me.currentt & "", "New currentt : " & Me.currentt, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If InStaff1 <> Me.Staff Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "Staff", InStaff1 & "", "Old Staff : " & InStaff1, Me.Staff & "", "New Staff : " & Me.Staff, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
                If InSeniorCitizen <> Me.SeniorCitizen Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "SeniorCitizen", InSeniorCitizen & "", "Old SeniorCitizen : " & InSeniorCitizen, Me.SeniorCitizen & "", "New SeniorCitizen : " & Me.SeniorCitizen, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If

                If InIslamicBanking <> Me.IslamicBanking Then
                    bDataChanged = True
                    Call objHist.AddChanges(Me.BranchCode, iBatchID, "CreditRatePattern", "IslamicBanking", InIslamicBanking & "", "Old IslamicBanking : " & InIslamicBanking, Me.IslamicBanking & "", "New IslamicBanking : " & Me.IslamicBanking, Me.Code, Me.Code, vDateTime, Me.lngUserID, Me.lngUserID, 1, Me.CorrectedNode, Me.StartingDate, Me.Code, 0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            ' Releasing objHist means the next run creates a new writer, while iBatchID stays on
            ' the instance.
            objHist = Nothing
            objRun = Nothing
        End Try
    End Sub

End Class
