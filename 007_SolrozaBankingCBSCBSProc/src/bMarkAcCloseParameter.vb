' Holds the account-close parameters for one account type and currency: counts of inward and
' outward cheque returns and a minimum-balance-not-maintained figure. GetRecord loads a row from
' dMarkAcCloseParameter into rsMain and copies it into the properties. Callers then change the
' properties and call InsertUpdateRecord, which writes them back to row 0 and saves the table. An
' update must follow a GetRecord on the same instance, because row 0 supplies both the old values
' for change history and the row that is saved. An insert logs one change-history entry, and an
' update logs one entry per changed count under a shared batch ID.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Data.dbTransactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bMarkAcCloseParameter
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMarkAcCloseParameter"

#Region "Variable Declarations"

    ''' <summary>
    ''' Backing fields for the public properties; FillProperties and FillRs move them to and from
    ''' rsMain's row 0.
    ''' </summary>
    Private mvarAcType As Integer
    Private mvarCurrency As String
    Private mvarNoofInwardChqRtn As Integer
    Private mvarNoofOutwardChqrtn As Integer
    Private mvarMinimumBalNotMaintained As Integer
    ''' <summary>
    ''' Batch number drawn in RecordChanges from bRunningNumbers, so every field change logged in
    ''' one update shares it.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges when any compared count differs from the stored value.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Operator and node numbers that the caller sets before saving; they are passed into every
    ''' change-history entry this class writes.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
