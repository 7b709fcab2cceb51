' Keeps one row of the ChargesSubPatternSTaxMst table, keyed by a charges pattern number and a
' sub-pattern number, as typed properties that a form can edit. GetRecord loads the row through
' dChargesSubPatternSTaxMst into rsMain. It then copies the row into the properties with
' FillProperties and resolves display descriptions with FillOtherProperties. InsertUpdateRecord
' reverses the path: on update it first logs each changed field to change history by comparing
' rsMain's stored row with the properties, then FillRs writes the properties back into that row
' and the data class saves the table. An insert instead adds a row and logs one history entry for
' the new pattern number.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.DBCommon
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon


''' <summary>
''' Callers set LastCorrectionOpr and CorrectedNode before InsertUpdateRecord, because both go into
''' every change-history entry it writes.
''' </summary>
Public Class bChargesSubPatternSTaxMst
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so rethrown errors name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesSubPatternSTaxMst"

    ' local variables to hold property values
    Private mvarChargesPatNo As String
    Private mvarChargesSubPatNo As String
    Private mvarSTaxCode As Integer
    Private mvarSTaxPatCode As Integer
    Private mvarTaxCalcInd As Short
    Private mvarStatus As Short

    ''various fields required by the FormView1
    Public DispTaxCodeDescr As String
    ''' <summary>
    ''' Both display fields are reset to empty and refilled on every successful GetRecord. They stay
    ''' empty when the tax code has no tax master record.
    ''' </summary>
    Public DispTaxPatCodeDescr As String

    ''' <summary>
    ''' Holds the table last returned by the data class. FillProperties, FillRs and RecordChanges
    ''' work only on its first row, so GetRecord or InsertUpdateRecord must set it before any of
    ''' them runs.
    ''' </summary>
    Private rsMain As DataTable
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Set by RecordChanges to a fresh batch number, so all history entries from one update share
    ''' it.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Passed as both operator arguments of every history entry written by this class.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    Public CorrectedNode As Integer

    Public Property ChargesPatNo() As String
        Get
            ChargesPatNo = mvarChargesPatNo
        End Get
        Set(ByVal Value As String)
            mvarChargesPatNo = Value
        End Set
    End Property
    Public Property ChargesSubPatNo() As String
        Get
            ChargesSubPatNo = mvarChargesSubPatNo
        End Get
        Set(ByVal Value As String)
            mvarChargesSubPatNo = Value
        End Set
    End Property
    Public Property STaxCode() As Integer
        Get
            STaxCode = mvarSTaxCode
        End Get
        Set(ByVal Value As Integer)
            mvarSTaxCode = Value
        End Set
    End Property
    Public Property STaxPatCode() As Integer
        Get
            STaxPatCode = mvarSTaxPatCode
        End Get
        Set(ByVal Value As Integer)
            mvarSTaxPatCode = Value
        End Set
    End Property
    Public Property TaxCalcInd() As Short
        Get
            TaxCalcInd = mvarTaxCalcInd
        End Get
        Set(ByVal Value As Short)
            mvarTaxCalcInd = Value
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
    ''' <summary>
    ''' Maps DBNull to "" for the two pattern numbers and to 0 for the numeric fields, the inverse
    ''' of FillRs. For example, a stored NULL STaxCode becomes 0 here, and 0 is written back as
    ''' NULL.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Only the first row is used. An empty table makes Rows(0) throw, and the error is
                ' rethrown through LANVOVEXError.
                ChargesPatNo = IIf(IsDBNull(.Rows(0)("ChargesPatNo")), "", .Rows(0)("ChargesPatNo"))
                ChargesSubPatNo = IIf(IsDBNull(.Rows(0)("ChargesSubPatNo")), "", .Rows(0)("ChargesSubPatNo"))
                STaxCode = IIf(IsDBNull(.Rows(0)("STaxCode")), 0, .Rows(0)("STaxCode"))
                STaxPatCode = IIf(IsDBNull(.Rows(0)("STaxPatCode")), 0, .Rows(0)("STaxPatCode"))
                TaxCalcInd = IIf(IsDBNull(.Rows(0)("TaxCalcInd")), 0, .Rows(0)("TaxCalcInd"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain. The pattern numbers and tax codes turn
    ''' "" and 0 into DBNull, while TaxCalcInd and Status are stored even when they are 0. An empty
    ''' rsMain makes Rows(0) throw, and that error is rethrown.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("ChargesPatNo") = IIf(ChargesPatNo = "", System.DBNull.Value, ChargesPatNo)
                .Rows(0)("ChargesSubPatNo") = IIf(ChargesSubPatNo = "", System.DBNull.Value, ChargesSubPatNo)
                .Rows(0)("STaxCode") = IIf(STaxCode = 0, System.DBNull.Value, STaxCode)
                .Rows(0)("STaxPatCode") = IIf(STaxPatCode = 0, System.DBNull.Value, STaxPatCode)
                .Rows(0)("TaxCalcInd") = TaxCalcInd
                .Rows(0)("Status") = Status

            End With


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the data class finds at least one row. On an empty result it returns
    ''' False and leaves the properties as they were, but rsMain is still replaced with the empty
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByVal pChgPatNo As String, ByVal pChgSubPatNo As String) As Boolean
        Dim rsData As dChargesSubPatternSTaxMst = Nothing
        Try
            rsData = New dChargesSubPatternSTaxMst

            rsMain = rsData.GetRecord(pChgPatNo, pChgSubPatNo)
            If rsMain.Rows.Count() = 0 Then
            Else
                FillProperties()
                FillOtherProperties()
                GetRecord = True
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The return value is whatever the data class returns from saving rsMain.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim rsData As dChargesSubPatternSTaxMst = Nothing
        Try
            rsData = New dChargesSubPatternSTaxMst

            ' A bare DataTable has no columns, and FillRs writes by column name. GetRecord then
            ' replaces it with the table the data class returns for this pattern number and an
            ' empty sub-pattern number.
            If rsMain Is Nothing Or (UpdateMode = DataUpdateEnum.Insert) Then
                rsMain = New DataTable
                GetRecord(mvarChargesPatNo, "")
            End If

            ' Appending a blank row makes sure Rows(0) exists for FillRs when the load found no
            ' rows.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim pRow As DataRow = rsMain.NewRow

                rsMain.Rows.Add(pRow)
            End If
            ' RecordChanges must run before FillRs because it reads the old values from Rows(0).
            ' Once FillRs has overwritten that row, every comparison would match and no history
            ' would be written.
            If Not (rsMain Is Nothing) And (UpdateMode = DataUpdateEnum.Update) Then
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)

            ' An insert logs a single history entry for the pattern number under node 9999, not
            ' one entry per field.
            If UpdateMode = DataUpdateEnum.Insert Then
                ADDChangeHistory(9999, "ChargesSubPatternSTaxMst", "ChargesPatNo", _
                        ChargesPatNo, "New ChargesPatNo " & ChargesPatNo, ChargesPatNo, _
                        0, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, ChargesPatNo)
            End If
            rsData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The pattern name is looked up, from both STaxCode and STaxPatCode, only when the tax master
    ''' record for STaxCode exists. Otherwise both descriptions stay empty.
    ''' </summary>
    Private Sub FillOtherProperties()
        'This Procedure Will Take Care of Presenting The Data In Most Readable Form
        'Where it fallls short of that Objective , It will also take Care of Traslating Foreign
        '         Objective IDs to Corresponding Alphanumeric forms.
        Dim rsTaxMaster As bsTaxMaster = Nothing
        Dim rsSTPatterns As dSTaxPatterns = Nothing

        Try
            rsTaxMaster = New bsTaxMaster
            rsSTPatterns = New dSTaxPatterns
            'Initialize
            DispTaxCodeDescr = ""
            DispTaxPatCodeDescr = ""

            If rsTaxMaster.GetRecord(mvarSTaxCode) Then
                DispTaxCodeDescr = rsTaxMaster.Descr
                DispTaxPatCodeDescr = rsSTPatterns.GetPatternName(mvarSTaxCode, mvarSTaxPatCode)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillOtherProperties", gModuleName)
        Finally
            rsTaxMaster = Nothing
            rsSTPatterns = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored values from Rows(0) with the same DBNull mapping as FillProperties, so NULL
    ''' in the row counts as equal to "" or 0 in a property. Each field that differs sets
    ''' bDataChanged and adds one history entry with the old and new values, the working date of
    ''' node 9999 and ChargesPatNo as the record key. For example, changing only TaxCalcInd from 0
    ''' to 1 writes exactly one entry.
    ''' </summary>
    Private Sub RecordChanges()
        Dim dtProcessDate As Object
        Dim rsChanges As bChangeHistory
        Dim mvarOldChargesPatNo As String
        Dim mvarOldChargesSubPatNo As String
        Dim mvarOldSTaxCode As Integer
        Dim mvarOldSTaxPatCode As Integer
        Dim mvarOldTaxCalcInd As Short
        Dim mvarOldStatus As Short
        
        Dim iNodeID As Short
        Try
            ' Node 9999 is used both to fetch the working date and as the node of every entry.
            iNodeID = 9999
            dtProcessDate = FetchWorkingDate(iNodeID)


            ' Taken before any comparison, so a batch number is used up even when no field
            ' differs.
            iBatchID = GetCorrectionBatchID()
            With rsMain
                mvarOldChargesPatNo = IIf(IsDBNull(.Rows(0)("ChargesPatNo")), "", .Rows(0)("ChargesPatNo"))
                mvarOldChargesSubPatNo = IIf(IsDBNull(.Rows(0)("ChargesSubPatNo")), "", .Rows(0)("ChargesSubPatNo"))
                mvarOldSTaxCode = IIf(IsDBNull(.Rows(0)("STaxCode")), 0, .Rows(0)("STaxCode"))
                mvarOldSTaxPatCode = IIf(IsDBNull(.Rows(0)("STaxPatCode")), 0, .Rows(0)("STaxPatCode"))
                mvarOldTaxCalcInd = IIf(IsDBNull(.Rows(0)("TaxCalcInd")), 0, .Rows(0)("TaxCalcInd"))
                mvarOldStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))

                rsChanges = New bChangeHistory
                If mvarOldChargesPatNo <> ChargesPatNo Then
                    bDataChanged = True
                    rsChanges.AddChanges(iNodeID, iBatchID, _
                                         "ChargesSubPatternSTaxMst", "ChargesPatNo", mvarOldChargesPatNo, "Old ChargesPatNo : " & mvarOldChargesPatNo, _
                                         ChargesPatNo, "New ChargesPatNo : " & ChargesPatNo, ChargesPatNo, _
                                         0, dtProcessDate, LastCorrectionOpr, LastCorrectionOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, ChargesPatNo)

                End If
                If mvarOldChargesSubPatNo <> ChargesSubPatNo Then
                    bDataChanged = True
                    rsChanges.AddChanges(iNodeID, iBatchID, _
                                         "ChargesSubPatternSTaxMst", "ChargesSubPatNo", mvarOldChargesSubPatNo, "Old ChargesSubPatNo : " & mvarOldChargesSubPatNo, _
                                         ChargesSubPatNo, "New ChargesSubPatNo : " & ChargesSubPatNo, ChargesPatNo, _
                                         0, dtProcessDate, LastCorrectionOpr, LastCorrectionOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, ChargesPatNo)

                End If
                If mvarOldSTaxCode <> STaxCode Then
                    bDataChanged = True
                    rsChanges.AddChanges(iNodeID, iBatchID, _
                                         "ChargesSubPatternSTaxMst", "STaxCode", mvarOldSTaxCode, "Old STaxCode : " & mvarOldSTaxCode, _
                                         STaxCode, "New STaxCode : " & STaxCode, ChargesPatNo, _
                                         0, dtProcessDate, LastCorrectionOpr, LastCorrectionOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, ChargesPatNo)

                End If
                If mvarOldSTaxPatCode <> STaxPatCode Then
                    bDataChanged = True
                    rsChanges.AddChanges(iNodeID, iBatchID, _
                                         "ChargesSubPatternSTaxMst", "STaxPatCode", mvarOldSTaxPatCode, "Old STaxPatCode : " & mvarOldSTaxPatCode, _
                                         STaxPatCode, "New STaxPatCode : " & STaxPatCode, ChargesPatNo, _
                                         0, dtProcessDate, LastCorrectionOpr, LastCorrectionOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, ChargesPatNo)

                End If
                If mvarOldTaxCalcInd <> TaxCalcInd Then
                    bDataChanged = True
                    rsChanges.AddChanges(iNodeID, iBatchID, _
                                         "ChargesSubPatternSTaxMst", "TaxCalcInd", mvarOldTaxCalcInd, "Old TaxCalcInd : " & mvarOldTaxCalcInd, _
                                         TaxCalcInd, "New TaxCalcInd : " & TaxCalcInd, ChargesPatNo, _
                                         0, dtProcessDate, LastCorrectionOpr, LastCorrectionOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, ChargesPatNo)

                End If
                If mvarOldStatus <> Status Then
                    bDataChanged = True
                    rsChanges.AddChanges(iNodeID, iBatchID, _
                                         "ChargesSubPatternSTaxMst", "Status", mvarOldStatus, "Old Status : " & mvarOldStatus, _
                                         Status, "New Status : " & Status, ChargesPatNo, _
                                         0, dtProcessDate, LastCorrectionOpr, LastCorrectionOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, ChargesPatNo)

                End If


            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the next ChangeHistoryBatchID running number, and each call consumes one.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim rsRunNo As New bRunningNumbers

        Try


            GetCorrectionBatchID = rsRunNo.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function

End Class
