' Holds one utility-master record, identified by account number, in memory. GetRecord loads it
' through dUtilityMaster into a one-row DataTable (rsMain) and copies its columns into properties.
' Callers then change the properties, may run IsValid to check the account and service type, and
' call InsertUpdateRecord to write the values back. On update, RecordChanges compares the
' untouched row with the properties and logs each changed field before FillRs overwrites the row.
' Row 0 of rsMain is both the loaded copy and the outgoing row, so GetRecord must come before an
' update and RecordChanges before FillRs.
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bUtilityMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Every catch block passes this name to LANVOVEXError together with a method name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bUtilityMaster)
    
    Private mvarAcno As Double
    Private mvarChargesPLAcno As Double
    Private mvarDescr As String
    Private mvarRefNo As String
    Private mvarServiceType As Short
    Private mvarBatchNo As Short
    Private mvarRepName As String
    ''' <summary>
    ''' This field is public and also backs the PRTFileName property, so code can change the same
    ''' value either way.
    ''' </summary>
    Public mvarPRTFileName As String
    Private mvarParticulars As String

    ''' <summary>
    ''' Set by GetRecord through gAccountName and by IsValid from the account's Name. FillRs never
    ''' writes it to rsMain.
    ''' </summary>
    Public AccountName As String
    Public mvarChargesPLAcName As String
    Public ServiceTypeDescr As String
    ''' <summary>
    ''' IsValid only appends to this string, sometimes with a pipe separator and sometimes without,
    ''' so earlier text stays until a caller clears it.
    ''' </summary>
    Public ErrorStr As String
    Public mvarCurrencyCode As String


    ''' <summary>
    ''' RecordChanges sets this for each update save, even when no field differs, and it is not
    ''' reset afterward.
    ''' </summary>
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' CorrectedOpr and CorrectedNode are passed into every change-history entry. CorrectedOpr
    ''' fills both operator arguments.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' If this is still 0 when history is written, InsertUpdateRecord and RecordChanges replace it
    ''' with 9999.
    ''' </summary>
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Only row 0 of this table is ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    Public Property ChargesPLAcName() As String
        Get
            ChargesPLAcName = mvarChargesPLAcName
        End Get
        Set(ByVal Value As String)
            mvarChargesPLAcName = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property ChargesPLAcno() As Double
        Get
            ChargesPLAcno = mvarChargesPLAcno
        End Get
        Set(ByVal Value As Double)
            mvarChargesPLAcno = Value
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

    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property

    Public Property ServiceType() As Short
        Get
            ServiceType = mvarServiceType
        End Get
        Set(ByVal Value As Short)
            mvarServiceType = Value
        End Set
    End Property

    Public Property BatchNo() As Short
        Get
            BatchNo = mvarBatchNo
        End Get
        Set(ByVal Value As Short)
            mvarBatchNo = Value
        End Set
    End Property

    Public Property RepName() As String
        Get
            RepName = mvarRepName
        End Get
        Set(ByVal Value As String)
            mvarRepName = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property PRTFileName() As String
        Get
            PRTFileName = mvarPRTFileName
        End Get
        Set(ByVal Value As String)
            mvarPRTFileName = Value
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


    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0 for numbers and "" for text. IIf
    ''' returns Object, and late binding converts it to each property's type. An empty table fails
    ''' on Rows(0), and the exception is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                ChargesPLAcno = IIf(IsDBNull(.Rows(0).Item("ChargesPLAcNo")), 0, .Rows(0).Item("ChargesPLAcNo"))
                Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                RefNo = IIf(IsDBNull(.Rows(0).Item("RefNo")), "", .Rows(0).Item("RefNo"))
                ServiceType = IIf(IsDBNull(.Rows(0).Item("ServiceType")), 0, .Rows(0).Item("ServiceType"))
                BatchNo = IIf(IsDBNull(.Rows(0).Item("BatchNo")), 0, .Rows(0).Item("BatchNo"))
                RepName = IIf(IsDBNull(.Rows(0).Item("RepName")), "", .Rows(0).Item("RepName"))
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                PRTFileName = IIf(IsDBNull(.Rows(0).Item("PRTFileName")), "", .Rows(0).Item("PRTFileName"))
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties in the other direction: 0 or "" is written as DBNull. A real zero or
    ''' empty value therefore cannot be stored. For example, ServiceType 0 is written as null and
    ''' reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0).Item("ChargesPLAcno") = IIf(ChargesPLAcno = 0, System.DBNull.Value, ChargesPLAcno)
                .Rows(0).Item("Descr") = IIf(Descr = "", System.DBNull.Value, Descr)
                .Rows(0).Item("RefNo") = IIf(RefNo = "", System.DBNull.Value, RefNo)
                .Rows(0).Item("ServiceType") = IIf(ServiceType = 0, System.DBNull.Value, ServiceType)
                .Rows(0).Item("BatchNo") = IIf(BatchNo = 0, System.DBNull.Value, BatchNo)
                .Rows(0).Item("RepName") = IIf(RepName = "", System.DBNull.Value, RepName)
                .Rows(0).Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                .Rows(0).Item("PRTFileName") = IIf(PRTFileName = "", System.DBNull.Value, PRTFileName)
                .Rows(0).Item("Code") = IIf(Code = 0, System.DBNull.Value, Code)
                .Rows(0).Item("CurrencyCode") = IIf(CurrencyCode = "", System.DBNull.Value, CurrencyCode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for pAcNo. When no row matches, the
    ''' function returns the default False and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double) As Boolean
        Dim objUtilityMaster As dUtilityMaster

        Try
            objUtilityMaster = New dUtilityMaster

            rsMain = objUtilityMaster.GetRecord(pAcNo, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                ' The account name is derived from Acno as loaded, not from pAcNo.
                AccountName = gAccountName(Acno)
                ' ChargesPLAcName is looked up only for a positive number. Otherwise it is set to an
                ' empty name.
                If ChargesPLAcno > 0 Then ChargesPLAcName = gAccountName(ChargesPLAcno) Else ChargesPLAcName = ""
                ' The description is looked up in the utility-service-types statistics list, using
                ' the loaded ServiceType code.
                ServiceTypeDescr = gStatisticsDescr(Enums.iEnumClass.spStatictics.UtilityServiceTypes, ServiceType)

                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objUtilityMaster = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds or reuses rsMain, writes the properties into row 0, and saves through dUtilityMaster,
    ''' returning that call's result. UpdateMode is passed ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objUtilityMaster As dUtilityMaster
        Try
            objUtilityMaster = New dUtilityMaster

            ' GetRecord(0) gives rsMain the columns that FillRs needs. When that lookup finds no
            ' row, the row added below becomes row 0.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dtNewRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dtNewRow)
            End If

            ' This must run before FillRs, because it needs the row's old values. Once FillRs
            ' copies the properties in, every field would compare equal.
            If UpdateMode = DataUpdateEnum.Update Then
                RecordChanges()
            End If

            FillRs()

            InsertUpdateRecord = objUtilityMaster.InsertUpdateRecord(rsMain)
            ' Reading row 0 back in normalizes the properties again, so any nulls written by
            ' FillRs show up as 0 or "".
            FillProperties()

            ' An insert writes one history entry for the new account number. Field-by-field
            ' entries are written only on update.
            If UpdateMode = DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                Call ADDChangeHistory(CorrectedBranchCode, "UtilityMaster", "AcNo", CStr(Acno), _
                    "New AcNo " & CStr(Acno), Acno, 0, CorrectedOpr, _
                    CorrectedOpr, 1, CorrectedNode, Acno, 0, Nothing, Nothing, 0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objUtilityMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds each problem to ErrorStr and returns False if any check fails. The account checks run
    ''' first and the ServiceType check runs last. iMode is not consulted.
    ''' </summary>
    Public Function IsValid(ByVal iMode As DataUpdateEnum) As Boolean
        Dim objAccounts As bAccounts
        Dim iRecType As Short
        ' The bank-nature value chooses which account-type rule applies below.
        iRecType = GetBankNature()

        IsValid = True

        Try
            If Acno = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "AcnoBlank")
            Else
                objAccounts = New bAccounts
                If objAccounts.GetRecord(Acno, Nothing, 0, 0, True, True) Then
                    ' A successful lookup overwrites AccountName with the account record's Name.
                    AccountName = objAccounts.Name
                    If Not objAccounts.IsValidAccount Then
                        IsValid = False
                        ErrorStr = ErrorStr & objAccounts.ErrorStr & "|"
                        ' Leaving here skips the ServiceType check. The Finally block still runs.
                        Exit Function
                    Else

                        ' For bank natures 12, 14 and 19, BaseType 2, 3 or 4 passes, and BaseType
                        ' 1 passes only with AcType 1. For example, BaseType 1 with AcType 2
                        ' fails, and so does BaseType 5.
                        Select Case iRecType
                            Case 12, 14, 19
                                Select Case objAccounts.BaseType
                                    ' The empty branch means AcType 1 is accepted with no message.
                                    Case 1
                                        If objAccounts.AcType = 1 Then
                                        Else
                                            IsValid = False
                                            ErrorStr = ErrorStr & "Specified Charges A/c Must Be Of GL/Saving/Current/Advance Type Only "
                                        End If
                                    Case 2, 3, 4

                                    Case Else
                                        IsValid = False
                                        ErrorStr = ErrorStr & "Specified Charges A/c Must Be Of GL/Saving/Current/Advance Type Only "
                                End Select
                            ' For any other bank nature, the account passes only if AcType is 1 or
                            ' BaseType is 3. For example, BaseType 2 with AcType 2 fails with
                            ' Msg0008.
                            Case Else
                                If objAccounts.AcType = 1 Or objAccounts.BaseType = 3 Then
                                Else
                                    IsValid = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0008")
                                End If
                        End Select
                    End If
                Else
                    IsValid = False
                    ErrorStr = ErrorStr & "Specified Charges A/c Not Found|"
                End If
            End If
            ' This check runs after any account failure except an invalid account. A nonzero
            ' ServiceType also refreshes ServiceTypeDescr.
            If ServiceType = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0010")
            Else
                ServiceTypeDescr = gStatisticsDescr(Enums.iEnumClass.spStatictics.UtilityServiceTypes, ServiceType)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list directly. It neither reads nor changes rsMain or the
    ''' properties.
    ''' </summary>
    Public Function GetListForTrn() As DataTable
        Dim objUtilityMaster As dUtilityMaster
        Try
            objUtilityMaster = New dUtilityMaster
            GetListForTrn = objUtilityMaster.GetListForTrn()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTrn", gModuleName)
        Finally
            objUtilityMaster = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Stored as Long. FillRs writes 0 as DBNull, and RecordChanges compares it through
    ''' GetLongValue.
    ''' </summary>
    Public Property Code() As Long
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Long)
            mvarCode = Value
        End Set
    End Property
    Private mvarCode As Long

    ''' <summary>
    ''' Passes pAcNo straight to dUtilityMaster. It does not use rsMain or the ChargesPLAcno
    ''' property.
    ''' </summary>
    Public Function GetChargesPLAcNo(ByVal pAcNo As Long) As Long

        Dim objUtilityMaster As dUtilityMaster

        Try
            objUtilityMaster = New dUtilityMaster

            GetChargesPLAcNo = objUtilityMaster.GetChargesPLAcNo(pAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objUtilityMaster = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Compares each column of row 0, still holding the loaded values, with the matching property.
    ''' It records one AddChanges entry per difference, all sharing the same batch number and
    ''' working date. Numeric columns are compared through GetDoubleValue, GetShortValue or
    ''' GetLongValue, and text columns as trimmed strings.
    ''' </summary>
    Private Sub RecordChanges()
        Dim dt As Object
        Try
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            ' The working date of the branch is passed as the date of every entry in this batch.
            dt = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID) 'Unique ID to identify the group of changes together

            With rsMain
                Dim objChangeHis As New bChangeHistory

                ' For example, a loaded Acno of 1001 against a property of 1002 logs old "1001"
                ' and new "1002", keyed by the new Acno.
                If GetDoubleValue(rsMain.Rows(0).Item("Acno")) <> Acno Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "AcNo", CStr(GetDoubleValue(rsMain.Rows(0).Item("AcNo"))), "Old AcNo : " & CStr(GetDoubleValue(rsMain.Rows(0).Item("AcNo"))), CStr(Acno), "New AcNo: " & CStr(Acno), Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                If GetDoubleValue(rsMain.Rows(0).Item("ChargesPLAcNo")) <> ChargesPLAcno Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "ChargesPLAcNo", CStr(GetDoubleValue(rsMain.Rows(0).Item("ChargesPLAcNo"))), "Old ChargesPLAcNo : " & CStr(GetDoubleValue(rsMain.Rows(0).Item("ChargesPLAcNo"))), CStr(ChargesPLAcno), "New ChargesPLAcNo: " & CStr(ChargesPLAcno), Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                ' Trimming both sides and appending "" to the property means that "Water " against
                ' "Water" logs nothing. A DBNull column (ToString gives "") against a Nothing
                ' property also logs nothing.
                If rsMain.Rows(0).Item("Descr").ToString.Trim <> (Descr & "").Trim Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "Descr", rsMain.Rows(0).Item("Descr").ToString.Trim, "Old Desciption : " & rsMain.Rows(0).Item("Descr").ToString.Trim, (Descr & "").Trim, "New Desciption: " & (Descr & "").Trim, Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                If rsMain.Rows(0).Item("RefNo").ToString.Trim <> (RefNo & "").Trim Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "RefNo", rsMain.Rows(0).Item("RefNo").ToString.Trim, "Old RefNo : " & rsMain.Rows(0).Item("RefNo").ToString.Trim, (RefNo & "").Trim, "New RefNo: " & (RefNo & "").Trim, Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                ' Both sides are compared as Short, so a null column counts as 0 and matches a
                ' ServiceType of 0.
                If GetShortValue(rsMain.Rows(0).Item("ServiceType")) <> ServiceType Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "ServiceType", CStr(GetShortValue(rsMain.Rows(0).Item("ServiceType"))), "Old ServiceType : " & CStr(GetShortValue(rsMain.Rows(0).Item("ServiceType"))), CStr(ServiceType), "New ServiceType: " & CStr(ServiceType), Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                If GetShortValue(rsMain.Rows(0).Item("BatchNo")) <> BatchNo Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "BatchNo", CStr(GetShortValue(rsMain.Rows(0).Item("BatchNo"))), "Old BatchNo : " & CStr(GetShortValue(rsMain.Rows(0).Item("BatchNo"))), CStr(BatchNo), "New BatchNo: " & CStr(BatchNo), Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                If rsMain.Rows(0).Item("RepName").ToString.Trim <> (RepName & "").Trim Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "RepName", rsMain.Rows(0).Item("RepName").ToString.Trim, "Old RepName : " & rsMain.Rows(0).Item("RepName").ToString.Trim, (RepName & "").Trim, "New RepName: " & (RepName & "").Trim, Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                If rsMain.Rows(0).Item("Particulars").ToString.Trim <> (Particulars & "").Trim Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "Particulars", rsMain.Rows(0).Item("Particulars").ToString.Trim, "Old Particulars : " & rsMain.Rows(0).Item("Particulars").ToString.Trim, (Particulars & "").Trim, "New Particulars: " & (Particulars & "").Trim, Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                If rsMain.Rows(0).Item("PRTFileName").ToString.Trim <> (PRTFileName & "").Trim Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "PRTFileName", rsMain.Rows(0).Item("PRTFileName").ToString.Trim, "Old PRTFileName : " & rsMain.Rows(0).Item("PRTFileName").ToString.Trim, (PRTFileName & "").Trim, "New PRTFileName: " & (PRTFileName & "").Trim, Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                ' A null Code column is treated as 0 here, which matches FillRs writing 0 as
                ' DBNull.
                If GetLongValue(rsMain.Rows(0).Item("Code")) <> Code Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "Code", CStr(GetLongValue(rsMain.Rows(0).Item("Code"))), "Old Code : " & CStr(GetLongValue(rsMain.Rows(0).Item("Code"))), CStr(Code), "New Code: " & CStr(Code), Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

                ' CurrencyCode is compared as trimmed text like the other string columns, so
                ' differences in letter case still produce an entry.
                If rsMain.Rows(0).Item("CurrencyCode").ToString.Trim <> (CurrencyCode & "").Trim Then
                    bDataChanged = True
                    objChangeHis.AddChanges(CorrectedBranchCode, iBatchID, "UtilityMaster", "CurrencyCode", rsMain.Rows(0).Item("CurrencyCode").ToString.Trim, "Old CurrencyCode : " & rsMain.Rows(0).Item("CurrencyCode").ToString.Trim, (CurrencyCode & "").Trim, "New CurrencyCode: " & (CurrencyCode & "").Trim, Acno, 0, dt, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Acno, 0, Nothing, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
