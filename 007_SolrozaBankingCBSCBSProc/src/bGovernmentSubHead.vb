' Loads, validates and saves one government sub-head record through the dGovernmentSubHead data
' layer. The record moves between rsMain, a DataTable whose first row holds it, and the public
' properties. GetRecord fills rsMain and copies row 0 into the properties with FillProperties.
' InsertUpdateRecord copies the properties back with FillRs, hands the table to the data layer,
' then reloads the properties from it. For an update, RecordChanges must run while row 0 still
' holds the stored values, so each changed column is logged to change history before FillRs
' overwrites it.
Imports Solroza.Banking.CBS.CBSData.dGovernmentHead
Imports Solroza.Banking.CBS.CBSData

Public Class bGovernmentSubHead
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGovernmentSubHead"

    Private mvarCode As Int16
    Private mvarDescr As String
    Private mvarHeadCode As Int16
    Private mvarGLAcNo As Double
    Private mvarBatchNo As Int16

    ''' <summary>
    ''' Set from the GL account number, by GetRecord through gAccountName and by IsValid from the
    ''' account it loads.
    ''' </summary>
    Private AccountName As String
    Private GovtHeadDescr As String
    ''' <summary>
    ''' Holds the validation messages built by IsValid, each ending with "|".
    ''' </summary>
    Private ErrorStr As String
    Private mvarPrefixCode As String
    ''' <summary>
    ''' Declared Integer, but the RunningScrollNo property is Int16, so only values from -32768 to
    ''' 32767 can pass through it.
    ''' </summary>
    Private mvarRunningScrollNo As Integer
    ''' <summary>
    ''' Read and written only through ReqPANTAN; FillProperties, FillRs and RecordChanges never
    ''' touch it.
    ''' </summary>
    Private mvarReqPANTAN As Integer
    ''' <summary>
    ''' One batch number is drawn per RecordChanges call, so every history row from a single update
    ''' shares it.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges when any compared column differs from its property.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' The caller sets these values, and they go into every change-history entry this class writes.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer

    ''' <summary>
    ''' A value of 0 is replaced by 9999 before it is used for history or the working date.
    ''' </summary>
    Public CorrectedBranchCode As Integer


    ''' <summary>
    ''' Only row 0 is ever read or written. It stays Nothing until GetRecord or InsertUpdateRecord
    ''' assigns it.
    ''' </summary>
    Private rsMain As System.Data.DataTable

    Public Property Code() As Int16
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Int16)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Public Property HeadCode() As Int16
        Get
            HeadCode = mvarHeadCode
        End Get
        Set(ByVal Value As Int16)
            mvarHeadCode = Value
        End Set
    End Property

    Public Property GlAcNo() As Double
        Get
            GlAcNo = mvarGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarGLAcNo = Value
        End Set
    End Property

    Public Property BatchNo() As Int16
        Get
            BatchNo = mvarBatchNo
        End Get
        Set(ByVal Value As Int16)
            mvarBatchNo = Value
        End Set
    End Property

    Public Property PrefixCode() As String
        Get
            PrefixCode = mvarPrefixCode
        End Get

        Set(ByVal Value As String)
            mvarPrefixCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter widens the Int16 value into the Integer field, and the getter narrows it back.
    ''' </summary>
    Public Property RunningScrollNo() As Int16
        Get
            RunningScrollNo = mvarRunningScrollNo
        End Get
        Set(ByVal Value As Int16)
            mvarRunningScrollNo = Value
        End Set
    End Property
    Public Property ReqPANTAN() As Int16
        Get
            ReqPANTAN = mvarReqPANTAN
        End Get
        Set(ByVal Value As Int16)
            mvarReqPANTAN = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numbers and "" for
    ''' text. rsMain must hold at least one row; otherwise Rows(0) throws, and the error is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As System.Data.DataTable
        Try

            rsTemp = rsMain
            Code = IIf(IsDBNull(rsTemp.Rows(0)("Code")), 0, rsTemp.Rows(0)("Code"))
            Descr = IIf(IsDBNull(rsTemp.Rows(0)("Descr")), "", rsTemp.Rows(0)("Descr"))
            HeadCode = IIf(IsDBNull(rsTemp.Rows(0)("HeadCode")), 0, rsTemp.Rows(0)("HeadCode"))
            GlAcNo = IIf(IsDBNull(rsTemp.Rows(0)("GLAcNo")), 0, rsTemp.Rows(0)("GLAcNo"))
            BatchNo = IIf(IsDBNull(rsTemp.Rows(0)("BatchNo")), 0, rsTemp.Rows(0)("BatchNo"))
            ' RunningScrollNo is an Int16 property, so a stored value outside -32768 to 32767
            ' throws here and is rethrown through LANVOVEXError.
            RunningScrollNo = IIf(IsDBNull(rsTemp.Rows(0)("RunningScrollNo")), 0, rsTemp.Rows(0)("RunningScrollNo"))
            PrefixCode = IIf(IsDBNull(rsTemp.Rows(0)("PrefixCode")), "", rsTemp.Rows(0)("PrefixCode"))

            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each property into the same column of row 0. Both IIf branches give the property's
    ''' own value, so a Code of 0 writes 0 and an empty Descr writes "".
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As System.Data.DataTable
        Try

            rsTemp = rsMain
            rsTemp.Rows(0)("Code") = IIf(Code = 0, 0, Code)
            rsTemp.Rows(0)("Descr") = IIf(Descr = "", "", Descr)
            rsTemp.Rows(0)("HeadCode") = IIf(HeadCode = 0, 0, HeadCode)
            rsTemp.Rows(0)("GLAcNo") = IIf(GlAcNo = 0, 0, GlAcNo)
            rsTemp.Rows(0)("BatchNo") = IIf(BatchNo = 0, 0, BatchNo)
            rsTemp.Rows(0)("RunningScrollNo") = IIf(RunningScrollNo = 0, 0, RunningScrollNo)
            rsTemp.Rows(0)("PrefixCode") = IIf(PrefixCode = "", "", PrefixCode)

            rsTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True after loading the row for GovtSubCode. With no row found, the function ends
    ''' with Boolean's default False, and the properties keep whatever values they held before.
    ''' </summary>
    Public Function GetRecord(ByVal GovtSubCode As Int16, Optional ByVal dt As System.Data.DataTable = Nothing) As Boolean
        Dim daTemp As dGovernmentSubHead = New dGovernmentSubHead
        Try
            daTemp = New dGovernmentSubHead
            rsMain = daTemp.GetRecord(GovtSubCode, "")
            ' A nonzero row count converts to True, so any row found is loaded.
            If rsMain.Rows.Count Then
                FillProperties()
                ' Sets the cached account name from the loaded GL number, so it matches the
                ' record.
                AccountName = gAccountName(GlAcNo)
                GetRecord = True
                Exit Function
            End If
            daTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode 1 inserts and 2 updates. The data layer writes whatever sits in row 0 of rsMain
    ''' after FillRs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim daTemp As dGovernmentSubHead = New dGovernmentSubHead
        Dim bResult As Boolean
        Try
            daTemp = New dGovernmentSubHead
            ' With nothing loaded, the stored record for Code is fetched first. rsMain is replaced
            ' with the table the data layer returns, and the properties keep the caller's values.
            If rsMain Is Nothing Then
                rsMain = New System.Data.DataTable
                rsMain = daTemp.GetRecord(Code, "")
            End If
            ' Clearing the rows and adding a blank one means the data layer gets exactly one new
            ' row, and FillRs has a row 0 to write into.
            If UpdateMode = 1 Then
                'Insert
                rsMain.Rows.Clear()
                Dim rowNew As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(rowNew)
            End If
            ' Must come before FillRs, because RecordChanges compares the stored values in row 0
            ' with the properties.
            If UpdateMode = 2 Then
                'Update
                RecordChanges()
            End If
            FillRs()
            bResult = daTemp.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the row as the data layer left it after saving.
            FillProperties()

            If UpdateMode = 1 Then      ' INSERT
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ' An insert is logged as one entry, with the new Code as both value and key.
                ' Updates are logged column by column in RecordChanges instead.
                ADDChangeHistory(CorrectedBranchCode, "GovernmentSubHead", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0, Nothing, Nothing, 0)
            End If

            daTemp = Nothing
            If bResult Then
            End If

            Return bResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Passes the list option and head ID through to the data layer and returns its table
    ''' unchanged.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions, ByVal HeadID As Int16) As System.Data.DataTable
        Dim daTemp As dGovernmentSubHead = New dGovernmentSubHead
        Try
            daTemp = New dGovernmentSubHead
            GetList = daTemp.GetList(intListOpt, HeadID)
            daTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Every field check runs even after an earlier one fails, so ErrorStr can hold several
    ''' messages. The one early exit is an invalid GL account.
    ''' </summary>
    Public Function IsValid(ByRef iMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim glPresent As Boolean
        Dim objAccounts As bAccounts = New bAccounts
        Try
            ' Messages end with "|". ErrorStr is cleared first, and the later checks append to
            ' it.
            IsValid = True
            ErrorStr = ""
            ' Code, Descr, HeadCode and GlAcNo each need a non-empty value, and each missing one
            ' adds its own message.
            If Code = 0 Then
                IsValid = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0706") & "|"
            End If

            If Descr = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0707") & "|"
            End If
            If HeadCode = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0708") & "|"
            End If
            If GlAcNo = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0709") & "|"
            Else
                objAccounts = New bAccounts
                ' The account lookup runs only when a nonzero GL number is present. A missing
                ' account adds Msg0112.
                glPresent = objAccounts.GetRecord(GlAcNo, Nothing, 0, 0, True, True)
                If glPresent = True Then
                    AccountName = objAccounts.Name
                    If objAccounts.IsValidAccount = False Then
                        IsValid = False
                        ErrorStr = ErrorStr & objAccounts.ErrorStr & "|"
                        ' The account's own error text is appended, and the type and nature checks
                        ' are skipped. IsValid is already False at this point.
                        Exit Function
                    End If
                    ' The account type must be 1, and the nature is checked only when it is. For
                    ' example, an account with type 1 and nature 3 gets Msg0711, while one with
                    ' type 2 gets only Msg0710.
                    If objAccounts.AcType <> 1 Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0710") & "|"
                    ElseIf objAccounts.GLPL.AccountNature <> 6 Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0711") & "|"
                    End If
                Else
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0112") & "|"
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list unchanged. The Finally block clears only the local references
    ''' after the return value has been set.
    ''' </summary>
    Public Function GetListForTrn() As System.Data.DataTable
        Dim daTemp As dGovernmentSubHead = New dGovernmentSubHead
        Dim rsTemp As System.Data.DataTable = New System.Data.DataTable
        Try

            daTemp = New dGovernmentSubHead
            rsTemp = daTemp.GetListForTrn()
            GetListForTrn = rsTemp

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTrn", g_modName)
        Finally

            rsTemp = Nothing
            daTemp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the next code as the data layer works it out.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim daTemp As dGovernmentSubHead = New dGovernmentSubHead
        Try

            AutoNo = daTemp.AutoNo()
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        Finally
            daTemp = Nothing
        End Try
    End Function

    Public Function GetHeadValue(ByVal Subhead As Integer) As Integer
        Try
            Dim daTemp As dGovernmentHead = New dGovernmentHead
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHeadValue", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each stored column in row 0 with its property and writes one history entry, with
    ''' old and new values, for each difference. rsMain must still hold the stored record, which is
    ''' why InsertUpdateRecord calls this before FillRs.
    ''' </summary>
    Private Sub RecordChanges()
        Dim dtForDate As Object
        Dim objChangeHistory As bChangeHistory
        Dim rsTemp As System.Data.DataTable

        Try

            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            ' Every entry in this batch is stamped with the branch's working date, not the system
            ' date.
            dtForDate = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = (New bRunningNumbers).NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            rsTemp = rsMain
            objChangeHistory = New bChangeHistory
            ' Numeric columns go through GetShortValue, GetDoubleValue or GetIntegerValue before
            ' the compare, so a stored value and a property value of the same number do not count
            ' as a change.
            If GetShortValue(rsMain.Rows(0)("Code")) <> Code Then
                bDataChanged = True

                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "Code", GetShortValue(rsMain.Rows(0)("Code")), "Old Code : " & GetShortValue(rsMain.Rows(0)("Code")), Code, "New Code: " & Code, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If
            ' Text columns are compared after trimming both sides. A stored "Taxes " and a
            ' property "Taxes" match, so no entry is written.
            If rsMain.Rows(0)("Descr").ToString.Trim <> (Descr & "").Trim Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "Descr", rsMain.Rows(0)("Descr").ToString.Trim, "Old Descr : " & rsMain.Rows(0)("Descr").ToString.Trim, (Descr & "").Trim, "New Descr: " & (Descr & "").Trim, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("HeadCode")) <> HeadCode Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "HeadCode", GetShortValue(rsMain.Rows(0)("HeadCode")), "Old HeadCode : " & GetShortValue(rsMain.Rows(0)("HeadCode")), HeadCode, "New HeadCode: " & HeadCode, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If
            If GetDoubleValue(rsMain.Rows(0)("GLAcNo")) <> GlAcNo Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "GLAcNo", GetDoubleValue(rsMain.Rows(0)("GLAcNo")), "Old GLAcNo : " & GetDoubleValue(rsMain.Rows(0)("GLAcNo")), GlAcNo, "New GLAcNo: " & GlAcNo, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("BatchNo")) <> BatchNo Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "BatchNo", GetShortValue(rsMain.Rows(0)("BatchNo")), "Old BatchNo : " & GetShortValue(rsMain.Rows(0)("BatchNo")), BatchNo, "New BatchNo: " & BatchNo, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If

            ' The stored column is read as an Integer and compared with the Int16 property, so
            ' equal numbers match.
            If GetIntegerValue(rsMain.Rows(0)("RunningScrollNo")) <> RunningScrollNo Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "RunningScrollNo", GetIntegerValue(rsMain.Rows(0)("RunningScrollNo")), "Old RunningScrollNo : " & GetIntegerValue(rsMain.Rows(0)("RunningScrollNo")), RunningScrollNo, "New RunningScrollNo: " & RunningScrollNo, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If
            ' Like Descr, PrefixCode is compared after trimming, and appending "" turns a Nothing
            ' property into an empty string first.
            If rsMain.Rows(0)("Prefixcode").ToString.Trim <> (PrefixCode & "").Trim Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "GovernmentSubHead", "Prefixcode", rsMain.Rows(0)("Prefixcode").ToString.Trim, "Old Prefixcode : " & rsMain.Rows(0)("Prefixcode").ToString.Trim, (PrefixCode & "").Trim, "New Prefixcode: " & (PrefixCode & "").Trim, Code, 0, dtForDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
            End If

            rsTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
