' Keeps one customer death-marking or un-marking record in memory and loads and saves it through
' dCustomerDeathHistory, using the single-row table rsMain. GetRecord fills rsMain and copies its
' columns into the properties with FillProperties. InsertUpdateRecord copies the properties back
' with FillRs and saves them, and adds a fresh row first when inserting. PassRejectForEntry and
' PassRejectForAuthority load a record, adjust the linked customer row through dCustomer, stamp
' the authorisation fields and then save through InsertUpdateRecord. They also set blnPass or
' blnReject, and these flags decide what InsertUpdateRecord does after the save; nothing in this
' class clears them, so one instance carries its rsMain and flags from call to call.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bCustomerDeathHistory : Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block here, so a rethrown error
    ''' carries both names.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDeathHistory"

    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    ''' <summary>
    ''' The date fields are Object so they can hold DBNull.Value. FillProperties stores DBNull for a
    ''' null column, and FillRs still writes that value back as a database null, because it only
    ''' replaces Nothing with DBNull.Value.
    ''' </summary>
    Private mvarDeathDate As Object 'local copy
    Private mvarIntimationDate As Object 'local copy
    Private mvarEntryDate As Object 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarEntryAuthorisedDate As Object 'local copy
    Private mvarEntrySpr As Integer 'local copy
    ''' <summary>
    ''' Set to 1 by PassRejectForEntry on both pass and reject, and written to the row as it stands,
    ''' so 0 stays 0 rather than becoming null.
    ''' </summary>
    Private mvarEntryAuthorised As Short 'local copy
    ''' <summary>
    ''' Set to 9 when the entry is rejected in PassRejectForEntry.
    ''' </summary>
    Private mvarEntryStatus As Short 'local copy
    Private mvarAuthorityEntryDate As Object 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarAuthorityEntryOpr As Integer 'local copy
    Private mvarAuthorityEntryAuthDate As Object 'local copy
    Private mvarAuthorityEntrySpr As Integer 'local copy
    Private mvarAuthorityEntryAuthorised As Short 'local copy
    Private mvarAuthorityEntryStatus As Short 'local copy
    ''' <summary>
    ''' 1 means the customer is being marked as dead and 2 means un-marked. Several branches in
    ''' InsertUpdateRecord and the pass/reject methods test for exactly these values.
    ''' </summary>
    Private mvarMarkInd As Short 'local copy
    ''' <summary>
    ''' Set by PassRejectForEntry or PassRejectForAuthority before they call InsertUpdateRecord.
    ''' While both are False, a save also pushes the mark to the customer through UpdateCustomer.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean

    ''' <summary>
    ''' Passed to ADDChangeHistory and UpdateChangeHistory, so the caller must set it before saving
    ''' or authorising.
    ''' </summary>
    Public mNodeId As Integer
    ''' <summary>
    ''' Every method reads and writes only Rows(0) of this table.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' After an insert, InsertUpdateRecord overwrites this with the Auto value read back from the
    ''' saved row.
    ''' </summary>
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property DeathDate() As Object
        Get
            DeathDate = mvarDeathDate
        End Get
        Set(ByVal Value As Object)
            mvarDeathDate = Value
        End Set
    End Property

    Public Property IntimationDate() As Object
        Get
            IntimationDate = mvarIntimationDate
        End Get
        Set(ByVal Value As Object)
            mvarIntimationDate = Value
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

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntryAuthorisedDate() As Object
        Get
            EntryAuthorisedDate = mvarEntryAuthorisedDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryAuthorisedDate = Value
        End Set
    End Property

    Public Property EntrySpr() As Integer
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntrySpr = Value
        End Set
    End Property

    Public Property EntryAuthorised() As Short
        Get
            EntryAuthorised = mvarEntryAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarEntryAuthorised = Value
        End Set
    End Property

    Public Property EntryStatus() As Short
        Get
            EntryStatus = mvarEntryStatus
        End Get
        Set(ByVal Value As Short)
            mvarEntryStatus = Value
        End Set
    End Property

    Public Property AuthorityEntryDate() As Object
        Get
            AuthorityEntryDate = mvarAuthorityEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorityEntryDate = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property AuthorityEntryOpr() As Integer
        Get
            AuthorityEntryOpr = mvarAuthorityEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorityEntryOpr = Value
        End Set
    End Property

    Public Property AuthorityEntryAuthDate() As Object
        Get
            AuthorityEntryAuthDate = mvarAuthorityEntryAuthDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorityEntryAuthDate = Value
        End Set
    End Property

    Public Property AuthorityEntrySpr() As Integer
        Get
            AuthorityEntrySpr = mvarAuthorityEntrySpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorityEntrySpr = Value
        End Set
    End Property

    Public Property AuthorityEntryAuthorised() As Short
        Get
            AuthorityEntryAuthorised = mvarAuthorityEntryAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorityEntryAuthorised = Value
        End Set
    End Property

    Public Property AuthorityEntryStatus() As Short
        Get
            AuthorityEntryStatus = mvarAuthorityEntryStatus
        End Get
        Set(ByVal Value As Short)
            mvarAuthorityEntryStatus = Value
        End Set
    End Property

    Public Property MarkInd() As Short
        Get
            MarkInd = mvarMarkInd
        End Get
        Set(ByVal Value As Short)
            mvarMarkInd = Value
        End Set
    End Property


    ''' <summary>
    ''' Needs rsMain to have at least one row, which GetRecord and MarkEntryForAuthority check
    ''' first. A null integer column becomes 0, a null date becomes DBNull.Value and a null Remarks
    ''' becomes "", and Option Strict Off lets IIf's Object result convert to each property type.
    ''' </summary>
    Private Sub FillProperties()

        Dim r As DataTable

        Try

            r = rsMain

            AutoID = IIf(IsDBNull(r.Rows(0).Item("Auto")), 0, r.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(r.Rows(0).Item("BranchCode")), 0, r.Rows(0).Item("BranchCode"))
            CustNo = IIf(IsDBNull(r.Rows(0).Item("CustNo")), 0, r.Rows(0).Item("CustNo"))
            DeathDate = IIf(IsDBNull(r.Rows(0).Item("DeathDate")), System.DBNull.Value, r.Rows(0).Item("DeathDate"))
            IntimationDate = IIf(IsDBNull(r.Rows(0).Item("IntimationDate")), System.DBNull.Value, r.Rows(0).Item("IntimationDate"))
            EntryDate = IIf(IsDBNull(r.Rows(0).Item("EntryDate")), System.DBNull.Value, r.Rows(0).Item("EntryDate"))
            EntryOpr = IIf(IsDBNull(r.Rows(0).Item("EntryOpr")), 0, r.Rows(0).Item("EntryOpr"))
            EntryAuthorisedDate = IIf(IsDBNull(r.Rows(0).Item("EntryAuthorisedDate")), System.DBNull.Value, r.Rows(0).Item("EntryAuthorisedDate"))
            EntrySpr = IIf(IsDBNull(r.Rows(0).Item("EntrySpr")), 0, r.Rows(0).Item("EntrySpr"))
            EntryAuthorised = IIf(IsDBNull(r.Rows(0).Item("EntryAuthorised")), 0, r.Rows(0).Item("EntryAuthorised"))
            EntryStatus = IIf(IsDBNull(r.Rows(0).Item("EntryStatus")), 0, r.Rows(0).Item("EntryStatus"))
            AuthorityEntryDate = IIf(IsDBNull(r.Rows(0).Item("AuthorityEntryDate")), System.DBNull.Value, r.Rows(0).Item("AuthorityEntryDate"))
            Remarks = IIf(IsDBNull(r.Rows(0).Item("Remarks")), "", r.Rows(0).Item("Remarks"))
            AuthorityEntryOpr = IIf(IsDBNull(r.Rows(0).Item("AuthorityEntryOpr")), 0, r.Rows(0).Item("AuthorityEntryOpr"))
            AuthorityEntryAuthDate = IIf(IsDBNull(r.Rows(0).Item("AuthorityEntryAuthDate")), System.DBNull.Value, r.Rows(0).Item("AuthorityEntryAuthDate"))
            AuthorityEntrySpr = IIf(IsDBNull(r.Rows(0).Item("AuthorityEntrySpr")), 0, r.Rows(0).Item("AuthorityEntrySpr"))
            AuthorityEntryAuthorised = IIf(IsDBNull(r.Rows(0).Item("AuthorityEntryAuthorised")), 0, r.Rows(0).Item("AuthorityEntryAuthorised"))
            AuthorityEntryStatus = IIf(IsDBNull(r.Rows(0).Item("AuthorityEntryStatus")), 0, r.Rows(0).Item("AuthorityEntryStatus"))
            MarkInd = IIf(IsDBNull(r.Rows(0).Item("MarkInd")), 0, r.Rows(0).Item("MarkInd"))

            ' Drops only the local alias; rsMain still holds the table.
            r = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The reverse of FillProperties. Integer columns holding 0, empty Remarks and dates holding
    ''' Nothing are written as nulls, so a real zero cannot be stored in those columns. The Auto
    ''' column is not written here.
    ''' </summary>
    Private Sub FillRs()

        Dim r As DataTable

        Try

            r = rsMain

            ' Example: with BranchCode = 0, IIf picks DBNull.Value and the column is saved as
            ' null.
            r.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            r.Rows(0).Item("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)
            r.Rows(0).Item("DeathDate") = IIf(IsNothing(DeathDate), System.DBNull.Value, DeathDate)
            r.Rows(0).Item("IntimationDate") = IIf(IsNothing(IntimationDate), System.DBNull.Value, IntimationDate)
            r.Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), System.DBNull.Value, EntryDate)
            r.Rows(0).Item("EntryOpr") = IIf(EntryOpr = 0, System.DBNull.Value, EntryOpr)
            r.Rows(0).Item("EntryAuthorisedDate") = IIf(IsNothing(EntryAuthorisedDate), System.DBNull.Value, EntryAuthorisedDate)
            r.Rows(0).Item("EntrySpr") = IIf(EntrySpr = 0, System.DBNull.Value, EntrySpr)
            ' These status and indicator columns skip the zero-to-null mapping, so 0 is stored as
            ' 0.
            r.Rows(0).Item("EntryAuthorised") = EntryAuthorised
            r.Rows(0).Item("EntryStatus") = EntryStatus
            r.Rows(0).Item("AuthorityEntryDate") = IIf(IsNothing(AuthorityEntryDate), System.DBNull.Value, AuthorityEntryDate)
            r.Rows(0).Item("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
            r.Rows(0).Item("AuthorityEntryOpr") = IIf(AuthorityEntryOpr = 0, System.DBNull.Value, AuthorityEntryOpr)
            r.Rows(0).Item("AuthorityEntryAuthDate") = IIf(IsNothing(AuthorityEntryAuthDate), System.DBNull.Value, AuthorityEntryAuthDate)
            r.Rows(0).Item("AuthorityEntrySpr") = IIf(AuthorityEntrySpr = 0, System.DBNull.Value, AuthorityEntrySpr)
            r.Rows(0).Item("AuthorityEntryAuthorised") = AuthorityEntryAuthorised
            r.Rows(0).Item("AuthorityEntryStatus") = AuthorityEntryStatus
            r.Rows(0).Item("MarkInd") = MarkInd

            r = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row is found; otherwise the result stays False. rsMain is still
    ''' replaced by the empty table, and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer) As Boolean

        Dim pMethodName As String = ""
        Dim dbCustomerDeathHistory As dCustomerDeathHistory

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory

            rsMain = dbCustomerDeathHistory.GetRecord(lngAuto, pMethodName)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            dbCustomerDeathHistory = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Relies on the properties being set, or on rsMain already holding the loaded row when
    ''' UpdateMode is Update, as the pass/reject methods arrange by calling GetRecord first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim dbCustomerDeathHistory As dCustomerDeathHistory

        InsertUpdateRecord = True

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory

            ' On insert, GetRecord(0) replaces rsMain with whatever the data layer returns for
            ' Auto 0. If that table has no rows, the caller's property values survive and the new
            ' row added below becomes Rows(0) for FillRs.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable

                GetRecord(0)

                ' On insert the entry date is always the branch working date, and any value the
                ' caller set is overwritten.
                EntryDate = FetchWorkingDate(BranchCode)

                Dim lvRow As DataRow
                lvRow = rsMain.NewRow

                rsMain.Rows.Add(lvRow)
            End If

            FillRs()
            ' This save result replaces the initial True value.
            InsertUpdateRecord = dbCustomerDeathHistory.InsertUpdateRecord(rsMain)

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Appending "" lets Val handle a null Auto. Example: DBNull & "" gives "", and
                ' Val("") gives 0.
                AutoID = Val(rsMain.Rows(0).Item("Auto") & "")

                ' MarkInd 2 logs an un-marking, and any other value logs a marking.
                If MarkInd = 2 Then
                    ADDChangeHistory(BranchCode, "CUSTOMERDEATHHISTORY", "CustNo", CustNo, "Customer Death Un-Marking : " & CustNo, CustNo, 0, EntryOpr, 0, 0, mNodeId, AutoID, CustNo, Nothing, Nothing, 0)
                Else
                    ADDChangeHistory(BranchCode, "CUSTOMERDEATHHISTORY", "CustNo", CustNo, "Customer Death Marking : " & CustNo, CustNo, 0, EntryOpr, 0, 0, mNodeId, AutoID, CustNo, Nothing, Nothing, 0)
                End If
            End If

            ' Follow-up steps run only when the history save succeeded. Each of them replaces the
            ' return value with its own result.
            If InsertUpdateRecord = True Then
                ' A plain save pushes the mark to the customer, a rejection does nothing more, and
                ' a pass with MarkInd 2 calls MakeDeathEntryDirty. If MarkInd is neither 1 nor 2,
                ' UpdateCustomer returns False.
                If blnPass = False And blnReject = False Then
                    InsertUpdateRecord = UpdateCustomer()
                End If

                If blnPass = True Then
                    If MarkInd = 2 Then
                        InsertUpdateRecord = dbCustomerDeathHistory.MakeDeathEntryDirty(CustNo)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            dbCustomerDeathHistory = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Passes the call straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetRecordForAuthorityByCustNo(ByVal lngBranchId As Integer, ByVal lngCustNo As Integer) As DataTable

        Dim dbCustomerDeathHistory As dCustomerDeathHistory

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory

            GetRecordForAuthorityByCustNo = dbCustomerDeathHistory.GetRecordForAuthorityByCustNo(lngBranchId, lngCustNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForAuthorityByCustNo", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' pSpr defaults to 0 and is forwarded unchanged.
    ''' </summary>
    Public Function GetListForDeathEntryAuthorisation(ByVal lngBranchId As Integer, ByVal intMarkInd As Short, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dbCustomerDeathHistory As dCustomerDeathHistory

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory
            GetListForDeathEntryAuthorisation = dbCustomerDeathHistory.GetListForDeathEntryAuthorisation(lngBranchId, intMarkInd, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDeathEntryAuthorisation", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Passes the call straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetAuthorityToOperateListForAutho(ByVal lngBranchId As Integer) As DataTable

        Dim dbCustomerDeathHistory As dCustomerDeathHistory

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory

            GetAuthorityToOperateListForAutho = dbCustomerDeathHistory.GetAuthorityToOperateListForAutho(lngBranchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthorityToOperateListForAutho", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False and changes nothing if no record matches lngAuto. Both pass and reject set
    ''' EntryAuthorised to 1 and record the checker and the working date before the branch-specific
    ''' changes.
    ''' </summary>
    Public Function PassRejectForEntry(ByVal intPassReject As TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer) As Boolean

        Dim pWorkingDate As Object
        Dim dbCustomer As dCustomer
        Dim rsCustomer As DataTable
        Dim pMethodName As String = ""

        Try

            pWorkingDate = FetchWorkingDate(lngBranchId)

            dbCustomer = New dCustomer

            If GetRecord(lngAuto) = True Then

                ' Loads the customer row by the CustNo that GetRecord just filled in.
                rsCustomer = dbCustomer.GetRecord(CustNo, pMethodName)

                EntryAuthorised = 1

                EntrySpr = iSpr
                EntryAuthorisedDate = pWorkingDate

                If intPassReject = TransactionPassRejectEnum.Pass Then

                    blnPass = True

                    If rsCustomer.Rows.Count > 0 Then

                        ' Passing an un-marking clears the customer's death date. Passing a
                        ' marking changes accounts only when GetBankNature() returns 20.
                        If MarkInd = 2 Then

                            rsCustomer.Rows(0).Item("DeathDate") = System.DBNull.Value

                        ElseIf GetBankNature() = 20 Then

                            'To Change Status of All Accounts to DB 
                            Dim cAccount As New dAccounts
                            cAccount.UpdateAccountStatusAddRemarks(CustNo, EntryOpr, iSpr)
                        End If

                        ' The customer row is saved with Authorised reset to 0 in both the marking
                        ' and un-marking cases.
                        rsCustomer.Rows(0).Item("Authorised") = 0

                        PassRejectForEntry = dbCustomer.InsertUpdateRecord(rsCustomer)
                    End If

                    ' blnPass is now True, so this save skips UpdateCustomer and, for MarkInd 2,
                    ' calls MakeDeathEntryDirty. Its result replaces the customer save result, so
                    ' the return value reflects only the history save.
                    PassRejectForEntry = InsertUpdateRecord(DataUpdateEnum.Update)

                    If PassRejectForEntry = True Then
                        ' The fifth argument is 1 here and 0 in the reject branch.
                        UpdateChangeHistory(BranchCode, "CustomerDeathHistory", 0, iSpr, 1, mNodeId, lngAuto, CustNo, Nothing)
                    End If

                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

                    blnReject = True

                    ' A rejected entry is stored with status 9.
                    EntryStatus = 9

                    If rsCustomer.Rows.Count > 0 Then
                        rsCustomer.Rows(0).Item("Authorised") = 0

                        ' Rejecting a marking clears the customer's death flag, death date and
                        ' AuthorityToOperate.
                        If MarkInd = 1 Then
                            rsCustomer.Rows(0).Item("Death") = 0
                            rsCustomer.Rows(0).Item("DeathDate") = System.DBNull.Value
                            rsCustomer.Rows(0).Item("AuthorityToOperate") = 0
                        End If

                        ' Rejecting an un-marking restores Death = 1 and AuthorityToOperate = 9.
                        If MarkInd = 2 Then
                            rsCustomer.Rows(0).Item("Death") = 1
                            rsCustomer.Rows(0).Item("AuthorityToOperate") = 9
                        End If

                        PassRejectForEntry = dbCustomer.InsertUpdateRecord(rsCustomer)
                    End If

                    ' blnReject is True, so InsertUpdateRecord saves the history row without
                    ' calling UpdateCustomer.
                    PassRejectForEntry = InsertUpdateRecord(DataUpdateEnum.Update)

                    If PassRejectForEntry = True Then
                        UpdateChangeHistory(BranchCode, "CustomerDeathHistory", 0, iSpr, 0, mNodeId, lngAuto, CustNo, Nothing)
                    End If
                End If

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForEntry", gModuleName)

        Finally
            rsCustomer = Nothing
            dbCustomer = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns False and changes nothing if no record matches lngAuto. Unlike PassRejectForEntry,
    ''' neither branch writes change history.
    ''' </summary>
    Public Function PassRejectForAuthority(ByVal intPassReject As TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer) As Boolean

        Dim pWorkingDate As Object
        Dim dbCustomer As dCustomer
        Dim rsCustomer As DataTable
        Dim pMethodName As String = ""

        Try

            pWorkingDate = FetchWorkingDate(lngBranchId)

            dbCustomer = New dCustomer

            If GetRecord(lngAuto) = True Then

                rsCustomer = dbCustomer.GetRecord(CustNo, pMethodName)

                If intPassReject = TransactionPassRejectEnum.Pass Then

                    blnPass = True

                    If rsCustomer.Rows.Count > 0 Then

                        ' Passing the authority clears the customer's AuthorityToOperate before
                        ' the history row is stamped.
                        rsCustomer.Rows(0).Item("AuthorityToOperate") = 0

                        PassRejectForAuthority = dbCustomer.InsertUpdateRecord(rsCustomer)

                    End If

                    AuthorityEntryAuthDate = pWorkingDate
                    AuthorityEntryAuthorised = 1
                    AuthorityEntrySpr = iSpr

                    ' blnPass is True here as well, so when MarkInd is 2 this save also calls
                    ' MakeDeathEntryDirty.
                    PassRejectForAuthority = InsertUpdateRecord(DataUpdateEnum.Update)

                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

                    blnReject = True

                    ' Rejecting clears what MarkEntryForAuthority recorded. FillRs writes DBNull,
                    ' 0 and "" as nulls, so the date, operator and remarks columns all become
                    ' null.
                    AuthorityEntryDate = System.DBNull.Value
                    AuthorityEntryOpr = 0
                    Remarks = ""

                    PassRejectForAuthority = InsertUpdateRecord(DataUpdateEnum.Update)
                End If

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForAuthority", gModuleName)

        Finally
            rsCustomer = Nothing
            dbCustomer = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Called by InsertUpdateRecord only while neither blnPass nor blnReject is set. It returns
    ''' False when MarkInd is neither 1 nor 2.
    ''' </summary>
    Public Function UpdateCustomer() As Boolean
        Dim cCustomer As bCustomer

        Try
            cCustomer = New bCustomer

            If MarkInd = 1 Then 'Marking Customer as Death
                ' Only the marking path passes a death date to bCustomer before the call.
                cCustomer.DeathDate = DeathDate
                UpdateCustomer = cCustomer.MarkUnMarkDeath(CustNo, 1)
            End If

            If MarkInd = 2 Then 'UnMarking Customer as Death
                UpdateCustomer = cCustomer.MarkUnMarkDeath(CustNo, 2)
            End If

            Return UpdateCustomer

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomer", gModuleName)
        Finally
            cCustomer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the call straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetListToMarkAuthorityToOperate(ByVal pBranchId As Integer) As DataTable

        Dim dbCustomerDeathHistory As dCustomerDeathHistory

        Try
            dbCustomerDeathHistory = New dCustomerDeathHistory
            GetListToMarkAuthorityToOperate = dbCustomerDeathHistory.GetListToMarkAuthorityToOperate(pBranchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkAuthorityToOperate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the row directly instead of going through GetRecord, stamps the authority entry date
    ''' and operator from the arguments, and saves. Because InsertUpdateRecord is not used, no
    ''' customer update or change history follows. It returns False when the record is missing.
    ''' </summary>
    Public Function MarkEntryForAuthority(ByVal pAutoNo As Integer, ByVal pBranchId As Integer, ByVal pWorkingDate As Object, ByVal pOpr As Integer) As Boolean
        Dim dbCustomerDeathHistory As dCustomerDeathHistory
        Dim pMethodName As String = ""

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory

            rsMain = dbCustomerDeathHistory.GetRecord(pAutoNo, pMethodName)

            If rsMain.Rows.Count > 0 Then

                FillProperties()

                AuthorityEntryDate = pWorkingDate
                AuthorityEntryOpr = pOpr

                FillRs()

                MarkEntryForAuthority = dbCustomerDeathHistory.InsertUpdateRecord(rsMain)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkEntryForAuthority", gModuleName)

        Finally
            dbCustomerDeathHistory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True even when no history row matches, and the results of the individual saves are
    ''' ignored. Each row loads the record whose Auto equals FirstCode, which also overwrites this
    ''' object's properties.
    ''' </summary>
    Public Function ReverseCustomerDeathHistory(ByRef rsHist As DataTable) As Boolean

        Dim dbCustomerDeathHistory As dCustomerDeathHistory
        Dim rsChange As DataRow
        Dim lngFld As Short

        Try

            dbCustomerDeathHistory = New dCustomerDeathHistory

            ReverseCustomerDeathHistory = True

            If rsHist.Rows.Count > 0 Then

                For Each rsChange In rsHist.Rows

                    If GetRecord(rsChange.Item("FirstCode")) = True Then

                        ' FieldCode is compared with column positions, so a FieldCode outside 0 to
                        ' Columns.Count - 1 changes nothing. Example: FieldCode 3 with OldValue
                        ' "x" writes "x" into column 3.
                        For lngFld = 0 To rsMain.Columns.Count - 1

                            If rsChange.Item("FieldCode") = lngFld Then

                                ' The comparison ignores case and surrounding spaces. A logged
                                ' "NEW RECORD" sets Status to 9 instead of restoring a value.
                                If UCase(Trim(rsChange.Item("OldValue") & "")) = "NEW RECORD" Then
                                    rsMain.Rows(0).Item("Status") = 9
                                Else
                                    rsMain.Rows(0).Item(lngFld) = rsChange.Item("OldValue")
                                End If

                                dbCustomerDeathHistory.InsertUpdateRecord(rsMain)

                                ' At most one column is changed and saved per history row.
                                Exit For
                            End If
                        Next
                    End If
                Next

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseCustomerDeathHistory", gModuleName)

        Finally
            dbCustomerDeathHistory = Nothing
        End Try

    End Function

End Class