#End Region

    ''' <summary>
    ''' Table from the data layer; row 0 is the record this instance reads from and writes to.
    ''' </summary>
    Dim rsMain As DataTable
    Public ErrorStr As String

#Region "Public Property Definitions"

    Public Property AcType() As Integer
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Integer)
            mvarAcType = Value
        End Set
    End Property


    Public Property Currency() As String
        Get
            Currency = mvarCurrency
        End Get
        Set(ByVal Value As String)
            mvarCurrency = Value
        End Set
    End Property

    Public Property NoofInwardChqRtn() As Integer
        Get
            NoofInwardChqRtn = mvarNoofInwardChqRtn
        End Get
        Set(ByVal Value As Integer)
            mvarNoofInwardChqRtn = Value
        End Set
    End Property
    Public Property NoofOutwardChqrtn() As Integer
        Get
            NoofOutwardChqrtn = mvarNoofOutwardChqrtn
        End Get
        Set(ByVal Value As Integer)
            mvarNoofOutwardChqrtn = Value
        End Set
    End Property
    Public Property MinimumBalNotMaintained() As Integer
        Get
            MinimumBalNotMaintained = mvarMinimumBalNotMaintained
        End Get
        Set(ByVal Value As Integer)
            mvarMinimumBalNotMaintained = Value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Fill entity class properties with table object values
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' DBNull columns become 0 or an empty string, which are the same values FillRs
                ' turns back into DBNull, so a stored null round-trips as null. Rows(0) throws on
                ' an empty table, and the error is wrapped below.
                AcType = CInt(IIf(IsDBNull(.Rows(0).Item("Actype")), 0, .Rows(0).Item("Actype")))
                Currency = IIf(IsDBNull(.Rows(0).Item("Currency")), "", .Rows(0).Item("Currency"))

                NoofInwardChqRtn = CInt(IIf(IsDBNull(.Rows(0).Item("noofinwardchqrtn")), 0, .Rows(0).Item("noofinwardchqrtn")))
                NoofOutwardChqrtn = CInt(IIf(IsDBNull(.Rows(0).Item("noofoutwardchqrtn")), 0, .Rows(0).Item("noofoutwardchqrtn")))
                MinimumBalNotMaintained = CInt(IIf(IsDBNull(.Rows(0).Item("minimumBalNotmaitained")), 0, .Rows(0).Item("minimumBalNotmaitained")))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the Table rows with entity class properties
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Zero and empty values are stored as DBNull, so a count of 0 is never saved as a
                ' number: NoofInwardChqRtn = 0 writes DBNull, and FillProperties reads it back as
                ' 0.
                .Rows(0).Item("Actype") = IIf(AcType = 0, DBNull.Value, AcType)

                .Rows(0).Item("Currency") = IIf(Currency = "", DBNull.Value, Currency)
                .Rows(0).Item("noofinwardchqrtn") = IIf(NoofInwardChqRtn = 0, DBNull.Value, NoofInwardChqRtn)
                .Rows(0).Item("noofoutwardchqrtn") = IIf(NoofOutwardChqrtn = 0, DBNull.Value, NoofOutwardChqrtn)
                .Rows(0).Item("minimumBalNotmaitained") = IIf(MinimumBalNotMaintained = 0, DBNull.Value, MinimumBalNotMaintained)


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Load class properties with the specified Key
    ''' </summary>
    Public Function GetRecord(ByVal acType As Integer, ByVal currencyCode As String) As Boolean

        Try
            Dim objData As New dMarkAcCloseParameter
            rsMain = objData.GetRecord(acType, currencyCode)
            ' Option Strict Off lets the row count act as a Boolean: any non-zero count loads the
            ' properties and returns True. Zero rows fall through to the default False, and the
            ' properties keep their previous values.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Inserts or Updates the record depending on the mode
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As New dMarkAcCloseParameter
        Dim i As Integer

        Try

            ' A fresh instance has no table yet; for an insert, GetRecord just below replaces it.
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain for the empty key so that NewRow is built from the data layer's
                ' columns.
                GetRecord(0, "")
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            If UpdateMode = DataUpdateEnum.Update Then
                ' Must run before FillRs: it compares row 0's stored values with the new property
                ' values, and FillRs overwrites those stored values.
                RecordChanges()
            End If
            FillRs()

            ' Returns the data layer's result; on success the saved row is copied back into the
            ' properties.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                FillProperties()

            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim objCurrency As New bCurrency

                ' The currency's numeric code goes into the history entry; it stays 0 if the
                ' currency is not found.
                If objCurrency.GetRecord(Currency) Then
                    i = objCurrency.NumCode
                End If

                objCurrency = Nothing

                ' One history entry records the new account type, with the operator, node and
                ' currency code.
                ADDChangeHistory(9999, "markaccloseparameter", "AcType", AcType, "New AcType " & AcType, AcType, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, AcType, i, Nothing, Nothing, 0)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes a change-history entry for each of the three counts whose value in row 0 differs from
    ''' its property; account type and currency are not compared. For example, a stored 3 and
    ''' NoofInwardChqRtn = 5 logs old 3 and new 5.
    ''' </summary>
    Private Sub RecordChanges()
        Dim sWorkingDate
        Dim CurrencyNumcode As Short
        Dim objCurrency As bCurrency
        Dim objChange As bChangeHistory

        Try
            ' The working date fetched for 9999 is stamped on each entry.
            sWorkingDate = FetchWorkingDate(9999)

            Dim objRunningNumbers As New bRunningNumbers
            ' Drawn even when nothing has changed, so each update consumes a batch number.
            iBatchID = objRunningNumbers.NextNumber(RunningNumbersEnum.BatchID)

            objCurrency = New bCurrency
            If objCurrency.GetRecord(Currency) Then
                CurrencyNumcode = objCurrency.NumCode
            End If
            objCurrency = Nothing
            '
            With rsMain
                objChange = New bChangeHistory
                If GetIntegerValue(rsMain.Rows(0).Item("noofinwardchqrtn")) <> NoofInwardChqRtn Then
                    bDataChanged = True
                    objChange.AddChanges(9999, iBatchID, "markaccloseparameter", "noofinwardchqrtn", GetIntegerValue(rsMain.Rows(0).Item("noofinwardchqrtn")), "Old noofinwardchqrtn : " & GetIntegerValue(rsMain.Rows(0).Item("noofinwardchqrtn")), NoofInwardChqRtn, "New noofinwardchqrtn: " & NoofInwardChqRtn, AcType, 0, sWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, CurrencyNumcode, Nothing, Nothing)
                End If
                If GetIntegerValue(rsMain.Rows(0).Item("noofoutwardchqrtn")) <> NoofOutwardChqrtn Then
                    bDataChanged = True
                    objChange.AddChanges(9999, iBatchID, "markaccloseparameter", "noofoutwardchqrtn", GetIntegerValue(rsMain.Rows(0).Item("noofoutwardchqrtn")), "Old noofoutwardchqrtn : " & GetIntegerValue(rsMain.Rows(0).Item("noofoutwardchqrtn")), NoofOutwardChqrtn, "New noofoutwardchqrtn: " & NoofOutwardChqrtn, AcType, 0, sWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, CurrencyNumcode, Nothing, Nothing)
                End If
                If GetIntegerValue(rsMain.Rows(0).Item("minimumBalNotmaitained")) <> MinimumBalNotMaintained Then
                    bDataChanged = True
                    objChange.AddChanges(9999, iBatchID, "markaccloseparameter", "minimumBalNotmaitained", GetIntegerValue(rsMain.Rows(0).Item("minimumBalNotmaitained")), "Old minimumBalNotmaitained : " & GetIntegerValue(rsMain.Rows(0).Item("minimumBalNotmaitained")), MinimumBalNotMaintained, "New minimumBalNotmaitained: " & MinimumBalNotMaintained, AcType, 0, sWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, CurrencyNumcode, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
