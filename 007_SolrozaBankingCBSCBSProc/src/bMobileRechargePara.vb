''' <summary>
''' Loads, saves and audits one currency's mobile recharge account number through the single row
''' held in rsMain. GetRecord copies the row for a currency code into CurrencyCode and AcNo.
''' InsertUpdateRecord either starts a blank row or logs the AcNo change, then FillRs copies the
''' properties back and CBSData.dMobileRechargePara saves the table. Errors are rethrown through
''' LANVOVEXError with the method name.
''' </summary>
Public Class bMobileRechargePara
    Inherits BusinessCommon

    Private mvarCurrencyCode As String    'dim
    Private mvarAcNo As Long              'dim

    Private rsMain As New DataTable       'Main recordset

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMobileRechargePara"
    Public ErrorStr As String

    Public Property CurrencyCode As String              'Public Properties
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property
    Public Property AcNo As Long              'Public Properties
        Get
            Return mvarAcNo
        End Get
        Set(ByVal value As Long)
            mvarAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' A null AcNo becomes 0, and FillRs later saves that 0 rather than null; CurrencyCode has no
    ''' null check, so a null there fails the conversion to String.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                CurrencyCode = .Rows(0).Item("CurrencyCode")                        'nvarchar
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))                      'bigint
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("CurrencyCode") = CurrencyCode                       'nvarchar
                .Rows(0).Item("AcNo") = AcNo                     'bigint
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row comes back; otherwise it falls through to the default False and
    ''' leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal pCurrencyCode As String) As Boolean
        Try
            Dim objData As New CBSData.dMobileRechargePara
            rsMain = objData.GetRecord(pCurrencyCode)
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objData As New CBSData.dMobileRechargePara
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord("")
                Dim NewRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(NewRow)
            ElseIf rsMain.Rows.Count > 0 Then
                ' Must run before FillRs, because it compares the AcNo still in row 0 with the new
                ' property value, and FillRs overwrites that row.
                Call RecordChanges()
            End If
            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Logs at most one change, for AcNo. If row 0 holds 100 and the property holds 250, one entry
    ''' records old 100 and new 250 under a batch number taken from the ChangeHistoryBatchID running
    ''' number; equal values record nothing.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim intFYear As Short = 9999
            Dim intModuleID As Short = 1
            Dim DTODAY As Object = FetchWorkingDate(intFYear)
            Dim clsCurrency As New bCurrency
            Call clsCurrency.GetRecord(mvarCurrencyCode)
            Dim intCurNum As Integer = clsCurrency.NumCode
            clsCurrency = Nothing
            ' A currency whose NumCode is 0 is logged under currency number 1.
            If intCurNum = 0 Then intCurNum = 1
            Dim TxnNumb As Integer = CInt(New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain
                Dim ocAcNo As Decimal = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo")) : Dim bolAcNo As Boolean                   'bigint

                Dim clsHistory As New bChangeHistory
                If ocAcNo <> AcNo Then bolAcNo = True : Call clsHistory.AddChanges(intFYear, TxnNumb, "MobileRechargePara", "AcNo", ocAcNo, mvarCurrencyCode & " Old AcNo: " & ocAcNo, AcNo, mvarCurrencyCode & " New AcNo: " & AcNo, 0, 0, DTODAY, 0, 0, 0, 0, DBNull.Value, intCurNum, 0, Val(CStr(intModuleID)), )   'bigint
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class

'Mobile Recharge Currencywise CashAc Parameters
'nvarchar,bigint,
