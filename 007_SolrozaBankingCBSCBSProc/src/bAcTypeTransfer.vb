' Moves an account to a new account number and keeps one record of that move. GetRecord and
' InsertUpdateRecord pass the class's properties to and from a single-row DataTable held in
' rsMain. FillProperties and FillRs convert between database nulls and zeros on the way.
' TransferAccount copies the old account's Accounts, AccountMaster, account-code and joint-name
' rows under the new number, can post a pair of opposite transactions for an amount, and on
' success calls UprateOtherTables to repoint references in other tables. UpdateBrCodeTables
' separately rewrites BranchCode across many tables. Both SQL-building methods read FromAcNo,
' ToAcNo and BranchCode from the properties, so callers must set those first.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Properties mirror the columns of one transfer record, and TransferAccount and the two update
''' methods share the FromAcNo, ToAcNo, BranchCode, EntryNode and Opr values held here.
''' </summary>
Public Class bAcTypeTransfer
	Inherits BusinessCommon

	''' <summary>
	''' Holds the record GetRecord loaded or InsertUpdateRecord prepared. FillProperties and FillRs
	''' touch only Rows(0), so the table needs at least one row before either runs; otherwise the
	''' index error is rethrown through LANVOVEXError.
	''' </summary>
	Dim rsMain As DataTable = New DataTable
	''' <summary>
	''' Passed with the method name to LANVOVEXError in each Catch, so rethrown errors carry this
	''' class's label.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAcTypeTransfer"
	Private blnPass As Boolean
	Private blnReject As Boolean
	Public AddEdit As DataUpdateEnum
	''' <summary>
	''' Collects messages from TransferAccount, each followed by "|", for example "Account Number
	''' not found|". It is only appended to here and never cleared, so a reused instance keeps
	''' earlier messages.
	''' </summary>
	Public ErrorStr As String

    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Account numbers are held as Double and turned into text with CStr when SQL is built, so
    ''' 1234567890 becomes "1234567890" inside the statements.
    ''' </summary>
    Private mvarFromAcNo As Double 'local copy
    Private mvarToAcNo As Double 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarEntryNode As Short 'local copy
    Private mvarOpr As Integer 'local copy
    Private mvarSpr As Integer 'local copy
    Private mvarAuthoNode As Short 'local copy
    ''' <summary>
    ''' Used by TransferAccount for the working date, the joint-name lookup and both transaction
    ''' legs, and by UpdateBrCodeTables as the value it writes. Neither method takes it from its own
    ''' arguments.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' FillRs stores 0 as null. GetRecord passes its own mTransferType argument to the data layer
    ''' and does not read this property.
    ''' </summary>
    Private mvarTransferType As Short
    ''' <summary>
    ''' Maps to the "Auto" column. FillProperties and FillRs are the only places that link it to the
    ''' row.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property FromAcNo() As Double
        Get
            FromAcNo = mvarFromAcNo
        End Get
        Set(ByVal Value As Double)
            mvarFromAcNo = Value
        End Set
    End Property

    Public Property ToAcNo() As Double
        Get
            ToAcNo = mvarToAcNo
        End Get
        Set(ByVal Value As Double)
            mvarToAcNo = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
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

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Integer)
            mvarSpr = Value
        End Set
    End Property

    Public Property AuthoNode() As Short
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property TransferType() As Short
        Get
            TransferType = mvarTransferType
        End Get
        Set(ByVal Value As Short)
            mvarTransferType = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties and turns each DBNull into 0, so a missing
    ''' value and a stored zero look the same afterwards. IIf evaluates both arms, but the
    ''' conversion applies only to its result, so a null never reaches CInt, CDbl, CDec or CShort.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain
            ' A missing "Auto" column or an empty table throws here, and the Catch rethrows the
            ' error under FillProperties.
            Auto_Renamed = CInt(IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto")))
            BranchCode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode")))
            FromAcNo = CDbl(IIf(IsDBNull(rsTemp.Rows(0).Item("FromAcNo")), 0, rsTemp.Rows(0).Item("FromAcNo")))
            ToAcNo = CDbl(IIf(IsDBNull(rsTemp.Rows(0).Item("ToAcNo")), 0, rsTemp.Rows(0).Item("ToAcNo")))
            Amount = CDec(IIf(IsDBNull(rsTemp.Rows(0).Item("Amount")), 0, rsTemp.Rows(0).Item("Amount")))
            Status = CShort(IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status")))
            Authorised = CShort(IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")), 0, rsTemp.Rows(0).Item("Authorised")))
            EntryNode = CShort(IIf(IsDBNull(rsTemp.Rows(0).Item("EntryNode")), 0, rsTemp.Rows(0).Item("EntryNode")))
            Opr = CInt(IIf(IsDBNull(rsTemp.Rows(0).Item("Opr")), 0, rsTemp.Rows(0).Item("Opr")))
            Spr = CInt(IIf(IsDBNull(rsTemp.Rows(0).Item("Spr")), 0, rsTemp.Rows(0).Item("Spr")))
            AuthoNode = CShort(IIf(IsDBNull(rsTemp.Rows(0).Item("AuthoNode")), 0, rsTemp.Rows(0).Item("AuthoNode")))
            TransferType = CShort(IIf(IsDBNull(rsTemp.Rows(0).Item("TransferType")), 0, rsTemp.Rows(0).Item("TransferType")))
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into Rows(0) of rsMain, the reverse of FillProperties.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain
            ' Auto, BranchCode, both account numbers, Amount and Status are written as they stand.
            ' A Status of 0 is therefore stored as 0, while the fields below store null for 0.
            rsTemp.Rows(0).Item("Auto") = Auto_Renamed
            rsTemp.Rows(0).Item("BranchCode") = BranchCode
            rsTemp.Rows(0).Item("FromAcNo") = FromAcNo
            rsTemp.Rows(0).Item("ToAcNo") = ToAcNo
            rsTemp.Rows(0).Item("Amount") = Amount
            rsTemp.Rows(0).Item("Status") = Status
            ' From here on, a property equal to 0 becomes DBNull.Value. For example, Opr = 0 saves
            ' a null Opr, and FillProperties reads it back as 0, so the round trip is stable.
            rsTemp.Rows(0).Item("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
            rsTemp.Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            rsTemp.Rows(0).Item("Opr") = IIf(Opr = 0, System.DBNull.Value, Opr)
            rsTemp.Rows(0).Item("Spr") = IIf(Spr = 0, System.DBNull.Value, Spr)
            rsTemp.Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, System.DBNull.Value, AuthoNode)
            rsTemp.Rows(0).Item("TransferType") = IIf(TransferType = 0, System.DBNull.Value, TransferType)
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for PrimKey, strSql and mTransferType.
    ''' Under Option Strict Off a nonzero row count converts to True, so one or more rows fills the
    ''' properties from the first row and returns True. With no rows it returns False and leaves the
    ''' properties unchanged, but rsMain is now the empty table, so a later FillRs fails until a row
    ''' is added.
    ''' </summary>
    Public Function GetRecord(ByVal PrimKey As Short, Optional ByVal strSql As String = "", Optional ByVal mTransferType As Short = 0) As Boolean
        Dim daTemp As dAcTypeTransfer
        Try
            daTemp = New dAcTypeTransfer
            rsMain = daTemp.GetRecord(PrimKey, strSql, mTransferType)
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns its result. In Insert mode
    ''' the row is built here. In any other mode rsMain must already hold the row from an earlier
    ''' GetRecord, because FillRs writes into Rows(0).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim daTemp As dAcTypeTransfer
        Dim rsTemp As DataTable
        Dim lRet As Boolean
        Try
            daTemp = New dAcTypeTransfer
            ' Ensures a table object exists. In a non-insert mode a new empty table still has no
            ' Rows(0), so FillRs would throw and the error would be rethrown.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The appended condition 1=2 is false for every row, so the query returns only the
                ' table's column layout. The Boolean result is ignored because an empty result is
                ' expected here. A blank row is then added for FillRs to fill.
                GetRecord(PrimKey:=0, strSql:=dbHelper.GetSelectQuery("ActypeTransfer") + " where 1=2 ", mTransferType:=0)
                Dim row As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(row)
            End If
            ' FillRs must run after the blank row exists and before the save, or the data layer
            ' would receive an empty or stale row.
            FillRs()
            lRet = daTemp.InsertUpdateRecord(rsMain)
            ' Reads the row back after saving, so the properties match what the row holds once the
            ' data layer has handled it.
            FillProperties()
            daTemp = Nothing
            Return lRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies the old account's records under mNewAcNo and, when mAmount is nonzero, posts two
    ''' opposite legs between the two numbers. Accounts are copied first, then AccountMaster, then
    ''' account codes, each only if the step before saved. Joint names follow once the Accounts save
    ''' succeeds. The copies are written before the amount legs, so a False from a leg leaves them
    ''' in place. The final reference update uses the FromAcNo and ToAcNo properties, not these
    ''' arguments, so callers should set both to the same numbers.
    ''' </summary>
    Public Function TransferAccount(ByVal mOldAcNo As Double, ByVal mNewAcNo As Double, ByVal mAmount As Decimal) As Boolean
        Dim lRet As Boolean
        Dim rsMast5 As DataTable
        Dim rsMast2 As DataTable
        Dim rsNew5 As DataTable
        Dim rsNew2 As DataTable
        Dim rsMain5 As DataTable
        Dim rsact5 As DataRow
        Dim rsact2 As DataRow
        Dim rsNewact5 As DataRow
        Dim rsNewact2 As DataRow
        Dim udf5 As dAccountcodes
        Dim udfm5 As dAccountcodes
        Dim daMast2 As dAccountMaster
        Dim daMastm2 As dAccountMaster
        Dim daAcc5 As dAccounts
        Dim daAccm5 As dAccounts
        Dim daTrn As bDailyTransactions
        Dim udfJoin As dJointNames
        Dim udfJoinm As dJointNames
        Dim rsJointnames As DataTable
        Dim rsJoin As DataRow
        Dim rsNewJoin As DataRow
        Dim rsNewJointnames As DataTable
        Dim dEachAmount As Decimal
        Dim blnSuccess As Boolean
        Dim mDate As Object
        Try

            ' One transaction object serves both legs, with its Accounts member reloaded for each
            ' account.
            daTrn = New bDailyTransactions
            ' The branch's working date, used as TrnDate on both legs.
            mDate = FetchWorkingDate(mvarBranchCode)

            'UPGRADE_NOTE: Object daAcc5 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            daAcc5 = New dAccounts
            'UPGRADE_NOTE: Object daAccm5 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            daAccm5 = New dAccounts

            'UPGRADE_NOTE: Object daMast2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            daMast2 = New dAccountMaster
            'UPGRADE_NOTE: Object daMastm2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            daMastm2 = New dAccountMaster

            'UPGRADE_NOTE: Object udf5 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            udf5 = New dAccountcodes
            'UPGRADE_NOTE: Object udfm5 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            udfm5 = New dAccountcodes
            'UPGRADE_NOTE: Object udfJoin may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            udfJoin = New dJointNames
            'UPGRADE_NOTE: Object udfJoinm may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            udfJoinm = New dJointNames


            ' rsNew5 first holds the new number's existing Accounts rows. It is used as it is only
            ' when the old account has none; otherwise it is replaced by a copy of the old table.
            rsNew5 = daAccm5.GetRecord(CLng(mNewAcNo))
            rsMain5 = daAcc5.GetRecord(CLng(mOldAcNo))
            ' DataTable.Copy keeps the schema and the old rows together with their row states, so
            ' the cloned rows added below share the same columns. rsNew5 then holds both the
            ' copied originals and the newly Added rows when it is saved.
            If rsMain5.Rows.Count Then rsNew5 = rsMain5.Copy()
            For Each rsact5 In rsMain5.Rows
                rsNewact5 = rsNew5.NewRow
                ' Copying every column keeps all fields of the old row. The lines below then
                ' overwrite the fields that must differ.
                For Each mClmn As DataColumn In rsMain5.Columns
                    rsNewact5(mClmn.ColumnName) = rsact5(mClmn.ColumnName)
                Next

                rsNewact5("AcNo") = mNewAcNo
                ' Takes three characters of the new number's text starting at the fifth. For
                ' 1234567890 that is "567", so Actype becomes 567.
                rsNewact5("Actype") = Val(Mid(CStr(mNewAcNo), 5, 3))
                ' The base type is looked up from the Actype just set, so it follows the new
                ' number rather than the old row.
                rsNewact5("BaseType") = GetBasetype(Val(rsNewact5("Actype")))
                ' The clone starts with Status 1, no closing date and a zero opening balance,
                ' whatever the old row held.
                rsNewact5("Status") = 1
                rsNewact5("ClosingDate") = System.DBNull.Value
                rsNewact5("OpeningBalance") = 0

                ' Compares the old row's base type with the new row's. Only the pair 3 then 4 sets
                ' SuretyProcess to 1; every other pair sets it to 2.
                If rsact5("BaseType") = 3 And rsNewact5("BaseType") = 4 Then
                    rsNewact5("SuretyProcess") = 1
                Else
                    rsNewact5("SuretyProcess") = 2
                End If

                rsNew5.Rows.Add(rsNewact5)

            Next

            ' If no rows were read or copied, every copy step and the joint-name step are skipped,
            ' and control goes straight to the amount legs.
            If rsNew5.Rows.Count Then
                If daAccm5.InsertUpdateRecord(rsNew5) Then


                    ' Follows the same pattern as the Accounts step. The new number's
                    ' AccountMaster rows are the fallback and are replaced by a copy of the old
                    ' table when the old account has rows.
                    rsMast2 = daMastm2.GetRecord(mNewAcNo)
                    rsMast5 = daMast2.GetRecord(mOldAcNo)
                    If rsMast5.Rows.Count Then rsMast2 = rsMast5.Copy()
                    For Each rsact2 In rsMast5.Rows

                        rsNewact2 = rsMast2.NewRow
                        For Each mClmn As DataColumn In rsMast5.Columns
                            rsNewact2(mClmn.ColumnName) = rsact2(mClmn.ColumnName)
                        Next

                        rsNewact2("AcNo") = mNewAcNo
                        ' The clone starts with a zero ClearBalance instead of the old account's.
                        rsNewact2("ClearBalance") = 0

                        ' If reading the bank parameters fails, the error is swallowed and
                        ' drinterestappldate keeps the value copied from the old row. This date
                        ' comes from the bank parameters, not from mDate. Using disposes the
                        ' parameters object on both paths.
                        Try
                            Using bk As New bBankParameters
                                bk.GetRecord()
                                rsNewact2("drinterestappldate") = bk.WorkingDate
                            End Using

                        Catch ex As Exception
                            'do nothing
                        End Try

                        rsMast2.Rows.Add(rsNewact2)
                    Next

                    If rsMast2.Rows.Count Then
                        If daMastm2.InsertUpdateRecord(rsMast2) Then
                            ' Both reads use the old number, so rsMain5 is only a fallback table.
                            ' It is replaced by a copy of the old codes when rows exist, and only
                            ' AcNo changes on each clone. The save result is not checked.
                            rsMast5 = udf5.GetRecord(mOldAcNo, , Nothing)
                            rsMain5 = udfm5.GetRecord(mOldAcNo, , Nothing)
                            If rsMast5.Rows.Count Then rsMain5 = rsMast5.Copy()
                            For Each rsact5 In rsMast5.Rows

                                rsNewact5 = rsMain5.NewRow
                                For Each mClmn As DataColumn In rsMast5.Columns
                                    rsNewact5(mClmn.ColumnName) = rsact5(mClmn.ColumnName)
                                Next

                                rsNewact5("AcNo") = mNewAcNo
                                rsMain5.Rows.Add(rsNewact5)
                            Next
                            If rsMain5.Rows.Count Then udf5.InsertUpdateRecord(rsMain5)
                        End If


                    End If
                    ' Runs whenever the Accounts save succeeded, whether or not the AccountMaster
                    ' step did. Only joint-name rows of the old number with status 0 are copied.
                    ' The second query returns the column layout with no rows and serves as the
                    ' target when the first finds nothing.
                    rsJointnames = udfJoin.GetRecord(mvarBranchCode, 0, dbHelper.GetSelectQuery("Jointnames") & " where acno = " & CStr(mOldAcNo) & " and status = 0 ")
                    rsNewJointnames = udfJoin.GetRecord(mvarBranchCode, 0, dbHelper.GetSelectQuery("Jointnames") & " where 1 = 2")
                    If rsJointnames.Rows.Count Then rsNewJointnames = rsJointnames.Copy()
                    For Each rsJoin In rsJointnames.Rows
                        rsNewJoin = rsNewJointnames.NewRow
                        For Each mClmn As DataColumn In rsJointnames.Columns
                            rsNewJoin(mClmn.ColumnName) = rsJoin(mClmn.ColumnName)
                        Next
                        rsNewJoin("AcNo") = mNewAcNo
                        rsNewJointnames.Rows.Add(rsNewJoin)
                    Next
                    ' The save result is ignored, so a failed joint-name copy does not change what
                    ' the method returns.
                    If rsNewJointnames.Rows.Count Then udfJoinm.InsertUpdateRecord(rsNewJointnames)

                End If

                'UPGRADE_NOTE: Object daMast2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                daMast2 = Nothing
                'UPGRADE_NOTE: Object daMastm2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                daMastm2 = Nothing
                'UPGRADE_NOTE: Object daAcc5 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                daAcc5 = Nothing
                'UPGRADE_NOTE: Object daAccm5 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                daAccm5 = Nothing
                'UPGRADE_NOTE: Object udfJoin may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                udfJoin = Nothing
                'UPGRADE_NOTE: Object udfJoinm may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                udfJoinm = Nothing
            End If

            ''End Udf5 NewAcNo

            If mAmount <> 0 Then
                With daTrn
                    ' Loads the old account into the transaction object's Accounts, which also
                    ' supplies Ledger and CurrencyCode below. If the account is missing, the
                    ' method returns False before any amount is posted, though the copies above
                    ' are already saved.
                    blnSuccess = .Accounts.GetRecord(mOldAcNo, , 0, 0)
                    If Not blnSuccess Then
                        ErrorStr = ErrorStr & "Account Number not found" & "|"
                        daTrn = Nothing
                        Return blnSuccess
                    End If
                ''''For Amount Transfer - Debit Transaction to OldAcNo
                    .InitTrn()
                    .AcNo = mOldAcNo
                    .AcType = Me(mOldAcNo)
                    ' The sign of mAmount picks the direction, and only its magnitude is posted.
                    ' With 250, the old account is debited and the new one credited 250. With
                    ' -250, the old account is credited and the new one debited 250.
                    .Amount = System.Math.Abs(mAmount)
                    .BranchCode = mvarBranchCode
                    If mAmount < 0 Then
                        .CrDr = TransactionNatureEnum.Credit
                    Else
                        .CrDr = TransactionNatureEnum.Debit
                    End If
                    .DenominationFlag = 0
                    .DepositNumber = 0
                    ' Entry and authorisation both use the entry node, and the operator id fills
                    ' both OperatorID and Supervisor. Each leg is therefore stored as authorised
                    ' at the current time without a separate approval step.
                    .EntryNode = mvarEntryNode
                    ' Ledger comes from the account just loaded, the old one for this leg.
                    .LedgerNumber = .Accounts.Ledger
                    ' Both legs are in the old account's currency (InitTrn leaves it set for the
                    ' credit leg, whose IsValid refuses a blank one as cross-currency).
                    .CurrencyCode = .Accounts.CurrencyCode
                    .OperatorID = mvarOpr
                    .Authorised = 1
                    .Supervisor = mvarOpr
                    .AuthorisationNode = mvarEntryNode
                    .AuthorisationTime = Now

                    ' For old 111 and new 222 this reads "A/c Transfer To 222 From 111". The
                    ' second leg uses the reverse wording.
                    .Particulars = "A/c Transfer To " & mNewAcNo & " From " & mOldAcNo
                    .SystemGenerated = 1
                    .TrnType = TransactionTypeEnum.Transfer 'U3-6-2005
                    .TrnDate = mDate
                    .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .TrnProcessType = TransProcessEnum.PouchedTransaction 'for cash total

                    ' This method makes no IsValid call before this first write. If the write
                    ' fails, its ErrorStr is appended and the method returns False with no amount
                    ' posted.
                    blnSuccess = .InsertUpdateRecord(1)

                    If Not blnSuccess Then
                        ErrorStr = ErrorStr & .ErrorStr & "|"
                        daTrn = Nothing
                        Return blnSuccess
                    End If
                ''''Debit Transaction ENDS

                    blnSuccess = .Accounts.GetRecord(mNewAcNo, , 0, 0)
                    If Not blnSuccess Then
                        ErrorStr = ErrorStr & "Account Number not found" & "|"
                        daTrn = Nothing
                        Return blnSuccess
                    End If
                ''''Credit Tran For Amount Transfer
                    .AcNo = mNewAcNo
                    .AcType = Me(mNewAcNo)
                    .Amount = System.Math.Abs(mAmount)
                    .BranchCode = mvarBranchCode
                    ' The sign test is the reverse of the first leg's, so the two legs always have
                    ' opposite natures for the same absolute amount.
                    If mAmount < 0 Then
                        .CrDr = TransactionNatureEnum.Debit
                    Else
                        .CrDr = TransactionNatureEnum.Credit
                    End If
                    .DenominationFlag = 0
                    .DepositNumber = 0
                    .EntryNode = mvarEntryNode
                    .LedgerNumber = .Accounts.Ledger
                    .OperatorID = mvarOpr
                    .Authorised = 1
                    .Supervisor = mvarOpr
                    .AuthorisationNode = mvarEntryNode
                    .AuthorisationTime = Now

                    .Particulars = "A/c Transfer From " & mOldAcNo & " To " & mNewAcNo
                    .SystemGenerated = 1
                    .TrnType = TransactionTypeEnum.Transfer 'U3-6-2005
                    .TrnDate = mDate
                    .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .TrnProcessType = TransProcessEnum.PouchedTransaction 'for cash total

                    ' Validation runs before the second write. A False here returns with the first
                    ' leg already written and without running UprateOtherTables.
                    If Not .IsValid() Then
                        ErrorStr = ErrorStr & .ErrorStr & "|"
                        daTrn = Nothing
                        Return False
                    End If

                    ' A failed write records its message and leaves blnSuccess False, so the lines
                    ' below skip the reference update and return False.
                    blnSuccess = .InsertUpdateRecord(1)
                    If Not blnSuccess Then
                        ErrorStr = ErrorStr & .ErrorStr & "|"
                        daTrn = Nothing
                    End If
                ''''Credit Tran ENDS

                End With
            Else
                ' With no amount to move, the method reports success and goes on to the reference
                ' update even if the copy steps saved nothing.
                blnSuccess = True
            End If

            ' Runs only after both legs succeeded or when no amount was given.
            If blnSuccess Then
                UprateOtherTables()
            End If
            Return blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TransferAccount", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the base type for an account type through dAccountType. TransferAccount uses it to
    ''' set BaseType on each cloned Accounts row, and any error is rethrown under this method's
    ''' name.
    ''' </summary>
    Private Function GetBasetype(ByVal mAcType As Short) As Short
        Dim txnData As New dAccountType
        Try
            GetBasetype = txnData.GetBaseType(mAcType, "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBasetype", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Repoints references from FromAcNo to ToAcNo in the tables below. Each statement rewrites one
    ''' account-number column wherever it equals FromAcNo; with 111 and 222 the first becomes
    ''' "Update AccountMaster set DrServiceChgAcno=222 where DrServiceChgAcno = 111". Statements run
    ''' one by one through UpdateOtherTables, and mRetVal is overwritten and never checked. An
    ''' exception stops the remaining statements, with the earlier ones already applied.
    ''' </summary>
    Private Sub UprateOtherTables()
        Dim Data As New dAcTypeTransfer
        Dim mRetVal As Integer
        Dim mSQLString As String
        Try
            ' These three AccountMaster statements match on columns other than the row's own AcNo,
            ' so they change AccountMaster rows of other accounts that hold the old number.
            mSQLString = "Update AccountMaster set DrServiceChgAcno=" & CStr(mvarToAcNo) & " where DrServiceChgAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update AccountMaster set IntroducerAcno=" & CStr(mvarToAcNo) & " where IntroducerAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update AccountMaster set FlexiAcNo=" & CStr(mvarToAcNo) & " where FlexiAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' From here most statements change an Acno column and move each table's rows to the
            ' new number. Accounts, account codes, joint names and AccountMaster's own AcNo are
            ' not in this list; TransferAccount copied those under the new number.
            mSQLString = "Update AdvanceCheques set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update BillsLimit set acno=" & CStr(mvarToAcNo) & " where acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update billslimithistory set acno=" & CStr(mvarToAcNo) & " where acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update BuyerLimit set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CallBackAccountHistory set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChargesWaiver set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBook set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookDeleteHistory set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookStockTrnBr set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookStockTrnHO set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookStockTrns set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequePaid set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Customer set RefAcno=" & CStr(mvarToAcNo) & " where RefAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerSharesDetails set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update DeliveryChannelRights set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' DepositMaster has two columns updated by separate statements, so a row holding the
            ' old number in both ends with the new number in both.
            mSQLString = "Update DepositMaster set MaturityCrAcNo=" & CStr(mvarToAcNo) & " where MaturityCrAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update DepositMaster set TDSFromAcNo=" & CStr(mvarToAcNo) & " where TDSFromAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)


            mSQLString = "Update DocumentReceiveMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update FDODActivation set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ForwardBooking set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ForwardIntChq set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' Source and destination are updated separately, so a row whose two ends both held the
            ' old number ends with both on the new one.
            mSQLString = "Update FundsSweeping set SourceAcno=" & CStr(mvarToAcNo) & " where SourceAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update FundsSweeping set DestinationAcno=" & CStr(mvarToAcNo) & " where DestinationAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GoldSecurity set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' GuaranteeCtrl gets three separate statements, one for each of its liability, asset
            ' and margin account columns.
            mSQLString = "Update GuaranteeCtrl set LiabilityAcNo=" & CStr(mvarToAcNo) & " where LiabilityAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GuaranteeCtrl set AssetAcNo=" & CStr(mvarToAcNo) & " where AssetAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GuaranteeCtrl set MarginAcNo=" & CStr(mvarToAcNo) & " where MarginAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GuaranteeDocument set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GuaranteeExtendHistory set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GuaranteeIssue set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' GuaranteeIssue is repointed twice, once through Acno and once through OtherBankAcNo.
            mSQLString = "Update GuaranteeIssue set OtherBankAcNo=" & CStr(mvarToAcNo) & " where OtherBankAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update GuaranteeLimit set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Guardian set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update HIBUserMaster set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update HMenuRights set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update HTrnLmtMaster set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)


            mSQLString = "Update HypoProduct set ACNO=" & CStr(mvarToAcNo) & " where ACNO =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update IBBeneficiaryAccounts set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ibc set acno=" & CStr(mvarToAcNo) & " where acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceDetails set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceMasterEntry set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceSlabDetails set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)


            mSQLString = "Update InsuranceSlabDtl set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceSlabDtlEntry set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InterestMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InterestPaymentDetail set PayToAcno=" & CStr(mvarToAcNo) & " where PayToAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update IntRateMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Introducer set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' Introducer is updated twice: rows of the account itself through Acno, and rows
            ' naming it through IntroducedByAcno.
            mSQLString = "Update Introducer set IntroducedByAcno=" & CStr(mvarToAcNo) & " where IntroducedByAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' InwardClearingFile also has two account columns, FLACNO and AcNo, each repointed by
            ' its own statement.
            mSQLString = "Update InwardClearingFile set FLACNO=" & CStr(mvarToAcNo) & " where FLACNO =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InwardClearingFile set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InwardReturn set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)


            mSQLString = "Update Lien set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LimitAccount set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LockerAccount set RefAcNo=" & CStr(mvarToAcNo) & " where RefAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LotteryGeneration set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ManagerReportMapping set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Nominees set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update OfflineLimits set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update OffLineTransactions set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PowerOfAttorney set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update QISTransaction set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)


            mSQLString = "Update RateMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Remarks set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SecurityData set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SecurityMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Signatories set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Signatures set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SolvencyCertificate set AcNo=" & CStr(mvarToAcNo) & " where AcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' StandingInstruction credit and debit columns are handled separately, in that order.
            mSQLString = "Update StandingInstruction set CreditAcno=" & CStr(mvarToAcNo) & " where CreditAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update StandingInstruction set DebitAcno=" & CStr(mvarToAcNo) & " where DebitAcno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update StopPayment set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SuretyAccount set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' TDLink changes only FlexiAcNo here. UpdateBrCodeTables, by contrast, matches TDLink
            ' on Acno.
            mSQLString = "Update TDLink set FlexiAcNo=" & CStr(mvarToAcNo) & " where FlexiAcNo =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ThirdPartyProductMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' Reaching the end without an exception means every statement ran, not that any row
            ' matched.
            mSQLString = "Update UtilityMaster set Acno=" & CStr(mvarToAcNo) & " where Acno =  " & CStr(mvarFromAcNo)
            mRetVal = Data.UpdateOtherTables(mSQLString)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UprateOtherTables", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Hands the check to the data layer. pMsg is passed by reference, so the message set there
    ''' reaches the caller. Errors are rethrown under the label GetBasetype.
    ''' </summary>
    Public Function IsvalidAcForTransfer(ByVal mAcNo As Double, ByRef pMsg As String) As Boolean
        Dim Data As dAcTypeTransfer
        Try
            Data = New dAcTypeTransfer
            Return Data.IsvalidAcForTransfer(mAcNo, pMsg)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBasetype", gModuleName)
        Finally
            Data = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Every statement matches rows on FromAcNo and writes the BranchCode property into their
    ''' BranchCode. The properties must be set first. Each statement runs on its own, row counts are
    ''' ignored, and a throw leaves the earlier tables already changed.
    ''' </summary>
    Public Sub UpdateBrCodeTables()
        ' The list includes the account's own Accounts, AccountMaster, AccountCodes, Balances and
        ' jointnames rows, which UprateOtherTables does not touch.
        Dim Data As New dAcTypeTransfer
        Dim mRetVal As Integer
        Dim mSQLString As String
        Try

            ' With BranchCode 12 and FromAcNo 1234567890 this becomes "Update AccountCodes set
            ' BranchCode = 12 where Acno = 1234567890". mvarFromAcno resolves to mvarFromAcNo
            ' because Visual Basic names are not case-sensitive.
            mSQLString = "Update AccountCodes set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update AccountMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Accounts set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update AdvanceCheques set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Balances set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update bctttransactions set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update BillsLimit set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update billslimithistory set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBook set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookNotAllowACMst set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookRequest set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookStockTrnBr set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookStockTrnHO set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ChequeBookStockTrns set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ClearingSlipBooking set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ClearingTransactions set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CurrencyChestMast set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerCardAccess set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerCardRequest set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerCards set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerInwardChqTrn set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerPISDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update CustomerSharesDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update DisbursementSchedule set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update DocumentNotRecvLog set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update DocumentReceiveMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ECSMandate set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update FDODActivation set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update ForwardBooking set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update FrozenLimit set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Guardian set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update iNPAAcMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update iNPAProjectedAcMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InspectionTransaction set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceMasterEntry set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceSlabDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceSlabDtl set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InsuranceSlabDtlEntry set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update IntAppliedDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InterestPaymentDetail set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InterestProjection set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update IntRateMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Introducer set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update InwardReturn set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' jointnames rows are matched on the number regardless of status, unlike the status 0
            ' filter TransferAccount applies when copying them.
            mSQLString = "Update jointnames set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Lien set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LimitAccount set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LimitReviewTrn set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LoanAdvRecovery set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update loandetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LoanRebate set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LoanReference set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update LoanRepaymentsSchedule set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Nominees set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update obc set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update occ set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update OutwardReturn set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PassBook set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PDC set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PDCTransaction set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PendingCharges set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PowerOfAttorney set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update PPFMASTER set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update RateMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Remarks set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SafeCustody set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SecurityChgRegHistory set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SecurityData set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SecurityDataHistory set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SecurityDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Signatories set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update Signatures set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SolvencyCertificate set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update StockTransaction set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update StopPayment set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SubsidyDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SubsidyRecDetails set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update SuretyAccount set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' TDLink is matched on Acno here, while UprateOtherTables repoints only its FlexiAcNo.
            mSQLString = "Update TDLink set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update TDSCorrectionQueue set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update TDSMaster set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            mSQLString = "Update TDSProjection set BranchCode = " & CStr(mvarBranchCode) & " where Acno = " & CStr(mvarFromAcno)
            mRetVal = Data.UpdateOtherTables(mSQLString)

            ' Leaves before the Catch, so the method ends normally only when every statement above
            ' ran without an exception.
            Exit Sub

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBrCodeTables", gModuleName)
        End Try
    End Sub
End Class
