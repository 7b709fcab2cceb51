' Keeps one currency's cash-in-transit transaction and insurance limits as properties, backed by
' row 0 of rsMain, which is loaded through dCashInTransitParameter. GetRecord fills rsMain for a
' currency code and by default copies row 0 into the properties. InsertUpdateRecord reloads
' without that copy, so the row keeps the stored values while the properties keep the caller's new
' ones; RecordChanges logs the differences before FillRs overwrites the row and the data layer
' saves it. Callers set CurrencyCode, the limits and Operator_Renamed before saving.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCashInTransitParameter : Inherits BusinessCommon

    Private mvarTransactionLimit As Double
    Private mvarInsuranceLimit As Double
    Private mvarCurrencyCode As String
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' Starts as an empty table, so FillProperties and FillRs do nothing until GetRecord replaces
    ''' it with the data layer's result.
    ''' </summary>
    Private rsMain As New DataTable

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCashInTransitParameter"

    Public Property CurrencyCode() As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property TransactionLimit() As Double
        Get
            Return mvarTransactionLimit
        End Get
        Set(ByVal Value As Double)
            mvarTransactionLimit = Value
        End Set
    End Property

    Public Property InsuranceLimit() As Double
        Get
            Return mvarInsuranceLimit
        End Get
        Set(ByVal Value As Double)
            mvarInsuranceLimit = Value
        End Set
    End Property

    Private Sub FillProperties()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                ' Only row 0 is read, and a DBNull column becomes 0 or an empty string, so a
                ' stored null TransactionLimit reads back as 0 instead of failing in CDbl.
                TransactionLimit = CDbl(IIf(IsDBNull(.Item("TransactionLimit")), 0, .Item("TransactionLimit")))
                InsuranceLimit = CDbl(IIf(IsDBNull(.Item("InsuranceLimit")), 0, .Item("InsuranceLimit")))
                CurrencyCode = CStr(IIf(IsDBNull(.Item("CurrencyCode")), "", .Item("CurrencyCode")))
            End With
        End If

    End Sub

    ''' <summary>
    ''' Copies the properties into row 0. With no rows it returns without writing, which is why
    ''' InsertUpdateRecord adds a row first on insert.
    ''' </summary>
    Private Sub FillRs()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                .Item("TransactionLimit") = TransactionLimit
                .Item("InsuranceLimit") = InsuranceLimit
                .Item("CurrencyCode") = CurrencyCode
            End With
        End If
    End Sub

    Public Function GetRecord(ByVal pCurrencyCode As String, Optional ByVal mFillPro As Boolean = True) As Boolean
        Dim objCashInTransitParameter As New dCashInTransitParameter
        Dim lintError As Integer
        Dim lstrMessage As String
        Try

            GetRecord = False

            rsMain = objCashInTransitParameter.GetRecord(pCurrencyCode, Nothing)

            ' Returns True only when at least one row is found for the code. With mFillPro False
            ' the properties are left untouched, so values set but not yet saved survive the
            ' reload.
            If rsMain.Rows.Count > 0 Then
                If mFillPro Then FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord() As Boolean
        Dim objCashInTransitParameter As New dCashInTransitParameter
        Dim Result As Boolean, llUpdate As DataUpdateEnum

        Try
            ' Reloads without filling the properties, so row 0 keeps the stored limits and the
            ' properties keep the new ones for RecordChanges to compare. An existing row means
            ' update, and none means insert.
            If GetRecord(CurrencyCode, False) Then
                llUpdate = DataUpdateEnum.Update
                RecordChanges()
            Else
                llUpdate = DataUpdateEnum.Insert
            End If

            If llUpdate = DataUpdateEnum.Insert Then
                ' On insert the reloaded table has no rows, so a blank row is added; without it
                ' FillRs would exit and nothing would be written.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            Result = objCashInTransitParameter.InsertUpdateRecord(rsMain)

            InsertUpdateRecord = Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Private Sub RecordChanges()
        Try
            Dim tmpString As String
            Dim tmpString2 As String
            Dim isAuditRequired As Boolean
            Dim auditNo As Integer
            Dim tmpField As Object
            Dim CurrencyNumCode As Integer
            Dim objRunningNos As New bRunningNumbers

            ' One batch number is taken per save, so both limit changes logged below share it. It
            ' is taken even when neither limit changed.
            auditNo = objRunningNos.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            Dim objChangeHistory As New bChangeHistory

            Dim mCurrency As New bCurrency
            mCurrency.GetRecord(mvarCurrencyCode)
            CurrencyNumCode = mCurrency.NumCode
            mCurrency = Nothing

            ' A currency whose numeric code comes back as 0 is logged with 1 instead.
            If CurrencyNumCode = 0 Then CurrencyNumCode = 1

            Dim rsMainAudit As Data.DataTable
            ' This is the same table object, not a copy. It is read before FillRs runs, so its row
            ' still holds the previously stored values.
            rsMainAudit = rsMain

            Dim recordAuto As Integer = IIf(IsDBNull(rsMainAudit.Rows(0).Item("Auto")), 0, rsMainAudit.Rows(0).Item("Auto"))
            Dim oldTransactionLimit As Decimal = IIf(IsDBNull(rsMainAudit.Rows(0).Item("TransactionLimit")), 0, rsMainAudit.Rows(0).Item("TransactionLimit"))
            Dim oldInsuranceLimit As Decimal = IIf(IsDBNull(rsMainAudit.Rows(0).Item("InsuranceLimit")), 0, rsMainAudit.Rows(0).Item("InsuranceLimit"))

            ' Each limit is logged only when it differs. A stored 50000 and a new 75000 log one
            ' entry with text such as "<code> Old TransactionLimit: 50000" and "<code> New
            ' TransactionLimit: 75000"; equal values log nothing.
            If oldTransactionLimit <> TransactionLimit Then
                tmpString = mvarCurrencyCode & " Old TransactionLimit: " & CStr(oldTransactionLimit)
                tmpString2 = mvarCurrencyCode & " New TransactionLimit: " & CStr(TransactionLimit)

                isAuditRequired = True

                objChangeHistory.AddChanges(9999, auditNo, "CashInTransitParameter", "TransactionLimit", oldTransactionLimit, tmpString, TransactionLimit, tmpString2, 0, 0, tmpField, _
                    Operator_Renamed, 0, 0, 0, DBNull.Value, CurrencyNumCode, 0, 0, Nothing)
            End If

            If oldInsuranceLimit <> InsuranceLimit Then
                tmpString = mvarCurrencyCode & " Old InsuranceLimit: " & CStr(oldInsuranceLimit)
                tmpString2 = mvarCurrencyCode & " New InsuranceLimit: " & CStr(InsuranceLimit)

                isAuditRequired = True

                objChangeHistory.AddChanges(9999, auditNo, "CashInTransitParameter", "InsuranceLimit", oldInsuranceLimit, tmpString, InsuranceLimit, tmpString2, 0, 0, tmpField, _
                    Operator_Renamed, 0, 0, 0, DBNull.Value, CurrencyNumCode, 0, 0, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' These lookups query the data layer for the given code on every call and leave rsMain and the
    ''' properties untouched.
    ''' </summary>
    Public Function GetTransactionLimit(ByVal pCurrencycode As String) As Double
        Try
            Dim objCashInTransitParameter As New dCashInTransitParameter
            GetTransactionLimit = objCashInTransitParameter.GetTransactionLimit(pCurrencycode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransactionLimit", g_modName)
        End Try
    End Function

    Public Function GetInsuranceLimit(ByVal pCurrencycode As String) As Double
        Try
            Dim objCashInTransitParameter As New dCashInTransitParameter
            GetInsuranceLimit = objCashInTransitParameter.GetInsuranceLimit(pCurrencycode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsuranceLimit", g_modName)
        End Try
    End Function

    Public Function GetTotalCashTransitForDate(ByVal pCurrencycode As String) As Double
        Try
            Dim objCashInTransitParameter As New dCashInTransitParameter
            GetTotalCashTransitForDate = objCashInTransitParameter.GetTotalCashTransitForDate(pCurrencycode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalCashTransitForDate", g_modName)
        End Try
    End Function

End Class
