' Manages one vault master record: its fields, its change history and its approval. GetRecord
' loads the record into rsMain, and FillProperties copies row 0 into the private fields behind the
' public properties. Callers then edit the properties and call InsertUpdateRecord. On an update,
' that method first logs field differences (RecordChanges), then writes the properties back with
' FillRs and saves through the data object. Pass and Reject each reload a record by code, set its
' approval fields and save it. The list and balance methods forward to the data layer and wrap any
' exception with the method and module names.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports System.Configuration


Public Class bVaultMaster
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVaultMaster"
    ''' <summary>
    ''' Holds the table from the last GetRecord; FillProperties, FillRs and RecordChanges all work
    ''' on its row 0, so an update expects a prior successful GetRecord on the same instance.
    ''' </summary>
    Dim rsMain As DataTable
    ' Props for Error string
    Public ErrorStr As String
    ''' <summary>
    ''' One data object per instance, reused by most methods; the transfer and head-cash lists
    ''' create a fresh dVaultMaster instead.
    ''' </summary>
    Private mobjData As New dVaultMaster

    Private mvarCode As Int32
    Private mvarVaultType As Integer
    Private mvarVaultBaseType As Integer
    Private mvarCurrencyCode As String
    Private mvarBranchCode As Integer
    Private mvarGLAcNo As Double
    Private mvarStatus As Integer
    ''' <summary>
    ''' Typed Object so it can carry whatever GetDateForDB returns; it is passed back through
    ''' GetDateForDB when saving.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer
    Private mvarAuthorised As Integer
    Private mvarSupervisor As Integer
    Private mvarOperationEntryDate As Object
    ''' <summary>
    ''' Reset at the start of Pass and set True once the record loads there.
    ''' </summary>
    Dim blnPass As Boolean
    Dim blnReject As Boolean
    Private mvarOperationmode As Short
    Private mvarOperationOpr As Integer
    Private mvarOperationSpr As Integer


    Public Property Code() As Int32
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Int32)
            mvarCode = Value
        End Set
    End Property


    Public Property VaultType() As Integer
        Get
            VaultType = mvarVaultType
        End Get
        Set(ByVal Value As Integer)
            mvarVaultType = Value
        End Set
    End Property


    Public Property VaultBaseType() As Integer
        Get
            VaultBaseType = mvarVaultBaseType
        End Get
        Set(ByVal Value As Integer)
            mvarVaultBaseType = Value
        End Set
    End Property


    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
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


    Public Property GLAcNo() As Double
        Get
            GLAcNo = mvarGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarGLAcNo = Value
        End Set
    End Property


    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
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


    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property


    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property


    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property


    Public Property OperationEntryDate() As Object
        Get
            OperationEntryDate = mvarOperationEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarOperationEntryDate = Value
        End Set
    End Property


    Public Property Operationmode() As Short
        Get
            Operationmode = mvarOperationmode
        End Get
        Set(ByVal Value As Short)
            mvarOperationmode = Value
        End Set
    End Property


    Public Property OperationOpr() As Integer
        Get
            OperationOpr = mvarOperationOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOperationOpr = Value
        End Set
    End Property


    Public Property OperationSpr() As Integer
        Get
            OperationSpr = mvarOperationSpr
        End Get
        Set(ByVal Value As Integer)
            mvarOperationSpr = Value
        End Set
    End Property
    Private ReadOnly Property objData() As dVaultMaster
        Get
            objData = mobjData
        End Get
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0, or to "" for the currency
    ''' code. It does nothing when rsMain is Nothing and expects at least one row otherwise.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsRow As DataRow
        If Not IsNothing(rsMain) Then
            rsRow = rsMain.Rows(0)
            Try
                ' IIf returns Object and evaluates both branches; the assignment to an Int32
                ' property relies on Option Strict Off for the implicit conversion. For example, a
                ' DBNull Code gives 0.
                Code = IIf(IsDBNull(rsRow("Code")), 0, rsRow("Code"))
                VaultType = IIf(IsDBNull(rsRow("VaultType")), 0, rsRow("VaultType"))
                VaultBaseType = IIf(IsDBNull(rsRow("VaultBaseType")), 0, rsRow("VaultBaseType"))
                CurrencyCode = IIf(IsDBNull(rsRow("CurrencyCode")), "", rsRow("CurrencyCode"))
                BranchCode = IIf(IsDBNull(rsRow("BranchCode")), 0, rsRow("BranchCode"))
                GLAcNo = IIf(IsDBNull(rsRow("GLAcNo")), 0, rsRow("GLAcNo"))
                Status = IIf(IsDBNull(rsRow("Status")), 0, rsRow("Status"))
                ' The date columns go through GetDateForDB instead of IIf, in both directions, so
                ' loading and saving treat dates the same way.
                EntryDate = GetDateForDB(rsRow("EntryDate"))
                EntryOpr = IIf(IsDBNull(rsRow("EntryOpr")), 0, rsRow("EntryOpr"))
                EntryNode = IIf(IsDBNull(rsRow("EntryNode")), 0, rsRow("EntryNode"))
                Authorised = IIf(IsDBNull(rsRow("Authorised")), 0, rsRow("Authorised"))
                OperationEntryDate = GetDateForDB(rsRow("OperationEntryDate"))
                Supervisor = IIf(IsDBNull(rsRow("Supervisor")), 0, rsRow("Supervisor"))
                Operationmode = IIf(IsDBNull(rsRow("Operationmode")), 0, rsRow("Operationmode"))
                OperationOpr = IIf(IsDBNull(rsRow("OperationOpr")), 0, rsRow("OperationOpr"))
                OperationSpr = IIf(IsDBNull(rsRow("OperationSpr")), 0, rsRow("OperationSpr"))
            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties: zero or empty properties become DBNull, so a field that
    ''' loads as 0 from NULL is saved back as NULL. Needs rsMain to have a row 0.
    ''' </summary>
    Private Sub FillRs()
        Dim rsRow As DataRow
        Try
            rsRow = rsMain.Rows(0)
            rsRow("Code") = IIf(Code = 0, DBNull.Value, Code)
            rsRow("VaultType") = IIf(VaultType = 0, DBNull.Value, VaultType)
            rsRow("VaultBaseType") = IIf(VaultBaseType = 0, DBNull.Value, VaultBaseType)
            rsRow("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            rsRow("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            rsRow("GLAcNo") = IIf(GLAcNo = 0, DBNull.Value, GLAcNo)
            rsRow("Status") = IIf(Status = 0, DBNull.Value, Status)
            rsRow("EntryDate") = GetDateForDB(EntryDate)
            rsRow("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
            rsRow("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            rsRow("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            rsRow("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            rsRow("OperationEntryDate") = GetDateForDB(OperationEntryDate)
            rsRow("Operationmode") = IIf(Operationmode = 0, DBNull.Value, Operationmode)
            ' Unlike the other columns, both IIf branches here give the same value, so
            ' OperationOpr and OperationSpr are stored as 0, never as NULL. For example,
            ' OperationOpr = 0 writes 0.
            rsRow("OperationOpr") = IIf(OperationOpr = 0, 0, OperationOpr)
            rsRow("OperationSpr") = IIf(OperationSpr = 0, 0, OperationSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces rsMain with the data layer's result even when it is empty. On no rows it returns
    ''' False with a resource message and leaves the properties at their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try

            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Insert and update share the same tail: write the properties into the row, save, then on
    ''' success reload the properties from the table, picking up whatever the data layer left in it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                ' A new table here has no columns, so the update path still needs rsMain loaded by
                ' GetRecord before RecordChanges and FillRs can read row 0.
                rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Called to replace rsMain with the table returned for code 0; its Boolean result
                ' is ignored. FillRs writes row 0, so this relies on that table having no rows,
                ' which makes the added row the first.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            Else
                ' Must run before FillRs, because it compares the old values still in the row
                ' against the new property values; after FillRs they would always match.
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Logs one change-history entry per edited field, comparing the stored row with the current
    ''' properties. It returns without logging when the stored Operationmode differs from the
    ''' property's. Only eight columns are compared: VaultType, VaultBaseType, CurrencyCode,
    ''' BranchCode, GLAcNo, EntryDate, EntryOpr and EntryNode. Status, authorisation and operation
    ''' fields are never logged.
    ''' </summary>
    Private Sub RecordChanges()
        Try

            Dim GetOperationmode As Short = IIf(IsDBNull(rsMain.Rows(0)("Operationmode")), 0, rsMain.Rows(0)("Operationmode"))
            If GetOperationmode <> Me.Operationmode Then Exit Sub

            Dim blnChanged As Boolean
            Dim dtOPDate As Object
            ' The working date is fetched once and used as the operation date of every entry in
            ' this batch.
            dtOPDate = FetchWorkingDate(9999)
            Dim intTransNo As Integer
            Dim objRNR As New bRunningNumbers
            ' One batch number is drawn per call, before any comparison, so it is consumed even
            ' when no field changed; every entry from this call shares it.
            intTransNo = objRNR.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Dim rsRow As DataRow

            Dim GetVaultType As Integer
            Dim GetVaultBaseType As Integer
            Dim GetCurrencyCode As String
            Dim GetBranchCode As Integer
            Dim GetGLAcNo As Double
            Dim GetEntryDate As Object
            Dim GetEntryOpr As Integer
            Dim GetEntryNode As Integer

            ' Each stored value gets the same DBNull-to-default mapping as FillProperties, so NULL
            ' against a property of 0 or "" counts as unchanged.
            rsRow = rsMain.Rows(0)
            GetVaultType = IIf(IsDBNull(rsRow("VaultType")), 0, rsRow("VaultType"))
            GetVaultBaseType = IIf(IsDBNull(rsRow("VaultBaseType")), 0, rsRow("VaultBaseType"))
            GetCurrencyCode = IIf(IsDBNull(rsRow("CurrencyCode")), "", rsRow("CurrencyCode"))
            GetBranchCode = IIf(IsDBNull(rsRow("BranchCode")), 0, rsRow("BranchCode"))
            GetGLAcNo = IIf(IsDBNull(rsRow("GLAcNo")), 0, rsRow("GLAcNo"))
            GetEntryDate = GetDateForDB(rsRow("EntryDate"))
            GetEntryOpr = IIf(IsDBNull(rsRow("EntryOpr")), 0, rsRow("EntryOpr"))
            GetEntryNode = IIf(IsDBNull(rsRow("EntryNode")), 0, rsRow("EntryNode"))

            Dim objChangeHistory As New bChangeHistory
            If GetVaultType <> Me.VaultType Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "VaultType", GetVaultType, "Old VaultType: " & GetVaultType, Me.VaultType, "New VaultType: " & Me.VaultType, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            If GetVaultBaseType <> Me.VaultBaseType Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "VaultBaseType", GetVaultBaseType, "Old VaultBaseType: " & GetVaultBaseType, Me.VaultBaseType, "New VaultBaseType: " & Me.VaultBaseType, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            If GetCurrencyCode <> Me.CurrencyCode Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "CurrencyCode", GetCurrencyCode, "Old CurrencyCode: " & GetCurrencyCode, Me.CurrencyCode, "New CurrencyCode: " & Me.CurrencyCode, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            If GetBranchCode <> Me.BranchCode Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "BranchCode", GetBranchCode, "Old BranchCode: " & GetBranchCode, Me.BranchCode, "New BranchCode: " & Me.BranchCode, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            If GetGLAcNo <> Me.GLAcNo Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "GLAcNo", GetGLAcNo, "Old GLAcNo: " & GetGLAcNo, Me.GLAcNo, "New GLAcNo: " & Me.GLAcNo, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            ' Dates are compared as text after appending "", so two Nothing values both become ""
            ' and log nothing, while the same date held in different forms may still compare
            ' unequal.
            If (GetEntryDate & "").ToString <> (Me.EntryDate & "").ToString Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "EntryDate", (GetEntryDate & "").ToString, "Old EntryDate: " & (GetEntryDate & "").ToString, (Me.EntryDate & "").ToString, "New EntryDate: " & (Me.EntryDate & "").ToString, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            If GetEntryOpr <> Me.EntryOpr Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "EntryOpr", GetEntryOpr, "Old EntryOpr: " & GetEntryOpr, Me.EntryOpr, "New EntryOpr: " & Me.EntryOpr, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If
            If GetEntryNode <> Me.EntryNode Then
                blnChanged = True
                objChangeHistory.AddChanges(9999, intTransNo, "VaultMaster", "EntryNode", GetEntryNode, "Old EntryNode: " & GetEntryNode, Me.EntryNode, "New EntryNode: " & Me.EntryNode, 0.0, 0, dtOPDate, Me.EntryOpr, 0, 0, Me.EntryNode, System.DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the data layer; any exception is rethrown through LANVOVEXError tagged with this
    ''' method's name.
    ''' </summary>
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks five required fields in order. Each failure overwrites ErrorStr, so only the last
    ''' failing message survives: with VaultType = 0 and GLAcNo = 0, the message is the GL one.
    ''' </summary>
    Public Function IsValid() As Boolean

        IsValid = False
        Try
            ErrorStr = ""
            ' IsNothing on an Integer value is always False, so the zero test does the work; for
            ' CurrencyCode, both Nothing and a blank string after Trim fail.
            If IsNothing(VaultType) OrElse VaultType = 0 Then
                ErrorStr = "VaultType is required"
            End If
            If IsNothing(VaultBaseType) OrElse VaultBaseType = 0 Then
                ErrorStr = "Vault BaseType is required"
            End If
            If IsNothing(CurrencyCode) OrElse CurrencyCode.Trim.Length = 0 Then
                ErrorStr = "Currency Code is required"
            End If
            If IsNothing(BranchCode) OrElse BranchCode = 0 Then
                ErrorStr = "Branch Code is required"
            End If
            If IsNothing(GLAcNo) OrElse GLAcNo = 0 Then
                ErrorStr = "GL A/c No is required"
            End If
            If ErrorStr.Trim.Length = 0 Then
                IsValid = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses a new data object, not mobjData, and passes the currency code through unchanged.
    ''' </summary>
    Public Function GetListForVaultTransfer(ByVal pCurrencyCode As String) As DataTable
        GetListForVaultTransfer = Nothing
        Try
            GetListForVaultTransfer = (New dVaultMaster).GetListForVaultTransfer(pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForVaultTransfer", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes both the currency and the branch filter straight to the data layer.
    ''' </summary>
    Public Function GetListForHCReceviePayment(ByVal pCurrencyCode As String, ByVal pBranchCode As Integer) As DataTable
        GetListForHCReceviePayment = Nothing
        Try
            GetListForHCReceviePayment = (New dVaultMaster).GetListForHCReceviePayment(pCurrencyCode, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForHCReceviePayment", gModuleName)
        End Try
    End Function
    Public Function GetCurrWiseVaultBalances() As DataTable
        GetCurrWiseVaultBalances = Nothing
        Try
            GetCurrWiseVaultBalances = objData.GetCurrWiseVaultBalances
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrWiseVaultBalances", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The branch overload passes pBranchCode to the matching data-layer overload; the
    ''' parameterless one above passes none.
    ''' </summary>
    Public Function GetCurrWiseVaultBalances(ByVal pBranchCode As Integer) As DataTable
        GetCurrWiseVaultBalances = Nothing
        Try
            GetCurrWiseVaultBalances = objData.GetCurrWiseVaultBalances(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrWiseVaultBalances", gModuleName)
        End Try
    End Function

    Public Function GetBaseTypeWiseVaultBalances(ByVal pCurrencyCode As String) As DataTable
        GetBaseTypeWiseVaultBalances = Nothing
        Try
            GetBaseTypeWiseVaultBalances = objData.GetBaseTypeWiseVaultBalances(pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeWiseVaultBalances", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Adds the branch code to the currency-only overload above, which the data layer receives as a
    ''' separate overload.
    ''' </summary>
    Public Function GetBaseTypeWiseVaultBalances(ByVal pCurrencyCode As String, ByVal pBranchCode As Integer) As DataTable
        GetBaseTypeWiseVaultBalances = Nothing
        Try
            GetBaseTypeWiseVaultBalances = objData.GetBaseTypeWiseVaultBalances(pCurrencyCode, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeWiseVaultBalances", gModuleName)
        End Try
    End Function

    Public Function GetBaseTypeAndCurrWiseVaultBalances(ByVal pVaultBaseType As Short, ByVal pCurrencyCode As String) As DataTable
        GetBaseTypeAndCurrWiseVaultBalances = Nothing
        Try
            GetBaseTypeAndCurrWiseVaultBalances = objData.GetBaseTypeAndCurrWiseVaultBalances(pVaultBaseType, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeAndCurrWiseVaultBalances", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as the two-argument form, with the branch code also passed to the data layer.
    ''' </summary>
    Public Function GetBaseTypeAndCurrWiseVaultBalances(ByVal pVaultBaseType As Short, ByVal pCurrencyCode As String, ByVal pBranchCode As Integer) As DataTable
        GetBaseTypeAndCurrWiseVaultBalances = Nothing
        Try
            GetBaseTypeAndCurrWiseVaultBalances = objData.GetBaseTypeAndCurrWiseVaultBalances(pVaultBaseType, pCurrencyCode, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeAndCurrWiseVaultBalances", gModuleName)
        End Try
    End Function

    Public Function GetHOVaultBalancesView() As DataTable
        GetHOVaultBalancesView = Nothing
        Try
            GetHOVaultBalancesView = objData.GetHOVaultBalancesView
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOVaultBalancesView", gModuleName)
        End Try
    End Function

    Public Function GetBranchVaultBalancesView(ByVal pBranchCode As Integer) As DataTable
        GetBranchVaultBalancesView = Nothing
        Try
            GetBranchVaultBalancesView = objData.GetBranchVaultBalancesView(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchVaultBalancesView", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Overload of GetList that forwards the branch and currency filters.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList(pBranchCode, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Approves the record with the given code. The Code parameter hides the Code property, so the
    ''' property is reached as Me.Code. If the record is not found, it returns False with ErrorStr
    ''' set by GetRecord. Otherwise it sets the approval fields and runs the save and the
    ''' vault-operation insert inside one transaction scope.
    ''' </summary>
    Public Function Pass(ByVal Code As Int32, ByVal iSpr As Int32) As Boolean
        Dim objVaultMaster As bVaultMaster
        Dim objVaultOperation As dVaultMaster
        Dim udtTransScopeOption As TransactionScopeOption
        Try
            blnPass = False : blnReject = False
            Pass = False
            If GetRecord(Code) Then
                blnPass = True
                ' OperationOpr comes from the record just loaded; an approver with the same number
                ' as that operator is refused with Msg1037, and nothing is saved.
                If iSpr = OperationOpr Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1037")
                    Pass = False
                    Exit Function
                End If

                ' Modes other than Create and Modify leave Authorised and Status as loaded.
                If Operationmode = Enums.EnumClass.OperationModeNumbers.OperationMode_Create Then
                    Authorised = 0
                    Status = Enums.EnumClass.VaultMasterStatusEnum.VaultMasterStatus_Create
                ElseIf Operationmode = Enums.EnumClass.OperationModeNumbers.OperationMode_Modify Then
                    Authorised = 0
                    Status = Enums.EnumClass.VaultMasterStatusEnum.VaultMasterStatus_Modify
                End If
                OperationSpr = iSpr

                Dim transactionOptions As New TransactionOptions()
                ' The scope uses a 60-second timeout and ReadCommitted isolation, set on the
                ' options below.
                Dim timeout As New TimeSpan(0, 0, 60)
                ' Only the exact setting "1" gives Required, so the save and the operation insert
                ' share one transaction. A missing key returns Nothing, which fails the comparison
                ' and gives Suppress, so each write runs without an ambient transaction.
                If ConfigurationManager.AppSettings.Get("TransactionScope") = "1" Then
                    udtTransScopeOption = TransactionScopeOption.Required
                Else
                    udtTransScopeOption = TransactionScopeOption.Suppress
                End If

                transactionOptions = New TransactionOptions()
                With transactionOptions
                    .IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted
                    .Timeout = timeout
                End With

                Using objScope As New TransactionScope(udtTransScopeOption, transactionOptions)
                    ' The Update mode runs RecordChanges, so the change-history entries are also
                    ' written inside this scope.
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                        objVaultOperation = New dVaultMaster

                        ' Me.Code is the property loaded by GetRecord; the operation row records
                        ' the branch, mode, operation date, entering operator and this approver.
                        objVaultOperation.InsertIntoVaultOperation(Me.Code, BranchCode, Operationmode, OperationEntryDate, EntryOpr, iSpr)

                        Pass = True
                    Else
                        Pass = False
                    End If

                    ' Reached after either branch. An exception inside the Using skips it, and
                    ' disposing an uncompleted Required scope rolls back the work.
                    If Not objScope Is Nothing Then
                        objScope.Complete()
                    End If
                End Using

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            objVaultMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reloads the record and, for Create mode, sets Status 2; for Modify mode, it sets Status 1,
    ''' clears Authorised and records the approver. It then saves through InsertUpdateRecord with no
    ''' transaction scope and no same-operator check. If the record is not found, it returns the
    ''' default False.
    ''' </summary>
    Public Function Reject(ByVal iCode As Int32, ByVal iSpr As Int32) As Boolean
        Dim objCityMaster As New dVaultMaster
        Try
            With objCityMaster
                If GetRecord(iCode) Then
                    If Operationmode = Enums.EnumClass.OperationModeNumbers.OperationMode_Create Then
                        Authorised = 0
                        Status = 2
                    ElseIf Operationmode = Enums.EnumClass.OperationModeNumbers.OperationMode_Modify Then
                        Authorised = 0
                        Status = 1
                    End If
                    OperationSpr = iSpr

                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                        Reject = True
                    Else
                        Reject = False
                        Exit Function
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            objCityMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The fourth argument to the data layer is always False here; the branch, currency and mode
    ''' filters pass through unchanged.
    ''' </summary>
    Public Function GetVaultOprList(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String, ByVal oprMode As Short) As DataTable
        GetVaultOprList = Nothing
        Try

            GetVaultOprList = objData.GetVaultOprList(pBranchCode, pCurrencyCode, oprMode, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVaultOprList", gModuleName)
        End Try
    End Function

End Class
