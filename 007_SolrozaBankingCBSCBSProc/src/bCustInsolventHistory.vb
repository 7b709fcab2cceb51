' Keeps one customer insolvency history record in memory and moves it between a DataTable and
' typed properties. The load methods fetch rows through dCustomerInsolventHistory into rsMain, and
' FillProperties copies the first row into the properties. InsertUpdateRecord copies the
' properties back with FillRs, saves the table and logs change history. After a plain save,
' UpdateCustomer applies the marking to the customer through bCustomer. The two PassReject methods
' instead set authorisation fields, may edit the customer row directly, and set blnPass or
' blnReject so the save skips UpdateCustomer.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bCustInsolventHistory
    Inherits BusinessCommon

#Region "Class-Level Declarations"

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block, so rethrown errors
    ''' identify this class and the failing method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustInsolventHistory"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarCustNo As Integer
    ''' <summary>
    ''' Date fields are Object so they can hold either a date or DBNull.Value, which is what
    ''' FillProperties loads for a null column.
    ''' </summary>
    Private mvarInsolventDate As Object
    Private mvarInsolventRemarks As String
    Private mvarEntryDate As Object
    Private mvarEntryAuthorisedDate As Object
    Private mvarEntryOpr As String
    Private mvarEntryAuthorised As Short
    Private mvarEntryStatus As Short
    Private mvarEntrySpr As Integer
    Private mvarAuthorityEntryDate As Object
    Private mvarAuthorityEntryAuthoDate As Object
    Private mvarAuthorityRemarks As String
    Private mvarAuthorityOpr As Integer
    Private mvarAuthorityEntryAutho As Short
    Private mvarAuthorityEntryStatus As Short
    Private mvarAuthoritySpr As Integer

    ''' <summary>
    ''' Set only by the PassReject methods and never cleared in this class, so once either is True
    ''' on an instance, every later InsertUpdateRecord call on that instance skips UpdateCustomer.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    ''' <summary>
    ''' The values 1 and 2 select which customer change UpdateCustomer and PassRejectForEntry apply;
    ''' any other value makes UpdateCustomer return False.
    ''' </summary>
    Private mvarMarkInd As Short
    ''' <summary>
    ''' Passed as an argument to ADDChangeHistory and UpdateChangeHistory; it is not assigned
    ''' anywhere in this class, so callers must set it before saving.
    ''' </summary>
    Public mNodeId As Integer

    ''' <summary>
    ''' Holds the table last returned by the data layer; FillProperties and FillRs work only on its
    ''' row 0, and InsertUpdateRecord saves this same table.
    ''' </summary>
    Private rsMain As DataTable

#End Region

