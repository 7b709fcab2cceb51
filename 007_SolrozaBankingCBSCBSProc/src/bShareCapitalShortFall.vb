' Loads, saves and lists share capital shortfall settings, each row keyed by a pattern number and
' a from/to limit pair. GetRecord fetches a row through dShareCapitalShortFall into rsMain, and
' FillProperties copies its columns into the properties. InsertUpdateRecord does the reverse:
' FillRs writes the properties into dr, and the whole table is saved through the same data class.
' rsMain and dr are shared across these calls, so an Update works on whatever row 0 of rsMain
' holds. RecordChanges logs field-level differences before an Update, and a single history entry
' is written after an Insert.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bShareCapitalShortFall

    Inherits BusinessCommon
    ''' <summary>
    ''' Row that FillProperties reads from and FillRs writes to. FillProperties and
    ''' InsertUpdateRecord point it at a row of rsMain.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' The operator, node and branch values below are passed unchanged into every change-history
    ''' entry made by this class.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' A value of 0 is replaced with 9999 before history is written, and the replacement stays in
    ''' this field for later calls.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bShareCapitalShortFall"


    ' local copy
    Private mvarPatternNo As Short
    Private mvarLimitFrom As Decimal 'local copy
    Private mvarLimitTo As Decimal 'local copy
    Private mvarMinimum As Decimal 'local copy
    Private mvarPercentage As Decimal 'local copy
    Private mvarDirect As Decimal 'local copy
    Private mvarShareAmountRoundOff As Decimal
    ''' <summary>
    ''' A new number is drawn on each RecordChanges call, and every entry from that call shares it.
    ''' </summary>
    Dim iBatchID As Integer 'The identification of the modification batch
    ''' <summary>
    ''' Set to True by RecordChanges whenever any compared column differs.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Table from the last GetRecord or reload by key. Rows(0) is treated as the current record.
    ''' </summary>
    Private rsMain As DataTable


    Public Property PatternNo() As Short
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As Short)
            mvarPatternNo = Value
        End Set
    End Property

    Public Property LIMITFROM() As Decimal
        Get
            LIMITFROM = mvarLimitFrom
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitFrom = Value
        End Set
    End Property

    Public Property LIMITTO() As Decimal
        Get
            LIMITTO = mvarLimitTo
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitTo = Value
        End Set
    End Property

    Public Property Minimum() As Decimal
        Get
            Minimum = mvarMinimum
        End Get
        Set(ByVal Value As Decimal)
            mvarMinimum = Value
        End Set
    End Property

    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property

    Public Property DIRECT() As Decimal
        Get
            DIRECT = mvarDirect
        End Get
        Set(ByVal Value As Decimal)
            mvarDirect = Value
        End Set
    End Property

    Public Property ShareAmountRoundOff() As Decimal
        Get
            ShareAmountRoundOff = mvarShareAmountRoundOff
        End Get
        Set(ByVal Value As Decimal)
            mvarShareAmountRoundOff = Value
        End Set
    End Property

    ''' <summary>
    ''' Always reads row 0, so it fails if rsMain is empty. A DBNull column becomes 0, and Option
    ''' Strict Off lets the Object values convert implicitly to Short and Decimal.
    ''' </summary>
    Private Sub FillProperties()
        Try
            '--- Fill properties from recordset

            dr = rsMain.Rows(0)


            PatternNo = IIf(IsDBNull(dr("PatternNo")), 0, dr("PatternNo"))
            LIMITFROM = IIf(IsDBNull(dr("LimitFrom")), 0, dr("LimitFrom"))
            LIMITTO = IIf(IsDBNull(dr("LimitTo")), 0, dr("LimitTo"))
            Minimum = IIf(IsDBNull(dr("Minimum")), 0, dr("Minimum"))
            Percentage = IIf(IsDBNull(dr("Percentage")), 0, dr("Percentage"))
            DIRECT = IIf(IsDBNull(dr("Direct")), 0, dr("Direct"))
            ' Writes the backing field directly, which has the same effect as setting
            ' ShareAmountRoundOff.
            mvarShareAmountRoundOff = IIf(IsDBNull(dr("RoundOff")), 0, dr("RoundOff"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties into the row held in dr. InsertUpdateRecord sets it to row 0 on Update
    ''' and to the row just added on Insert.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr("PatternNo") = PatternNo
            dr("LimitFrom") = LIMITFROM
            dr("LimitTo") = LIMITTO
            dr("Minimum") = Minimum
            dr("Percentage") = Percentage
            dr("Direct") = DIRECT
            dr("RoundOff") = mvarShareAmountRoundOff

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a row is found. With no row it returns the default False and leaves
    ''' the properties untouched, but rsMain still holds the empty table. A later Update would then
    ''' fail on Rows(0).
    ''' </summary>
    Public Function GetRecord(ByRef mPatternNo As Short, ByRef mLimitFrom As Double, ByRef mLimitTo As Double) As Boolean

        Try

            ' The limits are passed as Double here, while the properties hold Decimal.
            rsMain = New dShareCapitalShortFall().GetRecord(mPatternNo, mLimitFrom, mLimitTo, Nothing)

            If rsMain.Rows.Count <> 0 Then

                FillProperties()
                GetRecord = True

            End If


            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. For Update, rsMain must already hold a row at index 0,
    ''' either from GetRecord or from the reload by the current key.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As dShareCapitalShortFall
        Dim mvBook As Boolean

        Try
            objData = New dShareCapitalShortFall

            'Resync record if not available


            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' On Insert, rsMain is reloaded by key so the next line has a table to add the new
                ' row to. The table is loaded directly, so the properties stay as the caller set
                ' them.
                rsMain = objData.GetRecord(PatternNo, CDbl(LIMITFROM), CDbl(LIMITTO), Nothing)
            End If

            ' The blank row is added to the table before FillRs fills it, so the save call
            ' receives it as a new row.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)

            Else
                ' Any mode other than Insert edits the first row in place.
                dr = rsMain.Rows(0)
            End If

            ' This must run before FillRs. It compares the stored values in row 0 with the
            ' properties, and once FillRs has copied the properties into the row, every comparison
            ' would be equal and nothing would be logged.
            If UpdateMode = DataUpdateEnum.Update Then
                RecordChanges()
            End If

            FillRs()

            ' Persists the whole table. The Boolean result becomes this function's return value.
            mvBook = objData.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 into the properties and moves dr back to that row.
            FillProperties()

            ' An Insert produces one history entry that records the new pattern number and its
            ' limits, not one entry per field.
            If UpdateMode = DataUpdateEnum.Insert Then

                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If

                'Record Changes
                ADDChangeHistory(CorrectedBranchCode, "ShareCapitalShortFall", "PatternNo", PatternNo, "New PatternNo " & PatternNo, _
                PatternNo, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, LIMITFROM, LIMITTO, Nothing, Nothing, 0)

            End If

            objData = Nothing

            If mvBook Then

            End If

            InsertUpdateRecord = mvBook

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the data class's full list straight through, wrapping any error with this module's
    ''' name.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim rsTemp As DataTable

            rsTemp = New dShareCapitalShortFall().GetList()

            Return rsTemp

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try
    End Function
    ''' <summary>
    ''' Same as GetList, but limited to rows with the given pattern number.
    ''' </summary>
    Public Function GetListByPatternNo(ByVal mPatternNo As Short) As DataTable
        Try
            Dim rsTemp As DataTable

            rsTemp = New dShareCapitalShortFall().GetListByPatternNo(mPatternNo)

            Return rsTemp

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByPatternNo", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Checks seven columns of row 0 against the matching property values. For each column that
    ''' differs, it adds one AddChanges entry with the old and new values and matching labels, all
    ''' stamped with the same batch ID, working date, operator and node.
    ''' </summary>
    Private Sub RecordChanges()
        '--- STEP 4 : Record Changes to MODIFIED database
        'The changes can be stored either in the database itself or in a different,
        'parallel database. The physical storage is performed in the bChangeHistory class.
        Try
            Dim vWorkingDate As Object
            Dim objChangeHistory As bChangeHistory

            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            ' The working date is looked up for the branch after the 0-to-9999 substitution.
            vWorkingDate = FetchWorkingDate(CorrectedBranchCode)

            ' A batch number is drawn even if no column turns out to differ.
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain

                objChangeHistory = New bChangeHistory()

                ' Pattern number is compared as a Short and the remaining columns as Decimal,
                ' using the base class converters.
                If GetShortValue(rsMain.Rows(0).Item("PatternNo")) <> PatternNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "PatternNo", GetShortValue(rsMain.Rows(0).Item("PatternNo")), "Old PatternNo : " & GetShortValue(rsMain.Rows(0).Item("PatternNo")), PatternNo, "New PatternNo: " & PatternNo, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If


                If GetDecimalValue(rsMain.Rows(0).Item("LimitFrom")) <> LIMITFROM Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "LimitFrom", GetDecimalValue(rsMain.Rows(0).Item("LimitFrom")), "Old LimitFrom : " & GetDecimalValue(rsMain.Rows(0).Item("LimitFrom")), LIMITFROM, "New LimitFrom: " & LIMITFROM, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("LimitTo")) <> LIMITTO Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "LimitTo", GetDecimalValue(rsMain.Rows(0).Item("LimitTo")), "Old LimitTo : " & GetDecimalValue(rsMain.Rows(0).Item("LimitTo")), LIMITTO, "New LimitTo: " & LIMITTO, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("Minimum")) <> Minimum Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "Minimum", GetDecimalValue(rsMain.Rows(0).Item("Minimum")), "Old Minimum : " & GetDecimalValue(rsMain.Rows(0).Item("Minimum")), Minimum, "New Minimum: " & Minimum, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If

                ' For example, a stored Percentage of 2.5 with the property set to 3 adds one
                ' entry with old value 2.5, the text "Old Percentage : 2.5", new value 3 and "New
                ' Percentage: 3".
                If GetDecimalValue(rsMain.Rows(0).Item("Percentage")) <> Percentage Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "Percentage", GetDecimalValue(rsMain.Rows(0).Item("Percentage")), "Old Percentage : " & GetDecimalValue(rsMain.Rows(0).Item("Percentage")), Percentage, "New Percentage: " & Percentage, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("Direct")) <> DIRECT Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "Direct", GetDecimalValue(rsMain.Rows(0).Item("Direct")), "Old Direct : " & GetDecimalValue(rsMain.Rows(0).Item("Direct")), DIRECT, "New Direct: " & DIRECT, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If

                ' RoundOff is compared against the backing field, which holds the same value that
                ' ShareAmountRoundOff returns.
                If GetDecimalValue(rsMain.Rows(0).Item("RoundOff")) <> mvarShareAmountRoundOff Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "ShareCapitalShortFall", "RoundOff", GetDecimalValue(rsMain.Rows(0).Item("RoundOff")), "Old RoundOff : " & GetDecimalValue(rsMain.Rows(0).Item("RoundOff")), mvarShareAmountRoundOff, "New RoundOff: " & mvarShareAmountRoundOff, PatternNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, LIMITFROM, LIMITTO, Nothing, Nothing)
                End If

            End With

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
