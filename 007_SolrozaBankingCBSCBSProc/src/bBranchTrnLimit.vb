''' <summary>
''' Holds one transaction limit record for a branch and currency in memory: credit and debit
''' ceilings for cash, clearing and transfer, each in a plain and an IB form. GetRecord loads the
''' row through the data layer into rsMain and copies it into the properties. Callers then edit the
''' properties and call InsertUpdateRecord. On update, RecordChanges first compares the edited
''' properties with the still-unchanged rsMain row and logs each differing column; FillRs then
''' writes the properties into that row and the data layer saves the table. On insert, a new row is
''' added and a single creation entry is logged instead.
''' </summary>
Public Class bBranchTrnLimit
Inherits BusinessCommon
''' <summary>
''' Passed to LANVOVEXError in every Catch block, together with the method name, so a wrapped
''' exception identifies where it was raised.
''' </summary>
Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchTrnLimit"
    ''' <summary>
    ''' Table returned by the last GetRecord call; only Rows(0) is ever read or written. During an
    ''' update it still holds the stored values until FillRs overwrites them, and RecordChanges
    ''' depends on that to find the old values.
    ''' </summary>
    Private rsMain As DataTable
    Private mvarBranchCode As Integer
    Private mvarCurrencyCode As String
    Private mvarCreditCash As Double
    Private mvarCreditClearing As Double
    Private mvarCreditTransfer As Double
    Private mvarDebitCash As Double
    Private mvarDebitClearing As Double
    Private mvarDebitTransfer As Double
    Private mvarIBCreditCash As Double
    Private mvarIBCreditClearing As Double
    Private mvarIBCreditTransfer As Double
    Private mvarIBDebitCash As Double
    Private mvarIBDebitClearing As Double
    Private mvarIBDebitTransfer As Double
    ''' <summary>
    ''' Operator identifier, passed twice to each history call, in both the creation entry and the
    ''' per-column change entries.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' A value of 0 is replaced with 9999 before any history is written, and that replacement stays
    ''' in the field for later calls on the same instance.
    ''' </summary>
    Public CorrectedBranchCode As Integer

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vNewValue As Integer)
            mvarBranchCode = vNewValue
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal vNewValue As String)
            mvarCurrencyCode = vNewValue
        End Set
    End Property

    Public Property CreditCash() As Double
        Get
            CreditCash = mvarCreditCash
        End Get
        Set(ByVal vNewValue As Double)
            mvarCreditCash = vNewValue
        End Set
    End Property

    Public Property CreditClearing() As Double
        Get
            CreditClearing = mvarCreditClearing
        End Get
        Set(ByVal vNewValue As Double)
            mvarCreditClearing = vNewValue
        End Set
    End Property

    Public Property CreditTransfer() As Double
        Get
            CreditTransfer = mvarCreditTransfer
        End Get
        Set(ByVal vNewValue As Double)
            mvarCreditTransfer = vNewValue
        End Set
    End Property

    Public Property DebitCash() As Double
        Get
            DebitCash = mvarDebitCash
        End Get
        Set(ByVal vNewValue As Double)
            mvarDebitCash = vNewValue
        End Set
    End Property

    Public Property DebitClearing() As Double
        Get
            DebitClearing = mvarDebitClearing
        End Get
        Set(ByVal vNewValue As Double)
            mvarDebitClearing = vNewValue
        End Set
    End Property

    Public Property DebitTransfer() As Double
        Get
            DebitTransfer = mvarDebitTransfer
        End Get
        Set(ByVal vNewValue As Double)
            mvarDebitTransfer = vNewValue
        End Set
    End Property

    Public Property IBCreditCash() As Double
        Get
            IBCreditCash = mvarIBCreditCash
        End Get
        Set(ByVal vNewValue As Double)
            mvarIBCreditCash = vNewValue
        End Set
    End Property

    Public Property IBCreditClearing() As Double
        Get
            IBCreditClearing = mvarIBCreditClearing
        End Get
        Set(ByVal vNewValue As Double)
            mvarIBCreditClearing = vNewValue
        End Set
    End Property

    Public Property IBCreditTransfer() As Double
        Get
            IBCreditTransfer = mvarIBCreditTransfer
        End Get
        Set(ByVal vNewValue As Double)
            mvarIBCreditTransfer = vNewValue
        End Set
    End Property

    Public Property IBDebitCash() As Double
        Get
            IBDebitCash = mvarIBDebitCash
        End Get
        Set(ByVal vNewValue As Double)
            mvarIBDebitCash = vNewValue
        End Set
    End Property

    Public Property IBDebitClearing() As Double
        Get
            IBDebitClearing = mvarIBDebitClearing
        End Get
        Set(ByVal vNewValue As Double)
            mvarIBDebitClearing = vNewValue
        End Set
    End Property

    Public Property IBDebitTransfer() As Double
        Get
            IBDebitTransfer = mvarIBDebitTransfer
        End Get
        Set(ByVal vNewValue As Double)
            mvarIBDebitTransfer = vNewValue
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties; it needs at least one row, otherwise the row
    ''' access throws and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                ' A database null becomes 0 for numeric columns, so a limit that was never set
                ' reads the same as a limit of zero.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' A null currency becomes an empty string rather than Nothing, which keeps the
                ' string comparison in RecordChanges consistent with DBNull.ToString.
                CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                CreditCash = IIf(IsDBNull(.Rows(0).Item("CreditCash")), 0, .Rows(0).Item("CreditCash"))
                CreditClearing = IIf(IsDBNull(.Rows(0).Item("CreditClearing")), 0, .Rows(0).Item("CreditClearing"))
                CreditTransfer = IIf(IsDBNull(.Rows(0).Item("CreditTransfer")), 0, .Rows(0).Item("CreditTransfer"))
                DebitCash = IIf(IsDBNull(.Rows(0).Item("DebitCash")), 0, .Rows(0).Item("DebitCash"))
                DebitClearing = IIf(IsDBNull(.Rows(0).Item("DebitClearing")), 0, .Rows(0).Item("DebitClearing"))
                DebitTransfer = IIf(IsDBNull(.Rows(0).Item("DebitTransfer")), 0, .Rows(0).Item("DebitTransfer"))
                IBCreditCash = IIf(IsDBNull(.Rows(0).Item("IBCreditCash")), 0, .Rows(0).Item("IBCreditCash"))
                IBCreditClearing = IIf(IsDBNull(.Rows(0).Item("IBCreditClearing")), 0, .Rows(0).Item("IBCreditClearing"))
                IBCreditTransfer = IIf(IsDBNull(.Rows(0).Item("IBCreditTransfer")), 0, .Rows(0).Item("IBCreditTransfer"))
                IBDebitCash = IIf(IsDBNull(.Rows(0).Item("IBDebitCash")), 0, .Rows(0).Item("IBDebitCash"))
                IBDebitClearing = IIf(IsDBNull(.Rows(0).Item("IBDebitClearing")), 0, .Rows(0).Item("IBDebitClearing"))
                IBDebitTransfer = IIf(IsDBNull(.Rows(0).Item("IBDebitTransfer")), 0, .Rows(0).Item("IBDebitTransfer"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every property into Rows(0) of rsMain so the data layer
    ''' can save the table as a whole.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("CurrencyCode") = CurrencyCode
                .Rows(0).Item("CreditCash") = CreditCash
                .Rows(0).Item("CreditClearing") = CreditClearing
                .Rows(0).Item("CreditTransfer") = CreditTransfer
                .Rows(0).Item("DebitCash") = DebitCash
                .Rows(0).Item("DebitClearing") = DebitClearing
                .Rows(0).Item("DebitTransfer") = DebitTransfer
                .Rows(0).Item("IBCreditCash") = IBCreditCash
                .Rows(0).Item("IBCreditClearing") = IBCreditClearing
                .Rows(0).Item("IBCreditTransfer") = IBCreditTransfer
                .Rows(0).Item("IBDebitCash") = IBDebitCash
                .Rows(0).Item("IBDebitClearing") = IBDebitClearing
                .Rows(0).Item("IBDebitTransfer") = IBDebitTransfer
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True and fills the properties when the data layer finds at least one row for the
    ''' branch and currency pair; otherwise it returns the default False, leaves the properties
    ''' untouched, and keeps the empty table in rsMain.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal CurrencyCode As String) As Boolean

        Try
            Dim rdapp As New Solroza.Banking.CBS.CBSData.dBranchTrnLimit
            rsMain = rdapp.GetRecord(BranchCode, CurrencyCode)

            ' The row count is used as a Boolean, so any nonzero count counts as found and only
            ' the first row is used.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            ' Reached only when no row was found, because the found path leaves the function
            ' early.
            rdapp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values and returns the data layer's result. UpdateMode picks the
    ''' path: Insert adds a new row, and any other value logs the differences against the loaded
    ''' row. For an update, GetRecord must have loaded the same record first, because rsMain
    ''' supplies the old values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            Dim rdapp As New Solroza.Banking.CBS.CBSData.dBranchTrnLimit
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Passing Nothing and 0 sends branch 0 and currency "0" to the lookup, which is
                ' used here to obtain rsMain with the table's columns. FillRs writes to Rows(0),
                ' so the added row receives the values only when this lookup returns no rows.
                GetRecord(Nothing, 0)
                Dim drnew As DataRow
                drnew = rsMain.NewRow
                rsMain.Rows.Add(drnew)
            Else
                ' Must run before FillRs; once FillRs has run, rsMain holds the new values and no
                ' difference would be detected.
                RecordChanges()
            End If

            FillRs()

            ' The whole table, including the new or edited row, goes to the data layer, whose
            ' Boolean result becomes the return value.
            InsertUpdateRecord = rdapp.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then
                ' On success, the properties are refreshed from rsMain, so any values changed by
                ' the save are read back.
                FillProperties()
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Default branch for history when no corrected branch was supplied; the same rule
                ' appears in RecordChanges.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                Dim biz As New bCurrency
                Dim NumCode As Int16
                ' The currency's numeric code is looked up for the history entry; if the currency
                ' is not found, NumCode stays 0.
                If biz.GetRecord(CurrencyCode) Then
                    NumCode = biz.NumCode
                End If
                biz = Nothing
                ' Logs one creation entry keyed by BranchCode, whose description includes the
                ' currency code. It is written on every insert, after the save call.
                ADDChangeHistory(CorrectedBranchCode, "BranchTrnLimit", "Code", BranchCode, "New Branch Limit BranchCode " & CurrencyCode, BranchCode, 0, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, BranchCode, NumCode, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each property with the matching column of Rows(0) and adds one change-history entry
    ''' for every column that differs, carrying the old and new value and a readable old and new
    ''' text. All entries from one call share the batch number R.
    ''' </summary>
    Private Sub RecordChanges()

        Dim ChangesExists As Boolean

        Try
            Dim CreationDate As Object
            ' The head office working date, not the system clock, is the creation date for every
            ' entry in this batch.
            CreationDate = gWorkingDateOfHO
            Dim biz As New bRunningNumbers
            Dim R As Integer
            ' A new batch number is drawn on every call, before any comparison, so it is consumed
            ' even when no column has changed.
            R = biz.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            Dim bizChangeHistory As New bChangeHistory
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            Dim biznumcode As New bCurrency
            Dim numcode As Int16
            ' Same numeric currency lookup as on insert: the code is 0 when the currency is not
            ' found, and it goes into each entry.
            If biznumcode.GetRecord(CurrencyCode) Then
                numcode = biznumcode.NumCode
            End If
            biznumcode = Nothing

            ' Stored values are read through ToString and Val, so a null column turns into "" and
            ' then 0. For example, a null BranchCode compared with property 12 logs old 0 and new
            ' 12.
            If BranchCode <> Val(rsMain.Rows(0).Item("BranchCode").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "BranchCode", Val(rsMain.Rows(0).Item("BranchCode").ToString), "Old BranchCode: " & Val(rsMain.Rows(0).Item("BranchCode").ToString), BranchCode, "New BranchCode: " & BranchCode, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            ' Appending an empty string turns a Nothing CurrencyCode into "", which matches a null
            ' column because DBNull.ToString also gives "".
            If CurrencyCode & "" <> rsMain.Rows(0).Item("CurrencyCode").ToString Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "CurrencyCode", rsMain.Rows(0).Item("CurrencyCode").ToString, "Old CurrencyCode: " & rsMain.Rows(0).Item("CurrencyCode").ToString, CurrencyCode, "New CurrencyCode: " & CurrencyCode, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            ' Worked case: stored CreditCash "1500" and property 2000 give Val 1500 <> 2000, so an
            ' entry is added with old 1500, "Old CreditCash: 1500", new 2000 and "New CreditCash:
            ' 2000".
            If CreditCash <> Val(rsMain.Rows(0).Item("CreditCash").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "CreditCash", Val(rsMain.Rows(0).Item("CreditCash").ToString), "Old CreditCash: " & Val(rsMain.Rows(0).Item("CreditCash").ToString), CreditCash, "New CreditCash: " & CreditCash, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If CreditClearing <> Val(rsMain.Rows(0).Item("CreditClearing").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "CreditClearing", Val(rsMain.Rows(0).Item("CreditClearing").ToString), "Old CreditClearing: " & Val(rsMain.Rows(0).Item("CreditClearing").ToString), CreditClearing, "New CreditClearing: " & CreditClearing, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If CreditTransfer <> Val(rsMain.Rows(0).Item("CreditTransfer").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "CreditTransfer", Val(rsMain.Rows(0).Item("CreditTransfer").ToString), "Old CreditTransfer: " & Val(rsMain.Rows(0).Item("CreditTransfer").ToString), CreditTransfer, "New CreditTransfer: " & CreditTransfer, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If DebitCash <> Val(rsMain.Rows(0).Item("DebitCash").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "DebitCash", Val(rsMain.Rows(0).Item("DebitCash").ToString), "Old DebitCash: " & Val(rsMain.Rows(0).Item("DebitCash").ToString), DebitCash, "New DebitCash: " & DebitCash, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If DebitClearing <> Val(rsMain.Rows(0).Item("DebitClearing").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "DebitClearing", Val(rsMain.Rows(0).Item("DebitClearing").ToString), "Old DebitClearing: " & Val(rsMain.Rows(0).Item("DebitClearing").ToString), DebitClearing, "New DebitClearing: " & DebitClearing, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If DebitTransfer <> Val(rsMain.Rows(0).Item("DebitTransfer").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "DebitTransfer", Val(rsMain.Rows(0).Item("DebitTransfer").ToString), "Old DebitTransfer: " & Val(rsMain.Rows(0).Item("DebitTransfer").ToString), DebitTransfer, "New DebitTransfer: " & DebitTransfer, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            ' The IB columns follow the same pattern. Because null reads as 0, setting an unset
            ' limit to 0 logs nothing.
            If IBCreditCash <> Val(rsMain.Rows(0).Item("IBCreditCash").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "IBCreditCash", Val(rsMain.Rows(0).Item("IBCreditCash").ToString), "Old IBCreditCash: " & Val(rsMain.Rows(0).Item("IBCreditCash").ToString), IBCreditCash, "New IBCreditCash: " & IBCreditCash, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If IBCreditClearing <> Val(rsMain.Rows(0).Item("IBCreditClearing").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "IBCreditClearing", Val(rsMain.Rows(0).Item("IBCreditClearing").ToString), "Old IBCreditClearing: " & Val(rsMain.Rows(0).Item("IBCreditClearing").ToString), IBCreditClearing, "New IBCreditClearing: " & IBCreditClearing, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If IBCreditTransfer <> Val(rsMain.Rows(0).Item("IBCreditTransfer").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "IBCreditTransfer", Val(rsMain.Rows(0).Item("IBCreditTransfer").ToString), "Old IBCreditTransfer: " & Val(rsMain.Rows(0).Item("IBCreditTransfer").ToString), IBCreditTransfer, "New IBCreditTransfer: " & IBCreditTransfer, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If IBDebitCash <> Val(rsMain.Rows(0).Item("IBDebitCash").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "IBDebitCash", Val(rsMain.Rows(0).Item("IBDebitCash").ToString), "Old IBDebitCash: " & Val(rsMain.Rows(0).Item("IBDebitCash").ToString), IBDebitCash, "New IBDebitCash: " & IBDebitCash, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            If IBDebitClearing <> Val(rsMain.Rows(0).Item("IBDebitClearing").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "IBDebitClearing", Val(rsMain.Rows(0).Item("IBDebitClearing").ToString), "Old IBDebitClearing: " & Val(rsMain.Rows(0).Item("IBDebitClearing").ToString), IBDebitClearing, "New IBDebitClearing: " & IBDebitClearing, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
            ' The last column checked; once this check runs, every property that FillRs writes has
            ' been compared.
            If IBDebitTransfer <> Val(rsMain.Rows(0).Item("IBDebitTransfer").ToString) Then
                ChangesExists = True
                bizChangeHistory.AddChanges(CorrectedBranchCode, R, "BranchTrnLimit", "IBDebitTransfer", Val(rsMain.Rows(0).Item("IBDebitTransfer").ToString), "Old IBDebitTransfer: " & Val(rsMain.Rows(0).Item("IBDebitTransfer").ToString), IBDebitTransfer, "New IBDebitTransfer: " & IBDebitTransfer, BranchCode, 0, CreationDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, BranchCode, numcode, Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Any failure, including a missing Rows(0) when nothing was loaded, is rethrown
            ' through LANVOVEXError with this method's name.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