#Region "Properties"

    Public Property AutoID() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            Return mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property InsolventDate() As Object
        Get
            Return mvarInsolventDate
        End Get
        Set(ByVal Value As Object)
            mvarInsolventDate = Value
        End Set
    End Property

    Public Property InsolventRemarks() As String
        Get
            Return mvarInsolventRemarks
        End Get
        Set(ByVal Value As String)
            mvarInsolventRemarks = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property EntryOpr() As String
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal Value As String)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntryAuthorised() As Short
        Get
            Return mvarEntryAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarEntryAuthorised = Value
        End Set
    End Property

    Public Property EntryStatus() As Short
        Get
            Return mvarEntryStatus
        End Get
        Set(ByVal Value As Short)
            mvarEntryStatus = Value
        End Set
    End Property

    Public Property EntrySpr() As Integer
        Get
            Return mvarEntrySpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntrySpr = Value
        End Set
    End Property

    Public Property AuthorityEntryDate() As Object
        Get
            Return mvarAuthorityEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorityEntryDate = Value
        End Set
    End Property

    Public Property AuthorityRemarks() As String
        Get
            Return mvarAuthorityRemarks
        End Get
        Set(ByVal Value As String)
            mvarAuthorityRemarks = Value
        End Set
    End Property

    Public Property AuthorityOpr() As Integer
        Get
            Return mvarAuthorityOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorityOpr = Value
        End Set
    End Property

    Public Property AuthorityEntryAutho() As Short
        Get
            Return mvarAuthorityEntryAutho
        End Get
        Set(ByVal Value As Short)
            mvarAuthorityEntryAutho = Value
        End Set
    End Property

    Public Property AuthorityEntryStatus() As Short
        Get
            Return mvarAuthorityEntryStatus
        End Get
        Set(ByVal Value As Short)
            mvarAuthorityEntryStatus = Value
        End Set
    End Property

    Public Property AuthoritySpr() As Integer
        Get
            Return mvarAuthoritySpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoritySpr = Value
        End Set
    End Property

    Public Property EntryAuthorisedDate() As Object
        Get
            Return mvarEntryAuthorisedDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryAuthorisedDate = Value
        End Set
    End Property

    Public Property AuthorityEntryAuthoDate() As Object
        Get
            Return mvarAuthorityEntryAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorityEntryAuthoDate = Value
        End Set
    End Property


    Public Property MarkInd() As Short
        Get
            Return mvarMarkInd
        End Get
        Set(ByVal Value As Short)
            mvarMarkInd = Value
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull becomes 0 for numbers and an empty string
    ''' for text, while dates keep DBNull.Value. Callers check that the table has a row first. Auto
    ''' is read here but is never written back by FillRs.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                CustNo = IIf(IsDBNull(.Rows(0)("CustNo")), 0, .Rows(0)("CustNo"))
                InsolventDate = IIf(IsDBNull(.Rows(0)("InsolventDate")), System.DBNull.Value, .Rows(0)("InsolventDate"))
                InsolventRemarks = IIf(IsDBNull(.Rows(0)("InsolventRemarks")), "", .Rows(0)("InsolventRemarks"))
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), System.DBNull.Value, .Rows(0)("EntryDate"))
                EntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), "", .Rows(0)("EntryOpr"))
                EntryAuthorised = IIf(IsDBNull(.Rows(0)("EntryAuthorised")), 0, .Rows(0)("EntryAuthorised"))
                EntryStatus = IIf(IsDBNull(.Rows(0)("EntryStatus")), 0, .Rows(0)("EntryStatus"))
                EntrySpr = IIf(IsDBNull(.Rows(0)("EntrySpr")), 0, .Rows(0)("EntrySpr"))
                AuthorityEntryDate = IIf(IsDBNull(.Rows(0)("AuthorityEntryDate")), System.DBNull.Value, .Rows(0)("AuthorityEntryDate"))
                AuthorityRemarks = IIf(IsDBNull(.Rows(0)("AuthorityRemarks")), "", .Rows(0)("AuthorityRemarks"))
                AuthorityOpr = IIf(IsDBNull(.Rows(0)("AuthorityOpr")), 0, .Rows(0)("AuthorityOpr"))
                AuthorityEntryAutho = IIf(IsDBNull(.Rows(0)("AuthorityEntryAutho")), 0, .Rows(0)("AuthorityEntryAutho"))
                AuthorityEntryStatus = IIf(IsDBNull(.Rows(0)("AuthorityEntryStatus")), 0, .Rows(0)("AuthorityEntryStatus"))
                AuthoritySpr = IIf(IsDBNull(.Rows(0)("AuthoritySpr")), 0, .Rows(0)("AuthoritySpr"))
                MarkInd = IIf(IsDBNull(.Rows(0)("MarkInd")), 0, .Rows(0)("MarkInd"))
                EntryAuthorisedDate = IIf(IsDBNull(.Rows(0)("EntryAuthorisedDate")), System.DBNull.Value, .Rows(0)("EntryAuthorisedDate"))
                AuthorityEntryAuthoDate = IIf(IsDBNull(.Rows(0)("AuthorityEntryAuthoDate")), System.DBNull.Value, .Rows(0)("AuthorityEntryAuthoDate"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. Zero numbers and
    ''' empty strings become DBNull, so CustNo 0 is stored as DBNull. The authorised, status and
    ''' MarkInd flags are written as they are, even when 0. A date property holding DBNull.Value is
    ''' not Nothing, but it is stored unchanged, so it still ends up DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0)("InsolventDate") = IIf(IsNothing(InsolventDate), DBNull.Value, InsolventDate)
                .Rows(0)("InsolventRemarks") = IIf(InsolventRemarks = "", DBNull.Value, InsolventRemarks)
                .Rows(0)("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
                .Rows(0)("EntryAuthorisedDate") = IIf(IsNothing(EntryAuthorisedDate), DBNull.Value, EntryAuthorisedDate)
                .Rows(0)("EntryOpr") = IIf(EntryOpr = "", DBNull.Value, EntryOpr)
                .Rows(0)("EntryAuthorised") = EntryAuthorised
                .Rows(0)("EntryStatus") = EntryStatus
                .Rows(0)("EntrySpr") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
                .Rows(0)("AuthorityEntryDate") = IIf(IsNothing(AuthorityEntryDate), DBNull.Value, AuthorityEntryDate)
                .Rows(0)("AuthorityEntryAuthoDate") = IIf(IsNothing(AuthorityEntryAuthoDate), DBNull.Value, AuthorityEntryAuthoDate)
                .Rows(0)("AuthorityRemarks") = IIf(AuthorityRemarks = "", DBNull.Value, AuthorityRemarks)
                .Rows(0)("AuthorityOpr") = IIf(AuthorityOpr = 0, DBNull.Value, AuthorityOpr)
                .Rows(0)("AuthorityEntryAutho") = AuthorityEntryAutho
                .Rows(0)("AuthorityEntryStatus") = AuthorityEntryStatus
                .Rows(0)("AuthoritySpr") = IIf(AuthoritySpr = 0, DBNull.Value, AuthoritySpr)
                .Rows(0)("MarkInd") = MarkInd
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub
#End Region

#Region "Public Methods"

    Public Function GetRecord(ByVal lngAuto As Integer) As Boolean
        Dim dCustLedger As dCustomerInsolventHistory
        Try
            dCustLedger = New dCustomerInsolventHistory
            rsMain = dCustLedger.GetRecord(lngAuto)

            ' Rows.Count is used as a Boolean, so any nonzero count loads the first row. With no
            ' rows, the properties keep their previous values and the function returns False.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dCustLedger = Nothing
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dCustLedger As dCustomerInsolventHistory
        Try
            dCustLedger = New dCustomerInsolventHistory
            ' A new table is built when nothing has been loaded or when inserting. In Update mode,
            ' the row loaded earlier by GetRecord or GetRecordForAuthorityByCustNo is overwritten
            ' instead.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Replaces rsMain with the data layer's result for key 0. FillRs later fills row
                ' 0, so this relies on that result holding no rows: that leaves the row added
                ' below as row 0 and keeps the caller's property values.
                GetRecord(0)
                ' Runs after GetRecord(0), so a new record's entry date is the branch's working
                ' date, looked up from the BranchCode the caller has already set.
                EntryDate = FetchWorkingDate(BranchCode)
                Dim rw As DataRow
                rw = rsMain.NewRow
                rsMain.Rows.Add(rw)
            End If
            FillRs()


            InsertUpdateRecord = dCustLedger.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then
                ' When UpdateMode equals 1, the key assigned by the save is read back from row 0,
                ' where Val of DBNull & "" gives 0, and a change history entry is added for the
                ' customer.
                If UpdateMode = 1 Then

                    AutoID = Val(rsMain.Rows(0)("Auto") & "")
                    Call ADDChangeHistory(BranchCode, "CustomerInsolventHistory", "CustNo", CustNo, "Customer Insolvent Marking : " & CustNo, CustNo, 0, EntryOpr, 0, 0, mNodeId, AutoID, CustNo, Nothing, Nothing, 0)
                End If


                ' If neither flag is set, the function returns UpdateCustomer's result in place of
                ' the save's. After either PassReject method has run on this instance, the
                ' customer update is skipped and the result is the history save alone.
                If Not blnPass And Not blnReject Then
                    InsertUpdateRecord = UpdateCustomer()
                End If


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dCustLedger = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the first record the data layer returns for the branch and customer into the
    ''' properties; returns False and leaves the properties unchanged when nothing is found.
    ''' </summary>
    Public Function GetRecordForAuthorityByCustNo(ByVal lngBranchId As Integer, ByVal lngCustNo As Integer) As Boolean
        Dim dCustLedger As dCustomerInsolventHistory
        Try
            dCustLedger = New dCustomerInsolventHistory
            rsMain = dCustLedger.GetRecordForAuthorityByCustNo(lngBranchId, lngCustNo)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordForAuthorityByCustNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForAuthorityByCustNo", gModuleName)
        Finally
            dCustLedger = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Pass-through to the data layer; intMark and the optional pSpr (0 by default) are forwarded
    ''' unchanged.
    ''' </summary>
    Public Function GetListForInsolventEntryAuthorisation(ByVal lngBranchId As Integer, ByVal intMark As Short, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dCustLedger As dCustomerInsolventHistory
        Try
            dCustLedger = New dCustomerInsolventHistory
            GetListForInsolventEntryAuthorisation = dCustLedger.GetListForInsolventEntryAuthorisation(lngBranchId, intMark, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForInsolventEntryAuthorisation", gModuleName)
        Finally
            dCustLedger = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through returning the data layer's table for the branch.
    ''' </summary>
    Public Function GetAuthorityToOperateListForAutho(ByVal lngBranchId As Integer) As DataTable
        Dim dCustLedger As dCustomerInsolventHistory
        Try
            dCustLedger = New dCustomerInsolventHistory
            GetAuthorityToOperateListForAutho = dCustLedger.GetAuthorityToOperateListForAutho(lngBranchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthorityToOperateListForAutho", gModuleName)
        Finally
            dCustLedger = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the history row by lngAuto and the customer row by its CustNo, then stamps
    ''' EntryAuthorised 1, EntrySpr and the branch's working date. It saves the customer row first
    ''' and the history row second. Returns False when no record is found or intPassReject is
    ''' neither Pass nor Reject.
    ''' </summary>
    Public Function PassRejectForEntry(ByVal intPassReject As TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer) As Boolean

        Dim dCustomer As dCustomer
        Dim blnSuccess As Boolean
        Dim rsCustomer As DataTable
        Dim iDate As Object

        Try
            dCustomer = New dCustomer
            iDate = FetchWorkingDate(lngBranchId)

            If GetRecord(lngAuto) Then
                rsCustomer = dCustomer.GetRecord(CustNo)
                EntryAuthorised = 1
                EntrySpr = iSpr
                EntryAuthorisedDate = iDate

                If intPassReject = TransactionPassRejectEnum.Pass Then
                    ' Set before InsertUpdateRecord so that this save does not also call
                    ' UpdateCustomer.
                    blnPass = True
                    If rsCustomer.Rows.Count > 0 Then
                        rsCustomer.Rows(0)("Authorised") = 0
                        ' Changes only the history record's InsolventDate, which FillRs then
                        ' stores as DBNull; the customer row's InsolventDate is not touched in
                        ' this branch.
                        If MarkInd = 2 Then InsolventDate = System.DBNull.Value
                        blnSuccess = dCustomer.InsertUpdateRecord(rsCustomer)
                    End If
                    ' This result replaces the customer save's result, so the method reports the
                    ' history save. UpdateChangeHistory, with 1 as its fifth argument, runs only
                    ' when this save succeeds.
                    blnSuccess = InsertUpdateRecord(DataUpdateEnum.Update)

                    If blnSuccess Then
                        UpdateChangeHistory(BranchCode, "CUSTOMERINSOLVENTHISTORY", 0, iSpr, 1, mNodeId, lngAuto, CustNo, Nothing)
                    End If

                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

                    blnReject = True
                    ' 9 is the entry status written on rejection; it is saved with the history row
                    ' below.
                    EntryStatus = 9
                    If rsCustomer.Rows.Count > 0 Then
                        rsCustomer.Rows(0)("Authorised") = 0
                        ' Rejection writes the customer flags back. For MarkInd 1, InSolvent and
                        ' AuthorityToOperate go to 0 and the date is cleared. For MarkInd 2,
                        ' InSolvent is set to 1 and AuthorityToOperate to 9.
                        If MarkInd = 1 Then
                            rsCustomer.Rows(0)("InSolvent") = 0
                            rsCustomer.Rows(0)("AuthorityToOperate") = 0
                            rsCustomer.Rows(0)("InsolventDate") = System.DBNull.Value
                        ElseIf MarkInd = 2 Then
                            rsCustomer.Rows(0)("InSolvent") = 1
                            rsCustomer.Rows(0)("AuthorityToOperate") = 9
                        End If
                        blnSuccess = dCustomer.InsertUpdateRecord(rsCustomer)
                    End If
                    blnSuccess = InsertUpdateRecord(DataUpdateEnum.Update)

                    If blnSuccess Then
                        ' Same call as the pass branch, but with 0 instead of 1 as the fifth
                        ' argument.
                        UpdateChangeHistory(BranchCode, "CUSTOMERINSOLVENTHISTORY", 0, iSpr, 0, mNodeId, lngAuto, CustNo, Nothing)
                    End If

                End If

                PassRejectForEntry = blnSuccess

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForEntry", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Handles the authority fields only; the customer row is not touched. Pass stamps the working
    ''' date, AuthorityEntryAutho 1 and iSpr. Reject blanks the authority date, operator and
    ''' remarks, which FillRs turns into DBNull. Both save in Update mode after setting a flag, so
    ''' UpdateCustomer is skipped, and both return False when no record matches lngAuto.
    ''' </summary>
    Public Function PassRejectForAuthority(ByVal intPassReject As TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer) As Boolean

        Dim blnSuccess As Boolean
        Dim iDate As Object

        Try
            iDate = FetchWorkingDate(lngBranchId)

            If GetRecord(lngAuto) Then
                If intPassReject = TransactionPassRejectEnum.Pass Then
                    blnPass = True
                    AuthorityEntryAuthoDate = iDate
                    AuthorityEntryAutho = 1
                    AuthoritySpr = iSpr
                    blnSuccess = InsertUpdateRecord(DataUpdateEnum.Update)
                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then
                    blnReject = True
                    AuthorityEntryDate = DBNull.Value
                    AuthorityOpr = 0
                    AuthorityRemarks = ""
                    blnSuccess = InsertUpdateRecord(DataUpdateEnum.Update)
                End If

                PassRejectForAuthority = blnSuccess

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForAuthority", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Applies MarkInd to the customer through bCustomer.MarkUnMarkInsolvent. For 1, the record's
    ''' InsolventDate is handed to bCustomer before the call; for 2 it is not. Any other MarkInd
    ''' returns False without calling bCustomer.
    ''' </summary>
    Public Function UpdateCustomer() As Boolean

        Dim bCustomer As bCustomer

        Try
            bCustomer = New bCustomer
            If MarkInd = 1 Then
                bCustomer.InsolventDate = InsolventDate
                UpdateCustomer = bCustomer.MarkUnMarkInsolvent(CustNo, 1)
            End If

            If MarkInd = 2 Then
                UpdateCustomer = bCustomer.MarkUnMarkInsolvent(CustNo, 2)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomer", gModuleName)
        Finally
            bCustomer = Nothing
        End Try
    End Function
#End Region

End Class
